' Edits the server folder settings held in psmSettings: a root project folder chosen from a list
' kept in SETTINGS\psm_Servers.txt, four subfolders and two user names. Editing stays locked until
' TextBox1 matches Passw, and the TextChanged handlers then recompute whether OK may be pressed.
' With CheckPath unchecked, the four subfolders are built from the root on save and their boxes
' only show placeholders. With it checked, the boxes are loaded from psmSettings and written back
' as typed. Accepting saves psmSettings and closes with DialogResult.OK.
Imports System.IO
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global

Public Class FrmServFolders
    Private Passw As String = "Sett"

    Private Sub FrmServFolders_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The server list is loaded before the root text is set, so the saved root shows in the
        ' combo even when it is not in the list; SetDefaulsVal then fills the subfolder boxes
        ' according to CheckPath's initial state.
        Load_PathServers(sys_GetAppPathWork(True) & "\SETTINGS\psm_Servers.txt")
        txtSrvProj.Text = psmSettings.ROOT_PROFIL_SERVER
        SetDefaulsVal()
        TxtUserProj.Text = psmSettings.PROJ_USER
        txtUserStat.Text = psmSettings.STAT_USER
    End Sub

#Region "ТЕКСТ ОБРАБОТКА СОБЫТИЙ"
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Only the exact Passw text unlocks the editable controls; any other text locks them again
        ' and disables OK.
        Dim Bool As Boolean = TextBox1.Text = Passw
        txtSrvProj.Enabled = Bool
        txtSrvStat.Enabled = Bool
        txtSrvBase.Enabled = Bool
        txtSrvUsers.Enabled = Bool
        txtSrvPublic.Enabled = Bool
        TxtUserProj.Enabled = Bool
        txtUserStat.Enabled = Bool
        CheckPath.Enabled = Bool
        OK_Button.Enabled = Bool And txtSrvProj.Text <> ""
        AddSrvString.Enabled = Bool
    End Sub

    Private Sub txtSrvProj_TextChanged(sender As Object, e As EventArgs) Handles txtSrvStat.TextChanged, txtSrvBase.TextChanged, txtSrvUsers.TextChanged, TxtUserProj.TextChanged, txtUserStat.TextChanged
        ' Unlike the root handler, this one needs every path and user box filled before OK is
        ' enabled, and it still requires the unlocking text.
        OK_Button.Enabled = OKPost() And (TextBox1.Text = Passw)
    End Sub

    ''' <summary>
    ''' An empty root is never saved: the folders derived from it would become "\STAT" and so on.
    ''' </summary>
    Private Sub txtSrvRoot_TextChanged(sender As Object, e As EventArgs) Handles txtSrvProj.TextChanged
        OK_Button.Enabled = (TextBox1.Text = Passw) And txtSrvProj.Text <> ""
    End Sub

    Private Sub CheckPath_CheckedChanged(sender As Object, e As EventArgs) Handles CheckPath.CheckedChanged

        ' While the controls are locked, toggling CheckPath only refreshes the box contents and
        ' leaves the boxes disabled.
        If CheckPath.Enabled Then
            txtSrvBase.Enabled = CheckPath.Checked
            txtSrvStat.Enabled = CheckPath.Checked
            txtSrvUsers.Enabled = CheckPath.Checked
            txtSrvPublic.Enabled = CheckPath.Checked
        End If

        SetDefaulsVal()
    End Sub

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        psmSettings.ROOT_PROFIL_SERVER = txtSrvProj.Text
        If CheckPath.Checked Then
            psmSettings.ROOT_STAT_SERVER = txtSrvStat.Text
            psmSettings.ROOT_USERS_SERVER = txtSrvUsers.Text
            psmSettings.ROOT_BASE_SERVER = txtSrvBase.Text
            psmSettings.ROOT_PUBLIC_SERVER = txtSrvPublic.Text
        Else
            ' With root D:\Proj this gives D:\Proj\STAT, D:\Proj\USERS, D:\Proj\BASE and
            ' D:\Proj\PUBLIC; the placeholder text in the boxes is ignored.
            psmSettings.ROOT_STAT_SERVER = psmSettings.ROOT_PROFIL_SERVER & "\STAT"
            psmSettings.ROOT_USERS_SERVER = psmSettings.ROOT_PROFIL_SERVER & "\USERS"
            psmSettings.ROOT_BASE_SERVER = psmSettings.ROOT_PROFIL_SERVER & "\BASE"
            psmSettings.ROOT_PUBLIC_SERVER = psmSettings.ROOT_PROFIL_SERVER & "\PUBLIC"
        End If

        psmSettings.PROJ_USER = TxtUserProj.Text
        psmSettings.STAT_USER = txtUserStat.Text

        ' The shared psmSettings is updated and saved before the dialog reports OK, so callers
        ' read the new values.
        psmSettings.Save()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function OKPost() As Boolean

        If (TxtUserProj.Text = "") Then Return False
        If (txtUserStat.Text = "") Then Return False
        If (txtSrvProj.Text = "") Then Return False
        If (txtSrvStat.Text = "") Then Return False
        If (txtSrvPublic.Text = "") Then Return False
        If (txtSrvBase.Text = "") Then Return False
        If (txtSrvUsers.Text = "") Then Return False

        Return True

    End Function

    Private Sub SetDefaulsVal()
        If CheckPath.Checked Then
            txtSrvBase.Text = psm_Vars.psmSettings.ROOT_BASE_SERVER
            txtSrvStat.Text = psm_Vars.psmSettings.ROOT_STAT_SERVER
            txtSrvUsers.Text = psm_Vars.psmSettings.ROOT_USERS_SERVER
            txtSrvPublic.Text = psm_Vars.psmSettings.ROOT_PUBLIC_SERVER
        Else
            ' These relative placeholders are for display only; OK_Button_Click builds the stored
            ' paths from the root instead.
            txtSrvBase.Text = "..\" & "BASE"
            txtSrvStat.Text = "..\" & "STAT"
            txtSrvUsers.Text = "..\" & "USERS"
            txtSrvPublic.Text = "..\" & "PUBLIC"
        End If

    End Sub

    Private Sub AddSrvString_Click(sender As Object, e As EventArgs) Handles AddSrvString.Click
        If txtSrvProj.Text.Trim <> "" Then
            ' A duplicate root is skipped, and the file is rewritten only when a new root is
            ' actually added, with each entry followed by CRLF.
            If txtSrvProj.Items.IndexOf(txtSrvProj.Text) = -1 Then
                txtSrvProj.Items.Add(txtSrvProj.Text)
                Save_PathServers(sys_GetAppPathWork(True) & "\SETTINGS\psm_Servers.txt")
            End If
        End If
    End Sub

    Sub Save_PathServers(ByVal FileName As String)
        Try
            Dim stMat As String
            stMat = ""
            For ik As Integer = 0 To txtSrvProj.Items.Count - 1
                stMat = stMat & (txtSrvProj.Items.Item(ik) & vbCrLf)
            Next
            ' Code page 1251 must match the one used in Load_PathServers, or non-Latin folder
            ' names would read back garbled.
            System.IO.File.WriteAllText(FileName, stMat, System.Text.Encoding.GetEncoding(1251))

        Catch ex As Exception
        End Try
    End Sub

    Sub Load_PathServers(ByVal FileName As String)
        Try
            Dim tlMat() As String
            'Чтение списка серверов
            tlMat = System.IO.File.ReadAllLines(FileName, System.Text.Encoding.GetEncoding(1251))
            ' The list is cleared only after the file has been read, so a missing file leaves the
            ' existing items in place; blank lines, including the trailing one written by
            ' Save_PathServers, are dropped.
            txtSrvProj.Items.Clear()
            For ik As Integer = 0 To tlMat.Length - 1
                If tlMat(ik).Trim <> "" Then txtSrvProj.Items.Add(tlMat(ik))
            Next

        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
