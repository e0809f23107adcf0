' Adds AutoCAD commands to the shared command class. One builds a Delaunay triangulation over
' elevation points and draws it as triangles or as 3D faces, optionally keeping only triangles
' that touch design routes. Others place a tee where two heating-network routes meet at a picked
' point, or draw perpendiculars from picked points onto a segment, optionally registering each as
' a route axis. The rest read text from picked text or leader entities. Data comes from shared
' state (point sets, PrTrasses, ActiveTrassaIndex, IndexNewPiket), and the interactive commands
' loop until the user cancels a prompt.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User

Imports acad_function_net

Namespace psm_Cmd
Partial Public Class psm_commads

    ''' <summary>
    ''' When otm is given, CollFace must also be supplied, because each created 3D face id is added
    ''' to it. Without otm, the triangles go to acadnet_add_Treangles instead and CollFace and SLOY
    ''' are not used.
    ''' </summary>
    Public Shared Sub COMM_MAKE_TRG_DELONE(Optional ByVal for_Red As Boolean = False, Optional ByVal OnlyTrasses As Boolean = False, Optional ByVal for_ActiveTrassa As Boolean = False, Optional ByVal OnlyNode As Boolean = False, Optional ByVal otm As psm_Kernel.arrPikets = Nothing, Optional ByRef CollFace As ObjectIdCollection = Nothing, Optional ByVal SLOY As String = "0")
        Dim arrPik As psm_Kernel.arrPikets = Nothing

        ' Source priority: an explicit otm set wins, otherwise for_Red picks RedPiketsAll over
        ' mggtPiketsAll.
        If otm IsNot Nothing Then
            arrPik = otm
        Else
            If for_Red = True Then
                arrPik = RedPiketsAll
            Else
                arrPik = mggtPiketsAll
            End If
        End If

        If arrPik Is Nothing Then
            psm_Msg_Box("Нет набора отметок", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        ' At least three points are needed to form a triangle, so sets of two or fewer are
        ' rejected before triangulating.
        If arrPik.Count <= 2 Then
            psm_Msg_Box("Отметки не загружены в программу Профиль", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        ' The active-route filter needs a selected route, and an index of -1 means none is
        ' selected.
        If OnlyTrasses = True And for_ActiveTrassa = True And ActiveTrassaIndex = -1 Then
            psm_Msg_Box("Проектируемая трасса не выбрана!" & vbCrLf &
                        "Нужно выбрать проектируемую трассу из списка ваших решений!", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        ' This bound is passed to isLen below, which decides whether a triangle is kept at all.
        Dim lenGran As Double = psmSettings.TRG_LEN_GRAN
        ' Only points passing Is_OK_H1_H2(True) take part in the triangulation.
        Dim pntList As List(Of psm_Kernel.piket) = arrPik.FindAll(Function(x) x.Is_OK_H1_H2(True))

        Dim Del1 As New psm_Delaunay(pntList)

        ' H1 is preferred over H2 as the vertex height, and a point with neither is skipped. The
        ' point ID is stored so triangle corners can be mapped back through IDOtm later.
        For Each pt As piket In pntList
            If pt.H1 IsNot Nothing Then
                Del1.AddVertex(pt.x, pt.y, pt.H1.H, pt.ID)
            ElseIf pt.H2 IsNot Nothing Then
                Del1.AddVertex(pt.x, pt.y, pt.H2.H, pt.ID)
            End If
        Next

        Del1.CalculateTriangles(Nothing)

        Dim s As New List(Of piket)

        For i As Integer = 0 To Del1.TriangleCount - 1
            Dim z = Del1.Triangle(i)
            Dim pp0 As psm_Kernel.piket = Nothing
            Dim pp1 As psm_Kernel.piket = Nothing
            Dim pp2 As psm_Kernel.piket = Nothing
            ' isLen supplies the three corner pikets used below, and triangles it rejects are
            ' dropped.
            If Del1.isLen(z.vv0, z.vv1, z.vv2, lenGran, pp0, pp1, pp2) Then
                Dim bShowSegment As Boolean = False

                If OnlyTrasses = False Then
                    bShowSegment = True
                Else
                    ' The triangle outline is chained into one piket and turned into a polyline
                    ' image, so it can be tested against route axes with the same primitive
                    ' functions used for drawn entities.
                    Dim con As New psm_Kernel.piket(pp0.x, pp0.y, Nothing, Nothing, Nothing, Nothing, "", False)
                    con.Add(New psm_Kernel.piket(pp1.x, pp1.y, Nothing, Nothing, Nothing, Nothing, "", False))
                    con.Add(New psm_Kernel.piket(pp2.x, pp2.y, Nothing, Nothing, Nothing, Nothing, "", False))


                    Dim listTrs As psm_Kernel.Trasses = PrTrasses
                    Dim connections = acadnet_createImage_polyLine2d(con, True, False, "0", 0, 1, LineWeight.ByLayer, 0, 0, -1)

                    ' OnlyNode switches from a general intersection test to
                    ' acadnet_Primitive_InNodes against the active route only.
                    If for_ActiveTrassa = True Then
                        Dim trassa1 As Polyline = Nothing
                        ' A failed handle lookup is ignored, so trassa1 stays Nothing and the
                        ' triangle is not kept.
                        Try
                            trassa1 = acadnet_Primitive_GetByHandle(listTrs.Item(ActiveTrassaIndex).AXE.ID, Nothing, False)
                        Catch ex As Exception

                        End Try
                        If trassa1 IsNot Nothing Then
                            If OnlyNode = True Then
                                bShowSegment = acadnet_Primitive_InNodes(trassa1, connections.Ent)
                            Else
                                Dim p3dColl As Point3dCollection = Nothing
                                bShowSegment = acadnet_Primitive_Intersect(trassa1, connections.Ent, p3dColl)
                            End If
                        End If

                    Else
                        ' Without the active-route restriction, the first route whose axis
                        ' intersects the triangle is enough to keep it, and the rest are not
                        ' checked.
                        For j As Integer = 0 To listTrs.Count - 1
                            Dim trs = acadnet_Primitive_GetByHandle(listTrs.Item(j).AXE.ID, Nothing, False)
                            If trs IsNot Nothing Then
                                Dim p3dColl As Point3dCollection = Nothing
                                If acadnet_Primitive_Intersect(trs, connections.Ent, p3dColl) Then
                                    bShowSegment = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    listTrs = Nothing

                End If

                If bShowSegment = True Then
                    ' Corner IDs are restored from the triangulation vertices so the created
                    ' triangle refers back to the original points.
                    pp0.Id = Del1.Vertex(z.vv0).IDOtm
                    pp1.Id = Del1.Vertex(z.vv1).IDOtm
                    pp2.Id = Del1.Vertex(z.vv2).IDOtm
                    s.Add(COMM_TREANG_CREATE_AUTO(pp0, pp1, pp2, False))
                End If
            End If
        Next


        ' Each stored triangle is a piket linked through Base, so its corners are read as pp,
        ' pp.Base and pp.Base.Base, and their H1 heights become the face Z values.
        If otm IsNot Nothing Then
            For i As Integer = 0 To s.Count - 1
                Dim pp = s.Item(i)
                Dim pntH1 As New Point3d(pp.x, pp.y, pp.H1.H)
                Dim pntH2 As New Point3d(pp.Base.x, pp.Base.y, pp.Base.H1.H)
                Dim pntH3 As New Point3d(pp.Base.Base.x, pp.Base.Base.y, pp.Base.Base.H1.H)

                Dim pID As ObjectId
                PanelCommands.Commander.ADD_FACE_3d_BY_3PNT(pntH1, pntH2, pntH3, SLOY, pID)
                CollFace.Add(pID)
            Next
        Else
            Call acadnet_add_Treangles(s, for_Red, False)
        End If

    End Sub

    ''' <summary>
    ''' The body is empty, so calling this does nothing.
    ''' </summary>
    Public Shared Sub COMM_TRASSA_DEACTIVATE()
    End Sub


#Region "Установка Тройника ГГТ на ГГТ"
    Public Shared Sub COMM_PPU_SET_TROINIK_OTV()
        ' The command repeats until the connection-point prompt returns nothing. Each round asks
        ' for the main axis, then the branch axis, and removes the point marker at the end.
        While True
            'Выбор точка указание точки
            Dim pnt As piket = Nothing
            pnt = acadnet_GetPoint("Укажите точку подключения сетей", "", True)
            If pnt Is Nothing Then
                psm_Msg_Box("Точка не указана!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            'Пытаемся изменить найти ось подключаемой сети.
            Dim s1 As String = "Укажите ось магистральной сети (2d-полилинию)"
            Dim s2 As String = "Укажите ось ответвляемой сети (2d-полилинию)"
            Dim axe1 As Trassa = COMM_GET_AXE_TRASSA(s1)
            If axe1 Is Nothing Then
                psm_Msg_Box("Ось сети не указана или указанный примитив не является осью проектируемой сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Else
                Dim axe2 As Trassa = Nothing
                ' The branch prompt repeats while the same axis as the main one is picked. A
                ' cancel leaves axe2 as Nothing, which skips the tee.
                While True
                    axe2 = COMM_GET_AXE_TRASSA(s2)
                    If axe2 Is Nothing Then
                        psm_Msg_Box("Ось сети не указана или указанный примитив не является осью проектируемой сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
                        Exit While
                    End If
                    If axe1.AXE.ID = axe2.AXE.ID Then
                        psm_Msg_Box("Сеть уже указана! Укажите другую сеть", MsgBoxStyle.OkOnly, "ПС Профиль")
                    Else
                        Exit While
                    End If
                End While
                If axe2 IsNot Nothing Then
                    ' Both routes must have TypeComm "Теплосеть", otherwise no tee is created.
                    If axe1.TypeComm = "Теплосеть" And axe2.TypeComm = "Теплосеть" Then
                        COMM_ADD_PPU_TROINIK_OTV(pnt, axe1, axe2)
                    Else
                        psm_Msg_Box("Одна из выбранных сетей не имеет тип Теплосеть!", MsgBoxStyle.OkOnly, "ПС Профиль")
                    End If
                End If
            End If
            'Удаляем маркер
            COMM_DELETE_POINT_MARKER()
        End While
    End Sub

    Public Shared Sub COMM_ADD_PPU_TROINIK_OTV(ByVal pnt As psm_Kernel.piket, ByVal t1 As psm_Kernel.Trassa, ByVal t2 As psm_Kernel.Trassa)
        ' Each route must have its own pipe segment at the picked point. If either lookup fails,
        ' the tee is not created.
        Dim ppl1 = trassa_Find_Comm_ByPnt(t1, pnt)
        Dim ppl2 = trassa_Find_Comm_ByPnt(t2, pnt)

        If ppl1 Is Nothing Or ppl2 Is Nothing Then
            psm_Msg_Box("Указанная точка не является общей для участков " & vbCrLf &
                        "выбранных сетей или участки сетей не найдены." & vbCrLf &
                        "Возможно нужно пересчитать подключаемые сети.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If
        acad_ppu_function.acadnet_PPU_Create_Image_troinikOtv_Para(pnt, ppl1, ppl2)
    End Sub

    ''' <summary>
    ''' Returns the first pipe in trs.Trubs whose plan segment matches pnt under PntEqual2D. An
    ''' exception during the scan is swallowed and reported as not found.
    ''' </summary>
    Public Shared Function trassa_Find_Comm_ByPnt(trs As psm_Kernel.Trassa, pnt As piket) As Communic
        Try
            For Each ppl As Communic In trs.Trubs
                If ppl.AXE.PlanSegment.PntEqual2D(pnt, 4, 0) Then
                    Return ppl
                End If
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function


#End Region

    Public Shared Sub COMM_MONTAZH_SHEMA_OTVODY_AND_STYKI()
        ' A non-null active route and a valid index are both required before the assembly scheme
        ' is built.
        If ActiveTrassa Is Nothing = True Or ActiveTrassaIndex = -1 Then
            psm_Msg_Box("Проектируемая трасса теплосети не выбрана!" & vbCrLf &
                        "Нужно выбрать проектируемую теплосеть из списка ваших решений!", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If
        acad_ppu_function.acadnet_PPU_trassa_montashka_otvody_and_styki(ActiveTrassa)
    End Sub

#Region "Перпендикуляр"

    Public Shared Sub COMM_PERPENDICULAR()
        ' Two picked points define a temporary segment drawn in the drawing, and cancelling either
        ' pick ends the command.
        While True
            Dim ent1 As psm_Kernel.piket = acadnet_GetPoint("Введите 1 точку отрезка:", "Точка не указана", False)
            If ent1 Is Nothing Then Exit While
            Dim ent2 As psm_Kernel.piket = acadnet_GetPoint("Введите 2 точку отрезка:", "Точка не указана", False)
            If ent2 Is Nothing Then Exit While
            Dim line = MakeLine(ent1, ent2)
            Dim id = acadnet_add_polyLine2d_ID(line, False, False, "", "0", 0)
            ' Each projected point draws a line from its foot on the segment to the point itself.
            ' A null projection or any exception ends this inner loop.
            While True
                Try
                    Dim pnt = acadnet_GetPoint("Введите точку проецирования на отрезок:", "Точка не указана", False)
                    Dim pntPr = line.Pnt_Perpendicular(pnt)
                    If pntPr IsNot Nothing Then
                        acadnet_add_polyLine2d(MakeLine(pntPr, pnt), False, False, "", "_PSM_OVETVLENIE_AXE", 3, 1, 0, 0)
                    Else
                        Exit While
                    End If
                Catch ex As Exception
                    Exit While
                End Try
            End While
            ' The temporary segment is removed before asking for the next pair of points.
            acadnet_Primitive_DeleteByID(id, Nothing)
        End While
    End Sub

    Public Shared Sub COMM_PERPENDICULAR_AS_TRASSA()
        ' Unlike COMM_PERPENDICULAR, no temporary segment is drawn, and only one projection is
        ' taken per segment. The resulting line is then registered as a route axis.
        While True
            Dim ent1 As psm_Kernel.piket = acadnet_GetPoint("Введите 1 точку отрезка:", "Точка не указана", False)
            If ent1 Is Nothing Then Exit While
            Dim ent2 As psm_Kernel.piket = acadnet_GetPoint("Введите 2 точку отрезка:", "Точка не указана", False)
            If ent2 Is Nothing Then Exit While
            Dim line = MakeLine(ent1, ent2)
            Try
                Dim pnt = acadnet_GetPoint("Введите точку проецирования на отрезок:", "Точка не указана", False)
                Dim pntPr = line.Pnt_Perpendicular(pnt)
                If pntPr IsNot Nothing Then
                    Dim p = acadnet_add_polyLine2d(MakeLine(pntPr, pnt), False, False, "", "_PSM_OVETVLENIE_AXE", 3, 1, 0, 0)
                    Dim Str_add As String = ""
                    ' The proposed name is "ПК " plus the counter padded to three digits, so 7
                    ' gives "ПК 007".
                    If COMM_ADD_TRASSES_AXE(False, p, "ПК " + Format(IndexNewPiket, "000"), Str_add, False) = True Then
                        Try
                            ' The counter is taken from the second space-separated word of the
                            ' name actually used, then incremented. For example, "ПК 012" leads to
                            ' a next counter of 13. If parsing fails, the old value is just
                            ' incremented, so 7 becomes 8.
                            IndexNewPiket = CInt(Str_add.Split(" "c)(1).Trim)
                        Catch ex As Exception

                        End Try
                        IndexNewPiket = IndexNewPiket + 1
                    End If
                Else
                    Exit While
                End If
            Catch ex As Exception
                Exit While
            End Try

        End While
    End Sub

#End Region

#Region "Получить текст в выноске"
    ''' <summary>
    ''' Returns the handle string of the picked entity, not its text. It returns Nothing when the
    ''' pick is cancelled or the entity is neither DBText nor MText.
    ''' </summary>
    Public Shared Function GetText_or_Mtext() As String
        Dim res As Boolean = False

        Dim idText As String = ""
        Dim str_massage As String = "Укажите текст, содержащий номер колодца или точки."
        Dim str_Reject As String = ""
        Dim bool_AllowNone As Boolean = False
        Dim bool_isText As Boolean = False
        Dim bool_IsMTExt As Boolean = False
        Dim bool_EntInModelSpace As Boolean = False

        res = acadnet_Primitive_GetUserEnt(idText, str_massage, str_Reject, bool_AllowNone, bool_EntInModelSpace)
        If res = False Then
            Return Nothing
        Else
            Dim hent = acadnet_Primitive_GetByHandle(idText, Nothing, False)
            bool_isText = TypeOf (hent) Is DBText
            bool_IsMTExt = TypeOf (hent) Is MText

            If bool_isText = False And bool_IsMTExt = False Then
                psm_Msg_Box("Выбранный элемент не является однострочным или многострочным текстом.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Return Nothing
            Else
                Return idText
            End If
        End If
    End Function
    ''' <summary>
    ''' The leader is exploded into temporary objects, and the content of the first text or MText
    ''' found is returned. The Finally block disposes every exploded object even after that early
    ''' Return. If no text is found, the result is an empty string.
    ''' </summary>
    Public Shared Function getTextML(ByVal ml As Leader) As String
        Dim objs As New DBObjectCollection
        ml.Explode(objs)
        Try
            For Each o As DBObject In objs
                If TypeOf (o) Is DBText Or TypeOf (o) Is MText Then Return getText(CType(o, Entity))
            Next
        Finally
            For Each d As DBObject In objs
                d.Dispose()
            Next
        End Try
        Return ""
    End Function
#End Region

    ''' <summary>
    ''' For MText, the Text property gives the content without formatting codes. Any other entity
    ''' type yields an empty string.
    ''' </summary>
    Public Shared Function getText(ByVal o As Entity) As String
        If TypeOf (o) Is DBText Then
            Return CType(o, DBText).TextString
        End If

        If TypeOf (o) Is MText Then
            Return CType(o, MText).Text
        End If
        Return ""
    End Function


End Class
End Namespace
