''' <summary>
''' Dialog for choosing or typing a group name: the constructor fills the combo from the given list
''' and preselects the last name. OK stores the combo text in GrName and sets POST, while Cancel
''' clears POST.
''' </summary>
Public Class Frm_pos_add_grupa

    ''' <summary> True once the group is accepted with OK </summary>
    Public POST As Boolean = False
    ''' <summary> Имя группы участка </summary>
    Public GrName As String = ""

    Public Sub New(ByVal list As List(Of String), ByVal LastName As String)
        InitializeComponent()
        If list IsNot Nothing Then
            For Each s As String In list
                ' Only the first of equal names is added, so repeated names in the list show once.
                If Not cbGroup.Items.Contains(s) Then cbGroup.Items.Add(s)
            Next
        End If
        cbGroup.Text = LastName
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        POST = True
        GrName = cbGroup.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        POST = False
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
