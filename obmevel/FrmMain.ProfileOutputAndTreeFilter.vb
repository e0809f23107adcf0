' Handlers and helpers for the main form's toolbar, section library and category tree. Profile
' output checks the active route, corrects its sections, and asks the command object to write the
' profile. On success, the DWG list is refreshed from the output folder. Section copy, move and
' import change psm_lib or psm_lib_remote, then reload the "Конструкции поперечников" category
' through CAT_SELECT. Category buttons and the search box set the shared CAT_CURR and ManagerFlag,
' then reload through UPDATE_CATEGORY_DATA. MoveNode clones a node of TreeData into another tree
' and can prune it by the search text and the type filter menu.
Imports System.Collections.ObjectModel
Imports obmevel.psm_atm
Imports obmevel.psm_atm.psm_sys
Imports obmevel.psm_dc
Imports obmevel.psm_knl
Imports obmevel.psm_knl.Enums
Imports obmevel.psm_knl.igds
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Kernel

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    '''========================Картинка поперечника============================'''
    Private Sub ToolStripButton21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolLayerHide.Click
        '<command = <Operator=AcadNet
        '<name=Li_psm_CommCAT_C2D/>Li_psm_CommCAT_C2D/>
        '<title=Скрытие уникальных примитивов/>

        TmrRedraw.Enabled = False
        ' The redraw timer is off and the form is hidden while the user picks in the drawing; both
        ' are restored once the loop ends.
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_SET_HIDE_SLOY)

        Me.Visible = False
        Do
            Dim pickEntities As String = ""
            ' The loop repeats until a pick returns False, and each successful pick hides the
            ' layer of the picked entity.
            Dim picked As Boolean = ObjAcfNet.acadnet_Primitive_GetUserEnt(pickEntities, "Укажите на примитив, слой которого вы хотите скрыть...", "", False)
            If picked Then
                ObjAcfNet.acadnet_Layer_SetVisible_ByObj(pickEntities, False)
            Else
                Exit Do
            End If

        Loop
        Me.Visible = True
        TmrRedraw.Enabled = True
    End Sub

    Private Sub MnuSelctAllToolStripMenuItem_Click(sender As Object, e As EventArgs)
        psm_Msg_Box("выбрать все", MsgBoxStyle.OkOnly, "ПС Профиль")
    End Sub

    '' Выделение ввода Отметки начала при установленном флажке
    Private Sub txtZal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtZal.KeyPress
        ' Enter turns the text red only while one of the two start-point flags is checked.
        If tbInPnt.Checked Or TbInPnt_withoutColod.Checked Then
            If e.KeyChar = Chr(13) Then
                txtZal.ForeColor = Color.Red
            End If
        End If
    End Sub

    '' Выделение ввода Отметки начала при установленном флажке
    Private Sub txtZal_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZal.GotFocus
        ' Red is cleared on focus only when both flags are off, so it persists while either flag
        ' stays checked.
        If Not tbInPnt.Checked And Not TbInPnt_withoutColod.Checked Then
            If txtZal.ForeColor = Color.Red Then
                txtZal.ForeColor = Fore_BW_Color()
            End If
        End If
    End Sub

    Private Sub ToolStripButton22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton22.Click
        'Вкл| Выкл линейки

        BASE_COMM_PANEL_PROFIL_INIT(sender)
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_CALL_LINEYKA)

        ' The ruler state flips on each click and the button's check mark mirrors it; switching
        ' off also resets the ruler picture.
        OnLineyka = Not OnLineyka
        CType(sender, ToolStripButton).Checked = OnLineyka
        If Not OnLineyka Then Picture_lineyka_reset()
    End Sub

    Private Sub mnuCopySec_Click(sender As Object, e As EventArgs) Handles mnuCopySec.Click
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_SEC_COPY)

        Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim [lib] = IIf(mnu.Tag = 0, psm_lib, psm_lib_remote)

        ' Tag picks the action: 0 copies within psm_lib, 1 copies within psm_lib_remote, 2 and 3
        ' create a new section in psm_lib or psm_lib_remote with the Boolean argument True or
        ' False.
        Select Case mnu.Tag
            Case 0
                psm_User.functions.COMM_SEC_ADD_COPY(psm_lib, " копия", True)
            Case 1
                psm_User.functions.COMM_SEC_ADD_COPY(psm_lib_remote, " копия", False)
            Case 2
                psm_User.functions.COMM_SEC_ADD_CNEW(psm_lib, True, "Новое сечение")
            Case 3
                psm_User.functions.COMM_SEC_ADD_CNEW(psm_lib_remote, False, "Новое сечение")
        End Select
        mnu = Nothing


        ' Reloads the sections category so the list shows the changed library.
        CAT_SELECT("Конструкции поперечников", True)

    End Sub

    Private Sub mnuCopSecTemp_Click(sender As Object, e As EventArgs) Handles mnuCopyAsMove.Click
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_SEC_COPY)

        ' Tag 0 moves a section from psm_lib to psm_lib_remote; any other tag moves it the other
        ' way.
        If CType(sender, ToolStripMenuItem).Tag = 0 Then
            psm_User.functions.COMM_SEC_MOVE(psm_lib, psm_lib_remote, "", False)
        Else
            psm_User.functions.COMM_SEC_MOVE(psm_lib_remote, psm_lib, "", True)
        End If

        CAT_SELECT("Конструкции поперечников", True)
    End Sub


    Private Sub mnuImportSec_Click(sender As Object, e As EventArgs) Handles mnuSecImport.Click
        ' The dialog's Multiselect value is saved here and restored right after the dialog,
        ' because DiaOpen is shared with other commands.
        Dim Mult As Boolean = DiaOpen.Multiselect
        DiaOpen.Filter = "(Файлы поперечников)|*.xml"
        DiaOpen.InitialDirectory = sys_GetAppPathWork(True)
        DiaOpen.Multiselect = True

        Dim resp = DiaOpen.ShowDialog(Me)
        '' Возвращаем в исходное состояние
        DiaOpen.Multiselect = Mult

        Dim cnt As Integer = 0
        If resp = DialogResult.OK Then
            Dim LibLoader As New Sec_Clsses.Libs
            Dim [lib] As Sec_Clsses.Libs
            Dim sec As psm_Universal_Sec
            Dim secEx As psm_Universal_Sec

            '' Загрузка файлов (добавляется в загружаемое имя группы Идентификатор)
            For i = 0 To DiaOpen.FileNames.Count - 1
                ' Files that load as Nothing are skipped. Each section of file i is tagged with
                ' its 1-based file number, so section "A" from the second file becomes "A_(2)".
                [lib] = sys_Lib_Load(DiaOpen.FileNames(i))
                If [lib] Is Nothing = False Then
                    For Each sec In [lib].Secs
                        sec.Name &= "_(" & (i + 1).ToString() & ")"
                        '' добавить в новую библию
                        LibLoader.Secs.Add(sec)
                    Next
                End If
            Next

            Dim SecAddToBase As Boolean = True
            For Each sec In LibLoader.Secs
                ' On a name clash the existing entry gets "(0)" appended, only for the first
                ' match, and the imported section keeps its name; e.g. an existing "A_(2)" becomes
                ' "A_(2)(0)".
                For Each secEx In psm_lib.Secs
                    If sec.Name = secEx.Name Then secEx.Name &= "(0)" : Exit For
                Next
                psm_lib.Secs.Add(sec) : cnt += 1
            Next

        End If

        ' The local library is saved, and the count reported, only when at least one section was
        ' added.
        If cnt > 0 Then
            psm_Msg_Box("В базу добавлено " & cnt & " поперечников.", MsgBoxStyle.OkOnly, "ПС Профиль")
            psm_lib.SaveLocalDWG()
        End If

    End Sub

    '' показать | скрыть сервисную панель
    Private Sub ToolStripButton23_Click(sender As Object, e As EventArgs) Handles ToolShow_ServPan.Click
        setVisServiceGroupe(True)
    End Sub

    Private Sub ToolHide_ServPan_Click(sender As Object, e As EventArgs) Handles ToolHide_ServPan.Click
        setVisServiceGroupe(False)
    End Sub

    Public Sub setVisServiceGroupe(vis As Boolean)

        ' The service buttons and separators follow vis, while the show button takes the opposite
        ' state so exactly one of show/hide is visible.
        sep4.Visible = vis
        sep5.Visible = vis
        sep6.Visible = vis

        ToolOutPlan.Visible = vis
        toolLayerHide.Visible = vis
        toolImportExport.Visible = vis
        WizLoad.Visible = vis

        ToolFolders.Visible = vis

        ToolHide_ServPan.Visible = vis
        ToolShow_ServPan.Visible = Not vis


        If psmSettings IsNot Nothing Then
            ' The choice is persisted as "Да"/"Нет" and saved at once, only when settings are
            ' loaded.
            If vis Then psmSettings.ShowPan = "Да" Else psmSettings.ShowPan = "Нет"
            psmSettings.Save()
        End If
    End Sub

    Public Function ListFiles(aPath As String) As ReadOnlyCollection(Of String)
        'Контролируем наличие папки в возможных исключениях

        Dim FileEnum As ReadOnlyCollection(Of String)

        ' Returns Nothing both for a missing folder and for a failed listing. Otherwise it returns
        ' full paths of the folder's top-level files only.
        If FileIO.FileSystem.DirectoryExists(aPath) Then
            Try
                FileEnum = FileIO.FileSystem.GetFiles(aPath)

            Catch ex As Exception
                FileEnum = Nothing
            End Try
        Else
            Return Nothing
        End If
        Return FileEnum
    End Function

    Private Sub psm_profil_dwg_list_Refresh(Path As String)
        ' An empty path leaves the list and caption as they were.
        If Path = "" Then Exit Sub

        Dim FileEnum = ListFiles(Path)
        Dim str As String
        Dim f As String

        Try
            DwgBrowser.Clear()

            ' If ListFiles returned Nothing (a missing folder), this throws after Clear. The list
            ' stays empty and the tab caption shows its count.
            For i = 0 To FileEnum.Count - 1
                str = FileEnum(i)
                ' Mid is 1-based, so starting at Length-3 takes the last four characters; for
                ' "x.dwg" (length 5) it reads from position 2, giving ".dwg".
                If Mid(str, str.Length - 3, 4).ToUpper = ".DWG" Then
                    ' Only the file name relative to Path is shown in the list.
                    f = str.Replace(Path & "\", "")
                    DwgBrowser.Items.Add(f)
                End If
            Next

            tabDwgs.Text = "Профили в файлах AutoCAD [" & DwgBrowser.Items.Count & "]"
        Catch ex As Exception
            tabDwgs.Text = "Профили в файлах AutoCAD [" & DwgBrowser.Items.Count & "]"
        End Try
    End Sub

    Private Sub REFRESH_PROFIL_LIST(PathOut As String)
        DestPath.Text = PathOut
        psm_profil_dwg_list_Refresh(PathOut)
    End Sub

    Private Sub ToolStripSplitButton8_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tool_acadprofilOut.ButtonClick
        '<command
        '<name=Li_psm_prof_OUT_par_C2D/>Li_psm_prof_OUT_par_C2D/>
        '<command=120727/>

        COMM_REFRESH_PROFIL(False)
        ' The cancel flag is cleared before the checks and read again before output.
        prof_CancelProfil_OUT = False

        BASE_COMM_PANEL_PROFIL_INIT(sender)

        If ObjAcCmd Is Nothing Or ObjExec Is Nothing Then psm_Msg_Box("Объект с модулем вывода профиля не обнаружен.", MsgBoxStyle.OkOnly, "ПС Профиль") : Exit Sub

        Dim trs As Trassa = ActiveTrassa
        ' A nonzero check result or a failed section correction stops the command before anything
        ' is shown or written.
        Dim check As Integer = ObjExec.COMM_PROVERKA_PROFIL(trs)
        If check <> 0 Then Exit Sub


        '' Вывод Продольного профиля
        Dim result = ObjExec.trassa_Correct_sec(trs, True)
        If Not result Then Exit Sub

        If prof_ShowFormatky Then
            Dim FrmF As New FrmFormatky
            FrmF.mark.Text = "Профиль сети: """ & ActiveTrassa.SolutionName & """"
            FrmF.ShowDialog()
            ' Ticking NoShow turns off the format dialog for later profile outputs.
            prof_ShowFormatky = Not FrmF.NoShow.Checked
        End If

        L_Spec.Text = "Ожидайте, вывода профиля..."

        If prof_CancelProfil_OUT = False Then

            Dim outData As Boolean = prof_Profil_OUT_toFile
            Dim outPath As String = OUT_ROOT_FOLDER_PROFILES()

            ' A result of 0 means success; only then is the list refreshed, and it points at the
            ' route's subfolder under the output root.
            Dim outResult As Integer = ObjAcCmd.COMM_PROFIL_OUT(outPath, outData, True)
            If outResult = 0 Then

                REFRESH_PROFIL_LIST(outPath & "\" & trs.SolutionName)

            End If
        End If

        L_Spec.Text = ""
        Me.Show()

    End Sub

    Private Sub Profil_OUTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Profil_OUTS.Click
        '<command
        '<name=Li_psm_prof_Outs_grup_par_O2D/>Li_psm_prof_Outs_grup_par_O2D/>
        '<command=121338/>

        ''<<--- Вывод всех профилей пакета выбранного объекта
        ''     после вывода ПП производится вывод ПЛАНа в передаваемомб случае , если это ПЛАН,
        ''     либо в разрезе(ах)  для выбранном РОВ/колодца  и приписка листа для последующего вывода планшета-разреза
        ''<--- Выбор перечня профилей
        ''     Вывод в АС в область выдимости графики
        '' ---->>

        Dim FrmP As New FrmGrProfil
        '' сбросить разрешение вьода профиля/плана
        CanPrint = False
        ' Both permissions are cleared before the dialog, so only the dialog can enable printing
        ' in this call.
        CanPrintPlan = False
        '' отобразить форму выбора профилей
        FrmP.ShowDialog(Me)

        '' Разрешение на вывод как одной полилинии
        Dim outAsLines As Boolean = FrmP.flag_AsLine
        ' flag_AsLine is read before Dispose because the form's state is not used after that.
        FrmP.Dispose()

        If CanPrint Then
            ' Profil_Multy_Out stays True for the whole group loop and is cleared after both
            ' loops.
            Profil_Multy_Out = True

            For Each trs As Trasses In OutTrasses
                '' сбросить накопительную величину
                OutLastLen = 0
                ObjExec.COMM_PROFIL_GROUP_PRINT(trs, ReCalc_All, outAsLines)

            Next
        End If

        If CanPrintPlan Then
            For Each trs As Trasses In OutTrasses
                ObjExec.COMM_PLAN_OUT_VINOSKA(trs)
            Next
        End If
        Profil_Multy_Out = False
        CanPrint = False

    End Sub

#Region "Диапазон пикетов"
    Private Sub d_Diapazone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles d_Diapazone.Click
        ' The picket-range box is shown or hidden with the menu item's check state.
        GRB_DIA.Visible = d_Diapazone.Checked


        If GRB_DIA.Visible Then

        Else

        End If

    End Sub
    Private Sub GroupBox1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GRB_DIA.LostFocus
        Try
            ' Losing focus hides the box, and any error from the cast is ignored.
            CType(sender, Control).Visible = False
        Catch ex As Exception

        End Try
    End Sub
#End Region

    Private Sub ToolStripMenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem15.Click, ToolStripMenuItem14.Click, ToolStripMenuItem13.Click, ToolStripMenuItem12.Click, ToolStripMenuItem11.Click, ToolStripMenuItem10.Click, ЛюбоеToolStripMenuItem.Click
        Dim txt = CType(sender, ToolStripMenuItem).Text
        ' Numeric item text sets the count, e.g. "3" gives 3; non-numeric text such as "Любое"
        ' gives 0. The filter is then run with False and then True.
        If IsNumeric(txt) Then SecSelect_TCount = CInt(txt) Else SecSelect_TCount = 0
        SelectSecFiletr(False)
        SelectSecFiletr(True)
    End Sub


    Function FilterTypedTrassaAsRemove(trsTypeComm As String) As Boolean
        ' A bold first item means no type is filtered out.
        If cat_filterType.DropDownItems(0).Font.Bold = True Then Return False

        For i As Integer = 1 To cat_filterType.DropDownItems.Count - 1
            With cat_filterType.DropDownItems(i)
                ' A type is excluded when a non-bold item matches it after trimming and ignoring
                ' case. E.g. a non-bold "Gas" matches " gas ".
                If Not .Font.Bold And .Text.ToUpper.Trim = trsTypeComm.ToUpper().Trim Then Return True
            End With
        Next
        Return False
    End Function

    Public Sub MoveNode(ByRef dest As TreeView, KEY As String, Optional AsFilster As Boolean = False)
        Try

            ' A missing KEY makes nd Nothing and the clone throws; the outer Catch swallows it and
            ' dest is left unchanged.
            Dim nd As TreeNode = TreeData.Nodes(KEY)
            If KEY = "SV_TRS" Then
                nd.Collapse()
            End If

            ' The clone is added to dest, and the filter below then works on dest's first
            ' top-level node. That is the clone only when dest started empty.
            dest.Nodes.Add(nd.Clone)


            If AsFilster Then
                Dim NodesToDel As New List(Of TreeNode)

                '' Тип текстового фильтра
                Dim FindKey As String = cat_FinderKey.Text.Trim()

                Dim NewItemList As New List(Of String)

                ' Matches are only marked here and removed at the end, since removing nodes while
                ' iterating their collection would shift indices and break the loop.
                For Each nd_base As TreeNode In dest.Nodes(0).Nodes
                    '' поиск по текстовому начальному символьному ключу
                    If FindKey <> "" Then
                        Dim txt_nd As String
                        For sub_nd As Integer = 0 To nd_base.Nodes.Count - 1
                            txt_nd = nd_base.Nodes(sub_nd).Text
                            If Not Str_FindSubStr(txt_nd, FindKey, True, 0) Then
                                NodesToDel.Add(nd_base.Nodes(sub_nd))
                                ' The index is recorded as text so the type check below skips
                                ' nodes already marked by the text search.
                                NewItemList.Add(sub_nd.ToString)
                            End If
                        Next
                    End If

                    '' Проверка принадлежности типу 
                    Dim trsName As String
                    Dim trsX As Trassa
                    Dim del As Boolean
                    For sub_idx As Integer = 0 To nd_base.Nodes.Count - 1
                        trsName = nd_base.Nodes(sub_idx).Text
                        trsX = PrTrasses.FindByName(trsName)

                        ' Child nodes whose text names no known route are kept by the type filter.
                        If trsX Is Nothing Then Continue For

                        '' Фильтр удаляет выбранный тип трассы
                        del = FilterTypedTrassaAsRemove(trsX.TypeComm)
                        If del AndAlso NewItemList.IndexOf(sub_idx.ToString) = -1 Then NodesToDel.Add(nd_base.Nodes(sub_idx))

                    Next
                Next

                ' Marked nodes are removed from the end of the list back to the start.
                For i = NodesToDel.Count - 1 To 0 Step -1
                    NodesToDel(i).Remove()
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub


    '' Клик кнопок навигации на лев. панели
    Private Sub CAT_CLICK(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cat_Plans.Click, Cat_Shapes.Click, Cat_Secs.Click, Cat_Solutions.Click, Cat_Settings.Click, Cat_loaders.Click, Cat_DataBase.Click, Cat_OSN.Click
        txtPubFileName.Text = ""

        Dim bt As ToolStripButton = CType(sender, ToolStripButton)

        ' The Plans button toggles ManagerFlag, and any other button clears it. In both Plans
        ' cases CAT_CURR becomes the Plans tag, so a second click only flips the flag.
        If bt.Tag = Cat_Plans.Tag Then
            ManagerFlag = Not ManagerFlag
        Else
            ManagerFlag = False
        End If

        If Not ManagerFlag Then

            CAT_CURR = bt.Tag
        Else
            CAT_CURR = Cat_Plans.Tag
        End If
        UPDATE_CATEGORY_DATA(CAT_CURR)

    End Sub

    Private Sub UPDATE_CATEGORY_DATA(ByVal category As String)
        ' The property grid is cleared and re-enabled before the category reloads, so it shows
        ' nothing from the previous category.
        PropObj.SelectedObject = Nothing
        PropObj.Enabled = True
        CAT_SELECT(category, True)
    End Sub


    Private Sub cat_FinderKey_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cat_FinderKey.TextChanged
        ' Every change to the search text switches to the search category and reloads it.
        CAT_CURR = optFind.Tag
        UPDATE_CATEGORY_DATA(CAT_CURR)
    End Sub

    Private Sub GO_TO_HOME()                      'Уход на исходную
        CAT_CURR = Cat_Plans.Tag
        ' Unlike a Plans click, this sets ManagerFlag to True directly rather than toggling it.
        ManagerFlag = True
        UPDATE_CATEGORY_DATA(CAT_CURR)
    End Sub

    Public Sub TabManager(ByVal TabControl As TabControl, ByVal TabPage As Control, ByVal ShowHide As Boolean, ByVal Index As Integer)

        If ShowHide Then

            ' The page is inserted only if absent, so repeated show calls do not duplicate it; an
            ' Index beyond the current page count makes Insert throw.
            If TabControl.Contains(TabPage) = False Then
                TabControl.TabPages.Insert(Index, TabPage)
            End If
        Else

            If TabControl.Contains(TabPage) Then TabControl.TabPages.Remove(TabPage)

        End If
    End Sub

End Class
