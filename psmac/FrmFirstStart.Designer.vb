<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFirstStart
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.c_Zakaz = New System.Windows.Forms.ComboBox()
        Me.btnZakaz = New System.Windows.Forms.Button()
        Me.btnOne = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(360, 30)
        Me.Label1.Text = "Чертеж не связан с заказом. Выберите заказ на сервере решений или работайте автономно."
        '
        'c_Zakaz
        '
        Me.c_Zakaz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.c_Zakaz.Location = New System.Drawing.Point(12, 48)
        Me.c_Zakaz.Name = "c_Zakaz"
        Me.c_Zakaz.Size = New System.Drawing.Size(360, 21)
        Me.c_Zakaz.TabIndex = 0
        '
        'btnZakaz
        '
        Me.btnZakaz.Location = New System.Drawing.Point(12, 80)
        Me.btnZakaz.Name = "btnZakaz"
        Me.btnZakaz.Size = New System.Drawing.Size(175, 25)
        Me.btnZakaz.TabIndex = 1
        Me.btnZakaz.Text = "Работать по заказу"
        '
        'btnOne
        '
        Me.btnOne.Location = New System.Drawing.Point(197, 80)
        Me.btnOne.Name = "btnOne"
        Me.btnOne.Size = New System.Drawing.Size(175, 25)
        Me.btnOne.TabIndex = 2
        Me.btnOne.Text = "Автономный режим"
        '
        'FrmFirstStart
        '
        Me.ClientSize = New System.Drawing.Size(384, 117)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.c_Zakaz)
        Me.Controls.Add(Me.btnZakaz)
        Me.Controls.Add(Me.btnOne)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFirstStart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ПС Профиль"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents c_Zakaz As System.Windows.Forms.ComboBox
    Friend WithEvents btnZakaz As System.Windows.Forms.Button
    Friend WithEvents btnOne As System.Windows.Forms.Button
End Class
