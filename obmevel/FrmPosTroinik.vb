' Dialog for choosing a placement variant. The constructor copies the designer-filled variant list
' into buf, each radio button's Tag refilters the list from that copy, and selecting an entry
' shows its picture and enables the matching options. The caller reads ByOK and SetPos after the
' form closes.
Imports System.Linq
Imports psm_atm.psm_sys

Public Class FrmPosTroinik
    ''' <summary>
    ''' True only when the form is closed through bOK; the other button sets it False.
    ''' </summary>
    Public ByOK As Boolean
    Public SetPos As Integer


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ByOK = False
        Me.Close()
    End Sub

    Private Sub bOK_Click(sender As Object, e As EventArgs) Handles bOK.Click
        ByOK = True
        Me.Close()
    End Sub

    Private Sub Select_mode_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
        bOK.Enabled = True
        Dim mode As String = CType(sender, RadioButton).Tag
        ' SetPos holds the Tag of the last checked radio button, so Tag "3" gives 3.
        SetPos = CInt(mode)
        List_update(mode)
    End Sub

    Private buf() As Object

    Public Sub List_update(ByVal mode As String)
        ' Обновляем список подходящих вариантов размещения
        ListVariants.Items.Clear()
        Dim i As Integer
        ' Mode "1" keeps indices 0–1, mode "2" keeps 0–5, and any mode above 2 keeps index 7
        ' onward, so none of these modes shows index 6.
        For i = 0 To buf.Length - 1

            If mode = "1" Then
                If i < 2 Then ListVariants.Items.Add(buf(i))
            End If

            If mode = "2" Then
                ListVariants.Items.Add(buf(i))
                If i = 5 Then Exit For
            End If

            If CDbl(mode) > 2 Then
                If i > 6 Then ListVariants.Items.Add(buf(i))
            End If

        Next
    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListVariants.SelectedIndexChanged
        Try
            Dim str As String = ListVariants.Items(ListVariants.SelectedIndex).ToString
            ' The number before the first dot, minus one, indexes the image list, so an entry "3.
            ' ..." shows image 2 and enables cbZagl.
            Dim buf As Integer = CInt(str.Split(CChar("."))(0)) - 1
            Montazh_Image.Image = Variants_Montazh.Images.Item(buf)
            ' Проверяем наличие крана - если кран есть - выбираем его обработку
            Dim fkran As Boolean = Str_FindSubStr(str, "кран", True, 0)
            cbKran.Enabled = fkran
            cbZagl.Enabled = (buf = 2)
        Catch ex As Exception

        End Try
    End Sub


    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        ReDim buf(ListVariants.Items.Count - 1)
        ListVariants.Items.CopyTo(buf, 0)

    End Sub
End Class
