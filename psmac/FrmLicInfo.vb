''' <summary>
''' Shows the licence server's answer. WorkOK is True only when the user chose to go on working.
''' </summary>
Public Class FrmLicInfo

    Public WorkOK As Boolean = False

    ''' <summary>
    ''' 0 shows the answer as information, any other status as an error.
    ''' </summary>
    Public Sub SetImageStatus(ByVal status As Integer)
        ImgStatus.Image = If(status = 0, SystemIcons.Information, SystemIcons.Error).ToBitmap
    End Sub

    Private Sub btnWork_Click(sender As Object, e As EventArgs) Handles btnWork.Click
        WorkOK = True
        Me.Close()
    End Sub

End Class
