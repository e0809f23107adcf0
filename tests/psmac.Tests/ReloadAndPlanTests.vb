Imports obmevel

''' <summary>
''' Jobs of the main panel over a drawing that was saved with its project routes and opened again:
''' the panel, opened behind the licence checks (APP_INIT, FIRST_START, LOAD_DB, PSM_SHOW_MAIN),
''' loads the drawing by its own auto-load; then the plan output and the well constructor.
''' </summary>
<Collection("psm_ac")>
Public Class ReloadAndPlanTests

    ''' <summary>
    ''' A drawing file holding two project routes added the way the panel adds them: a water main
    ''' В1 on an axis of three points with two pipes (50 m and 30 m, axis at 98 m) and a sewer К1
    ''' of one pipe, each kept in the drawing. With heat, В1 is a heat network whose default
    ''' section is a channel 2 m wide in plan.
    ''' </summary>
    Private Shared Function SavedDrawingWithRoutes(Optional ByVal heat As Boolean = False) As String
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanel(h)
        psm_Vars.PrTrasses.Clear()
        For Each r In {New With {.Name = "В1", .Type = If(heat, "Теплосеть", "Водопровод"), .XY = {0.0, 0, 30, 40, 30, 70}, .Lens = {50.0, 30}},
                       New With {.Name = "К1", .Type = "Бытовая канализация", .XY = {40.0, 0, 40, 60}, .Lens = {60.0}}}
            Dim trs As Trassa = NewRoute(h, r.Name, r.Type, r.XY)
            AddPipes(trs, 98, r.Lens)
            For i As Integer = 0 To r.Lens.Length - 1
                trs.Trubs(i).AXE.PlanSegment = psm_User.functions.MakeLine(New piket(r.XY(2 * i), r.XY(2 * i + 1)), New piket(r.XY(2 * i + 2), r.XY(2 * i + 3)))
            Next
            trs.SaveLocal_MainData()
            trs.SaveLocal_Data_Segments()
            If heat AndAlso r.Name = "В1" Then
                ' the section as the panel adds one, made the route's default as its section OK does
                Dim sec As psm_uni_Sec.psm_Universal_Sec = AddHeatSection(frm)
                trs.prdefSec = psm_User.functions.Usec_Copy(sec)
                psm_acad_Global.ObjAcfNet.acadnet_Project_Xrec_DefaultSec_Rewrite(trs)
            End If
        Next
        Dim file As String = Path.Combine(Path.GetTempPath(), "psm_reload_" & Guid.NewGuid().ToString("N") & ".dwg")
        h.Save(file)
        frm.Close()
        Return file
    End Function

    ''' <summary>Chooses the route of this name in the panel's tree, which calculates its profile.</summary>
    Private Shared Function Choose(ByVal frm As FrmMain, ByVal name As String) As Trassa
        Dim trs As Trassa = CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().Single(Function(t) t.SolutionName = name)
        ChooseInTree(frm, trs.AXE.ID)
        Assert.Equal(name, psm_Vars.ActiveTrassa.SolutionName)
        Return psm_Vars.ActiveTrassa
    End Function

    <Fact>
    Public Sub ReopenedDrawing_ListsItsRoutes_WithTheirPipes()
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim seen As New List(Of String)
        Dim frm As FrmMain = OpenPanelLoaded(file, h, seen)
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
    Public Sub Reload_WithTheNetworksStepOff_KeepsTheDesignedNetworks()
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(file, h, New List(Of String))
        Dim mode As String = psm_Vars.psmSettings.RELOADMODE
        Try
            Assert.Equal(3, psm_Vars.PrComms.Count)
            psm_Vars.psmSettings.RELOADMODE = "0110111" ' a selective reload without the designed networks
            Using d As New Dialogs()
                frm.commLoadFromAcad.PerformClick()
            End Using
            Assert.Equal(3, psm_Vars.PrComms.Count)
        Finally
            psm_Vars.psmSettings.RELOADMODE = mode
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub PlanOutput_OutlinesHeatNetworks()
        ' no heat network: nothing to outline, and no fill to send back
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(file, h, New List(Of String))
        Try
            frm.ToolOutPlan.PerformClick()
            Assert.Empty(Ents(h.Database, "_PSM_PLAN_KONTUR"))
            Assert.Empty(Ents(h.Database, "_PSM_PLAN_SOLID"))
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try

        file = SavedDrawingWithRoutes(True)
        frm = OpenPanelLoaded(file, h, New List(Of String))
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
        Dim frm As FrmMain = OpenPanelLoaded(file, h, New List(Of String))
        Try
            ' the water main's wells shown and calculated, the constructor switched on, then a
            ' right click on the well between the two pipes
            Dim trs As Trassa = Choose(frm, "В1")
            trs.SetVisColodec(True)
            trs.COLODS_DEFAULT_CALC(Nothing, Nothing)
            frm.Colodec_Constructor.PerformClick()
            Dim p As System.Drawing.Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(50 * trs.ms.x, 98, Nothing, Nothing, Nothing, Nothing, ""), False), System.Drawing.Point)
            Using d As New Dialogs()
                Mouse(frm.pBox, "MouseDown", MouseButtons.Right, p)
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Assert.Contains("Типовые решения", frm.pBox.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub AddSolutionsFromDwgFile_BringsInTheFilesRoutes_NotCopiesOfTheActiveDrawings()
        Dim file As String = SavedDrawingWithRoutes()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            NewRoute(h, "Т1", "Теплосеть", 0, 100, 50, 100) ' the active drawing's own route
            ' "Добавить решения из DWG-файла": the file dialog opens on the saved drawing's name, Open pressed
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Open"))
                frm.DiaOpen.FileName = file
                frm.mnuAdd_trassa_fromFileDWG.PerformClick()
                Assert.True(d.Seen.Count = 1, String.Join(" // ", d.Seen))
            End Using
            Assert.Equal({"В1_из файла", "К1_из файла", "Т1"}, CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().Select(Function(t) t.SolutionName).OrderBy(Function(n) n))
            Assert.Equal("Профили проектируемых сетей[3]", frm.dTree.Nodes.Find("PR_TRS", True)(0).Text)
            Dim trs As Trassa = Choose(frm, "В1_из файла")
            Assert.Equal("Водопровод", trs.TypeComm)
            Assert.Equal({0.0, 50.0}, trs.Trubs.Cast(Of Communic)().Select(Function(t) t.AXE.x))
            Assert.All(trs.Trubs.Cast(Of Communic)(), Sub(t) Assert.Equal(200, t.Dia_project))
            Assert.All(trs.Trubs.Cast(Of Communic)(), Sub(t) Assert.Equal(98, t.AXE.H1.H, 6))
            Assert.Equal("Бытовая канализация", Choose(frm, "К1_из файла").TypeComm)
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' The solutions of a saved drawing read while another drawing is active: the heat network
    ''' comes with its default section from the file, and the file's database is closed once read.
    ''' </summary>
    <Fact>
    Public Sub SolutionsFromDwgFile_BringTheirDefaultSection_AndTheFileIsClosed()
        Dim file As String = SavedDrawingWithRoutes(True)
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            Dim trss As List(Of Trassa) = psm_ac.psm_Cmd.psm_commads.COMM_LOAD_SOLUTION_FROM_DWG(file).Cast(Of Trassa)().ToList()
            Assert.Equal({"В1", "К1"}, trss.Select(Function(t) t.SolutionName).OrderBy(Function(n) n))
            Assert.Equal("ТС 2x219", trss.Single(Function(t) t.SolutionName = "В1").prdefSec?.Name)
            Assert.All(trss, Sub(t) Assert.True(CType(t.acad_Db, Database).IsDisposed))
        Finally
            frm.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    ''' <summary>
    ''' PSM_MLEADER_XY_REPLACE on the two coordinate leaders that PSM_TRS_COORD_XY puts at the ends of a route the
    ''' panel adds, in a drawing saved and opened again: each is replaced by a leader whose lines and axis names are
    ''' swapped (the code splits the text at the CR, so the new text starts with the LF; Trim leaves it out).
    ''' </summary>
    <Fact>
    Public Sub ReopenedDrawing_MLeaderXyReplace_SwapsTheLeadersTexts()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        NewRoute(h, "В1", "Водопровод", 10, 0, 30, 40)
        Assert.True(h.Run("PSM_TRS_COORD_XY"))
        Dim file As String = Path.Combine(Path.GetTempPath(), "psm_mleader_" & Guid.NewGuid().ToString("N") & ".dwg")
        h.Save(file)
        frm.Close()
        h = NewHost()
        h.Open(file)
        IO.File.Delete(file)
        Dim leaders As String() = Ents(h).OfType(Of MLeader)().Select(Function(m) m.Handle.ToString()).ToArray()
        Assert.Equal(2, leaders.Length)
        Assert.True(h.Run("PSM_MLEADER_XY_REPLACE", String.Join(" ", leaders)))
        Dim texts As List(Of String) = Ents(h).OfType(Of MLeader)().Select(Function(m) m.MText.Text.Trim()).ToList()
        Assert.Equal({"X=10.00" & vbCrLf & "Y=0.00", "X=30.00" & vbCrLf & "Y=40.00"}, texts)
    End Sub

    ''' <summary>
    ''' Well numbers of a cable duct of two pipes with all wells shown, from 1 as the number
    ''' dialog offers: 1 and 2 at the pipes' starts, 3 at the route's end.
    ''' </summary>
    <Fact>
    Public Sub WellNumbers_OfACableDuct_RunOnToTheLastWell()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            Dim trs As Trassa = NewRoute(h, "Т1", "Кабельная канализация", 0, 0, 30, 40, 30, 70)
            AddPipes(trs, 98, 50, 30)
            trs.SaveLocal_Data_Segments()
            ChooseInTree(frm, trs.AXE.ID)
            Dim xy() As Double = {0, 0, 30, 40, 30, 70}
            For i As Integer = 0 To 1
                Dim trb As Communic = psm_Vars.ActiveTrassa.Trubs(i)
                trb.AXE.PlanSegment = psm_User.functions.MakeLine(New piket(xy(2 * i), xy(2 * i + 1)), New piket(xy(2 * i + 2), xy(2 * i + 3)))
                trb.LColVis = True
                trb.RColVis = True
            Next
            Using d As New Dialogs(Function(f) Dialogs.Type(f, "1"))
                psm_ac.psm_Cmd.psm_commads.COMM_ADD_VINOSKA()
            End Using
            Assert.Equal({"1", "2", "3"}, Ents(h.Database, "_PSM_C_NUM").OfType(Of DBText)().Select(Function(t) t.TextString))
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Supports on a route of 100 m: a series of three every 10 m on from the point at 10 m,
    ''' numbered from 1, then one more by itself at 70 m. Each is an entry of its own, with its
    ''' number and its outline.
    ''' </summary>
    <Fact>
    Public Sub Supports_InASeriesAndOneByOne_EachKeepItsNumberAndOutline()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            psm_Vars.Poverhs.Clear()
            Dim trs As Trassa = NewRoute(h, "Н1", "Водопровод", 0, 0, 100, 0)
            Dim answers As New Queue(Of String)({"10,0", "70,0"})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Dim pov As New ObjPoverh("Опора", 1200, 600, "")
            pov.opStartNum = 1
            pov.opDist = 10000
            pov.opCountCreate = 3
            Assert.True(psm_ac.psm_Cmd.psm_commads.COMM_ADD_OPORA(trs, pov))
            pov.opDist = 0
            Assert.True(psm_ac.psm_Cmd.psm_commads.COMM_ADD_OPORA(trs, pov))
            h.Input = Nothing
            Dim ops As List(Of ObjPoverh) = psm_Vars.Poverhs.Cast(Of ObjPoverh)().ToList()
            Assert.Equal({"оп1", "оп2", "оп3", "оп1"}, ops.Select(Function(o) o.opNum))
            ' the outline's first corner is 0.3 m before the support's point
            Assert.Equal({20.0, 30, 40, 70}, ops.Select(Function(o) Math.Round(o.AXE.x + 0.3, 6)))
            Assert.Equal(4, ops.Select(Function(o) o.AXE.ID).Distinct().Count())
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A new drawing from the profile template: the queued _NEW runs while FILEDIA is still 0, so it
    ''' takes the template from the command line; FILEDIA is 1 again once it has run.
    ''' </summary>
    <Fact>
    Public Sub NewDrawingFromTemplate_NewRunsWithTheFileDialogOff()
        Dim h As CadHost.Host = NewHost()
        Dim plan As Autodesk.AutoCAD.ApplicationServices.Document = h.ActiveDocument
        Dim template As String = Path.Combine(psm_function_system.sys_GetAppPathWork(True), "RESOURCES", "psm_profil.dwg")
        Try
            psm_ac.acad_function_net.acadnet_document_add_and_activate(template)
            Assert.Equal(0, CInt(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("FILEDIA")))
            h.RunQueued()
            Assert.Equal(1, CInt(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("FILEDIA")))
            Assert.NotSame(plan, h.ActiveDocument)
        Finally
            Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("FILEDIA", 1)
        End Try
    End Sub

End Class
