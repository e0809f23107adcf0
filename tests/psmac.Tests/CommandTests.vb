Imports psm_ac
Imports psm_ac.PanelCommands
Imports psm_ac.psm_Cmd

''' <summary>
''' The plug-in's command groups as the host runs them: psm_ac loaded into the host engine
''' (CadHost.Host), a drawing made for the test, the prompts answered from the test and the
''' dialogs by <see cref="Dialogs"/>, then the drawing checked. A late-bound job of the panel is
''' called as the kernel calls it, through psm_acad_Global.ObjAcCmd.
''' </summary>
<Collection("psm_ac")>
Public Class CommandTests

    ''' <summary>A host with a new drawing and psm_ac loaded; with init, the settings read as APP_START reads them.</summary>
    Private Shared Function Start(Optional ByVal init As Boolean = True) As CadHost.Host
        Dim h As CadHost.Host = NewHost()
        If psm_acad_Global.Fmain_ IsNot Nothing Then CType(psm_acad_Global.Fmain_, Form).Close()
        psm_acad_Global.Fmain_ = Nothing
        psm_Vars.mggtPiketsAll.Clear()
        psm_Vars.RedPiketsAll.Clear()
        psm_Vars.Treangles.Clear()
        psm_Vars.PrTrasses = New Trasses
        psm_Vars.ActiveTrassa = Nothing
        psm_Vars.ActiveTrassaIndex = -1
        If init Then Commander.APP_INIT()
        Return h
    End Function

    ''' <summary>Tag=text of the attributes of a block reference.</summary>
    Private Shared Function Attrs(ByVal br As BlockReference) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        Using tr As Transaction = br.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In br.AttributeCollection
                Dim a As AttributeReference = CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)
                d(a.Tag) = a.TextString
            Next
            tr.Commit()
        End Using
        Return d
    End Function

    ''' <summary>A water main of two pipes (50 m and 30 m) on a plan axis of three points, active.</summary>
    Private Shared Function ActiveRoute() As Trassa
        Dim trs As New Trassa
        trs.TypeComm = "Водопровод"
        trs.SolutionName = "В1"
        trs.ms = New piket(1, 1)
        trs.AXE = New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False)
        trs.AXE.Add(New piket(30, 40))
        trs.AXE.Add(New piket(30, 70))
        trs.Trubs = New Communics
        Dim x As Double = 0
        Dim plan As piket = trs.AXE
        For Each len_h As Double() In {New Double() {50, 98.5, 98.0}, New Double() {30, 98.0, 97.7}}
            Dim trb As New Communic(New piket(x, 0, New descrH(len_h(1)), Nothing, New piket(x + len_h(0), 0, New descrH(len_h(2)))), True, True)
            trb.MyTrassa = trs
            ' the plan segment of the pipe, as the route calculation leaves it
            trb.AXE.PlanSegment = New piket(plan.x, plan.y)
            trb.AXE.PlanSegment.Add(New piket(plan.base.x, plan.base.y))
            plan = plan.base
            trb.Dia_project = 200
            trs.Trubs.Add(trb)
            x += len_h(0)
        Next
        trs._UGor = 95
        CType(psm_Vars.PrTrasses, Trasses).Add(trs)
        psm_Vars.ActiveTrassa = trs
        psm_Vars.ActiveTrassaIndex = 0
        Return trs
    End Function

    ' ---- start and system ----------------------------------------------------------------------

    <Fact>
    Public Sub Start_RefusedWithoutLicence_PanelOpensBehindTheChecks()
        Dim h As CadHost.Host = Start(False)
        Dim before As String = h.List()
        Using d As New Dialogs()
            Assert.True(h.Run("PSM_I"))
            Assert.Contains(d.Seen, Function(s) s.Contains("Ошибка 19"))
        End Using
        Assert.Null(psm_acad_Global.Fmain_)
        Assert.Equal(before, h.List())

        ' What APP_START does once a licence branch has passed; the drawing is not yet tied to an
        ' order, so FrmFirstStart asks, and autonomous work is chosen.
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "Автономный режим"))
            Commander.APP_INIT()
            psm_commads.FIRST_START(False, False)
            Commander.LOAD_DB()
            Commander.PSM_SHOW_MAIN(True, False, False)
            ' (the panel also reports the catalogue and section library files this machine lacks)
            Assert.StartsWith("FrmFirstStart", d.Seen(0))
            Assert.False(d.Seen.Any(Function(s) s.Contains("Ошибка 159")), String.Join(" // ", d.Seen))
        End Using
        Assert.Equal(2, acad_function_net.acadnet_Plan_isWorkState())
        Dim frm As Form = CType(psm_acad_Global.Fmain_, Form)
        Assert.NotNull(frm)
        Assert.True(frm.Visible)
        frm.Close()
        psm_acad_Global.Fmain_ = Nothing
    End Sub

    ' ---- console variants ---------------------------------------------------------------------

    <Fact>
    Public Sub Console_PiketsBlk_PlacesLevelMarks()
        Dim h As CadHost.Host = Start()
        Assert.True(h.Run("PSM_CONSOLE_PIKETS_BLK", "10,20", "123.45", "30,5", "99"))
        Dim marks As List(Of BlockReference) = Ents(h).OfType(Of BlockReference)().ToList()
        Assert.Equal(2, marks.Count)
        Assert.Equal("PSM_PIKET", marks(0).Name)
        Assert.Equal(New Point3d(10, 20, 0), marks(0).Position)
        Assert.Contains("123", Attrs(marks(0))("H1"))
        Assert.Equal(New Point3d(30, 5, 0), marks(1).Position)
        Assert.Equal(2, psm_Vars.mggtPiketsAll.Count)
        Assert.Empty(Ents(h).OfType(Of Circle)()) ' the point marker is gone again
    End Sub

    ' ---- POS trench ---------------------------------------------------------------------------

    <Fact>
    Public Sub Pos_AxisByPoints_DrawnAndTiedToASection()
        Dim h As CadHost.Host = Start()
        Dim group As Func(Of Form, Boolean) =
            Function(f)
                Dim cb As ComboBox = Dialogs.All(f).OfType(Of ComboBox)().FirstOrDefault()
                If cb Is Nothing Then Return False
                cb.Text = "Котлован 1"
                Return Dialogs.Click(f, "OK")
            End Function
        Using d As New Dialogs(group)
            Assert.True(h.Run("PSM_POS_ADD_PNT", "0,0", "30,0", "30,40"))
            Assert.True(d.Seen.Any(Function(s) s.StartsWith("Frm_pos_add_grupa")), String.Join(" // ", d.Seen))
        End Using
        Dim axis As Polyline = Assert.Single(Ents(h).OfType(Of Polyline)())
        Assert.Equal("POS_AXIS", axis.Layer)
        Assert.Equal(256, axis.ColorIndex) ' the program's colour 192 is ByLayer
        Assert.Equal(3, axis.NumberOfVertices)
        Assert.Equal(New Point2d(30, 40), axis.GetPoint2dAt(2))
        Assert.NotNull(axis.XData) ' the section's data is kept on its axis
        Dim ids As Collection = Nothing
        psm_commads.COMM_XREC_LOAD_ID_AXE(ids) ' the drawing's list of route axes names it
        Assert.NotNull(ids)
        Assert.Equal(axis.Handle.ToString(), CStr(ids(1)))
    End Sub

    <Fact>
    Public Sub Pos_Cut_CancelledPick_EndsTheCommand()
        Dim h As CadHost.Host = Start()
        Dim asked As Integer = 0
        ' the pick cancelled; were it asked again, a point off every trench
        h.Input = Function()
                      asked += 1
                      Return If(asked = 1, Nothing, "500,500")
                  End Function
        Using d As New Dialogs()
            Assert.True(h.Run("PSM_POS_RAZREZ"))
        End Using
        Assert.Equal(1, asked)
    End Sub

    ' ---- wells --------------------------------------------------------------------------------

    <Fact>
    Public Sub Wells_DepthLabelsAtTheWells()
        Dim h As CadHost.Host = Start()
        Dim trs As Trassa = ActiveRoute()
        Dim col As New DataColdec()
        col.Hzem0 = New piket(0, 0, New descrH(152.4), Nothing, Nothing, Nothing, "")
        col.cDno = 150.15
        trs.Trubs(0).dtColLeft = col
        Assert.True(h.Run("PSM_PIKET_GLUBINA"))
        Dim t As DBText = Assert.Single(Ents(h).OfType(Of DBText)())
        Assert.Equal(0, t.AlignmentPoint.DistanceTo(New Point3d(0, 0, 0)), 6) ' at the well, the start of the first pipe
        Assert.Equal(2.25, Double.Parse(t.TextString.Replace(",", "."), Globalization.CultureInfo.InvariantCulture), 6)
    End Sub

    ''' <summary>A pipe between two wells, as the collision report names its interval: from its own well to the next pipe's.</summary>
    <Fact>
    Public Sub Wells_CollisionReportNamesThePipeByItsWells()
        Start()
        Dim trs As Trassa = ActiveRoute()
        For i As Integer = 0 To 1
            trs.Trubs(i).dtColLeft = New DataColdec With {.Col_Number = "К" & (i + 1)}
            trs.Trubs(i).LColVis = True
            trs.Trubs(i).RColVis = True
        Next
        trs.Trubs(1).dtColRight = New DataColdec With {.Col_Number = "К3"}
        Assert.Equal("К1 - К2", psm_commads.GetNameIntervalTrb(trs.Trubs(0)))
    End Sub

    ' ---- route tables, reports, publishing ----------------------------------------------------

    <Fact>
    Public Sub RouteTable_CoordinatesTableInserted()
        Dim h As CadHost.Host = Start()
        Dim trs As Trassa = ActiveRoute()
        trs.Trubs(0).AXE.Name = "ПК0"
        trs.Trubs(1).AXE.Name = "ПК1"
        trs.Trubs(1).AXE.base.Name = "ПК2"
        Assert.True(h.Run("PSM_TRS_TABL_NUM_X_Y_ANG_LEN", "100,100"))
        Dim tb As Table = Assert.Single(Ents(h).OfType(Of Table)())
        Assert.Equal(5, tb.NumColumns)
        Assert.Equal(4, tb.NumRows) ' header, the two pipes and the end point
        Assert.Equal("Пикет", tb.Cells(0, 0).TextString)
        Assert.Equal("ПК2", tb.Cells(3, 0).TextString)
    End Sub

    ''' <summary>A turn of 39.996° shown in degrees and minutes: the minutes that round up to 60 carry into the degrees.</summary>
    <Fact>
    Public Sub RouteTable_AngleInMinutes_CarriesSixtyMinutesIntoTheDegree()
        Dim h As CadHost.Host = Start()
        Dim trs As Trassa = ActiveRoute()
        trs.Trubs(1).AXE.PlanSegment.base.x = 60
        trs.Trubs(1).AXE.PlanSegment.base.y = 47
        Dim fmt As String = psm_Vars.psmSettings.Oforml__FormatAngel
        psm_Vars.psmSettings.Oforml__FormatAngel = "Градусы и минуты"
        Try
            Assert.True(h.Run("PSM_TRS_TABL_NUM_X_Y_ANG_LEN", "100,100"))
        Finally
            psm_Vars.psmSettings.Oforml__FormatAngel = fmt
        End Try
        Assert.Equal("40°0'", Assert.Single(Ents(h).OfType(Of Table)()).Cells(2, 3).TextString)
    End Sub

    <Fact>
    Public Sub RouteTable_ActiveRouteCoordinates_LabelledAtItsPoints()
        Dim h As CadHost.Host = Start()
        ActiveRoute()
        Assert.True(h.Run("PSM_TRS_COORD_XY_ACTIVE"))
        Dim labels As List(Of MLeader) = Ents(h).OfType(Of MLeader)().ToList()
        Assert.Equal(3, labels.Count) ' the three points of the axis
        Assert.Contains(labels, Function(m) m.MText.Text.Trim() = "X=40.00" & vbCrLf & "Y=30.00")
    End Sub

    ''' <summary>PSM_TAB_PNT: the leaders "1.group-point" on the picked one's layer, listed in a table per group.</summary>
    <Fact>
    Public Sub PointTables_EveryLeaderPointListed()
        Dim h As CadHost.Host = Start()
        Dim first As String = Nothing
        For Each p In {New With {.T = "1.12-7", .X = 10.0}, New With {.T = "1.12-8", .X = 30.0}}
            Dim ml As New MLeader With {.MText = New MText With {.Contents = p.T, .Location = New Point3d(p.X + 5, 25, 0)}}
            ml.AddLeaderLine(New Point3d(p.X, 20, 0))
            Dim hd As String = Add(h, ml, "ТОЧКИ")
            If first Is Nothing Then first = hd
        Next
        Using d As New Dialogs() ' no control lines
            Assert.True(h.Run("PSM_TAB_PNT", first, "100,100"))
        End Using
        Dim tb As Table = Assert.Single(Ents(h).OfType(Of Table)())
        Assert.Equal(3, tb.NumRows) ' the header and both points
        Assert.Equal("1.12-8", tb.Cells(2, 0).TextString)
        Assert.Equal("30.000", tb.Cells(2, 2).TextString.Replace(",", "."))
    End Sub

    ''' <summary>PSM_TRS_TAB_V: the trench of the first pipe, a plain pipe longer than 3.2 m, is listed once.</summary>
    <Fact>
    Public Sub TrenchTable_FirstPipeListedOnce()
        Dim h As CadHost.Host = Start()
        Dim trs As Trassa = ActiveRoute()
        For i As Integer = 0 To 1
            Dim trb As Communic = trs.Trubs(i)
            trb.dtColLeft = New DataColdec With {.Col_Number = "К" & (i + 1), .cDia = 1000}
            trb.dtColRight = New DataColdec With {.Col_Number = "К" & (i + 2), .cDia = 1000}
            trb.LColVis = True
            trb.RColVis = True
        Next
        Assert.True(h.Run("PSM_TRS_TAB_V", "0,0", "200,0"))
        Dim tb As Table = Ents(h).OfType(Of Table)().Single(Function(t) t.Position.X = 200)
        Assert.Equal({"К1-К2", "К2-К3"}, Enumerable.Range(2, tb.NumRows - 3).Select(Function(r) tb.Cells(r, 0).TextString))
    End Sub

    ''' <summary>PSM_TRS_DELETE_ALL with the water mains chosen in its list: their axes go, the sewer's stays.</summary>
    <Fact>
    Public Sub DeleteRoutes_OnlyTheChosenTypeGoes()
        Dim h As CadHost.Host = Start()
        ActiveRoute().AXE.ID = AddPolyline(h, 0, 0, 30, 40, 30, 70)
        Dim k1 As New Trassa
        k1.TypeComm = "Бытовая канализация"
        k1.AXE = New piket(40, 0)
        k1.AXE.ID = AddPolyline(h, 40, 0, 40, 60)
        CType(psm_Vars.PrTrasses, Trasses).Add(k1)
        Using d As New Dialogs(Function(f)
                                   Dim types As CheckedListBox = Dialogs.All(f).OfType(Of CheckedListBox)().FirstOrDefault()
                                   If types Is Nothing Then Return Dialogs.Click(f, "Yes")
                                   types.SelectedItem = "Водопровод"
                                   Return Dialogs.Click(f, "Удалить решения")
                               End Function)
            Assert.True(h.Run("PSM_TRS_DELETE_ALL"))
        End Using
        Assert.Equal(k1.AXE.ID, Assert.Single(Ents(h).OfType(Of Polyline)()).Handle.ToString())
    End Sub

    ' ---- pickets and levels -------------------------------------------------------------------

    <Fact>
    Public Sub Pikets_RedLevelsFrom3dPolyline()
        Dim h As CadHost.Host = Start()
        Dim p3 As New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection({New Point3d(0, 0, 100.5), New Point3d(10, 0, 101), New Point3d(10, 10, 102.25)}), False)
        Dim hp As String = Add(h, p3, "RELIEF")
        Assert.True(h.Run("PSM_RED_POLY_3D", hp))
        Dim marks As List(Of BlockReference) = Ents(h).OfType(Of BlockReference)().ToList()
        Assert.Equal(3, marks.Count)
        Assert.All(marks, Sub(m) Assert.Equal("PSM_RED_PIKET", m.Name))
        Assert.Equal(New Point3d(10, 10, 0), marks(2).Position)
        Assert.Contains("102", Attrs(marks(2))("H1"))
        Assert.Equal(3, psm_Vars.RedPiketsAll.Count)
    End Sub

    ''' <summary>PSM_HOR (levels onto contour lines) ends when its first pick is cancelled.</summary>
    <Fact>
    Public Sub Levels_ContourLevelsCancelledAtTheFirstPick_CommandEnds()
        Dim h As CadHost.Host = Start()
        Assert.True(h.Run("PSM_HOR"))
        Assert.Empty(Ents(h))
    End Sub

    ''' <summary>
    ''' PSM_TRS_FROM_3D run twice: the second run makes a project route of its own 3D polyline only,
    ''' and the route of the first run keeps what was set on it since.
    ''' </summary>
    <Fact>
    Public Sub Routes_From3dPolylines_SecondRunLeavesTheFirstRoute()
        Dim h As CadHost.Host = Nothing
        Dim frm As obmevel.FrmMain = OpenPanelOnGround(h)
        Try
            Dim first As Trassa = Nothing
            For Each x As Double In {0, 20}
                Dim p3 As New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection({New Point3d(x, 0, 100), New Point3d(x, 30, 99)}), False)
                Using d As New Dialogs()
                    Assert.True(h.Run("PSM_TRS_FROM_3D", Add(h, p3, "Т" & x)))
                End Using
                If first IsNot Nothing Then Continue For
                first = Assert.Single(CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)())
                first.TypeComm = "Бытовая канализация"
                first.SaveLocal_MainData()
            Next
            Dim routes As List(Of Trassa) = CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().ToList()
            Assert.Equal(2, routes.Count)
            Assert.Equal("Бытовая канализация", routes.Single(Function(t) t.AXE.ID = first.AXE.ID).TypeComm)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>PSM_TRS_FROM_3D on two 3D polylines of one layer: the second route takes the layer's name with "_(копия)".</summary>
    <Fact>
    Public Sub Routes_From3dPolylinesOfOneLayer_NamesKeptApart()
        Dim h As CadHost.Host = Nothing
        Dim frm As obmevel.FrmMain = OpenPanelOnGround(h)
        Try
            Dim picks As New List(Of String)
            For Each x As Double In {0, 20}
                picks.Add(Add(h, New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection({New Point3d(x, 0, 100), New Point3d(x, 30, 99)}), False), "Т"))
            Next
            Using d As New Dialogs()
                Assert.True(h.Run("PSM_TRS_FROM_3D", String.Join(" ", picks)))
            End Using
            Assert.Equal({"Т", "Т_(копия)"}, CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().Select(Function(t) t.SolutionName).OrderBy(Function(n) n))
        Finally
            frm.Close()
        End Try
    End Sub

    ' ---- surface triangles, 3DFACE, contours --------------------------------------------------

    <Fact>
    Public Sub Triangles_MarkWithTriangle_AndFacesInsideABoundary()
        Dim h As CadHost.Host = Start()
        Dim txt As New DBText With {.Position = New Point3d(50, 50, 0), .TextString = "101.5", .Height = 1}
        Dim ht As String = Add(h, txt)
        Assert.True(h.Run("PSM_TRG", ht, "10,10"))
        Dim marks As List(Of BlockReference) = Ents(h).OfType(Of BlockReference)().ToList()
        Assert.Equal(3, marks.Count)
        Assert.All(marks, Sub(m) Assert.Equal("_PSM_GORIZONTALI", m.Layer))
        Assert.Contains(marks, Function(m) m.Position.DistanceTo(New Point3d(9.3, 10, 0)) < 0.000001)
        Assert.Equal(1, psm_Vars.Treangles.Count)

        Dim border As String = AddPolyline(h, 0, 0, 100, 0, 100, 100, 0, 100)
        Dim inside As New Face(New Point3d(20, 20, 1), New Point3d(30, 20, 2), New Point3d(25, 30, 3), New Point3d(25, 30, 3), True, True, True, True)
        Dim outside As New Face(New Point3d(200, 20, 1), New Point3d(230, 20, 2), New Point3d(225, 30, 3), New Point3d(225, 30, 3), True, True, True, True)
        Dim fi As String = Add(h, inside), fo As String = Add(h, outside)
        Assert.True(h.Run("PSM_3DFACE_SEL", border, fi & " " & fo))
        Assert.Equal(1, inside.ColorIndex)
        Assert.NotEqual(1, outside.ColorIndex)
    End Sub

    ''' <summary>
    ''' The panel's "4 points and 2 triangles" with its fourth level mark cancelled: the triangle of
    ''' the first three marks is made once.
    ''' </summary>
    <Fact>
    Public Sub Triangles_FourPointsWithTheFourthCancelled_TheFirstTriangleMadeOnce()
        Dim h As CadHost.Host = Nothing
        Dim frm As obmevel.FrmMain = OpenPanelOnGround(h)
        Try
            Dim before As Integer = psm_Vars.Treangles.Count
            Dim answers As New Queue(Of String)({"100,100", "110,100", "100,110", "110,110"})
            h.Input = Function() If(answers.Count > 0, answers.Dequeue(), Nothing)
            Dim marks As Integer = 0
            Using d As New Dialogs(Function(f)
                                       marks += 1
                                       If marks = 4 Then Return Dialogs.Click(f, "Отмена")
                                       Dialogs.All(f).OfType(Of TextBox)().Single(Function(t) t.Name = "txtH1").Text = "100"
                                       Return Dialogs.Click(f, "Создать")
                                   End Function)
                Ctl(Of ToolStripMenuItem)(frm, "psmAdd4pnt2trg").PerformClick()
                Assert.True(d.Seen.Count = 4 AndAlso d.Seen.All(Function(s) s.StartsWith("FrmCreatePiket")), String.Join(" // ", d.Seen))
            End Using
            Assert.Equal(before + 1, psm_Vars.Treangles.Count)
        Finally
            frm.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Triangles picked as the panel's "add triangles" button picks them: two level marks, then a
    ''' mark of two levels (the top and the foot of a wall) with both levels taken, give two triangles.
    ''' </summary>
    <Fact>
    Public Sub Triangles_TwoMarksAndATwoLevelMark_GiveTwoTriangles()
        Dim h As CadHost.Host = Start()
        Assert.True(h.Run("PSM_CONSOLE_PIKETS_BLK", "0,0", "100", "10,0", "101"))
        psm_commads.COMM_PIKET_ADD_MODEL(psm_Vars.mggtPiketsAll, New piket(10, 10), 102, 101.5, False, 0)
        Dim picks As New Queue(Of String)(psm_Vars.mggtPiketsAll.Cast(Of piket)().Select(Function(p) p.ID))
        h.Input = Function() If(picks.Count > 0, picks.Dequeue(), Nothing)
        psm_Vars.ForRed = False
        psm_Vars.DefinTypeZem = False
        psm_Vars.LastFixedValPiketH1orH1 = -1
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "Обе"))
            psm_acad_Global.ObjAcCmd.COMM_DO_TRG(False)
        End Using
        Assert.Equal(2, psm_Vars.Treangles.Count)
    End Sub

    ' ---- vertical planning --------------------------------------------------------------------

    <Fact>
    Public Sub Vertical_LevelCopiedToPickedPolylines()
        Dim h As CadHost.Host = Start()
        Dim src As Polyline = Pl(False, 0, 0, 10, 0)
        src.Elevation = 12.5
        Dim dst As Polyline = Pl(False, 0, 5, 10, 5)
        Dim hs As String = Add(h, src), hd As String = Add(h, dst)
        Assert.True(h.Run("PSM_VERT_LEVEL_COPY", hs, hd))
        Assert.Equal(12.5, dst.Elevation, 6)
        Assert.Equal(6, dst.ColorIndex)
    End Sub

    ' ---- drawing, text and layer utilities ----------------------------------------------------

    ''' <summary>PSM_STD with these networks and object kinds checked on its form: its "firm_network_kind" layers, name => {colour, weight}.</summary>
    Private Shared Function StdLayers(ByVal h As CadHost.Host, ByVal firma As String, ByVal nets() As String, ByVal kinds() As String) As Dictionary(Of String, Integer())
        Using d As New Dialogs(Function(f)
                                   Dialogs.All(f).OfType(Of TextBox)().Single().Text = firma
                                   For Each lb As CheckedListBox In Dialogs.All(f).OfType(Of CheckedListBox)()
                                       For i As Integer = 0 To lb.Items.Count - 1
                                           lb.SetItemChecked(i, nets.Contains(CStr(lb.Items(i))) OrElse kinds.Contains(CStr(lb.Items(i))))
                                       Next
                                   Next
                                   Return Dialogs.Click(f, "Создать слои")
                               End Function)
            Assert.True(h.Run("PSM_STD"))
        End Using
        Dim r As New Dictionary(Of String, Integer())
        Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In CType(tr.GetObject(h.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                Dim l As LayerTableRecord = CType(tr.GetObject(id, OpenMode.ForRead), LayerTableRecord)
                If l.Name.Contains("_") Then r(l.Name) = {l.Color.ColorIndex, CInt(l.LineWeight)}
            Next
        End Using
        Return r
    End Function

    ''' <summary>PSM_STD with all eight object kinds checked makes a layer for each, the dimensions and numbers too.</summary>
    <Fact>
    Public Sub Layers_Standard_AllEightObjectKinds()
        Dim h As CadHost.Host = Start()
        Dim kinds() As String = {"ТЕКСТ", "ОСЬ", "ТРУБА", "ФУТЛЯР", "КОЛОДЕЦ", "ВЫНОСКА", "РАЗМЕРЫ", "НОМЕРА"}
        Dim made As Dictionary(Of String, Integer()) = StdLayers(h, "АБВ", {"НВ"}, kinds)
        Assert.Equal(kinds.Select(Function(k) "АБВ_НВ_" & k).OrderBy(Function(n) n), made.Keys.OrderBy(Function(n) n))
        Assert.Equal({5, 40}, made("АБВ_НВ_ТРУБА"))
    End Sub

    ''' <summary>PSM_STD run twice: each run makes the layers of the networks and kinds checked that time, in their own colours.</summary>
    <Fact>
    Public Sub Layers_Standard_OnlyTheCheckedOnes_RunAfterRun()
        Dim h As CadHost.Host = Start()
        Dim made As Dictionary(Of String, Integer()) = StdLayers(h, "АБВ", {"К2"}, {"ТРУБА"})
        Assert.Equal({"АБВ_К2_ТРУБА"}, made.Keys)
        Assert.Equal({40, 40}, made("АБВ_К2_ТРУБА"))
        made = StdLayers(h, "ГДЕ", {"НК"}, {"КОЛОДЕЦ"})
        Assert.Equal({"АБВ_К2_ТРУБА", "ГДЕ_НК_КОЛОДЕЦ"}, made.Keys.OrderBy(Function(n) n))
        Assert.Equal({34, 5}, made("ГДЕ_НК_КОЛОДЕЦ"))
    End Sub

    <Fact>
    Public Sub Drawing_LineToPolyline_KeepsLayerAndColour()
        Dim h As CadHost.Host = Start()
        Dim ln As New Line(New Point3d(1, 2, 7), New Point3d(11, 12, 7)) With {.ColorIndex = 3}
        Dim hl As String = Add(h, ln, "NETS")
        Assert.True(h.Run("PSM_LINE_TO_PL", hl))
        Dim p As Polyline = Assert.Single(Ents(h).OfType(Of Polyline)())
        Assert.Equal("NETS", p.Layer)
        Assert.Equal(3, p.ColorIndex)
        Assert.Equal(New Point2d(1, 2), p.GetPoint2dAt(0))
        Assert.Equal(New Point2d(11, 12), p.GetPoint2dAt(1))
        Assert.Equal(7, p.Elevation, 6)
        Assert.Single(Ents(h).OfType(Of Line)()) ' the source line stays
    End Sub

    ''' <summary>PSM_INVERT on a polyline of an arc and a straight: the arc keeps its place, drawn the other way.</summary>
    <Fact>
    Public Sub Drawing_InvertPolylineWithAnArc_KeepsTheArc()
        Dim h As CadHost.Host = Start()
        Dim p As Polyline = Pl(False, 0, 0, 10, 0, 20, 0)
        p.SetBulgeAt(0, 1)
        Assert.True(h.Run("PSM_INVERT", Add(h, p)))
        Assert.Equal(New Point2d(20, 0), p.GetPoint2dAt(0))
        Assert.Equal({0.0, -1.0, 0.0}, {p.GetBulgeAt(0), p.GetBulgeAt(1), p.GetBulgeAt(2)})
    End Sub

    ''' <summary>PSM_REMOVE_PNT on a polyline with three doubled vertices: one of each pair goes, the other vertices stay.</summary>
    <Fact>
    Public Sub Drawing_RemoveDoubledVertices_OneOfEachPair()
        Dim h As CadHost.Host = Start()
        Dim p As Polyline = Pl(False, 0, 0, 0.05, 0, 5, 0, 5.05, 0, 10, 0, 10.05, 0, 15, 0, 20, 0)
        Assert.True(h.Run("PSM_REMOVE_PNT", Add(h, p)))
        Assert.Equal({0.05, 5.05, 10.05, 15, 20}, Enumerable.Range(0, p.NumberOfVertices).Select(Function(i) p.GetPoint2dAt(i).X))
    End Sub

    ''' <summary>PSM_IB: the blocks of the resource drawing that the cartogram and the panel's leaders insert.</summary>
    <Fact>
    Public Sub Drawing_ImportBlocks_BringsTheResourceBlocks()
        Dim h As CadHost.Host = Start()
        Assert.True(h.Run("PSM_IB"))
        Using tr As Transaction = h.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = CType(tr.GetObject(h.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            For Each name As String In {"psm_kartogramma_piket", "выноска", "выноска вода"}
                Assert.True(bt.Has(name), name)
            Next
        End Using
    End Sub

    ' ---- the solution files kept with the drawing ------------------------------------------------

    <Fact>
    Public Sub Loaders_ServerMoved_OnlyTheFilesUnderItFollow()
        Start()
        Dim ldr As New acad_Loaders
        ldr.Names = New List(Of String) From {"\\srv\PSM\PUBLIC\a.opsm", "\\srv\PSM2\PUBLIC\b.opsm"}
        ldr.acad_Save("\\srv\PSM", "\\new\PSM")
        Assert.Equal({"\\new\PSM\PUBLIC\a.opsm", "\\srv\PSM2\PUBLIC\b.opsm"}, CType(ldr.Names, List(Of String)).ToArray())
    End Sub

    <Fact>
    Public Sub Loaders_AllRemoved_NoneLoadedBack()
        Start()
        Dim file As String = Path.Combine(Path.GetTempPath(), "psm_loader_test.opsm")
        IO.File.WriteAllText(file, "")
        Dim ldr As New acad_Loaders
        ldr.Names = New List(Of String) From {file}
        ldr.acad_Save("", "")
        ldr.Names.Clear() ' as the import dialog removes the checked ones
        ldr.acad_Save("", "")
        ldr.acad_Load()
        IO.File.Delete(file)
        Assert.Empty(CType(ldr.Names, List(Of String)))
    End Sub

    ' ---- the late-bound API the panel calls -----------------------------------------------------

    <Fact>
    Public Sub LateBound_PlanAxisBecomesAProjectRoute()
        Dim h As CadHost.Host = Start()
        Dim axis As String = AddPolyline(h, 0, 0, 30, 40, 30, 70)
        Dim name As String = ""
        Dim ok As Boolean
        ' as the panel adds a route: psm_commads through the kernel's late-bound ObjAcCmd
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
            ok = psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(False, axis, "В1", name, False)
            Assert.True(d.Seen.Count > 0 AndAlso d.Seen(0).StartsWith("Frm_Add_Trs"), String.Join(" // ", d.Seen))
        End Using
        Assert.True(ok)
        Assert.Equal("В1", name)
        Dim ids As Collection = Nothing
        psm_commads.COMM_XREC_LOAD_ID_AXE(ids)
        Assert.Equal(axis, CStr(ids(1)))
        ' read back from the drawing as the plan loader reads the project routes
        Dim back As Trasses = psm_acad_Global.ObjAcfNet.acad_Load_Trasses_FromPrimitive(False, False)
        Assert.Equal(1, back.Count)
        Assert.Equal("В1", back(0).SolutionName)
        Assert.Equal(0, back(0).AXE.x, 6)
        Assert.Equal(70, back(0).AXE.Lastbase.y, 6)
    End Sub

End Class
