Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        CommMakeTrgMdelPoints.Enabled = False
        CommMakeTrgMdelPoints.Image = CType(resources.GetObject("CommMakeTrgMdelPoints.Image"), System.Drawing.Image)
        CommMakeTrgMdelPoints.ImageTransparentColor = System.Drawing.Color.White
        CommMakeTrgMdelPoints.Name = "CommMakeTrgMdelPoints"
        CommMakeTrgMdelPoints.Size = New System.Drawing.Size(23, 22)
        CommMakeTrgMdelPoints.Tag = "1"
        CommMakeTrgMdelPoints.Text = "ToolStripButton10"
        CommMakeTrgMdelPoints.ToolTipText = "Прогноз поверхности в характерных " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "точках по выбранной сети"
        CommMakeTrgMdelPoints.Visible = False
        '
        'ToolStripButton6
        '
        ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        ToolStripButton6.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton6.Name = "ToolStripButton6"
        ToolStripButton6.Size = New System.Drawing.Size(23, 22)
        ToolStripButton6.Text = "ToolStripButton6"
        ToolStripButton6.ToolTipText = "Установить отметке значение высоты H1"
        '
        'tb_set_piketH2
        '
        tb_set_piketH2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_set_piketH2.Image = CType(resources.GetObject("tb_set_piketH2.Image"), System.Drawing.Image)
        tb_set_piketH2.ImageTransparentColor = System.Drawing.Color.White
        tb_set_piketH2.Name = "tb_set_piketH2"
        tb_set_piketH2.Size = New System.Drawing.Size(23, 22)
        tb_set_piketH2.Text = "ToolStripButton7"
        tb_set_piketH2.ToolTipText = "Установить отметке значение высоты H2"
        '
        'ToolStripButton8
        '
        ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton8.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        ToolStripButton8.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton8.Name = "ToolStripButton8"
        ToolStripButton8.Size = New System.Drawing.Size(23, 22)
        ToolStripButton8.Text = "Создать отметку с возможностью задания высоты"
        ToolStripButton8.ToolTipText = "Создать отметку " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "с возможностью задания высоты"
        '
        'tb_arc_pikets
        '
        tb_arc_pikets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_arc_pikets.Image = CType(resources.GetObject("tb_arc_pikets.Image"), System.Drawing.Image)
        tb_arc_pikets.ImageTransparentColor = System.Drawing.Color.White
        tb_arc_pikets.Name = "tb_arc_pikets"
        tb_arc_pikets.Size = New System.Drawing.Size(23, 22)
        tb_arc_pikets.Tag = "1"
        tb_arc_pikets.Text = "Добавление дополнительных СУЩЕСТВУЮЩИХ отметок"
        tb_arc_pikets.ToolTipText = "Добавить дополнительные отметки"
        '
        'addTrg3Points
        '
        addTrg3Points.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        addTrg3Points.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Pik3AndTRg, psmAdd4pnt2trg, addTrgAndGrani, mnuPtrg_Add, ToolStripSeparator9, SetRefTrg, mnu_piket_remont_link})
        addTrg3Points.Image = CType(resources.GetObject("addTrg3Points.Image"), System.Drawing.Image)
        addTrg3Points.ImageTransparentColor = System.Drawing.Color.White
        addTrg3Points.Name = "addTrg3Points"
        addTrg3Points.Size = New System.Drawing.Size(32, 22)
        addTrg3Points.Text = "ToolStripSplitButton1"
        addTrg3Points.ToolTipText = "Добавить треугольник, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "указывая на 3 отмеки"
        '
        'Pik3AndTRg
        '
        Pik3AndTRg.Image = CType(resources.GetObject("Pik3AndTRg.Image"), System.Drawing.Image)
        Pik3AndTRg.ImageTransparentColor = System.Drawing.Color.White
        Pik3AndTRg.Name = "Pik3AndTRg"
        Pik3AndTRg.Size = New System.Drawing.Size(363, 22)
        Pik3AndTRg.Tag = "3"
        Pik3AndTRg.Text = "Добавить 3 отметки и треугольник"
        '
        'psmAdd4pnt2trg
        '
        psmAdd4pnt2trg.Image = CType(resources.GetObject("psmAdd4pnt2trg.Image"), System.Drawing.Image)
        psmAdd4pnt2trg.ImageTransparentColor = System.Drawing.Color.White
        psmAdd4pnt2trg.Name = "psmAdd4pnt2trg"
        psmAdd4pnt2trg.Size = New System.Drawing.Size(363, 22)
        psmAdd4pnt2trg.Tag = "4"
        psmAdd4pnt2trg.Text = "Добавить 4 отметки и 2 треугольника"
        '
        'addTrgAndGrani
        '
        addTrgAndGrani.Image = CType(resources.GetObject("addTrgAndGrani.Image"), System.Drawing.Image)
        addTrgAndGrani.ImageTransparentColor = System.Drawing.Color.White
        addTrgAndGrani.Name = "addTrgAndGrani"
        addTrgAndGrani.Size = New System.Drawing.Size(363, 22)
        addTrgAndGrani.Text = "Добавить треугольник, указывая на отметки и грани"
        addTrgAndGrani.Visible = False
        '
        'mnuPtrg_Add
        '
        mnuPtrg_Add.Image = CType(resources.GetObject("mnuPtrg_Add.Image"), System.Drawing.Image)
        mnuPtrg_Add.ImageTransparentColor = System.Drawing.Color.White
        mnuPtrg_Add.Name = "mnuPtrg_Add"
        mnuPtrg_Add.Size = New System.Drawing.Size(363, 22)
        mnuPtrg_Add.Text = "Добавить треугольник, указав точку в плане"
        '
        'ToolStripSeparator9
        '
        ToolStripSeparator9.Name = "ToolStripSeparator9"
        ToolStripSeparator9.Size = New System.Drawing.Size(360, 6)
        '
        'SetRefTrg
        '
        SetRefTrg.Image = CType(resources.GetObject("SetRefTrg.Image"), System.Drawing.Image)
        SetRefTrg.ImageTransparentColor = System.Drawing.Color.White
        SetRefTrg.Name = "SetRefTrg"
        SetRefTrg.Size = New System.Drawing.Size(363, 22)
        SetRefTrg.Text = "Восстановление связей треугольников с отметками"
        '
        'mnu_piket_remont_link
        '
        mnu_piket_remont_link.Image = CType(resources.GetObject("mnu_piket_remont_link.Image"), System.Drawing.Image)
        mnu_piket_remont_link.ImageTransparentColor = System.Drawing.Color.White
        mnu_piket_remont_link.Name = "mnu_piket_remont_link"
        mnu_piket_remont_link.Size = New System.Drawing.Size(363, 22)
        mnu_piket_remont_link.Text = "Восстановление связей с высотами отметок"
        '
        'ToolStripButton7
        '
        ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton7.Image = CType(resources.GetObject("ToolStripButton7.Image"), System.Drawing.Image)
        ToolStripButton7.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton7.Name = "ToolStripButton7"
        ToolStripButton7.Size = New System.Drawing.Size(23, 22)
        ToolStripButton7.Tag = "2"
        ToolStripButton7.Text = "ToolStripButton7"
        ToolStripButton7.ToolTipText = "Добавить дополнительные отметки " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "с треугольниками"
        '
        'ToolStripSeparator6
        '
        ToolStripSeparator6.Name = "ToolStripSeparator6"
        ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton20
        '
        ToolStripButton20.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton20.Image = CType(resources.GetObject("ToolStripButton20.Image"), System.Drawing.Image)
        ToolStripButton20.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton20.Name = "ToolStripButton20"
        ToolStripButton20.Size = New System.Drawing.Size(23, 22)
        ToolStripButton20.Text = "ToolStripButton6"
        ToolStripButton20.ToolTipText = "Установить отметке значение высоты H1"
        '
        'ToolStripButton21
        '
        ToolStripButton21.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton21.Image = CType(resources.GetObject("ToolStripButton21.Image"), System.Drawing.Image)
        ToolStripButton21.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton21.Name = "ToolStripButton21"
        ToolStripButton21.Size = New System.Drawing.Size(23, 22)
        ToolStripButton21.Text = "ToolStripButton7"
        ToolStripButton21.ToolTipText = "Установить отметке значение высоты H2"
        '
        'tb_add_piket_red
        '
        tb_add_piket_red.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_add_piket_red.Image = CType(resources.GetObject("tb_add_piket_red.Image"), System.Drawing.Image)
        tb_add_piket_red.ImageTransparentColor = System.Drawing.Color.White
        tb_add_piket_red.Name = "tb_add_piket_red"
        tb_add_piket_red.Size = New System.Drawing.Size(23, 22)
        tb_add_piket_red.Tag = "1"
        tb_add_piket_red.Text = "Добавление дополнительных ПЛАНИРУЕМЫХ отметок"
        tb_add_piket_red.ToolTipText = "Добавить дополнительные отметки"
        '
        'PikAdd4PntAnd2trg_tred
        '
        PikAdd4PntAnd2trg_tred.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        PikAdd4PntAnd2trg_tred.Image = CType(resources.GetObject("PikAdd4PntAnd2trg_tred.Image"), System.Drawing.Image)
        PikAdd4PntAnd2trg_tred.ImageTransparentColor = System.Drawing.Color.White
        PikAdd4PntAnd2trg_tred.Name = "PikAdd4PntAnd2trg_tred"
        PikAdd4PntAnd2trg_tred.Size = New System.Drawing.Size(23, 22)
        PikAdd4PntAnd2trg_tred.Text = "Создать 4 отметки и (2 или 4) треугольника планировки"
        PikAdd4PntAnd2trg_tred.ToolTipText = "Создать 4 отметки и (2 или 4) " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "треугольника планировки"
        PikAdd4PntAnd2trg_tred.Visible = False
        '
        'tb_red_pikets
        '
        tb_red_pikets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_red_pikets.Image = CType(resources.GetObject("tb_red_pikets.Image"), System.Drawing.Image)
        tb_red_pikets.ImageTransparentColor = System.Drawing.Color.White
        tb_red_pikets.Name = "tb_red_pikets"
        tb_red_pikets.Size = New System.Drawing.Size(23, 22)
        tb_red_pikets.Tag = "1"
        tb_red_pikets.Text = "Добавить ПЛАНИРУЕМЫЕ отметки указав на ТЕКСТ и ПОЛИЛИНИЮ"
        tb_red_pikets.ToolTipText = "Добавить отметки планировки," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "указывая на текст и полинию"
        '
        'tb_red_trgs2
        '
        tb_red_trgs2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_red_trgs2.Image = CType(resources.GetObject("tb_red_trgs2.Image"), System.Drawing.Image)
        tb_red_trgs2.ImageTransparentColor = System.Drawing.Color.White
        tb_red_trgs2.Name = "tb_red_trgs2"
        tb_red_trgs2.Size = New System.Drawing.Size(23, 22)
        tb_red_trgs2.Text = "ToolStripButton23"
        tb_red_trgs2.ToolTipText = "Добавить группу трегольников, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "последовательно по линиям горизонталей"
        '
        'Tbtn_deleteAllTrgs
        '
        Tbtn_deleteAllTrgs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Tbtn_deleteAllTrgs.Image = CType(resources.GetObject("Tbtn_deleteAllTrgs.Image"), System.Drawing.Image)
        Tbtn_deleteAllTrgs.ImageTransparentColor = System.Drawing.Color.White
        Tbtn_deleteAllTrgs.Name = "Tbtn_deleteAllTrgs"
        Tbtn_deleteAllTrgs.Size = New System.Drawing.Size(23, 22)
        Tbtn_deleteAllTrgs.Text = "ToolStripButton6"
        Tbtn_deleteAllTrgs.ToolTipText = "Удалить элементы поверхности, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "созданные автоматически"
        Tbtn_deleteAllTrgs.Visible = False
        '
        'ToolStripSeparator3
        '
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'Del_Trg_Filter
        '
        Del_Trg_Filter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Del_Trg_Filter.Image = CType(resources.GetObject("Del_Trg_Filter.Image"), System.Drawing.Image)
        Del_Trg_Filter.ImageTransparentColor = System.Drawing.Color.White
        Del_Trg_Filter.Name = "Del_Trg_Filter"
        Del_Trg_Filter.Size = New System.Drawing.Size(32, 22)
        Del_Trg_Filter.Text = "ToolStripSplitButton1"
        Del_Trg_Filter.ToolTipText = "Удаление элементов поверхности (треугольников)"
        '
        'sep2
        '
        sep2.Name = "sep2"
        sep2.Size = New System.Drawing.Size(6, 25)
        '
        'btnCommLine
        '
        btnCommLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        btnCommLine.Image = CType(resources.GetObject("btnCommLine.Image"), System.Drawing.Image)
        btnCommLine.ImageTransparentColor = System.Drawing.Color.White
        btnCommLine.Name = "btnCommLine"
        btnCommLine.Size = New System.Drawing.Size(23, 22)
        btnCommLine.Tag = "1"
        btnCommLine.Text = "ToolStripButton7"
        btnCommLine.ToolTipText = "Добавить линейную 3D-модель сети " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "типа ""КАБЕЛЬ"""
        '
        'btnCommTelRect
        '
        btnCommTelRect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        btnCommTelRect.Image = CType(resources.GetObject("btnCommTelRect.Image"), System.Drawing.Image)
        btnCommTelRect.ImageTransparentColor = System.Drawing.Color.White
        btnCommTelRect.Name = "btnCommTelRect"
        btnCommTelRect.Size = New System.Drawing.Size(23, 22)
        btnCommTelRect.Tag = "4"
        btnCommTelRect.Text = "ToolStripButton12"
        btnCommTelRect.ToolTipText = "Добавить линейную 3D-модель сети " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "типа ""СЕТЬ СВЯЗИ"""
        '
        'btncommCircle
        '
        btncommCircle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        btncommCircle.Image = CType(resources.GetObject("btncommCircle.Image"), System.Drawing.Image)
        btncommCircle.ImageTransparentColor = System.Drawing.Color.White
        btncommCircle.Name = "btncommCircle"
        btncommCircle.Size = New System.Drawing.Size(23, 22)
        btncommCircle.Tag = "2"
        btncommCircle.Text = "commTelkanal"
        btncommCircle.ToolTipText = "Добавить линейную 3D-модель " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "сети типа ""ТРУБЫ"""
        '
        'ToolStripButton10
        '
        ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton10.Image = CType(resources.GetObject("ToolStripButton10.Image"), System.Drawing.Image)
        ToolStripButton10.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton10.Name = "ToolStripButton10"
        ToolStripButton10.Size = New System.Drawing.Size(23, 22)
        ToolStripButton10.Tag = "7"
        ToolStripButton10.Text = "ToolStripButton10"
        ToolStripButton10.ToolTipText = "Добавить линейную 3D-модель сети " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """ПРЯМОУГОЛЬНОГО СЕЧЕНИЯ"""
        '
        'btncommRect
        '
        btncommRect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        btncommRect.Image = CType(resources.GetObject("btncommRect.Image"), System.Drawing.Image)
        btncommRect.ImageTransparentColor = System.Drawing.Color.White
        btncommRect.Name = "btncommRect"
        btncommRect.Size = New System.Drawing.Size(23, 22)
        btncommRect.Tag = "3"
        btncommRect.Text = "ToolStripButton9"
        btncommRect.ToolTipText = "Добавить линейную 3d-модель " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "сети типа ""КАНАЛ"""
        '
        'E_btncommCircle
        '
        E_btncommCircle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        E_btncommCircle.Image = CType(resources.GetObject("E_btncommCircle.Image"), System.Drawing.Image)
        E_btncommCircle.ImageTransparentColor = System.Drawing.Color.White
        E_btncommCircle.Name = "E_btncommCircle"
        E_btncommCircle.Size = New System.Drawing.Size(23, 22)
        E_btncommCircle.Tag = "5"
        E_btncommCircle.Text = "ToolStripButton18"
        E_btncommCircle.ToolTipText = "Добавить линейную 3D-модель " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "сети ""ЛЮБОЙ ТИП"""
        '
        'ToolStripButton31
        '
        ToolStripButton31.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton31.Image = CType(resources.GetObject("ToolStripButton31.Image"), System.Drawing.Image)
        ToolStripButton31.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton31.Name = "ToolStripButton31"
        ToolStripButton31.Size = New System.Drawing.Size(23, 22)
        ToolStripButton31.Tag = "5"
        ToolStripButton31.Text = "Сб"
        ToolStripButton31.ToolTipText = "Добавить линейную 3D-модель по данным из номеров колодцев"
        '
        'ToolStripSeparator7
        '
        ToolStripSeparator7.Name = "ToolStripSeparator7"
        ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton14
        '
        ToolStripButton14.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton14.Image = CType(resources.GetObject("ToolStripButton14.Image"), System.Drawing.Image)
        ToolStripButton14.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton14.Name = "ToolStripButton14"
        ToolStripButton14.Size = New System.Drawing.Size(23, 22)
        ToolStripButton14.Text = "Провести перпендикуляр к отрезку из указанной точки"
        '
        'Add_trn_otv
        '
        Add_trn_otv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Add_trn_otv.Image = CType(resources.GetObject("Add_trn_otv.Image"), System.Drawing.Image)
        Add_trn_otv.ImageTransparentColor = System.Drawing.Color.White
        Add_trn_otv.Name = "Add_trn_otv"
        Add_trn_otv.Size = New System.Drawing.Size(23, 22)
        Add_trn_otv.Text = "Размещение в плане тройникового ответвления ППУ"
        '
        'ToolStripButton13
        '
        ToolStripButton13.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton13.Image = CType(resources.GetObject("ToolStripButton13.Image"), System.Drawing.Image)
        ToolStripButton13.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton13.Name = "ToolStripButton13"
        ToolStripButton13.Size = New System.Drawing.Size(23, 22)
        ToolStripButton13.Text = "Размещение в плане стыков и отводов"
        '
        'tb_opora_add
        '
        tb_opora_add.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_opora_add.Image = CType(resources.GetObject("tb_opora_add.Image"), System.Drawing.Image)
        tb_opora_add.ImageTransparentColor = System.Drawing.Color.White
        tb_opora_add.Name = "tb_opora_add"
        tb_opora_add.Size = New System.Drawing.Size(23, 22)
        tb_opora_add.Text = "Установить опору"
        tb_opora_add.ToolTipText = "Установить опоры"
        '
        'tbExCommCopy
        '
        tbExCommCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tbExCommCopy.Image = CType(resources.GetObject("tbExCommCopy.Image"), System.Drawing.Image)
        tbExCommCopy.ImageTransparentColor = System.Drawing.Color.White
        tbExCommCopy.Name = "tbExCommCopy"
        tbExCommCopy.Size = New System.Drawing.Size(23, 22)
        tbExCommCopy.Text = "TbPlanFutlar"
        tbExCommCopy.ToolTipText = "Разместить футляр в плане"
        '
        'sep3
        '
        sep3.Name = "sep3"
        sep3.Size = New System.Drawing.Size(6, 25)
        '
        'BtnKotlovan
        '
        BtnKotlovan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        BtnKotlovan.Image = CType(resources.GetObject("BtnKotlovan.Image"), System.Drawing.Image)
        BtnKotlovan.ImageTransparentColor = System.Drawing.Color.White
        BtnKotlovan.Name = "BtnKotlovan"
        BtnKotlovan.Size = New System.Drawing.Size(23, 22)
        BtnKotlovan.Tag = "4"
        BtnKotlovan.Text = "ToolStripButton23"
        BtnKotlovan.ToolTipText = "Добавить котлован с плана"
        '
        'tb_pov
        '
        tb_pov.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_pov.Image = CType(resources.GetObject("tb_pov.Image"), System.Drawing.Image)
        tb_pov.ImageTransparentColor = System.Drawing.Color.White
        tb_pov.Name = "tb_pov"
        tb_pov.Size = New System.Drawing.Size(23, 22)
        tb_pov.Tag = "0"
        tb_pov.Text = "ToolStripButton8"
        tb_pov.ToolTipText = "Добавить элемент забора " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "или ограждения"
        '
        'ToolStripButton9
        '
        ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton9.Image = CType(resources.GetObject("ToolStripButton9.Image"), System.Drawing.Image)
        ToolStripButton9.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton9.Name = "ToolStripButton9"
        ToolStripButton9.Size = New System.Drawing.Size(23, 22)
        ToolStripButton9.Tag = "1"
        ToolStripButton9.Text = "Добавить элемент границы покрытия поверхностей"
        ToolStripButton9.ToolTipText = "Добавить элемент границы " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "покрытия поверхностей"
        '
        'ToolStripButton15
        '
        ToolStripButton15.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton15.Image = CType(resources.GetObject("ToolStripButton15.Image"), System.Drawing.Image)
        ToolStripButton15.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton15.Name = "ToolStripButton15"
        ToolStripButton15.Size = New System.Drawing.Size(23, 22)
        ToolStripButton15.Tag = "1"
        ToolStripButton15.Text = "Добавить элемент границы покрытия поверхностей"
        ToolStripButton15.ToolTipText = "Редактировать элемент границы " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "покрытия поверхностей"
        '
        'ToolStripButton18
        '
        ToolStripButton18.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton18.Image = CType(resources.GetObject("ToolStripButton18.Image"), System.Drawing.Image)
        ToolStripButton18.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton18.Name = "ToolStripButton18"
        ToolStripButton18.Size = New System.Drawing.Size(23, 22)
        ToolStripButton18.Tag = "3"
        ToolStripButton18.Text = "ToolStripButton18"
        ToolStripButton18.ToolTipText = "Добавить элемент " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "рельса железной дороги"
        '
        'ToolStripButton17
        '
        ToolStripButton17.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton17.Image = CType(resources.GetObject("ToolStripButton17.Image"), System.Drawing.Image)
        ToolStripButton17.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton17.Name = "ToolStripButton17"
        ToolStripButton17.Size = New System.Drawing.Size(23, 22)
        ToolStripButton17.Tag = "2"
        ToolStripButton17.ToolTipText = "Добавить периметр здания"
        ToolStripButton17.Visible = False
        '
        'sep4
        '
        sep4.Name = "sep4"
        sep4.Size = New System.Drawing.Size(6, 25)
        '
        'ToolShow_ServPan
        '
        ToolShow_ServPan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolShow_ServPan.Image = CType(resources.GetObject("ToolShow_ServPan.Image"), System.Drawing.Image)
        ToolShow_ServPan.ImageTransparentColor = System.Drawing.Color.White
        ToolShow_ServPan.Name = "ToolShow_ServPan"
        ToolShow_ServPan.Size = New System.Drawing.Size(23, 22)
        ToolShow_ServPan.Text = "Показать команды сервиса"
        '
        'ToolAddSec
        '
        ToolAddSec.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolAddSec.Image = CType(resources.GetObject("ToolAddSec.Image"), System.Drawing.Image)
        ToolAddSec.ImageTransparentColor = System.Drawing.Color.White
        ToolAddSec.Name = "ToolAddSec"
        ToolAddSec.Size = New System.Drawing.Size(23, 22)
        ToolAddSec.Text = "Добавить новую контрукцию сечения сети "
        ToolAddSec.Visible = False
        '
        'ToolOutPlan
        '
        ToolOutPlan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolOutPlan.Image = CType(resources.GetObject("ToolOutPlan.Image"), System.Drawing.Image)
        ToolOutPlan.ImageTransparentColor = System.Drawing.Color.White
        ToolOutPlan.Name = "ToolOutPlan"
        ToolOutPlan.Size = New System.Drawing.Size(23, 22)
        ToolOutPlan.Text = "Построение плана трассы (размещает примитивы в файле плана)"
        ToolOutPlan.ToolTipText = "Построение плана трассы " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(размещает примитивы в файле плана)"
        '
        'toolLoadShaps
        '
        toolLoadShaps.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        toolLoadShaps.Image = CType(resources.GetObject("toolLoadShaps.Image"), System.Drawing.Image)
        toolLoadShaps.ImageTransparentColor = System.Drawing.Color.White
        toolLoadShaps.Name = "toolLoadShaps"
        toolLoadShaps.Size = New System.Drawing.Size(23, 22)
        toolLoadShaps.Text = "Импорт шапок профильных таблиц из файла DWG"
        toolLoadShaps.Visible = False
        '
        'ToolFolders
        '
        ToolFolders.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolFolders.Image = CType(resources.GetObject("ToolFolders.Image"), System.Drawing.Image)
        ToolFolders.ImageTransparentColor = System.Drawing.Color.White
        ToolFolders.Name = "ToolFolders"
        ToolFolders.Size = New System.Drawing.Size(23, 22)
        ToolFolders.Text = "ToolStripButton18"
        ToolFolders.ToolTipText = "Добавить сборку плана"
        '
        'toolAlpha
        '
        toolAlpha.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        toolAlpha.Image = CType(resources.GetObject("toolAlpha.Image"), System.Drawing.Image)
        toolAlpha.ImageTransparentColor = System.Drawing.Color.White
        toolAlpha.Name = "toolAlpha"
        toolAlpha.Size = New System.Drawing.Size(23, 22)
        toolAlpha.Text = "Преобразование символов в текстах на чертеже"
        toolAlpha.Visible = False
        '
        'toolLayerHide
        '
        toolLayerHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        toolLayerHide.Image = CType(resources.GetObject("toolLayerHide.Image"), System.Drawing.Image)
        toolLayerHide.ImageTransparentColor = System.Drawing.Color.White
        toolLayerHide.Name = "toolLayerHide"
        toolLayerHide.Size = New System.Drawing.Size(23, 22)
        toolLayerHide.Text = "t"
        toolLayerHide.ToolTipText = "Скрыть слой, указав на примитив"
        '
        'WizLoad
        '
        WizLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        WizLoad.Image = CType(resources.GetObject("WizLoad.Image"), System.Drawing.Image)
        WizLoad.ImageTransparentColor = System.Drawing.Color.White
        WizLoad.Name = "WizLoad"
        WizLoad.Size = New System.Drawing.Size(23, 22)
        WizLoad.Text = "ToolStripButton11"
        WizLoad.ToolTipText = "Мастер загрузки данных с чертежа плана"
        '
        'sep5
        '
        sep5.Name = "sep5"
        sep5.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton32
        '
        ToolStripButton32.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton32.Image = CType(resources.GetObject("ToolStripButton32.Image"), System.Drawing.Image)
        ToolStripButton32.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton32.Name = "ToolStripButton32"
        ToolStripButton32.Size = New System.Drawing.Size(23, 22)
        ToolStripButton32.Text = "ToolStripButton16"
        ToolStripButton32.ToolTipText = "Импорт/Экспорт информации"
        '
        'toolImportExport
        '
        toolImportExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        toolImportExport.Image = CType(resources.GetObject("toolImportExport.Image"), System.Drawing.Image)
        toolImportExport.ImageTransparentColor = System.Drawing.Color.White
        toolImportExport.Name = "toolImportExport"
        toolImportExport.Size = New System.Drawing.Size(23, 22)
        toolImportExport.ToolTipText = "Передать решения другому"
        '
        'sep6
        '
        sep6.Name = "sep6"
        sep6.Size = New System.Drawing.Size(6, 25)
        sep6.Visible = False
        '
        'tb_Virtual_add_Profil
        '
        tb_Virtual_add_Profil.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_Virtual_add_Profil.Image = CType(resources.GetObject("tb_Virtual_add_Profil.Image"), System.Drawing.Image)
        tb_Virtual_add_Profil.ImageTransparentColor = System.Drawing.Color.White
        tb_Virtual_add_Profil.Name = "tb_Virtual_add_Profil"
        tb_Virtual_add_Profil.Size = New System.Drawing.Size(23, 22)
        tb_Virtual_add_Profil.Tag = "1"
        tb_Virtual_add_Profil.Text = "ToolStripButton10"
        tb_Virtual_add_Profil.ToolTipText = "Добавление оси сети из подготовленной части профиля"
        tb_Virtual_add_Profil.Visible = False
        '
        'tb_Virtual_add_peres
        '
        tb_Virtual_add_peres.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_Virtual_add_peres.Image = CType(resources.GetObject("tb_Virtual_add_peres.Image"), System.Drawing.Image)
        tb_Virtual_add_peres.ImageTransparentColor = System.Drawing.Color.White
        tb_Virtual_add_peres.Name = "tb_Virtual_add_peres"
        tb_Virtual_add_peres.Size = New System.Drawing.Size(23, 22)
        tb_Virtual_add_peres.Text = "ToolStripButton10"
        tb_Virtual_add_peres.ToolTipText = "Поиск пересечек в подготовленной части профиля"
        tb_Virtual_add_peres.Visible = False
        '
        'tb_vertual_add_red
        '
        tb_vertual_add_red.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        tb_vertual_add_red.Image = CType(resources.GetObject("tb_vertual_add_red.Image"), System.Drawing.Image)
        tb_vertual_add_red.ImageTransparentColor = System.Drawing.Color.White
        tb_vertual_add_red.Name = "tb_vertual_add_red"
        tb_vertual_add_red.Size = New System.Drawing.Size(23, 22)
        tb_vertual_add_red.Text = "ToolStripButton11"
        tb_vertual_add_red.ToolTipText = "Добавить готовую линию рельефа планируемой поверхности"
        tb_vertual_add_red.Visible = False
        '
        'Sep7
        '
        Sep7.Name = "Sep7"
        Sep7.Size = New System.Drawing.Size(6, 25)
        Sep7.Visible = False
        '
        'ToolHide_ServPan
        '
        ToolHide_ServPan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolHide_ServPan.Image = CType(resources.GetObject("ToolHide_ServPan.Image"), System.Drawing.Image)
        ToolHide_ServPan.ImageTransparentColor = System.Drawing.Color.White
        ToolHide_ServPan.Name = "ToolHide_ServPan"
        ToolHide_ServPan.Size = New System.Drawing.Size(23, 22)
        ToolHide_ServPan.Text = "Скрыть панель команд сервиса"
        ToolHide_ServPan.Visible = False
        '
        'TIT
        '
        TIT.Name = "TIT"
        TIT.Size = New System.Drawing.Size(40, 25)
        TIT.Text = "50"
        TIT.Visible = False
        '
        'BtnMonit
        '
        BtnMonit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        BtnMonit.Image = CType(resources.GetObject("BtnMonit.Image"), System.Drawing.Image)
        BtnMonit.ImageTransparentColor = System.Drawing.Color.Magenta
        BtnMonit.Name = "BtnMonit"
        BtnMonit.Size = New System.Drawing.Size(23, 22)
        BtnMonit.Text = "ToolStripButton31"
        BtnMonit.Visible = False
        '
        'TmrCalcProfil
        '
        TmrCalcProfil.Interval = 1000
        '
        'TmrPlan
        '
        TmrPlan.Interval = 50
        '
        'TMR_INC
        '
        TMR_INC.Interval = 1000
        '
        'Tmr_AutoSave
        '
        Tmr_AutoSave.Enabled = True
        Tmr_AutoSave.Interval = 60000
        '
        'ToolStripButton11
        '
        ToolStripButton11.Name = "ToolStripButton11"
        ToolStripButton11.Size = New System.Drawing.Size(23, 4)
        '
        'PrintDialog1
        '
        PrintDialog1.UseEXDialog = True
        '
        'Tool_info
        '
        Tool_info.Items.AddRange(New System.Windows.Forms.ToolStripItem() {ToolStripButton25, ToolStripButton26, LicMonitor})
        Tool_info.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Tool_info.Location = New System.Drawing.Point(0, 0)
        Tool_info.Name = "Tool_info"
        Tool_info.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Tool_info.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Tool_info.Size = New System.Drawing.Size(82, 23)
        Tool_info.Stretch = True
        Tool_info.TabIndex = 29
        '
        'ToolStripButton25
        '
        ToolStripButton25.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton25.Image = CType(resources.GetObject("ToolStripButton25.Image"), System.Drawing.Image)
        ToolStripButton25.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton25.Name = "ToolStripButton25"
        ToolStripButton25.Size = New System.Drawing.Size(23, 20)
        ToolStripButton25.Text = "Перейти к просмотру видео с уроками (на канал You Tube)"
        '
        'ToolStripButton26
        '
        ToolStripButton26.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton26.Image = CType(resources.GetObject("ToolStripButton26.Image"), System.Drawing.Image)
        ToolStripButton26.ImageTransparentColor = System.Drawing.Color.White
        ToolStripButton26.Name = "ToolStripButton26"
        ToolStripButton26.Size = New System.Drawing.Size(23, 20)
        ToolStripButton26.Text = "О программе"
        '
        'LicMonitor
        '
        LicMonitor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        LicMonitor.Image = CType(resources.GetObject("LicMonitor.Image"), System.Drawing.Image)
        LicMonitor.ImageTransparentColor = System.Drawing.Color.White
        LicMonitor.Name = "LicMonitor"
        LicMonitor.Size = New System.Drawing.Size(23, 20)
        LicMonitor.Text = "LicMontor"
        LicMonitor.ToolTipText = "Монитор лицензии"
        '
        'Panel_BAR
        '
        Panel_BAR.Controls.Add(Panel10)
        Panel_BAR.Controls.Add(Splitter7)
        Panel_BAR.Controls.Add(Panel11)
        Panel_BAR.Dock = System.Windows.Forms.DockStyle.Top
        Panel_BAR.Location = New System.Drawing.Point(0, 0)
        Panel_BAR.Name = "Panel_BAR"
        Panel_BAR.Size = New System.Drawing.Size(1625, 25)
        Panel_BAR.TabIndex = 30
        '
        'Panel10
        '
        Panel10.AutoSize = True
        Panel10.Controls.Add(ToolPlan)
        Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Panel10.Location = New System.Drawing.Point(0, 0)
        Panel10.Name = "Panel10"
        Panel10.Size = New System.Drawing.Size(1540, 25)
        Panel10.TabIndex = 33
        '
        'Splitter7
        '
        Splitter7.Dock = System.Windows.Forms.DockStyle.Right
        Splitter7.Location = New System.Drawing.Point(1540, 0)
        Splitter7.Name = "Splitter7"
        Splitter7.Size = New System.Drawing.Size(3, 25)
        Splitter7.TabIndex = 32
        Splitter7.TabStop = False
        '
        'Panel11
        '
        Panel11.Controls.Add(Tool_info)
        Panel11.Dock = System.Windows.Forms.DockStyle.Right
        Panel11.Location = New System.Drawing.Point(1543, 0)
        Panel11.Name = "Panel11"
        Panel11.Size = New System.Drawing.Size(82, 25)
        Panel11.TabIndex = 31
        '
        'Panel12
        '
        Panel12.Controls.Add(Panel2)
        Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Panel12.Location = New System.Drawing.Point(0, 25)
        Panel12.Name = "Panel12"
        Panel12.Size = New System.Drawing.Size(1625, 558)
        Panel12.TabIndex = 31
        '
        'Im_Mnu_Profil
        '
        Im_Mnu_Profil.ImageStream = CType(resources.GetObject("Im_Mnu_Profil.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Im_Mnu_Profil.TransparentColor = System.Drawing.Color.White
        Im_Mnu_Profil.Images.SetKeyName(0, "Plita_Centr.bmp")
        Im_Mnu_Profil.Images.SetKeyName(1, "Plita_Smech.bmp")
        Im_Mnu_Profil.Images.SetKeyName(2, "PliteRect.bmp")
        Im_Mnu_Profil.Images.SetKeyName(3, "Col_Cover.bmp")
        Im_Mnu_Profil.Images.SetKeyName(4, "Col_Dno.bmp")
        Im_Mnu_Profil.Images.SetKeyName(5, "Col_Gorlovina.bmp")
        Im_Mnu_Profil.Images.SetKeyName(6, "Col_Manual.bmp")
        Im_Mnu_Profil.Images.SetKeyName(7, "Col_Plita.bmp")
        Im_Mnu_Profil.Images.SetKeyName(8, "Col_Plite_opora.bmp")
        Im_Mnu_Profil.Images.SetKeyName(9, "Col_type — копия.bmp")
        Im_Mnu_Profil.Images.SetKeyName(10, "Gaz_Cover.png")
        Im_Mnu_Profil.Images.SetKeyName(11, "Col_povorot.bmp")
        Im_Mnu_Profil.Images.SetKeyName(12, "Col_Dobor.bmp")
        Im_Mnu_Profil.Images.SetKeyName(13, "Col_Ring.bmp")
        Im_Mnu_Profil.Images.SetKeyName(14, "Ring.bmp")
        Im_Mnu_Profil.Images.SetKeyName(15, "Luk_Circ.bmp")
        Im_Mnu_Profil.Images.SetKeyName(16, "Luk_Rect — копия.bmp")
        Im_Mnu_Profil.Images.SetKeyName(17, "Luk_RRect.bmp")
        Im_Mnu_Profil.Images.SetKeyName(18, "Luk_Zhbt.bmp")
        Im_Mnu_Profil.Images.SetKeyName(19, "Constructor.bmp")
        Im_Mnu_Profil.Images.SetKeyName(20, "Lestn.bmp")
        Im_Mnu_Profil.Images.SetKeyName(21, "Lestn_KL.bmp")
        Im_Mnu_Profil.Images.SetKeyName(22, "resh.bmp")
        Im_Mnu_Profil.Images.SetKeyName(23, "del.png")
        Im_Mnu_Profil.Images.SetKeyName(24, "Lotok.bmp")
        Im_Mnu_Profil.Images.SetKeyName(25, "L.png")
        Im_Mnu_Profil.Images.SetKeyName(26, "C1.png")
        Im_Mnu_Profil.Images.SetKeyName(27, "C2.png")
        Im_Mnu_Profil.Images.SetKeyName(28, "Pesok.bmp")
        Im_Mnu_Profil.Images.SetKeyName(29, "1.bmp")
        Im_Mnu_Profil.Images.SetKeyName(30, "2.bmp")
        Im_Mnu_Profil.Images.SetKeyName(31, "3.bmp")
        Im_Mnu_Profil.Images.SetKeyName(32, "5.bmp")
        Im_Mnu_Profil.Images.SetKeyName(33, "4.bmp")
        Im_Mnu_Profil.Images.SetKeyName(34, "Col_Gorlovina.bmp")
        Im_Mnu_Profil.Images.SetKeyName(35, "Copy.bmp")
        Im_Mnu_Profil.Images.SetKeyName(36, "Insert.bmp")
        '
        'Lic_Image_Status
        '
        Lic_Image_Status.ImageStream = CType(resources.GetObject("Lic_Image_Status.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Lic_Image_Status.TransparentColor = System.Drawing.Color.Transparent
        Lic_Image_Status.Images.SetKeyName(0, "lic_green.png")
        Lic_Image_Status.Images.SetKeyName(1, "lic_orange.png")
        Lic_Image_Status.Images.SetKeyName(2, "lic_red.png")
        Lic_Image_Status.Images.SetKeyName(3, "notConnect.png")
        Lic_Image_Status.Images.SetKeyName(4, "lic_blue.png")
        '
        'StBAR
        '
        StBAR.BackgroundImage = CType(resources.GetObject("StBAR.BackgroundImage"), System.Drawing.Image)
        StBAR.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Progress, ToolStripStatusLabel1, procTxt, txtTimerLoad, txtPubFileName})
        StBAR.Location = New System.Drawing.Point(0, 630)
        StBAR.Name = "StBAR"
        StBAR.Size = New System.Drawing.Size(1625, 22)
        StBAR.TabIndex = 21
        '
        'Progress
        '
        Progress.Name = "Progress"
        Progress.Size = New System.Drawing.Size(220, 16)
        Progress.Step = 5
        '
        'ToolStripStatusLabel1
        '
        ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'procTxt
        '
        procTxt.ImageTransparentColor = System.Drawing.SystemColors.Control
        procTxt.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))
        procTxt.Name = "procTxt"
        procTxt.Size = New System.Drawing.Size(160, 17)
        procTxt.Text = "                                                   "
        '
        'txtTimerLoad
        '
        txtTimerLoad.Margin = New System.Windows.Forms.Padding(5, 3, 0, 2)
        txtTimerLoad.Name = "txtTimerLoad"
        txtTimerLoad.Size = New System.Drawing.Size(26, 17)
        txtTimerLoad.Text = "tmr"
        '
        'txtPubFileName
        '
        txtPubFileName.Name = "txtPubFileName"
        txtPubFileName.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStrip_Peres_2_Exec
        '
        ToolStrip_Peres_2_Exec.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStrip_Peres_2_Exec.Image = CType(resources.GetObject("ToolStrip_Peres_2_Exec.Image"), System.Drawing.Image)
        ToolStrip_Peres_2_Exec.ImageTransparentColor = System.Drawing.Color.Magenta
        ToolStrip_Peres_2_Exec.Name = "ToolStrip_Peres_2_Exec"
        ToolStrip_Peres_2_Exec.Size = New System.Drawing.Size(23, 22)
        ToolStrip_Peres_2_Exec.Text = "ToolStripButton2"
        '
        'ToolStripButton1
        '
        ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        ToolStripButton1.Name = "ToolStripButton1"
        ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        ToolStripButton1.Text = "ToolStripButton1"
        '
        'ToolStripButton3
        '
        ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        ToolStripButton3.Name = "ToolStripButton3"
        ToolStripButton3.Size = New System.Drawing.Size(23, 22)
        ToolStripButton3.Text = "ToolStripButton3"
        '
        'ToolStripButton4
        '
        ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        ToolStripButton4.Name = "ToolStripButton4"
        ToolStripButton4.Size = New System.Drawing.Size(23, 22)
        ToolStripButton4.Text = "ToolStripButton4"
        '
        'ToolStripButton5
        '
        ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        ToolStripButton5.Name = "ToolStripButton5"
        ToolStripButton5.Size = New System.Drawing.Size(23, 22)
        ToolStripButton5.Text = "ToolStripButton5"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1625, 652)
        Me.Controls.Add(Panel12)
        Me.Controls.Add(Panel_BAR)
        Me.Controls.Add(Splitter1)
        Me.Controls.Add(Panel1)
        Me.Controls.Add(StBAR)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(400, 400)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Профиль"
        pmnFunc.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel4.ResumeLayout(False)
        Panel5.ResumeLayout(False)
        Panel8.ResumeLayout(False)
        Panel3.ResumeLayout(False)
        Panel3.PerformLayout()
        Panel6.ResumeLayout(False)
        Panel6.PerformLayout()
        Panel7.ResumeLayout(False)
        GRB_DIA.ResumeLayout(False)
        GRB_DIA.PerformLayout()
        tabs_Tree.ResumeLayout(False)
        Tool_Sec.ResumeLayout(False)
        Tool_Sec.PerformLayout()
        ToolTree.ResumeLayout(False)
        ToolTree.PerformLayout()
        p_profil.ResumeLayout(False)
        tabs.ResumeLayout(False)
        tabImage.ResumeLayout(False)
        tabImage.PerformLayout()
        Panel9.ResumeLayout(False)
        Split_box_win_23_09.Panel1.ResumeLayout(False)
        Split_box_win_23_09.Panel1.PerformLayout()
        Split_box_win_23_09.Panel2.ResumeLayout(False)
        Split_box_win_23_09.Panel2.PerformLayout()
        CType(Split_box_win_23_09, System.ComponentModel.ISupportInitialize).EndInit()
        Split_box_win_23_09.ResumeLayout(False)
        panSecModel.ResumeLayout(False)
        CType(SecpBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(sol3dWarn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(pBox, System.ComponentModel.ISupportInitialize).EndInit()
        ToolPlanFilter.ResumeLayout(False)
        ToolPlanFilter.PerformLayout()
        CType(bPlan, System.ComponentModel.ISupportInitialize).EndInit()
        POS_PANEL.ResumeLayout(False)
        ToolProfil.ResumeLayout(False)
        ToolProfil.PerformLayout()
        tabSpecifications.ResumeLayout(False)
        tabSpecifications.PerformLayout()
        CType(tab_Specification, System.ComponentModel.ISupportInitialize).EndInit()
        ToolStrip2.ResumeLayout(False)
        ToolStrip2.PerformLayout()
        TabColodec.ResumeLayout(False)
        TabColodec.PerformLayout()
        CType(Tabl_Colodec, System.ComponentModel.ISupportInitialize).EndInit()
        Panel13.ResumeLayout(False)
        Panel13.PerformLayout()
        Panel14.ResumeLayout(False)
        Panel14.PerformLayout()
        ToolStrip4.ResumeLayout(False)
        ToolStrip4.PerformLayout()
        tabSolutionArhives.ResumeLayout(False)
        tabSolutionArhives.PerformLayout()
        CType(Arch_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        ToolStrip1.ResumeLayout(False)
        ToolStrip1.PerformLayout()
        tabDwgs.ResumeLayout(False)
        tabDwgs.PerformLayout()
        ToolStrip3.ResumeLayout(False)
        ToolStrip3.PerformLayout()
        tabProj.ResumeLayout(False)
        Panel2.ResumeLayout(False)
        psm_sel_sec.ResumeLayout(False)
        ToolPlan.ResumeLayout(False)
        ToolPlan.PerformLayout()
        Tool_info.ResumeLayout(False)
        Tool_info.PerformLayout()
        Panel_BAR.ResumeLayout(False)
        Panel_BAR.PerformLayout()
        Panel10.ResumeLayout(False)
        Panel10.PerformLayout()
        Panel11.ResumeLayout(False)
        Panel11.PerformLayout()
        Panel12.ResumeLayout(False)
        StBAR.ResumeLayout(False)
        StBAR.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
