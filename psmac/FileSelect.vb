''' <summary>
''' Keeps the index of the item chosen in FList in the form's Tag, which holds -1 until a selection
''' is made.
''' </summary>
Public Class FileSelect

    Private Sub FileSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Tag = -1
    End Sub

    Private Sub FList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FList.SelectedIndexChanged
        Me.Tag = FList.SelectedIndex
    End Sub
End Class
