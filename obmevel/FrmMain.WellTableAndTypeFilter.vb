' Builds and refreshes parts of the main form's side panel. It fills a communication-type filter
' menu whose entries depend on OrgID, and shows only the entries that match the TypeComm of some
' route in PrTrasses. It also keeps the POS section list and its property grid in step with
' ActiveTrassa. Several toolbar handlers stop the timer, run an ObjAcCmd or ObjAcCmdPanel command
' and then restart it. The well table is rebuilt from the four type checkboxes: SEL_TYPE creates a
' fresh Col_Tabs, and COLODEC_TAB_CLAC collects header groups and records from the routes,
' rebuilds the dynamic grid columns, fills and colours the rows and appends a sum row; after that,
' ACAD_DRAW_TABL_COLODEC decides whether the draw button is enabled.
Imports obmevel.psm_knl
Imports psm_atm
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_errors
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Scan
Imports obmevel.psm_knl.psm_3dEngine

Imports System.ComponentModel
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The menu items are created only when the dropdown is empty, so the list depends on OrgID at
    ''' first use only, while visibility is recomputed on every call. Item 0 (TC_ALL) is never
    ''' hidden, because the hiding loop starts at 1.
    ''' </summary>
    Public Sub menutypeComms_Init()
        If (cat_filterType.DropDownItems.Count = 0) Then
            Dim ptt As System.EventHandler
            ptt = AddressOf type_pr_Comm_Click

            Dim cd As ToolStripItem
            cd = cat_filterType.DropDownItems.Add(TC_ALL, Nothing, ptt)
            ' Only the TC_ALL item takes the font of LHT; the type items keep the menu's default
            ' font.
            cd.Font = LHT.Font

            ' An OrgID that matches none of these branches gets the full list in the Else branch.
            If OrgID = 115 Then
                cat_filterType.DropDownItems.Add("Проект ГНБ (кабель)", Nothing, ptt)
            ElseIf OrgID = 122 Then
                cat_filterType.DropDownItems.Add("Проект ГНБ (кабель)", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Проект ГНБ (газопровод)", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Сеть электроснабжения от 110 кВ", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Дождевая канализация", Nothing, ptt)
            ElseIf OrgID = 120 Then
                cat_filterType.DropDownItems.Add("Газопровод", Nothing, ptt)
            ElseIf OrgID = 121 Then
                cat_filterType.DropDownItems.Add("Водопровод", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Дождевая канализация", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Бытовая канализация", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Телефонная канализация", Nothing, ptt)
            ElseIf OrgID = 125 Then
                cat_filterType.DropDownItems.Add("Теплосеть", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Дождевая канализация", Nothing, ptt)
            Else
                cat_filterType.DropDownItems.Add("Водопровод", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Дождевая канализация", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Дренаж", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Бытовая канализация", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Напорная канализация", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Телефонная канализация", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Теплосеть", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Сеть электроснабжения от 110 кВ", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Газопровод", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Проект ГНБ (кабель)", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Проект ГНБ (газопровод)", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Коллектор", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Лотковый водосбор", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Метрополитен", Nothing, ptt)
                cat_filterType.DropDownItems.Add("(не установлен)", Nothing, ptt)
                cat_filterType.DropDownItems.Add("Решение ПОС", Nothing, ptt)
            End If
        End If

        ' All type items are hidden first, so an item becomes visible only if some current route
        ' matches it below.
        For x1 As Integer = 1 To cat_filterType.DropDownItems.Count - 1
            cat_filterType.DropDownItems.Item(x1).Visible = False
        Next

        Dim trs As Trasses = PrTrasses

        ' Each route shows the first item whose text equals its TypeComm, ignoring case and
        ' surrounding spaces: a TypeComm of " водопровод " shows "Водопровод". Several routes of
        ' one type show the same single item. A type with no menu item shows nothing.
        For x1 = 0 To trs.Count - 1
            Dim tname As String = trs.Item(x1).TypeComm
            For x2 As Integer = 0 To cat_filterType.DropDownItems.Count - 1
                If cat_filterType.DropDownItems.Item(x2).Text.ToUpper.Trim = tname.ToUpper.Trim Then
                    cat_filterType.DropDownItems.Item(x2).Visible = True
                    Exit For
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Visibility is recomputed before the dropdown is opened, so the list reflects the routes as
    ''' they are at click time.
    ''' </summary>
    Private Sub cat_filterType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cat_filterType.Click
        menutypeComms_Init()
        cat_filterType.DropDown.Visible = True
    End Sub

    ''' <summary>
    ''' The list index is used directly as the index into ActiveTrassa.pos_uch, which relies on
    ''' POS_UPDATE_LIST_UCHASTOK adding one entry per section in the same order. Any exception
    ''' thrown here is caught and ignored, and assignments already made stay in place.
    ''' </summary>
    Private Sub POS_Zones_SelectedIndexChanged(sender As Object, e As EventArgs) Handles POS_Zones.SelectedIndexChanged
        Try
            CurrPOS_uch = ActiveTrassa.pos_uch(POS_Zones.SelectedIndex)
            If (CurrPOS_uch Is Nothing) Then Exit Sub
            ActiveTrassa.POS_DATA._pos_v = CurrPOS_uch._pos_v
            ActiveTrassa.POS_DATA._pos_vkreplenie = CurrPOS_uch._pos_vkreplenie
            POS_Props.SelectedObject = ActiveTrassa.POS_DATA
            POS_Props.ExpandAllGridItems()
            ' ActivePosIndex changes only after the section's values have been copied and the grid
            ' has been refreshed.
            ActivePosIndex = POS_Zones.SelectedIndex
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch and the property grid is emptied, so no section data from
    ''' an earlier route remains shown. Labels are 1-based and two-digit: the third section becomes
    ''' "Участок № 03". A route whose pos_uch is Nothing leaves the list empty.
    ''' </summary>
    Public Sub POS_UPDATE_LIST_UCHASTOK(ByVal trs As Trassa)
        Me.POS_Zones.Items.Clear()
        Me.POS_Props.SelectedObject = Nothing
        Dim x1 As Integer = 0
        If Not (trs.pos_uch Is Nothing) Then
            For Each rLine In trs.pos_uch
                x1 += 1
                Me.POS_Zones.Items.Add("Участок № " + (Format(x1, "00")))
            Next
        End If

    End Sub

    ''' <summary>
    ''' All four height buttons follow the same pattern: pause the timer, log a statistic, run
    ''' COMM_SET_OTMETKA_H, refresh the lists with Forms_SetLatsItems and restart the timer. They
    ''' differ only in the statistic code and the arguments they pass.
    ''' </summary>
    Private Sub ToolStripButton6_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        TIMER_SET(False)
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_SET_H1)
        ObjAcCmd.COMM_SET_OTMETKA_H(False)
        Forms_SetLatsItems()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' Logs STAT_PIK_SET_H2 and passes True as the second argument, with False as the first.
    ''' </summary>
    Private Sub tb_set_piketH2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tb_set_piketH2.Click
        TIMER_SET(False)
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_SET_H2)
        ObjAcCmd.COMM_SET_OTMETKA_H(False, True)
        Forms_SetLatsItems()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' Same as the H1 button above, but passes True as the first argument.
    ''' </summary>
    Private Sub ToolStripButton20_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton20.Click
        TIMER_SET(False)
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_SET_H1)
        ObjAcCmd.COMM_SET_OTMETKA_H(True)
        Forms_SetLatsItems()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' Passes True for both arguments and logs STAT_PIK_SET_H2.
    ''' </summary>
    Private Sub ToolStripButton21_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton21.Click
        TIMER_SET(False)
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_SET_H2)
        ObjAcCmd.COMM_SET_OTMETKA_H(True, True)
        Forms_SetLatsItems()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' Any changed property is written to SelectorT, cast to String; without an active route the
    ''' change is ignored.
    ''' </summary>
    Private Sub PropSelector_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles PropSelector.PropertyValueChanged
        If (Not ActiveTrassa Is Nothing) Then
            ActiveTrassa.SelectorT = CType(e.ChangedItem.Value, String)
        End If
    End Sub

    ''' <summary>
    ''' The form is hidden while the panel command runs and shown again afterwards, with the timer
    ''' paused throughout. If ObjAcCmdPanel is Nothing, the form is only hidden and reshown.
    ''' </summary>
    Private Sub Ptrg_MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPtrg_Add.Click
        TIMER_SET(False)
        Me.Visible = False
        If (Not ObjAcCmdPanel Is Nothing) Then
            ObjAcCmdPanel.COMM_ADD_SPECIAL_ONE_TRG()
        End If
        Me.Visible = True
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' The new check state is written to the settings and saved immediately, so it persists across
    ''' sessions.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ToolStripMenuItem1.Checked = Not ToolStripMenuItem1.Checked
        psmSettings.PERES_2 = ToolStripMenuItem1.Checked
        psmSettings.Save()
    End Sub

    Private Sub ToolStripSplitButton2_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton2.ButtonClick
        functions.StreachObjects(ActiveTrassa)

    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnFormats.Click
        ' arrs holds a (first, last) multiplier pair for each format, at index 2*jj and 2*jj+1: A0
        ' gets 3..9, A1 3..7, A2 3..5, A3 3..4 and A4 2..3. For A2, arrs(4)=3 and arrs(5)=5 give
        ' the items "3 х A2", "4 х A2" and "5 х A2".
        Dim arrs() As Integer = {3, 9, 3, 7, 3, 5, 3, 4, 2, 3}
        With BtnFormats
            ' Rebuilt on every click, so the formats are listed once. Built from A4 down to A0, so
            ' A4 is listed first.
            .DropDownItems.Clear()
            For jj As Integer = 4 To 0 Step -1
                Dim nmk As String = "A" + jj.ToString
                Dim ff1 As Integer = arrs(2 * jj)
                Dim ff2 As Integer = arrs(2 * jj + 1)
                Dim g1 As ToolStripMenuItem = New ToolStripMenuItem(nmk)
                For ii As Integer = ff1 To ff2
                    Dim arg As String = CStr(ii) + " х " + nmk
                    g1.DropDownItems.Add(arg)
                Next
                .DropDownItems.Add(g1)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Only flips the button's check state; code that draws or reads the rectangle would read it
    ''' from VisRect.Checked.
    ''' </summary>
    Private Sub ToolStripButton2_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles VisRect.Click
        CType(sender, ToolStripButton).Checked = Not CType(sender, ToolStripButton).Checked
    End Sub

    ''' <summary>
    ''' The form is hidden before the panel command runs and, unlike the triangle-add handler, is
    ''' not shown again here.
    ''' </summary>
    Private Sub SetRef_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetRefTrg.Click
        Me.Hide()
        ObjAcCmdPanel.COMM_TREANGS_REMONT()
    End Sub

    Private Sub mnu_piket_remont_link_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_piket_remont_link.Click
        Me.Hide()
        ObjAcCmdPanel.COMM_PIK_REMONT()
    End Sub

    ''' <summary>
    ''' Leaving the tab control clears the interval-selection flag and hides the edit controls, so
    ''' no selection mode carries over.
    ''' </summary>
    Private Sub tabs_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabs.Leave
        Flag_select_interval = 0
        Edits_ShowOrHide(False)

    End Sub

    Private Sub Colodec_Constructor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Colodec_Constructor.Click
        With CType(sender, ToolStripButton)
            .Checked = Not .Checked
        End With
    End Sub

    Private Sub cat_FinderKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cat_FinderKey.Click

    End Sub

    Private Sub pmnFunc_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles pmnFunc.Opening

    End Sub

    ''' <summary>
    ''' When the panel is shown, the user gets a warning and the active route's POS is recalculated.
    ''' Hiding the panel sets ActivePosIndex to -1, so no section counts as selected.
    ''' </summary>
    Private Sub pos_show_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pos_show_butt.Click
        _pos_show = Not _pos_show
        POS_PANEL.Visible = _pos_show
        CType(sender, ToolStripButton).Checked = _pos_show
        If _pos_show Then
            MessageBox.Show("Модуль расчета ПОС теститруется разработчиком. " + vbCr + "Может работать некорректно.", "ПС Профиль", MessageBoxButtons.OK)
            If Not (ActiveTrassa Is Nothing) Then ActiveTrassa.POS_CALC()
        Else
            ActivePosIndex = -1
        End If
    End Sub

    Private Sub LicMontor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LicMonitor.Click

    End Sub

    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Public Sub StatusLicMonitor()
        Dim ts As Integer = 2

        Dim strs1() As String = {"Лицензия активна", _
                                 "Срок использования лицензии истекает через " + CStr(ts) + "  деней.", _
                                 "Срок использоваения лицензии истек.", _
                                 "Нет соединения с интернетом.", _
                                 "Сервер не отвечает."}


        Dim ndx As Integer = 0
        ' The index is fixed at 0, so the first image of Lic_Image_Status is always shown.
        LicMonitor.Image = Lic_Image_Status.Images(ndx)
    End Sub

    Private Sub ToolStripButton2_Click_2(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click

    End Sub

    ''' <summary>
    ''' One handler serves all four type checkboxes: it highlights the checked box and then rebuilds
    ''' the whole table from scratch in a new Col_Tabs. The draw button stays disabled until
    ''' ACAD_DRAW_TABL_COLODEC reports a result for the new tables.
    ''' </summary>
    Private Sub SEL_TYPE(ByVal sender As Object, ByVal e As System.EventArgs) Handles NK.CheckedChanged, K2.CheckedChanged, K1.CheckedChanged, VD.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            Dim k1 As Color = Color.FromArgb(192, 192, 255)
            CType(sender, CheckBox).BackColor = k1
        Else
            CType(sender, CheckBox).BackColor = SystemColors.ButtonFace
        End If

        Tabls = New Col_Tabs
        COLODEC_TAB_CLAC(Tabls)
        TabColActiveDWG.Enabled = False
        If Tabls Is Nothing Then Exit Sub
        TabColActiveDWG.Enabled = CBool(ObjAcCmd.ACAD_DRAW_TABL_COLODEC(Tabls, False, False))
    End Sub

    ''' <summary>
    ''' The form is hidden while the drawing command runs, so the user can work in the drawing, and
    ''' is shown again afterwards.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabColActiveDWG.Click
        Me.Hide()
        ObjAcCmd.PSM_COMM_TAB()
        Me.Show()
    End Sub

    ''' <summary>
    ''' The first seven grid columns are fixed and kept; every column from index 7 on is removed and
    ''' then recreated, one for each header in each group of GrpColum, in order. Width is 8 pixels
    ''' per header character, capped at 12 characters: a 7-character header gets 56, and a
    ''' 20-character header gets 96.
    ''' </summary>
    Private Sub Add_columns(ByVal tbs As Col_Tabs)
        For jj As Integer = Tabl_Colodec.Columns.Count - 1 To 7 Step -1
            Tabl_Colodec.Columns.RemoveAt(jj)
        Next
        Dim cnt As Integer = 0
        For Each grp As DT_GRP_COL_TAB In tbs.GrpColum
            For Each hh As String In grp.hs
                Dim ss As New DataGridViewTextBoxColumn
                ss.Name = "Name_" + CStr(cnt)
                ss.HeaderText = hh
                Dim ff As Integer = hh.Length
                If ff > 12 Then ff = 12

                ss.Width = 8 * ff

                Tabl_Colodec.Columns.Add(ss)
                cnt += 1
            Next

        Next

    End Sub

    ''' <summary>
    ''' Only exact matches on these four type names get a colour. Any other type, such as "Дренаж",
    ''' reaches End Function and returns the default Color value.
    ''' </summary>
    Private Function SelectColor(ByVal typeComm As String) As Color
        If typeComm = "Водопровод" Then Return System.Drawing.Color.LightBlue
        If typeComm = "Бытовая канализация" Then Return System.Drawing.Color.Brown
        If typeComm = "Дождевая канализация" Then Return System.Drawing.Color.Orange
        If typeComm = "Напорная канализация" Then Return System.Drawing.Color.RosyBrown
    End Function

    ''' <summary>
    ''' Returns the first table whose tName equals the route's TypeComm exactly, with case counting,
    ''' or Nothing if none matches.
    ''' </summary>
    Public Function Select_Tab_ByName(ByVal Tabs As List(Of COL_TAB), ByVal trs As Trassa) As COL_TAB
        For Each rt In Tabs
            If rt.tName = trs.TypeComm Then Return rt
        Next
        Return Nothing
    End Function

    Private Sub COLODEC_TAB_CLAC(ByRef Tabs As Col_Tabs)
        ' The checkbox order VD, K1, K2, NK matches the first four names of ts3 by position; an
        ' unchecked box leaves "" in its place. With only K1 checked, ts1 is {"", "Бытовая
        ' канализация", "", "", ""}.
        Dim arr_chbx() As CheckBox = {VD, K1, K2, NK}
        Dim ts1() As String = {"", "", "", "", ""}
        Dim Color_types As New HashSet(Of Color)
        Dim ts3() As String = {"Водопровод", "Бытовая канализация", "Дождевая канализация", "Напорная канализация", "Дренаж"}
        For jk As Integer = 0 To arr_chbx.Length - 1
            If arr_chbx(jk).Checked Then ts1(jk) = ts3(jk)
        Next
        ' One COL_TAB is created per name returned by AddTabs. The value from CanAdd is then used
        ' as an index into cTabs, and -1 skips the route.
        Dim prhs As HashSet(Of String) = PrTrasses.AddTabs(ts1)
        For Each st1 As String In prhs
            Tabs.cTabs.Add(New COL_TAB(st1))
        Next

        ' First pass: each matching route adds its colour, and every visible well side registers
        ' its fields in GrpColum. This way all dynamic headers are known before any record is
        ' built in the second pass.
        For Each trs As Trassa In PrTrasses
            Dim p1 As Integer = trs.CanAdd(prhs)
            If p1 = -1 Then Continue For
            Color_types.Add(SelectColor(trs.TypeComm))
            Dim ff2 As Integer = 0
            ' ff1 is the last pipe's index, so the last pipe's right side is taken even when
            ' RColVis is False. With three pipes, ff1=2 and the third pipe's right side is always
            ' considered, if it has data.
            Dim ff1 As Integer = trs.Trubs.Count - 1
            For Each cm As Communic In trs.Trubs
                If cm.LColVis Then
                    If (cm.dtColLeft IsNot Nothing) Then cm.dtColLeft.Add_fields(Tabs.GrpColum)
                End If
                If cm.RColVis Or ff2 = ff1 Then
                    If (cm.dtColRight IsNot Nothing) Then cm.dtColRight.Add_fields(Tabs.GrpColum)
                End If
                ff2 += 1
            Next
        Next


        'формируем кол-во колонок динамических
        Dim nsColumnsDynamic As Integer = 0

        ' The dynamic cell count is the total number of headers across all groups: groups with 2
        ' and 3 headers give 5.
        For Each hs As DT_GRP_COL_TAB In Tabs.GrpColum
            nsColumnsDynamic += hs.hs.Count
        Next

        ' Second pass with the same route filter and the same left/right rule as the first pass,
        ' so each record belongs to a side whose fields were registered. A record is the trimmed
        ' fixed part, a tab, then the trimmed dynamic part.
        For Each trs As Trassa In PrTrasses
            Dim p1 As Integer = trs.CanAdd(prhs)
            If p1 = -1 Then Continue For
            Dim jj As Integer = 0
            Dim f1 As Integer = trs.Trubs.Count - 1
            For Each cm As Communic In trs.Trubs

                If cm.LColVis Then
                    If ((cm.dtColLeft IsNot Nothing)) Then
                        Dim s1 As String = cm.Create_Record_Data_Col(False).Trim
                        Dim s2 As String = cm.Create_Record_Data_Col_dynamic(False, Tabs.GrpColum, nsColumnsDynamic).Trim
                        Dim s3 As String = s1 + vbTab + s2

                        Tabs.cTabs(p1).Recs.Add(s3)
                    End If
                End If
                If cm.RColVis Or jj = f1 Then
                    If (cm.dtColRight IsNot Nothing) Then
                        Dim s1 As String = cm.Create_Record_Data_Col(True).Trim
                        Dim s2 As String = cm.Create_Record_Data_Col_dynamic(True, Tabs.GrpColum, nsColumnsDynamic).Trim
                        Dim s3 As String = s1 + vbTab + s2
                        Tabs.cTabs(p1).Recs.Add(s3)
                    End If
                End If
                jj += 1

            Next
        Next

        ' Columns are rebuilt only after both passes, once every group header is known.
        Add_columns(Tabs)

        Tabl_Colodec.Rows.Clear()


        'все заполняем
        For jj As Integer = 0 To Tabs.cTabs.Count - 1
            For Each hr As String In Tabs.cTabs(jj).Recs
                Dim tt As String = hr
                ' The record follows the drawing table: 14 fixed cells, the group cells, a spare
                ' cell and 4 material cells. The grid takes the cells under its own headers:
                ' number, pipe diameters (incoming/outgoing), depth to the tray, full depth, well
                ' diameter, working part and neck height, then the group cells.
                Dim r() As String = tt.Split(vbTab)
                ' Missing diameters are written as "-" and dropped here: "160" and "-" give "160",
                ' "200" and "200" give "200/200", and two dashes give "".
                Dim dias As String = String.Join("/", {r(5), r(7)}.Where(Function(d) d <> "-"))
                ' The record must have at least 12 cells for r(11). The group cells start at
                ' r(14), and only as many are taken as there are dynamic columns.
                Dim g1() As String = {r(0), dias, r(9), r(8), r(2), r(10), r(11)}.Concat(r.Skip(14).Take(nsColumnsDynamic)).ToArray
                Dim idx As Integer = Tabl_Colodec.Rows.Add(g1)

                For jj1 As Integer = 0 To Tabl_Colodec.Columns.Count - 1
                    Dim c1 As DataGridViewCell = Tabl_Colodec.Item(jj1, idx)
                    Dim s1 As String = c1.Value.ToString.Trim

                    ' Only cells holding a real value are tinted; "-" and empty cells keep the
                    ' grid's default background.
                    If Not (s1 = "-") And Not (s1 = "") Then
                        c1.Style.BackColor = Color_types.ElementAtOrDefault(jj)
                    End If
                Next
            Next
        Next

        'заполняем сумарку
        Dim i1 As Integer = 7

        ' For each dynamic column from index 7 on, the numeric cells of every row are summed, and
        ' text such as "-" is skipped. The outer loop repeats this once per COL_TAB: with two
        ' tables and three dynamic columns, alist holds six sums, and the Take below keeps the
        ' first three.
        Dim alist As List(Of Integer) = New List(Of Integer)

        For tt = 0 To Tabs.cTabs.Count - 1
            For jj As Integer = i1 To Tabl_Colodec.Columns.Count - 1
                Dim sum As Integer = 0
                For d1 As Integer = 0 To Tabl_Colodec.Rows.Count - 1
                    Dim c1 As DataGridViewCell = Tabl_Colodec.Item(jj, d1)
                    If c1.Value IsNot Nothing Then
                        Dim sx As String = c1.Value.ToString.Trim
                        If IsNumeric(sx) Then
                            Dim val As Integer = Integer.Parse(sx)
                            sum += val
                        End If
                    End If
                Next
                alist.Add(sum)
            Next

        Next


        ' The sum row starts with seven blank cells under the fixed columns, followed by one sum
        ' per column, each ending in a tab. With sums 4 and 2 this splits into ten parts,
        ' including a trailing empty one, and Take(9) trims it to the column count.
        Dim sxt As String = ""
        For dc2 As Integer = 0 To i1 - 1
            sxt += " " + vbTab
        Next

        For ff1 As Integer = 0 To alist.Count - 1
            sxt += alist(ff1).ToString + vbTab
        Next

        Dim sst() As String = sxt.Split(vbTab)

        ' The sum row is added last and is not coloured, because colouring happens only in the
        ' fill loop above.
        Tabl_Colodec.Rows.Add(sst.Take(Tabl_Colodec.Columns.Count).ToArray())

    End Sub

    Private Sub ToolStripButton27_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton27.Click

    End Sub

    Private Sub FrmMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

    End Sub

End Class
