' Decides at startup whether the application may start, using the first psm_Vars mode flag that is
' set. When that mode accepts, it runs FIRST_START, LOAD_DB and PSM_SHOW_MAIN in that order.
' Remote checks use objects created by class name from milania.dll, called late-bound, and their
' replies are stored in psm_Vars. Local-server mode keeps a shared Lcm in GLOBAL_AC and the seat
' name Local_Lic_User_Name: QUERY_WORK sets both and QUERY_CLOSE_LIC releases the seat. Also here:
' a server-path switch, settings loading, watcher log listing and point-on-segment lookup.
Imports System.IO
Imports milania
Imports psm_u_data
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.fExternal
Imports psm_Vars = obmevel.psm_knl.psm_Global.psm_Vars
Namespace PanelCommands
Partial Public Class Commander
  ''' <summary>
  ''' APP_INIT runs before any mode is checked. The ElseIf chain means only the first true flag is
  ''' acted on. resZ is passed on to FIRST_START and AsExeMode to PSM_SHOW_MAIN.
  ''' </summary>
  Public Shared Sub APP_START(resZ As Boolean, AsExeMode As Boolean)
    APP_INIT()
    If psm_Vars.SERVER_VER Then
      Dim cfuncFile = psm_function_system.GetAppPath() & "\milania.dll"
      ' Declared without a type, so every call on ExtObj is resolved at run time.
      Dim ExtObj
      If File.Exists(cfuncFile) Then

        ExtObj = psm_External_function.Create_Inst_ClassName(cfuncFile, "milania.mgdlc")
        If ExtObj IsNot Nothing Then
          With ExtObj
            ' After this call the code treats psm_Vars.SRV_OTV as the server's reply. An empty
            ' reply leads to the "server not responding" message further down.
            .GetComponent("Win32_Processor", "ProcessorId", psm_Vars.SRV_OTV)

          End With
          Dim Otvet = ""
          If psm_Vars.SRV_OTV <> "" Then
            If psm_Vars.SRV_OTV = "333" Then
              Dim F = New milania.psmMsg
              F.ShowDialog()
              Return
            End If
            Dim isLocalError As Integer = 0
            ' The reply is split on "|" and its third field becomes Otvet, so "a|b|c" gives "c".
            ' With fewer than three fields arr(2) throws; the Catch shows psmMsg and flags an
            ' error.
            Dim arr() = psm_Vars.SRV_OTV.Split("|")
            ' A reply containing this phrase is not split. The whole reply is shown in the license
            ' form instead.
            If psm_Vars.SRV_OTV.ToUpper.IndexOf("НОВЫЙ ИЛИ") <> -1 Then
              isLocalError = 1
              Otvet = psm_Vars.SRV_OTV
            Else
              Try
                Otvet = arr(2)
              Catch ex As Exception
                Dim F = New milania.psmMsg
                F.ShowDialog()
                isLocalError = 1
              End Try

            End If
            ' A reply with the first marker word but without the second is also treated as an
            ' error.
            If psm_Vars.SRV_OTV.IndexOf("недоступен") <> -1 And psm_Vars.SRV_OTV.IndexOf("станет") = -1 Then
              isLocalError = 1
            End If
            ' isLocalError is an Integer, so any nonzero value counts as True. On error the
            ' license form shows Otvet and startup stops.
            If isLocalError Then
              Dim flic = New FrmLicInfo
              flic.LicDt.Text = Otvet
              flic.SetImageStatus(isLocalError)
              flic.ShowDialog()
              Return
            End If
            ' The query time and the raw reply are recorded before the main window is opened.
            psm_Vars.NEXT_QUERY = Now
            psm_Vars.OLD_OTVET = psm_Vars.SRV_OTV
            psm_Vars.SRV_STATUS = Otvet

            psm_Cmd.psm_commads.FIRST_START(resZ, False)
            LOAD_DB()
            PSM_SHOW_MAIN(True, False, AsExeMode)
          Else
            MsgBox("Сервер Профиль не отвечает." & vbCrLf & "Проверьте подключене к сети Интернет.")
          End If
        Else
          MsgBox("Ошибка 1200: Компонент модуля milania.dll не найден")
        End If
      Else
        MsgBox("Ошибка 1223: Не найден модуль milania.dll ")
      End If

    ElseIf psm_Vars.SERVER_CLOUDE Then
      Dim cfuncFile = psm_function_system.GetAppPath() & "\milania.dll"
      Dim file1 = psm_function_system.GetAppPath() & "\psm_open.dll"
      Dim FileBuffer = New List(Of String)
      ' psm_open.dll is read as a text file whose first line is an id and second line a password.
      ' If the file is absent, a new GUID and an 8-character password are generated and saved.
      Try
        If File.Exists(file1) Then
          FileBuffer = File.ReadAllLines(file1).ToList
        Else
          FileBuffer.Add(Guid.NewGuid.ToString)
          Dim m As New mgdlc
          FileBuffer.Add(m.GenerPassw(8))
          File.WriteAllLines(file1, FileBuffer.ToArray)
        End If
      Catch ex As Exception
        FileBuffer.Add("-1")
        FileBuffer.Add("11111111")
      End Try
      psm_Vars.USER_OPEN_ID = FileBuffer(0)
      psm_Vars.USER_PSW = FileBuffer(1)
      Dim ExtObj
      If File.Exists(cfuncFile) Then

        ExtObj = psm_External_function.Create_Inst_ClassName(cfuncFile, "milania.mgduser")
        If ExtObj IsNot Nothing Then
          Dim OP_TYPE = ""
          Dim RETURN_INFO = ""
          Dim isBASE = False
          Dim TestplaneMode = 0
          Dim OPEN_MODE = ""
          With ExtObj
            Dim b As String

            ' The user buffer is built from OrgID_FORMAT. The code then reads OPEN_MODE as the
            ' server's answer to SendUserInfo.
            b = .GetBuffer_2021_09_20_WORK(True, psm_Vars.OrgID_FORMAT)
            .SendUserInfo(b, RETURN_INFO, OP_TYPE, isBASE, TestplaneMode, "work", OPEN_MODE)

          End With
          ' An empty OPEN_MODE means no answer was received, so startup stops.
          If OPEN_MODE = "" Then
            MsgBox("Нет ответа от сервера Профиль")
            Return
          End If
          ' "204" shows the registration form but does not start the application. Codes matched by
          ' none of these checks end the method with no message.
          If OPEN_MODE = "204" Then
            Dim flic = New FrmLicInfo
            flic.LicDt.Text = "Регистарция нового пользователя ПС Профиль"
            flic.SetImageStatus(1)
            flic.ShowDialog()
          End If
          ' "400" and "444" start the application, and the code itself is kept as SRV_STATUS.
          If OPEN_MODE = "400" Or OPEN_MODE = "444" Then
            psm_Vars.SRV_STATUS = OPEN_MODE
            psm_Cmd.psm_commads.FIRST_START(resZ, False)
            LOAD_DB()
            PSM_SHOW_MAIN(True, False, AsExeMode)
          End If
          If OPEN_MODE = "000" Then
            MsgBox("Нет свободных лицензий в сети", MsgBoxStyle.OkOnly, "ПС Профиль")
            Return
          End If
        End If
      End If
    ElseIf psm_Vars.SERVER_LIC_35 Then
      Dim file = psm_function_system.GetAppPath() & "\milania.dll"
      Dim ExtObj = psm_External_function.Create_Inst_ClassName(file, "milania.mgduser")
      If ExtObj IsNot Nothing Then

        Dim b As String = ExtObj.GetBufferFromFile

        ' Any of these three markers shows the license form with empty text and stops.
        If b = "NO_FILE" Or b = "NO_MATHER" Or b = "DEF_DATA" Then
          Dim flic = New FrmLicInfo
          flic.LicDt.Text = ""
          flic.SetImageStatus(1)
          flic.ShowDialog()
          Return
        End If
        Dim OP_TYPE = ""
        Dim RETURN_INFO = ""
        Dim isBASE = False
        Dim TestplaneMode = 0
        Dim ServerReturn = ""

        ExtObj.SendUserInfo(b, OP_TYPE, RETURN_INFO, isBASE, TestplaneMode, "work", ServerReturn)


        ' "100" starts at once. "333" shows RETURN_INFO and stops. "222" shows the expiry text.
        ' Any other code shows the days left, for example TestplaneMode 12 gives "Осталось 12
        ' дней.". After the form, startup continues only if flic.WorkOK is set.
        If OP_TYPE <> "100" Then
          If OP_TYPE = "333" Then
            MsgBox(RETURN_INFO, , "ПС Профиль")
            Return
          End If
          Dim flic = New FrmLicInfo
          If OP_TYPE = "222" Then
            flic.LicDt.Text = "Период использования 35 дней истёк. " + vbCrLf +
                          "Вы можете продолжить работать в программе за 3600 рублей в месяц." + vbCrLf +
                          "тел.: +7 (900) 555-01-23"
          Else
            flic.LicDt.Text = "Осталось " + TestplaneMode.ToString + " дней."

          End If

          flic.SetImageStatus(1)
          flic.ShowDialog()
          If flic.WorkOK Then
            psm_Vars.SRV_STATUS = "Осталось работать в программе " & TestplaneMode & " дней."
            psm_Cmd.psm_commads.FIRST_START(resZ, False)
            LOAD_DB()
            PSM_SHOW_MAIN(True, False, AsExeMode)
          End If
        Else


          psm_Vars.SRV_STATUS = "Осталось работать в программе " & TestplaneMode & " дней."
          psm_Cmd.psm_commads.FIRST_START(resZ, False)
          LOAD_DB()
          PSM_SHOW_MAIN(True, False, AsExeMode)

        End If

      End If
    ElseIf psm_Vars.STAB_VER Then
      Dim cfuncFile = psm_function_system.GetAppPath() & "\milania.dll"
      Dim ExtObj
      If File.Exists(cfuncFile) Then
        ExtObj = psm_External_function.Create_Inst_ClassName(cfuncFile, "milania.mgdlc")
        If ExtObj IsNot Nothing Then
          With ExtObj
            ' The processor id is stored in SRV_OTV, but the start decision here depends only on
            ' ControlHash.
            .GetComponent("Win32_Processor", "ProcessorId", psm_Vars.SRV_OTV)

          End With
        End If
      End If

      ' Only a ControlHash of 77 lets startup continue. Any other value shows the license form
      ' with empty text.
      If psm_function_system.ControlHash() <> 77 Then

        Dim flic = New FrmLicInfo
        flic.LicDt.Text = ""
        flic.SetImageStatus(1)
        flic.ShowDialog()

      Else
        psm_Cmd.psm_commads.FIRST_START(resZ, False)
        LOAD_DB()
        PSM_SHOW_MAIN(True, False, AsExeMode)

      End If

    ElseIf psm_Vars.LOCAL_SRV Then
      ' Startup continues only if QUERY_WORK obtained a seat from the local license server.
      If QUERY_WORK() Then
        psm_Cmd.psm_commads.FIRST_START(resZ, False)
        LOAD_DB()
        PSM_SHOW_MAIN(True, False, AsExeMode)
      End If

    ElseIf psm_Vars.OPEN_KEY_VER Then
      ' When the audit fails, the key form is shown and startup does not continue in this call,
      ' whatever the form does.
      If psm_lic.GENERATE.licAudit = False Then
        Dim f As psm_lic.FrmOpenKey
        f = New psm_lic.FrmOpenKey
        f.ShowDialog()


      Else
        psm_Cmd.psm_commads.FIRST_START(resZ, False)
        LOAD_DB()
        PSM_SHOW_MAIN(True, False, AsExeMode)

      End If
    Else
      ' The fallback mode requires psm_atm's Functional_ver to be "usb".
      If Global.psm_atm.psm_sys.Functional_ver = "usb" Then
        psm_Cmd.psm_commads.FIRST_START(resZ, False)
        LOAD_DB()
        PSM_SHOW_MAIN(True, False, AsExeMode)

      Else
        MsgBox("Ошибка 19: Несоответствие функциональной версии в модуле psm_atm.dll.")
      End If
    End If

  End Sub
  ''' <summary>
  ''' Holds "machine.user" once QUERY_WORK has run. QUERY_CLOSE_LIC uses it to release the same
  ''' seat.
  ''' </summary>
  Public Shared Local_Lic_User_Name As String

  ''' <summary>
  ''' Does nothing if QUERY_WORK never created the shared Lcm.
  ''' </summary>
  Public Shared Sub QUERY_CLOSE_LIC()

    If GLOBAL_AC.Lcm IsNot Nothing Then
      GLOBAL_AC.Lcm.RemoveWork(Local_Lic_User_Name)
    End If


  End Sub
  ''' <summary>
  ''' Compares the upper-cased root of Path with the list entries. For example, "z:\lic" gives
  ''' "Z:\", which matches only an entry equal to "Z:\". An empty list returns 0, which converts to
  ''' False.
  ''' </summary>
  Shared Function IsNetDriver(Path As String) As Boolean
    Dim lst = psm_function_system.GetNetDrivers

    If lst.Count = 0 Then Return 0
    Dim RootPath = System.IO.Path.GetPathRoot(Path).ToUpper

    Return lst.Find(Function(x) RootPath = x) IsNot Nothing

  End Function
  ''' <summary>
  ''' Returns True only when Lcm.QueryWork grants a seat. Every other path shows a message and
  ''' returns 0, which is False.
  ''' </summary>
  Public Shared Function QUERY_WORK() As Boolean
    Dim computerName = System.Environment.MachineName
    Dim sessionUserName = System.Environment.UserName
    Local_Lic_User_Name = computerName + "." + sessionUserName
    ' LSP must exist and lie on a network drive. The Lcm itself is built from Local_ServerPath.
    If System.IO.Directory.Exists(psm_Vars.psmSettings.LSP) = False Then
      psm_function_system.psm_Msg_Box("Ошибка 55: Путь локального сервера лицензий не наcтроен!" & vbCrLf & "Обратитесь к администаратору сети.", vbOKOnly, "ПС Профиль")
      Return 0
    End If
    Dim ServerDBPath = psm_Vars.psmSettings.Local_ServerPath
    Try
      If IsNetDriver(psm_Vars.psmSettings.LSP) Then

        ' The Lcm is created once and reused by later calls and by QUERY_CLOSE_LIC.
        If GLOBAL_AC.Lcm Is Nothing Then
          GLOBAL_AC.Lcm = New Lcm(ServerDBPath)
        End If
        If GLOBAL_AC.Lcm IsNot Nothing Then
          If GLOBAL_AC.Lcm.load = True Then
            Dim Me_ = New Worker(Local_Lic_User_Name)
            If Me_ IsNot Nothing Then
              If GLOBAL_AC.Lcm.QueryWork(obmevel.psm_knl.psm_sys.OrgID,
                                         Me_,
                                         ServerDBPath) Then
                Return True
              End If
              ' The refusal message reports occupied seats as works.Count out of LicCount.
              psm_function_system.psm_Msg_Box("Отказано в предоставлении лицензии!" & vbCrLf & "Занято лицензий: " & GLOBAL_AC.Lcm.works.Count & " из " & GLOBAL_AC.Lcm.LicCount(ServerDBPath) & " возможных.", vbOKOnly, "ПС Профиль")
            End If
          Else
            psm_function_system.psm_Msg_Box("Ошибка 21: Не могу получить данные мониторинга лицензий", vbOKOnly, "ПС Профиль")
          End If

        Else
          psm_function_system.psm_Msg_Box("Ошибка 22: Ошибка сервера лицензий", vbOKOnly, "ПС Профиль")
        End If
      Else
        psm_function_system.psm_Msg_Box("Ошибка 23:Неверный тип пути к серверу лицензий", vbOKOnly, "ПС Профиль")
      End If
    Catch ex As Exception
      ' Any exception is reported with its message, and the method returns False.
      psm_function_system.psm_Msg_Box("Ошибка 24: " & ex.Message, vbOKOnly, "ПС Профиль")
    End Try

    Return 0
  End Function
  ''' <summary>
  ''' whs must be filled before PSM_MONITOR_FILL_DATA runs. Each watcher's log lines are added to
  ''' the list box in order.
  ''' </summary>
  Public Shared whs As List(Of psm_Watcher)
  Public Shared Sub PSM_MONITOR_FILL_DATA(ByRef Lst As ListBox)

    Dim s = ""
    For Each h In whs
      For Each se In h.log
        s += se
        Lst.Items.Add(se)
      Next

    Next
  End Sub

  ''' <summary>
  ''' Looks for psm_updateServer.txt in the current server root. If it names an existing directory
  ''' different from that root, the user is asked whether to switch.
  ''' </summary>
  Public Shared Sub COMM_UPDATA_SERVER_PATH()
    psm_function_system._sys_GetAppPathWork(True)
    Dim file = psm_Vars.psmSettings.ROOT_PROFIL_SERVER & "\psm_updateServer.txt"
    If System.IO.File.Exists(file) Then
      Dim newServerPath As String = System.IO.File.ReadAllText(file)
      If System.IO.Directory.Exists(newServerPath) AndAlso newServerPath <> "" Then
        If System.IO.Directory.Exists(newServerPath) AndAlso
            psm_Vars.psmSettings.ROOT_PROFIL_SERVER <> newServerPath Then
          If MsgBoxResult.Yes = psm_function_system.psm_Msg_Box("Обнаружен новый путь к серверу программы Профиль." + vbCr + newServerPath + vbCrLf + "Вы хотите, что бы ссылки ваших проектных решений переключились " + vbCr + "на новое местоположение сервера.", vbYesNo, "ПС Профиль") Then
            If psm_Vars.psmSettings IsNot Nothing Then
              Try
                ' acad_Save receives the old and new paths. Its errors are ignored so the new path
                ' is still stored.
                psm_acad_Global.SRV_LDR.acad_Save(psm_Vars.psmSettings.ROOT_PROFIL_SERVER, newServerPath)

              Catch ex As Exception


              End Try
              psm_Vars.psmSettings.ROOT_PROFIL_SERVER = newServerPath
              ' The other server roots are emptied, so no value from the old location is saved
              ' with the new one.
              psm_Vars.psmSettings.ROOT_PUBLIC_SERVER = ""
              psm_Vars.psmSettings.ROOT_STAT_SERVER = ""
              psm_Vars.psmSettings.ROOT_BASE_SERVER = ""
              psm_Vars.psmSettings.ROOT_USERS_SERVER = ""
              psm_Vars.psmSettings.Save()
              psm_function_system.psm_Msg_Box("Новый путь к серверу: " + psm_Vars.psmSettings.ROOT_PROFIL_SERVER, vbOKOnly, "ПС Профиль")

            Else
              psm_function_system.psm_Msg_Box("Ошибка 103.  Не могу настроить путь к серверу", vbOKOnly, "ПС Профиль")
            End If


          End If
        End If
      End If

    End If




  End Sub

  ''' <summary>
  ''' Loads only when Get_ActiveFile succeeds. Errors while loading settings are swallowed, and the
  ''' main window is still shown.
  ''' </summary>
  Shared Sub PSM_POS_INIT()
    If Get_ActiveFile() Then
      psm_Vars.oSHT = psm_function_system.sys_load_oShtamps
      Try

        psm_Vars.psmSettings = psm_function_system.sys_Load_Settings("10")
        psm_Vars.psmSettingsUsers = psm_function_system.sys_Load_Settings_Other()
        ' The primary settings are inserted at index 0, so psmSettingsUsers(0) is always the
        ' current user's settings.
        psm_Vars.psmSettingsUsers.Insert(0, psm_Vars.psmSettings)
        sys_load_shapky()
      Catch ex As Exception

      End Try
      PSM_SHOW_MAIN(False, False, False)
    End If

  End Sub
  ''' <summary>
  ''' The XML library is preferred. If Load_Shapky returns Nothing, the headers are imported from
  ''' the DWG in the same RESOURCES folder instead.
  ''' </summary>
  Shared Sub sys_load_shapky()
    Try
      Dim isLoad = psm_function_system.Load_Shapky(psm_function_system._sys_GetAppPathWork(True) & "\RESOURCES\psm_shapky.xml")
      If isLoad IsNot Nothing Then
        psm_Vars.Libs_Shaps = isLoad
      Else
        psm_Cmd.psm_commads.COMM_IMPORT_SHAPKY(psm_function_system._sys_GetAppPathWork(True) & "\RESOURCES\acad_shapky.dwg")

      End If
    Catch ex As Exception
      MsgBox("Ошибка 207: " & ex.Message)
    End Try

  End Sub
  ''' <summary>
  ''' Treats consecutive vertices as segments and returns the start index of the first segment for
  ''' which InLine accepts p. With 4 vertices, i runs 0..2; a point on the segment from vertex 1 to
  ''' vertex 2 returns 1. Fewer than two vertices, or no match, returns -1.
  ''' </summary>
  Shared Function IsMyCoord(vertex As psm_Kernel.arrPikets, p As psm_Kernel.piket) As Integer
    If vertex Is Nothing Then Return -1
    Dim index = -1
    For i = 0 To vertex.Count - 2
      ' The segment is built from a copy of vertex(i) with vertex(i+1) appended.
      Dim iSeg = vertex(i).Copy(True)
      iSeg.Add(vertex(i + 1))
      If iSeg.InLine(p, Nothing, 0) Then Return i
    Next
    Return index
  End Function
  ''' <summary>
  ''' Each element is already a segment. Returns the first index whose InLine accepts p, or -1 for
  ''' Nothing or no match.
  ''' </summary>
  Shared Function IsMyCoordSigm(sigments As psm_Kernel.arrPikets, p As psm_Kernel.piket) As Integer
    If sigments Is Nothing Then Return -1
    Dim index = -1
    For i = 0 To sigments.Count - 1

      If sigments(i).InLine(p, Nothing, 0) Then Return i
    Next
    Return index
  End Function

End Class
End Namespace
