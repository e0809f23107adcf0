' A form for editing construction sections grouped by group: it shows groups in LG and the
' sections of the chosen group in LU, shows the chosen section's trench and pavement values in
' text boxes, and writes edits back into that section's pos_Data before saving through its
' MyTrass. Choosing a group reloads LU through ObjAcCmd_Panel_POS and selects the first section,
' which fills the fields; ActiveUch and SelIndexLast carry that selection to the Apply, rename,
' reorder and width handlers. NotChange keeps programmatic writes to txtposW from being treated as
' typing. Drawing commands hide the form while they run. A list of materials is read from and
' written to a text file under the settings' server root.
Imports System.Windows
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global.psm_Vars

Public Class Frm_POS_Piktes


#Region "Переменные уровня формы"
    ''' <summary>
    ''' Mirror of the cmbZamMater items; the duplicate check and the file save both use this list,
    ''' not the combo box.
    ''' </summary>
    Dim PosMaters As List(Of String)

    ''' <summary>
    ''' Position in LU of the last chosen section that has a tag; it stays -1 until one is chosen,
    ''' and then LU.Items(-1) throws inside the reorder handlers and the error is swallowed.
    ''' </summary>
    Dim SelIndexLast As Integer = -1
    ''' <summary>
    ''' The section that Apply and the live width edit write into; it stays Nothing until a tagged
    ''' item is chosen.
    ''' </summary>
    Private ActiveUch As pos_Data

    ''' <summary>
    ''' Item text captured in BeforeLabelEdit so that AfterLabelEdit can tell a real rename from an
    ''' unchanged label.
    ''' </summary>
    Dim GetOldName As String
    ''' <summary>
    ''' When True, txtposW_TextChanged does nothing. It is set before the box is filled in code and
    ''' on LostFocus, and cleared on GotFocus, so only typing by the user saves widths and redraws
    ''' the region.
    ''' </summary>
    Private NotChange As Boolean = False
    ''' <summary>
    ''' Set from outside the form; the next Activated event then reinitializes and reloads the
    ''' project once.
    ''' </summary>
    Public UpdateActive As Boolean = False
#End Region
    ''' <summary>
    ''' Lists the sections of the chosen group in LU.
    ''' </summary>
    Private Sub LG_SelectedIndexChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles LG.SelectedIndexChanged

        Dim Viewer As ListView = DirectCast(sender, ListView)
        Try
            If Viewer.SelectedItems.Count > 0 Then

                'выбранная группа
                Dim ReturnGrName As String
                ReturnGrName = Viewer.SelectedItems(0).Text

                ObjAcCmd_Panel_POS.COMM_POS_LOAD_UCHASTOK(LU, ReturnGrName)

                ' Selecting item 0 raises LU.SelectedIndexChanged, so the first section's data
                ' appears without a click; a group with no sections leaves the fields as they
                ' were.
                If LU.Items.Count > 0 Then

                    '09.07.2013
                    LU.Items(0).Selected = True

                End If

            End If
        Catch ex As Exception
            psm_Msg_Box("Ошибка:" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Copies the chosen section into the fields. The label is reset first, so it carries no
    ''' section name when nothing tagged is chosen.
    ''' </summary>
    Private Sub LU_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LU.SelectedIndexChanged

        Dim ListU As ListView = DirectCast(sender, ListView)
        Try
            Label2.Text = "Данные участка"

            If ListU.SelectedItems.Count > 0 Then

                Dim _Item As ListViewItem
                _Item = ListU.SelectedItems(0)

                'Выбранный участок
                Dim SelectedTag As Object
                SelectedTag = _Item.Tag

                If SelectedTag IsNot Nothing Then

                    '=========================
                    ActiveUch = CType(SelectedTag, pos_Data)
                    SelIndexLast = LU.Items.IndexOf(ListU.SelectedItems(0))

                    With CType(SelectedTag, pos_Data)

                        txtposLen.Text = .posLength.ToString

                        isposKotlovan.Checked = .Transhea.IsKotlovan
                        isposOtkos.Checked = .Transhea.IsOtkos

                        txtposH.Text = .Transhea.posHeight

                        ' The box shows the total width as the sum of the two halves, which Apply
                        ' and SetWW_From_text split back in two; posW1 0.6 and posW2 0.6 display
                        ' as "1.2".
                        Dim W As Double = .Transhea.posW1 + .Transhea.posW2

                        '11.05.2015
                        Dim ZNET As String

                        ZNET = Format(W, "#0.0")

                        ' Must be set before txtposW.Text changes, or the TextChanged handler
                        ' would save the widths again and redraw the region.
                        NotChange = True

                        txtposW.Text = ZNET

                        txtposWniz.Text = .Transhea.posWniz

                        txtposZaraza.Text = .Transhea.Zaraza

                        '-------------------------------------------------

                        '2) размеры покрытий для демонтажа работ
                        'размеры уншт + колич.

                        Dim V_TR As String
                        Dim V_MAG As String
                        Dim V_VP As String

                        ' The bracketed part shows the area to two decimals next to the R5 value,
                        ' so 12.34 displays as "12.50 (12.34)".
                        V_MAG = " (" & Math.Round(.Pokrytia1.Magistr, 2) & ")"
                        V_VP = " (" & Math.Round(.Pokrytia1.vProezd, 2) & ")"
                        V_TR = " (" & Math.Round(.Pokrytia1.Trotuar, 2) & ")"

                        'Покрытие, которое демонтируется
                        txtRazbor_MAG.Text = Format(R5(.Pokrytia1.Magistr), "##0.00") & V_MAG
                        txtRazbor_VP.Text = Format(R5(.Pokrytia1.vProezd), "##0.00") & V_VP
                        txtRazbor_TR.Text = Format(R5(.Pokrytia1.Trotuar), "##0.00") & V_TR

                        'Покрытие, которое восстанавливается
                        txtVost_MAG.Text = Format(.Pokrytia2.Magistr, "##0.00")
                        txtVost_VP.Text = Format(.Pokrytia2.vProezd, "##0.00")
                        txtVost_TR.Text = Format(.Pokrytia2.Trotuar, "##0.00")

                        Dim H As String
                        H = " [выбран участок " & .posName & " группы " & .MyTrass.GrName & " ]"
                        Label2.Text = "Данные участка " & H
                    End With

                End If

            End If

        Catch ex As Exception
            psm_Msg_Box("Ошибка №42" & vbNewLine & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Rounds to the nearest 0.5, because val*10/5 equals val*2. For 3.7: 37/5 = 7.4, rounds to 7,
    ''' times 5 is 35, over 10 gives 3.5. Math.Round rounds halves to even by default, so 1.25 gives
    ''' 2.5, then 2, then 1.0.
    ''' </summary>
    Public Function R5(ByVal val As Double) As Double
        Dim tmp1 As Double = val * 10
        tmp1 = Math.Round(tmp1 / 5)
        tmp1 = tmp1 * 5
        Return tmp1 / 10

    End Function
    ''' <summary>
    ''' Saves the segments of the trassa that belongs to the Communic shown in the property grid. A
    ''' SelectedObject of another type makes DirectCast throw, and this handler has no Try.
    ''' </summary>
    Private Sub pData_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)

        Dim P As PropertyGrid
        P = DirectCast(s, PropertyGrid)

        Dim c As Communic

        c = DirectCast(P.SelectedObject, Communic)

        c.MyTrassa.SaveLocal_Data_Segments(False, False)

    End Sub
    ''' <summary>
    ''' Runs the import command and shows any error in a message box.
    ''' </summary>
    Private Sub bImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bImport.Click
        Try
            ObjAcCmd_Panel_POS.COMM_POS_IMPORT()
        Catch ex As Exception
            psm_Msg_Box("Ошибка:" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Moves the chosen section up one place. Its IndexToList goes down by one and the item just
    ''' above it in LU goes up by one, each saved through its MyTrass. Any error, such as having no
    ''' selection, is swallowed.
    ''' </summary>
    Private Sub btnUP_Click(sender As Object, e As EventArgs) Handles btnUP.Click
        '_Up_
        Dim uch1 As pos_Data
        Dim uchN As pos_Data

        Try
            uch1 = CType(LU.Items(SelIndexLast).Tag, pos_Data)
            If uch1.IndexToList > 0 Then

                uch1.IndexToList -= 1
                uch1.MyTrass.SaveLocal_MainData()

                uchN = CType(LU.Items(SelIndexLast - 1).Tag, pos_Data)
                uchN.IndexToList += 1

                uchN.MyTrass.SaveLocal_MainData()

                ' Reloading shows the new order. SelIndexLast then takes the section's new index,
                ' so repeated clicks keep moving the same section.
                ObjAcCmd_Panel_POS.COMM_POS_LOAD_UCHASTOK(LU, uch1.MyTrass.GrName)

                '09.07.2013
                SelIndexLast = uch1.IndexToList

            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub BtnDw_Click(sender As Object, e As EventArgs) Handles BtnDw.Click
        '_Down_
        Dim uch1 As pos_Data
        Dim uchN As pos_Data

        Try

            uch1 = CType(LU.Items(SelIndexLast).Tag, pos_Data)
            ' The last position allowed is LU.Items.Count - 1; otherwise this mirrors btnUP with
            ' the item below.
            If uch1.IndexToList < LU.Items.Count - 1 Then

                uch1.IndexToList += 1
                uch1.MyTrass.SaveLocal_MainData()

                uchN = CType(LU.Items(SelIndexLast + 1).Tag, pos_Data)
                uchN.IndexToList -= 1

                uchN.MyTrass.SaveLocal_MainData()

                ObjAcCmd_Panel_POS.COMM_POS_LOAD_UCHASTOK(LU, uch1.MyTrass.GrName)
                '09.07.2013
                SelIndexLast = uch1.IndexToList

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A rename is kept only when the new label is not blank and differs from GetOldName, ignoring
    ''' case and outer spaces. In every other case CancelEdit puts the old text back.
    ''' </summary>
    Private Sub LU_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles LU.AfterLabelEdit

        Dim Viewer As ListView = DirectCast(sender, ListView)

        Try

            Dim _Item As ListViewItem
            _Item = Viewer.Items(e.Item)

            Dim c As pos_Data
            c = DirectCast(_Item.Tag, pos_Data)

            If c IsNot Nothing Then

                If c.MyTrass IsNot Nothing Then
                    If (e.Label.ToUpper.Trim <> "") And (e.Label.ToUpper.Trim <> GetOldName.ToUpper.Trim) Then
                        c.posName = e.Label
                        ' The renamed section is made the trass's posData before
                        ' SaveLocal_MainData is called.
                        c.MyTrass.posData = c
                        c.MyTrass.SaveLocal_MainData()
                    Else
                        e.CancelEdit = True
                    End If

                Else
                    e.CancelEdit = True
                End If
            Else
                e.CancelEdit = True
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub LU_BeforeLabelEdit(sender As Object, e As LabelEditEventArgs) Handles LU.BeforeLabelEdit

        Try
            Dim Viewer As ListView = DirectCast(sender, ListView)
            Dim _Item As ListViewItem
            _Item = Viewer.Items(e.Item)
            GetOldName = _Item.Text
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' F2 starts label editing on the chosen item, which leads into the BeforeLabelEdit and
    ''' AfterLabelEdit handlers.
    ''' </summary>
    Private Sub LU_KeyUp(sender As Object, e As KeyEventArgs) Handles LU.KeyUp
        If e.KeyCode = Keys.F2 AndAlso CType(sender, ListView).SelectedItems.Count > 0 Then
            CType(sender, ListView).SelectedItems(0).BeginEdit()
        End If
    End Sub
    ''' <summary>
    ''' Apply: writes every field into ActiveUch.Transhea, then saves through MyTrass.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Применить
        If ActiveUch Is Nothing Then Exit Sub

        With ActiveUch
            .Transhea.IsKotlovan = isposKotlovan.Checked
            .Transhea.IsOtkos = isposOtkos.Checked
            .Transhea.posHeight = SetFloat(txtposH.Text)
            Try

                Dim ValTxt As String
                ' A single number is split evenly between the halves. Otherwise the text is read
                ' as "a b" and each part is halved, so "1.0 1.4" gives posW1 0.5 and posW2 0.7.
                ' With only one part, Arr(1) throws, the widths stay as they were, and the
                ' remaining fields are still applied.
                ValTxt = txtposW.Text.Replace(",", ".")
                If IsNumeric(ValTxt) Then

                    .Transhea.posW1 = SetFloat(ValTxt) / 2
                    .Transhea.posW2 = SetFloat(ValTxt) / 2
                Else
                    Dim Arr As String() = txtposW.Text.Split(" "c)
                    .Transhea.posW1 = SetFloat(Arr(0)) / 2
                    .Transhea.posW2 = SetFloat(Arr(1)) / 2
                End If
            Catch ex As Exception

            End Try

            .Transhea.posWniz = SetFloat(txtposWniz.Text)
            .Transhea.Zaraza = SetFloat(txtposZaraza.Text)
            .MyTrass.SaveLocal_MainData()
        End With

    End Sub
    ''' <summary>
    ''' Commas become dots before CDbl. On failure the user sees a message and 0 is returned, so a
    ''' bad entry is stored as 0.
    ''' </summary>
    Private Function SetFloat(ByVal s As String) As Double
        Try
            SetFloat = CDbl(s.Replace(",", ".").Trim())
        Catch ex As Exception
            psm_Msg_Box("Неверно введено числовое значение.")
            SetFloat = 0
        End Try

    End Function
    ''' <summary>
    ''' Typing in the width box from here on is treated as a user edit.
    ''' </summary>
    Private Sub txtposW_GotFocus(sender As Object, e As EventArgs) Handles txtposW.GotFocus
        NotChange = False
    End Sub
    Private Sub txtposW_LostFocus(sender As Object, e As EventArgs) Handles txtposW.LostFocus
        NotChange = True
    End Sub
    ''' <summary>
    ''' Live edit: only a plain number is applied as the user types. The widths are saved, then the
    ''' region is rebuilt from the trass's posData halves; errors from the rebuild are ignored.
    ''' </summary>
    Private Sub txtposW_TextChanged(sender As Object, e As EventArgs) Handles txtposW.TextChanged

        If NotChange Then Exit Sub

        Dim T As TextBox = CType(sender, TextBox)
        Dim txtOne As String = T.Text

        If IsNumeric(txtOne) AndAlso ActiveUch IsNot Nothing Then

            SetWW_From_text(txtOne)

            Dim T1 As pos_Transhea = ActiveUch.MyTrass.posData.Transhea

            Try
                ObjAcCmd_Panel_POS.COMM_POS_CREATE_REGION_W(T1.posW1, T1.posW2, ActiveUch.MyTrass)
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Same parsing as Apply, but it writes into ActiveUch.MyTrass.posData.Transhea. In the
    ''' two-part form each half changes only if its part is numeric, so "1.2 x" sets only posW1, to
    ''' 0.6.
    ''' </summary>
    Sub SetWW_From_text(_text As String)

        With ActiveUch

            Dim tmp1 As String
            tmp1 = _text.Trim

            If IsNumeric(tmp1) Then

                Dim D As Double = CDbl(tmp1)

                .MyTrass.posData.Transhea.posW1 = D / 2
                .MyTrass.posData.Transhea.posW2 = D / 2
                .MyTrass.SaveLocal_MainData()
            Else

                Try
                    Dim Arr As String() = tmp1.Split(" "c)

                    If IsNumeric(Arr(0).Trim.Replace(",", ".")) Then
                        .MyTrass.posData.Transhea.posW1 = SetFloat(Arr(0)) / 2
                    End If

                    If IsNumeric(Arr(1).Trim.Replace(",", ".")) Then
                        .MyTrass.posData.Transhea.posW2 = SetFloat(Arr(1)) / 2
                    End If
                    .MyTrass.SaveLocal_MainData()

                Catch ex As Exception

                End Try


            End If
        End With
    End Sub
    ''' <summary>
    ''' The flag is cleared before the reload, so one request leads to only one reinitialization.
    ''' </summary>
    Private Sub Frm_POS_Piktes_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        '19.03.2020
        If UpdateActive Then

            UpdateActive = False

            ObjAcCmd_Panel_POS.COMM_POS_INIT()
            ObjAcCmd_Panel_POS.COMM_POS_LOAD_PROJECT(Me)

        End If

    End Sub
    ''' <summary>
    ''' The form is hidden while the width command works in the drawing, then shown again; the three
    ''' toolbar buttons below follow the same pattern.
    ''' </summary>
    Private Sub btnWplan_Click(sender As Object, e As EventArgs) Handles btnWplan.Click

        Me.Hide()
        ObjAcCmd_Panel_POS.COMM_POS_SET_WIDTH(False)
        Me.Show()

    End Sub
    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        '19.03.2020 добавление первой оси участка ПОС 
        Me.Hide()
        ObjAcCmd_Panel_POS.COMM_POS_ADD_AXIS()
        Me.Show()

    End Sub
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        '19.03.2020 добавление участка.
        Me.Hide()
        ' Adds a section point through the command object.
        ObjAcCmd_Panel_POS.COMM_POS_ADD_PNT()
        Me.Show()

    End Sub
    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        'Добавление зон покрытия по участку
        Me.Hide()
        ' Adds coverage zones for the section.
        ObjAcCmd_Panel_POS.COMM_POS_ADD_POKR()
        Me.Show()
    End Sub
    ''' <summary>
    ''' Adds the trimmed combo text as a new material only when no stored item, once trimmed,
    ''' matches it exactly (case-sensitive). The item goes into both the combo box and PosMaters,
    ''' and then the whole list is written to the file.
    ''' </summary>
    Private Sub AddMater_Click(sender As Object, e As EventArgs) Handles AddMater.Click

        Dim tv As String
        tv = Me.cmbZamMater.Text.Trim

        If tv <> "" Then
            Try
                Dim BR As Boolean = True
                For Each Item As String In PosMaters
                    If Item.Trim = tv Then
                        BR = False
                        psm_Msg_Box(BR)
                        Exit For
                    End If
                Next
                If BR Then
                    cmbZamMater.Items.Add(tv)
                    PosMaters.Add(tv)
                    sys_Save_pos_Materials()
                End If

            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Loads the materials list and fills the combo box from it; this also loads psmSettings, which
    ''' sys_Save_pos_Materials uses.
    ''' </summary>
    Private Sub Frm_POS_Piktes_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            PosMaters = sys_Load_pos_Materials()

            If PosMaters IsNot Nothing Then
                cmbZamMater.Items.Clear()

                For Each Item As String In PosMaters
                    cmbZamMater.Items.Add(Item)
                Next
            End If
        Catch ex As Exception
            psm_Msg_Box("ERR LOAD FROM")
        End Try
    End Sub
    ''' <summary>
    ''' Reads psm_pos_Materials.txt from DATABASE under ROOT_PROFIL_SERVER, one material per line,
    ''' in code page 1251, loading the settings first if needed. If the file does not exist, it
    ''' creates it empty and returns the current combo items instead. Errors are swallowed, so the
    ''' result is never Nothing, only possibly empty.
    ''' </summary>
    Function sys_Load_pos_Materials() As List(Of String)
        Dim R As New List(Of String)

        Try

            If psmSettings Is Nothing Then
                psmSettings = sys_Load_Settings()
            End If

            If psmSettings IsNot Nothing Then

                Dim DB_lic As String
                DB_lic = psmSettings.ROOT_PROFIL_SERVER & "\DATABASE\psm_pos_Materials.txt"

                If FileIO.FileSystem.FileExists(DB_lic) Then

                    Dim TestArr As String() = System.IO.File.ReadAllLines(DB_lic, System.Text.Encoding.GetEncoding(1251))

                    For I As Integer = 0 To TestArr.Length - 1

                        R.Add(TestArr(I))

                    Next

                Else

                    '10.04.2020
                    FileIO.FileSystem.WriteAllText(DB_lic, "", False, System.Text.Encoding.GetEncoding(1251))

                    For Each Item In cmbZamMater.Items
                        Dim S As String
                        S = CStr(Item)
                        R.Add(S)
                    Next

                End If

            End If

        Catch ex As Exception

        End Try
        sys_Load_pos_Materials = R
    End Function
    ''' <summary>
    ''' Overwrites the materials file with all of PosMaters, one per line, in the same encoding;
    ''' errors during the write are ignored.
    ''' </summary>
    Sub sys_Save_pos_Materials()
        Dim DB_File As String

        DB_File = psmSettings.ROOT_PROFIL_SERVER & "\DATABASE\psm_pos_Materials.txt"

        '27.08.2019
        Try
            Dim St_Arr As String() = PosMaters.ToArray()


            System.IO.File.WriteAllLines(DB_File, St_Arr, System.Text.Encoding.GetEncoding(1251))


        Catch ex As Exception

        End Try
    End Sub
End Class
