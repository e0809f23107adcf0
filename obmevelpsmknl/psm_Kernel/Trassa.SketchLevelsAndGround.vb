Imports System.ComponentModel
Imports System.Xml.Serialization
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel
    Partial Public Class Trassa
        Inherits sys_filter_propertyBase

#Region "Data kept with the route"
        ''' <summary>Organisation that designed the route.</summary>
        <Browsable(False)>
        Public Property DeveloperOrg As String = "нет данных"

        ''' <summary>Highest ground level of the route as stored in the drawing; 0 when not stored.</summary>
        <Browsable(False)>
        Public _MaxZemVal As Double

        ''' <summary>Highest ground level of the route, m: the stored one, else the highest point of the ground line.</summary>
        <Browsable(False), XmlIgnore()>
        Public ReadOnly Property MaxZemVal As Double
            Get
                If _MaxZemVal <> 0 Then Return _MaxZemVal
                If RelefLines Is Nothing OrElse RelefLines.Count = 0 OrElse RelefLines(0) Is Nothing Then Return 0
                Dim h As Double = Double.MinValue
                Dim p As piket = RelefLines(0)
                Do While p IsNot Nothing
                    If p.IsValid_H1 Then h = Math.Max(h, p.H1.H)
                    p = p.base
                Loop
                Return If(h = Double.MinValue, 0, h)
            End Get
        End Property

        ''' <summary>The route waits to have its segments saved to the drawing.</summary>
        <Browsable(False), XmlIgnore()>
        Public Property CanSave As Boolean

        ''' <summary>The route is ticked in a tree of routes.</summary>
        <Browsable(False), XmlIgnore()>
        Public Property SelectTree As Boolean

        ''' <summary>Slope set for the whole route (rise per metre); ESKIZ_CALC_BY_UKLON lays the pipes by it.</summary>
        <Category("Геометрия"), DisplayName("Уклон"), Description("Уклон проектируемой сети, задаваемый для всех участков")>
        Public Property Uklon As String
            Get
                Return StdVal_ToString(_Uklon, psm_Vars.F_UKL)
            End Get
            Set(value As String)
                StdVal_SetHval(value, _Uklon, True, True)
            End Set
        End Property

        ''' <summary>The network type without the "_AUTO" mark of automatically made routes.</summary>
        Public Function TypeCommWork() As String
            If TypeComm Is Nothing Then Return ""
            If TypeComm.EndsWith("_AUTO") Then Return TypeComm.Substring(0, TypeComm.Length - 5)
            Return TypeComm
        End Function

        ''' <summary>Sets the conventional horizon of the profile, m.</summary>
        Public Sub SetUgor(ByVal h As Double)
            _UGor = h
        End Sub

        ''' <summary>The pipes of the route as XML texts, kept while the route is read again from the drawing.</summary>
        Public Function Set_buffer_Data_trubs() As psm_Vars.BufferTrassa
            Dim b As New psm_Vars.BufferTrassa
            b.Hdl = AXE.ID
            For Each trb As Communic In Trubs
                b.Trubs.Add(trb.XmlToString)
            Next
            Return b
        End Function
#End Region

#Region "Lengths and profile points"
        ''' <summary>Plan length of the pipes from t1 to t2 inclusive, m (in either order); 0 when one is not on the route.</summary>
        Public Function LEN_T1_T2(ByVal t1 As Communic, ByVal t2 As Communic) As Double
            Dim i1 As Integer = -1, i2 As Integer = -1
            For i As Integer = 0 To Trubs.Count - 1
                If Trubs(i) Is t1 Then i1 = i
                If Trubs(i) Is t2 Then i2 = i
            Next
            If i1 = -1 Or i2 = -1 Then Return 0
            Dim l As Double = 0
            For i As Integer = Math.Min(i1, i2) To Math.Max(i1, i2)
                l += Trubs(i).PlanLen
            Next
            Return l
        End Function

        ''' <summary>
        ''' The segment of the ground profile that holds chainage x (m): two points in metres with
        ''' the existing ground in H1 and the planned ground, where there is one, in H2. Nothing
        ''' beyond the ground line; isLast lets the end of the line count.
        ''' </summary>
        Public Function Profil_GetPiketByX(ByVal x As Double, Optional ByVal isLast As Boolean = False) As piket
            If RelefLines Is Nothing OrElse RelefLines.Count = 0 OrElse RelefLines(0) Is Nothing Then Return Nothing
            Dim k As Double = ms.x
            Dim p As piket = RelefLines(0)
            Do While p.base IsNot Nothing
                Dim b As piket = p.base
                If x * k >= Math.Min(p.x, b.x) And (x * k < Math.Max(p.x, b.x) Or (isLast And b.base Is Nothing And x * k = Math.Max(p.x, b.x))) Then
                    Return New piket(p.x / k, 0, New descrH(p.H1.H), RedH(p.x), New piket(b.x / k, 0, New descrH(b.H1.H), RedH(b.x)))
                End If
                p = b
            Loop
            Return Nothing
        End Function

        Private Function RedH(ByVal xScaled As Double) As descrH
            Dim r As piket = GetRedZemPiket(xScaled)
            If r Is Nothing OrElse r.H1 Is Nothing Then Return Nothing
            Return New descrH(r.H1.H)
        End Function

        ''' <summary>Highest planned ground at chainage x (scaled), m; the error value without one.</summary>
        Public Function GetRedHMaxByX(ByVal x As Double) As Double
            Dim h As Double = HErrVAl()
            Dim reds As List(Of piket) = GetRedsH_ByXpos(x)
            If reds Is Nothing Then Return h
            For Each r As piket In reds
                If r.H1 IsNot Nothing Then h = Math.Max(h, r.H1.H)
            Next
            Return h
        End Function

        ''' <summary>Number of whole metres from the conventional horizon up to the highest level of the profile.</summary>
        Public Function CountMaxLevels() As Integer
            Dim top As Double = MaxZemVal
            For Each trb As Communic In Trubs
                top = Math.Max(top, Math.Max(trb.AXE.H1.H, trb.AXE.base.H1.H))
            Next
            Return Math.Max(0, CInt(Math.Ceiling(top - _UGor)))
        End Function

        ''' <summary>
        ''' Tie points of every pipe for the horizontal dimensions, in drawing units along the
        ''' profile: the pipe ends and the crossings on the pipe.
        ''' </summary>
        Public Sub CalcPrivazki()
            Dim k As Double = ms.x
            For Each trb As Communic In Trubs
                Dim pts As New SortedSet(Of Double) From {trb.AXE.x * k, trb.AXE.base.x * k}
                If Pereses IsNot Nothing Then
                    For Each ps As Communic In Pereses
                        If ps.ProfPos IsNot Nothing AndAlso trb.AXE.PntInDist(ps.ProfPos.x) Then pts.Add(ps.ProfPos.x * k)
                    Next
                End If
                trb.Privazki = pts.ToList
            Next
        End Sub
#End Region

#Region "Sketch of the profile: pipe levels"
        ''' <summary>The start and end levels of the route take the ground at the route's ends less depth, m.</summary>
        Public Sub ESKIZ_SET_DEFAULT_H1_H2(ByVal depth As Double)
            If Trubs.Count = 0 Or RelefLines Is Nothing OrElse RelefLines.Count = 0 Then Return
            Dim g1 As piket = RelefLines(0).pGetCurrentH(Trubs(0).AXE.x * ms.x, True)
            Dim g2 As piket = RelefLines(0).pGetCurrentH(Trubs(Trubs.Count - 1).AXE.base.x * ms.x, True)
            If g1 IsNot Nothing Then TrassaPiket.x = g1.H1.H - depth
            If g2 IsNot Nothing Then TrassaPiket.y = g2.H1.H - depth
        End Sub

        ''' <summary>
        ''' Lays the pipe levels of the sketch. align puts every unlocked pipe end on the straight
        ''' line from the start level (HStart) to the end level (HEnd); joinEnds makes the pipes
        ''' meet: the first starts at HStart, each next one where the previous ends, the last ends
        ''' at HEnd. A GNB route (isGNB) takes its pipes from its control points instead.
        ''' withRisers also carries the risers to the new levels.
        ''' </summary>
        Public Sub ESKIZ_CALC(ByVal align As Boolean, ByVal joinEnds As Boolean, ByVal isGNB As Boolean, ByVal withRisers As Boolean)
            If Trubs.Count = 0 Then Return
            If isGNB AndAlso ControlSPnt IsNot Nothing AndAlso ControlSPnt.Count > 1 Then
                GNB_SET_TRUBS_FROM_CONTROLPNTS()
                Return
            End If
            Dim x0 As Double = Trubs(0).AXE.x, xN As Double = Trubs(Trubs.Count - 1).AXE.base.x
            Dim h0 As Double = TrassaPiket.x, hN As Double = TrassaPiket.y
            For i As Integer = 0 To Trubs.Count - 1
                Dim trb As Communic = Trubs(i)
                If trb.isLock Then Continue For
                Dim old1 As Double = trb.AXE.H1.H, old2 As Double = trb.AXE.base.H1.H
                If align AndAlso xN <> x0 Then
                    trb.AXE.H1.H = h0 + (hN - h0) * (trb.AXE.x - x0) / (xN - x0)
                    trb.AXE.base.H1.H = h0 + (hN - h0) * (trb.AXE.base.x - x0) / (xN - x0)
                End If
                If joinEnds Then
                    If i = 0 Then trb.AXE.H1.H = h0 Else trb.AXE.H1.H = Trubs(i - 1).AXE.base.H1.H
                    ' A GNB route's HEnd is the level its drilling aims at, not the end of its last
                    ' pipe (acadnet_Trassa_SetXdata does not take it from the pipe either).
                    If i = Trubs.Count - 1 And Not Me.IsGNB Then trb.AXE.base.H1.H = hN
                End If
                If trb.AXE.H1.H <> old1 Then trb.SetColodecChange(False)
                If trb.AXE.base.H1.H <> old2 Then trb.SetColodecChange(True)
                If withRisers Then clac_vertLine(trb)
            Next
        End Sub

        ''' <summary>Lays the pipes from the start level with the route's slope Uklon; HEnd takes the level reached.</summary>
        Public Sub ESKIZ_CALC_BY_UKLON()
            If Trubs.Count = 0 Then Return
            Dim h As Double = TrassaPiket.x
            For Each trb As Communic In Trubs
                trb.AXE.H1.H = h
                trb.SET_UKLON(_Uklon, False)
                h = trb.AXE.base.H1.H
            Next
            TrassaPiket.y = h
        End Sub

        ''' <summary>
        ''' Puts the pipes i1..i2 on the straight line from the start of pipe i1 to the end of pipe
        ''' i2; with shelyga the crowns (tops) of the pipes are put on that line instead of the axes.
        ''' </summary>
        Public Sub ESKIZ_LOCAL_EDIT(ByVal i1 As Integer, ByVal i2 As Integer, Optional ByVal shelyga As Boolean = False)
            If i1 > i2 Then Dim t As Integer = i1 : i1 = i2 : i2 = t
            If i1 < 0 Or i2 > Trubs.Count - 1 Then Return
            Dim a As Communic = Trubs(i1), b As Communic = Trubs(i2)
            Dim x0 As Double = a.AXE.x, xN As Double = b.AXE.base.x
            If xN = x0 Then Return
            Dim h0 As Double = a.AXE.H1.H, hN As Double = b.AXE.base.H1.H
            If shelyga Then h0 += a.GetProjectRadius() : hN += b.GetProjectRadius()
            For i As Integer = i1 To i2
                Dim trb As Communic = Trubs(i)
                Dim r As Double = If(shelyga, trb.GetProjectRadius(), 0)
                Dim old1 As Double = trb.AXE.H1.H, old2 As Double = trb.AXE.base.H1.H
                trb.AXE.H1.H = h0 + (hN - h0) * (trb.AXE.x - x0) / (xN - x0) - r
                trb.AXE.base.H1.H = h0 + (hN - h0) * (trb.AXE.base.x - x0) / (xN - x0) - r
                If trb.AXE.H1.H <> old1 Then trb.SetColodecChange(False)
                If trb.AXE.base.H1.H <> old2 Then trb.SetColodecChange(True)
            Next
        End Sub

        ''' <summary>
        ''' Turns the profile round after the direction changed: the pipes run in the other order
        ''' and each chainage x becomes (length - x), the levels staying with their points.
        ''' </summary>
        Public Sub Invert_CoordsTrubs()
            If Trubs.Count = 0 Then Return
            Dim x0 As Double = Trubs(0).AXE.x, xN As Double = Trubs(Trubs.Count - 1).AXE.base.x
            Dim lst As New List(Of Communic)
            For i As Integer = Trubs.Count - 1 To 0 Step -1
                Dim trb As Communic = Trubs(i)
                Dim a As piket = trb.AXE, b As piket = trb.AXE.base
                Dim h1 As descrH = a.H1, h2 As descrH = b.H1
                Dim ax As Double = a.x
                a.x = x0 + xN - b.x : b.x = x0 + xN - ax
                a.H1 = h2 : b.H1 = h1
                Dim lv As Communic = trb.LV_Trb : trb.LV_Trb = trb.RV_Trb : trb.RV_Trb = lv
                lst.Add(trb)
            Next
            Trubs.Clear()
            For Each trb As Communic In lst
                Trubs.Add(trb)
            Next
            Dim hs As Double = TrassaPiket.x : TrassaPiket.x = TrassaPiket.y : TrassaPiket.y = hs
            UpdateDataComms()
        End Sub
#End Region

#Region "Pipes and wells"
        ''' <summary>Ties the pipes to the route again: owner, position, and the pipes of their wells.</summary>
        Public Sub UpdateDataComms()
            For i As Integer = 0 To Trubs.Count - 1
                Dim trb As Communic = Trubs(i)
                trb.MyTrassa = Me
                trb.IndexColl = i
                If trb.dtColLeft IsNot Nothing Then
                    trb.dtColLeft._RightTrb = trb
                    trb.dtColLeft._LeftTrb = trb.GetPrevTrb(1)
                End If
                If trb.dtColRight IsNot Nothing Then
                    trb.dtColRight._LeftTrb = trb
                    trb.dtColRight._RightTrb = trb.GetNextTrb(1)
                End If
            Next
        End Sub

        ''' <summary>
        ''' After the network type changed: the pipes take the kind of the new type (cable, duct
        ''' block or pipe) and, with resetOtm, the level type takes the default of the new type.
        ''' </summary>
        Public Sub UpdateTypeComm(ByVal resetOtm As Boolean)
            If resetOtm Then Type_Otm = SelectDefTypeOtm()
            For Each trb As Communic In Trubs
                trb.ResetCommIS()
                If TypeComm = "Сеть электроснабжения от 110 кВ" Then
                    trb.isKabel = True
                ElseIf isBlockKabKanaliz() Then
                    trb.isTelph = True
                ElseIf IsKLL Then
                    trb.isKanal = True
                Else
                    trb.isTruba = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Gas inlet to a building at the route's right end: a riser of diameter dia from the end
        ''' of the last pipe up to level h, which also becomes the connection level on the right.
        ''' </summary>
        Public Sub SET_GAZ_VVOD_RIGHT(ByVal h As Double, ByVal dia As String)
            If Trubs.Count = 0 Then Return
            Dim trb As Communic = Trubs(Trubs.Count - 1)
            Dim pnt As piket = trb.AXE.base.Copy(True)
            pnt.Add(New piket(trb.AXE.base.x, 0, New descrH(h, "не определен")))
            trb.RV_Trb = New Communic(pnt, "")
            Dim d As Integer = trb.Dia_project
            If dia IsNot Nothing AndAlso IsNumeric(dia.Split(":"c)(0)) Then d = CInt(dia.Split(":"c)(0))
            trb.RV_Trb.Dia_project = d
            HEndEx = New descrH(h).FH(True, "000.00")
        End Sub

        ''' <summary>
        ''' Gives the number num to the well of the route that stands at the plan point pos, the
        ''' squared distance being at most dop2; allC counts the wells numbered. True when one was.
        ''' </summary>
        Public Function SetNumColodec(ByVal pos As psm_point2d, ByVal num As String, ByRef allC As Integer, ByVal dop2 As Double) As Boolean
            Dim found As Boolean = False
            For i As Integer = 0 To Trubs.Count - 1
                Dim trb As Communic = Trubs(i)
                Dim seg As piket = trb.AXE.PlanSegment
                If seg Is Nothing OrElse seg.base Is Nothing Then Continue For
                If trb.dtColLeft IsNot Nothing AndAlso (seg.x - pos.x) ^ 2 + (seg.y - pos.y) ^ 2 <= dop2 Then
                    trb.dtColLeft.Col_Number = num : allC += 1 : found = True
                End If
                If i = Trubs.Count - 1 AndAlso trb.dtColRight IsNot Nothing AndAlso (seg.base.x - pos.x) ^ 2 + (seg.base.y - pos.y) ^ 2 <= dop2 Then
                    trb.dtColRight.Col_Number = num : allC += 1 : found = True
                End If
            Next
            Return found
        End Function
#End Region

#Region "Ground"
        ''' <summary>
        ''' Builds the existing ground profile of the route from the terrain triangles, segment by
        ''' segment, joins it into one ground line and sets the ordinates, the height range and,
        ''' when unset, the conventional horizon.
        ''' </summary>
        Public Sub CALC_BLACK_ZEM()
            Dim offX As Double = 0
            With AXE
                .Reset()
                While .MoveNext()
                    Dim seg As piket = .GetCurrentSegment()
                    Dim segLines As arrPikets = seg.GetLines(psm_User.functions.SelectTrgsForLine(seg, 0))
                    Dim groundLines As arrPikets = psm_User.functions.Make_Profil_BlackGround(AXE, offX, .Current, segLines, ms)
                    Dim profSeg As piket = .PlanToProfil(ms, offX, .Current, seg.Copy(True), Nothing, 0)
                    Dim profBase As piket = .PlanToProfil(ms, offX, .Current, seg.base.Copy(True), Nothing, 0)
                    offX += .Current.Len(Nothing)
                    .Current.ProfLines = psm_User.functions.Profil_Ground_InsertZaplatka_(profSeg, profBase, groundLines)
                End While
            End With
            Dim relef As piket = psm_User.functions.UnionLines(AXE)
            psm_User.functions.Profil_CorrectH_Zaplatka_(relef)
            If RelefLines Is Nothing Then RelefLines = New arrPikets Else RelefLines.Clear()
            RelefLines.Add(relef)
            Ords = AXE.PlanToProfil(ms, 0, Nothing, Nothing, RelefLines, 0)
            RangeBlackGround = psm_User.functions.GetRangeGroundBlack(relef)
            If _UGor = 0 AndAlso RangeBlackGround IsNot Nothing AndAlso psm_Vars.psmSettings IsNot Nothing Then
                _UGor = Math.Round(RangeBlackGround.H1.H - psm_Vars.psmSettings.Hprof)
                If psm_Vars.psmSettings.StepUG > 1 Then _UGor = (CLng(_UGor) \ psm_Vars.psmSettings.StepUG) * psm_Vars.psmSettings.StepUG
            End If
        End Sub
#End Region

#Region "Two pipes of a heat network"
        ''' <summary>
        ''' The plan axes of the two pipes of a heat network: the route's axis shifted by half the
        ''' distance between the pipes to the left (tp1) and to the right (tp2). False, with mess
        ''' telling why, when the route has no pipes or the distance changes along it.
        ''' </summary>
        Public Function GET_PARA_AXE_LINE(ByRef tp1 As piket, ByRef tp2 As piket, ByRef mess As String) As Boolean
            If Trubs.Count = 0 Then mess = "Нет участков сети." : Return False
            Dim d As String = Trubs(0).sDists
            For Each trb As Communic In Trubs
                If trb.sDists <> d Then
                    mess = "Расстояние между трубами меняется по длине сети."
                    Return False
                End If
            Next
            Dim dist As Double = 0
            If d IsNot Nothing AndAlso d.Trim <> "" AndAlso IsNumeric(d.Split(";"c)(0)) Then dist = _CDBL(d.Split(";"c)(0)) / 1000.0
            tp1 = OffsetAxe(dist / 2)
            tp2 = OffsetAxe(-dist / 2)
            If tp1 Is Nothing Or tp2 Is Nothing Then mess = "Ось сети не задана." : Return False
            Return True
        End Function
#End Region

#Region "Editing in the profile"
        ''' <summary>The pipe n places before the one selected in the profile (SelectIndexPrTruba), or Nothing.</summary>
        Public Function GetPrevObj(ByVal n As Integer) As Communic
            Dim i As Integer = SelectIndexPrTruba - n
            If SelectIndexPrTruba < 0 Or i < 0 Or i > Trubs.Count - 1 Then Return Nothing
            Return Trubs(i)
        End Function

        ''' <summary>The pipe n places after the one selected in the profile (SelectIndexPrTruba), or Nothing.</summary>
        Public Function GetNextObj(ByVal n As Integer) As Communic
            Dim i As Integer = SelectIndexPrTruba + n
            If SelectIndexPrTruba < 0 Or i < 0 Or i > Trubs.Count - 1 Then Return Nothing
            Return Trubs(i)
        End Function

        ''' <summary>The cross-sections the pipes of the route use, each once, in the order of the pipes.</summary>
        Public Function GetSecsColl() As List(Of psm_uni_Sec.psm_Universal_Sec)
            Dim res As New List(Of psm_uni_Sec.psm_Universal_Sec)
            For Each trb As Communic In Trubs
                For Each s As psm_uni_Sec.psm_Universal_Sec In {trb.prSecSt, trb.prSecEn}
                    If s IsNot Nothing AndAlso Not res.Exists(Function(r) r.Name = s.Name) Then res.Add(s)
                Next
            Next
            Return res
        End Function

        ''' <summary>The GNB route takes the control points pnts, lays its pipes along them and saves them, as GNB_CALC does.</summary>
        Public Sub GET_POINTS_GNB(ByVal pnts As arrPikets)
            If pnts Is Nothing OrElse pnts.Count < 2 Then Return
            ControlSPnt = pnts
            GNB_SET_TRUBS_FROM_CONTROLPNTS()
            GNB_CCount = ControlSPnt.Count
            SaveLocal_MainData()
            SaveLocal_Data_Segments(True, True)
        End Sub

        ''' <summary>
        ''' Ground level at the well at one end of the pipe trb (asRight: its right end), m: the
        ''' planned ground where there is one and withRed is set, else the existing ground; 0
        ''' without ground there.
        ''' </summary>
        Public Function Calc_Zem_Col(ByVal asRight As Boolean, ByVal trb As Communic, ByVal withRed As Boolean) As Double
            Dim x As Double = If(asRight, trb.AXE.base.x, trb.AXE.x) * ms.x
            If withRed Then
                Dim r As piket = GetRedZemPiket(x)
                If r IsNot Nothing AndAlso r.H1 IsNot Nothing Then Return r.H1.H
            End If
            If RelefLines Is Nothing OrElse RelefLines.Count = 0 OrElse RelefLines(0) Is Nothing Then Return 0
            Dim g As piket = RelefLines(0).pGetCurrentH(x, True)
            If g Is Nothing OrElse g.H1 Is Nothing Then Return 0
            Return g.H1.H
        End Function
#End Region

    End Class
End Namespace
