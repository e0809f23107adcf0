' Describes a drawing sheet by format and orientation, and draws its outer frame plus a fixed-size
' stamp box onto a Graphics surface. draw takes the sheet size from FORMAT_SIZE, scales it by m
' and offsets it by pos, so format and orient must be set before drawing.
Imports obmevel.psm_knl.psm_Kernel
Namespace psm_Kernel
<Serializable()>
Public Class ESKD_STAMP

    Public Sub draw(ByVal pos As piket)

    End Sub
    '-----------------------------------------------------
End Class

<Serializable()>
Public Class ESKD_LIST
    Public Property stamp As New ESKD_STAMP
    Public Property format As New psm_constants.FORMATS
    Public Property orient As psm_constants.ORIENT
    '-----------------------------------------------------
    Public Sub New()

    End Sub
    Public Sub New(ByVal f As psm_constants.FORMATS, ByVal o As psm_constants.ORIENT, ByVal stmp As ESKD_STAMP)
        format = f
        orient = o
        stamp = stmp
    End Sub
    '-----------------------------------------------------
    Public Sub draw(ByVal pos As piket, ByRef gr As Graphics, ByVal m As Double)
        Try
            Dim f_s As piket = FORMAT_SIZE()

            Using p As New Pen(Brushes.Black, 2)
            gr.DrawRectangle(p, New Rectangle(pos.x, pos.y, f_s.x * m, f_s.y * m))
            ' The box is 185 by 55 units, aligned to the sheet's right and bottom edges: for a 297
            ' by 210 sheet at m = 1 it starts at pos plus (112, 155).
            gr.DrawRectangle(p, New Rectangle(pos.x + (f_s.x - 185) * m, pos.y + (f_s.y - 55) * m, 185 * m, 55 * m))
            End Using
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------
    Public Function FORMAT_SIZE() As piket
        ' Any format not matched below keeps 297 by 210. KNIGA then swaps the two sides, so A3 in
        ' KNIGA returns x = 297, y = 420.
        Dim f_size As New piket(297, 210)
        If format = psm_constants.FORMATS.A3 Then
            f_size = New piket(420, 297)
        ElseIf format = psm_constants.FORMATS.A2 Then
            f_size = New piket(594, 420)
        ElseIf format = psm_constants.FORMATS.A1 Then
            f_size = New piket(840, 594)
        ElseIf format = psm_constants.FORMATS.A0 Then
            f_size = New piket(1189, 840)
        End If
        If orient = psm_constants.ORIENT.KNIGA Then
            f_size = New piket(f_size.y, f_size.x)
        End If
        Return f_size
    End Function
    '-----------------------------------------------------
End Class
End Namespace
