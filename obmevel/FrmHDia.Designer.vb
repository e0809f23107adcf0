<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHDia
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
        Me.cH1 = New System.Windows.Forms.TextBox()
        Me.cH2 = New System.Windows.Forms.TextBox()
        Me.chFix = New System.Windows.Forms.CheckBox()
        Me.btnH1 = New System.Windows.Forms.Button()
        Me.btnH2 = New System.Windows.Forms.Button()
        Me.btnBoth = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(310, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "В точке две отметки. Какую использовать?"
        '
        'cH1
        '
        Me.cH1.ReadOnly = True
        Me.cH1.Location = New System.Drawing.Point(12, 32)
        Me.cH1.Name = "cH1"
        Me.cH1.Size = New System.Drawing.Size(100, 20)
        Me.cH1.TabIndex = 1
        '
        'cH2
        '
        Me.cH2.ReadOnly = True
        Me.cH2.Location = New System.Drawing.Point(118, 32)
        Me.cH2.Name = "cH2"
        Me.cH2.Size = New System.Drawing.Size(100, 20)
        Me.cH2.TabIndex = 2
        '
        'chFix
        '
        Me.chFix.Location = New System.Drawing.Point(12, 62)
        Me.chFix.Name = "chFix"
        Me.chFix.Size = New System.Drawing.Size(200, 17)
        Me.chFix.TabIndex = 3
        Me.chFix.Text = "Запомнить выбор"
        Me.chFix.UseVisualStyleBackColor = True
        '
        'btnH1
        '
        Me.btnH1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnH1.Location = New System.Drawing.Point(12, 96)
        Me.btnH1.Name = "btnH1"
        Me.btnH1.Size = New System.Drawing.Size(75, 23)
        Me.btnH1.TabIndex = 4
        Me.btnH1.Text = "H1"
        Me.btnH1.UseVisualStyleBackColor = True
        '
        'btnH2
        '
        Me.btnH2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnH2.Location = New System.Drawing.Point(93, 96)
        Me.btnH2.Name = "btnH2"
        Me.btnH2.Size = New System.Drawing.Size(75, 23)
        Me.btnH2.TabIndex = 5
        Me.btnH2.Text = "H2"
        Me.btnH2.UseVisualStyleBackColor = True
        '
        'btnBoth
        '
        Me.btnBoth.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBoth.Location = New System.Drawing.Point(174, 96)
        Me.btnBoth.Name = "btnBoth"
        Me.btnBoth.Size = New System.Drawing.Size(75, 23)
        Me.btnBoth.TabIndex = 6
        Me.btnBoth.Text = "Обе"
        Me.btnBoth.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.Location = New System.Drawing.Point(255, 96)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 7
        Me.Cancel_Button.Text = "Отмена"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'FrmHDia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 131)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.btnBoth)
        Me.Controls.Add(Me.btnH2)
        Me.Controls.Add(Me.btnH1)
        Me.Controls.Add(Me.chFix)
        Me.Controls.Add(Me.cH2)
        Me.Controls.Add(Me.cH1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.CancelButton = Me.Cancel_Button
        Me.Name = "FrmHDia"
        Me.Text = "Выбор отметки"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cH1 As System.Windows.Forms.TextBox
    Public WithEvents cH2 As System.Windows.Forms.TextBox
    Friend WithEvents chFix As System.Windows.Forms.CheckBox
    Friend WithEvents btnH1 As System.Windows.Forms.Button
    Friend WithEvents btnH2 As System.Windows.Forms.Button
    Friend WithEvents btnBoth As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
