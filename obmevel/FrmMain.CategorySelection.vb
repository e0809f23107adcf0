' Partial code of the main form that switches the side tree and tab set between work categories
' and handles several toolbar and menu actions. CAT_SELECT rebuilds the view for one category: it
' clears the tree, sets tab visibility from ManagerFlag, then adds that category's nodes through
' MoveNode. The local-settings menu handler adds a uniquely named settings entry, saves it and
' calls CAT_SELECT again to refresh the tree. The plan-building handler refuses to start while the
' open drawing holds primitives or block definitions. A timer updates a waiting message during
' profile calculation.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Начало общего блока кнопок быстрого доступа"
#End Region

#Region "For PS"
    ''' <summary>
    ''' Rebuilds the tree and tabs for category cat, stores it in ActiveCAT, and expands the tree
    ''' only when both the category allows it and expand is True.
    ''' </summary>
    Private Sub CAT_SELECT(ByVal cat As String, ByVal expand As Boolean)
        For i As Integer = 0 To ToolTree.Items.Count - 1
            Try
                ' Items that are not ToolStripButton fail this cast, and the empty Catch skips
                ' them, so only buttons lose their check mark.
                Dim t As System.Windows.Forms.ToolStripButton = CType(ToolTree.Items(i), System.Windows.Forms.ToolStripButton)
                t.Checked = False
            Catch ex As Exception

            End Try
        Next

        ActiveCAT = cat
        ' The section toolbar is shown only for the cross-section category; the OK and Cancel
        ' buttons below start disabled in every category.
        Tool_Sec.Visible = (cat = "Конструкции поперечников")

        SecCancel.Enabled = False
        SecOK.Enabled = False

        Me.dTree.Nodes.Clear()
        Dim j As Integer

        For Each tp As TabPage In tabs.TabPages
            If tp.Tag <> 11 Then
                tp.Show()
            End If
        Next

        ' ManagerFlag gives permission its inverse, so the two groups of tabs below are switched
        ' on and off opposite to each other.
        Dim permission As Boolean = Not ManagerFlag
        'Только для менеджера
        TabManager(tabs, TabUser, Not permission, 0)
        TabManager(tabs, tabProj, Not permission, 0)

        'Для всех кроме менеджера
        TabManager(tabs, tabDwgs, permission, 0)
        TabManager(tabs, tabSolutionArhives, permission, 0)
        TabManager(tabs, tabSpecifications, permission, 0)
        TabManager(tabs, tabImage, permission, 0)

        ' Selects the first tab, then hides every other page so only the selected one is shown.
        Me.tabs.SelectedIndex = 0
        For Each tp As TabPage In tabs.TabPages
            If tp IsNot tabs.SelectedTab Then tp.Hide()
        Next

        Cat_Solutions.Visible = permission
        Cat_Secs.Visible = permission
        cat_ts1.Visible = permission

        Dim ExpandLastNode As Boolean
        ExpandLastNode = False

        optFind.Enabled = False

        If cat = "Проектные решения" Then
            optFind.Enabled = True
            MoveNode(dTree, "PR_TRS", True)
            MoveNode(dTree, "SV_TRS", False)
            ExpandLastNode = True
        ElseIf cat = "Конструкции поперечников" Then
            MoveNode(dTree, "SEC_KEY", False)
            Try
                With GlobalDB_.GetListGlobalCatalogs(3).RecordsCatalog
                    ' Takes every second entry of the catalog list, positions 0, 2, 4 and so on,
                    ' as a node key suffix; a failure while reading the catalog leaves only the
                    ' nodes added so far.
                    For j = 0 To .Count - 1 Step 2
                        MoveNode(dTree, "SEC_KEY_" & .Item(j), False)
                    Next
                End With
            Catch
            End Try
            MoveNode(dTree, "SEC_KEY_REMOTE", False)
            ExpandLastNode = False
            Try
                ' Expands only the first root node; the Catch covers a tree with no nodes.
                dTree.Nodes(0).Expand()
            Catch
            End Try
        ElseIf cat = "Планы сетей" Then
            MoveNode(dTree, "PLAN_MY", False)
            MoveNode(dTree, "PLAN_OTHER", False)

            ExpandLastNode = True
        ElseIf cat = "Исходные данные" Then
            MoveNode(dTree, "EX_PIKET", False)
            MoveNode(dTree, "EX_TREANGS", False)
            MoveNode(dTree, "RED_PIKET", False)
            MoveNode(dTree, "RED_TREANGS", False)
            MoveNode(dTree, "EX_COMMS", False)
            MoveNode(dTree, "POV", False)
            MoveNode(dTree, "PIK_GEO", False)
            MoveNode(dTree, "TRG_GEO", False)
            MoveNode(dTree, "TRG_INJ", False)
        ElseIf cat = "Настройки" Then
            MoveNode(dTree, "SYS_SETTINGS", False)
            Try
                ' Adds one node per local settings entry, keyed by SYS_SETTINGS plus its NameSett,
                ' so the list matches the entries created by mnuSettLoc_Click.
                For i As Integer = 0 To psmSettingsLocal.Count - 1
                    MoveNode(dTree, "SYS_SETTINGS" & psmSettingsLocal.Item(i).NameSett, False)
                Next
            Catch
            End Try
            Try
                dTree.SelectedNode = dTree.Nodes(0)
            Catch
            End Try
        ElseIf cat = "База данных материалов" Then
            Try
                GlobalDB_.psmdb_load_category_to_list("База данных", dTree, 29)
            Catch
            End Try
        ElseIf cat = "Шапки профильных таблиц" Then
            MoveNode(dTree, "SHAPKY_KEY", False)
            ExpandLastNode = True
        ElseIf cat = "Основные штампы" Then
            ' Nodes are created here directly rather than through MoveNode; each one shares the
            ' same key, shows the stamp name and uses image 24 for both normal and selected state.
            dTree.Nodes.Clear()
            Dim nod As TreeNode
            For i As Integer = 0 To oSHT.Count - 1
                nod = dTree.Nodes.Add("Данные основного штампа", oSHT.Item(i).Name, 24, 24)
                nod.ForeColor = Drawing.Color.Blue
            Next
        End If

        If ExpandLastNode Then
            If expand Then
                Try
                    dTree.ExpandAll()
                Catch
                End Try
            End If
        End If
        ' Checks the shared CAT_CURR value instead of the cat parameter, so this collapse depends
        ' on state set outside this method.
        If CAT_CURR = "Исходные данные" Then
            Collapse_Node("SV_TRS")
        End If
    End Sub
#End Region

    Private Sub PLanFilterObj_ButtonClick(sender As Object, e As EventArgs) Handles PLanFilterObj.ButtonClick
        Dim TSBValue As ToolStripSplitButton
        TSBValue = CType(sender, ToolStripSplitButton)
        ' Each click on the button part flips CurrState and applies the new value to every
        ' drop-down item, so all filters are checked or cleared together.
        CurrState = Not CurrState
        'PreCheck работает только при click на кнопке
        'При click на стрелке Preckeck не обрабатывается
        For n As Integer = 0 To TSBValue.DropDownItems.Count - 1
            Dim mnuItems As ToolStripMenuItem
            mnuItems = CType(TSBValue.DropDownItems.Item(n), ToolStripMenuItem)
            mnuItems.Checked = CurrState
        Next
    End Sub

    Private Sub mnuSettLoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSettLoc.Click
        If psmSettingsLocal Is Nothing Then
            psmSettingsLocal = New List(Of SettingsLocal)
        End If
        Dim SetSys As New SettingsLocal

        Dim num As Integer = 1
        Dim NameSett$

        With psmSettingsLocal
            ' Worked example: with 2 entries and base name X the first try is X3; if X3 exists the
            ' retry sets X3 again and num becomes 2, the next clash gives X4, and so on until no
            ' entry matches.
            NameSett = SetSys.NameSett & (.Count + 1).ToString
LOOP_COMPARE:

            For i As Integer = 0 To .Count - 1
                ' Names are compared ignoring case and surrounding spaces, so "x3 " clashes with
                ' "X3".
                If .Item(i).NameSett.ToUpper.Trim = NameSett.ToUpper.Trim Then
                    NameSett = SetSys.NameSett & (.Count + num).ToString
                    num += 1
                    GoTo LOOP_COMPARE
                End If
            Next

            SetSys.NameSett = NameSett
            .Add(SetSys)
        End With

        ' The entry is saved after it is added to the list; the tree nodes are then rebuilt and
        ' the settings category is reselected without expanding.
        SetSys.Save()

        COMM_CREATE_NODE_FOR_LOCAL_SETTINGS()
        CAT_SELECT(CType(Cat_Settings.Tag, String), False)
    End Sub

#Region "Начало Блок планов сетей "

    Private Sub mnuAddPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolFolders.Click, mnuAddPlan.Click
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_FILEPLAN_MAKE)
        Dim m_count As Integer = CInt(ObjAcfNet.acadnet_document_GetCount)
        ' A drawing with any primitives stops the command; the user must empty the file and run it
        ' again.
        If m_count > 0 Then
            psm_Msg_Box("Текущий файл содержит примитивы (" & m_count & "шт.)" & vbCrLf &
                        "Если Вы хотите собрать план в текущий файл, то " & vbCrLf &
                        "удалите все примитивы AutoCAD.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        ElseIf isExistBlocks() Then
            Dim Res As MsgBoxResult = psm_Msg_Box("Текущий файл уже содержит описание блоков. " & vbCrLf &
                                                  "Если Вы хотите собрать план в текущий файл, то " & vbCrLf &
                                                  "воспользуйтесь командой в меню AutoCAD (Файл\Утилиты\Очистить)." & vbCrLf &
                                                  "Если команда (Файл\Утилиты\Очистить) не помогла, то " & vbCrLf &
                                                  "укажите ДА, и программа Профиль" & vbCrLf &
                                                  "попытается удалить описание блоков." &
                                                  "Перед именем блока, который Профиль не сможет удалить, " & vbCrLf &
                                                  "будет добавлен символ ""*""", MsgBoxStyle.YesNo, "ПС Профиль")
            ' Both answers end the command; Yes only attempts to delete block definitions, and
            ' plan building needs a new start.
            If Res = MsgBoxResult.Yes Then
                ObjAcfNet.ACADNET_BLOCKS_CAN_DELETE()
            End If
            Exit Sub
        End If

        Dim DlgR As New FrmReNameBlk
        ' The main form is hidden and the rename dialog is shown modeless with the desktop as its
        ' parent; a failure of SetParent is ignored and the dialog still opens.
        Me.Hide()
        Try
            SetParent(DlgR.Handle, GetDesktopWindow())
        Catch ex As Exception
        End Try
        DlgR.Show()
    End Sub

#End Region

#Region "Начало Блок просчета профиля"
    Private Sub TmrCalcProfil_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrCalcProfil.Tick
        ' TikCalc counts ticks since it was last reset, and the label shows that count while the
        ' calculation runs.
        TikCalc += 1
        Me.LSelectObj.Text = "Ожидайте окончания расчета профиля (" & TikCalc.ToString & ")"
    End Sub
#End Region

End Class
