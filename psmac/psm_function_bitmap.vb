' Reads a bitmap file and turns its black pixels into AutoCAD geometry. LOAD_FILE opens the image
' and hands it to ScanLine, which copies every opaque-black pixel into a 2001×2001 Color grid.
' ScanLine then calls acadnet_add_SQRT for each black cell, flipping Y so the image's top row
' lands highest in the drawing. The other routines work on the same kind of grid or bitmap:
' tracers whiten visited pixels so they are not entered twice, a neighbour count picks out pixels
' surrounded by black, and a ray analyser finds straight black runs through a start point.
Imports System.Drawing
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_atm.psm_atm_bas.atm_bas
Imports milania.acad_Loaders
Imports milania.psm_function_functions

Module psm_function_bitmap
    ''' <summary>
    ''' WT and BK are declared without As, so both are Object, and every comparison casts them with
    ''' CType(..., Color). BK is opaque black and is the only colour the tests treat as ink.
    ''' </summary>
    Public WT = Color.FromArgb(255, 255, 255)
    Public BK = Color.FromArgb(255, 0, 0, 0)
    Public Sub LOAD_FILE(ByVal FN As String)
        ' Any failure while opening or scanning the file is shown in a message box instead of
        ' being thrown. Using disposes the bitmap once ScanLine returns.
        Try
            Using Bit As Bitmap = New Bitmap(FN)

                Call ScanLine(Bit)
            End Using
        Catch ex As Exception
            MsgBox("Ошибка при загрузке файла " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Counts the black cells among the eight neighbours of (x, y) and returns True when at least
    ''' one is black. Neighbours outside the grid count as not black, because IsColor catches the
    ''' index error.
    ''' </summary>
    Private Function isRoundColor(ByVal c(,) As Color, ByVal x As Integer, ByVal y As Integer) As Boolean

        Dim res = 0
        For ix = x - 1 To x + 1
            For iy = y - 1 To y + 1
                If ix = x And iy = y Then Continue For
                If IsColor(c, ix, iy) Then
                    res += 1
                End If

            Next

        Next
        Return res > 0
    End Function

    Private Sub FindPnt4(ByRef c(,) As Color, ByVal x As Integer, ByVal y As Integer, ByVal MaxY As Integer, ByRef min As piket, ByRef max As piket)
        'функция пытается найти последовательное расширение по всем направлениям от исходной точки. в каждой итерации цикла условия на расширение сравниваются
        c(x, y) = WT '  защита от повторного прохода
        ' min and max are widened in place, so after the recursion they bound every pixel reached
        ' from the start point.
        min.x = Math.Min(min.x, x)
        max.x = Math.Max(max.x, x)
        min.y = Math.Min(min.y, y)
        max.y = Math.Max(max.y, y)

        For ix = x - 1 To x + 1
            For iy = y - 1 To y + 1
                ' And binds tighter than Or, so this skips the centre and the four diagonals. Only
                ' the left, right, up and down neighbours are followed.
                If ix = x And iy = y Or ix = x - 1 And iy = y - 1 Or ix = x - 1 And iy = y + 1 Or ix = x + 1 And iy = y - 1 Or ix = x + 1 And iy = y + 1 Then Continue For
                If IsColor(c, ix, iy) Then
                    min.x = Math.Min(min.x, ix)
                    max.x = Math.Max(max.x, ix)
                    min.y = Math.Min(min.y, iy)
                    max.y = Math.Max(max.y, iy)

                    ' The current pixel is already white, so a neighbour with no black around it
                    ' is an isolated dot. Such a dot is whitened and dropped instead of being
                    ' traced.
                    If Not isRoundColor(c, ix, iy) Then
                        'нет квадратного расширения
                        c(ix, iy) = WT
                    Else
                        ' The pixel becomes a point at its cell centre with Y flipped. For ix =
                        ' 10, iy = 3 and MaxY = 2000, the ellipse is centred at (10.5, 1997.5).
                        Dim tp As piket = New piket(ix + 0.5, (MaxY - iy) + 0.5, Nothing, Nothing, Nothing, Nothing, "", False)
                        acadnet_add_Ellipse(tp, 0.5, 5, "", 1, "", "0", 0, 0)
                        'основной код
                        FindPnt4(c, ix, iy, MaxY, min, max)
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Unlike FindPnt4, this tracer follows all eight neighbours, diagonals included. At each
    ''' traced pixel it also calls acadnet_add_SQRT at the cell corner (ix, MaxY - iy).
    ''' </summary>
    Private Sub FindPnt(ByRef c(,) As Color, ByVal x As Integer, ByVal y As Integer, ByVal MaxY As Integer)
        'функция пытается найти последовательное расширение по всем направлениям от исходной точки. рекурсивно запускает сама себя при обнаружении нового расширения
        c(x, y) = WT
        For ix = x - 1 To x + 1
            For iy = y - 1 To y + 1
                If ix = x And iy = y Then Continue For
                If IsColor(c, ix, iy) Then

                    If Not isRoundColor(c, ix, iy) Then
                        'нет квадратного расширения
                        c(ix, iy) = WT
                    Else
                        Dim tp As piket = New piket(ix + 0.5, (MaxY - iy) + 0.5, Nothing, Nothing, Nothing, Nothing, "", False)
                        acadnet_add_Ellipse(tp, 0.5, 5, "", 1, "", "0", 0, 0)
                        'основной код
                        acadnet_add_SQRT(New piket(ix, MaxY - iy, Nothing, Nothing, Nothing, Nothing, "", False), 0, 1)
                        FindPnt(c, ix, iy, MaxY)

                    End If
                End If
            Next
        Next
    End Sub
    Private Sub ScanLine(ByVal bit As Bitmap)
        ' These are upper bounds, not sizes, so the grid holds indices 0 to 2000 in each
        ' direction. Larger images are cut off. Cells outside a smaller image keep the default
        ' Color, which never equals BK.
        Dim maxX = 2000
        Dim maxY = 2000
        Dim c(,) As Color
        ' ReDim Preserve on an unallocated array simply allocates it.
        ReDim Preserve c(maxX, maxY)
        For X = 0 To UBound(c, 1)
            For Y = 0 To UBound(c, 2)
                ' The size checks come first with AndAlso, so GetPixel is called only inside the
                ' image.
                If X < bit.Width AndAlso Y < bit.Height AndAlso CType(BK, Color) = bit.GetPixel(X, Y) Then
                    c(X, Y) = BK
                End If
            Next
        Next

        For X = 0 To UBound(c, 1)
            For Y = 0 To UBound(c, 2)
                If c(X, Y) = CType(BK, Color) Then
                    ' Y is flipped against the grid's upper bound, so image row 0 is drawn at y =
                    ' 2000 and row 2000 at y = 0.
                    acadnet_add_SQRT(New piket(X, UBound(c, 2) - Y, Nothing, Nothing, Nothing, Nothing, "", False), 0, 1)


                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns True only when both points lie inside the grid. The upper test is strict, so the
    ''' last index in each direction counts as outside.
    ''' </summary>
    Private Function isP(ByVal c(,) As Color, ByVal p1 As piket, ByVal p2 As piket) As Boolean
        Dim MaxS() As Integer = {UBound(c, 1), UBound(c, 2)}
        Return p1.x >= 0 And p1.y >= 0 And p1.x < MaxS(0) And p1.y < MaxS(1) And p2.x >= 0 And p2.y >= 0 And p2.x < MaxS(0) And p2.y < MaxS(1)
    End Function

    ''' <summary>
    ''' Counts the black pixels in the 3×3 block around (x, y), centre included. When at least 8 of
    ''' the 9 are black, it marks the point with a small ellipse, flipping Y against SY.
    ''' </summary>
    Private Sub Find_control_Point(ByVal bit As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal SY As Integer)
        Dim k As Integer = 0
        For ix = x - 1 To x + 1
            For iy = y - 1 To y + 1
                IsColor(bit, ix, iy, k)

            Next
        Next
        If k >= 8 Then
            Dim tp As piket = New piket(x, SY - y, Nothing, Nothing, Nothing, Nothing, "", False)
            acadnet_add_Ellipse(tp, 0.5, 1, "", 1, "", "0", 0, 0)
        End If

    End Sub
    ''' <summary>
    ''' This bitmap variant adds one to k for each black hit, so callers can tally over a block.
    ''' Coordinates that GetPixel rejects return False instead of throwing.
    ''' </summary>
    Private Function IsColor(ByVal bit As Bitmap, ByVal x As Integer, ByVal y As Integer, ByRef k As Integer) As Boolean
        Try

            If bit.GetPixel(x, y) = CType(BK, Color) Then

                k += 1
                Return True
            End If

            Return False

        Catch ex As Exception

            Return False
        End Try

    End Function

    Private Function IsColor(ByVal c(,) As Color, ByVal x As Integer, ByVal y As Integer) As Boolean
        Try

            Return c(x, y) = CType(BK, Color)

        Catch ex As Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' For each integer angle i from 0 to 360, passed directly to Math.Cos and Math.Sin, it steps j
    ''' pixels outward from pStart in both opposite directions. R counts the in-range steps where
    ''' both sides are black, and the first in-range step where either side is not black ends that
    ''' ray. If R reached minR, the forward-side pixels are whitened and a line is drawn from pStart
    ''' to P1, the point where the run stopped.
    ''' </summary>
    Private Sub Line_Analizalor(ByRef c(,) As Color, ByVal pStart As System.Drawing.Point, ByVal minR As Integer, ByVal maxR As Integer)
        Dim R As Integer = 0
        Dim P As piket = New piket(pStart.X, pStart.Y, Nothing, Nothing, Nothing, Nothing, "", False)
        For i = 0 To 360
            R = 0
            For j = 0 To maxR
                Dim P1 As piket = New piket(CDbl(pStart.X) + j * Math.Cos(i), pStart.Y + j * Math.Sin(i), Nothing, Nothing, Nothing, Nothing, "", False)
                Dim P2 As piket = New piket(CDbl(pStart.X) - j * Math.Cos(i), pStart.Y - j * Math.Sin(i), Nothing, Nothing, Nothing, Nothing, "", False)
                ' The Double coordinates are converted to integer pixel indices for the grid
                ' lookups.
                Dim tp1 As Drawing.Point = New Drawing.Point(P1.x, P1.y)
                Dim tp2 As Drawing.Point = New Drawing.Point(P2.x, P2.y)
                ' Steps whose points fall outside the grid are skipped without ending the ray or
                ' changing R.
                If isP(c, P1, P2) Then
                    Dim B1 = c(tp1.X, tp1.Y) <> CType(BK, Color)
                    Dim B2 = c(tp2.X, tp2.Y) <> CType(BK, Color)
                    If Not B1 AndAlso Not B2 Then
                        R += 1
                        Continue For
                    End If
                    If R >= minR Then
                        ' Whitening the run keeps later rays from finding the same line again.
                        ' Only offsets 1 to R-1 on the forward side are cleared, and the start
                        ' pixel is left unchanged.
                        For J1 = 1 To R - 1
                            Dim ER As piket = New piket(CInt(pStart.X + J1 * Math.Cos(i)), CInt(pStart.Y + J1 * Math.Sin(i)), Nothing, Nothing, Nothing, Nothing, "", False)
                            c(CInt(ER.x), CInt(ER.y)) = WT
                        Next
                        acadnet_add_Line(P, P1, 1, -1, "0", "", Nothing, "")
                    End If
                    Exit For

                End If
            Next
        Next
    End Sub

End Module
