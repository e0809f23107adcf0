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
    ''' The tab's calculation, as ticking "ВД" runs it, giving no message; the rows of its grid
    ''' (cell texts).
    ''' </summary>
    Private Shared Function TickVD(ByVal frm As FrmMain) As List(Of String())
        Using d As New Dialogs()
            Ctl(Of CheckBox)(frm, "VD").Checked = True
            Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
        End Using
        Return Ctl(Of DataGridView)(frm, "Tabl_Colodec").Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) r.Cells.Cast(Of DataGridViewCell)().Select(Function(x) CStr(x.Value).Trim).ToArray).ToList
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

            Dim grid As List(Of String()) = TickVD(frm)
            Dim g As DataGridView = Ctl(Of DataGridView)(frm, "Tabl_Colodec")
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

            ' "Таблицу в AutoCAD" on the tab, the table placed at the picked point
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
            ' the coordinates table beside it: the middle well at its plan point, y under "X"
            Dim tc As Table = Ents(h).OfType(Of Table)().Single(Function(x) x.Cells(0, 0).TextString = "Ведомость координат")
            Dim r As Integer = Enumerable.Range(2, tc.Rows.Count - 2).First(Function(k) tc.Cells(k, 0).TextString = wells(1).Col_Number)
            Assert.Equal({"40,00", "30,00"}, {tc.Cells(r, 1).TextString, tc.Cells(r, 2).TextString})
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The tab on a route the panel builds: В1 added from a polyline, typed "Водопровод" in the
    ''' property grid, its pipes 300 mm; two wells inserted in plan and each given a bottom through
    ''' the well constructor. With the tab chosen, its page alone is shown; ticking "ВД" lists both
    ''' wells with the group columns of their elements and the totals, the grid paints with the
    ''' panel left open, and
    ''' "Таблицу в AutoCAD" places those rows and totals in the drawing.
    ''' </summary>
    <Fact>
    Public Sub WellTable_OfWellsInsertedAndBuiltInThePanel()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(Nothing, h, New List(Of String))
        Try
            Dim axis As String = AddPolyline(h, 0, 0, 30, 40, 30, 70)
            Dim answers As New Queue(Of String)({axis})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Using d As New Dialogs(Function(f) Dialogs.Type(f, "В1"))
                Ctl(Of ToolStripButton)(frm, "ToolStripButton24").PerformClick()
            End Using
            ChooseInTree(frm, axis)
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Assert.Equal("В1", trs.SolutionName)
            ' the type as the property grid posts it, the diameter as the grid sets it
            trs.TypeComm = "Водопровод"
            frm.POST_DATA_TRASSA(trs, "TypeComm", False)
            For Each trb As Communic In trs.Trubs
                trb.Dia_project = 300
            Next

            ' "Вставить колодец (в плане)" at chainages 65 and 25; the message a plan insert may
            ' show is answered
            For Each p As String In {"30,55", "15,20"}
                answers.Enqueue(p)
                Using d As New Dialogs()
                    Ctl(Of ToolStripButton)(frm, "InsPntPlan").PerformClick()
                End Using
            Next
            ' a bottom ПД-15 given to each new well from the constructor's menu
            frm.Colodec_Constructor.PerformClick()
            For Each x As Double In {25.0, 65.0}
                Dim pt As Drawing.Point = CType(Call_(frm, "Picture_Sys_PiketToPoint", New piket(x * psm_Vars.ActiveTrassa.ms.x, 99, Nothing, Nothing, Nothing, Nothing, ""), False), Drawing.Point)
                Using d As New Dialogs()
                    Mouse(frm.pBox, "MouseDown", MouseButtons.Right, pt)
                    Dim dno As ToolStripMenuItem = frm.pBox.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "Днище")
                    dno.DropDownItems.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "ПД-15").PerformClick()
                    Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
                End Using
            Next

            ' the tab shown on a panel wide enough for the group columns; the filled grid painted
            ' with messages pumped leaves the panel open
            frm.Size = New Drawing.Size(1400, 800)
            Ctl(Of TabControl)(frm, "tabs").SelectedTab = Ctl(Of TabPage)(frm, "TabColodec")
            Dim grid As List(Of String()) = TickVD(frm)
            Dim g As DataGridView = Ctl(Of DataGridView)(frm, "Tabl_Colodec")
            g.Refresh()
            Application.DoEvents()
            Assert.False(frm.IsDisposed)
            ' the chosen tab's page is the only one shown, none left over it
            Assert.Equal({"TabColodec"}, Ctl(Of TabControl)(frm, "tabs").TabPages.Cast(Of TabPage)().Where(Function(p) p.Visible).Select(Function(p) p.Name))
            ' the two wells, between pipes of 300 mm, then the totals of the group columns
            Assert.Equal(3, grid.Count)
            Assert.Equal("ПД-15", g.Columns(7).HeaderText)
            Assert.All(grid.Take(2), Sub(r) Assert.Equal({"300/300", "1"}, {r(1), r(7)}))
            Assert.All(grid(2).Take(7), Sub(x) Assert.Equal("", x))
            Dim totals() As String = Enumerable.Range(7, g.Columns.Count - 7).Select(Function(j) (Val(grid(0)(j)) + Val(grid(1)(j))).ToString).ToArray
            Assert.Equal(totals, grid(2).Skip(7))

            answers.Enqueue("1000,2000")
            Using d As New Dialogs()
                Ctl(Of Button)(frm, "TabColActiveDWG").PerformClick()
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Dim t As Table = Ents(h).OfType(Of Table)().Single(Function(x) x.Position = New Point3d(1000, 2000, 0))
            ' 5 header rows, the two wells, the totals under the grades (from the 15th column)
            Assert.Equal(8, t.Rows.Count)
            Assert.Equal({grid(0)(0), grid(1)(0)}, {t.Cells(5, 0).TextString, t.Cells(6, 0).TextString})
            Assert.Equal(totals, Enumerable.Range(14, totals.Length).Select(Function(j) t.Cells(7, j).TextString))
        Finally
            frm.Close()
        End Try
    End Sub

End Class
