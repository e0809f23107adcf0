' Handles the main form's property-grid selection and its drawing toolbar buttons, and keeps the
' active route, the section selection flags and the command log in step with the drawing. A grid
' selection either raises one of the IsSel* flags for a dialog-backed property or records the
' selected row's name path into DescrSel. Each toolbar handler calls TIMER_SET(False), usually
' hides the form, runs an ObjAcCmd command, often repeating it while it returns True, then shows
' the form and calls TIMER_SET(True). Route loading writes a separator line to LstComms, which
' Forms_SetLatsItems later scrolls back to.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Kernel
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


#Region "Desciptors"


#Region "Changes select in property grid"

    'Получаем данные выбранного в property грид параметра
    Private Sub Events_ObjData_SelectedGridItemChanged(sender As Object, e As SelectedGridItemChangedEventArgs) Handles PropObj.SelectedGridItemChanged

        ' DescrSel is emptied first, so a category row, a flagged selection or any swallowed
        ' exception leaves it blank.
        DescrSel.clear()

        Try

            If ActiveTrassa IsNot Nothing Then
                ' The active route's AutoUpdate value is saved on every selection change, before
                ' anything below can fail.
                OLD_VAL_PUB_UPD = ActiveTrassa.AutoUpdate
            End If


            Dim d As System.ComponentModel.PropertyDescriptor = e.NewSelection.PropertyDescriptor
            ' A category row has no descriptor, so no selection flag applies to it.
            If d Is Nothing Then
                IsSelPiks_ = False
                IsSelPiks_RED = False
                IsSelList = False
                IsSelDorg = False
                IsSelBlok_ = False
                IsSelBlok_red = False
                IsSelBAtt = False
                IsSelcadT = False
                IsSelectPSL = False
                Exit Try
            End If
            If uActiveSec IsNot Nothing Then

                ' Both names are compared in upper case, so "Dist" and "DIST" also match. All six
                ' Truba members of the active section get the same TypeSize.
                If UCase(d.Name) = UCase("dist") Then
                    uActiveSec.Truba1.DIST.TypeSize = "dst"
                    uActiveSec.Truba2.DIST.TypeSize = "dst"
                    uActiveSec.Truba3.DIST.TypeSize = "dst"
                    uActiveSec.Truba4.DIST.TypeSize = "dst"
                    uActiveSec.Truba5.DIST.TypeSize = "dst"
                    uActiveSec.Truba6.DIST.TypeSize = "dst"

                End If

                If UCase(d.Name) = UCase("dist_axe") Then
                    uActiveSec.Truba1.DIST_AXE.TypeSize = "axe"
                    uActiveSec.Truba2.DIST_AXE.TypeSize = "axe"
                    uActiveSec.Truba3.DIST_AXE.TypeSize = "axe"
                    uActiveSec.Truba4.DIST_AXE.TypeSize = "axe"
                    uActiveSec.Truba5.DIST_AXE.TypeSize = "axe"
                    uActiveSec.Truba6.DIST_AXE.TypeSize = "axe"

                End If

            End If


            ' Every flag is recomputed from the selected descriptor's name, so the flag from the
            ' previous selection never carries over.
            IsSelPiks_ = psm_sys.Str_FindSubStr(d.Name, "WSDIAPIKETS", True, 3)

            IsSelPiks_RED = psm_sys.Str_FindSubStr(d.Name, "WSDIAPIKETS_RED", True, 3)


            IsSelList = psm_sys.Str_FindSubStr(d.Name, "DICTDIALAYERS", True, 0)

            IsSelDorg = psm_sys.Str_FindSubStr(d.Name, "wsDiaDorogs", True, 0)

            IsSelBlok_ = psm_sys.Str_FindSubStr(d.Name, "wsDialogBloks", True, 0)

            IsSelBlok_red = psm_sys.Str_FindSubStr(d.Name, "wsDialogBloks_RED", True, 0)
            ' "wsDialogBloks_RED" also contains "wsDialogBloks", so the red flag wins by clearing
            ' the plain one. The two piket flags get no such clearing.
            If IsSelBlok_red = True Then IsSelBlok_ = False

            IsSelBAtt = psm_sys.Str_FindSubStr(d.Name, "wsDialogATT", True, 0)

            IsSelcadT = psm_sys.Str_FindSubStr(d.Name, "wsDiaacadTypes", True, 0)

            IsSelectPSL = psm_sys.Str_FindSubStr(d.Name, "wsDiaPikSL", True, 0)


            ' IsSelectPSL is not part of this test, so a PSL selection still records its names
            ' into DescrSel.
            If IsSelList Or IsSelPiks_ Or IsSelPiks_RED Or IsSelDorg Or IsSelBlok_ Or IsSelBlok_red Or IsSelBAtt Or IsSelcadT Then


            Else

                ' Names are recorded only while a section is active, meaning ActiveSecIndex is not
                ' -1.
                If ActiveSecIndex <> -1 Then


                    Try
                        Dim sel_g As GridItem = e.NewSelection
                        Try
                            ' Each assignment walks one level further up the grid. A parent with
                            ' no descriptor throws and stops the walk, but the fields set before
                            ' it are kept. For a property two levels deep, ParamName and
                            ' SubObjName are filled and ObjectName stays cleared.
                            DescrSel.ParamName = sel_g.PropertyDescriptor.Name
                            DescrSel.SubObjName = sel_g.Parent.PropertyDescriptor.Name
                            DescrSel.ObjectName = sel_g.Parent.Parent.PropertyDescriptor.Name
                        Catch ex As Exception
                        End Try
                        sel_g = Nothing

                    Catch ex As Exception

                    End Try

                End If

            End If

            d = Nothing

        Catch ex As Exception

        End Try


    End Sub
#End Region

#End Region

#Region ""

    'Удаление треангуляции
    Private Sub Tbtn_deleteAllTrgs_Click(sender As Object, e As EventArgs) Handles Tbtn_deleteAllTrgs.Click
        TIMER_SET(False)
        ' The usage statistic is logged before the deletion. The project axis is then reloaded,
        ' and the log is scrolled to the last separator.
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_TRG_DEL_ALLAUTO)
        ObjAcCmd.COMM_DELETE_ALL_TREANGS()
        ObjAcCmd.COMM_RELOAD_PROJAXE(False, True)
        Forms_SetLatsItems()
        TIMER_SET(True)
    End Sub
#End Region

    Private Sub addTrg3Points_ButtonClick(sender As Object, e As EventArgs) Handles addTrg3Points.ButtonClick
        TIMER_SET(False)

        ObjAcCmd.COMM_STATISTIC_ADD(STAT_TRG_ADD)

        ' These flags are reset before the interactive command, so an earlier red-mode or
        ' terrain-type run does not affect it.
        psm_Vars.flFisrstOperationWithAddTrg = False
        ForRed = False
        psm_Vars.DefinTypeZem = False
        Me.Visible = False
        psm_Vars.LastFixedValPiketH1orH1 = -1
        Dim RES As Object
        ' The command runs at least once and repeats while it returns True, so one click can add
        ' several triangles. RES is an Object and is converted to Boolean at each test.
        Do
            RES = ObjAcCmd.COMM_ADD_TREANG_OLD(ForRed)
        Loop While RES
        ' The object index is rebuilt once, after the whole run of additions.
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)
        Me.Visible = True
        TIMER_SET(True)

    End Sub



#Region "events in buttons and panels"

    Private Sub tb_addTreang_Click(sender As Object, e As EventArgs) Handles addTrgAndGrani.Click
        TIMER_SET(False)

        ObjAcCmd.COMM_STATISTIC_ADD(STAT_TRG_ADD)

        psm_Vars.flFisrstOperationWithAddTrg = False
        ForRed = False
        psm_Vars.DefinTypeZem = False

        ' The two face layers get their lineweight set before the single COMM_DO_TRG call and are
        ' hidden afterwards.
        ObjAcfNet.acadnet_Layer_SetLW("_PSM_TRG_GRANI_BLK")
        ObjAcfNet.acadnet_Layer_SetLW("_PSM_TRG_GRANI_RED")


        Me.Visible = False
        psm_Vars.LastFixedValPiketH1orH1 = -1
        ObjAcCmd.COMM_DO_TRG(ForRed)

        Me.Visible = True

        ObjAcfNet.acadnet_Layer_SetVisible_byName("_PSM_TRG_GRANI_BLK", False)
        ObjAcfNet.acadnet_Layer_SetVisible_byName("_PSM_TRG_GRANI_RED", False)


        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)
        TIMER_SET(True)
    End Sub
#End Region


    Public Function Forms_CreateOrGetRoot(ByVal KEY As String, ByVal TEXT As String, ByVal ImKey As String) As TreeNode
        Try
            Dim n As TreeNode
            ' The node is looked up by key, so repeated calls with the same KEY return the
            ' existing root instead of adding a duplicate. New and existing roots are both
            ' coloured blue. On error the message is shown and Nothing is returned.
            If Not TreeData.Nodes.ContainsKey(KEY) Then
                n = TreeData.Nodes.Add(KEY, TEXT, ImKey, ImKey)

            Else
                n = TreeData.Nodes(KEY)
            End If
            If n IsNot Nothing Then
                n.ForeColor = System.Drawing.Color.Blue
            End If
            Forms_CreateOrGetRoot = n
        Catch ex As Exception
            MsgBox("Ошибка 239" & ex.Message)
            Return Nothing
        End Try
    End Function

    Sub Forms_SetLatsItems()
        ' The scan runs from the end, so the list scrolls to the last separator line, the same
        ' string _SetActiveTrassa writes at the start of each load. If no separator exists,
        ' TopIndex is left unchanged.
        For i As Integer = LstComms.Items.Count - 1 To 0 Step -1
            If LstComms.Items.Item(i).ToString = "________________________________" Then
                LstComms.TopIndex = i
                Exit For
            End If
        Next
    End Sub


    Private Function SetActiveTrassaRemote(ByVal IDaxeTrassa As String) As Integer

        ' This is a linear search on AXE.ID. When no ID matches, the function returns Integer's
        ' default 0 and ActiveTrassa is left as it was.
        For n As Integer = 0 To psm_Vars.SvTrasses.Count - 1
            If IDaxeTrassa = psm_Vars.SvTrasses.Item(n).AXE.ID Then
                ActiveTrassa = psm_Vars.SvTrasses.Item(n)
                Return n
            End If
        Next

    End Function
    Private Sub _SetActiveTrassa(ByVal IDaxeTrassa As String, ByRef collTRs As Trasses, ByVal FlRemoteTrs As Boolean)
        Lst_Comms_Add("________________________________")
        Lst_Comms_Add("Загрузка координат оси проектируемой сети " & Now())
        ActiveTrassa = collTRs.FindById(IDaxeTrassa)

        If ActiveTrassa IsNot Nothing Then
            Dim FlRemoveIF As Integer = 0

            ' When FromExeLoad is set, the route found by ID stays active, but its axis
            ' coordinates and stored data are not reloaded.
            If FromExeLoad Then
                Exit Sub
            End If

            ' FlRemoveIF starts at 0 and is checked only when the load returns no axis. A value of
            ' 1 makes the collection drop its Nothing axes.
            ActiveTrassa.AXE = ObjAcfNet.acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(IDaxeTrassa, 0.01, FlRemoveIF, True)

            If ActiveTrassa.AXE IsNot Nothing Then
                ObjAcfNet.acadnet_Trassa_GetXdata(ActiveTrassa)
                ObjAcfNet.acadnet_Project_XRec_Load(ActiveTrassa)

                ' AXE is checked again after the Xdata and XRec loads. Only this branch returns
                ' with the route kept; every other path falls through to clear ActiveTrassa and
                ' log "not found".
                If ActiveTrassa.AXE IsNot Nothing Then
                    Lst_Comms_Add("Считаны координаты с объекта: id = " & ActiveTrassa.AXE.ID)
                    Forms_SetLatsItems()
                    Exit Sub
                End If
            Else
                If FlRemoveIF = 1 Then
                    collTRs.RemoveAxe_IsNothing()
                End If
            End If
        End If
        ActiveTrassa = Nothing
        Lst_Comms_Add("Элемент оси сети не найден на чертеже (id = " & IDaxeTrassa & ")")
        Forms_SetLatsItems()
        Exit Sub
    End Sub
#Region ""
    Private Sub tb_arc_pikets_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click, tb_arc_pikets.Click
        TIMER_SET(False)

        ' The button Tag selects the mode. Tags 1 and 2 log different statistics, and the same
        ' value is passed on to COMM_ADD_PIKETS.
        Dim pikMode As Object = CType(sender, Windows.Forms.ToolStripButton).tag
        If pikMode = 1 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_DOP)
        If pikMode = 2 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_TRG_DOP)

        Me.Hide()
        psm_Vars.LastFixedValPiketH1orH1 = -1
        Dim res As Object
        Do
            res = ObjAcCmd.COMM_ADD_PIKETS(pikMode, False)
        Loop While res
        Me.Show()

        TIMER_SET(True)
    End Sub

    Private Sub tb_add_piket_red_Click(sender As Object, e As EventArgs) Handles tb_add_piket_red.Click
        TIMER_SET(False)

        ObjAcCmd.COMM_STATISTIC_ADD(STAT_PIK_DOP)

        Me.Hide()
        psm_Vars.LastFixedValPiketH1orH1 = -1
        ' The loop body is empty because the condition itself runs the red-mode piket command. It
        ' runs at least once and repeats while it returns True.
        Do
        Loop While ObjAcCmd.COMM_ADD_PIKETS(1, True)
        Me.Show()

        TIMER_SET(True)
    End Sub

    Private Sub btnCommLine_Click(sender As Object, e As EventArgs) Handles btnCommLine.Click, btncommCircle.Click, E_btncommCircle.Click, btnCommTelRect.Click, btncommRect.Click, ToolStripButton10.Click

        TIMER_SET(False)
        Me.Hide()

        Dim kkey As Object = CType(sender, Windows.Forms.ToolStripButton).tag
        Try
            ' The button Tag is passed unchanged as the command key. An exception skips straight
            ' to cleanup, so the form is still shown again.
            ObjAcCmd.COMM_ADD_EXIST(kkey)
        Catch ex As Exception
            'функция закрыта, т.е. вставка по полыгону не допускается ПОЭТОМУ СРАЗУ ПЕРЕХОДИМ К ВЫХОДУ
        End Try
        ' CommAddProcess is cleared whether or not the command succeeded.
        If Not LastEditComm Is Nothing Then LastEditComm.CommAddProcess() = False
        Me.Show()
        TIMER_SET(True)
    End Sub


    'КНОПКА ПОВЕРХНОСТИ
    Private Sub Tb_pov_Click_1(sender As Object, e As EventArgs) Handles tb_pov.Click, ToolStripButton9.Click, ToolStripButton17.Click, ToolStripButton18.Click, BtnKotlovan.Click
        TIMER_SET(False)
        Me.Hide()
        ' Tags 0 to 4 each log one statistic. Any other tag logs nothing but is still passed to
        ' COMM_ADD_POVERH.
        Dim kkey As Integer = CType(sender, Windows.Forms.ToolStripButton).tag
        If kkey = 0 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_POV_ADD_ZABOR)
        If kkey = 1 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_POV_ADD_DORGA)
        If kkey = 2 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_POV_ADD_HOME)
        If kkey = 3 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_POV_ADD_RELSA)
        If kkey = 4 Then ObjAcCmd.COMM_STATISTIC_ADD(STAT_POV_ADD_KOTLOVAN)

        ' The condition is tested before each pass, so the command runs until it returns False.
        ' After each addition the point marker is deleted, except for tag 2.
        Do While ObjAcCmd.COMM_ADD_POVERH(kkey, False)
            If kkey <> 2 Then ObjAcCmd.COMM_DELETE_POINT_MARKER()
        Loop
        Me.Show()
        TIMER_SET(True)
    End Sub

#End Region

End Class
