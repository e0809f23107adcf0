Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel
    Partial Public Class Trassa
        Inherits sys_filter_propertyBase

        ''' <summary>
        ''' The GNB offsets start at 0, so a new or read route can be edited and written at once. The
        ''' POS control lines lie at the depths where the strut step of the shoring changes (3, 3.6
        ''' and 4.1 m, as POS_TypeUchstok.comm_pos_select_StepTrubs).
        ''' </summary>
        Public Sub New()
            gnbPik = New piket(0, 0)
            PosContolrH = {3.0, 3.6, 4.1}
            _pos_zems = New List(Of List(Of piket))
            SvjazkaPeres = New List(Of Svazka)
        End Sub

        ''' <summary>
        ''' A new route on the plan axis AXE_ with the heights h1 at its start and h2 at its end: one
        ''' pipe per plan segment of the axis (chainage along the axis, heights from h1 to h2, the
        ''' plan segment attached), empty relief and marker lines (the first profile calculation
        ''' fills HarPnts and HarPntsZem in place), scale 1:1, no place in the list (ListIndex -1),
        ''' the picket index taken from the solution name ("-1"), not locked, no group or order.
        ''' </summary>
        Public Sub New(ByVal h1 As Double, ByVal h2 As Double, ByVal AXE_ As piket)
            Me.New()
            AXE = AXE_
            TrassaPiket = New piket(h1, h2)
            ms = New piket(1, 1)
            RelefLines = New arrPikets
            HarPnts = New arrPikets
            HarPntsZem = New arrPikets
            _trbs = New Communics
            _pereses = New Communics
            _cols = New Communics
            _povs = New ObjPoverhs
            _LstInd = -1
            _INDEX_PIK = "-1"
            _perLock = "Нет"
            _GRName = ""
            _ZakName = ""
            If AXE_ Is Nothing Then Return
            Dim full As Double = Get_Len_Full()
            Dim x As Double = 0
            For Each seg As piket In GetSegments()
                Dim l As Double = seg.Len(Nothing)
                Dim ax As New piket(x, 0, New descrH(h1 + (h2 - h1) * If(full > 0, x / full, 0)), Nothing,
                                    New piket(x + l, 0, New descrH(h1 + (h2 - h1) * If(full > 0, (x + l) / full, 1))))
                ax.PlanSegment = psm_User.functions.MakeLine(New piket(seg.x, seg.y), New piket(seg.base.x, seg.base.y))
                Dim trb As New Communic(ax, True, True)
                trb.MyTrassa = Me
                _trbs.Add(trb)
                x += l
            Next
            UpdateDataComms()
        End Sub

#Region "Kind of network"
        ''' <summary>Gravity network; the open channel counts only with withLotok.</summary>
        Public Function IsSamotek(Optional ByVal withLotok As Boolean = True) As Boolean
            Return TypeComm = "Бытовая канализация" Or TypeComm = "Дождевая канализация" Or TypeComm = "Дренаж" Or
                   (withLotok And TypeComm = "Лотковый водосбор")
        End Function

        ''' <summary>Pressure network.</summary>
        Public Function IsNapor() As Boolean
            Return TypeComm = "Водопровод" Or TypeComm = "Напорная канализация" Or TypeComm = "Теплосеть" Or TypeComm = "Газопровод"
        End Function

        ''' <summary>Cable network or cable conduit.</summary>
        Public Function IsKabel() As Boolean
            Return TypeComm = "Сеть электроснабжения от 110 кВ" Or isBlockKabKanaliz()
        End Function

        <Browsable(False)>
        Public ReadOnly Property IsGAZ() As Boolean
            Get
                Return TypeComm = "Газопровод" Or TypeComm = "Проект ГНБ (газопровод)"
            End Get
        End Property

        ''' <summary>
        ''' A rain inlet connection: a rain sewer route that starts at a rain inlet, a well whose
        ''' number begins with "ДП".
        ''' </summary>
        Public Function Is_DP_Resh() As Boolean
            If TypeComm <> "Дождевая канализация" OrElse Trubs Is Nothing OrElse Trubs.Count = 0 Then Return False
            Dim dc As DataColdec = Trubs(0).dtColLeft
            Return dc IsNot Nothing AndAlso dc.Col_Number IsNot Nothing AndAlso dc.Col_Number.Trim.ToUpper.StartsWith("ДП")
        End Function

        ''' <summary>True when the network is of one of the given types.</summary>
        Public Function IsNetWorkType(ByVal types As String()) As Boolean
            If types Is Nothing Then Return False
            Return Array.IndexOf(types, TypeComm) <> -1
        End Function

        ''' <summary>A text that holds a value: not Nothing, not blank.</summary>
        Public Function IsValid(ByVal s As String) As Boolean
            Return Not String.IsNullOrEmpty(s) AndAlso s.Trim <> ""
        End Function
#End Region

#Region "Place in the list and POS"
        ''' <summary>Position of the route in the tree of the main panel.</summary>
        <Browsable(False)>
        Public Property ListIndex() As Integer
            Get
                Return _LstInd
            End Get
            Set(ByVal value As Integer)
                _LstInd = value
            End Set
        End Property

        ''' <summary>The POS section shown in the grid of the POS panel.</summary>
        <Browsable(False), XmlIgnore()>
        Public Property POS_DATA() As psm_pos_classes.POS_UCHASTOK
            Get
                Return _POS_DATA
            End Get
            Set(ByVal value As psm_pos_classes.POS_UCHASTOK)
                _POS_DATA = value
            End Set
        End Property
#End Region

#Region "Undo and redo"
        ''' <summary>The undo stack of this route in psm_Vars.PrEditHistoryTrubs, or Nothing.</summary>
        Public Function GetMyEditHistory() As Stack
            Return FindMyStack(psm_Vars.PrEditHistoryTrubs)
        End Function

        ''' <summary>The redo stack of this route in psm_Vars.PrEditRedoHistory, or Nothing.</summary>
        Public Function GetMyRedoList() As Stack
            Return FindMyStack(psm_Vars.PrEditRedoHistory)
        End Function

        Public Sub Reset_MyEditHistory()
            psm_Vars.PrEditHistoryTrubs.Remove(GetMyEditHistory())
        End Sub

        Public Sub Reset_MyRedoList()
            psm_Vars.PrEditRedoHistory.Remove(GetMyRedoList())
        End Sub

        ''' <summary>
        ''' A stack belongs to the route whose axis handle its snapshots carry: the snapshots are
        ''' XML texts of the route, and undo replaces the route object by a new one.
        ''' </summary>
        Private Function FindMyStack(ByVal stacks As List(Of Stack)) As Stack
            If stacks Is Nothing Or AXE Is Nothing Then Return Nothing
            For Each st As Stack In stacks
                If st Is Nothing OrElse st.Count = 0 Then Continue For
                If SnapshotAxeID(CStr(st.Peek())) = AXE.ID Then Return st
            Next
            Return Nothing
        End Function

        ''' <summary>The ID of the route's AXE in a snapshot written by XmlToString_Trassa.</summary>
        Private Shared Function SnapshotAxeID(ByVal xml As String) As String
            If xml Is Nothing Then Return Nothing
            Try
                Using rd As XmlReader = XmlReader.Create(New IO.StringReader(xml))
                    rd.MoveToContent()
                    If Not rd.Read() Then Return Nothing
                    While Not rd.EOF
                        If rd.NodeType = XmlNodeType.Element AndAlso rd.Depth = 1 AndAlso rd.LocalName = "AXE" Then
                            Using axeRd As XmlReader = rd.ReadSubtree()
                                While axeRd.Read()
                                    If axeRd.NodeType = XmlNodeType.Element AndAlso axeRd.Depth = 0 Then
                                        Dim a As String = axeRd.GetAttribute("ID")
                                        If a IsNot Nothing Then Return a
                                    ElseIf axeRd.NodeType = XmlNodeType.Element AndAlso axeRd.Depth = 1 AndAlso axeRd.LocalName = "ID" Then
                                        Return axeRd.ReadElementContentAsString()
                                    End If
                                End While
                            End Using
                            Return Nothing
                        ElseIf rd.NodeType = XmlNodeType.Element AndAlso rd.Depth = 1 Then
                            rd.Skip()
                        Else
                            rd.Read()
                        End If
                    End While
                End Using
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
#End Region

#Region "Profile picture of a heating network"
        ''' <summary>
        ''' Walls of the left riser of a pipe at pixel column x: the pipe's outline at its start
        ''' (p1 upper, p2 lower) is carried up or down to the riser's far end. The first pipe of
        ''' the route is closed with a cap.
        ''' </summary>
        Public Sub calc_data_for_vertical_Truba_Left(ByVal trb As Communic, ByVal kx As Double, ByVal basePnt As Point, ByVal x As Double,
                                                     ByVal m As Double, ByRef p1 As Point, ByRef p2 As Point, ByVal gp As Drawing2D.GraphicsPath)
            If trb.LV_Trb IsNot Nothing Then
                AddRiserWalls(trb.LV_Trb, basePnt, m, p1, p2, gp)
            ElseIf trb.GetPrevTrb(1) Is Nothing Then
                gp.StartFigure()
                gp.AddLine(p1, p2)
            End If
        End Sub

        ''' <summary>The same for the right riser; isLast closes the route's last pipe with a cap.</summary>
        Public Sub calc_data_for_vertical_Truba_Right(ByVal trb As Communic, ByVal kx As Double, ByVal basePnt As Point, ByVal x As Double,
                                                      ByVal m As Double, ByRef p1 As Point, ByRef p2 As Point, ByVal gp As Drawing2D.GraphicsPath,
                                                      ByVal isLast As Boolean)
            If trb.RV_Trb IsNot Nothing Then
                AddRiserWalls(trb.RV_Trb, basePnt, m, p1, p2, gp)
            ElseIf isLast Then
                gp.StartFigure()
                gp.AddLine(p1, p2)
            End If
        End Sub

        Private Sub AddRiserWalls(ByVal riser As Communic, ByVal basePnt As Point, ByVal m As Double, ByVal p1 As Point, ByVal p2 As Point, ByVal gp As Drawing2D.GraphicsPath)
            If riser.AXE Is Nothing OrElse riser.AXE.base Is Nothing OrElse riser.AXE.H1 Is Nothing OrElse riser.AXE.base.H1 Is Nothing Then Return
            Dim y1 As Integer = CInt(basePnt.Y - riser.AXE.H1.H * ms.y * m)
            Dim y2 As Integer = CInt(basePnt.Y - riser.AXE.base.H1.H * ms.y * m)
            Dim half As Integer = Math.Abs(p2.Y - p1.Y) \ 2
            gp.StartFigure()
            gp.AddLine(New Point(p1.X - half, y1), New Point(p1.X - half, y2))
            gp.StartFigure()
            gp.AddLine(New Point(p1.X + half, y1), New Point(p1.X + half, y2))
        End Sub

        ''' <summary>
        ''' Outline of the channel of a heating network pipe in the profile picture: the channel
        ''' floor from polaSt at x1 to polaEn at x2 (m), its ceiling hUzla (m) above and the end
        ''' walls. A pipe laid in the channel's own axis (isKanal) also gets that axis dashed.
        ''' </summary>
        Public Sub Picture_Draw_Specif_Teploset(ByVal gr As Graphics, ByVal x1 As Double, ByVal x2 As Double, ByVal axe_ As piket, ByVal d As Double,
                                                ByVal basePnt As Point, ByVal m As Double, ByVal secSt As psm_uni_Sec.psm_Universal_Sec,
                                                ByVal secEn As psm_uni_Sec.psm_Universal_Sec, ByVal alpha As Double, ByVal beta As Double,
                                                ByVal dhLeft As Double, ByVal dhRight As Double, ByVal isKanal As Boolean, ByVal kanAxe As piket,
                                                ByVal polaSt As Double, ByVal polaEn As Double, ByVal hUzla As Double, ByVal pn As Pen,
                                                ByVal drawDia As Integer)
            If secSt Is Nothing Or secEn Is Nothing Then Return
            Dim ky As Double = ms.y * m
            Dim pFloor1 As New PointF(CSng(x1), CSng(basePnt.Y - polaSt * ky))
            Dim pFloor2 As New PointF(CSng(x2), CSng(basePnt.Y - polaEn * ky))
            Dim pTop1 As New PointF(CSng(x1), CSng(basePnt.Y - (polaSt + hUzla) * ky))
            Dim pTop2 As New PointF(CSng(x2), CSng(basePnt.Y - (polaEn + hUzla) * ky))
            Dim pen_ As Pen = If(pn, global_BlackPen)
            gr.DrawLine(pen_, pFloor1, pFloor2)
            If hUzla > 0 Then
                gr.DrawLine(pen_, pTop1, pTop2)
                gr.DrawLine(pen_, pFloor1, pTop1)
                gr.DrawLine(pen_, pFloor2, pTop2)
            End If
            If isKanal AndAlso kanAxe IsNot Nothing AndAlso kanAxe.base IsNot Nothing AndAlso kanAxe.H1 IsNot Nothing AndAlso kanAxe.base.H1 IsNot Nothing Then
                Using dash As New Pen(pen_.Color, 1)
                    dash.DashStyle = Drawing2D.DashStyle.DashDot
                    gr.DrawLine(dash, CSng(x1), CSng(basePnt.Y - kanAxe.H1.H * ky), CSng(x2), CSng(basePnt.Y - kanAxe.base.H1.H * ky))
                End Using
            End If
        End Sub
#End Region

#Region "Plan"
        ''' <summary>
        ''' Region of the plan within W of the route's axis: a closed polygon chain that runs along
        ''' the left side of the axis and back along the right side. Nothing for an axis of fewer
        ''' than two points.
        ''' </summary>
        Public Function GET_REGION_W(ByVal W As Double) As piket
            Dim leftSide As piket = OffsetAxe(W)
            Dim rightSide As piket = OffsetAxe(-W)
            If leftSide Is Nothing Then Return Nothing
            Dim back As New List(Of piket)
            Dim p As piket = rightSide
            Do While p IsNot Nothing
                back.Insert(0, New piket(p.x, p.y))
                p = p.base
            Loop
            For Each b As piket In back
                leftSide.Add(b)
            Next
            Return leftSide
        End Function

        ''' <summary>Region of the plan the route takes at its own width: the widest cross-section of its pipes (or its default section); Nothing without one.</summary>
        Public Function GET_REGION() As piket
            Dim w As Double = 0
            For Each trb As Communic In Trubs
                Dim s As psm_uni_Sec.psm_Universal_Sec = trb.GetSecObj()
                If s IsNot Nothing Then w = Math.Max(w, s.PLAN_W)
            Next
            If w = 0 AndAlso prdefSec IsNot Nothing Then w = prdefSec.PLAN_W
            If w <= 0 Then Return Nothing
            Return GET_REGION_W(w / 2000.0)
        End Function

        ''' <summary>
        ''' The plan axis shifted by d to its left (d &lt; 0: to its right), as a new chain; corners
        ''' are mitred, the mitre kept within 5 |d|. Nothing for an axis of fewer than two points.
        ''' </summary>
        Private Function OffsetAxe(ByVal d As Double) As piket
            Dim pts As arrPikets = GetAxePlanCoord()
            If pts Is Nothing OrElse pts.Count < 2 Then Return Nothing
            Dim n As Integer = pts.Count
            Dim res As piket = Nothing
            For i As Integer = 0 To n - 1
                Dim nx As Double = 0, ny As Double = 0
                For Each j As Integer In {i - 1, i}
                    If j < 0 Or j + 1 > n - 1 Then Continue For
                    Dim dx As Double = pts(j + 1).x - pts(j).x, dy As Double = pts(j + 1).y - pts(j).y
                    Dim l As Double = Math.Sqrt(dx * dx + dy * dy)
                    If l > 0 Then nx += -dy / l : ny += dx / l
                Next
                Dim nl As Double = Math.Sqrt(nx * nx + ny * ny)
                If nl > 0 Then nx /= nl : ny /= nl
                ' The mitre length grows as the corner closes: d / cos(half the turn).
                Dim k As Double = d
                If i > 0 And i < n - 1 And nl > 0 Then k = Math.Sign(d) * Math.Min(Math.Abs(d) / Math.Max(nl / 2, 0.2), 5 * Math.Abs(d))
                Dim p As New piket(pts(i).x + nx * k, pts(i).y + ny * k)
                If res Is Nothing Then res = p Else res.Add(p)
            Next
            Return res
        End Function
#End Region

    End Class
End Namespace
