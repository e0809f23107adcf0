' Registers CAD commands that work on the shared in-memory trace collection psm_Vars.PrTrasses and
' on the current plan's order. The commands reset the plan file identifier, publish unlocked
' solutions to PROJ.PSLN in the order's local server folder, label axis coordinates with
' multileaders, gather cross-sections and run elevation marker tools. Most commands first check
' that traces are loaded or that Get_ActiveFile returns True, and then hand the work to
' psm_commads or kernel helpers. Publishing and the identifier reset share the same folder path
' from sys_SetPublicPath, and the reset removes the file that publishing writes.
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports psm_ac.psm_Cmd

Namespace PanelCommands
Partial Public Class Commander

    <CommandMethod("PSM_RESET_ID")>
    Public Shared Sub PSM_SYSTEM_RESET_FILE_PLAN_ID()
        If MsgBox("Вы действительно хотите сбросить идентификатор файла?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' This is the same order folder that PSM_TRS_REPUBLISH writes PROJ.PSLN into, so a
            ' reset removes the last publication after keeping a copy as PROJ.PBAK.
            Dim localServer As String = psm_function_system.sys_SetPublicPath(psm_Vars.CURR_PLAN_ZAKAZ, "")
            Dim public_path As String = localServer & "\PROJ.PSLN"
            Dim backup_path As String = localServer & "\PROJ.PBAK"
            ' When no publication file exists, nothing is backed up and the reset goes straight on
            ' to clearing the plan data.
            If IO.File.Exists(public_path) Then
                Try
                    ' PROJ.PBAK is overwritten when it already exists; if the file is locked the
                    ' error is shown and nothing is reset.
                    IO.File.Copy(public_path, backup_path, True)
                    IO.File.Delete(public_path)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Exit Sub
                End Try
            End If
            acadnet_Plan_Reset_MainData("ANY")
            ' вставляем новый номер
            Dim NumPlan As String = ObjAcfNet.GET_GUID_FILE_PLAN
            ' A new GUID is created and stored only when the identifier lookup returns nothing
            ' after the reset. Keys "1", "2" and "3" of PSM_DIC_PLAN_DATA then receive "ANY", the
            ' current order and the GUID. If an identifier is still returned, no message is shown.
            If NumPlan = "" Then
                NumPlan = Guid.NewGuid.ToString
                acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "1", "ANY", False)
                acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "2", psm_Vars.CURR_PLAN_ZAKAZ, False)
                acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "3", NumPlan, False)
                MsgBox("Файлу плана сетей установлен новый номер:" & vbCrLf & NumPlan)
            End If
        End If
    End Sub
    '#Region "Комманды Опубликовать трассы"
    <CommandMethod("PSM_TRS_RESET_PUBLIC")>
    Public Shared Sub PSM_SYSTEM_REPUBLIC()
        ' A missing collection and an empty one are reported separately here. Only a non-empty
        ' collection reaches the confirmation and RESET_TRASSES(True).
        If psm_Vars.PrTrasses Is Nothing Then
            psm_Msg_Box("Трассы не загружены в памать программы Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        If psm_Vars.PrTrasses.Count > 0 Then
            If MsgBox("Удалить решения dwg-ячейки проектирования с локального сервера Профиль?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                psm_Vars.PrTrasses.RESET_TRASSES(True)
            End If
        Else
            psm_Msg_Box("Трассы не загружены в памать пограммы Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
    End Sub
    <CommandMethod("PSM_TRS_REPUBLISH")>
    Public Shared Sub PSM_TRS_REPUBLISH()
        If psm_Vars.PrTrasses Is Nothing Then
            psm_Msg_Box("Ошибка 8. Трассы не загружены в памать пограммы Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        If psm_Vars.PrTrasses.Count <= 0 Then
            psm_Msg_Box("Ошибка 8. Трассы не загружены в памать пограммы Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        Dim TrassesForPublik As New Trasses
        Dim Trss As Trassa
        For Each Trss In psm_Vars.PrTrasses
            ' Only traces whose peresLock is exactly the string "Нет" are published. Every other
            ' value skips the trace, and if all are skipped the else branch reports error 8.1.
            If Trss.peresLock = "Нет" Then
                ' Each selected trace is stamped with the Windows user name, and its current
                ' solution name is recorded as the published name.
                Trss.AutorName = Environment.UserName
                Trss.PublicSolutionName = Trss.SolutionName
                TrassesForPublik.Add(Trss)
            End If
        Next

        If TrassesForPublik.Count > 0 Then
            psm_commads.EDIT_MAIN()

            Dim localServer As String = psm_function_system.sys_SetPublicPath(psm_Vars.CURR_PLAN_ZAKAZ, "")
            If Not IO.Directory.Exists(localServer) Then
                IO.Directory.CreateDirectory(localServer)
            End If
            Dim public_path As String = localServer & "\PROJ.PSLN"

            ' Every selected trace received the same Environment.UserName above, so the first one
            ' stands for the author of the whole batch.
            Dim Autor As String = TrassesForPublik(0).AutorName

            ' A single timestamp is taken once, so all traces in one publication carry an
            ' identical PublicLastDateTime.
            Dim tdt As DateTime = DateTime.Now
            Dim tr As Trassa
            For Each tr In TrassesForPublik
                ' Each trace records the target path and time and saves its own main data before
                ' the batch is sent.
                tr.PublicFile = public_path
                tr.PublicLastDateTime = tdt
                tr.SaveLocal_MainData()
            Next

            ' The confirmation appears only when Send_To_Loacal_Server returns True. A False
            ' result ends the command here without any message.
            If TrassesForPublik.Send_To_Loacal_Server(public_path) Then
                MsgBox("В ячейку: " & GET_GUID_FILE_PLAN() & vbCrLf &
                       "были опубликованы " & TrassesForPublik.Count & " проектных решений!" & vbCrLf &
                       "Автор публикации: " & Autor)
            End If

        Else
            MsgBox("Ошибка 8.1 Нет трасс для публикации. Возможно они были заблокированы.", , "ПС Профиль")
        End If

    End Sub
    '#End Region
    '#Region "Команды Координаты осей"
    <CommandMethod("PSM_TRS_COORD_XY_ACTIVE")>
    Public Shared Sub PSM_TRASSA_COORD_XY_ALL()
        ' Passing True labels only the active trace. PSM_TRS_COORD_XY passes False and labels
        ' every loaded trace.
        PSM_TRASSA_COORD_XY(True)
    End Sub
    <CommandMethod("PSM_TRS_COORD_XY")>
    Public Shared Sub PSM_TRASSA_COORD_XY_ONE()
        PSM_TRASSA_COORD_XY(False)
    End Sub


    Public Shared Sub PSM_TRASSA_COORD_XY(ActiveTrs As Boolean)

        If psm_Vars.PrTrasses Is Nothing Then
            psm_Msg_Box("Трассы не загружены в памать программы Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        If psm_Vars.PrTrasses.Count <= 0 Then
            psm_Msg_Box("Трассы не загружены в памать программы Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        Dim AllTrs As New List(Of Trassa)
        If ActiveTrs = False Then
            AllTrs = psm_Vars.PrTrasses.ToList
        Else
            ' Both sides of Or are evaluated. The command ends silently unless an active trace is
            ' set and ActiveTrassaIndex is not -1.
            If psm_Vars.ActiveTrassa Is Nothing Or psm_Vars.ActiveTrassaIndex = -1 Then
                Exit Sub
            Else
                AllTrs.Add(psm_Vars.ActiveTrassa)
            End If
        End If

        ' When no document is active, db stays Nothing and is passed on unchanged to every
        ' acadnet_add_MLeader call.
        Dim mdiActiveDocument As HostMgd.ApplicationServices.Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Teigha.DatabaseServices.Database = Nothing

        If Not mdiActiveDocument Is Nothing Then
            db = mdiActiveDocument.Database
        End If


        ' The set holds label texts, not points, so it removes duplicates across all traces and
        ' layers. For example, x values 10.004 and 10.001 both format as "10.00", so the second
        ' point gets no leader when its other coordinate also matches.
        Dim ListLeadMText As New HashSet(Of String)
        For Each Trs As Trassa In AllTrs
            If Not Trs Is Nothing Then
                ' The axis enumerator is rewound first, so each trace is walked from its first
                ' point even if AXE was enumerated before.
                Trs.AXE.Reset()

                ' Leaders go to one layer per solution, for example _PSM_COORD_YX_ followed by the
                ' solution name.
                Dim layer As String = "_PSM_COORD_YX_" & Trs.SolutionName

                While Trs.AXE.MoveNext

                    ' The "X=" line shows the point's y and the "Y=" line shows its x. With
                    ' "###0.00", 1234.567 prints as "1234.57".
                    Dim stxt As String = "X=" & Format(Trs.AXE.Current.y, "###0.00") & vbCrLf & "Y=" & Format(Trs.AXE.Current.x, "###0.00")
                    Dim Count = ListLeadMText.Count
                    ListLeadMText.Add(stxt)
                    ' A larger count means the text was new, so a leader is created only for the
                    ' first occurrence of each label.
                    If ListLeadMText.Count > Count Then

                        psm_commads.acadnet_add_MLeader(stxt,
                                                        Trs.AXE.Current,
                                                        layer,
                                                        vert_Htxt, "0.6", 1, Nothing, 0, 10, db)

                    End If

                    ' The current point's base is labeled too, but only when that base has no base
                    ' of its own. It goes through the same duplicate check.
                    If Trs.AXE.Current.base.base Is Nothing Then
                        Dim stxt1 As String = "X=" & Format(Trs.AXE.Current.base.y, "###0.00") & vbCrLf & "Y=" & Format(Trs.AXE.Current.base.x, "###0.00")

                        Count = ListLeadMText.Count
                        ListLeadMText.Add(stxt1)
                        If ListLeadMText.Count > Count Then
                            psm_commads.acadnet_add_MLeader(stxt1,
                                                            Trs.AXE.Current.base,
                                                            layer,
                                                            vert_Htxt, "0.6", 1, Nothing, 0, 10, db)
                        End If

                    End If

                End While
            End If
        Next
    End Sub
    '#End Region

    <CommandMethod("PSM_UPR")>
    Public Shared Sub PSM_UP_RED()
        ' Any exception is swallowed, including the one raised when RedTreangles is Nothing, so
        ' the command then ends without a message.
        Try
            Dim arrPik As arrPikets = psm_Vars.RedTreangles
            For n = 0 To arrPik.Count - 1
                ' Each entry of RedTreangles is drawn as a polyline on layer _PSM_TEST_RED.
                acadnet_add_polyLine2d(arrPik(n),
                                           True, False, "", "_PSM_TEST_RED", 1, 1, 0, 0)
            Next
            arrPik = Nothing
        Catch ex As Exception

        End Try
    End Sub

    <CommandMethod("PSM_IB")>
    Public Shared Sub PSM_IMPORTBLOCK()
        Dim _sys_app_path As String = psm_function_system._sys_GetAppPathWork(True)
        Dim rDWG_DEFAILT As String = _sys_app_path & "\RESOURCES\psm_res.dwg"

        ImportBlocksFromFile(rDWG_DEFAILT)

    End Sub

    <CommandMethod("PSM_RZ")>
    Public Shared Sub PSM_RESET_ZAK()
        ' Choosing OK calls APP_START(True, False) to reassign the order. Cancel leaves the file
        ' as it is.
        If psm_Msg_Box("Переназначить заказ для этого файла " & vbCrLf &
                       "плана или перейти в автономный режим?", MsgBoxStyle.OkCancel, "ПС Профиль") = MsgBoxResult.Ok Then
            APP_START(True, False)
        End If
    End Sub
    <CommandMethod("PSM_CLR")>
    Public Shared Sub PSM_CLEAR_REF()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        ' Vectors are deleted before the picket references are cleared.
        psm_commads.COMM_DELETE_VECTORS()
        psm_commads.COMM_SERVICE_CLEAR_REF_PIKET()
    End Sub
    <CommandMethod("PSM_CLR_RED")>
    Public Shared Sub PSM_CLEAR_REF_RED()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        psm_commads.COMM_SERVICE_CLEAR_REF_PIKET_RED()
    End Sub

    <CommandMethod("PSM_INFO")>
    Public Shared Sub PSM_INFORMAITION()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        psm_commads.COMM_SERVICE_GET_INFO(False)
    End Sub


    <CommandMethod("PSM_SECCH")>
    Public Sub GET_SEC()

        COMM_GET_SEC_FROM_ALL_SOLUTION()

    End Sub
    ''' <summary>
    ''' Returns Nothing when no traces are loaded. Otherwise it returns the collected library, which
    ''' may be empty.
    ''' </summary>
    Public Shared Function COMM_GET_SEC_FROM_ALL_SOLUTION() As Sec_Clsses.Libs
        If psm_Vars.PrTrasses Is Nothing Then
            Return Nothing
        End If
        Dim SecLib As New Sec_Clsses.Libs

        For Each Trss As Trassa In psm_Vars.PrTrasses
            For Each com As Communic In Trss.Trubs
                Dim addSec As Boolean = True
                Dim Sec As psm_uni_Sec.psm_Universal_Sec = com.GetSecObj
                ' Communications without a section object are skipped.
                If Not Sec Is Nothing Then
                    ' Sections are deduplicated by Name with a linear scan, so the first section
                    ' met with a given name is kept and later ones are ignored.
                    For Each s As psm_uni_Sec.psm_Universal_Sec In SecLib.Secs
                        If s.Name = Sec.Name Then
                            addSec = False
                            Exit For
                        End If
                    Next
                    If addSec Then
                        SecLib.Secs.Add(Sec)
                    End If
                End If

            Next
        Next
        ' The library is saved to the drawing only when at least one section was found, but it is
        ' returned either way.
        If SecLib.Secs.Count > 0 Then
            psm_commads.COMM_XREC_SAVE_SECS_SOLUTION(SecLib)
        End If

        Return SecLib
    End Function

    <CommandMethod("PSM_INFO_ANY")>
    Public Shared Sub PSM_INFORMAITION_ANY()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        psm_commads.COMM_SERVICE_GET_INFO(True)
    End Sub

    <CommandMethod("PSM_SHAP")>
    Public Shared Sub PSM_LOAD_SHAPKY()
        Dim sh_path As String = psm_function_system._sys_GetAppPathWork(True) & "\RESOURCES\" & "acad_shapky.dwg"

            psm_commads.COMM_IMPORT_SHAPKY(sh_path)

    End Sub

    <CommandMethod("PSM_ZCIR")>
    Public Shared Sub PSM_COMM_REPLACE_PIK_OBJ()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        psm_commads.COMM_PIKET_REPLACE_ZERO_VAL(psm_Vars.mggtPiketsAll)
    End Sub

    <CommandMethod("PSM_ADD_TOOLBAR")>
    Public Shared Sub PSM_ADD_TOOL()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        Dim cui_path As String = psm_function_system._sys_GetAppPathWork(True) & "\RESOURCES\" & "psm_toolbar.cui"

        Try
            ' Calls to SendStringToExecute are queued, not run at once. FILEDIA 0 makes _cuiload
            ' take the quoted path from the command line instead of opening a dialog, and the
            ' quotes keep paths with spaces intact.
            psm_commads._WorkDoc.SendStringToExecute("FILEDIA 0 ", True, False, False)
            psm_commads._WorkDoc.SendStringToExecute("_cuiload """ & cui_path & """ ", True, False, False)
        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Ошибка 37" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

        ' Escape cancels any prompt left open. These two calls sit outside the Try, so FILEDIA 1
        ' is still queued after error 37.
        psm_commads._WorkDoc.SendStringToExecute(Chr(27), True, False, False)

        psm_commads._WorkDoc.SendStringToExecute("FILEDIA 1 ", True, False, False)

    End Sub


    <CommandMethod("PSM_OAX")>
    Public Shared Sub PSM_PIK_AXE()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        acadnet_Piket_LoabByTrasses(psm_Vars.PrTrasses)
    End Sub

    <CommandMethod("PSM_OTR")>
    Public Shared Sub PSM_PIK_TRG()
        If Get_ActiveFile() = False Then
            Exit Sub
        End If

        acadnet_Piket_Add_ByTrg()
    End Sub

    <CommandMethod("PSM_LRED")>
    Public Sub COMM_SET_RED_LEVEL()

        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RED_ADD_PIK)

        Dim LastLayer As String = ""
        ' The same two variables, starting from an empty layer and -1, are handed to every call.
        ' The loop repeats while COMM_RED_UP_LEVEL returns True.
        Dim LastRedLevel As Double = -1

        While COMM_RED_UP_LEVEL(LastLayer, LastRedLevel)
        End While

    End Sub
    <CommandMethod("PSM_RED_UP")>
    Public Shared Sub COMM_RED_UP()

        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RED_ADD_PIK)

        Dim LastLayer As String = ""
        Dim LastRedLevel As Double = -1

        Do
            Try
                ' The loop ends when COMM_RED_UP_OTMETKA returns False or throws. An exception
                ' ends the command silently. PSM_BLK_UP runs the same loop over mggtPiketsAll with
                ' False.
                If COMM_RED_UP_OTMETKA(LastLayer, LastRedLevel, psm_Vars.RedPiketsAll, True) = False Then Exit Do
            Catch ex As Exception
                Exit Do
            End Try

        Loop

    End Sub
    <CommandMethod("PSM_BLK_UP")>
    Public Shared Sub COMM_BLK_UP()

        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RED_ADD_PIK)

        Dim LastLayer As String = ""
        Dim LastRedLevel As Double = -1

        Do
            Try
                If COMM_RED_UP_OTMETKA(LastLayer, LastRedLevel, psm_Vars.mggtPiketsAll, False) = False Then Exit Do
            Catch ex As Exception
                Exit Do
            End Try

        Loop

    End Sub
    <CommandMethod("PSM_RED")>
    Public Shared Sub COMM_RED_ANALIZ()
        Try
            If Get_ActiveFile() = False Then
                Exit Sub
            End If

            ' Math.Abs below turns a negative interval into a positive one, so the direction of
            ' the picked distance does not matter.
            Dim step_pol As Double = acadnet_getDistance("Интервал между отметками")

            Dim tgText As String = " отметок планировки "

            ' The design-level and existing-level runs differ only in the picket collection, the
            ' flag, the label text and the last argument (0 here, 1.0 for PSM_BLK).
            psm_comms_Create_Pikets_polylines(psm_Vars.RedPiketsAll, True, tgText, 7, Math.Abs(step_pol), 0)
        Catch ex As Exception

            MsgBox("Ошибка 71 " & ex.Message)
        End Try

    End Sub

    <CommandMethod("PSM_BLK")>
    Public Shared Sub COMM_BLK_ANALIZ()
        Try
            If Get_ActiveFile() = False Then
                Exit Sub
            End If

            Dim step_pol As Double = acadnet_getDistance("Интервал между отметками")

            Dim tgText As String = " существующих отметок "

            psm_comms_Create_Pikets_polylines(psm_Vars.mggtPiketsAll, False, tgText, 7, Math.Abs(step_pol), 1.0)
        Catch ex As Exception

            MsgBox("Ошибка 72 " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns points on segment p1–p2 at distances len, 2·len and so on from p1. Each point is
    ''' found by intersecting the line with a temporary ellipse centered on p1. For example, with
    ''' len 5 and a segment 12 long, points at 5 and 10 are returned, and 15 stops the loop. A
    ''' distance equal to the full length is excluded because the comparison is strict.
    ''' </summary>
    Public Shared Function get_PiketsByLine_p1p2(p1 As piket, p2 As piket, len As Double) As List(Of piket)
        Dim RedPiks As New List(Of piket)
        Dim len_min As Double = len
        Dim len_stp As Double = len

        ' Both ends are flattened to Z = 0, so the intersection is computed in plan.
        Dim crossLine As New Teigha.DatabaseServices.Line(New Teigha.Geometry.Point3d(p1.x, p1.y, 0),
                             New Teigha.Geometry.Point3d(p2.x, p2.y, 0))


        While len_min < p1.Len(p2)

            Dim prm As acad_ImageDataPrimitive =
                acadnet_CreateImage_Ellipse(p1, len_min, 1, "", 1, "", "0", 0, 0, Teigha.DatabaseServices.LineWeight.ByLayer)

            Dim crossPikets As Pikets = acadnet_primitive_Cross(crossLine, prm.Ent)

            If crossPikets.Count > 0 Then
                ' Only the first intersection is kept. A pass that finds none adds nothing, so the
                ' list can hold fewer points than steps.
                RedPiks.Add(crossPikets(0))
            End If
            ' The temporary ellipse is disposed on every pass, and the line once the loop ends,
            ' because neither is added to a database.
            prm.Ent.Dispose()



            len_min += len_stp

        End While

        crossLine.Dispose()

        Return RedPiks
    End Function

End Class
End Namespace
