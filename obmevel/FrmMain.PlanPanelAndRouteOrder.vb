' Handles the main form's plan panel, menu toggles, point and triangle hit tests, and reordering
' of trassas in the tree. PlanVisible and PlanShow_Click_1 share BUF_HPANEL: hiding stores the
' splitter position and showing restores it. Find_LineTrg and Find_Pik clear earlier selections,
' then leave their result in shared fields (SelTrg, NumGr, SelPik). MoveItmTree calls
' UpdIndexesTrasses to shift ListIndex values, then rebuilds the parent node's children and
' selects the moved trassa again.
Imports obmevel.psm_atm.entyCommonObj
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_const
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_User.functions

Imports System.Threading
Imports System.Resources
Imports Microsoft.Win32

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Variabili per gestione objects(facility/attrezzature) in planPanel 

    'Variabili per gestione CentrP in planPanel 

    Private Sub MENU_BTN_Click(sender As Object, e As EventArgs)
        ' The item's Name picks a numeric mode for acadnet_Treangs_Clear, always passed with
        ' False, True. A name that matches none of the three does nothing.
        Dim tb As ToolStripItem = DirectCast(sender, ToolStripItem)
        If tb.Name = "DEL_2TRG" Then
            ObjAcfNet.acadnet_Treangs_Clear(5, False, True)
        End If
        If tb.Name = "DEL_NOT_REF" Then
            ObjAcfNet.acadnet_Treangs_Clear(2, False, True)
        End If
        If tb.Name = "DEL_AUTO" Then
            ObjAcfNet.acadnet_Treangs_Clear(6, False, True)
        End If
    End Sub

    Private Sub mnuVisPanObjs_Click(sender As Object, e As EventArgs) Handles _
        mnuVisComms.Click, planShowPrAxe.Click, _
        mnuvisDor.Click, mnuVisPov.Click, _
        mnuVisTrg.Click, mnuVisRedTrg.Click, _
        AxeServer.Click, ExPik.Click

        ' Every listed menu item shares this handler, which only flips the clicked item's own
        ' check mark.
        Dim mnu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        mnu.Checked = Not mnu.Checked
    End Sub

#Region "  PLAN "

    Private Sub PlanVisible(flag As Boolean)

        ' Hiding saves the splitter position in BUF_HPANEL and then moves the splitter to 10000.
        ' Showing puts the saved value back, so a show only restores a real position after a hide
        ' has stored one.
        If Not flag Then
            BUF_HPANEL = Split_box_win_23_09.SplitterDistance
            Split_box_win_23_09.SplitterDistance = 10000
        Else
            'CALCOLO MAIN_BOX(A DX)
            Try
                ' Any exception while restoring the saved distance is ignored, and the splitter
                ' stays where it was.
                Split_box_win_23_09.SplitterDistance = BUF_HPANEL
            Catch ex As Exception
            End Try
        End If
        PLanFilterObj.Enabled = flag
    End Sub

    Private Sub PlanShow_Click_1(sender As Object, e As EventArgs) Handles planShow.Click
        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_SHOW_MAKET_PLAN)

        planShow.Checked = Not planShow.Checked
        PlanVisible(planShow.Checked)
        ' The plan timer runs only while a trassa is active and the plan is shown. For example,
        ' with ActiveTrassaIndex = -1 it stays off even after the plan is shown.
        TmrPlan.Enabled = ActiveTrassaIndex > -1 And planShow.Checked
    End Sub

    Private Sub tPageImage_LostFocus(sender As Object, e As EventArgs) Handles tabImage.LostFocus
        FocusedPLan = False
    End Sub

    Private Function Find_LineTrg(p As piket) As piket
        Dim pnt0, pnt1, pnt2, pntrez, Q As Piket
        ' Each triangle's vertices are reached through the base chain (item, item.base,
        ' item.base.base). Its three closing edges are tested in that order with a 0.3 tolerance,
        ' and Q is reset for each triangle.
        With psm_Vars.Treangles
            NumGr = -1

            For ni As Integer = 0 To .Count - 1
                .Item(ni).selected = False
            Next

            For ni As Integer = 0 To .Count - 1
                Try
                    pnt0 = .Item(ni)
                    pnt1 = MakeLine(pnt0, .Item(ni).base)

                    pntrez = .Item(ni).base
                    pnt2 = MakeLine(pntrez, .Item(ni).base.base)

                    pntrez = .Item(ni).base.base
                    pntrez = MakeLine(pntrez, .Item(ni))

                    Q = Nothing
                    ' Later edges overwrite NumGr. A point within 0.3 of edges 1 and 3 of the same
                    ' triangle gives NumGr = 3.
                    If pnt1.InPolygonInline(p, 0.3, Q) Then
                        NumGr = 1
                    End If
                    If pnt2.InPolygonInline(p, 0.3, Q) Then
                        NumGr = 2
                    End If
                    If pntrez.InPolygonInline(p, 0.3, Q) Then
                        NumGr = 3
                    End If
                    ' The first triangle in list order with any hit wins. It goes into SelTrg, and
                    ' Q is returned as the tests left it.
                    If NumGr <> -1 Then
                        SelTrg = .Item(ni)
                        Find_LineTrg = Q : Exit Function
                    End If
                Catch ex As Exception
                    ' An exception on any triangle, such as a missing base link, ends the whole
                    ' search with Nothing; the remaining triangles are not tried.
                    Find_LineTrg = Nothing : Exit Function
                End Try
            Next
        End With
        Find_LineTrg = Nothing
    End Function

    Private Sub Find_Pik(p As piket)
        ' All flags are cleared and SelPik is reset before the search, so a miss leaves no earlier
        ' pick selected.
        With psm_Vars.mggtPiketsAll
            For ni As Integer = 0 To .Count - 1
                .Item(ni).selected = False
            Next
            SelPik = Nothing

            ' Takes the first point within 0.6 in list order, not the nearest. If none is close
            ' enough, no point is picked.
            For ni As Integer = 0 To .Count - 1
                If .Item(ni).Len(p) < 0.6 Then
                    SelPik = .Item(ni)
                    SelPik.selected = True
                    Exit Sub
                End If
            Next

        End With
    End Sub

    Private Sub planbox_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles bPlan.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ' PntOldCentrP is refreshed only when the middle button is released; other buttons
            ' leave it unchanged.
            PntOldCentrP = PntCentrP
        End If

    End Sub

    Private Function IsIndicateTrgVertex(pnt As Piket, v As Piket, r As Double) As Boolean

        ' The distance test is inclusive: with r = 0.5, a distance of exactly 0.5 counts. An
        ' out-of-range vertex reaches End Function with no Return, so the result is False, the
        ' Boolean default. A failed lookup by ID also yields False through the catch.
        If pnt.Len(v) <= r Then
            Dim itm As piket = psm_Vars.mggtPiketsAll.FindById(v.ID)
            Try
                Return itm.isH2ValueActual()
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

#End Region

    Private Sub TreeData_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeData.KeyDown
    End Sub

    Private Sub tbInPnt_Click(sender As Object, e As EventArgs) Handles tbInPnt.Click, TbInPnt_withoutColod.Click
        Dim mnu As ToolStripButton = DirectCast(sender, ToolStripButton)
        ' Both buttons share this handler. insertWithCol holds the result of comparing Tag with 1,
        ' so only the button tagged 1 sets it to True.
        insertWithCol = mnu.Tag = 1
        BASE_COMM_PANEL_PROFIL_INIT(sender)
        ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_PROFIL_INS_PNT)

        mnu.Checked = Not mnu.Checked
        ' When the tool is switched off, a red txtZal goes back to the normal foreground colour.
        If Not mnu.Checked And txtZal.ForeColor = Color.Red Then txtZal.ForeColor = Fore_BW_Color()
    End Sub

    Private Sub pbox_MouseLeave(sender As Object, e As EventArgs) Handles pBox.MouseLeave
        _ShowEditText(False)
        ActiveSecTrbFlag = False
    End Sub

#Region " Tools di Editing Lineari e Pointer  "

#End Region

#Region " Gestione Fronte di Trasse "

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is one-shot: it disables itself on its first tick. The label therefore stays
        ' visible for one interval and is then cleared and hidden.
        DirectCast(sender, System.Windows.Forms.Timer).Enabled = False
        L_Spec.Text = ""
        L_Spec.Visible = False
    End Sub

#End Region

    Private Function GetNodeByIDTrassa(rootnode As TreeNode, TrsID As String) As TreeNode
        Dim objs As System.Windows.Forms.TreeNode()
        Try
            ' Find matches node keys (Name), not Text, through all descendants. With no match it
            ' returns an empty array, so objs(0) throws and the catch returns Nothing. If several
            ' nodes share the key, the first is returned.
            objs = rootnode.Nodes.Find(TrsID, True)
            If objs IsNot Nothing Then Return objs(0)
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub MoveItmTree(Vec As Integer)
        ' Vec is -1 to move up and 1 to move down. The trassa is found by the selected node's
        ' text, and nodes with no parent are ignored.
        Dim trs As Trassa = psm_Vars.PrTrasses.FindByName(dTree.SelectedNode.Text)

        If trs IsNot Nothing And dTree.SelectedNode.Parent IsNot Nothing Then

            ' This is computed before the move, so the tree reloads only when the item started
            ' strictly inside the list. For example, with 5 trassas, ListIndex 1 to 3 reload but 0
            ' and 4 do not.
            Dim reloadTree = (trs.ListIndex > 0) And (trs.ListIndex < psm_Vars.PrTrasses.Count - 1)

            Try
                If Vec = -1 And (trs.ListIndex > 0) Then
                    'fare swap '
                    UpdIndexesTrasses(trs, True)
                ElseIf (Vec = 1) And (trs.ListIndex < psm_Vars.PrTrasses.Count - 1) Then
                    'fare swap '
                    UpdIndexesTrasses(trs, False)
                End If

                If reloadTree Then
                    ObjAcCmd.COMM_RELOAD_TRASSES_TREE_ITEMS(dTree.SelectedNode.Parent)
                    ' After the parent's children are rebuilt, the moved trassa's node is found
                    ' again by its AXE.ID key and reselected.
                    Dim vnode As TreeNode = GetNodeByIDTrassa(dTree.SelectedNode.Parent, trs.AXE.ID)
                    If vnode IsNot Nothing Then dTree.SelectedNode = vnode
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Finds trs's position by AXE.ID, then shifts its ListIndex by one and the neighbour's the
    ''' other way, saving each at once. Moving up from ListIndex 3 gives it 2, and the previous item
    ''' gets 3. The list is not reordered here. If trs is not found, index stays -1, so Item(-1)
    ''' throws and MoveItmTree's catch absorbs it.
    ''' </summary>
    Private Sub UpdIndexesTrasses(ByRef trs As Trassa, up As Boolean)
        Dim index, i As Integer

        With psm_Vars.PrTrasses
            index = -1
            For i = 0 To .Count - 1
                Dim t As Trassa = .Item(i)
                If (t.AXE.ID = trs.AXE.ID) Then
                    index = i : Exit For
                End If
            Next
            If (up) Then
                .Item(index).ListIndex -= 1
                .Item(index).SaveLocal_MainData()
                .Item(index - 1).ListIndex += 1
                .Item(index - 1).SaveLocal_MainData()
            Else
                .Item(index).ListIndex += 1
                .Item(index).SaveLocal_MainData()
                .Item(index + 1).ListIndex -= 1
                .Item(index + 1).SaveLocal_MainData()
            End If
        End With

    End Sub

    Private Sub tbMoveItm_Click(sender As Object, e As EventArgs)

    End Sub

End Class
