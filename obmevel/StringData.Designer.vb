<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StringData
    Inherits System.Windows.Forms.UserControl

    'Переопределяет метод dispose для очистки списка компонентов.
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
        Me.TXT_PAR = New System.Windows.Forms.TextBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TXT_VAL = New System.Windows.Forms.TextBox()
        Me.LL_VAL = New System.Windows.Forms.LinkLabel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TXT_PAR
        '
        Me.TXT_PAR.BackColor = System.Drawing.Color.White
        Me.TXT_PAR.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_PAR.Dock = System.Windows.Forms.DockStyle.Left
        Me.TXT_PAR.Location = New System.Drawing.Point(0, 0)
        Me.TXT_PAR.Multiline = True
        Me.TXT_PAR.Name = "TXT_PAR"
        Me.TXT_PAR.Size = New System.Drawing.Size(239, 28)
        Me.TXT_PAR.TabIndex = 0
        Me.TXT_PAR.Text = "PAR" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "PAR"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(239, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 28)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.LL_VAL)
        Me.Panel1.Controls.Add(Me.TXT_VAL)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(242, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(248, 28)
        Me.Panel1.TabIndex = 2
        '
        'TXT_VAL
        '
        Me.TXT_VAL.BackColor = System.Drawing.Color.White
        Me.TXT_VAL.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_VAL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TXT_VAL.Location = New System.Drawing.Point(0, 0)
        Me.TXT_VAL.Multiline = True
        Me.TXT_VAL.Name = "TXT_VAL"
        Me.TXT_VAL.Size = New System.Drawing.Size(248, 28)
        Me.TXT_VAL.TabIndex = 1
        '
        'LL_VAL
        '
        Me.LL_VAL.BackColor = System.Drawing.Color.White
        Me.LL_VAL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LL_VAL.Location = New System.Drawing.Point(0, 0)
        Me.LL_VAL.Name = "LL_VAL"
        Me.LL_VAL.Size = New System.Drawing.Size(248, 28)
        Me.LL_VAL.TabIndex = 2
        Me.LL_VAL.TabStop = True
        Me.LL_VAL.Text = "LinkLabel1"
        Me.LL_VAL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StringData
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.TXT_PAR)
        Me.DoubleBuffered = True
        Me.Name = "StringData"
        Me.Size = New System.Drawing.Size(490, 28)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TXT_PAR As TextBox
    Friend WithEvents Splitter1 As Splitter
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LL_VAL As LinkLabel
    Friend WithEvents TXT_VAL As TextBox
End Class
