' Interactive drawing commands that place casings, trenches, supports and border height marks
' along a network axis, and that link polylines to network records. Most commands prompt for
' points and map each point to an axis segment with IsMyCoordSigm, which returns -1 when the point
' is off the axis. They then draw polylines and record the results in shared psm_Vars collections
' and in XData. Point prompts leave a temporary marker, so each command calls
' COMM_DELETE_POINT_MARKER on its exit paths.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.milania.psm_function_class
Imports obmevel.psm_intf
Imports obmevel.psm_knl.psm_d_form_Global

Namespace psm_Cmd


Partial Public Class psm_commads


    ''' <summary>
    ''' Returns the supplied point, or one the user picks, only if it lies on a segment of trs;
    ''' otherwise returns Nothing. ind receives the segment index, or -1 when the point is off the
    ''' axis. AutoPOINT skips the prompt entirely.
    ''' </summary>
    Public Shared Function COMM_SELECT_POINT_TRASSA(ByVal trs As Trassa, ByRef ind As Integer, Optional ByVal AutoPOINT As piket = Nothing) As piket

        Dim resUserPoint As piket = Nothing

        If AutoPOINT IsNot Nothing Then
            resUserPoint = AutoPOINT
        Else
            resUserPoint = acadnet_GetPoint("Укажите точку на оси сети", "Точка не указана.", True)
        End If

        If resUserPoint IsNot Nothing Then
            Dim sigms As arrPikets = trs.GetSegments
            ' ind is written before validation, so callers must test the returned point, not only
            ' ind.
            ind = PanelCommands.Commander.IsMyCoordSigm(sigms, resUserPoint)
            If ind = -1 Then
                psm_Msg_Box("Ошибка 576: Указанная точка не лежит на оси " & vbCr &
                            "активной сети " & trs.SolutionName & "." & vbCrLf &
                            "Или вы указали на ось другой сети. " & vbCrLf &
                            "Выберите в списке нужную вам сеть", vbOKOnly)
                ' Clearing the point signals failure to the caller while ind stays -1.
                resUserPoint = Nothing
            End If

        End If

        COMM_DELETE_POINT_MARKER()

        Return resUserPoint

    End Function

    ''' <summary>
    ''' Selects LWPOLYLINE entities filtered by "_PSM_PR_FUTLARS" and passes each entity's handle to
    ''' acadnet_Futlar_SetToProfil. Exits quietly when nothing is selected.
    ''' </summary>
    Public Shared Sub COMM_LOAD_PLAN_FUTLARS()


        Dim SS As HostMgd.EditorInput.SelectionSet = acadnet_primitive_Select("_PSM_PR_FUTLARS", "LWPOLYLINE", "", Nothing)

        If SS Is Nothing Then Exit Sub

        Dim HObj As String
        Dim ID As ObjectId
        Dim Pik As piket = Nothing

        For i As Integer = 0 To SS.Count - 1
            ' Reset on every pass so a failed lookup cannot reuse the previous entity's handle.
            HObj = ""
            ID = SS.Item(i).ObjectId
            Pik = Nothing
            acadnet_Primitive_GetByID(ID, Nothing, HObj, Pik)
            acadnet_Futlar_SetToProfil(HObj)
        Next

    End Sub

    ''' <summary>
    ''' Asks for two points on the axis of trs and inserts a casing between them, or a trench when
    ''' asKotlovan is set. Casing mode repeats until a prompt is cancelled or a point misses the
    ''' axis. Trench mode runs once and returns the new polyline's handle in retHpl.
    ''' </summary>
    Public Shared Sub COMM_PLAN_INSERT_FUTLAR(ByVal trs As Trassa, ByVal asKotlovan As Boolean, Optional ByRef retHpl As String = "", Optional ByVal MsgPointErr As String = "Точка не указана.")

        If trs Is Nothing Then psm_Msg_Box("Ось сети не выбрана") : Exit Sub

        ' Default size offered in the input box: 1000 for a trench, 530 for a casing.
        Dim Value As Integer = IIf(asKotlovan, 1000, 530)
        Dim como_kot As String = IIf(asKotlovan, "котлован", "футляр")
        Dim como_diam As String = IIf(asKotlovan, "Ширина котлована", "Диаметр футляра")
        Dim msg As String = IIf(asKotlovan, "Укажите точку (x,y) размещения котлована", "Укажите точку (x,y) размещения футляра")

        Do
            '-----------------------------------------------------------------
            Dim resUserPoint1 As piket = acadnet_GetPoint(msg, MsgPointErr, True)
            If resUserPoint1 Is Nothing Then Exit Do
            Dim sigms As arrPikets = trs.GetSegments
            Dim nSygTrup1 As Integer = PanelCommands.Commander.IsMyCoordSigm(sigms, resUserPoint1)
            If nSygTrup1 = -1 Then
                psm_Msg_Box("Указанная точка не лежит на оси проектируемой сети.") : Exit Do
            End If
            '------------------------------------------------------------------
            Dim resUserPoint2 As piket = acadnet_GetPoint(msg, MsgPointErr, True)
            If resUserPoint2 Is Nothing Then Exit Do
            Dim nSygTrup2 As Integer = PanelCommands.Commander.IsMyCoordSigm(sigms, resUserPoint2)
            If nSygTrup2 = -1 Then
                psm_Msg_Box("Указанная точка не лежит на оси проектируемой сети.") : Exit Do
            End If
            '------------------------------------------------------------------
            Dim nSygTrup As Integer = nSygTrup1
            Dim InLineInsfutlar As Boolean = False
            If nSygTrup1 = nSygTrup2 Then
                InLineInsfutlar = True
            Else
                ' Points on different segments, for example either side of a vertex, are accepted
                ' only if one point lies on the other point's segment (tolerance 0).
                InLineInsfutlar = resUserPoint1.InLine(sigms(nSygTrup2),
                                                 sigms(nSygTrup2).base, 0) Or resUserPoint2.InLine(sigms(nSygTrup1),
                                                                                          sigms(nSygTrup1).base, 0)
                ' Segment used for the casing: segment 2 when point 1 lies on it, otherwise
                ' segment 1. It selects the pipe record trs.Trubs(nSygTrup).
                If resUserPoint1.InLine(sigms(nSygTrup2), sigms(nSygTrup2).base, 0) Then nSygTrup = nSygTrup2
                If InLineInsfutlar = False Then
                    psm_Msg_Box("Не могу разместить " & como_kot & " на двух участках трубы")
                End If
            End If
            '------------------------------------------------------------------
            If InLineInsfutlar Then
                '8888888888888888888888888888888888888888888888888888888888
                Dim strR As String = InputBox(como_diam, "ПС Профиль", Value)
                ' Non-numeric input inserts nothing, but casing mode still asks for the next pair
                ' of points.
                If psm_sys.IsNumeric(strR) Then

                    '5555555555555555555555555555555555555555555555555555
                    If CDbl(strR) <= 0 Then
                        ' Zero or negative input falls back to the current default, so -5 with
                        ' default 530 yields 530. Value then keeps the accepted size as the next
                        ' default.
                        strR = Value
                    End If
                    Value = CInt(strR)
                    '5555555555555555555555555555555555555555555555555555
                    Dim inOut As Integer = Math.Abs(CInt(strR))


                    If asKotlovan Then
                        ' The width is divided by 1000 for the parallel polyline, so 1000 becomes
                        ' 1.0.
                        retHpl = acadnet_add_polyline_parallel(resUserPoint1, resUserPoint2, inOut / 1000)
                    Else
                        ' The UDF setting is passed as a second size; when it is not positive, the
                        ' casing diameter is used instead.
                        Dim ud As Integer = psm_Vars.psmSettings.UDF
                        If ud <= 0 Then ud = inOut
                        acadnet_add_plan_futlar_ByPoints2(New ObjPoverh, resUserPoint1, resUserPoint2, inOut, ud, trs, trs.Trubs(nSygTrup))

                    End If

                End If
                '8888888888888888888888888888888888888888888888888888888888
            End If
            '------------------------------------------------------------------
            COMM_DELETE_POINT_MARKER()

            ' Trench mode ends after one insertion attempt; casing mode loops for another pair.
            If asKotlovan Then Exit Do
        Loop
        COMM_DELETE_POINT_MARKER()

    End Sub

    ''' <summary>
    ''' Places supports from one picked point. With opDist = 0, a single support goes at the point.
    ''' Otherwise opCountCreate supports are placed, each opDist/1000 further along the route,
    ''' starting one step past the point. Returns True when the picked point lies on the axis.
    ''' </summary>
    Public Shared Function COMM_ADD_OPORA(ByVal Trs As Trassa, ByVal pov As ObjPoverh) As Boolean
        '-----------------------------------------------------------------
        Dim resPoint1 As piket = acadnet_GetPoint("Укажите точку (x,y) размещения опоры", "Точка не указана.", True)
        If resPoint1 Is Nothing Then COMM_DELETE_POINT_MARKER() : Return False
        '------------------------------------------------------------------
        Dim SIGMS As arrPikets = Trs.GetSegments
        ' Guarantees at least one support in stepped mode.
        If pov.opCountCreate <= 0 Then pov.opCountCreate = 1

        Dim nSygTrup As Integer = PanelCommands.Commander.IsMyCoordSigm(SIGMS, resPoint1)
        Dim curOpN As Integer = pov.opStartNum
        Dim deltnum As Integer = 1
        ' With opStartNum = -1 the number never advances, so every support gets the same -1 value.
        If pov.opStartNum = -1 Then deltnum = 0

        If nSygTrup = -1 Then
            psm_Msg_Box("Указанная точка не лежит на оси сети.")
        Else
            '™™™™™™™™™™™™™™™™™™™™™™™™™™™™™™™™
            If pov.opDist <> 0 Then
                For i As Integer = 0 To pov.opCountCreate - 1
                    Dim dist_METR As Double = pov.opDist / 1000 ' расстояние между опорами в метрах
                    ' Each step re-measures the current point's length along the route. For
                    ' example, opDist 6000 and count 3 give supports at L+6, L+12 and L+18.
                    Dim curl As Double = Trs.Get_Len_ByPlanPnt(resPoint1,
                                                                     False)
                    '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
                    curl += dist_METR
                    ' Nothing means the length runs past the route, and placement stops there.
                    resPoint1 = Trs.Get_PlanPnt_by_Len(curl)
                    '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
                    If resPoint1 Is Nothing Then Exit For

                    nSygTrup = PanelCommands.Commander.IsMyCoordSigm(SIGMS, resPoint1)

                    ' A stepped point that falls off every segment is skipped, but the numbering
                    ' still advances.
                    If nSygTrup <> -1 Then
                        ' A copy per support, so each entry added to Poverhs is a separate object.
                        acad_add_plan_opora(pov.Copy, resPoint1, nSygTrup, SIGMS, curOpN, False)
                    End If

                    curOpN += deltnum


                Next

            Else
                acad_add_plan_opora(pov.Copy, resPoint1, nSygTrup, SIGMS, curOpN, True)

            End If
            '™™™™™™™™™™™™™™™™™™™™™™™™™™™™™™™™

            COMM_DELETE_POINT_MARKER()
            Return True
        End If

        COMM_DELETE_POINT_MARKER()
        Return False
    End Function

    ''' <summary>
    ''' Draws a rectangle opL by opH centred on p1, rotates it to the direction from p1 to the
    ''' segment base, labels it, writes XData and adds pov to psm_Vars.Poverhs. Any exception
    ''' returns False; the message is shown only when outMsg is set.
    ''' </summary>
    Public Shared Function acad_add_plan_opora(ByVal pov As ObjPoverh, ByVal p1 As piket, ByVal ind As Integer, ByVal sigms As arrPikets, ByVal opNumer As Integer, ByVal outMsg As Boolean) As Boolean
        Try
            Dim Ang As Double = COMM_ATN2(p1, sigms(ind).base)
            '===================================
            Dim opSize As New piket(pov.opL / 2000, pov.opH / 2000)
            ' Corners run lower-left, upper-left, upper-right, lower-right around p1, forming a
            ' closed outline.
            Dim opBase As New piket(p1.x - opSize.x, p1.y - opSize.y)
            opBase.Add(New piket(p1.x - opSize.x, p1.y + opSize.y))
            opBase.Add(New piket(p1.x + opSize.x, p1.y + opSize.y))
            opBase.Add(New piket(p1.x + opSize.x, p1.y - opSize.y))
            '===================================

            Dim newID As String = acadnet_add_polyLine2d(opBase, True, False,
                                                        "", "_PSM_OBJECTS_POVERH_OPORA", 0, 1.0, 0.0, 0.0)

            acadnet_Primitive_GetByHandle(newID, Nothing, False)

            acadnet_primitive_SetLineWeight(newID, LineWeight.ByLayer)
            ' The angle is converted from radians to degrees, and p1 is the pivot, so the centre
            ' stays put.
            acadnet_Primitive_Rotate(newID, Ang * 180 / Math.PI, p1)


            Dim sts As String = "оп"
            ' For -1 only the prefix is dropped; the number text is still appended.
            If opNumer = -1 Then sts = ""
            pov.opNum = sts & opNumer.ToString

            ' The drawn outline and its new handle become the support's geometry record.
            pov.AXE = opBase
            pov.AXE.ID = newID
            acadnet_Poverh_SetXData(pov)
            psm_Vars.Poverhs.Add(pov)


            Return True
        Catch ex As Exception

            If outMsg Then psm_Msg_Box("Невозможно вставить опору с указанными параметрами")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Prompts for an entity, requires a 2D polyline and returns the Trassa in psm_Vars.PrTrasses
    ''' whose axis handle matches. Returns Nothing on cancel, wrong type or no match.
    ''' </summary>
    Public Shared Function COMM_GET_AXE_TRASSA(Optional ByVal ms As String = "Укажите ось сети (полилинию)") As Trassa
        Dim Handl As String = ""
        Dim mser As String = "Объект не указан"

        If Not acadnet_Primitive_GetUserEnt(Handl, ms, mser, False, False) Then Return Nothing
        If Not acad_Primitive_Is2dPoly(acadnet_Primitive_GetByHandle(Handl, Nothing, False), "Указанный примитив не является 2d-полилинией") Then Return Nothing

        acadnet_Primitive_GetByHandle(Handl, Nothing, False)

        acadnet_Primitive_GetIDByHandle(Handl)

        '-------------------------------------
        For Each TR As Trassa In psm_Vars.PrTrasses
            ' Matching is by handle string only.
            If Handl = TR.AXE.ID Then Return TR
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Attaches a picked 2D polyline to the active network as its POS axis. It rejects polylines
    ''' already registered, loads the coordinates into a new posTrassa and moves the polyline to the
    ''' layer of the active axis. It then writes the POS XData and rewrites the active network's
    ''' XData. Requires psm_Vars.ActiveTrassa to be set.
    ''' </summary>
    Public Shared Function COMM_ADD_POS_TRASSA() As Boolean
        Dim Handl As String = ""
        Dim ms As String = "Укажите ось сети для ПОС (полилинию)"
        Dim mser As String = "Объект не указан"

        If Not acadnet_Primitive_GetUserEnt(Handl, ms, mser, False, False) Then Return False
        If Not acad_Primitive_Is2dPoly(acadnet_Primitive_GetByHandle(Handl, Nothing, False), "Указанный примитив не является 2d-полилинией") Then Return False

        acadnet_Primitive_GetByHandle(Handl, Nothing, False)

        Dim IDD As Integer
        ' IDD receives the existing object's id, but here the check only decides rejection.
        If acadnet_Primitive_IsAnyObjAsPolyLine(acadnet_Primitive_GetIDByHandle(Handl), IDD) Then
            psm_Msg_Box("Примитив уже добавлен в базу данных Профиль")
            Return False
        End If

        '-------------------------------------

        ' Загрузить примитив полилиния в трассу
        Dim NewSS As New obmevel.psm_knl.psm_pos.posTrassa
        Dim HObj As String = Handl
        Dim DLEN As Integer

        With NewSS
            .AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(HObj, 0.01, DLEN, False, False, "", Nothing)
            ' A failed coordinate load aborts before anything is attached to the active network.
            If .AXE Is Nothing Then Return False
        End With


        Dim ent As Entity = acadnet_Primitive_GetByHandle(psm_Vars.ActiveTrassa.AXE.ID, Nothing, False)
        If ent Is Nothing Then Return False

        acadnet_primitive_SetLayer(Handl, ent.Layer)

        acad_TrassaPOS_SetXdata(NewSS)

        ' Both the loaded object and its handle are stored on the network before its XData is
        ' rewritten, so the saved data includes the link.
        psm_Vars.ActiveTrassa.posTrs = NewSS
        psm_Vars.ActiveTrassa.posID = Handl
        acadnet_Trassa_SetXdata(psm_Vars.ActiveTrassa, "", Nothing)

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds a posTrassa from an existing handle without prompts. Returns Nothing when the
    ''' entity is missing or its coordinates fail to load.
    ''' </summary>
    Public Shared Function COMM_LOAD_POS_TRASSA(ByVal HObj As String) As obmevel.psm_knl.psm_pos.posTrassa
        Dim NewSS As New obmevel.psm_knl.psm_pos.posTrassa
        If acadnet_Primitive_GetByHandle(HObj, Nothing, False) Is Nothing Then Return Nothing
        Dim DLEN As Integer

        With NewSS
            .AXE = acadnet_Primitive_Load_CoordPolyLine2D_FOR_TRASSA(HObj, 0.01, DLEN, False, False, "", Nothing)

            If .AXE Is Nothing Then Return Nothing

        End With
        Return NewSS

    End Function

    ''' <summary>
    ''' Deletes the drawing entity of every item in psm_Vars.ExComms; the collection itself is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub COMM_DELETE_ALL_PERES()
        With psm_Vars.ExComms
            For i As Integer = 0 To .Count - 1
                acadnet_Primitive_Delete(.Item(i).AXE.ID)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds a continuous border strip. Each pass, the user picks one height mark or facet and
    ''' then a position. Two marks are added at that end: one at the picked height minus 0.02, and
    ''' one 0.20 higher, offset 0.03 sideways. Triangles then join them to the previous end. Later
    ''' passes reuse the previous position and end marks, so the strip stays connected. Every pick
    ''' must keep the first pick's mark type. Cancelling asks whether to finish; answering No
    ''' restarts from scratch.
    ''' </summary>
    Public Shared Sub COMM_ADD_TREANG_FOR_BORDER()
cickStart:
        ' Sideways offset of the upper marks, 0.03 drawing units.
        Dim deltaOtm As Double = 3 / 100
        Dim MillType As Boolean = False
        Dim firstPick As Boolean = True
        Dim TMMD As Boolean = False

        Dim arrTrian As arrPikets
        Dim sup_piket As piket = Nothing
        Dim piket_border(3) As piket

        Dim p3 As piket = Nothing
        Dim my_sup_piket As piket = Nothing
        Dim garunt As Boolean = False


cick23:
        Do
            Dim prPoints As New arrPikets
            Dim CanRet As Boolean = False
            ' Repeats until exactly one mark or facet has been collected.
            Do While prPoints.Count < 1
                acad_primitive_getPiket_OR_Gran(prPoints, MillType, CanRet, garunt, True, False)

                If CanRet Then
                    Select Case psm_Msg_Box("Завершить выполнение команды?", vbYesNo)
                        ' Jumping to cickStart resets every local, so the next pick is treated as
                        ' a first pick again.
                        Case vbNo : GoTo cickStart
                    End Select

                    Exit Sub
                End If
                If firstPick = False Then
                    If MillType <> TMMD Then
                        psm_Msg_Box("Вы указали на отметку не того типа.")
                        ' Jumping to cick23 restarts the pass with an empty prPoints.
                        GoTo cick23
                    End If
                End If

            Loop

            TMMD = MillType


            ' Only the first pass asks for a start position; later passes start from the previous
            ' end position.
            If firstPick Then
                p3 = GetPositionForPiket()
                If p3 Is Nothing Then COMM_DELETE_POINT_MARKER() : Exit Sub
            Else
                p3 = my_sup_piket
            End If


            Dim P As piket = GetPositionForPiket()
            If P Is Nothing Then COMM_DELETE_POINT_MARKER() : Exit Sub

            my_sup_piket = New piket(P.x, P.y)
            Dim d1 = prPoints(0).H1.H
            Dim d2 = prPoints(0).H1.H - 2 / 100
            Dim d3 = d2 + 20 / 100

            ' The sign selects which side of the line p3→P the offset goes to; it is used as +1 or
            ' -1 of a right angle.
            Dim pntstatus As Integer = -PntStatus1(p3, P, prPoints(0))

            Dim ang As Double = Math.Atan2(P.y - p3.y, P.x - p3.x)
            ' Example: ang 0 and pntstatus 1 put piket3_2 at (p3.x, p3.y + 0.03).
            Dim piket3_2 As New piket(p3.x + deltaOtm * Math.Cos(ang + pntstatus * Math.PI / 2), p3.y + deltaOtm * Math.Sin(ang + pntstatus * Math.PI / 2))
            Dim sup_piket3_2 As New piket(P.x + deltaOtm * Math.Cos(ang + pntstatus * Math.PI / 2), P.y + deltaOtm * Math.Sin(ang + pntstatus * Math.PI / 2))
            ' A1 and A2 are the two opposite perpendiculars in degrees, used as label angles for
            ' the lower and upper marks.
            Dim A1 = (ang - pntstatus * Math.PI / 2) * 180 / Math.PI
            Dim A2 = (ang + pntstatus * Math.PI / 2) * 180 / Math.PI

            ' Marks go into the collection matching the picked mark type.
            arrTrian = IIf(MillType, psm_Vars.RedPiketsAll, psm_Vars.mggtPiketsAll)

            If firstPick Then
                COMM_PIKET_ADD_MODEL(arrTrian, p3, d2, HErrVAl, MillType, A1, True, piket_border(0), "_PSM_PIKET_BORD")
                COMM_PIKET_ADD_MODEL(arrTrian, piket3_2, d3, HErrVAl, MillType, A2, True, piket_border(1), "_PSM_PIKET_BORD")
            Else

                ' Copies of the previous end marks become this pass's start marks, so neighbouring
                ' segments share an edge.
                piket_border(0) = piket_border(2).Copy(True)
                piket_border(1) = piket_border(3).Copy(True)

            End If


            COMM_PIKET_ADD_MODEL(arrTrian, P, d2, HErrVAl, MillType, A1, True, piket_border(2), "_PSM_PIKET_BORD")
            COMM_PIKET_ADD_MODEL(arrTrian, sup_piket3_2, d3, HErrVAl, MillType, A2, True, piket_border(3), "_PSM_PIKET_BORD")
            ' Connects the picked mark to the lower border edge of this pass.
            COMM_ADD_TREANG_AUTO(prPoints(0), piket_border(0), piket_border(2), MillType, True, 252, LineWeight.ByLayer)
            ' From the second pass on, this also fills the gap between the previous and current
            ' picked marks.
            If Not sup_piket Is Nothing Then
                COMM_ADD_TREANG_AUTO(sup_piket, prPoints(0), piket_border(0), MillType, True, 252, LineWeight.ByLayer)
            End If

            ' These two triangles fill the quadrilateral formed by the four border marks.
            COMM_ADD_TREANG_AUTO(piket_border(0), piket_border(1), piket_border(2), MillType, True, 254, LineWeight.ByLayer)
            COMM_ADD_TREANG_AUTO(piket_border(1), piket_border(2), piket_border(3), MillType, True, 254, LineWeight.ByLayer)

            firstPick = False
            ' Kept as a copy for the connecting triangle in the next pass.
            sup_piket = prPoints(0).Copy(True)


            COMM_DELETE_POINT_MARKER()

        Loop

    End Sub


    ''' <summary>
    ''' Prompts for a 2D position, places a point marker there and returns it, or returns Nothing if
    ''' the prompt fails. Callers remove the marker with COMM_DELETE_POINT_MARKER.
    ''' </summary>
    Public Shared Function GetPositionForPiket() As piket
        Dim st As piket = Nothing
        If Not ObjAcCmd.COMM_PIKET_SET_POINT2D_TO_PIKET("Укажите точку размещения отметки", st) Then Return Nothing
        Call ObjAcCmd.COMM_CREATE_POINT_MARKER(st)
        Return st
    End Function


End Class

End Namespace
