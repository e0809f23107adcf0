' Changes entity layers, rotates multileader text, explodes and erases entities, splits MText into
' text fragments, and runs entity selections, either on the active drawing or on a given database.
' Most methods find an entity from a hexadecimal handle string or an ObjectId, open it in a
' transaction, and commit even when the edit throws. Errors therefore show only through Boolean or
' integer results, or not at all. When no database is passed, work is done on the active document
' under a document lock; a database that is passed is edited without a lock. The MText fragment
' callback shares the psm_Vars line lists and the OldLoc field with its callers, who clear them
' before each explode.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports System.Reflection
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Teigha.Gs 'для интеропа
Imports HostMgd
Imports System.Math

Imports System.Runtime.InteropServices

Partial Public Class acad_function_net
    ''' <summary>
    ''' Moves every entity in pksID to layer SloyName, reading each element's ID as a hexadecimal
    ''' handle. Nothing happens unless acadnet_add_Layer returns True for the layer name.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLayer_ArrayObj(ByVal pksID As psm_Kernel.arrPikets, ByVal SloyName As String)
        If acadnet_add_Layer(SloyName) Then
            Dim ed As Document
            Dim db As Database

            ed = acadnet_document_Get()
            db = ed.Database
            Dim Id As Teigha.DatabaseServices.ObjectId
            Dim hand As Teigha.DatabaseServices.Handle
            Using sLock As DocumentLock = ed.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    ' Each element has its own Try, so a bad handle or an object that is not an
                    ' Entity is skipped and the rest are still moved. All the changes are
                    ' committed together once the loop ends.
                    For zz1 As Integer = 0 To pksID.Count - 1
                        Try
                            ' The ID string is read as base 16, so "1A3" gives 419. That number
                            ' becomes the Handle looked up in the drawing.
                            Dim hId = Convert.ToInt64(pksID(zz1).ID, 16)
                            hand = New Handle(hId)
                            ' Passing False means a missing handle does not create an id. The
                            ' lookup fails instead, and the element is skipped.
                            Id = db.GetObjectId(False, hand, 0)
                            Dim ent As DatabaseServices.Entity
                            ' The last argument lets the entity open even on a locked layer.
                            ' UpgradeOpen then makes it writable before the layer is assigned.
                            ent = DirectCast(tr.GetObject(Id, OpenMode.ForRead, False, True), Teigha.DatabaseServices.Entity)
                            ent.UpgradeOpen()
                            ent.Layer = SloyName
                        Catch ex As System.Exception
                        End Try

                    Next
                    tr.Commit()
                End Using
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Puts the single entity with handle H on layer SloyName, after acadnet_add_Layer confirms the
    ''' layer. It works the same way as the array version.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLayer(ByVal H As String, ByVal SloyName As String)
        If acadnet_add_Layer(SloyName) Then
            Dim ed As Document
            Dim db As Database

            ed = acadnet_document_Get()
            db = ed.Database
            Dim Id As Teigha.DatabaseServices.ObjectId
            Dim hand As Teigha.DatabaseServices.Handle
            Using sLock As DocumentLock = ed.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    ' This parse sits outside the Try. A string that is not hexadecimal throws out
                    ' of the method, and the transaction is disposed without a commit.
                    Dim hId = Convert.ToInt64(H, 16)
                    Try


                        hand = New Handle(hId)
                        Id = db.GetObjectId(False, hand, 0)
                        Dim ent As DatabaseServices.Entity
                        ent = DirectCast(tr.GetObject(Id, OpenMode.ForRead, False, True), Teigha.DatabaseServices.Entity)
                        ent.UpgradeOpen()
                        ent.Layer = SloyName
                        ' The commit happens on both the success path and the error path. A failed
                        ' lookup or cast ends the method quietly with nothing changed.
                        tr.Commit()
                    Catch ex As System.Exception
                        tr.Commit()
                    End Try

                End Using
            End Using

        End If
    End Sub


    ''' <summary>
    ''' Sets the rotation of the text inside the multileader with handle H. The layer is not
    ''' touched. rot uses the drawing API's angle unit, which is radians.
    ''' </summary>
    Public Shared Sub acadnet_primitive_MLeaderMtextRotate(ByVal H As String, ByVal rot As Double)

            Dim ed As Document
            Dim db As Database

            ed = acadnet_document_Get()
            db = ed.Database
            Dim Id As Teigha.DatabaseServices.ObjectId
           Dim hand As Teigha.DatabaseServices.Handle
            Using sLock As DocumentLock = ed.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim hId = Convert.ToInt64(H, 16)
                Try


                        hand = New Handle(hId)
                        Id = db.GetObjectId(False, hand, 0)
                        Dim ent As DatabaseServices.Entity
                        ent = DirectCast(tr.GetObject(Id, OpenMode.ForRead, False, True), Teigha.DatabaseServices.Entity)
                        ent.UpgradeOpen()
                    ' The leader's MText is read, rotated, and assigned back to the leader's MText
                    ' property. If the entity is not an MLeader, the DirectCast throws and the
                    ' catch commits with no change.
                    Dim mlText As MText = DirectCast(ent, MLeader).MText
                    mlText.Rotation = rot
                    DirectCast(ent, MLeader).MText = mlText
                    tr.Commit()
                Catch ex As System.Exception
                    tr.Commit()
                End Try

            End Using


        End Using
    End Sub

    ''' <summary>
    ''' Makes sure layer NewName exists in db, in a transaction of its own. A name that is already
    ''' there is left alone. The result is True in both cases, and any exception goes to the caller
    ''' uncaught.
    ''' </summary>
    Public Shared Function acadnet_add_Layer_to_DataBase(ByRef db As Database, ByVal NewName As String) As Boolean
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim LayerId = db.LayerTableId
            Dim layTab As Teigha.DatabaseServices.LayerTable
            layTab = tr.GetObject(db.LayerTableId, OpenMode.ForWrite)
            Dim bHasNew As Boolean = layTab.Has(NewName)
            Dim bSts As Boolean = False
            If bHasNew = False Then
                Dim layTabRec As New LayerTableRecord
                layTabRec.Name = NewName
                If Not layTab.IsWriteEnabled Then
                    layTab.UpgradeOpen()
                End If
                layTab.Add(layTabRec)
                ' The new record must be registered with the transaction after Add, so that it is
                ' committed into the layer table with it.
                tr.AddNewlyCreatedDBObject(layTabRec, True)
                bSts = True
            Else
                bSts = True
            End If
            tr.Commit()
            Return bSts
        End Using
    End Function

    ''' <summary>
    ''' Puts the entity with ObjectId ID on layer SloyName. An empty layer name does nothing. If db
    ''' is given, that database is edited directly with no document lock. Otherwise the active
    ''' document is used, locked, and only after acadnet_add_Layer succeeds.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLayerByID(ByVal ID As Teigha.DatabaseServices.ObjectId, ByVal SloyName As String, Optional ByRef db As Database = Nothing)
        If SloyName <> "" Then
            If Not db Is Nothing Then
                ' The Boolean result is ignored here. If the layer cannot be created, the layer
                ' assignment below throws, the catch swallows it, and the commit leaves the entity
                ' as it was.
                acadnet_add_Layer_to_DataBase(db, SloyName)
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try


                        Dim ent As DatabaseServices.Entity
                        ent = DirectCast(tr.GetObject(ID, OpenMode.ForRead, False, True), Teigha.DatabaseServices.Entity)
                        ent.UpgradeOpen()
                        ent.Layer = SloyName
                    Catch ex As System.Exception

                    End Try

                    tr.Commit()
                End Using
            Else
                If acadnet_add_Layer(SloyName) Then
                    Dim ed As Document
                    Dim db1 As Database

                    ed = acadnet_document_Get()
                    db1 = ed.Database
                    Using sLock As DocumentLock = ed.LockDocument()
                        Using tr As Transaction = db1.TransactionManager.StartTransaction()
                            Try


                                Dim ent As DatabaseServices.Entity
                                ent = DirectCast(tr.GetObject(ID, OpenMode.ForWrite, False, True), Teigha.DatabaseServices.Entity)
                                ent.UpgradeOpen()
                                ent.Layer = SloyName

                            Catch ex As System.Exception
                            End Try
                            tr.Commit()
                        End Using
                    End Using
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Explodes the entity ID into its parts, adds the parts to model space, and erases the
    ''' original. The database may be the active document's, used under a lock when db is Nothing,
    ''' or one passed in.
    ''' </summary>
    Public Shared Sub acadnet_primitive_ExplodeByID_OUTPROFIL(ByVal db As Database, ByVal ID As Teigha.DatabaseServices.ObjectId)

        If db Is Nothing Then 'случай локальной работы
            Dim ed As Document
            ed = acadnet_document_Get()
            If db Is Nothing Then db = ed.Database


            Using sLock As DocumentLock = ed.LockDocument()

                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        Dim ent As DatabaseServices.Entity
                        ent = DirectCast(tr.GetObject(ID, OpenMode.ForWrite, False, True), Teigha.DatabaseServices.Entity)
                        ent.UpgradeOpen()
                        Dim DBObjNewCol As New DBObjectCollection()
                        ' Explode only builds new entities in memory. They belong to no database
                        ' until they are appended to a block table record and registered with the
                        ' transaction.
                        ent.Explode(DBObjNewCol)
                        Dim bt As Teigha.DatabaseServices.BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                        ' The parts always go to model space, whatever block the original entity
                        ' belonged to.
                        Dim btr As Teigha.DatabaseServices.BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        For Each objNew As Teigha.DatabaseServices.Entity In DBObjNewCol
                            btr.AppendEntity(objNew)
                            tr.AddNewlyCreatedDBObject(objNew, True)
                        Next
                        ' The erase runs through acadnet_Primitive_DeleteByID with db passed, so
                        ' it uses a nested transaction inside this one. It takes the branch that
                        ' needs no lock.
                        acadnet_Primitive_DeleteByID(ID, db)

                    Catch ex As System.Exception
                    End Try

                    ' The commit runs even when the code above threw. Parts appended before the
                    ' failure are kept, and the original may still exist.
                    tr.Commit()
                End Using
            End Using
        Else
            'расчленение объекта ID с последующим удалением объекта ID
            Dim DBObjNewCol As New DBObjectCollection()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As Teigha.DatabaseServices.BlockTable
                Dim btr As Teigha.DatabaseServices.BlockTableRecord
                Try

                    bt = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                    btr = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Dim ent As DatabaseServices.Entity
                    ent = DirectCast(tr.GetObject(ID, OpenMode.ForWrite, False, True), Teigha.DatabaseServices.Entity)
                    ent.UpgradeOpen()
                    ent.Explode(DBObjNewCol)

                    For Each objNew As Teigha.DatabaseServices.Entity In DBObjNewCol
                        btr.AppendEntity(objNew)
                        tr.AddNewlyCreatedDBObject(objNew, True)
                    Next


                    acadnet_Primitive_DeleteByID(ID, db)
                Catch ex As System.Exception
                End Try

                tr.Commit()
            End Using
        End If


    End Sub

    ''' <summary>
    ''' Erases the entity whose hexadecimal handle is H in the active document. It returns True only
    ''' when Erase ran. An empty handle returns False at once.
    ''' </summary>
    Public Shared Function acadnet_Primitive_Delete(ByVal H As String) As Boolean
        If H = "" Then Return False
        Dim db As Database
        db = acadnet_document_GetDatabase()
        Dim ed As Document
        ed = acadnet_document_Get()
        Dim bRes As Boolean = False
        Using sLock As DocumentLock = ed.LockDocument()

            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim Id As Teigha.DatabaseServices.ObjectId
                    Dim hand As Teigha.DatabaseServices.Handle
                    ' Unlike acadnet_primitive_SetLayer, the parse is inside the Try. A handle
                    ' that is not hexadecimal, or is unknown, just leaves bRes False.
                    Dim hId = Convert.ToInt64(H, 16)
                    hand = New Handle(hId)
                    Id = db.GetObjectId(False, hand, 0)
                    Dim ent As DatabaseServices.Entity
                    ent = DirectCast(tr.GetObject(Id, OpenMode.ForRead, False, True), Teigha.DatabaseServices.Entity)
                    ent.UpgradeOpen()
                    ent.Erase()
                    bRes = True
                Catch ex As System.Exception

                End Try

                tr.Commit()
            End Using
        End Using
        Return bRes
    End Function
    ''' <summary>
    ''' Erases the entity ID and returns True when Erase succeeded. With no db it locks and uses the
    ''' active document. With db it opens its own transaction on that database, which may be nested
    ''' inside a caller's transaction, as in acadnet_primitive_ExplodeByID_OUTPROFIL.
    ''' </summary>
    Public Shared Function acadnet_Primitive_DeleteByID(ByVal ID As Teigha.DatabaseServices.ObjectId, Optional ByVal db As Database = Nothing) As Boolean
        Dim bRes As Boolean = False
        If db Is Nothing Then
            Dim ed As Document
            db = acadnet_document_GetDatabase()
            ed = acadnet_document_Get()

            Using sLock As DocumentLock = ed.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        Dim ent As DatabaseServices.Entity
                        ent = DirectCast(tr.GetObject(ID, OpenMode.ForWrite, False, True), Teigha.DatabaseServices.Entity)
                        ent.UpgradeOpen()
                        ent.Erase()
                        bRes = True
                    Catch ex As System.Exception
                    End Try

                    tr.Commit()
                End Using
            End Using
            Return bRes
        Else
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim ent As DatabaseServices.Entity
                    ent = DirectCast(tr.GetObject(ID, OpenMode.ForWrite, False, True), Teigha.DatabaseServices.Entity)
                    ent.UpgradeOpen()
                    ent.Erase()
                    bRes = True
                Catch ex As System.Exception

                End Try

                tr.Commit()
            End Using
            Return bRes
        End If
    End Function
    ''' <summary>
    ''' MText ExplodeFragments calls this once for each fragment. It appends the fragment's text to
    ''' psm_Vars.GetMLinesNorm, and also to GetMLinesUP when it is the top of a stack. Returning
    ''' Continue makes the explode visit every fragment. An exception on one fragment only skips
    ''' that fragment.
    ''' </summary>
    Private Shared Function acadnet_primitive_GetMtextLines(ByVal Param As MTextFragment, ByVal myData As Object) As Teigha.DatabaseServices.MTextFragmentCallbackStatus

        Try


            Dim txt As String
            Dim p_Loc As Point3d
            Dim UpStr As Boolean
            Dim NormStr As Boolean
            txt = Param.Text
            p_Loc = Param.Location
            UpStr = Param.StackTop
            NormStr = Param.StackBottom
            ' The top part of a stacked fraction is wrapped in carets, so "2" becomes "^2^". The
            ' bottom part is added unmarked.
            If UpStr = True Then txt = "^" & txt & "^"
            ' Line breaks are tracked only on plain fragments, using OldLoc as the position of the
            ' last plain fragment. Example: "A" at Y=10, then "B" at Y=10, then "C" at Y=5 gives
            ' "A", "B", and vbCrLf & "C". The first fragment is compared with itself, so it never
            ' gets a break.
            If Not UpStr And Not NormStr Then
                If OldLoc Is Nothing Then _
                 OldLoc = New psm_Kernel.piket(Param.Location.X, Param.Location.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                If p_Loc.Y < OldLoc.y Then
                    txt = vbCrLf + txt
                End If
                OldLoc = New psm_Kernel.piket(p_Loc.X, p_Loc.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            End If
            If UpStr = True Then psm_Vars.GetMLinesUP.Add(txt)
            psm_Vars.GetMLinesNorm.Add(txt)
        Catch ex As System.Exception
        End Try

        Return MTextFragmentCallbackStatus.Continue
    End Function

    ''' <summary>
    ''' Explodes ObjMT into fragments and joins their text, including the break markers the callback
    ''' adds. A Count of -1 joins all fragments. Any other Count joins the first Count fragments,
    ''' but only when at least that many exist: with 3 fragments, Count=2 joins two and Count=5
    ''' returns "".
    ''' </summary>
    Public Shared Function acadnet_primitive_getMtextFragments(ByVal ObjMT As MText, _
                                    Optional ByVal Count As Integer = -1, _
                                    Optional ByRef UpStr As List(Of String) = Nothing, Optional ByRef NormStr As List(Of String) = Nothing) As String

        ' The shared lists and OldLoc must be reset before exploding. Otherwise fragments from an
        ' earlier MText would be appended to these, and line comparisons would start from the
        ' earlier text's last position.
        psm_Vars.GetMLinesNorm.Clear()
        psm_Vars.GetMLinesUP.Clear()
        OldLoc = Nothing
        ObjMT.ExplodeFragments(New MTextFragmentCallback(AddressOf acadnet_primitive_GetMtextLines))
        ' The caller gets the shared list objects themselves, not copies. The next clear, from
        ' this method or from acadnet_primitive_Select_And_CanExplode, also empties the caller's
        ' lists.
        UpStr = psm_Vars.GetMLinesUP
        NormStr = psm_Vars.GetMLinesNorm
        Dim txt As String = ""
        If psm_Vars.GetMLinesNorm Is Nothing = False Then
            If Count = -1 Then
                For zz As Integer = 0 To psm_Vars.GetMLinesNorm.Count - 1

                    txt = txt + psm_Vars.GetMLinesNorm(zz)
                Next
            ElseIf psm_Vars.GetMLinesNorm.Count >= Count Then
                For zz As Integer = 0 To Count - 1

                    txt = txt + psm_Vars.GetMLinesNorm(zz)
                Next
            End If
        End If
        Return txt

    End Function

    ''' <summary>
    ''' Asks the user to pick one entity. For MText, ismText is set True, the text fragments are
    ''' collected into the shared psm_Vars lists, and "" is returned. For any other entity, the
    ''' handle is returned as a hexadecimal string and ismText keeps the value passed in.
    ''' </summary>
    Public Shared Function acadnet_primitive_Select_And_CanExplode(ByVal Usermsg As String, ByRef ismText As Boolean) As String
        Dim ent_handl As String
        Dim db As Database
        db = Application.DocumentManager.MdiActiveDocument.Database
        ent_handl = ""
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                psm_Vars.GetMLinesNorm.Clear()
                psm_Vars.GetMLinesUP.Clear()
                OldLoc = Nothing
                Dim pent_opts As New HostMgd.EditorInput.PromptEntityOptions(vbCrLf & Usermsg)
                Dim pent_res As HostMgd.EditorInput.PromptEntityResult
                pent_res = Application.DocumentManager.MdiActiveDocument.Editor.GetEntity(pent_opts)
                ' If the pick is cancelled, the result's ObjectId is not usable and GetObject
                ' throws. The bare Catch then makes the method return "".
                Dim fselect As DatabaseServices.Entity = tr.GetObject(pent_res.ObjectId, OpenMode.ForRead)

                If TypeOf fselect Is MText Then
                    ismText = True
                    DirectCast(fselect, MText).ExplodeFragments(New MTextFragmentCallback(AddressOf acadnet_primitive_GetMtextLines), "test")


                Else
                    ent_handl = fselect.Handle.ToString()
                End If
                tr.Commit()
            Catch

            End Try

        End Using
        Return ent_handl
    End Function

    ''' <summary>
    ''' Builds a selection filter from DXF group codes: 0 for entity type, 8 for layer, and 2 for
    ''' block name. Empty arguments are left out, so ("ROAD", "CIRCLE", "") gives {(0,"CIRCLE"),
    ''' (8,"ROAD")}. If all three are empty, the array stays Nothing.
    ''' </summary>
    Public Shared Function acadnet_filter_SetVals(ByVal LayerName As String, ByVal TypesObj As String, ByVal BlockName As String) As TypedValue()
        Dim TypVals As New List(Of TypedValue)
        If TypesObj <> "" Then TypVals.Add(New TypedValue(0, TypesObj))
        If LayerName <> "" Then TypVals.Add(New TypedValue(8, LayerName))
        If BlockName <> "" Then TypVals.Add(New TypedValue(2, BlockName))
        Dim tplVal() As TypedValue = Nothing
        ' The array grows by one slot per list entry. ReDim Preserve keeps the entries already
        ' copied.
        For jj As Integer = 0 To TypVals.Count - 1
            ReDim Preserve tplVal(jj)
            tplVal(jj) = TypVals(jj)
        Next
        Return tplVal
    End Function

    ''' <summary>
    ''' Selects every entity in the drawing that matches the layer, type, and block filter, without
    ''' prompting the user. It searches AcDoc, or acadnet_WorkDoc when AcDoc is Nothing. Any
    ''' exception returns Nothing.
    ''' </summary>
    Public Shared Function acadnet_primitive_Select(ByVal LayerName As String, ByVal TypesObj As String, Optional ByVal BlockName As String = "", Optional ByVal AcDoc As Document = Nothing) As HostMgd.EditorInput.SelectionSet
        Try
            Dim objFilter As New HostMgd.EditorInput.SelectionFilter(acadnet_filter_SetVals(LayerName, TypesObj, BlockName))

            Dim pResult As HostMgd.EditorInput.PromptSelectionResult = Nothing
            If AcDoc Is Nothing Then
                pResult = acadnet_WorkDoc.Editor.SelectAll(objFilter)
            Else
                pResult = AcDoc.Editor.SelectAll(objFilter)
            End If


            Return pResult.Value

        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the ObjectId of the first entity in the editor's last-created selection. On any
    ''' exception, Return Nothing gives the ObjectId structure its default value.
    ''' </summary>
    Public Shared Function acadnet_primitive_SelectLast() As Teigha.DatabaseServices.ObjectId
        Try
            Dim pResult As HostMgd.EditorInput.PromptSelectionResult


            pResult = acadnet_WorkDoc.Editor.SelectLast()

            Return pResult.Value.Item(0).ObjectId

        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Explodes entity id and then erases it, using the unshown helpers that find an entity and add
    ''' one. It has no exception handling, so a failure at any step goes to the caller. The parts
    ''' are added before the original is removed.
    ''' </summary>
    Public Shared Sub acadnet_primitive_ExplodeByID(id As Teigha.DatabaseServices.ObjectId)

        Dim objexp As Teigha.DatabaseServices.Entity
        Dim newobjs As Teigha.DatabaseServices.DBObjectCollection

        objexp = acadnet_Primitive_GetByID(id, Nothing, "", Nothing)
        newobjs = New Teigha.DatabaseServices.DBObjectCollection()
        objexp.Explode(newobjs)

        Dim newobj As Teigha.DatabaseServices.Entity
        For Each newobj In newobjs
            acadnet_add_entity(newobj, "", "")
        Next

        acadnet_Primitive_DeleteByID(id, Nothing)

    End Sub

    ''' <summary>
    ''' Asks the user to pick an entity and gives back its ObjectId, and fills H through
    ''' acadnet_Primitive_GetByID. Return codes: 0 success, 1 cancel or lookup failure, 2 prompt
    ''' error, 3 no input, 4 any other status. objID is set only on success.
    ''' </summary>
    Public Shared Function acadnet_Primitive_UserSelectObjID(ByVal User_Msg As String, ByRef objID As Teigha.DatabaseServices.ObjectId, ByRef H As String) As Integer
        Dim editor As HostMgd.EditorInput.Editor = acadnet_document_Get().Editor
        Dim opt_ent As HostMgd.EditorInput.PromptEntityOptions
        opt_ent = New HostMgd.EditorInput.PromptEntityOptions(vbCrLf & User_Msg & ": ")
        Dim res_ent As HostMgd.EditorInput.PromptEntityResult

        res_ent = editor.GetEntity(opt_ent)


        If res_ent.Status = HostMgd.EditorInput.PromptStatus.OK Then

            Try
                acadnet_Primitive_GetByID(res_ent.ObjectId, Nothing, H, Nothing)
                objID = res_ent.ObjectId
                Return 0
            Catch ex As System.Exception
                Return 1
            End Try
        ElseIf res_ent.Status = HostMgd.EditorInput.PromptStatus.Cancel Then
            Return 1
        ElseIf res_ent.Status = HostMgd.EditorInput.PromptStatus.Error Then
            Return 2
        ElseIf res_ent.Status = HostMgd.EditorInput.PromptStatus.None Then
            Return 3
        Else
            Return 4
        End If
    End Function

    ''' <summary>
    ''' Asks the user to pick an entity and appends a psm_Global.prim_info with its layer and a
    ''' Russian type label to psm_Vars.GetInfo. The return codes are the same as
    ''' acadnet_Primitive_UserSelectObjID. Types that are not tested here leave TypeObj at its
    ''' default.
    ''' </summary>
    Public Shared Function acadnet_Primitive_UserSelect(ByVal User_Msg As String) As Integer
        Dim cur_info As New psm_Global.prim_info
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = acadnet_document_GetDatabase()
        Dim editor As HostMgd.EditorInput.Editor = doc.Editor
        Dim opt_ent As HostMgd.EditorInput.PromptEntityOptions
        opt_ent = New HostMgd.EditorInput.PromptEntityOptions(vbLf & User_Msg)
        Dim res_ent As HostMgd.EditorInput.PromptEntityResult

        res_ent = editor.GetEntity(opt_ent)


        If res_ent.Status = HostMgd.EditorInput.PromptStatus.OK Then

            Try
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim ent_exp As DatabaseServices.Entity
                    ' TryCast gives Nothing for a non-entity object. Reading Layer then throws,
                    ' and the catch returns 1 before anything is added to GetInfo.
                    ent_exp = TryCast(tr.GetObject(res_ent.ObjectId, OpenMode.ForRead), DatabaseServices.Entity) 'тип выбранного примитива

                    cur_info.Layer = ent_exp.Layer
                    ' The tests are separate Ifs rather than ElseIf. Each listed type is a
                    ' distinct class, so at most one label is set.
                    If TypeOf ent_exp Is DatabaseServices.Circle Then
                        cur_info.TypeObj = "окружность"
                    End If
                    If TypeOf ent_exp Is DatabaseServices.Ellipse Then
                        cur_info.TypeObj = "эллипс"
                    End If
                    If TypeOf ent_exp Is DatabaseServices.Polyline2d Then
                        cur_info.TypeObj = "2d-полилиния"
                    End If
                    If TypeOf ent_exp Is DatabaseServices.Arc Then
                        cur_info.TypeObj = "дуга"
                    End If
                    If TypeOf ent_exp Is DatabaseServices.DBPoint Then
                        cur_info.TypeObj = "точка"
                    End If
                    If TypeOf ent_exp Is DatabaseServices.BlockReference Then
                        Dim block_ As DatabaseServices.BlockReference = ent_exp
                        cur_info.TypeObj = "блок"
                    Else
                        ' BlkName is cleared for every entity that is not a block reference.
                        cur_info.BlkName = ""
                    End If
                    tr.Commit()
                End Using
                psm_Vars.GetInfo.add(cur_info)

                Return 0
            Catch ex As System.Exception
                Return 1
            End Try
        ElseIf res_ent.Status = HostMgd.EditorInput.PromptStatus.Cancel Then
            Return 1
        ElseIf res_ent.Status = HostMgd.EditorInput.PromptStatus.Error Then
            Return 2
        ElseIf res_ent.Status = HostMgd.EditorInput.PromptStatus.None Then
            Return 3
        Else
            Return 4
        End If

    End Function

    Public Shared Function acadnet_Primitive_GetExtents_COM(ent As Teigha.DatabaseServices.Entity) As psm_Kernel.piket
        Dim acadObj As Object
        acadObj = Nothing
        If acadObj Is Nothing Then

                Return Nothing
        End If
        Dim p1(0 To 1) As Object

        Dim p3d As New ParameterModifier(2)
        p3d(0) = True
        p3d(1) = True
        Dim p3dm(0) As ParameterModifier
        p3dm(0) = p3d

        'получение габаритного бокса примитива
        acadObj.GetType().InvokeMember("GetBoundingBox",
                    BindingFlags.InvokeMethod, Nothing, acadObj, p1, p3dm, Nothing, Nothing)
        Dim r1 As New Teigha.Geometry.Point3d(DirectCast(p1(0), Double()))
        Dim r2 As New Teigha.Geometry.Point3d(DirectCast(p1(1), Double()))

        Dim H1 As New psm_Kernel.piket(r1.X, r1.Y, Nothing, Nothing, Nothing, Nothing, "", False)
        H1.Add(New psm_Kernel.piket(r2.X, r2.Y, Nothing, Nothing, Nothing, Nothing, "", False))
        Return H1
    End Function

End Class
