' Maps a stored string of flag characters to checkboxes, one character per box, and writes it back
' on OK.
Imports System.Windows.Forms
Imports obmevel.psm_knl.psm_Global

Public Class FrmSimilar

    Private ch() As CheckBox
    Private Sub FrmSimilar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Array order sets each box's character position for both loading and saving.
        ch = New CheckBox() {tD, tS, tMr, tMat, tU, tCnt, fD, fMat, fOffY, fKT, oSZ, kT, osnT}
        Try
            For i As Integer = 0 To psm_Vars.psmSettings.ParamsSimilar.Length - 1
                ' Any character but "0" checks the box, so "10" checks tD and clears tS.
                ch(i).Checked = (Not CStr(psm_Vars.psmSettings.ParamsSimilar(i)) = "0")
            Next
        Catch ex As Exception

        End Try

    End Sub


    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim tmp As String = ""
        For Each it In ch
            tmp += IIf(it.Checked, "1", "0")
        Next
        psm_Vars.psmSettings.ParamsSimilar = tmp
        psm_Vars.psmSettings.Save()

    End Sub
End Class
