' Builds a drawing library of bent pipe solids for five bend angles and seven diameters, then
' builds two-piece combinations of them and passes the matching entities to a block-array routine.
' For each angle and diameter, a three-point centreline is filleted and two circles are swept
' along it. Rings revolved from a closed profile are united onto both ends, and a named frame is
' drawn around the result. When WithAdd is set, a copy carrying only the end ring is turned and
' shifted to continue from the body's end, and these copies feed the combination pass. Handles,
' ObjectIds and anchor points are kept in per-angle lists indexed by diameter, so every list of a
' row must share one order.
Imports psm_ac.psm_loader
Imports obmevel.psm_knl.psm_Kernel
Imports psm_intf
Imports milania
Imports milania.c_psm_functions
Imports obmevel.psm_atm.psm_Atm_static
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d, Point2d = Autodesk.AutoCAD.Geometry.Point2d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_atm

Namespace PanelCommands
    Partial Public Class Commander

        ''' <summary>
        ''' When WithAdd is False the continuation lists stay empty, so the combination and cleanup
        ''' loops below run zero times for every pair.
        ''' </summary>
        Public Sub COMM_OTVOD(ByVal WithAdd As Boolean)
            Dim desH As String
            Dim desH_14 As String = ""
            Dim Layer_Otvod As String = "_ИКП_тело_отвода"
            ' Degree values matching the first four Steps rows (180/18 = 10, 180/12 = 15, 180/6 =
            ' 30, 180/4 = 45), so Radius(k) and row k of the bend lists describe the same angle.
            Dim Radius() As Integer = {10, 15, 30, 45}
            ' Each entry divides π to give the bend angle: 18, 12, 6, 4 and 2 give 10°, 15°, 30°,
            ' 45° and 90°; PRad indexes this array, otvod_L and otvod_By alike.
            Dim Steps() As Integer = {18, 12, 6, 4, 2}
            ' D and the per-diameter arrays below are parallel by index PD, each with seven
            ' entries.
            Dim D() As Integer = {300, 400, 500, 600, 700, 800, 900}
            Dim shaft() As Integer = {40, 50, 50, 60, 60, 60, 70}
            Dim draft() As Integer = {15, 17, 19, 21, 24, 26, 28}
            Dim D_vch() As Integer = {400, 500, 604, 713, 824, 943, 1052}
            Dim L_vch() As Integer = {110, 110, 120, 120, 150, 160, 175}
            Dim L_et_18() As Integer = {205, 276, 354, 386, 425, 504, 536}
            Dim V_et_18() As Integer = {2340, 3150, 4050, 4410, 4860, 5750, 6120}
            Dim L_et_12() As Integer = {206, 277, 356, 388, 428, 507, 539}
            Dim V_et_12() As Integer = {1560, 2100, 2700, 2940, 3240, 3840, 4080}
            Dim L_et_6() As Integer = {209, 281, 362, 394, 434, 515, 547}
            Dim V_et_6() As Integer = {780, 1050, 1350, 1470, 1620, 1920, 2040}
            Dim L_et_4() As Integer = {215, 290, 373, 406, 447, 530, 563}
            Dim V_et_4() As Integer = {520, 700, 900, 980, 1080, 1280, 1360}
            Dim L_et_2() As Integer = {550, 625, 700, 850, 900, 1000, 1100}
            Dim V_et_2() As Integer = {450, 600, 550, 660, 720, 820, 900}
            ' Jagged tables indexed (angle row)(diameter): otvod_L adds to shaft for the leg
            ' length, and otvod_By is the second argument given to FilletAll for the sweep path.
            Dim otvod_L()() As Integer = {L_et_18, L_et_12, L_et_6, L_et_4, L_et_2}
            Dim otvod_By()() As Integer = {V_et_18, V_et_12, V_et_6, V_et_4, V_et_2}

            ' piket_x_y is the column X for the current angle (advances 5000 per row); piket_x_h
            ' is the stacking Y within a column (reset per row).
            Dim piket_x_y As Integer = 0
            Dim piket_x_h As Integer = 0

            Dim db As Database = acad_function_net.acadnet_document_GetDatabase

            Dim color_shaft As Integer
            Dim color_Otvod As Integer
            Dim color_44 As Integer
            Dim half_w As Double
            Dim half_h As Double

            color_shaft = 0
            color_Otvod = 5
            color_44 = 4



            ' One inner list per angle row, indexed by diameter: by holds full-body handles, ae
            ' continuation-copy handles, list_obj_otvod the sweep paths (from temp_obj_38),
            ' list_obj_otvod_38 the continuation paths (from temp_obj_otvod), and the piket list
            ' the anchor points.
            Dim list_obj_otvod_by As New List(Of List(Of String))
            Dim list_obj_otvod_ae As New List(Of List(Of String))
            Dim list_obj_otvod As New List(Of List(Of ObjectId))
            Dim list_obj_otvod_38 As New List(Of List(Of ObjectId))
            Dim list_otvod_38_piket As New List(Of List(Of piket))


            For PRad = 0 To Steps.Length - 1
                Dim temp_obj_otvod_by As New List(Of String)
                Dim temp_obj_otvod_ae As New List(Of String)
                Dim temp_obj_38 As New List(Of ObjectId)
                Dim temp_obj_otvod_38_piket As New List(Of piket)
                Dim temp_obj_otvod As New List(Of ObjectId)

                For PD = 0 To D.Length - 1

                    ' D is even, so the Integer half is exact, e.g. 300 gives 150.
                    Dim D_38 As Integer = D(PD) / 2
                    Dim ugol_convert As Double = Math.PI / Steps(PRad)
                    Dim shaif_plus_A_38 As Integer = otvod_L(PRad)(PD) + shaft(PD)

                    ' Worked case, 10° row, D = 300: shaft 40 and L 205 put Pie_1 245 right of
                    ' Pie_0 and Pie_0_38 120 left of it; vector_b = 245, vector_2 = 365, so Pie_2
                    ' ≈ Pie_1 + (241.3, 42.5).
                    Dim Pie_0_38 As New Point2d(piket_x_y - 3 * shaft(PD), piket_x_h)
                    Dim Pie_0 As New Point2d(piket_x_y, piket_x_h)
                    Dim Pie_1 As New Point2d(piket_x_y + shaif_plus_A_38, piket_x_h)
                    Dim vector_b As Double = Pie_0.GetDistanceTo(Pie_1)
                    Dim vector_2 As Double = Pie_0_38.GetDistanceTo(Pie_1)
                    Dim Pie_2 As New Point2d(Pie_1.X + vector_b * Math.Cos(ugol_convert), Pie_1.Y + vector_b * Math.Sin(ugol_convert))
                    Dim Pie_3 As New Point2d(Pie_1.X + vector_2 * Math.Cos(ugol_convert), Pie_1.Y + vector_2 * Math.Sin(ugol_convert))

                    Dim Pline As New Polyline
                    Pline.AddVertexAt(0, Pie_0, 0, 0, 0)
                    Pline.AddVertexAt(1, Pie_1, 0, 0, 0)
                    Pline.AddVertexAt(2, Pie_2, 0, 0, 0)

                    ' Same three points as Pline; after filleting with the table value this
                    ' becomes the sweep path.
                    Dim razrez_LineBy As New Polyline
                    razrez_LineBy.AddVertexAt(0, Pie_0, 0, 0, 0)
                    razrez_LineBy.AddVertexAt(1, Pie_1, 0, 0, 0)
                    razrez_LineBy.AddVertexAt(2, Pie_2, 0, 0, 0)
                    razrez_LineBy.ColorIndex = color_44

                    Dim razrez_LineOtm As New Polyline
                    razrez_LineOtm.AddVertexAt(0, Pie_2, 0, 0, 0)
                    razrez_LineOtm.AddVertexAt(1, Pie_3, 0, 0, 0)

                    Dim Circule As ObjectId
                    ' Inner circle of radius D/2 and outer of D/2 + draft (150 and 165 for D =
                    ' 300), placed at the column origin; both are swept and then deleted at the
                    ' end of the iteration.
                    Circule = acadnet_add_Circle(New piket(piket_x_y, piket_x_h, Nothing, Nothing, Nothing, Nothing, "", False), D_38, "")

                    Dim Circule_otmetka As ObjectId
                    Circule_otmetka = acadnet_add_Circle(New piket(piket_x_y, piket_x_h, Nothing, Nothing, Nothing, Nothing, "", False), D_38 + draft(PD), "")

                    acadnet_Primitive_SetColorByID(Circule, 5)
                    acadnet_Primitive_SetColorByID(Circule_otmetka, 5)

                    Dim ID_razresnaya_ENT As ObjectId
                    ' Straight segment Pie_0 to Pie_1, used as the axis for revolving the ring
                    ' profile.
                    Dim razrzeznaya22 As New Polyline
                    razrzeznaya22.AddVertexAt(0, Pie_0, 0, 0, 0)
                    razrzeznaya22.AddVertexAt(1, Pie_1, 0, 0, 0)

                    ' The later move, rotate and lookup calls use this handle right after each
                    ' add, so the code relies on every add call leaving it set to the entity just
                    ' added; reordering those calls changes which entity is moved.
                    Dim Handle_razrezenaya As String = ""

                    ID_razresnaya_ENT = acadnet_add_entity(razrzeznaya22, Handle_razrezenaya, "")

                    Dim profil_xomyt As New Polyline

                    Dim temp_d_txt_y = piket_x_h + D_38
                    ' The profile splits L_vch along the axis into 1/7, 3/7 and 3/7; for D = 300,
                    ' 110 gives 16, 47 and 47 after Integer rounding, summing back to 110.
                    Dim temp_txt_h_1 As Integer = L_vch(PD) / 7
                    Dim temp_txt_h_12 As Integer = 3 * L_vch(PD) / 7
                    Dim temp_txt_h_13 As Integer = 3 * L_vch(PD) / 7

                    Dim temp_txt_h_2 As Integer = (1 * L_vch(PD) / 14)
                    Dim temp_txt_h_3 As Integer = (5 * L_vch(PD) / 14)
                    Dim temp_txt_h_4 As Integer = (4 * L_vch(PD) / 14)
                    Dim temp_txt_h_5 As Integer = (2 * L_vch(PD) / 7)

                    ' Radial step budget (D_vch − D)/2; for D = 300 this is 50, giving steps of
                    ' 12, 25 and 12, since VB rounds 12.5 to the even 12.
                    Dim temp_d_txt_x As Integer = (D_vch(PD) - D(PD)) / 2

                    Dim temp_txt_x_1 As Integer = (temp_d_txt_x / 4)
                    Dim temp_txt_x_2 As Integer = (temp_d_txt_x / 2)
                    Dim temp_txt_x_3 As Integer = (temp_d_txt_x / 4)

                    Dim temp_txt_x_4 As Integer = (temp_d_txt_x / 2)
                    Dim temp_txt_x_5 As Integer = (temp_d_txt_x / 3)
                    Dim temp_txt_x_6 As Integer = (temp_d_txt_x / 6)


                    ' Every vertex is inserted at index 0, so the stored order is the reverse of
                    ' these statements; the closed outline sits above the axis at y = h + D/2 and
                    ' extends left from piket_x_y.
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y, temp_d_txt_y), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y, temp_d_txt_y + draft(PD)), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1, temp_d_txt_y + draft(PD) + temp_txt_x_1), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_12, temp_d_txt_y + draft(PD) + temp_txt_x_1 + temp_txt_x_2), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_12 - temp_txt_h_13, temp_d_txt_y + draft(PD) + temp_txt_x_1 + temp_txt_x_2 + temp_txt_x_3), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_12 - temp_txt_h_13, temp_d_txt_y + draft(PD)), 0, 0, 0)
                    ' temp_txt_h_12 and temp_txt_h_13 are equal, so this X is piket_x_y − L_vch +
                    ' temp_txt_h_2 (−102 for D = 300).
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_13 - temp_txt_h_13 + temp_txt_h_2, temp_d_txt_y + draft(PD)), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_13 - temp_txt_h_13 + temp_txt_h_2, temp_d_txt_y + draft(PD) + temp_txt_x_1), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_13 - temp_txt_h_13 + temp_txt_h_2 + temp_txt_h_3, temp_d_txt_y + draft(PD) + temp_txt_x_1), 0, 0, 0)
                    profil_xomyt.AddVertexAt(0, New Point2d(piket_x_y - temp_txt_h_1 - temp_txt_h_13 - temp_txt_h_13 + temp_txt_h_2 + temp_txt_h_3 + temp_txt_h_4, temp_d_txt_y), 0, 0, 0)
                    profil_xomyt.Closed = True
                    profil_xomyt.ColorIndex = color_Otvod
                    Dim profil_xomyt_ID As ObjectId = acadnet_add_entity(profil_xomyt, Handle_razrezenaya, "")


                    ' Shifts the profile 3·shaft left, so its right edge sits at Pie_0_38.X, the
                    ' pivot later used for the second ring.
                    acadnet_Primitive_move(Handle_razrezenaya, New piket((-3 * (shaft(PD))), 0, Nothing, Nothing, Nothing, Nothing, "", False), db)

                    ' Each ring is two revolves, one sweeping ang_1 from 0 and one sweeping ang_2
                    ' from π, united into one solid.
                    Dim ang_1 As Double = (Math.PI / 180) * 180
                    Dim ang_start_1 As Double = 0
                    Dim ang_2 As Double = 0 + (Math.PI / 180) * 360
                    Dim ang_start_2 As Double = 0 + (Math.PI / 180) * 180

                    Dim temp_xomyt_1 As Entity
                    Dim temp_xomyt_2 As Entity

                    temp_xomyt_1 = RevolveAroundAxis(profil_xomyt_ID, ID_razresnaya_ENT, Nothing, db, ang_1, ang_start_1, color_shaft)
                    temp_xomyt_2 = RevolveAroundAxis(profil_xomyt_ID, ID_razresnaya_ENT, Nothing, db, ang_2, ang_start_2, color_shaft)
                    temp_xomyt_1.ColorIndex = color_Otvod
                    CType(temp_xomyt_1, Solid3d).BooleanOperation(BooleanOperationType.BoolUnite, CType(temp_xomyt_2, Solid3d))

                    ' After this add the handle names ring 1; it is fetched and moved 3·shaft
                    ' right, undoing the profile shift so the ring sits at Pie_0.
                    acadnet_add_entity(temp_xomyt_1, Handle_razrezenaya, Layer_Otvod)
                    Dim temp_xomyt1 As Entity = acadnet_Primitive_GetByHandle(Handle_razrezenaya, Nothing, False)
                    acadnet_Primitive_move(Handle_razrezenaya, New piket((3 * (shaft(PD))), 0, Nothing, Nothing, Nothing, Nothing, "", False), db)

                    Dim temp_xomyt_3 As Entity
                    Dim temp_xomyt_4 As Entity

                    ' The profile is still at its shifted place, so ring 2 is built where ring 1
                    ' was before its move.
                    temp_xomyt_3 = RevolveAroundAxis(profil_xomyt_ID, ID_razresnaya_ENT, Nothing, db, ang_1, ang_start_1, color_shaft)
                    temp_xomyt_4 = RevolveAroundAxis(profil_xomyt_ID, ID_razresnaya_ENT, Nothing, db, ang_2, ang_start_2, color_shaft)
                    CType(temp_xomyt_3, Solid3d).BooleanOperation(BooleanOperationType.BoolUnite, CType(temp_xomyt_4, Solid3d))
                    temp_xomyt_3.ColorIndex = color_Otvod

                    acadnet_add_entity(temp_xomyt_3, Handle_razrezenaya, Layer_Otvod)


                    ' Integer degrees of the bend angle (10, 15, 30, 45 or 90); rotating about
                    ' Pie_0_38 and then moving by Pie_2 − Pie_0_38 puts the pivot on Pie_2 with
                    ' the ring turned to the second leg.
                    Dim Rotate As Integer = (ugol_convert * 180) / Math.PI
                    acadnet_Primitive_Rotate_3D(Handle_razrezenaya, Rotate, New Vector3d(0, 0, 1), New piket(Pie_0_38.X, Pie_0_38.Y, Nothing, Nothing, Nothing, Nothing, "", False))


                    ' Fetched before the move; it is cloned into the unions below and deleted by
                    ' its ObjectId later.
                    Dim temp_ent_razrez As Entity = acadnet_Primitive_GetByHandle(Handle_razrezenaya, Nothing, False)
                    Dim x_ent_razrez As Double = Pie_2.X - Pie_0_38.X
                    Dim y_ent_razrez As Double = Pie_2.Y - Pie_0_38.Y
                    acadnet_Primitive_move(Handle_razrezenaya, New piket(x_ent_razrez, y_ent_razrez, Nothing, Nothing, Nothing, Nothing, "", False), db)


                    Dim razrazka_lineFtur As Object = Nothing
                    Dim razrazka_lineFtur45 As Object = Nothing
                    Dim razrazka_lineFtur30 As Object = Nothing
                    Dim Razrez_temp_30 As Integer = otvod_By(PRad)(PD)

                    ' FilletAll returns the resulting id through its third argument; the D/2
                    ' result of Pline is deleted at the end, while the clone taken first gives a
                    ' second, independent copy of the filleted sweep path.
                    FilletAll(Pline, D_38, razrazka_lineFtur, "")
                    Dim razrazka_lineFtur18_cln As Object = razrez_LineBy.Clone
                    FilletAll(razrez_LineBy, Razrez_temp_30, razrazka_lineFtur45, desH_14)
                    FilletAll(razrazka_lineFtur18_cln, Razrez_temp_30, razrazka_lineFtur30, desH_14)

                    temp_obj_38.Add(razrazka_lineFtur45)
                    Dim Sweep_38 As Solid3d
                    ' Sweeps the outer and inner circles along razrazka_lineFtur45, whose id was
                    ' kept for the combination pass.
                    Sweep_38 = Solid_Sweep(Circule_otmetka, razrazka_lineFtur45, Circule, db, True, color_shaft, Nothing, Nothing, 0, 0)
                    Sweep_38.ColorIndex = color_Otvod

                    ' Cloned before the unions, so the continuation copy carries no ring 1 and
                    ' later gains only ring 2.
                    Dim Sweep_38_CLN = Sweep_38.Clone
                    Sweep_38.BooleanOperation(BooleanOperationType.BoolUnite, temp_xomyt1.Clone)

                    Sweep_38.BooleanOperation(BooleanOperationType.BoolUnite, temp_ent_razrez.Clone)

                    Dim otvod_geom_ext As Extents3d
                    Dim otvod_geom_ext_CLN As Extents3d

                    ' Extents are read after both rings are united and before the body is added;
                    ' they size the frame and the stacking step.
                    otvod_geom_ext = Sweep_38.GeometricExtents
                    otvod_geom_ext_CLN = Sweep_38.GeometricExtents
                    ' The 90° row gets no continuation copy, matching Radius having only the four
                    ' smaller angles.
                    If Steps(PRad) <> 2 Then
                        If WithAdd = True Then
                            Sweep_38_CLN.ColorIndex = color_Otvod

                            Sweep_38_CLN.BooleanOperation(BooleanOperationType.BoolUnite, temp_ent_razrez.Clone)
                            acadnet_add_entity(Sweep_38_CLN, Handle_razrezenaya, Layer_Otvod)

                            ' The copy is turned by the bend angle about the path's first vertex
                            ' and shifted by vertex 0 to vertex 2; the path itself is not moved,
                            ' so razrez still holds the original points.
                            Dim razrez As Polyline = acadnet_Primitive_GetByID(razrazka_lineFtur45, Nothing, "", Nothing)

                            Dim razrez_P_0 As Point2d = razrez.GetPoint2dAt(0)
                            Dim razrez_P_1 As Point2d = razrez.GetPoint2dAt(2)
                            acadnet_Primitive_Rotate_3D(Handle_razrezenaya, Rotate, New Vector3d(0, 0, 1), New piket(razrez_P_0.X, razrez_P_0.Y, Nothing, Nothing, Nothing, Nothing, "", False))

                            Dim temp_ent_razrez1 As String = ""
                            Dim razrez1 As Entity = acadnet_Primitive_GetByID(razrazka_lineFtur30, Nothing, "", Nothing)
                            If razrez1 IsNot Nothing Then
                                temp_ent_razrez1 = razrez1.Handle.ToString
                                acadnet_Primitive_Rotate_3D(temp_ent_razrez1, Rotate, New Vector3d(0, 0, 1), New piket(razrez_P_0.X, razrez_P_0.Y, Nothing, Nothing, Nothing, Nothing, "", False))
                            End If

                            Dim xp As Double = razrez_P_1.X - razrez_P_0.X
                            Dim yp As Double = razrez_P_1.Y - razrez_P_0.Y

                            ' P0 + (P1 − P0) equals razrez_P_1, the original vertex 2, which
                            ' becomes the pivot and anchor in the combination pass.
                            temp_obj_otvod_38_piket.Add(New piket(razrez_P_0.X + xp, razrez_P_0.Y + yp, Nothing, Nothing, Nothing, Nothing, "", False))

                            acadnet_Primitive_move(Handle_razrezenaya, New piket(xp, yp, Nothing, Nothing, Nothing, Nothing, "", False), db)
                            temp_obj_otvod_ae.Add(Handle_razrezenaya)

                            If temp_ent_razrez1 <> "" Then
                                acadnet_Primitive_move(temp_ent_razrez1, New piket(xp, yp, Nothing, Nothing, Nothing, Nothing, "", False), db)
                                ' The combination loop reads this list at the same position as the
                                ' ae list, so it relies on this lookup succeeding for every
                                ' diameter.
                                temp_obj_otvod.Add(razrazka_lineFtur30)
                            End If


                        End If
                    End If
                    ' For the 10° row and D = 300 the name carries 10, 300, 2340 and 15 after the
                    ' fixed prefix.
                    desH = "_ИКП_отвод_" & Rotate.ToString & "_Д_" & D(PD).ToString & "_ВЧШГ_" & Razrez_temp_30.ToString & "_" & draft(PD).ToString
                    ' half_w and half_h are half the width and height of the bend's extents. The frame
                    ' is centred on X at the lower edge and sized 2·half_w by 2·half_h.
                    half_w = (otvod_geom_ext_CLN.MaxPoint.X - otvod_geom_ext.MinPoint.X) / 2
                    half_h = (otvod_geom_ext_CLN.MaxPoint.Y - otvod_geom_ext.MinPoint.Y) / 2
                    Dim piket_desH As New piket(otvod_geom_ext.MinPoint.X + half_w, otvod_geom_ext.MinPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    acadnet_add_RectByCenterX(piket_desH, 6, New piket(2 * half_w, 2 * half_h, Nothing, Nothing, Nothing, Nothing, "", False), "", desH)
                    ' Advances the stack by twice the body height, leaving a gap equal to that
                    ' height before the next diameter.
                    piket_x_h += 2 * Math.Abs(otvod_geom_ext_CLN.MaxPoint.Y - otvod_geom_ext.MinPoint.Y)

                    ' Added only after its extents were read; its handle fills the by list that
                    ' every combination reads.
                    acadnet_add_entity(Sweep_38, Handle_razrezenaya, Layer_Otvod)
                    temp_obj_otvod_by.Add(Handle_razrezenaya)
                    Dim Circule_ID_Span As ObjectId
                    ' Marker circle of radius 10 at the corner point Pie_1 on the PSM_CNT layer.
                    Circule_ID_Span = acadnet_add_Circle(New piket(Pie_1.X, Pie_1.Y, Nothing, Nothing, Nothing, Nothing, "", False), 10, "")
                    acadnet_primitive_SetLayerByID(Circule_ID_Span, "PSM_CNT", Nothing)
                    ' Scaffolding is removed; razrazka_lineFtur45 and razrazka_lineFtur30 stay
                    ' because the stored lists still refer to them.
                    acadnet_Primitive_Delete_ByID(Circule, db)
                    acadnet_Primitive_Delete_ByID(Circule_otmetka, db)

                    acadnet_Primitive_Delete_ByID(temp_xomyt1.ObjectId, db)

                    acadnet_Primitive_Delete_ByID(temp_ent_razrez.ObjectId, db)

                    acadnet_Primitive_Delete_ByID(profil_xomyt_ID, db)
                    acadnet_Primitive_Delete_ByID(ID_razresnaya_ENT, db)

                    acadnet_Primitive_Delete_ByID(razrazka_lineFtur, db)
                Next
                ' Appended once per angle row, so the outer list index equals the Steps index.
                list_obj_otvod_by.Add(temp_obj_otvod_by)
                list_obj_otvod_ae.Add(temp_obj_otvod_ae)
                list_obj_otvod.Add(temp_obj_38)
                list_obj_otvod_38.Add(temp_obj_otvod)

                list_otvod_38_piket.Add(temp_obj_otvod_38_piket)
                piket_x_h = 0
                piket_x_y += 5000
            Next

            ' Combinations start one column past the last angle column: 5·5000 + 5000 = 30000.
            Dim xy As Integer = piket_x_y + 5000


            Dim xy2 As Integer = xy
            ' Counts every pair, skipped ones included, so pair k lands at xy + k·5000 and a
            ' skipped pair leaves an empty column.
            Dim otvod_count As Integer = 0
            ' PP runs over the 10°, 15° and 30° rows, PP2 over all four Radius rows: twelve pairs,
            ' two of them skipped.
            For PP = 0 To Radius.Length - 2
                For PP2 = 0 To Radius.Length - 1
                    Dim razz_otvod_Angl As Double = 0
                    otvod_count += 1
                    ' And binds tighter than Or, so only the 15+15 and 15+30 pairs are skipped.
                    If PP = 1 And PP2 = 1 Or PP = 1 And PP2 = 2 Then

                    Else
                        ' The bound comes from row PP but ae and path lists of row PP2 are
                        ' indexed; with WithAdd set, rows 0 to 3 each hold seven entries.
                        For PP_1 = 0 To list_obj_otvod_ae(PP).Count - 1
                            Dim Ent_ID_by As String = list_obj_otvod_by(PP).Item(PP_1)
                            Dim ent_By As Entity = acadnet_Primitive_GetByHandle(Ent_ID_by, Nothing, False)

                            Dim Ent_ID_ae As String = list_obj_otvod_ae(PP2).Item(PP_1)
                            Dim Ent_ae_DEL As ObjectId = list_obj_otvod_38(PP2).Item(PP_1)
                            Dim ent_ae As Entity = acadnet_Primitive_GetByHandle(Ent_ID_ae, Nothing, False)

                            Dim ent_38_1 As Entity = acadnet_Primitive_GetByID(list_obj_otvod(PP).Item(PP_1), Nothing, "", Nothing)
                            Dim ent_38_2 As Entity = acadnet_Primitive_GetByID(Ent_ae_DEL, Nothing, "", Nothing)
                            Dim temp_razort_piket As piket = list_otvod_38_piket(PP2).Item(PP_1)

                            If ent_By IsNot Nothing And ent_ae IsNot Nothing And ent_38_1 IsNot Nothing And ent_38_2 IsNot Nothing Then

                                ' Uses the larger table value of the two rows; for PP = 0, PP2 = 1
                                ' and the first diameter, Max(2340, 1560) = 2340.
                                Dim D_zision_Temp = Math.Max(otvod_By(PP)(PP_1), otvod_By(PP2)(PP_1))
                                Dim desH_12 As String = "_ИКП_отвод_" & Radius(PP) & "+" & Radius(PP2) & "_Д_" & D(PP_1).ToString & "_ВЧШГ_" & D_zision_Temp & "_" & draft(PP_1)

                                Dim razr_Penet As Point2d = CType(ent_38_1, Polyline).GetPoint2dAt(2)

                                Dim New_By As Object = ent_By.Clone
                                Dim New_Ae As Object = ent_ae.Clone

                                Dim handl_NEW_By As String = ""
                                Dim handl_NEW_Ae As String = ""
                                razz_otvod_Angl += 5000

                                acadnet_add_entity(New_By, handl_NEW_By, Layer_Otvod)
                                acadnet_add_entity(New_Ae, handl_NEW_Ae, Layer_Otvod)

                                ' The copy's incoming leg was already turned by Radius(PP2), so
                                ' turning by Radius(PP) − Radius(PP2) (e.g. 10 − 30 = −20) leaves
                                ' it at Radius(PP), the first body's outgoing direction; the move
                                ' then puts its anchor on the first path's vertex 2.
                                acadnet_Primitive_Rotate(handl_NEW_Ae, Radius(PP) - Radius(PP2), temp_razort_piket)
                                acadnet_Primitive_move(handl_NEW_Ae, New piket(razr_Penet.X - temp_razort_piket.x, razr_Penet.Y - temp_razort_piket.y, Nothing, Nothing, Nothing, Nothing, "", False), db)


                                ' Both pieces shift right together; every diameter of a pair
                                ' shares this X and keeps its stacked Y.
                                acadnet_Primitive_move(handl_NEW_By, New piket(xy + (otvod_count * 5000), 0, Nothing, Nothing, Nothing, Nothing, "", False), db)
                                acadnet_Primitive_move(handl_NEW_Ae, New piket(xy + (otvod_count * 5000), 0, Nothing, Nothing, Nothing, Nothing, "", False), db)

                                Dim id_handle1 As String = ""
                                Dim id_handle2 As String = ""

                                ' Path clones get the same turn and shifts as the bodies so they
                                ' stay on them.
                                acadnet_add_entity(ent_38_1.Clone, id_handle1, desH_14)
                                acadnet_add_entity(ent_38_2.Clone, id_handle2, desH_14)

                                acadnet_Primitive_Rotate(id_handle2, Radius(PP) - Radius(PP2), temp_razort_piket)
                                acadnet_Primitive_move(id_handle2, New piket(razr_Penet.X - temp_razort_piket.x, razr_Penet.Y - temp_razort_piket.y, Nothing, Nothing, Nothing, Nothing, "", False), db)


                                acadnet_Primitive_move(id_handle1, New piket(xy + (otvod_count * 5000), 0, Nothing, Nothing, Nothing, Nothing, "", False), db)
                                acadnet_Primitive_move(id_handle2, New piket(xy + (otvod_count * 5000), 0, Nothing, Nothing, Nothing, Nothing, "", False), db)



                                ' Joins the two paths: second-path vertices 1 onward go in before
                                ' the first path's last vertex, which is then removed; [a0,a1,a2]
                                ' and [b0,b1,b2] become [a0,a1,b1,b2], taking bulges from the
                                ' second path.
                                Dim temp1_10 As Polyline = acadnet_Primitive_GetByHandle(id_handle1, db).Clone

                                Dim temp2_10 As Polyline = acadnet_Primitive_GetByHandle(id_handle2, db).Clone

                                Dim name_temp As Integer = temp1_10.NumberOfVertices - 1

                                For xxkl = 1 To (temp2_10.NumberOfVertices - 1)
                                    temp1_10.AddVertexAt(name_temp, temp2_10.GetPoint2dAt(xxkl), temp2_10.GetBulgeAt(xxkl), 0, 0)
                                    name_temp += 1
                                Next

                                temp1_10.RemoveVertexAt(temp1_10.NumberOfVertices - 1)
                                Dim temp1_11 As String = ""
                                acadnet_add_entity(temp1_10, temp1_11, desH_14)


                                Dim piketcnt As piket = Nothing

                                ' Get_cnt_otvod returns the point through piketcnt; the marker
                                ' circle is drawn only when it returns True.
                                If Get_cnt_otvod(acadnet_Primitive_GetByHandle(id_handle1, Nothing, False), acadnet_Primitive_GetByHandle(id_handle2, Nothing, False), piketcnt) = True Then
                                    Dim id_CNT_Otmento_Otvod As ObjectId
                                    id_CNT_Otmento_Otvod = acadnet_add_Circle(piketcnt, 10, "")
                                    acadnet_primitive_SetLayerByID(id_CNT_Otmento_Otvod, "PSM_CNT", Nothing)
                                End If

                                ' Only the transformed path clones are deleted; the joined path
                                ' stays.
                                acadnet_Primitive_Delete(id_handle1)
                                acadnet_Primitive_Delete(id_handle2)

                                ' The frame runs from the first piece's minimum to the
                                ' continuation piece's maximum, centred on X at the lower edge as
                                ' above.
                                Dim extents_39 = acadnet_Primitive_GetByHandle(handl_NEW_By, db).GeometricExtents
                                Dim extents_39_1 = acadnet_Primitive_GetByHandle(handl_NEW_Ae, db).GeometricExtents
                                Dim rang_3 As Double = (extents_39_1.MaxPoint.X - extents_39.MinPoint.X) / 2
                                Dim ugol_3 As Double = (extents_39_1.MaxPoint.Y - extents_39.MinPoint.Y) / 2
                                acadnet_add_RectByCenterX(New piket(extents_39.MinPoint.X + rang_3, extents_39.MinPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False), 6, New piket(2 * rang_3, 2 * ugol_3, Nothing, Nothing, Nothing, Nothing, "", False), "", desH_12)
                            End If
                        Next
                    End If
                    xy2 += 5000
                Next
            Next

            ' Removes the continuation copies and their paths, needed only to build the pairs;
            ' each PP2 row is visited once for every PP value.
            For PP = 0 To Radius.Length - 2
                For PP2 = 0 To Radius.Length - 1
                    For yyy As Integer = 0 To list_obj_otvod_ae(PP).Count - 1
                        Dim temp_ley As String = list_obj_otvod_ae(PP2).Item(yyy)
                        Dim ee As ObjectId = list_obj_otvod_38(PP2).Item(yyy)
                        acadnet_Primitive_Delete(temp_ley)
                        acadnet_Primitive_DeleteByID(ee, Nothing)
                    Next
                Next
            Next


            ' The layer and frame names built above all start with this prefix; the collected
            ' entities go to comm_array_block_L with a material string and colour 5.
            Dim otvod_ent As List(Of Entity) = getEnts_criteria("_ИКП_")

            comm_array_block_L(True, otvod_ent, "Чугун серый", color_Otvod, True)

        End Sub

    End Class

End Namespace
