Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.LstComms = New System.Windows.Forms.ListBox()
        Me.pmnFunc = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuLocalDataUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyTrs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopySec = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettLoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddPlan = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoadShap = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdd_trassa_fromFileXML = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdd_trassa_fromFileDWG = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrassaDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrassaRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdd_stamp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Add_Folder = New System.Windows.Forms.ToolStripMenuItem()
        Me.Editor_Grps = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSecImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyAsMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDrawSecToDWG = New System.Windows.Forms.ToolStripMenuItem()
        Me.TmrAutoLoad = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.PropObj = New System.Windows.Forms.PropertyGrid()
        Me.PropSelector = New System.Windows.Forms.PropertyGrid()
        Me.Splitter4 = New System.Windows.Forms.Splitter()
        Me.Splitter3 = New System.Windows.Forms.Splitter()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.dTree = New System.Windows.Forms.TreeView()
        Me.TREE_IMG = New System.Windows.Forms.ImageList(Me.components)
        Me.GRB_DIA = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tmax = New System.Windows.Forms.TextBox()
        Me.tmin = New System.Windows.Forms.TextBox()
        Me.tabs_Tree = New System.Windows.Forms.TabControl()
        Me.Tab_PrSolutions = New System.Windows.Forms.TabPage()
        Me.Tab_PrSec = New System.Windows.Forms.TabPage()
        Me.tab_Plans = New System.Windows.Forms.TabPage()
        Me.Tab_settings = New System.Windows.Forms.TabPage()
        Me.tab_Loaders = New System.Windows.Forms.TabPage()
        Me.Tool_Sec = New System.Windows.Forms.ToolStrip()
        Me.sec_bk = New System.Windows.Forms.ToolStripButton()
        Me.sec_kan_op = New System.Windows.Forms.ToolStripButton()
        Me.sec_kan = New System.Windows.Forms.ToolStripButton()
        Me.sec_FBS = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.tCount = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЛюбоеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.d_Diapazone = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.SecOK = New System.Windows.Forms.ToolStripButton()
        Me.SecCancel = New System.Windows.Forms.ToolStripButton()
        Me.ToolTree = New System.Windows.Forms.ToolStrip()
        Me.Cat_Plans = New System.Windows.Forms.ToolStripButton()
        Me.Cat_Solutions = New System.Windows.Forms.ToolStripButton()
        Me.Cat_Secs = New System.Windows.Forms.ToolStripButton()
        Me.cat_ts1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Cat_loaders = New System.Windows.Forms.ToolStripButton()
        Me.Cat_Settings = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Cat_DataBase = New System.Windows.Forms.ToolStripButton()
        Me.Cat_Shapes = New System.Windows.Forms.ToolStripButton()
        Me.Cat_OSN = New System.Windows.Forms.ToolStripButton()
        Me.cat_ts2 = New System.Windows.Forms.ToolStripSeparator()
        Me.optFind = New System.Windows.Forms.ToolStripButton()
        Me.cat_FinderKey = New System.Windows.Forms.ToolStripTextBox()
        Me.cat_filterType = New System.Windows.Forms.ToolStripDropDownButton()
        Me.BA = New System.Windows.Forms.Button()
        Me.p_profil = New System.Windows.Forms.Panel()
        Me.tabs = New System.Windows.Forms.TabControl()
        Me.tabImage = New System.Windows.Forms.TabPage()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Split_box_win_23_09 = New System.Windows.Forms.SplitContainer()
        Me.Drw_TabData = New System.Windows.Forms.CheckBox()
        Me.PeresCount = New System.Windows.Forms.Label()
        Me.BF_I = New System.Windows.Forms.Button()
        Me.FontPlan = New System.Windows.Forms.Label()
        Me.Drw_Tabl_profil = New System.Windows.Forms.CheckBox()
        Me.Drw_FIO = New System.Windows.Forms.CheckBox()
        Me.BF2 = New System.Windows.Forms.Button()
        Me.BF1 = New System.Windows.Forms.Button()
        Me.Drw_naPov = New System.Windows.Forms.CheckBox()
        Me.Drw_Mark = New System.Windows.Forms.CheckBox()
        Me.Drw_Hol = New System.Windows.Forms.CheckBox()
        Me.Drw_pro = New System.Windows.Forms.CheckBox()
        Me.Drw_Per = New System.Windows.Forms.CheckBox()
        Me.Drw_Red = New System.Windows.Forms.CheckBox()
        Me.FN_MARK = New System.Windows.Forms.Button()
        Me.Drw_Blk = New System.Windows.Forms.CheckBox()
        Me.BF = New System.Windows.Forms.Button()
        Me.TxtNumCol = New System.Windows.Forms.Label()
        Me.SecNames = New System.Windows.Forms.ListBox()
        Me.BFB = New System.Windows.Forms.Button()
        Me.LMark = New System.Windows.Forms.Label()
        Me.TreeData = New System.Windows.Forms.TreeView()
        Me.panSecModel = New System.Windows.Forms.Panel()
        Me.SecpBox = New System.Windows.Forms.PictureBox()
        Me.sol3dWarn = New System.Windows.Forms.PictureBox()
        Me.LHT = New System.Windows.Forms.ListBox()
        Me.multiEdit = New System.Windows.Forms.TextBox()
        Me.L_Spec = New System.Windows.Forms.Label()
        Me.pBox = New System.Windows.Forms.PictureBox()
        Me.ToolPlanFilter = New System.Windows.Forms.ToolStrip()
        Me.PLanFilterObj = New System.Windows.Forms.ToolStripSplitButton()
        Me.ExPik = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVisComms = New System.Windows.Forms.ToolStripMenuItem()
        Me.planShowPrAxe = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuvisDor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVisPov = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVisTrg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVisRedTrg = New System.Windows.Forms.ToolStripMenuItem()
        Me.AxeServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.bPlan = New System.Windows.Forms.PictureBox()
        Me.Splitter5 = New System.Windows.Forms.Splitter()
        Me.POS_PANEL = New System.Windows.Forms.Panel()
        Me.POS_Props = New System.Windows.Forms.PropertyGrid()
        Me.Splitter6 = New System.Windows.Forms.Splitter()
        Me.POS_Zones = New System.Windows.Forms.ListBox()
        Me.ToolProfil = New System.Windows.Forms.ToolStrip()
        Me.tbprofil_refresh = New System.Windows.Forms.ToolStripButton()
        Me.tbSelected = New System.Windows.Forms.ToolStripButton()
        Me.tb_UpDown_Trassa = New System.Windows.Forms.ToolStripButton()
        Me.tbSelected2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnStringTruba = New System.Windows.Forms.ToolStripButton()
        Me.tbLocalEdit = New System.Windows.Forms.ToolStripButton()
        Me.tb_EditZal = New System.Windows.Forms.ToolStripButton()
        Me.txtZal = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton16 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSplitButton2 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.move_pnt_left = New System.Windows.Forms.ToolStripButton()
        Me.move_LR = New System.Windows.Forms.ToolStripButton()
        Me.move_pnt_right = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TbInPnt_withoutColod = New System.Windows.Forms.ToolStripButton()
        Me.tbInPlan_withoutColodec = New System.Windows.Forms.ToolStripButton()
        Me.tbInPnt = New System.Windows.Forms.ToolStripButton()
        Me.InsPntPlan = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbTrbCopy = New System.Windows.Forms.ToolStripButton()
        Me.tbRazr = New System.Windows.Forms.ToolStripButton()
        Me.DynamicInput = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.btn_Undo = New System.Windows.Forms.ToolStripButton()
        Me.btn_Redo = New System.Windows.Forms.ToolStripButton()
        Me.Tool_acadprofilOut = New System.Windows.Forms.ToolStripSplitButton()
        Me.Profil_OUTS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnLock = New System.Windows.Forms.ToolStripButton()
        Me.Colodec_Constructor = New System.Windows.Forms.ToolStripButton()
        Me.OUT_Num = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton22 = New System.Windows.Forms.ToolStripButton()
        Me.del_comm_select = New System.Windows.Forms.ToolStripButton()
        Me.planShow = New System.Windows.Forms.ToolStripButton()
        Me.prof_razrez = New System.Windows.Forms.ToolStripButton()
        Me.tbProfilOutAcad = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.pos_show_butt = New System.Windows.Forms.ToolStripButton()
        Me.tb_Hide_All_cols = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton23 = New System.Windows.Forms.ToolStripButton()
        Me.btnRedConstructor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.pub3d = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.TbposTrassa_Add = New System.Windows.Forms.ToolStripButton()
        Me.TbSloys = New System.Windows.Forms.ToolStripSplitButton()
        Me.SloyTECH = New System.Windows.Forms.ToolStripMenuItem()
        Me.SloyPos = New System.Windows.Forms.ToolStripMenuItem()
        Me.SloyGEOL = New System.Windows.Forms.ToolStripMenuItem()
        Me.SloyGEOD = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbMoveToProfil = New System.Windows.Forms.ToolStripButton()
        Me.TbOptions = New System.Windows.Forms.ToolStripButton()
        Me.VisRect = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.LSelectObj = New System.Windows.Forms.ToolStripLabel()
        Me.IzmCount = New System.Windows.Forms.ToolStripLabel()
        Me.BtnFormats = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripButton29 = New System.Windows.Forms.ToolStripButton()
        Me.PROF_COPY = New System.Windows.Forms.ToolStripButton()
        Me.PROF_INSERT = New System.Windows.Forms.ToolStripButton()
        Me.tabSpecifications = New System.Windows.Forms.TabPage()
        Me.tab_Specification = New System.Windows.Forms.DataGridView()
        Me.izPosition = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izCodeObor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izZavod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IzEdIzm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PikKol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izMassa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.izComment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.RecalcSpecif = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton28 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton30 = New System.Windows.Forms.ToolStripButton()
        Me.TabColodec = New System.Windows.Forms.TabPage()
        Me.Tabl_Colodec = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Dtrb = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.H_work = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.H_Gorl = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.TabCol_To_DWG = New System.Windows.Forms.Button()
        Me.TabColActiveDWG = New System.Windows.Forms.Button()
        Me.NK = New System.Windows.Forms.CheckBox()
        Me.K2 = New System.Windows.Forms.CheckBox()
        Me.K1 = New System.Windows.Forms.CheckBox()
        Me.VD = New System.Windows.Forms.CheckBox()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton27 = New System.Windows.Forms.ToolStripButton()
        Me.tabSolutionArhives = New System.Windows.Forms.TabPage()
        Me.Arch_Grid = New System.Windows.Forms.DataGridView()
        Me.fName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.setArchInterval = New System.Windows.Forms.ToolStripButton()
        Me.delArchive = New System.Windows.Forms.ToolStripButton()
        Me.selectFilter = New System.Windows.Forms.ToolStripComboBox()
        Me.delArchive_All = New System.Windows.Forms.ToolStripButton()
        Me.tabDwgs = New System.Windows.Forms.TabPage()
        Me.DwgBrowser = New System.Windows.Forms.ListView()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.LFolder = New System.Windows.Forms.ToolStripLabel()
        Me.DestPath = New System.Windows.Forms.ToolStripTextBox()
        Me.TabUser = New System.Windows.Forms.TabPage()
        Me.tabProj = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Splitter9 = New System.Windows.Forms.Splitter()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Splitter8 = New System.Windows.Forms.Splitter()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.TmrRedraw = New System.Windows.Forms.Timer(Me.components)
        Me.DiaOpen = New System.Windows.Forms.OpenFileDialog()
        Me.TmrIndicate = New System.Windows.Forms.Timer(Me.components)
        Me.psm_sel_sec = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PMMMM = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolPlan = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.reload_all = New System.Windows.Forms.ToolStripMenuItem()
        Me.reload_blk = New System.Windows.Forms.ToolStripMenuItem()
        Me.reload_red = New System.Windows.Forms.ToolStripMenuItem()
        Me.reload_pr = New System.Windows.Forms.ToolStripMenuItem()
        Me.reload_ex = New System.Windows.Forms.ToolStripMenuItem()
        Me.reload_dor = New System.Windows.Forms.ToolStripMenuItem()
        Me.reload_txtH = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton24 = New System.Windows.Forms.ToolStripButton()
        Me.tb_add_pr_Axe = New System.Windows.Forms.ToolStripButton()
        Me.commLoadFromAcad = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CommMakeTrgMdel_blk = New System.Windows.Forms.ToolStripButton()
        Me.CommMakeTrgMdel_red = New System.Windows.Forms.ToolStripButton()
        Me.CommMakeTrgMdelPoints = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.tb_set_piketH2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.tb_arc_pikets = New System.Windows.Forms.ToolStripButton()
        Me.addTrg3Points = New System.Windows.Forms.ToolStripSplitButton()
        Me.Pik3AndTRg = New System.Windows.Forms.ToolStripMenuItem()
        Me.psmAdd4pnt2trg = New System.Windows.Forms.ToolStripMenuItem()
        Me.addTrgAndGrani = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPtrg_Add = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetRefTrg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_piket_remont_link = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton20 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton21 = New System.Windows.Forms.ToolStripButton()
        Me.tb_add_piket_red = New System.Windows.Forms.ToolStripButton()
        Me.PikAdd4PntAnd2trg_tred = New System.Windows.Forms.ToolStripButton()
        Me.tb_red_pikets = New System.Windows.Forms.ToolStripButton()
        Me.tb_red_trgs2 = New System.Windows.Forms.ToolStripButton()
        Me.Tbtn_deleteAllTrgs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Del_Trg_Filter = New System.Windows.Forms.ToolStripSplitButton()
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCommLine = New System.Windows.Forms.ToolStripButton()
        Me.btnCommTelRect = New System.Windows.Forms.ToolStripButton()
        Me.btncommCircle = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.btncommRect = New System.Windows.Forms.ToolStripButton()
        Me.E_btncommCircle = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton31 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton14 = New System.Windows.Forms.ToolStripButton()
        Me.Add_trn_otv = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton13 = New System.Windows.Forms.ToolStripButton()
        Me.tb_opora_add = New System.Windows.Forms.ToolStripButton()
        Me.tbExCommCopy = New System.Windows.Forms.ToolStripButton()
        Me.sep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.BtnKotlovan = New System.Windows.Forms.ToolStripButton()
        Me.tb_pov = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton18 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton17 = New System.Windows.Forms.ToolStripButton()
        Me.sep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolShow_ServPan = New System.Windows.Forms.ToolStripButton()
        Me.ToolAddSec = New System.Windows.Forms.ToolStripButton()
        Me.ToolOutPlan = New System.Windows.Forms.ToolStripButton()
        Me.toolLoadShaps = New System.Windows.Forms.ToolStripButton()
        Me.ToolFolders = New System.Windows.Forms.ToolStripButton()
        Me.toolAlpha = New System.Windows.Forms.ToolStripButton()
        Me.toolLayerHide = New System.Windows.Forms.ToolStripButton()
        Me.WizLoad = New System.Windows.Forms.ToolStripButton()
        Me.sep5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton32 = New System.Windows.Forms.ToolStripButton()
        Me.toolImportExport = New System.Windows.Forms.ToolStripButton()
        Me.sep6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tb_Virtual_add_Profil = New System.Windows.Forms.ToolStripButton()
        Me.tb_Virtual_add_peres = New System.Windows.Forms.ToolStripButton()
        Me.tb_vertual_add_red = New System.Windows.Forms.ToolStripButton()
        Me.Sep7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolHide_ServPan = New System.Windows.Forms.ToolStripButton()
        Me.TIT = New System.Windows.Forms.ToolStripTextBox()
        Me.BtnMonit = New System.Windows.Forms.ToolStripButton()
        Me.TmrCalcProfil = New System.Windows.Forms.Timer(Me.components)
        Me.TmrPlan = New System.Windows.Forms.Timer(Me.components)
        Me.TMR_INC = New System.Windows.Forms.Timer(Me.components)
        Me.Tmr_AutoSave = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.Tool_info = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton25 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton26 = New System.Windows.Forms.ToolStripButton()
        Me.LicMonitor = New System.Windows.Forms.ToolStripButton()
        Me.Panel_BAR = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Splitter7 = New System.Windows.Forms.Splitter()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Im_Mnu_Profil = New System.Windows.Forms.ImageList(Me.components)
        Me.Lic_Image_Status = New System.Windows.Forms.ImageList(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.StBAR = New System.Windows.Forms.StatusStrip()
        Me.Progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.procTxt = New System.Windows.Forms.ToolStripStatusLabel()
        Me.txtTimerLoad = New System.Windows.Forms.ToolStripStatusLabel()
        Me.txtPubFileName = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip_Peres_2_Exec = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.pmnFunc.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.GRB_DIA.SuspendLayout()
        Me.tabs_Tree.SuspendLayout()
        Me.Tool_Sec.SuspendLayout()
        Me.ToolTree.SuspendLayout()
        Me.p_profil.SuspendLayout()
        Me.tabs.SuspendLayout()
        Me.tabImage.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.Split_box_win_23_09, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Split_box_win_23_09.Panel1.SuspendLayout()
        Me.Split_box_win_23_09.Panel2.SuspendLayout()
        Me.Split_box_win_23_09.SuspendLayout()
        Me.panSecModel.SuspendLayout()
        CType(Me.SecpBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sol3dWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolPlanFilter.SuspendLayout()
        CType(Me.bPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.POS_PANEL.SuspendLayout()
        Me.ToolProfil.SuspendLayout()
        Me.tabSpecifications.SuspendLayout()
        CType(Me.tab_Specification, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.TabColodec.SuspendLayout()
        CType(Me.Tabl_Colodec, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel13.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.tabSolutionArhives.SuspendLayout()
        CType(Me.Arch_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.tabDwgs.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.tabProj.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.psm_sel_sec.SuspendLayout()
        Me.ToolPlan.SuspendLayout()
        Me.Tool_info.SuspendLayout()
        Me.Panel_BAR.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.StBAR.SuspendLayout()
        Me.SuspendLayout()
        '
        'LstComms
        '
        Me.LstComms.BackColor = System.Drawing.Color.LightBlue
        Me.LstComms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstComms.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LstComms.FormattingEnabled = True
        Me.LstComms.IntegralHeight = False
        Me.LstComms.ItemHeight = 16
        Me.LstComms.Location = New System.Drawing.Point(0, 0)
        Me.LstComms.Name = "LstComms"
        Me.LstComms.Size = New System.Drawing.Size(1625, 44)
        Me.LstComms.TabIndex = 0
        '
        'pmnFunc
        '
        Me.pmnFunc.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLocalDataUpdate, Me.mnuCopyTrs, Me.mnuCopySec, Me.mnuSettLoc, Me.mnuAddPlan, Me.mnuLoadShap, Me.mnuAdd_trassa_fromFileXML, Me.mnuAdd_trassa_fromFileDWG, Me.mnuTrassaDelete, Me.mnuTrassaRename, Me.mnuAdd_stamp, Me.Add_Folder, Me.Editor_Grps, Me.mnuSecImport, Me.mnuCopyAsMove, Me.mnuDrawSecToDWG})
        Me.pmnFunc.Name = "pmnFunc"
        Me.pmnFunc.Size = New System.Drawing.Size(271, 356)
        '
        'mnuLocalDataUpdate
        '
        Me.mnuLocalDataUpdate.Image = CType(resources.GetObject("mnuLocalDataUpdate.Image"), System.Drawing.Image)
        Me.mnuLocalDataUpdate.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuLocalDataUpdate.Name = "mnuLocalDataUpdate"
        Me.mnuLocalDataUpdate.Size = New System.Drawing.Size(270, 22)
        Me.mnuLocalDataUpdate.Text = "Обновить"
        Me.mnuLocalDataUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mnuCopyTrs
        '
        Me.mnuCopyTrs.Image = CType(resources.GetObject("mnuCopyTrs.Image"), System.Drawing.Image)
        Me.mnuCopyTrs.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuCopyTrs.Name = "mnuCopyTrs"
        Me.mnuCopyTrs.Size = New System.Drawing.Size(270, 22)
        Me.mnuCopyTrs.Text = "Добавить копию"
        '
        'mnuCopySec
        '
        Me.mnuCopySec.Image = CType(resources.GetObject("mnuCopySec.Image"), System.Drawing.Image)
        Me.mnuCopySec.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuCopySec.Name = "mnuCopySec"
        Me.mnuCopySec.Size = New System.Drawing.Size(270, 22)
        Me.mnuCopySec.Text = "Добавить копию"
        '
        'mnuSettLoc
        '
        Me.mnuSettLoc.Image = CType(resources.GetObject("mnuSettLoc.Image"), System.Drawing.Image)
        Me.mnuSettLoc.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuSettLoc.Name = "mnuSettLoc"
        Me.mnuSettLoc.Size = New System.Drawing.Size(270, 22)
        Me.mnuSettLoc.Text = "Создать локальные настройки"
        '
        'mnuAddPlan
        '
        Me.mnuAddPlan.Image = CType(resources.GetObject("mnuAddPlan.Image"), System.Drawing.Image)
        Me.mnuAddPlan.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuAddPlan.Name = "mnuAddPlan"
        Me.mnuAddPlan.Size = New System.Drawing.Size(270, 22)
        Me.mnuAddPlan.Text = "Добавить сборку плана"
        '
        'mnuLoadShap
        '
        Me.mnuLoadShap.Image = CType(resources.GetObject("mnuLoadShap.Image"), System.Drawing.Image)
        Me.mnuLoadShap.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuLoadShap.Name = "mnuLoadShap"
        Me.mnuLoadShap.Size = New System.Drawing.Size(270, 22)
        Me.mnuLoadShap.Text = "Загрузка шапок"
        '
        'mnuAdd_trassa_fromFileXML
        '
        Me.mnuAdd_trassa_fromFileXML.Image = CType(resources.GetObject("mnuAdd_trassa_fromFileXML.Image"), System.Drawing.Image)
        Me.mnuAdd_trassa_fromFileXML.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuAdd_trassa_fromFileXML.Name = "mnuAdd_trassa_fromFileXML"
        Me.mnuAdd_trassa_fromFileXML.Size = New System.Drawing.Size(270, 22)
        Me.mnuAdd_trassa_fromFileXML.Text = "Добавить решения из XML-файлов"
        '
        'mnuAdd_trassa_fromFileDWG
        '
        Me.mnuAdd_trassa_fromFileDWG.Image = CType(resources.GetObject("mnuAdd_trassa_fromFileDWG.Image"), System.Drawing.Image)
        Me.mnuAdd_trassa_fromFileDWG.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuAdd_trassa_fromFileDWG.Name = "mnuAdd_trassa_fromFileDWG"
        Me.mnuAdd_trassa_fromFileDWG.Size = New System.Drawing.Size(270, 22)
        Me.mnuAdd_trassa_fromFileDWG.Text = "Добавить решения из DWG-файла"
        '
        'mnuTrassaDelete
        '
        Me.mnuTrassaDelete.Image = CType(resources.GetObject("mnuTrassaDelete.Image"), System.Drawing.Image)
        Me.mnuTrassaDelete.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuTrassaDelete.Name = "mnuTrassaDelete"
        Me.mnuTrassaDelete.Size = New System.Drawing.Size(270, 22)
        Me.mnuTrassaDelete.Text = NameMenu_Colod_CLR
        '
        'mnuTrassaRename
        '
        Me.mnuTrassaRename.Image = CType(resources.GetObject("mnuTrassaRename.Image"), System.Drawing.Image)
        Me.mnuTrassaRename.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuTrassaRename.Name = "mnuTrassaRename"
        Me.mnuTrassaRename.Size = New System.Drawing.Size(270, 22)
        Me.mnuTrassaRename.Text = "Переименовать"
        '
        'mnuAdd_stamp
        '
        Me.mnuAdd_stamp.Image = CType(resources.GetObject("mnuAdd_stamp.Image"), System.Drawing.Image)
        Me.mnuAdd_stamp.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuAdd_stamp.Name = "mnuAdd_stamp"
        Me.mnuAdd_stamp.Size = New System.Drawing.Size(270, 22)
        Me.mnuAdd_stamp.Text = "Добавить копию штампа"
        '
        'Add_Folder
        '
        Me.Add_Folder.Image = CType(resources.GetObject("Add_Folder.Image"), System.Drawing.Image)
        Me.Add_Folder.ImageTransparentColor = System.Drawing.Color.White
        Me.Add_Folder.Name = "Add_Folder"
        Me.Add_Folder.Size = New System.Drawing.Size(270, 22)
        Me.Add_Folder.Text = "Добавить группу"
        Me.Add_Folder.Visible = False
        '
        'Editor_Grps
        '
        Me.Editor_Grps.Image = CType(resources.GetObject("Editor_Grps.Image"), System.Drawing.Image)
        Me.Editor_Grps.ImageTransparentColor = System.Drawing.Color.White
        Me.Editor_Grps.Name = "Editor_Grps"
        Me.Editor_Grps.Size = New System.Drawing.Size(270, 22)
        Me.Editor_Grps.Text = "Открыть редактор групп"
        Me.Editor_Grps.Visible = False
        '
        'mnuSecImport
        '
        Me.mnuSecImport.Image = My.Resources.Resources.Settings
        Me.mnuSecImport.Name = "mnuSecImport"
        Me.mnuSecImport.Size = New System.Drawing.Size(270, 22)
        Me.mnuSecImport.Text = "Импортировать поперечники"
        Me.mnuSecImport.ToolTipText = "Импортировать сечения"
        '
        'mnuCopyAsMove
        '
        Me.mnuCopyAsMove.Image = CType(resources.GetObject("mnuCopyAsMove.Image"), System.Drawing.Image)
        Me.mnuCopyAsMove.ImageTransparentColor = System.Drawing.Color.White
        Me.mnuCopyAsMove.Name = "mnuCopyAsMove"
        Me.mnuCopyAsMove.Size = New System.Drawing.Size(270, 22)
        Me.mnuCopyAsMove.Text = "Внести в шаблоны"
        '
        'mnuDrawSecToDWG
        '
        Me.mnuDrawSecToDWG.Image = My.Resources.Resources.Dw
        Me.mnuDrawSecToDWG.Name = "mnuDrawSecToDWG"
        Me.mnuDrawSecToDWG.Size = New System.Drawing.Size(270, 22)
        Me.mnuDrawSecToDWG.Text = "Рисовать поперечники в dwg-файл"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LstComms)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 586)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1625, 44)
        Me.Panel1.TabIndex = 22
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 583)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(1625, 3)
        Me.Splitter1.TabIndex = 24
        Me.Splitter1.TabStop = False
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.Splitter4)
        Me.Panel4.Controls.Add(Me.Splitter3)
        Me.Panel4.Controls.Add(Me.Panel3)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(280, 558)
        Me.Panel4.TabIndex = 27
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Panel8)
        Me.Panel5.Controls.Add(Me.PropSelector)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(3, 245)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(277, 313)
        Me.Panel5.TabIndex = 31
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.PropObj)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(0, 43)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(277, 270)
        Me.Panel8.TabIndex = 4
        '
        'PropObj
        '
        Me.PropObj.CategoryForeColor = System.Drawing.Color.Navy
        Me.PropObj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropObj.LineColor = System.Drawing.SystemColors.ControlDark
        Me.PropObj.Location = New System.Drawing.Point(0, 0)
        Me.PropObj.Name = "PropObj"
        Me.PropObj.Size = New System.Drawing.Size(277, 270)
        Me.PropObj.TabIndex = 2
        Me.PropObj.UseCompatibleTextRendering = True
        '
        'PropSelector
        '
        Me.PropSelector.CategoryForeColor = System.Drawing.Color.SteelBlue
        Me.PropSelector.Dock = System.Windows.Forms.DockStyle.Top
        Me.PropSelector.HelpVisible = False
        Me.PropSelector.LineColor = System.Drawing.SystemColors.ControlDark
        Me.PropSelector.Location = New System.Drawing.Point(0, 0)
        Me.PropSelector.Name = "PropSelector"
        Me.PropSelector.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PropSelector.Size = New System.Drawing.Size(277, 43)
        Me.PropSelector.TabIndex = 3
        Me.PropSelector.ToolbarVisible = False
        Me.PropSelector.UseCompatibleTextRendering = True
        Me.PropSelector.Visible = False
        '
        'Splitter4
        '
        Me.Splitter4.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.Splitter4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter4.Location = New System.Drawing.Point(3, 238)
        Me.Splitter4.Name = "Splitter4"
        Me.Splitter4.Size = New System.Drawing.Size(277, 7)
        Me.Splitter4.TabIndex = 30
        Me.Splitter4.TabStop = False
        '
        'Splitter3
        '
        Me.Splitter3.Location = New System.Drawing.Point(0, 238)
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(3, 320)
        Me.Splitter3.TabIndex = 29
        Me.Splitter3.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel6)
        Me.Panel3.Controls.Add(Me.ToolTree)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(280, 238)
        Me.Panel3.TabIndex = 18
        '
        'Panel6
        '
        Me.Panel6.BackgroundImage = CType(resources.GetObject("Panel6.BackgroundImage"), System.Drawing.Image)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Controls.Add(Me.Panel7)
        Me.Panel6.Controls.Add(Me.Tool_Sec)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(0, 25)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(280, 213)
        Me.Panel6.TabIndex = 19
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.dTree)
        Me.Panel7.Controls.Add(Me.GRB_DIA)
        Me.Panel7.Controls.Add(Me.tabs_Tree)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(276, 184)
        Me.Panel7.TabIndex = 20
        '
        'dTree
        '
        Me.dTree.BackColor = System.Drawing.SystemColors.Info
        Me.dTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dTree.ImageIndex = 0
        Me.dTree.ImageList = Me.TREE_IMG
        Me.dTree.Indent = 19
        Me.dTree.Location = New System.Drawing.Point(0, 0)
        Me.dTree.Name = "dTree"
        Me.dTree.SelectedImageIndex = 0
        Me.dTree.Size = New System.Drawing.Size(276, 141)
        Me.dTree.TabIndex = 1
        '
        'TREE_IMG
        '
        Me.TREE_IMG.ImageStream = CType(resources.GetObject("TREE_IMG.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TREE_IMG.TransparentColor = System.Drawing.Color.White
        Me.TREE_IMG.Images.SetKeyName(0, "del_obj.bmp")
        Me.TREE_IMG.Images.SetKeyName(1, "pikets.bmp")
        Me.TREE_IMG.Images.SetKeyName(2, "trgs_m.bmp")
        Me.TREE_IMG.Images.SetKeyName(3, "trs.bmp")
        Me.TREE_IMG.Images.SetKeyName(4, "Ex_comms.bmp")
        Me.TREE_IMG.Images.SetKeyName(5, "Pov.bmp")
        Me.TREE_IMG.Images.SetKeyName(6, "pov_dor.bmp")
        Me.TREE_IMG.Images.SetKeyName(7, "pov_home.bmp")
        Me.TREE_IMG.Images.SetKeyName(8, "pov_relsa.bmp")
        Me.TREE_IMG.Images.SetKeyName(9, "pov_zabor.bmp")
        Me.TREE_IMG.Images.SetKeyName(10, "comm_Elps.bmp")
        Me.TREE_IMG.Images.SetKeyName(11, "comm_Line.bmp")
        Me.TREE_IMG.Images.SetKeyName(12, "comm_rect.bmp")
        Me.TREE_IMG.Images.SetKeyName(13, "comm_Tel.bmp")
        Me.TREE_IMG.Images.SetKeyName(14, "Trs_close.bmp")
        Me.TREE_IMG.Images.SetKeyName(15, "Shaps.bmp")
        Me.TREE_IMG.Images.SetKeyName(16, "shap.bmp")
        Me.TREE_IMG.Images.SetKeyName(17, "sec.bmp")
        Me.TREE_IMG.Images.SetKeyName(18, "plans.bmp")
        Me.TREE_IMG.Images.SetKeyName(19, "Settings.bmp")
        Me.TREE_IMG.Images.SetKeyName(20, "DWG.bmp")
        Me.TREE_IMG.Images.SetKeyName(21, "Redpikets.bmp")
        Me.TREE_IMG.Images.SetKeyName(22, "Redtreangs.bmp")
        Me.TREE_IMG.Images.SetKeyName(23, "Opora.bmp")
        Me.TREE_IMG.Images.SetKeyName(24, "Shtamp.bmp")
        Me.TREE_IMG.Images.SetKeyName(25, "sett.bmp")
        Me.TREE_IMG.Images.SetKeyName(26, "trg_magenta.BMP")
        Me.TREE_IMG.Images.SetKeyName(27, "trg_blue.BMP")
        Me.TREE_IMG.Images.SetKeyName(28, "trg_Yellow.png")
        Me.TREE_IMG.Images.SetKeyName(29, "img_db.BMP")
        Me.TREE_IMG.Images.SetKeyName(30, "pov_kotlovan.bmp")
        Me.TREE_IMG.Images.SetKeyName(31, "trs (2).bmp")
        Me.TREE_IMG.Images.SetKeyName(32, "ing_trg.png")
        '
        'GRB_DIA
        '
        Me.GRB_DIA.Controls.Add(Me.Label2)
        Me.GRB_DIA.Controls.Add(Me.tmax)
        Me.GRB_DIA.Controls.Add(Me.tmin)
        Me.GRB_DIA.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GRB_DIA.Location = New System.Drawing.Point(0, 141)
        Me.GRB_DIA.Name = "GRB_DIA"
        Me.GRB_DIA.Size = New System.Drawing.Size(276, 43)
        Me.GRB_DIA.TabIndex = 17
        Me.GRB_DIA.TabStop = False
        Me.GRB_DIA.Text = "Диапазон диаметров, мм"
        Me.GRB_DIA.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(71, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(10, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "-"
        '
        'tmax
        '
        Me.tmax.Location = New System.Drawing.Point(84, 19)
        Me.tmax.Name = "tmax"
        Me.tmax.Size = New System.Drawing.Size(55, 20)
        Me.tmax.TabIndex = 1
        '
        'tmin
        '
        Me.tmin.Location = New System.Drawing.Point(10, 19)
        Me.tmin.Name = "tmin"
        Me.tmin.Size = New System.Drawing.Size(55, 20)
        Me.tmin.TabIndex = 0
        '
        'tabs_Tree
        '
        Me.tabs_Tree.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.tabs_Tree.Controls.Add(Me.Tab_PrSolutions)
        Me.tabs_Tree.Controls.Add(Me.Tab_PrSec)
        Me.tabs_Tree.Controls.Add(Me.tab_Plans)
        Me.tabs_Tree.Controls.Add(Me.Tab_settings)
        Me.tabs_Tree.Controls.Add(Me.tab_Loaders)
        Me.tabs_Tree.Location = New System.Drawing.Point(57, 39)
        Me.tabs_Tree.Multiline = True
        Me.tabs_Tree.Name = "tabs_Tree"
        Me.tabs_Tree.SelectedIndex = 0
        Me.tabs_Tree.Size = New System.Drawing.Size(145, 192)
        Me.tabs_Tree.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.tabs_Tree.TabIndex = 17
        Me.tabs_Tree.Visible = False
        '
        'Tab_PrSolutions
        '
        Me.Tab_PrSolutions.BackColor = System.Drawing.Color.White
        Me.Tab_PrSolutions.ImageIndex = 0
        Me.Tab_PrSolutions.Location = New System.Drawing.Point(42, 4)
        Me.Tab_PrSolutions.Name = "Tab_PrSolutions"
        Me.Tab_PrSolutions.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_PrSolutions.Size = New System.Drawing.Size(99, 184)
        Me.Tab_PrSolutions.TabIndex = 0
        Me.Tab_PrSolutions.UseVisualStyleBackColor = True
        '
        'Tab_PrSec
        '
        Me.Tab_PrSec.ImageIndex = 2
        Me.Tab_PrSec.Location = New System.Drawing.Point(42, 4)
        Me.Tab_PrSec.Name = "Tab_PrSec"
        Me.Tab_PrSec.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_PrSec.Size = New System.Drawing.Size(99, 184)
        Me.Tab_PrSec.TabIndex = 3
        Me.Tab_PrSec.UseVisualStyleBackColor = True
        '
        'tab_Plans
        '
        Me.tab_Plans.ImageIndex = 3
        Me.tab_Plans.Location = New System.Drawing.Point(42, 4)
        Me.tab_Plans.Name = "tab_Plans"
        Me.tab_Plans.Padding = New System.Windows.Forms.Padding(3)
        Me.tab_Plans.Size = New System.Drawing.Size(99, 184)
        Me.tab_Plans.TabIndex = 2
        Me.tab_Plans.UseVisualStyleBackColor = True
        '
        'Tab_settings
        '
        Me.Tab_settings.ImageIndex = 1
        Me.Tab_settings.Location = New System.Drawing.Point(42, 4)
        Me.Tab_settings.Name = "Tab_settings"
        Me.Tab_settings.Size = New System.Drawing.Size(99, 184)
        Me.Tab_settings.TabIndex = 4
        Me.Tab_settings.UseVisualStyleBackColor = True
        '
        'tab_Loaders
        '
        Me.tab_Loaders.ImageIndex = 4
        Me.tab_Loaders.Location = New System.Drawing.Point(42, 4)
        Me.tab_Loaders.Name = "tab_Loaders"
        Me.tab_Loaders.Padding = New System.Windows.Forms.Padding(3)
        Me.tab_Loaders.Size = New System.Drawing.Size(99, 184)
        Me.tab_Loaders.TabIndex = 1
        Me.tab_Loaders.UseVisualStyleBackColor = True
        '
        'Tool_Sec
        '
        Me.Tool_Sec.BackgroundImage = CType(resources.GetObject("Tool_Sec.BackgroundImage"), System.Drawing.Image)
        Me.Tool_Sec.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Tool_Sec.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Tool_Sec.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sec_bk, Me.sec_kan_op, Me.sec_kan, Me.sec_FBS, Me.ToolStripSeparator16, Me.tCount, Me.d_Diapazone, Me.ToolStripSeparator17, Me.SecOK, Me.SecCancel})
        Me.Tool_Sec.Location = New System.Drawing.Point(0, 184)
        Me.Tool_Sec.Name = "Tool_Sec"
        Me.Tool_Sec.Size = New System.Drawing.Size(276, 25)
        Me.Tool_Sec.TabIndex = 19
        Me.Tool_Sec.Text = "ToolStrip3"
        '
        'sec_bk
        '
        Me.sec_bk.CheckOnClick = True
        Me.sec_bk.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.sec_bk.Image = CType(resources.GetObject("sec_bk.Image"), System.Drawing.Image)
        Me.sec_bk.ImageTransparentColor = System.Drawing.Color.White
        Me.sec_bk.Name = "sec_bk"
        Me.sec_bk.Size = New System.Drawing.Size(23, 22)
        Me.sec_bk.Text = "sec_bk"
        Me.sec_bk.ToolTipText = "В грунте"
        '
        'sec_kan_op
        '
        Me.sec_kan_op.CheckOnClick = True
        Me.sec_kan_op.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.sec_kan_op.Image = CType(resources.GetObject("sec_kan_op.Image"), System.Drawing.Image)
        Me.sec_kan_op.ImageTransparentColor = System.Drawing.Color.White
        Me.sec_kan_op.Name = "sec_kan_op"
        Me.sec_kan_op.Size = New System.Drawing.Size(23, 22)
        Me.sec_kan_op.Text = "sec_Kan_op"
        Me.sec_kan_op.ToolTipText = "В канале на опорах"
        '
        'sec_kan
        '
        Me.sec_kan.CheckOnClick = True
        Me.sec_kan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.sec_kan.Image = CType(resources.GetObject("sec_kan.Image"), System.Drawing.Image)
        Me.sec_kan.ImageTransparentColor = System.Drawing.Color.White
        Me.sec_kan.Name = "sec_kan"
        Me.sec_kan.Size = New System.Drawing.Size(23, 22)
        Me.sec_kan.Text = "sek_kan"
        Me.sec_kan.ToolTipText = "В канале засыпном"
        '
        'sec_FBS
        '
        Me.sec_FBS.CheckOnClick = True
        Me.sec_FBS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.sec_FBS.Image = CType(resources.GetObject("sec_FBS.Image"), System.Drawing.Image)
        Me.sec_FBS.ImageTransparentColor = System.Drawing.Color.White
        Me.sec_FBS.Name = "sec_FBS"
        Me.sec_FBS.Size = New System.Drawing.Size(23, 22)
        Me.sec_FBS.Text = "sec_fbs"
        Me.sec_FBS.ToolTipText = "По поверхности"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(6, 25)
        '
        'tCount
        '
        Me.tCount.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tCount.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЛюбоеToolStripMenuItem, Me.ToolStripMenuItem15, Me.ToolStripMenuItem14, Me.ToolStripMenuItem13, Me.ToolStripMenuItem12, Me.ToolStripMenuItem11, Me.ToolStripMenuItem10})
        Me.tCount.Image = CType(resources.GetObject("tCount.Image"), System.Drawing.Image)
        Me.tCount.ImageTransparentColor = System.Drawing.Color.White
        Me.tCount.Name = "tCount"
        Me.tCount.Size = New System.Drawing.Size(32, 22)
        Me.tCount.Text = "4"
        Me.tCount.ToolTipText = "По числу труб в сечении"
        '
        'ЛюбоеToolStripMenuItem
        '
        Me.ЛюбоеToolStripMenuItem.Name = "ЛюбоеToolStripMenuItem"
        Me.ЛюбоеToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.ЛюбоеToolStripMenuItem.Text = "любое"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(111, 22)
        Me.ToolStripMenuItem15.Text = "6"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(111, 22)
        Me.ToolStripMenuItem14.Text = "5"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(111, 22)
        Me.ToolStripMenuItem13.Text = "4"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(111, 22)
        Me.ToolStripMenuItem12.Text = "3"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(111, 22)
        Me.ToolStripMenuItem11.Text = "2"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(111, 22)
        Me.ToolStripMenuItem10.Text = "1"
        '
        'd_Diapazone
        '
        Me.d_Diapazone.CheckOnClick = True
        Me.d_Diapazone.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.d_Diapazone.Image = CType(resources.GetObject("d_Diapazone.Image"), System.Drawing.Image)
        Me.d_Diapazone.ImageTransparentColor = System.Drawing.Color.White
        Me.d_Diapazone.Name = "d_Diapazone"
        Me.d_Diapazone.Size = New System.Drawing.Size(23, 22)
        Me.d_Diapazone.Text = "По диапазону диаметра"
        Me.d_Diapazone.ToolTipText = "По диаметру труб"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(6, 25)
        '
        'SecOK
        '
        Me.SecOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SecOK.Enabled = False
        Me.SecOK.Image = CType(resources.GetObject("SecOK.Image"), System.Drawing.Image)
        Me.SecOK.ImageTransparentColor = System.Drawing.Color.White
        Me.SecOK.Name = "SecOK"
        Me.SecOK.Size = New System.Drawing.Size(23, 22)
        Me.SecOK.Text = "Выбрать для участка сети"
        Me.SecOK.ToolTipText = "Выбрать сечение для участка сети"
        '
        'SecCancel
        '
        Me.SecCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SecCancel.Enabled = False
        Me.SecCancel.Image = CType(resources.GetObject("SecCancel.Image"), System.Drawing.Image)
        Me.SecCancel.ImageTransparentColor = System.Drawing.Color.White
        Me.SecCancel.Name = "SecCancel"
        Me.SecCancel.Size = New System.Drawing.Size(23, 22)
        Me.SecCancel.Text = "ToolStripButton23"
        Me.SecCancel.ToolTipText = "Отмена выбора сечения"
        '
        'ToolTree
        '
        Me.ToolTree.BackgroundImage = CType(resources.GetObject("ToolTree.BackgroundImage"), System.Drawing.Image)
        Me.ToolTree.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Cat_Plans, Me.Cat_Solutions, Me.Cat_Secs, Me.cat_ts1, Me.Cat_loaders, Me.Cat_Settings, Me.ToolStripSeparator8, Me.Cat_DataBase, Me.Cat_Shapes, Me.Cat_OSN, Me.cat_ts2, Me.optFind, Me.cat_FinderKey, Me.cat_filterType})
        Me.ToolTree.Location = New System.Drawing.Point(0, 0)
        Me.ToolTree.Name = "ToolTree"
        Me.ToolTree.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolTree.Size = New System.Drawing.Size(280, 25)
        Me.ToolTree.TabIndex = 18
        Me.ToolTree.Text = "ToolStrip2"
        '
        'Cat_Plans
        '
        Me.Cat_Plans.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_Plans.Image = CType(resources.GetObject("Cat_Plans.Image"), System.Drawing.Image)
        Me.Cat_Plans.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_Plans.Name = "Cat_Plans"
        Me.Cat_Plans.Size = New System.Drawing.Size(23, 22)
        Me.Cat_Plans.Text = "ToolStripButton10"
        Me.Cat_Plans.ToolTipText = "Проекты"
        '
        'Cat_Solutions
        '
        Me.Cat_Solutions.Checked = True
        Me.Cat_Solutions.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Cat_Solutions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Cat_Solutions.Image = CType(resources.GetObject("Cat_Solutions.Image"), System.Drawing.Image)
        Me.Cat_Solutions.ImageTransparentColor = System.Drawing.Color.White
        Me.Cat_Solutions.Name = "Cat_Solutions"
        Me.Cat_Solutions.Size = New System.Drawing.Size(23, 22)

        InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
    End Sub

End Class
