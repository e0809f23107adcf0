' Builds a concrete thrust block for a horizontal pipe bend and packs it into a named block
' reference, and parses the bend-angle strings that such block names carry. comm_make_upor sizes a
' box from depth, pipe diameter and the summed angles, places it below the midpoint of the pipe
' axis polyline, and draws a trapezoid whose legs cut that axis. The piece of axis between the
' cuts is closed through the trapezoid base, extruded vertically, and then has the swept pipe and
' a wedge subtracted. Entities are added to the drawing only to obtain handles or IDs for sweeps
' and block building, and are deleted once the block exists. SborkaToUgol and SborkaToUgol2 read
' the "a+b" angle text written into the block name.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports milania.c_psm_functions

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel

Imports psm_ac.acad_function_net

Imports psm_ac.PanelCommands.Commander
Imports psm_ac.acad_function
Imports System.Math
Imports System

Namespace PanelCommands
Partial Public Class Commander


    ''' <summary>
    ''' povorot is passed by value and recomputed from the polyline below, so its incoming value is
    ''' not used. Both angles are summed to size the box, but each adds its own alpha to the
    ''' trapezoid width.
    ''' </summary>
    Public Sub comm_make_upor(BodyOtvod As Solid3d, h As Double, dTrb As Integer, ang As Integer, povorot As Double, pnt As Point3d, Rotv As Integer, pla As Polyline, ByVal sw As Integer, pInsert As Point3d, ByVal ang2 As Integer)

        Dim ad As Database = acadnet_document_GetDatabase()

        ' For example, 30 and 15 select the box as for a single 45° bend.
        Dim upang As Integer = ang + ang2

        Dim mat_upor_name As String = "Бетон серый"
        Dim lay_upor_name As String = "_PSM_UPOR_FOR_VCHSHG"
        Dim upor_col As Integer = 256

        ' Outer diameter is nominal plus two wall thicknesses, e.g. dTrb 100 and sw 5 give 110.
        Dim d_new_trub As Integer = dTrb + 2 * sw
        Dim upor_b As Point3d = _upor_select_Box(h, dTrb, upang)
        Dim scale As Integer = 10

        Dim Box_upor As Solid3d = New Solid3d
        Box_upor.ColorIndex = upor_col
        ' The returned Y becomes the length along X, X the width along Y, and Z the height. The
        ' width X is the dimension used to offset the insertion points below.
        Box_upor.CreateBox(upor_b.Y * scale, upor_b.X * scale, upor_b.Z * scale)
        ' Setting the material fails when the drawing lacks it, and the box is kept without it.
        Try
            Box_upor.Material = mat_upor_name
        Catch ex As Exception

        End Try

        ' This is the clearance of 200 plus the outer radius, e.g. 200 + 110/2 = 255. Storing it
        ' as Integer rounds a half value.
        Dim HH As Integer = 200 + d_new_trub / 2
        Dim p As Point3d = pla.GetPointAtDist(pla.Length / 2)


        Dim xMid As Double = p.X

        ' A vertical probe 10000 above and below pnt finds where the axis passes the midpoint's X.
        Dim lin_clash As New Line(New Point3d(xMid, pnt.Y + 10000, 0), New Point3d(xMid, pnt.Y - 10000, 0))

        ' The direction runs from the second vertex to the second-to-last, skipping the end
        ' vertices. Atan2 gives -180..180 degrees, e.g. equal dx and dy give 45.
        Dim p0 As Point2d = pla.GetPoint2dAt(1)
        Dim p1 As Point2d = pla.GetPoint2dAt(pla.NumberOfVertices - 2)

        Dim dx As Double = p1.X - p0.X
        Dim dy As Double = p1.Y - p0.Y
        povorot = 180 * Math.Atan2(dy, dx) / Math.PI

        Dim xx As psm_Kernel.Pikets = acadnet_primitive_Cross(pla, lin_clash)
        Dim dy_s As Double = 0
        Dim pikLevel As New psm_Kernel.piket(0, 0, Nothing, Nothing, Nothing, Nothing)
        ' With a crossing, the first one becomes the rotation centre and dy_s its height above
        ' pnt. Without one, rotation is about the origin with no offset.
        If xx IsNot Nothing Then
            pikLevel = (xx(0))
            dy_s = DirectCast(xx(0), psm_Kernel.psm_point2d).y - pnt.Y
        End If

        ' The point lies below axis level by half the scaled box width plus 200 plus the outer
        ' radius, e.g. width 50 scaled to 500 gives pnt.Y - 250 - 200 - 55 + dy_s.
        Dim pik_insert As New piket(xMid, pnt.Y - upor_b.X * scale / 2 - 200 - d_new_trub / 2 + dy_s, Nothing, Nothing, Nothing, Nothing)
        Dim ent As Entity = Box_upor
        acadnet_Primitive_move_3D_byEnt(ent, pik_insert)
        psm_out.acadnet_Primitive_Rotate_ByRefEnt(ent, povorot, pikLevel)

        Box_upor = ent
        Dim tmp_handle As String = ""
        ' tmp_handle lets the box be read back for the block and deleted at the end.
        acadnet_add_entity(Box_upor, tmp_handle, lay_upor_name)

        ' This is half the trapezoid base width; a second angle adds its own half.
        Dim cen_ang_t As Object = (((_upor_select_alpha(dTrb, ang) * scale) / 2))

        If ang2 <> 0 Then
            cen_ang_t += ((_upor_select_alpha(dTrb, ang2) * scale) / 2)
        End If

        ' Half the top width is scaled by Rotv/(Rotv+HH), so the legs meet Rotv beyond the top
        ' edge. For example, cen_ang_t 500, Rotv 1000 and d 110 give 1000*500/1255 ≈ 398.4.
        Dim cnt2 As Double = CDbl(Rotv * cen_ang_t / (Rotv + 200 + d_new_trub / 2))

        Dim pl_zag As New Polyline

        Dim pl_y0 As Double = 0
        Dim pl_x0 As Double = 0

        ' Each vertex is inserted at index 0, which reverses the order: 0 = (+cen_ang_t,0), 1 =
        ' (+cnt2,HH), 2 = (-cnt2,HH), 3 = (-cen_ang_t,0). Base corners are 0 and 3, top corners 1
        ' and 2.
        pl_zag.AddVertexAt(0, New Point2d(pl_x0 - cen_ang_t, pl_y0), 0, 0, 0)

        pl_y0 = pl_y0 + HH
        pl_zag.AddVertexAt(0, New Point2d(pl_x0 - cnt2, pl_y0), 0, 0, 0)
        pl_zag.AddVertexAt(0, New Point2d(pl_x0 + cnt2, pl_y0), 0, 0, 0)
        pl_y0 = pl_y0 - HH
        pl_zag.AddVertexAt(0, New Point2d(pl_x0 + cen_ang_t, pl_y0), 0, 0, 0)
        pl_zag.Closed = True

        ' Same X as the box, with Y raised by half the box width, i.e. pnt.Y - 200 - d/2 + dy_s.
        Dim pik_insert1 As New piket(xMid, pnt.Y - upor_b.X * scale / 2 - 200 - d_new_trub / 2 + upor_b.X * scale / 2 + dy_s, Nothing, Nothing, Nothing, Nothing)
        ent = pl_zag
        acadnet_Primitive_move_3D_byEnt(ent, pik_insert1)
        pl_zag = ent


        ent = pl_zag
        ' Rotating about the same centre as the box keeps the trapezoid aligned with it.
        psm_out.acadnet_Primitive_Rotate_ByRefEnt(ent, povorot, pikLevel)
        pl_zag = ent


        ' These are the two legs, base to top. Scaling by 10 lengthens them so they can reach the
        ' axis polyline beyond the top corners.
        Dim Line_v0 As New Line(pl_zag.GetPoint3dAt(0), pl_zag.GetPoint3dAt(1))
        Dim LIne_v1 As New Line(pl_zag.GetPoint3dAt(2), pl_zag.GetPoint3dAt(3))
        Line_v0.ColorIndex = 1
        LIne_v1.ColorIndex = 3
        ent = Line_v0
        psm_out.acadnet_Primitive_Scale_ByEnt_Ref(ent, 10)
        Line_v0 = ent
        ent = LIne_v1
        psm_out.acadnet_Primitive_Scale_ByEnt_Ref(ent, 10)
        LIne_v1 = ent

        ' The first crossing of each leg replaces its top corner. A leg that misses the axis keeps
        ' the top corner as its cut point.
        Dim inters(0) As Intersect
        Dim x0 As psm_Kernel.Pikets = acadnet_primitive_Cross_2(Line_v0, pla, inters)
        Dim x1 As psm_Kernel.Pikets = acadnet_primitive_Cross_2(LIne_v1, pla, inters)

        Dim points_podr_upor1 As Point3d = pl_zag.GetPoint3dAt(1)
        Dim points_podr_upor2 As Point3d = pl_zag.GetPoint3dAt(2)

        If x0 IsNot Nothing Then
            points_podr_upor1 = New Point3d(DirectCast(x0(0), psm_Kernel.psm_point2d).x, DirectCast(x0(0), psm_Kernel.psm_point2d).y, 0)
        End If

        If x1 IsNot Nothing Then
            points_podr_upor2 = New Point3d(DirectCast(x1(0), psm_Kernel.psm_point2d).x, DirectCast(x1(0), psm_Kernel.psm_point2d).y, 0)
        End If
        ' The cut points go to the cutting call in this order: corner-2 side first, then corner-1
        ' side.
        Dim u_pnts As Point3dCollection = New Point3dCollection({points_podr_upor2, points_podr_upor1})

        Dim tmp_handle22 As String = ""

        Dim pokr_podr_upor As Object = Nothing
        Dim pokr_podr_upor_id As ObjectId = Nothing


        Try
            ' The segmented copy serves only as a fallback sweep path; a failure here leaves it
            ' Nothing.
            pokr_podr_upor = acadnet_polyline_make_sigmentsPL(pla, False, 10)

        Catch ex As Exception
        End Try

        Dim tmp_handle2 As String = ""
        ' pla is added to the database to get an ObjectId for the pipe sweep path. It is then
        ' reread by handle so cutting and later calls use the database-resident object.
        Dim pl_clash_id As ObjectId = acadnet_add_entity(pla, tmp_handle2, "")
        pla = acadnet_Primitive_GetByHandle(tmp_handle2, ad)


        ' Piece 1 of pla cut at the two leg points is closed through base corners 0 and 3 to form
        ' the support outline. A cut that gives no second piece leaves it Nothing.
        Dim pl_clash0 As Polyline = acadnet_polyline_podrezka(pla, u_pnts).Cast(Of DBObject)().ElementAtOrDefault(1)

        If pl_clash0 IsNot Nothing Then
            pl_clash0.ColorIndex = 1
            ' Appending base corner 0 and then 3 closes the piece through the trapezoid base.
            pl_clash0.AddVertexAt(pl_clash0.NumberOfVertices, pl_zag.GetPoint2dAt(0), 0, 0, 0)
            pl_clash0.AddVertexAt(pl_clash0.NumberOfVertices, pl_zag.GetPoint2dAt(3), 0, 0, 0)
            pl_clash0.Closed = True
            pl_clash0.LineWeight = LineWeight.LineWeight040

            ' Only the highest-index nonzero bulge is cleared, straightening the arc nearest the
            ' appended corners; earlier arcs stay.
            For i = pl_clash0.NumberOfVertices - 1 To 0 Step -1
                If pl_clash0.GetBulgeAt(i) <> 0 Then
                    pl_clash0.SetBulgeAt(i, 0)
                    Exit For
                End If
            Next
            ' These are the distances from each leg's cut point to its base corner. The longer
            ' one, plus 20, sets the wedge length.
            Dim d1 As Double = Sqrt((points_podr_upor1.X - pl_zag.GetPoint3dAt(0).X) * (points_podr_upor1.X - pl_zag.GetPoint3dAt(0).X) +
                                                 (points_podr_upor1.Y - pl_zag.GetPoint3dAt(0).Y) * (points_podr_upor1.Y - pl_zag.GetPoint3dAt(0).Y))

            Dim d2 As Double = Sqrt((points_podr_upor2.X - pl_zag.GetPoint3dAt(3).X) * (points_podr_upor2.X - pl_zag.GetPoint3dAt(3).X) +
                                                 (points_podr_upor2.Y - pl_zag.GetPoint3dAt(3).Y) * (points_podr_upor2.Y - pl_zag.GetPoint3dAt(3).Y))
            Dim drr As Double = Math.Max(d1, d2)


            Dim tmp_hh0 As String = ""
            Dim pl_clash_id0 As ObjectId = acadnet_add_entity(pl_clash0, tmp_hh0, "")

            Dim WEDGE As New Solid3d()
            ' Wedge width is three times the half base width, i.e. 1.5 times the full base.
            WEDGE.CreateWedge(drr + 20, 3 * cen_ang_t, -50)
            ent = WEDGE

            psm_out.acadnet_Primitive_Rotate_ByRefEnt(ent, povorot - 90, New piket(0, 0, Nothing, Nothing, Nothing, Nothing))
            WEDGE = ent

            ent = WEDGE
            acadnet_Primitive_move_3D_byEnt(ent, New piket(0, HH / 2, Nothing, Nothing, Nothing, Nothing), (d_new_trub + 50) / 2)
            WEDGE = ent

            ent = WEDGE
            acadnet_Primitive_move_3D_byEnt(ent, pik_insert1)
            WEDGE = ent

            Dim SweepB As Solid3d = Nothing

            Try
                ' The vertical path at pnt runs from 50 above the outer radius to minus the
                ' radius, e.g. z +105 to -55 for d 110. Sweeping the outline along it gives the
                ' block body, and Finally removes the path whether or not the sweep succeeds.
                Dim peregib_line As New Line(New Point3d(pnt.X, pnt.Y, (d_new_trub / 2) + 50), New Point3d(pnt.X, pnt.Y, -d_new_trub / 2))
                Dim tmph As String = ""
                Dim pathPl As ObjectId = acadnet_add_entity(peregib_line, tmph, "")
                Try
                    SweepB = milania.c_psm_functions.Solid_Sweep(pl_clash_id0, pathPl, Nothing, ad, False, 0, Nothing, Nothing, 0, 0)
                Finally
                    acadnet_Primitive_Delete_ByID(pathPl, ad)
                End Try
                Dim cir_Sweep As New Circle()
                ' Swept along the axis, a circle 3 smaller than the outer diameter forms the pipe
                ' body cut out of the block.
                cir_Sweep.Diameter = d_new_trub - 3
                Dim tmpR As String = ""
                Dim ID_CIR_UPOR As ObjectId = acadnet_add_entity(cir_Sweep, tmpR, "")
                Dim tmp_sweep1 As Object = Nothing

                Try
                    ' If sweeping along pla fails, the sweep is retried along the segmented copy.
                    ' A second failure leaves tmp_sweep1 Nothing.
                    tmp_sweep1 = milania.c_psm_functions.Solid_Sweep(ID_CIR_UPOR, pl_clash_id, Nothing, ad, False, 0, Nothing, Nothing, 0, 0)
                Catch
                    Try
                        pokr_podr_upor_id = acadnet_add_entity(pokr_podr_upor, tmp_handle22, "")
                        tmp_sweep1 = milania.c_psm_functions.Solid_Sweep(ID_CIR_UPOR, pokr_podr_upor_id, Nothing, ad, False, 0, Nothing, Nothing, 0, 0)
                    Catch
                    End Try
                End Try

                acadnet_Primitive_Delete_ByID(ID_CIR_UPOR, ad)

                If tmp_sweep1 IsNot Nothing Then

                    Try
                        ' Uniting with the bend body makes the fitting part of the cutout. A union
                        ' failure is reported, but subtraction still proceeds.
                        If BodyOtvod IsNot Nothing Then tmp_sweep1.BooleanOperation(BooleanOperationType.BoolUnite, BodyOtvod)
                    Catch ex As Exception
                        MsgBox("UNION = " + ex.Message)
                    End Try

                    ' Without a pipe body both subtractions are skipped, leaving SweepB uncut.
                    SweepB.BooleanOperation(BooleanOperationType.BoolSubtract, tmp_sweep1)
                    SweepB.BooleanOperation(BooleanOperationType.BoolSubtract, WEDGE)
                    SweepB.ColorIndex = upor_col
                End If
            Catch ex As Exception
                ' SweepB may already exist when an error is shown here, and it is still placed
                ' below.
                MsgBox("Ошибка моделирования " + ex.Message)
            End Try


            If SweepB Is Nothing = False Then


                Try
                    SweepB.Material = mat_upor_name
                Catch ex As Exception
                End Try
                Dim tmpx As String = ""
                acadnet_add_entity(SweepB, tmpx, "")
                acadnet_primitive_SetLayer(tmpx, lay_upor_name)

                ' The box and body are read back by handle and become the block contents.
                Dim lst_blk_upor As New List(Of Entity)
                Dim bz As Entity = acadnet_Primitive_GetByHandle(tmp_handle, ad)
                Dim truba_upor As Entity = acadnet_Primitive_GetByHandle(tmpx, ad)
                lst_blk_upor.Add(bz)
                lst_blk_upor.Add(truba_upor)
                ' The angle text becomes "30+15" for two angles or "45+00" for one; SborkaToUgol
                ' reads it back.
                Dim usb As String = ang.ToString
                If ang2 <> 0 Then
                    usb = usb & "+" & ang2
                Else
                    usb = usb + "+00"
                End If

                Dim blk_name_tobl As String = "_ИКП__УПОР_ГОРИЗ_ВЧШГ__Д_" & dTrb & "_УГОЛ_" & usb & "_ГЛУБИНА_" & h.ToString

                Dim ref_Ent As acad_ImageDataPrimitive = CreateBlock_REF(blk_name_tobl, lst_blk_upor, "", 256, 1, ad, pInsert)

                If ref_Ent IsNot Nothing Then
                    Dim tmp_ref_h As String = ""
                    acadnet_add_entity(ref_Ent.Ent, tmp_ref_h, lay_upor_name)
                End If

                ' The loose box and body are removed once the block holds them.
                acadnet_Primitive_Delete(tmp_handle)
                acadnet_Primitive_Delete(tmpx)
            End If

            ' This removes the database copy of pla, the fallback path and the outline; the
            ' fallback ID stays Nothing when the retry never ran.
            acadnet_Primitive_Delete_ByID(pl_clash_id, ad)

            acadnet_Primitive_Delete_ByID(pokr_podr_upor_id, ad)
            acadnet_Primitive_Delete_ByID(pl_clash_id0, ad)
        Else
            ' Without an outline piece no block is built; only the box and the added pla are
            ' removed.
            acadnet_Primitive_Delete(tmp_handle)
            acadnet_Primitive_Delete_ByID(pl_clash_id, ad)
        End If

    End Sub

    ''' <summary>
    ''' Sums the angle parts, e.g. "30+15" gives 45, while "45+00" and "45" both give 45. Only the
    ''' first two split parts are read, and CInt throws on non-numeric text.
    ''' </summary>
    Public Function SborkaToUgol(ByVal sborka As String) As Integer
        If sborka.IndexOf("+") <> -1 Then
            Dim x() As String = sborka.Split("+")
            Dim retz As Integer = 0
            retz = CInt(x(0)) + CInt(x(1))
            Return retz
        Else
            Return CInt(sborka)
        End If
    End Function

    ''' <summary>
    ''' Returns the parts separately with trimming, e.g. "30 + 15" gives 30 and 15. Text without a
    ''' plus sets u1 to the angle and u2 to 0.
    ''' </summary>
    Public Sub SborkaToUgol2(ByVal sborka As String, ByRef u1 As Integer, ByRef u2 As Integer)
        If sborka.IndexOf("+") <> -1 Then
            Dim x() As String = sborka.Split("+")
            u1 = CInt(x(0).Trim)
            u2 = CInt(x(1).Trim)
            Return
        Else
            u1 = CInt(sborka.Trim)
            u2 = 0
        End If
    End Sub

End Class
End Namespace
