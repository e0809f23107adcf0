' Manages the cross-section libraries and computes plan geometry for the network tools. CanAddSec,
' COMM_SEC_MOVE, COMM_SEC_ADD_COPY and COMM_SEC_ADD_CNEW each build or copy a section and check
' that its name is unique in the target library. They then hand it to COMM_SEC_POST, which adds
' it, refreshes the main form's section trees and saves the library. The remaining routines
' compute arc radii, scan triangles along an axis, and set bounds for the local index grid.
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.Libs
Imports System.Math
Imports System.Runtime.InteropServices
Imports psm_atm.psm_function_system
Imports psm_dc.psm_dc
Imports obmevel.psm_knl.xl_excel
Imports psm_atm.psm_sys
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports System.Windows.Controls
Imports System.Windows

Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Names are compared trimmed and case-insensitively, so " sec1" clashes with "SEC1". On a
    ''' clash the user is told, and the caller should stop.
    ''' </summary>
    Public Shared Function CanAddSec(ByVal Dest As Libs, ByVal NewName As String) As Boolean
        Dim CanAddToLib As Boolean = True
        For Each eS As psm_Universal_Sec In Dest.Secs
            If eS.Name.ToUpper.Trim = NewName.ToUpper.Trim Then
                CanAddToLib = False
                Exit For
            End If
        Next
        If CanAddToLib = False Then
            psm_Msg_Box("Сечение с таким именем уже есть!", MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False
        End If
        Return CanAddToLib
    End Function
    ''' <summary>
    ''' Does nothing, not even add the section, when the main form is absent. The counts of both
    ''' psm_lib and psm_lib_remote are refreshed whichever library lb is. Tree rebuild failures are
    ''' ignored so that the save still runs.
    ''' </summary>
    Public Shared Sub COMM_SEC_POST(ByVal NewSec As psm_uni_Sec.psm_Universal_Sec, ByRef lb As Libs, ByVal SaveDWG As Boolean)
        If Fmain_ Is Nothing Then Return

        lb.Secs.Add(NewSec)
        COMM_RELOAD_SEC_TREE()
        Fmain_.EditText_Node("SEC_KEY", "Поперечники проекта", psm_lib.Secs.Count)
        Fmain_.EditText_Node("SEC_KEY_REMOTE", "Шаблоны поперечников", psm_lib_remote.Secs.Count)
        Fmain_.dTree.Nodes.Clear()
        Try
            Fmain_.MoveNode(Fmain_.dTree, "SEC_KEY")
        Catch ex As Exception

        End Try
        Try
            Fmain_.MoveNode(Fmain_.dTree, "SEC_KEY_REMOTE")
        Catch ex As Exception

        End Try

        ' The library is saved into the drawing or to disk only after the tree is refreshed.
        If SaveDWG = True Then
            lb.SaveLocalDWG()
        Else
            lb.SaveLocalDisk()
        End If

    End Sub

    Public Shared Sub COMM_SEC_MOVE(ByVal Source As Libs, ByRef lb As Libs, ByVal CopyAddName As String, ByVal SaveDWG As Boolean)

        Dim NewSec As psm_uni_Sec.psm_Universal_Sec = Nothing
        Try
            ' The copy comes from Source, but the name check is made against lb. Errors are
            ' shown to the user, and a Nothing copy ends the call.
            NewSec = Source.Secs.Item(psm_Vars.ActiveSecIndex).Copy

            NewSec.Name = NewSec.Name & CopyAddName
        Catch ex As Exception
            psm_Msg_Box(ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
        If NewSec Is Nothing Then Exit Sub
        If CanAddSec(lb, NewSec.Name) = False Then Exit Sub
        COMM_SEC_POST(NewSec, lb, SaveDWG)

    End Sub

    ''' <summary>
    ''' Duplicates the active section inside the same library, appending CopyAddName to its name.
    ''' For example, "Sec1" with suffix "_2" becomes "Sec1_2", and the copy is rejected if that name
    ''' already exists.
    ''' </summary>
    Public Shared Sub COMM_SEC_ADD_COPY(ByRef Lb As Libs, ByVal CopyAddName As String, ByVal SaveDWG As Boolean)
        Dim NewSec As psm_uni_Sec.psm_Universal_Sec = Nothing
        Try
            NewSec = Lb.Secs.Item(psm_Vars.ActiveSecIndex).Copy
            NewSec.Name = NewSec.Name & CopyAddName
        Catch ex As Exception
            psm_Msg_Box("Ошибка №51" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
        If NewSec Is Nothing Then Exit Sub
        If CanAddSec(Lb, NewSec.Name) = False Then Exit Sub
        COMM_SEC_POST(NewSec, Lb, SaveDWG)
    End Sub
    ''' <summary>
    ''' A fresh empty section is created under NewName and rejected when the name is already taken.
    ''' </summary>
    Public Shared Sub COMM_SEC_ADD_CNEW(ByRef Lb As Libs, ByVal SaveDWG As Boolean, ByVal NewName As String)
        Dim NewSec As New psm_Universal_Sec
        NewSec.Name = NewName
        If NewSec Is Nothing Then Exit Sub
        If CanAddSec(Lb, NewSec.Name) = False Then Exit Sub
        COMM_SEC_POST(NewSec, Lb, SaveDWG)
    End Sub

    ''' <summary>
    ''' Returns the sections referenced by a heating-network route that are missing from the project
    ''' library psm_lib, matched by name. Other route types give an empty collection. Each pipe's
    ''' prSecSt is checked first, then the route's default section, and a name already collected is
    ''' not added twice.
    ''' </summary>
    Public Shared Function Get_remote_secFrom_trassa(ByVal trs As psm_Kernel.Trassa, ByRef msg As String) As SecUserCollection
        Dim ret_sec As New SecUserCollection
        If trs.TypeComm <> "Теплосеть" Then Return ret_sec
        Try
            With trs.Trubs
                For i = 0 To .Count - 1
                    Dim myS As psm_uni_Sec.psm_Universal_Sec = .Item(i).prSecSt
                    If myS Is Nothing = False Then
                        Dim findSec = psm_lib.Secs.FindByName(myS.Name)
                        If findSec Is Nothing Then
                            If ret_sec.Count > 0 Then
                                Dim findSec2 = ret_sec.FindByName(myS.Name)
                                If findSec2 Is Nothing Then
                                    ret_sec.Add(myS)
                                End If
                            Else
                                ret_sec.Add(myS)
                            End If
                        End If
                    End If
                Next

                If trs.prdefSec Is Nothing = False Then
                    Dim findSec = psm_lib.Secs.FindByName(trs.prdefSec.Name)
                    If findSec Is Nothing Then
                        If ret_sec.Count > 0 Then
                            Dim findSec2 = ret_sec.FindByName(trs.prdefSec.Name)
                            If findSec2 Is Nothing Then
                                ret_sec.Add(trs.prdefSec)
                            End If
                        Else
                            ret_sec.Add(trs.prdefSec)
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
        End Try
        ' msg is rebuilt from whatever was collected, even if the scan above was cut short by an
        ' exception.
        msg = ""
        For i = 0 To ret_sec.Count - 1
            msg = msg & ret_sec.Item(i).Name & vbCrLf
        Next
        ' The marker trick drops only the trailing line break. "A" & vbCrLf & "B" & vbCrLf becomes
        ' "A" & vbCrLf & "B".
        If msg <> "" Then
            msg = msg & "EndStr"
            msg = msg.Replace(vbCrLf & "EndStr", "")
        End If
        Return ret_sec
    End Function
    ''' <summary>
    ''' Treats p1-p3 as a chord and p2 as a point on its perpendicular bisector, and returns the
    ''' radius of the circle through all three. For p1(0,0), p2(3,4), p3(6,0): Hyp=5, Katet=3, R1=4,
    ''' so R=(16+9)/8=3.125.
    ''' </summary>
    Public Shared Function Calc_R_by_2Chords(ByVal p1 As piket, ByVal p2 As piket, ByVal p3 As piket)

        Dim Hyp As Double = Sqrt((p1.x - p2.x) * (p1.x - p2.x) + (p1.y - p2.y) * (p1.y - p2.y))
        Dim Katet As Double = Sqrt((p1.x - p3.x) * (p1.x - p3.x) + (p1.y - p3.y) * (p1.y - p3.y)) / 2
        ' R1 is the distance from p2 to the midpoint of the chord.
        Dim R1 As Double = Sqrt(Hyp * Hyp - Katet * Katet)
        ' A near-zero height means the points are almost collinear, and no radius is returned
        ' (-1).
        If R1 <= 0.01 Then
            Return -1
        End If
        Dim R As Object
        Try
            R = (R1 * R1 + Katet * Katet) / (2 * R1)
        Catch ex As Exception
            R = -1
        End Try
        Return R
    End Function

    ''' <summary>
    ''' Places two points at distance Lmin from a vertex, Ang degrees apart, and returns the radius
    ''' of the circle through the vertex and both points. For Ang=90 and Lmin=10: the chord is
    ''' √200≈14.14, Katet≈7.07, R1≈7.07 and R≈7.07.
    ''' </summary>
    Public Shared Function Calc_R_ByAngel(ByVal Ang As Double, ByVal Lmin As Double) As Double

        Dim alf As Double = Ang * PI / 180.0
        ' The law of cosines gives the squared chord between the two points.
        Dim cRad As Double = 2 * Lmin * Lmin * (1 - Cos(alf))
        Dim Hyp As Double = Sqrt(cRad)
        Dim Katet As Double = Hyp / 2
        Dim R1 As Double = Sqrt(Lmin * Lmin - Katet * Katet)
        If R1 <= 0.01 Then
            Return -1
        End If
        Dim R = -1.0
        Try
            R = (R1 * R1 + Katet * Katet) / (2 * R1)
        Catch ex As Exception
            R = -1
        End Try
        Return R
    End Function


    ''' <summary>
    ''' The mode "по конструкции" turns on the flag passed to the zone getter. Existing lines use
    ''' ExHZone, and projected lines use prHZone at station prX.
    ''' </summary>
    Public Shared Function GetZone_(ByVal c As Communic, _
                                    ByVal exist As Boolean, _
                                    ByVal mode As String, _
                                    ByVal prX As Double) As piket
        If exist Then
            Return c.ExHZone(mode = "по конструкции")
        Else
            Return c.prHZone(prX, mode = "по конструкции")
        End If
    End Function
    ''' <summary>
    ''' Walks along the segment from ln to ln.base in steps of H_scan, collecting triangles through
    ''' NextTrg and CurrentPikets, and records the farthest crossing in MaxLen. It does nothing when
    ''' indexRange is not built.
    ''' </summary>
    Public Shared Sub MakeTrgModelByAxe(ByVal ln As piket, _
                                        ByVal H_scan As Integer, _
                                 ByRef NextTrg As piket, ByVal onlyNode As Boolean)
        'последовательно сдвигая настоящую ось с щагом Н_scan
        'бежим по оси, пока находим фундамент, меняем тек координаты
        'находим все треугольники которые пересекаются с последующими точками этим сегментом
        'проверяем когда перестанем пересекать, фиксируем максимум удаления
        'В результате получим массив треугольников которые входят в обсчет.
        'макс удаление и список последних вершин

        Dim staylast As Boolean
        Dim cPip As piket = ln.Copy(True)
        staylast = False
        Dim MaxLen As Double = 0

        If indexRange Is Nothing Then
            Exit Sub
        End If

        ' A triangle that already holds both ends of the segment needs no scan. Otherwise scanning
        ' resumes one step past its last crossing.
        If NextTrg Is Nothing = False Then
            If NextTrg.InTreang(ln) And NextTrg.InTreang(ln.base) Then
                Exit Sub
            End If
            Dim sP = GetLastCrossPnt(ln, NextTrg)
            If sP Is Nothing = False Then
                cPip = sP
                MaxLen = ln.Len(cPip) + H_scan
                cPip = ln.PiketByLen(MaxLen)
            End If

        End If

        Do
            ' Once the scan point reaches ln.Len(Nothing), it is snapped to ln.base and this pass
            ' becomes the last.
            staylast = cPip.Len(ln) >= ln.Len(Nothing)

            If staylast = True Then
                cPip = ln.base.Copy(True)
            End If
            Dim i As Integer = 0
            Dim cStay As Integer = 0
            ' Fetches local points around cPip with a growing index i, at most four tries. It
            ' stops early when a triangle is found or cStay reaches 2.
            Do
                Dim nP As piket = Nothing
                CurrentPikets = index_get_Local_Pikets(cPip, i)
                NextTrg = NextFindTrg(cPip, cStay = 1, nP)
                i = i + 1

                If (nP Is Nothing = False) Or (NextTrg Is nP = False) Then
                    cStay = cStay + 1
                End If

            Loop Until (i = 4) Or (cStay = 2) Or (NextTrg Is Nothing = False)
            If NextTrg Is Nothing = False Then
                Dim sP = GetLastCrossPnt(ln, NextTrg)
                If sP Is Nothing = False Then
                    ' MaxLen only grows, so the scan never moves backwards. With H_scan=5 and a
                    ' crossing at 7, the next probe is at 12.
                    If ln.Len(sP) > MaxLen Then
                        MaxLen = ln.Len(sP)
                    End If
                End If
            End If
            MaxLen = MaxLen + H_scan
            cPip = ln.PiketByLen(MaxLen)
            ' In node-only mode each later probe goes straight to the segment end.
            If onlyNode = True Then
                cPip = ln.base
            End If

        Loop Until staylast = True Or PntInLastTrg(ln.base, NextTrg) = True
    End Sub
    ''' <summary>
    ''' Looks up the drawing primitive by the point's handle. It reports True only when that
    ''' primitive's layer matches "_PSM_GORIZONTALI".
    ''' </summary>
    Public Shared Function isPiketAdd(ByVal p As piket) As Boolean
        Dim pr As Object = ObjAcfNet.acadnet_Primitive_GetByHandle(p.ID)
        If pr Is Nothing = False Then
            If Str_FindSubStr(pr.Layer, "_PSM_GORIZONTALI", True, 3) = True Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the bounding box of all filled LocalRange cells as a line from its lower-left to its
    ''' upper-right corner. Each cell spans pos to pos+SizeLocal. Cells at (0,0) and (100,50) with
    ''' SizeLocal 100 give (0,0)-(200,150).
    ''' </summary>
    Public Shared Function psm_Get_Range_All_Plan() As piket
        Try
            Dim r1 As New piket(Double.MaxValue, Double.MaxValue, Nothing, Nothing, Nothing, Nothing, "")
            Dim r2 As New piket(Double.MinValue, Double.MinValue, Nothing, Nothing, Nothing, Nothing, "")
            For i = 0 To UBound(psm_Vars.LocalRange, 1)
                For j = 0 To UBound(psm_Vars.LocalRange, 2)
                    If LocalRange(i, j) Is Nothing = False Then
                        r1.x = Min(r1.x, LocalRange(i, j).pos.x)
                        r1.y = Min(r1.y, LocalRange(i, j).pos.y)

                        r2.x = Max(r2.x, LocalRange(i, j).pos.x + psm_Vars.SizeLocal)
                        r2.y = Max(r2.y, LocalRange(i, j).pos.y + psm_Vars.SizeLocal)
                    End If
                Next
            Next
            Return MakeLine(r1, r2)
        Catch ex As Exception
            ' On any error a fixed 10×10 box at the origin is returned.
            Return MakeLine(New piket(0, 0, Nothing, Nothing, Nothing, Nothing, ""), New piket(10, 10, Nothing, Nothing, Nothing, Nothing, ""))
        End Try
    End Function
    ''' <summary>
    ''' Like the other Index_SetMaxMin routines, this widens minp and maxp in place, so the caller
    ''' must seed them first.
    ''' </summary>
    Public Shared Sub Index_SetMaxMin_Piket(ByVal pks As psm_Kernel.arrPikets,
                                            ByRef minp As piket, ByRef maxp As piket)
        With pks
            For j = 0 To pks.Count - 1
                minp.x = Min(minp.x, pks(j).x)
                minp.y = Min(minp.y, pks(j).y)
                maxp.x = Max(maxp.x, pks(j).x)
                maxp.y = Max(maxp.y, pks(j).y)
            Next
        End With
    End Sub
    Public Shared Sub Index_SetMaxMin_Figure(ByVal figures As psm_Kernel.arrPikets, _
                                             ByRef minp As piket, ByRef maxp As piket)
        Dim r As piket
        For j = 0 To figures.Count - 1
            ' ClientRect(1) is read as x,y for the lower corner and base for the upper corner.
            r = figures(j).ClientRect(1)
            minp.x = Min(minp.x, r.x)
            minp.y = Min(minp.y, r.y)
            maxp.x = Max(maxp.x, r.base.x)
            maxp.y = Max(maxp.y, r.base.y)
        Next
    End Sub
    Public Shared Sub Index_SetMaxMin_ExLine(ByVal eLines As Communics, _
                                             ByRef minp As piket, ByRef maxp As piket)
        Dim r As piket
        For j = 0 To eLines.Count - 1
            r = eLines.Item(j).AXE.ClientRect(1)
            minp.x = Min(minp.x, r.x)
            minp.y = Min(minp.y, r.y)
            maxp.x = Max(maxp.x, r.base.x)
            maxp.y = Max(maxp.y, r.base.y)
        Next
    End Sub
    ''' <summary>
    ''' Besides widening the bounds, this compares each line's lower corner with the first line's.
    ''' When either axis differs by more than 16000, it warns and names the first line's file and
    ''' the first offending route's file.
    ''' </summary>
    Public Shared Sub Index_SetMaxMin_PrLine(ByVal pLines As Communics, _
                                             ByRef minp As piket, ByRef maxp As piket)
        If pLines Is Nothing Then Exit Sub
        Dim StartDistancePiket As piket = Nothing
        Dim msg1 As String = ""
        Try
            StartDistancePiket = pLines.Item(0).AXE.PlanSegment.ClientRect(1)
            If pLines.Item(0).MyTrassa Is Nothing = False Then
                ' Stripping the text "нет данных" leaves an empty string when no file is known,
                ' and the solution name is then used.
                Dim file_once As String = pLines.Item(0).MyTrassa.PublicFile.Trim.Replace("нет данных", "")
                file_once = IIf(file_once <> "", file_once, pLines.Item(0).MyTrassa.SolutionName)
                msg1 = "1) " & file_once & vbCrLf & " и " & vbCrLf & "2)"
            End If
        Catch ex As Exception
        End Try
        Dim msg As String = "Ошибка 107: Расстояние между сетями более 16000 метров " & vbCrLf &
                           "Проверьте файлы проектные решения:" & vbCrLf

        Dim msg2 = ""
        For Each c As Communic In pLines
            Dim r As piket = c.AXE.PlanSegment.ClientRect(1)
            minp.x = Min(minp.x, r.x)
            minp.y = Min(minp.y, r.y)
            maxp.x = Max(maxp.x, r.base.x)
            maxp.y = Max(maxp.y, r.base.y)
            If (StartDistancePiket Is Nothing = False) Then
                If Abs(r.x - StartDistancePiket.x) > 16000 Or Abs(r.y - StartDistancePiket.y) > 16000 Then
                    ' Only the first distant route is named, because msg2 is filled once.
                    If (c.MyTrassa Is Nothing = False) And msg2 = "" Then
                        If c.MyTrassa.PublicFile.Trim.Replace("нет данных", "") <> "" Then
                            msg2 = msg2 & c.MyTrassa.PublicFile & vbCrLf
                        Else
                            msg2 = msg2 & c.MyTrassa.SolutionName & vbCrLf
                        End If
                    End If
                End If
            End If
        Next
        If msg2 <> "" Then
            psm_Msg_Box(msg & msg1 & msg2, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If

    End Sub
    ''' <summary>
    ''' Sizes the local grid from cell-index bounds. szI = max.x − min.x + 1, and ReDim then gives
    ''' indices 0..szI. A failed allocation is reported in kilometres: 200 cells × SizeLocal 100 /
    ''' 1000 = 20 km.
    ''' </summary>
    Public Shared Function SetRangeToLocalSpace(ByRef RetLocal(,) As LocalRect, ByVal min As piket, ByVal max As piket) As Boolean
        Dim szI As Integer = max.x - min.x + 1
        Dim szJ As Integer = max.y - min.y + 1
        ' Reversed bounds produce a negative size, and the grid is left untouched.
        If szI < 0 Or szJ < 0 Then
            Return False
        End If
        Try
            ReDim RetLocal(szI, szJ)

        Catch ex As Exception
            Dim szKm As Double = Math.Round(szI * psm_Vars.SizeLocal / 1000, 2)
            Dim szKmJ As Double = Math.Round(szJ * psm_Vars.SizeLocal / 1000, 2)
            psm_Msg_Box("Облаcть распределения больше допустимой " & vbCrLf &
                        "и составляет " & szKm.ToString & " х " & szKmJ.ToString & "км.", MsgBoxStyle.OkOnly, "ПС Профиль")

            Return False
        End Try
        Return True
    End Function


End Class
End Namespace
