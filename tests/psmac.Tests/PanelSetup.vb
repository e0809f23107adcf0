''' <summary>
''' The set-up the psm_ac test classes share: the host, the main panel opened behind the licence
''' checks, existing ground of two triangles, a route added as the panel adds one, and the drawing's
''' entities and the panel's Friend members read back.
''' </summary>
Module PanelSetup

    ''' <summary>A host with a new drawing and psm_ac loaded.</summary>
    Function NewHost() As CadHost.Host
        Dim h As New CadHost.Host(Path.GetDirectoryName(GetType(PanelSetup).Assembly.Location))
        h.Load("psm_ac")
        Return h
    End Function

    ''' <summary>APP_START's steps after APP_INIT once a licence has passed: the panel shown over the active drawing.</summary>
    Function ShowPanel() As obmevel.FrmMain
        psm_ac.acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        psm_ac.psm_Cmd.psm_commads.FIRST_START(False, False)
        psm_ac.PanelCommands.Commander.LOAD_DB()
        psm_ac.PanelCommands.Commander.PSM_SHOW_MAIN(True, False, False)
        Return CType(psm_acad_Global.Fmain_, obmevel.FrmMain)
    End Function

    ''' <summary>The panel as APP_START opens it once a licence has passed, over the active drawing (an open panel closed first).</summary>
    Function StartPanel() As obmevel.FrmMain
        If psm_acad_Global.Fmain_ IsNot Nothing Then CType(psm_acad_Global.Fmain_, Form).Close()
        psm_ac.PanelCommands.Commander.APP_INIT()
        Return ShowPanel()
    End Function

    ''' <summary>A new host, the drawing file opened when one is given, and the panel started over it.</summary>
    Function OpenPanel(ByRef h As CadHost.Host, Optional ByVal file As String = Nothing) As obmevel.FrmMain
        h = NewHost()
        If file IsNot Nothing Then h.Open(file)
        Return StartPanel()
    End Function

    ''' <summary>
    ''' The drawing file (a new drawing when none is given) opened in a new session and the panel
    ''' started over it; its auto-load timer runs the load from the drawing, as it does once the
    ''' panel is shown. Then existing ground of two triangles (100 to 101 m), as the other panel
    ''' tests give it. The dialogs of the load go to seen.
    ''' </summary>
    Function OpenPanelLoaded(ByVal file As String, ByRef h As CadHost.Host, ByVal seen As List(Of String)) As obmevel.FrmMain
        psm_Vars.PrTrasses.Clear()
        Dim frm As obmevel.FrmMain = OpenPanel(h, file)
        AutoLoaded(frm, seen)

        Ground()
        Return frm
    End Function

    ''' <summary>The panel's auto-load timer run out, as it is once the panel is shown; the load's dialogs go to seen.</summary>
    Sub AutoLoaded(ByVal frm As obmevel.FrmMain, ByVal seen As List(Of String))
        Using d As New Dialogs()
            Dim till As DateTime = Now.AddSeconds(20)
            Do While frm.TmrAutoLoad.Enabled And Now < till
                Application.DoEvents()
            Loop
            seen.AddRange(d.Seen)
        End Using
        Assert.False(frm.TmrAutoLoad.Enabled)
    End Sub

    ''' <summary>The panel started in a new host over existing ground of two triangles, with no project routes.</summary>
    Function OpenPanelOnGround(ByRef h As CadHost.Host) As obmevel.FrmMain
        Dim frm As obmevel.FrmMain = OpenPanel(h)
        AutoLoaded(frm, New List(Of String))
        psm_Vars.PrTrasses.Clear()
        Ground()
        Return frm
    End Function

    ''' <summary>Existing ground of two triangles over four pickets (100 to 101 m), indexed as the panel indexes it.</summary>
    Sub Ground()
        psm_Vars.Treangles.Clear()
        psm_Vars.mggtPiketsAll.Clear()
        Dim c() As piket = {New piket(-10, -10, New descrH(100), Nothing, Nothing, Nothing, ""), New piket(60, -10, New descrH(100.5), Nothing, Nothing, Nothing, ""),
                            New piket(60, 90, New descrH(101), Nothing, Nothing, Nothing, ""), New piket(-10, 90, New descrH(100.5), Nothing, Nothing, Nothing, "")}
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(1), c(2)))
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(2), c(3)))
        For Each p As piket In c
            psm_Vars.mggtPiketsAll.Add(p)
        Next
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)
    End Sub

    ''' <summary>The polyline axis made a project route the way the panel adds one (its dialog answered OK).</summary>
    Sub AddRoute(ByVal axis As String, ByVal solution As String)
        Dim name As String = ""
        Using d As New Dialogs(Function(f) Dialogs.Click(f, "OK"))
            Assert.True(psm_acad_Global.ObjAcCmd.COMM_ADD_TRASSES_AXE(False, axis, solution, name, False))
        End Using
    End Sub

    ''' <summary>
    ''' A project route added the way the panel adds one on a new polyline through the points, of
    ''' the type as chosen in the property grid; its own pipes give way to the test's.
    ''' </summary>
    Function NewRoute(ByVal h As CadHost.Host, ByVal solution As String, ByVal type As String, ByVal ParamArray xy() As Double) As Trassa
        Dim axis As String = AddPolyline(h, xy)
        AddRoute(axis, solution)
        Dim trs As Trassa = CType(psm_Vars.PrTrasses, Trasses).Cast(Of Trassa)().Single(Function(t) t.AXE.ID = axis)
        trs.TypeComm = type
        trs.Trubs.Clear()
        Return trs
    End Function

    ''' <summary>Pipes of 200 mm one after another from the route's start, of these lengths, their axis at the level at both ends.</summary>
    Sub AddPipes(ByVal trs As Trassa, ByVal level As Double, ByVal ParamArray lens() As Double)
        Dim x As Double = 0
        For Each len As Double In lens
            Dim trb As New Communic(New piket(x, 0, New descrH(level), Nothing, New piket(x + len, 0, New descrH(level))), True, True)
            trb.MyTrassa = trs
            trb.Dia_project = 200
            trs.Trubs.Add(trb)
            x += len
        Next
    End Sub

    ''' <summary>
    ''' A new section of the project as the panel adds one ("ТС 2x219"), made two 219 mm pipes in
    ''' 300 mm insulation, 600 mm apart, in a filled channel.
    ''' </summary>
    Function AddHeatSection(ByVal frm As obmevel.FrmMain) As psm_uni_Sec.psm_Universal_Sec
        Using d As New Dialogs(Function(f) Dialogs.Type(f, "ТС 2x219"))
            frm.ToolAddSec.PerformClick()
        End Using
        Dim sec As psm_uni_Sec.psm_Universal_Sec = psm_Vars.psm_lib.Secs.FindByName("ТС 2x219")
        sec.SecType = psm_constants.TP_KAN_ZP
        sec.uTCount = "2"
        For Each t As psm_uni_Sec.SecTruba In {sec.Truba1, sec.Truba2}
            t.EDIT_DIAMETR = "219:300"
            t.DIST_AXE.SetSize(400, 0, 600, 150)
        Next
        Return sec
    End Function

    ''' <summary>The route of this axis chosen in the panel's tree of solutions, which calculates its profile; no dialog opens.</summary>
    Sub ChooseInTree(ByVal frm As obmevel.FrmMain, ByVal axis As String)
        frm.Cat_Solutions.PerformClick()
        Using d As New Dialogs()
            frm.dTree.SelectedNode = frm.dTree.Nodes.Find(axis, True)(0)
            Assert.True(d.Seen.Count = 0, String.Join(" // ", d.Seen))
        End Using
    End Sub

    ''' <summary>A control of the panel that FrmMain keeps Friend, by name.</summary>
    Function Ctl(Of T)(ByVal frm As obmevel.FrmMain, ByVal name As String) As T
        Return CType(GetType(obmevel.FrmMain).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(frm), T)
    End Function

    ''' <summary>A method of the panel, by name.</summary>
    Function Call_(ByVal frm As obmevel.FrmMain, ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(obmevel.FrmMain).GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(frm, args)
    End Function

    ''' <summary>A mouse event (what: MouseDown, MouseMove, MouseUp) of the control at the point.</summary>
    Sub Mouse(ByVal c As Control, ByVal what As String, ByVal b As MouseButtons, ByVal p As System.Drawing.Point)
        GetType(Control).GetMethod("On" & what, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {New MouseEventArgs(b, 1, p.X, p.Y, 0)})
    End Sub

    ''' <summary>The entity added to model space on the layer (made when missing); its handle.</summary>
    Function Add(ByVal h As CadHost.Host, ByVal e As Entity, Optional ByVal layer As String = "0") As String
        Dim db As Database = h.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
            If Not lt.Has(layer) Then
                Dim ltr As New LayerTableRecord With {.Name = layer}
                lt.Add(ltr)
                tr.AddNewlyCreatedDBObject(ltr, True)
            End If
            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            e.Layer = layer
            Dim id As ObjectId = ms.AppendEntity(e)
            tr.AddNewlyCreatedDBObject(e, True)
            tr.Commit()
            Return id.Handle.ToString()
        End Using
    End Function

    ''' <summary>A polyline through the points (x0, y0, x1, y1 ...).</summary>
    Function Pl(ByVal closed As Boolean, ByVal ParamArray xy() As Double) As Polyline
        Dim p As New Polyline With {.Closed = closed}
        For i As Integer = 0 To xy.Length - 1 Step 2
            p.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return p
    End Function

    ''' <summary>The handle of a new polyline of the drawing through the points (x0, y0, x1, y1 ...).</summary>
    Function AddPolyline(ByVal h As CadHost.Host, ByVal ParamArray xy() As Double) As String
        Return Add(h, Pl(False, xy))
    End Function

    ''' <summary>The entities of a block (model space when none is given) of the drawing.</summary>
    Function Ents(ByVal db As Database, Optional ByVal blk As ObjectId = Nothing) As List(Of Entity)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            If blk.IsNull Then blk = SymbolUtilityServices.GetBlockModelSpaceId(db)
            Dim btr As BlockTableRecord = CType(tr.GetObject(blk, OpenMode.ForRead), BlockTableRecord)
            Return btr.Cast(Of ObjectId)().Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).Where(Function(e) Not e.IsErased).ToList()
        End Using
    End Function

    ''' <summary>The model space entities of the host's drawing, in drawing order.</summary>
    Function Ents(ByVal h As CadHost.Host) As List(Of Entity)
        Return Ents(h.Database)
    End Function

    ''' <summary>The model space entities on the layer.</summary>
    Function Ents(ByVal db As Database, ByVal layer As String) As List(Of Entity)
        Return Ents(db).Where(Function(e) e.Layer = layer).ToList()
    End Function

End Module
