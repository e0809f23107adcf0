' Drives the main form's cross-section choice panel. The user filters sections from the local
' library (psm_lib) and the remote library (psm_lib_remote) by type TP and a Dmin–Dmax range,
' picks one from SecNames, and OK applies it to a target chosen by the flag fields: the trassa
' default, the selected pipes, or one or both ends of the edited pipe. OK and Cancel both end with
' SetStatusConrol(False), which restores the trassa index buffered by an earlier
' SetStatusConrol(True) and re-enables the other categories. Two drawing helpers show a vertical
' offset label and a dimension line.
Imports System.Drawing.Drawing2D
Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Target flags read by OK_Button_Click: ForTruba applies the chosen section to the selected
    ''' pipes, and ForDefault stores it as the trassa default. SetStatusConrol(False) clears both.
    ''' </summary>
    Dim FlStrartSecSelExistForTruba,
        FlStrartSecSelExistForDefault As Boolean
    ''' <summary>
    ''' Edit-mode flags for the edited pipe. All and Left work on SecL / prSecSt, and Right works on
    ''' SecR / prSecEn. Any of them set makes EditSec true. SetStatusConrol(False) does not clear
    ''' them.
    ''' </summary>
    Dim FlStrartSecSelEditAll,
        FlStrartSecSelEditLeft,
        FlStrartSecSelEditRight As Boolean

    ''' <summary>
    ''' Draws only while a project object is selected and movable. It draws two 17 px ticks
    ''' leftwards at the grab point's Y and the current mouse Y, then joins them with a thin
    ''' vertical line. For example, with PntGetMouse.X = 100, the ticks span 100 to 83, and OFSet \
    ''' 2 = -8 puts the line at X 92.
    ''' </summary>
    Private Sub Picture_Project_DrawDY(gr As Graphics)
        If SelectPrObject IsNot Nothing And CanMovePrObj Then
            Dim OFSet As Integer = -17

            psm_function_system.SetPen(Color.DarkGray, 3.0)


            gr.DrawLine(psm_Vars.global_BlackPen, PntGetMouse.X, PntGetMouse.Y, PntGetMouse.X + OFSet, PntGetMouse.Y)
            gr.DrawLine(psm_Vars.global_BlackPen, PntGetMouse.X, PntMouse.Y, PntGetMouse.X + OFSet, PntMouse.Y)

            psm_function_system.SetPen(Color.DarkGray, 1.0)
            gr.DrawLine(psm_Vars.global_BlackPen, PntGetMouse.X + OFSet \ 2, PntGetMouse.Y, PntGetMouse.X + OFSet \ 2, PntMouse.Y)

            ' Negating DY_move shows upward movement as positive. The comma swap keeps a dot
            ' decimal separator on comma locales, so 1.5 gives "-1.50".
            Dim Str_DY As String = Replace(Format(-DY_move, "#0.00"), ",", ".")
            Dim ST_DY As SizeF = gr.MeasureString(Str_DY, BF.Font)
            Dim IK_px As Integer = IIf(DY_move > 0, 1, -1)
            ' Right-aligns the label 3 px left of the vertical line (X + -8.5) and 3 px above the
            ' grab point.
            Dim XST As Single = PntGetMouse.X + OFSet / 2 - ST_DY.Width - 3
            Dim YST As Single = PntGetMouse.Y - ST_DY.Height - 3
            gr.DrawString(Str_DY, BF.Font, psm_function_system.Fore_BW_Brush(), XST, YST)

        End If

    End Sub
    ''' <summary>
    ''' Draws a semi-transparent green dimension line between p1 and p2 in drawing units, with end
    ''' ticks of half-length h1 = 0.01. For a horizontal dimension (vert False) where p1.y equals
    ''' p2.y, each tick spans y+0.01 to y-0.01 at its own X.
    ''' </summary>
    Private Sub Picture_Size_Draw(p1 As psm_Kernel.piket, p2 As psm_Kernel.piket, gr As Graphics, vert As Boolean)
        psm_function_system.SetPen(Color.FromArgb(180, Color.Green), 3)
        Dim h1 As Double = 0.01
        _DrawLine(p1.x, p1.y, p2.x, p2.y, 0, gr, psm_Vars.global_BlackPen, False, False, Nothing)
        If vert Then
            _DrawLine(p1.x - h1, p1.y, p1.x + h1, p1.y, 0, gr, psm_Vars.global_BlackPen, False, False, Nothing)
            _DrawLine(p2.x - h1, p2.y, p2.x + h1, p2.y, 0, gr, psm_Vars.global_BlackPen, False, False, Nothing)
        Else
            _DrawLine(p1.x, p1.y + h1, p1.x, p2.y - h1, 0, gr, psm_Vars.global_BlackPen, False, False, Nothing)
            _DrawLine(p2.x, p1.y + h1, p2.x, p2.y - h1, 0, gr, psm_Vars.global_BlackPen, False, False, Nothing)
        End If
    End Sub

    Private Sub Set_SecControl(flag As Boolean)

        GRB_DIA.Visible = flag
        Tool_Sec.Visible = flag

    End Sub
    ''' <summary>
    ''' flag True puts the form into section-choice mode and flag False leaves it. Calls must pair
    ''' True then False, because the False branch restores ActiveTrassaIndex from
    ''' BuffActiveIndexTrassa, which only the True branch fills.
    ''' </summary>
    Private Sub SetStatusConrol(flag As Boolean)

        Cat_Solutions.Enabled = Not flag
        Cat_loaders.Enabled = Not flag
        Cat_DataBase.Enabled = Not flag
        Cat_Plans.Enabled = Not flag
        Cat_Shapes.Enabled = Not flag
        Cat_Settings.Enabled = Not flag
        Cat_Secs.Enabled = Not flag
        UPDATE_CATEGORY_DATA(Cat_Secs.Tag)

        ' EditSec is recomputed here from the edit flags. SelectSecfromFilerList reads it later to
        ' decide between showing the edited section and searching the library.
        EditSec = FlStrartSecSelEditAll Or FlStrartSecSelEditLeft Or FlStrartSecSelEditRight
        PropObj.Enabled = Not flag Or EditSec


        ToolPlan.Enabled = Not flag
        ToolProfil.Enabled = Not flag

        SecNames.Enabled = Not EditSec
        If EditSec Then
            psm_Vars.ActiveSecIndex = -1
            ' Errors from GetEditTrub, for example when no pipe is being edited, are swallowed.
            ' When Right and All are both set, All wins and prSecSt is shown.
            Try
                If FlStrartSecSelEditLeft Then PropObj.SelectedObject = GetEditTrub.prSecSt
                If FlStrartSecSelEditRight Then PropObj.SelectedObject = GetEditTrub.prSecEn
                If FlStrartSecSelEditAll Then PropObj.SelectedObject = GetEditTrub.prSecSt
            Catch ex As Exception
            End Try
        End If
        If Not flag Then
            psm_Vars.ActiveSecIndex = -1

        End If

        If flag Then
            BuffActiveIndexTrassa = psm_Vars.ActiveTrassaIndex
            psm_Vars.ActiveTrassaIndex = -1
        Else
            psm_Vars.ActiveTrassaIndex = BuffActiveIndexTrassa
            PropObj.SelectedObject = psm_User.functions.ActiveTrassaE
            ' The profile caption is built only after the trassa index has been restored.
            tabImage.Text = "Профиль: " & psm_Vars.ActiveTrassa.SolutionName & "  "
        End If
        If Not flag Then
            FlStrartSecSelExistForTruba = flag
            FlStrartSecSelExistForDefault = flag
        End If
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles SecOK.Click
        Dim ss As Boolean = False
        ' The selection came from the remote library when the selected node's parent caption
        ' contains the templates label. A missing node or parent throws and leaves ss False. A
        ' remote pick is first moved into the local library via COMM_SEC_MOVE.
        Try
            ss = psm_sys.Str_FindSubStr(dTree.SelectedNode.Parent.Text, "Шаблоны поперечников", True, 0)
        Catch ex As Exception
        End Try
        If ss Then psm_User.functions.COMM_SEC_MOVE(psm_Vars.psm_lib_remote, psm_Vars.psm_lib, "", True)

        GRB_DIA.Visible = False
        Tool_Sec.Visible = False

        ' Fl_SetSec stays True while the chosen section is written out and is reset at the end of
        ' this handler.
        psm_Vars.Fl_SetSec = True
        If GetEditTrub.IsChangetypeSec(psm_Vars.uActiveSec) Then GetEditTrub.TrbTypeProkl = ""

        If FlStrartSecSelExistForDefault Then
            psm_Vars.ActiveTrassa.prdefSec = psm_User.functions.Usec_Copy(psm_Vars.uActiveSec)
            psm_acad_Global.ObjAcfNet.acadnet_Project_Xrec_DefaultSec_Rewrite(psm_Vars.ActiveTrassa)
        End If

        ' Each selected pipe gets a separate Usec_Copy result for its start and end section, and
        ' its DHLeft and DHRight are reset to 0. The segments are saved once after the loop.
        If FlStrartSecSelExistForTruba Then
            Dim i As Integer
            For i = 0 To psm_Vars.ActiveTrassa.Trubs.Count - 1
                If psm_Vars.ActiveTrassa.Trubs.Item(i).Selected Then
                    psm_Vars.ActiveTrassa.Trubs.Item(i).prSecSt = psm_User.functions.Usec_Copy(psm_Vars.uActiveSec)
                    psm_Vars.ActiveTrassa.Trubs.Item(i).prSecEn = psm_User.functions.Usec_Copy(psm_Vars.uActiveSec)
                    psm_Vars.ActiveTrassa.Trubs.Item(i).DHLeft = 0
                    psm_Vars.ActiveTrassa.Trubs.Item(i).DHRight = 0

                End If
            Next i
            psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
        End If

        If FlStrartSecSelEditLeft Or FlStrartSecSelEditRight Or FlStrartSecSelEditAll Then
            ' In "all" edit mode only prSecSt was edited through SecL, so the end section is made
            ' from it before saving.
            If FlStrartSecSelEditAll Then GetEditTrub.prSecEn = psm_User.functions.Usec_Copy(GetEditTrub.prSecSt)

            psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
        End If

        ' Cleanup is the same as in Cancel_Button_Click, except OK also resets Fl_SetSec.
        SetStatusConrol(False)
        psm_Vars.ActiveTrassa.ResetSelected()
        SecL = Nothing
        SecR = Nothing
        psm_Vars.Fl_SetSec = False

        If planShow.Checked Then PlanVisible(True)
        CAT_SELECT("Проектные решения", True)
        SelectNodeActiveTrassa()
        psm_Vars.callSelectSecForTruba = False
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles SecCancel.Click

        GRB_DIA.Visible = False
        Tool_Sec.Visible = False

        SetStatusConrol(False)
        psm_Vars.ActiveTrassa.ResetSelected()
        SecL = Nothing
        SecR = Nothing

        If planShow.Checked Then PlanVisible(True)
        psm_Vars.callSelectSecForTruba = False
        CAT_SELECT("Проектные решения", True)
        SelectNodeActiveTrassa()
    End Sub



    ''' <summary>
    ''' Makes the four type buttons act as a radio group. A hidden sender is still checked, but
    ''' filtering is skipped.
    ''' </summary>
    Private Sub rbGr_CheckedChanged(sender As Object, e As EventArgs) Handles sec_bk.Click, sec_kan.Click, sec_kan_op.Click, sec_FBS.Click


        sec_bk.Checked = False
        sec_kan.Checked = False
        sec_kan_op.Checked = False
        sec_FBS.Checked = False
        DirectCast(sender, ToolStripButton).Checked = True

        If Not DirectCast(sender, ToolStripButton).Visible Then Exit Sub

        TP = DirectCast(sender, ToolStripButton).Tag
        ' SelectSecFiletr clears SecNames on each call, so after the second call the list holds
        ' the remote matches, while both tree branches are refilled.
        SelectSecFiletr(False)
        SelectSecFiletr(True)

    End Sub

    ''' <summary>
    ''' Fills the library's tree branch and the SecNames list with the sections of type TP within
    ''' Dmin..Dmax. The branch caption shows "[shown of total]". Setting SelectedIndex to 0 raises
    ''' SecNames_SelectedIndexChanged, which loads the first match.
    ''' </summary>
    Private Sub SelectSecFiletr(isRemote As Boolean)
        SecNames.Items.Clear()
        Dim TCollSec As Collection
        Dim i As Integer
        Dim trKey As String = IIf(isRemote, "SEC_KEY_REMOTE", "SEC_KEY")
        Dim [lib] = IIf(isRemote, psm_Vars.psm_lib_remote, psm_Vars.psm_lib)
        Dim Tnod As TreeNode = dTree.Nodes.Item(trKey)


        i = SecSelect_TCount
        TCollSec = [lib].Secs.SelectFrom(TP, i, Dmin, Dmax)
        Try
            Tnod.Nodes.Clear()
        Catch ex As Exception
        End Try

        If TCollSec IsNot Nothing Then

            Dim Tnode As TreeNode
            Dim U As psm_uni_Sec.psm_Universal_Sec
            ' The Collection returned by SelectFrom is 1-based, so the loop runs from 1 to Count.
            For i = 1 To TCollSec.Count
                U = TCollSec.Item(i)

                SecNames.Items.Add(U.Name)
                Try
                    ' Keyed by the position in lib.Secs, as COMM_RELOAD_SEC_TREE keys the tree.
                    Tnode = Tnod.Nodes.Add(CType([lib].Secs, IList).IndexOf(U).ToString, U.Name, "sec.bmp", "sec.bmp")
                    psm_User.functions.SetNodeImage(Tnode, "sec.bmp")
                Catch ex As Exception
                End Try
            Next i
        End If
        Try
            Tnod.Text = IIf(isRemote, "Шаблоны поперечников", "Поперечники проекта") & "[" & SecNames.Items.Count & " из " & [lib].Secs.Count & "]"
        Catch ex As Exception

        End Try
        If SecNames.Items.Count > 0 Then
            SecNames.SelectedIndex = 0
            Try
                ' Selects the first child of the tree's first root node, which is not necessarily
                ' Tnod. If there is none, OK is disabled.
                Dim t As TreeNode = dTree.Nodes.Item(0)
                dTree.SelectedNode = t.Nodes.Item(0)
            Catch ex As Exception
                SecOK.Enabled = False
            End Try
        Else
            psm_Vars.ActiveSecIndex = -1
            Picture_Sys_Draw_Clear()
        End If
        SecCancel.Enabled = SecNames.SelectedIndex <> -1
    End Sub


    ''' <summary>
    ''' All is checked before Right, so when both are set SecL is returned. With no edit flag set
    ''' the result is Nothing.
    ''' </summary>
    Private Function GetSec_EditTrb() As psm_uni_Sec.psm_Universal_Sec
        If FlStrartSecSelEditAll Or FlStrartSecSelEditLeft Then
            Return SecL
        ElseIf FlStrartSecSelEditRight Then
            Return SecR
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Outside edit mode, it scans lib.Secs from index 0 and takes the first section whose name
    ''' matches the list text under Str_FindSubStr mode 3. ActiveSecIndex becomes that 0-based
    ''' index. With no match, only the reset done by ResetActiveAllIndex remains.
    ''' </summary>
    Private Sub SelectSecfromFilerList(sender As Object, IsRemote As Boolean)   'выбор конкретного сечения из списка
        ResetActiveAllIndex(True)
        If EditSec Then
            PropObj.SelectedObject = GetSec_EditTrb()
            SecOK.Enabled = True
        Else
            If Not DirectCast(sender, ListBox).Visible Then Exit Sub
            Try
                ' A list with no selection makes SelectedItem Nothing, so ToString throws, and the
                ' Catch ends the method without a change.
                Dim SecName As String = DirectCast(sender, ListBox).SelectedItem.ToString
                Dim [lib] As Object = IIf(IsRemote, psm_Vars.psm_lib_remote, psm_Vars.psm_lib)
                With [lib].Secs

                    For i As Integer = 0 To .Count - 1
                        Dim U As psm_uni_Sec.psm_Universal_Sec = .Item(i)
                        If psm_sys.Str_FindSubStr(U.Name, SecName, True, 3) Then
                            psm_Vars.uActiveSec = .Item(i)

                            PropObj.SelectedObject = psm_Vars.uActiveSec

                            SecOK.Enabled = True
                            psm_Vars.ActiveSecIndex = i

                            tabImage.Text = "Сечение: " & U.Name & "  "

                            TmrRedraw.Enabled = True
                            Picture_Draw_Fit_All(IsRemote)
                            Exit Sub
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub SecNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SecNames.SelectedIndexChanged  'выбор конкретного сечения из списка
        Try
            ' A root node or no selected node throws on Parent.Text, so no section is loaded.
            Dim Remote As Boolean = psm_sys.Str_FindSubStr(dTree.SelectedNode.Parent.Text, "Шаблоны поперечников", True, 0)
            SelectSecfromFilerList(sender, Remote)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub txtdmin_TextChanged(sender As Object, e As EventArgs) Handles tmin.TextChanged
        SetVal(DirectCast(sender, TextBox).Text, Dmin)
    End Sub


    Private Sub txtdmax_TextChanged(sender As Object, e As EventArgs) Handles tmax.TextChanged

        SetVal(DirectCast(sender, TextBox).Text, Dmax)

    End Sub
    Private Sub SetVal(SourceTxt As String, ByRef val As Integer)
        val = 0
        ' Non-numeric text, zero or negative values leave 0. For example, "abc" and "-5" give 0,
        ' and "150" gives 150. A number beyond Integer range also gives 0.
        If IsNumeric(SourceTxt) AndAlso CDbl(SourceTxt) > 0 AndAlso CDbl(SourceTxt) <= Integer.MaxValue Then val = SourceTxt
        ' Every bound change refilters both libraries at once, as a type change does.
        SelectSecFiletr(False)
        SelectSecFiletr(True)
    End Sub

    Private Sub ToolStripButton15_Click(sender As Object, e As EventArgs)


    End Sub
End Class
