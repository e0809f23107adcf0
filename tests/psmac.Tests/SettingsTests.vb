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

            ' the loaded object types chosen in the grid, its editor opened as the grid's "..." opens it
            Dim seen As List(Of String) = EditItem(frm, "wsDiaacadTypes", Function(f)
                                                                             For Each c As CheckBox In Dialogs.All(f).OfType(Of CheckBox)().OrderBy(Function(x) x.Name <> "optAll")
                                                                                 c.Checked = (c.Name = "optPnt")
                                                                             Next
                                                                             Return Dialogs.Click(f, "Принять")
                                                                         End Function)
            Assert.Equal({"FrmFilterClass"}, seen.Select(Function(s) s.Split(":"c)(0)))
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
    ''' Under "Общие" the grid's editor of each list of layers, block names and attributes opens FrmList:
    ''' the two names ticked there (layers of the drawing, block and attribute names typed in) are saved
    ''' and read back from the settings file. The level layers so chosen are offered in FrmPiksTS, opened
    ''' from its item, and the layer given there to "Точка" is saved. The server folder set in
    ''' FrmServFolders, opened from the network settings item, is saved.
    ''' </summary>
    <Fact>
    Public Sub SettingsLists_OpenTheirDialogs_TheChoiceIsSaved()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(Nothing, h, New List(Of String))
        Dim file As String = psm_Vars.psmSettings.FileSttName
        Dim old As String = IO.File.ReadAllText(file, Text.Encoding.GetEncoding(1251))
        Try
            Add(h, Pl(False, 0, 0, 10, 0), "Рельеф1")
            Add(h, Pl(False, 0, 5, 10, 5), "Рельеф2")
            frm.Cat_Settings.PerformClick()
            Dim names() As String = {"Рельеф1", "Рельеф2"}
            Dim lists As New Dictionary(Of String, Func(Of Settings, String)) From {
                {"wsDiaPikets", Function(s) s.wsPikets}, {"wsDiaPikets_RED", Function(s) s.wsPikets_RED},
                {"wsDictDiaLayers", Function(s) s.wsComm}, {"wsDiaDorogs", Function(s) s.wsDorogs},
                {"wsDialogBloks", Function(s) s.wsBlkNames}, {"wsDialogBloks_RED", Function(s) s.wsBlkNames_RED},
                {"wsDialogATT", Function(s) s.wsBlkATT}}
            For Each l As KeyValuePair(Of String, Func(Of Settings, String)) In lists
                Dim seen As List(Of String) = EditItem(frm, l.Key, Function(f)
                                                                       Dim lst As CheckedListBox = Dialogs.All(f).OfType(Of CheckedListBox)().Single()
                                                                       For Each n As String In names.Where(Function(x) Not lst.Items.Contains(x))
                                                                           Dialogs.All(f).OfType(Of TextBox)().Single().Text = n
                                                                           Dialogs.Click(f, "Добавить")
                                                                       Next
                                                                       For i As Integer = 0 To lst.Items.Count - 1
                                                                           lst.SetItemChecked(i, names.Contains(CStr(lst.Items(i))))
                                                                       Next
                                                                       Return Dialogs.Click(f, "OK")
                                                                   End Function)
                Assert.Equal({"FrmList"}, seen.Select(Function(s) s.Split(":"c)(0)))
                Assert.Equal("Рельеф1;Рельеф2", l.Value(psm_Vars.psmSettings))
                Assert.Equal("Рельеф1;Рельеф2", l.Value(psm_function_system.sys_Load_Settings()))
            Next

            ' the second level layer given to the first entity type, "Точка(Point)"; the dialog
            ' takes the ticks on its timer's tick
            Dim seenTS As List(Of String) = EditItem(frm, "wsDiaPikSL", Function(f)
                                                                            Dim sloys As CheckedListBox = Dialogs.All(f).OfType(Of CheckedListBox)().Single()
                                                                            Dialogs.All(f).OfType(Of ListBox)().Single(Function(x) x.Name = "TYPES").SelectedIndex = 0
                                                                            sloys.SetItemChecked(sloys.Items.IndexOf("Рельеф2"), True)
                                                                            Dim tm As Timer = CType(f.GetType().GetProperty("Timer1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), Timer)
                                                                            Dim till As DateTime = Now.AddSeconds(5)
                                                                            While tm.Enabled AndAlso Now < till
                                                                                Application.DoEvents()
                                                                            End While
                                                                            Return Dialogs.Click(f, "Принять")
                                                                        End Function)
            Assert.Equal({"FrmPiksTS"}, seenTS.Select(Function(s) s.Split(":"c)(0)))
            Assert.Equal("Рельеф2;", psm_Vars.psmSettings.SL_Point)
            Assert.Equal("Рельеф2;", psm_function_system.sys_Load_Settings().SL_Point)

            ' the network settings item opens FrmServFolders, locked until its password is typed
            Dim locked As Boolean = False
            Dim seenNet As List(Of String) = EditItem(frm, "SettingsNet", Function(f)
                                                                          locked = Not Dialogs.All(f).OfType(Of Button)().Single(Function(b) b.Name = "OK_Button").Enabled
                                                                          ' the password as the form's code holds it
                                                                          Dialogs.All(f).OfType(Of TextBox)().Single(Function(t) t.Name = "TextBox1").Text = "Sett"
                                                                          Dialogs.All(f).OfType(Of ComboBox)().Single().Text = "C:\psm_srv"
                                                                          Return Dialogs.Click(f, "Принять")
                                                                      End Function)
            Assert.Equal({"FrmServFolders"}, seenNet.Select(Function(s) s.Split(":"c)(0)))
            Assert.True(locked)
            Assert.Equal("C:\psm_srv", psm_Vars.psmSettings.ROOT_PROFIL_SERVER)
            Assert.Equal("C:\psm_srv", psm_function_system.sys_Load_Settings().ROOT_PROFIL_SERVER)
        Finally
            frm.Close()
            IO.File.WriteAllText(file, old, Text.Encoding.GetEncoding(1251))
            psm_Vars.psmSettings = psm_function_system.sys_Load_Settings()
        End Try
    End Sub

    ''' <summary>
    ''' FrmServFolders unlocked by its password: once the server folder typed is cleared, OK is off,
    ''' so no folder is derived from an empty one.
    ''' </summary>
    <Fact>
    Public Sub ServerFoldersDialog_WithTheServerFolderCleared_CannotBeAccepted()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelLoaded(Nothing, h, New List(Of String))
        Try
            frm.Cat_Settings.PerformClick()
            Dim accepts As Boolean = True
            EditItem(frm, "SettingsNet", Function(f)
                                             Dialogs.All(f).OfType(Of TextBox)().Single(Function(t) t.Name = "TextBox1").Text = "Sett"
                                             Dialogs.All(f).OfType(Of ComboBox)().Single().Text = "C:\psm_srv"
                                             Dialogs.All(f).OfType(Of ComboBox)().Single().Text = ""
                                             accepts = Dialogs.All(f).OfType(Of Button)().Single(Function(b) b.Name = "OK_Button").Enabled
                                             Return False
                                         End Function)
            Assert.False(accepts)
        Finally
            frm.Close()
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

    ''' <summary>
    ''' The item of this name chosen in the settings grid and its editor opened as the grid's "..." opens
    ''' it; the dialogs met, each handed to answer.
    ''' </summary>
    Private Function EditItem(ByVal frm As FrmMain, ByVal name As String, ByVal answer As Func(Of Form, Boolean)) As List(Of String)
        Dim root As GridItem = frm.PropObj.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Dim item As GridItem = root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).
            First(Function(g) g.PropertyDescriptor IsNot Nothing AndAlso g.PropertyDescriptor.Name = name)
        frm.PropObj.SelectedGridItem = item
        Dim editor As Drawing.Design.UITypeEditor = CType(item.PropertyDescriptor.GetEditor(GetType(Drawing.Design.UITypeEditor)), Drawing.Design.UITypeEditor)
        Using d As New Dialogs(answer)
            editor.EditValue(CType(item, ComponentModel.ITypeDescriptorContext), CType(item, IServiceProvider), item.Value)
            Return d.Seen
        End Using
    End Function

End Class
