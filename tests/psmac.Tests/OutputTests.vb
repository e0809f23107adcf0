Imports obmevel

''' <summary>
''' The program's central outputs as the main panel joins them: the panel opened behind the
''' licence checks (APP_INIT, FIRST_START, LOAD_DB, PSM_SHOW_MAIN) over a drawing with a project
''' route, the panel's own controls and late-bound calls into psm_ac, then the output drawing.
''' </summary>
<Collection("psm_ac")>
Public Class OutputTests

    ''' <summary>
    ''' The panel as APP_START opens it once a licence has passed, over existing ground of two
    ''' triangles (100 to 101 m). A plan axis of three points is added as a project route the way
    ''' the panel adds one, made a water main of two pipes (50 m and 30 m, axis at 98 m) kept in the
    ''' drawing, and chosen in the panel's tree, which calculates its profile.
    ''' </summary>
    Private Shared Function OpenPanelWithRoute(ByRef h As CadHost.Host) As FrmMain
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Dim trs As Trassa = NewRoute(h, "В1", "Водопровод", 0, 0, 30, 40, 30, 70)
        AddPipes(trs, 98, 50, 30) ' the pipes as the profile editor leaves them
        trs.SaveLocal_MainData()
        trs.SaveLocal_Data_Segments()

        ChooseInTree(frm, trs.AXE.ID)
        Return frm
    End Function

    <Fact>
    Public Sub Profile_DrawnWithGroundPipeAndHeader()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithRoute(h)
        Try
            ' the header library, as the panel's "load headers" item fills it from a drawing
            psm_acad_Global.ObjAcCmd.COMM_IMPORT_SHAPKY(Path.Combine(psm_function_system.sys_GetAppPathWork(True), "RESOURCES", "acad_shapky.dwg"))
            psm_acad_Global.ObjAcCmd.COMM_LOAD_SHAPKY_TREE()
            Assert.Equal({"ВОДОПРОВОД", "КАНАЛИЗАЦИЯ"}, psm_Vars.Libs_Shaps.Cast(Of Shap)().Select(Function(s) s.Name))

            Dim plan As Autodesk.AutoCAD.ApplicationServices.Document = h.ActiveDocument
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Вывести"))
                frm.Tool_acadprofilOut.PerformButtonClick()
                Assert.True(d.Seen.Count = 1 AndAlso d.Seen(0).StartsWith("FrmFormatky"), String.Join(" // ", d.Seen))
            End Using
            h.RunQueued()
            Assert.Equal("ВОДОПРОВОД", psm_Vars.ActiveTrassa.ShapkaName) ' the water main's default header
            Assert.NotSame(plan, h.ActiveDocument) ' the profile goes into a new drawing

            Dim br As BlockReference = Assert.Single(Ents(h.Database).OfType(Of BlockReference)())
            Dim prof As List(Of Entity) = Ents(h.Database, br.BlockTableRecord)
            Dim ground As Polyline = prof.OfType(Of Polyline)().Single(Function(p) p.Layer = "_PSM_GEO_ZEM_BLACK")
            Assert.Equal(0, ground.GetPoint2dAt(0).X, 6)
            Assert.Equal(100.121429, ground.GetPoint2dAt(0).Y, 6) ' the ground under the route's start
            Dim pipeTop As Polyline = prof.OfType(Of Polyline)().Single(Function(p) p.Layer = "_PSM_TRASSA_TRUBA_VERH")
            Assert.Equal(98.1, pipeTop.GetPoint2dAt(0).Y, 6)
            Dim texts As List(Of DBText) = prof.OfType(Of DBText)().ToList()
            ' the header's captions, left of the profile, and its rows filled at the pipe ends
            Dim caption As DBText = texts.Single(Function(t) t.TextString = "Отметки земли, м")
            Assert.True(caption.Position.X < 0)
            Dim blk As DBText = texts.First(Function(t) t.Layer = "_PSM_TABL_PIK_BLK")
            Assert.Equal("100,12", blk.TextString)
            Assert.Equal(caption.Position.Y, blk.Position.Y, 6)
            Assert.Contains(texts, Function(t) t.Layer = "_PSM_TABL_PIK_LEN" AndAlso t.TextString = "50,00")
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The profile at a vertical scale of 1:50 (ms.y = 2), the first pipe insulated on top as the
    ''' profile editor's menu adds it (150 mm): the layer starts at the axis plus the 200 mm pipe, both
    ''' at the vertical scale.
    ''' </summary>
    <Fact>
    Public Sub Profile_TopInsulationAtTheVerticalScale()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithRoute(h)
        Try
            psm_acad_Global.ObjAcCmd.COMM_IMPORT_SHAPKY(Path.Combine(psm_function_system.sys_GetAppPathWork(True), "RESOURCES", "acad_shapky.dwg"))
            psm_acad_Global.ObjAcCmd.COMM_LOAD_SHAPKY_TREE()
            Dim trb As Communic = psm_Vars.ActiveTrassa.Trubs(0)
            psm_Vars.ActiveTrassa.masy = "50"
            trb.TpIzo = New TeploIzo(trb.AXE.x, trb.AXE.base.x)
            trb.TpIzo.TypePosIzo = "сверху"
            psm_Vars.ActiveTrassa.SaveLocal_MainData()
            psm_Vars.ActiveTrassa.SaveLocal_Data_Segments()
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Вывести"))
                frm.Tool_acadprofilOut.PerformButtonClick()
            End Using
            h.RunQueued()
            Dim br As BlockReference = Assert.Single(Ents(h.Database).OfType(Of BlockReference)())
            Dim izo As Polyline = Ents(h.Database, br.BlockTableRecord).OfType(Of Polyline)().Single(Function(p) p.Layer = "_PSM_TRASSA_TRUBA_NIZ" AndAlso p.Closed)
            Assert.Equal((98 + 0.2) * 2, izo.GetPoint2dAt(0).Y, 6)
            Assert.Equal((98 + 0.2 + 0.15) * 2, izo.GetPoint2dAt(1).Y, 6)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A header drawing whose two templates stand on one layer gives the header library that
    ''' header once.
    ''' </summary>
    <Fact>
    Public Sub Headers_TwoOnOneLayer_LoadedOnce()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            Dim file As String = Path.Combine(Path.GetTempPath(), "psm_shapky_one_layer.dwg")
            IO.File.WriteAllText(file, IO.File.ReadAllText(Path.Combine(psm_function_system.sys_GetAppPathWork(True), "RESOURCES", "acad_shapky.dwg")).
                                 Replace("layer ""КАНАЛИЗАЦИЯ""", "layer ""ВОДОПРОВОД"""))
            psm_acad_Global.ObjAcCmd.COMM_IMPORT_SHAPKY(file)
            Assert.Equal({"ВОДОПРОВОД"}, psm_Vars.Libs_Shaps.Cast(Of Shap)().Select(Function(s) s.Name))
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Section_DrawnWithThePipesCircles()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithRoute(h)
        Try
            ' a new section of the project as the panel adds one, made two 219 mm pipes in 300 mm
            ' insulation, 600 mm apart, in a filled channel
            Dim sec As psm_uni_Sec.psm_Universal_Sec = AddHeatSection(frm)
            frm.Cat_Secs.PerformClick()
            frm.dTree.SelectedNode = frm.dTree.Nodes.Find("0", True)(0)
            Assert.Same(sec, psm_Vars.uActiveSec)

            Dim answers As New Queue(Of String)({"1000,2000"})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Using d As New Dialogs()
                Ctl(Of ToolStripMenuItem)(frm, "mnuDrawSecToDWG").PerformClick()
                Assert.Empty(d.Seen)
            End Using
            Dim pipes As List(Of Ellipse) = Ents(h.Database).OfType(Of Ellipse)().Where(Function(e) e.Layer = "_PSM_SECHENIE_TRUBA").ToList()
            Assert.Equal(2, pipes.Count)
            ' at the picked point, the first pipe 400 mm right of the channel's inner wall
            Assert.Equal(New Point3d(1400, 2150, 0), pipes(0).Center)
            Assert.Equal(New Point3d(2000, 2150, 0), pipes(1).Center)
            Assert.All(pipes, Sub(e) Assert.Equal(109.5, e.MajorRadius, 6))
            Assert.Equal(2, Ents(h.Database).OfType(Of Ellipse)().Count(Function(e) e.Layer = "_PSM_SECHENIE_TRUBA_IZOLACIA"))
        Finally
            frm.Close()
        End Try
    End Sub

End Class
