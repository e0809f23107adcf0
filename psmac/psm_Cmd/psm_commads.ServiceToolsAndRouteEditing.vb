Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel

Namespace psm_Cmd
    Partial Public Class psm_commads

        ''' <summary>
        ''' Layer of the BIM faces and contours of one whole-metre level band, e.g. 134.6 gives
        ''' "_PSM_LEVEL_134".
        ''' </summary>
        Public Shared Function SLOY_LEVEL_VAL(ByVal level As Double) As String
            Return "_PSM_LEVEL_" & Math.Truncate(level).ToString
        End Function

        ''' <summary>
        ''' Every 3DFACE of the vertical planning gets the level of its data (acadnet_BIM_POV_GetXdata):
        ''' mode 1 colours it by its whole-metre band, mode 2 moves it to that band's layer.
        ''' </summary>
        Public Shared Sub COMM_SET_COLOR_LEVEL(ByVal mode As Integer)
            Dim ss = acadnet_primitive_Select("", "3DFACE", "", Nothing)
            If ss Is Nothing Then Exit Sub
            For i = 0 To ss.Count - 1
                Dim h As String = ""
                acadnet_Primitive_GetByID(ss(i).ObjectId, Nothing, h, Nothing)
                Dim zm = acadnet_BIM_POV_GetXdata(h)
                If zm Is Nothing Then Continue For
                If mode = 1 Then
                    ' colours 1..255 cycle with the band, so neighbouring bands differ
                    acadnet_Primitive_SetColor(h, CInt(Math.Abs(Math.Truncate(zm.BaseOtm)) Mod 255) + 1, Nothing)
                Else
                    acadnet_add_Layer(SLOY_LEVEL_VAL(zm.BaseOtm))
                    acadnet_primitive_SetLayer(h, SLOY_LEVEL_VAL(zm.BaseOtm))
                End If
            Next
        End Sub

        ''' <summary>
        ''' One triangle of a strip: the edge pBase (two marks linked through base) and a newly picked
        ''' mark; with no edge yet two marks are picked first. pBase then becomes the new outer edge.
        ''' False when a pick is cancelled.
        ''' </summary>
        Public Shared Function COMM_ADD_TRG_2(ByVal asRed As Boolean, ByRef pBase As piket) As Boolean
            Dim Pts As New arrPikets
            If pBase IsNot Nothing Then
                Pts.Add(pBase.Copy(True))
                Pts.Add(pBase.base.Copy(True))
            End If
            Dim cancel As Boolean = False
            Dim grn As Boolean = False
            Do Until Pts.Count >= 3
                acad_primitive_getPiket_OR_Gran(Pts, asRed, cancel, grn, True, False)
                If cancel Then
                    COMM_DELETE_POINT_MARKER()
                    Return False
                End If
                If Pts.Count < 3 Then COMM_CREATE_POINT_MARKER(Pts(Pts.Count - 1))
            Loop
            COMM_DELETE_POINT_MARKER()
            pBase = Pts(1).Copy(True)
            pBase.Add(Pts(2).Copy(True))
            COMM_ADD_TREANG_AUTO(Pts(0).Copy(True), Pts(1).Copy(True), Pts(2).Copy(True), asRed)
            MsgStart = True
            Return True
        End Function

        ''' <summary>
        ''' Shows the data the program keeps on a picked object: the first application's data found,
        ''' or with AnyApp the data of every registered application.
        ''' </summary>
        Public Shared Sub COMM_SERVICE_GET_INFO(ByVal AnyApp As Boolean)
            Dim id As ObjectId
            If acadnet_Primitive_UserSelectObjID("Укажите объект", id, "") <> 0 Then Exit Sub
            Dim db As Database = acadnet_document_GetDatabase()
            Dim apps As New List(Of String)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each rId As ObjectId In CType(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                    apps.Add(CType(tr.GetObject(rId, OpenMode.ForRead), RegAppTableRecord).Name)
                Next
                tr.Commit()
            End Using
            Dim msg As String = ""
            For Each app In apps
                If COMM_SERVICE_GET_XDATA(app, id, msg) And Not AnyApp Then Exit For
            Next
            If msg = "" Then msg = "Объект не содержит данных ПС Профиль"
            psm_Msg_Box(msg, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Sub

        ''' <summary>
        ''' Forgets the height texts found for the existing marks and the pointer lines to them.
        ''' </summary>
        Public Shared Sub COMM_SERVICE_CLEAR_REF_PIKET()
            If psm_Vars.Source_Piket_Vectors IsNot Nothing Then psm_Vars.Source_Piket_Vectors.Clear()
            psm_Vars.Source_PiketHVal_Black.Clear()
        End Sub

        ''' <summary>
        ''' Forgets the height texts found for the planning marks.
        ''' </summary>
        Public Shared Sub COMM_SERVICE_CLEAR_REF_PIKET_RED()
            psm_Vars.Source_PiketHVal_Red.Clear()
        End Sub

        ''' <summary>
        ''' Marks drawn at zero height (circle, point or block at Z = 0) are raised to the height the
        ''' mark carries.
        ''' </summary>
        Public Shared Sub COMM_PIKET_REPLACE_ZERO_VAL(ByVal pikets As arrPikets)
            If pikets Is Nothing Then Exit Sub
            Dim db As Database = acadnet_document_GetDatabase()
            Using acadnet_document_Get().LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    For Each p As piket In pikets
                        If p.H1 Is Nothing OrElse p.ID = "" Then Continue For
                        Dim id As ObjectId = acadnet_Primitive_GetIDByHandle(p.ID)
                        If id.IsNull Then Continue For
                        Dim ent As Entity = tr.GetObject(id, OpenMode.ForWrite)
                        If TypeOf ent Is Circle AndAlso DirectCast(ent, Circle).Center.Z = 0 Then
                            DirectCast(ent, Circle).Center = New Point3d(p.x, p.y, p.H1.H)
                        ElseIf TypeOf ent Is DBPoint AndAlso DirectCast(ent, DBPoint).Position.Z = 0 Then
                            DirectCast(ent, DBPoint).Position = New Point3d(p.x, p.y, p.H1.H)
                        ElseIf TypeOf ent Is BlockReference AndAlso DirectCast(ent, BlockReference).Position.Z = 0 Then
                            DirectCast(ent, BlockReference).Position = New Point3d(p.x, p.y, p.H1.H)
                        End If
                    Next
                    tr.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' The nearest height text of hTexts within rad of the mark p gives p its height H1 and the
        ''' text link IDtext1; returns the text's handle, or "" when none lies that close.
        ''' </summary>
        Public Shared Function Piket_find_HVal(ByRef p As piket, ByVal hTexts As Object, ByVal asRed As Boolean, ByVal rad As Double) As String
            Dim best As piket = Nothing
            Dim bestD As Double = rad
            For Each t As piket In hTexts
                Dim d As Double = Math.Sqrt((t.x - p.x) ^ 2 + (t.y - p.y) ^ 2)
                If d <= bestD Then
                    best = t
                    bestD = d
                End If
            Next
            If best Is Nothing Then Return ""
            p.H1 = New descrH(best.H1.H, "не определен")
            p.IDtext1 = best.ID
            Return best.ID
        End Function

        ''' <summary>
        ''' True when the route of trb already has a crossing at profile position x with the route
        ''' trsID along the same plan segment.
        ''' </summary>
        Public Shared Function psm_peres_Double_POX_AND_ID_Trass(ByVal trb As Communic, ByVal x As Double, ByVal trsID As String, ByVal seg As piket) As Boolean
            For Each p As Communic In trb.MyTrassa.Pereses
                If p.MyTrassa IsNot Nothing AndAlso p.MyTrassa.AXE.ID = trsID AndAlso p.ProfPos IsNot Nothing AndAlso
                    Math.Abs(p.ProfPos.x - x) < 0.01 AndAlso p.AXE.PlanSegment.Pnt_Dopusk_2D(seg, 0.01, False) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Each building or pit the active route passes under is entered and left at two crossings of
        ''' its outline (COMM_CALC_POVERHN puts one entry per crossing); every pair becomes one entry
        ''' spanning both, with the object's height, basement (a pit's depth) and floors, as the
        ''' profile draws it. Remote solutions keep their entries.
        ''' </summary>
        Public Shared Sub COMM_CALC_HOME(ByVal isRemote As Boolean)
            If isRemote Then Exit Sub
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            Dim homes As New List(Of ObjPoverh)
            For i = 0 To trs.Poverhes.Count - 1
                If Str_FindSubStr(trs.Poverhes(i).Name, "Здание", True, 0) Or Str_FindSubStr(trs.Poverhes(i).Name, "Котлован", True, 0) Then homes.Add(trs.Poverhes(i))
            Next
            homes.Sort(Function(a, b) a.ProfPos.x.CompareTo(b.ProfPos.x))
            For i = 0 To homes.Count - 2 Step 2
                Dim h1 As ObjPoverh = homes(i), h2 As ObjPoverh = homes(i + 1)
                Dim bld As ObjPoverh = psm_Vars.Poverhs.FindById(h1.AXE.ID)
                h1.ProfPos.base = New piket(h2.ProfPos.x, h2.ProfPos.y, New descrH(h2.ProfPos.y, "не определен"), Nothing)
                h1.ProfPos.H1 = New descrH(h1.ProfPos.y, "не определен")
                If bld IsNot Nothing Then
                    h1.HH = bld.HH
                    h1.Hpodval = bld.Hpodval
                    h1.Zd_EtazhCount = bld.Zd_EtazhCount
                    h1.Zd_Mater = bld.Zd_Mater
                    h1.Zd_Type = bld.Zd_Type
                End If
                For j = trs.Poverhes.Count - 1 To 0 Step -1
                    If trs.Poverhes(j) Is h2 Then trs.Poverhes.Remove(j)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Adds an existing network line of type kkey (button tags: 1 cable, 2 pipes, 3 channel,
        ''' 4 telecom, 5 any, 7 rectangular section): two picked points with their heights, drawn as a
        ''' polyline on the networks layer with the data acadnet_ExComm_setXdata writes, and loaded
        ''' into ExComms. False when a pick or a height is cancelled.
        ''' </summary>
        Public Shared Function COMM_ADD_EXIST(ByVal kkey As Integer) As Boolean
            Dim p1 As piket = acadnet_GetPoint("Укажите начальную точку сети", "", True)
            If p1 Is Nothing Then Return False
            Dim p2 As piket = acadnet_GetPoint("Укажите конечную точку сети", "", True)
            If p2 Is Nothing Then COMM_DELETE_POINT_MARKER() : Return False
            Dim h1 As Double = 0, h2 As Double = 0
            Dim ok As Boolean = milevo.acad_Func.get_num_2023("Отметка начальной точки сети", h1) = HostMgd.EditorInput.PromptStatus.OK AndAlso
                                milevo.acad_Func.get_num_2023("Отметка конечной точки сети", h2) = HostMgd.EditorInput.PromptStatus.OK
            COMM_DELETE_POINT_MARKER()
            If Not ok Then Return False
            Dim axe As New piket(p1.x, p1.y, New descrH(h1, "не определен"), Nothing)
            axe.Add(New piket(p2.x, p2.y, New descrH(h2, "не определен"), Nothing))
            axe.ID = acadnet_add_polyLine2d(axe, False, False, "", psm_Vars.psmSettings.wsComm, 0, 1, 0, 0)
            Dim c As New Communic(axe, "")
            c.Shit = New SemplGabarit()
            c.isKabel = (kkey = 1)
            c.isTruba = (kkey = 2 Or kkey = 5)
            c.isKanal = (kkey = 3)
            c.isTelph = (kkey = 4)
            c.isRect = (kkey = 7)
            acadnet_ExComm_setXdata(c)
            Dim loaded As Communic = acadnet_primitive_load_comm_Data(acadnet_Primitive_GetByHandle(axe.ID, Nothing, False), axe.ID)
            If loaded IsNot Nothing Then psm_Vars.ExComms.Add(loaded)
            MsgStart = True
            Return True
        End Function

        ''' <summary>
        ''' Adds an existing network line between two wells picked by their number texts: the well
        ''' numbers are looked up among the project wells, whose positions and bottoms give the line.
        ''' </summary>
        Public Shared Function COMM_ADD_EXIST_SPB() As Boolean
            Dim cols As New List(Of DataColdec)
            For Each msg In {"Укажите текст номера первого колодца", "Укажите текст номера второго колодца"}
                Dim h As String = ""
                If Not acadnet_Primitive_GetUserEnt(h, msg, "", False, False) Then Return False
                Dim num As String = getText(acadnet_Primitive_GetByHandle(h, Nothing, False)).Trim
                Dim col As DataColdec = Nothing
                For Each trs As Trassa In psm_Vars.PrTrasses
                    For Each trb As Communic In trs.Trubs
                        If trb.dtColLeft IsNot Nothing AndAlso trb.dtColLeft.Col_Number = num Then col = trb.dtColLeft
                    Next
                Next
                If col Is Nothing Then
                    psm_Msg_Box("Колодец " & num & " не найден в проектируемых сетях", MsgBoxStyle.OkOnly, "ПС Профиль")
                    Return False
                End If
                cols.Add(col)
            Next
            Dim axe As New piket(cols(0)._RightTrb.AXE.PlanSegment.x, cols(0)._RightTrb.AXE.PlanSegment.y, cols(0)._RightTrb.AXE.H1, Nothing)
            axe.Add(New piket(cols(1)._RightTrb.AXE.PlanSegment.x, cols(1)._RightTrb.AXE.PlanSegment.y, cols(1)._RightTrb.AXE.H1, Nothing))
            axe.ID = acadnet_add_polyLine2d(axe, False, False, "", psm_Vars.psmSettings.wsComm, 0, 1, 0, 0)
            Dim c As New Communic(axe, "")
            c.Shit = New SemplGabarit()
            c.isTruba = True
            acadnet_ExComm_setXdata(c)
            Dim loaded As Communic = acadnet_primitive_load_comm_Data(acadnet_Primitive_GetByHandle(axe.ID, Nothing, False), axe.ID)
            If loaded IsNot Nothing Then psm_Vars.ExComms.Add(loaded)
            Return True
        End Function

        ''' <summary>
        ''' Places supports of the kind pov along the route trs: with AllNet from the start every
        ''' pov.opDist millimetres to the end, otherwise at each turn of the axis.
        ''' </summary>
        Public Shared Sub COMM_ADD_OPORA_AUTO_ALL(ByVal trs As Trassa, ByVal pov As ObjPoverh, ByVal AllNet As Boolean)
            Dim SIGMS As arrPikets = trs.GetSegments
            Dim num As Integer = pov.opStartNum
            Dim deltnum As Integer = IIf(pov.opStartNum = -1, 0, 1)
            Dim pnts As New List(Of piket)
            If AllNet Then
                If pov.opDist <= 0 Then Exit Sub
                Dim lenFull As Double = trs.Get_Len_Full
                Dim l As Double = 0
                While l <= lenFull
                    Dim p = trs.Get_PlanPnt_by_Len(l)
                    If p IsNot Nothing Then pnts.Add(p)
                    l += pov.opDist / 1000
                End While
            Else
                For i = 1 To SIGMS.Count - 1
                    pnts.Add(New piket(SIGMS(i).x, SIGMS(i).y))
                Next
            End If
            For Each p In pnts
                Dim ind As Integer = PanelCommands.Commander.IsMyCoordSigm(SIGMS, p)
                If ind <> -1 AndAlso acad_add_plan_opora(pov.Copy, p, ind, SIGMS, num, False) Then num += deltnum
            Next
        End Sub

        ''' <summary>
        ''' Inserts Pplan as vertex index of the axis polyline of trs, reloads the axis from it and
        ''' splits the pipe index - 1 at the new vertex: the pipe keeps its part up to the vertex, a
        ''' copy of it (as the drawing's records keep it) takes the rest, both at the height of the
        ''' pipe line there; the vertex gets its wells on both sides (INSERT_PLAN_PNT hides them
        ''' for an insert without a well). The pipes, tied to the route, are saved to the drawing:
        ''' the save's well calculation gives the wells their data, and the profile refresh reads
        ''' the pipes back.
        ''' </summary>
        Public Shared Function COMM_PLAN_AXE_INSERT_PNT(ByVal index As Integer, ByVal Pplan As piket, ByVal trs As Trassa) As Boolean
            Dim db As Database = acadnet_document_GetDatabase()
            Using acadnet_document_Get().LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim pl As Polyline = tr.GetObject(acadnet_Primitive_GetIDByHandle(trs.AXE.ID), OpenMode.ForWrite)
                    If index < 1 OrElse index >= pl.NumberOfVertices Then Return False
                    pl.AddVertexAt(index, New Point2d(Pplan.x, Pplan.y), 0, 0, 0)
                    tr.Commit()
                End Using
            End Using
            Dim errFact As Integer = 0
            Dim id As String = trs.AXE.ID
            Dim axe As piket = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(id, 0.01, errFact, False)
            If axe Is Nothing Then Return False
            trs.AXE = axe
            trs.AXE.ID = id
            Dim trb As Communic = trs.Trubs(index - 1)
            Dim a As piket = trs.AXE
            For i As Integer = 2 To index
                a = a.base
            Next
            Dim xs As Double = trb.AXE.x + a.Len(Nothing)
            Dim hs As Double = trb.AXE.H1.H + (trb.AXE.base.H1.H - trb.AXE.H1.H) * (xs - trb.AXE.x) / (trb.AXE.base.x - trb.AXE.x)
            Dim nw As Communic = psm_User.functions.PrComm_xmlFromString(trb.XmlToString)
            trb.AXE.base.x = xs : trb.AXE.base.H1.H = hs
            nw.AXE.x = xs : nw.AXE.H1.H = hs
            trb.AXE.PlanSegment = psm_User.functions.MakeLine(New piket(a.x, a.y), New piket(a.base.x, a.base.y))
            nw.AXE.PlanSegment = psm_User.functions.MakeLine(New piket(a.base.x, a.base.y), New piket(a.base.base.x, a.base.base.y))
            trb.dtColRight = Nothing : trb.RV_Trb = Nothing : trb.RColVis = True
            nw.dtColLeft = Nothing : nw.LV_Trb = Nothing : nw.LColVis = True
            trs.Trubs.Insert(index, nw)
            trs.UpdateDataComms()
            acadnet_Project_XRec_Save(trs, False, False)
            Return True
        End Function

        ''' <summary>
        ''' Planning (red) marks at the vertices of a picked 2D polyline at one height; Html keeps the
        ''' last height entered and Hsize the spacing of marks along straight segments (0: vertices
        ''' only), both offered again on the next call. With IsInverted the marks run from the
        ''' polyline's end. Returns Nothing when the pick or a value is cancelled.
        ''' </summary>
        Public Shared Function COMM_RED_ADD_PIKETS_LINE(ByRef Html As String, ByRef Hsize As Double, Optional ByRef IsInverted As Boolean = False) As arrPikets
            Dim h As String = ""
            If Not acadnet_Primitive_GetUserEnt(h, "Укажите линию планировки (2d-полилинию)", "", False, False) Then Return Nothing
            Dim pl = TryCast(acadnet_Primitive_GetByHandle(h, Nothing, False), Polyline)
            If pl Is Nothing Then Return Nothing
            Dim H1 As Double = _CDBL(Html)
            If milevo.acad_Func.get_num_2023("Отметка планировки", H1) <> HostMgd.EditorInput.PromptStatus.OK Then Return Nothing
            Html = H1.ToString
            If Hsize < 0 Then
                Hsize = 0
                If milevo.acad_Func.get_num_2023("Шаг отметок вдоль линии (0 - по вершинам)", Hsize) <> HostMgd.EditorInput.PromptStatus.OK Then Return Nothing
            End If
            Dim pnts As New List(Of Point2d)
            For i = 0 To pl.NumberOfVertices - 1
                Dim a = pl.GetPoint2dAt(i)
                pnts.Add(a)
                If Hsize > 0 AndAlso i < pl.NumberOfVertices - 1 Then
                    Dim b = pl.GetPoint2dAt(i + 1)
                    Dim len As Double = Math.Sqrt((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
                    Dim d As Double = Hsize
                    While d < len
                        pnts.Add(New Point2d(a.X + (b.X - a.X) * d / len, a.Y + (b.Y - a.Y) * d / len))
                        d += Hsize
                    End While
                End If
            Next
            If IsInverted Then pnts.Reverse()
            Dim ret As New arrPikets
            For Each pt In pnts
                Dim mark As piket = Nothing
                COMM_PIKET_ADD_MODEL(psm_Vars.RedPiketsAll, New piket(pt.X, pt.Y), H1, HErrVAl(), True, 0, True, mark)
                If mark IsNot Nothing Then ret.Add(mark)
            Next
            Return ret
        End Function

        ''' <summary>
        ''' The edited segment takes its ground at both ends (BLK_RED_ZEM, as COMM_CALC_ZEM_PROFIL_PIKET
        ''' fills it from the relief) from existing marks picked in the plan: the mark nearest to the
        ''' segment's plan start gives the start height, the one nearest to its plan end the end height.
        ''' </summary>
        Public Shared Sub COMM_SELECT_PIKET(ByVal trb As Communic)
            If trb Is Nothing OrElse trb.AXE.PlanSegment Is Nothing Then Exit Sub
            Dim Pts As New arrPikets
            Dim cancel As Boolean = False
            Dim grn As Boolean = False
            Do
                acad_primitive_getPiket_OR_Gran(Pts, False, cancel, grn, True, True)
                If cancel Then Exit Do
                COMM_CREATE_POINT_MARKER(Pts(Pts.Count - 1))
            Loop
            COMM_DELETE_POINT_MARKER()
            Pts.RemoveAll(Function(p) p.H1 Is Nothing)
            If Pts.Count = 0 Then Exit Sub
            Dim seg As piket = trb.AXE.PlanSegment
            Dim st As piket = Pts.OrderBy(Function(p) p.Len(seg)).First
            Dim en As piket = Pts.OrderBy(Function(p) p.Len(seg.base)).First
            trb.BLK_RED_ZEM = New piket(trb.AXE.x, trb.AXE.y, st.H1, Nothing, Nothing, Nothing, "", False)
            trb.BLK_RED_ZEM.Add(New piket(trb.AXE.base.x, trb.AXE.base.y, en.H1, Nothing, Nothing, Nothing, "", False))
            acadnet_Project_XRec_Save(trb.MyTrassa, True, False)
        End Sub

        ''' <summary>
        ''' Replaces in every text of the drawing a picked text's content by a new one entered by the
        ''' user.
        ''' </summary>
        Public Shared Sub COMM_SERVICE_TEXT_REPLACE()
            Dim h As String = ""
            If Not acadnet_Primitive_GetUserEnt(h, "Укажите текст-образец", "", False, False) Then Exit Sub
            Dim oldTxt As String = getText(acadnet_Primitive_GetByHandle(h, Nothing, False))
            If oldTxt = "" Then Exit Sub
            Dim newTxt As String = milevo.acad_Func.get_str("Новый текст вместо """ & oldTxt & """")
            If newTxt = "" Then Exit Sub
            Dim db As Database = acadnet_document_GetDatabase()
            Using acadnet_document_Get().LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim ms As BlockTableRecord = tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead)
                    For Each id As ObjectId In ms
                        Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                        If TypeOf ent Is DBText AndAlso DirectCast(ent, DBText).TextString = oldTxt Then
                            ent.UpgradeOpen()
                            DirectCast(ent, DBText).TextString = newTxt
                        ElseIf TypeOf ent Is MText AndAlso DirectCast(ent, MText).Contents = oldTxt Then
                            ent.UpgradeOpen()
                            DirectCast(ent, MText).Contents = newTxt
                        End If
                    Next
                    tr.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Draws a copy of the route trs as a new project route: its axis polyline on a layer named
        ''' after the route and NameSuff, registered and saved with all its segment data.
        ''' </summary>
        Public Shared Sub COMM_TRASSA_COPY_NODES_ALL(ByVal trs As Trassa, ByVal NameSuff As String)
            Dim axe As piket = trs.AXE.Copy(False)
            Dim layer As String = trs.SolutionName & NameSuff
            acadnet_add_Layer(layer)
            Dim h As String = acadnet_add_polyLine2d(axe, False, False, "", layer, trs.color, 1, 0, 0)
            If h = "" Then Exit Sub
            Dim newTrs As Trassa = trs.trsCopy()
            newTrs.AXE = axe
            newTrs.AXE.ID = h
            newTrs.SolutionName = layer
            For Each trb As Communic In newTrs.Trubs
                trb.MyTrassa = newTrs
            Next
            acadnet_Trassa_SetXdata(newTrs, "", Nothing)
            COMM_XREC_SAVE_ID_AXE(newTrs)
            acadnet_Project_XRec_Save(newTrs, True, False)
        End Sub

        ''' <summary>
        ''' Cuts the active route in two at the start of the edited segment: the axis polyline is
        ''' split there, the first part keeps the route and its earlier segments, and the rest becomes
        ''' a new route with the later segments.
        ''' </summary>
        Public Shared Sub COMM_TRASSA_RAZREZ()
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            If trs Is Nothing OrElse psm_Vars.trbEdit Is Nothing Then Exit Sub
            Dim at As Integer = -1
            For i = 0 To trs.Trubs.Count - 1
                If trs.Trubs(i) Is psm_Vars.trbEdit Then at = i
            Next
            If at < 1 Then Exit Sub
            Dim cutPnt As piket = psm_Vars.trbEdit.AXE.PlanSegment
            Dim db As Database = acadnet_document_GetDatabase()
            Dim rest As Polyline = Nothing
            Using acadnet_document_Get().LockDocument()
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Dim pl As Polyline = tr.GetObject(acadnet_Primitive_GetIDByHandle(trs.AXE.ID), OpenMode.ForWrite)
                    Dim pnts As New Point3dCollection
                    pnts.Add(pl.GetClosestPointTo(New Point3d(cutPnt.x, cutPnt.y, pl.Elevation), False))
                    Dim parts As DBObjectCollection = pl.GetSplitCurves(pnts)
                    If parts.Count < 2 Then Return
                    Dim first As Polyline = parts(0)
                    For i = pl.NumberOfVertices - 1 To first.NumberOfVertices Step -1
                        pl.RemoveVertexAt(i)
                    Next
                    rest = parts(1)
                    tr.Commit()
                End Using
            End Using
            Dim hRest As String = ""
            acadnet_add_entity(rest, hRest, "")
            Dim newTrs As Trassa = trs.trsCopy()
            newTrs.SolutionName = trs.SolutionName & "(2)"
            Dim errFact As Integer = 0
            newTrs.AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(hRest, 0.01, errFact, False)
            newTrs.AXE.ID = hRest
            For i = 1 To at
                newTrs.Trubs.Remove(0)
            Next
            For Each trb As Communic In newTrs.Trubs
                trb.MyTrassa = newTrs
            Next
            While trs.Trubs.Count > at
                trs.Trubs.Remove(at)
            End While
            Dim idOld As String = trs.AXE.ID
            trs.AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(idOld, 0.01, errFact, False)
            trs.AXE.ID = idOld
            acadnet_Trassa_SetXdata(newTrs, "", Nothing)
            COMM_XREC_SAVE_ID_AXE(newTrs)
            acadnet_Project_XRec_Save(newTrs, True, False)
            acadnet_Project_XRec_Save(trs, True, False)
        End Sub

        ''' <summary>
        ''' The active route takes its planning ground from a picked 3D polyline (or a 2D one at its
        ''' elevation): the object is remembered as virtualZemHandleObj and its heights become the
        ''' route's planning line at the distances along the route axis.
        ''' </summary>
        Public Shared Sub COMM_VIRTUAL_ADD_RED_ZEM()
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            If trs Is Nothing Then Exit Sub
            Dim id As ObjectId
            If acadnet_Primitive_UserSelectObjID("Укажите линию планируемой поверхности (3d-полилинию)", id, "") <> 0 Then Exit Sub
            Dim pnts As Point3dCollection = PanelCommands.Commander.Get3dPoints(id)
            If pnts.Count < 2 Then Exit Sub
            Dim red As piket = Nothing
            For Each pt As Point3d In pnts
                Dim l As Double = trs.Get_Len_ByPlanPnt(New piket(pt.X, pt.Y))
                Dim p As New piket(l * trs.ms.x, pt.Z, New descrH(pt.Z, "не определен"), Nothing)
                If red Is Nothing Then red = p Else red.Add(p)
            Next
            Dim h As String = ""
            acadnet_Primitive_GetByID(id, Nothing, h, Nothing)
            trs.virtualZemHandleObj = h
            trs.allredLines.Clear()
            trs.allredLines.Add(red)
            acadnet_Trassa_SetXdata(trs, "", Nothing)
        End Sub

        ''' <summary>
        ''' Finds the crossings of the active route again from the existing and the project networks,
        ''' as the panel's crossing search does, after the old ones were deleted.
        ''' </summary>
        Public Shared Sub COMM_VIRTUAL_PERES_AUTO_ADD()
            COMM_CALC_ALL_PERES(False)
            acadnet_Project_XRec_Save(psm_Vars.ActiveTrassa, True, False)
        End Sub

    End Class
End Namespace
