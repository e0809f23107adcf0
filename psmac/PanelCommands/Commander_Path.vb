' Provides AutoCAD commands for survey and vertical-planning work. They shift spot heights inside
' boundary polylines, mark or export 3D faces that fall inside a 2D boundary, total areas and
' lengths, flag or delete polylines crossed by another, and assign elevations to polylines. Most
' commands prompt for one or two selection sets, then loop over every pair of boundary and target,
' reading each object by its ObjectId or handle through the acadnet helpers. Append_Ents is the
' shared step that writes cloned entities into a fresh side database before it is saved to disk.
' The vertical text and level commands repeat a single-step routine until it returns False.
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports System.Xml, System.Text.RegularExpressions
Imports psm_intf.psm_interface
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_global
Imports obmevel.psm_knl._array
Imports System.Windows.Forms
Imports obmevel.psm_knl.psm_presentation
Imports System.Data.OleDb
Imports acadnet.acadnet_function
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_atm.psm_Auber_Cls
Imports acadnet
Imports obmevel.psm_dc.psm_Interface
Imports psm_ac.psm_Cmd.psm_commads
Imports obmevel.psm_knl.psm_Shape
Imports obmevel.milania.psm_Lib_cgm
Imports Autodesk.AutoCAD.Colors
Imports obmevel.psm_dc.psm_DB
Imports psm_ac.PanelCommands.Commander
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices


Namespace PanelCommands
Partial Public Class Commander
    ''' <summary>
    ''' Returns True as soon as any contour contains the piket's X,Y, so the order of contours only
    ''' changes how soon the loop stops; an empty list gives False.
    ''' </summary>
    Public Shared Function psm_piket_Is_In_Conturs(p As piket, contusr As List(Of piket)) As Boolean
        For Each cn As piket In contusr
            If cn.InPolygon(p.x, p.y) Then Return True
        Next
        Return False

    End Function
    ''' <summary>
    ''' Shifts the H1/H2 heights of pikets by a user-given delta and redraws them. Only pikets
    ''' inside a selected boundary are changed, or every piket when no boundary was selected.
    ''' </summary>
    <CommandMethod("PSM_PIKET_DH")>
    Public Sub COMM_PIKET_OPUSK()

        ' The boundary selection is optional: a cancelled or empty selection leaves contusr empty,
        ' and the Count check below then lets every piket through.
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите границы территории зеленой зоны", "LWPOLYLINE", "*", "")
        Dim contusr As New List(Of piket)
        If Not selcontur Is Nothing Then
            For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur
                Dim id As ObjectId = ObjSelect.ObjectId
                Dim outstr As String = "", np As Integer
                ' Each boundary is loaded through its handle into a piket that holds the outline,
                ' so InPolygon can test points against it; polylines that fail to load are left
                ' out.
                Dim p As piket = acad_Primitive_Load_CoordPolyLine2D(acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing).Handle.ToString, -1, np, False, False, False, False, False)
                If Not p Is Nothing Then contusr.Add(p)

            Next
        End If

        Dim dlt As Double = acadnet_getDistance("Укажите величину изменяемой высоты отметок")
        ' A zero delta ends the command before anything is deleted or redrawn.
        If dlt = 0 Then
            Exit Sub
        End If

        ' The loop walks this separate arrPikets rather than mggtPiketsAll itself, because
        ' mggtPiketsAll is handed to COMM_PIKET_ADD_MODEL inside the loop.
        Dim mypikets As New arrPikets
        For Each p As piket In psm_Vars.mggtPiketsAll
            mypikets.Add(p)
        Next

        Dim num As Integer = 0
        For Each p As piket In mypikets

            If Not p Is Nothing Then
                Dim pr = True
                If Not contusr Is Nothing Then
                    If contusr.Count > 0 Then pr = psm_piket_Is_In_Conturs(p, contusr)
                End If
                If pr = True Then
                    ' A height stays HErrVAl when the piket has no H1 or H2 object; otherwise it
                    ' is the old height plus the delta, e.g. H = 120.40 with dlt = -0.25 gives
                    ' 120.15.
                    Dim h1 As String = HErrVAl, h2 As String = HErrVAl
                    If Not p.H1 Is Nothing Then h1 = p.H1.H + dlt
                    If Not p.H2 Is Nothing Then h2 = p.H2.H + dlt

                    ' The old drawing object is erased and the ID cleared before the piket is
                    ' added again, so the piket is drawn anew with the shifted heights.
                    acad_function_net.acadnet_Primitive_Delete(p.ID)
                    p.ID = ""
                    psm_Cmd.psm_commads.COMM_PIKET_ADD_MODEL(psm_Vars.mggtPiketsAll, p, h1, h2, False, 0, True, Nothing, "")
                    ' The ellipse on layer _PSM_CONTROL_PIKET marks each changed piket for visual
                    ' checking, and num counts them for the closing message.
                    Call acadnet_add_Ellipse(p, 0.5, 5, "", 1, "", "_PSM_CONTROL_PIKET", 0, 0)
                    num += 1
                End If
            End If
        Next
        If num > 0 Then
            MsgBox("Инзменены значения в " & num & " отметках")
        End If

    End Sub


    ''' <summary>
    ''' Adds the entities to model space of db inside one transaction. WorkingDatabase points at db
    ''' only while this runs and is restored in Finally, even when the transaction throws. An
    ''' exception before Commit disposes the transaction uncommitted, so none of the entities are
    ''' kept. AutoCAD rejects entities that already belong to a database, which is why callers pass
    ''' clones.
    ''' </summary>
    Public Shared Sub Append_Ents(ents As List(Of Entity), db As Database)
        Dim old_db As Database = HostApplicationServices.WorkingDatabase
        HostApplicationServices.WorkingDatabase = db
        Try
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt AS BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
            Dim btr AS BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For Each ent As Entity In ents
                btr.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next

            tr.Commit()
        End Using
        Finally
        HostApplicationServices.WorkingDatabase = old_db
        End Try
    End Sub
    ''' <summary>
    ''' For every polyline in the first selection, moves each polyline of the second selection that
    ''' crosses it to layer _PSM_DELETE; nothing is erased here. The closing message appears
    ''' whenever both selections succeed, even if nothing crossed.
    ''' </summary>
    <CommandMethod("PSM_POLY_REMOVE")>
    Public Sub COMM_REMOVE_3DFACE()
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию", "LWPOLYLINE", "*", "")
        If Not selcontur Is Nothing Then
            Dim selcontur2 As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию, которую хотите удалить", "LWPOLYLINE", "*", "")
            If Not selcontur2 Is Nothing Then
                For Each ObjSelect1 As HostMgd.EditorInput.SelectedObject In selcontur
                    Dim id1 As ObjectId = ObjSelect1.ObjectId
                    Dim outstr As String = ""
                    Dim ent1 As Entity = acadnet_Primitive_GetByID(id1, Nothing, outstr, Nothing)
                    For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur2
                        Dim id As ObjectId = ObjSelect.ObjectId
                        Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing)
                        If Not ent Is Nothing Then
                            ' Polylines already on _PSM_DELETE are not tested again, which saves
                            ' repeat intersection work when several first-selection polylines
                            ' cross the same one.
                            If ent.Layer <> "_PSM_DELETE" Then
                                Dim crs = acadnet_primitive_Cross(ent1, ent)
                                ' Any returned crossing point counts as an intersection.
                                If crs.Count > 0 Then acadnet_primitive_SetLayer(ent.Handle.ToString, "_PSM_DELETE")
                            End If
                        End If
                    Next
                Next
                MsgBox("ok")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colours with ACI 1 each 3D face whose vertices 0 to 2 all lie inside a selected boundary. A
    ''' face that already has colour 1 is skipped, so a face marked by one boundary is not tested
    ''' against later ones or on a rerun.
    ''' </summary>
    <CommandMethod("PSM_3DFACE_SEL")>
    Public Sub COMM_VYBOR_3DFACE()
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию", "LWPOLYLINE", "", "")
        If Not selcontur Is Nothing Then
            Dim selcontur2 As SelectionSet = acadnet_getSelectUserSet("Укажите 3М-грань", "3DFACE", "*", "")
            If Not selcontur2 Is Nothing Then
                Dim db As Database = acadnet_document_GetDatabase(), doc As Document = acadnet_document_Get()
                For Each ObjSelect1 As HostMgd.EditorInput.SelectedObject In selcontur
                    Dim id1 As ObjectId = ObjSelect1.ObjectId
                    Dim outstr As String = ""
                    Dim ent1 As Entity = acadnet_Primitive_GetByID(id1, Nothing, outstr, Nothing)
                    If Not ent1 Is Nothing Then
                        Dim np As Integer
                        Dim p As piket
                        ' The LWPOLYLINE selection filter is what makes the cast to Polyline hold.
                        p = acad_Primitive_Load_CoordPolyLine2D(CType(ent1, Polyline).Handle.ToString, -1, np, False, False, False, False, False)
                        If Not p Is Nothing Then
                            For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur2
                                Dim id As ObjectId = ObjSelect.ObjectId
                                Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing)
                                If Not ent Is Nothing Then
                                    If ent.ColorIndex = 1 Then Continue For

                                    Dim f As Face = CType(ent, Face)
                                    Dim ccount As Integer = 0
                                    ' Only vertices 0 to 2 are tested, so a face counts as inside
                                    ' when those three are, whatever its fourth vertex.
                                    For i As Integer = 0 To 2
                                        If p.InPolygon(f.GetVertexAt(i).X, f.GetVertexAt(i).Y) Then
                                            ccount += 1
                                        End If

                                    Next
                                    If ccount = 3 Then
                                        acad_Primitive_SetColor(f.Handle.ToString, 1)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each boundary, collects a clone of the boundary plus clones of every face that has a
    ''' vertex inside it or crosses it, and saves them as a separate DWG. Faces with all four
    ''' vertices inside are also coloured 1 in the current drawing, so later boundaries skip them. n
    ''' counts boundaries whose outline could not be loaded.
    ''' </summary>
    <CommandMethod("PSM_3DFACE_SEL_TO_FILE")>
    Public Sub COMM_VYBOR_3DFACE_TOFILE()
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию", "LWPOLYLINE", "", "")
        If Not selcontur Is Nothing Then
            Dim selcontur2 As SelectionSet = acadnet_getSelectUserSet("Укажите 3М-грань", "3DFACE", "*", "")
            If Not selcontur2 Is Nothing Then
                Dim db As Database = acadnet_document_GetDatabase(), doc As Document = acadnet_document_Get()
                Dim alldbs As New List(Of Database)
                Dim n As Integer = 0
                For Each ObjSelect1 As HostMgd.EditorInput.SelectedObject In selcontur
                    Dim id1 As ObjectId = ObjSelect1.ObjectId
                    Dim outstr As String = ""
                    Dim ent1 As Entity = acadnet_Primitive_GetByID(id1, Nothing, outstr, Nothing)
                    If Not ent1 Is Nothing Then
                        Dim pl = CType(ent1, Polyline)
                        Dim np As Integer
                        Dim p As piket
                        p = acad_Primitive_Load_CoordPolyLine2D(pl.Handle.ToString, -1, np, False, False, False, False, False)
                        Dim allents As New List(Of Entity)
                        If Not p Is Nothing Then
                            allents.Add(pl.Clone)
                            For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur2
                                Dim id As ObjectId = ObjSelect.ObjectId
                                Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing)
                                If Not ent Is Nothing Then
                                    If ent.ColorIndex = 1 Then Continue For

                                    Dim f As Face = CType(ent, Face), pri As Boolean = False
                                    Dim ccount As Integer = 0
                                    ' pri makes sure a face is cloned once even when several
                                    ' vertices are inside, while ccount tallies all four; e.g. two
                                    ' vertices inside gives one clone and no colour change.
                                    For i As Integer = 0 To 3
                                        If p.InPolygon(f.GetVertexAt(i).X, f.GetVertexAt(i).Y) Then
                                            If pri = False Then
                                                allents.Add(f.Clone)
                                            End If
                                            pri = True
                                            ccount += 1
                                        End If

                                    Next
                                    If ccount = 4 Then
                                        acad_Primitive_SetColor(f.Handle.ToString, 1)
                                    End If
                                    ' A face with no vertex inside can still straddle the boundary
                                    ' edge. A polyline image is built from the boundary outline
                                    ' and intersected with a face clone, and only a non-empty
                                    ' crossing result adds that clone.
                                    If Not pri Then
                                        Dim img = acadnet_createImage_polyLine2d(p, True, False, "0", 0, 1, LineWeight.ByLayer, 0, 0, -1)
                                        Dim imgCl = f.Clone
                                        Dim crs = acadnet_primitive_Cross(imgCl, img.Ent)
                                        If Not crs Is Nothing Then
                                            If crs.Count > 0 Then
                                                allents.Add(imgCl)
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        Else
                            n += 1
                        End If
                        ' When the outline loaded, allents holds at least the boundary clone, so a
                        ' file is written for each loaded boundary even if no faces matched; a
                        ' failed outline writes nothing.
                        If allents.Count > 0 Then
                            ' Database(True, True) builds an empty default drawing with no
                            ' document window. Append_Ents commits the entities and restores the
                            ' working database before the save.
                            Using ndb As New Database(True, True)
                            Append_Ents(allents, ndb)
                            ndb.CloseInput(False)
                            alldbs.Add(ndb)

                            ' The file name holds the boundary's layer and handle, so boundaries on
                            ' one layer get separate files.
                            Dim fileFullPath As String =
                                "C:\WORK\14\учаcток_" & ent1.Layer & "_" & ent1.Handle.ToString & ".DWG"

                            ' CreateDirectory does nothing when the folder already exists, so
                            ' SaveAs does not fail for a missing folder.
                            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fileFullPath))
                            ndb.SaveAs(fileFullPath, DwgVersion.Current)
                            End Using
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sums the Area of the selected polylines and multiplies it by a fixed 3.5 m average height to
    ''' report a soil volume, e.g. 200 m² gives 700 m³.
    ''' </summary>
    <CommandMethod("PSM_PL_SUM")>
    Public Sub COMM_SUM_AREA()
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию", "LWPOLYLINE", "*", "")
        If Not selcontur Is Nothing Then
            Dim totalarea As Double = 0
            For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur
                Dim id As ObjectId = ObjSelect.ObjectId
                Dim outstr As String = ""
                Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing)
                If Not ent Is Nothing Then
                    Dim pl As Polyline = CType(ent, Polyline)
                    totalarea += pl.Area
                End If
            Next
            Dim ss As Double = totalarea * 3.5
            MsgBox("объем грунта при площади " & Format(totalarea, "#.0") & " м2 " & vbNewLine & " при средней высоте в 3.5 метра = " & Format(ss, "#.00") & " м3 ")
        End If
    End Sub
    ''' <summary>
    ''' Sums the lengths of the selected 3D polylines. The POLYLINE filter also admits old-style 2D
    ''' polylines and meshes, and the TypeOf check keeps those out of the total.
    ''' </summary>
    <CommandMethod("PSM_PL_3D_SUM")>
    Public Sub COMM_SUM_3D_POLY()
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите 3d-полилинию", "POLYLINE", "*", "")
        If Not selcontur Is Nothing Then
            Dim totalLenght As Double = 0
            For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur
                Dim id As ObjectId = ObjSelect.ObjectId
                Dim outstr As String = ""
                Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing)
                If Not ent Is Nothing Then
                    If TypeOf (ent) Is Polyline3d Then
                        Dim pl As Polyline3d = CType(ent, Polyline3d)
                        totalLenght += pl.Length
                    End If
                End If
            Next
            MsgBox("Длина всех линейных объектов: " & Format(totalLenght, "#.0") & " м")
        End If
    End Sub
    ''' <summary>
    ''' Deletes every polyline of the second selection that intersects any road-axis polyline of the
    ''' first. Both selections are requested before either is checked, and nothing happens unless
    ''' both succeed.
    ''' </summary>
    <CommandMethod("PSM_T_DELETE")>
    Public Sub COMM_TRG_DELETE_BY_AXE()
        Dim selcontur As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию оси дороги", "LWPOLYLINE", "*", "")
        Dim selcontur2 As SelectionSet = acadnet_getSelectUserSet("Укажите 2d-полилинию треугольника", "LWPOLYLINE", "*", "")
        If Not selcontur Is Nothing AndAlso Not selcontur2 Is Nothing Then

            For Each ObjSelect1 As HostMgd.EditorInput.SelectedObject In selcontur
                Dim id1 As ObjectId = ObjSelect1.ObjectId
                Dim outstr As String = ""
                ' The Entity result is assigned to Polyline without a cast; the LWPOLYLINE filter
                ' is what makes this hold.
                Dim pl As Polyline = acadnet_Primitive_GetByID(id1, Nothing, outstr, Nothing)
                For Each ObjSelect As HostMgd.EditorInput.SelectedObject In selcontur2
                    Dim id As ObjectId = ObjSelect.ObjectId
                    Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, outstr, Nothing)

                    If Not ent Is Nothing Then
                        Dim pl2 As Polyline = ent
                        Dim crs As Pikets = acadnet_primitive_PLCrossPL(pl, pl2)
                        If crs.Count > 0 Then
                            acadnet_Primitive_Delete(pl2.Handle.ToString)
                        End If
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each of these four commands reruns its single-step routine while it returns True, so the
    ''' command continues until that routine reports the end. The _ONE variants pass True as the
    ''' argument.
    ''' </summary>
    <CommandMethod("PSM_VERT_ROT")>
    Public Sub COMM_VERT_TEXT_ROTATE()

        While COMM_VERTICAL_ROT_ONE_OPERATION(False)
        End While
    End Sub
    <CommandMethod("PSM_VERT_ROT_ONE")>
    Public Shared Sub COMM_VERT_TEXT_ROTATE_ONE()
        While COMM_VERTICAL_ROT_ONE_OPERATION(True)
        End While
    End Sub
    <CommandMethod("PSM_VERT_TEXT")>
    Public Sub COMM_VERT_TEXT()
        While COMM_VERTICAL_TEXT_ONE_OPERATION(False)
        End While
    End Sub
    <CommandMethod("PSM_VERT_TEXT_ONE")>
    Public Sub COMM_VERT_TEXT_ONE()
        While COMM_VERTICAL_TEXT_ONE_OPERATION(True)
        End While
    End Sub

    ''' <summary>
    ''' Two-level interactive loop. Picking a source polyline yields a level, which is then applied
    ''' to any number of target polylines and marked with ACI colour 6. Cancelling or mis-picking a
    ''' target jumps to kodsupr to choose a new source, and cancelling the source pick ends the
    ''' command.
    ''' </summary>
    <CommandMethod("PSM_VERT_LEVEL_COPY")>
    Public Sub COMM_VERT_LEVEL_COPY()

kodsupr:
        While True
            Dim pikhand As String = ""
            If acadnet_Primitive_GetUserEnt(pikhand, "Укажите 2d-полилинию источника уровня", "", False, False) Then
                Dim ent As Entity = acadnet_Primitive_GetByHandle(pikhand, Nothing, False)
                If Not ent Is Nothing Then
                    If TypeOf (ent) Is Polyline Then
                        Dim pl As Polyline = CType(ent, Polyline), lev As Double = HErrVAl
                        ' A source whose Elevation is at or below HErrVAl is treated as having no
                        ' level, so the user types one. Non-numeric input, or a value at or below
                        ' HErrVAl, ends the command. Otherwise the source's own elevation is
                        ' reused unchanged.
                        If pl.Elevation <= HErrVAl Then
                            Dim s As String = InputBox("Введите уровень:", "ГеоПлан Профиль", pl.Elevation, -1, -1)
                            Try
                                lev = _CDBL(s)
                                If lev <= HErrVAl Then
                                    Exit While
                                End If
                                ' A typed level is stored on the source too and the source is
                                ' recoloured, so picking it again later reads the level directly.
                                acadnet_Primitive_Set_Elevation(pikhand, lev, Nothing)
                                acadnet_Primitive_SetColor(pikhand, 6, Nothing, Nothing)
                            Catch ex As Exception
                                Exit While
                            End Try

                        Else
                            lev = pl.Elevation
                        End If
                        While True
                            ' pikhand is reused for targets, overwriting the source handle; that
                            ' is harmless because lev already holds the level.
                            If Not acadnet_Primitive_GetUserEnt(pikhand, "Укажите 2d-полилинию (Отмена - возврат к указанию полилинии-источника уровня)", "", False, False) Then
                                GoTo kodsupr
                            End If
                            Dim ent2 = acadnet_Primitive_GetByHandle(pikhand, Nothing, False)
                            If ent2 Is Nothing Then
                                GoTo kodsupr
                            End If
                            If Not TypeOf (ent2) Is Polyline Then
                                GoTo kodsupr
                            End If
                            acadnet_Primitive_Set_Elevation(pikhand, lev, Nothing)
                            acadnet_Primitive_SetColor(pikhand, 6, Nothing, Nothing)
                        End While
                    End If
                End If
            End If
            ' Reached only when the source pick fails or the picked entity is missing or not a
            ' polyline, and it ends the command.
            Exit While
        End While
    End Sub

    <CommandMethod("PSM_VERT_LEVEL")>
    Public Sub COMM_VERT_SET_LEVEL()

        ' The second answer picks the layer: 0 selects _PSM_VERT_ASFALT and any other number
        ' _PSM_VERT_GAZON.
        Dim vsd As Double = acadnet_getDistance("Укажите базовую высоту:")
        Dim ln As Double = acadnet_getDistance("1 - газон, 0 - асфальт:")
        Dim lr As String = "_PSM_VERT_GAZON"
        If ln = 0 Then lr = "_PSM_VERT_ASFALT"
        Dim ind1 As Double = 1
        Dim dl As Double = 1
        Dim db As Database = acadnet_document_GetDatabase()
        Dim strgran As String = "", rgr As Integer = 0
        ' The loop ends when the step routine returns False or leaves rgr at 2.
        While COMM_VERTICAL_SET_LEVEL_ONE(db, vsd, strgran, ind1, dl, rgr, lr)
            If rgr = 2 Then Exit While
        End While
    End Sub
    ''' <summary>
    ''' Works like PSM_VERT_LEVEL but passes dl = 5 and an empty layer name, with no surface prompt.
    ''' </summary>
    <CommandMethod("PSM_VERT_LEVEL_50")>
    Public Sub COMM_VERT_SET_LEVEL_50()
        Dim vsd As Double = acadnet_getDistance("Укажите базовую высоту:")

        Dim ind1 As Double = 1
        Dim dl As Double = 5
        Dim db As Database = acadnet_document_GetDatabase()
        Dim strgran As String = "", rgr As Integer = 0
        While COMM_VERTICAL_SET_LEVEL_ONE(db, vsd, strgran, ind1, dl, rgr, "")
            If rgr = 2 Then Exit While
        End While
    End Sub
    ''' <summary>
    ''' Works like PSM_VERT_LEVEL_50 with dl = 1.5, except that the base height is scaled and
    ''' truncated by Int before the loop.
    ''' </summary>
    <CommandMethod("PSM_VERT_LEVEL_15")>
    Public Sub COMM_VERT_SET_LEVEL_15()

        Dim vsd As Double = acadnet_getDistance("Укажите базовую высоту:")
        vsd = Int(vsd * 110)
        vsd = vsd / 10
        Dim ind1 As Double = 1
        Dim dl As Double = 1.5
        Dim db As Database = acadnet_document_GetDatabase()
        Dim strgran As String = "", rgr As Integer = 0
        While COMM_VERTICAL_SET_LEVEL_ONE(db, vsd, strgran, ind1, dl, rgr, "")
            If rgr = 2 Then Exit While
        End While
    End Sub
End Class
End Namespace
