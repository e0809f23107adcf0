' Turns drawing content enclosed by user-picked contour polylines into blocks laid out side by
' side along the X axis, and gathers model-space entities that lie inside a polygon or a
' rectangle. PSM_MAKE_BLOCKS asks all its questions first and builds one block per contour through
' CREATE_BLOCK_FROM_RAMKA_OR_REGION. It then adds the results to the drawing and, in a second
' pass, moves each one to its slot and can draw A4 sheet frames around it. The remaining commands
' pass shared global state (triangle lists, routes, settings) to library helpers: 3D triangles,
' circles in place of lines, the licence server path, the organisation ID and a collision table
' copied to the clipboard.
#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports System.IO.Path
Imports System.Windows.Forms
Imports Teigha.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.VisualBasic.ApplicationServices

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system

Imports System.Collections.ObjectModel

Imports System.Xml.Serialization
Imports System.IO

Imports System.Linq

#End Region

Namespace PanelCommands

    Partial Public Class Commander

        ''' <summary>
        ''' Prompts come in a fixed order: contours, start point, scale, A4 frames yes/no, optional
        ''' specification table, sheet orientation or X step, and block frame yes/no. Any cancelled
        ''' prompt ends the command before anything is drawn.
        ''' </summary>
        <CommandMethod("PSM_MAKE_BLOCKS", CommandFlags.Modal)>
        Public Sub comm_array_block()
            Dim str_1 As String = "Укажите полилинию контура"
            Dim strType As String = "LWPOLYLINE"
            Dim strLayer As String = "*"
            ' Only lightweight polylines are accepted, from any layer.
            Dim UserSel1 As SelectionSet = acadnet_getSelectUserSet(str_1, strType, strLayer, "")

            If UserSel1 Is Nothing Then
                Return
            End If

            Dim db As Database = acadnet_document_GetDatabase()
            If db Is Nothing Then Return

            Dim colResEnts As New List(Of Entity)
            Dim pnt = acadnet_GetPoint("Укажите стартовую точку", "", False)
            If pnt Is Nothing Then Return

            ' A scale of zero or below, as from a cancelled distance prompt, ends the command.
            Dim Scale_Img As Double = acadnet_getDistance("Укажите масштаб изображения")
            If Scale_Img <= 0 Then Return


            Dim RISOWATX As String = acadnet_GetBoolYesNo("Рисовать рамки листов A4:")
            Dim tipLista As Double = 0
            Dim strTableHandle As String = ""
            Dim tblSpec As Table = Nothing
            If acadnet_Primitive_GetUserEnt(strTableHandle, "Укажите таблицу спецификации", "", False, False) Then
                tblSpec = CType(acadnet_Primitive_GetByHandle(strTableHandle, db), Table)
            End If
            ' rec_width is the horizontal distance between successive results. With frames it is
            ' 220 (portrait) or 307 (landscape); without frames it is the step the user types, and
            ' zero aborts. Example: start x 1000 and step 220 give slots at 1000, 1220, 1440.
            Dim rec_width As Double = 220
            If RISOWATX.ToUpper() = "ДА" Then
                If tipLista = 1 Then rec_width = 307
                ' Only the value 1 switches to the landscape width of 307; any other value keeps
                ' 220.
                tipLista = acadnet_getDistance("Укажите тип листа: 0-Книга, 1-Альбом")
                If tipLista = 1 Then rec_width = 307
            Else
                rec_width = acadnet_getDistance("Укажите шаг следования по оси X")
                If rec_width = 0 Then Return
            End If

            Dim RisovatRAMKA = acadnet_GetBoolYesNo("Рисовать рамку вокруг блока:")
            ' count grows only for contours that resolve to an entity, so layer suffixes and
            ' positions stay consecutive when a selection cannot be read.
            Dim count = 0
            For Each objUserSel As SelectedObject In UserSel1
                Dim strNewEntID As String = ""
                Dim pntEnt As piket = Nothing

                Dim ent As Entity = acadnet_Primitive_GetByID(objUserSel.ObjectId, Nothing, strNewEntID, pntEnt)
                If ent Is Nothing Then Continue For
                count += 1

                ' Each contour gets its own layer, padded to two digits: PSM_SKVA01, PSM_SKVA02
                ' and so on. A count of 100 would give three digits.
                Dim LayerSkvaziny = "PSM_SKVA" & Format(count, "00")


                Dim mGPCount As Integer = 0
                ' Reads the contour's vertices by handle into a piket polygon, which is handed to
                ' the block builder.
                Dim newCntRamka = acad_Primitive_Load_CoordPolyLine2D(ent.Handle.ToString, 0, mGPCount, False, False, False, True, False)
                ' This provisional point uses count starting at 1, so the first contour is offset
                ' by one step. The placement pass below recomputes every position from slot 0.
                Dim newPnt = New piket(pnt.x + count * rec_width, pnt.y, Nothing, Nothing, Nothing, Nothing, "", False)

                Dim NewObj As List(Of Entity) = Nothing
                ' The builder receives the contour, the source id, the scale, the contour's own
                ' layer, the provisional point and the block-frame choice. NewObj comes back with
                ' the entities it gathered, and these are used to fill the table copy.
                Dim rez = CREATE_BLOCK_FROM_RAMKA_OR_REGION(LayerSkvaziny, newCntRamka, objUserSel.ObjectId, db, Scale_Img, 1.6, ent.Layer, newPnt, True, (RisovatRAMKA.ToUpper() = "ДА"), NewObj, False)

                ' The specification table is cloned once per contour, and the text of each
                ' gathered entity is passed with the clone to Metka_tab_rec. The clone is queued
                ' only when NewObj exists, and it goes in ahead of that contour's block.
                If tblSpec IsNot Nothing Then
                    Dim tblClone As Object = tblSpec.Clone()
                    If NewObj IsNot Nothing Then
                        For Each objNew In NewObj
                            Dim strText As String = psm_Cmd.psm_commads.getText(objNew)
                            Metka_tab_rec(tblClone, strText)
                        Next
                        colResEnts.Add(CType(tblClone, Entity))
                    End If
                End If

                If rez IsNot Nothing AndAlso rez.Ent IsNot Nothing Then
                    colResEnts.Add(rez.Ent)
                End If

            Next

            ' Nothing is written when no contour produced either a block or a table copy.
            If colResEnts.Count = 0 Then Return

            Dim arRes = colResEnts.ToArray
            Dim mAcst As New List(Of String)
            For Each objRes In colResEnts
                Dim tempID As String = ""
                ' All results are added to the drawing first. Their handles are kept so the
                ' placement loop can reopen them as database entities.
                Call acadnet_add_entity(objRes, tempID, "")
                mAcst.Add(tempID)
            Next
            ' The slot index restarts at 0 and advances only after a block reference. A table
            ' clone therefore lands on the same point as the block that follows it: the first
            ' contour's table and block both centre on the start point, and the second pair
            ' centres one step to the right.
            count = 0
            For Each id In mAcst
                Dim ent As Entity = acadnet_Primitive_GetByHandle(id, New ObjectId(), False)
                If Not ent Is Nothing Then
                    Dim newPnt = New piket(pnt.x + count * rec_width, pnt.y, Nothing, Nothing, Nothing, Nothing, "", False)
                    ' The move vector is the target minus the current centre, so the entity's
                    ' centre ends up on the target. The centre is read again after the move so
                    ' that the frames are placed from the final position.
                    Dim CenterBlock = acadnet_primitive_GetCentr(ent.Handle.ToString())
                    Dim vector = New piket(newPnt.x - CenterBlock.x, newPnt.y - CenterBlock.y, Nothing, Nothing, Nothing, Nothing, "", False)
                    acadnet_Primitive_move(id, vector, db)
                    CenterBlock = acadnet_primitive_GetCentr(ent.Handle.ToString())
                    If TypeOf ent Is Teigha.DatabaseServices.BlockReference Then
                        If RISOWATX.ToUpper() = "ДА" Then

                            ' Frames are set relative to the block centre. The outer sheet is 210
                            ' by 297 (portrait) or 297 by 210 (landscape), shifted 7.5 left and
                            ' 111 down. The inner border is shifted 106 down. The 185 by 55 stamp
                            ' shares the inner border's centre in portrait and is moved 43.5 to
                            ' the right in landscape.
                            If tipLista = 0 Then
                                Call acadnet_add_RectByCenterX(New piket(CenterBlock.x - 7.5, CenterBlock.y - 111, Nothing, Nothing, Nothing, Nothing, "", False), 7, New piket(210, 297, Nothing, Nothing, Nothing, Nothing, "", False), "", "_psm_ramka_внешняя")
                                Call acadnet_add_RectByCenterX(New piket(CenterBlock.x, CenterBlock.y - 106, Nothing, Nothing, Nothing, Nothing, "", False), 7, New piket(185, 287, Nothing, Nothing, Nothing, Nothing, "", False), "", "_psm_ramka_внутрення")
                                Call acadnet_add_RectByCenterX(New piket(CenterBlock.x, CenterBlock.y - 106, Nothing, Nothing, Nothing, Nothing, "", False), 7, New piket(185, 55, Nothing, Nothing, Nothing, Nothing, "", False), "", "_psm_ramka_штамп")
                            Else
                                Call acadnet_add_RectByCenterX(New piket(CenterBlock.x - 7.5, CenterBlock.y - 111, Nothing, Nothing, Nothing, Nothing, "", False), 7, New piket(297, 210, Nothing, Nothing, Nothing, Nothing, "", False), "", "_psm_ramka_внешняя")
                                Call acadnet_add_RectByCenterX(New piket(CenterBlock.x, CenterBlock.y - 106, Nothing, Nothing, Nothing, Nothing, "", False), 7, New piket(272, 200, Nothing, Nothing, Nothing, Nothing, "", False), "", "_psm_ramka_внутрення")
                                Call acadnet_add_RectByCenterX(New piket(CenterBlock.x + 43.5, CenterBlock.y - 106, Nothing, Nothing, Nothing, Nothing, "", False), 7, New piket(185, 55, Nothing, Nothing, Nothing, Nothing, "", False), "", "_psm_ramka_штамп")

                            End If

                        End If

                        ' Only block references advance the slot, which keeps table clones paired
                        ' with their blocks.
                        count += 1

                    End If

                End If

            Next

        End Sub
        Public Sub Metka_tab_rec(ByRef tab As Table, crit As String)

        End Sub

        ''' <summary>
        ''' Clones every model-space entity whose centre lies inside the polygon reg and widens
        ''' minx, miny and maxx with its extents. The caller must seed these bounds, because they
        ''' are only ever pushed outward. While isSkva holds, it records the highest top of circles
        ''' on layer _PSM_CNT in gMaxY and takes the first text on layer _PSM_SKVA_NUM as skvaName.
        ''' Taking that text clears isSkva, so circles met after it no longer count toward gMaxY. It
        ''' can also erase the originals.
        ''' </summary>
        Public Sub get_obj_from_Region(reg As piket,
                                       ByRef obj As List(Of Entity),
                                       self As ObjectId,
                                       idOrig As ObjectId,
                                       notSloy As String,
                                       ByRef minx As Double,
                                       ByRef miny As Double,
                                       ByRef maxx As Double,
                                       ByRef skvaName As String,
                                       isSkva As Boolean,
                                       ByRef gMaxY As Double,
                                       IncludeSelfRegion As Boolean,
                                       ClearObj As Boolean)
            ' gMaxY stays -1 when no qualifying circle is found.
            gMaxY = -1
            If obj Is Nothing Then obj = New List(Of Entity)

            ' Works on the active document and locks it, since entities may be erased inside the
            ' transaction.
            Dim doc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            If doc Is Nothing Then Return


            Dim db As Database = doc.Database
            Using doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                    Dim btr As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                    Dim blockTblRcrdEnumerator As BlockTableRecordEnumerator =
                        btr.GetEnumerator()

                    ' With the enumerator, we can execute MoveNext to 
                    ' advance to the next item in the collection...

                    Dim w As ObjectId

                    Dim dbObj As DBObject


                    While blockTblRcrdEnumerator.MoveNext()

                        w = blockTblRcrdEnumerator.Current()
                        ' self and idOrig are skipped unless IncludeSelfRegion is set.
                        If (w <> self And w <> idOrig) Or IncludeSelfRegion Then
                            dbObj = tr.GetObject(w, OpenMode.ForRead)
                        Else
                            Continue While
                        End If

                        ' An empty notSloy turns off the layer exclusion, so every layer is
                        ' considered.
                        If dbObj IsNot Nothing AndAlso dbObj.IsErased = False AndAlso TypeOf dbObj Is Entity AndAlso (CType(dbObj, Entity).Layer <> notSloy Or notSloy = "") Then
                            ' An entity whose extents or centre cannot be computed throws; it is
                            ' skipped silently and the scan goes on.
                            Try

                                Dim vObj As Teigha.DatabaseServices.Extents3d = CType(dbObj, Entity).GeometricExtents
                                Dim cntObj = acadnet_primitive_GetCentr_ByEnt(dbObj)
                                ' Inclusion is judged by the centre point alone, so an entity that
                                ' sticks out of the polygon is still taken.
                                If reg.InPolygon(cntObj.x, cntObj.y) Then

                                    Dim bDbText = TypeOf dbObj Is DBText
                                    Dim bMText = TypeOf dbObj Is MText
                                    Dim bLine = TypeOf dbObj Is Teigha.DatabaseServices.Line
                                    ' Text, multiline text and lines are cloned but do not widen
                                    ' the bounds.
                                    If bDbText = False And bMText = False And bLine = False Then
                                        minx = Math.Min(vObj.MinPoint.X, minx)
                                        miny = Math.Min(vObj.MinPoint.Y, miny)
                                        maxx = Math.Max(vObj.MaxPoint.X, maxx)

                                    End If

                                    If isSkva AndAlso TypeOf dbObj Is Circle AndAlso CType(dbObj, Circle).Layer = ("_PSM_CNT") Then
                                        gMaxY = Math.Max(vObj.MaxPoint.Y, gMaxY)
                                    End If

                                    If TypeOf dbObj Is Entity Then
                                        ' The clones are not added to any database; the caller
                                        ' receives them through obj.
                                        Dim objClone = CType(CType(dbObj, Entity).Clone(), Entity)
                                        obj.Add(objClone)
                                    End If

                                    If isSkva AndAlso TypeOf dbObj Is DBText Then
                                        Dim txt As DBText = dbObj
                                        If txt.Layer.ToUpper() = "_PSM_SKVA_NUM" Then
                                            isSkva = False
                                            skvaName = txt.TextString
                                        End If
                                    End If

                                    ' With ClearObj set, the source entity is erased after its
                                    ' clone has been taken.
                                    If ClearObj Then Call acadnet_Primitive_DeleteByID(dbObj.ObjectId, db)
                                End If

                            Catch ex As System.Exception

                            End Try

                        End If
                    End While

                    ' Committing makes any erasures permanent; collecting entities alone does not
                    ' change the drawing.
                    tr.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Works like get_obj_from_Region but tests the centre against a rectangle with InRect. It
        ''' always skips self and idOrig, lets every entity type widen the bounds, and never erases
        ''' anything. It returns False only when there is no active document; entities that fail are
        ''' skipped and the result stays True.
        ''' </summary>
        Public Function get_obj_from_ramka(rect As piket, ByRef obj As List(Of Entity), self As ObjectId, idOrig As ObjectId, notSloy As String, ByRef minx As Double, ByRef miny As Double, ByRef maxx As Double) As Boolean
            Dim error_res = 0
            If obj Is Nothing Then obj = New List(Of Entity)

            Dim doc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            If doc Is Nothing Then Return False


            Dim db As Database = doc.Database
            Using doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                    Dim btr As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                    Dim blockTblRcrdEnumerator As BlockTableRecordEnumerator =
                        btr.GetEnumerator()

                    ' With the enumerator, we can execute MoveNext to 
                    ' advance to the next item in the collection...

                    Dim w As ObjectId

                    Dim dbObj As DBObject


                    While blockTblRcrdEnumerator.MoveNext()

                        w = blockTblRcrdEnumerator.Current()
                        If w <> self And w <> idOrig Then
                            dbObj = tr.GetObject(w, OpenMode.ForRead)
                        Else
                            Continue While
                        End If
                        If dbObj IsNot Nothing AndAlso dbObj.IsErased = False AndAlso TypeOf dbObj Is Entity AndAlso (CType(dbObj, Entity).Layer <> notSloy Or notSloy = "") Then
                            Try

                                Dim vObj As Teigha.DatabaseServices.Extents3d = CType(dbObj, Entity).GeometricExtents
                                Dim cntObj = acadnet_primitive_GetCentr_ByEnt(dbObj)
                                If rect.InRect(cntObj) Then
                                    minx = Math.Min(vObj.MinPoint.X, minx)
                                    miny = Math.Min(vObj.MinPoint.Y, miny)
                                    maxx = Math.Max(vObj.MaxPoint.X, maxx)
                                    obj.Add(CType(dbObj, Entity).Clone())
                                End If


                            Catch ex As System.Exception
                                error_res = 1
                            End Try

                        End If
                    End While

                    tr.Commit()
                End Using
            End Using
            Return True
        End Function

        <CommandMethod("PSM_3D", CommandFlags.Modal)>
        Public Shared Sub PSM_3D_TRG()
            Try
                ' The second call passes True for the RedTreangles list. Any exception is
                ' swallowed, so a failure in either call leaves whatever was already drawn.
                acad_primitive_Add_3dTreangs(psm_Global.psm_Vars.Treangles, False)
                acad_primitive_Add_3dTreangs(psm_Global.psm_Vars.RedTreangles, True)
            Catch ex As System.Exception
            End Try
        End Sub

        <CommandMethod("PSM_PCIR", CommandFlags.Modal)>
        Public Shared Sub PSM_PNT_TO_CIR()
            ' Delegates to the library routine that converts points to circles.
            acad_primitive_pointToCircle()
        End Sub

        <CommandMethod("PSM_LN_EPS", CommandFlags.Modal)>
        Public Shared Sub PSM_LINE_TO_CIR()


            ' The entity picked after the active-file check is the reference: its layer decides
            ' which lines are converted.
            If Not Get_ActiveFile() Then Exit Sub

            Dim str_1 = ""
            If acadnet_Primitive_GetUserEnt(str_1, "Укажите элемент на чертеже, который вы считаете отметкой", "", False, False) = False Then Exit Sub

            Dim db As Database = acadnet_document_GetDatabase()
            Dim objBoundEnt As Entity = acadnet_Primitive_GetByHandle(str_1, db)
            If objBoundEnt Is Nothing Then Exit Sub

            Dim layerName = objBoundEnt.Layer
            ' Selects every LINE on the reference entity's layer, then asks the user to confirm,
            ' showing the count of lines found.
            Dim userSel As SelectionSet = acadnet_primitive_Select(layerName, "LINE", "", Nothing)
            If userSel Is Nothing Then Exit Sub
            Dim countEnts = userSel.Count
            If countEnts = 0 Then
                Exit Sub
            End If
            If MsgBoxResult.Yes <> psm_Msg_Box($"Найдено {countEnts} отрезков в слое {layerName}" & vbNewLine &
                          "Вы хотите их преобразовать в окружности", MsgBoxStyle.YesNo, "ПС Профиль") Then Exit Sub

            For Each objUserSel As SelectedObject In userSel
                Dim tmpID As String = ""
                Dim pntTmp As piket = Nothing
                Dim objLine As Teigha.DatabaseServices.Line = acadnet_Primitive_GetByID(objUserSel.ObjectId, Nothing, tmpID, pntTmp)
                If objLine IsNot Nothing Then
                    ' Each line's centre gets an ellipse on layer _PSM_GORIZONTALI. The lines
                    ' themselves stay in the drawing.
                    Dim centr = acadnet_primitive_GetCentr(objLine.Handle.ToString())
                    If centr IsNot Nothing Then
                        Call acadnet_add_Ellipse(centr, 0.2, 6, "", 1, "", "_PSM_GORIZONTALI", 0, 0)
                    End If
                End If
            Next

        End Sub

        <CommandMethod("PSM_LSP")>
        Public Shared Sub PSM_SET_LOCAL_PATH()
            ' The current setting is offered as the default. The path must exist and must start
            ' with one of the network drive prefixes from GetNetDrivers; the comparison is
            ' case-sensitive.
            Dim msNewPath = InputBox("Путь к локальному серверу лицензий", "ПС Профиль", psmSettings.LSP)
            If Not IO.Directory.Exists(msNewPath) Then

                psm_Msg_Box("Ошибка 335: Сетевой путь не найден!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return
            End If
            Dim disk = GetNetDrivers()
            If disk.Count = 0 Then
                psm_Msg_Box("Ошибка 335: Сетевой путь не найден!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return
            End If

            ' When no prefix matches, the command ends without a message and nothing is saved.
            Dim fnd = disk.Find(Function(p) msNewPath.StartsWith(p))
            If fnd IsNot Nothing Then
                psm_Msg_Box("Путь установлен", MsgBoxStyle.OkOnly, "ПС Профиль")
                psmSettings.LSP = msNewPath
                psmSettings.Save()
            End If

        End Sub

        <CommandMethod("PSM_INIT")>
        Public Shared Sub PSM_SHOW_MAIN_WINDOW()
            ' PSM_INIT and PSM_I start the application the same way.
            APP_START(False, False)
            Return
        End Sub

        <CommandMethod("PSM_SET_ID")>
        Public Shared Sub PSM_SET_ID()

            ' Non-numeric input, or an empty string from a cancelled dialog, leaves the ID
            ' unchanged without a message. Accepted values run from 1 to 9998. The ID is also
            ' stored as four digits, so 42 becomes "0042".
            Dim ss = InputBox("Введите новый ID организации:", "ПС Профиль", "0")
            Dim ID As Integer = 0
            If Integer.TryParse(ss, ID) Then
                If ID > 0 And ID < 9999 Then
                    psm_sys.OrgID = ID
                    OrgID_FORMAT = Format(ID, "0000")
                Else
                    MsgBox("Ошибка 91: Число должно быть целым в диапазоне 0..9999", MsgBoxStyle.OkOnly, "ПС Профиль")
                End If
            End If

        End Sub

#Region "CDEBUG"
        ''''''''''''''''''CDEBUG''''ТЕСТ''''''''''''''''
        <CommandMethod("PSM_TEST_ADD_TRG")>
        Public Shared Sub COMM_TEST_ADD_TRG()

            Dim B As Boolean = False
            ' Passes a False flag by reference to the older triangle-adding command.
            psm_Cmd.psm_commads.COMM_ADD_TREANG_OLD(B)
            Return

        End Sub
        <CommandMethod("PSM_I", CommandFlags.Modal)>
        Public Shared Sub PSM_SHOW_MAIN_WINDOW_1()
            APP_START(False, False)
            Return
        End Sub
        <CommandMethod("PSM_TRS_COLLIS")>
        Public Shared Sub COMM_TRS_COLLIS()
            ' Every route is recalculated before any collision check runs, so each check sees the
            ' updated data of all routes.
            Dim mTrasses As Trasses = psm_Global.psm_Vars.PrTrasses
            Dim res As List(Of String)
            For Each objTrassa As Trassa In mTrasses
                objTrassa.CALC_BLACK_ZEM()
                psm_Cmd.psm_commads.COMM_CALC_EXIST_PERES("all", objTrassa)
                psm_Cmd.psm_commads.COMM_CALC_PR_PERES(2, objTrassa)
                psm_Cmd.psm_commads.COMM_CALC_PR_PERES(3, objTrassa)
            Next

            ' calc_collision appends its lines to res. They are joined with CRLF and put on the
            ' clipboard only when at least one line was produced.
            res = New List(Of String)
            For Each objTrassa As Trassa In mTrasses
                Call psm_Cmd.psm_commads.calc_collision(objTrassa, res)
            Next
            Dim textres = ""
            For Each lne As String In res
                textres &= lne & vbCrLf
            Next
            If textres <> "" Then
                Clipboard.SetText(textres)
                psm_Msg_Box("Таблица коллизий в буфере обмена!", MsgBoxStyle.OkOnly, "ПС Профиль")
            End If
        End Sub

#End Region

    End Class
End Namespace
