' Collects pipe-route data from the open drawing and turns it into Table entities and
' tab-separated text. Tab-separated records are the shared format: getdataTrassa builds them,
' Make_list, ReplaceVal and NORM_SORT reshape them, and CreateSmlpTable or ACAD_DRAW_TABL_COLODEC
' lay them out cell by cell through SetValsCell, SetMergeCell and SetWithCol. Shared state lives
' in class fields: _WorkDoc forwards to psm_Vars.__WorkDoc, Ent_Tabs_Col keeps the well tables of
' the last build, and GET_NAME_FROM_MULTILEADER fills SELECT_ML. CreateSmlpTable adds a clone of
' its table to the drawing, while the well tables are only kept in the list.
Imports psm_ComConst
Imports obmevel.psm_knl.psm_acad_Global
Imports psm_sys
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_geolog
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports milania
Imports obmevel.psm_knl.psm_function_system
Imports psm_Vars = obmevel.psm_knl.psm_Global.psm_Vars


Namespace psm_Cmd
Partial Public Class psm_commads

    ''' <summary>The drawing the program works on: the kernel reads it as psm_Vars.__WorkDoc.</summary>
    Public Shared Property _WorkDoc As HostMgd.ApplicationServices.Document
        Get
            Return psm_Vars.__WorkDoc
        End Get
        Set(value As HostMgd.ApplicationServices.Document)
            psm_Vars.__WorkDoc = value
        End Set
    End Property
    Public Shared Frm As FrmSelectPiket
    Public Shared DEF_HTXT As Double
    ''' <summary>
    ''' Tables built by the last ACAD_DRAW_TABL_COLODEC call; each new call disposes and clears
    ''' these before adding new ones, so callers must not keep references across calls.
    ''' </summary>
    Public Shared Ent_Tabs_Col As List(Of Entity)
    Public Shared LastNameAdd_perp As String = "Новая трасса"
    Public Shared ShowReanimate As Boolean = True
    Public Shared HRedGrn As Object = New List(Of String)
    Public Shared IndexNewPiket As Integer = 0
    Public Shared FL_LastCheckAutoPublic As Boolean

    ''' <summary>
    ''' Fills each pipe's two basin-area fields from the closed polyline whose handle is stored in
    ''' Bassein_ID; pipes whose handle resolves to nothing or to another entity type keep their
    ''' previous values.
    ''' </summary>
    Public Shared Sub GET_BASSEIN_AREA(ByVal trs As Trassa)

        For Each Trb As Communic In trs.Trubs

            Dim obj As Entity = acad_function_net.acadnet_Primitive_GetByHandle(Trb.Bassein_ID, Nothing, False)
            If obj IsNot Nothing AndAlso TypeOf obj Is Teigha.DatabaseServices.Polyline Then
                ' The polyline area is divided by 10000 and rounded to 4 decimals, e.g. an area of
                ' 25000 gives 2.5.
                Trb.Bassein_Area = Math.Round(CType(obj, Polyline).Area / 10000, 4)
                Trb.Bassein_Area_ONE = Math.Round(CType(obj, Polyline).Area / 10000, 4)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Asks the user to pick a multileader, then selects every MultiLeader on that leader's layer
    ''' in the current document into SELECT_ML.
    ''' </summary>
    Public Shared Sub GET_NAME_FROM_MULTILEADER()

        ' Cleared first so that any early exit (cancelled pick, no database, wrong entity type)
        ' leaves SELECT_ML as Nothing.
        SELECT_ML = Nothing

        Dim handle_ml As String = ""
        If (Not acad_function_net.acadnet_Primitive_GetUserEnt(handle_ml, "Укажите мультивыноску", "", False, True)) Then Exit Sub

        Dim ps As Database = acad_function_net.acadnet_document_GetDatabase()
        If ps Is Nothing Then Exit Sub

        Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByHandle(handle_ml, ps)

        If Not ent Is Nothing AndAlso TypeOf ent Is MLeader Then

            Dim dcm As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get
            If Not dcm Is Nothing Then

                SELECT_ML = acad_function_net.acadnet_primitive_Select(ent.Layer, "MultiLeader", "", dcm)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the catalog tree for one network type: one Groupe per construction group whose
    ''' isUsedForSolution accepts the filter, each holding a Solution per constructor with its name
    ''' and materials. An unopened database or missing catalog yields an empty list, never Nothing.
    ''' </summary>
    Public Shared Function Get_Data_Catalog_contlist(ByVal filterTypeComm As String) As List(Of Groupe)
        Dim groupesList As New List(Of Groupe)

        If Not psm_db_Manager.open Then Return groupesList


        Dim psDBcv As psm_DataBase_contruction = milania.[Global].PS_DB_CS
        If psDBcv Is Nothing Then Return groupesList
        For Each grp As psm_SolGroupe In psDBcv.Groups
            If grp.isUsedForSolution(filterTypeComm) Then
                Dim grupe As New Groupe(grp.GName)
                For Each sl As Psm_User_Contructor In grp.solutions
                    grupe.SubList.Add(New Solution(sl.SName, sl.maters))
                Next
                groupesList.Add(grupe)
            End If
        Next
        Return groupesList
    End Function

    ''' <summary>
    ''' Writes one centred text cell; the angle is a rotation in radians, so 1.5707963267948966
    ''' (π/2) used by callers gives vertical text.
    ''' </summary>
    Public Shared Sub SetValsCell(ByRef t As Teigha.DatabaseServices.Table, ByVal r As Integer, ByVal c As Integer, ByVal txt As String, ByVal color As Teigha.Colors.Color, ByVal ang As Double, ByVal htxt As Double)
        t.Cells(r, c).Contents.Add()
        t.Cells(r, c).Contents(0).TextString = txt
        t.Cells(r, c).Contents(0).ContentColor = color
        t.Cells(r, c).Contents(0).Rotation = ang
        t.Cells(r, c).Contents(0).TextHeight = htxt
        t.Cells(r, c).Alignment = Teigha.DatabaseServices.CellAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' Merges the inclusive rectangle from (frstRow, frstCol) to (endRow, endCol).
    ''' </summary>
    Public Shared Sub SetMergeCell(ByRef t As Teigha.DatabaseServices.Table, ByVal frstRow As Integer, ByVal frstCol As Integer, ByVal endRow As Integer, ByVal endCol As Integer)
        t.MergeCells(Teigha.DatabaseServices.CellRange.Create(t, frstRow, frstCol, endRow, endCol))
    End Sub

    ''' <summary>
    ''' Maps a network type name to an AutoCAD colour index; any unlisted name gets 7.
    ''' </summary>
    Function ac_Sel_Color(ByVal t As String)
        If t = "Кабельная канализация" Then
            Return 80
        ElseIf t = "Бытовая канализация" Then
            Return 14
        ElseIf t = "Водопровод" Then
            Return 5
        ElseIf t = "Дождевая канализация" Then
            Return 40
        Else
            Return 7 '- белый
        End If

    End Function

    Public Shared Sub SetWithCol(ByVal t As Teigha.DatabaseServices.Table, ByVal c As Integer, ByVal w As Double)
        t.Columns(c).Width = w
    End Sub

    Sub SetHeightRow(ByVal t As Teigha.DatabaseServices.Table, ByVal r As Integer, ByVal h As Double)
        t.Rows(r).Height = h
    End Sub

    Function GetColunuCount(ByVal t As Teigha.DatabaseServices.Table)
        Return t.Columns.Count
    End Function

    Function GetRowCount(ByVal t As Teigha.DatabaseServices.Table)
        Return t.Rows.Count
    End Function

    ''' <summary>
    ''' Returns False for any input and builds nothing.
    ''' </summary>
    Function ACAD_DRAW_TABL_COLODEC_UNIVERSAL(ByVal tabs As Col_Tabs, ByVal OnlyDK As Boolean, ByVal OnlyMag As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds one well table per entry of tabs.cTabs: rows 0 to 3 hold headings, row 4 column
    ''' numbers, then one row per record, and the last row the column totals. Columns are the 14
    ''' fixed fields of a1, then the headings of every group in tabs.GrpColum, then the 4 material
    ''' columns of a2. Returns True if at least one table was kept.
    ''' </summary>
    Function ACAD_DRAW_TABL_COLODEC(ByVal tabs As Col_Tabs, ByVal OnlyDK As Boolean, ByVal OnlyMag As Boolean) As Boolean

        ' Earlier tables are disposed here, so this list owns the entities between calls.
        If Ent_Tabs_Col Is Nothing Then
            Ent_Tabs_Col = New List(Of Teigha.DatabaseServices.Entity)
        Else
            For Each ent As Teigha.DatabaseServices.Entity In Ent_Tabs_Col
                If Not ent Is Nothing Then
                    ent.Dispose()
                End If
            Next
            Ent_Tabs_Col.Clear()
        End If
        Dim NULL_PIKET As New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False)
        For Each tab As COL_TAB In tabs.cTabs
            Dim T As New Teigha.DatabaseServices.Table
            T.SetDatabaseDefaults()
            T.IsHeaderSuppressed = True
            T.IsTitleSuppressed = True
            T.ColorIndex = 7

            Dim a1 As String() = {"Номер колодца по плану", "Грунтовые условия", "Диаметр колодца, мм", "Отм. земли, м", "Отм. лотка, м", "Диаметр трубы, мм:Подходящей", "Диаметр трубы, мм:Присоед.", "Диаметр трубы, мм:Выходящей", "Полная глубина колодца, мм ", "Глубина заложения трубы до лотка, мм", "Высота рабочей части, мм", "Высота горловины с перекрытием, мм", "Высота лотка в колодце, мм", "Монолитный бетон В35 F 2 300 W12, м3"}
            Dim a2 As String() = {"Подготовка, м3:Монолитный бетон В7,5", "Подготовка, м3:Щебень, фр. 20-40 мм М600", "Гидроизоляция, м2:стен", "Гидроизоляция, м2:днища"}

            Dim stIndexRecs As Integer = a1.Length
            Dim lenstIndexRecs As Integer = stIndexRecs
            For Each dt_g As DT_GRP_COL_TAB In tabs.GrpColum
                lenstIndexRecs += dt_g.hs.Count
            Next
            ' Six extra rows are the four heading rows, the number row and the totals row; e.g. 10
            ' records and groups with 3 and 2 headings give 16 rows and 14 + 5 + 4 = 23 columns.
            T.SetSize(tab.Recs.Count + 6, lenstIndexRecs + a2.Length)


            ' Widths for the fixed columns only: 15 for the first, 20 for columns 3 and 4, 25 for
            ' column 6, 10 for the rest; columns from 14 on are set to 10 later.
            Dim WithCol As Integer = 10
            Dim DrTabs As Integer = 0
            While DrTabs < a1.Length
                WithCol = 10
                If DrTabs = 0 Then
                    WithCol = 15
                End If
                If DrTabs = 3 Then
                    WithCol = 20
                End If
                If DrTabs = 4 Then
                    WithCol = 20
                End If
                If DrTabs = 6 Then
                    WithCol = 25
                End If
                SetWithCol(T, DrTabs, WithCol)
                DrTabs = DrTabs + 1
            End While

            Dim RgrTabl() As Integer = {0, 1, 2, 3, 4}
            Dim color As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, 7)

            Dim SW As Integer = stIndexRecs 'Начальное смещение
            Dim NmrDk As Integer 'Номер строки такблицы

            SetHeightRow(T, RgrTabl(1), 25)

            ' Each group's name spans its columns in row 1, and its sub-headings stand vertically
            ' in row 3; SW moves past the group so the next one starts right after it.
            For Each dt_g As DT_GRP_COL_TAB In tabs.GrpColum

                NmrDk = 0
                While NmrDk < dt_g.hs.Count

                    SetMergeCell(T, RgrTabl(1), SW, RgrTabl(1), SW + dt_g.hs.Count - 1)

                    If NmrDk = 0 Then
                        SetValsCell(T, RgrTabl(1), SW + NmrDk, dt_g.Name, color, 0, 2.5)
                    End If
                    SetValsCell(T, RgrTabl(3), SW + NmrDk, dt_g.hs(NmrDk), color, 1.5707963267948966, 2.5)
                    NmrDk = NmrDk + 1
                End While

                SW = SW + dt_g.hs.Count

            Next


            Dim clnmC As Integer = GetColunuCount(T)
            Dim cnRowC As Integer = GetRowCount(T)

            ' Running totals indexed by the source field, not the table column, so one slot is
            ' spare because of the field shift for the last four columns.
            Dim RsM(clnmC + 1) As Double 'Заглоблшка суммирови
            Dim NmrRow As Integer = 5 'Номер строки 'расход материалов'
            Dim NmrRowEnd As Integer = 7
            Dim I_Row As Integer = 0 'Индекс табличного массива
            Dim a3 As String()

            ' I_Row walks the fixed columns: columns 5 to 7 share the pipe-diameter heading split
            ' at ':', column 13 is merged over rows 1 to 3, every other column over rows 0 to 3.
            While I_Row < a1.Length
                If I_Row >= NmrRow And I_Row <= NmrRowEnd Then
                    a3 = a1(I_Row).Split(":")
                    If I_Row = NmrRow Then
                        SetMergeCell(T, RgrTabl(0), NmrRow, RgrTabl(2), NmrRowEnd)
                        SetValsCell(T, RgrTabl(0), I_Row, a3(0), color, 0, 2.5)
                    End If
                    SetValsCell(T, RgrTabl(3), I_Row, a3(1), color, 1.5707963267948966, 2.5)
                ElseIf I_Row = 13 Then
                    SetMergeCell(T, 1, I_Row, 3, I_Row)

                    SetValsCell(T, RgrTabl(1), I_Row, a1(I_Row), color, 1.5707963267948966, 2.5)
                Else
                    SetMergeCell(T, 0, I_Row, 3, I_Row)
                    SetValsCell(T, RgrTabl(0), I_Row, a1(I_Row), color, 1.5707963267948966, 2.5)

                End If

                ' On the last fixed column the materials heading is merged across row 0 from there
                ' to the table's last column.
                If I_Row = a1.Length - 1 Then
                    SetMergeCell(T, RgrTabl(0), I_Row, RgrTabl(0), T.Columns.Count - 1)
                    SetValsCell(T, RgrTabl(0), I_Row, "Расход материалов", color, 0, 2.5)
                End If

                I_Row = I_Row + 1

            End While

            Dim LastCol As Integer = T.Columns.Count - 1
            Dim m As Integer = 0
            ' First of the four material columns; the first two share the preparation heading and
            ' the last two the waterproofing heading in rows 1 and 2.
            Dim SDLn As Integer = LastCol - a2.Length + 1

            For D42 As Integer = SDLn To LastCol
                If m = 0 Then
                    SetMergeCell(T, RgrTabl(1), D42, RgrTabl(2), D42 + 1)
                    SetMergeCell(T, RgrTabl(1), D42 + 2, RgrTabl(2), LastCol)
                    Dim ang As Double = 0.0
                    If OnlyMag Then
                        ang = 1.5707963267948966
                    End If
                    SetValsCell(T, RgrTabl(1), D42, a2(m).Split(":")(0), color, ang, 2.5)
                    SetValsCell(T, RgrTabl(1), D42 + 2, a2(m + 2).Split(":")(0), color, 0, 2.5)
                End If
                SetValsCell(T, RgrTabl(3), D42, a2(m).Split(":")(1), color, 1.5707963267948966, 2.5)
                m = m + 1
            Next

            ' The group columns share one standard heading in row 2.
            SetMergeCell(T, RgrTabl(2), a1.Length, RgrTabl(2), LastCol - a2.Length)
            SetValsCell(T, RgrTabl(2), a1.Length, "Конструкции бетонные и железобетонные ГОСТ 8020-2016", color, 0, 2.5)

            SetHeightRow(T, 3, 25)

            Try

                ' Data rows start at row 5; each record is split on tabs, and a record with too
                ' few fields throws, which drops the whole table in the handler below.
                For m = 0 To tab.Recs.Count - 1
                    Dim r As String() = tab.Recs(m).Split(Chr(9))

                    Dim y As Integer = RgrTabl(4) + 1 + m 'Индекс строки

                    For j As Integer = 0 To T.Columns.Count - 1
                        Dim addVal As Integer = 0
                        ' The last four table columns read one field further on, so one record
                        ' field just before the material fields is skipped; with 23 columns,
                        ' columns 19 to 22 read fields 20 to 23.
                        If j >= T.Columns.Count - 4 Then addVal = 1

                        SetValsCell(T, y, j, r(j + addVal), color, 0, 2.5)
                        ' Only group and material columns (index 14 and up) are summed, and only
                        ' when the field is numeric.
                        If j > a1.Length - 1 Then
                            If obmevel.psm_knl.psm_sys.IsNumeric(r(j + addVal)) Then
                                RsM(j + addVal) += Double.Parse(r(j + addVal))
                            End If
                        End If
                    Next
                Next


                For j As Integer = 0 To T.Columns.Count - 1
                    Dim addVal As Integer = 0
                    If j >= T.Columns.Count - 4 Then addVal = 1

                    If RsM(j + addVal) > 0 Then
                        ' Totals above zero go into the last row rounded to 2 decimals; zero or
                        ' negative sums leave the cell blank.
                        SetValsCell(T, cnRowC - 1, j, Math.Round(RsM(j + addVal), 2), color, 0, 2.5)

                    End If
                Next

                Dim Dm22 As Integer = stIndexRecs
                While Dm22 <= T.Columns.Count - 1
                    SetWithCol(T, Dm22, 10)
                    Dm22 += 1
                End While


                ' Column 12 is deleted before column 6 so that index 6 still points at the
                ' original column.
                If OnlyDK Then
                    T.DeleteColumns(12, 1)
                    T.DeleteColumns(6, 1)
                End If

                ' Removes the third column from the end, the second material column.
                If OnlyMag Then
                    T.DeleteColumns(T.Columns.Count - 3, 1)
                End If

                ' Numbers are written after the deletions, so they run 1 to N without gaps.
                For D42 As Integer = 0 To T.Columns.Count - 1
                    SetValsCell(T, RgrTabl(4), D42, (D42 + 1).ToString, color, 0, 2.5)
                Next

                Ent_Tabs_Col.Add(T)

            Catch EXP As Exception
                MessageBox.Show("Ошибка 133 : " & EXP.Message)
                T.Dispose()
            End Try

        Next
        If Ent_Tabs_Col.Count > 0 Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Sorts records through NormalizeRec so that ordering is done on the normalized form, then
    ''' restores each record with UnNormalizeRec.
    ''' </summary>
    Public Shared Sub NORM_SORT(ByRef records As List(Of String))

        For gt2 As Integer = 0 To records.Count - 1
            records(gt2) = obmevel.psm_knl.psm_function_system.NormalizeRec(records(gt2), ".")
        Next
        records.Sort()

        For gt2 As Integer = 0 To records.Count - 1
            records(gt2) = obmevel.psm_knl.psm_function_system.UnNormalizeRec(records(gt2), ".")
        Next

    End Sub

    ''' <summary>
    ''' Formats an angle in degrees either as whole degrees or, for any other setting, as degrees
    ''' and minutes.
    ''' </summary>
    Public Shared Function StrAng(ByVal ang As Double) As String
        StrAng = ""
        If psm_Vars.psmSettings.Oforml__FormatAngel = "Целое число в градусах" Then
            StrAng = Math.Round(ang).ToString & "°"
        Else
            ' Degrees are truncated toward zero and minutes rounded; 12.999 gives 12 and 60
            ' minutes, which carries to 13°0'.
            Dim DegAng = CInt(Fix(ang))
            Dim Minute = CInt((ang - DegAng) * 60)
            If Math.Abs(Minute) = 60 Then
                DegAng += Math.Sign(Minute)
                Minute = 0
            End If
            StrAng = String.Format("{00:D}°{1:D}'", DegAng, Minute)
        End If
    End Function

    ''' <summary>
    ''' Builds a tab-separated point list for a route: a header line, one line per pipe with its
    ''' name, coordinates, angle and length, and one extra line for the end point of each pipe that
    ''' has no following pipe.
    ''' </summary>
    Public Shared Function getdataTrassa(ByVal trs As Trassa) As String
        Dim s As String = "Пикет" & vbTab & "X, м" & vbTab & "Y, м" & vbTab & "Угол" & vbTab & "Длина, м" & vbCrLf
        Dim CountTrub As UInteger = 0
        Dim sAng As String
        For Each Trub As Communic In trs.Trubs


            sAng = StrAng(0)

            Dim Name_THIS As String = Trub.AXE.Name.Trim.Replace(vbCrLf, "").Replace(vbCr, "")
            Dim len As Double = 0


            ' The first pipe keeps a zero angle and zero length; later pipes measure the angle
            ' between the previous and current plan segments, turned into 180 minus it when the
            ' setting asks for the outer angle.
            If CountTrub > 0 Then
                Dim Trub_prv As Communic = Trub.GetPrevTrb(1)
                Dim pt1 As piket = Trub_prv.AXE.PlanSegment
                Dim pt2 As piket = Trub.AXE.PlanSegment
                If pt1 IsNot Nothing And pt2 IsNot Nothing Then
                    Dim Ang As Double = Math.Abs(ObjAcCmd.COMM_GET_ANGEL(pt1, pt2) * 180 / Math.PI)
                    If psm_Vars.psmSettings.ModeAngPlan = "Внешний" Then
                        sAng = StrAng(180 - Ang)
                    Else
                        sAng = StrAng(Ang)
                    End If

                    ' The length shown on a row comes from LEN_T1_T2 for the previous pipe, so
                    ' each row carries the span that leads to it.
                    len = trs.LEN_T1_T2(Trub_prv, Trub_prv)
                End If
            End If

            CountTrub += 1

            ' The X column is filled from the y coordinate and Y from x; "#.00" prints 0.5 as
            ' ".50" while the length uses "0.00".
            s += Name_THIS + vbTab + Format(Math.Round(Trub.AXE.PlanSegment.y, 2), "#.00") + vbTab + Format(Math.Round(Trub.AXE.PlanSegment.x, 2), "#.00") + vbTab + sAng + vbTab + Format(Math.Round(len, 2), "0.00") + vbCrLf


            ' The end-point line has no trailing line break, so the text ends without an empty
            ' last line.
            If Trub.GetNextTrb(1) Is Nothing Then
                Name_THIS = Trub.AXE.base.Name.Trim.Replace(vbCrLf, "").Replace(vbCr, "")
                len = trs.LEN_T1_T2(Trub, Trub)
                s += Name_THIS + vbTab + Format(Math.Round(Trub.AXE.PlanSegment.base.y, 2), "#.00") + vbTab + Format(Math.Round(Trub.AXE.PlanSegment.base.x, 2), "#.00") + vbTab + StrAng(0) + vbTab + Format(Math.Round(len, 2), "0.00")
            End If

        Next

        Return s
    End Function
    ''' <summary>
    ''' Lays out tab-separated records as a plain table, the first record setting the column count,
    ''' and inserts a copy at pStart; an empty list throws on recs(0).
    ''' </summary>
    Public Shared Sub CreateSmlpTable(ByVal recs As List(Of String), ByVal pStart As piket)
        Dim t As New Teigha.DatabaseServices.Table

        t.SetDatabaseDefaults()
        t.IsHeaderSuppressed = True
        t.IsTitleSuppressed = True
        t.ColorIndex = 7
        Dim color As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, 7)


        ' The header record fixes the column count; extra fields in later records fail per cell
        ' and are skipped.
        Dim cnTab As Integer = recs(0).Split(vbTab).Length
        t.SetSize(recs.Count, cnTab)
        Dim tt7 As String() = recs(0).Split(vbTab)


        Dim WidthCol As New List(Of Double)
        Dim errMsg As String

        For B As Integer = 0 To tt7.Length - 1
            WidthCol.Add(7.4)
        Next


        For y As Integer = 1 To recs.Count - 1
            Dim rc = recs(y).Split(vbTab)
            For S1 As Integer = 0 To WidthCol.Count - 1
                Try
                    ' Widths grow with the longest data field, header excluded: a 10-character
                    ' field needs 10 * 1.4 + 6 = 20, above the 7.4 minimum.
                    WidthCol(S1) = Math.Max(WidthCol(S1), rc(S1).Length * 1.4 + 6)
                Catch ex As Exception

                End Try
            Next
        Next


        For y As Integer = 0 To recs.Count - 1
            Dim rc = recs(y).Split(vbTab)
            For S1 As Integer = 0 To rc.Length - 1
                Try
                    SetWithCol(t, S1, WidthCol(S1))
                    SetValsCell(t, y, S1, rc(S1).Trim, color, 0, 2.5)
                Catch ex As Exception

                End Try
            Next
        Next
        ' Only with an active file is a clone positioned and added to the drawing; the local table
        ' is disposed in every case.
        If psm_ac.PanelCommands.Commander.Get_ActiveFile() Then
            t.Position = New Point3d(pStart.x, pStart.y, 0)
            errMsg = ""
            acad_function_net.acadnet_add_entity(CType(t.Clone(), Entity), errMsg, "")
        End If
        t.Dispose()

    End Sub


    ''' <summary>
    ''' Projects each record onto the fields listed in nums, in that order, e.g. "a\tb\tc" with {2,
    ''' 0} gives "c\ta". A record missing any listed field is dropped rather than shortened.
    ''' </summary>
    Public Shared Function Make_list(ByVal list As List(Of String), ByVal nums() As Integer) As List(Of String)
        Dim list2 As New List(Of String)

        For Each s As String In list
            Try
                Dim t = s.Split(vbTab)
                Dim ss As String = ""
                For Each v As Integer In nums
                    ss += t(v) + vbTab
                Next
                list2.Add(ss.Trim)
            Catch ex As Exception

            End Try
        Next

        Make_list = list2
    End Function


    ''' <summary>
    ''' Replaces one tab-separated field and rejoins the record; an index out of range throws. Trim
    ''' also drops trailing empty fields, so "a\tb\t" with field 0 set to "x" gives "x\tb".
    ''' </summary>
    Public Shared Function ReplaceVal(ByVal rec As String, ByVal index As Integer, ByVal s As String)
        Dim t = rec.Split(vbTab)

        Dim gg As String = ""
        t(index) = s

        For gx As Integer = 0 To t.Length - 1
            gg += t(gx) + vbTab
        Next
        Return gg.Trim

    End Function


End Class

End Namespace
