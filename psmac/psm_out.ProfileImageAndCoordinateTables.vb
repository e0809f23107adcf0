' Builds the profile drawing for a route and its coordinate and length tables, then saves or opens
' the result. acadnet_CreateImage_Profil runs a fixed sequence of COMM_DRAW_* steps that all
' append to one primitive list, places the list with Append_images, and shifts every entity by a
' running offset so several profiles can be laid side by side or stacked.
' acadnet_Profil_Out_DataBase is the later step that writes the filled database to a DWG file or
' inserts it into a new document, then disposes it. The COMM_OUT_TABL_* routines build Table
' entities from pipe and well data and append them to the caller's list.
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.Math

Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_constant
Imports obmevel.psm_knl.psm_Kernel

Imports obmevel.psm_knl.psm_function_system
Imports acad_function_net
Imports psm_ac.acad_function_outprofil
Imports System.Globalization.CultureInfo

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Imports psm_proj
Imports Database = Autodesk.AutoCAD.DatabaseServices.Database


Partial Public Class psm_out

    ''' <summary>
    ''' Does nothing unless the main form exists, because each stage writes progress text to its
    ''' label. offset is ByRef and is advanced at the end, so repeated calls on the same variable
    ''' place successive profiles next to each other. entOut and EntOut are the same list, since VB
    ''' names ignore case.
    ''' </summary>
    Public Shared Sub acadnet_CreateImage_Profil(ByVal trs As psm_knl.psm_Kernel.Trassa, ByRef offset As Double, ByRef db As Teigha.DatabaseServices.Database, ByVal drawShapka As Boolean, ByVal DrawLineyka As Boolean, ByVal interval As Double, ByVal AsLine As Boolean, ByVal offset2 As Double, ByVal BimModel As BIM_Model, ByVal isFileNameOut As Boolean)

        If (Not Fmain_ Is Nothing) Then

            Dim OutShapka As String = trs.OutShapka
            ' The table header goes on the right only when the route's OutShapka text is exactly
            ' "справа"; any other value, including an empty one, puts it on the left.
            Dim rightShapka As Boolean = (OutShapka = "справа")

            ' The commander's output database is pointed at db before drawing starts, so the
            ' drawing routines below can use it.
            PanelCommands.Commander.DbOut_ = db

            Dim entOut As New List(Of acad_ImageDataPrimitive)


            ''1 Вывод перестечек
            Fmain_.L_Spec.Text = "1 Вывод пересечек"
            COMM_DRAW_PERES(entOut, db)

            ''2 Вывод существующей поверхности
            Fmain_.L_Spec.Text = "2 Вывод существующей поверхности"
            COMM_DRAW_BLK_RELEF(trs, entOut)
            COMM_DRAW_GAZ_TRBCONTROL_KRAN(trs, entOut)
            COMM_DRAW_ACR_POVOROT(trs, entOut)

            ''3 Вывод типов поверхности
            Fmain_.L_Spec.Text = "3 Вывод типов поверхностей"
            COMM_DRAW_POVERH_TYPE(trs, entOut, "POK_BLK", False)

            ''4 Вывод объектов на поверхности
            Fmain_.L_Spec.Text = "4 Вывод объектов на поверхности"
            COMM_DRAW_POVERH_OBJECTS(trs, entOut)
            COMM_DRAW_MAGISTRAL_GNB_SOLUTION(trs, entOut)

            ''5 вывод колодцев
            Fmain_.L_Spec.Text = "5 Вывод колодцев"
            COMM_DRAW_ACAD_COLODS(trs, entOut)

            ''6 Вывод проектируемой сети
            Fmain_.L_Spec.Text = "6 Вывод проектируемой сети"

            ' Routes of type "Метрополитен" get no designed-network line.
            If (trs.TypeComm <> "Метрополитен") Then
                COMM_DRAW_MAGISTRAL_LINE(trs, entOut)
            End If


            ''7 Вывод линейки
            Fmain_.L_Spec.Text = "7 Вывод линейки"
            If (DrawLineyka = True) Then
                COMM_DRAW_LINEYLKA(trs, rightShapka, entOut)
                Fmain_.L_Spec.Text = "8 Вывод шапки"
            End If

            COMM_DRAW_SHAPKA(trs, entOut, rightShapka, drawShapka, False)

            If isFileNameOut Then
                DATA_PATH_FILE_PLAN(trs, entOut)
            End If

            COMM_DRAW_PLITS_AND_TEPLOIZO(trs, entOut)

            COMM_DRAW_GRID(trs, entOut, db)

            Fmain_.L_Spec.Text = "9 Вывод планируемой поверхности"
            COMM_DRAW_RED_RELEF(trs, entOut)

            Fmain_.L_Spec.Text = "10 Заполнение таблицы данными"

            ' A failure while filling the table data is shown in a message box and does not stop
            ' the rest of the output.
            Try
                COMM_DRAW_PROFIL_SHAPKA_FILL_DATA(trs, entOut, drawShapka, db, BimModel)

            Catch ex As Exception
                MsgBox("Ошибка 501 " & vbCrLf & "Ошибка заполнения данных профильной таблицы" & vbCrLf & ex.Message)
            End Try

            ' IO_Size starts as Nothing and is read only after Append_images. If it is still
            ' Nothing then, the offset update below throws and the Catch keeps offset unchanged.
            Dim scale As Double = psmSettings.OUT_SCALE
            Dim IO_Size As piket = Nothing
            Dim EntDts As New ObjectIdCollection()
            Dim shema As acad_ImageDataPrimitive = COMM_DRAW_SHEMA(db)
            ' The scheme primitive is added only when COMM_DRAW_SHEMA returns one. Identity with
            ' shema is checked again in the loop below.
            If Not shema Is Nothing Then EntOut.Add(shema)
            Dim ListAdd As New List(Of acad_ImageDataPrimitive)
            Append_images(EntOut, db, scale, IO_Size, EntDts, True, False, ListAdd)

            ' Primitives that Append_images returns in ListAdd join EntOut after placement, so the
            ' loop below moves them too.
            EntOut.AddRange(ListAdd)

            Try
                EntDts.Dispose()
            Catch ex As Exception

            End Try


            ' Each primitive and its hatch, if any, are moved by the same point. This keeps fills
            ' aligned with their outlines.
            For Each it In EntOut

                ' The scheme is moved twice: first by a point above the profile, then by the
                ' common point like every other entity. For example, with _UGor = 50, line mode
                ' uses (0, 700) and stacked mode uses (-300, 500).
                If (it.Equals(shema)) Then
                    Dim pntNull As New piket(0, psm_Global.psm_Vars.ActiveTrassa._UGor * 10 + 200, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim pntNullZero As New piket(-300, psm_Global.psm_Vars.ActiveTrassa._UGor * 10, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim Point0 As piket = IIf(AsLine, pntNull, pntNullZero)
                    Dim Id As ObjectId = it.Ent.ObjectId
                    acadnet_Primitive_move_ByID(Id, Point0, db)
                End If


                ' In line mode the profile is shifted along X by offset and along Y by offset2. In
                ' stacked mode it is shifted only along Y by offset.
                Dim point As piket = IIf(AsLine, New piket(offset, offset2, Nothing, Nothing, Nothing, Nothing, "", False), New piket(0, offset, Nothing, Nothing, Nothing, Nothing, "", False))

                Dim ID_ As ObjectId = it.Ent.ObjectId
                acadnet_Primitive_move_ByID(ID_, point, db)

                If Not it.HatchEnt Is Nothing Then
                    ID_ = it.HatchEnt.ObjectId
                    acadnet_Primitive_move_ByID(ID_, point, db)
                End If

            Next

            Try

                ' Line mode moves right by the image width plus interval. Stacked mode moves down
                ' by the height, Base.y − y, plus interval. For example, offset 0, Base.y 300, y
                ' 100 and interval 50 give −250.
                If AsLine Then
                    offset += (IO_Size.Base.x + interval)
                Else
                    offset -= ((IO_Size.Base.y - IO_Size.y) + interval)
                End If


            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' db is ByRef and is disposed on every path, so the caller must not use it after this call.
    ''' </summary>
    Public Shared Sub acadnet_Profil_Out_DataBase(ByRef db As Teigha.DatabaseServices.Database, _
                                                  ByVal AsSaveFile As Boolean, _
                                                  ByVal FullFileName As String, _
                                                  ByVal NameTemplate_OUT As String)

        ' CloseInput(True) reads the whole database into memory before it is saved or inserted.
        db.CloseInput(True)

        If (AsSaveFile = True) Then
            If Not Fmain_ Is Nothing Then Fmain_.L_Spec.Text = "11 Сохранение файла с профилем"

            Try
                ' An empty file name skips saving silently. Save errors are shown to the user and
                ' not rethrown.
                If FullFileName <> "" Then
                    ' Saves in the AC1015 DWG format.
                    db.SaveAs(FullFileName, DwgVersion.AC1015)
                End If

            Catch ex As Exception
                psm_Msg_Box("Ошибка записи профиля в файл " & vbCrLf & ex.Message, vbOKOnly, "ПС Профиль")
            End Try

        Else

            ' The insert is skipped when no new document could be created from the template.
            Dim doc_id As Document = acadnet_Document_Add(NameTemplate_OUT)

            If Not doc_id Is Nothing Then
                acadnet_database_insert(db, doc_id, True)
            End If

        End If

        db.Dispose()

    End Sub

    ''' <summary>
    ''' Opens a new AutoCAD document from the given template through the DocumentManager and returns
    ''' it.
    ''' </summary>
    Public Shared Function acadnet_Document_Add( _
                            ByVal NameTemplate_OUT As String) As Document

        Dim versionFULL As String = acad_function_net.get_acVersion
        versionFULL = Trim(versionFULL)

        With Application.DocumentManager
            Return .Add(NameTemplate_OUT)
        End With

    End Function

    ''' <summary>
    ''' Builds a section label of the form "left-right" from well numbers. Each lookup has its own
    ''' Try, so a failed lookup keeps the previous value. Without any wells, defNum 3 gives "3-4".
    ''' </summary>
    Public Shared Function Uchastok_Str(ByVal trb As psm_Kernel.Communic, ByVal defNum As Integer) As String
        Dim numLeft As String = defNum.ToString
        Dim numRight As String = (defNum + 1).ToString

        Try
            numLeft = trb.dtColLeft.Col_Number
        Catch ex As Exception

        End Try

        Try
            ' The right number first comes from the next pipe's left well. It is then overridden
            ' by this pipe's own right well when one exists.
            numRight = trb.GetNextTrb(1).dtColLeft.Col_Number
        Catch ex As Exception

        End Try

        Try
            If Not trb.dtColRight Is Nothing Then numRight = trb.dtColRight.Col_Number
        Catch ex As Exception

        End Try

        Return numLeft & "-" & numRight

    End Function

    ''' <summary>
    ''' Builds the length table for named route points. Any exception drops the whole table
    ''' silently, and nothing is added to EntOut.
    ''' </summary>
    Public Shared Sub COMM_OUT_TABL_TESPLOSET_SODK(ByVal pos As psm_Kernel.piket, ByVal trs As psm_Kernel.Trassa, ByRef EntOut As List(Of acad_ImageDataPrimitive))
        Try

            Dim HarPnts As New List(Of piket)
            ' Only points with a non-blank name are kept. The diameter is taken from the pipe
            ' whose index equals the count of named points collected so far, so the k-th named
            ' point gets pipe k's diameter, or " " if that lookup fails.
            For i As Integer = 0 To trs.HarPnts.Count - 1
                Dim hName As String = trs.HarPnts(i).Name
                If hName.Trim <> "" Then
                    Dim txt_Diametr As String = " "
                    Try
                        txt_Diametr = trs.Trubs(HarPnts.Count).ProjectSpecif_1("%%C")
                    Catch ex As Exception
                    End Try
                    ' Name and diameter are packed into one string separated by "@" and split
                    ' apart again below, so a name that contains "@" would shift the fields.
                    HarPnts.Add(New piket(trs.HarPnts(i).x, 0, Nothing, Nothing, Nothing, Nothing, hName & "@" & txt_Diametr, False))
                    Continue For
                End If
            Next


            ' Row 0 holds the title, row 1 the headers, and rows 2 onward one row per section
            ' between consecutive points. Count points give Count−1 sections, so Count+1 rows fit.
            Dim ImageTable_ As acad_ImageDataPrimitive = acadnet_CreateImage_Grid(pos, HarPnts.Count + 1, 6)

            Dim TableGrid_ As Table
            TableGrid_ = ImageTable_.Ent

            SetTextTabl(TableGrid_, 0, 0, "Ведомость длин для СОДК")
            SetTextTabl(TableGrid_, 1, 0, "номера точек")
            SetTextTabl(TableGrid_, 1, 1, "Диаметр трубы")
            SetTextTabl(TableGrid_, 1, 2, "длина участка, м")
            SetTextTabl(TableGrid_, 1, 3, "длина по факту прям, м")
            SetTextTabl(TableGrid_, 1, 4, "длина по факту оратн, м")
            SetTextTabl(TableGrid_, 1, 5, "Примечание")

            SetColmWidth(TableGrid_, 0, 40)
            SetColmWidth(TableGrid_, 1, 40)
            SetColmWidth(TableGrid_, 2, 40)
            SetColmWidth(TableGrid_, 3, 40)
            SetColmWidth(TableGrid_, 4, 60)
            SetColmWidth(TableGrid_, 5, 60)

            ' The "fact" and note columns are left empty.
            For i As Integer = 0 To HarPnts.Count - 2

                Dim str_() As String = HarPnts(i).Name.Split("@"c)
                Dim str_Next() As String = HarPnts(i + 1).Name.Split("@"c)

                Dim Uchastok_ As String = str_(0) & "-" & str_Next(0)
                ' The section length is the X distance divided by the route's X scale. It is
                ' formatted with F_LEN_PR and uses a comma as the decimal separator.
                Dim Texter__ As String = Format(Math.Abs(HarPnts(i).x - HarPnts(i + 1).x) / (trs.ms).x, F_LEN_PR).Replace(".", ",")
                Dim diam As String = str_(1)


                SetTextTabl(TableGrid_, i + 2, 0, Uchastok_)
                SetTextTabl(TableGrid_, i + 2, 1, diam)
                SetTextTabl(TableGrid_, i + 2, 2, Texter__)

            Next


            EntOut.Add(ImageTable_)
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Builds a coordinate table of the axis points of all pipes in the route. Labels are
    ''' Lithuanian when the shape name contains "LITVA" in any case.
    ''' </summary>
    Public Shared Sub COMM_OUT_TABL_N_X_Y(ByVal trs As psm_Kernel.Trassa, ByVal pos As psm_Kernel.piket, ByRef EntOut As List(Of acad_ImageDataPrimitive), ByVal sh As psm_Kernel.Shap)

        Dim IsLitvaLang As Boolean = sh.Name.ToUpper.IndexOf("LITVA") <> -1

        Dim fx As String = "0.000"

        Dim HarPnts As New List(Of piket)

        For i As Integer = 0 To trs.Trubs.Count - 1

            Dim trb As psm_Kernel.Communic = trs.Trubs(i)

            Dim pNT As piket = trb.AXE.PlanSegment

            If Not pNT Is Nothing Then

                Dim pt As New piket(pNT.x, pNT.y, Nothing, Nothing, Nothing, Nothing, trb.AXE.Name, False)
                HarPnts.Add(pt)

            End If

            ' The last pipe also contributes the base of its plan segment, so the route end point
            ' is listed.
            If i = trs.Trubs.Count - 1 Then
                pNT = trb.AXE.PlanSegment.Base
                If Not pNT Is Nothing Then
                    Dim pt As New piket(pNT.x, pNT.y, Nothing, Nothing, Nothing, Nothing, trb.AXE.Base.Name, False)
                    HarPnts.Add(pt)
                End If
            End If


        Next


        ' The grid has two header rows plus one row per point, in 3 columns.
        Dim ImageTable_ As acad_ImageDataPrimitive = acadnet_CreateImage_Grid(pos, 2 + HarPnts.Count, 3)

        Dim TableGrid_ As Table
        TableGrid_ = ImageTable_.Ent

        Dim HeaderText__ As String = IIf(IsLitvaLang, "Koordinačių žiniaraštis", "Ведомость координат")

        SetTextTabl(TableGrid_, 0, 0, HeaderText__)

        Dim lstHeaderParam() As String = {IIf(IsLitvaLang, "Nr", "Номер точки"), _
                                          "Х", _
                                          "Y"}

        ' Header cells are written for as many columns as TableGetRange reports. That count must
        ' not exceed the three header strings.
        Dim MaxSize As Size = TableGetRange(TableGrid_)

        Dim fontSize As Double = 5

        Dim MaxStrY As Double = fontSize
        Dim MaxStrZ As Double = fontSize

        ' Column width is the longest formatted coordinate length times fontSize, never less than
        ' 5 × 5. For example, "12345.678" has 9 characters and gives a width of 45.
        For i As Integer = 0 To HarPnts.Count - 1

            Dim stry As String = Format(HarPnts(i).y, fx)
            Dim strx As String = Format(HarPnts(i).x, fx)

            MaxStrY = Max(MaxStrY, stry.Length)
            MaxStrZ = Max(MaxStrZ, strx.Length)

        Next


        SetColmWidth(TableGrid_, 0, lstHeaderParam(0).ToString.Length * fontSize)
        SetColmWidth(TableGrid_, 1, MaxStrY * fontSize)
        SetColmWidth(TableGrid_, 2, MaxStrZ * fontSize)

        For i As Integer = 0 To MaxSize.Width - 1
            SetTextTabl(TableGrid_, 1, i, lstHeaderParam(i))
        Next


        For i As Integer = 0 To HarPnts.Count - 1
            SetTextTabl(TableGrid_, i + 2, 0, HarPnts(i).Name)
            ' The "Х" column is filled from y and the "Y" column from x, so the table swaps the
            ' drawing axes.
            SetTextTabl(TableGrid_, i + 2, 1, Format(HarPnts(i).y, fx))
            SetTextTabl(TableGrid_, i + 2, 2, Format(HarPnts(i).x, fx))
        Next


        EntOut.Add(ImageTable_)


    End Sub

    ''' <summary>
    ''' Builds a coordinate table for the wells of every project route of the given type. Size
    ''' receives the table extents.
    ''' </summary>
    Public Shared Sub COMM_OUT_TABL_COLODEC(ByVal pos As psm_Kernel.piket, ByVal typeTrassa As String, ByRef EntOut As List(Of acad_ImageDataPrimitive), ByRef Size As psm_Kernel.piket)


        Dim fx As String = "0.000"
        Dim FmDIAMX As String = "0.00"
        Dim CountRows As Integer = 2

        Dim HarPnts As New List(Of piket)


        For Each trs As Trassa In psm_Global.psm_Vars.PrTrasses

            If trs.TypeComm = typeTrassa Then

                For i As Integer = 0 To trs.Trubs.Count - 1

                    Dim trb As psm_Kernel.Communic = trs.Trubs(i)

                    ' Each visible left well is listed. A right well is taken only from the last
                    ' pipe of each route, at the base of its plan segment.
                    If (trb.LColVis) Then

                        Dim dtCol As DataColdec = trb.dtColLeft
                        If Not dtCol Is Nothing Then

                            Dim pNT As piket = trb.AXE.PlanSegment

                            If Not pNT Is Nothing Then

                                Dim pt As New piket(pNT.x, pNT.y, dtCol.Hzem0.H1, Nothing, Nothing, Nothing, "", False)
                                ' The well number and type are packed into Name with "@" and split
                                ' apart again when the rows are written.
                                pt.Name = dtCol.Col_Number & "@" & dtCol.typeCol_
                                HarPnts.Add(pt)

                            End If

                        End If

                    End If

                    If i = trs.Trubs.Count - 1 Then

                        If (trb.RColVis) Then

                            Dim dtColRight As DataColdec = trb.dtColRight

                            If Not dtColRight Is Nothing Then

                                Dim pNT As piket = trb.AXE.PlanSegment.Base

                                If Not pNT Is Nothing Then
                                    Dim pt As New piket(pNT.x, pNT.y, dtColRight.Hzem0.H1, Nothing, Nothing, Nothing, "", False)
                                    pt.Name = dtColRight.Col_Number & "@" & dtColRight.typeCol_
                                    HarPnts.Add(pt)
                                End If

                            End If

                        End If

                    End If

                Next

            End If

        Next

        Dim lst As New ArrayList

        For i As Integer = 0 To HarPnts.Count - 1
            lst.Add(HarPnts(i))
        Next

        ' Points are sorted by Name so that duplicates of the same well lie next to each other.
        lst.Sort(New SimpleComparer("Name"))

        HarPnts.Clear()

        ' A point is dropped when a later point has the same trimmed, case-insensitive name and
        ' PntEqual2D(…, 1, 0) reports it equal. Of such duplicates, only the last one is kept.
        For i As Integer = 0 To lst.Count - 1
            Dim pnt_i As piket = lst(i)
            Dim addee As Boolean = True
            For j As Integer = i + 1 To lst.Count - 1
                Dim pnt_j As piket = lst(j)
                If pnt_i.Name.ToUpper.Trim = pnt_j.Name.ToUpper.Trim Then
                    If pnt_i.PntEqual2D(pnt_j, 1, 0) Then
                        addee = False
                        Exit For
                    End If
                End If
            Next
            If addee Then HarPnts.Add(pnt_i)
        Next


        ' When there are no wells, no table is created and Size is left untouched.
        If HarPnts.Count = 0 Then Exit Sub

        CountRows += HarPnts.Count

        Dim ImageTable_ As acad_ImageDataPrimitive = acadnet_CreateImage_Grid(pos, CountRows, 5)

        Dim TableGrid_ As Table
        TableGrid_ = ImageTable_.Ent


        Dim nameObjectTre As String = "связи"

        ' The title suffix depends on the route type. Unlisted types use "связи".
        If (typeTrassa = "Дождевая канализация") Then nameObjectTre = "ливневой канализации"
        If (typeTrassa = "Дренаж") Then nameObjectTre = "дренажа"
        If (typeTrassa = "Бытовая канализация") Then nameObjectTre = "бытовой канализации"
        If (typeTrassa = "Водопровод") Then nameObjectTre = "водоснабжения"

        SetTextTabl(TableGrid_, 0, 0, "Координатная ведомость колодцев " & nameObjectTre)

        Dim lstHeaderParam() As String = {"Номер колодца", _
                                          "Х", _
                                          "Y", _
                                          "Z", _
                                          "Тип колодца"}

        Dim MaxSize As Size = TableGetRange(TableGrid_)

        Dim fontSize As Double = 5

        Dim MaxStrY As Double = fontSize
        Dim MaxStrZ As Double = fontSize
        Dim MaxStrH As Double = fontSize

        For i As Integer = 0 To HarPnts.Count - 1

            Dim stry As String = Format(HarPnts(i).y, fx)
            Dim strx As String = Format(HarPnts(i).x, fx)
            Dim strh As String = Format(HarPnts(i).H1.H, FmDIAMX)

            MaxStrY = Max(MaxStrY, stry.Length)
            MaxStrZ = Max(MaxStrZ, strx.Length)
            MaxStrH = Max(MaxStrH, strh.Length)
        Next


        ' The number and type columns are sized by the length of their header text. The coordinate
        ' and height columns are sized by their longest value, as in the coordinate table.
        SetColmWidth(TableGrid_, 0, lstHeaderParam(0).ToString.Length * fontSize)
        SetColmWidth(TableGrid_, 1, MaxStrY * fontSize)
        SetColmWidth(TableGrid_, 2, MaxStrZ * fontSize)
        SetColmWidth(TableGrid_, 3, MaxStrH * fontSize)
        SetColmWidth(TableGrid_, 4, lstHeaderParam(4).ToString.Length * fontSize)

        For i As Integer = 0 To MaxSize.Width - 1
            SetTextTabl(TableGrid_, 1, i, lstHeaderParam(i))
        Next


        For i As Integer = 0 To HarPnts.Count - 1

            Dim row As Integer = i + 2

            Dim TypeName As String() = HarPnts(i).Name.Split("@"c)

            SetTextTabl(TableGrid_, row, 0, TypeName(0))
            SetTextTabl(TableGrid_, row, 1, Format(HarPnts(i).y, fx))
            SetTextTabl(TableGrid_, row, 2, Format(HarPnts(i).x, fx))
            ' The Z column shows the well's ground height H1.H with two decimals.
            SetTextTabl(TableGrid_, row, 3, Format(HarPnts(i).H1.H, FmDIAMX))
            SetTextTabl(TableGrid_, row, 4, TypeName(1))


        Next

        ' If the extents cannot be measured, Size keeps its incoming value and the table is still
        ' added.
        Try
            Size = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, TableGrid_)
        Catch ex As Exception

        End Try

        EntOut.Add(ImageTable_)

    End Sub

End Class
