' Places numbering and callout annotations for the active route (psm_Global.psm_Vars.ActiveTrassa)
' in the current drawing, choosing one of three paths by route kind. For block cable-sewer routes
' it writes numbered text beside pipe wells and stores each text's name back on the pipe axes
' before saving the project record. For GNB routes it asks for two leader directions and a stretch
' of the polyline axis, then places pairs of multileaders with top and bottom elevations at a
' fixed step, ending with a final "Б" pair. For other listed network types it walks the axis
' polyline vertices and places either multileaders or inserted callout blocks that are moved onto
' each vertex.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Windows.Forms
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports milevo
Imports milevo.psm_ac_common
Imports psm_ac.psm_ac_function
Imports psm_ac.PanelCommands
Imports psm_ac.psm_Cmd.psm_LoadPFtrassa
Imports hostmgd = Autodesk.AutoCAD
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports obmevel.psm_knl.psm_User

Namespace psm_Cmd
Partial Public Class psm_commads
    ''' <summary>
    ''' Exits silently when there is no active route or it has no axis, and exits with a warning
    ''' while the network type is still the "(не установлен)" placeholder.
    ''' </summary>
    Public Shared Sub COMM_ADD_VINOSKA()
        If (psm_Global.psm_Vars.ActiveTrassa Is Nothing) Then Exit Sub
        If psm_Global.psm_Vars.ActiveTrassa.TypeComm = "(не установлен)" Then
            psm_Msg_Box("Тип сети не указан! " & vbCrLf & "Укажите тип проектируемой сети.", vbOKOnly, "ПС Профиль")
            Exit Sub
        End If

        If psm_Global.psm_Vars.ActiveTrassa.AXE Is Nothing Then Exit Sub
        ' Block cable-sewer routes are numbered with plain text next to the wells instead of
        ' leaders.
        If psm_Global.psm_Vars.ActiveTrassa.isBlockKabKanaliz Then

            Dim nP As Integer = 1
            Dim Res As String = InputBox("Начать с номера", "ПС Профиль. Ввод номера точки", nP.ToString)
            ' Non-numeric input, including a cancelled dialog, ends the command before anything is
            ' drawn.
            If Not psm_sys.IsNumeric(Res) Then Exit Sub

            nP = CInt(Res)
            Dim CommS As Communics = psm_Global.psm_Vars.ActiveTrassa.Trubs
            ' Each pipe with LColVis gets a label at its left well, offset by (2,2) from
            ' AXE.PlanSegment, so with Suff "K", start 5 and three visible left wells the labels
            ' read K5, K6, K7.
            For i = 0 To CommS.Count - 1
                If CommS(i).LColVis Then
                    Dim Suff As String = psm_Global.psm_Vars.ActiveTrassa.Suff & nP.ToString
                    Dim Selp As piket = CommS(i).AXE.PlanSegment

                    Selp = New piket(Selp.x + 2, Selp.y + 2, Nothing)
                    Dim TextId As ObjectId = acadnet_add_text(Selp, Suff, 1, 0, "_PSM_C_NUM", TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom)
                    Try
                        Dim newName As String = ""
                        ' The created text's name is read back by its id and becomes the axis name
                        ' and xdata, tying the label to the well; an exception skips the
                        ' increment, so the next label reuses the number.
                        acadnet_Primitive_GetByID(TextId, Nothing, newName)
                        CommS(i).AXE.Name = newName
                        acad_Colodec_SetXdata(newName)
                        nP += 1
                    Catch ex As Exception
                    End Try
                End If
                ' Only the last pipe's right well is labelled, using AXE.PlanSegment.base; nP is
                ' not advanced because no later label follows.
                If (i = CommS.Count - 1) And CommS(i).RColVis Then
                    Dim Suff As String = psm_Global.psm_Vars.ActiveTrassa.Suff & nP.ToString
                    Dim Selp As piket = CommS(i).AXE.PlanSegment.base
                    Selp = New piket(Selp.x + 2, Selp.y + 2, Nothing)
                    Dim TextId As ObjectId = acadnet_add_text(Selp, Suff, 1, 0, "_PSM_C_NUM", TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom)
                    Try
                        Dim newName As String = ""
                        acadnet_Primitive_GetByID(TextId, Nothing, newName)
                        CommS(i).AXE.base.Name = newName
                        acad_Colodec_SetXdata(newName)
                    Catch ex As Exception
                    End Try
                End If
            Next
            ' Saved once after the loop, so every name assigned above goes into the project record
            ' together.
            acadnet_Project_XRec_Save(psm_Global.psm_Vars.ActiveTrassa, False, False)
            CommS = Nothing
        Else

            ' The non-block paths need the axis entity found by its handle; without it nothing is
            ' placed.
            Dim W_R As Entity = acadnet_Primitive_GetByHandle(psm_Global.psm_Vars.ActiveTrassa.AXE.ID)
            If W_R Is Nothing Then Exit Sub

            Dim Axe_ = psm_Global.psm_Vars.ActiveTrassa.AXE
            Dim isGaz As Boolean = psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Газопровод"
            Dim isGNB As Boolean = psm_Global.psm_Vars.ActiveTrassa.IsGNB

            ' Only these network types are annotated; any other type reaches the final Else.
            If (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" _
            Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ" _
            Or psm_Global.psm_Vars.ActiveTrassa.IsSamotek _
            Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Водопровод" _
            Or isGaz _
            Or isGNB _
            Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация") Then

                Dim Nugl As Integer = 0
                Dim nP As Integer = 1
                Dim res As String = ""
                ' Gas takes dobavkaLEN without asking, water and pressure sewer ask for a starting
                ' length defaulting to dobavkaLEN, other types ask for a start number, and GNB
                ' asks for nothing.
                If isGaz Then
                    res = psm_Global.psm_Vars.ActiveTrassa.dobavkaLEN

                ElseIf psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация" Then
                    res = InputBox("Начальная длина профиля в метрах", "ПС Профиль", psm_Global.psm_Vars.ActiveTrassa.dobavkaLEN)
                Else
                    If Not isGNB Then res = InputBox("Начать с номера", "ПС Профиль. Ввод номера точки", nP.ToString)
                End If

                ' The same input sets both the start number and dobavkaLEN, so it must be numeric;
                ' CInt rounds fractional input, so 12.6 gives nP 13.
                If isGNB = False Then
                    If Not psm_sys.IsNumeric(res) Then Exit Sub
                    nP = CInt(res)
                    psm_Global.psm_Vars.ActiveTrassa.dobavkaLEN = CDbl(res)
                End If

                'вставляем блоки выносок.
                Dim blok_vinoska As String = IIf((psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ"), "выноска", "выноска вода")
                ' Top, bottom and text layers carry the solution name, keeping annotations of
                ' different solutions on separate layers.
                Dim layerN As String = "_PSM_PLAN_VINOSKA_TRASSA_NIZ_" & psm_Global.psm_Vars.ActiveTrassa.SolutionName
                Dim layerV As String = "_PSM_PLAN_VINOSKA_TRASSA_VERH_" & psm_Global.psm_Vars.ActiveTrassa.SolutionName
                Dim layer_txt As String = "_PSM_PLAN_VINOSKA_TRASSA_" & psm_Global.psm_Vars.ActiveTrassa.SolutionName

                If isGNB Then
                    ' The main form is hidden while the user picks points in the drawing and shown
                    ' again at the end.
                    If Not Fmain_ Is Nothing Then
                        Fmain_.visible = False
                    End If
                    Dim p1_v, p2_v As piket
                    ' Repeats until the two points differ in plan, so the direction angle from
                    ' COMM_ATN2 is defined.
                    Do
                        p1_v = acadnet_GetPoint("Укажите точку начала размещения выносок для отметок верха")
                        p2_v = acadnet_GetPoint("Укажите точку направления размещения выносок для отметок верха")
                    Loop Until p1_v.PntEqual2D(p2_v) = False
                    Dim p1_n, p2_n As piket
                    Do
                        p1_n = acadnet_GetPoint("Укажите точку начала размещения выносок для отметок низа")
                        p2_n = acadnet_GetPoint("Укажите точку направления размещения выносок для отметок низа")
                    Loop Until p1_n.PntEqual2D(p2_n) = False

                    Dim Ang_vr = COMM_ATN2(p1_v, p2_v)
                    Dim Ang_nz = COMM_ATN2(p1_n, p2_n)

                    ' Abs keeps the step pointing along the picked direction even when a negative
                    ' distance is returned.
                    Dim sh As Double = Math.Abs(Commander.acadnet_getDistance("Шаг между полочками выносок"))
                    Dim p1_vr_next As piket = p1_v
                    Dim p1_nz_next As piket = p1_n

                    ' Per-pair offsets of the shelf origins, so with a step of 5 and an angle of 0
                    ' each next top leader lands 5 units further along X.
                    Dim xsh_v As Double = sh * Math.Cos(Ang_vr)
                    Dim ysh_v As Double = sh * Math.Sin(Ang_vr)
                    Dim xsh_n As Double = sh * Math.Cos(Ang_nz)
                    Dim ysh_n As Double = sh * Math.Sin(Ang_nz)

                    Dim Doc_ As hostmgd.ApplicationServices.Document = acadnet_document_Get()
                    If Doc_ IsNot Nothing Then

                        Dim DB_ As Database = Doc_.Database
                        Dim axeGNB As Entity = acadnet_Primitive_GetByHandle(psm_Global.psm_Vars.ActiveTrassa.AXE.ID, DB_)

                        Dim startP As piket
                        Dim endP As piket
                        Dim StartDist As Double
                        Dim EndDist As Double
                        ' GetDistAtPoint throws when the point is not on the axis polyline; the
                        ' catch shows a message, removes the marker and asks again, so the loop
                        ' ends only with a point on the axis.
                        Do
                            startP = acadnet_GetPoint("Укажите первую точку на оси трассы", , True)
                            StartDist = 0
                            Try
                                StartDist = DirectCast(axeGNB, Polyline).GetDistAtPoint(New Geometry.Point3d(startP.x, startP.y, 0))
                            Catch ex As Exception
                                MsgBox("Первая точка не лежит на оси сети")
                                COMM_DELETE_POINT_MARKER()
                                Continue Do
                            End Try
                            Exit Do
                        Loop

                        Do
                            endP = acadnet_GetPoint("Укажите вторую точку на оси трассы",, True)
                            EndDist = 0
                            Try
                                EndDist = DirectCast(axeGNB, Polyline).GetDistAtPoint(New Geometry.Point3d(endP.x, endP.y, 0))
                            Catch ex As Exception
                                MsgBox("Вторая точка не лежит на оси сети")
                                COMM_DELETE_POINT_MARKER()
                                Continue Do
                            End Try
                            Exit Do
                        Loop

                        ' Swaps the two distances so the walk below always runs from the smaller
                        ' to the larger; the start is recomputed from endP.
                        If EndDist < StartDist Then
                            EndDist = StartDist
                            StartDist = DirectCast(axeGNB, Polyline).GetDistAtPoint(New Geometry.Point3d(endP.x, endP.y, 0))
                        End If

                        Dim i_dist As Double = StartDist
                        ' The start distance, scaled by ms.x, is checked against each pipe's AXE.x
                        ' to AXE.base.x range; if no pipe covers it, the walk starts from the
                        ' first pipe's AXE.x.
                        Dim xPik As Double = i_dist * psm_Global.psm_Vars.ActiveTrassa.ms.x
                        Dim iskal As Boolean = False

                        For Each _Comm As Communic In psm_Global.psm_Vars.ActiveTrassa.Trubs
                            If xPik >= _Comm.AXE.x And xPik <= _Comm.AXE.base.x Then
                                iskal = True
                                Exit For
                            End If
                        Next
                        If iskal = False Then i_dist = psm_Global.psm_Vars.ActiveTrassa.Trubs(0).AXE.x

                        Dim N_vin As Integer = 0
                        ' At each step the first pipe covering the distance gives the axis height,
                        ' and two leaders are placed at that axis point: top = H + project radius
                        ' and bottom = H − radius, so H 100.00 with radius 0.5 gives 100.50 and
                        ' 99.50.
                        While i_dist < EndDist
                            Dim pGR As Point3d = DirectCast(axeGNB, Polyline).GetPointAtDist(i_dist)
                            Dim xPik_0 As Double = i_dist
                            For Each _Comm As Communic In psm_Global.psm_Vars.ActiveTrassa.Trubs
                                If xPik_0 >= _Comm.AXE.x And xPik_0 <= _Comm.AXE.base.x Then
                                    Dim CmPk As piket = _Comm.AXE.pGetCurrentH(xPik_0)

                                    ' Without a height no leaders are placed for this distance,
                                    ' but the distance still advances by the step below.
                                    If CmPk Is Nothing Then Exit For
                                    Dim ProR As Double = _Comm.GetProjectRadius()
                                    Dim pikCr As New piket(pGR.X, pGR.Y, Nothing)
                                    Dim VhodV As New descrH(CmPk.H1.H + ProR, "в.скв.")
                                    Dim VhodN As New descrH(CmPk.H1.H - ProR, "н.скв.")
                                    ' The first placed pair is labelled "А" and later pairs 1, 2,
                                    ' 3…, because N_vin rises only when a pair is placed.
                                    Dim key1FormatList As String = functions.FORMAT_GNB_POINT(IIf(N_vin = 0, "А", N_vin.ToString), VhodV)
                                    Dim key2FormatList As String = functions.FORMAT_GNB_POINT(IIf(N_vin = 0, "А", N_vin.ToString), VhodN)
                                    N_vin += 1

                                    Dim entName As String = ""
                                    Dim mleadObj As MLeader = Nothing
                                    Dim msPnt As New Point3d(pikCr.x, pikCr.y, 0)
                                    Dim xP As New Point3d(p1_vr_next.x, p1_vr_next.y, 0)
                                    Dim xP_n As New Point3d(p1_nz_next.x, p1_nz_next.y, 0)

                                    ' The same MLeader variable and entity name are reused for
                                    ' both leaders; each is put on its layer right after it is
                                    ' added, before the next call overwrites them.
                                    acad_Func.acadnet_add_MLeader(key1FormatList, msPnt, xP, mleadObj, DB_, "psm_500")
                                    acadnet_add_entity(mleadObj, entName)
                                    acadnet_primitive_SetLayer(entName, layerV)

                                    acad_Func.acadnet_add_MLeader(key2FormatList, msPnt, xP_n, mleadObj, DB_, "psm_500")
                                    acadnet_add_entity(mleadObj, entName)
                                    acadnet_primitive_SetLayer(entName, layerN)

                                    ' Shelf origins advance only after a pair is placed, so
                                    ' skipped distances leave no gaps between shelves.
                                    p1_vr_next.x = p1_vr_next.x + xsh_v
                                    p1_vr_next.y = p1_vr_next.y + ysh_v
                                    p1_nz_next.x = p1_nz_next.x + xsh_n
                                    p1_nz_next.y = p1_nz_next.y + ysh_n

                                    Exit For
                                End If
                            Next
                            i_dist += psm_Global.psm_Vars.psmSettings.Oforml_GNB_STEP
                        End While
                        ' The closing "Б" pair sits at the last pipe's base.x; any exception here
                        ' is swallowed, so the command still finishes without it.
                        Dim VntReg As Communic = psm_Global.psm_Vars.ActiveTrassa.Trubs(psm_Global.psm_Vars.ActiveTrassa.Trubs.Count - 1)
                        Dim EndP_X As Double = VntReg.AXE.base.x
                        Dim CmPk_e As piket = VntReg.AXE.pGetCurrentH(EndP_X)

                        Try
                            Dim pGR As Point3d = DirectCast(axeGNB, Polyline).GetPointAtDist(EndP_X)
                            If CmPk_e IsNot Nothing Then

                                Dim ProR As Double = VntReg.GetProjectRadius()
                                Dim pikCr As New piket(pGR.X, pGR.Y, Nothing)
                                Dim VhodV As New descrH(CmPk_e.H1.H + ProR, "в.скв.")
                                Dim VhodN As New descrH(CmPk_e.H1.H - ProR, "н.скв.")
                                Dim key1FormatList As String = functions.FORMAT_GNB_POINT("Б", VhodV)
                                Dim key2FormatList As String = functions.FORMAT_GNB_POINT("Б", VhodN)
                                N_vin += 1

                                Dim entName As String = ""
                                Dim mleadObj As MLeader = Nothing
                                Dim msPnt As New Point3d(pikCr.x, pikCr.y, 0)
                                Dim xP As New Point3d(p1_vr_next.x, p1_vr_next.y, 0)
                                Dim xP_n As New Point3d(p1_nz_next.x, p1_nz_next.y, 0)

                                acad_Func.acadnet_add_MLeader(key1FormatList, msPnt, xP, mleadObj, DB_, "psm_500")
                                acadnet_add_entity(mleadObj, entName)
                                acadnet_primitive_SetLayer(entName, layerV)

                                acad_Func.acadnet_add_MLeader(key2FormatList, msPnt, xP_n, mleadObj, DB_, "psm_500")
                                acadnet_add_entity(mleadObj, entName)
                                acadnet_primitive_SetLayer(entName, layerN)

                            End If
                        Catch ex As Exception
                        End Try

                        ' Removes the point markers left by the picks on the axis.
                        COMM_DELETE_POINT_MARKER()
                    End If
                    If Not Fmain_ Is Nothing Then
                        Fmain_.visible = True
                        Exit Sub
                    End If

                Else
                    ' Negative input counts downward: −1 starts from the vertex count and below −1
                    ' starts from its absolute value, so with 4 vertices −1 gives 4, 3, 2, 1 and
                    ' −10 gives 10, 9, 8, 7.
                    Nugl = DirectCast(W_R, Polyline).NumberOfVertices
                    Dim napravnomer As Integer = 1
                    If nP = -1 Then
                        napravnomer = -1
                        nP = Nugl
                    ElseIf nP < -1 Then
                        napravnomer = -1
                        nP = Math.Abs(nP)
                    End If

                    ' The corner counter starts one past Start_Num_Ugol and is handed to
                    ' str_Plan_Ugol when corner text is built.
                    Dim Nugl_curr As Integer = psm_Global.psm_Vars.ActiveTrassa.Start_Num_Ugol + 1

                    'пробегаем по вершинам осевой линии трассы и расставляем выноски нужного типа.
                    For i = 0 To Nugl - 1
                        Dim pnt As Geometry.Point2d = DirectCast(W_R, Polyline).GetPoint2dAt(i)
                        Dim Suff As String = psm_Global.psm_Vars.ActiveTrassa.Suff & nP.ToString
                        Dim pikC As New piket(pnt.X, pnt.Y, Nothing)
                        ' The vertex label comes from Trassa_Generate_PiketName for this vertex's
                        ' plan point.
                        Suff = Trassa_Generate_PiketName(psm_Global.psm_Vars.ActiveTrassa, pikC)
                        If i = Nugl - 1 Then
                            ' Main data is saved locally when the last vertex is reached, before
                            ' its callout is placed.
                            psm_Global.psm_Vars.ActiveTrassa.SaveLocal_MainData()
                        End If

                        If (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация") Then
                            ' Every vertex except the last is prefixed with the corner string from
                            ' the pipe at the same index, on its own line above the label.
                            If i < Nugl - 1 Then
                                Dim ugolStr = psm_Global.psm_Vars.ActiveTrassa.Trubs(i).str_Plan_Ugol(Nugl_curr)
                                If ugolStr <> "" Then Suff = ugolStr & vbNewLine & Suff
                            End If
                            Dim DB_ As Database = acadnet_document_Get.Database
                            If psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Then
                                ' For gas, when GetNextObj(1) returns an object, vertices whose
                                ' pipe NameHar1 equals CRIT_NAME get no leader; if that check
                                ' throws, the leader is placed anyway.
                                If psm_Global.psm_Vars.ActiveTrassa.GetNextObj(1) Is Nothing Then
                                    acadnet_add_MLeader(Suff, pikC, layer_txt, 1.9, "0.6", 1.0, DB:=DB_)
                                Else
                                    Try
                                        If psm_Global.psm_Vars.ActiveTrassa.Trubs(i).AXE.NameHar1 <> psm_Global.psm_Vars.CRIT_NAME Then
                                            acadnet_add_MLeader(Suff, pikC, layer_txt, 1.9, "0.6", 1.0, DB:=DB_)
                                        End If
                                    Catch ex As Exception
                                        acadnet_add_MLeader(Suff, pikC, layer_txt, 1.9, "0.6", 1.0, DB:=DB_)
                                    End Try
                                End If
                            Else
                                acadnet_add_MLeader(Suff, pikC, layer_txt, 1.9, "0.6", 1.0, DB:=DB_)
                            End If

                        ElseIf (psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Or psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Сеть электроснабжения от 110 кВ") Then

                            ' Heat and power lines label vertices with the running number; for
                            ' "Теплосеть" a trailing "#" in the trimmed Suff puts the suffix
                            ' before the number, otherwise after it, so "УТ#" with 3 gives "УТ3"
                            ' and "а" gives "3а".
                            Suff = nP
                            If psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Then
                                psm_Global.psm_Vars.ActiveTrassa.Suff = psm_Global.psm_Vars.ActiveTrassa.Suff.Trim
                                Dim ent_ As Boolean = True
                                ' Indexing an empty Suff throws; the empty catch keeps ent_ True,
                                ' so the number is simply followed by the empty suffix.
                                Try
                                    If psm_Global.psm_Vars.ActiveTrassa.Suff(psm_Global.psm_Vars.ActiveTrassa.Suff.Length - 1) = "#" Then ent_ = False
                                Catch ex As Exception
                                End Try
                                Dim stxt As String = psm_Global.psm_Vars.ActiveTrassa.Suff.Replace("#", "")
                                If ent_ Then
                                    Suff += stxt
                                Else
                                    Suff = stxt + Suff
                                End If
                            End If

                            Dim outvr As String = ""
                            Dim InsId = Commander.acadnet_insertBlok_for_Vinoska(pikC, Suff, blok_vinoska, outvr)
                            ' Nothing means the callout block could not be inserted; the message
                            ' points to importing it, and the whole command stops at this vertex.
                            If InsId Is Nothing Then
                                psm_Msg_Box("Ошибка 778:Выполните команду PSM_IB для импорта блока выноски " & vbCrLf & "из файла ресурсов ..\RESOURSEC\psm_res.dwg")
                                Exit Sub
                            End If

                            Dim LastPoint As piket = New piket(0, 0)
                            Dim ents As DBObjectCollection = New DBObjectCollection()
                            ' Explode yields separate copies, used only to find the leader tip:
                            ' the end point of a line for "выноска вода", the start point
                            ' otherwise, with the last line found winning.
                            InsId.Explode(ents)

                            Dim lin = New List(Of Line)()
                            For Each obj In ents
                                If TypeOf (obj) Is Line Then
                                    If blok_vinoska = "выноска вода" Then
                                        LastPoint = New piket(DirectCast(obj, Line).EndPoint.X, DirectCast(obj, Line).EndPoint.Y, Nothing)
                                        lin.Add(obj)
                                    Else
                                        LastPoint = New piket(DirectCast(obj, Line).StartPoint.X, DirectCast(obj, Line).StartPoint.Y, Nothing)
                                    End If
                                End If
                            Next

                            ' The exploded copies are disposed after the tip is read, since only
                            ' their coordinates are used.
                            For Each dbo As DBObject In ents
                                dbo.Dispose()
                            Next

                            ' Moves the inserted block by vertex minus tip so the tip lands on the
                            ' vertex, so a tip at (102,53) for vertex (100,50) moves by (−2,−3).
                            Dim TpM As New piket(pnt.X - LastPoint.x, pnt.Y - LastPoint.y, Nothing)
                            acadnet_Primitive_move(outvr, TpM)
                            acadnet_primitive_SetLayer(outvr, "_PSM_VINOSKA")
                            ' The number steps by +1 or −1 depending on the direction chosen from
                            ' the input.
                            nP = nP + napravnomer
                        End If
                    Next
                End If
            Else
                ' For unlisted network types nothing is placed; only the AutoCAD versions "2006"
                ' and "2007" show a message.
                Select Case get_acVersion()
                    Case "2006", "2007"
                        psm_Msg_Box("Версии AutoCAD 2006 и 2007 не поддерживают работу с мультивыносками.")
                End Select
            End If
        End If
    End Sub

End Class
End Namespace
