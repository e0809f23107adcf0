Imports obmevel.psm_knl.psm_Global

''' <summary>
''' Sets the work mode of a drawing not yet tied to the program (acadnet_Plan_isWorkState 1): work
''' on an order of the solutions server (its folders under ROOT_PUBLIC_SERVER), or alone.
''' </summary>
Public Class FrmFirstStart

    Private Sub FrmFirstStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            For Each d In IO.Directory.GetDirectories(psm_Vars.psmSettings.ROOT_PUBLIC_SERVER)
                c_Zakaz.Items.Add(IO.Path.GetFileName(d))
            Next
        Catch ex As Exception
        End Try
        btnZakaz.Enabled = c_Zakaz.Items.Count > 0
        If btnZakaz.Enabled Then c_Zakaz.SelectedIndex = 0
    End Sub

    Private Sub btnZakaz_Click(sender As Object, e As EventArgs) Handles btnZakaz.Click
        psm_Vars.CURR_PLAN_ZAKAZ = CStr(c_Zakaz.SelectedItem)
        acad_function_net.acadnet_Plan_SaveMainData("ANY")
        Me.Close()
    End Sub

    Private Sub btnOne_Click(sender As Object, e As EventArgs) Handles btnOne.Click
        psm_Vars.CURR_PLAN_ZAKAZ = ""
        acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        Me.Close()
    End Sub

End Class
