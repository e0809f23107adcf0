' Handles the main form's auto-save timer, the solution-archive tab, a few toolbar commands, the
' commands that shift a selected pipe segment left, right or both ways, and the assembly of a
' route's specification list. The timer walks every route in psm_Vars.PrTrasses and saves archives
' on a per-route interval, then refreshes the archive tab when the saved route is the active one.
' The three move commands share one order: check that the user may select, check that exactly one
' interior segment is selected, read the offset from txtZal, check that neighbouring segments are
' not locked, then call MOVE_PLAN_PNT or MOVE_PLAN_PNT_2 and reselect the segment.
' psm_specification_getTrubs looks at each pipe of a route, sorts the items it finds into separate
' SpecifData lists through SpecAddOrCreateElement (which merges a new item into an existing entry
' that ParCompare matches), then writes the lists into one string list in a fixed order.
Imports obmevel.psm_atm
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports System.Math
Imports psm_dc
Imports obmevel.psm_knl.psm_meny


Partial Public Class FrmMain
    Inherits Form

    ''' <summary>
    ''' Each tick raises the shared counter by one and saves each route whose interval divides the
    ''' new count. For example, with an interval of 5, counts 5 and 10 save and count 11 does not.
    ''' </summary>
    Private Sub Tmr_AutoSave_Tick(sender As Object, e As EventArgs) Handles Tmr_AutoSave.Tick
        Try
            psm_Vars.AutoSaveTicMinute += 1

            ' A failure on one route is caught inside the loop, so the other routes are still
            ' handled; the outer Catch only guards the setup.
            Dim trss = psm_Vars.PrTrasses
            For trscount = 0 To trss.Count - 1
                Dim trs = trss(trscount)
                Try
                ' Arch_Settings is read as dash-separated fields: the first is an on/off flag (1
                ' means on) and the second is the interval in counter steps.
                Dim par As String() = trs.Arch_Settings.Split("-")
                Dim isAutoSave As Integer = par(0)
                If isAutoSave = 1 Then
                    Dim TIC_MINUTS As Integer = par(1)
                    ' An interval of 0, a missing second field or a non-numeric field throws here.
                    ' The Catch below then skips only this route; the remaining routes still save.
                    If psm_Vars.AutoSaveTicMinute Mod TIC_MINUTS = 0 Then
                        'AUTOSAVE
                        trs.Arch_Save()
                        'refresh archives count
                        If psm_Vars.ActiveTrassa IsNot Nothing AndAlso trs.SolutionName = psm_Vars.ActiveTrassa.SolutionName Then
                            ' The archive tab is refreshed only for the active route, so saving a
                            ' background route leaves the visible grid alone.
                            SetArchCountShowTrassa(psm_Vars.ActiveTrassa)
                        End If
                    End If
                End If
                Catch ex As Exception

                End Try
            Next

            trss = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The tab caption uses the count of the route passed in, but the grid rows come from
    ''' psm_Vars.ActiveTrassa; the callers in this file pass the active route, so the two agree.
    ''' Nothing changes when no route is active (index -1).
    ''' </summary>
    Public Sub SetArchCountShowTrassa(trs As psm_Kernel.Trassa)
        If psm_Vars.ActiveTrassaIndex <> -1 Then
            tabSolutionArhives.Text = "Архивы решений[" & trs.Arch_count.ToString & "]"


            ' The rows are cleared before refilling so repeated refreshes do not stack duplicates;
            ' if reading the list fails, the grid is left empty.
            Arch_Grid.Rows.Clear()
            Try
                Dim arhs = psm_Vars.ActiveTrassa.Arch_Get_List

                For i = 0 To arhs.Count - 1
                    Arch_Grid.Rows.Add(arhs(i))
                Next

                arhs = Nothing

            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Sub delArchive_Click(sender As Object, e As EventArgs) Handles delArchive.Click
        psm_Msg_Box("Команда в разработке", MsgBoxStyle.OkOnly, "ПС Профиль")
    End Sub

    Private Sub delArchive_All_Click(sender As Object, e As EventArgs) Handles delArchive_All.Click
        psm_Msg_Box("Команда в разработке", MsgBoxStyle.OkOnly, "ПС Профиль")
    End Sub

    Private Sub dTree_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dTree.MouseDoubleClick
        ' Only the category whose caption matches this exact text opens the materials dialog on a
        ' double click.
        If psm_Vars.CAT_CURR = "База данных материалов" Then
            ShowDiaDb()
        End If
    End Sub

    'open explorer folder
    Private Sub ToolStripButton12_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton12.Click
        ' The folder path is taken as typed in DestPath and wrapped in quotes below so that paths
        ' containing spaces reach explorer as one argument.
        Dim path As String = DestPath.Text

        Try
            Shell("explorer.exe """ & path & """", vbNormalFocus)
        Catch ex As Exception
            psm_Msg_Box("Ошибка №40" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

    End Sub

    ''' <summary>
    ''' Only flips the button's checked state; whatever reads that state does so elsewhere.
    ''' </summary>
    Private Sub DynamicInput_Click(sender As Object, e As EventArgs) Handles DynamicInput.Click
        Dim Bttn = DirectCast(sender, ToolStripButton)
        Bttn.Checked = Not Bttn.Checked

    End Sub


    'анализ наличия выбранного участка
    Private Function Analize_trub_Select(ByRef T_index As Integer, as_Firslt_last As Boolean) As Boolean
        'ПРОВЕРИМ НАЛИЧИЕ ВЫДЕЛЕНОГО УЧАСТКА
        Dim CountSelectPoint As Integer = 0
        ' T_index keeps the first selected segment found, because it is set only while still -1;
        ' later selected segments only raise the count.
        For tc = 0 To psm_Vars.ActiveTrassa.Trubs.Count - 1
            Dim TR = psm_Vars.ActiveTrassa.Trubs(tc)
            If TR.Selected = True Then
                If T_index = -1 Then T_index = tc
                CountSelectPoint += 1
            End If
            TR = Nothing
        Next
        ' This message and the next one are only warnings; the return value alone decides whether
        ' the caller goes on.
        If CountSelectPoint <> 1 Then
            psm_Msg_Box("Учаcток сети не выбран или выбрано " & vbCrLf & " более однго участка сети!", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If


        If (T_index = 0 Or T_index = psm_Vars.ActiveTrassa.Trubs.Count - 1) And as_Firslt_last = True Then
            psm_Msg_Box("Выбранный участок сети не должен быть " & vbCrLf & "ПЕРВЫМ или ПОСЛЕДНИМ в профиле!", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If

        ' The result needs exactly one selected segment that is neither first nor last, whatever
        ' as_Firslt_last says; that flag only decides whether the first/last warning is shown. For
        ' example, with 6 segments, index 0 or 5 gives False, and index 1 to 4 gives True.
        Analize_trub_Select = CountSelectPoint = 1 And T_index > 0 And T_index < psm_Vars.ActiveTrassa.Trubs.Count - 1
    End Function

    Private Sub move_pnt_left_Click(sender As Object, e As EventArgs) Handles move_pnt_left.Click
        Dim ind_pnt As Integer = -1
        'CHECK USER ININt
        If FL_USER_SELECT = False Then Exit Sub
        '------------------anaiz trub -------------------
        If Analize_trub_Select(ind_pnt, True) = False Then Exit Sub
        ' The left-move flag is set as soon as the selection check passes, so it stays set even if
        ' a later check ends the command.
        psm_Vars.Buf_Communic_As_moveLeft = True

        Try
            '------------------анализ смещения -------------------------------
            Dim Zal As Double = txtZal.Text
            ' Text that is not a number fails the conversion above, and the outer Catch ends the
            ' command with a message.
            If Zal = 0 Then
                psm_Msg_Box("Значение вертикального смещения трубы = 0!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim pOfset As Double
            ' ind_pnt is strictly inside the list here, so ind_pnt - 1 and ind_pnt + 1 below are
            ' valid indexes.
            Dim TR As Communic = psm_Vars.ActiveTrassa.Trubs(ind_pnt)
            If TR.GetPrevTrb(1) Is Nothing Then
                psm_Msg_Box("Нет участка СЛЕВА!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            ' A left move touches the selected segment, its left neighbour and the segment before
            ' that, so all three must be unlocked.
            If TR.isLock Or psm_Vars.ActiveTrassa.Trubs(ind_pnt - 1).isLock Then
                psm_Msg_Box("Один из зависимых участков защищен от записи!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim SoseedTrobL As Communic = psm_Vars.ActiveTrassa.Trubs(ind_pnt - 1).GetPrevTrb(1)
            If SoseedTrobL IsNot Nothing AndAlso SoseedTrobL.isLock Then
                psm_Msg_Box("Один из зависимых участков защищен от записи!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If

            Try
                ' The horizontal shift is the vertical shift divided by the segment's slope. For
                ' example, Zal 0.1 with a slope of 0.02 gives a shift of 5; a negative slope gives
                ' a shift in the other direction.
                pOfset = Zal / TR.func_Uklon
                ' Floating-point division by a zero slope gives Infinity or NaN instead of an
                ' error, so this line turns those results into an exception that reaches the slope
                ' message below.
                If Double.IsNaN(pOfset) Or Double.IsInfinity(pOfset) Then Throw New ArithmeticException()
                ' The last argument is False for the left move and True for the right move;
                ' otherwise the two commands pass the same arguments.
                MOVE_PLAN_PNT(psm_Vars.ActiveTrassa, ind_pnt, pOfset, False)
                ' The selection is set again after the move so the segment stays selected for the
                ' next command.
                psm_Vars.ActiveTrassa.Trubs(ind_pnt).Selected = True
            Catch ex As Exception
                psm_Msg_Box("Не могу выполнить операцию для такого значения уклона", MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        Catch ex As Exception
            psm_Msg_Box("Ошибка" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

    End Sub

    Private Sub move_pnt_right_Click(sender As Object, e As EventArgs) Handles move_pnt_right.Click
        Dim ind_pnt As Integer = -1
        'check user select
        If FL_USER_SELECT = False Then Exit Sub
        '------------------anaiz trub -------------------
        If Analize_trub_Select(ind_pnt, True) = False Then Exit Sub

        Try
            '------------------анализ смещения -------------------------------
            Dim Zal As Double = txtZal.Text
            If Zal = 0 Then
                psm_Msg_Box("Значение вертикального смещения трубы = 0!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim pOfset As Double
            Dim TR As Communic = psm_Vars.ActiveTrassa.Trubs(ind_pnt)
            If TR.GetNextTrb(1) Is Nothing Then
                psm_Msg_Box("Нет участка СПРАВА!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            ' A right move is checked on the mirror of the left move: the selected segment, its
            ' right neighbour and the segment after that.
            If TR.isLock Or psm_Vars.ActiveTrassa.Trubs(ind_pnt + 1).isLock Then
                psm_Msg_Box("Один из зависимых участков защищен от записи!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If
            Dim SoseedTrobR As Communic = psm_Vars.ActiveTrassa.Trubs(ind_pnt + 1).GetNextTrb(1)
            If SoseedTrobR IsNot Nothing AndAlso SoseedTrobR.isLock Then
                psm_Msg_Box("Один из зависимых участков защищен от записи!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If

            pOfset = 0
            Try
                pOfset = Zal / TR.func_Uklon
                If Double.IsNaN(pOfset) Or Double.IsInfinity(pOfset) Then Throw New ArithmeticException()
                MOVE_PLAN_PNT(psm_Vars.ActiveTrassa, ind_pnt, pOfset, True)
                ' Unlike the left command, the right-move flag is set only after MOVE_PLAN_PNT
                ' returns without an exception.
                psm_Vars.Buf_Communic_As_moveRight = True
                psm_Vars.ActiveTrassa.Trubs(ind_pnt).Selected = True
            Catch ex As Exception
                psm_Msg_Box("Не могу выполнить операцию для такого значения уклона", MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        Catch ex As Exception
            psm_Msg_Box("Ошибка" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

    End Sub

    ''' <summary>
    ''' Passing False keeps the first/last warning from showing, yet a first or last segment still
    ''' fails the check and ends the command without a message.
    ''' </summary>
    Private Sub move_LR_Click(sender As Object, e As EventArgs) Handles move_LR.Click
        Dim ind_pnt As Integer = -1
        'check user select
        If FL_USER_SELECT = False Then Exit Sub
        '------------------anaiz trub -------------------
        If Analize_trub_Select(ind_pnt, False) = False Then Exit Sub

        '------------------анализ смещения -------------------------------
        psm_Vars.Buf_Communic_As_move_LR = True
        ' Non-numeric text here shows a message and ends the command.
        Dim Zal As Double
        Try
            Zal = txtZal.Text
        Catch ex As Exception
            psm_Msg_Box("Ошибка" + vbCrLf + ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End Try
        If Zal = 0 Then
            psm_Msg_Box("Значение вертикального смещения трубы = 0!", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If
        ' The lock check covers a span of five segments, from two on the left to two on the right.
        ' It stops at the first locked one, which shows its own message.
        Dim TR As Communic = psm_Vars.ActiveTrassa.Trubs(ind_pnt)

        '-------------------------anaiz as slave ----------------------
        For Osef = -2 To 2
            If isLock_As_Diapazone_Trb(TR, Osef, "Один из зависимых участков защищен от записи!") = True Then Exit Sub
        Next

        ' This move receives the vertical offset itself, with no division by the slope as in the
        ' single-direction moves.
        MOVE_PLAN_PNT_2(psm_Vars.ActiveTrassa, ind_pnt, Zal)
        psm_Vars.ActiveTrassa.Trubs(ind_pnt).Selected = True

    End Sub

    ''' <summary>
    ''' Negative SosedCount steps left and positive steps right by that many segments, while zero
    ''' tests the segment itself. A neighbour that does not exist counts as unlocked, so a span
    ''' running past the route's end does not block the move.
    ''' </summary>
    Private Function isLock_As_Diapazone_Trb(trb As Communic, SosedCount As Integer, msg As String) As Boolean
        Dim isLck As Boolean = False
        If SosedCount < 0 Then
            '-----------------на SosedCount шагов ВЛЕВО ------------------------
            Dim CurrSoseedTrb As Communic = trb.GetPrevTrb(Abs(SosedCount))
            If CurrSoseedTrb IsNot Nothing Then
                isLck = CurrSoseedTrb.isLock
            End If

        ElseIf SosedCount > 0 Then
            '-----------------на SosedCount шагов ВПРАВО ------------------------
            Dim CurrSoseedTrb As Communic = trb.GetNextTrb(Abs(SosedCount))
            If CurrSoseedTrb IsNot Nothing Then
                isLck = CurrSoseedTrb.isLock
            End If

        ElseIf SosedCount = 0 Then
            '-----------------текущий участок------------------------
            isLck = trb.isLock
        End If

        ' Passing an empty msg turns the message off and leaves only the Boolean result.
        If isLck = True And msg <> "" Then
            psm_Msg_Box(msg, MsgBoxStyle.OkOnly, "ПС Профиль")
        End If

        Return isLck
    End Function

    Private Sub Add_trn_otv_Click(sender As Object, e As EventArgs) Handles Add_trn_otv.Click
        ' The timer is paused and the form hidden while the drawing command runs, then both are
        ' restored in reverse order.
        TIMER_SET(False)
        Hide()
        ObjAcCmd.COMM_PPU_SET_TROINIK_OTV()
        Show()
        TIMER_SET(True)
    End Sub

    ''' <summary>
    ''' CodeOper chooses which fields of an existing entry must match the new item: 1 matches the
    ''' entry's diameter to DF; 2 matches both diameters in order; 3 matches them in either order; 4
    ''' matches the diameter only; 5 matches material and diameter; 6 matches diameter and angle;
    ''' any other code never matches.
    ''' </summary>
    Public Function ParCompare(CodeOper As Integer, sp As SpecifData, d As Integer, m As String, d0 As Integer, DF As Integer, Ugol As Integer) As Boolean
        Select Case CodeOper
            Case 1
                Return sp.Dia = DF
            Case 2
                Return d = sp.Dia And d0 = sp.Dia2
            Case 3
                ' Code 3 counts a 110/63 pair and a 63/110 pair as the same fitting.
                Return d = sp.Dia And d0 = sp.Dia2 Or d = sp.Dia2 And d0 = sp.Dia
            Case 4
                Return d = sp.Dia
            Case 5
                Return sp.Mater = m And sp.Dia = d
            Case 6
                Return sp.Dia = d And sp.UgolOtvoda = Ugol
            Case 7
                ' And binds tighter than Or, so this reads as (same order) Or (reversed order And
                ' same material); the material is checked only in the reversed-order branch.
                Return d = sp.Dia And d0 = sp.Dia2 Or d = sp.Dia2 And d0 = sp.Dia And sp.Mater = m
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function ShowDia(d As Integer) As String
        Return "∅" & d.ToString
    End Function

    ''' <summary>
    ''' The larger diameter always comes first: (63, 110) and (110, 63) both give "∅110/63".
    ''' </summary>
    Public Shared Function ShowDia2(d As Integer, d2 As Integer) As String
        Return "∅" & Max(d, d2).ToString & "/" & Min(d, d2).ToString
    End Function

    ''' <summary>
    ''' For example, d 110 and ugol 45 give "∅110 45°".
    ''' </summary>
    Public Shared Function ShowOtvod(d As Integer, ugol As Integer) As String
        Return ShowDia(d) & " " & ugol.ToString & "°"
    End Function

    ''' <summary>
    ''' Adds one occurrence of an item to SpColl by merging it into the first matching entry, or by
    ''' appending AddElement (or a pipe-length entry built from trb when AddElement is Nothing). Cnt
    ''' is the quantity to add, PrevTrb adds Cnt a second time, and asAddUnit adds one more unit
    ''' through the no-argument AddUnits.
    ''' </summary>
    Public Sub SpecAddOrCreateElement(trb As psm_knl.psm_Kernel.Communic, ByRef SpColl As List(Of SpecifData), AddElement As SpecifData, CodeCompare As Integer, AddLens As Boolean, AsLast As Boolean, d0 As Integer, DF As Integer,
                                      PrevTrb As Boolean, AsFutlar As Boolean, analizenotNextTrb As Boolean, Cnt As Double, AsCntTrb As Boolean, ugol As Integer, asAddUnit As Boolean)
        'получаем параметры трубы
        Dim trs As psm_knl.psm_Kernel.Trassa = trb.MyTrassa
        ' n comes from the pipe and is passed to every SpecifData built or extended here.
        Dim n As Integer = trb.GetTrbCount
        '----------------------
        If SpColl.Count = 0 Then
            'первый добавляем    
            If AddElement Is Nothing Then
                ' When the list is empty the new entry is appended without any comparison; a
                ' default pipe entry built here gets True where the later branch passes whether
                ' trb has a next pipe.
                AddElement = New SpecifData(trb, True, False, True, "м", n)
            End If
            If PrevTrb = True Then
                AddElement.AddUnits(Cnt)
            End If
            If asAddUnit Then
                AddElement.AddUnits()
            End If
            SpColl.Add(AddElement)
        Else
            '------------add element and analize compare------------
            'analize before value
            Dim FindCompare As Boolean = False
            ' D is the value ParCompare compares against; with AsCntTrb it is the control pipe's
            ' diameter instead of the project diameter.
            Dim D = trb.GetProjectDia
            If AsCntTrb Then
                D = trb.TrbControl.DIA
            End If
            Dim MaterTrb As String = trb.Mater
            'search result amont
            For Each SPR As SpecifData In SpColl
                ' Only the first matching entry is updated, because the loop exits after a match,
                ' so the order of entries decides where a quantity lands.
                If ParCompare(CodeCompare, SPR, D, MaterTrb, d0, DF, ugol) Then
                    'bingo
                    If AddLens Then
                        ' With analizenotNextTrb, the "last" flag comes from whether trb has a
                        ' next pipe and AsCntTrb fills the next slot; otherwise the caller's
                        ' AsLast and AsFutlar are passed.
                        If analizenotNextTrb Then
                            SPR.AddLens(trb, n, trb.GetNextTrb(1) Is Nothing, AsCntTrb, False)
                        Else
                            SPR.AddLens(trb, n, AsLast, AsFutlar, False)
                        End If
                    Else
                        ' When lengths are not added, Cnt is added as units; if PrevTrb is also
                        ' True, Cnt is added again below, so the entry grows by twice Cnt.
                        SPR.AddUnits(Cnt)
                    End If
                    If asAddUnit Then
                        SPR.AddUnits()
                    End If
                    If PrevTrb = True Then
                        SPR.AddUnits(Cnt)
                    End If
                    FindCompare = True
                    Exit For
                End If
            Next
            If FindCompare = False Then
                ' A new entry made here records whether trb is the route's last pipe.
                Dim AsLastBC2 As Boolean = trb.GetNextTrb(1) Is Nothing
                If AddElement Is Nothing Then
                    AddElement = New SpecifData(trb, True, False, AsLastBC2, "м", n)
                End If
                If asAddUnit Then
                    AddElement.AddUnits()
                End If
                If PrevTrb = True Then
                    AddElement.AddUnits(Cnt)
                End If
                SpColl.Add(AddElement)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts the ';'-separated parts of s that equal subs after trimming. For example, "a; b;a"
    ''' with "a" gives 2. A null s makes Split throw, which the empty Catch turns into 0.
    ''' </summary>
    Public Function GetCountSubStr(s As String, subs As String) As Integer
        GetCountSubStr = 0
        Try
            Dim pars = s.Split(";")
            For Each m In pars
                If m.Trim = subs Then
                    GetCountSubStr += 1
                End If
            Next
        Catch ex As Exception

        End Try
        Return GetCountSubStr

    End Function

    ''' <summary>
    ''' Builds the specification of one route. Each pipe can add casing, control-pipe, spacer,
    ''' transition, joint, bend, pipe and valve entries to separate lists; tees are then collected
    ''' by SpecFindTroyniki; finally every list is written into one string list.
    ''' </summary>
    Public Function psm_specification_getTrubs(Trs As psm_Kernel.Trassa) As List(Of String)
        'список всех труб
        Dim SP_ALL_TRUBS As New List(Of SpecifData)

        'список переходов (разные диаметры и материалы)
        Dim SP_PEREHOD_SAME_MATER As New List(Of SpecifData)

        'список для неразъемных соединений
        Dim SP_NRGSOEDINENIE As New List(Of SpecifData)

        'список для отводов
        Dim SP_OTVODI As New List(Of SpecifData)

        'список труб для контрольных труб
        Dim SP_KONTR_TRUBI As New List(Of SpecifData)

        'список труб для контрольных участков
        Dim SP_KONTR_TRUBY_BY_uch As New List(Of SpecifData)

        'дополнительный список задвижек
        Dim Sp_Zadvijka As New List(Of SpecifData)

        'дополнительный список соед элементов - troyniki
        Dim SP_TROYNIKI_SAME_MATER As New List(Of SpecifData)


        'доплнительный список для спейсеров
        Dim SP_Extra_Spacer As New List(Of SpecifData)

        'дополнительный список футляров
        Dim Sp_Futlar As New List(Of SpecifData)
        '---------------------------------
        'цикл по всем трубах
        For Each TRB As Communic In Trs.Trubs
            '---------------
            Dim D As Integer = TRB.GetProjectDia
            Dim TrbMater As String = TRB.Mater
            '-------------get previos trb ---------------
            Dim PrevTrb As Communic = TRB.GetPrevTrb(1)
            '---------------
            Dim AsNoWy As Boolean = False
            '-------------------наличие футляра--------------
            If TRB.prFut IsNot Nothing Then
                ' A casing counts only when GetDF returns a positive size; the control pipe and
                ' spacers below also depend on this, so a pipe with DF of 0 or less gets none of
                ' them.
                Dim DF As Integer = TRB.prFut.GetDF 'расчитаем допустимые размеры для футляра
                If DF > 0 Then
                    Dim el = New SpecifData(TRB, False, True, False, "м", 1)
                    ' Code 1 merges casings with the same DF, and AsFutlar True reaches
                    ' SpecifData.AddLens through its AsFutlar argument.
                    SpecAddOrCreateElement(TRB, Sp_Futlar, el, 1, True, False, 0, DF, False, True, False, 1, False, 0, True)


                    '---------------- add value kontr trb----------------------
                    If TRB.TrbControl.ShowObj = "Да" Then
                        ' The control pipe's length is passed both in the new entry and as Cnt;
                        ' with lengths off, matching entries (code 4, same diameter) add L as
                        ' units.
                        Dim Dia = TRB.TrbControl.DIA
                        Dim L = TRB.TrbControl.GetLenH

                        Dim element As New SpecifData("труба (для контр. тр.) " & ShowDia(Dia), Dia, "м/шт.", "Сталь", 0, L, 0)
                        SpecAddOrCreateElement(TRB, SP_KONTR_TRUBI, element, 4, False, False, 0, 0, False, False, False, L, True, 0, True)
                    End If
                    '-------------------
                    'если это стальная труба в футляре то количество - исключаем
                    If Str_FindSubStr(TrbMater, "Сталь", True, 0) = False Then
                        ' Spacers are counted only when Str_FindSubStr does not find steel in the
                        ' material text.
                        Dim n As Integer = TRB.Get_Spacer_Count
                        '---------------check As next------------
                        If n > 0 Then
                            ' Two spacers are added on top of a nonzero count, so 4 becomes 6,
                            ' while 0 stays 0 and adds no entry.
                            n += 2
                        End If
                        '---------------------------------------
                        If n > 0 Then
                            '-----------create compare spacer and res-------------
                            Dim curr_SpacerAdd = New SpecifData("Спейсер " & ShowDia(D), D, "шт.", TrbMater, 0, n, 0)
                            SpecAddOrCreateElement(TRB, SP_Extra_Spacer, curr_SpacerAdd, 5, False, False, D, 0, False, False, False, n, False, 0, False)
                        End If
                    End If
                End If
            End If
            '-----------------------проверка наличия переходов---------------------
            If PrevTrb IsNot Nothing Then
                ' The plan segments of the previous pipe and this pipe give the turn between them.
                Dim newPiketNext = PrevTrb.AXE.PlanSegment
                Dim newPiketThif = TRB.AXE.PlanSegment
                ' The angle from COMM_GET_ANGEL is converted to degrees and taken from 180, so a
                ' returned angle of 0 gives 180 and means no turn.
                Dim angell = CDbl(180 - Abs(ObjAcCmd.COMM_GET_ANGEL(newPiketNext, newPiketThif) * 180 / PI))
                'условие выне после IF на углы 180+-
                Dim AngelGraduc As Integer
                ' Assigning to Integer rounds, so 179.6 becomes 180 and is treated as straight,
                ' while 179.4 becomes 179 and counts as a turn.
                AngelGraduc = angell
                ' A plan bend is looked for only when the pipe has no LV_Trb and the rounded angle
                ' is not 180; on the first pipe AsNoWy stays False, so that pipe goes to the
                ' profile-bend check further down.
                AsNoWy = (TRB.LV_Trb Is Nothing) And Not AngelGraduc = 180

                '------------------------------------------------
                Dim d2 = PrevTrb.GetProjectDia
                Dim M2 As String = PrevTrb.Mater

                'analize change as diametr
                Dim AsDiaChange As Boolean = (d2 <> D) And M2 = TrbMater
                ' A transition is counted only when the diameter changes and the material does
                ' not; a change of material is counted as a joint below whatever the diameters, so
                ' one pair never adds both.
                If AsDiaChange Then
                    Dim NewElementAs As SpecifData = New SpecifData("Переход " & ShowDia2(d2, D), d2, "шт.", TrbMater, D, 1, 0)
                    SpecAddOrCreateElement(TRB, SP_PEREHOD_SAME_MATER, NewElementAs, 2, False, False, d2, 0, False, False, False, 1, False, 0, False)
                End If

                Dim AsMaterChange As Boolean = Not M2 = TrbMater
                If AsMaterChange Then
                    Dim NewElementAs As SpecifData = New SpecifData("нераз. соед. " & ShowDia2(d2, D), d2, "шт.", TrbMater, D, 1, 0)
                    SpecAddOrCreateElement(TRB, SP_NRGSOEDINENIE, NewElementAs, 3, False, False, d2, 0, False, False, False, 1, False, 0, False)
                End If


                '----------------analiz otvod ---------С УЧЕТОМ ПЛААНОВОЙ СТАНДРТИИ -----------
                If AsNoWy Then
                    Dim AngelStd As Integer
                    ' Get_Angel_From_Plan_Std returns 0 when no bend is to be counted; AngelStd
                    ' receives a value that this code does not use.
                    Dim AngelInt As Integer = TRB.Get_Angel_From_Plan_Std(AngelStd)
                    If AngelInt <> 0 Then
                        Dim NewElementAs As SpecifData = New SpecifData("Отвод " & ShowOtvod(D, AngelInt), D, "шт.", TrbMater, 0, 1, AngelInt)
                        SpecAddOrCreateElement(TRB, SP_OTVODI, NewElementAs, 6, False, False, 0, 0, False, False, False, 1, False, AngelInt, False)
                    End If

                End If
            End If
            '-------------------------анализ узлового отвода - LV---------------------------------
            If TRB.LV_Trb IsNot Nothing Then
                'узловой отвод
                Dim NewElementAs As SpecifData = New SpecifData("Отвод " & ShowOtvod(D, 90), D, "шт.", TrbMater, 0, 1, 90)
                ' The PrevTrb argument is True when a previous pipe exists, so that node bend gets
                ' Cnt added a second time.
                SpecAddOrCreateElement(TRB, SP_OTVODI, NewElementAs, 6, False, False, 0, 0, (TRB.GetPrevTrb(1) IsNot Nothing), False, False, 1, False, 90, False)
            End If

            '-------------------------------------------------------------------
            If (TRB.RV_Trb IsNot Nothing) And ((TRB.GetNextTrb(1) Is Nothing)) Then
                ' A right-hand node bend is counted only on the last pipe of the route.
                Dim NewElementAs As SpecifData = New SpecifData("Отвод " & ShowOtvod(D, 90), D, "шт.", TrbMater, 0, 1, 90)
                SpecAddOrCreateElement(TRB, SP_OTVODI, NewElementAs, 6, False, False, 0, 0, False, False, False, 1, False, 90, False)
            End If

            '------------------------------------------------------------------
            '-----------------анализ угла стандартного -----------
            If Not AsNoWy Then
                ' The profile-standard bend is counted only when no plan bend was looked for, so
                ' one joint is not checked for both kinds of bend.
                Dim AngelInt As Integer = TRB.Get_Angel_From_Profil_Std

                If AngelInt <> 0 Then
                    Dim NewElementAs As SpecifData = New SpecifData("Отвод " & ShowOtvod(D, AngelInt), D, "шт.", TrbMater, 0, 1, AngelInt)
                    SpecAddOrCreateElement(TRB, SP_OTVODI, NewElementAs, 6, False, False, 0, 0, False, False, False, 1, False, AngelInt, False)
                End If

            End If
            '------------------------------------------------------------------
            'А) Какая труба используется, отображается в первом мерном участке вне защитного футляра;
            SpecAddOrCreateElement(TRB, SP_ALL_TRUBS, Nothing, 5, True, False, 0, 0, False, False, True, 1, False, 0, False)
            '---------------add zadvijka sepcify-----------------------------
            'анализ наличия запорного участка
            If TRB.Kran IsNot Nothing AndAlso TRB.Kran.ShowObj = "Да" Then
                ' A valve entry is added only when the pipe has a valve that is marked as shown;
                ' code 4 merges valves by diameter.
                Dim element As SpecifData = New SpecifData("Задвижка " & ShowDia(D), D, "шт.", "", 0, 1, 0)
                SpecAddOrCreateElement(TRB, Sp_Zadvijka, element, 4, False, False, 0, 0, False, False, False, 1, False, 0, False)
            End If
        Next
        '--------------------------------------------------
        SpecFindTroyniki(Trs, SP_TROYNIKI_SAME_MATER)
        '--------------------------------------------------
        'part II create collection for list
        Dim L_TR_All As New List(Of String)

        ' The same counter variable is passed to every SpecAddToList call below.
        Dim fl_table_numerator As Integer = 1

        ' Fitting lists are written with "#" in the column where the length lists get F_LEN_PR's
        ' value.
        Dim ZV_SYMBOL As String = "#"
        Dim COL_PR As String = F_LEN_PR()

        ' The calls run in a fixed order: pipes, bends, transitions, joints, casings, valves,
        ' control pipes, tees, spacers.
        SpecAddToList(SP_ALL_TRUBS, L_TR_All, fl_table_numerator, COL_PR, Trs.TypeComm, False)
        SpecAddToList(SP_OTVODI, L_TR_All, fl_table_numerator, ZV_SYMBOL, Trs.TypeComm, False)
        SpecAddToList(SP_PEREHOD_SAME_MATER, L_TR_All, fl_table_numerator, ZV_SYMBOL, Trs.TypeComm, False)
        SpecAddToList(SP_NRGSOEDINENIE, L_TR_All, fl_table_numerator, ZV_SYMBOL, Trs.TypeComm, False)
        SpecAddToList(Sp_Futlar, L_TR_All, fl_table_numerator, COL_PR, Trs.TypeComm, False)
        SpecAddToList(Sp_Zadvijka, L_TR_All, fl_table_numerator, ZV_SYMBOL, Trs.TypeComm, False)
        ' Only the control-pipe list is written with True as the last argument.
        SpecAddToList(SP_KONTR_TRUBI, L_TR_All, fl_table_numerator, COL_PR, Trs.TypeComm, True)
        SpecAddToList(SP_TROYNIKI_SAME_MATER, L_TR_All, fl_table_numerator, ZV_SYMBOL, Trs.TypeComm, False)
        SpecAddToList(SP_Extra_Spacer, L_TR_All, fl_table_numerator, ZV_SYMBOL, Trs.TypeComm, False)

        '---------------------------------'
        Return L_TR_All

    End Function
End Class
