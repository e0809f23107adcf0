' Draws pipeline-route symbols into a caller-supplied list of drawing primitives: joint marks
' where adjacent pipes differ in material or diameter, end caps, and valves, each placed on both
' the plan strip and the profile. The main routine walks trs.Trubs twice. The first pass compares
' each pipe with the next and builds closed polylines through acadnet_createImage_polyLine2d. The
' second pass finds pipes with a shown valve and calls the two valve builders in this class. Plan
' geometry is placed at the strip height NizShapka + pos_rPlan.y. Profile geometry is placed at
' heights read from the pipe axes or from the ground profile returned by GetZem_Black_And_Red.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl
Imports obmevel.psm_atmGraph
Imports obmevel.psm_atm
Imports obmevel.psm_intf
Imports System.Drawing
Imports System.Math
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Partial Public Class psm_out
    ''' <summary>
    ''' Appends primitives to ents and never clears it, so anything already in the list stays. The
    ''' horizontal position of every symbol is a route x multiplied by trs.ms.x.
    ''' </summary>
    Public Shared Sub acadnet_Elem_Perehod_NerazSoed_Zaglushka_Zadvizhka(ByVal trs As Trassa, ByVal NizShapka As Double, ByVal pos_rPlan As piket, ByRef ents As System.Collections.Generic.List(Of acad_function_net.acad_ImageDataPrimitive))
        'NizShapka - абс. отм. низа шапки
        'pos_rPlan - точка припязки на плане

        Dim masht_gor As Double = trs.ms.x             'Масштаб гориз.
        ' Every plan symbol is centred vertically on this height, so the whole plan strip moves
        ' with NizShapka and the anchor point's y.
        Dim asbrizt As Double = NizShapka + pos_rPlan.y   'Точка, с которой отрисовывается трасса.
        Dim asbrvert As Double                        'Точка, с которой отрисовывается трасса.
        ' lenzad and wid are reused across the sections below and reassigned before each one, so
        ' their values here only hold for the joint loop.
        Dim lenzad As Double = 0.2                    'Длина задвижки
        Dim wid As Double = 0.2                       'Ширина задвижки
        ' The valve routines receive it as their line-weight argument, with 0 as the colour.
        Dim lineWt As LineWeight = LineWeight.LineWeight030

        ' Pairs each pipe with the next one, so with zero or one pipe the loop runs no iterations
        ' and no joint is drawn.
        For ntr As Integer = 0 To trs.Trubs.Count - 2  'Чтоб только для последней трубы не было.
            Dim Tr1 As Communic = trs.Trubs(ntr)
            Dim d1 As Integer = Tr1.GetProjectDia(False)
            Dim Tr2 As Communic = trs.Trubs(ntr + 1)
            Dim d2 As Integer = Tr2.GetProjectDia(False)

            ' Materials are reduced to two classes: anything not recognised as steel counts as
            ' "ПЭ", so two different non-steel materials give no material joint.
            Dim s1 As String = CStr(IIf(Tr1.IsSteelByNameMater, "Сталь", "ПЭ"))
            Dim s2 As String = CStr(IIf(Tr2.IsSteelByNameMater, "Сталь", "ПЭ"))

            ' The joint sits at the start of the second pipe of the pair, scaled to drawing units.
            Dim kx As Double = Tr2.AXE.x * masht_gor   'Положение подпорной стенки(см. cmn_piket.piketToPiketX(AXE.piket)
            ' The profile mark is centred on the first pipe's base height, used directly as the
            ' drawing y.
            asbrvert = Tr1.AXE.base.H1.H

            ' A material change takes priority: when both material and diameter change, only the
            ' rectangular material mark is drawn.
            If s1 <> s2 Then     'Переход с одного материала на другой
                '========================================
                'План
                '========================================
                Dim sling_Pl_Plan As piket
                ' With lenzad 0.2 this gives a plan rectangle 0.2 wide and 0.5 tall around (kx,
                ' asbrizt).
                wid = 0.25
                '-----------------------------
                ' Левая сторона
                '-----------------------------
                sling_Pl_Plan = New piket(kx - lenzad / 2, asbrizt - wid, Nothing, Nothing)
                sling_Pl_Plan.Add(New piket(kx - lenzad / 2, asbrizt + wid))
                '-----------------------------
                ' правая сторона
                '-----------------------------
                sling_Pl_Plan.Add(New piket(kx + lenzad / 2, asbrizt + wid))
                sling_Pl_Plan.Add(New piket(kx + lenzad / 2, asbrizt - wid))
                ' The four corners are passed with the closed flag set, so the fourth side is
                ' drawn back to the first corner.
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Pl_Plan, True, False, "_PSM_ELEMENT_NERAZ_SOED_PLAN", 0, 1, lineWt, 0, 0, -1))

                '========================================
                'Профиль
                '========================================
                wid = Math.Max(d1, d2) / 2000
                Dim sling_Pl_Profil As piket
                '-----------------------------
                ' Левая сторона
                '-----------------------------
                sling_Pl_Profil = New piket(kx - lenzad / 4, asbrvert - wid, Nothing, Nothing)
                sling_Pl_Profil.Add(New piket(kx - lenzad / 4, asbrvert + wid))
                '-----------------------------
                ' правая сторона
                '-----------------------------
                sling_Pl_Profil.Add(New piket(kx + lenzad / 4, asbrvert + wid))
                sling_Pl_Profil.Add(New piket(kx + lenzad / 4, asbrvert - wid))
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Pl_Profil, True, False, "_PSM_ELEMENT_NERAZ_SOED_PROFIL", 0, 1, lineWt, 0, 0, -1))

            ElseIf d1 <> d2 Then       'Переход с одного диаметра на другой
                wid = 0.2
                ' pw flips the triangle. For example, d1 = 160 and d2 = 110 give pw = 1: the base
                ' sits at kx - 0.2 and the apex at kx + 0.2, narrowing toward the smaller second
                ' pipe. With d1 < d2 it points the other way.
                Dim pw As Integer = CInt(IIf(d1 > d2, 1, -1))
                '========================================
                'План
                '========================================
                Dim sling_Pl_Plan As piket
                ' Closed triangle: the base corners are at ±wid (0.2) from the strip height and
                ' the apex lies on the strip line.
                sling_Pl_Plan = New piket(kx - pw * lenzad, asbrizt + wid, Nothing, Nothing)
                sling_Pl_Plan.Add(New piket(kx + pw * lenzad, asbrizt))
                sling_Pl_Plan.Add(New piket(kx - pw * lenzad, asbrizt - wid))
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Pl_Plan, True, False, "_PSM_ELEMENT_PEREHOD_PLAN", 0, 1, lineWt, 0, 0, -1))
                '========================================
                'Профиль
                '========================================
                Dim sling_Pl_Profil As piket
                ' The profile triangle has the same height but half the length (apex and base at
                ' ±0.1), centred on the first pipe's base height.
                sling_Pl_Profil = New piket(kx - pw * lenzad / 2, asbrvert + wid, Nothing, Nothing)
                sling_Pl_Profil.Add(New piket(kx + pw * lenzad / 2, asbrvert))
                sling_Pl_Profil.Add(New piket(kx - pw * lenzad / 2, asbrvert - wid))
                ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Pl_Profil, True, False, "_PSM_ELEMENT_PEREHOD_PROFIL", 0, 1, lineWt, 0, 0, -1))
            End If
        Next ntr
        '****************************************************************************************
        'Проверяем есть ли заглушка
        '****************************************************************************************
        wid = 0.25
        ' The cap option is matched against exact strings. Any other value, including an empty
        ' one, draws no cap. The combined option sets both flags.
        Dim isZagl As Boolean = (trs.Zaglushka = "В конце трассы" Or trs.Zaglushka = "В начале и в конце трассы")    ' формирование в конце трассы
        Dim isZaglBegin As Boolean = (trs.Zaglushka = "В начале трассы" Or trs.Zaglushka = "В начале и в конце трассы")
        '****************************************************************************************
        'Формирование заглушки в конце трассы
        '****************************************************************************************

        If isZagl Then
            ' The end cap is placed at the last pipe's base x. This reads trs.Trubs(Count - 1), so
            ' it relies on at least one pipe being present.
            Dim kx As Double = trs.Trubs(trs.Trubs.Count - 1).AXE.base.x * masht_gor      'Положение  последней трубы на горизонтале
            '*******************************
            ' Рисуем заглушку на плане
            '*******************************
            Dim sling_Pl_Plan As New piket(kx - lenzad / 2, asbrizt + wid, Nothing, Nothing)
            ' Open bracket ("]" shape): the vertical stroke lies at kx and the two arms reach
            ' lenzad/2 = 0.1 back toward the route, ±0.25 from the strip height.
            sling_Pl_Plan.Add(New piket(kx, asbrizt + wid))
            sling_Pl_Plan.Add(New piket(kx, asbrizt - wid))
            sling_Pl_Plan.Add(New piket(kx - lenzad / 2, asbrizt - wid))
            ' The closed flag is off, so the bracket's open side stays open.
            ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Pl_Plan, False, False, "_PSM_ZAGLUSHKA_PLAN", 0, 1, lineWt, 0, 0, -1))
            '*************************************
            '  Рисуем заглушку на профиле
            '*************************************
            Dim asbrprof As Double = trs.Trubs(trs.Trubs.Count - 1).AXE.base.H1.H   'Значение последнего н/у
            Dim sling_Prof_Plan As New piket(kx - lenzad / 2, asbrprof + wid, Nothing, Nothing)
            sling_Prof_Plan.Add(New piket(kx, asbrprof + wid))
            sling_Prof_Plan.Add(New piket(kx, asbrprof - wid))
            sling_Prof_Plan.Add(New piket(kx - lenzad / 2, asbrprof - wid))
            ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Prof_Plan, False, False, "_PSM_ZAGLUSHKA_PROFIL", 0, 1, lineWt, 0, 0, -1))

        End If 'if isZagl then
        '****************************************************************************************
        'Формирование заглушки в начале трассы
        '****************************************************************************************
        If isZaglBegin Then
            ' The start cap is fixed at x = 0 rather than read from the first pipe, and its arms
            ' point the other way (+0.1), mirroring the end cap.
            Dim kx As Integer = 0
            '*******************************
            ' Рисуем заглушку на плане
            '*******************************
            Dim sling_Pl_Plan As New piket(kx + lenzad / 2, asbrizt + wid, Nothing, Nothing)
            sling_Pl_Plan.Add(New piket(kx, asbrizt + wid))
            sling_Pl_Plan.Add(New piket(kx, asbrizt - wid))
            sling_Pl_Plan.Add(New piket(kx + lenzad / 2, asbrizt - wid))
            ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Pl_Plan, False, False, "_PSM_ZAGLUSHKA_PLAN", 0, 1, lineWt, 0, 0, -1))
            '*************************************
            '  Рисуем заглушку на профиле
            '*************************************
            Dim asbrprof As Double = trs.Trubs(0).AXE.H1.H
            ' The start cap's profile height comes from the first pipe's AXE.H1.H, whereas the end
            ' cap uses AXE.base.H1.H.
            Dim sling_Prof_Plan As New piket(kx + lenzad / 2, asbrprof + wid, Nothing, Nothing)
            sling_Prof_Plan.Add(New piket(kx, asbrprof + wid))
            sling_Prof_Plan.Add(New piket(kx, asbrprof - wid))
            sling_Prof_Plan.Add(New piket(kx + lenzad / 2, asbrprof - wid))
            ents.Add(acad_function_net.acadnet_createImage_polyLine2d(sling_Prof_Plan, False, False, "_PSM_ZAGLUSHKA_PROFIL", 0, 1, lineWt, 0, 0, -1))
        End If


        '=========================================================
        ' ЗАДВИЖКО + КОНТРОЛЬНАЯ ТРУБКА
        '=========================================================
        lenzad = 0.15
        ' From here, lenzad and wid are the plan valve's half-width and line offset passed as
        ' Size, with H1 = 0.45 giving the circle diameter.
        wid = 0.125
        For i As Integer = 0 To trs.Trubs.Count - 1
            Dim tr As Communic = trs.Trubs(i)
            ' Only pipes that have a Kran object whose ShowObj equals "Да" get a valve. Any other
            ' value hides it.
            If Not tr.Kran Is Nothing Then
                If tr.Kran.ShowObj = "Да" Then
                    ' posX1 is divided by 1000 before being added to the pipe axis x. For example,
                    ' AXE.x = 10, posX1 = 2500 and scale 1 give kx = 12.5.
                    Dim kx As Double = (tr.AXE.x + tr.Kran.posX1 / 1000) * masht_gor
                    '*******************************
                    ' Рисуем задвижку на плане
                    '*******************************
                    '---------------------------------------------------
                    ' ЗАДВИЖКО НА ПЛАНЕ
                    '---------------------------------------------------
                    ents.Add(acadnet_Create_razv_plan_Zadvihzka(New piket(kx, asbrizt),
                                                                  New piket(lenzad, wid, New descrH(0.45, "не определен")),
                                                                  "_PSM_ZADVIZHKA", 0, lineWt))

                    ' Any exception here drops only this valve's profile symbol. The plan symbol
                    ' has already been added, and the loop continues with the next pipe.
                    Try     'Профиль задвижки--------------------------------------------
                        ' If no ground profile is found at kx, this returns Nothing. Reading
                        ' prof.H1.H then throws, and the Catch swallows it.
                        Dim prof As piket = GetZem_Black_And_Red(trs, kx)
                        ' The pipe axis is queried at the unscaled position. The piket it returns
                        ' keeps its H1.H, which becomes the valve body's centre height in the
                        ' profile builder.
                        Dim Zadvizhka_No_pos As piket = tr.AXE.pGetCurrentH(kx / masht_gor, False)
                        ' y is overwritten with the ground height, so the valve cover is drawn at
                        ' ground level while the body stays at axis height. The two are joined by
                        ' the polyline's vertical stem.
                        Zadvizhka_No_pos.y = prof.H1.H
                        Zadvizhka_No_pos.x = kx
                        ' Sizes used: cover base 0.15 wide, 0.25 tall, top 0.093 wide; bar 0.097
                        ' wide at 0.091 above the cover base; body 0.18 wide and 0.2 tall.
                        ents.Add(acadnet_Create_Profil_Zadvizhka(Zadvizhka_No_pos,
                                                                  New piket(0.15, 0.25, New descrH(0.093, "не определен")),
                                                                  New piket(0.097, 0.091),
                                                                  New piket(0.18, 0.2),
                                                                  "_PSM_ZADVIZHKA", 0, lineWt))
                    Catch ex As Exception

                    End Try

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the profile value at horizontal position oXm, or Nothing when the route has no
    ''' profile piket there.
    ''' </summary>
    Public Shared Function GetZem_Black_And_Red(ByVal trs As Trassa, ByVal oXm As Double) As piket
        Dim prof As piket = trs.Profil_GetPiketByX(oXm, False)
        If Not prof Is Nothing Then
            Return prof.pGethProfil(New piket(oXm, 0))
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds one open polyline for the plan valve: a circle of diameter Size.H1.H centred on pos,
    ''' plus straight strokes offset by Size.x horizontally and Size.y vertically. Size.x and Size.y
    ''' act as half-extents, so the symbol spans ±Size.x around pos.
    ''' </summary>
    Public Shared Function acadnet_Create_razv_plan_Zadvihzka(ByVal pos As piket, ByVal Size As piket, _
                                               ByVal Sloy As String, Optional ByVal color As Integer = -1, Optional ByVal glw As LineWeight = LineWeight.ByLayer) As acad_function_net.acad_ImageDataPrimitive
        Dim w As Double = Size.x
        Dim h1 As Double = Size.y
        Dim cl1x As Double = pos.x
        Dim cl1y As Double = pos.y
        Dim r As Double

        '********************************
        ' РАЗРЕЗ №? по плану
        '***************************************
        r = Size.H1.H / 2
        Dim Primitiv As New acad_function_net.acad_ImageDataPrimitive()


        ' Every vertex is inserted at index 0, so the final vertex order is the reverse of the
        ' order written below. Each bulge stays attached to its own vertex, so it shapes the
        ' segment toward the vertex written just before it.
        Dim grline As New Polyline

        grline.AddVertexAt(0, New Point2d(cl1x, cl1y + Size.y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x, cl1y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x - w, cl1y + Size.y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x - w, cl1y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x - r, cl1y), 0, 0, 0)
        ' Bulge 1 turns the segment from (x + r) to (x - r) into a counter-clockwise half-circle,
        ' which is the upper half of a circle of radius r. With the caller's 0.45 this gives r =
        ' 0.225.
        grline.AddVertexAt(0, New Point2d(cl1x + r, cl1y), 1, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x + w, cl1y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x + w, cl1y + Size.y), 0, 0, 0)

        grline.AddVertexAt(0, New Point2d(cl1x - w, cl1y - Size.y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x - w, cl1y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x - r, cl1y), 0, 0, 0)
        ' Bulge -1 bends the same chord the other way, giving the lower half. Together with the
        ' arc above, this closes the circle around pos.
        grline.AddVertexAt(0, New Point2d(cl1x + r, cl1y), -1, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x + w, cl1y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x + w, cl1y - Size.y), 0, 0, 0)

        grline.AddVertexAt(0, New Point2d(cl1x, cl1y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(cl1x, cl1y - Size.y), 0, 0, 0)

        ' Colour is applied through the shared helper. The line weight and layer name are set
        ' directly on the entity and on the returned wrapper.
        acad_function_net._primitive_SetColor_(grline, color)
        grline.LineWeight = glw
        Primitiv.LayerName = Sloy
        Primitiv.Ent = grline

        Return Primitiv
    End Function

    ''' <summary>
    ''' Builds one polyline for the profile valve. A bow-tie body is centred at (pos.x, pos.H1.H),
    ''' and a trapezoid cover with a horizontal bar sits at pos.y. Because the shared centre vertex
    ''' is followed by the cover's base vertex, the path also draws a vertical stem between the two
    ''' heights.
    ''' </summary>
    Public Shared Function acadnet_Create_Profil_Zadvizhka(ByVal pos As piket, ByVal SizeCover1 As piket, ByVal SizeCover2 As piket, ByVal SizeZadv As piket, _
                                                ByVal Sloy As String, Optional ByVal Color As Integer = -1, Optional ByVal wline As LineWeight = LineWeight.ByLayer) As acad_function_net.acad_ImageDataPrimitive
        Dim clx As Double = pos.x
        Dim ctz As Double = pos.H1.H
        Dim cly As Double = pos.y
        ' All Size values are full extents halved here. For example, SizeZadv (0.18, 0.2) gives a
        ' body spanning ±0.09 by ±0.1.
        Dim d2 As Double = SizeZadv.x / 2
        Dim h2 As Double = SizeZadv.y / 2
        Dim d1 As Double = SizeCover1.x / 2                  'Диаметр крышки куда осн. врезка
        Dim h1 As Double = SizeCover1.y / 2                             'Высота крышки куда осн. врезка

        Dim dvrz As Double = SizeCover1.H1.H / 2            'Толщина самой задвижки
        Dim grline As New Polyline


        ' The path runs centre, lower-left, upper-left, lower-right, upper-right, centre. The
        ' crossing diagonal forms two triangles meeting at the centre.
        grline.AddVertexAt(0, New Point2d(clx, ctz), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - d2, ctz - h2), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - d2, ctz + h2), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + d2, ctz - h2), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + d2, ctz + h2), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx, ctz), 0, 0, 0)

        '********************************
        ' Профиль №?
        '***************************************
        grline.AddVertexAt(0, New Point2d(clx, cly - h1), 0, 0, 0)
        ' The cover is a trapezoid: its base half-width is SizeCover1.x/2 at cly - h1, and its top
        ' half-width is SizeCover1.H1.H/2 at cly + h1. With the caller's values this is 0.075 at
        ' the base and 0.0465 at the top.
        grline.AddVertexAt(0, New Point2d(clx + d1, cly - h1), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + dvrz, cly + h1), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - dvrz, cly + h1), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - d1, cly - h1), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx, cly - h1), 0, 0, 0)

        ' Rises from the cover base by SizeCover2.y, then draws a bar ±SizeCover2.x/2 wide.
        ' Insertion at index 0 makes this bar the start of the final polyline.
        grline.AddVertexAt(0, New Point2d(clx, cly - h1 + SizeCover2.y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - SizeCover2.x / 2, cly - h1 + SizeCover2.y), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + SizeCover2.x / 2, cly - h1 + SizeCover2.y), 0, 0, 0)

        acad_function_net._primitive_SetColor_(grline, Color)
        grline.LineWeight = wline
        Return New acad_function_net.acad_ImageDataPrimitive() With {.LayerName = Sloy, .Ent = grline}
    End Function

    ''' <summary>
    ''' Draws the same trapezoid cover and bar as the profile valve, without the bow-tie body, with
    ''' every point shifted down by ww. A vertical line joins pos.H1.H - ww to the cover base.
    ''' </summary>
    Public Shared Function acadnet_Create_Profil_ControlTrubka(ByVal pos As piket, ByVal SizeCover1 As piket, ByVal SizeCover2 As piket, _
                                                ByVal Sloy As String, Optional ByVal Color As Integer = -1, Optional ByVal wline As LineWeight = LineWeight.ByLayer) As acad_function_net.acad_ImageDataPrimitive
        Dim clx As Double = pos.x
        Dim ctz As Double = pos.H1.H
        Dim cly As Double = pos.y
        Dim d1 As Double = SizeCover1.x / 2                  'Диаметр крышки куда осн. врезка
        Dim h1 As Double = SizeCover1.y / 2                             'Высота крышки куда осн. врезка

        Dim dvrz As Double = SizeCover1.H1.H / 2            'Толщина самой задвижки
        Dim grline As New Polyline
        ' ww is a fixed downward shift applied to every y coordinate below, so the whole symbol
        ' sits 0.125 lower than pos indicates.
        Dim ww As Double = 0.125



        ' The same point is added twice, so the polyline has a zero-length segment at its end.
        grline.AddVertexAt(0, New Point2d(clx, ctz - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx, ctz - ww), 0, 0, 0)
        ' The segment from the point above to this one is the vertical connector between the
        ' height pos.H1.H and the cover base near pos.y.
        grline.AddVertexAt(0, New Point2d(clx, cly - h1 - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + d1, cly - h1 - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + dvrz, cly + h1 - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - dvrz, cly + h1 - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - d1, cly - h1 - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx, cly - h1 - ww), 0, 0, 0)

        ' The bar sits SizeCover2.y above the shifted cover base and spans ±SizeCover2.x/2, as in
        ' the valve profile.
        grline.AddVertexAt(0, New Point2d(clx, cly - h1 + SizeCover2.y - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx - SizeCover2.x / 2, cly - h1 + SizeCover2.y - ww), 0, 0, 0)
        grline.AddVertexAt(0, New Point2d(clx + SizeCover2.x / 2, cly - h1 + SizeCover2.y - ww), 0, 0, 0)


        acad_function_net._primitive_SetColor_(grline, Color)
        grline.LineWeight = wline
        Return New acad_function_net.acad_ImageDataPrimitive() With {.LayerName = Sloy, .Ent = grline}
    End Function

End Class
