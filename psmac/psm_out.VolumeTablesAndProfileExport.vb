' Produces an AutoCAD profile drawing for one route. EditExternalDrawing reads the profile
' template into a side Database and calls the COMM_DRAW_* routines in a fixed order, each adding
' acad_ImageDataPrimitive items to one shared list. It appends that list to the database in one
' call, processes the frame and stamp, and then either saves the database as a timestamped DWG or
' inserts it as a block into a new document. Helper routines build volume tables for route
' sections and for wells, a material list that merges neighbouring pipes with the same material,
' and a caption naming the source file. The shared Colodec_V_Locals_ALL well volumes are
' recomputed at the start of EditExternalDrawing and are read by the well table routine, while
' progress is shown in the main form's L_Spec label.
Imports Autodesk.AutoCAD.ApplicationServices
Imports psm_ac.acad_function_outprofil
Imports psm_ac.acad_function_net


Imports obmevel.psm_knl.psm_Kernel.psm_classes
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_function_system
Imports System.IO
Imports obmevel.psm_knl.psm_pos_classes
Imports obmevel.psm_knl.psm_calcprofil
Imports obmevel.psm_knl.psm_Editor_users

Imports obmevel.psm_knl.psm_acad_Global

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors


Partial Public Class psm_out



    ''' <summary>
    ''' Builds the section volume table as a grid of trubs.Count + 3 rows by 5 columns: row 0 is the
    ''' title, row 1 the headers, rows 2 to Count+1 one pipe section each, and the last row the
    ''' total label. For example, 4 sections give 7 rows with the label in row 6. The table is only
    ''' appended to entOut and is not placed in any drawing here.
    ''' </summary>
    Shared Sub COMM_POS_OUT_TABL_V_GRUNT(trs As Trassa, pos As piket, ByRef entOut As List(Of acad_ImageDataPrimitive))
        ' A route without a pipe list produces no table and leaves entOut unchanged.
        If trs Is Nothing Then Exit Sub
        If trs.Trubs Is Nothing Then Exit Sub


        ' Number format string shared by all volume cells, taken from the global settings.
        Dim zz As String = psm_Vars.psmSettings.format_posV
        Dim trubs = trs.Trubs

        Dim row As acad_ImageDataPrimitive = acadnet_CreateImage_Grid(pos, trubs.Count + 3, 5)

        Dim Grid As Table = CType(row.Ent, Table)


        SetTextTabl(Grid, 0, 0, "Объемы по участкам, м.куб.")
        Dim hs As String() = {"Участок", "Извлечение грунта", "Замещение пр.сетью", "песок", "обратная засыпка"}

        Dim r As Integer
        Dim cz As Object
        ' Width is the column count and Height the row count, so the header loop covers exactly
        ' the 5 entries of hs.
        Dim gsz As System.Drawing.Size = TableGetRange(Grid)
        Dim sz As Double
        For c As Integer = 0 To gsz.Width - 1
            ' The first column gets 8 units per header character and the others 5, e.g. "Участок"
            ' (7 characters) gives 56 and "песок" (5 characters) gives 25.
            cz = IIf(c = 0, 8, 5)
            sz = hs(c).ToString.Length * cz
            SetColmWidth(Grid, c, sz)
            SetTextTabl(Grid, 1, c, hs(c))
        Next


        For i As Integer = 0 To trubs.Count - 1
            ' Data rows are offset by 2 to skip the title and header rows, and sections are
            ' numbered from 1.
            SetTextTabl(Grid, i + 2, 0, Uchastok_Str(trubs(i), i + 1))
            SetTextTabl(Grid, i + 2, 1, Format(trubs(i).POS_V.V_VG, zz))
            SetTextTabl(Grid, i + 2, 2, Format(trubs(i).POS_V.V_ZP, zz))
            SetTextTabl(Grid, i + 2, 4, Format(trubs(i).POS_V.V_OB, zz))

        Next
        ' The last row index equals trubs.Count + 2 because the grid was created with Count + 3
        ' rows.
        r = gsz.Height - 1
        SetTextTabl(Grid, r, 0, "Всего:")


        entOut.Add(row)

        trubs = Nothing
    End Sub

    ''' <summary>
    ''' Builds the well volume table from the shared Colodec_V_Locals_ALL list, whose last entry is
    ''' treated as the totals row. That row gets "Всего:" in column 2 instead of a name, type and
    ''' connection count, while its volumes are written like every other row.
    ''' </summary>
    Shared Sub COMM_POS_OUT_TABL_V_GRUNT_COLODEC(pos As piket, ByRef entOut As IList(Of acad_ImageDataPrimitive))
        Dim zz As String = psm_Vars.psmSettings.format_posV
        Dim row As acad_ImageDataPrimitive = Nothing
        Dim Grid As Table = Nothing
        ' No table is made when the list is missing or holds a single entry, because that entry
        ' would be the totals row alone.
        If Colodec_V_Locals_ALL Is Nothing OrElse Colodec_V_Locals_ALL.Count = 1 Then Exit Sub

        Dim trubs = Colodec_V_Locals_ALL

        Dim hs As String() = {"№ колодца", "Типоразмер", "Кол-во подкл." _
                      , "Извлечение грунта", "Замещение пр. сетями", "Замещение колодцем" _
                      , "Песок", "Обратная засыпка"}

        ' Rows are the title, the header and one per list entry including the totals, so 5 entries
        ' give 7 rows; columns match the 8 headers.
        row = acadnet_CreateImage_Grid(pos, trubs.Count + 2, hs.Length)
        Grid = CType(row.Ent, Table)
        If Grid IsNot Nothing Then

            Dim cz As Double
            SetTextTabl(Grid, 0, 0, "Объемы по колодцам, м.куб.")

            Dim gsz As System.Drawing.Size = TableGetRange(Grid)
            Dim sz As Double
            For c As Integer = 0 To gsz.Width - 1
                ' Columns from index 2 on are fixed at 50, and the first two use 5 units per
                ' header character, e.g. "№ колодца" gives 45 and "Типоразмер" gives 50.
                cz = IIf(c >= 2, 50, hs(c).ToString.Length * 5)
                sz = cz
                SetColmWidth(Grid, c, sz)
                SetTextTabl(Grid, 1, c, hs(c))
            Next

            For i As Integer = 0 To trubs.Count - 1

                If i = trubs.Count - 1 Then
                    SetTextTabl(Grid, i + 2, 2, "Всего:")
                Else
                    ' Empty well names or types are shown as the placeholder text returned by
                    ' str_get_val.
                    SetTextTabl(Grid, i + 2, 0, str_get_val(trubs(i)._NameCol))
                    SetTextTabl(Grid, i + 2, 1, str_get_val(trubs(i)._TypeCol))
                    Dim TextColorColodec = Color.FromColor(System.Drawing.Color.Red)

                End If
                ' The connection count is skipped for the totals row so that the "Всего:" label
                ' written above stays in column 2.
                If i < trubs.Count - 1 Then SetTextTabl(Grid, i + 2, 2, trubs(i).ConnectCount.ToString)
                SetTextTabl(Grid, i + 2, 3, Format(trubs(i).V_VG, zz))
                SetTextTabl(Grid, i + 2, 4, Format(trubs(i).V_ZP, zz))
                SetTextTabl(Grid, i + 2, 7, Format(trubs(i).V_OB, zz))

            Next
        End If
        trubs = Nothing

        If row IsNot Nothing Then
            entOut.Add(row)
        End If

    End Sub

    ''' <summary>
    ''' Single entry point for all cell writes in this class; r and c are zero-based row and column
    ''' indexes.
    ''' </summary>
    Shared Sub SetTextTabl(ByRef Grid As Teigha.DatabaseServices.Table, ByVal r As Integer, ByVal c As Integer, text As String)
        Grid.SetTextString(r, c, text)

    End Sub

    ''' <summary>
    ''' Delegates to psm_commads.SetWithCol, which performs the actual width change.
    ''' </summary>
    Shared Sub SetColmWidth(ByRef Grid As Teigha.DatabaseServices.Table, colNum As Integer, w As Double)
        psm_Cmd.psm_commads.SetWithCol(Grid, colNum, w)

    End Sub

    ''' <summary>
    ''' Packs the grid size into a Size with Width = columns and Height = rows, which the table
    ''' builders use as loop bounds.
    ''' </summary>
    Shared Function TableGetRange(Grid As Table) As System.Drawing.Size
        Return New System.Drawing.Size(Grid.NumColumns, Grid.NumRows)
    End Function
    ''' <summary>
    ''' Returns the placeholder "нет знач." for an empty string. In Visual Basic a Nothing string
    ''' also compares equal to "", so Nothing gets the placeholder too.
    ''' </summary>
    Shared Function str_get_val(s As String) As String
        Return IIf(s <> "", s, "нет знач.")
    End Function

    ''' <summary>
    ''' Creates a new in-memory Table with title and header rows enabled, sized RowsCount by
    ''' ColmCount and placed at the picket's x and y with z = 0. The table belongs to no database
    ''' until the caller appends the returned primitive.
    ''' </summary>
    Shared Function acadnet_CreateImage_Grid(pos As piket, RowsCount As Integer, ColmCount As Integer) As acad_ImageDataPrimitive
        Dim GridOut As New Teigha.DatabaseServices.Table
        With GridOut
            .IsHeaderSuppressed = False
            .IsTitleSuppressed = False

            .NumColumns = ColmCount
            .NumRows = RowsCount
            .Position = New Point3d(pos.x, pos.y, 0.0)
        End With

        Return New acad_ImageDataPrimitive With {.Ent = GridOut}
    End Function

    ''' <summary>
    ''' Accepts a material run only when its length x2 - x1, multiplied by trs.ms.x, exceeds 1. For
    ''' example, x1 = 10, x2 = 10.5 and ms.x = 1 give 0.5, so the run is rejected; with ms.x = 4 the
    ''' result is 2 and the run is accepted.
    ''' </summary>
    Shared Function isValidLenforMater(x1 As Double, x2 As Double, trs As Trassa) As Boolean
        Dim L As Double = x2 - x1
        Dim mc = trs.ms.x
        Return L * mc > 1
    End Function
    ''' <summary>
    ''' Records one material entry per run of consecutive pipes that share the same Mater value;
    ''' each route needs at least one pipe because Trubs(0) is read first. Example: pipes steel 0–5,
    ''' steel 5–12 and PE 12–20. The first steel pipe is skipped because the next one matches, the
    ''' second records steel from 0, x1 then becomes 12, and the PE pipe records PE from 12.
    ''' </summary>
    Shared Function PODGOTOVKA_MATERS(trss As List(Of Trassa)) As psm_project.BIM_Model
        Dim BIM_MODEL_OUT As New psm_project.BIM_Model(trss)
        Dim i As Integer = 1

        BIM_MODEL_OUT.Add_Materials(1, i)

        Dim ic As Integer = 1

        For Each trs In trss
            ' The first run starts at the first pipe's AXE.x.
            Dim x1 As Double = trs.Trubs(0).AXE.x
            For Each cmm As Communic In trs.Trubs
                Dim x2 As Double = cmm.AXE.base.x
                Dim smat As String = cmm.Mater
                Dim ncmm = cmm.GetNextTrb(1)
                Dim next_mater As String = ""
                'не заисывать в ведомость материалов 
                If ncmm IsNot Nothing Then
                    next_mater = ncmm.Mater
                    If next_mater = smat Then
                        Continue For
                    End If
                End If
                ' x2 is the current pipe's AXE.base.x, so the checked length spans from the start
                ' of the run to this pipe.
                If isValidLenforMater(x1, x2, trs) Then
                    BIM_MODEL_OUT.Add_Local_Material(cmm.Mater, ic, x1, trs.SolutionName)
                End If
                ' The next run begins at the following pipe; after the last pipe x1 stays as it is
                ' and is reset for the next route.
                If ncmm IsNot Nothing Then
                    x1 = ncmm.AXE.x
                End If
            Next
        Next
        Return BIM_MODEL_OUT
    End Function

    ''' <summary>
    ''' Adds a caption with the current time and the active drawing's name below the profile header
    ''' block. Nothing is added when no document is active or its name is empty.
    ''' </summary>
    Shared Sub DATA_PATH_FILE_PLAN(trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive))
        Dim fileCurrent As String = ""
        Try
            fileCurrent = Application.DocumentManager.MdiActiveDocument.Name

        Catch ex As Exception
            Exit Sub
        End Try
        If fileCurrent = "" Then Exit Sub

        Dim oShapka As Shap = trs.MyShapka
        ' Height of the header block, taken from its second client rectangle as base.y minus y.
        Dim YShapkaHeight As Double = oShapka.Range.ClientRect(1).base.y - oShapka.Range.ClientRect(1).y

        Dim X As Double = 0
        ' Текст из данных
        Dim Yposhap As Double = trs._UGor * psmSettings.OUT_SCALE - YShapkaHeight * psmSettings.OUT_SCALE - 10 - 0

        Dim posProfStart As New piket(X, Yposhap, Nothing, Nothing, Nothing, Nothing, "", False)

        Dim Text_out_file As String = "Профиль построен (" & Now().ToString & ") из файла: " & fileCurrent


        Dim img = acadnet_CreateImage_Text(posProfStart, Text_out_file, 3, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextBase, 0, "_PSM_PATH_DWG_FILE", True, True)

        ents.Add(img)

    End Sub
    ''' <summary>
    ''' Runs the whole profile export for one route, and the order matters. Well volumes are
    ''' refreshed before drawing, all primitives are collected in images and appended in one call,
    ''' the frame and stamp are processed on the appended database, and CloseInput runs before
    ''' saving or inserting. The method returns without output when the main form is absent, when
    ''' auditing finds no header or template, or when the template cannot be read.
    ''' </summary>
    Public Shared Sub EditExternalDrawing(trs As Trassa,
                                      Path_Out_root As String,
                                      AsSaveFile As Boolean,
                                      ControlAudit As Boolean,
                                      asFileNameOut As Boolean)

        Dim fname As String = ""
        Try
            fname = Application.DocumentManager.MdiActiveDocument.Name
        Catch ex As Exception : End Try
        ' Progress is reported through the main form, so without it nothing is exported.
        If Fmain_ Is Nothing Then Exit Sub

        Try
            ' Refreshes the shared well volumes for all project routes. A failure is reported, but
            ' the export continues with whatever the list then holds.
            Colodec_V_Locals_ALL = POS_CALC_V_COLODED_ALL(PrTrasses)
        Catch ex As Exception
            MsgBox("Ошибка 777: " & ex.Message)
        End Try

        Dim appPathWork As String = _sys_GetAppPathWork(True)
        ' FFormatka is read into the side database, while FFormatkaNull is used only to open a new
        ' document when the result is inserted instead of saved.
        Dim FFormatka As String = appPathWork & "\RESOURCES\psm_profil.dwg"
        Dim FFormatkaNull As String = appPathWork & "\RESOURCES\psm_profil_null.dwg"


        ' These checks run only when ControlAudit is True; otherwise an unreadable template is
        ' caught by the read below.
        If ControlAudit = True Then
            If trs.MyShapka Is Nothing Then
                psm_Msg_Box("Шапка профильной таблицы не выбрана для пр. сети" & vbNewLine &
                            "или не найдена в библиотеке шапок. " &
                            "Возможно в библиотеку не загружены шапки.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            If FileIO.FileSystem.FileExists(FFormatka) = False Then
                psm_Msg_Box("Файл шаблона " & FFormatka & " не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
        End If

        ' The database has no default drawing and no document, so it exists only in memory until
        ' it is saved or inserted.
        Dim dbProfil As New Database(False, True)


        ' IIf returns 1 or 0, which converts to True only when OutShapka is "справа".
        Dim is_shapka_right As Boolean = IIf(trs.OutShapka = "справа", 1, 0)
        Try
            ' FileShare.ReadWrite lets the template remain open elsewhere while it is read.
            dbProfil.ReadDwgFile(FFormatka, IO.FileShare.ReadWrite, False, Nothing)
        Catch ex As Exception
            psm_Msg_Box("Файл шаблона " &
                        FFormatka & vbNewLine &
                        "не соответствует текущей версии AutoCAD или испорчен." & vbNewLine &
                        ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            dbProfil.Dispose()
            Exit Sub
        End Try

        ' Publishes the side database through Commander so that code elsewhere can reach it during
        ' drawing.
        PanelCommands.Commander.DbOut_ = dbProfil

        Dim images As New List(Of acad_ImageDataPrimitive)
        '________________________Отрисовка элементов___________________________
        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "1 Вывод пересечек"

        ' From here each COMM_DRAW_* call adds primitives to images; of these, only
        ' COMM_DRAW_PERES, COMM_DRAW_GRID and the fill routine also receive dbProfil.
        COMM_DRAW_PERES(images, dbProfil)


        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "2 Вывод существующей поверхности"

        COMM_DRAW_BLK_RELEF(trs, images)

        COMM_DRAW_GAZ_TRBCONTROL_KRAN(trs, images)
        COMM_DRAW_ACR_POVOROT(trs, images)

        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "3 Вывод типов поверхностей"

        COMM_DRAW_POVERH_TYPE(trs, images, "POK_BLK", False)

        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "4 Вывод объектов на поверхности"

        COMM_DRAW_POVERH_OBJECTS(trs, images)

        'РИСУЕМ СОЛЮШЕН МАГИСТРАЛЬНОГО ПРОЕКТИРОВАНИЯ
        COMM_DRAW_MAGISTRAL_GNB_SOLUTION(trs, images)

        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "5 Вывод колодцев"

        COMM_DRAW_ACAD_COLODS(trs, images)


        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "6 Вывод проектируемой сети"

        ' Metro routes skip drawing the main line.
        If trs.TypeComm <> "Метрополитен" Then COMM_DRAW_MAGISTRAL_LINE(trs, images)


        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "7 Вывод линейки"

        Try
            ' A failure drawing the ruler is ignored so that the rest of the profile is still
            ' produced.
            COMM_DRAW_LINEYLKA(trs, is_shapka_right, images)
        Catch ex As Exception
        End Try


        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "8 Вывод шапки"

        COMM_DRAW_SHAPKA(trs, images, is_shapka_right, True, True)

        ' The source-file caption is optional and is positioned relative to the header drawn just
        ' before it.
        If asFileNameOut Then
            DATA_PATH_FILE_PLAN(trs, images)
        End If


        'плиты, теплоизоляция и тепловые узлы
        COMM_DRAW_PLITS_AND_TEPLOIZO(trs, images)


        COMM_DRAW_GRID(trs, images, dbProfil)

        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "9 Вывод планируемой поверхности"

        COMM_DRAW_RED_RELEF(trs, images)

        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "10 Заполнение таблицы данными"
        Dim BIM_MODEL_PROJECT As Object = Nothing
        Try
            ' The material model is passed to the header fill; if it cannot be built, the fill
            ' receives Nothing.
            BIM_MODEL_PROJECT = PODGOTOVKA_MATERS({trs}.ToList())
        Catch ex As Exception
        End Try
        Try
            ' Fill errors are reported but do not stop the export.
            COMM_DRAW_PROFIL_SHAPKA_FILL_DATA(trs, images, True, dbProfil, BIM_MODEL_PROJECT)

        Catch ex As Exception
            MsgBox("Ошибка 501 " &
                   vbNewLine & "Ошибка заполнения данных профильной таблицы" &
                   vbNewLine & ex.Message)

        End Try

        If psmSettings.ShowPerepad = "Да" Then
            COMM_DRAW_PEREPAD_TEXT(trs, images)
        End If

        Dim scaleAsCAD As Double = psmSettings.OUT_SCALE
        ' FormatkaEXt is not assigned in this method; its base.x is read below after it has been
        ' passed to Append_images and COMM_DRAW_RAMKA.
        Dim FormatkaEXt As piket = Nothing

        Dim im As New ObjectIdCollection
        ' Turns all collected primitives into entities of dbProfil at the output scale; the id
        ' collection is disposed right after because only the appending is needed.
        Append_images(images, dbProfil, scaleAsCAD, FormatkaEXt, im, True, False, Nothing)
        im.Dispose()


        ' Duplicate table texts are removed only after appending, so the removal sees every
        ' entity.
        If psmSettings.txtDupDel = "Да" Then COMM_TABL_REPLACE_DOUBLE_TXT(dbProfil, scaleAsCAD)

        '.....далее идет заполнение штампов
        Try
            COMM_DRAW_RAMKA(trs, dbProfil, scaleAsCAD, FormatkaEXt, 0)

        Catch ex As Exception
        End Try
        Try
            '...очищаем объект от рамки
            Dim block_ramka = acadnet_primitive_getBlockReference_ByLayerName("psm_ramka", dbProfil)
            If block_ramka IsNot Nothing Then
                acadnet_primitive_ExplodeByID_OUTPROFIL(dbProfil, block_ramka.ObjectId)
                COMM_FROMATKA_SHTAM_FILL(oSHT(0), dbProfil)
            End If
        Catch ex As Exception
        End Try

        Dim wsheet As Double = 841
        Dim hsheet As Double = 185
        Dim x_rightb As Double = 0

        ' x_rightb is FormatkaEXt.base.x minus (wsheet - hsheet), i.e. base.x - 656. For example,
        ' base.x = 1000 gives 344 and the drawing is shifted, while base.x = 600 gives -56 and
        ' nothing moves.
        x_rightb = FormatkaEXt.base.x - (wsheet - hsheet)

        If x_rightb > 0 Then
            COMM_FORMATKA_SET_X(x_rightb, dbProfil)
        End If

        ' CloseInput(True) loads all remaining objects from the template file and releases it,
        ' which has to happen before the database is saved or inserted.
        dbProfil.CloseInput(True)

        If AsSaveFile = True Then
            CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "11 Сохранение файла с профилем"

            Try
                ' An empty path means the output folder could not be created, and in that case
                ' nothing is saved.
                Dim outPatch = Set_auto_fileName_for_outProfil(trs, Path_Out_root)

                If outPatch <> "" Then
                    ' The file is written in the DWG format identified by DwgVersion.AC1015.
                    dbProfil.SaveAs(outPatch, DwgVersion.AC1015)
                End If
            Catch ex As Exception
                psm_Msg_Box("Ошибка записи профиля в файл " & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try

        Else
            Try
                ' Inserting needs a new document opened from the empty template; on failure the
                ' message tells the user to set SDI = 0.
                Dim ddoc As Document = acadnet_Document_Add(FFormatkaNull)
                If ddoc IsNot Nothing Then
                    acadnet_database_insert(dbProfil, ddoc, True)
                End If
            Catch ex As Exception
                psm_Msg_Box("Ошибка 333: Ошибка вставки элементов чертежа профиля " & vbCrLf &
                            ex.Message & vbCrLf &
                            "Необходимо в командной строке AutoCAD установить системную переменную SDI = 0" & vbCr &
                            "Если командная строка AutoCAD не видна, то показать ее можно сочетанием клавиш Ctrl+9",
                            MsgBoxStyle.OkOnly,
                            "ПС Профиль")
            End Try
        End If

        ' After this point dbProfil is disposed on both the save and insert paths, while
        ' Commander.DbOut_ still holds the same reference.
        dbProfil.Dispose()

        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = "12 Вывод профиля завершен"

        ' The label first shows completion and is then cleared.
        CType(Fmain_, obmevel.FrmMain).L_Spec.Text = ""
    End Sub


    ''' <summary>
    ''' Returns the first block reference in model space whose layer equals LayerName, or Nothing.
    ''' The object comes from a transaction that ends when the Using block exits, so callers rely
    ''' only on its ObjectId afterwards, as EditExternalDrawing does.
    ''' </summary>
    Shared Function acadnet_primitive_getBlockReference_ByLayerName(LayerName As String, db As Database) As BlockReference

        Using acTrans As Transaction = db.TransactionManager.StartTransaction()

            Dim oBT As BlockTable =
            acTrans.GetObject(db.BlockTableId, OpenMode.ForRead)

            Dim currentEnt As DBObject

            Dim oModelSpace As BlockTableRecord =
            acTrans.GetObject(oBT(BlockTableRecord.ModelSpace),
                              OpenMode.ForWrite)
            Dim itEnt As BlockTableRecordEnumerator

            itEnt = oModelSpace.GetEnumerator
            itEnt.Reset()

            ' Model space is walked in storage order, so when several references match, the
            ' earliest one is returned.
            While itEnt.MoveNext

                currentEnt = acTrans.GetObject(itEnt.Current _
                                , OpenMode.ForRead)

                If TypeOf currentEnt Is BlockReference Then
                    If CType(currentEnt, Entity).Layer = LayerName Then
                        Return currentEnt
                    End If
                End If

            End While
        End Using
        Return Nothing

    End Function

    ''' <summary>
    ''' Copies the whole source database into doc as a new block definition, places one reference to
    ''' it at the model-space origin, and optionally zooms to show everything.
    ''' </summary>
    Shared Sub acadnet_database_insert(SourceDB As Database, ByRef doc As Document, WithZoom As Boolean)
        ' The block name includes the current time as text, so inserts made at different seconds
        ' get different definition names.
        Dim blockname As String = "_PSM_PROFIL_OUT_" & Now().ToString

        If Fmain_ IsNot Nothing Then
            Fmain_.Hide()
        End If

        ' The document lock is required to change a document from outside its own command context.
        Using doc.LockDocument
            Using acTrans As Transaction = doc.TransactionManager.StartTransaction

                Dim NewBlockId As ObjectId


                ' preserveSourceDatabase True leaves SourceDB intact, so the caller can still
                ' dispose of it afterwards.
                NewBlockId = doc.Database.Insert(blockname, SourceDB, True)

                Dim acBlkTbl As BlockTable
                acBlkTbl = acTrans.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)

                Dim acBlkTblRec As BlockTableRecord
                acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' An error while creating the reference is swallowed and the transaction is still
                ' committed, which keeps the new block definition.
                Try
                    Using acBlkRef As New Teigha.DatabaseServices.BlockReference(New Point3d(0, 0, 0), NewBlockId)
                        acBlkTblRec.AppendEntity(acBlkRef)
                        acTrans.AddNewlyCreatedDBObject(acBlkRef, True)
                    End Using
                Catch ex As Exception
                End Try
                acTrans.Commit()

            End Using
        End Using

        If WithZoom = True Then
            Dim cmd As String
            cmd = "_zoom _all "

            ' SendStringToExecute queues the zoom to run after the current code returns rather
            ' than immediately.
            doc.SendStringToExecute(cmd, True, False, False)

        End If

    End Sub
    ''' <summary>
    ''' Builds the path Path_Out_root\SolutionName\MM_dd_HH_mm_ss.dwg and creates the folder if it
    ''' is missing. Returns an empty string when the folder cannot be created.
    ''' </summary>
    Public Shared Function Set_auto_fileName_for_outProfil(trs As Trassa, Path_Out_root As String) As String

        ' Each part is padded to two digits and joined with underscores, e.g. month 3 and minute 5
        ' become 03 and 05; the year is not part of the name.
        Dim s_file_profil As String = Format(Now().Month, "00") & "_" &
                                Format(Now().Day, "00") & "_" &
                                Format(Now().Hour, "00") & "_" &
                                Format(Now().Minute, "00") & "_" &
                                Format(Now().Second, "00")

        Dim path_out As String = ""
        Dim folderOut As String = trs.SolutionName

        Dim P_root = Path_Out_root & "\" & folderOut
        Dim c_create_dir = True

        '....создаем папку
        If FileIO.FileSystem.DirectoryExists(P_root) = False Then
            Try
                PSM_CREATE_DIRECTORY(P_root)
            Catch ex As Exception
                c_create_dir = False
                psm_Msg_Box("Ошибка создания папки для вывод профиля в файл" & vbCrLf &
                            "в " & P_root & vbCrLf &
                            ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                path_out = ""
            End Try
        End If

        '....выводим профиль в файл
        If c_create_dir Then
            path_out = P_root & "\" & s_file_profil & ".dwg"
        End If

        Return path_out
    End Function

End Class
