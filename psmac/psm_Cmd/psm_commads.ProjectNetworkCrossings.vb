' Finds where the pipes of a designed route cross other networks in plan and places each crossing
' on that route's profile. COMM_CALC_PR_PERES walks the route pipe by pipe, gets candidate
' communications from Select_Comms_For_PrLine, intersects the plan segments and converts each hit
' to a profile position. It then sorts the crossed communication into pipe, cable, cable block or
' channel and passes its elevations to the matching peres_add_Ascopy_toProfil_* routine.
' IsFutTrbPeres, GetLen_ByTrassaTrub and the label helpers supply the future-state flag, the
' channel chainage and the interval text those routines use.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.milania
Imports psm_interface.cls_Interface

Namespace psm_Cmd
Partial Public Class psm_commads
    ''' <summary>
    ''' Tells whether crossing point crs falls on a part of the pipe marked by its prFut data, so
    ''' the crossing can be drawn as a future one. It measures crs as a distance from the segment
    ''' start and passes that distance, the full segment length and half the diameter of each
    ''' visible end well to is_DF_ByX. It returns False when there is no prFut data, when GetDF is
    ''' zero or less, or when the pipe has no plan segment.
    ''' </summary>
    Public Shared Function IsFutTrbPeres(ByVal crs As obmevel.psm_knl.psm_Kernel.piket, ByVal peresTrb As obmevel.psm_knl.psm_Kernel.Communic)
        If peresTrb.prFut Is Nothing Then
            Return False
        End If
        If peresTrb.prFut.GetDF <= 0 Then
            Return False
        End If
        Dim sg As obmevel.psm_knl.psm_Kernel.piket = peresTrb.AXE.PlanSegment
        If Not sg Is Nothing Then
            Dim x0 As Double = sg.Len(crs)
            Dim lc As Integer = 0, rc As Integer = 0
            If peresTrb.LColVis Then
                If Not peresTrb.dtColLeft Is Nothing Then
                    ' Half the well diameter, rounded to an Integer on assignment, so a 1000
                    ' diameter gives 500. It stays 0 when the well is hidden or has no data.
                    lc = peresTrb.dtColLeft.cDia / 2
                End If
            End If
            If peresTrb.RColVis Then
                If Not peresTrb.dtColRight Is Nothing Then
                    rc = peresTrb.dtColRight.cDia / 2
                End If
            End If
            Return peresTrb.prFut.is_DF_ByX(x0, sg.Len(Nothing), lc, rc)

        End If
        Return False

    End Function


    ''' <summary>
    ''' Computes the profile crossings for every pipe of the given route, or of the active route
    ''' when trassa is Nothing. source is handed to Select_Comms_For_PrLine, and the value 2 also
    ''' turns on the tee-branch pass. Nothing runs without the main form, because progress is
    ''' reported through its procTxt.
    ''' </summary>
    Public Shared Sub COMM_CALC_PR_PERES(ByVal source As Integer, Optional ByVal trassa As obmevel.psm_knl.psm_Kernel.Trassa = Nothing)
        If obmevel.psm_knl.psm_acad_Global.Fmain_ Is Nothing Then Exit Sub

        Dim vTrs As psm_Kernel.Trassa = psm_Vars.ActiveTrassa
        If Not trassa Is Nothing Then
            vTrs = trassa
        End If
        ' The route ID is handed to the selection call so that it can take the route's own
        ' identity into account.
        Dim NmTrs As String = vTrs.AXE.ID
        Dim trb_count As Integer = vTrs.Trubs.Count
        '-----------расчет отметок в проектируемых трубах-----

        If vTrs.IsGNB Then
            ' For horizontal directional drilling routes, plan segments are rebuilt from the
            ' drawing's plan points at each pipe's start and end x and then saved. The loop stops
            ' at the first start point that cannot be found, so later pipes keep their old
            ' segments.
            For ui As Integer = 0 To trb_count - 1
                Dim sg As obmevel.psm_knl.psm_Kernel.piket = obmevel.psm_knl.psm_acad_Global.ObjAcfNet.acad_net_getPlanPnt(vTrs, vTrs.Trubs(ui).AXE.x)
                If sg Is Nothing Then Exit For
                Dim sg_base As obmevel.psm_knl.psm_Kernel.piket = obmevel.psm_knl.psm_acad_Global.ObjAcfNet.acad_net_getPlanPnt(vTrs, vTrs.Trubs(ui).AXE.base.x)
                If Not sg_base Is Nothing Then
                    sg.Add(sg_base)
                    vTrs.Trubs(ui).AXE.PlanSegment = sg.Copy(False)
                End If
            Next
            vTrs.SaveLocal_Data_Segments(False)
        End If

        Dim mcnt As Integer
        For u As Integer = 0 To trb_count - 1
            ' Progress text is refreshed every 10th pipe, or every 100th when there are more than
            ' 100 pipes. With 250 pipes it shows at pipes 1, 101 and 201. Errors from the form are
            ' swallowed so they cannot stop the calculation.
            mcnt = IIf(trb_count > 100, 100, 10)
            Try
                If mcnt > 0 Then
                    If u Mod mcnt = 0 Then
                        psm_acad_Global.Fmain_.procTxt.Text = "расчет пересечений c проект. сетями: " & " участок: " & (u + 1).ToString & " из " & trb_count.ToString
                    End If
                End If
            Catch ex As System.Exception
            End Try
            Dim ptb As obmevel.psm_knl.psm_Kernel.Communic = vTrs.Trubs(u)
            Dim sg_trb As obmevel.psm_knl.psm_Kernel.piket = ptb.AXE.PlanSegment
            ' Pipes without a plan segment cannot be intersected and are skipped.
            If sg_trb Is Nothing Then Continue For
            If source = 2 Then

                Dim cntTr As Integer = 0

                ' Tee branches from the specification list are matched only when the route being
                ' calculated is a heating network ("Теплосеть").
                Dim peres_troyn As List(Of obmevel.psm_knl.psm_Kernel.Troinik_otvetvlenie) = psm_Vars.izSpec_TroynikOtvPPU
                If peres_troyn Is Nothing Then
                Else
                    Dim units As List(Of obmevel.psm_knl.psm_Kernel.Troinik_otvetvlenie) = peres_troyn
                    If vTrs.TypeComm = "Теплосеть" Then
                        For i As Integer = 0 To units.Count - 1
                            Dim inTruba As obmevel.psm_knl.psm_Kernel.Troinik_otvetvlenie = units(i)
                            ' The branch segment is reached seven base links down from the tee's
                            ' axis.
                            Dim sg_trbtr As obmevel.psm_knl.psm_Kernel.piket = inTruba.AXE.base.base.base.base.base.base.base
                            Dim res(1) As obmevel.psm_knl.psm_Kernel.piket
                            ' CrossLine returns 0 when the lines intersect and fills res. Only
                            ' res(0) is carried to the profile.
                            If sg_trbtr.CrossLine(sg_trb, sg_trb.base, res) = 0 Then
                                Dim crs_trbtr As obmevel.psm_knl.psm_Kernel.piket = vTrs.AXE.PlanToProfil(vTrs.ms, , , res(0))
                                If Not crs_trbtr Is Nothing Then
                                    Dim com_trbtr As New obmevel.psm_knl.psm_Kernel.Communic(sg_trbtr, "Тройниковое ответвление")
                                    crs_trbtr = crs_trbtr.Copy(True)
                                    ' The tee-branch crossing is added as a pipe with a fixed
                                    ' profile point that has no plan position.
                                    Dim pl As obmevel.psm_knl.psm_Kernel.piket = New obmevel.psm_knl.psm_Kernel.piket(0, 0, New obmevel.psm_knl.psm_Kernel.descrH(109))
                                    com_trbtr.isTruba = True
                                    obmevel.psm_knl.psm_User.functions.peres_add_Ascopy_toProfil_forTruba(Nothing, com_trbtr, crs_trbtr, pl, -1, vTrs, sg_trb, Nothing, Nothing, Nothing, True)
                                    cntTr = cntTr + 1

                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ''----------поиск и обработка коммуникаций пересекающих текущий участок трассы------
            Dim coms As obmevel.psm_knl.psm_Kernel.Communics = psm_User.functions.Select_Comms_For_PrLine(sg_trb, source, NmTrs)
            ' With no candidate communications the pipe adds no crossings.
            If coms Is Nothing Then Continue For
            For Each cmm As obmevel.psm_knl.psm_Kernel.Communic In coms
                Dim trbLock As Boolean = False
                If Not cmm.MyTrassa Is Nothing Then
                    ' A communication whose route has peresLock set to "Да" is locked and never
                    ' added as a crossing.
                    trbLock = (cmm.MyTrassa.peresLock = "Да")
                End If
                Dim i As Integer = 0


                Dim cmm_push_segment As obmevel.psm_knl.psm_Kernel.piket = cmm.AXE.PlanSegment
                If source = 2 AndAlso Not cmm.MyTrassa Is Nothing AndAlso vTrs.TypeComm = cmm.MyTrassa.TypeComm Then
                    If Not ptb.GetPrevTrb(1) Is Nothing Then
                        Dim pnext As obmevel.psm_knl.psm_Kernel.piket = ptb.GetPrevTrb(1).AXE.PlanSegment
                    End If
                    If Not ptb.GetNextTrb(1) Is Nothing Then
                        Dim pnext As obmevel.psm_knl.psm_Kernel.piket = ptb.GetNextTrb(1).AXE.PlanSegment
                    End If

                End If
                If i = 0 And trbLock = False Then

                    Dim res(1) As obmevel.psm_knl.psm_Kernel.piket
                    Dim r As Integer = -1
                    Try
                        ' Intersection with a 0.1 tolerance. If CrossLine throws, r stays -1 and
                        ' the communication is skipped.
                        r = sg_trb.CrossLine(cmm_push_segment, cmm_push_segment.base, res, 0.1)

                    Catch exr As System.Exception

                    End Try
                    Dim ldl As Double = cmm_push_segment.Len


                    If r = 0 Then
                        Dim kx As Double = 0
                        If Not cmm.MyTrassa Is Nothing Then kx = cmm.MyTrassa.ms.x
                        For Each crdc As psm_Kernel.piket In res

                            If Not crdc Is Nothing Then
                                ' Converts the plan intersection to a position on the calculated
                                ' route's profile axis. A point that does not map returns Nothing
                                ' and is dropped.
                                Dim crpersect As psm_Kernel.piket = vTrs.AXE.PlanToProfil(vTrs.ms,,, crdc)


                                If Not crpersect Is Nothing And Not cmm.MyTrassa Is Nothing Then

                                    crpersect = crpersect.Copy(True)
                                    cmm.ResetCommIS()

                                    ' When the check on this pipe, the profile x, the crossed
                                    ' route's ID and its segment reports a match, nothing is
                                    ' added. This keeps a repeated pass from placing the same
                                    ' crossing twice.
                                    Dim isDbl As Boolean = psm_peres_Double_POX_AND_ID_Trass(ptb, crpersect.x, cmm.MyTrassa.AXE.ID, cmm.AXE.PlanSegment)
                                    If Not isDbl Then

                                        If cmm.MyTrassa.TypeComm = "Водопровод" Then cmm.isTruba = True
                                        If cmm.MyTrassa.TypeComm = "Дождевая канализация" Then cmm.isTruba = True
                                        If cmm.MyTrassa.TypeComm = "Дренаж" Then cmm.isTruba = True
                                        If cmm.MyTrassa.TypeComm = "Напорная канализация" Then cmm.isTruba = True
                                        If cmm.MyTrassa.TypeComm = "Азотопровод" Then cmm.isTruba = True
                                        If cmm.MyTrassa.TypeComm = "Сеть СО2" Then cmm.isTruba = True
                                        If cmm.MyTrassa.TypeComm = "Бытовая канализация" Then cmm.isTruba = True


                                        If cmm.MyTrassa.TypeComm = "Сеть электроснабжения от 110 кВ" Then cmm.isKabel = True
                                        If cmm.MyTrassa.isBlockKabKanaliz Then cmm.isTelph = True

                                        If cmm.MyTrassa.TypeComm = "Газопровод" Then
                                            cmm.isTruba = True
                                        End If

                                        If cmm.MyTrassa.IsGNB Then
                                            cmm.isTruba = True
                                        End If

                                        ' A heating network is drawn as a channel when its own
                                        ' section, or the route's default section if it has no
                                        ' section of its own, reports any channel. Otherwise it is
                                        ' drawn as two pipes with a spacing of 200.
                                        If cmm.MyTrassa.TypeComm = "Теплосеть" Then
                                            If Not cmm.prSecSt Is Nothing Then
                                                If cmm.prSecSt.Log_AnyKanal Then
                                                    cmm.isKanal = True
                                                End If
                                            End If
                                            If cmm.isKanal = False And cmm.prSecSt Is Nothing Then
                                                If Not cmm.MyTrassa.prdefSec Is Nothing Then
                                                    If cmm.MyTrassa.prdefSec.Log_AnyKanal Then
                                                        cmm.isKanal = True
                                                    End If
                                                End If
                                            End If
                                            If cmm.isKanal = False Then
                                                cmm.isTruba = True
                                                cmm.trbDist = 200
                                                cmm.Sec.tCount = 2
                                            End If

                                        End If

                                        ' For designed pipes, the crossing diameter is taken from
                                        ' the project diameter.
                                        If cmm.IsProject And cmm.isTruba Then
                                            cmm.DiaS_peres = CStr(cmm.GetProjectDia)
                                        End If

                                        Dim ccBase As obmevel.psm_knl.psm_Kernel.descrH = Nothing
                                        Dim ccBase2 As obmevel.psm_knl.psm_Kernel.descrH = Nothing

                                        ' For storm sewer, drainage and domestic sewer, the line
                                        ' is raised by half the diameter, converted from
                                        ' millimetres. A DiaS_peres of 300 adds 0.15 to both end
                                        ' heights. Other types use their axis heights as they are.
                                        ' CInt throws when DiaS_peres is not numeric.
                                        If cmm.MyTrassa.TypeComm = "Дождевая канализация" Or cmm.MyTrassa.TypeComm = "Дренаж" Or cmm.MyTrassa.TypeComm = "Бытовая канализация" Then
                                            ccBase = New obmevel.psm_knl.psm_Kernel.descrH(cmm.AXE.H1.H + CInt(cmm.DiaS_peres) / 2000)
                                            ccBase2 = New obmevel.psm_knl.psm_Kernel.descrH(cmm.AXE.base.H1.H + CInt(cmm.DiaS_peres) / 2000)
                                        Else
                                            ccBase = cmm.AXE.H1
                                            ccBase2 = cmm.AXE.base.H1
                                        End If

                                        ' Builds a 3D line through the communication's plan
                                        ' segment ends with the chosen heights. pGeth then
                                        ' interpolates the height at the crossing.
                                        Dim ln_common_Project As obmevel.psm_knl.psm_Kernel.piket =
                                                        obmevel.psm_knl.psm_User.functions.MakeLine(
                                                               New obmevel.psm_knl.psm_Kernel.piket(cmm.AXE.PlanSegment.x, cmm.AXE.PlanSegment.y, New obmevel.psm_knl.psm_Kernel.descrH(ccBase.H)),
                                                               New obmevel.psm_knl.psm_Kernel.piket(cmm.AXE.PlanSegment.base.x, cmm.AXE.PlanSegment.base.y, New obmevel.psm_knl.psm_Kernel.descrH(ccBase2.H)))

                                        Dim angel As Double = -1

                                        ' Only the "под реальным углом" drawing mode measures the
                                        ' true crossing angle. Otherwise angel stays -1, and it
                                        ' also stays -1 when the measurement throws.
                                        If psm_Vars.psmSettings.Oforml_SecDarwMode = "под реальным углом" Then
                                            Try
                                                Dim pnt1 As New obmevel.psm_knl.psm_Kernel.piket(sg_trb.x, sg_trb.y)
                                                Dim pnt2 As New obmevel.psm_knl.psm_Kernel.piket(crdc.x, crdc.y)
                                                Dim pnt3 As New obmevel.psm_knl.psm_Kernel.piket(ln_common_Project.base.x, ln_common_Project.base.y)
                                                ' The angle is measured from the pipe start through
                                                ' the crossing toward the communication's far end.
                                                ' When that end coincides with the crossing to four
                                                ' decimals, the other end is used so that the second
                                                ' arm is not zero length.
                                                If Math.Round(ln_common_Project.base.x, 4) =
                                                    Math.Round(pnt2.x, 4) And Math.Round(ln_common_Project.base.y, 4) =
                                                    Math.Round(pnt2.y, 4) Then pnt3 = New obmevel.psm_knl.psm_Kernel.piket(ln_common_Project.x, ln_common_Project.y)

                                                angel = COMM_GET_ANGEL(pnt1, New obmevel.psm_knl.psm_Kernel.piket(pnt2.x, pnt2.y, , , pnt3))
                                                ' Folds obtuse angles into 0..π/2, so 2.0 rad
                                                ' becomes about 1.1416 rad. Crossing lines then give
                                                ' the same angle whichever way they run.
                                                If angel > Math.PI / 2 Then angel = Math.PI - angel
                                            Catch exAng As System.Exception
                                            End Try
                                        End If


                                        cmm.acadColor = cmm.MyTrassa.color

                                        Dim crpersect_profil As obmevel.psm_knl.psm_Kernel.piket = Nothing
                                        Try
                                            ' The existing profile point at the crossing x. On
                                            ' failure it stays Nothing, and the add routines still
                                            ' receive it.
                                            crpersect_profil = vTrs.Profil_GetPiketByX(crpersect.x)
                                        Catch exTl As System.Exception
                                        End Try

                                        crpersect.PlanSegment = sg_trb.Copy(False)
                                        If cmm.isTruba Then

                                            ' Pipe crossing at the interpolated height, carrying
                                            ' the future-state flag from IsFutTrbPeres.
                                            Dim point_pr As New obmevel.psm_knl.psm_Kernel.piket(0, 0, ln_common_Project.pGeth(crdc).H1)
                                            Dim ft As Boolean = IsFutTrbPeres(crdc, cmm)
                                            If Not point_pr Is Nothing Then
                                                obmevel.psm_knl.psm_User.functions.peres_add_Ascopy_toProfil_forTruba(crpersect_profil, cmm, crpersect, point_pr, angel, vTrs, sg_trb.Copy(False), ln_common_Project, crdc, , ft)

                                            End If

                                        ElseIf cmm.isKabel Then
                                            Dim point_pr As New obmevel.psm_knl.psm_Kernel.piket(0, 0, ln_common_Project.pGeth(crdc).H1)
                                            If Not point_pr Is Nothing Then
                                                ' Cables use the same pipe routine, with the final
                                                ' flag fixed at True.
                                                obmevel.psm_knl.psm_User.functions.peres_add_Ascopy_toProfil_forTruba(crpersect_profil, cmm, crpersect, point_pr, angel, vTrs, sg_trb.Copy(False), ln_common_Project, crdc,, True)
                                            End If

                                        ElseIf cmm.isTelph Then

                                            ' The stack height counts the existing tiers (absolute
                                            ' value) plus the project tiers. The bottom lies that
                                            ' many block heights below the line, with TEL_H_BLOCK
                                            ' in millimetres. Two existing tiers, one project tier
                                            ' and a 250 block put the bottom 0.75 below.
                                            Dim pY As Integer = Math.Abs(cmm.Tel_Exist_HCount) + cmm.Tel_Proj_HCount
                                            Dim H1_project As obmevel.psm_knl.psm_Kernel.descrH = ln_common_Project.pGeth(crdc).H1
                                            Dim Hp As Double = H1_project.H - pY * cmm.TEL_H_BLOCK / 1000

                                            Dim point_pr As New obmevel.psm_knl.psm_Kernel.piket(0, 0, H1_project, New obmevel.psm_knl.psm_Kernel.descrH(Hp))

                                            If Not point_pr Is Nothing Then

                                                obmevel.psm_knl.psm_User.functions.peres_add_Ascopy_toProfil_forTeleph(crpersect_profil, cmm, crpersect, point_pr, sg_trb.Copy(False), ln_common_Project, crdc, angel)

                                            End If
                                        ElseIf cmm.isKanal Then

                                            Dim H1_project As obmevel.psm_knl.psm_Kernel.descrH = ln_common_Project.pGeth(crdc).H1
                                            Dim len1 As Double = cmm.AXE.PlanSegment.Len(crdc)
                                            ' Chainage along the crossed route: the lengths of the
                                            ' earlier pipes plus the distance within this segment,
                                            ' scaled by kx. Lengths of 10 and 20 before the
                                            ' segment, with 5 inside it at kx 1, give 35. The
                                            ' channel zone at that chainage supplies the base
                                            ' height.
                                            Dim lgt As Double = (GetLen_ByTrassaTrub(cmm.MyTrassa, cmm) + len1) * kx
                                            Dim prHr_tr As obmevel.psm_knl.psm_Kernel.piket = cmm.prHZone(lgt, True)
                                            If Not prHr_tr Is Nothing Then

                                                Dim Hp_kan_BAZA As New obmevel.psm_knl.psm_Kernel.descrH(prHr_tr.H1.H)
                                                Dim point_pr As New obmevel.psm_knl.psm_Kernel.piket(0, 0, Hp_kan_BAZA, H1_project)
                                                If Not point_pr.H1 Is Nothing And Not point_pr.H2 Is Nothing Then
                                                    ' Channel width comes from trnW and falls back to 1
                                                    ' if reading it throws. The gabarit height is the
                                                    ' zone's H1 to H2 span.
                                                    Dim thick As Double = 1
                                                    Try
                                                        thick = cmm.trnW
                                                    Catch exThck As System.Exception
                                                    End Try

                                                    cmm.GB = New psm_Kernel.Gabarit(New psm_Kernel.psm_point2d(thick, Math.Abs(prHr_tr.H2.H - prHr_tr.H1.H)))
                                                    obmevel.psm_knl.psm_User.functions.peres_add_Ascopy_toProfil_forKanal(crpersect_profil, cmm, crpersect, point_pr, sg_trb.Copy(False), ln_common_Project, crdc, angel)

                                                End If
                                            End If

                                        Else
                                        End If
                                    End If
                                End If
                            End If
                        Next crdc


                    End If


                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' Sums the plan lengths of the route's pipes that come before the first pipe whose plan
    ''' segment matches trb's exactly (tolerance 0). Lengths 10 and 20 followed by a match return
    ''' 30. It returns 0 when nothing matches or on any exception, which cannot be told apart from a
    ''' match on the first pipe.
    ''' </summary>
    Public Shared Function GetLen_ByTrassaTrub(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, ByVal trb As obmevel.psm_knl.psm_Kernel.Communic) As Double

        Dim lgh As Double = 0
        Try
            Dim sg As obmevel.psm_knl.psm_Kernel.piket = trb.AXE.PlanSegment
            For i As Integer = 0 To trs.Trubs.Count - 1
                If trs.Trubs(i).AXE.PlanSegment.EqualLine(sg, 0) = True Then
                    Return lgh
                End If
                lgh = lgh + trs.Trubs(i).AXE.PlanSegment.Len
            Next
        Catch ex As System.Exception
            Return 0
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Builds an interval label "left - right" for a pipe. Each end uses the well number when that
    ''' well is visible and the axis point name otherwise. The right well is read from the next
    ''' pipe's left well, because adjacent pipes share it. A Nothing pipe gives an empty string.
    ''' </summary>
    Public Shared Function GetNameIntervalTrb(ByVal TrbPr As obmevel.psm_knl.psm_Kernel.Communic) As String
        Dim port1 As String = ""
        If Not TrbPr Is Nothing Then

            ' dtColLeft must be set when LColVis is True, and the right well (the next pipe's
            ' dtColLeft, or dtColRight on the last pipe) when RColVis is True, or this throws.
            If TrbPr.LColVis = True Then port1 = port1 & TrbPr.dtColLeft.Col_Number & " - " Else port1 = port1 & TrbPr.AXE.NameHar1() & " - "
            Dim nexttrb As obmevel.psm_knl.psm_Kernel.Communic = TrbPr.GetNextTrb(1)
            If nexttrb Is Nothing Then
                If TrbPr.RColVis = True Then port1 = port1 & TrbPr.dtColRight.Col_Number Else port1 = port1 & TrbPr.AXE.base.NameHar1()
            Else
                If TrbPr.RColVis = True Then port1 = port1 & nexttrb.dtColLeft.Col_Number Else port1 = port1 & TrbPr.AXE.base.NameHar1()
            End If
        End If
        Return port1
    End Function

    ''' <summary>
    ''' Builds the info text for a crossed communication. A designed one gives the route author, the
    ''' interval of its profile pipe, the network type and 0, separated by tabs. An existing one
    ''' returns its profile comment. A designed one without a route returns an empty string.
    ''' </summary>
    Public Shared Function GetInfoTrb(ByVal cmm As obmevel.psm_knl.psm_Kernel.Communic) As String
        Dim tb As Char = Chr(9)
        Dim str_info As String = ""
        If cmm.IsProject = True Then
            If Not cmm.MyTrassa Is Nothing Then
                str_info = cmm.MyTrassa.AutorName & tb & GetNameIntervalTrb(cmm.MyTrbProfil) & tb & cmm.MyTrassa.TypeComm & tb & 0
            End If
        Else
            str_info = cmm.Profil_Comment
        End If
        Return str_info
    End Function

End Class
End Namespace
