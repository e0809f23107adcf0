' Rebuilds a route's profile when a tree node is selected, and sets up the data tree's context
' menu. INTF_COMM_CALC_BLACK_ZEM walks the active route's axis one segment at a time with a
' running offset, building black-ground lines and then one relief with its datum level.
' Refresh_profil_FOR_NODE_SELECT finds the route whose axis ID occurs in the selected node's Tag
' and makes it active. It then recalculates the profile, through the CAD command object or
' directly when FromExeLoad is set, and saves it. The mouse-down handler chooses menu items from
' node text and sets the FL_UPDT_* flags, which TrsUpdate_Click reads and then clears.
Imports System.Windows
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports obmevel.psm_knl

Partial Public Class FrmMain
    Inherits Form


    ''' <summary>
    ''' Builds ground lines for each axis segment of the active route and merges them into one
    ''' relief. From that relief it fills Ords and RangeBlackGround, and it can also set _UGor and
    ''' run SET_ZLOJENIE once.
    ''' </summary>
    Public Sub INTF_COMM_CALC_BLACK_ZEM()
        ' offX adds up the lengths of the segments already processed, so each segment is mapped at
        ' its start position. For example, with lengths 40 and 25, the second segment starts at 40
        ' and the third at 65.
        Dim offX As Double = 0
        Dim segCount As Integer = 0
        Dim segLines, segTrgs As psm_Kernel.arrPikets
        Dim profSeg, profBase As psm_Kernel.piket
        Dim groundLines As psm_Kernel.arrPikets
        Dim seg As psm_Kernel.piket
        Dim relef As psm_Kernel.piket

        With psm_Global.psm_Vars.ActiveTrassa.AXE
            .Reset()
            While .MoveNext()
                seg = .GetCurrentSegment()
                segTrgs = psm_User.functions.SelectTrgsForLine(seg, 0)
                segLines = seg.GetLines(segTrgs)
                groundLines = psm_User.functions.Make_Profil_BlackGround(psm_Global.psm_Vars.ActiveTrassa.AXE, offX, .Current, segLines, psm_Global.psm_Vars.ActiveTrassa.ms)
                ' profSeg and profBase are computed before offX grows, so both use the segment's
                ' start offset. Moving the increment above these calls would shift them by one
                ' segment length.
                profSeg = .PlanToProfil(psm_Global.psm_Vars.ActiveTrassa.ms, offX, .Current, seg.Copy(True), Nothing, 0)
                profBase = .PlanToProfil(psm_Global.psm_Vars.ActiveTrassa.ms, offX, .Current, seg.base.Copy(True), Nothing, 0)
                If Not (psm_Global.psm_Vars.ActiveTrassa.AXE.Current Is Nothing) Then
                    offX += .Current.Len(Nothing)
                End If
                .Current.ProfLines = psm_User.functions.Profil_Ground_InsertZaplatka_(profSeg, profBase, groundLines)
                segCount += 1
            End While
        End With

        With psm_Global.psm_Vars.ActiveTrassa
            ' This runs only after every segment has been given its ProfLines, so the union sees
            ' the whole axis.
            relef = psm_User.functions.UnionLines(.AXE)
            psm_User.functions.Profil_CorrectH_Zaplatka_(relef)
            .RelefLines.Add(relef)
            .Ords = .AXE.PlanToProfil(.ms, 0, Nothing, Nothing, .RelefLines, 0)
            .RangeBlackGround = psm_User.functions.GetRangeGroundBlack(relef)
            ' Recomputes the datum when it is unset (0) or equals the value that an error height
            ' minus Hprof would give. The datum is the top ground height minus Hprof, rounded and
            ' then snapped down to a multiple of StepUG. Example: H1.H 142.6 and Hprof 5 give 138;
            ' with StepUG 5, 138 \ 5 = 27, so the datum is 135. Math.Round uses banker's rounding,
            ' so 136.5 becomes 136.
            If ._UGor = 0 Or ._UGor = psm_function_system.HErrVAl() - psm_Global.psm_Vars.psmSettings.Hprof Then
                ._UGor = Math.Round(.RangeBlackGround.H1.H - psm_Global.psm_Vars.psmSettings.Hprof)
                If psm_Global.psm_Vars.psmSettings.StepUG <> 1 Then
                    ._UGor = (CLng(.Ugor) \ psm_Global.psm_Vars.psmSettings.StepUG) * psm_Global.psm_Vars.psmSettings.StepUG
                End If
            End If
            ' Runs only when a real ground height was found, and only once, because SetEdit = 1
            ' blocks later calls. It covers pipe indices 0 to Trubs.Count - 1.
            If .RangeBlackGround.H1.H > psm_function_system.HErrVAl() And .SetEdit = 0 Then
                .SET_ZLOJENIE(2, {0, psm_Global.psm_Vars.ActiveTrassa.Trubs.Count - 1}, -1.2)
                .SetEdit = 1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns counts for existing, project and project-remote crossings. Remote ones are also
    ''' counted as project. Example: one existing crossing plus two project crossings, one of them
    ''' remote, gives "Сущ:1  Пр:2   [публ:1]".
    ''' </summary>
    Function psm_Trassa_Peres_Counts(Trs As psm_Kernel.Trassa) As String
        Dim counts(2) As Long
        counts(0) = 0
        counts(1) = 0
        counts(2) = 0

        For i = 0 To Trs.Pereses.Count - 1
            Dim per = Trs.Pereses.Item(i)
            If Not per.IsProject Then counts(0) += 1
            If per.IsProject Then counts(1) += 1
            If per.IsProject And per.FL_IS_REMOTE Then counts(2) += 1
        Next

        Return "Сущ:" & counts(0) & "  Пр:" & counts(1) & "   [публ:" & counts(2) & "]"

    End Function

    ''' <summary>
    ''' Activates the first route in CollTrs whose axis ID occurs in the selected node's Tag,
    ''' recalculates its profile, saves it and returns. If no route is fully processed, it can
    ''' instead set the node image when refreshimage is set.
    ''' </summary>
    Sub Refresh_profil_FOR_NODE_SELECT(senderTree As Object, refreshimage As Boolean, ByRef CollTrs As psm_Kernel.Trasses, flRemoveTrs As Boolean)
        ' Set to True when the axis primitive's layer is locked. It is only reassigned when the
        ' CAD lookup succeeds, so on a failed lookup it keeps the previous route's value. It stays
        ' False when flRemoveTrs is True.
        Dim fl_trasses_notAddAXE = False
        Dim SelTreeNode As TreeNode = senderTree.SelectedNode

        Dim shp_id As String
        For ColTrsIndex = 0 To CollTrs.Count - 1

            If flRemoveTrs = False Then
                If CollTrs.Item(ColTrsIndex).AXE Is Nothing Then
                    psm_function_system.psm_Msg_Box("нет оси сети """ & CollTrs.Item(ColTrsIndex).SolutionName & """ на чертеже", MsgBoxStyle.OkOnly, "ПС Профиль")
                    ' The loop exits right after the removal because the For bound was fixed
                    ' before the collection shrank.
                    CollTrs.Remove(ColTrsIndex)
                    Lst_Comms_Add("Нет элемента оси на чертеже для выбранной сети")
                    Exit For
                Else
                    shp_id = CollTrs.Item(ColTrsIndex).AXE.ID
                    If Not (FromExeLoad) Then
                        Try
                            Dim shp = psm_acad_Global.ObjAcfNet.acadnet_Primitive_GetByHandle(shp_id)
                            fl_trasses_notAddAXE = psm_acad_Global.ObjAcfNet.acadnet_Layer_isLock_ByName(shp.Layer)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If

            ' This is a substring match on the Tag, so a node whose Tag lists several IDs can
            ' match any of them.
            If Not (psm_atm.psm_sys.Str_FindSubStr(CStr(SelTreeNode.Tag), CollTrs.Item(ColTrsIndex).AXE.ID, True, 0)) Then
                GoTo lbl_continue
            End If

            Call Picture_Project_AnimateReset()
            ' A POS zone chosen belongs to the route it was chosen on; another route lets it go.
            If CollTrs.Item(ColTrsIndex) IsNot psm_Global.psm_Vars.ActiveTrassa Then psm_Global.psm_Vars.CurrPOS_uch = Nothing
            ' Local routes are activated with the toolbar enabled. Remote ones (flRemoveTrs) go
            ' through SetActiveTrassaRemote with ToolProfil disabled.
            If Not (flRemoveTrs) Then
                Call _SetActiveTrassa(CollTrs.Item(ColTrsIndex).AXE.ID, CollTrs, flRemoveTrs)

                ToolProfil.Enabled = True
                tbProfilOutAcad.Enabled = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                CommMakeTrgMdel_red.Enabled = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                tbprofil_refresh.Enabled = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                tbSelected.Enabled = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                btnRedConstructor.Enabled = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                OUT_Num.Enabled = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                Dim ls = psm_Global.psm_Vars.ActiveTrassa.GetMyEditHistory()
            Else
                SetActiveTrassaRemote(CollTrs.Item(ColTrsIndex).AXE.ID)
                ToolProfil.Enabled = False
            End If

            Forms_SetLatsItems()
            ' With a locked axis layer, recalculation is skipped and the loop goes on to the
            ' remaining routes. The node then gets the "Trs_close.bmp" image.
            If fl_trasses_notAddAXE = False Then
                If Not (FromExeLoad) Then
                    psm_acad_Global.ObjAcfNet.acadnet_Project_reload_activeTrassa(flRemoveTrs)
                    psm_acad_Global.ObjAcCmd.COMM_CALC_PROFIL(True, True)
                Else
                    INTF_COMM_CALC_PROFIL(True, True)
                End If
                ' Drawing, sketch calculation and saving happen only when SetPropSelect accepts
                ' the active route.
                If SetPropSelect(psm_User.functions.ActiveTrassaE()) Then
                    Me.tabImage.Text = "Профиль: " & psm_Global.psm_Vars.ActiveTrassa.SolutionName & "  "
                    Try
                        Call Picture_Draw_Fit_All(False)
                    Catch ex As Exception
                        psm_function_system.psm_Msg_Box("Ошибка выравнивания четрежа по области вывода", MsgBoxStyle.OkOnly, "ПС Профиль")
                    End Try

                    ' Local data is saved and crossing decorations are loaded only for a local
                    ' route opened from CAD. On this path, sketch-calculation errors are ignored.
                    ' On the other path, errors from ESKIZ_CALC propagate.
                    If flRemoveTrs = False And Not (FromExeLoad) Then
                        Try
                            Call psm_Global.psm_Vars.ActiveTrassa.ESKIZ_CALC(False, True, False, False)
                        Catch ex As Exception

                        End Try

                        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_MainData()
                        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(False, True)

                        psm_Global.psm_Vars.ActiveTrassaIndex = ColTrsIndex
                        psm_acad_Global.ObjAcfNet.acadnet_Oformlenie_Peres_Xrec_Load(psm_Global.psm_Vars.ActiveTrassa)
                    Else
                        Call psm_Global.psm_Vars.ActiveTrassa.ESKIZ_CALC(False, True, False, False)
                        psm_Global.psm_Vars.ActiveTrassaIndex = ColTrsIndex
                    End If
                End If

                Call Calc_peres_AtiveTrassa_offX()
                ' Returning here means only one route is handled per call, and the node image
                ' below is not changed.
                Exit Sub
            End If
lbl_continue:
        Next
        ' This point is reached when no route matched, when the matching route's layer was locked,
        ' or when a missing axis ended the loop.
        If (refreshimage) Then
            If fl_trasses_notAddAXE Then
                psm_User.functions.SetNodeImage(SelTreeNode, "Trs_close.bmp")
            Else
                psm_User.functions.SetNodeImage(SelTreeNode, "del_obj.bmp")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by TreeData and dTree; sender is whichever tree was clicked.
    ''' </summary>
    Private Sub Events_TreeData_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeData.MouseDown, dTree.MouseDown
        Dim wTreex As TreeView

        wTreex = sender

        ' Every optional item is hidden first so the branches below only have to switch on the
        ' items for their own context.
        Me.mnuCopyTrs.Visible = False
        Me.mnuLocalDataUpdate.Visible = False
        Me.mnuCopySec.Visible = False
        Me.mnuLocalDataUpdate.Visible = False
        Me.mnuSettLoc.Visible = False
        Me.mnuAddPlan.Visible = False
        Me.mnuLoadShap.Visible = False
        Me.mnuAdd_trassa_fromFileDWG.Visible = False
        mnuTrassaDelete.Visible = False
        mnuTrassaRename.Visible = False
        mnuAdd_stamp.Visible = False
        mnuSecImport.Visible = False
        mnuCopyAsMove.Visible = False
        mnuDrawSecToDWG.Visible = False
        mnuAdd_trassa_fromFileXML.Visible = False

        If (e.Button = MouseButtons.Right) Then
            If (ActiveCAT = Me.Cat_Shapes.Tag) Then
                Me.mnuLoadShap.Visible = True
                pmnFunc.Show(sender, e.X, e.Y)
            ElseIf (ActiveCAT = "Основные штампы") Then
                mnuAdd_stamp.Visible = True
                pmnFunc.Show(sender, e.X, e.Y)
            Else

                ' Branches on node depth. A node two levels under "Профили проектируемых сетей" is
                ' a route. A child of a cross-section group is a section. A root node is a group.
                If Not (wTreex.SelectedNode Is Nothing) Then
                    If Not (wTreex.SelectedNode.Parent Is Nothing) Then
                        If Not (wTreex.SelectedNode.Parent.Parent Is Nothing) Then
                            If psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Parent.Parent.Text, "Профили проектируемых сетей", True, 0) Then
                                ' Copy, delete and rename are offered only while an active route
                                ' exists.
                                Dim spr0 = Not (psm_Global.psm_Vars.ActiveTrassa Is Nothing)
                                Me.mnuCopyTrs.Visible = spr0
                                mnuTrassaDelete.Visible = spr0
                                mnuTrassaRename.Visible = spr0

                                pmnFunc.Show(sender, e.X, e.Y)
                                Exit Sub
                            End If
                        End If
                        If psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Parent.Text, "Поперечники проекта", True, 0) Then


                            ' mnuCopySec.Tag and mnuCopyAsMove.Tag record the context for their
                            ' click handlers. The value is 0 for a project section, 1 for a
                            ' template, 2 for the project group root and 3 for the template group
                            ' root.
                            Me.mnuCopySec.Tag = 0
                            Me.mnuCopySec.Visible = psm_Global.psm_Vars.ActiveSecIndex <> -1
                            Me.mnuCopySec.Text = "Копировать сечение"
                            mnuCopyAsMove.Tag = 0
                            mnuCopyAsMove.Visible = psm_Global.psm_Vars.ActiveSecIndex <> -1
                            mnuCopyAsMove.Text = "Внести в шаблоны"
                            mnuDrawSecToDWG.Visible = True
                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub

                        ElseIf psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Parent.Text, "Шаблоны поперечников", True, 0) Then
                            Me.mnuCopySec.Tag = 1
                            Me.mnuCopySec.Text = "Копировать сечение"
                            Me.mnuCopySec.Visible = psm_Global.psm_Vars.ActiveSecIndex <> -1
                            mnuCopyAsMove.Tag = 1

                            mnuCopyAsMove.Visible = psm_Global.psm_Vars.ActiveSecIndex <> -1
                            mnuCopyAsMove.Text = "Внести в проект"


                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub
                        End If
                    Else
                        If psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Профили проектируемых сетей", True, 0) Then
                            Me.mnuAdd_trassa_fromFileDWG.Visible = True
                            mnuAdd_trassa_fromFileXML.Visible = True
                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub
                        ElseIf (psm_atm.psm_sys.Str_FindSubStr(CStr(wTreex.SelectedNode.Tag), "LOCAL_SEC", True, 0) Or psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Общие", True, 0)) Then
                            Me.mnuSettLoc.Visible = True
                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub
                        ElseIf psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Проекты с моим участием", True, 0) Then
                            Me.mnuAddPlan.Visible = True
                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub
                        ElseIf psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Поперечники проекта", True, 0) Then
                            Me.mnuCopySec.Text = "Создать сечение"
                            Me.mnuCopySec.Tag = 2
                            Me.mnuCopySec.Visible = True
                            mnuSecImport.Visible = True
                            mnuDrawSecToDWG.Visible = True

                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub
                        ElseIf (psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Шаблоны поперечников", True, 0)) Then

                            Me.mnuCopySec.Text = "Создать сечение"
                            Me.mnuCopySec.Tag = 3
                            Me.mnuCopySec.Visible = True
                            mnuSecImport.Visible = True
                            pmnFunc.Show(sender, e.X, e.Y)
                            Exit Sub

                        End If
                    End If

                    ' Reached by nodes that matched no earlier branch. Each right-click that gets
                    ' here resets all three flags, and TrsUpdate_Click reads them later. If
                    ' several texts match, the last assignment of mnuLocalDataUpdate.Text wins.
                    FL_UPDT_AXE = psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Профили проектируемых сетей", True, 0)
                    FL_UPDT_TRG = psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Элементы сущ. поверхности", True, 0)
                    FL_UPDT_CMM = psm_atm.psm_sys.Str_FindSubStr(wTreex.SelectedNode.Text, "Участки имеющихся сетей", True, 0)

                    If (FL_UPDT_AXE Or FL_UPDT_TRG Or FL_UPDT_CMM) Then
                        mnuLocalDataUpdate.Visible = True
                        If FL_UPDT_AXE Then mnuLocalDataUpdate.Text = "Обновить оси"
                        If FL_UPDT_TRG Then mnuLocalDataUpdate.Text = "Обновить элементы поверхности"
                        If FL_UPDT_CMM Then mnuLocalDataUpdate.Text = "Обновить имеющиеся сети"
                        pmnFunc.Show(sender, e.X, e.Y)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads whichever data sets the last context menu flagged and shows that set's info in the
    ''' property grid.
    ''' </summary>
    Private Sub TrsUpdate_Click(sender As Object, e As EventArgs) Handles mnuLocalDataUpdate.Click
        If (FL_UPDT_AXE) Then
            psm_acad_Global.ObjAcCmd.COMM_RELOAD_PROJAXE(True, True) 'сгружаю данные и обновляю дерево
            If Not (TreeData.SelectedNode Is Nothing) Then
                PropObj.SelectedObject = psm_Global.psm_Vars.PrTrasses.dialogInfo
            End If
        End If


        If (FL_UPDT_TRG) Then
            psm_acad_Global.ObjAcCmd.COMM_RELOAD_TREANGS() ''сгружаю данные и обновляю дерево
            If Not (TreeData.SelectedNode Is Nothing) Then
                PropObj.SelectedObject = psm_Global.psm_Vars.Treangles.dialogInfo
            End If
        End If


        If (FL_UPDT_CMM) Then
            psm_acad_Global.ObjAcCmd.COMM_RELOAD_EXCOMMS() ''сгружаю данные и обновляю дерево
            If Not (TreeData.SelectedNode Is Nothing) Then
                PropObj.SelectedObject = psm_Global.psm_Vars.ExComms.dialogInfo
            End If
        End If

        ' Flags are cleared so a later click cannot repeat a reload unless the menu sets them
        ' again.
        FL_UPDT_AXE = False
        FL_UPDT_TRG = False
        FL_UPDT_CMM = False

        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)
        ' ExpandAll would reopen the SV_TRS subnodes, so Collapse_Node must come after it.
        TreeData.ExpandAll() 'развернуть   
        Call Collapse_Node("SV_TRS") ''скрыть подузлы
        Forms_SetLatsItems()
    End Sub

    Private Sub PropObj_Paint(sender As Object, e As PaintEventArgs)
        Try

        Catch ex As Exception

        End Try
    End Sub

    Private Sub PropObj_Invalidated(sender As Object, e As InvalidateEventArgs)


    End Sub

    ''' <summary>
    ''' Receives the property grid's accessibility-help query and takes no action, so the event
    ''' keeps its default result.
    ''' </summary>
    Private Sub PropObj_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles PropObj.QueryAccessibilityHelp

    End Sub

End Class
