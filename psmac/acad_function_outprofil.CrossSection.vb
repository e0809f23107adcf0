' Builds the drawing primitives for one pipeline cross-section (pipes with insulation and casings,
' supports, trench or channel outline, base layers, waterproofing, leaders and dimensions) and
' appends them to the caller's ents list. COMM_DRAW_SEC_ONE first computes every pipe centre from
' the spacings stored on sec; all later stages read those centres, so that loop has to run first.
' firstpic is a running reference point: it starts at the pipe top, and the channel stage raises
' it to the channel top or slab before the leader stage measures offsets from it. The dimension
' style is scaled before any dimension is created. Several stages sit in Try blocks with empty
' Catch, so an exception ends only that block and keeps whatever it already added to ents.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports System.Math
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_dc.psm_dbControler
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_uni_PS
Imports obmevel.psm_knl.psm_uni_PicketNet
Imports obmevel.psm_knl.psm_fnSecNaSmeVnFnTable
Imports obmevel.psm_knl.psm_calc
Imports obmevel.psm_knl.psm_atm

Imports obmevel.psm_knl.acad_func_net.acad_function_net
Imports obmevel.psm_knl.acad_func_net.acad_function_oldnet

Partial Public Class acad_function_outprofil

#Region "SecOUT"
    ''' <summary>
    ''' Geometry is built in the section's own units, but leader anchors are divided by sec.masOut.
    ''' Num goes into UID_SEC, the base-hatch layer names and the header text. DB_DOC receives the
    ''' dimension style scaling and is passed to every dimension.
    ''' </summary>
    Public Shared Sub COMM_DRAW_SEC_ONE(sec As psm_Universal_Sec, pos As piket, Num As String, ByRef ents As List(Of acad_ImageDataPrimitive), DB_DOC As Database)

        ' HtrbAxe is the hatch scale for the channel walls (ANSI35), and hatchscale is the scale
        ' for the sand hatches around FBS blocks and trenches.
        Dim HtrbAxe = 0.5
        Dim hatchscale = 0.05
        ' The method returns before the dimension style is touched, so nothing changes in DB_DOC
        ' for a Nothing section.
        If sec Is Nothing Then Exit Sub
        If oformlenie_Ramka_Out = True Then
            ' With frame output on, the section style is scaled by the section scale masOut and
            ' the global OUT_SCALE; otherwise both factors are reset to 1 so an earlier scaling
            ' does not carry over.
            acadnet_dimention_setScaleFactor(DMSTYLE_SEC(sec), sec.masOut, psmSettings.OUT_SCALE, DB_DOC)
        Else
            acadnet_dimention_setScaleFactor(DMSTYLE_SEC(sec), 1, 1, DB_DOC)
        End If

        ' The tag is attached to support lines, trench slopes and every dimension, so all of them
        ' can be found per section: Num "3" gives "psm_sec_3".
        Dim UID_SEC As String = "psm_sec_" & Num
        ' firstpic.y starts at the pipe top (GetverhTRB). The channel stage replaces it with the
        ' channel top, or the slab top when the slab is stepped, and x becomes half the channel or
        ' FBS width.
        Dim firstpic As New piket(0, 0)

        ' Set when at least one pipe has a casing diameter above zero. It decides whether the
        ' trench fill gets a sand hatch or only a ground line at y=0.
        Dim Log_Futl = False
        Dim H_VERH_FUT As Integer

        With sec
            Dim MINH = .GetMinMaxOffsetFut.H1.H
            Dim d_trub() = .GetArrayTrub
            ' d_trub(0) is read without a check, so the pipe array must hold at least one entry
            ' and at least uTCount entries in total. Index 1 of trbD is the casing diameter and
            ' the False overload a second diameter; both start from the first pipe.
            Dim Dcentr_fut As Double = d_trub(0).trbD(1)
            Dim Dcentr As Double = d_trub(0).trbD(False)
            Dim Xa = d_trub(0).DIST_AXE.Left
            H_VERH_FUT = CInt(.GetverhTRB * 1000)
            firstpic.y = .GetverhTRB


            '------------------------------------------------
            For i As Integer = 1 To CDBL(.uTCount) - 1
                ' After this loop and the halving below, Dcentr_fut is the radius of the largest
                ' casing. For casings 325 and 426 it becomes 213, which later sets trench and
                ' channel heights as 2 * Dcentr_fut.
                Dcentr_fut = Max(Dcentr_fut, d_trub(i).trbD(1))
                Dcentr = Max(Dcentr, d_trub(i).trbD(False))
            Next

            Dcentr_fut = Dcentr_fut / 2
            Dcentr = Dcentr / 2

            ' X accumulates from the first pipe's DIST_AXE.Left plus each pipe's DIST_AXE.Right.
            ' With Left 300 and Rights 500 and 600, the centres land at x=300 and x=800. Y puts
            ' the casing bottom on y=0 for trench or backfill sections and uses DIST_AXE.Bottom
            ' otherwise, and Log_Pov always forces Bottom. IIf evaluates both branches, so
            ' DIST_AXE and trbD(1) are read for every pipe.
            For i As Integer = 0 To CDBL(.uTCount) - 1
                Dim Yax As Double = IIf(.Log_KanZapOrGrunt = True, (d_trub(i).trbD(1)) / 2, d_trub(i).DIST_AXE.Bottom)
                If .Log_Pov = True Then Yax = d_trub(i).DIST_AXE.Bottom
                d_trub(i).gCentr = New piket(Xa, Yax)
                Xa += d_trub(i).DIST_AXE.Right
            Next
            '_______________________________________________________
            For iTrb As Integer = 0 To CDBL(sec.uTCount) - 1
                ' Log_Futl is only ever set to True and never back to False, so one cased pipe is
                ' enough to switch the trench to the line-only mode.
                If (d_trub(iTrb).FUT_DIAMETR > 0) Then
                    Log_Futl = True
                End If
                Dim XCentr As Double = d_trub(iTrb).gCentr.x
                ' There are three radii: trbD alone for the pipe, trbD(1) for the casing and
                ' trbD(1, True) for its outer size. When the outer size differs, the insulation
                ' circle uses it, and a separate heavier casing circle is drawn shifted up by
                ' dhFut. When they are equal, the insulation circle takes the casing radius and no
                ' separate casing is drawn.
                Dim RadiusIzol = d_trub(iTrb).trbD / 2
                Dim RadiusFutlar = d_trub(iTrb).trbD(1) / 2

                Dim RadiusFutlar_Out = d_trub(iTrb).trbD(1, True) / 2

                '********************************************************************
                ' Труба трубы, изоляция и футляр
                Dim IMG_truba_ = acadnet_CreateImage_Ellipse(d_trub(iTrb).gCentr, RadiusIzol, 0, "", 1, "", "_PSM_SECHENIE_TRUBA", 0, 0, LineWeight.ByLayer)
                ents.Add(IMG_truba_)
                Dim IMG_truba_Izol As acad_ImageDataPrimitive
                If (RadiusFutlar_Out <> RadiusFutlar) Then
                    IMG_truba_Izol = acadnet_CreateImage_Ellipse(d_trub(iTrb).gCentr, RadiusFutlar_Out, 0, "", 1, "", "_PSM_SECHENIE_TRUBA_IZOLACIA", 0, 0, LineWeight.ByLayer)
                    Dim piketFut = New piket(d_trub(iTrb).gCentr.x, d_trub(iTrb).gCentr.y + d_trub(iTrb).dhFut)
                    ents.Add(acadnet_CreateImage_Ellipse(piketFut, RadiusFutlar, 0, "", 1, "", "_PSM_SECHENIE_TRUBA_FUTLAR", 0, 0, LineWeight.LineWeight030))

                Else
                    IMG_truba_Izol = acadnet_CreateImage_Ellipse(d_trub(iTrb).gCentr, RadiusFutlar, 0, "", 1, "", "_PSM_SECHENIE_TRUBA_IZOLACIA", 0, 0, LineWeight.ByLayer)
                End If
                ' The pipe's entity is stored as OutEntForHatch on the insulation primitive. The
                ' ents.Add sits inside the Try, so if hatching throws, the insulation ring is left
                ' out of ents while the pipe circle stays.
                Try
                    psm_out.acadnet_CreateImage_Hatch_obj("ANGLE", "_PSM_STRICHOVKA_IZOL", IMG_truba_Izol, 0, 0.1, PI / 4)
                    IMG_truba_Izol.OutEntForHatch = IMG_truba_.Ent
                    ents.Add(IMG_truba_Izol)
                Catch ex As Exception

                End Try

                '********************************************************************
                ' Горизонтальная якорная линия. Целая длина
                Dim ViewCenterDy = RadiusFutlar * 1.1
                ' The centre cross runs 10% past the casing radius on each side: for a radius of
                ' 200 it spans from centre-220 to centre+220, both horizontally and vertically.
                Dim IMGTrbHoriz0_ = acadnet_CreateImage_line(New piket(XCentr - ViewCenterDy, d_trub(iTrb).gCentr.y),
                                                             New piket(XCentr + ViewCenterDy, d_trub(iTrb).gCentr.y), 0, LineWeight.ByLayer, "_PSM_SECHENIE_DEF", "", Nothing)
                ents.Add(IMGTrbHoriz0_)
                '********************************************************************
                ' Вертикальная якорная линия. Целая длина
                Dim IMGTrbVert0_ = acadnet_CreateImage_line(New piket(XCentr, d_trub(iTrb).gCentr.y - ViewCenterDy),
                                                             New piket(XCentr, d_trub(iTrb).gCentr.y + ViewCenterDy), 0, LineWeight.ByLayer, "_PSM_SECHENIE_DEF", "", Nothing)
                ents.Add(IMGTrbVert0_)
                '********************************************************************
                ' Координаты опор. Половина длины
                If (sec.Log_KanOp = True) Or (sec.Log_Pov = True) Then

                    Dim Opora_h_from_silin As Double = d_trub(iTrb).OPORA.pW
                    Dim Opora_H_from_nul As Double = d_trub(iTrb).OPORA.fpH(sec)

                    ' For pipes above 89 two vertical legs sit at ±oW/2 and start where that
                    ' vertical meets the pipe circle, at cy - sqrt(r² - (oW/2)²). With r=100 and
                    ' oW=120 they start 80 below the centre. If oW/2 is not smaller than r, they
                    ' start at the centre instead.
                    If d_trub(iTrb).trbD > 89 Then
                        Dim Opora_x = d_trub(iTrb).OPORA.oW / 2
                        Dim Opora_y_clumpLeft_ = d_trub(iTrb).gCentr.y
                        Dim trub_r2 = d_trub(iTrb).trbD / 2 * (d_trub(iTrb).trbD / 2) - d_trub(iTrb).OPORA.oW / 2 * (d_trub(iTrb).OPORA.oW / 2)
                        If trub_r2 > 0 Then Opora_y_clumpLeft_ = d_trub(iTrb).gCentr.y - Math.Sqrt(trub_r2)
                        ents.Add(acadnet_CreateImage_line(New piket(XCentr - Opora_x, Opora_y_clumpLeft_),
                                                          New piket(XCentr - Opora_x, Opora_H_from_nul),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))
                        ents.Add(acadnet_CreateImage_line(New piket(XCentr + Opora_x, Opora_y_clumpLeft_),
                                                          New piket(XCentr + Opora_x, Opora_H_from_nul),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))
                    Else
                        ' опора боковая
                        If Opora_h_from_silin < 126 Then Opora_h_from_silin = 126
                        ' In this smaller-pipe branch the pad width is raised to at least 126,
                        ' which also widens the pad drawn below. A 15-unit gap is opened between
                        ' two mirrored brackets for pipes above 57, and 0 otherwise. Each bracket
                        ' is three lines: a top at fpH+oH, a vertical, and a bottom at fpH.
                        Dim wFuncFor0001_deg_trub As Integer = IIf(d_trub(iTrb).trbD > 57, 15, 0)

                        Dim Opora_x = d_trub(iTrb).OPORA.oW / 2
                        Dim Opora_y_clumpLeft_ = Opora_H_from_nul + d_trub(iTrb).OPORA.oH

                        ents.Add(acadnet_CreateImage_line(New piket(XCentr - wFuncFor0001_deg_trub / 2 - Opora_x, Opora_y_clumpLeft_),
                                                          New piket(XCentr - wFuncFor0001_deg_trub / 2, Opora_y_clumpLeft_),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))

                        ents.Add(acadnet_CreateImage_line(New piket(XCentr - wFuncFor0001_deg_trub / 2, Opora_y_clumpLeft_),
                                                          New piket(XCentr - wFuncFor0001_deg_trub / 2, Opora_H_from_nul),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))

                        ents.Add(acadnet_CreateImage_line(New piket(XCentr - wFuncFor0001_deg_trub / 2, Opora_H_from_nul),
                                                          New piket(XCentr - wFuncFor0001_deg_trub / 2 - Opora_x, Opora_H_from_nul),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))
                        ents.Add(acadnet_CreateImage_line(New piket(XCentr + wFuncFor0001_deg_trub / 2 + Opora_x, Opora_y_clumpLeft_),
                                                          New piket(XCentr + wFuncFor0001_deg_trub / 2, Opora_y_clumpLeft_),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))

                        ents.Add(acadnet_CreateImage_line(New piket(XCentr + wFuncFor0001_deg_trub / 2, Opora_y_clumpLeft_),
                                                          New piket(XCentr + wFuncFor0001_deg_trub / 2, Opora_H_from_nul),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))

                        ents.Add(acadnet_CreateImage_line(New piket(XCentr + wFuncFor0001_deg_trub / 2, Opora_H_from_nul),
                                                          New piket(XCentr + wFuncFor0001_deg_trub / 2 + Opora_x, Opora_H_from_nul),
                                                          0, LineWeight.ByLayer, "0", UID_SEC, Nothing))

                    End If

                    '-----------------
                    ' Опорная поверхность
                    '-----------------

                    If sec.Log_KanOp Then
                        ' The pad is a closed rectangle from the channel floor (y=0) up to
                        ' fpH(sec), centred on the pipe axis. The piket chain is built by creating
                        ' the first point and adding the rest in drawing order.
                        Dim ptOpora = New piket(d_trub(iTrb).gCentr.x - Opora_h_from_silin / 2, 0)
                        ptOpora.Add(New piket(XCentr + Opora_h_from_silin / 2, 0))
                        ptOpora.Add(New piket(XCentr + Opora_h_from_silin / 2, d_trub(iTrb).OPORA.fpH(sec)))
                        ptOpora.Add(New piket(XCentr - Opora_h_from_silin / 2, d_trub(iTrb).OPORA.fpH(sec)))
                        ents.Add(acadnet_createImage_polyLine2d(ptOpora, True, False, "_PSM_SECHENIE_OSNOV", 0, 1, LineWeight.ByLayer, 0, 0, -1))
                    End If
                End If
            Next

            ' *****************************************************
            ' Размеры и координаты. Оформление
            '******************************************************
            Dim wKan = sec.GetKanW(0)
            ' The channel width defaults to GetKanW(0). The channel's inner width InW replaces it
            ' only when it is marked visible and the section has some channel, and it later sizes
            ' walls, slab, base layers and dimensions.
            If sec.GKanal.isVisInW And sec.Log_AnyKanal Then
                wKan = sec.GKanal.InW
            End If
            ' For Log_Pov an FBS rectangle is drawn centred between the first two pipes at xDFBS,
            ' with its bottom at -(h1+h2). A sand prism follows whose side run is wYP = hYP *
            ' tan(90° - StenUgol). For StenUgol 60° and h1+h2 = 500, hYP = 600 and wYP ≈ 346. This
            ' hatch call is outside any Try, so an exception here leaves the method.
            If sec.Log_Pov Then
                Dim wFBS = sec.BlockFBS.w
                firstpic.x = wFBS / 2
                Dim hFBS() As Double = {sec.BlockFBS.h2, sec.BlockFBS.h1}
                Dim xDFBS = d_trub(0).gCentr.x + d_trub(0).DIST_AXE.Right / 2
                ents.Add(acadnet_CreateImage_RectByCenterX(New piket(xDFBS, -hFBS(0) - hFBS(1)),
                                                           0, New piket(wFBS, hFBS(0) + hFBS(1)), "0"))

                Dim xPar = xDFBS - wFBS / 2

                Dim hCr As Double = IIf(sec.Log_Grunt Or sec.Log_Pov, Tan(PI / 2 - .StenUgol * PI / 180), 0)
                Dim hYP = hFBS(0) + hFBS(1) + 100
                Dim wYP = Math.Abs(hYP * hCr)

                ' The outline starts at the top of the lower block, runs out by wYP, down to -hYP,
                ' across the block width, back up and in, then round the lower block to close the
                ' sand prism.
                Dim pt = New piket(xPar, -hFBS(1))
                pt.Add(New piket(xPar - wYP, -hFBS(1)))
                pt.Add(New piket(xPar, -hYP))
                pt.Add(New piket(xPar + wFBS, -hYP))
                pt.Add(New piket(xPar + wFBS + wYP, -hFBS(1)))
                pt.Add(New piket(xPar + wFBS, -hFBS(1)))
                pt.Add(New piket(xPar + wFBS, -hFBS(1) - hFBS(0)))
                pt.Add(New piket(xPar, -hFBS(1) - hFBS(0)))

                Dim img = acadnet_createImage_polyLine2d(pt, True, False, "0", 0, 1, LineWeight.ByLayer, 0, 0, -1)

                psm_out.acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_SECHENIE_STRIHOVKA", img, 0, hatchscale, 0)
                ents.Add(img)


            End If
            ' These are the base layer thicknesses in fixed order (monolith, concrete, crushed
            ' stone, sand). That order matches the names, hatch patterns and angles used for the
            ' base layers further down.
            Dim hNIZ As Double = sec.Fniz
            Dim hVERH As Double = sec.Fverh(False)
            Dim hOSN() As Integer = {sec.Osnovanie.hmonolit, CInt(sec.Osnovanie.h), sec.Osnovanie.hCh, sec.Osnovanie.hpesok}

            ' The trench is drawn for trench or backfill sections that are not collectors. hSk is
            ' the horizontal run per unit height of a sloped wall, and it is 0 (vertical walls)
            ' unless Log_Grunt is set.
            If sec.Log_KanZapOrGrunt And Not sec.isKollektor Then

                Dim hSk As Double = IIf(sec.Log_Grunt, Tan(PI / 2 - sec.StenUgol * PI / 180), 0)
                Dim xOsn = sec.Osnovanie.dx_osnovanie
                Dim yOsn = sec.Osnovanie.dy_osnovanie

                ' The four heights are stacked for the slope offsets: base offset, bottom depth,
                ' casing diameter plus cover, then 1.25 times the casing radius above that.
                Dim hDXArr() As Double = {yOsn, hNIZ, 2 * Dcentr_fut + hVERH, 1.25 * Dcentr_fut}
                ' xCentr is the left edge of the pipe strip (first centre minus its left spacing),
                ' and YVerhEtCentr is its right edge at the channel width.
                Dim xCentr = d_trub(0).gCentr.x - d_trub(0).DIST_AXE.Left
                Dim YVerhEtCentr = wKan

                ' When the total base height equals the sand thickness, only sand is present. The
                ' side offset xOsn is then dropped and the loop below skips the intermediate step
                ' points.
                Dim hotBetElka = sec.Osnovanie.gH = sec.Osnovanie.hpesok
                If hotBetElka Then
                    xOsn = 0
                End If
                ' These are the trench edges at y=0, widened by the slope over the monolith,
                ' concrete and stone layers plus hNIZ, plus xOsn. With hSk 0.5, layers 100+0+150,
                ' hNIZ 200, xOsn 100 and xCentr 0, YDetLeft = 0 - 125 - 100 - 100 = -325. Sand is
                ' not part of this sum.
                Dim YDetLeft = xCentr - (sec.Osnovanie.hmonolit + CDBL(sec.Osnovanie.h) + sec.Osnovanie.hCh) * hSk - hNIZ * hSk - xOsn
                Dim YDetRight = YVerhEtCentr + (sec.Osnovanie.hmonolit + CDBL(sec.Osnovanie.h) + sec.Osnovanie.hCh) * hSk + hNIZ * hSk + xOsn

                ' The offsets accumulate: index k is the edge shifted by the slope over the first
                ' k heights of hDXArr. Index 2 is used as the top edge when the section has a
                ' channel.
                Dim XDetLeft() As Double = {xCentr,
                                            xCentr - hDXArr(0) * hSk,
                                            xCentr - (hDXArr(0) + hDXArr(1)) * hSk,
                                            xCentr - (hDXArr(0) + hDXArr(1) + hDXArr(2)) * hSk}

                Dim XDetRight() As Double = {YVerhEtCentr,
                                            YVerhEtCentr + hDXArr(0) * hSk,
                                            YVerhEtCentr + (hDXArr(0) + hDXArr(1)) * hSk,
                                            YVerhEtCentr + (hDXArr(0) + hDXArr(1) + hDXArr(2)) * hSk}

                Dim pt1 As piket = Nothing
                Dim pt2 As piket = Nothing
                Dim pt3 As piket = Nothing
                Dim pt4 As piket = Nothing

                Dim pt = New List(Of piket)
                ' Without a channel a stepped base outline is built. pt4 collects the right side
                ' and pt the left side. Each non-zero layer steps y2_ down by its thickness and
                ' both sides out by Osnovanie.w. Example: monolith 100 only, w=50, hNIZ 200, wKan
                ' 1000 gives right (1000,-200),(1000,-300) and left (0,-200),(0,-300).
                If sec.Log_AnyKanal = False Then

                    Dim X_ As Double = YVerhEtCentr
                    Dim Y_ As Double = 0
                    Dim y2_ As Double = -hNIZ


                    For i = 0 To hOSN.Length - 1
                        ' The sand layer (index 3) neither lowers y2_ nor widens the sides. It
                        ' only adds points at the current level.
                        Dim hE = hOSN(i) > 0 And i = 3
                        If hOSN(i) > 0 Then
                            If pt4 Is Nothing Then
                                pt4 = New piket(X_, y2_)
                                pt.Add(New piket(Y_, y2_))
                            Else
                                pt4.Add(New piket(X_, y2_))
                                pt.Add(New piket(Y_, y2_))
                            End If
                            If hE = False Then y2_ = y2_ - hOSN(i)
                            If hotBetElka = False Then
                                pt4.Add(New piket(X_, y2_))
                                pt.Add(New piket(Y_, y2_))
                            End If
                            If hE = False Then
                                X_ = X_ + CDBL(sec.Osnovanie.w)
                                Y_ = Y_ - CDBL(sec.Osnovanie.w)
                            End If
                            If hE = True Then
                                pt4.Add(New piket(X_, y2_))
                                pt.Add(New piket(Y_, y2_))
                            End If
                        End If
                    Next
                    ' If no layer is above zero, the outline is a plain trapezoid from the trench
                    ' edges at y=0 down to -hNIZ. Otherwise slope lines pt1 and pt2 rise from the
                    ' edges by hDXArr(2)+hDXArr(3), pt3 is a level line at height hDXArr(2), and
                    ' pt4 is closed by adding both top edges and then the left points in reverse.
                    If pt4 Is Nothing Then
                        pt4 = New piket(YDetLeft, 0)
                        pt4.Add(New piket(YDetRight, 0))
                        pt4.Add(New piket(YVerhEtCentr, -hNIZ))
                        pt4.Add(New piket(xCentr, -hNIZ))
                    Else
                        pt1 = New piket(YDetLeft, 0)
                        pt1.Add(New piket(YDetLeft - (hDXArr(2) + hDXArr(3)) * hSk, hDXArr(2) + hDXArr(3)))
                        pt2 = New piket(YDetRight, 0)
                        pt2.Add(New piket(YDetRight + (hDXArr(2) + hDXArr(3)) * hSk, hDXArr(2) + hDXArr(3)))
                        pt3 = New piket(YDetLeft - (hDXArr(2)) * hSk, hDXArr(2))
                        pt3.Add(New piket(YDetRight + (hDXArr(2)) * hSk, hDXArr(2)))


                        pt4.Add(New piket(YDetRight, 0))
                        pt4.Add(New piket(YDetLeft, 0))
                        For i = pt.Count - 1 To 0 Step -1
                            pt4.Add(pt(i))
                        Next

                    End If
                Else
                    ' With a channel the fill is a trapezoid from the slope-shifted edges
                    ' XDetLeft(2) and XDetRight(2) at y=0 down to the channel bottom line at
                    ' -hNIZ.
                    pt4 = New piket(XDetLeft(2), 0)
                    pt4.Add(New piket(XDetRight(2), 0))
                    pt4.Add(New piket(YVerhEtCentr, -hNIZ))
                    pt4.Add(New piket(xCentr, -hNIZ))
                End If

                ' The sand hatch of the trench fill is drawn only when no pipe has a casing. With
                ' casings, only a ground line at y=0 is added, from the strip's left edge to
                ' XDetRight(1).
                If Log_Futl = False Then
                    Dim img = acadnet_createImage_polyLine2d(pt4, True, False, "0", 0, 1, LineWeight.ByLayer, 0, 0, -1)
                    psm_out.acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_SECHENIE_STRIHOVKA", img, 0, hatchscale, 0)
                    ents.Add(img)
                End If

                If Log_Futl = True Then
                    ents.Add(acadnet_CreateImage_line(New piket(XDetLeft(0), 0), New piket(XDetRight(1), 0), 0, LineWeight.ByLayer, "0", UID_SEC, Nothing))
                End If
                '----------------------------------------------
                ' Откосы траншеи
                '----------------------------------------------
                If pt1 IsNot Nothing Then ents.Add(acadnet_CreateImage_line(New piket(pt1.x, pt1.y), New piket(pt1.base.x, pt1.base.y), 0, LineWeight.ByLayer, "0", UID_SEC, Nothing))
                ' Like pt1, the pt2 and pt3 lines are drawn only when the layered base branch
                ' built them. Each draws its chain's first point to the point its base property
                ' reaches.
                If pt2 IsNot Nothing Then ents.Add(acadnet_CreateImage_line(New piket(pt2.x, pt2.y), New piket(pt2.base.x, pt2.base.y), 0, LineWeight.ByLayer, "0", UID_SEC, Nothing))
                If pt3 IsNot Nothing Then ents.Add(acadnet_CreateImage_line(New piket(pt3.x, pt3.y), New piket(pt3.base.x, pt3.base.y), 0, LineWeight.ByLayer, "0", UID_SEC, Nothing))

            End If
            '-----------------------------------
            ' Оформление канала. Высоты
            '-----------------------------------
            Dim hNizKan As Double = IIf(sec.Log_KanOp = True, 0, -.Fniz)
            ' With supports, the channel floor is at 0 and the top at H_VERH_FUT (GetverhTRB ×
            ' 1000, rounded to Integer) plus Fverh. Otherwise the floor is at -Fniz and the top at
            ' the largest casing diameter plus Fverh: with Dcentr_fut 213 and Fverh 300 the top is
            ' at 726.
            Dim hVerhKanal As Double = IIf(sec.Log_KanOp = True, H_VERH_FUT + .Fverh(False), 2 * Dcentr_fut + .Fverh(False))

            ' The wall outline goes round the inside opening and the outer walls of thickness Kw
            ' and floor KHpol as one closed hatched polyline. When the slab has a step (h0 > 0),
            ' the walls rise by hPliVer1 = h1 - h0 to meet it.
            If sec.Log_AnyKanal Then
                firstpic.y = hVerhKanal
                firstpic.x = wKan / 2
                Dim hPliVer1 As Double = IIf(.GKanal.kHPER.h0 > 0, .GKanal.kHPER.h1 - .GKanal.kHPER.h0, 0)
                Dim pt = New piket(0, hNizKan)
                pt.Add(New piket(wKan, hNizKan))
                pt.Add(New piket(wKan, hVerhKanal + hPliVer1))
                pt.Add(New piket(wKan + CDbl(.GKanal.Kw), hVerhKanal + hPliVer1))
                pt.Add(New piket(wKan + CDbl(.GKanal.Kw), hNizKan - CDbl(.GKanal.KHpol)))
                pt.Add(New piket(-CDbl(.GKanal.Kw), hNizKan - CDbl(.GKanal.KHpol)))
                pt.Add(New piket(-CDbl(.GKanal.Kw), hVerhKanal + hPliVer1))
                pt.Add(New piket(0, hVerhKanal + hPliVer1))
                pt.Add(New piket(0, hNizKan))
                Dim img As acad_ImageDataPrimitive


                img = acadnet_createImage_polyLine2d(pt, True, False, "0", 0, 1, LineWeight.ByLayer, 0, 0, -1)
                psm_out.acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_SECHENIE_KANAL_STRIHOVKA", img, 0, HtrbAxe, 0)
                ents.Add(img)


                Dim hPlita As Double = 0
                ' A stepped slab has a lower part of width w0 up to hPliVer1 and an upper part of
                ' width w1 up to h1, and its last point repeats the first. Without a step the slab
                ' is a w1 × h1 rectangle. hPlita holds the slab height used to centre its name.
                If .GKanal.kHPER.h0 > 0 Then
                    firstpic.y = hVerhKanal + hPliVer1
                    hPlita = .GKanal.kHPER.h1 + hPliVer1
                    Dim pt1 = New piket(wKan / 2 - .GKanal.kHPER.w0 / 2, hVerhKanal)

                    pt1.Add(New piket(wKan / 2 - .GKanal.kHPER.w0 / 2, hVerhKanal + hPliVer1))
                    pt1.Add(New piket(wKan / 2 - .GKanal.kHPER.w1 / 2, hVerhKanal + hPliVer1))
                    pt1.Add(New piket(wKan / 2 - .GKanal.kHPER.w1 / 2, hVerhKanal + .GKanal.kHPER.h1))
                    pt1.Add(New piket(wKan / 2 + .GKanal.kHPER.w1 / 2, hVerhKanal + .GKanal.kHPER.h1))
                    pt1.Add(New piket(wKan / 2 + .GKanal.kHPER.w1 / 2, hVerhKanal + hPliVer1))
                    pt1.Add(New piket(wKan / 2 + .GKanal.kHPER.w0 / 2, hVerhKanal + hPliVer1))
                    pt1.Add(New piket(wKan / 2 + .GKanal.kHPER.w0 / 2, hVerhKanal))
                    pt1.Add(New piket(pt1.x, pt1.y))
                    ents.Add(acadnet_createImage_polyLine2d(pt1, True, False, "_PSM_SECHENIE_PLITA_PER", 0, 1, LineWeight.ByLayer, 0, 0, -1))
                Else
                    hPlita = .GKanal.kHPER.h1
                    Dim pt1 = New piket((wKan - .GKanal.kHPER.w1) / 2, hVerhKanal)
                    pt1.Add(New piket((wKan - .GKanal.kHPER.w1) / 2, hVerhKanal + .GKanal.kHPER.h1))
                    pt1.Add(New piket((wKan + .GKanal.kHPER.w1) / 2, hVerhKanal + .GKanal.kHPER.h1))
                    pt1.Add(New piket((wKan + .GKanal.kHPER.w1) / 2, hVerhKanal))
                    ents.Add(acadnet_createImage_polyLine2d(pt1, True, False, "_PSM_SECHENIE_PLITA_PER", 0, 1, LineWeight.ByLayer, 0, 0, -1))
                End If
                ' The label is the slab designation up to the first "(". If there is no "(", Split
                ' returns the whole string.
                Dim kanalName = sec.GKanal.sHPER.Split("("c)(0)
                Dim textPos = New piket(wKan / 2, hVerhKanal + hPlita / 2)
                ' The shared txtCloneHndl is cleared before each slab name text is created.
                PanelCommands.Commander.txtCloneHndl = ""
                ents.Add(acadnet_CreateImage_Text(textPos, kanalName, 2.5 * sec.masOut, 0, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 0, "_PSM_SECHENIE_PLITA_PER_NAME", True, True))
            End If

            '-----------------------
            ' Координаты основания
            '-----------------------

            If Not Str_FindSubStr(.GKanal.secStatus, "Существующий", True, 0) And .Osnovanie.gH > 0 And Not sec.Log_Pov Then
                ' Base layers under the channel are drawn only when the section status does not
                ' contain "Существующий", the total base height is positive and the section is not
                ' Log_Pov. The loop runs through all four layer slots, and only non-zero layers
                ' produce geometry.
                Dim xOsn As Integer = .Osnovanie.w
                Dim h_() = {.Osnovanie.hmonolit, CInt(.Osnovanie.h), .Osnovanie.hCh, .Osnovanie.hpesok}
                Dim name_osn_() = {"монолитное ж/б основание", "бетонная подготовка", "щебеночная подготовка", "песчаная подготовка"}
                Dim ugolgtivki() As Double = {0, PI / 2, 0, 0}
                Dim scalegtivki() = {0.25, 0.25, 0.25, 0.25}
                Dim txtgtivki() = {"ANSI35", "ANSI35", "GRAVEL", "AR-SAND"}
                Dim pt As piket = Nothing
                Dim h_old As Integer = 0
                Dim xcentr As Double = xOsn
                For i = 0 To 3

                    ' h_old includes the current layer, so layer i spans from hNizKan - h_old up
                    ' by h_(i). Each drawn layer is wider by Osnovanie.w on both sides. With
                    ' monolith 100, sand 50, w 100, hNizKan -200 and wKan 1000, the monolith
                    ' covers y -300..-200 and x -100..1100, and the sand covers y -350..-300 and x
                    ' -200..1200.
                    h_old = h_old + h_(i)
                    If h_(i) > 0 Then

                        If sec.Log_AnyKanal = True Then

                            Dim hkanal = (h_old) / 1
                            Dim hdnkan = _CDBL(.GKanal.KHpol) / 1

                            ' With a channel, the layers hang below the channel floor slab (KHpol)
                            ' and extend past the outer walls (Kw) as well.
                            pt = New piket(-xcentr - _CDBL(sec.GKanal.Kw), hNizKan - hdnkan - hkanal)
                            pt.Add(New piket(-xcentr - _CDBL(sec.GKanal.Kw), hNizKan - hdnkan - hkanal + h_(i)))
                            pt.Add(New piket(wKan + xcentr + _CDBL(sec.GKanal.Kw), hNizKan - hdnkan - hkanal + h_(i)))
                            pt.Add(New piket(wKan + xcentr + _CDBL(sec.GKanal.Kw), hNizKan - hdnkan - hkanal))

                            Dim img = acadnet_createImage_polyLine2d(pt, True, False, "_PSM_SECHENIE_OSNOVANIE_LINE", 0, 1, LineWeight.ByLayer, 0, 0, -1)
                            ' Each layer takes the pattern, scale and angle of its index, so
                            ' concrete is hatched at 90°. The layer name carries Num so hatches of
                            ' different sections stay apart.
                            acadnet_CreateImage_Hatch_obj(txtgtivki(i), "_PSM_SECHENIE_OSNOVANIE_STRIHOVKA_" & Num, img, 7, scalegtivki(i), ugolgtivki(i))
                            ents.Add(img)

                        Else
                            pt = New piket(-xcentr, hNizKan - h_old)
                            pt.Add(New piket(-xcentr, hNizKan - h_old + h_(i)))
                            pt.Add(New piket(wKan + xcentr, hNizKan - h_old + h_(i)))
                            pt.Add(New piket(wKan + xcentr, hNizKan - h_old))

                            Dim img = acadnet_createImage_polyLine2d(pt, True, False, "_PSM_SECHENIE_OSNOVANIE_LINE", 0, 1, LineWeight.ByLayer, 0, 0, -1)
                            acadnet_CreateImage_Hatch_obj(txtgtivki(i), "_PSM_SECHENIE_OSNOVANIE_STRIHOVKA_" & Num, img, 7, scalegtivki(i), ugolgtivki(i))
                            ents.Add(img)
                        End If
                        Dim mStr_label = "{\H1x;" & name_osn_(i) & "}"
                        Dim x_ds As Double = 0
                        ' The leader points at the point two links along pt's chain, the top-right
                        ' corner of the layer rectangle. It is divided by masOut because leaders
                        ' work in output units.
                        Dim bottompoint As New piket((pt.base.base.x - x_ds) / sec.masOut, (pt.base.base.y - x_ds) / sec.masOut)

                        Dim mlead_ = acadnet_CreateImage_MLeader(mStr_label, bottompoint, "_PSM_SECHENIE_VYNOSKA_TRB", 2.5, 1, 10, -10, True, Nothing, "_NONE")
                        If mlead_ IsNot Nothing Then ents.Add(mlead_)
                        xcentr = xcentr + xOsn

                    End If

                Next

            End If

            ' The header text becomes "{\H<masOut>x;<Num>", a line "(M 1:<masOut>)" and a fixed
            ' description line, and it is stored on sec.SHeader. Values are joined in array order,
            ' so the braces must stay at the ends.
            Dim txtScale = New String() {"{\H", sec.masOut.ToString, "x;", Num, vbNewLine, "(M 1:", sec.masOut, ")", vbNewLine, "Прокладка трубопроводов Ду ... в изол ... в канале}"}

            sec.SHeader = String.Concat(txtScale)

            ' Waterproofing is drawn with offset 15. Any exception from it is ignored and the
            ' remaining stages still run.
            Try
                acadnet_CreateImage_GidroIZOL(sec, 15, "_PSM_SECHENIE_KANAL_GIDRO_IZOL", ents, 1)

            Catch ex As Exception

            End Try
            Try

                ' Leader labels count down: with 3 pipes the first pipe is "Т3" and the last "Т1".
                ' %%c is the AutoCAD diameter symbol. The wall value comes from Select_stenka, and
                ' the casing diameter follows the slash.
                Dim TrbSignList As List(Of piket) = New List(Of piket)
                For i As Integer = 0 To CDBL(sec.uTCount) - 1
                    Dim xSign As Double = d_trub(i).gCentr.x
                    Dim ySign As Double = d_trub(i).gCentr.y
                    Dim dSign As Double = d_trub(i).trbD(1) / 2
                    Dim nSign As Integer = Select_stenka(d_trub(i).trbD, 0, True)
                    Dim dstenk As Integer = sec.MaxD
                    Dim Specif1 As String = d_trub(i).Specif1
                    Dim Specif2 As String = d_trub(i).Specif2
                    Dim Trb_Sign_txt = "{\H1x;Т" & CDBL(sec.uTCount) - i & " %%c" & d_trub(i).trbD & "x" & nSign & "/" & d_trub(i).trbD(1) & " " & Specif1 & vbNewLine & Specif2 & "}"
                    Dim VyhotBt As Double = 0
                    ' The text is set 25 output units above firstpic.y relative to the pipe
                    ' centre, and the anchor sits on the casing top. Both are divided by masOut.
                    Dim dy_nomer_from_canal = (firstpic.y + 25 * sec.masOut - d_trub(i).gCentr.y) / sec.masOut
                    Dim dyTrb = (ySign + dSign) / sec.masOut
                    ' The bent-leader flag is set for the first pipe of two, or the first two
                    ' pipes of four. Every other count gets straight leaders.
                    Dim hKriv As Boolean = (sec.uTCount = 2 And i = 0)
                    If sec.uTCount = 4 Then hKriv = (i = 0 Or i = 1)

                    ents.Add(acadnet_CreateImage_MLeader(Trb_Sign_txt, New piket(xSign / sec.masOut, dyTrb),
                                                         "_PSM_SECHENIE_VYNOSKA_TRB", 2.5, 1, VyhotBt, dy_nomer_from_canal, hKriv, Nothing, "_NONE"))
                    ' For buried sections a marking tape mark is drawn 400 above the casing top:
                    ' an 80-wide polyline 15 below that height. Tape points are collected, and
                    ' after every second pipe one leader points to the collected pair and the list
                    ' is cleared. With an odd count the last point gets no leader.
                    If sec.Log_Grunt = True Then
                        Dim hLenta As Integer = 400
                        Dim d_ElkFromTrub = ySign + hLenta + dSign

                        Dim lenta As New piket(xSign - 40, d_ElkFromTrub - 15)
                        lenta.Add(New piket(xSign + 40, d_ElkFromTrub - 15))
                        ents.Add(acadnet_createImage_polyLine2d(lenta, False, False, "PSM_SECHENIE_LENTA_MARK", 0, 1, LineWeight.ByLayer, 10, 10, -1))

                        TrbSignList.Add(New piket(xSign / sec.masOut, dyTrb + (hLenta + dSign) / sec.masOut))
                        If (i + 1) Mod 2 = 0 Then
                            Dim mStr_label = "{\H1x;Лента " & vbNewLine & "маркировочная}"
                            ents.Add(acadnet_CreateImage_MLeader(mStr_label, New piket(xSign / sec.masOut, dyTrb + hLenta / (2 * sec.masOut)), "_PSM_SECHENIE_LENTA_VYNOSKA", 2.5, 1, VyhotBt, dy_nomer_from_canal, True, TrbSignList, "_NONE"))

                            TrbSignList.Clear()
                        End If

                    End If
                Next
                Dim secPos = New piket(firstpic.x, firstpic.y + 40 * sec.masOut)
            Catch ex As Exception
            End Try


            Try

                ' Channel dimensions are laid out in rows below the lowest geometry: yH1 lies
                ' under floor, base and one extra dyOut. Rows use offsets of -6, -5, -3 and -1
                ' times dyOut, so the rows scale with OUT_SCALE.
                If (.Log_KanOp = True Or .Log_KanZap = True) Then
                    Dim dyOut = 12 * psmSettings.OUT_SCALE
                    Dim yH1 = hNizKan - CDbl(.GKanal.KHpol) - .Osnovanie.gH - dyOut
                    ents.Add(acadnet_CreateImage_dimention(New piket(-CDbl(.GKanal.Kw), yH1), New piket(wKan + CDbl(.GKanal.Kw), yH1), -6 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))

                    If .Osnovanie.w > 0 And .Osnovanie.gH > 0 Then
                        ents.Add(acadnet_CreateImage_dimention(New piket(-CDbl(.GKanal.Kw), yH1), New piket(-CDbl(.GKanal.Kw) - CDbl(.Osnovanie.w), yH1), -6 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(wKan + CDbl(.GKanal.Kw), yH1), New piket(wKan + CDbl(.GKanal.Kw) + CDbl(.Osnovanie.w), yH1), -6 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    End If
                    ents.Add(acadnet_CreateImage_dimention(New piket(0, yH1), New piket(wKan, yH1), -5 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))

                    ents.Add(acadnet_CreateImage_dimention(New piket(-CDbl(.GKanal.Kw), yH1), New piket(0, yH1), -5 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    ents.Add(acadnet_CreateImage_dimention(New piket(wKan, yH1), New piket(wKan + CDbl(.GKanal.Kw), yH1), -5 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))

                    Dim GorStr1 As Double = 0
                    Dim GorStr2 As Double = 0

                    ' For each pipe, its left spacing edge is dimensioned to its centre. For the
                    ' last pipe, the centre is also dimensioned to its right edge, or to the
                    ' channel width when that is visible. Zero-length spans are skipped.
                    For i As Integer = 0 To CDBL(.uTCount) - 1
                        Dim Xcc = d_trub(i).gCentr.x
                        GorStr1 = d_trub(i).gCentr.x - d_trub(i).DIST_AXE.Left
                        GorStr2 = d_trub(i).gCentr.x + d_trub(i).DIST_AXE.Right
                        ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1 - 3 * dyOut), New piket(Xcc, yH1 - 3 * dyOut), -1 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        If i = CDBL(.uTCount) - 1 And .GKanal.isVisInW Then GorStr2 = wKan
                        If i = CDBL(.uTCount) - 1 And Not Xcc = GorStr2 Then ents.Add(acadnet_CreateImage_dimention(New piket(Xcc, yH1 - 3 * dyOut), New piket(GorStr2, yH1 - 3 * dyOut), -1 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    Next

                    GorStr1 = 0
                    GorStr2 = d_trub(0).DIST.Left
                    ' This row alternates gaps (DIST.Left and DIST.Right) and casing diameters,
                    ' moving GorStr1 and GorStr2 along in turn. Spans whose ends coincide are not
                    ' dimensioned.
                    For i As Integer = 0 To CDBL(.uTCount) - 1
                        If Not GorStr2 = GorStr1 Then ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1), New piket(GorStr2, yH1), -3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        GorStr1 += d_trub(i).DIST.Left
                        GorStr2 += d_trub(i).trbD(1)
                        If Not GorStr1 = GorStr2 Then ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1), New piket(GorStr2, yH1), -3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        GorStr1 += d_trub(i).trbD(1)
                        GorStr2 += d_trub(i).DIST.Right
                        If i = CDBL(.uTCount) - 1 And .GKanal.isVisInW Then GorStr2 = wKan
                        If i = CDBL(.uTCount) - 1 And Not GorStr1 = GorStr2 Then ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1), New piket(GorStr2, yH1), -3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    Next

                    ' x0 lies right of the outer wall, the base and one dyOut. Because leader
                    ' numbers count down, the index uTCount - MainNumberTrub picks the pipe
                    ' labelled Т<MainNumberTrub>: with 3 pipes and main number 1, index 2.
                    Dim x0 = wKan + CDbl(.GKanal.Kw) + CDbl(.Osnovanie.w) + dyOut
                    Dim Indx = CDBL(.uTCount) - CDbl(.MainNumberTrub)
                    Dim TrubMainObj = d_trub(Indx)


                    ents.Add(acadnet_CreateImage_dimention(New piket(x0, hVerhKanal), New piket(x0, hVerhKanal + .GKanal.kHPER.h1), 2 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))

                    ' With supports, level marks are placed at x=-500 for channel top, main pipe
                    ' axis, floor and bottom. Vertical dimensions measure from the floor (y=0)
                    ' upward, plus the floor slab and the base.
                    If .Log_KanOp = True Then
                        vPiket("верх кан.", New piket(-500, hVerhKanal + .GKanal.kHPER.h1), ents, False)
                        vPiket("ось трубы", New piket(-500, TrubMainObj.gCentr.y), ents, False)
                        vPiket("пол кан.", New piket(-500, 0), ents, False)
                        vPiket("низ. кан.", New piket(-500, -CDbl(.GKanal.KHpol)), ents, False)
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, 0), New piket(x0, TrubMainObj.gCentr.y), dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, TrubMainObj.gCentr.y), New piket(x0, hVerhKanal), dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, -CDbl(.GKanal.KHpol)), New piket(x0, 0), 2 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, 0), New piket(x0, hVerhKanal), 2 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        If CDbl(.Osnovanie.h) > 0 Then ents.Add(acadnet_CreateImage_dimention(New piket(x0, -CDbl(.GKanal.KHpol)), New piket(x0, -CDbl(.GKanal.KHpol) - CDbl(.Osnovanie.h)), 3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, -CDbl(.GKanal.KHpol)), New piket(x0, hVerhKanal + .GKanal.kHPER.h1), 3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                    Else
                        ' Without supports, heights are measured from -Niz. The span up to twice
                        ' the main pipe's centre height covers the casing when the pipe rests on
                        ' the bottom.
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, 0), New piket(x0, 2 * TrubMainObj.gCentr.y), dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, 2 * TrubMainObj.gCentr.y), New piket(x0, hVerhKanal), dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, (-.Niz - CDbl(.GKanal.KHpol))), New piket(x0, -.Niz), 2 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, (-.Niz)), New piket(x0, hVerhKanal), 2 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, -.Niz - CDbl(.GKanal.KHpol)), New piket(x0, hVerhKanal + .GKanal.kHPER.h1), 3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        If CDbl(.Osnovanie.h) > 0 Then ents.Add(acadnet_CreateImage_dimention(New piket(x0, -.Niz - CDbl(.GKanal.KHpol)), New piket(x0, -.Niz - CDbl(.GKanal.KHpol) - CDbl(.Osnovanie.h)), 3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                        ents.Add(acadnet_CreateImage_dimention(New piket(x0, (-.Niz)), New piket(x0, 0), dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                    End If
                End If
                ' For buried sections, width dimensions sit under the base, and the vertical
                ' dimensions are placed at the right trench edge at the top of the slope.
                If .Log_Grunt Then
                    Dim dyOut = 12 * psmSettings.OUT_SCALE
                    Dim yH1 = hNizKan - .Osnovanie.gH - dyOut
                    ents.Add(acadnet_CreateImage_dimention(New piket(0, yH1), New piket(wKan, yH1), -6 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))

                    If CDbl(.Osnovanie.h) > 0 Then
                        ents.Add(acadnet_CreateImage_dimention(New piket(-CDbl(.Osnovanie.w), yH1), New piket(0, yH1), -6 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    End If
                    If .Osnovanie.w > 0 And .Osnovanie.gH > 0 Then
                        ents.Add(acadnet_CreateImage_dimention(New piket(wKan, yH1), New piket(wKan + CDbl(.Osnovanie.w), yH1), -6 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    End If
                    ents.Add(acadnet_CreateImage_dimention(New piket(0, yH1), New piket(wKan, yH1), -5 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))


                    Dim GorStr1 As Double = 0
                    Dim GorStr2 As Double = 0

                    For i As Integer = 0 To CDBL(.uTCount) - 1
                        Dim Xcc = d_trub(i).gCentr.x
                        GorStr1 = d_trub(i).gCentr.x - d_trub(i).DIST_AXE.Left
                        GorStr2 = d_trub(i).gCentr.x + d_trub(i).DIST_AXE.Right
                        ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1 - 3 * dyOut), New piket(Xcc, yH1 - 3 * dyOut), -1 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        If i = CDBL(.uTCount) - 1 And Not Xcc = GorStr2 Then ents.Add(acadnet_CreateImage_dimention(New piket(Xcc, yH1 - 3 * dyOut), New piket(GorStr2, yH1 - 3 * dyOut), -1 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    Next

                    GorStr1 = 0
                    GorStr2 = d_trub(0).DIST.Left
                    For i As Integer = 0 To CDBL(.uTCount) - 1
                        If Not GorStr2 = GorStr1 Then ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1), New piket(GorStr2, yH1), -3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        GorStr1 += d_trub(i).DIST.Left
                        GorStr2 += d_trub(i).trbD(1)
                        If Not GorStr1 = GorStr2 Then ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1), New piket(GorStr2, yH1), -3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                        GorStr1 += d_trub(i).trbD(1)
                        GorStr2 += d_trub(i).DIST.Right
                        If i = CDBL(.uTCount) - 1 And Not GorStr1 = GorStr2 Then ents.Add(acadnet_CreateImage_dimention(New piket(GorStr1, yH1), New piket(GorStr2, yH1), -3 * dyOut, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, False, Nothing, DMSTYLE_SEC(sec), False))
                    Next

                    ' X_Left_Dim is the right trench edge at full height: channel width plus base
                    ' offset plus the slope run over bottom, casing and cover. The vertical chains
                    ' step right by the fixed Dim_HDR of 80, which is not scaled by OUT_SCALE.
                    Dim hSk = Tan(PI / 2 - .StenUgol * PI / 180)
                    Dim hDRightLeftArr = .Niz + 2 * Dcentr_fut + .Verh + 1.25 * Dcentr_fut
                    Dim Dim_HDR As Double = 80
                    Dim X_Left_Dim = wKan + sec.Osnovanie.dx_osnovanie + hDRightLeftArr * hSk
                    ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim, -.Niz), New piket(X_Left_Dim, 0), Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                    ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim, 0), New piket(X_Left_Dim, 2 * Dcentr_fut), Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                    ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim, 2 * Dcentr_fut), New piket(X_Left_Dim, 2 * Dcentr_fut + .Verh), Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))

                    ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim + Dim_HDR, -.Niz), New piket(X_Left_Dim + Dim_HDR, Dcentr_fut), Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                    ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim + Dim_HDR, Dcentr_fut), New piket(X_Left_Dim + Dim_HDR, 2 * Dcentr_fut + .Verh), Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))


                    ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim, -.Niz), New piket(X_Left_Dim, 2 * Dcentr_fut + .Verh), 3 * Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))
                    If CDbl(.Osnovanie.h) > 0 Then ents.Add(acadnet_CreateImage_dimention(New piket(X_Left_Dim, -.Niz), New piket(X_Left_Dim, -.Niz - CDbl(.Osnovanie.h)), 3 * Dim_HDR, UID_SEC, "PSM_SECHENIE_DIMENTION", DB_DOC, True, Nothing, DMSTYLE_SEC(sec), False))


                End If

            Catch ex As Exception

            End Try
        End With

    End Sub
#End Region

End Class
