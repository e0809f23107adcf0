<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmReNameBlk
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
        Me.LstFiles = New System.Windows.Forms.ListBox()
        Me.chSave = New System.Windows.Forms.CheckBox()
        Me.LItem = New System.Windows.Forms.Label()
        Me.txtItem = New System.Windows.Forms.TextBox()
        Me.PRC = New System.Windows.Forms.ProgressBar()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LstFiles
        '
        Me.LstFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LstFiles.HorizontalScrollbar = True
        Me.LstFiles.Location = New System.Drawing.Point(12, 12)
        Me.LstFiles.Name = "LstFiles"
        Me.LstFiles.Size = New System.Drawing.Size(460, 186)
        Me.LstFiles.TabIndex = 0
        '
        'chSave
        '
        Me.chSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chSave.Location = New System.Drawing.Point(12, 204)
        Me.chSave.Name = "chSave"
        Me.chSave.Size = New System.Drawing.Size(250, 17)
        Me.chSave.TabIndex = 1
        Me.chSave.Text = "Сохранять исходные файлы"
        Me.chSave.UseVisualStyleBackColor = True
        '
        'LItem
        '
        Me.LItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LItem.Visible = False
        Me.LItem.Location = New System.Drawing.Point(12, 228)
        Me.LItem.Name = "LItem"
        Me.LItem.Size = New System.Drawing.Size(460, 17)
        Me.LItem.TabIndex = 2
        Me.LItem.Text = "Обработка:"
        '
        'txtItem
        '
        Me.txtItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItem.ReadOnly = True
        Me.txtItem.Visible = False
        Me.txtItem.Location = New System.Drawing.Point(12, 246)
        Me.txtItem.Name = "txtItem"
        Me.txtItem.Size = New System.Drawing.Size(460, 20)
        Me.txtItem.TabIndex = 3
        '
        'PRC
        '
        Me.PRC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PRC.Location = New System.Drawing.Point(12, 270)
        Me.PRC.Name = "PRC"
        Me.PRC.Size = New System.Drawing.Size(460, 10)
        Me.PRC.TabIndex = 4
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(235, 287)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 5
        Me.btnAdd.Text = "Файлы..."
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(316, 287)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(75, 23)
        Me.btnStart.TabIndex = 6
        Me.btnStart.Text = "Собрать"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.Location = New System.Drawing.Point(397, 287)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 7
        Me.Cancel_Button.Text = "Закрыть"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'FrmReNameBlk
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 322)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.PRC)
        Me.Controls.Add(Me.txtItem)
        Me.Controls.Add(Me.LItem)
        Me.Controls.Add(Me.chSave)
        Me.Controls.Add(Me.LstFiles)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "FrmReNameBlk"
        Me.Text = "Сборка плана из файлов"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LstFiles As System.Windows.Forms.ListBox
    Friend WithEvents chSave As System.Windows.Forms.CheckBox
    Friend WithEvents LItem As System.Windows.Forms.Label
    Friend WithEvents txtItem As System.Windows.Forms.TextBox
    Friend WithEvents PRC As System.Windows.Forms.ProgressBar
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
