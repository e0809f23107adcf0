' Checks a Trassa before profile output, builds ruler, grid and scheme primitives, and loads
' header templates ("shapky") from a DWG into the shared Libs_Shaps list. The import path reads a
' separate Database and explodes each qualifying block reference in model space. It then passes
' every resulting entity through acadnet_getObjForShapka, which turns it into a Piket relative to
' the block's insertion point and widens a running bounding range. The methods also read shared
' state: psmSettings, which the import requires to be set, and PrTrasses and ActiveTrassa, which
' the scheme drawing uses.
Imports psm_ac.psm_ac_events
Imports psm_ac.psm_ac_out_profil
Imports obmevel
Imports obmevel.psm_knl.psm_global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_intf.psm_class_interface_library
Imports acad_function_net
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports obmevel.psm_knl.psm_function_math
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_pos_events
Imports obmevel.psm_knl.psm_pos_classes
Imports obmevel.psm_knl.psm_pos_settings_functions
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_pos_catalog_functions
Imports obmevel.psm_knl.psm_Kernel

Partial Public Class psm_out
    ''' <summary>
    ''' Error codes returned by psmOut_profil_Proverka; a result of 0 means the route may be drawn.
    ''' </summary>
    Public Const OUT_ERR_NOT_AXE As Integer = 1
    Public Const OUT_ERR_NOT_SHP As Integer = 2
    Public Const OUT_ERR_NOT_KOT As Integer = 3


#Region "Деталировка"
    Public Shared Colodec_V_Locals_ALL As List(Of pos_VData)
#End Region

#Region "Процедуры на уровне открытия проекта"
#Region "1. Подготовка документа"

    ''' <summary>
    ''' The axis is tested first, so a route missing both its axis and its header returns
    ''' OUT_ERR_NOT_AXE. A missing header is repaired only for the communication types matched
    ''' below, and those cases return 0.
    ''' </summary>
    Public Shared Function psmOut_profil_Proverka(ByRef trs As Trassa, isRecalc As Boolean) As Integer
        If trs.AXE Is Nothing Then
            Return OUT_ERR_NOT_AXE
        ElseIf trs.MyShapka Is Nothing Then
            ' TypeComm is compared against exact literal strings, so any other spelling falls
            ' through to OUT_ERR_NOT_SHP.
            If trs.TypeComm = "Бытовая канализация" Or trs.TypeComm = "Дождевая канализация" Or trs.TypeComm = "Дренаж" Then
                trs.ShapkaName = "КАНАЛИЗАЦИЯ"
                ' The new header name is saved before the property grid is pointed back at the
                ' active route, so the grid is reselected after the change is stored.
                trs.SaveLocal_MainData()

                CType(Fmain_, FrmMain).PropObj.SelectedObject = ActiveTrassaE()
                Return 0
            ElseIf trs.TypeComm = "Водопровод" Then
                trs.ShapkaName = "ВОДОПРОВОД"
                trs.SaveLocal_MainData()

                CType(Fmain_, FrmMain).PropObj.SelectedObject = ActiveTrassaE()
                Return 0
            ElseIf trs.TypeComm = "Напорная канализация" Then
                ' Pressure sewer shares the same header name as water supply.
                trs.ShapkaName = "ВОДОПРОВОД"
                trs.SaveLocal_MainData()

                CType(Fmain_, FrmMain).PropObj.SelectedObject = ActiveTrassaE()
                Return 0
            Else
                ' Any other TypeComm, including an empty one, leaves ShapkaName unchanged.
                Return OUT_ERR_NOT_SHP
            End If
        Else
            Return 0
        End If
    End Function

#End Region

#Region "2 Подготовка документа"
    ''' <summary>
    ''' Returns 0 whether or not trs is Nothing, so callers cannot learn from the result whether
    ''' EditExternalDrawing ran.
    ''' </summary>
    Public Shared Function psmOut_profil_draw(ByVal trs As Trassa,
                                             ByVal Path_Out As String,
                                             ByVal AsSaveFile As Boolean,
                                             ByVal controlAudit As Boolean, ByVal fl As Boolean) As Integer
        If (Not trs Is Nothing) Then
            EditExternalDrawing(trs, Path_Out, AsSaveFile, controlAudit, fl)
        End If
        Return 0
    End Function
#End Region

#End Region

#Region "ЛИНЕЙКА"
    ''' <summary>
    ''' Appends primitives to ents and does not clear it, so callers collect the ruler together with
    ''' their own entities.
    ''' </summary>
    Public Shared Sub COMM_DRAW_LINEYLKA(ByVal trs As Trassa, ByVal RightSh As Boolean, ByRef ents As List(Of acad_ImageDataPrimitive))

        Dim tmaxlevels As Integer = trs.CountMaxLevels

        ' The ruler gets two rows more than the route's deepest level count.
        acadnet_Createimage_Lineyka(trs, ents, tmaxlevels + 2, 0.2, 1, RightSh)

        ' Horizontal grid lines run from x = 0 to the last base x of the first relief line, one
        ' unit apart above _UGor. For example, with tmaxlevels = 5 the loop adds lines at _UGor+1,
        ' _UGor+2 and _UGor+3; with 2 or fewer levels none are added.
        If psmSettings.HorGridLine = "Да" Then
            Dim zeroX As Integer = 0
            ' This needs at least one relief line whenever the grid setting is on.
            Dim LastX As Double = trs.RelefLines(0).Lastbase.x
            For i As Integer = 1 To tmaxlevels - 2
                ents.Add(acadnet_CreateImage_line(New Piket(zeroX, trs._UGor + i), New Piket(LastX, trs._UGor + i), 7, LineWeight.ByLayer, "_PSM_GRID_GORIZONT", "", Nothing))
            Next

        End If
    End Sub
#End Region


    ''' <summary>
    ''' возвращает дескриптор первого объекта DBText в пространстве модели
    ''' </summary>
    ''' <returns>
    ''' строка дескриптора, пустая строка, если текст не найден, или Nothing при ошибке
    ''' </returns>
    Public Shared Function acadnet_getDBtext_from_DataBase(ByVal db As Database) As String
        ' Stays empty when model space holds no DBText; Nothing is returned only on an exception,
        ' so callers can tell "not found" from "failed".
        Dim strTable As String = ""
        Try
            Dim myTrans As Transaction = db.TransactionManager.StartTransaction()
            Using (myTrans)
                Dim myBlockTable As BlockTable = CType(myTrans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim myBtr As BlockTableRecord = CType(myTrans.GetObject(myBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                Dim blockId As ObjectId
                For Each blockId In myBtr
                    Dim blockObj As DBObject = myTrans.GetObject(blockId, OpenMode.ForRead)
                    If TypeOf (blockObj) Is DBText Then
                        Dim dbText As DBText = CType(blockObj, DBText)
                        strTable = dbText.Handle.ToString
                        ' Only the first DBText met in model space iteration order is reported.
                        Exit For
                    End If
                Next
                myTrans.Commit()
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
        Return strTable
    End Function

    ''' <summary>
    ''' Converts one exploded block entity into a Piket offset from instPnt. Text yields FREE_TEXT,
    ''' or KEY_TEXT plus a separate key Piket in pKey. A Line yields its two end offsets and widens
    ''' mm, whose own point is the minimum corner and whose base is the maximum. Other entity types,
    ''' and Nothing, return Nothing and leave pKey untouched.
    ''' </summary>
    Public Shared Function acadnet_getObjForShapka(ByVal instPnt As Piket, ByVal textPnt As Piket, ByVal CurrEnt As Entity, ByRef mm As Piket, ByVal StrTxt As String, ByVal rot As Double, ByVal sloy As String, ByRef pKey As Piket) As Piket
        If CurrEnt Is Nothing Then
            Return Nothing
        Else
            If TypeOf (CurrEnt) Is DBText Then
                Dim txtv As String = StrTxt
                Dim Dtxtv As Double = -1.0
                ' Str_find_Key_Shapka decides whether the text is a key; on success it fills txtv
                ' and Dtxtv, which are stored on the key Piket as ID and H2.
                If Not Str_find_Key_Shapka(StrTxt, txtv, Dtxtv) Then
                    ' The offset is the text point minus the insertion point: a text at (105, 20)
                    ' in a block inserted at (100, 10) is stored at (5, 10).
                    Dim firstLine As New Piket(CType(textPnt, Psm_Point2D).x - CType(instPnt, Psm_Point2D).x, _
                                                 CType(textPnt, Psm_Point2D).y - CType(instPnt, Psm_Point2D).y)
                    firstLine.Add(New Piket(CType(firstLine, Psm_Point2D).x, _
                                           CType(firstLine, Psm_Point2D).y))
                    firstLine.ID = "FREE_TEXT"
                    firstLine.Name = StrTxt
                    firstLine.Rotate = rot
                    firstLine.H1 = New descrH(0.3)
                    Return firstLine
                Else
                    ' Key text produces two Pikets at the same offset: txtCon goes to pKey with
                    ' the layer as Name, and txtConnect is returned for drawing with the original
                    ' string as Name.
                    Dim txtConnect As New Piket(CType(textPnt, Psm_Point2D).x - CType(instPnt, Psm_Point2D).x, _
                                                 CType(textPnt, Psm_Point2D).y - CType(instPnt, Psm_Point2D).y)
                    Dim txtCon As New Piket(CType(txtConnect, Psm_Point2D).x, _
                                           CType(txtConnect, Psm_Point2D).y)
                    txtCon.ID = txtv
                    txtCon.Name = sloy
                    txtCon.Rotate = rot
                    txtCon.H1 = New descrH(0.1)
                    txtCon.H2 = New descrH(Dtxtv)
                    pKey = txtCon
                    txtConnect.Add(New Piket(CType(txtConnect, Psm_Point2D).x, _
                                          CType(txtConnect, Psm_Point2D).y))
                    txtConnect.ID = "KEY_TEXT"
                    txtConnect.Name = StrTxt
                    txtConnect.Rotate = rot
                    txtConnect.H1 = New descrH(0.1)
                    Return txtConnect
                End If

            ElseIf TypeOf (CurrEnt) Is Line Then
                Dim ln As Line = CType(CurrEnt, Line)
                Dim firstLine As New Piket(ln.StartPoint.X - CType(instPnt, Psm_Point2D).x, _
                                           ln.StartPoint.Y - CType(instPnt, Psm_Point2D).y)
                firstLine.Add(New Piket(ln.EndPoint.X - CType(instPnt, Psm_Point2D).x, _
                                       ln.EndPoint.Y - CType(instPnt, Psm_Point2D).y))
                firstLine.Name = "_LINE"
                ' For lines the layer name is kept in ID and the fixed marker "_LINE" in Name, the
                ' reverse of where text keeps its data.
                firstLine.ID = ln.Layer
                ' Both stored points are folded into the range. Starting from the zero range at
                ' the origin, a line from (-2, 3) to (4, -1) gives a minimum of (-2, -1) and a
                ' maximum of (4, 3).
                CType(mm, Psm_Point2D).x = Math.Min(CType(mm, Psm_Point2D).x, Math.Min(CType(firstLine, Psm_Point2D).x, CType(firstLine.base, Psm_Point2D).x))
                CType(mm, Psm_Point2D).y = Math.Min(CType(mm, Psm_Point2D).y, Math.Min(CType(firstLine, Psm_Point2D).y, CType(firstLine.base, Psm_Point2D).y))
                CType(mm.base, Psm_Point2D).x = Math.Max(CType(mm.base, Psm_Point2D).x, Math.Max(CType(firstLine, Psm_Point2D).x, CType(firstLine.base, Psm_Point2D).x))
                CType(mm.base, Psm_Point2D).y = Math.Max(CType(mm.base, Psm_Point2D).y, Math.Max(CType(firstLine, Psm_Point2D).y, CType(firstLine.base, Psm_Point2D).y))
                Return firstLine
            Else
                Return Nothing
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns False when settings are missing or reading the blocks fails. An exception from
    ''' ReadDwgFile is rethrown after disposal instead of being turned into False.
    ''' </summary>
    Public Shared Function acadnet_shapky_import(ByVal DwgFileName As String) As Boolean
        If psmSettings Is Nothing Then
            psm_Msg_Box("Нет объекта настроек!",, "ПС Профиль")
            Return False
        End If

        Dim flag As Boolean = False

        Dim Db As New Database
        Try
            Db.ReadDwgFile(DwgFileName, System.IO.FileShare.Read, False, Nothing)
        Catch
            Db.Dispose()
            Throw
        End Try

        Dim myTrans As Transaction = Db.TransactionManager.StartTransaction()

        Dim SLayers As New List(Of String)
        ' The library is emptied before reading, so a failure part way leaves only the shapes
        ' added before the error.
        Libs_Shaps.Clear()

        Try
            Using (myTrans)
                Dim BlockTable As BlockTable = CType(myTrans.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim BtMs As BlockTableRecord = CType(myTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)

                For Each blockId As ObjectId In BtMs
                    Dim _dbObj As DBObject = myTrans.GetObject(blockId, OpenMode.ForRead)
                    If TypeOf _dbObj Is BlockReference Then

                        Dim blk As BlockReference = DirectCast(_dbObj, BlockReference)
                        Dim initPt As Point3d = blk.Position
                        Dim blkLay = DirectCast(blk, Entity).Layer
                        Dim initPoint As New Piket(initPt.X, initPt.Y)

                        ' Blocks on layer "0" are ignored; every other layer names one header
                        ' shape.
                        If blkLay <> "0" Then
                            ' A layer is recorded only once a shape is accepted, so the first
                            ' block per layer that yields objects wins. A later block on a layer
                            ' whose earlier block produced nothing can still define it.
                            If SLayers.IndexOf(blkLay) < 0 Then
                                Dim shp As New Shap(blkLay)
                                Dim coll As DBObjectCollection = New DBObjectCollection

                                ' Explode fills coll with new entities and leaves the block
                                ' reference itself unchanged.
                                blk.Explode(coll)
                                Dim cnt_obj As Integer = 0
                                ' The range starts as a zero-length line at the insertion point,
                                ' so every shape's range includes that point.
                                Dim firstLine As Piket = MakeLine(New Piket(0, 0), New Piket(0, 0))
                                For Each obj As Object In coll
                                    If TypeOf (obj) Is Entity Then
                                        Dim ent As Entity = DirectCast(obj, Entity)

                                        'обработка Текста
                                        Dim str As String = "_text_test"
                                        ' These defaults apply to non-text entities; only DBText
                                        ' overwrites them.
                                        Dim basP As New Piket(0, 0)
                                        Dim rot As Double = 0.0
                                        Dim sl As String = "0"

                                        If TypeOf (ent) Is DBText Then
                                            Dim txt As DBText = ent
                                            sl = CType(txt, Entity).Layer
                                            str = txt.TextString
                                            rot = txt.Rotation
                                            basP = New Piket(txt.AlignmentPoint.X, txt.AlignmentPoint.Y)
                                        End If

                                        ' Reset for each entity so a key from a previous text is
                                        ' not added twice.
                                        Dim keyP As Piket = Nothing
                                        Dim P_ As Piket = acadnet_getObjForShapka(initPoint, basP, ent, firstLine, str, rot, sl, keyP)

                                        If Not P_ Is Nothing Then
                                            If shp.ImageObjs Is Nothing Then
                                                shp.ImageObjs = New Pikets
                                            End If
                                            shp.ImageObjs.Add(P_)
                                            cnt_obj += 1
                                        End If

                                        If Not keyP Is Nothing Then
                                            shp.Strings.Add(keyP)
                                        End If
                                    End If
                                Next

                                ' A block whose entities all convert to Nothing is skipped and
                                ' does not claim its layer.
                                If cnt_obj > 0 Then
                                    shp.Range = firstLine
                                    Libs_Shaps.Add(shp)
                                    SLayers.Add(blkLay)
                                End If
                            End If
                        End If
                    End If
                Next
                myTrans.Commit()
            End Using
            flag = True
        Catch ex As System.Exception
            psm_Msg_Box("error load Shapky:" & vbCrLf & ex.Message,, "ПС Профиль")
            ' The Finally block still disposes the side database after this early return.
            Return False
        Finally
            Db.Dispose()
        End Try
        Return flag
    End Function

    '' не проверяет содержимое шаблона
    '' для запуска процедуры не забыть подключить пространство
    '' Imports Teigha.DatabaseServices
    Public Shared Function acadnet_DatabaseOpen_From_Template(ByVal NameTemplate As String, ByRef db As Database)
        ' Reads into the caller's Database. On failure that database is disposed, so it must not
        ' be used after a False result; the result is a Boolean returned through an untyped
        ' function.
        Try
            db.ReadDwgFile(NameTemplate, System.IO.FileShare.ReadWrite, False, Nothing)
            Return True
        Catch ex As System.Exception
            psm_Msg_Box("Файл шаблона " & NameTemplate & vbCrLf & _
                       "не соответствует текущей версии AutoCAD или испорчен." & vbCrLf & _
                       ex.Message,, "ПС Профиль")
            db.Dispose()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The scheme is named after the SolutionName of the first route whose axis ID matches the
    ''' active route's; without a match it returns Nothing. Every route sharing that name is drawn
    ''' in color 1 with lineweight 40 and a text label of height 100; the rest use color 7.
    ''' </summary>
    Public Shared Function COMM_DRAW_SHEMA(ByRef dbDoc As Database) As acad_ImageDataPrimitive
        Dim nm_trs As String = ""
        For Each trs As Trassa In PrTrasses
            If ActiveTrassa.AXE.ID = trs.AXE.ID Then
                nm_trs = trs.SolutionName

                Exit For
            End If
        Next

        If nm_trs = "" Then
            Return Nothing
        End If

        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue
        Dim dcts As New List(Of Entity)
        Dim ProfilText As DBText = Nothing
        For Each trs As Trassa In PrTrasses
            Dim tcolor As Integer = IIf(trs.SolutionName = nm_trs, 1, 7)
            Dim LW As LineWeight = 0
            If tcolor = 1 Then
                'Дописать текст профиля
                ProfilText = acadnet_Create_Text(trs.AXE,
                                                 trs.SolutionName, 100.0,,,,
                                                 tcolor)
                LW = 40
                dcts.Add(ProfilText)
            End If
            Dim img_dcts2d As acad_ImageDataPrimitive = acadnet_createImage_polyLine2d(trs.AXE,,, "_PSM_SHEMA", tcolor,, LW)
            ' The minimum is taken only from polyline extents, and the labels are shifted by the
            ' same amount.
            minX = Math.Min(img_dcts2d.Ent.GeometricExtents.MinPoint.X, minX)
            minY = Math.Min(img_dcts2d.Ent.GeometricExtents.MinPoint.Y, minY)
            dcts.Add(img_dcts2d.Ent)
        Next

        ' Moving by the negated minimum puts the lower-left corner at the origin: extents starting
        ' at (5000, 2000) are moved by (-5000, -2000).
        For Each ent As Entity In dcts
            acadnet_Primitive_move_3D_byEnt(ent, New Piket(-minX, -minY), 0.0)
        Next

        Dim b As Boolean
        ' The block definition is named after the solution and receives every collected entity
        ' before a reference to it is created in dbDoc.
        acadnet_Blocks_AddByName(nm_trs, b, dbDoc)
        For Each ent As Entity In dcts
            acadnet_add_entity_to_DataBase(dbDoc, ent, nm_trs)
        Next

        Return acadnet_CreateImage_BlockReference(nm_trs,
                                                  0.1, 0.1,
                                                  1.0, 0.0, dbDoc)
    End Function


End Class
