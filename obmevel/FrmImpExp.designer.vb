<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImpExp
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImpExp))
        Me.SplitContainer02 = New System.Windows.Forms.SplitContainer
        Me.LMY_LOAD = New System.Windows.Forms.CheckedListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.LMY_DATA = New System.Windows.Forms.CheckedListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.StBar = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.infoPath = New System.Windows.Forms.ToolStripStatusLabel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Del_srv = New System.Windows.Forms.Button
        Me.LSERV_OTHER_DATA = New System.Windows.Forms.CheckedListBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.imgs = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.SplitContainer02, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer02.Panel1.SuspendLayout()
        Me.SplitContainer02.Panel2.SuspendLayout()
        Me.SplitContainer02.SuspendLayout()
        Me.StBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer02
        '
        Me.SplitContainer02.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer02.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer02.Name = "SplitContainer02"
        '
        'SplitContainer02.Panel1
        '
        Me.SplitContainer02.Panel1.Controls.Add(Me.LMY_LOAD)
        Me.SplitContainer02.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer02.Panel1.Controls.Add(Me.LMY_DATA)
        Me.SplitContainer02.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer02.Panel1.Controls.Add(Me.Button1)
        '
        'SplitContainer02.Panel2
        '
        Me.SplitContainer02.Panel2.Controls.Add(Me.StBar)
        Me.SplitContainer02.Panel2.Controls.Add(Me.Button3)
        Me.SplitContainer02.Panel2.Controls.Add(Me.Del_srv)
        Me.SplitContainer02.Panel2.Controls.Add(Me.LSERV_OTHER_DATA)
        Me.SplitContainer02.Panel2.Controls.Add(Me.Label4)
        Me.SplitContainer02.Panel2.Controls.Add(Me.Button2)
        Me.SplitContainer02.Size = New System.Drawing.Size(987, 400)
        Me.SplitContainer02.SplitterDistance = 365
        Me.SplitContainer02.TabIndex = 0
        '
        'LMY_LOAD
        '
        Me.LMY_LOAD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LMY_LOAD.FormattingEnabled = True
        Me.LMY_LOAD.Location = New System.Drawing.Point(0, 208)
        Me.LMY_LOAD.Name = "LMY_LOAD"
        Me.LMY_LOAD.Size = New System.Drawing.Size(365, 192)
        Me.LMY_LOAD.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 185)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(365, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Мои загрузки c Сервера"
        '
        'LMY_DATA
        '
        Me.LMY_DATA.Dock = System.Windows.Forms.DockStyle.Top
        Me.LMY_DATA.FormattingEnabled = True
        Me.LMY_DATA.Location = New System.Drawing.Point(0, 46)
        Me.LMY_DATA.Name = "LMY_DATA"
        Me.LMY_DATA.Size = New System.Drawing.Size(365, 139)
        Me.LMY_DATA.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(365, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Мои данные в AutoСAD"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(365, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Отправить на Сервер (выгрузить)"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'StBar
        '
        Me.StBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.infoPath})
        Me.StBar.Location = New System.Drawing.Point(0, 378)
        Me.StBar.Name = "StBar"
        Me.StBar.Size = New System.Drawing.Size(618, 22)
        Me.StBar.TabIndex = 8
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'infoPath
        '
        Me.infoPath.AutoToolTip = True
        Me.infoPath.Name = "infoPath"
        Me.infoPath.Size = New System.Drawing.Size(18, 17)
        Me.infoPath.Text = "..\"
        Me.infoPath.ToolTipText = "_"
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Button3.Location = New System.Drawing.Point(387, 23)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(147, 23)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "Открыть папку заказа"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Del_srv
        '
        Me.Del_srv.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Del_srv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Del_srv.Location = New System.Drawing.Point(540, 23)
        Me.Del_srv.Name = "Del_srv"
        Me.Del_srv.Size = New System.Drawing.Size(75, 23)
        Me.Del_srv.TabIndex = 6
        Me.Del_srv.Text = "Удалить"
        Me.Del_srv.UseVisualStyleBackColor = False
        '
        'LSERV_OTHER_DATA
        '
        Me.LSERV_OTHER_DATA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LSERV_OTHER_DATA.FormattingEnabled = True
        Me.LSERV_OTHER_DATA.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LSERV_OTHER_DATA.Location = New System.Drawing.Point(0, 46)
        Me.LSERV_OTHER_DATA.Name = "LSERV_OTHER_DATA"
        Me.LSERV_OTHER_DATA.Size = New System.Drawing.Size(618, 354)
        Me.LSERV_OTHER_DATA.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(0, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(618, 23)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Данные на Сервере"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button2.Location = New System.Drawing.Point(0, 0)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(618, 23)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Загрузить с Сервера"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'imgs
        '
        Me.imgs.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgs.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgs.TransparentColor = System.Drawing.Color.Transparent
        '
        'FrmImpExp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(987, 400)
        Me.Controls.Add(Me.SplitContainer02)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmImpExp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Профиль. Обмен информацией с сервером данных"
        Me.TopMost = True
        Me.SplitContainer02.Panel1.ResumeLayout(False)
        Me.SplitContainer02.Panel2.ResumeLayout(False)
        Me.SplitContainer02.Panel2.PerformLayout()
        CType(Me.SplitContainer02, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer02.ResumeLayout(False)
        Me.StBar.ResumeLayout(False)
        Me.StBar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer02 As System.Windows.Forms.SplitContainer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LMY_LOAD As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LMY_DATA As System.Windows.Forms.CheckedListBox
    Friend WithEvents LSERV_OTHER_DATA As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Del_srv As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents imgs As System.Windows.Forms.ImageList
    Friend WithEvents StBar As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents infoPath As System.Windows.Forms.ToolStripStatusLabel
End Class
