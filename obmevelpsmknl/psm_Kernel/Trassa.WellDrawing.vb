' Draws the section of one manhole well at either the start or the end of a pipe segment (trb),
' using the left or right well data, onto a Graphics surface through the drawing methods of
' psm_acad_Global.Fmain_. Ground levels are first overridden from the segment's side-specific
' selection, then the side's visibility decides whether to draw at all. A bottom level Dno is
' built by one of two branches chosen by TypeComm, and the well outline is drawn from it. An
' optional search highlight follows, and finally Dno is handed to COLODEC_DRAW_CONSTRUCTIVE. The
' method writes back into the well data: ground heights always, and cDno for heat networks.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports obmevel.psm_atm
Imports obmevel.psm_dc_common
Imports obmevel.psm_dc_common.psm_dc_common_function
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_GeoKern
Imports obmevel.psm_knl.psm_Common


Namespace psm_Kernel

Partial Public Class Trassa
    Inherits sys_filter_propertyBase


#Region "программный интерфейс редактирования проекта"
#Region "GENPLAN"

    ''' <summary>
    ''' flLastCol True means the well at the segment's end (AXE.base, right-side data); False means
    ''' the start (AXE, left-side data). MIN_ADD caps the bottom only when it is above HErrVAl, and
    ''' realPnt is only forwarded to COLODEC_DRAW_CONSTRUCTIVE.
    ''' </summary>
    Private Sub COLODEC_ONE_DRAW(trb As Communic, prevTrb As Communic, flLastCol As Boolean, gr As Graphics, pn As Pen, MIN_ADD As Double, realPnt As piket)

        Dim Dno, zapZemRed As Double

        Dim zd As DataColdec = Nothing

        ' A hidden well on the requested side ends the call before any data is read.
        If flLastCol And trb.RColVis = False Then Exit Sub
        If flLastCol = False And trb.LColVis = False Then Exit Sub

        If flLastCol Then
            zd = trb.dtColRight
        Else
            zd = trb.dtColLeft
        End If

        If zd Is Nothing Then Exit Sub


        Dim D1, D2 As Double
        ' cDia is in millimetres; halving and dividing by 1000 gives the radius in metres, e.g.
        ' 1500 gives 0.75 on each side, so the well is symmetric about X1.
        D1 = zd.cDia / 2 / 1000
        D2 = zd.cDia / 2 / 1000

        Dim Hzem0, Hzem1, Hzem2 As piket
        Hzem0 = zd.Hzem0
        Hzem1 = zd.Hzem1
        Hzem2 = zd.Hzem2

        ' Each ground override applies only to the well on its own side. Hzem0..Hzem2 are the same objects held by
        ' zd, so the override is written into the well's stored ground levels.
        If (flLastCol = False And trb.L_SelectZemValForColodec > obmevel.psm_knl.psm_function_system.HErrVAl) Then
            Hzem0.H1.H = trb.L_SelectZemValForColodec
            Hzem1.H1.H = trb.L_SelectZemValForColodec
            Hzem2.H1.H = trb.L_SelectZemValForColodec
        ElseIf flLastCol And trb.R_SelectZemValForColodec > obmevel.psm_knl.psm_function_system.HErrVAl Then
            Hzem0.H1.H = trb.R_SelectZemValForColodec
            Hzem1.H1.H = trb.R_SelectZemValForColodec
            Hzem2.H1.H = trb.R_SelectZemValForColodec
        End If


        ' Only horizontal coordinates are multiplied by k; heights are passed to the drawing calls
        ' unscaled.
        Dim k As Double : k = ms.x
        Dim X1 As Double
        ' IIf evaluates both arguments, so both trb.AXE and trb.AXE.base must exist even though
        ' only one is used.
        X1 = IIf(flLastCol, trb.AXE.base.x, trb.AXE.x)
        ' Example: X1 = 10 and cDia = 1000 give walls at 9.5 and 10.5 and the dashed pit outline
        ' at 9.1 and 10.9.
        Dim PBeg As Double = X1 - D1
        Dim PEnd As Double = X1 + D2
        Dim PPotstup As Double = 0.4
        Dim PPbeg As Double = PBeg - PPotstup
        Dim PPend As Double = PEnd + PPotstup
        ' Neck width in metres from millimetres.
        zapZemRed = zd.Wgorlovina / 1000

        Dim fl_pol As Boolean = True

        Dim fl_lotok As Boolean = TypeComm = "Лотковый водосбор"
        Dim fl_teplo As Boolean = TypeComm = "Теплосеть"

        ' For these network types the flag follows the visibility of the side being drawn; for
        ' other types it stays True unless the gravity rule below changes it.
        If TypeComm = "Водопровод" Or TypeComm = "Напорная канализация" Or fl_lotok Or fl_teplo Then
            fl_pol = trb.LColVis
            If flLastCol Then fl_pol = trb.RColVis
        End If

        If IsSamotek() And (prevTrb Is Nothing Or flLastCol Or fl_lotok Or fl_teplo) Then
            fl_pol = trb.LColVis
            If flLastCol Then fl_pol = trb.RColVis
        End If


        If fl_pol = False Then Exit Sub
        If Hzem1 Is Nothing Or Hzem2 Is Nothing Then Exit Sub

        ' HErrVAl marks "no bottom yet"; later steps test Dno > HErrVAl before combining with it.
        Dno = obmevel.psm_knl.psm_function_system.HErrVAl

        Dim pzem As piket
        Dim dL As Double
        ' Each stored level in RZems is marked by a small ellipse of 0.05 on the well axis; a
        ' failing item is skipped without stopping the loop.
        If (IsSamotek() Or TypeComm = "Водопровод" Or TypeComm = "Напорная канализация") AndAlso zd.RZems IsNot Nothing AndAlso zd.RZems.Count >= 1 Then
            For i As Integer = 0 To zd.RZems.Count - 1
                Try
                    dL = 0.05
                    pzem = zd.RZems(i)
                    If (psm_acad_Global.Fmain_ IsNot Nothing) Then
                        psm_acad_Global.Fmain_._DrawEllipce(New piket(X1 * k, pzem.H1.H), dL, dL, 0, gr, 1, 200)
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        ' Pressure-network branch: the bottom is the pipe level minus an offset chosen by
        ' SelectOtstupDno, and the well is drawn as a plain U from ground to bottom.
        If psm_atm.psm_sys.Str_FindSubStr(TypeComm, "Водопровод", True, 0) Or
        psm_atm.psm_sys.Str_FindSubStr(TypeComm, "Напорная канализация", True, 0) Then

            Dim prevTrb_otstup As Double
            prevTrb_otstup = 0.3
            If flLastCol Then
                prevTrb_otstup = SelectOtstupDno(trb, Nothing, zd)
                Dno = trb.AXE.base.H1.H
            Else
                ' At a start well the lower of the previous segment's end level and this segment's
                ' start level is used, e.g. 101.2 and 100.9 give 100.9, before the offset is
                ' subtracted.
                Dim prev_trb As Communic = trb.GetPrevTrb(1)
                prevTrb_otstup = SelectOtstupDno(prev_trb, trb, zd)
                If prev_trb IsNot Nothing Then
                    Dno = Min(prev_trb.AXE.base.H1.H, trb.AXE.H1.H)
                Else
                    Dno = trb.AXE.H1.H
                End If
            End If
            Dno = Dno - prevTrb_otstup
            Dim colorLine As Integer = color
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_._DrawLine(PBeg * k, Hzem1.H1.H, PBeg * k, Dno, colorLine, gr, pn)
                psm_acad_Global.Fmain_._DrawLine(PBeg * k, Dno, PEnd * k, Dno, colorLine, gr, pn)
                psm_acad_Global.Fmain_._DrawLine(PEnd * k, Hzem2.H1.H, PEnd * k, Dno, colorLine, gr, pn)
            End If


        ElseIf IsSamotek() Or TypeComm = "Теплосеть" Then

            ' Gravity and heat-network branch: the bottom is the lowest pipe level found at the
            ' well centre and walls of this and the previous segment.
            Dim d_ot_zapolnenie_trass As Double = 0
            Dim d_ot_zapolnenie_traspre As Double = 0
            ' For the block cable-channel case, levels are reduced by the pipe diameter in metres.
            If isBlockKabKanaliz() Then d_ot_zapolnenie_trass = trb.GetProjectDia / 1000

            Dim Dnof As Double
            Dnof = trb.AXE.pGetCurrentH(X1, False).H1.H - d_ot_zapolnenie_trass
            If Not flLastCol Then
                Try
                    ' At a start well the bottom first comes from this segment's level at the far
                    ' wall; if the lookup throws, Dno stays at HErrVAl.
                    Dno = trb.AXE.pGetCurrentH(PEnd, False).H1.H - d_ot_zapolnenie_trass
                Catch ex As Exception

                End Try
            End If

            Dim LL As piket = Nothing
            ' With prevTrb Nothing the member access throws, so the whole previous-segment block
            ' is skipped and Dno/Dnof keep this segment's values.
            Try
                If isBlockKabKanaliz() Then d_ot_zapolnenie_traspre = prevTrb.GetProjectDia / 1000
                LL = prevTrb.AXE
                Dno = Min(LL.pGetCurrentH(PBeg, False).H1.H - d_ot_zapolnenie_traspre, Dno)
                Dnof = Min(LL.pGetCurrentH(X1, False).H1.H - d_ot_zapolnenie_traspre, Dnof)
            Catch ex As Exception
            End Try


            Dno = Min(Dnof, Dno)


            ' Example: Dno 98.4 and MIN_ADD 98.1 give 98.1; if Dno is still HErrVAl, MIN_ADD is
            ' taken as is.
            If MIN_ADD > obmevel.psm_knl.psm_function_system.HErrVAl Then
                If Dno > obmevel.psm_knl.psm_function_system.HErrVAl Then
                    Dno = Min(Dno, MIN_ADD)
                Else
                    Dno = MIN_ADD
                End If
            End If
            ' A fixed bottom is applied after the MIN_ADD cap, so it always wins over computed
            ' levels.
            If zd.FixedDno = "Да" Then Dno = zd.cDno

            ' Dnof_2 and dnoL2 are the pipe levels where the left and right walls stop; both
            ' default to Dno when their lookups fail.
            Dim Dnof_2 As Double = Dno
            Try
                If LL IsNot Nothing And Not flLastCol Then
                    Dnof_2 = LL.pGetCurrentH(PBeg, False).H1.H
                End If
            Catch ex As Exception

            End Try


            ' At an end well the left wall gets this segment's diameter; at a start well the right
            ' wall gets it and the left wall gets the previous segment's diameter.
            Dim d_ot_zapolnenie_trassvp As Double = IIf(flLastCol, trb.GetProjectDia / 1000, 0)

            Dim d_ot_zapolnenie_trass2 As Double = IIf(flLastCol, 0, trb.GetProjectDia / 1000)

            If prevTrb IsNot Nothing And Not flLastCol Then d_ot_zapolnenie_trassvp = prevTrb.GetProjectDia / 1000

            If flLastCol Then
                Dim dno_2 As Double
                Try
                    dno_2 = Min(trb.AXE.pGetCurrentH(PBeg, False).H1.H, Dnof)
                    ' A zero result from the lookup is treated as no value and leaves Dno
                    ' unchanged.
                    If Dno > obmevel.psm_knl.psm_function_system.HErrVAl And Not dno_2 = 0 Then
                        Dno = Min(dno_2, Dno)
                    ElseIf Not dno_2 = 0 Then
                        Dno = dno_2
                    End If
                    Dnof_2 = trb.AXE.pGetCurrentH(PBeg, False).H1.H
                Catch ex As Exception
                End Try
            End If

            Dim dnoL2 As Double = Dno
            Try

                dnoL2 = trb.AXE.pGetCurrentH(PEnd, False).H1.H
            Catch ex As Exception

            End Try

            Try
                ' For heat networks cDno is rewritten from the pipe level minus cZazor (mm), and
                ' the stored value is what the chamber drawing below uses.
                If fl_teplo Then
                    zd.cDno = trb.AXE.H1.H
                    If flLastCol Then zd.cDno = trb.AXE.base.H1.H
                    zd.cDno = zd.cDno - zd.cZazor / 1000
                End If


            Catch ex As Exception

            End Try



            '============= отрисовка колодца ===============

            If isBlockKabKanaliz() Or fl_teplo Then
                ' Height of the neck above the chamber roof: ground minus bottom minus chamber
                ' height cH (mm), e.g. 102.0 − 99.0 − 2.0 = 1.0 m of neck.
                Dim dlvspmag_vtrub = Hzem0.H1.H - zd.cDno - zd.cH / 1000
                Dim colorCol As Integer = color
                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    psm_acad_Global.Fmain_._DrawLine((X1 - zapZemRed / 2) * k, Hzem0.H1.H, (X1 - zapZemRed / 2) * k, Hzem0.H1.H - dlvspmag_vtrub, colorCol, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine((X1 - zapZemRed / 2) * k, Hzem0.H1.H - dlvspmag_vtrub, PBeg * k, Hzem0.H1.H - dlvspmag_vtrub, colorCol, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine(PBeg * k, Hzem0.H1.H - dlvspmag_vtrub, PBeg * k, zd.cDno, colorCol, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine(PBeg * k, zd.cDno, PEnd * k, zd.cDno, colorCol, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine(PEnd * k, Hzem0.H1.H - dlvspmag_vtrub, PEnd * k, zd.cDno, colorCol, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine((X1 + zapZemRed / 2) * k, Hzem0.H1.H, (X1 + zapZemRed / 2) * k, Hzem0.H1.H - dlvspmag_vtrub, colorCol, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine((X1 + zapZemRed / 2) * k, Hzem0.H1.H - dlvspmag_vtrub, PEnd * k, Hzem0.H1.H - dlvspmag_vtrub, colorCol, gr, pn)

                    ' Wells with status "Существующий" get a filled contour in the existing-object
                    ' colour.
                    If zd.Status = "Существующий" Then psm_acad_Global.Fmain_._Draw_fill_region(zd.pContur, gr, False, PR_EXIST_COLOR, PR_EXIST_ALPHA)


                End If

                ' The dashed pit outline is drawn in colour 7, 0.1 m below the bottom, and its pen
                ' is disposed right after use.
                Dim pn_ul As New Pen(acad_convert_color(7), 0.5)
                pn_ul.DashStyle = Drawing2D.DashStyle.Dash

                Dim Lkv_ka As Double = 0.1

                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    psm_acad_Global.Fmain_._DrawLine((PPbeg * k), Hzem0.H1.H, (PPbeg * k), zd.cDno - Lkv_ka, 7, gr, pn_ul)
                    psm_acad_Global.Fmain_._DrawLine((PPend * k), Hzem0.H1.H, (PPend * k), zd.cDno - Lkv_ka, 7, gr, pn_ul)
                    psm_acad_Global.Fmain_._DrawLine((PPbeg * k), zd.cDno - Lkv_ka, (PPend * k), zd.cDno - Lkv_ka, 7, gr, pn_ul)
                End If
                pn_ul.Dispose()

            Else
                'вариант с изображением верхнего основания колодца
                Dim zapZemRed_2 = zd.Wgorlovina / 2 / 1000
                Dim Dnorasp = zd.cVerh
                Dim dlvsp = Hzem0.H1.H - zd.cVerh
                Dim colV As Integer = color
                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    ' When the ground is above the top level cVerh, a neck and roof are drawn;
                    ' otherwise the walls rise straight from the side ground levels Hzem1 and
                    ' Hzem2.
                    If dlvsp > 0 Then
                        psm_acad_Global.Fmain_._DrawLine((X1 * k - zapZemRed_2 * k), Hzem0.H1.H, (X1 * k - zapZemRed_2 * k), Dnorasp, colV, gr, pn)
                        psm_acad_Global.Fmain_._DrawLine((X1 * k - zapZemRed_2 * k), Dnorasp, PBeg * k, Dnorasp, colV, gr, pn)
                        ' Walls stop at the pipe top, i.e. pipe level plus its diameter.
                        psm_acad_Global.Fmain_._DrawLine(PBeg * k, Dnorasp, PBeg * k, Dnof_2 + d_ot_zapolnenie_trassvp, colV, gr, pn)

                        psm_acad_Global.Fmain_._DrawLine((X1 * k + zapZemRed_2 * k), Hzem0.H1.H, (X1 * k + zapZemRed_2 * k), Dnorasp, colV, gr, pn)
                        psm_acad_Global.Fmain_._DrawLine((X1 * k + zapZemRed_2 * k), Dnorasp, PEnd * k, Dnorasp, colV, gr, pn)
                        psm_acad_Global.Fmain_._DrawLine(PEnd * k, Dnorasp, PEnd * k, dnoL2 + d_ot_zapolnenie_trass2, colV, gr, pn)
                    Else
                        psm_acad_Global.Fmain_._DrawLine(PBeg * k, Hzem1.H1.H, PBeg * k, Dnof_2 + d_ot_zapolnenie_trassvp, colV, gr, pn)
                        psm_acad_Global.Fmain_._DrawLine(PEnd * k, Hzem2.H1.H, PEnd * k, dnoL2 + d_ot_zapolnenie_trass2, colV, gr, pn)
                    End If

                End If

                ' The drawn bottom is lowered by the clearance cZazor (mm) unless the bottom is
                ' fixed.
                Dim prom_otstup As Double = zd.cZazor / 1000
                If zd.FixedDno = "Да" Then prom_otstup = 0

                ' The wall drawing gets the same lowered bottom and wall pipe levels as the
                ' outline drawn next.
                DRAW_FSB_STENKA_COLODEC(trb, Dno - prom_otstup, PBeg, PEnd, Dnof_2, dnoL2, k, gr)

                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    psm_acad_Global.Fmain_._DrawLine(PBeg * k, Dno - prom_otstup, PBeg * k, Dnof_2, colV, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine(PBeg * k, Dno - prom_otstup, PEnd * k, Dno - prom_otstup, colV, gr, pn)
                    psm_acad_Global.Fmain_._DrawLine(PEnd * k, Dno - prom_otstup, PEnd * k, dnoL2, colV, gr, pn)

                    '========================== конец вставки отрисовки колодца ===================== 

                    Dim hPlitaPodDnom As Double

                    ' A 0.15 m slab sits under the bottom, 0.2 m wider than the well, and is drawn
                    ' only while the constructor option is unchecked.
                    hPlitaPodDnom = 0.15
                    If Not psm_acad_Global.Fmain_.colodec_constructor.Checked Then
                        Dim adddno = 0
                        If zd.FixedDno = "Да" Then adddno = 5
                        psm_acad_Global.Fmain_._DrawFillRect(New piket(X1 * k, Dno - hPlitaPodDnom - prom_otstup), New piket(D1 + D2 + 0.2, hPlitaPodDnom), adddno, gr, 150, False, False)
                    End If
                End If

            End If


        End If


        If psm_acad_Global.Fmain_ IsNot Nothing AndAlso psm_acad_Global.Fmain_.Flag_find_colodec <> 0 Then
            ' Flag 1 highlights wells on either side; -1 highlights only start wells.
            If psm_acad_Global.Fmain_.Flag_find_colodec = 1 Or (Not flLastCol And psm_acad_Global.Fmain_.Flag_find_colodec = -1) Then


                Dim max_pnt As piket = psm_acad_Global.Fmain_.Rect_Col
                ' Only a well whose scaled centre lies strictly inside the x range of Rect_Col is
                ' highlighted, from Dno up to the ground less the neck height Hgorlovina (mm).
                If X1 * k > max_pnt.x And X1 * k < max_pnt.base.x Then
                    Dim ww, hh As Double
                    Dim x_q2 As Double
                    ww = max_pnt.base.x - max_pnt.x
                    hh = Hzem0.H1.H - Dno - zd.Hgorlovina / 1000
                    x_q2 = max_pnt.x + ww / 2
                    psm_acad_Global.Fmain_._DrawFillRect(New piket(x_q2, Dno), New piket(ww / k, hh), 77, gr, 150, False, False)

                End If

            End If

        End If

        'сеченение колодца
        Try
            ' Dno here is the value before the cZazor lowering; any exception from the
            ' constructive drawing is swallowed.
            COLODEC_DRAW_CONSTRUCTIVE(gr, zd, Dno, X1, trb, flLastCol, realPnt)
        Catch ex As Exception

        End Try


    End Sub


#End Region
#End Region


End Class

End Namespace
