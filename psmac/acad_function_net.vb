' Wraps AutoCAD .NET drawing operations for the profile program, converting its piket and Trassa
' data into AutoCAD entities and back. Most functions build in-memory entities wrapped in
' acad_ImageDataPrimitive, carrying a layer name and optional rotation data alongside the entity.
' acadnet_add_entity_to_DataBase and acadnet_Primitive_Delete_ByID are the steps that write to a
' drawing database. The instance method acad_net_getPlanPnt keeps the axis polyline in ActivePL
' between calls, so repeated lookups on the same route reuse one entity.
Imports System
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.DatabaseServices, OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Runtime.InteropServices

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global

Partial Public Class acad_function_net

    ''' <summary>
    ''' Cached axis polyline, matched to a route by comparing its handle string with trs.AXE.ID.
    ''' </summary>
    Public ActivePL As Polyline
    Public Shared gs As String = ""
    Public Shared TRG_SS As SelectionSet
    Public Shared TRG_SSP As SelectionSet
    Public Shared OldLoc As piket = Nothing

    ''' <summary>
    ''' Returns the plan X/Y at distance ox along the route axis, measured from the polyline start,
    ''' or Nothing if the axis cannot be found or the distance is off the curve.
    ''' </summary>
    Public Function acad_net_getPlanPnt(trs As Trassa, ox As Double) As piket
        Dim fl As Boolean = False
        If Me.ActivePL Is Nothing Then
            fl = True
        Else
            ' A different route, or one whose axis handle has changed, forces a fresh lookup
            ' instead of reusing the cached polyline.
            fl = Me.ActivePL.Handle.ToString <> trs.AXE.ID
        End If
        If fl Then
            Dim dbdoc As Teigha.DatabaseServices.Database
            dbdoc = psm_Cmd.psm_commads._WorkDoc.Database
            ' The handle is resolved in the current work document's database, and the result
            ' replaces the cache even when it is Nothing.
            Me.ActivePL = acadnet_Primitive_GetByHandle(trs.AXE.ID, dbdoc)

        End If

        If Me.ActivePL IsNot Nothing AndAlso TypeOf (Me.ActivePL) Is Polyline Then
            Try
                ' GetPointAtDist throws for distances outside the curve length, which ends up
                ' returning Nothing.
                Dim p = Me.ActivePL.GetPointAtDist(ox)
                Return New piket(p.X, p.Y)
            Catch ex As System.Exception
                GoTo fohg
            End Try

fohg:
            Return Nothing
        End If

        Return Nothing
    End Function

#Region "CROSS  SPLINE PLINE"
    ' Реальные пикеты условной поверхности до нулевых отметок
    Public Shared Function get_cross_point_from_level_zem(ByRef niz As piket, ByRef trs As Trassa) As arrPikets
        '*** Making Polyline
        Dim plan_ As Polyline = _
            (acadnet_createImage_polyLine2d(niz, Modeh:=False, aClosed:=False, color:=0, ky:=1)).Ent

        ' Collects every intersection of the niz outline with each ground polyline in
        ' trs.pos_zems; each temporary ground polyline is disposed right after it is tested.
        Dim l As arrPikets = New arrPikets
        For Each pk In trs.pos_zems
            For Each p In pk
                Dim hb = acadnet_createImage_polyLine2d(p, False, False, , , 1)

                Dim c = acadnet_primitive_PLCrossPL(plan_, hb.Ent)
                hb.Ent.Dispose()
                If c IsNot Nothing Then
                    For Each cp As piket In c
                        l.Add(cp)
                    Next
                End If
            Next
        Next

        ' Sorted by x over the whole list, so the checks below can treat item 0 as the leftmost
        ' point and the last item as the rightmost.
        functions.SortLineX(l, 0, l.Count - 1)

        ' Pads the start: if no crossing exists, or the first one lies right of 0, a point at x =
        ' 0 is added using the Y of niz's first vertex. This also ensures the l(l.Count - 1) read
        ' below has an item.
        If l.Count = 0 OrElse l(0).x > 0 Then l.Insert(0, New piket(0, plan_.GetPoint2dAt(0).Y))
        Dim tfl = trs.Get_Len_Full()
        ' Pads the end the same way at the full scaled length. For example, with Get_Len_Full =
        ' 120 and ms.x = 0.5, a last crossing at x = 55 gets a point appended at x = 60.
        If l(l.Count - 1).x < tfl * trs.ms.x Then
            l.Add(New piket(tfl * trs.ms.x, plan_.GetPoint2dAt(plan_.NumberOfVertices - 1).Y))
        End If
        ' *** END Reales Pnts
        plan_.Dispose()
        Return l
    End Function
#End Region

#Region "MAKE LEVEL SURFASE"
    ''' <summary>
    ''' For each alignment line index, asks add_Next_Pnt for a point set offset by dH. Indices that
    ''' return Nothing are skipped, so the result can be shorter than allingLines. Each set is built
    ''' as an in-memory polyline for the returned list and is also passed to acadnet_add_polyLine2d
    ''' on layer _PSM_TEST.
    ''' </summary>
    Public Shared Function MakePolyLine_from_Zem(ByRef trs As Trassa, ByVal dH As Double) As List(Of Polyline)
        Dim ret As New List(Of Polyline)
        If trs.allingLines Is Nothing Then
            Return ret
        End If
        For i As Integer = 0 To trs.allingLines.Count - 1
            Dim hd As piket = functions.add_Next_Pnt(i, trs.allingLines, dH)
            If hd IsNot Nothing Then
                Dim a = acadnet_createImage_polyLine2d(hd, aClosed:=False, Modeh:=False, LayerName:="_PSM_TEST")
                ret.Add(a.Ent)
                acadnet_add_polyLine2d(hd, False, False, "", "_PSM_TEST", 1, 1, 0, 0)
            End If
        Next
        Return ret
    End Function
#End Region

    ''' <summary>
    ''' Returns the block reference rotation in radians, or 0 if the handle does not resolve to a
    ''' BlockReference.
    ''' </summary>
    Public Shared Function acadnet_primitive_BlockRef_GetRotation(H As String) As Double
        Dim ent As Entity = acadnet_Primitive_GetByHandle(H, New ObjectId(), False)
        If ent IsNot Nothing AndAlso TypeOf ent Is BlockReference Then
            Return CType(ent, BlockReference).Rotation
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Builds a spline from a start point and an end point, then returns its control points as
    ''' single-precision points.
    ''' </summary>
    Public Shared Function acadnet_spline_getControlPnt(trs As Trassa, ByRef DefinePoints() As piket) As System.Drawing.PointF()
        Dim msx As Double = trs.ms.x
        ' The start X is offset by DXgnb1 and the end X is pulled back by DXgnb2, both scaled by
        ' ms.x. The start and end Y come from TrassaPiket.x and TrassaPiket.y. For example, with
        ' ms.x = 1, DXgnb1 = 5, length 100 and DXgnb2 = 10, the spline runs from x = 5 to x = 90.
        Dim pStart As New Point3d(trs.DXgnb1 * msx, trs.TrassaPiket.x, 0)
        Dim pEnd As New Point3d((trs.Get_Len_Full() - trs.DXgnb2) * msx, trs.TrassaPiket.y, 0)
        Dim pts As New Point3dCollection
        pts.Add(pStart)
        pts.Add(pEnd)
        Dim spl As New Spline(pts, 0, 0)
        ' Each fit point is inserted at an index that starts at 1 and increases, so DefinePoints
        ' keep their array order between the start and the end, and the end stays last.
        Dim idx As Integer = 1
        Dim res As List(Of System.Drawing.PointF)
        For Each pk As piket In DefinePoints
            spl.InsertFitPointAt(idx, New Point3d(pk.x, pk.y, 0))
            idx += 1
        Next
        res = New List(Of System.Drawing.PointF)
        For i As Integer = 0 To spl.NumControlPoints - 1
            Dim cp As Point3d = spl.GetControlPointAt(i)
            res.Add(New System.Drawing.PointF(CSng(cp.X), CSng(cp.Y)))
        Next
        spl.Dispose()
        pts.Dispose()
        Return res.ToArray()
    End Function

    ''' <summary>
    ''' Returns the square that bounds the arc's full circle, with its corner at (centre X - r,
    ''' centre Y + r). For example, centre (10, 5) with r = 2 gives (8, 7, 4, 4). ArcData must hold
    ''' an Arc, or the cast throws.
    ''' </summary>
    Public Shared Function GetRectArc(arcPik As piket) As System.Drawing.RectangleF
        Dim ar As Arc = CType(arcPik.ArcData, Arc)
        Dim r As Double = ar.Radius
        Return New System.Drawing.RectangleF(CSng(ar.Center.X - r), CSng(ar.Center.Y + r), CSng(2 * r), CSng(2 * r))
    End Function

    ''' <summary>
    ''' Packs the arc's start angle into X and its end angle into Y, both in radians.
    ''' </summary>
    Public Shared Function GetAnglesArc(arcPik As piket) As System.Drawing.PointF
        Dim ar As Arc = CType(arcPik.ArcData, Arc)
        Return New System.Drawing.PointF(CSng(ar.StartAngle), CSng(ar.EndAngle))
    End Function

    Public Shared Function acadnet_Primitive_Delete_ByID(id As ObjectId, ByRef db As Database) As Boolean
        Dim res As Boolean = False
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                ' Opens the object even when it sits on a locked layer. Any failure while opening
                ' or erasing leaves the result False, and the transaction is committed either way.
                Dim ent As Entity = CType(tr.GetObject(id, OpenMode.ForWrite, False, True), Entity)
                ent.UpgradeOpen()
                ent.Erase()
                res = True
            Catch ex As System.Exception
            End Try
            tr.Commit()
        End Using
        Return res
    End Function

    ''' <summary>
    ''' The layer name is only stored on the image, not on the entity. Line weight and colour are
    ''' applied to the entity directly.
    ''' </summary>
    Public Shared Function acadnet_CreateImage_Ent(e As Entity, color As Integer, Optional LayerName As String = "0", Optional LnW As LineWeight = LineWeight.ByLayer) As acad_ImageDataPrimitive
        Dim img As New acad_ImageDataPrimitive
        e.LineWeight = LnW
        _primitive_SetColor_(e, color)
        img.LayerName = LayerName
        img.Ent = e
        Return img
    End Function

    Public Shared Function acadnet_CreateImage_Ellipse(p As piket, r As Double, Optional color As Integer = 0, Optional ByRef objHndl As String = "", Optional k As Double = 1, Optional ByRef blkName As String = "", Optional LayerName As String = "0", Optional StAng As Double = 0, Optional EndAng As Double = 0, Optional LnW As LineWeight = LineWeight.ByLayer) As acad_ImageDataPrimitive
        Dim img As New acad_ImageDataPrimitive
        Dim center As New Point3d(p.x, p.y, 0)
        Dim el As Ellipse = Nothing
        Dim normal As Vector3d = Vector3d.ZAxis
        Dim major As Vector3d = r * Vector3d.YAxis
        ' The major axis of length r points along Y, and k is the ratio of minor to major, so k =
        ' 1 gives a circle of radius r.
        el = New Ellipse(center, normal, major, k, StAng, EndAng)
        el.LineWeight = LnW
        _primitive_SetColor_(el, color)
        img.LayerName = LayerName
        img.Ent = el
        Return img
    End Function

    ''' <summary>
    ''' Appends ent to the named block definition, or to model space when BlockName is empty, and
    ''' returns its new ObjectId. If the block is not found, a message box is shown and Nothing is
    ''' returned, which leaves the transaction uncommitted.
    ''' </summary>
    Public Shared Function acadnet_add_entity_to_DataBase(ByRef dbDoc As Database, ent As Entity, BlockName As String, Optional LayerName As String = "") As ObjectId
        If ent Is Nothing Then
            Return Nothing
        End If
        Dim id As ObjectId
        Using tr As Transaction = dbDoc.TransactionManager.StartTransaction()
            Dim bt As BlockTable = CType(tr.GetObject(dbDoc.BlockTableId, OpenMode.ForRead, False), BlockTable)
            Dim btr As BlockTableRecord = Nothing
            If BlockName <> "" Then
                Try
                    btr = CType(tr.GetObject(bt(BlockName), OpenMode.ForWrite, False), BlockTableRecord)
                Catch ex As System.Exception
                    psm_Msg_Box(ex.Message & vbCrLf & "Iinsert to block Name " & BlockName, MsgBoxStyle.OkOnly, "ПС Профиль")
                    Return Nothing
                End Try
            Else
                btr = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite, False), BlockTableRecord)
            End If
            id = btr.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            ' The wrapper is disposed once it is registered with the transaction, so the layer
            ' below is set through the id rather than through ent.
            ent.Dispose()
            tr.Commit()
        End Using
        If LayerName <> "" Then
            acadnet_primitive_SetLayerByID(id, LayerName, Nothing)
        End If
        Return id
    End Function

    Public Shared Function acadnet_CreateImage_Mtext(pos As piket, s As String, H As Double, rot As Integer, sloy As String, Optional color As Integer = 0, Optional min As piket = Nothing, Optional max As piket = Nothing, Optional attp As AttachmentPoint = AttachmentPoint.BaseAlign, Optional HsubText As String = "0.6", Optional db As Database = Nothing) As acad_ImageDataPrimitive
        Try
            Dim mt As New MText
            mt.Location = New Point3d(pos.x, pos.y, 0)
            ' MText format codes need a dot as the decimal separator, so a comma coming from a
            ' locale-formatted width factor is replaced.
            Dim wf As String = CStr(psm_Vars.psmSettings.txtWithFactor).Replace(",", ".")
            If db IsNot Nothing Then
                mt.SetDatabaseDefaults(db)
            End If
            ' Prefixes the text with the oblique angle (\Q) and width factor (\W) from settings,
            ' so every text made here carries them inline.
            mt.Contents = "\Q" & CStr(psm_Vars.psmSettings.txtNaklon) & ";\W" & wf & ";" & s
            mt.TextHeight = H
            ' A box is applied only when both corners are given: the width comes from the X span,
            ' and the height is set late-bound from the Y span, with failures ignored.
            If min IsNot Nothing And max IsNot Nothing Then
                mt.Width = max.x - min.x
                mt.Attachment = attp
                Try
                    CObj(mt).Height = max.y - min.y
                Catch ex As System.Exception
                End Try
            End If
            _primitive_SetColor_(mt, color)
            acadnet_Mtext_UpContecst(mt, HsubText, False)
            ' Rotation is not applied to the text here; it travels with the image as RotateMake
            ' about pos. Any exception returns Nothing.
            Return New acad_ImageDataPrimitive With {.RotateMake = rot, .BasePntRotate = pos, .Ent = mt, .LayerName = sloy}
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function acadnet_createImage_polyLine2d(c As piket, Optional aClosed As Boolean = False, Optional modeH As Boolean = False, Optional LayerName As String = "0", Optional color As Integer = 0, Optional ky As Double = 1, Optional Lw As LineWeight = LineWeight.ByLayer, Optional WVertex1 As Double = 0, Optional WVertex2 As Double = 0, Optional NumSigm As Integer = -1) As acad_ImageDataPrimitive
        Dim img As New acad_ImageDataPrimitive
        ' Points come from acadnet_FillCoord_piket. If it returns Nothing, no image is created.
        Dim coords As arrPikets = acadnet_FillCoord_piket(c, modeH)
        If coords Is Nothing Then
            Return Nothing
        End If
        Dim pl As New Polyline
        Dim i As Integer
        Dim pt As Point2d
        ' Walks the coordinates backwards and always inserts at index 0, so the final vertex order
        ' matches coords. For example, three points are inserted as 2, then 1, then 0.
        For i = coords.Count - 1 To 0 Step -1
            pt = New Point2d(coords(i).x, coords(i).y * ky)
            ' With NumSigm = -1, every vertex gets WVertex1/WVertex2. Otherwise only the vertex at
            ' index NumSigm does, and all others get zero width.
            If NumSigm = -1 Then
                pl.AddVertexAt(0, pt, 0, WVertex1, WVertex2)
            ElseIf i = NumSigm Then
                pl.AddVertexAt(0, pt, 0, WVertex1, WVertex2)
            Else
                pl.AddVertexAt(0, pt, 0, 0, 0)
            End If
        Next
        pl.LineWeight = Lw
        pl.Closed = aClosed
        _primitive_SetColor_(pl, color)
        img.Ent = pl
        img.LayerName = LayerName
        Return img
    End Function

    ''' <summary>
    ''' Bulge equals tan of a quarter of the included angle. A bulge of 1 gives a semicircle, and
    ''' -tan(π/6) gives a 120° clockwise arc. Because every vertex is inserted at index 0, the final
    ''' order is the reverse of the calls here: bottom, then top (the 120° arc), then bottom again
    ''' (the semicircle).
    ''' </summary>
    Public Shared Function acadnet_Create_Image_2DPoly_Round(c As piket, R1 As Double, R2 As Double, SLOY As String, col As Integer) As acad_ImageDataPrimitive
        Dim img As New acad_ImageDataPrimitive
        Dim pl As New Polyline
        Dim bulge As Double = Math.Tan(Math.PI / 4)
        pl.AddVertexAt(0, New Point2d(c.x, c.y - R1), bulge, 0, 0)
        pl.AddVertexAt(0, New Point2d(c.x, c.y + R1), bulge, 0, 0)
        Dim bulge2 As Double = Math.Tan(Math.PI / 6)
        pl.AddVertexAt(0, New Point2d(c.x, c.y - R1), -bulge2, 0, 0)
        _primitive_SetColor_(pl, col)
        img.Ent = pl
        img.LayerName = SLOY
        Return img
    End Function
End Class
