' Registers editor commands and their helpers: exporting the shared picket collection
' mggtPiketsAll to two tab-separated height files, and running interactive routines that repeat
' until they return False. The contour routine picks a boundary polyline, a set of elevated
' polylines and a minimum distance. It then passes the crossings of each polyline with the
' boundary to COMM_PIKET_ADD_MODEL as pickets. Prompt wrappers read a distance, a string or a
' yes/no keyword from the editor. The remaining routines are geometry utilities: sorting points by
' their distance along a polyline, choosing the next vertex by turn angle or accumulated length,
' and spacing points evenly between two 2D points.
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_atm

Namespace PanelCommands
Partial Public Class Commander

    <CommandMethod("PSM_EXPORT_PIKET", CommandFlags.Modal)>
    Public Sub psm_export_piket()
        Dim path_export As String = obmevel.psm_knl.psm_function_system._sys_GetAppPathWork(True) + "\EXPORT_PIKETS\"

        If Not System.IO.Directory.Exists(path_export) Then
            PSM_CREATE_DIRECTORY(path_export)
        End If

        ' The folder is checked again after the creation attempt, so a failed PSM_CREATE_DIRECTORY
        ' is detected by its result and the command stops before any file name is built.
        If System.IO.Directory.Exists(path_export) = False Then
            obmevel.psm_knl.psm_function_system.psm_Msg_Box("Папка не создана. Проверте права доступа доступа", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        Dim ptxt As String
        Dim file_name_XYZ As String
        Dim file_name_YXZ As String

        Dim s_str_XYZ As String
        Dim s_str_YXZ As String

        Dim s_razdel As String

        ' The stamp goes only to the minute, and its fields are not zero-padded. Two exports in
        ' the same minute get the same names, and WriteAllText replaces the earlier files.
        ptxt = Now.Year.ToString & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute

        file_name_XYZ = path_export + "\" + ptxt + "_import_piket_XYZ.txt"
        file_name_YXZ = path_export + "\" + ptxt + "_import_piket_YXZ.txt"

        s_str_XYZ = ""
        s_str_YXZ = ""

        ' Columns are separated by a tab (Chr(9)), and each row ends with CR LF.
        s_razdel = Chr(9)

        ' When mggtPiketsAll is Nothing, no file is written and no message is shown.
        If Not mggtPiketsAll Is Nothing Then
            For I As Integer = 0 To mggtPiketsAll.Count - 1
                ' The "000.000" pattern pads the integer part to three digits, so 12.5 becomes
                ' "012.500". The decimal separator follows the current culture.
                Dim X_t As String = Format$(mggtPiketsAll(I).x, "000.000")
                Dim y_t As String = Format$(mggtPiketsAll(I).y, "000.000")

                ' A picket can give up to two rows, one for H1 and one for H2 when each is
                ' present; both rows share the same X and Y. A row is kept only when its formatted
                ' height compares greater than HErrVAl().
                If Not mggtPiketsAll(I).H1 Is Nothing Then
                    Dim H1 As String = Format$(mggtPiketsAll(I).H1.H, "000.00")
                    If H1 > HErrVAl() Then
                        ' Both strings receive the same rows. The YXZ file only swaps the first
                        ' two columns.
                        s_str_XYZ = s_str_XYZ + X_t + s_razdel + y_t + s_razdel + H1 + Chr(13) + Chr(10)
                        s_str_YXZ = s_str_YXZ + y_t + s_razdel + X_t + s_razdel + H1 + Chr(13) + Chr(10)
                    End If
                End If

                If Not mggtPiketsAll(I).H2 Is Nothing Then
                    Dim H2 As String = Format$(mggtPiketsAll(I).H2.H, "000.00")
                    If H2 > HErrVAl() Then
                        s_str_XYZ = s_str_XYZ + X_t + s_razdel + y_t + s_razdel + H2 + Chr(13) + Chr(10)
                        s_str_YXZ = s_str_YXZ + y_t + s_razdel + X_t + s_razdel + H2 + Chr(13) + Chr(10)
                    End If
                End If
            Next

            Try
                ' Both files are written in code page 1251, and a failed write is reported and ends the command.
                System.IO.File.WriteAllText(file_name_XYZ, s_str_XYZ, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception
                obmevel.psm_knl.psm_function_system.psm_Msg_Box("Не удалось записать файл:" + vbCrLf + file_name_XYZ + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End Try

            ' The second file is attempted only if the first write succeeded, because a failure
            ' exits the command.
            Try
                System.IO.File.WriteAllText(file_name_YXZ, s_str_YXZ, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception
                obmevel.psm_knl.psm_function_system.psm_Msg_Box("Не удалось записать файл:" + vbCrLf + file_name_YXZ + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End Try

            ' The confirmation lists both paths and appears only when both files exist after
            ' writing.
            If System.IO.File.Exists(file_name_XYZ) = True And System.IO.File.Exists(file_name_YXZ) = True Then
                obmevel.psm_knl.psm_function_system.psm_Msg_Box("Созданы файлы с отметками:" + vbCrLf + file_name_XYZ + vbCrLf + file_name_YXZ, MsgBoxStyle.OkOnly, "ПС Профиль")


            End If

        End If
    End Sub
    <CommandMethod("PSM_BOX", CommandFlags.Modal)>
    Public Sub COMMAND_ADD_TREANG_BOX()
        Try
            ' The shared LastFixedValPiketH1orH1 is reset to -1 before each run. Any exception
            ' from COMM_ADD_TREANG_BOX is reported with the same message about the elevation set
            ' not being loaded.
            LastFixedValPiketH1orH1 = -1
            Dim _savetomasbox As Boolean
            psm_Cmd.psm_commads.COMM_ADD_TREANG_BOX(_savetomasbox)
        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Набор отмекток не загружен в программу Профиль. " & vbCrLf & "Запустите программу Профиль.", MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub

    <CommandMethod("PSM_SNOS_CONTUR", CommandFlags.Modal)>
    Public Sub COMM_SNOS_CONTUR()
        ' Each pass handles one boundary. The loop ends on the first False, which the function
        ' returns when a pick is abandoned, the entity is not a polyline, the selection is empty
        ' or the distance is not positive.
        Do Until ((COMM_SNOS_CONTUR_F() = False))
        Loop

    End Sub

    ''' <summary>
    ''' The prompt status is not checked; Value is returned as is, and 0 is returned only if reading
    ''' it throws.
    ''' </summary>
    Public Shared Function acadnet_getDistance(ByVal User_Msg As String) As Double
        Dim dc_doc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get()
        Dim dc_Editor As HostMgd.EditorInput.Editor = dc_doc.Editor
        Dim dc_Opt As New HostMgd.EditorInput.PromptDistanceOptions(vbCrLf & User_Msg & ": ")
        Dim dc_res As HostMgd.EditorInput.PromptDoubleResult

        dc_res = dc_Editor.GetDistance(dc_Opt)

        Try
            acadnet_getDistance = dc_res.Value
        Catch ex As Exception
            acadnet_getDistance = 0
        End Try

    End Function
    Public Shared Function acadnet_getString(ByVal User_Msg As String) As String
        Dim dc_doc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get()
        Dim dc_Editor As HostMgd.EditorInput.Editor = dc_doc.Editor
        Dim dc_Opt As New HostMgd.EditorInput.PromptStringOptions(vbCrLf & User_Msg & ": ")
        Dim dc_res As HostMgd.EditorInput.PromptResult

        dc_res = dc_Editor.GetString(dc_Opt)

        Try
            acadnet_getString = dc_res.StringResult
        Catch ex As Exception
            acadnet_getString = 0
        End Try

    End Function

    ''' <summary>
    ''' The keywords are offered as the only choices, and the chosen keyword text is returned as a
    ''' string rather than a Boolean.
    ''' </summary>
    Public Shared Function acadnet_GetBoolYesNo(ByVal User_Msg As String) As String
        Dim dc_doc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get()
        Dim dc_Editor As HostMgd.EditorInput.Editor = dc_doc.Editor
        Dim Options As New HostMgd.EditorInput.PromptKeywordOptions(vbCrLf & User_Msg & ": ")
        Dim Result As HostMgd.EditorInput.PromptResult

        Options.Keywords.Add("Да")
        Options.Keywords.Add("Нет")

        Result = dc_Editor.GetKeywords(Options)

        Try
            acadnet_GetBoolYesNo = Result.StringResult
        Catch ex As Exception
            acadnet_GetBoolYesNo = 0
        End Try

    End Function

    Function COMM_SNOS_CONTUR_F() As Boolean
        Dim pdb As Teigha.DatabaseServices.Database
        pdb = acad_function_net.acadnet_document_GetDatabase()

        Dim Doc_ As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get()

        Dim pDescr As String = Nothing

        Dim ent As Entity
        Dim pl As Polyline
        Dim sset As HostMgd.EditorInput.SelectionSet
        Dim exclude As String
        Dim H_Min As Double
        Dim p_pnts_sn_c As arrPikets
        Dim p_pnts_del_c As piket


        Dim pl_center As piket
        Dim PList As Pikets

        ' The handle of the picked entity comes back in pDescr and is then resolved against the
        ' current database.
        If Not acad_function_net.acadnet_Primitive_GetUserEnt(pDescr, "Укажите полилинию контура", "", False, False) Then
            Return False
        Else
            ent = acad_function_net.acadnet_Primitive_GetByHandle(pDescr, pdb)

            If Not TypeOf (ent) Is Polyline Then
                MsgBox("Это не полилиния")
                Return False
            Else
                pl = DirectCast(ent, Teigha.DatabaseServices.Polyline)
            End If

            exclude = ""
            sset = acadnet_getSelectUserSet("Укажите горизонталь дороги", "LWPOLYLINE", "*", exclude)

            If sset Is Nothing Then
                Return False
            End If

            ' A distance of 0 from the prompt also fails the check below and ends the command
            ' loop.
            H_Min = acadnet_getDistance("Укажите минимальное расстояние")

            If H_Min <= 0 Then
                MsgBox("Расстояние не может быть меньше или равно нулю")
                Return False
            End If

            ' A fresh collection is made on each pass and is filled by COMM_PIKET_ADD_MODEL on the
            ' "_PSM_GORIZONTALI" layer name passed to it.
            p_pnts_sn_c = New arrPikets

            For Each obj As HostMgd.EditorInput.SelectedObject In sset
                If Not obj Is Nothing Then
                    Dim obj_id As Teigha.DatabaseServices.ObjectId = obj.ObjectId
                    Dim h_c As Double
                    pl_center = Nothing
                    exclude = ""

                    Dim plcp As Polyline


                    plcp = acad_function_net.acadnet_Primitive_GetByID(obj_id, Nothing, exclude, pl_center)
                    ' Only polylines with an elevation above 1 are used, and that elevation
                    ' becomes the height of every picket made from them.
                    If plcp.Elevation > 1 Then
                        ' The selected polyline is intersected with the boundary in extended form.
                        ' Its centre is the reference point for the distance filter.
                        PList = acad_function_net.acadnet_primitive_PLCrossPL_ExtendThis(plcp, pl)
                        p_pnts_del_c = acad_function_net.acadnet_primitive_GetCentr_ByEnt(plcp)
                        If Not PList Is Nothing Then
                            For Each cross_pnt As piket In PList
                                ' A crossing is kept only when it lies closer to the polyline's
                                ' centre than H_Min. With H_Min 5, a crossing 3 units from the
                                ' centre is added and one 7 units away is skipped.
                                If cross_pnt.Len(p_pnts_del_c) < H_Min Then
                                    h_c = plcp.Elevation
                                    pl_center = Nothing
                                    psm_Cmd.psm_commads.COMM_PIKET_ADD_MODEL(p_pnts_sn_c, cross_pnt, h_c, 0, False, 0, False, pl_center, "_PSM_GORIZONTALI")
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            Return True

        End If

    End Function
    <CommandMethod("PSM_BIM_CONTUR_H", CommandFlags.Modal)>
    Public Sub COMM_BIM_PODVAL()
        ' Repeats COMM_OPERATION_ONE until it returns False.
        Do Until COMM_OPERATION_ONE() = False
        Loop
    End Sub
    ''' <summary>
    ''' Recursive quicksort with a middle pivot over pnts(First..Last), ordered by arc distance
    ''' along pl. GetDistAtPoint expects points lying on pl. Points at equal distance can end up in
    ''' either order.
    ''' </summary>
    Public Sub SortpointByPolyLine(ByRef pnts As List(Of Point3d), ByVal First As Integer, ByVal Last As Integer, pl As Polyline)

        Dim I As Integer = First
        Dim j As Integer = Last
        Dim pc As Point3d = pnts((First + Last) \ 2)

        Do
            Do While pl.GetDistAtPoint(pnts(I)) < pl.GetDistAtPoint(pc)
                I += 1
            Loop
            Do While pl.GetDistAtPoint(pnts(j)) > pl.GetDistAtPoint(pc)
                j -= 1
            Loop

            If I <= j Then
                SwapP3d(pnts(I), pnts(j))
                I += 1
                j -= 1
            End If
        Loop While I <= j

        If First < j Then SortpointByPolyLine(pnts, First, j, pl)
        If I < Last Then SortpointByPolyLine(pnts, I, Last, pl)

    End Sub

    ''' <summary>
    ''' List elements passed ByRef are copied back into the list by VB after the call, which is how
    ''' the sort swaps entries in place.
    ''' </summary>
    Public Sub SwapP3d(ByRef p1 As Point3d, ByRef p2 As Point3d)
        Dim t As Point3d = p1
        p1 = p2
        p2 = t
    End Sub

    ''' <summary>
    ''' Returns the next vertex index to step to. The last vertex returns itself; a sharp turn at
    ''' the next vertex stops there. Otherwise segment lengths are summed until they reach MinDist.
    ''' With segments 2, 2, 3 and MinDist 5 from index 0, the sums are 2, 4, 7, so index 3 is
    ''' returned.
    ''' </summary>
    Public Function GetNextIndex(ByVal index As Integer, ByVal pl As Polyline, ByVal MinDist As Double) As Integer

        Dim ilen As Double
        Dim pa As piket
        Dim pb As piket

        If index = pl.NumberOfVertices - 1 Then Return pl.NumberOfVertices - 1

        Try
            pa = obmevel.psm_knl.psm_User.functions.MakeLine(New piket(pl.GetPoint2dAt(index).X, pl.GetPoint2dAt(index).Y, Nothing, Nothing, Nothing, Nothing, "", False), New piket(pl.GetPoint2dAt(index + 1).X, pl.GetPoint2dAt(index + 1).Y, Nothing, Nothing, Nothing, Nothing, "", False))
            pb = obmevel.psm_knl.psm_User.functions.MakeLine(New piket(pl.GetPoint2dAt(index + 1).X, pl.GetPoint2dAt(index + 1).Y, Nothing, Nothing, Nothing, Nothing, "", False), New piket(pl.GetPoint2dAt(index + 2).X, pl.GetPoint2dAt(index + 2).Y, Nothing, Nothing, Nothing, Nothing, "", False))
            ' The angle between the two segments is converted from radians to degrees; anything
            ' under 150 degrees counts as a corner. Near the end, index + 2 is out of range, and
            ' the exception skips straight to the length check.
            If 180 * psm_Cmd.psm_commads.COMM_GET_ANGEL(pa, pb) / Math.PI < 150 Then Return index + 1
        Catch ex As Exception
        End Try

        ilen = pl.GetPoint2dAt(index).GetDistanceTo(pl.GetPoint2dAt(index + 1))

        If ilen >= MinDist Then Return index + 1

        For z As Integer = index + 1 To pl.NumberOfVertices - 2
            ilen += pl.GetPoint2dAt(z).GetDistanceTo(pl.GetPoint2dAt(z + 1))
            If ilen >= MinDist Then
                Return z + 1
            End If
        Next
        ' When the remaining length never reaches MinDist, the last vertex is returned.
        Return pl.NumberOfVertices - 1
    End Function

    ''' <summary>
    ''' Adds evenly spaced interior points between p1 and p2, with Z set to -999; the endpoints
    ''' themselves are not added.
    ''' </summary>
    Public Sub ADD_INTERVAL_PIKET(ByRef adds As List(Of Point3d), ByVal Interval As Double, ByVal p1 As Point2d, ByVal p2 As Point2d)
        Dim dst As Double
        Dim ck As Integer
        Dim dx As Double
        Dim dy As Double
        Dim pntX As Double
        Dim pntY As Double
        Dim uu As Integer

        dst = p1.GetDistanceTo(p2)

        ' Gaps up to 1.5 intervals get no points. Otherwise ck = floor(dst / Interval), and the
        ' gap is split into ck + 1 equal parts. With dst 10 and Interval 3, ck is 3, and points
        ' are placed at 2.5, 5 and 7.5, so the spacing can be shorter than Interval.
        If dst > Interval * 1.5 Then
            ck = CInt(Fix(dst / Interval))
            dx = (p2.X - p1.X) / (ck + 1)
            dy = (p2.Y - p1.Y) / (ck + 1)
            pntX = 0
            pntY = 0
            For uu = 0 To ck - 1
                pntX += dx
                pntY += dy
                adds.Add(New Point3d(p1.X + pntX, p1.Y + pntY, -999))
            Next
        End If
    End Sub

End Class
End Namespace
