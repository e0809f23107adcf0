Imports obmevel

''' <summary>
''' The well table tab of the main panel: its calculation fills the grid, and the same records go
''' into the drawing table that "Таблицу в AutoCAD" places in the drawing.
''' </summary>
<Collection("psm_ac")>
Public Class WellTableTests

    ''' <summary>A water route of pipes (length, diameter) from the plan point start along the plan points given.</summary>
    Private Shared Function Route(ByVal id As String, ByVal plan() As Double, ByVal pipes()() As Double) As Trassa
        Dim axe As New piket(plan(0), plan(1), Nothing, Nothing, Nothing, Nothing, "", False)
        For i As Integer = 2 To plan.Length - 1 Step 2
            axe.Add(New piket(plan(i), plan(i + 1)))
        Next
        axe.ID = id
        Dim trs As New Trassa(0, 0, axe)
        trs.TypeComm = "Водопровод"
        trs.INDEX_PIK = ""
        trs.Trubs.Clear()
        Dim x As Double = 0
        Dim p As piket = axe
        For Each ld As Double() In pipes
            Dim trb As New Communic(New piket(x, 0, New descrH(98), Nothing, New piket(x + ld(0), 0, New descrH(98))), True, True)
            trb.MyTrassa = trs
            trb.Dia_project = CInt(ld(1))
            ' the plan segment of the pipe, as the route calculation leaves it
            trb.AXE.PlanSegment = New piket(p.x, p.y)
            trb.AXE.PlanSegment.Add(New piket(p.base.x, p.base.y))
            p = p.base
            trs.Trubs.Add(trb)
            x += ld(0)
        Next
        Return trs
    End Function

    ''' <summary>
    ''' A water main of a 200 mm and a 160 mm pipe with wells at all three ends, each well built of
    ''' a bottom, a ring, a cover slab, a tray and a hatch, and a 110 mm branch from the middle
    ''' well. The tab's calculation fills the grid with the wells' values under its headers; the
    ''' drawing table gets the same wells under its own headers, with the group totals in its
    ''' last row, and is placed in the drawing.
    ''' </summary>
    <Fact>
    Public Sub WellTable_GridAndDrawingTable()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            Dim trs As Trassa = Route("1A", {0, 0, 30, 40, 30, 70}, {New Double() {50, 200}, New Double() {30, 160}})
            For Each trb As Communic In trs.Trubs
                trb.LColVis = True
                trb.RColVis = True
            Next
            psm_Vars.PrTrasses.Add(trs)
            psm_Vars.ActiveTrassa = trs
            psm_Vars.ActiveTrassaIndex = 0
            frm.INTF_COMM_CALC_PROFIL(False, True)
            trs.COLODS_DEFAULT_CALC(Nothing, Nothing)
            Dim wells As New List(Of DataColdec) From {trs.Trubs(0).dtColLeft, trs.Trubs(1).dtColLeft, trs.Trubs(1).dtColRight}
            For Each dc As DataColdec In wells
                dc.Materials = New List(Of Colodec_Izdelie) From {
                    New Colodec_Izdelie(1, "ПН-15", New Drawing.Point(1500, 100), 1, 0, "", ""),
                    New Colodec_Izdelie(11, "Лоток", New Drawing.Point(1500, 0), 2, 0, "", "10;d"),
                    New Colodec_Izdelie(0, "КЦ-15-9", New Drawing.Point(1500, 900), 3, 0, "", ""),
                    New Colodec_Izdelie(2, "ПП15-1", New Drawing.Point(1500, 150), 3, 1, "", ""),
                    New Colodec_Izdelie(5, "Люк Т", New Drawing.Point(700, 100), 6, 0, "", "")}
            Next
            psm_Vars.PrTrasses.Add(Route("2B", {30, 40, 60, 40}, {New Double() {30, 110}}))

            ' the tab's calculation, as ticking "ВД" runs it
            Using d As New Dialogs()
                Ctl(Of CheckBox)(frm, "VD").Checked = True
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Dim g As DataGridView = Ctl(Of DataGridView)(frm, "Tabl_Colodec")
            Dim grid As List(Of String()) = g.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                Select(Function(r) r.Cells.Cast(Of DataGridViewCell)().Select(Function(x) CStr(x.Value).Trim).ToArray).ToList
            ' 7 columns of the designer, then one per grade: ПН-15, Лоток, КЦ-15-9, ПП15-1, Люк Т
            Assert.Equal(12, g.Columns.Count)
            Assert.Equal(4, grid.Count)
            For i As Integer = 0 To 2
                Dim dc As DataColdec = wells(i)
                Dim expect() As String = {dc.Col_Number, {"200", "200/160", "160"}(i), CInt(Math.Round((dc.TopZem() - dc.cDno) * 1000)).ToString,
                                          dc.GetHFull().ToString, "1500", dc.GetWorkH().ToString, dc.Hgorlovina.ToString, "1", "1", "1", "1", "1"}
                Assert.Equal(expect, grid(i))
            Next
            ' the grid's summary row starts at its first group column and counts every well
            Assert.All(grid(3).Take(7), Sub(x) Assert.Equal("", x))
            Assert.Equal({"3", "3", "3", "3", "3"}, grid(3).Skip(7))
            Assert.True(Ctl(Of Button)(frm, "TabColActiveDWG").Enabled)

            ' "Таблицу в AutoCAD" on the tab, the table placed at the picked point. The tab is shown
            ' only now: Mono's grid, once shown, gives its new-row placeholder no cells for columns
            ' added later, and the calculation's summary loop reads that row.
            Ctl(Of TabControl)(frm, "tabs").SelectedTab = Ctl(Of TabPage)(frm, "TabColodec")
            Dim answers As New Queue(Of String)({"1000,2000"})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Using d As New Dialogs()
                Ctl(Of Button)(frm, "TabColActiveDWG").PerformClick()
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Dim t As Table = Ents(h).OfType(Of Table)().First()
            Assert.Equal(New Point3d(1000, 2000, 0), t.Position)
            ' 14 fixed columns, the 5 grades, the 4 material columns; 5 header rows, 3 wells, totals
            Assert.Equal(23, t.Columns.Count)
            Assert.Equal(9, t.Rows.Count)
            Assert.Equal("Номер колодца по плану", t.Cells(0, 0).TextString)
            Assert.Equal("Подходящей", t.Cells(3, 5).TextString)
            Assert.Equal("Люк Т", t.Cells(3, 18).TextString)
            Assert.Equal("днища", t.Cells(3, 22).TextString)
            For i As Integer = 0 To 2
                Dim dc As DataColdec = wells(i)
                Dim row As String() = Enumerable.Range(0, t.Columns.Count).Select(Function(j) t.Cells(5 + i, j).TextString).ToArray
                ' number, ground conditions, well diameter, ground and tray levels, pipes incoming,
                ' connected and outgoing, full depth, depth to the tray, working part, neck, tray
                ' height (the lower pipe's diameter by the tray's "d"), concrete; the grades; the
                ' four materials
                Assert.Equal({dc.Col_Number, "-", "1500", New descrH(dc.TopZem()).FH(True), New descrH(dc.cDno).FH(True),
                              {"-", "200", "160"}(i), {"-", "110", "-"}(i), {"200", "160", "-"}(i), dc.GetHFull().ToString,
                              CInt(Math.Round((dc.TopZem() - dc.cDno) * 1000)).ToString, dc.GetWorkH().ToString, dc.Hgorlovina.ToString,
                              {"0", "200", "0"}(i), "-", "1", "1", "1", "1", "1", "-", "-", "-", "-"}, row)
            Next
            Assert.Equal({"3", "3", "3", "3", "3"}, Enumerable.Range(14, 5).Select(Function(j) t.Cells(8, j).TextString))
        Finally
            frm.Close()
        End Try
    End Sub

End Class
