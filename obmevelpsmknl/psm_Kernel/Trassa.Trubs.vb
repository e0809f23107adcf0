' Draws the profile marks for branch tees on a route, and the hatched bedding strip under a pipe,
' onto a GDI+ Graphics. A pair of tees is drawn left tee first. The left tee works out the branch
' elevation from the height zone at its position, stores it on the tee and on the slave route, and
' hands it back so the right tee draws its cross at that same height. Each tee also draws a step
' outline turned to the pipe's slope. Drawing calls go through psm_acad_Global.Fmain_ and are
' skipped when it is Nothing.
Imports obmevel.psm_knl.psm_Global
Imports System.Math
Namespace psm_Kernel
Partial Public Class Trassa
    Inherits sys_filter_propertyBase

#Region "Drawing Property"
#End Region

#Region "Rasch_progiba_zatyagkoy"

#Region "functions for drawing"
    ''' <summary>
    ''' The first call fills SetY through ByRef and the second call reads it, so the left tee must
    ''' be drawn first. If the two calls were swapped, the right cross would be drawn at height 0.
    ''' </summary>
    Public Sub picture_draw_Para_troinik_otv(ByVal para As ParaTrn, ByVal gr As Graphics, ByVal BasePnt As Point, ByVal m As Double)
        Dim SetY As Double
        Me.picture_draw_One_troinik_otv(para.X0, para.Trn1, _
                                        gr, BasePnt, m, False, _
                                        para.trsSlave, SetY, 0)

        Me.picture_draw_One_troinik_otv(para.X0, para.Trn2, _
                                        gr, BasePnt, m, True, _
                                        para.trsSlave, 0, SetY)
    End Sub
    Public Sub picture_draw_One_troinik_otv(ByVal X0 As Double, ByVal trn As Troinik_otvetvlenie, ByRef gr As Graphics, ByVal BasePnt As Point, ByVal m As Double, ByVal right As Boolean, ByVal _trsSlave As Trassa, ByRef SetY As Double, ByVal GetY As Double)
        Dim uklon As Double

        Const DLYA_PODSTUPENKA As Double = 0.1
        Dim mash As Double = Me.ms.x
        ' Any exception stops the drawing for this tee and is passed on to the caller.

        Dim TrbMain As Communic = trn.Trb_master
        Dim Trbotv As Communic = trn.Trb_slave
        Dim otvUp As Boolean = trn.PositionLog = "Отвод вверх"
        ' DIST_AXE.Left is in millimetres, so X02 sits half of that distance in metres, times
        ' ms.x, to the right or left of X0. For X0 = 10, 400 mm and ms.x = 1, X02 is 10.2 on the
        ' right and 9.8 on the left.
        Dim dist2 As Double = CDbl(Trbotv.GetSecObj.Truba1.DIST_AXE.Left) / 1000
        Dim X02 As Double = CDbl(IIf(right, X0 + dist2 / 2 * mash, X0 - dist2 / 2 * mash))
        ' Project diameters are in millimetres, so dividing by 2000 gives the radius in metres: a
        ' diameter of 219 gives 0.1095.
        Dim Radius1 As Double = TrbMain.GetProjectDia / 2000
        Dim Radius2 As Double = Trbotv.GetProjectDia / 2000

        Dim RadUd2 As Double = Radius2 * Me.ms.x
        Dim Lotv2 As Double = trn.Lmain / 1000 * Me.ms.x
        Dim RadUdotv2 As Double = (Radius2 + DLYA_PODSTUPENKA) * Me.ms.y


        Dim X21 As Double = X02 - Lotv2 / 2
        Dim X22 As Double = X02 + Lotv2 / 2

        ' x2 is the same offset in unscaled coordinates; it is multiplied by mash again when it is
        ' turned into screen points.
        Dim X01 As Double = X0 / Me.ms.x
        Dim x2 As Double = CDbl(IIf(right, X01 + dist2 / 2, X01 - dist2 / 2))

        Dim Radus2 As Double = trn.Lmain / 1000
        Dim RadUdotv As Double = Radius2 + DLYA_PODSTUPENKA

        Dim X31 As Double = x2 - Radus2 / 2
        Dim X32 As Double = x2 + Radus2 / 2

        Dim hzoneMain As Object = Nothing
        Dim trbPrev As Communic = TrbMain.GetPrevTrb(1)
        Dim trbNext As Communic = TrbMain.GetNextTrb(1)
        Dim trbCurr As Communic = TrbMain

        ' The height zone is looked up at X02 on the main pipe. When none is found there, the next
        ' pipe is tried on the right side and the previous pipe on the left side. Whichever pipe
        ' is used becomes trbCurr and supplies the slope.
        If right Then
            hzoneMain = TrbMain.prHZone(X02, False)
            If hzoneMain Is Nothing Then
                If trbNext IsNot Nothing Then
                    trbCurr = trbNext
                    hzoneMain = trbNext.prHZone(X02, False)
                End If
            End If
        Else
            hzoneMain = TrbMain.prHZone(X02, False)
            If hzoneMain Is Nothing AndAlso trbPrev IsNot Nothing Then
                trbCurr = trbPrev
                hzoneMain = trbPrev.prHZone(X02, False)
            End If
        End If

        If trbCurr Is Nothing Then Exit Sub

        uklon = Math.Atan(trbCurr.func_Uklon())

        If hzoneMain IsNot Nothing Then

            Dim Yr2 As Double

            ' Yr2 is the middle of the zone: H1 = 100 and H2 = 101 give 100.5. The branch axis
            ' sits above it by both radii plus the 0.1 step allowance, or below it for a downward
            ' branch. With radii 0.1095 and 0.0545 that gives 100.764.
            Yr2 = hzoneMain.H1.H + (hzoneMain.H2.H - hzoneMain.H1.H) / 2

            Dim otm_y As Double = Yr2 + Radius1 + Radius2 + DLYA_PODSTUPENKA
            If Not otvUp Then otm_y = Yr2 - Radius1 - Radius2 - DLYA_PODSTUPENKA
            Dim Zad_Yotm As Double = otm_y
            ' Only the left tee works out the elevation. The right tee always draws at the
            ' value the left one handed over. SetY is left unchanged when no height zone is
            ' found or an exception is raised.
            If right Then Zad_Yotm = GetY Else SetY = otm_y

            Dim pn As New Pen(Fore_BW_Color(), 1)


            ' Each arm of the cross reaches 2*Radius2 from the centre. Screen Y grows downward, so
            ' elevations are subtracted from BasePnt.Y.
            gr.DrawLine(pn, New Point(BasePnt.X + x2 * m * mash, BasePnt.Y - (Zad_Yotm - 2 * Radius2) * m), _
                        New Point(BasePnt.X + x2 * m * mash, BasePnt.Y - (Zad_Yotm + 2 * Radius2) * m))
            gr.DrawLine(pn, New Point(BasePnt.X + (x2 - 2 * Radius2) * m * mash, BasePnt.Y - Zad_Yotm * m), _
                        New Point(BasePnt.X + (x2 + 2 * Radius2) * m * mash, BasePnt.Y - Zad_Yotm * m))
            pn.Dispose()
            If Not right Then
                ' The tee and the slave route are saved only when the elevation has changed. Every
                ' route whose SolutionName matches the slave gets its start point x and its first
                ' pipe's H1 set to the new elevation, and both its main data and its segments are
                ' saved.
                If trn.CurrOtmH <> otm_y Then
                    trn.CurrOtmH = otm_y
                    trn.Save()
                    Dim trss As Trasses = psm_Vars.PrTrasses
                    Dim Index As Integer
                    For Index = 0 To psm_Vars.PrTrasses.count - 1
                        If _trsSlave.SolutionName = trss.Item(Index).SolutionName Then
                            trss.Item(Index).TrassaPiket.x = otm_y
                            trss.Item(Index).Trubs(0).AXE.H1.H = otm_y
                            trss.Item(Index).SaveLocal_MainData()
                            trss.Item(Index).SaveLocal_Data_Segments(False, False)
                        End If
                    Next
                    trss = Nothing

                End If
            End If
            ' STsign puts the step outline above or below Yr2 to follow the branch direction.
            Dim STsign As Integer = IIf(otvUp, 1, -1)

            Dim ugol_stupen As Double = Cos(uklon) 'ugol povorota Stupenki podstupenka
            ' Radius1 scaled by the cosine of the slope angle is how far the outline's horizontal
            ' edges sit from Yr2.
            Dim dlina_ot_centr As Double = Radius1 * ugol_stupen

            ' Eight points make up the step: two risers of height RadUdotv at x2 ± Radius2, joined
            ' through a box from X31 to X32 around the main pipe.
            Dim podstupenka As piket = New piket(x2 - Radius2, Yr2 + STsign * dlina_ot_centr + STsign * RadUdotv)
            podstupenka.Add(New piket(x2 - Radius2, Yr2 + STsign * dlina_ot_centr)) ' точка начала линии прямой стулки
            podstupenka.Add(New piket(X31, Yr2 + STsign * dlina_ot_centr)) ' отрезок
            podstupenka.Add(New piket(X31, Yr2 - STsign * dlina_ot_centr)) ' отрезок
            podstupenka.Add(New piket(X32, Yr2 - STsign * dlina_ot_centr)) ' отрезок
            podstupenka.Add(New piket(X32, Yr2 + STsign * dlina_ot_centr)) ' отрезок
            podstupenka.Add(New piket(x2 + Radius2, Yr2 + STsign * dlina_ot_centr)) ' отрезок
            podstupenka.Add(New piket(x2 + Radius2, Yr2 + STsign * dlina_ot_centr + STsign * RadUdotv)) ' точка начала линии прямой стулки

            Dim podstupenkaZ As piket = podstupenka.Pik_Povorot(uklon, New piket(x2, Yr2), mash)

            'Smeshenie na Radius truboprov, chtoby udobnee populjalsja Padd
            Dim podstupenkaAxis As piket = podstupenka.Pik_Povorot(uklon, New piket(x2, Yr2), 1)

            ' Here the outline is turned without horizontal scaling, and the point seven links
            ' down its base chain is compared with x2 + Radius2. The difference, delX, is how far
            ' the turn moved that point sideways.
            Dim podstupenkaAxisZ As piket = podstupenkaAxis.base.base.base.base.base.base.base
            Dim delX As Double = podstupenkaAxisZ.x - (x2 + Radius2)

            Dim LengthAllUpStupenka = Radius2 + delX

            ' LZad takes the cosine share of Radius2 out of that shift. Dividing it by the cosine
            ' gives delZ, the amount by which every X of the outline is moved left before it is
            ' turned again with mash and drawn.
            Dim LZad As Double = LengthAllUpStupenka - Radius2 * ugol_stupen
            Dim delZ As Double = 0

            Try
                delZ = LZad / ugol_stupen
                ' When delZ comes out as 0, no outline is drawn. Any exception raised in this
                ' block is caught here and only skips the outline.
                If delZ <> 0 Then
                    Dim podstupenkaCnZ As piket = New piket(x2 - Radius2 - delZ, Yr2 + STsign * dlina_ot_centr + STsign * RadUdotv)
                    podstupenkaCnZ.Add(New piket(x2 - Radius2 - delZ, Yr2 + STsign * dlina_ot_centr)) ' точка начала линии прямой стулки
                    podstupenkaCnZ.Add(New piket(X31 - delZ, Yr2 + STsign * dlina_ot_centr)) ' отрезок
                    podstupenkaCnZ.Add(New piket(X31 - delZ, Yr2 - STsign * dlina_ot_centr)) ' отрезок
                    podstupenkaCnZ.Add(New piket(X32 - delZ, Yr2 - STsign * dlina_ot_centr)) ' отрезок
                    podstupenkaCnZ.Add(New piket(X32 - delZ, Yr2 + STsign * dlina_ot_centr)) ' отрезок
                    podstupenkaCnZ.Add(New piket(x2 + Radius2 - delZ, Yr2 + STsign * dlina_ot_centr)) ' отрезок
                    podstupenkaCnZ.Add(New piket(x2 + Radius2 - delZ, Yr2 + STsign * dlina_ot_centr + STsign * RadUdotv)) ' точка начала линии прямой стулки

                    Dim podstupenkaZCnZ As piket = podstupenkaCnZ.Pik_Povorot(uklon, New piket(x2, Yr2), mash)

                    If psm_acad_Global.Fmain_ IsNot Nothing Then
                        psm_acad_Global.Fmain_._DrawPolyLine(podstupenkaZCnZ, trn.Color, gr, False, , , 2)
                    End If

                End If
            Catch ex As Exception

            End Try

        End If


    End Sub
    Public Sub Pictute_draw_podsypka(ByVal gr As Graphics, ByVal x1 As Double, ByVal x2 As Double, ByVal trbAxe_ As piket, ByVal realR As Double, ByVal BasePnt As Point, ByVal m As Double, ByVal Hpods As Double, ByVal HPlita As Double, ByVal _Y1 As Double, ByVal _Y2 As Double, ByVal _Color As Integer, ByVal hs As System.Drawing.Drawing2D.HatchStyle, ByVal withdwnLine As Boolean)
        ' No bedding is drawn for a zero or negative height.
        If Hpods <= 0 Then Exit Sub
        Dim ms_x As Double = Me.ms.x
        Dim ms_y As Double = Me.ms.y
        Dim podsypka As piket
        ' The strip's top edge lies below Y by the slab height HPlita plus the pipe radius realR,
        ' and the strip reaches Hpods further down. Its ends are at x1 and x2, and Y1 and Y2 let
        ' it follow a slope. All coordinates are scaled by ms.
        Dim _Y1_ As Double = _Y1 - HPlita
        Dim _Y2_ As Double = _Y2 - HPlita
        podsypka = New piket(x1 * ms_x, (_Y1_ - realR) * ms_y)
        podsypka.Add(New piket(x1 * ms_x, (_Y1_ - realR - Hpods) * ms_y))
        podsypka.Add(New piket(x2 * ms_x, (_Y2_ - realR - Hpods) * ms_y))
        podsypka.Add(New piket(x2 * ms_x, (_Y2_ - realR) * ms_y))
        If psm_acad_Global.Fmain_ IsNot Nothing Then
            ' The polygon is hatched with the given style and colour. When withdwnLine is set, a
            ' line in colour 7 is drawn at the top-edge heights, from the first corner's x to the
            ' x of the corner two links down the base chain.
            psm_acad_Global.Fmain_._DrawStrihovkaPolygon(podsypka, hs, gr, _Color, False, False)
            If withdwnLine Then
                psm_acad_Global.Fmain_._DrawLine(podsypka.x, (_Y1_ - realR) * ms_y, podsypka.base.base.x, (_Y2_ - realR) * ms_y, 7, gr, Nothing)
            End If
        End If
    End Sub
#End Region

#End Region


End Class
End Namespace
