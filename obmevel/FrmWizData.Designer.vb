<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWizData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWizData))
        Me.Presents = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.L_Step = New System.Windows.Forms.Label()
        Me.MakeUser = New System.Windows.Forms.Label()
        Me.PanelComm = New System.Windows.Forms.Panel()
        Me.bacadSelect = New System.Windows.Forms.Button()
        Me.bBack = New System.Windows.Forms.Button()
        Me.bNext = New System.Windows.Forms.Button()
        Me.Grid_LoadImage = New System.Windows.Forms.DataGridView()
        Me.Num = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CmTypeData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CmSloy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BlockName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubBlockName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BlockAttrs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EleCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ResultData = New System.Windows.Forms.TextBox()
        Me.Presents.SuspendLayout()
        Me.PanelComm.SuspendLayout()
        CType(Me.Grid_LoadImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Presents
        '
        Me.Presents.BackColor = System.Drawing.Color.CornflowerBlue
        Me.Presents.Controls.Add(Me.Label1)
        Me.Presents.Dock = System.Windows.Forms.DockStyle.Top
        Me.Presents.Location = New System.Drawing.Point(0, 0)
        Me.Presents.Name = "Presents"
        Me.Presents.Size = New System.Drawing.Size(896, 66)
        Me.Presents.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(896, 66)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Добро пожаловать!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Мастер загрузки данных помож" & _
    "ет загрузить данные " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "с чертежа плана. Следуйте пошаговым ин" & _
    "струкциям мастера." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L_Step
        '
        Me.L_Step.AutoSize = True
        Me.L_Step.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.L_Step.Location = New System.Drawing.Point(12, 6)
        Me.L_Step.Name = "L_Step"
        Me.L_Step.Size = New System.Drawing.Size(44, 16)
        Me.L_Step.TabIndex = 1
        Me.L_Step.Text = "Step:"
        '
        'MakeUser
        '
        Me.MakeUser.AutoSize = True
        Me.MakeUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.MakeUser.Location = New System.Drawing.Point(12, 29)
        Me.MakeUser.Name = "MakeUser"
        Me.MakeUser.Size = New System.Drawing.Size(74, 16)
        Me.MakeUser.TabIndex = 2
        Me.MakeUser.Text = "MakeUser:"
        '
        'PanelComm
        '
        Me.PanelComm.BackColor = System.Drawing.Color.CornflowerBlue
        Me.PanelComm.Controls.Add(Me.bacadSelect)
        Me.PanelComm.Controls.Add(Me.bBack)
        Me.PanelComm.Controls.Add(Me.bNext)
        Me.PanelComm.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelComm.Location = New System.Drawing.Point(0, 393)
        Me.PanelComm.Name = "PanelComm"
        Me.PanelComm.Size = New System.Drawing.Size(896, 45)
        Me.PanelComm.TabIndex = 4
        '
        'bacadSelect
        '
        Me.bacadSelect.BackColor = System.Drawing.SystemColors.Control
        Me.bacadSelect.Location = New System.Drawing.Point(28, 10)
        Me.bacadSelect.Name = "bacadSelect"
        Me.bacadSelect.Size = New System.Drawing.Size(258, 23)
        Me.bacadSelect.TabIndex = 2
        Me.bacadSelect.Text = "Указать элементы на чертеже плана..."
        Me.bacadSelect.UseVisualStyleBackColor = False
        '
        'bBack
        '
        Me.bBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bBack.BackColor = System.Drawing.SystemColors.Control
        Me.bBack.Enabled = False
        Me.bBack.Location = New System.Drawing.Point(728, 10)
        Me.bBack.Name = "bBack"
        Me.bBack.Size = New System.Drawing.Size(75, 23)
        Me.bBack.TabIndex = 1
        Me.bBack.Text = "<<Назад"
        Me.bBack.UseVisualStyleBackColor = False
        '
        'bNext
        '
        Me.bNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bNext.BackColor = System.Drawing.SystemColors.Control
        Me.bNext.Location = New System.Drawing.Point(809, 10)
        Me.bNext.Name = "bNext"
        Me.bNext.Size = New System.Drawing.Size(75, 23)
        Me.bNext.TabIndex = 0
        Me.bNext.Text = "Далее>>"
        Me.bNext.UseVisualStyleBackColor = False
        '
        'Grid_LoadImage
        '
        Me.Grid_LoadImage.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Num, Me.CmTypeData, Me.CmSloy, Me.BlockName, Me.SubBlockName, Me.BlockAttrs, Me.EleCount})
        Me.Grid_LoadImage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid_LoadImage.Location = New System.Drawing.Point(0, 0)
        Me.Grid_LoadImage.Name = "Grid_LoadImage"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Grid_LoadImage.RowHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.Grid_LoadImage.Size = New System.Drawing.Size(896, 204)
        Me.Grid_LoadImage.TabIndex = 8
        '
        'Num
        '
        Me.Num.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Num.HeaderText = "Загружать"
        Me.Num.Name = "Num"
        Me.Num.ToolTipText = "Включать в загрузку элементы"
        Me.Num.Width = 67
        '
        'CmTypeData
        '
        Me.CmTypeData.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.CmTypeData.HeaderText = "Элемент"
        Me.CmTypeData.Name = "CmTypeData"
        Me.CmTypeData.ReadOnly = True
        Me.CmTypeData.Width = 76
        '
        'CmSloy
        '
        Me.CmSloy.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.CmSloy.HeaderText = "Слой"
        Me.CmSloy.Name = "CmSloy"
        Me.CmSloy.ReadOnly = True
        Me.CmSloy.Width = 57
        '
        'BlockName
        '
        Me.BlockName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.BlockName.HeaderText = "Имя блока"
        Me.BlockName.Name = "BlockName"
        Me.BlockName.ReadOnly = True
        Me.BlockName.ToolTipText = "Полное имя блока"
        Me.BlockName.Width = 87
        '
        'SubBlockName
        '
        Me.SubBlockName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SubBlockName.DefaultCellStyle = DataGridViewCellStyle2
        Me.SubBlockName.HeaderText = "Часть имени блока"
        Me.SubBlockName.Name = "SubBlockName"
        Me.SubBlockName.ToolTipText = "Выбор элементов по неполному совпадению с именем блока"
        Me.SubBlockName.Width = 131
        '
        'BlockAttrs
        '
        Me.BlockAttrs.HeaderText = "Атрибуты блока"
        Me.BlockAttrs.Name = "BlockAttrs"
        Me.BlockAttrs.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.BlockAttrs.Width = 150
        '
        'EleCount
        '
        Me.EleCount.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.EleCount.HeaderText = "Количество"
        Me.EleCount.Name = "EleCount"
        Me.EleCount.ReadOnly = True
        Me.EleCount.Width = 91
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.MakeUser)
        Me.Panel1.Controls.Add(Me.L_Step)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 66)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(896, 123)
        Me.Panel1.TabIndex = 9
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ResultData)
        Me.Panel2.Controls.Add(Me.Grid_LoadImage)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 189)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(896, 204)
        Me.Panel2.TabIndex = 10
        '
        'ResultData
        '
        Me.ResultData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ResultData.Location = New System.Drawing.Point(301, 66)
        Me.ResultData.Multiline = True
        Me.ResultData.Name = "ResultData"
        Me.ResultData.ReadOnly = True
        Me.ResultData.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ResultData.Size = New System.Drawing.Size(274, 121)
        Me.ResultData.TabIndex = 9
        Me.ResultData.Visible = False
        '
        'FrmWizData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(896, 438)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PanelComm)
        Me.Controls.Add(Me.Presents)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmWizData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Мастер загрузки данных"
        Me.Presents.ResumeLayout(False)
        Me.PanelComm.ResumeLayout(False)
        CType(Me.Grid_LoadImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Presents As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents L_Step As System.Windows.Forms.Label
    Friend WithEvents MakeUser As System.Windows.Forms.Label
    Friend WithEvents PanelComm As System.Windows.Forms.Panel
    Friend WithEvents bBack As System.Windows.Forms.Button
    Friend WithEvents bNext As System.Windows.Forms.Button
    Friend WithEvents bacadSelect As System.Windows.Forms.Button
    Friend WithEvents Grid_LoadImage As System.Windows.Forms.DataGridView
    Friend WithEvents Num As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents CmTypeData As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CmSloy As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BlockName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SubBlockName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BlockAttrs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EleCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ResultData As System.Windows.Forms.TextBox
End Class
