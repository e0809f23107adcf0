''' <summary>
''' Text-edit dialog that reports acceptance both through isOK and through DialogResult, so callers
''' may check either one after it closes.
''' </summary>
Public Class FrmEditMtext

    ''' <summary> True once the text is accepted with OK. </summary>
    Public isOK As Boolean = False

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        isOK = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' Reset here so that a reused instance that was accepted earlier now reports cancel.
        isOK = False
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
