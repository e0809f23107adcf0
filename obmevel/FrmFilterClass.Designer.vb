<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFilterClass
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFilterClass))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.optAll = New System.Windows.Forms.CheckBox()
        Me.optPnt = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optCir = New System.Windows.Forms.CheckBox()
        Me.optElp = New System.Windows.Forms.CheckBox()
        Me.OptArc = New System.Windows.Forms.CheckBox()
        Me.optPL = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(198, 183)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Принять"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'optAll
        '
        Me.optAll.AutoSize = True
        Me.optAll.Location = New System.Drawing.Point(12, 50)
        Me.optAll.Name = "optAll"
        Me.optAll.Size = New System.Drawing.Size(119, 17)
        Me.optAll.TabIndex = 1
        Me.optAll.Tag = "Все"
        Me.optAll.Text = "Выбрать все типы"
        Me.optAll.UseVisualStyleBackColor = True
        '
        'optPnt
        '
        Me.optPnt.AutoSize = True
        Me.optPnt.Location = New System.Drawing.Point(12, 73)
        Me.optPnt.Name = "optPnt"
        Me.optPnt.Size = New System.Drawing.Size(98, 17)
        Me.optPnt.TabIndex = 2
        Me.optPnt.Tag = "Точка"
        Me.optPnt.Text = "Точка (POINT)"
        Me.optPnt.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(3)
        Me.Label1.Size = New System.Drawing.Size(276, 45)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Укажите типы примитивов AutoCAD для натурных " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "отметок (группы ""2D""), которые будут" & _
    " учитываться " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "загрузкой программы ""Профиль""."
        '
        'optCir
        '
        Me.optCir.AutoSize = True
        Me.optCir.Location = New System.Drawing.Point(12, 96)
        Me.optCir.Name = "optCir"
        Me.optCir.Size = New System.Drawing.Size(96, 17)
        Me.optCir.TabIndex = 4
        Me.optCir.Tag = "Круг"
        Me.optCir.Text = "Круг (CIRCLE)"
        Me.optCir.UseVisualStyleBackColor = True
        '
        'optElp
        '
        Me.optElp.AutoSize = True
        Me.optElp.Location = New System.Drawing.Point(12, 119)
        Me.optElp.Name = "optElp"
        Me.optElp.Size = New System.Drawing.Size(115, 17)
        Me.optElp.TabIndex = 5
        Me.optElp.Tag = "Эллипс"
        Me.optElp.Text = "Эллипс (ELLIPSE)"
        Me.optElp.UseVisualStyleBackColor = True
        '
        'OptArc
        '
        Me.OptArc.AutoSize = True
        Me.OptArc.Location = New System.Drawing.Point(12, 142)
        Me.OptArc.Name = "OptArc"
        Me.OptArc.Size = New System.Drawing.Size(82, 17)
        Me.OptArc.TabIndex = 7
        Me.OptArc.Tag = "Дуга"
        Me.OptArc.Text = "Дуга (ARC)"
        Me.OptArc.UseVisualStyleBackColor = True
        '
        'optPL
        '
        Me.optPL.AutoSize = True
        Me.optPL.Location = New System.Drawing.Point(12, 165)
        Me.optPL.Name = "optPL"
        Me.optPL.Size = New System.Drawing.Size(143, 17)
        Me.optPL.TabIndex = 8
        Me.optPL.Tag = "Поли"
        Me.optPL.Text = "Полилиния (POLYLINE)"
        Me.optPL.UseVisualStyleBackColor = True
        '
        'FrmFilterClass
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(285, 218)
        Me.Controls.Add(Me.optPL)
        Me.Controls.Add(Me.OptArc)
        Me.Controls.Add(Me.optElp)
        Me.Controls.Add(Me.optCir)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.optPnt)
        Me.Controls.Add(Me.optAll)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmFilterClass"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Фильтр примитивов"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents optAll As System.Windows.Forms.CheckBox
    Friend WithEvents optPnt As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optCir As System.Windows.Forms.CheckBox
    Friend WithEvents optElp As System.Windows.Forms.CheckBox
    Friend WithEvents OptArc As System.Windows.Forms.CheckBox
    Friend WithEvents optPL As System.Windows.Forms.CheckBox
End Class
