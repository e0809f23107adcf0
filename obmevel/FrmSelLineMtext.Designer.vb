<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelLineMtext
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.L1 = New System.Windows.Forms.RadioButton()
        Me.L2 = New System.Windows.Forms.RadioButton()
        Me.L3 = New System.Windows.Forms.RadioButton()
        Me.L4 = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Выберите строку Мультитекста"
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(196, 129)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Далее"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'L1
        '
        Me.L1.AutoSize = True
        Me.L1.Location = New System.Drawing.Point(15, 37)
        Me.L1.Name = "L1"
        Me.L1.Size = New System.Drawing.Size(90, 17)
        Me.L1.TabIndex = 2
        Me.L1.TabStop = True
        Me.L1.Text = "RadioButton1"
        Me.L1.UseVisualStyleBackColor = True
        '
        'L2
        '
        Me.L2.AutoSize = True
        Me.L2.Location = New System.Drawing.Point(15, 60)
        Me.L2.Name = "L2"
        Me.L2.Size = New System.Drawing.Size(90, 17)
        Me.L2.TabIndex = 3
        Me.L2.TabStop = True
        Me.L2.Text = "RadioButton2"
        Me.L2.UseVisualStyleBackColor = True
        '
        'L3
        '
        Me.L3.AutoSize = True
        Me.L3.Location = New System.Drawing.Point(15, 83)
        Me.L3.Name = "L3"
        Me.L3.Size = New System.Drawing.Size(90, 17)
        Me.L3.TabIndex = 4
        Me.L3.TabStop = True
        Me.L3.Text = "RadioButton3"
        Me.L3.UseVisualStyleBackColor = True
        '
        'L4
        '
        Me.L4.AutoSize = True
        Me.L4.Location = New System.Drawing.Point(15, 107)
        Me.L4.Name = "L4"
        Me.L4.Size = New System.Drawing.Size(90, 17)
        Me.L4.TabIndex = 5
        Me.L4.TabStop = True
        Me.L4.Text = "RadioButton4"
        Me.L4.UseVisualStyleBackColor = True
        '
        'FrmSelLineMtext
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(283, 164)
        Me.Controls.Add(Me.L4)
        Me.Controls.Add(Me.L3)
        Me.Controls.Add(Me.L2)
        Me.Controls.Add(Me.L1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmSelLineMtext"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Профиль. выбор строки Mtext"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents L1 As System.Windows.Forms.RadioButton
    Friend WithEvents L2 As System.Windows.Forms.RadioButton
    Friend WithEvents L3 As System.Windows.Forms.RadioButton
    Friend WithEvents L4 As System.Windows.Forms.RadioButton
End Class
