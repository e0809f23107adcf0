' Adds drawing content to the active document's database: block definitions copied from another
' DWG file, block references with attributes, arcs, lines, ellipses, arrays of entities, and
' layers. Most routines follow the same pattern. They lock the document and start a transaction on
' its database, then pick model space or a named block definition as the container. Finally they
' append the new entity, register it with the transaction and commit. Layer, colour, rotation and
' scaling are often applied afterwards through helper calls keyed by ObjectId or handle, so the
' entity must already be appended when those helpers run. Routines that assign Layer by name
' directly, such as the arc and attribute ones, expect that layer to exist already.
Imports System.IO
Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports obmevel.psm_knl.psm_hostACAD
Imports obmevel.psm_knl

Partial Public Class acad_function_net

    ''' <summary>
    ''' Copies every named, non-layout block definition from a DWG file into the active drawing,
    ''' replacing definitions of the same name. Any failure while reading or cloning is caught and
    ''' ignored, and the source database is disposed either way.
    ''' </summary>
    Public Shared Sub ImportBlocksFromFile(ByVal sourceFileName As String)
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()

        ' Side database with no default drawing and no document; ReadDwgFile fills it from the
        ' file, opened with read sharing.
        Dim sdb As Teigha.DatabaseServices.Database = New Teigha.DatabaseServices.Database(False, True)
        Try
            sdb.ReadDwgFile(sourceFileName, FileShare.Read, True, "")
            Dim idsBlock As Teigha.DatabaseServices.ObjectIdCollection = New Teigha.DatabaseServices.ObjectIdCollection()
            Dim tm As Teigha.DatabaseServices.TransactionManager = sdb.TransactionManager

            Using tr As Teigha.DatabaseServices.Transaction = tm.StartTransaction()
                Dim bt As Teigha.DatabaseServices.BlockTable = CType(tm.GetObject(sdb.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead, False), Teigha.DatabaseServices.BlockTable)

                ' Anonymous blocks and layout blocks (model and paper space) are skipped, so only
                ' ordinary named block definitions are collected for cloning.
                For Each id As Teigha.DatabaseServices.ObjectId In bt
                    Dim ms As Teigha.DatabaseServices.BlockTableRecord = CType(tm.GetObject(id, Teigha.DatabaseServices.OpenMode.ForRead, False), Teigha.DatabaseServices.BlockTableRecord)
                    If ms.IsAnonymous = False And ms.IsLayout = False Then
                        idsBlock.Add(id)
                    End If
                    ms.Dispose()
                Next
                tr.Commit()
            End Using 'tr


            ' Receives the mapping from source to cloned ids; only the second WblockCloneObjects
            ' form below uses it.
            Dim idMap As Teigha.DatabaseServices.IdMapping = New Teigha.DatabaseServices.IdMapping()
            ' Held as Object so the WblockCloneObjects call is late bound and its overload is
            ' resolved at run time, which lets either argument list below compile.
            Dim sdb1 As Object = sdb

            ' When get_acVersion returns "2006", the form without an IdMapping is called; every
            ' other value uses the form that takes idMap. Replace overwrites existing definitions
            ' with the same name in the target block table.
            If get_acVersion() = "2006" Then
                sdb1.WblockCloneObjects(idsBlock, db.BlockTableId, Teigha.DatabaseServices.DuplicateRecordCloning.Replace, False)
            Else
                sdb1.WblockCloneObjects(idsBlock, db.BlockTableId, idMap, Teigha.DatabaseServices.DuplicateRecordCloning.Replace, False)
            End If

        Catch ex As Exception
        End Try
        sdb.Dispose()
    End Sub


    ''' <summary>
    ''' Inserts a block reference into model space at pos with Z = 0 and returns its ObjectId.
    ''' The layer (made when missing), then rotation and scaling about pos, are applied after the
    ''' commit.
    ''' </summary>
    Public Shared Function acadnet_add_BlockReference(ByVal pos As piket, blkName As String, x_scl As Double, y_scl As Double, z_scl As Double, rot As Double, Namesloy As String) As Teigha.DatabaseServices.ObjectId
        ' Entity creation and the commit run under the document lock. Layer, rotation and scale
        ' are applied afterwards by separate helpers.
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()
        Dim doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()
        Dim BlkRefH As String = ""

        Using doclock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument
            Using transaction As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

                Dim block_table As Teigha.DatabaseServices.BlockTable =
                    CType(transaction.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.BlockTable)

                Dim block_table_record As Teigha.DatabaseServices.BlockTableRecord =
                    CType(transaction.GetObject(block_table(Teigha.DatabaseServices.BlockTableRecord.ModelSpace),
                    Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.BlockTableRecord)

                Dim p As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(pos.x, pos.y, 0.0)

                'create block reference
                Dim blkRef As Teigha.DatabaseServices.BlockReference = acadnet_Create_BlockReference(blkName)
                'set block reference position to p
                blkRef.Position = p

                ' Assigning to the function name sets the return value; this id is what the layer
                ' and scale helpers receive after the commit.
                acadnet_add_BlockReference = block_table_record.AppendEntity(blkRef)

                transaction.AddNewlyCreatedDBObject(blkRef, True)
                ' The handle is captured here because the rotation helper below looks the entity
                ' up by handle string, not by ObjectId.
                BlkRefH = blkRef.Handle.ToString

                transaction.Commit()
            End Using
        End Using
        acadnet_primitive_SetLayerByID(acadnet_add_BlockReference, Namesloy)
        'set block reference rotation
        If rot <> 0.0 And BlkRefH <> "" Then acadnet_Primitive_Rotate(BlkRefH, rot, pos)

        ' The helper runs when any of the three factors is non-zero, but only x_scl is passed to
        ' it, together with db and pos as the base point.
        If x_scl <> 0 Or y_scl <> 0 Or z_scl <> 0 Then
            acadnet_Primitive_ScaleByID(acadnet_add_BlockReference, x_scl, db, pos)

        End If

    End Function

    ''' <summary>
    ''' Adds one attribute to a block reference, creating and inserting the reference first when
    ''' blkRefID_ does not resolve. In that case blkRefID_ is updated ByRef to the new reference.
    ''' </summary>
    Public Shared Sub acadnet_add_TextAttributeToBlocRef(ByRef blkRefID_ As ObjectId, AttrPos As piket, Namesloy As String,
                                               AttrName As String, AttrVal As String, atxtHeight As Double, al As Object,
                                               colorIbdex As Integer, blkPos As piket, blkName As String)
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()
        Dim doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()

        Using doclock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument

            Using transaction As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

                Dim block_table As Teigha.DatabaseServices.BlockTable =
                    CType(transaction.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.BlockTable)

                Dim block_table_record As Teigha.DatabaseServices.BlockTableRecord =
                    CType(transaction.GetObject(block_table(Teigha.DatabaseServices.BlockTableRecord.ModelSpace),
                    Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.BlockTableRecord)

                Dim blkref As Teigha.DatabaseServices.BlockReference = Nothing
                'make sure the block is inserted
                Try
                    ' A lookup failure is swallowed, leaving blkref as Nothing, so a stale or null
                    ' id falls through to creating a fresh reference.
                    blkref = CType(
                             acadnet_Primitive_GetByID(blkRefID_),
                             Teigha.DatabaseServices.BlockReference)
                Catch ex As Exception
                End Try
                If blkref Is Nothing Then
                    ' The fallback reference is placed at blkPos with Z = 0, uses blkName and goes
                    ' on layer Namesloy. The layer is assigned by name, so it must already exist.
                    Dim p As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(blkPos.x, blkPos.y, 0.0)
                    'create block reference
                    blkref = acadnet_Create_BlockReference(blkName)
                    'set block reference position to p
                    blkref.Position = p
                    blkref.Layer = Namesloy
                    blkRefID_ = block_table_record.AppendEntity(blkref)
                    transaction.AddNewlyCreatedDBObject(blkref, True)
                Else
                    ' The existing reference comes from the helper rather than from this
                    ' transaction; it is switched to write mode so its attribute collection can be
                    ' changed.
                    blkref.UpgradeOpen()
                End If

                Dim atxtPos As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(AttrPos.x, AttrPos.y, 0.0)

                'create attribute definition
                Dim AttrDef As Teigha.DatabaseServices.AttributeDefinition = New Teigha.DatabaseServices.AttributeDefinition

                'set new attribute position and height
                AttrDef.Position = atxtPos
                ' The definition is never added to the database or the block; it serves only as a
                ' template passed to SetAttributeFromBlock below.
                AttrDef.Height = atxtHeight

                'set attribute texttstring and tag
                AttrDef.TextString = AttrName
                ' Tag and text are both AttrName here; the reference's displayed text is replaced
                ' with AttrVal after the template is applied.
                AttrDef.Tag = AttrName
                'set attribute text alignment
                AttrDef.VerticalMode = Teigha.DatabaseServices.TextVerticalMode.TextVerticalMid
                ' With a non-default vertical mode, AlignmentPoint rather than Position controls
                ' placement, so both are set to the same point.
                AttrDef.AlignmentPoint = atxtPos


                'create attribute reference
                Dim AttrReference As Teigha.DatabaseServices.AttributeReference = New Teigha.DatabaseServices.AttributeReference

                'set attribute properties
                AttrReference.Visible = True
                AttrReference.ColorIndex = colorIbdex
                AttrReference.Layer = Namesloy
                'associate the Teigha.DatabaseServices.AttributeDefinition  with the
                'Teigha.DatabaseServices.AttributeReference
                AttrReference.SetAttributeFromBlock(AttrDef, blkref.BlockTransform)

                ' Set after SetAttributeFromBlock, because that call copies the template's text
                ' (AttrName) onto the reference.
                AttrReference.TextString = AttrVal

                blkref.AttributeCollection.AppendAttribute(AttrReference)
                ' The attribute is appended to the reference's collection first and only then
                ' registered as a new object with the transaction.
                transaction.AddNewlyCreatedDBObject(AttrReference, True)
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Draws an arc centred at cp with Z = 0 and radius r. Start and end angles are in radians,
    ''' measured counterclockwise. When BName is given, the arc goes into that block definition
    ''' instead of model space.
    ''' </summary>
    Public Shared Sub acadnet_add_arc(ByVal cp As piket, ByVal r As Double, ByVal stAng As Double, ByVal endAng As Double,
                            Optional ByVal NameSloy As String = "0", Optional ByVal BName As String = "")
        Dim doc As HostMgd.ApplicationServices.Document = acadnet_document_Get()
        Using doclock As HostMgd.ApplicationServices.DocumentLock = doc.LockDocument()
            Dim db As Teigha.DatabaseServices.Database = doc.Database
            Using transaction As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                Dim block_table As Teigha.DatabaseServices.BlockTable =
                    CType(transaction.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.BlockTable)

                Dim block_table_record As Teigha.DatabaseServices.BlockTableRecord = Nothing
                If BName <> "" Then
                    Try
                        block_table_record =
                        CType(transaction.GetObject(block_table(BName),
                        Teigha.DatabaseServices.OpenMode.ForWrite),
                        Teigha.DatabaseServices.BlockTableRecord)
                    Catch ex As Exception
                        ' An unknown block name shows a message and leaves before Commit, so
                        ' disposing the transaction discards everything started here.
                        psm_function_system.psm_Msg_Box(ex.Message + vbCrLf + "Iinsert to block Name " + BName, MsgBoxStyle.OkOnly, "ПС Профиль")
                        Exit Sub
                    End Try

                Else
                    block_table_record =
                        CType(transaction.GetObject(block_table(Teigha.DatabaseServices.BlockTableRecord.ModelSpace),
                        Teigha.DatabaseServices.OpenMode.ForWrite),
                        Teigha.DatabaseServices.BlockTableRecord)
                End If

                Dim p As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(cp.x, cp.y, 0.0)
                Dim arc As Teigha.DatabaseServices.Arc = New Teigha.DatabaseServices.Arc(p, r, stAng, endAng)
                ' Assigned by name, so NameSloy must already be a layer in the drawing.
                arc.Layer = NameSloy
                block_table_record.AppendEntity(arc)
                transaction.AddNewlyCreatedDBObject(arc, True)

                transaction.Commit()
                ' Disposing the wrapper after the commit does not remove the arc; it is already
                ' stored in the database.
                arc.Dispose()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Appends every entity of Ent to model space in one transaction. Unlike the other routines, it
    ''' does not lock the document itself.
    ''' </summary>
    Public Shared Sub acadnet_add_array_entity(ByRef Ent() As Teigha.DatabaseServices.Entity, Optional ByVal NameSloy As String = "0")
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()

        Using transaction As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
            Dim block_table As Teigha.DatabaseServices.BlockTable =
                CType(transaction.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForWrite),
                Teigha.DatabaseServices.BlockTable)

            Dim block_table_record As Teigha.DatabaseServices.BlockTableRecord =
                    CType(transaction.GetObject(block_table(Teigha.DatabaseServices.BlockTableRecord.ModelSpace),
                    Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.BlockTableRecord)
            ' An empty array runs no iterations, and the commit then changes nothing. Each entity
            ' is disposed right after registration, so the caller's array afterwards holds
            ' disposed wrappers.
            For i = 0 To Ent.Length - 1
                block_table_record.AppendEntity(Ent(i))
                transaction.AddNewlyCreatedDBObject(Ent(i), True)
                Ent(i).Dispose()
            Next

            transaction.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Creates a layer if it is missing and reports success. An already existing layer is left
    ''' untouched, and the call still returns True.
    ''' </summary>
    Public Shared Function acadnet_add_Layer(ByVal NewName As String) As Boolean
        Dim doc As Document = acadnet_document_Get()
        Dim db As Teigha.DatabaseServices.Database = doc.Database
        ' Commas are replaced before the lookup, so "A,B" is searched for and created as "A_B".
        NewName = NewName.Replace(",", "_")
        Using doclock As DocumentLock = doc.LockDocument
            Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

                Dim mah_Layer As Teigha.DatabaseServices.LayerTable =
                    CType(tr.GetObject(db.LayerTableId, Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.LayerTable)
                If mah_Layer.Has(NewName) = False Then
                    Dim mahLayerTableRecord As Teigha.DatabaseServices.LayerTableRecord = New Teigha.DatabaseServices.LayerTableRecord
                    Try
                        mahLayerTableRecord.Name = NewName
                        ' The table was already opened ForWrite above, so this guard does not fire
                        ' on this path.
                        If mah_Layer.IsWriteEnabled = False Then mah_Layer.UpgradeOpen()

                        mah_Layer.Add(mahLayerTableRecord)

                        tr.AddNewlyCreatedDBObject(mahLayerTableRecord, True)
                    Catch ex As Exception
                        ' Any failure naming or adding the record returns False without
                        ' committing, so the transaction rolls back when disposed.
                        MsgBox("Err add layer 899 " + ex.Message + vbCr + NewName)
                        Return False
                    End Try

                End If
                tr.Commit()
                Return True
            End Using 'tr
        End Using
    End Function

    ''' <summary>
    ''' Creates a layer with a line weight and a colour. The colour comes from the ParamArray: one
    ''' value is taken as an ACI index, three values as red, green and blue. Any other count keeps
    ''' the record's default colour. An existing layer is not modified, and the name is used as
    ''' given, without the comma replacement done in acadnet_add_Layer.
    ''' </summary>
    Public Shared Sub acadnet_add_layer_STD(NewName As String, W As Teigha.DatabaseServices.LineWeight, ParamArray _ColorIndex() As Integer)
        Dim doc As Document = acadnet_document_Get()
        Dim db As Teigha.DatabaseServices.Database = doc.Database
        Using doclock As DocumentLock = doc.LockDocument

            Using tr As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()

                Dim mah_Layer As Teigha.DatabaseServices.LayerTable =
                    CType(tr.GetObject(db.LayerTableId, Teigha.DatabaseServices.OpenMode.ForWrite),
                    Teigha.DatabaseServices.LayerTable)

                If mah_Layer.Has(NewName) = False Then
                    Dim mahLayerTableRecord As Teigha.DatabaseServices.LayerTableRecord = New Teigha.DatabaseServices.LayerTableRecord
                    mahLayerTableRecord.Name = NewName
                    If mah_Layer.IsWriteEnabled = False Then mah_Layer.UpgradeOpen()
                    mahLayerTableRecord.LineWeight = W
                    If _ColorIndex.Length = 1 Then
                        mahLayerTableRecord.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(_ColorIndex(0)))
                    ElseIf _ColorIndex.Length = 3 Then

                        ' CByte raises an overflow for components outside 0..255, so a call like
                        ' (300, 0, 0) fails before the layer is added.
                        mahLayerTableRecord.Color = Teigha.Colors.Color.FromRgb(CByte(_ColorIndex(0)), CByte(_ColorIndex(1)), CByte(_ColorIndex(2)))
                    End If
                    mah_Layer.Add(mahLayerTableRecord)
                    tr.AddNewlyCreatedDBObject(mahLayerTableRecord, True)
                End If
                tr.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Draws a line between two points and returns its id. The entity is also returned through ent
    ''' and its handle through HLn. Any error inside the transaction is swallowed; nothing is then
    ''' committed and the returned id keeps its default value.
    ''' </summary>
    Public Shared Function acadnet_add_Line(ByVal p1 As piket, ByVal p2 As piket, ByVal color As Integer, Optional ByVal w As Teigha.DatabaseServices.LineWeight = LineWeight.ByLayer, Optional ByVal sloy As String = "0", Optional ByVal bName As String = "", Optional ByRef ent As Teigha.DatabaseServices.Entity = Nothing, Optional ByRef HLn As String = "") As Teigha.DatabaseServices.ObjectId
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()

        Using doclock As DocumentLock = acadnet_document_Get().LockDocument
            Using transaction As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                Try

                    Dim z1 As Double = 0
                    Dim z2 As Double = 0
                    ' A point's Z comes from H1.H when H1 is present and is 0 otherwise, so the
                    ' line can be three-dimensional.
                    If p1.H1 IsNot Nothing Then z1 = p1.H1.H
                    If p2.H1 IsNot Nothing Then z2 = p2.H1.H

                    Dim c1 As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(p1.x, p1.y, z1)
                    Dim c2 As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(p2.x, p2.y, z2)

                    Dim Lin As Teigha.DatabaseServices.Line = New Teigha.DatabaseServices.Line(c1, c2)

                    Dim block_table As Teigha.DatabaseServices.BlockTable =
                    CType(transaction.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead, False),
                    Teigha.DatabaseServices.BlockTable)

                    Dim block_table_record As Teigha.DatabaseServices.BlockTableRecord = Nothing

                    If bName <> "" Then
                        Try
                            block_table_record =
                            CType(transaction.GetObject(block_table(bName),
                            Teigha.DatabaseServices.OpenMode.ForWrite, False),
                            Teigha.DatabaseServices.BlockTableRecord)
                        Catch ex As Exception
                            ' After this message block_table_record stays Nothing, so AppendEntity
                            ' below throws and the outer Catch ends the method without committing.
                            psm_function_system.psm_Msg_Box(ex.Message + vbCrLf + "Iinsert to block Name " + bName, MsgBoxStyle.OkOnly, "ПС Профиль")
                        End Try
                    Else
                        block_table_record =
                            CType(transaction.GetObject(block_table(Teigha.DatabaseServices.BlockTableRecord.ModelSpace),
                            Teigha.DatabaseServices.OpenMode.ForWrite, False),
                            Teigha.DatabaseServices.BlockTableRecord)
                    End If

                    'set line weight
                    Lin.LineWeight = w
                    acadnet_add_Line = block_table_record.AppendEntity(Lin)
                    ent = Lin


                    transaction.AddNewlyCreatedDBObject(Lin, True)
                    HLn = Lin.Handle.ToString
                    ' The linetype is set to ByLayer so the line takes the linetype of the layer
                    ' assigned below.
                    acadnet_primitive_SetLinetype(CType(Lin, Teigha.DatabaseServices.Entity), "ByLayer")

                    transaction.Commit()

                Catch ex As Exception

                End Try
            End Using
        End Using

        ' Layer and colour are set by id after the transaction closes, so they run even when the
        ' transaction failed and the id is still its default.
        acadnet_primitive_SetLayerByID(acadnet_add_Line, sloy)
        acadnet_Primitive_SetColorByID(acadnet_add_Line, color)
    End Function

    ''' <summary>
    ''' Rebuilds the line with both Y values multiplied by ky, then draws it through
    ''' acadnet_add_Line and returns the handle in H. With modeH the Y values come from H1.H of each
    ''' end; for example, y = 10 and ky = 2 gives Y = 20, and X is unchanged.
    ''' </summary>
    Public Shared Sub acadnet_add_Line2(ByVal pLine As piket, ByVal color As Integer, ByRef H As String, Optional ByVal modeH As Boolean = False, Optional ByVal w As Teigha.DatabaseServices.LineWeight = LineWeight.ByLayer, Optional ByVal sloy As String = "0", Optional ByVal blkName As String = "", Optional ky As Double = 1.0)

        If modeH = True Then
            ' This rebuild runs outside the Try, so a missing H1 on either end raises to the
            ' caller; only errors from the drawing call are swallowed.
            pLine = psm_User.functions.MakeLine(New piket(pLine.x, pLine.H1.H * ky, Nothing, Nothing, Nothing, Nothing, "", False), New piket(pLine.base.x, pLine.base.H1.H * ky, Nothing, Nothing, Nothing, Nothing, "", False))
        Else

            pLine = psm_User.functions.MakeLine(New piket(pLine.x, pLine.y * ky, Nothing, Nothing, Nothing, Nothing, "", False), New piket(pLine.base.x, pLine.base.y * ky, Nothing, Nothing, Nothing, Nothing, "", False))
        End If
        Try
            Dim ent As Teigha.DatabaseServices.Entity = Nothing
            ' The rebuilt piket and its base are taken as the two ends of the line.
            acadnet_add_Line(pLine, pLine.base, color, w, sloy, blkName, ent, H)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds an ellipse and returns its id; when p is Nothing, it does nothing and returns the
    ''' default id. On any failure the transaction is aborted and ObjectId.Null is returned.
    ''' </summary>
    Public Shared Function acadnet_add_Ellipse(ByVal p As piket, ByVal r As Double, ByVal color As Integer, Optional ByRef objHndl As String = "", Optional ByVal k As Double = 1.0, Optional ByRef blkName As String = "", Optional ByVal sloy As String = "0", Optional ByVal StAng As Double = 0, Optional ByVal EndAng As Double = 0) As Teigha.DatabaseServices.ObjectId
        If p IsNot Nothing Then
            Dim db As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()
            Using doclock As DocumentLock = acadnet_document_Get().LockDocument
                Using transaction As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                    Try
                        ' The major axis lies along Y with length r, and k is the radius ratio, so
                        ' r = 5 with k = 0.4 gives a minor radius of 2 along X; the default k = 1
                        ' gives a circle.
                        Dim VEct1 As Vector3d = New Vector3d(0, r, 0)
                        Dim p0 As Teigha.Geometry.Point3d = New Teigha.Geometry.Point3d(p.x, p.y, 0)
                        If p.H1 IsNot Nothing Then p0 = New Teigha.Geometry.Point3d(p.x, p.y, p.H1.H)
                        ' Rotating by zero leaves the Z axis unchanged, so the ellipse lies in a
                        ' plane parallel to XY.
                        Dim vct2 As Vector3d = Vector3d.ZAxis.RotateBy(0, Vector3d.XAxis)
                        Dim ent As Teigha.DatabaseServices.Ellipse = New Teigha.DatabaseServices.Ellipse
                        ent.LineWeight = LineWeight.ByLayer
                        Dim block_table As Teigha.DatabaseServices.BlockTable =
                        CType(transaction.GetObject(db.BlockTableId, Teigha.DatabaseServices.OpenMode.ForRead, False),
                        Teigha.DatabaseServices.BlockTable)

                        Dim block_table_record As Teigha.DatabaseServices.BlockTableRecord = Nothing

                        If blkName <> "" Then
                            Try
                                block_table_record =
                                CType(transaction.GetObject(block_table(blkName),
                                Teigha.DatabaseServices.OpenMode.ForWrite, False),
                                Teigha.DatabaseServices.BlockTableRecord)
                            Catch ex As Exception
                                psm_function_system.psm_Msg_Box(ex.Message + vbCrLf + "Iinsert to block Name " + blkName, MsgBoxStyle.OkOnly, "ПС Профиль")
                            End Try
                        Else
                            block_table_record =
                                CType(transaction.GetObject(block_table(Teigha.DatabaseServices.BlockTableRecord.ModelSpace),
                                Teigha.DatabaseServices.OpenMode.ForWrite, False),
                                Teigha.DatabaseServices.BlockTableRecord)
                        End If
                        ' The empty ellipse is appended before its geometry is set, so objHndl and
                        ' the returned id are available while Set runs.
                        acadnet_add_Ellipse = block_table_record.AppendEntity(ent)
                        objHndl = ent.Handle.ToString

                        transaction.AddNewlyCreatedDBObject(ent, True)
                        ent.Set(p0, vct2, VEct1, k, StAng, EndAng)
                        ' Unlike acadnet_add_Line, colour and layer are applied inside the open
                        ' transaction, so their failure also aborts the whole insertion.
                        acadnet_Primitive_SetColorByID(acadnet_add_Ellipse, color)

                        acadnet_primitive_SetLayerByID(acadnet_add_Ellipse, sloy)
                        transaction.Commit()
                    Catch ex As Exception
                        acadnet_add_Ellipse = ObjectId.Null
                        transaction.Abort()
                    End Try
                End Using
            End Using
        End If
    End Function
End Class
