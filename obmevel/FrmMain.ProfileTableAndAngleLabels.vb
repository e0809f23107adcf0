' Paints the annotation layer of the active route's longitudinal profile onto a supplied Graphics.
' It draws turn-angle labels above the profile and a table band beneath it. The table holds each
' pipe's length and slope, depth values beside the ground line at pipe ends, and either
' characteristic-point names or picket names. Both methods read the shared view state PntCentr,
' mas_Global, WH and the route scale ms, so a pipe at route position x lands at pixel PntCentr.X +
' x * mas_Global * ms.x. Picture_Project_Draw_Angel first copies arc flags from the route axis
' onto the pipes, and its own label filter then reads those flags. Failures in single labels are
' caught and ignored, so one bad pipe or point leaves the rest of the picture drawn.
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_classes

Imports obmevel.psm_knl
Imports System.Drawing.Drawing2D

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Draws a turn-angle string for each pipe start that is not an arc piket. The label is centred
    ''' on that start's pixel, 76 px above the bottom edge WH.Y, in yellow over a semi-transparent
    ''' box. Strings come from ActTrgAngeles by pipe index, and an empty string draws nothing.
    ''' </summary>
    Private Sub Picture_Project_Draw_Angel(ByVal gr As Graphics)
        Dim tr As psm_Kernel.Trassa = psm_Global.psm_Vars.ActiveTrassa
        ' Alpha 150 of 255 lets the profile show through the label box; the brush is disposed at
        ' the end of the method.
        Dim BrushTr As Brush = New SolidBrush(Color.FromArgb(150, Fore_BW_Color))
        ' The axis enumerator is rewound so the walk starts at the first axis point even if an
        ' earlier caller left it advanced.
        tr.AXE.Reset()
        Dim tempind As Integer = 0
        ' The n-th axis point's arc flag goes to the n-th pipe's axis. If the axis has more points
        ' than there are pipes, the indexing throws and is ignored, so the extra points are
        ' skipped.
        While tr.AXE.MoveNext
            Try
                tr.Trubs(tempind).AXE.isArcPiket = tr.AXE.Current.isArcPiket
                tempind += 1
            Catch ex As Exception

            End Try
        End While


        For ind As Integer = 0 To tr.Trubs.Count - 1
            ' Pipe 0 is skipped, as are joints flagged as arc pickets.
            If ind > 0 And (tr.Trubs(ind).AXE.isArcPiket = False) Then
                Dim x1 As Single = PntCentr.X + CSng(tr.Trubs(ind).AXE.x * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.x)
                ' Example: PntCentr.X = 40, x = 2, mas_Global = 10 and ms.x = 1 give x1 = 60, so
                ' no label is drawn; only pixels right of 60 are labelled.
                If x1 > 60 Then
                    Try
                        ' A failure here, such as ActTrgAngeles having fewer entries than pipes,
                        ' skips only this label.
                        Dim str As String = ActTrgAngeles(ind)
                        If str <> "" Then
                            Dim rect As Rectangle
                            Dim SizeStr As SizeF = gr.MeasureString(str, BFB.Font)
                            ' The box is 14 px high starting 76 px above WH.Y, and the text is
                            ' drawn 2 px lower so it sits inside the box.
                            rect = New Rectangle(CInt(x1 - SizeStr.Width / 2), WH.Y - 60 - 16, CInt(SizeStr.Width), 14)
                            gr.FillRectangle(BrushTr, rect)
                            gr.DrawString(str, BFB.Font, Brushes.Yellow, x1 - SizeStr.Width / 2, WH.Y - 60 - 14)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next

        BrushTr.Dispose()
        tr = Nothing
    End Sub

    ''' <summary>
    ''' The body is wrapped in a catch-all, so an unhandled failure ends table drawing for this
    ''' paint without raising an error.
    ''' </summary>
    Private Sub Picture_Project_DrawTable(ByVal gr As Graphics)
        '***************************************
        ' Надписи характеристик трассы
        '***************************************

        Dim X As Single = WH.Y - 60 + 127 - 100

        Dim Y As Single = WH.Y - 4
        ' X serves as the table's vertical pixel row and equals WH.Y - 33. With rows Delta = 11 px
        ' apart, the length row ends at WH.Y - 11 and the slope row at WH.Y.
        Dim Delta As Integer = 11

        Try
            Dim tr As psm_Kernel.Trassa = psm_Global.psm_Vars.ActiveTrassa

            Dim colr As Integer = 0
            colr = IIf(tr.TypeComm = "Теплосеть", -1, tr.color)
            Dim ms As Double = tr.ms.y
            Dim TableFont As Font
            ' Font size scales with zoom, so mas_Global = 80 gives 0.15 * 80 = 12 px. A zero or
            ' negative zoom falls back to 1 px, so the Font constructor never gets a non-positive
            ' size.
            Dim siz As Single = CSng(0.15 * CSng(mas_Global))

            If siz <= 0 Then siz = 1
            TableFont = New Font(psm_Global.psm_Vars.DEFAULT_FONT_NAME, siz, FontStyle.Regular, GraphicsUnit.Pixel)


            Dim i As Integer
            '*************************** 
            Dim logic_MatGrunt As Boolean
            Dim logic_MatSamotek As Boolean
            Dim logic_MatNapor As Boolean
            ' The Finally releases TableFont even if the pipe loop throws.
            Try
            For i = 0 To tr.Trubs.Count - 1
                ' When IsGNB is set, the length and slope labels are left out.
                If Not tr.IsGNB Then
                    ' xpix1 is the pipe start (AXE.x) and xpix2 its end (AXE.base.x), both mapped
                    ' through the same scale.
                    Dim xpix1 As Single = PntCentr.X + CSng(tr.Trubs(i).AXE.x * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.x)
                    Dim xpix2 As Single = PntCentr.X + CSng(tr.Trubs(i).AXE.base.x * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.x)
                    Dim Len As Double = tr.Trubs(i).PlanLen
                    Dim StrLen As String = StdVal_ToString(Len, F_LEN_PR())
                    ' The slope is printed as an absolute value, so its direction is not shown.
                    Dim StrUkl As String = StdVal_ToString(Math.Abs(tr.Trubs(i).func_Uklon), psm_Vars.F_UKL)
                    Dim str As String = StrLen + "(" + StrUkl + ")"

                    Dim SizeStr As SizeF = gr.MeasureString(str, BFB.Font)
                    Dim SizeStrUkl As SizeF = gr.MeasureString(StrUkl, BFB.Font)
                    Dim SizeStrLen As SizeF = gr.MeasureString(StrLen, BFB.Font)
                    ' Each string is centred between the two ends: xpix1 = 100, xpix2 = 300 and
                    ' width 40 give xpos = 100 + (200 - 40) / 2 = 180. Subtracting the height
                    ' bottom-aligns the length on row X + 2*Delta and the slope on X + 3*Delta.
                    Dim xpos As Integer = CInt(xpix1 + (xpix2 - xpix1 - SizeStrLen.Width) / 2)
                    If xpos > 60 Then gr.DrawString(StrLen, BFB.Font, Brushes.Black, xpos, X + 2 * Delta - SizeStrLen.Height)
                    xpos = CInt(xpix1 + (xpix2 - xpix1 - SizeStrUkl.Width) / 2)
                    If xpos > 60 Then gr.DrawString(StrUkl, BFB.Font, Brushes.Black, xpos, X + 3 * Delta - SizeStrUkl.Height)
                End If

                ' The Drw_naPov check box turns depth labels on or off. For heating networks the
                ' pipe's own section Log_Grunt decides instead, falling back to the route's
                ' default section; if neither exists, the check-box value stays.
                logic_MatGrunt = Drw_naPov.Checked
                If psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Then
                    If tr.Trubs(i).prSecSt IsNot Nothing Then
                        logic_MatGrunt = tr.Trubs(i).prSecSt.Log_Grunt
                    ElseIf psm_Global.psm_Vars.ActiveTrassa.prdefSec IsNot Nothing Then
                        logic_MatGrunt = psm_Global.psm_Vars.ActiveTrassa.prdefSec.Log_Grunt
                    End If
                End If

                logic_MatSamotek = psm_Global.psm_Vars.ActiveTrassa.IsSamotek
                logic_MatNapor = psm_Global.psm_Vars.ActiveTrassa.IsNapor

                If logic_MatGrunt Then
                    ' The ground-level piket is computed on first need and cached on the pipe in
                    ' BLK_RED_ZEM.
                    If tr.Trubs(i).BLK_RED_ZEM Is Nothing Then
                        psm_acad_Global.ObjAcCmd.COMM_CALC_ZEM_PROFIL_PIKET(psm_Global.psm_Vars.ActiveTrassa.Trubs(i))
                    End If


                    Try
                        Dim piket As psm_Kernel.piket = tr.Trubs(i).BLK_RED_ZEM
                        Dim HN As Double = 0
                        Dim H As Double = 0
                        ' HN is the level measured to at the pipe start. Pressure routes use
                        ' AXE.H1.H plus SelectSW() / 1000 minus the project radius, gravity routes
                        ' drop the radius term, and all others take psm_GetNizTranshei. Pressure
                        ' wins when both flags are set.
                        If logic_MatSamotek Or logic_MatNapor Then
                            If logic_MatNapor Then
                                HN = tr.Trubs(i).AXE.H1.H + tr.Trubs(i).SelectSW() / 1000 - tr.Trubs(i).GetProjectRadius
                            Else
                                HN = tr.Trubs(i).AXE.H1.H + tr.Trubs(i).SelectSW() / 1000
                            End If
                        Else
                            HN = psm_User.functions.psm_GetNizTranshei(tr.Trubs(i), False, False, False)
                        End If

                        Dim Ho As Double = tr.Trubs(i).AXE.H1.H


                        ' Labels are absolute differences with two decimals, so ground 152.40 and
                        ' HN 150.15 give " 2.25 ".
                        Dim StrH1 As String = " " + StdVal_ToString(Math.Abs(piket.H1.H - HN), "#0.00") + " "
                        Dim StrH2 As String = "(" + StdVal_ToString(Math.Abs(piket.H1.H - Ho), "#0.00") + ")"


                        ' The anchor is in world units, 0.15 right of the pipe start and 0.025
                        ' above the ground level scaled by ms.y. The text is rotated a quarter
                        ' turn (2π · 0.25 = π/2).
                        _DrawText_(New psm_Kernel.piket(tr.Trubs(i).AXE.x * psm_Global.psm_Vars.ActiveTrassa.ms.x + 0.15, piket.H1.H * ms + 0.025, Nothing, Nothing, Nothing, Nothing, ""), StrH1, 7, gr, TableFont, 2 * Math.PI * 0.25, 0, False, True, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                        ' A second ground level H2 gets its own label, also measured to HN.
                        If piket.H2 IsNot Nothing Then
                            StrH1 = " " + StdVal_ToString(Math.Abs(piket.H2.H - Ho), "#0.00") + " "
                            StrH2 = " " + StdVal_ToString(Math.Abs(piket.H2.H - HN), "#0.00") + " "
                            _DrawText_(New psm_Kernel.piket(tr.Trubs(i).AXE.x * psm_Global.psm_Vars.ActiveTrassa.ms.x + 0.15, piket.H2.H * ms + 0.025, Nothing, Nothing, Nothing, Nothing, ""), StrH2, 1, gr, TableFont, 2 * Math.PI * 0.25, 0, False, True, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                        End If




                        ' The previous pipe's end gets a label only when its axis level HoStart
                        ' differs from this pipe's start level Ho, that is, where the profile
                        ' steps at the joint. Equal levels share the label already drawn.
                        If i > 0 Then
                            Dim prTrub As psm_Kernel.Communic = tr.Trubs(i - 1)
                            Dim nizStart As Double = 0
                            Dim HoStart As Double = prTrub.AXE.base.H1.H

                            If logic_MatSamotek Or logic_MatNapor Then
                                If logic_MatNapor Then
                                    nizStart = prTrub.AXE.base.H1.H + prTrub.SelectSW() / 1000 - prTrub.GetProjectRadius()
                                Else
                                    nizStart = prTrub.AXE.base.H1.H + prTrub.SelectSW() / 1000
                                End If

                            Else
                                nizStart = psm_User.functions.psm_GetNizTranshei(prTrub, True, False, False)
                            End If

                            If HoStart <> Ho Then
                                Dim bloc_Start As psm_Kernel.piket = prTrub.BLK_RED_ZEM


                                ' Separate Try blocks mean a missing H2 on the previous end piket
                                ' loses only the second label.
                                Try
                                    StrH1 = " " + StdVal_ToString(Math.Abs(bloc_Start.base.H1.H - nizStart), "#0.00") + " "
                                    StrH2 = "(" + StdVal_ToString(Math.Abs(bloc_Start.base.H1.H - HoStart), "#0.00") + ")"
                                    ' The -0.15 offset puts end labels left of the joint,
                                    ' mirroring the +0.15 used for starts.
                                    _DrawText_(New psm_Kernel.piket(prTrub.AXE.base.x * psm_Global.psm_Vars.ActiveTrassa.ms.x - 0.15, bloc_Start.base.H1.H * ms + 0.025, Nothing, Nothing, Nothing, Nothing, ""), StrH1, 7, gr, TableFont, 2 * Math.PI * 0.25, 0, False, True, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                                Catch ex As Exception

                                End Try

                                Try
                                    StrH1 = StdVal_ToString(Math.Abs(bloc_Start.base.H2.H - nizStart), "#0.00")
                                    StrH2 = "(" + StdVal_ToString(Math.Abs(bloc_Start.base.H2.H - HoStart), "#0.00") + ")"
                                    _DrawText_(New psm_Kernel.piket(prTrub.AXE.base.x * psm_Global.psm_Vars.ActiveTrassa.ms.x - 0.15, bloc_Start.base.H2.H * ms + 0.025, Nothing, Nothing, Nothing, Nothing, ""), StrH1, 1, gr, TableFont, 2 * Math.PI * 0.25, 0, False, True, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                                Catch ex As Exception

                                End Try

                            End If
                        End If


                        ' The last pipe has no successor to label its end, so its end depth is
                        ' drawn here.
                        If i = tr.Trubs.Count - 1 Then

                            Dim bloc_End As psm_Kernel.piket = tr.Trubs(i).BLK_RED_ZEM


                            Dim nizEnd As Double = 0
                            Dim HoEnd As Double = tr.Trubs(i).AXE.base.H1.H


                            If logic_MatSamotek Or logic_MatNapor Then
                                If logic_MatNapor Then
                                    nizEnd = tr.Trubs(i).AXE.base.H1.H + tr.Trubs(i).SelectSW() / 1000 - tr.Trubs(i).GetProjectRadius
                                Else
                                    nizEnd = tr.Trubs(i).AXE.base.H1.H + tr.Trubs(i).SelectSW() / 1000
                                End If

                            Else
                                nizEnd = psm_User.functions.psm_GetNizTranshei(tr.Trubs(i), True, False, False)

                            End If

                            StrH1 = " " + StdVal_ToString(Math.Abs(bloc_End.base.H1.H - nizEnd), "#0.00") + " "
                            StrH2 = "(" + StdVal_ToString(Math.Abs(bloc_End.base.H1.H - HoEnd), "#0.00") + ")"
                            _DrawText_(New psm_Kernel.piket(tr.Trubs(i).AXE.base.x * psm_Global.psm_Vars.ActiveTrassa.ms.x - 0.15, bloc_End.base.H1.H * ms + 0.025, Nothing, Nothing, Nothing, Nothing, ""), StrH1, 7, gr, TableFont, 2 * Math.PI * 0.25, 0, False, True, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                            Try
                                If bloc_End.base IsNot Nothing Then
                                    If bloc_End.base.H2 IsNot Nothing Then
                                        StrH1 = StdVal_ToString(Math.Abs(bloc_End.base.H2.H - nizEnd), "#0.00")
                                        StrH2 = "(" + StdVal_ToString(Math.Abs(bloc_End.base.H2.H - HoEnd), "#0.00") + ")"
                                        _DrawText_(New psm_Kernel.piket(tr.Trubs(i).AXE.base.x * psm_Global.psm_Vars.ActiveTrassa.ms.x - 0.15, bloc_End.base.H2.H * ms + 0.025, Nothing, Nothing, Nothing, Nothing, ""), StrH1, 1, gr, TableFont, 2 * Math.PI * 0.25, 0, False, True, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                        End If

                    Catch ex As Exception

                    End Try
                End If

            Next
            Finally
                TableFont.Dispose()
            End Try

            ' Characteristic-label mode is chosen for gas, water and pressure sewer networks.
            Dim log_Harakt As Boolean = (tr.TypeComm = "Газопровод" Or tr.TypeComm = "Водопровод" Or tr.TypeComm = "Напорная канализация")

            ' A pressure sewer set to the point-and-well numbering mode uses picket names instead.
            Dim log_PikOut As Boolean = ((tr.TypeComm = "Напорная канализация") And (tr.PikOutMode = "Номера точек и колодцев"))
            '*****************************************
            'рисуем характеристики трассы
            '*****************************************


            If Not log_PikOut Then

                If log_Harakt Then


                    ' Point x is scaled by mas_Global only, without the ms.x factor applied to
                    ' pipes.
                    For htr = 0 To tr.HarPnts.Count - 1
                        Dim HName As String = tr.HarPnts(htr).Name
                        ' Empty names and the literal "HIDE" mark points that get no label.
                        If (HName <> "") And (HName <> "HIDE") Then


                            Dim xpix1 As Single = PntCentr.X + CSng(tr.HarPnts(htr).x * mas_Global)
                            If xpix1 > 60 Then
                                Dim str As String = HName
                                ' Names containing "+" are drawn rotated 90° at X + 4. If
                                ' splitting on '^' gives three or more parts, "A^B^1,5" becomes "A
                                ' 1.5" in blue, and "B" is drawn in black 6 px left and 5 px
                                ' lower.
                                If Str_FindSubStr(str, "+", True, 0) Then
                                    Dim hp As psm_Kernel.piket = Nothing

                                    Dim Harakt As String = ""
                                    Dim mas As String() = str.Split("^"c)
                                    If mas IsNot Nothing Then
                                        If mas.Length > 2 Then
                                            Harakt = mas(1)
                                            str = mas(0) + " " + mas(2).Replace(",", ".")
                                        End If
                                    End If


                                    _DrawAngledText_(gr, BF2.Font, Brushes.Blue, str, xpix1, X + 4, 90, False, Color.White, 0, hp, Nothing, 0)
                                    If Harakt <> "" Then _DrawAngledText_(gr, BF2.Font, Brushes.Black, Harakt, xpix1 - 6, X + 9, 90, False, Color.White, 0, hp, Nothing, 0)
                                Else
                                    ' Other names are centred both ways on row X + 2*Delta.
                                    Dim SizeStr As SizeF = gr.MeasureString(str, BF2.Font)
                                    gr.DrawString(str, BF2.Font, Brushes.Black, xpix1 - SizeStr.Width / 2, X + 2 * Delta - SizeStr.Height / 2)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Picket names are drawn when characteristic mode is off or overridden, and for every
            ' storm sewer or drainage route.
            If Not log_Harakt Or log_PikOut Or (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Дождевая канализация" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Дренаж") Then
                '*****************************************
                'рисуем пикетаж и номера пикетов
                '*****************************************

                For htr = 0 To tr.HarPnts.Count - 1
                    Dim HName As String = tr.HarPnts(htr).Name

                    ' The "NoName" marker is removed from the shown text but kept as a flag that
                    ' selects the alternate bitmap.
                    Dim log_NoName As Boolean = Str_FindSubStr(HName, "NoName", True, 0)
                    If log_NoName Then HName = Replace(HName, "NoName", "")

                    ' Heating networks and 110 kV power networks get a shaded disc and an outline
                    ' behind each name.
                    Dim LogDrawCircle As Boolean = ((psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть") Or (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ"))
                    If (HName <> "") And (HName <> "HIDE") Then
                        Dim xpix1 As Single = PntCentr.X + CSng(tr.HarPnts(htr).x * mas_Global)
                        If xpix1 > 60 Then
                            Dim SizeStr As SizeF = gr.MeasureString(HName, BF.Font)

                            ' Each My.Resources access returns a new Bitmap, so disposing the
                            ' first before replacing it, and the final one after use, releases
                            ' both.
                            Dim Rd As Bitmap = My.Resources.RadiusHarPnt
                            If log_NoName Then Rd.Dispose() : Rd = My.Resources.RadiusHarPnttNF
                            If LogDrawCircle Then
                                ' Row r of the bitmap's first column colours the ring of radius r
                                ' + 1. Drawing every row paints a disc whose colour runs outward
                                ' along that column, so a 10 px tall bitmap gives a radius of 10.
                                For r = 0 To Rd.Height - 1
                                    Dim ind As Integer = r + 1
                                    SetPen(Rd.GetPixel(0, r), 1.0F)
                                    gr.DrawEllipse(psm_Global.psm_Vars.global_BlackPen, New RectangleF(xpix1 - ind, X + 2 * Delta - ind, 2 * ind, 2 * ind))
                                Next
                            End If
                            Rd.Dispose()
                            _DrawText_(New psm_Kernel.piket(xpix1 - SizeStr.Width / 2, X + 2 * Delta - SizeStr.Height / 2, Nothing, Nothing, Nothing, Nothing, ""),
                                    HName, 7, gr, BF.Font, 0, 0, False, False, False, 0, Nothing, False, False, Nothing, True, BF_I.Font, True)
                            If LogDrawCircle Then

                                ' The black outline has radius Delta (11 px) around the same
                                ' centre.
                                gr.DrawEllipse(Pens.Black, New RectangleF(xpix1 - Delta, X + Delta, 2 * Delta, 2 * Delta))
                            End If

                        End If

                    End If
                Next htr
            End If
            tr = Nothing
        Catch ex As Exception

        End Try

    End Sub
End Class
