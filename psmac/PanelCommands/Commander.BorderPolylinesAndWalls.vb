' Turns a 2D border polyline into a 3D polyline with heights, and hosts several interactive
' commands for vertical planning. psm_doroga_Create3dPolyLine works in stages. It collects points
' where the selected polylines meet the border, giving AddCrossPoint each polyline's elevation. It
' then orders and densifies those points and fills in missing heights through psm_first_setH,
' psm_Last_setH and psm_Mid_setH. Finally it registers each point as a picket and draws the 3D
' polyline. Throughout, a Z of zero or below means "no height yet", and -999 marks a point that is
' heightless or due to be discarded. The remaining commands set polyline widths by elevation, or
' read a height label inside each contour and pass the derived wall heights to
' COMM_VERTICAL_STENA.
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d, Point2d = Autodesk.AutoCAD.Geometry.Point2d
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports psm_atm
Imports milania
Imports psm_ac.psm_Cmd
Imports Autodesk.AutoCAD.EditorInput
Imports psm_intf

Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Returns the new 3D polyline's ObjectId, or a default ObjectId when sorting or height filling
    ''' throws. An Interval of zero or below turns off densifying. Hbord lowers every height by half
    ''' its value. asred picks RedPiketsAll over mggtPiketsAll as the picket array, and PikSloy is
    ''' the layer given to each added picket.
    ''' </summary>
    Public Function psm_doroga_Create3dPolyLine(ByVal PLBord As Entity, ByVal ssDoroga As SelectionSet, ByVal Interval As Double, ByVal Hbord As Double, ByVal PikSloy As String, ByVal asred As Boolean) As ObjectId
        Dim resPLine As New List(Of Point3d)
        Dim itr As Integer = 0
        For Each ed As SelectedObject In ssDoroga
            If (Not ed Is Nothing) Then
                Dim str_ As String = ""
                Dim pik_ As piket = Nothing
                ' Each selected entry is read as a Polyline, and its first and last vertices and
                ' its elevation go to AddCrossPoint along with 0.01; AddCrossPoint is what fills
                ' resPLine.
                Dim pl As Polyline = acadnet_Primitive_GetByID(ed.ObjectId, Nothing, str_, pik_)
                Dim P1 As Point2d = pl.GetPoint2dAt(0)
                Dim P2 As Point2d = pl.GetPoint2dAt(pl.NumberOfVertices - 1)
                Dim E As Double = pl.Elevation
                AddCrossPoint(resPLine, 0.01, pl, PLBord, P1, P2, E)
            End If
        Next
        Dim pline As Polyline = PLBord
        ' Bulged border segments add extra points produced by acadnet_Primitive_GetArcPoints_ to
        ' the same list.
        For i As Integer = 0 To pline.NumberOfVertices - 1
            If pline.GetBulgeAt(i) <> 0 Then
                Call acadnet_Primitive_GetArcPoints_(pline, i, 0.5, resPLine, True)
            End If
        Next
        Dim ind As Integer = 0
        ' Vertices are stepped through with GetNextIndex rather than one by one, and CanAddPnt
        ' decides whether each one joins the list; the vertex the walk stops on is appended
        ' unconditionally after the loop.
        While ind < pline.NumberOfVertices - 1
            Dim p As Point2d = pline.GetPoint2dAt(ind)
            If CanAddPnt(resPLine, p) Then resPLine.Add(pline.GetPoint3dAt(ind))
            ind = GetNextIndex(ind, pline, 1.0)
        End While
        resPLine.Add(pline.GetPoint3dAt(ind))
        'Delete точки за прелелами полилании
        If resPLine.Count >= 2 Then
            Dim ic As Integer = resPLine.Count
            ' Iterating backwards keeps the indexes valid while removing. A point is dropped when
            ' GetDistAtPoint throws for it, and if anything was dropped the border itself is moved
            ' to the _PSM_AXE_ERROR layer.
            For i As Integer = resPLine.Count - 1 To 0 Step -1
                Try
                    pline.GetDistAtPoint(resPLine(i))
                Catch ex As Exception
                    resPLine.Remove(resPLine(i))
                End Try
            Next
            If ic > resPLine.Count Then
                Dim h As Handle = pline.Handle
                acadnet_primitive_SetLayer(h.ToString, "_PSM_AXE_ERROR")
            End If
            ' SortpointByPolyLine gets the whole index range and the border; if it throws, nothing
            ' is drawn and a default ObjectId is returned.
            Try
                'даалее выполняем сортировку
                SortpointByPolyLine(resPLine, 0, resPLine.Count - 1, pline)
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Dim resPLine2 As New List(Of Point3d)

        If Interval > 0 Then
            Dim P11 As Point2d = pline.GetPoint2dAt(0)
            ' For a closed border, or one whose first and last vertices coincide, the first point
            ' is repeated at the end so that the gap back to the start is densified too.
            If P11.IsEqualTo(pline.GetPoint2dAt(pline.NumberOfVertices - 1)) Or pline.Closed = True Then
                resPLine.Add(resPLine(0))
            End If
            For i As Integer = 0 To resPLine.Count - 2
                Dim P33 As Point2d = New Point2d(resPLine(i).X, resPLine(i).Y)
                Dim P4 As Point2d = New Point2d(resPLine(i + 1).X, resPLine(i + 1).Y)
                Dim dist = P33.GetDistanceTo(P4)
                resPLine2.Add(resPLine(i))
                ' A gap longer than 1.5 times Interval gets N = Fix(dist / Interval) evenly spaced
                ' inner points with Z -999, so they count as heightless. Example: dist 10 and
                ' Interval 3 give N 3 and a step of 10/4, placing points at 2.5, 5 and 7.5 along
                ' the gap.
                If dist > Interval * 1.5 Then
                    Dim N = CInt(Fix(dist / Interval)) 'интервал  - кол-во сегментов на которое нужно разбить
                    Dim xi As Double = (resPLine(i + 1).X - resPLine(i).X) / (N + 1)
                    Dim yi As Double = (resPLine(i + 1).Y - resPLine(i).Y) / (N + 1)
                    Dim ix As Double = 0
                    Dim iy As Double = 0
                    For inew As Integer = 0 To N - 1
                        ix = ix + xi
                        iy = iy + yi
                        Dim np As New Point3d(resPLine(i).X + ix, resPLine(i).Y + iy, -999)
                        resPLine2.Add(np)
                    Next
                End If
                ' The loop only adds the start of each pair, so the final point has to be appended
                ' on the last pass.
                If i = resPLine.Count - 2 Then resPLine2.Add(resPLine(resPLine.Count - 1))
            Next
        Else
            resPLine2 = resPLine
        End If
        ' A closed border also gets its first vertex appended, whether or not densifying ran.
        If pline.Closed = True Then resPLine2.Add(pline.GetPoint3dAt(0))

        ' create fist\last and mid for empty H
        Dim respl2 As New List(Of Point3d)
        ' respl2 is a snapshot taken before any filling, so psm_first_setH and psm_Last_setH both
        ' compute end heights from the same unfilled data.
        For Each sp As Point3d In resPLine2
            respl2.Add(sp)
        Next
        ' Closed borders pass 0, which fills only the end point itself from psm_get_FL_H. Open
        ' borders pass -1, which copies the nearest known height onto the whole leading or
        ' trailing empty run.
        Try
            If pline.Closed = True Then
                psm_first_setH(resPLine2, respl2, 0)
                psm_Last_setH(resPLine2, respl2, 0)
            Else
                psm_first_setH(resPLine2, respl2, -1)
                psm_Last_setH(resPLine2, respl2, -1)
            End If

        Catch ex As Exception
            Return Nothing
        End Try

        ' Inner runs are filled after the ends because psm_Mid_setH interpolates from the point
        ' just before each empty run.
        Try
            psm_Mid_setH(resPLine2)
        Catch ex As Exception
            Return Nothing

        End Try


        ' A point within 0.01 of the next one in both X and Y is marked -999, so of each
        ' near-duplicate pair only the later point survives the filter below.
        For i As Integer = 0 To resPLine2.Count - 2
            Dim x_cord = Math.Abs(resPLine2(i).X - resPLine2(i + 1).X)
            Dim y_cord = Math.Abs(resPLine2(i).Y - resPLine2(i + 1).Y)

            If x_cord < 0.01 And y_cord < 0.01 Then
                Dim p_t As Point3d = New Point3d(resPLine2(i).X, resPLine2(i).Y, -999)
                resPLine2(i) = p_t
            End If
        Next
        Dim resPLine3 As New List(Of Point3d)
        ' Only points with a real height are kept; the -999 markers and points still at 0 are
        ' dropped.
        For i As Integer = 0 To resPLine2.Count - 1
            If resPLine2(i).Z <> -999 And resPLine2(i).Z <> 0 Then
                resPLine3.Add(resPLine2(i))
            End If
        Next
        ' Добавление пикетов 
        Dim pt_old As piket = Nothing
        Dim arrpikL1 As arrPikets

        If asred = False Then
            arrpikL1 = mggtPiketsAll
        Else
            arrpikL1 = RedPiketsAll
        End If

        If Not arrpikL1 Is Nothing Then
            ' Each point becomes a picket in the chosen array, and the newest array entry is moved
            ' to PikSloy. A height jump above 0.11 from the previous picket is flagged with an
            ' ellipse on _PSM_ERROR_DEF_H. A failed addition draws an ellipse on
            ' _PSM_ERROR_ELLIPSE and clears pt_old, so the next point is not compared against it.
            For Each pt As Point3d In resPLine3
                Try

                    Dim ps As New piket(pt.X, pt.Y, New descrH(pt.Z, "не определен"))

                    psm_Cmd.psm_commads.COMM_PIKET_ADD_MODEL(arrpikL1, ps, pt.Z, 0, asred, 0, True, Nothing, "")
                    acadnet_primitive_SetLayer(arrpikL1(arrpikL1.Count - 1).ID, PikSloy)
                    If Not pt_old Is Nothing AndAlso Not (ps Is Nothing) Then
                        If Math.Abs(ps.H1.H - pt_old.H1.H) > 0.11 Then
                            acad_function_net.acadnet_add_Ellipse(ps, 3, 220, "", 1, "", "_PSM_ERROR_DEF_H", 0, 0)
                        End If
                    End If
                    pt_old = arrpikL1(arrpikL1.Count - 1)
                Catch ex As Exception
                    pt_old = Nothing
                    acad_function_net.acadnet_add_Ellipse(New piket(pt.X, pt.Y), 1, 1, "", 1, "", "_PSM_ERROR_ELLIPSE", 0, 0)
                End Try
            Next
            ' For a closed border the last picket is also compared with the first point, which
            ' checks the gap that closes the loop.
            If pline.Closed = True AndAlso Not pt_old Is Nothing Then
                Dim sp As Point3d = resPLine3.Item(0)
                If Math.Abs(sp.Z - pt_old.H1.H) > 0.11 Then
                    acad_function_net.acadnet_add_Ellipse(pt_old, 3, 220, "", 1, "", "_PSM_ERROR_DEF_H", 0, 0)
                End If
            End If

        End If


        ' Example: with Hbord 0.3, a height of 150.20 becomes 150.05.
        If Hbord <> 0 Then
            For i As Integer = 0 To resPLine3.Count - 1
                resPLine3(i) = New Point3d(resPLine3(i).X, resPLine3(i).Y, resPLine3(i).Z - Hbord / 2)
            Next
        End If
        Dim polyLen As Double = 0.0
        Dim resID As ObjectId
        milania.fnc.acadnet_primitive_Create3dPolyline(acadnet_document_GetDatabase(), resPLine3.ToArray(), polyLen, resID, False)
        ' The layer name carries the border's handle, so each border's 3D polyline lands on its
        ' own layer.
        acadnet_primitive_SetLayerByID(resID, "_PSM_3D_POLY_" & pline.Handle.ToString, Nothing)
        psm_doroga_Create3dPolyLine = resID
    End Function

    ''' <summary>
    ''' Fills the empty run at the start of arr, but only when arr(0) itself has Z of zero or below.
    ''' With SetH 0, only arr(0) is set, to psm_get_FL_H(orig). Any other SetH copies the first
    ''' positive height onto every point before it. Example: heights 0, 0, 12 with SetH -1 become
    ''' 12, 12, 12. With no positive height anywhere, arr is left unchanged.
    ''' </summary>
    Public Sub psm_first_setH(ByRef arr As List(Of Point3d), ByVal orig As List(Of Point3d), SetH As Double)
        Dim defH = 0.0
        If arr(0).Z <= defH Then
            For i As Integer = 0 To arr.Count - 1
                Dim st_ind As Integer = 0
                If arr(i).Z <= defH Then
                    st_ind = i
                    For j As Integer = i + 1 To arr.Count - 1
                        If arr(j).Z > defH Then
                            For k As Integer = st_ind To j - 1
                                If SetH = 0 Then
                                    Dim new_h = psm_get_FL_H(orig)
                                    arr(k) = New Point3d(arr(k).X, arr(k).Y, new_h)
                                    Exit For
                                Else
                                    arr(k) = New Point3d(arr(k).X, arr(k).Y, arr(j).Z)
                                End If
                            Next
                            Exit For
                        End If
                    Next

                    Exit For
                End If
            Next
        End If
    End Sub


    ' Заполнение последнего пустого значения
    Public Sub psm_Last_setH(ByRef arr As List(Of Point3d), ByVal orig As List(Of Point3d), SetH As Double)
        ' Works like psm_first_setH but from the end. With SetH 0, only the last point is set from
        ' psm_get_FL_H(orig); otherwise the trailing empty run takes the last positive height
        ' before it.
        Dim defH = 0.0
        If arr(arr.Count - 1).Z <= defH Then
            For i As Integer = arr.Count - 1 To 0 Step -1
                Dim st_ind As Integer = arr.Count - 1
                If arr(i).Z <= defH Then
                    st_ind = i
                    For j As Integer = i - 1 To 0 Step -1
                        If arr(j).Z > defH Then
                            For k As Integer = st_ind To j + 1 Step -1
                                If SetH = 0 Then
                                    Dim new_h = psm_get_FL_H(orig)
                                    arr(k) = New Point3d(arr(k).X, arr(k).Y, new_h)
                                    Exit For
                                Else
                                    arr(k) = New Point3d(arr(k).X, arr(k).Y, arr(j).Z)
                                End If
                            Next
                            Exit For
                        End If
                    Next

                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' f_h and l_h are the first and last positive heights in arr. The result is f_h + (l_h - f_h)
    ''' * len1 / (len1 + len2), where len1 is the plan distance from arr(0) to arr(1) and len2 is
    ''' the distance from arr(0) to the last point; both the Min and the Max branch reduce to this.
    ''' Example: f_h 10, l_h 12, len1 3 and len2 1 give 11.5. It returns f_h when the heights match
    ''' or len1 is 0, l_h when only len2 is 0, and 0 when no positive height exists. arr needs at
    ''' least two points.
    ''' </summary>
    Function psm_get_FL_H(ByRef arr As List(Of Point3d)) As Double
        Dim f_h As Double = 0
        Dim l_h As Double = 0
        Dim defH = 0.0
        For i As Integer = 0 To arr.Count - 1
            If arr(i).Z > defH Then
                f_h = arr(i).Z
                Exit For
            End If
        Next
        For i As Integer = arr.Count - 1 To 0 Step -1
            If arr(i).Z > defH Then
                l_h = arr(i).Z
                Exit For
            End If
        Next
        If f_h > defH And l_h > defH Then

            If f_h <> l_h Then
                Dim p = New Point2d(arr(0).X, arr(0).Y)
                Dim len1 = p.GetDistanceTo(New Point2d(arr(1).X, arr(1).Y))
                Dim len2 = p.GetDistanceTo(New Point2d(arr(arr.Count - 1).X, arr(arr.Count - 1).Y))
                If len1 <> 0 And len2 <> 0 Then


                    Dim newH = ((l_h - f_h) * len1) / (len1 + len2)
                    Dim newH1 = Math.Min(f_h, l_h) + newH
                    If l_h < f_h Then newH1 = Math.Max(f_h, l_h) + newH
                    Return newH1
                ElseIf len1 = 0 Then
                    Return f_h
                ElseIf len2 = 0 Then
                    Return l_h
                End If
            Else

                Return f_h
            End If
        End If

        Return defH
    End Function

    ''' <summary>
    ''' Interpolates each inner empty run by plan distance measured along the points. val1 is the
    ''' last positive height seen before the run and val2 is the first positive height after it.
    ''' Example: heights 10, 0, 0, 13 at unit spacing become 10, 11, 12, 13. Equal end heights give
    ''' a flat run, and a run with no known height after it is left untouched. A run must not start
    ''' at index 0, because the distance sum reads arr(st_ind - 1).
    ''' </summary>
    Public Sub psm_Mid_setH(ByRef arr As List(Of Point3d))
        Dim defH = 0.0
        Dim st_ind = 0
        Dim val1 = arr(0).Z
        For i As Integer = 0 To arr.Count - 1
            Dim valms As Double = arr(i).Z
            If valms > defH Then val1 = arr(i).Z
            If valms <= defH Then
                st_ind = i
                For j As Integer = i + 1 To arr.Count - 1
                    Dim val2 As Double = arr(j).Z
                    Dim lastInd = j - 1
                    If arr(j).Z > defH Or arr(j).Z = 1 Then
                        For k As Integer = st_ind To lastInd
                            If val1 = val2 Then
                                arr(k) = New Point3d(arr(k).X, arr(k).Y, arr(j).Z)
                            Else
                                Dim len1 As Double = 0
                                Dim len2 As Double = 0
                                For ls1 As Integer = st_ind - 1 To k - 1
                                    len1 = len1 + psm_get_len2d(arr(ls1), arr(ls1 + 1))
                                Next
                                For ls2 As Integer = k To lastInd
                                    len2 = len2 + psm_get_len2d(arr(ls2), arr(ls2 + 1))
                                Next
                                ' A point with zero distance on either side keeps its empty
                                ' height.
                                If len1 <> 0 And len2 <> 0 Then
                                    Dim newH = ((val2 - val1) * len1) / (len1 + len2)
                                    Dim newH1 = Math.Min(val1, val2) + newH
                                    If val2 < val1 Then newH1 = Math.Max(val1, val2) + newH
                                    arr(k) = New Point3d(arr(k).X, arr(k).Y, newH1)
                                End If
                            End If
                        Next
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Plan distance between the two points; Z is ignored.
    ''' </summary>
    Function psm_get_len2d(p1 As Point3d, p2 As Point3d) As Double
        Dim dx = Math.Abs(p1.X - p2.X)
        Dim dy = Math.Abs(p1.Y - p2.Y)
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function

    ''' <summary>
    ''' Sets a global width of 0.5 on polylines whose elevation is positive and a whole or half
    ''' number, and counts those at elevation 0.
    ''' </summary>
    <CommandMethod("PSM_VERT_SET_W50", CommandFlags.Modal)>
    Public Sub COMM_VER_SET_W50()

        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите объект вертикальной планировки", "LWPOLYLINE", "*", "")

        If ss Is Nothing Then Exit Sub
        Dim lay_ As String = ""
        Try
            ' The layer of the first selected entity is only used in the confirmation prompt; if
            ' it cannot be read, the command ends.
            lay_ = acadnet_Primitive_GetByID(ss(0).ObjectId, Nothing, "", Nothing).Layer
        Catch ex As Exception
            Exit Sub
        End Try
        ' Answering anything but Yes replaces the selection with the result of
        ' acadnet_primitive_Select for LWPOLYLINE.
        If (MsgBox("Найдено " & ss.Count & " полилиний в слое " & lay_ & ".Расставить ширину для полилиний только этого слоя?", vbYesNo) <> vbYes) Then
            ss = acadnet_primitive_Select("", "LWPOLYLINE", "", Nothing)
        End If
        If Not ss Is Nothing Then
            Dim n_ As Integer = 0
            Dim n2 As Integer = 0
            For Each ed As SelectedObject In ss
                Dim pline As Polyline = acadnet_Primitive_GetByID(ed.ObjectId, Nothing, "", Nothing)
                ' Example: elevation 12.5 gives Fix 12 and remainder 0.5, so the polyline is
                ' widened; 12.3 leaves a remainder of about 0.3 and is skipped.
                Dim u1 = CInt(Fix(pline.Elevation))
                Dim d2 = pline.Elevation - u1
                If pline.Elevation = 0 Then n2 = n2 + 1
                If pline.Elevation > 0 And (d2 = 0 Or d2 = 0.5) Then
                    acadnet_primitive_SetGlobalWeight(pline.Handle.ToString, 0.5)
                    n_ = n_ + 1
                End If
            Next
            ' The report appears only when at least one polyline was widened.
            If n_ > 0 Then
                MsgBox("обработано " & n_ & " объектов" & vbCr & "Найдено " & n2 & " объектов уровня = 0")
            End If
        End If
    End Sub


    ''' <summary>
    ''' The two border commands differ only in the flag they pass to COMM_BIM_BORD.
    ''' </summary>
    <CommandMethod("PSM_BIM_BORD_RED", CommandFlags.Modal)>
    Public Sub COMM_BIM_BORD_RED()
        COMM_BIM_BORD(True)
    End Sub
    <CommandMethod("PSM_BIM_BORD", CommandFlags.Modal)>
    Public Sub COMM_BIM_BORD_BLK()
        COMM_BIM_BORD(False)
    End Sub

    <CommandMethod("PSM_BIM_LESN", CommandFlags.Modal)>
    Public Sub COMM_BIM_LESTNICA()

        ' Calls COMM_BIM_LESTNICA_1 with no entity again and again until it returns False.
        While COMM_BIM_LESTNICA_1(Nothing)
        End While
    End Sub

    <CommandMethod("PSM_BIM_LESNS", CommandFlags.Modal)>
    Public Sub COMM_BIM_LESTNICA_S()

        ' Calls COMM_BIM_LESTNICA_1 once for each selected contour, ignoring what it returns.
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите контур сооружения лестницы", "LWPOLYLINE", "*", "")
        If Not ss Is Nothing Then
            For Each ed As SelectedObject In ss
                Dim pl As Entity = acadnet_Primitive_GetByID(ed.ObjectId, Nothing, "", Nothing)
                COMM_BIM_LESTNICA_1(pl)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds the first text whose insertion point lies inside pl and parses it as a height label.
    ''' "a:b" sets val1 to a and val2 to b, while a single number sets val1 and makes val2 0; for
    ''' example, "147.5:149" yields 147.5 and 149. Returns False when no text lies inside, or when
    ''' the first text inside fails to parse, in which case later texts are not tried.
    ''' </summary>
    Public Function FindTextFromInPolygone(pl As Entity, tt As SelectionSet, ByRef val1 As Double, ByRef val2 As Double) As Boolean
        Dim dbt As DBText
        For Each ed As SelectedObject In tt
            dbt = acadnet_Primitive_GetByID(ed.ObjectId, Nothing, "", Nothing)
            Dim errCnt = New Integer()
            ' The contour's coordinates are loaded again for each text examined.
            Dim pl2D As piket = acad_Primitive_Load_CoordPolyLine2D(pl.Handle.ToString, -1, errCnt, False, False, False, False, False)
            Dim pt_ = New piket(dbt.Position.X, dbt.Position.Y)
            If Not pl2D Is Nothing And Not pt_ Is Nothing Then
                If pl2D.InPolygon(pt_.x, pt_.y) = True Then
                    If psm_function_system.Str_FindSubStr(dbt.TextString, ":", True, 0) Then
                        Dim vals = dbt.TextString.Split(":"c)
                        Try
                            val1 = psm_function_system._CDBL(vals(0))
                            val2 = psm_function_system._CDBL(vals(1))
                            Return True
                        Catch ex As Exception
                            Return False
                        End Try

                    Else
                        Try
                            val1 = psm_function_system._CDBL(dbt.TextString)
                            val2 = 0
                            Return True
                        Catch ex As Exception
                            Return False
                        End Try
                    End If
                End If
            End If
        Next
        Return False
    End Function

    <CommandMethod("PSM_BIM_STENA", CommandFlags.Modal)>
    Public Sub COMM_BIM_STENA()

        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите контур сооружения", "LWPOLYLINE", "*", "")
        If Not ss Is Nothing Then
            Dim ss_t As SelectionSet = acadnet_getSelectUserSet("Укажите текст отметки низа сооружения", "TEXT", "*", "")
            If Not ss_t Is Nothing Then
                Dim non_ As Integer = 0
                For Each ed As SelectedObject In ss
                    Dim pl As Entity = acadnet_Primitive_GetByID(ed.ObjectId, Nothing, "", Nothing)
                    If TypeOf pl Is Polyline Then
                        Dim nlow As Double = 0
                        Dim ntop As Double = 0
                        ' Example: a contour at elevation 150 with the label "147.5:149" gives
                        ' clow 2.5 and ctop 1; a label without a second value leaves ctop at 0. A
                        ' contour with no usable label is moved to _PSM_ERROR_POLYGONE and
                        ' counted, while entities that are not a Polyline are skipped without
                        ' being counted.
                        If FindTextFromInPolygone(pl, ss_t, nlow, ntop) Then
                            Dim clow = CType(pl, Polyline).Elevation - nlow
                            Dim ctop As Double = 0
                            If ntop <> 0 Then
                                ctop = CType(pl, Polyline).Elevation - ntop
                            End If
                            COMM_VERTICAL_STENA(pl, clow, ctop)
                        Else
                            acadnet_primitive_SetLayer(pl.Handle.ToString, "_PSM_ERROR_POLYGONE")
                            non_ = non_ + 1
                        End If
                    End If
                Next

                If non_ > 0 Then
                    MsgBox(non_ & " отметок низа не найдено")
                End If
            End If
        End If
    End Sub

    <CommandMethod("PSM_BIM_STENA_1", CommandFlags.Modal)>
    Public Sub COMM_BIM_LESTNICA_1()
        ' Calls COMM_VERTICAL_STENA with no entity and the values 5 and 0 until it returns False.
        While COMM_VERTICAL_STENA(Nothing, 5, 0)
        End While
    End Sub


End Class
End Namespace
