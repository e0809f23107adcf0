' Draws the profile view's fixed parts onto a Graphics surface: a point array built from the
' global picket list, a marker rectangle beside a picket, the header drawing, the elevation and
' distance axes, and the user's ruler. These routines read shared form state rather than
' parameters. That state includes the zoom factor mas_Global, the origin PntCentr, the view size
' WH and the active route's ms scale factors. The axis routine also writes MAX_AXE_X, which ends
' up one step past the route's full length.
Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports System.Runtime.InteropServices
Imports System.io




Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


#Region "ПИКЕТЫ(ПУТИ)"

    ''' <summary>
    ''' Builds one point per entry of mggtPiketsAll, with the same index. If the collection can't be
    ''' read, the method returns Nothing instead of an array. Each point gets its coordinates before
    ''' the inner Try. A failure while reading the mode or heights is swallowed, so that point keeps
    ''' its coordinates but may lack mode or heights.
    ''' </summary>
    Public Function CreatePointsForPath() As psm_point2d()
        Dim pnt() As psm_atm.obmevel.psm_point2d
        Try
            ReDim pnt(psm_Global.psm_Vars.mggtPiketsAll.Count - 1)
        Catch ex As Exception
            Return Nothing
        End Try

        Dim i As Integer
        With psm_Global.psm_Vars.mggtPiketsAll
            For i = 0 To .Count - 1
                pnt(i) = New psm_atm.obmevel.psm_point2d(.Item(i).x, .Item(i).y)
                Try
                    pnt(i).mode = psm_User.functions.isPiketAdd(.Item(i))
                    If Not .Item(i).H1 Is Nothing Then pnt(i)._H1 = .Item(i).H1.FH(False)
                    If Not .Item(i).H2 Is Nothing Then
                        pnt(i)._H2 = .Item(i).H2.FH(False)
                    Else
                        ' A missing second height becomes HErrVAl as text, so every point that
                        ' reaches this branch carries a _H2 value.
                        pnt(i)._H2 = psm_function_system.HErrVAl.ToString
                    End If

                Catch ee As Exception

                End Try
            Next
        End With

        Return pnt
    End Function


#End Region

    ''' <summary>
    ''' Draws a filled rectangle of width Nul to the right of the picket. Pickets for which
    ''' isPiketAdd is true are drawn at a quarter size. With sdv=1 the rectangle is 4 wide and 0.8
    ''' high and starts at x+2. With sdv=4 it is 1 wide and 0.2 high and starts at x+0.5.
    ''' </summary>
    Private Sub Picture_Geo_Piket_IndicateForTreang(ByVal MasterH As Integer, ByVal p As psm_Kernel.piket, ByVal gr As Graphics, ByVal clr As Integer, ByVal forplan As Boolean)
        If p Is Nothing Then Exit Sub
        Dim h1 As String = p.H1.FH(False)
        Dim h2 As String = ""
        If Not p.H2 Is Nothing Then
            h2 = p.H2.FH(False)
        End If

        Dim IsArr As Boolean = psm_User.functions.isPiketAdd(p)

        Dim b, hh As Double

        ' IIf returns Object, so sdv and the divisions by it use late binding.
        Dim sdv As Object = IIf(IsArr, 4, 1)
        hh = 0.8 / sdv
        b = 0.3 / sdv

        Dim Nul As Double = 4 / sdv

        With p
            Dim px As Object = .x + 2 / sdv
            ' When a real second height exists, the rectangle is centred b above the picket for
            ' MasterH=1 and b below it otherwise. Example: sdv=1 and MasterH=1 give a top edge of
            ' y+0.3-0.4. Without a second height the rectangle is centred on y itself.
            If h2 <> "" And h2 <> "-001,00" Then

                If MasterH = 1 Then
                    _DrawFillRect(New psm_Kernel.piket(px, .y + b - (hh / 2), Nothing, Nothing, Nothing, Nothing, ""), _
                                  New psm_Kernel.piket(Nul, hh, Nothing, Nothing, Nothing, Nothing, ""), clr, gr, 100, forplan, False)
                Else
                    _DrawFillRect(New psm_Kernel.piket(px, .y - b - (hh / 2), Nothing, Nothing, Nothing, Nothing, ""), _
                                  New psm_Kernel.piket(Nul, hh, Nothing, Nothing, Nothing, Nothing, ""), clr, gr, 100, forplan, False)
                End If

            Else
                _DrawFillRect(New psm_Kernel.piket(px, .y - (hh / 2), Nothing, Nothing, Nothing, Nothing, ""), _
                 New psm_Kernel.piket(Nul, hh, Nothing, Nothing, Nothing, Nothing, ""), clr, gr, 100, forplan, False)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Walks the ImageObjs of the active header library. KEY_TEXT and FREE_TEXT items are drawn as
    ''' text at the midpoint between the item and its base point. Every other item is drawn as a
    ''' line between those two points. Any exception ends the loop silently.
    ''' </summary>
    Private Sub Picture_Draw_Shapka(ByVal gr As Graphics)
        Try

            With psm_Global.psm_Vars.Libs_Shaps(psm_Global.psm_Vars.ActiveShapIndex).ImageObjs
                Dim size_font As Double
                Dim Ft As Font

                Dim arr As Boolean
                Dim w As Integer, PP As psm_Kernel.piket
                For i As Integer = 0 To .Count - 1

                    arr = (.Item(i).ID = "KEY_TEXT")

                    ' The width code w is 5 for KEY_TEXT and _PSM_LINE items and 0 for the rest.
                    ' It is passed through unchanged to the draw helpers.
                    w = IIf(arr, 5, 0)
                    If (.Item(i).ID = "_PSM_LINE") Then w = 5

                    If (.Item(i).ID = "FREE_TEXT") Or (arr = True) Then
                        size_font = .Item(i).H1.H
                        ' The font height is the item's H1.H multiplied by the zoom, in pixels.
                        ' Text therefore scales with the view.
                        Ft = New Font(psm_Global.psm_Vars.DEFAULT_FONT_NAME, .Item(i).H1.H * CSng(mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
                        PP = New psm_Kernel.piket(.Item(i).x + (.Item(i).base.x - .Item(i).x) / 2, .Item(i).y + (.Item(i).base.y - .Item(i).y) / 2, Nothing, Nothing, Nothing, Nothing, "")
                        ' This rewrites the stored item name itself, so the "%%%" replacement
                        ' persists in the library and not just in this drawing.
                        .Item(i).Name = Replace(.Item(i).Name, "%%%", "%")
                        _DrawText_(PP, .Item(i).Name, w, gr, Ft, .Item(i).Rotate, 0, False, False, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
                        Ft.Dispose()
                    Else
                        _DrawLine(.Item(i).x, .Item(i).y, .Item(i).base.x, .Item(i).base.y, w, gr, Nothing, False, False, Nothing)
                    End If
                Next
            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Paints a 60-pixel band along the bottom and left edges, then draws the elevation ticks and
    ''' labels, then the distance ticks and labels. Errors are handed to Picture_Sys_CorrectError_m
    ''' with this method's name.
    ''' </summary>
    Private Sub Picture_Service_Draw_Profil_Axe(ByVal gr As Graphics)
        Try

            Dim bmp As Bitmap = My.Resources.BarImage
            For i As Integer = 0 To 59
                ' Row i of the BarImage's first column colours bottom row WH.Y-60+i and left
                ' column 59-i, so both bands share the same gradient mirrored toward the corner.
                ' The bitmap must be at least 60 pixels tall.
                psm_function_system.SetPen(bmp.GetPixel(0, i), 1)
                gr.DrawLine(psm_Global.psm_Vars.global_BlackPen, 0, WH.Y - 60 + i, WH.X, WH.Y - 60 + i)
                gr.DrawLine(psm_Global.psm_Vars.global_BlackPen, 60 - i - 1, 0, 60 - i - 1, WH.Y)
            Next
            bmp.Dispose()

            Dim p() As System.Drawing.Point = {New Point(60, 0), New Point(60, WH.Y - 60), New Point(WH.X, WH.Y - 60)}
            gr.DrawLines(System.Drawing.Pens.Black, p)

            Dim SH_AXE_UGOR As Integer = 1
            If mas_Global < 10 Then SH_AXE_UGOR = 2
            If mas_Global < 5 Then SH_AXE_UGOR = 4
            Dim MAXUGRO As Double = psm_Global.psm_Vars.ActiveTrassa.RangeBlackGround.H2.H + 10

            ' Below zoom 2.5 the step is the whole span from _UGor to MAXUGRO. The labels below
            ' are drawn only at zoom 2 or more.
            If mas_Global < 2.5 Then SH_AXE_UGOR = (MAXUGRO - psm_Global.psm_Vars.ActiveTrassa._UGor)
            'ДЕЛЕНИЕ ОСИ ПО У И ПИКЕТЫ ТОЛСТЫЕ
            Dim U As Integer = IIf(FLMoveStUG, DinamicUG, psm_Global.psm_Vars.ActiveTrassa._UGor)
            ' While the start elevation is being dragged, labelling starts at the lower of
            ' DinamicUG and _UGor. The dragged value is highlighted in red.
            If FLMoveStUG Then
                If DinamicUG > psm_Global.psm_Vars.ActiveTrassa._UGor Then
                    U = psm_Global.psm_Vars.ActiveTrassa._UGor
                End If
            End If

            If mas_Global >= 2 Then
                Dim YUGOR As Integer
                For i As Integer = U To MAXUGRO + SH_AXE_UGOR Step SH_AXE_UGOR
                    ' The screen Y falls as elevation rises. Each label is right-aligned 6 pixels
                    ' left of the axis line at x=60.
                    YUGOR = CInt(PntCentr.Y - (i * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.y))

                    psm_function_system.SetPen(Color.Black, 3)
                    gr.DrawLine(psm_Global.psm_Vars.global_BlackPen, 55, YUGOR, 60, YUGOR)
                    Dim sformat As String = "000"
                    Dim s As String = Replace(Format(i, sformat), ",", ".")
                    Dim br As Brush = System.Drawing.Brushes.Black
                    If FLMoveStUG Then
                        If i = DinamicUG Then br = System.Drawing.Brushes.Red
                    End If
                    gr.DrawString(s, BF.Font, br, CSng(60) - gr.MeasureString(s, BF.Font).Width - 6, CSng(YUGOR) - gr.MeasureString(s, BF.Font).Height / 2)

                    ' Tenth-step minor ticks appear only above zoom 60, for on-screen labels up to
                    ' MAXUGRO.
                    If i < MAXUGRO + 1 And YUGOR < WH.Y And mas_Global > 60 Then
                        For ii As Integer = 1 To 9
                            psm_function_system.SetPen(Color.Black, 1)
                            gr.DrawLine(psm_Global.psm_Vars.global_BlackPen, 56, (YUGOR - CInt((ii / 10) * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.y)), 59, (YUGOR - CInt((ii / 10) * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.y)))
                        Next
                    End If
                Next
            End If

            'ОТМЕТКА ИЗОБРАЖЕНИЕ(ПРОМЕЖУТОЧНЫЕ С ШАГОМ 0,2м)
            Dim SH_AXE_PIKET As Integer = 5
            Dim RROAA As Double = psm_Global.psm_Vars.ActiveTrassa.Get_Len_Full
            If mas_Global < 40 Then SH_AXE_PIKET = 10
            If mas_Global < 20 Then SH_AXE_PIKET = 20
            If mas_Global < 10 Then SH_AXE_PIKET = 50
            If mas_Global < 5 Then SH_AXE_PIKET = 100
            If mas_Global < 2.5 Then SH_AXE_PIKET = 200
            If mas_Global < 1 Then SH_AXE_PIKET = 500
            Dim ch As Double = 0.2 / psm_Global.psm_Vars.ActiveTrassa.ms.x

            ' The zoom-based step is rescaled by 0.2/ms.x. Example: ms.x=0.1 gives ch=2, so zoom
            ' 15 turns step 20 into 40.
            SH_AXE_PIKET = CInt(SH_AXE_PIKET * ch)
            Dim POP As Integer = 0, X As Integer
            Dim str As String

            ' The loop runs to one step past the full route length, so a label also appears beyond
            ' the end of the route.
            MAX_AXE_X = RROAA + SH_AXE_PIKET
            Do While POP < MAX_AXE_X
                X = CInt(PntCentr.X + POP * mas_Global * psm_Global.psm_Vars.ActiveTrassa.ms.x)

                psm_function_system.SetPen(Color.Black, 3)
                gr.DrawLine(Pens.Black, X, WH.Y - 60, X, WH.Y - 60 + 5)

                str = Replace(Format(POP, "##0"), ",", ".")
                gr.DrawString(str, BF1.Font, Brushes.Black, CSng(X) - gr.MeasureString(str, BF1.Font).Width / 2, WH.Y - 60 + 5)

                POP = POP + SH_AXE_PIKET

            Loop

        Catch ex As Exception
            Picture_Sys_CorrectError_m(False, "Picture_Service_Draw_Profil_Axe")

        End Try
    End Sub

    ''' <summary>
    ''' Draws the ruler only while OnLineyka is set and both of its end points exist. The stored
    ''' coordinates are multiplied by the route's ms factors.
    ''' </summary>
    Private Sub Picture_draw_user_lineyka(ByVal gr As Graphics)
        If (Not OnLineyka) Then Exit Sub
        With Me
            If Not oldlineyka Is Nothing Then
                If Not oldlineyka.base Is Nothing Then
                    Dim sz As Double
                    Dim kt As psm_Kernel.piket = psm_Global.psm_Vars.ActiveTrassa.ms
                    Dim pr As New psm_Kernel.piket(oldlineyka.x * kt.x, oldlineyka.y * kt.y, Nothing, Nothing, Nothing, Nothing, "")
                    Dim ob As New psm_Kernel.piket(oldlineyka.base.x * kt.x, oldlineyka.base.y * kt.y, Nothing, Nothing, Nothing, Nothing, "")

                    Dim p As New System.Drawing.Pen(Color.Magenta, 2)
                    _DrawLine(pr.x, pr.y, ob.x, ob.y, 6, gr, p, False, False, Nothing)
                    p.Dispose()

                    ' Each end of the magenta ruler line gets a cross with arms 0.04 long on each
                    ' side.
                    sz = 0.04
                    _DrawLine(pr.x - sz, pr.y, pr.x + sz, pr.y, 6, gr, Nothing, False, False, Nothing)
                    _DrawLine(pr.x, pr.y - sz, pr.x, pr.y + sz, 6, gr, Nothing, False, False, Nothing)

                    _DrawLine(ob.x - sz, ob.y, ob.x + sz, ob.y, 6, gr, Nothing, False, False, Nothing)
                    _DrawLine(ob.x, ob.y - sz, ob.x, ob.y + sz, 6, gr, Nothing, False, False, Nothing)
                End If
            End If

        End With
    End Sub
End Class
