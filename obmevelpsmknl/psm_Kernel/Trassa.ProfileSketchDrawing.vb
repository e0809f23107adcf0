' Draws one communication line onto a longitudinal profile sketch with GDI+, picking the drawing
' style by comparing the type string TypeComm against fixed Russian type names. Types flagged
' IsGNB go entirely to GNB_DRAW. All other types first get their wells drawn, if their type needs
' them. A first pass over Trubs draws segment fittings for three types only. A second pass over
' every segment then adds pipe outlines to one shared GraphicsPath and draws casings, bedding
' layers, trench sections or chamber outlines directly. Horizontal pixels are basePnt.X + station
' * m * ms.x and vertical pixels are basePnt.Y - elevation * m, so higher elevations sit higher on
' screen. The shared path is stroked once with the 2-pixel pen at the very end, and then all
' locally created pens are disposed.
Imports obmevel.psm_knl.psm_Kernel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_Global.psm_Vars

Namespace psm_Kernel
Partial Public Class Trassa
    Inherits obmevel.psm_knl.psm_Kernel.sys_filter_propertyBase

    ''' <summary>
    ''' gr is the drawing surface, basePnt the pixel origin of the profile datum, and m the pixels
    ''' per metre of elevation. The horizontal scale is m * ms.x. RealPnt is only forwarded to the
    ''' well drawing.
    ''' </summary>
    Public Sub ESKIZ_DRAW_OLD(ByVal gr As Graphics, ByVal basePnt As Point, ByVal m As Double, ByVal RealPnt As piket)
        ' Every later branch compares CTypeObj with exact strings, so a type string not named in
        ' any list falls through to the generic pipe branch.
        Dim CTypeObj As String = TypeComm
        ' Returns before any pen or path is created, so nothing needs disposing on this path.
        If IsGNB Then
            GNB_DRAW(gr, basePnt, m)
            Exit Sub
        End If

        ' color is an integer index converted by acad_convert_color. pen (2 px) strokes the shared
        ' path and the telephone layer lines, and opisPen (1 px) draws the zero-floor offset
        ' lines.
        Dim proh_Color As Color = acad_convert_color(color)
        Dim pen As New Pen(proh_Color, 2)
        Dim opisPen As New Pen(proh_Color, 1)
        Dim RowTypee As Boolean
        ' d scales the main-loop end elevations Y1/Y2 and the pipe half-diameter DD. Most other
        ' elevations below are multiplied by m alone.
        Dim d As Double = ms.y
        ' Wells are drawn only when the type is none of these six strings.
        Dim DrawCommunication As Boolean = CTypeObj = "Газопровод" Or CTypeObj = "Сеть электроснабжения от 110 кВ" Or CTypeObj = "(не установлен)" Or CTypeObj = "Теплосеть" Or CTypeObj = "Азотопровод" Or CTypeObj = "Сеть СО2"
        ' These types are drawn between well edges, with end elevations re-interpolated at the
        ' well walls.
        RowTypee = CTypeObj = "Бытовая канализация" Or CTypeObj = "Дождевая канализация" Or CTypeObj = "Дренаж" Or CTypeObj = "Телефонная канализация" Or CTypeObj = "Кабельная канализация" Or CTypeObj = "Лотковый водосбор"
        ' Only "Теплосеть" gets the fixed colour index 40. All other types keep their own colour.
        Dim ColCol_ As Integer = IIf(CTypeObj = "Теплосеть", 40, color)
        Dim ColCol As Color = acad_convert_color(ColCol_)

        ' Wells are drawn before any pipe, so the pipe lines drawn later appear over them.
        If Not DrawCommunication Then
            SetPen(ColCol, ProjectWithPen)
            COMM_DRAW_ALL_COLODEC(gr, global_BlackPen, RealPnt)

        End If


        If CTypeObj = "Сеть электроснабжения от 110 кВ" Or CTypeObj = "Газопровод" Or CTypeObj = "Теплосеть" Then
            ' Here gmask is ms.x alone, not m * ms.x as in the second loop.
            Dim gmask As Double = ms.x
            For C = 0 To Trubs.Count - 1
                With Trubs(C)

                    If CTypeObj = "Газопровод" Then
                        If .prFut IsNot Nothing Then
                            ' The casing control mark position is set only for gas segments with a
                            ' casing of positive diameter. It goes to posX1 when the start end is
                            ' higher, and to posX2 otherwise.
                            If .prFut.GetDF > 0 Then
                                Dim H1 As Double = .AXE.H1.H
                                Dim H2 As Double = .AXE.base.H1.H
                                If H1 > H2 Then
                                    ' Dist * 1000 / ms.x is compared with 750. For example, Dist
                                    ' 0.5 with ms.x 1 gives 500, so the position is 0; Dist 2
                                    ' gives 2000, so it is 750.
                                    .TrbControl.posX1 = IIf(.Dist * 1000 / gmask < 750, 0, 750)
                                Else
                                    .TrbControl.posX2 = IIf(.Dist * 1000 / gmask < 750, 0, 750)
                                End If
                            End If
                        End If

                        ' ShowObj is a string flag, and only the exact value "Да" counts as shown.
                        ' This rule holds for every ShowObj test in the method.
                        If .TrbControl.ShowObj = "Да" AndAlso .prFut IsNot Nothing AndAlso .prFut.GetDF > 0 Then
                            .TrbControl.Ctrb_Draw(gr, Trubs(C))
                        End If
                        ' Any exception while drawing the tee dots is swallowed, so one bad
                        ' segment does not stop the loop.
                        Try
                            Dim tRb1 As New SolidBrush(Drawing.Color.DarkViolet)
                            ' M_trb converts stations to pixels. Each tee is a filled 10-pixel
                            ' circle (radius Pense) centred on the segment start or end. Its Y
                            ' uses m without d.
                            Dim M_trb As Double = m * ms.x
                            Dim Pense As Integer = 5
                            Dim Xtr1, Ytr1 As Double
                            If .Troynik_Left Then
                                Xtr1 = basePnt.X + .AXE.x * M_trb
                                Ytr1 = basePnt.Y - .AXE.H1.H * m
                                ' Rectangle takes Integer arguments, so the Double coordinates are
                                ' rounded by implicit conversion.
                                gr.FillEllipse(tRb1, New Rectangle(Xtr1 - Pense, Ytr1 - Pense, 2 * Pense, 2 * Pense))
                            End If

                            If .Troynik_Right Then
                                Dim Xtr2, Ytr2 As Double
                                Xtr2 = basePnt.X + .AXE.base.x * M_trb
                                Ytr2 = basePnt.Y - .AXE.base.H1.H * m
                                gr.FillEllipse(tRb1, New Rectangle(Xtr2 - Pense, Ytr2 - Pense, 2 * Pense, 2 * Pense))
                            End If
                            tRb1.Dispose()
                        Catch ex As Exception

                        End Try
                    End If


                    ' Valves are drawn for gas and heating lines but not for the 110 kV line. The
                    ' Boolean argument is True only for heating.
                    If CTypeObj <> "Сеть электроснабжения от 110 кВ" Then
                        If .Kran.ShowObj = "Да" Then
                            .Kran.DrawAsKran(gr, CTypeObj = "Теплосеть")
                        End If
                    End If

                    ' Slabs and insulation are drawn for all three types, whenever the objects
                    ' exist.
                    If .Plita IsNot Nothing Then
                        .Plita.pltDraw(gr, basePnt, m, Trubs(C))
                    End If

                    If .TpIzo IsNot Nothing Then
                        .TpIzo.tIzDraw(gr, Trubs(C))
                    End If

                End With
            Next

        End If

        ' One path collects the outlines of every segment and is stroked once after the loop.
        ' StartFigure calls keep separate lines from being joined into each other.
        Dim gp As New GraphicsPath
        For C = 0 To Trubs.Count - 1
            With Trubs(C)
                ' The tank is drawn only when prEmk exists and its ShowObj flag is "Да".
                Dim ShowEMK As Boolean = Not .prEmk Is Nothing

                If ShowEMK Then
                    ShowEMK = .prEmk.ShowObj = "Да"

                End If
                ' RDia is in millimetres. DD is the pipe radius in metres times d; for example,
                ' RDia 500 with d 1 gives 0.25.
                Dim RDia As Integer = .GetProjectDia
                SetPen(ColCol, ProjectWithPen)
                ' From here on, gmask is pixels per metre along the route (m * ms.x).
                Dim gmask As Double = m * ms.x
                Dim Xn, Xk, Y1, Y2 As Double
                Xn = basePnt.X + .AXE.x * gmask
                Xk = basePnt.X + .AXE.base.x * gmask
                ' Y1 and Y2 start as pixel rows. Inside the RowTypee branch they are overwritten
                ' with elevations in metres and converted again at each drawing call.
                Y1 = basePnt.Y - .AXE.H1.H * m * d
                Y2 = basePnt.Y - .AXE.base.H1.H * m * d
                'Куда встроена
                Dim DD As Double = RDia / 2 / 1000 * d
                ' ptKam packs two values into one Point: X holds the pixel row of the chamber
                ' bottom and Y holds the chamber height in pixels. It is set only for chambers and
                ' read only in the chamber branch near the end.
                Dim ptKam As Point = Nothing
                'Нарисуем камеру/опору
                If .IsKamera Then
                    ' If the lower elevation is missing, one is created from the axis elevation,
                    ' which changes the segment's own data while drawing.
                    If .AXE.H2 Is Nothing Then
                        .AXE.H2 = New descrH(.AXE.H1.H, "не определен")
                    End If
                    ' For example, with RDia 1000 and m 100, the chamber height is 100 pixels.
                    ' Point rounds both Double values.
                    ptKam = New Point(basePnt.Y - .AXE.H2.H * m, RDia * m / 1000)
                End If

                'ПРЯМОУГОЛКИ И КРУЖКИ ЕСЛИ ТРУБА ЗАХОДИТ НА ПК1 а так же длины трубы
                Dim Dkvadr As Double = (DD * m)
                ' DDFutL is the casing half-diameter in pixels. A casing diameter of 800 mm with m
                ' 100 gives 40.
                Dim DDFutL As Double = .GetFUTLARDia / 2000 * m
                Dim DiaLeft As Integer = 0
                Dim DiaRight As Integer = 0

                ' Well diameters count only when the well on that side is visible; otherwise the
                ' pipe runs to the segment end.
                If .LColVis Then
                    If .dtColLeft IsNot Nothing Then
                        DiaLeft = .dtColLeft.cDia
                    End If
                End If

                If .RColVis Then
                    If .GetRightCol IsNot Nothing Then
                        DiaRight = .GetRightCol.cDia
                    End If
                End If

                ' DD1 and DD2 are well radii in metres. A cDia of 1000 gives 0.5.
                Dim DD1 As Double = DiaLeft / 2000
                Dim DD2 As Double = DiaRight / 2000

                'НУЛЕВОЙ ПОЛ
                Dim ZeroPol As Double = Trubs(C).SelectSW / 1000
                Dim m1 As Integer = 1
                'ПРЯМОУГОЛКИ И КРУЖКИ ЕСЛИ ТРУБА ЗАХОДИТ НА ПК1 а так же длины трубы
                If RowTypee Then
                    Dim Xtel1, Xtel2 As Double
                    ' The pipe runs from wall to wall of the wells. For example, with Xn 200, DD1
                    ' 0.5 and gmask 100, Xtel1 is 250.
                    Xtel1 = Xn + DD1 * m1 * gmask
                    Xtel2 = Xk - DD2 * m1 * gmask

                    ' Any exception, including an interpolation that returns Nothing, aborts the
                    ' rest of this segment's drawing. Nothing is reported.
                    Try
                        ' End elevations, in metres, are interpolated along the axis at the well
                        ' walls.
                        Y1 = .AXE.pGetCurrentH(.AXE.x + DD1, False).H1.H
                        Y2 = .AXE.pGetCurrentH(.AXE.base.x - DD2, False).H1.H

                        ' With no left well, the first segment starts at its own axis point. With
                        ' no right well, the last segment likewise ends at its own axis point.
                        If C = 0 And Not .LColVis Then
                            Xtel1 = Xn
                            Y1 = Trubs(C).AXE.H1.H
                        End If

                        If C = (Trubs.Count - 1) And Not .RColVis Then
                            Xtel2 = Xk
                            Y2 = Trubs(C).AXE.base.H1.H
                        End If

                        If CTypeObj = "Телефонная канализация" Or CTypeObj = "Кабельная канализация" Then
                            'Контуры
                            gr.DrawLine(global_BlackPen, New Point(Xtel1, basePnt.Y - Y1 * m), New Point(Xtel2, basePnt.Y - Y2 * m))
                            ' Blocks with index below CountTelefon are the projected ones and are
                            ' left unfilled. The blocks from CountTelefon up to AllCount - 1 are
                            ' the existing ones and are filled.
                            Dim CountTelefon As Integer = .Tel_Proj_HCount
                            Dim CountTelefonExist As Integer = Math.Abs(.Tel_Exist_HCount)
                            Dim AllCount As Integer = CountTelefon + CountTelefonExist
                            Dim H_Phone_Trb_All As Double = Trubs(C).TEL_H_BLOCK / 1000

                            Dim Zazor As Double = Trubs(C).TEL_H_BLOCK_ZAZOR / 1000



                            For i As Integer = CountTelefon To AllCount - 1
                                ' Block i starts i * (H_Phone_Trb_All + Zazor) metres below Y1 and
                                ' extends H_Phone_Trb_All pixels-per-metre downward. For example,
                                ' with a height of 0.1, a gap of 0.02 and i = 2, the block starts
                                ' 0.24 m below Y1.
                                Dim drawHead() As PointF = {New PointF(Xtel1, basePnt.Y - (Y1 - (i) * (H_Phone_Trb_All + Zazor)) * m), New PointF(Xtel1, basePnt.Y - (Y1 - (i) * (H_Phone_Trb_All + Zazor)) * m + (H_Phone_Trb_All) * m), New PointF(Xtel2, basePnt.Y - (Y2 - (i) * (H_Phone_Trb_All + Zazor)) * m + (H_Phone_Trb_All) * m), New PointF(Xtel2, basePnt.Y - (Y2 - (i) * (H_Phone_Trb_All + Zazor)) * m)}
                                Try
                                    Dim brushes As New SolidBrush(Drawing.Color.FromArgb(PR_EXIST_ALPHA, PR_EXIST_COLOR))
                                    gr.FillPolygon(brushes, drawHead)
                                    brushes.Dispose()
                                Catch ex As Exception

                                End Try
                            Next

                            For i As Integer = 1 To AllCount - 1
                                ' For each block after the first, the gap of height Zazor directly
                                ' above it is filled with the sand colour.
                                Dim drawHead() As PointF = {New PointF(Xtel1, basePnt.Y - (Y1 - (i) * (H_Phone_Trb_All + Zazor)) * m), New PointF(Xtel1, basePnt.Y - (Y1 - (i) * (H_Phone_Trb_All + Zazor)) * m - Zazor * m), New PointF(Xtel2, basePnt.Y - (Y2 - (i) * (H_Phone_Trb_All + Zazor)) * m - Zazor * m), New PointF(Xtel2, basePnt.Y - (Y2 - (i) * (H_Phone_Trb_All + Zazor)) * m)}
                                Try
                                    Dim brushes As New SolidBrush(Drawing.Color.FromArgb(PR_EXIST_ALPHA, PR_EXIST_COLOR_LIGHT_PESOK))
                                    gr.FillPolygon(brushes, drawHead)
                                    brushes.Dispose()
                                Catch ex As Exception

                                End Try
                            Next

                            For i As Integer = 1 To AllCount - 1
                                ' Draws the top edge of block i and the top edge of the gap above
                                ' it.
                                gr.DrawLine(pen, New Point(Xtel1, basePnt.Y - (Y1 - (i) * (H_Phone_Trb_All + Zazor)) * m), New Point(Xtel2, basePnt.Y - (Y2 - (i) * (H_Phone_Trb_All + Zazor)) * m))
                                gr.DrawLine(pen, New Point(Xtel1, basePnt.Y - (Y1 - (i) * (H_Phone_Trb_All + Zazor)) * m - Zazor * m), New Point(Xtel2, basePnt.Y - (Y2 - (i) * (H_Phone_Trb_All + Zazor)) * m - Zazor * m))
                            Next

                            ' The bottom line sits 2 * Dkvadr pixels below the top, using the pipe
                            ' diameter.
                            gr.DrawLine(pen, New Point(Xtel1, basePnt.Y - Y1 * m + 2 * Dkvadr), New Point(Xtel2, basePnt.Y - Y2 * m + 2 * Dkvadr))

                        Else
                            ' The tank is drawn only if it is shown, has positive length, and fits
                            ' between the well walls in pixels. AndAlso stops before eL is read
                            ' when prEmk is Nothing.
                            Dim IsEMK As Boolean = ShowEMK And .prEmk Is Nothing = False AndAlso Math.Abs(Xtel2 - Xtel1) >= (.prEmk.eL / 1000 * gmask) AndAlso .prEmk.eL > 0
                            If IsEMK Then
                                'Нарисуем емкость!!!!

                                Dkvadr = (.prEmk.eD / 2) / 1000 * m
                                Dim rWidth As Double = 0.25 * gmask
                                ' The tank's right end replaces Xtel2. This means the casing drawn
                                ' later spans only the tank length.
                                Dim eXn As Integer = Xtel1 + .prEmk.eL / 1000 * gmask
                                Xtel2 = eXn

                                ' The tank body runs from Y1 down 2 * Dkvadr pixels, between the
                                ' two end caps of width rWidth.
                                gr.DrawLine(pen, New Point(Xtel1 + rWidth, basePnt.Y - Y1 * m), New Point(Xtel2 - rWidth, basePnt.Y - Y2 * m)) ' рисуем линию согласно количеству расстояний
                                gr.DrawLine(pen, New Point(Xtel1 + rWidth, basePnt.Y - Y1 * m + 2 * Dkvadr), New Point(Xtel2 - rWidth, basePnt.Y - Y2 * m + 2 * Dkvadr))

                                Dim r2f As New Rectangle(Xtel1, basePnt.Y - (Y1) * m, 2 * rWidth, 2 * Dkvadr) ' рисуем овал в начале и конце
                                Dim r3f As New Rectangle(Xtel2 - 2 * rWidth, basePnt.Y - (Y2) * m, 2 * rWidth, 2 * Dkvadr)
                                ' A start angle of 90 with a sweep of 180 draws the left half of
                                ' the ellipse, and 270 with a sweep of 180 draws the right half,
                                ' forming rounded ends.
                                gr.DrawArc(pen, r2f, 90, 180)
                                gr.DrawArc(pen, r3f, 270, 180)

                                ' Dists is a comma-separated list of millimetre offsets that are
                                ' summed in turn. For example, "2000,3000" places necks at 2 m and
                                ' 5 m from the segment start. A non-numeric entry fails the
                                ' conversion and lands in the outer Catch.
                                Dim Ds() As String = .prEmk.Dists.Split(",")
                                Dim kmf As Integer = 0
                                For j As Integer = 0 To Ds.Length - 1 'Изменяем отрезки согласно массивам
                                    kmf = kmf + Ds(j)
                                    ' xmf is the scaled route position. It is used both to query
                                    ' the first ground line and to place the neck. A neck is
                                    ' skipped where the ground line gives no elevation.
                                    Dim xmf As Double = (.AXE.x + kmf / 1000) * ms.x
                                    Dim hm As piket = RelefLines(0).pGetCurrentH(xmf, False)
                                    If hm IsNot Nothing Then
                                        Dim Xz As Double = basePnt.X + xmf * m
                                        ' Neck widths convert through gmask and neck heights
                                        ' through m, so the symbol follows both scales.
                                        Dim widthDown As Double = 0.5 * gmask
                                        Dim widthUp As Double = 0.3 * gmask
                                        Dim p_down As Double = 0.4 * m
                                        Dim p_up As Double = 0.16 * m


                                        Dim heigthh As Double = (hm.H1.H) * m
                                        'тнутренний цикл
                                        gr.DrawLine(pen, New Point(Xz - widthDown, basePnt.Y - Y1 * m), New Point(Xz - widthDown, basePnt.Y - heigthh + p_down + p_up))
                                        gr.DrawLine(pen, New Point(Xz + widthDown, basePnt.Y - Y1 * m), New Point(Xz + widthDown, basePnt.Y - heigthh + p_down + p_up))

                                        ' The arcs narrow the neck from widthDown to widthUp over
                                        ' a height of p_up.
                                        Dim Cdist As Double = Math.Abs(widthDown - widthUp)

                                        Dim r2f1 As New Rectangle(New Point(Xz - widthDown, basePnt.Y - heigthh + p_down), New Size(2 * Cdist, 2 * p_up)) ' рисуем овал в начале и конце
                                        Dim r3f1 As New Rectangle(New Point(Xz + widthDown - 2 * Cdist, basePnt.Y - heigthh + p_down), New Size(2 * Cdist, 2 * p_up))
                                        gr.DrawArc(pen, r2f1, 180, 90)
                                        gr.DrawArc(pen, r3f1, 0, -90)
                                        Dim p_lineH As Double = 0.03 * m
                                        ' A double line, p_lineH apart, closes the wide lower part
                                        ' of the neck.
                                        gr.DrawLine(pen, New Point(Xz - widthDown, basePnt.Y - heigthh + p_down + p_up), New Point(Xz + widthDown, basePnt.Y - heigthh + p_down + p_up))
                                        gr.DrawLine(pen, New Point(Xz - widthDown, basePnt.Y - heigthh + p_down + p_up - p_lineH), New Point(Xz + widthDown, basePnt.Y - heigthh + p_down + p_up - p_lineH))

                                        ' The narrow upper shaft runs from the ground down p_down
                                        ' pixels and is closed at its bottom.
                                        gr.DrawLine(pen, New Point(Xz - widthUp, basePnt.Y - heigthh), New Point(Xz - widthUp, basePnt.Y - heigthh + p_down))
                                        gr.DrawLine(pen, New Point(Xz + widthUp, basePnt.Y - heigthh), New Point(Xz + widthUp, basePnt.Y - heigthh + p_down))
                                        gr.DrawLine(pen, New Point(Xz - widthUp, basePnt.Y - heigthh + p_down), New Point(Xz + widthUp, basePnt.Y - heigthh + p_down))


                                        Dim p_up_loj As Double = 0.25 * m
                                        Dim p_up_dist As Double = 0.12 * gmask
                                        Dim p_up_sm As Double = 0.055 * m
                                        Dim p_up_rast As Double = 0.055 * gmask

                                        ' Two horizontal stubs leave the right wall of the neck,
                                        ' p_up_sm above and below a common level, and then rise to
                                        ' the ground at two x positions p_up_rast either side of
                                        ' p_up_dist.
                                        gr.DrawLine(pen, New Point(Xz + widthDown, basePnt.Y - heigthh + p_down + p_up + p_up_loj - p_up_sm), New Point(Xz + widthDown + p_up_dist - p_up_rast, basePnt.Y - heigthh + p_down + p_up + p_up_loj - p_up_sm))
                                        gr.DrawLine(pen, New Point(Xz + widthDown, basePnt.Y - heigthh + p_down + p_up + p_up_loj + p_up_sm), New Point(Xz + widthDown + p_up_dist + p_up_rast, basePnt.Y - heigthh + p_down + p_up + p_up_loj + p_up_sm))

                                        gr.DrawLine(pen, New Point(Xz + widthDown + p_up_dist - p_up_rast, basePnt.Y - heigthh + p_down + p_up + p_up_loj - p_up_sm), New Point(Xz + widthDown + p_up_dist - p_up_rast, basePnt.Y - heigthh))
                                        gr.DrawLine(pen, New Point(Xz + widthDown + p_up_dist + p_up_rast, basePnt.Y - heigthh + p_down + p_up + p_up_loj + p_up_sm), New Point(Xz + widthDown + p_up_dist + p_up_rast, basePnt.Y - heigthh))
                                    End If
                                Next
                            Else
                                ' The thin zero-floor line is drawn ZeroPol metres above the lower
                                ' pipe edge.
                                If ZeroPol > 0 Then
                                    gr.DrawLine(opisPen, New Point(Xtel1, basePnt.Y - (Y1 + ZeroPol) * m), New Point(Xtel2, basePnt.Y - (Y2 + ZeroPol) * m))
                                End If

                                gp.StartFigure()
                                gp.AddLine(New Point(Xtel1, basePnt.Y - Y1 * m), New Point(Xtel2, basePnt.Y - Y2 * m))
                                gp.StartFigure()
                                ' Here the second line is 2 * Dkvadr pixels above the first, so Y1
                                ' is the pipe's lower edge. In the tank branch, by contrast, the
                                ' body extends below Y1.
                                gp.AddLine(New Point(Xtel1, basePnt.Y - Y1 * m - 2 * Dkvadr), New Point(Xtel2, basePnt.Y - Y2 * m - 2 * Dkvadr))

                                If ZeroPol > 0 Then
                                    gr.DrawLine(opisPen, New Point(Xtel1, basePnt.Y - (Y1 - ZeroPol) * m - 2 * Dkvadr), New Point(Xtel2, basePnt.Y - (Y2 - ZeroPol) * m - 2 * Dkvadr))
                                End If
                            End If
                        End If

                        ' The casing is drawn with the foreground colour at width 2, and the pen
                        ' is then reset. Xtel1/Xtel2 are passed, so a drawn tank limits the
                        ' casing.
                        If .prFut IsNot Nothing Then
                            If .prFut.GetDF > 0 Then
                                SetPen(Fore_BW_Color(), 2)
                                Draw_futlar(Trubs(C), Dkvadr, d, gmask, m, gr, basePnt, Xtel1, Xtel2, DD2, DD1, global_BlackPen, False)
                                SetPen(ColCol, 1)
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    If CTypeObj = "Сеть электроснабжения от 110 кВ" Then
                        ' In this branch Y1 and Y2 are still pixel rows. The box rises 2 * Dkvadr
                        ' pixels above the axis, and its four lines are added as one connected
                        ' sequence.
                        Dim One As Point = New Point(Xn, Y1 - 2 * Dkvadr)
                        Dim Three As Point = New Point(Xk, Y2 - 2 * Dkvadr)
                        Dim One_ As Point = New Point(Xn, Y1)
                        Dim Three_ As Point = New Point(Xk, Y2)
                        gp.AddLine(Three_, One_)
                        gp.AddLine(One_, One)
                        gp.AddLine(One, Three)
                        gp.AddLine(Three, Three_)
                        SetPen(Fore_BW_Color, ProjectWithPen)

                        Draw_futlar(Trubs(C), Dkvadr, d, gmask, m, gr, basePnt, Xn, Xk, DD2, DD1, global_BlackPen, False)
                        SetPen(ColCol, 1)

                    Else
                        'Мой измененный кусок
                        If .LV_Trb IsNot Nothing Then
                            ' The left riser is stretched from the previous segment's end
                            ' elevation to this segment's start elevation. If there is no previous
                            ' segment, its top elevation is passed to StdVal_SetHval with HStartEx
                            ' instead.
                            .LV_Trb.AXE.base.H1.H = .AXE.H1.H
                            If .GetPrevTrb(1) IsNot Nothing Then
                                .LV_Trb.AXE.H1.H = .GetPrevTrb(1).AXE.base.H1.H
                            Else
                                If .LV_Trb.AXE IsNot Nothing AndAlso .LV_Trb.AXE.H1 IsNot Nothing Then
                                    StdVal_SetHval(HStartEx, .LV_Trb.AXE.H1.H, True, True)
                                End If
                            End If
                        End If


                        If .RV_Trb IsNot Nothing Then
                            ' The right riser mirrors the left one, reaching the next segment's
                            ' start elevation or calling StdVal_SetHval with HEndEx.
                            .RV_Trb.AXE.H1.H = .AXE.base.H1.H
                            If .GetNextTrb(1) IsNot Nothing Then
                                .RV_Trb.AXE.base.H1.H = .GetNextTrb(1).AXE.H1.H
                            Else
                                If .RV_Trb.AXE.base IsNot Nothing AndAlso .RV_Trb.AXE.base.H1 IsNot Nothing Then
                                    StdVal_SetHval(HEndEx, .RV_Trb.AXE.base.H1.H, True, True)
                                End If
                            End If
                        End If
                        'РИСОВАНИЕ ФУТЛЯРА
                        'Контуры труб
                        Dim p1, p2, leftbase1, leftbase2, rightbase1, rightbase2, dp1g, dp1v As Point


                        ' For these types the pipe is centred on the axis, reaching Dkvadr pixels
                        ' above and below it.
                        leftbase1 = New Point(Xn, Y1 - Dkvadr)
                        leftbase2 = New Point(Xn, Y1 + Dkvadr)
                        rightbase1 = New Point(Xk, Y2 - Dkvadr)
                        rightbase2 = New Point(Xk, Y2 + Dkvadr)

                        'Вырисовываем нормальные линии трубы и абюсы , касательные пороха
                        calc_data_for_vertical_Truba_Left(Trubs(C), gmask, basePnt, Xn, m, leftbase1, leftbase2, gp)
                        ' The last argument tells the helper whether this is the final segment.
                        calc_data_for_vertical_Truba_Right(Trubs(C), gmask, basePnt, Xk, m, rightbase1, rightbase2, gp, C = (Trubs.Count - 1))

                        'Рисаем ВСТАВКИ (ФУТЛЯР)
                        p1 = New Point(Xn, Y1 - DDFutL)
                        p2 = New Point(Xn, Y1 + DDFutL)
                        dp1v = New Point(Xk, Y2 - DDFutL)
                        dp1g = New Point(Xk, Y2 + DDFutL)

                        ' Chambers get neither pipe lines nor the heating casing; their outline is
                        ' drawn further down.
                        If Not .IsKamera Then


                            If .ShowPipe Then
                                gp.StartFigure()
                                gp.AddLine(leftbase1, rightbase1)
                                gp.StartFigure()
                                gp.AddLine(leftbase2, rightbase2)


                            End If

                            ' The heating casing is drawn directly as a rectangle, and only when
                            ' its diameter is positive.
                            If CTypeObj = "Теплосеть" Then 'И нарисуем футляр специально!!!!!
                                If DDFutL > 0 Then
                                    SetPen(Fore_BW_Color(), 2)
                                    gr.DrawLine(global_BlackPen, p1, dp1v)
                                    gr.DrawLine(global_BlackPen, p2, dp1g)
                                    gr.DrawLine(global_BlackPen, p1, p2)
                                    gr.DrawLine(global_BlackPen, dp1v, dp1g)
                                    SetPen(ColCol, ProjectWithPen)
                                End If
                            End If

                        End If

                        If CTypeObj <> "Теплосеть" Then
                            If .prFut IsNot Nothing Then
                                If .prFut.GetDF > 0 Then

                                    'Нарисуем первый маленький квадрат
                                    Dim x1, x2 As Double
                                    x1 = basePnt.X + Trubs(C).AXE.x * gmask
                                    x2 = basePnt.X + Trubs(C).AXE.base.x * gmask
                                    'Нарисуем нормальный футляр
                                    SetPen(Fore_BW_Color(), 2)
                                    ' x1 and x2 equal Xn and Xk, recomputed from the axis.
                                    Draw_futlar(Trubs(C), Dkvadr, d, gmask, m, gr, basePnt, x1, x2, DD2, DD1, global_BlackPen, False)
                                    SetPen(ColCol, ProjectWithPen)
                                End If
                            End If

                            If .prOboyma IsNot Nothing Then
                                If .prOboyma.GetDF > 0 Then
                                    Dim x1, x2 As Double
                                    x1 = basePnt.X + Trubs(C).AXE.x * gmask
                                    x2 = basePnt.X + Trubs(C).AXE.base.x * gmask
                                    'Нарисуем обойму
                                    SetPen(Fore_BW_Color(), 2)
                                    ' The casing helper is called once more, for prOboyma, with
                                    ' its final flag set to True.
                                    Draw_futlar(Trubs(C), Dkvadr, d, gmask, m, gr, basePnt, x1, x2, DD2, DD1, global_BlackPen, True)
                                    SetPen(ColCol, 1)
                                End If
                            End If
                        End If


                        If CTypeObj = "Теплосеть" And Not .IsKamera Then
                            ' The dash style must be restored before the end, because the same pen
                            ' strokes the shared path.
                            pen.DashStyle = Drawing2D.DashStyle.DashDot
                            gr.DrawLine(pen, New Point(Xn, Y1), New Point(Xk, Y2))
                            'Палки
                            If .LV_Trb IsNot Nothing Then
                                ' The riser tick marks run between the elevations just
                                ' synchronised above.
                                gr.DrawLine(pen, New Point(Xn, basePnt.Y - .LV_Trb.AXE.H1.H * m), New Point(Xn, basePnt.Y - .LV_Trb.AXE.base.H1.H * m))
                            End If

                            If .RV_Trb IsNot Nothing Then
                                gr.DrawLine(pen, New Point(Xk, basePnt.Y - .RV_Trb.AXE.H1.H * m), New Point(Xk, basePnt.Y - .RV_Trb.AXE.base.H1.H * m))
                            End If
                            pen.DashStyle = Drawing2D.DashStyle.Solid

                        End If
                    End If
                End If

                'RIDBR
                If CTypeObj = "Газопровод" Or CTypeObj = "Сеть электроснабжения от 110 кВ" Or CTypeObj = "Телефонная канализация" Or CTypeObj = "Кабельная канализация" Then
                    'Получим данные с подушкой
                    Dim DFUT As Double = 0
                    ' dfutReal is the thickness passed to the bedding drawing. By default it is
                    ' DD. For the 110 kV line it is the casing radius minus DD, or 0 without a
                    ' casing; for example, DF 400 with DD 0.1 gives 0.1. For gas, a casing
                    ' replaces it with the casing radius.
                    Dim dfutReal As Double = DD

                    If .prFut IsNot Nothing Then
                        DFUT = .prFut.GetDF / 2000
                    End If

                    If CTypeObj = "Сеть электроснабжения от 110 кВ" Then
                        If DFUT > 0 Then
                            If DFUT > 0 Then
                                dfutReal = DFUT - dfutReal
                            End If
                        Else
                            dfutReal = 0
                        End If
                    End If
                    If CTypeObj = "Газопровод" Then
                        If DFUT > 0 Then
                            dfutReal = DFUT
                        End If
                    End If


                    Dim podPlit As Double = 0
                    If .Plita IsNot Nothing Then
                        ' HP is in millimetres, so the slab height is in metres.
                        podPlit = .Plita.HP / 1000
                    End If

                    Dim psL As Double = .AXE.x
                    Dim psR As Double = .AXE.base.x
                    Dim psHL As Double = .AXE.H1.H
                    Dim psHR As Double = .AXE.base.H1.H

                    If CTypeObj = "Телефонная канализация" Or CTypeObj = "Кабельная канализация" Then
                        ' For telephone and cable lines the thickness is the full pipe diameter.
                        ' The bedding ends are trimmed to the well walls, just as the pipe was.
                        dfutReal = 2 * DD

                        'Двигаем в сторону домов рабочие точки!
                        psL += DD1
                        psR -= DD2

                        psHL = .AXE.pGetCurrentH(.AXE.x + DD1, False).H1.H
                        psHR = .AXE.pGetCurrentH(.AXE.base.x - DD2, False).H1.H
                    End If
                    Pictute_draw_podsypka(gr, psL, psR, .AXE, dfutReal, basePnt, m, .Podsypka / 1000, podPlit, psHL, psHR, 30, HatchStyle.Percent30, False)

                End If

                'Teploset
                If CTypeObj = "Теплосеть" Or IsKLL Then
                    If Not .IsKamera Then
                        'Нарисуем настоящую траншею
                        Dim proPolHigth As Double = 0
                        Dim proPolLow As Double = 0


                        'Проверим, показывали ли в пре- феве высоту
                        Dim axef As piket
                        Dim kannf As piket

                        ' axef follows the pipe axis unless K_FREEZE_ is nonzero. In that case its
                        ' end elevations come from kanalAXE and kannPr is set.
                        axef = .AXE.Copy(False)

                        kannf = .AXE.Copy(False)
                        Dim kannPr As Boolean = False

                        If .K_FREEZE_ <> 0 Then
                            axef.H1 = .kanalAXE.H1
                            axef.base.H1 = .kanalAXE.base.H1
                            kannPr = True

                        End If

                        Dim secSt As psm_Universal_Sec = .prSecSt
                        Dim prSH As Double = 0
                        ' For example, Niz 100, Verh 200 and GetMaxDia 500 give a section height
                        ' of 0.8.
                        If secSt IsNot Nothing Then
                            'Вычислим высоту
                            prSH = (secSt.Niz + secSt.Verh + secSt.GetMaxDia) / 1000
                        End If

                        ' Start and end sections are used when both exist. Otherwise prdefSec
                        ' serves as both. If prdefSec is also Nothing, no section is drawn.
                        If Not .prSecSt Is Nothing And Not .prSecEn Is Nothing Then
                            Dim proPolLowt, proPolHight As Double
                            ' The channel floor elevation at the start (False) and at the end
                            ' (True), each from its own section.
                            proPolLowt = Trubs(C).GetOtmPolaKanala(False, secSt)
                            proPolHight = Trubs(C).GetOtmPolaKanala(True, .prSecEn)

                            Picture_Draw_Specif_Teploset(gr, Xn, Xk, axef, DD, basePnt, m, .prSecSt, .prSecEn, proPolHigth, proPolLow, .DHLeft, .DHRight, kannPr, kannf, proPolLowt, proPolHight, prSH, Nothing, Trubs(C).DrawDia)
                        Else
                            If (.prSecSt Is Nothing Or .prSecEn Is Nothing) And prdefSec IsNot Nothing Then
                                Dim proPolLowt, proPolHight As Double
                                proPolLowt = Trubs(C).GetOtmPolaKanala(False, prdefSec)
                                proPolHight = Trubs(C).GetOtmPolaKanala(True, prdefSec)
                                Picture_Draw_Specif_Teploset(gr, Xn, Xk, axef, DD, basePnt, m, prdefSec, prdefSec, proPolHigth, proPolLow, .DHLeft, .DHRight, kannPr, kannf, proPolLowt, proPolHight, prSH, Nothing, Trubs(C).DrawDia)
                            End If
                        End If


                        '''''''''''ВЫЯСНИМ СКОЛЬКО УПАКОВЫВАЕТ В СЕБЯ ФУТЛЯР ТАК КАК ЕГО НАДО ВЫЧЕРЧИВАТЬ(H)
                        Dim futlarcount As Double = 0
                        Dim dfutReal As Double = DD
                        If .prFut IsNot Nothing Then
                            futlarcount = .prFut.DF / 2000
                        End If

                        'ПОДСЫПКА
                        Dim L_ As Double = .AXE.x
                        Dim R_ As Double = .AXE.base.x
                        ' Trench bottom elevations at the left and right ends.
                        Dim left_ As Double = psm_User.functions.psm_GetNizTranshei(Trubs(C), False, False, False)
                        Dim right_ As Double = psm_User.functions.psm_GetNizTranshei(Trubs(C), True, False, False)
                        Dim podPlit As Double = 0
                        If .Plita IsNot Nothing Then
                            podPlit = .Plita.HP / 1000
                        End If
                        Dim BETON As Double = .GetHBeton / 1000
                        Dim GRAVEL As Double = .GetHGravel / 1000
                        Dim PESOK As Double = .Podsypka / 1000

                        ' The layers stack upward from the trench bottom: sand first, gravel on
                        ' the sand, concrete on both. For example, with sand 0.1, gravel 0.15 and
                        ' concrete 0.2, the gravel starts 0.1 above the bottom and the concrete
                        ' 0.25 above it. Each layer is passed as a negative thickness with its own
                        ' hatch.
                        If BETON > 0 Then
                            Dim ZZ As Double = PESOK + GRAVEL
                            Pictute_draw_podsypka(gr, L_, R_, axef, -(BETON), basePnt, m, BETON, podPlit, left_ + ZZ, right_ + ZZ, 254, HatchStyle.Wave, False)

                        End If

                        If GRAVEL > 0 Then
                            Pictute_draw_podsypka(gr, L_, R_, axef, -(GRAVEL), basePnt, m, GRAVEL, podPlit, left_ + PESOK, right_ + PESOK, 7, HatchStyle.Shingle, True)
                        End If

                        If PESOK > 0 Then
                            Pictute_draw_podsypka(gr, L_, R_, axef, -(PESOK), basePnt, m, PESOK, podPlit, left_, right_, 30, HatchStyle.Percent30, True)
                        End If
                    Else
                        'Нарисуем контур камеры
                        SetPen(Fore_BW_Color(), 2)
                        ' The chamber is a rectangle from the bottom row ptKam.X up ptKam.Y
                        ' pixels.
                        gr.DrawLine(global_BlackPen, New PointF(Xn, ptKam.X), New PointF(Xn, ptKam.X - ptKam.Y))
                        gr.DrawLine(global_BlackPen, New PointF(Xn, ptKam.X - ptKam.Y), New PointF(Xk, ptKam.X - ptKam.Y))
                        gr.DrawLine(global_BlackPen, New PointF(Xk, ptKam.X), New PointF(Xk, ptKam.X - ptKam.Y))
                        gr.DrawLine(global_BlackPen, New PointF(Xk, ptKam.X), New PointF(Xn, ptKam.X))
                        ' The bedding lines sit below the chamber, at Podsypka and then at
                        ' Podsypka + Betonka millimetres.
                        If .Podsypka > 0 Then
                            gr.DrawLine(global_BlackPen, New PointF(Xn, ptKam.X + .Podsypka / 1000 * m), New PointF(Xk, ptKam.X + .Podsypka / 1000 * m))
                        End If
                        If .Betonka > 0 Then
                            gr.DrawLine(global_BlackPen, New PointF(Xn, ptKam.X + (.Podsypka + .Betonka) / 1000 * m), New PointF(Xk, ptKam.X + (.Podsypka + .Betonka) / 1000 * m))
                        End If
                        SetPen(ColCol, 1)
                    End If
                End If
            End With
        Next

        ' Every outline added to the path during the loop is stroked here in a single call, after
        ' which the path and pens are disposed.
        gr.DrawPath(pen, gp)
        gp.Dispose()
        pen.Dispose()
        opisPen.Dispose()
    End Sub

End Class

End Namespace
