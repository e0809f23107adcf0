' Builds the drawing primitives for a route's profile table rows: the length-and-slope row, the
' flow and velocity row, and helpers that inspect neighbouring pipes or chambers and shift
' overlapping texts. PSM_PROFIL_OUT_LEN_UKLON walks the Trubs chain through GetNextTrb, groups
' consecutive non-chamber pipes whose slopes format the same under F_UKL into runs, and calls
' PSM_DRAW_LEN_UKLON once per run. That call moves the caller's run start forward through its
' ByRef trb1. Every line and text is appended to the shared ents list under its own layer name,
' which is how MoveY_text later finds texts by layer.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.BoundaryRepresentation

Imports System.Runtime.InteropServices
Imports obmevel.psm_knl.psm_Global.psm_Vars


Imports psm_dc.psm_Document_cls
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports acad_function_net

Partial Public Class psm_out


    ''' <summary>
    ''' Returns False only when a pipe starts at X (start x scaled by kx, both rounded to 4
    ''' decimals) and its NameHar1 equals CRIT_NAME. No matching pipe, or an exception while reading
    ''' the name, gives True.
    ''' </summary>
    Public Shared Function isOutTXT_HarName(ByVal trs As Trassa, ByVal X As Double, kx As Double) As Boolean
        For Each trb As Communic In trs.Trubs
            If Math.Round(trb.AXE.x * kx, 4) = Math.Round(X, 4) Then
                Try
                    If trb.AXE.NameHar1() <> CRIT_NAME() Then
                        Return True
                    Else
                        Return False
                    End If
                Catch ex As Exception
                    Return True
                End Try

            End If
        Next
        Return True
    End Function


    Public Shared Sub PSM_PROFIL_OUT_LEN_UKLON(ByRef trs As Trassa,
                                        ByRef ents As List(Of acad_ImageDataPrimitive), ByVal NizShapka As Double, ByVal posY As piket)
        ' Half the row height. It stays 0.75 when posY.h2.h is -1 or cannot be read, and the
        ' exception is swallowed.
        Dim h2 As Double = 0.75
        Try
            If posY.h2.h <> -1 Then h2 = posY.h2.h / 2

        Catch ex As Exception

        End Try


        Dim trb As Communic = trs.Trubs.Item(0)
        Dim trbNext As Communic = Nothing
        ' Skips leading chambers, so the first run starts at the first real pipe.
        While Not trb Is Nothing
            If Not trb.IsKamera Then Exit While
            trb = trb.GetNextTrb
        End While

        If Not trb Is Nothing AndAlso Not trb.IsKamera Then
            trb.func_Uklon()
            trbNext = trb.GetNextTrb
            If trbNext Is Nothing Then
                ' A single pipe is drawn as one run that both starts and ends at itself.
                PSM_DRAW_LEN_UKLON(trs, trb, trb, ents, NizShapka, posY.y, h2)
                Exit Sub
            End If
            Dim copyTrb As Communic
            Dim copyTrbPrev As Communic
            While Not trbNext Is Nothing

                If Not trbNext.IsKamera Then
                    ' After a chamber the run start is still that chamber, so it is moved to the
                    ' first following pipe.
                    If trb.IsKamera AndAlso StdVal_ToString(trb.func_Uklon(), psm_Vars.F_UKL) = StdVal_ToString(trbNext.func_Uklon(), psm_Vars.F_UKL) Then trb = trbNext
                    If Not StdVal_ToString(trb.func_Uklon(), psm_Vars.F_UKL) = StdVal_ToString(trbNext.func_Uklon(), psm_Vars.F_UKL) Then
                        If Not trb.IsKamera Then
                            ' Slope changed: the run ends at the pipe before trbNext. Because trb1
                            ' is ByRef, the call leaves trb pointing just past that pipe, which is
                            ' trbNext.
                            PSM_DRAW_LEN_UKLON(trs, trb, trbNext.GetPrevTrb, ents, NizShapka, posY.y, h2)
                        Else
                            trb = trbNext
                        End If
                    ElseIf trbNext.GetNextTrb Is Nothing Or trbNext.IsKamera Then
                        PSM_DRAW_LEN_UKLON(trs, trb, trbNext, ents, NizShapka, posY.y, h2)
                    End If
                Else
                    Dim prevTrb As Communic = trbNext.GetPrevTrb
                    If Not prevTrb Is Nothing Then
                        If Not prevTrb.IsKamera Then
                            PSM_DRAW_LEN_UKLON(trs, trb, prevTrb, ents, NizShapka, posY.y, h2)
                        End If
                    End If
                End If
                ' Remembers the last element and its predecessor for the check after the loop,
                ' because trbNext is Nothing once the loop exits.
                copyTrb = trbNext.Copy
                copyTrbPrev = trbNext.GetPrevTrb
                trbNext = trbNext.GetNextTrb
            End While

            If Not copyTrb.IsKamera Then
                Dim isDraw As Boolean = True
                If Not copyTrbPrev Is Nothing Then
                    If StdVal_ToString(copyTrbPrev.func_Uklon(), psm_Vars.F_UKL) = StdVal_ToString(copyTrb.func_Uklon(), psm_Vars.F_UKL) Then
                        isDraw = False
                    End If
                End If
                If isDraw Then
                    PSM_DRAW_LEN_UKLON(trs, copyTrb, copyTrb, ents, NizShapka, posY.y, h2)
                End If
            End If

        End If


    End Sub

    Public Shared Sub PSM_DRAW_LEN_UKLON(ByRef trs As Trassa, ByRef trb1 As Communic, ByRef trb2 As Communic, _
                                         ByRef ents As List(Of acad_ImageDataPrimitive), ByVal NizShapka As Double, ByVal Y0 As Double, ByVal H2 As Double)

        If Not (trb1 Is Nothing Or trb2 Is Nothing) Then

            ' k is the slope direction: 1 when the start height is above the end height, -1 when
            ' below, and 0 when they are level.
            Dim k As Integer = IIf(trb1.AXE.h1.h < trb1.AXE.base.h1.h, -1, 1)
            If trb1.AXE.h1.h = trb1.AXE.base.h1.h Then k = 0


            Dim start_line As New piket(trb1.AXE.x * trs.ms.x, NizShapka + Y0 + H2)
            Dim end_line As New piket(trb2.AXE.base.x * trs.ms.x, NizShapka + Y0 - H2)


            ' Vertical border at the run start spans the full row height, from +H2 to -H2. A
            ' closing border at the run end is added only when trb2 is the last element or is
            ' followed by a chamber.
            ents.Add(acadnet_CreateImage_line(start_line, New piket(start_line.x, end_line.y), 0, -1, "_PSM_TABL_LINE"))
            If trb2.GetNextTrb Is Nothing Then
                ents.Add(acadnet_CreateImage_line(end_line, New piket(end_line.x, start_line.y), 0, -1, "_PSM_TABL_LINE"))
            Else
                If trb2.GetNextTrb.IsKamera Then
                    ents.Add(acadnet_CreateImage_line(end_line, New piket(end_line.x, start_line.y), 0, -1, "_PSM_TABL_LINE"))
                End If
            End If
            ' The diagonal goes from +H2*k to -H2*k. For example, with H2 0.75 and k 1 it falls
            ' from 0.75 above the row centre to 0.75 below it, and with k 0 it lies flat on the
            ' centre.
            start_line = New piket(trb1.AXE.x * trs.ms.x, NizShapka + Y0 + H2 * k)
            end_line = New piket(trb2.AXE.base.x * trs.ms.x, NizShapka + Y0 - H2 * k)
            ents.Add(acadnet_CreateImage_line(start_line, end_line, 0, -1, "_PSM_TABL_LINE_UKLON"))

            Dim H_Text As Double = 0.25
            Dim len = trb2.AXE.base.x - trb1.AXE.x

            Dim vert_mode As TextVerticalMode = TextVerticalMode.TextVerticalMid

            ' Texts sit 0.2 inside the row border: the length text below the centre, the slope
            ' text above it.
            Dim y_UpLen As Double = H2 - 0.2
            Dim x_UpLen = len * trs.ms.x / 2
            Dim x_DownUkl = len * trs.ms.x / 2


            ' For a falling run, the length text is left-aligned at the run start in the lower
            ' triangle, and the slope text is right-aligned 0.07 before the run end in the upper
            ' triangle. For a rising run the two sides are swapped, and for a level run both are
            ' centred.
            Dim hor1 = IIf(k = -1, TextHorizontalMode.TextRight, TextHorizontalMode.TextLeft)
            Dim hor2 = IIf(k = -1, TextHorizontalMode.TextLeft, TextHorizontalMode.TextRight)

            If k = 1 Then x_DownUkl = x_DownUkl - 0.07
            If k = -1 Then x_UpLen = x_UpLen - 0.07
            If k = 0 Then

                hor1 = TextHorizontalMode.TextMid
                hor2 = TextHorizontalMode.TextMid

            End If

            Dim c = trs.color
            Dim x_UpLenReal = (trb1.AXE.x + len / 2) * trs.ms.x

            ' Runs of 4 units or less have no room for offset texts, so both texts are centred at
            ' the midpoint and drawn in colour index 1.
            If len <= 4 Then
                c = 1
                x_DownUkl = 0
                hor1 = TextHorizontalMode.TextMid
                hor2 = TextHorizontalMode.TextMid

                x_UpLen = 0
            End If


            Dim pointUpLen As New piket(x_UpLenReal - x_UpLen * k, NizShapka + Y0 - y_UpLen)


            Dim summLen As Double = 0
            ' Each pipe's horizontal length is rounded with NUM_ROUND_TYPE before it is added to
            ' the total, from trb1 through trb2 along GetNextTrb. If trb2 is never reached, the
            ' loop stops at the end of the chain.
            If trb1.Equals(trb2) Then
                Dim trbLen = trb1.AXE.base.x - trb1.AXE.x
                summLen = summLen + NUM_ROUND_TYPE(trbLen)

            Else

                Dim tPrev As Communic = trb1
                Dim tend As Communic = trb2

                Do
                    Dim trbLen = tPrev.AXE.base.x - tPrev.AXE.x
                    summLen = summLen + NUM_ROUND_TYPE(trbLen)
                    tPrev = tPrev.GetNextTrb
                    If tend.Equals(tPrev) Then
                        Dim trbLen2 = tend.AXE.base.x - tend.AXE.x
                        summLen = summLen + NUM_ROUND_TYPE(trbLen2)
                        Exit Do
                    End If
                Loop While Not tPrev Is Nothing
            End If
            ' In this mode the length is measured along the pipe, as the hypotenuse of the
            ' horizontal sum and the height drop. For example, 30 and 0.4 give sqrt(900.16), about
            ' 30.0027, before rounding.
            If psmSettings.Oforml_Out_Len = "По трубе" Then
                Dim dy As Double = trb1.AXE.h1.h - trb2.AXE.base.h1.h
                summLen = Math.Sqrt((summLen * summLen + (dy * dy)))
                summLen = NUM_ROUND_TYPE(summLen)
            End If



            ' Decimal points are replaced with commas in both texts.
            ents.Add(acadnet_CreateImage_Text(pointUpLen, Format(summLen, F_LEN_PR()).Replace(".", ","), H_Text, 0, hor1, vert_mode, c, "_PSM_TABL_TXT_TRASSA_DIST"))
            Dim pointDownUkl As New piket(x_UpLenReal + x_UpLen * k, NizShapka + Y0 + y_UpLen)
            Dim uklon As String = " "

            ' Only trb1's slope is printed, which is valid because every pipe in the run formats
            ' to the same slope. For example, a slope of 0.005 prints as 0,5 in percent mode and
            ' as 5 in per-mille mode, subject to format_uklon.
            If psmSettings.DemUklon = "ПРОЦЕНТ" Then
                uklon = Format(Math.Abs(trb1.func_Uklon() * 100), "#0.0")
            ElseIf psmSettings.DemUklon = "Промилле" Then
                uklon = StdVal_ToString(Math.Abs(trb1.func_Uklon() * 1000), psmSettings.format_uklon)
            Else
                uklon = StdVal_ToString(Math.Abs(trb1.func_Uklon()), psmSettings.format_uklon)
            End If

            Dim pointDownLen As New piket(x_UpLenReal + x_DownUkl * k, NizShapka + Y0 + y_UpLen)
            ents.Add(acadnet_CreateImage_Text(pointDownLen, uklon.Replace(".", ","), H_Text, 0, hor2, vert_mode, c, "_PSM_TABL_TXT_TRASSA_UKLON"))

            ' Sets the caller's run start to the element after this run. PSM_PROFIL_OUT_LEN_UKLON
            ' relies on this.
            trb1 = trb2.GetNextTrb

        End If

    End Sub

    ''' <summary>
    ''' Returns the x of the middle of trb. When chambers follow trb, i counts them up to the first
    ''' non-chamber or the end of the chain, and the span is extended to the end of the element that
    ''' GetNextTrb(i) returns.
    ''' </summary>
    Public Shared Function PosX_forKamera(ByVal trb As Communic) As Double
        Dim x = trb.AXE.x + (trb.AXE.base.x - trb.AXE.x) / 2
        Dim cNext As Communic = trb.GetNextTrb

        If cNext Is Nothing Then
            Return x
        Else
            Dim i As Integer = 0
            While Not cNext Is Nothing
                If Not cNext.IsKamera Then
                    Exit While
                Else
                    cNext = cNext.GetNextTrb
                    i = i + 1
                End If
            End While

            Dim c2 As Communic = trb.GetNextTrb(i)
            If Not c2 Is Nothing Then
                Return trb.AXE.x + (c2.AXE.base.x - trb.AXE.x) / 2
            Else
                Return x
            End If


        End If


    End Function
    ''' <summary>
    ''' Returns False when no element exists at that offset.
    ''' </summary>
    Public Shared Function isPrevKamera(ByVal trb As Communic, ByVal count As Integer) As Boolean
        If Not trb.GetPrevTrb(count) Is Nothing Then
            Return trb.GetPrevTrb(count).IsKamera
        End If
        Return False
    End Function

    Public Shared Function isNextKamera(ByVal trb As Communic, ByVal count As Integer) As Boolean
        If Not trb.GetNextTrb(count) Is Nothing Then
            Return trb.GetNextTrb(count).IsKamera
        End If
        Return False
    End Function
    ''' <summary>
    ''' Compares each DBText on layer SLOY with the previous text on that layer, in list order. When
    ''' the previous text's extent reaches past the current text's start x, both are marked with
    ''' colour index 1 and pushed apart vertically.
    ''' </summary>
    Public Shared Sub MoveY_text(ByRef ents As List(Of acad_ImageDataPrimitive), ByVal SLOY As String, ByVal dy As Double)
        Dim idPrev As ObjectId
        Dim entPrev As acad_ImageDataPrimitive = Nothing
        Dim blOne As Boolean = False
        For Each el As acad_ImageDataPrimitive In ents
            If el.Layername = SLOY Then
                If TypeOf el.Ent Is Teigha.DatabaseServices.DBText Then
                    If blOne Then
                        Dim extPrev = acadnet_Primitive_GetExtents_ByID_or_Ent(idPrev, True, entPrev.Ent)
                        Dim extEnt = acadnet_Primitive_GetExtents_ByID_or_Ent(idPrev, True, el.Ent)
                        If extPrev.base.x > extEnt.x Then
                            el.ColorIndex = 1
                            entPrev.ColorIndex = 1
                            Dim y1 As Double = CType(entPrev.Ent, DBText).Position.Y
                            Dim y2 As Double = CType(el.Ent, DBText).Position.Y
                            ' On the same baseline, the two texts move dy in opposite directions.
                            ' Otherwise only the current text moves dy further away from the
                            ' previous one.
                            If Math.Round(y1, 4) = Math.Round(y2, 4) Then
                                Dim dx = (extPrev.base.y - extPrev.y) / 2
                                acadnet_Primitive_move_3D_byEnt(entPrev.Ent, New piket(0, -dy))
                                acadnet_Primitive_move_3D_byEnt(el.Ent, New piket(0, dy))
                            Else
                                Dim k As Double = 1
                                If y1 > y2 Then
                                    k = -1
                                End If
                                acadnet_Primitive_move_3D_byEnt(el.Ent, New piket(0, k * dy))
                            End If
                        End If
                    End If
                    blOne = True
                    ' The previous text is updated for every text on the layer, whether or not it
                    ' was moved.
                    entPrev = el
                End If
            End If
        Next

    End Sub


    Public Shared Sub OUT_QV(ByRef Trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive), ByRef NizShapka As Double, ByRef TablePik As piket)
        ' Runs only when the table row position is given.
        If TablePik Is Nothing = False Then

            Dim H As Double = psm_Cmd.psm_commads.DEF_HTXT
            Dim Kx = Trs.ms.x
            Dim hor As TextHorizontalMode = TextHorizontalMode.TextCenter
            Dim vert As TextVerticalMode = TextVerticalMode.TextVerticalMid
            Dim yField = NizShapka + TablePik.y
            Dim dy As Double = 0.1

            Dim H2 As Double = TablePik.H2.h / 2

            ' Each pipe gets Q centred above the row centre and V centred below it, offset by half
            ' the text height plus 0.1.
            For Each trb As Communic In Trs.Trubs
                Dim x = trb.AXE.x * Kx
                Dim x0 = trb.AXE.base.x * Kx

                Dim x1 = x + (x0 - x) / 2

                Dim pointUp = New piket(x1, NizShapka + TablePik.y + H / 2 + dy)
                Dim pointDow = New piket(x1, NizShapka + TablePik.y - H / 2 - dy)
                ' ResultData must hold at least two semicolon-separated fields: Q first, then V.
                ' This split is outside the Try block.
                Dim Q As String = trb.qDef.ResultData.Split(";"c)(0)
                Dim V As String = trb.qDef.ResultData.Split(";"c)(1)

                ents.Add(acadnet_CreateImage_Text(pointUp, Q, H, 0, hor, vert, 0, "_PSM_HAR_Q"))
                ents.Add(acadnet_CreateImage_Text(pointDow, V, H, 0, hor, vert, 0, "_PSM_HAR_V"))
                Try


                    ' Separators are drawn at each pipe start, and also at the end of the last
                    ' pipe. Errors while adding these lines are ignored.
                    Dim pointUpVert As New piket(x, yField + H2)
                    Dim pointDowVert As New piket(x, yField - H2)
                    ents.Add(acadnet_CreateImage_line(pointUpVert, pointDowVert, 0, -1, "_PSM_HAR_VERT_LINE"))

                    If trb.GetNextTrb Is Nothing Then
                        Dim pointUpVert2 As New piket(x0, yField + H2)
                        Dim pointDowVert2 As New piket(x0, yField - H2)
                        ents.Add(acadnet_CreateImage_line(pointUpVert2, pointDowVert2, 0, -1, "_PSM_HAR_VERT_LINE"))
                    End If
                Catch ex As Exception


                End Try

            Next


        End If
    End Sub

End Class
