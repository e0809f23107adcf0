<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAbout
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
        Me.LName = New System.Windows.Forms.Label()
        Me.LVer = New System.Windows.Forms.Label()
        Me.LDate = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LName
        '
        Me.LName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LName.Location = New System.Drawing.Point(12, 12)
        Me.LName.Name = "LName"
        Me.LName.Size = New System.Drawing.Size(310, 20)
        Me.LName.TabIndex = 0
        Me.LName.Text = "ПС Профиль"
        '
        'LVer
        '
        Me.LVer.Location = New System.Drawing.Point(12, 40)
        Me.LVer.Name = "LVer"
        Me.LVer.Size = New System.Drawing.Size(310, 17)
        Me.LVer.TabIndex = 1
        Me.LVer.Text = ""
        '
        'LDate
        '
        Me.LDate.Location = New System.Drawing.Point(12, 60)
        Me.LDate.Name = "LDate"
        Me.LDate.Size = New System.Drawing.Size(310, 17)
        Me.LDate.TabIndex = 2
        Me.LDate.Text = ""
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(247, 86)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'FrmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 121)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.LDate)
        Me.Controls.Add(Me.LVer)
        Me.Controls.Add(Me.LName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.AcceptButton = Me.OK_Button
        Me.Name = "FrmAbout"
        Me.Text = "О программе"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LName As System.Windows.Forms.Label
    Friend WithEvents LVer As System.Windows.Forms.Label
    Friend WithEvents LDate As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
