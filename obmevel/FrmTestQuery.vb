Imports obmevel.psm_knl
Imports obmevel.psm_knl.fExternal

''' <summary>
''' Sends the text of the chosen query through milania.mgduser and shows the server reply, or the
''' error, in txtOtv.
''' </summary>
Public Class FrmTestQuery
    Dim Qu1 As Boolean = True
    Dim Qu2 As Boolean = False
    ''' <summary>
    ''' Holds the text that Button1 sends; it is set from the selected query on a text edit or radio switch.
    ''' </summary>
    Dim txt As String = ""
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim appPath As String = psm_function_system.GetAppPath & "\milania.dll"
        ' The object is late-bound, so SEND_TO_SERVER is resolved only at run time.
        Dim obj As Object = psm_External_function.Create_Inst_ClassName(appPath, "milania.mgduser")
        Dim Otv As String = ""
        If obj IsNot Nothing Then
            Try
                obj.SEND_TO_SERVER(txt, Otv)
            Catch ex As Exception
                Otv = ex.Message
            End Try
        Else
            Otv = "Не могу создать объект milania.mgduser из файла milania.dll"
        End If
        txtOtv.Text = Otv
    End Sub

    Private Sub txtQ1_TextChanged(sender As Object, e As EventArgs) Handles txtQ1.TextChanged
        If Qu1 Then
            txt = CType(sender, TextBox).Text
            Button1.Enabled = txt <> ""
        End If
        ' Kept in psm_Vars so the Load handler can restore both queries the next time the form
        ' opens.
        psm_Global.psm_Vars.TestQ1 = CType(sender, TextBox).Text
    End Sub

    Private Sub txtQ2_TextChanged(sender As Object, e As EventArgs) Handles txtQ2.TextChanged
        If Qu2 Then
            txt = CType(sender, TextBox).Text
            Button1.Enabled = txt <> ""
        End If
        psm_Global.psm_Vars.TestQ2 = CType(sender, TextBox).Text
    End Sub

    Private Sub Q1_CheckedChanged(sender As Object, e As EventArgs) Handles Q1.CheckedChanged
        Qu1 = Q1.Checked
        If Qu1 Then
            txt = txtQ1.Text
            Button1.Enabled = txt <> ""
        End If
    End Sub

    Private Sub Q2_CheckedChanged(sender As Object, e As EventArgs) Handles Q2.CheckedChanged
        Qu2 = Q2.Checked
        If Qu2 Then
            txt = txtQ2.Text
            Button1.Enabled = txt <> ""
        End If
    End Sub

    Private Sub FrmTestQuery_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtQ1.Text = psm_Global.psm_Vars.TestQ1
        txtQ2.Text = psm_Global.psm_Vars.TestQ2
    End Sub
End Class
