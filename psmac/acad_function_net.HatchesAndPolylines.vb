' Adds circles, hatches and lightweight polylines to the active drawing, and finds or creates
' multileader styles. Most adders lock the document, start a transaction, and pick a target block
' record: the block named by the caller, or model space when the name is empty. They then append
' the new entity, register it with the transaction and commit. The hatch wrappers send their
' boundary ids through acadnet_add_Hath_LoopsObj inside a bounded retry loop. The polyline adders
' first turn a chain of piket points into a flat list with acadnet_FillCoord_piket, and they
' return either an ObjectId or the entity's handle string.
Imports obmevel.psm_knl.psm_dialog_system
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports Teigha.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class acad_function_net

    ''' <summary>
    ''' Places a circle of radius r at c.x, c.y with Z set to 0 and a normal along +Z, in the named
    ''' block or in model space. It returns the new id, or a null ObjectId on failure.
    ''' </summary>
    Shared Function acadnet_add_Circle(c As piket, r As Double, BName As String) As ObjectId
        Dim centerPoint As Point3d = New Point3d(c.x, c.y, 0), normal As Vector3d = New Vector3d(0, 0, 1)
        Dim myCircle As Circle = New Circle(centerPoint, normal, r)
        Dim id As ObjectId = New ObjectId
        Dim db As Database = acadnet_document_GetDatabase()
        Using doc As DocumentLock = acadnet_document_Get().LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                    Dim acBlkTblRec As BlockTableRecord = Nothing

                    If (BName <> "") Then
                        Try
                            ' A missing block name throws here and only shows a message, so
                            ' acBlkTblRec stays Nothing and the AppendEntity call below throws
                            ' into the outer Catch.
                            acBlkTblRec = tr.GetObject(acBlkTbl(BName), OpenMode.ForWrite)
                        Catch ex As System.Exception
                            obmevel.psm_knl.psm_function_system.psm_Msg_Box(ex.Message + vbCrLf + "Iinsert to block Name " + BName, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                    Else
                        acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    End If
                    ' The circle must be appended to the owner before AddNewlyCreatedDBObject, so
                    ' the transaction takes over a database-resident object.
                    id = acBlkTblRec.AppendEntity(myCircle)
                    tr.AddNewlyCreatedDBObject(myCircle, True)
                    tr.Commit()
                    myCircle.Dispose()
                Catch ex As System.Exception
                    ' The failure path still commits whatever was opened, then disposes the circle
                    ' only when it never got an id, which means it was never added to the
                    ' database.
                    tr.Commit()
                    If myCircle.ObjectId.IsNull Then myCircle.Dispose()
                    psm_Msg_Box("Ошибка 34" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                    Return New ObjectId
                End Try

            End Using
        End Using

        Return id
    End Function

    ''' <summary>
    ''' Gives a new, empty hatch with no pattern, loops or owner; callers set these up through
    ''' acadnet_add_Hath_LoopsObj.
    ''' </summary>
    Public Shared Function acadnet_Hatch_create(Optional Angle As Double = 0) As Hatch
        Return New Hatch()
    End Function

    ''' <summary>
    ''' Builds a hatch from an outer and an inner id collection, then puts it on LayerName with
    ''' colour IColor. TColor is not read in this code.
    ''' </summary>
    Shared Function acad_add_Hatch_multi(Outer As ObjectIdCollection,
                                       Inner As ObjectIdCollection,
                                       HName As String,
                                       LayerName As String,
                                       Optional TColor As Integer = 0,
                                       Optional IColor As Integer = 0,
                                       Optional HScale As Single = 0,
                                       Optional Angel As Integer = 0,
                                       Optional blkName As String = "") As ObjectId
        ' c counts failed tries. The Catch returns once c exceeds 10, so at most 11 attempts run.
        ' Return Nothing on an ObjectId yields a null id.
        Dim c = 0
        Do
            Try
                Dim entHatch As Hatch = acadnet_Hatch_create(Angel)
                Dim retHobj As String = ""
                Dim id = acadnet_add_Hath_LoopsObj(blkName, entHatch, Outer, Inner, HName, retHobj)
                acadnet_primitive_SetLayerByID(id, LayerName) : acadnet_Primitive_SetColorByID(id, IColor)
                Return id
            Catch ex As System.Exception
                ' HScale is raised by 0.01 on each failure, but nothing in this loop reads it.
                HScale += 0.01 : c += 1
                If (c > 10) Then Return Nothing
            End Try
        Loop
    End Function


    ''' <summary>
    ''' Hatches the single closed object AsscObj. It optionally deletes that boundary object
    ''' afterwards, and it hands the hatch handle back through Hobj.
    ''' </summary>
    Shared Function acadnet_add_Hatch(AsscObj As ObjectId, HName As String, Layer As String,
                                Optional IColor As Integer = Nothing,
                                   Optional HScale As Single = Nothing,
                                   Optional Angel As Integer = Nothing,
                                   Optional blkName As String = "",
                                    Optional DeleteAssociativeObj As Boolean = False,
                                       Optional ByRef Hobj As String = "") As ObjectId

        Dim c = 0
        Do
            Try
                Dim entHatch As Hatch = acadnet_Hatch_create()
                Dim arr() As ObjectId = {AsscObj}
                Dim IDColl_Outer As New ObjectIdCollection(arr)
                ' The one-element collection goes in as the inner-loop argument with the outer
                ' argument Nothing, so the hatch gets exactly one loop, made from AsscObj.
                Dim id = acadnet_add_Hath_LoopsObj(blkName, entHatch, Nothing, IDColl_Outer, HName, Hobj)
                acadnet_primitive_SetLayerByID(id, Layer, ) : acadnet_Primitive_SetColorByID(id, IColor)

                ' The boundary object is removed only after the hatch and its attributes have been
                ' set, so evaluation has already used it.
                If DeleteAssociativeObj Then
                    acadnet_Primitive_DeleteByID(AsscObj)
                End If
                Return id
            Catch ex As System.Exception
                ' Same retry rule as acad_add_Hatch_multi: on the 11th thrown exception the
                ' function gives up and returns a null id.
                HScale += 0.01 : c += 1
                If (c > 10) Then Return Nothing
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Does the real hatch work for both wrappers. It appends entH to the chosen block, sets the
    ''' predefined pattern Hname, adds the outer loop and then the inner loop, and evaluates the
    ''' fill in one transaction. It returns the hatch id and puts its handle in retHobj. On any
    ''' failure it returns a null id and an empty handle instead.
    ''' </summary>
    Shared Function acadnet_add_Hath_LoopsObj(blkName As String, entH As Hatch, IDColl_Outer As ObjectIdCollection, IDColl_Inner As ObjectIdCollection, Hname As String, ByRef retHobj As String) As ObjectId
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Dim ObID As ObjectId = New ObjectId
        Using da As DocumentLock = doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable
                    ' The block table is opened only for read, because the code looks records up
                    ' in it and adds none.
                    acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = Nothing
                    If (blkName <> "") Then
                        Try
                            ' When blkName is not found, a message is shown and the record stays
                            ' Nothing. AppendEntity then throws, and the outer Catch aborts
                            ' everything.
                            acBlkTblRec = tr.GetObject(acBlkTbl(blkName), OpenMode.ForWrite)
                        Catch ex As System.Exception
                            obmevel.psm_knl.psm_function_system.psm_Msg_Box(ex.Message + vbCrLf + "Iinsert to block Name " + blkName, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                    Else
                        acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    End If

                    ' The hatch is made database-resident before the pattern and loops are set, so
                    ' the handle read below is already assigned.
                    ObID = acBlkTblRec.AppendEntity(entH)
                    tr.AddNewlyCreatedDBObject(entH, True)
                    retHobj = entH.Handle.ToString

                    entH.SetHatchPattern(HatchPatternType.PreDefined, Hname)
                    entH.UpgradeOpen()
                    ' A failing boundary ends in the Catch below.
                    If Not IDColl_Outer Is Nothing Then
                        ' Each non-Nothing collection becomes one Default loop. The outer loop is
                        ' added before the inner one, and either can be skipped by passing
                        ' Nothing.
                        entH.AppendLoop(HatchLoopTypes.Default, IDColl_Outer)
                    End If

                    If Not IDColl_Inner Is Nothing Then
                        entH.AppendLoop(HatchLoopTypes.Default, IDColl_Inner)
                    End If

                    ' Computes the fill geometry from the loops; a boundary that cannot be hatched
                    ' throws here.
                    entH.EvaluateHatch(True)
                Catch ex As System.Exception
                    ' Aborting rolls back the appended hatch, so a failed call leaves nothing in
                    ' the drawing.
                    tr.Abort()
                    retHobj = ""
                    Return New ObjectId
                End Try

                ' Commit runs only when the hatch was built without a failure above.
                tr.Commit()
            End Using
        End Using
        Return ObID
    End Function



    ''' <summary>
    ''' Returns the id of the multileader style styleName. If no such style exists, it creates one
    ''' with a dot arrowhead and stores it under that name. It uses its own transaction and takes no
    ''' document lock.
    ''' </summary>
    Public Shared Function acadnet_GetMLeader_StyleID(db As Database, styleName As String) As ObjectId
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Dim styleDict As DBDictionary = trans.GetObject(db.MLeaderStyleDictionaryId, OpenMode.ForRead)
            Dim styleId As ObjectId = ObjectId.Null
            If Not styleDict.Contains(styleName) Then
                Dim newStyle As MLeaderStyle = New MLeaderStyle
                Dim bt As BlockTable = TryCast(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                ' If the "_DOT" block is absent, DIMBLK is set to "_DOT" so the host adds that
                ' arrowhead block to the drawing. The old value is then written back, with an
                ' empty old value restored as ".".
                If Not bt.Has("_DOT") Then
                    Dim oldDimBlk As String = CStr(HostMgd.ApplicationServices.Application.GetSystemVariable("DIMBLK"))
                    HostMgd.ApplicationServices.Application.SetSystemVariable("DIMBLK", "_DOT")
                    HostMgd.ApplicationServices.Application.SetSystemVariable("DIMBLK", If(oldDimBlk = "", ".", oldDimBlk))
                End If
                ' The "_DOT" lookup relies on the block existing by now, either from before or
                ' from the DIMBLK step above.
                newStyle.ArrowSymbolId = bt("_DOT")
                styleId = newStyle.PostMLeaderStyleToDb(db, styleName)
                trans.AddNewlyCreatedDBObject(newStyle, True)
            Else
                ' An existing style is returned as-is; its arrowhead is not changed.
                styleId = styleDict.GetAt(styleName)
            End If
            trans.Commit()
            Return styleId
        End Using
    End Function
    '-----polyline2d
    Shared Function acadnet_FillCoord_piket(c As piket, modeH As Boolean) As arrPikets
        ' m is 1, so the y values pass through unscaled.
        Dim ret As arrPikets = Nothing, m = 1
        Dim curP As piket = Nothing
        ' c works as its own enumerator: Reset, then MoveNext and Current walk the chain of
        ' points.
        c.Reset()
        Do 'перебираем все точки
            c.MoveNext() 'переход на следующую точку обв
            ' curP holds the base of the point just reached. When it is Nothing, that point is
            ' still added and the loop ends.
            curP = c.Current.base
            Dim x = c.Current.x : Dim y = 0.0
            If modeH Then
                ' modeH picks the profile value: the elevation H1.H instead of the plan y.
                y = c.Current.H1.H * m
            Else
                y = c.Current.y * m
            End If

            Dim p As piket
            p = New piket(x, y, Nothing, Nothing, Nothing, Nothing, "", False)
            ' The loop runs at least once, so the list holds at least one point once the loop
            ' finishes.
            If ret Is Nothing Then ret = New arrPikets
            ret.Add(p)
        Loop While Not curP Is Nothing 'завершен обход пикетов
        Return ret
    End Function

    ''' <summary>
    ''' Builds a lightweight polyline from the piket chain c and scales each y by ky. It uses start
    ''' width SW and end width EW on every vertex, then sets layer and colour and returns the handle
    ''' string.
    ''' </summary>
    Shared Function acadnet_add_polyLine2d(c As piket, Optional aClosed As Boolean = False, Optional modeH As Boolean = False, Optional BlkName As String = "", Optional LayerName As String = "0", Optional AColor As Integer = 0, Optional ky As Double = 1, Optional SW As Double = 0, Optional EW As Double = 0) As String
        Dim ret As arrPikets = acadnet_FillCoord_piket(c, modeH)
        If ret Is Nothing Then Return Nothing

        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Dim ID As New ObjectId
        Dim retHobj As String = Nothing
        Using da As DocumentLock = doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = Nothing
                    ' An unknown BlkName is ignored silently. AppendEntity then throws into the
                    ' empty Catch, so ID stays null and the return value stays Nothing.
                    If (BlkName <> "") Then
                        Try
                            acBlkTblRec = tr.GetObject(acBlkTbl(BlkName), OpenMode.ForWrite)
                        Catch ex As System.Exception
                        End Try
                    Else
                        acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    End If

                    Dim polyL2D As New Polyline
                    ' Each vertex is inserted at index 0 while i runs downward, so the final order
                    ' matches the list. For [A,B,C]: C gives [C], then B gives [B,C], then A gives
                    ' [A,B,C].
                    For i As Integer = ret.Count - 1 To 0 Step -1
                        Dim p3dNew As Point2d = New Point2d(ret(i).x, ret(i).y * ky)
                        ' A bulge of 0 makes every segment straight.
                        polyL2D.AddVertexAt(0, p3dNew, 0, SW, EW)
                    Next
                    polyL2D.Closed = aClosed
                    ID = acBlkTblRec.AppendEntity(polyL2D)
                    tr.AddNewlyCreatedDBObject(polyL2D, True)
                    retHobj = polyL2D.Handle.ToString

                Catch ex As System.Exception
                End Try
                ' The commit runs even after a swallowed error, keeping whatever was appended
                ' before the failure.
                tr.Commit()
            End Using
        End Using

        ' Layer and colour are applied by id only after this transaction has been disposed.
        acadnet_primitive_SetLayerByID(ID, LayerName) : acadnet_Primitive_SetColorByID(ID, AColor)
        Return retHobj
    End Function
    ''' <summary>
    ''' Builds the same polyline as acad_add_polyLine2d without touching any database. The caller
    ''' owns it and must add it to a block or dispose of it.
    ''' </summary>
    Shared Function acadnet_create_polyLine2d(c As piket, aClosed As Boolean, modeH As Boolean, Optional ky As Double = 1, Optional SW As Double = 0, Optional EW As Double = 0) As Polyline
        Dim ret As arrPikets = acadnet_FillCoord_piket(c, modeH)
        If ret Is Nothing Then Return Nothing

        Dim polyL2D As New Polyline
        For i As Integer = ret.Count - 1 To 0 Step -1
            Dim p3dNew As Point2d = New Point2d(ret(i).x, ret(i).y * ky)
            polyL2D.AddVertexAt(0, p3dNew, 0, SW, EW)
        Next
        polyL2D.Closed = aClosed
        Return polyL2D
    End Function
    ''' <summary>
    ''' Adds one polyline per piket chain in coll, all in one transaction. Each chain's colour and
    ''' layer are set on the entity before it is appended. Each new id is added to Ids, which must
    ''' already be a list, in the order of coll, and each chain's handle is written to its ID_trg.
    ''' </summary>
    Shared Sub acadnet_add_polyLine2d_multi(coll As List(Of piket), aClosed As Boolean, modeH As Boolean, BlkName As String, ByRef Ids As List(Of ObjectId), Optional sloy As String = "0", Optional color As Integer = 0, Optional ky As Double = 1, Optional SW As Double = 0, Optional EW As Double = 0)
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using da As DocumentLock = doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each c As piket In coll
                    Dim ret As arrPikets = acadnet_FillCoord_piket(c, modeH)
                    ' Leaving here skips the Commit below, so the transaction is disposed
                    ' uncommitted and none of this call's polylines are kept.
                    If ret Is Nothing Then Exit Sub
                    Try
                        Dim acBlkTbl As BlockTable
                        acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                        Dim acBlkTblRec As BlockTableRecord = Nothing
                        If (BlkName <> "") Then
                            acBlkTblRec = tr.GetObject(acBlkTbl(BlkName), OpenMode.ForWrite)
                        Else
                            acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                        End If
                        Dim polyL2D As New Polyline
                        For i As Integer = ret.Count - 1 To 0 Step -1
                            Dim p3dNew As Point2d = New Point2d(ret(i).x, ret(i).y * ky)
                            polyL2D.AddVertexAt(0, p3dNew, 0, SW, EW)
                        Next
                        polyL2D.Closed = aClosed
                        polyL2D.ColorIndex = color
                        polyL2D.Layer = sloy
                        Ids.Add(acBlkTblRec.AppendEntity(polyL2D))
                        tr.AddNewlyCreatedDBObject(polyL2D, True)
                        c.ID_trg = polyL2D.Handle.ToString
                    Catch ex As System.Exception
                    End Try
                Next
                tr.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Builds a polyline with zero width straight from the x and y values in p2dcoll. It uses no
    ''' height mode and no scaling, gives the polyline linetype ByLayer, and then applies layer and
    ''' colour after commit. Passing Nothing for p2dcoll returns a null ObjectId straight away.
    ''' </summary>
    Shared Function acadnet_add_polyLine2d_ID_2(p2dcoll As arrPikets, aClosed As Boolean, modeH As Boolean, BlkName As String, Optional sloy As String = "0", Optional color As Integer = 0) As ObjectId
        If p2dcoll Is Nothing Then Return New ObjectId
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Dim ID As New ObjectId, resultID As New ObjectId
        Using da As DocumentLock = doc.LockDocument
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim acBlkTbl As BlockTable
                    acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                    Dim acBlkTblRec As BlockTableRecord = Nothing
                    If (BlkName <> "") Then
                        Try
                            acBlkTblRec = tr.GetObject(acBlkTbl(BlkName), OpenMode.ForWrite)
                        Catch ex As System.Exception
                            psm_Msg_Box(ex.Message + vbCrLf + "Iinsert to block Name " + BlkName, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                    Else
                        acBlkTblRec = tr.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    End If
                    Dim polyL2D As New Polyline
                    For i As Integer = p2dcoll.Count - 1 To 0 Step -1
                        Dim p2dnew = New Point2d(p2dcoll(i).x, p2dcoll(i).y)
                        polyL2D.AddVertexAt(0, p2dnew, 0, 0, 0)
                    Next
                    polyL2D.Closed = aClosed
                    ID = acBlkTblRec.AppendEntity(polyL2D)
                    acadnet_primitive_SetLinetype(polyL2D, "ByLayer")
                    tr.AddNewlyCreatedDBObject(polyL2D, True)
                    ' resultID stays null if anything above threw, because the empty Catch skips
                    ' this assignment.
                    resultID = polyL2D.ObjectId
                Catch ex As System.Exception
                End Try
                tr.Commit()
            End Using
        End Using
        acadnet_primitive_SetLayerByID(ID, sloy) : acadnet_Primitive_SetColorByID(ID, color)
        Return resultID
    End Function

End Class
