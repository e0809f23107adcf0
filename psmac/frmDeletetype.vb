''' <summary>
''' Lets the user pick types from the shared Del_List_type list, which both fills the box on load
''' and receives the current selection. The delete button only hides the form and leaves the chosen
''' types there.
''' </summary>
Public Class frmDeletetype

  Private Sub frmDeletetype_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ListType.Items.Clear()
    ListType.Items.AddRange(obmevel.psm_knl.psm_Global.psm_Vars.Del_List_type.ToArray)
    btnDels.Enabled = ListType.SelectedItems.Count > 0
  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnDels.Click
    Me.Hide()

  End Sub

  Private Sub ListType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListType.SelectedIndexChanged
    btnDels.Enabled = ListType.SelectedItems.Count > 0
    ' Clearing first keeps the shared list equal to the current selection, without entries from
    ' earlier clicks.
    obmevel.psm_knl.psm_Global.psm_Vars.Del_List_type.Clear()
    For Each selItem As Object In ListType.SelectedItems
      obmevel.psm_knl.psm_Global.psm_Vars.Del_List_type.Add(CStr(selItem))
    Next
  End Sub
End Class
