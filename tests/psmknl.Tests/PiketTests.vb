''' <summary>The point chain: walking it, and the geometry the kernel builds on it.</summary>
Public Class PiketTests

    ''' <summary>A chain 0,0 - 30,40 - 30,70 (segments of 50 and 30).</summary>
    Private Shared Function LAxis() As piket
        Dim a As New piket(0, 0)
        a.Add(New piket(30, 40))
        a.Add(New piket(30, 70))
        Return a
    End Function

    <Fact>
    Public Sub Chain_walk_visits_segment_starts_and_stops_on_the_last_point()
        Dim a As piket = LAxis()
        Dim starts As New List(Of Double)
        a.Reset()
        Do While a.MoveNext
            starts.Add(a.Current.y)
        Loop
        Assert.Equal({0.0, 40.0}, starts)
        ' After the walk Current holds the last point; one more step leaves the chain.
        Assert.Same(a.Lastbase, a.Current)
        Assert.False(a.MoveNext)
        Assert.Null(a.Current)
        Assert.False(a.MoveNext)
        Assert.Equal(3, a.Count())
        ' A segment is a separate two-point line.
        a.Reset()
        a.MoveNext()
        Dim seg As piket = a.GetCurrentSegment
        Assert.Equal(2, seg.Count())
        Assert.Equal(50.0, seg.Len(Nothing), 9)
        seg.base.x = 99
        Assert.Equal(30.0, a.base.x)
    End Sub

    <Fact>
    Public Sub Copy_true_takes_the_point_copy_false_the_chain()
        Dim a As piket = LAxis()
        a.H1 = New descrH(120.5, "о.тр.")
        Assert.Null(a.Copy(True).base)
        Dim c As piket = a.Copy(False)
        Assert.Equal(3, c.Count())
        c.H1.H = 1
        Assert.Equal(120.5, a.H1.H)
    End Sub

    <Fact>
    Public Sub Lines_cross_meet_and_miss()
        Dim l1 As piket = psm_User.functions.MakeLine(New piket(0, 0), New piket(10, 10))
        Dim crs() As piket = {Nothing, Nothing}
        Assert.Equal(0, l1.CrossLine(New piket(0, 10), New piket(10, 0), crs, 0, True))
        Assert.Equal(5.0, crs(0).x, 9)
        Assert.Equal(5.0, crs(0).y, 9)
        ' The lines cross beyond the segments: not a crossing.
        Assert.NotEqual(0, l1.CrossLine(New piket(20, 0), New piket(30, -10), {Nothing, Nothing}, 0, True))
        ' Parallel lines never cross.
        Assert.NotEqual(0, l1.CrossLine(New piket(0, 1), New piket(10, 11), {Nothing, Nothing}, 0, True))
        Assert.True(l1.InLine(New piket(4, 4)))
        Assert.False(l1.InLine(New piket(4, 5)))
        Assert.True(l1.InLine(New piket(4, 5), Nothing, 1))
    End Sub

    <Fact>
    Public Sub Triangle_holds_points_and_gives_ground_heights()
        Dim t As piket = New piket().CreateTreang(New piket(0, 0, New descrH(10)), New piket(10, 0, New descrH(20)), New piket(0, 10, New descrH(10)))
        Assert.True(t.InTreang(New piket(2, 2)))
        Assert.True(t.InTreang(New piket(5, 0)))
        Assert.False(t.InTreang(New piket(6, 6)))
        ' The axis segment through the triangle gets the heights of the triangle's plane.
        Dim seg As piket = psm_User.functions.MakeLine(New piket(-5, 2), New piket(15, 2))
        Dim lines As arrPikets = seg.GetLines(New arrPikets From {t})
        Assert.Equal(1, lines.Count)
        Assert.Equal(0.0, lines(0).x, 9)
        Assert.Equal(8.0, lines(0).base.x, 9)
        Assert.Equal(10.0, lines(0).H1.H, 9)
        Assert.Equal(18.0, lines(0).base.H1.H, 9)
    End Sub

    <Fact>
    Public Sub Line_leaves_a_triangle_where_it_crosses_last()
        ' The line y = 4 misses the first edge (y = 0) and crosses the other two at x 6 and 0.
        Dim t As piket = New piket().CreateTreang(New piket(0, 0), New piket(10, 0), New piket(0, 10))
        Dim p As piket = psm_User.functions.GetLastCrossPnt(psm_User.functions.MakeLine(New piket(-1, 4), New piket(10, 4)), t)
        Assert.Equal(6.0, p.x, 9)
        Assert.Equal(4.0, p.y, 9)
    End Sub

    <Fact>
    Public Sub Delaunay_triangle_found_around_a_point()
        Dim pks As New arrPikets From {New piket(0, 0), New piket(10, 0), New piket(0, 10), New piket(10, 10), New piket(30, 30)}
        Dim i, j, l As Integer
        Dim t As piket = New piket(2, 3).FindTrg(pks, i, j, l)
        Assert.NotNull(t)
        Assert.True(t.InTreang(New piket(2, 3)))
        Assert.DoesNotContain(4, {i, j, l})
    End Sub

    <Fact>
    Public Sub Plan_points_map_to_the_profile_and_back()
        Dim axe As piket = LAxis()
        Dim ms As New piket(0.2, 1)
        ' 10 m into the second segment: chainage 60, profile x 60 * 0.2.
        Dim p As piket = axe.PlanToProfil(ms, 0, Nothing, New piket(30, 50, New descrH(101)))
        Assert.Equal(12.0, p.x, 9)
        Assert.Equal(101.0, p.H1.H, 9)
        Dim back As piket = axe.ProfilToPlan(Nothing, 60)
        Assert.Equal(30.0, back.x, 9)
        Assert.Equal(50.0, back.y, 9)
        ' Ordinates: every axis point at its chainage with the ground height under it.
        Dim relef As New arrPikets
        Dim ground As New piket(0, 0, New descrH(100))
        ground.Add(New piket(16, 0, New descrH(116)))
        relef.Add(ground)
        Dim ords As piket = axe.PlanToProfil(ms, 0, Nothing, Nothing, relef, 0)
        Assert.Equal(3, ords.Count())
        Assert.Equal(10.0, ords.base.x, 9)
        Assert.Equal(110.0, ords.base.H1.H, 9)
        Assert.Equal(116.0, ords.Lastbase.H1.H, 9)
    End Sub

    <Fact>
    Public Sub Heights_read_off_a_profile_line()
        Dim ln As New piket(0, 0, New descrH(100))
        ln.Add(New piket(10, 0, New descrH(110)))
        ln.Add(New piket(20, 0, New descrH(100)))
        Assert.Equal(104.0, ln.pGetCurrentH(4, False).H1.H, 9)
        Assert.Equal(106.0, ln.pGetCurrentH(14, False).H1.H, 9)
        ' The end of the line counts.
        Assert.Equal(100.0, ln.pGetCurrentH(20, False).H1.H, 9)
        Assert.Null(ln.pGetCurrentH(-1, True))
        Dim p As piket = LAxis().PiketByLen(65)
        Assert.Equal(30.0, p.x, 9)
        Assert.Equal(55.0, p.y, 9)
    End Sub

    <Fact>
    Public Sub Ground_gaps_take_the_line_between_the_known_heights_around_them()
        ' Heights 10, -, 14, -, 20 at x 0 to 4: each gap is filled from its own two neighbours.
        Dim e As Double = psm_function_system.HErrVAl()
        Dim a() As piket = {10, e, 14, e, 20}.Select(Function(h, i) New piket(i, 0, New descrH(h))).ToArray()
        psm_User.functions.CorrectArrayH(a)
        Assert.Equal({10.0, 12.0, 14.0, 17.0, 20.0}, a.Select(Function(p) Math.Round(p.H1.H, 6)))
    End Sub

    <Fact>
    Public Sub Chain_xml_keeps_points_and_heights()
        Dim a As piket = LAxis()
        a.base.H1 = New descrH(99.25, "о.тр.")
        a.Name = "ПК1"
        ' A long ground line: the chain is written flat, so the text grows with its length only.
        For i As Integer = 1 To 2000
            a.Add(New piket(30, 70 + i, New descrH(100 + i / 100)))
        Next
        a.Reset()
        a.MoveNext()
        Dim xml As String = a.XmlToString_Piket
        Assert.True(xml.Length < 2000 * 500, xml.Length.ToString)
        Dim ser As New Xml.Serialization.XmlSerializer(GetType(piket))
        Dim back As piket = CType(ser.Deserialize(New StringReader(xml)), piket)
        Assert.Equal(2003, back.Count())
        Assert.Equal("ПК1", back.Name)
        Assert.Equal(99.25, back.base.H1.H, 9)
        Assert.Equal(120.0, back.Lastbase.H1.H, 9)
        Assert.Null(back.Current)
    End Sub
End Class
