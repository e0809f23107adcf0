<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTestQuery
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTestQuery))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtQ1 = New System.Windows.Forms.TextBox()
        Me.txtQ2 = New System.Windows.Forms.TextBox()
        Me.txtOtv = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Q2 = New System.Windows.Forms.RadioButton()
        Me.Q1 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(412, 104)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(156, 25)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Отправить запрос"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtQ1
        '
        Me.txtQ1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQ1.Location = New System.Drawing.Point(86, 19)
        Me.txtQ1.Name = "txtQ1"
        Me.txtQ1.Size = New System.Drawing.Size(451, 20)
        Me.txtQ1.TabIndex = 1
        '
        'txtQ2
        '
        Me.txtQ2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQ2.Location = New System.Drawing.Point(86, 47)
        Me.txtQ2.Name = "txtQ2"
        Me.txtQ2.Size = New System.Drawing.Size(451, 20)
        Me.txtQ2.TabIndex = 4
        '
        'txtOtv
        '
        Me.txtOtv.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOtv.Location = New System.Drawing.Point(81, 135)
        Me.txtOtv.Multiline = True
        Me.txtOtv.Name = "txtOtv"
        Me.txtOtv.Size = New System.Drawing.Size(488, 139)
        Me.txtOtv.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 138)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Ответ:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Q2)
        Me.GroupBox1.Controls.Add(Me.Q1)
        Me.GroupBox1.Controls.Add(Me.txtQ1)
        Me.GroupBox1.Controls.Add(Me.txtQ2)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 14)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(553, 78)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Выберите строку запроса: "
        '
        'Q2
        '
        Me.Q2.AutoSize = True
        Me.Q2.Location = New System.Drawing.Point(6, 45)
        Me.Q2.Name = "Q2"
        Me.Q2.Size = New System.Drawing.Size(74, 17)
        Me.Q2.TabIndex = 6
        Me.Q2.Text = "Запрос 2:"
        Me.Q2.UseVisualStyleBackColor = True
        '
        'Q1
        '
        Me.Q1.AutoSize = True
        Me.Q1.Checked = True
        Me.Q1.Location = New System.Drawing.Point(6, 22)
        Me.Q1.Name = "Q1"
        Me.Q1.Size = New System.Drawing.Size(74, 17)
        Me.Q1.TabIndex = 5
        Me.Q1.TabStop = True
        Me.Q1.Text = "Запрос 1:"
        Me.Q1.UseVisualStyleBackColor = True
        '
        'FrmTestQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(581, 288)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtOtv)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmTestQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Тест запросов"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtQ1 As System.Windows.Forms.TextBox
    Friend WithEvents txtQ2 As System.Windows.Forms.TextBox
    Friend WithEvents txtOtv As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Q2 As System.Windows.Forms.RadioButton
    Friend WithEvents Q1 As System.Windows.Forms.RadioButton
End Class
