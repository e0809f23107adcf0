''' <summary>
''' The set-up the panel test classes share: the host, the main panel opened behind the licence
''' checks, existing ground of two triangles, polylines of the drawing, and the panel's own methods
''' and input events reached as its controls reach them.
''' </summary>
Module PanelSetup

    ''' <summary>A host with a new drawing and the plug-ins (assembly names) loaded.</summary>
    Function NewHost(ByVal ParamArray parts() As String) As CadHost.Host
        Dim host As New CadHost.Host(Path.GetDirectoryName(GetType(PanelSetup).Assembly.Location))
        host.Load(parts)
        Return host
    End Function

    ''' <summary>
    ''' APP_START's steps once a licence has passed; the drawing is marked as a stand-alone plan as
    ''' FrmFirstStart would mark it. The panel they show.
    ''' </summary>
    Function StartPanel() As FrmMain
        psm_ac.PanelCommands.Commander.APP_INIT()
        psm_ac.acad_function_net.acadnet_Plan_SaveMainData(psm_constants.WORK_ONE)
        Dim retZak As Boolean = False
        psm_ac.psm_Cmd.psm_commads.FIRST_START(False, retZak)
        psm_ac.PanelCommands.Commander.LOAD_DB()
        psm_ac.PanelCommands.Commander.PSM_SHOW_MAIN(True, False, False)
        Return CType(psm_acad_Global.Fmain_, FrmMain)
    End Function

    ''' <summary>
    ''' Existing ground of two triangles over four pickets (100 to 101 m), with the extra pickets
    ''' given, indexed as the panel indexes it.
    ''' </summary>
    Sub Ground(ByVal ParamArray extra() As piket)
        psm_Vars.Treangles.Clear()
        psm_Vars.mggtPiketsAll.Clear()
        Dim c() As piket = {New piket(-10, -10, New descrH(100), Nothing, Nothing, Nothing, ""), New piket(60, -10, New descrH(100.5), Nothing, Nothing, Nothing, ""),
                            New piket(60, 90, New descrH(101), Nothing, Nothing, Nothing, ""), New piket(-10, 90, New descrH(100.5), Nothing, Nothing, Nothing, "")}
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(1), c(2)))
        psm_Vars.Treangles.Add(New piket().CreateTreang(c(0), c(2), c(3)))
        For Each p As piket In c.Concat(extra)
            psm_Vars.mggtPiketsAll.Add(p)
        Next
        psm_User.functions.INDEX_ADD_ALL_OBJECTS(False)
    End Sub

    ''' <summary>
    ''' A water main В1 on the plan axis (0,0)-(30,40)-(30,70), the polyline axeId of the drawing,
    ''' as a new route makes it; the picket index as chosen in the property grid.
    ''' </summary>
    Function WaterMain(ByVal axeId As String) As Trassa
        Dim axe As New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False)
        axe.ID = axeId
        axe.Add(New piket(30, 40))
        axe.Add(New piket(30, 70))
        Dim trs As New Trassa(0, 0, axe)
        trs.TypeComm = "Водопровод"
        trs.SolutionName = "В1"
        trs.INDEX_PIK = ""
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

    ''' <summary>The route the only one of the project, active in the panel with its profile calculated.</summary>
    Sub Activate(ByVal frm As FrmMain, ByVal trs As Trassa)
        psm_Vars.PrTrasses.Add(trs)
        psm_Vars.ActiveTrassa = trs
        psm_Vars.ActiveTrassaIndex = 0
        frm.INTF_COMM_CALC_PROFIL(False, True)
    End Sub

    ''' <summary>The handle of a new polyline of the drawing through the points (x0, y0, x1, y1 ...).</summary>
    Function AddPolyline(ByVal host As CadHost.Host, ParamArray xy() As Double) As String
        Dim db = host.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim msp = CType(tr.GetObject(Autodesk.AutoCAD.DatabaseServices.SymbolUtilityServices.GetBlockModelSpaceId(db), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
            Dim pl As New Autodesk.AutoCAD.DatabaseServices.Polyline()
            For i As Integer = 0 To xy.Length \ 2 - 1
                pl.AddVertexAt(i, New Autodesk.AutoCAD.Geometry.Point2d(xy(2 * i), xy(2 * i + 1)), 0, 0, 0)
            Next
            msp.AppendEntity(pl)
            tr.AddNewlyCreatedDBObject(pl, True)
            tr.Commit()
            Return pl.Handle.ToString()
        End Using
    End Function

    ''' <summary>The entities of the drawing's model space on the layer.</summary>
    Function Ents(ByVal host As CadHost.Host, ByVal layer As String) As List(Of Autodesk.AutoCAD.DatabaseServices.Entity)
        Dim db = host.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim msp = CType(tr.GetObject(Autodesk.AutoCAD.DatabaseServices.SymbolUtilityServices.GetBlockModelSpaceId(db), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
            Return msp.Cast(Of Autodesk.AutoCAD.DatabaseServices.ObjectId)().Select(Function(id) CType(tr.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)).
                Where(Function(e) e.Layer = layer AndAlso Not e.IsErased).ToList()
        End Using
    End Function

    ''' <summary>A method of the object, by name.</summary>
    Function Call_(ByVal o As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    ''' <summary>A mouse event (what: MouseDown, MouseMove, MouseUp) of the control at the point.</summary>
    Sub Mouse(ByVal c As Control, ByVal what As String, ByVal b As MouseButtons, ByVal p As Point)
        GetType(Control).GetMethod("On" & what, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New MouseEventArgs(b, 1, p.X, p.Y, 0)})
    End Sub

End Module
