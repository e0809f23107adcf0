' Reads positions, extents and text from drawing entities and saves a route's shared data as
' extended data on its axis entity. The extents and centre helpers return piket points. Extents
' are the minimum corner with the maximum corner attached through Add, which callers read back as
' base. For entities other than circles, ellipses and arcs, the centre is the midpoint of the
' extents. The handle-based and ObjectId-based centre functions open the entity in their own
' transaction and tag the point with its handle. GetPiketH turns a numeric text label into a
' height point. acadnet_Trassa_SetXdata builds parallel type-code and value arrays from a Trassa
' and passes them to acadnet_primitive_write_Xdata.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global


Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class acad_function_net

    ''' <summary>
    ''' Returns the entity's XY bounding box as a piket: the minimum corner, with the maximum corner
    ''' attached through Add. When aEnt is given, ID is ignored. Otherwise the entity is fetched by
    ''' ID. Z is dropped.
    ''' </summary>
    Public Shared Function acadnet_Primitive_GetExtents_ByID_or_Ent(ByVal ID As ObjectId, Optional outProfil As Boolean = False, Optional ByRef aEnt As Entity = Nothing) As piket
        Dim ent1 As Entity

        If aEnt IsNot Nothing Then
            ent1 = aEnt

        Else
            ent1 = acadnet_Primitive_GetByID(ID, Nothing, "", Nothing)

        End If

        ' GeometricExtents throws for entities that have no extents. Nothing here catches that, so
        ' callers such as GetPiketH wrap the call themselves.
        Dim ext3 As Teigha.DatabaseServices.Extents3d = ent1.GeometricExtents
        Dim p1 As New piket(ext3.MinPoint.X, ext3.MinPoint.Y)
        p1.Add(New piket(ext3.MaxPoint.X, ext3.MaxPoint.Y))
        Return p1
    End Function

    ''' <summary>
    ''' Circles, ellipses and arcs use their true Center. Any other entity gets the midpoint of its
    ''' bounding box. The result's ID is set to SetH, which the callers below fill with the entity
    ''' handle.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetCentrByEnt(ByVal Ent As Entity, ByVal SetH As String) As piket
        Dim cnt As Point3d
        Dim p1 As piket = Nothing

        If TypeOf Ent Is Circle Then
            Dim c1 As Circle = Ent
            cnt = c1.Center

        ElseIf TypeOf Ent Is Ellipse Then
            Dim e1 As Ellipse = Ent
            cnt = e1.Center

        ElseIf TypeOf Ent Is Arc Then
            Dim aa As Arc = Ent
            cnt = aa.Center

        Else
            Dim ext As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, False, Ent)
            Dim extbase As piket = ext.base

            ' Midpoint of the extents. For example, min (2,4) and max (10,8) give (2+8/2, 4+4/2) =
            ' (6,6).
            p1 = New piket(ext.x + (extbase.x - ext.x) / 2, ext.y + (extbase.y - ext.y) / 2)
        End If

        ' p1 is still Nothing only when one of the curve branches ran, so cnt then holds that
        ' curve's centre.
        If p1 Is Nothing Then
            p1 = New piket(cnt.X, cnt.Y)
        End If
        p1.ID = SetH

        Return p1
    End Function

    ''' <summary>
    ''' H is a hexadecimal handle string. For example, "1A3" parses to 419, which is resolved to an
    ''' ObjectId in the current database.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetCentr(ByVal H As String) As piket
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim Handl As New Teigha.DatabaseServices.Handle(Convert.ToInt64(H, 16))
                Dim id As ObjectId = db.GetObjectId(False, Handl, 0)
                ' The entity is opened for read; erased objects are refused, and objects on locked
                ' layers are still opened.
                Dim Ent As Entity = CType(tr.GetObject(id, OpenMode.ForRead, False, True), Entity)

                Dim p1 As piket = acadnet_primitive_GetCentrByEnt(Ent, Ent.Handle.ToString())
                tr.Commit()
                Return p1

            Catch ex As Exception
                tr.Commit()
                Return Nothing

            End Try

        End Using
    End Function

    ''' <summary>
    ''' Same as acadnet_primitive_GetCentr, but starts from an ObjectId, so no handle parsing is
    ''' needed.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetCentr_ByID(ByVal ID As Teigha.DatabaseServices.ObjectId) As psm_Kernel.piket
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim Ent As Entity = CType(tr.GetObject(ID, OpenMode.ForRead, False, True), Entity)

                Dim p1 As piket = acadnet_primitive_GetCentrByEnt(Ent, Ent.Handle.ToString())
                tr.Commit()
                Return p1

            Catch ex As Exception
                tr.Commit()
                Return Nothing

            End Try

        End Using
    End Function

    ''' <summary>
    ''' Returns the Line's start point as a piket with its end point attached through Add, in XY
    ''' only. There is no Try here, so an id that is not a Line lets the cast exception reach the
    ''' caller.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetPiket_fromLine(ByVal id As ObjectId) As piket
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim line As Teigha.DatabaseServices.Line = tr.GetObject(id, OpenMode.ForRead, False, True)
            Dim p1 As New piket(line.StartPoint.X, line.StartPoint.Y)
            p1.Add(New piket(line.EndPoint.X, line.EndPoint.Y))

            tr.Commit()
            Return p1

        End Using
    End Function

    ''' <summary>
    ''' Opens the object for read in its own transaction and returns it cast to Line. An id of any
    ''' other type throws.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetLine(ByVal id As ObjectId) As Teigha.DatabaseServices.Line
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim line As Teigha.DatabaseServices.Line = tr.GetObject(id, OpenMode.ForRead, False, True)

            tr.Commit()
            Return line

        End Using
    End Function

    ''' <summary>
    ''' Same pattern as acadnet_primitive_GetLine, cast to a lightweight Polyline.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetPolyLine(ByVal id As ObjectId) As Teigha.DatabaseServices.Polyline
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim pl As Teigha.DatabaseServices.Polyline = tr.GetObject(id, OpenMode.ForRead, False, True)

            tr.Commit()
            Return pl

        End Using
    End Function

    ''' <summary>
    ''' Same pattern as acadnet_primitive_GetLine, cast to MText.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetMtext(ByVal id As ObjectId) As MText
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim mtxt As MText = tr.GetObject(id, OpenMode.ForRead, False, True)

            tr.Commit()
            Return mtxt

        End Using
    End Function

    ''' <summary>
    ''' Replaces the MText contents. An empty setText leaves the object untouched.
    ''' </summary>
    Public Shared Sub acadnet_primitive_SetMtext(ByVal id As ObjectId, ByVal setText As String)
        If setText = "" Then Return


        Dim acDoc As Document = acadnet_document_Get()
        Dim acCurDb As Database = acadnet_document_GetDatabase()

        ' The document is locked because the transaction below modifies the database.
        Using acDoc.LockDocument()
            Using tr As Transaction = acCurDb.TransactionManager.StartTransaction()
                Dim tmtxt As Teigha.DatabaseServices.MText = tr.GetObject(id, OpenMode.ForRead, False, True)
                ' The object is opened for read and then upgraded to write before Contents is
                ' assigned.
                tmtxt.UpgradeOpen()

                tmtxt.Contents = setText

                tr.Commit()

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Returns the object as an Entity and writes its handle into Hobj. A non-entity object returns
    ''' Nothing and leaves Hobj unchanged. When db is Nothing, the current document's database is
    ''' used.
    ''' </summary>
    Public Shared Function acadnet_database_GetEntity(ByVal db As Database, ByVal id As ObjectId, ByRef Hobj As String) As Entity
        Dim ent As Object = Nothing

        If db Is Nothing Then db = acadnet_document_GetDatabase()

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim obj As DBObject = tr.GetObject(id, OpenMode.ForRead, False, True)
            If TypeOf obj Is Entity Then
                ent = CType(obj, Entity)
                Hobj = obj.Handle.ToString

                ' When psm_Vars.AsCloneAcadEntity is True, the caller receives a clone rather than
                ' the object opened in this transaction.
                If ent IsNot Nothing And psm_Vars.AsCloneAcadEntity = True Then
                    ent = ent.Clone
                End If

            End If

            tr.Commit()
        End Using

        Return ent
    End Function

    ''' <summary>
    ''' Opens the object for read and casts it to BlockReference. If the cast fails, an error
    ''' message is shown and Nothing is returned.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetBlockReference(ByVal id As ObjectId) As BlockReference
        Dim db As Database = acadnet_document_GetDatabase()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim ent As DBObject = tr.GetObject(id, OpenMode.ForRead, False, True)
            Try
                Dim blkRef As BlockReference = ent
                tr.Commit()

                Return blkRef
            Catch ex As Exception
                psm_Msg_Box("err: acadnet_primitive_GetBlockReference" + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                Return Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Runs a selection with the given block name and the fixed "тс_выноска" and "INSERT"
    ''' arguments. The selection set is handed back through ss. Each call shows the match count in a
    ''' message box. The result is True only when at least one object matched.
    ''' </summary>
    Public Shared Function acadnet_primitive_isExistBlockReference(ByVal BlkName As String, ByRef ss As SelectionSet) As Boolean
        ss = acadnet_primitive_Select("тс_выноска", "INSERT", BlkName, Nothing)
        If ss Is Nothing Then
            psm_Msg_Box("ss нет объекта", MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False
        End If
        psm_Msg_Box(ss.Count, MsgBoxStyle.OkOnly, "ПС Профиль")

        Return (ss.Count > 0)
    End Function

    ''' <summary>
    ''' Explodes the block reference into its component entities without changing the reference
    ''' itself. Exceptions are swallowed, so the caller gets the collection in whatever state it
    ''' reached, possibly empty.
    ''' </summary>
    Public Shared Function acadnet_primitive_getCollection_fromBlockReference(ByVal _blkRef As BlockReference) As DBObjectCollection
        Dim SubEnts As New DBObjectCollection

        Try
            _blkRef.Explode(SubEnts)
        Catch ex As Exception
        End Try

        Return SubEnts

    End Function

    ''' <summary>
    ''' Builds a height point from a text entity whose content is a number. The point sits at the
    ''' centre of the text's extents, and H1 holds the parsed value. It works inside the caller's
    ''' transaction and does not commit it.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetPiketH(tr As Transaction, ByVal id As ObjectId) As psm_Kernel.piket
        Dim ent As DBObject = tr.GetObject(id, OpenMode.ForRead, False, True)
        If ent Is Nothing Then Return Nothing

        Dim Ent1 As Entity = ent
        ' Default extents are the origin, with a base also at the origin. If extents are not
        ' requested, or they throw, the point is placed at (0,0).
        Dim Ext1 As New piket(0, 0, Nothing, Nothing, New piket(0, 0))

        ' Extents are read only when the Find_Hval setting equals "Да".
        If psm_Vars.psmSettings.Find_Hval = "Да" Then
            Try
                Ext1 = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, False, Ent1)

            Catch ex As Exception

            End Try

        End If

        Dim idx1 As piket = Ext1
        Dim idx2 As piket = Ext1.base
        Dim p1 As piket = Nothing
        Dim strT As String = ""

        ' Only DBText and MText supply text. For any other entity strT stays "", which is what the
        ' numeric test below then checks.
        If TypeOf Ent1 Is DBText Then
            strT = DirectCast(Ent1, DBText).TextString

        ElseIf TypeOf Ent1 Is MText Then
            Dim mtx As MText = DirectCast(Ent1, MText)
            strT = acadnet_primitive_getMtextFragments(mtx, -1, Nothing, Nothing)

        End If

        ' Both '.' and ',' are replaced with the current culture's decimal separator before
        ' testing. So "12,5" and "12.5" both pass under either culture.
        Dim DecSeparator = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        If psm_sys.IsNumeric(strT.Replace(".", DecSeparator).Replace(",", DecSeparator)) Then
            ' Midpoint of the extents. Math.Abs changes nothing while the minimum corner is idx1.
            ' Example: (0,0)-(4,2) gives (2,1).
            p1 = New piket(idx1.x + Math.Abs(idx2.x - idx1.x) / 2, idx1.y + Math.Abs(idx2.y - idx1.y) / 2)
            p1.H1 = New descrH(_CDBL(strT), "не определен")
            ' The point is tagged with the text entity's handle. When the text is not numeric,
            ' Nothing is returned.
            p1.ID = ent.Handle.ToString
        End If

        Return p1
    End Function

    ''' <summary>
    ''' Writes the route's settings as extended data on its axis entity (current.AXE.ID). It then
    ''' re-enables the main form's timer. If the active route's TypeComm is "Теплосеть", it also
    ''' runs the surface recalculation command.
    ''' </summary>
    Public Shared Sub acadnet_Trassa_SetXdata(ByVal _trs As Trassa, CreateName As String, ByVal db As Database)
        Dim x As Integer = 0
        ' The array holds only _trs. So the loop body runs once, and x is 0 on that single pass.
        For Each current As Trassa In (New Trassa() {_trs})

            If current IsNot Nothing Then
                Try
                    ' Start and end heights are copied into TrassaPiket from the first pipe's axis
                    ' start and the last pipe's axis end. A GNB route keeps its existing end
                    ' height. An empty Trubs list or a missing axis raises an exception, which is
                    ' ignored here.
                    If current.Trubs(0) IsNot Nothing Then
                        current.TrassaPiket.x = current.Trubs(0).AXE.H1.H
                        If Not current.IsGNB Then current.TrassaPiket.y = current.Trubs(current.Trubs.Count - 1).AXE.base.H1.H
                    End If
                Catch ex As Exception

                End Try

                Try
                    ' Type codes for the values in massT1. Both arrays hold 74 entries and line up
                    ' by position. For example, indices 2 and 3 are XD_DBL for the two TrassaPiket
                    ' coordinates, and the last three XD_DBL are MaxZemVal, shW and shH. A field
                    ' added to one array must be added at the same index in the other.
                    Dim masx1() As Integer = {XD_APP, ' sysreg=1001
                                          XD_STR,
                                          XD_DBL, XD_DBL, XD_16B, XD_STR,
                                          XD_DBL, XD_STR, XD_DBL, XD_STR,
                                          XD_STR, XD_16B, XD_STR, XD_STR,
                                          XD_STR, XD_STR, XD_STR, XD_STR,
                                          XD_STR, XD_STR, XD_STR, XD_STR,
                                          XD_STR, XD_16B, XD_STR, XD_STR,
                                          XD_DBL, XD_DBL, XD_DBL, XD_16B,
                                          XD_DBL, XD_16B, XD_DBL, XD_STR,
                                          XD_16B, XD_STR, XD_STR, XD_STR,
                                          XD_DBL, XD_STR, XD_STR, XD_STR,
                                          XD_16B, XD_16B, XD_16B, XD_STR,
                                          XD_STR, XD_16B, XD_16B, XD_16B,
                                          XD_DBL, XD_DBL, XD_DBL, XD_DBL,
                                          XD_DBL, XD_STR, XD_STR, XD_DBL,
                                          XD_STR, XD_STR, XD_DBL, XD_STR,
                                          XD_16B, XD_16B, XD_16B, XD_STR,
                                          XD_16B, XD_STR, XD_STR, XD_STR,
                                          XD_STR, XD_DBL, XD_DBL, XD_DBL
                   }

                    ' A missing posID is stored as "-1" so that the string slot is never Nothing.
                    If current.posID Is Nothing Then current.posID = "-1"
                    Dim gnbX As Double = 0.0
                    Dim gnbY As Double = 0.0
                    Dim gnbUlk As Double = 0.0
                    Dim gnbDia As Short = 0
                    Dim gnbDFUT As Integer = 0
                    Dim gnbUst As Double = 10.001
                    Dim strOrgName As String = ""

                    ' All GNB values and the organisation name are read in one Try block. If one
                    ' read throws, that value and every later one keep their defaults. For
                    ' example, if gnbPiket is Nothing, gnbX and gnbY stay 0 and strOrgName stays
                    ' "".
                    Try
                        gnbUlk = current.GNBStartUklon
                        gnbDia = current.gnbGlobalDia
                        gnbDFUT = CShort(current.GNB_DFut)
                        gnbUst = current.GNB_USTAVKA

                        gnbX = current.gnbPiket.x
                        gnbY = current.gnbPiket.y

                        strOrgName = psm_Vars.getUserOrgNameByID(psm_sys.OrgID)
                    Catch ex As Exception

                    End Try

                    ' "(BYLAYER)" is written unless a CreateName is supplied and ModeSetName is
                    ' exactly the user-defined mode text.
                    Dim strPrName = "(BYLAYER)"
                    If CreateName <> "" Then
                        If psm_Vars.psmSettings.ModeSetName = "Задано пользователем (не зависит от имени слоя оси сети)" Then
                            strPrName = CreateName
                        End If
                    End If

                    ' A new posData is given a Transhea so that the posData.Transhea fields read
                    ' into massT1 exist.
                    If current.posData Is Nothing Then
                        current.posData = New pos_Data(current)
                        current.posData.Transhea = New pos_Transhea

                    End If
                    ' A route made with New Trassa (a POS section) has no start and end heights
                    ' yet; they are written as 0 and 0.
                    If current.TrassaPiket Is Nothing Then current.TrassaPiket = New piket(0, 0)
                    ' Because the loop runs once with x = 0, the value written is always
                    ' "ПР.СЕТЬ".
                    Dim strPosName As String = IIf(x = 0, "ПР.СЕТЬ", "ПР.СЕТЬ2")
                    x += 1

                    ' If reading current.MaxZemVal throws, 9 is written instead.
                    Dim MaxZemVal As Double = 9
                    Try
                        MaxZemVal = current.MaxZemVal
                    Catch ex As Exception

                    End Try

                    Dim shW = 0.0
                    Dim shH = 0.0
                    ' Header width and height come from its Range corners, taken as absolute
                    ' differences. For example, Range (100,50) with base (140,30) gives 40 and 20.
                    ' Without a header, or if Range fails, both are 0.
                    If current.MyShapka IsNot Nothing Then
                        Try
                            shW = Math.Abs(current.MyShapka.Range.x - current.MyShapka.Range.base.x)
                            shH = Math.Abs(current.MyShapka.Range.y - current.MyShapka.Range.base.y)

                        Catch ex As Exception

                        End Try

                    End If

                    ' Values are converted with CShort where the matching type code is XD_16B, so
                    ' each slot holds a 16-bit integer.
                    Dim massT1() As Object = {
                                          strPosName,
                                          current.InvertMake,
                                          current.TrassaPiket.x,
                                          current.TrassaPiket.y,
                                          CShort(current.GlobalDia),
                                          current.TypeComm,
                                          current._UGor,
                                          current.masx,
                                          current._Uklon,
                                          current.OutShapka,
                                          current.ShapkaName,
                                          current.SetEdit,
                                          current.ZakName,
                                          current.AutoUpdate,
                                          current.flLastEdit,
                                          current.AutorName,
                                          current.PublicLastDateTime.ToString,
                                          current.PublicFile,
                                          current.masy,
                                          current.HStartEx,
                                          current.HEndEx,
                                          current.Suff,
                                          current.NameGroupe,
                                          CShort(current.VirtualAXE),
                                          current.virtualZemHandleObj,
                                          current.posID,
                        gnbX,
                        gnbY,
                        gnbUlk,
                        gnbDia,
                        current._GNBHag,
                        gnbDFUT,
                        gnbUst,
                        current.INDEX_PIK,
                        CShort(current.ListIndex),
                        current.Type_Otm,
                        current.Arch_Settings,
                        strPrName,
                        current.dobavkaLEN,
                        current.peresLock,
                        current.Zaglushka,
                        current.type_Connect,
                        CShort(current.GNB_CCount),
                        current.HZalojenieControl,
                        current.Start_Num_Ugol,
                        current.GrName,
                        current.posData.posName,
                        current.posData.IndexToList,
                        CShort(current.posData.Transhea.IsKotlovan),
                        CShort(current.posData.Transhea.IsOtkos),
                        current.posData.Transhea.posHeight,
                        current.posData.Transhea.posW1,
                        current.posData.Transhea.posW2,
                        current.posData.Transhea.posWniz,
                        current.posData.Transhea.Zaraza,
                        current.PikOutMode,
                        current.IDKontur,
                        current.WorkR,
                        current.SelectorT,
                        current.SolutionName,
                        current.gnbUklon,
                        current.StartPiket_IDTrassa,
                        CShort(current.TrbCountSec),
                        CShort(current.gnbtCount),
                        CShort(current.GNB_DPackTrb),
                        current.gnbTrbMater,
                        CShort(current.gnbOneTrbDia),
                        current.gnbFutMater,
                        current.gnbStenkaTrb,
                        current.gnbStenkaFutl,
                        strOrgName,
                        MaxZemVal,
                        shW,
                        shH
                    }

                    ' With no database given, the write goes through the current-document overload
                    ' and psm_Vars.MsgStart is set. Otherwise the data is written into the
                    ' supplied db.
                    If db Is Nothing Then
                        acadnet_primitive_write_Xdata(current.AXE.ID, masx1, massT1, True)
                        psm_Vars.MsgStart = True
                    Else
                        acadnet_primitive_write_Xdata(current.AXE.ID, masx1, massT1, db)
                    End If
                Catch ex As Exception
                    psm_Msg_Box("Ошибка 154. Функция запись общих данных сети!" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            End If
        Next


        ' The main form's timer is restarted after the write, if the form exists.
        If Fmain_ IsNot Nothing Then
            Fmain_.Timer1.Enabled = True
        End If
        Try
            ' The check uses psm_Vars.ActiveTrassa rather than _trs. Errors from the recalculation
            ' are ignored.
            If psm_Vars.ActiveTrassa IsNot Nothing Then
                If psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Then
                    ObjAcCmd.COMM_CALC_POVERHN()

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
