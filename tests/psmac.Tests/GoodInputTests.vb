Imports psm_ac
Imports psm_ac.PanelCommands
Imports obmevel

''' <summary>
''' psm_ac commands that used to stop on good input, run as the host runs them (CadHost.Host,
''' prompts answered from the test, dialogs by <see cref="Dialogs"/>) with the settings read first;
''' the jobs that need the main panel open it from behind the licence checks.
''' </summary>
<Collection("psm_ac")>
Public Class GoodInputTests

    ''' <summary>A host with a new drawing, psm_ac loaded and the settings read as APP_START reads them.</summary>
    Private Shared Function Start() As CadHost.Host
        ' Every step below writes shared static state of psm_ac, and the "psm_ac" collection keeps
        ' these tests from running at the same time, so each test starts by clearing what an
        ' earlier one left.
        Dim h As CadHost.Host = NewHost()
        ' A panel left open by an earlier test is closed and forgotten, so StartPanel can open a
        ' new one against the fresh host.
        If psm_acad_Global.Fmain_ IsNot Nothing Then CType(psm_acad_Global.Fmain_, Form).Close()
        psm_acad_Global.Fmain_ = Nothing
        ' No project routes, no active route (index -1) and no existing networks, all reset before
        ' APP_INIT so that it starts from an empty project.
        psm_Vars.PrTrasses = New Trasses
        psm_Vars.ActiveTrassa = Nothing
        psm_Vars.ActiveTrassaIndex = -1
        psm_Vars.ExComms.Clear()
        Commander.APP_INIT()
        Return h
    End Function

    ''' <summary>As Start, then the panel as APP_START opens it once a licence has passed.</summary>
    Private Shared Function StartPanel(ByRef h As CadHost.Host) As FrmMain
        ' The host comes back through the ByRef parameter, so a test receives both the host and
        ' the panel from one call.
        h = Start()
        Return ShowPanel()
    End Function

    ''' <summary>
    ''' Reads vertices 0 through NumberOfVertices-1 in order; a polyline with no vertices gives an
    ''' empty array.
    ''' </summary>
    Private Shared Function Vertices(ByVal p As Polyline) As Point2d()
        Return Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint2dAt(i)).ToArray()
    End Function

    ''' <summary>Answers the group dialog of a POS trench with the group name.</summary>
    Private Shared Function Group(ByVal name As String) As Func(Of Form, Boolean)
        ' The first combo box found at any depth in the dialog gets the name, then OK is clicked.
        ' With no combo box, or no OK button, the function returns False and Dialogs closes the
        ' form, which cancels it.
        Return Function(f)
                   Dim cb As ComboBox = Dialogs.All(f).OfType(Of ComboBox)().FirstOrDefault()
                   If cb Is Nothing Then Return False
                   cb.Text = name
                   Return Dialogs.Click(f, "OK")
               End Function
    End Function

    ' ---- 1. an existing network drawn from the console ------------------------------------------

    <Fact>
    Public Sub ExistingNetwork_NewCable_KeepsItsDataAndIsLoaded()
        Dim h As CadHost.Host = Start()
        ' The prompts are the two end points and then two levels. The asserts below expect 100 as
        ' the start level (AXE.H1) and 101 as the end level (AXE.base.H1).
        Assert.True(h.Run("PSM_CONSOLE_COMMS_NEW_KABEL", "0,0", "10,0", "100", "101"))
        Dim line As Polyline = Assert.Single(Ents(h.Database).OfType(Of Polyline)())
        Assert.Contains(line.XData.AsArray(), Function(v) "ИМЕЮЩ. СЕТЬ".Equals(v.Value))
        Dim c As Communic = Assert.Single(psm_Vars.ExComms.Cast(Of Communic)())
        Assert.True(c.isKabel)
        ' The network record is tied to its drawing line by the polyline handle, stored as its
        ' axis ID.
        Assert.Equal(line.Handle.ToString(), c.AXE.ID)
        Assert.Equal(100, c.AXE.H1.H, 6)
        Assert.Equal(101, c.AXE.base.H1.H, 6)
    End Sub

    ' ---- 2. commands over a selection ------------------------------------------------------------

    <Fact>
    Public Sub Selection_TextsMultiplied_AndZeroRefused()
        Dim h As CadHost.Host = Start()
        Dim t1 As New DBText With {.TextString = "2.5"}, t2 As New DBText With {.TextString = "12"}, t3 As New DBText With {.TextString = "К1"}
        ' Each added text's handle is joined with spaces, so the whole selection answers one
        ' prompt.
        Dim sel As String = String.Join(" ", Add(h, t1), Add(h, t2), Add(h, t3))
        Using d As New Dialogs()
            Assert.True(h.Run("PSM_TXT_MULT", sel, "3"))
            Assert.Equal(1, d.Seen.Count)
            Assert.Contains("Выполнено 2 замен текстов!", d.Seen(0))
        End Using
        ' Multiplying by 3 gives 2.5 → "7,5" and 12 → "36". "К1" has no number and stays as it is,
        ' so the command reports 2 replacements, not 3.
        Assert.Equal({"7,5", "36", "К1"}, {t1.TextString, t2.TextString, t3.TextString})
        Using d As New Dialogs()
            ' A multiplier of 0 is refused with a message, and t1 keeps the 7,5 from the first
            ' run.
            Assert.True(h.Run("PSM_TXT_MULT", sel, "0"))
            Assert.Contains("Множитель не может быть равен 0!", Assert.Single(d.Seen))
        End Using
        Assert.Equal("7,5", t1.TextString)
    End Sub

    ' ---- 3. POS trench list export -----------------------------------------------------------------

    <Fact>
    Public Sub PosImport_TemplateFilledForEachTrench()
        Dim h As CadHost.Host = Start()
        ' Each array holds the start chainage, the length and the width. The trenches run 0..30 at
        ' width 1.5 and 100..120 at width 0.8.
        For Each w As Double() In {New Double() {0, 30, 1.5}, New Double() {100, 20, 0.8}}
            Dim tr As New Trassa With {.TypeComm = "Решение ПОС"}
            tr.AXE = New piket(w(0), 0, Nothing, Nothing, Nothing, Nothing, "", False)
            tr.AXE.Add(New piket(w(0) + w(1), 0))
            ' The count is read before Add, so the names come out "Участок 1" and "Участок 2".
            tr.posData = New pos_Data(tr) With {.posName = "Участок " & (psm_Vars.PrTrasses.Count + 1)}
            tr.posData.Transhea.posW1 = w(2)
            tr.posData.Transhea.posW2 = w(2)
            tr.posData.Transhea.posHeight = 2
            CType(psm_Vars.PrTrasses, Trasses).Add(tr)
        Next
        Dim file As String = Path.Combine(Path.GetTempPath(), "psm_pos_import_test.pos")
        ' The old file is deleted first, so that the lines read afterwards come only from this
        ' run.
        IO.File.Delete(file)
        ' the save dialog: the file name typed into its name box, then Save
        Dim save As Func(Of Form, Boolean) =
            Function(f)
                ' The file name box of the save dialog is the editable (DropDown style) combo box
                ' among the form's own controls.
                Dim cb As ComboBox = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                If cb Is Nothing Then Return False
                cb.Text = file
                Return Dialogs.Click(f, "Save")
            End Function
        Using d As New Dialogs(save)
            Assert.True(h.Run("PSM_POS_IMPORT"))
            ' Describe prefixes each entry with the form's type name, so a "MessageBoxForm" entry
            ' means an error or notice was shown. The failure text lists every dialog that was
            ' seen.
            Assert.False(d.Seen.Any(Function(s) s.StartsWith("MessageBoxForm")), String.Join(" // ", d.Seen))
        End Using
        Dim lines() As String = IO.File.ReadAllLines(file)
        IO.File.Delete(file)
        Assert.Equal({"- name: Участок 1", "- name: Участок 2"}, lines.Where(Function(l) l.StartsWith("- name")))
        Assert.Equal({"  trench_length: 30", "  trench_length: 20"}, lines.Where(Function(l) l.Contains("trench_length")))
        ' The expected widths are posW1 + posW2: 1.5 + 1.5 = 3.00 and 0.8 + 0.8 = 1.60. Commas are
        ' replaced so that either decimal separator passes.
        Assert.Equal({"  trench_width: 3.00", "  trench_width: 1.60"}, lines.Where(Function(l) l.Contains("trench_width")).Select(Function(l) l.Replace(",", ".")))
        Assert.Equal(2, lines.Count(Function(l) l = "  ac_recovery_street: 0"))
    End Sub

    ' ---- 4. HDD route profile with its pits ------------------------------------------------------

    <Fact>
    Public Sub Gnb_ProfileOutputWithWorkingAndReceivingPits()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = StartPanel(h)
        Try
            psm_Vars.PrTrasses.Clear()
            psm_Vars.Poverhs.Clear()
            Ground()

            ' the drilled route (80 m) added as the panel adds one, with two pipes at 97 m
            Dim axis As String = AddPolyline(h, 0, 0, 30, 40, 30, 70)
            ' The axis has segments of 50 m and 30 m, 80 m in all, so the chainages below run
            ' 0..80.
            AddRoute(axis, "ГНБ1")
            Dim trs As Trassa = psm_Vars.PrTrasses(0)
            trs.TypeComm = "Проект ГНБ"
            trs.ShapkaName = "ВОДОПРОВОД"
            trs.INDEX_PIK = "-1"
            AddPipes(trs, 97, 50, 30)
            ' The changed type, caption and pipes are saved before the pit button and the profile
            ' output run.
            trs.SaveLocal_MainData()
            trs.SaveLocal_Data_Segments()

            ' the working pit drawn across the axis 2.5..5 m from the start, the receiving pit
            ' 74..77 m, recorded by the panel's pit button
            Dim pit1 As String = Add(h, Pl(True, -1, 2, 5, 2, 5, 4, -1, 4))
            ' The first rectangle crosses the segment (0,0)-(30,40) at y 2 and 4, which is 2.5 and
            ' 5 m along it. The second crosses x = 30 at y 64 and 67, which is 50 + 24 = 74 and 50
            ' + 27 = 77 m.
            Dim pit2 As String = Add(h, Pl(True, 28, 64, 32, 64, 32, 67, 28, 67))
            ' Each pick prompt takes the next pit handle from the queue. Once the queue is empty,
            ' Nothing is returned.
            Dim answers As New Queue(Of String)({pit1, pit2})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Using d As New Dialogs()
                ' Any dialog the pit button opens is closed unanswered.
                Ctl(Of ToolStripButton)(frm, "BtnKotlovan").PerformClick()
            End Using
            ' The input function is cleared, so later commands cannot dequeue leftover answers.
            h.Input = Nothing
            Assert.Equal(2, psm_Vars.Poverhs.Count)

            ' The caption blocks are imported from the RESOURCES drawing of the work folder, and
            ' the tree is loaded before the solutions category is opened.
            psm_acad_Global.ObjAcCmd.COMM_IMPORT_SHAPKY(Path.Combine(psm_function_system.sys_GetAppPathWork(True), "RESOURCES", "acad_shapky.dwg"))
            psm_acad_Global.ObjAcCmd.COMM_LOAD_SHAPKY_TREE()
            frm.Cat_Solutions.PerformClick()
            Using d As New Dialogs()
                ' The route node is found by the axis handle as its key, searching all levels.
                ' Choosing it may open dialogs, which are closed.
                frm.dTree.SelectedNode = frm.dTree.Nodes.Find(axis, True)(0)
            End Using
            ' The output dialog is confirmed with its "Вывести" button. A dialog whose description
            ' contains "Ошибка" fails the test.
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Вывести"))
                frm.Tool_acadprofilOut.PerformButtonClick()
                Assert.False(d.Seen.Any(Function(s) s.Contains("Ошибка")), String.Join(" // ", d.Seen))
            End Using
            ' The profile is checked only after the host has run the work it queued.
            h.RunQueued()

            Dim br As BlockReference = Assert.Single(Ents(h.Database).OfType(Of BlockReference)())
            ' The profile's entities are read from the block record of the single block reference,
            ' not from model space.
            Dim prof As List(Of Entity) = Ents(h.Database, br.BlockTableRecord)
            ' each pit spans its two crossings, 1 m deep
            Dim pits As List(Of Polyline) = prof.OfType(Of Polyline)().Where(Function(p) p.Layer = "_PSM_GEO_KOTLOVAN").ToList()
            Assert.Equal(2, pits.Count)
            ' The pit outlines sit at the chainages worked out where the pits were drawn: 2.5..5
            ' and 74..77.
            Assert.Equal({2.5, 2.5, 5, 5}, Vertices(pits(0)).Select(Function(v) Math.Round(v.X, 6)))
            Assert.Equal({74.0, 74, 77, 77}, Vertices(pits(1)).Select(Function(v) Math.Round(v.X, 6)))
            ' The first vertex lies 1 above the second, which is the pit depth.
            Assert.Equal(1, pits(0).GetPoint2dAt(0).Y - pits(0).GetPoint2dAt(1).Y, 6)
            Dim notes As List(Of MLeader) = prof.OfType(Of MLeader)().ToList()
            Assert.StartsWith("Рабочий котлован", notes.Single(Function(m) m.Layer = "_PSM_KOTLOVAN_INFO_LEFT").MText.Text)
            Assert.StartsWith("Приемный котлован", notes.Single(Function(m) m.Layer = "_PSM_KOTLOVAN_INFO_RIGHT").MText.Text)
        Finally
            ' The panel is closed even when an assert fails, so the next test does not find it
            ' open.
            frm.Close()
        End Try
    End Sub

    ' ---- 4a. a surface boundary edited in place --------------------------------------------------

    <Fact>
    Public Sub SurfaceBoundary_EditedInPlace_StaysOneElement()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = StartPanel(h)
        Try
            psm_Vars.Poverhs.Clear()
            ' The two points answer the prompts of the boundary button, and the data form is
            ' accepted with "Принять".
            Dim answers As New Queue(Of String)({"0,0", "10,0"})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Принять"))
                Ctl(Of ToolStripButton)(frm, "ToolStripButton9").PerformClick()
            End Using
            ' The ID of the one new boundary becomes the answer to the edit button's pick prompt.
            Dim id As String = Assert.Single(psm_Vars.Poverhs.Cast(Of ObjPoverh)()).AXE.ID
            ' the edit button, the boundary picked, its data accepted again
            answers = New Queue(Of String)({id})
            Using d As New Dialogs(Function(f) Dialogs.Click(f, "Принять"))
                Ctl(Of ToolStripButton)(frm, "ToolStripButton15").PerformClick()
            End Using
            h.Input = Nothing
            ' Editing must replace the boundary in place. Both the list and the "POV" node of the
            ' tree still hold exactly one.
            Assert.Single(psm_Vars.Poverhs.Cast(Of ObjPoverh)())
            Assert.Equal(1, Ctl(Of TreeView)(frm, "TreeData").Nodes("POV").Nodes.Count)
        Finally
            frm.Close()
        End Try
    End Sub

    ' ---- 5. POS trench on a picked axis ----------------------------------------------------------

    <Fact>
    Public Sub PosAxis_CancelledGroup_KeepsAPickedAxis_DropsADrawnOne()
        Dim h As CadHost.Host = Start()
        Dim axis As String = Add(h, Pl(False, 0, 0, 30, 0, 30, 40), "В1")
        ' With no answer function, the group dialog is closed, which cancels it. It must be the
        ' only dialog shown.
        Using d As New Dialogs()
            Assert.True(h.Run("PSM_POS_ADD_AXIS", axis))
            Assert.True(d.Seen.Single().StartsWith("Frm_pos_add_grupa"), String.Join(" // ", d.Seen))
        End Using
        ' A blank group name is the second way of not giving a group.
        Using d As New Dialogs(Group(" "))
            Assert.True(h.Run("PSM_POS_ADD_AXIS", axis))
        End Using
        ' After both runs the picked polyline still exists, under the same handle.
        Dim kept As Polyline = Assert.Single(Ents(h.Database).OfType(Of Polyline)())
        Assert.Equal(axis, kept.Handle.ToString())
        Assert.Null(kept.XData) ' not made a trench

        Using d As New Dialogs()
            ' A cancelled group for an axis drawn from two points removes that new line, so only
            ' the picked axis is left.
            Assert.True(h.Run("PSM_POS_ADD_PNT", "100,0", "130,0"))
        End Using
        Assert.Equal(axis, Assert.Single(Ents(h.Database).OfType(Of Polyline)()).Handle.ToString())
    End Sub

    ' ---- 6. labels on their own layers -----------------------------------------------------------

    <Fact>
    Public Sub PlanLabels_PipeLengthsOnTheirLayer()
        Dim h As CadHost.Host = Start()
        Dim trs As New Trassa With {.TypeComm = "Водопровод"}
        trs.ms = New piket(1, 1)
        trs.AXE = New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False)
        trs.AXE.Add(New piket(30, 40))
        trs.AXE.Add(New piket(30, 70))
        trs.Trubs = New Communics
        Dim x As Double = 0
        Dim plan As piket = trs.AXE
        For Each len As Double In {50, 30}
            Dim trb As New Communic(New piket(x, 0, New descrH(98), Nothing, New piket(x + len, 0, New descrH(98))), True, True)
            trb.MyTrassa = trs
            ' Each pipe's plan segment runs between consecutive AXE vertices. plan steps along
            ' base, so pipe 1 gets (0,0)-(30,40) and pipe 2 gets (30,40)-(30,70).
            trb.AXE.PlanSegment = New piket(plan.x, plan.y)
            trb.AXE.PlanSegment.Add(New piket(plan.base.x, plan.base.y))
            plan = plan.base
            trs.Trubs.Add(trb)
            x += len
        Next
        CType(psm_Vars.PrTrasses, Trasses).Add(trs)
        Assert.True(h.Run("PSM_TRS_LENS_TEXT_TO_PLAN"))
        Dim texts As List(Of DBText) = Ents(h.Database).OfType(Of DBText)().ToList()
        Assert.Equal(2, texts.Count)
        Assert.All(texts, Sub(t) Assert.Equal("_PSM_TRS_LENS", t.Layer))
        ' (15,20) is the midpoint of (0,0)-(30,40).
        Assert.Equal(New Point3d(15, 20, 0), texts(0).AlignmentPoint) ' the middle of the first pipe
    End Sub

    ' ---- 7. what the host does for these commands ------------------------------------------------

    <Fact>
    Public Sub LeaderStyle_MadeWithTheDotArrow()
        Dim h As CadHost.Host = Start()
        Assert.True(h.Run("PSM_MLS"))
        ' When the style already exists, the command still succeeds.
        Assert.True(h.Run("PSM_MLS")) ' the second time the style is there
        Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
            Dim styles As DBDictionary = CType(tr.GetObject(h.Database.MLeaderStyleDictionaryId, OpenMode.ForRead), DBDictionary)
            ' The style is looked up by name, and its arrow must be the "_DOT" block of the block
            ' table.
            Dim st As MLeaderStyle = CType(tr.GetObject(styles.GetAt("psm_MLeaderSt"), OpenMode.ForRead), MLeaderStyle)
            Dim bt As BlockTable = CType(tr.GetObject(h.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Assert.Equal(bt("_DOT"), st.ArrowSymbolId)
        End Using
    End Sub

    <Fact>
    Public Sub PlanId_ResetWithoutAnOrder()
        Dim h As CadHost.Host = Start()
        psm_Vars.CURR_PLAN_ZAKAZ = Nothing ' autonomous work: no order
        ' The dialogs are answered "Yes" in turn. The second one seen is the result message.
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "Yes"))
            Assert.True(h.Run("PSM_RESET_ID"))
            Assert.Equal(2, d.Seen.Count)
            Assert.Contains("Файлу плана сетей установлен новый номер", d.Seen(1))
        End Using
        Dim id As String = psm_acad_Global.ObjAcfNet.GET_GUID_FILE_PLAN
        ' The new plan file number must parse as a GUID.
        Assert.True(Guid.TryParse(id, Nothing), id)
    End Sub

    <Fact>
    Public Sub PosWidth_TrenchOutlineFromTwoClicks()
        Dim h As CadHost.Host = Nothing
        Dim frm As FrmMain = StartPanel(h)
        Try
            Using d As New Dialogs(Group("Котлован 1"))
                ' The group dialog is answered with "Котлован 1", and the axis runs from 0,0 to
                ' 30,0.
                Assert.True(h.Run("PSM_POS_ADD_PNT", "0,0", "30,0"))
            End Using
            Dim axis As String = Assert.Single(Ents(h.Database).OfType(Of Polyline)()).Handle.ToString()
            Assert.True(h.Run("PSM_POS_DIALOG"))
            Using d As New Dialogs()
                ' After the axis, two clicks at y 1.5 and y -0.8 set the width on each side, which
                ' gives the outline's highest and lowest y.
                Assert.True(h.Run("PSM_POS_SET_W", axis, "10,1.5", "10,-0.8"))
            End Using
            Dim outline As Polyline = Ents(h.Database).OfType(Of Polyline)().Single(Function(p) p.Layer = "_PSM_POS_KONTUR")
            Assert.Equal(1.5, Vertices(outline).Max(Function(v) v.Y), 6)
            Assert.Equal(-0.8, Vertices(outline).Min(Function(v) v.Y), 6)
        Finally
            ' The POS dialog and the panel are closed even when an assert fails.
            If Commander.FrmPosDia IsNot Nothing Then Commander.FrmPosDia.Close()
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Polyline_CloseVerticesRemovedFromEach()
        Dim h As CadHost.Host = Start()
        ' (0,0) and (0.05,0) are 0.05 apart in p1, and so are (20,10) and (20.05,10) in p2. The 5
        ' m and 10 m gaps are kept.
        Dim p1 As Polyline = Pl(False, 0, 0, 0.05, 0, 5, 0, 5, 5)
        Dim p2 As Polyline = Pl(False, 10, 0, 20, 0, 20, 10, 20.05, 10)
        Assert.True(h.Run("PSM_REMOVE_PNT", Add(h, p1) & " " & Add(h, p2)))
        ' In each close pair, the earlier vertex is removed and the later one stays: (0,0) in p1
        ' and (20,10) in p2.
        Assert.Equal({New Point2d(0.05, 0), New Point2d(5, 0), New Point2d(5, 5)}, Vertices(p1))
        Assert.Equal({New Point2d(10, 0), New Point2d(20, 0), New Point2d(20.05, 10)}, Vertices(p2))
    End Sub

End Class
