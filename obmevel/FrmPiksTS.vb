' Dialog for assigning layers to five shape kinds (point, circle, ellipse, arc, polyline) and
' saving the result in psmSettings. Load copies each kind's semicolon-joined layer list into Fld
' and fills SLOYS from wsPikets. Choosing a TYPES entry checks that kind's layers. Each check
' change starts Timer1, whose tick rebuilds Fld for the selected kind. OK writes Fld back and
' saves.
Imports obmevel.psm_knl.psm_Global.psm_Vars
Public Class FrmPiksTS
    ''' <summary>
    ''' Per-kind layer lists, indexed by TYPES.SelectedIndex in the order Point, Circle, Ellipce,
    ''' Arc, Poly.
    ''' </summary>
    Dim Fld() As String = Nothing
    Dim _NotLoad As String = Nothing
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        psmSettings.SL_Point = Fld(0)
        psmSettings.SL_Circle = Fld(1)
        psmSettings.SL_Ellipce = Fld(2)
        psmSettings.SL_Arc = Fld(3)
        psmSettings.SL_Poly = Fld(4)
        ' _NotLoad stays Nothing unless Ch_ignore's CheckedChanged ran, so the stored value is
        ' kept otherwise.
        If _NotLoad IsNot Nothing Then psmSettings.NO_COLNLOR_SLOY = _NotLoad

        psmSettings.Save()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FrmPiksTS_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim Fld = {psmSettings.SL_Point, psmSettings.SL_Circle, psmSettings.SL_Ellipce, psmSettings.SL_Arc, psmSettings.SL_Poly}
        ' Setting Checked raises CheckedChanged only when the value changes, which is what fills
        ' _NotLoad here.
        Me.Ch_ignore.Checked = psmSettings.NO_COLNLOR_SLOY = "Да"
        Me.Fld = Fld

        SLOYS.Items.Clear()
        Try
            Dim Splter() = psmSettings.wsPikets.Split(";")
            For i As Integer = 0 To Splter.Length - 1
                SLOYS.Items.Add(Splter(i))
            Next
        Catch ex As Exception
        End Try

    End Sub

    Private Sub TYPES_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TYPES.SelectedIndexChanged


        ' Layer editing stays disabled until a kind is chosen, since Fld needs a valid index.
        SLOYS.Enabled = True
        CheckBox1.Enabled = True

        ' Clearing every check first keeps layers of the previously chosen kind from showing.
        For i As Integer = 0 To SLOYS.Items.Count - 1
            Me.SLOYS.SetItemChecked(i, False)
        Next
        Try
            Dim indx = TYPES.SelectedIndex

            Dim Splter() = Fld(indx).Split(";")
            For i As Integer = 0 To SLOYS.Items.Count - 1
                For ii As Integer = 0 To Splter.Length - 1
                    If Me.SLOYS.Items(i) = Splter(ii) Then
                        Me.SLOYS.SetItemChecked(i, True)
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub


    Private Sub SLOYS_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles SLOYS.ItemCheck
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' ItemCheck fires before CheckedItems changes, so the rebuild waits for this tick. Checked "A"
    ''' and "B" give "A;B;".
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        Try
            Dim Wsl As String = ""

            Dim indx = TYPES.SelectedIndex

            Fld(indx) = ""

            For i As Integer = 0 To SLOYS.CheckedItems.Count - 1
                Fld(indx) &= SLOYS.CheckedItems(i) & ";"

            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged


        ' Each SetItemChecked raises ItemCheck, so the selected kind's list is rebuilt afterwards.
        For i As Integer = 0 To SLOYS.Items.Count - 1
            Me.SLOYS.SetItemChecked(i, CType(sender, CheckBox).Checked)
        Next

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles Ch_ignore.CheckedChanged
        If Ch_ignore.Checked Then
            _NotLoad = "Да"
        Else
            _NotLoad = "Нет"
        End If
    End Sub
End Class
