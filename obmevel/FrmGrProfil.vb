Public Class FrmGrProfil

    ''' <summary> Вывод сети одной полилинией </summary>
    Public flag_AsLine As Boolean = False

    Private Sub FrmGrProfil_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstTrs.Items.Clear()
        If psm_Vars.PrTrasses Is Nothing Then Exit Sub
        With psm_Vars.PrTrasses
            For i As Integer = 0 To .Count - 1
                LstTrs.Items.Add(.Item(i).SolutionName, False)
            Next
        End With
    End Sub

    ''' <summary>
    ''' The checked routes go to the owner's OutTrasses as one group; "Профили" allows the profile
    ''' output (CanPrint), "План" the plan output (CanPrintPlan).
    ''' </summary>
    Private Sub btnProfil_Click(sender As Object, e As EventArgs) Handles btnProfil.Click, btnPlan.Click
        Dim frm As FrmMain = CType(Me.Owner, FrmMain)
        Dim grp As New Trasses
        For Each ind As Integer In LstTrs.CheckedIndices
            grp.Add(psm_Vars.PrTrasses.Item(ind))
        Next
        flag_AsLine = chAsLine.Checked
        frm.OutTrasses.Clear()
        If grp.Count > 0 Then
            frm.OutTrasses.Add(grp)
            frm.CanPrint = (sender Is btnProfil)
            frm.CanPrintPlan = (sender Is btnPlan)
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
