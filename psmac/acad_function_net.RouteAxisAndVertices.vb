' Reads polyline geometry from the drawing into piket chains and edits polyline vertices and block
' attributes through document-locked transactions. The main path,
' acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA, resolves a handle to an entity. A 3D polyline
' is first replaced by a new 2D copy. Short segments are stripped with the vertex-removal helper,
' and then each vertex is walked through acadnet_primitive_LOAD_2D_POINTS_PL, which expands arc
' segments into point runs. The other helpers open their own transaction per call and always
' commit, so their edits are written to the database as soon as each call returns.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices
Imports milania
Imports milania.c_psm_functions
Imports obmevel.psm_knl
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d, Point2d = Autodesk.AutoCAD.Geometry.Point2d
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_User

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Units

Imports obmevel.psm_knl.psm_Declars

Imports TDV = Autodesk.AutoCAD.DatabaseServices
Imports TR = Autodesk.AutoCAD.Runtime
Imports TG = Autodesk.AutoCAD.Geometry
Imports TCol = Autodesk.AutoCAD.Colors

Partial Public Class acad_function_net


    ''' <summary>
    ''' Appends the point or points for the segment starting at vertex _IND to retArr. If retArr is
    ''' Nothing, the first point becomes the head piket and later points are added to it. When
    ''' IsLatsLoadSigment is True the segment is never expanded as an arc, even if it is one, and
    ''' only the vertex itself is added.
    ''' </summary>
    Public Shared Sub acadnet_primitive_LOAD_2D_POINTS_PL(ByVal net_pl As Polyline, ByVal _IND As Integer, ByVal _DIST_ARC As Double, ByRef retArr As psm_Kernel.piket, ByVal IsLatsLoadSigment As Boolean)
        If acadnet_Primitive_SegmentIsArc(net_pl, _IND) And Not IsLatsLoadSigment Then
            Dim maxarclen As Double = 0.0#
            ' _DIST_ARC is the point spacing passed to the arc sampler, which also reports a
            ' length through maxarclen. Half of that length is stored on every generated piket as
            ' ArcLen2.
            Dim pnm_arc As arrPikets = acadnet_Primitive_GetArcPoints_3(net_pl, _IND, _DIST_ARC, maxarclen)
            maxarclen /= 2.0#

            If pnm_arc IsNot Nothing Then
                Dim jj As Integer = 0
                Dim arc_rot As CircularArc3d = net_pl.GetArcSegmentAt(_IND)
                Dim rgtarc1 As Teigha.DatabaseServices.Arc = Nothing
                Dim rgtarc2 As Teigha.DatabaseServices.Arc = Nothing
                If arc_rot IsNot Nothing Then
                    c_psm_functions.GetArc2(arc_rot, rgtarc1, rgtarc2)
                End If
                ' With no head yet, the first arc point becomes the head and jj = 1 makes the loop
                ' skip it. Otherwise every arc point, including index 0, is appended.
                If retArr Is Nothing Then
                    retArr = New piket(pnm_arc.Item(0).x, pnm_arc.Item(0).y, Nothing, Nothing, Nothing, Nothing, "", False)
                    retArr.ArcLen2 = maxarclen
                    retArr.isArcPiket = True
                    retArr.ArcData = rgtarc1.Clone
                    jj = 1
                End If
                For i As Integer = jj To pnm_arc.Count - 1
                    Dim speg As psm_Kernel.piket = New psm_Kernel.piket(pnm_arc.Item(i).x, pnm_arc.Item(i).y, Nothing, Nothing, Nothing, Nothing, "", False)
                    speg.isArcPiket = True
                    speg.ArcLen2 = maxarclen
                    ' Only the point at index 0 carries rgtarc1. Every later point of the run
                    ' carries rgtarc2. Each piket gets its own clone, so the originals can be
                    ' disposed just below.
                    If i = 0 Then
                        speg.ArcData = rgtarc1.Clone
                    Else
                        speg.ArcData = rgtarc2.Clone
                    End If
                    retArr.Add(speg)
                Next

                If rgtarc1 IsNot Nothing Then rgtarc1.Dispose()
                If rgtarc2 IsNot Nothing Then rgtarc2.Dispose()
                If arc_rot IsNot Nothing Then arc_rot.Dispose()
            End If

        Else
            ' Straight segment, or a final vertex: only the vertex position is taken, with no
            ' height or other data.
            Dim tmppoint2d As Point2d = net_pl.GetPoint2dAt(_IND)

            Dim tmppik As New piket(tmppoint2d.X, tmppoint2d.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            If retArr Is Nothing Then
                retArr = tmppik
            Else
                retArr.Add(tmppik)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True for a lightweight Polyline or a Polyline3d. For any other entity, a non-empty
    ''' ErrMsg is shown in a message box, and an empty ErrMsg keeps the check silent.
    ''' </summary>
    Public Shared Function acadnet_Primitive_IsPolyLine(ByVal ObjEnt As Entity, ByVal ErrMsg As String) As Boolean
        acadnet_Primitive_IsPolyLine = False
        If TypeOf ObjEnt Is Polyline Or TypeOf ObjEnt Is Polyline3d Then
            acadnet_Primitive_IsPolyLine = True
        Else
            If ErrMsg <> "" Then
                psm_Msg_Box(ErrMsg, MsgBoxStyle.OkOnly, "ПС Профиль")
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies every vertex of pl3d into pik3d, keeping each Z as a height with an undetermined
    ''' description. It then draws a 2D polyline from those points on the same layer, and h receives
    ''' the handle of the new polyline.
    ''' </summary>
    Public Shared Sub acadnet_primitive_polyline_3d_to_2d(ByVal pl3d As Polyline3d, ByRef pik3d As piket, ByRef h As String)
        If pl3d IsNot Nothing Then
            Dim doc As Document = acadnet_document_Get()
            Dim tmpdb As Teigha.DatabaseServices.Database = doc.Database
            Using DocLock As DocumentLock = doc.LockDocument()
                Using ObjTR As Transaction = tmpdb.TransactionManager.StartTransaction
                    ' Enumerating a Polyline3d yields vertex ObjectIds, so each vertex is opened
                    ' read-only in this transaction to get its position.
                    For Each pId As ObjectId In pl3d

                        Dim acadVert As PolylineVertex3d = ObjTR.GetObject(pId, OpenMode.ForRead)
                        Dim ptRes As Point3d = acadVert.Position

                        If pik3d Is Nothing Then
                            pik3d = New piket(ptRes.X, ptRes.Y, New descrH(ptRes.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                        Else
                            pik3d.Add(New piket(ptRes.X, ptRes.Y, New descrH(ptRes.Z, "не определен"), Nothing, Nothing, Nothing, "", False))
                        End If
                    Next
                    ObjTR.Commit()
                End Using
            End Using
            h = acadnet_add_polyLine2d(pik3d, False, False, "", pl3d.Layer, 0, 1.0#, 0.0#, 0.0#)

        End If
    End Sub

    ''' <summary>
    ''' Returns the head piket of the polyline's vertices, with arcs expanded, and sets RetCodeErr
    ''' to 0 on success. RetCodeErr is 1 when the handle is not a polyline and 2 when a remaining
    ''' segment is not longer than IgnoreLen; both failures return Nothing. Any short segment also
    ''' appends the layer and a description to ReportMsg.
    ''' </summary>
    Shared Function acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(ByVal H As String, ByVal IgnoreLen As Double, ByRef RetCodeErr As Integer, ByVal OutMsg As Boolean, Optional ByVal Virtual As Boolean = False, Optional ByRef ReportMsg As String = "", Optional ByVal Db As Teigha.DatabaseServices.Database = Nothing) As piket

        Dim TmpEnt10 As Entity = Nothing

        Dim FlErr As Boolean = False

        ' The outer loop runs at most twice. A 3D polyline is converted, H is replaced with the
        ' handle of the new 2D polyline, and the loop repeats to take the 2D branch. Every other
        ' path exits on the first pass.
        Do

            If Db Is Nothing Then
                TmpEnt10 = acadnet_Primitive_GetByHandle(H, Nothing, False)
            Else
                TmpEnt10 = acadnet_Primitive_GetByHandle(H, Db)
            End If

            If acadnet_Primitive_IsPolyLine(TmpEnt10, "") Then

                If TypeOf TmpEnt10 Is Polyline3d Then
                    Dim pl3d As Polyline3d = TmpEnt10
                    ' Lastpik3d collects the 3D vertices, including their heights. Its ID is set
                    ' to the handle of the new 2D polyline.
                    acadnet_primitive_polyline_3d_to_2d(pl3d, Lastpik3d, H)
                    Lastpik3d.ID = H
                    Continue Do
                Else
                    Dim TmpPL As Polyline = TmpEnt10

                    Dim pnt2d0 As Point2d = TmpPL.GetPoint2dAt(0)

                    Dim retPiket As New piket(pnt2d0.X, pnt2d0.Y, Nothing, Nothing, Nothing, Nothing, "", False)

                    Dim TmpLayer As String = ""

                    Dim iterator As Integer = 1

                    ' The walk normally starts at vertex 1 because vertex 0 is already the head
                    ' piket. If the first segment is an arc or circle, it starts at 0 so that
                    ' segment gets expanded too.
                    Dim ArcOrCircl0 As Boolean = acadnet_Primitive_SegmentIsArc(TmpPL, 0) Or acadnet_Primitive_SegmentIsCir(TmpPL, 0)
                    If ArcOrCircl0 Then iterator = 0

                    Dim k As Integer = TmpPL.NumberOfVertices()

                    Dim cNearVert As New List(Of Integer)()

                    ' Scanning from the last segment down records indices in descending order.
                    ' Removing them in that order leaves the lower indices still queued pointing
                    ' at the same vertices. For example, with near vertices 4 and 2, removing 4
                    ' first does not shift vertex 2.
                    For i As Integer = k - 1 To 1 Step -1
                        Dim p1 As Point2d = TmpPL.GetPoint2dAt(i)
                        Dim p0 As Point2d = TmpPL.GetPoint2dAt(i - 1)

                        Dim len2d As Double = p1.GetDistanceTo(p0)
                        ' This test is a strict less-than, while the later check below rejects
                        ' segments whose rounded length is not greater than IgnoreLen. A segment
                        ' exactly IgnoreLen long (for example 1.0 with IgnoreLen 1.0) is kept here
                        ' and then rejected below with code 2.
                        If len2d < IgnoreLen Then
                            cNearVert.Add(i)
                        End If
                    Next

                    For Each rm_ind As Integer In cNearVert
                        acadnet_primitive_RemoveVertexFromPolyLine(rm_ind, TmpPL.ObjectId)
                    Next

                    Dim lastlen As Double

                    ' The loop ends when reading vertex iterator fails past the last vertex. For
                    ' example, with 4 vertices and a straight first segment, vertices 1, 2 and 3
                    ' are added, and at iterator 4 GetPoint2dAt(4) throws and exits.
                    Do

                        Dim flIgnore As Boolean = False

                        If iterator > 0 Then
                            Try
                                Dim p1 As Point2d = TmpPL.GetPoint2dAt(iterator - 1)
                                Dim p2 As Point2d = TmpPL.GetPoint2dAt(iterator)
                                Dim psm_p1 As New piket(p1.X, p1.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                Dim psm_p2 As New piket(p2.X, p2.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                Dim len2d As Double = MakeLine(psm_p1, psm_p2).Len(Nothing)

                                lastlen = len2d

                            Catch ex As Exception
                                Exit Do
                            End Try
                        Else
                            ' Iterator 0 has no previous vertex, so a length of 1.0 is used to let
                            ' the first arc pass the length check.
                            lastlen = 1.0#
                        End If

                        ' Only probes whether a next vertex exists. At the last vertex flIgnore
                        ' becomes True, so that vertex is added as a plain point and never
                        ' expanded as an arc.
                        Try
                            Dim numc As Point2d = TmpPL.GetPoint2dAt(iterator + 1)
                        Catch ex As Exception
                            flIgnore = True
                        End Try

                        ' An active trassa whose VirtualAXE is 1 switches on virtual mode. Once
                        ' switched on, virtual mode stays on for the remaining vertices of this
                        ' call.
                        If Not Virtual And ActiveTrassa IsNot Nothing Then
                            Virtual = ActiveTrassa.VirtualAXE = 1
                        End If

                        ' In virtual mode segment lengths are scaled by 5 before the check. A 0.3
                        ' segment with IgnoreLen 1.0 then counts as 1.5 and passes.
                        If Virtual Then
                            lastlen *= 5.0#
                        End If

                        ' The length is rounded to two decimals before comparing. With IgnoreLen
                        ' 0.5, a length of 0.504 rounds to 0.5 and is rejected.
                        If Math.Round(lastlen, 2) > IgnoreLen Then

                            Dim vertexX As Double = TmpPL.GetPoint2dAt(iterator).X

                            If Virtual Then vertexX *= 5.0#

                            ' Any failure while loading one segment is swallowed, so that vertex
                            ' is simply missing from the result and the walk continues.
                            Try
                                acadnet_primitive_LOAD_2D_POINTS_PL(TmpPL,
                                                                iterator,
                                                                1.0#, retPiket, flIgnore)
                            Catch ex As Exception

                            End Try

                        Else
                            ReportMsg &= "Пр. сеть: """ & TmpEnt10.Layer & """" & vbNewLine
                            ' Records the failing vertex pair for the message built after the
                            ' loop. The text reads "between vertices N and N+1, less than"
                            ' followed by IgnoreLen.
                            TmpLayer = "между " & iterator & " и " & iterator + 1 & " вершинами менее "
                            FlErr = True
                            Exit Do
                        End If

                        iterator += 1

                    Loop

                    If FlErr Then
                        ReportMsg &= "длина отрезков " & TmpLayer.ToString & IgnoreLen.ToString & " единиц AutoCAD."
                        If OutMsg Then
                            psm_Msg_Box("Длина отрезков оси пр. сети " & TmpLayer & IgnoreLen & " единиц AutoCAD. Ось не будет добавлена в систему Профиль.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        End If
                        RetCodeErr = 2

                        acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA = Nothing
                        Exit Function
                    Else
                        RetCodeErr = 0
                    End If

                    retPiket.ID = H
                    acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA = retPiket
                    Exit Function
                End If

            End If

            RetCodeErr = 1
            Exit Do
        Loop

        acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA = Nothing

    End Function

    ''' <summary>
    ''' Returns the text of the first attribute of blk. Any exception, such as a block with no
    ''' attributes, yields an empty string.
    ''' </summary>
    Shared Function acadnet_primitive_GetAttributeValFromBlockRef(ByVal blk As BlockReference) As String
        Try
            Dim attrID As ObjectId = blk.AttributeCollection(0)
            Dim attrLayer As String = ""
            Dim attrclass As piket = Nothing
            Dim attr As AttributeReference = acadnet_Primitive_GetByID(attrID, Nothing, attrLayer, attrclass)
            acadnet_primitive_GetAttributeValFromBlockRef = attr.TextString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds a piket at the start point of the first Line found in the exploded block, named with
    ''' the block's first attribute value. Returns Nothing when the block contains no line.
    ''' </summary>
    Shared Function acadnet_primitive_getVynoska_dataAsPiket(ByVal blk As BlockReference) As piket
        Dim bCollection As New DBObjectCollection
        Dim net_piket As piket = Nothing
        Try
            blk.Explode(bCollection)
            For Each ent As Entity In bCollection
                If ent IsNot Nothing AndAlso TypeOf ent Is Line Then
                    Dim ln As Line = ent
                    net_piket = New piket(ln.StartPoint.X, ln.StartPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)

                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try

        ' Explode produces new objects that are not in the database, so each one is disposed here
        ' whether or not the search succeeded.
        For Each obj As DBObject In bCollection
            If obj IsNot Nothing Then obj.Dispose()
        Next

        Dim namevyn As String = acadnet_primitive_GetAttributeValFromBlockRef(blk)
        If net_piket IsNot Nothing Then net_piket.Name = namevyn

        Return net_piket

    End Function


    ''' <summary>
    ''' Maps an AutoCAD Color Index to a Color. Returns Nothing if the index does not fit a Short or
    ''' is rejected by FromColorIndex.
    ''' </summary>
    Public Shared Function acadnet_convert_color(ByVal indexColor As Integer) As Color
        Try
            Return Color.FromColorIndex(ColorMethod.ByAci, CShort(indexColor))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a vertex at index with zero bulge and zero widths. The transaction is committed even
    ''' when the insert fails, so a failed call leaves the polyline unchanged and raises nothing.
    ''' </summary>
    Public Shared Sub acadnet_primitive_InsertVertexToPolyLine(ByVal index As Integer, ByVal pnt As piket, ByVal ID As ObjectId)
        Dim pDoc As Document = acadnet_document_Get()
        Dim tmpdb As Teigha.DatabaseServices.Database = pDoc.Database

        Using DocLock As DocumentLock = pDoc.LockDocument()

            Using objTR As Transaction = tmpdb.TransactionManager.StartTransaction
                Try
                    Dim ObjPL3d As TDV.Entity = objTR.GetObject(ID, OpenMode.ForWrite, False, True)
                    ObjPL3d.UpgradeOpen()
                    DirectCast(ObjPL3d, Teigha.DatabaseServices.Polyline).AddVertexAt(index, New Point2d(pnt.X, pnt.Y), 0, 0, 0)
                    objTR.Commit()


                Catch ex As Exception

                    objTR.Commit()
                End Try
            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Moves vertex index to p2d. Errors such as a bad index or a non-Polyline entity are
    ''' swallowed, and the transaction always commits.
    ''' </summary>
    Public Shared Sub acadnet_primitive_EditVertex2D_ToPolyLine(ByVal index As Integer, ByVal p2d As Point2d, ByVal ID As ObjectId)
        Dim pDoc As Document = acadnet_document_Get()
        Dim tmpdb As Teigha.DatabaseServices.Database = pDoc.Database

        Using DocLock As DocumentLock = pDoc.LockDocument()

            Using objTR As Transaction = tmpdb.TransactionManager.StartTransaction
                Try
                    Dim ObjPL3d As TDV.Entity = objTR.GetObject(ID, OpenMode.ForWrite, False, True)
                    ObjPL3d.UpgradeOpen()
                    DirectCast(ObjPL3d, Teigha.DatabaseServices.Polyline).SetPointAt(index, p2d)

                Catch ex As Exception

                End Try
                objTR.Commit()
            End Using

        End Using
    End Sub

    ''' <summary>
    ''' Removes one vertex. Failures are swallowed and the transaction always commits, so callers
    ''' cannot tell whether the vertex was removed.
    ''' </summary>
    Public Shared Sub acadnet_primitive_RemoveVertexFromPolyLine(ByVal index As Integer, ByVal ID As ObjectId)
        Dim pDoc As Document = acadnet_document_Get()
        Dim tmpdb As Teigha.DatabaseServices.Database = pDoc.Database

        Using DocLock As DocumentLock = pDoc.LockDocument()

            Using objTR As Transaction = tmpdb.TransactionManager.StartTransaction

                Try
                    Dim ObjPL3d As TDV.Entity = objTR.GetObject(ID, OpenMode.ForWrite, False, True)
                    ObjPL3d.UpgradeOpen()
                    DirectCast(ObjPL3d, Teigha.DatabaseServices.Polyline).RemoveVertexAt(index)

                Catch ex As Exception

                End Try
                objTR.Commit()
            End Using

        End Using
    End Sub

    ''' <summary>
    ''' Removes each listed index in list order inside one transaction, and each removal sees the
    ''' polyline as left by the previous ones. A descending list like [3, 1] removes original
    ''' vertices 3 and 1. The list [1, 3] would remove original vertices 1 and 4.
    ''' </summary>
    Public Shared Sub acadnet_primitive_RemoveVertexFromPolyLine_1(ByVal index As List(Of Integer), ByVal ID As ObjectId)
        Dim pDoc As Document = acadnet_document_Get()
        Dim tmpdb As Teigha.DatabaseServices.Database = pDoc.Database

        Using DocLock As DocumentLock = pDoc.LockDocument()

            Using objTR As Transaction = tmpdb.TransactionManager.StartTransaction

                For i As Integer = 0 To index.Count - 1
                    Try
                        Dim ObjPL3d As TDV.Entity = objTR.GetObject(ID, OpenMode.ForWrite, False, True)
                        ObjPL3d.UpgradeOpen()
                        DirectCast(ObjPL3d, Teigha.DatabaseServices.Polyline).RemoveVertexAt(index.Item(i))

                    Catch ex As Exception

                    End Try
                Next

                objTR.Commit()
            End Using

        End Using
    End Sub


    ''' <summary>
    ''' For each AttributeDefinition in the block definition NameBlock, creates a new
    ''' AttributeReference holding SetTextVal. That reference is appended to the definition and to
    ''' blkRef's attribute collection. The catch still commits, so objects added before an error are
    ''' kept before the error is shown.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetAttributeText(ByVal blkRef As BlockReference, ByVal SetTextVal As String, ByVal NameBlock As String)
        Dim p_doc As Document = acadnet_document_Get()
        Dim DbTdv As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()

        Dim newAttr As New AttributeReference
        Using DocLock As DocumentLock = p_doc.LockDocument()
            Using objTr As Transaction = DbTdv.TransactionManager.StartTransaction
                Try


                    Dim bTable As BlockTable = objTr.GetObject(DbTdv.BlockTableId, TDV.OpenMode.ForRead)
                    Dim btRecord As BlockTableRecord = objTr.GetObject(bTable(BlockTableRecord.ModelSpace), TDV.OpenMode.ForWrite)

                    If bTable.Has(NameBlock) Then
                        Dim btblock As BlockTableRecord = objTr.GetObject(bTable(NameBlock), TDV.OpenMode.ForWrite)
                        For Each id As ObjectId In btblock
                            Dim TEnt As Entity = objTr.GetObject(id, TDV.OpenMode.ForRead)

                            If TypeOf TEnt Is AttributeDefinition Then
                                Dim dadat As AttributeDefinition = TEnt
                                newAttr = New AttributeReference
                                newAttr.TextString = SetTextVal

                                btblock.AppendEntity(newAttr)
                                blkRef.AttributeCollection.AppendAttribute(newAttr)
                                objTr.AddNewlyCreatedDBObject(newAttr, True)

                            End If
                        Next
                    Else
                        psm_Msg_Box("not def block", MsgBoxStyle.OkOnly, "ПС Профиль")
                    End If
                    objTr.Commit()
                Catch ex As Exception
                    objTr.Commit()
                    psm_Msg_Box(ex.Message & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Prompts the user for a point. retPnt is replaced only when the prompt returns OK, and
    ''' otherwise keeps its previous value. Any exception is reported as PromptStatus.Error.
    ''' </summary>
    Public Function ct_getPoint(ByVal usermsg As String, ByRef retPnt As piket) As PromptStatus

        Dim res As PromptStatus

        Try
            Dim prpoint As PromptPointResult = Application.DocumentManager.MdiActiveDocument.Editor.GetPoint(usermsg)

            If prpoint.Status = PromptStatus.OK Then
                retPnt = New piket(prpoint.Value.X, prpoint.Value.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            End If

            res = prpoint.Status
            Return res
        Catch ex As Exception
            Return PromptStatus.Error

        End Try

    End Function

    ''' <summary>
    ''' Counts vertices by reading GetPoint2dAt with increasing indices until it throws. The index
    ''' that failed equals the vertex count, so an empty polyline gives 0.
    ''' </summary>
    Public Shared Function acadnet_primitive_getVertexCount(ByVal pl As Teigha.DatabaseServices.Polyline) As Integer
        Dim cntr As Integer = 0
        Do
            Try
                Dim tPnt As Point2d = pl.GetPoint2dAt(cntr)
                cntr += 1
            Catch ex As Exception
                Return cntr
            End Try
        Loop

    End Function

    ''' <summary>
    ''' FindFile resolves the document's name to the full path of its drawing file.
    ''' </summary>
    Shared Function DrawingPath_ActiveDoc() As String
        Dim ADoc As Document = Application.DocumentManager.MdiActiveDocument
        Return HostApplicationServices.Current.FindFile(ADoc.Name, ADoc.Database, FindFileHint.Default)
    End Function

    Shared Function DrawingPathByDoc(ByVal doc As Document) As String
        Return HostApplicationServices.Current.FindFile(doc.Name, doc.Database, FindFileHint.Default)
    End Function

    Shared Sub acad_add_Point(ByVal x As Double, ByVal y As Double, ByVal z As Double)


    End Sub

    ''' <summary>
    ''' Loads H into the shared Treangles collection only when it is a 2D polyline on a triangle
    ''' layer. A triangle layer is the configured one, "_PSM_RED_TREANG", or one accepted by
    ''' IsOterSloys_treang. The load is always done with flRedTrg False.
    ''' </summary>
    Shared Sub acad_TreangsBlack_Add(ByVal H As String, ByVal OBJSLOY As String, ByRef YC As Integer)


        If acad_Primitive_Is2dPoly(acadnet_Primitive_GetByHandle(H, Nothing, False), "") And
            (OBJSLOY = psmSettings.wsTreangles Or OBJSLOY = "_PSM_RED_TREANG" Or
            IsOterSloys_treang(OBJSLOY)) Then
            acad_Treang_Load_to_collecton(Treangles, H, False, YC)
        End If

    End Sub

    ''' <summary>
    ''' Loads the polyline with ignore length 0.0 and tags the result with the triangle handle. The
    ''' result is added to ret only when loading returns code 0 and reading its xdata succeeds.
    ''' </summary>
    Shared Sub acad_Treang_Load_to_collecton(ByRef ret As arrPikets, ByVal H As String, ByVal flRedTrg As Boolean, ByRef YC As Integer)
        Dim RetCodeErr As Integer = 0
        Dim trglastpik As piket = acad_Primitive_Load_CoordPolyLine2D(H, 0.0#, RetCodeErr, False, flRedTrg, True, False, False)
        If RetCodeErr = 0 Then
            trglastpik.ID_trg = H
            If acadnet_Treang_GetXdata(trglastpik, flRedTrg, YC, "") Then
                ret.Add(trglastpik)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 when the two pikets coincide in 2D at rnd-digit precision, and 0 otherwise.
    ''' </summary>
    Public Shared Function Valid_XY(ByRef p1 As piket, ByRef p2 As piket, ByVal rnd As Integer) As Integer
        If p1.PntEqual2D(p2, rnd, 0.0#) = True Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Class
