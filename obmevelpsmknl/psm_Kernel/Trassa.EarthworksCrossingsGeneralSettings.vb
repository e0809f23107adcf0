' Extends Trassa with earthworks volumes for construction sections, a row of evenly spaced free
' cells, links between parallel crossings, and property-grid settings whose getters fill in
' defaults from TypeComm. POS_CALC gets section bounds from CreatePOS_def_Ush. It turns the areas
' from ObjAcfNet.getAreaSec into volumes by multiplying by each section's length, stores the
' sections in pos_uch, totals them into POS_DATA and asks Fmain_ to refresh its list. POS_CALC_V
' always runs POS_CALC_H_SR first on the same section. Set_Parallel_Next_Peres compares each
' crossing only with later entries of Pereses, so its links depend on the order that SortPeresByX
' gives that list.
Imports obmevel.psm_knl.sys_prFilter
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel


    Partial Public Class Trassa
        Inherits sys_filter_propertyBase


        ''' <summary>
        ''' Works on one section: refreshes its mean depth, then derives trench volume from SR_H,
        ''' length and trench width, and base-sand figures from the section's pipe, when the section
        ''' has one.
        ''' </summary>
        Public Sub POS_CALC_V(ByVal pos As obmevel.psm_knl.psm_pos_classes.POS_UCHASTOK)

            ' Must run first so that the section's V_LOC holds a fresh mean depth before the
            ' volumes are derived.
            POS_CALC_H_SR(pos)

            Dim x1 As Double = pos._pos_vkreplenie.X1
            Dim x2 As Double = pos._pos_vkreplenie.X2

            ' Section length along the profile; the volumes below are this length times an area or
            ' a depth.
            Dim L As Double = x2 - x1

            ' Width is divided by 1000 before use, e.g. SR_H 2, L 10 and Transh_Width 800 give 2 *
            ' 10 * 0.8 = 16.
            Dim Vry As Double = pos._pos_vkreplenie.SR_H * L * (pos.KREPL.Transh_Width / 1000)


            Dim S_pesok_osnov As Integer = 0
            Dim V_pesok_osnov As Double = 0

            ' Without a pipe the base-sand figures stay at zero.
            If Not pos.KREPL.MyTechTrb Is Nothing Then
                Dim commKr_osnov As Communic = pos.KREPL.MyTechTrb
                Dim krepl As psm_uni_Sec.psm_Universal_Sec = commKr_osnov.GetSecObj

                If Not krepl Is Nothing Then
                    ' Base-sand term is the pipe section's S_pesok_osnovanie times the section
                    ' length; it stays zero when the pipe has no section object.
                    S_pesok_osnov = ((krepl.S_pesok_osnovanie * L))
                End If

                Dim S_osn As Double = 0
                Dim S_ryt As Double = 0
                Dim S_peresyp As Double = 0
                Dim S_zry As Double = 0
                ' The four zeroed areas are passed in so that getAreaSec can fill them; here only
                ' its returned total area is used.
                Dim S_sec As Double = ObjAcfNet.getAreaSec(commKr_osnov, S_osn, S_ryt, S_peresyp, S_zry)
                ' Total section area times length, less the base-sand term found above.
                V_pesok_osnov = S_sec * L - S_pesok_osnov
            End If


            Dim S_pesok_perekr As Double = 1

            Dim V_grunt As Double = Vry - V_pesok_osnov - S_pesok_osnov - S_pesok_perekr

        End Sub

        ''' <summary>
        ''' Mean cover depth of a section: samples the span every 0.5 units, takes relief height
        ''' minus trench-bottom height at each sample, and averages only the samples where both
        ''' heights exist.
        ''' </summary>
        Public Sub POS_CALC_H_SR(ByVal pos As obmevel.psm_knl.psm_pos_classes.POS_UCHASTOK)

            Dim x1 As Double = pos._pos_vkreplenie.X1

            Dim x2 As Double = pos._pos_vkreplenie.X2

            Dim sum As Double = 0
            Dim sum_index As Integer = 0
            ' The For loop with a Double step includes x2 when it is reached exactly, e.g. x1 10
            ' and x2 11 give samples at 10, 10.5 and 11.
            Dim Step_ As Double = 0.5

            ' A section with no pipe gets no samples, so its stored depth stays as it was.
            If pos.KREPL.MyTechTrb Is Nothing = False Then

                Dim techTrb As Communic = pos.KREPL.MyTechTrb

                For px As Double = x1 To x2 Step Step_
                    ' The relief is read at the sample scaled by ms.x, while the trench bottom
                    ' below is looked up with the unscaled position.
                    Dim y As piket = Me.RelefLines(0).pGetCurrentH(px * ms.x, False)
                    If y Is Nothing = False Then


                        Dim p As piket = techTrb.NizTrnByX(px)
                        If p Is Nothing = False Then
                            ' E.g. relief 100 and bottom 98 at all three samples give sum 6 over 3
                            ' samples, a mean depth of 2.
                            sum = sum + (y.H1.H - p.H1.H)
                            sum_index += 1
                        End If

                    End If

                Next

            End If

            ' With no usable samples the stored value is left unchanged instead of dividing by
            ' zero.
            If sum_index > 0 Then

                ' V_LOC is read into a local, changed and written back through SetV_LOC, so the
                ' new depth reaches the section only through that call.
                Dim r4 As pos_VData = pos.V_LOC
                r4._H_SR = sum / sum_index
                pos.SetV_LOC(r4)

            End If

        End Sub

        ''' <summary>
        ''' Rebuilds every construction section of this trassa from scratch: resets pos_uch and
        ''' pos_zems, builds one POS_UCHASTOK per section definition with its volumes, then sums
        ''' them into POS_DATA.
        ''' </summary>
        Public Sub POS_CALC()

            Dim pos_uchastok_definition As New List(Of psm_pos_classes.LocalPOS)

            ' Bounds are built for psm_Vars.ActiveTrassa, not for Me. On failure only a message is
            ' shown and the method goes on with whatever definitions the list holds.
            If psm_pos_classes.psm_pos_function.CreatePOS_def_Ush(psm_Vars.ActiveTrassa, pos_uchastok_definition) = False Then
                MsgBox("Ошибка 701. Не могу расчитать участки ПОС." & vbNewLine &
                       "Проверьте, заданы ли поперечные сечения всем участкам.")
            End If


            Dim dateKrepl As New List(Of psm_pos_classes.Data_Kreplenie)


            ' pos_uch is created on first use and cleared afterwards, so callers always see only
            ' the sections of this run.
            If pos_uch Is Nothing Then
                pos_uch = New List(Of psm_pos_classes.POS_UCHASTOK)
            Else
                pos_uch.Clear()
            End If
            pos_zems.Clear()


            ' Rebuilds pos_zems from PosContolrH right after it is cleared.
            MakeLine_Zem_BLK(PosContolrH, pos_zems)


            ' Without ObjAcfNet no areas can be obtained, so the method stops with pos_uch empty,
            ' POS_DATA untouched and the form not refreshed.
            If ObjAcfNet Is Nothing Then
                Exit Sub
            End If


            For idx As Integer = 0 To pos_uchastok_definition.Count - 1


                Dim x1 As Double = pos_uchastok_definition(idx).x1
                Dim x2 As Double = pos_uchastok_definition(idx).x2
                Dim mycomm As Communic = pos_uchastok_definition(idx).Trb
                Dim hsr As Double = pos_uchastok_definition(idx).Hsr


                ' Data_Kreplenie gets the definition's depth, this trassa, the pipe and the
                ' bounds, and supplies the length used for all volumes below.
                Dim dKrepl As New psm_pos_classes.Data_Kreplenie(hsr, Me, mycomm, x1, x2)

                Dim Len_m As Double = dKrepl.LenUch


                Dim S_pesok_osnov As Double = 0
                Dim S_ryt As Double = 0
                Dim S_peresyp As Double = 0
                Dim S_zry As Double = 0


                ' getAreaSec returns the total area and fills the base-sand, S_ryt, S_peresyp and
                ' S_zry areas through the variables passed in.
                Dim S_sec As Double = ObjAcfNet.getAreaSec(mycomm, S_pesok_osnov, S_ryt, S_peresyp, S_zry)
                ' Every volume is its area times LenUch, e.g. an area of 1.5 over 20 m gives 30.
                Dim V_pesok_osnov As Double = S_pesok_osnov * Len_m
                Dim V_ryt As Double = S_ryt * Len_m
                Dim V_2 As Double = S_peresyp * Len_m
                Dim V_zgunt As Double = S_sec * Len_m
                Dim Vry As Double = S_zry * Len_m


                ' The constructor takes the volumes in this order: total, S_peresyp, S_ryt, base
                ' sand, S_zry, then the fastening data.
                Dim r As New pos_VData(V_zgunt, V_2, V_ryt, V_pesok_osnov, Vry, dKrepl)

                Dim uch As New psm_pos_classes.POS_UCHASTOK(r, dKrepl)
                pos_uch.Add(uch)

            Next

            ' The totals over all sections (mean depth weighted by length), shown with every section.
            Dim vAll As New pos_VData(0, 0, 0, 0, 0, 0)
            ' Length accumulator used to weight each section's mean depth by its length.
            Dim lenAll As Double = 0
            For Each u As psm_pos_classes.POS_UCHASTOK In pos_uch
                vAll._V_VG += u._pos_v._V_VG
                vAll._V_ZP += u._pos_v._V_ZP
                vAll._V_ZE += u._pos_v._V_ZE
                vAll._V_PS += u._pos_v._V_PS
                vAll._V_OB += u._pos_v._V_OB
                ' Depth is added as depth times length, e.g. sections of 10 m at 2 and 30 m at 3
                ' add up to 110 over 40 m.
                vAll._H_SR += u._pos_v._H_SR * u.KREPL.LenUch
                lenAll += u.KREPL.LenUch
                u._pos_v_All = vAll
            Next
            ' Divides back to a weighted mean, 110 / 40 = 2.75 in that case; with no sections or
            ' zero total length the depth stays 0.
            If lenAll > 0 Then vAll._H_SR /= lenAll

            ' POS_DATA is a new empty section that only carries the totals.
            POS_DATA = New psm_pos_classes.POS_UCHASTOK
            POS_DATA._pos_v_All = vAll

            ' The section list on the main form is refreshed only when the form exists.
            If Not Fmain_ Is Nothing Then
                Fmain_.POS_UPDATE_LIST_UCHASTOK(Me)
            End If

        End Sub


        ''' <summary>
        ''' XmlIgnore keeps these out of the saved data, and Browsable(False) hides them from the
        ''' property grid.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore> <ComponentModel.Browsable(False)> Public Property acadSloy() As String

        <ComponentModel.Browsable(False)> <System.Xml.Serialization.XmlIgnore> Public Property MyTreeNode() As System.Windows.Forms.TreeNode


        ''' <summary>
        ''' Hidden from the property grid but still serialized, since it has no XmlIgnore.
        ''' </summary>
        <ComponentModel.Browsable(False)> Public Property gnb_Datas() As List(Of GNB_Data)


        <ComponentModel.Browsable(False)>
        <ComponentModel.DisplayName("Кол-во труб")>
        <ComponentModel.Category(" Общие")>
        <ComponentModel.Description("Количество труб в сечении (число от 1 до 32)")>
        Public Property TrbCountSec() As Integer
            Get
                Return Cnt_Trb
            End Get
            Set(ByVal value As Integer)
                ' Values outside 1 to 32 are ignored without an error, so Cnt_Trb keeps its
                ' previous value.
                If value > 0 And value <= 32 Then
                    Cnt_Trb = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' True only for the two listed TypeComm values, telephone and cable ducts.
        ''' </summary>
        Public Function isBlockKabKanaliz() As Boolean
            Return TypeComm = "Телефонная канализация" Or TypeComm = "Кабельная канализация"
        End Function


        ''' <summary>
        ''' Builds in ret the X span between the two pits from GetMaxAndMinKotlovan, widened by kx
        ''' on each side, and returns False when there is no such span.
        ''' </summary>
        Public Function GNB_GetDistantion_Pikets(ByRef ret As piket, ByVal kx As Double) As Boolean

            Dim kotlovan1 As ObjPoverh = Nothing
            Dim kotlovan2 As ObjPoverh = Nothing

            Dim mp As Double = 0


            ' Start values that fail the test below when GetMaxAndMinKotlovan returns False, so
            ' ret is then left unchanged.
            Dim lc2_X1 As Double = Double.MaxValue

            Dim lc1_x2 As Double = 0

            If Me.GetMaxAndMinKotlovan(kotlovan1, kotlovan2) Then
                ' Each pit uses the farther of its two ends on the side facing the other pit: the
                ' larger X of kotlovan2 and the smaller X of kotlovan1.
                lc2_X1 = Math.Max(kotlovan2.ProfPos.base.X, kotlovan2.ProfPos.X)
                lc1_x2 = Math.Min(kotlovan1.ProfPos.base.X, kotlovan1.ProfPos.X)
            End If


            If lc1_x2 > lc2_X1 Then
                ' E.g. kotlovan2 ending at 25, kotlovan1 starting at 80 and kx 2 give a piket from
                ' 23 to 82.
                ret = New piket(lc2_X1 - (1 * kx), lc1_x2 + (1 * kx), Nothing, Nothing, Nothing, Nothing, "")
                Return True
            End If

            Return False

        End Function




        ''' <summary>
        ''' Output of Get_free_cell; only the X of each entry is set, Y is always 0.
        ''' </summary>
        <ComponentModel.Browsable(False)> <System.Xml.Serialization.XmlIgnore> Public Property FreeRects As List(Of piket)

        ''' <summary>
        ''' Fills FreeRects with the centres of as many whole cells of width D_STD as fit between
        ''' each pair of adjacent HarPnts, centring each row within its span.
        ''' </summary>
        Public Sub Get_free_cell(ByVal D_STD As Double)

            If FreeRects Is Nothing Then FreeRects = New List(Of piket)
            FreeRects.Clear()


            With HarPnts
                For idx As Integer = 0 To .Count - 2
                    Dim Pik1 As piket = .Item(idx)
                    Dim Pik2 As piket = .Item(idx + 1)

                    Dim len_ As Double = Pik2.X - Pik1.X
                    ' Only whole cells count; a span shorter than D_STD, or a negative span when
                    ' the points are out of order, gives no cells.
                    Dim SW_Cnt As Integer = Math.Truncate(len_ / D_STD)

                    If SW_Cnt > 0 Then
                        ' Margin left on each side once the whole cells are placed, so the row of
                        ' cells is centred in the span.
                        Dim X As Double = (len_ - SW_Cnt * D_STD) / 2

                        For j As Integer = 0 To SW_Cnt - 1


                            ' E.g. points at 0 and 10 with D_STD 3 give 3 cells, a margin of 0.5
                            ' and centres at 2, 5 and 8.
                            Dim PointX As Double = Pik1.X + X + (D_STD / 2) + j * D_STD


                            FreeRects.Add(New piket(PointX, 0, Nothing, Nothing, Nothing, Nothing, ""))


                        Next
                    End If

                Next
            End With

        End Sub


        'Поиск соседнего объекта в пересечении и ажжайнение цепочки соседей.

        Public Sub Set_Parallel_Next_Peres()

            ' Links from a previous run are dropped first, so only this pass decides the links.
            For Each item As Communic In Pereses
                item.cmmNext = Nothing
            Next


            Dim idx As Integer = 0
            Dim idx_outer As Integer = 0


            ' After a link is set, control jumps back here with the same index; the inner loop
            ' then skips every candidate because cmmNext is set, and the index moves on. Each
            ' crossing thus gets at most one link.
            While idx < Pereses.Count
repeatstep:
                Dim Comm As Communic = Pereses(idx)

                idx_outer = idx

                Dim ppos_Crs As piket = Comm.CrossPik

                ' Only project crossings are linked, and only to later entries of Pereses of the
                ' same network type on the same axis.
                If Comm.IsProject = True Then

                    For idx2 As Integer = idx + 1 To Pereses.Count - 1

                        Dim OuterComm As Communic = Pereses(idx2)

                        If OuterComm.IsProject = True AndAlso (OuterComm.MyTrassa.TypeComm = Comm.MyTrassa.TypeComm And OuterComm.MyTrassa.AXE.ID = Comm.MyTrassa.AXE.ID) _
                           AndAlso Comm.cmmNext Is Nothing Then

                            Dim p As piket = OuterComm.CrossPik

                            Dim peres_piket As piket = psm_User.functions.MakeLine(ppos_Crs, p)

                            Dim prc As Integer = 5
                            Dim mst As Double = ms.x
                            ' Crossing positions are scaled by ms.x and, like the pipe bounds,
                            ' rounded to 5 decimals so that the range test below is not upset by
                            ' tiny differences.
                            Dim Comm_dX1 As Double = Math.Round(Comm.ProfPos.X / mst, prc)
                            Dim OuterComm_dX2 As Double = Math.Round(OuterComm.ProfPos.X / mst, prc)

                            ' Slots 0 and 1 hold this trassa's plan segments at the first
                            ' crossing, slots 2 and 3 at the second; slot 1 or 3 is filled only
                            ' when the pipe right after the first match also contains the point,
                            ' which happens at a shared segment end.
                            Dim rz_lst(3) As piket
                            Dim has_g1 As Boolean = False
                            Dim has_g2 As Boolean = False

                            Dim g1_overload As Boolean = False
                            Dim g2_overload As Boolean = False



                            For Each c As Communic In Trubs

                                Dim tX1 As Double = Math.Round(c.AXE.X, prc)
                                Dim tX2 As Double = Math.Round(c.AXE.base.X, prc)

                                ' After slot 0 is filled, only the next pipe is tested for slot 1;
                                ' the overload flag then stops any further tests for that slot.
                                If rz_lst(0) Is Nothing Then

                                    If (Comm_dX1 >= tX1 And Comm_dX1 <= tX2) Then
                                        rz_lst(0) = c.AXE.PlanSegment.Copy(False)
                                    End If
                                Else

                                    If rz_lst(1) Is Nothing And g1_overload = False Then

                                        If (Comm_dX1 >= tX1 And Comm_dX1 <= tX2) Then
                                            rz_lst(1) = c.AXE.PlanSegment.Copy(False)
                                        End If
                                    End If
                                    g1_overload = True
                                End If

                                If rz_lst(2) Is Nothing Then
                                    If (OuterComm_dX2 >= tX1 And OuterComm_dX2 <= tX2) Then
                                        rz_lst(2) = c.AXE.PlanSegment.Copy(False)
                                    End If
                                Else

                                    If rz_lst(3) Is Nothing And g2_overload = False Then
                                        If (OuterComm_dX2 >= tX1 And OuterComm_dX2 <= tX2) Then
                                            rz_lst(3) = c.AXE.PlanSegment.Copy(False)
                                        End If
                                    End If

                                    g2_overload = True

                                End If

                                ' The search ends as soon as both crossings have a segment, so a
                                ' neighbour segment is found only if its pipe is reached before
                                ' that.
                                If Not rz_lst(0) Is Nothing And Not rz_lst(2) Is Nothing Then
                                    has_g1 = True
                                    Exit For
                                End If
                            Next

                            ' Also needs a plan segment of the crossed network that contains both
                            ' crossing points within 0.01, so both crossings lie on one straight
                            ' run of that network.
                            For Each c As Communic In Comm.MyTrassa.Trubs
                                Dim p_piket As piket = c.AXE.PlanSegment.Copy(False)
                                If p_piket.InLine(ppos_Crs, Nothing, 0.01) And p_piket.InLine(p, Nothing, 0.01) Then
                                    has_g2 = True
                                    Exit For
                                End If
                            Next

                            ' Any pair of this trassa's segments, one at each crossing, that is
                            ' parallel is enough to link the two crossings.
                            If has_g1 And has_g2 Then

                                'Проверка на параллельность участков трассы

                                If rz_lst(0).isParallelLine(rz_lst(2), rz_lst(2).base, False) Then

                                    ' Stores a copy of the later crossing, not the list entry
                                    ' itself.
                                    Comm.cmmNext = OuterComm.Copy

                                    idx = idx_outer
                                    GoTo repeatstep

                                ElseIf Not rz_lst(1) Is Nothing Then

                                    If rz_lst(1).isParallelLine(rz_lst(2), rz_lst(2).base, False) Then
                                        Comm.cmmNext = OuterComm.Copy
                                        idx = idx_outer
                                        GoTo repeatstep
                                    ElseIf Not rz_lst(3) Is Nothing Then
                                        If rz_lst(1).isParallelLine(rz_lst(3), rz_lst(3).base, False) Then
                                            Comm.cmmNext = OuterComm.Copy
                                            idx = idx_outer
                                            GoTo repeatstep
                                        End If
                                    End If
                                End If

                                ' Remaining pairs use the second segment at the other crossing.
                                If Not rz_lst(3) Is Nothing Then
                                    If Not rz_lst(1) Is Nothing AndAlso rz_lst(3).isParallelLine(rz_lst(1), rz_lst(1).base, False) Then
                                        Comm.cmmNext = OuterComm.Copy
                                        idx = idx_outer
                                        GoTo repeatstep
                                    ElseIf rz_lst(3).isParallelLine(rz_lst(2), rz_lst(2).base, False) Then
                                        Comm.cmmNext = OuterComm.Copy
                                        idx = idx_outer
                                        GoTo repeatstep
                                    End If
                                End If
                            End If
                        End If

                    Next

                End If
                idx = idx + 1
            End While

        End Sub


        ''' <summary>
        ''' Orders Pereses by ascending X through SimpleComparer on GET_X, then swaps neighbours at
        ''' equal X so that a crossing whose profile pipe is the one just before another's comes
        ''' after it.
        ''' </summary>
        Public Sub SortPeresByX()
            Try


                Dim sortedTrb As New ArrayList

                For Each comm_ As Communic In Pereses
                    sortedTrb.Add(comm_)
                Next

                ' Sorting happens in a copy because the list is cleared and refilled from it
                ' afterwards.
                sortedTrb.Sort(New SimpleComparer("GET_X", System.Windows.Forms.SortOrder.Ascending))
                Pereses.Clear()

                For Each comm_ As Communic In sortedTrb
                    Pereses.Add(comm_)
                Next


                ' One pass only: an item swapped forward is then compared with the next one, so a
                ' run of equal X values is only partly reordered.
                For idx As Integer = 0 To Pereses.Count - 2

                    Dim c As Communic = Pereses(idx)

                    Dim c_next As Communic = Pereses(idx + 1)


                    If c.ProfPos.X = c_next.ProfPos.X Then

                        If Not c.MyTrbProfil Is Nothing And Not c_next.MyTrbProfil Is Nothing Then

                            ' The previous pipe of the first crossing's profile is compared with
                            ' the second crossing's profile pipe to decide the swap.
                            Dim c_next_trbprof As Communic = c.MyTrbProfil.GetPrevTrb(1)

                            If Not c_next_trbprof Is Nothing Then
                                If c_next_trbprof.Equals(c_next.MyTrbProfil) Then
                                    Dim tmp As Communic = Pereses(idx)
                                    Pereses(idx) = Pereses(idx + 1)
                                    Pereses(idx + 1) = tmp

                                End If
                            End If

                        End If

                    End If

                Next

            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Kept only in memory: XmlIgnore leaves both out of the saved data.
        ''' </summary>
        <ComponentModel.Browsable(False)> <System.Xml.Serialization.XmlIgnore> Public Property IDKontur As String

        <ComponentModel.Browsable(False)> <System.Xml.Serialization.XmlIgnore> Public Property posData As pos_Data

        <ComponentModel.Browsable(False)> Public Property SelectorT() As String
            Get
                ' An empty value gets a default on read: heating networks get their own name, and
                ' GNB trasses get the first borehole, which wins because it is checked last. Once
                ' set, the default is kept.
                If _Tsel = "" Then

                    If Me.TypeComm = "Теплосеть" Then
                        _Tsel = "Теплосеть"
                    End If

                    If Me.IsGNB = True Then
                        _Tsel = "Скважина №1"
                    End If

                End If

                Return _Tsel
            End Get
            Set(ByVal value As String)
                _Tsel = value

            End Set
        End Property


        ''' <summary>
        ''' Plain wrapper over GGCC, hidden from the property grid.
        ''' </summary>
        <ComponentModel.Browsable(False)> Public Property GNB_CCount As Integer
            Get
                Return GGCC
            End Get
            Set(ByVal value As Integer)
                GGCC = value
            End Set
        End Property

        ''' <summary>
        ''' PikOutMode names this property in its DynamicPropertyFilter with the value True; it is
        ''' True only for water supply and pressure sewer.
        ''' </summary>
        <ComponentModel.Browsable(False)> Public ReadOnly Property ShowSelectPikets()
            Get
                Return TypeComm = "Водопровод" Or TypeComm = "Напорная канализация"
            End Get
        End Property

        <sys_prFilter.DynamicPropertyFilter("ShowSelectPikets", "True")>
        <ComponentModel.Category(" Общие")>
        <ComponentModel.DisplayName("Вывод пикетов")>
        <ComponentModel.Description("Указывает выводить пикеты или номера точек и колодцев")>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        Public Property PikOutMode() As String
            Get
                ' The first read of an empty value stores point and well numbering as the default,
                ' or pikets for water and gas; later reads return the stored value.
                If Me._pikmode = "" Then
                    _pikmode = "Номера точек и колодцев"
                    If TypeComm = "Водопровод" Or TypeComm = "Газопровод" Then
                        _pikmode = "Пикеты"
                    End If
                End If
                Return _pikmode
            End Get
            Set(ByVal value As String)
                _pikmode = value
            End Set

        End Property


        <ComponentModel.DisplayName("Заложение")>
        <ComponentModel.Description("Величина контроля глубины заложения сети, мм.")>
        <ComponentModel.Category(" Общие")>
        Public Property HZalojenieControl() As Short
            Get
                ' A negative value means not set. Heating, water and gas networks get 500, 1800
                ' and 1200 mm on first read; other types keep the negative value.
                If _HZalojenieControl < 0 Then
                    If TypeComm = "Теплосеть" Then
                        _HZalojenieControl = 500

                    ElseIf TypeComm = "Водопровод" Then
                        _HZalojenieControl = 1800

                    ElseIf TypeComm = "Газопровод" Then
                        _HZalojenieControl = 1200
                    End If
                End If

                Return _HZalojenieControl

            End Get
            Set(value As Short)
                _HZalojenieControl = value
            End Set
        End Property


        <ComponentModel.Description("Блокировать решение. Блокированное решение не учитывается в пересечениях с сетями")>
        <ComponentModel.DisplayName("Блокировать")>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        <ComponentModel.Category(" Общие")>
        Public Property peresLock() As String
            Get
                Return _perLock
            End Get
            Set(ByVal value As String)
                ' Setting the value also changes the tree icon: "Да" shows the closed trassa
                ' bitmap, any other value the normal one.
                _perLock = value
                If Not Fmain_ Is Nothing Then

                    Dim myTree As System.Windows.Forms.TreeView = Fmain_.dTree
                    Dim key As Object = IIf(Me.peresLock = "Да", "Trs_close.bmp", "trs.bmp")

                    ' The icon goes on whichever node is selected in Fmain_.dTree, not on
                    ' MyTreeNode, and nothing changes when no node is selected.
                    If Not myTree.SelectedNode Is Nothing Then
                        myTree.SelectedNode.StateImageKey = key
                        myTree.SelectedNode.SelectedImageKey = key
                        myTree.Refresh()
                    End If

                    myTree = Nothing

                End If

            End Set
        End Property


        ''' <summary>
        ''' Zaglushka and type_Connect are shown only where IsGAZ is True.
        ''' </summary>
        <ComponentModel.Category("Геометрия")>
        <ComponentModel.DisplayName("Заглушка")>
        <ComponentModel.Description("Размещение заглушек на трассе")>
        <sys_prFilter.DynamicPropertyFilter("IsGAZ", "True")>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        Public Property Zaglushka() As String
            Get
                Return _Zaglushka
            End Get
            Set(ByVal value As String)
                _Zaglushka = value


            End Set
        End Property


        <ComponentModel.Category("Геометрия")>
        <ComponentModel.Description("Способ подключения/ответвеления от магистрали")>
        <ComponentModel.DisplayName("Подключение")>
        <sys_prFilter.DynamicPropertyFilter("IsGAZ", "True")>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        Public Property type_Connect() As String
            Get
                Return _typeConnect
            End Get
            Set(ByVal value As String)
                _typeConnect = value
            End Set
        End Property


        ''' <summary>
        ''' Also written by the Edit_DobavkaLEN setter, which replaces it with the length parsed
        ''' from the chosen entry, or with 0 when parsing fails.
        ''' </summary>
        <ComponentModel.Category(" Общие")>
        <ComponentModel.Description("Начальная длина пикетирования трассы, м.")>
        <ComponentModel.DisplayName("Начать пикет (указать в метрах)")>
        <ComponentModel.Browsable(True)>
        Public Property dobavkaLEN() As Double
            Get

                Return _dobavkaLEN
            End Get
            Set(ByVal value As Double)
                _dobavkaLEN = value
            End Set
        End Property


        <ComponentModel.Browsable(False)>
        Public Property StartPiket_IDTrassa() As String
            Get

                If _startID <> "" Then
                    ' Reading the ID also refreshes the display text as "[length] name", with the
                    ' other trassa's full length formatted with no decimals, e.g. "[125] Main".
                    ' The text is left as is when the trassa is not found.
                    Dim startTrs As psm_Kernel.Trassa = psm_Vars.PrTrasses.FindById(_startID)
                    If startTrs Is Nothing = False Then
                        _Edit_dobavkaLEN = "[" & Format(startTrs.Get_Len_Full(), 0) & "] " & startTrs.SolutionName
                    End If
                End If


                Return _startID
            End Get
            Set(ByVal value As String)

                _startID = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore>
        <ComponentModel.Description("Начальна длина пикетирования от конца другой трассы. Начальная точка трассы в плане должна совпадать с конечной точкой другой трассы")>
        <ComponentModel.Category(" Общие")>
        <ComponentModel.DisplayName("Начать пикет (от трассы)")>
        <ComponentModel.Browsable(True)>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        Public Property Edit_DobavkaLEN() As String
            Get
                ' Shows a "not chosen" placeholder while empty and stores it, so later reads
                ' return the same text.
                If _Edit_dobavkaLEN = "" Then
                    _Edit_dobavkaLEN = "(не выбрана)"

                End If

                Return _Edit_dobavkaLEN


            End Get
            Set(ByVal value As String)

                Try
                    ' Expects the "[length] name" form made in StartPiket_IDTrassa: the text
                    ' between "[" and "]" becomes the starting length, e.g. "[125] Main" gives
                    ' 125.
                    Dim vl As String = value.Split("]")(0)
                    vl = vl.Split("[")(1)
                    Dim vl_double As Double = psm_atm.psm_sys._CDBL(vl.Trim)
                    _dobavkaLEN = vl_double

                    ' The name is everything after "]" with spaces trimmed.
                    Dim v_name As String = value.Split("]")(1).Trim

                    ' Also sets the global psm_Vars.PrevPiketTrassa, so the choice affects state
                    ' outside this trassa.
                    psm_Vars.PrevPiketTrassa = psm_Vars.PrTrasses.FindByName(v_name)
                    If psm_Vars.PrevPiketTrassa Is Nothing Then
                        MsgBox("Трасса " & v_name & "не найдена")
                        _dobavkaLEN = 0
                        Exit Property
                    End If

                    ' Only a fully parsed and found entry replaces the shown text. For an unknown
                    ' name the length is reset to 0 and the old text stays.
                    _Edit_dobavkaLEN = value
                Catch ex As Exception
                    ' Text without brackets, such as the placeholder, fails on the Split indexing
                    ' and lands here, so choosing it resets the length to 0.
                    _dobavkaLEN = 0
                End Try

            End Set
        End Property

        ''' <summary>
        ''' Negative values are ignored by the setter, and the getter returns the absolute value, so
        ''' the number read back is never negative.
        ''' </summary>
        <ComponentModel.Description("Начать с номера угла поворота")>
        <ComponentModel.Category(" Общие")>
        <ComponentModel.DisplayName("Номер угла")>
        <ComponentModel.Browsable(True)>
        Public Property Start_Num_Ugol() As Short
            Get
                Return Math.Abs(_StartNuUgol)
            End Get
            Set(ByVal value As Short)
                If value >= 0 Then
                    _StartNuUgol = Math.Abs(value)
                End If
            End Set

        End Property

        <ComponentModel.Description("Имя группы профилей для вывода в AutoCAD")>
        <ComponentModel.Category(" Общие")>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        <ComponentModel.DisplayName("Имя группы")>
        Public Property NameGroupe() As String
            Get
                Return _NameGrp
            End Get
            Set(ByVal value As String)
                _NameGrp = value
            End Set
        End Property


        ''' <summary>
        ''' Returns a fixed placeholder name whenever IsValid rejects the stored value.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Property AutorName() As String
            Get
                If Me.IsValid(_AuName) Then
                    Return _AuName
                End If
                Return "автор без имени "
            End Get
            Set(ByVal value As String)
                _AuName = value
            End Set
        End Property

        ''' <summary>
        ''' Plain string wrapper over _AutoUpdate; its choices come from the DynamicPropertyList
        ''' type converter.
        ''' </summary>
        <ComponentModel.DisplayName("Обновление")>
        <ComponentModel.Description("Управление обновлением данных сети на сервере.")>
        <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
        <ComponentModel.Category("Публикация")>
        Public Property AutoUpdate() As String
            Get
                Return _AutoUpdate
            End Get
            Set(ByVal value As String)
                _AutoUpdate = value
            End Set
        End Property

    End Class


End Namespace
