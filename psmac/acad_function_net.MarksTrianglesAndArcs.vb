' Shared helpers on the partial class drive the drawing database through the other acadnet_
' routines. They update a piket's elevation and redraw its leader lines to its text entities, read
' lengths, arcs and sample points from polyline segments, and find centres of entities. They also
' classify triangle and piket entities against trasses, whose axis polylines are looked up by
' handle. Both loaders follow the same path: collect entities into EntIsRemove records flagged
' False, resolve the trass axes, then test every entity against every trass, report progress, and
' move or colour each match.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Environment
Imports Microsoft.VisualBasic.FileIO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User

Partial Public Class acad_function_net

#Region "отметки"

    ''' <summary>
    ''' Writes a new elevation into slot 1 or slot 2 of p, chosen by SetH2. It first replaces the
    ''' matching leader line: the old entity is deleted and a new one is drawn from pv on the vector
    ''' layer. Slot 2 is drawn in colour 5; slot 1 in colour 6 unless colorIndex gives another. It
    ''' then stores the new descrH and the text handle, and rewrites the xdata with the red or the
    ''' normal variant. Nothing happens when p is Nothing.
    ''' </summary>
    Public Shared Sub acadnet_Piket_UpdateH(ByRef p As piket, ByVal pv As piket, ByVal NewH As Double, ByVal SetH2 As Boolean, ByVal IDtxt As String, ByVal asRed As Boolean, Optional ByVal colorIndex As Int32 = -1)
        If Not p Is Nothing Then
            If Not p.H1 Is Nothing And Not SetH2 Then Replace(p.H1.H.ToString, ",", ".")
            If Not p.H2 Is Nothing And SetH2 Then Replace(p.H2.H.ToString, ",", ".")
            If SetH2 Then
                acadnet_Primitive_Delete(p.ID_vector2)
                acadnet_add_Line2(pv, 5, p.ID_vector2, False, LineWeight.ByLayer, psmSettings.wsVector, "", 1)
                acadnet_primitive_SetLayer(p.ID_vector2, psmSettings.wsVector)
            Else
                Dim Colr As Int32 = 6
                If colorIndex <> -1 Then Colr = colorIndex
                acadnet_Primitive_Delete(p.ID_vector1)
                acadnet_add_Line2(pv, Colr, p.ID_vector1, False, LineWeight.ByLayer, psmSettings.wsVector, "", 1)
                acadnet_primitive_SetLayer(p.ID_vector1, psmSettings.wsVector)
            End If
            ' The slot is stored after the line is redrawn, so the xdata written below sees both
            ' the new line and the new height.
            If SetH2 Then
                p.H2 = New descrH(NewH)
                p.IDtext2 = IDtxt
            Else
                p.H1 = New descrH(NewH)
                p.IDtext1 = IDtxt
            End If
            If asRed Then
                acadnet_RedPiket_SetXdata(p)
            Else
                acadnet_Piket_SetXdata(p)
            End If
        End If
        'XDATA
    End Sub
    ''' <summary>
    ''' Rebuilds both leader lines from the piket to the centres of its text entities. Both old
    ''' lines are deleted first. Each text handle is then tried separately, so a missing first text
    ''' does not stop the second. The result is True when at least one line was drawn.
    ''' </summary>
    Public Shared Function acadnet_Piket_Redraw_Vector(ByRef p As piket, ByVal AsRed As Boolean) As Boolean
        Try : acadnet_Primitive_Delete(p.ID_vector1) : Catch ev As Exception : End Try
        Try : acadnet_Primitive_Delete(p.ID_vector2) : Catch ev As Exception : End Try
        Dim Err As String = ""
        Dim currEnt As Entity = Nothing
        Dim AXEBinded As String = ""
        Dim IsDrawible As Boolean = False

        Try
            'получим PolyLine Оси
            Try
                currEnt = acadnet_Primitive_GetByHandle(p.IDtext1, Nothing, False)
                If Not currEnt Is Nothing Then AXEBinded = p.IDtext1 : acadnet_add_Line2(functions.MakeLine(p, acadnet_primitive_GetCentr(p.IDtext1)), 6, p.ID_vector1, False, LineWeight.ByLayer, psmSettings.wsVector, "", 1) : IsDrawible = True
            Catch ev As Exception : End Try
            Try
                currEnt = acadnet_Primitive_GetByHandle(p.IDtext2, Nothing, False)
                If Not currEnt Is Nothing Then AXEBinded = p.IDtext2 : acadnet_add_Line2(functions.MakeLine(p, acadnet_primitive_GetCentr(p.IDtext2)), 5, p.ID_vector2, False, LineWeight.ByLayer, psmSettings.wsVector, "", 1) : IsDrawible = True
            Catch ev As Exception : End Try
            ' Xdata is rewritten only when something was drawn, so a piket with no resolvable text
            ' keeps its old xdata.
            If IsDrawible Then If AsRed Then acadnet_RedPiket_SetXdata(p) Else acadnet_Piket_SetXdata(p)
            acadnet_Piket_Redraw_Vector = IsDrawible
        Catch ex As Exception
            If Not currEnt Is Nothing Then Err = Err & AXEBinded
            acadnet_Piket_Redraw_Vector = IsDrawible
        End Try
    End Function

#End Region

#Region "Геом. объекты"

    ''' <summary>
    ''' Reads the axis polyline of the support and stores its first segment as opL and its second as
    ''' opH. Each length is multiplied by 1000 and converted to Int32, so 2.5 becomes 2500. If any
    ''' step throws, both fields keep their old values.
    ''' </summary>
    Public Shared Sub acadnet_primitive_GetWHOpora(ByRef Opora As ObjPoverh)
        With Opora
            Try
                Dim currEnt As Entity = acadnet_Primitive_GetByHandle(Opora.AXE.ID, Nothing, False)
                'получим регистр
                Dim L As Int32 = acadnet_Primitive_SegmentLen(currEnt, 0) * 1000
                Dim H As Int32 = acadnet_Primitive_SegmentLen(currEnt, 1) * 1000
                .opH = H : .opL = L
            Catch ex As Exception
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Casts the entity to a Polyline and returns the length of segment Vertex. If the cast or the
    ''' index fails, it returns 0 instead of throwing, so callers cannot tell a failure from a
    ''' zero-length segment.
    ''' </summary>
    Public Shared Function acadnet_Primitive_SegmentLen(ByVal pl As Entity, ByVal Vertex As Int32) As Double
        Try
            Dim PolyLin As Polyline = pl
            Return PolyLin.GetLineSegment2dAt(Vertex).Length
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

#Region "треугольники"
    ''' <summary>
    ''' Selects every entity that matches the layer, type and block filter and tests it against
    ''' every trass axis that resolves by handle. An entity counts when it intersects an axis. It
    ''' also counts when its own outline, loaded as a three-piket triangle, contains the first
    ''' vertex of the axis. This catches a trass that lies wholly inside one triangle. Each match is
    ''' added to the triangle layer, and failed additions are counted in cntError.
    ''' </summary>
    Public Shared Sub acadnet_Treang_LoabByTrasses(ByVal LayerName As String, ByVal TypesObj As String, ByVal BlockName As String, ByVal trss As Trasses) 'для отметок  -"piket"
        Dim adoc As Document = acadnet_document_Get()
        Dim Sel_Filter As SelectionFilter = New SelectionFilter(acadnet_filter_SetVals(LayerName, TypesObj, BlockName))
        Dim sset As PromptSelectionResult = adoc.Editor.SelectAll(Sel_Filter)
        Dim cntDel As Int32 = 0
        Dim trsArr As New List(Of Teigha.DatabaseServices.Entity)

        Dim LayerArr As New List(Of EntIsRemove)
        If sset.Status = PromptStatus.OK Then
            Dim oSet As HostMgd.EditorInput.SelectionSet = sset.Value 'sset.Value содержит полный набор - контрольная точка c ###.
            If Not oSet Is Nothing Then
                For i As Int32 = 0 To oSet.Count - 1 'Путешествуем по набору.
                    Dim Id As Teigha.DatabaseServices.ObjectId = oSet(i).ObjectId
                    Dim eTt As New EntIsRemove
                    eTt.Ent = acadnet_Primitive_GetByID(Id, Nothing, "", Nothing)
                    eTt.SetRemove(False)
                    LayerArr.Add(eTt)
                Next
            End If
            'Формируем массив подсеков
            For i As Int32 = 0 To trss.Count - 1
                Dim pp As Entity = acadnet_Primitive_GetByHandle(trss.Item(i).AXE.ID, Nothing, False)
                If Not pp Is Nothing Then trsArr.Add(pp)
            Next

            CurrTypeObjLoad = "треугольники"

            ' Sets the progress step from the number of entities. Fewer than 100 gives 10, fewer
            ' than 1000 gives 100, otherwise 1000. For 250 entities, progress is reported at i =
            ' 0, 100 and 200.
            Dim prcVal = IIf(LayerArr.Count < 1000, 100, 1000)
            If LayerArr.Count < 100 Then prcVal = 10
            Dim cntError As Int32 = 0
            For i As Int32 = 0 To LayerArr.Count - 1

                If i Mod prcVal = 0 Then
                    Try : prog_load.OutCurrent_(i, LayerArr.Count) : Catch ex As Exception : End Try
                End If
                Dim ii As Entity = LayerArr.Item(i).Ent
                ' The removal flag is read once, before the loop over trasses.
                If Not LayerArr.Item(i).IsRemove Then
                    For j As Int32 = 0 To trsArr.Count - 1
                        Dim pid As String = ii.Handle.ToString
                        Dim cc As Entity = trsArr(j)
                        Dim pntcol = Nothing
                        Dim IsIntr As Boolean = False
                        If acadnet_Primitive_Intersect(ii, cc, pntcol) Then
                            IsIntr = True
                        End If
                        Dim ll As Int32
                        If Not IsIntr Then
                            ' The containment test runs only when there is no intersection and ll
                            ' comes back 0. The triangle is built from the piket and its two base
                            ' links.
                            Dim piketTreng = acad_Primitive_Load_CoordPolyLine2D(pid, 0, ll, False, False, False, False, False)
                            If ll = 0 Then
                                piketTreng = piketTreng.CreateTreang(piketTreng, piketTreng.base, piketTreng.base.base)
                                Dim p As Point2d = CType(cc, Polyline).GetPoint2dAt(0)
                                IsIntr = piketTreng.InTreang(New piket(p.X, p.Y))
                            End If
                        End If
                        If IsIntr Then
                            'Добавляем в слой подсеков
                            acad_TreangsBlack_Add(pid, psmSettings.wsTreangles, cntError)
                            cntDel += 1
                            LayerArr(i).SetRemove(True)
                        End If
                    Next
                End If
            Next
            ' The message is shown only when at least one triangle failed to load.
            If cntError > 0 Then Call psm_Msg_Box(cntError.ToString & " треугльников не смогли загрузится:" & vbCrLf &
                                               "1) Проверьте, в рзаделе ""Исходные данные"" все ли отметки загрузились" & vbCrLf &
                                               "2) Если Вы делали копию отметок и треугольников, то можете запустить функцию восттановления ссылок на отметки." & vbCrLf &
                                               "Запустить функцию восстановления сейчас? (ДА/НЕТ", MsgBoxStyle.YesNo, "ПС Профиль")
        End If
    End Sub
    ''' <summary>
    ''' Classifies the global piket list against the trasses. Each piket is paired with its entity,
    ''' found by handle, and pikets whose entity does not resolve are skipped. The piket's stored x
    ''' and y are tested against the polygon that GET_REGION_W(40) returns for each trass. Each
    ''' piket inside it is moved to layer _PSM_AXE_GORIZONTALI and coloured red.
    ''' </summary>
    Public Shared Sub acadnet_Piket_LoabByTrasses(ByVal trss As Trasses) 'для отметок  -"piket"
        Dim cntDel As Int32 = 0
        Dim trsArr As New List(Of Teigha.DatabaseServices.Entity)
        Dim LayerArr As New List(Of EntIsRemove)
        Dim NPiket As String
        Dim mPikets = mggtPiketsAll
        For j As Int32 = 0 To mPikets.Count - 1
            NPiket = mPikets.Item(j).ID
            Dim eTt As EntIsRemove
            eTt.Ent = acadnet_Primitive_GetByHandle(NPiket, Nothing, False)
            eTt.pik = mPikets.Item(j)
            eTt.SetRemove(False)
            LayerArr.Add(eTt)
        Next
        ' Only this local reference is cleared; the global list itself is untouched.
        mPikets = Nothing
        'Формируем массив подсеков
        For i As Int32 = 0 To trss.Count - 1
            Dim pp As Entity = acadnet_Primitive_GetByHandle(trss.Item(i).AXE.ID, Nothing, False)
            If Not pp Is Nothing Then trsArr.Add(pp)
        Next

        CurrTypeObjLoad = "отметки"

        Dim prcVal = IIf(LayerArr.Count < 1000, 100, 1000)
        If LayerArr.Count < 100 Then prcVal = 10
        Dim cntError As Int32 = 0
        For i As Int32 = 0 To LayerArr.Count - 1
            If i Mod prcVal = 0 Then
                Try : prog_load.OutCurrent_(i, LayerArr.Count) : Catch ex As Exception : End Try
            End If
            Dim ii As Entity = LayerArr.Item(i).Ent
            Dim iPik As piket = LayerArr.Item(i).pik
            If Not LayerArr.Item(i).IsRemove AndAlso Not ii Is Nothing Then
                For j As Int32 = 0 To trss.Count - 1
                    ' The test uses the coordinates kept on the piket, not the geometry of the
                    ' entity.
                    Dim isIn As Boolean = trss.Item(j).GET_REGION_W(40).InPolygon(iPik.x, iPik.y)
                    If isIn Then
                        'Точка лежит в подсеке
                        'Добавляем в слой подсеков
                        acadnet_primitive_SetLayer(ii.Handle.ToString, "_PSM_AXE_GORIZONTALI")

                        acadnet_Primitive_SetColorByColByID(ii.ObjectId, Color.Red, Nothing)
                        cntDel += 1
                        LayerArr(i).SetRemove(True)
                    End If
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Moves all three vertex pikets of every triangle to layer _PSM_AXE_GORIZONTALI. The vertices
    ''' are t, t.base and t.base.base. If the global triangle set is Nothing, it shows a message and
    ''' returns.
    ''' </summary>
    Public Shared Sub acadnet_Piket_Add_ByTrg()
        If Treangles Is Nothing Then MessageBox.Show("Нет набора треугольников") : Exit Sub
        Dim Trg As arrPikets = Treangles
        For i As Int32 = 0 To Trg.Count - 1
            Dim t As piket = Trg.Item(i)
            acadnet_primitive_SetLayer(t.ID, "_PSM_AXE_GORIZONTALI")
            acadnet_primitive_SetLayer(t.base.ID, "_PSM_AXE_GORIZONTALI")
            acadnet_primitive_SetLayer(t.base.base.ID, "_PSM_AXE_GORIZONTALI")
        Next
    End Sub
    ''' <summary>
    ''' Returns False as soon as any point in arr lies within 0.001 of p2d on both X and Y. This is
    ''' a square tolerance box, not a circle. The scan is linear, so adding n points one by one
    ''' costs about n² comparisons.
    ''' </summary>
    Public Shared Function CanAddPnt(ByRef arr As List(Of Point3d), ByVal p2d As Point2d) As Boolean
        Dim ret As Boolean = True
        For Each p In arr
            If Math.Abs(p.X - p2d.X) <= 0.001 And Math.Abs(p.Y - p2d.Y) <= 0.001 Then Return False
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Works the same way as the overload above, but over the psm_point2d items of an arrPikets.
    ''' </summary>
    Public Shared Function CanAddPnt(ByRef arr As arrPikets, ByVal p2d As Point2d) As Boolean
        Dim ret As Boolean = True
        For Each p As psm_point2d In arr
            If Math.Abs(p.x - p2d.X) <= 0.001 And Math.Abs(p.y - p2d.Y) <= 0.001 Then Return False
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Samples arc segment i of the polyline at about dist spacing. The sample count is Floor(arc
    ''' length / dist), and the final sample is dropped. For a length of 10 and a dist of 3, three
    ''' samples are taken and the first two are kept. With AnalizAdd set, near-duplicates are
    ''' skipped. If any call throws, for example when segment i is not an arc, the result is
    ''' Nothing.
    ''' </summary>
    Public Shared Function acadnet_Primitive_GetArcPoints_(ByVal pl As Polyline, ByVal i As Int32, ByVal dist As Double, ByVal AnalizAdd As Boolean) As arrPikets
        Dim retA As New arrPikets
        Try
            Dim a As CircularArc2d = pl.GetArcSegment2dAt(i)
            Dim Center As Point2d = a.Center
            Dim R = a.Radius
            Dim Len As Double = a.GetLength(a.StartAngle, a.EndAngle)
            Dim nn As Int32 = Math.Floor(Len / dist)
            Dim P2ds() As Point2d = CType(a, Curve2d).GetSamplePoints(nn)
            ' The upper bound Length - 2 leaves out the last sample.
            For j = 0 To P2ds.Length - 2
                If AnalizAdd Then
                    'выполнять только не повторяющиеся
                    If CanAddPnt(retA, P2ds(j)) Then retA.Add(New piket(P2ds(j).X, P2ds(j).Y))
                Else
                    retA.Add(New piket(P2ds(j).X, P2ds(j).Y))
                End If
            Next
            acadnet_Primitive_GetArcPoints_ = retA
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Performs the same sampling as the function above, but appends Point3d values with Z = 0 to
    ''' Dest. On failure, Dest keeps whatever was appended before the exception.
    ''' </summary>
    Public Shared Sub acadnet_Primitive_GetArcPoints_(ByVal pl As Polyline, ByVal i As Int32, ByVal dist As Double, ByRef Dest As List(Of Point3d), ByVal AnalizAdd As Boolean)
        Try
            Dim a As CircularArc2d = pl.GetArcSegment2dAt(i)
            Dim Center As Point2d = a.Center
            Dim R = a.Radius
            Dim nn As Int32 = Math.Floor(a.GetLength(a.StartAngle, a.EndAngle) / dist)
            Dim P2ds() As Point2d = CType(a, Curve2d).GetSamplePoints(nn)
            For j = 0 To P2ds.Length - 2
                If AnalizAdd Then
                    'выполнять только не повторяющиеся
                    If CanAddPnt(Dest, P2ds(j)) Then Dest.Add(New Point3d(P2ds(j).X, P2ds(j).Y, 0))
                Else
                    Dest.Add(New Point3d(P2ds(j).X, P2ds(j).Y, 0))
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Turns arc segment index into a standalone Arc with the same centre, radius and angles, with
    ''' Z forced to 0. It returns Nothing if the segment cannot be read as an arc.
    ''' </summary>
    Public Shared Function acadnet_getAcrFromPolyline(ByVal pl As Polyline, ByVal index As Int32) As Arc
        Try
            Dim a As CircularArc3d = pl.GetArcSegmentAt(index)
            Return New Arc(New Point3d(a.Center.X, a.Center.Y, 0), a.Radius, a.StartAngle, a.EndAngle)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Always takes three samples and keeps the first two, the start and one middle point. The full
    ''' arc length is passed back through SetLenArc. The result is Nothing on failure, and SetLenArc
    ''' is then set only if the length was already read.
    ''' </summary>
    Public Shared Function acadnet_Primitive_GetArcPoints_3(ByVal pl As Polyline, ByVal i As Int32, ByVal dist As Double, ByRef SetLenArc As Double) As arrPikets
        Dim retA As New arrPikets
        Try
            Dim a As CircularArc2d = pl.GetArcSegment2dAt(i)
            SetLenArc = a.GetLength(a.StartAngle, a.EndAngle)
            Dim P2ds() As Point2d = CType(a, Curve2d).GetSamplePoints(3)
            For j = 0 To P2ds.Length - 2
                retA.Add(New piket(P2ds(j).X, P2ds(j).Y))
            Next
            acadnet_Primitive_GetArcPoints_3 = retA
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' A segment counts as an arc when the absolute value of its bulge is above 1e-8. Smaller
    ''' bulges are treated as straight, which absorbs rounding noise.
    ''' </summary>
    Public Shared Function acadnet_Primitive_SegmentIsArc(ByVal PolyLin As Polyline, ByVal Vertex As Int32) As Boolean
        Dim l = PolyLin.GetBulgeAt(Vertex)
        Dim eps = 0.00000001
        Return If(Math.Abs(l) > eps, True, False)
    End Function
    ''' <summary>
    ''' An absolute bulge of exactly 1 means the segment spans half a circle. The float comparison
    ''' is exact, so 0.9999999 does not match.
    ''' </summary>
    Public Shared Function acadnet_Primitive_SegmentIsCir(ByVal PolyLin As Polyline, ByVal Vertex As Int32) As Boolean
        Return Math.Abs(PolyLin.GetBulgeAt(Vertex)) = 1
    End Function
    ''' <summary>
    ''' Returns the centre of a circle, ellipse or arc. For any other entity it returns the midpoint
    ''' of the extents box, whose corners are ext and ext.base: extents (0,0)-(4,2) give (2,1). The
    ''' result carries the entity's handle as its ID.
    ''' </summary>
    Public Shared Function acadnet_primitive_GetCentr_ByEnt(ByVal ent As Teigha.DatabaseServices.Entity) As piket
        Dim p As Point3d
        Dim retPnt As piket = Nothing
        If TypeOf ent Is Circle Then
            p = CType(ent, Circle).Center
        ElseIf TypeOf ent Is Ellipse Then
            p = CType(ent, Ellipse).Center
        ElseIf TypeOf ent Is Arc Then
            p = CType(ent, Arc).Center
        Else
            Dim ext As piket = acadnet_Primitive_GetExtents_ByID_or_Ent(Nothing, False, ent)
            Dim p1 As piket = ext.base, Xcntr = ext.x + (p1.x - ext.x) / 2, Ycntr = ext.y + (p1.y - ext.y) / 2
            retPnt = New piket(Xcntr, Ycntr)
        End If
        ' Only the first three branches leave retPnt as Nothing and set p; the extents branch has
        ' already built retPnt.
        If retPnt Is Nothing Then retPnt = New piket(p.X, p.Y)
        retPnt.ID = ent.Handle.ToString
        Return retPnt
    End Function
#End Region

End Class
