' Converts between mouse pixels and model coordinates for the plan and profile pictures, and draws
' the plan overlays from the active Trassa: the fine grid, the rotated picket labels under each
' pipe, selection masks and the "..." markers that link crossings to other routes. All coordinate
' helpers share one transform (PntCentr with mas_Global, optionally times ActiveTrassa.ms;
' PntCentrP with mp for the profile), with screen Y inverted. Picture_Project_Draw_SendToProfil
' rebuilds RectRef on every paint, and GetRefTrassa hit-tests against that list, so clicks only
' match markers from the most recent draw. Calc_ActiveTrassa_Angeles numbers the plan turns and
' sets IS_ANGEL, UG_POV and UG_POV_NUM, which the picket labels read.
Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global

Partial Public Class FrmMain
    Inherits Form

    '##########################################################################################################################
    Private Function Picture_Sys_PointToPiket(ByVal pMouse As Point, _
                                                     Optional ByVal masTrassa As Boolean = False) As piket
        ' Screen to model: x = (X - PntCentr.X) / (mas_Global * ms.x), y likewise but inverted so
        ' up is positive. Example: centre (400,300), mas_Global 100, ms 1, mouse (500,250) gives
        ' (1, 0.5).
        Try
            ' IIf evaluates both branches, so ActiveTrassa.ms is read even when masTrassa is
            ' False; with no active route this throws and the Catch branch is used.
            Dim ms = IIf(masTrassa, psm_Vars.ActiveTrassa.ms, New piket(1, 1, Nothing, Nothing, Nothing, Nothing, ""))
            Return New piket((pMouse.X - PntCentr.X) / (mas_Global * ms.x), _
                             (PntCentr.Y - pMouse.Y) / (mas_Global * ms.y), Nothing, Nothing, Nothing, Nothing, "")
        Catch ex As Exception
            ' Fallback ignores the route scale, which matches the masTrassa = False result.
            Return New piket((pMouse.X - PntCentr.X) / (mas_Global), _
                    (PntCentr.Y - pMouse.Y) / (mas_Global), Nothing, Nothing, Nothing, Nothing, "")
        End Try
    End Function
    ''' <summary>
    ''' Получение ПИКЕТ координаты из точки (курсора мыши ,точка на форме PictureProf)
    ''' </summary>
    Private Function Picture_Sys_PointToPiketP(ByVal pMouse As Point) As piket
        ' Profile version of the same transform, using PntCentrP and the single scale mp for both
        ' axes.
        Return New piket((pMouse.X - PntCentrP.X) / (mp), _
                                 (PntCentrP.Y - pMouse.Y) / (mp), Nothing, Nothing, Nothing, Nothing, "")
    End Function
    '##########################################################################################################################
    Private Function Picture_Sys_PiketToPoint(ByVal pReal As piket, _
                                              Optional ByVal masTrassa As Boolean = False) As Point
        ' Inverse of Picture_Sys_PointToPiket with the same optional route scaling.
        Try
            Dim ms = New piket(1, 1, Nothing, Nothing, Nothing, Nothing, "")
            If masTrassa Then ms = psm_Vars.ActiveTrassa.ms

            ' The Double results are narrowed to Integer pixels; a value out of Integer range
            ' throws and falls through to the Catch.
            Return New Point(PntCentr.X + mas_Global * ms.x * pReal.x, _
                             PntCentr.Y - mas_Global * ms.y * pReal.y)
        Catch ex As Exception
        End Try
        ' Nothing for a Point structure is (0,0), so a failed conversion lands on the picture's
        ' top-left corner.
        Return Nothing
    End Function
    ''' <summary>
    ''' Получение координаты точки на форме PictureProfil из ПИКЕТ координаты
    ''' </summary>
    Private Function Picture_Sys_PiketToPointP(ByVal pReal As piket) As Point
        Try
            Return New Point(PntCentrP.X + mp * pReal.x, _
                             PntCentrP.Y - mp * pReal.y)
        Catch ex As Exception
        End Try
        ' As above, a failure yields Point (0,0).
        Return Nothing
    End Function
    '##########################################################################################################################
    Private Sub Picture_Sys_Draw_Santimetrovka(ByVal gr As Graphics)
        ' Draws light grey grid lines every 0.01 model units between _UGor and
        ' RangeBlackGround.H2.H vertically and from 0 to RangeBlackGround.y horizontally.
        Dim ms As Double
        Dim tm As Double
        Dim str As Double
        Dim xlen As Double
        Dim ymax As Double = psm_Vars.ActiveTrassa._UGor
        Dim xmax As Double = 0

        str = psm_Vars.ActiveTrassa.RangeBlackGround.H2.H
        xlen = psm_Vars.ActiveTrassa.RangeBlackGround.y
        tm = 0.01 * mas_Global

        ms = 0.01 * mas_Global * psm_Vars.ActiveTrassa.ms.x ' шаг сантиметровки
        ' Grid is skipped when either line spacing is 3 px or less. Example: mas_Global 200 gives
        ' tm = 2, so nothing is drawn; mas_Global 500 with ms.x 1 gives 5 px and the grid appears.
        If (tm <= 3) Or (ms <= 3) Then Exit Sub

        Do Until ymax >= str
            _DrawLine(0, ymax, psm_Vars.ActiveTrassa.RangeBlackGround.y, ymax, 0, gr, Pens.LightGray, False, False, Nothing)
            ymax = ymax + 0.01
        Loop

        Do Until xmax >= xlen
            _DrawLine(xmax, psm_Vars.ActiveTrassa._UGor, xmax, psm_Vars.ActiveTrassa.RangeBlackGround.H2.H, 0, gr, Pens.LightGray, False, False, Nothing)
            ' Vertical lines step by 0.01 * ms.x because X coordinates here are already multiplied
            ' by the route's horizontal scale.
            xmax = xmax + 0.01 * psm_Vars.ActiveTrassa.ms.x
        Loop

    End Sub
    '##########################################################################################################################
    Private Function Picture_Project_SetSelectModeTruba(ByVal Truba As Communic) As Integer
        ' Returns -1 when the mouse is near the pipe's AXE.x end, 1 when near its AXE.base.x end,
        ' 0 otherwise or while ModeMove is 4, and -7 when there is no pipe.
        If ModeMove = 4 Then Return 0
        If IsNothing(Truba) Then Return -7

        Dim lvx As Double = Truba.AXE.base.x - Truba.AXE.x
        ' Unscaled mouse X is divided by ms.x to bring it into the pipe's axis units.
        Dim altx As Double = Picture_Sys_PointToPiket(PntMouse).x / psm_Vars.ActiveTrassa.ms.x

        ' An end zone is one fifth of the pipe length. Example: AXE.x 10 and base.x 20 give a
        ' threshold of 2, so mouse x 11 returns -1, 19 returns 1, and 15 returns 0.
        If altx - Truba.AXE.x < lvx / 5 Then Return -1
        If Truba.AXE.base.x - altx < lvx / 5 Then Return 1

        Return 0
    End Function
    '##########################################################################################################################
    Private Sub Picture_Project_Draw_PIKETY(ByVal gr As Graphics)
        ' Text height is 0.25 model units converted to pixels, so labels scale with zoom. FP is
        ' half that size, and both fonts are disposed in the Finally.
        Dim HeightText As Single = 0.25
        Dim F As New Font(psm_Vars.DEFAULT_FONT_NAME, _
                    HeightText * CSng(mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)

        Dim FP As New Font(psm_Vars.DEFAULT_FONT_NAME, _
                  (HeightText / 2) * CSng(mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
        Try

        Dim pF As piket
        ' Plan pickets are indexed in step with Trubs, so s1 needs at least one entry per pipe.
        Dim s1 As arrPikets = psm_User.functions.Trassa_Generate_planPikets( _
                                                psm_Vars.ActiveTrassa)
        Dim ms = psm_Vars.ActiveTrassa.ms.x

        For t = 0 To psm_Vars.ActiveTrassa.Trubs.Count - 1
            Dim tr As Trassa = Nothing
            Dim tr_wsk As piket = Nothing
            Dim tr_po As Integer = Nothing
            Dim tr_num As Integer

            Dim is_Conn As Boolean = psm_User.functions.psm_IsConnect( _
                                   psm_Vars.ActiveTrassa, _
                                   psm_Vars.ActiveTrassa.Trubs(t), False, True, _
                                   tr, tr_wsk, tr_po, tr_num)
            ' The style code passed to _DrawText_ is 1 for a plain picket, 3 when the pipe start
            ' is connected to another route, and 5 for a turn.
            Dim _type As Integer = IIf(is_Conn, 3, 1)
            pF = s1(t)
            If Not IsNothing(pF) Then
                Dim NAme As String = ""

                ' The base name plus any connection suffix is cached in PROJECT_PIKET_LEFT and
                ' built only while that field is empty. The turn and bend suffixes below are
                ' appended on every draw and are never cached.
                If psm_Vars.ActiveTrassa.Trubs.Item(t).PROJECT_PIKET_LEFT = "" Then

                    Dim TPR As Communic = Nothing
                    If t < psm_Vars.ActiveTrassa.Trubs.Count Then _
                        TPR = psm_Vars.ActiveTrassa.Trubs(t)

                    NAme = psm_User.functions.Trassa_Generate_PiketName( _
                    psm_Vars.ActiveTrassa, pF, TPR, False)

                    Try
                        ' Names the picket on the connected route (tr, tr_wsk) and adds its tee
                        ' description in parentheses. Any failure leaves the plain name.
                        Dim SR As String = psm_User.functions.Trassa_Generate_PiketName( _
                    tr, tr_wsk, Nothing, False)
                        If SR <> "" Then
                            Dim Marka As String = psm_Vars.ActiveTrassa.Trubs.Item(t).Mater
                            Dim t_String As String = psm_Vars.ActiveTrassa.Trubs.Item(t).Trassa_Troynik_String(tr_po, Marka, tr)
                            NAme = NAme & "(" & SR & ")" & t_String
                        End If
                    Catch ex As Exception
                    End Try
                    psm_Vars.ActiveTrassa.Trubs.Item(t).PROJECT_PIKET_LEFT = NAme

                Else
                    NAme = psm_Vars.ActiveTrassa.Trubs.Item(t).PROJECT_PIKET_LEFT
                End If

                Dim FLT As Boolean = Not (IsNothing( _
                                      psm_Vars.ActiveTrassa.Trubs.Item(t).LV_Trb))

                If psm_Vars.ActiveTrassa.Trubs.Item(t).IS_ANGEL Then
                    Try
                        NAme = NAme & " УП" & _
                                psm_Vars.ActiveTrassa.Trubs(t).UG_POV_NUM.ToString & _
                                "^" & psm_Vars.ActiveTrassa.INDEX_PIK & "^-" & _
                                psm_Vars.ActiveTrassa.Trubs(t).UG_POV
                        _type = 5
                        If Not FLT Then
                            ' UG_POV holds text such as "150°". Stripping the degree sign gives an
                            ' integer, and 180 minus it is printed as the bend angle, so "150°"
                            ' becomes "(отвод 30°)".
                            Dim _Ugol As Integer = psm_Vars.ActiveTrassa.Trubs.Item(t).UG_POV.Replace("°", "")
                            Dim Text As Integer

                            Dim vert As Integer = psm_Vars.ActiveTrassa.Trubs.Item(t).Get_Angel_From_Plan_Std(Text)

                            ' A zero result from Get_Angel_From_Plan_Std selects the elastic-bend
                            ' wording instead of a fitting angle.
                            If vert = 0 Then
                                NAme = NAme & " упругим изгибом R≥25D"
                            Else
                                NAme = NAme & "(отвод " & (180 - _Ugol) & "°)"
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If

                Dim TprPrev = psm_Vars.ActiveTrassa.Trubs.Item(t).GetPrevTrb(1)
                ' A pipe with LV_Trb set is always labelled with two 90° bends, and the slope
                ' checks are skipped.
                If FLT Then
                    NAme = NAme & "(2 отвода 90°)"
                Else
                    ' The absolute slope is rounded to 3 places and tested against narrow windows
                    ' around tan 30°, tan 45° and tan 60° (0.577, 1.000, 1.732), which match the
                    ' 30/45/60 labels.
                    Dim _UGol As Double = Math.Round(Math.Abs(psm_Vars.ActiveTrassa.Trubs.Item(t).func_Uklon), 3)
                    Dim FL0 = _UGol >= 0.576 And _UGol <= 0.578
                    Dim FL1 = _UGol >= 0.999 And _UGol <= 1.001
                    Dim FL2 = _UGol >= 1.731 And _UGol <= 1.733
                    Dim FL_5Grad = FL0 Or FL1 Or FL2
                    If FL_5Grad Then
                        Dim StUG As String = "30"
                        If FL1 Then StUG = "45"
                        If FL2 Then StUG = "60"
                        NAme = NAme & "(отвод " & StUG & "°)"
                    Else
                        ' If this pipe's slope matches none of the windows, the previous pipe's
                        ' slope is tested the same way.
                        If Not IsNothing(TprPrev) Then
                            Dim _UGol_prev As Double = Math.Round(Math.Abs(TprPrev.func_Uklon), 3)
                            Dim FL0p = _UGol_prev >= 0.576 And _UGol_prev <= 0.578
                            Dim FL1p = _UGol_prev >= 0.999 And _UGol_prev <= 1.001
                            Dim FL2p = _UGol_prev >= 1.731 And _UGol_prev <= 1.733
                            Dim FL_5Gradp = FL0p Or FL1p Or FL2p
                            If FL_5Gradp Then
                                Dim StUG As String = "30"
                                If FL1p Then StUG = "45"
                                If FL2p Then StUG = "60"
                                NAme = NAme & "(отвод " & StUG & "°)"
                            End If
                        End If
                    End If
                End If

                ' The label anchor is 1.5 units before the pipe start on the _UGor line, scaled by
                ' ms.x, and the text is drawn rotated 90°.
                Dim sp As New piket((psm_Vars.ActiveTrassa.Trubs(t).AXE.x - 1.5) * ms, psm_Vars.ActiveTrassa._UGor, Nothing, Nothing, Nothing, Nothing, "")

                _DrawText_(sp, NAme, _type, gr, F, 90, 0, False, True, False, 0, Nothing, False, False, Nothing, True, FP, False)

            End If

            ' Only the last pipe also gets a label at its far end (AXE.base.x), built from pF.base
            ' of the same plan picket.
            If t = psm_Vars.ActiveTrassa.Trubs.Count - 1 Then
                If pF IsNot Nothing AndAlso pF.base IsNot Nothing Then
                    Dim NAme As String = ""

                    If psm_Vars.ActiveTrassa.Trubs.Item(t).PROJECT_PIKET_RIGHT = "" Then
                        Dim TPR As Communic = psm_Vars.ActiveTrassa.Trubs.Item(psm_Vars.ActiveTrassa.Trubs.Count - 1)
                        NAme = psm_User.functions.Trassa_Generate_PiketName(psm_Vars.ActiveTrassa, pF.base, TPR, False)

                        Dim STr As Integer = Nothing
                        Dim tPO As Integer = Nothing

                        ' Connection check for the far end, made with the third argument True
                        ' instead of False.
                        is_Conn = psm_User.functions.psm_IsConnect(psm_Vars.ActiveTrassa, _
                           psm_Vars.ActiveTrassa.Trubs(t), True, True, tr, tr_wsk, STr, tPO)


                        If is_Conn Then
                            _type = 3
                            Try
                                Dim SR As String = psm_User.functions.Trassa_Generate_PiketName(tr, tr_wsk, Nothing, False)
                                If SR <> "" Then
                                    Dim Marka As String = psm_Vars.ActiveTrassa.Trubs.Item(t).Mater
                                    Dim t_String As String = psm_Vars.ActiveTrassa.Trubs.Item(t).Trassa_Troynik_String(STr, Marka, tr)
                                    NAme = NAme & "(" & SR & t_String & ")"
                                End If
                            Catch ex As Exception
                            End Try

                        Else
                            _type = 1
                        End If

                        ' Cached like the left label, so it is built only while
                        ' PROJECT_PIKET_RIGHT is empty.
                        psm_Vars.ActiveTrassa.Trubs.Item(t).PROJECT_PIKET_RIGHT = NAme
                    Else
                        NAme = psm_Vars.ActiveTrassa.Trubs.Item(t).PROJECT_PIKET_RIGHT
                    End If

                    Dim sp As New piket((psm_Vars.ActiveTrassa.Trubs(t).AXE.base.x - 1.5) * ms, psm_Vars.ActiveTrassa._UGor, Nothing, Nothing, Nothing, Nothing, "")
                    _DrawText_(sp, NAme, _type, gr, F, 90, 0, False, True, False, 0, Nothing, False, False, Nothing, True, FP, False)
                End If
            End If
        Next

        Finally
        F.Dispose()
        FP.Dispose()
        End Try
    End Sub
    '##########################################################################################################################
    Private Sub Picture_Draw_Green_Hole(ByRef gr As Graphics)
    End Sub
    '##########################################################################################################################
    Private Sub Picture_Project_DrawTrassa(ByRef gr As Graphics)
        If IsNothing(psm_Vars.ActiveTrassa) Then Exit Sub

        Picture_Draw_Green_Hole(gr)

        ' The route sketch is drawn before the early exit, so IsGNB routes still show it but get
        ' no selection masks.
        psm_Vars.ActiveTrassa.ESKIZ_DRAW_OLD(gr, PntCentr, mas_Global, realPnt)

        If psm_Vars.ActiveTrassa.IsGNB Then Exit Sub

        Dim pTruba As Communic
        ' In user-select mode only pipes flagged Selected are masked. Otherwise SelectPrObject is
        ' masked first, then every selected pipe, so one pipe can be masked twice.
        If FL_USER_SELECT Then
            For ir = 0 To psm_Vars.ActiveTrassa.Trubs.Count - 1
                pTruba = psm_Vars.ActiveTrassa.Trubs(ir)
                If pTruba.Selected Then Picture_Project_DrawMaskTruba(pTruba, gr)
            Next
        Else
            If Not IsNothing(SelectPrObject) Then
                Picture_Project_DrawMaskTruba(SelectPrObject, gr)
            End If

            For ir = 0 To psm_Vars.ActiveTrassa.Trubs.Count - 1
                pTruba = psm_Vars.ActiveTrassa.Trubs(ir)
                If pTruba.Selected Then Picture_Project_DrawMaskTruba(pTruba, gr)
            Next
        End If
    End Sub
    '##########################################################################################################################
    Private Function GetRefTrassa(ByVal p As Point) As String
        ' Hit-tests a 1×1 rectangle at the point against the marker rectangles from the last paint
        ' and returns the first matching trsID, or Nothing.
        Try
            Dim r As Rectangle
            For k = 0 To RectRef.Count - 1
                r = RectRef(k).rect
                If r.IntersectsWith(New Rectangle(p.X, p.Y, 1, 1)) Then
                    Return RectRef(k).trsID
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    '##########################################################################################################################
    Private Sub Picture_Project_Draw_SendToProfil(ByVal gr As Graphics)
        ' Cleared before the toggle check, so when the toggle is off, or there is no active route,
        ' GetRefTrassa finds nothing.
        RectRef.Clear()
        If Not tbMoveToProfil.Checked Then Exit Sub

        If IsNothing(psm_Vars.ActiveTrassa) Then Exit Sub

        Dim TRS As Trassa = psm_Vars.ActiveTrassa

        Dim FSC As Brush = New SolidBrush(Color.FromArgb(150, Fore_BW_Color()))


        For Each p As Communic In TRS.Pereses
            If p.IsProject Then
                ' Marker X is the crossing's profile position plus its optional offX, converted to
                ' pixels with PntCentr and mas_Global without the route scale.
                Dim d0 As Double = p.ProfPos.x
                If Not IsNothing(p.offData) Then d0 = d0 + p.offData.offX

                Dim x0 As Single = PntCentr.X + d0 * mas_Global

                ' Markers within 60 px of the left edge are neither drawn nor made clickable.
                If x0 > 60 Then
                    Dim st As String = "..."
                    Dim s As SizeF = gr.MeasureString(st, BFB.Font)
                    ' Hit box is the "..." text width, centred on x0, and a fixed 14 px tall at
                    ' the top of the picture.
                    Dim r As Rectangle = New Rectangle(x0 - s.Width / 2, _
                                                      0, _
                                                      s.Width, _
                                                      14)
                    gr.FillRectangle(FSC, r)
                    Dim w As RT
                    w.rect = r
                    ' Each box records the AXE ID of the route that owns the crossing, which
                    ' GetRefTrassa returns on a click.
                    w.trsID = p.MyTrassa.AXE.ID
                    RectRef.Add(w)
                    gr.DrawString(st, BFB.Font, Brushes.Yellow, _
                                  x0 - s.Width / 2, 0)
                End If
            End If
        Next

        FSC.Dispose()
        TRS = Nothing
    End Sub
    '##########################################################################################################################
    Public Sub Calc_ActiveTrassa_Angeles()
        ' Rebuilt with exactly one entry per pipe. Entries stay empty unless that pipe starts a
        ' counted turn, in which case they read "number:angle".
        ActTrgAngeles = New List(Of String)
        Dim nUg As Integer = 0
        Try
            ' Numbering continues from Start_Num_Ugol; if that read throws, counting starts at 0.
            nUg = psm_Vars.ActiveTrassa.Start_Num_Ugol
        Catch ex As Exception
        End Try
        Dim tPr As Trassa = psm_Vars.ActiveTrassa
        For ir = 0 To tPr.Trubs.Count - 1
            ActTrgAngeles.Add("")
            ' The first pipe has no predecessor, so it never starts a turn.
            If ir <= 0 Then Continue For
            Dim p0 As piket = tPr.Trubs(ir - 1).AXE.PlanSegment
            Dim p1 As piket = tPr.Trubs(ir).AXE.PlanSegment
            If IsNothing(p0) Or IsNothing(p1) Then Continue For

            ' The angle between consecutive plan segments, converted from radians to degrees and
            ' made positive.
            Dim _Angel As Double = Math.Abs(ObjAcCmd.COMM_GET_ANGEL(p0, p1) * 180 / Math.PI)
            If psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Then
                ' For this route type the supplement is used. Example: 150° from the segments
                ' becomes a 30° turn.
                _Angel = 180 - _Angel
            End If

            Dim ugPOV As String = Math.Round(_Angel).ToString & "°"

            Dim FL_Don_or_trborrvov_truba As Boolean = False

            If psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Then
                Dim SetTrb_Connect_R As Trassa = Nothing
                Dim SetTrb_Connect As piket = Nothing
                Dim tr_wsk As Integer = Nothing
                Dim tr_po As Integer
                FL_Don_or_trborrvov_truba = psm_User.functions.psm_IsConnect(psm_Vars.ActiveTrassa, _
                       tPr.Trubs(ir), False, True, SetTrb_Connect_R, SetTrb_Connect, tr_wsk, tr_po)
            End If

            ' Counted only if the angle is nonzero, below 179.5°, and the pipe is not connected to
            ' another route. Each counted turn takes the next number, so the first one after
            ' Start_Num_Ugol 0 is numbered 1.
            If _Angel <> 0 And FL_Don_or_trborrvov_truba = False And _Angel < 179.5 Then
                nUg = nUg + 1
                tPr.Trubs(ir).IS_ANGEL = True
                tPr.Trubs(ir).UG_POV = ugPOV
                tPr.Trubs(ir).UG_POV_NUM = nUg
                ActTrgAngeles(ActTrgAngeles.Count - 1) = nUg.ToString & ":" & ugPOV
            End If
        Next
        tPr = Nothing
    End Sub
    '##########################################################################################################################
    Private Sub Picture_Project_draw_Angel_and_ref(ByVal gr As Graphics)
        ' Runs first so that RectRef is rebuilt before the angles are painted over the markers.
        Picture_Project_Draw_SendToProfil(gr)
        Picture_Project_Draw_Angel(gr)
    End Sub
End Class
