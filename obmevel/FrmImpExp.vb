' This form moves survey data between the current drawing session and file folders under the order
' root. On load it fills three lists: LMY_DATA with counts of four in-memory collections,
' LSERV_OTHER_DATA with data files found in other users' folders (their full paths are kept in
' SERV_DATA at the same index), and LMY_LOAD with the names held by SRV_LDR. Button1 writes the
' checked collections to timestamped files and drops the checked loaded names. Button2 adds the
' checked server files to SRV_LDR, and Del_srv deletes the checked files. Every action ends by
' rebuilding the lists so that list indices and SERV_DATA stay aligned.
Imports System.IO
Imports psm_atm.psm_sys
Imports obmevel.psm_knl

Public Class FrmImpExp
    ''' <summary>
    ''' Full paths that run parallel to LSERV_OTHER_DATA, so item i of that list box is path i here.
    ''' Only COMM_IMPEXP_SERVER_SOURCE fills it, and it always clears it together with the list box.
    ''' </summary>
    Public SERV_DATA As New List(Of String)
    ' LOCAL_DATA
    Public LOCAL_DATA As New List(Of String)

    Private Sub FrmImpExp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' LMY_DATA must be filled first, because Button1_Click relies on the fixed positions 0-3
        ' created here.
        COMM_IMPEXP_USER_SOURCE()
        COMM_IMPEXP_SERVER_SOURCE()
        COMM_IMPEXP_USER_DOWNLOAD()
    End Sub

    ''' <summary>
    ''' Shows the main form again, which is expected to be hidden while this form is open.
    ''' </summary>
    Private Sub FrmImpExp_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If psm_acad_Global.Fmain_ IsNot Nothing Then
            With psm_acad_Global.Fmain_

                .Visible = True

            End With

        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ROOT_ = psm_function_system.GET_ZAKAZ_ROOT

        ' The root path carries a marker text when no order is chosen. ToUpper makes the check
        ' independent of case.
        If ROOT_.ToUpper.IndexOf("НЕ ВЫБРАН") <> -1 Then
            MessageBox.Show("Не могу опубликовать данные. Заказ не выбран", "ПС Профиль", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' если есть ROOT_=  GET_ZAKAZ_ROOT 
        ' то если нет поверхности, создаем ее
        '' если нет сетей создаем его

        If FileIO.FileSystem.DirectoryExists(ROOT_) = False Then
            ' A failure here only shows a message and the method goes on. The later Try then
            ' reports the error if writing is impossible.
            Try
                psm_function_system.PSM_CREATE_DIRECTORY(ROOT_)
            Catch ex As Exception
                psm_function_system.psm_Msg_Box("Ошибка создания папки " + vbCrLf _
                                                + ROOT_ _
                      + vbCrLf + "Обратитесь к разработчику или к администратору сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End If


        Dim PATH_NTRG As String
        ' The root is concatenated without a separator, so it must already end with a path
        ' separator.
        PATH_NTRG = ROOT_ + "Поверхности"
        Dim PATH_XML As String = ROOT_ + "Сущ_Сети"

        Try

            If Directory.Exists(PATH_NTRG) = False Then
                Directory.CreateDirectory(PATH_NTRG)
            End If

            If Directory.Exists(PATH_XML) = False Then
                Directory.CreateDirectory(PATH_XML)
            End If

            Dim s As String
            ' One timestamp is shared by all files written in this click, so they get the same
            ' suffix.
            Dim time_ = psm_function_system.CURR_TIME_FOR_FILENAME

            For i As Integer = 0 To LMY_DATA.CheckedItems.Count - 1

                s = LMY_DATA.CheckedItems.Item(i)

                ' Each checked text is matched against the fixed positions: 0 gives points
                ' (.opsm), 1 gives existing triangles (.tpsm), 2 gives planned triangles (.rpsm)
                ' and 3 gives networks (.cpsm).
                If LMY_DATA.Items(0) = s Then
                    psm_Global.psm_Vars.mggtPiketsAll.SaveAsPiket(PATH_NTRG + "\Существующие отметки_" + time_ + ".opsm")
                End If

                If LMY_DATA.Items(1) = s Then
                    psm_Global.psm_Vars.Treangles.SaveAsTrg(PATH_NTRG + "\Существующие треугольники_" + time_ _
                                                            + ".tpsm")
                End If

                If LMY_DATA.Items(2) = s Then
                    psm_Global.psm_Vars.RedTreangles.SaveAsTrg(PATH_NTRG + "\Планируемые треугольники_" + time_ _
                                                               + ".rpsm")
                End If

                If LMY_DATA.Items(3) = s Then
                    psm_Global.psm_Vars.ExComms.Save(PATH_XML + "\Существующие сети_" + time_ + ".cpsm")
                End If
            Next

        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Не могу выгрузить файлы в папку " + vbCrLf + ROOT_ + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

        ' Without a loader the click stops after writing the files.
        If psm_acad_Global.SRV_LDR Is Nothing Then Exit Sub
        COMM_IMPEXP_SERVER_SOURCE()
        ' The loop runs backwards because removing an item from Items also shrinks CheckedItems. A
        ' forward loop would skip every second checked entry.
        For I As Integer = LMY_LOAD.CheckedItems.Count - 1 To 0 Step -1
            psm_acad_Global.SRV_LDR.Names.Remove(LMY_LOAD.CheckedItems(I))
            LMY_LOAD.Items.Remove(LMY_LOAD.CheckedItems(I))
        Next
        ' Persists the reduced Names list.
        psm_acad_Global.SRV_LDR.acad_Save("", "")
    End Sub

    Private Sub COMM_IMPEXP_USER_SOURCE()

        With LMY_DATA

            ' The order of these Adds sets the indices that Button1_Click uses. Each text starts
            ' with the element count, for example "(120) ...".
            .Items.Add("(" & psm_Global.psm_Vars.mggtPiketsAll.Count & ") Натурные отметки") ' 1. Натурные отметки
            .Items.Add("(" & psm_Global.psm_Vars.Treangles.Count & ") Существующая поверхность")
            .Items.Add("(" & psm_Global.psm_Vars.RedTreangles.Count & ") Планируемая поверхность")
            .Items.Add("(" & psm_Global.psm_Vars.ExComms.Count & ") Имеющиеся сети")

        End With
    End Sub
    Private Sub COMM_IMPEXP_USER_DOWNLOAD()
        If psm_acad_Global.SRV_LDR Is Nothing Then Exit Sub
        ' Names is read from storage only when it is still empty, so any in-memory changes are
        ' kept.
        If psm_acad_Global.SRV_LDR.Names.Count = 0 Then psm_acad_Global.SRV_LDR.acad_Load()

        With LMY_LOAD

            .Items.Clear()

            For I As Integer = 0 To psm_acad_Global.SRV_LDR.Names.Count - 1
                ' IndexOf skips repeated names, so each name is shown once.
                If .Items.IndexOf(psm_acad_Global.SRV_LDR.Names(I)) = -1 Then
                    .Items.Add(psm_acad_Global.SRV_LDR.Names(I))
                End If
            Next
        End With
    End Sub

    Private Sub COMM_IMPEXP_SERVER_SOURCE()
        LSERV_OTHER_DATA.Items.Clear()
        SERV_DATA.Clear()
        Dim _lst_of_Usr_Folders = psm_function_system.GET_ALL_USER_FOLDERS()
        Try
            For a As Integer = 0 To _lst_of_Usr_Folders.Count - 1
                ' Folders that match the current user name are skipped, so only other users' data
                ' is listed.
                If Str_FindSubStr(_lst_of_Usr_Folders(a), psm_knl.psm_User.functions.sys_GetUser, True, 2) = False Then

                    Try

                        ' This inner Try lets an unreadable folder be skipped silently while the
                        ' scan goes on.
                        Dim files = FileIO.FileSystem.GetFiles(_lst_of_Usr_Folders.Item(a))
                        For fl As Integer = 0 To files.Count - 1
                            ' Mid is 1-based, so starting at Length-4 takes the last five
                            ' characters. For "C:\a\b.opsm" (length 11) it starts at 7 and gives
                            ' ".opsm", which becomes ".OPSM".
                            Dim ext As String = Mid(files(fl), files(fl).Length - 4, 5).ToUpper

                            If CanExtention(ext) Then

                                ' The path and its file name are added together, which keeps
                                ' SERV_DATA and the list box index-aligned.
                                SERV_DATA.Add(files(fl))

                                Dim finame = Path.GetFileName(files(fl))
                                LSERV_OTHER_DATA.Items.Add(finame)
                            End If
                        Next

                    Catch ex As Exception

                    End Try
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Function CanExtention(ByVal Extfile As String) As Boolean
        ' The extension must be upper-case and include the leading dot, as produced by the caller.
        Return Extfile = ".OPSM" Or Extfile = ".TPSM" Or Extfile = ".CPSM" Or Extfile = ".PPSM" Or Extfile = ".RPSM" Or Extfile = ".GPSM" Or Extfile = ".IPSM"
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '1. определяем что нужно добавить
        '2. определяем что загружено
        '3. Сравниваем

        Dim _is_ As Boolean
        Dim _one As Object

        ' БЕРЕМ ЭЛЕМЕНТ В СВОЙ СПИСОК
        'вставляем в осевой список
        ' 1) определить имеется он в списке
        ' 2) если нет элемента добавляем его
        For Each _one In LSERV_OTHER_DATA.CheckedIndices
            ' True means the checked file's path is not yet in LMY_LOAD.
            _is_ = True

            For _sec As Integer = 0 To LMY_LOAD.Items.Count - 1
                ' Compares the full path with the LMY_LOAD text. That text holds SRV_LDR.Names
                ' entries, which are full paths added below.
                If SERV_DATA.Item(_one) = LMY_LOAD.Items.Item(_sec) Then
                    _is_ = False ' значит такой элемент имеется в списке и ничего не делаем
                    Exit For
                End If
            Next

            If _is_ = True Then
                If psm_acad_Global.SRV_LDR IsNot Nothing Then
                    psm_acad_Global.SRV_LDR.Names.Add(SERV_DATA.Item(_one)) ' Добавить данные из сервера на сторону АвтоКАда
                End If
            End If
        Next

        If psm_acad_Global.SRV_LDR IsNot Nothing Then
            ' Saves and then reloads, so LMY_LOAD is rebuilt from the stored state.
            psm_acad_Global.SRV_LDR.acad_Save("", "")
            psm_acad_Global.SRV_LDR.acad_Load() ' Загрузка данных из сетей пользователя на сторону АвтоКада
        End If

        ' Функция загрузки с Сервера
        COMM_IMPEXP_SERVER_SOURCE()

        COMM_IMPEXP_USER_DOWNLOAD()

    End Sub

    Private Sub Del_srv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Del_srv.Click

        ' 2. удаляем файл 
        With LSERV_OTHER_DATA

            ' When nothing is checked, the method returns without a prompt.
            If .CheckedItems.Count = 0 Then Exit Sub

            Dim Result = psm_function_system.psm_Msg_Box("Будут удалены " & .CheckedItems.Count & " файлов", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "ПС Профиль")
            If Result = MsgBoxResult.No Then Exit Sub


            Dim i As Integer
            ' The checked indices point into SERV_DATA. The list is not changed inside the loop,
            ' so the indices stay valid. The first failed delete stops the remaining deletions.
            For Each i In .CheckedIndices

                Dim si_path As String = SERV_DATA.Item(i)

                Try
                    If File.Exists(si_path) Then File.Delete(si_path)

                Catch ex As Exception
                    psm_function_system.psm_Msg_Box("Ошибка №41" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                    Exit For
                End Try

            Next
        End With

        If psm_acad_Global.SRV_LDR IsNot Nothing Then
            psm_acad_Global.SRV_LDR.acad_Save("", "")
            psm_acad_Global.SRV_LDR.acad_Load() ' Загрузка данных из сетей пользователя на сторону АвтоКада
        End If
        ' Отобразить в списке 
        ' Функция загрузки с Сервера
        COMM_IMPEXP_SERVER_SOURCE()
        ' Rebuilds both lists so the deleted files disappear and the indices line up again.
        COMM_IMPEXP_USER_DOWNLOAD()
    End Sub

    ''Открыть папку Заказа
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim ROOT_ = psm_function_system.GET_ZAKAZ_ROOT
        Try
            ' Отрыть папку текущего заказа'
            If FileIO.FileSystem.DirectoryExists(ROOT_) = False Then
                ' When the order folder is missing, the form shows a message and closes itself.
                MessageBox.Show("Нет папки заказа. " + vbCr + "Назначиить заказ - комнада PSM_RZ.", "ПС Профиль", MessageBoxButtons.OK)
                Me.Close()
                Exit Sub
            End If

            ' Quotes are stripped from the path and then put around it again, so a path with
            ' spaces reaches Explorer as one argument.
            Shell("explorer.exe """ + ROOT_.Replace("""", "") + """", AppWinStyle.NormalFocus)

        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Ошибка №40" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub

    Private Sub LSERV_OTHER_DATA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LSERV_OTHER_DATA.SelectedIndexChanged

        ' SelectedIndex is -1 when nothing is selected. Item(-1) then throws, and the Catch shows
        ' the fallback text.
        Dim selinx = DirectCast(sender, System.Windows.Forms.CheckedListBox).SelectedIndex

        Try
            infoPath.Text = psm_function_system.sys_GetFolder(SERV_DATA.Item(selinx))
        Catch ex As Exception
            infoPath.Text = "нет папки"
        End Try
    End Sub

    Private Sub LMY_DATA_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LMY_DATA.SelectedIndexChanged

    End Sub
End Class
