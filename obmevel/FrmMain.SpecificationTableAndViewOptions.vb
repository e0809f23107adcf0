' Turns pipeline routes into rows of a tab-separated specification and shows them in the
' tab_Specification grid, and keeps the drawing and plan view checkboxes in step with the stored
' settings strings. Specification rows are plain strings of tab-separated fields. SpecAddToList
' and the route loaders build them, COMM_RELOAD_SPECIFICATION_TABLE_FILL reorders and colours
' them, and SpecFindTroyniki adds tee items where other routes of the same type meet this route's
' bend pipes. View options go one way through the CheckedChanged handlers, which pack checkbox
' states into a string of digits and save it. They come back through LoadOptionView and
' LoadOptionViewPLan, which raise the Opt_Update flags so the handlers do not save while the boxes
' are being set.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_function
Imports obmevel.psm_knl.psm_ENG_intf_global
Imports obmevel.psm_knl.psm_Shape
Imports obmevel.psm_knl.psm_Specification

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Sub COMM_MONTAZH_SHEMA_OTVODY_AND_STYKI()
        ObjAcCmd.COMM_MONTAZH_SHEMA_OTVODY_AND_STYKI()
    End Sub

    ''' <summary>
    ''' Appends one 11-field row per item: number, name, type, code, maker, unit, count, original
    ''' count, mass, note and trsType. Num is ByRef, so numbering carries on across calls. If
    ''' CountPik is not 0 it is written into dt.Count before formatting, so the count column shows
    ''' CountPik and the eighth field keeps the earlier Count saved in _Spec. Example with FormatEd
    ''' "0.00": Count 12.5, CountPik 0 and CntTrb with CountUnit 3 gives "12,50/3".
    ''' </summary>
    Sub SpecAddToList(ByVal Spec As List(Of SpecifData), ByRef s As List(Of String), ByRef Num As Integer,
                      ByVal FormatEd As String, trsType As String, Optional ByVal CntTrb As Boolean = False)

        Dim _Count As String, _Spec As Double
        Dim specRow As String

        If Spec.Count > 0 Then
            For Each dt As SpecifData In Spec
                _Spec = dt.Count
                If dt.CountPik <> 0 Then
                    dt.Count = dt.CountPik
                End If
                ' The point is replaced with a comma so the decimal separator is the same whatever
                ' Format produced.
                _Count = Format(dt.Count, FormatEd).Replace(".", ",")
                If CntTrb Then _Count = _Count & "/" & dt.CountUnit.ToString
                specRow = CType(Num.ToString & vbTab & dt.Name & vbTab & dt.Izd_Type & vbTab & dt.Izd_Code & vbTab &
                       dt.Izd_Zavod & vbTab & dt.Ed_Izm & vbTab & _Count & vbTab &
                       Format(_Spec, FormatEd).Replace(".", ",") & vbTab &
                       IIf(dt.Massa = 0, "", dt.Massa.ToString) & Chr(9) & dt.Primech & Chr(9) & trsType, String)
                s.Add(specRow)
                Num += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each other route in PrTrasses with the same TypeComm adds a pair holding its start and end
    ''' points with the diameter and material of its first and last pipe. Every such route needs at
    ''' least one pipe, and its plan end list needs at least two points.
    ''' </summary>
    Sub SpecFindTroyniki(ByVal trs As Trassa, ByRef Spec_Troyniks As List(Of SpecifData))
        Dim Troyniks As List(Of ParaUch) = New List(Of ParaUch), TroyniksTpm As ParaUch
        Dim t As Trassa, PrTR_pnts As List(Of piket), TroyniksTpmSeg As piket
        Dim AxeSegNum As Integer, AxeTrbDia As Integer, AxeTrMater As String, AxeSeg As piket, AxeTrb As Communic
        For Each t In psm_Vars.PrTrasses
            If t.AXE.ID <> trs.AXE.ID And t.TypeComm = trs.TypeComm Then
                PrTR_pnts = t.GetFirstAndLastSigmentsFromPlan()
                TroyniksTpm.Uch1.Dia = t.Trubs(0).GetProjectDia
                TroyniksTpm.Uch1.Mater = t.Trubs(0).Mater
                TroyniksTpm.Uch1.pnt = New piket(PrTR_pnts(0).x, PrTR_pnts(0).y)
                TroyniksTpm.Uch2.Dia = t.Trubs(t.Trubs.Count - 1).GetProjectDia
                TroyniksTpm.Uch2.Mater = t.Trubs(t.Trubs.Count - 1).Mater
                TroyniksTpm.Uch2.pnt = New piket(PrTR_pnts(1).x, PrTR_pnts(1).y)
                Troyniks.Add(TroyniksTpm)
            End If
        Next
        ' AxeSegNum counts every step of the walk, including steps whose segment is Nothing, so it
        ' stays the index into trs.Trubs. trs.Trubs must therefore have an entry for each step.
        trs.AXE.Reset()
        AxeSegNum = 0
        Do While trs.AXE.MoveNext()
            AxeSeg = trs.AXE.GetCurrentSegment
            If Not AxeSeg Is Nothing Then
                AxeTrb = trs.Trubs(AxeSegNum)
                AxeTrbDia = AxeTrb.GetProjectDia
                AxeTrMater = AxeTrb.Mater
                ' Only pipes flagged OTVOD are checked for tees. The tee name is built from the
                ' running pipe's diameter and the branch end's diameter.
                If AxeTrb.OTVOD = True Then
                    For Each TroyniksTpm In Troyniks
                        Dim arr_P_Dia() = New piket() {TroyniksTpm.Uch1.pnt, TroyniksTpm.Uch2.pnt}
                        Dim arr_p_Mater() = New DataUch() {TroyniksTpm.Uch1, TroyniksTpm.Uch2}
                        For I = 0 To arr_P_Dia.Length - 1
                            If AxeSeg.PntEqual2D(arr_P_Dia(I), 2, 0) Then
                                Dim currMater As String = arr_p_Mater(I).Mater
                                ' A tee is only added when both materials match after trimming.
                                ' Otherwise the user sees a message and no item is added.
                                If AxeTrMater.Trim = currMater.Trim Then
                                    Dim db As SpecifData
                                    db = New SpecifData("Тройник " & ShowDia2(AxeTrbDia, arr_p_Mater(I).Dia), AxeTrbDia, "шт.", AxeTrMater, arr_p_Mater(I).Dia, 1, 0)
                                    SpecAddOrCreateElement(AxeTrb, Spec_Troyniks, db, 7, False, False, arr_p_Mater(I).Dia, 0, False, False, False, 1, False, 0, False)
                                Else
                                    psm_Msg_Box("Тройник не добавлен в спецификацию " & vbNewLine &
                                                "Материалы труб тройника не могут быть разными " & vbNewLine &
                                                "или материалы участкам труб не заданы." & vbNewLine &
                                                AxeTrMater.Trim & "<>" & currMater.Trim, MsgBoxStyle.OkOnly, "ПС Профиль")
                                End If
                                ' Only the first endpoint of a route that matches this segment is
                                ' used, so a route whose two ends both lie on the segment still
                                ' gives one tee.
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If
            AxeSegNum += 1
        Loop
    End Sub
    ''' <summary>
    ''' Routes of type "Метрополитен" are skipped, and so are routes whose peresLock is not "Нет".
    ''' Each route that is kept gets a header row before its pipe rows.
    ''' </summary>
    Sub COMM_RELOAD_SPECIFICATION_TABLE_ALL_OBJECTS(ByRef trss As Trasses, ByVal isType As Boolean)
        If trss Is Nothing Then Exit Sub
        ' s_BLANK ends up as nine tabs. Tab + SolutionName + s_BLANK gives 11 fields with an empty
        ' first field, the same field count as SpecAddToList rows.
        Dim s_BLANK As String = vbTab, i As Integer
        For i = 0 To 7
            s_BLANK = s_BLANK & vbTab
        Next
        Dim str As List(Of String) = New List(Of String)
        For Each trs As Trassa In trss
            If trs.TypeComm <> "Метрополитен" Then
                If trs.peresLock = "Нет" Then
                    Dim trs_Trubs = psm_specification_getTrubs(trs)
                    str.Add(vbTab & trs.SolutionName & s_BLANK)
                    For Each s As String In trs_Trubs
                        Dim Elems As String()
                        ' Gas and directional-drilling gas routes keep all rows. Other types drop
                        ' rows whose name field contains "СПЕЙСЕР" or "ДЛЯ КОНТР. ТР.", ignoring
                        ' case.
                        Dim modFindSpacer As Boolean = trs.TypeComm = "Газопровод" Or trs.TypeComm = "Проект ГНБ (газопровод)"
                        Dim bolAdd As Boolean = True
                        Elems = s.Split(CType(vbTab, Char()))
                        If Not modFindSpacer Then
                            If Elems(1).ToUpper.IndexOf("СПЕЙСЕР") <> -1 Or
                               Elems(1).ToUpper.IndexOf("ДЛЯ КОНТР. ТР.") <> -1 Then bolAdd = False
                        End If
                        If bolAdd Then str.Add(s)
                    Next
                End If
            End If
        Next
        COMM_RELOAD_SPECIFICATION_TABLE_FILL(str, isType)
    End Sub
    ''' <summary>
    ''' The grid is cleared before the null check, so passing Nothing leaves it empty.
    ''' </summary>
    Sub COMM_RELOAD_SPECIFICATION_TABLE_FILL(ByVal str As List(Of String), ByVal BytypeNet As Boolean)
        Me.tab_Specification.Rows.Clear()

        If str Is Nothing Then Exit Sub

        ' Grouping moves field 10 (the network type) to the front and sorts the whole strings, so
        ' rows group by type and, within a type, by the number text. "10" sorts before "2". Every
        ' row needs at least 11 fields, because this reordering loop has no handler.
        If BytypeNet Then
            Dim str_sorted As List(Of String) = New List(Of String), AsItms() As String, nm As String, Elems() As String, ex As Exception
            For Each s As String In str
                AsItms = s.Split(CType(vbTab, Char()))
                str_sorted.Add(AsItms(10) & vbTab & AsItms(0) & vbTab & AsItms(1) & vbTab & AsItms(2) & vbTab & AsItms(3) & vbTab &
                                AsItms(4) & vbTab & AsItms(5) & vbTab & AsItms(6) & vbTab & AsItms(7) & vbTab & AsItms(8) & vbTab & AsItms(9))
            Next
            str_sorted.Sort()
            For Each s As String In str_sorted
                Elems = s.Split(CType(vbTab, Char()))
                With Me.tab_Specification
                    Try
                        ' Header rows have an empty number field, so they are not added in grouped
                        ' mode. Field 10 of a header is empty as well, so it matches no colour
                        ' case below.
                        If Elems(1).Trim <> "" Then
                            ' The first nine original fields are shown and the type goes in the
                            ' tenth column, so the note field (original index 9) is not shown in
                            ' this mode.
                            .Rows.Add(Elems(1), Elems(2), Elems(3), Elems(4), Elems(5), Elems(6), Elems(7), Elems(8), Elems(9), Elems(0))
                        End If
                        Select Case Elems(0)
                            ' RowCount - 2 points at the row just added when the grid keeps its
                            ' empty new-row line last. Each type gets its own back colour, and
                            ' unlisted types keep the default colour.
                            Case "Водопровод" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.DeepSkyBlue
                            Case "Азотопровод" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.LightGreen
                            Case "Сеть СО2" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.White
                            Case "Сеть электроснабжения от 110 кВ" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.Red
                            Case "Газопровод" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.RosyBrown
                            Case "Проект ГНБ (кабель)" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.White
                            Case "Проект ГНБ (газопровод)" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.White
                            Case "Кабельная канализация" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.LightCoral
                            Case "Коллектор" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.LightPink
                            Case "Напорная канализация" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.SandyBrown
                            Case "Бытовая канализация" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.Chocolate
                            Case "Нефтепровод" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.Blue
                            Case "Дождевая канализация" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.Orange
                            Case "Дренаж" : .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.OrangeRed
                        End Select
                    Catch ex
                    End Try
                End With
            Next
        Else
            ' Ungrouped mode shows fields 0–9 in their original order, so the note is shown and
            ' the type is not. A row whose first field is blank (a route header) is coloured
            ' LightBlue. A row with too few fields is skipped by the empty handler.
            Dim AsItms() As String, ex As Exception
            For Each s As String In str
                AsItms = s.Split(CType(vbTab, Char()))
                With Me.tab_Specification
                    Try
                        .Rows.Add(AsItms(0), AsItms(1), AsItms(2), AsItms(3), AsItms(4), AsItms(5), AsItms(6), AsItms(7), AsItms(8), AsItms(9))
                        If AsItms(0).Trim = "" Then .Rows(.RowCount - 2).DefaultCellStyle.BackColor = Color.LightBlue
                    Catch ex
                    End Try
                End With
            Next
        End If

    End Sub
    ''' <summary>
    ''' Shows a single route's rows with no header row, no spacer filter and no grouping.
    ''' </summary>
    Sub COMM_RELOAD_SPECIFICATION_TABLE_ALL_OBJECTS_ONE(ByVal trs As Trassa)
        If trs Is Nothing Then Exit Sub
        Dim psp As List(Of String) = psm_specification_getTrubs(trs)
        COMM_RELOAD_SPECIFICATION_TABLE_FILL(psp, False)
    End Sub
    Private Sub ToolStripButton13_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton13.Click
        ObjAcCmd.COMM_MONTAZH_SHEMA_OTVODY_AND_STYKI()
    End Sub

    ''' <summary>
    ''' The timer is stopped and the form hidden while the drawing command runs, then both are
    ''' restored.
    ''' </summary>
    Private Sub ToolStripButton14_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton14.Click
        TIMER_SET(False)
        Me.Hide()
        ObjAcCmd.COMM_PERPENDICULAR_AS_TRASSA
        Me.Show()
        TIMER_SET(True)
    End Sub

    Private Sub ToolStripButton15_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton15.Click
        TIMER_SET(False)
        Me.Hide()
        ' The command runs again and again until it returns False.
        Do While ObjAcCmd.COMM_ADD_POVERH(1, True) : Loop
        Me.Show()
        TIMER_SET(True)
    End Sub
    Private Sub Drw_Blk_CheckedChanged(sender As Object, e As EventArgs) Handles Drw_Blk.CheckedChanged, Drw_Red.CheckedChanged,
        Drw_Per.CheckedChanged, Drw_pro.CheckedChanged, Drw_Mark.CheckedChanged, Drw_Hol.CheckedChanged, Drw_naPov.CheckedChanged,
        Drw_FIO.CheckedChanged, Drw_Tabl_profil.CheckedChanged, Drw_TabData.CheckedChanged
        ' Visible and Opt_Update stop the settings from being saved while LoadOptionView is
        ' setting the boxes or before the form is shown.
        If Me.Visible And Not Opt_Update Then
            With psm_Global.psm_Vars.psmSettings
                ' CInt(True) is -1 in VB, so Math.Abs turns each box into "1" or "0". The order
                ' (Hol before Mark) must match the array in LoadOptionView. Example: only Drw_Blk
                ' and Drw_TabData checked gives "1000000001".
                .OptionView = Math.Abs(CInt(Drw_Blk.Checked)).ToString &
                              Math.Abs(CInt(Drw_Red.Checked)).ToString &
                              Math.Abs(CInt(Drw_Per.Checked)).ToString &
                              Math.Abs(CInt(Drw_pro.Checked)).ToString &
                              Math.Abs(CInt(Drw_Hol.Checked)).ToString &
                              Math.Abs(CInt(Drw_Mark.Checked)).ToString &
                              Math.Abs(CInt(Drw_naPov.Checked)).ToString &
                              Math.Abs(CInt(Drw_FIO.Checked)).ToString &
                              Math.Abs(CInt(Drw_Tabl_profil.Checked)).ToString &
                              Math.Abs(CInt(Drw_TabData.Checked)).ToString
            End With
            psm_Global.psm_Vars.psmSettings.Save()
        End If
    End Sub
    Private Sub ExPik_CheckedChanged(sender As Object, e As EventArgs) Handles ExPik.CheckedChanged, mnuVisComms.CheckedChanged,
        planShowPrAxe.CheckedChanged, mnuvisDor.CheckedChanged, mnuVisPov.CheckedChanged, mnuVisTrg.CheckedChanged, mnuVisRedTrg.CheckedChanged, AxeServer.CheckedChanged
        If Me.Visible And Not Opt_Update_Plan_ Then
            With psm_Global.psm_Vars.psmSettings
                ' One digit per menu item, in the same order as the array in LoadOptionViewPLan.
                .OptionViewPlan = Math.Abs(CInt(ExPik.Checked)).ToString &
                                  Math.Abs(CInt(mnuVisComms.Checked)).ToString &
                                  Math.Abs(CInt(planShowPrAxe.Checked)).ToString &
                                  Math.Abs(CInt(mnuvisDor.Checked)).ToString &
                                  Math.Abs(CInt(mnuVisPov.Checked)).ToString &
                                  Math.Abs(CInt(mnuVisTrg.Checked)).ToString &
                                  Math.Abs(CInt(mnuVisRedTrg.Checked)).ToString &
                                  Math.Abs(CInt(AxeServer.Checked)).ToString
            End With
            psm_Global.psm_Vars.psmSettings.Save()
        End If
    End Sub

    Sub LoadOptionViewPLan()
        Opt_Update_Plan_ = True
        Dim arr_Opt_View As ToolStripMenuItem() = New ToolStripMenuItem() {ExPik, mnuVisComms, planShowPrAxe,
                                                                  mnuvisDor, mnuVisPov, mnuVisTrg, mnuVisRedTrg, AxeServer}
        Dim Opt_View As String, Chk As String
        Dim i As Integer
        Try
            Opt_View = psm_Global.psm_Vars.psmSettings.OptionViewPlan
            For I = 0 To Opt_View.Length - 1
                Try
                    Chk = Opt_View.Substring(I, 1)
                    arr_Opt_View(I).Checked = Chk = "1"
                Catch ex As Exception
                    arr_Opt_View(I).Checked = True
                End Try
            Next
        Catch ex As Exception
            For i = 0 To arr_Opt_View.Length - 1
                arr_Opt_View(i).Checked = True
            Next
        End Try
        Opt_Update_Plan_ = False
    End Sub

    ''' <summary>
    ''' Works the same way as LoadOptionViewPLan for the ten drawing checkboxes, using OptionView
    ''' and the Opt_Update flag.
    ''' </summary>
    Sub LoadOptionView()
        Opt_Update = True
        Dim arr_Opt_View As CheckBox() = New CheckBox() {Drw_Blk, Drw_Red, Drw_Per, Drw_pro, Drw_Hol, Drw_Mark, Drw_naPov,
                                                         Drw_FIO, Drw_Tabl_profil, Drw_TabData}
        Dim Opt_View As String, Chk As String
        Dim i As Integer
        Try
            Opt_View = psm_Global.psm_Vars.psmSettings.OptionView
            For I = 0 To Opt_View.Length - 1
                Try
                    Chk = Opt_View.Substring(I, 1)
                    arr_Opt_View(I).Checked = Chk = "1"
                Catch ex As Exception
                    arr_Opt_View(I).Checked = True
                End Try
            Next
        Catch ex As Exception
            For i = 0 To arr_Opt_View.Length - 1
                arr_Opt_View(i).Checked = True
            Next
        End Try
        Opt_Update = False
    End Sub

    ''' <summary>
    ''' Checked is toggled here by code. Search mode hides the category items and shows the finder
    ''' key and type filter, and leaving search mode reverses this. The type menu is then rebuilt.
    ''' </summary>
    Private Sub optFind_Click(sender As Object, e As EventArgs) Handles optFind.Click
        optFind.Checked = Not optFind.Checked
        Cat_DataBase.Visible = Not optFind.Checked
        Cat_loaders.Visible = Not optFind.Checked
        cat_ts1.Visible = Not optFind.Checked
        cat_ts2.Visible = Not optFind.Checked
        Cat_Plans.Visible = Not optFind.Checked
        Cat_Secs.Visible = Not optFind.Checked
        Cat_Settings.Visible = Not optFind.Checked
        Cat_Shapes.Visible = Not optFind.Checked
        Cat_Shapes.Visible = Not optFind.Checked
        Cat_OSN.Visible = Not optFind.Checked
        cat_FinderKey.Visible = optFind.Checked
        cat_filterType.Visible = optFind.Checked
        Call menutypeComms_Init()
    End Sub

    Private Sub type_pr_Comm_Click(sender As Object, e As EventArgs)
        Dim objls As ToolStripItem = CType(sender, ToolStripItem)
        ' The item's font switches between LHT's font and the form font by comparing Bold, so each
        ' click switches the item's selection mark.
        If objls.Font.Bold <> Me.LHT.Font.Bold Then
            objls.Font = Me.LHT.Font
        Else
            objls.Font = Me.Font
        End If
        ' Choosing the TC_ALL item makes it the only bold entry. Choosing any other type un-bolds
        ' entry 0, which is taken to be the TC_ALL item.
        If objls.Text = TC_ALL Then
            For i = 0 To cat_filterType.DropDownItems.Count - 1
                If cat_filterType.DropDownItems(i).Text.ToUpper.Trim <> objls.Text.ToUpper.Trim Then
                    cat_filterType.DropDownItems(i).Font = Me.Font
                Else
                    cat_filterType.DropDownItems(i).Font = Me.LHT.Font
                End If
            Next
        Else
            cat_filterType.DropDownItems(0).Font = Me.Font
        End If
        ' The category data is reloaded under "Проектные решения" so the list reflects the new
        ' type filter.
        CAT_CURR = "Проектные решения"
        Call UPDATE_CATEGORY_DATA(CAT_CURR)
    End Sub
End Class
