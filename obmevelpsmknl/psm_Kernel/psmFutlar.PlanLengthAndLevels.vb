Namespace psm_Kernel
    Partial Public Class psmFutlar

        ''' <summary>Handle of the casing's drawing object in the plan.</summary>
        <System.ComponentModel.Browsable(False)>
        Public Property HandlePlanElement As String = ""

        ''' <summary>Size of a concrete jacket, m: x its width, y its height (DF "width:height"; one number gives a square).</summary>
        Public Function ObSize() As piket
            Dim w As Double = GetDF() / 1000.0
            Dim h As Double = FutStenka() / 1000.0
            If h <= 0 Then h = w
            Return New piket(w, h)
        End Function

        ''' <summary>Plan length of the casing on the pipe trb, m: the pipe less the offsets LX and RX from the walls.</summary>
        Public Function GetLenPlan(ByVal trb As Communic) As Double
            Return Math.Max(0, trb.PlanLen - (LX + RX) / 1000.0)
        End Function

        ''' <summary>
        ''' Levels of the casing on the pipe trb: a line from its start (LX after the pipe start)
        ''' to its end (RX before the pipe end) along the profile; at each end H1 is the casing
        ''' bottom and H2 its top, m, round the pipe axis shifted by LY and RY. Nothing when the
        ''' pipe has no levels.
        ''' </summary>
        Public Function OtmetkySoor(ByVal trb As Communic) As piket
            If trb Is Nothing OrElse trb.AXE Is Nothing OrElse trb.AXE.base Is Nothing Then Return Nothing
            If trb.AXE.H1 Is Nothing OrElse trb.AXE.base.H1 Is Nothing Then Return Nothing
            Dim r As Double = GetDF() / 2000.0
            Dim x1 As Double = trb.AXE.x + LX / 1000.0
            Dim x2 As Double = trb.AXE.base.x - RX / 1000.0
            Dim a1 As piket = trb.AXE.pGetCurrentH(x1, True)
            Dim a2 As piket = trb.AXE.pGetCurrentH(x2, True)
            If a1 Is Nothing Or a2 Is Nothing Then Return Nothing
            Dim h1 As Double = a1.H1.H + LY / 1000.0
            Dim h2 As Double = a2.H1.H + RY / 1000.0
            Return New piket(x1, 0, New descrH(h1 - r), New descrH(h1 + r),
                             New piket(x2, 0, New descrH(h2 - r), New descrH(h2 + r)))
        End Function

        ''' <summary>
        ''' The casing covers the place x0 (m from the start of a plan segment of length len, m): it
        ''' runs from LX past the left well wall to RX before the right one; lc and rc are the
        ''' wells' half diameters, mm.
        ''' </summary>
        Public Function is_DF_ByX(ByVal x0 As Double, ByVal len As Double, ByVal lc As Double, ByVal rc As Double) As Boolean
            If GetDF() <= 0 Then Return False
            Return x0 >= (lc + LX) / 1000.0 AndAlso x0 <= len - (rc + RX) / 1000.0
        End Function

    End Class
End Namespace
