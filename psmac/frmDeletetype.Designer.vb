<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeletetype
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDeletetype))
    Me.Label1 = New System.Windows.Forms.Label()
    Me.btnDels = New System.Windows.Forms.Button()
    Me.ListType = New System.Windows.Forms.CheckedListBox()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 21)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(241, 13)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "Укажите в списке какие типы сетей удалить"
    '
    'btnDels
    '
    Me.btnDels.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnDels.Location = New System.Drawing.Point(253, 222)
    Me.btnDels.Name = "btnDels"
    Me.btnDels.Size = New System.Drawing.Size(108, 33)
    Me.btnDels.TabIndex = 2
    Me.btnDels.Text = "Удалить решения"
    Me.btnDels.UseVisualStyleBackColor = True
    '
    'ListType
    '
    Me.ListType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.ListType.FormattingEnabled = True
    Me.ListType.Location = New System.Drawing.Point(15, 47)
    Me.ListType.Name = "ListType"
    Me.ListType.Size = New System.Drawing.Size(346, 169)
    Me.ListType.TabIndex = 3
    '
    'frmDeletetype
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(373, 265)
    Me.Controls.Add(Me.ListType)
    Me.Controls.Add(Me.btnDels)
    Me.Controls.Add(Me.Label1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmDeletetype"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Удаление Ваших решений"
    Me.TopMost = True
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents btnDels As System.Windows.Forms.Button
  Friend WithEvents ListType As System.Windows.Forms.CheckedListBox
End Class
