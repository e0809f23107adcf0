' Lets the profile window edit the network axis in plan and runs the profile toolbar actions.
' MOVE_PLAN_PNT converts a chainage shift into a plan point and moves a CAD polyline vertex.
' INSERT_PLAN_PNT splits a segment at a picked point. Both save the affected segments' XML in
' psm_Vars buffers before the change. The support, copy, layer and timer handlers work on
' psm_Vars.ActiveTrassa. Handlers that hand control to CAD picks or dialogs first call
' TIMER_SET(False) and hide the form, then show it and call TIMER_SET(True).
Option Explicit On
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.Sec_Clsses

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    '
    '
    '
#Region "*ПОПЕРЕЧНИК"
#Region "*ПЕРЕМЕЩЕНИЕ точки оси сети"

    ''' <summary>
    ''' The neighbours (indexTrb - 1 and indexTrb + 1) that exist are read before anything else.
    ''' Right = False moves the start vertex of segment
    ''' indexTrb; Right = True moves its end vertex.
    ''' </summary>
    Private Sub MOVE_PLAN_PNT(ByVal trs As Trassa, ByVal indexTrb As Integer, _
                              ByVal Dist_DX As Double, ByVal Right As Boolean)

        '
        Dim IndexPos As Integer
        Dim Pplan As piket
        Dim Ltmp As Double = 0
        Dim i As Integer = 0
        ' The segment at indexTrb goes into buffer 2 or buffer 1, depending on which of its
        ' vertices moves.
        Dim Trub_Cur As psm_knl.psm_kernel.Communic = trs.Trubs(indexTrb)
        ' Slopes of the moved segment and each existing neighbour are kept before the vertex changes.
        psm_Vars.Buf_Communic_old_Uklon_master = trs.Trubs(indexTrb).func_Uklon
        If indexTrb > 0 Then psm_Vars.Buf_Communic_old_Uklon_LF = trs.Trubs(indexTrb - 1).func_Uklon
        If indexTrb + 1 < trs.Trubs.Count Then psm_Vars.Buf_Communic_old_Uklon_RT = trs.Trubs(indexTrb + 1).func_Uklon
        '
        If Right = False Then
            ' The two buffers hold the segments that share the moved vertex, left one first. This
            ' branch reads Trubs(indexTrb - 1) directly, so it needs indexTrb of 1 or more. The
            ' Else branch needs a segment at indexTrb + 1.
            psm_Vars.Buf_Communic1 = trs.Trubs(indexTrb - 1).XmlToString
            psm_Vars.Buf_Communic1_Index = indexTrb - 1
            psm_Vars.Buf_Communic2 = Trub_Cur.XmlToString
            psm_Vars.Buf_Communic2_Index = indexTrb
        Else
            psm_Vars.Buf_Communic1 = Trub_Cur.XmlToString
            psm_Vars.Buf_Communic1_Index = indexTrb
            psm_Vars.Buf_Communic2 = trs.Trubs(indexTrb + 1).XmlToString
            psm_Vars.Buf_Communic2_Index = indexTrb + 1
        End If
        '
        ' 1-ый этап - поиск P
        '
        Pplan = Nothing
        ' Ltmp becomes the chainage of the moved vertex. For a start vertex the loop adds elements
        ' 0 to indexTrb - 1; for an end vertex it also adds element indexTrb. With lengths 10, 20,
        ' 30 and indexTrb = 1, Ltmp is 10 for Right = False and 30 for Right = True.
        With trs.AXE
            .Reset()
            Do While .MoveNext
                If Right = False Then
                    If i = indexTrb Then
                        Exit Do
                    End If
                Else
                    If i = indexTrb + 1 Then
                        Exit Do
                    End If
                End If

                Ltmp = Ltmp + .Current.Len(Nothing)
                i = i + 1
            Loop
        End With
        '
        ' 1. Find в плане
        '
        Dim stvalue As String = Math.Abs((Math.Round(Dist_DX, 2))).ToString
        Dim mvalue As Double
        ' Each case checks the segment that shrinks. mvalue is that segment's span, base.x minus
        ' x. Moving a start vertex left shrinks the left neighbour, and moving it right shrinks
        ' the segment itself; an end vertex works the other way round. The move is refused if
        ' under 0.01 would remain: with mvalue 5 and Dist_DX -4.995, lend is 0.005. A Dist_DX of 0
        ' skips every check.
        If Right = False Then
            If Dist_DX < 0 Then
                mvalue = trs.Trubs(indexTrb - 1).AXE.base.x - (trs.Trubs(indexTrb - 1).AXE).x
                Dim lend As Double = mvalue - Math.Abs(Dist_DX)
                If lend < 0.01 Then
                    Call psm_Msg_Box("Не могу переместить точку слева влево на " & stvalue & " м.", , "ПС Профиль")
                    ' Jumps past the move, so the move flags are still cleared after a refusal.
                    GoTo ResetMoveFlags
                End If
            ElseIf Dist_DX > 0 Then
                mvalue = trs.Trubs(indexTrb).AXE.base.x - (trs.Trubs(indexTrb).AXE).x
                Dim lend As Double = mvalue - Math.Abs(Dist_DX)
                If lend < 0.01 Then
                    Call psm_Msg_Box("Не могу переместить точку слева вправо на " & stvalue & " м.", , "ПС Профиль")
                    GoTo ResetMoveFlags
                End If
            End If
        Else
            If Dist_DX > 0 Then
                mvalue = trs.Trubs(indexTrb + 1).AXE.base.x - (trs.Trubs(indexTrb + 1).AXE).x
                Dim lend As Double = mvalue - Math.Abs(Dist_DX)
                If lend < 0.01 Then
                    Call psm_Msg_Box("Не могу переместить точку справа вправо на " & stvalue & " м.", , "ПС Профиль")
                    GoTo ResetMoveFlags
                End If
            ElseIf Dist_DX < 0 Then
                mvalue = trs.Trubs(indexTrb).AXE.base.x - (trs.Trubs(indexTrb).AXE).x
                Dim lend As Double = mvalue - Math.Abs(Dist_DX)
                If lend < 0.01 Then
                    Call psm_Msg_Box("Не могу переместить точку справа влево на " & stvalue & " м.", , "ПС Профиль")
                    GoTo ResetMoveFlags
                End If
            End If
        End If
        '
        Pplan = psm_User.functions.GetPlanPos(IndexPos, _
                                  (New piket((Ltmp + Dist_DX) * trs.ms.x, _
                                  0, Nothing, Nothing, Nothing, Nothing, _
                                  "")))

        '
        If Not Pplan Is Nothing Then
            '
            Dim indTs As Integer = IIf(Right = False, indexTrb, indexTrb + 1)
            psm_acad_Global.ObjAcfNet.acadnet_primitive_setCoordPolyline(trs.AXE.ID, indTs, Pplan)
            '
            Call COMM_REFRESH_PROFIL(False)
            trs.SaveLocal_Data_Segments(False, False)
            Trub_Cur = Nothing
        Else
            Call psm_Msg_Box("Точка на оси сети в плане не найдена!" & vbNewLine & _
                             "Возможно участок в профиле не соответсвует участку в плане.", , "ПС Профиль")
        End If
' Reached after a success, a refusal or a point that is not found, so both move flags are always
' cleared.
ResetMoveFlags:
        psm_Vars.Buf_Communic_As_moveLeft = False
        psm_Vars.Buf_Communic_As_moveRight = False

    End Sub
#End Region
#Region "*ВСТАВКА точки оси сети"
    ''' <summary>
    ''' index = -1 means the picked point matched no segment, and the insert is then refused with a
    ''' message. A locked segment is refused before anything is buffered. Callers that insert
    ''' several points can pass withRefreshProfil = False and refresh once at the end.
    ''' </summary>
    Public Sub INSERT_PLAN_PNT(ByRef trs As Trassa, ByVal index As Integer, ByVal Pplan As piket, Optional ByVal withRefreshProfil As Boolean = True)

        If (Not Pplan Is Nothing) And (Not index = -1) Then
            If trs.Trubs(index).isLock = True Then
                Call psm_Msg_Box("Участок защищен от записи!", , "ПС Профиль")
                Exit Sub
            End If
            psm_Vars.Buf_Communic1 = trs.Trubs(index).XmlToString
            psm_Vars.Buf_Communic1_Index = index
            ' The flags are read from psm_Vars.ActiveTrassa, not from trs; when called from
            ' InsPntPlan_Click both are the same object.
            Dim LColViss As Boolean = psm_Vars.ActiveTrassa.Trubs(index).LColVis
            Dim RColViss As Boolean = psm_Vars.ActiveTrassa.Trubs(index).RColVis
            '
            If psm_acad_Global.ObjAcCmd.COMM_PLAN_AXE_INSERT_PNT(index + 1, Pplan, trs) Then
                '
                trs.UpdateDataComms()
                ' The new vertex between index and index + 1 gets no manholes unless the "with
                ' manhole" button was used. The outer ends get their original left and right flags
                ' back. They are saved before the refresh, which reads the pipes back.
                If insertWithCol = False Then
                    psm_Vars.ActiveTrassa.Trubs(index).RColVis = False
                    psm_Vars.ActiveTrassa.Trubs(index + 1).LColVis = False
                End If
                psm_Vars.ActiveTrassa.Trubs(index).LColVis = LColViss
                psm_Vars.ActiveTrassa.Trubs(index + 1).RColVis = RColViss
                trs.SaveLocal_Data_Segments(False, False)
                If withRefreshProfil Then Call COMM_REFRESH_PROFIL(False)
            End If
        Else
            Call psm_Msg_Box("Вставка точки отменена, т.к. участок профиля не соответствует участку сети в плане." & vbNewLine & _
                         "Необходимо выполнить команду ""Пересчитать (обновить) профиль""" & vbNewLine & _
                         "(кнопка на панели команд профиля).", , "ПС Профиль")
        End If

    End Sub

    ''' <summary>
    ''' Both buttons share this handler; insertWithCol is True only for the button whose Tag equals
    ''' 1.
    ''' </summary>
    Private Sub InsPntPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsPntPlan.Click, tbInPlan_withoutColodec.Click
        '
        insertWithCol = CType(sender, ToolStripButton).Tag = 1
        '
        Call TIMER_SET(False)
        Me.Hide()
        '
        Dim iPlanTrassa As Integer = -1
        Dim Pplan As piket
        ' iPlanTrassa starts at -1 and receives the picked segment's index, which INSERT_PLAN_PNT
        ' checks against -1.
        Pplan = psm_acad_Global.ObjAcCmd.COMM_SELECT_POINT_TRASSA(psm_Vars.ActiveTrassa, iPlanTrassa)
        If Not Pplan Is Nothing Then
            Call INSERT_PLAN_PNT(psm_Vars.ActiveTrassa, iPlanTrassa, Pplan, True)
        End If
        Me.Show()
        '
        Call TIMER_SET(True)


    End Sub

#End Region
#End Region
#Region "*ОПОРЫ"
    ''' <summary>
    ''' On the first use the support gets the default sizes 1200 and 600. After that, BufLastPov
    ''' carries the previous support's height, length, count and spacing forward. FrmEdit is shown
    ''' modeless, so the values the user edits in the grid are read back after the axis pick.
    ''' </summary>
    Private Sub tb_opora_add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_opora_add.Click
        '
        Call TIMER_SET(False)
        '
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_PLAN_OPORA_ADD)
        '
        Me.Hide()
        Dim op As ObjPoverh
        Dim opName As String
        Dim opL, opH As Integer
        '
        opName = "Опора"
        opH = 120 * 10
        opL = 60 * 10
        If Not BufLastPov Is Nothing Then
            opH = BufLastPov.opH
            opL = BufLastPov.opL
        End If
        op = New ObjPoverh(opName, opH, opL, "")
        op.opCreateble = True
        If Not BufLastPov Is Nothing Then
            op.opCountCreate = BufLastPov.opCountCreate
            op.opDist = BufLastPov.opDist
        End If
        '
        Dim FrmPS As New FrmEdit
        FrmPS.PropObj.SelectedObject = op
        FrmPS.Show()
        FrmPS.Location = LastLocationForm
        Dim trs As psm_knl.psm_kernel.Trassa = psm_acad_Global.ObjAcCmd.COMM_GET_AXE_TRASSA()
        If trs Is Nothing Then
            Call psm_Msg_Box("Ось сети не указана или указанный примитив не является осью проектируемой сети.", , "ПС Профиль")
        Else
            '
            Dim op_for_many As ObjPoverh = CType(FrmPS.PropObj.SelectedObject, ObjPoverh)
            ' Any mode except manual placement from a given point is automatic. Among the
            ' automatic modes, the third argument is True only for the mode covering the whole
            ' network.
            Dim flmany As Boolean = Not op_for_many.opMode = "Вручную, от заданной точки"
            '
            If Not trs.IsNapor() Then
                Call psm_Msg_Box("Тип сети не соотв. типу для возможности расстановки опор.", , "ПС Профиль")
            ElseIf flmany Then
                Call psm_acad_Global.ObjAcCmd.COMM_ADD_OPORA_AUTO_ALL(trs, FrmPS.PropObj.SelectedObject, (op_for_many.opMode = "По всей сети"))
            Else
                Dim BoolRepeat As Boolean = False
                ' Manual mode calls COMM_ADD_OPORA again for as long as it returns True, so
                ' several supports can be placed in one command.
                Do
                    BoolRepeat = psm_acad_Global.ObjAcCmd.COMM_ADD_OPORA(trs, FrmPS.PropObj.SelectedObject)
                Loop While BoolRepeat
            End If
        End If
        ' Runs even when no axis was picked: the grid's object becomes the next default and the
        ' editor is disposed; any exception here is ignored.
        Try
            BufLastPov = CType(FrmPS.PropObj.SelectedObject, ObjPoverh)
            FrmPS.Visible = False
            FrmPS.Dispose()
            FrmPS = Nothing
        Catch Exp As Exception
        End Try
        Me.Show()
        '
        Call TIMER_SET(True)

    End Sub
#End Region
#Region "*SLOT"

#Region "КОПИРОВАНИЕ"

    Private Sub tbTrbCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTrbCopy.Click
        Dim SourceSec As String = ""
        ' SourceSec receives the text listed in the import prompt; the prompt appears only when
        ' the returned collection is not empty.
        Dim ColSec As SecUserCollection = functions.Get_remote_secFrom_trassa(psm_Vars.ActiveTrassa, SourceSec)
        If ColSec.Count > 0 Then
            Dim rezult As MsgBoxResult = _
            psm_Msg_Box("Сеть имеет поперечные сечения, которых нет в вашей базе данных." & _
                        vbNewLine & "Хотите импортировать сечения?" & _
                         vbNewLine & "Перечень импортируемых сечений: " & _
                         vbNewLine & SourceSec & "?", MsgBoxStyle.YesNo, "ПС Профиль")
            If rezult = MsgBoxResult.Yes Then
                Dim i As Integer
                For i = 0 To ColSec.Count - 1
                Next
            End If
        End If
        '
        Call BASE_COMM_PANEL_PROFIL_INIT(sender)
        '
        tbTrbCopy.Checked = Not tbTrbCopy.Checked
        ' The button toggles copy mode: checking it starts a selection, and unchecking it resets
        ' copy mode and clears the selection.
        If tbTrbCopy.Checked Then
            Call psm_CopyTrb_Start()
        Else
            '
            Call psm_CopyTrb_Reset(True)
        End If
    End Sub
    ''' <summary>
    ''' Shows the selection hint, enables user selection and clears any previous selection.
    ''' </summary>
    Private Sub psm_CopyTrb_Start()
        '
        L_Spec.Visible = tbTrbCopy.Checked
        L_Spec.Text = "Выберите копируемый участок сети"
        FL_USER_SELECT = tbTrbCopy.Checked
        '
        psm_SelectionObj_Reset()

    End Sub
    ''' <summary>
    ''' Exceptions from ResetSelected are ignored, so the rest of the reset still runs. User
    ''' selection stays on while tbSelected is checked, because that mode uses the same flag. The
    ''' copy buffers are cleared, with -1 meaning no diameter.
    ''' </summary>
    Private Sub psm_CopyTrb_Reset(ByVal flresetsel As Boolean)
        Try
            If flresetsel Then
                '
                ActiveTrassa.ResetSelected()
            End If
        Catch Exp As Exception
        End Try
        If tbSelected.Checked = False Then
            FL_USER_SELECT = False
        End If
        tbTrbCopy.Checked = False
        CanCopyTrb = False
        psm_Vars.Trub_copySec = Nothing
        psm_Vars.Trub_copyDia = -1
        Call Picture_Selector_ResetSourceForCopy()
        Call Picture_Selector_ResetBufferFlag()

    End Sub
#End Region

#Region "ПОЗИЦИОННАЯ схема"
    Private Sub TbAdd_posTrassa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbposTrassa_Add.Click
        Call TIMER_SET(False)
        Me.Hide()
        ' The statistic is recorded before the positional-axis command runs.
        Call psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_PROFIL_SET_AXE_POS)
        Call psm_acad_Global.ObjAcCmd.COMM_ADD_POS_TRASSA()
        Me.Show()
        Call TIMER_SET(True)
    End Sub

#End Region
#Region "СЛОЙ"
    ''' <summary>
    ''' Unchecks all four layer buttons, so each layer handler leaves exactly one checked.
    ''' </summary>
    Private Sub Reset_Sloy()
        '
        SloyTECH.Checked = False
        SloyPos.Checked = False
        SloyGEOL.Checked = False
        SloyGEOD.Checked = False
        '
    End Sub
    ''' <summary>
    ''' Does nothing without an active network. The panel is initialised as if the refresh button
    ''' had been pressed, then the profile is fully recalculated.
    ''' </summary>
    Private Sub RECALC_PROFIL()
        '
        If ActiveTrassa Is Nothing Then Exit Sub
        '
        Call BASE_COMM_PANEL_PROFIL_INIT(tbprofil_refresh)
        Call COMM_REFRESH_PROFIL(True)
        '
    End Sub
    ''' <summary>
    ''' Sets isLock on every segment; INSERT_PLAN_PNT refuses any segment left locked.
    ''' </summary>
    Private Sub SetISLOckAll(ByVal val As Boolean)
        If ActiveTrassa Is Nothing Then Exit Sub
        '
        With ActiveTrassa.Trubs
            Dim i As Integer
            For i = 0 To .Count - 1
                .Item(i).isLock = val
            Next
        End With
    End Sub
    ''' <summary>
    ''' Every layer handler follows the same order: uncheck all, check one, recalculate, then unlock
    ''' every segment.
    ''' </summary>
    Private Sub SloyTECH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SloyTECH.Click
        Call Reset_Sloy()
        SloyTECH.Checked = True
        Call RECALC_PROFIL()
        Call SetISLOckAll(False)
        '
    End Sub

    ''' <summary>
    ''' The POS layer: the profile calculation then also calculates the POS volumes.
    ''' </summary>
    Private Sub SloyPos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SloyPos.Click
        Call Reset_Sloy()
        SloyPos.Checked = True
        Call RECALC_PROFIL()
        Call SetISLOckAll(False)
        '
    End Sub


    Private Sub SloyGEOL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SloyGEOL.Click
        Call Reset_Sloy()
        SloyGEOL.Checked = True
        Call RECALC_PROFIL()
        Call SetISLOckAll(False)
        '
    End Sub

    Private Sub SloyGEOD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SloyGEOD.Click
        Call Reset_Sloy()
        SloyGEOD.Checked = True
        Call RECALC_PROFIL()
        Call SetISLOckAll(False)
        '
    End Sub

#End Region

    Private Sub mnuAdd_stamp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd_stamp.Click
        '
    End Sub

#Region "intet"
    ''' <summary>
    ''' Restarts the timer that the matching MouseDown stopped, so the timer pauses while a grid
    ''' mouse button is held down.
    ''' </summary>
    Private Sub PropObj_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PropObj.MouseUp
        Call TIMER_SET(True)
    End Sub

    Private Sub PropObj_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PropObj.MouseDown
        Call TIMER_SET(False)
    End Sub
#End Region
#Region "РАНБОКС"


    Private Sub tbMoveToProfil_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMoveToProfil.Click
        '
        tbMoveToProfil.Checked = Not tbMoveToProfil.Checked
    End Sub
    ''' <summary>
    ''' The wizard is modal, so the main form stays hidden until it closes.
    ''' </summary>
    Private Sub WizLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizLoad.Click
        Call Me.Hide()
        Dim frmWiz = New FrmWizData()
        frmWiz.ShowDialog()
        frmWiz.Dispose()
        Call Me.Show()
        '
    End Sub
#End Region

    ''' <summary>
    ''' Text from 1 to 1999 becomes the redraw interval in milliseconds: "250" gives 250. "0",
    ''' "5000" or non-numeric text leaves the interval unchanged, and a CInt failure is ignored.
    ''' </summary>
    Private Sub TIT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIT.TextChanged
        Try
            Dim i As Integer = CInt(CType(sender, ToolStripTextBox).Text)
            '
            If i > 0 And i < 2000 Then TmrRedraw.Interval = i
        Catch Exp As Exception
        End Try


    End Sub
    ''' <summary>
    ''' The timer turns itself off first, so the auto-load runs once. Colours are applied only once
    ''' settings exist, and AUTO_LOAD runs before the view options are loaded.
    ''' </summary>
    Private Sub TmrAutoLoad_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrAutoLoad.Tick
        '
        If Not psmSettings Is Nothing Then
            L_Spec.BackColor = psmSettings.foneBackColor
            L_Spec.ForeColor = psm_function_system.Fore_BW_Color
        End If
        TmrAutoLoad.Enabled = False
        Call AUTO_LOAD()
        Call LoadOptionView()
        Call LoadOptionViewPLan()

    End Sub

    Private Sub ToolStripButton11_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_Hide_All_cols.Click
        Try
            ' Manholes are hidden only for water supply, trough drainage and pressure sewer
            ' networks; other types are left unchanged. Any exception, such as no active network,
            ' is ignored.
            Dim flChanged As Boolean = ActiveTrassa.TypeComm = "Водопровод" Or ActiveTrassa.TypeComm = "Лотковый водосбор" Or ActiveTrassa.TypeComm = "Напорная канализация"
            If flChanged Then
                With ActiveTrassa.Trubs
                    Dim i As Integer
                    For i = 0 To .Count - 1
                        .Item(i).LColVis = False
                        .Item(i).RColVis = False
                    Next
                End With
                Call ActiveTrassa.SaveLocal_Data_Segments(True, True)
            End If
        Catch Exp As Exception

        End Try
    End Sub


    Private Sub pBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBox.Click
        Try
            If EditLeft.CanFocus Then
                EditLeft.Focus()
            End If
        Catch Exp As Exception
        End Try
        '
        If ActiveTrassa Is Nothing Then Exit Sub
        Try
            ' A pending left ground marker takes precedence: its y becomes the left manhole's
            ' ground level. Otherwise a right marker sets the right level, and either change is
            ' saved at once.
            If Not L_Find_PntColZemMarker Is Nothing Then
                Find_Edit_TrbByCol.L_SelectZemValForColodec = L_Find_PntColZemMarker.y
                Call ActiveTrassa.SaveLocal_Data_Segments(True, True)
            ElseIf Not R_Find_PntColZemMarker Is Nothing Then
                Find_Edit_TrbByCol.R_SelectZemValForColodec = R_Find_PntColZemMarker.y
                Call ActiveTrassa.SaveLocal_Data_Segments(True, True)
            End If
        Catch er As Exception

        End Try
    End Sub


    Private Sub setArchInterval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles setArchInterval.Click
        ' An index of -1 or below means no design solution is active; otherwise the settings form
        ' opens modeless, owned by this form.
        If psm_Vars.ActiveTrassaIndex <= -1 Then
            Call psm_Msg_Box("Нет активного проектного решения проектируемой сети." & vbNewLine & _
                       "Выберите в списке проектное решение.", , "ПС Профиль")
            Exit Sub
        End If
        Dim Fr As New FrmArchSett
        Call Fr.Show(Me)
    End Sub

#End Region
End Class
