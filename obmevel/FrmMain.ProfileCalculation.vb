' Recomputes and shows the profile of the active route when a tree node is chosen or a refresh is
' asked for, and keeps the profile toolbars enabled to match whether a route is active.
' Refresh_Active_profil__ either hands the calculation to the drawing-side command object or, when
' FromExeLoad is set, runs INTF_COMM_CALC_PROFIL in this form, then recalculates, saves and
' processes crossings of psm_Vars.ActiveTrassa. INTF_COMM_CALC_PROFIL builds three ground line
' sets through INTF_COMM_CALC_RED_GROUND, then the black ground, then two sets of characteristic
' points through INTF_COMM_CREATE_DEFAULT_HAR_PNTS. All of these read and write the shared
' psm_Vars state, so the calculation needs psm_Vars.ActiveTrassa and psm_Vars.indexRange to be
' set; otherwise it stops early.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_User.functions

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by both trees. Clears the active position and interval selection before SelectNode,
    ''' so the checks that follow read the route state SelectNode leaves in psm_Vars.
    ''' </summary>
    Private Sub TreeData_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeData.AfterSelect, dTree.AfterSelect ' выбираем узел дерева
        ActivePosIndex = -1

        tabDwgs.Text = "Профили в файлах AutoCAD"

        tabs.TabIndex = 0
        Flag_select_interval = 0
        Call _ShowEditText(False)
        SelectNode(e.Node, sender)
        ' Both operands of And are always evaluated; the button is only turned on here, never
        ' turned off.
        If Not psm_Vars.ActiveTrassa Is Nothing And psm_Vars.ActiveTrassaIndex <> -1 Then CommMakeTrgMdel_blk.Enabled = True


        ' The specification table is reloaded only when its tab is already showing; otherwise it
        ' keeps its old contents.
        If tabs.SelectedTab.Name = tabSpecifications.Name Then
            If Not psm_Vars.ActiveTrassa Is Nothing And psm_Vars.ActiveTrassaIndex <> -1 Then
                COMM_RELOAD_SPECIFICATION_TABLE_ALL_OBJECTS_ONE(psm_Vars.ActiveTrassa)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a boxed Boolean: True once the property grid has taken the object, False if the
    ''' assignment threw.
    ''' </summary>
    Public Function SetPropSelect(ByVal obj As Object) As Object
        Try

            If True Then
                PropObj.SelectedObject = obj
            End If
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    Private Sub UpdateEnabled() 'Включение настраниц реквизитов
        '--------------------------------------------------
        Dim l As Integer = 0
        ' Walks items 0 to Count-4, so the last three toolbar items are never touched here. With
        ' no active route every walked item is disabled; with one, only indices below 11 are
        ' enabled and the rest keep their state, e.g. with 15 items indices 0 to 10 are enabled
        ' and 11 is left as it was.
        While l <= ToolProfil.Items.Count - 4
            Dim itm = ToolProfil.Items(l)

            If psm_Vars.ActiveTrassaIndex = -1 Then
                itm.Enabled = False

            Else
                If l < 11 Then
                    itm.Enabled = True
                End If
            End If
            l = l + 1
        End While

        '(version history)
        If Not psm_Vars.ActiveTrassa Is Nothing Then
            Dim tmp = psm_Vars.ActiveTrassa.GetMyEditHistory

            If Not tmp Is Nothing Then
                ' Undo needs at least two history entries; when there is no history list the
                ' button keeps its previous state.
                btn_Undo.Enabled = tmp.Count > 1
            End If
        End If

        ' This block only turns controls on; when the index is negative these controls stay as
        ' they were, unlike the ToolProfil items above.
        If psm_Vars.ActiveTrassaIndex >= 0 Then

            DynamicInput.Enabled = True
            InsPntPlan.Enabled = True
            prof_razrez.Enabled = True
            ToolStripButton22.Enabled = True
            ToolStripButton16.Enabled = True
            Tool_acadprofilOut.Enabled = True
            tbTrbCopy.Enabled = True
            tbSelected2.Enabled = True
            tbRazr.Enabled = True
            tbInPnt.Enabled = True
            TbOptions.Enabled = True
            TbInPnt_withoutColod.Enabled = True
            tbInPlan_withoutColodec.Enabled = True
            pub3d.Enabled = True
            tbMoveToProfil.Enabled = True
            TbposTrassa_Add.Enabled = True
            TbSloys.Enabled = True
            tb_Hide_All_cols.Enabled = True
            ' The point move buttons follow FL_USER_SELECT rather than being forced on.
            move_pnt_left.Enabled = FL_USER_SELECT
            move_pnt_right.Enabled = FL_USER_SELECT
            move_LR.Enabled = FL_USER_SELECT
            VisRect.Enabled = True
            Colodec_Constructor.Enabled = True
            pos_show_butt.Enabled = True
            PROF_COPY.Enabled = True
            PROF_INSERT.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Hi is passed on to the segment save. Any exception ends the Try block silently, yet the
    ''' crossing count and redraw timer after it still run; with no active route the button states
    ''' are set, but the calculation stops at ESKIZ_CALC at the latest.
    ''' </summary>
    Public Sub Refresh_Active_profil__(ByVal WithFullRefresh As Boolean, ByVal Hi As Boolean)

        Try
            Picture_Project_AnimateReset()
            ToolProfil.Enabled = True
            tbProfilOutAcad.Enabled = Not psm_Vars.ActiveTrassa Is Nothing
            CommMakeTrgMdel_blk.Enabled = Not psm_Vars.ActiveTrassa Is Nothing
            CommMakeTrgMdel_red.Enabled = Not psm_Vars.ActiveTrassa Is Nothing
            tbprofil_refresh.Enabled = Not psm_Vars.ActiveTrassa Is Nothing
            tbSelected.Enabled = Not psm_Vars.ActiveTrassa Is Nothing
            btnRedConstructor.Enabled = Not psm_Vars.ActiveTrassa Is Nothing
            OUT_Num.Enabled = Not psm_Vars.ActiveTrassa Is Nothing

            Forms_SetLatsItems()
            ' When FromExeLoad is False the drawing side reloads the route and computes the
            ' profile; otherwise the profile is computed in this form by INTF_COMM_CALC_PROFIL and
            ' no reload is requested.
            If Not FromExeLoad Then
                ObjAcfNet.acadnet_Project_reload_activeTrassa(False)
            End If

            If Not FromExeLoad Then
                ObjAcCmd.COMM_CALC_PROFIL(True, True)
            Else
                INTF_COMM_CALC_PROFIL(True, True)
            End If

            ' ESKIZ_CALC and Calc_Zalojenie run on the new profile before UpdateDataComms and the
            ' local saves, so the saved data follows this calculation.
            psm_Vars.ActiveTrassa.ESKIZ_CALC(False, True, False, False)
            psm_Vars.ActiveTrassa.Calc_Zalojenie()


            psm_Vars.ActiveTrassa.UpdateDataComms()
            psm_Vars.ActiveTrassa.SaveLocal_MainData()
            psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(False, Hi)

            ' With PERES_2 set, objects are stretched and Exit Try skips both the crossing record
            ' load and Calc_peres_AtiveTrassa_offX; without it both run in that order.
            If psm_Vars.psmSettings.PERES_2 Then
                psm_User.functions.StreachObjects(psm_Vars.ActiveTrassa)
                Exit Try
            Else
                ObjAcfNet.acadnet_Oformlenie_Peres_Xrec_Load(psm_Vars.ActiveTrassa)
            End If
            Calc_peres_AtiveTrassa_offX()
        Catch ex As Exception

        End Try

        PeresCount.Text = psm_Trassa_Peres_Counts(psm_Vars.ActiveTrassa)
        TmrRedraw.Enabled = True
    End Sub

    ''' <summary>
    ''' Stops with a message when no index range for surface elements exists, before anything is
    ''' logged; a missing active route is only checked after the log lines are written, so those
    ''' lines appear even then.
    ''' </summary>
    Public Sub INTF_COMM_CALC_PROFIL(ByVal withcloseMsg As Boolean, ByVal Hi As Boolean)
        Dim b As Boolean = isRemoteActiveTrassa
        L_Spec.Visible = True
        If psm_Vars.indexRange Is Nothing Then
            L_Spec.Visible = False
            L_Spec.Text = ""
            psm_Msg_Box("Профиль не может быть раcсчитан." + vbCrLf + _
                     "Область индексирования для элементов поверхности не определена." + vbCrLf _
                     + "Возможно элементы поверхности не загружены.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        psm_Vars.WAIT_CALC_PROFIL = False 'In KIS process

        Lst_Comms_Add(Now.ToString + "  ________________________________") ' Пустая строка для визуального разделения объектов в ActiveTrassa.ListProtokolComms

        Lst_Comms_Add("Расчет профиля")

        If psm_Vars.ActiveTrassa Is Nothing Then
            Exit Sub
        End If

        L_Spec.Text = "Ожидайте окончания расчета профиля"

        Dim i As Integer = 1
        ' Runs the ground builder for codes 1, 2 and 3 in that order, before the black ground and
        ' the characteristic points are built.
        While i <= 3 'три кода зем. 1- красный 2- зеленый 3 -второй красный
            INTF_COMM_CALC_RED_GROUND(i)
            i = i + 1
        End While
        INTF_COMM_CALC_BLACK_ZEM()
        ' An IgnoreDx of -1 makes HarPnts keep only vertical relief steps, plus the control, pipe
        ' and axis points added afterwards.
        INTF_COMM_CREATE_DEFAULT_HAR_PNTS(psm_Vars.ActiveTrassa.HarPnts, -1, 0)
        Dim d As Double = 1.5
        ' The ground threshold is 2.7 only when the horizontal scale is exactly 0.1, else 1.5; the
        ' callee multiplies it by the scale, giving 0.27 for scale 0.1 and 0.3 for scale 0.2.
        If psm_Vars.ActiveTrassa.ms.x = 0.1 Then d = 2.7 Else d = 1.5

        INTF_COMM_CREATE_DEFAULT_HAR_PNTS(psm_Vars.ActiveTrassa.HarPntsZem, d, 0)
        ME_REFRESH()


        L_Spec.Text = "Расчет профиля завершён"

        ' withcloseMsg only decides whether Timer1 is started.
        If withcloseMsg Then
            Timer1.Enabled = True

        End If
        psm_Vars.WAIT_CALC_PROFIL = False 'INVISIBLE PROFILL
        procTxt.Text = ""
    End Sub

    ''' <summary>
    ''' Code 2 fills the geo lists and 3 the ing lists; any other value resets the red list, though
    ''' lines are stored only for codes 1, 2 and 3.
    ''' </summary>
    Public Sub INTF_COMM_CALC_RED_GROUND(ByVal typeZem As Integer)
        Dim l As Double = 0
        If typeZem = 2 Then
            psm_Vars.ActiveTrassa.allgeoLines = New List(Of piket)
        ElseIf typeZem = 3 Then
            psm_Vars.ActiveTrassa.allingLines = New List(Of piket)
        Else
            psm_Vars.ActiveTrassa.allredLines = New List(Of piket)
        End If

        With psm_Vars.ActiveTrassa.AXE
            .Reset()
            ' Each axis segment is sampled separately, and l, the length of all earlier segments,
            ' is passed as the running offset to Make_Profil_BlackGround. A segment with no points
            ' in its band or no lines is skipped and the walk goes on; an exception in one segment
            ' is swallowed the same way.
            While .MoveNext ' цикл по пикетам оси(проходим все отрезки)
                Try


                    Dim arr = SelectTrgsForLine(.GetCurrentSegment(), typeZem) ' выделяем точки,лежащие в полосе оси следующего отрезка
                    If Not arr Is Nothing Then 'если в полосе нет точек прерываем цикл
                        Dim arrS As arrPikets = .GetCurrentSegment().GetLines(arr)
                        If Not arrS Is Nothing Then

                            Dim ret = Make_Profil_BlackGround(psm_Vars.ActiveTrassa.AXE, l, .Current, arrS, psm_Vars.ActiveTrassa.ms) '--------profil

                            If Not ret Is Nothing Then

                                If typeZem = 3 Then
                                    .Current.ingProfLines = ret
                                    For i = 0 To .Current.ingProfLines.Count - 1
                                        psm_Vars.ActiveTrassa.allingLines.Add(.Current.ingProfLines(i))
                                    Next
                                End If

                                If typeZem = 2 Then
                                    .Current.GeoProfLines = ret
                                    For i = 0 To .Current.GeoProfLines.Count - 1
                                        psm_Vars.ActiveTrassa.allgeoLines.Add(.Current.GeoProfLines(i))
                                    Next
                                End If

                                If typeZem = 1 Then
                                    .Current.RedProfLines = ret
                                    For i = 0 To .Current.RedProfLines.Count - 1
                                        psm_Vars.ActiveTrassa.allredLines.Add(.Current.RedProfLines(i))
                                    Next
                                End If


                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
                ' The length is added outside the Try, so a failed segment still advances l and
                ' later segments keep their offsets.
                If Not psm_Vars.ActiveTrassa.AXE.Current Is Nothing Then l += .Current.Len(Nothing)
            End While

        End With

        ' Sorting runs only for lists of two or more entries, over indices 0 to Count-1; a sort
        ' failure is reported in a message box instead of being swallowed.
        Try
            If typeZem = 2 Then
                If psm_Vars.ActiveTrassa.allgeoLines.Count > 1 Then
                    SortLineXByPiketLien(psm_Vars.ActiveTrassa.allgeoLines, 0, psm_Vars.ActiveTrassa.allgeoLines.Count - 1)
                End If
            Else
                If psm_Vars.ActiveTrassa.allredLines.Count > 1 Then
                    SortLineXByPiketLien(psm_Vars.ActiveTrassa.allredLines, 0, psm_Vars.ActiveTrassa.allredLines.Count - 1)
                End If
            End If
        Catch ex As Exception
            psm_Msg_Box("Ошибка сортировки отрезков земли" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ret in place, so the caller's collection is cleared first and must exist. IgnoreDx
    ''' is multiplied by ms.x before use; a negative value means only vertical steps are kept.
    ''' </summary>
    Public Shared Sub INTF_COMM_CREATE_DEFAULT_HAR_PNTS(ByRef ret As arrPikets, ByVal IgnoreDx As Double, ByVal OnlyDIST As Double)

        ret.Clear()

        Dim CUM_DIST As Double = 0
        IgnoreDx *= psm_Vars.ActiveTrassa.ms.x

        With psm_Vars.ActiveTrassa.RelefLines.Item(0)
            .Reset()
            While .MoveNext
                Dim seg = .GetCurrentSegment
                Dim dx As Double = Math.Abs(seg.x - seg.base.x)
                Dim dH As Double = Math.Abs(seg.H1.H - seg.base.H1.H)

                ' Vertical steps are those whose horizontal span rounds to zero at four decimals;
                ' they keep both the upper and lower height.
                If IgnoreDx < 0 Then 'ДОБАВИТЬ ВСЕ ТОЧКИ 
                    If Math.Round(dx, 4) = 0 Then
                        ret.Add(New piket(seg.x, 0, New descrH(seg.H1.H, "не определен"), New descrH(seg.base.H1.H, "не определен"), Nothing, Nothing, ""))
                    End If
                Else

                    If Math.Round(dx, 4) = 0 Then 'Вертикальная стейка
                        ret.Add(New piket(seg.x, 0, New descrH(seg.H1.H, "не определен"), New descrH(seg.base.H1.H, "не определен"), Nothing, Nothing, ""))
                    Else
                        ' The test uses the span gathered before this segment, so short segments
                        ' are merged until their sum passes the threshold, e.g. with IgnoreDx 0.27
                        ' and spans of 0.1 the sum grows to 0.1, 0.2 and 0.3, and the fourth
                        ' segment is added and resets the sum.
                        If (dx > IgnoreDx) Or (CUM_DIST > IgnoreDx) Then
                            CUM_DIST = 0
                            ret.Add(New piket(seg.x, 0, New descrH(seg.H1.H, "не определен"), Nothing, Nothing, Nothing, ""))
                        Else
                            CUM_DIST = CUM_DIST + dx
                        End If
                    End If
                End If


            End While
        End With

        ' Returning here also skips the final sort, so ret keeps the relief walk order.
        If psm_Vars.ActiveTrassa.Ords Is Nothing Then Exit Sub
        ' When IsGNB is set, each control point is added at its scaled x with the height of the
        ' first relief line there and its index as label.
        If psm_Vars.ActiveTrassa.IsGNB Then
            With psm_Vars.ActiveTrassa.ControlSPnt
                For i = 0 To psm_Vars.ActiveTrassa.ControlSPnt.Count - 1
                    Dim x = .Item(i).x * psm_Vars.ActiveTrassa.ms.x
                    Dim ch = psm_Vars.ActiveTrassa.RelefLines.Item(0).pGetCurrentH(x, False)
                    Dim Comm As String = i.ToString

                    ret.Add(New piket(x, 0, ch.H1, Nothing, Nothing, Nothing, Comm))
                Next
            End With
        End If

        ' Each pipe gets a point at the middle of its axis, e.g. ends at 10 and 30 give 20 times
        ' ms.x; a pipe that throws is skipped.
        If psm_Vars.ActiveTrassa.TypeComm = "Телефонная канализация" And psm_Vars.psmSettings.MID_OUT = "Да" Then
            With psm_Vars.ActiveTrassa.Trubs
                For j = 0 To .Count - 1

                    Dim x As Double
                    Try
                        x = (.Item(j).AXE.x + (.Item(j).AXE.base.x - .Item(j).AXE.x) / 2) * psm_Vars.ActiveTrassa.ms.x
                        Dim ch = psm_Vars.ActiveTrassa.RelefLines.Item(0).pGetCurrentH(x, False)
                        Dim Comm As String = "NoName"
                        ret.Add(New piket(x, 0, ch.H1, Nothing, Nothing, Nothing, Comm))

                    Catch ex As Exception

                    End Try
                Next
            End With
        End If

        With psm_Vars.ActiveTrassa.Ords
            CUM_DIST = 0
            Dim FirstPikLien As Boolean = True
            .Reset()
            psm_Vars.ActiveTrassa.AXE.Reset()
            ' Ords and AXE are advanced together and their MoveNext results are ignored; the loop
            ' ends only when a step inside the Try throws and the Catch leaves it.
            While True
                .MoveNext()
                psm_Vars.ActiveTrassa.AXE.MoveNext()
                Dim isArc = psm_Vars.ActiveTrassa.AXE.Current.isArcPiket
                Dim Comm As String = ""

                If FirstPikLien Then
                    ' And binds tighter than Or, so rain sewer and drainage always label the start
                    ' with the axis point name, while water supply and pressure sewer do so only
                    ' in the point and well numbering mode; all others get a standard picket
                    ' number at distance 0.
                    If psm_Vars.ActiveTrassa.TypeComm = "Дождевая канализация" Or psm_Vars.ActiveTrassa.TypeComm = "Дренаж" Or (psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация") And psm_Vars.ActiveTrassa.PikOutMode = "Номера точек и колодцев" Then
                        Comm = psm_Vars.ActiveTrassa.AXE.Current.Name
                    Else
                        Comm = get_StandartPikNum_ByLen(psm_Vars.ActiveTrassa, psm_Vars.ActiveTrassa.AXE.Current.Name, CUM_DIST, False, 0)
                    End If

                    FirstPikLien = False
                    ret.Add(New piket(.Current.x, 0, New descrH(.Current.H1.H, "не определен"), Nothing, Nothing, Nothing, Comm))
                End If


                Try

                    ' The whole hundreds passed before this segment let markers be placed at each
                    ' new hundred, e.g. 180 before and a 250 segment give 430, FullD 100 and errD
                    ' 3, which adds markers at 200, 300 and 400.
                    Dim FullP As Integer = CUM_DIST \ 100
                    Dim FullD As Double = FullP * 100
                    Dim CurD As Double = psm_Vars.ActiveTrassa.AXE.GetCurrentSegment.Len(Nothing)
                    ' The segment length is rounded before it is accumulated, so with that setting
                    ' every later distance is built from rounded lengths.
                    If psm_Vars.psmSettings.Oforml_RND = "до 0.5 м." Then CurD = NUM_ROUND_TYPE(CurD)
                    CUM_DIST = CUM_DIST + CurD
                    If psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Or psm_Vars.ActiveTrassa.TypeComm = "Метрополитен" Then 'рисуем указатель на газопроводах каждые 100 метров и на метр
                        Dim errD As Integer = (CUM_DIST - FullD) \ 100  ' 100 m
                        If errD > 0 Then
                            For i = 1 To errD
                                Dim dpr As Double = (FullP + i) * 100
                                Comm = get_StandartPikNum_ByLen(psm_Vars.ActiveTrassa, psm_Vars.ActiveTrassa.AXE.Current.Name, dpr, False, 0)
                                If psm_Vars.ActiveTrassa.TypeComm = "Метрополитен" Then
                                    ' Metro markers replace the standard label with "ПК" plus the
                                    ' hundred count, e.g. ПК2 at 200.
                                    Comm = "ПК" & CInt(dpr / 100)
                                End If
                                ' The marker position subtracts dobavkaLEN from the chained
                                ' distance before scaling, and its height is taken from the first
                                ' relief line at that position.
                                Dim posX As Double = (dpr - psm_Vars.ActiveTrassa.dobavkaLEN) * psm_Vars.ActiveTrassa.ms.x
                                Dim ch = psm_Vars.ActiveTrassa.RelefLines.Item(0).pGetCurrentH(posX, False)
                                ret.Add(New piket(posX, 0, ch.H1, Nothing, Nothing, Nothing, Comm))
                            Next
                        End If
                    End If

                    ' The segment end is added for ordinary points and for an arc point whose end
                    ' has no further point; its label uses CUM_DIST, which already includes this
                    ' segment.
                    If Not isArc Or .Current.base.base Is Nothing Then 'если это простой пикет-добавляем в Орды
                        If (psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация") And psm_Vars.ActiveTrassa.PikOutMode = "Номера точек и колодцев" Then
                            Comm = psm_Vars.ActiveTrassa.AXE.Current.base.Name
                        Else
                            Comm = get_StandartPikNum_ByLen(psm_Vars.ActiveTrassa, psm_Vars.ActiveTrassa.AXE.Current.base.Name, CUM_DIST, False, 0)
                        End If

                        ret.Add(New piket(.Current.base.x, 0, New descrH(.Current.base.H1.H, "не определен"), Nothing, Nothing, Nothing, Comm))
                    End If

                Catch ex As Exception
                    Exit While

                End Try

            End While
        End With

        Dim ActTrassOrdPntrTemp = psm_Vars.ActiveTrassa.Ords

        ' Sorting by x merges relief, control, pipe and axis points into one ordered list.
        SortLineX(ret, 0, ret.Count - 1)

    End Sub

End Class
