Public Class Frm_Std

    Public SEL_NET As New List(Of String)
    Public SEL_OBJ As New List(Of String)

    Sub init(ByRef L1() As String, ByRef L2() As String)
        For Each a As String In L1
            Nets.Items.Add(a)
        Next
        For Each a As String In L2
            Objects.Items.Add(a)
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SEL_NET.Clear()
        SEL_OBJ.Clear()
        For i As Integer = 0 To Nets.CheckedIndices.Count - 1
            SEL_NET.Add(Nets.Items(Nets.CheckedIndices(i)))
        Next

        For i As Integer = 0 To Objects.CheckedIndices.Count - 1
            SEL_OBJ.Add(Objects.Items(Objects.CheckedIndices(i)))
        Next

        ' Hide keeps the form and its lists available to the caller; the lists hold the items
        ' checked at this click only.
        Me.Hide()
    End Sub

    Private Sub Frm_Std_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

End Class
