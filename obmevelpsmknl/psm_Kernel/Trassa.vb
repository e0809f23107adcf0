' Holds a pipeline route's segments (Trubs) and profile data, and derives profile geometry from
' them. PipeInvert reverses segment order and direction. Calc_Zalojenie compares pipe heights with
' the first relief line and fills pz with coloured bands, which draw_Zalojenie then paints, so it
' must run first. fp3d, fp3d_reset and load_from_p3d share the global psm_Vars.TRS_INFO list,
' matching entries by AXE.ID. The remaining methods build offset ground lines and a trench-bottom
' polyline, average cover depth over an x interval, and map that depth to a band index with
' SelectTypePOS.
Imports System.Xml.Serialization
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User

Namespace psm_Kernel

<Serializable>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Partial Public Class Trassa
    Inherits sys_filter_propertyBase
#Region "Properties"

    ''' <summary>
    ''' Excluded from XML serialization and hidden from property grids, like the other members
    ''' carrying these attributes.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    <System.ComponentModel.Browsable(False)>
    Public GreenLines As List(Of piket)

    <System.ComponentModel.Browsable(False)>
    <Xml.Serialization.XmlIgnore>
    Public Property SvjazkaPeres As List(Of Svazka)

    ''' <summary>
    ''' One coloured region per relief segment, rebuilt by Calc_Zalojenie and read by
    ''' draw_Zalojenie; it is never created here, so it must be assigned before Calc_Zalojenie calls
    ''' Clear on it.
    ''' </summary>
    <XmlIgnore>
    Public pz As List(Of obmevel.psm_knl.psm_Global.RegionColor)

    Private _pos_uch As List(Of obmevel.psm_knl.psm_pos_classes.POS_UCHASTOK)
    <XmlIgnore>
    <System.ComponentModel.Browsable(False)>
    Public Property pos_uch() As List(Of obmevel.psm_knl.psm_pos_classes.POS_UCHASTOK)
        Get
            Return _pos_uch
        End Get
        Set(ByVal value As List(Of obmevel.psm_knl.psm_pos_classes.POS_UCHASTOK))
            _pos_uch = value
        End Set
    End Property

    Private _pos_zems As List(Of List(Of piket))
    <XmlIgnore>
    <System.ComponentModel.Browsable(False)>
    Public Property pos_zems() As List(Of List(Of piket))
        Get
            Return _pos_zems
        End Get
        Set(ByVal value As List(Of List(Of piket)))
            _pos_zems = value
        End Set
    End Property

    Private _pos_pnts As arrPikets
    <System.ComponentModel.Browsable(False)>
    <XmlIgnore>
    Public Property pos_pnts() As arrPikets
        Get
            Return _pos_pnts
        End Get
        Set(ByVal value As arrPikets)
            _pos_pnts = value
        End Set
    End Property

    <XmlIgnore>
    Public PosContolrH() As Double



    Private Cnt_Trb As Integer
    Private dst_Trb As String


    <System.ComponentModel.Browsable(False)>
    Public MyDWGPlanFileName As String


    Private _Tsel As String
    Private GGCC As Integer
    Private _pikmode As String
    Private SelectZAL As Integer

    Private _HZalojenieControl As Integer
    Private _perLock As String
    Private _Zaglushka As String
    Private _typeConnect As String
    Public isNotFirstCalc As Boolean
    Public allredLines As List(Of piket)
    Public allgeoLines As List(Of piket)
    Public allingLines As List(Of piket)
    Public redforPLN As List(Of piket)
    Public geoforPLN As List(Of piket)
    Public ingforPLN As List(Of piket)
    Public virtualZemHandleObj As String

#End Region

    Public RangeBlackGround As piket
    Public OldTypeComm As String
    Public SetEdit As Short
    Public AXE As piket
    Public _UGor As Double
    Public TrassaPiket As piket
    Public _Uklon As Double
    Public ms As piket
    Public RelefLines As arrPikets
    Public Ords As piket
    Public HarPnts As arrPikets
    <Xml.Serialization.XmlIgnore>
    Public HarPntsZem As arrPikets
    Public _globalDia As Integer
    Public MakeInvertMode As Integer

    ''' <summary>
    ''' Marked both NonSerialized and XmlIgnore, so both binary and XML serialization skip it.
    ''' </summary>
    <NonSerialized>
    <Xml.Serialization.XmlIgnore>
    Public _StatImg As StatusImageProfil
    Public SelectIndexPrTruba As Integer
    Public CanSelectPeres As Communic
    Public CanSelectPeresID As String

    Public GetEditPeres As Communic
    Public GetEditPeresID As String
    Public GetEditPlanPos As Point3d
    Public GetEditComm As Communic
    <Xml.Serialization.XmlIgnore>
    Public GetEditPOV As ObjPoverh
    Public posTrs As obmevel.psm_knl.psm_pos.posTrassa
    Public posID As String

    <Xml.Serialization.XmlIgnore>
    Public Arch_Settings As String


    ''' <summary>
    ''' Declared WithEvents, so assigning a new object moves any Handles-bound event subscriptions
    ''' to it; kept out of XML and property grids.
    ''' </summary>
    <XmlIgnore>
    <System.ComponentModel.Browsable(False)>
    Friend WithEvents _AxeObj As Object

    Private _lastPubTime As Date
    Private _AuName As String

    Private _AutoUpdate As String


    Private _cols As Communics

    Private _flLastEdit As String
    Private _HStartEx As String
    Private _HEndEx As String
    Private _invertMake As String


    Private _Shapka As Shap
    Private _OFS As CLSOFFSETS
    Private _OutShap As String

    Private _pereses As Communics
    Private _povs As ObjPoverhs


    Private _defprSec As obmevel.psm_knl.psm_uni_Sec.psm_Universal_Sec
    Private _pubFile As String
    Private _Pname As String
    Private _ShapName As String
    Private _trbs As Communics
    Private _TypeComm As String


    Private _xmlRL As Pikets
    Private _ZakName As String
    Private _dobavkaLEN As Double
    Private _startID As String
    Private _Edit_dobavkaLEN As String
    Private _StartNuUgol As Short
    Private _NameGrp As String
    Private _Server_Lock As String
    Private _remSol As Boolean
    Private SolName As String
    Private _GRName As String
    Private _Type_Otm As String
    Private gnbPik As piket

    Public VirtualAXE As Integer



    Private _gnbGlobalDia As Integer
    Private _GNBStartUklon As Double
    Public _GNBHag As Double
    Private _gnbUkl As Double
    Public _GNB_USTAVKA As Double
    Private _gnbSecData As gnbSecdata
    Private _WorkR As Double

    Private _gnbtCount As Integer
    Public _GNB_DFut As Double
    Public _INDEX_PIK As String
    Public gnbSelectIndex As Integer
    ''' <summary>
    ''' Created with New at construction, so it starts as an empty collection rather than Nothing.
    ''' </summary>
    Public ControlSPnt As New arrPikets


    Private _Suff As String
    Private _LstInd As Integer
    Private _POS_DATA As obmevel.psm_knl.psm_pos_classes.POS_UCHASTOK
    <Xml.Serialization.XmlIgnore>
    Public Para_TrnOtvs As Object
    ''' <summary>
    ''' Меняет местами начало и конец
    ''' </summary>
    Public Sub PipeInvert()
        ' Any exception is swallowed, so callers get no signal if the inversion stops part way.
        Try
            Dim cc As Integer = 0
            ' A snapshot is taken first because Trubs is overwritten in place; reading from the
            ' live list would pick up slots this loop has already replaced.
            Dim oldTrass As Trassa = trsCopy()
            ' i walks down from the last segment while cc walks up from 0. With 3 segments, slot 0
            ' gets old 2, slot 1 gets old 1 and slot 2 gets old 0. Each copy then swaps its start
            ' and end heights and x values, and its left and right well visibility, so it points
            ' the other way.
            For i As Integer = Trubs.Count - 1 To 0 Step -1
                Trubs(cc) = oldTrass.Trubs(i).Copy
                Trubs(cc).AXE.H1 = oldTrass.Trubs(i).AXE.base.H1
                Trubs(cc).AXE.base.H1 = oldTrass.Trubs(i).AXE.H1
                Trubs(cc).AXE.x = oldTrass.Trubs(i).AXE.base.x
                Trubs(cc).AXE.base.x = oldTrass.Trubs(i).AXE.x

                Trubs(cc).LColVis = oldTrass.Trubs(i).RColVis
                Trubs(cc).RColVis = oldTrass.Trubs(i).LColVis
                ' For the "Теплосеть" network type, the section settings are carried over
                ' explicitly from the source segment.
                If TypeComm = "Теплосеть" Then
                    Trubs(cc).prSecSt = oldTrass.Trubs(i).prSecSt
                End If
                cc = cc + 1
            Next

            ' Route heights are taken from the snapshot: H1 is the old first segment's start
            ' height and H2 is the old last segment's start height.
            TrassaPiket.H1 = oldTrass.Trubs(0).AXE.H1
            TrassaPiket.H2 = oldTrass.Trubs(Trubs.Count - 1).AXE.H1

            ' Main data is saved first, then the stored project record is cleared through
            ' Pipe_Clear, and then the segments are saved again in their new order.
            SaveLocal_MainData()
            Pipe_Clear()
            SaveLocal_Data_Segments(False, False)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Pipe_Clear()

        psm_acad_Global.ObjAcfNet.acadnet_Project_XRec_Crear(Me)

    End Sub
#Region "PARTS"
    Public Function isCanColodec() As Boolean
        ' The match is an exact string comparison of TypeComm against each network type name the
        ' list returns.
        Dim types As String() = psm_Vars.GetListTypeNetWork_used_colodec()
        For Each st As String In types
            If TypeComm = st Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Among the Poverhes entries flagged IsCotlovan, min receives the one with the smallest
    ''' ProfPos.x and max the one with the largest. For pits at x 10, 40 and 25, min is the one at
    ''' 10 and max the one at 40. The ByRef arguments are not reset first, so callers should pass
    ''' Nothing. With no pit, the function falls through and returns False. With a single pit, min
    ''' and max hold the same object and Equals decides the result.
    ''' </summary>
    Public Function GetMaxAndMinKotlovan(ByRef max As ObjPoverh, ByRef min As ObjPoverh) As Boolean
        Dim max_X = System.Double.MinValue
        Dim min_X = System.Double.MaxValue
        For Each pv As ObjPoverh In Poverhes
            If pv.IsCotlovan Then
                If pv.ProfPos.x < min_X Then
                    min_X = pv.ProfPos.x
                    min = pv
                End If

                If pv.ProfPos.x > max_X Then
                    max_X = pv.ProfPos.x
                    max = pv
                End If
            End If
        Next

        If (min IsNot Nothing) And (max IsNot Nothing) Then
            Return Not max.Equals(min)
        End If
    End Function


    Public Function CanAdd(ByRef tNames As HashSet(Of String)) As Integer
        ' Returns the position of TypeComm in the set's enumeration order, or -1 when the set does
        ' not contain it.
        For i As Integer = 0 To tNames.Count - 1
            If tNames(i) = TypeComm Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Sub Find_Svazka(ByVal ProjPlanLine As piket, ByVal AddPer As Communic)

        Dim c As Communic
        ' Scans the pereses of psm_Vars.ActiveTrassa, not of this instance. A crossing qualifies
        ' when it is on the same axis ID and its CrossPlan differs from AddPer's in both x and y,
        ' so a crossing sharing either coordinate is skipped.
        For Each c In psm_Vars.ActiveTrassa.Pereses

            If c.AXE.ID = AddPer.AXE.ID AndAlso (c.CrossPlan.x <> AddPer.CrossPlan.x And c.CrossPlan.y <> AddPer.CrossPlan.y) Then

                ' Both crossing points must lie on ProjPlanLine with zero tolerance. Only the
                ' first qualifying pair is added to SvjazkaPeres.
                If ProjPlanLine.InLine(New piket(AddPer.CrossPlan.x, AddPer.CrossPlan.y, Nothing, Nothing, Nothing, Nothing, ""), Nothing, 0) And
                    ProjPlanLine.InLine(New piket(c.CrossPlan.x, c.CrossPlan.y, Nothing, Nothing, Nothing, Nothing, ""), Nothing, 0) Then
                    SvjazkaPeres.Add(New Svazka(c, AddPer))
                    Exit Sub
                End If

            End If


        Next
    End Sub


    Public Sub ResetDrawDia()
        For Each cunic As Communic In Trubs
            cunic.DrawDia = -1
        Next
    End Sub

    Public Sub Calc_Zalojenie()
        ' HZalojenieControl is treated as millimetres: zero or negative disables the check, and
        ' dividing by 1000 gives metres.
        If HZalojenieControl <= 0 Then Return
        Dim HControl As Double = HZalojenieControl / 1000
        Dim RedCoveredPoints As Single()
        Dim IngCoveredPoints As Single()
        Dim CanDrawZal As Boolean = False

        Dim pd As piket
        Dim coline As piket

        Dim HControl_Rel1 As Double
        Dim HControl_IngRel1 As Double
        Dim xRel As Double

        If RelefLines Is Nothing Then Return
        Dim ln As piket = Nothing

        Try
            ' Only the first relief line is used; an empty collection throws here and the method
            ' simply returns.
            ln = RelefLines(0)
        Catch ex As Exception
            Return
        End Try


        If ln Is Nothing Then Return

        ln.Reset()
        pz.Clear()

        ' Each relief segment, from Current.x to Current.base.x, becomes one region with the
        ' ground height at both ends. Regions are flagged when any pipe zone rises above ground
        ' minus the control depth. Example: ground 150.0 and control 1500 mm give a threshold of
        ' 148.5, so a zone top H2 of 148.8 flags the region.
        Do While ln.MoveNext
            CanDrawZal = False
            RedCoveredPoints = {CSng(ln.Current.x), CSng(ln.Current.base.x)}
            IngCoveredPoints = {CSng(ln.Current.H1.H), CSng(ln.Current.base.H1.H)}
            Try
                For Each p_Trb As Communic In Trubs

                    xRel = ln.Current.x
                    coline = p_Trb.prHZone(xRel, True)

                    If coline IsNot Nothing Then
                        HControl_Rel1 = ln.Current.H1.H - HControl

                        If coline.H2.H > HControl_Rel1 Then

                            ' Once one pipe triggers the flag, GoTo 1 skips the remaining pipes
                            ' and adds the region straight away.
                            CanDrawZal = True : GoTo 1
                        Else


                            ' The segment's end point is checked only when the start point did not
                            ' trigger. The end point exists only when the segment has a base.
                            Dim last As Boolean = ln.Current.base IsNot Nothing
                            If last Then
                                HControl_IngRel1 = psm_function_system.HErrVAl()
                                If last Then
                                    HControl_IngRel1 = ln.Current.base.H1.H - HControl
                                End If
                                xRel = ln.Current.base.x
                                pd = p_Trb.prHZone(xRel, True)
                                If pd IsNot Nothing Then
                                    If pd.H2.H > HControl_IngRel1 Then
                                        CanDrawZal = True : GoTo 1
                                    End If
                                End If


                            End If
                        End If
                    End If

                Next
1:
                ' Flagged segments get the BrhSignal brush and the others BrhZal. An exception
                ' inside a segment drops that segment's region, and the loop continues with the
                ' next.
                pz.Add(New obmevel.psm_knl.psm_Global.RegionColor({New PointF(RedCoveredPoints(0), IngCoveredPoints(0)), New PointF(RedCoveredPoints(1), IngCoveredPoints(1))},
                                                      IIf(CanDrawZal, psm_Vars.BrhSignal, psm_Vars.BrhZal)))
            Catch ex As Exception

            End Try

        Loop
    End Sub

    Public Sub draw_Zalojenie(ByRef gr As Graphics, ByVal ky As Double, mas_Global As Double, ByVal PntCentr As System.Drawing.Point)
        If pz Is Nothing Then Return
        Dim HControl As Double = HZalojenieControl / 1000
        For Each rgn As obmevel.psm_knl.psm_Global.RegionColor In pz
            ' Profile x is scaled by mas_Global from the centre point. Height is scaled by ky and
            ' mas_Global and subtracted because screen y grows downward. Example: H 150, ky 10,
            ' mas_Global 0.1 and centre Y 1000 give y 850.
            Dim xx As Integer() = {PntCentr.X + (rgn.pz(0).X * mas_Global), PntCentr.X + (rgn.pz(1).X * mas_Global)}
            Dim yy As Integer() = {PntCentr.Y - (rgn.pz(0).Y * ky * mas_Global), PntCentr.Y - (rgn.pz(1).Y * ky * mas_Global)}
            ' The lower edge sits HControl below ground at the same vertical scale. With a 2000 mm
            ' control depth and the numbers above, it is at y 852, giving a band as thick as the
            ' control depth.
            Dim yy1 As Integer() = {yy(0) + (HControl * ky * mas_Global), yy(1) + (HControl * ky * mas_Global)}
            Dim pntss As Point() = {New Point(xx(0), yy(0)), New Point(xx(1), yy(1)), New Point(xx(1), yy1(1)), New Point(xx(0), yy1(0))}
            gr.FillPolygon(rgn.aBrush, pntss)

        Next
    End Sub


    Public Function fp3d() As Trsinfo
        If psm_Vars.TRS_INFO Is Nothing Then Return Nothing
        ' Linear search of the shared list for the record whose trsHandle equals this route's
        ' AXE.ID. Nothing slots are skipped.
        For Each tr As Trsinfo In psm_Vars.TRS_INFO
            If tr IsNot Nothing Then
                If tr.trsHandle = AXE.ID Then Return tr
            End If
        Next
        Return Nothing
    End Function

    Public Sub fp3d_reset()
        If psm_Vars.TRS_INFO Is Nothing Then Return
        For i As Integer = 0 To psm_Vars.TRS_INFO.Count - 1


            If psm_Vars.TRS_INFO(i) IsNot Nothing Then
                If psm_Vars.TRS_INFO(i).trsHandle = AXE.ID Then
                    ' The slot is set to Nothing instead of being removed, so other records keep
                    ' their indexes; fp3d already skips such slots.
                    psm_Vars.TRS_INFO(i) = Nothing
                    Exit Sub
                End If
            End If
        Next
    End Sub
    Public Sub load_from_p3d()
        If Trubs Is Nothing Then Return
        Dim pt As Trsinfo = fp3d()
        If pt Is Nothing Then Return

        ' The enumerator is placed on the first 3D point before the segments are walked.
        pt.p3d.Reset()
        pt.p3d.MoveNext()

        For Each trb As Communic In Trubs
            Dim pntComparer As piket
            pntComparer = trb.AXE.PlanSegment
            Try
                ' Matching is sequential. A segment whose plan start and end equal the current 3D
                ' point and its base in 2D takes both heights, and only then does the enumerator
                ' advance. The 3D points must therefore follow segment order, and a non-matching
                ' segment keeps its heights.
                If (pntComparer.PntEqual2D(pt.p3d.Current, 0, 0)) And
                    (pntComparer.base.PntEqual2D(pt.p3d.Current.base, 0, 0)) Then

                    trb.AXE.H1 = New descrH(pt.p3d.Current.H1.H, "не определен")
                    trb.AXE.base.H1 = New descrH(pt.p3d.Current.base.H1.H, "не определен")
                    pt.p3d.MoveNext()
                End If
            Catch ex As Exception
                ' Any exception ends the matching, but the segments are still saved below whenever
                ' a record was found.
                Exit For
            End Try
        Next
        SaveLocal_Data_Segments(True, False)
    End Sub


#End Region

    Public Function MakeLine_Zem_ING(dH As Double) As List(Of piket)
        Dim outLn As List(Of piket) = New List(Of piket)
        ' When allingLines is Nothing, an empty list is returned. Otherwise one point per index is
        ' built by add_Next_Pnt with offset dH, and Nothing results are dropped.
        If allingLines Is Nothing Then Return outLn
        For i As Integer = 0 To allingLines.Count - 1
            Dim pnt As piket = functions.add_Next_Pnt(i, allingLines, dH)
            If pnt IsNot Nothing Then
                outLn.Add(pnt)
            End If
        Next
        Return outLn
    End Function
    Public Sub MakeLine_Zem_BLK(ByVal dH As Double(), ByRef Levels As List(Of List(Of piket)))

        If Not RelefLines Is Nothing Then
            Dim rl As piket = RelefLines(0)
            Dim outLn As List(Of piket)
            outLn = New List(Of piket)

            ' Each level produces a copy of the first relief line lowered by that level, closed
            ' with its Lastbase point.
            For Each level As Double In dH
                Dim npnt As piket = Nothing
                rl.Reset()
                Do While rl.MoveNext
                    If npnt Is Nothing Then npnt = New piket(rl.Current.x, rl.Current.H1.H - level, Nothing, Nothing, Nothing, Nothing, "") Else npnt.Add(New piket(rl.Current.x, rl.Current.H1.H - level, Nothing, Nothing, Nothing, Nothing, ""))
                Loop
                npnt.Add(New piket(rl.Lastbase.x, rl.Lastbase.H1.H - level, Nothing, Nothing, Nothing, Nothing, ""))
                outLn.Add(npnt)
            Next
            ' The same outLn list object is added once per segment. With levels {0.5, 1.0} and 3
            ' segments, Levels gets 3 references to one list of 2 lines.
            For Each trb As Communic In Trubs
                Levels.Add(outLn)
            Next
        End If
    End Sub
    Public Function MakeLine_Transhea() As piket
        ' ms.x is the horizontal scale applied to every x of the trench polyline.
        Dim factor As Double = ms.x
        Dim outLn As piket = Nothing
        For Each t As Communic In Trubs
            ' The False and True first arguments give the trench bottom at a segment's start and
            ' end, as the closing point at base.x below shows.
            Dim s2 As Double = functions.psm_GetNizTranshei(t, False, False, False)
            Dim s1 As Double = t.AXE.x * factor

            Dim prevtrb As Communic = t.GetPrevTrb(1)
            If prevtrb IsNot Nothing Then
                Dim preCountedDepth As Double = functions.psm_GetNizTranshei(prevtrb, True, False, False)
                If preCountedDepth = s2 Then
                    outLn.Add(New piket(s1, s2, Nothing, Nothing, Nothing, Nothing, ""))
                Else

                    ' Where the bottom depth changes between segments, a step is drawn centred on
                    ' the joint. Its half-width is 0.5 plus the left well's radius (cDia in
                    ' millimetres divided by 2000) when that well is visible. Example: factor 1,
                    ' cDia 1000, previous 148.0 and current 147.5 give points (s1-1, 148), (s1-1,
                    ' 147.5), (s1+1, 147.5).
                    Dim dLeftColev As Double = 0.5 * factor
                    If t.IsColVis(False) Then
                        dLeftColev = dLeftColev + ((t.dtColLeft.cDia / 2000) * factor)
                    End If
                    If preCountedDepth > s2 Then
                        outLn.Add(New piket(s1 - dLeftColev, preCountedDepth, Nothing, Nothing, Nothing, Nothing, ""))
                        outLn.Add(New piket(s1 - dLeftColev, s2, Nothing, Nothing, Nothing, Nothing, ""))
                        outLn.Add(New piket(s1 + dLeftColev, s2, Nothing, Nothing, Nothing, Nothing, ""))
                    Else
                        outLn.Add(New piket(s1 - dLeftColev, preCountedDepth, Nothing, Nothing, Nothing, Nothing, ""))
                        outLn.Add(New piket(s1 + dLeftColev, preCountedDepth, Nothing, Nothing, Nothing, Nothing, ""))
                        outLn.Add(New piket(s1 + dLeftColev, s2, Nothing, Nothing, Nothing, Nothing, ""))
                    End If
                End If
                ' Only the segment with no next segment adds the closing point at its base x and
                ' end depth.
                If t.GetNextTrb(1) Is Nothing Then
                    Dim se As Double = functions.psm_GetNizTranshei(t, True, False, False)
                    Dim sxbase As Double = t.AXE.base.x * factor
                    outLn.Add(New piket(sxbase, se, Nothing, Nothing, Nothing, Nothing, ""))

                End If
            Else
                ' The polyline is started by the segment with no previous one, so that segment
                ' must come first in Trubs.
                outLn = New piket(s1, s2, Nothing, Nothing, Nothing, Nothing, "")
            End If
        Next
        Return outLn
    End Function


    Public Function MidHFromInterval(ByVal x1 As Double, x2 As Double, ByVal ScanH As Double,
                                     codeZem As Integer, _
                                     ByRef OtmSr As Double, ByRef HZem As Double, forLast As Boolean) As Double

        ' -999.0 marks HZem as unset, so HZem takes the ground height at the first valid sample.
        HZem = -999.0
        Dim intercont As Integer = 0
        Dim SStr As String = 0
        Dim SStr1 As String = 0
        For Each trb As Communic In Trubs
            Dim xScan As Double = x1
            ' Only segments whose x range contains x1 are scanned. Samples run from x1 in ScanH
            ' steps while they stay within x2; x1 10, x2 12 and ScanH 1 sample 10, 11 and 12.
            If xScan >= trb.AXE.x And xScan <= trb.AXE.base.x Then
                Do
                    Dim IsLast As Boolean = (trb.GetNextTrb(1) Is Nothing) And forLast
                    Dim Phg As piket = trb.AXE.pGetCurrentH(xScan, IsLast)
                    Dim xx As piket = GetIngZemPiket(xScan * ms.x)

                    If (xx IsNot Nothing) And (Phg IsNot Nothing) Then

                        If Not xx.H1 Is Nothing And Not Phg.H1 Is Nothing Then

                            If HZem = -999.0 Then HZem = xx.H1.H
                            ' Depth is ground minus pipe height plus DH2, and the average level is
                            ' pipe height minus DH2. Ground is looked up at the x scaled by ms.x.
                            Dim DH = (xx.H1.H - Phg.H1.H)
                            DH = DH + trb.DH2()
                            SStr = SStr + DH
                            SStr1 = SStr1 + (Phg.H1.H - trb.DH2)
                            intercont = intercont + 1
                        End If
                    End If
                    xScan = xScan + ScanH
                    If xScan > x2 Then Exit Do
                Loop

            End If
        Next

        ' Both results are plain means over the valid samples. With none, the division is 0/0 and
        ' yields NaN.
        OtmSr = SStr1 / intercont
        Return SStr / intercont
    End Function
    Function SelectTypePOS(ByVal Hsr As Double) As Integer
        ' Average depth in metres maps to bands 0 to 6 with lower bounds included: 4.3 falls in
        ' [4.1, 4.6) and gives 3. A NaN fails every test and the function returns the Integer
        ' default 0.
        If Hsr < 3.0 Then
            Return 0
        ElseIf Hsr >= 3.0 And Hsr < 3.6 Then
            Return 1
        ElseIf Hsr >= 3.6 And Hsr < 4.1 Then
            Return 2
        ElseIf Hsr >= 4.1 And Hsr < 4.6 Then
            Return 3
        ElseIf Hsr >= 4.6 And Hsr < 5.0 Then
            Return 4
        ElseIf Hsr >= 5.0 And Hsr < 6.0 Then
            Return 5
        ElseIf Hsr >= 6.0 Then
            Return 6
        End If
    End Function

End Class
End Namespace
