''' <summary>
''' The main panel as the CAD plug-in opens it once a licence has passed (FIRST_START, LOAD_DB,
''' PSM_SHOW_MAIN) on the host stand-in: a well refitted after the levels of its pipe ends move,
''' and the control points of a GNB (HDD) route kept across selections and moved by arrow keys.
''' </summary>
<Collection("panel")>
Public Class WellRefitAndGnbTests

    Private Shared Sub Key(ByVal c As Control, ByVal what As String, ByVal k As Keys)
        GetType(Control).GetMethod("On" & what, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    '''<summary>
    ''' Answers the modal dialogs the panel opens on the test thread, by a timer of that thread: each
    ''' is noted in seen (type, caption and message) and accepted, or closed when it has no accept button.
    ''' </summary>
    Friend Shared Function AnswerDialogs(ByVal seen As List(Of String)) As Timer
        Dim tmr As New Timer With {.Interval = 30}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                     If Not f.Modal OrElse Not f.Visible Then Continue For
                                     Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                     seen.Add(f.GetType().Name & ": " & f.Text & If(fi Is Nothing, "", " | " & CStr(fi.GetValue(f))))
                                     If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.Close()
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    ''' <summary>Types text into the row of the property grid that shows the property prop, as a user does.</summary>
    Private Shared Sub TypeInGrid(ByVal grid As PropertyGrid, ByVal prop As String, ByVal text As String)
        Dim root As GridItem = grid.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Dim item As GridItem = root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).
            First(Function(g) g.PropertyDescriptor IsNot Nothing AndAlso g.PropertyDescriptor.Name = prop)
        grid.SelectedGridItem = item
        Dim args() As Object = {text, Nothing}
        Assert.True(CBool(item.GetType().GetMethod("SetValue", {GetType(Object), GetType(String).MakeByRefType()}).Invoke(item, args)), CStr(args(1)))
    End Sub

    ''' <summary>
    ''' The panel opened behind the licence checks over existing ground of two triangles (100 to
    ''' 101 m); the plan axis of three points is added to the drawing and returned in axeId.
    ''' </summary>
    Friend Shared Function OpenPanel(ByVal host As CadHost.Host, ByRef axeId As String) As FrmMain
        Dim frm As FrmMain = StartPanel()
        psm_Vars.PrTrasses.Clear()
        Ground()
        axeId = AddPolyline(host, 0, 0, 30, 40, 30, 70)
        Return frm
    End Function

    ''' <summary>
    ''' A water main of two pipes (50 m and 30 m) with its wells shown and laid by the route's well
    ''' calculation, active in the panel with its profile calculated.
    ''' </summary>
    Private Shared Function OpenPanelWithWells() As FrmMain
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim axeId As String = Nothing
        Dim frm As FrmMain = OpenPanel(host, axeId)
        Dim trs As Trassa = WaterMain(axeId)
        trs.Trubs.Clear()
        AddPipes(trs, 98, 50, 30)
        trs.SetVisColodec(True)
        Activate(frm, trs)
        trs.COLODS_DEFAULT_CALC(Nothing, Nothing)
        Return frm
    End Function

    ''' <summary>Depth of the well by the profile, mm: ground less bottom.</summary>
    Private Shared Function Depth(ByVal col As DataColdec) As Integer
        Return CInt(Math.Round((col.TopZem() - col.cDno) * 1000))
    End Function

    ''' <summary>Total height of the neck rings (form 9) of the well, mm.</summary>
    Private Shared Function Rings(ByVal col As DataColdec) As Integer
        If col.Materials Is Nothing Then Return 0
        Return col.Materials.Where(Function(m) m.Forma = 9).Sum(Function(m) m.Gabarit.Y)
    End Function

    ''' <summary>
    ''' The well at 50 m dragged down in the profile: both pipe ends at it go down, and on release
    ''' its bottom goes down with them, its depth grows by the drop and neck rings are fitted from
    ''' the new bottom up to the ground.
    ''' </summary>
    <Fact>
    Public Sub DragWellDown_RefitsItsBottomDepthAndRings()
        Dim frm As FrmMain = OpenPanelWithWells()
        Try
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Dim col As DataColdec = trs.Trubs(1).dtColLeft
            Dim h As Double = trs.Trubs(1).AXE.H1.H
            Assert.Equal(h, col.cDno, 6)
            Dim depth0 As Integer = Depth(col)
            Assert.Equal(0, Rings(col))

            ' zoomed to the well as a window zoom does, then dragged 40 pixels down
            Call_(frm, "Picture_Sys_FitAll", psm_User.functions.MakeLine(New piket(44, 96), New piket(56, 101)))
            Dim p As Point = Call_(frm, "Picture_Sys_PiketToPoint", New piket(49.8, h, Nothing, Nothing, Nothing, Nothing, ""), False)
            Mouse(frm.pBox, "MouseDown", MouseButtons.Left, p)
            Mouse(frm.pBox, "MouseMove", MouseButtons.Left, New Point(p.X, p.Y + 40))
            Mouse(frm.pBox, "MouseUp", MouseButtons.Left, New Point(p.X, p.Y + 40))

            Dim h2 As Double = trs.Trubs(1).AXE.H1.H
            Assert.True(h2 < h - 1)
            Assert.Equal(h2, trs.Trubs(0).AXE.base.H1.H, 6)
            Assert.Equal(h2, col.cDno, 6)
            Assert.Equal(depth0 + CInt(Math.Round((h - h2) * 1000)), Depth(col), 0)
            Assert.InRange(Rings(col), Depth(col) - 100, Depth(col) + 100)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The other level edits refit the well too: the level typed into the property grid for the
    ''' end of the first pipe, and straightening the two pipes between the route's ends; a well
    ''' whose bottom is fixed keeps it.
    ''' </summary>
    <Fact>
    Public Sub GridEditAndStraighten_RefitWell_FixedBottomStays()
        Dim frm As FrmMain = OpenPanelWithWells()
        Dim seen As New List(Of String)
        Dim tmr As Timer = AnswerDialogs(seen)
        Try
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Dim col As DataColdec = trs.Trubs(1).dtColLeft
            Dim h As Double = trs.Trubs(1).AXE.H1.H
            ' the level of the straight line from the route's start to its end, at the well
            Dim hLine As Double = trs.Trubs(0).AXE.H1.H + (trs.Trubs(1).AXE.base.H1.H - trs.Trubs(0).AXE.H1.H) * 50 / 80

            ' "Отм. справа" of the first pipe, selected, typed into the grid: the well's bottom follows
            trs.Trubs(0).Selected = True
            frm.Project_Selector_Set()
            frm.PropObj.SelectedObjects = frm.EditorObjs
            TypeInGrid(frm.PropObj, "HRight", "97.00")
            Dim h97 As Double = trs.Trubs(1).AXE.H1.H
            Assert.True(h97 < h - 2)
            Assert.Equal(h97, trs.Trubs(0).AXE.base.H1.H, 6)
            Assert.Equal(h97, col.cDno, 6)
            Dim rings97 As Integer = Rings(col)
            Assert.True(rings97 > 0)

            ' the two pipes straightened between the route's ends: the well goes back up
            trs.Trubs(1).Selected = True
            frm.btnStringTruba.PerformClick()
            Assert.Equal(hLine, trs.Trubs(1).AXE.H1.H, 6)
            Assert.Equal(hLine, col.cDno, 6)
            Assert.True(Rings(col) < rings97)

            ' a fixed bottom stays where it is
            col.FixedDno = "Да"
            trs.Trubs(1).Selected = False
            frm.Project_Selector_Set()
            frm.PropObj.SelectedObjects = frm.EditorObjs
            TypeInGrid(frm.PropObj, "HRight", "96.00")
            Assert.Equal(h97 - 1, trs.Trubs(1).AXE.H1.H, 6)
            Assert.Equal(hLine, col.cDno, 6)
            Assert.Empty(seen)
        Finally
            tmr.Stop()
            frm.Close()
        End Try
    End Sub

    ''' <summary>The bore log pasted on a Russian system: slopes with a decimal comma, alone or with a depth, are taken.</summary>
    <Fact>
    Public Sub BoreLog_PasteOnARussianSystem_TakesFractionalSlopes()
        Dim frm As FrmMain = OpenPanelWithWells()
        Dim seen As New List(Of String)
        Dim tmr As Timer = AnswerDialogs(seen)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
            Dim bore As New GNB_Data("Прокол1")
            psm_Vars.ActiveTrassa.gnb_Datas = New List(Of GNB_Data) From {bore}
            Using f As New Frm_GNB_Data
                f.Show()
                f.Fill_ActivePFromString("0,5" & vbTab & "140" & vbCrLf & "-1,5" & vbCrLf, False)
                CType(f.Controls.Find("Button2", True)(0), Button).PerformClick() ' OK
            End Using
            Assert.Empty(seen)
            Assert.Equal({0.5, -1.5}, psm_Vars.ActiveTrassa.gnb_Datas(0).Data)
            Assert.Equal({140, -9999}, psm_Vars.ActiveTrassa.gnb_Datas(0).DataZem)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            tmr.Stop()
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A new GNB route added as the panel adds a route and chosen in the tree; PSM_TRS_GET_PROFIL
    ''' lays its control points from a drilling path drawn in profile every rod (10 m). Chosen
    ''' again, the route has the same points; Right twice picks point 2 and Down lowers its slope
    ''' step, which moves the point and rebuilds the pipes, kept when the route is chosen again.
    ''' </summary>
    <Fact>
    Public Sub GnbRoute_KeepsControlPointsAcrossSelections_ArrowKeyMovesPoint()
        Dim host As CadHost.Host = NewHost("psm_ac", "milania")
        Dim axeId As String = Nothing
        Dim frm As FrmMain = OpenPanel(host, axeId)
        Dim seen As New List(Of String)
        Dim tmr As Timer = AnswerDialogs(seen)
        Try
            Dim name As String = ""
            Assert.True(psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(False, axeId, "ГНБ1", name, False))
            Assert.Equal({"Frm_Add_Trs: Новая проектируемая сеть"}, seen)
            ' the type, index and slope step as chosen in the property grid
            Dim trs As Trassa = psm_Vars.PrTrasses(0)
            trs.TypeComm = "Проект ГНБ"
            trs.INDEX_PIK = ""
            trs.WorkR = 10
            trs.GNBHag = "1"
            trs.SaveLocal_MainData()
            frm.Cat_Solutions.PerformClick()
            Dim node As TreeNode = frm.dTree.Nodes.Find(axeId, True)(0)
            frm.dTree.SelectedNode = node
            ' a new route's points are the ends of the pipes it was given
            Assert.Equal(psm_Vars.ActiveTrassa.Trubs.Count + 1, psm_Vars.ActiveTrassa.ControlSPnt.Count)

            Dim drill As String = AddPolyline(host, 1000, 0, 1020, -5, 1060, -5, 1080, 0)
            Assert.True(host.Run("PSM_TRS_GET_PROFIL", drill, "1000,0", "100", "1"))
            Dim laid As List(Of piket) = psm_Vars.ActiveTrassa.ControlSPnt.Cast(Of piket)().ToList()
            Assert.Equal(9, laid.Count)
            Assert.Equal(8, psm_Vars.ActiveTrassa.Trubs.Count)

            For pass As Integer = 1 To 2
                frm.dTree.SelectedNode = frm.dTree.Nodes(0)
                frm.dTree.SelectedNode = node
                Dim pts As arrPikets = psm_Vars.ActiveTrassa.ControlSPnt
                Assert.Equal(laid.Count, pts.Count)
                For i As Integer = 0 To laid.Count - 1
                    Assert.Equal(laid(i).x, pts(i).x, 6)
                    Assert.Equal(laid(i).y, pts(i).y, 6)
                Next
            Next

            For Each k As Keys In {Keys.Right, Keys.Right}
                Key(frm.tabs, "KeyDown", k)
                Key(frm.tabs, "KeyUp", k)
            Next
            Assert.Equal(2, psm_Vars.ActiveTrassa.gnbSelectIndex)
            Key(frm.tabs, "KeyDown", Keys.Down)
            Key(frm.tabs, "KeyUp", Keys.Down)
            trs = psm_Vars.ActiveTrassa
            Dim moved As piket = trs.ControlSPnt(2)
            Assert.True(moved.y < laid(2).y - 0.05)
            Assert.Equal(laid(1).y, trs.ControlSPnt(1).y, 6)
            Assert.Equal(moved.x, trs.Trubs(1).AXE.base.x, 6)
            Assert.Equal(moved.y, trs.Trubs(1).AXE.base.H1.H, 6)
            Assert.Equal(moved.y, trs.Trubs(2).AXE.H1.H, 6)

            frm.dTree.SelectedNode = frm.dTree.Nodes(0)
            frm.dTree.SelectedNode = node
            Assert.Equal(moved.y, psm_Vars.ActiveTrassa.ControlSPnt(2).y, 6)
            Assert.Equal({"Frm_Add_Trs: Новая проектируемая сеть"}, seen)
        Finally
            tmr.Stop()
            frm.Close()
        End Try
    End Sub

End Class
