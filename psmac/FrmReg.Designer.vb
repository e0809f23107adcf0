<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmReg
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
        Me.textPath = New System.Windows.Forms.TextBox
        Me.button1 = New System.Windows.Forms.Button
        Me.LKEY = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'textPath
        '
        Me.textPath.Location = New System.Drawing.Point(12, 113)
        Me.textPath.Name = "textPath"
        Me.textPath.Size = New System.Drawing.Size(494, 20)
        Me.textPath.TabIndex = 5
        Me.textPath.Text = "C:\Компания\Профиль\MLOCAL\AC\psm_ac.dll"
        '
        'button1
        '
        Me.button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button1.Location = New System.Drawing.Point(291, 139)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(215, 23)
        Me.button1.TabIndex = 3
        Me.button1.Text = "Записать данные в реестр"
        Me.button1.UseVisualStyleBackColor = True
        '
        'LKEY
        '
        Me.LKEY.BackColor = System.Drawing.Color.LightSkyBlue
        Me.LKEY.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LKEY.Location = New System.Drawing.Point(15, 12)
        Me.LKEY.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.LKEY.Multiline = True
        Me.LKEY.Name = "LKEY"
        Me.LKEY.ReadOnly = True
        Me.LKEY.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.LKEY.Size = New System.Drawing.Size(491, 95)
        Me.LKEY.TabIndex = 6
        Me.LKEY.TabStop = False
        '
        'FrmReg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(518, 174)
        Me.Controls.Add(Me.LKEY)
        Me.Controls.Add(Me.textPath)
        Me.Controls.Add(Me.button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmReg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ПС Профиль регистрация в реестре Windows"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

  End Sub
    Private WithEvents textPath As System.Windows.Forms.TextBox
    Private WithEvents button1 As System.Windows.Forms.Button
    Friend WithEvents LKEY As System.Windows.Forms.TextBox
End Class
