' Reacts to edits made in the form's property grid and loads the form's startup data. The edit
' handler picks a branch by which shared object the grid's SelectedObject equals (settings,
' section, sheet, surface, existing network or route), writes the change to that object's store,
' and re-assigns SelectedObject so the grid shows the saved state. Route edits go through
' POST_DATA_TRASSA, which runs side effects keyed by the changed property name, recalculates and
' saves, then selects the route again. AUTO_LOAD drives startup loading through ObjAcCmd, and the
' tree helpers add project and local-settings nodes.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Vars"

#Region "Vars Main"
#End Region

#End Region

    ''' <summary>
    ''' Asks at most once per call: the first route of the same TypeComm whose ShapkaName differs
    ''' triggers the prompt. Yes sets dirsDiff, so that route and every later match are renamed and
    ''' saved without asking again. No returns before any route is changed. Routes that already
    ''' carry NameShpaka, including the caller's own route, never trigger the prompt.
    ''' </summary>
    Public Sub ReplaceShapkaName(NameShpaka As String, TypeComm As String)
        Dim dirsDiff As Boolean = False
        For Each trs As Trassa In psm_Vars.PrTrasses
            If trs.TypeComm = TypeComm AndAlso trs.ShapkaName <> NameShpaka Then

                If Not dirsDiff Then
                    If MsgBoxResult.Yes = psm_Msg_Box("Задать это имя шапки другим сетям типа " & TypeComm, MsgBoxStyle.YesNo, "ПС Профиль") Then
                        dirsDiff = True
                    Else
                        Return
                    End If

                End If

                If dirsDiff Then
                    trs.ShapkaName = NameShpaka
                    trs.SaveLocal_MainData()
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Only the first matching branch of the If/ElseIf chain runs. The ActiveTrassa block after it
    ''' runs for every edit whenever a route is active. Any exception not caught inside is reported
    ''' as "Ошибка 111".
    ''' </summary>
    Private Sub Events_PropObj_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles PropObj.PropertyValueChanged
        Dim str As String
        Try
            If PropObj.SelectedObject.Equals(psmSettings) Then
                ' Panel1's visibility follows Str_FindSubStr's test of the ShowCmd setting against
                ' "да".
                Panel1.Visible = Str_FindSubStr(psmSettings.ShowCmd, "да", True, 0)

                psmSettings.Save()

                Lst_Comms_Add("________________________________")
                Lst_Comms_Add("Обновление параметров настроек. " & Now)

            ElseIf PropObj.SelectedObject.Equals(uActiveSec) Then
                ' SecSelectNameParam keeps the name of the section property that was last edited.
                SecSelectNameParam = e.ChangedItem.PropertyDescriptor.Name

                If Str_FindSubStr(SecSelectNameParam, "Name", True, 0) Then
                    ' The section tree is reloaded only for name-like properties, so that its
                    ' labels match the new value.
                    psm_User.functions.COMM_RELOAD_SEC_TREE()
                End If

                ' A failure while recomputing MainNumberTrub is swallowed, so the section is still
                ' written back and saved below.
                Try
                    If Str_FindSubStr(SecSelectNameParam, "uTcount", True, 0) Then
                        uActiveSec.MainNumberTrub = uActiveSec.Get_DEFAULT_NumberTrubMAXD()
                    End If
                Catch ex As Exception
                End Try

                PropObj.SelectedObject = uActiveSec

                ' The edited section is written back at ActiveSecIndex into either the remote or
                ' the local library. Each library is then saved to its own target: local disk for
                ' remote, the DWG for local.
                If Me.IsRemoteSelectSec Then
                    psm_lib_remote.Secs(psm_Vars.ActiveSecIndex) = uActiveSec
                    psm_lib_remote.SaveLocalDisk()
                Else
                    psm_lib.Secs(psm_Vars.ActiveSecIndex) = uActiveSec
                    psm_lib.SaveLocalDWG()
                End If

            ElseIf PropObj.SelectedObject.Equals(ActiveSHT) Then
                oSHT.Save()

            ElseIf PropObj.SelectedObject.Equals(ActiveExPov) Then
                ObjAcfNet.acadnet_Poverh_SetXData(ActiveExPov)
                PropObj.SelectedObject = ActiveExPov
            ElseIf PropObj.SelectedObject.Equals(ActiveExComm) Then
                str = e.ChangedItem.PropertyDescriptor.Name
                If str.ToUpper = "DIAS_PERES" Then
                    Try
                        ' Specif is rebuilt from DiaS_peres with "," as separator. If this fails,
                        ' the previous Specif is kept.
                        ActiveExComm.Specif = Auto_default_SpecifDiametrs(ActiveExComm.DiaS_peres, ",")
                    Catch ex As Exception

                    End Try
                End If

                ObjAcfNet.acadnet_ExComm_setXdata(ActiveExComm)
                Lst_Comms_Add("________________________________")
                Lst_Comms_Add("Обновление данных в имеющейся сети (id = " & ActiveExComm.AXE.ID & ")  " & Now)
                PropObj.SelectedObject = ActiveExComm
            ElseIf PropObj.SelectedObject.Equals(ActiveTrassa) AndAlso Not ActiveTrassa Is Nothing AndAlso ActiveTrassaIndex <> -1 Then
                POST_DATA_TRASSA(ActiveTrassa, e.ChangedItem.PropertyDescriptor.Name, False)
                ' Case-insensitive comparison; renaming a header offers to apply the name to other
                ' routes of the same type.
                If e.ChangedItem.PropertyDescriptor.Name.ToUpper = "ShapkaName".ToUpper Then
                    ReplaceShapkaName(ActiveTrassa.ShapkaName, ActiveTrassa.TypeComm)
                End If

            End If

            If Not ActiveTrassa Is Nothing Then

                ' Handles a crossing network being edited inside the active route. The steps are:
                ' write its XData, recalculate the crossing, rebuild Specif if diameters changed,
                ' then read the XData back so the grid shows the recalculated values.
                If Not ActiveTrassa.GetEditPeresID = "-1" And PropObj.SelectedObject.Equals(ActiveTrassa.GetEditComm) Then

                    ObjAcfNet.acadnet_ExComm_setXdata(ActiveTrassa.GetEditComm)
                    ObjAcCmd.COMM_CALC_EXIST_PERES(ActiveTrassa.GetEditPeresID)
                    str = e.ChangedItem.PropertyDescriptor.Name
                    If str.ToUpper = "DIAS_PERES" Then
                        Try
                            ActiveTrassa.GetEditComm.Specif = Auto_default_SpecifDiametrs(ActiveTrassa.GetEditComm.DiaS_peres, ",")
                            ' The grid's object is updated as well, so the displayed Specif
                            ' matches without a reselect.
                            CType(PropObj.SelectedObject, Communic).Specif = ActiveTrassa.GetEditComm.Specif
                        Catch ex As Exception

                        End Try
                    End If

                    ObjAcfNet.acadnet_ExComm_GetXdata(ActiveTrassa.GetEditComm)
                    PropObj.SelectedObject = ActiveTrassa.GetEditComm
                End If

                Try
                    ' Segments and main data are saved only when the grid holds an EditorCommunic.
                    ' A failed save is reported to the user.
                    If TypeOf Me.PropObj.SelectedObject Is EditorCommunic Then
                        ActiveTrassa.SaveLocal_Data_Segments(True, True)

                        ActiveTrassa.SaveLocal_MainData()
                    End If
                Catch ex As Exception
                    psm_Msg_Box("Ошибка сохранения данных сети: " & vbNewLine & ex.Message, 0 + 0 + 0, "ПС Профиль")
                End Try
            End If
        Catch ex As Exception
            psm_Msg_Box("Ошибка 111: " & vbNewLine & ex.Message, 0 + 0 + 0, "ПС Профиль")
        End Try
    End Sub
    ''' <summary>
    ''' Each property-name test below is independent, so one name can trigger several blocks. Steps
    ''' that read or save use psm_Vars.ActiveTrassa even where trs is edited; the handler passes
    ''' ActiveTrassa itself, so the two refer to the same route there.
    ''' </summary>
    Public Sub POST_DATA_TRASSA(ByRef trs As psm_Kernel.Trassa, Pn As String, t2 As Boolean)
        Dim IdActive As String
        ' The active route's ID is captured up front; the "masx" block uses it to re-activate the
        ' same route after saving.
        IdActive = psm_Global.psm_Vars.ActiveTrassa.AXE.ID


        If Str_FindSubStr(Pn, "Edit_DobavkaLEN", True, 3) Then
            If Not psm_Vars.PrevPiketTrassa Is Nothing Then
                ' The start picket is linked to the previous route only when PrevPiketTrassa
                ' exists; otherwise the link is left unchanged.
                trs.StartPiket_IDTrassa = psm_Vars.PrevPiketTrassa.AXE.ID
            End If
        End If

        If Str_FindSubStr(Pn, "AutoUpdate", True, 3) Then
            ' Choosing "Не обновлять" offers to remove the publication file. Yes deletes it,
            ' ignoring delete errors, and clears the publication fields. No restores the previous
            ' value from OLD_VAL_PUB_UPD.
            If trs.AutoUpdate = "Не обновлять" Then
                Try
                    Dim fileUnpub As String = trs.PublicFile
                    If MsgBoxResult.Yes = psm_Msg_Box("Установка занчения ""Не обновлять"", означает снятие публикации сети на сервере. Файл публикации сети будет удален с локального сервера ПС Профиль. " & vbNewLine &
               " Удалить файл " & vbNewLine &
             fileUnpub & "?", MsgBoxStyle.YesNo, "ПС Профиль") Then

                        Try
                            IO.File.Delete(fileUnpub)
                        Catch ex As Exception

                        End Try
                        trs.PublicFile = ""
                        trs.ZakName = ""
                        trs.AutorName = "автор без имени "
                    Else
                        trs.AutoUpdate = psm_Vars.OLD_VAL_PUB_UPD
                    End If

                Catch ex As Exception

                End Try
            End If
        End If

        ' As used here, TrassaPiket.x carries the start height and TrassaPiket.y the end height.
        ' For a GNB route, the start value moves the control points and the segments are saved.
        ' Otherwise it becomes the first pipe's H1.H. Errors are ignored.
        If Str_FindSubStr(Pn, "HStart", True, 3) Then
            Try
                If trs.IsGNB Then

                    Dim pnt As New piket(0, trs.TrassaPiket.x, Nothing, Nothing, Nothing, Nothing, "")
                    trs.gnb_OffSetControlPnts(pnt)
                    trs.SaveLocal_Data_Segments(True, True)
                Else
                    trs.Trubs(0).AXE.H1.H = psm_Vars.ActiveTrassa.TrassaPiket.x
                End If
            Catch ex As Exception

            End Try

        End If

        If Str_FindSubStr(Pn, "DX1", True, 3) Then

            Try
                If trs.IsGNB Then
                    ' For GNB routes only, gnbPiket.x is passed as an offset for the control
                    ' points.
                    Dim pnt As New piket(trs.gnbPiket.x, 0, Nothing, Nothing, Nothing, Nothing, "")

                    trs.gnb_OffSetControlPnts(pnt)
                    trs.SaveLocal_Data_Segments(True, True)
                End If

            Catch ex As Exception

            End Try

        End If

        If Str_FindSubStr(Pn, "HEnd", True, 3) Then
            Try
                ' GNB routes skip the end-height assignment.
                If trs.IsGNB Then Exit Try

                ' The last pipe index comes from ActiveTrassa's pipe count; for example, 5 pipes
                ' gives index 4, whose base H1.H gets the end height.
                trs.Trubs(psm_Vars.ActiveTrassa.Trubs.Count - 1).AXE.base.H1.H = psm_Vars.ActiveTrassa.TrassaPiket.y
            Catch ex As Exception

            End Try


        End If

        ' Main data is saved before the inversion, slope, type and scale steps below change the
        ' route further.
        psm_Vars.ActiveTrassa.SaveLocal_MainData()

        If Str_FindSubStr(Pn, "InvertMake", True, 3) Then

            trs.Invert_CoordsTrubs()
        End If

        If Str_FindSubStr(Pn, "uklon", True, 3) Then

            trs.ESKIZ_CALC_BY_UKLON()
        End If

        If Str_FindSubStr(Pn, "typecomm", True, 3) Then

            trs.UpdateTypeComm(True)
        End If

        ' A scale change saves the segments and re-activates the route by the captured ID. It then
        ' refreshes the grid, profile and picture, and stores the current centre and mas_Global in
        ' the route's _StatImg. A failure in that last step is ignored.
        If Str_FindSubStr(Pn, "masx", True, 3) Then
            trs.SaveLocal_Data_Segments(False, True)
            _SetActiveTrassa(IdActive, PrTrasses, False)
            PropObj.SelectedObject = psm_User.functions.ActiveTrassaE()

            ObjAcCmd.COMM_STATISTIC_ADD(PSTAT_TRS_REFRESH)

            Refresh_Active_profil__(True, True)
            Picture_Draw_Fit_All(False)

            Try
                With PrTrasses.Item(ActiveTrassaIndex)
                    ._StatImg.CentrPnt = New System.Drawing.Point(PntCentr.X, PntCentr.Y)
                    ._StatImg.mas = mas_Global
                End With
            Catch ex As Exception

            End Try

        End If


        ' Changes to heights or GNB geometry trigger a full sketch recalculation followed by a
        ' segment save.
        If Str_FindSubStr(Pn, "HStart", True, 3) Or
            Str_FindSubStr(Pn, "HEnd", True, 3) Or
        Str_FindSubStr(Pn, "GNBStartUklon", True, 0) Or
        Str_FindSubStr(Pn, "WorkR", True, 0) Or
        Str_FindSubStr(Pn, "DXgnb1", True, 0) Then
            trs.ESKIZ_CALC(False, True, psm_Vars.ActiveTrassa.IsGNB, False)
            trs.SaveLocal_Data_Segments(True, True)
        End If
        ' Saved again after the recalculations, then re-selected so the grid shows the final
        ' values.
        psm_Global.psm_Vars.ActiveTrassa.SaveLocal_MainData()
        PropObj.SelectedObject = trs


    End Sub

    ''' <summary>
    ''' Reports a load failure and resets the progress bar to 0.
    ''' </summary>
    Private Sub Err_load_All(Msg As String)
        psm_Msg_Box("Load all data: " & vbNewLine & Msg, 0 + 0 + 0, "ПС Профиль")
        Progress.Value = 0
    End Sub

    Public Sub ResetProgress()
        procTxt.Text = ""
        Progress.Value = Progress.Minimum
    End Sub

    ''' <summary>
    ''' Adds one node per project under nds, using the order name as key, text and Tag. The image is
    ''' always "plans.bmp", because the IIf condition is the constant False.
    ''' </summary>
    Public Shared Sub COMM_ADD_ITEM_PLANS_TREE(nds As TreeNode, WithAutorName As Boolean)
        Dim nd As TreeNode
        Dim flAutorName As Boolean = False
        Dim picshtsTrs As String = IIf(False, "Trs_close.bmp", "plans.bmp")
        Dim txt As String = ""

        For Each pr In psm_Global.psm_Vars.PrMng.Projects

            nd = nds.Nodes.Add(pr.MainData.NameZakaz, pr.MainData.NameZakaz, picshtsTrs, picshtsTrs)
            nd.Tag = pr.MainData.NameZakaz
        Next
    End Sub

    ''' <summary>
    ''' Ensures both project roots exist, but fills only the "my projects" root. Any error is
    ''' swallowed without a message.
    ''' </summary>
    Public Sub LOAD_LIST_PROJ()
        Try
            psm_Vars.PrMng.LoadList()
            Dim rootND As TreeNode
            rootND = Forms_CreateOrGetRoot("PLAN_MY", "Проекты с моим участием", "plans.bmp")
            Dim rootNDOther As TreeNode
            rootNDOther = Forms_CreateOrGetRoot("PLAN_OTHER", "Другие проекты", "plans.bmp")

            COMM_ADD_ITEM_PLANS_TREE(rootND, False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates or reuses one root node per local settings entry, keyed "SYS_SETTINGS" plus its name
    ''' and tagged "LOCAL_SEC".
    ''' </summary>
    Public Sub COMM_CREATE_NODE_FOR_LOCAL_SETTINGS()
        Dim NameSecItems As String
        Try
            Dim i As Integer
            For i = 0 To psm_Vars.psmSettingsLocal.Count - 1
                NameSecItems = psm_Vars.psmSettingsLocal(i).NameSett
                Dim ndesectiond1 As TreeNode
                ndesectiond1 = Forms_CreateOrGetRoot("SYS_SETTINGS" & NameSecItems, NameSecItems, "Settings.bmp")
                ndesectiond1.Tag = "LOCAL_SEC"

            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Does nothing when ObjAcCmd is not set. The data load and the header/tree setup are in
    ''' separate Try blocks, so a failure in the first (error 11) still lets headers,
    ''' duplicate-picket checks and the category selection run (error 14).
    ''' </summary>
    Public Sub AUTO_LOAD()

        load_C = 0
        txtTimerLoad.Text = ""

        If ObjAcCmd Is Nothing Then Exit Sub

        Try
            ' Started from the exe, the settings roots are built before the drawing loads.
            ' Otherwise all data is reloaded through COMM_RELOAD_ALL_DATA.
            If FromExeLoad Then
                Forms_CreateOrGetRoot("SYS_SETTINGS", "Общие", "sett.bmp")

                COMM_CREATE_NODE_FOR_LOCAL_SETTINGS()
                ObjAcCmd.COMM_DWG_LOAD_FOR_EXE()
            Else
                ObjAcCmd.COMM_RELOAD_ALL_DATA(True, FromExeLoad)
            End If
        Catch ex As Exception
            Err_load_All("Ошибка 11: В алгоритме загрузки данных " & vbNewLine & ex.Message)
        End Try
        Try
            ObjAcCmd.COMM_LOAD_SHAPKY_TREE()
            EditText_Node("SHAPKY_KEY", "Шапки профильных таблиц", Libs_Shaps.Count)

            psm_User.functions.psm_piket_find_duplicate_XY()
            Forms_SetLatsItems()
            ' Both branches select Cat_Solutions the same way.
            If Not FromExeLoad Then
                CAT_SELECT(Cat_Solutions.Tag, True)
                Cat_Solutions.Checked = True
            Else
                CAT_SELECT(Cat_Solutions.Tag, True)
                Cat_Solutions.Checked = True
            End If

        Catch ex As Exception
            Err_load_All("Ошибка 14: В алгоритме загрузки данных " & vbNewLine & ex.Message)

        End Try
    End Sub
#Region "RESIZE & PRIVATE"
    Private Sub FrmMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize

    End Sub
#End Region

End Class
