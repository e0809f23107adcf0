Imports obmevel.psm_knl.psm_acad_Global

Public Class FrmReNameBlk

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Using dlg As New OpenFileDialog
            dlg.Filter = "Чертежи (*.dwg)|*.dwg|Все файлы (*.*)|*.*"
            dlg.Multiselect = True
            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                For Each f As String In dlg.FileNames
                    If Not LstFiles.Items.Contains(f) Then LstFiles.Items.Add(f)
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reads the listed drawings through COMM_SBORKA_FILES, then SBORKA_INSERT puts them into the
    ''' active drawing and closes this dialog.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        If LstFiles.Items.Count = 0 Then Exit Sub
        Dim files As New List(Of String)
        For Each f As String In LstFiles.Items
            files.Add(f)
        Next
        btnStart.Enabled = False
        ObjAcCmdPanel.COMM_SBORKA_FILES(files, PRC, LItem, txtItem, btnStart, chSave.Checked)
        Dim prm As New psm_Global.ParamTH
        prm.TXT = txtItem
        prm.PRC = PRC
        prm.acadDoc = ObjAcfNet.acadnet_document_Get
        prm.FrmDia = Me
        ObjAcCmdPanel.SBORKA_INSERT(prm)
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    ''' <summary> The panel hidden while the plan is assembled comes back. </summary>
    Private Sub FrmReNameBlk_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Fmain_ IsNot Nothing Then Fmain_.Show()
    End Sub

End Class
