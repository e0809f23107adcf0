' Draws a well's constructive cross-section for Trassa: COLODEC_DRAW_CONSTRUCTIVE stacks the
' well's items from cd.Materials bottom-up around the centre x0, with a running level y that each
' item raises by its height. A first pass lowers the start level for items that sit below the
' bottom mark. An optional upper slab is drawn next. The main pass then draws the walls, hatching,
' labels and joints of each item and adds up newNiz. The installation item (Forma 7) is kept aside
' and drawn last as a hatched band whose height is newNiz. All output goes through Fmain_, and
' Fmain_ also gates the method.
Imports System.Math

Namespace psm_Kernel
    Partial Public Class Trassa
        Inherits sys_filter_propertyBase


#Region "_____===== КОЛОДЕЦ КONSTRUCTIVE =====_____"
        ''' <summary>
        ''' gr is the target surface and Niz is the bottom mark before scaling. RealPnt.y chooses
        ''' which item gets the concrete hatching. trb and asRight are only passed on to
        ''' Get_Perepad_Data. Item widths and heights (Gabarit) are divided by 1000 and multiplied
        ''' by ms.x or ms.y, and lengths such as 0.08 or 0.2 are used as given.
        ''' </summary>
        Sub COLODEC_DRAW_CONSTRUCTIVE(ByVal gr As Drawing.Graphics, ByVal cd As DataColdec, ByVal Niz As Double, ByVal x0 As Double, _
                      ByVal trb As Communic, ByVal asRight As Boolean, ByVal RealPnt As piket)

            ' After this, x0 is in drawing units. Every x offset below is multiplied by ms.x in
            ' the same way, so the results stay comparable.
            x0 *= psm_Global.ActiveTrassa.ms.x

            ' Without Fmain_ the method still runs, but each drawing call is guarded. The only
            ' lasting effect is then the Gabarit change made to Forma 11 items in the first pass.
            If (Fmain_ IsNot Nothing) Then
                If Not Fmain_.Colodec_Constructor.Checked Then Exit Sub
            End If
            Dim color As Integer = Me.color
            '---------------------------------------------
            If (cd Is Nothing) Then Exit Sub
            ' A null item list draws nothing. An empty list also draws nothing, because every loop
            ' is skipped.
            If (cd.Materials Is Nothing) Then Exit Sub
            '-----------------------------------------

            Dim y As Double

            Dim newLeft As Integer 'новый левый лоток под нижний лоток над Стаканом @колодце и его высоту
            Dim newLeft_w As Integer  'ширину левого лотка
            ' This is the gap left between consecutive items. The main loop sets it again after
            ' each drawn item: 0 after Forma 5 or 12, otherwise 0.02.
            Dim OFFt_bottom As Double = 0.02 'смещение нижнего лотка для последующего бетонирования

            Dim masstab As Double = psm_Global.ActiveTrassa.ms.x
            Dim masstab2 As Double = psm_Global.ActiveTrassa.ms.y
            ' Starting level: the scaled bottom mark lowered by cZazor/1000. Example: Niz 10, ms.y
            ' 1, cZazor 50 gives y = 9.95.
            y = Niz * masstab2 - (cd.cZazor / 1000)
            ' Forms 2, 3 and 4 use this to leave an inner opening of (700 - 160) / 1000 = 0.54
            ' between their walls, before scaling.
            Dim forma12step_w = 700
            Dim newNiz As Double = 0.0
            Dim tmp_colodec_izdelie As Colodec_Izdelie = Nothing


            '..............................
            ' под перепадным колодцем
            '..............................
            Dim higthLeft As Double = 0.0
            ' This value, otmetkaPerepad and new_glubineWell are passed to Get_Perepad_Data and
            ' read later: the first two choose the glass tray size and otmetkaPerepad chooses the
            ' slab hatch style.
            Dim flagOtmetkaPerepad As Integer = 0
            Dim otmetkaPerepad As Double

            Dim new_glubineWell As Double = 0


            ' Выберем перепадную высоту в соответствии с используемой ширину колодца
            psm_colodec_konstructor.Get_Perepad_Data(trb, asRight, new_glubineWell, flagOtmetkaPerepad, otmetkaPerepad)


            '--------------------------------
            Dim countColodec_verh As Integer = 0
            ' This is passed to Get_Otmetka_Colodec_Verh_prekr. A non-zero value afterwards is the
            ' level at which the upper slab is drawn.
            Dim distPerekrBorderColodec_verh As Double = 0


            Dim otm_colodec_verh As Double = cd.Get_Otmetka_Colodec_Verh_prekr(y, distPerekrBorderColodec_verh)

            ' First pass: items of Forma 12 and 1, and the lower part of Forma 11, sit below the
            ' start level, so y is lowered by their heights before the upward stacking begins.
            For Each tmp_Izd In cd.Materials
                '............................................
                If (tmp_Izd.Forma = 12) Then y -= tmp_Izd.Gabarit.Y / 1000 * masstab2
                If (tmp_Izd.Forma = 1) Then y -= (tmp_Izd.Gabarit.Y) / 1000 * masstab2
                '............................................
                If (tmp_Izd.Forma = 11) Then '11 - Стакан
                    'введём переменную для определения толщину нижнего лотка
                    Dim lotok As Point = tmp_Izd.Select_LOT_H1_H2(tmp_Izd.DataLot, new_glubineWell, flagOtmetkaPerepad)
                    ' The glass height becomes the sum of the two tray values. Because the item is
                    ' a reference type, the main loop below draws with this new height. Example:
                    ' tray (150, 300) gives height 450, while y drops by only 150/1000*ms.y.
                    tmp_Izd.Gabarit = New Point(tmp_Izd.Gabarit.X, lotok.X + lotok.Y)
                    newLeft = lotok.X
                    newLeft_w = lotok.Y + 20
                    y -= newLeft / 1000 * masstab2
                End If
            Next

            '-------------
            'вычисление ВЕРХНЕГО !!! ПЕРЕКРЫТИЯ
            '-------------
            If (distPerekrBorderColodec_verh <> 0) Then
                ' The scan runs from the end of the list, so the slab is drawn over the last Forma
                ' 0, 6 or 8 item. Exit For stops after that first match.
                For nn As Integer = cd.Materials.Count - 1 To 0 Step -1
                    Dim ctmp As Colodec_Izdelie = cd.Materials.Item(nn)
                    If (ctmp.Forma = 0 Or ctmp.Forma = 6 Or ctmp.Forma = 8) Then '0 - Чаша
                        Dim strivkaStakanHegth As Double = 0.5
                        Dim strivkaStakanSTENAWidth As Double = 0.08 * masstab
                        Dim strivkaStakanWidth As Double = ctmp.Gabarit.X / 2000 ' половина ширины
                        ' The slab spans the item's width less a wall of 0.08*ms.x on each side.
                        Dim strivkaStakan_Stena_SX As Double = x0 - strivkaStakanWidth * masstab + strivkaStakanSTENAWidth
                        Dim strivkaStakan_Stena_PX As Double = x0 + strivkaStakanWidth * masstab - strivkaStakanSTENAWidth
                        Dim strivka_H As Double = ctmp.Gabarit.Y / 1000 * masstab2

                        '-------------
                        ' ПЕРЕКРЫТИЕ
                        '-------------
                        Dim topStakania As piket = New piket(strivkaStakan_Stena_SX, distPerekrBorderColodec_verh)
                        ' These points close a rectangle 0.5 high hanging down from the slab
                        ' level.
                        topStakania.Add(New piket(strivkaStakan_Stena_PX, distPerekrBorderColodec_verh))
                        topStakania.Add(New piket(strivkaStakan_Stena_PX, distPerekrBorderColodec_verh - strivkaStakanHegth))
                        topStakania.Add(New piket(strivkaStakan_Stena_SX, distPerekrBorderColodec_verh - strivkaStakanHegth))

                        ' Style 1 is used when the drop mark lies above the slab's lower edge,
                        ' style 5 otherwise.
                        Dim bggtopStakania = IIf(otmetkaPerepad > (distPerekrBorderColodec_verh - strivkaStakanHegth), 1, 5)

                        If Fmain_ IsNot Nothing Then
                            Fmain_._DrawStrihovkaPolygon(topStakania, 5, gr, bggtopStakania, False, False)
                        End If
                        Exit For
                    End If
                Next
            End If


            Dim countlotok As Integer = 0
            ' Main pass: each item is drawn from the current y upward, and y is then raised by its
            ' height plus the joint gap.
            For Each tmp_Izd In cd.Materials
                '----
                countlotok += 1
                '----
                Dim flagForma678 = (tmp_Izd.Forma = 6 Or tmp_Izd.Forma = 8)

                ' Forma 7 items are not stacked. The last one found is kept for the installation
                ' drawing after the loop.
                If (tmp_Izd.Forma <> 7) Then '7 - установки

                    Dim pnt_begin As piket
                    Dim pnt_beginHeight As Double
                    ' This is the unscaled full width. It is used only to size the joint fill
                    ' between this item and the previous one.
                    Dim pnt_begin_width As Double = tmp_Izd.Gabarit.X / 1000
                    Dim OFFtLotok As Double = 0.0 '----------------------смещение лотка, чтобы заезжал на стенки авто-лестницы
                    Dim strivka_Widht As Double = tmp_Izd.Gabarit.X / 2000
                    Dim strivka_STENAWidth As Double = 0.08 * masstab
                    '----------------скошенная лоток--------------
                    If (tmp_Izd.Forma = 11) Then strivka_STENAWidth = tmp_Izd.Gabarit.X / 1000 * masstab '--прямоугольной лоток+ступени--
                    If (tmp_Izd.Forma = 1) Then '--прямоугольной лоток--
                        strivka_STENAWidth = tmp_Izd.Gabarit.X / 1000 * masstab '--прямоугольной лоток+ступени--
                    End If
                    '----------------прямой лоток--------------
                    If (tmp_Izd.Forma = 12) Then '--прямоугольной лоток--
                        '--
                        strivka_STENAWidth = tmp_Izd.Gabarit.X / 1000 * masstab '--прямоугольной лоток+ступени--
                    End If
                    '------------------------------------------
                    '.................................
                    ' ЗДЕСЬ НИЖНИЙ + ВЕРХНИЙ ЛОТКИ
                    '.................................
                    If (flagForma678) Then
                        ' Forms 6 and 8 start 0.2 lower. That 0.2 becomes the floor thickness of
                        ' their U-shaped tray, and it is taken off again when newNiz is summed.
                        OFFtLotok = 0.2
                        '----------------верхний лоток--------------
                        y -= OFFtLotok
                        '-------------------------------------------
                    End If
                    '-----------бетонирования---------
                    If (tmp_Izd.Forma = 5) Then y -= OFFt_bottom '--бетонирования--'и прочие просчеты
                    '....................................
                    '.................................
                    ' ___перепадной колодец______
                    '.................................
                    If (tmp_Izd.Forma = 3) Then  '-----вычисление высоты со сдвигом для авто-лестницы----'
                        ' The wall is half the width less half of the fixed 0.54 opening. Example:
                        ' Gabarit.X 2000 gives (1.0 - 0.27)*ms.x per wall, leaving 0.54*ms.x
                        ' between them.
                        strivka_STENAWidth = (strivka_Widht - (forma12step_w - 160) / 2000) * masstab
                    End If
                    '.................................
                    ' ___перепадной+отвод колодец___
                    '.................................
                    If (tmp_Izd.Forma = 2) Then  '-----вычисление высоты со сдвигом для авто-лестницы----'
                        strivka_STENAWidth = (strivka_Widht - (forma12step_w - 160) / 2000) * masstab
                    End If
                    '.................................
                    ' ___колодец+подсыпка___
                    '.................................
                    If (tmp_Izd.Forma = 4) Then  '-----вычисление высоты со сдвигом для авто-лестницы----'
                        strivka_STENAWidth = (strivka_Widht - (forma12step_w - 160) / 2000) * masstab
                    End If
                    '.................................
                    '.................................

                    Dim pnt1_x As Double = x0 - strivka_Widht * masstab : Dim pnt2_x As Double = x0 + strivka_Widht * masstab
                    ' Item height in drawing units. It is the vertical size of both wall polygons
                    ' and the step by which y rises.
                    pnt_beginHeight = (tmp_Izd.Gabarit.Y) / 1000 * masstab2

                    '............................................................................
                    '----------------ПОЛИЛИНИЯ ----НИЖНЯЯ ЧАШЬ И ВЕРХНЯЯ ЧАШЬ-----------------'

                    pnt_begin = New piket(pnt1_x, y) 'её помещаем на уровне по шкале мира
                    ' For Forma 3 the outer top corner is cut at 45°, from half height on the
                    ' outer face to half the wall width on top. Other forms get a plain rectangle.
                    If (tmp_Izd.Forma = 3) Then
                        pnt_begin.Add(New piket(pnt1_x, y + pnt_beginHeight / 2)) : pnt_begin.Add(New piket(pnt1_x + strivka_STENAWidth / 2, y + pnt_beginHeight))
                    Else
                        pnt_begin.Add(New piket(pnt1_x, y + pnt_beginHeight))
                    End If
                    pnt_begin.Add(New piket(pnt1_x + strivka_STENAWidth, y + pnt_beginHeight))
                    pnt_begin.Add(New piket(pnt1_x + strivka_STENAWidth, y))
                    ' The first point is repeated so that the polygon is closed.
                    pnt_begin.Add(New piket(pnt_begin.x, pnt_begin.y))
                    Dim pnt_end As piket = New piket(pnt2_x - strivka_STENAWidth, y)
                    pnt_end.Add(New piket(pnt2_x - strivka_STENAWidth, y + pnt_beginHeight))
                    If (tmp_Izd.Forma = 3) Then
                        pnt_end.Add(New piket(pnt2_x - strivka_STENAWidth / 2, y + pnt_beginHeight))
                        pnt_end.Add(New piket(pnt2_x, y + pnt_beginHeight / 2))
                    Else
                        pnt_end.Add(New piket(pnt2_x, y + pnt_beginHeight))
                    End If
                    pnt_end.Add(New piket(pnt2_x, y))
                    pnt_end.Add(New piket(pnt_end.x, pnt_end.y))


                    If flagForma678 Then '6 - со вставками, 8 - с сухим вводом
                        ' A U-shape made of both walls joined by a floor 0.2 thick at the bottom.
                        ' It is hatched as one piece for forms 6 and 8.
                        Dim pnt_beginTopLotok As piket = New piket(pnt1_x, y)
                        pnt_beginTopLotok.Add(New piket(pnt1_x, y + pnt_beginHeight))
                        pnt_beginTopLotok.Add(New piket(pnt1_x + strivka_STENAWidth, y + pnt_beginHeight))
                        pnt_beginTopLotok.Add(New piket(pnt1_x + strivka_STENAWidth, y + pnt_beginHeight))
                        pnt_beginTopLotok.Add(New piket(pnt1_x + strivka_STENAWidth, y + OFFtLotok))
                        pnt_beginTopLotok.Add(New piket(pnt2_x - strivka_STENAWidth, y + OFFtLotok))
                        pnt_beginTopLotok.Add(New piket(pnt2_x - strivka_STENAWidth, y + pnt_beginHeight))
                        pnt_beginTopLotok.Add(New piket(pnt2_x, y + pnt_beginHeight))
                        pnt_beginTopLotok.Add(New piket(pnt2_x, y))
                        pnt_beginTopLotok.Add(New piket(pnt1_x, y))
                        '.................................
                        ' ___ДОПОЛНИТЕЛЬНЫЙ ЛОТОК ПРИ СМЕНЕ____
                        '.................................
                        If Fmain_ IsNot Nothing Then
                            Fmain_._DrawStrihovkaPolygon(pnt_beginTopLotok, 3, gr, 0, False, False)
                        End If
                    End If

                    '------------------------------------------
                    '--------------ЛИНИИ ВЕРХА КОЛОДЦА------- '---
                    If Fmain_ IsNot Nothing Then Fmain_._DrawLine(pnt1_x, y, pnt2_x, y, color, gr, Fore_BW_Pen(0))
                    '..................
                    ' БЕТОНИРОВАНИЕ -->нижний лоток
                    '..................
                    If (RealPnt.y > y And RealPnt.y < (y + pnt_beginHeight)) Then
                        ' Concrete hatching goes only on the item whose span holds RealPnt.y
                        ' strictly inside it. If the point falls exactly on a boundary, no item
                        ' gets it.
                        If (Fmain_ IsNot Nothing) Then
                            Fmain_._DrawStrihovkaPolygon(pnt_begin, 11, gr, 1, False, False)
                            Fmain_._DrawStrihovkaPolygon(pnt_end, 11, gr, 1, False, False)
                        End If
                    End If
                    '-------------------------------------------
                    y += pnt_beginHeight
                    ' newNiz adds up only forms 0, 2, 4, 6 and 8, with the 0.2 floor left out for
                    ' 6 and 8. It sets how tall the installation band is at the end.
                    If (tmp_Izd.Forma = 0 Or tmp_Izd.Forma = 2 Or tmp_Izd.Forma = 4) Then newNiz += pnt_beginHeight
                    If (tmp_Izd.Forma = 6 Or tmp_Izd.Forma = 8) Then newNiz += (pnt_beginHeight - OFFtLotok)
                    '----------для ступенчатой трубы----
                    '------------------------------------------------
                    If (tmp_Izd.Forma = 3) Then
                        '--Нижний лоток--
                        '--Нарисуем линию серединки--'
                        If Fmain_ IsNot Nothing Then Fmain_._DrawLine(pnt1_x + strivka_STENAWidth / 2, y, pnt2_x - strivka_STENAWidth / 2, y, color, gr, Fore_BW_Pen(0))
                    Else
                        ' The top line runs across the full width. Forma 3 instead draws it only
                        ' between the two chamfer ends.
                        If Fmain_ IsNot Nothing Then Fmain_._DrawLine(pnt1_x, y, pnt2_x, y, color, gr, Fore_BW_Pen(0)) 'особо для ступенчатой трубы
                    End If
                    '-------------------------------------------------
                    '----------------------------------------------------------
                    '-------------для верхнего лотка------------
                    If (flagForma678) Then
                        If Fmain_ IsNot Nothing Then
                            ' y is now the item's top, so y + 0.2 - height is the top of the tray
                            ' floor. This line is the inner floor of the U.
                            Fmain_._DrawLine((pnt1_x + strivka_STENAWidth), y + OFFtLotok - pnt_beginHeight, (pnt2_x - strivka_STENAWidth), y + OFFtLotok - pnt_beginHeight, color, gr, Fore_BW_Pen(0))
                        End If
                    End If
                    '----------------------------------
                    If Fmain_ IsNot Nothing Then
                        ' The left wall is hatched for all forms except 6, 8 and 12. Forms 6 and 8
                        ' were already hatched as a U-shape, and 12 gets its own pattern below.
                        If Not flagForma678 And (tmp_Izd.Forma <> 12) Then
                            Fmain_._DrawStrihovkaPolygon(pnt_begin, 3, gr, 0, False, False)
                        End If
                        If (tmp_Izd.Forma = 11) Then '11 - Стакан
                            Fmain_._DrawStrihovkaPolygon(pnt_begin, 3, gr, 0, False, False)
                        End If


                        '----------------------
                        '--для авто-лестницы--
                        '----------------------
                        If (tmp_Izd.Forma = 12) Then
                            Fmain_._DrawStrihovkaPolygon(pnt_begin, 11, gr, 40, False, False)
                        End If

                        ' Outer left edge of the wall polygon, from its first point to its base
                        ' point.
                        Fmain_._DrawLine(pnt_begin.x, pnt_begin.y, pnt_begin.x, pnt_begin.base.y, color, gr, Fore_BW_Pen(0)) 'нарисуем стенки нижнего лотка к повороту
                        If (tmp_Izd.Forma <> 1) Then '1 - затвор
                            If flagForma678 Then
                                ' For forms 6 and 8 the inner face starts above the 0.2 floor. For
                                ' the others OFFtLotok is 0, so the face runs from the bottom to
                                ' the top.
                                Fmain_._DrawLine(pnt_begin.x + strivka_STENAWidth, pnt_begin.y + OFFtLotok, pnt_begin.x + strivka_STENAWidth, y, color, gr, Fore_BW_Pen(0))
                            Else
                                Fmain_._DrawLine(pnt_begin.x + strivka_STENAWidth, pnt_begin.y, pnt_begin.x + strivka_STENAWidth, y + OFFtLotok, color, gr, Fore_BW_Pen(0))
                            End If
                        End If
                        If (tmp_Izd.Forma = 3) Then
                            Fmain_._DrawLine(pnt_begin.x, y - pnt_beginHeight / 2, pnt_begin.x + strivka_STENAWidth / 2, y, color, gr, Fore_BW_Pen(0))
                        End If


                        ' Forma 1 and forms 6 and 8 draw no separate right wall here, because the
                        ' left polygon or the U-shape already covers it.
                        If (Not tmp_Izd.Forma = 1) And (flagForma678 = False) Then
                            If (tmp_Izd.Forma <> 12) Then
                                Fmain_._DrawStrihovkaPolygon(pnt_end, 3, gr, 0, False, False)
                            End If
                            Fmain_._DrawLine(pnt_end.x, pnt_end.y, pnt_end.x, pnt_end.base.y, color, gr, Fore_BW_Pen(0))  'низ право
                        End If
                        '----------
                        'ЭТО УЖЕ ПРАВОЕ КРЫЛО
                        '--правый верхний лоток---
                        If (flagForma678) Then
                            Fmain_._DrawLine(pnt_end.x, pnt_end.y + OFFtLotok, pnt_end.x, pnt_end.base.y, color, gr, Fore_BW_Pen(0))
                        End If
                        ' Forma 3 draws the right chamfer and an inner face line. The other two
                        ' branches draw the same inner right face.
                        If (tmp_Izd.Forma = 3) Then  'вниз право
                            Fmain_._DrawLine(pnt2_x, y - pnt_beginHeight / 2, pnt2_x - strivka_STENAWidth / 2, y + OFFtLotok, color, gr, Fore_BW_Pen(0))
                            Fmain_._DrawLine(pnt_end.x + strivka_STENAWidth, y - pnt_beginHeight / 2, pnt_end.x + strivka_STENAWidth, y - pnt_beginHeight, color, gr, Fore_BW_Pen(0))
                        ElseIf flagForma678 Then
                            Fmain_._DrawLine(pnt_end.x + strivka_STENAWidth, pnt_end.y, pnt_end.x + strivka_STENAWidth, pnt_end.base.y, color, gr, Fore_BW_Pen(0))
                        Else
                            Fmain_._DrawLine(pnt_end.x + strivka_STENAWidth, pnt_end.y, pnt_end.x + strivka_STENAWidth, pnt_end.base.y, color, gr, Fore_BW_Pen(0))
                        End If
                        '-------------
                        'бетонирование
                        '-------------
                        If (tmp_Izd.Forma = 5) Then '--бетонирование--
                            Dim BetonHeight As Double = 0.008
                            ' The concrete layer is 160 narrower than the item and starts 0.008
                            ' below the item top. Example: Gabarit.X 1160 gives width 1.0.
                            Dim BetonWidth As Double = (tmp_Izd.Gabarit.X - 160) / 1000

                            '--бетонирование--
                            '5 - Бетонь
                            Fmain_._DrawFillRect(New piket(x0, y - pnt_beginHeight / 2), New piket(BetonWidth, pnt_beginHeight / 2 - BetonHeight), 0, gr, 100, False, False)

                            ' Nine small marks are spaced a tenth of the concrete width apart,
                            ' symmetric about x0. For width 1.0 they sit at x0 ± 0.1, 0.2, 0.3 and
                            ' 0.4 (times ms.x) and at x0.
                            Dim signStep As Double = (BetonWidth) / 10
                            For step_x As Integer = -4 To 4 Step 1
                                Fmain_._DrawFillRect(New piket(x0 + step_x * signStep * masstab, y - BetonHeight), New piket(2 * BetonHeight, BetonHeight / 2), 0, gr, 100, False, False)
                            Next

                        End If

                        '----------------------print номер Materials-------------------
                        Dim MyPntTextOne As piket = (New piket(x0, pnt_begin.y + pnt_beginHeight / 2))
                        If Fmain_ IsNot Nothing Then
                            ' The label at mid-height shows Marka followed by
                            ' [DrawOrder_AddOrder].
                            Fmain_._DrawText_(MyPntTextOne, tmp_Izd.Marka & "[" & tmp_Izd.DrawOrder & "_" & tmp_Izd.AddOrder & "]", 0, gr, Fmain_.gkfnt_mini, 0, 0)
                        End If

                        ' This gap is used by the next item: it raises y below and is taken off
                        ' again if the next item is Forma 5.
                        If (tmp_Izd.Forma = 5 Or tmp_Izd.Forma = 12) Then '12 - Авто-лестница
                            OFFt_bottom = 0
                        Else
                            OFFt_bottom = 0.02
                        End If
                        '-------------
                        If (OFFt_bottom <> 0) And (higthLeft <> 0) Then
                            ' The joint fill sits just under this item's bottom, which is the gap
                            ' left above the previous item. Its width is the narrower of the two
                            ' items. It is skipped before the first drawn item, while higthLeft is
                            ' still 0.
                            Dim winhh As Double = (System.Math.Min(pnt_begin_width, higthLeft))
                            Fmain_._DrawFillRect(New piket(x0, y - pnt_beginHeight - OFFt_bottom), New piket(winhh, OFFt_bottom), 0, gr, 0, False, False)
                        End If

                        ' This update, and higthLeft below, run only inside the Fmain_ block,
                        ' where all the drawing happens.
                        y += OFFt_bottom

                        higthLeft = pnt_begin_width
                    End If
                Else 'если это установка
                    ' If several Forma 7 items exist, only the last one is drawn.
                    tmp_colodec_izdelie = tmp_Izd
                End If '--!!!!!если это не установка--
            Next
            '--------end foreach--------------'

            '------------------------------------------
            '--开始画PUMP--(или просто установка)
            If (Fmain_ IsNot Nothing) Then
                '---------
                If (Not tmp_colodec_izdelie Is Nothing) Then
                    ' The installation band keeps the item's own width, centred on x0.
                    Dim strivka_Widht As Double = (tmp_colodec_izdelie.Gabarit.X) / 2000 * masstab
                    ' This unscaled height is the spacing between hatch lines, so it must be
                    ' positive for the loop below to advance.
                    Dim pntUstanHeight As Double = (tmp_colodec_izdelie.Gabarit.Y / 1000)
                    Dim x1 As Double = x0 - strivka_Widht
                    Dim x2 As Double = x0 + strivka_Widht
                    Dim hatchingStep As Double = 0.5
                    Dim hatching As Pen = Fore_BW_Pen(2)
                    ' Lines run from Niz * ms.y + 0.5 + h up to Niz * ms.y + newNiz in steps of h.
                    ' For h = 0.3 and newNiz = 2.0 they fall at 0.8, 1.1, 1.4, 1.7 and, within
                    ' rounding, 2.0 above Niz * ms.y.
                    Dim nizScaled As Double = Niz * masstab2
                    For yts As Double = hatchingStep + pntUstanHeight To newNiz Step pntUstanHeight
                        Fmain_._DrawLine(x1, nizScaled + yts, x2, nizScaled + yts, color, gr, hatching)
                    Next
                    ' The two side lines bound the band from 0.5 above the scaled bottom mark to
                    ' newNiz above it.
                    Dim y_start As Double = nizScaled + hatchingStep
                    Dim y_end As Double = nizScaled + newNiz
                    Fmain_._DrawLine(x1, y_start, x1, y_end, color, gr, hatching)
                    Fmain_._DrawLine(x2, y_start, x2, y_end, color, gr, hatching)

                    ' The pen from Fore_BW_Pen(2) is disposed only after the last line that uses
                    ' it.
                    hatching.Dispose()

                End If
            End If
        End Sub

#End Region


    End Class
End Namespace
