' Reads and writes extended entity data (XData) on drawing objects, and adds helpers for
' registered application names, dimension styles, colour comparison, text extraction and the block
' table. Write routines take an entity handle as a hexadecimal string, resolve it to an ObjectId
' and open it in a transaction. They register data(0) as an application name before assigning the
' result buffer. Read routines pull an entity's XData and pass it to acadnet_load_data, which
' copies every value from the named application onward. The Boolean write overload shares
' psm_Vars.MsgStart with its callers: it shows its error box only while the flag is True and then
' clears it, and callers set it back to True after each write.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_intf
Imports obmevel.milania

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class acad_function_net

#Region "/ Write XDATA by Handle"

    ''' <summary>
    ''' Writes XData to an object in an explicitly given database, such as one not open in the
    ''' editor, so no document lock is taken. dataType(i) is paired with data(i), so dataType needs
    ''' at least as many entries as data, and data(0) must hold the application name.
    ''' </summary>
    Public Shared Sub acadnet_primitive_write_Xdata(ByVal H As String,
                                                    ByVal dataType() As Int32, _
                                                    ByVal data() As Object,
                                                    ByVal dbOut As Database)

        Using Tr_dbOut As Transaction = dbOut.TransactionManager.StartTransaction()
            Try
                ' The handle string is hexadecimal, e.g. "1A3" becomes 419; a non-hex string
                ' throws and ends in the error box below.
                Dim acEntid As Int64 = Convert.ToInt64(H, 16)
                Dim acEntH As New Handle(acEntid)
                Dim ObjID As ObjectId = dbOut.GetObjectId(False, acEntH, 0)

                Dim acEnt As DBObject = Tr_dbOut.GetObject(ObjID, OpenMode.ForWrite)
                Dim ResPrmBuf As New ResultBuffer
                ' Each TypedValue takes its group code from dataType at the same index; the buffer
                ' is built in full before it replaces the object's existing XData.
                For i = 0 To data.Length - 1
                    ResPrmBuf.Add(New TypedValue(dataType(i), data(i)))
                Next
                ' The application name must exist in the RegApp table before XData tagged with it
                ' can be assigned; this runs a nested transaction on the same database.
                acadnet_Table_AddRegAppRec(data(0), dbOut)
                If Not acEnt.IsWriteEnabled Then
                    acEnt.UpgradeOpen()
                End If
                acEnt.XData = ResPrmBuf
            Catch ex As Exception
                ' Errors are reported, not rethrown, so callers cannot tell whether the write
                ' succeeded.
                psm_function_system.psm_Msg_Box("Error write Xdata for element h = " & H & " (" & ex.Message & ")", vbOKOnly + vbInformation,
                                "ПС Профиль")
            End Try
            ' Commit runs even after an exception, so an application name registered before the
            ' failure is kept.
            Tr_dbOut.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Writes XData to an object in the active document and returns True only when the buffer was
    ''' assigned. fl is not read by this code.
    ''' </summary>
    Public Shared Function acadnet_primitive_write_Xdata(ByVal H As String,
                                                         ByVal dataType() As Int32, _
                                                         ByVal data() As Object,
                                                         ByVal fl As Boolean) As Boolean

        Dim ActDoc As Document = acadnet_document_Get()
        Dim ActDb As Database = ActDoc.Database
        Dim retV As Boolean = False
        Dim lckName As String = ""


        ' The document lock is needed because the active document's database is modified, and this
        ' may be called from outside a command context.
        Using DL As DocumentLock = ActDoc.LockDocument

            Using Tr_Db As Transaction = ActDb.TransactionManager.StartTransaction
                Try
                    Dim acEntid As Int64 = Convert.ToInt64(H, 16)
                    Dim acEntH As New Teigha.DatabaseServices.Handle(acEntid)
                    Dim ObjID As ObjectId = ActDb.GetObjectId(False, acEntH, 0)
                    Dim acEnt As DBObject = Tr_Db.GetObject(ObjID, OpenMode.ForWrite)
                    Dim ResPrmBuf As New ResultBuffer
                    For i = 0 To data.Length - 1
                        ResPrmBuf.Add(New TypedValue(dataType(i), data(i)))
                    Next
                    acadnet_Table_AddRegAppRec(data(0))
                    If (acEnt.IsWriteEnabled = False) Then
                        acEnt.UpgradeOpen()
                    End If
                    acEnt.XData = ResPrmBuf
                    retV = True
                Catch ex As Exception
                    ' Only the first failure after MsgStart was set to True shows a message; later
                    ' failures in the same run fail silently until a caller sets the flag again.
                    If psm_Global.psm_Vars.MsgStart Then
                        psm_function_system.psm_Msg_Box("Ошибка 877. Некорректное значение для записи данных." & vbCrLf & _
                                                        "Проверьте, возможно: " & vbCrLf & _
                                                        "1. Заблокирован слой. " & Chr(34) & lckName & Chr(34) & vbCrLf & _
                                                        "2. Не активен dwg-файл плана, связанный с программой Профиль. " & vbCrLf & _
                            ex.Message,
                                        vbOKOnly + vbInformation,
                                        "ПС Профиль")
                        ' Clearing the flag keeps a loop of failing writes from showing one box
                        ' per element.
                        psm_Global.psm_Vars.MsgStart = False


                    End If
                    retV = False
                End Try
                ' Commit also runs on failure; retV is then False.
                Tr_Db.Commit()
            End Using
        End Using

        Return retV
    End Function
    ''' <summary>
    ''' Writes the standard piket XData layout to many pikets in one transaction, committed once at
    ''' the end. A failure on one piket is swallowed and only skips that piket.
    ''' </summary>
    Public Shared Sub acadnet_primitive_write_Xdata_multi(ByVal trgs As List(Of piket), _
                                                          ByVal flred As Boolean)
        Dim ActDoc As Document = acadnet_document_Get()
        Dim ActDb As Database = ActDoc.Database
        Dim lckName As String = ""

        Using DL As DocumentLock = ActDoc.LockDocument
            Using Tr_Db As Transaction = ActDb.TransactionManager.StartTransaction
                Try
                    For Each trg As psm_Kernel.piket In trgs
                        ' Any exception for this piket, such as a missing base or base.base link
                        ' or a bad ID_trg handle, skips it without affecting the others.
                        Try

                        ' Eight values are written: the application name (the plan variant when
                        ' flred is True), then ID and MasterH of the piket, of its base and of
                        ' base.base, then ManualAdd as a 16-bit value.
                        Dim dataType() As Int32 = {XD_APP, XD_STR, XD_16B, XD_STR, XD_16B, XD_STR, XD_16B, XD_16B}
                        Dim data() As Object = {IIf(flred, "ЭЛ.ПОВ.ПЛ.", "ЭЛ.ПОВ."),
                                    trg.ID,
                                    trg.MasterH,
                                    trg.base.ID,
                                    trg.base.MasterH,
                                    trg.base.base.ID,
                                    trg.base.base.MasterH,
                                    CType(trg.ManualAdd, Short)}
                        ' The XData is written to the object whose handle is ID_trg, not to the
                        ' object named by trg.ID.
                        Dim acEntid As Int64 = Convert.ToInt64(trg.ID_trg, 16)
                        Dim acEntH As New Teigha.DatabaseServices.Handle(acEntid)
                        Dim ObjID As ObjectId = ActDb.GetObjectId(False, acEntH, 0)
                            ' It is opened for read and upgraded only when a buffer is actually
                            ' assigned.
                            Dim acEnt As DBObject = Tr_Db.GetObject(ObjID,OpenMode.ForRead)
                            If Not (acEnt Is Nothing) Then

                                Dim ResPrmBuf As New ResultBuffer
                                For i = 0 To data.Length - 1
                                    ResPrmBuf.Add(New TypedValue(dataType(i), data(i)))
                                Next
                                acadnet_Table_AddRegAppRec(data(0))
                                If (acEnt.IsWriteEnabled = False) Then
                                    acEnt.UpgradeOpen()
                                End If
                                acEnt.XData = ResPrmBuf
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                Catch ex As Exception
                End Try
                ' A single commit for the whole batch; writes that succeeded before a skipped
                ' piket are kept.
                Tr_Db.Commit()
            End Using
        End Using
    End Sub

#End Region
#Region "/ Read XDATA by Object"
    ''' <summary>
    ''' Reads XData from an object by ObjectId and copies, starting at AppName, into data. It
    ''' returns False when the object has no XData, the name is absent or the open fails.
    ''' </summary>
    Public Shared Function acadnet_primitive_read_XdataByID(ByVal ID As ObjectId, _
                                                         ByRef data() As Object, _
                                                         ByVal AppName As String) As Boolean

        Dim ActDb As Database = acadnet_document_GetDatabase()
        Using Tr_Db As Transaction = ActDb.TransactionManager.StartTransaction
            Try
                ' openErased is False and forceOpenOnLockedLayer is True, so objects on locked
                ' layers can still be read.
                Dim acEnt As DBObject = Tr_Db.GetObject(ID,
                                                         OpenMode.ForRead, _
                                                         False, _
                                                         True)
                Dim sdata As ResultBuffer = acEnt.XData
                If Not (sdata Is Nothing) Then
                    Dim sdt() As TypedValue = sdata.AsArray

                    ' This early return leaves the Using block without a commit, which is harmless
                    ' because nothing was modified.
                    If Not acadnet_load_data(data, sdt, AppName) Then Return False
                    Tr_Db.Commit()
                    Return True
                Else
                    Tr_Db.Commit()
                    Return False
                End If
            Catch ex As Exception
                Tr_Db.Commit()
                Return False
            End Try
        End Using
    End Function

#End Region
#Region "/ Read Xdata by Entity"

    ''' <summary>
    ''' Reads XData from an entity the caller already holds open, without starting a transaction. It
    ''' returns False for Nothing, no XData or a missing AppName.
    ''' </summary>
    Public Shared Function acadnet_primitive_read_Xdata_ByEnt(ByVal Ent As Entity, _
                                                         ByRef data() As Object, _
                                                         ByVal AppName As String) As Boolean

        acadnet_primitive_read_Xdata_ByEnt = False
        If Not (Ent Is Nothing) Then
            ' XData can only be read while Ent is still open in the caller's transaction.
            Dim sdata As ResultBuffer = DirectCast(Ent, DBObject).XData
            If Not (sdata Is Nothing) Then
                Dim sdt() As TypedValue = sdata.AsArray

                If acadnet_load_data(data, sdt, AppName) = False Then

                Else
                    acadnet_primitive_read_Xdata_ByEnt = True
                End If
            End If
        End If
    End Function


#End Region
#Region "/ Read Xdata by Handle"

    ''' <summary>
    ''' Reads XData by hexadecimal handle; when db is Nothing the entity is looked up in the active
    ''' document, otherwise in db.
    ''' </summary>
    Public Shared Function acadnet_primitive_read_Xdata(ByVal H As String, _
                                                        ByRef data() As Object,
                                                        ByVal AppName As String, Optional ByVal db As Database = Nothing) As Boolean
        acadnet_primitive_read_Xdata = False
        Dim acEnt As Entity = Nothing
        If db Is Nothing Then
            acEnt = acadnet_Primitive_GetByHandle(H, Nothing, False)
        Else
            acEnt = acadnet_Primitive_GetByHandle(H, db)
        End If

        If Not (acEnt Is Nothing) Then
            Dim sdata As ResultBuffer = DirectCast(acEnt, DBObject).XData
            If Not (sdata Is Nothing) Then
                Dim sdt() As TypedValue = sdata.AsArray
                If acadnet_load_data(data, sdt, AppName) = False Then
                Else
                    acadnet_primitive_read_Xdata = True
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Finds the first typed value whose text equals AppName and copies it and every following
    ''' value into data, which is resized to fit. Example: five values with the name at index 1 give
    ''' mz = 5 - 1 - 1 = 3, so data(0..3) receives values 1 to 4 and data(0) is the name itself.
    ''' </summary>
    Public Shared Function acadnet_load_data(ByRef data() As Object, _
                                             ByVal arr() As TypedValue,
                                             ByVal AppName As String) As Boolean
        acadnet_load_data = True
        Try
            Dim jStart As Integer = -1
            ' With an empty AppName the copy starts at index 0 unless a matching entry is found
            ' later.
            If AppName = "" Then jStart = 0
            For j = 0 To arr.Length - 1
                ' Every value is compared through ToString, so a numeric value whose text equals
                ' AppName would also match.
                If AppName = arr(j).Value.ToString() Then
                    jStart = j
                    Exit For
                End If
            Next
            ' The name was not found, so data is left unchanged and False is returned.
            If jStart = -1 Then Return False
            Dim mz As Integer = arr.Length - 1 - jStart
            ReDim data(mz)
            Dim i2 As Integer = 0
            For i = jStart To arr.Length - 1
                data(i2) = arr(i).Value
                i2 = i2 + 1
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "/ Registration AppName"

    ''' <summary>
    ''' Registers an application name in the given database if it is not already there; a duplicate
    ''' name is a no-op.
    ''' </summary>
    Public Shared Sub acadnet_Table_AddRegAppRec(ByVal name As String,
                                                 ByVal dbOut As Database)

        Using Tr_db As Transaction = dbOut.TransactionManager.StartTransaction
            Dim regAppTbl As RegAppTable = Tr_db.GetObject(dbOut.RegAppTableId,
                                                           OpenMode.ForRead,
                                                           False)
            ' The table is upgraded to write only when a record must be added, keeping the common
            ' case read-only.
            If Not regAppTbl.Has(name) Then

                regAppTbl.UpgradeOpen()
                Dim regAppTblRec As New RegAppTableRecord()
                regAppTblRec.Name = name
                regAppTbl.Add(regAppTblRec)

                ' Hands the new record to the transaction so it is committed with the table or
                ' discarded with it.
                Tr_db.AddNewlyCreatedDBObject(regAppTblRec, True)
            End If
            Tr_db.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Same registration as the overload above, for the active document, under a document lock.
    ''' </summary>
    Public Shared Sub acadnet_Table_AddRegAppRec(ByVal name As String)

        Dim ActDoc As Document = acadnet_document_Get()
        Dim ActDb As Database = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database

        Using dl As DocumentLock = ActDoc.LockDocument

            Using tr As Transaction = ActDb.TransactionManager.StartTransaction
                Dim regAppTbl As RegAppTable = tr.GetObject(ActDb.RegAppTableId, OpenMode.ForRead, False)
                If Not regAppTbl.Has(name) Then
                    regAppTbl.UpgradeOpen()
                    Dim regAppTblRec As New RegAppTableRecord
                    regAppTblRec.Name = name
                    regAppTbl.Add(regAppTblRec)
                    tr.AddNewlyCreatedDBObject(regAppTblRec, True)
                End If
                tr.Commit()
            End Using
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Writes the eight-value piket layout (see acadnet_primitive_write_Xdata_multi) to the single
    ''' object whose handle is trg.ID_trg.
    ''' </summary>
    Public Shared Sub acadnet_Treang_SetXdata(ByVal trg As piket, _
                                              ByVal flRed As Boolean)
        Dim dataType() As Int32 = {XD_APP, XD_STR, XD_16B, XD_STR, XD_16B, XD_STR, XD_16B, XD_16B}
        Dim data() As Object = {IIf(flRed, "ЭЛ.ПОВ.ПЛ.", "ЭЛ.ПОВ."),
                    trg.ID,
                    trg.MasterH,
                    trg.base.ID,
                    trg.base.MasterH,
                    trg.base.base.ID,
                    trg.base.base.MasterH,
                    CType(trg.ManualAdd, Short)}

        ' The Boolean overload is used, so errors are reported through the MsgStart-gated message
        ' box.
        acadnet_primitive_write_Xdata(trg.ID_trg,
                                   dataType,
                                   data, True)
        ' Re-arms the error message for the next write, whatever the result of this one.
        psm_Global.psm_Vars.MsgStart = True
    End Sub
    ''' <summary>
    ''' Sets scale and size values on the dimension style whose name matches dimStName, ignoring
    ''' case. The active document is used under a lock when db is Nothing, and db directly
    ''' otherwise.
    ''' </summary>
    Public Shared Sub acadnet_dimention_setScaleFactor(ByVal dimStName As String,
                                                    ByVal valueScale As Double,
                                                    ByVal ScalImg As Double,
                                                    ByRef db As Database)

        If db Is Nothing Then
            Dim Doc As Document = acadnet_document_Get()
            Dim db1 As Database = Doc.Database
            Using dl As DocumentLock = Doc.LockDocument
                Using tr As Transaction = db1.TransactionManager.StartTransaction
                    Dim dst As DimStyleTable = tr.GetObject(db1.DimStyleTableId, OpenMode.ForWrite)

                    For Each dstId As ObjectId In dst
                        Dim dstr As DimStyleTableRecord = tr.GetObject(dstId, OpenMode.ForWrite)
                        ' The active-document branch stops at the first match; the db branch below
                        ' goes on through all records.
                        If dstr.Name.ToUpper = dimStName.ToUpper Then
                            dstr.UpgradeOpen()
                            dstr.Dimlfac = valueScale
                            ' Text height scales with ScalImg; the arrow size is 0.25 per unit of
                            ' ScalImg, so ScalImg = 2 gives 0.5.
                            dstr.Dimtxt = psm_Cmd.psm_commads.DEF_HTXT * ScalImg
                            dstr.Dimasz = 0.25 * ScalImg
                            ' The gap is always a quarter of the new text height, e.g. 0.5 when
                            ' the text height is 2.
                            dstr.Dimgap = dstr.Dimtxt / 4
                            Exit For
                        End If
                    Next
                    tr.Commit()
                End Using
            End Using
        Else
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Dim dst As DimStyleTable = tr.GetObject(db.DimStyleTableId, OpenMode.ForWrite)


                ' Every record is opened for write, even the ones that do not match.
                For Each dstId As ObjectId In dst
                    Dim dstr As DimStyleTableRecord = tr.GetObject(dstId, OpenMode.ForWrite)
                    If dstr.Name.ToUpper = dimStName.ToUpper Then
                        dstr.UpgradeOpen()
                        dstr.Dimlfac = valueScale
                        dstr.Dimtxt = psm_Cmd.psm_commads.DEF_HTXT * ScalImg
                        dstr.Dimasz = 0.25 * ScalImg
                        dstr.Dimgap = dstr.Dimtxt / 4
                    End If
                Next


                tr.Commit()
            End Using
        End If
    End Sub


    ''' <summary>
    ''' Compares only the red, green and blue components, so colours differing only in alpha, or in
    ''' colour method, count as equal.
    ''' </summary>
    Public Shared Function acadnet_compare_color(ByVal acCol As Teigha.Colors.Color,
                                               ByVal smCol As System.Drawing.Color) As Boolean
        acadnet_compare_color = acCol.ColorValue.R = smCol.R And
                                acCol.ColorValue.G = smCol.G And
                                acCol.ColorValue.B = smCol.B
    End Function

    ''' <summary>
    ''' Erases every block definition whose name does not start with "*", which keeps the model
    ''' space, paper space and anonymous blocks.
    ''' </summary>
    Public Shared Sub acadnet_blocks_clear()

        Dim Doc As Document = acadnet_document_Get()
        Dim db As Database = Doc.Database
        Dim bt As BlockTable
        Dim btrec As BlockTableRecord
        Using dlock As DocumentLock = Doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction
                Try
                    bt = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)

                    For Each id As ObjectId In bt
                        btrec = tr.GetObject(id, OpenMode.ForWrite)
                        ' Mid(name, 1, 1) is the first character of the name.
                        If Mid(btrec.Name, 1, 1) <> "*" Then btrec.Erase()
                    Next
                Catch ex As Exception
                End Try
                ' Commit follows even after an exception ended the loop, so blocks erased before
                ' the failure stay erased.
                tr.Commit()
            End Using
        End Using
    End Sub

#Region "/ Set and Get XDATA "

    ''' <summary>
    ''' Cross-links a line and a text object: each receives the trassa ID and the other's handle,
    ''' under separate application names for the line and the text.
    ''' </summary>
    Public Shared Sub acadnet_NumCol_SetXdata(ByVal ID_LnObj As String, _
                                                ByVal ID_trassa As String, _
                                                ByVal ID_NumColObj As String)
        ' The same group-code array serves both writes, since both payloads are an application
        ' name and two strings.
        Dim dataType() As Int32 = {XD_APP, XD_STR, XD_STR}
        Dim data() As Object = {"PSM_NUM_COL_LINE", ID_trassa, ID_NumColObj}
        acadnet_primitive_write_Xdata(ID_LnObj, dataType, data, True)
        ' The text's XData points back to the line; acadnet_NumCol_GetXdata follows this link.
        Dim data2() As Object = {"PSM_NUM_COL_TEXT", ID_trassa, ID_LnObj}
        acadnet_primitive_write_Xdata(ID_NumColObj, dataType, data2, True)
        ' Re-arms the error message after both writes.
        psm_Global.psm_Vars.MsgStart = True
    End Sub
    ''' <summary>
    ''' Rebuilds a piket from a text object's number-column XData: position from the linked line's
    ''' start point, name from the text and ID from the stored trassa ID. It returns Nothing when
    ''' the XData or the line is missing, or on any error.
    ''' </summary>
    Public Shared Function acadnet_NumCol_GetXdata(ByRef ID_NumColObj As String) As piket
        Dim Res As piket = Nothing
        Dim data() As Object = Nothing
        ' On success data(0) is the application name, data(1) the trassa ID and data(2) the line's
        ' handle.
        If acadnet_primitive_read_Xdata(ID_NumColObj, data, "PSM_NUM_COL_TEXT", Nothing) Then
            Try
                Dim textObj As Entity = acadnet_Primitive_GetByHandle(ID_NumColObj, Nothing, False)
                Dim LineObj As DBObject = acadnet_Primitive_GetByHandle(data(2), Nothing, False)
                ' This implicit conversion throws when the linked object is not a Line; the Catch
                ' then returns Nothing.
                Dim lineBrek As Line = LineObj
                If Not (lineBrek Is Nothing) Then
                    ' Only X and Y are taken from the line's start point; the other constructor
                    ' arguments are left empty.
                    Res = New piket(lineBrek.StartPoint.X, lineBrek.StartPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    If TypeOf textObj Is DBText Then
                        Res.Name = DirectCast(textObj, DBText).TextString
                    ElseIf TypeOf textObj Is MText Then
                        Dim ms As MText = DirectCast(textObj, MText)

                        Dim tval As String = acadnet_primitive_getMtextFragments(ms, -1, Nothing, Nothing)
                        Res.Name = tval
                    End If
                    ' The piket ID is the trassa ID stored in the text's XData, not the text's own
                    ' handle.
                    Res.ID = data(1)
                End If
            Catch ex As Exception
                Return Nothing

            End Try
        End If
        Return Res
    End Function
#End Region
#Region "/ TEXT (Single/Mtext) functions set Data in QCad-Object= Entity "
    ''' <summary>
    ''' Returns the visible text of a DBText or MText entity, and an empty string for any other type
    ''' or for Nothing.
    ''' </summary>
    Public Shared Function acadnet_prinitive_Get_text_FromEnt(ByVal Ent As Entity) As String
        Dim Res As String = ""
        If TypeOf Ent Is DBText Then
            Res = DirectCast(Ent, DBText).TextString
        ElseIf TypeOf Ent Is MText Then
            Dim ms As MText = DirectCast(Ent, MText)
            Dim tval As String = acadnet_primitive_getMtextFragments(ms, 1, Nothing, Nothing)
            Res = tval
        End If
        Return Res
    End Function

#End Region

#Region "/Blocks"
#Region "/Get"
    ''' <summary>
    ''' Returns the ObjectId of the named block definition, creating it when absent. retCode is 0
    ''' when the block already existed and -1 when it was created.
    ''' </summary>
    Public Shared Function acadnet_blocks_GetByName(ByVal bName As String,
                                                    ByRef retCode As Integer) As ObjectId

        Dim ActDb As Database = acadnet_document_GetDatabase()
        Using Tr_db As Transaction = ActDb.TransactionManager.StartTransaction()

            Dim bTable As BlockTable = DirectCast(Tr_db.GetObject(ActDb.BlockTableId, OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            Dim bId As ObjectId = Nothing
            If bTable.Has(bName) Then
                bId = bTable(bName)
                retCode = 0
            Else
                ' The creation runs in its own locked transaction nested inside this read
                ' transaction.
                bId = acadnet_Blocks_AddByName(bName, Nothing)
                retCode = -1
            End If
            Tr_db.Commit()

            Return bId
        End Using
    End Function
    ''' <summary>
    ''' Looks up a named block definition without creating it, and returns the null ObjectId when
    ''' the name is absent.
    ''' </summary>
    Public Shared Function acadnet_blocks_GetMOdelID(ByVal bName As String) As ObjectId

        Dim ActDb As Database = acadnet_document_GetDatabase()
        Using Tr_db As Transaction = ActDb.TransactionManager.StartTransaction()

            Dim bTable As BlockTable = DirectCast(Tr_db.GetObject(ActDb.BlockTableId, OpenMode.ForRead), Teigha.DatabaseServices.BlockTable)
            Dim bId As ObjectId = Nothing
            If bTable.Has(bName) Then
                bId = bTable(bName)
            End If
            Tr_db.Commit()

            Return bId
        End Using


    End Function

#End Region

#Region "/Blocks Field Set Add and Get "
    ''' <summary>
    ''' Creates an empty block definition named bName and returns its ObjectId, setting asNew to
    ''' True only when a record was added. When the name already exists, the function's return value
    ''' is left at its default, the null ObjectId.
    ''' </summary>
    Public Shared Function acadnet_Blocks_AddByName(ByVal bName As String, Optional ByRef asNew As Boolean = False, _
                                                    Optional ByRef Mydb As Database = Nothing) As ObjectId
        If Not Mydb Is Nothing Then
            Using Tr_Db As Transaction = Mydb.TransactionManager.StartTransaction
                Dim newBkRec As New BlockTableRecord
                newBkRec.Name = bName
                Dim acBlkTbl As BlockTable = DirectCast(Tr_Db.GetObject(Mydb.BlockTableId, OpenMode.ForRead), BlockTable)

                If acBlkTbl.Has(bName) = False Then
                    asNew = True
                    acBlkTbl.UpgradeOpen()
                    ' Add returns the new record's ObjectId, which becomes the function's result.
                    acadnet_Blocks_AddByName = acBlkTbl.Add(newBkRec)
                    Tr_Db.AddNewlyCreatedDBObject(newBkRec, True)
                Else
                    ' The unused record was never added to the database, so it is disposed here.
                    newBkRec.Dispose()
                End If
                Tr_Db.Commit()
            End Using
        Else


            ' Without Mydb the active document is used; asNew is reset to False only on this path.
            Dim ActDoc As Document = acadnet_document_Get()
            Dim ActDb As Database = ActDoc.Database
            asNew = False
            Using DL As DocumentLock = ActDoc.LockDocument()
                Using tr_db As Transaction = ActDb.TransactionManager.StartTransaction
                    Dim newBkRec As New BlockTableRecord
                    Try
                        newBkRec.Name = bName
                        Dim acBlkTbl As BlockTable = DirectCast(tr_db.GetObject(ActDb.BlockTableId, OpenMode.ForRead), BlockTable)

                        If acBlkTbl.Has(bName) = False Then
                            asNew = True
                            acBlkTbl.UpgradeOpen()
                            acadnet_Blocks_AddByName = acBlkTbl.Add(newBkRec)
                            tr_db.AddNewlyCreatedDBObject(newBkRec, True)
                        Else
                            newBkRec.Dispose()
                        End If
                        tr_db.Commit()
                    Catch ex As Exception
                        MessageBox.Show("Error. Вставка описателя блока " + bName)
                    End Try

                End Using
            End Using
        End If
    End Function

    ''' <summary>
    ''' Lists block definition names in the active document, leaving out names whose first character
    ''' equals CharLock; an empty CharLock returns every name.
    ''' </summary>
    Public Shared Function acadnet_Block_GetList(ByVal CharLock As String) As List(Of String)
        acadnet_Block_GetList = New List(Of String)
        Dim db As Database = acadnet_document_GetDatabase()
        Dim Doc As Document = acadnet_document_Get()
        Dim bt As BlockTable
        Dim btrec As BlockTableRecord
        Dim bemane As String
        Using dlock As DocumentLock = Doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction
                ' The table and its records are opened for write although only their names are
                ' read.
                bt = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                For Each id As ObjectId In bt
                    btrec = tr.GetObject(id, OpenMode.ForWrite, False, False)
                    bemane = btrec.Name
                    If CharLock <> "" Then
                        If Mid(bemane, 1, 1) <> CharLock Then acadnet_Block_GetList.Add(btrec.Name)
                    Else
                        acadnet_Block_GetList.Add(btrec.Name)
                    End If
                Next
                tr.Commit()
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Appends "name?FileName" entries for each block definition in db to RetList, so names from
    ''' several files can be merged and traced back to their file.
    ''' </summary>
    Public Shared Sub acadnet_Block_GetList_v2(ByVal db As Database,
                                               ByRef RetList As List(Of String),
                                               ByVal FileName As String,
                                               ByVal CharLock As String,
                                               ByRef SpecNameIgnore As Boolean)
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            For Each id As ObjectId In bt
                Dim btrec As BlockTableRecord = tr.GetObject(id, OpenMode.ForRead, False, False)
                Dim bemane As String = btrec.Name
                If CharLock <> "" Then
                    Dim flRetPiket As Boolean = False
                    ' The extra filter on the PIKET, KREST and DEREVO name patterns applies only
                    ' when CharLock is not empty and SpecNameIgnore is True.
                    If SpecNameIgnore Then
                        flRetPiket = psm_function_system.Str_FindSubStr(bemane, "PIKET", True, 0) Or
                                     psm_function_system.Str_FindSubStr(bemane, "KREST", True, 0) Or
                                     psm_function_system.Str_FindSubStr(bemane, "DEREVO", True, 0)
                    End If
                    If Mid(bemane, 1, 1) <> CharLock And Not flRetPiket Then
                        ' "?" separates the block name from the source file name in each entry.
                        RetList.Add(bemane & "?" & FileName)
                    End If
                Else
                    RetList.Add(bemane & "?" & FileName)
                End If
            Next
            tr.Commit()
        End Using
    End Sub

#End Region
#End Region

End Class
