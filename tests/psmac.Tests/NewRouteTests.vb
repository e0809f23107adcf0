Imports System.Drawing
Imports obmevel

''' <summary>
''' A route added in the main panel from a polyline of the drawing, as a new user adds one: the
''' panel opened behind the licence checks (APP_INIT, FIRST_START, LOAD_DB, PSM_SHOW_MAIN) over a
''' drawing with two polylines and existing ground of two triangles, "Добавить ось проектируемой
''' сети" answered with the first polyline, the route chosen in the tree; then its profile jobs,
''' the well inserts from the plan and from the profile and the pipe menu.
''' </summary>
<Collection("psm_ac")>
Public Class NewRouteTests

    Private Shared Function Polyline(ByVal h As CadHost.Host, ByVal handle As String) As Polyline
        Return Ents(h).OfType(Of Polyline)().Single(Function(pl) pl.Handle.ToString() = handle)
    End Function

    ''' <summary>
    ''' The panel with the route added from the polyline (0,0)-(30,40)-(30,70) (a second polyline
    ''' lies beside it) and chosen in the tree, then of the type when one is given, as the property
    ''' grid sets it; prompts are answered from answers.
    ''' </summary>
    Private Shared Function OpenPanelWithNewRoute(ByRef h As CadHost.Host, ByRef axis As String, ByVal answers As Queue(Of String), Optional ByVal type As String = Nothing) As FrmMain
        Dim frm As FrmMain = OpenPanelOnGround(h)
        axis = AddPolyline(h, 0, 0, 30, 40, 30, 70)
        AddPolyline(h, 0, 10, 50, 10)

        answers.Enqueue(axis)
        h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
            Ctl(Of ToolStripButton)(frm, "ToolStripButton24").PerformClick()
            Assert.True(d.Seen.Count = 1 AndAlso d.Seen(0).StartsWith("Frm_Add_Trs"), String.Join(" // ", d.Seen))
        End Using
        ChooseInTree(frm, axis)
        If type IsNot Nothing Then
            psm_Vars.ActiveTrassa.TypeComm = type
            frm.POST_DATA_TRASSA(psm_Vars.ActiveTrassa, "TypeComm", False)
        End If
        Return frm
    End Function

    ''' <summary>The pipe menu opened by a right click on the whole profile at chainage x, on the level y.</summary>
    Private Shared Function PipeMenu(ByVal frm As FrmMain, ByVal x As Double, ByVal y As Double) As ToolStripDropDown
        Call_(frm, "Picture_Draw_Fit_All", False)
        Dim p As Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(x, y, Nothing, Nothing, Nothing, Nothing, ""), True), Point)
        Mouse(frm.pBox, "MouseDown", MouseButtons.Right, p)
        Assert.Same(frm.psm_sel_sec, frm.pBox.ContextMenuStrip)
        frm.psm_sel_sec.Show(frm.pBox, p)
        Return frm.psm_sel_sec
    End Function

    <Fact>
    Public Sub NewRoute_HasProfile_PublishesStraightensDragsUndoes()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, New Queue(Of String))
        Try
            ' one pipe per plan segment, laid 1.2 m under the ground by the first calculation
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Assert.Equal(axis, trs.AXE.ID)
            Assert.Equal(2, trs.Trubs.Count)
            Assert.Equal({0.0, 50.0, 80.0}, {trs.Trubs(0).AXE.x, trs.Trubs(1).AXE.x, trs.Trubs(1).AXE.base.x})
            Assert.Equal(100.121429 - 1.2, trs.Trubs(0).AXE.H1.H, 5)
            Assert.Equal(trs.Trubs(0).AXE.base.H1.H, trs.Trubs(1).AXE.H1.H, 9)
            Assert.Equal(40.0, trs.Trubs(0).AXE.PlanSegment.base.y, 9)

            ' publishing without an order opens the publish form, which says the order is not chosen
            Dim said As String = ""
            Using d As New Dialogs(Function(f)
                                       Dim t As TextBox = Dialogs.All(f).OfType(Of TextBox)().First(Function(x) x.Name = "txtResume")
                                       Dim till As DateTime = Now.AddSeconds(5)
                                       While t.Text = "" AndAlso Now < till
                                           Application.DoEvents()
                                       End While
                                       said = t.Text
                                       Return False
                                   End Function)
                Ctl(Of ToolStripButton)(frm, "pub3d").PerformClick()
                Assert.True(d.Seen.Count = 1 AndAlso d.Seen(0).StartsWith("FrmPublicTrs"), String.Join(" // ", d.Seen))
            End Using
            Assert.Contains("Заказ: не выбран...", said)

            ' straighten between the end levels
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Yes"))
                Ctl(Of ToolStripButton)(frm, "tb_UpDown_Trassa").PerformClick()
            End Using
            trs = psm_Vars.ActiveTrassa
            Dim hs As Double = trs.Trubs(0).AXE.H1.H, he As Double = trs.Trubs(1).AXE.base.H1.H
            Assert.Equal(hs + (he - hs) * 50 / 80, trs.Trubs(0).AXE.base.H1.H, 6)
            Dim straight As Double = trs.Trubs(0).AXE.base.H1.H

            ' a drag in the middle of the first pipe (its diameter as the property grid sets it)
            ' lifts both of its ends by the same height
            For Each trb As Communic In trs.Trubs
                trb.Dia_project = 200
            Next
            Call_(frm, "Picture_Draw_Fit_All", False)
            Call_(frm, "Picture_Sys_Draw_Any", False)
            Dim p As Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(25, (hs + straight) / 2, Nothing, Nothing, Nothing, Nothing, ""), False), Point)
            Using d As New Dialogs()
                Mouse(frm.pBox, "MouseDown", MouseButtons.Left, p)
                Mouse(frm.pBox, "MouseMove", MouseButtons.Left, New Point(p.X, p.Y - 20))
                Mouse(frm.pBox, "MouseUp", MouseButtons.Left, New Point(p.X, p.Y - 20))
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            trs = psm_Vars.ActiveTrassa
            Assert.True(trs.Trubs(0).AXE.H1.H > hs)
            Assert.Equal(trs.Trubs(0).AXE.H1.H - hs, trs.Trubs(0).AXE.base.H1.H - straight, 6)

            ' undo brings the straightened levels back
            Ctl(Of ToolStripButton)(frm, "btn_Undo").PerformClick()
            Assert.Equal(hs, psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H, 6)
            Assert.Equal(straight, psm_Vars.ActiveTrassa.Trubs(0).AXE.base.H1.H, 6)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>A well inserted in the plan splits the pipe under the picked point, with wells at the new vertex.</summary>
    <Fact>
    Public Sub WellInsertedFromPlan_SplitsThePipe()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim answers As New Queue(Of String)
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, answers)
        Try
            Dim h1 As Double = psm_Vars.ActiveTrassa.Trubs(1).AXE.H1.H, h2 As Double = psm_Vars.ActiveTrassa.Trubs(1).AXE.base.H1.H
            answers.Enqueue("30,55")
            Using d As New Dialogs()
                Ctl(Of ToolStripButton)(frm, "InsPntPlan").PerformClick()
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Assert.Equal(4, Polyline(h, axis).NumberOfVertices)
            Assert.Equal(New Point2d(30, 55), Polyline(h, axis).GetPoint2dAt(2))
            ' read back from the drawing by the profile refresh
            Dim trbs As Communics = psm_Vars.ActiveTrassa.Trubs
            Assert.Equal(3, trbs.Count)
            Assert.Equal({50.0, 65.0, 65.0, 80.0}, {trbs(1).AXE.x, trbs(1).AXE.base.x, trbs(2).AXE.x, trbs(2).AXE.base.x})
            Assert.Equal((h1 + h2) / 2, trbs(1).AXE.base.H1.H, 6)
            Assert.Equal(trbs(1).AXE.base.H1.H, trbs(2).AXE.H1.H, 9)
            Assert.Equal(55.0, trbs(1).AXE.PlanSegment.base.y, 9)
            Assert.Equal(55.0, trbs(2).AXE.PlanSegment.y, 9)
            Assert.True(trbs(1).RColVis And trbs(2).LColVis)
            Assert.False(trbs(2).RColVis)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A click in the profile with "insert a characteristic point" checked splits the pipe at the
    ''' clicked chainage; without a well the new vertex gets none.
    ''' </summary>
    <Fact>
    Public Sub PointInsertedFromProfile_SplitsThePipeAtTheClick()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, New Queue(Of String))
        Try
            Call_(frm, "Picture_Draw_Fit_All", False)
            Ctl(Of ToolStripButton)(frm, "TbInPnt_withoutColod").PerformClick()
            Dim q As Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(20, 99, Nothing, Nothing, Nothing, Nothing, ""), True), Point)
            Dim x As Double = CType(Call_(frm, "Picture_Sys_PointToPiket", q, True), piket).x
            Using d As New Dialogs()
                Mouse(frm.pBox, "MouseDown", MouseButtons.Left, q)
                Mouse(frm.pBox, "MouseUp", MouseButtons.Left, q)
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Dim trbs As Communics = psm_Vars.ActiveTrassa.Trubs
            Assert.Equal(3, trbs.Count)
            Assert.Equal(x, trbs(0).AXE.base.x, 6)
            Assert.Equal(x, trbs(1).AXE.x, 6)
            Assert.Equal(50.0, trbs(1).AXE.base.x, 9)
            Dim v As Point2d = Polyline(h, axis).GetPoint2dAt(1)
            Assert.Equal(x * 0.6, v.X, 6)
            Assert.Equal(x * 0.8, v.Y, 6)
            Assert.False(trbs(0).RColVis Or trbs(1).LColVis)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' On a typed water main and gravity sewer: a well inserted in the plan and a point without a
    ''' well inserted from the profile give no message and keep the pipe levels, the new well gets
    ''' its data and can be dragged at once, moving both pipe ends at it.
    ''' </summary>
    <Theory>
    <InlineData("Водопровод")>
    <InlineData("Бытовая канализация")>
    Public Sub WellInserts_OnATypedRoute_KeepLevels_NewWellDrags(ByVal type As String)
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim answers As New Queue(Of String)
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, answers, type)
        Try
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            For Each trb As Communic In trs.Trubs
                trb.Dia_project = 200
            Next
            trs.SaveLocal_Data_Segments()
            Dim h0 As Double = trs.Trubs(0).AXE.H1.H, h50 As Double = trs.Trubs(0).AXE.base.H1.H, h80 As Double = trs.Trubs(1).AXE.base.H1.H

            answers.Enqueue("30,55")
            Using d As New Dialogs()
                Ctl(Of ToolStripButton)(frm, "InsPntPlan").PerformClick()
                Call_(frm, "Picture_Draw_Fit_All", False)
                Ctl(Of ToolStripButton)(frm, "TbInPnt_withoutColod").PerformClick()
                Dim q As Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(20, 99, Nothing, Nothing, Nothing, Nothing, ""), True), Point)
                Mouse(frm.pBox, "MouseDown", MouseButtons.Left, q)
                Mouse(frm.pBox, "MouseUp", MouseButtons.Left, q)
                Ctl(Of ToolStripButton)(frm, "TbInPnt_withoutColod").PerformClick()
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Dim trbs As Communics = psm_Vars.ActiveTrassa.Trubs
            Assert.Equal({50.0, 65.0, 80.0}, {trbs(2).AXE.x, trbs(3).AXE.x, trbs(3).AXE.base.x})
            Assert.Equal({h0, h50, (h50 + h80) / 2, h80}, {trbs(0).AXE.H1.H, trbs(2).AXE.H1.H, trbs(3).AXE.H1.H, trbs(3).AXE.base.H1.H})
            Assert.Equal(trbs(0).AXE.base.H1.H, trbs(1).AXE.H1.H, 9)
            Assert.False(trbs(0).RColVis Or trbs(1).LColVis)
            Assert.True(trbs(2).RColVis And trbs(3).LColVis)
            Assert.NotNull(trbs(3).dtColLeft)

            ' the well at 65 dragged down at once, zoomed as a window zoom does
            Call_(frm, "Picture_Sys_FitAll", psm_User.functions.MakeLine(New piket(59, 96), New piket(71, 101)))
            Dim p As Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(64.8, trbs(2).AXE.base.H1.H + 0.05, Nothing, Nothing, Nothing, Nothing, ""), False), Point)
            Mouse(frm.pBox, "MouseDown", MouseButtons.Left, p)
            Mouse(frm.pBox, "MouseMove", MouseButtons.Left, New Point(p.X, p.Y + 40))
            Mouse(frm.pBox, "MouseUp", MouseButtons.Left, New Point(p.X, p.Y + 40))
            trbs = psm_Vars.ActiveTrassa.Trubs
            Assert.True(trbs(2).AXE.base.H1.H < (h50 + h80) / 2 - 1)
            Assert.Equal(trbs(2).AXE.base.H1.H, trbs(3).AXE.H1.H, 9)
            Assert.Equal(h80, trbs(3).AXE.base.H1.H, 9)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A hump of three pipes, 20 m rising by 1:200, 30 m level and 30 m falling by 1:200: the
    ''' middle pipe chosen and raised 0.1 m by "move both ends", which would shift each of its ends
    ''' 20 m inwards, is refused with a message and keeps its length.
    ''' </summary>
    <Fact>
    Public Sub BothEndsMove_PastThePipesLength_IsRefused()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            Dim trs As Trassa = NewRoute(h, "В1", "Водопровод", 0, 0, 20, 0, 20, 30, 50, 30)
            AddPipes(trs, 98.1, 20, 30, 30)
            ChooseInTree(frm, trs.AXE.ID)
            Dim lv() As Double = {98, 98.1, 98.1, 98.1, 98.1, 97.95}
            For i As Integer = 0 To 2
                psm_Vars.ActiveTrassa.Trubs(i).AXE.H1.H = lv(2 * i)
                psm_Vars.ActiveTrassa.Trubs(i).AXE.base.H1.H = lv(2 * i + 1)
            Next
            Ctl(Of ToolStripButton)(frm, "tbSelected").PerformClick()
            psm_Vars.ActiveTrassa.Trubs(1).Selected = True
            Ctl(Of ToolStripTextBox)(frm, "txtZal").Text = CStr(0.1)
            Using d As New Dialogs()
                Ctl(Of ToolStripButton)(frm, "move_LR").PerformClick()
                Assert.True(d.Seen.Count = 1 AndAlso d.Seen(0).Contains("Не могу переместить точку справа"), String.Join(" // ", d.Seen))
            End Using
            Assert.Equal(30, psm_Vars.ActiveTrassa.Trubs(1).Dist(), 6)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The tee and branch command and the casing copy of the plan toolbar, cancelled at their first
    ''' prompt, give the panel back with its redraw timer running.
    ''' </summary>
    <Fact>
    Public Sub PlanToolbarCommands_Cancelled_TheRedrawTimerRunsAgain()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, New Queue(Of String))
        Try
            For Each b As String In {"Add_trn_otv", "tbExCommCopy"}
                Using d As New Dialogs()
                    Ctl(Of ToolStripButton)(frm, b).PerformClick()
                End Using
                Assert.True(frm.TmrRedraw.Enabled, b)
            Next
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A right click on a pipe of a typed heat network opens the pipe menu: "Диаметр трубы" sets
    ''' the pipe's diameter from the catalogue the network type uses, and "Указать общее сечение
    ''' всей сети", the channel section chosen and confirmed, gives the route its section, so that
    ''' its POS shows the section and total volumes and the plan output outlines it.
    ''' </summary>
    <Fact>
    Public Sub PipeMenu_OnARightClick_SetsDiameterAndNetworkSection()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, New Queue(Of String), "Теплосеть")
        Try
            ' the pipe catalogues as the database editor saves them, one of them used by heat networks
            psm_Vars.GlobalDB_.UsedMaterials = New List(Of UsedMaterials) From {New UsedMaterials(New List(Of String) From {"Ст.тр.(ГОСТ 10704-91)"}, "Теплосеть")}
            psm_Vars.GlobalDB_.TrbCatalogs = New Sec_Clsses.TrubCtalogs(psm_Vars.GlobalDB_)
            Dim menu As ToolStripDropDown = PipeMenu(frm, 60, 99)
            Dim cat As ToolStripMenuItem = CType(CType(menu.Items("MENU_SET_DIA"), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem)
            Assert.Equal("Ст.тр.(ГОСТ 10704-91)", cat.Text)
            cat.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "219х?").PerformClick()
            menu.Close()
            Assert.Equal({0, 219}, psm_Vars.ActiveTrassa.Trubs.Cast(Of Communic)().Select(Function(t) t.Dia_project))
            Assert.Equal("Ст.тр.(ГОСТ 10704-91)", psm_Vars.ActiveTrassa.Trubs(1).Mater)

            Dim sec As psm_uni_Sec.psm_Universal_Sec = AddHeatSection(frm)
            menu = PipeMenu(frm, 20, 99)
            menu.Items("SEL_SEC_DEFAULT").PerformClick()
            menu.Close()
            ' the channel sections listed, the first one chosen
            Ctl(Of ToolStripButton)(frm, "sec_kan").PerformClick()
            Assert.Same(sec, psm_Vars.uActiveSec)
            Assert.True(frm.SecOK.Enabled)
            frm.SecOK.PerformClick()
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Assert.Equal("ТС 2x219", trs.prdefSec.Name)

            Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
                frm.pos_show_butt.PerformClick()
            End Using
            Dim zones As ListBox = Ctl(Of ListBox)(frm, "POS_Zones")
            zones.SelectedIndex = 0
            Dim shown As VMS = CType(frm.POS_Props.SelectedObject, VMS)
            Assert.True(shown.V_LOC.V_VG > 0)
            Assert.Equal(trs.pos_uch.Sum(Function(u) u._pos_v._V_VG), shown.V_ALL._V_VG, 6)

            frm.ToolOutPlan.PerformClick()
            Dim kontur As Polyline = Assert.IsType(Of Polyline)(Assert.Single(Ents(h.Database, "_PSM_PLAN_KONTUR")))
            Assert.Equal(New Point2d(-0.8, 0.6), kontur.GetPoint2dAt(0))
            Assert.Equal(New Point2d(31, 70), kontur.GetPoint2dAt(3))
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A heat network given its section by "Указать общее сечение всей сети", then its second pipe
    ''' its own by "Указать сечение участку": the POS panel lists a zone up to the change of section
    ''' and one after it to the route's end, and the total volume holds both.
    ''' </summary>
    <Fact>
    Public Sub PosZones_WithTheLastPipesOwnSection_CoverTheWholeRoute()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, New Queue(Of String), "Теплосеть")
        Try
            AddHeatSection(frm)
            For Each m In {New With {.X = 20, .Item = "SEL_SEC_DEFAULT"}, New With {.X = 60, .Item = "SEL_SEC_EXIST"}}
                Dim menu As ToolStripDropDown = PipeMenu(frm, m.X, 99)
                menu.Items(m.Item).PerformClick()
                menu.Close()
                Ctl(Of ToolStripButton)(frm, "sec_kan").PerformClick()
                frm.SecOK.PerformClick()
            Next

            Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
                frm.pos_show_butt.PerformClick()
            End Using
            Dim zones As ListBox = Ctl(Of ListBox)(frm, "POS_Zones")
            Dim u As List(Of psm_pos_classes.POS_UCHASTOK) = psm_Vars.ActiveTrassa.pos_uch
            Assert.Equal(2, zones.Items.Count)
            Assert.Equal({0, 49.25, 49.25, 80}, {u(0).KREPL.X1, u(0).KREPL.X2, u(1).KREPL.X1, u(1).KREPL.X2})
            zones.SelectedIndex = 0
            ' the section's outline of 2000 x 850 mm over the whole 80 m
            Assert.Equal(1.7 * 80, CType(frm.POS_Props.SelectedObject, VMS).V_ALL._V_VG, 6)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A click on the plan picks the level next to it; a click on empty plan then picks nothing
    ''' and leaves the property grid on what it shows.
    ''' </summary>
    <Fact>
    Public Sub PlanClick_OnEmptyPlan_PicksNothing()
        Dim h As CadHost.Host = Nothing, axis As String = Nothing
        Dim frm As FrmMain = OpenPanelWithNewRoute(h, axis, New Queue(Of String))
        Try
            Dim pk As piket = psm_Vars.mggtPiketsAll.Item(0)
            Mouse(frm.bPlan, "MouseDown", MouseButtons.Left, CType(Call_(frm, "Picture_Sys_PiketToPointP", New piket(-9.8, -9.9, Nothing, Nothing, Nothing, Nothing, "")), Point))
            Assert.True(pk.selected)
            Assert.Same(pk, frm.PropObj.SelectedObject)
            frm.PropObj.SelectedObject = psm_Vars.ActiveTrassa
            Mouse(frm.bPlan, "MouseDown", MouseButtons.Left, CType(Call_(frm, "Picture_Sys_PiketToPointP", New piket(20, 0, Nothing, Nothing, Nothing, Nothing, "")), Point))
            Assert.False(pk.selected)
            Assert.Same(psm_Vars.ActiveTrassa, frm.PropObj.SelectedObject)
        Finally
            frm.Close()
        End Try
    End Sub

End Class
