Imports obmevel

''' <summary>
''' The settings category of the main panel: its nodes show their settings in the property grid,
''' and the grid's editors open the settings dialogs.
''' </summary>
<Collection("psm_ac")>
Public Class SettingsTests

    ''' <summary>
    ''' With a route chosen, "Общие" shows the program settings; the loaded object types, chosen in FrmFilterClass from
    ''' the grid's editor with "Точка" ticked, are saved and read back from the settings file. A
    ''' local settings set, listed as the panel lists those of the user's folder, shows under its
    ''' own node.
    ''' </summary>
    <Fact>
    Public Sub SettingsNodes_ShowTheirSettings_TheObjectTypesAreSaved()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(Nothing, h, New List(Of String))
        Dim file As String = psm_Vars.psmSettings.FileSttName
        Dim old As String = IO.File.ReadAllText(file, Text.Encoding.GetEncoding(1251))
        Try
            ' a route chosen in the tree first, as a user goes on to the settings
            Dim axis As String = AddPolyline(h, 0, 0, 30, 40)
            AddRoute(axis, "В1")
            ChooseInTree(frm, axis)

            frm.Cat_Settings.PerformClick()
            Assert.Equal("Общие", frm.dTree.SelectedNode.Text)
            Assert.Same(psm_Vars.psmSettings, frm.PropObj.SelectedObject)

            ' the row of the loaded object types chosen in the grid, and its editor opened as the
            ' grid's "..." opens it
            Dim root As GridItem = frm.PropObj.SelectedGridItem
            While root.Parent IsNot Nothing
                root = root.Parent
            End While
            Dim item As GridItem = root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).
                First(Function(g) g.PropertyDescriptor IsNot Nothing AndAlso g.PropertyDescriptor.Name = "wsDiaacadTypes")
            frm.PropObj.SelectedGridItem = item
            Dim editor As Drawing.Design.UITypeEditor = CType(item.PropertyDescriptor.GetEditor(GetType(Drawing.Design.UITypeEditor)), Drawing.Design.UITypeEditor)
            Using d As New Dialogs(Function(f)
                                       For Each c As CheckBox In Dialogs.All(f).OfType(Of CheckBox)().OrderBy(Function(x) x.Name <> "optAll")
                                           c.Checked = (c.Name = "optPnt")
                                       Next
                                       Return Dialogs.Click(f, "Принять")
                                   End Function)
                editor.EditValue(CType(item, ComponentModel.ITypeDescriptorContext), CType(item, IServiceProvider), item.Value)
                Assert.Equal({"FrmFilterClass"}, d.Seen.Select(Function(s) s.Split(":"c)(0)))
            End Using
            Assert.Equal("Точка", psm_Vars.psmSettings.wsacadTypes)
            Assert.Equal("Точка", psm_function_system.sys_Load_Settings().wsacadTypes)

            Dim loc As New SettingsLocal With {.NameSett = "мои настройки1"}
            psm_Vars.psmSettingsLocal.Add(loc)
            frm.COMM_CREATE_NODE_FOR_LOCAL_SETTINGS()
            frm.Cat_Settings.PerformClick()
            frm.dTree.SelectedNode = frm.dTree.Nodes.Find("SYS_SETTINGSмои настройки1", False).Single()
            Assert.Same(loc, frm.PropObj.SelectedObject)
        Finally
            frm.Close()
            IO.File.WriteAllText(file, old, Text.Encoding.GetEncoding(1251))
            psm_Vars.psmSettings = psm_function_system.sys_Load_Settings()
        End Try
    End Sub

    ''' <summary>
    ''' With the program's folders on a server, a local settings set made from the menu of "Общие"
    ''' is listed again under its own node once the panel is started anew.
    ''' </summary>
    <Fact>
    Public Sub LocalSet_MadeFromTheMenu_IsListedAtTheNextStart()
        Dim file As String = psm_function_system.sys_GetAppPathWork(True) & "\SETTINGS\psm_stt.xml"
        Dim old As String = IO.File.ReadAllText(file, Text.Encoding.GetEncoding(1251))
        Dim stt As Settings = psm_function_system.sys_Load_Settings()
        stt.ROOT_PROFIL_SERVER = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        stt.Save()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(Nothing, h, New List(Of String))
        Try
            IO.Directory.CreateDirectory(psm_Vars.psmSettings.GET_PATH_CURRENT_USER_FOR_DATA())
            frm.Cat_Settings.PerformClick()
            Using d As New Dialogs()
                frm.mnuSettLoc.PerformClick()
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Dim name As String = psm_Vars.psmSettingsLocal.Last().NameSett

            frm.Close()
            frm = OpenPanelLoaded(Nothing, h, New List(Of String))
            frm.Cat_Settings.PerformClick()
            Assert.Single(frm.dTree.Nodes.Find("SYS_SETTINGS" & name, False))
        Finally
            frm.Close()
            IO.Directory.Delete(stt.ROOT_PROFIL_SERVER, True)
            IO.File.WriteAllText(file, old, Text.Encoding.GetEncoding(1251))
            psm_Vars.psmSettings = psm_function_system.sys_Load_Settings()
        End Try
    End Sub

End Class
