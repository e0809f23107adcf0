' Draws the cursor overlay on the profile view for one paint: guide lines and coordinate labels at
' the mouse, ground and red elevation labels under it, design elevation marks for the pipe under
' the cursor, and a gradient strip in the bottom-left corner. The mouse point is turned into a
' piket by Picture_Sys_PointToPiket, optionally snapped, and then used to query ActiveTrassa for
' its relief lines, red heights and pipes. Results are left in the form fields X_FIX, CurrentRedsH
' and CurrentProjectH for other code to read. Elevations become screen y by multiplying by
' mas_Global and ActiveTrassa.ms.y and subtracting from PntCentr.Y, so higher values are drawn
' nearer the top.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system

Partial Public Class FrmMain

    Inherits Form


#Region "Перменные для инструментов"


#End Region


#Region "Картографические услуги"

    ''' <summary>
    ''' Paints the marker with the supplied Graphics, normally the one from the paint event. The
    ''' strip 60 pixels wide on the left and 60 pixels high at the bottom (WH.Y - 60) is the axis
    ''' margin; most drawing is skipped when the cursor is inside it.
    ''' </summary>
    Private Sub Picture_Service_DrawMarker(ByVal gr As Graphics)

        ' Any exception ends the rest of the overlay for this paint without reporting it, so a
        ' partly drawn marker is possible.
        Try
            ' прочитаем картинку с Баром
            Dim BarImage As Bitmap

            ' M holds the offset read from txtZal when that box is in its red mode; it stays 0
            ' otherwise.
            Dim M As Double
            Dim LenPeriod As psm_point2d

            ' ext is the vertical factor applied to every elevation before mas_Global converts it
            ' to pixels.
            Dim ext As Double = ActiveTrassa.ms.y
            Dim PntCoord As Point
            Dim CurPK As psm_Kernel.piket
            Dim TruePiket As piket

            ' Starts at the raw mouse pixel and is replaced by the snapped position when
            ' Santimetrovka is on.
            PntCoord = PntMouse

            ' "Отображение на реальном трубопроводе - отображаются точки на реальных координатах- то есть на пикетаже с учетом неровностей"
            CurPK = Picture_Sys_PointToPiket(PntMouse, True)
            ' Keeps the unrounded piket so that labels and local lengths use the exact cursor
            ' position even after snapping.
            TruePiket = CurPK.Copy(True)

            ' Snapping rounds both coordinates to hundredths and converts back to a pixel, e.g. x
            ' 12.3456 becomes 12.35, so the marker jumps along a 0.01 grid.
            If Santimetrovka = True Then
                CurPK = New piket(Math.Round(CurPK.x, 2), Math.Round(CurPK.y, 2), Nothing, Nothing, Nothing, Nothing, "")
                PntCoord = Picture_Sys_PiketToPoint(CurPK, True)
            End If

            ' Mgr.X is shown in txtZal, and Mgr.x and Mgr.y go in brackets around the piket label;
            ' VB names ignore case, so both refer to the same member.
            Dim Mgr = ActiveTrassa.Get_Len_Local(TruePiket.x)

            ' определяем проекцию экрана на ось Х для мыши

            ' Отметка на горизонтальной оси
            If (PntCoord.X > 60) Then

                M = 0 ' вспомогательная величина

                ' When either point-entry toggle is checked, the vertical line is red and txtZal
                ' takes part; otherwise a plain Color_Marker line follows the cursor.
                If tbInPnt.Checked = True Or TbInPnt_withoutColod.Checked Then

                    ' A red ForeColor on txtZal works as a mode flag: red means the box holds an
                    ' offset typed by the user, any other colour means it only echoes the cursor's
                    ' local length.
                    If txtZal.ForeColor <> Color.Red Then

                        ' Echo mode: shows the local length at the cursor and draws the red line
                        ' under the mouse.
                        txtZal.Text = Format(Mgr.X, "#0.00")
                        gr.DrawLine(Pens.Red, New Point(PntCoord.X, 0), New Point(PntCoord.X, WH.Y - 60))

                    Else

                        ' поиск локальной координаты ПК
                        LenPeriod = ActiveTrassa.Get_CurrToSigmentX1_X2(TruePiket.x)

                        ' Text that does not parse leaves M at 0, which selects the LenPeriod.y
                        ' branch below.
                        Try
                            M = CDbl(txtZal.Text)
                        Catch ex As Exception
                        End Try

                        ' A positive offset counts forward from LenPeriod.x, and a zero or
                        ' negative one counts from LenPeriod.y. Example: PntCentr.X 100,
                        ' LenPeriod.x 20, M 5, ms.x 1, mas_Global 2 gives X_FIX = 100 + 25 * 2 =
                        ' 150.
                        If M > 0 Then
                            X_FIX = PntCentr.X + (LenPeriod.x + M) * ActiveTrassa.ms.x * mas_Global
                        Else
                            X_FIX = PntCentr.X + (LenPeriod.y + M) * ActiveTrassa.ms.x * mas_Global
                        End If

                        ' In offset mode the line is drawn at X_FIX, not at the cursor, and X_FIX
                        ' stays in the form field after this paint.
                        gr.DrawLine(Pens.Red, New Point(X_FIX, 0), New Point(X_FIX, WH.Y - 60))
                    End If
                Else
                    gr.DrawLine(Color_Marker, New Point(PntCoord.X, 0), New Point(PntCoord.X, WH.Y - 60))
                End If

                ' на экран допускаются только сечения графиков - поэтому прогоняем обработку, если есть попадание в трубу
                If (CurPK.x >= 0 And CurPK.x <= MAX_AXE_X) Then

                    'Строка гориз коорд
                    Dim st = "(" & StdVal_ToString(Mgr.x, "##0.00") & ")" & TruePiket.FX("##0.00") & "(" & StdVal_ToString(Mgr.y, "##0.00") & ")"

                    ' The default label is "(Mgr.x)piket(Mgr.y)". In offset mode it becomes
                    ' "(M)piket" for a positive M, or "piket(|M|)" otherwise, e.g. M = -3.5 gives
                    ' "piket(3.50)".
                    If txtZal.ForeColor = Color.Red Then
                        If M > 0 Then
                            st = "(" & Format(M, "##0.00") & ")" & TruePiket.Fx("##0.00")
                        Else
                            st = TruePiket.Fx("##0.00") & "(" & Format(Math.Abs(M), "##0.00") & ")"
                        End If
                    End If


                    ' The label is red in offset mode, so its colour matches the red line it
                    ' belongs to.
                    Dim col As Brush = IIf(txtZal.ForeColor = Color.Red, Brushes.Red, Fore_BW_Brush())

                    Dim mas As SizeF
                    mas = gr.MeasureString(st, BFB.Font)

                    Dim st1 As Single
                    ' Centres the label on whichever vertical line was drawn (X_FIX or the cursor)
                    ' and places it one text height plus 1 pixel below the axis line.
                    st1 = IIf(txtZal.ForeColor = Color.Red, CSng(X_FIX), PntCoord.X)
                    gr.DrawString(st, BFB.Font, col, st1 - mas.Width / 2, (WH.Y - 60) + mas.Height + 1)

                End If
            End If

            ' Отметка на вертикальной оси
            If (PntCoord.Y < (WH.Y - 60)) Then

                Dim maxXWidth As SizeF
                ' The text width is measured first, so the horizontal line can begin just past the
                ' elevation label instead of crossing it.
                maxXWidth = gr.MeasureString(CurPK.FY("000.00"), BF.Font)

                ' At or above ActiveTrassa._UGor, the elevation is written in green at x = 63 and
                ' the line starts 4 pixels after the label. Below that level, the line runs from x
                ' = 60 with no label.
                If CurPK.y >= ActiveTrassa._UGor Then
                    gr.DrawLine(Color_Marker, New Point(60 + maxXWidth.Width + 4, PntCoord.Y), New Point(WH.X, PntCoord.Y))

                    ' The short tick at the axis is drawn only when neither point-entry toggle is
                    ' on.
                    If tbInPnt.Checked = False And TbInPnt_withoutColod.Checked = False Then
                        gr.DrawLine(Color_Marker, New Point(60, PntCoord.Y), New Point(63, PntCoord.Y))
                    End If

                    gr.DrawString(CurPK.FY("000.00"), BF.Font, Brushes.Green, 63, PntCoord.Y - maxXWidth.Height / 2)


                Else
                    If tbInPnt.Checked = False Or TbInPnt_withoutColod.Checked = False Then
                        gr.DrawLine(Color_Marker, New Point(60, PntCoord.Y), New Point(WH.X, PntCoord.Y))
                    End If

                End If

            End If

            ' ------------------------------
            ' сечение рельефа .. 
            ' ------------------------------

            ' вывод рельефа  -- здесь будет поиск трубы по заданной координате ОСИ
            ' ------------------------------------------------------------------------------------------------------------------------

            Dim CurrH As piket
            ' Only the first relief line is sampled, at the cursor x scaled by ms.x; a null result
            ' skips the ground labels.
            CurrH = ActiveTrassa.RelefLines(0).pGetCurrentH(CurPK.x * ActiveTrassa.ms.x, False)

            ' The ground label is drawn only when the cursor is to the right of the left margin.
            If (CurrH IsNot Nothing) And PntMouse.X > 60 Then
                If CurrH.H1 IsNot Nothing Then
                    Dim DdepthD As Double = (CurrH.H1.H)

                    ' Replacing commas makes the label use a dot as decimal separator whatever the
                    ' current culture formats.
                    Dim DdepthStr = Replace(Format(DdepthD, "000.00"), ",", ".")

                    Dim DphysSize As SizeF
                    DphysSize = gr.MeasureString(DdepthStr, BF.Font)


                    Dim px As Single = PntCoord.X + 10
                    ' Puts the label above and right of the ground point. Example: PntCentr.Y 500,
                    ' H 120, mas_Global 2, ext 1 gives 500 - 240 = 260, minus the text height and
                    ' 10 pixels.
                    Dim py As Single = CSng(PntCentr.Y - (DdepthD) * mas_Global * ext - DphysSize.Height - 10)
                    Dim FirstPos As New PointF(px, py)

                    gr.DrawString(DdepthStr, BF.Font, Fore_BW_Brush(), FirstPos)

                    ' рисуем линию от точки до высотной отметки;
                    gr.DrawLine(Fore_BW_Pen(0), New Point(PntCoord.X, PntCentr.Y - ((DdepthD) * mas_Global * ext)), New Point(FirstPos.X, PntCentr.Y - ((DdepthD) * mas_Global * ext) - 10))


                    ' рисуем координату пикет мыши 
                    Dim str = Replace(Format(Math.Abs(CurPK.y - DdepthD), "#0.00"), ",", ".")

                    ' This shows the distance between the cursor elevation and the ground, e.g.
                    ' cursor 125.30 over ground 120.00 gives "5.30".
                    DphysSize = gr.MeasureString(str, BF.Font)


                    Dim gg As Single
                    gg = DphysSize.Width

                    ' Subtracting the width right-aligns the depth text so that it ends at the
                    ' cursor.
                    gr.DrawString(str, BF.Font, Fore_BW_Brush(), PntCoord.X - gg, PntCoord.Y)

                End If


            End If

            ' The red heights under the cursor are kept in the form field CurrentRedsH, so other
            ' code can use the last set found.
            CurrentRedsH = ActiveTrassa.GetRedsH_ByXpos(CurPK.x * ActiveTrassa.ms.x)

            ' отрисовка репроизводственных отметок ------------------------------------------------------------------------------------------------------------------------

            If (CurrentRedsH IsNot Nothing)  And  PntMouse.X > 60 Then

                    Dim i As Integer
                    ' Each red height gets its own label and tick; a failure on one item is caught
                    ' inside the loop and the rest still draw.
                    For i = 0 To CurrentRedsH.Count - 1

                        If CurrentRedsH(i).H1 IsNot Nothing Then

                            Try
                                Dim DdepthD As Double = CurrentRedsH(i).H1.H

                                Dim DdepthStr = Replace(Format(DdepthD, "000.00"), ",", ".")
                                ' The bracket holds the absolute cursor-to-red difference, giving
                                ' text such as "(5.30)120.00".
                                Dim DdepthStr2 As String = "(" & Replace(Format(Math.Abs(CurPK.y - DdepthD), "#0.00"), ",", ".") & ")"

                                Dim DphysSize2 As SizeF = gr.MeasureString(DdepthStr2 & DdepthStr, BF.Font)

                                ' The combined text is measured so it can end 10 pixels left of
                                ' the cursor and sit 10 pixels above the red point.
                                Dim FirstPos As New PointF(PntCoord.X - DphysSize2.Width - 10,
                                                           CSng(PntCentr.Y - (DdepthD) * mas_Global * ext - DphysSize2.Height - 10))
                                gr.DrawString(DdepthStr2 & DdepthStr, BF.Font, Brushes.Red, FirstPos)


                                ' рисуем линию от точки до высотной отметки; и до пикета

                                Dim pnt_DvNvDepth As New Point(PntCoord.X, CInt(PntCentr.Y - ((DdepthD) * mas_Global * ext)))

                                ' A short red diagonal joins the red point to its label, 10 pixels
                                ' up and to the left.
                                gr.DrawLine(Pens.Red, pnt_DvNvDepth, New Point(pnt_DvNvDepth.X - 10, pnt_DvNvDepth.Y - 10))

                            Catch ex As Exception
                            End Try


                        End If

                    Next
            End If

            ' *********************************************'
            ' Отрисовка проектных отметок по трубам 
            ' *********************************************'

            Dim Font_MarkedMedium As New Font(BF.Font, FontStyle.Bold)
            ' Both bold fonts are released in the Finally block below, even if a pipe fails
            ' partway through.
            Dim Font_MarkedSmall As New Font(FN_MARK.Font, FontStyle.Bold)

            Try
            With ActiveTrassa.Trubs
                For i As Integer = 0 To .Count - 1

                    ' Reset before each pipe, so a pipe that cannot be selected is not annotated
                    ' with data from the previous one.
                    CurrentProjectH = Nothing

                    ' After this call, CurrentProjectH decides whether this pipe is annotated at
                    ' the cursor.
                    Picture_Project_CanSelectTruba_(ActiveTrassa.Trubs(i), CurrentProjectH)

                    If CurrentProjectH IsNot Nothing And
                       (PntMouse.X > 60) And
                       PntMouse.Y < WH.Y - 60 Then

                        ' Half of the design diameter divided by 1000, e.g. 530 gives 0.265.
                        Dim trubaDiametr As Double = ActiveTrassa.Trubs(i).GetProjectDia() / 2000

                        Dim x As String = CurrentProjectH.H1.FH(False, "000.00")
                        Dim mSize As SizeF = gr.MeasureString(x, Font_MarkedMedium)

                        ''диаметр трубы

                        Dim LenZone As piket
                        'Поиск по координате трубопровода
                        Dim pntProjectMarkPoint = New piket((CurrentProjectH.x) * ActiveTrassa.ms.x + 2 * trubaDiametr,
                                                           (CurrentProjectH.H1.H) * ActiveTrassa.ms.y + 2 * trubaDiametr * ActiveTrassa.ms.y,
                                                           Nothing, Nothing, Nothing, Nothing, "")

                        ' X position of the design mark in scaled units; all marks, zone lookups
                        ' and relief lookups for this pipe use it.
                        Dim ProjectMarkX = (CurrentProjectH.x * ActiveTrassa.ms.x)

                        ' The central design mark takes its elevation from CurrentProjectH.H1.
                        Dim ReduceMarkPoint = New piket(ProjectMarkX, 0,
                                                        CurrentProjectH.H1, Nothing, Nothing, Nothing, "")

                        Dim ReduceMarkPoint_Up As piket = Nothing
                        Dim ReduceMarkPoint_Down As piket = Nothing

                        With ActiveTrassa.Trubs(i)

                            ' The zone's H1 height becomes ReduceMarkPoint_Up and its H2 height
                            ' becomes ReduceMarkPoint_Down. Each has its own Try, so a missing
                            ' level only leaves that one variable Nothing.
                            LenZone = ActiveTrassa.Trubs(i).prHZone(ProjectMarkX, False)

                            ' потолок трубы и межосевая расстояние при касании 
                            If Not LenZone Is Nothing Then
                                ' на нижнем потолке   - точка однозначна
                                Try
                                    ReduceMarkPoint_Up = New piket(0, 0, New descrH(LenZone.H1.H, "не определен"), Nothing, Nothing, Nothing, "")
                                Catch ex As Exception
                                End Try
                                ' на верхнем потолке 
                                Try
                                    ReduceMarkPoint_Down = New piket(0, 0, New descrH(LenZone.H2.H, "не определен"), Nothing, Nothing, Nothing, "")
                                Catch ex As Exception
                                End Try
                            End If

                        End With

                        ' проведение отметок на фасаде дна 

                        Dim CurrShowFasad As piket = ActiveTrassa.RelefLines(0).pGetCurrentH(ProjectMarkX, False)


                        ' рисуется высотная резмерная линиия вниз
                        Me._DrawLine(ProjectMarkX,
                                                ReduceMarkPoint.H1.H * ext,
                                                ProjectMarkX + 0.2,
                                                (ReduceMarkPoint.H1.H * ext + 0.2),
                                                0, gr, Nothing, False, False, Nothing)

                        ' The bracket holds the relief height minus the mark. If no relief was
                        ' found, the exception is swallowed and the label shows the elevation
                        ' alone.
                        Dim Der As String = ""
                        Try
                            Der = "(" & StdVal_ToString(CurrShowFasad.H1.H - ReduceMarkPoint.H1.H, "#0.00") & ")"
                        Catch ex As Exception

                        End Try

                        ' Label text has the form "elevation(difference)".
                        Dim fin = ReduceMarkPoint.H1.FH(True, "000.00") & Der
                        Dim fin_size As SizeF = gr.MeasureString(fin, BF.Font)

                        'В начало ибо заливка начинает рисоваться не с заданной точки. 
                        Dim RectH = PntCentr.Y - (ReduceMarkPoint.H1.H * ext + 0.2) * mas_Global
                        ' The background rectangle is filled first, with the same size and origin
                        ' as the text, so the drawing behind it does not show through the label.
                        gr.FillRectangle(GET_BRUSH_FONE(),
                            New RectangleF(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global, CSng(RectH), fin_size.Width, fin_size.Height))
                        '   Ось*
                        gr.DrawString(fin, BF.Font, Fore_BW_Brush(), CSng(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global), CSng(RectH))

                        ' The upper and lower marks, and the bedding bottom, are added only for
                        ' the "Теплосеть" type or when IsNapor() is true.
                        If ActiveTrassa.TypeComm = "Теплосеть" Or ActiveTrassa.IsNapor() Then
                            ' --------------------- верхняя точка
                            If Not (ReduceMarkPoint_Down Is Nothing) Then
                                ' верхняя точка

                                Me._DrawLine(ProjectMarkX,
                                                         ReduceMarkPoint_Down.H1.H * ext,
                                                         ProjectMarkX + 0.2,
                                                         (ReduceMarkPoint_Down.H1.H * ext + 0.2),
                                                         0, gr, Nothing, False, False, Nothing)

                                Try
                                    Der = "(" & StdVal_ToString(CurrShowFasad.H1.H - ReduceMarkPoint_Down.H1.H, "#0.00") & ")"
                                Catch ex As Exception
                                    Der = ""
                                End Try

                                Dim FinD As String = ReduceMarkPoint_Down.H1.FH(True, "000.00") & Der
                                Dim finSize As SizeF = gr.MeasureString(FinD, BF.Font)
                                ' Vertical offset from the central label is at least one and a
                                ' half text heights, so labels cannot overlap. Example: heights
                                ' 120.50 and 120.00 with mas_Global 20 give 10 pixels, which is
                                ' raised to 21 if the text is 14 pixels high.
                                Dim finSizeV As Double = Math.Abs(ReduceMarkPoint_Down.H1.H - ReduceMarkPoint.H1.H) * mas_Global
                                If finSizeV < (3 * finSize.Height / 2) Then
                                    finSizeV = (3 * finSize.Height / 2)
                                End If

                                gr.FillRectangle(GET_BRUSH_FONE(),
                                      New RectangleF(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global, CSng(RectH - finSizeV), finSize.Width, finSize.Height))
                                '   Ось*
                                gr.DrawString(FinD, BF.Font, Fore_BW_Brush(),
                                             CSng(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global),
                                             CSng(RectH - finSizeV))
                            End If

                            ' --------------------- нижняя точка 
                            If Not (ReduceMarkPoint_Up Is Nothing) Then

                                Me._DrawLine(ProjectMarkX,
                                                         ReduceMarkPoint_Up.H1.H * ext,
                                                         ProjectMarkX + 0.2,
                                                         (ReduceMarkPoint_Up.H1.H * ext - 0.2),
                                                         0, gr, Nothing, False, False, Nothing)

                                Try
                                    Der = "(" & StdVal_ToString(CurrShowFasad.H1.H - ReduceMarkPoint_Up.H1.H, "#0.00") & ")"
                                Catch ex As Exception
                                    Der = ""
                                End Try

                                Dim FinD As String = ReduceMarkPoint_Up.H1.FH(True, "000.00") & Der
                                Dim finSize As SizeF = gr.MeasureString(FinD, BF.Font)
                                ' The lower label goes below the central one, shifted a further
                                ' 0.4 * mas_Global pixels, which is the same shift the bedding
                                ' label uses.
                                Dim finSizeV As Double = Math.Abs(ReduceMarkPoint_Up.H1.H - ReduceMarkPoint.H1.H) * mas_Global
                                If finSizeV < (3 * finSize.Height / 2) Then
                                    finSizeV = (3 * finSize.Height / 2)
                                End If

                                gr.FillRectangle(GET_BRUSH_FONE(),
                                      New RectangleF(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global, CSng(RectH + finSizeV + 0.4 * mas_Global), finSize.Width, finSize.Height))
                                '   Ось*
                                gr.DrawString(FinD, BF.Font, Fore_BW_Brush(),
                                             CSng(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global),
                                             CSng(RectH + finSizeV + 0.4 * mas_Global))


                            End If


                            ' отметка проектного дна для набивок и засыпок с подсыпкой

                            If ActiveTrassa.Trubs(i).Podsypka > 0 AndAlso ReduceMarkPoint_Up IsNot Nothing Then
                                ' Bedding thickness divided by 1000, e.g. 100 gives 0.1.
                                Dim podsypkaSM = ActiveTrassa.Trubs(i).Podsypka / 1000

                                Dim dvHDno As New descrH(ReduceMarkPoint_Up.H1.H - podsypkaSM, "не определен")


                                ' проектная отметка низа . Теперь это отметка подошвы фундамента при наличии
                                If Not ActiveTrassa.Trubs(i).prFut Is Nothing Then
                                    ' When a foundation with positive GetDF is present, the bottom
                                    ' is measured from the central mark instead of the lower
                                    ' level.
                                    If ActiveTrassa.Trubs(i).prFut.GetDF() > 0 Then
                                        ' переопределяем точку на дно фундамента 
                                        Dim FutRadius As Double = ActiveTrassa.Trubs(i).prFut.GetDF() / 2000
                                        ' Example: central height 120, GetDF 1000 (so FutRadius is
                                        ' 0.5), bedding 0.1 gives 120 - 0.5 - 0.1 = 119.4.
                                        dvHDno = New descrH(ReduceMarkPoint.H1.H - FutRadius - podsypkaSM, "не определен")
                                    End If
                                End If


                                Me._DrawLine(ProjectMarkX, (dvHDno.H * ext), ProjectMarkX + 0.2, (dvHDno.H * ext - 0.2), 0, gr, Nothing, False, False, Nothing)


                                Try
                                    Der = "(" & StdVal_ToString(
                                               CurrShowFasad.H1.H -
                                                (dvHDno.H), "#0.00") & ")"
                                Catch ex As Exception
                                    Der = ""
                                End Try

                                Dim FinD As String = dvHDno.FH(False, "000.00") & Der
                                Dim finSize As SizeF = gr.MeasureString(FinD, BF.Font)
                                ' The offset uses the lower level minus the central level minus
                                ' the bedding, then gets the same one-and-a-half-line minimum.
                                Dim finSizeV As Double = Math.Abs(ReduceMarkPoint_Up.H1.H - ReduceMarkPoint.H1.H - podsypkaSM) * mas_Global
                                If finSizeV < (3 * finSize.Height / 2) Then
                                    finSizeV = (3 * finSize.Height / 2)
                                End If

                                gr.FillRectangle(GET_BRUSH_FONE(),
                                     New RectangleF(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global, CSng(RectH + finSizeV + 0.4 * mas_Global), finSize.Width, finSize.Height))
                                '   Ось*
                                gr.DrawString(FinD, BF.Font, Fore_BW_Brush(),
                                             CSng(PntCentr.X + (ProjectMarkX + 0.2) * mas_Global),
                                             CSng(RectH + finSizeV + 0.4 * mas_Global))


                            End If
                        End If
                        ' Only the first pipe with a design point under the cursor is annotated,
                        ' and CurrentProjectH keeps that pipe's point after the loop.
                        Exit For
                    End If
                Next
            End With
            Finally
            Font_MarkedSmall.Dispose()
            Font_MarkedMedium.Dispose()
            End Try

            ' The row colours of this bitmap's first column give the shades of the corner strip,
            ' so the bitmap must be at least 60 pixels high.
            BarImage = My.Resources.BarImage

            ' рисуется вспомогательной линейки
            For i As Integer = 1 To 59
                ' For i = 1 to 59, the colour of row i is passed to SetPen before drawing with
                ' global_BlackPen. Each step adds one horizontal and one vertical line, e.g. i = 1
                ' draws from x 58 to 61 at y WH.Y - 59.
                SetPen(BarImage.GetPixel(0, i), 1)
                gr.DrawLine(global_BlackPen, (60 - i - 1), (WH.Y - 60 + i), (60 + 1), (WH.Y - 60 + i))

                ' The vertical line at x = 59 - i grows in length with i, so together the lines
                ' fill a triangle under the left axis margin.
                gr.DrawLine(global_BlackPen, (60 - i - 1), WH.Y - 60, (60 - i - 1), (WH.Y - 60 + i))


            Next

            ' The bitmap is disposed once its pixels have been read.
            BarImage.Dispose()

        Catch ex As Exception
        End Try

    End Sub


#End Region


End Class
