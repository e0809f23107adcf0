' Reloads the drawing's project data into the main form's tree and indexes it. When called for an
' executable load, it hands the loading to COMM_DWG_LOAD_FOR_EXE. Otherwise, when Fmain_ exists,
' the RELOADMODE settings decide which reload steps run: pikets, surfaces, networks, roads and
' triangle rebuilding, each against the shared psm_Vars collections. After that, tree node counts
' are refreshed, the plans tree and local-space indexes are rebuilt, and trass lengths are
' recomputed. Several steps can return early, which skips everything after them.
Imports Autodesk.AutoCAD.ApplicationServices
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Global
Imports commonRibbon = obmevel.psm_knl.psm_Commands.commons_command_ribbon
Imports obmevel.psm_knl.psm_function_system
Imports psm_ac.PSM_commands_cad
Imports obmevel.psm_knl.psm_acad_function
Imports obmevel.FrmText
Imports obmevel.FrmHatchList
Imports obmevel.FrmVedomostNew
Imports obmevel.FrmSetIcons
Imports obmevel.FrmAddPointProj
Imports obmevel.Psm_Sec_Management
Imports obmevel.psm_knl.psm_commands_sec
Imports obmevel.psm_knl.psm_sec_lib_management
Imports obmevel.FrmChooseTypeObject
Imports psm_ac.PanelCommands
Imports obmevel.FrmZoom
Imports HostMgd.Runtime.Task
Imports Autodesk.AutoCAD.EditorInput
Imports commands = obmevel.psm_knl.psm_Commands.commons_command_ribbon
Imports Section_manag = obmevel.psm_knl.psm_Commands.Psm_Sec_Management
Imports psm_ac.psm_Cmd.psm_Macro
Imports obmevel.psm_knl.psm_Commands
Imports Autodesk.AutoCAD.Geometry
Imports obmevel.psm_knl.commands_function
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.FrmShvPar
Imports ns_services_db.Global
Imports ns_services_db.Status
Imports obmevel.FrmAlbom
Imports HostMgd.DatabaseServices
Imports obmevel.FrmProgress
Imports obmevel.FrmImportLineDir_old
Imports obmevel.FrmLoadTrg
Imports Autodesk.AutoCAD.DatabaseServices
Imports milania
Imports obmevel.FrmChooseCommonSimbol
Imports obmevel.FrmPlanTableEditor
Imports obmevel.FrmNewPlanTable
Imports obmevel.FrmPLtextList
Imports obmevel.FrmPLlist
Imports obmevel.FrmNewVGeodTable
Imports obmevel.psm_Report
Imports ns_defined_functions.Operator
Imports ns_defined_functions.FormatDefText
Imports obmevel.FrmPLseuf
Imports obmevel.FrmRibbonsEditor
Imports ns_printer_book_psm.psm_Global
Imports ns_NICE
Imports obmevel.FrmNicePrintSet
Imports obmevel.psm_knl.psm_User.functions
Imports System.Windows.Forms
Imports psm_Vars = obmevel.psm_knl.psm_Global.psm_Vars

Namespace psm_Cmd
    Partial Public Class psm_commads
        ''' <summary>
        ''' The start argument forces a full reload, with every step on, even when the first
        ''' RELOADMODE entry is "0".
        ''' </summary>
        Public Shared Sub COMM_RELOAD_ALL_DATA(ByVal start As Boolean, ByVal From_Exe_Load As Boolean)
            ' The node-count and indexing block further down still runs after an executable load,
            ' as long as Fmain_ is set.
            If From_Exe_Load = True Then
                COMM_DWG_LOAD_FOR_EXE()
            Else
                ' If Fmain_ is Nothing and this is not an executable load, nothing is reloaded,
                ' and only the trass length recalculation at the end runs.
                If Fmain_ IsNot Nothing Then
                    acadnet_Layer_SetToPrint(psm_Vars.NOT_PLOT_LAYERS)
                    Fmain_.L_Spec.Visible = True
                    Dim reload_from_start As Boolean = True
                    Try
                        ' If reading RELOADMODE(0) throws, reload_from_start keeps its initial
                        ' True, so a missing setting means a full reload.
                        reload_from_start = CStr(psm_Vars.psmSettings.RELOADMODE(0)) <> "0" Or start = True 'Окончательная загрузка
                    Catch ex As Exception
                    End Try
                    ' The array has six flags, indices 0 to 5, fed from RELOADMODE entries 1 to 6.
                    ' Index 5 is set here but is not read again in this method.
                    Dim boolMode(5) As Boolean
                    boolMode(0) = True '-реаальная отметка 
                    boolMode(1) = True '-проектируемая поверхность 
                    boolMode(2) = True '-проектируемые сети 
                    boolMode(3) = True '-геодезическая поверхность 
                    boolMode(4) = True
                    boolMode(5) = True

                    ' For a partial reload, each entry other than "0" keeps its step on. If
                    ' reading fails partway, for example at entry 4, flags 0 to 2 have already
                    ' been applied and flags 3 to 5 stay True.
                    If reload_from_start = False Then
                        Try
                            boolMode(0) = CStr(psm_Vars.psmSettings.RELOADMODE(1)) <> "0"
                            boolMode(1) = CStr(psm_Vars.psmSettings.RELOADMODE(2)) <> "0"
                            boolMode(2) = CStr(psm_Vars.psmSettings.RELOADMODE(3)) <> "0"
                            boolMode(3) = CStr(psm_Vars.psmSettings.RELOADMODE(4)) <> "0"
                            boolMode(4) = CStr(psm_Vars.psmSettings.RELOADMODE(5)) <> "0"
                            boolMode(5) = CStr(psm_Vars.psmSettings.RELOADMODE(6)) <> "0"
                        Catch ex As Exception
                        End Try

                    End If
                    ' SRV_LDR.acad_Load runs before any tree node is created or any collection is
                    ' reloaded.
                    psm_acad_Global.SRV_LDR.acad_Load()

                    ' A failure creating the settings root shows a message and returns from the
                    ' whole method, which skips node counts, indexing and the trass length step.
                    Try
                        Fmain_.Forms_CreateOrGetRoot("SYS_SETTINGS", "Общие", "sett.bmp")
                    Catch ex As Exception
                        psm_Msg_Box("_RELOAD_ALL_DATA: " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                        Return
                    End Try
                    Fmain_.COMM_CREATE_NODE_FOR_LOCAL_SETTINGS()
                    Fmain_.Forms_CreateOrGetRoot("EX_PIKET", "Существующие отметки", "pikets.bmp")
                    Fmain_.Forms_CreateOrGetRoot("EX_TREANGS", "Элементы сущ. поверхности", "trgs_m.bmp")

                    Fmain_.Forms_CreateOrGetRoot("RED_PIKET", "Планируемые отметки", "Redpikets.bmp")
                    Fmain_.Forms_CreateOrGetRoot("RED_TREANGS", "Элементы план. поверхности", "Redtreangs.bmp")
                    Fmain_.Forms_CreateOrGetRoot("PIK_GEO", "Геологические скважины", "pikets.bmp")
                    Fmain_.Forms_CreateOrGetRoot("POV", "Элементы на поверхности земли", "pov.bmp")
                    Fmain_.Forms_CreateOrGetRoot("TRG_GEO", "Геологические поверхности", "trgs_m.bmp")
                    Fmain_.Forms_CreateOrGetRoot("TRG_INJ", "Поверхности инженерной подготовки", "trgs_m.bmp")
                    ' The shared prog_load object lives only through the piket, surface, network
                    ' and section steps and is set back to Nothing after the planned-surface
                    ' block.
                    psm_Vars.prog_load = New psm_Service_Progress(Fmain_.Progress, 9)
                    ' A loaded but empty section library is replaced by sections gathered from all
                    ' solutions. A Nothing library is left as it is.
                    If psm_Vars.psm_lib IsNot Nothing Then
                        If psm_Vars.psm_lib.Secs.Count = 0 Then
                            psm_Vars.psm_lib = Commander.COMM_GET_SEC_FROM_ALL_SOLUTION()
                        End If
                    End If
                    '1)
                    Try
                        ' Existing pikets are reloaded only when flag 0 is on and ModeLoadPik
                        ' contains "autocad". A failure shows "Ошибка 10" and loading continues.
                        If boolMode(0) = True And Str_FindSubStr(psm_Vars.psmSettings.ModeLoadPik, "autocad", True, 0) Then
                            Fmain_.L_Spec.Text = "Пожалуйста, подождите, обновление натуральных отметок"
                            psm_Loader.Reload_all_pikets(False)
                        End If
                    Catch ex As Exception
                        psm_Msg_Box("Ошибка 10: В загрузке существующих отметок с плана AutoCAD:" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                    End Try
                    If boolMode(3) = True Then RELOAD_POVERHN_TREE()
                    ' This is cleared only when boolMode(2) is True, so designed networks are
                    ' kept when their reload step is off.
                    If boolMode(2) = True Then
                        psm_Vars.PrComms.Clear()
                        Fmain_.L_Spec.Text = "Пожалуйста, подождите, обновление проектируемых сетей"
                        ' Each reload call has its own empty catch, so a failed axis reload does
                        ' not stop the server solution reload.
                        Try
                            COMM_RELOAD_PROJAXE(True, True, True)
                        Catch ex As Exception
                        End Try
                        Try
                            COMM_RELOAD_SERVER_SOLUTION_NEW()
                        Catch ex As Exception
                        End Try
                    End If

                    ' The section tree and rectangle solution are rebuilt on every non-executable
                    ' reload, whatever the flags say.
                    COMM_RELOAD_SEC_TREE()
                    GET_RECT_SOLUTION()

                    If boolMode(1) = True Then
                        Dim ModeTry As String = ""
                        Try
                            ' This block only sets the status text, and only when ModeLoadTrg_red
                            ' lacks "autocad". Its error message is shown only if that check
                            ' itself throws.
                            If Not Str_FindSubStr(psm_Vars.psmSettings.ModeLoadTrg_red, "autocad", True, 0) Then
                                Fmain_.L_Spec.Text = "Пожалуйста, подождите, обновление планируемой поверхности"
                            End If
                        Catch ex As Exception
                            psm_Msg_Box("Ошибка загрузки данных проектируемых поверхностей. " & vbNewLine & _
                                        ModeTry & vbNewLine & vbNewLine & _
                                        "Обратитесь к разработчику." & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                    End If
                    psm_Vars.prog_load = Nothing
                    If boolMode(0) Then
                        ' UCase makes the "ДА" comparison case-insensitive, so "да" and "Да" also
                        ' enable triangle loading.
                        Dim GoLoadTr As Boolean = UCase(psm_Vars.psmSettings.CanLoadMakeTrg) = "ДА"
                        Dim GoLoadTrP As Boolean = UCase(psm_Vars.psmSettings.CanLoadMakeTrgP) = "ДА"
                        Dim Sel As SelectionSet = Nothing
                        If GoLoadTr = True Then
                            Try
                                ' All 3DFACE entities are selected with empty filters. If the
                                ' selection is Nothing, Sel.Count throws and the empty catch
                                ' silently skips the form.
                                Sel = acadnet_primitive_Select("", "3DFACE", "", Nothing)
                                If Sel.Count > 0 Then
                                    Dim f As New obmevel.FrmLoadTrg
                                    ' Show is modeless, so this method goes on to rebuild the
                                    ' triangle data without waiting for the form to close.
                                    f.MySel = Sel : f.blk_CountAll = Sel.Count : f.Show()

                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        If GoLoadTrP = True Then
                            Try
                                ' Polylines go to a separate FrmLoadTrg instance through MySelP,
                                ' which is independent of any 3DFACE form opened above.
                                Sel = acadnet_primitive_Select("", "polyline", "", Nothing)
                                If Sel.Count > 0 Then
                                    Dim f As New obmevel.FrmLoadTrg
                                    f.MySelP = Sel : f.blk_CountAll += Sel.Count : f.Show()
                                End If
                            Catch ex As Exception
                            End Try
                        Else
                            Str_FindSubStr(psm_Vars.psmSettings.ModeLoadTrg, "autocad", True, 0)
                        End If
                        ' BlkGrany and RedGrany are rebuilt from the current Treangles and
                        ' RedTreangles only when flag 0 is on. Otherwise their previous values
                        ' stay.
                        psm_Vars.BlkGrany = Nothing
                        Dim DManager As New drawManager
                        psm_Vars.BlkGrany = DManager.ExecuteData(psm_Vars.Treangles)
                        psm_Vars.RedGrany = DManager.ExecuteData(psm_Vars.RedTreangles)

                    End If


                    ' The progress bar is reset before the road step, which does not use
                    ' prog_load.
                    Fmain_.Progress.Value = Fmain_.Progress.Minimum
                    If boolMode(4) = True Then
                        Fmain_.L_Spec.Text = "Пожалуйста, подождите, обновление границ дорог"
                        COMM_RELOAD_DOROGS()
                    End If

                End If
            End If
            ' This block runs for both load paths whenever Fmain_ exists. It rewrites node
            ' captions with the current collection counts and, for pikets, their error counts.
            If Fmain_ IsNot Nothing Then
                Fmain_.Update_ItemProp_ItemTree()

                Fmain_.EditText_Node("EX_PIKET", "Существующие отметки", psm_Vars.pridefenPiketsAll.Count, psm_Vars.pridefenPiketsAll.CountErrPik)
                Fmain_.EditText_Node("EX_TREANGS", "Элементы сущ. поверхности", psm_Vars.Treangles.Count)
                Fmain_.EditText_Node("SHAPKY_KEY", "Шапки профильных таблиц", psm_Vars.Libs_Shaps.Count)
                ' The project section count is written only when psm_lib is set. The remote
                ' template count on the next line is written unconditionally.
                If psm_Vars.psm_lib IsNot Nothing Then Fmain_.EditText_Node("SEC_KEY", "Поперечники проекта", psm_Vars.psm_lib.Secs.Count)
                Fmain_.EditText_Node("SEC_KEY_REMOTE", "Шаблоны поперечников", psm_Vars.psm_lib_remote.Secs.Count)

                Fmain_.EditText_Node("RED_TREANGS", "Элементы план. поверхности", psm_Vars.RedTreangles.Count)
                Fmain_.EditText_Node("RED_PIKET", "Планируемые отметки", psm_Vars.RedPiketsAll.Count, psm_Vars.RedPiketsAll.CountErrPik)
                Fmain_.EditText_Node("PIK_GEO", "Геологические скважины", psm_Vars.GeologyPikes.Count)
                Fmain_.EditText_Node("POV", "Элементы на поверхности земли", psm_Vars.Poverhs.Count)
                Fmain_.EditText_Node("TRG_GEO", "Геологические поверхности", psm_Vars.GEO_Treangles_.Count)
                Fmain_.EditText_Node("TRG_INJ", "Поверхности инженерной подготовки", psm_Vars.INJ_Treangles.Count)
                '17.09.2023
                Try
                    ' Both plan roots are created, but only the "my projects" node is filled here.
                    ' The empty catch keeps a plans-tree failure from stopping the indexing that
                    ' follows.
                    Dim pln_my As TreeNode = Fmain_.Forms_CreateOrGetRoot("PLAN_MY", "Проекты с моим участием", "plans.bmp")
                    Dim pln_other As TreeNode = Fmain_.Forms_CreateOrGetRoot("PLAN_OTHER", "Другие проекты", "plans.bmp")
                    COMM_ADD_ITEM_PLANS_TREE(pln_my, False)
                Catch ex As System.Exception

                End Try
                COMM_LOAD_VINOSKY()

                Fmain_.L_Spec.Text = "Пожалуйста, подождите, идет индексирование загруженных данных"
                ' If the global region rectangles cannot be built, or building them throws, the
                ' method returns. That skips local indexing, progress reset, futlar and
                ' specification loading, and trass lengths, and the status label stays visible
                ' with the indexing text.
                INDEX_ADD_ALL_OBJECTS(False)
                Try
                    If Index_Create_Global_RegionRects() = False Then Return
                Catch ex As Exception
                    Return
                End Try

                ' isShowInBar stays False, so none of these indexing calls is asked to show
                ' progress in the bar.
                Dim isShowInBar As Boolean = False
                Try
                    ' All local-space indexing shares one Try. A failure stops the remaining calls
                    ' in the group and shows a message, but execution still continues to the
                    ' progress reset.
                    index_Add_Piket_LocalSpace(psm_Vars.pridefenPiketsAll, 2, isShowInBar)
                    index_Add_Piket_LocalSpace(psm_Vars.RedPiketsAll, 1, isShowInBar)
                    psm_User.functions.index_Add_Treang_LocalSpace(psm_Vars.Treangles, 0, False)
                    psm_User.functions.index_Add_Treang_LocalSpace(psm_Vars.RedTreangles, 1, False)
                    psm_User.functions.index_Add_Treang_LocalSpace(psm_Vars.GEO_Treangles_, 2, False)
                    psm_User.functions.index_Add_Treang_LocalSpace(psm_Vars.INJ_Treangles, 3, isShowInBar)

                    index_Add_AnyComm_LocalSpace(psm_Vars.ExComms, 1, True, isShowInBar)
                    index_Add_AnyComm_LocalSpace(psm_Vars.PrComms, 2, True, isShowInBar)
                    index_Add_AnyComm_LocalSpace(psm_Vars.SvComms, 3, True, isShowInBar)
                    ' vPrPikets is indexed only when it has been created, unlike the other
                    ' collections here.
                    If psm_Vars.vPrPikets IsNot Nothing Then index_Add_Piket_LocalSpace(psm_Vars.vPrPikets, 3, isShowInBar)
                Catch ex As Exception
                    psm_Msg_Box("Ошибка при индексировании объектов:" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try

                ' The progress bar and status label are cleared before futlars and the
                ' specification are loaded, so those two steps run with the label hidden.
                Fmain_.ResetProgress()
                Fmain_.L_Spec.Text = ""
                Fmain_.L_Spec.Visible = False
                COMM_LOAD_PLAN_FUTLARS()
                COMM_LOAD_SPECIFICATION_ALL_OBJECTS()

            End If
            ' Trass lengths are recomputed on every path that has not returned early, including
            ' when Fmain_ is Nothing. Errors here are ignored.
            Try
                psm_Vars.PrTrasses.Get_LenAll("")
            Catch ex As Exception

            End Try

        End Sub
    End Class
End Namespace
