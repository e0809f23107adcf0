' Lets the user pick one of two elevations, cH1 or cH2, and a marker type for it from the radio
' buttons in GH, and builds the chosen value in ReturnHPiket. Each elevation control's Tag holds
' its current type code. Piket_Select rebuilds the radio state from that code, and a type click
' writes the new code back into the Tag. IndicetePosLabel runs after each valid choice to refresh
' the preview text and ReturnHPiket from Hpiks. Hpiks is read as soon as Load selects cH1.
Imports System
Imports System.Windows.Forms
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system


Public Class FrmPikExComs
    ''' <summary>
    ''' Vertical marker positions, indexed by the numeric part of a type button's Tag, so valid
    ''' indices run from 0 to 6.
    ''' </summary>
    Private y() As Integer = {17, 53, 77, 101, 125, 137, 149}
    Public Post As Boolean
    Public DefaultCodeH(1) As String 'запоминаем заранее четко выбранные отметки с четежей
    Public Hpiks(3) As descrH 'значения этих отметок
    Public ReturnHPiket As descrH
    Private RetHTypePik1 As descrH
    Private RetHTypePik2 As descrH

    Private Sub FrmPikExComs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Captured once at load because ct_Click later overwrites the cH1 and cH2 tags, and the
        ' default highlight must stay tied to the original codes.
        DefaultCodeH(0) = CStr(cH1.Tag)
        DefaultCodeH(1) = CStr(cH2.Tag)
        Piket_Select(cH1)
    End Sub

    Private Sub cH1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cH1.Click, cH2.Click
        Piket_Select(sender)
    End Sub

    Private Sub ct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctUp.Click, ct_Btn.Click, ct_pol.Click, ct_pod.Click, ct_axe.Click
        bOk.Enabled = True
        Piket_ShowMarkerType(CType(sender, Control))
        ' The chosen type is stored in the Tag of whichever elevation is checked, so switching
        ' back to that elevation restores this type through Piket_Select.
        Dim c As Control = CType(IIf(cH1.Checked, cH1, cH2), Control)
        c.Tag = CType(sender, Control).Tag
        IndicetePosLabel(CStr(c.Tag))
    End Sub

    Private Sub bOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bOk.Click
        Post = True
    End Sub

    Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        Post = False
    End Sub

    ''' <summary>
    ''' выбираем какую из отметок проставлять - делаем доспустимыми типы 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub Piket_Select(ByVal sender As Object)
        bOk.Enabled = False
        Dim obj As Object = IIf(sender.Equals(cH1), cH1, cH2)
        Dim DefCodeH As Object = IIf(sender.Equals(cH1), DefaultCodeH(0), DefaultCodeH(1))
        bOk.Enabled = Piket_SetType(CStr(obj.Tag), CStr(DefCodeH))
    End Sub

    ''' <summary>
    ''' отметка типа
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Private Sub Piket_ShowMarkerType(ByVal obj As Control)
        mark.Visible = True
        Dim n As String = CStr(obj.Tag)
        ' A non-numeric tag keeps only the trimmed text before the first 'o'. For example, tag
        ' "3o" gives "3", and the marker moves to y(3) = 101.
        If Not IsNumeric(n) Then n = Trim(n.Split("o"c)(0))
        If IsNumeric(n) Then
            mark.Location = New Point(mark.Location.X, y(CInt(n)))
        End If
    End Sub

    ''' <summary>
    ''' Если тип не доступен - возвращаем False
    ''' </summary>
    ''' <param name="codeH"></param>
    ''' <param name="defcodeH"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Piket_SetType(ByVal codeH As String, ByVal defcodeH As String) As Boolean
        mark.Visible = False
        PostLabel.Visible = False
        ' Every control in GH is cast to RadioButton, so the group must hold only radio buttons.
        For i As Integer = 0 To GH.Controls.Count - 1
            Dim rb As RadioButton = CType(GH.Controls(i), RadioButton)
            rb.BackColor = SystemColors.ButtonFace
            rb.Checked = False
        Next
        ' Only the first type matching the default code is highlighted.
        For i As Integer = 0 To GH.Controls.Count - 1
            If UnionStr(defcodeH, CStr(GH.Controls(i).Tag)) Then
                GH.Controls(i).BackColor = Color.FromArgb(180, 255, 255, 128)
                Exit For
            End If
        Next
        Dim d As String
        For i As Integer = 0 To GH.Controls.Count - 1
            d = CStr(GH.Controls(i).Tag)
            ' The first enabled matching button wins and disabled matches are skipped. If none
            ' remain, the function returns False, which leaves OK disabled.
            If UnionStr(codeH, CStr(GH.Controls(i).Tag)) Then
                Dim rb As RadioButton = CType(GH.Controls(i), RadioButton)
                If rb.Enabled Then
                    rb.Checked = True
                    Piket_ShowMarkerType(GH.Controls(i))
                    IndicetePosLabel(CStr(GH.Controls(i).Tag))
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Private Function UnionStr(ByVal str1 As String, ByVal str2 As String) As Boolean
        ' Str_FindSubStr is tried in both directions, so the argument order does not matter.
        Return Str_FindSubStr(str1, str2, True, 0) Or Str_FindSubStr(str2, str1, True, 0)
    End Function

    ''' <summary>
    ''' поскольку типов отметок несколько назначаем заголовок к тексту для грамотной индикации
    ''' </summary>
    ''' <param name="CodeH"></param>
    ''' <remarks></remarks>
    Private Sub IndicetePosLabel(ByVal CodeH As String)
        PostLabel.Visible = True
        Dim s_type As String = SetPiketHByCode(CodeH)
        ' For ct_Btn, an elevation whose type contains "лот" replaces the code-derived type with
        ' "лот.".
        If cH1.Checked And ct_Btn.Checked Then s_type = CStr(IIf(Str_FindSubStr(Hpiks(0).type, "лот", True, 0), "лот.", s_type))
        If cH2.Checked And ct_Btn.Checked Then s_type = CStr(IIf(Str_FindSubStr(Hpiks(1).type, "лот", True, 0), "лот.", s_type))
        PostLabel.Text = "Будет принята отметка: " & GetSelectionH() & " " & s_type
        ' Hpiks(0) pairs with cH1 and Hpiks(1) with cH2. If neither is checked, ReturnHPiket keeps
        ' its previous value.
        If cH1.Checked Then ReturnHPiket = New descrH(Hpiks(0).H, s_type)
        If cH2.Checked Then ReturnHPiket = New descrH(Hpiks(1).H, s_type)
    End Sub

    Private Function GetSelectionH() As String
        If cH1.Checked Then Return Hpiks(0).FH(False, "000.00")
        If cH2.Checked Then Return Hpiks(1).FH(False, "000.00")
        ' Returned only when neither elevation is checked.
        Return "000.00"
    End Function
End Class
