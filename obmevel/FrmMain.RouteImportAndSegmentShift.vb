' Handles the route menu and toolbar actions of the main form. These import routes from a DWG,
' rename or delete the active route, delete a crossing, store reload-mode flags, toggle drawing
' options, place the window, and shift a profile vertex. Most handlers delegate to ObjAcCmd or
' ObjAcfNet and then refresh the "Проектные решения" category, so the tree reflects the changed
' drawing. MOVE_PLAN_PNT_2 checks segment lengths in the profile before it writes new plan
' coordinates back to the axis polyline.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User.functions

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The dialog starts in LastFolder if it still exists. Otherwise it starts under
    ''' ROOT_PUBLIC_SERVER, plus the current order folder when one is chosen.
    ''' </summary>
    Private Sub mnuAdd_trassa_fromFile_Click(sender As Object, e As EventArgs) Handles mnuAdd_trassa_fromFileDWG.Click

        DiaOpen.Filter = "(Файлы чертежей)|*.dwg"
        DiaOpen.Multiselect = False

        ' If LastFolder is set but no longer exists, InitialDirectory keeps whatever the dialog
        ' already had.
        If LastFolder = "" Then
            ' The text "не выбран..." is treated the same as an empty order, so the dialog opens
            ' at the server root.
            If psm_Vars.CURR_PLAN_ZAKAZ = "" Or psm_Vars.CURR_PLAN_ZAKAZ = "не выбран..." Then
                DiaOpen.InitialDirectory = psm_Vars.psmSettings.ROOT_PUBLIC_SERVER
            Else
                Try
                    DiaOpen.InitialDirectory = psm_Vars.psmSettings.ROOT_PUBLIC_SERVER + "\" + psm_Vars.CURR_PLAN_ZAKAZ
                Catch ex As Exception
                    DiaOpen.InitialDirectory = psm_Vars.psmSettings.ROOT_PUBLIC_SERVER
                End Try
            End If
        Else
            If System.IO.Directory.Exists(LastFolder) Then DiaOpen.InitialDirectory = LastFolder
        End If

        Dim dlgrez As DialogResult = DiaOpen.ShowDialog(Me)
        If dlgrez = DialogResult.OK Then


            ' A Nothing result skips the whole import, and UPDATE_CATEGORY_DATA runs only when a
            ' collection came back.
            Dim trss As psm_Kernel.Trasses = ObjAcCmd.COMM_LOAD_SOLUTION_FROM_DWG(DiaOpen.FileName)

            If trss Is Nothing = False Then
                For Each trs As psm_Kernel.Trassa In trss
                    If trs Is Nothing = False Then
                        ' Copy and reload sit in separate Try blocks, so a failed copy still
                        ' triggers the reload and the loop goes on to the next route.
                        Try
                            Dim EXTNAME As String = "_из файла"


                            ' SolutionName is overwritten before the copy, so the copy is made
                            ' under the public name with the "_из файла" suffix passed alongside.
                            trs.SolutionName = trs.PublicSolutionName
                            ObjAcCmd.COMM_TRASSA_COPY_NODES_ALL(trs, EXTNAME)

                        Catch ex As Exception
                            psm_Msg_Box("Ошибка 101:" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                        Try

                            ObjAcCmd.COMM_RELOAD_PROJAXE(False, True)
                        Catch ex As Exception
                            psm_Msg_Box("Ошибка 103:" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                    End If
                Next
                UPDATE_CATEGORY_DATA("Проектные решения")
            End If


        End If

    End Sub

    Private Sub mnuTrassaDelete_Click(sender As Object, e As EventArgs) Handles mnuTrassaDelete.Click
        COMM_TRASSA_DELETE()
    End Sub



    ''' <summary>
    ''' The input box is prefilled with the current name. The tree label and category view change
    ''' only when COMM_TRASSA_RENAME returns True.
    ''' </summary>
    Private Sub psmTrassaRename_Click(sender As Object, e As EventArgs) Handles mnuTrassaRename.Click

        Dim OldTrasName As String = psm_Vars.ActiveTrassa.SolutionName

        Dim newname As String
        newname = InputBox("Введите новое имя сети", "ПС Профиль. Изменение имени сети", OldTrasName)

        If ObjAcCmd.COMM_TRASSA_RENAME(OldTrasName, newname) Then
            COMM_TRASSA_TREE_DATA_UPDATE_NAME(OldTrasName, newname)
            CAT_SELECT("Проектные решения", True)
            Try
                ' An exception here, for example when the tree has no nodes, is ignored.
                dTree.SelectedNode = dTree.Nodes(0)
            Catch ex As Exception

            End Try


        End If

    End Sub




    ''' <summary>
    ''' Only top-level nodes whose text passes the Str_FindSubStr test are searched, and only their
    ''' direct children. The first child whose text equals oldName exactly is renamed and True is
    ''' returned. With no match the function ends without Return and yields False.
    ''' </summary>
    Public Function COMM_TRASSA_TREE_DATA_UPDATE_NAME(ByVal oldName As String, ByVal newName As String) As Boolean

        Dim i As Integer
        Dim j As Integer
        For i = 0 To TreeData.Nodes.Count - 1
            Dim nx As TreeNode = TreeData.Nodes(i)
            If Str_FindSubStr(nx.Text, "Профили проектируемых сетей", True, 0) Then
                For j = 0 To nx.Nodes.Count - 1
                    If nx.Nodes(j).Text = oldName Then
                        nx.Nodes(j).Text = newName
                        Return True
                    End If
                Next
            End If
        Next

    End Function


    Public Sub COMM_TRASSA_DELETE()

        ' With no active route there is nothing to delete, so no question is shown.
        If psm_Vars.ActiveTrassa Is Nothing = True Then Exit Sub
        Dim res As MsgBoxResult = psm_Msg_Box("Удалить пр. сеть """ + psm_Vars.ActiveTrassa.SolutionName + """?" + vbCrLf + _
                                              "Если на сервере есть файл проектного решения, то и он будет удален!", _
                                              MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "ПС Профиль")
        If res = MsgBoxResult.No Then Exit Sub

        ' The public file is removed only after the axis primitive is deleted successfully. File
        ' errors are swallowed so the reload and category refresh still run.
        If ObjAcfNet.acadnet_Primitive_Delete(psm_Vars.ActiveTrassa.AXE.ID) Then

            Dim FilePath As String = psm_Vars.ActiveTrassa.PublicFile

            If System.IO.File.Exists(FilePath) = True Then
                Try
                    System.IO.File.Delete(FilePath)
                Catch ex As Exception

                End Try

            End If

            ObjAcCmd.COMM_RELOAD_PROJAXE(False, True)
            CAT_SELECT("Проектные решения", True)
        End If

    End Sub


    Private Sub del_comm_select_Click(sender As Object, e As EventArgs) Handles del_comm_select.Click


        BASE_COMM_PANEL_PROFIL_INIT(sender)
        ' The statistic is recorded before the confirmation, so it counts even when the user
        ' answers No.
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_EXCOMMS_DELETE)

        Dim res As MsgBoxResult = psm_Msg_Box("Удалить участок сети?" _
            , MsgBoxStyle.YesNo, "ПС Профиль")
        If res = MsgBoxResult.No Then Exit Sub


        Dim sella As Boolean
        sella = ObjAcfNet.acadnet_Primitive_Delete((psm_Vars.ActiveTrassa).GetEditPeresID)

        ' On success the existing communications are reloaded and the object index is rebuilt, so
        ' the deleted crossing no longer appears.
        If sella = False Then
            psm_Msg_Box("Примитив оси сети не был удален.", MsgBoxStyle.OkOnly, "ПС Профиль")
        Else
            ObjAcCmd.COMM_RELOAD_EXCOMMS()

            INDEX_ADD_ALL_OBJECTS(False)

        End If

    End Sub


    ''' <summary>
    ''' One handler serves seven reload menu items, and each click toggles the item that was
    ''' clicked.
    ''' </summary>
    Private Sub reload_blk_Click(sender As Object, e As EventArgs) Handles _
        reload_blk.Click, reload_red.Click, reload_pr.Click, reload_ex.Click, reload_dor.Click, reload_all.Click, reload_txtH.Click


        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RELOAD_ALL)

        DirectCast(sender, ToolStripMenuItem).Checked = Not DirectCast(sender, ToolStripMenuItem).Checked

        Dim tag As String
        tag = DirectCast(sender, ToolStripMenuItem).Tag

        ' Choosing any specific item clears reload_all. For example, clicking reload_red while
        ' reload_all is checked leaves reload_all unchecked and reload_red toggled.
        If tag <> "RELOAD_ALL" Then reload_all.Checked = False

        ' Sys_Str_SetFlagsFromString receives the flags in this order, so reordering the array
        ' changes the meaning of the stored RELOADMODE.
        Dim flgs() As Boolean = {reload_all.Checked, reload_blk.Checked, reload_red.Checked, reload_pr.Checked, reload_ex.Checked, reload_dor.Checked, reload_txtH.Checked}
        Dim Res_mode As String = Sys_Str_SetFlagsFromString(flgs)

        ' An empty or Nothing result leaves RELOADMODE unchanged, but the settings are saved
        ' anyway.
        If Res_mode Is Nothing = False Then If Res_mode <> "" Then psm_Vars.psmSettings.RELOADMODE = Res_mode

        psm_Vars.psmSettings.Save()


    End Sub

    Private Sub ToolStripButton19_Click_1(sender As Object, e As EventArgs) Handles TbOptions.Click

        ' All ten Drw_ controls follow the button's new checked state together.
        DirectCast(sender, ToolStripButton).Checked = Not (DirectCast(sender, ToolStripButton).Checked)

        Dim vis_val As Boolean
        vis_val = DirectCast(sender, ToolStripButton).Checked
        Drw_Blk.Visible = vis_val
        Drw_Hol.Visible = vis_val
        Drw_Mark.Visible = vis_val
        Drw_Per.Visible = vis_val
        Drw_pro.Visible = vis_val
        Drw_naPov.Visible = vis_val
        Drw_Red.Visible = vis_val

        Drw_FIO.Visible = vis_val
        Drw_Tabl_profil.Visible = vis_val
        Drw_TabData.Visible = vis_val

    End Sub

    ''' <summary>
    ''' Places the window by psmSettings.WinPos, "left:top:width:height" as ResizeEnd writes it;
    ''' the setting's default is "50:50:600:400".
    ''' </summary>
    Public Sub SetWinPos()
        Dim pos() As String = psm_Vars.psmSettings.WinPos.Split(":"c)
        ' WinForms ignores Location at first show unless StartPosition is Manual.
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(CInt(pos(0)), CInt(pos(1)))
        Me.Size = New Size(CInt(pos(2)), CInt(pos(3)))
    End Sub

    Private Sub btnLock_Click(sender As Object, e As EventArgs) Handles btnLock.Click

        BASE_COMM_PANEL_PROFIL_INIT(sender)

        btnLock.Checked = Not (btnLock.Checked)
    End Sub


    Private Sub ToolStripButton10_Click_1(sender As Object, e As EventArgs) Handles tb_Virtual_add_peres.Click

        ' 0. Проверка эксплицации, если пересечки уже есть, то переспросить пользователя

        If psm_Vars.ExComms.Count > 0 Then
            Dim Result As MsgBoxResult
            Result = psm_Msg_Box("Пересечки уже загружены! " & vbCrLf & "Желаете повторить поиск?" & vbCrLf & "Ранее добавленные пересечки будут удалены.", MsgBoxStyle.YesNo, "ПС Профиль")
            If Result = MsgBoxResult.No Then Exit Sub
        End If

        ' 1. удаляем все пересечки, созданные штатным способом.
        ObjAcCmd.COMM_DELETE_ALL_PERES()

        ObjAcCmd.COMM_VIRTUAL_PERES_AUTO_ADD()


    End Sub

    Private Sub ToolStripButton11_Click(sender As Object, e As EventArgs) Handles tb_vertual_add_red.Click

        ' The redraw timer is stopped and the form hidden while the command runs, and both are
        ' restored afterwards.
        TmrRedraw.Enabled = False
        Me.Visible = False

        ObjAcCmd.COMM_VIRTUAL_ADD_RED_ZEM()

        Me.Visible = True
        TmrRedraw.Enabled = True

    End Sub


    ''' <summary>
    ''' Shifts the ends of segment indexTrb so the vertical change dy_Zadanie is absorbed by the
    ''' neighbours, giving dx = dy / previous func_Uklon and dx2 = dy / next func_Uklon. The current
    ''' segment and its neighbours are saved as XML and slopes in psm_Vars buffers before any check.
    ''' For example, dy = 0.1 with a previous func_Uklon of 0.02 gives dx = 5.
    ''' </summary>
    Private Sub MOVE_PLAN_PNT_2(trs As psm_Kernel.Trassa, indexTrb As Integer, dy_Zadanie As Double)

        psm_Vars.Buf_Communic_old_Uklon_master = trs.Trubs(indexTrb).func_Uklon

        psm_Vars.Buf_Communic2 = trs.Trubs(indexTrb).XmlToString
        psm_Vars.Buf_Communic2_Index = indexTrb


        Dim dx As Double, dx2 As Double
        dx = 0 : dx2 = 0



        With trs.Trubs(indexTrb)

            Dim PrevTrb As psm_Kernel.Communic = .GetPrevTrb(1)
            Dim PrevTrb2 As psm_Kernel.Communic = .GetPrevTrb(2)

            Dim nextTrb As psm_Kernel.Communic = .GetNextTrb(1)
            Dim nextTrb2 As psm_Kernel.Communic = .GetNextTrb(2)

            If PrevTrb Is Nothing = False Then
                psm_Vars.Buf_Communic_old_Uklon_LF = trs.Trubs(indexTrb - 1).func_Uklon
                psm_Vars.Buf_Communic1 = trs.Trubs(indexTrb - 1).XmlToString
                psm_Vars.Buf_Communic1_Index = indexTrb - 1

                Try
                    ' Double division by zero gives Infinity or NaN rather than an exception, so
                    ' these are rejected explicitly.
                    dx = dy_Zadanie / PrevTrb.func_Uklon
                    If Double.IsNaN(dx) Or Double.IsInfinity(dx) Then Throw New ArithmeticException()
                Catch ex As Exception
                    psm_Msg_Box("Не могу выполнить операцию для такого значения уклона", MsgBoxStyle.OkOnly, "ПС Профиль")
                    GoTo MoveEnd
                End Try

                Dim dxText As String
                dxText = Math.Abs(Math.Round(dx, 2))

                ' A negative dx shortens the previous segment and a positive dx shortens the
                ' current one. Each must keep at least 0.01 of horizontal length (base.x − x). For
                ' example, a current length of 12 with dx = 5 leaves 7, so the shift is allowed.
                If dx < 0 Then
                    Dim tx As Double
                    tx = (PrevTrb.AXE.base.x - PrevTrb.AXE.x) - Math.Abs(dx)
                    If tx < 0.01 Then
                        psm_Msg_Box("Не могу переместить точку слева на " & dxText & " м.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        GoTo MoveEnd
                    End If
                ElseIf dx > 0 Then
                    Dim tx As Double
                    tx = (.AXE.base.x - .AXE.x) - Math.Abs(dx)
                    If tx < 0.01 Then
                        psm_Msg_Box("Не могу переместить точку слева на " & dxText & " м.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        GoTo MoveEnd
                    End If
                End If
            End If

            If nextTrb Is Nothing = False Then
                psm_Vars.Buf_Communic_old_Uklon_RT = trs.Trubs(indexTrb + 1).func_Uklon
                psm_Vars.Buf_Communic3 = trs.Trubs(indexTrb + 1).XmlToString
                psm_Vars.Buf_Communic3_Index = indexTrb + 1

                Try
                    dx2 = dy_Zadanie / nextTrb.func_Uklon
                    If Double.IsNaN(dx2) Or Double.IsInfinity(dx2) Then Throw New ArithmeticException()
                Catch ex As Exception
                    psm_Msg_Box("Не могу выполнить операцию для такого значения уклона", MsgBoxStyle.OkOnly, "ПС Профиль")
                    GoTo MoveEnd
                End Try

                Dim dxText As String
                dxText = Math.Abs(Math.Round(dx2, 2))

                If dx2 < 0 Then
                    Dim tx As Double
                    ' The current segment loses both |dx2| and any positive dx already taken from
                    ' it. For example, length 10 with dx = 3 and dx2 = −4 leaves 3.
                    tx = (.AXE.base.x - .AXE.x) - Math.Abs(dx2) - Math.Max(dx, 0)
                    If tx < 0.01 Then
                        psm_Msg_Box("Не могу переместить точку справа на " & dxText & " м.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        GoTo MoveEnd
                    End If
                ElseIf dx2 > 0 Then
                    Dim tx As Double
                    tx = (nextTrb.AXE.base.x - nextTrb.AXE.x) - Math.Abs(dx2)
                    If tx < 0.01 Then
                        psm_Msg_Box("Не могу переместить точку справа на " & dxText & " м.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        GoTo MoveEnd
                    End If
                End If
            End If

        End With

        Dim dx_Prev As Double = 0
        Dim cnt As Integer = 0

        ' Axis lengths are summed up to the left vertex of the segment, then up to its right
        ' vertex. For example, with indexTrb = 2 and lengths 10, 20, 30, dx_Prev = 30 and dx_rez =
        ' 60.
        trs.AXE.Reset()

        While trs.AXE.MoveNext

            If cnt = indexTrb Then Exit While

            dx_Prev += trs.AXE.Current.Len(Nothing)

            cnt = cnt + 1

        End While

        Dim dx_rez As Double = 0

        cnt = 0
        trs.AXE.Reset()

        While trs.AXE.MoveNext

            If cnt = indexTrb + 1 Then Exit While

            dx_rez += trs.AXE.Current.Len(Nothing)

            cnt = cnt + 1

        End While

        Dim VyhodId As Integer
        Dim plan_pt_vyhod As psm_Kernel.piket = Nothing
        Dim plan_pt_vyhod2 As psm_Kernel.piket = Nothing

        ' The shifted profile distance is scaled by trs.ms.x before the matching point is looked
        ' up on the plan axis.
        plan_pt_vyhod =
            GetPlanPos(VyhodId, New psm_Kernel.piket((dx_Prev + dx) * trs.ms.x, 0, Nothing, Nothing, Nothing, Nothing, ""))
        plan_pt_vyhod2 =
            GetPlanPos(VyhodId, New psm_Kernel.piket((dx_rez + dx2) * trs.ms.x, 0, Nothing, Nothing, Nothing, Nothing, ""))

        ' If either point is missing, neither vertex is moved, so the polyline never gets only one
        ' of the two ends.
        If (plan_pt_vyhod Is Nothing Or plan_pt_vyhod2 Is Nothing) Then

            psm_Msg_Box("Точка на оси сети в плане не найдена!" & vbCrLf & "Возможно участок в профиле не соответсвует участку в плане.", MsgBoxStyle.OkOnly, "ПС Профиль")

        Else

            ' Polyline vertices indexTrb and indexTrb + 1 are the two ends of segment indexTrb.
            ObjAcfNet.acadnet_primitive_setCoordPolyline(trs.AXE.ID, indexTrb, plan_pt_vyhod)
            ObjAcfNet.acadnet_primitive_setCoordPolyline(trs.AXE.ID, indexTrb + 1, plan_pt_vyhod2)

            ' 3. Добавим точку выноса на ось сети

            ObjAcfNet.acadnet_add_ellipse(plan_pt_vyhod2, 1, 1)
            COMM_REFRESH_PROFIL(False)

            trs.SaveLocal_Data_Segments(False, False)
        End If

' Every early exit and the normal path end here, so Buf_Communic_As_move_LR is always cleared.
MoveEnd:
        psm_Vars.Buf_Communic_As_move_LR = False

    End Sub

End Class
