' Helpers for the AutoCAD drawing: they read attribute tags from a block definition, reload the
' active route from its axis polyline and swap it into the project list, store and load route
' offsets and the default cross-section as xrecords, and draw pipe casings on the plan. Xrecord
' dictionaries are named by a prefix plus the route axis handle, so each route keeps its own
' records. Casings are built as rectangles lying along +X from the first point and then rotated
' about that point by the segment angle. Shared state lives in psm_Vars (ActiveTrassa, PrTrasses,
' MsgStart) and in _WorkDoc.
Imports obmevel.milania.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User.functions
Imports psm_ac.psm_Cmd.psm_commads

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports TG = Autodesk.AutoCAD
Imports TM = Autodesk.AutoCAD.Geometry
Imports TV = Autodesk.AutoCAD.DatabaseServices


Partial Public Class acad_function_net


    ''' <summary>
    ''' Returns the tags of the attribute definitions in the named block definition, in the order
    ''' the block record yields them; an absent block gives an empty list.
    ''' </summary>
    Public Shared Function acadnet_Block_getAttributeNames(NameBlock As String) As List(Of String)
        Dim lst As New List(Of String)
        Dim ThisDrawingDatabase = acadnet_document_GetDatabase()
        Using lock = acadnet_document_Get().LockDocument
            Using myT = ThisDrawingDatabase.TransactionManager.StartTransaction()
                Dim myBlockTable = CType(myT.GetObject(ThisDrawingDatabase.BlockTableId, TV.OpenMode.ForRead), TV.BlockTable)
                Dim myBlockTableRec = CType(myT.GetObject(myBlockTable(TV.BlockTableRecord.ModelSpace), TV.OpenMode.ForWrite), TV.BlockTableRecord)

                If myBlockTable.Has(NameBlock) Then
                    Dim btr = CType(myT.GetObject(myBlockTable(NameBlock), TV.OpenMode.ForRead), TV.BlockTableRecord)
                    For Each objId As TV.ObjectId In btr
                        ' Используемый класс сушности 
                        Dim ent = CType(myT.GetObject(objId, TV.OpenMode.ForRead), TV.Entity)

                        ' Only AttributeDefinition entities add a tag; other geometry in the block
                        ' is passed over.
                        If TypeOf (ent) Is TV.AttributeDefinition Then
                            Dim attr = CType(ent, TV.AttributeDefinition)
                            lst.Add(attr.Tag)
                        End If
                    Next

                End If

                myT.Commit()
            End Using

        End Using
        Return lst
    End Function

    ''' <summary>
    ''' Returns False when FlRemoveTrs is True, when there is no active route, when the axis
    ''' polyline is not found by handle, or when the reload yields no axis. The final result uses
    ''' And, which does not short-circuit, so both the xdata load and the xrecord load always run
    ''' before their results are combined.
    ''' </summary>
    Public Shared Function acadnet_Project_reload_activeTrassa(FlRemoveTrs As Boolean) As Boolean

        If FlRemoveTrs = True Then
            Return False
        End If
        Dim t_min As Integer = 0

        If psm_Vars.ActiveTrassa Is Nothing Then
            Return False
        End If

        Dim id_pline = psm_Vars.ActiveTrassa.AXE.ID

        ' The handle lookup only checks that the axis polyline still exists; the coordinates are
        ' read again by handle below.
        Dim prme = acadnet_Primitive_GetByHandle(id_pline, Nothing, False)

        If prme Is Nothing Then
            Return False
        End If

        ' The project's list gets the reloaded route in place of the one it replaces, so the jobs
        ' that walk the list (the well table) see the active route.
        Dim inList As Integer = psm_Vars.PrTrasses.ToList.IndexOf(psm_Vars.ActiveTrassa)

        ' функция проверки и встаки новой полилинии в текущую станицу трассы - читаем координаты
        psm_Vars.ActiveTrassa = New Trassa(0, 0, acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(id_pline, 0.01, t_min, False, psm_Vars.ActiveTrassa.VirtualAXE, "", Nothing))

        ' ActiveTrassa has already been replaced at this point, so returning False here leaves the
        ' new route object active and the project list still holding the old one.
        If psm_Vars.ActiveTrassa.AXE Is Nothing Then
            Return False
        End If
        ' If the old active route was not in the list (index -1), the list is left as it was and
        ' the new route is not appended.
        If inList <> -1 Then psm_Vars.PrTrasses(inList) = psm_Vars.ActiveTrassa

        ' читаем точку вставки профиля
        acadnet_primitive_Select("_PSM_VINOSKA", "INSERT", "", Nothing)

        ' функция чтения с скрытых данных с трассы
        Return acadnet_Trassa_GetXdata(psm_Vars.ActiveTrassa, "", Nothing) And acadnet_Project_XRec_Load(psm_Vars.ActiveTrassa)

    End Function

    ''' <summary>
    ''' Writes each offset as an XML string under its index as the key, then drops records beyond
    ''' the new count. For example, three offsets are stored under "0", "1" and "2", and Clear is
    ''' then called with 2.
    ''' </summary>
    Public Shared Sub acadnet_Oformlenie_Peres_Xrec_Save(ByRef trs As Trassa)


        Dim dvalue As String

        Dim dictName As String = "PSM_DIC_OFFS_" & trs.AXE.ID
        acadnet_add_dict(dictName)

        ' Offsets are regenerated when none exist or when the PERES_2 setting is on; Or evaluates
        ' both operands.
        If trs.offSets Is Nothing Or psm_Vars.psmSettings.PERES_2 Then
            ADD_OFFSETS_TO_TRASSA(trs)
        End If


        With trs.offSets

            For i As Integer = 0 To .Count - 1

                dvalue = .Item(i)._ToxmlString()

                acadnet_Xrecord_Set_String(dictName, CStr(i), dvalue, False)

            Next
            ' Records left from a longer earlier list are removed.
            acadnet_Xrecord_Clear(dictName, .Count - 1)

        End With

    End Sub

    ''' <summary>
    ''' Rebuilds trs.offSets from the route's xrecords in collection order, after creating or
    ''' emptying the list. An entry whose XML does not parse is skipped, so the list can end up
    ''' shorter than the stored records.
    ''' </summary>
    Public Shared Sub acadnet_Oformlenie_Peres_Xrec_Load(ByRef trs As Trassa)


        Dim dvalue As String
        Dim dtp As profil_per_offset


        ' читаем условные сечения
        Dim dictName As String = "PSM_DIC_OFFS_" & trs.AXE.ID
        ' Makes sure the dictionary exists before its records are read.
        acadnet_add_dict(dictName)

        If trs.offSets Is Nothing Then trs.offSets = New CLSOFFSETS
        trs.offSets.Clear()

        Dim lst = acad_Xrecord_LoadToCollection(dictName)


        ' The loop runs from 1 to Count, matching the one-based indexing used for this collection.
        For i As Integer = 1 To lst.Count

            dvalue = CStr(lst(i))

            ' создаем новый элемент трассы
            dtp = OformOffS_xmlFromString(CStr(lst(i)))


            If dtp Is Nothing Then Continue For

            trs.offSets.Add(dtp)

        Next

    End Sub

    ''' <summary>
    ''' Replaces the single default-section record of the route. Any exception is shown to the user
    ''' and the method returns. If the old record was removed but the write then fails, the route is
    ''' left with no stored section.
    ''' </summary>
    Public Shared Sub acadnet_Project_Xrec_DefaultSec_Rewrite(trs As Trassa)
        Dim dictName_DEF_SEC As String

        Try
            dictName_DEF_SEC = "PSM_DIC_DEF_SEC_" & trs.AXE.ID
            acadnet_add_dict(dictName_DEF_SEC)

            ' The section is serialized before the old record is removed, so a failure while
            ' serializing leaves the stored section untouched.
            Dim sec As String = trs.prdefSec.XmlToString

            ' удаляем запись из бызы
            acadnet_Project_Xrec_DefaultSec_Clear(trs)

            ' записываем сечение
            acadnet_Xrecord_Set_String(dictName_DEF_SEC, "PSM_TRS_DEF_SEC", sec, False)

        Catch ex As Exception

            psm_Msg_Box("Ошибка записи информации по сечению в базу чертежа AutoCAD" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")

            Exit Sub
        End Try


    End Sub

    Public Shared Sub acadnet_Project_Xrec_DefaultSec_Clear(trs As Trassa)
        Dim dictName_DEF_SEC As String = "PSM_DIC_DEF_SEC_" & trs.AXE.ID
        acadnet_dict_Remove_Xrecord(dictName_DEF_SEC, "PSM_TRS_DEF_SEC")
    End Sub

    ''' <summary>
    ''' Removes one xrecord from a named dictionary under the named objects dictionary. A missing
    ''' dictionary means nothing is done. A missing key makes GetAt throw, which is swallowed. The
    ''' dictionary is opened for read and upgraded only when a removal is needed.
    ''' </summary>
    Public Shared Sub acadnet_dict_Remove_Xrecord(DictName As String, KeyRec As String)
        Dim ThisDrawingDatabase = acadnet_document_GetDatabase()
        Using lock = acadnet_document_Get().LockDocument
            Using myT = ThisDrawingDatabase.TransactionManager.StartTransaction()
                Dim ThisDict = CType(myT.GetObject(ThisDrawingDatabase.NamedObjectsDictionaryId, TV.OpenMode.ForRead, False), TV.DBDictionary)
                Dim dict As TV.DBDictionary
                If ThisDict.Contains(DictName) Then
                    dict = CType(myT.GetObject(ThisDict.GetAt(DictName), TV.OpenMode.ForRead), TV.DBDictionary)
                    Dim idRec As TV.ObjectId
                    Try
                        idRec = dict.GetAt(KeyRec)
                        If dict.Contains(idRec) Then
                            dict.UpgradeOpen()
                            dict.Remove(idRec)
                            myT.GetObject(idRec, TV.OpenMode.ForRead)
                        End If
                    Catch ex As Exception

                    End Try
                    ' Commit happens only when the dictionary exists; otherwise the transaction is
                    ' disposed with nothing changed.
                    myT.Commit()
                End If

            End Using
        End Using
    End Sub

    Public Shared Sub ACADNET_BLOCKS_CAN_DELETE()
        Call acadnet_blocks_clear()
    End Sub

    ''' <summary>
    ''' Returns the first non-empty author name in project route order, or "" when there is none or
    ''' when walking the list throws.
    ''' </summary>
    Public Shared Function acadnet_Plan_getDefautAutor() As String

        Try

            For i As Integer = 0 To psm_Vars.PrTrasses.Count - 1

                If psm_Vars.PrTrasses.Item(i).AutorName <> "" Then
                    Return psm_Vars.PrTrasses.Item(i).AutorName
                End If

            Next

        Catch ex As Exception

        End Try

        Return ""

    End Function

    Public Shared Function acadnet_WorkDoc() As Document
        Return _WorkDoc
    End Function

    Public Shared Function acadnet_WorKDoc_GetName() As String

        Return _WorkDoc.Name
    End Function

    ''' <summary>
    ''' Scans backward for the last backslash and returns the rest, upper-cased, with ".DWG"
    ''' removed. Mid is one-based, so i + 2 starts just after the backslash: "C:\Work\plan.dwg"
    ''' gives "PLAN". A name with no backslash returns "".
    ''' </summary>
    Public Shared Function acadnet_WorKDoc_Get_Only_Name() As String
        Dim shFullDocName As String = _WorkDoc.Name
        Dim NameCur As String = ""
        Try
            For i As Integer = shFullDocName.Length - 1 To 0 Step -1
                If CType(shFullDocName(i), String) = "\" Then
                    Return Mid(shFullDocName, i + 2).ToUpper.Replace(".DWG", "")
                End If
            Next
        Catch ex As Exception

        End Try

        Return NameCur
    End Function

    ''' <summary>
    ''' Copies the polyline vertices into 3D points with Z = 0. It stops when GetPoint2dAt throws
    ''' past the last vertex, so a polyline with no vertices gives an empty collection.
    ''' </summary>
    Public Shared Function acadnet_primitive_PolyLine_To_p3dColl(plo As TV.Polyline) As TM.Point3dCollection
        Dim p3dColl As New TM.Point3dCollection
        Dim n_pnt As Integer = 0
        Dim myp2d As TM.Point2d

        Do

            ' получаем точку
            Try
                myp2d = plo.GetPoint2dAt(n_pnt)
            Catch ex As Exception
                Exit Do
            End Try

            p3dColl.Add(New TM.Point3d(myp2d.X, myp2d.Y, 0))

            n_pnt += 1

        Loop

        Return p3dColl
    End Function

    ''' <summary>
    ''' Deletes the route's existing casings found in the selection first, then draws a casing for
    ''' each pipe, so casings are not doubled.
    ''' </summary>
    Public Shared Sub COMM_UPDATE_PLAN_FUTLARS(trs As Trassa, ss As HostMgd.EditorInput.SelectionSet)

        acadnet_primitive_delete_Futlars_fromPlan_ByTrassa(trs, ss)

        With trs

            For i As Integer = 0 To .Trubs.Count - 1

                acadnet_primitive_add_Futlar_toPlan(.Trubs(i))

            Next

        End With

    End Sub

    ''' <summary>
    ''' A Nothing selection deletes nothing. A selected object is deleted only if its handle
    ''' identifies a casing tied to this route's axis handle.
    ''' </summary>
    Public Shared Sub acadnet_primitive_delete_Futlars_fromPlan_ByTrassa(Trs As Trassa, ss As HostMgd.EditorInput.SelectionSet)

        If ss Is Nothing Then Exit Sub

        For i As Integer = 0 To ss.Count - 1

            Dim TrassHandle As String = ""

            Dim ObjId = ss.Item(i).ObjectId

            Dim pik1 As piket = Nothing

            acadnet_Primitive_GetByID(ObjId, Nothing, TrassHandle, pik1)


            If acadnet_isFutlar_ByTrassa(TrassHandle, Trs.AXE.ID) Then
                acadnet_Primitive_Delete(TrassHandle)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns False, the default value left by Exit Function, when the pipe has no casing or the
    ''' casing diameter is zero or less.
    ''' </summary>
    Public Shared Function acadnet_primitive_add_Futlar_toPlan(Trb As Communic) As Boolean
        Dim flDobav As Boolean = False

        If Trb.prFut Is Nothing Then Exit Function

        If Trb.prFut.GetDF <= 0 Then Exit Function

        flDobav = acad_add_plan_futlar(New ObjPoverh, Trb)

        Return flDobav

    End Function


    ''' <summary>
    ''' Добавление футляра заданного участка трубы на план.
    ''' </summary>
    ''' <param name="Futlar"></param>
    ''' <param name="trb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Shared Function acad_add_plan_futlar(Futlar As ObjPoverh, trb As Communic) As Boolean

        ' The rectangle starts LX mm past p1 and is PlanLen minus LX minus RX long (in metres);
        ' its half-width is half the casing diameter in metres. Example: LX 500, RX 300, PlanLen
        ' 10, DF 400 give DXA 0.5, DXc 9.2 and DY 0.2, so the corners run from p1.x+0.5 to
        ' p1.x+9.7 at p1.y±0.2.
        Try

            Dim p1 As New piket(trb.AXE.PlanSegment.x, trb.AXE.PlanSegment.y, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim p2 As New piket(trb.AXE.PlanSegment.base.x, trb.AXE.PlanSegment.base.y, Nothing, Nothing, Nothing, Nothing, "", False)

            Dim Angle As Double
            Dim DXA As Double, DXB As Double
            Dim DXc As Double
            Dim DY As Double

            Angle = COMM_ATN2(p1, p2)
            DXA = trb.prFut.LX / 1000
            DXB = trb.prFut.RX / 1000
            DXc = trb.PlanLen - DXA - DXB
            DY = trb.prFut.GetDF / 2 / 1000

            Dim PLACED = New piket(DXc, DY, Nothing, Nothing, Nothing, Nothing, "", False)
            ' XY holds the first corner and the other corners are chained onto it, in the order
            ' lower-left, upper-left, upper-right, lower-right, which yields one closed polyline.
            Dim XY = New piket(p1.x + DXA, p1.y - PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False)

            XY.Add(New piket(p1.X + DXA, p1.Y + PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))
            XY.Add(New piket(p1.X + DXA + PLACED.x, p1.Y + PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))
            XY.Add(New piket(p1.X + DXA + PLACED.x, p1.Y - PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))

            Dim cH = acadnet_add_polyLine2d(XY, True, False, "", "_PSM_PR_FUTLARS", 0, 1, 0, 0)
            acadnet_Layer_SetLW("_PSM_PR_FUTLARS", TV.LineWeight.LineWeight030)
            acadnet_Primitive_GetByHandle(cH, Nothing, False)

            acadnet_primitive_SetLineWeight(cH, TV.LineWeight.ByLayer)

            ' The angle from COMM_ATN2 is taken as radians and converted to degrees for the rotate
            ' helper. The pivot is p1, the same origin used to build the rectangle.
            acadnet_Primitive_Rotate(cH, Angle * 180 / Math.PI, p1)


            Futlar.AXE = XY
            Futlar.AXE.ID = cH
            Futlar._TypeObj = "_PSM_PR_FUTLAR"

            acadnet_Futlar_SetXData(Futlar, trb.MyTrassa, trb.prFut.GetDF)

            ' MsgStart is set True on both the success path and the failure path.
            psm_Vars.MsgStart = True

            Return True

        Catch ex As Exception
            psm_Vars.MsgStart = True
            psm_Msg_Box("Ошибка 35" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Draws a closed rectangle from p1 as long as the p1–p2 distance, extending W on each side, so
    ''' it is 2W wide in drawing units with no millimetre conversion, on the surface-objects layer.
    ''' It returns the new handle.
    ''' </summary>
    Public Shared Function acadnet_add_polyline_parallel(p1 As piket, p2 As piket, W As Double) As String

        Dim Angle As Double
        Dim DXc As Double

        Angle = COMM_ATN2(p1, p2) ' угол
        DXc = p1.Len(p2)

        Dim PLACED = New piket(DXc, W, Nothing, Nothing, Nothing, Nothing, "", False)
        Dim XY = New piket(p1.x, p1.y - PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False)

        XY.Add(New piket(p1.X, p1.Y + PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))
        XY.Add(New piket(p1.X + PLACED.x, p1.Y + PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))
        XY.Add(New piket(p1.X + PLACED.x, p1.Y - PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))

        Dim cH = acadnet_add_polyLine2d(XY, True, False, "", "_PSM_OBJECTS_POVERH", 0, 1, 0, 0)
        acadnet_Layer_SetLW("_PSM_OBJECTS_POVERH", TV.LineWeight.LineWeight030)
        acadnet_Primitive_GetByHandle(cH, Nothing, False)

        acadnet_primitive_SetLineWeight(cH, TV.LineWeight.ByLayer)


        acadnet_Primitive_Rotate(cH, Angle * 180 / Math.PI, p1)

        Return cH

    End Function

    ''' <summary>
    ''' Draws a casing between two picked points, using the nominal diameter for the drawn width and
    ''' storing the real diameter on the pipe. It then works out the casing offsets LX and RX from
    ''' the segment ends and saves the route segments.
    ''' </summary>
    Public Shared Function acadnet_add_plan_futlar_ByPoints2(Futlar As ObjPoverh, p1 As piket, p2 As piket, DF_real As Integer, DF_Uslovn As Integer, trs As Trassa, ByRef trb As Communic) As Boolean

        Try

            Dim Angle As Double
            Dim DXc As Double

            Angle = COMM_ATN2(p1, p2) ' угол
            DXc = p1.Len(p2)

            Dim DY = DF_Uslovn / 2 / 1000
            Dim PLACED = New piket(DXc, DY, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim XY = New piket(p1.x, p1.y - PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False)

            XY.Add(New piket(p1.X, p1.Y + PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))
            XY.Add(New piket(p1.X + PLACED.x, p1.Y + PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))
            XY.Add(New piket(p1.X + PLACED.x, p1.Y - PLACED.y, Nothing, Nothing, Nothing, Nothing, "", False))

            Dim cH = acadnet_add_polyLine2d(XY, True, False, "", "_PSM_PR_FUTLARS", 0, 1, 0, 0)
            acadnet_Layer_SetLW("_PSM_PR_FUTLARS", TV.LineWeight.LineWeight030)
            acadnet_Primitive_GetByHandle(cH, Nothing, False)

            acadnet_primitive_SetLineWeight(cH, TV.LineWeight.ByLayer)


            acadnet_Primitive_Rotate(cH, Angle * 180 / Math.PI, p1)

            ' The real diameter is stored as text, while the drawn width used DF_Uslovn.
            trb.prFut.DF = DF_real.ToString


            ' Расчет расстояний
            Dim DT As piket = trb.AXE.PlanSegment

            Dim L1, L2 As Double
            Dim LeftColHalfDia As Integer = 0
            Dim RightColHalfDia As Integer = 0

            L1 = DT.Len(p1)
            L2 = DT.Len(p2)

            If trb.LColVis AndAlso trb.dtColLeft IsNot Nothing Then
                ' CInt rounds the half-diameter; a well of diameter 1000 gives 500 mm. Hidden or
                ' missing wells contribute 0.
                LeftColHalfDia = CInt(trb.dtColLeft.cDia / 2)
            End If

            If trb.RColVis AndAlso trb.dtColRight IsNot Nothing Then
                RightColHalfDia = CInt(trb.dtColRight.cDia / 2)
            End If

            ' Whichever picked point is nearer the segment start sets LX, and the other sets RX
            ' from the segment end. Example: start to p1 is 2.5 m, end to p2 is 1.2 m, left well
            ' 1000 and right well hidden give LX = 2500 − 500 = 2000 and RX = 1200.
            If L1 < L2 Then
                trb.prFut.LX = CInt(DT.Len(p1) * 1000) - LeftColHalfDia
                trb.prFut.RX = CInt(DT.base.Len(p2) * 1000) - RightColHalfDia
            Else
                trb.prFut.LX = CInt(DT.Len(p2) * 1000) - LeftColHalfDia
                trb.prFut.RX = CInt(DT.base.Len(p1) * 1000) - RightColHalfDia
            End If


            Futlar.AXE = XY
            Futlar.AXE.ID = cH
            Futlar._TypeObj = "_PSM_PR_FUTLAR"

            trb.prFut.HandlePlanElement = cH

            acadnet_Futlar_SetXData(Futlar, trs, DF_real)

            psm_Vars.MsgStart = True

            ' перезаписываем сегменты подключенной трассы
            trs.SaveLocal_Data_Segments(False, False, False)

            Return True

        Catch ex As Exception
            ' Unlike acad_add_plan_futlar, this failure path leaves MsgStart unchanged.
            psm_Msg_Box("Ошибка 36" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False

        End Try

    End Function


End Class
