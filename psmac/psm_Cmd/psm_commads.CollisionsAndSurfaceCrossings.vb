' Finds conflicts along a route's longitudinal profile and rebuilds the route's crossing and
' surface-object data. calc_collision pairs each pipe of a route with each crossing that falls
' inside the pipe's plan span and reports pairs whose height bands overlap or come too close.
' COMM_CALC_ALL_PERES rebuilds the active route's crossings in a fixed order and ends with
' COMM_CALC_POVERHN, which places buildings, pits, supports and other surface objects where they
' cross the route's segments. All of these work on psm_Vars.ActiveTrassa and its Trubs, Pereses
' and Poverhes lists. Arc_Intersect is a standalone helper that intersects a straight segment with
' an arc.
Imports System.Windows.Forms
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_dc.psm_dc_Const
Imports obmevel.psm_sys.attr_function
Imports obmevel.psm_DBAccess
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_interf
Imports obmevel.milania

Namespace psm_Cmd
Partial Public Class psm_commads

    ''' <summary>
    ''' Appends one tab-separated line to Report for each pipe/crossing pair in conflict. Failures
    ''' for a single pair are swallowed, so one bad pair never stops the scan.
    ''' </summary>
    Public Shared Sub calc_collision(ByVal trs As psm_knl.psm_Kernel.Trassa, ByRef Report As List(Of String))
        With trs
            ' Vertical and horizontal profile scales; profile x values are divided by scx to
            ' compare them with plan axis positions.
            Dim scly As Double = .ms.y
            Dim scx As Double = .ms.x
            For i As Integer = 0 To .Trubs.Count - 1
                Dim tr As Communic = .Trubs(i)
                ' A route with no crossing list adds nothing to the report.
                If Not (trs.Pereses Is Nothing) Then
                    For j As Integer = 0 To .Pereses.Count - 1
                        Dim ps As Communic = .Pereses(j)
                        Dim x As Double = ps.ProfPos.x
                        ' Crossings marked autoFutlar are skipped. Example: with scx = 2 and a
                        ' crossing at profile x = 100, the value 50 must lie between the pipe's
                        ' AXE.x and AXE.base.x, say 40 and 60, for the pair to be checked.
                        If (Not ps.autoFutlar And (x / scx >= tr.AXE.x) And (x / scx <= tr.AXE.base.x)) Then
                            Try
                                Dim IsProjectTruba As Boolean = tr.isProjectKabel
                                Dim isProjectPereses As Boolean = ps.isKabel
                                Dim ControlMode As String = psm_Vars.psmSettings.Oforml_ControlMode
                                ' The pipe's height band is taken at the crossing's x, while the
                                ' crossing's own band is taken with x = 0.
                                Dim Hprof As piket = GetZone_(tr, False, ControlMode, x)
                                Dim HProfPereses As piket = GetZone_(ps, True, ControlMode, 0)
                                Try
                                    ' If Hprof is Nothing this line throws, and the empty catch
                                    ' leaves pH1H2 as it was.
                                    ps.pH1H2 = New piket(0, 0, New descrH(Hprof.H1.H, "не определен"), New descrH(Hprof.H2.H, "не определен"), Nothing, Nothing, "", False)
                                Catch ex As Exception
                                End Try
                                If Not Hprof Is Nothing And Not HProfPereses Is Nothing Then
                                    Dim L As Double = 0
                                    Dim Lmin As Double = 0
                                    ' CrossHIntervals returns whether the two height bands overlap
                                    ' and fills L with the distance between them.
                                    Dim CrossH As Boolean = CrossHIntervals(Hprof, HProfPereses, L, Lmin)
                                    Lmin *= scly
                                    Dim tr1 As Trassa = Nothing
                                    Dim tr2 As Trassa = Nothing
                                    Dim P2 As piket = Nothing
                                    Dim S As Integer = 0
                                    Dim ss As Integer
                                    ' Or evaluates both calls, so tr1 and tr2 are both filled even
                                    ' when the first call already returns True. The second call
                                    ' overwrites P2, S and ss.
                                    Dim IsConn As Boolean = psm_User.functions.psm_IsConnect(psm_Vars.ActiveTrassa, tr, False, True, tr1, P2, S, ss) Or psm_User.functions.psm_IsConnect(psm_Vars.ActiveTrassa, tr, True, True, tr2, P2, S, ss)
                                    If Not (ps.MyTrassa Is Nothing) Then
                                        Dim trID As String = ps.MyTrassa.AXE.ID
                                        If (IsConn = True) AndAlso (trID <> "") Then
                                            ' When neither connected route is a remote solution, a
                                            ' connection only counts if the crossing belongs to
                                            ' tr1 or tr2. If either route is remote, or the
                                            ' crossing's route ID is empty, the first result
                                            ' stands.
                                            If (tr1 Is Nothing OrElse tr1.RemoteSolution = False) And (tr2 Is Nothing OrElse tr2.RemoteSolution = False) Then
                                                IsConn = ((tr1 IsNot Nothing AndAlso trID = tr1.AXE.ID) Or (tr2 IsNot Nothing AndAlso trID = tr2.AXE.ID))
                                            End If
                                        End If
                                    End If

                                    ' Destroyed crossings and crossings that are connected to this
                                    ' pipe are never reported.
                                    If Not (ps.CStatus = psm_constants.CStatus.destroyed) And Not IsConn Then
                                        Dim Hminimal As Double = tr.GetDostupMinH(ps)
                                        ' A pair is reported when the bands overlap or the gap is
                                        ' below the pipe's minimum for this crossing. Example: L =
                                        ' 0.35 with Hminimal = 0.5 adds a line whose middle column
                                        ' reads 0.35.
                                        If CrossH Or L < Hminimal Then
                                            Dim st As String = GetInfoTrb(tr) & vbTab & Format(L, "0.00") & vbTab & GetInfoTrb(ps)
                                            Report.Add(st)
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Runs each stage in its own Try, so a failing stage adds a numbered message and the later
    ''' stages still run. When isMsg is False the collected messages are discarded.
    ''' </summary>
    Public Shared Sub COMM_CALC_ALL_PERES(Optional ByVal isMsg As Boolean = True)
        Dim msg As String = ""
        ' Existing crossings first, then project crossings in modes 2 and 3, so the sort below
        ' sees all three sets.
        Try
            COMM_CALC_EXIST_PERES("all", Nothing)
        Catch ex As Exception
            msg += "Ошибка 94. . Ошибка в расчете пересечений с сетями (сущ.)" & vbNewLine & ex.Message & vbNewLine
        End Try
        Try
            COMM_CALC_PR_PERES(2, Nothing)
        Catch ex As Exception
            msg += "Ошибка 95. . Ошибка в расчете пересечений с сетями (проект.)" & vbNewLine & ex.Message & vbNewLine
        End Try
        Try
            COMM_CALC_PR_PERES(3, Nothing)
        Catch ex As Exception
            msg += "Ошибка 96. . Ошибка в расчете пересечений с сетями (проект. с сервера)" & vbNewLine & ex.Message & vbNewLine
        End Try
        ' Sorting by x happens only after every crossing pass has filled the list, and before
        ' Set_Parallel_Next_Peres runs on that list.
        Try
            psm_Vars.ActiveTrassa.SortPeresByX()
        Catch ex As Exception
            msg += "Ошибка 97. . Ошибка в сортировке мест пересечений " & vbNewLine & ex.Message & vbNewLine
        End Try
        Try
            psm_Vars.ActiveTrassa.Set_Parallel_Next_Peres()
        Catch ex As Exception
            msg += "Ошибка 98. . Ошибка в расчете сопутствующих сетей" & vbNewLine & ex.Message & vbNewLine
        End Try
        ' Both calls share one Try, so an exception from the surface pass also skips
        ' COMM_CALC_HOME.
        Try
            psm_ac.psm_Cmd.psm_commads.COMM_CALC_POVERHN()
            COMM_CALC_HOME(psm_isRemote(psm_Vars.ActiveTrassa, True))
        Catch ex As Exception
            msg += "Ошибка 99. . Ошибка в расчете пересечений с элементами на поверхности " & vbNewLine & ex.Message & vbNewLine
        End Try
        If msg <> "" Then
            If isMsg Then psm_Msg_Box(msg, vbOKOnly, "ПС Профиль")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds ActiveTrassa.Poverhes from scratch by intersecting every surface object with every
    ''' plan segment of the active route. Errors are swallowed at the level of a segment and of an
    ''' object, so a bad object only drops its own entries.
    ''' </summary>
    Public Shared Sub COMM_CALC_POVERHN()
        Try
            psm_Vars.ActiveTrassa.Poverhes.Clear()
        Catch ex As Exception
        End Try
        ' Segment i is paired with pipe i by index; when no pipe exists at that index, tr stays
        ' Nothing.
        Dim Segs As arrPikets = psm_Vars.ActiveTrassa.GetSegments()
        Dim cntrID As Integer = 0
        For i As Integer = 0 To Segs.Count - 1
            Try
                Dim ms As piket = Segs(i)
                Dim tr As Communic = Nothing
                Try
                    tr = psm_Vars.ActiveTrassa.Trubs(i)
                Catch ex As Exception

                End Try
                Dim objs As New List(Of ObjPoverh)
                For j As Integer = 0 To psm_Vars.Poverhs.Count - 1
                  Try
                    Dim objpvrh As ObjPoverh = psm_Vars.Poverhs(j).Copy
                    ' The object kind is chosen from its name only: building, support or pit.
                    Dim bul As Boolean = Str_FindSubStr(objpvrh.Name, "Здание", True, 0)
                    Dim b As Boolean = Str_FindSubStr(objpvrh.Name, "Опора", True, 0)
                    Dim bpit As Boolean = Str_FindSubStr(objpvrh.Name, "Котлован", True, 0)
                    ' For buildings and pits, each outline edge is tested. Every hit becomes an entry
                    ' whose top and base are both at ground height.
                    If bul Or bpit Then
                        ' Outline edges are walked through the shared axis enumerator; curP refers
                        ' to the same object as axe, so GetCurrentSegment returns the edge the
                        ' loop is on.
                        Dim axe As piket = psm_Vars.Poverhs(j).AXE
                        axe.Reset()
                        Dim curP As piket = axe
                        While axe.MoveNext
                            Dim seg As piket = curP.GetCurrentSegment()
                            Dim Crs(1) As piket
                            ' A return value of 0 from CrossLine means the edge hits the segment,
                            ' and the crossing point is placed in Crs(0).
                            If seg.CrossLine(ms, ms.base, Crs, 0, True) = 0 Then
                                ' The plan point is converted to a profile position, then snapped
                                ' to a profile piket so the ground height at that x can be read.
                                Dim tore As piket = psm_Vars.ActiveTrassa.AXE.PlanToProfil(psm_Vars.ActiveTrassa.ms, 0, Nothing, Crs(0), Nothing, 0)
                                If Not tore Is Nothing Then tore = tore.Copy(True)
                                If Not tore Is Nothing Then
                                    Dim pkt As piket = psm_Vars.ActiveTrassa.Profil_GetPiketByX(tore.x, False)
                                    If Not (pkt Is Nothing) Then
                                        cntrID = cntrID + 1
                                        Dim Lptis As piket = pkt.pGethProfil(tore)
                                        ' Each entry keeps the crossed outline edge as its own
                                        ' geometry, so one object can add several entries.
                                        Dim pvrh As New ObjPoverh(seg, objpvrh.Name, Nothing, objpvrh._SubTypeObj)
                                        pvrh.ProfPos = New piket(tore.x, Lptis.H1.H, Nothing, Nothing, Nothing, Nothing, "", False)
                                        pvrh.ProfPos.base = New piket(tore.x, Lptis.H1.H, Nothing, Nothing, Nothing, Nothing, "", False)
                                        psm_Vars.ActiveTrassa.Poverhes.Add(pvrh)
                                    End If
                                End If
                            End If
                        End While
                        curP = Nothing
                    Else
                        ' Other objects are tested along a single line from their axis start to
                        ' its base point.
                        Dim drlw As piket = Nothing
                        Try
                            drlw = MakeLine(psm_Vars.Poverhs(j).AXE.Copy(True), psm_Vars.Poverhs(j).AXE.base.Copy(True))
                        Catch ex As Exception
                        End Try
                        If b Then
                            ' A support's line is rebuilt from the drawing's polyline: the centres
                            ' of edges P2-P3 and P4-P1 are joined, giving a line through the
                            ' middle of the four-vertex outline.
                            Dim bls As Teigha.DatabaseServices.Polyline = CType(acad_function_net.acadnet_Primitive_GetByHandle(psm_Vars.Poverhs(j).AXE.ID, Nothing, False), Teigha.DatabaseServices.Polyline)
                            Dim P1 As Teigha.Geometry.Point2d = bls.GetPoint2dAt(0)
                            Dim P2 As Teigha.Geometry.Point2d = bls.GetPoint2dAt(1)
                            Dim P3 As Teigha.Geometry.Point2d = bls.GetPoint2dAt(2)
                            Dim p4 As Teigha.Geometry.Point2d = bls.GetPoint2dAt(3)
                            Dim d1 As piket = MakeLine(New piket(P2.X, P2.Y, Nothing, Nothing, Nothing, Nothing, "", False), New piket(P3.X, P3.Y, Nothing, Nothing, Nothing, Nothing, "", False))
                            Dim d2 As piket = MakeLine(New piket(p4.X, p4.Y, Nothing, Nothing, Nothing, Nothing, "", False), New piket(P1.X, P1.Y, Nothing, Nothing, Nothing, Nothing, "", False))
                            drlw = MakeLine(psm_User.functions.psm_Get_Center_Line(d1), psm_User.functions.psm_Get_Center_Line(d2))
                        End If
                        ' Pits were added above, at the crossings of their outline.
                        If Not bpit Then
                            Dim Crs(1) As piket
                            If Not (drlw Is Nothing) AndAlso drlw.CrossLine(ms, ms.base, Crs, 0, True) = 0 Then
                                ' A Nothing result from PlanToProfil throws here and is swallowed
                                ' by the per-object Try, so that object gets no entry for this
                                ' segment.
                                Dim tore As piket = psm_Vars.ActiveTrassa.AXE.PlanToProfil(psm_Vars.ActiveTrassa.ms, 0, Nothing, Crs(0), Nothing, 0).Copy(True)
                                Dim pkt As piket = psm_Vars.ActiveTrassa.Profil_GetPiketByX(tore.x, False)
                                If Not (pkt Is Nothing) Then
                                    Try
                                        Dim pv As ObjPoverh = psm_Vars.Poverhs(j).Copy
                                        Dim Lptis As piket = pkt.pGethProfil(tore)
                                        Dim xp As Double = tore.x
                                        Dim HS As descrH = Nothing
                                        ' A lower height is set only for supports on a segment
                                        ' that has a pipe.
                                        If Not tr Is Nothing And b Then
                                            Try
                                                ' The pipe height is read at the profile x scaled
                                                ' back to axis units, then lowered by Dia_project /
                                                ' 2000. Example: Dia_project = 500 lowers it by
                                                ' 0.25.
                                                HS = New descrH(tr.AXE.pGetCurrentH(xp / psm_Vars.ActiveTrassa.ms.x, False).H1.H, "не определен")
                                                HS.H -= tr.Dia_project / 2000
                                            Catch ex As Exception
                                            End Try
                                        End If
                                        ' The entry spans from ground height up to ground plus 2.
                                        ' HS, which is Nothing when not set, is stored as the
                                        ' lower mark.
                                        pv.ProfPos = New piket(xp, Lptis.H1.H, New descrH(Lptis.H1.H + 2, "не определен"), HS, Nothing, Nothing, "", False)
                                        ' The entry keeps a link to the segment's pipe, which may
                                        ' be Nothing.
                                        pv.MyTruba = tr
                                        psm_Vars.ActiveTrassa.Poverhes.Add(pv)
                                        Try
                                            With psm_Vars.ActiveTrassa.Poverhes
                                                Dim ps() As ObjPoverh = {.Item(0), .Item(1), .Item(2), .Item(3), .Item(4)}
                                            End With
                                        Catch ex As Exception
                                        End Try
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End If
                    End If
                  Catch ex As Exception
                  End Try
                Next
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when UchArc has no arc data or nothing intersects. Otherwise it returns the
    ''' first intersection point with any further points added to it in the order the library
    ''' reports them.
    ''' </summary>
    Public Shared Function Arc_Intersect(ByVal Line As psm_knl.psm_Kernel.piket, ByVal UchArc As psm_knl.psm_Kernel.piket) As psm_knl.psm_Kernel.piket
        If UchArc.ArcData Is Nothing Then Return Nothing
        ' The segment is built at z = 0 from the plan coordinates of Line and Line.base.
        Dim l As Teigha.DatabaseServices.Line = New Teigha.DatabaseServices.Line(New Teigha.Geometry.Point3d(Line.x, Line.y, 0), New Teigha.Geometry.Point3d(Line.base.x, Line.base.y, 0))
        Dim P As Teigha.Geometry.Point3dCollection = New Teigha.Geometry.Point3dCollection
        ' OnBothOperands keeps only points that lie on both the finite segment and the arc, not on
        ' their extensions.
        l.IntersectWith(UchArc.ArcData, Teigha.DatabaseServices.Intersect.OnBothOperands, New Teigha.Geometry.Plane, P, System.IntPtr.Zero, System.IntPtr.Zero)
        If P.Count = 0 Then Return Nothing
        Dim pps As New piket(P.Item(0).X, P.Item(0).Y, Nothing, Nothing, Nothing, Nothing, "", False)
        For i As Integer = 1 To P.Count - 1
            pps.Add(New piket(P.Item(i).X, P.Item(i).Y, Nothing, Nothing, Nothing, Nothing, "", False))
        Next
        Return pps
    End Function

End Class
End Namespace
