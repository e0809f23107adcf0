' Builds the longitudinal-profile drawing primitives for one network route (trassa) and appends
' them to a caller-supplied list; nothing is written to a drawing here. The single method makes
' two passes over the route's segments. The first pass merges each run of consecutive chamber
' segments into one outlined box with optional concrete and sand layers beneath it. The second
' pass draws each segment according to the route kind: pressure pipe (with casing and
' heating-network extras), gravity sewer (trimmed at wells, optional cable-duct blocks and beam
' foundations), or cable. All coordinates are profile values: X is multiplied by the route's
' horizontal scale, and heights are converted from millimetres to metres where needed.
Imports Autodesk.AutoCAD.DatabaseServices
Imports psm_atm
Imports milania
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Exception
Imports obmevel.psm_intf.psm_ifunc

Partial Public Class acad_function_outprofil


    ''' <summary>
    ''' Appends every primitive for route trs to ents; ents is filled in place and is never cleared
    ''' here. The method expects trs.Trubs to hold at least one segment, because PR(0) is read
    ''' before any loop runs.
    ''' </summary>
    Public Shared Sub COMM_DRAW_MAGISTRAL_LINE(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        Dim X0 As Double


        Dim clr As Integer

        ' Routes flagged IsGNB produce no primitives from this method.
        If trs.IsGNB Then Exit Sub
        X0 = trs.ms.X
        clr = trs.color
        Dim PR As obmevel.psm_knl.psm_Kernel.Communics
        Dim d As Double
        PR = trs.Trubs
        ' Project diameter is in millimetres, so dividing by 2000 gives the radius in metres; for
        ' example, 500 mm gives 0.25.
        d = PR(0).GetProjectDia(False) / 2000

        ' The axis polyline starts on the first segment's axis, or on the axis of its LV_Trb
        ' neighbour when one is set; the second pass later appends points to it.
        Dim axisPiket As piket = psm_mPiket(PR(0).AXE, 0)
        If PR(0).LV_Trb Is Nothing = False Then
            axisPiket = psm_mPiket(PR(0).LV_Trb.AXE, 0)
        End If
        Dim Pikets As piket()

        ReDim Pikets(1)

        Pikets(0) = psm_mPiket(PR(0).AXE, -d)
        Pikets(1) = psm_mPiket(PR(0).AXE, +d)
        ReDim Preserve Pikets(2)
        Pikets(2) = axisPiket

        Dim curIndexKamera As Integer = 0
        Dim StartLength As Integer = 0

        ' First pass: finds runs of consecutive chamber segments and draws one box per run instead
        ' of one per segment.
        For i As Integer = 0 To PR.Count - 1
            If PR(i).IsKamera = True Then
                curIndexKamera = i
                ' Scans forward from the run start; StartLength counts the chamber segments seen
                ' so far in the run.
                For j As Integer = i To PR.Count - 1
                    ' A run ends at the first non-chamber segment or at the last index; at the
                    ' last index StartLength is bumped when that segment is a chamber, so it is
                    ' counted in the run.
                    If PR(j).IsKamera = False Or j = PR.Count - 1 Then
                        If j = (PR.Count - 1) And PR(j).IsKamera = True Then
                            StartLength += 1
                        End If

                        Dim tru1 As obmevel.psm_knl.psm_Kernel.Communic = PR.Item(curIndexKamera)
                        ' The last chamber in the run is at curIndexKamera + StartLength - 1. For
                        ' example, chambers at 3 and 4 followed by a pipe at 5 give StartLength 2
                        ' when j = 5, so tru2 is PR(4).
                        Dim tru2 As obmevel.psm_knl.psm_Kernel.Communic = PR.Item(curIndexKamera + StartLength - 1)

                        Dim pp As piket
                        ' A run whose first chamber has no H2 height is skipped; Exit For leaves
                        ' only the j loop.
                        If tru1.AXE.H2 Is Nothing Then
                            Exit For
                        End If
                        Dim cxLeft As Double
                        Dim cxRight As Double
                        Dim cyLeft As Double
                        ' X is scaled by ms.X, but heights are used unscaled; the box bottom is
                        ' the first chamber's H2 height.
                        cxLeft = tru1.AXE.x * trs.ms.X
                        cxRight = tru2.AXE.base.x * trs.ms.X
                        cyLeft = tru1.AXE.H2.H

                        ' The box height is the first chamber's project diameter in metres, and it
                        ' spans from the first chamber's start to the last chamber's end.
                        Dim KamDia As Double = tru1.GetProjectDia(False) / 1000
                        pp = New piket(cxLeft, 0, New descrH(cyLeft, "не определен"))
                        pp.Add(New piket(cxLeft, 0, New descrH(cyLeft + KamDia, "не определен")))
                        pp.Add(New piket(cxRight, 0, New descrH(cyLeft + KamDia, "не определен")))
                        pp.Add(New piket(cxRight, 0, New descrH(cyLeft, "не определен")))

                        Dim quer As acad_function_net.acad_ImageDataPrimitive
                        quer = acad_function_net.acadnet_createImage_polyLine2d(pp, True, True, "_PSM_TRASSA_KAMERA", 0)
                        quer.Ent.LineWeight = LineWeight.LineWeight030
                        ents.Add(quer)

                        Dim q_beton As acad_function_net.acad_ImageDataPrimitive
                        Dim dphHatch As Double
                        Dim dphPodsip As Double
                        ' Layer thicknesses are stored in millimetres; a value of 0 or less
                        ' suppresses that layer.
                        Dim dphBeton As Double = tru1.Betonka / 1000
                        Dim dphPesok As Double = tru1.Podsypka / 1000


                        dphPodsip = 0.01
                        dphHatch = 0.5

                        ' The concrete slab sits directly under the box, from cyLeft - dphBeton up
                        ' to cyLeft.
                        If dphBeton > 0 Then
                            Dim pp1 As piket = New piket(cxLeft, 0, New descrH(cyLeft - dphBeton, "не определен"))
                            pp1.Add(New piket(cxLeft, 0, New descrH(cyLeft, "не определен")))
                            pp1.Add(New piket(cxRight, 0, New descrH(cyLeft, "не определен")))
                            pp1.Add(New piket(cxRight, 0, New descrH(cyLeft - dphBeton, "не определен")))
                            q_beton = acad_function_net.acadnet_createImage_polyLine2d(pp1, True, True, "_PSM_TRASSA_KAMERA_BETON", 0)
                            psm_out.acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_KAMERA_STRIHOVKA_BETON", q_beton, 0, dphHatch)
                            ents.Add(q_beton)

                        End If

                        ' The sand layer sits under the concrete, so its top is offset by
                        ' dphBeton; this stays correct when dphBeton is 0.
                        If dphPesok > 0 Then
                            Dim pp1 As piket = New piket(cxLeft, 0, New descrH(cyLeft - dphBeton - dphPesok, "не определен"))
                            pp1.Add(New piket(cxLeft, 0, New descrH(cyLeft - dphBeton, "не определен")))
                            pp1.Add(New piket(cxRight, 0, New descrH(cyLeft - dphBeton, "не определен")))
                            pp1.Add(New piket(cxRight, 0, New descrH(cyLeft - dphBeton - dphPesok, "не определен")))
                            q_beton = acad_function_net.acadnet_createImage_polyLine2d(pp1, True, True, "_PSM_TRASSA_KAMERA_PESOK", 7)
                            psm_out.acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_KAMERA_STRIHOVKA_PESOK", q_beton, 2, dphPodsip)
                            ents.Add(q_beton)

                        End If

                        Exit For
                    Else
                        StartLength += 1
                    End If

                    ' Advancing the outer i inside the j loop makes the outer loop skip the
                    ' chamber segments already merged, and also the segment that ended the run.
                    ' Chambers at 3 and 4 leave i at 5, so the outer loop resumes at 6.
                    i = i + 1
                Next j
                ' Must be reset before the next run, or its end index would be shifted.
                StartLength = 0
            End If

        Next i

        ' Second pass: draws each segment individually by route kind.
        For i As Integer = 0 To PR.Count - 1

            Dim bLast As Boolean = (i = PR.Count - 1)


            Dim pTru As obmevel.psm_knl.psm_Kernel.Communic = PR.Item(i)
            Dim d1 As Double
            Dim d1_vent As Double
            ' Both values are radii in metres, taken from diameters in millimetres: the pipe
            ' radius and the casing radius.
            d1 = pTru.GetProjectDia(False) / 2000
            d1_vent = pTru.GetFUTLARDia / 2000

            Dim tExp As Double = 0
            Dim xPos(1) As Double
            xPos(0) = pTru.AXE.x * X0
            xPos(1) = pTru.AXE.base.x * X0

            ' Pressure networks: anything that is neither gravity nor cable.
            If (trs.IsSamotek = False And trs.IsKabel = False) Then
                If (i = 0) Then
                    ' The continuous bottom and top lines cover the whole route, so they are built
                    ' once, at i = 0, from Generte_pikets_magistral_line; heating networks also
                    ' get an axis line.
                    Dim pEtal() As piket = Generte_pikets_magistral_line(trs)
                    ents.Add(acad_function_net.acadnet_createImage_polyLine2d(pEtal(0), False, False, "_PSM_TRASSA_TRUBA_NIZ", clr, 1))
                    ents.Add(acad_function_net.acadnet_createImage_polyLine2d(pEtal(1), False, False, "_PSM_TRASSA_TRUBA_VERH", clr, 1))
                    If trs.TypeComm = "Теплосеть" Then
                        ents.Add(acad_function_net.acadnet_createImage_polyLine2d(pEtal(2), False, False, "_PSM_TRASSA_TRUBA_AXIS", clr, 1))
                    End If

                End If

                '------------------------------- Отрисовка футляра
                If pTru.GetFUTLARDia > 0 Then
                    ' Casing lines are drawn only for non-chamber segments with a positive casing
                    ' diameter, at the axis ± the casing radius.
                    If pTru.IsKamera = False Then
                        Dim p1 As piket = psm_mPiket(pTru.AXE, -d1_vent + tExp)
                        p1.Add(psm_mPiket(pTru.AXE.base, -d1_vent + tExp))

                        Dim p2 As piket = psm_mPiket(pTru.AXE, +d1_vent + tExp)
                        p2.Add(psm_mPiket(pTru.AXE.base, +d1_vent + tExp))

                        ' The min/max offsets from the section object (millimetres) raise the
                        ' lower line by H1 and the upper line by H2.
                        Dim s As piket = pTru.GetSecObj.GetMinMaxOffsetFut

                        p1.y = p1.y + s.H1.H / 1000
                        p1.base.y = p1.base.y + s.H1.H / 1000

                        p2.y = p2.y + s.H2.H / 1000
                        p2.base.y = p2.base.y + s.H2.H / 1000

                        ' The casing is shortened inward by prFut.LX at the left end and prFut.RX
                        ' at the right end (millimetres, scaled by X0).
                        p1.x = p1.x + pTru.prFut.LX / 1000 * X0
                        p1.base.x = p1.base.x - pTru.prFut.RX / 1000 * X0
                        p2.x = p2.x + pTru.prFut.LX / 1000 * X0
                        p2.base.x = p2.base.x - pTru.prFut.RX / 1000 * X0

                        ' With the GOST style setting only the two long edges are drawn; with any
                        ' other setting the ends are closed too, forming a rectangle.
                        If obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.Oforml_STYLE_PERES = "По ГОСТ 21.704-2011" Then
                            ents.Add(acadnet_CreateImage_line(p1, p1.base, 0, LineWeight.LineWeight030, "_PSM_TRASSA_FUTLAR"))
                            ents.Add(acadnet_CreateImage_line(p2, p2.base, 0, LineWeight.LineWeight030, "_PSM_TRASSA_FUTLAR"))
                        Else

                            ents.Add(acadnet_CreateImage_line(p1, p1.base, 0, LineWeight.LineWeight030, "_PSM_TRASSA_FUTLAR"))
                            ents.Add(acadnet_CreateImage_line(p2, p2.base, 0, LineWeight.LineWeight030, "_PSM_TRASSA_FUTLAR"))

                            ents.Add(acadnet_CreateImage_line(p1, p2, 0, LineWeight.LineWeight030, "_PSM_TRASSA_FUTLAR"))
                            ents.Add(acadnet_CreateImage_line(p1.base, p2.base, 0, LineWeight.LineWeight030, "_PSM_TRASSA_FUTLAR"))
                        End If
                    End If
                End If


                '------------------------------- Отрисовка футляра

                If trs.TypeComm = "Теплосеть" Then
                    ' The heating axis collects the LV_Trb end only once, at the first segment,
                    ' then each segment's end. When there is a right neighbour, it adds a point at
                    ' this end's x with that neighbour's end height.
                    If pTru.LV_Trb Is Nothing = False And i = 0 Then
                        Pikets(2).Add(psm_mPiket(pTru.LV_Trb.AXE.base, 0))
                    End If
                    Pikets(2).Add(psm_mPiket(pTru.AXE.base, 0))
                    If pTru.RV_Trb Is Nothing = False Then
                        Pikets(2).Add(psm_mPiket(New piket(pTru.AXE.base.x, 0, pTru.RV_Trb.AXE.base.H1, Nothing), 0))
                    End If
                    If pTru.IsKamera = False Then
                        Dim pGen As piket = pTru.AXE.Copy
                        ' When K_FREEZE_ is nonzero and a channel axis exists, the heating
                        ' specification uses the channel's heights instead of the pipe axis
                        ' heights.
                        If (pTru.K_FREEZE_ <> 0 And pTru.kanalAXE Is Nothing = False) Then
                            pGen.H1 = pTru.kanalAXE.H1
                            pGen.base.H1 = pTru.kanalAXE.base.H1
                        End If
                        acadnet_add_Specif_Teploset(trs, xPos(0), xPos(1), pGen, d1, ents, pTru.DHLeft, pTru.DHRight, trs.Trubs.Item(i))
                    End If
                End If
            ElseIf trs.IsSamotek Then
                Dim LC As Integer = 0
                Dim RC As Integer = 0

                ' Well diameters at each end, in millimetres. A hidden well, or a failed lookup,
                ' leaves 0, so that end is not trimmed.
                Try : LC = pTru.dtColLeft.cDia : If pTru.LColVis = False Then LC = 0
                Catch ex As Exception
                End Try
                Try : RC = pTru.GetRightCol.cDia : If pTru.RColVis = False Then RC = 0
                Catch ex As Exception
                End Try

                Dim LR As Double = LC / 2 / 1000
                Dim RR As Double = RC / 2 / 1000

                ' Lines stop at the well walls: each end is moved inward by the well radius scaled
                ' by X0. A 1000 mm left well moves the start by 0.5·X0.
                Dim lpiklex As Double = xPos(0) + LR * X0
                Dim rpiklex As Double = xPos(1) - RR * X0
                Dim llox As Double = pTru.AXE.H1.H
                Dim rlox As Double = pTru.AXE.base.H1.H
                Try
                    ' Heights are taken at the cut points. If the lookup fails they keep the
                    ' segment end heights.
                    llox = pTru.AXE.pGetCurrentH(pTru.AXE.x + LR, False).H1.H
                Catch ex As Exception
                End Try
                Try
                    rlox = pTru.AXE.pGetCurrentH(pTru.AXE.base.x - RR).H1.H
                Catch ex As Exception
                End Try


                ' On the first segment with a hidden left well, and on the last with a hidden
                ' right well, the line runs to the exact segment end and height.
                If i = 0 And pTru.LColVis = False Then
                    lpiklex = xPos(0)
                    llox = pTru.AXE.H1.H
                End If
                If bLast And pTru.RColVis = False Then
                    rpiklex = xPos(1)
                    rlox = pTru.AXE.base.H1.H
                End If


                ' SelectSWmetrs gives a height in metres; the tray line is drawn that far above
                ' the bottom line.
                Dim swH As Double = pTru.SelectSWmetrs()
                ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox),
                                            New piket(rpiklex, rlox), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_NIZ"))
                ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox + swH),
                                            New piket(rpiklex, rlox + swH), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_LOTOK"))
                If trs.isBlockKabKanaliz Then
                    ' The block count is the absolute existing count plus the projected count;
                    ' blocks stack downward from the bottom line, each TelH_H tall, separated by
                    ' TZazor.
                    Dim TelH As Integer = Math.Abs(pTru.Tel_Exist_HCount) + pTru.Tel_Proj_HCount
                    Dim TZazor As Double = pTru.TEL_H_BLOCK_ZAZOR / 1000
                    Dim TelH_H As Double = pTru.TEL_H_BLOCK / 1000
                    ' Example: TelH_H 0.5, TZazor 0.1, TelH 2. For j = 1, a lower line at -0.6 and
                    ' an upper line at -0.5; for j = 2, an upper line only, at -1.1. The final
                    ' lower line is replaced by the bedding line when Podsypka > 0.
                    For j = 1 To TelH
                        If j < TelH Then
                            ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox - j * (TelH_H + TZazor)),
                                                                New piket(rpiklex, rlox - j * (TelH_H + TZazor)), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_NIZ"))
                        End If
                        ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox - j * (TelH_H + TZazor) + TZazor),
                                                                New piket(rpiklex, rlox - j * (TelH_H + TZazor) + TZazor), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_VERH"))

                        If j = TelH AndAlso pTru.Podsypka > 0 Then
                            Dim ppod As Double = pTru.Podsypka / 1000
                            ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox - j * (TelH_H + TZazor) + TZazor - ppod),
                                                                New piket(rpiklex, rlox - j * (TelH_H + TZazor) + TZazor - ppod), clr, LineWeight.ByLayer, "_PSM_TRASSA_LINE_PEROK"))
                        End If
                    Next

                    ' Existing blocks are filled solid. With a positive existing count they are
                    ' placed below the projected blocks (offset TelHs); with a negative count they
                    ' start at the top (offset 0).
                    Dim TelHs As Integer = IIf(pTru.Tel_Exist_HCount > 0, pTru.Tel_Proj_HCount, 0)
                    For j = 0 To Math.Abs(pTru.Tel_Exist_HCount) - 1
                        Dim pikets_mv As New piket(lpiklex, llox - (TelHs + j) * (TelH_H + TZazor))
                        pikets_mv.Add(New piket(lpiklex, llox - (TelHs + j) * (TelH_H + TZazor) - TelH_H))
                        pikets_mv.Add(New piket(rpiklex, rlox - (TelHs + j) * (TelH_H + TZazor) - TelH_H))
                        pikets_mv.Add(New piket(rpiklex, rlox - (TelHs + j) * (TelH_H + TZazor)))


                        Dim kb As acad_function_net.acad_ImageDataPrimitive
                        kb = acad_function_net.acadnet_createImage_polyLine2d(pikets_mv, True, False, "0", 0)

                        psm_out.acadnet_CreateImage_Hatch_obj("SOLID", "_PSM_TEL_ZALIVKA", kb, 0, 0.99, 0)


                        ents.Add(kb)
                    Next
                Else
                    ' Without blocks, the top line is one full diameter above the bottom line, and
                    ' a second line sits swH below that top.
                    ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox + 2 * d1),
                                                       New piket(rpiklex, rlox + 2 * d1), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_VERH"))
                    ents.Add(acadnet_CreateImage_line(New piket(lpiklex, llox + 2 * d1 - swH),
                                                       New piket(rpiklex, rlox + 2 * d1 - swH), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_OBECH"))
                End If


            ElseIf trs.IsKabel Then
                ' Cable routes scale heights by ms.Y and draw the segment as a closed box one
                ' diameter tall.
                Dim llx As Double = pTru.AXE.H1.H * trs.ms.Y
                Dim rrx As Double = pTru.AXE.base.H1.H * trs.ms.Y


                Dim du As Double = 2 * d1 * trs.ms.Y
                ents.Add(acadnet_CreateImage_line(New piket(xPos(0), llx),
                                                New piket(xPos(1), rrx), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_VERH"))

                ents.Add(acadnet_CreateImage_line(New piket(xPos(0), llx + du),
                                               New piket(xPos(1), rrx + du), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_VERH"))
                ents.Add(acadnet_CreateImage_line(New piket(xPos(0), llx),
                                               New piket(xPos(0), llx + du), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_VERH"))
                ents.Add(acadnet_CreateImage_line(New piket(xPos(1), rrx),
                                               New piket(xPos(1), rrx + du), clr, LineWeight.ByLayer, "_PSM_TRASSA_TRUBA_VERH"))

            End If

            ' Casing primitives for the listed network kinds are added twice, once with False and
            ' once with True; any exception here is swallowed so the remaining segments are still
            ' drawn.
            Try
                If trs.TypeComm = "Водопровод" Or trs.TypeComm = "Газопровод" Or trs.IsSamotek = True _
                Or trs.TypeComm = "Сеть электроснабжения от 110 кВ" Or trs.TypeComm = "Напорная канализация" Then

                    psm_out.COMM_ADD_FUTLAR(trs, trs.Trubs(i), ents, False)
                    psm_out.COMM_ADD_FUTLAR(trs, trs.Trubs(i), ents, True)

                End If

            Catch ex As Exception

            End Try


            ' Gravity routes flagged isNVK get a foundation beam under the segment when
            ' Calculate_Beam returns one; that call also fills ppikets with the beam's outline
            ' points.
            If trs.IsSamotek And trs.isNVK Then
                Dim DEPR As obmevel.psm_knl.psm_Kernel.Communic = trs.Trubs(i)

                Dim ppikets As piket() = Nothing
                Dim dephc As milania.Beam = milania.psm_contructions_elements.Calculate_Beam(DEPR, ppikets)

                Dim c As DataColdec = DEPR.GetRightCol
                c.TopZem()

                Dim Dc As Double = c.cDia / 2000
                If dephc Is Nothing = False Then

                    Dim LX As Double
                    ' The block stack stands 0.15 m, plus the right well's radius, left of the
                    ' segment end, in scaled X.
                    LX = (DEPR.AXE.base.x - Dc - 0.15) * X0

                    Dim bH0 As Double = c.cDno
                    ' Blocks are 0.6 m tall and stand on the well bottom. Three blocks give H0 =
                    ' cDno + 1.8.
                    Dim H0 As Double = bH0 + dephc.fbs * 0.6
                    ' Millimetre sum converted to metres; for example, dephc.H 300 gives 0.45.
                    Dim DZH1 As Double = (50 + dephc.H + 100) / 1000
                    Dim bsHL As piket


                    ' A concrete panel spans ppikets(2) to ppikets(1) horizontally, from DZH1
                    ' below their heights down or up to the block-stack top H0.
                    bsHL = New piket(ppikets(2).x * X0, ppikets(2).H1.H - DZH1)
                    bsHL.Add(New piket(ppikets(1).x * X0, ppikets(1).H1.H - DZH1))
                    bsHL.Add(New piket(ppikets(1).x * X0, H0))

                    bsHL.Add(New piket(ppikets(2).x * X0, H0))

                    Dim bS_alfa As Double = Math.PI / 2
                    Dim bs As acad_function_net.acad_ImageDataPrimitive


                    bs = acad_function_net.acadnet_createImage_polyLine2d(bsHL, True, False, "_PSM_BETON_B15", 7)
                    psm_out.acadnet_CreateImage_Hatch_obj("ANSI31", "_PSM_BALKA_STRIHOVKA_B15", bs, 7, 0.05, bS_alfa)
                    ents.Add(bs)

                    ' Each block is 0.3 m wide in unscaled terms (times X0) and 0.6 m tall,
                    ' stacked from cDno.
                    For isvai = 0 To dephc.fbs - 1
                        Dim svai As acad_function_net.acad_ImageDataPrimitive

                        svai = psm_out.acadnet_CreateImage_RectByCenterX(New piket(LX, bH0 + isvai * 0.6), 7, New piket(0.3 * X0, 0.6), "_PSM_FSB")
                        Dim alfaSvai As Double = 0

                        ' Hatch angles alternate between 90° on even blocks and 0° on odd blocks.
                        If isvai Mod 2 = 0 Then alfaSvai = bS_alfa
                        psm_out.acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_FBS_STRIHOVKA", svai, 7, 0.1, alfaSvai)
                        ents.Add(svai)
                    Next
                    ' The detailed beam cross-section is drawn only when the segment length
                    ' reaches the beam length, which is converted from millimetres.
                    If DEPR.Dist >= dephc.Len / 1000 Then
                        For n As Integer = 0 To ppikets.Length - 1
                            ' Scales ppikets X in place; the concrete panel above had already
                            ' applied X0 itself, so this runs only after that panel is built.
                            ppikets(n).x *= X0
                        Next
                        Dim beamdim() As Integer = New Integer() {50, 50, dephc.H, 100, 100}
                        Dim ents2 As System.Collections.Generic.List(Of Teigha.DatabaseServices.Entity)
                        ents2 = milevo.acad_Func.CreateEnts_Beam(ppikets(4), ppikets(0), ppikets(1), ppikets(3), ppikets(2), beamdim)
                        ' The pattern, layer-suffix, scale and angle arrays are matched to the
                        ' created entities by position, through i2.
                        Dim hStriovka As String() = New String() {"ANSI31", "ANSI31", "ANSI35", "ANSI31", "GRAVEL"}
                        Dim hName As String() = New String() {"RASTVOR", "B15", "MONOLIT", "B7_5", "SHEBEN"}
                        Dim hScale As Double() = New Double() {0.1, 0.05, 0.1, 0.05, 0.05}
                        Dim hLAbgle As Double() = New Double() {bS_alfa, 0, bS_alfa, 0, 0}
                        Dim i2 As Integer = 0

                        For Each n As Teigha.DatabaseServices.Entity In ents2
                            Dim beamPart As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_CreateImage_Ent(n, 7, "_PSM_BALKA_ELEMENTS", LineWeight.ByLayer)
                            psm_out.acadnet_CreateImage_Hatch_obj(hStriovka(i2), "_PSM_BALKA_STRIHOVKA_" + hName(i2), beamPart, 7, hScale(i2), hLAbgle(i2))
                            i2 += 1
                            ents.Add(beamPart)
                        Next

                    End If
                End If
            End If

            ' Clears the segment reference before the next iteration.
            pTru = Nothing
        Next i

        PR = Nothing

    End Sub
End Class
