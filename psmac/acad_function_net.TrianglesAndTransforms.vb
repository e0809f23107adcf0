' Draws and edits entities in the active document's database: triangle polylines built from lists
' of piket points, axis-aligned rectangles, copies, rotations, scaling, offset curves and a
' displacement. Each editing routine locks the document, opens its entity inside its own
' transaction and commits that transaction before returning, so calls can follow one another with
' no objects left open between them. The triangle routines take their layer names, colours and the
' two triangle lists from psm_Vars, and clearing can end with a triangle reload through
' psm_commads. Entities are found either by ObjectId or by a hexadecimal handle string, and
' extended data is written or read by application name to tag or classify them.
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.LineWeight
Imports Autodesk.AutoCAD.BoundaryRepresentation
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.VisualBasic.ControlChars

Imports obmevel.psm_atm.psm_function
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_function_string
Imports obmevel.psm_knl.psm_Math
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Selection
Imports obmevel.psm_knl.ps_func_4_math
Imports obmevel.psm_knl.ps_func_geometry
Imports obmevel.psm_knl.ps_func_sys
Imports obmevel.psm_knl.psm_Kernel
Imports psm_ac.milania.psm_document
Imports psm_ac.psm_Cmd
Imports obmevel.psm_knl.tc_func_lib

Imports System.Linq.Enumerable
Imports System.Math
Imports Autodesk.AutoCAD.Colors

Partial Public Class acad_function_net

    ''' <summary>
    ''' Draws each triangle in trgs as a closed 2D polyline and then tags the triangles with
    ''' extended data. Red triangles go on the "_PSM_RED_TREANG" layer with the configured red
    ''' colour, and the others go on the settings layer with colour index 6. The layer is added
    ''' before drawing so that the polylines have a layer to go on; goToBack is not read here.
    ''' </summary>
    Public Shared Sub acadnet_add_Treangles(ByRef trgs As List(Of piket), ByVal flRed As Boolean, Optional ByVal goToBack As Boolean = False)
        ' IIf evaluates both of its branches, so the settings layer name is read even when flRed
        ' is True.
        Dim layerName As Object = IIf(flRed, "_PSM_RED_TREANG", psm_Vars.psmSettings.wsTreangles)
        acadnet_add_Layer(CStr(layerName))
        Dim trgColor As Integer = CInt(IIf(flRed, psm_Vars.psmSettings.RED_TREANG_COLOR, 6))
        Dim ids As New List(Of ObjectId)
        acadnet_add_polyLine2d_multi(trgs, True, False, "", ids, CStr(layerName), trgColor, 1.0, 0.0, 0.0)
        ' The same flRed flag is passed on, so the extended data step also knows which kind of
        ' triangles was drawn.
        acadnet_primitive_write_Xdata_multi(trgs, flRed)
    End Sub

    ''' <summary>
    ''' Deletes the drawn triangles from the red list or from the main list, and skips any triangle
    ''' marked ManualAdd. A triangle is deleted when its DrawColor equals FlagColor, or with any
    ''' colour when FlagColor is -1. For example, FlagColor 3 removes only the colour-3 triangles,
    ''' and -1 removes every triangle that was not added by hand. The triangle is looked up by its
    ''' ID_trg handle.
    ''' </summary>
    Public Shared Sub acadnet_Treangs_Clear(ByVal FlagColor As Integer, ByVal ForRed As Boolean, ByVal With_Reload As Boolean)
        Dim cntDel As Integer = 0
        ' trgList is typed Object, so Count and Item are late-bound and are resolved at run time.
        Dim trgList As Object = IIf(ForRed, psm_Vars.RedTreangles, psm_Vars.Treangles)
        For i As Integer = 0 To trgList.Count - 1
            Dim trg As piket = trgList.Item(i)
            If Not trg.ManualAdd Then
                Dim hTrg As String = trg.ID_trg
                If trg.DrawColor = FlagColor Then
                    If acadnet_Primitive_Delete(hTrg) Then
                        cntDel += 1
                    End If
                ElseIf FlagColor = -1 Then
                    If acadnet_Primitive_Delete(hTrg) Then
                        cntDel += 1
                    End If
                End If
            End If
        Next
        ' This step runs after the loop, so the index clear and the reload both see the drawing
        ' with all the deletions already made.
        If With_Reload Then
            obmevel.psm_knl.psm_User.functions.index_Clear_Treangs_LocalSpace(0)
            psm_commads.COMM_RELOAD_TREANGS()
        End If
    End Sub

    ''' <summary>
    ''' Disposes the selection set if one is given. Any exception from Dispose is swallowed, so
    ''' callers can use this on cleanup paths without their own guard.
    ''' </summary>
    Public Shared Sub SelSet_Dispose(ByVal ss As SelectionSet)
        If ss IsNot Nothing Then
            Try
                CObj(ss).Dispose()
            Catch ex As System.Exception
            End Try
        End If
    End Sub

    Public Shared Sub acadnet_Primitive_SetVisible(ByVal ID As ObjectId, ByVal value As Boolean)
    End Sub

    ''' <summary>
    ''' Builds a rectangle centred horizontally on pos, with its bottom edge at pos.y. For example,
    ''' pos (10,5) and Size (4,2) give the corners (8,5), (12,5), (12,7) and (8,7). The polyline
    ''' goes on layer "0" unless Sloy is given.
    ''' </summary>
    Public Shared Function acadnet_add_RectByCenterX(ByVal pos As piket, ByVal color As Integer, ByVal Size As piket, Optional ByVal blkname As String = "", Optional ByVal Sloy As String = "0") As String
        Dim rect As New piket(pos.x - Size.x / 2, pos.y, Nothing, Nothing, Nothing, Nothing, "", False)
        rect.Add(New piket(pos.x + Size.x / 2, pos.y, Nothing, Nothing, Nothing, Nothing, "", False))
        rect.Add(New piket(pos.x + Size.x / 2, pos.y + Size.y, Nothing, Nothing, Nothing, Nothing, "", False))
        rect.Add(New piket(pos.x - Size.x / 2, pos.y + Size.y, Nothing, Nothing, Nothing, Nothing, "", False))
        Return acadnet_add_polyLine2d(rect, True, False, blkname, Sloy, color, 1.0, 0.0, 0.0)
    End Function

    ''' <summary>
    ''' Builds a rectangle centred on pos in both axes, starting at the lower-left corner and going
    ''' clockwise. For example, pos (10,5) and Size (4,2) give the corners (8,4), (8,6), (12,6) and
    ''' (12,4).
    ''' </summary>
    Public Shared Function acadnet_add_RectByCenterXY(ByVal pos As piket, ByVal color As Integer, ByVal Size As piket, ByVal blkname As String, ByVal Sloy As String) As String
        Dim rect As New piket(pos.x - Size.x / 2, pos.y - Size.y / 2, Nothing, Nothing, Nothing, Nothing, "", False)
        rect.Add(New piket(pos.x - Size.x / 2, pos.y + Size.y / 2, Nothing, Nothing, Nothing, Nothing, "", False))
        rect.Add(New piket(pos.x + Size.x / 2, pos.y + Size.y / 2, Nothing, Nothing, Nothing, Nothing, "", False))
        rect.Add(New piket(pos.x + Size.x / 2, pos.y - Size.y / 2, Nothing, Nothing, Nothing, Nothing, "", False))
        Return acadnet_add_polyLine2d(rect, True, False, blkname, Sloy, color, 1.0, 0.0, 0.0)
    End Function

    ''' <summary>
    ''' Here pos is the lower-left corner rather than a centre. For example, pos (10,5) and Size
    ''' (4,2) give the corners (10,5), (10,7), (14,7) and (14,5).
    ''' </summary>
    Public Shared Function acadnet_add_RectByCenter_LB(ByVal pos As piket, ByVal color As Integer, ByVal Size As piket, ByVal blkname As String, ByVal Sloy As String) As String
        Dim rect As New piket(pos.x, pos.y, Nothing, Nothing, Nothing, Nothing, "", False)
        rect.Add(New piket(pos.x, pos.y + Size.y, Nothing, Nothing, Nothing, Nothing, "", False))
        rect.Add(New piket(pos.x + Size.x, pos.y + Size.y, Nothing, Nothing, Nothing, Nothing, "", False))
        rect.Add(New piket(pos.x + Size.x, pos.y, Nothing, Nothing, Nothing, Nothing, "", False))
        Return acadnet_add_polyLine2d(rect, True, False, blkname, Sloy, color, 1.0, 0.0, 0.0)
    End Function

    ''' <summary>
    ''' Tags the entity whose handle is Hobj with two extended data items: the application name
    ''' "ПР.КОНТУР" and the ID of the route's AXE. This links the contour to that axis.
    ''' </summary>
    Public Shared Sub acadnet_KonturObjTC_SetXdata(ByVal trs As Trassa, ByRef Hobj As String)
        Try
            Dim codes As Integer() = {XD_APP, XD_STR}
            Dim vals As Object() = {"ПР.КОНТУР", trs.AXE.ID}
            acadnet_primitive_write_Xdata(Hobj, codes, vals, True)
            ' Reached only when writing did not throw; failures are shown in a message box.
            psm_Vars.MsgStart = True
        Catch ex As System.Exception
            psm_Msg_Box("err = " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub

    ''' <summary>
    ''' Runs extended data lookups under several application names, all into one shared string. It
    ''' returns True when that string is non-blank after all the lookups. Only the "ПР.СЕТЬ" lookup
    ''' passes a flag, and retCode is set to 1 only when that flag comes back True; in every other
    ''' case retCode keeps the caller's value. Any exception makes the result False.
    ''' </summary>
    Public Shared Function acadnet_Primitive_IsAnyObjAsPolyLine(ByVal id As ObjectId, ByRef retCode As Integer) As Boolean
        Try
            Dim xdStr As String = ""
            COMM_SERVICE_GET_XDATA("ИМЕЮЩ. СЕТЬ", id, xdStr, False, 1)
            COMM_SERVICE_GET_XDATA("ПОВ. ОБ.", id, xdStr, False, 1)
            COMM_SERVICE_GET_XDATA("ПР.ФУТЛЯР", id, xdStr, False, 1)
            COMM_SERVICE_GET_XDATA("ЭЛ.ПОВ.", id, xdStr, False, 1)
            COMM_SERVICE_GET_XDATA("ЭЛ.ПОВ.ПЛ.", id, xdStr, False, 1)
            COMM_SERVICE_GET_XDATA("ПР. СЕТЬ ДЛЯ ПОС", id, xdStr, False, 1)
            Dim isNet As Boolean = False
            COMM_SERVICE_GET_XDATA("ПР.СЕТЬ", id, xdStr, isNet, 1)
            If isNet Then
                retCode = 1
            End If
            Return Trim(xdStr) <> ""
        Catch ex As System.Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clones the entity with entID and appends the clone to model space, whichever space the
    ''' source is in. On success, codeErr is 0 and the new ObjectId is returned. On an exception,
    ''' codeErr is 1 and the default ObjectId is returned.
    ''' </summary>
    Public Shared Function acadnet_add_copy(ByVal entID As ObjectId, ByRef codeErr As Integer) As ObjectId
        Dim resId As ObjectId = Nothing
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    ' Clone makes an in-memory copy that is not in any database yet, so it has to
                    ' be appended and registered with AddNewlyCreatedDBObject before the commit.
                    Dim entCopy As Entity = CType(CType(tr.GetObject(entID, OpenMode.ForRead), Entity).Clone(), Entity)
                    Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                    Dim newId As ObjectId = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(entCopy)
                    tr.AddNewlyCreatedDBObject(entCopy, True)
                    tr.Commit()
                    codeErr = 0
                    resId = newId
                Catch ex As System.Exception
                    ' Committing in the catch as well ends the transaction the same way on both
                    ' paths, and keeps whatever was done before the exception.
                    tr.Commit()
                    codeErr = 1
                End Try
            End Using
        End Using
        Return resId
    End Function

    ''' <summary>
    ''' Works like acadnet_add_copy, but clones an entity object the caller already holds and shows
    ''' any failure in a message box.
    ''' </summary>
    Public Shared Function acadnet_add_copy_ByEnt(ByVal ent As Entity, ByRef codeErr As Integer) As ObjectId
        Dim resId As ObjectId = Nothing
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim entCopy As Entity = CType(ent.Clone(), Entity)
                    Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                    Dim newId As ObjectId = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(entCopy)
                    tr.AddNewlyCreatedDBObject(entCopy, True)
                    codeErr = 0
                    tr.Commit()
                    ' The clone is disposed only after the commit, once the database holds the new
                    ' entity.
                    entCopy.Dispose()
                    resId = newId
                Catch ex As System.Exception
                    tr.Commit()
                    codeErr = 1
                    psm_Msg_Box("err = " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            End Using
        End Using
        Return resId
    End Function

    ''' <summary>
    ''' Rotates the entity with the hex handle H by ang_Gradus degrees about the Z axis. The centre
    ''' is basePnt, or the entity's centre from acadnet_primitive_GetCentr when basePnt is Nothing.
    ''' A zero angle returns at once, without locking the document. For example, 90 degrees becomes
    ''' π/2 ≈ 1.5708 radians. Errors are swallowed, and the transaction is still committed.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_Rotate(ByVal H As String, ByVal ang_Gradus As Double, Optional ByVal basePnt As piket = Nothing)
        If ang_Gradus <> 0 Then
            Dim basePt As Object = IIf(basePnt Is Nothing, acadnet_primitive_GetCentr(H), basePnt)
            Dim angRad As Double = ang_Gradus * PI / 180
            Dim doc As Document = acadnet_document_Get()
            Dim db As Database = doc.Database
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        ' The handle is parsed as base 16, so "1A3" becomes 419. Text that is not
                        ' hex throws, and the catch below absorbs the exception.
                        Dim hVal As Long = Convert.ToInt64(H, 16)
                        Dim hnd As New Handle(hVal)
                        Dim objId As ObjectId = db.GetObjectId(False, hnd, 0)
                        ' The entity is opened with openErased set to True, so an erased entity is
                        ' opened too.
                        Dim ent As Entity = CType(tr.GetObject(objId, OpenMode.ForWrite, False, True), Entity)
                        Dim axis As Vector3d = Vector3d.ZAxis
                        ' Only x and y of the base point are used, so the rotation centre always
                        ' lies at Z 0. basePt is typed Object, so .x and .y are late-bound and
                        ' work for both sources of the point.
                        Dim center As New Point3d(CDbl(basePt.x), CDbl(basePt.y), 0)
                        Dim mat As Matrix3d = Matrix3d.Rotation(angRad, axis, center)
                        ent.UpgradeOpen()
                        ent.TransformBy(mat)
                    Catch ex As System.Exception
                    End Try
                    tr.Commit()
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Same as acadnet_Primitive_Rotate, but it rotates about the caller's V_Axis through a centre
    ''' at Z 0, and it has no zero-angle shortcut.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_Rotate_3D(ByVal H As String, ByVal ang_gradus As Double, ByVal V_Axis As Vector3d, Optional ByVal basePnt As piket = Nothing)
        Dim basePt As Object = IIf(basePnt Is Nothing, acadnet_primitive_GetCentr(H), basePnt)
        Dim angRad As Double = ang_gradus * PI / 180
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using docLock As DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim hVal As Long = Convert.ToInt64(H, 16)
                    Dim hnd As New Handle(hVal)
                    Dim objId As ObjectId = db.GetObjectId(False, hnd, 0)
                    Dim ent As Entity = CType(tr.GetObject(objId, OpenMode.ForWrite, False, True), Entity)
                    Dim center As New Point3d(CDbl(basePt.x), CDbl(basePt.y), 0)
                    Dim mat As Matrix3d = Matrix3d.Rotation(angRad, V_Axis, center)
                    ent.UpgradeOpen()
                    ent.TransformBy(mat)
                Catch ex As System.Exception
                End Try
                tr.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Scales the entity uniformly by valscale about (pik.x, pik.y, 0). For example, a factor of 2
    ''' about the origin moves (3,4) to (6,8). When db is Nothing, it uses the active document under
    ''' a lock; otherwise it uses the given database. Errors are swallowed in both branches.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_ScaleByID(ByRef ID As ObjectId, ByVal valscale As Double, ByVal db As Database, ByVal pik As piket)
        If db Is Nothing Then
            Dim doc As Document = acadnet_document_Get()
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                    Try
                        Dim ent As Entity = CType(tr.GetObject(ID, OpenMode.ForWrite, False, True), Entity)
                        ent.UpgradeOpen()
                        Dim basePt As New Point3d(pik.x, pik.y, 0)
                        Dim mat As Matrix3d = Matrix3d.Scaling(valscale, basePt)
                        ent.TransformBy(mat)
                    Catch ex As System.Exception
                    End Try
                    tr.Commit()
                    ' Returning inside the Using blocks still disposes the transaction and the
                    ' lock, and it keeps the code from falling through to the second branch.
                    Return
                End Using
            End Using
        End If
        ' This branch takes no document lock, so any locking is left to the caller.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim ent As Entity = CType(tr.GetObject(ID, OpenMode.ForWrite, False, True), Entity)
                ent.UpgradeOpen()
                Dim basePt As New Point3d(pik.x, pik.y, 0)
                Dim mat As Matrix3d = Matrix3d.Scaling(valscale, basePt)
                ent.TransformBy(mat)
            Catch ex As System.Exception
            End Try
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Offsets the curve idpl by the distance offx and appends each resulting curve to the same
    ''' block record as the source. idout ends up holding the ObjectId of the last curve appended,
    ''' and it keeps the caller's value if none is appended. Offset errors are shown in a message
    ''' box, and the transaction is committed either way.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_OffSet_01(ByVal idpl As ObjectId, ByVal pside As Point3d, ByVal offx As Double, ByRef idout As ObjectId)
        Dim doc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim crv As Curve
        Dim btr As BlockTableRecord
        Dim offCurves As DBObjectCollection
        Using doc.LockDocument()
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                crv = CType(tr.GetObject(idpl, OpenMode.ForRead), Curve)
                If crv IsNot Nothing Then
                    btr = CType(tr.GetObject(crv.BlockId, OpenMode.ForWrite), BlockTableRecord)
                    If btr IsNot Nothing Then
                        Try
                            offCurves = crv.GetOffsetCurves(offx)
                            For Each dbo As DBObject In offCurves
                                Dim offCurve As Curve = CType(dbo, Curve)
                                If offCurve IsNot Nothing Then
                                    idout = btr.AppendEntity(offCurve)
                                    tr.AddNewlyCreatedDBObject(offCurve, True)
                                End If
                            Next
                        Catch ex As System.Exception
                            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                        End Try
                    End If
                End If
                tr.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns True when p lies to the right of pCurv's direction of travel, as seen along the
    ''' normal. For a curve along +X with normal Z, Z×X is +Y; a point at (0,-1) gives
    ''' (0,-1,0)·(0,1,0) = -1, so the result is True. A planar curve uses its own plane's normal,
    ''' and p is first projected onto that plane along vdir. A point lying exactly on the curve
    ''' gives a zero vector, so the result is False.
    ''' </summary>
    Public Shared Function IsRightDirection(ByVal pCurv As Curve, ByVal p As Point3d, ByVal vdir As Vector3d) As Boolean
        Dim normal As Vector3d = Vector3d.ZAxis
        Dim pClosest As Point3d
        Dim vToPnt, vDeriv As Vector3d
        If pCurv.IsPlanar Then
            Dim pln As Plane = pCurv.GetPlane()
            normal = pln.Normal
            p = p.Project(pln, vdir)
        End If
        ' Passing True lets the closest point fall on the curve's extension.
        pClosest = pCurv.GetClosestPointTo(p, True)
        vToPnt = p - pClosest
        vDeriv = pCurv.GetFirstDerivative(pClosest)
        Return normal.CrossProduct(vDeriv).DotProduct(vToPnt) < 0
    End Function

    ''' <summary>
    ''' Moves the entity with ID by H in both X and Y. For example, H = 5 moves (1,1) to (6,6).
    ''' blkName and withDelObj are not read here.
    ''' </summary>
    Public Shared Function acadnet_Primitive_OffSet(ByVal ID As ObjectId, ByVal H As Double, ByVal blkName As String, ByVal withDelObj As Boolean) As ObjectId
        Dim resId As ObjectId = Nothing
        Dim db As Database = acadnet_document_GetDatabase()
        Using acadnet_document_Get().LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim ent As Entity = CType(tr.GetObject(ID, OpenMode.ForWrite, False, True), Entity)
                    Dim mat As Matrix3d = Matrix3d.Displacement(New Vector3d(H, H, 0))
                    ent.UpgradeOpen()
                    ent.TransformBy(mat)
                    tr.Commit()
                Catch ex As System.Exception
                    ' The transaction is committed here too, so the exception path ends the
                    ' transaction the same way as success.
                    tr.Commit()
                End Try
            End Using
        End Using
        Return resId
    End Function

End Class
