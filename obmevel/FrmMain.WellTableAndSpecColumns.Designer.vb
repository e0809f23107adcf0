Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnu_piket_remont_link As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Public WithEvents pBox As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Im_Mnu_Profil As System.Windows.Forms.ImageList
    Public WithEvents Colodec_Constructor As System.Windows.Forms.ToolStripButton
    Public WithEvents CommMakeTrgMdel_blk As System.Windows.Forms.ToolStripButton
    Public WithEvents mnuAdd_trassa_fromFileXML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabColodec As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Public WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Public WithEvents pos_show_butt As System.Windows.Forms.ToolStripButton
    Friend WithEvents Lic_Image_Status As System.Windows.Forms.ImageList
    Public WithEvents Drw_TabData As System.Windows.Forms.CheckBox
    Public WithEvents LicMonitor As System.Windows.Forms.ToolStripButton

    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Public WithEvents btnStringTruba As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripButton24 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton27 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton28 As System.Windows.Forms.ToolStripButton
    Friend WithEvents izPosition As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izCodeObor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izZavod As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IzEdIzm As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PikKol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izMassa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents izComment As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripButton29 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton30 As System.Windows.Forms.ToolStripButton
    Public WithEvents txtPubFileName As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Public WithEvents Tabl_Colodec As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Dtrb As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents H_work As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents H_Gorl As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents NK As System.Windows.Forms.CheckBox
    Friend WithEvents K2 As System.Windows.Forms.CheckBox
    Friend WithEvents K1 As System.Windows.Forms.CheckBox
    Friend WithEvents VD As System.Windows.Forms.CheckBox
    Friend WithEvents TabColActiveDWG As System.Windows.Forms.Button
    Friend WithEvents TabCol_To_DWG As System.Windows.Forms.Button
    Friend WithEvents PROF_COPY As System.Windows.Forms.ToolStripButton
    Friend WithEvents PROF_INSERT As System.Windows.Forms.ToolStripButton
    Public WithEvents TbInPnt_withoutColod As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbInPlan_withoutColodec As System.Windows.Forms.ToolStripButton
End Class
