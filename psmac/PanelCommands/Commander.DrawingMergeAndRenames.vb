' Merges several drawing files into one document and provides smaller drawing utilities.
' COMM_SBORKA_FILES collects block names from every file, tags names that repeat, and rewrites
' them in each file's database. It then either saves each database to a "copy" subfolder or keeps
' it in the shared Sborka list. SBORKA_INSERT must run after that: it inserts each held database
' into the target document through INSERT_DATABASE_TO_ACTIVEDOC, then disposes the databases and
' clears Sborka. The remaining members build hollow pipe, well and elbow solids, read a ground
' level or a number from the drawing, rename layers or blocks, and filter survey points against
' route axes.
Imports obmevel.milania
Imports obmevel.psm_knl
Imports obmevel.psm_user

Imports Autodesk.AutoCAD.Runtime
Imports Teigha.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Databases built by COMM_SBORKA_FILES and owned here until SBORKA_INSERT disposes them.
    ''' Nothing means no merge is pending, and each new build disposes any list left from an earlier
    ''' one.
    ''' </summary>
    Public Shared Sborka As List(Of Database)

    '====================================================
    '     Вставка сборок в текущий файл
    '====================================================
    ''' <summary>
    ''' Вставка сборок в текущий файл
    ''' </summary>
    Public Shared Sub SBORKA_INSERT(Obj)
        If Sborka Is Nothing Then Return
        ' Obj must be a psm_Global.ParamTH, because the cast throws for any other type.
        With CType(Obj, psm_Global.ParamTH)
            Dim txtEdit As TextBox = .TXT
            Dim Progr = .PRC
            ' Status output needs both controls. If either is missing, the sub returns early and
            ' Sborka stays intact for a later call.
            If Progr Is Nothing Or txtEdit Is Nothing Then Return

            Progr.Minimum = 0
            ' The loop index is written straight to the bar, so the range is 0 to Count-1.
            Progr.Maximum = Sborka.Count - 1

            For i As Integer = 0 To Sborka.Count - 1
                txtEdit.Text = "Втавка блока" & (i + 1).ToString & " из " & Sborka.Count.ToString
                txtEdit.Refresh()

                Progr.Value = i
                Progr.Refresh()

                ' With no target document nothing is inserted, but the databases are still
                ' disposed and the list cleared below.
                If .acadDoc IsNot Nothing Then
                    ' Passing the index gives each inserted block a distinct definition name,
                    ' BLOCK_FROM_FILE_0, BLOCK_FROM_FILE_1 and so on.
                    INSERT_DATABASE_TO_ACTIVEDOC(.acadDoc, Sborka.Item(i), i)
                End If
            Next

            For j As Integer = 0 To Sborka.Count - 1
                Sborka(j).Dispose()
            Next

            ' Clearing the list marks the merge as finished, so a repeat call returns at the first
            ' check.
            Sborka = Nothing
            CType(.FrmDia, obmevel.FrmReNameBlk).Close()
        End With ' CType Obj
    End Sub

    ''' <summary>
    ''' Сборка файлов чертежей AS-Bulit
    ''' </summary>
    ''' <param name="_Files"></param>
    ''' <param name="Progr"></param>
    Public Shared Sub COMM_SBORKA_FILES(_Files As List(Of String), ByRef Progr As ProgressBar, ByRef txtItm_ As Label, ByRef txtEdit As TextBox, ByRef Btn As Button, SaveSource As Boolean)
        txtItm_.Visible = True
        txtEdit.Visible = True
        ' Receives block entries from every file. In the duplicate pass, the text before the first
        ' "?" of each entry is treated as the block name.
        Dim ListBlocks As List(Of String) = New List(Of String)()

        Progr.Minimum = 0
        Progr.Maximum = _Files.Count - 1

        ' The first pass only reads names. Read errors are swallowed, so an unreadable file simply
        ' contributes no entries.
        For i As Integer = 0 To _Files.Count - 1
            txtEdit.Text = "обработка файла: " & _Files(i)
            txtEdit.Refresh()

            Progr.Value = i
            Progr.Refresh()

            Dim fName As String = _Files(i)
            If Not FileIO.FileSystem.FileExists(fName) Then Continue For
            ' The database is created without a default drawing and without a document, and Using
            ' disposes it after the names are read.
            Using db As Database = New Database(False, True)
                Try
                    db.ReadDwgFile(fName, IO.FileShare.Read, False, Nothing)
                    acadnet_Block_GetList_v2(db, ListBlocks, fName, "*", True)
                    db.CloseInput(True)
                Catch ex As Exception
                End Try
            End Using 'db
        Next

        ' Sorting places equal names next to each other, so one pass comparing each entry with its
        ' neighbour finds every repeat.
        ListBlocks.Sort()
        Dim ReNameAdd As Long = 0
        Progr.Maximum = 100
        ' Step in entries per bar tick. For example, 1001 entries give (1000\100)-1 = 9, so the
        ' bar moves every 9 entries; with fewer than 201 entries the step is zero or less and the
        ' bar is not moved.
        Dim Progr_step As Long = ((ListBlocks.Count - 1) \ 100) - 1
        Dim ProgrCount_step As Long = 0
        ' The loop stops one short of the end because each entry is compared with the next. When
        ' A?x, A?y and A?z sort together, the first two become A?x?0 and A?y?1 and the last keeps
        ' its text. An empty list skips the loop.
        For i As Long = 0 To ListBlocks.Count - 2
            If i Mod 100 = 0 Then
                txtEdit.Text = "обработка блоков: " & (i + 1).ToString & " из " & ListBlocks.Count.ToString
                txtEdit.Refresh()
            End If

            If Progr_step > 0 Then
                If i Mod Progr_step = 0 Then
                    ' Caps the bar at Maximum-2, which is 98, so rounding in the step cannot push
                    ' the value past the range.
                    If ProgrCount_step <= Progr.Maximum - 2 Then
                        Progr.Value = CInt(ProgrCount_step)
                        Progr.Refresh()
                    End If
                    ProgrCount_step += 1
                End If
            End If

            ' Upper-casing makes the comparison case-insensitive. Because only the part before the
            ' first "?" is compared, suffixes appended earlier do not affect later matches.
            Dim thisName As String = ListBlocks(CInt(i)).ToUpper().Split(CChar("?"))(0)
            Dim nextName As String = ListBlocks(CInt(i + 1)).ToUpper().Split(CChar("?"))(0)

            If thisName = nextName Then
                ' ReNameAdd is one counter for the whole list rather than one per name, so every
                ' appended suffix number is unique.
                ListBlocks(CInt(i)) = ListBlocks(CInt(i)) & "?" & ReNameAdd.ToString()
                ReNameAdd = ReNameAdd + 1
            End If
        Next ' ListBlocks

        Dim FILE_ERROR As String = ""
        Dim FILE_TXT As String = "При сборке были ошибки в файлах"

        ' Databases left from an earlier, uninserted build are disposed before they are replaced.
        If Sborka IsNot Nothing Then
            For Each oldDb As Database In Sborka
                oldDb.Dispose()
            Next
        End If
        Sborka = New List(Of Database)()

        ' The second pass reopens every file and applies the tagged name list to its blocks.
        For i As Integer = 0 To _Files.Count - 1
            txtEdit.Text = "Обработка файла (замена имен блоков): " & _Files(i)
            txtEdit.Refresh()

            Dim fName As String = _Files(i)
            If Not FileIO.FileSystem.FileExists(fName) Then Continue For

            Dim db As Database = New Database(False, True)
            Try
                db.ReadDwgFile(fName, IO.FileShare.ReadWrite, False, Nothing)

                acadnet_Block_ReNames(db, ListBlocks, fName, txtItm_, Progr)

                ' With SaveSource set, the renamed drawing is written to a "copy" folder next to
                ' the source and then disposed. It is not added to Sborka, so the insert button
                ' stays disabled when every file is saved this way.
                If SaveSource = True Then
                    Dim DirPath As String = psm_function_system.sys_GetPath_ByFullName(fName)
                    Dim NewPath As String = DirPath + "\copy\"
                    Dim NewName As String = fName.Replace(DirPath, "")
                    If Not IO.Directory.Exists(NewPath) Then psm_function_system.PSM_CREATE_DIRECTORY(NewPath)
                    db.SaveAs(NewPath + NewName, DwgVersion.AC1032)
                    db.Dispose()
                Else
                    ' Ownership passes to Sborka, and SBORKA_INSERT disposes the database later.
                    Sborka.Add(db)
                End If
            Catch ex As Exception
                ' A failing file is reported immediately, its database is disposed, and its name
                ' is kept for the summary shown at the end.
                MsgBox("Ошибка 77 " & ex.Message)
                db.Dispose()
                FILE_ERROR = FILE_ERROR + fName & vbCrLf
            End Try
        Next

        ' Insertion is offered only when at least one renamed database is held.
        Btn.Enabled = Sborka.Count > 0

        Progr.Value = 0
        If FILE_ERROR <> "" Then psm_function_system.psm_Msg_Box(FILE_TXT & vbCrLf & FILE_ERROR, MsgBoxStyle.OkOnly, "ПС Профиль")
    End Sub

    ''' <summary>
    ''' Вставка одного блока в один чертеж
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <param name="SourceDB"></param>
    ''' <param name="index"></param>
    Public Shared Sub INSERT_DATABASE_TO_ACTIVEDOC(doc As Document, SourceDB As Database, index As Long)

        ' Locking is needed because this runs from a dialog rather than inside a command, and the
        ' document's database is modified.
        Using doc.LockDocument
            Using tr As Transaction = doc.TransactionManager.StartTransaction()

                ' Copies the source model space into a new block definition with the given name.
                ' The True argument keeps the source database intact, and the call returns the
                ' definition's id.
                Dim entId As ObjectId = doc.Database.Insert("BLOCK_FROM_FILE_" + index.ToString(), SourceDB, True)
                Dim bt As BlockTable = CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim btr As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)

                Try
                    ' The reference is placed at the origin so the source coordinates are kept. A
                    ' failure here is swallowed, and the transaction still commits the new block
                    ' definition.
                    Using acBlkRef As BlockReference = New BlockReference(New Point3d(0, 0, 0), entId)
                        btr.AppendEntity(acBlkRef)
                        tr.AddNewlyCreatedDBObject(acBlkRef, True)
                    End Using
                Catch ex As Exception
                End Try

                tr.Commit()
            End Using
        End Using

        SourceDB.CloseInput(True)
    End Sub

    ''' <summary>
    ''' Subtracts the inner solid to make a hollow pipe and adds it to the drawing. When IsRotate is
    ''' set, it turns the pipe 90 about Y, shifts it along X by tLen/2 and then DR_otvod, tilts it
    ''' by -Ukl_Ang about Y and turns it by plan_ang about Z. All of these turns and shifts are
    ''' about the origin, so they must come before the final move to the plan point at height H.
    ''' Ukl_Ang and plan_ang go to the same rotate call as the literal 90, so they share its angle
    ''' unit.
    ''' </summary>
    Public Function acadnet_3d_pipe_modifil(ByRef Body_pipe As Solid3d, Body_pipe_inner As Solid3d, H As Double, tLen As Double, Ukl_Ang As Double, plan_ang As Double, pLanAxe As psm_Kernel.piket, SLOY As String, color As Integer, IsRotate As Boolean, DR_otvod As Double) As ObjectId

        Body_pipe.BooleanOperation(BooleanOperationType.BoolSubtract, Body_pipe_inner)

        Dim Hobj As String = ""
        Dim id As ObjectId = acadnet_add_entity(Body_pipe, Hobj, "")
        '================================
        If IsRotate Then acadnet_Primitive_Rotate_3D(Hobj, 90, Vector3d.YAxis, New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False))
        If IsRotate Then acadnet_Primitive_move_3D(Hobj, New psm_Kernel.piket(tLen / 2, 0, Nothing, Nothing, Nothing, Nothing, "", False), 0)
        If IsRotate Then acadnet_Primitive_move_3D(Hobj, New psm_Kernel.piket(DR_otvod, 0, Nothing, Nothing, Nothing, Nothing, "", False), 0)
        If IsRotate Then acadnet_Primitive_Rotate_3D(Hobj, -Ukl_Ang, Vector3d.YAxis, New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False))
        If IsRotate Then acadnet_Primitive_Rotate_3D(Hobj, plan_ang, Vector3d.ZAxis, New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False))

        acadnet_Primitive_move_3D(Hobj, New psm_Kernel.piket(pLanAxe.x, pLanAxe.y, Nothing, Nothing, Nothing, Nothing, "", False), H)

        acadnet_Primitive_SetColorByID(id, color)
        acadnet_primitive_SetLayerByID(id, SLOY, Nothing)

        Return id
    End Function

    ''' <summary>
    ''' Applies the optional offsets to the inner and outer solids before subtracting, so the
    ''' opening is cut at its shifted position. The finished well is rotated about the origin before
    ''' it is moved to pLanPos at height H_dno.
    ''' </summary>
    Public Function acadnet_3d_colodec_modifil(ByRef Body_col As Solid3d, Body_col_inner As Solid3d, H_dno As Double, HieghtCol As Double, pLanPos As psm_Kernel.piket, SLOY As String, color As Integer, OffsetInner As psm_Kernel.piket, OffsetOut As psm_Kernel.piket, trb As psm_Kernel.Communic, LastCol As Boolean) As ObjectId

        If OffsetInner IsNot Nothing And Body_col_inner IsNot Nothing Then
            acadnet_Primitive_move_3D_byEnt(Body_col_inner, OffsetInner, 0)
        End If

        If OffsetOut IsNot Nothing Then
            acadnet_Primitive_move_3D_byEnt(Body_col, OffsetOut, 0)
        End If

        If Body_col_inner IsNot Nothing Then
            Body_col.BooleanOperation(BooleanOperationType.BoolSubtract, Body_col_inner)
        End If


        Dim Hobj As String = ""
        Dim id As ObjectId = acadnet_add_entity(Body_col, Hobj, "")
        '================================
        Dim AngRot As Double = trb.GetAngelColodec(LastCol) * 180 / Math.PI

        acadnet_Primitive_Rotate(Hobj, AngRot, New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False))
        acadnet_Primitive_move_3D(Hobj, New psm_Kernel.piket(pLanPos.x, pLanPos.y, Nothing, Nothing, Nothing, Nothing, "", False), H_dno)

        acadnet_Primitive_SetColorByID(id, color)
        acadnet_primitive_SetLayerByID(id, SLOY, Nothing)

        Return id
    End Function

    ''' <summary>
    ''' Builds a quarter elbow. CreateBox centres the box at the origin, so shifting it by Rekr/2 in
    ''' X and Y makes it cover 0 to Rekr in the positive X-Y quadrant. Intersecting the torus with
    ''' the box keeps that quarter, and subtracting the inner torus hollows it out. For example,
    ''' R_Povorot 1 and KRT 3 give a box spanning 0 to 3 in X and Y and -1.5 to 1.5 in Z. Hobj
    ''' returns the new entity's handle.
    ''' </summary>
    Public Function acadnet_3d_add_Otvod_default(trb As psm_Kernel.Communic, R_Povorot As Double, KRT As Double, RT As Double, RT_in As Double, SLOY As String, color As Integer, ByRef Hobj As String) As ObjectId
        trb.GetPrevTrb(1)
        Dim Body_otvod As Solid3d = New Solid3d()
        Dim Body_otvod_inner As Solid3d = New Solid3d()
        Dim BoxSub As Solid3d = New Solid3d()
        Dim Rekr As Double = R_Povorot * KRT

        Body_otvod.CreateTorus(R_Povorot, RT)
        Body_otvod_inner.CreateTorus(R_Povorot, RT_in)
        BoxSub.CreateBox(Rekr, Rekr, Rekr)
        acadnet_Primitive_move_3D_byEnt(BoxSub, New psm_Kernel.piket(Rekr / 2, Rekr / 2, Nothing, Nothing, Nothing, Nothing, "", False), 0)

        Body_otvod.BooleanOperation(BooleanOperationType.BoolIntersect, BoxSub)
        Body_otvod.BooleanOperation(BooleanOperationType.BoolSubtract, Body_otvod_inner)

        Dim id As ObjectId = acadnet_add_entity(Body_otvod, Hobj, "")

        acadnet_primitive_SetLayerByID(id, SLOY, Nothing)
        acadnet_Primitive_SetColorByID(id, color)

        Return id
    End Function

    ''' <summary>
    ''' Высчитывает отметку земли в указанной реперной точке
    ''' </summary>
    ''' <param name="planPnt">Точка в плане по которой мы ищем бровку земли</param>
    ''' <returns> Возвращает настоящую отметку земли</returns>
    Public Function acadnet_HZem_ByPntPlan(planPnt As psm_Kernel.piket) As psm_Kernel.piket
        Dim HZeml As psm_Kernel.piket = Nothing
        ' A second point offset by 0.1 in X and Y turns the plan point into a short segment, which
        ' the triangle search needs as a line.
        Dim tmpPnt As psm_Kernel.piket = New psm_Kernel.piket(planPnt.x, planPnt.y, Nothing, Nothing, New psm_Kernel.piket(planPnt.x + 0.1, planPnt.y + 0.1, Nothing, Nothing, Nothing, Nothing, "", False), Nothing, "", False)

        '' Поиск элементов находящихся в указанной области
        Dim TrgsJJ As psm_Kernel.arrPikets = psm_user.functions.SelectTrgsForLine(tmpPnt, 0)
        Dim TrgsLL As psm_Kernel.arrPikets = tmpPnt.GetLines(TrgsJJ)
        '' Среди всех обьектов находим самую ближнюю точку
        If TrgsLL IsNot Nothing Then
            Try
                ' The ground level is taken as H1 of the first line found. If no usable line
                ' exists, the error is swallowed and Nothing is returned.
                HZeml = New psm_Kernel.piket(planPnt.x, planPnt.y, TrgsLL(0).H1, Nothing, Nothing, Nothing, "", False)
            Catch ex As Exception
            End Try
        End If

        Return HZeml
    End Function

    ''' <summary>
    ''' Комманда стандартная  от Автокада которая ищет в имени слоя заданный текст
    ''' и заменает его на другой
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_LAYER_RENAMES")>
    Public Shared Sub COMM_SLOY_RENAME()
        COMM_REPLACE_SLOY()
    End Sub

    Public Shared Sub COMM_REPLACE_SLOY()
        Dim LayersBase As List(Of String) = acadnet_Layer_loadList()
        Dim srch_ As String = acadnet_getString("Найти в имени слоя:")
        Dim rpl_ As String = acadnet_getString("Заменить на:")
        ' Empty input for either prompt cancels, so text can never be replaced with nothing.
        If srch_ = "" Or rpl_ = "" Then Return

        For Each item_ As String In LayersBase
            If item_.ToUpper.IndexOf(srch_.ToUpper) <> -1 Then
                ' Replacement is case-insensitive and covers every occurrence, because it starts
                ' at 1 with a count of -1. For example, searching "old" and replacing with "new"
                ' turns layer Pipe_OLD into Pipe_new.
                acadnet_Layer_Rename(item_, Microsoft.VisualBasic.Strings.Replace(item_, srch_, rpl_, 1, -1, CompareMethod.Text))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Комманда стандартная  от Автокада которая ищет в имени блоков заданный текст
    ''' и заменяет его на другой
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_BLK_RENAME")>
    Public Shared Sub COMM_BLCKRENAME()
        If Get_ActiveFile() = False Then Exit Sub
        Dim Tmp_Ename As Entity = Nothing
        Dim Hobj As String = ""
        Dim Status As Boolean = acadnet_Primitive_GetUserEnt(Hobj, "Укажите элемент втавки блока", "", False, False)
        If Status Then
            Tmp_Ename = acadnet_Primitive_GetByHandle(Hobj, Nothing, False)
            ' Only a picked block reference starts a rename; any other entity is ignored.
            If TypeOf Tmp_Ename Is BlockReference Then
                acadnet_blockRemaneByBlockRef(psm_Cmd.psm_commads._WorkDoc.Database, CType(Tmp_Ename, BlockReference))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Команда находит все элементы выходящие за границы базового пикетажа
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_PLOC")>
    Public Shared Sub COMM_GET_LOCAL_PIKET()

        Dim DistLocal As Integer = psm_Global.psm_Vars.psmSettings.DIST_LOCAL
        If DistLocal <= 0 Then Exit Sub
        ' DIST_LOCAL stays 0 while the command runs, so a nested call returns at the check above.
        ' It is restored after the point list is rebuilt, or when the command fails.
        psm_Global.psm_Vars.psmSettings.DIST_LOCAL = 0

        Try
            Dim pltrs As List(Of Polyline) = New List(Of Polyline)

            Dim cntPkt As Integer = psm_Global.psm_Vars.mggtPiketsAll.Count

            ' Collects the axis polylines of all routes. A route whose axis handle does not
            ' resolve to a polyline is skipped.
            For Each tmpTr As psm_Kernel.Trassa In psm_Global.psm_Vars.PrTrasses
                Dim axePL As Polyline = CType(acadnet_Primitive_GetByHandle(tmpTr.AXE.ID, Nothing, False), Polyline)
                If axePL IsNot Nothing Then pltrs.Add(axePL)
            Next


            Dim LocPkts As psm_Kernel.arrPikets = New psm_Kernel.arrPikets()
            Dim tmpPnts As Point3dCollection = Nothing
            For Each pkt As psm_Kernel.piket In psm_Global.psm_Vars.mggtPiketsAll
                ' A point already flagged is skipped, so it is not collected and is dropped when
                ' the list is rebuilt.
                If pkt.FlRemove Then Continue For

                ' Builds a shape of radius DistLocal around the point. A point is collected when
                ' that shape crosses any route axis, and checking stops at the first hit.
                Dim circPkt As acad_ImageDataPrimitive = acadnet_CreateImage_Ellipse(pkt, DistLocal, 0, "", 1, "", "0", 0, 0, LineWeight.ByLayer)
                For Each pltr In pltrs
                    Dim intr As Boolean = acadnet_Primitive_Intersect(pltr, circPkt.Ent, tmpPnts)
                    If intr = True Then
                        pkt.FlRemove = True
                        LocPkts.Add(pkt)
                        Exit For
                    End If
                Next


            Next

            ' The global point list is replaced by the collected points only.
            With psm_Global.psm_Vars.mggtPiketsAll
                .Clear()
                For Each item As psm_Kernel.piket In LocPkts
                    If item.FlRemove Then
                        .Add(item)
                    End If
                Next
            End With

            psm_Global.psm_Vars.psmSettings.DIST_LOCAL = DistLocal

            If psm_acad_Global.Fmain_ IsNot Nothing Then
                ' Path points, the object index and the tree node count are rebuilt so they match
                ' the reduced list.
                psm_Global.psm_Vars.P_PATH_OTM = psm_acad_Global.Fmain_.CreatePointsForPath()
            End If
            psm_user.functions.INDEX_ADD_ALL_OBJECTS(False)

            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_.EditText_Node("EX_PIKET", "Существующие отметки", psm_Global.psm_Vars.mggtPiketsAll.Count)
            End If

            ' Each remaining point and its two labels are moved to the _PSM_PIKET_LOCAL layer.
            For Each ptk As psm_Kernel.piket In psm_Global.psm_Vars.mggtPiketsAll
                acadnet_primitive_SetLayer(ptk.ID, "_PSM_PIKET_LOCAL")
                acadnet_primitive_SetLayer(ptk.IDtext1, "_PSM_PIKET_LOCAL")
                acadnet_primitive_SetLayer(ptk.IDtext2, "_PSM_PIKET_LOCAL")
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            psm_Global.psm_Vars.psmSettings.DIST_LOCAL = DistLocal
        End Try

    End Sub
    Public Shared Function GET_PIKET_VAL(Msg As String, ByRef OutVal As Double) As Boolean
        Dim Hobj As String = ""
        Dim Status As Boolean = acadnet_Primitive_GetUserEnt(Hobj, Msg, "", False, False)
        If Status Then
            ' CDbl below parses with the current culture, so its decimal separator is read here.
            Dim _NumberDecimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

            Dim Tmp_Ename As Entity = acadnet_Primitive_GetByHandle(Hobj, Nothing, False)
            Dim _Val_Str As String = ""
            ' A DBText value is trimmed, while an MText value comes from its first fragment. Any
            ' other entity leaves the string empty, and the function returns False.
            If TypeOf Tmp_Ename Is DBText Then
                _Val_Str = CType(Tmp_Ename, DBText).TextString.Trim()
            End If
            If TypeOf Tmp_Ename Is MText Then
                _Val_Str = acadnet_primitive_getMtextFragments(CType(Tmp_Ename, MText), 1, Nothing, Nothing)
            End If
            If _Val_Str <> "" Then
                ' Both comma and dot become the culture's separator, so "12.5" and "12,5" both
                ' parse as 12.5.
                _Val_Str = _Val_Str.Replace(",", _NumberDecimalSeparator).Replace(".", _NumberDecimalSeparator)
                If psm_sys.IsNumeric(_Val_Str) Then
                    ' OutVal is written only on success; when the function returns False, the
                    ' caller's value is left unchanged.
                    OutVal = CDbl(_Val_Str)
                    Return True
                Else
                    Return False
                End If
            End If

        End If
        Return False
    End Function

End Class
End Namespace
