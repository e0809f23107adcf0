<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLicInfo
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ImgStatus = New System.Windows.Forms.PictureBox()
        Me.LicDt = New System.Windows.Forms.Label()
        Me.btnWork = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        CType(Me.ImgStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImgStatus
        '
        Me.ImgStatus.Location = New System.Drawing.Point(12, 12)
        Me.ImgStatus.Name = "ImgStatus"
        Me.ImgStatus.Size = New System.Drawing.Size(32, 32)
        Me.ImgStatus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'LicDt
        '
        Me.LicDt.Location = New System.Drawing.Point(56, 12)
        Me.LicDt.Name = "LicDt"
        Me.LicDt.Size = New System.Drawing.Size(330, 80)
        '
        'btnWork
        '
        Me.btnWork.Location = New System.Drawing.Point(200, 100)
        Me.btnWork.Name = "btnWork"
        Me.btnWork.Size = New System.Drawing.Size(90, 25)
        Me.btnWork.TabIndex = 0
        Me.btnWork.Text = "Продолжить"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(296, 100)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(90, 25)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Закрыть"
        '
        'FrmLicInfo
        '
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(398, 137)
        Me.Controls.Add(Me.ImgStatus)
        Me.Controls.Add(Me.LicDt)
        Me.Controls.Add(Me.btnWork)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmLicInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ПС Профиль. Лицензия"
        Me.TopMost = True
        CType(Me.ImgStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ImgStatus As System.Windows.Forms.PictureBox
    Friend WithEvents LicDt As System.Windows.Forms.Label
    Friend WithEvents btnWork As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
