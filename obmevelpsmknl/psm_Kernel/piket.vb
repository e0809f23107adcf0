Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace psm_Kernel

    ''' <summary>
    ''' Which height of a two-height point a triangle vertex takes: the existing (black) ground in
    ''' H1 or the planned (red) ground in H2. Stored in piket.MasterH.
    ''' </summary>
    Public Enum MzemPOINTtype
        Blac = 0
        Red = 1
    End Enum

    ''' <summary>
    ''' A plan or profile point. Through base the points form a singly linked chain: a line is a point
    ''' and its base, a triangle is a point, base and base.base, a rectangle is its low corner with the
    ''' high corner in base, a route axis or a ground line is the whole chain. The chain walks itself:
    ''' Reset, then each MoveNext puts Current on the next segment start; it returns False once Current
    ''' is the last point, and a further call leaves the chain (Current Nothing).
    ''' </summary>
    <Serializable()>
    Public Class piket
        Inherits psm_point2d

        Public H1 As descrH
        Public H2 As descrH
        <DefaultValue("")> Public Name As String = ""
        ''' <summary>Handle of the drawing object the point belongs to.</summary>
        <DefaultValue("")> Public ID As String = ""
        ''' <summary>Handle of the triangle that the point starts.</summary>
        <DefaultValue("")> Public ID_trg As String = ""
        <DefaultValue("")> Public ID_vector1 As String = ""
        <DefaultValue("")> Public ID_vector2 As String = ""
        <DefaultValue("")> Public IDtext1 As String = ""
        <DefaultValue("")> Public IDtext2 As String = ""
        ''' <summary>0 when the point stands for its H1 (black ground), 1 for its H2 (red ground).</summary>
        <DefaultValue(0)> Public MasterH As Integer
        <DefaultValue(False)> Public selected As Boolean
        <DefaultValue(0)> Public DrawColor As Integer
        ''' <summary>The drawing arc a rounded axis point stands on. Neither XML nor binary files keep it.</summary>
        <NonSerialized(), XmlIgnore()> Public ArcData As Object
        <DefaultValue(False)> Public isArcPiket As Boolean
        <DefaultValue(False)> Public ManualAdd As Boolean
        <DefaultValue(False)> Public FlRemove As Boolean
        ''' <summary>Bend radius at a GNB control point, -1 when there is none.</summary>
        <DefaultValue(-1.0)> Public R_GNB As Double = -1
        ''' <summary>Text angle in radians.</summary>
        <DefaultValue(0.0)> Public Rotate As Double
        ''' <summary>Plan line of a profile element.</summary>
        Public PlanSegment As piket
        ''' <summary>Ground lines of the axis segment that starts at this point, in profile units.</summary>
        Public ProfLines As arrPikets
        Public RedProfLines As arrPikets
        Public ingProfLines As arrPikets
        Public GeoProfLines As arrPikets
        ''' <summary>Plan lines of the right and left pipe of a pipe pair, with their ends.</summary>
        Public PlanSegment_R As piket
        Public PlanSegment_L As piket
        Public PlanStart_R As piket
        Public PlanStart_L As piket
        Public PlanEnd_R As piket
        Public PlanEnd_L As piket
        ''' <summary>Name of a characteristic point: number, then after a tab its angle text.</summary>
        <DefaultValue("")> Public NameHar As String = ""
        ''' <summary>The height of the point is still to be found from the ground model.</summary>
        <DefaultValue(False)> Public NeedFindH As Boolean
        ''' <summary>Length along the drawing line from its start to the point.</summary>
        <DefaultValue(0.0)> Public StartLen As Double
        ''' <summary>Length of the arc that a rounded axis point stands for.</summary>
        <DefaultValue(0.0)> Public ArcLen2 As Double
        ''' <summary>Colour group of a triangle.</summary>
        <DefaultValue(0)> Public GroupeColor As Integer
        ''' <summary>Number of the point in a loaded point file.</summary>
        <DefaultValue(0)> Public intID As Integer
        ''' <summary>Contour lines found in a triangle.</summary>
        Public HORIZONTAL As List(Of piket)
        ''' <summary>The drawing object the point was read from. Not kept in files.</summary>
        <NonSerialized(), XmlIgnore()> Public AcadObj As Object

        Private _base As piket
        <NonSerialized()> Private _cur As piket
        <NonSerialized()> Private _past As Boolean

        ''' <summary>The next point of the chain. In XML the chain is written flat, through XmlChain.</summary>
        <XmlIgnore()> Public Property base As piket
            Get
                Return _base
            End Get
            Set(value As piket)
                _base = value
            End Set
        End Property

        ''' <summary>
        ''' The points after this one, one after another, for XML: a chain written through base would
        ''' nest one level per point and grow with the square of its length.
        ''' </summary>
        <XmlArray("chain"), XmlArrayItem("p"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Property XmlChain As piket()
            Get
                If _base Is Nothing Then Return Nothing
                Dim l As New List(Of piket)
                Dim p As piket = _base
                Do While p IsNot Nothing
                    l.Add(CopyPoint(p))
                    p = p._base
                Loop
                Return l.ToArray
            End Get
            Set(value As piket())
                _base = Nothing
                If value Is Nothing Then Return
                Dim last As piket = Me
                For Each p As piket In value
                    last._base = p
                    last = p
                Next
            End Set
        End Property

        Public Function GetBase() As piket
            Return _base
        End Function

        ''' <summary>The last point of the chain, Me when there is no base.</summary>
        <XmlIgnore()> Public ReadOnly Property Lastbase As piket
            Get
                Dim p As piket = Me
                Do While p._base IsNot Nothing
                    p = p._base
                Loop
                Return p
            End Get
        End Property

        <XmlIgnore()> Public ReadOnly Property Current As piket
            Get
                Return _cur
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' nArc fills ArcData. nSel fills selected.
        ''' </summary>
        Public Sub New(ByVal nx As Double, Optional ByVal ny As Double = 0, Optional ByVal nH1 As descrH = Nothing,
                       Optional ByVal nH2 As descrH = Nothing, Optional ByVal nBase As piket = Nothing,
                       Optional ByVal nArc As Object = Nothing, Optional ByVal nName As String = "",
                       Optional ByVal nSel As Boolean = False)
            MyBase.New(nx, ny)
            H1 = nH1
            H2 = nH2
            _base = nBase
            ArcData = nArc
            Name = nName
            selected = nSel
        End Sub

        ''' <summary>The number part of NameHar (before the tab).</summary>
        Public Function NameHar1() As String
            If NameHar Is Nothing Then Return ""
            Return NameHar.Split(vbTab)(0)
        End Function
        ''' <summary>The angle part of NameHar (after the tab), "" without one.</summary>
        Public Function NameHar2() As String
            If NameHar Is Nothing Then Return ""
            Dim s() As String = NameHar.Split(vbTab)
            If s.Length < 2 Then Return ""
            Return s(1)
        End Function

#Region "Chain"
        Public Sub Reset()
            _cur = Nothing
            _past = False
        End Sub

        ''' <summary>
        ''' The first call after Reset puts Current on Me, every later one on Current.base. True while
        ''' Current starts a segment: the call that reaches the last point returns False and leaves
        ''' Current there; one more call moves Current past the end (Nothing), where it stays until Reset.
        ''' </summary>
        Public Function MoveNext() As Boolean
            If _past Then Return False
            If _cur Is Nothing Then
                _cur = Me
            ElseIf _cur._base IsNot Nothing Then
                _cur = _cur._base
            Else
                _cur = Nothing
                _past = True
                Return False
            End If
            Return _cur._base IsNot Nothing
        End Function

        ''' <summary>
        ''' Appends p after the last point. A p that heads a chain of its own (a corner taken from
        ''' another outline, as acadnet_CreateImage_RegionW takes them) is appended as a copy of that
        ''' point alone, so neither chain runs into the other.
        ''' </summary>
        Public Sub Add(ByVal p As piket)
            If p Is Nothing Then Return
            Lastbase._base = If(p._base Is Nothing, p, p.Copy(True))
        End Sub

        ''' <summary>Number of points from Me to the end of the chain.</summary>
        Public Function Count() As Integer
            Dim n As Integer = 0
            Dim p As piket = Me
            Do While p IsNot Nothing
                n += 1
                p = p._base
            Loop
            Return n
        End Function

        ''' <summary>The segment that Current starts, as a new two-point line, or Nothing at the end.</summary>
        Public Function GetCurrentSegment() As piket
            If _cur Is Nothing OrElse _cur._base Is Nothing Then Return Nothing
            Dim s As piket = _cur.Copy(True)
            s._base = _cur._base.Copy(True)
            Return s
        End Function

        ''' <summary>
        ''' Copy(True) copies this point alone; Copy(False) copies the whole chain from here. Heights are
        ''' new objects, so changing them leaves the original alone.
        ''' </summary>
        Public Function Copy(Optional ByVal OnlyPoint As Boolean = False) As piket
            Dim res As piket = CopyPoint(Me)
            If OnlyPoint Then Return res
            Dim src As piket = _base
            Dim dst As piket = res
            Do While src IsNot Nothing
                dst._base = CopyPoint(src)
                dst = dst._base
                src = src._base
            Loop
            Return res
        End Function

        Private Shared Function CopyH(ByVal h As descrH) As descrH
            If h Is Nothing Then Return Nothing
            Return New descrH(h.H, h.type)
        End Function

        Private Shared Function CopyPoint(ByVal p As piket) As piket
            Dim c As New piket(p.x, p.y, CopyH(p.H1), CopyH(p.H2), Nothing, p.ArcData, p.Name, p.selected)
            c.mode = p.mode : c._H1 = p._H1 : c._H2 = p._H2
            c.ID = p.ID : c.ID_trg = p.ID_trg
            c.ID_vector1 = p.ID_vector1 : c.ID_vector2 = p.ID_vector2
            c.IDtext1 = p.IDtext1 : c.IDtext2 = p.IDtext2
            c.MasterH = p.MasterH : c.DrawColor = p.DrawColor
            c.isArcPiket = p.isArcPiket : c.ManualAdd = p.ManualAdd : c.FlRemove = p.FlRemove
            c.R_GNB = p.R_GNB : c.Rotate = p.Rotate
            If p.PlanSegment IsNot Nothing Then c.PlanSegment = p.PlanSegment.Copy(False)
            c.ProfLines = p.ProfLines : c.RedProfLines = p.RedProfLines : c.ingProfLines = p.ingProfLines : c.GeoProfLines = p.GeoProfLines
            c.PlanSegment_R = p.PlanSegment_R : c.PlanSegment_L = p.PlanSegment_L
            c.PlanStart_R = p.PlanStart_R : c.PlanStart_L = p.PlanStart_L : c.PlanEnd_R = p.PlanEnd_R : c.PlanEnd_L = p.PlanEnd_L
            c.NameHar = p.NameHar : c.NeedFindH = p.NeedFindH : c.StartLen = p.StartLen : c.ArcLen2 = p.ArcLen2
            c.GroupeColor = p.GroupeColor : c.intID = p.intID : c.AcadObj = p.AcadObj
            Return c
        End Function
#End Region

#Region "Heights"
        ''' <summary>Planned (H2) less existing (H1) ground, m: the cut or fill at the point; 0 without both.</summary>
        Public Function DH() As Double
            If H1 Is Nothing Or H2 Is Nothing Then Return 0
            Return H2.H - H1.H
        End Function
        ''' <summary>DH as signed text, "+0.25" or "-0.30".</summary>
        Public Function sDH() As String
            Return Format(DH(), "+0.00;-0.00;0.00")
        End Function

        ''' <summary>h lies between H1 and H2, ends included.</summary>
        Public Function InIntervalH_0(ByVal h As Double) As Boolean
            If H1 Is Nothing Or H2 Is Nothing Then Return False
            Return h >= Math.Min(H1.H, H2.H) And h <= Math.Max(H1.H, H2.H)
        End Function

        ''' <summary>A height to use: H1, or H2 too when withH2.</summary>
        Public Function Is_OK_H1_H2(ByVal withH2 As Boolean) As Boolean
            Return IsValid_H1() Or (withH2 And IsValid_H2())
        End Function

        ''' <summary>A vertex of the triangle takes its height from H2 (the planned ground).</summary>
        Public Function IsTrgAnyH1orH2ref() As Boolean
            Dim p As piket = Me
            For i As Integer = 1 To 3
                If p Is Nothing Then Exit For
                If p.MasterH = MzemPOINTtype.Red Then Return True
                p = p._base
            Next
            Return False
        End Function

        ''' <summary>
        ''' Where the contour at height h crosses the triangle Me, base, base.base (heights in H1):
        ''' a two-point line, Nothing when h misses the triangle.
        ''' </summary>
        Public Function pGetPlanGorizontal(ByVal h As Double) As piket
            If _base Is Nothing OrElse _base._base Is Nothing Then Return Nothing
            Dim v() As piket = {Me, _base, _base._base}
            Dim res As piket = Nothing
            For k As Integer = 0 To 2
                Dim a As piket = v(k), b As piket = v((k + 1) Mod 3)
                If a.H1 Is Nothing Or b.H1 Is Nothing Then Return Nothing
                Dim ha As Double = a.H1.H, hb As Double = b.H1.H
                If ha = hb Then Continue For
                If (h - ha) * (h - hb) > 0 Then Continue For
                Dim t As Double = (h - ha) / (hb - ha)
                Dim p As New piket(a.x + (b.x - a.x) * t, a.y + (b.y - a.y) * t, New descrH(h, "не определен"))
                If res Is Nothing Then
                    res = p
                ElseIf Not res.PntEqual2D(p) AndAlso res._base Is Nothing Then
                    res._base = p
                End If
            Next
            If res Is Nothing OrElse res._base Is Nothing Then Return Nothing
            Return res
        End Function
        Public Function IsValid_H1() As Boolean
            Return H1 IsNot Nothing AndAlso H1.H > psm_function_system.HErrVAl()
        End Function
        Public Function IsValid_H2() As Boolean
            Return H2 IsNot Nothing AndAlso H2.H > psm_function_system.HErrVAl()
        End Function
        ''' <summary>True when H2 holds a real second height; -1 stands for none.</summary>
        Public Function isH2ValueActual() As Boolean
            Return IsValid_H2() AndAlso H2.H <> -1
        End Function

        ''' <summary>Height at t (0..1) between a and b; Nothing unless both ends have one.</summary>
        Private Shared Function LerpH(ByVal a As descrH, ByVal b As descrH, ByVal t As Double) As descrH
            If a Is Nothing OrElse b Is Nothing Then Return Nothing
            Return New descrH(a.H + (b.H - a.H) * t, a.type)
        End Function

        ''' <summary>
        ''' Point of a profile line (x along, heights in H1/H2) at position x, with the heights
        ''' interpolated on the segment holding x. A segment holds x from its start up to, not
        ''' including, its end (with isLast set, including it, so that at a vertex the segment ending
        ''' there is taken); the end of the last segment counts. Nothing when no segment holds x.
        ''' </summary>
        Public Function pGetCurrentH(ByVal x As Double, Optional ByVal isLast As Boolean = False) As piket
            Dim p As piket = Me
            If _base Is Nothing Then
                If x = Me.x Then Return New piket(x, Me.y, CopyH(H1), CopyH(H2))
                Return Nothing
            End If
            Do While p._base IsNot Nothing
                Dim a As piket = p, b As piket = p._base
                Dim x1 As Double = Math.Min(a.x, b.x), x2 As Double = Math.Max(a.x, b.x)
                Dim last As Boolean = b._base Is Nothing
                If x >= x1 And (x < x2 Or (x = x2 And (last Or isLast))) Then
                    Dim t As Double = 0
                    If b.x <> a.x Then t = (x - a.x) / (b.x - a.x)
                    Return New piket(x, a.y + (b.y - a.y) * t, LerpH(a.H1, b.H1, t), LerpH(a.H2, b.H2, t))
                End If
                p = b
            Loop
            Return Nothing
        End Function

        ''' <summary>
        ''' Height of the profile line Me-base at p.x, on the straight through both ends (also beyond
        ''' them). A vertical segment gives the start height.
        ''' </summary>
        Public Function pGethProfil(ByVal p As piket) As piket
            Dim b As piket = _base
            If b Is Nothing Then Return New piket(p.x, p.y, CopyH(H1), CopyH(H2))
            Dim t As Double = 0
            If b.x <> x Then t = (p.x - x) / (b.x - x)
            Return New piket(p.x, p.y, LerpH(H1, b.H1, t), LerpH(H2, b.H2, t))
        End Function

        ''' <summary>
        ''' Height of the plan line at plan point p: p is projected onto the nearest segment and the
        ''' segment's end heights are interpolated by the distance along it.
        ''' </summary>
        Public Function pGeth(ByVal p As piket) As piket
            Dim a As piket = Nothing
            Dim t As Double = 0
            NearestSegment(p, a, t, 0)
            If a Is Nothing Then Return New piket(p.x, p.y, CopyH(H1), CopyH(H2))
            Return New piket(p.x, p.y, LerpH(a.H1, a._base.H1, t), LerpH(a.H2, a._base.H2, t))
        End Function
#End Region

#Region "Lengths and points"
        ''' <summary>The middle of p1 and p2; with p1 alone the middle of the box p1 - p1.base.</summary>
        Public Shared Function Center(ByVal p1 As piket, Optional ByVal p2 As piket = Nothing) As piket
            If p2 Is Nothing Then p2 = If(p1.base, p1)
            Return New piket((p1.x + p2.x) / 2, (p1.y + p2.y) / 2)
        End Function

        ''' <summary>Squared plan distance to p.</summary>
        Public Function Len2(ByVal p As piket) As Double
            Return (p.x - x) ^ 2 + (p.y - y) ^ 2
        End Function

        ''' <summary>x lies between Me.x and base.x, ends included unless strict.</summary>
        Public Function InIntervalX(ByVal px As Double, Optional ByVal strict As Boolean = False) As Boolean
            If _base Is Nothing Then Return False
            Dim x1 As Double = Math.Min(x, _base.x), x2 As Double = Math.Max(x, _base.x)
            If strict Then Return px > x1 And px < x2
            Return px >= x1 And px <= x2
        End Function

        ''' <summary>Profile position px lies on this segment (between x and base.x).</summary>
        Public Function PntInDist(ByVal px As Double) As Boolean
            Return InIntervalX(px, False)
        End Function

        ''' <summary>Foot of the perpendicular from p on the segment Me-base; Nothing when it falls outside.</summary>
        Public Function Pnt_Perpendicular(ByVal p As piket) As piket
            If _base Is Nothing Or p Is Nothing Then Return Nothing
            Dim dx As Double = _base.x - x, dy As Double = _base.y - y
            Dim l2 As Double = dx * dx + dy * dy
            If l2 = 0 Then Return Nothing
            Dim t As Double = ((p.x - x) * dx + (p.y - y) * dy) / l2
            If t < 0 Or t > 1 Then Return Nothing
            Return New piket(x + dx * t, y + dy * t)
        End Function

        ''' <summary>
        ''' p lies within dopusk of the segment Me-base; Q gets the nearest point of the segment.
        ''' </summary>
        Public Function InPolygonInline(ByVal p As piket, ByVal dopusk As Double, ByRef Q As piket) As Boolean
            If _base Is Nothing Or p Is Nothing Then Return False
            Dim t As Double = Foot(Me, _base, p)
            Dim f As New piket(x + (_base.x - x) * t, y + (_base.y - y) * t)
            If Dist(f, p) > dopusk Then Return False
            Q = f
            Return True
        End Function
        ''' <summary>
        ''' Plan distance to p, or with p Nothing the length of the segment Me-base (0 without base).
        ''' </summary>
        Public Function Len(Optional ByVal p As piket = Nothing) As Double
            If p Is Nothing Then p = _base
            If p Is Nothing Then Return 0
            Return Dist(Me, p)
        End Function

        Private Shared Function Dist(ByVal a As piket, ByVal b As piket) As Double
            Return Math.Sqrt((b.x - a.x) ^ 2 + (b.y - a.y) ^ 2)
        End Function

        ''' <summary>
        ''' The point at distance L along the chain from Me, heights interpolated. Past the end it
        ''' goes on along the last segment.
        ''' </summary>
        Public Function PiketByLen(ByVal L As Double) As piket
            If _base Is Nothing Then Return Copy(True)
            Dim a As piket = Me
            Dim rest As Double = L
            Do
                Dim sl As Double = a.Len(Nothing)
                If rest <= sl Or a._base._base Is Nothing Then
                    Dim t As Double = 0
                    If sl > 0 Then t = rest / sl
                    Return New piket(a.x + (a._base.x - a.x) * t, a.y + (a._base.y - a.y) * t, LerpH(a.H1, a._base.H1, t), LerpH(a.H2, a._base.H2, t))
                End If
                rest -= sl
                a = a._base
            Loop
        End Function

        ''' <summary>
        ''' Finds the segment of the chain nearest to p. a is its start, t the position of the foot of
        ''' the perpendicular on it (0..1), chain the length of the chain before a.
        ''' </summary>
        Private Function NearestSegment(ByVal p As piket, ByRef a As piket, ByRef t As Double, ByRef chain As Double) As Double
            Dim best As Double = Double.MaxValue
            Dim s As piket = Me
            Dim run As Double = 0
            a = Nothing
            Do While s._base IsNot Nothing
                Dim tt As Double = Foot(s, s._base, p)
                Dim d As Double = Dist(New piket(s.x + (s._base.x - s.x) * tt, s.y + (s._base.y - s.y) * tt), p)
                If d < best Then
                    best = d : a = s : t = tt : chain = run
                End If
                run += s.Len(Nothing)
                s = s._base
            Loop
            Return best
        End Function

        ''' <summary>Position (0..1) of the foot of the perpendicular from p on a-b.</summary>
        Private Shared Function Foot(ByVal a As piket, ByVal b As piket, ByVal p As piket) As Double
            Dim dx As Double = b.x - a.x, dy As Double = b.y - a.y
            Dim l2 As Double = dx * dx + dy * dy
            If l2 = 0 Then Return 0
            Return Math.Max(0, Math.Min(1, ((p.x - a.x) * dx + (p.y - a.y) * dy) / l2))
        End Function

        ''' <summary>Length along the chain from Me to the foot of p on its nearest segment.</summary>
        Private Function Chainage(ByVal p As piket) As Double
            Dim a As piket = Nothing, t As Double, c As Double
            NearestSegment(p, a, t, c)
            If a Is Nothing Then Return Dist(Me, p)
            Return c + a.Len(Nothing) * t
        End Function

        ''' <summary>
        ''' Plan to profile along this axis. With planPnt, every point of its chain becomes a profile
        ''' point at x = (baseLen + length) * ms.x, keeping its heights (plus dH) and name; the length is
        ''' the straight distance from BasePlan when that is given, else the length along the axis to
        ''' the point. Without planPnt the axis points themselves are converted, their ground height
        ''' taken from RelefLines when given (the ordinates of the route).
        ''' </summary>
        Public Function PlanToProfil(ByVal ms As piket, Optional ByVal baseLen As Double = 0, Optional ByVal BasePlan As piket = Nothing,
                                     Optional ByVal planPnt As piket = Nothing, Optional ByVal RelefLines As arrPikets = Nothing,
                                     Optional ByVal dH As Double = 0) As piket
            Dim res As piket = Nothing
            If planPnt IsNot Nothing Then
                Dim q As piket = planPnt
                Do While q IsNot Nothing
                    Dim L As Double = If(BasePlan IsNot Nothing, Dist(BasePlan, q), Chainage(q))
                    Dim r As piket = CopyPoint(q)
                    r.x = (baseLen + L) * ms.x
                    r.y = 0
                    If r.H1 IsNot Nothing Then r.H1.H += dH
                    If r.H2 IsNot Nothing Then r.H2.H += dH
                    If res Is Nothing Then res = r Else res.Add(r)
                    q = q._base
                Loop
                Return res
            End If
            Dim run As Double = 0
            Dim a As piket = Me
            Do While a IsNot Nothing
                Dim r As New piket((baseLen + run) * ms.x, 0, Nothing, Nothing, Nothing, Nothing, a.Name)
                r.ID = a.ID
                If RelefLines IsNot Nothing Then
                    For Each ln As piket In RelefLines
                        If ln Is Nothing Then Continue For
                        Dim g As piket = ln.pGetCurrentH(r.x, True)
                        If g IsNot Nothing AndAlso g.H1 IsNot Nothing Then
                            r.H1 = New descrH(g.H1.H + dH, g.H1.type)
                            Exit For
                        End If
                    Next
                    If r.H1 Is Nothing Then r.H1 = New descrH(psm_function_system.HErrVAl(), "не определен")
                End If
                If res Is Nothing Then res = r Else res.Add(r)
                run += a.Len(Nothing)
                a = a._base
            Loop
            Return res
        End Function

        ''' <summary>
        ''' Plan point at length L from the route start. The profile element's PlanSegment is used when
        ''' it has one (measured from where that segment starts on this axis), else this axis.
        ''' </summary>
        Public Function ProfilToPlan(ByVal ProfPnt As piket, ByVal L As Double) As piket
            Dim line As piket = Me
            Dim start As Double = 0
            If ProfPnt IsNot Nothing AndAlso ProfPnt.PlanSegment IsNot Nothing Then
                line = ProfPnt.PlanSegment
                start = Chainage(line)
            End If
            Return line.PiketByLen(L - start)
        End Function
#End Region

#Region "Comparisons"
        ''' <summary>
        ''' Same plan position: with digits above 0 both coordinates are compared rounded to that many
        ''' decimals, otherwise they may differ by at most dopusk.
        ''' </summary>
        Public Function PntEqual2D(ByVal p As piket, Optional ByVal digits As Integer = 0, Optional ByVal dopusk As Double = 0) As Boolean
            If p Is Nothing Then Return False
            If digits > 0 Then
                Return Math.Round(x, digits) = Math.Round(p.x, digits) And Math.Round(y, digits) = Math.Round(p.y, digits)
            End If
            Return Math.Abs(x - p.x) <= dopusk + EPS And Math.Abs(y - p.y) <= dopusk + EPS
        End Function

        ''' <summary>Plan distance to p within dopusk (strictly below it when strict is set).</summary>
        Public Function Pnt_Dopusk_2D(ByVal p As piket, ByVal dopusk As Double, Optional ByVal strict As Boolean = False) As Boolean
            If p Is Nothing Then Return False
            If strict Then Return Dist(Me, p) < dopusk
            Return Dist(Me, p) <= dopusk + EPS
        End Function

        Private Const EPS As Double = 0.000001

        ''' <summary>
        ''' With p2 Nothing: p lies on the segment Me-base. Otherwise Me lies on the segment p-p2. The
        ''' point may be off the line by dopusk.
        ''' </summary>
        Public Function InLine(ByVal p As piket, Optional ByVal p2 As piket = Nothing, Optional ByVal dopusk As Double = 0) As Boolean
            Dim a As piket, b As piket, q As piket
            If p2 Is Nothing Then
                a = Me : b = _base : q = p
            Else
                a = p : b = p2 : q = Me
            End If
            If a Is Nothing Or b Is Nothing Or q Is Nothing Then Return False
            Dim t As Double = Foot(a, b, q)
            Return Dist(New piket(a.x + (b.x - a.x) * t, a.y + (b.y - a.y) * t), q) <= dopusk + EPS
        End Function

        ''' <summary>Me-base runs parallel to p1-p2; with sameDirection they must also point the same way.</summary>
        Public Function isParallelLine(ByVal p1 As piket, ByVal p2 As piket, Optional ByVal sameDirection As Boolean = False) As Boolean
            If _base Is Nothing Or p1 Is Nothing Or p2 Is Nothing Then Return False
            Dim l1 As Double = Len(Nothing), l2 As Double = Dist(p1, p2)
            If l1 = 0 Or l2 = 0 Then Return False
            Dim ax As Double = (_base.x - x) / l1, ay As Double = (_base.y - y) / l1
            Dim bx As Double = (p2.x - p1.x) / l2, by As Double = (p2.y - p1.y) / l2
            If Math.Abs(ax * by - ay * bx) > EPS Then Return False
            Return Not sameDirection Or ax * bx + ay * by > 0
        End Function

        ''' <summary>The segments Me-base and p1-p2 meet at an end point.</summary>
        Public Function ShodLine(ByVal p1 As piket, ByVal p2 As piket) As Boolean
            If _base Is Nothing Then Return False
            Return PntEqual2D(p1) Or PntEqual2D(p2) Or _base.PntEqual2D(p1) Or _base.PntEqual2D(p2)
        End Function

        ''' <summary>
        ''' Same segment in plan: both ends match within dopusk, in either order unless sameDirection.
        ''' </summary>
        Public Function EqualLine(ByVal ln As piket, ByVal dopusk As Double, Optional ByVal sameDirection As Boolean = False) As Boolean
            If ln Is Nothing OrElse _base Is Nothing OrElse ln._base Is Nothing Then Return False
            If PntEqual2D(ln, 0, dopusk) And _base.PntEqual2D(ln._base, 0, dopusk) Then Return True
            Return Not sameDirection And PntEqual2D(ln._base, 0, dopusk) And _base.PntEqual2D(ln, 0, dopusk)
        End Function

        ''' <summary>
        ''' Crossing of the segment Me-base with p1-p2. Returns 0 when they meet and puts the point in
        ''' crs(0); when they overlap along one line, crs(0) and crs(1) are the ends of the common part.
        ''' Returns 1 for parallel lines that do not meet and 2 when the lines cross outside the
        ''' segments. Each segment is lengthened by dopusk at both ends; with onSegments False the
        ''' crossing of the infinite lines counts.
        ''' </summary>
        Public Function CrossLine(ByVal p1 As piket, ByVal p2 As piket, ByRef crs() As piket, Optional ByVal dopusk As Double = 0, Optional ByVal onSegments As Boolean = True) As Integer
            If crs Is Nothing OrElse crs.Length < 2 Then ReDim Preserve crs(1)
            Dim a As piket = Me, b As piket = _base
            If b Is Nothing Or p1 Is Nothing Or p2 Is Nothing Then Return 1
            Dim rx As Double = b.x - a.x, ry As Double = b.y - a.y
            Dim sx As Double = p2.x - p1.x, sy As Double = p2.y - p1.y
            Dim lr As Double = Math.Sqrt(rx * rx + ry * ry), ls As Double = Math.Sqrt(sx * sx + sy * sy)
            If lr = 0 Or ls = 0 Then Return 1
            Dim den As Double = rx * sy - ry * sx
            Dim qx As Double = p1.x - a.x, qy As Double = p1.y - a.y
            Dim tolR As Double = (dopusk + EPS) / lr, tolS As Double = (dopusk + EPS) / ls
            If Math.Abs(den) <= EPS * lr * ls Then
                ' Parallel: only a common part on one line counts.
                If Math.Abs(qx * ry - qy * rx) / lr > dopusk + EPS Then Return 1
                Dim t0 As Double = (qx * rx + qy * ry) / (lr * lr)
                Dim t1 As Double = t0 + (sx * rx + sy * ry) / (lr * lr)
                Dim lo As Double = Math.Max(0, Math.Min(t0, t1)), hi As Double = Math.Min(1, Math.Max(t0, t1))
                If onSegments And lo > hi + tolR Then Return 1
                crs(0) = New piket(a.x + rx * lo, a.y + ry * lo)
                If hi - lo > tolR Then crs(1) = New piket(a.x + rx * hi, a.y + ry * hi)
                Return 0
            End If
            Dim t As Double = (qx * sy - qy * sx) / den
            Dim u As Double = (qx * ry - qy * rx) / den
            If onSegments AndAlso (t < -tolR Or t > 1 + tolR Or u < -tolS Or u > 1 + tolS) Then Return 2
            crs(0) = New piket(a.x + rx * t, a.y + ry * t)
            Return 0
        End Function
#End Region

#Region "Areas"
        ''' <summary>
        ''' Bounding box of the chain: the low corner with the high corner in base. k above 1 widens it
        ''' about its centre, e.g. 1.01 by one percent.
        ''' </summary>
        Public Function ClientRect(Optional ByVal k As Double = 1) As piket
            Dim x1 As Double = x, y1 As Double = y, x2 As Double = x, y2 As Double = y
            Dim p As piket = _base
            Do While p IsNot Nothing
                x1 = Math.Min(x1, p.x) : y1 = Math.Min(y1, p.y)
                x2 = Math.Max(x2, p.x) : y2 = Math.Max(y2, p.y)
                p = p._base
            Loop
            Dim cx As Double = (x1 + x2) / 2, cy As Double = (y1 + y2) / 2
            Dim hx As Double = (x2 - x1) / 2 * k, hy As Double = (y2 - y1) / 2 * k
            Return New piket(cx - hx, cy - hy, Nothing, Nothing, New piket(cx + hx, cy + hy))
        End Function

        ''' <summary>The square with side size whose low corner is Me, as a closed chain of four points.</summary>
        Public Function ToRect(ByVal size As Double) As piket
            Dim r As New piket(x, y)
            r.Add(New piket(x + size, y))
            r.Add(New piket(x + size, y + size))
            r.Add(New piket(x, y + size))
            Return r
        End Function

        ''' <summary>The rectangles Me-base and r-r.base (any two opposite corners) overlap.</summary>
        Public Function IntersectRect(ByVal r As piket) As Boolean
            If r Is Nothing OrElse r._base Is Nothing OrElse _base Is Nothing Then Return False
            Return Math.Max(x, _base.x) >= Math.Min(r.x, r._base.x) And Math.Min(x, _base.x) <= Math.Max(r.x, r._base.x) And
                   Math.Max(y, _base.y) >= Math.Min(r.y, r._base.y) And Math.Min(y, _base.y) <= Math.Max(r.y, r._base.y)
        End Function

        ''' <summary>p lies in the rectangle Me (low corner) - base (high corner), borders included.</summary>
        Public Function InRect(ByVal p As piket) As Boolean
            If _base Is Nothing Or p Is Nothing Then Return False
            Return p.x >= Math.Min(x, _base.x) And p.x <= Math.Max(x, _base.x) And p.y >= Math.Min(y, _base.y) And p.y <= Math.Max(y, _base.y)
        End Function

        ''' <summary>The point lies inside the polygon of the chain (closed back to Me) or on its border.</summary>
        Public Function InPolygon(ByVal px As Double, ByVal py As Double) As Boolean
            Dim q As New piket(px, py)
            Dim inside As Boolean = False
            Dim a As piket = Me
            Do While a IsNot Nothing
                Dim b As piket = If(a._base, Me)
                If a.PntEqual2D(q) Then Return True
                Dim t As Double = Foot(a, b, q)
                If Dist(New piket(a.x + (b.x - a.x) * t, a.y + (b.y - a.y) * t), q) <= EPS Then Return True
                If (a.y > py) <> (b.y > py) Then
                    If px < a.x + (py - a.y) * (b.x - a.x) / (b.y - a.y) Then inside = Not inside
                End If
                a = a._base
            Loop
            Return inside
        End Function

        ''' <summary>p lies in the triangle Me, base, base.base, borders included.</summary>
        Public Function InTreang(ByVal p As piket) As Boolean
            If p Is Nothing OrElse _base Is Nothing OrElse _base._base Is Nothing Then Return False
            Dim c As piket = _base._base
            Dim d1 As Double = Cross(Me, _base, p), d2 As Double = Cross(_base, c, p), d3 As Double = Cross(c, Me, p)
            Dim neg As Boolean = d1 < -EPS Or d2 < -EPS Or d3 < -EPS
            Dim pos As Boolean = d1 > EPS Or d2 > EPS Or d3 > EPS
            Return Not (neg And pos)
        End Function

        Private Shared Function Cross(ByVal a As piket, ByVal b As piket, ByVal p As piket) As Double
            Return (b.x - a.x) * (p.y - a.y) - (b.y - a.y) * (p.x - a.x)
        End Function

        ''' <summary>A vertex of trg lies in the triangle Me.</summary>
        Public Function TrgPntInTrg(ByVal trg As piket) As Boolean
            If trg Is Nothing Then Return False
            Dim p As piket = trg
            For i As Integer = 1 To 3
                If p Is Nothing Then Exit For
                If InTreang(p) Then Return True
                p = p._base
            Next
            Return False
        End Function

        ''' <summary>A triangle built from copies of three points, so their own chains stay as they are.</summary>
        Public Function CreateTreang(ByVal p1 As piket, ByVal p2 As piket, ByVal p3 As piket) As piket
            Dim t As piket = p1.Copy(True)
            t._base = p2.Copy(True)
            t._base._base = p3.Copy(True)
            Return t
        End Function

        ''' <summary>
        ''' Some segment of the chain ln passes through the rectangle Me (low corner) - base (high corner).
        ''' </summary>
        Public Function Rect_UnionLine(ByVal ln As piket) As Boolean
            If ln Is Nothing Or _base Is Nothing Then Return False
            If InRect(ln) Then Return True
            Dim s As piket = ln
            Do While s._base IsNot Nothing
                If SegmentInRect(s, s._base) Then Return True
                s = s._base
            Loop
            Return False
        End Function

        Private Function SegmentInRect(ByVal a As piket, ByVal b As piket) As Boolean
            If InRect(a) Or InRect(b) Then Return True
            Dim x1 As Double = Math.Min(x, _base.x), y1 As Double = Math.Min(y, _base.y)
            Dim x2 As Double = Math.Max(x, _base.x), y2 As Double = Math.Max(y, _base.y)
            Dim s As New piket(a.x, a.y, Nothing, Nothing, New piket(b.x, b.y))
            Dim c() As piket = {New piket(x1, y1), New piket(x2, y1), New piket(x2, y2), New piket(x1, y2)}
            For i As Integer = 0 To 3
                Dim crs() As piket = {Nothing, Nothing}
                If s.CrossLine(c(i), c((i + 1) Mod 4), crs, 0, True) = 0 Then Return True
            Next
            Return False
        End Function

        ''' <summary>The triangle Me and the rectangle reg (low corner - base) overlap.</summary>
        Public Function UnionRectAndTrg(ByVal reg As piket, ByVal size As Double) As Boolean
            If reg Is Nothing OrElse reg._base Is Nothing OrElse _base Is Nothing OrElse _base._base Is Nothing Then Return False
            Dim a As piket = Me, b As piket = _base, c As piket = _base._base
            If reg.SegmentInRect(a, b) Or reg.SegmentInRect(b, c) Or reg.SegmentInRect(c, a) Then Return True
            Return InTreang(reg) Or InTreang(reg._base) Or InTreang(New piket(reg.x, reg._base.y)) Or InTreang(New piket(reg._base.x, reg.y))
        End Function

        ''' <summary>
        ''' The triangle of pks that holds Me and whose circumcircle holds no other point of pks (the
        ''' Delaunay triangle), built from copies; i, j, l get the indexes of its vertices. Nothing when
        ''' there is none.
        ''' </summary>
        Public Function FindTrg(ByVal pks As arrPikets, ByRef i As Integer, ByRef j As Integer, ByRef l As Integer) As piket
            If pks Is Nothing OrElse pks.Count < 3 Then Return Nothing
            Dim idx As New List(Of Integer)
            For n As Integer = 0 To pks.Count - 1
                If pks(n) IsNot Nothing Then idx.Add(n)
            Next
            Dim me_ As piket = Me
            idx.Sort(Function(u, v) Dist(pks(u), me_).CompareTo(Dist(pks(v), me_)))
            If idx.Count > 40 Then idx.RemoveRange(40, idx.Count - 40)
            Dim best As piket = Nothing
            Dim bestR As Double = Double.MaxValue
            For a As Integer = 0 To idx.Count - 3
                For b As Integer = a + 1 To idx.Count - 2
                    For c As Integer = b + 1 To idx.Count - 1
                        Dim pa As piket = pks(idx(a)), pb As piket = pks(idx(b)), pc As piket = pks(idx(c))
                        Dim ar As Double = Cross(pa, pb, pc)
                        If Math.Abs(ar) <= EPS Then Continue For
                        Dim t As piket = CreateTreang(pa, pb, pc)
                        If Not t.InTreang(Me) Then Continue For
                        Dim cx As Double, cy As Double, r2 As Double
                        Circum(pa, pb, pc, cx, cy, r2)
                        If r2 >= bestR Then Continue For
                        Dim empty As Boolean = True
                        For Each n As Integer In idx
                            If n = idx(a) Or n = idx(b) Or n = idx(c) Then Continue For
                            If (pks(n).x - cx) ^ 2 + (pks(n).y - cy) ^ 2 < r2 * (1 - EPS) Then empty = False : Exit For
                        Next
                        If empty Then
                            best = t : bestR = r2
                            i = idx(a) : j = idx(b) : l = idx(c)
                        End If
                    Next
                Next
            Next
            Return best
        End Function

        Private Shared Sub Circum(ByVal a As piket, ByVal b As piket, ByVal c As piket, ByRef cx As Double, ByRef cy As Double, ByRef r2 As Double)
            Dim d As Double = 2 * (a.x * (b.y - c.y) + b.x * (c.y - a.y) + c.x * (a.y - b.y))
            Dim a2 As Double = a.x ^ 2 + a.y ^ 2, b2 As Double = b.x ^ 2 + b.y ^ 2, c2 As Double = c.x ^ 2 + c.y ^ 2
            cx = (a2 * (b.y - c.y) + b2 * (c.y - a.y) + c2 * (a.y - b.y)) / d
            cy = (a2 * (c.x - b.x) + b2 * (a.x - c.x) + c2 * (b.x - a.x)) / d
            r2 = (a.x - cx) ^ 2 + (a.y - cy) ^ 2
        End Sub

        ''' <summary>
        ''' The parts of the segment Me-base inside each triangle of trgs, as two-point lines whose H1
        ''' lies on the triangle's plane (the ground along the segment).
        ''' </summary>
        Public Function GetLines(ByVal trgs As arrPikets) As arrPikets
            Dim res As New arrPikets
            If trgs Is Nothing Or _base Is Nothing Then Return res
            For Each trg As piket In trgs
                If trg Is Nothing OrElse trg._base Is Nothing OrElse trg._base._base Is Nothing Then Continue For
                Dim v() As piket = {trg, trg._base, trg._base._base}
                Dim orient As Double = Math.Sign(Cross(v(0), v(1), v(2)))
                If orient = 0 Then Continue For
                ' Clip the parameter range of the segment against the three edges.
                Dim t0 As Double = 0, t1 As Double = 1
                Dim ok As Boolean = True
                For k As Integer = 0 To 2
                    Dim e0 As piket = v(k), e1 As piket = v((k + 1) Mod 3)
                    Dim f0 As Double = orient * Cross(e0, e1, Me)
                    Dim f1 As Double = orient * Cross(e0, e1, _base)
                    If f0 < 0 And f1 < 0 Then ok = False : Exit For
                    If f0 < 0 Then t0 = Math.Max(t0, f0 / (f0 - f1))
                    If f1 < 0 Then t1 = Math.Min(t1, f0 / (f0 - f1))
                Next
                If Not ok OrElse t1 - t0 <= EPS Then Continue For
                Dim ln As piket = Nothing
                For Each t As Double In {t0, t1}
                    Dim p As New piket(x + (_base.x - x) * t, y + (_base.y - y) * t)
                    p.H1 = TrgHeight(v, p)
                    If ln Is Nothing Then ln = p Else ln.Add(p)
                Next
                res.Add(ln)
            Next
            Return res
        End Function

        ''' <summary>Height at p on the plane through the triangle's H1 heights.</summary>
        Private Shared Function TrgHeight(ByVal v() As piket, ByVal p As piket) As descrH
            If v(0).H1 Is Nothing Or v(1).H1 Is Nothing Or v(2).H1 Is Nothing Then Return New descrH(psm_function_system.HErrVAl(), "не определен")
            Dim ar As Double = Cross(v(0), v(1), v(2))
            Dim w0 As Double = Cross(v(1), v(2), p) / ar, w1 As Double = Cross(v(2), v(0), p) / ar
            Return New descrH(w0 * v(0).H1.H + w1 * v(1).H1.H + (1 - w0 - w1) * v(2).H1.H, "не определен")
        End Function

        ''' <summary>
        ''' Copy of the chain turned by ang (radians) about c. mash stretches the turned offsets along x,
        ''' for drawing in a profile whose x scale differs from its y scale.
        ''' </summary>
        Public Function Pik_Povorot(ByVal ang As Double, ByVal c As piket, Optional ByVal mash As Double = 1) As piket
            Dim res As piket = Copy(False)
            Dim cs As Double = Math.Cos(ang), sn As Double = Math.Sin(ang)
            Dim p As piket = res
            Do While p IsNot Nothing
                Dim dx As Double = p.x - c.x, dy As Double = p.y - c.y
                p.x = c.x + (dx * cs - dy * sn) * mash
                p.y = c.y + dx * sn + dy * cs
                p = p._base
            Loop
            Return res
        End Function
#End Region

#Region "XML"
        ''' <summary>The chain from this point as XML.</summary>
        Public Function XmlToString_Piket() As String
            Dim ser As New XmlSerializer(GetType(piket))
            Dim sw As New IO.StringWriter(New Text.StringBuilder, Globalization.CultureInfo.InvariantCulture)
            ser.Serialize(sw, Me)
            Return sw.ToString
        End Function
#End Region

    End Class
End Namespace
