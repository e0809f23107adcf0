Imports System.Reflection
Imports psm_ac.PanelCommands
Imports psm_ac.psm_Cmd
Imports obmevel

''' <summary>
''' Calculations of the main panel, opened behind the licence checks (APP_INIT, FIRST_START,
''' LOAD_DB, PSM_SHOW_MAIN) over a rain sewer route of one 300 mm pipe at 1 %: the hydraulics
''' of the pipe, the POS layer and the POS volumes of the route.
''' </summary>
<Collection("psm_ac")>
Public Class CalculationTests

    ''' <summary>A control of the panel that FrmMain keeps Friend, by name.</summary>
    Private Shared Function Ctl(Of T)(ByVal frm As FrmMain, ByVal name As String) As T
        Return CType(GetType(FrmMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    ''' <summary>
    ''' The panel over existing ground of two triangles (100 to 101 m) with a project route added
    ''' the way the panel adds one: a rain sewer of one 300 mm pipe of 50 m from 98 m down to
    ''' 97.5 m, the "Грунт" section as the route's default, chosen in the panel's tree.
    ''' </summary>
    Private Shared Function OpenPanelWithSewer(ByRef h As CadHost.Host) As FrmMain
        h = New CadHost.Host(Path.GetDirectoryName(GetType(CalculationTests).Assembly.Location))
        h.Load("psm_ac")
        If psm_acad_Global.Fmain_ IsNot Nothing Then CType(psm_acad_Global.Fmain_, Form).Close()
        Commander.APP_INIT()
        psm_ac.acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        psm_commads.FIRST_START(False, False)
        Commander.LOAD_DB()
        Commander.PSM_SHOW_MAIN(True, False, False)
        Dim frm As FrmMain = CType(psm_acad_Global.Fmain_, FrmMain)

        psm_Vars.Treangles.Clear()
        psm_Vars.mggtPiketsAll.Clear()
        psm_Vars.PrTrasses.Clear()
        Dim c() As piket = {New piket(-10, -10, New descrH(100), Nothing, Nothing, Nothing, ""), New piket(60, -10, New descrH(100.5), Nothing, Nothing, Nothing, ""),
                            New piket(60, 90, New descrH(101), Nothing, Nothing, Nothing, ""), New piket(-10, 90, New descrH(100.5), Nothing, Nothing, Nothing, "")}
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(1), c(2)))
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(2), c(3)))
        For Each p As piket In c
            psm_Vars.mggtPiketsAll.Add(p)
        Next
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)

        Dim pl As New Polyline
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(30, 40), 0, 0, 0)
        Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
            CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(h.Database), OpenMode.ForWrite), BlockTableRecord).AppendEntity(pl)
            tr.AddNewlyCreatedDBObject(pl, True)
            tr.Commit()
        End Using
        Dim name As String = ""
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
            Assert.True(psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(False, pl.Handle.ToString(), "К2", name, False))
        End Using
        Dim trs As Trassa = psm_Vars.PrTrasses(0)
        trs.TypeComm = "Дождевая канализация"
        trs.Trubs.Clear()
        Dim trb As New Communic(New piket(0, 0, New descrH(98), Nothing, New piket(50, 0, New descrH(97.5))), True, True)
        trb.MyTrassa = trs
        trb.Dia_project = 300
        trb.prSecSt = New psm_uni_Sec.psm_Universal_Sec("Грунт")
        trb.prSecEn = New psm_uni_Sec.psm_Universal_Sec("Грунт")
        trs.Trubs.Add(trb)
        trs.SaveLocal_MainData()
        trs.SaveLocal_Data_Segments()

        frm.Cat_Solutions.PerformClick()
        Using d As New Dialogs()
            frm.dTree.SelectedNode = frm.dTree.Nodes.Find(pl.Handle.ToString(), True)(0)
            Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
        End Using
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
            Dim pl As New Polyline
            pl.AddVertexAt(0, New Point2d(0, 1), 0, 0, 0)
            pl.AddVertexAt(1, New Point2d(30, 41), 0, 0, 0)
            Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
                CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(h.Database), OpenMode.ForWrite), BlockTableRecord).AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
            End Using
            Dim answers As New Queue(Of String)({pl.Handle.ToString()})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            frm.TbposTrassa_Add.PerformClick()
            Assert.Equal(pl.Handle.ToString(), psm_Vars.ActiveTrassa.posID)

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

End Class
