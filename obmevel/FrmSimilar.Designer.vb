<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSimilar
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSimilar))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.fKT = New System.Windows.Forms.CheckBox()
        Me.osnSZ = New System.Windows.Forms.CheckBox()
        Me.osnT = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.oSZ = New System.Windows.Forms.CheckBox()
        Me.fOK = New System.Windows.Forms.CheckBox()
        Me.tU = New System.Windows.Forms.CheckBox()
        Me.kT = New System.Windows.Forms.CheckBox()
        Me.kOK = New System.Windows.Forms.CheckBox()
        Me.tMat = New System.Windows.Forms.CheckBox()
        Me.tMr = New System.Windows.Forms.CheckBox()
        Me.tCnt = New System.Windows.Forms.CheckBox()
        Me.tS = New System.Windows.Forms.CheckBox()
        Me.oOK = New System.Windows.Forms.CheckBox()
        Me.fD = New System.Windows.Forms.CheckBox()
        Me.tD = New System.Windows.Forms.CheckBox()
        Me.fMat = New System.Windows.Forms.CheckBox()
        Me.fOffY = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 355)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(284, 48)
        Me.Panel1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(197, 13)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "Принять"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.fOffY)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.fKT)
        Me.GroupBox1.Controls.Add(Me.fMat)
        Me.GroupBox1.Controls.Add(Me.osnSZ)
        Me.GroupBox1.Controls.Add(Me.osnT)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.oSZ)
        Me.GroupBox1.Controls.Add(Me.fOK)
        Me.GroupBox1.Controls.Add(Me.tU)
        Me.GroupBox1.Controls.Add(Me.kT)
        Me.GroupBox1.Controls.Add(Me.kOK)
        Me.GroupBox1.Controls.Add(Me.tMat)
        Me.GroupBox1.Controls.Add(Me.tMr)
        Me.GroupBox1.Controls.Add(Me.tCnt)
        Me.GroupBox1.Controls.Add(Me.tS)
        Me.GroupBox1.Controls.Add(Me.oOK)
        Me.GroupBox1.Controls.Add(Me.fD)
        Me.GroupBox1.Controls.Add(Me.tD)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(260, 335)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Параметры подобия участка сети "
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(7, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Ж/б обойма"
        '
        'fKT
        '
        Me.fKT.AutoSize = True
        Me.fKT.Location = New System.Drawing.Point(28, 185)
        Me.fKT.Name = "fKT"
        Me.fKT.Size = New System.Drawing.Size(174, 17)
        Me.fKT.TabIndex = 19
        Me.fKT.Text = "Наличие контрольной трубки"
        Me.fKT.UseVisualStyleBackColor = True
        '
        'osnSZ
        '
        Me.osnSZ.AutoSize = True
        Me.osnSZ.ForeColor = System.Drawing.Color.Red
        Me.osnSZ.Location = New System.Drawing.Point(102, 292)
        Me.osnSZ.Name = "osnSZ"
        Me.osnSZ.Size = New System.Drawing.Size(148, 17)
        Me.osnSZ.TabIndex = 17
        Me.osnSZ.Text = "Высота слоя основания"
        Me.osnSZ.UseVisualStyleBackColor = True
        Me.osnSZ.Visible = False
        '
        'osnT
        '
        Me.osnT.AutoSize = True
        Me.osnT.Location = New System.Drawing.Point(28, 311)
        Me.osnT.Name = "osnT"
        Me.osnT.Size = New System.Drawing.Size(91, 17)
        Me.osnT.TabIndex = 16
        Me.osnT.Text = "Конструкция"
        Me.osnT.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(7, 289)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Основание"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(7, 249)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Канал"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(7, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Футляр"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Основн. по участку:"
        '
        'oSZ
        '
        Me.oSZ.AutoSize = True
        Me.oSZ.Location = New System.Drawing.Point(28, 227)
        Me.oSZ.Name = "oSZ"
        Me.oSZ.Size = New System.Drawing.Size(68, 17)
        Me.oSZ.TabIndex = 11
        Me.oSZ.Text = "Размер "
        Me.oSZ.UseVisualStyleBackColor = True
        '
        'fOK
        '
        Me.fOK.AutoSize = True
        Me.fOK.ForeColor = System.Drawing.Color.Red
        Me.fOK.Location = New System.Drawing.Point(105, 113)
        Me.fOK.Name = "fOK"
        Me.fOK.Size = New System.Drawing.Size(114, 17)
        Me.fOK.TabIndex = 10
        Me.fOK.Text = "Наличие футляра"
        Me.fOK.UseVisualStyleBackColor = True
        Me.fOK.Visible = False
        '
        'tU
        '
        Me.tU.AutoSize = True
        Me.tU.Location = New System.Drawing.Point(28, 88)
        Me.tU.Name = "tU"
        Me.tU.Size = New System.Drawing.Size(58, 17)
        Me.tU.TabIndex = 9
        Me.tU.Text = "Уклон"
        Me.tU.UseVisualStyleBackColor = True
        '
        'kT
        '
        Me.kT.AutoSize = True
        Me.kT.Location = New System.Drawing.Point(28, 269)
        Me.kT.Name = "kT"
        Me.kT.Size = New System.Drawing.Size(144, 17)
        Me.kT.TabIndex = 8
        Me.kT.Text = "Тип (запесочен/опоры)"
        Me.kT.UseVisualStyleBackColor = True
        '
        'kOK
        '
        Me.kOK.AutoSize = True
        Me.kOK.ForeColor = System.Drawing.Color.Red
        Me.kOK.Location = New System.Drawing.Point(105, 250)
        Me.kOK.Name = "kOK"
        Me.kOK.Size = New System.Drawing.Size(108, 17)
        Me.kOK.TabIndex = 7
        Me.kOK.Text = "Наличие канала"
        Me.kOK.UseVisualStyleBackColor = True
        Me.kOK.Visible = False
        '
        'tMat
        '
        Me.tMat.AutoSize = True
        Me.tMat.Location = New System.Drawing.Point(105, 65)
        Me.tMat.Name = "tMat"
        Me.tMat.Size = New System.Drawing.Size(76, 17)
        Me.tMat.TabIndex = 6
        Me.tMat.Text = "Материал"
        Me.tMat.UseVisualStyleBackColor = True
        '
        'tMr
        '
        Me.tMr.AutoSize = True
        Me.tMr.Location = New System.Drawing.Point(27, 65)
        Me.tMr.Name = "tMr"
        Me.tMr.Size = New System.Drawing.Size(59, 17)
        Me.tMr.TabIndex = 5
        Me.tMr.Text = "Марка"
        Me.tMr.UseVisualStyleBackColor = True
        '
        'tCnt
        '
        Me.tCnt.AutoSize = True
        Me.tCnt.Location = New System.Drawing.Point(105, 88)
        Me.tCnt.Name = "tCnt"
        Me.tCnt.Size = New System.Drawing.Size(117, 17)
        Me.tCnt.TabIndex = 4
        Me.tCnt.Text = "Количество нитей"
        Me.tCnt.UseVisualStyleBackColor = True
        '
        'tS
        '
        Me.tS.AutoSize = True
        Me.tS.Location = New System.Drawing.Point(105, 42)
        Me.tS.Name = "tS"
        Me.tS.Size = New System.Drawing.Size(110, 17)
        Me.tS.TabIndex = 3
        Me.tS.Text = "Толщина стенки"
        Me.tS.UseVisualStyleBackColor = True
        '
        'oOK
        '
        Me.oOK.AutoSize = True
        Me.oOK.ForeColor = System.Drawing.Color.Red
        Me.oOK.Location = New System.Drawing.Point(105, 227)
        Me.oOK.Name = "oOK"
        Me.oOK.Size = New System.Drawing.Size(134, 17)
        Me.oOK.TabIndex = 2
        Me.oOK.Text = "Наличие ж/б обоймы"
        Me.oOK.UseVisualStyleBackColor = True
        Me.oOK.Visible = False
        '
        'fD
        '
        Me.fD.AutoSize = True
        Me.fD.Location = New System.Drawing.Point(28, 139)
        Me.fD.Name = "fD"
        Me.fD.Size = New System.Drawing.Size(72, 17)
        Me.fD.TabIndex = 1
        Me.fD.Text = "Диаметр"
        Me.fD.UseVisualStyleBackColor = True
        '
        'tD
        '
        Me.tD.AutoSize = True
        Me.tD.Location = New System.Drawing.Point(27, 42)
        Me.tD.Name = "tD"
        Me.tD.Size = New System.Drawing.Size(72, 17)
        Me.tD.TabIndex = 0
        Me.tD.Text = "Диаметр"
        Me.tD.UseVisualStyleBackColor = True
        '
        'fMat
        '
        Me.fMat.AutoSize = True
        Me.fMat.Location = New System.Drawing.Point(106, 140)
        Me.fMat.Name = "fMat"
        Me.fMat.Size = New System.Drawing.Size(76, 17)
        Me.fMat.TabIndex = 18
        Me.fMat.Text = "Материал"
        Me.fMat.UseVisualStyleBackColor = True
        '
        'fOffY
        '
        Me.fOffY.AutoSize = True
        Me.fOffY.Location = New System.Drawing.Point(28, 162)
        Me.fOffY.Name = "fOffY"
        Me.fOffY.Size = New System.Drawing.Size(154, 17)
        Me.fOffY.TabIndex = 21
        Me.fOffY.Text = "Вертикальное смещение"
        Me.fOffY.UseVisualStyleBackColor = True
        '
        'FrmSimilar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 403)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmSimilar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ПС Профиль"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents oSZ As CheckBox
    Friend WithEvents tU As CheckBox
    Friend WithEvents kT As CheckBox
    Friend WithEvents kOK As CheckBox
    Friend WithEvents tMat As CheckBox
    Friend WithEvents tMr As CheckBox
    Friend WithEvents tCnt As CheckBox
    Friend WithEvents tS As CheckBox
    Friend WithEvents fD As CheckBox
    Friend WithEvents tD As CheckBox
    Friend WithEvents osnSZ As CheckBox
    Friend WithEvents osnT As CheckBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents fKT As CheckBox
    Friend WithEvents fOK As CheckBox
    Friend WithEvents oOK As CheckBox
    Friend WithEvents fOffY As CheckBox
    Friend WithEvents fMat As System.Windows.Forms.CheckBox
End Class
