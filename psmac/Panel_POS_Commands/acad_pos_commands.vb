' Provides the AutoCAD commands and helpers for trench routes of the "Решение ПОС" type. They
' register axis polylines as routes in named groups, cut an axis in two, set trench widths and
' redraw the outline region, and mark pavement pieces along an axis. They also draw posts or pipes
' as 3D solids beside the axis and write per-route totals into a .pos file built from a template.
' Most commands first call COMM_POS_INIT, which reloads the shared PrTrasses route list and then
' rebuilds the shared Pos_pokr pavement list and its length totals, in that order. Picked handles
' are resolved to a Trassa, whose axis is walked with Reset, MoveNext and GetCurrentSegment to
' locate a picked point by zero-based segment index. New entities get Xdata so later loads can
' link them back to their route or pavement type.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.GraphicsSystem
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Kernel.psm_point2d

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Imports obmevel.psm_knl
Imports obmevel.psm_intf
Imports Autodesk.AutoCAD.Runtime
Imports System.Math
Imports System.Collections.Generic
Imports obmevel.psm_knl.psm_Kernel.psm_point3d
Imports psm_ac.PanelCommands.Commander
Imports System.Windows.Forms
Imports System.Drawing
Imports obmevel.milania
Imports obmevel.psm_user
Imports obmevel.psm_knl.psm_acad_geom
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_acad_Global
Imports psm_ac.psm_Cmd.psm_commads
Imports obmevel.psm_knl.psm_Kernel.psm_horizont_point
Imports System.IO
Imports obmevel.psm_knl.psm_Kernel.Trassa

Namespace Panel_POS_Commands

Public Class acad_pos_commands
	''' <summary>
	''' Carries the group chosen in the last route registration, so the group dialog in
	''' acadnet_pos_add_trassa opens with it preselected.
	''' </summary>
	Public LastSelectGrName As String = ""
	Public PSM_POS_SLOY_AXE As String = "PSM_POS_PLAN_LINE"

	''' <summary>
	''' Counts, rather than takes a maximum of, the POS routes whose group matches GrName
	''' case-insensitively, with no trimming. It returns 0 when no project is loaded.
	''' acadnet_pos_add_trassa uses the count to number a new section: with two routes already in
	''' group "A", the new one is named "Участок 3" and gets IndexToList 2.
	''' </summary>
	Public Function POS_Last_Num_UchastokByGrName(ByVal GrName As String) As Integer
		Dim tr as Trassa
		Dim MyTrasses As Trasses = PrTrasses

		If MyTrasses Is Nothing Then
			POS_Last_Num_UchastokByGrName = 0
			Exit Function
		End If

		Dim MaxUNum As Integer = 0

		With MyTrasses
			For i As Integer = 0 To .Count - 1
				tr = MyTrasses(i)

				If tr.TypeComm = "Решение ПОС" AndAlso tr.GrName.ToUpper = GrName.ToUpper Then
					MaxUNum += 1
				End If
			Next
		End With

		POS_Last_Num_UchastokByGrName = MaxUNum
	End Function
	''' <summary>
	''' Returns each distinct group name of the POS routes once, spelled as it first appears.
	''' Duplicates are detected on the trimmed upper-case form kept in MyListSHORT, so "Gr1" and "
	''' gr1 " yield only "Gr1". With no project loaded it returns an empty list. The list feeds the
	''' group dialog when a new axis is registered.
	''' </summary>
	Public Function POS_List_Uchastok() As List(Of String)
		Dim tr as Trassa
		Dim MyListSHORT As New List(Of String)
		Dim MyTrasses As Trasses = PrTrasses
		Dim MyList As New List(Of String)

		If MyTrasses Is Nothing Then
			POS_List_Uchastok = MyListSHORT
			Exit Function
		End If

		With MyTrasses
			For i As Integer = 0 To .Count - 1
				tr = MyTrasses(i)

				If tr.TypeComm = "Решение ПОС" AndAlso MyListSHORT.IndexOf(tr.GrName.ToUpper.Trim) = -1 Then
					MyListSHORT.Add(tr.GrName.ToUpper.Trim)
					MyList.Add(tr.GrName)
				End If
			Next
		End With

		POS_List_Uchastok = MyList
	End Function
    <CommandMethod("PSM_EXPORT_TRASSA_ZEM_LEN")>
    Public Sub comm_export_trssa_data_zem()
        If ActiveTrassa IsNot Nothing Then
            Call milania.fnc.acad_export_trassa_data(ActiveTrassa)
        Else
            MessageBox.Show("Нет активной трассы")
        End If
	End Sub
	<CommandMethod("PSM_POS")>
	Public Sub COMM_POS_TRANSHEA()
		If ActiveTrassa IsNot Nothing Then
			Call MakePolyLine_from_Zem(ActiveTrassa, 0)
		End If
	End Sub
	'Строит участок для сейчас активной трубы
	Public Sub comm_pos_draw(ByRef trss As Trasses)
		If Fmain_ Is Nothing Then Exit Sub

        For Each tr As Trassa In trss
            Dim t As TreeNode() = Fmain_.dTree.Nodes.Find(tr.AXE.ID, True)

            If Not t Is Nothing AndAlso t.Length > 0 Then

                Fmain_.dTree.SelectedNode = t(0)

                If ActiveTrassa IsNot Nothing Then
                    comm_trassa_pos_draw(ActiveTrassa)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps a height h to one of five numbers by half-open ranges: (3, 3.5] gives 27, (3.5, 4.5]
    ''' gives 30, (4.5, 5] gives 40, (5, 6] gives 50, above 6 gives 55, and anything up to 3 falls
    ''' through to 27. For example, h = 4.8 returns 40 and h = 2 returns 27.
    ''' </summary>
    Public Function comm_pos_select_Dvutavr(ByVal h As Double) As Integer
        If h > 3 And h <= 3.5 Then comm_pos_select_Dvutavr = 27 : Exit Function
        If h > 3.5 And h <= 4.5 Then comm_pos_select_Dvutavr = 30 : Exit Function
        If h > 4.5 And h <= 5 Then comm_pos_select_Dvutavr = 40 : Exit Function
        If h > 5 And h <= 6 Then comm_pos_select_Dvutavr = 50 : Exit Function
        If h > 6 Then comm_pos_select_Dvutavr = 55 : Exit Function
        comm_pos_select_Dvutavr = 27
	End Function
	''' <summary>
	''' Returns 1 below 40 and 2 from 40 up, so 39 gives 1 and 40 gives 2.
	''' </summary>
	Public Function comm_pos_select_PojasCount(ByVal num As Integer) As Integer
		If num < 40 Then
			comm_pos_select_PojasCount = 1
		Else
			comm_pos_select_PojasCount = 2
		End If
	End Function
	''' <summary>
	''' Samples each pipe of the route every 0.1 along HL and computes DH as ground height minus
	''' pipe height plus the pipe's DH2. It keeps only the plan points where DH crosses the 3.0
	''' threshold, each coloured for the stretch it starts. The axis is then split at the kept
	''' points, every piece is offset on both sides, and posts are drawn along each offset.
	''' </summary>
	Public Sub comm_trassa_pos_draw(ByRef trs As Trassa)
		Dim HL As Double = 0
		Dim ListPntH As New List(Of piket)
		Dim stepp As Double = 0.1
		Dim HMAX As Double = 3
		Dim RadUp3 As Double = 1.3
		Dim RadDown3 As Double = 1.05

		For Each tr As Communic In trs.Trubs
			Do
				' Sampling ends at the first station where the pipe, ground or plan lookup returns
				' Nothing. That is how the Do loop stops once the route runs out.
				Dim pi = tr.AXE.pGetCurrentH(HL, False)
				Dim pnt As piket = trs.GetIngZemPiket(HL * trs.ms.x)
				Dim pntPlan As piket = trs.Get_PlanPnt_by_Len(HL)

				If pnt Is Nothing Or pi Is Nothing Or pntPlan Is Nothing Then Exit Do
				If Not pnt.H1 Is Nothing And Not pi.H1 Is Nothing Then

                    Dim DH As Double
                    DH = pnt.H1.H - pi.H1.H
                    DH += tr.DH2
				    ' ACI colour 3 marks depth below HMAX and colour 1 marks depth of HMAX or
				    ' more. The colour later also picks the offset radius.
				    Dim ppp1 As Object = IIf(DH < HMAX, 3, 1)

				    ' The first sample is always kept so that the first piece has a colour and a
				    ' depth.
				    If ListPntH.Count = 0 Then
					    'neopredeleno
					    pntPlan.H1 = New descrH(DH, "не определен")
					    pntPlan.DrawColor = ppp1
					    ListPntH.Add(pntPlan)
					    HL += stepp
					    Continue Do
				    End If

                    ' XX1 is the depth of the last kept point, and a new point is kept only where
                    ' the depth crosses the threshold. For depths 2.5, 2.6, 3.2, 3.4, 2.8 the kept
                    ' points are 2.5 (colour 3), 3.2 (colour 1) and 2.8 (colour 3).
                    Dim XX1 As Double
                    XX1 = ListPntH(ListPntH.Count - 1).H1.H
                    If DH < HMAX Then
                        'neopredeleno
                        pntPlan.H1 = New descrH(DH, "не определен")

                        If XX1 > 3 Then
                            pntPlan.DrawColor = ppp1
                            ListPntH.Add(pntPlan)
                        End If
                    Else
                        'neopredeleno
                        pntPlan.H1 = New descrH(DH, "не определен")
                        If XX1 < HMAX Then
                            pntPlan.DrawColor = ppp1
                            ListPntH.Add(pntPlan)
                        End If
                    End If
				End If
				HL += stepp
			Loop
		Next

		Dim pl As Polyline
		Dim ObjID As Entity = acadnet_Primitive_GetByHandle(trs.AXE.ID, Nothing, False)

		Dim HNach As Double = 0
		If Not ObjID Is Nothing Then
			Dim pnts As New Point3dCollection
			' Index 0 is the start of the axis, so only the later kept points become split points.
			' One kept point means the axis stays whole.
			For iP As Integer = 1 To ListPntH.Count - 1
                pnts.Add(New Point3d(ListPntH(iP).x, ListPntH(iP).y, 0))
            Next
            
            Dim SERR As String = ""

			' With no depth crossings, the whole axis is offset by 1.3 for colour 1 or 1.05
			' otherwise. Posts are then drawn along both offsets.
			If ListPntH.Count = 1 And pnts.Count = 0 Then
				Dim r_ = IIf(ListPntH(0).DrawColor = 1, RadUp3, RadDown3)
				' Only x and y of this piket are used: y = 1 is passed as HT and x = 1 as the
				' step. Posts are therefore 1 tall, which takes the box branch of
				' comm_pos_draw_trubs, and are spaced 1 apart.
				Dim pnt As piket = New piket(1, 1, Nothing, Nothing, Nothing, Nothing, "", False)
				Dim col1 As DBObjectCollection = CType(ObjID, Curve).GetOffsetCurves(r_)
				Dim col2 As DBObjectCollection = CType(ObjID, Curve).GetOffsetCurves(-r_)

				For Each obj As DBObject In col1
					' Offset results are assigned to a Polyline variable, so the axis entity has
					' to be a polyline for this to work.
					pl = obj
					comm_pos_draw_trubs(pl, pnt.y, pnt.x, trs, HNach, ListPntH(0).H1.H)
					obj = pl

					acadnet_add_entity(obj, SERR, "")
				Next

				For Each obj As DBObject In col2
					pl = obj
					comm_pos_draw_trubs(pl, pnt.y, pnt.x, trs, HNach, ListPntH(0).H1.H)
					obj = pl

					acadnet_add_entity(obj, SERR, "")
				Next
			ElseIf pnts.Count > 0 Then
				' Splitting at N points gives N+1 pieces in axis order, and piece ik takes the
				' colour and depth of kept point ik.
				Dim Col As DBObjectCollection = CType(ObjID, Curve).GetSplitCurves(pnts)

				For ik As Integer = 0 To ListPntH.Count - 1
					CType(Col(ik), Entity).ColorIndex = ListPntH(ik).DrawColor
					acadnet_add_entity(Col(ik), SERR, "")

					Dim pnt As piket = New piket(1, 1, Nothing, Nothing, Nothing, Nothing, "", False)
					Dim r_ = IIf(CType(Col(ik), Entity).ColorIndex = 1, RadUp3, RadDown3)
					Dim col1 As DBObjectCollection = CType(Col(ik), Curve).GetOffsetCurves(r_)
					Dim col2 As DBObjectCollection = CType(Col(ik), Curve).GetOffsetCurves(-r_)

					For Each obj As DBObject In col1
						pl = obj
						comm_pos_draw_trubs(pl, pnt.y, pnt.x, trs, HNach, ListPntH(ik).H1.H)
						obj = pl

						acadnet_add_entity(obj, SERR, "")
					Next

					For Each obj As DBObject In col2
						pl = obj
						comm_pos_draw_trubs(pl, pnt.y, pnt.x, trs, HNach, ListPntH(ik).H1.H)
						obj = pl

						acadnet_add_entity(obj, SERR, "")
					Next

					' HNach is the axis length before the next piece. It lets comm_pos_draw_trubs
					' look up bottom heights by length from the axis start: for pieces 12.0 and
					' 7.5 long, the second piece uses base length 12.0.
					HNach += CType(Col(ik), Polyline).Length
				Next
			End If
		End If
	End Sub
	''' <summary>
	''' Places one solid at stations along pl from 0 in steps of h, always ending with one solid
	''' exactly at the end. For length 2.5 and h = 1 the stations are 0, 1, 2 and 2.5. Each
	''' station's bottom height comes from the route at BaseLen + station, and stations without one
	''' are skipped. HT selects the solid: a 0.1 by 0.05 box of height HT up to 3, or a tube of
	''' height HT otherwise.
	''' </summary>
	Public Sub comm_pos_draw_trubs(ByRef pl As Polyline, ByVal HT As Double, ByVal h As Double, ByRef Trs As Trassa, ByVal BaseLen As Double, ByVal GT As Double)
		Dim curLen As Double = 0
		Dim isEnd As Boolean = False

		Do
			' When the next station overshoots, it is clamped to the length and the loop exits
			' after drawing there. This is how the end gets exactly one solid.
			isEnd = curLen >= pl.Length
			If isEnd Then
				curLen = pl.Length
			End If

			Dim pntNiz As piket = Trs.get_piket_byLen_NizTrn(BaseLen + curLen)
			If Not pntNiz Is Nothing Then
				Dim pntOnLine As Point3d = pl.GetPointAtDist(curLen)
				Dim sol As New Solid3d
				Dim layerName As String = "_PSM_POS_DOSKA_50"
				Dim deltaH As Double = 0

				If HT <= 3 Then
					sol.CreateBox(0.1, 0.05, HT)
					Try
						Dim len1 As Double = curLen
						Dim len2 As Double = curLen
						' The tangent direction comes from points 0.01 on either side of the
						' station. Within 0.02 of an end, only the inner side is shifted.
						If curLen > 0.02 Then
							len1 -= 0.01
						End If
						If curLen < pl.Length - 0.02 Then
							len2 += 0.01
						End If
						Dim p1 As Point3d = pl.GetPointAtDist(len1)
						Dim p2 As Point3d = pl.GetPointAtDist(len2)
						Dim ang As Double = Math.Atan2(p2.Y - p1.Y, p2.X - p1.X)
						' The rotation is about the origin and comes before the move, so the box
						' turns in place and is then carried to its station.
						acadnet_Primitive_Rotate_ByRefEnt(sol, ang * 180 / Math.PI, New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "", False))
					Catch ex As System.Exception
						MsgBox("Ошибка ввода" & ex.Message)
					End Try
				Else
					Dim radOut As Double = 0.1095
					Dim radIn As Double = 0.1045
					Dim solIn As New Solid3d
					' The tube is lowered by deltaH = HT - (GT + 0.15). For HT = 4 and GT = 3.5,
					' deltaH = 0.35.
					deltaH = HT - (GT + 0.15)
					layerName = "_PSM_POS_TRUBA"
					sol.CreateFrustum(HT, radOut, radOut, radOut)
					solIn.CreateFrustum(HT, radIn, radIn, radIn)
					' Subtracting the inner cylinder (radius 0.1045) from the outer one (0.1095)
					' leaves a wall 0.005 thick.
					sol.BooleanOperation(BooleanOperationType.BoolSubtract, solIn)
				End If

				sol.ColorIndex = IIf(HT <= 3, 2, 7)
				Dim solID As String = ""
				' HT / 2 is added because the solid is built centred on the origin, which puts its
				' lower end at the bottom height minus deltaH.
				acadnet_Primitive_move_3D_byEnt(sol, New piket(pntOnLine.X, pntOnLine.Y, Nothing, Nothing, Nothing, Nothing, "", False), pntNiz.H1.H + HT / 2 - deltaH)
				acadnet_add_entity(sol, solID, "")
				acadnet_primitive_SetLayer(solID, layerName)
			End If

			If isEnd Then Exit Do
			curLen += h
		Loop
	End Sub

	<CommandMethod("PSM_POS_ADD_AXIS")>
	Public Sub COMM_POS_ADD_AXIS()
		COMM_POS_INIT()
		POS_ADD_AXIS(modeAdd.Line)
	End Sub
	<CommandMethod("PSM_POS_ADD_PNT")>
	Public Sub COMM_POS_ADD_PNT()
		COMM_POS_INIT()
		POS_ADD_AXIS(modeAdd.point)
	End Sub
	''' <summary>
	''' Deletes the route's outline by its stored handle; any exception is reported as False.
	''' </summary>
	Public Function POS_COMM_DELETE_KONTUR(trs As Trassa) As Boolean
		Try
			POS_COMM_DELETE_KONTUR = acadnet_Primitive_Delete(trs.IDKontur)
		Catch ex As System.Exception
			POS_COMM_DELETE_KONTUR = False
		End Try
	End Function
    ''' <summary>
    ''' Rebuilds the trench outline from the two side widths and does nothing unless both are
    ''' positive. The old outline is deleted first, with a warning if that fails, but the rebuild
    ''' goes on. The new closed polyline is linked to the axis through Xdata, and its handle is
    ''' saved on the route.
    ''' </summary>
    Public Sub COMM_POS_CREATE_REGION_W(w1 As Double, w2 As Double, trs As Trassa)
        If w1 <= 0 Or w2 <= 0 Then Exit Sub

        If Not POS_COMM_DELETE_KONTUR(trs) Then
            psm_Msg_Box("Контур не был удален", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If

        Dim arrP As arrPikets = Nothing
        Dim pluses As New List(Of piket)

        trs.AXE.Reset()
        Dim Prev As piket = Nothing

        ' Collects every axis segment, then adds the last segment's base so the point list reaches
        ' the far end of the axis.
        Do While trs.AXE.MoveNext
            Prev = trs.AXE.GetCurrentSegment
            pluses.Add(Prev)
        Loop
        pluses.Add(Prev.base)

        Dim layerR As String = "_PSM_POS_KONTUR"
        Dim pP As piket = acadnet_CreateImage_RegionW2(w1, w2, pluses, arrP)
        Dim IDpp As String = acadnet_add_polyLine2d(pP, True, False, "", layerR, 0, 1, 0, 0)

        pP.ID = IDpp
        acadnet_pos_kontur_SetXdata(pP, trs.AXE.ID)
        psm_Global.psm_Vars.MsgStart = True

        trs.IDKontur = IDpp
        trs.SaveLocal_MainData()
    End Sub
	''' <summary>
	''' Sets trench widths by clicking near the axis, repeating until a click is cancelled. The
	''' perpendicular distance to the nearest segment becomes W2 when PntStatus1 returns -1 for that
	''' segment and W1 otherwise, and the outline is rebuilt after each click. When called with init
	''' False, the POS form is shown again at the end.
	''' </summary>
	<CommandMethod("PSM_POS_SET_W")>
	Public Sub COMM_POS_SET_WIDTH(Optional ByVal init As Boolean = True)
		If init Then
			COMM_POS_INIT()
			COMM_POS_LOAD_PROJECT(PanelCommands.Commander.FrmPosDia)
		End If
		
		Dim ent As Entity = Nothing
		Dim plID As String = ""

        acadnet_Primitive_GetUserEnt(plID, "Укажите ось траншеи", "", False, False)
        ent = acadnet_Primitive_GetByHandle(plID, Nothing, False)
		Dim TRSS As Trassa
		
		If Not ent Is Nothing Then
			TRSS = GetTrassaByObjPlan(ent, plID)
			
			If Not TRSS Is Nothing Then
				
				Do
					Dim PntClick As piket = acadnet_GetPoint("Укажите точку около оси траншеи", "", False)
					If PntClick Is Nothing Then Exit Do

					' MinX starts at 10000 so the first usable segment always becomes the nearest.
					' Status is taken only when a segment beats the current minimum.
					Dim MinX As Double = 10000, sts As Boolean = False
					TRSS.AXE.Reset()

					Dim Status As Integer = 0

					Do While TRSS.AXE.MoveNext
						Dim CutSegment = TRSS.AXE.GetCurrentSegment
						Dim ListUP As piket = CutSegment.Pnt_Perpendicular(PntClick)
						If ListUP Is Nothing Then
							GoTo nextelemLINE
						End If

						Dim len As Double
						Dim listCross As piket() = {Nothing, Nothing}
						Dim Cross_PNT As piket

                        ' A segment counts only when it has a perpendicular foot for the click and
                        ' CrossLine returns 0 for the click-to-foot line; all other segments are
                        ' skipped.
                        If CutSegment.CrossLine(PntClick, ListUP, listCross, 0, True) = 0 Then
                            Cross_PNT = obmevel.psm_knl.psm_User.functions.MakeLine(ListUP, PntClick)
                            len = Cross_PNT.Len(Nothing)
                            If len < MinX Then
                                Status = PntStatus1(CutSegment, CutSegment.base, PntClick)
                            End If
                        Else
                            GoTo nextelemLINE
                        End If

                        MinX = Min(MinX, len)
                        sts = True
nextelemLINE:
					Loop
					
					If sts And MinX > 0 Then
						If Status = -1 Then
							TRSS.posData.Transhea.posW2 = MinX
						Else
							TRSS.posData.Transhea.posW1 = MinX
						End If

						' When one side has never been set, it takes the same value. Without this,
						' the positive-width check in COMM_POS_CREATE_REGION_W would block the
						' first outline: a first click of 1.2 on the W1 side gives W1 = W2 = 1.2.
						If TRSS.posData.Transhea.posW1 = 0 Then TRSS.posData.Transhea.posW1 = MinX
						If TRSS.posData.Transhea.posW2 = 0 Then TRSS.posData.Transhea.posW2 = MinX
						
						COMM_POS_CREATE_REGION_W(TRSS.posData.Transhea.posW1, TRSS.posData.Transhea.posW2, TRSS)
					End If
					
                Loop
                If Not init Then
                    If Not FrmPosDia Is Nothing Then _
                    FrmPosDia.Show()
                End If
			End If
		End If
	End Sub
	<CommandMethod("PSM_POS_RAZREZ")>
	Public Sub COMM_POS_RAZDEL()
		Dim Rdel As Integer = 0

		Do
			COMM_POS_INIT()
			Rdel = COMM_POS_RAZREZ

		Loop Until Rdel = 0
	End Sub
	<CommandMethod("PSM_POS_ADD_POKR")>
	Public Sub COMM_POS_ADD_POKR()
		COMM_POS_INIT()

		Dim RES As Integer = 0

		Do
			RES = COMM_ADD_POKR()
		Loop Until RES = 0

		Dim sset As SelectionSet = acadnet_primitive_Select("_PSM_POS_POKR", "LWPOLYLINE", "", Nothing)
		If Not sset Is Nothing Then
			acadnet_primitive_SendToBack_Selection(sset)
		End If
	End Sub
	'добавляет линию покрытия
	Public Function COMM_ADD_POKR() As Integer
		If Not GetActiveFile1() Then
			COMM_ADD_POKR = 0
			Exit Function
		End If

		Dim Trs As Trassa
		' ListColors and NameL are parallel: type A1 gets colour 252, A2 gets 254, A3 gets 40 and
		' A4 gets 3. Type indexes wrap from LastColValue (3) back to 0.
		Dim ListColors() As Integer = {252, 254, 40, 3}
		Dim NameL() As String = {"A1", "A2", "A3", "A4"}
		Dim LastColValue As Integer = UBound(ListColors)
		Dim entID As Entity = Nothing
		Dim plID As String = ""
		Dim PntStart As piket = Nothing
		Dim pntStatus As Integer = -1
		Dim LastColor As Integer = -1
		Dim RetPoint As Integer = -1

        If Not acadnet_Primitive_GetUserEnt(plID, "Укажите ось траншеи (полилиния)", "", False, False) Then
			COMM_ADD_POKR = -1
			Exit Function
		End If
		entID = acadnet_Primitive_GetByHandle(plID, Nothing, False)
		Trs = GetTrassaByObjPlan(entID, plID)

		If Trs Is Nothing Then
			COMM_ADD_POKR = -1
			Exit Function
		End If

		RetPoint = Select_point_ForTrassa(Trs, pntStatus, PntStart, LastColor, True)
		If PntStart Is Nothing Or RetPoint <> 0 Then
			COMM_ADD_POKR = 0
			Exit Function
		End If
		If PntIntoPokr(Trs, PntStart) Then
            psm_Msg_Box("Указанная точка не должна находится на элементе покрытия", MsgBoxStyle.OkOnly, "ПС Профиль")
			COMM_ADD_POKR = -1
			Exit Function
		End If

		Dim Result As ObjectId
		Dim NewPokrIndex As Integer = 0
		Dim n_piket As piket = Nothing

		Do
			Dim pntStatus1 As Integer = -1
			Dim PntEnd1 As piket = Nothing
			LastColor = -1

			' Asks again until the point lies on the axis or the pick is cancelled, because
			' Select_point_ForTrassa returns 1 only for an off-axis point.
			Do : Loop Until Select_point_ForTrassa(Trs, pntStatus1, PntEnd1, LastColor, False) = 0

			If PntEnd1 Is Nothing Or pntStatus1 = -1 Then
				COMM_ADD_POKR = 0
				Exit Function
			End If

			Dim pp As New Polyline
            Dim radiusPliga As Double = 0.5
			Dim point1 As Point2d = New Point2d(PntStart.x, PntStart.y)
			Dim point2 As Point2d = New Point2d(PntEnd1.x, PntEnd1.y)

            ' Equal segment indexes give a two-point polyline. Otherwise the axis vertices between
            ' the two segments are inserted. Because AddVertexAt(0) prepends, start on segment 1
            ' and end on segment 3 give the order end, vertex 3, vertex 2, start.
            If pntStatus1 = pntStatus Then
                If PntStart.PntEqual2D(PntEnd1, 0, 0) Then
                    psm_Msg_Box("Указанные точки начала и конца " & vbCrLf & "участка покрытия не должны совпадать", MsgBoxStyle.Exclamation, "ПС Профиль")
                    COMM_ADD_POKR = 0
                    Exit Function
                End If

                pp.AddVertexAt(0, point1, 0.0, radiusPliga, radiusPliga)
                pp.AddVertexAt(0, point2, 0.0, radiusPliga, radiusPliga)
            ElseIf pntStatus1 > pntStatus Then
                pp.AddVertexAt(0, point1, 0.0, radiusPliga, radiusPliga)
                For iet As Integer = pntStatus + 1 To pntStatus1
                    pp.AddVertexAt(0, CType(entID, Polyline).GetPoint2dAt(iet), 0.0, radiusPliga, radiusPliga)
                Next
                pp.AddVertexAt(0, point2, 0.0, radiusPliga, radiusPliga)
            Else
                pp.AddVertexAt(0, point2, 0.0, radiusPliga, radiusPliga)
                For iet As Integer = pntStatus1 + 1 To pntStatus
                    pp.AddVertexAt(0, CType(entID, Polyline).GetPoint2dAt(iet), 0.0, radiusPliga, radiusPliga)
                Next
                pp.AddVertexAt(0, point1, 0.0, radiusPliga, radiusPliga)
            End If

            PntStart = New piket(PntEnd1.x, PntEnd1.y, Nothing, Nothing, Nothing, Nothing, "", False)
            pntStatus = pntStatus1

            ' When the end pick landed exactly on a joint, LastColor holds the next segment's
            ' index. The new start then moves to that segment, as ForFirstPnt does for the first
            ' pick.
            If LastColor > pntStatus Then
                pntStatus += 1
            End If

            Dim ret As String = ""
            Result = acadnet_add_entity(pp, ret, "")
            acadnet_Primitive_SetColorByID(Result, ListColors(NewPokrIndex))
            acadnet_primitive_SetLayerByID(Result, "_PSM_POS_POKR", Nothing)

            Dim ID As String = ""
            acadnet_Primitive_GetByID(Result, Nothing, ID, Nothing)

            Dim NewIdx As Integer = 0
            n_piket = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(ret, 0, NewIdx, False, False, "", Nothing)

            n_piket.Name = NameL(NewPokrIndex)
            n_piket.ID = ret
            acadnet_pos_pokr_SetXdata(n_piket)
            psm_Global.psm_Vars.MsgStart = True
            Pos_pokr.Add(n_piket)

            Dim curIndex As Integer = NewPokrIndex
            Dim ModeDialog As Boolean = False

            ' Each polyline picked here steps the new piece to the next type, then recolours and
            ' renames it in place. Starting from A1, picks give A2, A3, A4 and then A1 again.
            ' Cancelling the pick ends the loop.
            Do
                Dim pluseElement As Entity = Nothing
                Dim plidpp As String = ""
                If Not acadnet_Primitive_GetUserEnt(plidpp, "Укажите полилинию для назначения типа покрытия", "", False, False) Then
                    Exit Do
                End If

                pluseElement = acadnet_Primitive_GetByHandle(plidpp, Nothing, False)

                If isElemPOKR(pluseElement) Then
                    If Not ModeDialog Then
                        curIndex += 1
                    End If
                    If curIndex > LastColValue Then
                        curIndex = 0
                    End If

                    acadnet_Primitive_SetColorByID(Result, ListColors(curIndex))
				    n_piket.Name = NameL(curIndex)
				
				    acadnet_pos_pokr_SetXdata(n_piket)
                    psm_Global.psm_Vars.MsgStart = True

                    ModeDialog = True
                    curIndex = curIndex + 1
                End If
            Loop

            ' The next piece defaults to the type after the last one used: with no re-typing, A1
            ' is followed by A2; after re-typing up to A3, the next piece is A4.
            If Not ModeDialog Then
                curIndex = curIndex + 1
            End If
            NewPokrIndex = IIf(curIndex > LastColValue, 0, curIndex)
        Loop
	End Function

	''' <summary>
	''' Rebuilds the shared pavement list from every LWPOLYLINE on _PSM_POS_POKR and reads each type
	''' name from its Xdata. For every POS route, it adds each element's full length to the matching
	''' total: A1 to Magistr, A2 to vProezd, A3 to Trotuar. Other names are not tallied. The totals
	''' are added to their current values and are not reset here.
	''' </summary>
	Public Sub COMM_POS_LOAD_POKR()
		If Not GetActiveFile1() Then Exit Sub

        psm_Global.psm_Vars.Pos_pokr.Clear()

        Dim sel As SelectionSet = acadnet_primitive_Select("_PSM_POS_POKR", "LWPOLYLINE", "", Nothing)

		If sel Is Nothing Then Exit Sub
		Dim p As piket

		For Each entp As SelectedObject In sel
			Dim plid As String = ""
			Dim entp1 As Polyline = acadnet_Primitive_GetByID(entp.ObjectId, Nothing, plid, Nothing)
			Dim IDREs As Integer
			Dim ret As String = ""

			p = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(plid, 0, IDREs, False, False, ret, Nothing)
			' Only polylines whose load reports 0 in IDREs and returns a chain are kept.
			If IDREs = 0 And Not p Is Nothing Then
				acadnet_pos_pokr_GetXdata(p, "")
				
                psm_Global.psm_Vars.Pos_pokr.Add(p)
			End If
		Next

		If PrTrasses IsNot Nothing Then
			Dim tr As Trassa
			Dim lenP As Double

			For Each tr In PrTrasses
				If tr.TypeComm = "Решение ПОС" Then
					For Each pelem In psm_Global.psm_Vars.Pos_pokr
						lenP = 0

						pelem.Reset()

						Do While pelem.MoveNext
							lenP += pelem.Current.Len(Nothing)
						Loop

						tr.AXE.Reset()

						' An element is counted at most once per route: its first axis segment
						' lying on it ends the search.
						Do While tr.AXE.MoveNext
							Dim cp As piket = tr.AXE.GetCurrentSegment
							If cp.InLine(pelem, Nothing, 0) Then
								If pelem.Name = "A1" Then tr.posData.Pokrytia1.Magistr += lenP
								If pelem.Name = "A2" Then tr.posData.Pokrytia1.vProezd += lenP
								If pelem.Name = "A3" Then tr.posData.Pokrytia1.Trotuar += lenP
								Exit Do
							End If
						Loop
					Next
				End If
			Next
		End If
	End Sub
	''' <summary>
	''' Returns True when Pnt lies on a segment of any pavement element that itself lies on one of
	''' the route's axis segments. Elements on other routes are ignored.
	''' </summary>
	Public Function PntIntoPokr(ByRef Trs As Trassa, Pnt As piket) As Boolean
		For Each tr As piket In psm_Global.psm_Vars.Pos_pokr
			Trs.AXE.Reset()

			Do While Trs.AXE.MoveNext
				Dim cp As piket = Trs.AXE.GetCurrentSegment

				If cp.InLine(tr, Nothing, 0) Then
					tr.Reset()
					Do While tr.MoveNext
						cp = tr.GetCurrentSegment
						If cp.InLine(Pnt, Nothing, 0) Then
							PntIntoPokr = True
							Exit Function
						End If
					Loop
				End If
			Loop
		Next
		PntIntoPokr = False
    End Function
    Public Sub acadnet_pos_kontur_SetXdata(p As piket, trsID As String)
        ' Links the outline polyline back to its axis through the axis handle string.
        Dim index() As Integer = {XD_APP, XD_STR}                                'вообще то 1000 тоже не нужно
        Dim valnew() As Object = {"ПОС.КОНТУР", trsID}
        Dim pID As String = p.ID
        acadnet_primitive_write_Xdata(pID, index, valnew, True)
    End Sub
    Public Sub acadnet_pos_pokr_SetXdata(p As piket)
        ' Stores the pavement type name (A1 to A4) so COMM_POS_LOAD_POKR can restore it.
        Dim index() As Integer = {XD_APP, XD_STR}                                'вообще то 1000 тоже не нужно
        Dim valnew() As Object = {"ПОКРЫТИЕ", p.Name}
        Dim pID As String = p.ID
        acadnet_primitive_write_Xdata(pID, index, valnew, True)
    End Sub
    ''' <summary>
    ''' Reads the pavement type from Xdata, using p.ID when no handle is given. val(1) is the second
    ''' stored item, the name written after the application name by acadnet_pos_pokr_SetXdata. A
    ''' missing record or any exception gives False and leaves the name unchanged.
    ''' </summary>
    Public Shared Function acadnet_pos_pokr_GetXdata(ByRef p As piket, Optional ByVal H As String = "") As Boolean
        If H = "" Then
            Try
                H = p.ID
            Catch ex As System.Exception

            End Try
        End If
        Dim val As Object = Nothing

        Try
            If acadnet_primitive_read_Xdata(H, val, "ПОКРЫТИЕ", Nothing) Then
                p.Name = val(1)
                acadnet_pos_pokr_GetXdata = True : Exit Function
            Else
                acadnet_pos_pokr_GetXdata = False : Exit Function
            End If
        Catch ex As System.Exception
            acadnet_pos_pokr_GetXdata = False
        End Try
    End Function

	''' <summary>
	''' Checks only that the entity is a polyline, not its layer or Xdata.
	''' </summary>
	Public Function isElemPOKR(ByVal pl As Entity) As Boolean
		isElemPOKR = TypeOf pl Is Polyline
	End Function
	''' <summary>
	''' Asks for a point and sets vertex to the zero-based index of the first axis segment
	''' containing it. The function returns 0 on success and also on cancel, where pnt is Nothing;
	''' it returns 1 when the point is off the axis. When the point equals the segment's base and
	''' another segment follows, IndexNext becomes vertex + 1, and for a first point vertex itself
	''' moves on. A joint between segments 0 and 1 therefore yields segment 1 as the start.
	''' </summary>
	Public Function Select_point_ForTrassa(ByVal trs As Trassa, _
			ByRef vertex As Integer, ByRef pnt As piket, _
            ByRef IndexNext As Integer, ByVal ForFirstPnt As Boolean) As Integer

        pnt = acadnet_GetPoint("Укажите точку на оси траншеи", "", False)

		If pnt Is Nothing Then
			Select_point_ForTrassa = 0
			Exit Function
		End If
		vertex = 0

		trs.AXE.Reset()

		Do While trs.AXE.MoveNext
			Dim p1 As piket = trs.AXE.GetCurrentSegment
			If p1 Is Nothing Then
				Exit Do
			End If
			If p1.InLine(pnt, Nothing, 0) Then
				If p1.base.PntEqual2D(pnt, 0, 0) Then
					' MoveNext here only tests whether a following segment exists; the function
					' returns right after.
					If trs.AXE.MoveNext Then
						IndexNext = vertex + 1
						If ForFirstPnt Then vertex += 1
					End If
				End If
				Select_point_ForTrassa = 0
				Exit Function
			End If
			vertex += 1
		Loop
		Select_point_ForTrassa = 1
	End Function
	''' <summary>
	''' Cuts the picked axis at a point. The part before the point becomes a new route in the same
	''' group, and the original axis keeps the rest.
	''' </summary>
	Public Function COMM_POS_RAZREZ() As Integer
		If Not GetActiveFile1() Then
			COMM_POS_RAZREZ = 0
			Exit Function
		End If
		
		Dim IDvertexErr As Integer = -1
		Dim IDvertexErr2 As Integer = -1
		Dim retCode As Integer = 0
		Dim pntErr As piket = Nothing
		
		Dim TRS As Trassa = COMM_POS_GET_PNT_ISAXIS(IDvertexErr, IDvertexErr2, pntErr, retCode)

		If Not TRS Is Nothing And IDvertexErr <> -1 Then
			Dim ent As Entity = acadnet_Primitive_GetByHandle(TRS.AXE.ID, Nothing, False)
			Dim IDGot As String = ""

			acadnet_GetPointsFromPolyline(TRS, IDvertexErr, IDvertexErr2, pntErr, IDGot, ent.ObjectId)
			acadnet_pos_add_trassa(IDGot, TRS.GrName)
			COMM_POS_SHOW()
		End If
		' 0 (including a cancelled pick) ends the PSM_POS_RAZREZ loop; -1 (a refused cut) repeats it.
		COMM_POS_RAZREZ = retCode
	End Function
	''' <summary>
	''' Moves the axis vertices up to segment v1 into a new polyline. Each vertex is prepended to
	''' the new polyline and removed from the front of the old entity, and the cut point is then
	''' inserted at vertex 0. For vertices V0 to V4 cut inside segment 1, the new polyline is pnt,
	''' V1, V0 and the old one is pnt, V2, V3, V4. When v2 is not -1, the point is added to the new
	''' polyline only.
	''' </summary>
	Public Sub acadnet_GetPointsFromPolyline(ByVal trs As Trassa, ByVal v1 As Integer, ByVal v2 As Integer, ByVal pnt As piket, ByRef New_PLH As String, ByVal old_plID As ObjectId)
		Dim pi As piket
		Dim n As Integer = 0
		Dim pluse_H As ObjectId

		trs.AXE.Reset()
		Dim pl As New Polyline
		While (trs.AXE.MoveNext)
			pi = trs.AXE.Current
			pl.AddVertexAt(0, New Point2d(pi.x, pi.y), 0, 0, 0)
			acadnet_primitive_RemoveVertexFromPolyLine(0, old_plID)
			If v1 = n Then
				pluse_H = acadnet_add_entity(pl, New_PLH, "")
				If v2 = -1 Then acadnet_primitive_InsertVertexToPolyLine(0, pnt, old_plID)
				acadnet_primitive_InsertVertexToPolyLine(0, pnt, pluse_H)
				Exit Sub
			End If
			n += 1
		End While
	End Sub
	''' <summary>
	''' Finds the first POS route whose axis contains the picked point, with vertex counted from 0
	''' within that route. It refuses a cut at the very start or at the far end with retCode -1, so
	''' the caller asks again. Cancelling sets retCode 0. A point off every axis returns Nothing and
	''' leaves retCode as the caller set it (0 from COMM_POS_RAZREZ), which ends the cutting loop.
	''' </summary>
	Public Function COMM_POS_GET_PNT_ISAXIS(ByRef vertex As Integer, ByRef v2 As Integer, ByRef pnt As piket, ByRef retCode As Integer) As Trassa
		pnt = acadnet_GetPoint("Укажите точку на оси траншеи", "", False)
		If pnt Is Nothing Then
			retCode = 0
			COMM_POS_GET_PNT_ISAXIS = Nothing
			Exit Function
		End If
		Dim BasePnt As Boolean = False
		Dim BasePntTrs As Trassa = Nothing
		Dim MyTrasses As Trasses = PrTrasses

		For Each tr As Trassa In PrTrasses
			If tr.TypeComm = "Решение ПОС" Then
				With tr
					.AXE.Reset()

					vertex = 0
					Do While tr.AXE.MoveNext
						Dim p1 As piket = tr.AXE.GetCurrentSegment
						If p1 Is Nothing Then
							Exit Do
						End If
						If p1.InLine(pnt, Nothing, 0) Then
							BasePntTrs = tr
							BasePnt = True
							If vertex = 0 And p1.PntEqual2D(pnt, 0, 0) Then
								psm_Msg_Box("В начале траншеи разрез невозможен", MsgBoxStyle.OkOnly, "ПС Профиль")
								retCode = -1
								COMM_POS_GET_PNT_ISAXIS = Nothing
								Exit Function
							End If
							If p1.base.PntEqual2D(pnt, 0, 0) And tr.AXE.Current.base.base Is Nothing Then
								psm_Msg_Box("В конце траншеи разрез невозможен", MsgBoxStyle.OkOnly, "ПС Профиль")
								retCode = -1
								COMM_POS_GET_PNT_ISAXIS = Nothing
								Exit Function
							End If
							' v2 records that the point is the segment's base vertex;
							' acadnet_GetPointsFromPolyline then does not insert it into the
							' remaining axis.
							If p1.base.PntEqual2D(pnt, 0, 0) Then
								v2 = vertex + 1
							End If
							' Exit For leaves the route loop with vertex and BasePntTrs still
							' holding the match.
							Exit For
						End If
						vertex += 1
					Loop
				End With
			End If
		Next

		If Not BasePnt Then
            psm_Msg_Box("Выбранная точка не принадлежит оси траншеи", MsgBoxStyle.OkOnly, "ПС Профиль")
			COMM_POS_GET_PNT_ISAXIS = Nothing
			Exit Function
		End If

		retCode = 0
		COMM_POS_GET_PNT_ISAXIS = BasePntTrs
		Exit Function
	End Function
	''' <summary>
	''' Routes must be reloaded before pavement, because COMM_POS_LOAD_POKR tallies pavement lengths
	''' over PrTrasses.
	''' </summary>
	Public Sub COMM_POS_INIT()
		Call psm_ac.psm_Cmd.psm_commads.COMM_RELOAD_PROJAXE(True, True, True)
		COMM_POS_LOAD_POKR()
	End Sub
    ''' <summary>
    ''' Builds a .pos file from RESOURCES\template.pos. The template is split at "&amp;" into a
    ''' prolog and a per-route block. For each POS route, the block's "key: value" lines are filled
    ''' in, the blocks are appended after the prolog, and the result is saved where the user
    ''' chooses. A template without "&amp;" makes ArrP(1) throw, which the Catch reports.
    ''' </summary>
    <CommandMethod("PSM_POS_IMPORT")>
    Public Sub COMM_POS_IMPORT()
        Try
            Dim prS As String = _sys_GetAppPathWork(True) & "\RESOURCES\template.pos"
            If Not File.Exists(prS) Then
                psm_Msg_Box("Не могу произвести импорт данных" & vbCrLf & _
                            "Файл " & prS & " не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            If PrTrasses.Count = 0 Then
                psm_Msg_Box("Трассы не загружены или их нет в проекте.", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim st As String = File.ReadAllText(prS)
            If st = "" Then Exit Sub
            Dim ArrP() As String = st.Split("&")
            Dim prolog As String = ArrP(0)
            Dim stTrasses As String = ArrP(1)
            Dim trasses As String = ""

            For Each tr As Trassa In PrTrasses
                If tr IsNot Nothing Then
                    If tr.TypeComm = "Решение ПОС" Then
                        ' Length is rounded to a whole number and width is W1 + W2 with two
                        ' decimals: 152.6 gives "153", and W1 0.6 with W2 0.75 gives "1.35".
                        ' Math.Round uses banker's rounding, so 152.5 gives "152".
                        Dim TR_LEN As String = Format(Math.Round(tr.Get_Len_Full), "#0")
                        Dim TR_Width As String = Format(tr.posData.Transhea.posW1 + tr.posData.Transhea.posW2, "##0.00")
                        Dim TR_Height As String = Format(tr.posData.Transhea.posHeight, "##0.00")

                        Dim ArrTr() As String = stTrasses.Split(vbLf)
                        Psm_pos_Set_param(ArrTr, "- name", tr.posData.posName)
                        Psm_pos_Set_param(ArrTr, "trench_length", TR_LEN)
                        Psm_pos_Set_param(ArrTr, "trench_depth", TR_Height)
                        Psm_pos_Set_param(ArrTr, "trench_width", TR_Width)
                        Psm_pos_Set_param(ArrTr, "ac_dissasembly_highway", Math.Round(tr.posData.Pokrytia1.Magistr))
                        ' The leading space in this key has no effect, because Psm_pos_Set_param
                        ' trims both sides before comparing.
                        Psm_pos_Set_param(ArrTr, " ac_dissasembly_intradistrict", Math.Round(tr.posData.Pokrytia1.vProezd))
                        Psm_pos_Set_param(ArrTr, "ac_dissasembly_sidewalk", Math.Round(tr.posData.Pokrytia1.Trotuar))
                        Psm_pos_Set_param(ArrTr, "ac_dissasembly_street", Math.Round(tr.posData.Pokrytia1.Gazon))
                        Psm_pos_Set_param(ArrTr, "ac_recovery_highway", Math.Round(tr.posData.Pokrytia2.Magistr))
                        Psm_pos_Set_param(ArrTr, " ac_recovery_intradistrict", Math.Round(tr.posData.Pokrytia2.vProezd))
                        Psm_pos_Set_param(ArrTr, "ac_recovery_sidewalk", Math.Round(tr.posData.Pokrytia2.Trotuar))
                        Psm_pos_Set_param(ArrTr, "ac_recovery_street", Math.Round(tr.posData.Pokrytia2.Gazon))
                        Dim st_trasses As String = ""
                        For i As Integer = 0 To ArrTr.Length - 1
                            st_trasses += ArrTr(i) & vbLf
                        Next
                        ' Drops the final line feed added by the join loop, so each block ends
                        ' without a trailing line feed.
                        st_trasses = Mid(st_trasses, 1, st_trasses.Length - 1)
                        trasses += st_trasses
                    End If
                End If
            Next

            Dim sf As New SaveFileDialog
            sf.InitialDirectory = _sys_GetAppPathWork(True) & "\PROJECTS"
            sf.Filter = "Файлы (*.POS)|*.pos"
            sf.ShowDialog()
            ' A cancelled dialog leaves FileName empty, and nothing is written.
            If sf.FileName <> "" Then
                File.WriteAllText(sf.FileName, prolog & trasses)
            End If

            sf.Dispose()
        Catch ex As System.Exception
            psm_Msg_Box("Ошибка 33" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

    End Sub
    ''' <summary>
    ''' Replaces the value of the first line whose text before the first colon matches Name, trimmed
    ''' and case-insensitively. The original key text and its indentation are kept: "  trench_depth:
    ''' 0" with "2.50" becomes "  trench_depth: 2.50". Lines without a colon are compared as a
    ''' whole, and later matches are left unchanged.
    ''' </summary>
    Sub Psm_pos_Set_param(ByRef prms() As String, ByVal Name As String, ByVal val As String)
        Try
            For i As Integer = 0 To prms.Length - 1
                Dim s1() As String = prms(i).Split(":")
                If s1(0).ToUpper.Trim = Name.ToUpper.Trim Then
                    prms(i) = s1(0) & ": " & val
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            psm_Msg_Box("excpt = " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub
	''' <summary>
	''' Fills the list with every route of the group, whatever its type, ordered by IndexToList.
	''' Each item is tagged with the route's POS data. A blank name is shown as "Имя" plus the
	''' item's position in the list, counted from 1.
	''' </summary>
	Public Sub COMM_POS_LOAD_UCHASTOK(ByRef _LU As ListView, GRName As String)
		Dim LIST As New ArrayList
		Dim tr As Trassa

		_LU.Items.Clear()

		If Not PrTrasses Is Nothing Then
			For Each tr In PrTrasses
				If GRName.ToUpper.Trim = tr.GrName.ToUpper.Trim Then
					LIST.Add(tr.posData)
				End If
			Next
		End If

		LIST.Sort(New SimpleComparer("IndexToList"))
		For i As Integer = 0 To LIST.Count - 1
			Dim fIndex = 2
			Dim Trs As Trassa = CType(LIST(i), pos_Data).MyTrass
            Dim NameU As String = Trs.posData.posName

            If NameU.Trim = "" Then NameU = "Имя " & (i + 1).ToString

			Dim lv As New ListViewItem(NameU, fIndex)

			lv.Tag = Trs.posData
			_LU.Items.Add(lv)
		Next
	End Sub
    ''' <summary>
    ''' Lists each group name once, using the exact name as the item key, and selects the first
    ''' item.
    ''' </summary>
    Shared Sub COMM_POS_LOAD_PROJECT(ByRef FrmPos As obmevel.Frm_POS_Piktes)
        Dim PrTrassess As Trasses = PrTrasses
        Dim tr As Trassa

        FrmPos.LG.Items.Clear()
        With PrTrassess
            For i As Integer = 0 To .Count - 1
                tr = .Item(i)
                If FrmPos.LG.Items.IndexOfKey(tr.GrName) = -1 Then
                    FrmPos.LG.Items.Add(tr.GrName, tr.GrName, 0)
                End If
                If (FrmPos.LG.Items.Count > 0) Then
                    FrmPos.LG.Items(0).Selected = True
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Registers a new axis in one of two ways. In line mode the picked entity must be a polyline,
    ''' and otherwise the user may switch to point mode. In point mode the first click starts the
    ''' chain, the second creates the polyline on layer POS_AXIS, and later clicks are appended at
    ''' index numP. For clicks P0, P1, P2 the polyline is created with P0, P1 and P2 is inserted at
    ''' index 2. A single click creates nothing, so nothing is registered.
    ''' </summary>
    Public Sub POS_ADD_AXIS(amode As modeAdd)
        If GetActiveFile1() Then
            PanelCommands.Commander.PSM_POS_INIT()
            Dim ent As Entity = Nothing
            Dim pl_pik As piket = Nothing
            Dim plhandle As String = ""

            Try
                If amode = modeAdd.Line Then
                    Dim isSelected As Boolean = acadnet_Primitive_GetUserEnt(plhandle, "Укажите ось сети", "Элемент не выбран", False, False)
                    ent = acadnet_Primitive_GetByHandle(plhandle, Nothing, False)
                    If Not isSelected Then
                        Exit Sub
                    End If

                    If Not TypeOf ent Is Polyline Then
                        If psm_Msg_Box("Выбранный элемент должен быть полилинией" & vbCrLf & _
                                       "Желаете указать ось по точкам?", MsgBoxStyle.YesNo, "ПС Профиль") = MsgBoxResult.Yes Then
                            POS_ADD_AXIS(modeAdd.point)
                            Exit Sub
                        End If
                        Exit Sub
                    End If
                ElseIf amode = modeAdd.point Then
                    Dim numP As Integer = 0

                    Do
                        Dim pl_pntt As piket = acadnet_GetPoint("Укажите точку", "", False)
                        If pl_pntt Is Nothing Then
                            Exit Do
                        End If
                        If pl_pik Is Nothing Then pl_pik = New piket(pl_pntt.x, pl_pntt.y, Nothing, Nothing, Nothing, Nothing, "", False) : pl_pik.Name = pl_pntt.Name
                        If numP > 0 Then
                            pl_pik.Add(pl_pntt)
                            If ent Is Nothing Then
                                plhandle = acadnet_add_polyLine2d(pl_pik, False, False, "", "POS_AXIS", 0, 1, 0, 0)
                                ent = acadnet_Primitive_GetByHandle(plhandle, Nothing, False)
                            Else
                                acadnet_primitive_InsertVertexToPolyLine(numP, pl_pntt, ent.ObjectId)
                            End If
                        End If
                        numP += 1
                    Loop
                End If
            Catch ex As System.Exception
            End Try

            ' Exceptions above are swallowed, and whatever axis exists by then is still registered
            ' and coloured 192.
            If Not ent Is Nothing Then

                acadnet_pos_add_trassa(plhandle, "", amode = modeAdd.point)
                acadnet_Primitive_SetColor(plhandle, 192, Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the axis into a new route of the POS type, takes its group from DefGrName or from the
    ''' dialog, and numbers it after the routes already in that group. It then writes the route's
    ''' Xdata and saves the axis ID.
    ''' </summary>
    Public Sub acadnet_pos_add_trassa(H As String, ByVal DefGrName As String, Optional ByVal drawnAxis As Boolean = False)
        Call psm_ac.psm_Cmd.psm_commads.COMM_STATISTIC_ADD(STAT_SET_PRAXE)

        Dim tr As New Trassa

        tr.AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(H, 0, 0, False, False, "", Nothing)
        tr.TypeComm = "Решение ПОС"

        Dim list1 = POS_List_Uchastok()
        Dim groupName As String
        If DefGrName = "" Then
            Dim F As New obmevel.Frm_pos_add_grupa(list1, LastSelectGrName)
            F.ShowDialog()
            ' Cancelling or giving a blank group deletes the axis the command drew (drawnAxis), so
            ' no unregistered axis is left; a picked axis stays.
            If Not F.POST Then
                If drawnAxis Then acadnet_Primitive_Delete(H)
                F.Dispose()
                Exit Sub
            End If
            groupName = F.GrName
            If groupName.Trim = "" Then
                If drawnAxis Then acadnet_Primitive_Delete(H)
                F.Dispose()
                Exit Sub
            End If
            F.Dispose()
        Else
            groupName = DefGrName
        End If
        LastSelectGrName = groupName

        tr.GrName = groupName
        ' A new route has no POS data yet; it is created here as the Xdata reader does.
        If tr.posData Is Nothing Then tr.posData = New pos_Data(tr)
        ' Numbering counts existing routes in the group, so the first route of a new group becomes
        ' "Участок 1" with IndexToList 0.
        Dim lastNUM_u As Integer = POS_Last_Num_UchastokByGrName(groupName)
        tr.posData.posName = "Участок " & (lastNUM_u + 1).ToString
        tr.posData.IndexToList = lastNUM_u

        acadnet_Trassa_SetXdata(tr, "", Nothing)

        psm_ac.psm_Cmd.psm_commads.COMM_XREC_SAVE_ID_AXE(tr)
    End Sub
    ''' <summary>
    ''' Stores the active document in the shared _WorkDoc and moves the user to model space. Returns
    ''' True whenever none of these calls throws; any exception shows the message and returns False.
    ''' </summary>
    Public Function GetActiveFile1() As Boolean
        Try
            psm_ac.psm_Cmd.psm_commads._WorkDoc = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument

            move_to_ModelSpace(psm_ac.psm_Cmd.psm_commads._WorkDoc, "Перейдите в пространство модели")
            Dim isReadOly As Boolean = psm_ac.psm_Cmd.psm_commads._WorkDoc.IsReadOnly
            GetActiveFile1 = True
        Catch ex As System.Exception
            psm_Msg_Box("Нет активного документа AutoCAD " & vbCrLf & _
                        "или приложение не соответствует текущей версии AutoCAD." & vbCrLf & _
                        "Обратитесь к разработчику." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            GetActiveFile1 = False
        End Try
    End Function

End Class

End Namespace
