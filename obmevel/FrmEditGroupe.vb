' Edits a catalog of named entries, held as one flat string list of name/text pairs, and records
' which communication types each name is used in. Update_Left_List fills LG with the names at even
' positions, so LG index k maps to the name at 2k and its text at 2k+1. Selecting a name loads its
' text into txtData and sets the ListUsedComms ticks through CHECK_LOAD. Typing and ticking write
' back into the catalog and into GlobalDB_.UsedMaterials, with the NotEdit flag keeping
' programmatic text loads from being written back. BtnOK saves GlobalDB_ to the configured file,
' while BtnCancel closes without that call.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports psm_u_data.[function]

Public Class FrmEditGroupe


    Private Sub FrmEditGroupe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The window caption shows the name of the active catalog.
        Me.Text = psm_Vars.ActiveDBGlobalCatalog.Name
        Try
            ' Selecting the first name throws when LG is empty, and the empty Catch lets the form
            ' open anyway.
            LG.SelectedIndex = 0
        Catch ex As Exception

        End Try

        ' Заполним список применений в сетя Vibratory , Vibroanalog , Vibrodigital , Pomeh , Proizved  

        Dim List_Info As New List(Of String)

        ' Fills List_Info with the communication type names that become the checkbox items.
        LOAD_TYPECOMM(List_Info, False)

        ListUsedComms.Items.Clear()
        For Each Info_Type_ As String In List_Info
            ListUsedComms.Items.Add(Info_Type_)
        Next
        '-----------------------------------------------------------------------
        Try
            ' The selection handler returns early while LG is not visible, so the ticks for the
            ' first name are set here, once the checkbox items exist; any failure, such as no
            ' selection, is ignored.
            Dim S As New Object
            S = LG.Items(LG.SelectedIndex)
            CHECK_LOAD(S.ToString)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Each item is first unticked, then ticked only if some UsedMaterials entry with that item's
    ''' comm type lists Mater, so a name with no entries leaves every box clear; Exit For stops at
    ''' the first match for that item.
    ''' </summary>
    Sub CHECK_LOAD(ByVal Mater As String)
        ' здесь выставляется состояние сетей для материала из списка
        ' Mater
        For i As Integer = 0 To ListUsedComms.Items.Count - 1
            ListUsedComms.SetItemChecked(i, False)
            If psm_Vars.GlobalDB_.UsedMaterials IsNot Nothing Then
                For Each Us As UsedMaterials In psm_Vars.GlobalDB_.UsedMaterials
                    If ListUsedComms.Items(i) = Us.CommNameType AndAlso Us.ListMaters.IndexOf(Mater) <> -1 Then
                        ListUsedComms.SetItemChecked(i, True)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    Sub Update_Left_List()

        ' заполним левый список именами


        LG.Items.Clear()

        Dim RecC As List(Of String) = psm_Vars.ActiveDBGlobalCatalog.RecordsCatalog

        ' Only even positions hold names: with [A, textA, B, textB], LG gets A and B.
        For I As Integer = 0 To RecC.Count - 1 Step 2

            LG.Items.Add(RecC(I))

        Next
        RecC = Nothing
    End Sub

    Private Sub bAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdd.Click

        ' TopMost is lowered so the input box can appear above this form, and it is restored
        ' afterwards.
        Me.TopMost = False
        Dim N As String = InputBox("Новое имя", "ПС Профиль")
        If N.Trim = "" Then Exit Sub
        ' A False result is reported as a duplicate name; the new entry gets a single space as its
        ' text.
        If psm_Vars.ActiveDBGlobalCatalog.AddCatalog(N, " ") Then
            Update_Left_List()
        Else
            psm_Msg_Box("Элемент с именем " & N & " уже есть.", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        Me.TopMost = True
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Me.TopMost = False
        Dim N As String = InputBox("Новое имя", "ПС Профиль")
        If N.Trim = "" Then Exit Sub
        ' Works like bAdd, but the stored name gets the suffix " {фут} ", so entering X stores "X
        ' {фут} "; the duplicate message shows the name without the suffix.
        If psm_Vars.ActiveDBGlobalCatalog.AddCatalog(N & " {фут} ", " ") Then
            Update_Left_List()
        Else
            psm_Msg_Box("Элемент с именем " & N & " уже есть.", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
        Me.TopMost = True
    End Sub

    Private Sub bEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bEdit.Click
        Me.TopMost = False
        Try
            Dim i As Integer = LG.SelectedIndex
            Dim O As String = LG.Items(i).ToString
            Dim N As String = InputBox("Введите другое имя", "ПС Профиль", O)
            If N.Trim <> "" AndAlso O.Trim <> N.Trim Then
                Dim RecC As List(Of String) = psm_Vars.ActiveDBGlobalCatalog.RecordsCatalog
                ' IndexOf finds the first equal string, which could be a text slot, so the even
                ' check accepts only a name slot; -1 Mod 2 is -1, so a missing name is skipped as
                ' well. Only the name changes, and the text at ind+1 stays.
                Dim ind As Integer = RecC.IndexOf(O)
                If ind Mod 2 = 0 Then
                    RecC(ind) = N
                    Update_Left_List()
                End If
                RecC = Nothing
            End If

        Catch ex As Exception

        End Try
        Me.TopMost = True
    End Sub

    Private Sub bDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDel.Click
        Try
            Dim i As Integer = LG.SelectedIndex
            Dim O As String = LG.Items(i).ToString

            Dim RecC As List(Of String) = psm_Vars.ActiveDBGlobalCatalog.RecordsCatalog
            Dim ind As Integer = RecC.IndexOf(O)

            ' A name at ind always has its text at ind+1, so removing two items keeps the pairs
            ' aligned: deleting B from [A, tA, B, tB] gives ind 2 and leaves [A, tA].
            If ind <> -1 AndAlso ind Mod 2 = 0 Then
                Dim Ot As MsgBoxResult = psm_Msg_Box("Удалить элемент списка", MsgBoxStyle.YesNo, "ПС Профиль")
                If Ot = MsgBoxResult.Yes Then
                    RecC.RemoveRange(ind, 2)
                    Update_Left_List()
                End If
            End If

            RecC = Nothing

        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click

        ' Writes the whole GlobalDB_ to the path taken from settings before closing.
        psm_Vars.GlobalDB_.SaveToFile(psm_Vars.psmSettings.GlobalFileNameDataBase)
        Me.Close()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click

        Me.Close()

    End Sub

    Private Sub LG_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LG.SelectedIndexChanged
        If Not LG.Visible Then Exit Sub
        ' The text box is editable only while a name is selected.
        txtData.Enabled = LG.SelectedIndex >= 0

        If LG.SelectedIndex >= 0 Then
            Dim RecC As List(Of String) = psm_Vars.ActiveDBGlobalCatalog.RecordsCatalog
            Try
                NotEdit = True
                ' Stored text uses bare line feeds, shown here as CR LF. For selected index 1 this
                ' reads position 3.
                txtData.Text = RecC(2 * LG.SelectedIndex + 1).Replace(Chr(10), vbCrLf)
            Catch ex As Exception

            End Try
            RecC = Nothing
        End If
        NotEdit = False
        Try
            Dim S As New Object
            S = LG.Items(LG.SelectedIndex)
            CHECK_LOAD(S.ToString)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True only while txtData is being filled from the catalog, so that txtData_TextChanged
    ''' ignores that change.
    ''' </summary>
    Dim NotEdit As Boolean

    Private Sub txtData_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtData.TextChanged
        If NotEdit Then Exit Sub
        ' Changes made while LG has focus or is hidden are not written back.
        If LG.Focused Or Not LG.Visible Then Exit Sub
        Dim i As Integer = LG.SelectedIndex
        If i < 0 Then Exit Sub

        Dim RecC As List(Of String) = psm_Vars.ActiveDBGlobalCatalog.RecordsCatalog
        Try
            ' Writes the text slot of the selected pair, index 2k+1 for LG index k, turning CR LF
            ' back into bare line feeds.
            RecC(2 * LG.SelectedIndex + 1) = txtData.Text.Replace(vbCrLf, Chr(10))
        Catch ex As Exception
        End Try

        RecC = Nothing
    End Sub

    Private Sub ListUsedComms_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListUsedComms.SelectedIndexChanged
    End Sub


    Private Sub ListUsedComms_SelectedValueChanged(sender As Object, e As EventArgs) Handles ListUsedComms.SelectedValueChanged


        ' Rebuilds the membership of the selected name from the tick state of every checkbox, not
        ' only the one that changed.
        If LG.SelectedItem Is Nothing Then Exit Sub
        Dim CatName As String = LG.SelectedItem.ToString
        Dim CommType As String = CType(sender, CheckedListBox).SelectedItem.ToString

        If psm_Vars.GlobalDB_ Is Nothing Then Exit Sub


        If psm_Vars.GlobalDB_.UsedMaterials Is Nothing Then psm_Vars.GlobalDB_.UsedMaterials = New List(Of UsedMaterials)

        Dim LB As CheckedListBox = sender
        ' First pass: for each unticked comm type, the name is removed from the first
        ' UsedMaterials entry of that type, if that entry lists it.
        For i As Integer = 0 To LB.Items.Count - 1
            If LB.GetItemChecked(i) = False Then
                Dim UMX = LB.Items(i).ToString
                Dim UM As UsedMaterials = Nothing
                For Each UU As UsedMaterials In psm_Vars.GlobalDB_.UsedMaterials
                    If UU.CommNameType = UMX Then UM = UU : Exit For
                Next
                If UM IsNot Nothing AndAlso UM.ListMaters IsNot Nothing AndAlso UM.ListMaters.IndexOf(CatName) <> -1 Then UM.ListMaters.Remove(CatName)
            End If
        Next

        ' Second pass: for each ticked type, the name is added to the first matching entry, or a
        ' new entry is created and appended when none exists; the IndexOf checks keep the name
        ' from being listed twice.
        For Each M As Object In LB.CheckedItems
            Dim UMX As String = M
            Dim UM As UsedMaterials = Nothing
            For Each UU As UsedMaterials In psm_Vars.GlobalDB_.UsedMaterials
                If UU.CommNameType = UMX Then UM = UU : Exit For
            Next

            If UM Is Nothing Then
                Dim NTX As New List(Of String)
                NTX.Add(CatName)
                UM = New UsedMaterials(NTX, UMX)
                ' These checks make sure the new entry's list exists and holds the name exactly
                ' once, whatever the constructor did with NTX.
                If UM.ListMaters Is Nothing Then UM.ListMaters = New List(Of String)
                If UM.ListMaters.IndexOf(CatName) = -1 Then UM.ListMaters.Add(CatName)
                psm_Vars.GlobalDB_.UsedMaterials.Add(UM)
            Else
                If UM.ListMaters Is Nothing Then UM.ListMaters = New List(Of String)
                If UM.ListMaters.IndexOf(CatName) = -1 Then UM.ListMaters.Add(CatName)
            End If

        Next

        LB = Nothing

    End Sub

    Private Sub OnlyFut_CheckedChanged(sender As Object, e As EventArgs)

    End Sub



    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs)
    End Sub
End Class
