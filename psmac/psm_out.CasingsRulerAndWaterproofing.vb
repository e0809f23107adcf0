' Draws three kinds of profile annotation into a shared list of image primitives: the outline and
' label of a casing or a concrete reinforcement sleeve around a pipe, a striped elevation ruler
' beside the drawing, and a waterproofing strip along a section axis. Each routine only appends to
' the caller's ents list and never clears it, so the caller decides when the collected primitives
' are drawn. Drawing coordinates are real distances and heights multiplied by the route's
' horizontal and vertical scales trs.ms.x and trs.ms.y. The casing routine reads the pipe axis
' from trb.AXE, where the start point is the piket itself and its base is the end point.
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_trb_Axis
Imports obmevel.psm_knl.psm_trb_bot_Plita
Imports obmevel.psm_knl.psm_trb_bot_Svai
Imports obmevel.psm_knl.psm_kust.psm_head
Imports obmevel.psm_knl.psm_sechenie_config.psm_oformlenie_config
Imports obmevel.psm_knl.psm_temp.bd_coating
Imports obmevel.psm_dc.psm_dc3
Imports obmevel.psm_dc.psm_dc1
Imports obmevel.psm_dc.psm_dc2
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_dyn_block
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_arm
Imports obmevel.psm_knl.psm_sechenie_config

Partial Public Class psm_out

    ''' <summary>
    ''' Draws the casing (WithBeton = False, from prFut) or the reinforcement sleeve (WithBeton =
    ''' True, from prOboyma) of one pipe, then adds a leader label with material, standard and plan
    ''' length. Nothing is drawn when the chosen object is missing or its size is not positive.
    ''' </summary>
    Public Shared Sub COMM_ADD_FUTLAR(ByVal trs As Trassa, _
                                      ByVal trb As Communic, _
                                      ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), _
                                      ByVal WithBeton As Boolean)

        Dim Futl As psmFutlar = trb.prFut
        If (WithBeton = True) Then Futl = trb.prOboyma

        If (Futl IsNot Nothing) Then

            Dim diam As Double = 0
            If WithBeton = True Then
                diam = Futl.ObSize().y * 1000
            Else
                diam = Futl.GetDF()
            End If

            If (diam > 0) Then

                Dim mx As Double = trs.ms.x
                Dim my As Double = trs.ms.y

                ' Column diameters are in millimetres, so /2000 turns a diameter into a half-width
                ' in metres. For example, cDia 600 with LX 500 gives Lr = 0.3 + 0.5 = 0.8 m,
                ' measured from the axis start.
                Dim LIndent As Integer = 0
                Dim RIndent As Integer = 0
                If (trb.RColVis = True) Then RIndent = trb.GetRightCol().cDia
                If (trb.LColVis = True) Then LIndent = trb.dtColLeft.cDia

                Dim Lr As Double = LIndent / 2000.0# + Futl.LX / 1000.0#
                Dim Rr As Double = RIndent / 2000.0# + Futl.RX / 1000.0#

                ' This is the pipe half-diameter, already multiplied by the vertical scale.
                Dim Trb_d = trb.GetProjectDia(False) * my / 2000

                Dim LHX_Click As Double = trb.AXE.x * mx
                Dim RHX_Click As Double = trb.AXE.base.x * mx


                Dim LHY_Click As Double = trb.AXE.H1.H
                Dim RHY_Click As Double = trb.AXE.base.H1.H

                ' When a connected pipe sits at an end, the click point is moved inward by Trb_d.
                ' The pipe-type branches below may then overwrite it.
                If (trb.LV_Trb IsNot Nothing) Then
                    LHY_Click = trb.AXE.pGetCurrentH(trb.AXE.x + Trb_d, False).H1.H
                    LHX_Click = LHX_Click + Trb_d * mx
                End If

                If (trb.RV_Trb IsNot Nothing) Then
                    RHY_Click = trb.AXE.pGetCurrentH(trb.AXE.base.x - Trb_d, False).H1.H
                    RHX_Click = RHX_Click - Trb_d * mx
                End If

                ' Pressure pipelines put the ends at the column half-width plus the casing
                ' overhang and take the axis height there. Gravity lines and 110 kV lines also
                ' lift the height by Trb_d when a column is visible, and otherwise lift the height
                ' found above. Every other type keeps the values set earlier.
                If (trs.TypeComm = "Водопровод" Or trs.TypeComm = "Газопровод" Or trs.TypeComm = "Напорная канализация") Then
                    LHY_Click = trb.AXE.pGetCurrentH(trb.AXE.x + Lr, False).H1.H
                    LHX_Click = trb.AXE.x * mx + Lr * mx

                    RHY_Click = trb.AXE.pGetCurrentH(trb.AXE.base.x - Rr, False).H1.H
                    RHX_Click = trb.AXE.base.x * mx - Rr * mx

                ElseIf (trs.IsSamotek(False) Or trs.TypeComm = "Сеть электроснабжения от 110 кВ") Then
                    LHX_Click = trb.AXE.x * mx + Lr * mx
                    If (trb.LColVis = True) Then
                        LHY_Click = trb.AXE.pGetCurrentH(trb.AXE.x + Lr, False).H1.H + Trb_d
                    Else
                        LHY_Click = LHY_Click + Trb_d
                    End If

                    RHX_Click = trb.AXE.base.x * mx - Rr * mx
                    If (trb.RColVis = True) Then
                        RHY_Click = trb.AXE.pGetCurrentH(trb.AXE.base.x - Rr, False).H1.H + Trb_d
                    Else
                        RHY_Click = RHY_Click + Trb_d
                    End If

                End If

                Dim yStart As Double = diam / 2000.0#

                Try
                    Dim Lyf As Double = Futl.LY * my / 1000.0#
                Catch ex As Exception

                End Try

                Try
                    Dim Ryf As Double = Futl.RY * my / 1000.0#
                Catch ex As Exception

                End Try

                If (trs.TypeComm = "Сеть электроснабжения от 110 кВ") Then
                    Dim TrbY_D As Double = Trb_d / my
                End If

                Dim iPik As piket = Nothing
                Dim obj_klyuch As piket = Nothing

                ' OtmetkySoor supplies the casing's bottom (H1) and top (H2) elevations at both
                ' ends. Everything below depends on it, so without it nothing at all is drawn, not
                ' even the label.
                Dim kron2 As piket = Futl.OtmetkySoor(trb)
                If Not kron2 Is Nothing Then


                    If (trs.isSlabotochka()) Then
                        ' For low-current lines the stacked block height is taken off all four
                        ' elevations. For example, blocks of 100 mm with 2 designed and 1 existing
                        ' block and a 20 mm gap give (200 + 100 + 20·2) / 1000 = 0.34 m.
                        Dim H_Sl As Double = (trb.TEL_H_BLOCK * trb.Tel_Proj_HCount + trb.TEL_H_BLOCK * trb.Tel_Exist_HCount + trb.TEL_H_BLOCK_ZAZOR * (trb.Tel_Proj_HCount + trb.Tel_Exist_HCount - 1)) / 1000.0
                        kron2.H1.H -= H_Sl
                        kron2.H2.H -= H_Sl
                        kron2.base.H1.H -= H_Sl
                        kron2.base.H2.H -= H_Sl
                    End If

                    ' Builds four drawing points in order: start bottom, start top, end top, end
                    ' bottom. Add chains each point through base, so obj_klyuch.base.base.base is
                    ' the end-bottom point.
                    obj_klyuch = New piket(kron2.x * mx, kron2.H1.H * my, Nothing, Nothing, Nothing, Nothing, "", False)

                    obj_klyuch.Add(New piket(kron2.x * mx, kron2.H2.H * my, Nothing, Nothing, Nothing, Nothing, "", False))

                    obj_klyuch.Add(New piket(kron2.base.x * mx, kron2.base.H2.H * my, Nothing, Nothing, Nothing, Nothing, "", False))

                    obj_klyuch.Add(New piket(kron2.base.x * mx, kron2.base.H1.H * my, Nothing, Nothing, Nothing, Nothing, "", False))

                    ' Outside the GOST 21.704-2011 style, a closed rectangle is drawn for casings
                    ' only. In that style, two open lines are drawn for both casings and sleeves:
                    ' the bottom edge with 0.2 ticks pointing down, and the top edge with ticks
                    ' pointing up.
                    If (psm_Vars.psmSettings.Oforml_STYLE_PERES <> "По ГОСТ 21.704-2011") Then

                        If (WithBeton = False) Then
                            Dim FutEnt = acad_function_net.acadnet_createImage_polyLine2d(obj_klyuch, True, False, "_PSM_TRASSA_FUTLAR", 0, 1.0#, LineWeight.LineWeight030, 0.0#, 0.0#, -1)
                            ents.Add(FutEnt)
                        End If

                    Else

                        Dim u1 As piket = New piket(obj_klyuch.x, obj_klyuch.y - 0.2, Nothing, Nothing, Nothing, Nothing, "", False)
                        u1.Add(New piket(obj_klyuch.x, obj_klyuch.y, Nothing, Nothing, Nothing, Nothing, "", False))
                        u1.Add(New piket(obj_klyuch.base.base.base.x, obj_klyuch.base.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                        u1.Add(New piket(obj_klyuch.base.base.base.x, obj_klyuch.base.base.base.y - 0.2, Nothing, Nothing, Nothing, Nothing, "", False))
                        Dim FutEnt = acad_function_net.acadnet_createImage_polyLine2d(u1, False, False, "_PSM_TRASSA_FUTLAR", 0, 1.0#, LineWeight.LineWeight030, 0.0#, 0.0#, -1)
                        ents.Add(FutEnt)

                        Dim u2 As piket = New piket(obj_klyuch.base.x, obj_klyuch.base.y + 0.2, Nothing, Nothing, Nothing, Nothing, "", False)
                        u2.Add(New piket(obj_klyuch.base.x, obj_klyuch.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                        ' The y of the end-top point is taken from obj_klyuch.base.base, the third
                        ' point, so the top line joins the two H2 corners.
                        u2.Add(New piket(obj_klyuch.base.base.base.x, obj_klyuch.base.base.y, Nothing, Nothing, Nothing, Nothing, "", False))
                        u2.Add(New piket(obj_klyuch.base.base.base.x, obj_klyuch.base.base.y + 0.2, Nothing, Nothing, Nothing, Nothing, "", False))
                        Dim FutEnt2 = acad_function_net.acadnet_createImage_polyLine2d(u2, False, False, "_PSM_TRASSA_FUTLAR", 0, 1.0#, LineWeight.LineWeight030, 0.0#, 0.0#, -1)
                        ents.Add(FutEnt2)

                    End If

                    Dim hToAdd As Double = 0#
                    ' Gravity lines use the pipe centre rather than its invert, so heights read
                    ' from the axis are raised by half the pipe diameter.
                    If (trs.IsSamotek(False)) Then
                        hToAdd = trb.GetProjectDia(False) / 2000.0# * my
                    End If

                    If (WithBeton = True) Then


                        Dim LHY_click_obr As Double
                        Dim RHY_click_obr As Double


                        Dim LObX As Double = trb.AXE.x + Lr + Futl.LX / 1000.0#
                        Dim RobX As Double = trb.AXE.base.x - Rr - Futl.RX / 1000.0#

                        LHY_click_obr = (trb.AXE.pGetCurrentH(LObX, False).H1.H + hToAdd) * my


                        RHY_click_obr = (trb.AXE.pGetCurrentH(RobX, False).H1.H + hToAdd) * my

                        Dim Lyf As Double = trb.GetProjectDia(False) / 2000.0# * my
                        Dim Ly As Double = Futl.LY / 1000.0#

                        Dim Ry As Double = Futl.RY / 1000.0#

                        Dim obj_d = Futl.ObSize().y / 2

                        ' j = -1 and j = 1 give the lower and upper band of the sleeve. Each band
                        ' is a closed, ANSI35-hatched shape that runs from the pipe wall (±Lyf)
                        ' out to the sleeve edge (±obj_d) plus the end offsets LY and RY.
                        For j = -1 To 1 Step 2


                            Dim u As piket = New piket(LHX_Click, LHY_click_obr + j * obj_d + Ly, Nothing, Nothing, Nothing, Nothing, "", False)

                            u.Add(New piket(LHX_Click, LHY_click_obr + j * Lyf, Nothing, Nothing, Nothing, Nothing, "", False))

                            u.Add(New piket(RHX_Click, RHY_click_obr + j * Lyf, Nothing, Nothing, Nothing, Nothing, "", False))

                            u.Add(New piket(RHX_Click, RHY_click_obr + j * obj_d + Ry, Nothing, Nothing, Nothing, Nothing, "", False))

                            Dim hEnt As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(u, True, False, "_PSM_TRASSA_OBOYMA", 0, 1.0#, LineWeight.LineWeight030, 0.0#, 0.0#, -1)

                            Dim ZalScale As Double = 0.25
                            psm_out.acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_TRASSA_OBOYMA", hEnt, 0, ZalScale, 0.0#)

                            ents.Add(hEnt)


                        Next

                    End If

                    Dim LHY_Futl As Double
                    Dim RHY_Futl As Double


                    LHY_Futl = kron2.H2.H * my
                    RHY_Futl = kron2.base.H2.H * my

                    ' The label anchor and every leader size below are multiplied by H_text. dY is
                    ' worked out in unmultiplied units, which is why iPik.y is divided back by
                    ' H_text.
                    Dim H_text As Double = 10

                    ' This is the midpoint between the two top elevations, whichever end is
                    ' higher.
                    Dim TEXT_Y As Double = Math.Min(LHY_Futl, RHY_Futl) + Math.Abs((LHY_Futl - RHY_Futl) / 2)
                    iPik = New piket(H_text * (LHX_Click + (RHX_Click - LHX_Click) / 2), H_text * TEXT_Y, Nothing, Nothing, Nothing, Nothing, "", False)

                    Dim FutlarMater = Futl.futMater
                    Dim GostF = ""

                    ' Only steel, HDPE and reinforced-concrete casings get a standard number. Any
                    ' other material leaves the "ГОСТ" line without a number.
                    If FutlarMater = "Ст." Then GostF = "10704-91"
                    If FutlarMater = "ПНД" Then GostF = "18599-2001"

                    If (FutlarMater = "Ж/б") Then GostF = "6482-2011"

                    Dim Lz = Futl.GetLenPlan(trb)

                    ' %%C is the AutoCAD control code for the diameter sign. The length is rounded
                    ' by the project rule and printed with a decimal comma.
                    Dim str As String = FutlarMater & " футляр %%C" & Futl.StdTrubaString() & vbNewLine & _
                                        "ГОСТ " & GostF & vbNewLine & "L=" & Format(psm_function_system.NUM_ROUND_TYPE(Lz), psm_function_system.F_LEN_PR()).Replace(".", ",") & " м"

                    Dim EntLayer As String = "_PSM_FUTLAR_INFO"

                    If (WithBeton = True) Then

                        EntLayer = "_PSM_OBOYMA_INFO"

                        ' For a sleeve the casing text is replaced completely by its cross-section
                        ' in millimetres and the length, and it goes on a separate layer.
                        str = " обойма усиления " & (Futl.ObSize().x * 1000).ToString & _
                                   "x" & (Futl.ObSize().y * 1000).ToString & vbNewLine & _
                                                                  "L=" & Format(psm_function_system.NUM_ROUND_TYPE(Lz), psm_function_system.F_LEN_PR()).Replace(".", ",") & " м"

                    End If


                    Dim dX As Double = 0.5
                    Dim dY As Double = 2

                    ' The leader height is found at the middle of the pipe span in drawing X.
                    Dim FutlX As Double = (trb.AXE.x + trb.Dist(False) / 2) * mx

                    ' Only the first relief line is used. Its ground height is raised to the
                    ' highest design level at that X, unless GetRedHMaxByX returned the HErrVAl
                    ' sentinel, so the label sits above both surfaces.
                    Dim iPik2 As piket = trs.RelefLines.Item(0).pGetCurrentH(FutlX, False)

                    Dim redMax As Double = trs.GetRedHMaxByX(FutlX)

                    If (iPik2 IsNot Nothing) Then

                        If (redMax <> psm_function_system.HErrVAl()) Then

                            iPik2.H1.H = Math.Max(iPik2.H1.H, redMax)

                        End If

                        dY = dY + iPik2.H1.H - iPik.y / H_text
                    End If


                    Dim txEnt As acad_function_net.acad_ImageDataPrimitive = acad_function_outprofil.acadnet_CreateImage_MLeader(str, iPik, EntLayer, 0.25 * H_text, 0.15 * H_text, dX * H_text, dY * H_text, True, Nothing, "_NONE")

                    If txEnt IsNot Nothing Then
                        ents.Add(txEnt)
                    End If

                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' Draws an elevation ruler of k steps of height h and width m, on the right edge of the
    ''' background when FlRightDraw is set and at x = 0 otherwise. It labels each step with its
    ''' elevation and fills every other step solid.
    ''' </summary>
    Public Shared Sub acadnet_Createimage_Lineyka(ByVal trs As Trassa, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), ByVal k As Integer, ByVal m As Double, ByVal h As Double, ByVal FlRightDraw As Boolean)

        Dim x0 As Double = IIf(FlRightDraw = True, trs.RangeBlackGround.y, 0)


        Dim hr As Integer

        Dim my As Double = trs.ms.y

        Dim sY0 As Double = trs._UGor * my

        ' CInt rounds the scaled horizon to a whole drawing unit, and every step is laid from that
        ' value. For example, _UGor 145.37 with my 10 gives hr 1454, so with h 10 the first label
        ' is at y 1464 and reads 146.40.
        hr = CInt(sY0)

        ' Labels sit 2 + 2m away from the reference edge, outside the ruler. They are left-aligned
        ' on the right side and right-aligned on the left side, so the text grows away from the
        ' drawing.
        Dim iPik As piket = New piket(IIf(FlRightDraw, x0 + 2 + 2 * m, x0 - 2 - 2 * m), 0, Nothing, Nothing, Nothing, Nothing, "", False)

        Dim eTextMode As TextHorizontalMode = TextHorizontalMode.TextLeft

        Dim rTextMode As TextHorizontalMode = TextHorizontalMode.TextRight


        Dim rVertAllign As TextVerticalMode = TextVerticalMode.TextVerticalMid

        Dim ttextSMODE_ready = CType(IIf(FlRightDraw, eTextMode, rTextMode), TextHorizontalMode)


        ' x0 now becomes the ruler strip's near-side edge, a distance of 2 beyond the reference
        ' edge.
        x0 = IIf(FlRightDraw, x0 + 2 - m, x0 - 2 - m)

        ' The labels start at j = 1, so the baseline hr itself is not labelled. Each label
        ' converts its drawing y back to an elevation by dividing by my.
        For j = 1 To k

            iPik.y = hr + h * j

            Dim H1 As descrH = New descrH(iPik.y / my, "не определен")

            ents.Add(acadnet_CreateImage_Text(iPik, H1.FH(False, "#.00"), psm_Cmd.psm_commads.DEF_HTXT, 0, ttextSMODE_ready, rVertAllign, 0, "_PSM_LINEYKA_TEXT", True, True))


        Next


        ' Only the even steps 0, 2, 4… are filled. For k = 5, steps 0, 2 and 4 are filled, so an
        ' odd k ends on a filled step.
        For j = 0 To k - 1 Step 2

            Dim u As piket = New piket(x0, hr + h * j, Nothing, Nothing, Nothing, Nothing, "", False)

            u.Add(New piket(x0 + m, hr + h * j, Nothing, Nothing, Nothing, Nothing, "", False))

            u.Add(New piket(x0 + m, hr + h * j + h, Nothing, Nothing, Nothing, Nothing, "", False))

            u.Add(New piket(x0, hr + h * j + h, Nothing, Nothing, Nothing, Nothing, "", False))

            Dim Ent As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(u, True, False, "0", 0, 1.0#, LineWeight.ByLayer, 0.0#, 0.0#, -1)

            acadnet_CreateImage_Hatch_obj("SOLID", "_PSM_LINEYKA_ZALIVKA", Ent, 0, 0.99, 0)
            ents.Add(Ent)

        Next

        ' One closed outline around the whole ruler frames both the filled and the empty steps.
        Dim u1 As piket = New piket(x0, hr, Nothing, Nothing, Nothing, Nothing, "", False)

        u1.Add(New piket(x0 + m, hr, Nothing, Nothing, Nothing, Nothing, "", False))

        u1.Add(New piket(x0 + m, hr + h * k, Nothing, Nothing, Nothing, Nothing, "", False))
        u1.Add(New piket(x0, hr + h * k, Nothing, Nothing, Nothing, Nothing, "", False))

        Dim KentS As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(u1, True, False, "0", 0, 1.0#, LineWeight.ByLayer, 0.0#, 0.0#, -1)



        ents.Add(KentS)

    End Sub

    ''' <summary>
    ''' Draws a waterproofing strip of width wg along the section's waterproofing axis, with km
    ''' dividing the widths and rectangle sizes into drawing units. Nothing is drawn when the axis
    ''' has fewer than three points.
    ''' </summary>
    Public Shared Sub acadnet_CreateImage_GidroIZOL(ByVal sec As psm_Universal_Sec, ByVal wg As Integer, ByVal SLOY As String, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), ByVal km As Double)

        Dim iPk = sec.Set_gidroIzol_Axis(km, wg)

        If (iPk IsNot Nothing AndAlso iPk.Count > 2) Then

            Dim midPiket As arrPikets = Nothing
            ' RegionW fills midPiket with the points of a band of half-width wg / (2km) around the
            ' axis. Only its second half is kept below as the new axis.
            acad_function_net.acadnet_CreateImage_RegionW(wg / (2 * km), iPk, midPiket)

            iPk.Clear()

            ' Count / 2 is a Double that is rounded half-to-even into the Integer loop start. A
            ' count of 7 starts at 4, and a count of 5 starts at 2.
            For j As Integer = midPiket.Count / 2 To midPiket.Count - 1
                iPk.Add(New piket(midPiket.Item(j).x, midPiket.Item(j).y, Nothing, Nothing, Nothing, Nothing, "", False))
            Next

            ' Rectangles of 80/km by 60/km are placed along the new axis on layer SLOY.
            COMM_ADD_RECTS_BY_AXE(iPk, 80 / km, 60 / km, True, wg / km, SLOY, ents)

            ' Here the returned first point of the offset band, not the ByRef list, is drawn as
            ' the closed outline of the strip.
            Dim midPiket2 As piket = acad_function_net.acadnet_CreateImage_RegionW(wg / (2 * km), iPk, midPiket)

            ents.Add(acad_function_net.acadnet_createImage_polyLine2d(midPiket2, True, False, SLOY, 0, 1.0#, LineWeight.ByLayer, 0.0#, 0.0#, -1))


        End If

    End Sub

End Class
