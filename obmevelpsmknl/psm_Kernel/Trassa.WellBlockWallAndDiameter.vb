' Draws a well's wall blocks beside a pipe on a profile and shrinks the well radii to fit the gaps
' left by neighbouring pipes. Both routines look up the pipe's neighbours through GetPrevTrb and
' GetNextTrb. The second routine may also turn off the pipe's well visibility flags and rewrite
' its stored well diameters.
Imports obmevel.psm_dc
Imports obmevel.psm_dc.DataClassVer01
Imports obmevel.psm_dc.DataClassVer02


Imports System.Drawing
Imports System
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Guid

Imports obmevel.psm_acad.psm_acad_Global
Imports obmevel.psm_knl.Microsoft.Win32


Namespace psm_Kernel
    Partial Public Class Trassa
        Inherits sys_filter_propertyBase

        Private Sub DRAW_FSB_STENKA_COLODEC(ByRef trb As Communic, NZ As Double, _
                                                 x1 As Double, _
                                                 x2 As Double, _
                                                 yt1 As Double, yt2 As Double, _
                                                 kx As Double, _
                                                 ByVal gr As Graphics)
            Dim yxx2 As Double = yt2
            ' When a neighbour is missing on either side, the wall runs to NZ at that end.
            If trb.GetNextTrb(1) Is Nothing Then
                yxx2 = NZ
            End If
            Dim yxx1 As Double = yt1
            If trb.GetPrevTrb(1) Is Nothing Then
                yxx1 = NZ
            End If
            ' Sorting the two ends makes the loop below always step upward from the lower value,
            ' whichever end is higher.
            Dim yx1 As Double = Math.Min(yxx1, yxx2)
            Dim yx2 As Double = Math.Max(yxx1, yxx2)
            Dim dlina As Double = yx2 - yx1
            If dlina >= 1 Then
                Dim h As Double = 0.15
                Dim hw As Double = 0.6
                ' The blocks are 0.6 tall. A span of 2.0 truncates to 3 blocks.
                Dim cnt% = Math.Truncate(dlina / hw)
                ' Blocks go just left of x1 when the start end is higher, otherwise just right of
                ' x2. The offset is the half-width h, and the position is scaled by kx.
                Dim blockX As Double = IIf(yxx1 > yxx2, (x1 - h) * kx, (x2 + h) * kx)
                Dim penBlock As New Pen(System.Drawing.Color.Black, 2)
                For i = 0 To cnt% - 1
                    Dim blockY As Double = yx1 + hw * CDbl(i)
                    If Not Fmain_ Is Nothing Then
                        Fmain_._DrawRect(New piket(blockX, blockY), New piket(h * 2, hw), 0, gr, penBlock)
                        ' The last block is drawn again with its height reaching yx2, which covers
                        ' the remainder. With a span of 2.0, the blocks start at 0, 0.6 and 1.2,
                        ' and the last one stretches to 0.8.
                        If i = cnt% - 1 Then
                            Fmain_._DrawRect(New piket(blockX, blockY), New piket(h * 2, yx2 - blockY), 0, gr, penBlock)
                        End If
                    End If
                Next
                penBlock.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' RL and RR are passed ByRef and clipped in place, and the caller sees the reduced radii.
        ''' </summary>
        Private Sub GetRealDiaColodec_(ByRef trb As Communic, ByRef RL As Double, ByRef RR As Double)
            Dim TheNextTrbL As Communic = trb.GetPrevTrb(1)
            Dim TheNextTrbR As Communic = trb.GetNextTrb(1)
            Dim BinderedR As Boolean = False
            Dim BinderedL As Boolean = False
            If TheNextTrbL IsNot Nothing Then
                Dim Slot As Double = TheNextTrbL.AXE.base.x - TheNextTrbL.AXE.x
                ' A radius wider than the neighbour's slot is cut to half the slot. A bound left
                ' side also hides the right well when there is a next pipe.
                If (RL > Slot) Then
                    trb.LColVis = False
                    If TheNextTrbR IsNot Nothing Then trb.RColVis = False
                    BinderedL = True
                    RL = Slot / 2
                End If
            End If
            If TheNextTrbR IsNot Nothing Then
                Dim Slot As Double = TheNextTrbR.AXE.base.x - TheNextTrbR.AXE.x
                If (RR > Slot) Then
                    trb.RColVis = False
                    RR = Slot / 2
                    BinderedR = True
                End If
            End If
            ' Each bound side stores twice the smaller radius. For example, RL cut to 2 and RR at
            ' 1.5 gives a diameter of 3.
            If BinderedL Then
                trb.dtColLeft.cDia = 2 * Math.Min(RL, RR)
            End If
            If BinderedR Then
                trb.dtColRight.cDia = 2 * Math.Min(RL, RR)
            End If
        End Sub
    End Class
End Namespace
