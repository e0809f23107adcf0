''' <summary>Segments of a route: their neighbours, slopes and their XML.</summary>
Public Class CommunicTests

    ''' <summary>A route of three pipes of 40 m each, falling 0.2 m per pipe.</summary>
    Private Shared Function Route() As Trassa
        Dim trs As New Trassa
        trs.TypeComm = "Водопровод"
        trs.ms = New piket(1, 1)
        trs.Trubs = New Communics
        For i As Integer = 0 To 2
            ' Pipe i runs from i*40 to i*40+40 m, falling from 100-0.2i to 100-0.2(i+1); the
            ' middle pipe, for example, goes from 99.8 at 40 m to 99.6 at 80 m, which makes a
            ' slope of -0.2/40 = -0.005.
            Dim ax As New piket(i * 40, 0, New descrH(100 - 0.2 * i), Nothing, New piket(i * 40 + 40, 0, New descrH(100 - 0.2 * (i + 1))))
            ' The plan segment is its own two-point line over the same 40 m, so the XML test can
            ' check its length of 40 after the round trip.
            ax.PlanSegment = psm_User.functions.MakeLine(New piket(i * 40, 0), New piket(i * 40 + 40, 0))
            Dim trb As New Communic(ax, True, True)
            trb.MyTrassa = trs
            ' A diameter of 160 mm gives a radius of 0.08 m, which sets the extent that prHZone
            ' reports in the slope test.
            trb.Dia_project = 160
            trs.Trubs.Add(trb)
        Next
        Return trs
    End Function

    <Fact>
    Public Sub Neighbours_follow_the_route_order()
        Dim trs As Trassa = Route()
        Dim mid As Communic = trs.Trubs(1)
        ' The argument is a step count: from the middle pipe one step reaches an end pipe, and two
        ' steps run past the route, giving Nothing.
        Assert.Same(trs.Trubs(2), mid.GetNextTrb(1))
        Assert.Same(trs.Trubs(0), mid.GetPrevTrb(1))
        Assert.Null(mid.GetNextTrb(2))
        Assert.Null(trs.Trubs(0).GetPrevTrb(1))
        ' Without a route a segment has no neighbours.
        Assert.Null(New Communic(New piket(0, 0), "").GetNextTrb(1))
        ' The right well of a segment is the left well of the next one; the last keeps its own.
        Dim w As New DataColdec
        ' The middle pipe's right well is taken from the next pipe's left well, not from a field
        ' of its own.
        trs.Trubs(2).dtColLeft = w
        Assert.Same(w, mid.GetRightCol())
        Dim last As New DataColdec
        trs.Trubs(2).dtColRight = last
        Assert.Same(last, trs.Trubs(2).GetRightCol())
    End Sub

    <Fact>
    Public Sub Well_between_two_telephone_ducts_takes_the_duct_type()
        Dim trs As Trassa = Route()
        trs.TypeComm = "Телефонная канализация"
        Dim w As New DataColdec(840, "", 0, 1000, trs.Trubs(0), trs.Trubs(1), "1")
        Assert.Equal("ККСр-3-10", w.typeCol_)
    End Sub

    <Fact>
    Public Sub Standard_well_top_set_puts_the_bottom_under_chamber_and_slab()
        Dim trs As Trassa = Route()
        ' Flat ground at 102 m under the whole 120 m route.
        trs.RelefLines = New arrPikets From {New piket(0, 0, New descrH(102), Nothing, New piket(120, 0, New descrH(102)))}
        Dim w As New DataColdec(840, "", 0, 1000, trs.Trubs(0), trs.Trubs(1), "1")
        w.typeCol_ = "ВГ-12"
        w.cH = 1500
        w.HPlit = 200
        Dim ed As New EditorColodec(trs.Trubs(0), w)
        ' Setting the top through the editor moves the bottom down by chamber and slab: 101 - 1.5
        ' - 0.2 = 99.3.
        ed.eVerh = "101"
        ' Top 101 less the 1500 mm chamber and the 200 mm slab.
        Assert.Equal(99.3, w.cDno, 6)
    End Sub

    <Fact>
    Public Sub Segment_editor_shows_the_current_section()
        Dim trs As Trassa = Route()
        trs.prdefSec = New psm_uni_Sec.psm_Universal_Sec("Грунт")
        trs.Trubs(0).prSecEn = New psm_uni_Sec.psm_Universal_Sec("С1")
        Dim ed As New EditorCommunic(trs.Trubs(0))
        Assert.Equal({"С1", "С1"}, {ed.PR_SEC_LOCAL_LIST, ed.PR_SEC_ALL_LIST})
        ' Without a section of its own the segment shows the route's one.
        Assert.Equal("Грунт", New EditorCommunic(trs.Trubs(1)).PR_SEC_LOCAL_LIST)
    End Sub

    <Fact>
    Public Sub Distances_without_a_number_keep_the_old_ones()
        Dim trb As Communic = Route().Trubs(0)
        Dim ed As New EditorCommunic(trb)
        ed.DistTrb = "350 500"
        ' Text with no number is refused, so both the shown text and the parsed list keep their
        ' earlier values.
        ed.DistTrb = "abc"
        Assert.Equal("350 500", ed.DistTrb)
        Assert.Equal({350, 500}, trb.dists)
    End Sub

    <Fact>
    Public Sub Fractional_distance_is_taken_in_whole_millimetres()
        Dim trb As Communic = Route().Trubs(0)
        Dim ed As New EditorCommunic(trb)
        ' The text is kept as typed while the stored distance is rounded, 350.6 to 351.
        ed.DistTrb = "350.6"
        Assert.Equal("350.6", ed.DistTrb)
        Assert.Equal({351}, trb.dists)
    End Sub

    <Fact>
    Public Sub Slab_offset_that_would_cross_the_other_edge_keeps_the_old_one()
        Dim p As New Plit(0, 40)
        p.LoadPX12(Route().Trubs(0))
        ' With 3 m held at the right end of the 40 m slab, a left offset of 38 would pass 37 and
        ' is refused, while 2 stays.
        p.Edit_RX = "3"
        p.Edit_LX = "2"
        p.Edit_LX = "38"
        Assert.Equal(2.0, p.LZ, 9)
    End Sub

    <Fact>
    Public Sub Slope_set_and_read_keeps_the_left_end()
        Dim trb As Communic = Route().Trubs(0)
        Assert.Equal(-0.005, trb.func_Uklon(), 9)
        ' The left end stays at 100 and the right end follows the slope over 40 m: 100 - 0.01*40 =
        ' 99.6.
        trb.SET_UKLON(-0.01, False)
        Assert.Equal(100.0, trb.AXE.H1.H, 9)
        Assert.Equal(99.6, trb.AXE.base.H1.H, 9)
        ' The pipe's vertical extent at 20 m: axis 99.8 give or take the radius.
        Dim z As piket = trb.prHZone(20, False)
        ' At 20 m the axis is at 99.8 m, and the 0.08 m radius gives 99.72 below and 99.88 above;
        ' 41 m is past the 40 m pipe, so the call returns Nothing.
        Assert.Equal(99.72, z.H1.H, 9)
        Assert.Equal(99.88, z.H2.H, 9)
        Assert.Null(trb.prHZone(41, False))
    End Sub

    <Fact>
    Public Sub Segment_xml_read_back()
        Dim trb As Communic = Route().Trubs(1)
        trb.Mater = "ПЭ100 SDR17"
        trb.Podsypka = 150
        trb.prFut = New psmFutlar(325)
        trb.prSecSt = New psm_uni_Sec.psm_Universal_Sec("С1")
        Dim s As String = trb.XmlToString()
        Dim err As String = ""
        Dim back As Communic = psm_User.functions.PrComm_xmlFromString(s, err)
        Assert.True(back IsNot Nothing, err)
        Assert.Equal(160, back.Dia_project)
        Assert.Equal("ПЭ100 SDR17", back.Mater)
        Assert.Equal(150, back.Podsypka)
        Assert.Equal(325, back.GetFUTLARDia())
        Assert.Equal("С1", back.prSecSt.Name)
        ' The middle pipe's right end, 100 - 0.2*2.
        Assert.Equal(99.6, back.AXE.base.H1.H, 9)
        Assert.Equal(40.0, back.AXE.PlanSegment.Len(Nothing), 9)
        ' The route is not in the XML; it is set again when the route loads its segments.
        Assert.Null(back.MyTrassa)
    End Sub

    <Fact>
    Public Sub Specification_counts_each_diameter_by_whole_items()
        ' The repeated 100 is counted once with a multiplier, ahead of the single 1000.
        Assert.Equal("d=2x100+1000", psm_function_system.Auto_default_SpecifDiametrs("100,1000,100", ","))
    End Sub
End Class
