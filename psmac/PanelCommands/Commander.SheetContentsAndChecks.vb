' Adds AutoCAD commands to the Commander class for checking drawing content and assembling sheet
' data. The commands recolour arcs crossed by chosen lines, flag texts shaped like picket numbers,
' pair frame texts into clipboard rows, and restyle frames holding matching node numbers. Others
' dump polyline vertices to the clipboard, show info dialogs and draw test polylines. Most
' commands either walk model space in a transaction under a document lock or fetch objects by
' handle or ID through the acadnet_ helpers. Find_TextInRect and NormTxt are helpers for the two
' frame-based commands.
Option Explicit On

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Imports Line = Autodesk.AutoCAD.DatabaseServices.Line
Imports PIE = Teigha.PlottingServices


Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Kernel
Imports psm_u_data
Imports obmevel.psm_knl.psm_Kernel.CablePoint
Imports obmevel.psm_knl.psm_Global

Namespace PanelCommands
Partial Public Class Commander


    ''' <summary>
    ''' The user picks a sample line and a sample arc. Every model-space line with the sample line's
    ''' layer and colour index, and every arc on the sample arc's layer, is collected, including the
    ''' samples themselves. Then each arc is tested against each line, and an arc that crosses any
    ''' line takes the sample line's colour.
    ''' </summary>
    <CommandMethod("PSM_PIKET_AUDIT")>
    Public Sub PIKET_AUDT()

        Dim DWG As Database = acadnet_document_GetDatabase() 'КАДастровая база данных 
        Dim acDoc As Document = acadnet_document_Get() 'КАДастровый документ
        Dim result_txt As String = ""

        ' The picked handles are resolved before the lock and transaction; l1 and l2 are used only
        ' for their layer and colour.
        If Not acadnet_Primitive_GetUserEnt(result_txt, "Укажите отрезок", "", False, False) Then Exit Sub
        Dim l1 As Entity = acadnet_Primitive_GetByHandle(result_txt, DWG)

        If Not acadnet_Primitive_GetUserEnt(result_txt, "Укажите дугу", "", False, False) Then Exit Sub
        Dim l2 As Entity = acadnet_Primitive_GetByHandle(result_txt, DWG)

        Dim ent_type As String

        Dim all_line As New List(Of Line)
        Dim all_arc As New List(Of Arc)

        Using acDoc.LockDocument


            If DWG Is Nothing Then
                Return
            End If

            Dim acTrans As Transaction = DWG.TransactionManager.StartTransaction()

            Using acTrans

                Dim acBlkTblRec As BlockTableRecord
                Dim entity As Entity

                acBlkTblRec = acTrans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(DWG), OpenMode.ForRead)

                For Each acObjId As ObjectId In acBlkTblRec
                    entity = DirectCast(acTrans.GetObject(acObjId, OpenMode.ForRead), Entity)

                    ent_type = entity.GetRXClass().DxfName.ToUpper

                    If entity.IsErased Then Continue For
                    ' Lines must match both layer and colour index, while arcs need only the
                    ' layer.
                    If ent_type = "LINE" And entity.Layer = l1.Layer And entity.ColorIndex = l1.ColorIndex Then
                        all_line.Add(CType(entity, Line))
                    End If

                    If ent_type = "ARC" AndAlso entity.Layer = l2.Layer Then
                        all_arc.Add(DirectCast(entity, Arc))
                    End If

                Next
                acTrans.Commit()
            End Using
        End Using

        ' Shows how many lines and arcs were collected before the pairwise check, which runs once
        ' per line-arc pair.
        MsgBox(all_line.Count & vbCr & all_arc.Count)

        For Each la As Line In all_line
            For Each ar As Arc In all_arc


                ' Crossing is tested on a clone whose radius is 0.20299 larger, so the drawing's
                ' arc keeps its geometry; only its colour changes, by handle.
                Dim arc1 = DirectCast(ar.Clone, Arc)
                arc1.Radius = arc1.Radius + 0.20299

                Dim create_lst_1 As Pikets = acadnet_primitive_Cross(la, arc1)

                If create_lst_1 IsNot Nothing AndAlso create_lst_1.Count > 0 Then
                    acadnet_Primitive_SetColor(ar.Handle.ToString, l1.ColorIndex, DWG, Nothing)
                End If

            Next
        Next

    End Sub


    ''' <summary>
    ''' Colours red (index 1) each model-space TEXT whose trimmed string is exactly three digits, a
    ''' dot and two digits, e.g. "123.45"; "12.345" or "1234.5" are left alone.
    ''' </summary>
    <CommandMethod("PSM_PIKET_TEXT_VALID")>
    Public Sub LOAD_TXT()

        Dim DWG As Database = acadnet_document_GetDatabase()
        Dim acBlkTblRec As BlockTableRecord

        Using acadnet_document_Get().LockDocument

            If DWG Is Nothing Then
                Return
            End If

            Using acTrans As Transaction = DWG.TransactionManager.StartTransaction()

                acBlkTblRec = acTrans.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(DWG), OpenMode.ForRead)

                For Each acObjId As ObjectId In acBlkTblRec
                    Dim entity As Entity = acTrans.GetObject(acObjId, OpenMode.ForRead)
                    Dim ent_type As String = entity.GetRXClass().DxfName.ToUpper

                    If Not entity.IsErased AndAlso ent_type = "TEXT" Then
                        Dim txt As String = CType(entity, DBText).TextString.Trim
                        If txt.Length = 6 Then
                            ' Objects are opened ForRead, so UpgradeOpen is needed before setting
                            ' the colour; a failure on one text is written to the command line and
                            ' the loop carries on.
                            Try
                                If IsNumeric(txt(0)) And IsNumeric(txt(1)) And IsNumeric(txt(2)) And txt(3) = "." And IsNumeric(txt(4)) And IsNumeric(txt(5)) Then
                                    entity.UpgradeOpen()
                                    entity.ColorIndex = 1
                                End If
                            Catch ex As Exception
                                acadnet_document_Get().Editor.WriteMessage(vbLf & "Не удалось выделить текст " & txt & ": " & ex.Message)
                            End Try
                        End If
                    End If
                Next

                acTrans.Commit()
            End Using
        End Using

    End Sub


    ''' <summary>
    ''' Pads with leading zeros by the count of digit characters, not by length: "5" gives "005",
    ''' "12" gives "012", three or more digits (or none) return s unchanged, and "A7" becomes
    ''' "00A7".
    ''' </summary>
    Public Function NormTxt(s As String) As String
        Dim result As String

        Dim cnt_simb As Integer = 0
        For Each lit In s
            If IsNumeric(lit) Then
                cnt_simb = cnt_simb + 1
            End If
        Next


        If cnt_simb = 1 Then
            result = "00" & s
        ElseIf cnt_simb = 2 Then
            result = "0" & s
        Else
            result = s
        End If


        Return result

    End Function


    ''' <summary>
    ''' Returns the text of the first object in the set whose insertion point lies inside rectangle
    ''' r: MText by Location, read through acadnet_primitive_getMtextFragments, or DBText by
    ''' Position as its TextString. Other types are ignored. An empty result means no match, which
    ''' callers cannot tell apart from an empty text. When several objects qualify, selection order
    ''' decides which one wins.
    ''' </summary>
    Public Function Find_TextInRect(r As piket, texts As SelectionSet) As String


        Dim txt_orig As String = ""


        For Each selObj As SelectedObject In texts
            Dim id As ObjectId = selObj.ObjectId

            Dim res As String = ""
            Dim pos_pik As piket = Nothing
            Dim r_ent As Entity = acadnet_Primitive_GetByID(id, Nothing, res, pos_pik)
            If TypeOf r_ent Is MText Then

                Dim txt As MText = CType(r_ent, MText)

                Dim org As Teigha.Geometry.Point3d = txt.Location
                Dim pos As piket = New piket(org.X, org.Y)


                ' An MText outside the rectangle skips straight to the next object; the DBText
                ' test below could not match it anyway.
                If Not r.InRect(pos) Then Continue For
                Return acadnet_primitive_getMtextFragments(txt, -1, Nothing, Nothing)


            End If


            If TypeOf r_ent Is DBText Then

                Dim txt As DBText = CType(r_ent, DBText)

                Dim org As Teigha.Geometry.Point3d = txt.Position
                Dim pos As piket = New piket(org.X, org.Y)


                If r.InRect(pos) Then
                    Return txt.TextString
                End If


            End If

        Next


        Return txt_orig

    End Function


    ''' <summary>
    ''' For each selected frame, its geometric extents become a rectangle from the min to the max
    ''' corner. The first camera-name text and first page-number text inside it are joined by a tab
    ''' into one row. Frames lacking either text are dropped, and the rows are copied to the
    ''' clipboard in selection order.
    ''' </summary>
    <CommandMethod("PSM_OGLAVLENIE")>
    Public Sub COMM_KOMPONOVKA_1()

        Dim ramka As SelectionSet = acadnet_getSelectUserSet("Укажите рамку", "", "*", "")

        If ramka Is Nothing Then Exit Sub

        Dim txt_num_page As SelectionSet = acadnet_getSelectUserSet("Укажите текст с номером страницы", "", "*", "")

        If txt_num_page Is Nothing Then Exit Sub

        Dim txt_cam As SelectionSet = acadnet_getSelectUserSet("Укажите текст с именами камер", "", "*", "")

        If txt_cam Is Nothing Then Exit Sub


        Dim rez As String = ""

        For Each selObj As SelectedObject In ramka
            Dim id As ObjectId = selObj.ObjectId

            Dim res As String = ""
            Dim pos_pik As piket = Nothing
            Dim r_ent As Entity = acadnet_Primitive_GetByID(id, Nothing, res, pos_pik)
            If r_ent Is Nothing Then Continue For



            Dim ext As Extents3d = r_ent.GeometricExtents

            Dim r As piket = functions.MakeLine(New piket(ext.MinPoint.X, ext.MinPoint.Y), New piket(ext.MaxPoint.X, ext.MaxPoint.Y))

            Dim txt_cams As String = Find_TextInRect(r, txt_cam)

            Dim txt_num_pages As String = Find_TextInRect(r, txt_num_page)

            If txt_cams <> "" And txt_num_pages <> "" Then
                rez = rez & txt_cams & vbTab & txt_num_pages & vbCrLf
            End If

        Next

        If rez <> "" Then
            Clipboard.SetText(rez)
        End If


    End Sub

    ''' <summary>
    ''' The first object of the camera-names selection sets the target style: its layer and colour
    ''' are reused, and its fragments give the node list, so the DirectCast requires it to be MText.
    ''' Each frame is then compared with every MText from the second selection whose location lies
    ''' inside it.
    ''' </summary>
    <CommandMethod("PSM_KOMPONOVKA")>
    Public Sub COMM_KOMPONOVKA()

        Dim ramka As SelectionSet = acadnet_getSelectUserSet("Укажите рамку", "", "*", "")

        If ramka Is Nothing Then Exit Sub

        Dim txt_num_page As SelectionSet = acadnet_getSelectUserSet("Укажите текст в рамке", "", "*", "")

        If txt_num_page Is Nothing Then Exit Sub

        Dim txt_cam As SelectionSet = acadnet_getSelectUserSet("Укажите текст с именами камер", "", "*", "")

        If txt_cam Is Nothing Then Exit Sub

        Dim layer_for_search As String


        Dim id_cam As ObjectId = txt_cam.Item(0).ObjectId
        Dim tcam As Entity = acadnet_Primitive_GetByID(id_cam, Nothing, "", Nothing)
        If tcam Is Nothing Then Exit Sub

        layer_for_search = tcam.Layer

        Dim ent_txt_cam As MText = DirectCast(tcam, MText)
        Dim mass_uzel As New List(Of String)
        ' Only the second list filled here is used; each entry is later split on "-" and its
        ' second part taken, so every entry needs a hyphen.
        acadnet_primitive_getMtextFragments(ent_txt_cam, -1, New List(Of String), mass_uzel)

        Dim cnt_upd_txt As Integer = 0

        For Each selObj As SelectedObject In ramka
            Dim id As ObjectId = selObj.ObjectId

            Dim ent As Entity = acadnet_Primitive_GetByID(id, Nothing, "", Nothing)
            If ent Is Nothing Then Continue For


            Dim ext As Extents3d = ent.GeometricExtents

            Dim r As piket = functions.MakeLine(New piket(ext.MinPoint.X, ext.MinPoint.Y), New piket(ext.MaxPoint.X, ext.MaxPoint.Y))


            For Each selObj2 As SelectedObject In txt_num_page

                Dim id2 As ObjectId = selObj2.ObjectId

                Dim t_num_page As Entity = acadnet_Primitive_GetByID(id2, Nothing, "", Nothing)
                If t_num_page Is Nothing Then Continue For

                If Not TypeOf t_num_page Is MText Then
                    Continue For
                End If

                Dim txt_nump As MText = DirectCast(t_num_page, MText)

                Dim org As Teigha.Geometry.Point3d = txt_nump.Location
                Dim pos As piket = New piket(org.X, org.Y)
                If Not r.InRect(pos) Then Continue For

                Dim is_vh_camera As Boolean = False

                For Each strr_uzel As String In mass_uzel
                    ' Both sides go through NormTxt before a containment test. Node "K-7" becomes
                    ' "007", which matches a frame text "A-007" and also "A-1007".
                    Dim uzel_num As String = NormTxt(strr_uzel.Split("-"c)(1).Trim)
                    Dim txt_st() As String = txt_nump.Contents.Split("-"c)

                    If txt_st.Length > 1 AndAlso NormTxt(txt_st(1)).IndexOf(uzel_num) <> -1 Then
                        is_vh_camera = True
                        Exit For
                    End If


                Next

                ' A frame is restyled once per matching text inside it, so cnt_upd_txt counts
                ' matching texts rather than distinct frames. The final message compares that
                ' count with the number of node entries. Restyling sets the camera text's layer
                ' and colour and a 0.40 mm lineweight.
                If is_vh_camera Then

                    cnt_upd_txt = cnt_upd_txt + 1
                    acadnet_primitive_SetLayer(ent.Handle.ToString, layer_for_search)
                    acadnet_Primitive_SetColor(ent.Handle.ToString, tcam.ColorIndex, Nothing, Nothing)

                    acadnet_primitive_SetLineWeight(ent.Handle.ToString, LineWeight.LineWeight040)

                End If


            Next

        Next

        MsgBox("Распределено " & cnt_upd_txt & " из " & mass_uzel.Count & " возможных")

    End Sub


    ''' <summary>
    ''' The two OTVOD commands differ only in the flag passed to COMM_OTVOD.
    ''' </summary>
    <CommandMethod("PSM_OTVOD_1")>
    Public Sub COMM_OTVOD_1()

        COMM_OTVOD(False)

    End Sub

    <CommandMethod("PSM_OTVOD_2")>
    Public Sub COMM_OTVOD_2()

        COMM_OTVOD(True)

    End Sub

    <CommandMethod("PSM_VER")>
    Public Sub GET_VER()

        ' DATA_MAKE is assigned from psm_Vars.DATE_REL before the About form is shown, modeless
        ' and centred.
        Dim f_about As New FrmAbout
        DATA_MAKE = psm_Vars.DATE_REL()
        f_about.StartPosition = FormStartPosition.CenterScreen
        f_about.Show()


    End Sub

    <CommandMethod("PSM_INFO_TYPE_COMM")>
    Public Sub COMM_GET_INFO_TC()

        Dim tCB As New List(Of String)
        ' The network types returned by LOAD_TYPECOMM are numbered from 1 and shown in one message
        ' box.
        psm_u_data.[function].LOAD_TYPECOMM(tCB, False)
        Dim txt As String = "Типы сетей Вашей лицензии:" & vbCrLf & vbCrLf
        Dim cnt As Integer = 1
        For Each Stroka As String In tCB
            txt = txt & cnt.ToString & "." & Stroka & vbCrLf
            cnt = cnt + 1
        Next

        psm_Msg_Box(txt, MsgBoxStyle.OkOnly, "ПС Профиль")

    End Sub

    <CommandMethod("PSM_PL_VERTEX_TO_BUFFER", CommandFlags.Modal)>
    Public Shared Sub PSM_INFORMAITION_PL()

        ' A lightweight Polyline gives X, Y and bulge per vertex with no header row. A Polyline3d
        ' gives an "x y z" header, then each vertex position. Any other entity leaves txt empty,
        ' so nothing is copied.
        If Not Get_ActiveFile() Then Exit Sub

        Dim primary_handle As String = ""
        If Not acadnet_Primitive_GetUserEnt(primary_handle, "Выберите полилинию", "", False, False) Then Exit Sub
        Dim l1 As Entity = acadnet_Primitive_GetByHandle(primary_handle, Nothing, False)


        Dim txt As String = ""
        'по отрезку определяем: 2-хи или 3-х мерная
        Dim type_pl As String = "2D"

        If TypeOf l1 Is Polyline Then
            Dim pl As Polyline = DirectCast(l1, Polyline)
            For i As Integer = 0 To pl.NumberOfVertices - 1
                txt = txt & pl.GetPoint2dAt(i).X & vbTab & pl.GetPoint2dAt(i).Y & vbTab & pl.GetBulgeAt(i) & vbCrLf
            Next

        ElseIf TypeOf l1 Is Polyline3d Then
            type_pl = "3D"
            Dim pl As Polyline3d = DirectCast(l1, Polyline3d)
            Dim acDoc As Document = acadnet_document_Get() 'КАДастровый документ
            Dim acCurDb As Database = acDoc.Database  'КАДастровая база данных

            Using acDoc.LockDocument()
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    txt = "x" & vbTab & "y" & vbTab & "z" & vbCrLf
                    ' Iterating a Polyline3d yields vertex ObjectIds that must be opened in a
                    ' transaction to read positions, hence the lock here; the 2D branch reads
                    ' points straight from the entity.
                    For Each item In pl
                        Dim ent As PolylineVertex3d = DirectCast(acTrans.GetObject(CType(item, ObjectId), OpenMode.ForRead), PolylineVertex3d)
                        Dim tom As Teigha.Geometry.Point3d = ent.Position
                        txt = txt & tom.X & vbTab & tom.Y & vbTab & tom.Z & vbCrLf
                    Next

                    acTrans.Commit()
                End Using
            End Using

        End If

        If txt <> "" Then
            Clipboard.SetText(txt)
            MsgBox("Перечень координат " & type_pl & "-полилинии в буфере обмена")
        End If

    End Sub


    ''' <summary>
    ''' Adds about 250 test polylines for p from 0.1 to 25 in 0.1 steps. Each is placed at x = 100·p
    ''' plus a cosine term of amplitude 3 and y = p, and scaled by p. Accumulated floating-point
    ''' error in p decides whether the final step near 25 is included.
    ''' </summary>
    <CommandMethod("PSM_TEST_PLR", CommandFlags.Modal)>
    Public Shared Sub PSM_TEST_PLR()
        Dim p As Double = 0.1

        Dim np As Polyline
        Do
            Dim pos As New piket(p * 100 + 3 * Math.Cos(p / 10), p)
            np = CreatePL_ROUND_12(pos, p)

            Dim ret As String = ""
            acadnet_add_entity(np, ret, "")

            p = p + 0.1

        Loop While p <= 25


    End Sub

    ''' <summary>
    ''' Builds an open four-vertex polyline on a vertical line through pos, each row holding index,
    ''' x, y, bulge and width. For scale s the vertices sit at y−s, y+s, y+2s and y−2s; pos (0,0)
    ''' with s = 1 gives (0,−1), (0,1), (0,2), (0,−2). Bulge 1 on vertices 0 and 2 turns segments
    ''' 0→1 and 2→3 into half-circles of diameters 2s and 4s, and vertex 0's width of 2s draws the
    ''' first half-circle as a band.
    ''' </summary>
    Public Shared Function CreatePL_ROUND_12(ByVal pos As piket, ByVal scale As Double) As Polyline

        '------------- конструктиви для отрисовки 
        Dim konstruktiv As New List(Of Double())

        konstruktiv.Add(New Double() {0.0, pos.x, pos.y - 1 * scale, 1.0, 2 * scale})
        konstruktiv.Add(New Double() {1.0, pos.x, pos.y + 1 * scale, 0.0, 0.0})
        konstruktiv.Add(New Double() {2.0, pos.x, pos.y + 2 * scale, 1.0, 0.0})
        konstruktiv.Add(New Double() {3.0, pos.x, pos.y - 2 * scale, 0.0, 0.0})

        Dim np As New Polyline()

        For Each st As Double() In konstruktiv
            ' Each row's index equals the current vertex count, so vertices are appended in list
            ' order.
            np.AddVertexAt(CInt(st(0)), New Point2d(st(1), st(2)), st(3), st(4), st(4))
        Next

        Return np

    End Function


End Class
End Namespace
