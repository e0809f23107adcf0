<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLoadTrg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLoadTrg))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Chsel = New System.Windows.Forms.CheckBox()
        Me.txtRes = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tOpen = New System.Windows.Forms.Button()
        Me.Red_result_Load_Trg = New System.Windows.Forms.Label()
        Me.RedtxtRes = New System.Windows.Forms.Label()
        Me.BSave = New System.Windows.Forms.Button()
        Me.Blk_result_Load_Trg = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.pBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.txtst = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LSEL = New System.Windows.Forms.ListBox()
        Me.BlkList = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.RSEL = New System.Windows.Forms.ListBox()
        Me.RedList = New System.Windows.Forms.CheckedListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Splitter3 = New System.Windows.Forms.Splitter()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Splitter4 = New System.Windows.Forms.Splitter()
        Me.T1 = New System.Windows.Forms.Timer(Me.components)
        Me.T2 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(574, 63)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Закрыть"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Enabled = False
        Me.Button2.Location = New System.Drawing.Point(493, 63)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Загрузить"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Chsel
        '
        Me.Chsel.AutoSize = True
        Me.Chsel.Dock = System.Windows.Forms.DockStyle.Top
        Me.Chsel.Location = New System.Drawing.Point(0, 0)
        Me.Chsel.Name = "Chsel"
        Me.Chsel.Size = New System.Drawing.Size(319, 17)
        Me.Chsel.TabIndex = 4
        Me.Chsel.Text = "Установить для всех"
        Me.Chsel.UseVisualStyleBackColor = True
        '
        'txtRes
        '
        Me.txtRes.AutoSize = True
        Me.txtRes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtRes.Location = New System.Drawing.Point(7, 7)
        Me.txtRes.Name = "txtRes"
        Me.txtRes.Size = New System.Drawing.Size(42, 13)
        Me.txtRes.TabIndex = 5
        Me.txtRes.Text = "11111"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.tOpen)
        Me.Panel1.Controls.Add(Me.Red_result_Load_Trg)
        Me.Panel1.Controls.Add(Me.RedtxtRes)
        Me.Panel1.Controls.Add(Me.BSave)
        Me.Panel1.Controls.Add(Me.Blk_result_Load_Trg)
        Me.Panel1.Controls.Add(Me.StatusStrip1)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.txtRes)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 306)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(661, 123)
        Me.Panel1.TabIndex = 6
        '
        'tOpen
        '
        Me.tOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tOpen.Enabled = False
        Me.tOpen.Location = New System.Drawing.Point(154, 63)
        Me.tOpen.Name = "tOpen"
        Me.tOpen.Size = New System.Drawing.Size(175, 23)
        Me.tOpen.TabIndex = 11
        Me.tOpen.Text = "Открыть папку с файлами"
        Me.tOpen.UseVisualStyleBackColor = True
        '
        'Red_result_Load_Trg
        '
        Me.Red_result_Load_Trg.AutoSize = True
        Me.Red_result_Load_Trg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Red_result_Load_Trg.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Red_result_Load_Trg.Location = New System.Drawing.Point(331, 27)
        Me.Red_result_Load_Trg.Name = "Red_result_Load_Trg"
        Me.Red_result_Load_Trg.Size = New System.Drawing.Size(42, 13)
        Me.Red_result_Load_Trg.TabIndex = 10
        Me.Red_result_Load_Trg.Text = "11111"
        '
        'RedtxtRes
        '
        Me.RedtxtRes.AutoSize = True
        Me.RedtxtRes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.RedtxtRes.Location = New System.Drawing.Point(331, 7)
        Me.RedtxtRes.Name = "RedtxtRes"
        Me.RedtxtRes.Size = New System.Drawing.Size(42, 13)
        Me.RedtxtRes.TabIndex = 9
        Me.RedtxtRes.Text = "11111"
        '
        'BSave
        '
        Me.BSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BSave.Enabled = False
        Me.BSave.Location = New System.Drawing.Point(335, 63)
        Me.BSave.Name = "BSave"
        Me.BSave.Size = New System.Drawing.Size(152, 23)
        Me.BSave.TabIndex = 8
        Me.BSave.Text = "Сохранить на сервере"
        Me.BSave.UseVisualStyleBackColor = True
        '
        'Blk_result_Load_Trg
        '
        Me.Blk_result_Load_Trg.AutoSize = True
        Me.Blk_result_Load_Trg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Blk_result_Load_Trg.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Blk_result_Load_Trg.Location = New System.Drawing.Point(7, 27)
        Me.Blk_result_Load_Trg.Name = "Blk_result_Load_Trg"
        Me.Blk_result_Load_Trg.Size = New System.Drawing.Size(42, 13)
        Me.Blk_result_Load_Trg.TabIndex = 7
        Me.Blk_result_Load_Trg.Text = "11111"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pBar, Me.txtst})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 101)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(661, 22)
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'pBar
        '
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(220, 16)
        '
        'txtst
        '
        Me.txtst.Name = "txtst"
        Me.txtst.Size = New System.Drawing.Size(0, 17)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LSEL)
        Me.Panel2.Controls.Add(Me.BlkList)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.Splitter2)
        Me.Panel2.Controls.Add(Me.Chsel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(319, 306)
        Me.Panel2.TabIndex = 7
        '
        'LSEL
        '
        Me.LSEL.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LSEL.FormattingEnabled = True
        Me.LSEL.IntegralHeight = False
        Me.LSEL.Location = New System.Drawing.Point(197, 51)
        Me.LSEL.Name = "LSEL"
        Me.LSEL.Size = New System.Drawing.Size(101, 100)
        Me.LSEL.TabIndex = 7
        Me.LSEL.Visible = False
        '
        'BlkList
        '
        Me.BlkList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlkList.FormattingEnabled = True
        Me.BlkList.IntegralHeight = False
        Me.BlkList.Location = New System.Drawing.Point(0, 33)
        Me.BlkList.Name = "BlkList"
        Me.BlkList.Size = New System.Drawing.Size(319, 273)
        Me.BlkList.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(319, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "  Слои AutoCAD для загрузки существующей поверхности"
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Location = New System.Drawing.Point(0, 17)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(319, 3)
        Me.Splitter2.TabIndex = 5
        Me.Splitter2.TabStop = False
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(319, 303)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(342, 3)
        Me.Splitter1.TabIndex = 8
        Me.Splitter1.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.RSEL)
        Me.Panel3.Controls.Add(Me.RedList)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Splitter3)
        Me.Panel3.Controls.Add(Me.CheckBox1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(319, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(342, 303)
        Me.Panel3.TabIndex = 9
        '
        'RSEL
        '
        Me.RSEL.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.RSEL.FormattingEnabled = True
        Me.RSEL.IntegralHeight = False
        Me.RSEL.Location = New System.Drawing.Point(217, 51)
        Me.RSEL.Name = "RSEL"
        Me.RSEL.Size = New System.Drawing.Size(101, 100)
        Me.RSEL.TabIndex = 7
        Me.RSEL.Visible = False
        '
        'RedList
        '
        Me.RedList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RedList.FormattingEnabled = True
        Me.RedList.IntegralHeight = False
        Me.RedList.Location = New System.Drawing.Point(0, 33)
        Me.RedList.Name = "RedList"
        Me.RedList.Size = New System.Drawing.Size(342, 270)
        Me.RedList.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(0, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(342, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "   Cлои AutoCAD для загрузки планируемой поверхности"
        '
        'Splitter3
        '
        Me.Splitter3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter3.Location = New System.Drawing.Point(0, 17)
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(342, 3)
        Me.Splitter3.TabIndex = 5
        Me.Splitter3.TabStop = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.CheckBox1.Location = New System.Drawing.Point(0, 0)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(342, 17)
        Me.CheckBox1.TabIndex = 4
        Me.CheckBox1.Text = "Установить для всех"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Splitter4
        '
        Me.Splitter4.Location = New System.Drawing.Point(319, 0)
        Me.Splitter4.Name = "Splitter4"
        Me.Splitter4.Size = New System.Drawing.Size(3, 303)
        Me.Splitter4.TabIndex = 10
        Me.Splitter4.TabStop = False
        '
        'T1
        '
        Me.T1.Enabled = True
        Me.T1.Interval = 500
        '
        'T2
        '
        Me.T2.Enabled = True
        Me.T2.Interval = 500
        '
        'FrmLoadTrg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(661, 429)
        Me.Controls.Add(Me.Splitter4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmLoadTrg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Выбор элементов поверхности"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Chsel As System.Windows.Forms.CheckBox
    Friend WithEvents txtRes As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents pBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents LSEL As System.Windows.Forms.ListBox
    Friend WithEvents Blk_result_Load_Trg As System.Windows.Forms.Label
    Friend WithEvents txtst As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BSave As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents RSEL As System.Windows.Forms.ListBox
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BlkList As System.Windows.Forms.CheckedListBox
    Friend WithEvents Splitter4 As System.Windows.Forms.Splitter
    Friend WithEvents RedList As System.Windows.Forms.CheckedListBox
    Friend WithEvents Red_result_Load_Trg As System.Windows.Forms.Label
    Friend WithEvents RedtxtRes As System.Windows.Forms.Label
    Friend WithEvents T1 As System.Windows.Forms.Timer
    Friend WithEvents T2 As System.Windows.Forms.Timer
    Friend WithEvents tOpen As System.Windows.Forms.Button
End Class
