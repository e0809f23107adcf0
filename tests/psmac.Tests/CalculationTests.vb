Imports System.Reflection
Imports obmevel

''' <summary>
''' Calculations of the main panel, opened behind the licence checks (APP_INIT, FIRST_START,
''' LOAD_DB, PSM_SHOW_MAIN) over a rain sewer route of one 300 mm pipe at 1 %: the hydraulics
''' of the pipe, the POS layer and the POS volumes of the route.
''' </summary>
<Collection("psm_ac")>
Public Class CalculationTests

    ''' <summary>
    ''' The panel over existing ground of two triangles (100 to 101 m) with a project route added
    ''' the way the panel adds one: a rain sewer of one 300 mm pipe of 50 m from 98 m down to
    ''' 97.5 m, the "Грунт" section as the route's default, chosen in the panel's tree.
    ''' </summary>
    Private Shared Function OpenPanelWithSewer(ByRef h As CadHost.Host) As FrmMain
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Dim trs As Trassa = NewRoute(h, "К2", "Дождевая канализация", 0, 0, 30, 40)
        Dim trb As New Communic(New piket(0, 0, New descrH(98), Nothing, New piket(50, 0, New descrH(97.5))), True, True)
        trb.MyTrassa = trs
        trb.Dia_project = 300
        trb.prSecSt = New psm_uni_Sec.psm_Universal_Sec("Грунт")
        trb.prSecEn = New psm_uni_Sec.psm_Universal_Sec("Грунт")
        trs.Trubs.Add(trb)
        trs.SaveLocal_MainData()
        trs.SaveLocal_Data_Segments()

        ChooseInTree(frm, trs.AXE.ID)
        Return frm
    End Function

    <Fact>
    Public Sub Hydraulics_OfASewerPipe_FromTheDiameterTable()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithSewer(h)
        Try
            ' Ctrl+A in the tree selects every pipe of the route into the property grid
            Dim keyDown As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
            keyDown.Invoke(frm.dTree, {New KeyEventArgs(Keys.ControlKey Or Keys.Control)})
            keyDown.Invoke(frm.dTree, {New KeyEventArgs(Keys.A Or Keys.Control)})
            Dim ed As EditorCommunic = CType(frm.PropObj.SelectedObjects.Single(), EditorCommunic)
            Dim q As Q_definition = ed.Q_DEF

            ' the line "300:W:K" of the table shipped with the kernel
            Dim row() As String = File.ReadAllLines(Path.Combine(psm_function_system.sys_GetAppPathWork(True), "RESOURCES", "psm_dwk.txt")) _
                .Single(Function(s) s.StartsWith("300:")).Split(":"c)
            Dim W As Double = Double.Parse(row(1), Globalization.CultureInfo.InvariantCulture)
            Dim K As Double = Double.Parse(row(2), Globalization.CultureInfo.InvariantCulture)
            Assert.Equal(W, q.W, 6)
            Assert.Equal(K, q.K, 6)
            Dim trb As Communic = psm_Vars.ActiveTrassa.Trubs(0)
            Dim i As Double = (trb.AXE.H1.H - trb.AXE.base.H1.H) / trb.Dist
            Assert.Equal(0.01, i, 6)
            Assert.Equal(Format(K * 0.1, "#0.000"), q.Q)
            Assert.Equal(Format(W * 0.1, "#0.00"), q.V)
            Assert.True(CDbl(q.Q) > 0 AndAlso CDbl(q.V) > 0)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PosLayer_Checks_AndTheProfileCalculatesThePosSegments()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithSewer(h)
        Try
            ' a POS axis of the route, as the panel's button asks for it in the drawing
            Dim pos As String = AddPolyline(h, 0, 1, 30, 41)
            Dim answers As New Queue(Of String)({pos})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            frm.TbposTrassa_Add.PerformClick()
            Assert.Equal(pos, psm_Vars.ActiveTrassa.posID)

            ' the "ПОС" item of the layer menu takes the check from the technological layer and
            ' recalculates the profile with the POS segments of that axis
            Using d As New Dialogs()
                frm.SloyPos.PerformClick()
                Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
            End Using
            Assert.True(frm.SloyPos.Checked)
            Assert.False(frm.SloyTECH.Checked)
            Assert.Equal("Расчет профиля завершён", frm.L_Spec.Text)
            Assert.NotEmpty(psm_Vars.ActiveTrassa.posTrs.UCHS)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PosLayer_OnARouteWithoutPosAxis_TheProfileIsStillCalculated()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithSewer(h)
        Try
            frm.SloyPos.PerformClick()
            Assert.True(frm.SloyPos.Checked)
            Assert.Null(psm_Vars.ActiveTrassa.posTrs)
            Assert.Equal("Расчет профиля завершён", frm.L_Spec.Text)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PosVolumes_TheRouteShowsSectionAndTotalVolumes()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelWithSewer(h)
        Try
            ' the POS panel calculates the route's sections; the first one is shown in its grid
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
                frm.pos_show_butt.PerformClick()
            End Using
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Assert.True(trs.pos_uch.Count > 1)
            Dim zones As ListBox = Ctl(Of ListBox)(frm, "POS_Zones")
            Assert.Equal(trs.pos_uch.Count, zones.Items.Count)
            zones.SelectedIndex = 0
            Dim shown As VMS = CType(frm.POS_Props.SelectedObject, VMS)
            Assert.True(shown.V_LOC.V_VG > 0)
            ' "03. Объемы всего, м3": the sums over all sections
            Assert.NotNull(shown.V_ALL)
            Assert.Equal(trs.pos_uch.Sum(Function(u) u._pos_v._V_VG), shown.V_ALL._V_VG, 6)
            Assert.Equal(trs.pos_uch.Sum(Function(u) u._pos_v._V_ZP), shown.V_ALL._V_ZP, 6)
            Assert.Equal(trs.pos_uch.Sum(Function(u) u._pos_v._V_ZE), shown.V_ALL._V_ZE, 6)
            Assert.Equal(trs.pos_uch.Sum(Function(u) u._pos_v._V_PS), shown.V_ALL._V_PS, 6)
            Assert.Equal(trs.pos_uch.Sum(Function(u) u._pos_v._V_OB), shown.V_ALL._V_OB, 6)
            Assert.True(shown.V_ALL._V_VG > shown.V_LOC._V_VG)
            Assert.Same(shown.V_ALL, trs.pos_uch(1).V_ALL)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A zone of a heat network В1 chosen in the POS panel, then the sewer К1 chosen in the tree:
    ''' the zone stays with В1 and the panel shows К1.
    ''' </summary>
    <Fact>
    Public Sub PosZone_OfARoute_IsLetGoWhenAnotherRouteIsChosen()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = OpenPanelOnGround(h)
        Try
            Dim v1 As Trassa = NewRoute(h, "В1", "Теплосеть", 0, 0, 30, 40, 30, 70)
            AddPipes(v1, 98, 50, 30)
            v1.prdefSec = psm_User.functions.Usec_Copy(AddHeatSection(frm))
            psm_acad_Global.ObjAcfNet.acadnet_Project_Xrec_DefaultSec_Rewrite(v1)
            v1.SaveLocal_Data_Segments()
            Dim k1 As Trassa = NewRoute(h, "К1", "Бытовая канализация", 40, 0, 40, 60)
            AddPipes(k1, 98, 60)
            k1.SaveLocal_Data_Segments()

            ChooseInTree(frm, v1.AXE.ID)
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
                frm.pos_show_butt.PerformClick()
            End Using
            Ctl(Of ListBox)(frm, "POS_Zones").SelectedIndex = 0
            Application.DoEvents()
            Assert.NotNull(frm.POS_Props.SelectedObject)

            ChooseInTree(frm, k1.AXE.ID)
            Application.DoEvents()
            Assert.Equal("К1", psm_Vars.ActiveTrassa.SolutionName)
            Assert.Equal("Профиль: К1  ", frm.tabImage.Text)
        Finally
            frm.Close()
        End Try
    End Sub

End Class
