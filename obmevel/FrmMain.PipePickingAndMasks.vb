' Hit-tests the mouse position against the active route's pipes, wells and triangles in the
' profile view, and draws translucent highlight masks over what is hit.
' Picture_Project_ActiveObject drives selection. It clears the previous selection and walks the
' pipes through Picture_Project_CanSelectTruba_. It then checks the wells at either end of the hit
' pipe, and records the result in SelectPrObject, SelectIndexPrTruba or a well's Selected flag,
' with the neighbouring pipes in Coltrb1/Coltrb2. Hit tests compare realPnt with axis coordinates
' multiplied by the route scale ms; drawing turns the same coordinates into screen pixels as
' PntCentr plus value times mas_Global, subtracting Y because screen Y grows downward.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ' -1-влево (x-groups) , +1- (+)вправо

    ' Координаты указателя мыши в логич.коорд
    ' Координаты центра рисунка в логич.коорд
    ' Координаты правого нижнего угла рисунка в логич.коорд
    'piket ('друзья'-реальные координаты точки, a не пикетные)

    ' юзер. может кликать на трубу и выделить её вне холста
    Private Function Picture_Project_CanSelectTruba_(ByVal Truba As psm_Kernel.Communic, ByRef H As piket) As Boolean
        ' Tests whether realPnt is over the pipe: horizontally between the pipe's start x (AXE.x)
        ' and end x (AXE.base.x), and vertically inside a band around the axis height at that x. H
        ' goes back to the caller even when the test fails. On an exception the error is reported
        ' and the function yields its default False.
        Try
            Dim Y, ms_x, ms_y As Double
            Dim hv As Integer
            Dim x1 As Double
            Dim y1 As Boolean
            Dim vt_Truba As Integer
            ms_x = ActiveTrassa.ms.x
            ms_y = ActiveTrassa.ms.y
            ' realPnt.x is divided by ms_x to get back to axis units before the height is looked
            ' up at that point.
            H = Truba.AXE.pGetCurrentH(realPnt.x / ms_x, False)

            If H Is Nothing Then Return False
            If H.H1 Is Nothing Then Return False

            Y = H.H1.H * ms_y
            ' x1 is the pipe's project radius in the same vertical scale as Y.
            x1 = Truba.GetProjectRadius() * ms_y
            hv = IIf(ActiveTrassa.IsSamotek Or ActiveTrassa.IsKabel, 2, 0)
            vt_Truba = IIf(ActiveTrassa.IsSamotek Or ActiveTrassa.IsKabel, 0, 1)

            ' For gravity and cable routes (vt_Truba 0, hv 2) the band runs from the axis up two
            ' radii, so Y=10 and x1=0.5 give 10..11. For other routes it is the axis plus or minus
            ' one radius, 9.5..10.5.
            y1 = realPnt.y > Y - vt_Truba * x1 And realPnt.y < Y + vt_Truba * x1 + hv * x1
            ' Block cable ducts use a band below the axis instead, Y-2*x1 up to Y, matching the
            ' mask drawn in Picture_Project_DrawMaskTruba.
            If ActiveTrassa.isBlockKabKanaliz Then
                y1 = realPnt.y < Y And realPnt.y > Y - 2 * x1
            End If
            ' With dynamic input on, only the horizontal span decides the hit.
            If DynamicInput.Checked Then
                y1 = True
            End If
            Return realPnt.x > Truba.AXE.x * ms_x _
                And realPnt.x < Truba.AXE.base.x * ms_x _
                               And y1
        Catch ex As Exception
            Picture_Sys_CorrectError_m(False, "Picture_Project_CanSelectTruba")
        End Try
    End Function
    ''' <summary>
    ''' The well's left (AXE.x) and right (AXE.y) extents are scaled by ms.x and compared
    ''' inclusively with realPnt.x, while y is compared with H1.H and H2.H without any scale factor.
    ''' </summary>
    Private Function Picture_Project_CanSelectColodec(ByVal col As psm_Kernel.Communic, ByVal H As piket) As Boolean
        Dim x1 As Double
        x1 = ActiveTrassa.ms.x
        Return realPnt.x >= col.AXE.x * x1 _
            And realPnt.x <= col.AXE.y * x1 _
            And realPnt.y >= col.AXE.H1.H _
            And realPnt.y <= col.AXE.H2.H
    End Function
    Private Sub Picture_Project_DrawMaskColodec(ByVal col As psm_Kernel.Communic, ByVal gr As Drawing.Graphics)
        Dim ms_x As Double
        ' The horizontal factor combines route scale and global zoom, while heights below use
        ' mas_Global alone.
        ms_x = ActiveTrassa.ms.x * mas_Global
        Dim mBrush As Brush
        Dim mPoints() As Point
        Try
            ' Closed rectangle, with the first point repeated, between the well's left/right x and
            ' its H1/H2 heights. Y is subtracted from PntCentr.Y because screen Y increases
            ' downward.
            mPoints = New Point() { _
            New Point( _
                PntCentr.X + col.AXE.x * ms_x,
                PntCentr.Y - col.AXE.H1.H * mas_Global),
            New Point( _
                PntCentr.X + col.AXE.x * ms_x,
                PntCentr.Y - col.AXE.H2.H * mas_Global),
            New Point( _
                PntCentr.X + col.AXE.y * ms_x,
                PntCentr.Y - col.AXE.H2.H * mas_Global),
            New Point( _
                PntCentr.X + col.AXE.y * ms_x,
                PntCentr.Y - col.AXE.H1.H * mas_Global),
            New Point( _
                PntCentr.X + col.AXE.x * ms_x,
                PntCentr.Y - col.AXE.H1.H * mas_Global)}

            ' Alpha 150 keeps the highlight translucent over the drawing beneath.
            mBrush = New Drawing.SolidBrush( _
             Drawing.Color.FromArgb(150, psm_Vars.PIC_INDICATE_COLOR))
            gr.FillPolygon(mBrush, mPoints)
            mBrush.Dispose()
        Catch ex As Exception
            Picture_Sys_CorrectError_m(False, "Picture_Project_DrawMaskColodec")
        End Try
    End Sub
    Private Sub Picture_Project_DrawMaskTruba(ByVal Truba As psm_Kernel.Communic, ByVal gr As Drawing.Graphics)
        Try
            Dim ms_x, ms_y, minSW As Double
            Dim R As Integer
            Dim hv, vt_Truba As Integer
            ms_x = ActiveTrassa.ms.x
            ms_y = ActiveTrassa.ms.y
            minSW = Truba.SelectSW

            ' Half-height of the mask in pixels: the diameter less two SelectSW, times zoom and
            ' vertical scale, divided by 2000, which halves it and applies a further division by
            ' 1000.
            R = (Truba.GetProjectDia - 2 * minSW) * mas_Global * ms_y / 2000

            Dim x1, x2, y1, y2 As Double
            x1 = Truba.AXE.x
            x2 = Truba.AXE.base.x
            ' Both end heights are raised by minSW and scaled by ms_y; x stays in axis units until
            ' the screen conversion below.
            y1 = (Truba.AXE.H1.H + minSW) * ms_y
            y2 = (Truba.AXE.base.H1.H + minSW) * ms_y
            ' Outside a user selection, non-chamber pipes are masked over one third only: ModeMove
            ' -1 keeps the first third, +1 the last. With x1=0 and x2=30, delta is 30, so left
            ' gives 0..10 and right gives 20..30, with the height re-read at the moved end.
            If Not FL_USER_SELECT And Not Truba.IsKamera Then
                Try
                    Dim delta As Double
                    delta = Math.Abs(x1 - x2)
                    ' влево по трубам
                    If ModeMove = -1 Then
                        x2 = x1 + delta / 3
                        y2 = (Truba.AXE.pGetCurrentH(x2, False).H1.H + minSW) * ms_y
                        ' Exit Try only leaves this block; errors from the height lookup are
                        ' ignored here.
                        Exit Try
                        ' направо по трубам
                    ElseIf ModeMove = 1 Then
                        x1 = x1 + (2 * delta / 3)
                        y1 = (Truba.AXE.pGetCurrentH(x1, False).H1.H + minSW) * ms_y
                    End If
                Catch ex As Exception
                End Try
            End If
            Dim pnt1 As Point
            ' Screen point is PntCentr plus axis x times zoom and ms_x; y1 already carries ms_y,
            ' so only mas_Global is applied to it.
            pnt1 = New Point( _
                   PntCentr.X + x1 * mas_Global * ms_x, _
                   PntCentr.Y - y1 * mas_Global)

            Dim pnt2 As Point
            pnt2 = New Point( _
                   PntCentr.X + x2 * mas_Global * ms_x, _
                   PntCentr.Y - y2 * mas_Global)

            'hv -высота ложемента
            hv = IIf(ActiveTrassa.IsSamotek Or ActiveTrassa.IsKabel, 2, 0)
            'vt_Truba   -нужно ли вычитать радиус оси трубы
            vt_Truba = IIf(ActiveTrassa.IsSamotek Or ActiveTrassa.IsKabel, 0, 1)
            ' Block cable ducts flip the mask below the axis: hv=-2 with vt_Truba 0 gives a band
            ' from the axis line down 2R on screen.
            If Truba.MyTrassa.isBlockKabKanaliz Then
                hv = -2
                vt_Truba = 0
            End If

            If Not Truba.IsKamera Then

                Dim mPoints() As Point
                ' Quadrilateral with corners top-start, bottom-start, bottom-end, top-end. For
                ' pressure pipes top and bottom are the axis minus and plus R; for gravity and
                ' cable lines the bottom is the axis and the top is 2R above it.
                mPoints = New Point() { _
                    New Point(pnt1.X, pnt1.Y - vt_Truba * R - hv * R), _
                    New Point(pnt1.X, pnt1.Y + vt_Truba * R), _
                    New Point(pnt2.X, pnt2.Y + vt_Truba * R), _
                    New Point(pnt2.X, pnt2.Y - vt_Truba * R - hv * R)}

                Dim clr As Object
                clr = psm_Vars.PIC_INDICATE_COLOR
                ' Colour order matters: a pipe without material on an NVK route gets the
                ' no-material colour, but a copy source overrides both.
                If Truba.Mater = "" AndAlso Truba.MyTrassa.isNVK() Then clr = psm_Vars.PIC_INDICATE_NOT_MATER
                If Truba.SourceForCopy Then clr = psm_Vars.PIC_INDICATE_COPY_COLOR

                Dim mBrush As Brush
                mBrush = New Drawing.SolidBrush(Drawing.Color.FromArgb(150, clr))
                gr.FillPolygon(mBrush, mPoints)
                mBrush.Dispose()

                ' The dynamic-input gauge is anchored at the mask's first corner, the upper point
                ' at the pipe's start.
                If DynamicInput.Checked Then
                    Dim pp As Point
                    pp = mPoints(0)
                    Picture_Dynamic_input_Draw(pp, gr)
                End If
            Else
                'ядначалокамеры
                Try
                    ' Chambers get a band 2R high rising from the H2 height. Both ends use
                    ' pnt1k.Y, so the band stays level even if the pipe slopes, and minSW is not
                    ' applied.
                    Dim pnt1k As Point = New Point( _
                   PntCentr.X + x1 * mas_Global * ms_x, _
                   PntCentr.Y - Truba.AXE.H2.H * mas_Global * ms_y)

                    Dim pnt2k As Point
                    pnt2k = New Point( _
                           PntCentr.X + x2 * mas_Global * ms_x, _
                           PntCentr.Y - Truba.AXE.H2.H * mas_Global * ms_y)

                    Dim mPoints() As Point
                    mPoints = New Point() { _
                        New Point(pnt1k.X, pnt1k.Y), _
                        New Point(pnt1k.X, pnt1k.Y - 2 * R), _
                        New Point(pnt2k.X, pnt1k.Y - 2 * R), _
                        New Point(pnt2k.X, pnt1k.Y)}

                    Dim mBrush As Brush
                    mBrush = New Drawing.SolidBrush( _
                             Drawing.Color.FromArgb(150, psm_Vars.PIC_INDICATE_COLOR))
                    gr.FillPolygon(mBrush, mPoints)
                    mBrush.Dispose()
                Catch
                End Try
            End If
        Catch ex As Exception
            Picture_Sys_CorrectError_m(False, "Picture_Project_DrawMaskTruba")
        End Try
    End Sub
    'Dynamic Input
    Private Sub Picture_Dynamic_input_Draw(ByVal basePnt As Point, ByVal gr As Drawing.Graphics)
        ' Draws a gauge panel up and to the left of basePnt (kx and ky both -1): a step 16 pixels
        ' wide and 7 high beside the point, then a 53 by 80 panel further left. It has a blue
        ' outline and is filled with the foreground colour at alpha 200. For basePnt (100,100) the
        ' corners are (84,93), (84,20), (31,20) and (31,100).
        Dim Brush As Brush
        Dim mPoints() As Point

        Dim h2 As Integer = 80   'высота двойного прямоугольника
        Dim w2 As Integer = 53   'ширина двойного прямоугольника + ширина отладки
        Dim h3 As Integer = 16   'ширина одного прямоугольника
        Dim w3 As Integer = 7      'высота одного прямоугольника

        'находим координаты точек
        Dim ky, kx As Integer
        kx = -1
        ky = -1

        mPoints = New Point() { _
            basePnt,
            New Point(basePnt.X + kx * h3, basePnt.Y + ky * w3), _
            New Point(basePnt.X + kx * h3, basePnt.Y + ky * h2), _
            New Point(basePnt.X + kx * (h3 + w2), basePnt.Y + ky * h2), _
            New Point(basePnt.X + kx * (h3 + w2), basePnt.Y), _
            New Point(basePnt.X + kx * h3, basePnt.Y), _
            New Point(basePnt.X + kx * h3, basePnt.Y)}
        'нарисовали
        gr.DrawPolygon(Drawing.Pens.Blue, mPoints)
        Brush = New Drawing.SolidBrush( _
         Drawing.Color.FromArgb(200, psm_function_system.Fore_BW_Color()))
        gr.FillPolygon(Brush, mPoints)
        Brush.Dispose()

        Dim C14, C8, x, y, xx, yy, w As Integer
        Dim wR As Drawing.Color
        C14 = 1
        C8 = 60
        ' x is the tick column near the middle of the wide panel: mPoints(1).X minus 26.5, rounded
        ' to Integer.
        x = mPoints(1).X + w2 * kx / 2
        ' Ticks start 16 pixels above the base point and step xx = 60\10 = 6 pixels upward, so
        ' tick 9 sits 70 pixels above it.
        y = mPoints(0).Y - 16
        xx = C8 \ 10
        yy = 7

        Dim FL As Boolean
        ' Ten ticks: 0, 4 and 9 are major (2 px, orange, 20 long), the rest minor (1 px, yellow,
        ' 12 long).
        For i As Integer = 0 To 9
            FL = i = 0 Or i = 4 Or i = 9
            w = IIf(FL, 2, 1)
            wR = IIf(FL, Drawing.Color.Orange, Drawing.Color.Yellow)
            Dim RedWidth As Integer
            RedWidth = IIf(FL, 20, 12)

            ' yy is fixed at 7, so only tick 7 is marked. It turns red and gets a filled red
            ' triangle to its left, with the tip 4 px and the base 8 px beyond the tick's end, 6
            ' px tall.
            If yy = i Then
                wR = IIf(i = yy, System.Drawing.Color.Red, wR)
                mPoints = New Point() { _
                    New Point(x - RedWidth \ 2 - 4, y - i * xx), _
                    New Point(x - RedWidth \ 2 - 8, y - i * xx - 3), _
                    New Point(x - RedWidth \ 2 - 8, y - i * xx + 3)}

                 Dim ptn As Drawing.Pen
                 ptn = New Drawing.Pen(wR, 1.0F)
                 gr.DrawPolygon(ptn, mPoints)
                 ptn.Dispose()

                Brush = New Drawing.SolidBrush( _
                    Drawing.Color.FromArgb(255, Drawing.Color.Red))
                gr.FillPolygon(Brush, mPoints)
                Brush.Dispose()
            End If
            'Draw main string
            Dim Pn As Object
            Dim pn1, pn2 As Point
            Pn = New Drawing.Pen(wR, w)
            ' Each tick is centred on x at height y - i*6.
            pn1 = New Point(x - RedWidth \ 2, y - i * xx)
            pn2 = New Point(x + RedWidth \ 2, y - i * xx)
            gr.DrawLine(Pn, pn1, pn2)
            Pn.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Finds the pipes whose axis spans contain the well's left edge (trb1) and right edge (trb2).
    ''' The scan stops once trb2 is set, so trb1 holds the last match up to that point. The ByRef
    ''' arguments are assigned only on a match, so callers clear them first, as
    ''' Picture_Project_ActiveObject does. Returns True if either side was found.
    ''' </summary>
    Private Function Picture_Project_GetTrubsWithColod(ByVal col As Communic, ByRef trb1 As Communic, ByRef trb2 As Communic) As Boolean
        Dim trbs As Communics = ActiveTrassa.Trubs
        Dim x1, x2 As Double
        x1 = col.AXE.x
        x2 = col.AXE.y
        For ii As Integer = 0 To trbs.Count - 1
            If trbs(ii).AXE.PntInDist(x1) Then
                trb1 = trbs(ii)
            End If
            If trbs(ii).AXE.PntInDist(x2) Then
                trb2 = trbs(ii)
            End If
            If Not trb2 Is Nothing Then Exit For

        Next
        trbs = Nothing
        Return Not trb1 Is Nothing Or Not trb2 Is Nothing
    End Function
    'возвращает Треугольник
    Private Function Picture_Geo_ActiveTrg(ByVal realPnt As piket) As piket
        ' Finds the LocalRange grid cell that holds the point, then scans only that cell's
        ' triangles and returns the first one containing realPnt. Returns Nothing when the point
        ' is off the grid, the cell is empty, no triangle matches, or an exception occurs.
        If realPnt Is Nothing Then Return Nothing
        'проверим, вдруг курсор мыши вне локального диапазона czLocalRange
        Dim pntLocal As piket = functions.index_getLocalRect_ForPiket(realPnt)

        If Not pntLocal Is Nothing Then
            Try
                If Not LocalRange(pntLocal.x, pntLocal.y) Is Nothing Then
                    Dim Rect As LocalRect = LocalRange(pntLocal.x, pntLocal.y)
                    For i As Integer = 0 To Rect.eTrg.Count - 1
                        If Rect.eTrg.Item(i).InTreang(realPnt) Then
                            Return Rect.eTrg.Item(i)
                        End If
                    Next
                    Rect = Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End If

        Return Nothing
    End Function
    Private Function Picture_Geo_ActiveComm(ByVal gr As Drawing.Graphics) As Integer
        If realPnt Is Nothing Then Return -1
    End Function
    Private Function Picture_Project_ActiveObject() As Boolean

        If ActiveTrassa Is Nothing Then Return False
        If ActiveTrassa.Trubs Is Nothing Then Return False

        ' The previous pipe selection is cleared first, so a miss leaves nothing selected and the
        ' function returns its default False.
        ActiveTrassa.SelectIndexPrTruba = -1
        SelectPrObject = Nothing
        Coltrb1 = Nothing
        Coltrb2 = Nothing
        ' The 60-pixel strip at the left edge of the screen never selects anything.
        If PntMouse.X <= 60 Then Return False

        Dim trbs As Communics = ActiveTrassa.Trubs
        For ii As Integer = 0 To trbs.Count - 1
            ' The first hit wins; CanSelectTruba_ also stores the axis height under the pointer in
            ' CurrentProjectH.
            If Picture_Project_CanSelectTruba_(trbs(ii), CurrentProjectH) Then
                ' cols(ii) is the well at the pipe's start and cols(ii+1) the one at its end; a
                ' visible well under the pointer takes precedence over the pipe.
                Dim col As Communic = ActiveTrassa.cols(ii)
                Dim col2 As Communic
                If trbs(ii).LColVis AndAlso Not col Is Nothing AndAlso Picture_Project_CanSelectColodec(col, CurrentProjectH) Then
                    ActiveTrassa.cols(ii).Selected = True
                    CanSelectPrObj = True
                    Picture_Project_GetTrubsWithColod(col, Coltrb1, Coltrb2)
                    Return True
                Else
                    ' Reached when the start well is hidden, absent or not under the pointer.
                    col2 = ActiveTrassa.cols(ii + 1)
                    If trbs(ii).RColVis AndAlso Not col2 Is Nothing AndAlso Picture_Project_CanSelectColodec(col2, CurrentProjectH) Then
                        ActiveTrassa.cols(ii + 1).Selected = True
                        CanSelectPrObj = True
                        Picture_Project_GetTrubsWithColod(col2, Coltrb1, Coltrb2)
                        Return True
                    End If
                End If
                ' No well was hit, so the pipe itself becomes the selected object.
                CanSelectPrObj = True
                ActiveTrassa.SelectIndexPrTruba = ii
                SelectPrObject = trbs(ii)
                Return True
            End If

        Next
        trbs = Nothing

    End Function
    Private Function GetCurrentIndexTrub() As Integer
        Dim ms_x As Double
        Try
            ' Returns the index of the first pipe whose x span contains realPnt.x, ignoring
            ' height. Returns -1 in the left 60-pixel strip, on no match or on any error.
            If PntMouse.X > 60 Then
                Dim trbs As Communics = ActiveTrassa.Trubs
                ms_x = ActiveTrassa.ms.x

                For i As Integer = 0 To trbs.Count - 1
                    If realPnt.x > trbs(i).AXE.x * ms_x _
                   And realPnt.x < trbs(i).AXE.base.x * ms_x Then

                        Return i

                    End If
                Next
                trbs = Nothing
            End If
            Return -1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' False only when both x values lie past the same side of the visible width WH.X, such as -5
    ''' and -1. A segment from -5 to 10 crosses the edge and still counts as drawable.
    ''' </summary>
    Private Function _CanDrawX(ByVal ox1 As Double, ByVal ox2 As Double) As Boolean
        _CanDrawX = _
            Not ((ox1 < 0 And ox2 < 0) Or _
            (ox1 > WH.X And ox2 > WH.X))
    End Function

End Class
