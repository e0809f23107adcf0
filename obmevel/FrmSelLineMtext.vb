Imports obmevel.psm_knl.psm_Global

Public Class FrmSelLineMtext 


    Private Sub FrmSelLineMtext_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim bns As RadioButton()= {L1,L2,L3,L4}

        Try
            Dim i As Integer

            ' Reset all four first, so buttons past the last line stay disabled with the
            ' placeholder text.
            For i = 0 To bns.Length -1

                bns(i).Enabled = False
                bns(i).Text =  "нет значения"

            Next

            ' A fifth line would index past the four buttons; the Catch ends the loop, keeping the
            ' first four.
            For i = 0 To psm_Vars.GetMLinesNorm.Count - 1

                If Trim(psm_Vars.GetMLinesNorm(i)) <> "" Then
                    bns(i).Enabled = True
                    bns(i).Text = psm_Vars.GetMLinesNorm(i)
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Me.Hide()

    End Sub

    Private Sub L4_Click(sender As Object, e As EventArgs) Handles L1.Click,L2.Click, L3.Click, L4.Click

        psm_Vars.SSelectS  = CType(sender, RadioButton).Text

        Button1.Enabled = (psm_Vars.SSelectS <> "")


    End Sub

End Class
