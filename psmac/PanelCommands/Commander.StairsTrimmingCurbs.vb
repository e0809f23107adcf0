' Builds stepped stair solids from a polyline outline, splits polylines either at picked points or
' where they cross boundary polylines, and produces 3D curb lines with optional curb solids along
' road boundaries. The stair routine rotates the outline by the negative angle of its first
' segment and sweeps both the outline and a step shape up a temporary vertical line. It carves
' steps by repeated subtraction, then rotates and moves the result back onto the outline at its
' elevation. The trimming commands leave source polylines in place, mark them by layer and colour,
' and add the kept pieces as new entities. Helper entities added only for sweeping or measuring
' are deleted before the routines finish.
Imports System.Math
Imports System.Runtime.InteropServices
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d, Point2d = Autodesk.AutoCAD.Geometry.Point2d
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Imports acad_function_net
Imports acad_function
Imports psm_out
Imports milania

Namespace PanelCommands
Partial Public Class Commander

#Region "Построение лестниц"

    ''' <summary>
    ''' Builds a stair solid from a polyline outline, asking the user to pick one when prof is
    ''' Nothing. Returns True only after both sweeps succeed; a cancelled pick, a non-polyline
    ''' outline or a failed sweep gives False.
    ''' </summary>
    Function COMM_BIM_LESTNICA_1(ByVal prof As Teigha.DatabaseServices.Entity) As Boolean
        COMM_BIM_LESTNICA_1 = False

        Dim prof_handle As ObjectId

        Dim prof_Hid As String = ""

        If prof Is Nothing Then
            ' If the pick is cancelled the function returns False; otherwise the outline is
            ' re-read through its handle.
            If Not (acadnet_Primitive_GetUserEnt(prof_Hid, "Укажите контур лестницы")) Then
                Exit Function
            End If
            prof = acadnet_Primitive_GetByHandle(prof_Hid)
        Else
            prof_Hid = prof.Handle.ToString()
        End If

        Dim pl As Teigha.DatabaseServices.Polyline = TryCast(prof, Teigha.DatabaseServices.Polyline)
        If pl Is Nothing Then
            MsgBox("Контур лестницы должен быть полилинией")
            Exit Function
        End If

        ' The first two vertices give the rotation pivot and the direction whose angle is removed
        ' before sweeping.
        Dim p As piket = New piket(pl.GetPoint2dAt(0).X, pl.GetPoint2dAt(0).Y)
        p.Add(New piket(pl.GetPoint2dAt(1).X, pl.GetPoint2dAt(1).Y))

        Dim prof_id As ObjectId = prof.ObjectId
        ' Extents are taken before rotation and used at the end to place the finished solid back
        ' over the outline.
        Dim cont As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(prof_id, False, prof)

        'нужный угол
        Dim ang As Double = System.Math.Atan2(p.base.y - p.y, p.base.x - p.x)
        ' The angle is in degrees for the rotation helpers; rotating by -angle now and +angle
        ' later restores the outline.
        Dim angle As Double = 180 * ang / System.Math.PI
        'повернули, чтобы ось z была параллельна оси х
        acadnet_Primitive_Rotate(prof_Hid, -angle, p)


        'здесь же обрабатывается border_lazanie, чтобы форма отображалась неповёрнутой
        Dim gab As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(prof_handle, False, prof)
        ' The span of the rotated outline along Y is taken as the stair run.
        Dim border_lazanie_X As Double = Math.Abs(gab.y - gab.base.y)

        '************ТИП ЛЕСТНИЦЫ********************************************************************************
        Dim d_s_r = 0.15       'шаг лазания                   '******
        ' d_s_r is the rise per step and s_r the tread; colour 2 doubles both (0.3 rise, 0.6
        ' tread), and colour 5 fixes them at 0.45 and 1.5.
        Dim s_r = 0.3          'ширина ступени (основная)

        If prof.ColorIndex = 2 Then 'уменьшаем
            d_s_r *= 2
            s_r *= 2
        End If
        If prof.ColorIndex = 5 Then 'лестница из проекта
            d_s_r = 0.45
            s_r = 1.5
        End If
        'Количество ступеней во всю высоту
        Dim n_stup As Integer = border_lazanie_X / s_r
        'высота
        Dim h As Double = n_stup * d_s_r

        'строим путь - ось маршевой лестницы
        Dim pnt1 As Point3d = New Point3d(0, 0, 0)
        ' Example: a run of 3.1 with a 0.3 tread gives 10.33, stored in the Integer as 10 steps,
        ' so h = 10 × 0.15 = 1.5.
        Dim pnt2 As Point3d = New Point3d(0, 0, h)
        Dim axis_line As Line = New Line(pnt1, pnt2)
        Dim line_Hid As String = ""
        ' The vertical axis from the origin to height h is the sweep path for both solids; its
        ' handle is kept for deletion.
        Dim line_id As ObjectId = acadnet_add_entity(axis_line, line_Hid)

        'построение профиля для выдавления
        Dim handProf As String = GET_ELEM_RECT(prof)
        ' The step shape is offset by one tread along Y before it is swept.
        acadnet_Primitive_move(handProf, New piket(0, s_r))
        Dim prof1 As Curve = acadnet_Primitive_GetByHandle(handProf)
        Dim profS As Curve = acadnet_Primitive_GetByHandle(prof_Hid)
        ' A failed sweep throws; its solid then stays Nothing and is undone below.
        Dim sol1 As Solid3d = Nothing
        Dim sol As Solid3d = Nothing
        Try
            ' sol1 becomes the step prism and sol the full outline prism, both h tall.
            sol1 = c_psm_functions.Solid_Sweep(acadnet_Primitive_GetByHandle(handProf).ObjectId,
                                                          line_id, Nothing, prof1.Database, False, 0,
                                                          Nothing, Nothing, 0, 0)
            sol = c_psm_functions.Solid_Sweep(prof_id, line_id, Nothing, profS.Database, False, 0,
                                                         Nothing, Nothing, 0, 0)
        Catch ex As System.Exception
        End Try

        'контроль
        If IsNothing(sol) OrElse IsNothing(sol1) Then
            ' Restores the outline's orientation and removes the helpers so the drawing is left as
            ' it was before the call.
            acadnet_Primitive_Rotate(prof_Hid, angle, p)
            acadnet_Primitive_Delete(line_Hid)
            acadnet_Primitive_Delete(handProf)
            Return False
        End If

        'Мы пройдем по лестнице как по массиву, поэтому сгенерим объект
        Dim step_obj As Object = sol1.Clone
        ' The clones stay outside the database and are the ones carved; the originals are added
        ' only so their extents can be measured.
        Dim frame_obj As Object = sol.Clone
        Dim l2 As String = ""
        Dim frame As ObjectId = acadnet_add_entity(sol, l2)

        Dim l3 As String = ""
        Dim obj3 As ObjectId = acadnet_add_entity(sol1, l3)
        Dim gab0 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(frame, False)
        Dim gab1 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(obj3, False)
        ' The offset aligns the step prism's extents corner with the frame's corner, and the lift
        ' of h starts it above the top before the first pass.
        Dim delta2 As New piket(gab0.x - gab1.x, gab0.y - gab1.y)
        acadnet_Primitive_move_3D_byEnt(step_obj, delta2, h)


        '*************************************************************************************************************************************
        'для возможности пересчета
        '*************************************************************************************************************************************

        For i As Integer = 0 To n_stup
            ' Each pass shifts the step one tread along Y and one rise down, then subtracts a copy
            ' so step_obj survives for the next pass; n_stup + 1 passes run, e.g. 11 for 10 steps.
            acadnet_Primitive_move_3D_byEnt(step_obj, New piket(0, s_r), -d_s_r)
            frame_obj.BooleanOperation(BooleanOperationType.BoolSubtract, step_obj.Clone)
        Next

        Dim wedge As New Solid3d()
        ' The wedge is one rise shorter than the frame's Y span and one rise taller than h;
        ' subtracting it trims the underside of the steps.
        wedge.CreateWedge((gab0.base.y - gab0.y) - d_s_r, gab0.base.x - gab0.x, h + d_s_r)
        acadnet_Primitive_Rotate_ByRefEnt(wedge, 90, New piket(0, 0))
        Dim gab4 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(ObjectId.Null, True, wedge)
        Dim delta3 As New piket(gab0.x - gab4.x, gab0.y - gab4.y)
        ' Aligns the wedge with the frame's extents corner and sets its height before the
        ' subtraction.
        acadnet_Primitive_move_3D_byEnt(wedge, delta3, h / 2 - d_s_r)
        frame_obj.BooleanOperation(BooleanOperationType.BoolSubtract, wedge)

        Dim l4 As String = ""
        Dim l4_id As ObjectId = acadnet_add_entity(frame_obj, l4)
        ' The carved solid is rotated back about the origin, not about p, so its position is
        ' corrected afterwards from the extents.
        acadnet_Primitive_Rotate(l4, angle, New piket(0, 0))

        ' The outline returns to its original orientation.
        acadnet_Primitive_Rotate(prof_Hid, angle, p)
        Dim gab1_1 As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(l4_id, False)
        Dim delta1 As New piket(cont.x - gab1_1.x, cont.y - gab1_1.y)
        ' Matches the solid's extents corner to the outline's original extents; the Z shift of
        ' Elevation − h puts the top, built at h, at the outline's elevation.
        acadnet_Primitive_move_3D(l4, delta1, pl.Elevation - h)
        acadnet_Primitive_SetColor(l4, pl.ColorIndex)
        ' Colour 2 stairs get their own layer; every other colour, including 5, goes to the
        ' standard layer.
        If pl.ColorIndex = 2 Then
            acadnet_primitive_SetLayer(l4, "_bim_лестницы_с_широкими_ступенями")
        Else
            acadnet_primitive_SetLayer(l4, "_bim_лестницы_стандартные")
        End If
        ' Removes the measuring solids, the axis line and the step shape; only the carved solid
        ' remains.
        acadnet_Primitive_Delete(l3)
        acadnet_Primitive_Delete(l2)
        acadnet_Primitive_Delete(line_Hid)
        acadnet_Primitive_Delete(handProf)

        Return True

    End Function

#End Region

#Region "ПОДРЕЗКА_ВЕРТ_ПЛАНИРОВКИ_ПОЛИЛИНИЕЙ"
    ''' <summary>
    ''' Repeats pick-a-polyline, pick-points and split until the picked object is not a polyline; an
    ''' empty point pick ends the point list.
    ''' </summary>
    <CommandMethod("PSM_PL_SREZKA")>
    Sub test_podrezka()
        Dim db = acadnet_document_GetDatabase()

        Do
            Dim pl_id As String = ""
            acadnet_Primitive_GetUserEnt(pl_id, "Укажите полилинию ")
            Dim pl = acadnet_Primitive_GetByHandle(pl_id, db)
            If Not (TypeOf pl Is Polyline) Then Exit Do
            Dim pColl As New Point3dCollection()

            Do
                Dim pnt = acadnet_GetPoint("Укажите точку")
                If IsNothing(pnt) = True Then Exit Do
                ' Picked points are flattened to Z 0 before splitting.
                pColl.Add(New Point3d(pnt.x, pnt.y, 0))
            Loop
            ' The pieces are added as new entities and the source polyline is not erased.
            Dim collResult As DBObjectCollection = CType(pl, Curve).GetSplitCurves(pColl)

            For Each obResult As DBObject In collResult
                acadnet_add_entity(CType(obResult, Entity), pl_id)
            Next
        Loop
    End Sub

    Function acadnet_polyline_podrezka(ByVal pl As Teigha.DatabaseServices.Polyline, ByVal pColl As Point3dCollection) _
        As DBObjectCollection

        ' Thin wrapper that splits a polyline at the given points.
        Return pl.GetSplitCurves(pColl)
    End Function

    <CommandMethod("PSM_SREZKA")>
    Sub COMM_BIM_VERT_SRESKA()

        Dim layName1 As String = ""
        Dim layName2 As String = ""

        'границы
        Dim ssGRANICA As SelectionSet = acadnet_getSelectUserSet(
            "Укажите полилинию границы обрезки", "LWPOLYLINE", "*", layName1)
        If IsNothing(ssGRANICA) Then Exit Sub

        'полилинии для обрезки
        Dim ssAVTO As SelectionSet = acadnet_getSelectUserSet("Укажите полилинию", "LWPOLYLINE", "*", layName2)
        If IsNothing(ssAVTO) Then Exit Sub

        ' The layer names come back from the selection helpers, and the two sets must lie on
        ' different layers.
        If layName1 = layName2 Then
            MsgBox("Наборы объектов должны находиться в разных слоях")
            Exit Sub
        End If

        Dim obje As DBObjectCollection = New DBObjectCollection

        Dim chx As Point3dCollection
        Dim avto As Teigha.DatabaseServices.Polyline

        'Обрезает всё
        For Each id As SelectedObject In ssGRANICA
            ' avto comes from the first (boundary) set and granica from the second, so each
            ' selected polyline is tested against every boundary.
            avto = acadnet_Primitive_GetByID(id.ObjectId)

            For Each id2 As SelectedObject In ssAVTO

                Dim granica As Teigha.DatabaseServices.Polyline = acadnet_Primitive_GetByID(id2.ObjectId)

                ' Only the first two intersection points are used, and fewer than two leaves the
                ' pair untouched.
                Dim pls As Pikets = acadnet_primitive_PLCrossPL(granica, avto)

                If pls.Count > 1 Then

                    chx = New Point3dCollection
                    chx.Add(New Point3d(pls(0).x, pls(0).y, granica.Elevation))
                    chx.Add(New Point3d(pls(1).x, pls(1).y, granica.Elevation))
                    Try
                        ' The split points take the target's elevation so they lie on the polyline
                        ' being split.
                        Dim collSplit As DBObjectCollection = granica.GetSplitCurves(chx)

                        If Not (collSplit Is Nothing) Then

                            If collSplit.Count > 2 Then

                                Dim res As DBObject = Nothing

                                If collSplit.Count = 3 Then '4 вершины

                                    Dim arr_dubl_sections() As DBObject = {
                                        collSplit.Item(0), collSplit.Item(1), collSplit.Item(2)
                                    }

                                    Dim max_l As Double = 0
                                    Dim index As Integer = -1

                                    ' Keeps the longest polyline piece, e.g. pieces of length 2, 7
                                    ' and 3 give index 1.
                                    For i As Integer = 0 To arr_dubl_sections.Length - 1
                                        If TypeOf arr_dubl_sections(i) Is Teigha.DatabaseServices.Polyline Then
                                            Dim lenth As Double = CType(arr_dubl_sections(i),
                                                                        Teigha.DatabaseServices.Polyline).
                                            Length
                                            If lenth > max_l Then
                                                max_l = lenth
                                                index = i
                                            End If
                                        End If
                                    Next
                                    If index <> -1 Then res = arr_dubl_sections(index)

                                ElseIf collSplit.Count = 2 Then

                                    Dim sec1 As DBObject = collSplit.Item(0)
                                    Dim sec2 As DBObject = collSplit.Item(1)

                                    If TypeOf sec1 Is Teigha.DatabaseServices.Polyline And
                                       TypeOf sec2 Is Teigha.DatabaseServices.Polyline Then
                                        res = sec2

                                        If CType(sec1, Teigha.DatabaseServices.Polyline).Length >
                                           CType(sec2, Teigha.DatabaseServices.Polyline).Length Then
                                            res = sec1
                                        End If
                                    End If
                                End If

                                ' Pairs are handled independently, so a target crossed by several
                                ' boundaries can yield several kept pieces and be re-marked each
                                ' time.
                                obje.Add(res)

                                ' The split source is marked on _PSM_DELETE in colour 1 rather
                                ' than erased.
                                acadnet_primitive_SetLayer(granica.Handle.ToString(), "_PSM_DELETE")
                                acadnet_Primitive_SetColor(granica.Handle.ToString(), 1)

                            ElseIf collSplit.Count = 2 Then
                                ' A split into two pieces keeps nothing and only flags the source
                                ' in colour 6.
                                acadnet_primitive_SetLayer(granica.Handle.ToString(), "_PSM_DBL_SEC")
                                acadnet_Primitive_SetColor(granica.Handle.ToString(), 6)
                            End If
                        End If
                    Catch e As System.Exception
                        ' A failed split only moves the source to the error layer, and the loop
                        ' continues.
                        acadnet_primitive_SetLayer(granica.Handle.ToString(), "_PSM_ERROR_PSM_ZREZKA")
                    End Try

                End If
            Next
        Next

        ' Kept pieces are added to the drawing in colour 40 on _PSM_OBREZKA.
        If Not (obje Is Nothing) Then
            For Each ob As DBObject In obje
                Dim LL As String = ""
                acadnet_add_entity(ob, LL)
                acadnet_Primitive_SetColor(LL, 40)
                acadnet_primitive_SetLayer(LL, "_PSM_OBREZKA")
            Next
        End If

    End Sub

#End Region

#Region "Бордюры"

    ''' <summary>
    ''' Creates a 3D curb line for each selected boundary or road axis; asred is passed straight to
    ''' psm_doroga_Create3dPolyLine.
    ''' </summary>
    Sub COMM_BIM_BORD(asred As Boolean)

        'проекция на линию границы или оси дорог
        Dim ssONROAD As SelectionSet = acadnet_getSelectUserSet("Укажите полилинию границы или оси дороги",
                                                                "LWPOLYLINE", "*", "")
        If ssONROAD Is Nothing Then Exit Sub

        'Исходные линии вертикальной планировки (или контрольные точки)
        Dim ssVP As SelectionSet = acadnet_getSelectUserSet("Укажите объект вертикальной планировки", "LWPOLYLINE",
                                                            "*", "")
        If ssVP Is Nothing Then Exit Sub

        Dim a = MsgBox("Найдено:" + vbCr _
                       + "границ или осей дорог - " + ssONROAD.Count.ToString() + ";" + vbCr _
                       + "линий планировки - " + ssVP.Count.ToString() + "." + vbCr _
                       + "Продолжить?", MsgBoxStyle.YesNo)
        ' The user sees both selection counts and can cancel before anything is built.
        If a = vbNo Then Exit Sub

        Dim elev As Double = acadnet_getDistance("Выcота бортового камня (не менее 0.01)")
        Dim dist_between_points As Double = acadnet_getDistance("Интервал между точками")

        Dim nth As Boolean = False
        ' A height below 0.01 still builds the 3D lines but skips the curb solids.
        If elev >= 0.01 Then nth = True

        Dim listId_sweep As New List(Of ObjectId)
        Dim counter As Integer = 0

        'вычисляем линии и добавляем в список
        For Each id As SelectedObject In ssONROAD

            Dim otrez As Entity = acadnet_Primitive_GetByID(id.ObjectId)
            Dim hid As String = otrez.Handle.ToString()
            Dim lay As String = otrez.Layer

            ' Builds one 3D polyline per boundary from the grading objects and the point interval,
            ' then puts it on the boundary's layer.
            Dim bordId As ObjectId = psm_doroga_Create3dPolyLine(otrez, ssVP, dist_between_points, elev, hid, asred)

            acadnet_primitive_SetLayerByID(bordId, lay)
            counter += 1
            listId_sweep.Add(bordId)
        Next

        If nth = True Then
            Dim bord As New Polyline
            Dim shirina = 0.075
            Dim aON2 = elev / 2
            ' The rectangle is 0.15 wide and elev tall, centred on the origin, e.g. elev 0.2 gives
            ' corners at ±0.075, ±0.1; the fifth vertex repeats the first.
            bord.AddVertexAt(0, New Point2d(-shirina, -aON2), 0, 0, 0)
            bord.AddVertexAt(1, New Point2d(-shirina, aON2), 0, 0, 0)
            bord.AddVertexAt(2, New Point2d(shirina, aON2), 0, 0, 0)
            bord.AddVertexAt(3, New Point2d(shirina, -aON2), 0, 0, 0)
            bord.AddVertexAt(4, New Point2d(-shirina, -aON2), 0, 0, 0)
            bord.Closed = True

            Dim hidProfile As String = ""
            Dim idProfile As ObjectId = acadnet_add_entity(bord, hidProfile)

            ' The profile is re-read by handle after being added so the sweep uses the
            ' database-resident polyline.
            bord = acadnet_Primitive_GetByHandle(hidProfile)

            Dim db As Database = acadnet_document_GetDatabase()

            Dim c As Integer = 0

            For Each id2 As ObjectId In listId_sweep

                Try
                    ' A failed sweep is skipped without notice, and only successes are counted in
                    ' c.
                    Dim solidWS As Solid3d = c_psm_functions.Solid_Sweep(bord.ObjectId, id2, Nothing, db, False, 255,
                                                                         Nothing, Nothing, 0, 0)

                    Dim h As String = ""
                    acadnet_add_entity(solidWS, h)
                    acadnet_primitive_SetLayer(h, "_PSM_3D_BORD")
                    c += 1
                Catch e As System.Exception
                End Try
            Next

            ' Deletes the temporary profile and reports how many solids were built out of the
            ' total number of curb lines.
            acadnet_Primitive_Delete_ByID(idProfile, db)
            MsgBox("Выведено 3d-объектов - " + c.ToString() + vbCr + " из " + listId_sweep.Count.ToString() +
                   " возможных вариантов.")
        End If
    End Sub

#End Region

End Class
End Namespace
