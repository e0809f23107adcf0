<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPovData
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
        Me.psm_povs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ASF = New System.Windows.Forms.ToolStripMenuItem()
        Me.БетонToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.БрусчаткаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ГравийToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GAZON = New System.Windows.Forms.ToolStripMenuItem()
        Me.ГранитToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GRUNT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ДерНастилToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЦементToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.БетонРазбToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TmrRedraw = New System.Windows.Forms.Timer(Me.components)
        Me.cBox = New System.Windows.Forms.PictureBox()
        Me.psm_povs.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.cBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'psm_povs
        '
        Me.psm_povs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ASF, Me.БетонToolStripMenuItem, Me.БрусчаткаToolStripMenuItem, Me.ГравийToolStripMenuItem, Me.GAZON, Me.ГранитToolStripMenuItem, Me.GRUNT, Me.ДерНастилToolStripMenuItem, Me.ЦементToolStripMenuItem, Me.БетонРазбToolStripMenuItem})
        Me.psm_povs.Name = "psm_sel_sec"
        Me.psm_povs.Size = New System.Drawing.Size(148, 224)
        '
        'ASF
        '
        Me.ASF.Name = "ASF"
        Me.ASF.Size = New System.Drawing.Size(147, 22)
        Me.ASF.Text = "Асфальт"
        '
        'БетонToolStripMenuItem
        '
        Me.БетонToolStripMenuItem.Name = "БетонToolStripMenuItem"
        Me.БетонToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.БетонToolStripMenuItem.Text = "Бетон"
        '
        'БрусчаткаToolStripMenuItem
        '
        Me.БрусчаткаToolStripMenuItem.Name = "БрусчаткаToolStripMenuItem"
        Me.БрусчаткаToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.БрусчаткаToolStripMenuItem.Text = "Брусчатка"
        '
        'ГравийToolStripMenuItem
        '
        Me.ГравийToolStripMenuItem.Name = "ГравийToolStripMenuItem"
        Me.ГравийToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.ГравийToolStripMenuItem.Text = "Гравий"
        '
        'GAZON
        '
        Me.GAZON.Name = "GAZON"
        Me.GAZON.Size = New System.Drawing.Size(147, 22)
        Me.GAZON.Text = "Газон"
        '
        'ГранитToolStripMenuItem
        '
        Me.ГранитToolStripMenuItem.Name = "ГранитToolStripMenuItem"
        Me.ГранитToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.ГранитToolStripMenuItem.Text = "Гранит"
        '
        'GRUNT
        '
        Me.GRUNT.Name = "GRUNT"
        Me.GRUNT.Size = New System.Drawing.Size(147, 22)
        Me.GRUNT.Text = "Грунт"
        '
        'ДерНастилToolStripMenuItem
        '
        Me.ДерНастилToolStripMenuItem.Name = "ДерНастилToolStripMenuItem"
        Me.ДерНастилToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.ДерНастилToolStripMenuItem.Text = "Дер.настил"
        '
        'ЦементToolStripMenuItem
        '
        Me.ЦементToolStripMenuItem.Name = "ЦементToolStripMenuItem"
        Me.ЦементToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.ЦементToolStripMenuItem.Text = "Цемент"
        '
        'БетонРазбToolStripMenuItem
        '
        Me.БетонРазбToolStripMenuItem.Name = "БетонРазбToolStripMenuItem"
        Me.БетонРазбToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.БетонРазбToolStripMenuItem.Text = "Цемент разб."
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 290)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(415, 46)
        Me.Panel1.TabIndex = 7
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(328, 11)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Принять"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(305, 32)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Правой кнопкой мыши укажите тип покрытия " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "с кажд" & _
    "ой стороны границы"
        '
        'TmrRedraw
        '
        Me.TmrRedraw.Enabled = True
        Me.TmrRedraw.Interval = 50
        '
        'cBox
        '
        Me.cBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cBox.Location = New System.Drawing.Point(0, 32)
        Me.cBox.Name = "cBox"
        Me.cBox.Size = New System.Drawing.Size(415, 258)
        Me.cBox.TabIndex = 9
        Me.cBox.TabStop = False
        '
        'FrmPovData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 336)
        Me.Controls.Add(Me.cBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmPovData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Добавление границы покрытий"
        Me.psm_povs.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.cBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents psm_povs As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents GRUNT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ASF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GAZON As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cBox As System.Windows.Forms.PictureBox
    Friend WithEvents TmrRedraw As System.Windows.Forms.Timer
    Friend WithEvents БетонToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents БрусчаткаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ГравийToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ГранитToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ДерНастилToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЦементToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents БетонРазбToolStripMenuItem As ToolStripMenuItem
End Class
