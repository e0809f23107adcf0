' Builds AutoCAD image primitives for a developed plan of a route (trs): pipe casings, channel
' outlines and supports. Each drawing procedure appends its shapes to the caller's ents list. All
' three place their shapes about one horizontal centre line at NizShapka + pos_rPlan.y. The casing
' and channel routines take x from each pipe's axis start and end, multiplied by the route scale
' trs.ms.x. The routines share no state and can run in any order against the same list, while
' ControlNamePoint separately decides whether a scaled station x should have its name shown.
Imports psm_ac.psm_Cmd
Imports Autodesk.AutoCAD.DatabaseServices

Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Imports acad_function_net
Imports obmevel.psm_knl
Imports Autodesk.AutoCAD.Runtime

Partial Public Class psm_out


    ''' <summary>
    '''  Add world of acad
    ''' </summary>
    Public Shared Sub acad_razPlan_add_futlar(trs As psm_Kernel.Trassa, NizShapka As Double, dyt As Double, pos_rPlan As psm_Kernel.piket,
                                              dt As Double, ByRef ents As List(Of acad_ImageDataPrimitive))
        ' For each pipe, a route whose TypeComm is "Теплосеть" gets closed casing rectangles, one
        ' per pipe line, and any other route type gets open bracket casings with a size label. dtf
        ' is the half-height of each casing band, so bands are 0.24 tall.
        Dim trubs = trs.Trubs
        Dim dtf As Double = 0.12

        For i As Integer = 0 To trubs.Count - 1
            If trs.TypeComm = "Теплосеть" Then
                If psm_User.functions.is_TC_PrFut(trubs(i)) Then
                    ' The casing spans the whole pipe segment, from the axis start x to the axis
                    ' end x, both multiplied by the route scale.
                    Dim x1 = CType(trubs(i).AXE, psm_Kernel.psm_point2d).x * CType(trs.ms, psm_Kernel.psm_point2d).x
                    Dim x2 = CType(trubs(i).AXE.base, psm_Kernel.psm_point2d).x * CType(trs.ms, psm_Kernel.psm_point2d).x

                    ' k1 defaults to 1 and the exception is swallowed, so when uTCount cannot be
                    ' read or converted no band is drawn, because every branch below needs at
                    ' least 2.
                    Dim k1 = 1 'трубы
                    Try
                        k1 = CType(trubs(i).GetSecObj().uTCount, Integer)
                    Catch ex As Exception

                    End Try
                    ' With two or more lines, rectangles are centred at centre + dyt and centre -
                    ' dyt; e.g. centre 10 and dyt 0.5 give bands from 10.38 to 10.62 and from 9.38
                    ' to 9.62.
                    If k1 >= 2 Then
                        Dim futl1 As New psm_Kernel.piket(x1, (NizShapka + pos_rPlan.y) + dyt + dtf)
                        futl1.Add(New psm_Kernel.piket(x1, (NizShapka + pos_rPlan.y) + dyt - dtf))
                        futl1.Add(New psm_Kernel.piket(x2, (NizShapka + pos_rPlan.y) + dyt - dtf))
                        futl1.Add(New psm_Kernel.piket(x2, (NizShapka + pos_rPlan.y) + dyt + dtf))
                        ents.Add(acadnet_createImage_polyLine2d(futl1, True, False, "Развернутый план футляр", 0, 1, LineWeight.ByLayer, 0, 0, -1))

                        Dim futl2 As New psm_Kernel.piket(x1, (NizShapka + pos_rPlan.y) - dyt + dtf)
                        futl2.Add(New psm_Kernel.piket(x1, (NizShapka + pos_rPlan.y) - dyt - dtf))
                        futl2.Add(New psm_Kernel.piket(x2, (NizShapka + pos_rPlan.y) - dyt - dtf))
                        futl2.Add(New psm_Kernel.piket(x2, (NizShapka + pos_rPlan.y) - dyt + dtf))
                        ents.Add(acadnet_createImage_polyLine2d(futl2, True, False, "Развернутый план футляр", 0, 1, LineWeight.ByLayer, 0, 0, -1))
                    End If
                    ' A third line sits one dt below the lower band and a fourth (k1 >= 4) one dt
                    ' above the upper band, so counts above 4 still draw only four bands.
                    If k1 >= 3 Then
                        Dim futl3 As New psm_Kernel.piket(x1, ((NizShapka + pos_rPlan.y) - dyt + dtf) - dt)
                        futl3.Add(New psm_Kernel.piket(x1, (NizShapka + pos_rPlan.y - dyt - dtf) - dt))
                        futl3.Add(New psm_Kernel.piket(x2, (NizShapka + pos_rPlan.y - dyt - dtf) - dt))
                        futl3.Add(New psm_Kernel.piket(x2, ((NizShapka + pos_rPlan.y) - dyt + dtf) - dt))
                        ents.Add(acadnet_createImage_polyLine2d(futl3, True, False, "Развернутый план футляр", 0, 1, LineWeight.ByLayer, 0, 0, -1))
                    End If
                    If k1 >= 4 Then
                        Dim futl4 As New psm_Kernel.piket(x1, ((NizShapka + pos_rPlan.y) + dyt + dtf) + dt)
                        futl4.Add(New psm_Kernel.piket(x1, (((NizShapka + pos_rPlan.y) + dyt - dtf) + dt)))
                        futl4.Add(New psm_Kernel.piket(x2, (((NizShapka + pos_rPlan.y) + dyt - dtf) + dt)))
                        futl4.Add(New psm_Kernel.piket(x2, ((NizShapka + pos_rPlan.y) + dyt + dtf) + dt))
                        ents.Add(acadnet_createImage_polyLine2d(futl4, True, False, "Развернутый план футляр", 0, 1, LineWeight.ByLayer, 0, 0, -1))
                    End If


                End If
            Else
                ' For other route types a casing is drawn only when prFut exists and its diameter
                ' is positive.
                If trubs(i).prFut Is Nothing = False Then
                    If trubs(i).prFut.GetDF > 0 Then
                        ' The casing starts LX/1000 after the axis start and ends RX/1000 before
                        ' the axis end, before scaling; e.g. start 100, LX 500 and scale 1 give x1
                        ' = 100.5.
                        Dim x1 = (CType(trubs(i).AXE, psm_Kernel.psm_point2d).x + trubs(i).prFut.LX / 1000) * CType(trs.ms, psm_Kernel.psm_point2d).x
                        Dim x2 = (CType(trubs(i).AXE.base, psm_Kernel.psm_point2d).x - trubs(i).prFut.RX / 1000) * CType(trs.ms, psm_Kernel.psm_point2d).x

                        ' dtl is the length of the end ticks. The two open polylines form brackets
                        ' whose inner edges lie at dyt + dt ± dtf, with ticks pointing away from
                        ' that line, and they are drawn with line weight 30 instead of the
                        ' layer's.
                        Dim dtl = 0.2
                        Dim lw1 As LineWeight = 30

                        Dim futl1 As New psm_Kernel.piket(x1, ((((NizShapka + pos_rPlan.y) + dyt) + dtf) + dt) + dtl)
                        futl1.Add(New psm_Kernel.piket(x1, ((((NizShapka + pos_rPlan.y) + dyt) + dtf) + dt)))
                        futl1.Add(New psm_Kernel.piket(x2, ((((NizShapka + pos_rPlan.y) + dyt) + dtf) + dt)))
                        futl1.Add(New psm_Kernel.piket(x2, ((((NizShapka + pos_rPlan.y) + dyt) + dtf) + dt) + dtl))
                        ents.Add(acadnet_createImage_polyLine2d(futl1, False, False, "Развернутый план футляр", 0, 1, lw1, 0, 0, -1))

                        Dim futl2 As New psm_Kernel.piket(x1, ((((NizShapka + pos_rPlan.y) + dyt) - dtf) + dt) - dtl)
                        futl2.Add(New psm_Kernel.piket(x1, (((NizShapka + pos_rPlan.y) + dyt - dtf) + dt)))
                        futl2.Add(New psm_Kernel.piket(x2, (((NizShapka + pos_rPlan.y) + dyt - dtf) + dt)))
                        futl2.Add(New psm_Kernel.piket(x2, ((((NizShapka + pos_rPlan.y) + dyt) - dtf) + dt) - dtl))
                        ents.Add(acadnet_createImage_polyLine2d(futl2, False, False, "Развернутый план футляр", 0, 1, lw1, 0, 0, -1))

                        ' The label sits midway between x1 and x2, 0.15 above the upper bracket.
                        ' The length divides the scale back out, so x1 10, x2 35 and scale 2 give
                        ' "12,5 м": the format's trailing space separates number and unit, and the
                        ' decimal point becomes a comma.
                        Dim txtp As New psm_Kernel.piket((x1 + (x2 - x1) / 2), (((((NizShapka + pos_rPlan.y) + dyt) + dtf) + dt) + 0.15))
                        Dim txt As String = "Dф=" + trubs(i).prFut.GetDF().ToString + "мм " +
                                 "Lф=" + Format((x2 - x1) / CType(trs.ms, psm_Kernel.psm_point2d).x, "#0.0 ").Replace(".", ",") + "м"
                        Dim TTxt As acad_ImageDataPrimitive = acadnet_CreateImage_Text(txtp, txt, psm_Cmd.psm_commads.DEF_HTXT, 0, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 0, "_PSM_TABL_TEXT_DIA_LEN_FUTLAR", True, True)
                        ents.Add(TTxt)
                        'контрольная трубка
                        If trs.TypeComm = "Газопровод" And trubs(i).TrbControl.ShowObj = "Да" Then
                            Dim dXNt As Double = 0.15
                            'левая сторона
                            Dim xt1 As Double = x1 + dXNt
                            If trubs(i).AXE.base.H1.H > trubs(i).AXE.H1.H Then
                                'правая сторона
                                xt1 = x2 - dXNt
                            End If
                            Dim pTC As New psm_Kernel.piket(xt1, ((NizShapka + pos_rPlan.y)))
                            ents.Add(acad_function_net.acadnet_CreateImage_Ellipse(pTC, dtf / 2, 0, "", 1, "", "Развернутый план контрольная трубка", 0, 0, LineWeight.ByLayer))
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    '''  Add world of acad
    ''' </summary>
    Public Shared Sub acad_razPlan_add_kanal(trs As psm_Kernel.Trassa, NizShapka As Double, dyt As Double, pos_rPlan As psm_Kernel.piket, _
                                            dt As Double, ByRef ents As List(Of acad_ImageDataPrimitive))
        ' tl1 and r1 split the channel half-height into a fixed 0.45 plus up to 0.55 that scales
        ' with pipe width relative to the widest pipe.
        Dim trubs = trs.Trubs
        Dim tl1 As Double = 0.45 'верх трубы
        Dim r1 As Double = 1 - tl1

        'получаем макс диаметр
        Dim Dmax As Double = 0
        ' Dmax is taken over every pipe's trnW, whether or not that pipe has a channel.
        For i As Integer = 0 To trubs.Count - 1

            Dim w = trubs(i).trnW
            Dmax = Math.Max(Dmax, w)
        Next
        For i As Integer = 0 To trubs.Count - 1
            Dim prK As Boolean = psm_User.functions.is_TC_PrKanal(trubs(i))
            Dim dneip = trubs(i).trnW
            ' For example, Dmax 800 and trnW 400 give 0.45 + 0.275 = 0.725, and the widest pipe
            ' gets exactly 1.0.
            Dim trnD1 As Double = tl1 + (dneip * r1) / Dmax


            Dim x1 = CType(trubs(i).AXE, psm_Kernel.psm_point2d).x * CType(trs.ms, psm_Kernel.psm_point2d).x
            Dim x2 = CType(trubs(i).AXE.base, psm_Kernel.psm_point2d).x * CType(trs.ms, psm_Kernel.psm_point2d).x

            Dim dneipv = trubs(i).trnW
            Dim dneipvn = trubs(i).trnW
            ' dneipvp and dneipvn hold the previous and next pipe widths, falling back to the
            ' pipe's own width at the first and last pipe.
            Dim dneipvp = dneipv
            If i > 0 Then
                dneipvp = trubs(i - 1).trnW
            End If
            If i < trubs.Count - 1 Then
                dneipvn = trubs(i + 1).trnW
            End If
            Dim dneipnap As Double = Math.Max(dneipv, dneipvn)
            Dim dt1 As Double = dneipnap * r1 / Dmax

            ' Only pipes with a channel get top and bottom edges, at centre ± trnD1.
            If prK Then
                ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(x1, ((NizShapka + pos_rPlan.y)) + trnD1), New psm_Kernel.piket(x2, ((NizShapka + pos_rPlan.y)) + trnD1), 0, -1, "Развернутый план канал", "", Nothing))
                ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(x1, ((NizShapka + pos_rPlan.y)) - trnD1), New psm_Kernel.piket(x2, ((NizShapka + pos_rPlan.y)) - trnD1), 0, -1, "Развернутый план канал", "", Nothing))

                ' Vertical closing lines are drawn only at the first or last pipe or where the
                ' width differs from the neighbour's, so adjacent equal-width segments join into
                ' one outline. The test compares trnW only, not whether the neighbour has a
                ' channel.
                If i = 0 Or dneipvp <> dneipv Then
                    ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(x1, ((NizShapka + pos_rPlan.y)) + trnD1), New psm_Kernel.piket(x1, ((NizShapka + pos_rPlan.y)) - trnD1), 0, -1, "Развернутый план канал", "", Nothing))
                End If
                If dneipv <> dneipvn Or i = trubs.Count - 1 Then
                    ents.Add(acadnet_CreateImage_line(New psm_Kernel.piket(x2, ((NizShapka + pos_rPlan.y)) + trnD1), New psm_Kernel.piket(x2, ((NizShapka + pos_rPlan.y)) - trnD1), 0, -1, "Развернутый план канал", "", Nothing))
                End If
            End If

        Next

    End Sub

    ''' <summary>
    '''  Add world of acad
    '''  </summary>
    Public Shared Sub acad_razPlan_add_Opora(trs As psm_Kernel.Trassa, NizShapka As Double,
                                              pos_rPlan As psm_Kernel.piket, ByRef ents As List(Of acad_ImageDataPrimitive))


        ' Supports come from the trs.Poverhes items named "Опора"; all other items are ignored.
        Dim opores = trs.Poverhes
        For i As Integer = 0 To opores.Count - 1
            Dim op = opores.Item(i)
            If op.Name = "Опора" Then

                ' x is used as ProfPos.x directly, without multiplying by trs.ms.x as the casing
                ' and channel routines do. The support is drawn as a rectangle 0.1 wide and 1.0
                ' tall, centred on the centre line.
                Dim x = op.ProfPos.x
                Dim ho = 0.5
                Dim wh = 0.05
                Dim po As New psm_Kernel.piket(x - wh, ((NizShapka + pos_rPlan.y)) - ho)
                po.Add(New psm_Kernel.piket(x - wh, ((NizShapka + pos_rPlan.y)) + ho))
                po.Add(New psm_Kernel.piket(x + wh, ((NizShapka + pos_rPlan.y)) + ho))
                po.Add(New psm_Kernel.piket(x + wh, ((NizShapka + pos_rPlan.y)) - ho))
                ents.Add(acadnet_createImage_polyLine2d(po, True, False, "Развернутый план опора", 0, 1, LineWeight.ByLayer, 0, 0, -1))

                ' An opNum of "-1" suppresses the label; any other number is centred 0.3 below the
                ' rectangle's bottom edge.
                If op.opNum <> "-1" Then
                    Dim txtp As New psm_Kernel.piket(x, (((NizShapka + pos_rPlan.y)) - ho) - 0.3)
                    Dim TTxt As acad_ImageDataPrimitive = acadnet_CreateImage_Text(txtp, op.opNum, psm_Cmd.psm_commads.DEF_HTXT, 0, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 0, "Развернутый план опора", True, True)
                    ents.Add(TTxt)
                End If

            End If
        Next

    End Sub


    Public Shared Function ControlNamePoint(trs As psm_Kernel.Trassa, Xk As Double) As Boolean
        ' Returns False only when Xk matches the start of a pipe, from the second pipe on, whose
        ' AXE.NameHar1 equals CRIT_NAME. It returns True for Xk = 0, for Xk at the last pipe's
        ' start, for no match and for any exception.
        Try
            Dim mstb = trs.ms.x
            If Xk = 0 Then
                Return True
            End If

            ' Both sides are rounded to 4 decimals so that small floating differences from scaling
            ' do not miss a match; e.g. 12.34561 and 12.34559 both become 12.3456.
            If Math.Round(CType(trs.Trubs(trs.Trubs.Count - 1).AXE, psm_Kernel.psm_point2d).x * mstb, 4) = Math.Round(Xk, 4) Then Return True

            ' The loop starts at index 1, so the first pipe's start is never checked against
            ' CRIT_NAME.
            For i As Integer = 1 To trs.Trubs.Count - 1
                Dim tb = trs.Trubs(i)
                If Math.Round(CType(tb.AXE, psm_Kernel.psm_point2d).x * mstb, 4) = Math.Round(Xk, 4) Then
                    If tb.AXE.NameHar1 = psm_Global.psm_Vars.CRIT_NAME Then
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return True
    End Function

End Class
