' Handles the main form's keyboard and small UI events: editing the active profile trace from the
' keyboard, editing callout text and offsets, copying a trace, showing collection settings in the
' property grid, and deleting sections. The central key handler works in stages: undo and redo
' first, then modifier flags, then either moving a control point of a GNB trace or, for other
' traces, nudging the callout being edited or shifting the heights of selected segment ends. The
' form flags FL_PRESS_CTRL, FL_PRESS_LEFT and FL_PRESS_RIGHT hold key state between KeyDown
' events, so Left or Right has to be pressed before Up or Down takes effect. Text typed into
' multiEdit is copied into the callout's offset record on a Timer2 tick, and several focus and
' mouse events hide that editor.
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Ado_Interactions
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Profil_prXML
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_function_system
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "*********Переменные пн приложений*********"
#End Region
    ''' <summary>
    ''' Shared by the section tree and the tab control. Up and Down are kept only in locals for this
    ''' event, while Ctrl, Left and Right go into form flags that persist.
    ''' </summary>
    Private Sub tabs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dTree.KeyDown, tabs.KeyDown
        Dim CHEBIG = True
        ' Key value 119 is F8, which toggles TIT whatever else is pressed.
        If e.KeyValue = 119 Then TIT.Visible = Not TIT.Visible
        Dim UP As Boolean = False
        Dim DOWN As Boolean = False
        '===============================================
        If FL_PRESS_CTRL And e.KeyCode = Keys.Z Then
            ' Ctrl+Z and Ctrl+R act only when the matching toolbar button is enabled, so the
            ' button state is the one guard for undo and redo.
            If btn_Undo.Enabled Then
                Call COMM_UNDO_REDO(btn_Undo)
            End If
        ElseIf FL_PRESS_CTRL And e.KeyCode = Keys.R Then
            If btn_Redo.Enabled Then
                Call COMM_UNDO_REDO(btn_Redo)
            End If
        Else
            ' After Ctrl+A the Ctrl flag is cleared, so the next letter key is not read as another
            ' Ctrl combination.
            If FL_PRESS_CTRL And e.KeyCode = Keys.A Then
                Call SELECT_ALL_SEGEMTS()
                'отменяем на ctrl
                FL_PRESS_CTRL = False
            '===============================================
            ElseIf e.KeyCode = Keys.ControlKey Then
                ' Left and Right set the flags here, and the Up/Down branches further on read them
                ' to decide which end of a selection or which GNB point moves.
                FL_PRESS_CTRL = True
            ElseIf e.KeyCode = Keys.Left Then
                FL_PRESS_LEFT = True
            ElseIf e.KeyCode = Keys.Right Then
                FL_PRESS_RIGHT = True
            ElseIf e.KeyCode = Keys.Up Then
                UP = True
            ElseIf e.KeyCode = Keys.Down Then
                DOWN = True
            End If
            ' A GNB trace gets its own handling and the handler always exits after it, so the
            ' callout and height editing below never runs for such a trace.
            If Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing) Then
                With psm_Global.psm_Vars.ActiveTrassa
                    If .IsGNB Then
                        ' Left and Right keep gnbSelectIndex between 1 and Count-1, so the
                        ' selected point always has a previous point to be measured from.
                        If FL_PRESS_LEFT And .gnbSelectIndex > 1 Then .gnbSelectIndex -= 1
                        Dim cIndex = .ControlSPnt.Count
                        If FL_PRESS_RIGHT And .gnbSelectIndex < cIndex - 1 Then .gnbSelectIndex += 1
                        Dim HAG = ._GNBHag
                        Dim multiHag = 0
                        '22.03.2018
                        'UP - увеличение дельта на величину переменного хага
                        'DOWN - уменьшение дельта на величину переменного хага
                        'группа пересчета участка на один шаг вверх влево)))
                        '==================================================
                        Try
                            If UP Then multiHag = -1
                            If DOWN Then multiHag = +1
                            '++++++++++++++++++++++++++++++++++++++++++++++
                            Dim G1 As Boolean = False

                            ' CHEBIG is always True, so this block runs whenever a point is
                            ' selected. G1 ends up True when the point should be placed above its
                            ' predecessor: the segment already rises (Y2 >= Y1) or an Up step
                            ' keeps the slope positive, and it is forced to False when a Down step
                            ' would take the slope below zero.
                            If (UP Or CHEBIG) AndAlso .gnbSelectIndex <> -1 Then
                                Dim Y2 = .ControlSPnt(.gnbSelectIndex).y
                                Dim Y1 = .ControlSPnt(.gnbSelectIndex - 1).y
                                Dim LDALTA As Double = 1

                                Dim G2 As Boolean = False
                                Dim G3 As Boolean = False
                                If UP Then
                                    Dim NEWPROC = .ControlSPnt.gnb_GetProcent(.gnbSelectIndex)
                                    'переходим нольдоль глубин максимальных
                                    G2 = (NEWPROC + HAG > 0)
                                End If
                                If DOWN Then
                                    Dim NEWPROC = .ControlSPnt.gnb_GetProcent(.gnbSelectIndex)
                                    'переходим нольдоль глубин максимальных
                                    G3 = (NEWPROC - HAG < 0)
                                End If
                                G1 = ((Y2 >= Y1) Or G2) And Not (G3)

                            End If
                            ' If G1 is set, Up grows the slope magnitude (+1) and Down shrinks it
                            ' (-1). Otherwise the segment falls, and Up shrinks the magnitude (-1)
                            ' while Down grows it (+1).
                            If G1 Then multiHag = 1
                            If G1 And DOWN Then multiHag = -1
                            '++++++++++++++++++++++++++++++++++++++++++++++
                            If DOWN Or UP Then
                                'Дальше планирование перемещения точки
                                'ЭКВИВАЛЕНТНАЯ ТОЧКА В ИЗНАЧАЛЬНОЙ ПОЗИЦИИ До сдвига
                                Dim EQPnt As piket = .ControlSPnt(.gnbSelectIndex - 1)
                                'ТЕКУЩИЙ УКЛОН
                                Dim PR As Double = Math.Abs(.ControlSPnt.gnb_GetProcent(.gnbSelectIndex))
                                'ТЕКУЩИЙ С ЗНАКОМ +/-
                                Dim PRSIGN As Double = .ControlSPnt.gnb_GetProcent(.gnbSelectIndex)
                                ' Example: slope 2 with step 0.5 and Up gives PRSIGN_NEW 2.5 and
                                ' no sign change, so PR becomes 2 + 1*0.5 = 2.5. Slope 0.3 with
                                ' Down gives -0.2, so the sign change check below sets PR to 0 and
                                ' the segment is flattened rather than flipped.
                                Dim PRSIGN_NEW As Double = PRSIGN
                                If DOWN Then PRSIGN_NEW -= HAG
                                If UP Then PRSIGN_NEW += HAG
                                If (PRSIGN > 0 And PRSIGN_NEW < 0) Or (PRSIGN < 0 And PRSIGN_NEW > 0) Then
                                    'Сбрасываем в ноль
                                    PR = 0
                                Else
                                    'НОВЫЙ ПРОЦЕНТ - СПЕР ПОДИНАМИЧЕКСКИЙ
                                    PR += multiHag * HAG
                                End If
                                'ПОЛУЧАЕМ ПАРАМЕТР - СМЕЩЕНИЯ TDЛЯ НОВОЙ ТОЧКИ
                                Dim TD As piket = psm_function_system.GetDxDyByProcentUklon(PR, .WorkR)
                                'МНОЖИТЕЛЬ - ВНИЗ И ВВЕРХ
                                Dim multiTD As Integer = 1
                                ' The new point keeps the previous point's x plus the horizontal
                                ' offset. Its y is the previous y plus TD.y when G1 is set and
                                ' minus TD.y otherwise.
                                If G1 Then multiTD = -1
                                'СМЕЩАЕМ ТОЧКУ
                                .ControlSPnt(.gnbSelectIndex) = New piket(EQPnt.x + TD.x, EQPnt.y - multiTD * TD.y)
                                'ОБНОВЛЕНИЕ ОБЬЕКТОВ
                                Dim AutoGNB As Boolean = True
                                ' Without loaded settings the automatic recalculation is used.
                                ' With settings, only the value "Да" turns it on.
                                If Not (psm_Vars.psmSettings Is Nothing) Then
                                    AutoGNB = (psm_Vars.psmSettings.AutoGNB = "Да")
                                End If
                                If AutoGNB Then
                                    ' In automatic mode GNB_CALC rebuilds from the moved point. In
                                    ' manual mode the segments are cleared and rebuilt from the
                                    ' control points, GNB_CCount is synced with the point count,
                                    ' and main data and segments are saved locally.
                                    Call .GNB_CALC(.gnbSelectIndex)
                                Else
                                    Call .Clear_Data_Segments()
                                    Call .GNB_SET_TRUBS_FROM_CONTROLPNTS()
                                    .GNB_CCount = .ControlSPnt.Count
                                    .SaveLocal_MainData()
                                    .SaveLocal_Data_Segments(True)
                                End If
                            End If

                        Catch ex As Exception


                        End Try
                        ' Exceptions in the GNB step are swallowed, so a failed move leaves the
                        ' trace as it was at the failure point and gives no message.
                        Exit Sub
                    End If
                End With
            End If
            '==================================================
            Try
                ' Shift turns on multi-select only while a user selection is active.
                If e.KeyCode = Keys.ShiftKey And FL_USER_SELECT Then FL_MILTI_SELECT = True
                Dim CStr_GetEditPeres = psm_Vars.ActiveTrassa.GetEditPeresID

                'е если не коммент группа работает редактирование ВИНОСКИ
                'кликные лдя автоматического смещения)))
                If CStr_GetEditPeres <> "-1" Then
                    ' Key codes below 41 include the four arrow keys (37 to 40). Any other key
                    ' still reaches the save call below, which then stores the unchanged offsets.
                    If e.KeyCode = Keys.Home Or e.KeyCode < 41 Then

                        ' An offset record is looked up by callout ID and plan position. A missing
                        ' one is created, added to the collection and attached to the callout, so
                        ' the later edits always have a record to change.
                        If psm_Vars.ActiveTrassa.offSets Is Nothing Then psm_Vars.ActiveTrassa.offSets = New CLSOFFSETS
                        Dim Curr_Off = psm_Vars.ActiveTrassa.offSets.FindById(CStr_GetEditPeres, psm_Vars.ActiveTrassa.GetEditPlanPos)

                        If Curr_Off Is Nothing Then
                            Curr_Off = New profil_per_offset
                            Curr_Off.IDCOMM = CStr_GetEditPeres
                            Curr_Off.PlanPos = psm_Vars.ActiveTrassa.GetEditPlanPos
                            psm_Vars.ActiveTrassa.offSets.Add(Curr_Off)
                            psm_Vars.ActiveTrassa.GetEditPeres.offData = Curr_Off
                        End If
                        ' When INDICATE_COLOR_VINOSKA is 16, the arrows switch the callout mode
                        ' and move the text line. Nothing changes while multiEdit has focus, so
                        ' the caret keys keep working inside the editor.
                        If psm_Vars.INDICATE_COLOR_VINOSKA = 16 Then
                            If Not (multiEdit.Focused) Then
                                If e.KeyCode = Keys.Right Then Curr_Off.modePrVin = -1
                                If e.KeyCode = Keys.Left Then Curr_Off.modePrVin = 0
                                If e.KeyCode = Keys.Up Then Curr_Off.OffYtext += 1
                                If e.KeyCode = Keys.Down Then Curr_Off.OffYtext -= 1
                            End If
                        Else
                            ' In the other mode the arrows nudge the callout, 0.01 per step
                            ' horizontally and 0.02 vertically, and offY is clamped so it never
                            ' drops below 0.
                            If e.KeyCode = Keys.Right Then Curr_Off.offX += 0.01
                            If e.KeyCode = Keys.Left Then Curr_Off.offX -= 0.01
                            If e.KeyCode = Keys.Up Then Curr_Off.offY += 0.02
                            If e.KeyCode = Keys.Down Then Curr_Off.offY -= 0.02
                            If Curr_Off.offY < 0 Then Curr_Off.offY = 0
                        End If

                    End If

                    ' The offsets are written back to the drawing after every key that reaches
                    ' this branch, and the handler ends here, so segment height editing is skipped
                    ' while a callout is being edited.
                    psm_acad_Global.ObjAcfNet.acadnet_Oformlenie_Peres_Xrec_Save(psm_Vars.ActiveTrassa)
                    Exit Sub
                    'Конец перемещения винос$$$$$$$$$$$$$$$$$$$$$$$
                End If

                If FL_USER_SELECT Then
                    'Ускоренная смена уклона= $$$$$$$$$$$$$$$$$$$$
                    Dim H = 0.01
                    Try
                        ' The height step comes from txtZal with the comma replaced by a dot. Text
                        ' that is not numeric, or a value of 0, keeps the default 0.01. For
                        ' example "0,05" gives a step of 0.05.
                        Dim HS As String = txtZal.Text.Replace(",", ".")
                        If IsNumeric(HS) Then
                            Dim Hi = CDbl(HS)
                            If Hi <> 0 Then H = Hi
                        End If
                    Catch ex As Exception

                    End Try
                    'Ускоренная смена высотной отметки$$$$$$$$$$$$$$
                    Dim Interval(1) As Integer
                    Interval(0) = -1 : Interval(1) = -1
                    ' One or two selected segments are read into Interval. With one segment the
                    ' second index is set to the first, so that segment's start and end play both
                    ' roles.
                    If GetIntervalSlect_1OR2(Interval) Then
                        Dim SV As Communics = psm_Vars.ActiveTrassa.Trubs
                        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                            If Interval(1) = -1 Then Interval(1) = Interval(0)
                            Dim p1 As Communic = SV.Item(Interval(0)).GetPrevTrb(1)
                            Dim p2 As Communic = SV(Interval(1)).GetNextTrb(1)
                            ' With Left held, the start of the first segment moves. With Right
                            ' held, the end of the last segment moves. A locked neighbour blocks
                            ' the end that touches it.
                            Dim lIs1 As Boolean = IsPrevLoock(SV.Item(Interval(0)))
                            Dim lIs2 As Boolean = IsNextLoock(SV(Interval(1)))
                            If e.KeyCode = Keys.Up Then
                                If FL_PRESS_LEFT And Not lIs1 Then SV.Item(Interval(0)).AXE.H1.H += H
                                If FL_PRESS_RIGHT And Not lIs2 Then SV(Interval(1)).AXE.base.H1.H += H
                            End If
                            If e.KeyCode = Keys.Down Then
                                If FL_PRESS_LEFT And Not lIs1 Then SV.Item(Interval(0)).AXE.H1.H -= H
                                If FL_PRESS_RIGHT And Not lIs2 Then SV(Interval(1)).AXE.base.H1.H -= H
                            End If
                            'При смещении отрезков их связки не меняем
                            If FL_PRESS_LEFT AndAlso Not (p1 Is Nothing) AndAlso (Not p1.isLock And Not psm_Vars.ActiveTrassa.IsSamotek()) Then
                                ' Neighbouring unlocked pipes follow the moved ends, so the chain
                                ' stays connected. This does not happen on a trace where IsSamotek
                                ' is true.
                                p1.AXE.base.H1.H = SV(Interval(0)).AXE.H1.H
                            End If
                            If FL_PRESS_RIGHT AndAlso Not (p2 Is Nothing) AndAlso (Not p2.isLock And Not psm_Vars.ActiveTrassa.IsSamotek()) Then
                                p2.AXE.H1.H = SV(Interval(1)).AXE.base.H1.H
                            End If
                            ' After the property grid is refreshed, the local sketch edit runs
                            ' only for a two-segment span, and both main data and segment data are
                            ' saved.
                            PropObj.SelectedObject = psm_User.functions.ActiveTrassaE()
                            '                           обновление сегментов
                            If Interval(0) <> Interval(1) Then psm_Vars.ActiveTrassa.ESKIZ_LOCAL_EDIT(Interval(0), Interval(1))
                            psm_Vars.ActiveTrassa.SaveLocal_MainData()
                            psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True)
                        End If
                        SV = Nothing
                    End If
                End If
            Catch ex As Exception
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Looks up the offset of the callout being edited and stores the text with line breaks
    ''' normalized to LF. Failures, such as a missing offset collection, are swallowed.
    ''' </summary>
    Private Sub Picture_Update_text_vinoska(ByVal T As String)
        'v2 само обновление винос$$$$$$$$$$$$$$$$$$$$$$$$$
        Try
            Dim Curr_Off = psm_Vars.ActiveTrassa.offSets.FindById(psm_Vars.ActiveTrassa.GetEditPeresID, psm_Vars.ActiveTrassa.GetEditPlanPos)
            If Not Curr_Off Is Nothing Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'v2 сохраняем текcт Edit после ввода только и всегда с \n
                Curr_Off.profVinoska = T.Replace(vbCrLf, vbLf)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            End If
        Catch ex As Exception
        End Try
    End Sub


#Region "Работа с текстом профильной и плановой винос$$$$$$$$$$$$$$$$$$$$$$"
    Private Sub multiEdit_KeyDown(ByVal sender As Object, _
                       ByVal e As KeyEventArgs) Handles multiEdit.KeyDown
        ' When the editor still holds only the placeholder defTExtVin, it is cleared on the first
        ' key. Saving is left to the Timer2 tick so it does not run on every key.
        Dim S As String = Trim(CType(sender, TextBox).Text)
        If S = defTExtVin Then CType(sender, TextBox).Text = ""
        Timer2.Enabled = True

    End Sub

    Private Sub multiEdit_KeyPress(ByVal sender As Object, _
                          ByVal e As KeyPressEventArgs) Handles multiEdit.KeyPress
        Dim S As String = Trim(CType(sender, TextBox).Text)
        If S = defTExtVin Then CType(sender, TextBox).Text = ""
        Timer2.Enabled = True
    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, _
                           ByVal e As System.EventArgs) Handles Timer2.Tick
        ' The timer turns itself off, so each burst of typing leads to a single save, and the save
        ' happens only while the editor is still shown.
        CType(sender, System.Windows.Forms.Timer).Enabled = False
        'Определяем режим вин окна и для Plan и Profil запускаем только в сл. случае сохр.
        If multiEdit.Visible Then Call Picture_Update_text_vinoska(multiEdit.Text)
    End Sub

    ''' <summary>
    ''' Hides the callout editor when the tabs lose focus. The focus and mouse handlers below do the
    ''' same so the editor never stays over other panels.
    ''' </summary>
    Private Sub tabs_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabs.LostFocus
        multiEdit.Visible = False
    End Sub

    ''' <summary>
    ''' Logs a usage statistic before running the contour output command.
    ''' </summary>
    Private Sub ToolStripButton20_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolOutPlan.Click
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_OUT_PLAN_KONTUR)
        Call psm_acad_Global.ObjAcCmd.COMM_KONTUR()
    End Sub
#End Region

    Private Sub ToolProfil_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolProfil.MouseDown
        tbInPnt.Checked = False
        multiEdit.Visible = False
    End Sub
    Private Sub PropObj_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        multiEdit.Visible = False
    End Sub
    Private Sub TreeData_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeData.GotFocus
        multiEdit.Visible = False
    End Sub

    Private Sub ToolPlan_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolPlan.GotFocus
        multiEdit.Visible = False
    End Sub
    Private Sub ToolPlan_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolPlan.MouseDown
        multiEdit.Visible = False
    End Sub

    Private Sub mnuCopyTrs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyTrs.Click
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_COPY_PROJECT_AXE)
        ' For a "Теплосеть" trace the default section is read before copying, because the reload
        ' and category switch that follow come before it is applied to the copy.
        Dim PSEC = Nothing
        If psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Then
            PSEC = psm_Vars.ActiveTrassa.prdefSec
        End If
        ' trsCopy supplies the trace to copy. Without one nothing is copied and no statistic
        ' beyond the one above is recorded.
        Dim Obj_Trs = psm_Vars.ActiveTrassa.trsCopy
        If Obj_Trs Is Nothing Then Exit Sub
        psm_acad_Global.ObjAcCmd.COMM_TRASSA_COPY_NODES_ALL(Obj_Trs, "(копия)")
        Call psm_acad_Global.ObjAcCmd.COMM_RELOAD_PROJAXE(False, True)
        Call CAT_SELECT("Проектные решения", True)
        ' The saved section is assigned to the copy and rewritten to its drawing record only when
        ' one existed before the copy.
        If psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" And Not PSEC Is Nothing Then
            Obj_Trs.prdefSec = PSEC
            Call psm_acad_Global.ObjAcfNet.acadnet_Project_Xrec_DefaultSec_Rewrite(Obj_Trs)
        End If
    End Sub
    Private Sub AxeServer_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AxeServer.Checked = Not AxeServer.Checked
    End Sub

#Region "Property Grid Tree сист настройки ..."
    ''' <summary>
    ''' Acts only on root nodes of TreeData. Each root caption is matched by substring to the
    ''' collection whose settings object is shown in PropObj. Child nodes and captions with no match
    ''' leave the grid unchanged.
    ''' </summary>
    Public Sub Update_ItemProp_ItemTree()
        Try
            Dim SELS = TreeData.SelectedNode
            If SELS Is Nothing Then Exit Sub
            If SELS.Parent Is Nothing Then
                If psm_sys.Str_FindSubStr(SELS.Text, "Элементы сущ. поверхности", True) Then
                    PropObj.SelectedObject = psm_Vars.Treangles.dialogInfo
                    ' For the surface elements root, drawing of all triangles is switched on only
                    ' when there are any, the tab caption is set to the plan view, and the plan
                    ' filter is enabled.
                    psm_Vars.DrawAllTrg = psm_Vars.Treangles.Count > 0
                    tabImage.Text = "Объект: ПЛАН"
                    PLanFilterObj.Enabled = True
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Профили проектируемых сетей", True) Then
                    PropObj.SelectedObject = psm_Vars.PrTrasses.dialogInfo
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Участки имеющихся сетей", True) Then
                    PropObj.SelectedObject = psm_Vars.ExComms.dialogInfo
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Существующие отметки", True) Then
                    PropObj.SelectedObject = psm_Vars.mggtPiketsAll.dialogInfo
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Шапки профильных таблиц", True) Then
                    PropObj.SelectedObject = psm_Vars.Libs_Shaps.dialogInfo
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Элементы на поверхности земли", True) Then
                    PropObj.SelectedObject = psm_Vars.Poverhs.dialogInfo
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Поперечники проекта", True) Then
                    PropObj.SelectedObject = psm_Vars.psm_lib.Secs.dialogInfo
                ElseIf psm_sys.Str_FindSubStr(SELS.Text, "Профили других пользователей", True) Then
                    PropObj.SelectedObject = psm_Vars.SvTrasses.dialogInfo
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Вспомогательная функция 4 Update_ItemProp_ItemTree
    ''' </summary>
    Private Function IsRemoteSelectSec() As Boolean
        ' Returns True when the selected section sits under the templates node. A missing node or
        ' parent raises an exception, which gives False, and a parent with no match falls through
        ' to the default False.
        Try
            If psm_sys.Str_FindSubStr(dTree.SelectedNode.Parent.Text, "Шаблоны поперечников", True) Then Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    Private Sub ShowDiaDb()
        Try
            If Not (dTree.SelectedNode Is Nothing) Then
                Try
                    ' The global database is reloaded from the settings file every time the dialog
                    ' opens. A load failure shows error 39 and the code goes on with whatever
                    ' GlobalDB_ already holds.
                    psm_Vars.GlobalDB_ = psm_function_system.sys_Load_DB(psm_Vars.psmSettings.GlobalFileNameDataBase)
                Catch ex As Exception
                    psm_Msg_Box("Ошибка №39" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try

                ' The selected node's position among its siblings is used as the catalog index, so
                ' the tree order has to match the order of the database's catalog list.
                Dim IndexCatDb = dTree.SelectedNode.Index

                psm_Vars.ActiveDBGlobalCatalog = psm_Vars.GlobalDB_.GetListGlobalCatalogs(IndexCatDb)
                '********************************************************************************
                Dim FrmEG As New FrmEditGroupe()
                FrmEG.Update_Left_List()
                FrmEG.Show()
                '********************************************************************************
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' F2 opens the materials database dialog only in that category. Delete removes the active
    ''' section after a confirmation, unless the selection is a template.
    ''' </summary>
    Private Sub TreeData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dTree.KeyUp, TreeData.KeyUp
        '**************************************************************************
        'Вствока обработчика для вызова диаложного окна на ЗАГРУЖЕННЫЕ  БАЗЫ ДАНННЫХ
        If psm_Vars.CAT_CURR = "База данных материалов" And e.KeyCode = Keys.F2 Then
            Call ShowDiaDb()
        End If
        If e.KeyCode = Keys.Delete Then
            ' A Yes answer removes the section, resets the active section to none, clears the
            ' drawing and saves the library.
            If IsRemoteSelectSec() Then Exit Sub
            If psm_Vars.ActiveSecIndex <> -1 Then
                Dim FMsg As MsgBoxResult
                Dim Sname As String = psm_Vars.psm_lib.Secs(psm_Vars.ActiveSecIndex).Name
                FMsg = psm_Msg_Box("Вы действительно хотите удалить сечение:" & vbCrLf & Sname & "?", MsgBoxStyle.YesNo, "ПС Профиль")
                If FMsg = MsgBoxResult.Yes Then
                    psm_Vars.psm_lib.Secs.Remove(psm_Vars.ActiveSecIndex)
                    psm_User.functions.COMM_RELOAD_SEC_TREE()
                    psm_Vars.ActiveSecIndex = -1
                    psm_Vars.uActiveSec = Nothing
                    Call Picture_Sys_Draw_Clear()
                    psm_Vars.psm_lib.SaveLocalDWG()
                End If
                ' The tree is rebuilt whatever the answer was: the section nodes are reloaded,
                ' everything is expanded, the other users' traces node is collapsed, and the
                ' project sections caption is updated with the current count.
                dTree.Nodes.Clear()
                MoveNode(dTree, "SEC_KEY", False)
                MoveNode(dTree, "SEC_KEY_REMOTE", False)
                dTree.ExpandAll()
                Call Collapse_Node("SV_TRS")
                Call EditText_Node("SEC_KEY", "Поперечники проекта", psm_Vars.psm_lib.Secs.Count)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Collapses the named node and moves the selection to the "PR_TRS" node. A missing key raises
    ''' an exception that is swallowed, leaving the tree as it was.
    ''' </summary>
    Private Sub Collapse_Node(ByVal KeyNode As String)
        Try
            dTree.Nodes.Item(KeyNode).Collapse()
            dTree.SelectedNode = dTree.Nodes.Item("PR_TRS")
        Catch ex As Exception
        End Try

    End Sub
End Class
