' Draws geometry along an axis of vertices and lays out a table header beside it.
' COMM_ADD_RECTS_BY_AXE splits the axis at its middle vertex and walks each half outward. It
' relies on Get_PlanPnt_by_Len_1 to turn distances along a half into points plus segment indexes,
' producing a dash pattern centred on that vertex. COMM_DRAW_SHAPKA and
' COMM_DRAW_PLITS_AND_TEPLOIZO append image primitives to a list the caller owns, while
' acad_add_Rect_ByAxe creates its polyline in the drawing right away and returns the entity.
Imports brasavex.ideas.intf
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class psm_out
    Public Shared Function acad_add_Rect_ByAxe(ByVal p1 As obmevel.psm_knl.psm_Kernel.piket, _
                                               ByVal indexSigm As Integer, _
                                               ByVal sigms As List(Of obmevel.psm_knl.psm_Kernel.piket), _
                                               ByVal Size As obmevel.psm_knl.psm_Kernel.piket, _
                                               ByVal SLOY As String) As Entity
        Try
            ' Direction from p1 toward the base of the chosen segment, in radians; it is converted
            ' to degrees only for the rotate call.
            Dim Angel As Double = psm_ac.psm_Cmd.psm_commads.COMM_ATN2(p1, sigms(indexSigm).base)
            ' Rectangle centred on p1 whose half-width and half-height are Size.x and Size.y,
            ' built axis-aligned and rotated afterwards.
            Dim newp As New obmevel.psm_knl.psm_Kernel.piket(p1.x - Size.x, p1.y - Size.y)

            newp.Add(New obmevel.psm_knl.psm_Kernel.piket(p1.x - Size.x, p1.y + Size.y))
            newp.Add(New obmevel.psm_knl.psm_Kernel.piket(p1.x + Size.x, p1.y + Size.y))
            newp.Add(New obmevel.psm_knl.psm_Kernel.piket(p1.x + Size.x, p1.y - Size.y))
            Dim handl As String = acad_function_net.acadnet_add_polyLine2d(newp, True, False, "", SLOY, 0, 1, 0, 0)
            acad_function_net.acadnet_primitive_SetLineWeight(handl, LineWeight.ByLayer)
            ' The entity is fetched before rotation; any failure in the chain, including a bad
            ' indexSigm, ends in the Catch and yields Nothing.
            Dim ent As Entity = acad_function_net.acadnet_Primitive_GetByHandle(handl, Nothing, False)
            acad_function_net.acadnet_Primitive_Rotate(handl, (Angel * 180) / Math.PI, p1)
            Return ent
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    '
    Public Shared Function Get_PlanPnt_by_Len_1(ByVal Len As Double, ByVal AXE As obmevel.psm_knl.psm_Kernel.piket, _
                                                ByRef RetIndex As Integer) As obmevel.psm_knl.psm_Kernel.piket
        ' The axis is used as an enumerator shared between calls, so it must be rewound before
        ' each search.
        AXE.Reset()
        Dim i As Integer = 0
        Dim CurLen As Double = 0
        While AXE.MoveNext
            CurLen += AXE.Current.Len
            ' The first segment whose running total reaches Len holds the point; its offset inside
            ' that segment is its length minus the overshoot. Example: segments 5 and 5 with Len 7
            ' give CurLen 10, Dlt 3, newLen 2, so the point lies 2 into segment 1 and RetIndex is
            ' 1.
            If CurLen >= Len Then
                Dim Dlt As Double = CurLen - Len
                Dim newLen As Double = AXE.Current.Len - Dlt
                Dim NewP As obmevel.psm_knl.psm_Kernel.piket = AXE.Current.PiketByLen(newLen)
                If NewP IsNot Nothing Then
                    RetIndex = i
                    Return NewP
                End If
            End If
            i += 1
        End While
        ' Len beyond the total length returns Nothing and leaves RetIndex untouched.
        Return Nothing
    End Function
    '
    Public Shared Function IsPovorot_1(ByVal i As Integer, ByRef sigms As List(Of obmevel.psm_knl.psm_Kernel.piket), ByVal controlAngel As Integer) As Boolean
        Try
            Dim p1 As obmevel.psm_knl.psm_Kernel.piket = sigms(i)
            Dim p2 As obmevel.psm_knl.psm_Kernel.piket = sigms(i + 1)
            If p1 IsNot Nothing And p2 IsNot Nothing Then
                ' True when the rounded angle between the two consecutive segments is within
                ' controlAngel of a straight 180 degrees. For example, 170 degrees gives 10, a
                ' turn when controlAngel is 10 or more. An out-of-range i+1 falls into the Catch
                ' and gives False.
                Return CDbl(180 - Math.Abs(Math.Round(obmevel.psm_knl.psm_acad_Global.ObjAcCmd.COMM_GET_ANGEL(p1, p2) * 180 / Math.PI))) <= controlAngel
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    '
    Public Shared Function IsMyCoordSigm_1(ByVal sigments As List(Of obmevel.psm_knl.psm_Kernel.piket), _
                                                ByVal p As obmevel.psm_knl.psm_Kernel.piket) As Integer
        '
        If sigments Is Nothing Then Return -1
        '
        For i As Integer = 0 To sigments.Count - 1
            ' Returns the first segment containing p, so a point shared by two segments reports
            ' the lower index.
            If sigments(i).InLine(p) Then
                Return i
            End If
        Next
        Return -1
    End Function
    '
    Public Shared Sub COMM_ADD_RECTS_BY_AXE(ByVal sigms As List(Of obmevel.psm_knl.psm_Kernel.piket), _
                                            ByVal dist As Double, _
                                            ByVal dist1 As Double, _
                                            ByVal modeCentr As Boolean, _
                                            ByVal wLenta As Double, _
                                            ByVal _SLOY As String, _
                                            ByRef Ents As List(Of acad_function_net.acad_ImageDataPrimitive))
        Dim p1 As obmevel.psm_knl.psm_Kernel.piket = Nothing
        Dim p2 As obmevel.psm_knl.psm_Kernel.piket = Nothing
        ' dist is the dash length and dist1 the gap, so consecutive dashes start dist_ apart; d is
        ' where the first dash after the centre one begins.
        Dim dist_ As Double = dist + dist1
        Dim d As Double = (dist / 2) + dist1
        ' Assigning the Double result to an Integer rounds to the nearest even value: Count 4
        ' gives 1.5, so indx is 2, and Count 6 gives 2.5, so indx is also 2.
        Dim indx As Integer = (sigms.Count - 1) / 2
        Dim mysigms1 As New obmevel.psm_knl.psm_Kernel.piket(sigms(indx).x, sigms(indx).y)
        Dim mysigms2 As New obmevel.psm_knl.psm_Kernel.piket(sigms(indx).x, sigms(indx).y)
        ' First half runs from the middle vertex back toward vertex 0, so distances along it grow
        ' outward.
        For i As Integer = indx - 1 To 0 Step -1
            mysigms1.Add(New obmevel.psm_knl.psm_Kernel.piket(sigms(i).x, sigms(i).y))
        Next
        '
        For i As Integer = indx To sigms.Count - 1
            mysigms2.Add(New obmevel.psm_knl.psm_Kernel.piket(sigms(i).x, sigms(i).y))
        Next
        Dim ind1, ind2 As Integer
        ' The centre dash spans dist/2 on each side of the middle vertex and passes through it, so
        ' it bends with the axis there.
        p1 = Get_PlanPnt_by_Len_1(dist / 2, mysigms1, ind1)
        p2 = Get_PlanPnt_by_Len_1(dist / 2, mysigms2, ind2)
        If p1 IsNot Nothing And p2 IsNot Nothing Then
            Dim pa As New obmevel.psm_knl.psm_Kernel.piket(p1.x, p1.y)
            pa.Add(New obmevel.psm_knl.psm_Kernel.piket(sigms(indx).x, sigms(indx).y))
            pa.Add(p2)
            Ents.Add(acad_function_net.acadnet_createImage_polyLine2d(pa, False, False, _SLOY, 0, 1, LineWeight.ByLayer, wLenta, wLenta, -1))
        End If
        ' Dashes on the second half start at d and end at d+dist. With dist 4 and dist1 1 they
        ' cover 3..7, 8..12 and so on, stopping once either end passes the end of the half.
        Do
            p1 = Get_PlanPnt_by_Len_1(d, mysigms2, ind1)
            p2 = Get_PlanPnt_by_Len_1(d + dist, mysigms2, ind2)
            If p1 Is Nothing Or p2 Is Nothing Then Exit Do
            ' When the dash crosses vertices, the intermediate vertices are inserted so the dash
            ' follows the bends instead of cutting across.
            If ind1 <> ind2 Then
                Dim pa As New obmevel.psm_knl.psm_Kernel.piket(p1.x, p1.y)
                For i As Integer = ind1 + 1 To ind2
                    ' In the second half, segment boundary i maps back to sigms(indx+i-1),
                    ' matching how mysigms2 was built from indx.
                    pa.Add(New obmevel.psm_knl.psm_Kernel.piket(sigms(indx + i - 1).x, sigms(indx + i - 1).y))
                Next
                pa.Add(p2)
                Ents.Add(acad_function_net.acadnet_createImage_polyLine2d(pa, False, False, _SLOY, 0, 1, LineWeight.ByLayer, wLenta, wLenta, -1))
            Else
                Ents.Add(acad_function_net.acadnet_createImage_polyLine2d(obmevel.psm_knl.psm_User.functions.MakeLine(p1, p2), False, False, _SLOY, 0, 1, LineWeight.ByLayer, wLenta, wLenta, -1))
            End If
            '
            d += dist_
        Loop
        ' Restart the same spacing for the first half so both sides are symmetric about the centre
        ' dash.
        d = (dist / 2) + dist1
        Do
            p1 = Get_PlanPnt_by_Len_1(d, mysigms1, ind1)
            p2 = Get_PlanPnt_by_Len_1(d + dist, mysigms1, ind2)
            If p1 Is Nothing Or p2 Is Nothing Then Exit Do
            If ind1 <> ind2 Then
                Dim pa As New obmevel.psm_knl.psm_Kernel.piket(p1.x, p1.y)
                For i As Integer = ind1 + 1 To ind2
                    ' In the first half, boundary i maps to sigms(indx-i) because that half was
                    ' built in reverse order.
                    pa.Add(New obmevel.psm_knl.psm_Kernel.piket(sigms(indx - i).x, sigms(indx - i).y))
                Next
                pa.Add(p2)
                Ents.Add(acad_function_net.acadnet_createImage_polyLine2d(pa, False, False, _SLOY, 0, 1, LineWeight.ByLayer, wLenta, wLenta, -1))
            Else
                Ents.Add(acad_function_net.acadnet_createImage_polyLine2d(obmevel.psm_knl.psm_User.functions.MakeLine(p1, p2), False, False, _SLOY, 0, 1, LineWeight.ByLayer, wLenta, wLenta, -1))
            End If
            '
            d += dist_
        Loop
    End Sub
    '
    Public Shared Sub COMM_DRAW_SHAPKA(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), ByVal flRight As Boolean, _
                                 ByVal WithTablShapka As Boolean, _
                                 ByVal SetWF As Boolean)
        Dim mytrs As obmevel.psm_knl.psm_Kernel.Trassa = trs
        Dim msy As Double = mytrs.ms.y
        Dim Lt As Double = mytrs.Get_Len_Full * mytrs.ms.x
        Dim shp As obmevel.psm_knl.psm_Kernel.Shap = mytrs.MyShapka
        ' Width and height of the header's client rectangle, used to place it left of the origin
        ' or below the level line.
        Dim DxShap As Double = shp.Range.ClientRect().base.x - shp.Range.ClientRect().x
        Dim DyShap As Double = shp.Range.ClientRect().base.y - shp.Range.ClientRect().y
        ' On the right side the header sits 2 units past RangeBlackGround.y; otherwise its right
        ' edge ends 2 units left of zero.
        Dim DxObj As Object = IIf(flRight = True, mytrs.RangeBlackGround.y + 2, -DxShap - 2)
        ' Shifts the header so its top aligns with _UGor scaled by the vertical scale.
        Dim DyObj As Double = mytrs._UGor * msy - DyShap
        For i As Integer = 0 To shp.ImageObjs.Count - 1
            With shp.ImageObjs
                If .Item(i).Name = "_LINE" Then
                    Dim p1 As New obmevel.psm_knl.psm_Kernel.piket(.Item(i).x + DxObj, .Item(i).y + DyObj)
                    Dim p2 As New obmevel.psm_knl.psm_Kernel.piket(.Item(i).base.x + DxObj, .Item(i).base.y + DyObj)
                    ' Header lines are drawn only when the table header is requested.
                    If WithTablShapka = True Then
                        ents.Add(psm_ac.psm_out.acadnet_CreateImage_line(p1, p2, 0, LineWeight.ByLayer, "_PSM_TABL_LINE", "", Nothing))
                    End If
                    ' Lines marked _PSM_LINE are also stretched into a full-width horizontal line,
                    ' from x = -2 to the route length scaled by ms.x, whatever WithTablShapka is.
                    If .Item(i).ID = "_PSM_LINE" Then
                        Dim pa1 As New obmevel.psm_knl.psm_Kernel.piket(-2, p1.y)
                        Dim pa2 As New obmevel.psm_knl.psm_Kernel.piket(Lt, p1.y)
                        ents.Add(psm_ac.psm_out.acadnet_CreateImage_line(pa1, pa2, 0, LineWeight.ByLayer, "_PSM_TABL_LINE", "", Nothing))
                    End If
                    '
                ElseIf .Item(i).ID = "FREE_TEXT" And WithTablShapka = True Then
                    ' Text is placed at the centre of its client rectangle and drawn
                    ' middle-aligned, so it stays centred whatever its rotation.
                    Dim wlen As Double = (.Item(i).ClientRect.base.x - .Item(i).ClientRect.x) / 2
                    Dim hlen As Double = (.Item(i).ClientRect.base.y - .Item(i).ClientRect.y) / 2
                    Dim p As New obmevel.psm_knl.psm_Kernel.piket(DxObj + .Item(i).x + wlen, DyObj + .Item(i).y + hlen)
                    Dim ang As Integer = Math.Round(180 * .Item(i).Rotate / Math.PI)
                    ents.Add(psm_ac.psm_out.acadnet_CreateImage_Text(p, .Item(i).Name, psm_ac.psm_Cmd.psm_commads.DEF_HTXT, .Item(i).Rotate, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 0, "_PSM_TABL_TXT", True, SetWF))
                End If
            End With
        Next
        mytrs = Nothing
    End Sub
    Public Shared Sub COMM_DRAW_PLITS_AND_TEPLOIZO(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, _
                                                   ByRef ents As IList(Of acad_function_net.acad_ImageDataPrimitive))
        ' Each pipe gets its plate drawing only when Plita is set and its insulation drawing only
        ' when TpIzo is set, both appending to the same ents list.
        With trs.Trubs
            For i As Integer = 0 To .Count - 1
                If .Item(i).Plita IsNot Nothing Then COMM_DRAW_PLITS(trs, ents, .Item(i))
                If .Item(i).TpIzo IsNot Nothing Then COMM_DRAW_TEPLO_IZOLACIA(trs, ents, .Item(i))
            Next
        End With
    End Sub
End Class
