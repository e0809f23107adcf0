' Drawing commands for triangulated surfaces and heat-network plan contours. Triangles are built
' from pickets the user picks in the drawing, either as a fixed eight-point pattern or as one or
' two triangles, or they are read from a text file. The built triangles go to shared routines that
' draw them and load them into the red or ordinary triangle collections. Picking shows temporary
' markers for the first two picks and removes them when picking ends. The contour command rebuilds
' filled outlines for heat-network routes, and a separate check recolors red triangles whose edges
' cross polylines on a chosen layer.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Gis.Map
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_atm.Global_Objects
Imports obmevel.psm_atm.Module_Indexator
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_atm.PSM_TimeCalculator
Imports obmevel.psm_dc.dao

Namespace psm_Cmd
Partial Public Class psm_commads

   ''' <summary>
   ''' Collects up to eight pickets and builds twelve triangles from them using the index table
   ''' below. Each triangle is drawn through COMM_ADD_TREANG_AUTO with color 254, and isRed selects
   ''' the red triangle set. An exception during picking ends the command before anything is drawn.
   ''' </summary>
   Public Shared Sub COMM_ADD_TREANG_BOX(ByRef isRed As Boolean)

      Dim ArrayPiket As New arrPikets
      Dim OK As Boolean = False
      Dim mbreak As Boolean = False
      Dim isSelectByPoint As Boolean = True
      Try
         ' Picking stops at eight pickets or when the picking routine reports OK. Markers created
         ' here are removed by COMM_DELETE_POINT_MARKER after the loop.
         Do While ArrayPiket.Count < 8
            acad_primitive_getPiket_OR_Gran(ArrayPiket, isRed, OK, mbreak, True, isSelectByPoint)
            If OK = True Then Exit Do
            If ArrayPiket.Count <= 2 And ArrayPiket.Count > 0 Then ' Создаем точку для отображения на чертеже

               COMM_CREATE_POINT_MARKER(ArrayPiket.Item(ArrayPiket.Count - 1))

            End If
         Loop

      Catch ex As Exception
         Exit Sub
      End Try
      COMM_DELETE_POINT_MARKER()
      Dim serv_trg(,) As Integer
      ' Twelve rows of three vertices need 36 slots, indices 0 to 35.
      Dim TreangCollection(35) As piket
      Dim tc As Integer = 0
      ' Each row lists three 1-based picket numbers, so row {7, 2, 1} takes Item(6), Item(1) and
      ' Item(0). The first rows chain consecutive pickets. The last four rows fan pickets 3-5-7
      ' from picket 1 and pickets 4-6-8 from picket 2.
      serv_trg = {{1, 2, 3}, {2, 3, 4}, {3, 4, 5}, {4, 5, 6}, {5, 6, 7}, {6, 7, 8}, {7, 8, 2}, {7, 2, 1}, {1, 3, 5}, {1, 5, 7}, {2, 4, 6}, {2, 6, 8}}
      Try
         For i As Integer = 0 To UBound(serv_trg, 1) 'Проходим по всем треугольникам

            For ii = 0 To UBound(serv_trg, 2) 'Перебираем точки в треугольники
               TreangCollection(tc) = ArrayPiket.Item(serv_trg(i, ii) - 1).Copy(True)
               tc += 1
            Next

         Next

         ' Walks the flat array three slots at a time: slots 0, 1, 2 form the first triangle and
         ' slots 33, 34, 35 the last.
         For i As Integer = 0 To TreangCollection.Length - 2 Step 3

            COMM_ADD_TREANG_AUTO(TreangCollection(i), TreangCollection(i + 1), TreangCollection(i + 2), isRed, True, 254, Teigha.DatabaseServices.LineWeight.ByLayer)
         Next

      Catch ex As Exception

      End Try

   End Sub

   ''' <summary>
   ''' Picks three pickets and links them into a chain of first picket, base and base.base. That
   ''' chain is added as a triangle and loaded into the red or ordinary collection. Returns True
   ''' only if that collection grew.
   ''' </summary>
   Public Shared Function COMM_ADD_TREANG_OLD(ByRef forRedObj As Boolean) As Boolean

      Dim ArrayPiket As New arrPikets
      Dim OK As Boolean = False
      Dim mbreak As Boolean = False
      Dim k As arrPikets
      Dim count_trg As Integer
      Try
         Do While ArrayPiket.Count < 3
            acad_primitive_getPiket_OR_Gran(ArrayPiket, forRedObj, OK, mbreak, True, False)
            If OK = True Then Exit Do
            If ArrayPiket.Count <= 2 And ArrayPiket.Count > 0 Then ' Создаем точку для отображения на чертеже

               COMM_CREATE_POINT_MARKER(ArrayPiket.Item(ArrayPiket.Count - 1))

            End If

         Loop

      Catch ex As Exception
         psm_Msg_Box("Ошибка в функции: COMM_ADD_TREANG_OLD" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
      End Try
      ' k is the collection that receives the new triangles. Its count before adding is kept to
      ' compute the return value.
      k = IIf(forRedObj = True, RedTreangles, Treangles)
      COMM_DELETE_POINT_MARKER()
      count_trg = k.Count
      If ArrayPiket.Count >= 3 Then
         Dim RegPiket As piket = Nothing
         RegPiket = ArrayPiket.Item(0)
         RegPiket.MasterH = ArrayPiket.Item(0).MasterH
         RegPiket.Add(ArrayPiket.Item(1))
         RegPiket.base.MasterH = ArrayPiket.Item(1).MasterH
         RegPiket.Add(ArrayPiket.Item(2))
         RegPiket.base.base.MasterH = ArrayPiket.Item(2).MasterH
         RegPiket.ManualAdd = True
         Call acadnet_add_Treangle(RegPiket, forRedObj, False)
         Call acad_Treang_Load_to_collecton(k, RegPiket.ID_trg, forRedObj, 0)
         ' With a fourth picket, a second triangle is built from pickets 2 and 3 plus picket 0 or
         ' 1.
         If ArrayPiket.Count = 4 Then ' Если указали 4

            ' Both branches make the same comparison, so the choice does not depend on pickets 2
            ' and 3. Index 1 is chosen whenever picket 1 is higher than picket 0, for example H
            ' 5.0 against 4.2; otherwise index 0 is kept.
            Dim pik_indx As Integer = 0 'Ищем нижнюю точку
            If ArrayPiket(2).H1.H < ArrayPiket(3).H1.H Then  'Если подходит то
               If ArrayPiket(1).H1.H > ArrayPiket(0).H1.H Then pik_indx = 1
            Else            'Если подходит то
               If ArrayPiket(0).H1.H < ArrayPiket(1).H1.H Then pik_indx = 1
            End If
            RegPiket = ArrayPiket.Item(pik_indx)
            RegPiket.MasterH = ArrayPiket.Item(pik_indx).MasterH
            RegPiket.Add(ArrayPiket.Item(2))          'Достраиваем до треугольника
            RegPiket.base.MasterH = ArrayPiket.Item(2).MasterH

            RegPiket.Add(ArrayPiket.Item(3))
            RegPiket.base.base.MasterH = ArrayPiket.Item(3).MasterH

            Call acadnet_add_Treangle(RegPiket, forRedObj, False)
            Call acad_Treang_Load_to_collecton(k, RegPiket.ID_trg, forRedObj, 0)
         End If
      End If
      Return k.Count - count_trg > 0
   End Function

   ''' <summary>
   ''' Reads triangle vertices from a fixed text file and marks each vertex with a small ellipse on
   ''' the _PSM_GORIZONTALI layer. Only these markers are drawn; no triangle objects are added.
   ''' </summary>
   Public Shared Sub COMM_RED_IMPORT()

      '-Инициализация
      Dim kt As Integer = 0
      Dim myfile_path As String = "c:\trg\red.txt"
      Try
         Dim str_fr As String = My.Computer.FileSystem.ReadAllText(myfile_path)
         Dim row_arr() As String = str_fr.Split(vbNewLine)
         ' Rows are taken every second line starting at index 2, and each pass uses rows i, i+2
         ' and i+4. Consecutive triangles therefore share two rows: i=2 reads rows 2, 4, 6 and i=4
         ' reads rows 4, 6, 8. The bound Length-5 keeps i+4 inside the array. Fields 1 to 3 of a
         ' row are X, Y and height; field 0 is ignored.
         For i As Integer = 2 To row_arr.Length - 5 Step 2
            Dim POS_PT0() As String = row_arr(i).Split(" ")
            Dim POS_PT1() As String = row_arr(i + 2).Split(" ")
            Dim POS_PT2() As String = row_arr(i + 4).Split(" ")
            Dim RegPiket0 = New piket(_CDBL(POS_PT0(1)), _CDBL(POS_PT0(2)), New descrH(_CDBL(POS_PT0(3)), "не определен"), Nothing, Nothing, Nothing, "", False)
            RegPiket0.Add(New piket(_CDBL(POS_PT1(1)), _CDBL(POS_PT1(2)), New descrH(_CDBL(POS_PT1(3)), "не определен"), Nothing, Nothing, Nothing, "", False))
            RegPiket0.Add(New piket(_CDBL(POS_PT2(1)), _CDBL(POS_PT2(2)), New descrH(_CDBL(POS_PT2(3)), "не определен"), Nothing, Nothing, Nothing, "", False))
            Call acadnet_add_Ellipse(RegPiket0, 0.2, 1, "", 1, "", "_PSM_GORIZONTALI", 0, 0)
            Call acadnet_add_Ellipse(RegPiket0.base, 0.2, 1, "", 1, "", "_PSM_GORIZONTALI", 0, 0)
            Call acadnet_add_Ellipse(RegPiket0.base.base, 0.2, 1, "", 1, "", "_PSM_GORIZONTALI", 0, 0)
            kt += 1

         Next
      Catch ex As Exception
         ' A missing file or a malformed row stops the import. Markers drawn before the failure
         ' stay, and the count message below still reports them.
         psm_Msg_Box("Ошибка чтения файла " & myfile_path, MsgBoxStyle.OkOnly, "ПС Профиль")
      End Try
      If kt > 0 Then
         psm_Msg_Box("Загр. " & kt.ToString() & "треугольников", MsgBoxStyle.OkOnly, "ПС Профиль")
      End If
      Return
   End Sub

   ''' <summary>
   ''' Old contour polylines and solid hatches are deleted first, so a rerun does not duplicate
   ''' them. Then each route of type "Теплосеть" that has a region gets a closed outline with
   ''' lineweight 0.40 and a green solid fill. Both the outline and the fill are tagged with that
   ''' route through xdata.
   ''' </summary>
   Public Shared Sub COMM_KONTUR()

      COMM_STATISTIC_ADD(STAT_OUT_PLAN_KONTUR)

      Dim ss As SelectionSet = acadnet_primitive_Select("_PSM_PLAN_KONTUR", "LWPOLYLINE", "", Nothing)
      Dim ssh As SelectionSet = acadnet_primitive_Select("_PSM_PLAN_SOLID", "HATCH", "", Nothing)
      Call acadnet_primitive_delete_Selection(ss)
      Call acadnet_primitive_delete_Selection(ssh)

      For i As Integer = 0 To PrTrasses.Count - 1

         If PrTrasses.Item(i).TypeComm = "Теплосеть" Then
            Dim REG As piket = PrTrasses.Item(i).GET_REGION
            If REG IsNot Nothing Then

               Dim id_plan As String = acadnet_add_polyLine2d(REG, True, False, "", "_PSM_PLAN_KONTUR", 0, 1, 0, 0)
               acadnet_primitive_SetLineWeight(id_plan, Teigha.DatabaseServices.LineWeight.LineWeight040)
               ' The outline is looked up as an entity because acadnet_add_Hatch takes its
               ' ObjectId as the hatch boundary.
               Dim o As Teigha.DatabaseServices.Entity = acadnet_Primitive_GetByHandle(id_plan, Nothing, False)

               Dim id_solid As String = ""
               acadnet_primitive_SetRGBColorByID(acadnet_add_Hatch(o.ObjectId, "SOLID", "_PSM_PLAN_SOLID", 0, 0, 0, "", False, id_solid), 100, 225, 125)
               'добавляем контур в центре котора заполняется

               Call acadnet_KonturObjTC_SetXdata(PrTrasses.Item(i), id_solid)
               Call acadnet_KonturObjTC_SetXdata(PrTrasses.Item(i), id_plan)


            End If

         End If

      Next
      Call SelSet_Dispose(ss)
      Call SelSet_Dispose(ssh)
      ' All fills are reselected after drawing and sent to the back, so outlines and other
      ' linework stay visible over them.
      Dim ssP As SelectionSet = acadnet_primitive_Select("_PSM_PLAN_SOLID", "HATCH", "", Nothing)
      If ssP IsNot Nothing Then Call acadnet_primitive_SendToBack_Selection(ssP)
      Call SelSet_Dispose(ssP)

   End Sub

   ''' <summary>
   ''' Lets the user pick objects repeatedly until the selection routine returns non-zero. Returns
   ''' the distinct layer names of the picked polylines in pick order; any other picked object only
   ''' produces a message.
   ''' </summary>
   Public Shared Function acadnet_getSloys_list_fromPrimitive(msg As String) As List(Of String)

      Dim SloyList_ As New List(Of String)
      Dim objID As ObjectId
      Dim handle As String = ""
      Dim Ent_20th As Teigha.DatabaseServices.Entity
      Do While acadnet_Primitive_UserSelectObjID(msg, objID, handle) = 0
         Ent_20th = acadnet_Primitive_GetByID(objID, Nothing, "", Nothing)


         If TypeOf (Ent_20th) Is Teigha.DatabaseServices.Polyline Then
            If SloyList_.IndexOf(Ent_20th.Layer) < 0 Then SloyList_.Add(Ent_20th.Layer)
         Else
            psm_Msg_Box("Указанный элемент не является полилинией", MsgBoxStyle.OkOnly, "ПС Профиль")
         End If

      Loop
      Return SloyList_
   End Function


   ''' <summary>
   ''' For each polyline on SloyPolyLine, red triangles inside or crossing its outline are tested
   ''' for intersections. An intersection point that is not a triangle vertex, compared to 0.01
   ''' units, colors that triangle with color index 2. Triangles are recolored here, not deleted.
   ''' </summary>
   Public Shared Sub RemoveCrosingTreangs(trgs As arrPikets, SloyPolyLine As String)

      If PanelCommands.Commander.Get_ActiveFile() = False Then Exit Sub

      Dim ssvr As SelectionSet = acadnet_primitive_Select(SloyPolyLine, "LWPOLYLINE", "", Nothing)
      If ssvr Is Nothing Then
         psm_Msg_Box("нет набора полилиний", MsgBoxStyle.OkOnly, "ПС Профиль")
         Exit Sub
      End If

      Dim count_remove As Integer = 0

      For i As Integer = 0 To ssvr.Count - 1
         Dim handle As String = ""


         ' The handle filled by this lookup is used right after to fetch the polyline again for
         ' its vertex list.
         Dim Ent_20th As Teigha.DatabaseServices.Entity = acadnet_Primitive_GetByID(ssvr(i).ObjectId, Nothing, handle, Nothing)
         If Ent_20th IsNot Nothing Then
            ' The polyline's vertices become the selection polygon for finding nearby red
            ' triangles.
            Dim fol As Teigha.Geometry.Point3dCollection = acadnet_primitive_PolyLine_To_p3dColl(acadnet_Primitive_GetByHandle(handle, Nothing, False))

            Dim ssover As SelectionSet = acadnet_primitive_Select_byPolygone("_PSM_RED_TREANG", "LWPOLYLINE", "", fol)
            If ssover IsNot Nothing Then

               For ii As Integer = 0 To ssover.Count - 1


                  Dim o As Teigha.DatabaseServices.Polyline = acadnet_Primitive_GetByID(ssover.Item(ii).ObjectId, Nothing, "", Nothing)
                  Dim pt As Object = Nothing

                  If acadnet_Primitive_Intersect(o, Ent_20th, pt) = True Then
                     Dim ptColl As Teigha.Geometry.Point3dCollection = CType(pt, Teigha.Geometry.Point3dCollection)

                     For icnt As Integer = 0 To ptColl.Count - 1


                        Dim p0 As Teigha.Geometry.Point2d = o.GetPoint2dAt(0)
                        Dim p1 As Teigha.Geometry.Point2d = o.GetPoint2dAt(1)
                        Dim p2 As Teigha.Geometry.Point2d = o.GetPoint2dAt(2)
                        Dim pc As New Point2d(ptColl(icnt).X, ptColl(icnt).Y)
                        ' Touching at a shared vertex does not count as a crossing. count_remove
                        ' grows once per crossing point, so a single triangle can add more than
                        ' one.
                        If Not (Equal_2D(p0, pc) Or Equal_2D(p1, pc) Or Equal_2D(p2, pc)) Then
                           acadnet_Primitive_SetColorByID(o.ObjectId, 2)
                           count_remove += 1

                        End If

                     Next
                  End If

               Next
            End If


            Call SelSet_Dispose(ssover)
         End If
      Next

      Call SelSet_Dispose(ssvr)
      ' The message appears only when no crossing point at all was found across every polyline.
      If count_remove = 0 Then psm_Msg_Box("Пересекаемых треугольников не обнаружено", MsgBoxStyle.OkOnly, "ПС Профиль")


   End Sub


   ''' <summary>
   ''' Selects entities that match the layer, type and block filter and lie inside or cross the
   ''' polygon. Nothing is returned on an exception, and the result's Value is also Nothing when no
   ''' entity was selected, so callers test for Nothing.
   ''' </summary>
   Public Shared Function acadnet_primitive_Select_byPolygone(LayerName As String, TypesObj As String, BlockName As String, p3dColl As Point3dCollection) As SelectionSet

      Dim acActiveDocument As Document = acadnet_document_Get()
      Try

         Dim aloy As SelectionFilter = New SelectionFilter(acadnet_filter_SetVals(LayerName, TypesObj, BlockName))

         Return acActiveDocument.Editor.SelectCrossingPolygon(p3dColl, aloy).Value

      Catch ex As Exception
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Compares coordinates after rounding them to two decimals, not by distance. 10.004 and 10.001
   ''' both become 10.00 and match, while 10.004 and 10.006 become 10.00 and 10.01 and differ.
   ''' </summary>
   Public Shared Function Equal_2D(p1 As Teigha.Geometry.Point2d, p2 As Teigha.Geometry.Point2d) As Boolean

      Dim p1x As Double = Math.Round(p1.X, 2)
      Dim p1y As Double = Math.Round(p1.Y, 2)
      Dim p2x As Double = Math.Round(p2.X, 2)
      Dim p2y As Double = Math.Round(p2.Y, 2)

      Return p1x = p2x And p1y = p2y
   End Function

End Class

End Namespace
