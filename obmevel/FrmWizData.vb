' Drives a three-step wizard that collects drawing layers, block names and attribute names for
' existing and planned elevation marks, then merges them into the program settings. Each step's
' text in `a` holds a title and an instruction joined by "@"; `NN` indexes it and `SET_LABELS`
' redraws the form from it. On the first two steps the user picks drawing objects, which fill
' `Grid_LoadImage`, and ticks rows. `EXEC_NEXT` turns the ticked rows into `ResData` and then
' `Red_ResData`. On the last step `POST` appends them to the settings, removes duplicates and
' saves.
Imports System.Windows.Forms.DataGridView
Imports System.Windows.Forms.DataGridViewCell
Imports System.Windows.Forms.DataGridViewCellEventArgs
Imports psm_atm.psm_sys
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global

Public Class FrmWizData
    ''' <summary>
    ''' Headers that open each category's block in the summary text shown on the final step.
    ''' </summary>
    Const EXT_PIK As String = "ДЛЯ СУЩЕСТВУЮЩИХ ОТМЕТОК:"
    Const RED_PIK As String = "ДЛЯ ПЛАНИРУЕМЫХ ОТМЕТОК:"
    ''' <summary>
    ''' Step texts in display order; `SET_LABELS` requires every entry to contain "@", or reading
    ''' the second part fails.
    ''' </summary>
    Public a = New List(Of String)
    Public NN As Integer = 0 '//номер текущего шага
    Public CN As Integer = 0 '//количество шагов
    ''' <summary>
    ''' Summary from step 0, kept so the final step can show it above the step 1 summary.
    ''' </summary>
    Dim SelectParamBlackZem As String = ""
    ''' <summary>
    ''' Filled from step 0 (existing marks) and posted without the RED suffix; `Red_ResData` comes
    ''' from step 1.
    ''' </summary>
    Dim ResData As New psm_Global.Result_Data
    Dim Red_ResData As New psm_Global.Result_Data

    Private Sub FrmWizData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '//ШАГ 1
        a.add("Шаг 1 \: Подготовка данных для существующих отметок @ Выберите объекты на чертеже плана, которые Вы считаете элементами натуральных отметок.")
        '//ШАГ 2
        a.add("Шаг 2 из 3: Подготовка данных для планируемых отметок @ Выберите объекты на чертеже, которые Вы считаете элементами данных планировки.")
        '//ШАГ 3
        a.add("Шаг 3 из 3: Завершение работы мастера @ Работа мастера завершена. Подтвердите установку праметров в настройках программы Профиль")
        ' With three entries CN is 3, so the last step index is 2.
        CN = a.count
        SET_LABELS(NN)
    End Sub

    Private Sub bNext_Click(sender As Object, e As EventArgs) Handles bNext.Click
        EXEC_NEXT()
    End Sub

    Private Sub bBack_Click(sender As Object, e As EventArgs) Handles bBack.Click
        EXEC_BACK()
    End Sub

    Private Sub bacadSelect_Click(sender As Object, e As EventArgs) Handles bacadSelect.Click
        ' The form is hidden while the user picks objects in the drawing, and shown again once the
        ' grid is filled.
        Me.Hide()
        ' Clears the previous pick before the new description is gathered, so the grid shows only
        ' the current selection.
        psm_Vars.Info_Objects.Clear()
        psm_acad_Global.ObjAcCmd.COMM_WIZARD_GET_OBJECT_EDESCRIPTION()
        psm_acad_Global.ObjAcCmd.COMM_WIZARD_FILL_TABLE_DATA(Grid_LoadImage)
        Me.Visible = True
        MakeUser.Text = _
        "В таблице должны появиться записи основных свойств загуржаемых элементов с чертежа." & _
        vbCrLf & "1) В столбце   ""Загружать""   установите флажок, если считаете, что элементы " & _
        vbCrLf & "    с таким набором свойств следует учесть для загрузки отметок." & _
        vbCrLf & "2) Столбец   ""Часть имени блока""   Вы можете использовать, если хотите загрузить элементы " & _
        vbCrLf & "    по неполному совпадению с именем блока."
    End Sub

    Private Sub Grid_LoadImage_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Grid_LoadImage.CellValueChanged, Grid_LoadImage.CellValueChanged
        ' An edit in column 4 (the block name, as `GET_RESULT_PARAMS` reads it) recounts matches
        ' for the new text into column 6; column 0 needs no action here.
        If e.ColumnIndex = 4 Then
            Try
                ' Any failure in the count leaves column 6 as it was.
                Dim CountResult As Integer = psm_acad_Global.ObjAcCmd.COMM_WIZARD_GET_COUNT(e.RowIndex, Grid_LoadImage.CurrentCell.Value.ToString)
                Grid_LoadImage.CurrentRow.Cells(6).Value = CountResult.ToString
            Catch ex As Exception
            End Try
        ElseIf e.ColumnIndex = 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Scans ticked rows, gathers distinct layers, and for INSERT rows distinct block names and
    ''' attribute sets; it stores the lists in `ResData` and returns the text block shown to the
    ''' user.
    ''' </summary>
    Private Function GET_RESULT_PARAMS(ByVal CategoryPik As String, ByRef ResData As Result_Data) As String
        Dim SL, BLK, ATR As New List(Of String)
        Dim dbStr1, dbStr2, dbStr3 As String '//строки, в которых мы собираем подходящие  параметры с тем чтобы не зациклиться при записи 
        dbStr1 = ""
        dbStr2 = ""
        dbStr3 = ""
        '//по очереди читаем в нем инфу о блоках
        '//накапливаем данные по разным блокам
        Dim Trig1, Trig2, Trig3 As Boolean '//триггер
        Dim chVal, bName, bSLoy, bAttrs As String '//значение
        With Grid_LoadImage
            ' Column 0 is the load checkbox, 1 the entity type, 2 the layer, 4 the block name, 5
            ' the attribute list.
            For i As Integer = 0 To .RowCount - 1
                Trig1 = .Rows(i).Cells(0).Value
                If Trig1 = True Then
                    '//читаем параметры
                    bSLoy = .Rows(i).Cells(2).Value '//слой
                    Trig2 = (SL.Count = 0)
                    If Not Trig2 Then
                        ' A value is added only when `IndexOf` finds it absent, so each list holds
                        ' distinct values in first-seen order.
                        If Not SL.IndexOf(bSLoy) <> -1 Then Trig2 = True
                    End If
                    If Trig2 Then
                        SL.Add(bSLoy) '//Добавляем в список
                        dbStr1 = dbStr1 & bSLoy & "; "
                    End If
                    If CStr(.Rows(i).Cells(1).Value) = "INSERT" Then
                        bName = .Rows(i).Cells(4).Value
                        Trig2 = (SL.Count = 0)
                        If Not Trig2 Then
                            If Not BLK.IndexOf(bName) <> -1 Then Trig2 = True
                        End If
                        If Trig2 Then
                            BLK.Add(bName) '//Добавляем в список
                            dbStr2 = dbStr2 & bName & "; "
                        End If
                        '//параметры
                        bAttrs = .Rows(i).Cells(5).Value
                        ' Rows whose attribute cell reads "нет атрибутов" contribute no attribute
                        ' entry.
                        If Not bAttrs = "нет атрибутов" Then
                            Trig3 = (ATR.Count = 0)
                            If Not Trig3 Then
                                If Not ATR.IndexOf(bAttrs) <> -1 Then Trig3 = True
                            End If
                            If Trig3 Then '//1 запись
                                ATR.Add(bAttrs) '//Добавляем в список
                                dbStr3 = dbStr3 & bAttrs & "; "
                            End If
                        End If
                    End If
                End If
            Next
        End With
        ' Appending "@" then removing "; @" drops only the trailing separator: "L1; L2; " becomes
        ' "L1; L2". An empty string stays empty.
        If dbStr1 <> "" Then
            dbStr1 = dbStr1 & "@"
            dbStr1 = dbStr1.Replace("; @", "")
        End If
        If dbStr2 <> "" Then
            dbStr2 = dbStr2 & "@"
            dbStr2 = dbStr2.Replace("; @", "")
        End If
        If dbStr3 <> "" Then
            dbStr3 = dbStr3 & "@"
            dbStr3 = dbStr3.Replace("; @", "")
        End If

        ' Assigns the caller's variable, since `ResData` here is the ByRef parameter and not the
        ' field.
        ResData.Sloys = SL
        ResData.Blocks = BLK
        ResData.Attribs = ATR

        Return (vbCrLf & CategoryPik & vbCrLf & "Слои отметок: " & dbStr1 & vbCrLf & "Имена блоков: " & dbStr2 & vbCrLf & "Имена атрибутов: " & dbStr3)
    End Function

    Private Sub SET_LABELS(ByVal n As Integer)
        Dim LS() As String = a.Item(n).split("@")
        L_Step.Text = LS(0)
        MakeUser.Text = LS(1)
        ' The results panel is shown, filling the form, only on the last step.
        ResultData.Visible = (NN = CN - 1)
        If ResultData.Visible Then ResultData.Dock = DockStyle.Fill
        bBack.Enabled = (NN > 0)
        ' Object picking is available on steps 0 and 1 only.
        bacadSelect.Enabled = (NN <= 1)
        If NN = CN - 1 Then
            bNext.Text = "OK"
        Else
            bNext.Text = "Далее>>"
        End If
    End Sub

    ''' <summary>
    ''' Appends each item of the three source lists to the matching entry of `dest_Vals` with ";"
    ''' between. Items that `Str_FindSubStr` reports as present, or that are blank once "@" is
    ''' removed, are skipped. The merged strings go to the RED or plain settings.
    ''' </summary>
    Private Sub SUB_POST(Source As Result_Data, dest_Vals As String(), AsRed As Boolean)
        Dim alLists() As List(Of String) = {Source.Sloys, Source.Blocks, Source.Attribs}
        For I = 0 To alLists.Length - 1
            For J = 0 To alLists(I).Count - 1
                Dim Row As String = alLists(I)(J)
                ' For example, dest "A" and a new row "B" give "A;B"; an empty dest takes "B" with
                ' no leading ";".
                If Not Str_FindSubStr(dest_Vals(I), Row, True, 3) AndAlso Not Row.Replace("@", "").Trim = "" Then
                    dest_Vals(I) &= If(dest_Vals(I) = "", "", ";") & Row
                End If
            Next
        Next

        If AsRed Then
            With psm_Vars.psmSettings
                .wsPikets_RED = dest_Vals(0)
                .wsBlkNames_RED = dest_Vals(1)
                .wsBlkATT_RED = dest_Vals(2)
            End With
        Else
            With psm_Vars.psmSettings
                .wsPikets = dest_Vals(0)
                .wsBlkNames = dest_Vals(1)
                .wsBlkATT = dest_Vals(2)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Splits on ";", keeps one copy of each piece in a HashSet and joins them again: "A;B;A" gives
    ''' "A;B". Any exception returns the input unchanged.
    ''' </summary>
    Private Function RemoveDouble(str As String) As String
        Try
            Dim ah As New HashSet(Of String)
            Dim MyStr() As String = str.Split(";")
            For Each it In MyStr
                ah.Add(it)
            Next
            Dim OutStr As String = ""
            For I = 0 To ah.Count - 1
                If I = ah.Count - 1 Then
                    OutStr &= ah(I)
                Else
                    OutStr &= ah(I) & ";"
                End If
            Next
            Return OutStr
        Catch ex As Exception
            Return str
        End Try
    End Function

    ''' <summary>
    ''' Both categories are merged, deduplicated and saved in one call, so the settings change only
    ''' when the user presses OK.
    ''' </summary>
    Private Sub POST()
        '//Для существующих отметок
        Dim dest1() As String = {psm_Vars.psmSettings.wsPikets, _
                                         psm_Vars.psmSettings.wsBlkNames, _
                                         psm_Vars.psmSettings.wsBlkATT}
        ' `dest1` starts from the current settings, so new values are appended to what was stored,
        ' not written over it.
        SUB_POST(ResData, dest1, False)
        With psm_Vars.psmSettings
            .wsPikets = RemoveDouble(.wsPikets)
            .wsBlkNames = RemoveDouble(.wsBlkNames)
            .wsBlkATT = RemoveDouble(.wsBlkATT)
        End With

        '//Для РЕД отметок
        Dim dest2() As String = {psm_Vars.psmSettings.wsPikets_RED, _
                                         psm_Vars.psmSettings.wsBlkNames_RED, _
                                         psm_Vars.psmSettings.wsBlkATT_RED}
        SUB_POST(Red_ResData, dest2, True)
        With psm_Vars.psmSettings
            .wsPikets_RED = RemoveDouble(.wsPikets_RED)
            .wsBlkNames_RED = RemoveDouble(.wsBlkNames_RED)
            .wsBlkATT_RED = RemoveDouble(.wsBlkATT_RED)
        End With

        '//Сохраняем в настройках
        psm_Vars.psmSettings.Save()
        Me.Hide()
    End Sub

    Private Sub EXEC_NEXT()
        If NN = 0 Then
            ' Leaving step 0 captures its ticked rows before the grid is cleared below.
            SelectParamBlackZem = GET_RESULT_PARAMS(EXT_PIK, ResData)
        End If
        If NN = 1 Then
            ' The planned-level summary follows the existing-level one, which stays as step 0 left
            ' it, and is shown on the final step.
            Dim T1 = "В раздел ""Управление загрузкой данных ""настроек программы "" Профиль""" & vbCrLf _
                & "будут добавлены данные:" & vbCrLf & _
                SelectParamBlackZem & GET_RESULT_PARAMS(RED_PIK, Red_ResData)
            ResultData.Text = T1
        End If
        ' On the last step the button reads "OK", so pressing it posts instead of advancing.
        If bNext.Text = "OK" Then
            POST()
        Else
            NN += 1
            SET_LABELS(NN)
            ' The grid is cleared for step 1 only after GET_RESULT_PARAMS has read the checked rows
            ' of step 0, so that order must stay; the final step keeps the rows of step 1 for Back.
            If NN = 1 Then Grid_LoadImage.Rows.Clear()

            Presents.Visible = False
        End If
    End Sub

    Private Sub EXEC_BACK()
        ' Back is disabled on step 0 by `SET_LABELS`, so NN does not go below 0 here.
        NN -= 1
        SET_LABELS(NN)

        If NN = 0 Then
            ' Going back to step 0 refills the grid from the last pick. Step 1 is not refilled; it
            ' keeps its rows.
            psm_acad_Global.ObjAcCmd.COMM_WIZARD_FILL_TABLE_DATA(Grid_LoadImage)
        End If
    End Sub


    ''' <summary>
    ''' Returns True when `Name` is among the list's items and False otherwise, including when the
    ''' lookup throws.
    ''' </summary>
    Private Function FIND_STR(lst As CheckedListBox, Name As String)
        Try
            Dim Index As Integer = lst.Items.IndexOf(Name)
            Return (Not Index = -1)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
