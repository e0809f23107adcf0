Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports obmevel.psm_knl.psm_pos_classes

''' <summary>
''' Jobs on a route as the program keeps it: its files (XML, zipped PSL, binary), undo and redo,
''' and its POS sections. The route's axis is a polyline of a host drawing (CadHost.Host with
''' psm_ac loaded), which the kernel reaches through psm_ac.dll beside it.
''' </summary>
<Collection("kernel files")>
Public Class RouteTests

    Private Shared host As CadHost.Host

    ''' <summary>
    ''' A water main of two pipes (50 m, 30 m) over flat ground at 100 m; its plan axis is a
    ''' polyline of three points on layer "В1" of the host drawing.
    ''' </summary>
    Friend Shared Function SmallRoute() As Trassa
        If host Is Nothing Then
            host = New CadHost.Host(Path.GetDirectoryName(GetType(RouteTests).Assembly.Location))
            host.Load("psm_ac")
        End If
        If psm_Vars.psmSettings Is Nothing Then psm_Vars.psmSettings = psm_function_system.sys_Load_Settings()
        Dim pl As New Polyline
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(30, 40), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(30, 70), 0, 0, 0)
        Dim axe As New piket(0, 0)
        axe.ID = AddToDrawing(pl, "В1")
        axe.Add(New piket(30, 40))
        axe.Add(New piket(30, 70))
        Dim trs As New Trassa(98.5, 97.7, axe)
        trs.TypeComm = "Водопровод"
        trs.RelefLines.Add(New piket(0, 0, New descrH(100), Nothing, New piket(80, 0, New descrH(100))))
        trs.Trubs.Clear() ' the route's own pipes give way to the test's
        Dim x As Double = 0
        For Each seg As Double() In {New Double() {50, 98.5, 98.0}, New Double() {30, 98.0, 97.7}}
            Dim ax As New piket(x, 0, New descrH(seg(1)), Nothing, New piket(x + seg(0), 0, New descrH(seg(2))))
            Dim trb As New Communic(ax, True, True)
            trb.MyTrassa = trs
            trb.Dia_project = 200
            trs.Trubs.Add(trb)
            x += seg(0)
        Next
        trs.UpdateDataComms()
        Return trs
    End Function

    Private Shared Function AddToDrawing(ByVal e As Entity, ByVal layer As String) As String
        Dim db As Database = host.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
            If Not lt.Has(layer) Then
                Dim ltr As New LayerTableRecord With {.Name = layer}
                lt.Add(ltr)
                tr.AddNewlyCreatedDBObject(ltr, True)
            End If
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim ms As BlockTableRecord = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
            e.Layer = layer
            Dim id As ObjectId = ms.AppendEntity(e)
            tr.AddNewlyCreatedDBObject(e, True)
            tr.Commit()
            Return id.Handle.ToString()
        End Using
    End Function

    Private Shared Function TempName(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "psmknl_" & Guid.NewGuid().ToString("N") & ext)
    End Function

    Private Shared Sub AssertSameRoute(ByVal back As Trassa)
        Assert.NotNull(back)
        Assert.Equal("Водопровод", back.TypeComm)
        Assert.Equal("В1", back.SolutionName)
        Assert.Equal(3, back.AXE.Count())
        Assert.Equal(80.0, back.Get_Len_Full(), 6)
        Assert.Equal(2, back.Trubs.Count)
        Assert.Equal(97.7, back.Trubs(1).AXE.base.H1.H, 6)
        Assert.Equal(200, back.Trubs(0).Dia_project)
    End Sub

    <Fact>
    Public Sub Route_xml_file_read_back_and_zipped_beside_it()
        Dim fn As String = TempName(".XML")
        SmallRoute().SaveXML(fn, False)
        Assert.Contains("Водопровод", File.ReadAllText(fn, Encoding.GetEncoding(1251)))
        AssertSameRoute(psm_function_system.psm_Server_Solution_load(fn, False))
        Assert.True(File.Exists(fn.Replace(".XML", ".PSL")))
    End Sub

    <Fact>
    Public Sub Route_psl_file_read_back_and_replaces_the_xml()
        Dim fn As String = TempName(".XML")
        Dim trs As Trassa = SmallRoute()
        trs.SaveXML(fn, False)
        trs.SaveXML(fn, True)
        Dim psl As String = fn.Replace(".XML", ".PSL")
        Assert.DoesNotContain("Водопровод", File.ReadAllText(psl, Encoding.GetEncoding(1251)))
        AssertSameRoute(psm_function_system.psm_Server_Solution_load(psl, True))
        Assert.False(File.Exists(fn))
    End Sub

    <Fact>
    Public Sub Route_binary_file_read_back()
        Dim fn As String = TempName(".bin")
        Dim trs As Trassa = SmallRoute()
        trs.Trassa_To_Bin(fn)
        Dim back As Trassa = trs.Bin_To_Trassa(fn)
        AssertSameRoute(back)
        Assert.Same(back.Trubs(1), back.Trubs(0).GetNextTrb(1))
    End Sub

    <Fact>
    Public Sub Route_binary_file_holding_a_type_no_route_holds_is_refused()
        Dim fn As String = TempName(".bin")
        Dim trs As Trassa = SmallRoute()
        trs.acad_Db = New Version(1, 0)
        trs.Trassa_To_Bin(fn)
        Using d As New Dialogs()
            Assert.Null(trs.Bin_To_Trassa(fn))
            Assert.Contains("System.Version", Assert.Single(d.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Broken_route_file_gives_nothing()
        Dim fn As String = TempName(".PSL")
        File.WriteAllText(fn, "not a route")
        Assert.Null(psm_function_system.psm_Server_Solution_load(fn, True))
    End Sub

    <Fact>
    Public Sub Undo_and_redo_step_through_the_route_snapshots()
        psm_Vars.PrEditHistoryTrubs.Clear()
        psm_Vars.PrEditRedoHistory.Clear()
        Dim trs As Trassa = SmallRoute()
        psm_Vars.ActiveTrassa = trs
        psm_History.Add_History(trs, True)
        For Each h As Double In {99.0, 99.5}
            psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H = h
            psm_History.Add_History(psm_Vars.ActiveTrassa, False)
        Next
        Assert.Equal(3, trs.GetMyEditHistory().Count)

        Assert.True(psm_History.Undo_History())
        Assert.Equal(99.0, psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H, 6)
        Assert.True(psm_History.Undo_History())
        Assert.Equal(98.5, psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H, 6)
        Assert.Equal(1, psm_Vars.ActiveTrassa.GetMyEditHistory().Count)

        psm_History.Redo_History()
        Assert.Equal(99.0, psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H, 6)
        psm_History.Redo_History()
        Assert.Equal(99.5, psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H, 6)
        Assert.Equal(3, psm_Vars.ActiveTrassa.GetMyEditHistory().Count)
        ' Nothing is left to redo.
        psm_History.Redo_History()
        Assert.Equal(99.5, psm_Vars.ActiveTrassa.Trubs(0).AXE.H1.H, 6)

        psm_History.Reset_History(psm_Vars.ActiveTrassa)
        Assert.Null(psm_Vars.ActiveTrassa.GetMyEditHistory())
    End Sub

    <Fact>
    Public Sub Another_route_keeps_its_own_undo_stack()
        Dim a As Trassa = SmallRoute()
        Dim b As Trassa = SmallRoute()
        psm_History.Add_History(a, True)
        psm_History.Add_History(b, True)
        Assert.NotSame(a.GetMyEditHistory(), b.GetMyEditHistory())
        psm_History.Reset_History(a)
        Assert.Null(a.GetMyEditHistory())
        Assert.NotNull(b.GetMyEditHistory())
        psm_History.Reset_History(b)
    End Sub

    <Fact>
    Public Sub Inverted_heat_route_keeps_each_pipes_wells_and_section()
        Dim trs As Trassa = SmallRoute()
        trs.TypeComm = "Теплосеть"
        trs.Trubs(0).LColVis = True : trs.Trubs(0).RColVis = True : trs.Trubs(0).prSecSt = New psm_uni_Sec.psm_Universal_Sec("С1")
        trs.Trubs(1).LColVis = False : trs.Trubs(1).RColVis = False : trs.Trubs(1).prSecSt = New psm_uni_Sec.psm_Universal_Sec("С2")
        trs.PipeInvert()
        ' The pipes run from the end now: the last one first (from 80 m), with its wells and section.
        Assert.Equal(80.0, trs.Trubs(0).AXE.x, 6)
        Assert.Equal({False, False, True, True}, {trs.Trubs(0).LColVis, trs.Trubs(0).RColVis, trs.Trubs(1).LColVis, trs.Trubs(1).RColVis})
        Assert.Equal({"С2", "С1"}, {trs.Trubs(0).prSecSt.Name, trs.Trubs(1).prSecSt.Name})
    End Sub

    <Fact>
    Public Sub Drawn_well_keeps_its_ground_when_only_the_next_well_has_one_entered()
        Dim trs As Trassa = SmallRoute()
        trs.SetVisColodec(True)
        trs.Trubs(0).R_SelectZemValForColodec = 101 ' entered for the first pipe's right end only; the ground is 100 m
        trs.COLODS_DEFAULT_CALC(Nothing, Nothing)
        Using bmp As New Bitmap(10, 10), gr As Graphics = Graphics.FromImage(bmp)
            trs.COMM_DRAW_ALL_COLODEC(gr, Pens.Black, New piket(0, 0))
        End Using
        Assert.Equal(100.0, trs.Trubs(0).dtColLeft.Hzem0.H1.H, 6)
    End Sub

    ''' <summary>The first pipe of a gas main (0..50 m) drawn at 10 px a metre, its axis about 15 px down.</summary>
    Private Shared Function DrawCasing(ByVal trs As Trassa, ByVal withBeton As Boolean) As Bitmap
        Dim bmp As New Bitmap(600, 40)
        Using gr As Graphics = Graphics.FromImage(bmp)
            trs.Draw_futlar(trs.Trubs(0), 0, 1, 10, 10, gr, New Point(0, 1000), 0, 500, 0, 0, Pens.Black, withBeton)
        End Using
        Return bmp
    End Function

    ''' <summary>The columns of the picture that hold a pixel of this colour.</summary>
    Private Shared Function Columns(ByVal bmp As Bitmap, ByVal c As Color) As List(Of Integer)
        Return Enumerable.Range(0, bmp.Width).Where(Function(x) Enumerable.Range(0, bmp.Height).Any(Function(y) bmp.GetPixel(x, y).ToArgb() = c.ToArgb())).ToList()
    End Function

    <Fact>
    Public Sub Concrete_jacket_of_a_steel_pipe_without_a_casing_is_drawn()
        Dim trs As Trassa = SmallRoute()
        trs.TypeComm = "Газопровод"
        trs.Trubs(0).prFut = Nothing
        trs.Trubs(0).prOboyma = New psmFutlar(400)
        Using bmp As Bitmap = DrawCasing(trs, True)
            Assert.Contains(250, Columns(bmp, Color.Black))
            Assert.Empty(Columns(bmp, Color.Orange))
        End Using
    End Sub

    ''' <summary>Takes the hatched outlines a drawing hands to the main panel.</summary>
    Public Class HatchRecorder
        Public Polygons As New List(Of piket)
        Public Sub _DrawStrihovkaPolygon(ByVal points As piket, ByVal hs As Drawing2D.HatchStyle, ByVal gr As Graphics, ByVal clr As Integer, ByVal forplan As Boolean, ByVal forsec As Boolean)
            Polygons.Add(points)
        End Sub
    End Class

    ''' <summary>The corners of the first hatch of a 400 mm concrete jacket on the first pipe of a route of this type.</summary>
    Private Shared Function JacketHatch(ByVal type As String) As List(Of piket)
        Dim trs As Trassa = SmallRoute()
        trs.TypeComm = type
        trs.Trubs(0).prOboyma = New psmFutlar(400)
        Dim rec As New HatchRecorder
        psm_acad_Global.Fmain_ = rec
        Try
            DrawCasing(trs, True).Dispose()
        Finally
            psm_acad_Global.Fmain_ = Nothing
        End Try
        Dim pts As New List(Of piket)
        Dim p As piket = rec.Polygons(0)
        Do While p IsNot Nothing
            pts.Add(p)
            p = p.base
        Loop
        Return pts
    End Function

    <Fact>
    Public Sub Concrete_jacket_of_a_plastic_pipe_is_hatched_as_one_band()
        Dim pts As List(Of piket) = JacketHatch("Бытовая канализация")
        ' Shoelace area of the outline: its length by the 0.4 m jacket; a bowtie gives 0.
        Dim area As Double = 0
        For i As Integer = 0 To pts.Count - 1
            Dim q As piket = pts((i + 1) Mod pts.Count)
            area += (pts(i).x * q.y - q.x * pts(i).y) / 2
        Next
        Assert.Equal((pts.Max(Function(c) c.x) - pts.Min(Function(c) c.x)) * 0.4, Math.Abs(area), 3)
    End Sub

    <Fact>
    Public Sub Concrete_jacket_of_a_plastic_pipe_is_hatched_where_a_steel_ones_is()
        Dim steel As List(Of piket) = JacketHatch("Газопровод")
        Dim plastic As List(Of piket) = JacketHatch("Бытовая канализация")
        Assert.Equal(steel.Min(Function(c) c.x), plastic.Min(Function(c) c.x), 6)
        Assert.Equal(steel.Max(Function(c) c.x), plastic.Max(Function(c) c.x), 6)
    End Sub

    <Fact>
    Public Sub Casing_spacers_are_centred_in_the_casing()
        Dim trs As Trassa = SmallRoute()
        trs.TypeComm = "Газопровод"
        psm_Vars.ActiveTrassa = trs
        ' The casing runs from 5 m to the pipe's end at 50 m, a spacer every 10 m.
        trs.Trubs(0).prFut = New psmFutlar(325) With {.LX = 5000, .LenSpace = 10000}
        Using bmp As Bitmap = DrawCasing(trs, False)
            ' Four spacers span 30 m of the 45 m casing, from 12.5 m: at 125..425 px.
            Dim spacers As List(Of Integer) = Columns(bmp, Color.Orange)
            Assert.InRange(spacers.Min(), 123, 126)
            Assert.InRange(spacers.Max(), 424, 427)
            Assert.Contains(225, spacers)
        End Using
    End Sub

    <Fact>
    Public Sub POS_sections_of_a_small_route()
        Dim trs As Trassa = SmallRoute()
        trs.prdefSec = New psm_uni_Sec.psm_Universal_Sec("Грунт")
        psm_Vars.ActiveTrassa = trs
        Dim sections As New List(Of LocalPOS)
        Assert.True(psm_pos_function.CreatePOS_def_Ush(trs, sections))
        Assert.NotEmpty(sections)
        ' Sections follow each other along the route from its start.
        Assert.Equal(0.0, sections(0).x1, 6)
        For i As Integer = 1 To sections.Count - 1
            Assert.Equal(sections(i - 1).x2, sections(i).x1, 6)
        Next
        ' Ground 100 m over pipes at 98.5..97.7 m: the trench is 1.5..2.3 m deep.
        Assert.InRange(sections(0).Hsr, 1.4, 2.4)

        trs.POS_CALC()
        Assert.Equal(sections.Count, trs.pos_uch.Count)
        Dim u As POS_UCHASTOK = trs.pos_uch(0)
        Assert.Equal(sections(0).x2 - sections(0).x1, u.KREPL.LenUch, 6)
        Assert.True(u._pos_v._V_VG > 0)

        ' The mean depth of a section is worked out again along its pipe: the ground at 100 m over
        ' the trench bottom of the first pipe, from 98.3 m down to 97.8 m.
        u._pos_v._H_SR = 0
        trs.POS_CALC_H_SR(u)
        Assert.Equal(1.95, u.V_LOC.SR_H, 6)
    End Sub
End Class
