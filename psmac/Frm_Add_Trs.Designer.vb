<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_Add_Trs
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.t_Comm_Name = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.c_TypeComm = New System.Windows.Forms.ComboBox()
        Me.ch_AutoPublic = New System.Windows.Forms.CheckBox()
        Me.ch_Lock = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Имя сети"
        '
        't_Comm_Name
        '
        Me.t_Comm_Name.Location = New System.Drawing.Point(110, 12)
        Me.t_Comm_Name.Name = "t_Comm_Name"
        Me.t_Comm_Name.Size = New System.Drawing.Size(250, 20)
        Me.t_Comm_Name.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Тип сети"
        '
        'c_TypeComm
        '
        Me.c_TypeComm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.c_TypeComm.Location = New System.Drawing.Point(110, 41)
        Me.c_TypeComm.Name = "c_TypeComm"
        Me.c_TypeComm.Size = New System.Drawing.Size(250, 21)
        Me.c_TypeComm.TabIndex = 1
        '
        'ch_AutoPublic
        '
        Me.ch_AutoPublic.AutoSize = True
        Me.ch_AutoPublic.Location = New System.Drawing.Point(15, 72)
        Me.ch_AutoPublic.Name = "ch_AutoPublic"
        Me.ch_AutoPublic.TabIndex = 2
        Me.ch_AutoPublic.Text = "Обновлять на сервере автоматически"
        '
        'ch_Lock
        '
        Me.ch_Lock.AutoSize = True
        Me.ch_Lock.Location = New System.Drawing.Point(15, 95)
        Me.ch_Lock.Name = "ch_Lock"
        Me.ch_Lock.TabIndex = 3
        Me.ch_Lock.Text = "Запретить изменения сети другими пользователями"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(204, 125)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(285, 125)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Отмена"
        '
        'Frm_Add_Trs
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(372, 162)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.t_Comm_Name)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.c_TypeComm)
        Me.Controls.Add(Me.ch_AutoPublic)
        Me.Controls.Add(Me.ch_Lock)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm_Add_Trs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Новая проектируемая сеть"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents t_Comm_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents c_TypeComm As System.Windows.Forms.ComboBox
    Friend WithEvents ch_AutoPublic As System.Windows.Forms.CheckBox
    Friend WithEvents ch_Lock As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
