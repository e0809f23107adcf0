Public Class FrmFormatky

    ''' <summary>
    ''' The answer goes into the shared output flags of FrmMain: Cancel stops the output, "В файл"
    ''' writes the profile to a file instead of the drawing.
    ''' </summary>
    Private Sub btnOut_Click(sender As Object, e As EventArgs) Handles btnOut.Click, btnFile.Click
        FrmMain.prof_CancelProfil_OUT = False
        FrmMain.prof_Profil_OUT_toFile = (sender Is btnFile)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        FrmMain.prof_CancelProfil_OUT = True
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
