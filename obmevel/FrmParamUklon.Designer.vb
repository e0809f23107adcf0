<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmParamUklon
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmParamUklon))
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.selectlem = New System.Windows.Forms.Label()
    Me.bOK = New System.Windows.Forms.Button()
    Me.bCancel = New System.Windows.Forms.Button()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.LV = New System.Windows.Forms.TextBox()
    Me.Splitter1 = New System.Windows.Forms.Splitter()
    Me.LP = New System.Windows.Forms.ListBox()
    Me.Panel3 = New System.Windows.Forms.Panel()
    Me.Label12 = New System.Windows.Forms.Label()
    Me.Label11 = New System.Windows.Forms.Label()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.Tp4 = New System.Windows.Forms.TextBox()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Tp3 = New System.Windows.Forms.TextBox()
    Me.Kopt = New System.Windows.Forms.Label()
    Me.Tp2 = New System.Windows.Forms.TextBox()
    Me.Kmin = New System.Windows.Forms.Label()
    Me.Tp1 = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Panel4 = New System.Windows.Forms.Panel()
    Me.Panel1.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.Panel3.SuspendLayout()
    Me.Panel4.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.Label1)
    Me.Panel1.Controls.Add(Me.selectlem)
    Me.Panel1.Controls.Add(Me.bOK)
    Me.Panel1.Controls.Add(Me.bCancel)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(0, 443)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(488, 62)
    Me.Panel1.TabIndex = 0
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.ForeColor = System.Drawing.Color.Green
    Me.Label1.Location = New System.Drawing.Point(12, 10)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(227, 13)
    Me.Label1.TabIndex = 3
    Me.Label1.Text = "Клавиши: DEL - удалить; F2 - изменить имя"
    '
    'selectlem
    '
    Me.selectlem.AutoSize = True
    Me.selectlem.ForeColor = System.Drawing.Color.Green
    Me.selectlem.Location = New System.Drawing.Point(12, 32)
    Me.selectlem.Name = "selectlem"
    Me.selectlem.Size = New System.Drawing.Size(95, 13)
    Me.selectlem.TabIndex = 2
    Me.selectlem.Text = "Выбран элемент:"
    '
    'bOK
    '
    Me.bOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.bOK.Location = New System.Drawing.Point(320, 27)
    Me.bOK.Name = "bOK"
    Me.bOK.Size = New System.Drawing.Size(75, 23)
    Me.bOK.TabIndex = 1
    Me.bOK.Text = "Сохранить"
    Me.bOK.UseVisualStyleBackColor = True
    '
    'bCancel
    '
    Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.bCancel.Location = New System.Drawing.Point(401, 27)
    Me.bCancel.Name = "bCancel"
    Me.bCancel.Size = New System.Drawing.Size(75, 23)
    Me.bCancel.TabIndex = 0
    Me.bCancel.Text = "Отменить"
    Me.bCancel.UseVisualStyleBackColor = True
    '
    'Panel2
    '
    Me.Panel2.Controls.Add(Me.LV)
    Me.Panel2.Controls.Add(Me.Splitter1)
    Me.Panel2.Controls.Add(Me.LP)
    Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel2.Location = New System.Drawing.Point(0, 0)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(488, 241)
    Me.Panel2.TabIndex = 1
    '
    'LV
    '
    Me.LV.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LV.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.LV.Location = New System.Drawing.Point(236, 0)
    Me.LV.Multiline = True
    Me.LV.Name = "LV"
    Me.LV.Size = New System.Drawing.Size(252, 241)
    Me.LV.TabIndex = 2
    Me.LV.Text = "Формат ввода данных" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      "Наружный диаметр : уклон" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      "Например так" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      "300 : 0,0030" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      "400 : 0,0025" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      "500 : 0,0125" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      "600 : 0,0130" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
      Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
    '
    'Splitter1
    '
    Me.Splitter1.Location = New System.Drawing.Point(233, 0)
    Me.Splitter1.Name = "Splitter1"
    Me.Splitter1.Size = New System.Drawing.Size(3, 241)
    Me.Splitter1.TabIndex = 1
    Me.Splitter1.TabStop = False
    '
    'LP
    '
    Me.LP.Dock = System.Windows.Forms.DockStyle.Left
    Me.LP.ForeColor = System.Drawing.Color.Green
    Me.LP.FormattingEnabled = True
    Me.LP.IntegralHeight = False
    Me.LP.Location = New System.Drawing.Point(0, 0)
    Me.LP.Name = "LP"
    Me.LP.Size = New System.Drawing.Size(233, 241)
    Me.LP.TabIndex = 0
    '
    'Panel3
    '
    Me.Panel3.Controls.Add(Me.Label12)
    Me.Panel3.Controls.Add(Me.Label11)
    Me.Panel3.Controls.Add(Me.Label10)
    Me.Panel3.Controls.Add(Me.Label7)
    Me.Panel3.Controls.Add(Me.Label3)
    Me.Panel3.Controls.Add(Me.Label9)
    Me.Panel3.Controls.Add(Me.Label8)
    Me.Panel3.Controls.Add(Me.Tp4)
    Me.Panel3.Controls.Add(Me.Label6)
    Me.Panel3.Controls.Add(Me.Label5)
    Me.Panel3.Controls.Add(Me.Label4)
    Me.Panel3.Controls.Add(Me.Tp3)
    Me.Panel3.Controls.Add(Me.Kopt)
    Me.Panel3.Controls.Add(Me.Tp2)
    Me.Panel3.Controls.Add(Me.Kmin)
    Me.Panel3.Controls.Add(Me.Tp1)
    Me.Panel3.Controls.Add(Me.Label2)
    Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
    Me.Panel3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Panel3.Location = New System.Drawing.Point(0, 0)
    Me.Panel3.Name = "Panel3"
    Me.Panel3.Size = New System.Drawing.Size(488, 202)
    Me.Panel3.TabIndex = 2
    '
    'Label12
    '
    Me.Label12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Label12.AutoSize = True
    Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.Label12.Location = New System.Drawing.Point(241, 183)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(240, 15)
    Me.Label12.TabIndex = 22
    Me.Label12.Text = "Формат строки Дн : Уклон (300 : 0,0030)"
    '
    'Label11
    '
    Me.Label11.AutoSize = True
    Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label11.Location = New System.Drawing.Point(12, 183)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(221, 15)
    Me.Label11.TabIndex = 21
    Me.Label11.Text = "4) Таблица индивидуальных правил: "
    '
    'Label10
    '
    Me.Label10.AutoSize = True
    Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label10.Location = New System.Drawing.Point(26, 148)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(230, 15)
    Me.Label10.TabIndex = 20
    Me.Label10.Text = "Двн. - внутренний диаметр трубы , мм"
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Label7.Location = New System.Drawing.Point(47, 129)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(131, 15)
    Me.Label7.TabIndex = 19
    Me.Label7.Text = "i опт.2 = Kопт.2 / Двн."
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Label3.Location = New System.Drawing.Point(47, 84)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(131, 15)
    Me.Label3.TabIndex = 18
    Me.Label3.Text = "i опт.1 = Kопт.1 / Двн."
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label9.Location = New System.Drawing.Point(12, 104)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(290, 15)
    Me.Label9.TabIndex = 17
    Me.Label9.Text = "3) Расчет оптимального уклона (для Дн⩾Дмакс.)"
    '
    'Label8
    '
    Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Label8.AutoSize = True
    Me.Label8.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label8.Location = New System.Drawing.Point(327, 162)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(79, 15)
    Me.Label8.TabIndex = 16
    Me.Label8.Text = "Д макс. (мм)"
    '
    'Tp4
    '
    Me.Tp4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Tp4.Location = New System.Drawing.Point(406, 159)
    Me.Tp4.Name = "Tp4"
    Me.Tp4.Size = New System.Drawing.Size(72, 21)
    Me.Tp4.TabIndex = 15
    Me.Tp4.Tag = "3"
    Me.Tp4.Text = "500"
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label6.Location = New System.Drawing.Point(12, 58)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(289, 15)
    Me.Label6.TabIndex = 13
    Me.Label6.Text = "2) Расчет оптимального уклона (для Дн<Дмакс.)"
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label5.ForeColor = System.Drawing.Color.Blue
    Me.Label5.Location = New System.Drawing.Point(47, 36)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(121, 15)
    Me.Label5.TabIndex = 12
    Me.Label5.Text = "i мин. = Kмин. / Двн."
    '
    'Label4
    '
    Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Label4.AutoSize = True
    Me.Label4.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Label4.Location = New System.Drawing.Point(357, 129)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(46, 15)
    Me.Label4.TabIndex = 11
    Me.Label4.Text = "Kопт.2"
    '
    'Tp3
    '
    Me.Tp3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Tp3.Location = New System.Drawing.Point(406, 126)
    Me.Tp3.Name = "Tp3"
    Me.Tp3.Size = New System.Drawing.Size(72, 21)
    Me.Tp3.TabIndex = 10
    Me.Tp3.Tag = "2"
    Me.Tp3.Text = "2,0"
    '
    'Kopt
    '
    Me.Kopt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Kopt.AutoSize = True
    Me.Kopt.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Kopt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Kopt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Kopt.Location = New System.Drawing.Point(357, 84)
    Me.Kopt.Name = "Kopt"
    Me.Kopt.Size = New System.Drawing.Size(46, 15)
    Me.Kopt.TabIndex = 9
    Me.Kopt.Text = "Kопт.1"
    '
    'Tp2
    '
    Me.Tp2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Tp2.Location = New System.Drawing.Point(406, 81)
    Me.Tp2.Name = "Tp2"
    Me.Tp2.Size = New System.Drawing.Size(72, 21)
    Me.Tp2.TabIndex = 8
    Me.Tp2.Tag = "1"
    Me.Tp2.Text = "2,5"
    '
    'Kmin
    '
    Me.Kmin.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Kmin.AutoSize = True
    Me.Kmin.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Kmin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Kmin.ForeColor = System.Drawing.Color.Blue
    Me.Kmin.Location = New System.Drawing.Point(363, 36)
    Me.Kmin.Name = "Kmin"
    Me.Kmin.Size = New System.Drawing.Size(41, 15)
    Me.Kmin.TabIndex = 7
    Me.Kmin.Text = "Kмин."
    '
    'Tp1
    '
    Me.Tp1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Tp1.Location = New System.Drawing.Point(406, 33)
    Me.Tp1.Name = "Tp1"
    Me.Tp1.Size = New System.Drawing.Size(72, 21)
    Me.Tp1.TabIndex = 6
    Me.Tp1.Tag = "0"
    Me.Tp1.Text = "1,0"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.Label2.Location = New System.Drawing.Point(12, 9)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(242, 15)
    Me.Label2.TabIndex = 4
    Me.Label2.Text = "1) Расчет минимального уклона (i мин.): "
    '
    'Panel4
    '
    Me.Panel4.Controls.Add(Me.Panel2)
    Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel4.Location = New System.Drawing.Point(0, 202)
    Me.Panel4.Name = "Panel4"
    Me.Panel4.Size = New System.Drawing.Size(488, 241)
    Me.Panel4.TabIndex = 3
    '
    'FrmParamUklon
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(488, 505)
    Me.Controls.Add(Me.Panel4)
    Me.Controls.Add(Me.Panel3)
    Me.Controls.Add(Me.Panel1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "FrmParamUklon"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Настройка правил уклонов для диаметров"
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.Panel2.ResumeLayout(False)
    Me.Panel2.PerformLayout()
    Me.Panel3.ResumeLayout(False)
    Me.Panel3.PerformLayout()
    Me.Panel4.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Panel1 As Panel
  Friend WithEvents bOK As Button
  Friend WithEvents bCancel As Button
  Friend WithEvents Panel2 As Panel
  Friend WithEvents Splitter1 As Splitter
  Friend WithEvents LP As ListBox
  Friend WithEvents LV As TextBox
  Friend WithEvents selectlem As Label
  Friend WithEvents Label1 As Label
  Friend WithEvents Panel3 As Panel
  Friend WithEvents Label10 As Label
  Friend WithEvents Label7 As Label
  Friend WithEvents Label3 As Label
  Friend WithEvents Label9 As Label
  Friend WithEvents Label8 As Label
  Friend WithEvents Tp4 As TextBox
  Friend WithEvents Label6 As Label
  Friend WithEvents Label5 As Label
  Friend WithEvents Label4 As Label
  Friend WithEvents Tp3 As TextBox
  Friend WithEvents Kopt As Label
  Friend WithEvents Tp2 As TextBox
  Friend WithEvents Kmin As Label
  Friend WithEvents Tp1 As TextBox
  Friend WithEvents Label2 As Label
  Friend WithEvents Panel4 As Panel
  Friend WithEvents Label12 As Label
  Friend WithEvents Label11 As Label
End Class
