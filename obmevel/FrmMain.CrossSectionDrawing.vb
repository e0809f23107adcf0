' Draws the cross-section of one pipe section onto a Graphics surface, working in drawing units
' obtained by dividing the stored dimensions by 1000, and diameters by 2000 to get radii. When
' SecType matches the cable-line literal, it draws only a 24 × 24 circle grid and returns.
' Otherwise it places the pipes left to right and stores each centre in gCentr. Every later stage
' reads those centres, together with gRmax, VerhTrub, W, BeginPshat and EndPshat, so the placement
' loop must run before anything else that uses them. After the pipes come the supports, the
' collector or slab, trench slopes, channel walls, waterproofing and foundation layers. Outside
' layout mode it then adds selection highlights and dimension lines.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_function_system

Partial Public Class FrmMain
    Inherits Form

    ''' <summary>
    ''' When maket is True, the caption is centred at the top, L_Spec receives the section name, and
    ''' the whole highlight and dimension block at the end is skipped. When it is False, the caption
    ''' goes at a fixed corner and the selection and dimension graphics are drawn.
    ''' </summary>
    Private Sub Picture_Draw_Sec_Trubs(ByVal gr As Graphics, ByVal sec As psm_uni_Sec.psm_Universal_Sec,
                                       ByVal maket As Boolean)

        'без подсчета и выделения
        Dim UserDeletePensCount As Integer = psm_Global.psm_Vars.CallDeletePensCount
        '=======================================================
        Dim strD As String = Replace(sec.Get_Sec_Specif("d="), "+", " + ")
        Dim StrSize1 As SizeF

        'ПОДПИСЬ рисунка
        If maket Then
            ' The text is measured with the same LMark.Font that draws it, so the centring is
            ' correct. For example, with WHSEC.X = 400 and a text width of 100, the caption starts
            ' at x = 150, y = 3.
            StrSize1 = gr.MeasureString(strD, LMark.Font)
            gr.DrawString(strD, LMark.Font, Fore_BW_Brush(), (WHSEC.X - StrSize1.Width) / 2, 3)
            ' L_Spec is updated only in layout mode; the normal view leaves its text untouched.
            L_Spec.Text = sec.Name
        Else
            ' The non-layout caption uses L_Spec.Font at a fixed position of 20, 20, so long texts
            ' are not centred.
            gr.DrawString(strD, L_Spec.Font, Fore_BW_Brush(), 20, 20)
        End If

        SetPen(Fore_BW_Color(), 2)

        ' This array is filled from GetArrayTrub. Index 0 is read without a check, so at least one
        ' pipe is needed past the cable-line branch, and every index up to uTCount - 1 must exist.
        Dim massTrub() As psm_uni_Sec.SecTruba

        ' gRmax starts as the index-1 diameter of the first pipe and gH as the index-0 diameter.
        ' Both become the maximum over all pipes and are later halved and scaled.
        Dim gRmax#, gH#

        ' VerhTrub is the top level used instead of 2 * gRmax whenever the section is a channel on
        ' supports (Log_KanOp).
        Dim VerhTrub#

        Dim dt As psm_uni_Sec.psm_Universal_Sec = sec

        'Число кругов по каждой стороне сетки кабельной линии (сетка 24 x 24)
        Dim kolKrug As Integer = 24

        'радиус круга сетки кабельной линии
        Dim r1# = 0.1

        Dim y%

        '**************************
        If dt.SecType = "Кабельная линия" Then


            ' The grid is kolKrug × kolKrug circles of radius r1 with centres spaced 2 * r1 = 0.2
            ' apart, so neighbours touch. The centres run from 0 to 4.6, which makes the grid span
            ' -0.1 to 4.7 on each axis.
            For i As Integer = 0 To kolKrug - 1
                For y = 0 To kolKrug - 1
                    _DrawEllipce(New psm_Kernel.piket(i * 2 * r1, y * 2 * r1, Nothing, Nothing, Nothing, Nothing, ""), r1, r1, 0, gr, 1, 0, False, 0, False)
                Next
            Next

            ' Leaving here skips pipe placement, all structure drawing and the selection and
            ' dimension block, so a cable-line section never shows highlights.
            Exit Sub

        End If
        '**************************

        'пока накладываем ограничение, если больше 6 труб в них, то справляться не будет 

        massTrub = dt.GetArrayTrub()

        'поиск максимальных диаметров труб
        'максимальный диаметр трубы
        gRmax = massTrub(0).trbD(1, False)
        'максимальная высота трубы
        gH = massTrub(0).trbD(0, False)
        '-----------------------------
        VerhTrub = dt.GetverhTRB()

        'поиск максимальных диаметров труб 
        'ЦИКЛ №2
        For i As Integer = 1 To sec.uTCount - 1
            ' The loop starts at 1 because index 0 already seeded both maxima. With diameters of
            ' 273, 530 and 426 on index 1, gRmax becomes 530.
            gRmax = Math.Max(gRmax, massTrub(i).trbD(1, False))
            gH = Math.Max(gH, massTrub(i).trbD(0, False))
        Next i

        ' Dividing by 2000 halves and scales in one step: 530 becomes 0.265, the largest radius in
        ' drawing units, which later gives the pipe band height 2 * gRmax.
        gRmax /= 2000 'половина наибольшего диаметра трубы
        gH /= 2000 '



        '******************************************************************
        'расстановка осей трубопроводов -пересчет расстояний
        '******************************************************************
        Dim CoorY_axe# = 0
        Dim Dlina#

        'левая точка отсчета
        Dim ShiftX# = massTrub(0).DIST_AXE.Left / 1000

        ' Pipes are placed left to right. ShiftX starts at the first pipe's DIST_AXE.Left and
        ' grows by each pipe's DIST_AXE.Right. With Left = 300 and Right = 600 on pipe 0, pipe 0
        ' sits at x = 0.3 and pipe 1 at x = 0.9.
        For Gt As Integer = 0 To sec.uTCount - 1

            ' For trench or ground sections, the centre height is the pipe's own index-1 radius,
            ' so its bottom rests on y = 0. Otherwise it is DIST_AXE.Bottom. IIf evaluates both
            ' branches before choosing.
            CoorY_axe = IIf(sec.Log_KanZapOrGrunt, massTrub(Gt).trbD(1, False) / 2000, massTrub(Gt).DIST_AXE.Bottom / 1000)

            ' The Log_Pov case overrides the height above, always using DIST_AXE.Bottom whatever
            ' Log_KanZapOrGrunt returned.
            If sec.Log_Pov() = True Then
                CoorY_axe = massTrub(Gt).DIST_AXE.Bottom / 1000
            End If

            ' The centre is written onto the pipe object itself. The support drawing, the slab
            ' position, the trench edge Loc_X, the highlights and the gap dimensions all read
            ' gCentr later.
            massTrub(Gt).gCentr = New psm_Kernel.piket(ShiftX, CoorY_axe, Nothing, Nothing, Nothing, Nothing, "")

            ' Dlina receives the right gap of each pipe in turn but is not read anywhere in this
            ' method.
            Dlina = massTrub(Gt).DIST.Right / 1000
            ShiftX += (massTrub(Gt).DIST_AXE.Right) / 1000


        Next Gt
        '******************************************************************

        '**********************************************************
        'РИСЕМ сами ТРУБЫ
        Dim PaintH As Boolean = False

        Dim WidthLenOpory#

        Dim Opt_H#

        Dim WidthOpory#

        Dim ListX#

        Dim Top#

        ' Pipes, supports and channel panels are drawn only for non-collector sections. Collectors
        ' get the round shell below instead.
        If sec.isKollektor = False Then

            For Num As Integer = 0 To sec.uTCount - 1

                ListX = massTrub(Num).gCentr.x

                ' The index-0 diameter is drawn as the inner circle. The next call draws trbD(1,
                ' True), and a third ring follows only when FUT_DIAMETR is positive.
                _DrawEllipce(massTrub(Num).gCentr, massTrub(Num).trbD(0, False) / 2000, massTrub(Num).trbD(0, False) / 2000, 0, gr, 0, 0, False, 0, maket) 'внутренняя труба рисуется
                _DrawEllipce(massTrub(Num).gCentr, massTrub(Num).trbD(1, True) / 2000, massTrub(Num).trbD(1, True) / 2000, 0, gr, 0, 0, False, 0, maket)

                '-----------------------------------
                'наружный диаметр исп. трубы (оболочки)
                If massTrub(Num).FUT_DIAMETR > 0 Then
                    ' PaintH stays True once any pipe has a FUT_DIAMETR. Later it suppresses both
                    ' the upper cushion line and the hatched foundation of the trench.
                    PaintH = True
                    _DrawEllipce(massTrub(Num).gCentr, massTrub(Num).trbD(1, False) / 2000, massTrub(Num).trbD(1, False) / 2000, 0, gr, 2, 0, False, 0, maket)
                End If
                '-----------------------------------

                'если имеется кан. панелью то или если это существующий коллектор
                If sec.Log_KanOp() Or sec.Log_Pov() Then

                    ' pW and pH are scaled here. WidthLenOpory may be raised to a minimum below
                    ' before it sizes the panel rectangle.
                    WidthLenOpory = massTrub(Num).OPORA.pW / 1000 'расстояние до опоры
                    Opt_H = massTrub(Num).OPORA.pH / 1000      'высота опоры



                    ' Pipes whose index-0 diameter exceeds 89 get two vertical support lines
                    ' reaching up to the pipe circle. Smaller ones get a pair of bracket outlines
                    ' instead.
                    If massTrub(Num).trbD(0, False) > 89 Then 'для трубы больше 89рисуем только круглую опору

                        WidthOpory = massTrub(Num).OPORA.oW / 2000
                        Top = massTrub(Num).gCentr.y
                        ' gPoV2 = r² − (oW/2)², the squared vertical distance from the centre to
                        ' where the lines x = centre ± oW/2 cross the circle. With r = 0.1 and
                        ' oW/2 = 0.06 it is 0.0064, so Top lies 0.08 below the centre.
                        Dim gPoV2 As Double = massTrub(Num).trbD(0, False) / 2000 * (massTrub(Num).trbD(0, False) / 2000) - massTrub(Num).OPORA.oW / 2000 * (massTrub(Num).OPORA.oW / 2000)

                        ' When oW/2 is not smaller than the radius, gPoV2 is not positive and Top
                        ' stays at the centre height, so the lines then start at the axis.
                        If gPoV2 > 0 Then Top = massTrub(Num).gCentr.y - Math.Sqrt(gPoV2)
                        '                   (x1,y1),          (x2,y2), (color - pen), gr, coordESC?
                        _DrawLine(ListX - WidthOpory, Top, massTrub(Num).gCentr.x - WidthOpory, Opt_H, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing)
                        _DrawLine(ListX + WidthOpory, Top, massTrub(Num).gCentr.x + WidthOpory, Opt_H, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing)
                    Else
                        'минимальная высота опоры
                        If WidthLenOpory < 0.126 Then WidthLenOpory = 0.126

                        ' Pipes over 57 get a 0.015 gap between the two bracket halves, split as
                        ' 0.0075 on each side of the axis. Smaller pipes get no gap.
                        Dim delta_x3# = IIf(massTrub(Num).trbD(0, False) > 57, 0.015, 0) '
                        ' oW / 2000 gives half the support width, so each bracket half extends
                        ' that far outward from the gap. Top is the support height plus oH.
                        WidthOpory = massTrub(Num).OPORA.oW / 2000
                        Top = Opt_H + massTrub(Num).OPORA.oH / 1000



                        ' The left bracket is an open outline made of a top edge, an inner
                        ' vertical from Top down to Opt_H, and a bottom edge at Opt_H.
                        _DrawLine(ListX - WidthOpory - delta_x3 / 2, Top,
                                     ListX - delta_x3 / 2, Top, Opt_H, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing)
                        _DrawLine(ListX - delta_x3 / 2, Top,
                                     ListX - delta_x3 / 2, Opt_H, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing)

                        _DrawLine(ListX - WidthOpory - delta_x3 / 2, Opt_H,
                                     ListX - delta_x3 / 2, Opt_H, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing)

                        ' The right bracket mirrors the left one about the axis, using + delta_x3
                        ' / 2 and + WidthOpory.
                        _DrawLine(ListX + WidthOpory + delta_x3 / 2, Top,
                                ListX + delta_x3 / 2, Top, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing) 'плита
                        _DrawLine(ListX + delta_x3 / 2, Top, ListX + delta_x3 / 2, Opt_H, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing) '

                        _DrawLine(ListX + WidthOpory + delta_x3 / 2, Opt_H, ListX + delta_x3 / 2, Opt_H, 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket, Nothing)

                    End If

                    If sec.Log_KanOp() Then   'рисование кан. панели
                        ' The panel rectangle is anchored at the pipe's x at ground level. Its
                        ' width is the clamped WidthLenOpory, never below 0.126, and its height is
                        ' the pipe's pH.
                        _DrawRect(New psm_Kernel.piket(ListX, 0, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(WidthLenOpory, massTrub(Num).OPORA.pH / 1000, Nothing, Nothing, Nothing, Nothing, ""), 0, gr, Nothing, False, maket)
                    End If



                End If 'End Если sec.Log_KanOp() = True
            Next Num '# конец рисования труб для сборного пр-ва ЖБИ

        Else 'if для коллектора Circle

            ' Only the round-collector case draws anything inside the collector branch; other
            ' collector shapes add nothing here.
            If sec.Log_Koll_Round() Then 'круглый коллектор

                ' rR is the outer radius and rR1 the inner radius, which is rR minus the wall
                ' thickness Kw. A 2000 diameter with Kw = 200 gives 1.0 and 0.8.
                Dim rR# = sec.GKanal.Koll_Diametr / 2000
                Dim rR1# = rR - CInt(sec.GKanal.Kw) / 1000

                ' The centre is placed at (rR, rR), so the outer circle touches both x = 0 and y =
                ' 0.
                Dim Centr1 As New psm_Kernel.piket(rR, rR, Nothing, Nothing, Nothing, Nothing, "")
                _DrawEllipce(Centr1, rR, rR, 0, gr, 2, 0, False, 0, maket)
                _DrawEllipce(Centr1, rR1, rR1, 0, gr, 2, 0, False, 0, maket)
                Dim hGrunt# = CInt(sec.GKanal.KHpol) / 1000

                ' This is the half-chord where a horizontal floor at height hGrunt above the inner
                ' bottom meets the inner circle. With rR1 = 0.8 and hGrunt = 0.2 it is √(0.64 −
                ' 0.36) ≈ 0.529. With hGrunt = 0 it is zero, giving a zero-length line.
                Dim Pt_Y# = Math.Sqrt(rR1 * rR1 - (rR1 - hGrunt) * (rR1 - hGrunt))
                Dim dYraz# = Math.Abs(rR - rR1)
                ' The inner bottom lies at dYraz, the wall thickness, above y = 0, so the floor
                ' line is drawn at the wall thickness plus KHpol.
                Dim DepthGrunt# = dYraz + CInt(sec.GKanal.KHpol) / 1000
                _DrawLine(rR - Pt_Y, DepthGrunt, rR + Pt_Y, DepthGrunt, 0, gr, Nothing, False, maket, Nothing)


            End If


        End If


        ' This slab branch uses massTrub(0), so it depends on the pipe placement above having run.
        If sec.Log_Pov() Then 'только что кетопорная поилиэтиленовая плита
            Dim Wid_Pov#
            'размер полиэтантоваой плиты
            Dim PoH() As Double, L1#

            ' The slab width comes from BlockFBS.w. The two heights are h2 (PoH(0)) and h1
            ' (PoH(1)), and both are stacked below y = 0.
            Wid_Pov = sec.BlockFBS.w / 1000
            PoH = {sec.BlockFBS.h2 / 1000, sec.BlockFBS.h1 / 1000}


            ' L1 is the first pipe's x plus half its DIST_AXE.Right, which lands midway towards
            ' the next axis. startX below treats L1 as the slab's centre.
            L1 = massTrub(0).gCentr.x + massTrub(0).DIST_AXE.Right / 2000
            ' The slab rectangle spans from y = −(h1 + h2) with the combined height, at L1 with
            ' width Wid_Pov.
            _DrawRect(New psm_Kernel.piket(L1, -PoH(0) - PoH(1), Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(Wid_Pov, PoH(0) + PoH(1), Nothing, Nothing, Nothing, Nothing, ""), 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket)


            ' kopPOV = tan(90° − StenUgol), the horizontal run per unit of depth for the sloped
            ' sides. StenUgol = 45 gives 1, and 60 gives about 0.577.
            Dim kopPOV# = IIf(sec.Log_Grunt Or sec.Log_Pov(), Math.Tan(Math.PI / 2 - dt.StenUgol * Math.PI / 180), 0)
            Dim startX# = L1 - Wid_Pov / 2

            Dim endY#, extraX#

            ' The slopes reach 0.1 below the slab bottom. With a total height of 0.5 and kopPOV =
            ' 1, each side flares out by extraX = 0.6.
            endY = PoH(0) + PoH(1) + 0.1
            extraX = Math.Abs(endY * kopPOV)

            ' The outline runs from the left top of the h1 level out along the left slope, across
            ' the bottom, and up the right slope. It then traces the slab's inner rectangle back
            ' to the start, and that closed path is both outlined and hatched.
            Dim GPoly As New psm_Kernel.piket(startX, -PoH(1), Nothing, Nothing, Nothing, Nothing, "")

            GPoly.Add(New psm_Kernel.piket(startX - extraX, -PoH(1), Nothing, Nothing, Nothing, Nothing, ""))
            GPoly.Add(New psm_Kernel.piket(startX, -endY, Nothing, Nothing, Nothing, Nothing, ""))

            GPoly.Add(New psm_Kernel.piket(startX + Wid_Pov, -endY, Nothing, Nothing, Nothing, Nothing, ""))

            GPoly.Add(New psm_Kernel.piket(startX + Wid_Pov + extraX, -PoH(1), Nothing, Nothing, Nothing, Nothing, ""))

            GPoly.Add(New psm_Kernel.piket(startX + Wid_Pov, -PoH(1), Nothing, Nothing, Nothing, Nothing, ""))
            GPoly.Add(New psm_Kernel.piket(startX + Wid_Pov, -PoH(1) - PoH(0), Nothing, Nothing, Nothing, Nothing, ""))
            GPoly.Add(New psm_Kernel.piket(startX, -PoH(1) - PoH(0), Nothing, Nothing, Nothing, Nothing, ""))

            '**********
            _DrawPolyLine(GPoly, 0, gr, True, False, maket, 1)
            _DrawStrihovkaPolygon(GPoly, Drawing2D.HatchStyle.SmallConfetti, gr, 0, False, maket)

        End If


        ' W is the channel width used by every later wall, foundation and dimension. It is
        ' replaced by the inner width InW only when isVisInW is set and the section has any
        ' channel.
        Dim W# = sec.GetKanW(0) / 1000

        If (sec.GKanal.isVisInW = True) And sec.Log_AnyKanal Then W = sec.GKanal.InW / 1000

        ' Frasst is the depth below the pipes and Fvers the clearance above them, both scaled by
        ' 1/1000. They set the trench band heights.
        Dim Frasst# = sec.Fniz() / 1000

        Dim Fvers# = sec.Fverh(False) / 1000

        'КОЛЛЕКТОРНЫЙ ТРОТУАР
        '_________________

        If sec.Log_KanZapOrGrunt And sec.isKollektor = False Then 'КОЛЛЕКТОРНЫЙ ТРОТУАР при подземной прокладке

            'Полка и фундамент
            Dim kop_grunt# = IIf(sec.Log_Grunt(), Math.Tan(Math.PI / 2 - dt.StenUgol * Math.PI / 180), 0)

            ' There are three stacked trench bands: Frasst below y = 0, the pipe band 2 * gRmax +
            ' Fvers, and a further 1.1 * gRmax.
            Dim gLevel() As Double = {Frasst, 2 * gRmax + Fvers, 1.1 * gRmax}
            ' Left edges move out by the cumulative band height times kop_grunt. With kop_grunt =
            ' 1 and bands 0.1, 0.7 and 0.33, they are 0, −0.1, −0.8 and −1.13.
            Dim gStartXB() As Double     'массив левых и правых координат полок
            ' Pipe 0's x equals its own DIST_AXE.Left / 1000, so Loc_X works out to 0 and the
            ' trench starts at the drawing origin.
            Dim Loc_X As Double = massTrub(0).gCentr.x - massTrub(0).DIST_AXE.Left / 1000 'при кан. панели x1=loc_x-(r-rKP))
            Dim gShift_b As Double = W 'ширина канала

            gStartXB = New Double(0 To 3) {
                Loc_X,
                Loc_X - gLevel(0) * kop_grunt,
                Loc_X - (gLevel(0) + gLevel(1)) * kop_grunt,
                Loc_X - (gLevel(0) + gLevel(1) + gLevel(2)) * kop_grunt
            }

            ' The right edges mirror the left edges from the channel width. With W = 2 and the
            ' same bands, they are 2, 2.1, 2.8 and 3.13. When kop_grunt is 0, all of them collapse
            ' to 0 and W.
            Dim gShift_L() As Double = {gShift_b,
                gShift_b + gLevel(0) * kop_grunt,
                gShift_b + (gLevel(0) + gLevel(1)) * kop_grunt,
                gShift_b + (gLevel(0) + gLevel(1) + gLevel(2)) * kop_grunt
            }

            ' glev holds the y of each edge level: the base at −Frasst, ground at 0, and the tops
            ' of the second and third bands.
            Dim glev() As Double = {-gLevel(0), 0, gLevel(1), gLevel(1) + gLevel(2)}
            '                 (x1,y1),          (x2,y2), (color - pen), gr, coordESC?
            _DrawLine(gStartXB(0), glev(0), gShift_L(0), glev(0), 0, gr, Nothing, False, maket, Nothing) 'плита
            ' The upper cushion line at y = 0 is skipped whenever any pipe has a shell diameter
            ' (PaintH).
            If PaintH = False Then _DrawLine(gStartXB(1), glev(1), gShift_L(1), glev(1), 0, gr, Nothing, False, maket, Nothing) 'рисуем верхнюю подушку

            If sec.Log_Grunt() Then

                ' Three pairs of slope lines all meet at the outermost level-3 points. They start
                ' at the base level y from edge offsets 0, 1 and 2, fanning out the trench walls.
                _DrawLine(gStartXB(0), glev(0), gStartXB(3), glev(3), 0, gr, Nothing, False, maket, Nothing) 'левая наклонная
                _DrawLine(gShift_L(0), glev(0), gShift_L(3), glev(3), 0, gr, Nothing, False, maket, Nothing) 'правая наклонная

                _DrawLine(gStartXB(1), glev(0), gStartXB(3), glev(3), 0, gr, Nothing, False, maket, Nothing) 'левая наклонная
                _DrawLine(gShift_L(1), glev(0), gShift_L(3), glev(3), 0, gr, Nothing, False, maket, Nothing) 'правая наклонная

                _DrawLine(gStartXB(2), glev(0), gStartXB(3), glev(3), 0, gr, Nothing, False, maket, Nothing) 'левая наклонная
                _DrawLine(gShift_L(2), glev(0), gShift_L(3), glev(3), 0, gr, Nothing, False, maket, Nothing) 'правая наклонная

                ' The horizontal line at gLevel(1) spans between the band-2 edges. It marks the
                ' top of the pipe band between the sloped walls.
                _DrawLine(gStartXB(2), gLevel(1), gShift_L(2), gLevel(1), 0, gr, Nothing, False, maket, Nothing)


            End If

            'фундамент
            If PaintH = False Then

                ' The foundation outline runs base-left, ground-left, ground-right, base-right,
                ' forming a trapezoid when kop_grunt is non-zero.
                Dim PlGrunt As New psm_Kernel.piket(gStartXB(0), glev(0), Nothing, Nothing, Nothing, Nothing, "")

                PlGrunt.Add(New psm_Kernel.piket(gStartXB(1), glev(1), Nothing, Nothing, Nothing, Nothing, ""))
                PlGrunt.Add(New psm_Kernel.piket(gShift_L(1), glev(1), Nothing, Nothing, Nothing, Nothing, ""))

                PlGrunt.Add(New psm_Kernel.piket(gShift_L(0), glev(0), Nothing, Nothing, Nothing, Nothing, ""))

                ' When KHpol is 0, the outline continues from the base-right corner. It adds an
                ' inward step of Osnovanie.w and drops by Osnovanie.h, giving a footing notch of
                ' that size at each end.
                If CInt(dt.GKanal.KHpol) = 0 Then  'сечение без грунта

                    Dim x_kan# = dt.Osnovanie.w / 1000
                    'высота канала
                    Dim y_kan# = dt.Osnovanie.h / 1000

                    PlGrunt.Add(New psm_Kernel.piket(gShift_L(0) - x_kan, glev(0), Nothing, Nothing, Nothing, Nothing, ""))
                    PlGrunt.Add(New psm_Kernel.piket(gShift_L(0) - x_kan, glev(0) - y_kan, Nothing, Nothing, Nothing, Nothing, ""))
                    PlGrunt.Add(New psm_Kernel.piket(gStartXB(0) + x_kan, glev(0) - y_kan, Nothing, Nothing, Nothing, Nothing, ""))
                    PlGrunt.Add(New psm_Kernel.piket(gStartXB(0) + x_kan, glev(0), Nothing, Nothing, Nothing, Nothing, ""))

                End If
                ' The hatch is applied to the assembled point list, with or without the notch, and
                ' no separate outline is drawn for it.
                _DrawStrihovkaPolygon(PlGrunt, Drawing2D.HatchStyle.SmallConfetti, gr, 0, False, maket)

            End If

        End If


        '***************************************************
        'высоты над трубой  ПОЛ/ПОТОЛОК
        'расстояние до последней трубы
        Dim BeginPshat# = IIf(sec.Log_KanOp(), 0, -dt.Fniz() / 1000)
        'верх полки для кан. панелей
        Dim EndPshat# = IIf(sec.Log_KanOp(), VerhTrub + dt.Fverh(False) / 1000, 2 * gRmax + dt.Fverh(False) / 1000)
        'если есть воздуш. кан. или коллектор

        'ВОЗДУШНЫЙ КАН

        '******************************

        If sec.Log_AnyKanal Then
            ' eHvall is the inner channel height from BeginPshat to EndPshat. It becomes the
            ' waterproofing height when HiGidro is 0.
            Dim eHvall# 'потолка "верх" в воздуш. канале
            eHvall = EndPshat - BeginPshat

            ' Hbok raises the wall tops by h1 − h0 only when h0 is positive. For example, h0 = 100
            ' and h1 = 300 give 0.2. Otherwise the walls stop at EndPshat.
            Dim Hbok# = IIf(dt.GKanal.kHPER.h0 > 0, (dt.GKanal.kHPER.h1 - dt.GKanal.kHPER.h0) / 1000, 0)

            ' The wall polygon traces the inner floor, the right inner wall, out by Kw, down to
            ' the underside of the KHpol floor, across to −Kw, up the left outer face and back in.
            ' The last point repeats the first, so the outline closes.
            Dim gP As New psm_Kernel.piket(0, BeginPshat, Nothing, Nothing, Nothing, Nothing, "")

            gP.Add(New psm_Kernel.piket(W, BeginPshat, Nothing, Nothing, Nothing, Nothing, ""))
            gP.Add(New psm_Kernel.piket(W, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
            gP.Add(New psm_Kernel.piket(W + dt.GKanal.Kw / 1000, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
            gP.Add(New psm_Kernel.piket(W + dt.GKanal.Kw / 1000, BeginPshat - dt.GKanal.KHpol / 1000, Nothing, Nothing, Nothing, Nothing, ""))
            gP.Add(New psm_Kernel.piket(-dt.GKanal.Kw / 1000, BeginPshat - dt.GKanal.KHpol / 1000, Nothing, Nothing, Nothing, Nothing, ""))
            gP.Add(New psm_Kernel.piket(-dt.GKanal.Kw / 1000, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))

            gP.Add(New psm_Kernel.piket(0, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
            gP.Add(New psm_Kernel.piket(0, BeginPshat, Nothing, Nothing, Nothing, Nothing, ""))

            ' The walls are hatched first and outlined afterwards, so the outline stays visible on
            ' top of the hatch.
            _DrawStrihovkaPolygon(gP, Drawing2D.HatchStyle.BackwardDiagonal, gr, 0, False, maket)

            ' контуры воздушного канала
            _DrawPolyLine(gP, 0, gr, False, False, maket, 1)



            '*******************************
            '!---- КХПХ
            If dt.GKanal.kHPER.h0 > 0 Then

                'контуры трапеции воздушного канала
                Dim gkxpx As New psm_Kernel.piket(W / 2 - dt.GKanal.kHPER.w0 / 2000, EndPshat, Nothing, Nothing, Nothing, Nothing, "")
                ' The stepped cover is symmetric about W / 2. It is w0 wide from EndPshat to
                ' EndPshat + Hbok, then w1 wide up to EndPshat + h1. With w0 = 1000, w1 = 1200 and
                ' h1 = 300, it steps from 1.0 to 1.2 at height +0.2.
                gkxpx.Add(New psm_Kernel.piket(W / 2 - dt.GKanal.kHPER.w0 / 2000, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
                gkxpx.Add(New psm_Kernel.piket(W / 2 - dt.GKanal.kHPER.w1 / 2000, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
                gkxpx.Add(New psm_Kernel.piket(W / 2 - dt.GKanal.kHPER.w1 / 2000, EndPshat + dt.GKanal.kHPER.h1 / 1000, Nothing, Nothing, Nothing, Nothing, ""))
                gkxpx.Add(New psm_Kernel.piket(W / 2 + dt.GKanal.kHPER.w1 / 2000, EndPshat + dt.GKanal.kHPER.h1 / 1000, Nothing, Nothing, Nothing, Nothing, ""))
                gkxpx.Add(New psm_Kernel.piket(W / 2 + dt.GKanal.kHPER.w1 / 2000, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
                gkxpx.Add(New psm_Kernel.piket(W / 2 + dt.GKanal.kHPER.w0 / 2000, EndPshat + Hbok, Nothing, Nothing, Nothing, Nothing, ""))
                gkxpx.Add(New psm_Kernel.piket(W / 2 + dt.GKanal.kHPER.w0 / 2000, EndPshat, Nothing, Nothing, Nothing, Nothing, ""))
                ' The first point is appended again so the polyline closes on its starting corner.
                gkxpx.Add(New psm_Kernel.piket(gkxpx.x, gkxpx.y, Nothing, Nothing, Nothing, Nothing, ""))
                _DrawPolyLine(gkxpx, 0, gr, False, False, maket, 1)

                ' The fill is drawn only when RegionFillPlit is True; the outline above is drawn
                ' regardless.
                If RegionFillPlit = True Then
                    _Draw_fill_region(gkxpx, gr, False, Color.Red, 100)
                End If


            Else 'if (KHper.h0 > 0)
                'прямоугольник воздушного канала
                _DrawRect(New psm_Kernel.piket(W / 2, EndPshat, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(dt.GKanal.kHPER.w1 / 1000, dt.GKanal.kHPER.h1 / 1000, Nothing, Nothing, Nothing, Nothing, ""), 0, gr, psm_Global.psm_Vars.global_BlackPen, False, maket)

                'заливка
                If RegionFillPlit = True Then
                    ' The filled rectangle reuses the same position and size as the outline above,
                    ' so the two coincide.
                    _DrawFillRect(New psm_Kernel.piket(W / 2, EndPshat, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(dt.GKanal.kHPER.w1 / 1000, dt.GKanal.kHPER.h1 / 1000, Nothing, Nothing, Nothing, Nothing, ""), 1, gr, 100, False, False)
                End If

            End If 'If (KHper.h0 > 0) 


            '*****************************************************
            'ГИДРОИЗОЛ-эзаполнение многослойной стены
            '*****************************************************
            Dim Hizol_Width# = IIf(dt.GKanal.HiGidro = 0, eHvall + dt.GKanal.KHpol / 1000, (dt.GKanal.HiGidro / 1000))
            ' When HiGidro is 0, the waterproofing reaches down the whole inner height plus the
            ' floor thickness. Otherwise it reaches down HiGidro scaled by 1/1000.
            Dim kopwP# = dt.GKanal.Kw / 1000
            ' высота заполнения гидроизолом КХПХ
            Dim kopHP# = dt.GKanal.kHPER.h1 / 1000
            'верхняя часть
            Dim GPizol As New psm_Kernel.piket(-dt.GKanal.Kw / 1000, EndPshat + kopHP, Nothing, Nothing, Nothing, Nothing, "")
            ' The waterproofing is a 0.03-thick band hugging the outer faces of both walls. It
            ' rises 0.03 above the cover top at the edges and 0.06 at the centre, then returns
            ' along the inner contour 0.03 lower.
            GPizol.Add(New psm_Kernel.piket(GPizol.x, EndPshat - Hizol_Width, Nothing, Nothing, Nothing, Nothing, ""))
            GPizol.Add(New psm_Kernel.piket(GPizol.x - 0.03, EndPshat - Hizol_Width, Nothing, Nothing, Nothing, Nothing, ""))
            GPizol.Add(New psm_Kernel.piket(GPizol.x - 0.03, EndPshat + kopHP + 0.03, Nothing, Nothing, Nothing, Nothing, ""))
            'верхняя часть сверху
            GPizol.Add(New psm_Kernel.piket(W / 2, EndPshat + kopHP + 0.06, Nothing, Nothing, Nothing, Nothing, ""))
            'верхняя часть сверху
            GPizol.Add(New psm_Kernel.piket(W + kopwP + 0.03, EndPshat + kopHP + 0.03, Nothing, Nothing, Nothing, Nothing, ""))


            GPizol.Add(New psm_Kernel.piket(W + kopwP + 0.03, EndPshat - Hizol_Width, Nothing, Nothing, Nothing, Nothing, ""))
            GPizol.Add(New psm_Kernel.piket(W + kopwP, EndPshat - Hizol_Width, Nothing, Nothing, Nothing, Nothing, ""))
            GPizol.Add(New psm_Kernel.piket(W + kopwP, EndPshat + kopHP, Nothing, Nothing, Nothing, Nothing, ""))
            GPizol.Add(New psm_Kernel.piket(W / 2, EndPshat + kopHP + 0.03, Nothing, Nothing, Nothing, Nothing, ""))
            GPizol.Add(New psm_Kernel.piket(GPizol.x, EndPshat + kopHP, Nothing, Nothing, Nothing, Nothing, ""))

            ' The band is drawn and hatched only when GidroYesNo equals the literal compared here;
            ' otherwise the polygon built above is discarded.
            If (dt.GKanal.GidroYesNo = "Да") Then
                _DrawPolyLine(GPizol, 0, gr, False, False, maket, 1)
                'гидроизол ,пока рисуется для ПГС под плиту
                _DrawStrihovkaPolygon(GPizol, Drawing2D.HatchStyle.Wave, gr, 0, False, maket)
            End If

        End If 'if sec.log_AnyKanal


        'не существующий канал и есть основание
        Dim GllKX As Boolean = Not Str_FindSubStr(dt.GKanal.secStatus, "Существующий", True, 0) And dt.Osnovanie.gH > 0 And Not sec.Log_Pov()

        '
        '****************
        ' новый ГРУНТ 2015
        '****************
        '*****************

        Dim y_strihot# 'поиск отметки по оси y для разрисовки штриховки

        ' are_Fundament is assigned only in the channel-without-floor branch and is not read
        ' afterwards in this method.
        Dim are_Fundament# 'расстояние до фундамента оси У выхода трубопроводов в плане
        Dim sHgr# 'выступ крайнего фундамента по оси x


        ' Foundation layers are drawn only when GllKX holds and the section is not a collector.
        If GllKX And Not sec.isKollektor Then

            ' Up to three layers are stacked downward: Osnovanie.h, hCh and hpesok. Each has its
            ' own colour and hatch style, paired by index in the two arrays below.
            Dim Ph() As Double = {CInt(dt.Osnovanie.h) / 1000, dt.Osnovanie.hCh / 1000, dt.Osnovanie.hpesok / 1000} 'высоты слоев: фунд. подготовка база, черный щебень, песок

            Dim phColori() As Integer = {0, 254, 30}
            Dim hstl() As Drawing2D.HatchStyle = {Drawing2D.HatchStyle.Horizontal, Drawing2D.HatchStyle.Shingle, Drawing2D.HatchStyle.SmallConfetti}

            Dim H_uGrunt#
            Dim w_uGrunt#
            Dim sHgr_R#
            Dim Depth1grant#

            'ширина фунд, шир обсыпки
            w_uGrunt = dt.Osnovanie.w / 1000
            ' The layers start at BeginPshat. Without a channel they span from 0 to W.
            H_uGrunt = dt.Osnovanie.gH / 1000  'сверху расстояние до фунд
            sHgr_R = 0
            Depth1grant = 2 * w_uGrunt + W
            y_strihot = BeginPshat

            If sec.Log_AnyKanal Then 'если есть воздушный канал, то сдвиг по х от края до след трубы есть учесть нужно 2 полки
                '----------------------
                sHgr_R = -w_uGrunt - sec.GKanal.Kw / 1000 'ширина обсыпки

                y_strihot = BeginPshat - dt.GKanal.KHpol / 1000



                ' With a floor, the right edge mirrors the left. With w = 0.2, Kw = 0.3 and W = 2,
                ' the left edge is −0.5 and the right edge is 2.5.
                If CInt(dt.GKanal.KHpol) > 0 Then 'условия для канала с защитной полкой

                    'фундамент
                    Depth1grant = 2 * (w_uGrunt + sec.GKanal.Kw / 1000) + W + sHgr_R

                Else 'без защитного пола

                    are_Fundament = (2 * w_uGrunt) + sec.GKanal.Kw / 1000 'ширина обсыпки с учетом канала и нагрузок
                    ' Without a floor, the right edge becomes Kw / 2 + W + sHgr_R. With the same
                    ' numbers, that is 0.15 + 2 − 0.5 = 1.65.
                    sHgr = sec.GKanal.Kw / 2000 'середина для сдвига по Х

                    Depth1grant = sHgr + W + sHgr_R

                End If

            Else 'без канала Depth1grant фундамент ширина обсып

                Depth1grant = W


            End If


            Dim y_grunt As Double = y_strihot
            Dim w_grunt2a As Double = dt.Osnovanie.w / 1000
            Dim hstlN As Integer
            ' Layers with zero height are skipped entirely, so they neither shift y nor widen the
            ' layers below.
            For hstlN = 0 To Ph.Length - 1

                If Ph(hstlN) > 0 Then
                    ' Each layer is a rectangle from sHgr_R to Depth1grant, running from y_grunt
                    ' down by the layer height.
                    Dim Pgr As New psm_Kernel.piket(sHgr_R, y_grunt, Nothing, Nothing, Nothing, Nothing, "")


                    Pgr.Add(New psm_Kernel.piket(sHgr_R, y_grunt - Ph(hstlN), Nothing, Nothing, Nothing, Nothing, ""))
                    Pgr.Add(New psm_Kernel.piket(Depth1grant, y_grunt - Ph(hstlN), Nothing, Nothing, Nothing, Nothing, ""))
                    Pgr.Add(New psm_Kernel.piket(Depth1grant, y_grunt, Nothing, Nothing, Nothing, Nothing, ""))



                    ' The first layer is only outlined. Lower layers are hatched unless the
                    ' section is Log_Pov.
                    If hstlN > 0 And dt.Log_Pov() = False Then _DrawStrihovkaPolygon(Pgr, hstl(hstlN), gr, phColori(hstlN), False, maket)

                    _DrawPolyLine(Pgr, 0, gr, True, False, False, 1)


                    ' After each drawn layer, the next one starts at its bottom and is one
                    ' Osnovanie.w wider on each side, which gives a stepped foundation.
                    y_grunt -= Ph(hstlN)
                    sHgr_R -= w_grunt2a
                    Depth1grant += w_grunt2a


                End If

            Next hstlN

        End If


        'невидимые выделения контуров для выделения 03-2015
        '*************
        If Not maket Then

            ' SelTB is picked by matching DescrSel.ObjectName against six fixed names and stays
            ' Nothing for any other object.
            Dim SelTB As psm_uni_Sec.SecTruba = Nothing

            If DescrSel.ObjectName = "Truba1" Then SelTB = sec.Truba1
            If DescrSel.ObjectName = "Truba2" Then SelTB = sec.Truba2
            If DescrSel.ObjectName = "Truba3" Then SelTB = sec.Truba3
            If DescrSel.ObjectName = "Truba4" Then SelTB = sec.Truba4
            If DescrSel.ObjectName = "Truba5" Then SelTB = sec.Truba5
            If DescrSel.ObjectName = "Truba6" Then SelTB = sec.Truba6

            Dim R_cont#

            If sec.isKollektor = False Then

                ' The pipe found by IsSelAnyTruba from the property grid is highlighted with its
                ' index-1 circle, but only while Flag_select_interval is 0.
                Dim ActiveT1 As psm_uni_Sec.SecTruba = IsSelAnyTruba(sec, PropObj.SelectedGridItem, "Truba")

                If (ActiveT1 IsNot Nothing) And (Flag_select_interval = 0) Then _
                    _DrawEllipce(ActiveT1.gCentr, ActiveT1.trbD(1, False) / 2000, ActiveT1.trbD(1, False) / 2000, 1, gr, 0, 100, False, 0, maket)

                Dim masTrub() As psm_uni_Sec.SecTruba = sec.GetArrayTrub() 'массив труб

                ' The index is uTCount minus MainNumberTrub, so MainNumberTrub = 1 picks the last
                ' pipe. It stays in range only for values from 1 to uTCount.
                Dim Skl_n As psm_uni_Sec.SecTruba = massTrub(sec.uTCount - sec.MainNumberTrub)
                If Skl_n IsNot Nothing Then _DrawEllipce(Skl_n.gCentr, Skl_n.trbD(0, False) / 2000, Skl_n.trbD(0, False) / 2000, 3, gr, 0, 100, False, 0, maket)

                'вспомогательная труба рисуется тоньше чем активная (происходит подсветка)
                If (ActiveSecTrb_ IsNot Nothing) And (ActiveSecTrbFlag = True) Then

                    ' The secondary highlight uses the index-1 radius when Flag_select_interval is
                    ' 1 and the index-0 radius otherwise.
                    R_cont = IIf(Flag_select_interval = 1, ActiveSecTrb_.trbD(1, False) / 2000, ActiveSecTrb_.trbD(0, False) / 2000)

                    _DrawEllipce(ActiveSecTrb_.gCentr, R_cont, R_cont, 1, gr, 0, 100, False, 0, maket)

                End If

            End If

            Dim ActiveKan As Sec_Clsses.SecKanal = Nothing

            ' ActiveKan is set only when SubObjName contains "gkanal", and it is checked only if
            ' no pipe was selected.
            If Str_FindSubStr(DescrSel.SubObjName, "gkanal", True, 0) = True Then ActiveKan = sec.GKanal
            'выделение труб
            If SelTB IsNot Nothing Then

                ' DIST gaps are measured from the pipe's outer surface, so rx is the index-1
                ' radius. DIST_AXE gaps start at the axis, so rx is reset to 0.
                Dim rx# = SelTB.trbD(1, False) / 2000
                Dim DistK As psm_uni_Sec.DISTANTIONS = Nothing


                If Str_FindSubStr(DescrSel.SubObjName, "dist", True, 3) Then

                    DistK = SelTB.DIST

                ElseIf Str_FindSubStr(DescrSel.SubObjName, "dist_axe", True, 3) Then
                    rx = 0
                    DistK = SelTB.DIST_AXE

                End If


                ' Support dimensions: oH spans from pH to pH + oH on the axis, oW spans across the
                ' support at mid-height, pH spans from 0 to pH, and pW spans across at oH / 2.
                ' True is passed for the vertical ones.
                If Str_FindSubStr(DescrSel.SubObjName, "opora", True, 3) Then

                    If Str_FindSubStr(DescrSel.ParamName, "oH", True, 3) Then
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x, SelTB.OPORA.pH / 1000, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x,
                                                                                SelTB.OPORA.pH / 1000 + SelTB.OPORA.oH / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                    ElseIf Str_FindSubStr(DescrSel.ParamName, "oW", True, 3) Then
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x - (SelTB.OPORA.oW / 2000), SelTB.OPORA.pH / 1000 + SelTB.OPORA.oH / 2000, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x + (SelTB.OPORA.oW / 2000), SelTB.OPORA.pH / 1000 + SelTB.OPORA.oH / 2000, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                    ElseIf Str_FindSubStr(DescrSel.ParamName, "pH", True, 3) Then
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x, 0, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x, SelTB.OPORA.pH / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                    ElseIf Str_FindSubStr(DescrSel.ParamName, "pW", True, 3) Then
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x - (SelTB.OPORA.pW / 2000), SelTB.OPORA.oH / 2000, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x + (SelTB.OPORA.pW / 2000), SelTB.OPORA.oH / 2000, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                    End If
                Else ''********НАЧАЛО И КОНЕЦ


                    If Str_FindSubStr(DescrSel.ParamName, "left", True, 3) Then
                        ' The left-gap dimension runs leftward from the pipe edge, or from the
                        ' axis, by DistK.Left at the pipe's centre height.
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x - rx, SelTB.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x - rx - DistK.Left / 1000, SelTB.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                        ' In symmetric mode, when the selected pipe's Num equals the array length,
                        ' the right gap of the last array pipe is also dimensioned, picking DIST
                        ' or DIST_AXE by the same rule.
                        If (sec.Simetric = "Да") AndAlso (SelTB.Num = massTrub.Length) Then

                            Dim DistF As psm_uni_Sec.DISTANTIONS = Nothing

                            Dim LastT_c As psm_uni_Sec.SecTruba = massTrub(massTrub.Length - 1)

                            Dim rxf#

                            rxf = LastT_c.trbD(1, False) / 2000

                            If Str_FindSubStr(DescrSel.SubObjName, "dist", True, 3) Then
                                DistF = LastT_c.DIST

                            ElseIf Str_FindSubStr(DescrSel.SubObjName, "dist_axe", True, 3) Then

                                rxf = 0
                                DistF = LastT_c.DIST_AXE

                            End If

                            Picture_Size_Draw(New psm_Kernel.piket(LastT_c.gCentr.x + rxf, LastT_c.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""),
                                              New psm_Kernel.piket(LastT_c.gCentr.x + rxf + DistF.Right / 1000,
                                                                   LastT_c.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                        End If
                    End If

                    If Str_FindSubStr(DescrSel.ParamName, "right", True, 3) Then
                        ' The right-gap dimension runs rightward by DistK.Right. In symmetric
                        ' mode, selecting the pipe with Num 1 also adds the first pipe's left gap.
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x + rx, SelTB.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x + rx + DistK.Right / 1000, SelTB.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""), gr, False)

                        If (sec.Simetric = "Да") AndAlso (SelTB.Num = 1) Then

                            Dim DistFirst As psm_uni_Sec.DISTANTIONS = Nothing

                            Dim FirstT_c As psm_uni_Sec.SecTruba = massTrub(0)


                            Dim rxF#
                            rxF = FirstT_c.trbD(1, False) / 2000

                            If Str_FindSubStr(DescrSel.SubObjName, "dist", True, 3) Then
                                DistFirst = FirstT_c.DIST

                            ElseIf Str_FindSubStr(DescrSel.SubObjName, "dist_axe", True, 3) Then

                                rxF = 0
                                DistFirst = FirstT_c.DIST_AXE

                            End If

                            Picture_Size_Draw(New psm_Kernel.piket(FirstT_c.gCentr.x - rxF, FirstT_c.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""),
                                             New psm_Kernel.piket(FirstT_c.gCentr.x - rxF - DistFirst.Left / 1000,
                                                                  FirstT_c.gCentr.y, Nothing, Nothing, Nothing, Nothing, ""), gr, False)


                        End If

                    End If


                    If Str_FindSubStr(DescrSel.ParamName, "bottom", True, 3) Then
                        ' The bottom distance is dimensioned vertically from y = 0 up to
                        ' DistK.Bottom on the pipe axis.
                        Picture_Size_Draw(New psm_Kernel.piket(SelTB.gCentr.x, 0, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(SelTB.gCentr.x, DistK.Bottom / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                    End If
                End If
            ElseIf ActiveKan IsNot Nothing Then

                If Str_FindSubStr(DescrSel.ParamName, "kw", True, 3) Then

                    ' For a collector, the wall thickness is dimensioned inside at the centre
                    ' height, from 0 to Kw and from W back to W − Kw. Otherwise it is dimensioned
                    ' outside both walls at y = 0.
                    If sec.isKollektor Then
                        Dim H_L_r As Double = sec.GKanal.Koll_Diametr / 2000

                        'левый нижний край
                        Picture_Size_Draw(New psm_Kernel.piket(0, H_L_r, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(ActiveKan.Kw / 1000, H_L_r, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                        'правый нижний край
                        Picture_Size_Draw(New psm_Kernel.piket(W, H_L_r, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W - ActiveKan.Kw / 1000, H_L_r, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                    Else

                        Picture_Size_Draw(New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(-ActiveKan.Kw / 1000, 0, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                        Picture_Size_Draw(New psm_Kernel.piket(W, 0, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W + ActiveKan.Kw / 1000, 0, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                    End If
                ElseIf Str_FindSubStr(DescrSel.ParamName, "khpol", True, 0) Then


                    Dim zd As Double = 0
                    ' zd starts at the base of the trench when the section is Log_KanZap. A
                    ' collector replaces it with the wall thickness and dimensions KHpol upward
                    ' from there.
                    If sec.Log_KanZap() Then zd = -sec.Fniz() / 1000

                    sec.Log_KanOp()
                    Try

                        If sec.isKollektor Then
                            zd = sec.GKanal.Kw / 1000

                            Picture_Size_Draw(New psm_Kernel.piket(W / 2, zd, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W / 2, zd + CInt(ActiveKan.KHpol) / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                        Else


                            ' For channels, KHpol is dimensioned downward from zd. Any exception
                            ' in either branch is caught and ignored, leaving this dimension
                            ' undrawn.
                            Picture_Size_Draw(New psm_Kernel.piket(W / 2, zd, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W / 2, zd - CInt(ActiveKan.KHpol) / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                        End If
                    Catch ex As Exception

                    End Try


                End If

            ElseIf Str_FindSubStr(DescrSel.SubObjName, "osnovanie", True, 3) Then


                Dim zd As Double = 0
                ' The base depth starts at −Fniz for trench or ground sections and drops further
                ' by the floor thickness when there is a channel.
                If sec.Log_KanZapOrGrunt Then zd = -sec.Fniz() / 1000

                sec.Log_KanOp()
                If sec.Log_AnyKanal Then
                    zd -= CInt(sec.GKanal.KHpol) / 1000
                End If
                If Str_FindSubStr(DescrSel.ParamName, "h", True, 3) Then
                    Picture_Size_Draw(New psm_Kernel.piket(W / 2, zd, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W / 2, zd - sec.Osnovanie.h / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                End If

                If Str_FindSubStr(DescrSel.ParamName, "w", True, 3) Then
                    Dim dWKan As Double = 0
                    If sec.Log_AnyKanal Then
                        dWKan = sec.GKanal.Kw / 1000
                    End If
                    ' The width dimensions sit 1.5 times the foundation height below the base. For
                    ' h = 200, that is 0.3 lower. They run outward from each outer wall face by
                    ' Osnovanie.w.
                    zd -= 3 / 2 * sec.Osnovanie.h / 1000
                    Picture_Size_Draw(New psm_Kernel.piket(-dWKan, zd, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(-dWKan - sec.Osnovanie.w / 1000, zd, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                    Picture_Size_Draw(New psm_Kernel.piket(dWKan + W, zd, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(dWKan + W + sec.Osnovanie.w / 1000, zd, Nothing, Nothing, Nothing, Nothing, ""), gr, False)
                End If


            Else
                Dim zd As Double = 0
                sec.Log_KanOp()

                If Str_FindSubStr(DescrSel.ParamName, "verh", True, 3) Then
                    ' The clearance above is dimensioned from the top of the pipes (VerhTrub for
                    ' supported channels, 2 * gRmax otherwise) up by Fverh. The clearance below
                    ' runs from 0 down to −Fniz.
                    Dim WW As Double = IIf(sec.Log_KanOp(), VerhTrub, 2 * gRmax)
                    Picture_Size_Draw(New psm_Kernel.piket(W / 2, WW, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W / 2, WW + sec.Fverh(False) / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                ElseIf Str_FindSubStr(DescrSel.ParamName, "niz", True, 3) Then
                    Picture_Size_Draw(New psm_Kernel.piket(W / 2, 0, Nothing, Nothing, Nothing, Nothing, ""), New psm_Kernel.piket(W / 2, -sec.Fniz() / 1000, Nothing, Nothing, Nothing, Nothing, ""), gr, True)
                End If

            End If


            'размеры по высоте
            If sec.Log_KanZap() Then
                ' Trench height dimensions: an overall chain outside the left wall, plus three
                ' stacked segments at x = 0.1, namely below the pipes, the pipe band 2 * gRmax,
                ' and above.
                Picture_Sec_Draw_HSize(sec, gr, gRmax, Me.Right / 2, 1)
                Picture_Draw_HSize(gr, -sec.Niz / 1000, 2 * gRmax + sec.Verh / 1000, -CInt(sec.GKanal.Kw) / 1000 - 0.1, 5)
                Picture_Draw_HSize(gr, -sec.Niz / 1000, 0, 0.1, 5)
                Picture_Draw_HSize(gr, 0, 2 * gRmax, 0.1, 5)
                Picture_Draw_HSize(gr, 2 * gRmax, 2 * gRmax + sec.Verh / 1000, 0.1, 5)
            ElseIf sec.Log_KanOp() Then
                ' For supported channels, the outer dimension includes the floor and the cover
                ' height h1 and sits 0.2 outside the wall. The inner height sits 0.1 outside.
                Picture_Draw_HSize(gr, -CInt(sec.GKanal.KHpol) / 1000, VerhTrub + sec.Verh / 1000 + sec.GKanal.kHPER.h1 / 1000, -CInt(sec.GKanal.Kw) / 1000 - 0.2, 5)
                Picture_Draw_HSize(gr, 0, VerhTrub + sec.Verh / 1000, -CInt(sec.GKanal.Kw) / 1000 - 0.1, 5)

                For NumH As Integer = 0 To CInt(sec.uTCount) - 1
                    Dim xSize# = massTrub(NumH).gCentr.x - 0.05
                    Dim hBottom# = massTrub(NumH).DIST.Bottom / 1000
                    Dim dTrub# = massTrub(NumH).trbD(1, False) / 1000
                    Dim hTop# = hBottom + dTrub
                    Dim hRest# = VerhTrub - hTop
                    ' There are four levels, giving three segments per pipe: ground to the pipe
                    ' bottom, the pipe's index-1 diameter, and the rest up to VerhTrub + Verh.
                    ' With VerhTrub = 0.8, bottom = 0.2 and diameter = 0.4, they are 0, 0.2, 0.6
                    ' and 0.8 + Verh.
                    Dim Levels() As Double = {0, hBottom, hTop, hTop + sec.Verh / 1000 + hRest}

                    For k As Integer = 0 To Levels.Length - 2
                        Picture_Draw_HSize(gr, Levels(k), Levels(k + 1), xSize, 5)
                    Next k
                Next NumH
            End If

            'размеры по ширине
            Dim KwSize# = CInt(sec.GKanal.Kw) / 1000
            If sec.Log_AnyKanal Then
                ' The width dimensions go below the floor and foundation, and also below Fniz
                ' unless the section is Log_KanOp. The inner width is placed 0.1 lower and the
                ' outer width, including both walls, 0.2 lower.
                Dim yWSize# = -(CInt(sec.GKanal.KHpol) + sec.Osnovanie.gH) / 1000
                If Not sec.Log_KanOp() Then
                    yWSize = -(sec.Fniz() + CInt(sec.GKanal.KHpol) + sec.Osnovanie.gH) / 1000
                End If
                Picture_Sec_Draw_WSize(gr, yWSize - 0.1, 0, W)
                Picture_Sec_Draw_WSize(gr, yWSize - 0.2, -KwSize, W + KwSize)
            ElseIf sec.isKollektor Then
                ' For collectors, the width between the walls sits at the foundation depth and the
                ' full width 0.1 below it.
                Picture_Sec_Draw_WSize(gr, -sec.Osnovanie.gH / 1000, KwSize, W - KwSize)
                Picture_Sec_Draw_WSize(gr, -(sec.Osnovanie.gH + 100) / 1000, 0, W)
            Else
                Picture_Sec_Draw_WSize(gr, -(sec.Fniz() + sec.Osnovanie.gH + 200) / 1000, 0, W)
            End If

            'расстояния между трубами
            If Not sec.isKollektor Then
                Dim FirstN% = 0
                Dim LastN% = CInt(sec.uTCount) - 1
                ' For Log_Pov, the loop stops one pipe early, and its trailing right gap is taken
                ' from that second-to-last pipe. With a single pipe, LastN is −1 and no gap is
                ' drawn.
                If sec.Log_Pov() Then
                    LastN = CInt(sec.uTCount) - 2
                End If
                Dim dYSize# = 0.05

                For NumW As Integer = FirstN To LastN
                    Dim x2# = massTrub(NumW).gCentr.x - massTrub(NumW).trbD(1, False) / 2000
                    ' Each left gap runs from the pipe's outer surface leftwards by DIST.Left,
                    ' drawn 0.05 above the pipe axis. Log_Pov sections skip these left gaps.
                    Dim x1# = x2 - massTrub(NumW).DIST.Left / 1000

                    If Not sec.Log_Pov() Then
                        Picture_Sec_Draw_WSize(gr, massTrub(NumW).gCentr.y + dYSize, x1, x2)
                    End If

                    If NumW = LastN Then
                        ' Only the last pipe in the range also gets its right gap, from its outer
                        ' surface rightwards by DIST.Right.
                        x1 = massTrub(NumW).gCentr.x + massTrub(NumW).trbD(1, False) / 2000
                        x2 = x1 + massTrub(NumW).DIST.Right / 1000
                        Picture_Sec_Draw_WSize(gr, massTrub(NumW).gCentr.y + dYSize, x1, x2)
                    End If
                Next NumW
            End If

            ' Only the local reference is cleared; the section object passed in by the caller is
            ' unaffected.
            dt = Nothing

        End If

    End Sub

End Class
