' Lets the user sort 3D-face triangles from one or two drawing selections into an existing list
' (BlkList) and a planned list (RedList), load them, and save each group to a timestamped file.
' Load fills BlkList from MySel and MySelP. The T1 and T2 timers keep the layer lists LSEL and
' RSEL, and the selected counts, in step with the checkboxes. Button2 loads faces into
' psm_Vars.Treangles and RedTreangles using those layer lists, and BSave writes them to disk. The
' selection sets are handed to ObjAcfNet in Button2 and disposed there when the form closes.
Imports System.Windows.Forms
Imports obmevel.psm_knl
Imports psm_atm

Public Class FrmLoadTrg

    ''' <summary>
    ''' Totals (всего) and checked counts (выбрано) for BlkList; the red_ pair below does the same
    ''' for RedList.
    ''' </summary>
    Public blk_CountAll As Integer = 0 'Всего
    Public blk_selCount As Integer = 0 'Выбрано


    ''' <summary>
    ''' Folder of the last save, which tOpen opens in Explorer.
    ''' </summary>
    Dim FOLDER_OPEN As String = ""


    Public red_CountAll As Integer = 0 'Всего
    Public red_selCount As Integer = 0 'Выбрано

    Public MySel, MySelP As Object

    Public LTxt As String
    ''' <summary>
    ''' Layer/count entries passed to COMM_LOAD_EXIST_TREANG on load and read by UPDATE_LIST_COUNT
    ''' when items move between lists.
    ''' </summary>
    Public ic() As psm_knl.psm_Global.IndexCount
    ''' <summary>
    ''' Resets the result labels and disables saving and opening until data is loaded, then fills
    ''' BlkList from whichever selection sets were assigned before the form was shown.
    ''' </summary>
    Private Sub FrmLoadTrg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        BSave.Enabled = False

        txtRes.Text = ""
        Blk_result_Load_Trg.Text = ""

        RedtxtRes.Text = ""
        Red_result_Load_Trg.Text = ""
        tOpen.Enabled = False

        If MySel IsNot Nothing Then
            blk_CountAll = ObjAcCmd.COMM_LOAD_EXIST_TREANG(ic, MySel, BlkList)
        End If

        If MySelP IsNot Nothing Then
            blk_CountAll = ObjAcCmd.COMM_LOAD_EXIST_TREANG(ic, MySelP, BlkList)
        End If

    End Sub 'Load

    ''' <summary>
    ''' Hides rather than closes, so the form keeps its lists and counts, and FormClosed does not
    ''' fire.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub 'Close

    ''' <summary>
    ''' Clears both triangle collections, then loads faces from each selection set into both of
    ''' them. LSEL and RSEL carry the layer names chosen for each list. When both sets exist, the
    ''' MySelP faces are appended after the MySel faces because nothing is cleared in between.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click


        BSave.Enabled = False

        psm_Vars.Treangles.Clear()
        psm_Vars.RedTreangles.Clear()

        ' Stored on ObjAcfNet so FormClosed can dispose these sets.
        ObjAcfNet.TRG_SS = MySel
        ObjAcfNet.TRG_SSP = MySelP


        If MySel IsNot Nothing Then

            ObjAcfNet.acadnet_primitive_load3DFace(psm_Vars.Treangles, pBar, LSEL, MySel)
            ObjAcfNet.acadnet_primitive_load3DFace(psm_Vars.RedTreangles, pBar, RSEL, MySel)

        End If


        If MySelP IsNot Nothing Then
            'ДВЕ ПОВЕРХНОСТИ ДВЕ ПОВЕРХНОСТИ

            ObjAcfNet.acadnet_primitive_load3DFace(psm_Vars.Treangles, pBar, LSEL, MySelP)
            ObjAcfNet.acadnet_primitive_load3DFace(psm_Vars.RedTreangles, pBar, RSEL, MySelP)

        End If

        ' Saving is allowed only if at least one collection received faces.
        BSave.Enabled = (psm_Vars.Treangles.Count > 0) Or (psm_Vars.RedTreangles.Count > 0)


        pBar.Value = pBar.Minimum

        Blk_result_Load_Trg.Text = "Загружено " & psm_Vars.Treangles.Count & " элементов."
        Red_result_Load_Trg.Text = "Загружено " & psm_Vars.RedTreangles.Count & " элементов."


    End Sub 'Build

    ''' <summary>
    ''' Checks or unchecks every BlkList item, then recomputes at once instead of waiting for the
    ''' timer.
    ''' </summary>
    Private Sub Chsel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Chsel.CheckedChanged
        For i As Integer = 0 To BlkList.Items.Count - 1
            BlkList.SetItemChecked(i, Chsel.Checked)
        Next
        CHANGE_SEL()

    End Sub 'Chsel_CheckedChange

    ''' <summary>
    ''' Rebuilds LSEL and blk_selCount from the checked BlkList items. Each item reads like "[12] в
    ''' слое Ground": splitting on "]" gives "[12" and " в слое Ground", so the layer is "Ground"
    ''' and 12 is added to the count. Also sets Button2's enabled state from both lists' counts.
    ''' </summary>
    Private Sub CHANGE_SEL()

        Dim results As Boolean
        results = False

        blk_selCount = 0
        LSEL.Items.Clear()
        With BlkList
            For i As Integer = 0 To .CheckedItems.Count - 1

                Dim sVal, slist() As String
                Dim sCount, sNameSloy As String

                ' An item without "]" throws on slist(1) and is skipped. A non-numeric count
                ' throws after the layer was already added to LSEL, so that layer is listed but
                ' not counted.
                Try
                    sVal = .CheckedItems(i)

                    slist = sVal.Split("]"c)


                    sNameSloy = Replace(slist(1), " в слое ", "")
                    sCount = slist(0)


                    LSEL.Items.Add(sNameSloy)

                    sCount = Replace(sCount, "[", "")
                    blk_selCount += CInt(sCount)

                Catch ex As Exception

                End Try


            Next
        End With
        txtRes.Text = "Выбрано " & blk_selCount & " элементов из " & blk_CountAll
        Button2.Enabled = (red_selCount > 0) Or (blk_selCount > 0)
    End Sub


    ''' <summary>
    ''' Same parsing as CHANGE_SEL, applied to RedList, RSEL and red_selCount.
    ''' </summary>
    Private Sub RED_CHANGE_SEL()

        Dim results As Boolean
        results = False

        red_selCount = 0
        RSEL.Items.Clear()
        With RedList
            For i As Integer = 0 To .CheckedItems.Count - 1


                Dim sVal, slist() As String
                Dim sCount, sNameSloy As String

                Try
                    sVal = .CheckedItems(i)

                    slist = sVal.Split("]"c)


                    sNameSloy = Replace(slist(1), " в слое ", "")
                    sCount = slist(0)

                    RSEL.Items.Add(sNameSloy)

                    sCount = Replace(sCount, "[", "")
                    red_selCount += CInt(sCount)

                Catch ex As Exception

                End Try
            Next
        End With
        RedtxtRes.Text = "Выбрано " & red_selCount & " элементов из " & red_CountAll

        Button2.Enabled = (red_selCount > 0) Or (blk_selCount > 0)

    End Sub

    ''' <summary>
    ''' Saves to the user's default path, or to a "Поверхности" folder under the order root (created
    ''' if missing) when a current order is set. Both files share one timestamp, so a single save
    ''' produces a matching pair.
    ''' </summary>
    Private Sub BSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BSave.Click

        Dim FilePathT As String

        Dim flag_err_trg, flag_err_martix As Boolean

        flag_err_trg = False
        flag_err_martix = False

        Dim flk_trg, flk_martix As String

        flk_trg = ""
        flk_martix = ""


        Dim flk_Time As String = psm_function_system.CURR_TIME_FOR_FILENAME


        FilePathT = psm_Vars.psmSettings.GET_PATH_CURRENT_USER_FOR_STAT

        Dim root As String = GET_ZAKAZ_ROOT()

        If psm_Vars.CURR_PLAN_ZAKAZ <> "" Then
            FilePathT = root & "Поверхности"
            If Not IO.Directory.Exists(FilePathT) Then IO.Directory.CreateDirectory(FilePathT)
        End If

        FOLDER_OPEN = FilePathT

        ' Each group is written only if its list has items; a failure reports an error for that
        ' file but still attempts the other.
        If BlkList.Items.Count > 0 Then
            Try
                flk_trg = FilePathT & "\" & "Существующие треугольники" & "_" & flk_Time & ".tpsm"
                psm_Vars.Treangles.SaveAsTrg(flk_trg)
            Catch ex As Exception
                flag_err_trg = True
                psm_Msg_Box("Ошибка 546:" & Chr(13) & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End If

        If RedList.Items.Count > 0 Then
            Try
                flk_martix = FilePathT & "\" & "Планируемые треугольники" & "_" & flk_Time & ".rpsm"
                psm_Vars.RedTreangles.SaveAsTrg(flk_martix)
            Catch ex As Exception
                flag_err_martix = True
                psm_Msg_Box("Ошибка 547:" & Chr(13) & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End If

        tOpen.Enabled = (Not flag_err_trg) Or (Not flag_err_martix)


    End Sub

    ''' <summary>
    ''' Recomputes totals from ic rather than by parsing item text. For each ic entry, its Count is
    ''' added once for every list item whose text Str_FindSubStr matches against the entry's
    ''' NameSloy, and once more for every checked item that matches. Both ByRef outputs are zeroed
    ''' first.
    ''' </summary>
    Private Sub UPDATE_LIST_COUNT(ByVal List As CheckedListBox, ByRef SetSelCount As Integer, ByRef SetAllCount As Integer)

        SetSelCount = 0
        SetAllCount = 0

        For j As Integer = 0 To ic.Length - 1

            For i As Integer = 0 To List.Items.Count - 1
                If Str_FindSubStr(List.Items(i).ToString(), ic(j).NameSloy, True, 0) Then
                    SetAllCount = SetAllCount + ic(j).Count
                End If

            Next

            For i As Integer = 0 To List.CheckedItems.Count - 1
                If Str_FindSubStr(List.CheckedItems(i).ToString(), ic(j).NameSloy, True, 0) Then
                    SetSelCount = SetSelCount + ic(j).Count
                End If
            Next


        Next
    End Sub
    ''' <summary>
    ''' Moves the selected item to RedList as checked; with no selection the Add or RemoveAt throws
    ''' and nothing moves. Both lists are then recounted.
    ''' </summary>
    Private Sub BlackList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlkList.DoubleClick
        Dim CheckLB As CheckedListBox = CType(sender, CheckedListBox)

        Try

            RedList.Items.Add(CheckLB.SelectedItem, True)
            CheckLB.Items.RemoveAt(CheckLB.SelectedIndex)

        Catch ex As Exception

        End Try
        UPDATE_LIST_COUNT(RedList, red_selCount, red_CountAll)
        UPDATE_LIST_COUNT(BlkList, blk_selCount, blk_CountAll)

    End Sub

    ''' <summary>
    ''' Mirror of BlackList_DoubleClick, moving an item back to BlkList.
    ''' </summary>
    Private Sub RedList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RedList.DoubleClick
        Dim CheckLB As CheckedListBox = CType(sender, CheckedListBox)

        Try

            BlkList.Items.Add(CheckLB.SelectedItem, True)
            CheckLB.Items.RemoveAt(CheckLB.SelectedIndex)

        Catch ex As Exception

        End Try
        UPDATE_LIST_COUNT(RedList, red_selCount, red_CountAll)
        UPDATE_LIST_COUNT(BlkList, blk_selCount, blk_CountAll)
    End Sub

    ''' <summary>
    ''' Polls the checkbox state because checking an item does not otherwise update LSEL or the
    ''' counts.
    ''' </summary>
    Private Sub T1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T1.Tick
        Try
            CHANGE_SEL()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub T2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles T2.Tick
        Try
            RED_CHANGE_SEL()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Releases the selection sets stored in Button2.
    ''' </summary>
    Private Sub FrmLoadTrg_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ObjAcfNet.SelSet_Dispose(ObjAcfNet.TRG_SS)
        ObjAcfNet.SelSet_Dispose(ObjAcfNet.TRG_SSP)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles tOpen.Click
        Try

            ' The path is quoted so folders containing spaces open correctly.
            Shell("explorer.exe """ & FOLDER_OPEN & """", AppWinStyle.NormalFocus)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub BlkList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BlkList.SelectedIndexChanged

    End Sub
End Class
