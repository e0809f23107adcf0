Public Class FrmAbout

    Private Sub FrmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LVer.Text = "Версия: " & GetType(FrmAbout).Assembly.GetName().Version.ToString
        ' DATA_MAKE is set by PSM_VER before Show; from the panel it may still be empty.
        LDate.Text = "Дата сборки: " & psm_atm.psm_sys.DATA_MAKE
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

End Class
