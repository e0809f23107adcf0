' Computes where the active or given route crosses existing utility networks and records each
' crossing on the route's profile. Plan segments of the route are walked one by one. Each
' candidate network line is rebuilt as a plan line whose ends carry adjusted heights, then
' intersected with the segment. Each hit is projected onto the profile and handed to a
' type-specific add routine. Earlier results are cleared first, either for one network or for all
' of them. Links between crossings and segments are then rebuilt after each segment.
Imports obmevel.psm_knl

Namespace psm_Cmd
Partial Public Class psm_commads

    ''' <summary>
    ''' Hid is either "all", to recompute against every network the selector returns, or the ID of
    ''' one existing network; trs, when given, replaces the active route.
    ''' </summary>
    Public Shared Sub COMM_CALC_EXIST_PERES(ByVal Hid As String, Optional trs As obmevel.psm_knl.psm_Kernel.Trassa = Nothing)

        ' Progress text and the final refresh go through this form, so nothing runs without it.
        If psm_acad_Global.Fmain_ Is Nothing Then Exit Sub

        Dim tr As obmevel.psm_knl.psm_Kernel.Trassa = psm_Global.psm_Vars.ActiveTrassa
        If trs IsNot Nothing Then tr = trs

        Dim iBeg As Integer = 0
        Dim iend As Integer = psm_Global.psm_Vars.ExComms.Count - 1
        ' Stays -1 when Hid is "all" or no existing network has that ID.
        Dim id_exComm As Integer = -1


        ' A full run discards every crossing and every link. A single-ID run only removes
        ' non-project crossings of that network, leaving the rest in place.
        If Hid = "all" Then
            tr.Pereses = Nothing
            tr.Pereses = New psm_Kernel.Communics
            tr.SvjazkaPeres.Clear()
        Else
            ' Walks backwards so Remove(k) does not shift the indexes still to be visited; any
            ' exception for one entry is swallowed and the loop goes on.
            For k As Integer = tr.Pereses.Count - 1 To 0 Step -1
                Try
                    If Not tr.Pereses.Item(k).IsProject Then
                        If tr.Pereses.Item(k).AXE.ID = Hid Then tr.Pereses.Remove(k)
                        ' Removes at most one link per visited non-project crossing: the first
                        ' whose per1 belongs to Hid.
                        For n2 As Integer = 0 To tr.SvjazkaPeres.Count - 1
                            If tr.SvjazkaPeres.Item(n2).per1.AXE.ID = Hid Then
                                tr.SvjazkaPeres.RemoveAt(n2)
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            Next
            ' Finds the position of the requested network in the global list for reuse on every
            ' segment.
            For n3 As Integer = iBeg To iend
                If Hid = psm_Global.psm_Vars.ExComms(n3).AXE.ID Then id_exComm = n3 : Exit For
            Next
        End If

        ' Without segments there is nothing to intersect, so the method returns before the
        ' progress text or refresh is touched.
        Dim segms As obmevel.psm_knl.psm_Kernel.arrPikets = tr.GetSegments

        If segms Is Nothing Then Return


        ' Runs before the loop, whose CStatus branch later reads RedProfLines from tr.Trubs(n).
        Call COMM_COPY_RED_ZEM_TO_TRUBS(tr)

        For n As Integer = 0 To segms.Count - 1
            Try
                ' Progress shows about every tenth segment: with 25 segments the step is 2, so n =
                ' 0, 2, 4 … update it. Below 10 segments the step is 0 and the Mod is skipped, so
                ' no text appears.
                Dim countExCommsPart As Integer = segms.Count \ 10
                If countExCommsPart > 0 Then
                    If (n Mod countExCommsPart) = 0 Then psm_acad_Global.Fmain_.procTxt.Text = "расчет пересечений с сущ. сетями:  участок:" & (n + 1).ToString & " из " & segms.Count.ToString
                End If
            Catch ex As Exception

            End Try

            Dim segm As obmevel.psm_knl.psm_Kernel.piket = segms(n)

            ' A fresh collection per segment, so candidates from one segment never carry over to
            ' the next.
            Dim ExComms As New psm_Kernel.Communics

            If Hid <> "all" Then
                Try
                    ' When id_exComm is -1, any exception from Item is caught and the segment
                    ' continues with whatever the collection holds.
                    ExComms.Add(psm_Global.psm_Vars.ExComms.Item(id_exComm))
                Catch ex As Exception

                End Try
            Else
                ExComms = psm_User.functions.SelectAnyCommForLine(segm, 1, "-1")
            End If

            Try
                ' Called before the Nothing check below, with the segment index; its failures are
                ' swallowed so the crossing search still runs.
                Call psm_User.functions.psm_peres_add_autoPeresForFutlar(tr, ExComms, n)
            Catch ex As Exception

            End Try

            If ExComms Is Nothing Then Continue For

            For j As Integer = 0 To ExComms.Count - 1
                Dim ComProj As obmevel.psm_knl.psm_Kernel.Communic = ExComms.Item(j)
                Dim sOt1 As String = "в.тр."
                Dim sOt2 As String = "в.тр."

                If ComProj Is Nothing Then Continue For

                With ComProj

                    Dim vSegmMnugeproek As obmevel.psm_knl.psm_Kernel.piket = Nothing
                    Dim segm_p2_PIC As obmevel.psm_knl.psm_Kernel.piket = Nothing

                    ' The height types of the network's own ends are kept here and stored on it
                    ' later as typeOtm1 and typeOtm2, replacing the "в.тр." defaults.
                    sOt1 = .AXE.H1.type
                    sOt2 = .AXE.base.H1.type

                    Try

                        ' New descrH objects are built, so the height adjustments below change
                        ' only these two end points and not the network's axis.
                        vSegmMnugeproek = New obmevel.psm_knl.psm_Kernel.piket(.AXE.x, .AXE.y, New obmevel.psm_knl.psm_Kernel.descrH(.AXE.H1.H, .AXE.H1.type), Nothing, Nothing, Nothing, "", False)
                        If Not .AXE.H2 Is Nothing Then vSegmMnugeproek.H2 = New obmevel.psm_knl.psm_Kernel.descrH(.AXE.H2.H, .AXE.H2.type)
                        segm_p2_PIC = New obmevel.psm_knl.psm_Kernel.piket(.AXE.base.x, .AXE.base.y, New obmevel.psm_knl.psm_Kernel.descrH(.AXE.base.H1.H, .AXE.base.H1.type), Nothing, Nothing, Nothing, "", False)
                        If Not .AXE.base.H2 Is Nothing Then segm_p2_PIC.H2 = New obmevel.psm_knl.psm_Kernel.descrH(.AXE.base.H2.H, .AXE.base.H2.type)

                        ' Pipes and rectangular ducts adjust H1 by diameter or box height.
                        ' Channels adjust H1 by box height and floor/concrete values, and H2 by
                        ' pipe diameter. An exception leaves the remaining adjustments undone.
                        If .isTruba Then
                            vSegmMnugeproek.H1.H = obmevel.psm_knl.psm_function_system.StdVal_HTruba(vSegmMnugeproek.H1, .maxDia_peres, .wTrb)
                            segm_p2_PIC.H1.H = obmevel.psm_knl.psm_function_system.StdVal_HTruba(segm_p2_PIC.H1, .maxDia_peres, .wTrb)
                        Else
                            If .isRect Then
                                vSegmMnugeproek.H1.H = obmevel.psm_knl.psm_function_system.StdVal_HTruba(vSegmMnugeproek.H1, CInt(.GB.h), .wTrb)
                                segm_p2_PIC.H1.H = obmevel.psm_knl.psm_function_system.StdVal_HTruba(segm_p2_PIC.H1, CInt(.GB.h), .wTrb)
                            Else
                                If .isKanal Then
                                    vSegmMnugeproek.H1.H = obmevel.psm_knl.psm_function_system.StdVal_HKanal(vSegmMnugeproek.H1, CInt(.GB.h), .HPol, .HBet)
                                    segm_p2_PIC.H1.H = obmevel.psm_knl.psm_function_system.StdVal_HKanal(segm_p2_PIC.H1, CInt(.GB.h), .HPol, .HBet)
                                    vSegmMnugeproek.H2.H = obmevel.psm_knl.psm_function_system.StdVal_HTruba(vSegmMnugeproek.H2, .maxDia_peres, .wTrb)
                                    segm_p2_PIC.H2.H = obmevel.psm_knl.psm_function_system.StdVal_HTruba(segm_p2_PIC.H2, .maxDia_peres, .wTrb)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' The adjusted ends are joined into one plan line; that line's heights are
                    ' read at each crossing point further down.
                    Dim vSegmPIC As obmevel.psm_knl.psm_Kernel.piket = psm_User.functions.MakeLine(vSegmMnugeproek, segm_p2_PIC)
                    ' Two slots: a straight segment may report up to two points, an arc fills only
                    ' slot 0.
                    Dim vSegmCrossedPIC(1) As obmevel.psm_knl.psm_Kernel.piket

                    If vSegmPIC IsNot Nothing Then
                        Dim res As Integer = -1

                        ' An arc segment yields one intersection point, which keeps only x and y;
                        ' res = 0 marks it as found, matching the straight-line case.
                        If segm.isArcPiket Then
                            Dim CrTmp As psm_Kernel.piket = Arc_Intersect(vSegmPIC, segm)

                            If CrTmp IsNot Nothing Then
                                res = 0
                                vSegmCrossedPIC(0) = New obmevel.psm_knl.psm_Kernel.piket(CrTmp.x, CrTmp.y, Nothing, Nothing, Nothing, Nothing, "", False)
                            End If
                        Else
                            ' Only res = 0 is treated as a hit; any other result skips this
                            ' network for the segment.
                            res = vSegmPIC.CrossLine(segm, segm.base, vSegmCrossedPIC, 0, True)
                        End If


                        If res = 0 Then
                            For k As Integer = 0 To vSegmCrossedPIC.Length - 1
                                If vSegmCrossedPIC(k) IsNot Nothing Then
                                    ' Converts the plan hit into profile coordinates along the
                                    ' route; ToProfPic is then the profile point at that distance.
                                    Dim sgm_p As obmevel.psm_knl.psm_Kernel.piket = tr.AXE.PlanToProfil(tr.ms, 0.0#, Nothing, vSegmCrossedPIC(k), Nothing, 0.0#)

                                    If sgm_p IsNot Nothing Then

                                        Dim ProfCrossedPIC As obmevel.psm_knl.psm_Kernel.piket = sgm_p.Copy(True)

                                        If Not ProfCrossedPIC Is Nothing Then
                                            Dim ToProfPic As obmevel.psm_knl.psm_Kernel.piket = tr.Profil_GetPiketByX(ProfCrossedPIC.x, False)

                                            Dim NData_p_PIC As obmevel.psm_knl.psm_Kernel.piket = Nothing

                                            ' For CStatus 0, looks for the design-profile line of
                                            ' the pipe at this same segment index whose x-range
                                            ' holds the crossing. Both sides are rounded to 4
                                            ' decimals, so x = 12.34567 counts as 12.3457 and
                                            ' falls in a 10.0–15.0 range; the first match wins.
                                            If .CStatus = 0 Then

                                                Dim tmpCom As obmevel.psm_knl.psm_Kernel.Communic = tr.Trubs(n)

                                                If Not tmpCom Is Nothing Then
                                                    If Not tmpCom.AXE.RedProfLines Is Nothing Then
                                                        Dim RedP As obmevel.psm_knl.psm_Kernel.arrPikets = tmpCom.AXE.RedProfLines
                                                        Dim countRedP As Integer = RedP.Count - 1
                                                        For iJ As Integer = 0 To countRedP
                                                            Dim signDig As Integer = 4
                                                            If Math.Round(ProfCrossedPIC.x, signDig) >= Math.Round(RedP(iJ).x, signDig) And Math.Round(ProfCrossedPIC.x, signDig) <= Math.Round(RedP(iJ).base.x, signDig) Then
                                                                NData_p_PIC = RedP(iJ)

                                                                Exit For
                                                            End If
                                                        Next
                                                        RedP = Nothing
                                                    End If
                                                End If
                                            End If

                                            If ToProfPic IsNot Nothing Then
                                                ' Carries the segment start with segm.base as its
                                                ' base, so the add routines receive the whole
                                                ' crossed segment.
                                                Dim crossedPIC_p As obmevel.psm_knl.psm_Kernel.piket = New obmevel.psm_knl.psm_Kernel.piket(segm.x, segm.y, Nothing, Nothing, segm.base, Nothing, "", False)
                                                Dim a2 As Double = -1

                                                ' Only in this drawing mode is the real crossing
                                                ' angle measured; otherwise a2 stays -1.
                                                If psm_Global.psm_Vars.psmSettings.Oforml_SecDarwMode = "под реальным углом" Then
                                                    Try
                                                        Dim Predpol2 As New obmevel.psm_knl.psm_Kernel.piket(segm.base.x, segm.base.y, Nothing, Nothing, Nothing, Nothing, "", False)

                                                        ' The far point for the angle is normally the
                                                        ' segment end. When that end coincides with the
                                                        ' network's end to 4 decimals, the segment start is
                                                        ' used instead.
                                                        If Math.Round(segm.base.x, 4) = Math.Round(segm_p2_PIC.x, 4) And Math.Round(segm.base.y, 4) = Math.Round(segm_p2_PIC.y, 4) Then

                                                            Predpol2 = New obmevel.psm_knl.psm_Kernel.piket(segm.x, segm.y, Nothing, Nothing, Nothing, Nothing, "", False)

                                                        End If

                                                        a2 = COMM_GET_ANGEL(New obmevel.psm_knl.psm_Kernel.piket(vSegmMnugeproek.x, vSegmMnugeproek.y, Nothing, Nothing, Nothing, Nothing, "", False), New obmevel.psm_knl.psm_Kernel.piket(vSegmCrossedPIC(k).x, vSegmCrossedPIC(k).y, Nothing, Nothing, Predpol2, Nothing, "", False))
                                                        ' Folds the angle to at most π/2, so 2.5 rad becomes
                                                        ' π − 2.5 ≈ 0.64 rad.
                                                        If a2 > Math.PI / 2.0# Then a2 = Math.PI - a2

                                                    Catch ex2 As Exception

                                                    End Try
                                                End If


                                                ComProj.typeOtm1 = sOt1
                                                ComProj.typeOtm2 = sOt2

                                                ' The count before the add lets the code below find
                                                ' the crossing this call appends, if any.
                                                Dim iCountPeresBefore As Integer = tr.Pereses.Count

                                                ' Cables always get -1 for the angle, while
                                                ' telephone lines get the measured a2, through the
                                                ' same routine.
                                                If ComProj.isKabel Then
                                                    Call psm_User.functions.peres_add_Ascopy_toProfil_forKabel(ToProfPic, ComProj, ProfCrossedPIC, NData_p_PIC, crossedPIC_p, vSegmPIC, vSegmCrossedPIC(k), -1.0#)
                                                ElseIf ComProj.isTelph Then
                                                    Call psm_User.functions.peres_add_Ascopy_toProfil_forKabel(ToProfPic, ComProj, ProfCrossedPIC, NData_p_PIC, crossedPIC_p, vSegmPIC, vSegmCrossedPIC(k), a2)
                                                ElseIf ComProj.isTruba Then

                                                    ' The height of the network line at the crossing
                                                    ' point is passed as H1 of a point at 0,0.
                                                    Dim Pos_S_truba As New obmevel.psm_knl.psm_Kernel.piket(0.0#, 0.0#, vSegmPIC.pGeth(vSegmCrossedPIC(k)).H1, Nothing, Nothing, Nothing, "", False)
                                                    If Not Pos_S_truba Is Nothing Then
                                                        Call psm_User.functions.peres_add_Ascopy_toProfil_forTruba(ToProfPic, ComProj, ProfCrossedPIC, Pos_S_truba, a2, tr, crossedPIC_p, vSegmPIC, vSegmCrossedPIC(k), NData_p_PIC, True)
                                                    End If
                                                ElseIf ComProj.isRect Then
                                                    Dim Pos_S_truba As New obmevel.psm_knl.psm_Kernel.piket(0.0#, 0.0#, vSegmPIC.pGeth(vSegmCrossedPIC(k)).H1, Nothing, Nothing, Nothing, "", False)
                                                    If Not Pos_S_truba Is Nothing Then
                                                        Call psm_User.functions.peres_add_Ascopy_toProfil_forRect(ToProfPic, ComProj, ProfCrossedPIC, Pos_S_truba, crossedPIC_p, vSegmPIC, vSegmCrossedPIC(k), a2)
                                                    End If
                                                ElseIf ComProj.isKanal Then
                                                    ' A channel needs two levels at the crossing. One
                                                    ' copy of the line carries its H1 heights and
                                                    ' another its H2 heights, so pGeth gives each level,
                                                    ' and the two are combined into PP1_f.
                                                    Dim PP1 As obmevel.psm_knl.psm_Kernel.piket = vSegmPIC.Copy(False)
                                                    PP1.H1 = New obmevel.psm_knl.psm_Kernel.descrH(vSegmPIC.H1.H, vSegmPIC.H1.type)
                                                    PP1.base.H1 = New obmevel.psm_knl.psm_Kernel.descrH(vSegmPIC.base.H1.H, vSegmPIC.base.H1.type)
                                                    Dim Pos_S_truba_P11 As obmevel.psm_knl.psm_Kernel.descrH = PP1.pGeth(vSegmCrossedPIC(k)).H1

                                                    Dim PP2 As obmevel.psm_knl.psm_Kernel.piket = vSegmPIC.Copy(False)
                                                    PP2.H1 = New obmevel.psm_knl.psm_Kernel.descrH(vSegmPIC.H2.H, vSegmPIC.H2.type)
                                                    PP2.base.H1 = New obmevel.psm_knl.psm_Kernel.descrH(vSegmPIC.base.H2.H, vSegmPIC.base.H2.type)
                                                    Dim Pos_S_truba_P22 As obmevel.psm_knl.psm_Kernel.descrH = PP2.pGeth(vSegmCrossedPIC(k)).H1

                                                    Dim PP1_f As New obmevel.psm_knl.psm_Kernel.piket(0.0#, 0.0#, Pos_S_truba_P11, Pos_S_truba_P22, Nothing, Nothing, "", False)

                                                    ' Both levels must exist, otherwise no channel
                                                    ' crossing is added.
                                                    If PP1_f.H1 IsNot Nothing And PP1_f.H2 IsNot Nothing Then Call psm_User.functions.peres_add_Ascopy_toProfil_forKanal(ToProfPic, ComProj, ProfCrossedPIC, PP1_f, crossedPIC_p, vSegmPIC, vSegmCrossedPIC(k), a2)
                                                End If

                                                ' Only the first crossing appended by this call gets
                                                ' a plan position, with its Z taken from its own
                                                ' profile height.
                                                If iCountPeresBefore < tr.Pereses.Count Then
                                                    With tr.Pereses(iCountPeresBefore)
                                                        .CrossPlan = New obmevel.psm_knl.psm_Kernel.Point3d(vSegmCrossedPIC(k).x, vSegmCrossedPIC(k).y, .ProfPos.H1.H)
                                                    End With
                                                End If
                                            End If
                                        End If

                                    End If

                                End If
                            Next
                        End If
                    End If
                End With
            Next


            ' Runs for every crossing on the route, not only those added for this segment.
            For Each iPeres As obmevel.psm_knl.psm_Kernel.Communic In tr.Pereses
                tr.Find_Svazka(segm, iPeres)
            Next


        Next

        ' Clears the progress text and redraws once all segments are processed.
        psm_acad_Global.Fmain_.procTxt.Text = ""
        psm_acad_Global.Fmain_.ME_REFRESH()
    End Sub

End Class
End Namespace
