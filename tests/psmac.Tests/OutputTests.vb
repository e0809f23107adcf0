Imports System.Reflection
Imports psm_ac.PanelCommands
Imports psm_ac.psm_Cmd
Imports obmevel

''' <summary>
''' The program's central outputs as the main panel joins them: the panel opened behind the
''' licence checks (APP_INIT, FIRST_START, LOAD_DB, PSM_SHOW_MAIN) over a drawing with a project
''' route, the panel's own controls and late-bound calls into psm_ac, then the output drawing.
''' </summary>
<Collection("psm_ac")>
Public Class OutputTests

    ''' <summary>A control of the panel that FrmMain keeps Friend, by name.</summary>
    Private Shared Function Ctl(Of T)(ByVal frm As FrmMain, ByVal name As String) As T
        Return CType(GetType(FrmMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    ''' <summary>The entities of a block (model space when none is given) of the drawing.</summary>
    Private Shared Function Ents(ByVal db As Database, Optional ByVal blk As ObjectId = Nothing) As List(Of Entity)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            If blk.IsNull Then blk = SymbolUtilityServices.GetBlockModelSpaceId(db)
            Dim btr As BlockTableRecord = CType(tr.GetObject(blk, OpenMode.ForRead), BlockTableRecord)
            Return btr.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).Where(Function(e) Not e.IsErased).ToList()
        End Using
    End Function

    ''' <summary>
    ''' The panel as APP_START opens it once a licence has passed, over existing ground of two
    ''' triangles (100 to 101 m). A plan axis of three points is added as a project route the way
    ''' the panel adds one, made a water main of two pipes (50 m and 30 m, axis at 98 m) kept in the
    ''' drawing, and chosen in the panel's tree, which calculates its profile.
    ''' </summary>
    Private Shared Function OpenPanelWithRoute(ByRef h As CadHost.Host) As FrmMain
        h = New CadHost.Host(Path.GetDirectoryName(GetType(OutputTests).Assembly.Location))
        h.Load("psm_ac")
        If psm_acad_Global.Fmain_ IsNot Nothing Then CType(psm_acad_Global.Fmain_, Form).Close()
        Commander.APP_INIT()
        psm_ac.acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        psm_commads.FIRST_START(False, False)
        Commander.LOAD_DB()
        Commander.PSM_SHOW_MAIN(True, False, False)
        Dim frm As FrmMain = CType(psm_acad_Global.Fmain_, FrmMain)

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
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)

        Dim pl As New Polyline
        For Each xy As Double() In {New Double() {0, 0}, New Double() {30, 40}, New Double() {30, 70}}
            pl.AddVertexAt(pl.NumberOfVertices, New Point2d(xy(0), xy(1)), 0, 0, 0)
        Next
        Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
            CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(h.Database), OpenMode.ForWrite), BlockTableRecord).AppendEntity(pl)
            tr.AddNewlyCreatedDBObject(pl, True)
            tr.Commit()
        End Using
        Dim name As String = ""
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
            Assert.True(psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(False, pl.Handle.ToString(), "В1", name, False))
        End Using
        ' the type as chosen in the property grid, the pipes as the profile editor leaves them
        Dim trs As Trassa = psm_Vars.PrTrasses(0)
        trs.TypeComm = "Водопровод"
        trs.Trubs.Clear() ' the route's own pipes give way to the test's
        Dim x As Double = 0
        For Each len As Double In {50, 30}
            Dim trb As New Communic(New piket(x, 0, New descrH(98), Nothing, New piket(x + len, 0, New descrH(98))), True, True)
            trb.MyTrassa = trs
            trb.Dia_project = 200
            trs.Trubs.Add(trb)
            x += len
        Next
        trs.SaveLocal_MainData()
        trs.SaveLocal_Data_Segments()

        frm.Cat_Solutions.PerformClick()
        Using d As New Dialogs()
            frm.dTree.SelectedNode = frm.dTree.Nodes.Find(pl.Handle.ToString(), True)(0)
            Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
        End Using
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

    <Fact>
    Public Sub Section_DrawnWithThePipesCircles()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithRoute(h)
        Try
            ' a new section of the project as the panel adds one, made two 219 mm pipes in 300 mm
            ' insulation, 600 mm apart, in a filled channel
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
