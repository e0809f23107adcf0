' Helpers that find drawing entities by hexadecimal handle text or by ObjectId and then read or
' change them: color, linetype, lineweight and polyline width. Other helpers test intersections,
' sample points along an arc and rebuild a Trassa network from stored Xrecord strings. Each method
' opens and commits its own transaction. Most methods swallow exceptions, so on failure they
' return Nothing or False, or leave the entity as it was. When a method fetches the active
' document itself, it locks that document; when a Database is passed in, no lock is taken. The
' shared flag psm_Vars.AsCloneAcadEntity decides whether lookups hand back clones or the opened
' objects.
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging

#If nanoCad Then
Imports HostMgd.ApplicationServices
Imports HostMgd.EditorInput
Imports Teigha.Colors
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD
#End If
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global

Partial Public Class acad_function_net
    ''' <summary>
    ''' Sets the color of the entity whose handle text is H, mapping cVal through
    ''' _primitive_SetColor_; an empty H does nothing. If no db is passed, the active document is
    ''' locked, and the ByRef db receives that document's Database for the caller. If Doc1 is
    ''' passed, Doc1 is locked but the transaction runs on db, so db must belong to Doc1. If only db
    ''' is passed, no lock is taken. Bad hex, an unknown handle or a non-entity object is swallowed
    ''' in every branch.
    ''' </summary>
    Shared Sub acadnet_Primitive_SetColor(ByVal H As String, ByVal cVal As Integer, Optional ByRef db As Database = Nothing, Optional ByRef Doc1 As Document = Nothing)
        If H <> "" Then
            If db Is Nothing Then
                Dim doc As Document = acadnet_document_Get()
                db = doc.Database
                Using doc.LockDocument
                    Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                        Try
                            ' The handle text is parsed as hexadecimal, so "2A3" becomes 675.
                            Dim Handle As Int64 = Convert.ToInt64(H, 16)
                            Dim myHandle As New Handle(Handle)
                            Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                            ' Erased objects are not opened, but entities on locked layers are
                            ' forced open; CType throws for a non-entity, which the Catch turns
                            ' into a no-op.
                            Dim ent As Entity = CType(Trans1.GetObject(ObjId, OpenMode.ForWrite, False, True), Entity)
                            If ent IsNot Nothing Then
                                ent.UpgradeOpen()
                                _primitive_SetColor_(ent, cVal)
                            End If
                        Catch ex As Exception

                        End Try
                        ' Commit sits outside the Try, so the transaction is committed even after
                        ' a failure.
                        Trans1.Commit()
                    End Using
                End Using
            ElseIf Doc1 IsNot Nothing Then
                Using Doc1.LockDocument
                    Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                        Try
                            Dim Handle As Int64 = Convert.ToInt64(H, 16)
                            Dim myHandle As New Handle(Handle)
                            Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                            Dim ent As Entity = CType(Trans1.GetObject(ObjId, OpenMode.ForWrite, False, True), Entity)
                            If ent IsNot Nothing Then
                                ent.UpgradeOpen()
                                _primitive_SetColor_(ent, cVal)
                            End If
                        Catch ex As Exception

                        End Try
                        Trans1.Commit()
                    End Using
                End Using
            Else
                Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        Dim Handle As Int64 = Convert.ToInt64(H, 16)
                        Dim myHandle As New Handle(Handle)
                        Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                        Dim ent As Entity = CType(Trans1.GetObject(ObjId, OpenMode.ForWrite, False, True), Entity)
                        If ent IsNot Nothing Then
                            ent.UpgradeOpen()
                            _primitive_SetColor_(ent, cVal)
                        End If
                    Catch ex As Exception

                    End Try
                    Trans1.Commit()
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps an integer color code onto the entity. For example, -1 and 192 give ByLayer, 0 and 256
    ''' give index 7, and 5 gives index 5. Any value below -1 or above 256, such as 300, is treated
    ''' as a packed color.
    ''' </summary>
    Shared Sub _primitive_SetColor_(ByRef ent As Entity, ByVal cVal As Integer)
        If ent IsNot Nothing Then
            If cVal = -1 Then
                ent.Color = Teigha.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 256)
            ElseIf cVal >= 0 And cVal <= 256 Then
                If cVal = 0 Or cVal = 256 Then
                    ent.ColorIndex = 7
                ElseIf cVal = 192 Then
                    ent.Color = Teigha.Colors.Color.FromColorIndex(ColorMethod.ByLayer, 256)
                Else
                    ent.ColorIndex = cVal
                End If
            Else
                ' The packed value is converted by acad_convert_color, and only its R, G and B
                ' parts are applied, so any alpha is dropped.
                Dim col As Drawing.Color = psm_function_system.acad_convert_color(cVal)
                ent.Color = Teigha.Colors.Color.FromRgb(col.R, col.G, col.B)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Read-only lookup in the given database without a document lock. It returns Nothing for an
    ''' empty H, a Nothing db, or any failure. With AsCloneAcadEntity set, the result is a clone
    ''' that is not in the database; otherwise it is the object opened by a transaction that is
    ''' already committed when the caller receives it.
    ''' </summary>
    Shared Function acadnet_Primitive_GetByHandle(ByVal H As String, ByVal db As Database) As Entity
        Dim res As Entity = Nothing
        If H <> "" AndAlso Not db Is Nothing Then
            Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim Handle As Int64 = Convert.ToInt64(H, 16)
                    Dim myHandle As New Handle(Handle)
                    Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                    res = CType(Trans1.GetObject(ObjId, OpenMode.ForRead, False, True), Entity)
                    If Not (res Is Nothing) And psm_Vars.AsCloneAcadEntity Then
                        res = CType(res.Clone(), Entity)
                    End If
                Catch ex As Exception

                End Try
                Trans1.Commit()
            End Using
        End If
        Return res
    End Function

    ''' <summary>
    ''' Rebuilds a network from the Xrecord collection stored under a key derived from Hndl, after
    ''' calling acadnet_add_dict with that key. Each stored string is parsed into a Communic and
    ''' appended to a new Trassa.
    ''' </summary>
    Public Shared Function acadnet_primitive_reanimate(Hndl As String) As psm_Kernel.Trassa
        ' For example, Hndl "1F" gives the key "PSM_DIC_OBJ_1F".
        Dim fend As String = "PSM_DIC_OBJ_" + Hndl
        acadnet_add_dict(fend)
        Dim tr As New psm_Kernel.Trassa
        Dim db As Database = acadnet_document_GetDatabase()
        Dim xColl As Collection = acad_Xrecord_LoadToCollection(fend, db)
        For Each st As String In xColl
            Dim s As String = ""
            Dim myprComm As Communic = psm_User.functions.PrComm_xmlFromString(st.Trim, s)
            If myprComm IsNot Nothing Then
                ' IndexColl is the count before the add, so pieces are numbered 0, 1, 2 in stored
                ' order. Failed strings leave no gap, and each piece points back to its Trassa.
                myprComm.IndexColl = tr.Trubs.Count
                myprComm.MyTrassa = tr
                tr.Trubs.Add(myprComm)
            Else
                ' Each unparsable string shows a message with the network number and the parser's
                ' error text, then the loop continues, so the result may be partial or empty.
                MsgBox("Не получилось восстановить данные сети №" + Hndl + Chr(13) + Chr(10) + "Ошибка: " + s)
            End If
        Next
        Return tr
    End Function
    ''' <summary>
    ''' Looks up by handle text in the active document, under a document lock. isErased is passed
    ''' both to GetObjectId and to GetObject, so erased entities can be found when it is True. retId
    ''' is written only on success and otherwise keeps the caller's value. A non-entity object fails
    ''' the implicit conversion, and the method returns Nothing.
    ''' </summary>
    Shared Function acadnet_Primitive_GetByHandle(ByVal H As String, Optional ByRef retId As ObjectId = Nothing, Optional ByVal isErased As Boolean = False) As Entity
        Dim res As Entity = Nothing
        If H <> "" Then
            Dim doc As Document = acadnet_document_Get()
            If doc IsNot Nothing Then
                Dim db As Database = doc.Database
                Using doc.LockDocument
                    Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                        Try
                            Dim Handle As Int64 = Convert.ToInt64(H, 16)
                            Dim myHandle As New Handle(Handle)
                            Dim ObjId As ObjectId = db.GetObjectId(isErased, myHandle, 0)
                            Dim dbobj As DBObject = Trans1.GetObject(ObjId, OpenMode.ForRead, isErased, True)
                            If Not (dbobj Is Nothing) Then
                                res = dbobj
                                If Not (res Is Nothing) And psm_Vars.AsCloneAcadEntity Then

                                    res = CType(res.Clone(), Entity)
                                End If
                                retId = ObjId
                            End If
                        Catch ex As Exception

                        End Try
                        Trans1.Commit()
                    End Using
                End Using
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Opens the entity with the given ObjectId for reading, locking the active document only when
    ''' db is not supplied. H is cleared first, so it stays "" whenever the lookup fails.
    ''' </summary>
    Shared Function acadnet_Primitive_GetByID(ByVal ID As ObjectId, Optional ByVal db As Database = Nothing, Optional ByRef H As String = "", Optional ByRef pos As piket = Nothing) As Entity
        H = ""
        Dim res As Entity = Nothing
        If db Is Nothing Then
            Dim doc As Document = acadnet_document_Get()
            db = doc.Database
            Using doc.LockDocument
                Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        res = CType(Trans1.GetObject(ID, OpenMode.ForRead, False, True), Entity)
                        ' H is taken from the database object before any clone is made, so it
                        ' names the original entity.
                        H = res.Handle.ToString
                        If Not (res Is Nothing) And psm_Vars.AsCloneAcadEntity Then
                            res = CType(res.Clone(), Entity)
                        End If
                    Catch ex As Exception

                    End Try
                    Trans1.Commit()
                End Using
            End Using
        Else
            Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                Try
                    res = CType(Trans1.GetObject(ID, OpenMode.ForRead, False, True), Entity)
                    H = res.Handle.ToString
                    If Not (res Is Nothing) And psm_Vars.AsCloneAcadEntity Then
                        res = CType(res.Clone(), Entity)
                    End If
                Catch ex As Exception

                End Try
                Trans1.Commit()
            End Using
        End If

        Return res
    End Function
    ''' <summary>
    ''' Returns interior points spaced about dist apart along the arc, excluding both ends, in an
    ''' order matched to StartCoord. Returns Nothing when fewer than one step fits. As a side effect
    ''' it adds and removes a temporary line, and it deletes the input arc itself.
    ''' </summary>
    Shared Function acadnet_Primitive_generic_pointsToArc(ByVal arcLen As Double, ByVal arc As Arc, ByVal dist As Double, ByVal StartCoord As piket) As arrPikets
        Dim bP As piket = StartCoord
        Dim pMain As New piket(arc.StartPoint.X, arc.StartPoint.Y)
        ' IsDirect is True when StartCoord does not match the arc's start point under PntEqual2D
        ' with 3.
        Dim IsDirect As Boolean = Not (bP.PntEqual2D(pMain, 3))

        ' CInt rounds half to even, so arcLen 10 with dist 4 gives 2 steps, and arcLen 1 with dist
        ' 4 gives 0.
        Dim countP As Integer = CInt(arcLen / dist)
        If countP <= 0 Then Return Nothing

        Dim ang1 As Double = arc.StartAngle
        Dim ang2 As Double = arc.EndAngle

        Dim fact As Integer = 1

        Dim retPnts As Point3dCollection = Nothing
        Dim tmpLn As Entity = Nothing

        Dim pCenter As New piket(arc.Center.X, arc.Center.Y)
        ' The temporary line runs from the centre along +X to just past the radius. It meets the
        ' arc only when the arc passes through angle 0.
        Dim p1 As New piket(pCenter.x + arc.Radius + 0.1, pCenter.y)

        acadnet_add_Line(pCenter, p1, 0, -1, "0", "", tmpLn, "")
        If acadnet_Primitive_Intersect(tmpLn, arc, retPnts) Then


            ' Shifting the start angle down by 2π keeps the sweep continuous. For example,
            ' StartAngle 5.5 and EndAngle 0.5 become -0.783 to 0.5.
            If ang1 <> 0 Then ang1 = ang1 - Math.PI * 2
        Else
            If ang2 < ang1 Then fact = -1
        End If

        ' With 4 steps over a 1.2 rad sweep, delta is 0.3, so the loop visits 5 angles.
        Dim delta As Double = (System.Math.Abs(ang2 - ang1)) / countP
        acadnet_Primitive_DeleteByID(tmpLn.ObjectId, Nothing)

        Dim tmpArr As New arrPikets
        For ang As Double = ang1 To ang2 Step fact * delta
            ' Angles equal to either end, after rounding to 3 decimals, are skipped, so the 5
            ' visited angles above yield the 3 interior points.
            If (Not (Math.Round(ang, 3) = Math.Round(ang1, 3)) And Not (Math.Round(ang, 3) = Math.Round(ang2, 3))) Then
                tmpArr.Add(New piket(pCenter.x + arc.Radius * System.Math.Cos(ang), pCenter.y + arc.Radius * System.Math.Sin(ang)))
            End If
        Next

        ' Points are generated from start to end angle. When StartCoord is not the arc start and
        ' the sweep ascends, they are reversed.
        If IsDirect And fact = 1 Then
            tmpArr = psm_User.functions.InvertPikets(tmpArr)
        End If

        acadnet_Primitive_DeleteByID(arc.ObjectId, Nothing)


        Return tmpArr
    End Function
    ''' <summary>
    ''' Sets the linetype by name on the entity with obj's ObjectId, inside the active document
    ''' under a lock; any failure, such as a name the drawing lacks, is swallowed.
    ''' </summary>
    Shared Sub acadnet_primitive_SetLinetype(ByRef obj As Entity, ByVal lsName As String)
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using doc.LockDocument
            Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim objId As ObjectId = obj.ObjectId
                    Dim ent As Entity = CType(Trans1.GetObject(objId, OpenMode.ForWrite, False, True), Entity)
                    If ent IsNot Nothing Then
                        ent.UpgradeOpen()
                        ent.Linetype = lsName
                    End If
                Catch ex As Exception

                End Try
                Trans1.Commit()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Fills retPnts with the points that lie on both entities and returns True when there is at
    ''' least one. retPnts is replaced before the call, so the caller always gets a fresh
    ''' collection, and any exception yields False.
    ''' </summary>
    Shared Function acadnet_Primitive_Intersect(ByVal obj1 As Entity, ByVal obj2 As Entity, ByRef retPnts As Point3dCollection) As Boolean
        Try
            retPnts = New Point3dCollection()
            obj1.IntersectWith(obj2, Intersect.OnBothOperands, New Plane, retPnts, System.IntPtr.Zero, System.IntPtr.Zero)
            If Not retPnts Is Nothing Then Return retPnts.Count > 0
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a triangle from Trg's vertices and returns True as soon as any vertex of Trs lies
    ''' inside it by InTreang. Either entity not being a Polyline, or Trg having more than three
    ''' vertices, overflows or fails the cast, and the method returns False.
    ''' </summary>
    Shared Function acadnet_Primitive_InNodes(ByVal Trs As Entity, ByVal Trg As Entity) As Boolean
        Try
            Dim p4 As New piket

            Dim pArr(2)
            Dim pTemp As Polyline = CType(Trg, Polyline)
            For i As Integer = 0 To pTemp.NumberOfVertices - 1
                pArr(i) = New piket(pTemp.GetPoint3dAt(i).X, pTemp.GetPoint3dAt(i).Y)
            Next
            p4.CreateTreang(pArr(0), pArr(1), pArr(2))

            Dim pTemp2 As Polyline = CType(Trs, Polyline)
            For i As Integer = 0 To pTemp2.NumberOfVertices - 1
                Dim p1 As New piket(pTemp2.GetPoint3dAt(i).X, pTemp2.GetPoint3dAt(i).Y)
                If p4.InTreang(p1) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Only R, G and B are compared, so a transparent black also counts as black.
    ''' </summary>
    Shared Function isColorBlack(col As Drawing.Color) As Boolean
        Return col.R = 0 And col.G = 0 And col.B = 0
    End Function
    Shared Function isacadColorBlack(col As Teigha.Colors.Color) As Boolean
        Return col.Red = 0 And col.Green = 0 And col.Blue = 0
    End Function
    ''' <summary>
    ''' Applies a System.Drawing color to the entity with handle text H in the locked active
    ''' document. Unlike the integer-based setter, H is not checked for being empty, and a failure
    ''' is reported to the user.
    ''' </summary>
    Shared Sub acadnet_Primitive_SetColorByCol(ByVal H As String, ByVal Col As Drawing.Color)
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using doc.LockDocument
            Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim Handle As Int64 = Convert.ToInt64(H, 16)
                    Dim myHandle As New Handle(Handle)
                    Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                    Dim ent As Entity = CType(Trans1.GetObject(ObjId, OpenMode.ForWrite, False, True), Entity)
                    ent.UpgradeOpen()
                    ' Pure black is written as index 7 rather than as RGB 0,0,0.
                    If isColorBlack(Col) Then
                        ent.ColorIndex = 7
                    Else
                        ent.Color = Teigha.Colors.Color.FromRgb(Col.R, Col.G, Col.B)
                    End If
                    Trans1.Commit()
                Catch ex As Exception
                    ' On error the transaction is still committed before the message is shown, so
                    ' changes made before the failure remain.
                    Trans1.Commit()
                    psm_Msg_Box("Eroor set colcor RGB:" + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Applies a System.Drawing color, with black mapped to index 7, to the entity with the given
    ''' ObjectId. It locks the active document only when db is not supplied, and errors are
    ''' swallowed without a message.
    ''' </summary>
    Shared Sub acadnet_Primitive_SetColorByColByID(ByVal ID As ObjectId, ByVal Col As Drawing.Color, Optional ByVal db As Database = Nothing)
        If db Is Nothing Then
            Dim doc As Document = acadnet_document_Get()
            db = doc.Database
            Using doc.LockDocument
                Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        Dim ent As Entity = CType(Trans1.GetObject(id, OpenMode.ForWrite, False, True), Entity)
                        ent.UpgradeOpen()
                        If isColorBlack(Col) Then
                            ent.ColorIndex = 7
                        Else
                            ent.Color = Teigha.Colors.Color.FromRgb(Col.R, Col.G, Col.B)
                        End If
                    Catch ex As Exception

                    End Try
                    Trans1.Commit()
                End Using
            End Using
        Else
            Using Trans1 As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim ent As Entity = CType(Trans1.GetObject(id, OpenMode.ForWrite, False, True), Entity)
                    ent.UpgradeOpen()
                    If isColorBlack(Col) Then
                        ent.ColorIndex = 7
                    Else
                        ent.Color = Teigha.Colors.Color.FromRgb(Col.R, Col.G, Col.B)
                    End If
                Catch ex As Exception

                End Try
                Trans1.Commit()
            End Using
        End If

    End Sub
    ''' <summary>
    ''' Color.FromArgb with three arguments uses full alpha and throws for any component outside 0
    ''' to 255, before any transaction is opened.
    ''' </summary>
    Shared Sub acadnet_primitive_SetRGBColor(ByVal H As String, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Dim col As Drawing.Color = Drawing.Color.FromArgb(r, g, b)
        acadnet_Primitive_SetColorByCol(H, col)
    End Sub

    Shared Sub acadnet_primitive_SetRGBColorByID(ByVal IDOBJ As ObjectId, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Dim col As Drawing.Color = Drawing.Color.FromArgb(r, g, b)
        acadnet_Primitive_SetColorByColByID(IDOBJ, col, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the Color object of the entity with handle text H in the active document, read
    ''' without a document lock; any failure returns Nothing.
    ''' </summary>
    Shared Function acadnet_Primitive_getColor(ByVal H As String) As Teigha.Colors.Color

        Dim pDoc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = pDoc.Database
        Dim Trans1 As Transaction = db.TransactionManager.StartTransaction
        Using Trans1
            Try
                Dim Handle As Int64 = Convert.ToInt64(H, 16)
                Dim myHandle As New Handle(Handle)
                Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                Dim resCol As Teigha.Colors.Color = _
                    CType(Trans1.GetObject(ObjId, OpenMode.ForRead, False, True), Entity).Color
                Trans1.Commit()
                Return resCol
            Catch ex As Exception
                Trans1.Commit()
            End Try
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Writes the LineWeight of the entity with handle text H in the active document without taking
    ''' a document lock; failures are swallowed and the transaction is still committed.
    ''' </summary>
    Shared Sub acadnet_primitive_SetLineWeight(ByVal H As String, ByVal w As LineWeight)

        Dim pDoc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = pDoc.Database
        Dim Trans1 As Transaction = db.TransactionManager.StartTransaction
        Using Trans1
            Try
                Dim Handle As Int64 = Convert.ToInt64(H, 16)
                Dim myHandle As New Handle(Handle)
                Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                CType(Trans1.GetObject(ObjId, OpenMode.ForWrite, False, True), Entity).LineWeight = w
                Trans1.Commit()
            Catch ex As Exception
                Trans1.Commit()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Gives a polyline a uniform width w by setting the start and end width of every vertex. A
    ''' handle that names a non-polyline fails the cast, so nothing changes. No document lock is
    ''' taken here.
    ''' </summary>
    Shared Sub acadnet_primitive_SetGlobalWeight(ByVal H As String, ByVal w As Double)

        Dim pDoc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = pDoc.Database
        Dim Trans1 As Transaction = db.TransactionManager.StartTransaction
        Using Trans1
            Try
                Dim Handle As Int64 = Convert.ToInt64(H, 16)
                Dim myHandle As New Handle(Handle)
                Dim ObjId As ObjectId = db.GetObjectId(False, myHandle, 0)
                Dim ent As Polyline = CType(Trans1.GetObject(ObjId, OpenMode.ForWrite, False, True), Polyline)
                For i As Integer = 0 To ent.NumberOfVertices - 1
                    ent.SetStartWidthAt(i, w)
                    ent.SetEndWidthAt(i, w)
                Next
                Trans1.Commit()
            Catch ex As Exception
                Trans1.Commit()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Same lineweight write as the handle-based version, but addressed by ObjectId in the active
    ''' document's database.
    ''' </summary>
    Shared Sub acadnet_primitive_SetLineWeightByID(ByVal ID As ObjectId, ByVal w As LineWeight)

        Dim pDoc As Document = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = pDoc.Database
        Dim Trans1 As Transaction = db.TransactionManager.StartTransaction
        Using Trans1
            Try
                CType(Trans1.GetObject(ID, OpenMode.ForWrite, False, True), Entity).LineWeight = w
                Trans1.Commit()
            Catch ex As Exception
                Trans1.Commit()
            End Try
        End Using
    End Sub
End Class
