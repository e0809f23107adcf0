<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCreatePiket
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RedZem = New System.Windows.Forms.RadioButton()
        Me.BlkZem = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRot = New System.Windows.Forms.TextBox()
        Me.txtH2 = New System.Windows.Forms.TextBox()
        Me.txtH1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RedZem)
        Me.GroupBox1.Controls.Add(Me.BlkZem)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(156, 52)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Земля"
        '
        'RedZem
        '
        Me.RedZem.AutoSize = True
        Me.RedZem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RedZem.Location = New System.Drawing.Point(6, 31)
        Me.RedZem.Name = "RedZem"
        Me.RedZem.Size = New System.Drawing.Size(79, 17)
        Me.RedZem.TabIndex = 1
        Me.RedZem.Text = "Проектная"
        Me.RedZem.UseVisualStyleBackColor = True
        '
        'BlkZem
        '
        Me.BlkZem.AutoSize = True
        Me.BlkZem.Checked = True
        Me.BlkZem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BlkZem.Location = New System.Drawing.Point(6, 14)
        Me.BlkZem.Name = "BlkZem"
        Me.BlkZem.Size = New System.Drawing.Size(102, 17)
        Me.BlkZem.TabIndex = 0
        Me.BlkZem.TabStop = True
        Me.BlkZem.Text = "Существующая"
        Me.BlkZem.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtRot)
        Me.GroupBox2.Controls.Add(Me.txtH2)
        Me.GroupBox2.Controls.Add(Me.txtH1)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 54)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(156, 69)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Отметка"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(66, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "поворот"
        '
        'txtRot
        '
        Me.txtRot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRot.Location = New System.Drawing.Point(69, 43)
        Me.txtRot.Name = "txtRot"
        Me.txtRot.Size = New System.Drawing.Size(45, 20)
        Me.txtRot.TabIndex = 2
        Me.txtRot.Text = "0"
        '
        'txtH2
        '
        Me.txtH2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtH2.Location = New System.Drawing.Point(6, 43)
        Me.txtH2.Name = "txtH2"
        Me.txtH2.Size = New System.Drawing.Size(54, 20)
        Me.txtH2.TabIndex = 1
        Me.txtH2.Text = "нет"
        '
        'txtH1
        '
        Me.txtH1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtH1.Location = New System.Drawing.Point(6, 19)
        Me.txtH1.Name = "txtH1"
        Me.txtH1.Size = New System.Drawing.Size(54, 20)
        Me.txtH1.TabIndex = 0
        Me.txtH1.Text = "нет"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(7, 129)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Создать"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(88, 129)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Отмена"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'FrmCreatePiket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(169, 156)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmCreatePiket"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Создание отметки"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RedZem As System.Windows.Forms.RadioButton
    Friend WithEvents BlkZem As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtH2 As System.Windows.Forms.TextBox
    Friend WithEvents txtH1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRot As System.Windows.Forms.TextBox
End Class
