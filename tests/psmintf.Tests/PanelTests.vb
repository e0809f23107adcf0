''' <summary>
''' The main panel as the CAD plug-in opens it once a licence has passed (FIRST_START, LOAD_DB,
''' PSM_SHOW_MAIN) on the host stand-in, with a route made active: its profile and plan are drawn,
''' a drag on the profile moves a pipe level and a click on the plan picks a picket.
''' </summary>
<Collection("panel")>
Public Class PanelTests

    Private Shared Function Call_(ByVal o As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    Private Shared Sub Mouse(ByVal c As Control, ByVal what As String, ByVal b As MouseButtons, ByVal p As Point)
        GetType(Control).GetMethod("On" & what, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New MouseEventArgs(b, 1, p.X, p.Y, 0)})
    End Sub

    ''' <summary>The handle of a new polyline of the drawing through the points (x0, y0, x1, y1 ...).</summary>
    Private Shared Function AddPolyline(ByVal host As CadHost.Host, ParamArray xy() As Double) As String
        Dim db = host.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim msp = CType(tr.GetObject(Autodesk.AutoCAD.DatabaseServices.SymbolUtilityServices.GetBlockModelSpaceId(db), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
            Dim pl As New Autodesk.AutoCAD.DatabaseServices.Polyline()
            For i As Integer = 0 To xy.Length \ 2 - 1
                pl.AddVertexAt(i, New Autodesk.AutoCAD.Geometry.Point2d(xy(2 * i), xy(2 * i + 1)), 0, 0, 0)
            Next
            msp.AppendEntity(pl)
            tr.AddNewlyCreatedDBObject(pl, True)
            tr.Commit()
            Return pl.Handle.ToString()
        End Using
    End Function

    ''' <summary>
    ''' A water main of two pipes on a plan axis of three points (a polyline of the drawing) over
    ''' existing ground of two triangles, active in the panel with its profile calculated.
    ''' </summary>
    Private Shared Function OpenPanelWithRoute() As FrmMain
        Dim host As New CadHost.Host(Path.GetDirectoryName(GetType(PanelTests).Assembly.Location))
        host.Load("psm_ac")
        ' APP_START's steps once a licence has passed; the drawing is marked as a stand-alone plan
        ' as FrmFirstStart would mark it.
        psm_ac.PanelCommands.Commander.APP_INIT()
        psm_ac.acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        Dim retZak As Boolean = False
        psm_ac.psm_Cmd.psm_commads.FIRST_START(False, retZak)
        psm_ac.PanelCommands.Commander.LOAD_DB()
        psm_ac.PanelCommands.Commander.PSM_SHOW_MAIN(True, False, False)
        Dim frm As FrmMain = CType(psm_acad_Global.Fmain_, FrmMain)
        Assert.NotNull(frm)

        psm_Vars.Treangles.Clear()
        psm_Vars.mggtPiketsAll.Clear()
        psm_Vars.PrTrasses.Clear()
        Dim c() As piket = {New piket(-10, -10, New descrH(100), Nothing, Nothing, Nothing, ""), New piket(60, -10, New descrH(100.5), Nothing, Nothing, Nothing, ""),
                            New piket(60, 90, New descrH(101), Nothing, Nothing, Nothing, ""), New piket(-10, 90, New descrH(100.5), Nothing, Nothing, Nothing, "")}
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(1), c(2)))
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(2), c(3)))
        For Each p As piket In c
            psm_Vars.mggtPiketsAll.Add(p)
        Next
        psm_Vars.mggtPiketsAll.Add(New piket(30, 40, New descrH(100.7), Nothing, Nothing, Nothing, ""))
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)

        Dim axe As New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False)
        axe.ID = AddPolyline(host, 0, 0, 30, 40, 30, 70)
        axe.Add(New piket(30, 40))
        axe.Add(New piket(30, 70))
        Dim trs As New Trassa(0, 0, axe)
        trs.TypeComm = "Водопровод"
        trs.SolutionName = "В1"
        trs.INDEX_PIK = ""
        trs.Trubs.Clear() ' the route's own pipes give way to the test's
        Dim x As Double = 0
        For Each len As Double In {50, 30}
            Dim trb As New Communic(New piket(x, 0, New descrH(98), Nothing, New piket(x + len, 0, New descrH(98))), True, True)
            trb.MyTrassa = trs
            trb.Dia_project = 200
            trs.Trubs.Add(trb)
            x += len
        Next
        psm_Vars.PrTrasses.Add(trs)
        psm_Vars.ActiveTrassa = trs
        psm_Vars.ActiveTrassaIndex = 0
        frm.INTF_COMM_CALC_PROFIL(False, True)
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

End Class
