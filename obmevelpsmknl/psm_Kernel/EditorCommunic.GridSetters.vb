Namespace psm_Kernel
    Partial Public Class EditorCommunic

        ''' <summary>Sets the diameter as the grid does: "diameter:wall" or a bare diameter.</summary>
        Public Sub SETTER_DIA(ByVal value As String)
            Dia = value
        End Sub

        ''' <summary>Sets the depth of the left end under the ground, m, as the grid does.</summary>
        Public Sub SET_ZAL_LEFT(ByVal value As String)
            ZalLeft = value
        End Sub

        ''' <summary>Sets the depth of the right end under the ground, m, as the grid does.</summary>
        Public Sub SET_ZAL_RIGHT(ByVal value As String)
            ZalRight = value
        End Sub

    End Class
End Namespace
