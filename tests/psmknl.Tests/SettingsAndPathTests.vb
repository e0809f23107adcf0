Imports System.Text

''' <summary>Settings read from SETTINGS\psm_stt.xml (code page 1251) beside the kernel, and the application path.</summary>
<Collection("kernel files")>
Public Class SettingsAndPathTests

    ''' <summary>
    ''' The path is built once from the work folder with the flag True. Every test here reads,
    ''' overwrites and restores this one file, so the class shares the "kernel files" collection and
    ''' xUnit does not run it alongside the other classes of that collection.
    ''' </summary>
    Private Shared ReadOnly SttFile As String = psm_function_system.sys_GetAppPathWork(True) & "\SETTINGS\psm_stt.xml"

    <Fact>
    Public Sub AppPath_is_the_kernel_folder_in_its_own_case()
        ' The kernel folder comes from the assembly that holds Trassa, and Assert.Equal compares
        ' the exact strings, letter case included.
        Dim dir As String = Path.GetDirectoryName(GetType(Trassa).Assembly.Location)
        Assert.Equal(dir, psm_function_system.GetAppPath())
        Assert.Equal(dir, psm_function_system.sys_GetAppPathWork(False))
        Assert.True(File.Exists(SttFile), SttFile)
    End Sub

    <Fact>
    Public Sub Settings_saved_and_read_back_in_1251()
        ' Keeps the file text, read in code page 1251, so that Finally can write it back even when
        ' an assertion fails.
        Dim saved As String = File.ReadAllText(SttFile, Encoding.GetEncoding(1251))
        Try
            Dim st As Settings = psm_function_system.sys_Load_Settings()
            st.PROJ_USER = "Иванов"
            st.WinPos = "10:20:700:500"
            ' Save has to write code page 1251 bytes for the byte check below to pass.
            st.Save()
            Dim bytes As Byte() = File.ReadAllBytes(SttFile)
            Assert.Contains(CByte(&HC8), bytes) ' "И" in code page 1251

            Dim back As Settings = psm_function_system.sys_Load_Settings()
            Assert.Equal("Иванов", back.PROJ_USER)
            ' The left position is the first of the four colon-separated WinPos fields, so 10
            ' here.
            Assert.Equal(10, GetLeftFrom(back))
        Finally
            File.WriteAllText(SttFile, saved, Encoding.GetEncoding(1251))
        End Try
    End Sub

    <Fact>
    Public Sub Broken_settings_file_gives_the_defaults()
        Dim saved As String = File.ReadAllText(SttFile, Encoding.GetEncoding(1251))
        Try
            ' A truncated XML document; loading it must return the default settings instead of
            ' throwing.
            File.WriteAllText(SttFile, "<Settings><WinPos>", Encoding.GetEncoding(1251))
            Dim st As Settings = psm_function_system.sys_Load_Settings()
            Assert.NotNull(st)
            Assert.Equal("50:50:600:400", st.WinPos)
        Finally
            File.WriteAllText(SttFile, saved, Encoding.GetEncoding(1251))
        End Try
    End Sub

    <Fact>
    Public Sub Licence_modes_come_from_the_settings_and_none_is_on_by_default()
        ' psmSettings is shared state, so it is kept and put back in Finally for the other tests.
        Dim old As Settings = psm_Vars.psmSettings
        Try
            psm_Vars.psmSettings = psm_function_system.sys_Load_Settings()
            Assert.False(psm_Vars.SERVER_VER() Or psm_Vars.SERVER_CLOUDE() Or psm_Vars.SERVER_LIC_35() Or
                         psm_Vars.STAB_VER() Or psm_Vars.LOCAL_SRV() Or psm_Vars.OPEN_KEY_VER())
            Assert.NotEqual("usb", psm_sys.Functional_ver)
            ' The mode checks read LicMode from the current psmSettings on each call, so the
            ' change takes effect without reloading.
            psm_Vars.psmSettings.LicMode = "local_srv"
            Assert.True(psm_Vars.LOCAL_SRV())
            Assert.False(psm_Vars.SERVER_VER())
        Finally
            psm_Vars.psmSettings = old
        End Try
    End Sub

    <Fact>
    Public Sub Server_folders_default_under_the_profile_server()
        Dim st As New Settings
        st.ROOT_PROFIL_SERVER = "\\srv\profil"
        st.STAT_USER = "petrov"
        ' Profile root, then STAT, then the user name.
        Assert.Equal("\\srv\profil\STAT\petrov", st.GET_PATH_CURRENT_USER_FOR_STAT())
        st.ROOT_PUBLIC_SERVER = "D:\pub"
        Assert.Equal("D:\pub", st.ROOT_PUBLIC_SERVER)
    End Sub

    ''' <summary>
    ''' GetLeftSetting reads the shared psmSettings, so the given settings are swapped in only for
    ''' that call and the old ones come back in Finally.
    ''' </summary>
    Private Shared Function GetLeftFrom(ByVal st As Settings) As Integer
        Dim old As Settings = psm_Vars.psmSettings
        psm_Vars.psmSettings = st
        Try
            Return psm_Vars.GetLeftSetting()
        Finally
            psm_Vars.psmSettings = old
        End Try
    End Function
End Class
