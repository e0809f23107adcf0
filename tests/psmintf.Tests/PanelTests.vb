''' <summary>
''' The main panel as the CAD plug-in opens it once a licence has passed (FIRST_START, LOAD_DB,
''' PSM_SHOW_MAIN) on the host stand-in, with a route made active: its profile and plan are drawn,
''' a drag on the profile moves a pipe level and a click on the plan picks a picket.
''' </summary>
<Collection("panel")>
Public Class PanelTests

    ''' <summary>
    ''' A water main of two pipes on a plan axis of three points (a polyline of the drawing) over
    ''' existing ground of two triangles, active in the panel with its profile calculated.
    ''' </summary>
    Private Shared Function OpenPanelWithRoute() As FrmMain
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim frm As FrmMain = StartPanel()
        Assert.NotNull(frm)

        psm_Vars.PrTrasses.Clear()
        Ground(New piket(30, 40, New descrH(100.7), Nothing, Nothing, Nothing, ""))

        Dim trs As Trassa = WaterMain(AddPolyline(host, 0, 0, 30, 40, 30, 70))
        trs.Trubs.Clear() ' the route's own pipes give way to the test's
        AddPipes(trs, 98, 50, 30)
        Activate(frm, trs)
        frm.planShow.Checked = True
        Call_(frm, "PlanVisible", True)
        Call_(frm, "Picture_Draw_Fit_All", False)
        Return frm
    End Function

    Private Shared Function Drawn(ByVal img As Image) As Integer
        Dim b As Bitmap = CType(img, Bitmap)
        Dim back As Color = b.GetPixel(b.Width - 1, 0)
        Dim n As Integer = 0
        For yy As Integer = 0 To b.Height - 1 Step 3
            For xx As Integer = 0 To b.Width - 1 Step 3
                If b.GetPixel(xx, yy).ToArgb <> back.ToArgb Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub Panel_DrawsProfileAndPlan_MovesLevel_PicksPicket()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Try
            ' profile and plan of the active route, as the redraw timers draw them
            Call_(frm, "Picture_Sys_Draw_Any", False)
            Assert.True(Drawn(frm.pBox.Image) > 0)
            Call_(frm, "Picture_sys_draw_plan")
            Assert.True(Drawn(frm.bPlan.Image) > 0)

            ' a drag in the middle of the first pipe moves both of its ends up by the same height
            Dim trb As Communic = psm_Vars.ActiveTrassa.Trubs(0)
            Dim h1 As Double = trb.AXE.H1.H, h2 As Double = trb.AXE.base.H1.H
            Dim p As Point = Call_(frm, "Picture_Sys_PiketToPoint", New piket(25, (h1 + h2) / 2, Nothing, Nothing, Nothing, Nothing, ""), False)
            Mouse(frm.pBox, "MouseDown", MouseButtons.Left, p)
            Mouse(frm.pBox, "MouseMove", MouseButtons.Left, New Point(p.X, p.Y - 20))
            Mouse(frm.pBox, "MouseUp", MouseButtons.Left, New Point(p.X, p.Y - 20))
            Assert.True(trb.AXE.H1.H > h1)
            Assert.Equal(trb.AXE.H1.H - h1, trb.AXE.base.H1.H - h2, 6)

            ' a click on the plan next to the picket at the axis turn picks it
            Dim pk As piket = psm_Vars.mggtPiketsAll.Item(psm_Vars.mggtPiketsAll.Count - 1)
            Dim pp As Point = Call_(frm, "Picture_Sys_PiketToPointP", New piket(30.2, 40.1, Nothing, Nothing, Nothing, Nothing, ""))
            Mouse(frm.bPlan, "MouseDown", MouseButtons.Left, pp)
            Assert.True(pk.selected)
            Assert.Same(pk, frm.PropObj.SelectedObject)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The warning of a route of an order edited since it was published, as the redraw timer shows
    ''' it: not for a route updated on the server at each change, shown for one never updated.
    ''' </summary>
    <Fact>
    Public Sub EditedRouteWarning_FollowsTheUpdateMode()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Try
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            trs.ZakName = "Заказ 1"
            trs.flLastEdit = "изм."
            trs.AutoUpdate = psm_constants.UPD_AUTO_
            Call_(frm, "TmrRedraw_Tick", frm, EventArgs.Empty)
            Assert.False(frm.sol3dWarn.Visible)
            trs.AutoUpdate = psm_constants.UPD_NO
            Call_(frm, "TmrRedraw_Tick", frm, EventArgs.Empty)
            Assert.True(frm.sol3dWarn.Visible)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>A catalogue diameter with a wall of 3.5 mm chosen for a pipe on a Russian system: the wall is 3.5.</summary>
    <Fact>
    Public Sub CatalogueDiameter_KeepsAFractionalWall()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
            Dim cat As New ToolStripMenuItem("Ст.тр.(ГОСТ 10704-91)")
            Dim dia As New ToolStripMenuItem("57х3.5") With {.Tag = ""}
            cat.DropDownItems.Add(dia)
            psm_Vars.trbEdit = psm_Vars.ActiveTrassa.Trubs(0)
            Call_(frm, "mnu_Set_dia_click", dia, EventArgs.Empty)
            Assert.Equal(57, psm_Vars.trbEdit.Dia_project)
            Assert.Equal(3.5, psm_Vars.trbEdit.sw)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            frm.Close()
        End Try
    End Sub

    ''' <summary>The bore log pasted over with no text on the clipboard: the log and its table stay; with text: the log is replaced.</summary>
    <Fact>
    Public Sub BoreLog_PasteOverWithEmptyClipboard_KeepsTheLog()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Try
            Dim bore As New GNB_Data("Прокол1") With {.Data = New List(Of Double) From {1.5, -2}, .DataZem = New List(Of Integer) From {120, 130}}
            psm_Vars.ActiveTrassa.gnb_Datas = New List(Of GNB_Data) From {bore}
            Clipboard.Clear()
            Using f As New Frm_GNB_Data
                f.Show()
                CType(f.Controls.Find("Button3", True)(0), Button).PerformClick()
                Assert.Equal({1.5, -2}, bore.Data)
                Assert.Equal(2, CType(f.Controls.Find("GridGNB", True)(0), DataGridView).Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
                Clipboard.SetText("0,5" & vbTab & "140" & vbCrLf)
                CType(f.Controls.Find("Button3", True)(0), Button).PerformClick()
                CType(f.Controls.Find("Button2", True)(0), Button).PerformClick() ' OK
                Assert.Equal({0.5}, psm_Vars.ActiveTrassa.gnb_Datas(0).Data)
            End Using
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>Group profile output: the routes checked in FrmGrProfil come back to the panel as one group.</summary>
    <Fact>
    Public Sub GroupProfileDialog_ReturnsCheckedRoutes()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Try
            Using f As New FrmGrProfil
                f.Owner = frm
                f.Show()
                Dim lst As CheckedListBox = CType(f.Controls.Find("LstTrs", True)(0), CheckedListBox)
                Assert.Equal(psm_Vars.PrTrasses.Count, lst.Items.Count)
                lst.SetItemChecked(0, True)
                CType(f.Controls.Find("btnProfil", True)(0), Button).PerformClick()
            End Using
            Assert.True(frm.CanPrint)
            Assert.False(frm.CanPrintPlan)
            Assert.Single(frm.OutTrasses)
            Assert.Same(psm_Vars.PrTrasses(0), frm.OutTrasses(0)(0))
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A planned surface one metre above the ground under the route: the profile calculation, which
    ''' runs the planned ground, the geology and the second planned ground in turn, keeps the planned
    ''' ground's line along the route.
    ''' </summary>
    <Fact>
    Public Sub PlannedGround_KeepsItsLineThroughTheProfileCalculation()
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim frm As FrmMain = StartPanel()
        Try
            psm_Vars.PrTrasses.Clear()
            psm_Vars.RedTreangles.Clear()
            Dim c() As piket = {New piket(-10, -10, New descrH(101), Nothing, Nothing, Nothing, ""), New piket(60, -10, New descrH(101.5), Nothing, Nothing, Nothing, ""),
                                New piket(60, 90, New descrH(102), Nothing, Nothing, Nothing, ""), New piket(-10, 90, New descrH(101.5), Nothing, Nothing, Nothing, "")}
            psm_Vars.RedTreangles.Add(New piket().CreateTreang(c(0), c(1), c(2)))
            psm_Vars.RedTreangles.Add(New piket().CreateTreang(c(0), c(2), c(3))) ' indexed by Ground with the ground
            Ground()
            Dim trs As Trassa = WaterMain(AddPolyline(host, 0, 0, 30, 40, 30, 70))
            trs.Trubs.Clear()
            AddPipes(trs, 98, 50, 30)
            Activate(frm, trs)
            Assert.NotEmpty(trs.allredLines)
            Assert.All(trs.allredLines, Sub(l) Assert.InRange(l.H1.H, 101, 102))
        Finally
            psm_Vars.RedTreangles.Clear()
            frm.Close()
        End Try
    End Sub

    ''' <summary>An existing line added from the panel by two points and their levels: the panel comes back once it is drawn.</summary>
    <Fact>
    Public Sub AddExistingLine_ThePanelComesBack()
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim frm As FrmMain = StartPanel()
        Dim answers As New Queue(Of String)({"10,10", "20,10", "99", "99.5"})
        host.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
        Try
            Dim n As Integer = psm_Vars.ExComms.Count
            frm.btnCommLine.PerformClick()
            Assert.Equal(n + 1, psm_Vars.ExComms.Count)
            Assert.True(frm.Visible)
        Finally
            host.Input = Nothing
            frm.Close()
        End Try
    End Sub

    ''' <summary>A level typed into the dialog of a picked point and confirmed by Enter: one level is added there.</summary>
    <Fact>
    Public Sub LevelDialog_EnterAddsOneLevel()
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim frm As FrmMain = StartPanel()
        Try
            Using f As New FrmCreatePiket With {.CurrentPik = New piket(5, 5)}
                Dim h1 As TextBox = CType(f.Controls.Find("txtH1", True)(0), TextBox)
                Dim tmr As New Timer With {.Interval = 50}
                AddHandler tmr.Tick, Sub()
                                         tmr.Stop()
                                         h1.Text = "100.50"
                                         ' Enter as the box receives it: key down, then its character
                                         For Each m As Integer In {&H100, &H102}
                                             Dim args() As Object = {Message.Create(h1.Handle, m, New IntPtr(13), IntPtr.Zero)}
                                             GetType(TextBox).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(h1, args)
                                         Next
                                     End Sub
                tmr.Start()
                f.ShowDialog()
            End Using
            Assert.Equal(1, Ents(host, psm_Vars.psmSettings.wsAddPiket).Count)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>A bad first level keeps the level dialog's button off when a good second level is typed after it.</summary>
    <Fact>
    Public Sub LevelDialog_BadFirstLevelKeepsButtonOff()
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim frm As FrmMain = StartPanel()
        Try
            Using f As New FrmCreatePiket With {.CurrentPik = New piket(5, 5)}
                Dim ok As Button = CType(f.Controls.Find("Button1", True)(0), Button)
                CType(f.Controls.Find("txtH1", True)(0), TextBox).Text = "1OO"
                CType(f.Controls.Find("txtH2", True)(0), TextBox).Text = "100.50"
                Assert.False(ok.Enabled)
                CType(f.Controls.Find("txtH1", True)(0), TextBox).Text = "100"
                Assert.True(ok.Enabled)
            End Using
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Planned ground by lines: three picked lines of 2, 4 and 2 points, each joined to the one before
    ''' by triangles, two less than the points of both; every triangle has three corners.
    ''' </summary>
    <Fact>
    Public Sub PlannedGroundByLines_JoinsEachPairOfLinesByTriangles()
        Dim host As CadHost.Host = NewHost("psm_ac")
        Dim frm As FrmMain = StartPanel()
        Dim answers As New Queue(Of String)({AddPolyline(host, 0, 0, 30, 0), "100", "0",
                                             AddPolyline(host, 0, 10, 10, 10, 20, 10, 30, 10), "100.5",
                                             AddPolyline(host, 0, 20, 30, 20), "101", "0"})
        host.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
        psm_Vars.RedPiketsAll.Clear()
        Try
            frm.tb_red_trgs2.PerformClick()
            Assert.Empty(answers)
            Assert.Equal({3, 3, 3, 3, 3, 3, 3, 3}, Ents(host, "_PSM_RED_TREANG").OfType(Of Autodesk.AutoCAD.DatabaseServices.Polyline)().Select(Function(pl) pl.NumberOfVertices))
            ' the planned levels laid along the lines stay single points
            Assert.All(psm_Vars.RedPiketsAll, Sub(p) Assert.Null(p.base))
        Finally
            host.Input = Nothing
            frm.Close()
        End Try
    End Sub

End Class
