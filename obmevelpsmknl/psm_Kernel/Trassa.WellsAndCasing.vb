' Part of Trassa that works along the route's Trubs list. For each pipe's start, and also for the
' last pipe's end, it finds the lowest height among crossings of the same TypeComm that touch that
' point, then passes it with the previous pipe to COLODEC_ONE_CALC or COLODEC_ONE_DRAW.
' COLODS_DEFAULT_CALC first clears cols and copies names from HarPnts onto pipe endpoints by
' matching scaled x, then runs the same per-point loop as the drawing pass. Draw_futlar draws a
' pipe's casing or concrete jacket on a profile in pixels, adding spacers for three pressure pipe
' types. SelectOtstupDno and getSelectIndexesTrb are standalone helpers, one for a bottom offset
' and one for the indexes of selected pipes.
Namespace psm_Kernel
Partial Public Class Trassa
    Inherits sys_filter_propertyBase

    '!!! 19.05.2017
    'Переделываем на AXEObject (tag как ID выходить будет)


    Private Function CopyInt(ByVal I As Integer) As Integer
        ' Returns its argument unchanged; Integer is a value type, so the result is an independent
        ' copy.
        Return I
    End Function


    Public Function SelectOtstupDno(ByVal trb1 As Communic, ByVal trb2 As Communic, ByVal colData As DataColdec) As Double

        ' A positive cZazor overrides the diameter rule and is returned divided by 1000; zero or a
        ' negative value falls through to the rule below.
        If colData.cZazor > 0 Then
            Return colData.cZazor / 1000
        End If
        ' With both pipes Nothing, dia stays 0 and the result is 0.25.
        Dim dia As Integer = 0
        If Not trb1 Is Nothing Then
            dia = trb1.GetProjectDia
        End If

        If Not trb2 Is Nothing Then
            ' Only the larger of the two project diameters counts.
            dia = Math.Max(dia, trb2.GetProjectDia())
        End If

        ' A base term chosen by diameter band is added to the diameter divided by 2000: 400 gives
        ' 0.25 + 0.2 = 0.45, 550 gives 0.3 + 0.275 = 0.575, and 600 gives 0.35 + 0.3 = 0.65.
        If dia < 500 Then
            Return 0.25 + dia / 2000
        ElseIf dia >= 600 Then
            Return 0.35 + dia / 2000
        Else
            Return 0.3 + dia / 2000
        End If
    End Function


    Sub COMM_DRAW_ALL_COLODEC(ByRef gr As Graphics, ByRef pn As Pen, ByVal RealPnt As piket)
        'первый рассчет дамый короткий пока
        Dim I As Integer
        Dim mnV As Double
        Dim prevTrb As Communic

        With Me
            ' N pipes give N + 1 calls: one for each pipe's start with the previous pipe (Nothing
            ' for the first), and one more for the last pipe's end.
            For I = 0 To Trubs.Count - 1
                prevTrb = Nothing
                If I > 0 Then prevTrb = Trubs(I - 1)
                mnV = Me.psm_Connect_getMinValH(Trubs(I), False)
                COLODEC_ONE_DRAW(Trubs(I), prevTrb, False, gr, pn, mnV, RealPnt)
                If I = Trubs.Count - 1 Then
                    mnV = Me.psm_Connect_getMinValH(Trubs(I), True)
                    ' The last pipe's end point reuses the same prevTrb as its start, not the last
                    ' pipe itself.
                    COLODEC_ONE_DRAW(Trubs(I), prevTrb, True, gr, pn, mnV, RealPnt)
                End If
            Next
        End With
    End Sub

    ' =============================================================================================
    '   РАССЧИТАТЬ КОЛОДЦЫ ТРАССЫ
    ' Данный метод при импорте из DBF требуется только на первом шаге балансировки графики - поэтому
    ' вынесено в одельный метод, входными параметрам которого являются Graphics и pn
    ' =============================================================================================

    Sub COLODS_DEFAULT_CALC(ByVal gr As Graphics, ByVal pn As Pen)
        ' Clearing before the loops means nothing from an earlier run stays in cols.
        cols.Clear() ' Чистим коллекцию колодцев во время расчета
        Dim I As Integer
        Dim JJ As Integer
        Dim excPnt As Integer
        Dim ext As Integer
        Dim msX As Double
        ' The comparison below multiplies the pipe's x by ms.x, leaves the HarPnts x as it is, and
        ' rounds both to 3 decimals.
        msX = Me.ms.x
        'по значению x (у трассы)
        For I = 0 To Trubs.Count - 1
            ' The search starts at index I, so the matching point must sit at or after the pipe's
            ' own index; the first match wins, and a pipe with no match keeps its old name.
            For JJ = I To HarPnts.Count - 1
                If Math.Round(Me.HarPnts(JJ).x, 3) = Math.Round(Me.Trubs(I).AXE.x * msX, 3) Then
                    Dim ff As String = Me.HarPnts(JJ).Name
                    Me.Trubs(I).AXE.Name = ff
                    Exit For
                End If
            Next
            If I = Trubs.Count - 1 Then
                excPnt = I
                ' For the last pipe, the end-point search starts one index back, or at 0 when
                ' there is only one pipe.
                If I > 0 Then excPnt = I - 1
                For ext = excPnt To HarPnts.Count - 1
                    If Math.Round(Me.HarPnts(ext).x, 3) = Math.Round(Me.Trubs(I).AXE.base.x * msX, 3) Then
                        Dim ff As String = Me.HarPnts(ext).Name
                        Me.Trubs(I).AXE.base.Name = ff
                        Exit For
                    End If
                Next
            End If
        Next
        With Me
            For I = 0 To Trubs.Count - 1
                Dim prevColod As Communic = Nothing
                Dim mnV As Double
                If I > 0 Then
                    prevColod = Trubs(I - 1)
                End If
                mnV = Me.psm_Connect_getMinValH(Trubs(I), False)
                ' This is the same per-point walk as COMM_DRAW_ALL_COLODEC, but it goes through
                ' COLODEC_ONE_CALC and passes on the Graphics and Pen.
                COLODEC_ONE_CALC(Trubs(I), prevColod, False, mnV, True, gr, pn)
                If I = Trubs.Count - 1 Then
                    mnV = Me.psm_Connect_getMinValH(Trubs(I), True)
                    COLODEC_ONE_CALC(Trubs(I), prevColod, True, mnV, True, gr, pn)
                End If
            Next
        End With
    End Sub

    ' =============================================================================================
    '   ПРОСМОТР ОТМЕТОК В V КОЛОДЦА - ПО ТИПУ СОМКНУТОСТИ ЛИНЕЙКИ (ПО ПЕРВОЙ)
    ' =============================================================================================

    Function psm_Connect_getMinValH(ByVal trb As Communic, ByVal right As Boolean) As Double
        Dim arr() As Double = Nothing
        Dim nArr As Integer = 0
        ' This is the pipe point that crossings are matched against: its start, or its base end
        ' when right is True.
        Dim mainPikPnt As piket = trb.AXE.PlanSegment
        Dim I As Integer
        For I = 0 To Pereses.Count - 1
            Dim prs As Communic = Pereses(I)
            ' Any exception on one crossing, such as a Nothing part, only skips that crossing.
            Try
                If Not (prs.MyTrassa Is Nothing) Then
                    ' Only crossings whose own route has the same TypeComm are considered.
                    If prs.MyTrassa.TypeComm = Me.TypeComm Then

                        '21-12-2018
                        'находим соответствущий трубе пикет из трассы коллектора

                        Dim trasPikPnt As piket = prs.AXE.PlanSegment
                        If Not trasPikPnt Is Nothing Then
                            If right Then
                                ' Either end of the crossing may touch the pipe point; the first
                                ' end that matches supplies its H1.H, so each crossing adds at
                                ' most one height.
                                If mainPikPnt.base.PntEqual2D(trasPikPnt, 5, 0) Then
                                    ReDim Preserve arr(nArr)
                                    arr(nArr) = prs.AXE.H1.H
                                    nArr += 1
                                ElseIf mainPikPnt.base.PntEqual2D(trasPikPnt.base, 5, 0) Then
                                    ReDim Preserve arr(nArr)
                                    arr(nArr) = prs.AXE.base.H1.H
                                    nArr += 1
                                End If
                            Else

                                If mainPikPnt.PntEqual2D(trasPikPnt, 5, 0) Then
                                    ReDim Preserve arr(nArr)
                                    arr(nArr) = prs.AXE.H1.H
                                    nArr += 1
                                ElseIf mainPikPnt.PntEqual2D(trasPikPnt.base, 5, 0) Then
                                    ReDim Preserve arr(nArr)
                                    arr(nArr) = prs.AXE.base.H1.H
                                    nArr += 1
                                End If

                            End If
                        End If


                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        ' This takes the minimum of the collected heights, so 101.2 and 100.8 give 100.8; with no
        ' match the value stays Double.MaxValue and psm_function_system.HErrVAl() is returned
        ' instead.
        Dim mnV As Double = Double.MaxValue
        If Not arr Is Nothing Then
            For I = 0 To arr.Length - 1
                mnV = Math.Min(mnV, arr(I))
            Next
        End If
        If mnV = Double.MaxValue Then Return psm_function_system.HErrVAl()
        Return mnV
    End Function


    ''' <summary>
    ''' Point is a structure passed ByVal, so the caller's point is not changed and a shifted copy
    ''' comes back.
    ''' </summary>
    Function OffX(ByVal p As Point, ByVal dx As Integer) As Point
        p.X += dx
        Return New Point(p.X, p.Y)

    End Function


    Public Sub Draw_futlar(ByVal trb As Communic, ByVal rm As Double, ByVal ky As Double, ByVal kx As Double, ByVal m As Double, ByVal gr As Graphics, ByVal basePnt As Point, ByVal xt1 As Double, ByVal xt2 As Double, ByVal leftlen As Double, ByVal RightLen As Double, ByVal pFut As Pen, ByVal WithBeton As Boolean)
        '++ |----------------|
        '++ |                |
        '++ |                |
        '++ |                |
        '++ |----------------|
        '++ xt1             xt2

        With trb
            ' WithBeton selects prOboyma, otherwise prFut; if that one is missing or its diameter
            ' is not positive, nothing is drawn.
            Dim futlar As psmFutlar = Nothing
            If WithBeton Then
                futlar = .prOboyma
            Else
                futlar = .prFut
            End If

            If futlar Is Nothing Then Return
            If futlar.GetDF <= 0 Then Return
            ' df is GetDF / 2000 scaled to pixels by m * ky, and it is the half-height of the
            ' outline.
            Dim df As Double = futlar.GetDF / 2000 * m * ky
            Dim ddy As Integer = 0
            Dim ldx As Integer = 0
            Dim rdy As Integer = 0
            Dim rdx As Integer = 0
            ' These Integer variables take rounded pixel values: ddy and rdy are vertical shifts
            ' at the left and right ends, and ldx and rdx are horizontal insets from xt1 and xt2.
            ddy = futlar.LY / 1000 * m * ky
            rdy = futlar.RY / 1000 * m * ky
            ' For IsSamotek the insets are just LX and RX; otherwise the left inset also adds
            ' RightLen and the right inset adds leftlen, matching the x offsets used for ly and ry
            ' below.
            If Me.IsSamotek Then
                ldx = futlar.LX / 1000 * kx
            Else
                ldx = RightLen * kx + futlar.LX / 1000 * kx
            End If
            If Me.IsSamotek Then
                rdx = futlar.RX / 1000 * kx
            Else
                rdx = leftlen * kx + futlar.RX / 1000 * kx
            End If


            ' ly and ry are the axis heights in pixels at the casing's two ends, sampled at route
            ' x values offset by the same amounts as the insets.
            Dim ly As Double = .AXE.pGetCurrentH(.AXE.x + RightLen + futlar.LX / 1000, False).H1.H * m * ky
            Dim ry As Double = .AXE.pGetCurrentH(.AXE.base.x - leftlen - futlar.RX / 1000, False).H1.H * m * ky
            ' Only these three TypeComm values get spacers and the ring hatch; every other type
            ' takes the simpler outline further down.
            Dim metallicPipe As Boolean = Me.TypeComm = "Газопровод" Or Me.TypeComm = "Водопровод" Or Me.TypeComm = "Напорная канализация"
            If metallicPipe Then
                '===========================================================
                Dim xxt1 As Double = xt1 + ldx
                Dim xxt2 As Double = xt2 - rdx
                Dim p1 As Double = Math.Abs(xxt1 - xxt2)
                Dim pp1 As Double = Math.Abs(xxt1 - xxt2) / kx

                ' Screen y grows downward, so subtracting a height moves the point up; the four
                ' corners form two sloping sides and two end caps.
                Dim pfut2_1 As Point = New Point(xt1 + ldx, basePnt.Y - ly - df - ddy)
                Dim pfut2_2 As Point = New Point(xt1 + ldx, basePnt.Y - ly + df - ddy)

                Dim pfut2_3 As Point = New Point(xt2 - rdx, basePnt.Y - ry - df - rdy)
                Dim pfut2_4 As Point = New Point(xt2 - rdx, basePnt.Y - ry + df - rdy)

                gr.DrawLine(pFut, pfut2_1, pfut2_3)
                gr.DrawLine(pFut, pfut2_2, pfut2_4)
                gr.DrawLine(pFut, pfut2_1, pfut2_2)
                gr.DrawLine(pFut, pfut2_3, pfut2_4)

                '' для стальных труб рисуем спейсера
                Dim SpaceFlag As Boolean = True
                ' Spacers are skipped when the spacer pitch is longer than the pipe's Dist minus
                ' both end insets.
                If futlar.LenSpace / 1000 > (.Dist - (futlar.LX + futlar.RX) / 1000) Then
                    SpaceFlag = False
                End If
                Dim lenSpace As Double = futlar.LenSpace / 1000 * kx
                Dim lenSpaceKey As Double = futlar.LenSpace / 1000

                If lenSpace > 0 And SpaceFlag Then
                    ' Cnt is the rounded number of pitches that fit in the pixel length, raised to
                    ' 2 when it is 1, and the row is centred: p1 = 100 with lenSpace = 30 gives
                    ' Cnt = 3, spacelen = 60 and spacers at xxt1 + 20, 50 and 80.
                    Dim Cnt As Integer = p1 / lenSpace
                    If Cnt > 0 Then
                        If Cnt = 1 Then Cnt = 2
                        Dim spacelen As Double = (Cnt - 1) * lenSpace
                        Dim spacelenKey As Double = (Cnt - 1) * lenSpaceKey
                        Dim sdx As Double = xxt1 + (p1 - spacelen) / 2
                        ' sdxKey is the same centring offset in route units, used to sample the
                        ' height under each spacer.
                        Dim sdxKey As Double = (pp1 - spacelenKey) / 2

                        For sp As Integer = 0 To Cnt - 1
                            Dim xSp As Double = .AXE.x + RightLen + futlar.LX / 1000 + sp * futlar.LenSpace / 1000 + sdxKey
                            Dim ySp As Double = .AXE.pGetCurrentH(xSp, False).H1.H * m * ky

                            Dim spaceP1 As Point = New Point(sdx + sp * lenSpace, basePnt.Y - ySp - df - ddy)
                            Dim spaceP2 As Point = New Point(sdx + sp * lenSpace, basePnt.Y - ySp + df - ddy)
                            If sp = 0 Then
                                gr.DrawLine(New Pen(System.Drawing.Color.Orange, 2), OffX(spaceP1, 4), OffX(spaceP2, 4))
                                If Not Fmain_ Is Nothing Then
                                    gr.DrawString((Cnt + 2).ToString + "сп.", Fmain_.Font, Brushes.Black, spaceP1)
                                End If
                            End If
                            gr.DrawLine(New Pen(System.Drawing.Color.Orange, 2), spaceP1, spaceP2)
                            If sp = Cnt - 1 Then
                                gr.DrawLine(New Pen(System.Drawing.Color.Orange, 2), OffX(spaceP1, -4), OffX(spaceP2, -4))
                            End If
                        Next
                    End If
                End If
                '' Штриховка бетонной обмазки
                If WithBeton Then
                    ' This hatch works in route units scaled by the route's ms.x rather than in
                    ' pixels, and it spans the pipe's own ends rather than the inset casing ends.
                    Dim msX As Double = .MyTrassa.ms.x
                    Dim b1x As Double = .AXE.pGetCurrentH(.AXE.x + RightLen + futlar.LX / 1000, False).H1.H * ky
                    Dim b1y As Double = .AXE.pGetCurrentH(.AXE.base.x - leftlen - futlar.RX / 1000, False).H1.H * ky
                    Dim Df2 As Double = futlar.GetDF / 2000
                    ' delta is the ring thickness between the jacket and the pipe's project
                    ' diameter; b1x and b1y are axis heights at the casing ends, scaled by ky
                    ' only.
                    Dim delta As Double = (Df2 - trb.GetProjectDia / 2000)

                    ' ppol1 is the lower band from -Df2 to -Df2 + delta and ppol2 the upper band
                    ' from Df2 - delta to Df2; both are hatched only when Fmain_ is set.
                    Dim ppol1 As New piket(.AXE.x * msX, b1x - Df2, Nothing, Nothing, Nothing, Nothing, "")
                    ppol1.Add(New piket(.AXE.x * msX, b1x - Df2 + delta, Nothing, Nothing, Nothing, Nothing, ""))
                    ppol1.Add(New piket(.AXE.base.x * msX, b1y - Df2 + delta, Nothing, Nothing, Nothing, Nothing, ""))
                    ppol1.Add(New piket(.AXE.base.x * msX, b1y - Df2, Nothing, Nothing, Nothing, Nothing, ""))
                    If Not Fmain_ Is Nothing Then
                        Fmain_._DrawStrihovkaPolygon(ppol1, System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal, gr, 0, False, False)

                        Dim ppol2 As New piket(.AXE.x * msX, b1x + Df2, Nothing, Nothing, Nothing, Nothing, "")
                        ppol2.Add(New piket(.AXE.x * msX, b1x + Df2 - delta, Nothing, Nothing, Nothing, Nothing, ""))
                        ppol2.Add(New piket(.AXE.base.x * msX, b1y + Df2 - delta, Nothing, Nothing, Nothing, Nothing, ""))
                        ppol2.Add(New piket(.AXE.base.x * msX, b1y + Df2, Nothing, Nothing, Nothing, Nothing, ""))
                        Fmain_._DrawStrihovkaPolygon(ppol2, System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal, gr, 0, False, False)
                    End If
                End If

            Else
                '===========================================================
                ' не металлические трубы
                '===========================================================

                Dim miny As Integer = 1

                ' miny flips the rm shift: the outline is raised by rm pixels normally and lowered
                ' by rm when isSlabotochka is True.
                If isSlabotochka() Then miny = -1
                Dim linepnt1frut2 As Point = New Point(xt1 + ldx, basePnt.Y - ly - df - ddy - miny * rm)
                Dim linepnt2frut2 As Point = New Point(xt1 + ldx, basePnt.Y - ly + df - ddy - miny * rm)
                Dim linepnt3frut2 As Point = New Point(xt2 - rdx, basePnt.Y - ry - df - rdy - miny * rm)
                Dim linepnt4frut2 As Point = New Point(xt2 - rdx, basePnt.Y - ry + df - rdy - miny * rm)

                gr.DrawLine(pFut, linepnt1frut2, linepnt3frut2)
                gr.DrawLine(pFut, linepnt2frut2, linepnt4frut2)
                gr.DrawLine(pFut, linepnt1frut2, linepnt2frut2)
                gr.DrawLine(pFut, linepnt3frut2, linepnt4frut2)

                'гидроизоляцию не рисуем
                '==================================================


                '' Штриховка бетонной обмазки
                If WithBeton Then
                    ' There is no pipe ring here, so the hatch covers the whole section from -Df2
                    ' to Df2.
                    Dim b1x As Double = .AXE.pGetCurrentH(.AXE.x + RightLen + futlar.LX / 1000, False).H1.H * ky
                    Dim b1y As Double = .AXE.pGetCurrentH(.AXE.base.x - leftlen - futlar.RX / 1000, False).H1.H * ky
                    Dim Df2 As Double = futlar.GetDF / 2000

                    ' The hatch takes the profile's coordinates, as the steel pipe's one does: the
                    ' outline's ends in pixels are taken back from basePnt at m pixels a unit.
                    Dim ppol1 As New piket((xt1 + ldx - basePnt.X) / m, b1x - Df2, Nothing, Nothing, Nothing, Nothing, "")
                    ppol1.Add(New piket((xt1 + ldx - basePnt.X) / m, b1x + Df2, Nothing, Nothing, Nothing, Nothing, ""))
                    ppol1.Add(New piket((xt2 - rdx - basePnt.X) / m, b1y + Df2, Nothing, Nothing, Nothing, Nothing, ""))
                    ppol1.Add(New piket((xt2 - rdx - basePnt.X) / m, b1y - Df2, Nothing, Nothing, Nothing, Nothing, ""))
                    If Not Fmain_ Is Nothing Then
                        Fmain_._DrawStrihovkaPolygon(ppol1, System.Drawing.Drawing2D.HatchStyle.BackwardDiagonal, gr, 0, False, False)
                    End If
                End If
                '' конец Штриховка бетонной обмазки
            End If

        End With

    End Sub


    Function getSelectIndexesTrb() As Integer()
        Dim ret() As Integer = Nothing
        Dim nRet As Integer = 0
        Try
            ret = Nothing
            nRet = 0
            Dim ind As Integer
            ' Indexes are collected in ascending order, and the array grows by one element for
            ' each selected pipe.
            For ind = 0 To Trubs.Count - 1

                If Trubs(ind).Selected Then
                    ReDim Preserve ret(nRet)
                    ret(nRet) = ind
                    nRet += 1
                End If
            Next
            ' When no pipe is selected this returns Nothing rather than an empty array, and any
            ' exception also returns Nothing.
            Return ret
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
End Namespace
