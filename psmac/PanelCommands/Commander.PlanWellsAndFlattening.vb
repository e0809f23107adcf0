' Adds drawing commands for route plans and elevation marks. They find and mark crossings between
' selected polylines, lower and recolor boundary polylines, flatten 3D polylines into 2D ones on
' the same layer, rebuild well blocks along designed routes, delete elevation marks by height, and
' tag mark texts with extended data. Well blocks pass from COMM_PLAN_CREATE_MODEL through
' COMM_PLAN_INSERT_COLODEC into psm_plan_Colodec_CreateImge, which defines a block once per name
' and fills it by a type code; the new reference's handle is stored back on the pipe. The commands
' share the route list and the global piket list held in psm_Vars.
Imports psm_ac.modGlobals
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global

Namespace PanelCommands
Partial Public Class Commander


#Region "команды относящиеся к плану трассы"

    ''' <summary>
    ''' Tests each pair of selected lightweight polylines with acadnet_primitive_Cross, puts an
    ''' ellipse at every returned point on layer "_PSM_INTERSECT_ELLIPCE", and reports the total
    ''' number of points found.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_BIM_CALC_PNT")>
    Public Sub COMM_BIM_CALC_CROSS()
        ' Выбираем полигоны
        Dim user_choice_id_objects As HostMgd.EditorInput.SelectionSet
        user_choice_id_objects = acadnet_getSelectUserSet("Укажите полилинию", "LWPOLYLINE", "*", "")

        'Проходимся по каждому выбранному объекту
        If user_choice_id_objects IsNot Nothing Then
            ' Running total of crossing points over all pairs; pairs returning 2, 0 and 1 points
            ' give k = 3.
            Dim k As Integer = 0
            For Each acSSObj As HostMgd.EditorInput.SelectedObject In user_choice_id_objects

                ' Проверяем, что каждый из возвращенных объектов SelectionSet
                ' на самом деле есть объект
                Dim acObj As Teigha.DatabaseServices.Polyline
                ' When this lookup returns Nothing, the object is never used as the first polyline
                ' of a pair.
                acObj = acad_function_net.acadnet_Primitive_GetByID(acSSObj.ObjectId)


                'проверяем каждый объект найденный в наборе "Выделения" кроме текущего 
                If acObj IsNot Nothing Then


                    For Each acSSObj1 As HostMgd.EditorInput.SelectedObject In user_choice_id_objects

                        ' Each pair is processed once, in the order of ascending handles, so every
                        ' crossing gets one ellipse and is counted once in k.
                        If acSSObj.ObjectId.Handle.Value < acSSObj1.ObjectId.Handle.Value Then


                            Dim acObj1 As Teigha.DatabaseServices.Polyline
                            acObj1 = acad_function_net.acadnet_Primitive_GetByID(acSSObj1.ObjectId)

                            Dim pnts As psm_Kernel.Pikets
                            ' Returns the crossing points of the two polylines as a Pikets
                            ' collection; only a non-empty result adds to k and draws ellipses.
                            pnts = acad_function_net.acadnet_primitive_Cross(acObj, acObj1)
                            If pnts.Count > 0 Then
                                k += pnts.Count
                                For Each pnt As piket In pnts

                                    acad_function_net.acadnet_add_Ellipse(pnt, 1, 1, "", 1, "", "_PSM_INTERSECT_ELLIPCE", 0, 0)

                                Next
                            End If

                        End If


                    Next

                End If

            Next
            ' Shown whenever a selection was made, so a selection with no crossings reports k=0.
            MsgBox("k=" & k)
        End If
    End Sub
    ''' <summary>
    ''' Lowers the elevation of each selected lightweight polyline by one drawing unit and sets
    ''' color index 6, so 150.0 becomes 149.0; every run of the command lowers the same polylines
    ''' again.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_BIM_LINE_DH")>
    Public Sub COMM_BIM_LINE_DH()
        ' Выбираем полигоны
        Dim user_choice_id_objects As HostMgd.EditorInput.SelectionSet
        user_choice_id_objects = acadnet_getSelectUserSet("Укажите границы территории ", "LWPOLYLINE", "*", "")


        'Проходимся по каждому выбранному объекту
        If user_choice_id_objects IsNot Nothing Then


            For Each acSSObj As HostMgd.EditorInput.SelectedObject In user_choice_id_objects

                ' Проверяем, что каждый из возвращенных объектов SelectionSet
                ' на самом деле есть объект
                Dim acObj As Teigha.DatabaseServices.Polyline
                acObj = acad_function_net.acadnet_Primitive_GetByID(acSSObj.ObjectId)
                ' The elevation and color setters are addressed by handle string rather than by
                ' the object already in hand.
                Dim handle As String = acObj.Handle.ToString
                Dim elevation As Double

                elevation = acObj.Elevation
                elevation -= 1
                acad_function_net.acadnet_Primitive_Set_Elevation(handle, elevation)
                acad_function_net.acadnet_Primitive_SetColor(handle, 6)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Flattens one picked 3D polyline: only a Polyline3d goes on, the X and Y of each vertex are
    ''' chained into pikets with Z dropped, and a 2D polyline is drawn on the source layer, which is
    ''' left in place.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_POLY_3D_2D")>
    Public Sub COMM_3D_TO_2D()
        'выбираем объект
        Dim handle As String = ""
        Dim ent_3d As Teigha.DatabaseServices.Entity
        If acadnet_Primitive_GetUserEnt(handle, "Укажите объект 3D-полилинии") Then
            ent_3d = acad_function_net.acadnet_Primitive_GetByHandle(handle)


            If ent_3d IsNot Nothing Then

                If TypeOf ent_3d Is Teigha.DatabaseServices.Polyline3d Then
                    Dim poly3d As Teigha.DatabaseServices.Polyline3d
                    poly3d = CType(ent_3d, Teigha.DatabaseServices.Polyline3d)

                    Dim layer As String = ent_3d.Layer
                    Dim acDoc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get
                    Dim db As Teigha.DatabaseServices.Database = acDoc.Database

                    ' Stays Nothing until the first vertex; that vertex becomes the head piket and
                    ' later ones are added to it, so a piket serves as both a point and a list.
                    Dim pnts As piket = Nothing

                    ' Vertices are separate database objects, so they are opened ForRead inside a
                    ' document lock and a transaction; the commit only closes the read.
                    Using acDoc.LockDocument
                        Using acTrans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                            ' Enumerating a Polyline3d yields vertex ObjectIds, each cast to
                            ' PolylineVertex3d to read its Position.
                            For Each objid In poly3d

                                Dim acVertexComponent2 As Teigha.DatabaseServices.PolylineVertex3d = CType(acTrans.GetObject(CType(objid,
                      Teigha.DatabaseServices.ObjectId), Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.PolylineVertex3d)
                                Dim pnt2 = acVertexComponent2.Position
                                If pnts Is Nothing Then
                                    pnts = New piket(pnt2.X, pnt2.Y)
                                Else
                                    pnts.Add(New piket(pnt2.X, pnt2.Y))
                                End If
                            Next
                            acTrans.Commit()
                        End Using
                    End Using
                    ' Any exception while creating the 2D polyline is discarded, so a failure
                    ' leaves nothing drawn and shows no message.
                    Try
                        acad_function_net.acadnet_add_polyLine2d(pnts, True, False, "", layer)
                    Catch ex As Exception

                    End Try

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a 3D polyline into a piket chain that keeps Z as a descrH height described "не
    ''' определен", returning the head piket or Nothing when there are no vertices. The first
    ''' assignment converts the Entity to Polyline3d without a type check, so callers must pass a 3D
    ''' polyline.
    ''' </summary>
    Public Function psm_Read_coord_3dpoly(entp3d As Teigha.DatabaseServices.Entity) As piket

        Dim pol3d As Teigha.DatabaseServices.Polyline3d = entp3d
        Dim acDoc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get
        Dim db As Teigha.DatabaseServices.Database = acDoc.Database
        Dim pnts As piket = Nothing

        Using acDoc.LockDocument
            Using acTrans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                For Each objid In pol3d
                    Dim acVertexComponent2 As Teigha.DatabaseServices.PolylineVertex3d = CType(acTrans.GetObject(CType(objid,
                                                                        Teigha.DatabaseServices.ObjectId), Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.PolylineVertex3d)
                    Dim pnt2 = acVertexComponent2.Position
                    If pnts Is Nothing Then
                        pnts = New piket(pnt2.X, pnt2.Y, New descrH(pnt2.Z, "не определен"))
                    Else
                        pnts.Add(New piket(pnt2.X, pnt2.Y, New descrH(pnt2.Z, "не определен")))
                    End If
                Next
                acTrans.Commit()
            End Using
        End Using

        Return pnts
    End Function


    ''' <summary>
    ''' Multi-select form of PSM_POLY_3D_2D: each selected Polyline3d is flattened the same way with
    ''' its own lock and transaction, and other entity types are passed over.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_POLYS_3D_2D")>
    Public Sub COMM_3D_TO_2D_MANI()
        Dim user_choice_id_objects As HostMgd.EditorInput.SelectionSet
        ' The type filter is left empty here, where other commands pass "LWPOLYLINE", so the
        ' TypeOf test below does the filtering.
        user_choice_id_objects = acadnet_getSelectUserSet("Укажите объект 3D-полилинии", "", "*", "")

        If user_choice_id_objects IsNot Nothing Then
            Dim acDoc As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get
            Dim db As Teigha.DatabaseServices.Database = acDoc.Database
            'Проходимся по каждому выбранному объекту

            For Each acSSObj As HostMgd.EditorInput.SelectedObject In user_choice_id_objects

                ' Проверяем, что каждый из возвращенных объектов SelectionSet
                ' на самом деле есть объект
                Dim ent_3d As Teigha.DatabaseServices.Entity
                ent_3d = acad_function_net.acadnet_Primitive_GetByID(acSSObj.ObjectId)


                If TypeOf ent_3d Is Teigha.DatabaseServices.Polyline3d Then
                    Dim layer As String = ent_3d.Layer
                    Dim poly3d As Teigha.DatabaseServices.Polyline3d
                    poly3d = CType(ent_3d, Teigha.DatabaseServices.Polyline3d)

                    Dim pnts As piket = Nothing

                    Using acDoc.LockDocument
                        Using acTrans As Teigha.DatabaseServices.Transaction = db.TransactionManager.StartTransaction()
                            For Each objid In poly3d

                                Dim acVertexComponent2 As Teigha.DatabaseServices.PolylineVertex3d = CType(acTrans.GetObject(CType(objid,
                                Teigha.DatabaseServices.ObjectId), Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.PolylineVertex3d)
                                Dim pnt2 = acVertexComponent2.Position
                                If pnts Is Nothing Then
                                    pnts = New piket(pnt2.X, pnt2.Y)
                                Else
                                    pnts.Add(New piket(pnt2.X, pnt2.Y))
                                End If
                            Next
                            acTrans.Commit()
                        End Using
                    End Using
                    Try
                        acad_function_net.acadnet_add_polyLine2d(pnts, True, False, "", layer)
                    Catch ex As Exception

                    End Try

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds well blocks for every pipe of every designed route. A visible left well replaces
    ''' the block named by the first part of the stored ID with one inserted at the pipe's plan
    ''' segment; the last pipe of a route also gets a right well at the segment base. Each route is
    ''' then saved with SaveLocal_Data_Segments. When PrTrasses is Nothing the command does nothing
    ''' and shows no message.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_PLAN_MODEL")>
    Public Sub COMM_PLAN_CREATE_MODEL()

        If psm_Vars.PrTrasses IsNot Nothing Then
            If psm_Vars.PrTrasses.Count = 0 Then
                MsgBox("Нет проектируемых трасс или трассы не загружены в программу")
                Exit Sub
            End If
            Dim AcDoc As HostMgd.ApplicationServices.Document
            AcDoc = acad_function_net.acadnet_document_Get
            Dim db As Teigha.DatabaseServices.Database
            db = acad_function_net.acadnet_document_GetDatabase()
            Dim trb As Trassa
            For Each trb In psm_Vars.PrTrasses
                For Each trub As Communic In trb.Trubs
                    Dim IdColLeft As String = ""
                    Dim IdColRight As String = ""
                    ' Captured before the left-well update overwrites it, so the last-pipe
                    ' deletion below still uses the handles from the previous run.
                    Dim IdOld As String = trub.IDObjPlan_elemColodec
                    If trub.LColVis Then
                        ' удаляем блок колодца левого
                        acad_function_net.acadnet_Primitive_Delete(Split(IdOld, ":")(0))
                        'вставляем блок основаный на размерах колодца

                        Dim dt As DataColdec = trub.dtColLeft
                        IdColLeft = COMM_PLAN_INSERT_COLODEC(dt, trub, db, trub.AXE.PlanSegment)

                        'присваиваем обьъекту трубопровода 
                        trub.IDObjPlan_elemColodec = IdColLeft

                    End If
                    ' GetNextTrb(1) returning Nothing marks the last pipe of a route. Here the
                    ' ID stored before this pass is expected as "left:right". With no colon, the index (1) throws
                    ' after the first delete has already run, and the Try swallows it.
                    If trub.GetNextTrb(1) Is Nothing Then
                        Try
                            acad_function_net.acadnet_Primitive_Delete(IdOld.Split(":")(0))
                            acad_function_net.acadnet_Primitive_Delete(IdOld.Split(":")(1))
                        Catch ex As Exception

                        End Try
                        If trub.RColVis Then
                            Dim dt As DataColdec = trub.dtColRight
                            IdColRight = COMM_PLAN_INSERT_COLODEC(dt, trub, db, trub.AXE.PlanSegment.base)
                            ' Stores "left:right" handles, e.g. "2A1:2B4"; with no left well this
                            ' pass IdColLeft is empty and the value becomes ":2B4".
                            trub.IDObjPlan_elemColodec = IdColLeft & ":" & IdColRight
                        End If
                    End If

                Next
                trb.SaveLocal_Data_Segments()
            Next


        End If


    End Sub
    ''' <summary>
    ''' Returns 1 for any input, the same type code COMM_PLAN_INSERT_COLODEC passes when building
    ''' blocks.
    ''' </summary>
    Public Function psm_Colodec_GetImageType(col As DataColdec) As Integer
        Return 1
    End Function
    ''' <summary>
    ''' Turns a well's diameter into a radius rg = cDia / 2, converted to Integer with banker's
    ''' rounding, so 1500 gives 750 and 1001 gives 500. It builds or reuses a type-1 block sized
    ''' (rg, rg), inserts it at PosPlan on a layer suffixed with rg, and returns the new reference's
    ''' handle. Nothing col, or a thrown block build, returns "".
    ''' </summary>
    Public Function COMM_PLAN_INSERT_COLODEC(col As DataColdec, trb As Communic, db As Teigha.DatabaseServices.Database, PosPlan As piket) As String


        If col IsNot Nothing Then
            Dim rg As Integer = col.cDia / 2


            Dim BlkName As String = ""
            Dim isCreate As Boolean = True
            Try
                isCreate = psm_plan_Colodec_CreateImge(New piket(rg, rg), 350, 0, 7, 100, BlkName, db, 1)
            Catch ex As Exception
                isCreate = False
            End Try

            If isCreate = True Then ' удается сформировать блок 
                ' Applied to all three axes, so a block built with 750-unit geometry is 0.75 units
                ' in the drawing.
                Dim scal As Double = 0.001
                Dim idnew As Teigha.DatabaseServices.ObjectId

                idnew = acad_function_net.acadnet_add_BlockReference(PosPlan, BlkName, scal, scal, scal, 0, "_PSM_PLAN_COLODEC_MODEL_PLITA_" & rg)
                Dim hand As String = ""
                ' The handle of the new reference comes back through the ByRef third argument.
                acad_function_net.acadnet_Primitive_GetByID(idnew, db, hand)

                COMM_PLAN_INSERT_COLODEC = hand
            Else
                COMM_PLAN_INSERT_COLODEC = ""
            End If

        Else
            COMM_PLAN_INSERT_COLODEC = ""
        End If

    End Function
    ''' <summary>
    ''' Names the block from size.x and type and adds geometry only when acadnet_Blocks_AddByName
    ''' reports the name as new, so an existing block is reused whatever rg, color or zazor are.
    ''' Types 1–5 get an ellipse sized by D at the origin; 6–8 get a rectangle from (-D, -size.y) to
    ''' (D, size.y). Types 4 and 6 add an ellipse of rg, which type 5 shifts right by D - rg -
    ''' zazor. Types 3 and 8 add an 800×400 oval, and type 2 a 580×300 oval. Every path that does
    ''' not throw returns True.
    ''' </summary>
    Public Function psm_plan_Colodec_CreateImge(size As piket, rg As Integer, ang As Double, color As Integer, zazor As Integer, ByRef BlkName As String, ByRef db As Teigha.DatabaseServices.Database, type As Integer) As Boolean
        Dim D As Integer = size.x
        ' size.x 750 with type 1 gives "_PSM_COLODEC_PROJECT_750_type_1".
        BlkName = "_PSM_COLODEC_PROJECT_" & D & "_type_" & type
        Dim isExist As Boolean
        acad_function_net.acadnet_Blocks_AddByName(BlkName, isExist)
        If isExist = False Then
            Dim img_model As acad_function_net.acad_ImageDataPrimitive = Nothing
            Dim img_spec As acad_function_net.acad_ImageDataPrimitive = Nothing
            Dim pnt As New piket(0, 0)

            If type > 0 And type < 6 Then
                img_model = acad_function_net.acadnet_CreateImage_Ellipse(pnt, D, color, "", 1, "", "0")
            End If


            If type > 5 And type < 9 Then
                Dim s1 = size.y
                Dim r = D

                Dim pnts As New piket(-r, -s1)
                pnts.Add(New piket(-r, s1))
                pnts.Add(New piket(r, s1))
                pnts.Add(New piket(r, -s1))
                img_model = acad_function_net.acadnet_createImage_polyLine2d(pnts, True, False, "0")
            End If

            If type = 5 Or type = 4 Or type = 6 Then

                ' With D = 500, rg = 350 and zazor = 100, the second ellipse sits at x = 50 for
                ' type 5 and at x = 0 for types 4 and 6.
                Dim sm = D - rg - zazor
                If type <> 5 Then sm = 0
                Dim p1 As New piket(pnt.x + sm, pnt.y)
                img_spec = acad_function_net.acadnet_CreateImage_Ellipse(p1, rg, color, "", 1, "", "0")
            End If

            If type = 3 Or type = 8 Then
                img_spec = New acad_function_net.acad_ImageDataPrimitive
                img_spec.Ent = acadnet_CreateImage_Spec_Oval(800, 400)

            End If
            If type = 2 Then
                img_spec = New acad_function_net.acad_ImageDataPrimitive
                img_spec.Ent = acadnet_CreateImage_Spec_Oval(580, 300)
                ' Moves the oval down by D - 390, e.g. 110 units for D = 500.
                Dim sm = D - 290 - 100
                acad_function_net.acadnet_Primitive_move_3D_byEnt(img_spec.Ent, New piket(0, -sm), 0)

            End If


            ' Entities go into the block definition named BlkName rather than into model space.
            If img_model IsNot Nothing Then acad_function_net.acadnet_add_entity_to_DataBase(db, img_model.Ent, BlkName)
            If img_spec IsNot Nothing Then acad_function_net.acadnet_add_entity_to_DataBase(db, img_spec.Ent, BlkName)


        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds an oval of width w and overall length D as a rectangle of half-height s = sqrt(D² -
    ''' w²)/2 whose top and bottom edges get equal bulges. The bulge kp is sagitta over half-chord:
    ''' the sagitta (D - 2s)/2 makes each arc reach the full length. For D = 800 and w = 400, s ≈
    ''' 346.4 and kp ≈ 53.6/200 ≈ 0.268. D*D is Integer arithmetic, so D above 46340 overflows.
    ''' </summary>
    Public Function acadnet_CreateImage_Spec_Oval(D As Integer, w As Integer) As Teigha.DatabaseServices.Polyline
        Dim pl1 As New Teigha.DatabaseServices.Polyline

        Dim s = Math.Sqrt(D * D - w * w) / 2
        Dim xa = w / 2
        Dim dl = D / 1
        Dim kx = dl / 2

        pl1.AddVertexAt(0, New Teigha.Geometry.Point2d(-xa, -s), 0, 0, 0)
        pl1.AddVertexAt(1, New Teigha.Geometry.Point2d(-xa, s), 0, 0, 0)
        pl1.AddVertexAt(2, New Teigha.Geometry.Point2d(xa, s), 0, 0, 0)
        pl1.AddVertexAt(3, New Teigha.Geometry.Point2d(xa, -s), 0, 0, 0)
        ' A fifth vertex repeating the first closes the outline without setting the Closed flag.
        pl1.AddVertexAt(4, New Teigha.Geometry.Point2d(-xa, -s), 0, 0, 0)

        Dim kp = (dl - 2 * s) / 2 / xa
        ' Negative bulges make the top edge (left to right) and the bottom edge (right to left)
        ' arc outward; the polyline is returned without being added to a database.
        pl1.SetBulgeAt(1, -kp)
        pl1.SetBulgeAt(3, -kp)

        Return pl1


    End Function
    ''' <summary>
    ''' Builds and inserts one block for each type code 1 to 8 with size (500, 500), rg 350 and
    ''' zazor 100, placing them along the X axis at x = 2, 4, …, 16.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_PLAN_COL")>
    Public Sub COMM_TEST_PL()
        Dim db As Teigha.DatabaseServices.Database
        db = acad_function_net.acadnet_document_GetDatabase

        For k = 1 To 8
            Dim BlkName As String = ""
            Dim d = 500
            Dim rg = 350
            If psm_plan_Colodec_CreateImge(New piket(d, 500), rg, 0, 0, 100, BlkName, db, k) Then
                Dim scal As Double = 0.001
                Dim idnew As Teigha.DatabaseServices.ObjectId

                idnew = acad_function_net.acadnet_add_BlockReference(New piket(k * 2, 0), BlkName, scal, scal, scal, 0, "_PSM_PLAN_COLODEC_MODEL_PLITA_" & d)
                Dim hand As String = ""
                acad_function_net.acadnet_Primitive_GetByID(idnew, db, hand)

            End If
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Deletes the drawing objects of marks whose first or second height equals the entered value
    ''' exactly as a Double, so 12.5 does not match a stored 12.4999. Only deletions that report
    ''' success are counted; the pikets stay in mggtPiketsAll.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_PIK_DEL")>
    Public Sub COMM_DEL_PIKET_VAL()
        Dim val = acadnet_getDistance("Укажите высоту отметки")
        Dim k As Integer = 0
        If psm_Global.psm_Vars.mggtPiketsAll IsNot Nothing Then


            For Each pik As piket In psm_Global.psm_Vars.mggtPiketsAll

                Dim del As Boolean = False
                If pik IsNot Nothing Then
                    If pik.H1 IsNot Nothing Then
                        del = pik.H1.H = val
                    End If
                    If pik.H2 IsNot Nothing And del = False Then
                        del = pik.H2.H = val
                    End If
                    If del = True Then
                        If acad_function_net.acadnet_Primitive_Delete(pik.ID) Then
                            k += 1

                        End If

                    End If
                End If


            Next
            If k > 0 Then
                MsgBox("Удалено " & k & " отметок со значением высот = " & val)
            Else
                MsgBox("Отметки с заданым значением высоты для удаление не найдены")
            End If
        Else

            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Writes extended data onto each mark's height texts: a label naming which height the text
    ''' shows, and the piket's ID, typed by XD_APP and XD_STR, which links each text back to its
    ''' mark. The count s grows for each text ID present, whatever the write returns.
    ''' </summary>
    <Teigha.Runtime.CommandMethod("PSM_INFO_TO_TEXT")>
    Public Sub COMM_SET_INFO_TO_TEXT()

        If psm_Global.psm_Vars.mggtPiketsAll IsNot Nothing Then

            Dim s = 0
            For Each psm As psm_Kernel.piket In psm_Global.psm_Vars.mggtPiketsAll
                If psm IsNot Nothing Then
                    Dim xdata() As Integer = {XD_APP, XD_STR}
                    Dim xd() As Object = {"ВЫСОТА ОТМЕТКИ 1", psm.ID}
                    Dim xd2() As Object = {"ВЫСОТА ОТМЕТКИ 2", psm.ID}
                    If psm.IDtext1 <> "" Then
                        acad_function_net.acadnet_primitive_write_Xdata(psm.IDtext1, xdata, xd, True)
                        s += 1
                    End If

                    If psm.IDtext2 <> "" Then
                        acad_function_net.acadnet_primitive_write_Xdata(psm.IDtext2, xdata, xd2, True)
                        s += 1
                    End If
                End If
            Next
            MsgBox("Информация записана в " & s & " объектов высот отметок")
        Else
            Exit Sub

        End If

    End Sub

End Class
End Namespace
