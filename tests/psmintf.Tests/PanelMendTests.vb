''' <summary>
''' Jobs of the panel opened behind the licence checks (FIRST_START, LOAD_DB, PSM_SHOW_MAIN) on the
''' host stand-in: a failed publication, the wheel with no settings, the bore logs cancelled and the
''' formats menu.
''' </summary>
<Collection("panel")>
Public Class PanelMendTests

    ''' <summary>The panel with a water main of two pipes active.</summary>
    Private Shared Function OpenPanelWithRoute() As FrmMain
        Dim axeId As String = Nothing
        Dim frm As FrmMain = WellRefitAndGnbTests.OpenPanel(NewHost("psm_ac"), axeId)
        Dim trs As Trassa = WaterMain(axeId)
        trs.Trubs.Clear()
        AddPipes(trs, 98, 50, 30)
        Activate(frm, trs)
        Return frm
    End Function

    ''' <summary>A publication whose server folder cannot be made (a file stands in its path): the user is told.</summary>
    <Fact>
    Public Sub Publish_FolderCannotBeMade_IsReported()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Dim seen As New List(Of String)
        Dim tmr As Timer = WellRefitAndGnbTests.AnswerDialogs(seen)
        Dim root As String = psm_Vars.psmSettings.ROOT_PUBLIC_SERVER
        Dim blocker As String = Path.GetTempFileName()
        Try
            psm_Vars.psmSettings.ROOT_PUBLIC_SERVER = blocker & "\PUBLIC"
            Using f As New FrmPublicTrs
                f.Show()
                CType(f.Controls.Find("ModeInput", True)(0), RadioButton).Checked = True
                CType(f.Controls.Find("ZakNew", True)(0), TextBox).Text = "Заказ 1"
                CType(f.Controls.Find("txtUser", True)(0), TextBox).Text = "Иванов И.И."
                Dim send As Button = CType(f.Controls.Find("bSend", True)(0), Button)
                Dim till As DateTime = Now.AddSeconds(5)
                While Not send.Enabled AndAlso Now < till
                    Application.DoEvents()
                End While
                send.PerformClick()
            End Using
            Assert.Contains(seen, Function(s) s.Contains("Не могу опубликовать данные."))
        Finally
            psm_Vars.psmSettings.ROOT_PUBLIC_SERVER = root
            File.Delete(blocker)
            tmr.Stop()
            frm.Close()
        End Try
    End Sub

    ''' <summary>The wheel over the profile while the settings are not loaded: no error, and the profile's fonts stay usable.</summary>
    <Fact>
    Public Sub Wheel_WithoutSettings_KeepsFontsUsable()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Dim setts As Settings = psm_Vars.psmSettings
        Try
            frm.bPlan.Visible = False
            psm_Vars.psmSettings = Nothing
            GetType(Control).GetMethod("OnMouseWheel", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, {New MouseEventArgs(MouseButtons.None, 0, 10, 10, -120)})
            Using g As Graphics = frm.pBox.CreateGraphics()
                Assert.True(g.MeasureString("1", frm.gkfnt).Width > 0)
                Assert.True(g.MeasureString("1", frm.gkfnt_MIP).Width > 0)
            End Using
        Finally
            psm_Vars.psmSettings = setts
            frm.Close()
        End Try
    End Sub

    ''' <summary>A bore added and a log pasted, then cancelled: the route's logs stay; the same through OK: they are taken.</summary>
    <Fact>
    Public Sub BoreLogs_CancelKeepsTheRoutes_OkTakesThem()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Try
            Dim bore As New GNB_Data("Прокол1") With {.Data = New List(Of Double) From {1.5}, .DataZem = New List(Of Integer) From {120}}
            Dim logs As New List(Of GNB_Data) From {bore}
            psm_Vars.ActiveTrassa.gnb_Datas = logs
            For Each button As String In {"Button1", "Button2"}
                Using f As New Frm_GNB_Data
                    f.Show()
                    CType(f.Controls.Find("ToolStrip1", True)(0), ToolStrip).Items("bAdd").PerformClick()
                    Clipboard.SetText("0.5" & vbTab & "140" & vbCrLf)
                    CType(f.Controls.Find("Button3", True)(0), Button).PerformClick()
                    CType(f.Controls.Find(button, True)(0), Button).PerformClick()
                End Using
                If button = "Button1" Then
                    Assert.Same(logs, psm_Vars.ActiveTrassa.gnb_Datas)
                    Assert.Single(logs)
                    Assert.Equal({1.5}, bore.Data)
                    Assert.Equal({120}, bore.DataZem)
                End If
            Next
            Assert.Equal({"Прокол1", "Прокол2"}, psm_Vars.ActiveTrassa.gnb_Datas.Select(Function(g) g.Name))
            Assert.Equal({0.5}, psm_Vars.ActiveTrassa.gnb_Datas(0).Data)
            Assert.Equal({140}, psm_Vars.ActiveTrassa.gnb_Datas(0).DataZem)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>The formats button clicked twice: its menu holds the five formats once.</summary>
    <Fact>
    Public Sub FormatsButton_ClickedTwice_ListsEachFormatOnce()
        Dim frm As FrmMain = OpenPanelWithRoute()
        Try
            Dim btn As ToolStripSplitButton = CType(GetType(FrmMain).GetProperty("BtnFormats", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), ToolStripSplitButton)
            btn.PerformClick()
            btn.PerformClick()
            Assert.Equal({"A4", "A3", "A2", "A1", "A0"}, btn.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
            Assert.Equal(7, CType(btn.DropDownItems(4), ToolStripMenuItem).DropDownItems.Count)
        Finally
            frm.Close()
        End Try
    End Sub

End Class
