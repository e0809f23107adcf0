Imports System.Reflection
Imports psm_ac.PanelCommands
Imports psm_ac.psm_Cmd
Imports obmevel

''' <summary>
''' Jobs of the main panel over a drawing that was saved with its project routes and opened again:
''' the panel, opened behind the licence checks (APP_INIT, FIRST_START, LOAD_DB, PSM_SHOW_MAIN),
''' loads the drawing by its own auto-load; then the plan output and the well constructor.
''' </summary>
<Collection("psm_ac")>
Public Class ReloadAndPlanTests

    ''' <summary>The panel as APP_START opens it once a licence has passed, over the active drawing.</summary>
    Private Shared Function StartPanel() As FrmMain
        If psm_acad_Global.Fmain_ IsNot Nothing Then CType(psm_acad_Global.Fmain_, Form).Close()
        Commander.APP_INIT()
        psm_ac.acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        psm_commads.FIRST_START(False, False)
        Commander.LOAD_DB()
        Commander.PSM_SHOW_MAIN(True, False, False)
        Return CType(psm_acad_Global.Fmain_, FrmMain)
    End Function

    ''' <summary>
    ''' A drawing file holding two project routes added the way the panel adds them: a water main
    ''' В1 on an axis of three points with two pipes (50 m and 30 m, axis at 98 m) and a sewer К1
    ''' of one pipe, each kept in the drawing. With heat, В1 is a heat network whose default
    ''' section is a channel 2 m wide in plan.
    ''' </summary>
    Private Shared Function SavedDrawingWithRoutes(Optional ByVal heat As Boolean = False) As String
        Dim h As New CadHost.Host(Path.GetDirectoryName(GetType(ReloadAndPlanTests).Assembly.Location))
        h.Load("psm_ac")
        Dim frm As FrmMain = StartPanel()
        psm_Vars.PrTrasses.Clear()
        For Each r In {New With {.Name = "В1", .Type = If(heat, "Теплосеть", "Водопровод"), .XY = {0.0, 0, 30, 40, 30, 70}, .Lens = {50.0, 30}},
                       New With {.Name = "К1", .Type = "Бытовая канализация", .XY = {40.0, 0, 40, 60}, .Lens = {60.0}}}
            Dim pl As New Polyline
            For i As Integer = 0 To r.XY.Length - 1 Step 2
                pl.AddVertexAt(pl.NumberOfVertices, New Point2d(r.XY(i), r.XY(i + 1)), 0, 0, 0)
            Next
            Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
                CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(h.Database), OpenMode.ForWrite), BlockTableRecord).AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
            End Using
            Dim name As String = ""
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
                Assert.True(psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(False, pl.Handle.ToString(), r.Name, name, False))
            End Using
            Dim trs As Trassa = CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().Single(Function(t) t.AXE.ID = pl.Handle.ToString())
            trs.TypeComm = r.Type
            trs.Trubs.Clear()
            Dim x As Double = 0
            For i As Integer = 0 To r.Lens.Length - 1
                Dim len As Double = r.Lens(i)
                Dim trb As New Communic(New piket(x, 0, New descrH(98), Nothing, New piket(x + len, 0, New descrH(98))), True, True)
                trb.AXE.PlanSegment = psm_User.functions.MakeLine(New piket(r.XY(2 * i), r.XY(2 * i + 1)), New piket(r.XY(2 * i + 2), r.XY(2 * i + 3)))
                trb.MyTrassa = trs
                trb.Dia_project = 200
                trs.Trubs.Add(trb)
                x += len
            Next
            trs.SaveLocal_MainData()
            trs.SaveLocal_Data_Segments()
            If heat AndAlso r.Name = "В1" Then
                ' the section as the panel adds one, made the route's default as its section OK does
                Using d As New Dialogs(Function(f) Dialogs.Type(f, "ТС 2x219"))
                    frm.ToolAddSec.PerformClick()
                End Using
                Dim sec As psm_uni_Sec.psm_Universal_Sec = psm_Vars.psm_lib.Secs.FindByName("ТС 2x219")
                sec.SecType = psm_constants.TP_KAN_ZP
                sec.uTCount = "2"
                For Each t As psm_uni_Sec.SecTruba In {sec.Truba1, sec.Truba2}
                    t.EDIT_DIAMETR = "219:300"
                    t.DIST_AXE.SetSize(400, 0, 600, 150)
                Next
                trs.prdefSec = psm_User.functions.Usec_Copy(sec)
                psm_acad_Global.ObjAcfNet.acadnet_Project_Xrec_DefaultSec_Rewrite(trs)
            End If
        Next
        Dim file As String = Path.Combine(Path.GetTempPath(), "psm_reload_" & Guid.NewGuid().ToString("N") & ".dwg")
        h.Save(file)
        frm.Close()
        Return file
    End Function

    ''' <summary>
    ''' The drawing opened in a new session and the panel started over it; its auto-load timer runs
    ''' the load from the drawing. Then existing ground of two triangles (100 to 101 m), as the
    ''' other panel tests give it.
    ''' </summary>
    Private Shared Function Reopen(ByVal file As String, ByRef h As CadHost.Host, ByVal seen As List(Of String)) As FrmMain
        psm_Vars.PrTrasses.Clear()
        h = New CadHost.Host(Path.GetDirectoryName(GetType(ReloadAndPlanTests).Assembly.Location))
        h.Load("psm_ac")
        h.Open(file)
        Dim frm As FrmMain = StartPanel()
        Using d As New Dialogs()
            Dim till As DateTime = Now.AddSeconds(20)
            Do While frm.TmrAutoLoad.Enabled And Now < till
                Application.DoEvents()
            Loop
            seen.AddRange(d.Seen)
        End Using
        Assert.False(frm.TmrAutoLoad.Enabled)

        psm_Vars.Treangles.Clear()
        psm_Vars.mggtPiketsAll.Clear()
        Dim c() As piket = {New piket(-10, -10, New descrH(100), Nothing, Nothing, Nothing, ""), New piket(60, -10, New descrH(100.5), Nothing, Nothing, Nothing, ""),
                            New piket(60, 90, New descrH(101), Nothing, Nothing, Nothing, ""), New piket(-10, 90, New descrH(100.5), Nothing, Nothing, Nothing, "")}
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(1), c(2)))
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(2), c(3)))
        For Each p As piket In c
            psm_Vars.mggtPiketsAll.Add(p)
        Next
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)
        Return frm
    End Function

    ''' <summary>Chooses the route of this name in the panel's tree, which calculates its profile.</summary>
    Private Shared Function Choose(ByVal frm As FrmMain, ByVal name As String) As Trassa
        Dim trs As Trassa = CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().Single(Function(t) t.SolutionName = name)
        frm.Cat_Solutions.PerformClick()
        Using d As New Dialogs()
            frm.dTree.SelectedNode = frm.dTree.Nodes.Find(trs.AXE.ID, True)(0)
            Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
        End Using
        Assert.Equal(name, psm_Vars.ActiveTrassa.SolutionName)
        Return psm_Vars.ActiveTrassa
    End Function

    Private Shared Function Ents(ByVal db As Database, ByVal layer As String) As List(Of Entity)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim btr As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
            Return btr.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).Where(Function(e) Not e.IsErased AndAlso e.Layer = layer).ToList()
        End Using
    End Function

    <Fact>
    Public Sub ReopenedDrawing_ListsItsRoutes_WithTheirPipes()
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim seen As New List(Of String)
        Dim frm As FrmMain = Reopen(file, h, seen)
        Try
            Assert.True(seen.Count = 0, String.Join(" // ", seen))
            Assert.Equal("Профили проектируемых сетей[2]", frm.dTree.Nodes.Find("PR_TRS", True)(0).Text)
            Using d As New Dialogs()
                frm.commLoadFromAcad.PerformClick() ' "Обновить данные с чертежа" reads them again
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Assert.Equal("Профили проектируемых сетей[2]", frm.dTree.Nodes.Find("PR_TRS", True)(0).Text)
            Dim trs As Trassa = Choose(frm, "В1")
            Assert.Equal("Водопровод", trs.TypeComm)
            Assert.Equal({0.0, 50.0}, trs.Trubs.Cast(Of Communic)().Select(Function(t) t.AXE.x))
            Assert.Equal({50.0, 80.0}, trs.Trubs.Cast(Of Communic)().Select(Function(t) t.AXE.base.x))
            Assert.All(trs.Trubs.Cast(Of Communic)(), Sub(t) Assert.Equal(98, t.AXE.H1.H, 6))
            Assert.Single(Choose(frm, "К1").Trubs)
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub PlanOutput_OutlinesHeatNetworks()
        ' no heat network: nothing to outline, and no fill to send back
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = Reopen(file, h, New List(Of String))
        Try
            frm.ToolOutPlan.PerformClick()
            Assert.Empty(Ents(h.Database, "_PSM_PLAN_KONTUR"))
            Assert.Empty(Ents(h.Database, "_PSM_PLAN_SOLID"))
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try

        file = SavedDrawingWithRoutes(True)
        frm = Reopen(file, h, New List(Of String))
        Try
            For run As Integer = 1 To 2 ' a second output replaces the first
                frm.ToolOutPlan.PerformClick()
                ' the heat network only, 1 m each side of its axis (0,0)-(30,40)-(30,70)
                Dim kontur As Polyline = Assert.IsType(Of Polyline)(Assert.Single(Ents(h.Database, "_PSM_PLAN_KONTUR")))
                Assert.True(kontur.Closed)
                Assert.Equal(6, kontur.NumberOfVertices)
                Assert.Equal(New Point2d(-0.8, 0.6), kontur.GetPoint2dAt(0))
                Assert.Equal(New Point2d(29, 70), kontur.GetPoint2dAt(2))
                Assert.Equal(New Point2d(31, 70), kontur.GetPoint2dAt(3))
                Assert.Equal(New Point2d(0.8, -0.6), kontur.GetPoint2dAt(5))
                Assert.IsType(Of Hatch)(Assert.Single(Ents(h.Database, "_PSM_PLAN_SOLID")))
            Next
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub WellConstructor_ShowsTypicalSolutions()
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = Reopen(file, h, New List(Of String))
        Try
            ' the water main's wells shown and calculated, the constructor switched on, then a
            ' right click on the well between the two pipes
            Dim trs As Trassa = Choose(frm, "В1")
            trs.SetVisColodec(True)
            trs.COLODS_DEFAULT_CALC(Nothing, Nothing)
            frm.Colodec_Constructor.PerformClick()
            Dim p As System.Drawing.Point = CType(GetType(FrmMain).GetMethod("Picture_Sys_PiketToPoint", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(frm, {New piket(50 * trs.ms.x, 98, Nothing, Nothing, Nothing, Nothing, ""), False}), System.Drawing.Point)
            Using d As New Dialogs()
                GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm.pBox, {New MouseEventArgs(MouseButtons.Right, 1, p.X, p.Y, 0)})
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Assert.Contains("Типовые решения", frm.pBox.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

End Class
