<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPikExComs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPikExComs))
        Me.GP = New System.Windows.Forms.GroupBox()
        Me.cH1 = New System.Windows.Forms.RadioButton()
        Me.cH2 = New System.Windows.Forms.RadioButton()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.bOk = New System.Windows.Forms.Button()
        Me.GH = New System.Windows.Forms.GroupBox()
        Me.ct_axe = New System.Windows.Forms.RadioButton()
        Me.ct_pod = New System.Windows.Forms.RadioButton()
        Me.ct_pol = New System.Windows.Forms.RadioButton()
        Me.ct_Btn = New System.Windows.Forms.RadioButton()
        Me.ctUp = New System.Windows.Forms.RadioButton()
        Me.image = New System.Windows.Forms.PictureBox()
        Me.mark = New System.Windows.Forms.Button()
        Me.PostLabel = New System.Windows.Forms.Label()
        Me.GP.SuspendLayout()
        Me.GH.SuspendLayout()
        CType(Me.image, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GP
        '
        Me.GP.BackColor = System.Drawing.SystemColors.Control
        Me.GP.Controls.Add(Me.cH1)
        Me.GP.Controls.Add(Me.cH2)
        Me.GP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GP.Location = New System.Drawing.Point(12, 12)
        Me.GP.Name = "GP"
        Me.GP.Size = New System.Drawing.Size(149, 150)
        Me.GP.TabIndex = 10
        Me.GP.TabStop = False
        Me.GP.Text = "Выбраны с четежа"
        '
        'cH1
        '
        Me.cH1.AutoSize = True
        Me.cH1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cH1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cH1.ForeColor = System.Drawing.Color.Black
        Me.cH1.Location = New System.Drawing.Point(7, 21)
        Me.cH1.Name = "cH1"
        Me.cH1.Size = New System.Drawing.Size(68, 20)
        Me.cH1.TabIndex = 5
        Me.cH1.TabStop = True
        Me.cH1.Text = "000.00"
        Me.cH1.UseVisualStyleBackColor = False
        '
        'cH2
        '
        Me.cH2.AutoSize = True
        Me.cH2.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cH2.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cH2.ForeColor = System.Drawing.Color.Black
        Me.cH2.Location = New System.Drawing.Point(7, 44)
        Me.cH2.Name = "cH2"
        Me.cH2.Size = New System.Drawing.Size(68, 20)
        Me.cH2.TabIndex = 6
        Me.cH2.TabStop = True
        Me.cH2.Text = "000.00"
        Me.cH2.UseVisualStyleBackColor = False
        '
        'bCancel
        '
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.Location = New System.Drawing.Point(395, 174)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(75, 23)
        Me.bCancel.TabIndex = 9
        Me.bCancel.Text = "Отмена"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'bOk
        '
        Me.bOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.bOk.Enabled = False
        Me.bOk.ForeColor = System.Drawing.Color.Maroon
        Me.bOk.Location = New System.Drawing.Point(314, 174)
        Me.bOk.Name = "bOk"
        Me.bOk.Size = New System.Drawing.Size(75, 23)
        Me.bOk.TabIndex = 8
        Me.bOk.Text = "Принять"
        Me.bOk.UseVisualStyleBackColor = True
        '
        'GH
        '
        Me.GH.BackColor = System.Drawing.SystemColors.Control
        Me.GH.Controls.Add(Me.ct_axe)
        Me.GH.Controls.Add(Me.ct_pod)
        Me.GH.Controls.Add(Me.ct_pol)
        Me.GH.Controls.Add(Me.ct_Btn)
        Me.GH.Controls.Add(Me.ctUp)
        Me.GH.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GH.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GH.Location = New System.Drawing.Point(165, 12)
        Me.GH.Name = "GH"
        Me.GH.Size = New System.Drawing.Size(163, 150)
        Me.GH.TabIndex = 11
        Me.GH.TabStop = False
        Me.GH.Text = "Выбор типа"
        '
        'ct_axe
        '
        Me.ct_axe.AutoSize = True
        Me.ct_axe.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ct_axe.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ct_axe.Location = New System.Drawing.Point(10, 47)
        Me.ct_axe.Name = "ct_axe"
        Me.ct_axe.Size = New System.Drawing.Size(89, 20)
        Me.ct_axe.TabIndex = 10
        Me.ct_axe.TabStop = True
        Me.ct_axe.Tag = "2"
        Me.ct_axe.Text = "ось трубы" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.ct_axe.UseVisualStyleBackColor = False
        '
        'ct_pod
        '
        Me.ct_pod.AutoSize = True
        Me.ct_pod.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ct_pod.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ct_pod.Location = New System.Drawing.Point(10, 124)
        Me.ct_pod.Name = "ct_pod"
        Me.ct_pod.Size = New System.Drawing.Size(123, 19)
        Me.ct_pod.TabIndex = 9
        Me.ct_pod.TabStop = True
        Me.ct_pod.Tag = "6"
        Me.ct_pod.Text = "низ подготовки"
        Me.ct_pod.UseVisualStyleBackColor = False
        '
        'ct_pol
        '
        Me.ct_pol.AutoSize = True
        Me.ct_pol.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ct_pol.Enabled = False
        Me.ct_pol.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ct_pol.Location = New System.Drawing.Point(10, 99)
        Me.ct_pol.Name = "ct_pol"
        Me.ct_pol.Size = New System.Drawing.Size(95, 19)
        Me.ct_pol.TabIndex = 8
        Me.ct_pol.TabStop = True
        Me.ct_pol.Tag = "4"
        Me.ct_pol.Text = "пол канала"
        Me.ct_pol.UseVisualStyleBackColor = False
        '
        'ct_Btn
        '
        Me.ct_Btn.AutoSize = True
        Me.ct_Btn.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ct_Btn.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ct_Btn.Location = New System.Drawing.Point(10, 73)
        Me.ct_Btn.Name = "ct_Btn"
        Me.ct_Btn.Size = New System.Drawing.Size(138, 20)
        Me.ct_Btn.TabIndex = 7
        Me.ct_Btn.TabStop = True
        Me.ct_Btn.Tag = "5"
        Me.ct_Btn.Text = "низ трубы/канала"
        Me.ct_Btn.UseVisualStyleBackColor = False
        '
        'ctUp
        '
        Me.ctUp.AutoSize = True
        Me.ctUp.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ctUp.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctUp.Location = New System.Drawing.Point(10, 21)
        Me.ctUp.Name = "ctUp"
        Me.ctUp.Size = New System.Drawing.Size(145, 20)
        Me.ctUp.TabIndex = 5
        Me.ctUp.TabStop = True
        Me.ctUp.Tag = "0"
        Me.ctUp.Text = "верх трубы/канала"
        Me.ctUp.UseVisualStyleBackColor = False
        '
        'image
        '
        Me.image.Image = CType(resources.GetObject("image.Image"), System.Drawing.Image)
        Me.image.Location = New System.Drawing.Point(334, 12)
        Me.image.Name = "image"
        Me.image.Size = New System.Drawing.Size(138, 150)
        Me.image.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.image.TabIndex = 12
        Me.image.TabStop = False
        '
        'mark
        '
        Me.mark.BackColor = System.Drawing.Color.Maroon
        Me.mark.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.mark.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mark.Location = New System.Drawing.Point(394, 149)
        Me.mark.Name = "mark"
        Me.mark.Size = New System.Drawing.Size(17, 6)
        Me.mark.TabIndex = 13
        Me.mark.UseVisualStyleBackColor = False
        Me.mark.Visible = False
        '
        'PostLabel
        '
        Me.PostLabel.AutoSize = True
        Me.PostLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PostLabel.ForeColor = System.Drawing.Color.Brown
        Me.PostLabel.Location = New System.Drawing.Point(15, 176)
        Me.PostLabel.Name = "PostLabel"
        Me.PostLabel.Size = New System.Drawing.Size(149, 15)
        Me.PostLabel.TabIndex = 14
        Me.PostLabel.Text = "Будет принята отметка:"
        Me.PostLabel.Visible = False
        '
        'FrmPikExComs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 203)
        Me.Controls.Add(Me.PostLabel)
        Me.Controls.Add(Me.mark)
        Me.Controls.Add(Me.image)
        Me.Controls.Add(Me.GH)
        Me.Controls.Add(Me.GP)
        Me.Controls.Add(Me.bCancel)
        Me.Controls.Add(Me.bOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmPikExComs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Подтверждениие выбора отметки сети"
        Me.TopMost = True
        Me.GP.ResumeLayout(False)
        Me.GP.PerformLayout()
        Me.GH.ResumeLayout(False)
        Me.GH.PerformLayout()
        CType(Me.image, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GP As System.Windows.Forms.GroupBox
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents bOk As System.Windows.Forms.Button
    Friend WithEvents GH As System.Windows.Forms.GroupBox
    Friend WithEvents image As System.Windows.Forms.PictureBox
    Friend WithEvents mark As System.Windows.Forms.Button
    Friend WithEvents PostLabel As System.Windows.Forms.Label
    Public WithEvents cH1 As System.Windows.Forms.RadioButton
    Public WithEvents cH2 As System.Windows.Forms.RadioButton
    Public WithEvents ct_Btn As System.Windows.Forms.RadioButton
    Public WithEvents ctUp As System.Windows.Forms.RadioButton
    Public WithEvents ct_pod As System.Windows.Forms.RadioButton
    Public WithEvents ct_pol As System.Windows.Forms.RadioButton
    Public WithEvents ct_axe As System.Windows.Forms.RadioButton
End Class
