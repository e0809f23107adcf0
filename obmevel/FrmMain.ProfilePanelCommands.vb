' Handles the profile toolbar of the main form: refreshing and recalculating the active route,
' toggling selection mode, undo/redo, placing pikets, numbering, setting burial depth, publishing
' and a filter drop-down. Most button handlers first call BASE_COMM_PANEL_PROFIL_INIT, which drops
' pipe-copy mode unless the copy button itself was pressed. The handlers share the global
' ActiveTrassa, ActiveTrassaIndex and mode flags such as FL_USER_SELECT. Edits are persisted with
' SaveLocal_Data_Segments followed by SaveLocal_MainData. Commands that need picking in the
' drawing stop the timers with TIMER_SET(False) and hide the form first.
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User.functions
Imports obmevel.psm_knl.psm_History

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    Private Sub tbprofil_refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbprofil_refresh.Click, RecalcSpecif.Click
        ' The check for a missing active route runs only for the button whose Tag is 33; the other
        ' source goes on without it.
        If CType(sender, ToolStripButton).Tag = 33 Then
            If (ActiveTrassa Is Nothing) Or (ActiveTrassaIndex = -1) Then Exit Sub
        End If

        ' The 3D data is reset and the comments updated before the profile is recalculated, and
        ' the specification is reloaded only after that recalculation.
        ActiveTrassa.fp3d_reset()
        ObjAcCmd.COMM_UPDATE_PR_COMMS()

        BASE_COMM_PANEL_PROFIL_INIT(sender)

        COMM_REFRESH_PROFIL()

        ' A failure while reloading the specification is swallowed, and routes whose TypeComm is
        ' "Метрополитен" skip the reload entirely.
        Try
            If ActiveTrassa.TypeComm <> "Метрополитен" Then
                COMM_RELOAD_SPECIFICATION_TABLE_ALL_OBJECTS_ONE(ActiveTrassa)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps TmrCalcProfil and L_Spec on as a busy indicator while it rebuilds the axis, redraws
    ''' the profile (Hi is passed through to Refresh_Active_profil__) and recomputes the tee data.
    ''' The indicator is turned back off only after these steps finish.
    ''' </summary>
    Public Sub COMM_REFRESH_PROFIL(Optional ByVal Hi As Boolean = True)
        TmrCalcProfil.Enabled = True
        L_Spec.Visible = True

        TikCalc = 0

        Dim ResCount As Integer

        If FromExeLoad = False Then
            ' Unless the data came from FromExeLoad, the axis is rebuilt from the drawing polyline
            ' with the same ID and replaces ActiveTrassa.AXE. ResCount is not read afterwards.
            ActiveTrassa.AXE = ObjAcfNet.acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(ActiveTrassa.AXE.ID, 0.01, ResCount, True, False, "")
        End If

        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_TRS_REFRESH)

        Refresh_Active_profil__(True, Hi)

        ActiveTrassa.PPU_troynik_OTV_CALC_AND_FIND()

        TmrCalcProfil.Enabled = False
        L_Spec.Visible = False
        LSelectObj.Text = ""
    End Sub

    ''' <summary>
    ''' Releasing any key clears the Ctrl flag. Releasing Shift ends multi-select and sets both
    ''' range indices back to -1. Releasing Escape clears the current selection.
    ''' </summary>
    Private Sub tabs_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tabs.KeyUp
        FL_PRESS_CTRL = False

        If ((e.KeyCode = Keys.Left) Or (e.KeyCode = Keys.Right)) Then
            FL_PRESS_LEFT = False
            FL_PRESS_RIGHT = False
        End If

        If (e.KeyCode = Keys.ShiftKey) Then
            FL_MILTI_SELECT = False
            ST_MILTI_INDEX = -1
            EN_MILTI_INDEX = -1

        ElseIf e.KeyCode = Keys.Escape Then
            psm_SelectionObj_Reset()
        End If

        ' This runs after every key release, so leaving user-select mode also clears the pipe
        ' selection.
        project_ResetModeSelect()
    End Sub


    ''' <summary>
    ''' Any exception here, for example when ActiveTrassa is Nothing, is ignored, so the reset
    ''' becomes a no-op.
    ''' </summary>
    Private Sub psm_SelectionObj_Reset()
        Try
            Call Picture_Peres_ResetSelect()
            ActiveTrassa.ResetSelected()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Does nothing without an active route or when psm_isRemote reports it as remote. The pipe
    ''' selection is cleared and the route shown in the property grid only when user-select mode is
    ''' off and the index is valid.
    ''' </summary>
    Private Sub project_ResetModeSelect()
        If ActiveTrassa Is Nothing Then Exit Sub
        If ObjAcCmd.psm_isRemote(ActiveTrassa, True) Then Exit Sub

        If FL_USER_SELECT = False And ActiveTrassaIndex <> -1 Then
            ActiveTrassa.Trubs.SelectedReset()
            PropObj.SelectedObject = ActiveTrassaE()
        End If
    End Sub


    ''' <summary>
    ''' Pressing the copy button itself keeps copy mode. Any other button resets it through
    ''' psm_CopyTrb_Reset(False). If the sender is not a ToolStripButton or the reset throws, the
    ''' Catch just unchecks tbTrbCopy.
    ''' </summary>
    Private Sub BASE_COMM_PANEL_PROFIL_INIT(ByVal btn As Object)

        Try
            If CType(btn, ToolStripButton).Name = tbTrbCopy.Name Then Exit Sub
            psm_CopyTrb_Reset(False)

        Catch ex As Exception
            tbTrbCopy.Checked = False
        End Try


    End Sub


    Private Sub ToolStripButton16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSelected.Click
        BASE_COMM_PANEL_PROFIL_INIT(sender)

        FL_MILTI_SELECT = False

        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_MODE_SELECT)

        ' Toggles user-select mode. Turning it on clears EditorObjs.
        With CType(sender, ToolStripButton)
            .Checked = Not (.Checked)
            FL_USER_SELECT = .Checked
            If .Checked = True Then EditorObjs = Nothing

        End With

        LSelectObj.Visible = FL_USER_SELECT

        If FL_USER_SELECT = False Then
            btnLock.Checked = False
        End If

        ' This is called after FL_USER_SELECT is updated, so the selection is cleared only when
        ' the mode has just been switched off.
        project_ResetModeSelect()

        ' The lock and point-move buttons are usable only while user-select mode is on.
        btnLock.Enabled = FL_USER_SELECT

        move_pnt_left.Enabled = FL_USER_SELECT
        move_pnt_right.Enabled = FL_USER_SELECT
        move_LR.Enabled = FL_USER_SELECT
    End Sub

    Private Sub Undo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btn_Undo.Click, btn_Redo.Click
        COMM_UNDO_REDO(sender)
    End Sub


    ''' <summary>
    ''' A Tag of "-1" means undo and any other Tag means redo. Undo counts as done only when
    ''' Undo_History returns True, while redo is always treated as done. Only a done step is saved
    ''' and redrawn, yet TmrRedraw is started either way unless there is no active route.
    ''' </summary>
    Private Sub COMM_UNDO_REDO(ByVal sender As Object)
        BASE_COMM_PANEL_PROFIL_INIT(sender)

        If (ActiveTrassa Is Nothing) Then Exit Sub
        Dim btn As ToolStripButton
        btn = CType(sender, ToolStripButton)

        Dim FL_OK As Boolean

        FL_OK = False

        If btn.Tag = "-1" Then
            If Undo_History() = True Then FL_OK = True
        Else
            Redo_History()
            FL_OK = True
        End If

        If FL_OK Then
            ActiveTrassa.SaveLocal_Data_Segments(False, False)
            ActiveTrassa.SaveLocal_MainData()
            Refresh_Active_profil__(False, False)
        End If
        TmrRedraw.Enabled = True

    End Sub

    ''' <summary>
    ''' Searches the whole tree (all levels) for nodes keyed by the AXE.ID of the route at
    ''' ActiveTrassaIndex and selects the first match. When no node matches, Find returns an empty
    ''' array, and the Catch leaves the selection unchanged.
    ''' </summary>
    Private Sub SelectNodeByTrassaActiveIndex()
        Try
            Dim Trssa As Trassa
            Trssa = PrTrasses.item(ActiveTrassaIndex)
            Dim nodes() As TreeNode
            nodes = dTree.Nodes.Find(Trssa.AXE.ID, True)
            If nodes IsNot Nothing Then
                dTree.SelectedNode = nodes(0)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same lookup as above, but keyed by ActiveTrassa directly rather than through the index.
    ''' </summary>
    Private Sub SelectNodeActiveTrassa()
        Try
            Dim nodes() As TreeNode
            nodes = dTree.Nodes.Find(ActiveTrassa.AXE.ID, True)
            If nodes IsNot Nothing Then
                dTree.SelectedNode = nodes(0)
            End If
        Catch ex As Exception
        End Try
    End Sub


    Public Sub ME_REFRESH()
        Me.Refresh()
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedConstructor.Click


        Exit Sub

    End Sub


    ''' <summary>
    ''' Repeats point picking until COMM_PIKET_SET_POINT2D_TO_PIKET returns False. Each picked point
    ''' gets a temporary marker and opens the reused FrmCreatePiket dialog for it. The form and
    ''' timers are restored only after the loop ends.
    ''' </summary>
    Private Sub ToolStripButton8_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click
        TIMER_SET(False)
        ObjAcCmd.COMM_TRASSA_DEACTIVATE()
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_NEW)
        Me.Hide()

        Dim FORM_PIKET As New FrmCreatePiket
        Dim S As piket
        Dim RETURN_CODE As Boolean
        Do
            ' Clears S so each pick starts from Nothing rather than the previous piket.
            S = Nothing
            RETURN_CODE = ObjAcCmd.COMM_PIKET_SET_POINT2D_TO_PIKET("Укажите точку размещения отметки", S)
            If (RETURN_CODE = False) Then Exit Do
            ObjAcCmd.COMM_CREATE_POINT_MARKER(S)
            FORM_PIKET.CurrentPik = S
            Try
                FORM_PIKET.ShowDialog()
            Finally
                ObjAcCmd.COMM_DELETE_POINT_MARKER()
            End Try

        Loop
        FORM_PIKET.Dispose()


        Me.Show()
        TIMER_SET(True)
    End Sub

    Private Sub ToolStripButton16_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton32.Click
        ' When no order is set (blank, or containing "НЕ ВЫБРАН" in any case), FIRST_START is run
        ' first. Unless it sets RESTART, the form is shown again and the command stops. If
        ' ObjAcCmd is Nothing, the code falls through to the dialog.
        If Trim(CURR_PLAN_ZAKAZ) = "" OrElse CURR_PLAN_ZAKAZ.ToUpper.IndexOf("НЕ ВЫБРАН") <> -1 Then
            Dim RESTART As Boolean = False
            Me.Visible = False
            If ObjAcCmd IsNot Nothing Then
                ObjAcCmd.FIRST_START(True, RESTART)
                If RESTART = False Then
                    Me.Visible = True
                    Exit Sub
                End If
            End If
        End If

        ' The form stays hidden after the import/export dialog closes, since this handler does not
        ' show it again.
        Me.Visible = False
        Dim IMPORT_EXPORT_OBJ As New FrmImpExp
        IMPORT_EXPORT_OBJ.ShowDialog()


        ObjAcCmd.COMM_STATISTIC_ADD(1)
    End Sub

    ''' <summary>
    ''' Imports the resource blocks before any labelling. Samotek routes get well numbers. Routes of
    ''' TypeComm "Водопровод" or "Напорная канализация" let the user choose: Yes gives piket
    ''' callouts, No gives well numbers. All other routes get callouts.
    ''' </summary>
    Private Sub ToolStripButton16_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OUT_Num.Click
        Dim FL_OK As Boolean = False

        TIMER_SET(False)
        BASE_COMM_PANEL_PROFIL_INIT(sender)

        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_ADD_PLAN_PIKETPOINT)
        Dim FL_TTXT As MsgBoxResult

        Me.Hide()
        ObjAcfNet.ImportBlocksFromFile(sys_GetAppPathWork(True) & "\RESOURCES\psm_res.dwg")
        If ActiveTrassa.IsSamotek = True Then
            Me.Hide()
            FL_OK = True
            ObjAcCmd.COMM_GET_NUM_COLDEC()
        ElseIf ActiveTrassa.TypeComm = "Водопровод" Or _
               ActiveTrassa.TypeComm = "Напорная канализация" Then
            FL_TTXT = psm_Msg_Box("Для водопровода выводить пикеты или номера колодцев?" & Chr(13) & Chr(10) & "Да - вывести пикеты" & Chr(13) & Chr(10) & "Нет - номера колодцев" _
                                  , MsgBoxStyle.YesNo, "ПС Профиль")
            If FL_TTXT = MsgBoxResult.Yes Then
                ObjAcCmd.COMM_ADD_VINOSKA()
            Else
                Me.Hide()
                FL_OK = True
                ObjAcCmd.COMM_GET_NUM_COLDEC()
            End If
        Else
            ObjAcCmd.COMM_ADD_VINOSKA()
        End If

        ' Objects are re-indexed after labelling, then the form and timers are restored.
        INDEX_ADD_ALL_OBJECTS(False)
        Show()
        TIMER_SET(True)
    End Sub


    ''' <summary>
    ''' Sets burial depth on the selected pipes. Rval keeps the indices of the first two selected
    ''' pipes, while IIndex counts every selected pipe. For example, with pipes 3 and 7 selected,
    ''' IIndex is 2 and SET_ZLOJENIE gets (2, {3,7}, value). With three or more selected, only a
    ''' message is shown.
    ''' </summary>
    Private Sub ToolStripButton16_Click_3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton16.Click
        Dim IIndex As Integer = 0
        Dim I As Integer
        Dim ValCurr As Double = 0
        Dim FL_SAVE As Boolean = False
        Dim Rval() As Integer = {-1, -1}


        BASE_COMM_PANEL_PROFIL_INIT(sender)

        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_TRS_ZAL)


        ' Dots in the entered text are turned into commas before StdVal_SetHval parses it into
        ' ValCurr.
        StdVal_SetHval(Replace(txtZal.Text, ".", ","), ValCurr, False, True)

        With ActiveTrassa.Trubs
            For I = 0 To (.Count - 1)
                If .item(I).Selected = True Then
                    If IIndex < 2 Then Rval(IIndex) = I
                    IIndex = IIndex + 1
                End If
            Next
        End With

        If IIndex > 2 Then
            psm_Msg_Box("Для выполнения команды нужно выбрать не более 2 участков сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
        Else
            ActiveTrassa.SET_ZLOJENIE(IIndex, Rval, ValCurr)
            FL_SAVE = True
        End If

        ' With nothing selected, SET_ZLOJENIE has already been called with (0, {-1,-1}). If the
        ' user agrees, it is then called with the range {0, Count-1} covering every pipe.
        If IIndex = 0 Then
            Dim FL_TTXT As MsgBoxResult
            FL_TTXT = psm_Msg_Box("Учаскти не выбраны!" & Chr(13) & Chr(10) & "Заложить все участки сети на заданyую величину?", MsgBoxStyle.YesNo, "ПС Профиль")
            If FL_TTXT = MsgBoxResult.Yes Then
                Dim ARRAY_V() As Integer = {0, ActiveTrassa.Trubs.Count - 1}
                ActiveTrassa.SET_ZLOJENIE(2, ARRAY_V, ValCurr)
                FL_SAVE = True
            End If
        End If

        ' Saves whenever SET_ZLOJENIE ran, including the zero-selection call.
        If FL_SAVE = True Then
            ActiveTrassa.SaveLocal_Data_Segments(True, True)
            ActiveTrassa.SaveLocal_MainData()
        End If

    End Sub

    Private Sub tbRazr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRazr.Click
        BASE_COMM_PANEL_PROFIL_INIT(sender)
        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_MODE_VERT)
        tbRazr.Checked = Not tbRazr.Checked
    End Sub

    ''' <summary>
    ''' Counts drawing blocks whose names do not start with "*", which is how AutoCAD names
    ''' anonymous blocks. Returns True if at least one such block exists.
    ''' </summary>
    Private Function isExistBlocks() As Boolean
        Dim RETURN_ARRAY As List(Of String)
        Dim I As Integer
        Dim IIndex As Integer = 0
        isExistBlocks = False

        RETURN_ARRAY = ObjAcfNet.acadnet_Block_GetList("")
        For I = 0 To RETURN_ARRAY.Count - 1
            If Mid(RETURN_ARRAY(I), 1, 1) <> "*" Then
                IIndex = IIndex + 1
            End If
        Next
        isExistBlocks = IIndex > 0
    End Function

    Private Sub ToolStripButton19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pub3d.Click
        BASE_COMM_PANEL_PROFIL_INIT(sender)

        Try
            ' Publishing needs PublicFile not to contain "НЕ ВЫБРАН". When automatic republishing
            ' under the current work document name returns False, the manual FrmPublicTrs dialog
            ' is opened instead. Any exception is shown as a message.
            If ActiveTrassa.PublicFile.ToUpper.IndexOf("НЕ ВЫБРАН") = -1 Then

                Dim docName As String = psm_Vars.__WorkDoc.Name
                Dim bb2 As Boolean = ObjAcCmd.COMM_AUTO_REPUBLIC(ActiveTrassa.PublicFile, "Обновление данных сети на сервере требованию пользователя", docName)

                If (bb2 = False) Then
                    Dim FRM As New FrmPublicTrs
                    FRM.ShowDialog()
                End If
            Else
                MessageBox.Show("Не могу опубликовать данные. Заказ не выбран", "ПС Профиль", System.Windows.Forms.MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            MessageBox.Show("Не могу опубликовать данные. " & ex.Message, "ПС Профиль", System.Windows.Forms.MessageBoxButtons.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the menu each time it opens, so the counts in the labels are current. Only the
    ''' first three of the four counts are used. All items share MENU_BTN_Click and are told apart
    ''' by Name.
    ''' </summary>
    Private Sub Del_Trg_Filter_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles Del_Trg_Filter.DropDownOpening
        Dim HandlerObjs As New EventHandler(AddressOf MENU_BTN_Click)
        Dim REtuen_VAL() As Integer = {0, 0, 0, 0}

        ObjAcCmd.COMM_BLACK_TREANGS_GET_FILTER_COUNT(REtuen_VAL)
        Del_Trg_Filter.DropDown.Items.Clear()

        Add_menu_StripBtn(Del_Trg_Filter, "DEL_2TRG", "Все прикрепленные к двойным отметкам(" & REtuen_VAL(0).ToString & ")", HandlerObjs, True, TREE_IMG.Images(27))
        Add_menu_StripBtn(Del_Trg_Filter, "DEL_NOT_REF", "Все открепившиеся от отметок(" & REtuen_VAL(1).ToString & ")", HandlerObjs, True, TREE_IMG.Images(28))
        Add_menu_StripBtn(Del_Trg_Filter, "DEL_AUTO", "Все автоматически созданные(" & REtuen_VAL(2).ToString & ")", HandlerObjs, True, TREE_IMG.Images(26))
    End Sub

    ''' <summary>
    ''' Adds an item with its text, image and click handler, then sets Name so the shared handler
    ''' can identify it.
    ''' </summary>
    Private Sub Add_menu_StripBtn(ByVal ParentObj As ToolStripSplitButton, ByVal mName As String, ByVal text As String, ByVal Heve As EventHandler, ByVal en As Boolean, ByVal img As Image)
        Dim ddItem As ToolStripItem
        ddItem = ParentObj.DropDown.Items.Add(text, img, Heve)
        ddItem.Name = mName
        ddItem.Enabled = en
    End Sub

End Class
