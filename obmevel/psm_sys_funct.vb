' Fills project-name lists and asks the server whether a program update exists. sys_LOAD_ZAKS
' reads names from main.PREG under ROOT_PUBLIC_SERVER through ProjMng. If nothing is read, it uses
' that root's folder names instead. QueryUpdate sends the vendor, organisation ID, version and
' date from psm_Vars to milania.Can_Update.CanUpdate. It then shows the result in a message box or
' returns it as a status string.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global

Module psm_sys_funct

    ''' <summary>
    ''' Builds a temporary list through the List overload and appends it, so items already in the
    ''' ComboBox stay.
    ''' </summary>
    Sub sys_LOAD_ZAKS(ByRef destList As ComboBox)
        Dim proj_list As New List(Of String)
        sys_LOAD_ZAKS(proj_list)
        destList.Items.AddRange(proj_list.ToArray)
    End Sub

    ''' <summary>
    ''' SUB загрузки списка проектов в выбранный список
    ''' </summary>
    ''' <param name="destList"></param>
    Public Sub sys_LOAD_ZAKS(ByRef destList As List(Of String))
        ' Any exception while reading the project file is swallowed, which leaves destList empty
        ' so the folder fallback runs.
        Try
            destList.Clear()
            Dim proj_list As List(Of String)
            Dim _proj As New psm_proj.ProjMng
            proj_list = _proj.ProjectListName(psm_Global.psm_Vars.psmSettings.ROOT_PUBLIC_SERVER & "\main.PREG")
            If proj_list IsNot Nothing Then
                destList.AddRange(proj_list.ToArray)
            End If
        Catch ex As Exception

        End Try
        If destList.Count = 0 Then
            Dim folList As String()
            If Not IO.Directory.Exists(psm_Vars.psmSettings.ROOT_PUBLIC_SERVER) Then
                Try
                    IO.Directory.CreateDirectory(psm_Vars.psmSettings.ROOT_PUBLIC_SERVER)
                Catch ex As Exception

                End Try

            End If
            ' Checked again because the creation attempt above fails silently; on failure the user
            ' is told and the list stays empty.
            If Not IO.Directory.Exists(psm_Vars.psmSettings.ROOT_PUBLIC_SERVER) Then
                MessageBox.Show("Ошибка 304 Не могу создать папку " & psm_Vars.psmSettings.ROOT_PUBLIC_SERVER & vbCrLf & "Возможно у вас нет прав на создание папки." & vbCrLf & "Обратитесь к Администратору.")
                Exit Sub
            End If
            folList = IO.Directory.GetDirectories(psm_Vars.psmSettings.ROOT_PUBLIC_SERVER & "\")
            If folList IsNot Nothing Then
                For Each fol In folList
                    destList.Add(FileIO.FileSystem.GetName(fol))
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Always returns PROFIL, so every update query is made for that system.
    ''' </summary>
    Public Function Select_CAD_VENDOR() As milania.Can_Update.CAD_SYS
        Return milania.Can_Update.CAD_SYS.PROFIL
    End Function

    Public Function QueryUpdate(ByVal sender As Object, ByVal msg As Boolean) As String
        Try

            Dim sys As milania.Can_Update.CAD_SYS = Select_CAD_VENDOR()
            Dim ver As Integer = psm_Vars.End_Ver
            Dim dat As String = psm_Vars.Date_Present_01
            Dim corg As String
            Dim Otv As String
            Dim Titr As String
            corg = psm_Vars.OrgID_FORMAT
            Otv = milania.Can_Update.CanUpdate(sys, corg, ver, dat)
            Otv = Otv.Trim
            Titr = "Нет обновлений программы ПРОФИЛЬ " & vbCrLf & "или обновления установлены."
            ' Only the trimmed reply "801" selects the new-version text; any other reply keeps the
            ' no-updates text.
            If Otv = "801" Then Titr = "Ваша текущая версия" & vbCrLf & psm_Vars.DATE_REL & vbCrLf & "Имеется новая версия." & vbCrLf & "Обратитесь в поддержку через сайт: " & vbCrLf & "obmevel.su" & vbCrLf & "Не забываете посетить раздел НОВОСТИ"
            ' With msg set, sender must be a ToolStripButton; a failed cast lands in the Catch,
            ' and success falls through to return an empty string.
            If msg Then
                CType(sender, ToolStripButton).ToolTipText = Titr
                MessageBox.Show(Titr, "ПС Профиль")
            Else
                If Otv = "801" Then
                    Return "Есть обновления в личном кабинете http://obmevel.su/cabs/"
                Else
                    Return "Нет обновлений"
                End If
            End If

        Catch ex As Exception
            If msg Then
                MessageBox.Show("Запрос не выполнен. " & vbCrLf & "Проверьте подключение к интернету.")
            Else
                Return "Запрос к серверу не выполнен"
            End If
        End Try
        Return ""
    End Function
End Module
