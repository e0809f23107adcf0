''' <summary>
''' Asks for the name, type and publication settings of a project route being added from a plan
''' axis. POST is True only after OK.
''' </summary>
Public Class Frm_Add_Trs

    Public POST As Boolean = False
    Public Server_Auto_Refresh As String = "Не обновлять"
    Public Server_Lock_solution As String = psm_constants.NO_RUS
    Public Type_TRS As String = ""

    Public Sub New(ByVal CommName As String, ByVal defTypeComm As String, ByVal AutoPublic As Boolean)
        InitializeComponent()
        t_Comm_Name.Text = CommName
        Dim types As New List(Of String)
        psm_u_data.[function].LOAD_TYPECOMM(types, False)
        c_TypeComm.Items.AddRange(types.ToArray)
        c_TypeComm.SelectedIndex = c_TypeComm.Items.IndexOf(defTypeComm)
        If c_TypeComm.SelectedIndex = -1 AndAlso c_TypeComm.Items.Count > 0 Then c_TypeComm.SelectedIndex = 0
        ch_AutoPublic.Checked = AutoPublic
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Type_TRS = CStr(c_TypeComm.SelectedItem)
        Server_Auto_Refresh = IIf(ch_AutoPublic.Checked, psm_constants.UPD_AUTO_, "Не обновлять")
        Server_Lock_solution = IIf(ch_Lock.Checked, psm_constants.YES_RUS, psm_constants.NO_RUS)
        ' The choice is offered again for the next route.
        psm_Cmd.psm_commads.FL_LastCheckAutoPublic = ch_AutoPublic.Checked
        POST = True
        Me.Close()
    End Sub

End Class
