' Builds a vertical 3D solid from a closed polyline contour by sweeping it along a temporary
' vertical line, then moves the solid back over the contour and puts it on a layer. The contour's
' colour and hSrez choose the variant. Colour 4 is refused. Any nonzero hSrez gives a body cut by
' one wedge. Colour 1 with hSrez zero gives a ramp-zone body cut by two opposite wedges.
' Everything else gives a plain wall. For the cut variants the contour is turned so its first edge
' lies along an axis, and it is turned back before returning, including when the sweep fails.
Imports System
Imports obmevel.psm_knl
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports obmevel.psm_intf
Imports psm_ac.psm_out

Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Returns True when a solid was added and False when the input is refused or the sweep fails;
    ''' Rost is the body height.
    ''' </summary>
    Public Function COMM_VERTICAL_STENA(prof As Teigha.DatabaseServices.Entity, Rost As Double, hSrez As Double)

        If Rost = 0 Then
            MsgBox("Высота тела не может быть равна нулю")

            Return False
        End If
        Dim prf As String = ""
        ' Both branches leave prf holding the contour's handle, which later lookups, rotations and
        ' the sweep rely on.
        If prof Is Nothing Then


            If acadnet_Primitive_GetUserEnt(prf, "Укажите контур лестницы") = False Then Return False
            prof = acadnet_Primitive_GetByHandle(prf)
        Else
            prf = prof.Handle.ToString
        End If


        ' Implicit conversion: any entity that is not a polyline makes this assignment throw.
        Dim pr As Teigha.DatabaseServices.Polyline = prof
        If pr.ColorIndex = 4 Then Return False


        ' A zero area leaves no region to sweep.
        If pr.Area = 0 Then
            Return False
        End If

        ' Taken before any rotation, these extents are the target the finished solid is moved
        ' onto.
        Dim shp_ext As piket
        shp_ext = acadnet_Primitive_GetExtents_ByID_or_Ent(prof.ObjectId, False, prof)

        Dim ins As New Point3d(0, 0, 0)
        Dim ins_top As New Point3d(0, 0, Rost)
        Dim dBias As Double = 0
        ' Colour 1 with a zero hSrez centres the path on zero and stretches it by dBias. Example: Rost 3 becomes
        ' 2.8, and the path runs from -1.6 to 1.6, a length of 3.2.
        If pr.ColorIndex = 1 And hSrez = 0 Then


            dBias = 0.2
            Rost = Rost - dBias

            ins = New Point3d(0, 0, -Rost / 2 - dBias)
            ins_top = New Point3d(0, 0, Rost / 2 + dBias)
        End If
        ' The colour-1 block above runs only with hSrez zero, so here Rost stays whole and dBias
        ' holds hSrez.
        If hSrez <> 0 Then
            dBias = hSrez
        End If
        Dim line As New Teigha.DatabaseServices.Line(ins, ins_top)
        Dim ln_handl As String = ""
        Dim ln_id As ObjectId = acadnet_add_entity(line, ln_handl)


        ' Looked up only to pass its Database to the sweep.
        Dim uc As Teigha.DatabaseServices.Curve = acadnet_Primitive_GetByHandle(prf)

        Dim shp_insert As New piket(pr.GetPoint2dAt(0).X, pr.GetPoint2dAt(0).Y)

        shp_insert.Add(New piket(pr.GetPoint2dAt(1).X, pr.GetPoint2dAt(1).Y))
        ' Direction between the first two vertices, kept in degrees as ff. Turning by -ff aligns
        ' that edge with an axis, so wedges sized from axis-aligned extents fit the solid.
        Dim Angle As Double = Math.Atan2(shp_insert.base.y - shp_insert.y, shp_insert.base.x - shp_insert.x)

        Dim ff As Double = (180 * Angle / Math.PI)
        If pr.ColorIndex = 1 Or hSrez <> 0 Then
            acadnet_Primitive_Rotate(prf, -ff, shp_insert)
        End If

        ' A failed sweep throws; swp then stays Nothing and is undone below.
        Dim swp As Solid3d = Nothing
        Try
            swp = milania.c_psm_functions.Solid_Sweep(prof.ObjectId, ln_id, Nothing, uc.Database, False, 0, Nothing, Nothing)
        Catch ex As Exception
        End Try

        If swp Is Nothing Then
            acadnet_Primitive_Delete(ln_handl)
            If pr.ColorIndex = 1 Or hSrez <> 0 Then
                acadnet_Primitive_Rotate(prf, ff, shp_insert)
            End If
            Return False
        End If
        Dim shp As String = ""
        Dim shp_ext1 As piket
        ' Read while the solid is still aligned; dx and dy size the wedges, and the plain wall
        ' uses these extents as its offset.
        shp_ext1 = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, swp)
        acadnet_Primitive_Delete(ln_handl)
        If hSrez <> 0 Then
            Dim wedg As New Solid3d
            Dim dx As Double = Math.Abs(shp_ext1.x - shp_ext1.base.x)
            Dim dy As Double = Math.Abs(shp_ext1.y - shp_ext1.base.y)


            wedg.CreateWedge(dy, dx, -dBias)
            psm_out.acadnet_Primitive_Rotate_ByRefEnt(wedg, -90, New piket(0, 0))
            Dim wext As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, wedg)
            Dim swp_ext2 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, swp)
            Dim mvct As piket = New piket(swp_ext2.x - wext.x, swp_ext2.y - wext.y)
            ' The wedge's extents are matched to the solid's, then it is raised; with Rost 3 and
            ' hSrez 0.5 it goes up 2.75.
            acadnet_Primitive_move_3D_byEnt(wedg, mvct, Rost - dBias + dBias / 2)

            swp.BooleanOperation(Teigha.DatabaseServices.BooleanOperationType.BoolSubtract, wedg)
            wedg.Dispose()

            ' The path stood at the origin, so the solid turns by ff about the origin, then shifts
            ' so its extents meet those taken from the contour.
            acadnet_Primitive_Rotate(prf, ff, shp_insert)
            psm_out.acadnet_Primitive_Rotate_ByRefEnt(swp, ff, New piket(0, 0))
            Dim extr3 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, swp)
            Dim mvct2 As New piket(shp_ext.x - extr3.x, shp_ext.y - extr3.y)
            acadnet_Primitive_move_3D_byEnt(swp, mvct2, pr.Elevation - Rost)
            acadnet_add_entity(swp, shp)
            acadnet_primitive_SetLayer(shp, "_bim_stena_uklon")
            Return True

        End If
        If pr.ColorIndex = 1 Then
            Dim wedg As New Solid3d
            Dim wedg2 As New Solid3d
            Dim dx As Double = Math.Abs(shp_ext1.x - shp_ext1.base.x)
            Dim dy As Double = Math.Abs(shp_ext1.y - shp_ext1.base.y)


            ' Each wedge is Rost + dBias high, 3.0 for Rost 3, and they are rotated +90 and -90 to
            ' lie opposite each other.
            wedg2.CreateWedge(dy, dx, Rost + dBias)


            wedg.CreateWedge(dy, dx, -Rost - dBias)

            psm_out.acadnet_Primitive_Rotate_ByRefEnt(wedg2, 90, New piket(0, 0))
            psm_out.acadnet_Primitive_Rotate_ByRefEnt(wedg, -90, New piket(0, 0))
            Dim wext As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, wedg2)
            Dim wext2 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, wedg)
            Dim swp_ext2 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, swp)
            Dim mvct As piket = New piket(swp_ext2.x - wext.x, swp_ext2.y - wext.y)
            Dim mvct2 As piket = New piket(swp_ext2.x - wext2.x, swp_ext2.y - wext2.y)
            ' Offsets of half dBias in opposite directions, -0.1 and +0.1 for dBias 0.2.
            acadnet_Primitive_move_3D_byEnt(wedg2, mvct, -dBias / 2)
            acadnet_Primitive_move_3D_byEnt(wedg, mvct2, +dBias / 2)
            swp.BooleanOperation(Teigha.DatabaseServices.BooleanOperationType.BoolSubtract, wedg2)
            swp.BooleanOperation(Teigha.DatabaseServices.BooleanOperationType.BoolSubtract, wedg)
            wedg2.Dispose()
            wedg.Dispose()

            acadnet_Primitive_Rotate(prf, ff, shp_insert)
            psm_out.acadnet_Primitive_Rotate_ByRefEnt(swp, ff, New piket(0, 0))
            Dim extr3 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, True, swp)
            Dim mvct22 As piket = New piket(shp_ext.x - extr3.x, shp_ext.y - extr3.y)

            ' Elevation 10 with Rost 2.8 and dBias 0.2 gives 10 - 1.4 - 0.2 = 8.4.
            acadnet_Primitive_move_3D_byEnt(swp, mvct22, pr.Elevation - Rost / 2 - dBias)
            acadnet_add_entity(swp, shp)
            acadnet_primitive_SetLayer(shp, "_bim_pandus_zone_uklon")
            Return True
        End If
        ' The plain wall is added first and then moved by its handle, with Z shift Elevation -
        ' Rost, 7 for elevation 10 and Rost 3, and it keeps the contour's colour.
        acadnet_add_entity(swp, shp)

        Dim mvct1 As piket = New piket(shp_ext.x - shp_ext1.x, shp_ext.y - shp_ext1.y)
        acadnet_Primitive_move_3D(shp, mvct1, pr.Elevation - Rost)
        acadnet_Primitive_SetColor(shp, pr.ColorIndex)
        acadnet_primitive_SetLayer(shp, "_bim_stena")
        Return True


    End Function

End Class
End Namespace
