Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        '
        'Cat_Solutions
        '
        Me.Cat_Solutions.Text = "ToolStripButton13"
        Me.Cat_Solutions.ToolTipText = "Проектируемые решения"
        '
        'Cat_Secs
        '
        Me.Cat_Secs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_Secs.Image = CType(resources.GetObject("Cat_Secs.Image"), System.Drawing.Image)
        Me.Cat_Secs.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_Secs.Name = "Cat_Secs"
        Me.Cat_Secs.Size = New System.Drawing.Size(23, 22)
        Me.Cat_Secs.Text = "ToolStripButton12"
        Me.Cat_Secs.ToolTipText = "Конструкции поперечных сечений"
        '
        'cat_ts1
        '
        Me.cat_ts1.Name = "cat_ts1"
        Me.cat_ts1.Size = New System.Drawing.Size(6, 25)
        '
        'Cat_loaders
        '
        Me.Cat_loaders.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_loaders.Image = CType(resources.GetObject("Cat_loaders.Image"), System.Drawing.Image)
        Me.Cat_loaders.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_loaders.Name = "Cat_loaders"
        Me.Cat_loaders.Size = New System.Drawing.Size(23, 22)
        Me.Cat_loaders.Text = "ToolStripButton15"
        Me.Cat_loaders.ToolTipText = "Исходные данные"
        '
        'Cat_Settings
        '
        Me.Cat_Settings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_Settings.Image = CType(resources.GetObject("Cat_Settings.Image"), System.Drawing.Image)
        Me.Cat_Settings.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_Settings.Name = "Cat_Settings"
        Me.Cat_Settings.Size = New System.Drawing.Size(23, 22)
        Me.Cat_Settings.Text = "ToolStripButton14"
        Me.Cat_Settings.ToolTipText = "Настройки"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'Cat_DataBase
        '
        Me.Cat_DataBase.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_DataBase.Image = CType(resources.GetObject("Cat_DataBase.Image"), System.Drawing.Image)
        Me.Cat_DataBase.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_DataBase.Name = "Cat_DataBase"
        Me.Cat_DataBase.Size = New System.Drawing.Size(23, 22)
        Me.Cat_DataBase.Text = "ToolStripButton20"
        Me.Cat_DataBase.ToolTipText = "База строительных материалов"
        '
        'Cat_Shapes
        '
        Me.Cat_Shapes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_Shapes.Image = CType(resources.GetObject("Cat_Shapes.Image"), System.Drawing.Image)
        Me.Cat_Shapes.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_Shapes.Name = "Cat_Shapes"
        Me.Cat_Shapes.Size = New System.Drawing.Size(23, 22)
        Me.Cat_Shapes.Text = "Шапки профильных таблиц"
        '
        'Cat_OSN
        '
        Me.Cat_OSN.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_OSN.Image = CType(resources.GetObject("Cat_OSN.Image"), System.Drawing.Image)
        Me.Cat_OSN.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_OSN.Name = "Cat_OSN"
        Me.Cat_OSN.Size = New System.Drawing.Size(23, 22)
        Me.Cat_OSN.Text = "Основные штампы"
        '
        'cat_ts2
        '
        Me.cat_ts2.Name = "cat_ts2"
        Me.cat_ts2.Size = New System.Drawing.Size(6, 25)
        '
        'optFind
        '
        Me.optFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.optFind.Image = CType(resources.GetObject("optFind.Image"), System.Drawing.Image)
        Me.optFind.ImageTransparentColor = System.Drawing.Color.White
        Me.optFind.Name = "optFind"
        Me.optFind.Size = New System.Drawing.Size(23, 22)
        Me.optFind.Text = "Отобрать сети по имени или типу"
        '
        'cat_FinderKey
        '
        Me.cat_FinderKey.Name = "cat_FinderKey"
        Me.cat_FinderKey.Size = New System.Drawing.Size(100, 23)
        Me.cat_FinderKey.Visible = False
        '
        'cat_filterType
        '
        Me.cat_filterType.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cat_filterType.Image = CType(resources.GetObject("cat_filterType.Image"), System.Drawing.Image)
        Me.cat_filterType.ImageTransparentColor = System.Drawing.Color.White
        Me.cat_filterType.Name = "cat_filterType"
        Me.cat_filterType.Size = New System.Drawing.Size(29, 22)
        Me.cat_filterType.Text = "ToolStripDropDownButton2"
        Me.cat_filterType.ToolTipText = "Показать сети по типу"
        Me.cat_filterType.Visible = False
        '
        'BA
        '
        Me.BA.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BA.Location = New System.Drawing.Point(110, 170)
        Me.BA.Name = "BA"
        Me.BA.Size = New System.Drawing.Size(75, 23)
        Me.BA.TabIndex = 3
        Me.BA.Text = "Button1"
        Me.BA.UseVisualStyleBackColor = True
        Me.BA.Visible = False
        '
        'p_profil
        '
        Me.p_profil.Controls.Add(Me.tabs)
        Me.p_profil.Dock = System.Windows.Forms.DockStyle.Fill
        Me.p_profil.Location = New System.Drawing.Point(280, 0)
        Me.p_profil.Name = "p_profil"
        Me.p_profil.Size = New System.Drawing.Size(1345, 558)
        Me.p_profil.TabIndex = 18
        '
        'tabs
        '
        Me.tabs.Controls.Add(Me.tabImage)
        Me.tabs.Controls.Add(Me.tabSpecifications)
        Me.tabs.Controls.Add(Me.TabColodec)
        Me.tabs.Controls.Add(Me.tabSolutionArhives)
        Me.tabs.Controls.Add(Me.tabDwgs)
        Me.tabs.Controls.Add(Me.TabUser)
        Me.tabs.Controls.Add(Me.tabProj)
        Me.tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabs.Location = New System.Drawing.Point(0, 0)
        Me.tabs.Name = "tabs"
        Me.tabs.SelectedIndex = 0
        Me.tabs.Size = New System.Drawing.Size(1345, 558)
        Me.tabs.TabIndex = 3
        '
        'tabImage
        '
        Me.tabImage.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tabImage.Controls.Add(Me.Panel9)
        Me.tabImage.Controls.Add(Me.Splitter5)
        Me.tabImage.Controls.Add(Me.POS_PANEL)
        Me.tabImage.Controls.Add(Me.ToolProfil)
        Me.tabImage.Location = New System.Drawing.Point(4, 22)
        Me.tabImage.Name = "tabImage"
        Me.tabImage.Padding = New System.Windows.Forms.Padding(3)
        Me.tabImage.Size = New System.Drawing.Size(1337, 532)
        Me.tabImage.TabIndex = 0
        Me.tabImage.Text = "Изображение [объект не выбран]"
        Me.tabImage.UseVisualStyleBackColor = True
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.Split_box_win_23_09)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(3, 28)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(1035, 501)
        Me.Panel9.TabIndex = 35
        '
        'Split_box_win_23_09
        '
        Me.Split_box_win_23_09.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.Split_box_win_23_09.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Split_box_win_23_09.Location = New System.Drawing.Point(0, 0)
        Me.Split_box_win_23_09.Name = "Split_box_win_23_09"
        Me.Split_box_win_23_09.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Split_box_win_23_09.Panel1
        '
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_TabData)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.PeresCount)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.BF_I)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.FontPlan)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_Tabl_profil)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.BA)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_FIO)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.BF2)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.BF1)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_naPov)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_Mark)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_Hol)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_pro)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_Per)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_Red)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.FN_MARK)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.Drw_Blk)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.BF)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.TxtNumCol)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.SecNames)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.BFB)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.LMark)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.TreeData)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.panSecModel)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.sol3dWarn)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.LHT)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.multiEdit)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.L_Spec)
        Me.Split_box_win_23_09.Panel1.Controls.Add(Me.pBox)
        Me.Split_box_win_23_09.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        '
        'Split_box_win_23_09.Panel2
        '
        Me.Split_box_win_23_09.Panel2.Controls.Add(Me.ToolPlanFilter)
        Me.Split_box_win_23_09.Panel2.Controls.Add(Me.bPlan)
        Me.Split_box_win_23_09.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Split_box_win_23_09.Panel2MinSize = 1
        Me.Split_box_win_23_09.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Split_box_win_23_09.Size = New System.Drawing.Size(1035, 501)
        Me.Split_box_win_23_09.SplitterDistance = 292
        Me.Split_box_win_23_09.TabIndex = 10
        '
        'Drw_TabData
        '
        Me.Drw_TabData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_TabData.AutoSize = True
        Me.Drw_TabData.BackColor = System.Drawing.Color.White
        Me.Drw_TabData.Checked = True
        Me.Drw_TabData.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_TabData.Location = New System.Drawing.Point(936, 233)
        Me.Drw_TabData.Name = "Drw_TabData"
        Me.Drw_TabData.Size = New System.Drawing.Size(93, 17)
        Me.Drw_TabData.TabIndex = 37
        Me.Drw_TabData.Text = "Данные сети"
        Me.Drw_TabData.UseVisualStyleBackColor = True
        Me.Drw_TabData.Visible = False
        '
        'PeresCount
        '
        Me.PeresCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PeresCount.AutoSize = True
        Me.PeresCount.BackColor = System.Drawing.Color.RoyalBlue
        Me.PeresCount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PeresCount.ForeColor = System.Drawing.Color.White
        Me.PeresCount.Location = New System.Drawing.Point(5, 266)
        Me.PeresCount.Name = "PeresCount"
        Me.PeresCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PeresCount.Size = New System.Drawing.Size(36, 13)
        Me.PeresCount.TabIndex = 36
        Me.PeresCount.Text = "peres:"
        '
        'BF_I
        '
        Me.BF_I.Font = New System.Drawing.Font("Courier New", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BF_I.Location = New System.Drawing.Point(483, 63)
        Me.BF_I.Name = "BF_I"
        Me.BF_I.Size = New System.Drawing.Size(90, 31)
        Me.BF_I.TabIndex = 31
        Me.BF_I.Text = "BF_I"
        Me.BF_I.UseVisualStyleBackColor = True
        Me.BF_I.Visible = False
        '
        'FontPlan
        '
        Me.FontPlan.AutoSize = True
        Me.FontPlan.Location = New System.Drawing.Point(387, 173)
        Me.FontPlan.Name = "FontPlan"
        Me.FontPlan.Size = New System.Drawing.Size(49, 13)
        Me.FontPlan.TabIndex = 9
        Me.FontPlan.Text = "FontPlan"
        Me.FontPlan.Visible = False
        '
        'Drw_Tabl_profil
        '
        Me.Drw_Tabl_profil.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_Tabl_profil.AutoSize = True
        Me.Drw_Tabl_profil.BackColor = System.Drawing.Color.White
        Me.Drw_Tabl_profil.Checked = True
        Me.Drw_Tabl_profil.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_Tabl_profil.Location = New System.Drawing.Point(895, 210)
        Me.Drw_Tabl_profil.Name = "Drw_Tabl_profil"
        Me.Drw_Tabl_profil.Size = New System.Drawing.Size(134, 17)
        Me.Drw_Tabl_profil.TabIndex = 30
        Me.Drw_Tabl_profil.Text = "Профильная таблица"
        Me.Drw_Tabl_profil.UseVisualStyleBackColor = True
        Me.Drw_Tabl_profil.Visible = False
        '
        'Drw_FIO
        '
        Me.Drw_FIO.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_FIO.AutoSize = True
        Me.Drw_FIO.BackColor = System.Drawing.Color.White
        Me.Drw_FIO.Checked = True
        Me.Drw_FIO.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_FIO.Location = New System.Drawing.Point(912, 256)
        Me.Drw_FIO.Name = "Drw_FIO"
        Me.Drw_FIO.Size = New System.Drawing.Size(117, 17)
        Me.Drw_FIO.TabIndex = 29
        Me.Drw_FIO.Text = "ФИО автора сети"
        Me.Drw_FIO.UseVisualStyleBackColor = True
        Me.Drw_FIO.Visible = False
        '
        'BF2
        '
        Me.BF2.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BF2.Location = New System.Drawing.Point(387, 101)
        Me.BF2.Name = "BF2"
        Me.BF2.Size = New System.Drawing.Size(90, 31)
        Me.BF2.TabIndex = 28
        Me.BF2.Text = "0000"
        Me.BF2.UseVisualStyleBackColor = True
        Me.BF2.Visible = False
        '
        'BF1
        '
        Me.BF1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BF1.Location = New System.Drawing.Point(387, 63)
        Me.BF1.Name = "BF1"
        Me.BF1.Size = New System.Drawing.Size(90, 31)
        Me.BF1.TabIndex = 27
        Me.BF1.Text = "BF1"
        Me.BF1.UseVisualStyleBackColor = True
        Me.BF1.Visible = False
        '
        'Drw_naPov
        '
        Me.Drw_naPov.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_naPov.AutoSize = True
        Me.Drw_naPov.BackColor = System.Drawing.Color.White
        Me.Drw_naPov.Checked = True
        Me.Drw_naPov.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_naPov.Location = New System.Drawing.Point(922, 187)
        Me.Drw_naPov.Name = "Drw_naPov"
        Me.Drw_naPov.Size = New System.Drawing.Size(107, 17)
        Me.Drw_naPov.TabIndex = 26
        Me.Drw_naPov.Text = "На поверхности"
        Me.Drw_naPov.UseVisualStyleBackColor = True
        Me.Drw_naPov.Visible = False
        '
        'Drw_Mark
        '
        Me.Drw_Mark.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_Mark.AutoSize = True
        Me.Drw_Mark.BackColor = System.Drawing.Color.White
        Me.Drw_Mark.Checked = True
        Me.Drw_Mark.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_Mark.Location = New System.Drawing.Point(907, 161)
        Me.Drw_Mark.Name = "Drw_Mark"
        Me.Drw_Mark.Size = New System.Drawing.Size(122, 17)
        Me.Drw_Mark.TabIndex = 24
        Me.Drw_Mark.Text = "Маркер подсказок"
        Me.Drw_Mark.UseVisualStyleBackColor = True
        Me.Drw_Mark.Visible = False
        '
        'Drw_Hol
        '
        Me.Drw_Hol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_Hol.AutoSize = True
        Me.Drw_Hol.BackColor = System.Drawing.Color.White
        Me.Drw_Hol.Checked = True
        Me.Drw_Hol.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_Hol.Location = New System.Drawing.Point(893, 136)
        Me.Drw_Hol.Name = "Drw_Hol"
        Me.Drw_Hol.Size = New System.Drawing.Size(136, 17)
        Me.Drw_Hol.TabIndex = 23
        Me.Drw_Hol.Text = """Расстояния в свету"""
        Me.Drw_Hol.UseVisualStyleBackColor = True
        Me.Drw_Hol.Visible = False
        '
        'Drw_pro
        '
        Me.Drw_pro.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_pro.AutoSize = True
        Me.Drw_pro.BackColor = System.Drawing.Color.White
        Me.Drw_pro.Checked = True
        Me.Drw_pro.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_pro.Location = New System.Drawing.Point(937, 110)
        Me.Drw_pro.Name = "Drw_pro"
        Me.Drw_pro.Size = New System.Drawing.Size(92, 17)
        Me.Drw_pro.TabIndex = 22
        Me.Drw_pro.Text = "Проект. сеть"
        Me.Drw_pro.UseVisualStyleBackColor = True
        Me.Drw_pro.Visible = False
        '
        'Drw_Per
        '
        Me.Drw_Per.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_Per.AutoSize = True
        Me.Drw_Per.BackColor = System.Drawing.Color.White
        Me.Drw_Per.Checked = True
        Me.Drw_Per.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_Per.Location = New System.Drawing.Point(938, 87)
        Me.Drw_Per.Name = "Drw_Per"
        Me.Drw_Per.Size = New System.Drawing.Size(91, 17)
        Me.Drw_Per.TabIndex = 21
        Me.Drw_Per.Text = """Пересечки"""
        Me.Drw_Per.UseVisualStyleBackColor = True
        Me.Drw_Per.Visible = False
        '
        'Drw_Red
        '
        Me.Drw_Red.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_Red.AutoSize = True
        Me.Drw_Red.BackColor = System.Drawing.Color.White
        Me.Drw_Red.Checked = True
        Me.Drw_Red.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_Red.Location = New System.Drawing.Point(900, 63)
        Me.Drw_Red.Name = "Drw_Red"
        Me.Drw_Red.Size = New System.Drawing.Size(129, 17)
        Me.Drw_Red.TabIndex = 20
        Me.Drw_Red.Text = "Земля планируемая"
        Me.Drw_Red.UseVisualStyleBackColor = True
        Me.Drw_Red.Visible = False
        '
        'FN_MARK
        '
        Me.FN_MARK.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FN_MARK.Location = New System.Drawing.Point(283, 101)
        Me.FN_MARK.Name = "FN_MARK"
        Me.FN_MARK.Size = New System.Drawing.Size(98, 31)
        Me.FN_MARK.TabIndex = 11
        Me.FN_MARK.Text = "FN_MARK"
        Me.FN_MARK.UseVisualStyleBackColor = True
        Me.FN_MARK.Visible = False
        '
        'Drw_Blk
        '
        Me.Drw_Blk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Drw_Blk.AutoSize = True
        Me.Drw_Blk.BackColor = System.Drawing.Color.White
        Me.Drw_Blk.Checked = True
        Me.Drw_Blk.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Drw_Blk.Location = New System.Drawing.Point(890, 38)
        Me.Drw_Blk.Name = "Drw_Blk"
        Me.Drw_Blk.Size = New System.Drawing.Size(139, 17)
        Me.Drw_Blk.TabIndex = 19
        Me.Drw_Blk.Text = "Земля существующая"
        Me.Drw_Blk.UseVisualStyleBackColor = True
        Me.Drw_Blk.Visible = False
        '
        'BF
        '
        Me.BF.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BF.Location = New System.Drawing.Point(283, 63)
        Me.BF.Name = "BF"
        Me.BF.Size = New System.Drawing.Size(98, 31)
        Me.BF.TabIndex = 1
        Me.BF.Text = "Button1"
        Me.BF.UseVisualStyleBackColor = True
        Me.BF.Visible = False
        '
        'TxtNumCol
        '
        Me.TxtNumCol.AutoSize = True
        Me.TxtNumCol.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TxtNumCol.ForeColor = System.Drawing.Color.Blue
        Me.TxtNumCol.Location = New System.Drawing.Point(387, 38)
        Me.TxtNumCol.Name = "TxtNumCol"
        Me.TxtNumCol.Size = New System.Drawing.Size(87, 19)
        Me.TxtNumCol.TabIndex = 18
        Me.TxtNumCol.Text = "TxtNumCol"
        Me.TxtNumCol.Visible = False
        '
        'SecNames
        '
        Me.SecNames.Location = New System.Drawing.Point(387, 140)
        Me.SecNames.Name = "SecNames"
        Me.SecNames.Size = New System.Drawing.Size(90, 30)
        Me.SecNames.TabIndex = 8
        Me.SecNames.Visible = False
        '
        'BFB
        '
        Me.BFB.BackColor = System.Drawing.Color.SteelBlue
        Me.BFB.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BFB.Location = New System.Drawing.Point(387, 188)
        Me.BFB.Name = "BFB"
        Me.BFB.Size = New System.Drawing.Size(165, 32)
        Me.BFB.TabIndex = 5
        Me.BFB.Text = "Цвет выделения участка"
        Me.BFB.UseVisualStyleBackColor = False
        Me.BFB.Visible = False
        '
        'LMark
        '
        Me.LMark.AutoSize = True
        Me.LMark.Location = New System.Drawing.Point(387, 17)
        Me.LMark.Name = "LMark"
        Me.LMark.Size = New System.Drawing.Size(37, 13)
        Me.LMark.TabIndex = 15
        Me.LMark.Text = "LMark"
        Me.LMark.Visible = False
        '
        'TreeData
        '
        Me.TreeData.BackColor = System.Drawing.SystemColors.Window
        Me.TreeData.ImageIndex = 0
        Me.TreeData.ImageList = Me.TREE_IMG
        Me.TreeData.Indent = 19
        Me.TreeData.Location = New System.Drawing.Point(216, 140)
        Me.TreeData.Name = "TreeData"
        Me.TreeData.SelectedImageIndex = 0
        Me.TreeData.Size = New System.Drawing.Size(165, 80)
        Me.TreeData.TabIndex = 16
        Me.TreeData.Visible = False
        '
        'panSecModel
        '
        Me.panSecModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panSecModel.Controls.Add(Me.SecpBox)
        Me.panSecModel.Location = New System.Drawing.Point(1827, 65)
        Me.panSecModel.Name = "panSecModel"
        Me.panSecModel.Size = New System.Drawing.Size(168, 98)
        Me.panSecModel.TabIndex = 14
        '
        'SecpBox
        '
        Me.SecpBox.BackColor = System.Drawing.Color.White
        Me.SecpBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecpBox.Location = New System.Drawing.Point(0, 0)
        Me.SecpBox.Name = "SecpBox"
        Me.SecpBox.Size = New System.Drawing.Size(168, 98)
        Me.SecpBox.TabIndex = 13
        Me.SecpBox.TabStop = False
        '
        'sol3dWarn
        '
        Me.sol3dWarn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sol3dWarn.Image = CType(resources.GetObject("sol3dWarn.Image"), System.Drawing.Image)
        Me.sol3dWarn.Location = New System.Drawing.Point(2013, 147)
        Me.sol3dWarn.Name = "sol3dWarn"
        Me.sol3dWarn.Size = New System.Drawing.Size(16, 16)
        Me.sol3dWarn.TabIndex = 12
        Me.sol3dWarn.TabStop = False
        Me.sol3dWarn.Visible = False
        '
        'LHT
        '
        Me.LHT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LHT.FormattingEnabled = True
        Me.LHT.Location = New System.Drawing.Point(283, 16)
        Me.LHT.Name = "LHT"
        Me.LHT.Size = New System.Drawing.Size(98, 43)
        Me.LHT.TabIndex = 6
        Me.LHT.Visible = False
        '
        'multiEdit
        '
        Me.multiEdit.BackColor = System.Drawing.Color.LightBlue
        Me.multiEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.multiEdit.ForeColor = System.Drawing.Color.Black
        Me.multiEdit.Location = New System.Drawing.Point(16, 13)
        Me.multiEdit.Multiline = True
        Me.multiEdit.Name = "multiEdit"
        Me.multiEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.multiEdit.Size = New System.Drawing.Size(232, 114)
        Me.multiEdit.TabIndex = 11
        Me.multiEdit.Visible = False
        '
        'L_Spec
        '
        Me.L_Spec.AutoSize = True
        Me.L_Spec.BackColor = System.Drawing.Color.White
        Me.L_Spec.Dock = System.Windows.Forms.DockStyle.Right
        Me.L_Spec.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.L_Spec.ForeColor = System.Drawing.Color.Teal
        Me.L_Spec.Location = New System.Drawing.Point(967, 0)
        Me.L_Spec.Name = "L_Spec"
        Me.L_Spec.Padding = New System.Windows.Forms.Padding(0, 2, 4, 0)
        Me.L_Spec.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.L_Spec.Size = New System.Drawing.Size(68, 22)
        Me.L_Spec.TabIndex = 10
        Me.L_Spec.Text = "L_Spec"
        Me.L_Spec.Visible = False
        '
        'pBox
        '
        Me.pBox.BackColor = System.Drawing.Color.DarkGray
        Me.pBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pBox.ErrorImage = Nothing
        Me.pBox.InitialImage = Nothing
        Me.pBox.Location = New System.Drawing.Point(0, 0)
        Me.pBox.Name = "pBox"
        Me.pBox.Size = New System.Drawing.Size(1035, 292)
        Me.pBox.TabIndex = 9
        Me.pBox.TabStop = False
        '
        'ToolPlanFilter
        '
        Me.ToolPlanFilter.BackgroundImage = CType(resources.GetObject("ToolPlanFilter.BackgroundImage"), System.Drawing.Image)
        Me.ToolPlanFilter.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolPlanFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolPlanFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PLanFilterObj})
        Me.ToolPlanFilter.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ToolPlanFilter.Location = New System.Drawing.Point(3, 3)
        Me.ToolPlanFilter.Name = "ToolPlanFilter"
        Me.ToolPlanFilter.Size = New System.Drawing.Size(33, 23)
        Me.ToolPlanFilter.TabIndex = 8
        Me.ToolPlanFilter.Text = "ToolStrip1"
        '
        'PLanFilterObj
        '
        Me.PLanFilterObj.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.PLanFilterObj.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PLanFilterObj.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExPik, Me.mnuVisComms, Me.planShowPrAxe, Me.mnuvisDor, Me.mnuVisPov, Me.mnuVisTrg, Me.mnuVisRedTrg, Me.AxeServer})
        Me.PLanFilterObj.Image = CType(resources.GetObject("PLanFilterObj.Image"), System.Drawing.Image)
        Me.PLanFilterObj.ImageTransparentColor = System.Drawing.Color.White
        Me.PLanFilterObj.Name = "PLanFilterObj"
        Me.PLanFilterObj.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PLanFilterObj.Size = New System.Drawing.Size(32, 20)
        Me.PLanFilterObj.Text = "ToolStripSplitButton1"
        Me.PLanFilterObj.ToolTipText = "Скрыть/показать объекты в макете плана"
        '
        'ExPik
        '
        Me.ExPik.Checked = True
        Me.ExPik.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ExPik.Name = "ExPik"
        Me.ExPik.Size = New System.Drawing.Size(254, 22)
        Me.ExPik.Text = "Натуральные отметки"
        '
        'mnuVisComms
        '
        Me.mnuVisComms.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.mnuVisComms.Checked = True
        Me.mnuVisComms.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuVisComms.Name = "mnuVisComms"
        Me.mnuVisComms.Size = New System.Drawing.Size(254, 22)
        Me.mnuVisComms.Text = "Имеющиеся сети"
        '
        'planShowPrAxe
        '
        Me.planShowPrAxe.Checked = True
        Me.planShowPrAxe.CheckState = System.Windows.Forms.CheckState.Checked
        Me.planShowPrAxe.Name = "planShowPrAxe"
        Me.planShowPrAxe.Size = New System.Drawing.Size(254, 22)
        Me.planShowPrAxe.Text = "Проектируемые сети"
        '
        'mnuvisDor
        '
        Me.mnuvisDor.Checked = True
        Me.mnuvisDor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuvisDor.Name = "mnuvisDor"
        Me.mnuvisDor.Size = New System.Drawing.Size(254, 22)
        Me.mnuvisDor.Text = "Границы дорог"
        '
        'mnuVisPov
        '
        Me.mnuVisPov.Checked = True
        Me.mnuVisPov.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuVisPov.Name = "mnuVisPov"
        Me.mnuVisPov.Size = New System.Drawing.Size(254, 22)
        Me.mnuVisPov.Text = "Объекты на поверхности"
        '
        'mnuVisTrg
        '
        Me.mnuVisTrg.Checked = True
        Me.mnuVisTrg.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuVisTrg.Name = "mnuVisTrg"
        Me.mnuVisTrg.Size = New System.Drawing.Size(254, 22)
        Me.mnuVisTrg.Text = "Треугольники"
        '
        'mnuVisRedTrg
        '
        Me.mnuVisRedTrg.Checked = True
        Me.mnuVisRedTrg.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuVisRedTrg.Name = "mnuVisRedTrg"
        Me.mnuVisRedTrg.Size = New System.Drawing.Size(254, 22)
        Me.mnuVisRedTrg.Text = "Треугольники (планировка)"
        '
        'AxeServer
        '
        Me.AxeServer.Checked = True
        Me.AxeServer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AxeServer.Name = "AxeServer"
        Me.AxeServer.Size = New System.Drawing.Size(254, 22)
        Me.AxeServer.Text = "Оси сетей других пользователей"
        '
        'bPlan
        '
        Me.bPlan.BackColor = System.Drawing.Color.White
        Me.bPlan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bPlan.InitialImage = Nothing
        Me.bPlan.Location = New System.Drawing.Point(0, 0)
        Me.bPlan.Name = "bPlan"
        Me.bPlan.Size = New System.Drawing.Size(1035, 205)
        Me.bPlan.TabIndex = 7
        Me.bPlan.TabStop = False
        '
        'Splitter5
        '
        Me.Splitter5.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.Splitter5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter5.Location = New System.Drawing.Point(1038, 28)
        Me.Splitter5.Name = "Splitter5"
        Me.Splitter5.Size = New System.Drawing.Size(5, 501)
        Me.Splitter5.TabIndex = 34
        Me.Splitter5.TabStop = False
        '
        'POS_PANEL
        '
        Me.POS_PANEL.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.POS_PANEL.Controls.Add(Me.POS_Props)
        Me.POS_PANEL.Controls.Add(Me.Splitter6)
        Me.POS_PANEL.Controls.Add(Me.POS_Zones)
        Me.POS_PANEL.Dock = System.Windows.Forms.DockStyle.Right
        Me.POS_PANEL.Location = New System.Drawing.Point(1043, 28)
        Me.POS_PANEL.Name = "POS_PANEL"
        Me.POS_PANEL.Size = New System.Drawing.Size(291, 501)
        Me.POS_PANEL.TabIndex = 33
        Me.POS_PANEL.Visible = False
        '
        'POS_Props
        '
        Me.POS_Props.CategoryForeColor = System.Drawing.Color.SteelBlue
        Me.POS_Props.Dock = System.Windows.Forms.DockStyle.Fill
        Me.POS_Props.LineColor = System.Drawing.SystemColors.ControlDark
        Me.POS_Props.Location = New System.Drawing.Point(0, 256)
        Me.POS_Props.Name = "POS_Props"
        Me.POS_Props.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.POS_Props.Size = New System.Drawing.Size(291, 245)
        Me.POS_Props.TabIndex = 3
        Me.POS_Props.UseCompatibleTextRendering = True
        '
        'Splitter6
        '
        Me.Splitter6.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.Splitter6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter6.Location = New System.Drawing.Point(0, 251)
        Me.Splitter6.Name = "Splitter6"
        Me.Splitter6.Size = New System.Drawing.Size(291, 5)
        Me.Splitter6.TabIndex = 1
        Me.Splitter6.TabStop = False
        '
        'POS_Zones
        '
        Me.POS_Zones.Dock = System.Windows.Forms.DockStyle.Top
        Me.POS_Zones.FormattingEnabled = True
        Me.POS_Zones.Location = New System.Drawing.Point(0, 0)
        Me.POS_Zones.Name = "POS_Zones"
        Me.POS_Zones.Size = New System.Drawing.Size(291, 251)
        Me.POS_Zones.TabIndex = 0
        '
        'ToolProfil
        '
        Me.ToolProfil.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolProfil.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbprofil_refresh, Me.tbSelected, Me.tb_UpDown_Trassa, Me.tbSelected2, Me.ToolStripSeparator12, Me.btnStringTruba, Me.tbLocalEdit, Me.tb_EditZal, Me.txtZal, Me.ToolStripButton16, Me.ToolStripSplitButton2, Me.move_pnt_left, Me.move_LR, Me.move_pnt_right, Me.ToolStripSeparator2, Me.TbInPnt_withoutColod, Me.tbInPlan_withoutColodec, Me.tbInPnt, Me.InsPntPlan, Me.ToolStripSeparator4, Me.tbTrbCopy, Me.tbRazr, Me.DynamicInput, Me.ToolStripSeparator10, Me.btn_Undo, Me.btn_Redo, Me.Tool_acadprofilOut, Me.ToolStripSeparator5, Me.btnLock, Me.Colodec_Constructor, Me.OUT_Num, Me.ToolStripButton22, Me.del_comm_select, Me.planShow, Me.prof_razrez, Me.tbProfilOutAcad, Me.ToolStripSeparator11, Me.pos_show_butt, Me.tb_Hide_All_cols, Me.ToolStripButton23, Me.btnRedConstructor, Me.ToolStripSeparator13, Me.pub3d, Me.ToolStripSeparator14, Me.TbposTrassa_Add, Me.TbSloys, Me.ToolStripSeparator1, Me.tbMoveToProfil, Me.TbOptions, Me.VisRect, Me.ToolStripSeparator18, Me.LSelectObj, Me.IzmCount, Me.BtnFormats, Me.ToolStripButton29, Me.PROF_COPY, Me.PROF_INSERT})
        Me.ToolProfil.Location = New System.Drawing.Point(3, 3)
        Me.ToolProfil.Name = "ToolProfil"
        Me.ToolProfil.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolProfil.Size = New System.Drawing.Size(1331, 25)
        Me.ToolProfil.TabIndex = 1
        Me.ToolProfil.Text = "ToolStrip2"
        '
        'tbprofil_refresh
        '
        Me.tbprofil_refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbprofil_refresh.Enabled = False
        Me.tbprofil_refresh.Image = CType(resources.GetObject("tbprofil_refresh.Image"), System.Drawing.Image)
        Me.tbprofil_refresh.ImageTransparentColor = System.Drawing.Color.White
        Me.tbprofil_refresh.Name = "tbprofil_refresh"
        Me.tbprofil_refresh.Size = New System.Drawing.Size(23, 22)
        Me.tbprofil_refresh.Text = "ToolStripButton24"
        Me.tbprofil_refresh.ToolTipText = "Обновить (Расчет профиль)"
        '
        'tbSelected
        '
        Me.tbSelected.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbSelected.Enabled = False
        Me.tbSelected.Image = CType(resources.GetObject("tbSelected.Image"), System.Drawing.Image)
        Me.tbSelected.ImageTransparentColor = System.Drawing.Color.White
        Me.tbSelected.Name = "tbSelected"
        Me.tbSelected.Size = New System.Drawing.Size(23, 22)
        Me.tbSelected.Text = "ToolStripButton16"
        Me.tbSelected.ToolTipText = "Установить/сбросить режим выбора объектов"
        '
        'tb_UpDown_Trassa
        '
        Me.tb_UpDown_Trassa.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tb_UpDown_Trassa.Enabled = False
        Me.tb_UpDown_Trassa.Image = CType(resources.GetObject("tb_UpDown_Trassa.Image"), System.Drawing.Image)
        Me.tb_UpDown_Trassa.ImageTransparentColor = System.Drawing.Color.White
        Me.tb_UpDown_Trassa.Name = "tb_UpDown_Trassa"
        Me.tb_UpDown_Trassa.Size = New System.Drawing.Size(23, 22)
        Me.tb_UpDown_Trassa.Text = "Выпрямить все участки сети между крайними отметками"
        Me.tb_UpDown_Trassa.Visible = False
        '
        'tbSelected2
        '
        Me.tbSelected2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbSelected2.Enabled = False
        Me.tbSelected2.Image = CType(resources.GetObject("tbSelected2.Image"), System.Drawing.Image)
        Me.tbSelected2.ImageTransparentColor = System.Drawing.Color.White
        Me.tbSelected2.Name = "tbSelected2"
        Me.tbSelected2.Size = New System.Drawing.Size(23, 22)
        Me.tbSelected2.Text = "mv"
        Me.tbSelected2.ToolTipText = "Режим выбора нескольких участков"
        Me.tbSelected2.Visible = False
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'btnStringTruba
        '
        Me.btnStringTruba.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStringTruba.Enabled = False
        Me.btnStringTruba.Image = CType(resources.GetObject("btnStringTruba.Image"), System.Drawing.Image)
        Me.btnStringTruba.ImageTransparentColor = System.Drawing.Color.White
        Me.btnStringTruba.Name = "btnStringTruba"
        Me.btnStringTruba.Size = New System.Drawing.Size(23, 22)
        Me.btnStringTruba.Text = "Выпрямить участки сети (по лотку или оси)"
        '
        'tbLocalEdit
        '
        Me.tbLocalEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbLocalEdit.Enabled = False
        Me.tbLocalEdit.Image = CType(resources.GetObject("tbLocalEdit.Image"), System.Drawing.Image)
        Me.tbLocalEdit.ImageTransparentColor = System.Drawing.Color.White
        Me.tbLocalEdit.Name = "tbLocalEdit"
        Me.tbLocalEdit.Size = New System.Drawing.Size(23, 22)
        Me.tbLocalEdit.Text = "Выпрямить участки сети (по шелыге)"
        '
        'tb_EditZal
        '
        Me.tb_EditZal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tb_EditZal.Enabled = False
        Me.tb_EditZal.Image = CType(resources.GetObject("tb_EditZal.Image"), System.Drawing.Image)
        Me.tb_EditZal.ImageTransparentColor = System.Drawing.Color.White
        Me.tb_EditZal.Name = "tb_EditZal"
        Me.tb_EditZal.Size = New System.Drawing.Size(23, 22)
        Me.tb_EditZal.Text = "Изменить заложение оси для всей сети или выбранных участков"
        '
        'txtZal
        '
        Me.txtZal.Enabled = False
        Me.txtZal.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZal.Name = "txtZal"
        Me.txtZal.Size = New System.Drawing.Size(40, 25)
        Me.txtZal.Text = "0.00"
        Me.txtZal.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtZal.ToolTipText = "Величина изменения заложения"
        '
        'ToolStripButton16
        '
        Me.ToolStripButton16.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton16.Enabled = False
        Me.ToolStripButton16.Image = CType(resources.GetObject("ToolStripButton16.Image"), System.Drawing.Image)
        Me.ToolStripButton16.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton16.Name = "ToolStripButton16"
        Me.ToolStripButton16.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton16.Text = "Заложить участки сети на заданую величину"
        '
        'ToolStripSplitButton2
        '
        Me.ToolStripSplitButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.ToolStripSplitButton2.Enabled = False
        Me.ToolStripSplitButton2.Image = CType(resources.GetObject("ToolStripSplitButton2.Image"), System.Drawing.Image)
        Me.ToolStripSplitButton2.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripSplitButton2.Name = "ToolStripSplitButton2"
        Me.ToolStripSplitButton2.Size = New System.Drawing.Size(32, 22)
        Me.ToolStripSplitButton2.Text = "ToolStripSplitButton8"
        Me.ToolStripSplitButton2.ToolTipText = "Растаскивать тексты ""пересечек"" в стесненных условий"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(159, 22)
        Me.ToolStripMenuItem1.Text = "Автоматически"
        '
        'move_pnt_left
        '
        Me.move_pnt_left.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.move_pnt_left.Enabled = False
        Me.move_pnt_left.Image = CType(resources.GetObject("move_pnt_left.Image"), System.Drawing.Image)
        Me.move_pnt_left.ImageTransparentColor = System.Drawing.Color.White
        Me.move_pnt_left.Name = "move_pnt_left"
        Me.move_pnt_left.Size = New System.Drawing.Size(23, 22)
        Me.move_pnt_left.Text = "Поднять/опустить трубу СЛЕВА c сохранением уклонов"
        Me.move_pnt_left.Visible = False
        '
        'move_LR
        '
        Me.move_LR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.move_LR.Enabled = False
        Me.move_LR.Image = CType(resources.GetObject("move_LR.Image"), System.Drawing.Image)
        Me.move_LR.ImageTransparentColor = System.Drawing.Color.White
        Me.move_LR.Name = "move_LR"
        Me.move_LR.Size = New System.Drawing.Size(23, 22)
        Me.move_LR.Text = "Поднять/опустить участок трубы с сохранением уклонов участков СЛЕВА И СПРАВА"
        Me.move_LR.Visible = False
        '
        'move_pnt_right
        '
        Me.move_pnt_right.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.move_pnt_right.Enabled = False
        Me.move_pnt_right.Image = CType(resources.GetObject("move_pnt_right.Image"), System.Drawing.Image)
        Me.move_pnt_right.ImageTransparentColor = System.Drawing.Color.White
        Me.move_pnt_right.Name = "move_pnt_right"
        Me.move_pnt_right.Size = New System.Drawing.Size(23, 22)
        Me.move_pnt_right.Text = "Поднять/опустить трубу СПРАВА с сохранением уклонов"
        Me.move_pnt_right.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'TbInPnt_withoutColod
        '
        Me.TbInPnt_withoutColod.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TbInPnt_withoutColod.Enabled = False
        Me.TbInPnt_withoutColod.Image = CType(resources.GetObject("TbInPnt_withoutColod.Image"), System.Drawing.Image)
        Me.TbInPnt_withoutColod.ImageTransparentColor = System.Drawing.Color.White
        Me.TbInPnt_withoutColod.Name = "TbInPnt_withoutColod"
        Me.TbInPnt_withoutColod.Size = New System.Drawing.Size(23, 22)
        Me.TbInPnt_withoutColod.Tag = "0"
        Me.TbInPnt_withoutColod.ToolTipText = "Вставить характерную точку (в профиле)"
        '
        'tbInPlan_withoutColodec
        '
        Me.tbInPlan_withoutColodec.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbInPlan_withoutColodec.Enabled = False
        Me.tbInPlan_withoutColodec.Image = CType(resources.GetObject("tbInPlan_withoutColodec.Image"), System.Drawing.Image)
        Me.tbInPlan_withoutColodec.ImageTransparentColor = System.Drawing.Color.White
        Me.tbInPlan_withoutColodec.Name = "tbInPlan_withoutColodec"
        Me.tbInPlan_withoutColodec.Size = New System.Drawing.Size(23, 22)
        Me.tbInPlan_withoutColodec.Tag = "0"
        Me.tbInPlan_withoutColodec.Text = "ToolStripButton13"
        Me.tbInPlan_withoutColodec.ToolTipText = "Вставить характерную точку (в плане)"
        '
        'tbInPnt
        '
        Me.tbInPnt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbInPnt.Enabled = False
        Me.tbInPnt.Image = CType(resources.GetObject("tbInPnt.Image"), System.Drawing.Image)
        Me.tbInPnt.ImageTransparentColor = System.Drawing.Color.White
        Me.tbInPnt.Name = "tbInPnt"
        Me.tbInPnt.Size = New System.Drawing.Size(23, 22)
        Me.tbInPnt.Tag = "1"
        Me.tbInPnt.ToolTipText = "Вставить колодец (в профиле)"
        '
        'InsPntPlan
        '
        Me.InsPntPlan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.InsPntPlan.Enabled = False
        Me.InsPntPlan.Image = CType(resources.GetObject("InsPntPlan.Image"), System.Drawing.Image)
        Me.InsPntPlan.ImageTransparentColor = System.Drawing.Color.White
        Me.InsPntPlan.Name = "InsPntPlan"
        Me.InsPntPlan.Size = New System.Drawing.Size(23, 22)
        Me.InsPntPlan.Tag = "1"
        Me.InsPntPlan.Text = "ToolStripButton13"
        Me.InsPntPlan.ToolTipText = "Вставить колодец (в плане)"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tbTrbCopy
        '
        Me.tbTrbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbTrbCopy.Enabled = False
        Me.tbTrbCopy.Image = CType(resources.GetObject("tbTrbCopy.Image"), System.Drawing.Image)
        Me.tbTrbCopy.ImageTransparentColor = System.Drawing.Color.White
        Me.tbTrbCopy.Name = "tbTrbCopy"
        Me.tbTrbCopy.Size = New System.Drawing.Size(23, 22)
        Me.tbTrbCopy.Text = "ToolStripButton10"
        Me.tbTrbCopy.ToolTipText = "Копирование свойств участка "
        '
        'tbRazr
        '
        Me.tbRazr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbRazr.Enabled = False
        Me.tbRazr.Image = CType(resources.GetObject("tbRazr.Image"), System.Drawing.Image)
        Me.tbRazr.ImageTransparentColor = System.Drawing.Color.White
        Me.tbRazr.Name = "tbRazr"
        Me.tbRazr.Size = New System.Drawing.Size(23, 22)
        Me.tbRazr.Text = "Режим изменения для вставки вертикальных участков"
        '
        'DynamicInput
        '
        Me.DynamicInput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DynamicInput.Enabled = False
        Me.DynamicInput.Image = CType(resources.GetObject("DynamicInput.Image"), System.Drawing.Image)
        Me.DynamicInput.ImageTransparentColor = System.Drawing.Color.White
        Me.DynamicInput.Name = "DynamicInput"
        Me.DynamicInput.Size = New System.Drawing.Size(23, 22)
        Me.DynamicInput.Text = "DynamicInput"
        Me.DynamicInput.ToolTipText = "Динамический ввод"
        Me.DynamicInput.Visible = False
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        '
        'btn_Undo
        '
        Me.btn_Undo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Undo.Enabled = False
        Me.btn_Undo.Image = CType(resources.GetObject("btn_Undo.Image"), System.Drawing.Image)
        Me.btn_Undo.ImageTransparentColor = System.Drawing.Color.White
        Me.btn_Undo.Name = "btn_Undo"
        Me.btn_Undo.Size = New System.Drawing.Size(23, 22)
        Me.btn_Undo.Tag = "-1"
        Me.btn_Undo.ToolTipText = "Отменить последнее изменение проектируемой сети (Ctrl+Z)"
        '
        'btn_Redo
        '
        Me.btn_Redo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Redo.Enabled = False
        Me.btn_Redo.Image = CType(resources.GetObject("btn_Redo.Image"), System.Drawing.Image)
        Me.btn_Redo.ImageTransparentColor = System.Drawing.Color.White
        Me.btn_Redo.Name = "btn_Redo"
        Me.btn_Redo.Size = New System.Drawing.Size(23, 22)
        Me.btn_Redo.Tag = "1"
        Me.btn_Redo.ToolTipText = "Повторить последнее изменение проектируемой сети (Ctrl+R)"
        '
        'Tool_acadprofilOut
        '
        Me.Tool_acadprofilOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Tool_acadprofilOut.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Profil_OUTS})
        Me.Tool_acadprofilOut.Enabled = False
        Me.Tool_acadprofilOut.Image = CType(resources.GetObject("Tool_acadprofilOut.Image"), System.Drawing.Image)
        Me.Tool_acadprofilOut.ImageTransparentColor = System.Drawing.Color.White
        Me.Tool_acadprofilOut.Name = "Tool_acadprofilOut"
        Me.Tool_acadprofilOut.Size = New System.Drawing.Size(32, 22)
        Me.Tool_acadprofilOut.Text = "ToolStripSplitButton8"
        Me.Tool_acadprofilOut.ToolTipText = "Рисовать профиль в файл AutoCAD"
        '
        'Profil_OUTS
        '
        Me.Profil_OUTS.Image = CType(resources.GetObject("Profil_OUTS.Image"), System.Drawing.Image)
        Me.Profil_OUTS.ImageTransparentColor = System.Drawing.Color.White
        Me.Profil_OUTS.Name = "Profil_OUTS"
        Me.Profil_OUTS.Size = New System.Drawing.Size(256, 22)
        Me.Profil_OUTS.Text = "Несколько профилей в AutoCAD"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'btnLock
        '
        Me.btnLock.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLock.Enabled = False
        Me.btnLock.Image = CType(resources.GetObject("btnLock.Image"), System.Drawing.Image)
        Me.btnLock.ImageTransparentColor = System.Drawing.Color.White
        Me.btnLock.Name = "btnLock"
        Me.btnLock.Size = New System.Drawing.Size(23, 22)
        Me.btnLock.Text = "ToolStripButton10"
        Me.btnLock.ToolTipText = "Вкл/откл. режим блокировки участков"
        '
        'Colodec_Constructor
        '
        Me.Colodec_Constructor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Colodec_Constructor.Enabled = False
        Me.Colodec_Constructor.Image = CType(resources.GetObject("Colodec_Constructor.Image"), System.Drawing.Image)
        Me.Colodec_Constructor.ImageTransparentColor = System.Drawing.Color.White
        Me.Colodec_Constructor.Name = "Colodec_Constructor"
        Me.Colodec_Constructor.Size = New System.Drawing.Size(23, 22)
        Me.Colodec_Constructor.Text = "CC"
        Me.Colodec_Constructor.ToolTipText = "Детализация колодцев"
        '
        'OUT_Num
        '
        Me.OUT_Num.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OUT_Num.Enabled = False
        Me.OUT_Num.Image = CType(resources.GetObject("OUT_Num.Image"), System.Drawing.Image)
        Me.OUT_Num.ImageTransparentColor = System.Drawing.Color.White
        Me.OUT_Num.Name = "OUT_Num"
        Me.OUT_Num.Size = New System.Drawing.Size(23, 22)
        Me.OUT_Num.Text = "ToolStripButton16"
        Me.OUT_Num.ToolTipText = "Разместить выноcки с номерами характерных точек в плане"
        '
        'ToolStripButton22
        '
        Me.ToolStripButton22.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton22.Enabled = False
        Me.ToolStripButton22.Image = CType(resources.GetObject("ToolStripButton22.Image"), System.Drawing.Image)
        Me.ToolStripButton22.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton22.Name = "ToolStripButton22"
        Me.ToolStripButton22.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton22.Text = "Линейка"
        '
        'del_comm_select
        '
        Me.del_comm_select.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.del_comm_select.Enabled = False
    End Sub

End Class
