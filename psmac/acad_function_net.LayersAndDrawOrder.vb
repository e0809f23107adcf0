' Helpers over the CAD .NET database API that build a 2D polyline from pickets, change layer
' properties (name, lineweight, colour, on/off, lock, plot flag), reorder model-space draw order
' and edit single entities found by ObjectId or by a hexadecimal handle string. Each routine works
' on the active document (or a supplied database), takes a document lock and runs its own
' transaction. Several routines swallow exceptions and still commit, so a failed step leaves that
' part of the drawing unchanged instead of raising. The polyline builder commits first and then
' passes the new id to the layer and colour setters, which open their own transactions.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Placemark
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_Global.psm_Enums
Imports obmevel.psm_knl.psm_Settings
Imports obmevel.psm_knl.psm_Constructor
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Constructor.RZ
Imports obmevel.psm_knl.psm_Trans

''' <summary>
''' Основные процедуры и функции
''' </summary>
Partial Public Class acad_function_net

	' ================================================================================
	Public Shared Function acadnet_add_polyLine2d_ID(ByVal c As piket,
													 Optional ByVal aClosed As Boolean = False,
													 Optional ByVal modeH As Boolean = False,
													 Optional ByVal BlkName As String = "",
													 Optional ByVal LayerName As String = "0",
													 Optional ByVal AColor As Integer = 0) As ObjectId
		' добавление пикетов в 2D полилинию по заданным координатам
		Dim res As ObjectId
		' Builds a lightweight polyline from the picket coordinates in the model space or a named
		' block and returns its id, or the default ObjectId when no coordinates were produced or
		' creation failed.
		Dim newpicket As arrPikets
		Dim col_pik As Integer

		' заполнение массива пикетов
		newpicket = acadnet_FillCoord_piket(c, modeH)
		' Returning Nothing from a function typed ObjectId yields the default (null) ObjectId,
		' which callers receive as the "nothing created" value.
		If newpicket Is Nothing Then
			Return Nothing
		End If

		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Dim result As ObjectId = New ObjectId
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Try
					Dim table As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
					Dim btr As BlockTableRecord = Nothing
					' If BlkName is not in the block table, the indexer throws, the message box
					' reports it and btr stays Nothing. AppendEntity then throws, and the outer
					' Catch skips the polyline.
					If BlkName <> "" Then
						Try
							btr = CType(trans.GetObject(table(BlkName), OpenMode.ForWrite), BlockTableRecord)
						Catch ex As Exception
							Call psm_Msg_Box(ex.Message & vbCrLf & "Iinsert to block Name " & BlkName, MsgBoxStyle.OkOnly, "ПС Профиль")
						End Try
					Else
						btr = CType(trans.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
					End If


					Dim pl As New Polyline
					' добавление пикетов
					For col_pik = newpicket.Count - 1 To 0 Step -1
						Dim vert As New Point2d(newpicket(col_pik).x, newpicket(col_pik).y)
						pl.AddVertexAt(0, vert, 0, 0, 0)
					Next
					If c.H1 IsNot Nothing Then
						pl.Elevation = c.H1.H
					End If
					pl.Closed = aClosed
					' res and result hold the same id; res drives the layer and colour calls
					' below, result is returned. The transaction is committed even after a caught
					' error, keeping whatever was appended.
					res = btr.AppendEntity(pl)
					acadnet_primitive_SetLinetype(pl, "ByLayer")
					trans.AddNewlyCreatedDBObject(pl, True)
					result = pl.ObjectId
				Catch ex As Exception

				End Try
				trans.Commit()
			End Using
		End Using
		' Layer and colour are applied only after the commit, in separate transactions, because
		' those routines open the entity by id themselves. With the default AColor of 0 the colour
		' routine still runs.
		acadnet_primitive_SetLayerByID(res, LayerName, Nothing)

		acadnet_Primitive_SetColorByID(res, AColor)

		Return result

	End Function

	' ================================================================================
	Public Shared Sub acadnet_Layer_DrawToTop(ByRef layName As String)

		' Puts every entity on layer layName in front of others in model space. The layer test is
		' done by a selection filter, not by scanning the block record.
		Dim doc = acadnet_document_Get()
		Dim ed = doc.Editor
		Dim db = doc.Database

		Using doclock As DocumentLock = doc.LockDocument()


			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim table As BlockTable = trans.GetObject(db.BlockTableId, _
					OpenMode.ForWrite)
				Dim btr As BlockTableRecord = trans.GetObject( _
					table(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

				Dim dot As DrawOrderTable = trans.GetObject( _
					 btr.DrawOrderTableId, OpenMode.ForWrite)

				Dim filList(0) As TypedValue
				' DXF group code 8 is the layer name, so SelectAll returns all entities on that
				' layer.
				filList(0) = New TypedValue(8, layName)
				Dim f As New SelectionFilter(filList)
				Dim sset As PromptSelectionResult = ed.SelectAll(f)
				' When nothing matches, Value is Nothing and the draw order stays as it was; the
				' commit still happens.
				If Not (sset.Value Is Nothing) Then
					Dim objs As New ObjectIdCollection( _
						sset.Value.GetObjectIds)
					dot.MoveToTop(objs)
				End If
				trans.Commit()
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Sub acadnet_Layer_DrawToBottom(ByRef layName As String)

		' Mirror of DrawToTop, but MoveToBottom sends the selected layer's entities behind all
		' others.
		Dim doc = acadnet_document_Get()
		Dim ed = doc.Editor
		Dim db = doc.Database

		Using doclock As DocumentLock = doc.LockDocument()


			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim table As BlockTable = trans.GetObject( _
				 db.BlockTableId, OpenMode.ForWrite)
				Dim btr As BlockTableRecord = trans.GetObject( _
				  table(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

				Dim dot As DrawOrderTable = trans.GetObject( _
				  btr.DrawOrderTableId, OpenMode.ForWrite)

				Dim filList(0) As TypedValue
				filList(0) = New TypedValue(8, layName)
				Dim f As New SelectionFilter(filList)
				Dim sset As PromptSelectionResult = ed.SelectAll(f)
				If Not (sset.Value Is Nothing) Then
					Dim objs As New ObjectIdCollection( _
						sset.Value.GetObjectIds)
					dot.MoveToBottom(objs)
				End If
				trans.Commit()
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Function acadnet_Layer_loadList() As List(Of String)
		' Collects the names of layers that are not xref-dependent, in layer-table order. Any
		' exception, for example no active document, makes the function return Nothing instead of
		' a partial list.
		Dim sloy As New List(Of String)
		Try
			' The database is taken from the host document manager directly rather than through
			' acadnet_document_Get, and no document lock is taken, since this only reads.
			Dim db = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)
				' Iterate through the layer table and add each name to the list
				For Each ltrid As ObjectId In lt
					Dim ltr As LayerTableRecord = _
					  trans.GetObject(ltrid, OpenMode.ForRead)

					' Add the layer name to the list if it's not
					' dependent (i.e., an xref-dependent layer)
					If Not ltr.IsDependent Then
						sloy.Add(ltr.Name)
					End If

				Next
				trans.Commit()
			End Using
			Return sloy
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	' ================================================================================
	Public Shared Function acadnet_Layer_Rename(ByVal oldName As String,
												ByVal NewName As String) As Boolean
		' Returns True only if oldName exists and assigning NewName did not throw. An exception
		' from the rename is swallowed, leaving res False, and the transaction is committed
		' unchanged.
		Dim res As Boolean = False
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database

		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)

				If lt.Has(oldName) Then
					Dim ltr_id As ObjectId = lt(oldName)
					Dim ltr As LayerTableRecord = trans.GetObject(ltr_id, OpenMode.ForWrite)
					Try
						ltr.UpgradeOpen()
						ltr.Name = NewName
						res = True
					Catch ex As Exception

					End Try
				End If
				trans.Commit()
			End Using
		End Using

		Return res
	End Function

	' ================================================================================
	Public Shared Sub acadnet_Layer_SetToPrint(ByRef StartSubName As String())

		' Marks as non-plottable each layer whose name equals, ignoring case, an entry of
		' StartSubName. It is an exact match, not a prefix: {"Text"} matches "TEXT" but not
		' "TEXT_1". Any exception skips Commit, so the transaction is disposed and none of the
		' changes are kept.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database

		' Cache the pointer to the Layer table of the symbol tables
		Try
			Using doclock As DocumentLock = doc.LockDocument()
				Using trans As Transaction = db.TransactionManager.StartTransaction()
					Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)


					For Each ltrid As ObjectId In lt
						Dim ltr As LayerTableRecord = trans.GetObject(ltrid, OpenMode.ForWrite)


						' The two _PSM_ layers are skipped before the comparison, so they keep
						' their plot setting even when listed in StartSubName.
						Select Case ltr.Name.ToUpper

							Case "_PSM_VINOSKA", "_PSM_OBJECTS_POVERH_OPORA"
								Continue For
						End Select

						Dim _Name As String = ltr.Name.ToUpper

						For Each subn In StartSubName
							If _Name = subn.ToUpper Then
								ltr.UpgradeOpen()
								ltr.IsPlottable = False
							End If
						Next
					Next

					trans.Commit()
				End Using
			End Using
		Catch ex As Exception
		End Try



	End Sub

	' ================================================================================
	Public Shared Sub acadnet_Layer_SetLW(ByVal LName As String, _
										  Optional ByVal LW As LineWeight = LineWeight.LineWeight050)
		' Sets the lineweight of the named layer, 0.50 mm by default. Commit is reached only when
		' the layer exists; otherwise the transaction is disposed with nothing to keep.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)
				If lt.Has(LName) Then
					Dim db_obj As DBObject = trans.GetObject(lt(LName), OpenMode.ForRead)
					' The record is first opened for read just to get its Id, then opened again
					' for write in the same transaction.
					Dim ltr As LayerTableRecord = trans.GetObject(db_obj.Id, OpenMode.ForWrite)
					ltr.UpgradeOpen()
					ltr.LineWeight = LW
					trans.Commit()
				End If
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Sub acadnet_Layer_SetColor(ByVal LName As String, _
											 Optional ByVal col As Short = 7)
		' Sets the layer colour as an index colour, 7 by default.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)
				If lt.Has(LName) Then
					Dim db_obj As DBObject = trans.GetObject(lt(LName), OpenMode.ForRead)
					Dim ltr As LayerTableRecord = trans.GetObject(db_obj.Id, OpenMode.ForWrite)
					ltr.UpgradeOpen()
					ltr.Color = Teigha.Colors.Color.FromColorIndex(ColorMethod.ByColor, col)

					trans.Commit()
				End If
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Sub acadnet_Layer_SetVisible_ByObj(ByVal HObj As String, Vis As Boolean)
		' Finds the layer of the entity with handle HObj and turns that layer on or off. An empty
		' layer name from the lookup skips the change.
		Dim db = acadnet_document_GetDatabase()
		Dim sloy = acadnet_Primitive_GetLayerName(HObj, db)
		If sloy <> "" Then
			acadnet_Layer_SetVisible_ByName(sloy, Vis)
		End If
	End Sub

	' ================================================================================
	Public Shared Sub acadnet_Layer_SetVisible_ByName(ByVal LName As String, Vis As Boolean)
		' Vis True sets IsOff False, so the layer is shown; this toggles on/off, not freeze/thaw.
		' A missing layer leaves the transaction uncommitted.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)
				If lt.Has(LName) Then
					Dim db_obj As DBObject = trans.GetObject(lt(LName), OpenMode.ForRead)
					Dim ltr As LayerTableRecord = trans.GetObject(db_obj.Id, OpenMode.ForWrite)
					ltr.UpgradeOpen()
					ltr.IsOff = Not (Vis)
					trans.Commit()
				End If
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Function acadnet_Layers_setLock_ByName(ByVal LName As String,
														 Lock As Boolean) As Boolean
		' Returns True when the layer exists and its lock flag was assigned; otherwise False. The
		' transaction is committed in both cases.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Dim res As Boolean = False
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForWrite)
				If lt.Has(LName) Then
					Dim db_obj As DBObject = trans.GetObject(CType(lt(LName), ObjectId),
															 OpenMode.ForRead)
					Dim ltr As LayerTableRecord = trans.GetObject(db_obj.Id, OpenMode.ForWrite)
					ltr.UpgradeOpen()
					ltr.IsLocked = Lock
					res = True
				End If
				trans.Commit()
			End Using
		End Using
		Return res
	End Function

	' ================================================================================
	Public Function acadnet_Layer_isLock_ByName(ByVal LName As String) As Boolean
		' Unlike its neighbours this is an instance method, so it needs an acad_function_net
		' object. A missing layer and an unlocked layer both return False.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Dim res As Boolean = False
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Dim lt As LayerTable = trans.GetObject(db.LayerTableId, OpenMode.ForRead)
				If lt.Has(LName) Then
					Dim db_obj As DBObject = trans.GetObject(CType(lt(LName), ObjectId),
															 OpenMode.ForRead)
					Dim ltr As LayerTableRecord = trans.GetObject(db_obj.Id, OpenMode.ForRead)
					res = ltr.IsLocked
				End If
				trans.Commit()
			End Using
		End Using
		Return res
	End Function

	' ================================================================================
	Public Shared Function isLoadSloy(ByVal Sloy As String, ByVal ListSloy As String) As Boolean
		' Returns True at once when the NO_COLNLOR_SLOY setting is "Да", or when reading the
		' setting throws. Only otherwise is the layer list consulted.
		Try
			If psmSettings.NO_COLNLOR_SLOY = "Да" Then
				Return True
			End If
		Catch ex As Exception
			Return True
		End Try
		Dim spSloy As String()
		Try
			' ListSloy is split at commas and each piece, upper-cased, is tested against the
			' upper-cased Sloy with Str_FindSubStr. A null argument throws and ends in False.
			spSloy = ListSloy.Split(",")
			For i = 0 To spSloy.Length - 1
				If Str_FindSubStr(spSloy(i).ToUpper, Sloy.ToUpper, True, 3) Then
					Return True
				End If
			Next
			Return False
		Catch ex As Exception
			Return False
		End Try
	End Function

	' ================================================================================
	Public Function acadnet_HandelToID(db As Database, H As String) As ObjectId

		' The handle string is read as hexadecimal, so "1A2F" becomes 6703. A non-hex string
		' throws FormatException here, and the caller has to handle it.
		Dim x64 As Int64 = Convert.ToInt64(H, 16)
		Dim newHandle As New Handle(x64)

		Return db.GetObjectId(False, newHandle, 0)

	End Function

	' ================================================================================
	Public Sub acadnet_primitive_SendToBack(ByVal H As String)
		' перенос заданного примитива в самый задний план
		If H = "" Then
			Exit Sub
		End If


		' Sends the entity with handle H behind everything in model space; an empty handle returns
		' before any document lock is taken.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Try

					Dim table As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
					Dim btr As BlockTableRecord = CType(trans.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
					' Model space only supplies its DrawOrderTableId here, so it is dropped back
					' to read access; the draw order table itself is opened for write.
					btr.DowngradeOpen()
					Dim psm_Objects As New ObjectIdCollection
					Dim _id As ObjectId = acadnet_HandelToID(db, H)
					psm_Objects.Add(_id)
					Dim dot As DrawOrderTable = CType(trans.GetObject(btr.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
					dot.MoveToBottom(psm_Objects)
					trans.Commit()

				Catch ex As Exception
					' An unknown or invalid handle lands here; the commit keeps the transaction
					' state without any reordering.
					trans.Commit()
				End Try
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Sub acadnet_primitive_SendToBackBYID(id As ObjectId)

		' Same as acadnet_primitive_SendToBack but takes an ObjectId directly, so no handle
		' conversion is involved.
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Try
					Dim table As BlockTable = CType(trans.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
					Dim btr As BlockTableRecord = CType(trans.GetObject(table(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
					btr.DowngradeOpen()
					Dim psm_Objects As New ObjectIdCollection

					psm_Objects.Add(id)
					Dim dot As DrawOrderTable = CType(trans.GetObject(btr.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
					dot.MoveToBottom(psm_Objects)
					trans.Commit()

				Catch ex As Exception
					trans.Commit()
				End Try
			End Using
		End Using
	End Sub
	' ================================================================================
	Public Shared Sub acadnet_Primitive_SetColorByID(ByVal ID As ObjectId,
													 ByVal cVal As Integer)
		' задание цвета графическому примитиву
		' -------------------------------------------------
		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Try
					' The fourth argument forces opening on locked layers, so entities there are
					' recoloured too; erased entities are not opened. Any error is ignored and the
					' transaction is committed.
					Dim ent As Entity = trans.GetObject(ID, OpenMode.ForWrite, False, True)
					If ent IsNot Nothing Then
						ent.UpgradeOpen()
						_primitive_SetColor_(ent, cVal)
					End If

				Catch ex As Exception
				End Try
				trans.Commit()
			End Using
		End Using
	End Sub

	' ================================================================================
	Public Shared Sub acadnet_Primitive_Set_Elevation(ByVal H As String,
													  ByVal eVal As Double,
													  Optional ByVal db As Database = Nothing)
		' задание высоты полилинии

		If H = "" Then
			Exit Sub
		End If

		' Without a database the active document is used under a document lock. With a supplied
		' database only a transaction is started on it, without any lock.
		If db Is Nothing Then
			Dim doc = acadnet_document_Get()
			db = doc.Database
			Using doclock As DocumentLock = doc.LockDocument()
				Using trans As Transaction = db.TransactionManager.StartTransaction()
					Try
						Dim x64 As Int64 = Convert.ToInt64(H, 16)
						Dim newHandle As New Handle(x64)
						Dim aID As ObjectId = db.GetObjectId(False, newHandle, 0)
						Dim ent As Entity = trans.GetObject(aID, OpenMode.ForWrite, False, True)
						If ent IsNot Nothing And TypeOf (ent) Is Polyline Then
							ent.UpgradeOpen()
							CType(ent, Polyline).Elevation = eVal
						End If

					Catch ex As Exception
					End Try
					trans.Commit()
				End Using
			End Using
			Exit Sub
		End If

		' Same steps as above on the caller's database; entities that are not lightweight
		' polylines are left unchanged.
		Using trans As Transaction = db.TransactionManager.StartTransaction()
			Try
				Dim x64 As Int64 = Convert.ToInt64(H, 16)
				Dim newHandle As New Handle(x64)
				Dim aID As ObjectId = db.GetObjectId(False, newHandle, 0)
				Dim ent As Entity = trans.GetObject(aID, OpenMode.ForWrite, False, True)
				If ent IsNot Nothing And TypeOf (ent) Is Polyline Then
					ent.UpgradeOpen()
					CType(ent, Polyline).Elevation = eVal
				End If

			Catch ex As Exception
			End Try
			trans.Commit()
		End Using


	End Sub

	' ================================================================================
	Public Shared Sub acadnet_primitive_setBulgeByID(ByVal id As ObjectId,
													 ByVal index As Integer,
													 ByVal bulge As Double)
		' задание дуги заданному сегменту полилинии

		Dim doc = acadnet_document_Get()
		Dim db = doc.Database
		Using doclock As DocumentLock = doc.LockDocument()
			Using trans As Transaction = db.TransactionManager.StartTransaction()
				Try
					' Sets the bulge of the segment starting at vertex index. The bulge is the
					' tangent of a quarter of the arc angle, so 1 gives a semicircle and 0 a
					' straight segment.
					Dim ent As Entity = trans.GetObject(id, OpenMode.ForWrite, False, True)
					If ent IsNot Nothing Then
						ent.UpgradeOpen()
						' A non-polyline entity makes the cast throw, and an index outside the
						' vertex range makes SetBulgeAt throw. Both are swallowed, and the commit
						' keeps the entity unchanged.
						CType(ent, Polyline).SetBulgeAt(index, bulge)
					End If

				Catch ex As Exception
				End Try
				trans.Commit()
			End Using
		End Using
	End Sub

End Class
