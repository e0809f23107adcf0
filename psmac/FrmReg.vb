Imports System.IO
Imports System.IO.File
Imports Microsoft.Win32
Public Class FrmReg 

    Public RootName As Object = ""

    Private Sub button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button1.Click
        Dim path As String = textPath.Text
        ' Stops before any registry write, so a mistyped path never reaches LOADER.
        If Not System.IO.File.Exists(path) Then
            MsgBox("Файл " & path & " не найден.")
            Return
        End If
      ' RootName is an Object and is converted to String here, so the caller must set it before
      ' the button is pressed.
      REGISTER_KEYS(path, RootName)
      Me.Close()
    End Sub

    ''' <summary>
    ''' RootACKey is a path under HKEY_CURRENT_USER and must already exist; only the Applications
    ''' and ObmeVel subkeys are created.
    ''' </summary>
    Sub REGISTER_KEYS(path As String, RootACKey As String)
      ' Диалог WindowsForm
      '
      'Регистрируем приложение только для текущего пользователя.
      'Параметр RootACKey задаёт название корневого раздела в котором находятся ключи AC на этом компе. 
      ' В каждом AC-приложении(Autodesk, BricsCAD, ZWCad,...)он разный.
      'Параметр path задаёт полный путь к файлу psm_ac.dll
      '

      ' 1. Регистрация приложения.
      '    Запись в реестр ключей и значений, которые определяют
      '    допуск к автоматической загрузке при старте программы AC
      Dim RegionalKey As RegistryKey = Registry.CurrentUser.OpenSubKey(RootACKey, True)
      ' CreateSubKey opens an existing key, so repeated registration overwrites the values instead
      ' of failing.
      Dim ApplicationSKey As RegistryKey = RegionalKey.CreateSubKey("Applications")
      Dim RegCursKey As RegistryKey = ApplicationSKey.CreateSubKey("ObmeVel")
      ' Описание программы
      RegCursKey.SetValue("DESCRIPTION", "ПС Профиль", RegistryValueKind.String)
      ' Можно ли автоматически загружать подсистему при запуске программы AC - 15
      RegCursKey.SetValue("LOADCTRLS", 15, RegistryValueKind.DWord)
      ' Полный путь к файлу подсистемы psm_ac.dll
      RegCursKey.SetValue("LOADER", path, RegistryValueKind.String)
      ' Тип сборки. 0-неуправляемая(Native sys modules). 1-управляемая
      RegCursKey.SetValue("MANAGED", 1, RegistryValueKind.DWord)
      RegCursKey.Close()
      ApplicationSKey.Close()
      RegionalKey.Close()
    End Sub

    Private Sub FrmReg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Путь к psm_ac.dll              C:\Компания\Профиль\MLOCAL\AC\psm_ac.dll
      '
      'Ключ к целевому приложению:    HKEY_CURRENT_USER\Software\ZWSOFT\ZWCAD\2012+\Applications\ObmeVel
      '
      textPath.Text = Loc_GetAppPath() & "\psm_ac.dll" ' путь где находится psm_ac.dll 
      ' This text is for display only; the registry write uses RootName directly.
      LKEY.Text = Registry.CurrentUser.Name & "\" & vbCrLf & RootName & vbCrLf & "\Applications\"
    End Sub

    Private Function Loc_GetAppPath() As String
      ' возвращаем путь где лежит psm_ac.dll
      Dim str As String
      str = System.Reflection.Assembly.GetExecutingAssembly.Location
      ' Scans back from the end to the last backslash; for "C:\Tools\psm_ac.dll" it stops at index
      ' 8.
      Dim icount As Long = CLng(str.Length) - 1
      Do While str.Substring(CInt(icount), 1) <> "\"
        icount = icount - 1
      Loop
      ' Drops the backslash and the file name, giving "C:\TOOLS"; the result is upper-cased.
      str = str.Substring(0, CInt(icount)).ToUpper()
      Return str
    End Function
  End Class
