' Moves drawing entities, edits text, MText, polyline vertices and line endpoints, and stores or
' reads the extended data that ties survey points (piket) to their helper objects. Most editors
' follow the same path: take the active document's database when none is given, lock the document,
' open the entity by ObjectId or hex handle inside a transaction, change it, then commit. Extended
' data is written as two parallel arrays, type codes and values, with the application name first.
' The readers rely on the same value positions the writers use, so the layouts must stay in step.
Imports Teigha.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices

Imports obmevel.psm_dc
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.milania

Partial Public Class acad_function_net

#Region "Работа с примитивами"

    ''' <summary>
    ''' H is a hex handle string: for example, "1A3" parses to 419 and is then resolved to an
    ''' ObjectId. The move vector is (distxy.x, distxy.y, HZ). Any failure, such as a bad handle or
    ''' a missing object, is swallowed, and the transaction is still committed.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_move_3D(ByRef H As String, ByVal distxy As piket, ByVal HZ As Double)
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = doc.Database
        Using lck As DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim n As Long = System.Convert.ToInt64(H, 16)
                    Dim hn As Handle = New Handle(n)
                    Dim objid As ObjectId = db.GetObjectId(False, hn, 0)
                    ' The last argument opens the entity even if it is on a locked layer. Erased
                    ' objects are not opened.
                    Dim ent As Entity = tr.GetObject(objid, OpenMode.ForWrite, False, True)
                    'Смещение линии
                    Dim m As Teigha.Geometry.Matrix3d = Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(distxy.x, distxy.y, HZ))
                    ent.UpgradeOpen()
                    ent.TransformBy(m)
                Catch ex As Exception
                End Try
                ' This runs whether or not the move succeeded, so any change made before an
                ' exception is kept.
                tr.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Uses no transaction or lock of its own, so Ent must already be open for write in the
    ''' caller's transaction. Example: distxy (10, -5) with HZ 2 shifts the entity by 10 in X, -5 in
    ''' Y and 2 in Z.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_move_3D_byEnt(ByRef Ent As Entity, ByVal distxy As piket, Optional ByVal HZ As Double = 0)
        Try
            'Смещение линии
            Dim m As Teigha.Geometry.Matrix3d = Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(distxy.x, distxy.y, HZ))
            Ent.TransformBy(m)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Moves only in the XY plane, since Z is fixed at 0. db is ByRef, so when it is Nothing the
    ''' caller's variable receives the active document's database.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_move(ByRef Hobj As String, ByVal distxy As piket, Optional ByRef db As Database = Nothing)
        If db Is Nothing Then
            Dim doc As Document = acadnet_document_Get()
            db = doc.Database
            Using lck As DocumentLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        Dim n As Long = System.Convert.ToInt64(Hobj, 16)
                        Dim hn As Handle = New Handle(n)
                        Dim objid As ObjectId = db.GetObjectId(False, hn, 0)
                        Dim ent As Entity = tr.GetObject(objid, OpenMode.ForWrite, False, True)
                        'Смещение линии
                        Dim m As Teigha.Geometry.Matrix3d = Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(distxy.x, distxy.y, 0))
                        ent.UpgradeOpen()
                        ent.TransformBy(m)

                    Catch ex As Exception
                    End Try
                    tr.Commit()
                End Using
            End Using
            ' Returns here so the second path below runs only for a database supplied by the
            ' caller.
            Exit Sub
        End If
        ' No document lock is taken on this path; only a transaction is opened on the supplied
        ' database.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim n As Long = System.Convert.ToInt64(Hobj, 16)
                Dim hn As Handle = New Handle(n)
                Dim objid As ObjectId = db.GetObjectId(False, hn, 0)
                Dim ent As Entity = tr.GetObject(objid, OpenMode.ForWrite, False, True)
                'Смещение линии
                Dim m As Teigha.Geometry.Matrix3d = Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(distxy.x, distxy.y, 0))
                ent.UpgradeOpen()
                ent.TransformBy(m)

            Catch ex As Exception
            End Try
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Same as acadnet_Primitive_move, but the entity is given by ObjectId, so no handle is parsed.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_move_ByID(ByRef ID As ObjectId, ByVal distxy As piket, Optional ByRef db As Database = Nothing)
        If db Is Nothing Then
            Dim doc As Document = acadnet_document_Get()
            db = doc.Database
            Using lck As DocumentLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        Dim ent As Entity = tr.GetObject(ID, OpenMode.ForWrite, False, True)
                        'Смещение линии
                        Dim m As Teigha.Geometry.Matrix3d = Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(distxy.x, distxy.y, 0))
                        ent.UpgradeOpen()
                        ent.TransformBy(m)
                    Catch ex As Exception
                    End Try
                    tr.Commit()
                End Using
            End Using
            Exit Sub
        End If
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim ent As Entity = tr.GetObject(ID, OpenMode.ForWrite, False, True)
                'Смещение линии
                Dim m As Teigha.Geometry.Matrix3d = Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(distxy.x, distxy.y, 0))
                ent.UpgradeOpen()
                ent.TransformBy(m)
            Catch ex As Exception
            End Try
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns at once for a width of zero or less. Otherwise it fetches the entity as a Polyline2d
    ''' through acadnet_Primitive_GetByID, and any exception is swallowed.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetLW(ByRef pl As ObjectId, ByVal w As Double)
        Try
            If w <= 0 Then Exit Sub
            Dim oPolylineID As ObjectId = pl
            Dim s As String = ""
            Dim p As piket = Nothing
            Dim oPolyline As Polyline2d = acadnet_Primitive_GetByID(oPolylineID, Nothing, s, p)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The active document is always locked, even when a database is passed in. Commit happens on
    ''' both the success path and the exception path.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_SetText(ByRef ID As ObjectId, ByVal s As String, Optional ByRef db As Database = Nothing)

        Dim doc As Document = acadnet_document_Get()
        If db Is Nothing Then db = doc.Database
        Using lck As DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    ' The cast to DBText throws for any other entity type, and the catch block
                    ' then commits without changes.
                    Dim txt As DBText = tr.GetObject(ID, OpenMode.ForWrite, False, True)
                    txt.UpgradeOpen()
                    txt.TextString = s
                    tr.Commit()
                    Exit Sub
                Catch ex As Exception
                    tr.Commit()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' An empty string is replaced by the placeholder "нет значения". Whenever the final text
    ''' equals the placeholder, including when a caller passes it directly, the color index is set
    ''' to -1.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetMtext(ByRef ID As ObjectId, ByVal s As String, ByRef db As Database)
        If s = "" Then s = "нет значения"
        If db Is Nothing Then
            Dim doc As Document = acadnet_document_Get()
            db = doc.Database
            Using lck As DocumentLock = doc.LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Try
                        ' The MText is opened for read, and UpgradeOpen below makes it writable
                        ' before Contents is changed.
                        Dim mt As MText = tr.GetObject(ID, OpenMode.ForRead, False, True)
                        mt.UpgradeOpen()
                        mt.Contents = s
                        If s = "нет значения" Then mt.ColorIndex = -1
                    Catch ex As Exception
                    End Try
                    tr.Commit()
                End Using
            End Using
            Exit Sub
        End If
        ' A supplied database is edited without locking any document.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim mt As MText = tr.GetObject(ID, OpenMode.ForRead, False, True)
                mt.UpgradeOpen()
                mt.Contents = s
                If s = "нет значения" Then mt.ColorIndex = -1
            Catch ex As Exception
            End Try
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the vertex at index was set. A bad handle, a non-Polyline entity or
    ''' an index out of range leaves it False. Only pnt.x and pnt.y are used; the vertex keeps the
    ''' polyline's own elevation.
    ''' </summary>
    Public Shared Function acadnet_primitive_setCoordPolyline(ByVal H As String, ByVal index As Integer, ByVal pnt As piket, Optional db As Database = Nothing) As Boolean
        acadnet_primitive_setCoordPolyline = False
        Dim doc As Document = acadnet_document_Get()
        If db Is Nothing Then db = doc.Database
        Using lck As DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim n As Long = System.Convert.ToInt64(H, 16)
                    Dim hn As Handle = New Handle(n)
                    Dim objid As ObjectId = db.GetObjectId(False, hn, 0)
                    Dim LWpl As Polyline = tr.GetObject(objid, OpenMode.ForWrite, False, True)
                    LWpl.UpgradeOpen()
                    LWpl.SetPointAt(index, New Teigha.Geometry.Point2d(pnt.x, pnt.y))
                    acadnet_primitive_setCoordPolyline = True
                Catch ex As Exception
                End Try
                tr.Commit()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Replaces both endpoints of a Line in one transaction. If the object is not a Line, the cast
    ''' fails and nothing changes, but the transaction is still committed.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_LineSetPoints(ByRef ID As ObjectId, ByVal p1 As Teigha.Geometry.Point3d, ByVal p2 As Teigha.Geometry.Point3d, ByRef db As Database)
        Dim doc As Document = acadnet_document_Get()
        If db Is Nothing Then db = doc.Database
        Using lck As DocumentLock = doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Try
                    Dim obj As Line = tr.GetObject(ID, OpenMode.ForWrite, False, True)
                    obj.UpgradeOpen()
                    obj.StartPoint = p1
                    obj.EndPoint = p2
                    tr.Commit()
                    Exit Sub
                Catch ex As Exception
                    tr.Commit()
                End Try
            End Using
        End Using
    End Sub

#End Region

#Region "Работа с расширенными данными"


    ''' <summary>
    ''' Exits without writing if no entity matches p.ID. The two heights default to -1 when H1 or H2
    ''' is Nothing, so a stored -1 marks a missing height.
    ''' </summary>
    Public Shared Sub acadnet_RedPiket_SetXdata(ByVal p As piket)
        Dim oPriminitiv As Entity = acadnet_Primitive_GetByHandle(p.ID, Nothing, False)
        If oPriminitiv Is Nothing Then Exit Sub
        Dim d1 As Double = -1
        Dim d2 As Double = -1
        If Not p.H1 Is Nothing Then d1 = p.H1.H
        If Not p.H2 Is Nothing Then d2 = p.H2.H
        ' The type codes line up one to one with args: index 0 is the application name, 1 and 2
        ' are the doubles H1 and H2, and 3 to 6 are the string IDs of vector1, vector2, text1 and
        ' text2. acadnet_RedPiket_GetXdata reads them back at the same indexes.
        Dim type(6) As Integer

        type(0) = XD_APP
        type(1) = XD_DBL
        type(2) = XD_DBL
        type(3) = XD_STR
        type(4) = XD_STR
        type(5) = XD_STR
        type(6) = XD_STR
        Dim args(6) As Object
        args(0) = "ОТМ.ПЛ v3.0"
        args(1) = d1
        args(2) = d2
        args(3) = p.ID_vector1
        args(4) = p.ID_vector2
        args(5) = p.IDtext1
        args(6) = p.IDtext2

        Call acadnet_primitive_write_Xdata(p.ID, type, args, True)
        ' The shared flag MsgStart is set after every write, whatever its result.
        MsgStart = True
    End Sub

    ''' <summary>
    ''' Uses the same seven-value layout as acadnet_RedPiket_SetXdata under a different application
    ''' name. It does not check first that the entity exists.
    ''' </summary>
    Public Shared Sub acadnet_Piket_SetXdata(ByVal p As piket)
        Dim d1 As Double = -1
        Dim d2 As Double = -1
        If Not p.H1 Is Nothing Then d1 = p.H1.H
        If Not p.H2 Is Nothing Then d2 = p.H2.H
        Dim type(6) As Integer

        type(0) = XD_APP
        type(1) = XD_DBL
        type(2) = XD_DBL
        type(3) = XD_STR
        type(4) = XD_STR
        type(5) = XD_STR
        type(6) = XD_STR
        Dim args(6) As Object
        args(0) = "ОТМЕТКА v 3.0"
        args(1) = d1
        args(2) = d2
        args(3) = p.ID_vector1
        args(4) = p.ID_vector2
        args(5) = p.IDtext1
        args(6) = p.IDtext2
        Call acadnet_primitive_write_Xdata(p.ID, type, args, True)

    End Sub
    ''' <summary>
    ''' Stores one string, Hpl, on the entity with handle H under the application name "Высота
    ''' планировки".
    ''' </summary>
    Public Shared Sub acadnet_vertikalka_SetXdata(ByVal H As String, ByVal Hpl As String)
        Dim type(1) As Integer

        type(0) = XD_APP
        type(1) = XD_STR

        Dim args(1) As Object
        args(0) = "Высота планировки"
        args(1) = Hpl

        Call acadnet_primitive_write_Xdata(H, type, args, True)
    End Sub

    ''' <summary>
    ''' Hpl is reset to "" first, so it stays empty when the entity has no data for this
    ''' application.
    ''' </summary>
    Public Shared Sub acadnet_vertikalka_GetXdata(ByVal H As String, ByRef Hpl As String)
        Hpl = ""
        Dim Value_Xdata As Object() = Nothing
        If acadnet_primitive_read_Xdata(H, Value_Xdata, "Высота планировки", Nothing) Then
            Hpl = Value_Xdata(1)
        End If
    End Sub
    ''' <summary>
    ''' Reads two application records from the text entity. Index 1 of each holds an ID, which is
    ''' looked up in mggtPiketsAll. The first record found on a known piket gives a new piket at
    ''' that piket's x,y with one height: H1 for record 1, H2 for record 2. Returns Nothing when
    ''' neither record matches.
    ''' </summary>
    Public Shared Function acadnet_piket_GetPiketInfoFromText(ByVal Htxt As String) As piket

        Dim Value_Xdata1 As Object() = Nothing
        Dim Value_Xdata2 As Object() = Nothing

        Dim res1 As Boolean = acadnet_primitive_read_Xdata(Htxt, Value_Xdata1, "ВЫСОТА ОТМЕТКИ 1", Nothing)
        Dim res2 As Boolean = acadnet_primitive_read_Xdata(Htxt, Value_Xdata2, "ВЫСОТА ОТМЕТКИ 2", Nothing)

        Dim Value_Xdata()() As Object = {Value_Xdata1, Value_Xdata2}
        Dim Success() As Boolean = {res1, res2}
        ' contains goes up once per pass, so it always equals i. Example: only record 2 present
        ' means pass 0 is skipped, contains becomes 1, and pass 1 reads Value_Xdata2 and uses H2.
        Dim contains As Integer = 0
        For i As Integer = 0 To Success.Length - 1
            If Success(i) Then
                Try
                    Dim oPiket As piket = mggtPiketsAll.FindById(Value_Xdata(contains)(1))
                    If Not oPiket Is Nothing Then
                        Dim dH As descrH = New descrH(oPiket.H1.H, "не определен")
                        If contains = 1 Then dH = New descrH(oPiket.H2.H, "не определен")
                        Return New piket(oPiket.x, oPiket.y, dH, Nothing, Nothing, Nothing, "", False)
                    End If
                Catch ex As Exception
                End Try
            End If
            contains += 1
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' When H is empty, the handle comes from p.ID. H1 and H2 are replaced only when the stored
    ''' value is numeric, and a stored -1 counts as numeric, giving a height of -1. The four IDs are
    ''' copied from positions 3 to 6.
    ''' </summary>
    Public Shared Function acadnet_Piket_GetXdata(ByRef p As piket, Optional ByVal H As String = "") As Boolean
        If H = "" Then
            Try
                H = p.ID
            Catch ex As Exception
            End Try
        End If
        Dim Value_Xdata As Object = Nothing
        Try
            If acadnet_primitive_read_Xdata(H, Value_Xdata, "ОТМЕТКА v 3.0", Nothing) Then
                If IsNumeric(Value_Xdata(1)) Then
                    p.H1 = New descrH(_CDBL(Value_Xdata(1)), "не определен")
                End If
                If IsNumeric(Value_Xdata(2)) Then
                    p.H2 = New descrH(_CDBL(Value_Xdata(2)), "не определен")
                End If
                p.ID_vector1 = Value_Xdata(3)
                p.ID_vector2 = Value_Xdata(4)
                p.IDtext1 = Value_Xdata(5)
                p.IDtext2 = Value_Xdata(6)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any exception, such as a record shorter than seven values, returns False. Fields
            ' assigned before the exception keep their new values.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same read as acadnet_Piket_GetXdata, but from an entity object already in hand instead of a
    ''' handle.
    ''' </summary>
    Public Shared Function acadnet_Piket_GetXdataByEnt(ByVal Ent As Entity, ByRef p As piket) As Boolean
        Dim Value_Xdata As Object = Nothing
        Try
            If acadnet_primitive_read_Xdata_ByEnt(Ent, Value_Xdata, "ОТМЕТКА v 3.0") Then
                If IsNumeric(Value_Xdata(1)) Then
                    p.H1 = New descrH(_CDBL(Value_Xdata(1)), "не определен")
                End If
                If IsNumeric(Value_Xdata(2)) Then
                    p.H2 = New descrH(_CDBL(Value_Xdata(2)), "не определен")
                End If
                p.ID_vector1 = Value_Xdata(3)
                p.ID_vector2 = Value_Xdata(4)
                p.IDtext1 = Value_Xdata(5)
                p.IDtext2 = Value_Xdata(6)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the one-string record for the point's label in plan, which holds the text ID at index
    ''' 1, into p.IDtext1.
    ''' </summary>
    Public Shared Function acadnet_PLAN_Piket_GetXdata(ByRef p As piket, Optional ByVal H As String = "") As Boolean
        If H = "" Then
            Try
                H = p.ID
            Catch ex As Exception
            End Try
        End If
        Dim Value_Xdata As Object = Nothing
        Try
            If acadnet_primitive_read_Xdata(H, Value_Xdata, "ВЫНОСКА ПИКЕТА В ПЛАНЕ.v3.0", Nothing) Then
                p.IDtext1 = Value_Xdata(1)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns False without writing if no entity matches p.ID. Otherwise returns the result of the
    ''' Xdata write. The H parameter is not used; the target is always p.ID.
    ''' </summary>
    Public Shared Function acadnet_PLAN_Piket_SetXdata(ByRef p As piket, Optional ByVal H As String = "") As Boolean
        Dim poPrimitiv As Entity = acadnet_Primitive_GetByHandle(p.ID, Nothing, False)
        If poPrimitiv Is Nothing Then Return False
        Dim type(1) As Integer

        type(0) = XD_APP
        type(1) = XD_STR
        Dim args(1) As Object
        args(0) = "ВЫНОСКА ПИКЕТА В ПЛАНЕ.v3.0"
        args(1) = p.IDtext1
        Return acadnet_primitive_write_Xdata(p.ID, type, args, True)
    End Function
    ''' <summary>
    ''' The result of the read is not checked. A missing entity makes the ObjectId access throw, and
    ''' missing or non-numeric data makes the conversion throw; both cases return False.
    ''' </summary>
    Public Shared Function acadnet_RedPiket_GetXdata(ByRef p As piket) As Boolean
        Dim oPriminitiv As Entity = acadnet_Primitive_GetByHandle(p.ID, Nothing, False)
        Dim Value_Xdata As Object = Nothing
        Try
            Call acadnet_primitive_read_XdataByID(oPriminitiv.ObjectId, Value_Xdata, "ОТМ.ПЛ v3.0")
            p.H1 = New descrH(_CDBL(Value_Xdata(1)), "не определен")
            p.H2 = New descrH(_CDBL(Value_Xdata(2)), "не определен")
            p.ID_vector1 = Value_Xdata(3)
            p.ID_vector2 = Value_Xdata(4)
            p.IDtext1 = Value_Xdata(5)
            p.IDtext2 = Value_Xdata(6)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same as acadnet_RedPiket_GetXdata for an entity already in hand. Heights are converted
    ''' without an IsNumeric check, so any value that cannot be converted returns False.
    ''' </summary>
    Public Shared Function acadnet_RedPiket_GetXdataByEnt(ByRef Ent As Entity, ByRef p As piket) As Boolean
        Dim Value_Xdata As Object = Nothing
        Try
            Call acadnet_primitive_read_XdataByID(Ent.ObjectId, Value_Xdata, "ОТМ.ПЛ v3.0")
            p.H1 = New descrH(_CDBL(Value_Xdata(1)), "не определен")
            p.H2 = New descrH(_CDBL(Value_Xdata(2)), "не определен")
            p.ID_vector1 = Value_Xdata(3)
            p.ID_vector2 = Value_Xdata(4)
            p.IDtext1 = Value_Xdata(5)
            p.IDtext2 = Value_Xdata(6)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
