Public Class FrmHDia

    ''' <summary> Точка с двумя отметками, для которой делается выбор </summary>
    Public SELECT_PNT As piket
    ''' <summary> Выбор отметки для построения треугольников </summary>
    Public SelectPiketForTreang As Boolean
    ''' <summary> Выбор, запомненный для следующих точек: 1 - H1, 2 - H2, -1 - спрашивать </summary>
    Public FixVal As Integer = -1
    ''' <summary> 0 - отмена, 1 - H1, 2 - H2, 3 - обе отметки </summary>
    Public RES_H_SELECT As Integer = 0

    Private Sub FrmHDia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SELECT_PNT IsNot Nothing Then Me.Text = "Выбор отметки: точка " & SELECT_PNT.ID
        If SelectPiketForTreang Then Label1.Text = "В точке две отметки. Какую взять для поверхности?"
    End Sub

    Private Sub btnH_Click(sender As Object, e As EventArgs) Handles btnH1.Click, btnH2.Click, btnBoth.Click
        If sender Is btnH1 Then RES_H_SELECT = 1
        If sender Is btnH2 Then RES_H_SELECT = 2
        If sender Is btnBoth Then RES_H_SELECT = 3
        ' Only a single height can be fixed for the following points.
        If chFix.Checked And RES_H_SELECT <> 3 Then FixVal = RES_H_SELECT
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        RES_H_SELECT = 0
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
