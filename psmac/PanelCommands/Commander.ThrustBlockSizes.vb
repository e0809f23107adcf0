' Holds two fixed lookup tables, a routine that works out a half-angle for comm_make_upor, and a
' polyline resampler. Both tables are keyed on a diameter of exactly 300 to 800 in steps of 100,
' plus an angle, and _upor_select_Box also takes a height-like band. When no row matches, each
' table returns a fixed default instead of raising, so a bad key never surfaces as an error.
' comm_sborka_upor relies on SborkaToUgol2 to fill its two angle integers before it picks a
' branch, so that call has to come first. The resampler returns a new polyline that is not added
' to any drawing database.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports psm_knl_net.acad_geom
Imports psm_knl_net.dwg
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Windows.Forms

Imports psm_dc_net.General
Imports psm_dc_net.ConnectorItemModule
Imports psm_dc_net.z_JoinsModule
Imports psm_dc_net.tComplexCalc


Imports psm_dc_net.MetalworkEnvModule

Imports psm_atm.AtmModule


Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Returns three sizes packed as the X, Y and Z of a Point3d from a fixed table. hi picks one
    ''' of six bands (up to 1, 1.5, 2, 3, 4, and above 4), and U picks one of five (up to 15, 30,
    ''' 45, 60, 90), with each upper bound inclusive. dia must equal one of the six listed diameters
    ''' exactly. Example: hi 1.2, U 30 and dia 500 fall in the second hi band and the second U band,
    ''' so the result is (27, 113, 226).
    ''' </summary>
    Function _upor_select_Box(ByVal hi As Double, ByVal dia As Integer, ByVal U As Integer) As Point3d
        ' These three locals serve only as the default triple at the end. They equal the entry for
        ' hi up to 1, U up to 15 and dia 300, so a caller cannot tell a default from that real
        ' entry.
        Dim st As Double = 20
        Dim L As Double = 49
        Dim xL As Double = 97

        ' Bands are tested from the lowest upward, so a boundary value such as hi = 1 or 1.5
        ' belongs to the lower band. Zero and negative hi also land here. A NaN hi fails every
        ' comparison and ends at the default.
        If hi <= 1 Then
            ' U has no lower bound, so zero or negative angles use this first row. U above 90
            ' matches no band under any hi and falls through to the default.
            If U <= 15 Then
                ' dia is compared for equality, not by range. An in-between value such as 450
                ' matches nothing, leaves through End If and reaches the default rather than the
                ' nearest row.
                If dia = 300 Then
                    Return New Point3d(st, L, xL)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 76, 152)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 86, 172)
                ElseIf dia = 600 Then
                    ' The 600 and 700 rows agree in most cells but not all. For example, hi above
                    ' 1.5 up to 2 with U above 45 up to 60 gives Z 299 for 600 and 358 for 700, so
                    ' each cell must be edited on its own.
                    Return New Point3d(32, 101, 202)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 101, 202)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 105, 211)
                End If
            ElseIf U > 15 And U <= 30 Then
                If dia = 300 Then
                    Return New Point3d(20, 68, 143)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 107, 213)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 121, 242)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 178, 237)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 178, 237)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 182, 242)
                End If
            ElseIf U > 30 And U <= 45 Then
                If dia = 300 Then
                    Return New Point3d(26, 116, 163)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 165, 225)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 184, 252)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 256, 255)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 256, 255)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 261, 274)
                End If
            ElseIf U > 45 And U <= 60 Then
                If dia = 300 Then
                    Return New Point3d(26, 124, 143)
                ElseIf dia = 400 Then
                    Return New Point3d(36, 225, 220)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 252, 246)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 318, 256)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 318, 256)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 343, 261)
                End If
            ElseIf U > 60 And U <= 90 Then
                ' Columns are not monotonic in dia. In this row Y is 565 for dia 600 but 541 for
                ' dia 800, so no cell can be derived or interpolated from its neighbours.
                If dia = 300 Then
                    Return New Point3d(36, 200, 160)
                ElseIf dia = 400 Then
                    Return New Point3d(52, 230, 230)
                ElseIf dia = 500 Then
                    Return New Point3d(63, 424, 242)
                ElseIf dia = 600 Then
                    Return New Point3d(84, 565, 253)
                ElseIf dia = 700 Then
                    Return New Point3d(84, 565, 253)
                ElseIf dia = 800 Then
                    Return New Point3d(85, 541, 271)
                End If
            End If
        ElseIf hi > 1 And hi <= 1.5 Then
            If U <= 15 Then
                If dia = 300 Then
                    Return New Point3d(20, 50, 90)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 71, 141)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 80, 160)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 94, 189)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 94, 189)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 99, 197)
                End If
            ElseIf U > 15 And U <= 30 Then
                If dia = 300 Then
                    Return New Point3d(20, 71, 126)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 99, 199)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 113, 226)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 133, 266)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 133, 266)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 139, 278)
                End If
            ElseIf U > 30 And U <= 45 Then
                If dia = 300 Then
                    Return New Point3d(26, 102, 126)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 120, 240)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 136, 273)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 160, 321)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 160, 321)
                ElseIf dia = 800 Then
                    Return New Point3d(74, 167, 334)
                End If
            ElseIf U > 45 And U <= 60 Then
                If dia = 300 Then
                    Return New Point3d(26, 126, 124)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 137, 275)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 156, 312)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 224, 299)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 224, 299)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 234, 312)
                End If
            ElseIf U > 60 And U <= 90 Then
                If dia = 300 Then
                    Return New Point3d(39, 199, 126)
                ElseIf dia = 400 Then
                    Return New Point3d(43, 248, 230)
                ElseIf dia = 500 Then
                    Return New Point3d(55, 261, 261)
                ElseIf dia = 600 Then
                    Return New Point3d(63, 265, 357)
                ElseIf dia = 700 Then
                    Return New Point3d(63, 265, 357)
                ElseIf dia = 800 Then
                    Return New Point3d(82, 357, 285)
                End If
            End If
        ElseIf hi > 1.5 And hi <= 2 Then
            If U <= 15 Then
                If dia = 300 Then
                    Return New Point3d(20, 44, 86)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 68, 136)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 78, 156)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 92, 185)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 92, 185)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 97, 195)
                End If
            ElseIf U > 15 And U <= 30 Then
                If dia = 300 Then
                    Return New Point3d(20, 75, 120)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 96, 192)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 110, 219)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 130, 260)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 130, 260)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 137, 275)
                End If
            ElseIf U > 30 And U <= 45 Then
                If dia = 300 Then
                    Return New Point3d(26, 90, 180)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 117, 232)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 132, 265)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 157, 313)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 157, 313)
                ElseIf dia = 800 Then
                    Return New Point3d(74, 165, 330)
                End If
            ElseIf U > 45 And U <= 60 Then
                If dia = 300 Then
                    Return New Point3d(26, 128, 119)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 162, 216)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 185, 247)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 179, 299)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 179, 358)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 231, 308)
                End If
            ElseIf U > 60 And U <= 90 Then
                If dia = 300 Then
                    Return New Point3d(43, 197, 107)
                ElseIf dia = 400 Then
                    Return New Point3d(48, 248, 199)
                ElseIf dia = 500 Then
                    Return New Point3d(53, 253, 253)
                ElseIf dia = 600 Then
                    Return New Point3d(65, 300, 300)
                ElseIf dia = 700 Then
                    Return New Point3d(65, 300, 300)
                ElseIf dia = 800 Then
                    Return New Point3d(82, 353, 282)
                End If
            End If
        ElseIf hi > 2 And hi <= 3 Then
            If U <= 15 Then
                If dia = 300 Then
                    Return New Point3d(20, 43, 87)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 68, 137)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 78, 157)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 93, 186)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 93, 186)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 98, 197)
                End If
            ElseIf U > 15 And U <= 30 Then
                If dia = 300 Then
                    Return New Point3d(20, 75, 120)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 96, 193)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 110, 221)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 131, 262)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 131, 262)
                ElseIf dia = 800 Then
                    Return New Point3d(46, 156, 311)
                End If
            ElseIf U > 30 And U <= 45 Then
                If dia = 300 Then
                    Return New Point3d(26, 106, 120)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 117, 232)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 134, 267)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 158, 317)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 158, 317)
                ElseIf dia = 800 Then
                    Return New Point3d(74, 168, 335)
                End If
            ElseIf U > 45 And U <= 60 Then
                If dia = 300 Then
                    Return New Point3d(28, 121, 128)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 164, 218)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 185, 247)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 161, 362)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 161, 362)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 235, 313)
                End If
            ElseIf U > 60 And U <= 90 Then
                If dia = 300 Then
                    Return New Point3d(43, 193, 107)
                ElseIf dia = 400 Then
                    Return New Point3d(48, 248, 197)
                ElseIf dia = 500 Then
                    Return New Point3d(53, 253, 199)
                ElseIf dia = 600 Then
                    Return New Point3d(65, 300, 253)
                ElseIf dia = 700 Then
                    Return New Point3d(65, 300, 300)
                ElseIf dia = 800 Then
                    Return New Point3d(82, 353, 287)
                End If
            End If
        ElseIf hi > 3 And hi <= 4 Then
            ' The band above 3 up to 4 and the band above 4 are nearly identical but differ in a
            ' few cells. For example, U above 30 up to 45 with dia 400 gives Y 119 here and 117 in
            ' the last band, so keep them as separate tables.
            If U <= 15 Then
                If dia = 300 Then
                    Return New Point3d(20, 43, 87)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 68, 137)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 78, 157)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 93, 186)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 93, 186)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 98, 197)
                End If
            ElseIf U > 15 And U <= 30 Then
                If dia = 300 Then
                    Return New Point3d(20, 75, 121)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 96, 193)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 110, 221)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 131, 262)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 131, 262)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 138, 277)
                End If
            ElseIf U > 30 And U <= 45 Then
                If dia = 300 Then
                    Return New Point3d(26, 96, 121)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 119, 234)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 134, 267)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 158, 317)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 158, 317)
                ElseIf dia = 800 Then
                    Return New Point3d(74, 168, 335)
                End If
            ElseIf U > 45 And U <= 60 Then
                If dia = 300 Then
                    Return New Point3d(28, 121, 120)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 163, 218)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 189, 247)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 161, 362)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 161, 362)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 235, 313)
                End If
            ElseIf U > 60 And U <= 90 Then
                If dia = 300 Then
                    Return New Point3d(43, 188, 108)
                ElseIf dia = 400 Then
                    Return New Point3d(48, 248, 199)
                ElseIf dia = 500 Then
                    Return New Point3d(53, 256, 199)
                ElseIf dia = 600 Then
                    Return New Point3d(63, 304, 256)
                ElseIf dia = 700 Then
                    Return New Point3d(63, 304, 304)
                ElseIf dia = 800 Then
                    Return New Point3d(82, 359, 287)
                End If
            End If
        ElseIf hi > 4 Then
            ' This band has no upper bound, so every larger hi, including positive infinity, uses
            ' it.
            If U <= 15 Then
                If dia = 300 Then
                    Return New Point3d(20, 43, 87)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 68, 137)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 78, 157)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 93, 186)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 93, 186)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 98, 197)
                End If
            ElseIf U > 15 And U <= 30 Then
                If dia = 300 Then
                    Return New Point3d(20, 75, 121)
                ElseIf dia = 400 Then
                    Return New Point3d(21, 96, 193)
                ElseIf dia = 500 Then
                    Return New Point3d(27, 110, 221)
                ElseIf dia = 600 Then
                    Return New Point3d(32, 131, 262)
                ElseIf dia = 700 Then
                    Return New Point3d(32, 131, 262)
                ElseIf dia = 800 Then
                    Return New Point3d(41, 138, 277)
                End If
            ElseIf U > 30 And U <= 45 Then
                If dia = 300 Then
                    Return New Point3d(26, 96, 121)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 117, 234)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 134, 267)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 158, 317)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 158, 317)
                ElseIf dia = 800 Then
                    Return New Point3d(74, 168, 335)
                End If
            ElseIf U > 45 And U <= 60 Then
                If dia = 300 Then
                    Return New Point3d(28, 121, 120)
                ElseIf dia = 400 Then
                    Return New Point3d(34, 163, 218)
                ElseIf dia = 500 Then
                    Return New Point3d(42, 189, 247)
                ElseIf dia = 600 Then
                    Return New Point3d(50, 161, 362)
                ElseIf dia = 700 Then
                    Return New Point3d(50, 161, 362)
                ElseIf dia = 800 Then
                    Return New Point3d(66, 235, 313)
                End If
            ElseIf U > 60 And U <= 90 Then
                If dia = 300 Then
                    Return New Point3d(43, 188, 108)
                ElseIf dia = 400 Then
                    Return New Point3d(48, 248, 199)
                ElseIf dia = 500 Then
                    Return New Point3d(53, 256, 199)
                ElseIf dia = 600 Then
                    Return New Point3d(63, 304, 256)
                ElseIf dia = 700 Then
                    Return New Point3d(63, 304, 304)
                ElseIf dia = 800 Then
                    Return New Point3d(82, 359, 287)
                End If
            End If
        End If

        ' Reached when hi is NaN, when U exceeds 90, or when dia is not one of the six listed
        ' values. Every matching cell returns before this point.
        Return New Point3d(st, L, xL)
    End Function
    ''' <summary>
    ''' Returns one integer from a table keyed on the standard angle and dia. The value is boxed as
    ''' Object, so callers must convert it before doing arithmetic. Example: ugolStd 45 with dia 600
    ''' returns 92. In every angle row the dia 500 value is below the dia 400 value, so the table
    ''' cannot be interpolated.
    ''' </summary>
    Function _upor_select_alpha(ByVal dia As Integer, ByVal ugolStd As Integer) As Object
        ' Angles 10 and 15 share one row. Only the exact values 10, 15, 30, 45, 60 and 90 are
        ' recognised; unlike the box lookup there is no banding.
        If ugolStd = 10 Or ugolStd = 15 Then
            If dia = 300 Then
                Return 25
            ElseIf dia = 400 Then
                Return 27
            ElseIf dia = 500 Then
                Return 25
            ElseIf dia = 600 Then
                Return 29
            ElseIf dia = 700 Then
                Return 33
            ElseIf dia = 800 Then
                Return 37
            End If
        ElseIf ugolStd = 30 Then
            If dia = 300 Then
                Return 44
            ElseIf dia = 400 Then
                Return 54
            ElseIf dia = 500 Then
                Return 52
            ElseIf dia = 600 Then
                Return 60
            ElseIf dia = 700 Then
                Return 68
            ElseIf dia = 800 Then
                Return 76
            End If
        ElseIf ugolStd = 45 Then
            If dia = 300 Then
                Return 67
            ElseIf dia = 400 Then
                Return 84
            ElseIf dia = 500 Then
                Return 80
            ElseIf dia = 600 Then
                Return 92
            ElseIf dia = 700 Then
                Return 104
            ElseIf dia = 800 Then
                Return 117
            End If
        ElseIf ugolStd = 60 Then
            If dia = 300 Then
                Return 94
            ElseIf dia = 400 Then
                Return 117
            ElseIf dia = 500 Then
                Return 111
            ElseIf dia = 600 Then
                Return 129
            ElseIf dia = 700 Then
                Return 145
            ElseIf dia = 800 Then
                Return 163
            End If
        ElseIf ugolStd = 90 Then
            If dia = 300 Then
                Return 163
            ElseIf dia = 400 Then
                Return 203
            ElseIf dia = 500 Then
                Return 193
            ElseIf dia = 600 Then
                Return 223
            ElseIf dia = 700 Then
                Return 252
            ElseIf dia = 800 Then
                Return 282
            End If
        End If
        ' Fallback for any unlisted angle. It is also reached when a listed angle comes with a dia
        ' outside the six values, because the inner If ends without returning. The value 25 also
        ' equals the 10/15 entries for dia 300 and 500.
        Return 25
    End Function
    ''' <summary>
    ''' Turns the assembly angle string into a half-angle and passes it to comm_make_upor. The body,
    ''' h, d, r, pl and sw go through unchanged, and pnt is given in both point positions of that
    ''' call.
    ''' </summary>
    Sub comm_sborka_upor(ByVal h As Double, ByVal d As Integer, ByVal ugolSborka As String, ByVal pnt As Point3d, ByVal r As Integer, ByVal pl As Polyline, ByVal sw As Integer, ByVal BodyOtvod As Solid3d, ByVal pInst As Point3d)
        Dim ugolStd As Integer
        Dim uSborka As Integer
        ' Must run first, because the tests below read only what it leaves in ugolStd and uSborka.
        ' Both start at zero, so if it writes neither, no branch runs and nothing is built.
        SborkaToUgol2(ugolSborka, ugolStd, uSborka)
        ' There are three outcomes: a standard angle alone, any non-zero uSborka whatever ugolStd
        ' holds, or both zero, which builds nothing.
        If ugolStd <> 0 And uSborka = 0 Then
            ' The / operator always yields a Double in Visual Basic, so an odd angle keeps its
            ' half. For example, ugolStd 45 gives alpha1 22.5, not 22.
            Dim alpha1 As Double = ugolStd / 2
            comm_make_upor(BodyOtvod, h, d, ugolStd, alpha1, pnt, r, pl, sw, pnt, uSborka)

        Else
            If uSborka <> 0 Then
                ' Halves the sum of both parts. ugolStd 30 with uSborka 15 gives 22.5, and when
                ' ugolStd is 0 the result is just uSborka / 2. uSborka is still passed separately
                ' as the last argument.
                Dim alpha1 As Double = (ugolStd + uSborka) / 2
                comm_make_upor(BodyOtvod, h, d, ugolStd, alpha1, pnt, r, pl, sw, pnt, uSborka)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds a polyline through points spaced equally by arc length along source. It places the
    ''' start vertex, then a point every Length / CountSigm, then optionally the last stored vertex.
    ''' Example: a 100-unit source with CountSigm 4 gives a step of 25 and points at 0, 25, 50, 75,
    ''' and also 100 if the lookup there succeeds. New vertices get zero bulge and width, so arcs in
    ''' source become straight chords.
    ''' </summary>
    Function acadnet_polyline_make_sigmentsPL(ByVal source As Polyline, ByVal add_last As Boolean, ByVal CountSigm As Integer) As Polyline

        ' res is a new object that belongs to no database. The caller owns it and must either
        ' append it to a drawing space or dispose it.
        Dim res As New Polyline
        ' This is Double division, so CountSigm 0 yields an infinite or NaN step rather than an
        ' error. Only a step of exactly zero is stopped by the check in the loop; any other step
        ' relies on the Catch to end sampling.
        Dim step_leng As Double = source.Length / CountSigm
        ' Starts one step in because the start vertex is added separately just below.
        Dim cur_leng As Double = step_leng

        ' Appending at NumberOfVertices always adds to the end. The first vertex of source is
        ' taken in 2D only.
        res.AddVertexAt(res.NumberOfVertices, source.GetPoint2dAt(0), 0.0#, 0.0#, 0.0#)
        ' The loop stops at once for a zero step. Otherwise it stops only when GetPointAtDist throws
        ' for a distance it cannot place on the curve, normally once cur_leng passes the end.
        While (True)
            If step_leng = 0 Then Exit While
            Try
                ' cur_leng grows by repeated addition, so floating-point rounding decides whether
                ' the final distance lands on Length or just past it. The last sampled point may
                ' or may not be the end of source.
                Dim test As Point3d = source.GetPointAtDist(cur_leng)
                ' The Z of the sampled point is dropped. The elevation and normal of res are not
                ' copied from source either.
                res.AddVertexAt(res.NumberOfVertices, New Point2d(test.X, test.Y), 0.0#, 0.0#, 0.0#)
                cur_leng += step_leng
            Catch ex As Exception
                ' Whatever this Catch receives ends sampling quietly, and no error reaches the
                ' caller.
                Exit While
            End Try
        End While

        ' The last stored vertex is appended even if the loop already placed a point at the end,
        ' so the final point can appear twice. With add_last False, the result can stop short of
        ' the end when rounding pushed the last distance past Length.
        If add_last Then res.AddVertexAt(res.NumberOfVertices, source.GetPoint2dAt(source.NumberOfVertices - 1), 0.0#, 0.0#, 0.0#)

        ' If source has a first vertex, the result always contains at least that start point, even
        ' when the loop added nothing.
        Return res
    End Function
End Class
End Namespace
