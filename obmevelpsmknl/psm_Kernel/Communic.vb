Imports System.ComponentModel
Imports System.Xml.Serialization
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_User

Namespace psm_Kernel

    ''' <summary>
    ''' One segment of a network: a pipe, channel, cable or duct block between two points, a well
    ''' chamber, or a crossing with another network on a profile. AXE is the profile line of the
    ''' segment (x = chainage in metres, H1 = elevation of the axis), its PlanSegment the plan line.
    ''' Segments of a route are kept in order in MyTrassa.Trubs; crossings in Pereses. Diameters and
    ''' layer heights are in millimetres, elevations and lengths in metres.
    ''' </summary>
    <Serializable()>
    Public Class Communic
        Inherits sys_filter_propertyBase

#Region "Constructors"
        Public Sub New()
            IsProject = True
        End Sub

        ''' <summary>A segment on the line nAXE; nName is the name of the network it stands for.</summary>
        Public Sub New(ByVal nAXE As piket, ByVal nName As String)
            Me.New()
            AXE = nAXE
            _FullName = nName
        End Sub

        Public Sub New(ByVal nAXE As piket, ByVal nIsProject As Boolean, Optional ByVal nTruba As Boolean = False,
                       Optional ByVal nKanal As Boolean = False, Optional ByVal nKabel As Boolean = False,
                       Optional ByVal nTelph As Boolean = False)
            Me.New()
            AXE = nAXE
            IsProject = nIsProject
            isTruba = nTruba
            isKanal = nKanal
            isKabel = nKabel
            isTelph = nTelph
        End Sub
#End Region

#Region "Links"
        Public Property AXE As piket

        ''' <summary>The route that holds the segment. Not written to XML: the route sets it on load.</summary>
        <XmlIgnore(), Browsable(False)> Public Property MyTrassa As Trassa

        ''' <summary>For a crossing, the pipe of the profiled route it crosses.</summary>
        <XmlIgnore(), Browsable(False)> Public Property MyTrbProfil As Communic

        ''' <summary>Connection of the left end to another route (a branch point).</summary>
        <Browsable(False)> Public Property LV_Trb As Communic
        ''' <summary>Connection of the right end to another route.</summary>
        <Browsable(False)> Public Property RV_Trb As Communic
        ''' <summary>The next crossing of the same network, linked on the profile.</summary>
        <Browsable(False)> Public Property cmmNext As Communic

        <Browsable(False)> Public Property IndexColl As Integer

        ''' <summary>Index of the segment in MyTrassa.Trubs, -1 when it is in none.</summary>
        Private Function MyIndex() As Integer
            If MyTrassa Is Nothing OrElse MyTrassa.Trubs Is Nothing Then Return -1
            With MyTrassa.Trubs
                For i As Integer = 0 To .Count - 1
                    If .Item(i) Is Me Then Return i
                Next
            End With
            Return -1
        End Function

        Private Function TrbAt(ByVal i As Integer) As Communic
            If MyTrassa Is Nothing OrElse MyTrassa.Trubs Is Nothing Then Return Nothing
            If i < 0 Or i > MyTrassa.Trubs.Count - 1 Then Return Nothing
            Return MyTrassa.Trubs.Item(i)
        End Function

        ''' <summary>The segment n places further along the route, Nothing past its end.</summary>
        Public Function GetNextTrb(Optional ByVal n As Integer = 1) As Communic
            Dim i As Integer = MyIndex()
            If i = -1 Then Return Nothing
            Return TrbAt(i + n)
        End Function

        ''' <summary>The segment n places back along the route, Nothing before its start.</summary>
        Public Function GetPrevTrb(Optional ByVal n As Integer = 1) As Communic
            Dim i As Integer = MyIndex()
            If i = -1 Then Return Nothing
            Return TrbAt(i - n)
        End Function
#End Region

#Region "Kind"
        <Browsable(False)> Public Property IsProject As Boolean
        <Browsable(False)> Public Property isTruba As Boolean
        <Browsable(False)> Public Property isKanal As Boolean
        <Browsable(False)> Public Property isKabel As Boolean
        <Browsable(False)> Public Property isTelph As Boolean
        <Browsable(False)> Public Property isRect As Boolean
        ''' <summary>A well chamber: AXE.H2 is its bottom, Dia_project its height.</summary>
        <Browsable(False)> Public Property IsKamera As Boolean

        <Browsable(False)> Public ReadOnly Property isProjectKabel As Boolean
            Get
                Return IsProject And isKabel
            End Get
        End Property
        <Browsable(False)> Public ReadOnly Property isProjectKanal As Boolean
            Get
                Return IsProject And isKanal
            End Get
        End Property

        ''' <summary>Clears the kind flags before they are set again.</summary>
        Public Sub ResetCommIS()
            isTruba = False
            isKanal = False
            isKabel = False
            isTelph = False
            isRect = False
        End Sub
#End Region

#Region "Pipe"
        <Browsable(False)> Public Property Dia_project As Integer
        ''' <summary>Wall thickness, mm.</summary>
        <Browsable(False)> Public Property sw As Double
        <Browsable(False)> Public Property wTrb As Double
        <Browsable(False)> Public Property wSDR As Double
        <Browsable(False)> Public Property Mater As String = ""
        <Browsable(False)> Public Property Presentation_Dia As String = ""
        <Browsable(False)> Public Property TrbTypeProkl As String = ""
        ''' <summary>Sand bed under the segment, mm.</summary>
        <Browsable(False)> Public Property Podsypka As Integer
        ''' <summary>Concrete bed under the segment, mm.</summary>
        <Browsable(False)> Public Property Betonka As Integer
        <Browsable(False)> Public Property ShowPipe As Boolean = True
        <Browsable(False)> Public Property Piket_String As String = ""
        ''' <summary>Distances between the pipes of the segment, mm, as typed.</summary>
        <DisplayName("Между трубами"), Description("Расстояния между осями труб, мм")>
        Public Property sDists As String = ""
        <Browsable(False)> Public Property dists As New List(Of Integer)
        <Browsable(False)> Public Property pos_Ugol_otkosa As Integer
        <Browsable(False)> Public Property pos_width_trashei As Integer
        <Browsable(False)> Public Property TEL_H_BLOCK As Integer
        <Browsable(False)> Public Property TEL_H_BLOCK_ZAZOR As Integer
        <Browsable(False)> Public Property Tel_Proj_HCount As Integer
        <Browsable(False)> Public Property Tel_Exist_HCount As Integer
        <Browsable(False)> Public Property tel_Count_trub_gorizontal As Integer = 1
        <Browsable(False)> Public Property tel_Count_trub_ALL As Integer = 1
        ''' <summary>Diameter drawn for a heat network pipe pair; -1 draws the project diameter.</summary>
        <Browsable(False)> Public Property DrawDia As Integer = -1

        ''' <summary>Outer diameter, mm; with withFutlar the casing when there is one.</summary>
        Public Function GetProjectDia(Optional ByVal withFutlar As Boolean = False) As Integer
            If withFutlar AndAlso GetFUTLARDia() > 0 Then Return GetFUTLARDia()
            Return Dia_project
        End Function

        ''' <summary>Outer radius, m.</summary>
        Public Function GetProjectRadius() As Double
            Return GetProjectDia() / 2000
        End Function

        ''' <summary>Inner diameter, mm: the outer one less both walls.</summary>
        <Browsable(False)> Public ReadOnly Property innerDia As Double
            Get
                Return Dia_project - 2 * sw
            End Get
        End Property

        ''' <summary>
        ''' Wall thickness, mm, for gravity networks, whose elevations are given at the tray; 0 for
        ''' the others.
        ''' </summary>
        Public Function SelectSW() As Double
            If MyTrassa IsNot Nothing AndAlso MyTrassa.IsSamotek Then Return sw
            Return 0
        End Function
        Public Function SelectSWmetrs() As Double
            Return SelectSW() / 1000
        End Function

        Public Function GetFUTLARDia() As Integer
            If prFut Is Nothing Then Return 0
            Return prFut.GetDF
        End Function

        ''' <summary>
        ''' Keeps the tray of a gravity segment where it is when the wall changes: value is the new
        ''' "diameter:wall" text, the stored axis moves by the old wall less the new one.
        ''' </summary>
        Public Sub Correction_Lotok(ByVal value As String)
            Dim parts() As String = value.Split(":")
            If parts.Length < 2 OrElse Not IsNumeric(parts(1)) Then Return
            Dim d As Double = (sw - _CDBL(parts(1))) / 1000
            If AXE Is Nothing Then Return
            If AXE.H1 IsNot Nothing Then AXE.H1.H += d
            If AXE.base IsNot Nothing AndAlso AXE.base.H1 IsNot Nothing Then AXE.base.H1.H += d
        End Sub

        ''' <summary>The elevation at the left or right end as the route shows it: top, axis or bottom.</summary>
        Public Function GetVal_OtmetkaByType(ByVal right As Boolean) As Double
            Dim h As Double = If(right, AXE.base.H1.H, AXE.H1.H)
            If MyTrassa Is Nothing Then Return h
            If MyTrassa.Type_Otm = "низ" Then Return h - GetProjectRadius()
            If MyTrassa.Type_Otm = "верх" Then Return h + GetProjectRadius()
            Return h
        End Function
#End Region

#Region "Lengths and slopes"
        ''' <summary>Length along the route, m; fromPlan takes the plan line instead.</summary>
        Public Function Dist(Optional ByVal fromPlan As Boolean = False) As Double
            If fromPlan AndAlso AXE.PlanSegment IsNot Nothing Then Return AXE.PlanSegment.Len(Nothing)
            Return AXE.base.x - AXE.x
        End Function

        ''' <summary>Length of the plan line, m (the length along the route without one).</summary>
        <Browsable(False)> Public ReadOnly Property PlanLen As Double
            Get
                If AXE.PlanSegment IsNot Nothing AndAlso AXE.PlanSegment.base IsNot Nothing Then Return AXE.PlanSegment.Len(Nothing)
                Return Dist()
            End Get
        End Property

        ''' <summary>Length of the pipe itself, m: along the slope between the two elevations.</summary>
        <Browsable(False)> Public ReadOnly Property Tech_Len As Double
            Get
                Dim dh As Double = AXE.base.H1.H - AXE.H1.H
                Return Math.Sqrt(PlanLen ^ 2 + dh ^ 2)
            End Get
        End Property

        ''' <summary>Slope, rise of the right end over the left one per metre; 0 on a zero length.</summary>
        Public Function func_Uklon() As Double
            Dim L As Double = Dist()
            If L = 0 Then Return 0
            Return (AXE.base.H1.H - AXE.H1.H) / L
        End Function

        ''' <summary>Slope of the channel floor.</summary>
        Public Function Uklon_Kanal() As Double
            Dim L As Double = Dist()
            If L = 0 Then Return 0
            Dim sec As psm_Universal_Sec = GetSecObj()
            Return (GetOtmPolaKanala(True, sec) - GetOtmPolaKanala(False, sec)) / L
        End Function
#End Region

#Region "Sections, channel and trench"
        ''' <summary>Section at the start and at the end of the segment.</summary>
        <Browsable(False)> Public Property prSecSt As psm_Universal_Sec
        <Browsable(False)> Public Property prSecEn As psm_Universal_Sec

        ''' <summary>The segment's section: the start one, else the end one, else the route's default.</summary>
        Public Function GetSecObj() As psm_Universal_Sec
            If prSecSt IsNot Nothing Then Return prSecSt
            If prSecEn IsNot Nothing Then Return prSecEn
            If MyTrassa IsNot Nothing Then Return MyTrassa.prdefSec
            Return Nothing
        End Function

        ''' <summary>Channel floor offsets from the level that follows the pipe, m.</summary>
        <Browsable(False)> Public Property DHLeft As Double
        <Browsable(False)> Public Property DHRight As Double
        ''' <summary>0: the channel follows the pipe; 1: independent; 2: frozen.</summary>
        <Browsable(False)> Public Property K_FREEZE_ As Integer
        <Browsable(False)> Public ReadOnly Property K_FREEZE_FULL As Boolean
            Get
                Return K_FREEZE_ = 2
            End Get
        End Property
        ''' <summary>Copy of the pipe axis taken when the channel was unbound from the pipe.</summary>
        <Browsable(False)> Public Property kanalAXE As piket
        <Browsable(False)> Public Property KANAL_otm_LEFT As Otmetka
        <Browsable(False)> Public Property KANAL_otm_RIGHT As Otmetka

        ''' <summary>Channel floor elevation at the left or right end for the section sec.</summary>
        Public Function GetOtmPolaKanala(ByVal right As Boolean, ByVal sec As psm_Universal_Sec) As Double
            Dim a As piket = If(K_FREEZE_ <> 0 AndAlso kanalAXE IsNot Nothing, kanalAXE, AXE)
            Dim fn As Double = 0
            If sec IsNot Nothing Then fn = sec.Fniz / 1000
            If right Then Return a.base.H1.H - fn - GetProjectRadius() + DHRight
            Return a.H1.H - fn - GetProjectRadius() + DHLeft
        End Function

        ''' <summary>Floor elevation of the channel at the left or right end, as text.</summary>
        Public Function Kanal_GetPol(ByVal right As Boolean) As String
            Return StdVal_ToString(GetOtmPolaKanala(right, GetSecObj()), psm_Global.psm_Vars.F_PIK_PR)
        End Function

        ''' <summary>Concrete bed, mm: the segment's own, else the base of its section.</summary>
        Public Function GetHBeton() As Integer
            If Betonka > 0 Then Return Betonka
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec Is Nothing OrElse Not IsNumeric(sec.Osnovanie.h) Then Return 0
            Return CInt(sec.Osnovanie.h)
        End Function
        ''' <summary>Gravel bed of the section's base, mm.</summary>
        Public Function GetHGravel() As Integer
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec Is Nothing Then Return 0
            Return sec.Osnovanie.hCh
        End Function

        ''' <summary>Bottom width of the trench, mm: as set, else from the section.</summary>
        <Browsable(False)> Public ReadOnly Property trnW As Integer
            Get
                If pos_width_trashei <> 0 Then Return pos_width_trashei
                Dim sec As psm_Universal_Sec = GetSecObj()
                If sec Is Nothing Then Return 0
                Dim w As Double = sec.GetKanW(0) + 2 * CDbl(sec.Osnovanie.w)
                If sec.Log_AnyKanal Then w += 2 * CDbl(sec.GKanal.Kw)
                Return CInt(w)
            End Get
        End Property

        ''' <summary>Trench bottom at profile position x.</summary>
        Public Function NizTrnByX(ByVal x As Double) As piket
            Return functions.NizTrnByX(Me, x)
        End Function

        ''' <summary>From the pipe axis down to the trench bottom at the left end, m.</summary>
        Public Function DH2() As Double
            Return AXE.H1.H - functions.psm_GetNizTranshei(Me, False, False, False)
        End Function

        ''' <summary>Ground and sections at the right end of the segment are set from the next one.</summary>
        <Browsable(False)> Public Property BLK_RED_ZEM As piket

        ''' <summary>
        ''' Vertical extent of the segment at profile position x (chainage times the route's x scale):
        ''' H1 bottom, H2 top, of the pipe or, byConstruction, of the whole construction. Nothing
        ''' outside the segment.
        ''' </summary>
        Public Function prHZone(ByVal x As Double, ByVal byConstruction As Boolean) As piket
            If AXE Is Nothing OrElse AXE.base Is Nothing Then Return Nothing
            Dim k As Double = 1
            If MyTrassa IsNot Nothing AndAlso MyTrassa.ms IsNot Nothing AndAlso MyTrassa.ms.x <> 0 Then k = MyTrassa.ms.x
            Dim xm As Double = x / k
            If xm < AXE.x Or xm > AXE.base.x Then Return Nothing
            Dim t As Double = 0
            If AXE.base.x <> AXE.x Then t = (xm - AXE.x) / (AXE.base.x - AXE.x)
            Dim lo1, lo2, hi1, hi2 As Double
            If byConstruction Then
                lo1 = functions.psm_GetNiz_Truba_Or_Kanal_Or_Kamera(Me, False, False)
                lo2 = functions.psm_GetNiz_Truba_Or_Kanal_Or_Kamera(Me, True, False)
                hi1 = functions.psm_GetVerhSeti(Me, False)
                hi2 = functions.psm_GetVerhSeti(Me, True)
            Else
                Dim r As Double = GetProjectRadius()
                lo1 = AXE.H1.H - r : lo2 = AXE.base.H1.H - r
                hi1 = AXE.H1.H + r : hi2 = AXE.base.H1.H + r
            End If
            Return New piket(x, 0, New descrH(lo1 + (lo2 - lo1) * t, "не определен"), New descrH(hi1 + (hi2 - hi1) * t, "не определен"))
        End Function
#End Region

#Region "Wells"
        <Browsable(False)> Public Property dtColLeft As DataColdec
        <Browsable(False)> Public Property dtColRight As DataColdec
        <Browsable(False)> Public Property LColVis As Boolean
        <Browsable(False)> Public Property RColVis As Boolean
        ''' <summary>Ground chosen for the well at the left or right end; HErrVAl when none.</summary>
        <Browsable(False)> Public Property L_SelectZemValForColodec As Double = psm_function_system.HErrVAl()
        <Browsable(False)> Public Property R_SelectZemValForColodec As Double = psm_function_system.HErrVAl()
        <Browsable(False)> Public Property IsLeft_Colodec_Change As Boolean
        <Browsable(False)> Public Property IsRight_Colodec_Change As Boolean
        ''' <summary>For a well entry of MyTrassa.cols: drawn or not.</summary>
        <Browsable(False)> Public Property Visible As Boolean = True

        Public Function IsColVis(ByVal right As Boolean) As Boolean
            Return If(right, RColVis, LColVis)
        End Function

        ''' <summary>The well at the right end: the next segment's left well when there is one.</summary>
        Public Function GetRightCol() As DataColdec
            Dim n As Communic = GetNextTrb(1)
            If n IsNot Nothing Then Return n.dtColLeft
            Return dtColRight
        End Function

        ''' <summary>
        ''' The level of the left (right) end has changed: a well standing there is refitted to the
        ''' pipes by Trassa.RECALC_COLODEC when the route's segments are next saved.
        ''' </summary>
        Public Sub SetColodecChange(ByVal right As Boolean)
            If right Then
                If GetRightCol() IsNot Nothing Then IsRight_Colodec_Change = True
            Else
                If dtColLeft IsNot Nothing Then IsLeft_Colodec_Change = True
            End If
        End Sub
#End Region

#Region "Attached objects"
        <Browsable(False)> Public Property prFut As psmFutlar = New psmFutlar
        <Browsable(False)> Public Property prOboyma As psmFutlar = New psmFutlar
        <Browsable(False)> Public Property prEmk As psmEmkost = New psmEmkost
        <Browsable(False)> Public Property TpIzo As TeploIzo
        <Browsable(False)> Public Property Plita As Plit
        <Browsable(False)> Public Property Troynic As Troinik_otvetvlenie

        ' The owners below are not kept in XML, so the getters hand them this segment again.
        <Browsable(False)> Public Property TrbControl As ControlTruba
            Get
                If _TrbControl Is Nothing Then _TrbControl = New ControlTruba(Me)
                _TrbControl.SetMyObj(Me)
                Return _TrbControl
            End Get
            Set(ByVal value As ControlTruba)
                _TrbControl = value
            End Set
        End Property
        Private _TrbControl As ControlTruba

        <Browsable(False)> Public Property Kran As ControlTruba
            Get
                If _Kran Is Nothing Then _Kran = New ControlTruba(Me)
                _Kran.SetMyObj(Me)
                Return _Kran
            End Get
            Set(ByVal value As ControlTruba)
                _Kran = value
            End Set
        End Property
        Private _Kran As ControlTruba

        <Browsable(False)> Public Property trb_Kran_PPU As Kran_PPU
            Get
                If _trb_Kran_PPU Is Nothing Then _trb_Kran_PPU = New Kran_PPU(Me)
                _trb_Kran_PPU.SetMyObj(Me)
                Return _trb_Kran_PPU
            End Get
            Set(ByVal value As Kran_PPU)
                _trb_Kran_PPU = value
            End Set
        End Property
        Private _trb_Kran_PPU As Kran_PPU

        ''' <summary>Hydraulics of the segment for its current diameter.</summary>
        <XmlIgnore(), Browsable(False)> Public ReadOnly Property qDef As Q_definition
            Get
                If _qDef Is Nothing Then _qDef = New Q_definition(Dia_project, Me)
                _qDef.Dia = Dia_project
                _qDef.EditObj = Me
                Return _qDef
            End Get
        End Property
        <NonSerialized()> Private _qDef As Q_definition
#End Region

#Region "Profile and crossings"
        ''' <summary>Place of a crossing or a well on the profile: x, ground in y, its elevations in H1/H2.</summary>
        <Browsable(False)> Public Property ProfPos As piket
        ''' <summary>Crossing point in plan.</summary>
        <XmlIgnore(), Browsable(False)> Public Property CrossPlan As Point3d
        ''' <summary>Crossing point on the plan line of the crossed network.</summary>
        <Browsable(False)> Public Property CrossPik As piket
        <XmlIgnore(), Browsable(False)> Public Property offData As profil_per_offset
        ''' <summary>Zone of the profiled pipe at the crossing: H1 bottom, H2 top.</summary>
        <Browsable(False)> Public Property pH1H2 As piket
        <Browsable(False)> Public Property autoFutlar As Boolean
        <Browsable(False)> Public Property autofutlar_len As Double
        <Browsable(False)> Public Property autoComment As String = ""
        <Browsable(False)> Public Property FL_IS_REMOTE As Boolean
        <Browsable(False)> Public Property Selected As Boolean
        <Browsable(False)> Public Property isLock As Boolean
        <Browsable(False)> Public Property CommAddProcess As Boolean
        <Browsable(False)> Public Property IsDwnTp As Boolean
        <Browsable(False)> Public Property Troynik_Left As Boolean
        <Browsable(False)> Public Property Troynik_Right As Boolean
        <Browsable(False)> Public Property typeOtm1 As String = ""
        <Browsable(False)> Public Property typeOtm2 As String = ""

        ''' <summary>Name of the crossing network as shown.</summary>
        Public _FullName As String = ""
        Public _specif As String = ""
        ''' <summary>Depth of an existing network, m.</summary>
        Public _Zal As Double

        <DisplayName("Наименование"), Description("Наименование сети")>
        Public Property Name As String
            Get
                Return _FullName
            End Get
            Set(ByVal value As String)
                _FullName = value
            End Set
        End Property
        <DisplayName("Характеристика"), Description("Характеристика сети (диаметры, количество)")>
        Public Property Specif As String
            Get
                Return _specif
            End Get
            Set(ByVal value As String)
                _specif = value
            End Set
        End Property
        <DisplayName("Заложение, м."), Description("Глубина заложения сети, м.")>
        Public Property Zal As Double
            Get
                Return _Zal
            End Get
            Set(ByVal value As Double)
                _Zal = value
            End Set
        End Property

        ''' <summary>Diameter of one pipe of the crossing, mm.</summary>
        <Browsable(False)> Public Property Dia_peres As Integer
        <DisplayName("Диаметры"), Description("Диаметры труб сети через запятую, мм.")>
        Public Property DiaS_peres As String = ""
        <Browsable(False)> Public Property Sec As New descrS
        <Browsable(False)> Public Property GB As New Gabarit
        <Browsable(False)> Public Property Shit As SemplGabarit
        <Browsable(False)> Public Property KabelType As String = ""
        <Browsable(False)> Public Property LibSec As String = ""
        <Browsable(False)> Public Property EditPikets As Boolean
        <Browsable(False)> Public Property CStatus As psm_constants.CStatus
        ''' <summary>Casing diameters of an existing crossing, mm, comma separated.</summary>
        <Browsable(False)> Public Property FDia As String = ""
        ''' <summary>Offset of the casing centre from the axis, mm.</summary>
        <Browsable(False)> Public Property FDY As Integer
        <Browsable(False)> Public Property HKabelEditPiket As Boolean
        <Browsable(False)> Public Property ZalMode As String = "от существующей земли"
        <Browsable(False)> Public Property acadColor As Integer
        <Browsable(False)> Public Property trbDist As Integer

        ''' <summary>Largest diameter of the crossing, mm: of DiaS_peres, else Dia_peres.</summary>
        <Browsable(False)> Public ReadOnly Property maxDia_peres As Integer
            Get
                Dim d As Integer = Dia_peres
                For Each s As String In DiaS_peres.Split({","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                    If IsNumeric(s) Then d = Math.Max(d, CInt(_CDBL(s)))
                Next
                Return d
            End Get
        End Property

        ''' <summary>
        ''' Vertical extent of a crossing at its place, from ProfPos.H1: H1 bottom, H2 top. A pipe spans
        ''' its diameter round the axis (byConstruction: the casing round its centre when wider), a
        ''' channel rises from the axis, a duct block hangs below it, a box is centred on it.
        ''' </summary>
        Public Function ExHZone(ByVal byConstruction As Boolean) As piket
            If ProfPos Is Nothing OrElse ProfPos.H1 Is Nothing Then Return Nothing
            Dim h As Double = ProfPos.H1.H
            Dim lo As Double = h, hi As Double = h
            If isKanal Then
                hi = h + _CDBL(GB.h) / 1000
            ElseIf isTelph Then
                lo = h - _CDBL(GB.h) / 1000
            ElseIf isRect Then
                lo = h - _CDBL(GB.h) / 2000 : hi = h + _CDBL(GB.h) / 2000
            ElseIf isTruba Then
                Dim d As Double = If(IsProject And Dia_peres > 0, Dia_peres, maxDia_peres)
                lo = h - d / 2000 : hi = h + d / 2000
                If byConstruction Then
                    Dim f As Double = 0
                    For Each s As String In FDia.Split({","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                        If IsNumeric(s) Then f = Math.Max(f, _CDBL(s))
                    Next
                    If prFut IsNot Nothing Then f = Math.Max(f, prFut.GetDF)
                    If f > d Then
                        Dim c As Double = h + FDY / 1000
                        lo = Math.Min(lo, c - f / 2000) : hi = Math.Max(hi, c + f / 2000)
                    End If
                End If
            End If
            Return New piket(ProfPos.x, 0, New descrH(lo, "не определен"), New descrH(hi, "не определен"))
        End Function

        ''' <summary>
        ''' Text written at a crossing on the profile: the casing note of an automatic casing mark, else
        ''' the network's name with its characteristic and, withOtm, the crossing's elevation. trs is
        ''' the profiled route, whose elevations are written with its format.
        ''' </summary>
        Public Function Profil_Comment(Optional ByVal withOtm As Boolean = True, Optional ByVal trs As Trassa = Nothing) As String
            If autoFutlar Then Return autoComment
            Dim s As String = _FullName
            If IsProject AndAlso MyTrassa IsNot Nothing AndAlso s = "" Then s = MyTrassa.TypeComm
            If _specif <> "" Then s = (s & " " & _specif).Trim
            If withOtm AndAlso ProfPos IsNot Nothing AndAlso ProfPos.H1 IsNot Nothing Then
                s &= " отм. " & ProfPos.H1.FH(trs IsNot Nothing)
            End If
            Return s
        End Function
#End Region

#Region "Angles and names on the route"
        ''' <summary>The segment turns from the previous one in plan; set when the route numbers its turns.</summary>
        <Browsable(False)> Public Property IS_ANGEL As Boolean
        ''' <summary>Turn angle text, e.g. "150°".</summary>
        <Browsable(False)> Public Property UG_POV As String = ""
        ''' <summary>Number of the turn.</summary>
        <Browsable(False)> Public Property UG_POV_NUM As Integer
        ''' <summary>Labels of the left and right point of the segment as last composed.</summary>
        <Browsable(False)> Public Property PROJECT_PIKET_LEFT As String = ""
        <Browsable(False)> Public Property PROJECT_PIKET_RIGHT As String = ""
        ''' <summary>The segment is a branch taken off another route.</summary>
        <Browsable(False)> Public Property OTVOD As Boolean

        ''' <summary>Turn angle text with its degree sign.</summary>
        Public Function UG_POV_F() As String
            If UG_POV Is Nothing OrElse UG_POV = "" Then Return ""
            If UG_POV.EndsWith("°") Then Return UG_POV
            Return UG_POV & "°"
        End Function

        ''' <summary>Angle in plan between the previous segment and this one, degrees (180 straight); -1 without one.</summary>
        Private Function PlanAngle() As Double
            Dim pr As Communic = GetPrevTrb(1)
            If pr Is Nothing OrElse pr.AXE.PlanSegment Is Nothing OrElse AXE.PlanSegment Is Nothing Then Return -1
            If pr.AXE.PlanSegment.base Is Nothing OrElse AXE.PlanSegment.base Is Nothing Then Return -1
            Dim a As piket = pr.AXE.PlanSegment, b As piket = AXE.PlanSegment
            Dim ax As Double = a.x - a.base.x, ay As Double = a.y - a.base.y
            Dim bx As Double = b.base.x - b.x, by As Double = b.base.y - b.y
            Dim la As Double = Math.Sqrt(ax * ax + ay * ay), lb As Double = Math.Sqrt(bx * bx + by * by)
            If la = 0 Or lb = 0 Then Return -1
            Dim c As Double = Math.Max(-1, Math.Min(1, (ax * bx + ay * by) / (la * lb)))
            Return Math.Acos(c) * 180 / Math.PI
        End Function

        ''' <summary>
        ''' A standard bend at the start of the segment in plan: its angle (15, 30, 45, 60 or 90), 0
        ''' when the turn fits none of them within 2°; AngelStd gets the matching angle between the
        ''' segments.
        ''' </summary>
        Public Function Get_Angel_From_Plan_Std(ByRef AngelStd As Integer) As Integer
            Dim u As Double = PlanAngle()
            If u < 0 Then Return 0
            Dim res As Integer = functions.Select_Standard_Otvod_(2, u, {165, 150, 135, 120, 90})
            If res <> 0 Then AngelStd = 180 - res
            Return res
        End Function

        ''' <summary>A standard bend at the start of the segment in the profile, 0 when there is none.</summary>
        Public Function Get_Angel_From_Profil_Std() As Integer
            Dim pr As Communic = GetPrevTrb(1)
            If pr Is Nothing Then Return 0
            Dim a As Double = Math.Abs(Math.Atan(func_Uklon()) - Math.Atan(pr.func_Uklon())) * 180 / Math.PI
            Return functions.Select_Standard_Otvod_(2, 180 - a, {165, 150, 135, 120, 90})
        End Function

        ''' <summary>
        ''' Text of the plan turn at the start of the segment, "УП n 150°"; n counts the turns and is
        ''' raised for this one. "" on a straight run.
        ''' </summary>
        Public Function str_Plan_Ugol(ByRef n As Integer) As String
            Dim u As Double = PlanAngle()
            If u < 0 OrElse u >= 179.5 Then Return ""
            n += 1
            Return "УП" & n & " " & Math.Round(u) & "°"
        End Function

        ''' <summary>Text of a tee where a route of branchDia joins this segment.</summary>
        Public Function Trassa_Troynik_String(ByVal branchDia As Integer, ByVal mater As String, ByVal trs As Trassa) As String
            Dim s As String = " тройник " & GetProjectDia() & "x" & branchDia
            If mater IsNot Nothing AndAlso mater <> "" Then s &= " " & mater
            Return s
        End Function

        ''' <summary>Angle of the segment in plan, radians; the well is turned by it.</summary>
        Public Function GetAngelColodec(ByVal LastCol As Boolean) As Double
            Dim p As piket = AXE.PlanSegment
            If p Is Nothing OrElse p.base Is Nothing Then Return 0
            Return Math.Atan2(p.base.y - p.y, p.base.x - p.x)
        End Function
#End Region

#Region "Wells and records"
        Public Function GET_COLODEC(ByVal right As Boolean) As DataColdec
            If right Then Return GetRightCol()
            Return dtColLeft
        End Function

        ''' <summary>Number of the well at that end, or the name of the point when no well is shown there.</summary>
        Public Function GET_COLODEC_OR_POINT_NAME(Optional ByVal right As Boolean = False) As String
            Dim c As DataColdec = GET_COLODEC(right)
            If c IsNot Nothing AndAlso IsColVis(right) AndAlso c.Col_Number IsNot Nothing AndAlso c.Col_Number <> "" Then Return c.Col_Number
            Return If(right, AXE.base.Name, AXE.Name)
        End Function

        ''' <summary>The well at the right end has s in its number.</summary>
        Public Function IS_PU(ByVal s As String) As Boolean
            Dim c As DataColdec = GET_COLODEC(True)
            Return c IsNot Nothing AndAlso c.Col_Number IsNot Nothing AndAlso c.Col_Number.IndexOf(s) <> -1
        End Function

        ''' <summary>A short segment (up to maxLen in plan) ending at a well built as a typical solution.</summary>
        Public Function IsResh_UCH(ByVal maxLen As Double) As Boolean
            Dim c As DataColdec = GET_COLODEC(True)
            Return PlanLen <= maxLen AndAlso c IsNot Nothing AndAlso c.is_RESH_DK
        End Function

        ''' <summary>One row of the segment's data: point, plan position, elevation, diameter and material.</summary>
        Public Function RecDataTrub(ByVal right As Boolean) As String
            Dim a As piket = If(right, AXE.base, AXE)
            Dim pl As piket = Nothing
            If AXE.PlanSegment IsNot Nothing Then pl = If(right, AXE.PlanSegment.base, AXE.PlanSegment)
            Dim t As String = vbTab
            Return GET_COLODEC_OR_POINT_NAME(right) & t & If(pl Is Nothing, t, pl.FX("0.00") & t & pl.FY("0.00")) & t &
                   a.H1.FH(True) & t & GetProjectDia() & t & Mater
        End Function

        ''' <summary>
        ''' The fixed cells of the well table row for the well at that end, tab separated, in the
        ''' order of the drawing table's columns (psm_ac ACAD_DRAW_TABL_COLODEC): number, ground
        ''' conditions, well diameter, ground level, tray level, diameters of the incoming, connected
        ''' and outgoing pipes, full depth, depth of the pipe to the tray, working part height, neck
        ''' height with the slab, tray height (mm) and concrete; "-" where the model holds no such
        ''' value. The panel's grid picks the cells under its own headers from these.
        ''' </summary>
        Public Function Create_Record_Data_Col(ByVal right As Boolean) As String
            Dim c As DataColdec = If(right, dtColRight, dtColLeft)
            If c Is Nothing Then Return ""
            Dim other As Communic = If(right, GetNextTrb(1), GetPrevTrb(1))
            Dim dOther As String = If(other Is Nothing, "-", other.GetProjectDia().ToString)
            Dim dConn As String = "-"
            If AXE.PlanSegment IsNot Nothing Then dConn = GetDiaConn(Me, right, New List(Of InfoConn))
            Dim t As String = vbTab
            Return If(c.Col_Number = "", "-", c.Col_Number) & t & "-" & t & c.cDia & t & New descrH(c.TopZem()).FH(True) & t &
                   New descrH(c.cDno).FH(True) & t & If(right, GetProjectDia().ToString, dOther) & t & dConn & t &
                   If(right, dOther, GetProjectDia().ToString) & t & c.GetHFull() & t & CInt(Math.Round((c.TopZem() - c.cDno) * 1000)) & t &
                   c.GetWorkH() & t & c.Hgorlovina & t & TrayHeight(right, c) & t & "-"
        End Function

        ''' <summary>
        ''' Height of the tray in the well at that end, mm, as the profile draws it from the well's
        ''' tray element (form 11); "-" without one.
        ''' </summary>
        Private Function TrayHeight(ByVal right As Boolean, ByVal c As DataColdec) As String
            Dim lot As Colodec_Izdelie = If(c.Materials Is Nothing, Nothing, c.Materials.Find(Function(m) m.Forma = 11))
            If lot Is Nothing OrElse lot.DataLot Is Nothing OrElse lot.DataLot.IndexOf(";") = -1 Then Return "-"
            Dim dh As Double = 0, diaNiz As Integer = 0, otm As Double = 0
            psm_colodec_konstructor.Get_Perepad_Data(Me, right, dh, diaNiz, otm)
            Return lot.Select_LOT_H1_H2(lot.DataLot, dh, diaNiz).Y.ToString
        End Function

        ''' <summary>
        ''' The rest of the well table row: for every group of columns and every grade in it, how
        ''' many elements of that grade the well has ("-" for none), count cells in all; then the
        ''' spare cell and the four material cells of the drawing table (concrete and gravel
        ''' preparation, waterproofing of walls and bottom), "-" as the model holds none of them.
        ''' </summary>
        Public Function Create_Record_Data_Col_dynamic(ByVal right As Boolean, ByVal groups() As DT_GRP_COL_TAB, ByVal count As Integer) As String
            Dim c As DataColdec = If(right, dtColRight, dtColLeft)
            Dim cells As New List(Of String)
            For Each g As DT_GRP_COL_TAB In groups
                For Each marka As String In g.hs
                    cells.Add(If(c Is Nothing, "-", c.GetElementCount(marka)))
                Next
            Next
            Do While cells.Count < count
                cells.Add("-")
            Loop
            cells.AddRange({"-", "-", "-", "-", "-"})
            Return String.Join(vbTab, cells)
        End Function

        ''' <summary>Handle of the well drawn in plan at the segment.</summary>
        <Browsable(False)> Public Property IDObjPlan_elemColodec As String = ""
#End Region

#Region "Hydraulics of rain sewers"
        ''' <summary>Handle of the catchment outline drawn in plan.</summary>
        <Browsable(False)> Public Property Bassein_ID As String = ""
        ''' <summary>Catchment area of the segment with all upstream ones, ha.</summary>
        <Browsable(False)> Public Property Bassein_Area As Double
        ''' <summary>Catchment area of the segment alone, ha.</summary>
        <Browsable(False)> Public Property Bassein_Area_ONE As Double
        ''' <summary>Roughness of the pipe wall.</summary>
        <Browsable(False)> Public Property Sherhov As Double = 0.013
        ''' <summary>Time of surface concentration at the start of the segment, min.</summary>
        <Browsable(False)> Public Property tDibega As Double = 5
        ''' <summary>"Да" when the bedding beam under the pipe is chosen by calculation.</summary>
        <Browsable(False)> Public Property AutoCalcBeam As String = "Нет"
        ''' <summary>Data of the bedding beam under the pipe, as milania.Beam reads it.</summary>
        <Browsable(False)> Public Property psmDataBeam As String = ""

        ''' <summary>
        ''' Sets the slope (rise per metre, negative downhill) keeping the left end. With resetReport
        ''' the route's saved segment data are written again at once.
        ''' </summary>
        Public Sub SET_UKLON(ByVal u As Double, Optional ByVal resetReport As Boolean = True)
            AXE.base.H1.H = AXE.H1.H + u * Dist()
            If resetReport AndAlso MyTrassa IsNot Nothing Then MyTrassa.SaveLocal_Data_Segments(False, False)
        End Sub

        ''' <summary>The diameters of the segment's material catalogue, "diameter:wall" each.</summary>
        Private Function CatalogDias() As List(Of String)
            Dim l As New List(Of String)
            Try
                functions.LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(l, Mater, False)
            Catch ex As Exception
            End Try
            Return l
        End Function

        ''' <summary>
        ''' Moves the segment to the next larger diameter of its catalogue and returns that entry; ""
        ''' when there is no larger one.
        ''' </summary>
        Public Function Select_And_SetNextDia() As String
            Dim best As String = ""
            Dim bestD As Integer = Integer.MaxValue
            For Each s As String In CatalogDias()
                Dim p() As String = s.Split(":")
                If Not IsNumeric(p(0)) Then Continue For
                Dim d As Integer = CInt(p(0))
                If d > Dia_project And d < bestD Then bestD = d : best = s
            Next
            If best = "" Then Return ""
            Dim parts() As String = best.Split(":")
            Dia_project = bestD
            If parts.Length > 1 AndAlso IsNumeric(parts(1)) Then sw = _CDBL(parts(1))
            Return best
        End Function

        ''' <summary>Takes material, diameter, wall and slope from the sample segment ex.</summary>
        Public Sub SetDefaultData_DiaAndUklon(ByVal ex As Communic)
            If ex Is Nothing OrElse ex Is Me Then Return
            Mater = ex.Mater
            Dia_project = ex.Dia_project
            sw = ex.sw
            SET_UKLON(ex.func_Uklon(), False)
        End Sub

        ''' <summary>
        ''' Materials of the tray of a gravity segment: concrete bed and gravel over the trench bottom
        ''' along the plan length, the tarred top of the concrete, m³ and m².
        ''' </summary>
        Public Function LotokMaterial() As DataMareialLotok
            Dim d As New DataMareialLotok
            Dim w As Double = trnW / 1000
            If w = 0 Then w = GetProjectDia() / 1000 + 0.4
            Dim L As Double = PlanLen
            d.v_beton = GetHBeton() / 1000 * w * L
            d.v_sheben = GetHGravel() / 1000 * w * L
            If d.v_beton > 0 Then d.s_bimtum = w * L
            Return d
        End Function
#End Region

#Region "Buffers of the panel"
        ''' <summary>Values kept while the panel copies data from one segment to others, to undo it.</summary>
        <XmlIgnore(), Browsable(False)> Public Property GetBuff As Boolean
        <XmlIgnore(), Browsable(False)> Public Property BuferDia As Integer
        <XmlIgnore(), Browsable(False)> Public Property BuferMater As String
        <XmlIgnore(), Browsable(False)> Public Property BuferSw As Double
        <XmlIgnore(), Browsable(False)> Public Property BuferSec As psm_Universal_Sec
        <XmlIgnore(), Browsable(False)> Public Property Buf_TrbTypeProkl As String
        ''' <summary>The segment is the source of a copy in the panel.</summary>
        <XmlIgnore(), Browsable(False)> Public Property SourceForCopy As Boolean

        ''' <summary>The grid editor of the segment.</summary>
        Public Function EditColtrol() As EditorCommunic
            Return New EditorCommunic(Me)
        End Function

        ''' <summary>The section sec is laid otherwise than the segment's own one.</summary>
        Public Function IsChangetypeSec(ByVal sec As psm_Universal_Sec) As Boolean
            Dim own As psm_Universal_Sec = GetSecObj()
            If sec Is Nothing Or own Is Nothing Then Return sec IsNot own
            Return sec.SecType <> own.SecType
        End Function
#End Region

#Region "Crossings: drawing and checks"
        ''' <summary>Elevation editors of an existing network in the grid: ends of H1 and of H2.</summary>
        <XmlIgnore(), Browsable(False)> Public _EH1 As Otmetka
        <XmlIgnore(), Browsable(False)> Public _EH2 As Otmetka
        <XmlIgnore(), Browsable(False)> Public _EHt1 As Otmetka
        <XmlIgnore(), Browsable(False)> Public _EHt2 As Otmetka
        ''' <summary>Floor and concrete bed of an existing channel, mm.</summary>
        <Browsable(False)> Public Property HPol As Integer
        <Browsable(False)> Public Property HBet As Integer
        ''' <summary>Kind of bed under the segment for the profile table.</summary>
        <Browsable(False)> Public Property Osnovanie As String = ""
        ''' <summary>The crossing breaks the allowed distance and is marked with a cross.</summary>
        <XmlIgnore(), Browsable(False)> Public Property isStatusCorss As Boolean
        <XmlIgnore(), Browsable(False)> Public Property IsGreenOK As Boolean
        ''' <summary>Elevation callout of the crossing (per GOST 21.704-2011).</summary>
        <XmlIgnore(), Browsable(False)> Public Property vti As Info_V
        ''' <summary>Tie points of the segment on the profile (x) and the level of their dimensions.</summary>
        <XmlIgnore(), Browsable(False)> Public Property Privazki As List(Of Double)
        <XmlIgnore(), Browsable(False)> Public Property HPriv As Double

        ''' <summary>
        ''' Places the elevation callout of the crossing one unit left of it at its elevation on the
        ''' active profile, with the elevations of H1 (and H2 when there is one).
        ''' </summary>
        Public Sub Calc_vynoska_Peres()
            vti = Nothing
            If ProfPos Is Nothing OrElse ProfPos.H1 Is Nothing Then Return
            Dim ky As Double = 1
            If psm_Global.psm_Vars.ActiveTrassa IsNot Nothing Then ky = psm_Global.psm_Vars.ActiveTrassa.ms.y
            Dim t2 As String = ""
            If ProfPos.H2 IsNot Nothing Then t2 = ProfPos.H2.FH(True)
            vti = New Info_V(New piket(ProfPos.x - 1, ProfPos.H1.H * ky), True, True, ProfPos.H1.FH(True), t2, True)
        End Sub

        ''' <summary>Numbers in s separated by commas, semicolons or spaces.</summary>
        Private Shared Function Numbers(ByVal s As String) As List(Of Integer)
            Dim l As New List(Of Integer)
            If s Is Nothing Then Return l
            For Each p As String In s.Split({","c, ";"c, " "c, "+"c}, StringSplitOptions.RemoveEmptyEntries)
                If IsNumeric(p) Then l.Add(CInt(_CDBL(p)))
            Next
            Return l
        End Function

        ''' <summary>lst gets the numbers of s; False when s holds none.</summary>
        Public Function IsListDia(ByVal s As String, ByRef lst As List(Of Integer)) As Boolean
            lst = Numbers(s)
            Return lst.Count > 0
        End Function

        ''' <summary>The segment or crossing is in a casing.</summary>
        Public Function IsFDia() As Boolean
            If GetFUTLARDia() > 0 Then Return True
            Return Numbers(FDia).Exists(Function(d) d > 0)
        End Function

        ''' <summary>The segment is in a clamp.</summary>
        Public Function IsHOboyma() As Boolean
            Return prOboyma IsNot Nothing AndAlso prOboyma.GetDF > 0
        End Function

        ''' <summary>An existing crossing that lies in its own casing.</summary>
        Public Function isParentExistFutlar() As Boolean
            Return Not IsProject AndAlso IsFDia()
        End Function

        Public Function IsSteelByNameMater() As Boolean
            If Mater Is Nothing Then Return False
            Dim m As String = Mater.ToUpper
            Return m.Contains("СТАЛ") Or m.StartsWith("СТ.")
        End Function

        ''' <summary>The diameter as written in tables: the presentation text, else Ø diameter (x wall).</summary>
        Public Function ShowDiam(ByVal withSw As Boolean) As String
            If Presentation_Dia IsNot Nothing AndAlso Presentation_Dia <> "" Then Return Presentation_Dia
            If withSw AndAlso sw > 0 Then Return "Ø" & GetProjectDia() & "x" & sw
            Return "Ø" & GetProjectDia()
        End Function

        ''' <summary>Name of an existing network: its own name, else its kind.</summary>
        Public Function GetNameByType() As String
            If _FullName IsNot Nothing AndAlso _FullName <> "" Then Return _FullName
            If isKabel Then Return "Кабель"
            If isTelph Then Return "Телефонная канализация"
            If isKanal Then Return "Канал"
            If isRect Then Return "Короб"
            Return "Трубопровод"
        End Function

        ''' <summary>Rows of pipes of an existing network read from its diameters and distances.</summary>
        <XmlIgnore(), Browsable(False)> Public ReadOnly Property SecExist As milania.NetWork_Sec
            Get
                If DiaS_peres Is Nothing OrElse DiaS_peres.Trim = "" Then Return Nothing
                Try
                    Return milania.Sec_functions.CreateSec(DiaS_peres, If(sDists, ""))
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Width of the pipes of the crossing side by side, mm: diameters and the gaps between them,
        ''' or with byAxes between the outer axes. offset gets half the first diameter.
        ''' </summary>
        Public Function GetWidthTrubsAxes(ByRef offset As Double, Optional ByVal byAxes As Boolean = True) As Double
            Dim dias As List(Of Integer), gaps As New List(Of Integer)
            Dim sec As psm_Universal_Sec = If(IsProject, GetSecObj(), Nothing)
            If sec IsNot Nothing Then
                dias = New List(Of Integer)
                Dim tr() As psm_uni_Sec.SecTruba = sec.GetArrayTrub
                For i As Integer = 0 To tr.Length - 1
                    dias.Add(tr(i).trbD(1))
                    If i < tr.Length - 1 Then gaps.Add(tr(i).DIST.Right)
                Next
            Else
                dias = Numbers(DiaS_peres)
                If dias.Count = 0 Then dias.Add(If(IsProject, GetProjectDia(), Dia_peres))
                gaps = Numbers(sDists)
            End If
            Dim w As Double = 0
            For i As Integer = 0 To dias.Count - 1
                w += dias(i)
                If i < dias.Count - 1 AndAlso i < gaps.Count Then w += gaps(i)
            Next
            offset = dias(0) / 2
            If byAxes Then w -= (dias(0) + dias(dias.Count - 1)) / 2
            Return w
        End Function

        ''' <summary>
        ''' Least allowed clear distance between this segment and the crossing ps, m: 0.5 where a
        ''' cable is involved, 0.2 between pipelines and ducts.
        ''' </summary>
        Public Function GetDostupMinH(ByVal ps As Communic) As Double
            If isKabel Or (ps IsNot Nothing AndAlso ps.isKabel) Then Return 0.5
            If MyTrassa IsNot Nothing AndAlso MyTrassa.IsKabel Then Return 0.5
            Return 0.2
        End Function

        ''' <summary>Shifts of the lower and upper sand band in the profile (H1, H2), mm: the casings of the section.</summary>
        Public Function offsetUPDW() As piket
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec Is Nothing Then Return New piket(0, 0, New descrH(0), New descrH(0))
            Return sec.GetMinMaxOffsetFut
        End Function

        ''' <summary>
        ''' Outline of the construction across the trench. A channel gives its outer contour (mm); pipes
        ''' give a point with the outer radius (m) in H1 and their number in H2. The areas (m²) of the
        ''' concrete and sand bed, of the sand round the pipes and of the pipes themselves are returned
        ''' through the arguments.
        ''' </summary>
        Public Function psm_konstruction_getContur(ByRef area_osn_bet As Double, ByRef area_osn_pes As Double,
                                                   ByRef apes_bk As Double, ByRef atrb_bk As Double) As piket
            Dim w As Double = trnW / 1000
            If w = 0 Then w = GetProjectDia() / 1000 + 0.4
            area_osn_bet = w * GetHBeton() / 1000
            area_osn_pes = w * Podsypka / 1000
            Dim r As Double = GetProjectRadius()
            Dim n As Integer = GetTrbCount()
            atrb_bk = n * Math.PI * r * r
            apes_bk = Math.Max(0, w * 2 * r - atrb_bk)
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec IsNot Nothing AndAlso sec.Log_AnyKanal Then
                Dim kw As Double = CDbl(sec.GKanal.Kw)
                Dim outW As Double = sec.GetKanW(2 * kw)
                Dim outH As Double = sec.Fniz + CDbl(sec.GKanal.KHpol) + sec.GetMaxDia + sec.Fverh(False) + sec.GKanal.kHPER.h1
                Dim c As New piket(0, 0)
                c.Add(New piket(outW, 0))
                c.Add(New piket(outW, outH))
                c.Add(New piket(0, outH))
                Return c
            End If
            Return New piket(0, 0, New descrH(r), New descrH(n))
        End Function
#End Region

        ''' <summary>
        ''' Earthwork volumes of the segment: the sums over the POS sections of its route that belong
        ''' to it (excavation, replacement by the network, sand, backfill), empty before POS is
        ''' calculated.
        ''' </summary>
        <XmlIgnore(), Browsable(False)> Public ReadOnly Property POS_V As pos_VData
            Get
                Dim vg, zp, ze, ps, ob, h As Double
                Dim n As Integer = 0
                If MyTrassa IsNot Nothing AndAlso MyTrassa.pos_uch IsNot Nothing Then
                    For Each u As psm_pos_classes.POS_UCHASTOK In MyTrassa.pos_uch
                        If u Is Nothing OrElse u.KREPL Is Nothing OrElse u.KREPL.MyTechTrb IsNot Me OrElse u._pos_v Is Nothing Then Continue For
                        With u._pos_v
                            vg += ._V_VG : zp += ._V_ZP : ze += ._V_ZE : ps += ._V_PS : ob += ._V_OB : h += ._H_SR
                        End With
                        n += 1
                    Next
                End If
                Return New pos_VData(vg, zp, ze, ps, ob, If(n = 0, 0, h / n))
            End Get
        End Property

        ''' <summary>The diameter for specifications after the sign given, e.g. "%%C219x6".</summary>
        Public Function ProjectSpecif_1(ByVal diaSign As String) As String
            If sw > 0 Then Return diaSign & GetProjectDia() & "x" & sw
            Return diaSign & GetProjectDia()
        End Function

#Region "Pipes of the section"
        ''' <summary>Number of pipes laid along the segment: of its section, of a duct block, else 1.</summary>
        Public Function GetTrbCount() As Integer
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec IsNot Nothing AndAlso IsNumeric(sec.uTCount) Then Return CInt(sec.uTCount)
            If isTelph Or (MyTrassa IsNot Nothing AndAlso MyTrassa.isBlockKabKanaliz) Then Return Math.Max(1, tel_Count_trub_ALL)
            Return 1
        End Function
        <Browsable(False)> Public ReadOnly Property CountTrb As Integer
            Get
                Return GetTrbCount()
            End Get
        End Property

        ''' <summary>The pipes of the segment's section from left to right, Nothing without a section.</summary>
        Public Function Get_project_Trubs() As psm_uni_Sec.SecTruba()
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec Is Nothing Then Return Nothing
            Return sec.GetArrayTrub
        End Function

        ''' <summary>Distances between the axes of neighbouring pipes of the section, mm.</summary>
        Public Function GetTrbDistans() As List(Of Integer)
            Dim l As New List(Of Integer)
            Dim tr() As psm_uni_Sec.SecTruba = Get_project_Trubs()
            If tr Is Nothing Then
                If trbDist > 0 Then l.Add(trbDist)
                Return l
            End If
            For i As Integer = 0 To tr.Length - 2
                l.Add(tr(i).DIST_AXE.Right)
            Next
            Return l
        End Function

        ''' <summary>Outer diameters of the section's pipes, mm; withFutlar takes a pipe's casing where it has one.</summary>
        Public Function Get_project_Diams_Int(ByVal withFutlar As Boolean) As List(Of Integer)
            Dim l As New List(Of Integer)
            Dim tr() As psm_uni_Sec.SecTruba = Get_project_Trubs()
            If tr Is Nothing Then
                l.Add(GetProjectDia(withFutlar))
                Return l
            End If
            For Each t As psm_uni_Sec.SecTruba In tr
                l.Add(If(withFutlar AndAlso t.FUT_DIAMETR > 0, t.FUT_DIAMETR, t.trbD(1, True)))
            Next
            Return l
        End Function
        Public Function Get_project_Diams(ByVal withFutlar As Boolean) As String()
            Return Get_project_Diams_Int(withFutlar).ConvertAll(Function(d) d.ToString).ToArray
        End Function

        ''' <summary>Heights of the pipe axes of the section over the main pipe's axis, mm.</summary>
        Public Function Get_project_OffsetY_Int() As List(Of Integer)
            Dim l As New List(Of Integer)
            Dim sec As psm_Universal_Sec = GetSecObj()
            If sec Is Nothing Then
                l.Add(0)
                Return l
            End If
            Dim y0 As Double = sec.AxeY(sec.MainTruba())
            For Each t As psm_uni_Sec.SecTruba In sec.GetArrayTrub
                l.Add(CInt(sec.AxeY(t) - y0))
            Next
            Return l
        End Function

        ''' <summary>Diameter of the steel pipe by which the pre-insulated (PPU) catalogue is read.</summary>
        Public Function Get_project_Ppu_Dia() As Integer
            Return Dia_project
        End Function

        ''' <summary>Spacers of a pipe in a casing: one per spacing prFut.LenSpace along the casing.</summary>
        Public Function Get_Spacer_Count() As Integer
            If GetFUTLARDia() <= 0 OrElse prFut.LenSpace <= 0 Then Return 0
            Dim L As Double = Dist() - (prFut.LX + prFut.RX) / 1000
            If L <= 0 Then Return 0
            Return CInt(Math.Floor(L / (prFut.LenSpace / 1000)))
        End Function
#End Region

#Region "Copy and XML"
        ''' <summary>A separate segment with copies of its lines; attached objects stay shared.</summary>
        Public Function Copy() As Communic
            Dim c As Communic = CType(MemberwiseClone(), Communic)
            If AXE IsNot Nothing Then c.AXE = AXE.Copy(False)
            If kanalAXE IsNot Nothing Then c.kanalAXE = kanalAXE.Copy(False)
            If ProfPos IsNot Nothing Then c.ProfPos = ProfPos.Copy(False)
            If CrossPik IsNot Nothing Then c.CrossPik = CrossPik.Copy(False)
            If BLK_RED_ZEM IsNot Nothing Then c.BLK_RED_ZEM = BLK_RED_ZEM.Copy(False)
            c.dists = New List(Of Integer)(dists)
            c._qDef = Nothing
            Return c
        End Function

        Public Function XmlToString() As String
            Dim ser As New XmlSerializer(GetType(Communic))
            Dim sw_ As New IO.StringWriter(New Text.StringBuilder, Globalization.CultureInfo.InvariantCulture)
            ser.Serialize(sw_, Me)
            Return sw_.ToString
        End Function
#End Region

    End Class
End Namespace
