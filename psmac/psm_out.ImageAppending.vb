' Writes prepared drawing primitives into a target database's model space and provides the helpers
' that build, place and style them. Append_images is the main entry point: inside one transaction
' it appends each image's entity and then applies, in order, the linetype, layer, rotation, move,
' text style, text alignment, scale and optional hatch. It also grows a bounding box over what it
' adds and can explode a block into leaders. The helpers pass an acad_ImageDataPrimitive that
' carries both the entity and its pending settings. The isAppend flag, set by
' acadnet_primitive_append, tells Append_images to skip entities that were already written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Runtime, Exception = Autodesk.AutoCAD.Runtime.Exception
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices, OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports Autodesk.AutoCAD.Colors
Imports acad_function_net
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_intf.psm_intf
Imports obmevel.psm_atm.psm_atm
Imports Teigha.ApplicationServices

Partial Public Class psm_out

    ''' <summary>
    ''' Appends every non-null, not-yet-appended image to db's model space and adds each new
    ''' ObjectId (entity, hatch, exploded leaders) to retColl. retExt receives the running bounds of
    ''' the added entities. An exception in one image is swallowed and the loop moves on, so that
    ''' image's entity may stay appended with only part of its styling. ForSecOut is not read.
    ''' addEnts, if given, receives one image for the exploded leaders.
    ''' </summary>
    Public Shared Sub Append_images(ByVal ents As List(Of acad_ImageDataPrimitive), ByVal db As Database, ByVal Scale As Double, ByRef retExt As piket, ByRef retColl As ObjectIdCollection, Scale_for_Mtext As Boolean, ForSecOut As Boolean, Optional ByRef addEnts As List(Of acad_ImageDataPrimitive) = Nothing)

        ' Seeds the running bounds: x and y start at Double.MaxValue so the first Math.Min takes
        ' the entity's own value, and a Double.MinValue piket is added as the seed for the maximum
        ' corner that is later read through ext.base.
        Dim ext As New piket(Double.MaxValue, Double.MaxValue)
        Call ext.Add(New piket(Double.MinValue, Double.MinValue))


        ' Makes db the working database for the duration of the call, so any helper that reads the
        ' working database acts on db. The Finally block restores the previous one even if an
        ' exception escapes.
        Dim tmpdb As Database = HostApplicationServices.WorkingDatabase
        HostApplicationServices.WorkingDatabase = db

        Try
        Using trans As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable
            Dim btr As BlockTableRecord
            bt = trans.GetObject(db.BlockTableId, OpenMode.ForWrite)
            btr = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For i = 0 To ents.Count - 1
                If (Not ents(i) Is Nothing) Then
                    Dim img As acad_ImageDataPrimitive = ents(i)
                    Try
                        If Not img.isAppend Then
                            Dim idEnt As ObjectId
                            idEnt = btr.AppendEntity(img.Ent)
                            retColl.Add(idEnt)
                            trans.AddNewlyCreatedDBObject(img.Ent, True)

                            ' Re-fetches the entity by its new id, so the styling calls below act
                            ' on the database-resident object rather than on img.Ent.
                            Dim zentbase As Entity = acadnet_Primitive_GetByID(idEnt, db)

                            If (TypeOf (zentbase) Is Line) Or
                                TypeOf (zentbase) Is Polyline Then
                                acadnet_primitive_SetLinetype_ByImg(ents(i), "ByLayer", zentbase)
                            End If

                            acadnet_primitive_SetLayer_ByImg_2016(db, ents(i), zentbase)

                            With ents(i)
                                ' RotateMake is in the same units as the rotation helper expects
                                ' and is skipped when it is zero; the move uses img.MovePnt as a
                                ' displacement.
                                If (.RotateMake <> 0D) Then acadnet_Primitive_Rotate_ByEnt(zentbase, .RotateMake, .BasePntRotate)

                                If (Not .MovePnt Is Nothing) Then acadnet_Primitive_move_ByImage(img)
                            End With


                            ' Every text entity gets the "psm_profil" style, and the lookup falls
                            ' back to "Standard" when that style is missing. A failure here is
                            ' ignored, so the text keeps its previous style.
                            If (TypeOf (ents(i).Ent) Is MText Or TypeOf (ents(i).Ent) Is DBText) Then
                                Try
                                    Dim TextStyleID As ObjectId = acadnet_TextStyle_GetIDByName_FromDatabase(db, "psm_profil")
                                    Dim txtEnt As Entity = acadnet_Primitive_GetByID(idEnt, db)
                                    If (TypeOf (txtEnt) Is MText) Then CType(txtEnt, MText).TextStyleId = TextStyleID
                                    If (TypeOf (txtEnt) Is DBText) Then CType(txtEnt, DBText).TextStyleId = TextStyleID
                                Catch ex As Exception
                                End Try
                            End If
                            If (TypeOf (img.Ent) Is DBText) Then
                                acadnet_Primitive_SetColorByImg_2016(img, zentbase)
                            End If

                            ' Sets the horizontal and vertical modes with the current Position as
                            ' the alignment point. AdjustAlignment then recomputes the text's
                            ' geometry for db.
                            If (TypeOf (img.Ent) Is DBText) Then
                                acadnet_primitive_SetAlignText_ByImg_2016(img, zentbase)
                                CType(img.Ent, DBText).AdjustAlignment(db)
                            End If


                            Dim ismtext As Boolean = TypeOf (img.Ent) Is MText
                            ' Scaling runs only when Scale is neither 1 nor 0; for example, 0.5
                            ' shrinks the entity, while 0 is treated as "no scale". MText is
                            ' scaled only when Scale_for_Mtext is True, so callers can keep text
                            ' sizes fixed.
                            If ((Scale <> 1) And (Scale <> 0)) Then
                                If Not ismtext Then
                                    img.ScaleVal = Scale
                                    Call acadnet_Primitive_Scale_ByImage(img)
                                Else
                                    If Scale_for_Mtext Then
                                        img.ScaleVal = Scale
                                        Call acadnet_Primitive_Scale_ByImage(img)
                                    End If

                                End If
                            End If

                            Dim aa As MLeader = TryCast(img.Ent, MLeader)

                            ' The hatch is a separate entity stored on the image. Any failure
                            ' while building it is swallowed without undoing the main entity.
                            If Not img.HatchEnt Is Nothing Then
                                Try
                                    Dim cHatch = img.HatchEnt
                                    If img.HatchTypeName <> "" Then
                                        Dim hType As HatchPatternType = HatchPatternType.CustomDefined
                                        ' The pattern is set again after PatternScale changes
                                        ' because AutoCAD only regenerates the pattern geometry on
                                        ' SetHatchPattern.
                                        cHatch.SetHatchPattern(hType, img.HatchTypeName)

                                        If Not img.HatchScale = 1 And Not img.HatchScale = 0 Then
                                            cHatch.PatternScale = img.HatchScale
                                        End If

                                        cHatch.SetHatchPattern(hType, img.HatchTypeName)
                                        cHatch.PatternAngle = img.Ang
                                    End If

                                    ' The hatch is appended to the database before its loops are
                                    ' added, since building loops from object ids works on a
                                    ' database-resident hatch.
                                    Dim idHatc As ObjectId = btr.AppendEntity(cHatch)
                                    retColl.Add(idHatc)
                                    trans.AddNewlyCreatedDBObject(cHatch, True)

                                    ' The main entity becomes the outer loop, and the outline
                                    ' entities become loops of type External inside it. When
                                    ' OutEntsForHatch is present it replaces OutEntForHatch
                                    ' entirely, because idColl is cleared first.
                                    If Not img.OutEntForHatch Is Nothing Or
                                        Not img.OutEntsForHatch Is Nothing Then

                                        Dim idsMain() As ObjectId = {idEnt}
                                        Dim idCollMain As ObjectIdCollection = New ObjectIdCollection(idsMain)

                                        Dim idColl As New List(Of ObjectId)
                                        If Not img.OutEntForHatch Is Nothing Then idColl.Add(img.OutEntForHatch.ObjectId)
                                        If Not img.OutEntsForHatch Is Nothing Then
                                            idColl.Clear()
                                            For Each z In img.OutEntsForHatch
                                                idColl.Add(z.ObjectId)
                                            Next
                                        End If

                                        ' Overrides the angle from img.Ang: every pattern except
                                        ' "ANSI35" is drawn at 45 degrees (π/4) whenever outline
                                        ' entities are used.
                                        If cHatch.PatternName <> "ANSI35" Then cHatch.PatternAngle = Math.PI / 4

                                        Call acadnet_CreateImage_Hath_LoopsObj(cHatch, idCollMain, HatchLoopTypes.Default)

                                        ' One try covers all hole loops, so the first failing loop
                                        ' stops the remaining ones while keeping those already
                                        ' added.
                                        Try
                                            For Each zid In idColl.ToArray
                                                Dim idsHole() As ObjectId = {zid}
                                                Dim idCollHole As ObjectIdCollection = New ObjectIdCollection(idsHole)
                                                Call acadnet_CreateImage_Hath_LoopsObj(cHatch, idCollHole, HatchLoopTypes.External)
                                            Next
                                        Catch ex As Exception

                                        End Try

                                    Else
                                        Dim idsMain() As ObjectId = {idEnt}
                                        Dim idCollMain As ObjectIdCollection = New ObjectIdCollection(idsMain)
                                        Call acadnet_CreateImage_Hath_LoopsObj(cHatch, idCollMain, HatchLoopTypes.Default)
                                    End If

                                    If Not img.HatchLayerName = "" Then
                                        Call acadnet_primitive_SetLayer_ByEnt(db, img.HatchLayerName, cHatch)
                                    End If

                                Catch ex As Exception

                                End Try

                            End If

                            ' Bounds are measured after rotation, move and scale, but before any
                            ' explode. Example: extents (2,3)-(5,7) and then (1,4)-(6,6) leave ext
                            ' at x=1, y=3 and base (6,7).
                            Dim Ent As Entity = acadnet_Primitive_GetByID(idEnt, db)
                            Dim ExtEnt As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(idEnt, True, Ent)

                            ext.x = Math.Min(ExtEnt.x, ext.x)
                            ext.y = Math.Min(ExtEnt.y, ext.y)

                            ext.base.x = Math.Max(ExtEnt.base.x, ext.base.x)
                            ext.base.y = Math.Max(ExtEnt.base.y, ext.base.y)

                            ' Requires zentbase to be a block reference whose explode yields only
                            ' MLeader objects. Any other object makes the For Each cast throw, and
                            ' the outer Catch skips the rest of the explode for this image.
                            If img.IsExplode Then
                                Dim bp As BlockReference = zentbase
                                Dim al As New DBObjectCollection
                                bp.Explode(al)
                                Dim imgA As acad_ImageDataPrimitive = Nothing
                                For Each mz As MLeader In al
                                    ' Each leader gets a cloned MText whose contents are txt1,
                                    ' plus a new line with txt2 when txt2 is not blank. The clone
                                    ' is assigned back so the leader uses the new text.
                                    Dim mtext1 As MText = mz.MText.Clone
                                    mtext1.Contents = img.iv_trb.txt1
                                    If img.iv_trb.txt2.Trim <> "" Then
                                        mtext1.Contents += vbNewLine + img.iv_trb.txt2
                                    End If
                                    mz.MText = mtext1
                                    Dim idMt As ObjectId = btr.AppendEntity(mz)
                                    retColl.Add(idMt)
                                    trans.AddNewlyCreatedDBObject(mz, True)
                                    ' The source block reference is erased once, after the first
                                    ' leader is appended; the IsErased check prevents a second
                                    ' Erase.
                                    If Not zentbase.IsErased Then zentbase.Erase()

                                    imgA = New acad_ImageDataPrimitive
                                    imgA.Ent = acadnet_Primitive_GetByID(idMt, db)
                                Next
                                ' Only the image for the last leader produced is handed back
                                ' through addEnts.
                                If (Not addEnts Is Nothing) AndAlso Not imgA Is Nothing Then
                                    addEnts.Add(imgA)
                                End If
                            End If
                        End If

                        ' retExt is written only once a non-null entry is reached. Entries already
                        ' marked isAppend still copy ext without changing it.
                        retExt = ext

                    Catch ex As Exception

                    End Try

                End If
            Next
            trans.Commit()
        End Using
        Finally
        HostApplicationServices.WorkingDatabase = tmpdb
        End Try

    End Sub

    ''' <summary>
    ''' Moves each listed entity by moveXY, which is a displacement and not a target point. A zero
    ''' vector returns at once without opening anything.
    ''' </summary>
    Public Shared Sub acadnet_ImagesCollection_move(ByVal moveXY As piket, ByRef IDs As ObjectIdCollection, ByRef db As Database)

        If (moveXY.x = 0 And moveXY.y = 0) Then Exit Sub
        For i = 0 To IDs.Count - 1
            acadnet_Primitive_move_ByID(IDs(i), moveXY, db)
        Next

    End Sub

    ''' <summary>
    ''' Disposes the Ent of every entry; each entry and its Ent must be non-null, or the loop
    ''' throws.
    ''' </summary>
    Public Shared Sub acadnet_ImagesCollection_dispose(ByRef ents As List(Of acad_ImageDataPrimitive))
        For i = 0 To ents.Count - 1
            ents(i).Ent.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Appends one image in its own committed transaction and returns the new id. It returns the
    ''' default ObjectId when there is no entity.
    ''' </summary>
    Public Shared Function acadnet_primitive_append(ByRef db As Database, ByRef img As acad_ImageDataPrimitive) As ObjectId
        If (img.Ent Is Nothing) Then Return Nothing
        Dim trans As Transaction = db.TransactionManager.StartTransaction()
        Dim res As ObjectId
        Using trans
            Dim bt As BlockTable
            Dim btr As BlockTableRecord
            bt = trans.GetObject(db.BlockTableId, OpenMode.ForWrite)
            btr = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            res = btr.AppendEntity(img.Ent)
            trans.AddNewlyCreatedDBObject(img.Ent, True)
            trans.Commit()
        End Using
        ' Layer and text alignment are applied after the commit, on the entity re-fetched by id.
        ' Failures there are ignored, so the entity stays appended with its defaults.
        Try
            Dim z As Entity = acadnet_Primitive_GetByID(res, Nothing)
            acadnet_primitive_SetLayer_ByImg_2016(db, img, z)
            acadnet_primitive_SetAlignText_ByImg_2016(img, z)
        Catch ex As Exception
        End Try

        ' Marks the image so that a later Append_images call skips it instead of appending it
        ' twice.
        img.isAppend = True
        Return res
    End Function

    ''' <summary>
    ''' Builds a detached Line at z = 0 with the given color and line weight. LayerName is only
    ''' recorded on the image; the layer is applied when the image is appended.
    ''' </summary>
    Public Shared Function acadnet_CreateImage_line(ByVal p1 As piket, ByVal p2 As piket,
                                                    Optional ByVal color As Integer = 0,
                                         Optional ByVal w As LineWeight = -1,
                                         Optional ByVal LayerName As String = "0",
                                         Optional ByVal bName As String = "", Optional ByRef ent As Entity = Nothing) As acad_ImageDataPrimitive
        Dim res As New acad_ImageDataPrimitive
        Dim pnt1 As New Point3d(p1.x, p1.y, 0)
        Dim pnt2 As New Point3d(p2.x, p2.y, 0)
        Dim ln As New Line(pnt1, pnt2)
        _primitive_SetColor_(ln, color)
        ln.LineWeight = w
        res.Ent = ln
        res.LayerName = LayerName
        Return res
    End Function

    ''' <summary>
    ''' Assigns img.LayerName only when acadnet_add_Layer_to_DataBase reports success; otherwise the
    ''' entity keeps its layer. UpgradeOpen is needed because the entity may be open only for read.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLayer_ByImg_2016(ByRef db As Database, ByVal img As acad_ImageDataPrimitive, ByRef Ent As Entity)
        If (Not acadnet_add_Layer_to_DataBase(db, img.LayerName)) Then Exit Sub
        Ent.UpgradeOpen()
        Ent.Layer = img.LayerName
    End Sub

    ''' <summary>
    ''' Works the same way as the image variant, but with an explicit layer name; it is used for
    ''' hatches.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLayer_ByEnt(ByRef db As Database, ByVal LayerName As String, ByRef Ent As Entity)
        If (Not acadnet_add_Layer_to_DataBase(db, LayerName)) Then Exit Sub
        Ent.UpgradeOpen()
        Ent.Layer = LayerName
    End Sub

    ''' <summary>
    ''' Has no effect on anything but DBText. The text's current Position becomes the alignment
    ''' anchor, so the text stays at the point where it was created.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetAlignText_ByImg_2016(ByRef img As acad_ImageDataPrimitive, ByRef Ent As Entity)
        If Not TypeOf (Ent) Is DBText Then Exit Sub
        Ent.UpgradeOpen()
        With CType(Ent, DBText)
            .HorizontalMode = img.horModeText
            .VerticalMode = img.verModeText
            .AlignmentPoint = .Position
        End With
    End Sub

    ''' <summary>
    ''' Changes the width factor only for DBText whose horizontal mode is TextCenter; all other
    ''' texts keep their width factor.
    ''' </summary>
    Public Shared Sub acadnet_primitive_setText_WithFactor_ByImg_2016(ByVal img As acad_ImageDataPrimitive, ByVal WF As Double)

        If Not TypeOf (img.Ent) Is DBText Then Exit Sub
        Select Case img.horModeText
            Case TextHorizontalMode.TextCenter
                img.Ent.UpgradeOpen()
                CType(img.Ent, DBText).WidthFactor = WF
        End Select
    End Sub

    ''' <summary>
    ''' Sets the linetype name on the given entity, or does nothing if it is Nothing. The img
    ''' argument is not read.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLinetype_ByImg(ByRef img As acad_ImageDataPrimitive, ByVal lsName As String, ByRef Ent As Entity)
        If (Ent Is Nothing) Then Exit Sub
        Ent.UpgradeOpen()
        Ent.Linetype = lsName
    End Sub

    ''' <summary>
    ''' Builds a detached DBText image. A blank or Nothing string becomes the placeholder text in
    ''' color 1; when Trim throws on Nothing, the Catch supplies the placeholder. The alignment
    ''' modes are only stored on the image and are applied when it is appended.
    ''' </summary>
    Public Shared Function acadnet_CreateImage_Text(ByVal pos As piket, ByVal s As String, ByVal H As Double,
                                                    ByVal rot As Double, Optional ByVal modeHor As TextHorizontalMode = TextHorizontalMode.TextLeft, Optional ByVal modeVer As TextVerticalMode = TextVerticalMode.TextBase, Optional ByVal aColorIndex As Integer = 0, Optional ByVal LayerName As String = "0",
                                                    Optional ByVal SetQ As Boolean = True, Optional ByVal SetWF As Boolean = True) As acad_ImageDataPrimitive

        Try
            If (s.Trim = "") Then s = "нет значения"
        Catch ex As Exception
            s = "нет значения"
        End Try
        If (s = "нет значения") Then aColorIndex = 1
        If (s.Trim = "") Then Return Nothing
        Dim res As New acad_ImageDataPrimitive

        Dim t As DBText = Nothing

        ' When a clone handle is set, the text is cloned from that object in DbOut_ and keeps its
        ' height, width factor and oblique. Only the string, color, rotation and position are
        ' replaced.
        If (psm_ac.PanelCommands.Commander.txtCloneHndl <> "") Then
            t = acadnet_Primitive_GetByHandle(psm_ac.PanelCommands.Commander.txtCloneHndl, psm_ac.PanelCommands.Commander.DbOut_).Clone
        Else
            t = New DBText
        End If

        t.TextString = s
        _primitive_SetColor_(t, aColorIndex)

        If (psm_ac.PanelCommands.Commander.txtCloneHndl = "") Then
            t.Height = H
            If (SetWF) Then t.WidthFactor = psm_Vars.psmSettings.txtWithFactor
            t.Rotation = rot
            t.Position = New Point3d(pos.x, pos.y, 0.0)
            ' The oblique setting is given in degrees and converted to radians; for example, 15
            ' becomes 15·π/180 ≈ 0.2618.
            If (SetQ) Then t.Oblique = (Math.PI * psm_Vars.psmSettings.txtNaklon / 180.0)
        Else
            t.Rotation = rot
            t.Position = New Point3d(pos.x, pos.y, 0.0)
        End If

        res.ColorIndex = aColorIndex
        res.horModeText = modeHor
        res.verModeText = modeVer
        res.Ent = CType(t, Entity)
        res.LayerName = LayerName
        Return res

    End Function

    ''' <summary>
    ''' Returns the id of the named text style, or of "Standard" when the name is absent. If an
    ''' exception occurs, the function falls through and returns the default ObjectId.
    ''' </summary>
    Public Shared Function acadnet_TextStyle_GetIDByName_FromDatabase(ByVal db As Database, ByVal sName As String) As ObjectId

        Try
            Dim retID As ObjectId

            Using trans As Transaction = db.TransactionManager.StartTransaction()

                Dim needTextStyle As TextStyleTableRecord = Nothing

                Dim needTextStyleTable As TextStyleTable =
                                trans.GetObject(db.TextStyleTableId, OpenMode.ForRead)

                If (needTextStyleTable.Has(sName)) Then

                    needTextStyle =
                    trans.GetObject(needTextStyleTable(sName), OpenMode.ForRead)

                Else
                    needTextStyle =
                    trans.GetObject(needTextStyleTable("Standard"), OpenMode.ForRead)

                End If
                retID = needTextStyle.ObjectId
                trans.Commit()
            End Using


            Return retID
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Moves the image's entity, and its hatch if present, by MovePnt treated as an XY displacement
    ''' with z set to 0. The entity must already belong to a database, because its Database supplies
    ''' the transaction.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_move_ByImage(ByVal img As acad_ImageDataPrimitive)
        Dim db As Database = img.Ent.Database
        Dim pnt As piket = img.MovePnt
        Using trans As Transaction = db.TransactionManager.StartTransaction()
            Dim t1 As Matrix3d = Matrix3d.Displacement(New Vector3d(pnt.x, pnt.y, 0))
            img.Ent.UpgradeOpen()
            Call img.Ent.TransformBy(t1)
            If Not img.HatchEnt Is Nothing Then
                img.HatchEnt.UpgradeOpen()
                Call img.HatchEnt.TransformBy(t1)
                img.HatchEnt.PatternScale = img.HatchEnt.PatternScale

            End If
            trans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Moves Ent by movePnt as an XY displacement. The transaction is committed even after an
    ''' exception, so any change made before the failure is kept and the exception is not passed on.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_move_ByEnt(ByVal Ent As Entity, ByVal movePnt As piket)
        Dim db As Database = Ent.Database
        Dim pnt As piket = movePnt
        Using trans As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim t1 As Matrix3d = Matrix3d.Displacement(New Vector3d(pnt.x, pnt.y, 0))
                Ent.UpgradeOpen()
                Call Ent.TransformBy(t1)
                trans.Commit()
            Catch ex As Exception
                trans.Commit()
            End Try
        End Using
    End Sub

End Class
