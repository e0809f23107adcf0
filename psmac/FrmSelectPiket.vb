''' <summary>
''' Offers a list of strings and records one pick: selecting an item stores it in GetPik, sets post
''' and enables OK. OK only hides the form; Cancel hides it and clears post.
''' </summary>
Public Class FrmSelectPiket
  ' возвращаемое значение
  Public GetPik As String = ""
  ' был ли выбор
  Public post As Boolean = False
  Public Sub LOAD_LIST(lst() As String)
    LstPiks.Items.Clear()
    LstPiks.Items.AddRange(lst)
  End Sub
  Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LstPiks.SelectedIndexChanged
    ' SelectedIndex is -1 when nothing is selected, so GetPik and post keep their earlier values.
    If LstPiks.SelectedIndex <> -1 Then
      GetPik = LstPiks.SelectedItem
      bOK.Enabled = True
      post = True
    End If
  End Sub
  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
    Me.Hide()
    ' GetPik still holds the last selection, so post alone tells a cancel from a choice.
    post = False
  End Sub

  Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
    Me.Hide()
  End Sub

End Class
