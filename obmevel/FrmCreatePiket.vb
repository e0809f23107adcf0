' A form that collects two heights and a rotation value for the point CurrentPik and hands them to
' ObjAcCmd.COMM_PIKET_ADD_MODEL. Each text change passes the box text and its matching field to
' StdVal_SetHval. The height edits also decide whether Button1 is enabled. The Up and Down arrows
' step a height by 1, or by 0.01 while Shift is held. Enter or Button1 runs PostOK, which chooses
' a point collection from the RedZem option, submits the values and closes the form.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global

Public Class FrmCreatePiket

    ''' <summary>
    ''' Set on Shift KeyDown and cleared on KeyUp in either height box; inc_val reads it to pick the
    ''' step size.
    ''' </summary>
    Dim SHIFT_OK As Boolean = False
    Dim h1, h2, rot As Double
    ''' <summary>
    ''' Never assigned in this form; PostOK forwards it unchanged.
    ''' </summary>
    Public CurrentPik As psm_Kernel.piket
    ''' <summary>
    ''' Set by the option CheckedChanged events; PostOK reads RedZem.Checked directly instead of
    ''' this field.
    ''' </summary>
    Public RedUserSelect As Boolean
    ''' <summary>
    ''' Becomes True only when the form is closed through Button2.
    ''' </summary>
    Public ResetInput As Boolean = False
    Private Sub FrmCreatePiket_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        txtH1.Focus()

        def_select_val(txtH1)
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        PostOK()
    End Sub

    Private Sub txtH1_GotFocus(sender As Object, e As EventArgs) Handles txtH1.GotFocus
        def_select_val(sender)
    End Sub
    Private Sub txtH2_GotFocus(sender As Object, e As EventArgs) Handles txtH2.GotFocus
        def_select_val(sender)
    End Sub
    ''' <summary>
    ''' The comma becomes a dot before IsNumeric is checked. For example, "012.50" stepped up gives
    ''' "013.50", or "012.51" with Shift held. Text that is not numeric is left as it is, and any
    ''' exception is swallowed.
    ''' </summary>
    Private Sub inc_val(ByRef sender As Object, ByVal vector As Integer)
        Try
            Dim Val As String
            Dim dVal As Double

            Dim txt As TextBox
            txt = CType(sender, TextBox)
            Val = txt.Text.Replace(",", ".")
            If IsNumeric(Val) Then
                dVal = CDbl(Val)

                If SHIFT_OK = True Then
                    dVal += (vector / 100)
                Else
                    dVal += vector
                End If
                txt.Text = Format(dVal, "000.00")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' SuppressKeyPress stops the matching KeyPress from firing, so one Enter press runs PostOK
    ''' only once. Enter does nothing while Button1 is disabled.
    ''' </summary>
    Private Sub txtH_KeyDown(sender As Object, e As KeyEventArgs) Handles txtH2.KeyDown, txtH1.KeyDown
        If e.KeyCode = Keys.ShiftKey Then SHIFT_OK = True
        If e.KeyCode = Keys.Up Then inc_val(sender, 1)
        If e.KeyCode = Keys.Down Then inc_val(sender, -1)
        If e.KeyCode = Keys.Return And Button1.Enabled = True Then
            e.SuppressKeyPress = True
            PostOK()
        End If
    End Sub
    Private Sub txtH_KeyUp(sender As Object, e As KeyEventArgs) Handles txtH2.KeyUp, txtH1.KeyUp
        If e.KeyCode = Keys.ShiftKey Then SHIFT_OK = False
    End Sub

    ''' <summary>
    ''' Catches a carriage return that reaches KeyPress, again only while Button1 is enabled.
    ''' </summary>
    Private Sub txtH_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtH1.KeyPress, txtH2.KeyPress

        If Button1.Enabled = True And e.KeyChar = ChrW(13) Then
            PostOK()
        End If
    End Sub

    ''' <summary>
    ''' The colour follows the button state, not the box's own text. A valid txtH2 can still turn
    ''' pink while h1 is unset.
    ''' </summary>
    Private Sub IndicateError(ByVal txt As TextBox)
        If Not Me.Button1.Enabled Then
            txt.BackColor = Color.LightPink
        Else
            txt.BackColor = Color.White
        End If
    End Sub
    Private Sub txtH1_TextChanged(sender As Object, e As EventArgs) Handles txtH1.TextChanged
        Dim err As Boolean = StdVal_SetHval(txtH1.Text, h1, False, False)
        ' The button needs a True result from the parse call, a value above BAD_VAL and non-blank
        ' text; the second height may stay unset, but an edit of it keeps the first one checked.
        Me.Button1.Enabled = (h1 > psmSettings.BAD_VAL) And (Trim(txtH1.Text) <> "") And err
        IndicateError(sender)
    End Sub
    Private Sub txtH2_TextChanged(sender As Object, e As EventArgs) Handles txtH2.TextChanged
        Dim err As Boolean = StdVal_SetHval(txtH2.Text, h2, False, False)
        Me.Button1.Enabled = (h2 > psmSettings.BAD_VAL) And (Trim(txtH2.Text) <> "") And err And (h1 > psmSettings.BAD_VAL)
        IndicateError(sender)
    End Sub
    ''' <summary>
    ''' The parse result is ignored, so rot never affects Button1. It is passed True as the fourth
    ''' argument, unlike the two heights.
    ''' </summary>
    Private Sub txtRot_TextChanged(sender As Object, e As EventArgs) Handles txtRot.TextChanged
        StdVal_SetHval(txtRot.Text, rot, False, True)
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ResetInput = True
        Me.Close()
    End Sub
    Private Sub BlkZem_CheckedChanged(sender As Object, e As EventArgs) Handles BlkZem.CheckedChanged
        RedUserSelect = False
    End Sub
    Private Sub RedZem_CheckedChanged(sender As Object, e As EventArgs) Handles RedZem.CheckedChanged
        RedUserSelect = True
    End Sub
    ''' <summary>
    ''' If the chosen collection is Nothing, a message is shown and the form closes without adding
    ''' anything.
    ''' </summary>
    Private Sub PostOK()
        Dim Piketi As psm_Kernel.arrPikets = Nothing
        'определяем набор точек:
        If RedZem.Checked = True Then
            Piketi = psm_Vars.RedPiketsAll
        Else
            Piketi = psm_Vars.mggtPiketsAll
        End If
        If Piketi Is Nothing Then
            psm_Msg_Box("Ошибка 57: Объект коллекции отметок не определен.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Me.Close()
            Exit Sub
        End If
        ObjAcCmd.COMM_PIKET_ADD_MODEL(Piketi, CurrentPik, h1, h2, RedZem.Checked, rot)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Selects the two characters after the first dot, so "012.50" selects "50". Text with no dot
    ''' leaves the selection unchanged.
    ''' </summary>
    Private Sub def_select_val(ByRef sender As Object)
        Dim str_sender As String
        Dim box_sender As TextBox
        Dim i As Integer
        Try
            box_sender = CType(sender, TextBox)
            str_sender = box_sender.Text

            For i = 0 To str_sender.Length - 1
                If str_sender.Chars(i) = "." Then
                    box_sender.Select(i + 1, 2)
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writing BAD_VAL into a box raises its TextChanged handler, which re-checks Button1 and the
    ''' box colour.
    ''' </summary>
    Private Sub FrmCreatePiket_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated
        Try
            If txtH1.Text = "нет" Then
                txtH1.Text = psmSettings.BAD_VAL.ToString
            End If
            If txtH2.Text = "нет" Then
                txtH2.Text = psmSettings.BAD_VAL.ToString
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
