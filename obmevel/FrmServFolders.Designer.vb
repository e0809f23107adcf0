<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmServFolders
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmServFolders))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtStat = New System.Windows.Forms.Label()
        Me.txtSrvStat = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtUserProj = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUserStat = New System.Windows.Forms.TextBox()
        Me.txtBase = New System.Windows.Forms.Label()
        Me.txtUsers = New System.Windows.Forms.Label()
        Me.txtSrvBase = New System.Windows.Forms.TextBox()
        Me.txtSrvUsers = New System.Windows.Forms.TextBox()
        Me.CheckPath = New System.Windows.Forms.CheckBox()
        Me.txtSrvPublic = New System.Windows.Forms.TextBox()
        Me.txtPulic = New System.Windows.Forms.Label()
        Me.AddSrvString = New System.Windows.Forms.Button()
        Me.txtSrvProj = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(629, 296)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Enabled = False
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Принять"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Отмена"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "пароль:"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(64, 6)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox1.Size = New System.Drawing.Size(89, 20)
        Me.TextBox1.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(175, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Общий путь размещения данных"
        '
        'txtStat
        '
        Me.txtStat.AutoSize = True
        Me.txtStat.Location = New System.Drawing.Point(11, 99)
        Me.txtStat.Name = "txtStat"
        Me.txtStat.Size = New System.Drawing.Size(152, 13)
        Me.txtStat.TabIndex = 4
        Me.txtStat.Text = "Путь для данных статистики"
        '
        'txtSrvStat
        '
        Me.txtSrvStat.Enabled = False
        Me.txtSrvStat.Location = New System.Drawing.Point(230, 92)
        Me.txtSrvStat.Name = "txtSrvStat"
        Me.txtSrvStat.Size = New System.Drawing.Size(542, 20)
        Me.txtSrvStat.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 217)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(198, 26)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Имя пользователя" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(для побликации проектных решени" & _
            "й)"
        '
        'TxtUserProj
        '
        Me.TxtUserProj.Enabled = False
        Me.TxtUserProj.Location = New System.Drawing.Point(231, 223)
        Me.TxtUserProj.Name = "TxtUserProj"
        Me.TxtUserProj.Size = New System.Drawing.Size(542, 20)
        Me.TxtUserProj.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 253)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(136, 26)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Имя пользователя" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(для сервера статистики)"
        '
        'txtUserStat
        '
        Me.txtUserStat.Enabled = False
        Me.txtUserStat.Location = New System.Drawing.Point(230, 259)
        Me.txtUserStat.Name = "txtUserStat"
        Me.txtUserStat.Size = New System.Drawing.Size(542, 20)
        Me.txtUserStat.TabIndex = 10
        '
        'txtBase
        '
        Me.txtBase.AutoSize = True
        Me.txtBase.Location = New System.Drawing.Point(11, 127)
        Me.txtBase.Name = "txtBase"
        Me.txtBase.Size = New System.Drawing.Size(185, 13)
        Me.txtBase.TabIndex = 3
        Me.txtBase.Text = "Путь для базы данных материалов"
        '
        'txtUsers
        '
        Me.txtUsers.AutoSize = True
        Me.txtUsers.Location = New System.Drawing.Point(11, 156)
        Me.txtUsers.Name = "txtUsers"
        Me.txtUsers.Size = New System.Drawing.Size(172, 13)
        Me.txtUsers.TabIndex = 4
        Me.txtUsers.Text = "Путь для данных пользователей"
        '
        'txtSrvBase
        '
        Me.txtSrvBase.Enabled = False
        Me.txtSrvBase.Location = New System.Drawing.Point(230, 120)
        Me.txtSrvBase.Name = "txtSrvBase"
        Me.txtSrvBase.Size = New System.Drawing.Size(542, 20)
        Me.txtSrvBase.TabIndex = 5
        '
        'txtSrvUsers
        '
        Me.txtSrvUsers.Enabled = False
        Me.txtSrvUsers.Location = New System.Drawing.Point(230, 149)
        Me.txtSrvUsers.Name = "txtSrvUsers"
        Me.txtSrvUsers.Size = New System.Drawing.Size(542, 20)
        Me.txtSrvUsers.TabIndex = 6
        '
        'CheckPath
        '
        Me.CheckPath.AutoSize = True
        Me.CheckPath.Location = New System.Drawing.Point(15, 71)
        Me.CheckPath.Name = "CheckPath"
        Me.CheckPath.Size = New System.Drawing.Size(167, 17)
        Me.CheckPath.TabIndex = 11
        Me.CheckPath.Text = "Задать пути индивидуально"
        Me.CheckPath.UseVisualStyleBackColor = True
        '
        'txtSrvPublic
        '
        Me.txtSrvPublic.Enabled = False
        Me.txtSrvPublic.Location = New System.Drawing.Point(230, 178)
        Me.txtSrvPublic.Name = "txtSrvPublic"
        Me.txtSrvPublic.Size = New System.Drawing.Size(542, 20)
        Me.txtSrvPublic.TabIndex = 13
        '
        'txtPulic
        '
        Me.txtPulic.AutoSize = True
        Me.txtPulic.Location = New System.Drawing.Point(10, 185)
        Me.txtPulic.Name = "txtPulic"
        Me.txtPulic.Size = New System.Drawing.Size(218, 13)
        Me.txtPulic.TabIndex = 12
        Me.txtPulic.Text = "Путь для публикаций проектных решений"
        '
        'AddSrvString
        '
        Me.AddSrvString.BackColor = System.Drawing.SystemColors.Control
        Me.AddSrvString.Enabled = False
        Me.AddSrvString.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddSrvString.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.AddSrvString.ForeColor = System.Drawing.SystemColors.Desktop
        Me.AddSrvString.ImageKey = "(none)"
        Me.AddSrvString.Location = New System.Drawing.Point(747, 36)
        Me.AddSrvString.Name = "AddSrvString"
        Me.AddSrvString.Size = New System.Drawing.Size(25, 26)
        Me.AddSrvString.TabIndex = 14
        Me.AddSrvString.Text = "+"
        Me.AddSrvString.UseVisualStyleBackColor = False
        '
        'txtSrvProj
        '
        Me.txtSrvProj.Enabled = False
        Me.txtSrvProj.FormattingEnabled = True
        Me.txtSrvProj.Location = New System.Drawing.Point(231, 39)
        Me.txtSrvProj.Name = "txtSrvProj"
        Me.txtSrvProj.Size = New System.Drawing.Size(505, 21)
        Me.txtSrvProj.TabIndex = 15
        '
        'FrmServFolders
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(787, 337)
        Me.Controls.Add(Me.txtSrvProj)
        Me.Controls.Add(Me.AddSrvString)
        Me.Controls.Add(Me.txtSrvPublic)
        Me.Controls.Add(Me.txtPulic)
        Me.Controls.Add(Me.CheckPath)
        Me.Controls.Add(Me.txtUserStat)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtUserProj)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtSrvUsers)
        Me.Controls.Add(Me.txtSrvStat)
        Me.Controls.Add(Me.txtSrvBase)
        Me.Controls.Add(Me.txtUsers)
        Me.Controls.Add(Me.txtBase)
        Me.Controls.Add(Me.txtStat)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmServFolders"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Сетевые установки"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtStat As System.Windows.Forms.Label
    Friend WithEvents txtSrvStat As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtUserProj As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUserStat As System.Windows.Forms.TextBox
    Friend WithEvents txtBase As System.Windows.Forms.Label
    Friend WithEvents txtUsers As System.Windows.Forms.Label
    Friend WithEvents txtSrvBase As System.Windows.Forms.TextBox
    Friend WithEvents txtSrvUsers As System.Windows.Forms.TextBox
    Friend WithEvents CheckPath As System.Windows.Forms.CheckBox
    Friend WithEvents txtSrvPublic As System.Windows.Forms.TextBox
    Friend WithEvents txtPulic As System.Windows.Forms.Label
    Friend WithEvents AddSrvString As System.Windows.Forms.Button
    Friend WithEvents txtSrvProj As System.Windows.Forms.ComboBox

End Class
