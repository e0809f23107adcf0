Imports System.Windows.Forms
Imports System.Math
Imports System.Security.Cryptography
Imports psm_atm.psm_sys ' 03042019
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_User.functions

Namespace psm_Kernel
Partial Public Class Trassa
    Inherits sys_filter_propertyBase

    ''' <summary>
    ''' `flLastCol` selects the segment's end point (`AXE.base`) instead of its start; `MIN_ADD` is
    ''' an optional bottom ceiling that only applies when it is above `HErrVAl()`.
    ''' </summary>
    Private Sub COLODEC_ONE_CALC(ByVal Trb As Communic, ByVal PrevTrb As Communic, ByVal flLastCol As Boolean,
                                     ByVal MIN_ADD As Double, noDraw As Boolean, gr As System.Drawing.Graphics, pn As System.Drawing.Pen)
        Dim Col As Communic
        Dim cPrevCol As Communic
        Dim dtCol As DataColdec
        Dim TrbAXE As Piket
        Dim cPist As Double
        Dim cDia As Double
        Dim BegP As Double
        Dim EndP As Double
        Dim dBegP As Double
        Dim dEndP As Double
        Dim flColVisible As Boolean
        Dim cZU As Double
        Dim cH1 As Double
        Dim zL As Double
        Dim PredZL As Double
        Dim PredZR As Double
        Dim pVpad As Piket
        Dim colVisible As Integer
        Dim pLeft As Piket
        Dim pRIGHT As Piket
        Dim cP As Piket
        Dim cValLeft As Double, cValRight As Double
        Dim hdno As Double
        Dim pCur1 As Piket
        Dim pCur2 As Piket
        Dim zLCur As Double
        Dim Hvz As Double
        Dim dt As Double
        Dim i As Integer ' 03042019
        Dim pPist As Piket  ' 03042019

        Col = New Communic

        ' The well data already attached to the chosen end is reused and its links are rewritten,
        ' so a repeated call updates the same object rather than creating a duplicate.
        dtCol = Trb.dtColLeft
        If flLastCol Then dtCol = Trb.dtColRight
        If dtCol Is Nothing Then
            If flLastCol Then
                ' An end well has no right-hand pipe; its number is taken from the segment's end
                ' picket.
                dtCol = New DataColdec(900, "Проектируемый", 0, 1500, Trb, Nothing, Trb.AXE.base.Name)
            Else
                ' A start well sits between the previous segment and this one and is numbered
                ' after this segment's start picket.
                dtCol = New DataColdec(900, "Проектируемый", 0, 1500, Trb.GetPrevTrb(1), Trb, Trb.AXE.Name)
            End If
            dtCol.Set_DefaultColodecType(Trb.MyTrassa.TypeComm) ' 28.01.2019
        Else
            If flLastCol Then
                dtCol._LeftTrb = Trb
                dtCol.Col_Number = Trb.AXE.base.Name
                dtCol._RightTrb = Nothing
            Else
                dtCol._LeftTrb = Trb.GetPrevTrb(1)
                dtCol._RightTrb = Trb
                dtCol.Col_Number = Trb.AXE.Name
            End If
        End If

        ' `cDia` is in millimetres, so dividing by 2000 gives the half-width in metres. Both
        ' values are equal, so the well is centred: with 1000 mm, `BegP` = axis − 0.5 and `EndP` =
        ' axis + 0.5.
        cPist = dtCol.cDia / 2000
        cDia = dtCol.cDia / 2000

        ' Profile lines are sampled at positions multiplied by the horizontal scale `ms.x`. The
        ' well axis itself and `Col.AXE` stay in unscaled units.
        Dim m As Double = ms.x
        Dim Kxaxe As Double = IIf(flLastCol, Trb.AXE.base.x, Trb.AXE.x)
        BegP = Kxaxe - cPist
        EndP = Kxaxe + cDia

        pLeft = Nothing : pRIGHT = Nothing : cP = Nothing

        If RelefLines IsNot Nothing Then
            If RelefLines(0) IsNot Nothing Then
                pLeft = RelefLines(0).pGetCurrentH(BegP * m, False)
                pRIGHT = RelefLines(0).pGetCurrentH(EndP * m, False)
                cP = RelefLines(0).pGetCurrentH(Kxaxe * m, False)
            End If
            ' When the axis falls exactly on a segment boundary, the lookup can miss, so it is
            ' retried 0.01 to the left.
            If cP Is Nothing AndAlso RelefLines(0) IsNot Nothing Then cP = RelefLines(0).pGetCurrentH(Kxaxe * m - 0.01, False)
        End If

        Try
            ' `RZems` collects the ground points found at the well axis, starting with the relief
            ' point. The clear and add failures are swallowed, so missing collections do not stop
            ' the calculation.
            dtCol.RZems.Clear()
        Catch ex As Exception
        End Try
        ' Прямая Релеф
        If cP IsNot Nothing Then
            Try
                dtCol.RZems.Add(cP)
            Catch ex As Exception
            End Try
        End If

        hdno = dtCol.Wgorlovina / 1000
        ' For cable ducts, the ground edges are sampled at the neck width `Wgorlovina` instead of
        ' at the well body: with 700 mm the edges are 0.35 to either side of the axis.
        If isBlockKabKanaliz() Then
            pLeft = RelefLines(0).pGetCurrentH((Kxaxe - hdno / 2) * m, False) ' 31.03.2020
            pRIGHT = RelefLines(0).pGetCurrentH((Kxaxe + hdno / 2) * m, False)
        End If
        ' If only one edge found ground, it is used for both so the wall outline can still be
        ' built.
        If pLeft Is Nothing Then pLeft = pRIGHT
        If pRIGHT Is Nothing Then pRIGHT = pLeft


        pCur1 = Nothing : pCur2 = Nothing : pPist = Nothing

        flColVisible = True
        ' Pressure networks and ducts always take visibility from the per-end flags. A gravity
        ' network uses them only for the first segment or the last well, otherwise it stays
        ' visible.
        If TypeComm = "Водопровод" Or TypeComm = "Напорная канализация" Then
            flColVisible = Trb.LColVis
            If flLastCol Then flColVisible = Trb.RColVis
        End If
        If IsSamotek() And (PrevTrb Is Nothing Or flLastCol) Then
            flColVisible = Trb.LColVis
            If flLastCol Then flColVisible = Trb.RColVis
        End If
        ' 20.05.2021
        If isBlockKabKanaliz() Then
            flColVisible = Trb.LColVis
            If flLastCol Then flColVisible = Trb.RColVis
        End If

        With AXE
            .Reset()
            ' Walks every picket of the trassa. The first red-profile line that returns a height
            ' wins for each of the three sample points.
            While .MoveNext()
                Try
                    If .Current.RedProfLines IsNot Nothing Then
                        For i = 0 To AXE.Current.RedProfLines.Count - 1
                            If isBlockKabKanaliz() Then ' 11.03.2020
                                If pCur1 Is Nothing Then pCur1 = AXE.Current.RedProfLines(i).pGetCurrentH((Kxaxe - hdno / 2) * m, False)
                                If pCur2 Is Nothing Then pCur2 = AXE.Current.RedProfLines(i).pGetCurrentH((Kxaxe + hdno / 2) * m, False)
                            Else
                                If pCur1 Is Nothing Then pCur1 = AXE.Current.RedProfLines(i).pGetCurrentH(BegP * m, False)
                                If pCur2 Is Nothing Then pCur2 = AXE.Current.RedProfLines(i).pGetCurrentH(EndP * m, False)
                            End If

                            If pPist Is Nothing Then pPist = AXE.Current.RedProfLines(i).pGetCurrentH(Kxaxe * m, False)
                            If pPist Is Nothing Then pPist = AXE.Current.RedProfLines(i).pGetCurrentH(Kxaxe * m - 0.01, False)
                            pVpad = Nothing

                            ' A red-profile segment whose x-range contains the axis also
                            ' contributes its height to `RZems`, tagged "ASRED"; several
                            ' overlapping segments can each add a point.
                            Dim r6 As Piket = AXE.Current.RedProfLines(i)
                            If Kxaxe * m >= Round(r6.x, 2) And Kxaxe * m <= Round(r6.base.x, 2) Then
                                pVpad = AXE.Current.RedProfLines(i).pGetCurrentH(Kxaxe * m, False)
                                If pVpad Is Nothing Then pVpad = AXE.Current.RedProfLines(i).pGetCurrentH(Kxaxe * m - 0.01, False)
                                ' 03042019
                                If pVpad IsNot Nothing Then
                                    If pVpad.H1 IsNot Nothing Then
                                        pVpad.Name = "ASRED"
                                        Try
                                            dtCol.RZems.Add(pVpad)
                                        Catch ex As Exception
                                        End Try

                                    End If
                                End If
                            End If

                        Next
                    End If

                Catch ex As Exception
                    ' Any failure while reading one picket abandons the rest of the walk, keeping
                    ' whatever points were found so far.
                    Exit While
                End Try

            End While
        End With

        ' Red-profile heights take precedence over relief. A single found edge is mirrored to the
        ' other edge, as with relief.
        If pCur1 IsNot Nothing Then pLeft = pCur1
        If pCur2 IsNot Nothing Then pRIGHT = pCur2
        If pPist IsNot Nothing Then cP = pPist
        If pCur2 IsNot Nothing And pCur1 Is Nothing Then pLeft = pCur2
        If pCur1 IsNot Nothing And pCur2 Is Nothing Then pRIGHT = pCur1
        dtCol.Hzem0 = cP
        dtCol.Hzem1 = pLeft
        dtCol.Hzem2 = pRIGHT

        ' Without ground at both edges, the well is still added to `cols` but marked invisible, so
        ' each call adds exactly one entry.
        If flColVisible And pLeft IsNot Nothing And pRIGHT IsNot Nothing Then '14.02.2015  06.02.2019

            cZU = HErrVAl()
            ' Pressure lines: the bottom is the lower of the two pipe heights meeting at the well,
            ' minus the clearance from `SelectOtstupDno`. Example: pipe heights 101.2 and 101.0
            ' with a clearance of 0.3 give a bottom of 100.7.
            If psm_atm.psm_sys.Str_FindSubStr(TypeComm, "Водопровод", True, 0) Or psm_atm.psm_sys.Str_FindSubStr(TypeComm, "Напорная канализация", True, 0) Then

                cH1 = dtCol.cZazor / 1000

                If flLastCol Then
                    cH1 = SelectOtstupDno(Trb, Nothing, dtCol)
                    cZU = Trb.AXE.base.H1.H
                Else
                    cPrevCol = Trb.GetPrevTrb(1)
                    cH1 = SelectOtstupDno(cPrevCol, Trb, dtCol)
                    If cPrevCol IsNot Nothing Then
                        cZU = Min(cPrevCol.AXE.base.H1.H, Trb.AXE.H1.H)
                    Else
                        cZU = Trb.AXE.H1.H
                    End If
                End If
                cZU = cZU - cH1

                Dim cColor As Integer = color

                If Not noDraw AndAlso Fmain_ IsNot Nothing Then
                    ' Draws an open U: the left wall from ground down to the bottom, the floor,
                    ' then the right wall.
                    Fmain_._DrawLine(BegP * m, pLeft.H1.H, BegP * m, cZU, cColor, gr, pn)
                    Fmain_._DrawLine(BegP * m, cZU, EndP * m, cZU, cColor, gr, pn)
                    Fmain_._DrawLine(EndP * m, pRIGHT.H1.H, EndP * m, cZU, cColor, gr, pn)
                End If

                dBegP = Trb.SelectSW / 1000

                dtCol.pleft = MakeLine(New Piket(BegP * m, pLeft.H1.H), New Piket(BegP * m, cZU))
                dtCol.pRight = MakeLine(New Piket(EndP * m, pRIGHT.H1.H), New Piket(EndP * m, cZU))
                dtCol.pDno = MakeLine(New Piket(BegP * m, cZU), New Piket(EndP * m, cZU))

            ElseIf IsSamotek() Then ' С О Б И Р А Т Е Л Ь Н И К    ' 16.03.2018
                Dim cH_2 As Double = 0 ' 01.03.2021
                Dim cH_2pr As Double = 0 ' 01.03.2021 11.03.2020
                ' Определить З.Д. колодцев
                If isBlockKabKanaliz() Then cH_2 = Trb.GetProjectDia() / 1000 ' 11.03.2020

                ' Gravity lines: the candidate bottoms are this pipe's height at the axis and at
                ' the right wall. For ducts, each candidate is lowered by the pipe diameter.
                dEndP = Trb.AXE.pGetCurrentH(Kxaxe, False).H1.H - cH_2
                If Not flLastCol Then
                    Try
                        cZU = Trb.AXE.pGetCurrentH(EndP, False).H1.H - cH_2 ' 11.03.2020
                    Catch ex As Exception
                    End Try
                End If

                Dim PrevAXE As Piket = Nothing
                ' When `PrevTrb` is Nothing, the exception skips the previous-pipe heights and
                ' only this segment's heights are used.
                Try
                    If isBlockKabKanaliz() Then cH_2pr = PrevTrb.GetProjectDia() / 1000 ' 11.03.2020
                    PrevAXE = PrevTrb.AXE
                    cZU = Min(PrevAXE.pGetCurrentH(BegP, False).H1.H - cH_2pr, cZU)
                    dEndP = Min(PrevAXE.pGetCurrentH(Kxaxe, False).H1.H - cH_2pr, dEndP)
                Catch ex As Exception
                End Try
                ' The lowest incoming or outgoing pipe height becomes the bottom. Example: 120.50,
                ' 120.42 and a previous pipe at 120.55 give 120.42.
                cZU = Min(dEndP, cZU)

                ' `MIN_ADD` can only lower the bottom, or supply it when none was found: 120.42
                ' with a `MIN_ADD` of 120.30 becomes 120.30.
                If MIN_ADD > HErrVAl() Then
                    If cZU > HErrVAl() Then
                        cZU = Min(cZU, MIN_ADD)
                    Else
                        cZU = MIN_ADD
                    End If
                End If
                PredZL = cZU
                Try
                    If PrevAXE IsNot Nothing And Not flLastCol Then PredZL = PrevAXE.pGetCurrentH(BegP, False).H1.H
                Catch ex As Exception
                End Try
                dBegP = (Trb.SelectSW / 1000)
                PredZR = 0
                ' Pipe diameter minus wall thickness `SelectSW`, both in millimetres. With 315 and
                ' 20 the value is 0.295, the height of the pipe opening above its bottom. The
                ' opening is on the left wall for the last well and on the right wall otherwise.
                cValLeft = IIf(flLastCol, (Trb.GetProjectDia() / 1000) - dBegP, 0)
                cValRight = IIf(flLastCol, 0, (Trb.GetProjectDia() / 1000) - dBegP)
                ' Inside a run, the left opening belongs to the previous pipe, so its diameter and
                ' wall are used there.
                If PrevTrb IsNot Nothing And Not flLastCol Then
                    PredZR = PrevTrb.SelectSW / 1000
                    cValLeft = (PrevTrb.GetProjectDia() / 1000) - PredZR
                End If

                ' The last well has only the incoming pipe, so its bottom is limited by that
                ' pipe's height at the left wall. If no bottom was found yet, that height is taken
                ' directly.
                If flLastCol Then
                    Try
                        zL = Min(Trb.AXE.pGetCurrentH(BegP, False).H1.H, dEndP)
                        If cZU > HErrVAl() And zL <> 0 Then
                            cZU = Min(zL, cZU)
                        ElseIf cZU <= HErrVAl() Then
                            cZU = zL
                        End If
                        PredZL = Trb.AXE.pGetCurrentH(BegP, False).H1.H
                    Catch ex As Exception
                    End Try
                End If

                ' The pipe height at the right wall sets where the right-wall opening starts; it
                ' falls back to the bottom if the lookup fails.
                zLCur = cZU
                Try
                    zLCur = Trb.AXE.pGetCurrentH(EndP, False).H1.H
                Catch ex As Exception
                End Try

                ' A bottom fixed by the user overrides everything computed above.
                If dtCol.FixedDno = "Да" Then cZU = dtCol.cDno

                ' 18.04.2018
                If isBlockKabKanaliz() Then

                    ' For ducts, `Hvz` is the drop from ground to the shoulder where the narrow
                    ' neck widens into the chamber. It uses the stored bottom and chamber height
                    ' `cH` in millimetres.
                    Hvz = cP.H1.H - dtCol.cDno - dtCol.cH / 1000

                    If Not noDraw Then
                        If flLastCol = True Then colVisible = 0
                        Dim cColor As Integer = color
                        If Fmain_ IsNot Nothing Then
                            ' Outline: neck walls down to the shoulder, shoulder ledges out to the
                            ' chamber walls, chamber walls down to the bottom, and the floor.
                            Fmain_._DrawLine((Kxaxe - hdno / 2) * m, pLeft.H1.H, (Kxaxe - hdno / 2) * m, cP.H1.H - Hvz, cColor, gr, pn)
                            Fmain_._DrawLine((Kxaxe - hdno / 2) * m, cP.H1.H - Hvz, BegP * m, cP.H1.H - Hvz, cColor, gr, pn)
                            Fmain_._DrawLine(BegP * m, cP.H1.H - Hvz, BegP * m, dtCol.cDno, cColor, gr, pn)
                            Fmain_._DrawLine(BegP * m, dtCol.cDno, EndP * m, dtCol.cDno, cColor, gr, pn)
                            Fmain_._DrawLine(EndP * m, cP.H1.H - Hvz, EndP * m, dtCol.cDno, cColor, gr, pn)
                            Fmain_._DrawLine((Kxaxe + hdno / 2) * m, pRIGHT.H1.H, (Kxaxe + hdno / 2) * m, cP.H1.H - Hvz, cColor, gr, pn)
                            Fmain_._DrawLine((Kxaxe + hdno / 2) * m, cP.H1.H - Hvz, EndP * m, cP.H1.H - Hvz, cColor, gr, pn)
                        End If
                    End If

                    ' A user-chosen ground height replaces the sampled one. `cP` is the same
                    ' object stored in `Hzem0` and `RZems`, so they change too.
                    If Not flLastCol And Trb.L_SelectZemValForColodec > HErrVAl() Then
                        cP.H1.H = Trb.L_SelectZemValForColodec
                    ElseIf flLastCol And Trb.R_SelectZemValForColodec > HErrVAl() Then
                        cP.H1.H = Trb.R_SelectZemValForColodec
                    End If
                    ' The duct bottom is re-derived from ground: 150.00 ground with a 500 mm neck
                    ' and a 1500 mm chamber gives 148.00.
                    dtCol.cDno = cP.H1.H - (dtCol.Hgorlovina + dtCol.cH) / 1000

                    dtCol.pleft = MakeLine(New Piket(BegP * m, cP.H1.H), New Piket(BegP * m, dtCol.cDno))
                    dtCol.pRight = MakeLine(New Piket(EndP * m, cP.H1.H), New Piket(EndP * m, dtCol.cDno))
                    dtCol.pDno = MakeLine(New Piket(BegP * m, dtCol.cDno), New Piket(EndP * m, dtCol.cDno))

                    ' Closed polygon of eight points, the last repeating the first, used for the
                    ' filled rendering of existing wells.
                    dtCol.pContur = New Piket((Kxaxe - hdno / 2) * m, cP.H1.H)
                    dtCol.pContur.Add(New Piket((Kxaxe - hdno / 2) * m, cP.H1.H - Hvz)) '-1
                    dtCol.pContur.Add(New Piket(BegP * m, cP.H1.H - Hvz)) '-2
                    dtCol.pContur.Add(New Piket(BegP * m, dtCol.cDno)) '-3
                    dtCol.pContur.Add(New Piket(EndP * m, dtCol.cDno)) '-4
                    dtCol.pContur.Add(New Piket(EndP * m, cP.H1.H - Hvz)) '-5
                    dtCol.pContur.Add(New Piket((Kxaxe + hdno / 2) * m, cP.H1.H - Hvz)) '-6
                    dtCol.pContur.Add(New Piket((Kxaxe + hdno / 2) * m, cP.H1.H)) '-7
                    dtCol.pContur.Add(New Piket((Kxaxe - hdno / 2) * m, cP.H1.H)) '-8

                    If Not noDraw Then
                        If dtCol.Status = "Существующий" Then '18.04.2018
                            If Fmain_ IsNot Nothing Then Fmain_._Draw_fill_region(dtCol.pContur, gr, False, PR_EXIST_COLOR, PR_EXIST_ALPHA)
                        End If
                    End If

                Else

                    If Not noDraw Then
                        Dim cColor As Integer = color
                        If Fmain_ IsNot Nothing Then
                            ' Each wall is drawn in two pieces, leaving a gap for the pipe
                            ' opening. The left wall runs from ground to the top of the incoming
                            ' pipe, then from the bottom up to that pipe's height.
                            Fmain_._DrawLine(BegP * m, pLeft.H1.H, BegP * m, PredZL + cValLeft, cColor, gr, pn)
                            Fmain_._DrawLine(BegP * m, cZU, BegP * m, PredZL, cColor, gr, pn)
                            Fmain_._DrawLine(BegP * m, cZU, EndP * m, cZU, cColor, gr, pn)
                            Fmain_._DrawLine(EndP * m, cZU, EndP * m, zLCur, cColor, gr, pn)
                            Fmain_._DrawLine(EndP * m, pRIGHT.H1.H, EndP * m, zLCur + cValRight, cColor, gr, pn)

                            ' 29.08.2018

                            dt = 0.1
                            ' Draws a 0.1-high filled band just under the bottom, wider than the
                            ' well by 0.2.
                            Fmain_._DrawFillRect(New Piket(Kxaxe * m, cZU - dt), New Piket(cPist + cDia + 0.2, dt), 8, gr, 150, False, False)
                        End If
                    End If

                    dtCol.cDno = cZU
                    dtCol.pleft = MakeLine(New Piket(BegP * m, pLeft.H1.H), New Piket(BegP * m, PredZL + cValLeft))
                    dtCol.pRight = MakeLine(New Piket(EndP * m, pRIGHT.H1.H), New Piket(EndP * m, zLCur + cValRight))

                    ' The bottom polyline has four points: it starts at the incoming pipe's height
                    ' plus its wall, drops to the floor, crosses it, and rises to the outgoing
                    ' pipe's height plus its wall.
                    dtCol.pDno = New Piket(BegP * m, PredZL + PredZR)
                    dtCol.pDno.Add(New Piket(BegP * m, cZU))
                    dtCol.pDno.Add(New Piket(EndP * m, cZU))
                    dtCol.pDno.Add(New Piket(EndP * m, zLCur + dBegP))
                    ' Unless the well is custom, its top is set to the axis ground minus the neck
                    ' height.
                    If Not dtCol.IsCustomColodec() Then dtCol.cVerh = cP.H1.H - dtCol.Hgorlovina / 1000
                End If

            End If

            ' Duct wells record `dtCol.cDno` because `cZU` is not updated in that branch. The
            ' stored span runs from `BegP` to `EndP` and up to the higher edge of the ground.
            If Trb.MyTrassa.isBlockKabKanaliz() Then
                Col.AXE = New Piket(BegP, EndP, New descrH(dtCol.cDno, "не определен"), New descrH(Max(pLeft.H1.H, pRIGHT.H1.H), "не определен"))
            Else
                Col.AXE = New Piket(BegP, EndP, New descrH(cZU, "не определен"), New descrH(Max(pLeft.H1.H, pRIGHT.H1.H), "не определен"))
            End If
            ' Each well gets its own copy of the segment axis as its plan segment.
            TrbAXE = Trb.AXE.Copy(False)
            Col.AXE.PlanSegment = TrbAXE
            dtCol.Color = color
            Col.dtColLeft = dtCol
            If flLastCol Then
                Trb.dtColRight = dtCol
                Col.dtColRight = dtCol
                ' User-chosen ground heights also override the top of both recorded wall lines for
                ' that end.
                If Trb.R_SelectZemValForColodec > HErrVAl() Then
                    dtCol.pleft.y = Trb.R_SelectZemValForColodec
                    dtCol.pRight.y = Trb.R_SelectZemValForColodec
                End If
            Else
                If Trb.L_SelectZemValForColodec > HErrVAl() Then
                    dtCol.pleft.y = Trb.L_SelectZemValForColodec
                    dtCol.pRight.y = Trb.L_SelectZemValForColodec
                End If
                Trb.dtColLeft = dtCol
                Col.dtColLeft = dtCol
            End If

            Col.Visible = flColVisible
            cols.Add(Col)
        Else
            Col.Visible = False
            cols.Add(Col)
        End If

    End Sub


End Class
End Namespace
