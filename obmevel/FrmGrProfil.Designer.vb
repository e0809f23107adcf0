<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGrProfil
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
        Me.LstTrs = New System.Windows.Forms.CheckedListBox()
        Me.chAsLine = New System.Windows.Forms.CheckBox()
        Me.btnProfil = New System.Windows.Forms.Button()
        Me.btnPlan = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(360, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Профили сетей для вывода:"
        '
        'LstTrs
        '
        Me.LstTrs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LstTrs.CheckOnClick = True
        Me.LstTrs.Location = New System.Drawing.Point(12, 29)
        Me.LstTrs.Name = "LstTrs"
        Me.LstTrs.Size = New System.Drawing.Size(360, 226)
        Me.LstTrs.TabIndex = 1
        '
        'chAsLine
        '
        Me.chAsLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chAsLine.Location = New System.Drawing.Point(12, 261)
        Me.chAsLine.Name = "chAsLine"
        Me.chAsLine.Size = New System.Drawing.Size(250, 17)
        Me.chAsLine.TabIndex = 2
        Me.chAsLine.Text = "Выводить сеть одной полилинией"
        Me.chAsLine.UseVisualStyleBackColor = True
        '
        'btnProfil
        '
        Me.btnProfil.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProfil.Location = New System.Drawing.Point(135, 287)
        Me.btnProfil.Name = "btnProfil"
        Me.btnProfil.Size = New System.Drawing.Size(75, 23)
        Me.btnProfil.TabIndex = 3
        Me.btnProfil.Text = "Профили"
        Me.btnProfil.UseVisualStyleBackColor = True
        '
        'btnPlan
        '
        Me.btnPlan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlan.Location = New System.Drawing.Point(216, 287)
        Me.btnPlan.Name = "btnPlan"
        Me.btnPlan.Size = New System.Drawing.Size(75, 23)
        Me.btnPlan.TabIndex = 4
        Me.btnPlan.Text = "План"
        Me.btnPlan.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.Location = New System.Drawing.Point(297, 287)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 5
        Me.Cancel_Button.Text = "Отмена"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'FrmGrProfil
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 322)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.btnPlan)
        Me.Controls.Add(Me.btnProfil)
        Me.Controls.Add(Me.chAsLine)
        Me.Controls.Add(Me.LstTrs)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.CancelButton = Me.Cancel_Button
        Me.Name = "FrmGrProfil"
        Me.Text = "Групповой вывод профилей"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LstTrs As System.Windows.Forms.CheckedListBox
    Friend WithEvents chAsLine As System.Windows.Forms.CheckBox
    Friend WithEvents btnProfil As System.Windows.Forms.Button
    Friend WithEvents btnPlan As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
