' Maps a diameter, first passed through InnerColDia, to fixed mark strings for three product kinds
' and to a width-height pair for one of them, with an empty string or a zero point when the
' diameter has no entry. It also splits a working height into counts of 900, 600 and 300 rings,
' and StdH turns such a count array back into a total height. The selectors share no state and can
' be called in any order.
Imports psm_ac.psm_ac_Global

Imports obmevel.psm_knl
Imports milania
Imports psm_dc
Imports obmevel.psm_intf
Imports obmevel.milaniat
Imports obmevel.psm_atm
Imports psm_proj

Imports System.Math
Imports psm_tec
Imports obmevel

Imports system_library


Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Namespace PanelCommands
Partial Public Class Commander
    Partial Public Class AUTO_PODBOR_COL
        ''' <summary>
        ''' Only 1000, 1500 and 2000 have a mark here, so 1200 returns an empty string, while the
        ''' ring, bottom and outline selectors below do cover 1200.
        ''' </summary>
        Public Shared Function Select_Marka_PP(ByVal cDia As Integer) As String
            cDia = InnerColDia(cDia)

            If cDia = 1000 Then
                Return "1ПП10-2"
            ElseIf cDia = 1500 Then
                Return "1ПП15-2"
            ElseIf cDia = 2000 Then
                Return "1ПП20-2"
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Covers 1000, 1200, 1500 and 2000 after InnerColDia. Any other value returns an empty
        ''' string.
        ''' </summary>
        Public Shared Function Select_Marka_RING(ByVal CDia As Integer) As String
            CDia = InnerColDia(CDia)

            If CDia = 1000 Then
                Return "КC-10"
            ElseIf CDia = 1200 Then
                Return "КC-12"
            ElseIf CDia = 1500 Then
                Return "КC-15"
            ElseIf CDia = 2000 Then
                Return "КC-20"
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Unmatched diameters drop out of the empty Else branch to the final empty-string return.
        ''' </summary>
        Public Shared Function Select_Marka_DNO(ByVal CDia As Integer) As String
            CDia = InnerColDia(CDia)

            If CDia = 1000 Then
                Return "ПН-10"
            ElseIf CDia = 1200 Then
                Return "ПН-12"
            ElseIf CDia = 1500 Then
                Return "ПН-15"
            ElseIf CDia = 2000 Then
                Return "ПН-20"
            Else
            End If

            Return ""
        End Function
        ''' <summary>
        ''' Returns a System.Drawing.Point used as an X and Y size pair; 1500 gives (1680, 150).
        ''' Unmatched diameters give (0, 0).
        ''' </summary>
        Public Shared Function Select_Gabarit_PP(ByVal CDia As Integer) As System.Drawing.Point
            CDia = InnerColDia(CDia)


            If CDia = 1000 Then
                Return New System.Drawing.Point(1160 + 0, 150 + 0)
            ElseIf CDia = 1200 Then
                Return New System.Drawing.Point(1360 + 0, 150 + 0)
            ElseIf CDia = 1500 Then
                Return New System.Drawing.Point(1680 + 0, 150 + 0)
            ElseIf CDia = 2000 Then
                Return New System.Drawing.Point(2200 + 0, 160 + 0)
            Else
                Return New System.Drawing.Point(0, 0)
            End If
        End Function
        ''' <summary>
        ''' Weights k positionally by 900, 600 and 300. For example, {1, 2, 0} gives 900 + 1200 =
        ''' 2100. An array longer than three elements runs past H and throws, and a shorter one
        ''' simply sums fewer terms.
        ''' </summary>
        Public Shared Function StdH(ByVal k() As Integer) As Integer
            Dim H() As Integer = {900, 600, 300}
            Dim x As Integer = 0

            For i = 0 To k.Length - 1
                x = x + k(i) * H(i)
            Next i

            Return x
        End Function
        Public Shared Function COLODEC_RING_AUTO_CALC_900_600_300(ByVal hWork As Integer) As Integer()
            ' VB's / is floating division, so 1000 / 300 = 3.33 truncates to 3, and cr = 4 gives
            ' {0, 2, 0}. An exact multiple still adds one step: 900 gives cr = 4.
            Dim cr As Integer = Truncate(hWork / 300) + 1

            ' Each branch's counts total cr × 300. Examples are cr = 7, where 900 + 2 × 600 =
            ' 2100, and cr = 29, where 9 × 900 + 600 = 8700. The table favours 900 rings, uses at
            ' most two 600 rings, and uses a 300 ring only when cr = 1.
            If cr = 1 Then
                Return New Integer() {0, 0, 1}
            ElseIf cr = 2 Then
                Return New Integer() {0, 1, 0}
            ElseIf cr = 3 Then
                Return New Integer() {1, 0, 0}
            ElseIf cr = 4 Then
                Return New Integer() {0, 2, 0}
            ElseIf cr = 5 Then
                Return New Integer() {1, 1, 0}
            ElseIf cr = 6 Then
                Return New Integer() {2, 0, 0}
            ElseIf cr = 7 Then
                Return New Integer() {1, 2, 0}
            ElseIf cr = 8 Then
                Return New Integer() {2, 1, 0}
            ElseIf cr = 9 Then
                Return New Integer() {3, 0, 0}
            ElseIf cr = 10 Then
                Return New Integer() {2, 2, 0}
            ElseIf cr = 11 Then
                Return New Integer() {3, 1, 0}
            ElseIf cr = 12 Then
                Return New Integer() {4, 0, 0}
            ElseIf cr = 13 Then
                Return New Integer() {3, 2, 0}
            ElseIf cr = 14 Then
                Return New Integer() {4, 1, 0}
            ElseIf cr = 15 Then
                Return New Integer() {5, 0, 0}
            ElseIf cr = 16 Then
                Return New Integer() {4, 2, 0}
            ElseIf cr = 17 Then
                Return New Integer() {5, 1, 0}
            ElseIf cr = 18 Then
                Return New Integer() {6, 0, 0}
            ElseIf cr = 19 Then
                Return New Integer() {5, 2, 0}
            ElseIf cr = 20 Then
                Return New Integer() {6, 1, 0}
            ElseIf cr = 21 Then
                Return New Integer() {7, 0, 0}
            ElseIf cr = 22 Then
                Return New Integer() {6, 2, 0}
            ElseIf cr = 23 Then
                Return New Integer() {7, 1, 0}
            ElseIf cr = 24 Then
                Return New Integer() {8, 0, 0}
            ElseIf cr = 25 Then
                Return New Integer() {7, 2, 0}
            ElseIf cr = 26 Then
                Return New Integer() {8, 1, 0}
            ElseIf cr = 27 Then
                Return New Integer() {9, 0, 0}
            ElseIf cr = 28 Then
                Return New Integer() {8, 2, 0}
            ElseIf cr = 29 Then
                Return New Integer() {9, 1, 0}

            End If

            ' Reached when cr is outside 1 to 29, which happens once hWork reaches 8700 or falls
            ' to -300 or below.
            Return New Integer() {0, 0, 0}
        End Function
    End Class

    ''' <summary>
    ''' Pairs a text string with a Teigha Line entity.
    ''' </summary>
    Public Structure LN_TEXT
        Public txt As String
        Public Ln As Teigha.DatabaseServices.Line
    End Structure
End Class
End Namespace
