<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPosTroinik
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPosTroinik))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.bOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListVariants = New System.Windows.Forms.ListBox()
        Me.Montazh_Image = New System.Windows.Forms.PictureBox()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Variants_Montazh = New System.Windows.Forms.ImageList(Me.components)
        Me.cbKran = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbZagl = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Montazh_Image, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.bOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 326)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(716, 50)
        Me.Panel1.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(623, 15)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(81, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Отмена"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'bOK
        '
        Me.bOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bOK.Enabled = False
        Me.bOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.bOK.Location = New System.Drawing.Point(510, 15)
        Me.bOK.Name = "bOK"
        Me.bOK.Size = New System.Drawing.Size(98, 23)
        Me.bOK.TabIndex = 0
        Me.bOK.Text = "Разместить"
        Me.bOK.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbZagl)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cbKran)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ListVariants)
        Me.GroupBox1.Controls.Add(Me.Montazh_Image)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(716, 326)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ВАРИАНТЫ РАЗМЕЩЕНИЯ ЭЛЕМЕНТОВ"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(25, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(267, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Типовые варианты размещения элементов"
        '
        'ListVariants
        '
        Me.ListVariants.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ListVariants.FormattingEnabled = True
        Me.ListVariants.ItemHeight = 14
        Me.ListVariants.Items.AddRange(New Object() {"01. [Тр.отв.]", "02. [Тр.отв.]->[кран]", "03. [Тр.отв.]->[возд. кран]", "04. [Тр.отв.]->[кран возд.]", "05. [Тр.отв.]->[возд.]->[кран]", "06. [Тр.отв.]->[кран]->[возд.]", "07. [Тр.отв.]->[возд.]->[кран]->[возд.]", "08. [Тр.отв.парал.]->[кран]->[отвод]", "09. [Тр.отв.парал.]->[возд. кран]->[отвод]", "10. [Тр.отв.парал.]->[кран возд.]->[отвод]", "11. [Тр.отв.парал.]->[кран]->[возд]->[отвод]", "12. [Тр.отв.парал.]->[возд.]->[кран]->[отвод]", "13. [Тр.отв.парал.]->[возд.]->[кран]->[возд.]->[отвод]", "14. [Тр.отв.парал.]->[отвод]->[кран]", "15. [Тр.отв.парал.]->[отвод]->[кран возд.]", "16. [Тр.отв.парал.]->[отвод]->[возд. кран]", "17. [Тр.отв.парал.]->[отвод]->[кран]->[возд.]", "18. [Тр.отв.парал.]->[отвод]->[возд.]->[кран]", "19. [Тр.отв.парал.]->[отвод]->[возд.]->[кран]-> [возд.]"})
        Me.ListVariants.Location = New System.Drawing.Point(28, 130)
        Me.ListVariants.Name = "ListVariants"
        Me.ListVariants.Size = New System.Drawing.Size(415, 186)
        Me.ListVariants.TabIndex = 7
        '
        'Montazh_Image
        '
        Me.Montazh_Image.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Montazh_Image.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Montazh_Image.Image = CType(resources.GetObject("Montazh_Image.Image"), System.Drawing.Image)
        Me.Montazh_Image.Location = New System.Drawing.Point(456, 12)
        Me.Montazh_Image.Name = "Montazh_Image"
        Me.Montazh_Image.Size = New System.Drawing.Size(250, 250)
        Me.Montazh_Image.TabIndex = 4
        Me.Montazh_Image.TabStop = False
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RadioButton4.Location = New System.Drawing.Point(28, 90)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(422, 17)
        Me.RadioButton4.TabIndex = 3
        Me.RadioButton4.Tag = "4"
        Me.RadioButton4.Text = "Ответвление параллельно ПРОТИВ направления трассы  (для ""Воздушника"")"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RadioButton3.Location = New System.Drawing.Point(28, 67)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(395, 17)
        Me.RadioButton3.TabIndex = 2
        Me.RadioButton3.Tag = "3"
        Me.RadioButton3.Text = "Ответвление параллельно ПО направлению трассы  (для ""Воздушника"")"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RadioButton2.Location = New System.Drawing.Point(28, 21)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(218, 17)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Tag = "1"
        Me.RadioButton2.Text = "Ответвление ВНИЗ (для ""Спускника"")"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RadioButton1.Location = New System.Drawing.Point(28, 44)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(231, 17)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.Tag = "2"
        Me.RadioButton1.Text = "Ответвление ВВЕРХ (для ""Воздушника"")"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Variants_Montazh
        '
        Me.Variants_Montazh.ImageStream = CType(resources.GetObject("Variants_Montazh.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Variants_Montazh.TransparentColor = System.Drawing.Color.Transparent
        Me.Variants_Montazh.Images.SetKeyName(0, "v_01.png")
        Me.Variants_Montazh.Images.SetKeyName(1, "v_02.png")
        Me.Variants_Montazh.Images.SetKeyName(2, "v_03.png")
        Me.Variants_Montazh.Images.SetKeyName(3, "v_04.png")
        Me.Variants_Montazh.Images.SetKeyName(4, "v_05.png")
        Me.Variants_Montazh.Images.SetKeyName(5, "v_06.png")
        Me.Variants_Montazh.Images.SetKeyName(6, "v_07.png")
        Me.Variants_Montazh.Images.SetKeyName(7, "v_08.png")
        Me.Variants_Montazh.Images.SetKeyName(8, "v_09.png")
        Me.Variants_Montazh.Images.SetKeyName(9, "v_10.png")
        Me.Variants_Montazh.Images.SetKeyName(10, "v_11.png")
        Me.Variants_Montazh.Images.SetKeyName(11, "v_12.png")
        Me.Variants_Montazh.Images.SetKeyName(12, "v_13.png")
        Me.Variants_Montazh.Images.SetKeyName(13, "v_14.png")
        Me.Variants_Montazh.Images.SetKeyName(14, "v_15.png")
        Me.Variants_Montazh.Images.SetKeyName(15, "v_16.png")
        Me.Variants_Montazh.Images.SetKeyName(16, "v_17.png")
        Me.Variants_Montazh.Images.SetKeyName(17, "v_18.png")
        Me.Variants_Montazh.Images.SetKeyName(18, "v_19.png")
        '
        'cbKran
        '
        Me.cbKran.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbKran.FormattingEnabled = True
        Me.cbKran.Items.AddRange(New Object() {"Балломакс", "Ситал"})
        Me.cbKran.Location = New System.Drawing.Point(547, 270)
        Me.cbKran.Name = "cbKran"
        Me.cbKran.Size = New System.Drawing.Size(157, 21)
        Me.cbKran.Sorted = True
        Me.cbKran.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(453, 270)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Марка крана:"
        '
        'cbZagl
        '
        Me.cbZagl.AutoSize = True
        Me.cbZagl.Location = New System.Drawing.Point(547, 297)
        Me.cbZagl.Name = "cbZagl"
        Me.cbZagl.Size = New System.Drawing.Size(131, 17)
        Me.cbZagl.TabIndex = 11
        Me.cbZagl.Text = "С мет. заглужкой"
        Me.cbZagl.UseVisualStyleBackColor = True
        '
        'FrmPosTroinik
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(716, 376)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmPosTroinik"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Способ размещения"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.Montazh_Image, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Montazh_Image As System.Windows.Forms.PictureBox
    Friend WithEvents Variants_Montazh As System.Windows.Forms.ImageList
    Friend WithEvents ListVariants As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbZagl As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbKran As System.Windows.Forms.ComboBox
End Class
