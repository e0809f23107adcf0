''' <summary>
''' Find-and-replace dialog: the caller fills SourceText and SourceSloy before showing it, then
''' reads OK, Ret_Find and Ret_Replace afterwards. Both buttons hide instead of closing, so the
''' public fields stay readable.
''' </summary>
Public Class FrmAutoZam

    Public SourceText As String
    Public OK As Boolean
    Public SourceSloy As String = ""
    Public Ret_Find As String = ""
    Public Ret_Replace As String = ""

    Private Sub FrmDBMaterials_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtFind.Text = SourceText
        Me.isSloy.Text = "учесть слой """ & SourceSloy & """ выбранного элемента"
        Ret_Find = Me.txtFind.Text
        Ret_Replace = Me.txtReplace.Text
        SetStatusBtn()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OK = False
        Me.Hide()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        ' OK is true only if the button was enabled, so a valid pair was entered.
        OK = Me.bOK.Enabled
        Me.Hide()
    End Sub


    Private Sub txtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        Ret_Find = Me.txtFind.Text
        SetStatusBtn()
    End Sub
    Private Sub txtReplace_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtReplace.TextChanged
        Ret_Replace = Me.txtReplace.Text
        SetStatusBtn()
    End Sub

    Private Sub SetStatusBtn()
        ' Find "a" with replace "a", or find "  ", disables OK; find "a" with replace "b" enables
        ' it.
        bOK.Enabled = Not Trim(Ret_Find) = "" And Not Ret_Find = Ret_Replace
    End Sub
End Class
