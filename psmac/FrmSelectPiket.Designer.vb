<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectPiket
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelectPiket))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.bOK = New System.Windows.Forms.Button()
        Me.LstPiks = New System.Windows.Forms.ListBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.bOK)
        Me.Panel1.Controls.Add(Me.bCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 121)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(237, 51)
        Me.Panel1.TabIndex = 0
        '
        'Button1
        '
        Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCancel.Location = New System.Drawing.Point(150, 16)
        Me.bCancel.Name = "Button1"
        Me.bCancel.Size = New System.Drawing.Size(75, 23)
        Me.bCancel.TabIndex = 0
        Me.bCancel.Text = "Отмена"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.bOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOK.Enabled = False
        Me.bOK.Location = New System.Drawing.Point(69, 16)
        Me.bOK.Name = "Button2"
        Me.bOK.Size = New System.Drawing.Size(75, 23)
        Me.bOK.TabIndex = 1
        Me.bOK.Text = "Выбрать"
        Me.bOK.UseVisualStyleBackColor = True
        '
        'LstPiks
        '
        Me.LstPiks.AccessibleDescription = "LstPiks"
        Me.LstPiks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstPiks.FormattingEnabled = True
        Me.LstPiks.Location = New System.Drawing.Point(0, 0)
        Me.LstPiks.Name = "LstPiks"
        Me.LstPiks.Size = New System.Drawing.Size(237, 121)
        Me.LstPiks.TabIndex = 1
        '
        'FrmSelectPiket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(237, 172)
        Me.Controls.Add(Me.LstPiks)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmSelectPiket"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Выбор отметки"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents bOK As System.Windows.Forms.Button
  Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents LstPiks As System.Windows.Forms.ListBox
End Class
