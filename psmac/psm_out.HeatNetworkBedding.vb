' Builds the profile drawing items for the bedding below and around one pipe segment between
' stations x1 and x2, and appends lines and hatched closed polylines to the caller's list. The
' section object of the communication selects one of two layouts. The channel layout draws lines
' above the pipe, a hatched channel floor, optional sand fill and stacked base layers. The soil
' layout draws an optional monolith slab, the same stacked base layers, and sand bands below and
' above the pipe. Thicknesses read from the section are in millimetres and are divided by 1000
' before being added to elevations in metres.
Imports Autodesk.AutoCAD.Colors

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.AutoCAD.DatabaseServices

Imports obmevel.psm_knl
Imports obmevel.psm_dc.psm_GlobConstant
Imports obmevel.psm_dc.psm_drawingCreation
Imports obmevel.psm_knl.psm_Dictionary
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_drawing
Imports obmevel.psm_knl.psm_profil
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_pipe
Imports obmevel.psm_intf.psm_Dialogs

Partial Public Class psm_out

    ''' <summary>
    ''' Start elevations come from trbAxe and end elevations from trbAxe.base. r is the distance
    ''' from the axis to the pipe bottom and top, and DHLeft and DHRight shift the start and end
    ''' elevations. Nothing is added when the section is missing or when neither the channel flag
    ''' nor the soil flag is set. The channel layout wins if both are set.
    ''' </summary>
    Public Shared Sub acadnet_add_Specif_Teploset(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, _
                                                  ByVal x1 As Double, ByVal x2 As Double, _
        ByVal trbAxe As psm_Kernel.piket, ByVal r As Double, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), _
        ByVal DHLeft As Double, ByVal DHRight As Double, _
        ByRef trb As psm_Kernel.Communic)
        Dim tbtSec As psm_uni_Sec.psm_Universal_Sec = trb.GetSecObj
        If tbtSec Is Nothing Then Exit Sub

        ' Y and YV are the axis elevations at the start and end. l1/v1 are the pipe bottom and
        ' l2/v2 the pipe top at the two ends, each with its own shift. For example, Y=100.0, r=0.1
        ' and DHLeft=0.02 give l1=99.92 and l2=100.12.
        Dim Y As Double = trbAxe.H1.H
        Dim YV As Double = trbAxe.base.H1.H
        Dim l1 As Double = Y - r + DHLeft
        Dim v1 As Double = YV - r + DHRight
        Dim l2 As Double = Y + r + DHLeft
        Dim v2 As Double = YV + r + DHRight
        ' X multiplies the axis stations used for the hatched slab outlines, while every other
        ' outline uses x1 and x2 directly.
        Dim X As Double = trs.ms.x
        'shtrih
        Dim shtrih_kanal As Double = 0.05 'Тип штриховки и Масштаб для штриховки Щебня , m
        Dim shtrih_monol As Double = 0.007 'Тип штриховки и Масштаб для штриховки Монолитного основания kanal-розетки , m
        Dim shtrih_pesok As Double = 0.01 'Тип штриховки и Масштаб для штриховки песка, m
        Dim shtrih_pesok_v_grunte As Double = 0.02 'Масштаб для штриховки песка, m
        ' l1k and v1k track the running top of the next base layer at the start and end. l2k and
        ' v2k hold the top of the channel floor.
        Dim o_nlm, o_nl, o_osnov, o_ch, l1k, v1k, l2k, v2k As Double
        If tbtSec.Log_AnyKanal Then
            Dim k_LW As LineWeight = 30
            ' Two lines sit above the pipe top: the first at Fverh above it, the second higher
            ' again by kHPER.h1.
            ents.Add(acadnet_CreateImage_line(New piket(x1, l2 + tbtSec.Fverh(True) / 1000), New piket(x2, v2 + tbtSec.Fverh(True) / 1000), 0, k_LW, "_PSM_TRASSA_KANAL_VERH_LINE", ""))
            ents.Add(acadnet_CreateImage_line(New piket(x1, l2 + (tbtSec.Fverh(True) + tbtSec.GKanal.kHPER.h1) / 1000), New piket(x2, v2 + (tbtSec.Fverh(True) + tbtSec.GKanal.kHPER.h1) / 1000), 0, k_LW, "_PSM_TRASSA_KANAL_VERH_LINE", ""))
            ' The channel floor is drawn only for a positive floor thickness. It consists of two
            ' lines at Fniz and at Fniz+KHpol below the pipe bottom, plus a closed outline between
            ' them hatched with ANSI35.
            If tbtSec.GKanal.KHpol > 0 Then
                Dim l1n, v1n As Double
                l1n = l1 - tbtSec.Fniz / 1000
                v1n = v1 - tbtSec.Fniz / 1000
                Dim l2n, v2n As Double
                l2n = l1 - (tbtSec.Fniz + tbtSec.GKanal.KHpol) / 1000
                v2n = v1 - (tbtSec.Fniz + tbtSec.GKanal.KHpol) / 1000
                ents.Add(acadnet_CreateImage_line(New piket(x1, l1n), New piket(x2, v1n), 0, k_LW, "_PSM_TRASSA_KANAL_NIZ_LINE", ""))
                ents.Add(acadnet_CreateImage_line(New piket(x1, l2n), New piket(x2, v2n), 0, k_LW, "_PSM_TRASSA_KANAL_NIZ_LINE", ""))
                ' The outline repeats the floor elevations but takes its x positions from the axis
                ' stations times X, so its ends can differ from x1 and x2. The points run
                ' start-top, start-bottom, end-bottom, end-top to close the quadrilateral.
                Dim listP As psm_Kernel.piket = New psm_Kernel.piket(trbAxe.x * X, Y - r - (tbtSec.Fniz / 1000) + DHLeft)
                listP.Add(New psm_Kernel.piket(trbAxe.x * X, Y - r - (tbtSec.Fniz + tbtSec.GKanal.KHpol) / 1000 + DHLeft))
                listP.Add(New psm_Kernel.piket(trbAxe.base.x * X, YV - r - ((tbtSec.Fniz + tbtSec.GKanal.KHpol) / 1000) + DHRight))
                listP.Add(New psm_Kernel.piket(trbAxe.base.x * X, YV - r - (tbtSec.Fniz / 1000) + DHRight))
                Dim img0 As acad_function_net.acad_ImageDataPrimitive = _
                    acad_function_net.acadnet_createImage_polyLine2d(listP, True, False, "_PSM_TRASSA_KANAL_NIZ_LINE", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_SHTRIHOVKA_KANAL", img0, 0, 0.5)
                ents.Add(img0)
            End If
            ' Any exception while reading the monolith thickness leaves o_nlm at 0, which skips
            ' the monolith band.
            o_nlm = 0.0 'osetka_do_min_lotka
            Try
                o_nlm = tbtSec.Osnovanie.hmonolit / 1000
            Catch ex As Exception
            End Try
            o_nl = tbtSec.Osnovanie.h / 1000
            o_osnov = tbtSec.Osnovanie.hCh / 1000
            o_ch = tbtSec.Osnovanie.hpesok / 1000
            ' Stacking starts under the channel floor. For example, axis 100.0, r=0.1, DHLeft=0,
            ' Fniz=50 and KHpol=200 give l1k=99.65 and l2k=99.85.
            l1k = trbAxe.H1.H - r - (tbtSec.Fniz + tbtSec.GKanal.KHpol) / 1000 + DHLeft
            v1k = trbAxe.base.H1.H - r - (tbtSec.Fniz + tbtSec.GKanal.KHpol) / 1000 + DHRight
            l2k = l1k + (tbtSec.GKanal.KHpol) / 1000
            v2k = v1k + (tbtSec.GKanal.KHpol) / 1000
            'kan zap
            If tbtSec.Log_KanZap Then
                For kz_Shtrih As Integer = 0 To 1
                    Dim mlt As Integer = IIf(kz_Shtrih = 0, -1, 1)
                    Dim o_lv As Double = IIf(kz_Shtrih = 0, 0, tbtSec.InHeight / 1000)
                    Dim scl As Double = IIf(kz_Shtrih = 0, shtrih_pesok, shtrih_pesok_v_grunte)
                    Dim listP1 As psm_Kernel.piket = New psm_Kernel.piket(x1, trb.AXE.H1.H + mlt * r)
                    listP1.Add(New psm_Kernel.piket(x2, trb.AXE.base.H1.H + mlt * r))
                    listP1.Add(New psm_Kernel.piket(x2, v2k + o_lv))
                    listP1.Add(New psm_Kernel.piket(x1, l2k + o_lv))
                    Dim img0_1 As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(listP1, True, False, "_PSM_STRIHOVKA_PESOK_V_KANALE", 0, 1, LineWeight.ByLayer)
                    acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_STRIHOVKA_PESOK_V_KANALE", img0_1, 2, scl)
                    ents.Add(img0_1)
                Next
            End If
            ' Each base band runs from the current l1k/v1k down by its thickness; then l1k/v1k are
            ' lowered by that amount, so the next band begins at this band's bottom. Continuing
            ' the example, hmonolit=100 gives 99.65 to 99.55, and h=100 then gives 99.55 to 99.45.
            ' A zero or negative thickness draws nothing and leaves the running top unchanged.
            If o_nlm > 0 Then
                ' osetka_do_min_lotka > 0
                Dim listP1 As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP1.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= o_nlm : v1k -= o_nlm
                listP1.Add(New psm_Kernel.piket(x2, v1k))
                listP1.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0_1 As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(listP1, True, False, "_PSM_STRIHOVKA_MONOLITN_OSN", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("AR-CONC", "_PSM_STRIHOVKA_MONOLITN_OSN", img0_1, 7, shtrih_monol)
                ents.Add(img0_1)
            End If
            ' The concrete preparation band goes under the monolith, or directly under the floor
            ' when no monolith band was drawn.
            If o_nl > 0 Then
                ' osetka_do_niza > 0
                Dim listP1 As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP1.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= o_nl : v1k -= o_nl
                listP1.Add(New psm_Kernel.piket(x2, v1k))
                listP1.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0_1 As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(listP1, True, False, "_PSM_STRIHOVKA_BETON_PODGOTOVKA", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_STRIHOVKA_BETON_PODGOTOVKA", img0_1, 7, 0.5)
                ents.Add(img0_1)
            End If
            ' The crushed stone band follows the same rule, starting where the previous drawn band
            ' ended.
            If o_osnov > 0 Then
                ' osetka_osnov_kan > 0
                Dim listP5 As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP5.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= o_osnov : v1k -= o_osnov
                listP5.Add(New psm_Kernel.piket(x2, v1k))
                listP5.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0_5 As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(listP5, True, False, "_PSM_STRIHOVKA_SHEBENKA", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("GRAVEL", "_PSM_STRIHOVKA_SHEBENKA", img0_5, 7, shtrih_kanal)
                ents.Add(img0_5)
            End If
            ' The sand band is the lowest; after it, l1k/v1k hold the bottom of the whole stack.
            If o_ch > 0 Then
                Dim listP2 As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP2.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= o_ch : v1k -= o_ch
                listP2.Add(New psm_Kernel.piket(x2, v1k))
                listP2.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0_2 As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(listP2, True, False, "_PSM_STRIHOVKA_PESOK", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_STRIHOVKA_PESOK", img0_2, 2, shtrih_pesok)
                ents.Add(img0_2)
            End If
            ' Returning here ends the channel layout, so no part of the soil layout runs for a
            ' channel section.
            Return
        ElseIf tbtSec.Log_Grunt Then
            Dim kHmonolit As Double
            Dim os_nl_k As Double
            Dim os_osnov_k As Double
            Dim os_ch_k As Double
            ' When a monolith thickness is set, its slab is drawn as two lines in the route colour
            ' plus a hatched outline. The AR-CONC band drawn under kHmonolit > 0 covers the same
            ' thickness again from the same top.
            If tbtSec.Osnovanie.hmonolit > 0 Then
                ' These two lines use l1 and v1, so they include DHLeft and DHRight. The hatched
                ' outline below omits those shifts and uses the axis stations times X.
                l1k = l1 - (tbtSec.Fniz) / 1000
                v1k = v1 - (tbtSec.Fniz) / 1000
                l2k = l1 - (tbtSec.Fniz + tbtSec.Osnovanie.hmonolit) / 1000
                v2k = v1 - (tbtSec.Fniz + tbtSec.Osnovanie.hmonolit) / 1000
                ents.Add(acadnet_CreateImage_line(New piket(x1, l1k), New piket(x2, v1k), trs.color))
                ents.Add(acadnet_CreateImage_line(New piket(x1, l2k), New piket(x2, v2k), trs.color))

                Dim listP As psm_Kernel.piket = New psm_Kernel.piket(trbAxe.x * X, Y - r - tbtSec.Fniz / 1000)
                listP.Add(New psm_Kernel.piket(trbAxe.x * X, Y - r - (tbtSec.Fniz + tbtSec.Osnovanie.hmonolit) / 1000))
                listP.Add(New psm_Kernel.piket(trbAxe.base.x * X, YV - r - (tbtSec.Fniz + tbtSec.Osnovanie.hmonolit) / 1000))
                listP.Add(New psm_Kernel.piket(trbAxe.base.x * X, YV - r - tbtSec.Fniz / 1000))
                Dim img0 As acad_function_net.acad_ImageDataPrimitive =
                    acad_function_net.acadnet_createImage_polyLine2d(listP, True, False, "_PSM_TRASSA_KANAL_NIZ_LINE", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_SHTRIHOVKA_KANAL", img0, 0, 0.5)
                ents.Add(img0)
            End If
            ' As in the channel layout, an exception while reading the monolith thickness leaves
            ' kHmonolit at 0 and skips its band.
            kHmonolit = 0.0 'osetka_do_min_lotka
            Try
                kHmonolit = tbtSec.Osnovanie.hmonolit / 1000
            Catch ex As Exception
            End Try
            os_nl_k = tbtSec.Osnovanie.h / 1000
            os_osnov_k = tbtSec.Osnovanie.hCh / 1000
            os_ch_k = tbtSec.Osnovanie.hpesok / 1000
            ' In the soil layout, stacking starts Fniz below the pipe bottom and without DHLeft or
            ' DHRight. For example, axis 100.0, r=0.1 and Fniz=50 give l1k=99.85.
            l1k = trbAxe.H1.H - r - tbtSec.Fniz / 1000
            v1k = trbAxe.base.H1.H - r - tbtSec.Fniz / 1000
            ' The four bands follow the same order and stacking rule as in the channel layout:
            ' monolith, concrete preparation, crushed stone, then sand.
            If kHmonolit > 0 Then
                ' osetka_do_min_lotka > 0
                Dim listP As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= kHmonolit : v1k -= kHmonolit
                listP.Add(New psm_Kernel.piket(x2, v1k))
                listP.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0 As acad_function_net.acad_ImageDataPrimitive =
                    acad_function_net.acadnet_createImage_polyLine2d(listP, True, False, "_PSM_STRIHOVKA_MONOLITN_OSN", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("AR-CONC", "_PSM_STRIHOVKA_MONOLITN_OSN", img0, 7, shtrih_monol)
                ents.Add(img0)
            End If
            If os_nl_k > 0 Then
                ' osetka_do_niza > 0
                Dim listP As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= os_nl_k : v1k -= os_nl_k
                listP.Add(New psm_Kernel.piket(x2, v1k))
                listP.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0 As acad_function_net.acad_ImageDataPrimitive =
                    acad_function_net.acadnet_createImage_polyLine2d(listP, True, False, "_PSM_STRIHOVKA_BETON_PODGOTOVKA", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("ANSI35", "_PSM_STRIHOVKA_BETON_PODGOTOVKA", img0, 7, 0.5)
                ents.Add(img0)
            End If
            If os_osnov_k > 0 Then
                ' osetka_osnov_kan > 0
                Dim listP As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= os_osnov_k : v1k -= os_osnov_k
                listP.Add(New psm_Kernel.piket(x2, v1k))
                listP.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0 As acad_function_net.acad_ImageDataPrimitive =
                    acad_function_net.acadnet_createImage_polyLine2d(listP, True, False, "_PSM_STRIHOVKA_SHEBENKA", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("GRAVEL", "_PSM_STRIHOVKA_SHEBENKA", img0, 7, shtrih_kanal)
                ents.Add(img0)
            End If
            If os_ch_k > 0 Then
                Dim listP As psm_Kernel.piket = New psm_Kernel.piket(x1, l1k)
                listP.Add(New psm_Kernel.piket(x2, v1k))
                l1k -= os_ch_k : v1k -= os_ch_k
                listP.Add(New psm_Kernel.piket(x2, v1k))
                listP.Add(New psm_Kernel.piket(x1, l1k))
                Dim img0 As acad_function_net.acad_ImageDataPrimitive =
                    acad_function_net.acadnet_createImage_polyLine2d(listP, True, False, "_PSM_STRIHOVKA_PESOK", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_STRIHOVKA_PESOK", img0, 2, shtrih_pesok)
                ents.Add(img0)
            End If
            '–––– грунт
            Dim offsetUPDW As piket = trb.offsetUPDW()
            Dim offset1 As Double = offsetUPDW.H1.H / 1000
            Dim offset2 As Double = offsetUPDW.H2.H / 1000
            Dim offset() As Double = {offset1, offset2}
            ' When the main FUT_DIA in millimetres is positive, r is replaced by its half in
            ' metres; for example, 250 gives 0.125. Because r is passed ByVal, the caller's value
            ' does not change.
            If trb.GetSecObj.GetMain_FUT_DIA > 0 Then
                r = trb.GetSecObj.GetMain_FUT_DIA / 2000
            End If
            For Shtrih As Integer = 0 To 1
                Dim mlt As Integer = IIf(Shtrih = 0, -1, 1)
                ' d_k is the signed far edge measured from the axis. Pass 0 gives -(r+Niz/1000)
                ' below the pipe, and pass 1 gives +(r+Verh/1000) above it. With r=0.125, Niz=100
                ' and Verh=200, these are -0.225 and +0.325.
                Dim d_k As Double = CDbl(IIf(Shtrih = 0, mlt * (r + tbtSec.Niz / 1000.0), mlt * (r + tbtSec.Verh / 1000.0)))
                Dim scl As Double = IIf(Shtrih = 0, shtrih_pesok, shtrih_pesok_v_grunte)

                ' Each band spans from the pipe surface (axis ± r) to axis + d_k, both shifted by
                ' the pass's offset. The elevations come from trb.AXE without DHLeft or DHRight.
                Dim listP1 As psm_Kernel.piket = New psm_Kernel.piket(x1, trb.AXE.H1.H + mlt * r + offset(Shtrih))
                listP1.Add(New psm_Kernel.piket(x2, trb.AXE.base.H1.H + mlt * r + offset(Shtrih)))
                listP1.Add(New psm_Kernel.piket(x2, trb.AXE.base.H1.H + d_k + offset(Shtrih)))
                listP1.Add(New psm_Kernel.piket(x1, trb.AXE.H1.H + d_k + offset(Shtrih)))
                Dim img0_1 As acad_function_net.acad_ImageDataPrimitive = acad_function_net.acadnet_createImage_polyLine2d(listP1, True, False, _
                "_PSM_STRIHOVKA_PESOK_V_GRUNTE", 0, 1, LineWeight.ByLayer)
                acadnet_CreateImage_Hatch_obj("AR-SAND", "_PSM_STRIHOVKA_PESOK_V_GRUNTE", img0_1, 2, scl)
                ents.Add(img0_1)
            Next
        End If
    End Sub

End Class
