<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPublicTrs
    Inherits System.Windows.Forms.Form

    'Затеняет форму Dispose, чтобы очистить список компонентов.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPublicTrs))
        Me.Infomain = New System.Windows.Forms.GroupBox()
        Me.ModeSelect = New System.Windows.Forms.RadioButton()
        Me.ModeInput = New System.Windows.Forms.RadioButton()
        Me.ZakList = New System.Windows.Forms.ComboBox()
        Me.ZakNew = New System.Windows.Forms.TextBox()
        Me.InfoUser = New System.Windows.Forms.GroupBox()
        Me.AutoUpdate = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.bSend = New System.Windows.Forms.Button()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtResume = New System.Windows.Forms.TextBox()
        Me.Infomain.SuspendLayout()
        Me.InfoUser.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Infomain
        '
        Me.Infomain.Controls.Add(Me.ModeSelect)
        Me.Infomain.Controls.Add(Me.ModeInput)
        Me.Infomain.Controls.Add(Me.ZakList)
        Me.Infomain.Controls.Add(Me.ZakNew)
        Me.Infomain.Dock = System.Windows.Forms.DockStyle.Top
        Me.Infomain.Location = New System.Drawing.Point(0, 0)
        Me.Infomain.Name = "Infomain"
        Me.Infomain.Size = New System.Drawing.Size(248, 100)
        Me.Infomain.TabIndex = 0
        Me.Infomain.TabStop = False
        Me.Infomain.Text = "Общие данные"
        '
        'ModeSelect
        '
        Me.ModeSelect.AutoSize = True
        Me.ModeSelect.Checked = True
        Me.ModeSelect.Location = New System.Drawing.Point(18, 42)
        Me.ModeSelect.Name = "ModeSelect"
        Me.ModeSelect.Size = New System.Drawing.Size(143, 17)
        Me.ModeSelect.TabIndex = 4
        Me.ModeSelect.TabStop = True
        Me.ModeSelect.Text = "Выбрать номер заказа"
        Me.ModeSelect.UseVisualStyleBackColor = True
        '
        'ModeInput
        '
        Me.ModeInput.AutoSize = True
        Me.ModeInput.Location = New System.Drawing.Point(18, 19)
        Me.ModeInput.Name = "ModeInput"
        Me.ModeInput.Size = New System.Drawing.Size(135, 17)
        Me.ModeInput.TabIndex = 3
        Me.ModeInput.Text = "Ввести номер заказа"
        Me.ModeInput.UseVisualStyleBackColor = True
        '
        'ZakList
        '
        Me.ZakList.FormattingEnabled = True
        Me.ZakList.Location = New System.Drawing.Point(10, 69)
        Me.ZakList.Name = "ZakList"
        Me.ZakList.Size = New System.Drawing.Size(230, 21)
        Me.ZakList.TabIndex = 5
        '
        'ZakNew
        '
        Me.ZakNew.Location = New System.Drawing.Point(10, 69)
        Me.ZakNew.Name = "ZakNew"
        Me.ZakNew.Size = New System.Drawing.Size(229, 20)
        Me.ZakNew.TabIndex = 0
        '
        'InfoUser
        '
        Me.InfoUser.AutoSize = True
        Me.InfoUser.Controls.Add(Me.AutoUpdate)
        Me.InfoUser.Controls.Add(Me.Label1)
        Me.InfoUser.Controls.Add(Me.txtUser)
        Me.InfoUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoUser.Location = New System.Drawing.Point(0, 100)
        Me.InfoUser.Name = "InfoUser"
        Me.InfoUser.Size = New System.Drawing.Size(248, 181)
        Me.InfoUser.TabIndex = 1
        Me.InfoUser.TabStop = False
        Me.InfoUser.Text = "Индивидуальные данные"
        '
        'AutoUpdate
        '
        Me.AutoUpdate.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AutoUpdate.Checked = True
        Me.AutoUpdate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AutoUpdate.Location = New System.Drawing.Point(10, 60)
        Me.AutoUpdate.Name = "AutoUpdate"
        Me.AutoUpdate.Size = New System.Drawing.Size(230, 30)
        Me.AutoUpdate.TabIndex = 2
        Me.AutoUpdate.Text = "Автоматическое обновление данных на сервере при изменении решения"
        Me.AutoUpdate.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Автор публикации:"
        '
        'txtUser
        '
        Me.txtUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtUser.ForeColor = System.Drawing.Color.Gray
        Me.txtUser.Location = New System.Drawing.Point(10, 34)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(230, 20)
        Me.txtUser.TabIndex = 0
        Me.txtUser.Text = "Введите Ваши ФИО"
        '
        'bSend
        '
        Me.bSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bSend.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bSend.Location = New System.Drawing.Point(274, 14)
        Me.bSend.Name = "bSend"
        Me.bSend.Size = New System.Drawing.Size(183, 23)
        Me.bSend.TabIndex = 3
        Me.bSend.Text = "Отправить данные на сервер"
        Me.bSend.UseVisualStyleBackColor = True
        '
        'bCancel
        '
        Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCancel.Location = New System.Drawing.Point(463, 14)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(88, 23)
        Me.bCancel.TabIndex = 4
        Me.bCancel.Text = "Отмена"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 30
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.InfoUser)
        Me.Panel1.Controls.Add(Me.Infomain)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(248, 281)
        Me.Panel1.TabIndex = 5
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.bCancel)
        Me.Panel2.Controls.Add(Me.bSend)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(248, 232)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(563, 49)
        Me.Panel2.TabIndex = 6
        '
        'txtResume
        '
        Me.txtResume.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtResume.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtResume.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResume.Location = New System.Drawing.Point(248, 0)
        Me.txtResume.Multiline = True
        Me.txtResume.Name = "txtResume"
        Me.txtResume.ReadOnly = True
        Me.txtResume.Size = New System.Drawing.Size(563, 232)
        Me.txtResume.TabIndex = 7
        '
        'FrmPublicTrs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(811, 281)
        Me.Controls.Add(Me.txtResume)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmPublicTrs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Профиль. Публикация Вашего решения на сервере проектов."
        Me.TopMost = True
        Me.Infomain.ResumeLayout(False)
        Me.Infomain.PerformLayout()
        Me.InfoUser.ResumeLayout(False)
        Me.InfoUser.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Infomain As System.Windows.Forms.GroupBox
    Friend WithEvents ZakNew As System.Windows.Forms.TextBox
    Friend WithEvents InfoUser As System.Windows.Forms.GroupBox
    Friend WithEvents ModeSelect As System.Windows.Forms.RadioButton
    Friend WithEvents ModeInput As System.Windows.Forms.RadioButton
    Friend WithEvents ZakList As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents AutoUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents bSend As System.Windows.Forms.Button
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtResume As System.Windows.Forms.TextBox
End Class
