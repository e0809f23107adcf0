' Lets the user pick a set of types with six checkboxes, stored in settings as a
' semicolon-separated list of checkbox tags or the single value "Все". Load restores the
' checkboxes from that list. The all-types box disables and checks the five specific boxes. The
' specific boxes keep the confirm button enabled only while at least one is checked. Clicking the
' button writes the list back to settings, saves and closes the form.
Imports obmevel.psm_knl.psm_Global

Public Class FrmFilterClass
    ''' <summary>
    ''' Index 0 is the all-types box and indexes 1 to 5 are the specific ones; every loop below
    ''' relies on this order.
    ''' </summary>
    Dim opt() As CheckBox
    Private Sub FrmFilterClass_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        opt = {optAll, optPnt, optCir, optElp, optArc, optPL}

        ' A missing setting is treated as all types selected.
        If psm_Vars.psmSettings.wsacadTypes Is Nothing Then psm_Vars.psmSettings.wsacadTypes = "Все"

        Dim comma As String() = psm_Vars.psmSettings.wsacadTypes.Split(";"c)

        Try
            If comma.Length > 0 Then
                For i = 0 To comma.Length - 1
                    ' A match on the all-types box ends the loop, because its CheckedChanged
                    ' handler then checks and disables the other boxes.
                    If opt(0).Tag = comma(i) Then
                        opt(0).Checked = True
                        Exit For
                    End If
                    If opt(1).Tag = comma(i) Then opt(1).Checked = True
                    If opt(2).Tag = comma(i) Then opt(2).Checked = True
                    If opt(3).Tag = comma(i) Then opt(3).Checked = True
                    If opt(4).Tag = comma(i) Then opt(4).Checked = True
                    If opt(5).Tag = comma(i) Then opt(5).Checked = True
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub optAll_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optAll.CheckedChanged
        Dim val As Boolean = CType(sender, CheckBox).Checked
        For i = 1 To opt.Length - 1
            opt(i).Enabled = Not val
            ' Boxes are forced checked while disabled and keep that state when re-enabled.
            If opt(i).Enabled = False Then opt(i).Checked = True
        Next
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim res As String = ""
        Dim sep As String = ";"
        If opt(0).Checked Then
            Button1.Enabled = True
            res = "Все"
        Else
            For i = 1 To opt.Length - 1
                If opt(i).Checked Then res &= (opt(i).Tag & sep)
            Next
            ' Drops the trailing separator, so "a;b;" becomes "a;b".
            If res.Length > 0 Then res = Mid(res, 1, res.Length - 1)
        End If
        psm_Vars.psmSettings.wsacadTypes = res
        psm_Vars.psmSettings.Save()
        Close()
    End Sub

    Private Sub opt_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optCir.CheckedChanged,
        optElp.CheckedChanged, optPL.CheckedChanged, optPnt.CheckedChanged, optArc.CheckedChanged
        Dim val As Integer = 0
        For i = 1 To opt.Length - 1
            If opt(i).Checked Then val += 1
        Next
        Button1.Enabled = (val > 0)
    End Sub

End Class
