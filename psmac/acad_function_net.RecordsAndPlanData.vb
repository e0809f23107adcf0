' Helpers that move network data between drawing entities and the kernel's piket chains. They read
' polylines and 3D faces into pikets, write pipe lists to numbered xrecords, and read extended
' data back as text or lists. Persistent state lives in named dictionaries of the current drawing.
' Each route has one dictionary, named after its axis ID, that holds every pipe's XML under keys
' "0", "1" and so on, and PSM_DIC_PLAN_DATA holds keys "1" to "3". acadnet_Project_XRec_Save
' relies on acadnet_Xrecord_Clear to drop keys past the current pipe count before it rewrites
' them, and acadnet_Plan_isWorkState reads what the two plan-data writers last stored. Many
' methods swallow exceptions and report failure only through return values or empty results.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Windows.Forms
Imports psm_ac.psm_acad_function_net
Imports psm_ac.psm_plan
Partial Public Class acad_function_net


    ''' <summary>
    ''' Builds a piket chain from the 2D polyline with handle H, starting at vertex 0 and appending
    ''' each following vertex whose preceding segment passes the length test. RetCodeErr reports the
    ''' result: 0 on success, 1 when the handle is not a 2D polyline, and 2 when an inner segment is
    ''' too short.
    ''' </summary>
    Public Shared Function acad_Primitive_Load_CoordPolyLine2D(ByVal H As String, Optional IgnoreLen As Double = 0, Optional ByRef RetCodeErr As Integer = 0, Optional OutMsg As Boolean = False, Optional forRedTrg As Boolean = False, Optional onlyTrg As Boolean = False, Optional NotLastAdd As Boolean = False, Optional AsCloseConturs As Boolean = False) As psm_Kernel.piket
        Dim prClose As Boolean = False
        Dim P As Teigha.DatabaseServices.Entity = acadnet_Primitive_GetByHandle(H, New ObjectId, False)
        If acad_Primitive_Is2dPoly(P, "") Then
            Dim PL As Polyline = CType(P, Polyline)
            ' The returned head piket is vertex 0, and later vertices are chained onto it through
            ' Add.
            Dim RetPiket As psm_Kernel.piket = New psm_Kernel.piket(PL.GetPoint2dAt(0).X, PL.GetPoint2dAt(0).Y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim Count As Integer = CType(P, Polyline).NumberOfVertices - 1
            Dim txt As String = ""
            For i = 1 To Count
                ' For the last step the measured segment runs back to vertex 0 instead of to
                ' vertex Count. With 4 vertices (Count = 3), i = 1 and 2 measure 0-1 and 1-2, and
                ' i = 3 measures 2-0 while still adding vertex 3. A two-vertex polyline (Count =
                ' 1) keeps i2 = 1 unless AsCloseConturs forces it to 0.
                Dim i2 As Integer = IIf(i = Count And i <> 1, 0, i)
                If AsCloseConturs Then i2 = IIf(i = Count, 0, i)
                Dim L As Double = psm_User.functions.MakeLine(New psm_Kernel.piket(PL.GetPoint2dAt(i - 1).X, PL.GetPoint2dAt(i - 1).Y, Nothing, Nothing, Nothing, Nothing, "", False), New psm_Kernel.piket(PL.GetPoint2dAt(i2).X, PL.GetPoint2dAt(i2).Y, Nothing, Nothing, Nothing, Nothing, "", False)).Len(Nothing)
                ' The length is rounded to 2 decimals, so with the default IgnoreLen of 0 any
                ' segment shorter than 0.005 fails. IgnoreLen = -1, or IgnoreLen = 0 together with
                ' onlyTrg, accepts every segment.
                If Math.Round(L, 2) > IgnoreLen Or (IgnoreLen = 0 And onlyTrg) Or IgnoreLen = -1 Then
                    RetPiket.Add(New psm_Kernel.piket(PL.GetPoint2dAt(i).X, PL.GetPoint2dAt(i).Y, Nothing, Nothing, Nothing, Nothing, "", False))
                Else
                    ' A short segment before the last step aborts the whole load. A short last
                    ' segment, or any short segment when NotLastAdd is set, only stops the loop
                    ' and returns the vertices collected so far.
                    If Not NotLastAdd And i < Count Then
                        txt = "между " & (i - 1) & " и " & i2 & " вершинами менее "
                        prClose = True
                        Exit For
                    End If
                    Exit For
                End If
            Next
            If prClose Then
                If OutMsg Then
                    psm_function_system.psm_Msg_Box("Длина отрезка оси сети " & txt & IgnoreLen & " единиц AutoCAD." & vbCrLf & " Ось не будет добавлена в систему Профиль.", MsgBoxStyle.OkOnly, "ПС Профиль")
                End If
                ' Code 2 tells the caller that the polyline was rejected because of a short
                ' segment, and that no piket chain was produced.
                RetCodeErr = 2
                Return Nothing
            Else
                RetCodeErr = 0
                RetPiket.ID = H
                ' The entity's colour index and handle travel with the chain, so the caller can
                ' find and recolour the source object later.
                RetPiket.GroupeColor = P.ColorIndex
                Return RetPiket
            End If
        Else
            ' Code 1 marks an entity that is missing or is not a 2D polyline.
            RetCodeErr = 1
        End If
        Return Nothing
    End Function
    Public Shared Sub acad_Primitive_SetColor(ByVal HObj As String, ByVal cVal As Integer)
        acadnet_Primitive_SetColor(HObj, cVal, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The contour call fills the four ByRef area values, which feed the result on two of its three
    ''' paths.
    ''' </summary>
    Public Function getAreaSec(t As psm_Kernel.Communic, ByRef area_osn_bet As Double, ByRef area_osn_pes As Double, ByRef apes_bk As Double, ByRef atrb_bk As Double) As Double
        Dim p As psm_Kernel.piket = t.psm_konstruction_getContur(area_osn_bet, area_osn_pes, apes_bk, atrb_bk)
        ' With no contour, the result is the sum of the apes_bk and atrb_bk values returned by the
        ' contour call.
        If p Is Nothing Then Return atrb_bk + apes_bk
        If p.H1 Is Nothing = False And p.H2 Is Nothing = False Then
            ' When both heights exist, the result is π × H1.H² × H2.H plus the two base areas. For
            ' example, H1.H = 0.5 and H2.H = 2 give about 1.571 before the additions.
            Return p.H2.H * (Math.PI * p.H1.H * p.H1.H) + area_osn_bet + area_osn_pes
        Else

            Dim pl As Polyline = acadnet_create_polyLine2d(p, True, False, 1, 0, 0)
            If Not pl Is Nothing Then
                Dim ent As Entity = pl
                ' Scaling by 0.001 shrinks the area by 10⁶. A 1000 × 2000 contour (area 2,000,000)
                ' becomes 1 × 2, so the result is 2.
                _acadnet_Primitive_Scale_ByEnt_Ref(ent, 0.001)
                pl = ent
                Return pl.Area
            Else
                Return 0
            End If
        End If

    End Function
    ''' <summary>
    ''' Scales the entity in place about the XY centre of its geometric extents, at Z = 0, so the
    ''' shape keeps its position while its size changes by scaleVal.
    ''' </summary>
    Public Shared Sub _acadnet_Primitive_Scale_ByEnt_Ref(ByRef ent As Teigha.DatabaseServices.Entity, scaleVal As Double)
        Dim ext As Extents3d = ent.GeometricExtents

        Dim midX As Double = ext.MinPoint.X + ((ext.MaxPoint.X - ext.MinPoint.X) / 2)
        Dim midY As Double = ext.MinPoint.Y + ((ext.MaxPoint.Y - ext.MinPoint.Y) / 2)
        Dim pnt As Point3d = New Geometry.Point3d(midX, midY, 0)
        Dim mx As Geometry.Matrix3d = Geometry.Matrix3d.Scaling(scaleVal, pnt)
        ent.TransformBy(mx)


    End Sub
    ''' <summary>
    ''' Appends one "[index] value" entry per extended-data item of appName to msg, keeping any text
    ''' msg already holds. It returns False when reading fails, and shows a message box and returns
    ''' False on any exception.
    ''' </summary>
    Public Shared Function COMM_SERVICE_GET_XDATA(ByVal appName As String, ByVal IDObj As Teigha.DatabaseServices.ObjectId, ByRef msg As String, Optional ByRef isPrTrassa As Boolean = False, Optional ByVal colmn As Integer = 1) As Boolean
        Dim IsOsSvet As Boolean = appName = "ЭЛ.ПОВ."
        Try

            Dim d As Object = Nothing
            Dim c1 As Boolean = acadnet_primitive_read_XdataByID(IDObj, d, appName)
            If Not c1 Then Return c1
            ' A first item equal to this marker flags the object as a network route through
            ' isPrTrassa. The flag is only ever set to True here, never cleared.
            If d(0) = "ПР.СЕТЬ" Then isPrTrassa = True
            Dim mxLn As Integer = 0
            If colmn <> 1 Then
                For i = 0 To UBound(d)
                    Dim s As String = "[" & i.ToString & "] " & d(i)
                    mxLn = Math.Max(mxLn, s.Length)
                Next
            End If
            For i = 0 To UBound(d)
                Dim dop As String = ""
                ' For this application name each item is treated as a piket ID. The following item
                ' selects whether the H2 or the H1 height of the matching global piket is shown.
                ' If no piket matches, a fixed prefix label is shown instead.
                If IsOsSvet Then
                    dop = "отм. "
                    Dim idP As String = d(i)
                    Dim p As List(Of piket) = psm_Global.psm_Vars.mggtPiketsAll.FindAll(Function(x) x.ID = idP)
                    Dim p2 As piket = Nothing
                    Try
                        p2 = p(0)
                    Catch ex As Exception

                    End Try
                    If Not p2 Is Nothing Then
                        If d(i + 1) <> 0 Then
                            Try
                                dop = p2.H2.FH(False, "#.00")
                            Catch ex As Exception

                            End Try
                        Else
                            dop = p2.H1.FH(False, "#.00")
                        End If
                    End If
                End If
                Dim s1 As String = "[" & i.ToString & "] " & d(i) & " " & dop
                Dim s2 As String = vbCrLf
                ' With colmn = 3, indices 0, 3, 6 end with a line break and the others with four
                ' spaces. The rows then read [0] / [1] [2] [3] / [4] [5] [6].
                If colmn <> 1 Then
                    If i Mod colmn <> 0 Then
                        s2 = "    "
                    End If
                End If
                msg = msg & s1 & s2

            Next
            Return True

        Catch ex As Exception
            psm_function_system.psm_Msg_Box("ошибка чтения xdata = " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Reads the same extended data as COMM_SERVICE_GET_XDATA, but returns the raw items in List
    ''' instead of formatted text. Any exception is swallowed and leads to False.
    ''' </summary>
    Public Shared Function COMM_SERVICE_GET_XDATA_TO_LIST(ByVal appName As String, ByVal IDObj As Teigha.DatabaseServices.ObjectId, ByRef List As List(Of String), Optional ByRef isPrTrassa As Boolean = False) As Boolean
        Dim IsOsSvet As Boolean = appName = "ЭЛ.ПОВ."
        Try

            Dim d As Object = Nothing
            Dim c1 As Boolean = acadnet_primitive_read_XdataByID(IDObj, d, appName)
            If Not c1 Then Return c1
            If d(0) = "ПР.СЕТЬ" Then isPrTrassa = True

            For i = 0 To UBound(d)

                If IsOsSvet Then
                    Dim p As piket = psm_Global.psm_Vars.mggtPiketsAll.FindById(d(i))
                    If Not p Is Nothing Then
                        If d(i + 1) <> 0 Then
                            p.H2.FH(False, "#.00")
                        Else
                            p.H1.FH(False, "#.00")
                        End If
                    End If
                End If
                ' Every item is appended unchanged, so List mirrors the stored data in order.
                ' Items are added to List's existing contents, not to a new list.
                List.Add(d(i))
            Next
            Return True

        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Collects the IDs of block references in db's model space whose layer matches LayerName,
    ''' ignoring case. On an exception it returns whatever was collected before the failure.
    ''' </summary>
    Public Shared Function acadnet_primitive_SelectFromDataBase(ByVal LayerName As String, ByVal TypesObj As String, BlockName As String, db As Database) As ObjectIdCollection
        Dim r As ObjectIdCollection = New ObjectIdCollection
        Try
            Dim trans As Transaction
            trans = db.TransactionManager.StartTransaction
            Using trans
                Dim bt As BlockTable, btr As BlockTableRecord
                bt = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                btr = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)

                For Each id As ObjectId In btr
                    Dim e As DBObject = trans.GetObject(id, OpenMode.ForRead)
                    If TypeOf e Is BlockReference Then
                        Dim ent As Entity = e
                        ' Проверяем тип примитива и его принадлежность к слою 
                        If ent.Layer.ToUpper = LayerName.ToUpper Then
                            r.Add(ent.ObjectId)

                        End If
                    End If
                Next


                ' The transaction only reads, so committing changes nothing in the database and
                ' simply ends it normally.
                trans.Commit()
            End Using
        Catch ex As Exception
        End Try
        Return r
    End Function
    ''' <summary>
    ''' Only one of the two casts can succeed for a given entity. The failing cast's exception is
    ''' swallowed, so entities that are neither MText nor DBText are left unchanged.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetTextStyle(ByRef ent As Entity, ByVal sName As String)
        Try
            CType(ent, MText).TextStyleId = acadnet_TextStyle_GetIDByName(sName)
        Catch ex As Exception

        End Try
        Try
            CType(ent, DBText).TextStyleId = acadnet_TextStyle_GetIDByName(sName)
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' A maxIndex of -1 makes the clear start at key "0", removing every numbered record of this
    ''' route.
    ''' </summary>
    Sub acadnet_Project_XRec_Crear(ByVal trs As psm_Kernel.Trassa)
        acadnet_Xrecord_Clear("PSM_DIC_OBJ_" & trs.AXE.ID, -1)

    End Sub
    ''' <summary>
    ''' Saves each pipe of the route as XML under its index in the route's dictionary. It can also
    ''' stamp the route as edited, record statistics and add an undo history entry.
    ''' </summary>
    Public Shared Sub acadnet_Project_XRec_Save(ByVal trs As psm_Kernel.Trassa, WithAddHistory As Boolean, WithAddStat As Boolean, Optional ByVal test As Boolean = False, Optional ByVal WithOutDelete As Boolean = False)

        If trs.IsNVKTel Then  'Для объектов полигонной модели Связь 
            Try
                trs.COLODS_DEFAULT_CALC(Nothing, Nothing)
            Catch ex As Exception

            End Try
        End If
        If WithAddStat Then psm_Cmd.psm_commads.COMM_STATISTIC_ADD(PSTAT_TRS_SAVE)

        ' The edit mark and the route's extended data are written only when the route is not set
        ' to update automatically and history is requested.
        If trs.AutoUpdate <> "Обновлять автоматически (при каждом изменении сети)" And WithAddHistory Then
            trs.flLastEdit = "изм."
            acadnet_Trassa_SetXdata(trs, "", Nothing)
        End If

        Dim DictName As String = "PSM_DIC_OBJ_" & trs.AXE.ID
        ' Removes keys beyond the new last index, so records left over from a longer earlier pipe
        ' list do not survive. For example, 3 pipes where 5 were stored removes keys "3" and "4".
        If Not WithOutDelete Then acadnet_Xrecord_Clear(DictName, trs.Trubs.Count - 1)

        For i = 0 To trs.Trubs.Count - 1
            Try
                ' Each pipe's failure is caught on its own, so one bad pipe does not stop the
                ' others from being saved.
                Dim s As String = trs.Trubs.Item(i).XmlToString
                acadnet_Xrecord_Set_String(DictName, i.ToString, "", test)
                acadnet_Xrecord_Set_String(DictName, i.ToString, s, test)
            Catch ex As Exception

            End Try
            If Not trs.Trubs(i).prFut Is Nothing Then
                acadnet_Futlar_SetXData_ByFutl(trs.Trubs(i).prFut, trs, trs.Trubs(i).prFut.GetDF)
            End If
        Next

        psm_Global.psm_Vars.MsgStart = True
        If WithAddHistory Then
            Try
                ' The undo button is enabled only when the main form exists. The history entry is
                ' added either way.
                If Not psm_acad_Global.Fmain_ Is Nothing Then
                    psm_acad_Global.Fmain_.btn_Undo.Enabled = True
                End If
                psm_History.Add_History(trs, False)
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Removes consecutive numeric keys starting at maxIndex + 1, stopping at the first key that is
    ''' missing. With maxIndex = 2 and keys "0" to "5", it removes "3", "4" and "5". If "3" is
    ''' absent, nothing is removed. The method does nothing when the named dictionary does not
    ''' exist.
    ''' </summary>
    Public Shared Sub acadnet_Xrecord_Clear(ByVal dictName As String, ByVal maxIndex As Integer)
        Dim d As Document = acadnet_document_Get()
        Dim db As Database = acadnet_document_GetDatabase()

        ' The document is locked before the dictionary is opened for write, as the drawing API
        ' requires for changes made outside a command context.
        Using d.LockDocument

            Using trans As Transaction = db.TransactionManager.StartTransaction
                Dim dict As DBDictionary = trans.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead, False)
                Dim curindx As Integer = 0
                If dict.Contains(dictName) Then
                    Try
                        Dim xdict As DBDictionary = trans.GetObject(dict.GetAt(dictName), OpenMode.ForWrite, False)

                        Do While True
                            If curindx > maxIndex Then
                                If xdict.Contains(curindx.ToString) Then
                                    xdict.Remove(CStr(curindx))
                                Else
                                    Exit Do
                                End If
                            End If

                            curindx += 1
                        Loop
                    Catch ex As Exception

                    End Try
                End If
                trans.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Returns the layer of the entity with handle Hndl, looked up in the current document when db
    ''' is Nothing. Any failure returns an empty string.
    ''' </summary>
    Public Shared Function acadnet_Primitive_GetLayerName(ByVal Hndl As String, ByVal db As Database) As String
        Try
            If db Is Nothing Then
                Return acadnet_Primitive_GetByHandle(Hndl, New ObjectId, False).Layer
            Else
                Return acadnet_Primitive_GetByHandle(Hndl, db).Layer
            End If


        Catch ex As Exception
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Writes the plan data: the mode value under key "1" and the current order under key "2". A
    ''' new GUID is stored under key "3" only when none can be read, so repeated saves keep the same
    ''' GUID.
    ''' </summary>
    Public Shared Sub acadnet_Plan_SaveMainData(ByVal value As String)
        acadnet_add_dict("PSM_DIC_PLAN_DATA")
        Try
            acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "1", value, False)
            acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "2", psm_Global.psm_Vars.CURR_PLAN_ZAKAZ, False)
            If GET_GUID_FILE_PLAN() = "" Then acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "3", System.Guid.NewGuid.ToString, False)
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub acadnet_Plan_Reset_MainData(ByVal value As String)
        acadnet_add_dict("PSM_DIC_PLAN_DATA")
        Try
            acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "1", value, False)
            acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "2", psm_Global.psm_Vars.CURR_PLAN_ZAKAZ, False)
            ' Storing Nothing under key "3" clears the plan GUID. If the read then yields Nothing
            ' or an empty string, the next call to acadnet_Plan_SaveMainData stores a new one.
            acadnet_Xrecord_Set_String("PSM_DIC_PLAN_DATA", "3", Nothing, False)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns the plan GUID from key "3", or an empty string when the read throws.
    ''' </summary>
    Public Shared Function GET_GUID_FILE_PLAN() As String
        Try
            Return acadnet_xrecord_Get_String("PSM_DIC_PLAN_DATA", "3", acadnet_document_Get(), acadnet_document_GetDatabase())
        Catch ex As Exception
            Return ""
        End Try


    End Function



    ''' <summary>
    ''' Makes sure the plan dictionary exists, then maps its contents to a state.
    ''' </summary>
    Public Shared Function acadnet_Plan_isWorkState() As Integer
        acadnet_add_dict("PSM_DIC_PLAN_DATA")
        Dim doc As Document = acadnet_document_Get()
        Dim db As Database = acadnet_document_GetDatabase()
        Dim p1 As String = acadnet_xrecord_Get_String("PSM_DIC_PLAN_DATA", "1", doc, db)
        Dim s2 As String = acadnet_xrecord_Get_String("PSM_DIC_PLAN_DATA", "2", doc, db)

        Dim ret As Integer = eStatePlanWork.Not_Work
        ' A non-empty order in key "2" wins over key "1" and gives Opened_Plan. Otherwise key "1"
        ' equal to "ONE" gives Simply, and everything else gives Not_Work.
        If s2 <> Nothing AndAlso s2 <> "" Then
            Return eStatePlanWork.Opened_Plan
        Else
            If p1 <> Nothing Then
                If p1 = "ONE" Then Return eStatePlanWork.Simply
            End If
        End If


        Return ret
    End Function
    ''' <summary>
    ''' Turns 3D faces and 3D polylines from Source, on layers listed in _LSEL, into triangles. Each
    ''' triangle is a piket chain carrying the entity's Z values and source handle, and is appended
    ''' to Trgs.
    ''' </summary>
    Public Shared Sub acadnet_primitive_load3DFace(ByRef Trgs As psm_Kernel.arrPikets, FrmProgress As ToolStripProgressBar, ByRef _LSEL As ListBox, ByRef Source As SelectionSet)
        FrmProgress.Maximum = 100

        Dim selSet As SelectionSet = Source
        If selSet Is Nothing Then
            psm_function_system.psm_Msg_Box("Набор примитивов неопределен.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        For i = 0 To selSet.Count - 1
            Try
                ' The bar moves about every tenth of the set. With 200 entities the divisor is 20,
                ' giving values 0, 10, …, 90. Below 6 entities the divisor rounds to 0, the Mod
                ' throws, and the Try leaves the bar where it is.
                If i Mod CInt(selSet.Count / 10) = 0 Then FrmProgress.Value = FrmProgress.Maximum * i / selSet.Count
            Catch ex As Exception

            End Try

            Dim handle As String = ""
            Dim ent As Entity = acadnet_Primitive_GetByID(selSet(i).ObjectId, Nothing, handle, Nothing)
            Dim Layer As String = ent.Layer
            ' The lookup compares the upper-cased layer name, so _LSEL must hold its names in
            ' upper case.
            If _LSEL.Items.IndexOf(Layer.ToUpper) <> -1 Then
                Dim dd As psm_Kernel.piket = Nothing
                Dim addTriangle = False
                If TypeOf ent Is Face Then
                    Dim face As Face = ent
                    Dim watch As Point3d
                    ' The loop reads face vertices 0 to 3. addTriangle becomes True only once the
                    ' fourth vertex is read, and any vertex exception ends the loop without
                    ' marking the triangle.
                    For j = 0 To 3
                        Try
                            watch = face.GetVertexAt(j)
                            If j = 0 Then
                                dd = New psm_Kernel.piket(watch.X, watch.Y, New descrH(watch.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                            Else
                                dd.Add(New psm_Kernel.piket(watch.X, watch.Y, New descrH(watch.Z, "не определен"), Nothing, Nothing, Nothing, "", False))
                            End If
                            addTriangle = j = 3
                            If addTriangle Then Exit For
                        Catch ex As Exception
                            Exit For
                        End Try
                    Next
                ElseIf TypeOf ent Is Polyline3d Then

                    ' Only the first three points of the 3D polyline are taken. Fewer than three
                    ' points leave addTriangle False, and nothing is added for that entity.
                    Dim Pkts = PanelCommands.Commander.Get3dPoints(ent.ObjectId)
                    dd = Nothing
                    Dim j = 0
                    For Each point1 In Pkts
                        Dim watch As Point3d = point1
                        Try
                            If dd Is Nothing Then
                                dd = New psm_Kernel.piket(watch.X, watch.Y, New descrH(watch.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                            Else
                                dd.Add(New psm_Kernel.piket(watch.X, watch.Y, New descrH(watch.Z, "не определен"), Nothing, Nothing, Nothing, "", False))
                            End If
                            j += 1
                            addTriangle = j = 3
                            If j = 3 Then Exit For
                        Catch ex As Exception
                            Exit For
                        End Try
                    Next


                End If

                If Not dd Is Nothing Then
                    ' The triangle is assembled from copies of dd, dd.base and dd.base.base. The
                    ' source chain is copied rather than added directly.
                    If addTriangle Then
                        Dim dd2 As psm_Kernel.piket = dd.Copy(True)
                        dd2.Add(dd.base.Copy(True))
                        dd2.Add(dd.base.base.Copy(True))
                        ' The handle returned by the entity lookup links the triangle back to its
                        ' drawing object.
                        dd2.ID_trg = handle
                        Trgs.Add(dd2)
                    End If


                End If

            End If

        Next


    End Sub
End Class
