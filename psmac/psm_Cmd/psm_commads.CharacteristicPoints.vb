' Builds the list of characteristic points along the active route's profile. Each point carries a
' plan x, a chainage and a ground height, plus a name taken from well numbers or from a standard
' chainage label. COMM_CREATE_DEFAULT_HAR_PNTS first names the axis vertices from the pipe
' sections and adds survey points. It then walks the profile ordinates and the axis in step,
' adding segment lengths onto the start offset. For pressure networks it finally inserts 100 m
' markers through Add_Piket_100. COMM_CREATE_DEFAULT_HAR_PNTS_POS runs a simpler pass for a
' plan-position route, and the last two commands build a surface model along the axis and add its
' triangles to the drawing, all working on the shared ActiveTrassa and Fmain_ state.
Imports obmevel.psm_function_system
Imports obmevel.psm_intf.psm_Global
Imports obmevel.psm_intf.vars
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel_Classes
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.milania.C_Functions
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_pos
Imports Tools.psm_core.pcVars
Imports obmevel.psm_knl.KPARAMETR
Imports obmevel
Imports Autodesk.AutoCAD
Imports acad_function_net
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl
Imports obmevel.psm_ac.ias_element_property
Imports obmevel.psm_atm
Imports System.Windows.Forms
Namespace psm_Cmd
    Partial Public Class psm_commads

        ''' <summary>
        ''' Fills retHarPnts for ActiveTrassa; IgnoreDx is not read here. The x of each axis point
        ''' is the ordinate's drawing x, and y holds the absolute chainage, which includes
        ''' dobavkaLEN.
        ''' </summary>
        Shared Sub COMM_CREATE_DEFAULT_HAR_PNTS(ByRef retHarPnts As arrPikets, IgnoreDx As Double)
            ' The list is cleared first, so each call rebuilds it rather than appending. The early
            ' Exit Sub paths below can leave it holding only the survey points added before them.
            retHarPnts.Clear()

            Dim delX As Double
            Dim first As Boolean
            Dim dxBeg, delxend As Double

            ' Определение дополнительных точек на стыках самотечных труб (точки слома трубы на цк)
            If ActiveTrassa.IsSamotek(False) Or (ActiveTrassa.isNVK() And ActiveTrassa.IsNapor) Then
                ' j pairs each axis vertex with the pipe section of the same index, and it only
                ' advances while such a pipe is present.
                Dim j As Integer = 0
                ActiveTrassa.AXE.Reset()
                Do While ActiveTrassa.AXE.MoveNext
                    If ActiveTrassa.Trubs IsNot Nothing AndAlso ActiveTrassa.Trubs.Item(j) IsNot Nothing Then
                        If ActiveTrassa.Trubs.Item(j).IsColVis(False) Then
                            ' The vertex takes the pipe's left well number when that well is
                            ' visible; otherwise, for pressure networks, it takes the pipe's axis
                            ' name. In any other case its name is left unchanged.
                            ActiveTrassa.AXE.Current.Name = ActiveTrassa.Trubs.Item(j).dtColLeft.Col_Number
                        ElseIf ActiveTrassa.IsNapor Then
                            ActiveTrassa.AXE.Current.Name = ActiveTrassa.Trubs.Item(j).AXE.NameHar
                        End If
                        ' A vertex whose base has no base of its own is the last segment. Its end
                        ' point takes the final pipe's right well number, or the final pipe's axis
                        ' end name.
                        If ActiveTrassa.AXE.Current.base.base Is Nothing Then
                            Dim iEnd As Integer = ActiveTrassa.Trubs.Count - 1
                            If ActiveTrassa.Trubs.Item(iEnd).IsColVis(True) Then
                                ActiveTrassa.AXE.Current.base.Name = ActiveTrassa.Trubs.Item(iEnd).dtColRight.Col_Number
                            Else
                                ActiveTrassa.AXE.Current.base.Name = ActiveTrassa.Trubs.Item(iEnd).AXE.base.NameHar
                            End If
                        End If
                        j += 1
                    End If
                Loop
            End If


            ' Определение точек на оси:
            If ActiveTrassa.Ords Is Nothing = False Then

                ' На местности
                If (ActiveTrassa.IsGNB = True) Then
                    ' For directional drilling, each control point's x is scaled by ms.x and its
                    ' height is read from the first relief line. These points get chainage 0 and
                    ' their index as their name.
                    With ActiveTrassa.ControlSPnt
                        For i = 0 To ActiveTrassa.ControlSPnt.Count - 1
                            Dim plx = .Item(i).x * ActiveTrassa.ms.x
                            Dim h1 = ActiveTrassa.RelefLines.Item(0).pGetCurrentH(plx, False)
                            Dim name As String = i.ToString
                            retHarPnts.Add(New piket(plx, 0, h1.H1, Nothing, Nothing, Nothing, name, False))
                        Next


                    End With

                End If

                ' Для топографической съемки заранее определяются точки на местности 
                If ActiveTrassa.isBlockKabKanaliz And psmSettings.MID_OUT = "Да" Then
                    With ActiveTrassa.Trubs
                        For i = 0 To .Count - 1
                            Try
                                ' This is the midpoint of each pipe in plan, scaled by ms.x: axis
                                ' x 10 and end x 30 give 20 × ms.x. A failure on one pipe is
                                ' swallowed, so the other pipes still get points.
                                Dim plx = (.Item(i).AXE.x + (.Item(i).AXE.base.x - .Item(i).AXE.x) / 2) * ActiveTrassa.ms.x
                                Dim h1 = ActiveTrassa.RelefLines.Item(0).pGetCurrentH(plx, False)
                                Dim name As String = "NoName"
                                retHarPnts.Add(New piket(plx, 0, h1.H1, Nothing, Nothing, Nothing, name, False))
                            Catch ex As Exception

                            End Try
                        Next
                    End With
                End If


                ' Each check stops the command with a numbered message before the walk below
                ' dereferences that object.
                If ActiveTrassa.Ords Is Nothing Then
                    MessageBox.Show("Ошибка 801 " & "Характерные точки трассы не были определены")
                    Exit Sub
                End If

                If ActiveTrassa.AXE Is Nothing Then
                    MessageBox.Show("Ошибка 802 " & "Нет данных по оси сети")
                    Exit Sub
                End If
                If ActiveTrassa.Trubs Is Nothing Then
                    MessageBox.Show("Ошибка 803 " & "Нет данных участков сети в профиле")
                    Exit Sub
                End If


                ' delX is the running chainage. It starts at the route's start offset, so the
                ' first point's y is dobavkaLEN rather than zero.
                delX = ActiveTrassa.dobavkaLEN
                first = True
                dxBeg = Math.Truncate(ActiveTrassa.Get_Len_Full() / 100)
                delxend = Math.Truncate(ActiveTrassa.dobavkaLEN / 100) + 1

                ' The survey points added above are ordered along x before the axis points are
                ' appended.
                If retHarPnts.Count > 1 Then functions.SortLineX(retHarPnts, 0, retHarPnts.Count - 1)

                With ActiveTrassa.Ords

                    ' Определяются пикетажные значения точек на оси трассы
                    .Reset()
                    ' Ords and AXE are advanced together, so the walk relies on the n-th ordinate
                    ' segment matching the n-th axis segment and on i matching the n-th pipe.
                    ActiveTrassa.AXE.Reset()
                    Dim i As Integer = 0
                    Do While .MoveNext()
                        ActiveTrassa.AXE.MoveNext()
                        Dim isarc As Boolean = ActiveTrassa.AXE.Current.isArcPiket

                        Dim nam As String

                        nam = ""
                        ' Начальная точка
                        If first Then
                            ' For water, sewer and drainage types, and for chambers in
                            ' point-and-well mode, the start point is named after the first pipe's
                            ' left well or its axis name. Other types get a standard chainage
                            ' label for delX.
                            If (ActiveTrassa.TypeComm = "Водопровод" Or ActiveTrassa.TypeComm = "Напорная канализация") Or (ActiveTrassa.TypeComm = "Дождевая канализация" Or ActiveTrassa.TypeComm = "Дренаж" Or ActiveTrassa.TypeComm = "Бытовая канализация" Or ((ActiveTrassa.TypeComm = "Тепловая камера") And ActiveTrassa.PikOutMode = "Номера точек и колодцев")) Then
                                nam = ActiveTrassa.AXE.Current.Name
                                If ActiveTrassa.Trubs.Item(0).IsColVis(False) Then
                                    nam = ActiveTrassa.Trubs.Item(0).dtColLeft.Col_Number
                                Else
                                    nam = ActiveTrassa.Trubs.Item(0).AXE.NameHar
                                End If
                            Else
                                nam = functions.get_StandartPikNum_ByLen(ActiveTrassa, ActiveTrassa.AXE.Current.Name, delX, False, 0, False)
                            End If

                            first = False
                            retHarPnts.Add(New piket(.Current.x, delX, New descrH(.Current.H1.H, "не определен"), Nothing, Nothing, Nothing, nam, False))
                        End If

                        ' Кон_точка
                        Try
                            ' The segment length is rounded by NUM_ROUND_TYPE before it is added,
                            ' so delX is the rounded chainage of the segment end. An exception
                            ' anywhere in this block ends the walk.
                            delX += NUM_ROUND_TYPE(ActiveTrassa.AXE.GetCurrentSegment.Len(Nothing))

                            ' ispiket is true only for the final segment. Arc vertices that are
                            ' not final are skipped, so only straight-segment ends and the route
                            ' end become points.
                            Dim ispiket As Boolean = (.Current.base.base Is Nothing)

                            ' ------ точка колодца Или конечная точка участка
                            If (isarc = False Or ispiket = True) Then
                                nam = ""
                                ' Only water and pressure sewer in point-and-well mode use well
                                ' names. The end point prefers the last pipe's right well, and an
                                ' inner vertex uses the next pipe's left well or its axis name.
                                If ((ActiveTrassa.TypeComm = "Водопровод" Or ActiveTrassa.TypeComm = "Напорная канализация") And ActiveTrassa.PikOutMode = "Номера точек и колодцев") Then
                                    nam = ActiveTrassa.AXE.Current.base.Name
                                    If ispiket Then
                                        ' КОНЕЧНАЯ ТОЧКА
                                        If ActiveTrassa.Trubs.Item(i).IsColVis(True) Then
                                            nam = ActiveTrassa.Trubs.Item(i).dtColRight.Col_Number
                                        End If
                                    Else
                                        ' ТОЧКА КОЛОДЦА
                                        Dim trbNext As Communic = ActiveTrassa.Trubs.Item(i).GetNextTrb(1)
                                        If trbNext IsNot Nothing Then
                                            If trbNext.IsColVis(False) Then
                                                nam = trbNext.dtColLeft.Col_Number
                                            Else
                                                nam = trbNext.AXE.NameHar
                                            End If
                                        End If
                                    End If
                                Else
                                    nam = functions.get_StandartPikNum_ByLen(ActiveTrassa, ActiveTrassa.AXE.Current.base.Name, delX, False, 0, False)
                                End If
                                retHarPnts.Add(New piket(.Current.base.x, delX, New descrH(.Current.base.H1.H, "не определен"), Nothing, Nothing, Nothing, nam, False))
                            End If
                            ' i counts every segment, including the skipped arc ones, which keeps
                            ' it aligned with the pipe index.
                            i += 1

                        Catch ex As Exception
                            Exit Do
                        End Try
                    Loop

                End With

                ' delxend becomes the distance from the start offset to the next whole hundred.
                ' For dobavkaLEN 250 it is (2 + 1) × 100 − 250 = 50, so the first marker lies 50 m
                ' along the route; a whole offset such as 300 gives 100.
                delxend = (Fix(ActiveTrassa.dobavkaLEN / 100) + 1) * 100 - ActiveTrassa.dobavkaLEN

                ' Если напорная сеть то пересчитываются пикетажные значения ХТ по 100
                If (ActiveTrassa.IsNapor And ActiveTrassa.TypeComm <> "Теплосеть") Then

                    ' Дополнительные точки ХТ по 100м
                    Dim piks100 As New List(Of piket)
                    Dim fsttr As Boolean = True
                    Try
                        ' Each consecutive pair of points forms an interval. x0 and x1 are their
                        ' chainages measured from the route start, and prevPik100 is the left
                        ' point's x divided by ms.x.
                        For i As Integer = 0 To retHarPnts.Count - 2
                            Dim prevPik100 As Double = retHarPnts(i).x / ActiveTrassa.ms.x
                            Dim prevPik As Double = retHarPnts(i + 1).x / ActiveTrassa.ms.x
                            Dim x0 As Double = retHarPnts(i).y - ActiveTrassa.dobavkaLEN
                            Dim x1 As Double = retHarPnts(i + 1).y - ActiveTrassa.dobavkaLEN

                            ' The comparisons are exact. When the next hundred falls on the left
                            ' point, the target moves on by 100 because that point already exists.
                            ' When it falls on the right point, nothing is added, and the next
                            ' pair sees it as Equal0.
                            Dim Equal0 As Boolean = (delxend = x0)   ' точка ХТ равна 100
                            Dim Equal1 As Boolean = (delxend = x1)    ' точка ХТ равна 0

                            If (Equal0 Or Equal1) = False Then
                                ' For x0 = 30, x1 = 260 and delxend = 50, del is 20 and markers
                                ' are added at 50, 150 and 250. Each marker's x lies 100 further
                                ' along than the one before.
                                If delxend > x0 And delxend < x1 Then
                                    Dim del As Double = delxend - x0
                                    Dim pik10 As Double = prevPik100 + del
                                    ' Заполнение точек ХТ по 100м
                                    While delxend < x1
                                        ' Add_Piket_100 advances pik10 and delxend through ByRef.
                                        ' The Catch advances them as well, so a failed height
                                        ' lookup cannot stall the loop.
                                        Try
                                            Add_Piket_100(piks100, pik10, delxend)
                                        Catch ex As Exception
                                            pik10 += 100
                                            delxend += 100
                                        End Try
                                    End While
                                Else
                                    ' A pair that does not contain the next hundred is skipped
                                    ' without moving delxend.
                                    Continue For
                                End If
                            Else
                                If Equal0 Then
                                    delxend += 100
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try

                    ' The markers are appended after the walk, and the whole list is re-sorted so
                    ' that each marker falls between its neighbours.
                    If piks100.Count > 0 Then
                        retHarPnts.AddRange(piks100)
                    End If

                    Try
                        functions.SortLineX(retHarPnts, 0, retHarPnts.Count - 1)
                    Catch ex As Exception

                    End Try

                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds one 100 m marker. xPos is an x divided by ms.x and is scaled back for the point.
        ''' CurrPik is the chainage from the route start, and dobavkaLEN is added to it for the
        ''' label and y. The height comes from the first relief line, and the last piket argument is
        ''' True, unlike the characteristic points. Both ByRef inputs move on by 100 for the
        ''' caller's loop.
        ''' </summary>
        Shared Sub Add_Piket_100(ByRef piksAdd As List(Of piket), ByRef xPos As Double, ByRef CurrPik As Double)
            Dim x = xPos * ActiveTrassa.ms.x
            Dim h1 = ActiveTrassa.RelefLines.Item(0).pGetCurrentH(x, False)
            Dim y = CurrPik + ActiveTrassa.dobavkaLEN
            Dim name As String = functions.get_StandartPikNum_ByLen(ActiveTrassa, ActiveTrassa.AXE.Current.Name, y, False, 0, False)
            piksAdd.Add(New piket(x, y, h1.H1, Nothing, Nothing, Nothing, name, True))
            xPos += 100
            CurrPik += 100
        End Sub

        ''' <summary>
        ''' Returns True only strictly inside the open interval; the endpoints, or a reversed
        ''' interval, give False.
        ''' </summary>
        Shared Function InInterval(x As Double, x1 As Double, x2 As Double) As Boolean
            Return x > x1 And x < x2
        End Function

        ''' <summary>
        ''' Recomputes trs.Ords from the plan axis, then adds its start point and segment end points
        ''' to ActiveTrassa.posTrs.HarPnts rather than to trs, all with chainage 0.
        ''' </summary>
        Shared Sub COMM_CREATE_DEFAULT_HAR_PNTS_POS(trs As psm_knl.psm_pos.posTrassa)
            If trs Is Nothing Then Exit Sub

            ' Определение точек на оси:
            trs.Ords = trs.AXE.PlanToProfil(ActiveTrassa.ms, 0, Nothing, Nothing, ActiveTrassa.RelefLines, 0)

            With trs.Ords
                ' Определяются пикетажные значения точек на оси трассы
                .Reset()
                trs.AXE.Reset()
                Dim first As Boolean = True
                ' nam is a String that is incremented with += 1. The value is converted to a
                ' number and back, which names the points 1, 2, 3 in order.
                Dim nam As String = "1"
                ' The loop has no condition. It ends when adding a segment's end point throws
                ' inside the Try, which exits the loop; a failure outside that Try propagates to
                ' the caller instead.
                Do
                    .MoveNext()
                    trs.AXE.MoveNext()

                    With ActiveTrassa.posTrs.HarPnts
                        If first Then
                            first = False
                            .Add(New piket(trs.Ords.Current.x, 0, New descrH(trs.Ords.Current.H1.H, "не определен"), Nothing, Nothing, Nothing, nam, False))
                            nam += 1
                        End If

                        ' Последняя точка участка
                        Try
                            .Add(New piket(trs.Ords.Current.base.x, 0, New descrH(trs.Ords.Current.base.H1.H, "не определен"), Nothing, Nothing, Nothing, nam, False))
                            nam += 1
                        Catch ex As Exception
                            Exit Do
                        End Try
                    End With
                Loop
            End With
        End Sub

        ''' <summary>
        ''' Builds the surface model by passing each axis segment, in order, to MakeTrgModelByAxe.
        ''' The same reg1 is passed to every call, and onlyNodes is forwarded unchanged.
        ''' </summary>
        Shared Sub COMM_CREATE_MODEL_TREANG(onlyNodes As Boolean)
            If ActiveTrassa Is Nothing Then Exit Sub
            If Fmain_ Is Nothing Then Exit Sub
            Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
            Fmain_.Lst_Comms_Add("Прогноз поверхности по оси трассы")

            ' Сброс ф-на удаления плановых точек за ситуацией
            functions.ResetFlRemovePointsLocaSpace()

            ' max is the segment count used as the progress total. The progress object is also
            ' stored in prog_load so the shared code can report through it.
            Dim max As Integer = ActiveTrassa.AXE.Count
            Dim prog As New psm_Service_Progress(Fmain_.Progress, 1)
            prog_load = prog

            With ActiveTrassa.AXE
                .Reset()
                Dim iOut As Integer = 0
                Dim reg1 As piket = Nothing
                ' CurrTypeObjLoad names the kind of object being processed during the loop and is
                ' cleared once the loop ends.
                CurrTypeObjLoad = "участок"
                Do While .MoveNext()
                    prog_load.OutCurrent_(iOut, max)
                    iOut += 1
                    functions.MakeTrgModelByAxe(.GetCurrentSegment(), 1, reg1, onlyNodes)
                Loop
            End With
            CurrTypeObjLoad = ""

            Fmain_.procTxt.Text = ""

        End Sub

        ''' <summary>
        ''' Adds to the drawing each triangle in Treangles whose handle lookup finds no primitive,
        ''' so a rerun skips triangles already drawn, then logs how many were added. Nothing happens
        ''' when Fmain_ is not set.
        ''' </summary>
        Shared Sub COMM_DRAW_TREANGS()
            Dim count As Integer = 0

            ' Отрисова треугольников
            If Fmain_ IsNot Nothing Then
                Fmain_.Lst_Comms_Add(Now.ToString & "  ________________________________")
                Fmain_.Lst_Comms_Add("Добавление в чертеж элементов поверхности")
                For i As Integer = 0 To Treangles.Count - 1
                    If acadnet_Primitive_GetByHandle(Treangles(i).ID_trg, Nothing, False) Is Nothing Then
                        acadnet_add_Treangle(Treangles(i), False, False)
                        count += 1
                    End If
                Next
                Fmain_.Lst_Comms_Add("Добавлено: " & count.ToString & " элементов")
            End If


        End Sub
    End Class
End Namespace
