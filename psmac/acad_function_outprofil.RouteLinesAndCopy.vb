Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel

Partial Public Class acad_function_outprofil

    ''' <summary>
    ''' Profile point of the route axis point p: x scaled by the active route's horizontal scale,
    ''' y the height H1 of p shifted by dy.
    ''' </summary>
    Shared Function psm_mPiket(ByVal p As piket, ByVal dy As Double) As piket
        Return New piket(p.x * psm_Vars.ActiveTrassa.ms.x, p.H1.H + dy)
    End Function

    ''' <summary>
    ''' Bottom (0), top (1) and axis (2) lines of the whole pipe in the profile: the ends of every
    ''' segment axis shifted down and up by that segment's radius.
    ''' </summary>
    Shared Function Generte_pikets_magistral_line(ByVal trs As Trassa) As piket()
        Dim lines(2) As piket
        For Each trb As Communic In trs.Trubs
            Dim r As Double = trb.GetProjectDia(False) / 2000
            For Each p As piket In {trb.AXE, trb.AXE.base}
                Dim dys() As Double = {-r, r, 0}
                For k = 0 To 2
                    If lines(k) Is Nothing Then lines(k) = psm_mPiket(p, dys(k)) Else lines(k).Add(psm_mPiket(p, dys(k)))
                Next
            Next
        Next
        Return lines
    End Function

    ''' <summary>
    ''' The pipe lines of the active route; without a list to collect them they go straight into
    ''' the active drawing.
    ''' </summary>
    Public Shared Sub COMM_DRAW_TRASSA(ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive))
        Dim imgs As New List(Of acad_function_net.acad_ImageDataPrimitive)
        COMM_DRAW_MAGISTRAL_LINE(psm_Vars.ActiveTrassa, imgs)
        If ents IsNot Nothing Then
            ents.AddRange(imgs)
        Else
            Dim ext As piket = Nothing
            psm_out.Append_images(imgs, acad_function_net.acadnet_document_GetDatabase(), 1, ext, New ObjectIdCollection, False, False)
        End If
    End Sub

    ''' <summary>
    ''' A multileader image pointing at pnt with text txt at (pnt.x + dx, pnt.y + dy): txtH is the
    ''' text height, arrSize the arrow size, dogleg turns the landing on, and every point of
    ''' addPnts gets a leader line of its own. arrowType "_NONE" draws no arrowheads.
    ''' </summary>
    Public Shared Function acadnet_CreateImage_MLeader(ByVal txt As String, ByVal pnt As piket, ByVal sloy As String, ByVal txtH As Double, ByVal arrSize As Double,
                                                       ByVal dx As Double, ByVal dy As Double, ByVal dogleg As Boolean, ByVal addPnts As List(Of piket), ByVal arrowType As String) As acad_function_net.acad_ImageDataPrimitive
        Dim ml As MLeader = Nothing
        milevo.acad_Func.acadnet_add_MLeader(txt, New Teigha.Geometry.Point3d(pnt.x, pnt.y, 0), New Teigha.Geometry.Point3d(pnt.x + dx, pnt.y + dy, 0), ml, Nothing, "")
        If ml Is Nothing Then Return Nothing
        Dim mt As MText = ml.MText
        mt.TextHeight = txtH
        ml.MText = mt
        ml.ArrowSize = arrSize
        ml.EnableDogleg = dogleg
        If addPnts IsNot Nothing Then
            For Each p In addPnts
                ml.AddLeaderLine(New Teigha.Geometry.Point3d(p.x, p.y, 0))
            Next
        End If
        Dim img As New acad_function_net.acad_ImageDataPrimitive
        img.Ent = ml
        img.LayerName = sloy
        img.typeArrow_MLeader = arrowType
        Return img
    End Function

    ''' <summary>
    ''' True when the start of trb's plan segment (its end with right) lies within 0.1 m of an end
    ''' of the crossing peres, the test psm_User.functions.psm_IsConnect makes over all crossings;
    ''' with OnlyTypeTrs the crossing must belong to a network of trs's type.
    ''' </summary>
    Public Shared Function acad_psm_IsConnect_ByPeresItem(ByVal trs As Trassa, ByVal trb As Communic, ByVal peres As Communic,
                                                          ByVal right As Boolean, ByVal OnlyTypeTrs As Boolean) As Boolean
        If peres Is Nothing OrElse peres.MyTrassa Is Nothing OrElse peres.AXE.PlanSegment Is Nothing Then Return False
        If OnlyTypeTrs AndAlso peres.MyTrassa.TypeComm <> trs.TypeComm Then Return False
        Dim pkp As piket = peres.AXE.PlanSegment
        Dim p As piket = If(right, trb.AXE.PlanSegment.base, trb.AXE.PlanSegment)
        Return p.Pnt_Dopusk_2D(pkp, 0.1, False) OrElse p.Pnt_Dopusk_2D(pkp.base, 0.1, False)
    End Function

    ''' <summary>
    ''' A level mark of the section at pos: a tick line with the level name above it, followed by
    ''' the level pos.y in metres when WithValue.
    ''' </summary>
    Shared Sub vPiket(ByVal txt As String, ByVal pos As piket, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), ByVal WithValue As Boolean)
        Dim h As Double = 2.5 * psm_Vars.psmSettings.OUT_SCALE
        If WithValue Then txt &= " " & Format(pos.y / 1000, "0.000")
        ents.Add(psm_out.acadnet_CreateImage_line(pos, New piket(pos.x + h * txt.Length, pos.y), 0, LineWeight.ByLayer, "PSM_SECHENIE_OTMETKA"))
        ents.Add(psm_out.acadnet_CreateImage_Text(pos, txt, h, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom, 0, "PSM_SECHENIE_OTMETKA", True, True))
    End Sub

    ''' <summary>
    ''' Lowest conventional horizon of the routes of a profile group; it keeps the lowest value of
    ''' every earlier call too.
    ''' </summary>
    Shared minUG_inGrp As Double = Double.MaxValue

    ''' <summary>
    ''' The wells of every segment of trs in the profile, the last segment's right well too.
    ''' </summary>
    Public Shared Sub COMM_DRAW_ACAD_COLODS(ByVal trs As Trassa, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive))
        For i = 0 To trs.Trubs.Count - 1
            psm_out.ACAD_DRAW_COLODEC(trs, trs.Trubs(i), ents, i = trs.Trubs.Count - 1)
        Next
    End Sub

    ''' <summary>
    ''' The drilled pipe of a GNB route, which COMM_DRAW_MAGISTRAL_LINE leaves out: its bottom, top
    ''' and axis lines through the segment ends. Other routes draw nothing here.
    ''' </summary>
    Public Shared Sub COMM_DRAW_MAGISTRAL_GNB_SOLUTION(ByVal trs As Trassa, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive))
        If Not trs.IsGNB OrElse trs.Trubs.Count = 0 Then Exit Sub
        Dim lines() As piket = Generte_pikets_magistral_line(trs)
        Dim layers() As String = {"_PSM_GNB_TRUBA_NIZ", "_PSM_GNB_TRUBA_VERH", "_PSM_GNB_TRUBA_AXIS"}
        For k = 0 To 2
            ents.Add(acad_function_net.acadnet_createImage_polyLine2d(lines(k), False, False, layers(k), trs.color, 1))
        Next
    End Sub

    ''' <summary>
    ''' Each crossing of the active route gets as pH1H2 the height zone of the route's segment at the
    ''' crossing position, which the profile's clearance dimensions read.
    ''' </summary>
    Public Shared Sub COMM_PERES_SET_XONE_WITH_CROSS_POSITION()
        Dim trs As Trassa = psm_Vars.ActiveTrassa
        For Each peres As Communic In trs.Pereses
            Dim pp As Double = peres.ProfPos.x
            For Each trb As Communic In trs.Trubs
                If pp / trs.ms.x >= trb.AXE.x AndAlso pp / trs.ms.x <= trb.AXE.base.x Then
                    Dim z As piket = psm_User.functions.GetZone_(trb, False, psm_Vars.psmSettings.Oforml_ControlMode, pp)
                    If z IsNot Nothing Then peres.pH1H2 = New piket(0, 0, New descrH(z.H1.H, "не определен"), New descrH(z.H2.H, "не определен"))
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies everything in the model space of doc into a side database (ProfilBuffer) and closes
    ''' doc without saving.
    ''' </summary>
    Shared Sub ACAD_COPY_OBJ_AND_CLOSE(ByVal doc As HostMgd.ApplicationServices.Document)
        Dim db As Database = doc.Database
        Dim ids As ObjectIdCollection = ModelSpaceIds(db)
        ProfilBuffer = New Database(True, True)
        db.WblockCloneObjects(ids, SymbolUtilityServices.GetBlockModelSpaceId(ProfilBuffer), New IdMapping, DuplicateRecordCloning.Replace, False)
        doc.CloseAndDiscard()
    End Sub
    Shared ProfilBuffer As Database

    Private Shared Function ModelSpaceIds(ByVal db As Database) As ObjectIdCollection
        Dim ids As New ObjectIdCollection
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For Each id As ObjectId In CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
                ids.Add(id)
            Next
            tr.Commit()
        End Using
        Return ids
    End Function

    ''' <summary>
    ''' Inserts the objects ACAD_COPY_OBJ_AND_CLOSE kept into the model space of doc, moved dx to the
    ''' right.
    ''' </summary>
    Shared Sub ACAD_PASTE_OBJ_WORK(ByVal doc As HostMgd.ApplicationServices.Document, ByVal dx As Double)
        If ProfilBuffer Is Nothing Then Exit Sub
        Dim ids As ObjectIdCollection = ModelSpaceIds(ProfilBuffer)
        Dim map As New IdMapping
        Using doc.LockDocument()
            ProfilBuffer.WblockCloneObjects(ids, SymbolUtilityServices.GetBlockModelSpaceId(doc.Database), map, DuplicateRecordCloning.Replace, False)
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                For Each id As ObjectId In ids
                    Dim ent As Entity = tr.GetObject(map(id).Value, OpenMode.ForWrite)
                    ent.TransformBy(Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(dx, 0, 0)))
                Next
                tr.Commit()
            End Using
        End Using
        ProfilBuffer.Dispose()
        ProfilBuffer = Nothing
    End Sub

    ''' <summary>
    ''' Prints the profiles of one group of routes (the panel's group print); with ReCalc the routes
    ''' that pass the profile check first give the whole group their lowest conventional horizon.
    ''' </summary>
    Public Sub COMM_PROFIL_GROUP_PRINT(ByVal grpTrs As Trasses, ByVal ReCalc As Boolean, ByVal AsLine As Boolean)
        If ReCalc Then
            Dim ugs As List(Of Double) = COMM_LOAD_UG_GROUPE_TRASSA(grpTrs)
            If ugs.Count > 0 AndAlso Not COMM_SVERKA_UG(ugs, grpTrs(0).NameGroupe) Then COMM_SETUP_TO_GRP(grpTrs)
        End If
        COMM_PROFIL_OUT_LOCAL_GROUPE(grpTrs, AsLine)
    End Sub

End Class
