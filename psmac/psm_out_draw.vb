' Builds drawing primitives (acad_ImageDataPrimitive) for profile symbols: an oval made of two
' half-arcs and side lines, single arcs, bottom-centred rectangles, a fence post with rings, a
' flag, and a multi-line callout with a leader line and a shelf. Most routines append to a
' caller-owned ents list rather than returning a value, so several symbols can build up in one
' list before insertion. The callout routine is the only one that uses a Database: it appends each
' text line for a moment to measure its extents, deletes it, then keeps a fresh copy, so the shelf
' length matches the widest line. Oval and fence heights are multiplied by the route's ms.y scale.
Imports psm_ac.acad_function_net
Imports psm_ac.psm_Cmd
Imports psm_ac.psm_cmd_sb
Imports psm_ac.psm_Out
Imports psm_ac.psm_out_pick
Imports psm_ac.psm_tabl
Imports psm_ac.psm_text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.milania.psm_CalcFunc
Imports obmevel.psm_dc.psm_DrawCon
Imports obmevel.psm_intf.psm_intf_profil
Imports obmevel.psm_knl.psm_cmd_shared
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Serv
Imports obmevel.psm_knl.psm_Global
Imports obmevel.milania.psm_CalcVec
Imports obmevel.psm_knl.psm_point_service
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.milania
Imports obmevel.psm_knl
Imports obmevel.psm_dc
Imports obmevel.psm_atm
Imports obmevel.psm_ac
Imports obmevel.psm_intf
Imports obmevel.psm_dc.psm_dc_shared
Imports obmevel.milania.psm_CalcService

Partial Public Class psm_out

    Public Shared Sub acadnet_CreateImage_Oval(ByVal pc As piket, ByVal r As Double, ByVal DIA As Double, ByVal clr As Integer, ByVal SL_ARC_VERH As String, _
                                               ByVal SL_ARC_NIZ As String, ByVal SL_LINE As String, ByRef ents As List(Of acad_ImageDataPrimitive))
        Try
            ' Diameters below 200 are raised to 200 before scaling.
            If DIA < 200 Then DIA = 200
            ' l is half the oval height in drawing units: DIA 500 with ms.y 2 gives l = 0.5.
            Dim l As Double = DIA * ActiveTrassa.ms.y / 2000.0

            ' Each arc centre sits r inside one end of the 2l span, so the lower half-arc (π to
            ' 2π) touches pc.y - l and the upper half-arc (0 to π) touches pc.y + l; with l = 0.5
            ' and r = 0.1 the centres are at pc.y - 0.4 and pc.y + 0.4.
            ents.Add(acadnet_CreateImage_Arc(New piket(pc.x, pc.y - l + r), r, Math.PI, 2 * Math.PI, clr, SL_ARC_NIZ))
            ents.Add(acadnet_CreateImage_Arc(New piket(pc.x, pc.y + l - r), r, 0, 1 * Math.PI, clr, SL_ARC_VERH))
            ' Straight sides at x ± r join the arc ends only when DIA is greater than 2r times
            ' 1000, both rounded to integers; when the two are equal, the half-arcs already form a
            ' circle.
            If CInt(DIA) > CInt(2 * r * 1000) Then
                ents.Add(acadnet_CreateImage_line(New piket(pc.x - r, pc.y - l + r), New piket(pc.x - r, pc.y + l - r), clr, -1, SL_LINE))
                ents.Add(acadnet_CreateImage_line(New piket(pc.x + r, pc.y - l + r), New piket(pc.x + r, pc.y + l - r), clr, -1, SL_LINE))
            End If


        Catch ex As Exception : psm_Msg_Box("Error oval", MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub
    Public Shared Function acadnet_CreateImage_Arc(ByVal cp As piket, ByVal r As Double, ByVal stAng As Double, ByVal endAng As Double, _
                                                   ByVal clr As Integer, LayerName As String) As acad_ImageDataPrimitive
        Dim ret As New acad_ImageDataPrimitive
        Dim pc As New Teigha.Geometry.Point3d(cp.x, cp.y, 0)
        ' stAng and endAng are in radians, as the Oval routine's use of Math.PI shows.
        Dim circle As New Arc(pc, r, stAng, endAng)
        Dim el As Entity = circle
        acad_function_net._primitive_SetColor_(el, clr)
        circle = el
        ret.Ent = circle
        ret.LayerName = LayerName
        Return ret
    End Function
    Public Shared Function acadnet_CreateImage_RectByCenterX(ByVal pos As piket, _
                                                            ByVal color As Integer, ByVal Size As piket, ByVal Sloy As String) As acad_ImageDataPrimitive
        ' pos is the middle of the bottom edge. Corners run from (pos.x - Size.x/2, pos.y) round
        ' to the top edge at pos.y + Size.y, so Size (2, 1) at (0, 0) spans x from -1 to 1 and y
        ' from 0 to 1.
        Dim v As New piket(pos.x - Size.x / 2, pos.y)
        v.Add(New piket(pos.x + Size.x / 2, pos.y))
        v.Add(New piket(pos.x + Size.x / 2, pos.y + Size.y))
        v.Add(New piket(pos.x - Size.x / 2, pos.y + Size.y))
        Return acadnet_createImage_polyLine2d(v, True, False, Sloy, color)
    End Function
    Public Shared Sub acadnet_createimage_Peres_Vinoska(ByVal offData As profil_per_offset, ByVal c As Communic, ByVal Hv As Double, _
                                                        ByRef ents As List(Of acad_ImageDataPrimitive), ByRef db As Database)
        ' Nothing is drawn without offset data or when the callout text is blank.
        If offData Is Nothing Then Exit Sub
        If Trim(offData.profVinoska) = "" Then Exit Sub

        Dim ps As New piket(c.ProfPos.x, Hv)
        ' A missing offset defaults to (1, 1), which places the shelf start one unit right of and
        ' one unit above the anchor ps.
        If offData.offsetVin Is Nothing Then offData.offsetVin = New psm_Kernel.Point3d(1, 1, 1)
        Dim internal_pos As New piket(ps.x + offData.offsetVin.x, ps.y + offData.offsetVin.y)

        Dim max_offset As New piket(0, 0)
        Dim str() As String = offData.profVinoska.Split(vbLf)
        Dim count As Integer = 0
        ' Line spacing is the text height plus 0.12. Text starts 0.06 above the shelf, and
        ' OffYtext shifts it by whole line spacings.
        Dim txt_offset_y As Single = DEF_HTXT + 0.12
        Dim insertV As New piket(internal_pos.x, internal_pos.y + 0.06)
        If (offData).OffYtext <> 0 Then insertV.y += txt_offset_y * offData.OffYtext
        Dim Hv_txt As Double = insertV.y

        Dim offp As New piket(0, 0)

        Dim availAtt_OAlign As VariantType = VariantType.Null
        Dim availAtt_ProfVAlign As VariantType = VariantType.Null
        For i As Integer = 0 To str.Length - 1
            If str(i).Trim <> "" Then
                Dim ent As acad_ImageDataPrimitive = acadnet_CreateImage_Text(New piket(insertV.x, Hv_txt), str(i), DEF_HTXT, 0, availAtt_OAlign, availAtt_ProfVAlign, , "_PSM_VINOSKA_TEXT")
                ' The line is appended to db only to measure its extents and is deleted
                ' afterwards. offp.x grows to the widest line, and on AutoCAD 2006/2007 the
                ' insertion x is also subtracted from the extent difference.
                Dim os_id As ObjectId = acadnet_primitive_append(db, ent)
                If ent.Ent IsNot Nothing Then
                    Dim ext As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(os_id)
                    Dim ver As String = get_acVersion()
                    Dim fix As Double = IIf(ver = "2006" Or ver = "2007", insertV.x, 0)
                    offp.x = Math.Max(offp.x, ext.base.x - ext.x - fix)
                    ' Each measured line lowers Hv_txt by one spacing, so the copy kept next and
                    ' all later lines stack downward.
                    Hv_txt -= txt_offset_y
                    count += 1
                End If
                acadnet_Primitive_Delete_ByID(os_id, db)

                Dim ent_txt As acad_ImageDataPrimitive = acadnet_CreateImage_Text(New piket(insertV.x, Hv_txt), str(i), DEF_HTXT, 0, availAtt_OAlign, availAtt_ProfVAlign, , "_PSM_VINOSKA_TEXT")
                ents.Add(ent_txt)
            End If
        Next

        ' If no line produced an entity, the whole undivided text is measured and placed once.
        If count = 0 Then
            Dim ent As acad_ImageDataPrimitive = acadnet_CreateImage_Text(New piket(insertV.x, Hv_txt), offData.profVinoska, DEF_HTXT, 0, availAtt_OAlign, availAtt_ProfVAlign, , "_PSM_VINOSKA_TEXT")

            Dim os_id As ObjectId = acadnet_primitive_append(db, ent)
            If ent.Ent IsNot Nothing Then
                Dim ext As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(os_id)
                Dim ver As String = get_acVersion()
                Dim fix As Double = IIf(ver = "2006" Or ver = "2007", insertV.x, 0)
                offp.x = ext.base.x - ext.x - fix
            End If
            acadnet_Primitive_Delete_ByID(os_id, db)

            Dim ent_txt As acad_ImageDataPrimitive = acadnet_CreateImage_Text(New piket(insertV.x, Hv_txt), offData.profVinoska, DEF_HTXT, 0, availAtt_OAlign, availAtt_ProfVAlign, , "_PSM_VINOSKA_TEXT")
            ents.Add(ent_txt)
        End If
        ' modePrVin = -1 runs the leader from ps to the far end of the shelf; any other value ends
        ' it at the shelf start.
        If offData.modePrVin = -1 Then
            ents.Add(acadnet_CreateImage_line(ps, New piket(internal_pos.x + offp.x, internal_pos.y), , , "_PSM_VINOSKA_LINE"))
        Else
            ents.Add(acadnet_CreateImage_line(ps, internal_pos, , , "_PSM_VINOSKA_LINE"))
        End If
        ' The shelf runs right from internal_pos for the measured text width.
        ents.Add(acadnet_CreateImage_line(internal_pos, New piket(internal_pos.x + offp.x, internal_pos.y), , , "_PSM_VINOSKA_LINE"))
    End Sub


    Public Shared Function acadnet_add_Zabor(ByVal trs As Trassa, ByVal c As ObjPoverh, ByVal sloy As String, ByRef ents As List(Of acad_ImageDataPrimitive)) As Boolean
        Dim ms As Double = trs.ms.y
        Dim x As Double = c.ProfPos.x
        Dim H2 As Double = c.ProfPos.H1.H * ms
        Dim er As Double = 0.1
        Dim H1 As Double = c.ProfPos.y * ms
        ' Three rings sit 0.5, 1.0 and 1.5 above the scaled ground y. Y1 and Y2 give four post
        ' segments, each broken by er around a ring: with ground 10 they are 10–10.4, 10.6–10.9,
        ' 11.1–11.4 and 11.6 up to H2, the scaled H1.H.
        Dim arrH() As Double = {(c.ProfPos.y * ms + 0.5), (c.ProfPos.y * ms + 1.0), (c.ProfPos.y * ms + 1.5)}
        Dim Y1() As Double = {H1, arrH(0) + er, arrH(1) + er, arrH(2) + er}
        Dim Y2() As Double = {arrH(0) - er, arrH(1) - er, arrH(2) - er, H2}

        For i As Integer = 0 To Y1.Length - 1
            ents.Add(acadnet_CreateImage_line(New piket(x, Y1(i)), New piket(x, Y2(i)), , , sloy))
        Next
        For i As Integer = 0 To arrH.Length - 1
            ' Each ring is an ellipse of radius er centred on the post.
            ents.Add(acadnet_CreateImage_Ellipse(New piket(x, arrH(i)), er, False, , , , sloy))
        Next
        ' The result is always True.
        Return True
    End Function
    Public Shared Function acadnet_add_Flag(ByVal trs As Trassa, _
                                            ByVal pos As piket, ByVal vec As Integer, ByVal sloy As String, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal k As Double, ByRef HFl As Double) As Boolean
        Dim xx As Double = pos.x
        Dim yy As Double = pos.y
        ' All sizes scale with k. With k = 1 the pole is 0.18 tall (returned in HFl), and the
        ' cloth is 0.065 tall and 0.123 wide, with a 0.044 notch at height 0.1475.
        Dim hh As Double = 0.115 * k
        Dim hh2 As Double = 0.065 * k
        Dim llf As Double = 0.123 * k
        Dim oofs As Double = 0.044 * k
        HFl = hh + hh2
        Dim v As New piket(xx, yy)
        v.Add(New piket(xx, yy + hh + hh2))
        ' vec multiplies every horizontal offset, so its sign decides which side of the pole the
        ' flag points to.
        v.Add(New piket(xx + vec * llf, yy + hh + hh2))
        v.Add(New piket(xx + vec * llf, yy + hh + hh2))
        v.Add(New piket(xx + vec * llf - vec * oofs, yy + hh + hh2 / 2))
        v.Add(New piket(xx + vec * llf, yy + hh))
        v.Add(New piket(xx, yy + hh))
        ' The open polyline ends on the pole at height hh, not back at the base.
        ents.Add(acadnet_createImage_polyLine2d(v, False, False, sloy))
        Return True
    End Function
End Class
