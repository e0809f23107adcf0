Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Global

Namespace PanelCommands
Partial Public Class Commander

  ''' <summary>
  ''' Loads the stamps and settings the panel and the licence branches read, and takes the active
  ''' drawing as the work document (PSM_SHOW_MAIN reads its name).
  ''' </summary>
  Shared Sub APP_INIT()
    psm_Cmd.psm_commads._WorkDoc = acadnet_Document_GetActive()
    psm_Vars.oSHT = psm_function_system.sys_load_oShtamps
    Try
      psm_Vars.psmSettings = psm_function_system.sys_Load_Settings()
      psm_Vars.trb_Maters = New List(Of String)
      psm_Vars.psmSettingsLocal = psm_function_system.sys_Load_SettingsLocal()
      psm_Vars.psmSettingsUsers = psm_function_system.sys_Load_Settings_Other()
      psm_Vars.psmSettingsUsers.Insert(0, psm_Vars.psmSettings)
    Catch ex As Exception
    End Try
    psm_Vars.DEFAULT_FONT_NAME = psm_User.functions.GetActualFontName
  End Sub

  ''' <summary>
  ''' Reads the catalogue database named in the settings and the pipe hydraulics table
  ''' RESOURCES\psm_dwk.txt ("diameter:W:K" lines, # starts a comment); FrmMain calls it late-bound.
  ''' </summary>
  Public Shared Sub LOAD_DB()
    psm_Vars.GlobalDB_ = psm_function_system.sys_Load_DB(psm_Vars.psmSettings.GlobalFileNameDataBase)
    Dim fDWK As String = psm_function_system.sys_GetAppPathWork(True) & "\RESOURCES\psm_dwk.txt"
    If File.Exists(fDWK) Then
      psm_Vars.DWK = File.ReadAllLines(fDWK, System.Text.Encoding.GetEncoding(1251)).Where(Function(s) s.Trim <> "" AndAlso Not s.TrimStart.StartsWith("#")).ToArray
    End If
  End Sub

  ''' <summary>
  ''' Asks for a selection of objects of type TypeObj ("" or "ANY" takes every type) on layers
  ''' matching LayerName. Returns Nothing when the user selects nothing; SelLayer receives the
  ''' layer of the first selected object.
  ''' </summary>
  Public Shared Function acadnet_getSelectUserSet(ByVal User_Msg As String, ByVal TypeObj As String, ByVal LayerName As String, Optional ByRef SelLayer As String = "") As HostMgd.EditorInput.SelectionSet
    Dim dc_doc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get()
    Dim dc_Opt As New HostMgd.EditorInput.PromptSelectionOptions()
    dc_Opt.MessageForAdding = vbCrLf & User_Msg & ": "
    If TypeObj.ToUpper = "ANY" Then TypeObj = ""
    Dim vals() As Teigha.DatabaseServices.TypedValue = acad_function_net.acadnet_filter_SetVals(LayerName, TypeObj, "")
    Dim dc_res As HostMgd.EditorInput.PromptSelectionResult
    If vals Is Nothing Then
      dc_res = dc_doc.Editor.GetSelection(dc_Opt)
    Else
      dc_res = dc_doc.Editor.GetSelection(dc_Opt, New HostMgd.EditorInput.SelectionFilter(vals))
    End If
    If dc_res.Status <> HostMgd.EditorInput.PromptStatus.OK OrElse dc_res.Value Is Nothing OrElse dc_res.Value.Count = 0 Then Return Nothing
    SelLayer = acad_function_net.acadnet_Primitive_GetByID(dc_res.Value(0).ObjectId, Nothing).Layer
    Return dc_res.Value
  End Function

  ''' <summary>
  ''' Handle of a text in DbOut_ whose height and style psm_out clones for new texts; "" draws plain
  ''' texts.
  ''' </summary>
  Public Shared txtCloneHndl As String = ""
  ''' <summary>
  ''' The profile or table database psm_out is drawing into.
  ''' </summary>
  Public Shared DbOut_ As Teigha.DatabaseServices.Database

  Public Shared Sub COMM_DOCUMENT_SET_ACTIVATE(ByVal doc As HostMgd.ApplicationServices.Document)
    If doc IsNot Nothing Then HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument = doc
  End Sub

  ''' <summary>
  ''' Vertices of a 3D or 2D polyline, or corners of a 3DFACE, with their Z.
  ''' </summary>
  Public Shared Function Get3dPoints(ByVal id As Teigha.DatabaseServices.ObjectId) As Teigha.Geometry.Point3dCollection
    Dim pnts As New Teigha.Geometry.Point3dCollection
    Dim db As Teigha.DatabaseServices.Database = id.Database
    Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
      Dim ent As Teigha.DatabaseServices.Entity = tr.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead)
      If TypeOf ent Is Teigha.DatabaseServices.Polyline3d Then
        For Each vId As Teigha.DatabaseServices.ObjectId In DirectCast(ent, Teigha.DatabaseServices.Polyline3d)
          pnts.Add(DirectCast(tr.GetObject(vId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.PolylineVertex3d).Position)
        Next
      ElseIf TypeOf ent Is Teigha.DatabaseServices.Polyline Then
        Dim pl As Teigha.DatabaseServices.Polyline = ent
        For i = 0 To pl.NumberOfVertices - 1
          pnts.Add(pl.GetPoint3dAt(i))
        Next
      ElseIf TypeOf ent Is Teigha.DatabaseServices.Face Then
        For i As Short = 0 To 3
          pnts.Add(DirectCast(ent, Teigha.DatabaseServices.Face).GetVertexAt(i))
        Next
      End If
      tr.Commit()
    End Using
    Return pnts
  End Function

  ''' <summary>
  ''' Inserts the callout block blkName at pos with txt in its attributes. Returns Nothing when the
  ''' drawing has no such block; H receives the handle of the new reference.
  ''' </summary>
  Public Shared Function acadnet_insertBlok_for_Vinoska(ByVal pos As piket, ByVal txt As String, ByVal blkName As String, ByRef H As String) As Teigha.DatabaseServices.BlockReference
    Dim bId As Teigha.DatabaseServices.ObjectId = acad_function_net.acadnet_blocks_GetMOdelID(blkName)
    If bId.IsNull Then Return Nothing
    Dim db As Teigha.DatabaseServices.Database = acad_function_net.acadnet_document_GetDatabase()
    Dim blkRef As Teigha.DatabaseServices.BlockReference
    Using acad_function_net.acadnet_document_Get().LockDocument()
      Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
        Dim bt As Teigha.DatabaseServices.BlockTable = tr.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead)
        Dim ms As Teigha.DatabaseServices.BlockTableRecord = tr.GetObject(bt(Teigha.DatabaseServices.BlockTableRecord.ModelSpace), Teigha.DatabaseServices.OpenMode.ForWrite)
        Dim def As Teigha.DatabaseServices.BlockTableRecord = tr.GetObject(bId, Teigha.DatabaseServices.OpenMode.ForRead)
        blkRef = New Teigha.DatabaseServices.BlockReference(New Teigha.Geometry.Point3d(pos.x, pos.y, 0), bId)
        ms.AppendEntity(blkRef)
        tr.AddNewlyCreatedDBObject(blkRef, True)
        For Each eId As Teigha.DatabaseServices.ObjectId In def
          Dim ad = TryCast(tr.GetObject(eId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.AttributeDefinition)
          If ad IsNot Nothing Then
            Dim ar As New Teigha.DatabaseServices.AttributeReference
            ar.SetAttributeFromBlock(ad, blkRef.BlockTransform)
            ar.TextString = txt
            blkRef.AttributeCollection.AppendAttribute(ar)
            tr.AddNewlyCreatedDBObject(ar, True)
          End If
        Next
        H = blkRef.Handle.ToString
        tr.Commit()
      End Using
    End Using
    Return blkRef
  End Function

  ''' <summary>
  ''' Loads the drawing's elevation marks: references of the blocks named in wsBlkNames(_RED), whose
  ''' attributes wsBlkATT(_RED) (or H1/H2) hold the heights, and the primitives on the layers
  ''' wsPikets(_RED); with withfindtxtH also the height texts on those layers.
  ''' </summary>
  Public Shared Sub psm_load_piktes_all(ByRef BufferPik As Object, ByRef SourcePiketHVal As arrPikets,
                                        ByRef BufferPik_RED As Object, ByRef SourcePiketHVal_RED As arrPikets, ByVal withfindtxtH As Boolean)
    For Each asRed As Boolean In {False, True}
      Dim buf As arrPikets = IIf(asRed, BufferPik_RED, BufferPik)
      Dim att As String = IIf(asRed, psm_Vars.psmSettings.wsBlkATT_RED, psm_Vars.psmSettings.wsBlkATT)
      Dim listH() As String = If(att = "", Nothing, att.Split(";"c))
      Dim blkFilter As String = psm_Cmd.psm_commads.acadnet_str_filter_snejinka(asRed)
      Dim ss = If(blkFilter = "", Nothing, acad_function_net.acadnet_primitive_Select("", "INSERT", blkFilter, Nothing))
      If ss IsNot Nothing Then
        Dim db As Teigha.DatabaseServices.Database = acad_function_net.acadnet_document_GetDatabase()
        Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
          For i = 0 To ss.Count - 1
            buf.Add(acadnet_primitive_loadPiketAsBlockRef(tr.GetObject(ss(i).ObjectId, Teigha.DatabaseServices.OpenMode.ForRead), asRed, tr, listH))
          Next
          tr.Commit()
        End Using
      End If
      Dim sloys As String = IIf(asRed, psm_Vars.psmSettings.wsPikets_RED, psm_Vars.psmSettings.wsPikets)
      If sloys <> "" Then
        psm_Cmd.psm_commads.acadnet_piket_multi_load(buf, sloys, asRed)
        If withfindtxtH Then psm_Cmd.psm_commads.acadnet_piket_load_textH(sloys, asRed, IIf(asRed, SourcePiketHVal_RED, SourcePiketHVal))
      End If
    Next
  End Sub

  Public Shared Sub ADD_FACE_3d_BY_3PNT(ByVal p1 As Teigha.Geometry.Point3d, ByVal p2 As Teigha.Geometry.Point3d, ByVal p3 As Teigha.Geometry.Point3d, ByVal sloy As String, ByRef id As Teigha.DatabaseServices.ObjectId)
    id = ADD_FACE_3d_BY_4PNT(p1, p2, p3, p3, sloy, -1)
  End Sub

  ''' <summary>
  ''' Adds a 3DFACE on layer sloy; color -1 leaves it by layer.
  ''' </summary>
  Public Shared Function ADD_FACE_3d_BY_4PNT(ByVal p1 As Teigha.Geometry.Point3d, ByVal p2 As Teigha.Geometry.Point3d, ByVal p3 As Teigha.Geometry.Point3d, ByVal p4 As Teigha.Geometry.Point3d, ByVal sloy As String, ByVal color As Integer) As Teigha.DatabaseServices.ObjectId
    Dim f As New Teigha.DatabaseServices.Face
    f.SetVertexAt(0, p1)
    f.SetVertexAt(1, p2)
    f.SetVertexAt(2, p3)
    f.SetVertexAt(3, p4)
    If color <> -1 Then f.ColorIndex = color
    acad_function_net.acadnet_add_Layer(sloy)
    Return acad_function_net.acadnet_add_entity(f, "", sloy)
  End Function

  ''' <summary>
  ''' A route's start or end height changed (Trassa.HStart/HEnd): the panel is redrawn.
  ''' </summary>
  Public Shared Sub COMM_GREEN_HOLE()
    If Fmain_ IsNot Nothing Then Fmain_.ME_REFRESH()
  End Sub

  ''' <summary>
  ''' Replaces each corner between two straight segments of pl by an arc of radius r and adds the
  ''' result on layer sloy (pl's layer when ""); filletId receives its ObjectId. A corner whose arc
  ''' does not fit on its segments stays sharp.
  ''' </summary>
  Public Shared Sub FilletAll(ByVal pl As Teigha.DatabaseServices.Polyline, ByVal r As Double, ByRef filletId As Object, ByVal sloy As String)
    Dim n As Integer = pl.NumberOfVertices
    Dim res As New Teigha.DatabaseServices.Polyline
    Dim k As Integer = 0
    For i = 0 To n - 1
      Dim p = pl.GetPoint2dAt(i)
      Dim iPrev = (i - 1 + n) Mod n, iNext = (i + 1) Mod n
      Dim isCorner = r > 0 AndAlso (pl.Closed OrElse (i > 0 AndAlso i < n - 1))
      If isCorner Then isCorner = pl.GetBulgeAt(iPrev) = 0 AndAlso pl.GetBulgeAt(i) = 0
      If isCorner Then
        Dim a = pl.GetPoint2dAt(iPrev), b = pl.GetPoint2dAt(iNext)
        Dim ax = a.X - p.X, ay = a.Y - p.Y, bx = b.X - p.X, by = b.Y - p.Y
        Dim la = Math.Sqrt(ax * ax + ay * ay), lb = Math.Sqrt(bx * bx + by * by)
        Dim ang = Math.Acos(Math.Max(-1.0, Math.Min(1.0, (ax * bx + ay * by) / (la * lb))))
        Dim t = r / Math.Tan(ang / 2)
        If ang > 0.000001 AndAlso Math.PI - ang > 0.000001 AndAlso t < la AndAlso t < lb Then
          ' the arc turns by PI - ang, to the left when the cross product is positive
          Dim bulge = Math.Tan((Math.PI - ang) / 4) * Math.Sign(-ax * by + ay * bx)
          res.AddVertexAt(k, New Teigha.Geometry.Point2d(p.X + ax / la * t, p.Y + ay / la * t), bulge, 0, 0) : k += 1
          res.AddVertexAt(k, New Teigha.Geometry.Point2d(p.X + bx / lb * t, p.Y + by / lb * t), 0, 0, 0) : k += 1
          Continue For
        End If
      End If
      res.AddVertexAt(k, p, pl.GetBulgeAt(i), 0, 0) : k += 1
    Next
    res.Closed = pl.Closed
    res.Elevation = pl.Elevation
    res.ColorIndex = pl.ColorIndex
    filletId = acad_function_net.acadnet_add_entity(res, "", If(sloy = "", pl.Layer, sloy))
  End Sub

  ''' <summary>
  ''' The centroid of the triangle, which always lies inside it.
  ''' </summary>
  Public Shared Function GetPntInTrg(ByVal p1 As piket, ByVal p2 As piket, ByVal p3 As piket) As piket
    Return New piket((p1.x + p2.x + p3.x) / 3, (p1.y + p2.y + p3.y) / 3)
  End Function

  ''' <summary>
  ''' Depth, conventional horizon and slope PSM_RESH_INIT hands to the routes it selects in the
  ''' panel; SET_RI_init_FLAG is set only while it does.
  ''' </summary>
  Public Shared SET_RI_init_GLUB As Double
  Public Shared SET_RI_init_UGOR As Double
  Public Shared SET_RI_init_UKLN As Double
  Public Shared SET_RI_init_FLAG As Boolean

  ''' <summary>
  ''' Neck ring of 500 mm under the 700 mm hatch, named like the rings psm_colodec_konstructor sets.
  ''' </summary>
  Const K7_5 As String = "К-7-5"

  ''' <summary>
  ''' One pass of PSM_SET_RED_LEVEL: the planning marks inside a picked contour get the level
  ''' entered (the last level is offered again). LastLayer receives the contour's layer. False when
  ''' the pick or the level is cancelled.
  ''' </summary>
  Public Shared Function COMM_RED_UP_LEVEL(ByRef LastLayer As String, ByRef LastRedLevel As Double) As Boolean
    Dim cnt As piket = Nothing
    If Not GetContour("Укажите контур планировки", LastLayer, cnt) Then Return False
    Dim lev As Double = LastRedLevel
    If milevo.acad_Func.get_num_2023("Отметка планировки", lev) <> HostMgd.EditorInput.PromptStatus.OK Then Return False
    LastRedLevel = lev
    For Each p As piket In psm_Vars.RedPiketsAll
      If cnt.InPolygon(p.x, p.y) Then
        p.H1 = New descrH(lev, "не определен")
        acad_function_net.acadnet_RedPiket_SetXdata(p)
      End If
    Next
    psm_Vars.MsgStart = True
    Return True
  End Function

  ''' <summary>
  ''' One pass of PSM_RED_UP / PSM_BLK_UP: the marks of pikets inside a picked contour are raised
  ''' by the height entered (negative lowers; the last value is offered again). LastLayer receives
  ''' the contour's layer. False when the pick or the value is cancelled.
  ''' </summary>
  Public Shared Function COMM_RED_UP_OTMETKA(ByRef LastLayer As String, ByRef LastRedLevel As Double, ByVal pikets As arrPikets, ByVal asRed As Boolean) As Boolean
    Dim cnt As piket = Nothing
    If Not GetContour("Укажите контур подъёма отметок", LastLayer, cnt) Then Return False
    Dim dh As Double = LastRedLevel
    If milevo.acad_Func.get_num_2023("Величина подъёма отметок, м", dh) <> HostMgd.EditorInput.PromptStatus.OK Then Return False
    LastRedLevel = dh
    For Each p As piket In pikets
      If p.H1 IsNot Nothing AndAlso cnt.InPolygon(p.x, p.y) Then
        p.H1 = New descrH(p.H1.H + dh, "не определен")
        If p.H2 IsNot Nothing Then p.H2 = New descrH(p.H2.H + dh, "не определен")
        If asRed Then acad_function_net.acadnet_RedPiket_SetXdata(p) Else acad_function_net.acadnet_Piket_SetXdata(p)
      End If
    Next
    psm_Vars.MsgStart = True
    Return True
  End Function

  ''' <summary>
  ''' A closed 2D polyline picked by the user, as a chain of pikets; layer receives its layer.
  ''' </summary>
  Private Shared Function GetContour(ByVal msg As String, ByRef layer As String, ByRef cnt As piket) As Boolean
    Dim h As String = ""
    If Not acad_function_net.acadnet_Primitive_GetUserEnt(h, msg, "", False, False) Then Return False
    Dim errCnt As Integer = 0
    cnt = acad_function_net.acad_Primitive_Load_CoordPolyLine2D(h, 0, errCnt, False, False, False, False, True)
    If cnt Is Nothing Then Return False
    layer = acad_function_net.acadnet_Primitive_GetLayerName(h, Nothing)
    Return True
  End Function

  ''' <summary>
  ''' Contour lines of the surface through the marks of pikets (H1, else H2), triangulated as the
  ''' triangle commands do: a line at every multiple of stepH, the multiples of stepMain heavier.
  ''' Each crossing of a level with a triangle becomes a 2D polyline at that elevation on the layer
  ''' of the marks ("_PSM_RED_GORIZONTALI" or "_PSM_GORIZONTALI") in colour clr; the count drawn is
  ''' reported with tgText.
  ''' </summary>
  Public Shared Sub psm_comms_Create_Pikets_polylines(ByVal pikets As arrPikets, ByVal asRed As Boolean, ByVal tgText As String, ByVal clr As Integer, ByVal stepH As Double, ByVal stepMain As Double)
    If pikets Is Nothing OrElse pikets.Count < 3 OrElse stepH <= 0 Then Exit Sub
    Dim pnts As List(Of piket) = pikets.FindAll(Function(x) x.H1 IsNot Nothing Or x.H2 IsNot Nothing)
    Dim del As New psm_Delaunay(pnts)
    For Each pt As piket In pnts
      del.AddVertex(pt.x, pt.y, If(pt.H1 IsNot Nothing, pt.H1.H, pt.H2.H), pt.ID)
    Next
    del.CalculateTriangles(Nothing)
    Dim sloy As String = IIf(asRed, "_PSM_RED_GORIZONTALI", "_PSM_GORIZONTALI")
    acad_function_net.acadnet_add_Layer(sloy)
    Dim count As Integer = 0
    For i As Integer = 0 To del.TriangleCount - 1
      Dim t = del.Triangle(i)
      Dim v() As psm_Delaunay.dVertex = {del.Vertex(t.vv0), del.Vertex(t.vv1), del.Vertex(t.vv2)}
      Dim zMin As Double = Math.Min(v(0).z, Math.Min(v(1).z, v(2).z))
      Dim zMax As Double = Math.Max(v(0).z, Math.Max(v(1).z, v(2).z))
      For k As Long = CLng(Math.Ceiling(zMin / stepH)) To CLng(Math.Floor(zMax / stepH))
        Dim lev As Double = k * stepH
        Dim seg As piket = Nothing
        For e = 0 To 2
          Dim a = v(e), b = v((e + 1) Mod 3)
          If (a.z - lev) * (b.z - lev) <= 0 AndAlso a.z <> b.z Then
            Dim f As Double = (lev - a.z) / (b.z - a.z)
            Dim p As New piket(a.x + (b.x - a.x) * f, a.y + (b.y - a.y) * f)
            If seg Is Nothing Then seg = p Else If seg.base Is Nothing AndAlso Not p.PntEqual2D(seg) Then seg.Add(p)
          End If
        Next
        If seg Is Nothing OrElse seg.base Is Nothing Then Continue For
        Dim isMain As Boolean = stepMain > 0 AndAlso Math.Abs(lev / stepMain - Math.Round(lev / stepMain)) < 0.000001
        Dim h As String = acad_function_net.acadnet_add_polyLine2d(seg, False, False, "", sloy, clr, 1, IIf(isMain, 0.1, 0), IIf(isMain, 0.1, 0))
        acad_function_net.acadnet_Primitive_Set_Elevation(h, lev, Nothing)
        count += 1
      Next
    Next
    If Fmain_ IsNot Nothing Then Fmain_.Lst_Comms_Add("Построено " & count & " отрезков горизонталей" & tgText)
  End Sub

  ''' <summary>
  ''' One pass of PSM_BIM_CONTUR_H: a picked building contour gets the level of its basement
  ''' floor as elevation and goes to that level's layer. False when the pick or the level is
  ''' cancelled.
  ''' </summary>
  Public Function COMM_OPERATION_ONE() As Boolean
    Dim h As String = ""
    If Not acadnet_Primitive_GetUserEnt(h, "Укажите контур сооружения", "", False, False) Then Return False
    If Not TypeOf acadnet_Primitive_GetByHandle(h, Nothing, False) Is Polyline Then Return False
    Dim lev As Double = 0
    If milevo.acad_Func.get_num_2023("Отметка низа сооружения", lev) <> HostMgd.EditorInput.PromptStatus.OK Then Return False
    acad_function_net.acadnet_Primitive_Set_Elevation(h, lev, Nothing)
    acad_function_net.acadnet_add_Layer(psm_Cmd.psm_commads.SLOY_LEVEL_VAL(lev))
    acad_function_net.acadnet_primitive_SetLayer(h, psm_Cmd.psm_commads.SLOY_LEVEL_VAL(lev))
    Return True
  End Function

  ''' <summary>
  ''' Where the contour line pl (at elevation E) meets the border PLBord, the point joins resPLine
  ''' at height E; so do the line's ends P1 and P2 when they lie on the border within tol.
  ''' </summary>
  Public Sub AddCrossPoint(ByRef resPLine As List(Of Point3d), ByVal tol As Double, ByVal pl As Polyline, ByVal PLBord As Entity, ByVal P1 As Point2d, ByVal P2 As Point2d, ByVal E As Double)
    Dim pts As New Point3dCollection
    pl.IntersectWith(PLBord, Intersect.OnBothOperands, pts, 0, 0)
    For Each p As Point3d In pts
      If acad_function_net.CanAddPnt(resPLine, New Point2d(p.X, p.Y)) Then resPLine.Add(New Point3d(p.X, p.Y, E))
    Next
    Dim bord As Curve = TryCast(PLBord, Curve)
    If bord Is Nothing Then Exit Sub
    For Each p As Point2d In {P1, P2}
      Dim p3 As New Point3d(p.X, p.Y, bord.StartPoint.Z)
      If bord.GetClosestPointTo(p3, False).DistanceTo(p3) <= tol AndAlso acad_function_net.CanAddPnt(resPLine, p) Then resPLine.Add(New Point3d(p.X, p.Y, E))
    Next
  End Sub

  ''' <summary>
  ''' The objects whose centre lies inside the contour reg (the contour itself only with
  ''' withRamka) become the block bName with a reference at pos at scale; a borehole number found
  ''' among them (layer _PSM_SKVA_NUM) is written txtH high above its circles. NewObj receives the
  ''' collected objects. The reference is returned as an image, not yet in the drawing; Nothing
  ''' when the contour holds nothing.
  ''' </summary>
  Public Function CREATE_BLOCK_FROM_RAMKA_OR_REGION(ByVal bName As String, ByVal reg As piket, ByVal idReg As ObjectId, ByVal db As Database, ByVal scale As Double, ByVal txtH As Double,
                                                    ByVal notSloy As String, ByVal pos As piket, ByVal isSkva As Boolean, ByVal withRamka As Boolean, ByRef NewObj As List(Of Entity), ByVal ClearObj As Boolean) As acad_ImageDataPrimitive
    Dim minx As Double = Double.MaxValue, miny As Double = Double.MaxValue, maxx As Double = Double.MinValue, gMaxY As Double = -1
    Dim skvaName As String = ""
    NewObj = Nothing
    get_obj_from_Region(reg, NewObj, idReg, idReg, IIf(withRamka, "", notSloy), minx, miny, maxx, skvaName, isSkva, gMaxY, withRamka, ClearObj)
    If NewObj.Count = 0 Then Return Nothing
    Dim ents As New List(Of Entity)(NewObj)
    If skvaName <> "" Then
      Dim t As New DBText
      t.TextString = skvaName
      t.Height = txtH
      t.Position = New Point3d((minx + maxx) / 2, Math.Max(gMaxY, miny) + txtH, 0)
      ents.Add(t)
    End If
    Dim img As New acad_ImageDataPrimitive
    img.Ent = milevo.acad_Func.CREATE_BLOCK_ELEMENTS(ents, bName, New Point3d(pos.x, pos.y, 0), scale)
    img.LayerName = bName
    Return img
  End Function

  ''' <summary>
  ''' A block bName of copies of ents with a reference at pos (scale, colour, and the material
  ''' mater when given), returned as an image not yet in the drawing.
  ''' </summary>
  Public Function CreateBlock_REF(ByVal bName As String, ByVal ents As List(Of Entity), ByVal mater As String, ByVal color As Integer, ByVal scale As Double, ByVal db As Database, ByVal pos As Point3d) As acad_ImageDataPrimitive
    Dim clones As New List(Of Entity)
    For Each e In ents
      If e IsNot Nothing Then clones.Add(CType(e.Clone, Entity))
    Next
    If clones.Count = 0 Then Return Nothing
    Dim br As BlockReference = milevo.acad_Func.CREATE_BLOCK_ELEMENTS(clones, bName, pos, scale)
    If br Is Nothing Then Return Nothing
    br.ColorIndex = color
    If mater <> "" Then br.Material = mater
    Dim img As New acad_ImageDataPrimitive
    img.Ent = br
    Return img
  End Function

  ''' <summary>
  ''' Turns ents into blocks, one per layer when byLayer (else one block named after the first
  ''' layer), each inserted where its objects were, in colour color and material mater; with
  ''' delOrig the original objects are erased.
  ''' </summary>
  Public Sub comm_array_block_L(ByVal delOrig As Boolean, ByVal ents As List(Of Entity), ByVal mater As String, ByVal color As Integer, ByVal byLayer As Boolean)
    If ents Is Nothing OrElse ents.Count = 0 Then Exit Sub
    Dim groups = ents.GroupBy(Function(e) If(byLayer, e.Layer, ents(0).Layer))
    For Each g In groups
      Dim img = CreateBlock_REF(g.Key, g.ToList, mater, color, 1, Nothing, Point3d.Origin)
      If img Is Nothing Then Continue For
      Dim h As String = ""
      acadnet_add_entity(img.Ent, h, g.Key)
      If delOrig Then
        For Each e In g
          acadnet_Primitive_DeleteByID(e.ObjectId, Nothing)
        Next
      End If
    Next
  End Sub

End Class
End Namespace
