' Adds drafting commands that join text values into labels, build routes from 3D polylines, move
' objects that lie inside contours onto a layer, mark text points, remove close polyline vertices,
' scale polylines about their centres, draw the active route's ground line in 3D and export 3D
' face vertices to a file. Each command method works on its own: it takes a user selection or
' picks, reads entities through helper functions and then adds entities or changes their colour,
' layer or geometry. Route creation also appends to the shared TRS_INFO list and to PrTrasses. It
' stops unless psm_Vars.psmSettings has been set up first.
Imports System.Collections.Generic
Imports System.IO.Path
Imports System.Math
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports psm_ac.psm_customization
Imports acad_function_net
Imports obmevel.psm_knl.psm_Kernel
Imports milania.fnc
Imports obmevel.psm_knl.psm_Global
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_function_system
Imports psm_ac.psm_Cmd.psm_commads


Namespace PanelCommands


Partial Public Class Commander

    ''' <summary>
    ''' The user first selects a pool of texts, then picks start texts one after another until a
    ''' pick fails. For each start text, every pooled text crossed by a horizontal probe line is
    ''' coloured 3 and collected. A row of two or more texts becomes one label, written at the last
    ''' text's X and the start text's Y.
    ''' </summary>
    <CommandMethod("PSM_TXT_LINES")> Public Sub TEXT_M_TEXT_LINES()
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_Get.Database
        Dim pHN As String = ""
        Dim sKeyWord As String = ""
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите любой текст", "TEXT", "*", sKeyWord)

        If ss Is Nothing Then Return
        While acadnet_Primitive_GetUserEnt(pHN, "Укажите начальный текст") = True
            Dim en As Entity = acadnet_Primitive_GetByHandle(pHN, db)
            If en Is Nothing Then Continue While
            If TypeOf (en) Is Teigha.DatabaseServices.DBText Then
                Dim pnt As Teigha.Geometry.Point3d = DirectCast(en, Teigha.DatabaseServices.DBText).Position
                ' The probe runs 1000 drawing units to the right of the start text's insertion
                ' point, at Z 0; the texts it crosses form the row.
                Dim lnThis As New Line(pnt, New Point3d(pnt.X + 1000, pnt.Y, 0))
                Dim lstMassPoint As New List(Of Entity)
                For Each sobj As SelectedObject In ss
                    Dim id As ObjectId = sobj.ObjectId

                    Dim ent = acadnet_Primitive_GetByID(id, db)
                    If ent Is Nothing Then Continue For

                    ' The selection was filtered to TEXT, so each entry is taken as DBText.
                    Dim dbTxt As Teigha.DatabaseServices.DBText = ent

                    ' An error while intersecting one text is swallowed, so the rest of the row is
                    ' still checked.
                    Try
                        Dim lstCross As Pikets = acadnet_primitive_Cross(lnThis, dbTxt)
                        If lstCross IsNot Nothing Then
                            If lstCross.Count > 0 Then
                                acadnet_Primitive_SetColor(dbTxt.Handle.ToString, 3, db)
                                lstMassPoint.Add(dbTxt)
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                Next
                ' Fewer than two crossed texts give no label.
                If lstMassPoint.Count > 1 Then

                    ' The whole list, indices 0 to Count-1, is sorted before joining, so the label
                    ' parts follow that order.
                    Call SortEntityPosX(lstMassPoint, 0, lstMassPoint.Count - 1)
                    Dim stxt As String = ""
                    ' -1 means not yet set, so the label takes the height of the first text in
                    ' sorted order.
                    Dim sH As Double = -1
                    For Each dbTxt As DBText In lstMassPoint
                        If sH = -1 Then sH = dbTxt.Height
                        stxt = stxt & dbTxt.TextString.Trim.Replace("(", "").Replace(")", "").Replace("м", "") & ":"
                    Next
                    Dim sX As Double = EntX(lstMassPoint.Last)

                    If stxt <> "" Then
                        stxt = "[" & lstMassPoint.Count & "]:" & stxt
                        acadnet_add_text(New piket(sX, pnt.Y), stxt, sH, 0, "_psm_line_text", TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom, 1)
                    End If

                End If
                lstMassPoint.Clear()
            End If
        End While
    End Sub

    ''' <summary>
    ''' Picked texts are joined into one record string, and each one is coloured 3. When a pick
    ''' fails, the record is written on layer _psm_record at the last picked text's position and
    ''' height. A further successful pick then starts a new record.
    ''' </summary>
    <CommandMethod("PSM_TXT_LINE")> Public Sub TEXT_M_TEXT_LINE()
        Dim db As Teigha.DatabaseServices.Database = acadnet_document_Get.Database
        Dim pHN As String = ""
        Dim spntText As String = " : "
        Dim sPik = New piket(0, 0)
        Dim sH As Double = 0
        Dim stxt As String = ""
' The GoTo labels form the loop: lnRes asks for the next text, and lnStart processes a handle that
' has already been picked without asking again.
lnRes:
        If acadnet_Primitive_GetUserEnt(pHN, "Укажите текст") = True Then
lnStart:
            Dim en As Entity = acadnet_Primitive_GetByHandle(pHN, db)
            If en Is Nothing Then GoTo lnRes
            If TypeOf (en) Is Teigha.DatabaseServices.DBText Then
                Dim dbTxt As Teigha.DatabaseServices.DBText = en
                ' For example, picks "A" then "B" build "A : B : ".
                stxt = stxt & dbTxt.TextString.Trim & spntText
                acadnet_Primitive_SetColor(pHN, 3, db)
                sH = dbTxt.Height
                ' The position is overwritten on each pick, so the record lands at the last picked
                ' text.
                sPik = New piket(dbTxt.Position.X, dbTxt.Position.Y)
                GoTo lnRes
            End If
            ' Picks that are not single-line text are ignored.
            GoTo lnRes
        Else
            acadnet_add_text(sPik, stxt, sH, 0, "_psm_record", TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom, 1)
            If acadnet_Primitive_GetUserEnt(pHN, "Укажите текст") Then
                ' Clearing the string keeps the new record from carrying the texts of the one just
                ' written.
                stxt = ""
                GoTo lnStart
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each selected 3D polyline is read vertex by vertex into a piket chain, and the chain is
    ''' drawn as a 2D polyline on the source layer. The new axes are then loaded as routes under
    ''' names that differ from existing route names. A message appears when fewer routes load than
    ''' axes were drawn.
    ''' </summary>
    <CommandMethod("PSM_TRS_FROM_3D")> Public Sub COMM_TRASSA_CREATE_FROM_3D()
        If psm_Vars.psmSettings Is Nothing Then MsgBox("Не выделена память под натройки." & vbCr & "Выполните команду PSM_I") : Exit Sub
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите 3d-полилинию", "POLYLINE", "")
        If ss Is Nothing Then Exit Sub
        Dim db As Database = acadnet_document_GetDatabase()
        Dim dc As Document = acadnet_document_Get()
        ' Counts the polylines that produced an axis, for the comparison at the end.
        Dim [iS] As Integer = 0
        Dim lstRunInfo As New List(Of Trsinfo)
        For Each sObj As SelectedObject In ss
            Dim objId = sObj.ObjectId
            Dim sPik As piket
            Dim ent = acadnet_Primitive_GetByID(objId)
            sPik = Nothing
            If TypeOf ent Is Teigha.DatabaseServices.Polyline3d Then
                Dim pl As Teigha.DatabaseServices.Polyline3d = ent
                ' The vertices are opened inside a transaction while the document is locked, and
                ' the transaction is committed after the loop.
                Using dc.LockDocument()
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        For Each objId In pl
                            Dim vert As PolylineVertex3d = tr.GetObject(objId, OpenMode.ForRead)
                            Dim pnt As Point3d = vert.Position
                            ' X and Y become the plan point, and Z is kept as its height.
                            Dim xpik As New piket(pnt.X, pnt.Y, New descrH(pnt.Z,))
                            If (sPik Is Nothing) Then
                                sPik = xpik
                            Else
                                ' Each vertex is compared with Lastbase when that exists,
                                ' otherwise with the chain head. Consecutive vertices that
                                ' coincide in plan are dropped even if their heights differ.
                                If (sPik.Lastbase Is Nothing) Then
                                    If (Not sPik.PntEqual2D(xpik)) Then sPik.Add(xpik)
                                Else
                                    If (Not sPik.Lastbase.PntEqual2D(xpik)) Then sPik.Add(xpik)
                                End If
                            End If
                        Next
                        tr.Commit()
                    End Using
                End Using
                ' At least two distinct plan points are needed to draw an axis.
                If sPik.Count > 1 Then
                    Dim strPolyHandle = acadnet_add_polyLine2d(sPik, False, False, , pl.Layer, 5, 1, 0, 0)
                    ' TRS_INFO is appended to and not cleared here; the loop below walks only the
                    ' entries added in this run.
                    Dim newInfo As New Trsinfo(strPolyHandle, sPik)
                    TRS_INFO.Add(newInfo)
                    lstRunInfo.Add(newInfo)
                    [iS] += 1
                End If
            End If
        Next
        Dim ExistsStrTrsNames As New List(Of String)
        If PrTrasses Is Nothing Then
            PrTrasses = New Trasses
        Else
            For Each trs As Trassa In PrTrasses
                ExistsStrTrsNames.Add(trs.SolutionName)
            Next
        End If
        ' The route count before loading, so the routes added in this run can be counted
        ' afterwards.
        Dim iCount = PrTrasses.Count
        For Each itm In lstRunInfo
            Dim trsEnt = acadnet_Primitive_GetByHandle(itm.trsHandle)
            If trsEnt IsNot Nothing Then
                Dim strTrsName = trsEnt.Layer
                Dim bIs = True
                If ExistsStrTrsNames.Count > 0 Then
                    bIs = ExistsStrTrsNames.IndexOf(strTrsName) < 0
                    ' The suffix is appended until the name is free. For example, with "Axis" and
                    ' "Axis_(копия)" taken, the result is "Axis_(копия)_(копия)".
                    While bIs = False
                        strTrsName = strTrsName & "_(копия)"
                        bIs = (ExistsStrTrsNames.IndexOf(strTrsName) < 0)
                    End While
                End If

                If bIs Then
                    Dim sNewTrs As Trassa = Nothing
                    ' A route is named by the layer of its axis, so the axis goes onto the layer
                    ' of the unique name.
                    If acadnet_add_Layer(strTrsName) Then acadnet_primitive_SetLayer(itm.trsHandle, strTrsName)
                    LOAD_AXE_PR_TRASSA(itm.trsHandle, Nothing, sNewTrs)
                    ' Recording the name means a second axis from the same layer in this run gets
                    ' a suffixed name.
                    ExistsStrTrsNames.Add(strTrsName)
                End If
            End If
        Next
        ' Routes actually added by LOAD_AXE_PR_TRASSA, compared with the axes drawn, shown as
        ' "added N of M possible".
        Dim newCount = PrTrasses.Count - iCount
        If [iS] <> newCount Then
            MsgBox("Добавлено " & newCount.ToString & " из " & [iS].ToString & " возможных")
        End If

    End Sub
    ''' <summary>
    ''' For each contour polyline, its 2D coordinates are loaded. Every selected object whose centre
    ''' falls inside that polygon moves to layer _PSM_IN_CONTUR.
    ''' </summary>
    <CommandMethod("PSM_LINES_IN_CONTUR")> Public Sub psm_opust_lines()
        Dim ssContur As SelectionSet = acadnet_getSelectUserSet("Укажите контур", "LWPOLYLINE", "*")
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите объект", "", "*")
        ' Both the contour and the object selection are required.
        If ssContur Is Nothing Or ss Is Nothing Then Exit Sub

        For Each sObj As SelectedObject In ssContur
            Dim objId = sObj.ObjectId
            Dim pl As Polyline
            Dim ent = acadnet_Primitive_GetByID(objId)
            pl = ent
            Dim strHandle As String
            strHandle = pl.Handle.ToString
            Dim s1 = acad_Primitive_Load_CoordPolyLine2D(strHandle, -1, 0, False, False, False, False, True)
            If s1 IsNot Nothing Then
                For Each obj As SelectedObject In ss
                    Dim sPikCetr As piket = acadnet_primitive_GetCentr_ByID(obj.ObjectId)
                    ' Only the centre is tested, so an object partly outside the contour still
                    ' moves when its centre is inside. Objects without a centre are skipped.
                    If sPikCetr IsNot Nothing AndAlso s1.InPolygon(sPikCetr.x, sPikCetr.y) Then
                        acadnet_primitive_SetLayerByID(obj.ObjectId, "_PSM_IN_CONTUR")
                    End If
                Next

            End If
        Next
    End Sub
    ''' <summary>
    ''' Marks the insertion point of each selected text with an ellipse on layer _PSM_GORIZONTALI.
    ''' </summary>
    <CommandMethod("PSM_TEXT_TO_PIKET")> Public Sub psm_text_to_point()
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите текст", "TEXT", "*")
        If ss Is Nothing Then Exit Sub
        Dim pik As piket
        For Each sobj As SelectedObject In ss
            Dim id As ObjectId = sobj.ObjectId

            Dim ent = acadnet_Primitive_GetByID(id)
            If ent IsNot Nothing Then
                Dim dbt As Teigha.DatabaseServices.DBText = ent
                pik = New piket(dbt.Position.X, dbt.Position.Y)
                acadnet_add_Ellipse(pik, 0.2, 6, , 1.0, , "_PSM_GORIZONTALI")
            End If

        Next
    End Sub
    ''' <summary>
    ''' For each lightweight polyline, the index of the first vertex of every consecutive pair
    ''' closer than 0.1 is collected, and those vertices are passed on for removal.
    ''' </summary>
    <CommandMethod("PSM_REMOVE_PNT")> Public Sub psm_remove_points()
        Dim lstIntegers As New List(Of Integer)
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию", "LWPOLYLINE", "*")
        If ss Is Nothing Then Exit Sub
        For Each sobj As SelectedObject In ss
            lstIntegers.Clear() ' the vertices of this polyline only
            Dim id As ObjectId = sobj.ObjectId

            Dim en As Teigha.DatabaseServices.Polyline
            Dim ent = acadnet_Primitive_GetByID(id)
            en = ent
            Dim strHandle As String
            strHandle = en.Handle.ToString
            Dim pl As Polyline = DirectCast(en, ICloneable).Clone()

            Dim lt As Integer

            ' The loop stops at the second-to-last vertex, so the closing pair of last and first
            ' vertex is not checked. For example, vertices (0,0), (0,0.05), (5,0) list index 0.
            ' Three vertices within 0.1 in a row list two indices.
            For lt = 0 To en.NumberOfVertices - 2
                Dim ptx As Point2d = en.GetPoint2dAt(lt)
                Dim pty As Point2d = en.GetPoint2dAt(lt + 1)
                If ptx.GetDistanceTo(pty) < 0.1 Then
                    lstIntegers.Add(lt)
                End If
            Next


            lstIntegers.Reverse() ' the last first, as each removal shifts the vertices after it
            acadnet_primitive_RemoveVertexFromPolyLine_1(lstIntegers, en.ObjectId)

        Next
    End Sub
    ''' <summary>
    ''' Returns the index of the first vertex of the first consecutive pair closer than 0.1. It
    ''' returns -1 when there is none, which includes polylines with fewer than two vertices, where
    ''' the loop does not run.
    ''' </summary>
    Function Find_dblPnt(pl As Polyline) As Integer
        For lt As Integer = 0 To pl.NumberOfVertices - 2
            Dim ptx As Point2d = pl.GetPoint2dAt(lt)
            Dim pty As Point2d = pl.GetPoint2dAt(lt + 1)
            If ptx.GetDistanceTo(pty) < 0.1 Then
                Return lt
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Scales each selected polyline by a factor read as a distance, about its own centre, and
    ''' reports how many were scaled.
    ''' </summary>
    <CommandMethod("PSM_SCALE")> Public Sub psm_scale()
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию", "LWPOLYLINE", "*")
        Dim dScale As Double = acadnet_getDistance("Масштаб?")
        Dim iCount As Integer = 0
        Dim db As Database = acadnet_document_GetDatabase()
        ' The selection is checked only after the scale prompt, so the user is asked for the scale
        ' even when nothing was selected.
        If ss Is Nothing Then Exit Sub
        For Each sObj As SelectedObject In ss
            Dim sID = sObj.ObjectId

            Dim pik As piket = acadnet_primitive_GetCentr(DirectCast(acadnet_Primitive_GetByID(sID), Polyline).Handle.ToString)
            ' Polylines without a centre are neither scaled nor counted.
            If pik IsNot Nothing Then
                iCount += 1
                acadnet_Primitive_ScaleByID(sObj.ObjectId, dScale, db, pik)

            End If
        Next
        If iCount > 0 Then MsgBox("Обработано " & iCount & " объектов")
    End Sub


    ''' <summary>
    ''' Converts the first ground line of the active route into 3D points. Each profile x divided by
    ''' sTrs.ms.x is a length along the route, which is turned into a plan point, and the point's
    ''' H1.H gives Z. Each point is marked with an ellipse and its elevation text, and a 3D polyline
    ''' is built through all points.
    ''' </summary>
    <CommandMethod("PSM_TRS_3DZEM")> Public Sub psm_zem_3d()
        Dim sTrs As Trassa = ActiveTrassa
        If sTrs IsNot Nothing Then
            Dim dtrs As Teigha.DatabaseServices.Database = acadnet_document_GetDatabase()
            Dim xPik = sTrs.RelefLines.Item(0)
            xPik.Reset()
            Dim p3D As New List(Of Point3d)
            Do While xPik.MoveNext
                Dim pt2d As piket = xPik.Current
                ' For example, a profile x of 250 with ms.x of 10 gives plan length 25.
                Dim sPntNose = sTrs.Get_PlanPnt_by_Len(pt2d.x / sTrs.ms.x)
                p3D.Add(New Point3d(sPntNose.x, sPntNose.y, xPik.Current.H1.H))
                ' A point whose base is missing raises an error that is swallowed, so the loop
                ' continues with the next point.
                Try
                    ' When a point's base has no base of its own, that base point is added as an
                    ' extra 3D point.
                    If xPik.Current.base.base Is Nothing Then
                        pt2d = xPik.Current.base
                        sPntNose = sTrs.Get_PlanPnt_by_Len(pt2d.x / sTrs.ms.x)
                        If pt2d IsNot Nothing Then
                            p3D.Add(New Point3d(sPntNose.x, sPntNose.y, xPik.Current.base.H1.H))
                        End If
                    End If

                Catch ex As Exception

                End Try


            Loop

            If p3D IsNot Nothing Then

                Dim ArrP = p3D.ToArray()

                For ip As Integer = 0 To ArrP.Length - 1
                    ' A failing marker or label is skipped without stopping the remaining points.
                    Try

                        Dim pik As New piket(ArrP(ip).X, ArrP(ip).Y, New descrH(ArrP(ip).Z,))
                        acadnet_add_Ellipse(pik, 0.1, 1, , 1.0, , "0")
                        acadnet_add_text(New piket(ArrP(ip).X, ArrP(ip).Y), Format$(ArrP(ip).Z, F_PIK_), 1.0, 0, "_PSM_PIKET", TextHorizontalMode.TextLeft, TextVerticalMode.TextTop, 192)
                    Catch ex As Exception
                    End Try

                Next

                ' A failure while building the 3D polyline is reported in a message box.
                Try
                    milania.fnc.acadnet_primitive_Create3dPolyline(dtrs, ArrP)
                Catch ex As Exception
                    MsgBox(ex.Message)

                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the first three vertices of each selected 3D face as "X Y Z" lines to a text file in
    ''' an export folder under the application path. Any fourth vertex is not written.
    ''' </summary>
    <CommandMethod("PSM_PIKET_FROM_3DFACE")> Public Sub psm_pik_from_3dface()
        Dim db As Database = acadnet_document_GetDatabase()
        Dim ss As SelectionSet = acadnet_getSelectUserSet("Укажите 3М-грань", "3DFACE", "*")
        If ss Is Nothing Then Return
        Dim strOut As String = ""
        For Each sObj As SelectedObject In ss
            Dim face As Teigha.DatabaseServices.Face = acadnet_Primitive_GetByID(sObj.ObjectId)
            Dim i As Integer = 0
            Do
                ' Commas are replaced with dots, so the decimal separator is a dot whatever the
                ' culture formats.
                strOut = strOut & face.GetVertexAt(i).X.ToString.Replace(",", ".") & " " & face.GetVertexAt(i).Y.ToString.Replace(",", ".") & " " &
                    face.GetVertexAt(i).Z.ToString.Replace(",", ".") & vbCrLf
                i = i + 1
            Loop While i < 3

        Next
        Dim sp = GetAppPath() & "\export"
        If Not IO.Directory.Exists(sp) Then IO.Directory.CreateDirectory(sp)
        ' The name ends in year_month_day_hour_minute without zero padding, so runs in the same
        ' minute share one name.
        Dim strFile As String = sp & "\points+from3d_face" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & ".txt"
        ' An existing file is left untouched, so a second export in the same minute writes
        ' nothing.
        If System.IO.File.Exists(strFile) = False Then System.IO.File.WriteAllText(strFile, strOut)
    End Sub
End Class


End Namespace
