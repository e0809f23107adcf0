' Edits the archive settings of route (Trassa) objects, stored as a dash-separated text
' "mode-interval-0" in Arch_Settings. On load the active route's string is parsed into the check
' box, the option buttons and the interval box. Saving rebuilds the string from those controls and
' writes it either to the active route only or to every route in PrTrasses, calling
' SaveLocal_MainData on each. Mode 0 means no archiving, 3 means by event and 1 means by interval.
Option Strict On
Imports obmevel.psm_knl

Public Class FrmArchSett

    Private Sub FrmArchSett_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Arch_Load_Param_From_ActiveTrassa()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call arch_Set_all_profil()
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call Arch_Post(psm_Global.psm_Vars.ActiveTrassa)
        Me.Close()
    End Sub
    '==========================================
    Private Sub arch_Set_all_profil()
        Dim i As Integer
        With psm_Global.psm_Vars.PrTrasses
            For i = 0 To .Count - 1
                ' Each route gets the same string, since the controls are read again on every
                ' call.
                Call Arch_Post(.Item(i))
            Next
        End With
    End Sub
    Private Sub Arch_Post(ByRef trs As psm_Kernel.Trassa)
        With trs
            .Arch_Settings = InrefaceDataToStringArchParam()
            .SaveLocal_MainData()
        End With
    End Sub
    Private Function InrefaceDataToStringArchParam() As String
        Dim r1 As Integer = 0
        Dim r2 As Integer
        Dim r3 As Integer = 0
        r2 = 0
        ' With the no-archive box checked every field stays 0, giving "0-0-0"; otherwise an
        ' unchecked event option yields mode 1. Non-numeric interval text is swallowed and leaves
        ' 0, so event mode with "abc" gives "3-0-0".
        If ChNotArch.Checked = False Then
            If Opt_Event.Checked = True Then
                r1 = 3
            Else
                r1 = 1
            End If
            Try
                r3 = CInt(txtInterval.Text)
            Catch ex As Exception
            End Try
        End If
        Return (r1).ToString() & "-" & (r3).ToString() & "-" & (r2).ToString()
    End Function
    Private Sub Arch_Load_Param_From_ActiveTrassa()
        With psm_Global.psm_Vars.ActiveTrassa
            ' The empty default is written back to the route, so it parses as mode 0 (off).
            If .Arch_Settings = "" Then
                .Arch_Settings = "0-0"
            End If
            ' A non-numeric mode, or a string with no interval part, throws and is ignored,
            ' keeping whatever controls were already set.
            Try
                Dim par() As String = .Arch_Settings.Split("-"c)
                Dim archMode As Integer = CInt(par(0))
                Me.ChNotArch.Checked = (archMode = 0)
                ' Set directly because CheckedChanged fires only when Checked actually changes
                ' value.
                Me.GroupBox1.Enabled = Not Me.ChNotArch.Checked
                If Me.GroupBox1.Enabled = False Then
                    Me.Opt_Event.Checked = False
                    Me.Opt_Interval.Checked = False
                Else
                    Me.Opt_Event.Checked = (archMode = 3)
                    Me.Opt_Interval.Checked = (archMode = 1)
                    Me.txtInterval.Text = par(1)
                End If
            Catch ex As Exception

            End Try
        End With
    End Sub

    Private Sub ChNotArch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChNotArch.CheckedChanged
        Me.GroupBox1.Enabled = Not Me.ChNotArch.Checked
    End Sub

    Private Sub txtInterval_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtInterval.KeyDown

    End Sub

    Private Sub txtInterval_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInterval.TextChanged
        Try
            ' Values above 480, empty text or non-integers reset the box to 1; that assignment
            ' raises TextChanged again, which then sees 1 and stops.
            If CInt(Me.txtInterval.Text) > 480 Then Me.txtInterval.Text = CStr(1)
        Catch ex As Exception
            Me.txtInterval.Text = CStr(1)
        End Try
    End Sub
End Class
