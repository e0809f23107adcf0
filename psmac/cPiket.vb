Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel

''' <summary>
''' Profile geometry of the marks between a crossing and the pipes of a route.
''' </summary>
Public Class cPiket

    ''' <summary>
    ''' The shortest clearance in the profile between a crossing at plan distance x, its height
    ''' middle between hMin and hMax, spanning dW horizontally with radius rC, and the axes of the
    ''' segments of block, whose radius is rTrb. Returns the gap as a point on the segment's outside
    ''' with the point on the crossing's outside as base, in drawing units of the active route; harak
    ''' receives the nearest segment. Nothing when block is empty.
    ''' </summary>
    Public Shared Function Shorts_Perpendicular(ByVal block As List(Of Communic), ByVal x As Double, ByVal dW As Double, ByVal hMin As Double, ByVal hMax As Double,
                                                ByRef harak As Communic, ByRef exHandleVert As List(Of Autodesk.AutoCAD.DatabaseServices.Line), ByVal rC As Double, ByVal rTrb As Double) As piket
        Dim ms As piket = psm_Vars.ActiveTrassa.ms
        Dim cy As Double = (hMin + hMax) / 2
        Dim best As Double = Double.MaxValue
        Dim res As piket = Nothing
        For Each trb As Communic In block
            If trb.AXE.H1 Is Nothing OrElse trb.AXE.base.H1 Is Nothing Then Continue For
            Dim ax As Double = trb.AXE.x, ay As Double = trb.AXE.H1.H
            Dim bx As Double = trb.AXE.base.x, by As Double = trb.AXE.base.H1.H
            ' the crossing side nearest to the segment within its horizontal span
            Dim cx As Double = Math.Max(x - dW / 2, Math.Min(x + dW / 2, (ax + bx) / 2))
            Dim dx As Double = bx - ax, dy As Double = by - ay
            Dim t As Double = If(dx = 0 And dy = 0, 0, Math.Max(0, Math.Min(1, ((cx - ax) * dx + (cy - ay) * dy) / (dx * dx + dy * dy))))
            Dim px As Double = ax + t * dx, py As Double = ay + t * dy
            Dim d As Double = Math.Sqrt((cx - px) ^ 2 + (cy - py) ^ 2)
            If d - rTrb - rC < best AndAlso d > rTrb + rC Then
                best = d - rTrb - rC
                harak = trb
                Dim ux As Double = (cx - px) / d, uy As Double = (cy - py) / d
                res = New piket((px + ux * rTrb) * ms.x, (py + uy * rTrb) * ms.y)
                res.Add(New piket((cx - ux * rC) * ms.x, (cy - uy * rC) * ms.y))
            End If
        Next
        Return res
    End Function

End Class
