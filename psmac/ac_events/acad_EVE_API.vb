' Gets AutoCAD polylines from a list of object IDs and opens each one for write, inside a document
' lock and a single transaction that is committed. It also keeps the shared list
' psm_Global.psm_Vars.Buf_data_trasses, which holds buffered data for each Trassa. Both ID-list
' methods follow the same order: lock the document, start the transaction, open model space for
' write, upgrade each polyline, then commit. Set_Bufer_trassa_all_data finds a Trassa by handle
' string and stores its Set_buffer_Data_trubs result in that list.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl

Namespace ac_events
Public Class acad_EVE_API
    Public Shared Sub acadnet_trassa_Add_Events(ids As List(Of ObjectId))
        Dim doc As Document = acad_function_net.acadnet_document_Get()
        Dim db As Database = acad_function_net.acadnet_document_GetDatabase()
        ' The Using blocks dispose in reverse order, so the transaction ends before the document
        ' is unlocked.
        Using docLock As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                '---------------------------------------------------------------------------------------------------------------------------------
                Dim polla As Polyline
                For i = 0 To ids.Count - 1
                    ' Each ID must refer to a Polyline. Any other entity type makes the implicit
                    ' conversion throw, so Commit is skipped and the transaction is rolled back.
                    polla = trans.GetObject(ids(i), OpenMode.ForRead)
                    If Not polla Is Nothing Then
                        ' IsWriteEnabled is checked first so UpgradeOpen is not called on an
                        ' object this transaction already holds for write, as happens when an ID
                        ' appears twice in the list.
                        If polla.IsWriteEnabled = False Then
                            polla.UpgradeOpen()
                        End If
                    End If
                Next
                ' Without Commit, disposing the transaction aborts it and drops the write opens.
                trans.Commit()
            End Using
        End Using
    End Sub
    Public Shared Sub acadnet_trassa_Remove_Events(ids As List(Of ObjectId))
        Dim doc As Document = acad_function_net.acadnet_document_Get()
        Dim db As Database = acad_function_net.acadnet_document_GetDatabase()
        Using docLock As DocumentLock = doc.LockDocument()
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                '---------------------------------------------------------------------------------------------------------------------------------
                Dim polla As Polyline
                ' If the list is empty, the loop never runs and the commit covers only the model
                ' space open.
                For i = 0 To ids.Count - 1
                    polla = trans.GetObject(ids(i), OpenMode.ForRead)
                    If Not polla Is Nothing Then
                        If polla.IsWriteEnabled = False Then
                            polla.UpgradeOpen()
                        End If
                    End If
                Next
                trans.Commit()
            End Using
        End Using
    End Sub
    Public Shared Sub acPolyModify(senderObj As Object, evtArgs As EventArgs)
    End Sub
    Public Shared Sub acPolyMod_OPEN(senderObj As Object, evtArgs As EventArgs)
    End Sub

    Public Shared Sub Set_Bufer_trassa_all_data(HObj As String)
        Dim trs As obmevel.psm_knl.psm_Kernel.Trassa
        ' An unknown handle returns Nothing, and the buffer is left unchanged.
        trs = psm_Global.psm_Vars.PrTrasses.FindById(HObj)
        If trs Is Nothing Then Exit Sub

        Dim bb_ As psm_Global.psm_Vars.BufferTrassa

        ' If the buffer is empty, the first snapshot is added directly with no search.
        If psm_Global.psm_Vars.Buf_data_trasses.Count = 0 Then
            bb_ = trs.Set_buffer_Data_trubs
            psm_Global.psm_Vars.Buf_data_trasses.Add(bb_)
        Else
            For i = 0 To psm_Global.psm_Vars.Buf_data_trasses.Count - 1
                ' Matches on the axis ID, not HObj. Only the first match is replaced. With no
                ' match, a new entry is added.
                If trs.AXE.ID = psm_Global.psm_Vars.Buf_data_trasses(i).Hdl Then
                    psm_Global.psm_Vars.Buf_data_trasses(i) = trs.Set_buffer_Data_trubs
                    Exit Sub
                End If
            Next
            psm_Global.psm_Vars.Buf_data_trasses.Add(trs.Set_buffer_Data_trubs)
        End If
    End Sub
End Class
End Namespace
