' Computes a route's profile in the drawing: the red ground, the black ground along the axis,
' default HarPnts points and, for each pipe, ground heights at its two ends. COMM_CALC_PROFIL
' (driven from the main form) and COMM_CALC_PROFIL_MINI (given a route, no form) run the same
' chain: load the route's xdata and project record, call COMM_CALC_RED_GROUND for passes 1 to 3,
' then COMM_CALC_BLACK_ZEM, reconcile with psm_Vars.vPrPikets, create default points and finish
' with COMM_CALC_ALL_PERES. Every step works on psm_Vars.ActiveTrassa, so it must be set first.
' Many steps swallow exceptions and go on with partial results.
Imports Autodesk.AutoCAD.ApplicationServices
Imports obmevel.psm_knl.psm_function_system
Imports Autodesk.AutoCAD.DatabaseServices
Imports TVec = Autodesk.AutoCAD.Colors.Color
Imports obmevel.psm_ac.psm_acad_frms

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global

Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.CompilerServices.RuntimeHelpers

Imports obmevel.psm_ac
Imports obmevel.psm_ac.acad_function_net
Imports obmevel.psm_ac.acad_function_net.acad_function_own_net

Namespace psm_Cmd
    Partial Public Class psm_commads

        ''' <summary>
        ''' Builds the existing-ground profile segment by segment along the route axis. A segment
        ''' whose triangle selection, clipping or profile build throws is skipped silently, and
        ''' DB_BLK is still advanced by its length.
        ''' </summary>
        Public Shared Sub COMM_CALC_BLACK_ZEM()
            ' Running profile distance of the current segment's start; it grows by the length
            ' of every segment.
            Dim DB_BLK As Double = 0
            Dim kol_bld As Integer = 0
            Dim ac = psm_Vars.ActiveTrassa.AXE
            ' Reset rewinds the axis; each MoveNext makes ac.Current the next segment, and the
            ' loop ends when MoveNext returns False.
            ac.Reset()
            Do While (ac.MoveNext())

                Dim c = ac.GetCurrentSegment

                Dim ArrTrg As arrPikets = Nothing
                Try
                    ArrTrg = SelectTrgsForLine(c, 0)
                Catch ex As Exception

                End Try


                Dim ArrZakr As arrPikets = Nothing
                If ArrTrg IsNot Nothing Then
                    Try
                        ' GetLines clips the picked triangles to this segment; its result is the
                        ' only input to the profile build below.
                        ArrZakr = c.GetLines(ArrTrg)
                    Catch ex As Exception

                    End Try
                End If

                If ArrZakr IsNot Nothing Then
                    Try
                        ' DB_BLK is passed so the segment's ground profile is placed at its
                        ' running distance from the axis start rather than from zero.
                        Dim vBlack As arrPikets = Make_Profil_BlackGround(psm_Vars.ActiveTrassa.AXE, DB_BLK, ac.Current, ArrZakr, psm_Vars.ActiveTrassa.ms)
                        If vBlack IsNot Nothing Then

                            ' Heights at the segment's start point (c) and end point (c.base),
                            ' both mapped to profile coordinates at the same DB_BLK offset.
                            Dim vGrBegin = ac.PlanToProfil(psm_Vars.ActiveTrassa.ms, DB_BLK, ac.Current, c.Copy(True), Nothing, 0)
                            Dim vGrEnd = ac.PlanToProfil(psm_Vars.ActiveTrassa.ms, DB_BLK, ac.Current, c.base.Copy(True), Nothing, 0)

                            ' On arc segments every selected triangle is recolored to color index
                            ' 1 by its handle; this marks the drawing only and leaves the profile
                            ' unchanged.
                            If ac.Current.isArcPiket Then

                                Dim iii As Integer

                                For iii = 0 To ArrTrg.Count - 1

                                    Dim i_trg = ArrTrg(iii).ID_trg
                                    acad_function_net.acadnet_Primitive_GetByHandle(i_trg, Nothing, False)
                                    acad_function_net.acadnet_Primitive_SetColor(i_trg, 1, Nothing, Nothing)

                                Next
                            End If

                            ' The start and end heights are joined with vBlack into the segment's
                            ' stored profile lines, which the step after the loop reads through
                            ' UnionLines(.AXE).
                            ac.Current.ProfLines = Profil_Ground_InsertZaplatka_(vGrBegin, vGrEnd, vBlack)
                            kol_bld += 1
                        End If
                    Catch ex As Exception

                    End Try

                End If

                ' ac refers to the same AXE object, so this checks ac.Current. The distance grows
                ' even for skipped segments, so later segments keep their positions: segments of
                ' 40 and 25 start at 0 and 40, and the third at 65.
                If psm_Vars.ActiveTrassa.AXE.Current IsNot Nothing Then _
                DB_BLK += ac.Current.Len(Nothing)

            Loop

            ac = Nothing
            Try
                With psm_Vars.ActiveTrassa
                    ' The per-segment profiles become one piket line, which is height-corrected
                    ' and appended to RelefLines; Ords then maps the whole axis from distance 0
                    ' using those relief lines.
                    Dim axe As piket = UnionLines(.AXE)
                    Profil_CorrectH_Zaplatka_(axe)

                    CType(.RelefLines, List(Of piket)).Add(axe)

                    .Ords = .AXE.PlanToProfil(.ms, 0, Nothing, Nothing, .RelefLines, 0)
                    .RangeBlackGround = GetRangeGroundBlack(axe)

                    ' The base level is recomputed only when it is 0 or still equals HErrVAl minus
                    ' Hprof, so a level set earlier is kept. Example: top height 153.7 with Hprof
                    ' 2 rounds to 152; if Ugor reads 152 and StepUG is 5, 152 \ 5 gives 30, so the
                    ' level becomes 150.
                    If ._UGor = 0 Or ._UGor = HErrVAl - psm_Vars.psmSettings.Hprof Then
                        ._UGor = Math.Round(.RangeBlackGround.H1.H - psm_Vars.psmSettings.Hprof)
                        If psm_Vars.psmSettings.StepUG <> 1 Then
                            ._UGor = (CLng(.Ugor) \ psm_Vars.psmSettings.StepUG) * psm_Vars.psmSettings.StepUG
                        End If
                    End If

                    ' Runs only for routes whose TypeComm contains _AUTO, with a valid ground
                    ' height and SetEdit at 0; ZL0 spans the first and last pipe index, and
                    ' setting SetEdit to 1 keeps this from running again before the xdata and
                    ' project record are saved.
                    If (.RangeBlackGround.H1.H > HErrVAl) And .SetEdit = 0 Then
                        If psm_Vars.ActiveTrassa.TypeComm.IndexOf("_AUTO") <> -1 Then
                            Dim ZL0() As Integer = {0, psm_Vars.ActiveTrassa.Trubs.Count - 1}
                            Dim VMIN As Double = -1.2
                            .SET_ZLOJENIE(2, ZL0, VMIN)
                            .SetEdit = 1
                            acad_function_net.acadnet_Trassa_SetXdata(psm_Vars.ActiveTrassa, "", Nothing)
                            acad_function_net.acadnet_Project_XRec_Save(psm_Vars.ActiveTrassa, True, True, False, False)
                        End If
                    End If


                End With
            Catch ex As Exception
                psm_Msg_Box("Ошибка в расчете профиля земли" & vbNewLine & ex.Message, vbOKOnly, "ПС Профиль")
            End Try
        End Sub

        ''' <summary>
        ''' Runs the profile chain for t without the main form and without messages. t becomes the
        ''' active route before the indexRange check, so an early exit still leaves it active.
        ''' </summary>
        Public Shared Sub COMM_CALC_PROFIL_MINI(ByVal t As Trassa)
            If t Is Nothing Then Exit Sub

            psm_Vars.ActiveTrassa = t

            If psm_Vars.indexRange Is Nothing Then Exit Sub


            acad_function_net.acadnet_Trassa_GetXdata(t, "", Nothing)
            acad_function_net.acadnet_Project_XRec_Load(t)

            ' Red-ground passes 1 to 3 run before the black ground, in the same order in both
            ' entry points.
            For fgg As Integer = 1 To 3 Step 1
                COMM_CALC_RED_GROUND(fgg)
            Next

            COMM_CALC_BLACK_ZEM()


            If psm_Vars.vPrPikets IsNot Nothing Then
                COMM_PROJECT_TRASSA_SVERKA_PNT(psm_Vars.vPrPikets)
            End If

            Try
                COMM_CREATE_DEFAULT_HAR_PNTS(t.HarPnts, -1)
                Dim _crCreateZem As Double = 1.5

                ' HarPntsZem get 2.7 instead of 1.5 only when the route scale's x is exactly 0.1;
                ' HarPnts always get -1.
                If t.ms.x = 0.1 Then _crCreateZem = 2.7

                COMM_CREATE_DEFAULT_HAR_PNTS(t.HarPntsZem, _crCreateZem)

            Catch ex As Exception

            End Try

            COMM_CALC_ALL_PERES(True)

        End Sub

        Public Shared Sub COMM_CALC_PROFIL(ByVal withcloseMsg As Boolean, ByVal Hi As Boolean)

            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_.isRemoteActiveTrassa = psm_isRemote(psm_Vars.ActiveTrassa, True)


                Dim isRemoteActiveTrassa As Boolean = psm_acad_Global.Fmain_.isRemoteActiveTrassa

                psm_acad_Global.Fmain_.L_Spec.Visible = True

                ' Without an index range the status label is hidden and cleared, and the user is
                ' told why before returning.
                If psm_Vars.indexRange Is Nothing Then
                    psm_acad_Global.Fmain_.L_Spec.Visible = False
                    psm_acad_Global.Fmain_.L_Spec.Text = ""
                    psm_Msg_Box("Профиль не может быть раcсчитан." & vbNewLine &
                              "Область индексирования для элементов поверхности не определена." & vbNewLine &
                              "Возможно элементы поверхности не загружены.", vbOKOnly, "ПС Профиль")
                    Exit Sub
                End If

                psm_Vars.WAIT_CALC_PROFIL = False
                psm_acad_Global.Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
                psm_acad_Global.Fmain_.Lst_Comms_Add("Расчет профиля")

                If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
                psm_acad_Global.Fmain_.L_Spec.Text = "Ожидайте окончания расчета профиля"

                ' The xdata and project record are reloaded only when isRemoteActiveTrassa and
                ' FromExeLoad are both False; otherwise the values already in memory are used.
                If Not isRemoteActiveTrassa And Not psm_acad_Global.Fmain_.FromExeLoad Then
                    acad_function_net.acadnet_Trassa_GetXdata(psm_Vars.ActiveTrassa, "", Nothing)
                    acad_function_net.acadnet_Project_XRec_Load(psm_Vars.ActiveTrassa)
                End If


                For fgh As Integer = 1 To 3 Step 1
                    COMM_CALC_RED_GROUND(fgh)
                Next

                COMM_CALC_BLACK_ZEM()

                If psm_Vars.vPrPikets IsNot Nothing Then
                    COMM_PROJECT_TRASSA_SVERKA_PNT(psm_Vars.vPrPikets)
                End If

                Try
                    COMM_CREATE_DEFAULT_HAR_PNTS(psm_Vars.ActiveTrassa.HarPnts, -1)
                    Dim _crCreateZem As Double = 1.5

                    If psm_Vars.ActiveTrassa.ms.x = 0.1 Then _crCreateZem = 2.7

                    COMM_CREATE_DEFAULT_HAR_PNTS(psm_Vars.ActiveTrassa.HarPntsZem, _crCreateZem)

                Catch ex As Exception
                    psm_function_system.psm_Msg_Box("Ошибка 88. В расчете поверхности земли" & vbNewLine & ex.Message, vbOKOnly, "ПС Профиль")

                    ' A failure here ends the run before the POS step, COMM_CALC_ALL_PERES and the
                    ' per-pipe heights, with the status text still showing the wait message.
                    Exit Sub
                End Try


                If psm_acad_Global.Fmain_.SloyPos.Checked Then
                    psm_Vars.ActiveTrassa.posTrs = COMM_LOAD_POS_TRASSA(psm_Vars.ActiveTrassa.posID)
                    COMM_CREATE_DEFAULT_HAR_PNTS_POS(psm_Vars.ActiveTrassa.posTrs)
                    ' A route without a POS axis has no posTrs, and the profile goes on without it.
                    If psm_Vars.ActiveTrassa.posTrs IsNot Nothing Then psm_Vars.ActiveTrassa.posTrs.POS_CALC()
                End If

                COMM_CALC_ALL_PERES(True)


                ' Each pipe's end heights are read after COMM_CALC_ALL_PERES, from the relief
                ' lines COMM_CALC_BLACK_ZEM appended.
                For Each CRB As Communic In psm_Vars.ActiveTrassa.Trubs

                    Dim aa = Now()
                    ObjAcCmd.COMM_CALC_ZEM_PROFIL_PIKET(CRB)
                    Dim dlg = Now - aa

                Next

                psm_acad_Global.Fmain_.ME_REFRESH()

                psm_acad_Global.Fmain_.L_Spec.Text = "Расчет профиля завершён"
                If withcloseMsg Then psm_acad_Global.Fmain_.Timer1.Enabled = True

                psm_Vars.WAIT_CALC_PROFIL = False
                psm_acad_Global.Fmain_.procTxt.Text = ""
            End If


        End Sub

        ''' <summary>
        ''' Hands each axis segment's RedProfLines to the pipe with the same index, so segment i and
        ''' Trubs(i) must line up.
        ''' </summary>
        Public Shared Sub COMM_COPY_RED_ZEM_TO_TRUBS(ByRef trs As Trassa)

            Dim i As Integer = 0
            Dim ac As piket = trs.AXE
            ac.Reset()
            ' The MoveNext result is not checked; the loop ends only when the assignment throws,
            ' for example once i runs past the pipes, and pipes handled before that keep their
            ' assignment.
            Do
                ac.MoveNext()

                Try
                    trs.Trubs(i).AXE.RedProfLines = ac.Current.RedProfLines
                Catch ex As Exception
                    Exit Do
                End Try
                i += 1

            Loop


            ac = Nothing
        End Sub


        ''' <summary>
        ''' Builds trb.BLK_RED_ZEM as a two-piket line, start then end, each holding the height from
        ''' RelefLines(0) and the height found in the pipe's RedProfLines.
        ''' </summary>
        Public Shared Sub COMM_CALC_ZEM_PROFIL_PIKET(ByRef trb As Communic)

            ' Plan x of the pipe's start and end are scaled by ms.x to profile distances; x 1250
            ' with ms.x 0.1 gives d 125.
            Dim d As Double = trb.AXE.x * psm_Vars.ActiveTrassa.ms.x
            Dim dd As Double = trb.AXE.base.x * psm_Vars.ActiveTrassa.ms.x

            Dim v_pknt_b As piket = Nothing
            Dim v_pknt_e As piket = Nothing

            Try
                Dim v_redP_line = trb.AXE.RedProfLines
                ' For each end the first red line that returns a piket wins; a Nothing result
                ' moves the search on to the next line.
                For ii = 0 To v_redP_line.Count - 1
                    If v_pknt_b Is Nothing Then _
                    v_pknt_b = v_redP_line(ii).pGetCurrentH(d, False)

                    If v_pknt_e Is Nothing Then _
                    v_pknt_e = v_redP_line(ii).pGetCurrentH(dd, False)
                Next

                ' If no line returned the end point, the search repeats 0.001 before dd.
                If v_pknt_e Is Nothing Then
                    For ii = 0 To v_redP_line.Count - 1
                        If v_pknt_e Is Nothing Then _
                        v_pknt_e = v_redP_line(ii).pGetCurrentH(dd - 0.001, False)
                    Next
                End If


            Catch ex As Exception

            End Try

            Try
                Dim v_pknt_b_red As piket = psm_Vars.ActiveTrassa.RelefLines(0).pGetCurrentH(d, False)
                Dim v_pknt_e_red As piket = psm_Vars.ActiveTrassa.RelefLines(0).pGetCurrentH(dd, False)

                If v_pknt_e_red Is Nothing Then _
                   v_pknt_e_red = psm_Vars.ActiveTrassa.RelefLines(0).pGetCurrentH(dd - 0.001, False)


                ' A missing red piket leaves V Nothing instead of aborting, so the start piket is
                ' still made with only the relief height.
                Dim V As descrH = Nothing
                Try
                    V = v_pknt_b.H1
                Catch ex As Exception

                End Try
                trb.BLK_RED_ZEM = New piket(trb.AXE.x, trb.AXE.y, v_pknt_b_red.H1, V, Nothing, Nothing, "", False)

                V = Nothing
                Try
                    V = v_pknt_e.H1
                Catch ex As Exception

                End Try
                ' If the start relief lookup is Nothing, BLK_RED_ZEM is left unchanged; if only
                ' the end one is, the Catch leaves it holding just its start piket.
                trb.BLK_RED_ZEM.Add(New piket(trb.AXE.base.x, trb.AXE.base.y, v_pknt_e_red.H1, V, Nothing, Nothing, "", False))
            Catch ex As Exception

            End Try

        End Sub
    End Class
End Namespace
