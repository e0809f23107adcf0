' Draws the directional-drilling profile of a route and links the pipes of a tee pair to the
' master and slave routes. GNB_DRAW walks the ControlSPnt points and draws, for each segment: the
' pipe band, the optional foot-work lines clipped to the interval from GNB_GetDistantion_Pikets,
' the slope and radius labels, an end marker and the selected point. For the gas-pipeline project
' type it calls draw_gnb_control_trubka to draw control tubes near the interval ends.
' Set_trubs_MasterAndSlave_for_troynik_otv_ppu finds the pipe under the midpoint of the tee pair
' in each route and stores it on both tees.
Option Strict Off
Imports System
Imports System.Drawing
Imports System.Runtime
Imports System.Math
Imports System.Windows.Forms

Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_atm.error_psm


Namespace psm_Kernel
Partial Public Class Trassa
    Inherits sys_filter_propertyBase

#Region "variables globally"
#End Region

#Region "variable GNB"
#End Region

#Region "functions GNB"
    ''' <summary>
    ''' Point coordinates become pixels as basePnt.X + x*m*MASH and basePnt.Y - y*m*MASHy, so screen
    ''' Y grows downward while heights grow upward. Any exception in the outer block is shown in
    ''' Fmain_.L_SPEC, and drawing stops at that point.
    ''' </summary>
    Public Sub GNB_DRAW(ByVal gr As Graphics, ByVal basePnt As System.Drawing.Point, ByVal m As Double)
        ' The scale comes from ActiveTrassa, not from Me, so the picture is only consistent when
        ' Me is the active route or shares its scale.
        Dim MASH = ActiveTrassa.ms.x
        Dim MASHy = ActiveTrassa.ms.y
        Dim cc As Integer
        Dim bRes As Boolean
        Dim gnbPikDist As piket = Nothing

        Try
            Dim LenTrs As Double

            LenTrs = Get_Len_Full()

            ' If the lookup call itself throws, bRes stays False, and the foot-work lines below
            ' are drawn over whole segments.
            Try
                bRes = GNB_GetDistantion_Pikets(gnbPikDist, MASH)
                ' gnbPikDist.x and gnbPikDist.y are used below as the start and end of an interval
                ' along the line, so both are divided back out of the horizontal
                ' scale.
                gnbPikDist.x = gnbPikDist.x / MASH
                gnbPikDist.y = gnbPikDist.y / MASH
            Catch ex As Exception
            End Try

            cc = color

            With ControlSPnt
                SetPen(acad_convert_color(cc), ProjectWithPen)
                Dim GnbColor As Brush = Brushes.Blue

                ' When gnbObrez is "Да", the drawing ends at the last point whose x is below the
                ' full length. Example: x = 0, 50, 120, 150 with LenTrs = 130 gives iEndPikey = 2.
                ' If no point qualifies, every point is drawn.
                Dim iEndPikey = .Count - 1
                If gnbObrez = "Да" Then
                    For i = .Count - 1 To 0 Step -1
                        If .Item(i).x < LenTrs Then
                            iEndPikey = i
                            Exit For
                        End If
                    Next
                End If


                Dim cnt As Integer
                Dim Pos_ As Rectangle
                ' Index iEndPikey is reached only as the end of the previous segment, because each
                ' pass draws segment i to i+1.
                For i As Integer = 0 To iEndPikey
                    If i < iEndPikey Then

                        cnt = 6
                        Pos_ = New Rectangle(basePnt.X + .Item(i).x * m * MASH - cnt / 2, basePnt.Y - .Item(i).y * m * MASHy - cnt / 2, cnt, cnt)
                        gr.DrawRectangle(global_BlackPen, Pos_)
                        ' The pipe band is three lines, at the axis and at plus and minus
                        ' gnbGlobalDia/2000 scaled to pixels.
                        Dim gnbGlobalDiaPix As Single = CType(gnbGlobalDia * m * MASHy / 2000, Single)

                        For xiy = -1 To 1
                            gr.DrawLine(global_BlackPen, CInt(basePnt.X + .Item(i).x * m * MASH), CInt(basePnt.Y - .Item(i).y * m * MASHy + xiy * gnbGlobalDiaPix), CInt(basePnt.X + .Item(i + 1).x * m * MASH), CInt(basePnt.Y - .Item(i + 1).y * m * MASHy + xiy * gnbGlobalDiaPix))

                        Next
                        ' The foot-work offset omits MASHy, unlike the pipe band. Plan_proch -1
                        ' draws the line above the axis on screen and +1 the line below it.
                        If GNB_DFut > 0 Then
                            '--- Рисование фут. Работы
                            Dim gnbDFutPix As Single = CType(GNB_DFut * m / 2000, Single)
                            '--- Plan
                            For Plan_proch As Integer = -1 To 1
                                If Plan_proch <> 0 Then
                                    Dim Plan1_Px As Double = .Item(i).x
                                    Dim Plan2_Px As Double = .Item(i + 1).x
                                    Dim Plan1_Py As Double = .Item(i).y
                                    Dim Plan2_Py As Double = .Item(i + 1).y
                                    Dim bPLan As Boolean = False
                                    Dim bCorespond As Boolean = False
                                    Dim bFloodXRight As Boolean = False
                                    Dim bFloodXLeft As Boolean = False
                                    Dim x_left As Double = 0
                                    Dim y_left As Double = 0
                                    Dim x_right As Double = 0
                                    Dim y_right As Double = 0
                                    Dim X_pros As Double = 0
                                    Dim Y_pros As Double = 0
                                    ' With an interval, only segments that overlap it are drawn,
                                    ' and any end that lies inside the interval is moved onto the
                                    ' interval boundary.
                                    If bRes Then
                                        If Plan2_Px > gnbPikDist.x And Plan1_Px < gnbPikDist.y Then
                                            bPLan = True
                                        End If
                                        ' Control tubes sit 0.5 inside each boundary. For an
                                        ' interval of 10..40 they are at x = 10.5 and 39.5.
                                        Dim Sdvig As Double = 0.5
                                        x_left = gnbPikDist.x + Sdvig
                                        x_right = gnbPikDist.y - Sdvig

                                        ' This runs only in the -1 pass, so each tube is drawn
                                        ' once per segment. Its lower end is the interpolated axis
                                        ' height raised by GNB_DFut/2000.
                                        If Plan_proch = -1 And TypeComm = "Проект ГНБ (газопровод)" Then

                                            'x_left
                                            If (x_left >= Plan1_Px And x_left <= Plan2_Px) Then
                                                Dim MLH As piket = functions.MakeLineH(.Item(i), .Item(i + 1))
                                                y_left = MLH.pGetCurrentH(x_left, False).H1.H
                                                Call draw_gnb_control_trubka(Me, New piket(x_left, y_left + gnbDFutPix / m, Nothing, Nothing, Nothing, Nothing, ""), gr, 57)
                                            End If
                                            'x_right
                                            If (x_right >= Plan1_Px And x_right <= Plan2_Px) Then
                                                Dim MLH As piket = functions.MakeLineH(.Item(i), .Item(i + 1))
                                                y_right = MLH.pGetCurrentH(x_right, False).H1.H
                                                bFloodXRight = True
                                                Call draw_gnb_control_trubka(Me, New piket(x_right, y_right + gnbDFutPix / m, Nothing, Nothing, Nothing, Nothing, ""), gr, 57)
                                            End If
                                        End If
                                        ' The height at the clipped end is interpolated on the
                                        ' line through the two segment points. X_pros records that
                                        ' point for the boundary tick.
                                        If (Plan1_Px <= gnbPikDist.x And Plan2_Px >= gnbPikDist.x) Then
                                            Plan1_Px = gnbPikDist.x
                                            Dim MLH As piket = functions.MakeLineH(.Item(i), .Item(i + 1))
                                            Plan1_Py = MLH.pGetCurrentH(Plan1_Px, False).H1.H
                                            bCorespond = True
                                            X_pros = Plan1_Px
                                            Y_pros = Plan1_Py
                                        End If
                                        ' When both boundaries fall in one segment, this later
                                        ' assignment wins and the tick is drawn at the right
                                        ' boundary.
                                        If (Plan1_Px <= gnbPikDist.y And Plan2_Px >= gnbPikDist.y) Then
                                            Plan2_Px = gnbPikDist.y
                                            Dim MLH As piket = functions.MakeLineH(.Item(i), .Item(i + 1))
                                            Plan2_Py = MLH.pGetCurrentH(Plan2_Px, False).H1.H
                                            bCorespond = True
                                            X_pros = Plan2_Px
                                            Y_pros = Plan2_Py
                                        End If

                                    Else
                                        bPLan = True
                                    End If
                                    If bPLan Then
                                        Dim pn As New Pen(Fore_BW_Color, 2)
                                        gr.DrawLine(pn, CSng(basePnt.X + Plan1_Px * m * MASH), CSng(basePnt.Y - Plan1_Py * m * MASHy + Plan_proch * gnbDFutPix), CSng(basePnt.X + Plan2_Px * m * MASH), CSng(basePnt.Y - Plan2_Py * m * MASHy + Plan_proch * gnbDFutPix))
                                        If Plan_proch = -1 Then
                                            ' A vertical tick spanning both foot-work offsets
                                            ' marks where the interval cuts the segment.
                                            If bCorespond Then
                                                gr.DrawLine(pn, CSng(basePnt.X + X_pros * m * MASH), CSng(basePnt.Y - Y_pros * m * MASHy + gnbDFutPix), CSng(basePnt.X + X_pros * m * MASH), CSng(basePnt.Y - Y_pros * m * MASHy - gnbDFutPix))
                                            End If
                                        End If
                                        pn.Dispose()
                                    End If
                                End If
                            Next
                        End If
                        ' The absolute value from gnb_GetProcent(i + 1) labels segment i with two
                        ' decimals.
                        Dim punct As Double = Abs(.gnb_GetProcent(i + 1))

                        Dim Txt_ As String = Format(punct, "00.00")
                        Dim xpos As Integer = basePnt.X + .Item(i + 1).x * m * MASH
                        Dim ypos As Integer = basePnt.Y - .Item(i + 1).y * m * MASHy
                        Dim m_ As SizeF = gr.MeasureString(Txt_, Fmain_.BF.Font)
                        Dim koef As Single = 1
                        ' koef shifts the text left by that fraction of its width. A falling
                        ' segment is labelled right-aligned at its end point, a rising one
                        ' left-aligned at its start point, and a flat one centred WorkR/2 past its
                        ' start.
                        If .Item(i + 1).y > .Item(i).y Then
                            koef = 0
                            xpos = basePnt.X + .Item(i).x * m * MASH
                            ypos = basePnt.Y - .Item(i).y * m * MASHy
                        End If
                        If .Item(i + 1).y - .Item(i).y = 0 Then
                            koef = 0.5
                            xpos = basePnt.X + .Item(i).x * m * MASH + WorkR / 2 * m * MASH
                            ypos = basePnt.Y - .Item(i).y * m * MASHy
                        End If

                        ' The label turns red when its slope differs from the next segment's slope
                        ' by more than GNB_USTAVKA. The last segment skips this check and keeps
                        ' the colour chosen for the segment before it.
                        If i < .Count - 2 Then
                            Dim punct2 As Double = Abs(.gnb_GetProcent(i + 2))
                            If Abs(punct2 - punct) > GNB_USTAVKA Then
                                GnbColor = Brushes.Red
                            Else
                                GnbColor = Brushes.Blue
                            End If
                        End If
                        gr.DrawString(Txt_, Fmain_.BF.Font, GnbColor, xpos - koef * m_.Width, ypos + 3)

                        '--- Вывод и рисование только радиусов

                        Dim stMEtr As String = Format(ControlSPnt.Item(i).R_GNB, "0.0")
                        ' A radius that formats as "-1.0" or as NaN is treated as absent and gets
                        ' no label. Otherwise the label sits 14 pixels below the segment end
                        ' point.
                        If stMEtr <> "-1.0" And stMEtr <> "NaN" Then
                            Dim t2 As String = "R=" + stMEtr

                            Dim m_2 As SizeF = gr.MeasureString(t2, Fmain_.BF.Font)
                            Dim x2 As Double = basePnt.X + ControlSPnt.Item(i + 1).x * m * MASH
                            Dim y2 As Double = basePnt.Y - ControlSPnt.Item(i + 1).y * m * MASHy
                            Dim Brush2 As Brush = Brushes.OliveDrab
                            gr.DrawString(t2, Fmain_.BF.Font, Brush2, x2 - koef * m_2.Width, y2 + 14)

                        End If
                    End If
                Next

                ' The marker is a 10-pixel translucent red circle crossed by an X. It sits at
                ' LenTrs - gnbPik.y along the route and at the height of TrassaPiket.
                Dim pw As Integer = 10
                Dim x1 As Single = basePnt.X + LenTrs * m * MASH - gnbPik.y * m * MASH
                Dim y1 As Single = basePnt.Y - TrassaPiket.y * m * MASHy
                Dim gnbRect As Rectangle = New Rectangle(x1 - pw / 2, y1 - pw / 2, pw, pw)
                Dim sb As New SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.Red))
                gr.FillEllipse(sb, gnbRect)
                Dim Kx As Single = pw / 2
                gr.DrawLine(global_BlackPen, CInt(x1 - Kx), y1 - Kx, CInt(x1 + Kx), y1 + Kx)
                gr.DrawLine(global_BlackPen, CInt(x1 + Kx), y1 - Kx, CInt(x1 - Kx), y1 + Kx)
                sb.Dispose()

                ' A gnbSelectIndex of -1 means no point is selected. Otherwise a 20-pixel
                ' translucent magenta square covers that point.
                If gnbSelectIndex <> -1 Then
                    Dim pw_ As Integer = 20
                    Dim gnbRect_ As Rectangle = New Rectangle(basePnt.X + .Item(gnbSelectIndex).x * m * MASH - pw_ / 2, basePnt.Y - .Item(gnbSelectIndex).y * m * MASHy - pw_ / 2, pw_, pw_)
                    Dim sb_ As New SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.Magenta))
                    gr.FillRectangle(sb_, gnbRect_)
                    sb_.Dispose()
                End If

            End With
        Catch ex As Exception
            If Not Fmain_ Is Nothing Then Fmain_.L_SPEC.Text = "Ошибка 191: " + ex.Message
        End Try


    End Sub
    ''' <summary>
    ''' Draws a control tube of width dia/1000 centred at posTrb.x, from the ground height down to
    ''' posTrb.y, with a small bracket at ground level on each side. All coordinates are passed to
    ''' Fmain_._DrawLine, and nothing is drawn when Fmain_ is Nothing. Errors are swallowed.
    ''' </summary>
    Public Sub draw_gnb_control_trubka(trs As Trassa, posTrb As piket, gr As Graphics, dia As Integer)
        Try
            Dim y_niz As Double
            Dim y_pos As Double
            Dim MASH As Double = trs.ms.x
            Dim Koord_T As Double = posTrb.x
            y_pos = trs.GetRedZem(Koord_T)
            ' When GetRedZem returns the HErrVAl sentinel, the ground height is read from the
            ' first relief line instead, queried at the scaled coordinate Koord_T*MASH.
            If y_pos = HErrVAl() Then y_pos = trs.RelefLines.Item(0).pGetCurrentH(Koord_T * MASH, False).H1.H
            ' y_niz is the height of the lower end of the tube lines.
            y_niz = posTrb.y
            Dim arr(1) As Double
            ' With dia 57, x = 20 and MASH 1, the walls are at 19.9715 and 20.0285. With dia 0
            ' only the first wall is drawn.
            arr(0) = (Koord_T - dia / 2000) * MASH
            arr(1) = (Koord_T + dia / 2000) * MASH

            Dim pn As Pen = New Pen(Fore_BW_Color, 2)
            If Not Fmain_ Is Nothing Then
                Fmain_._DrawLine(arr(0), y_pos, arr(0), y_niz, 0, gr, pn)
                If dia > 0 Then
                    Fmain_._DrawLine(arr(1), y_pos, arr(1), y_niz, 0, gr, pn)
                End If

                ' Each bracket is a three-segment hook that opens outward. It stands 0.1 to 0.2
                ' off the wall and spans from 0.1 to 0.4 below ground height.
                Fmain_._DrawLine(arr(0) - 0.2, y_pos - 0.1, arr(0) - 0.1, y_pos - 0.1, 0, gr, pn)
                Fmain_._DrawLine(arr(0) - 0.1, y_pos - 0.1, arr(0) - 0.1, y_pos - 0.4, 0, gr, pn)
                Fmain_._DrawLine(arr(0) - 0.2, y_pos - 0.4, arr(0) - 0.1, y_pos - 0.4, 0, gr, pn)

                Fmain_._DrawLine(arr(1) + 0.2, y_pos - 0.1, arr(1) + 0.1, y_pos - 0.1, 0, gr, pn)
                Fmain_._DrawLine(arr(1) + 0.1, y_pos - 0.1, arr(1) + 0.1, y_pos - 0.4, 0, gr, pn)
                Fmain_._DrawLine(arr(1) + 0.1, y_pos - 0.4, arr(1) + 0.2, y_pos - 0.4, 0, gr, pn)
                pn.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The result is the absolute value of ArcCos applied to arg for p1, p2 and the point preceding
    ''' p2, so it is never negative.
    ''' </summary>
    Public Shared Function _COMM_GET_ANGEL(ByVal p1 As piket, ByVal p2 As piket) As Double
        Return Abs(ArcCos(arg(p1, p2, p2.base)))
    End Function
#End Region

#Region "troinik"


    ''' <summary>
    ''' Finds the pipe lying at the midpoint of the two tees in both the master and slave routes,
    ''' records the plan positions on para, and returns True only when both pipes are found.
    ''' </summary>
    Public Function Set_trubs_MasterAndSlave_for_troynik_otv_ppu(ByRef para As ParaTrn) As Boolean
        Dim trb1X As piket
        Dim trb2X As piket
        Dim trb1 As piket
        Dim trb2 As piket

        Dim T1 = para.Trn1
        Dim T2 = para.Trn2

        ' The seventh base of each tee axis is used as that tee's reference point. If either is
        ' Nothing, the function returns before para or the tees are changed.
        trb1 = T1.AXE.base.base.base.base.base.base.base
        trb2 = T2.AXE.base.base.base.base.base.base.base
        If trb1 Is Nothing Or trb2 Is Nothing Then Return False

        trb1X = New piket(Math.Min(trb1.x, trb2.x), Math.Min(trb1.y, trb2.y), Nothing, Nothing, Nothing, Nothing, "")
        trb2X = New piket(Math.Max(trb1.x, trb2.x), Math.Max(trb1.y, trb2.y), Nothing, Nothing, Nothing, Nothing, "")
        ' The midpoint of the per-axis minimum and maximum equals the midpoint of the two points.
        ' For (10, 4) and (6, 8) it is (8, 6).
        Dim pkt_tr_2D = New piket(trb1X.x + (trb2X.x - trb1X.x) / 2, trb1X.y + (trb2X.y - trb1X.y) / 2, Nothing, Nothing, Nothing, Nothing, "")

        para.Plan_Axe_Position = pkt_tr_2D
        ' The right positions come from the second and third bases of T1's axis, and the left
        ' positions from the same bases of T2's axis.
        para.pos_Right_1 = New piket(T1.AXE.base.base.x, T1.AXE.base.base.y, Nothing, Nothing, Nothing, Nothing, "")
        para.pos_Right_2 = New piket(T1.AXE.base.base.base.x, T1.AXE.base.base.base.y, Nothing, Nothing, Nothing, Nothing, "")

        para.pos_Left_1 = New piket(T2.AXE.base.base.x, T2.AXE.base.base.y, Nothing, Nothing, Nothing, Nothing, "")
        para.pos_Left_2 = New piket(T2.AXE.base.base.base.x, T2.AXE.base.base.base.y, Nothing, Nothing, Nothing, Nothing, "")

        Dim ps As piket
        ' Clearing the links first makes a failed search leave Nothing rather than a pipe from an
        ' earlier call.
        T1.Trb_master = Nothing
        T2.Trb_master = Nothing
        T1.Trb_slave = Nothing
        T2.Trb_slave = Nothing
        With para
            With .trsMaster

                For i = 0 To .Trubs.Count - 1
                    ps = .Trubs.Item(i).AXE.PlanSegment
                    ' The first pipe whose plan segment matches the midpoint is shared by both
                    ' tees, and later matches are ignored.
                    If ps.PntEqual2D(pkt_tr_2D, 3, 0) Then
                        T1.Trb_master = .Trubs.Item(i)
                        T2.Trb_master = .Trubs.Item(i)
                        Exit For
                    End If
                Next
            End With
            With .trsSlave

                Dim ps_ As piket
                For i = 0 To .Trubs.Count - 1
                    ps_ = .Trubs.Item(i).AXE.PlanSegment
                    If ps_.PntEqual2D(pkt_tr_2D, 3, 0) Then
                        T1.Trb_slave = .Trubs.Item(i)
                        T2.Trb_slave = .Trubs.Item(i)
                        Exit For
                    End If
                Next
            End With
        End With

        ' Trb_master and Trb_slave are cleared first, so the result is True only when both
        ' pipes are found in this call.
        Return T1.Trb_master IsNot Nothing AndAlso T1.Trb_slave IsNot Nothing

    End Function

#End Region

End Class
End Namespace
