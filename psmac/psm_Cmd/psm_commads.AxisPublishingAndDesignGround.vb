' Creates design-network axes (trassa objects) from drawing polylines, publishes them as XML to a
' per-order folder, and fills the main form's tree with trasses, plan projects and existing
' networks. It also loads remote existing networks and builds ground profile lines along the
' active axis. Most methods share state through psm_Vars (PrTrasses, ActiveTrassa, ExComms,
' psmSettings, CURR_PLAN_ZAKAZ) and report through the main form Fmain_ when it exists. A new axis
' is saved to the drawing first, then may be published through COMM_PUBLIC_TO_SERVER, which stamps
' the trassa's publish fields and writes its XML file.
Imports System.Runtime.InteropServices
Imports acad_function_net
Imports acad_function_addline
Imports System.IO
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_geo
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.CST_
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_function_ax

Imports obmevel.psm_dc

Namespace psm_Cmd
    Partial Public Class psm_commads


        ''' <summary>
        ''' Returns False when the polyline cannot be read or yields no axis. Otherwise trs is
        ''' filled through ByRef, saved locally and to drawing records, shown in the tree, counted
        ''' in the settings and, when its update mode allows, published. Options come from FrmADDT
        ''' if given, or else the type defaults to "Водопровод_AUTO".
        ''' </summary>
        Public Shared Function LOAD_AXE_PR_TRASSA(ByVal NewH As String, ByRef FrmADDT As Frm_Add_Trs, ByRef trs As Trassa) As Boolean
            Dim errFact As Integer = 0
            Dim a_pik As piket = Nothing
            Try
                ' Any exception from the load is discarded, so a_pik stays Nothing and the
                ' function returns False.
                a_pik = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(NewH, 0.01, errFact, True, False, "", Nothing)
            Catch ex As Exception
            End Try

            If a_pik Is Nothing Then

                Return False
            End If

            trs = New Trassa(0.0, 0, a_pik)


            If trs.AXE Is Nothing Then
                Return False
            Else
                ' The index equals the list size before the list is reloaded below, so with 3
                ' trasses loaded the new one gets index 3.
                trs.ListIndex = psm_Vars.PrTrasses.Count
                If FrmADDT IsNot Nothing Then
                    trs.AutoUpdate = FrmADDT.Server_Auto_Refresh
                    trs.Server_Lock = FrmADDT.Server_Lock_solution
                    trs.TypeComm = FrmADDT.Type_TRS & "_" & "AUTO"
                Else
                    trs.TypeComm = "Водопровод" & "_" & "AUTO"
                End If
                trs.SaveLocal_MainData()
                acadnet_Project_XRec_Save(trs, False, False)
                COMM_XREC_SAVE_ID_AXE(trs)
                If Fmain_ IsNot Nothing Then
                    Fmain_.Lst_Comms_Add(Now.ToString & "  " & "________________________________")
                    Fmain_.Lst_Comms_Add("Добавление оси проектируемой сетей с чертежа плана")


                    ' The shared list is replaced by a fresh load from drawing primitives, and the
                    ' root node's caption count is taken from that new list.
                    psm_Vars.PrTrasses = acad_Load_Trasses_FromPrimitive(False, True, Nothing)
                    Dim ainode As Object = Fmain_.Forms_CreateOrGetRoot("PR_TRS", "Профили проектируемых сетей", "trs.bmp")
                    ainode.Text = "Профили проектируемых сетей" & "[" & psm_Vars.PrTrasses.Count & "]"
                    COMM_RELOAD_TRASSES_TREE_ITEMS(ainode)
                    Fmain_.Lst_Comms_Add("Добавлена ось проктируемой сети " & Chr(34) & trs.SolutionName & Chr(34))
                    Fmain_.ME_REFRESH()
                End If


                ' This check comes after the trassa was saved to the drawing, so returning False
                ' here does not undo the saves.
                If psm_Vars.psmSettings Is Nothing Then
                    MessageBox.Show("Не выделена память под настройки. " & vbCr _
                          & "Выполните команду PSM_I")
                    Return False
                End If
                psm_Vars.psmSettings.AxeAdd += 1
                psm_Vars.psmSettings.Save()
                ' Publishing needs an exact match with the automatic-update option text and an
                ' open work document; the public file name is built from the current order, the
                ' document name and the "_" index.
                If trs.AutoUpdate = "Обновлять автоматически (при каждом изменении сети)" AndAlso psm_Vars.__WorkDoc IsNot Nothing Then
                    Dim flD As String = psm_Vars.__WorkDoc.Name
                    Dim the_fl As String = trs.SetPublicFile(psm_Vars.CURR_PLAN_ZAKAZ, flD, "_")
                    ObjAcCmd.COMM_PUBLIC_TO_SERVER(trs, the_fl, psm_Vars.CURR_PLAN_ZAKAZ, psm_Vars.psmSettings.PROJ_USER, flD, "_")
                End If

            End If
            Return True
        End Function


        ''' <summary>
        ''' Adds one child node keyed and tagged by the axis ID. A locked trassa (peresLock = "Да")
        ''' gets the closed icon. With WithAutorName the text is prefixed by " [org] publicName", so
        ''' org "A", public name "P" and solution "S" give " [A] PS".
        ''' </summary>
        Public Shared Sub COMM_ADD_ITEM_TRASSES_TREE(ByRef nds As TreeNode, ByVal trs As Trassa, ByVal WithAutorName As Boolean)
            Dim ImgName = "trs.bmp"

            ImgName = IIf(trs.peresLock = "Да", "Trs_close.bmp", "trs.bmp")

            Dim InfoStr As String = IIf(WithAutorName, " [" & trs.DeveloperOrg & "] " & trs.PublicSolutionName, "")
            Dim inStr1 As String = ""

            inStr1 = ""

            nds.Nodes.Add(trs.AXE.ID, InfoStr & inStr1 & trs.SolutionName, ImgName, ImgName).Tag = trs.AXE.ID
        End Sub


        ''' <summary>
        ''' Adds one node per project in PrMng, using the order name as key, text and tag; the icon
        ''' expression always resolves to "plans.bmp".
        ''' </summary>
        Public Shared Sub COMM_ADD_ITEM_PLANS_TREE(ByVal nds As TreeNode, ByVal WithAutorName As Boolean)
            Dim ImgName As String = IIf(False, "Trs_close.bmp", "plans.bmp")

            For Each prj In psm_Vars.PrMng.Projects
                nds.Nodes.Add(prj.MainData.NameZakaz, prj.MainData.NameZakaz, ImgName, ImgName).Tag = prj.MainData.NameZakaz

            Next
        End Sub


        ''' <summary>
        ''' Republishes the active trassa with its stored public file, order and author. It returns
        ''' False with no order ("" or "НЕ ВЫБРАН" in any case), with mode "Не обновлять", or
        ''' without the main form. Otherwise it returns True whatever the publish call reports.
        ''' </summary>
        Public Shared Function COMM_AUTO_REPUBLIC(ByVal PUB_FILE_NAME As String, ByVal MsgEvent As String, ByVal activeDwgFile As String) As Boolean
            Dim the_trs = psm_Vars.ActiveTrassa
            If the_trs.ZakName = "" OrElse the_trs.ZakName.ToUpper() = "НЕ ВЫБРАН" Then Return False
            If the_trs.AutoUpdate = "Не обновлять" Then Return False
            If Fmain_ Is Nothing Then Return False

            Fmain_.L_Spec.Text = MsgEvent
            Fmain_.L_Spec.Visible = True
            ' Clears the last-edit marker and records a publish statistic before the file is
            ' written.
            psm_Vars.ActiveTrassa.flLastEdit = ""


            COMM_STATISTIC_ADD(psm_Cmd.PSM_STAT.PublicTrassa)

            COMM_PUBLIC_TO_SERVER(psm_Vars.ActiveTrassa, the_trs.PublicFile, the_trs.ZakName, the_trs.AutorName, activeDwgFile, "_", False)
            ' Starts the form's timer after each republish attempt.
            Fmain_.Timer1.Enabled = True
            Return True
        End Function


        ''' <summary>
        ''' Writes the trassa as XML into the folder that sys_SetPublicPath gives for the order and
        ''' drawing, creating that folder when needed. It returns True only when the XML file exists
        ''' afterwards.
        ''' </summary>
        Public Shared Function COMM_PUBLIC_TO_SERVER(ByRef trs As Trassa, ByVal PUB_FILE_NAME As String, ByVal ZAK As String, ByVal AUTOR As String, ByVal activeDWGFile As String, ByVal index As String, Optional ByVal WithErrMsg As Boolean = False) As Boolean
            Dim retVal As Boolean = False
            ' An empty or "не выбран" order stops publishing before any trassa field changes.
            If ZAK = "" OrElse ZAK.ToUpper = "НЕ ВЫБРАН" Then
                COMM_PUBLIC_TO_SERVER = False
                Exit Function
            End If

            Dim Dir_export = sys_SetPublicPath(ZAK, activeDWGFile)
            If Not FileIO.FileSystem.DirectoryExists(Dir_export) Then

                Try
                    PSM_CREATE_DIRECTORY(Dir_export)
                Catch ex As Exception
                    ' When the folder path is empty, a creation failure shows no message; the
                    ' DirectoryExists check below then fails and the function returns False.
                    If Not (Dir_export = "") Then
                        psm_Msg_Box("Ошибка создания папки " & vbCr & vbLf & Dir_export, MsgBoxStyle.OkOnly, "ПС Профиль")
                        COMM_PUBLIC_TO_SERVER = False
                        Exit Function
                    End If
                End Try
            End If

            If FileIO.FileSystem.DirectoryExists(Dir_export) Then
                ' Publish time, public name, author and order are stamped before the XML is
                ' written, so the saved file includes them.
                trs.PublicLastDateTime = Now().ToString

                trs.PublicSolutionName = trs.SolutionName

                trs.AutorName = AUTOR
                trs.ZakName = ZAK
                ' A file name is generated only while PublicFile still holds the "нет данных"
                ' placeholder; later publishes reuse the stored name.
                If trs.PublicFile = "нет данных" Then
                    trs.PublicFile = trs.SetPublicFile(psm_Vars.CURR_PLAN_ZAKAZ, activeDWGFile, index)
                End If

                If Fmain_ IsNot Nothing Then Fmain_.txtPubFileName.Text = trs.PublicFile


                trs.SaveXML(trs.PublicFile, True)
                ' Success is judged only by the file being present after SaveXML.
                If Not File.Exists(trs.PublicFile) Then
                    If WithErrMsg Then MessageBox.Show("Файл решения: " & trs.PublicFile & vbCrLf & _
                                         "не был опубликован на локальный сревер ПС Профиль.")
                    Return False
                End If
                retVal = True


                ' The current plan order is filled from this trassa only when it is an empty
                ' string, not when it is Nothing.
                If psm_Vars.CURR_PLAN_ZAKAZ IsNot Nothing Then
                    If psm_Vars.CURR_PLAN_ZAKAZ = "" Then

                        psm_Vars.CURR_PLAN_ZAKAZ = trs.ZakName
                    End If
                End If
                ' The result is already set to True here; these drawing updates run after it.
                acadnet_Trassa_SetXdata(trs, "", Nothing)
                If acadnet_Plan_isWorkState() Then acadnet_Plan_SaveMainData("ANY")
            End If
            Return retVal
        End Function


        ''' <summary>
        ''' Loads every ".cpsm" file in the loader's name list, marks each loaded item remote and
        ''' appends it to ExComms without clearing what is there. Files that load as Nothing are
        ''' skipped.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_EXCOMMS_REMOTE()
            Dim the_comms As New List(Of Communics)
            ' This load-type marker is set for the whole loop and reset after it.
            psm_Vars.CurrTypeObjLoad = "сущ. сеть"
            For ind = 0 To psm_acad_Global.SRV_LDR.Names.Count - 1
                Try
                    ' Progress is reported every tenth file (indexes 0, 10, 20, ...); errors from
                    ' the progress display are ignored.
                    If (ind Mod 10 = 0) Then
                        psm_Vars.prog_load.OutCurrent_(ind, psm_acad_Global.SRV_LDR.Names.Count)
                    End If
                Catch ex As Exception

                End Try

                Dim FileName = psm_acad_Global.SRV_LDR.Names(ind)
                If psm_sys.isFileType(FileName, ".cpsm") Then
                    Dim exComm = sys_Load_ExComms(FileName)
                    If exComm Is Nothing Then
                    Else
                        the_comms.Add(exComm)
                    End If
                End If
            Next
            psm_Vars.CurrTypeObjLoad = ""


            ' Flattens the loaded collections, so two files with 3 and 2 items add 5 entries.
            For j = 0 To the_comms.Count - 1
                For i = 0 To the_comms(j).Count - 1
                    the_comms(j)(i).FL_IS_REMOTE = True
                    psm_Vars.ExComms.Add(the_comms(j)(i))
                Next
            Next
        End Sub


        ''' <summary>
        ''' Rebuilds the existing-networks root from ExComms, using the axis ID as key and tag.
        ''' Without the main form it does nothing.
        ''' </summary>
        Public Shared Sub COMM_RELOAD_EXCOMMS()
            If Fmain_ Is Nothing Then Exit Sub
            Dim ainode As Object = Fmain_.Forms_CreateOrGetRoot("EX_COMMS", "Участки имеющихся сетей", "Ex_comms.bmp")
            ainode.Text = "Участки имеющихся сетей" & "[" & psm_Vars.ExComms.Count & "]"
            ainode.Nodes.Clear()

            For i = 0 To psm_Vars.ExComms.Count - 1
                Dim img As String = "comm_line.bmp"
                ' Later checks override earlier ones, so an item flagged both pipe and channel
                ' gets "comm_rect.bmp", and the telephone flag wins over both.
                If psm_Vars.ExComms(i).isTruba Then img = "comm_Elps.bmp"
                If psm_Vars.ExComms(i).isKanal Then img = "comm_rect.bmp"
                If psm_Vars.ExComms(i).isTelph Then img = "comm_tel.bmp"
                ainode.Nodes.Add(psm_Vars.ExComms(i).AXE.ID, _
                                 psm_Vars.ExComms(i).GetNameByType & " " & psm_Vars.ExComms(i).Specif, _
                                 img, img).Tag = psm_Vars.ExComms(i).AXE.ID
            Next
            Fmain_.Lst_Comms_Add("Загружено: " & psm_Vars.ExComms.Count & " осей")
            Fmain_.ME_REFRESH()
        End Sub


        Public Shared Sub COMM_DELETE_ALL_TREANGS()
            acadnet_Treangs_Clear(-1, False, True)
        End Sub


        ''' <summary>
        ''' Builds ground profile lines along the active axis for one kind: 1 fills the red lists, 2
        ''' the geo lists, 3 the ing lists. For each segment it selects triangles, intersects them
        ''' with the segment and builds lines at the running chainage curLen_. It stores them on the
        ''' segment and in the trassa-wide list, then sorts that list. For any other typeZem nothing
        ''' is reset, stored or sorted.
        ''' </summary>
        Public Shared Sub COMM_CALC_RED_GROUND(ByVal typeZem As Integer)
            Dim curLen_ As Double = 0.0
            If typeZem = 3 Then psm_Vars.ActiveTrassa.allingLines = New List(Of piket)
            If typeZem = 2 Then psm_Vars.ActiveTrassa.allgeoLines = New List(Of piket)
            If typeZem = 1 Then psm_Vars.ActiveTrassa.allredLines = New List(Of piket)

            Dim the_trs_vam As piket = psm_Vars.ActiveTrassa.AXE
            ' The enumerator is reset so the walk starts at the first segment.
            the_trs_vam.Reset()
            While the_trs_vam.MoveNext

                ' An exception in one segment is swallowed and control reaches next_PR, so later
                ' segments are still processed.
                Try
                    Dim tr_line As arrPikets = psm_User.functions.SelectTrgsForLine(the_trs_vam.GetCurrentSegment(), typeZem)
                    If tr_line Is Nothing Then GoTo next_PR
                    Dim aa As arrPikets = the_trs_vam.GetCurrentSegment().GetLines(tr_line)
                    If aa Is Nothing Then GoTo next_PR
                    Dim grnd_lines = psm_User.functions.Make_Profil_BlackGround(psm_Vars.ActiveTrassa.AXE, curLen_, the_trs_vam.Current, aa, psm_Vars.ActiveTrassa.ms)

                    If grnd_lines Is Nothing Then GoTo next_PR
                    If typeZem = 3 Then
                        the_trs_vam.Current.ingProfLines = grnd_lines
                        For i = 0 To the_trs_vam.Current.ingProfLines.Count - 1
                            psm_Vars.ActiveTrassa.allingLines.Add(the_trs_vam.Current.ingProfLines(i))
                        Next
                    End If


                    If typeZem = 2 Then
                        the_trs_vam.Current.GeoProfLines = grnd_lines
                        For i = 0 To the_trs_vam.Current.GeoProfLines.Count - 1
                            psm_Vars.ActiveTrassa.allgeoLines.Add(the_trs_vam.Current.GeoProfLines(i))
                        Next
                    End If

                    If typeZem = 1 Then
                        the_trs_vam.Current.RedProfLines = grnd_lines

                        For i = 0 To the_trs_vam.Current.RedProfLines.Count - 1
                            psm_Vars.ActiveTrassa.allredLines.Add(the_trs_vam.Current.RedProfLines(i))
                        Next
                    End If
                Catch ex As Exception

                End Try
' Every path, including the GoTo skips, adds the segment length, so chainage stays aligned: with
' segment lengths 50 and 30, the second segment starts at 50 even if the first produced no ground
' lines.
next_PR:
                If psm_Vars.ActiveTrassa.AXE.Current IsNot Nothing Then
                    curLen_ += the_trs_vam.Current.Len(Nothing)
                End If
            End While

            the_trs_vam = Nothing

            ' Sorting covers indexes 0 to Count-1 and runs only when the list has at least two
            ' lines; a sort error is shown to the user instead of being raised.
            Try
                If typeZem = 3 Then
                    If psm_Vars.ActiveTrassa.allingLines.Count > 1 Then
                        psm_User.functions.SortLineXByPiketLien(psm_Vars.ActiveTrassa.allingLines, 0, psm_Vars.ActiveTrassa.allingLines.Count - 1)
                    End If
                End If
                If typeZem = 2 Then
                    If psm_Vars.ActiveTrassa.allgeoLines.Count > 1 Then
                        psm_User.functions.SortLineXByPiketLien(psm_Vars.ActiveTrassa.allgeoLines, 0, psm_Vars.ActiveTrassa.allgeoLines.Count - 1)
                    End If
                End If
                If typeZem = 1 Then
                    If psm_Vars.ActiveTrassa.allredLines.Count > 1 Then
                        psm_User.functions.SortLineXByPiketLien(psm_Vars.ActiveTrassa.allredLines, 0, psm_Vars.ActiveTrassa.allredLines.Count - 1)
                    End If
                End If
            Catch ex As Exception
                psm_Msg_Box("Ошибка сортировки отрезков земли" & vbCr & vbLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub

    End Class
End Namespace
