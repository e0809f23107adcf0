<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_POS_Piktes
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_POS_Piktes))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.BtnDw = New System.Windows.Forms.Button()
        Me.btnUP = New System.Windows.Forms.Button()
        Me.LU = New System.Windows.Forms.ListView()
        Me.IL = New System.Windows.Forms.ImageList(Me.components)
        Me.lab2 = New System.Windows.Forms.Label()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.LG = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.AddMater = New System.Windows.Forms.Button()
        Me.cmbZamMater = New System.Windows.Forms.ComboBox()
        Me.txtZamDia = New System.Windows.Forms.TextBox()
        Me.txtZamPesok = New System.Windows.Forms.TextBox()
        Me.txtZamVKK = New System.Windows.Forms.TextBox()
        Me.txtZamSosn = New System.Windows.Forms.TextBox()
        Me.txtZamS = New System.Windows.Forms.TextBox()
        Me.labZamPesok = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtVost_TR = New System.Windows.Forms.TextBox()
        Me.txtVost_MAG = New System.Windows.Forms.TextBox()
        Me.txtVost_VP = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtRazbor_TR = New System.Windows.Forms.TextBox()
        Me.txtRazbor_MAG = New System.Windows.Forms.TextBox()
        Me.txtRazbor_VP = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Razbtxt = New System.Windows.Forms.Label()
        Me.gRazr = New System.Windows.Forms.GroupBox()
        Me.cmbTypeKrepl = New System.Windows.Forms.ComboBox()
        Me.txtVlaga = New System.Windows.Forms.TextBox()
        Me.txtManual = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnWplan = New System.Windows.Forms.Button()
        Me.isposOtkos = New System.Windows.Forms.CheckBox()
        Me.isposKotlovan = New System.Windows.Forms.CheckBox()
        Me.txtposZaraza = New System.Windows.Forms.TextBox()
        Me.txtposWniz = New System.Windows.Forms.TextBox()
        Me.txtposH = New System.Windows.Forms.TextBox()
        Me.txtposW = New System.Windows.Forms.TextBox()
        Me.txtposLen = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.bImport = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Splitter3 = New System.Windows.Forms.Splitter()
        Me.panClient = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.gRazr.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.panClient.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Splitter2)
        Me.Panel1.Controls.Add(Me.LG)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(194, 538)
        Me.Panel1.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BtnDw)
        Me.Panel4.Controls.Add(Me.btnUP)
        Me.Panel4.Controls.Add(Me.LU)
        Me.Panel4.Controls.Add(Me.lab2)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 150)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(194, 388)
        Me.Panel4.TabIndex = 13
        '
        'BtnDw
        '
        Me.BtnDw.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnDw.BackColor = System.Drawing.Color.Transparent
        Me.BtnDw.Image = My.Resources.Resources.Dw
        Me.BtnDw.Location = New System.Drawing.Point(165, 8)
        Me.BtnDw.Name = "BtnDw"
        Me.BtnDw.Size = New System.Drawing.Size(23, 17)
        Me.BtnDw.TabIndex = 10
        Me.BtnDw.UseVisualStyleBackColor = False
        '
        'btnUP
        '
        Me.btnUP.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUP.BackColor = System.Drawing.Color.Transparent
        Me.btnUP.ForeColor = System.Drawing.Color.Black
        Me.btnUP.Image = My.Resources.Resources.Up
        Me.btnUP.Location = New System.Drawing.Point(136, 8)
        Me.btnUP.Name = "btnUP"
        Me.btnUP.Size = New System.Drawing.Size(23, 17)
        Me.btnUP.TabIndex = 11
        Me.btnUP.UseVisualStyleBackColor = False
        '
        'LU
        '
        Me.LU.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LU.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LU.GridLines = True
        Me.LU.LabelEdit = True
        Me.LU.Location = New System.Drawing.Point(0, 30)
        Me.LU.Name = "LU"
        Me.LU.Size = New System.Drawing.Size(194, 358)
        Me.LU.SmallImageList = Me.IL
        Me.LU.StateImageList = Me.IL
        Me.LU.TabIndex = 12
        Me.LU.UseCompatibleStateImageBehavior = False
        Me.LU.View = System.Windows.Forms.View.List
        '
        'IL
        '
        Me.IL.ImageStream = CType(resources.GetObject("IL.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IL.TransparentColor = System.Drawing.Color.Transparent
        Me.IL.Images.SetKeyName(0, "pos_Grup.png")
        Me.IL.Images.SetKeyName(1, "pos_Obj_Cir.png")
        Me.IL.Images.SetKeyName(2, "pos_Obj_Rect.png")
        Me.IL.Images.SetKeyName(3, "pos_Objline.png")
        '
        'lab2
        '
        Me.lab2.BackColor = System.Drawing.Color.SkyBlue
        Me.lab2.Dock = System.Windows.Forms.DockStyle.Top
        Me.lab2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lab2.Location = New System.Drawing.Point(0, 0)
        Me.lab2.Name = "lab2"
        Me.lab2.Size = New System.Drawing.Size(194, 30)
        Me.lab2.TabIndex = 8
        Me.lab2.Text = "Участки"
        Me.lab2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Splitter2
        '
        Me.Splitter2.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Location = New System.Drawing.Point(0, 144)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(194, 6)
        Me.Splitter2.TabIndex = 7
        Me.Splitter2.TabStop = False
        '
        'LG
        '
        Me.LG.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.LG.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LG.Dock = System.Windows.Forms.DockStyle.Top
        Me.LG.FullRowSelect = True
        Me.LG.GridLines = True
        Me.LG.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LG.LargeImageList = Me.IL
        Me.LG.Location = New System.Drawing.Point(0, 24)
        Me.LG.MultiSelect = False
        Me.LG.Name = "LG"
        Me.LG.Size = New System.Drawing.Size(194, 120)
        Me.LG.SmallImageList = Me.IL
        Me.LG.StateImageList = Me.IL
        Me.LG.TabIndex = 6
        Me.LG.UseCompatibleStateImageBehavior = False
        Me.LG.View = System.Windows.Forms.View.List
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.SkyBlue
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Группы"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Splitter1.Location = New System.Drawing.Point(194, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(5, 538)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GroupBox5)
        Me.Panel2.Controls.Add(Me.GroupBox4)
        Me.Panel2.Controls.Add(Me.GroupBox3)
        Me.Panel2.Controls.Add(Me.GroupBox2)
        Me.Panel2.Controls.Add(Me.gRazr)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(661, 461)
        Me.Panel2.TabIndex = 2
        '
        'GroupBox5
        '
        Me.GroupBox5.Location = New System.Drawing.Point(6, 349)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(273, 102)
        Me.GroupBox5.TabIndex = 18
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = " Крепления "
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.AddMater)
        Me.GroupBox4.Controls.Add(Me.cmbZamMater)
        Me.GroupBox4.Controls.Add(Me.txtZamDia)
        Me.GroupBox4.Controls.Add(Me.txtZamPesok)
        Me.GroupBox4.Controls.Add(Me.txtZamVKK)
        Me.GroupBox4.Controls.Add(Me.txtZamSosn)
        Me.GroupBox4.Controls.Add(Me.txtZamS)
        Me.GroupBox4.Controls.Add(Me.labZamPesok)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.Label24)
        Me.GroupBox4.Controls.Add(Me.Label25)
        Me.GroupBox4.Location = New System.Drawing.Point(285, 27)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(369, 208)
        Me.GroupBox4.TabIndex = 16
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = " Замещение "
        '
        'AddMater
        '
        Me.AddMater.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddMater.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.AddMater.ForeColor = System.Drawing.Color.Black
        Me.AddMater.Image = CType(resources.GetObject("AddMater.Image"), System.Drawing.Image)
        Me.AddMater.Location = New System.Drawing.Point(339, 42)
        Me.AddMater.Name = "AddMater"
        Me.AddMater.Size = New System.Drawing.Size(24, 23)
        Me.AddMater.TabIndex = 17
        Me.AddMater.UseVisualStyleBackColor = True
        '
        'cmbZamMater
        '
        Me.cmbZamMater.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbZamMater.FormattingEnabled = True
        Me.cmbZamMater.Items.AddRange(New Object() {"Вертикальные сетнки", "Деревянные", "Металлические ", "Рамное"})
        Me.cmbZamMater.Location = New System.Drawing.Point(159, 43)
        Me.cmbZamMater.MaxDropDownItems = 16
        Me.cmbZamMater.Name = "cmbZamMater"
        Me.cmbZamMater.Size = New System.Drawing.Size(174, 21)
        Me.cmbZamMater.TabIndex = 12
        '
        'txtZamDia
        '
        Me.txtZamDia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZamDia.Location = New System.Drawing.Point(159, 20)
        Me.txtZamDia.Name = "txtZamDia"
        Me.txtZamDia.Size = New System.Drawing.Size(204, 20)
        Me.txtZamDia.TabIndex = 16
        '
        'txtZamPesok
        '
        Me.txtZamPesok.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZamPesok.Location = New System.Drawing.Point(159, 154)
        Me.txtZamPesok.Name = "txtZamPesok"
        Me.txtZamPesok.Size = New System.Drawing.Size(204, 20)
        Me.txtZamPesok.TabIndex = 13
        '
        'txtZamVKK
        '
        Me.txtZamVKK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZamVKK.Location = New System.Drawing.Point(159, 125)
        Me.txtZamVKK.Name = "txtZamVKK"
        Me.txtZamVKK.Size = New System.Drawing.Size(204, 20)
        Me.txtZamVKK.TabIndex = 12
        '
        'txtZamSosn
        '
        Me.txtZamSosn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZamSosn.Location = New System.Drawing.Point(159, 95)
        Me.txtZamSosn.Name = "txtZamSosn"
        Me.txtZamSosn.Size = New System.Drawing.Size(204, 20)
        Me.txtZamSosn.TabIndex = 10
        '
        'txtZamS
        '
        Me.txtZamS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZamS.Location = New System.Drawing.Point(159, 69)
        Me.txtZamS.Name = "txtZamS"
        Me.txtZamS.Size = New System.Drawing.Size(204, 20)
        Me.txtZamS.TabIndex = 9
        '
        'labZamPesok
        '
        Me.labZamPesok.AutoSize = True
        Me.labZamPesok.Location = New System.Drawing.Point(10, 159)
        Me.labZamPesok.Name = "labZamPesok"
        Me.labZamPesok.Size = New System.Drawing.Size(110, 13)
        Me.labZamPesok.TabIndex = 6
        Me.labZamPesok.Text = "Засыпка песком, % "
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(10, 130)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(121, 13)
        Me.Label20.TabIndex = 5
        Me.Label20.Text = "Объем кам. и кол., м3"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(10, 104)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(131, 13)
        Me.Label22.TabIndex = 3
        Me.Label22.Text = "Площадь основания, м2"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(10, 76)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(118, 13)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Площадь сечения, м2"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(10, 52)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(57, 13)
        Me.Label24.TabIndex = 1
        Me.Label24.Text = "Материал"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(10, 26)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(75, 13)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Диаметр, мм"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.txtVost_TR)
        Me.GroupBox3.Controls.Add(Me.txtVost_MAG)
        Me.GroupBox3.Controls.Add(Me.txtVost_VP)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Location = New System.Drawing.Point(285, 349)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(369, 102)
        Me.GroupBox3.TabIndex = 17
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Разборка а/б покрытий"
        '
        'txtVost_TR
        '
        Me.txtVost_TR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVost_TR.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtVost_TR.Location = New System.Drawing.Point(159, 19)
        Me.txtVost_TR.Name = "txtVost_TR"
        Me.txtVost_TR.Size = New System.Drawing.Size(204, 20)
        Me.txtVost_TR.TabIndex = 12
        '
        'txtVost_MAG
        '
        Me.txtVost_MAG.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVost_MAG.BackColor = System.Drawing.Color.DarkGray
        Me.txtVost_MAG.Location = New System.Drawing.Point(159, 71)
        Me.txtVost_MAG.Name = "txtVost_MAG"
        Me.txtVost_MAG.Size = New System.Drawing.Size(204, 20)
        Me.txtVost_MAG.TabIndex = 10
        '
        'txtVost_VP
        '
        Me.txtVost_VP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVost_VP.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtVost_VP.Location = New System.Drawing.Point(159, 45)
        Me.txtVost_VP.Name = "txtVost_VP"
        Me.txtVost_VP.Size = New System.Drawing.Size(204, 20)
        Me.txtVost_VP.TabIndex = 9
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 78)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(82, 13)
        Me.Label10.TabIndex = 3
        Me.Label10.Text = "Магистраль, м"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(10, 52)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(127, 13)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "Внутрикварт. проезд, м"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(10, 26)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(62, 13)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Тротуар, м"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.txtRazbor_TR)
        Me.GroupBox2.Controls.Add(Me.txtRazbor_MAG)
        Me.GroupBox2.Controls.Add(Me.txtRazbor_VP)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.Razbtxt)
        Me.GroupBox2.Location = New System.Drawing.Point(285, 241)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(369, 102)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Разборка а/б покрытий"
        '
        'txtRazbor_TR
        '
        Me.txtRazbor_TR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRazbor_TR.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtRazbor_TR.Location = New System.Drawing.Point(159, 19)
        Me.txtRazbor_TR.Name = "txtRazbor_TR"
        Me.txtRazbor_TR.Size = New System.Drawing.Size(204, 20)
        Me.txtRazbor_TR.TabIndex = 12
        '
        'txtRazbor_MAG
        '
        Me.txtRazbor_MAG.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRazbor_MAG.BackColor = System.Drawing.Color.DarkGray
        Me.txtRazbor_MAG.Location = New System.Drawing.Point(159, 71)
        Me.txtRazbor_MAG.Name = "txtRazbor_MAG"
        Me.txtRazbor_MAG.Size = New System.Drawing.Size(204, 20)
        Me.txtRazbor_MAG.TabIndex = 10
        '
        'txtRazbor_VP
        '
        Me.txtRazbor_VP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRazbor_VP.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtRazbor_VP.Location = New System.Drawing.Point(159, 45)
        Me.txtRazbor_VP.Name = "txtRazbor_VP"
        Me.txtRazbor_VP.Size = New System.Drawing.Size(204, 20)
        Me.txtRazbor_VP.TabIndex = 9
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(10, 75)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 13)
        Me.Label16.TabIndex = 3
        Me.Label16.Text = "Магистраль, м"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(10, 52)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(127, 13)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "Внутрикварт. проезд, м"
        '
        'Razbtxt
        '
        Me.Razbtxt.AutoSize = True
        Me.Razbtxt.Location = New System.Drawing.Point(10, 26)
        Me.Razbtxt.Name = "Razbtxt"
        Me.Razbtxt.Size = New System.Drawing.Size(62, 13)
        Me.Razbtxt.TabIndex = 1
        Me.Razbtxt.Text = "Тротуар, м"
        '
        'gRazr
        '
        Me.gRazr.Controls.Add(Me.cmbTypeKrepl)
        Me.gRazr.Controls.Add(Me.txtVlaga)
        Me.gRazr.Controls.Add(Me.txtManual)
        Me.gRazr.Controls.Add(Me.Label11)
        Me.gRazr.Controls.Add(Me.Label13)
        Me.gRazr.Controls.Add(Me.Label14)
        Me.gRazr.Location = New System.Drawing.Point(6, 241)
        Me.gRazr.Name = "gRazr"
        Me.gRazr.Size = New System.Drawing.Size(273, 102)
        Me.gRazr.TabIndex = 16
        Me.gRazr.TabStop = False
        Me.gRazr.Text = " Разработка грунта "
        '
        'cmbTypeKrepl
        '
        Me.cmbTypeKrepl.FormattingEnabled = True
        Me.cmbTypeKrepl.Items.AddRange(New Object() {"Вертикальные сетнки", "Деревянные", "Металлические ", "Рамное", ""})
        Me.cmbTypeKrepl.Location = New System.Drawing.Point(99, 75)
        Me.cmbTypeKrepl.Name = "cmbTypeKrepl"
        Me.cmbTypeKrepl.Size = New System.Drawing.Size(168, 21)
        Me.cmbTypeKrepl.TabIndex = 11
        '
        'txtVlaga
        '
        Me.txtVlaga.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVlaga.Location = New System.Drawing.Point(159, 45)
        Me.txtVlaga.Name = "txtVlaga"
        Me.txtVlaga.Size = New System.Drawing.Size(108, 20)
        Me.txtVlaga.TabIndex = 10
        '
        'txtManual
        '
        Me.txtManual.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtManual.Location = New System.Drawing.Point(159, 19)
        Me.txtManual.Name = "txtManual"
        Me.txtManual.Size = New System.Drawing.Size(108, 20)
        Me.txtManual.TabIndex = 9
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 78)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(83, 13)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Тип креплений"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(10, 52)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(92, 13)
        Me.Label13.TabIndex = 3
        Me.Label13.Text = "Мокрый грунт, %"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(10, 26)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(63, 13)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Вручную, %"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnWplan)
        Me.GroupBox1.Controls.Add(Me.isposOtkos)
        Me.GroupBox1.Controls.Add(Me.isposKotlovan)
        Me.GroupBox1.Controls.Add(Me.txtposZaraza)
        Me.GroupBox1.Controls.Add(Me.txtposWniz)
        Me.GroupBox1.Controls.Add(Me.txtposH)
        Me.GroupBox1.Controls.Add(Me.txtposW)
        Me.GroupBox1.Controls.Add(Me.txtposLen)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 27)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(273, 208)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Траншея "
        '
        'btnWplan
        '
        Me.btnWplan.Location = New System.Drawing.Point(243, 68)
        Me.btnWplan.Name = "btnWplan"
        Me.btnWplan.Size = New System.Drawing.Size(24, 22)
        Me.btnWplan.TabIndex = 16
        Me.btnWplan.Text = "..."
        Me.btnWplan.UseVisualStyleBackColor = True
        '
        'isposOtkos
        '
        Me.isposOtkos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.isposOtkos.AutoSize = True
        Me.isposOtkos.Location = New System.Drawing.Point(159, 127)
        Me.isposOtkos.Name = "isposOtkos"
        Me.isposOtkos.Size = New System.Drawing.Size(15, 14)
        Me.isposOtkos.TabIndex = 15
        Me.isposOtkos.UseVisualStyleBackColor = True
        '
        'isposKotlovan
        '
        Me.isposKotlovan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.isposKotlovan.AutoSize = True
        Me.isposKotlovan.Location = New System.Drawing.Point(159, 23)
        Me.isposKotlovan.Name = "isposKotlovan"
        Me.isposKotlovan.Size = New System.Drawing.Size(15, 14)
        Me.isposKotlovan.TabIndex = 14
        Me.isposKotlovan.UseVisualStyleBackColor = True
        '
        'txtposZaraza
        '
        Me.txtposZaraza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtposZaraza.Location = New System.Drawing.Point(159, 173)
        Me.txtposZaraza.Name = "txtposZaraza"
        Me.txtposZaraza.Size = New System.Drawing.Size(108, 20)
        Me.txtposZaraza.TabIndex = 13
        '
        'txtposWniz
        '
        Me.txtposWniz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtposWniz.Location = New System.Drawing.Point(159, 147)
        Me.txtposWniz.Name = "txtposWniz"
        Me.txtposWniz.Size = New System.Drawing.Size(108, 20)
        Me.txtposWniz.TabIndex = 12
        '
        'txtposH
        '
        Me.txtposH.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtposH.Location = New System.Drawing.Point(159, 95)
        Me.txtposH.Name = "txtposH"
        Me.txtposH.Size = New System.Drawing.Size(108, 20)
        Me.txtposH.TabIndex = 10
        '
        'txtposW
        '
        Me.txtposW.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtposW.Location = New System.Drawing.Point(159, 69)
        Me.txtposW.Name = "txtposW"
        Me.txtposW.Size = New System.Drawing.Size(81, 20)
        Me.txtposW.TabIndex = 9
        '
        'txtposLen
        '
        Me.txtposLen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtposLen.Location = New System.Drawing.Point(159, 43)
        Me.txtposLen.Name = "txtposLen"
        Me.txtposLen.ReadOnly = True
        Me.txtposLen.Size = New System.Drawing.Size(108, 20)
        Me.txtposLen.TabIndex = 8
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 180)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(151, 13)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Мощность зараж. грунта, м "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 154)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(101, 13)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Ширина по низу, м"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(11, 127)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Откосы"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 102)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Глубина, м"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Ширина, м"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Длина, м"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Котлован"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.SkyBlue
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(661, 24)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Данные участка"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(323, 13)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(91, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Сохранить"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'bImport
        '
        Me.bImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bImport.Location = New System.Drawing.Point(502, 13)
        Me.bImport.Name = "bImport"
        Me.bImport.Size = New System.Drawing.Size(147, 23)
        Me.bImport.TabIndex = 0
        Me.bImport.Text = "В расчетный модуль"
        Me.bImport.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton3, Me.ToolStripButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(199, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(661, 25)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "Добавить участок ПОС, указав точки в плане"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton3.Text = "Добавить участок ПОС, указав на полилинию"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton2.Text = "Добавить зоны покрытия по учстку ПОС"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Button2)
        Me.Panel3.Controls.Add(Me.bImport)
        Me.Panel3.Controls.Add(Me.Button1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(199, 490)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(661, 48)
        Me.Panel3.TabIndex = 4
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(420, 13)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(76, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "В Excel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Splitter3
        '
        Me.Splitter3.BackColor = System.Drawing.Color.Black
        Me.Splitter3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter3.Location = New System.Drawing.Point(199, 486)
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(661, 4)
        Me.Splitter3.TabIndex = 5
        Me.Splitter3.TabStop = False
        '
        'panClient
        '
        Me.panClient.AutoScroll = True
        Me.panClient.Controls.Add(Me.Panel2)
        Me.panClient.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panClient.Location = New System.Drawing.Point(199, 25)
        Me.panClient.Name = "panClient"
        Me.panClient.Size = New System.Drawing.Size(661, 461)
        Me.panClient.TabIndex = 6
        '
        'Frm_POS_Piktes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(860, 538)
        Me.Controls.Add(Me.panClient)
        Me.Controls.Add(Me.Splitter3)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Frm_POS_Piktes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Проект огранизации строительства"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.gRazr.ResumeLayout(False)
        Me.gRazr.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.panClient.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents Splitter1 As System.Windows.Forms.Splitter
    Public WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents lab2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Splitter2 As System.Windows.Forms.Splitter
    Public WithEvents LG As System.Windows.Forms.ListView
    Public WithEvents IL As System.Windows.Forms.ImageList
    Public WithEvents bImport As System.Windows.Forms.Button
    Public WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents txtposZaraza As System.Windows.Forms.TextBox
    Public WithEvents txtposWniz As System.Windows.Forms.TextBox
    Public WithEvents txtposH As System.Windows.Forms.TextBox
    Public WithEvents txtposW As System.Windows.Forms.TextBox
    Public WithEvents txtposLen As System.Windows.Forms.TextBox
    Public WithEvents isposOtkos As System.Windows.Forms.CheckBox
    Public WithEvents isposKotlovan As System.Windows.Forms.CheckBox
    Public WithEvents BtnDw As System.Windows.Forms.Button
    Public WithEvents btnUP As System.Windows.Forms.Button
    Public WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Public WithEvents txtZamDia As System.Windows.Forms.TextBox
    Public WithEvents txtZamPesok As System.Windows.Forms.TextBox
    Public WithEvents txtZamVKK As System.Windows.Forms.TextBox
    Public WithEvents txtZamSosn As System.Windows.Forms.TextBox
    Public WithEvents txtZamS As System.Windows.Forms.TextBox
    Public WithEvents labZamPesok As System.Windows.Forms.Label
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents Label22 As System.Windows.Forms.Label
    Public WithEvents Label23 As System.Windows.Forms.Label
    Public WithEvents Label24 As System.Windows.Forms.Label
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Public WithEvents txtVost_TR As System.Windows.Forms.TextBox
    Public WithEvents txtVost_MAG As System.Windows.Forms.TextBox
    Public WithEvents txtVost_VP As System.Windows.Forms.TextBox
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents txtRazbor_TR As System.Windows.Forms.TextBox
    Public WithEvents txtRazbor_MAG As System.Windows.Forms.TextBox
    Public WithEvents txtRazbor_VP As System.Windows.Forms.TextBox
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents Razbtxt As System.Windows.Forms.Label
    Public WithEvents gRazr As System.Windows.Forms.GroupBox
    Public WithEvents cmbZamMater As System.Windows.Forms.ComboBox
    Public WithEvents cmbTypeKrepl As System.Windows.Forms.ComboBox
    Public WithEvents txtVlaga As System.Windows.Forms.TextBox
    Public WithEvents txtManual As System.Windows.Forms.TextBox
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Public WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents btnWplan As System.Windows.Forms.Button
    Public WithEvents LU As System.Windows.Forms.ListView
    Public WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Public WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Public WithEvents Panel4 As System.Windows.Forms.Panel
    Public WithEvents AddMater As System.Windows.Forms.Button
    Public WithEvents Panel3 As System.Windows.Forms.Panel
    Public WithEvents Button2 As System.Windows.Forms.Button
    Public WithEvents Splitter3 As System.Windows.Forms.Splitter
    Public WithEvents panClient As System.Windows.Forms.Panel
End Class
