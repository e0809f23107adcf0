' Builds station (picket) labels and connection checks for pipeline routes on a plan drawing. For
' gas pipes with a protective casing it adds casing markers, and it writes label text for casing
' ends, diameter changes and material changes. The name builders read the shared layout setting
' Oforml_piket_index to decide where the route index goes. Trassa_Generate_PiketName passes its
' text through OtherNamePiket, which relies on ISPRFUT and SpecDia. pov_SelectSide depends on
' getLeftPlanPntByX, which scans the global ActiveTrassa. Duplicate detection walks the global
' LocalRange grid, and catalog lookup reads the global catalog list.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_dbTable

Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Добавление "АвП" если на переходе (пк) нужен футляр 
    ''' </summary>
    Shared Sub psm_peres_add_autoPeresForFutlar(ByVal trs As Trassa, ByRef cmms As Communics, 
                                ByVal indexTrb As Integer)
        ' Only gas pipelines get casing markers; any other route type leaves cmms unchanged.
        If trs.TypeComm <> "Газопровод" Then Exit Sub
        Dim trbs As Communics = trs.Trubs
        Dim trb_master As Communic = trbs(indexTrb)

        ' This is the same casing test as ISPRFUT: a casing exists when prFut is set and its
        ' diameter GetDF is positive.
        If Not trb_master.prFut Is Nothing AndAlso trb_master.prFut.GetDF > 0 Then
            Dim pk_current As piket = trbs(indexTrb).AXE.PlanSegment
            Dim Angel As Double = 0

            ' If the angle calculation throws, Angel stays 0 and the marker direction below
            ' becomes (0, 1), a vertical unit step.
            Try
                Dim pkp1 As New piket(pk_current.base.x, pk_current.base.y, Nothing, Nothing, Nothing, Nothing, "")
                Dim pkp2 As New piket(pk_current.x, pk_current.y, Nothing, Nothing, Nothing, Nothing, "")
                pkp2.Add(New piket(pk_current.x + 10, pk_current.y, Nothing, Nothing, Nothing, Nothing, ""))
                Angel = PSM_COMM_GET_ANGEL(pkp1, pkp2)
            Catch ex As Exception
            End Try
            
            ' Adding π/2 turns the segment angle into a unit vector perpendicular to it, e.g.
            ' Angel = 0 gives dX = 0, dy = 1.
            Dim dX As Double = Math.Cos(Angel + Math.PI / 2)
            Dim dy As Double = Math.Sin(Angel + Math.PI / 2)

            Dim DirPik As piket
            ' The marker is a one-unit line starting at the segment's own point and running
            ' perpendicular to the segment.
            DirPik = MakeLine(New piket(pk_current.X, pk_current.Y, Nothing, Nothing, Nothing, Nothing, ""), _
                              New piket(pk_current.X + dX, pk_current.Y + dy, Nothing, Nothing, Nothing, Nothing, ""))

            Dim trb_pr As New Communic(DirPik, False, True, False, False, False)
            ' Both ends of the marker carry the master pipe's H1 height at this point, labelled
            ' "о.тр.".
            trb_pr.AXE.H1 = New descrH(trb_master.AXE.H1.H, "о.тр.")
            trb_pr.AXE.base.H1 = New descrH(trb_master.AXE.H1.H, "о.тр.")
            trb_pr.autoFutlar = True
            ' The recorded casing length is the length of the whole plan segment, not of the
            ' marker line.
            trb_pr.autofutlar_len = pk_current.Len(Nothing)
            trb_pr.autoComment = "начало пр. футляра d=" + _
                trb_master.prFut.GetDF.ToString +
                " L=" + Math.Round(trb_pr.autofutlar_len, 1).ToString
            ' cmms is ByRef, so the markers are appended to the caller's collection; this first
            ' one sits at the segment's own point and is labelled as the casing start.
            cmms.Add(trb_pr)

            Dim DirPik2 As piket
            ' The second marker is built the same way at the segment's base point, using the same
            ' perpendicular direction.
            DirPik2 = MakeLine(New piket(pk_current.base.X, pk_current.base.Y, Nothing, Nothing, Nothing, Nothing, ""), _
                              New piket(pk_current.base.X + dX, pk_current.base.Y + dy, Nothing, Nothing, Nothing, Nothing, ""))

            Dim trb_pr2 As New Communic(DirPik2, False, True, False, False, False)
            ' Heights here come from the master pipe's base H1, matching the base end of the
            ' segment.
            trb_pr2.AXE.H1 = New descrH(trb_master.AXE.base.H1.H, "о.тр.")
            trb_pr2.AXE.base.H1 = New descrH(trb_master.AXE.base.H1.H, "о.тр.")
            trb_pr2.autoFutlar = True
            trb_pr2.autofutlar_len = pk_current.Len(Nothing)
            ' The comment reads trb_pr's length, which equals trb_pr2's because both take
            ' pk_current.Len.
            trb_pr2.autoComment = "конец пр. футляра d=" + _
                trb_master.prFut.GetDF.ToString +
                " L=" + Math.Round(trb_pr.autofutlar_len, 1).ToString
            cmms.Add(trb_pr2)
        End If

    End Sub

    ''' <summary>
    ''' Выбрать сторону объекта
    ''' </summary>
    Shared Function pov_SelectSide(ByVal pov As ObjPoverh, _
                                   ByVal X As Double, ByVal fndRight As Boolean) As String

        ' The reference point comes from the active route's plan at X; if no pipe covers X, the
        ' result is "не опред.".
        Dim pkCritera As piket = getLeftPlanPntByX(X, fndRight)

        If Not pkCritera Is Nothing Then
            Dim pov_Axe As piket = pov.AXE

            ' From here to the next step, the code takes the bounding box of the object's axis and
            ' uses its centre as the origin for a probe point.
            Dim Xl As Double = Math.Min(pov_Axe.x, pov_Axe.base.x)
            Dim yl As Double = Math.Min(pov_Axe.y, pov_Axe.base.y)
            Dim wl As Double = Math.Abs(pov_Axe.x - pov_Axe.base.x)
            Dim HL As Double = Math.Abs(pov_Axe.y - pov_Axe.base.y)
            ' ByStat is the side of the route's reference point relative to the object's axis
            ' line, as reported by PntStatus1.
            Dim ByStat As Integer = PntStatus1(pov.AXE, pov.AXE.base, pkCritera)

            Dim pk As New piket(Xl + wl / 2, yl + HL / 2, Nothing, Nothing, Nothing, Nothing, "")
            ' Pk2 lies 2 units from the centre at the axis angle minus 90°, i.e. on the right-hand
            ' side when walking from AXE to base; for an axis along +x, Pk2 is 2 units below the
            ' centre.
            Dim ANGL_axe As Double = Math.Atan2(pov.AXE.base.y - pov.AXE.y, pov.AXE.base.x - pov.AXE.x)
            Dim Pk2 As New piket(pk.x + 2 * Math.Cos(ANGL_axe - (Math.PI / 2)), _
                     pk.Y + 2 * Math.Sin(ANGL_axe - (Math.PI / 2)), Nothing, Nothing, Nothing, Nothing, "")

            Dim ByStat2 As Integer = PntStatus1(pov.AXE, pov.AXE.base, Pk2)
            ' Matching statuses mean the reference point lies on the same side as the right-hand
            ' probe, so PovRight is returned.
            If ByStat = ByStat2 Then
                Return pov.PovRight
            Else
                Return pov.PovLeft
            End If

        Else
            Return "не опред."
        End If

    End Function

    ''' <summary>
    ''' Поиск ближайшей линии плана слева или справо от точки с кординатой
    ''' </summary>
    Shared Function getLeftPlanPntByX(ByVal X As Double, _
                                               ByVal right As Boolean) As piket
        ' The search always uses the global ActiveTrassa, not a route passed in.
        Dim A As Communics = ActiveTrassa.Trubs

        Dim i As Integer
        Dim tx, txb As Double
        For i = 0 To A.Count - 1
            tx = A(i).AXE.x * ActiveTrassa.ms.x 'переводим в метры
            txb = A(i).AXE.base.x * ActiveTrassa.ms.x  'переводим в метры
            ' Matching needs AXE.x below base.x, and the comparison is strict, so an X exactly on
            ' a pipe end matches nothing; when no pipe matches, the function returns Nothing.
            If X > tx And X < txb Then
                If right Then
                    ' The first pipe whose span contains X wins: its segment's base point when
                    ' right is set, otherwise the segment point itself.
                    getLeftPlanPntByX = A(i).AXE.PlanSegment.base
                Else
                    getLeftPlanPntByX = A(i).AXE.PlanSegment
                End If
                Exit Function
            End If
        Next

    End Function


    Shared Sub psm_piket_find_duplicate_XY()
        Dim cnt As Integer = 0
        Dim cnt2 As Integer = 0
        Dim ubound1 As Integer = 0
        Dim ubound2 As Integer = 0
        ' The master list collects coincident elevation pickets (ePks) and the slave list collects
        ' planning pickets (pPks); each gets its own count and layer.
        Dim CriticeraPKs_master As New arrPikets
        Dim CriticeraPKs_slave As New arrPikets
        ' Two pickets count as coincident when PntEqual2D accepts them with this 0.1 tolerance.
        Dim DoPusk_m As Double = 0.1
        ' Any exception ends the whole routine silently, so the prompts below may never appear.
        Try
            ubound1 = UBound(obmevel.psm_knl.psm_Global.psm_Vars.LocalRange, 1)
            ubound2 = UBound(obmevel.psm_knl.psm_Global.psm_Vars.LocalRange, 2)
            Dim i, j As Integer
            ' Each cell of the LocalRange grid is checked on its own, so pickets are compared only
            ' with others in the same cell.
            For i = 0 To ubound1
                For j = 0 To ubound2
                    If Not obmevel.psm_knl.psm_Global.psm_Vars.LocalRange(i, j) Is Nothing Then
                        'проверяем Пикеты Начал
                        If Not obmevel.psm_knl.psm_Global.psm_Vars.LocalRange(i, j).ePks Is Nothing Then
                            Dim pks_b As arrPikets
                            pks_b = obmevel.psm_knl.psm_Global.psm_Vars.LocalRange(i, j).ePks
                            Dim i1, j1 As Integer
                            For i1 = 0 To pks_b.Count - 1
                                ' Each pair is visited once (j1 > i1) and the later picket is
                                ' recorded, with FindById preventing repeats. For three coincident
                                ' points A, B, C, the pair A,B adds B, A,C adds C, and B,C adds
                                ' nothing, so cnt ends at 2.
                                For j1 = i1 + 1 To pks_b.Count - 1
                                    Dim pk1 As piket = pks_b(i1)
                                    Dim pk2 As piket = pks_b(j1)
                                    If Not pk1 Is Nothing And Not pk2 Is Nothing Then
                                        If pk1.PntEqual2D(pk2, 0, DoPusk_m) Then
                                            If CriticeraPKs_master.FindById(pk2.ID) Is Nothing Then
                                                CriticeraPKs_master.Add(pk2)
                                                cnt = cnt + 1
                                            End If
                                        End If
                                    End If

                                Next
                            Next
                        End If
                        If Not obmevel.psm_knl.psm_Global.psm_Vars.LocalRange(i, j).pPks Is Nothing Then
                            Dim pks_b As arrPikets
                            pks_b = obmevel.psm_knl.psm_Global.psm_Vars.LocalRange(i, j).pPks
                            Dim i1, j1 As Integer
                            For i1 = 0 To pks_b.Count - 1
                                For j1 = i1 + 1 To pks_b.Count - 1
                                    Dim pk1 As piket = pks_b(i1)
                                    Dim pk2 As piket = pks_b(j1)
                                    If Not pk1 Is Nothing And Not pk2 Is Nothing Then
                                        If pk1.PntEqual2D(pk2, 0, DoPusk_m) Then
                                            If CriticeraPKs_slave.FindById(pk2.ID) Is Nothing Then
                                                CriticeraPKs_slave.Add(pk2)
                                                cnt2 = cnt2 + 1
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    End If

                Next
            Next

            ' Nothing changes in the drawing unless the user answers Yes; the recorded pickets are
            ' then moved to the named layer.
            If cnt > 0 Then
                Dim Layer As String = "_PSM_TEMP_PIKET"
                If psm_Msg_Box("Число случаев совпадания отметок " & vbNewLine & _
                               "по координатам (X,Y) на чертеже плана равно: " & cnt.ToString & vbNewLine & _
                               "Разместить эти отметки в слой " + """" + Layer + """" + "?", MsgBoxStyle.YesNo, "ПС Профиль") = MsgBoxResult.Yes Then

                    ObjAcfNet.acadnet_primitive_setLayer_ArrayObj(CriticeraPKs_master, Layer)

                End If

            End If

            ' Planning marks get a separate prompt and a separate layer, so the two kinds stay
            ' apart.
            If cnt2 > 0 Then
                Dim Layer As String = "_PSM_TEMP_PIKET_RED"
                If psm_Msg_Box("Число случаев совпадания отметок планировки " & vbNewLine & _
                               "по координатам (X,Y) на чертеже плана равно: " & cnt2.ToString & vbNewLine & _
                               "Разместить эти отметки в слой " + """" + Layer + """" + "?", _
                               MsgBoxStyle.YesNo, "ПС Профиль") = MsgBoxResult.Yes Then

                    ObjAcfNet.acadnet_primitive_setLayer_ArrayObj(CriticeraPKs_slave, Layer)

                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    Shared Function Trassa_Generate_planPikets(ByVal trs As Trassa) As arrPikets
        Dim Results As New arrPikets
        Dim lastPlanPik As piket = Nothing
        ' Reset puts the enumerator back to the start, so every axis node is returned even if AXE
        ' was enumerated before.
        trs.AXE.Reset()

        ' Every node is added in axis order, and lastPlanPik keeps the base of the latest node
        ' that has one.
        Do While trs.AXE.MoveNext()
            Results.Add(trs.AXE.Current)
            If Not trs.AXE.Current.base Is Nothing Then
                lastPlanPik = trs.AXE.Current.base
            End If
        Loop

        ' lastPlanPik only flags that some node had a base. Once MoveNext has returned False,
        ' AXE.Current holds the last point of the axis, and that is added.
        If Not lastPlanPik Is Nothing Then 'последний пикет
            Results.Add(trs.AXE.Current)
        End If

        Return Results
    End Function

    Shared Function Trassa_Generate_PiketName(ByVal trs As Trassa, ByVal p_plan As piket, _
                                        Optional ByVal trb As Communic = Nothing, Optional ByVal is05 As Boolean = False) As String

        ' The return value starts as the route index and is rebuilt below.
        Trassa_Generate_PiketName = trs.INDEX_PIK

        ' pknum is the distance along the route to the plan point; dobavkaLEN then shifts it to
        ' the displayed chainage.
        Dim pknum As Double = trs.Get_Len_ByPlanPnt(p_plan)
        Dim pknum_int As Integer

        Dim pknum_int_05 As Double 'объявление дробной части линии
        'за основу пк берем с метрами и дробной частью
        Dim pk_ob = pknum + trs.dobavkaLEN
        ' The station number is the whole hundreds of the absolute chainage, e.g. pk_ob = 834.43
        ' gives pknum_int = 8 and a remainder of 34.43.
        pknum_int = Math.Floor(Math.Abs(pk_ob) / 100) 'целая часть
        pknum_int_05 = (pk_ob) - pknum_int * 100

        'ПК08+099.43 arg4
        Dim arg4 As String = ""
        ' The "+remainder" part appears only when the remainder is at least 0.1 and the chainage
        ' is positive, so 800.05 is shown as plain ПК8.
        If pknum_int_05 >= 0.1 And pk_ob > 0 Then
            Dim dx_ost As Double = pk_ob - pknum_int * 100
            ' With is05, the remainder is first rounded by NUM_ROUND_TYPE, then formatted with
            ' F_LEN_PR.
            If is05 Then dx_ost = NUM_ROUND_TYPE(dx_ost)
            arg4 = "+" + Format(dx_ost, F_LEN_PR)
        End If

        Dim arg3 As String = "ПК" + pknum_int.ToString

        Dim str4 As String = OtherNamePiket(trs, trb, pknum)
        ' In the default layout the index is wrapped in "^" separators between the station number
        ' and the remainder, e.g. "ПК8^index^+34.43" followed by any casing or transition text.
        Trassa_Generate_PiketName = arg3 + "^" + Trassa_Generate_PiketName + "^" + arg4 + str4

        ' In this layout the index comes before the station expression, and str4 still follows
        ' it.
        If Not psm_Global.psm_Vars.psmSettings Is Nothing AndAlso psm_Global.psm_Vars.psmSettings.Oforml_piket_index = "перед выражением ПК" Then
            Trassa_Generate_PiketName = trs.INDEX_PIK + "ПК" + pknum_int.ToString + arg4 + str4
        End If

    End Function

    ' Trb - трубопровод.начинающийся с основного пикета или на основном пикете
    Shared Function OtherNamePiket(ByRef trs As Trassa, ByRef trb As Communic, ByVal Piklen As Double) As String
        ' The result stays empty unless trb is given on a gas route and one of the cases below
        ' applies.
        OtherNamePiket = ""

        'ЭТО функция связана с газопроводом
        If Not trb Is Nothing And trs.IsGAZ Then

            ' Neighbours are taken one pipe back and one pipe forward along the route.
            Dim trb_prev, trb_next As Communic
            trb_prev = trb.GetPrevTrb(1)
            trb_next = trb.GetNextTrb(1)
            ' A route's first pipe with a casing is labelled as the casing start. Later checks
            ' overwrite this text, so the last matching case wins.
            If trb_prev Is Nothing And ISPRFUT(trb) Then
                OtherNamePiket = " начало футляра ∅" & (trb.prFut.GetDF)
            End If


            If Not trb_prev Is Nothing Then
                Dim ProjectDiaTrubPrev = trb_prev.GetProjectDia
                Dim ProjectDiaTrub = trb.GetProjectDia
                Dim BeginPikFromPikMain As Boolean
                ' SpecDia produces the "larger/smaller" diameter text used in both transition
                ' labels.
                Dim SpecDiaStr As String = SpecDia(ProjectDiaTrubPrev, ProjectDiaTrub)

                'проверяем. начинается ли трубопровод с пикета с основным
                BeginPikFromPikMain = (Math.Round(Piklen, 2) = Math.Round(trb.AXE.base.x, 2))

                ' Joint labels apply only when the station does not sit on the pipe's base x (both
                ' rounded to 2 decimals). A material change gives the joint label; otherwise only
                ' a diameter change gives the transition label.
                If Not BeginPikFromPikMain Then
                    If trb_prev.Mater <> trb.Mater Then
                        OtherNamePiket = " (неразъемное соединение " & SpecDiaStr & ")"
                    Else
                        If ProjectDiaTrubPrev <> ProjectDiaTrub Then
                            OtherNamePiket = " (переход " & SpecDiaStr & ")"
                        End If
                    End If
                End If

                ' A casing that starts at this pipe is labelled only while the station lies before
                ' the pipe's base x.
                If Not ISPRFUT(trb_prev) And ISPRFUT(trb) Then
                    If Piklen < trb.AXE.base.x Then
                        OtherNamePiket = " начало футляра ∅" & (trb.prFut.GetDF)
                    End If
                End If

                ' When the previous pipe had a casing and this one does not, the label reports the
                ' previous casing's end with its diameter.
                If Not ISPRFUT(trb) And ISPRFUT(trb_prev) Then
                    OtherNamePiket = " конец футляра ∅" & (trb_prev.prFut.GetDF)
                End If
            End If

            ' A cased pipe whose base x equals the station (to 2 decimals) is labelled as the
            ' casing end; being last, this check overrides every earlier label.
            If ISPRFUT(trb) Then
                If Math.Round(Piklen, 2) = Math.Round(trb.AXE.base.x, 2) Then
                    OtherNamePiket = " конец футляра ∅" & (trb.prFut.GetDF)
                End If
            End If
        End If

    End Function

    Shared Function ISPRFUT(ByVal trb As Communic) As Boolean
        ' trb must not be Nothing here; callers check the pipe before passing it in.
        ISPRFUT = (Not trb.prFut Is Nothing AndAlso trb.prFut.GetDF > 0)
    End Function

    ''' <summary>
    ''' The larger diameter always comes first: SpecDia(63, 110) and SpecDia(110, 63) both give
    ''' "110/63", and equal diameters give a single number, converted implicitly to text.
    ''' </summary>
    Shared Function SpecDia(ByVal D1 As Integer, ByVal D2 As Integer) As String

        If D1 > D2 Then
            SpecDia = D1.ToString + "/" + D2.ToString
        ElseIf D1 = D2 Then
            SpecDia = D1
        Else
            SpecDia = D2.ToString + "/" + D1.ToString
        End If
    End Function

    Shared Function get_StandartPikNum_ByLen(ByVal trs As Trassa, ByVal defNum As String,
                                ByVal lenpik As Double, Optional ByVal isGNGGAZ As Boolean = False,
                                Optional ByVal DobLen As Double = 0, Optional ByVal anyType As Boolean = False) As String

        ' By default the trimmed index is wrapped in "^" markers; the "перед выражением ПК"
        ' setting uses the bare index, placed before "ПК".
        Dim Prefix = "^" + trs.INDEX_PIK.Trim + "^"
        If Not psm_Global.psm_Vars.psmSettings Is Nothing AndAlso psm_Global.psm_Vars.psmSettings.Oforml_piket_index = "перед выражением ПК" Then
            Prefix = trs.INDEX_PIK.Trim
        End If

        ' DobLen shifts the length before any rounding, so the station reflects the offset
        ' chainage.
        lenpik = lenpik + DobLen


        ' A blank or "-1" index removes the prefix in either layout.
        If trs.INDEX_PIK.Trim = "" Or trs.INDEX_PIK.Trim = "-1" Then
            Prefix = ""
        End If

        Try

            ' Only water, pressure sewer and gas routes, or calls with isGNGGAZ or anyType set,
            ' are formatted; everything else, and any exception, falls through to defNum.
            If trs.TypeComm = "Водопровод" Or trs.TypeComm = "Напорная канализация" Or trs.TypeComm = "Газопровод" Or isGNGGAZ Or anyType Then
                ' Rounding happens before the hundreds division. 1249.7 gives pkik 12 and
                ' remainder 49.7, while 1299.6 rounds to 1300, giving pkik 13 and remainder -0.4,
                ' which fails the > 0.01 test and prints as plain ПК13.
                Dim pkik As Integer = Math.Round(lenpik) \ 100

                Dim IsDrob As Boolean = (Math.Round((lenpik - pkik * 100), 1) > 0.01)
                Dim Drob As String = ""

                ' The remainder uses F_LEN_PR, with its decimal point replaced by a comma.
                If IsDrob Then Drob = "+" & Replace(Format(lenpik - pkik * 100, F_LEN_PR), ".", ",")
                ' Default layout puts the prefix after the number, e.g. "ПК12^index^+49,7…"; the
                ' setting below moves the prefix in front.
                Dim Res As String = "ПК" & pkik.ToString + Prefix + Drob

                If Not psm_Global.psm_Vars.psmSettings Is Nothing AndAlso psm_Global.psm_Vars.psmSettings.Oforml_piket_index = "перед выражением ПК" Then Res = Prefix + "ПК" & pkik.ToString + Drob

                Return Res
            End If
        Catch ex As Exception

        End Try

        Return defNum


    End Function

    Shared Function psm_IsConnect(ByVal Trs As Trassa, ByVal trb As Communic, _
                           ByVal right As Boolean, ByVal OnlyTypeTrs As Boolean, _
                           ByRef CntTrs As Trassa, _
                           ByRef CntPik As piket, _
                           ByRef RetDia As Integer, _
                           ByRef Vector As Integer) As Boolean
        Dim Dopusk_m As Double = 0.1 'm допуск ближе 10 см

        ' With right set, the pipe segment's base end is tested; otherwise its own point is
        ' tested.
        Dim trb_planPik As piket = trb.AXE.PlanSegment
        Dim CntLimit As Integer = Trs.Pereses.Count - 1

        For i = 0 To CntLimit
            Dim CntTrb As Communic
            CntTrb = Trs.Pereses(i)

            ' With OnlyTypeTrs, only crossings whose route has the same type as the global
            ' ActiveTrassa are tested, not the type of Trs.
            If Not CntTrb Is Nothing AndAlso Not CntTrb.MyTrassa Is Nothing AndAlso _
                (CntTrb.MyTrassa.TypeComm = ActiveTrassa.TypeComm Or Not OnlyTypeTrs) Then

                Dim pkp As piket = CntTrb.AXE.PlanSegment

                If Not pkp Is Nothing Then
                    If right Then
                        ' A match means the chosen end lies within 0.1 of either end of the
                        ' crossing's plan segment.
                        Dim CheckRes As Boolean = trb_planPik.base.Pnt_Dopusk_2D(pkp, Dopusk_m, False)
                        Dim CheckRes_b As Boolean = trb_planPik.base.Pnt_Dopusk_2D(pkp.base, Dopusk_m, False)
                        If CheckRes Or CheckRes_b Then
                            ' Vector is PntStatus1's side result for the crossing's far end
                            ' relative to this segment; if both ends match, the second assignment
                            ' wins.
                            If CheckRes Then Vector = PntStatus1(trb_planPik, trb_planPik.base, pkp.base) 'По траектории() трассы
                            If CheckRes_b Then Vector = PntStatus1(trb_planPik, trb_planPik.base, pkp)  'по траектории противоположной трассы
                            CntTrs = CntTrb.MyTrassa
                            CntPik = trb_planPik.base
                            ' If maxDia_peres throws, RetDia keeps whatever value it had before.
                            Try
                                RetDia = CntTrb.maxDia_peres
                            Catch ex As Exception

                            End Try
                            ' Only a route without RemoteSolution stops the search with True.
                            ' Otherwise scanning continues with the out values left set, and if no
                            ' other match stops it, the function returns False.
                            If Not CntTrs.RemoteSolution Then Return True
                        End If
                    Else
                        Dim CheckRes As Boolean = trb_planPik.Pnt_Dopusk_2D(pkp, Dopusk_m, False)
                        Dim CheckRes_b As Boolean = trb_planPik.Pnt_Dopusk_2D(pkp.base, Dopusk_m, False)

                        If CheckRes Or CheckRes_b Then
                            If CheckRes Then Vector = PntStatus1(trb_planPik, trb_planPik.base, pkp.base)
                            If CheckRes_b Then Vector = PntStatus1(trb_planPik, trb_planPik.base, pkp)
                            CntTrs = CntTrb.MyTrassa
                            CntPik = trb_planPik
                            Try
                                RetDia = CntTrb.maxDia_peres
                            Catch ex As Exception

                            End Try
                            If Not CntTrs.RemoteSolution Then Return True
                        End If

                    End If
                End If
            End If
        Next

    End Function

    Shared Function Axe_In_Axe(ByVal ln_master As piket, ByVal lnSlave As piket,
                               ByVal PrevLn_master As piket, ByVal NextLn_master As piket) As Boolean
        Try
            ' Both segments are rebuilt as fresh two-point lines from x and y alone before
            ' comparison.
            Dim ln_master_2 As piket = MakeLine(New piket(ln_master.x,
                                                           ln_master.y, Nothing, Nothing, Nothing, Nothing, ""),
                                                 New piket(ln_master.base.x,
                                                           ln_master.base.y, Nothing, Nothing, Nothing, Nothing, ""))

            Dim lnSlave_2 As piket = _
                MakeLine(New piket(lnSlave.x, lnSlave.y, Nothing, Nothing, Nothing, Nothing, ""), New piket(lnSlave.base.x, lnSlave.base.y, Nothing, Nothing, Nothing, Nothing, ""))
            ' An exact match of the rebuilt lines returns at once. Otherwise the original slave
            ' segment is compared with the master's neighbouring segments.
            Dim inrelCase = ln_master_2.EqualLine(lnSlave_2, 0, False)
            If Not inrelCase Then
                If Not PrevLn_master Is Nothing Then 'совпадение с предыдущим(имрет значение если утку ведем на ось трубы)
                    Dim prev2D = lnSlave.EqualLine(PrevLn_master, 0, False)
                    If prev2D Then Return True
                End If

                If Not NextLn_master Is Nothing Then 'совпадение со следующим(имрет значение если утку ведем на ось трубы)
                    Dim prev2D = lnSlave.EqualLine(NextLn_master, 0, False)
                    If prev2D Then Return True
                End If

                ' Containment in either direction also counts: both slave ends on the master line,
                ' or both master ends on the slave line, as judged by InLine.
                Return (ln_master_2.InLine(lnSlave_2, Nothing, 0) And ln_master_2.InLine(lnSlave_2.base, Nothing, 0)) Or (lnSlave_2.InLine(ln_master_2, Nothing, 0) And lnSlave_2.InLine(ln_master_2.base, Nothing, 0))
            Else
                Return inrelCase
            End If

        Catch ex As Exception
            ' Any exception, such as a segment without a base, is treated as no match.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Возврат каталогаf по имени
    ''' </summary>
    Shared Function Get_DB_Catalog_ByName(ByVal catName As String) As psm_dbCatalog
        Get_DB_Catalog_ByName = Nothing
        If Not psm_Global.psm_Vars.GlobalDB_.GetListGlobalCatalogs Is Nothing Then

            Dim lcat As List(Of psm_dbCatalog) = psm_Global.psm_Vars.GlobalDB_.GetListGlobalCatalogs
            Dim i As Integer

            For i = 0 To lcat.Count - 1
                ' Names are compared case-insensitively through ToUpper, and the first matching
                ' catalog is returned.
                If lcat(i).Name.ToUpper = catName.ToUpper Then
                    Get_DB_Catalog_ByName = lcat(i)
                    Exit For
                End If
            Next
            lcat = Nothing
        End If
        ' A missing catalog, including when the global list itself is Nothing, shows a message and
        ' returns Nothing.
        If Get_DB_Catalog_ByName Is Nothing Then
            psm_Msg_Box("не найден каталог " & vbNewLine & catName, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If

    End Function

End Class
End Namespace
