<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCatalog
    Inherits System.Windows.Forms.Form

    'Для переопределения dispose используется форма(Form), для очистки списка компонентов.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCatalog))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Dict_ElemType = New System.Windows.Forms.RadioButton()
        Me.Dict_EdIzm = New System.Windows.Forms.RadioButton()
        Me.Dict_Manufact = New System.Windows.Forms.RadioButton()
        Me.Dict_GOST_izd = New System.Windows.Forms.RadioButton()
        Me.Dicts_GOST_m = New System.Windows.Forms.RadioButton()
        Me.DictAngel = New System.Windows.Forms.RadioButton()
        Me.Dict_Diams = New System.Windows.Forms.RadioButton()
        Me.Disct_Maters = New System.Windows.Forms.RadioButton()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ListBox1)
        Me.Panel1.Controls.Add(Me.Splitter1)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(267, 626)
        Me.Panel1.TabIndex = 0
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(0, 323)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(267, 251)
        Me.ListBox1.TabIndex = 3
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 320)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(267, 3)
        Me.Splitter1.TabIndex = 2
        Me.Splitter1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 574)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(267, 52)
        Me.Panel2.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(178, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(77, 24)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Сохранить"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Controls.Add(Me.Dict_ElemType)
        Me.GroupBox1.Controls.Add(Me.Dict_EdIzm)
        Me.GroupBox1.Controls.Add(Me.Dict_Manufact)
        Me.GroupBox1.Controls.Add(Me.Dict_GOST_izd)
        Me.GroupBox1.Controls.Add(Me.Dicts_GOST_m)
        Me.GroupBox1.Controls.Add(Me.DictAngel)
        Me.GroupBox1.Controls.Add(Me.Dict_Diams)
        Me.GroupBox1.Controls.Add(Me.Disct_Maters)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(267, 320)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Словари "
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(134, 41)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 8
        '
        'Dict_ElemType
        '
        Me.Dict_ElemType.AutoSize = True
        Me.Dict_ElemType.ForeColor = System.Drawing.Color.Black
        Me.Dict_ElemType.Location = New System.Drawing.Point(12, 183)
        Me.Dict_ElemType.Name = "Dict_ElemType"
        Me.Dict_ElemType.Size = New System.Drawing.Size(97, 17)
        Me.Dict_ElemType.TabIndex = 7
        Me.Dict_ElemType.TabStop = True
        Me.Dict_ElemType.Tag = "8"
        Me.Dict_ElemType.Text = "Типы изделий"
        Me.Dict_ElemType.UseVisualStyleBackColor = True
        '
        'Dict_EdIzm
        '
        Me.Dict_EdIzm.AutoSize = True
        Me.Dict_EdIzm.ForeColor = System.Drawing.Color.Black
        Me.Dict_EdIzm.Location = New System.Drawing.Point(12, 157)
        Me.Dict_EdIzm.Name = "Dict_EdIzm"
        Me.Dict_EdIzm.Size = New System.Drawing.Size(129, 17)
        Me.Dict_EdIzm.TabIndex = 6
        Me.Dict_EdIzm.TabStop = True
        Me.Dict_EdIzm.Tag = "7"
        Me.Dict_EdIzm.Text = "Единицы измерения"
        Me.Dict_EdIzm.UseVisualStyleBackColor = True
        '
        'Dict_Manufact
        '
        Me.Dict_Manufact.AutoSize = True
        Me.Dict_Manufact.ForeColor = System.Drawing.Color.Black
        Me.Dict_Manufact.Location = New System.Drawing.Point(12, 134)
        Me.Dict_Manufact.Name = "Dict_Manufact"
        Me.Dict_Manufact.Size = New System.Drawing.Size(104, 17)
        Me.Dict_Manufact.TabIndex = 5
        Me.Dict_Manufact.TabStop = True
        Me.Dict_Manufact.Tag = "6"
        Me.Dict_Manufact.Text = "Производители"
        Me.Dict_Manufact.UseVisualStyleBackColor = True
        '
        'Dict_GOST_izd
        '
        Me.Dict_GOST_izd.AutoSize = True
        Me.Dict_GOST_izd.ForeColor = System.Drawing.Color.Black
        Me.Dict_GOST_izd.Location = New System.Drawing.Point(12, 111)
        Me.Dict_GOST_izd.Name = "Dict_GOST_izd"
        Me.Dict_GOST_izd.Size = New System.Drawing.Size(160, 17)
        Me.Dict_GOST_izd.TabIndex = 4
        Me.Dict_GOST_izd.TabStop = True
        Me.Dict_GOST_izd.Tag = "5"
        Me.Dict_GOST_izd.Text = "ГОСТы или ТУ на изделия"
        Me.Dict_GOST_izd.UseVisualStyleBackColor = True
        '
        'Dicts_GOST_m
        '
        Me.Dicts_GOST_m.AutoSize = True
        Me.Dicts_GOST_m.ForeColor = System.Drawing.Color.Black
        Me.Dicts_GOST_m.Location = New System.Drawing.Point(12, 88)
        Me.Dicts_GOST_m.Name = "Dicts_GOST_m"
        Me.Dicts_GOST_m.Size = New System.Drawing.Size(167, 17)
        Me.Dicts_GOST_m.TabIndex = 3
        Me.Dicts_GOST_m.TabStop = True
        Me.Dicts_GOST_m.Tag = "4"
        Me.Dicts_GOST_m.Text = "ГОСТы или ТУ на материал"
        Me.Dicts_GOST_m.UseVisualStyleBackColor = True
        '
        'DictAngel
        '
        Me.DictAngel.AutoSize = True
        Me.DictAngel.ForeColor = System.Drawing.Color.Black
        Me.DictAngel.Location = New System.Drawing.Point(12, 65)
        Me.DictAngel.Name = "DictAngel"
        Me.DictAngel.Size = New System.Drawing.Size(121, 17)
        Me.DictAngel.TabIndex = 2
        Me.DictAngel.TabStop = True
        Me.DictAngel.Tag = "3"
        Me.DictAngel.Text = "Углы стандартные"
        Me.DictAngel.UseVisualStyleBackColor = True
        '
        'Dict_Diams
        '
        Me.Dict_Diams.AutoSize = True
        Me.Dict_Diams.ForeColor = System.Drawing.Color.Black
        Me.Dict_Diams.Location = New System.Drawing.Point(12, 42)
        Me.Dict_Diams.Name = "Dict_Diams"
        Me.Dict_Diams.Size = New System.Drawing.Size(103, 17)
        Me.Dict_Diams.TabIndex = 1
        Me.Dict_Diams.TabStop = True
        Me.Dict_Diams.Tag = "2"
        Me.Dict_Diams.Text = "Диаметры для:"
        Me.Dict_Diams.UseVisualStyleBackColor = True
        '
        'Disct_Maters
        '
        Me.Disct_Maters.AutoSize = True
        Me.Disct_Maters.ForeColor = System.Drawing.Color.Black
        Me.Disct_Maters.Location = New System.Drawing.Point(12, 19)
        Me.Disct_Maters.Name = "Disct_Maters"
        Me.Disct_Maters.Size = New System.Drawing.Size(83, 17)
        Me.Disct_Maters.TabIndex = 0
        Me.Disct_Maters.TabStop = True
        Me.Disct_Maters.Tag = "1"
        Me.Disct_Maters.Text = "Материалы"
        Me.Disct_Maters.UseVisualStyleBackColor = True
        '
        'Splitter2
        '
        Me.Splitter2.Location = New System.Drawing.Point(267, 0)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(3, 626)
        Me.Splitter2.TabIndex = 1
        Me.Splitter2.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripComboBox1})
        Me.ToolStrip1.Location = New System.Drawing.Point(270, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(676, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "Добавить новое изделие"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.ToolTipText = "Удалить изделие"
        '
        'ToolStripComboBox1
        '
        Me.ToolStripComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBox1.Items.AddRange(New Object() {"<Все элементы>", "Трубы", "Отводы", "Перехода", "Неразъемные соединения", "Тройники", "Заглушки", "Краны", "Колодцы", "Кольда доборные", "", ""})
        Me.ToolStripComboBox1.Name = "ToolStripComboBox1"
        Me.ToolStripComboBox1.Size = New System.Drawing.Size(121, 25)
        '
        'FrmCatalog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(946, 626)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmCatalog"
        Me.Text = "FrmCatalog"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Dict_ElemType As System.Windows.Forms.RadioButton
    Friend WithEvents Dict_EdIzm As System.Windows.Forms.RadioButton
    Friend WithEvents Dict_Manufact As System.Windows.Forms.RadioButton
    Friend WithEvents Dict_GOST_izd As System.Windows.Forms.RadioButton
    Friend WithEvents Dicts_GOST_m As System.Windows.Forms.RadioButton
    Friend WithEvents DictAngel As System.Windows.Forms.RadioButton
    Friend WithEvents Dict_Diams As System.Windows.Forms.RadioButton
    Friend WithEvents Disct_Maters As System.Windows.Forms.RadioButton
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
End Class
