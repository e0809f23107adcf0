' Copies a height from one list entry into the ByRef argument, with the Boolean result telling
' whether a height was found.
Imports obmevel.psm_knl

Partial Public Class psm_out
    Public Shared Function GET_SH_H(ByVal pos As List(Of psm_Kernel.piket), ByVal ind As Integer, ByRef h As Double) As Boolean
        If pos(ind) Is Nothing Then
            Return False
        End If
        If Not (pos(ind).H2 Is Nothing) Then
            ' A negative stored height becomes 1.5; whenever False is returned, h keeps its
            ' incoming value.
            If pos(ind).H2.H < 0 Then
                h = 1.5
            Else
                h = pos(ind).H2.H
            End If
            Return True
        End If
        Return False
    End Function

End Class
