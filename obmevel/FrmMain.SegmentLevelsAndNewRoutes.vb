' Toolbar and menu handlers on the main form that edit the active route's segment elevations,
' start the commands that add routes, and build menu entries. The elevation handlers work on the
' selected items of ActiveTrassa.Trubs. They point the property grid at the active route, apply
' the change, and then call SaveLocal_MainData followed by SaveLocal_Data_Segments(True, True).
' The add-route handlers stop both timers and hide the form while the command runs, then show the
' form and restart the timers. TIMER_SET does both the stopping and the restarting.
Imports obmevel.psm_knl

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the indices of the first two selected segments into ind, in ascending order, so ind
    ''' must hold at least two elements. Returns True when one or two segments are selected. If
    ''' three are selected, ind still gets the first two, L reaches 3, and the result is False.
    ''' </summary>
    Private Function GetIntervalSlect_1OR2(ByRef ind() As Integer) As Boolean

        Dim L As Integer = 0

        With psm_Global.psm_Vars.ActiveTrassa.Trubs
            For i = 0 To .Count - 1
                If .Item(i).Selected Then
                    If L < 2 Then
                        ind(L) = i
                    End If
                    L += 1
                End If
            Next
        End With

        GetIntervalSlect_1OR2 = (L = 1) Or (L = 2)

    End Function

    Private Sub ToolStripButton24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStringTruba.Click

        Call comm_Truba_String(sender, False)

    End Sub

    Private Sub tbLocalEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbLocalEdit.Click

        Call comm_Truba_String(sender, True)

    End Sub

    ''' <summary>
    ''' Shared body of the two alignment buttons, which differ only in the Shelyga flag (False or
    ''' True). It needs exactly two selected segments, whose first and second indices are passed to
    ''' ESKIZ_LOCAL_EDIT. It checks the selection inline rather than through GetIntervalSlect_1OR2,
    ''' because one selected segment must be rejected here.
    ''' </summary>
    Private Sub comm_Truba_String(ByVal sender As System.Object, ByVal Shelyga As Boolean)

        BASE_COMM_PANEL_PROFIL_INIT(sender)
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_UKL_LOC)
        Dim NSEL As Integer = 0, ind(1) As Integer
        ' Both slots start at -1, but they are only used after the count check below guarantees
        ' both are filled.
        ind(0) = -1 : ind(1) = -1
        With psm_Global.psm_Vars.ActiveTrassa.Trubs
            For i = 0 To .Count - 1
                If .Item(i).Selected = True Then
                    If NSEL < 2 Then ind(NSEL) = i
                    NSEL += 1
                End If
            Next
        End With

        If NSEL <> 2 Then
            Call psm_function_system.psm_Msg_Box("Для выполнения команды выравнивания нужно выбрать только 2 участка сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        PropObj.SelectedObject = psm_user.functions.ActiveTrassaE
        psm_Global.psm_Vars.ActiveTrassa.ESKIZ_LOCAL_EDIT(ind(0), ind(1), Shelyga)
        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_MainData()
        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
    End Sub

    Private Sub Tb_UpDownTrassa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_UpDown_Trassa.Click

        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_UKL_ALL)

        ' The flag is cleared before the confirmation prompt, so it is reset even if the user
        ' answers No.
        FL_USER_SELECT = False

        ' An exception in any step is caught and discarded. Steps that already ran stay applied,
        ' and the save calls after the failing step are skipped.
        Try
            If psm_function_system.sys_msgWarnYesNo("Выровнить участки сети по крайним отметкам?") = True Then

                PropObj.SelectedObject = psm_user.functions.ActiveTrassaE
                psm_Global.psm_Vars.ActiveTrassa.ESKIZ_SET_DEFAULT_H1_H2(1.2)
                psm_Global.psm_Vars.ActiveTrassa.ESKIZ_CALC(True, False, False, False)
                psm_Global.psm_Vars.ActiveTrassa.SaveLocal_MainData()
                psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Shifts the elevations of the selected, unlocked segments by the value typed in txtZal.
    ''' Unless the route is IsSamotek, it also copies the new end heights onto adjacent segments so
    ''' their joints stay equal.
    ''' </summary>
    Private Sub tb_EditZal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_EditZal.Click
        BASE_COMM_PANEL_PROFIL_INIT(sender)

        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_TRS_UP_DWN)

        ' Dots are turned into commas before conversion, and the box is then rewritten with two
        ' decimals. A zero shift, or no active route, ends the handler without changes.
        Dim L As Double = psm_sys._CDBL(Replace(Me.txtZal.Text, ".", ","))
        Me.txtZal.Text = Format(L, "#0.00")
        If (L = 0) Or (psm_Global.psm_Vars.ActiveTrassa Is Nothing) Then Exit Sub

        Dim flEdit As Boolean = False

        With psm_Global.psm_Vars.ActiveTrassa.Trubs

            ' Nothing is edited unless tbSelected is checked. In that case flEdit stays False and
            ' nothing is saved.
            If Me.tbSelected.Checked = True Then
                For i = 0 To .Count - 1
                    If .Item(i).Selected And (.Item(i).isLock = False) Then
                        ' The first and last segments also move TrassaPiket.x and TrassaPiket.y by
                        ' the same amount.
                        If i = 0 Then
                            psm_Global.psm_Vars.ActiveTrassa.TrassaPiket.x += L
                        End If
                        If i = psm_Global.psm_Vars.ActiveTrassa.Trubs.Count - 1 Then
                            psm_Global.psm_Vars.ActiveTrassa.TrassaPiket.y += L
                        End If

                        ' AXE.H1 and AXE.base.H1 are shifted separately, each only if CanEditPrev
                        ' or CanEditNext allows it. For example, with L = 0.5 and AXE.H1.H =
                        ' 10.00, the new value is 10.50.
                        If psm_user.functions.CanEditPrev(.Item(i)) Then
                            With .Item(i)
                                .AXE.H1.H += L
                            End With
                        End If

                        If psm_user.functions.CanEditNext(.Item(i)) Then
                            With .Item(i)
                                .AXE.base.H1.H += L
                            End With
                        End If

                        If psm_Global.psm_Vars.ActiveTrassa.IsSamotek = False Then
                            Dim ITrb As psm_kernel.Communic

                            ' An explicit LV_Trb link always receives this segment's AXE.H1.H on
                            ' its base.H1. Without the link, the neighbour from GetPrevTrb(1)
                            ' receives it only when that neighbour is not selected, because a
                            ' selected neighbour is being shifted in its own pass.
                            If .Item(i).LV_Trb Is Nothing Then
                                ITrb = .Item(i).GetPrevTrb(1)
                                If ITrb Is Nothing = False Then
                                    If Not ITrb.Selected Then
                                        ITrb.AXE.base.H1.H = .Item(i).AXE.H1.H
                                    End If
                                End If
                            Else
                                .Item(i).LV_Trb.AXE.base.H1.H = .Item(i).AXE.H1.H
                            End If

                            ' Mirror of the step above on the other side: RV_Trb, or else an
                            ' unselected GetNextTrb(1), receives this segment's AXE.base.H1.H on
                            ' its AXE.H1.
                            If .Item(i).RV_Trb Is Nothing Then
                                ITrb = .Item(i).GetNextTrb(1)
                                If ITrb Is Nothing = False Then
                                    If Not ITrb.Selected Then
                                        ITrb.AXE.H1.H = .Item(i).AXE.base.H1.H
                                    End If
                                End If
                            Else
                                .Item(i).RV_Trb.AXE.H1.H = .Item(i).AXE.base.H1.H
                            End If
                        End If
                        flEdit = True
                    End If

                Next i
            End If
        End With

        If flEdit Then
            With psm_Global.psm_Vars.ActiveTrassa
                .SaveLocal_MainData()
                .SaveLocal_Data_Segments(True, True)
            End With
        End If

    End Sub


    Private Sub txtZal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtZal.TextChanged
        Dim s As String = CType(sender, ToolStripTextBox).Text
        s = Replace(s, ".", ",")
        ' The shift button is enabled only when the text, with dots read as commas, is numeric and
        ' a route is active.
        Me.tb_EditZal.Enabled = (IsNumeric(s)) And (psm_Global.psm_Vars.ActiveTrassaIndex <> -1)
    End Sub
    Private Sub REPLACE_txtZal()

    End Sub

    ''' <summary>
    ''' Runs psm_CopyTrb_Reset(False) on every call before switching timers. TmrPlan is switched
    ''' only while a route is active, so enabling with no active route leaves TmrPlan as it was.
    ''' </summary>
    Private Sub TIMER_SET(val As Boolean)
        Call psm_CopyTrb_Reset(False)
        Me.TmrRedraw.Enabled = val
        If psm_Global.psm_Vars.ActiveTrassaIndex > -1 Then Me.TmrPlan.Enabled = val
    End Sub

    Private Sub ToolStripButton24_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton24.Click

        ' Lastpik3d is cleared before the add-route command starts.
        psm_Global.psm_Vars.Lastpik3d = Nothing

        ' A Tag of "1" selects the isSpace mode; any other tag, or none, gives False.
        Dim isSpace As Boolean = (CType(sender, System.Windows.Forms.ToolStripButton).Tag = "1")

        Call Me.TIMER_SET(False)

        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_SET_PRAXE)
        Me.Hide()

' The command repeats for as long as COMM_ADD_TRASSES_AXE reports an addition. Each success
' refreshes the category and asks again, and the form reappears only after a call returns False.
Again_Add_Trasse:
        Dim FL_Add_Trasses As Boolean = False
        Dim code_dlg As String = ""
        FL_Add_Trasses = psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(isSpace, Nothing, "", code_dlg, False)

        If FL_Add_Trasses Then
            UPDATE_CATEGORY_DATA("Проектные решения")
            GoTo Again_Add_Trasse
        End If

        Me.Show()

        Call Me.TIMER_SET(True)

    End Sub

    ''' <summary>
    ''' Single-shot form of the loop above, serving two buttons. It passes True as the last argument
    ''' and runs the command exactly once.
    ''' </summary>
    Private Sub tb_add_pr_Axe_Click(sender As Object, e As EventArgs) Handles tb_add_pr_Axe.Click, tb_Virtual_add_Profil.Click
        psm_Global.psm_Vars.Lastpik3d = Nothing

        Dim isSpace As Boolean = (CType(sender, System.Windows.Forms.ToolStripButton).Tag = "1")

        Call Me.TIMER_SET(False)

        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_SET_PRAXE)
        Me.Hide()

        Dim FL_Add_Trasses As Boolean = False
        Dim code_dlg As String = ""
        FL_Add_Trasses = psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(isSpace, Nothing, "", code_dlg, True)

        If FL_Add_Trasses Then UPDATE_CATEGORY_DATA("Проектные решения")

        Me.Show()

        Call Me.TIMER_SET(True)
    End Sub

    Private Sub ToolStripButton10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolAlpha.Click
        Call Me.TIMER_SET(False)

        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_TEXT_CORRECT)

        psm_acad_Global.ObjAcCmd.COMM_SERVICE_TEXT_REPLACE()

        Call Me.TIMER_SET(True)
    End Sub


    Private Sub TmrIndicate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrIndicate.Tick

        ' The flag flips on every tick to drive blinking. With a second marker present, the first
        ' stays visible and only the second blinks; otherwise the first blinks.
        psm_Global.psm_Vars.ExCommMarkerShow = Not psm_Global.psm_Vars.ExCommMarkerShow

        If psm_Global.psm_Vars.ExCommMarker2 Is Nothing = False Then

            psm_acad_Global.ObjAcfNet.acadnet_Primitive_SetVisible(psm_Global.psm_Vars.ExCommMarker1, True)
            psm_acad_Global.ObjAcfNet.acadnet_Primitive_SetVisible(psm_Global.psm_Vars.ExCommMarker2, _
                                                         psm_Global.psm_Vars.ExCommMarkerShow)
        Else
            psm_acad_Global.ObjAcfNet.acadnet_Primitive_SetVisible(psm_Global.psm_Vars.ExCommMarker1, _
                                                         psm_Global.psm_Vars.ExCommMarkerShow)
        End If
    End Sub

    Private Sub ToolStripButton12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton25.Click
        Try
            ' Opens the page with the system's default handler. A failure to start it is silently
            ' ignored.
            Process.Start("https://www.youtube.com/channel/UC0000000000000000000000")
        Catch ex As Exception

        End Try

    End Sub


    Private Sub ToolStripButton13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton26.Click
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_SHOW_ABOUT)
        Dim a As New FrmAbout
        a.ShowDialog()


    End Sub

    Private Sub ToolStripButton14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolAddSec.Click
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_SEC_ADD)

        ' Both branches yield Count + 1. For example, with 3 sections the suggested name is
        ' "Сечение 4".
        Dim nm As Integer = IIf(psm_Global.psm_Vars.psm_lib.Secs.Count = 0, 1, psm_Global.psm_Vars.psm_lib.Secs.Count + 1)
        Dim secName As String = InputBox("Укажите имя для поперечного сечения.", "ПС Профиль", "Сечение " & nm.ToString)
        Try
            ' A blank or whitespace-only name, which is what Cancel returns, aborts without adding
            ' anything.
            If secName.Trim = "" Then Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
        ' Duplicate names are detected ignoring case and surrounding spaces, so " сечение 1"
        ' matches "Сечение 1".
        For i = 0 To psm_Global.psm_Vars.psm_lib.Secs.Count - 1
            If psm_Global.psm_Vars.psm_lib.Secs.Item(i).Name.ToUpper.Trim = secName.ToUpper.Trim Then
                Call psm_function_system.psm_Msg_Box("Сечение с таким именем уже имеется в библиотеке.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
        Next i

        Call psm_acad_Global.ObjAcCmd.COMM_ADD_CFGSEC(secName)

    End Sub

    ''' <summary>
    ''' addsep = -1 puts a separator before the new item, 1 puts one after it, and any other value
    ''' adds none. On any exception the function returns Nothing, and items already added to parent
    ''' are not removed.
    ''' </summary>
    Private Function Add_MenuItem(ByVal parent As ToolStrip, ByVal mName As String, ByVal text As String, ByVal HEve As System.EventHandler,
                              ByVal en As Boolean, ByVal addsep As Integer, ByVal img As Image, Optional ByVal ch As Boolean = False) As System.Windows.Forms.ToolStripItem
        Try

            If addsep = -1 Then
                parent.Items.Add(New System.Windows.Forms.ToolStripSeparator)
            End If
            Dim res = parent.items.Add(text, img, HEve)
            If addsep = 1 Then
                parent.Items.Add(New System.Windows.Forms.ToolStripSeparator)
            End If
            res.Name = mName
            res.Enabled = en
            ' This cast succeeds only when parent creates menu items by default; otherwise the
            ' catch returns Nothing.
            CType(res, ToolStripMenuItem).Checked = ch
            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Same separator rule as Add_MenuItem. It also stores TAG on the item, and on failure returns
    ''' Nothing without removing items already added to subcoll.
    ''' </summary>
    Private Function Add_MenuSubItem(ByVal subcoll As ToolStripItemCollection, ByVal mName As String, ByVal text As String, ByVal HEve As System.EventHandler,
                                     ByVal en As Boolean, ByVal addsep As Integer, ByVal img As Image, Optional ByVal TAG As String = "") As System.Windows.Forms.ToolStripMenuItem
        Try
            If addsep = -1 Then
                subcoll.Add(New System.Windows.Forms.ToolStripSeparator)
            End If
            Dim res = subcoll.Add(text, img, HEve)
            If addsep = 1 Then
                subcoll.Add(New System.Windows.Forms.ToolStripSeparator)
            End If
            res.Name = mName
            res.Enabled = en
            res.Tag = TAG
            Return res
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    Private Sub psm_sel_sec_Closed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles psm_sel_sec.Closed
    End Sub

    ''' <summary>
    ''' Returns the first selected segment in list order, or Nothing when none is selected.
    ''' </summary>
    Private Function GetEditTrub() As psm_kernel.Communic

        With psm_Global.psm_Vars.ActiveTrassa.Trubs
            For i = 0 To .Count - 1
                If .Item(i).Selected Then Return .Item(i)
            Next
        End With
        Return Nothing
    End Function
End Class
