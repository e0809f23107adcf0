Namespace psm_uni_Sec
    Partial Public Class SecTruba

        ''' <summary>
        ''' Rise of the casing's centre over the pipe's centre, mm: the pipe lies on the bottom of its
        ''' casing; 0 without a casing.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property dhFut As Double
            Get
                If FUT_DIAMETR <= 0 Then Return 0
                Return (FUT_DIAMETR - trbD(1, True)) / 2.0
            End Get
        End Property

    End Class
End Namespace
