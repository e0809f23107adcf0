' Builds and post-processes ground and pipe profile data for the active route. Plan lines are
' projected onto the profile, flipped to run left to right and ordered by start x; patches are
' stitched to their neighbours and all lines are merged into one polyline. CorrectArrayH is the
' shared routine that fills undefined heights (HErrVAl) in a piket array. The three
' Profil_CorrectH_* methods copy heights into such an array, call it, and write the results back
' in the same slot order. The file also holds in-place quicksorts and fillers for option lists.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Namespace psm_User
Partial Public Class functions

    ''' <summary>
    ''' Построение подстилающей поверхности на профильном разрезе
    ''' </summary>
    ''' <param name="AxeTrassa">ось трассы</param>
    ''' <param name="baseLen">точка на оси трассы</param>
    ''' <param name="BasepPlan">точка на плане</param>
    ''' <param name="planLines"></param>
    ''' <param name="ms">текущий масштаб объекта</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Make_Profil_BlackGround(ByVal AxeTrassa As piket, ByVal baseLen As Double, ByVal BasepPlan As piket, ByVal planLines As arrPikets, ByVal ms As piket) As arrPikets
        Dim retProf As New arrPikets


        'цикл по всем линиям подстилающей покрхности ->
        For i = 0 To planLines.Count - 1

            ' Each plan line is copied and handed to PlanToProfil together with the scale, route
            ' offset and plan base point; the returned piket is that line's profile counterpart.
            Dim p As piket = AxeTrassa.PlanToProfil(ms, baseLen, BasepPlan, planLines(i).Copy(False), Nothing, 0)

            retProf.Add(p)
        Next
        '<-


        '--сортировка линий -> 
        For i = 0 To retProf.Count - 1

            ' A line whose start lies right of its end is flipped, so every line runs left to
            ' right before sorting. For example, x=50 with base.x=20 becomes x=20 with base.x=50.
            If retProf(i).x > retProf(i).base.x Then
                ' The collection element is passed ByRef, so VB writes the flipped reference back
                ' into retProf after the call.
                InvertCoordLine(retProf(i))
            End If
        Next
        '--<

        If retProf.Count > 1 Then SortLineX(retProf, 0, retProf.Count - 1)

        ' An empty planLines yields an empty collection; otherwise the lines are ordered by start
        ' x.
        Return retProf
    End Function

    ''' <summary>
    ''' Builds a two-point segment by appending a copy of p2 to a copy of p1. Any exception, such as
    ''' a Nothing argument, returns Nothing, so callers must check the result.
    ''' </summary>
    Public Shared Function MakeLine(ByVal p1 As piket, p2 As piket) As piket
        Try

            Dim cPnt As piket = p1.Copy(True)
            cPnt.Add(p2.Copy(True))

            Return cPnt
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same as MakeLine, but each end gets a height descriptor built from its own y value, carrying
    ''' the "не определен" label; a Nothing result passes through unchanged.
    ''' </summary>
    Public Shared Function MakeLineH(ByVal p1 As piket, p2 As piket) As piket
        Dim r = MakeLine(p1, p2)
        If r IsNot Nothing Then
            r.H1 = New descrH(r.y, "не определен")
            r.base.H1 = New descrH(r.base.y, "не определен")
        End If
        Return r
    End Function
    ''' <summary>
    ''' Вставка линий в существующий участок какий либо заплаты
    ''' </summary>
    ''' <param name="PntPrev"></param>
    ''' <param name="pntNext"></param>
    ''' <param name="profLns"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Profil_Ground_InsertZaplatka_(ByVal PntPrev As piket, ByVal pntNext As piket, _
                                                        ByVal profLns As arrPikets) As arrPikets

        ' Both bounds are marked HErrVAl before MakeLine copies them, so the bridging segments
        ' carry undefined heights for a later CorrectArrayH pass. The caller's objects are changed
        ' as well.
        pntNext.H1 = New descrH(HErrVAl, "не определен")
        PntPrev.H1 = New descrH(HErrVAl, "не определен")

        Dim retLns As New arrPikets

        'ввод точек -> 
        If profLns.Count = 0 Then
            retLns.Add(MakeLine(PntPrev, pntNext))
        Else
            ' Новая линия начинается правее чем начало нужного участка -> 
            If profLns(0).x > PntPrev.x Then retLns.Add(MakeLine(PntPrev, profLns(0)))


            For i = 0 To profLns.Count - 1
                retLns.Add(profLns(i).Copy(False))
            Next

            'если последняя точка нового массива линий меньше чем последняя точка 


            If profLns(profLns.Count - 1).base.x < pntNext.x Then retLns.Add(MakeLine(profLns(profLns.Count - 1).base, pntNext))
        End If

        Return retLns
    End Function


    ''' <summary>
    ''' Объединение линий (все объекты в пределах трассы), для загрузки линий в слой
    ''' </summary>
    ''' <param name="axeTrassa"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UnionLines(ByVal axeTrassa As piket) As piket
        ' Reset restarts enumeration regardless of earlier MoveNext calls; if nothing is
        ' enumerated, Nothing is returned.
        axeTrassa.Reset()
        Dim retLine As piket = Nothing

        Do While axeTrassa.MoveNext()

            ' The first element visited must have at least one profile line, because its
            ' proflines(0) seeds retLine.
            Dim proflines As arrPikets = axeTrassa.Current.ProfLines

            'берется ссылка на начальную точку линии
            If retLine Is Nothing Then retLine = proflines(0).Copy(True)

            ' Each line adds its end point, and its start point is added only when its height
            ' differs from the previous line's end height. A line ending at H=5 followed by one
            ' starting at H=5 shares a vertex; a start at H=7 adds a vertical step. The first line
            ' of each later element never adds its start.
            For j = 0 To proflines.Count - 1
                If j > 0 Then
                    If proflines(j - 1).base.H1.H <> proflines(j).H1.H Then retLine.Add(proflines(j).Copy(True))
                End If

                retLine.Add(proflines(j).base.Copy(True))
            Next

            proflines = Nothing

        Loop

        Return retLine


    End Function


    ''' <summary>
    ''' Fills undefined heights in place in three passes. First, each run of undefined points
    ''' between two defined points gets the height that pGethProfil returns on the segment joining
    ''' those two points. Then leading undefined points copy the first defined height, and trailing
    ''' ones copy the last. If no point is defined, all heights stay HErrVAl.
    ''' </summary>
    Public Shared Sub CorrectArrayH(ByRef a As piket())
        Dim p, q, r, Endp, countPovh As Integer
        Dim firstIndex = -1
        Dim LastIndex = -1
        Dim flg_Setpovch = False

        p = 0
        q = 0
        r = 0
        Endp = 0
        countPovh = 0
        Dim countEndp As Integer = 0
        Try
            For i = 0 To (a.Length - 1)
                p = i

                ' firstIndex tracks the latest defined point before a gap, while flg_Setpovch is
                ' still False.
                If a(i).H1.H > psm_function_system.HErrVAl And flg_Setpovch = False Then
                    q = q + 1
                    firstIndex = i
                End If
                ' Entering an undefined point after a defined one opens a gap.
                If firstIndex <> -1 And a(i).H1.H = psm_function_system.HErrVAl Then
                    r = r + 1
                    flg_Setpovch = True
                End If

                ' The first defined point after a gap closes it, and LastIndex marks the gap's
                ' right end.
                If flg_Setpovch = True And a(i).H1.H > psm_function_system.HErrVAl Then
                    Endp = 1
                    LastIndex = i
                End If

                ' The range is empty while LastIndex is -1. At the last k the state is reset, and
                ' the closing point becomes the left end of the next gap.
                For k = firstIndex + 1 To LastIndex - 1
                    If a(k).H1.H = psm_function_system.HErrVAl Then

                        countPovh = countPovh + 1
                        Dim p1 As piket = MakeLine(a(firstIndex), a(LastIndex))
                        a(k).H1.H = p1.pGethProfil(a(k)).H1.H

                    End If

                    If k = LastIndex - 1 Then

                        countEndp += 1
                        flg_Setpovch = False
                        firstIndex = LastIndex
                        LastIndex = -1
                    End If
                Next

            Next
        Catch ex As Exception
            ' p holds the index being scanned when the exception occurred; the edge passes below
            ' still run afterwards.
            psm_function_system.psm_Msg_Box("Ошибка корректировки высоты земли в точке № " + p.ToString + "." + vbCrLf + "Обратитесь к разработчику", MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
        ' Leading pass: example heights ERR, ERR, 8 become 8, 8, 8.
        For i = 0 To (a.Length - 1)
            If (a(i).H1.H > psm_function_system.HErrVAl) Then
                For i1 = 0 To i - 1
                    a(i1).H1.H = a(i).H1.H
                Next

                Exit For
            End If
        Next

        'корректировка последней точки если все НУЛЕВЫЕ



        For i = 0 To (a.Length - 1)
            ' Trailing pass: from the first remaining undefined index, each undefined point copies
            ' its left neighbour, so the value cascades to the end. Example: 8, ERR, ERR becomes
            ' 8, 8, 8. When i is 0, nothing changes.
            If a(i).H1.H = psm_function_system.HErrVAl Then
                For i1 = i - 1 To (a.Length - 1)
                    If i > 0 AndAlso a(i1).H1.H = psm_function_system.HErrVAl Then
                        a(i1).H1.H = a(i1 - 1).H1.H

                    End If

                Next
                Exit For
            End If

        Next

    End Sub
    ''' <summary>
    ''' Works on Copy(True) copies of the points, so corrected heights must be written back
    ''' explicitly. The write-back loop follows the same layout: one slot per MoveNext step, plus a
    ''' final slot taken from Current.
    ''' </summary>
    Public Shared Sub Profil_CorrectH_Zaplatka_(ByRef linerelef As piket)


        Dim ln As piket()
        ln = Nothing
        Dim i = 0
        linerelef.Reset()

        Do While linerelef.MoveNext


            ReDim Preserve ln(i)
            ln(i) = linerelef.Current.Copy(True)

            i = i + 1

        Loop
        ' One extra slot holds the point read from Current after enumeration ends.
        ReDim Preserve ln(i)

        If Not linerelef Is Nothing AndAlso Not linerelef.Current Is Nothing Then ln(i) = linerelef.Current.Copy(True)


        CorrectArrayH(ln)

        linerelef.Reset()
        i = 0
        Do While linerelef.MoveNext


            linerelef.Current.H1.H = ln(i).H1.H
            i = i + 1

        Loop

        linerelef.Current.H1.H = ln(i).H1.H

    End Sub
    Public Shared Sub Profil_CorrectH_ProjectTrubs()

        Dim PntS As piket()
        PntS = Nothing


        Dim trbs = psm_Vars.ActiveTrassa.Trubs
        ' Holds Count + 1 nodes: the route start, the start of each pipe, and the route end. At
        ' least one pipe is required because trbs(0) is read.
        ReDim PntS(trbs.Count)

        ' Node 0 sits at x=0 and takes its height from TrassaPiket.x.
        PntS(0) = New piket(0, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.x, trbs(0).AXE.H1.type))

        For i = 1 To trbs.Count - 1
            If trbs(i).AXE.H1.H = psm_function_system.HErrVAl Then
                ' When a pipe's start height is undefined, the node uses the previous pipe's end
                ' position and height.
                PntS(i) = New piket(trbs(i - 1).AXE.base.x, 0, trbs(i - 1).AXE.base.H1)
            Else
                PntS(i) = New piket(trbs(i).AXE.x, 0, trbs(i).AXE.H1)
            End If
        Next
        PntS(trbs.Count) = New piket(trbs(trbs.Count - 1).AXE.base.x, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.y, trbs(0).AXE.base.H1.type))


        CorrectArrayH(PntS)


        ' A pipe with a left neighbour takes its start height from that neighbour's end, and one
        ' with a right neighbour takes its end height from that neighbour's start. The neighbour
        ' is read as it currently stands, so a neighbour earlier in the list supplies its already
        ' corrected value.
        For i = 0 To trbs.Count - 1
            If trbs(i).LV_Trb Is Nothing Then
                trbs(i).AXE.H1.H = PntS(i).H1.H
            Else
                trbs(i).AXE.H1.H = trbs(i).LV_Trb.AXE.base.H1.H

            End If

            If trbs(i).RV_Trb Is Nothing Then
                trbs(i).AXE.base.H1.H = PntS(i + 1).H1.H
            Else
                trbs(i).AXE.base.H1.H = trbs(i).RV_Trb.AXE.H1.H

            End If

        Next

        trbs = Nothing

    End Sub

    Public Shared Sub Profil_CorrectH_ProjectTrubs_Samotek()

        Dim PntS As piket()
        PntS = Nothing


        Dim trbs = psm_Vars.ActiveTrassa.Trubs
        ' Two slots per pipe: start at 2i and end at 2i+1. With 3 pipes: 0 is the route start, 1
        ' is pipe 0's end, 2–3 are pipe 1, 4 is pipe 2's start and 5 is the route end.
        ReDim PntS(trbs.Count * 2 - 1)

        ' With more than one pipe, slot 0 is never replaced, so pipe 0's start height comes from
        ' TrassaPiket.x.
        PntS(0) = New piket(0, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.x, trbs(0).AXE.H1.type))

        For i As Integer = 0 To trbs.Count - 1


            If i = 0 Then PntS(2 * i + 1) = New piket(trbs(i).AXE.base.x, 0, trbs(i).AXE.base.H1)
            If (i > 0) And (i < trbs.Count - 1) Then
                PntS(2 * i) = New piket(trbs(i).AXE.x, 0, trbs(i).AXE.H1)
                PntS(2 * i + 1) = New piket(trbs(i).AXE.base.x, 0, trbs(i).AXE.base.H1)
                ' An undefined inner start borrows the previous pipe's end height, and an
                ' undefined inner end borrows the next pipe's start height.
                If PntS(2 * i).H1.H = psm_function_system.HErrVAl Then PntS(2 * i) = New piket(trbs(i).AXE.x, 0, trbs(i - 1).AXE.base.H1)
                If PntS(2 * i + 1).H1.H = psm_function_system.HErrVAl Then PntS(2 * i + 1) = New piket(trbs(i).AXE.base.x, 0, trbs(i + 1).AXE.H1)
            End If

            If i = trbs.Count - 1 Then
                PntS(2 * i) = New piket(trbs(i).AXE.x, 0, trbs(i).AXE.H1)
                If PntS(2 * i).H1.H = psm_function_system.HErrVAl Then
                    If i = 0 Then
                        PntS(2 * i) = New piket(trbs(i).AXE.x, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.x, "не определен"))
                    Else
                        PntS(2 * i) = New piket(trbs(i).AXE.x, 0, trbs(i - 1).AXE.base.H1)
                    End If

                End If


            End If
        Next
        ' The last slot always takes its height from TrassaPiket.y. With a single pipe it replaces
        ' the end set for i=0.
        PntS(PntS.Length - 1) = New piket(trbs(trbs.Count - 1).AXE.base.x, 0, New descrH(psm_Vars.ActiveTrassa.TrassaPiket.y, trbs(0).AXE.base.H1.type))


        CorrectArrayH(PntS)


        For i = 0 To trbs.Count - 1

            trbs(i).AXE.H1.H = PntS(2 * i).H1.H
            trbs(i).AXE.base.H1.H = PntS(2 * i + 1).H1.H

        Next

        trbs = Nothing

    End Sub

    ''' <summary>
    ''' In-place quicksort that orders by Len to BasePnt, using the middle element as pivot; it is
    ''' not stable. First and Last must be valid indices, so callers avoid empty ranges.
    ''' </summary>
    Public Shared Sub SortpointByBasePnt(ByRef pnts As List(Of piket), ByVal First As Integer, ByVal Last As Integer, ByVal BasePnt As piket)
        Dim i As Integer, j As Integer, ppK As piket

        i = First : j = Last
        ppK = pnts((First + Last) \ 2)
        Do
            While pnts(i).Len(BasePnt) < ppK.Len(BasePnt) : i += 1 : End While
            While pnts(j).Len(BasePnt) > ppK.Len(BasePnt) : j -= 1 : End While
            If i <= j Then
                SwapPiket(pnts(i), pnts(j)) : i += 1 : j -= 1
            End If
        Loop Until i > j
        If First < j Then Call SortpointByBasePnt(pnts, First, j, BasePnt)
        If i < Last Then Call SortpointByBasePnt(pnts, i, Last, BasePnt)

    End Sub
    ''' <summary>
    ''' The same quicksort, ordered by x.
    ''' </summary>
    Public Shared Sub SortLineXByPiketLien(ByRef ln As List(Of piket), ByVal First As Integer, ByVal Last As Integer)
        Dim i As Integer, j As Integer, ppK As piket

        i = First : j = Last
        ppK = ln((First + Last) \ 2)
        Do
            While ln(i).x < ppK.x : i += 1 : End While
            While ln(j).x > ppK.x : j -= 1 : End While
            If i <= j Then
                SwapPiket(ln(i), ln(j)) : i += 1 : j -= 1
            End If
        Loop Until i > j
        If First < j Then Call SortLineXByPiketLien(ln, First, j)
        If i < Last Then Call SortLineXByPiketLien(ln, i, Last)

    End Sub
    Public Shared Sub SortLineX(ByRef ln As arrPikets, ByVal First As Integer, ByVal Last As Integer)
        Dim i As Integer, j As Integer, ppK As piket

        i = First : j = Last
        ppK = ln((First + Last) \ 2)
        Do
            While ln(i).x < ppK.x : i += 1 : End While
            While ln(j).x > ppK.x : j -= 1 : End While
            If i <= j Then
                SwapPiket(ln(i), ln(j)) : i += 1 : j -= 1
            End If
        Loop Until i > j
        If First < j Then Call SortLineX(ln, First, j)
        If i < Last Then Call SortLineX(ln, i, Last)

    End Sub
    ''' <summary>
    ''' Any exception ends the sort silently, leaving the range only partly ordered.
    ''' </summary>
    Public Shared Sub SortPovX(ByRef ln As ObjPoverhs, ByVal First As Integer, ByVal Last As Integer)
        Dim i As Integer, j As Integer, ppK As ObjPoverh

        i = First : j = Last
        ppK = ln((First + Last) \ 2)
        Try

            Do
                While ln(i).ProfPos.x < ppK.ProfPos.x : i += 1 : End While
                While ln(j).ProfPos.x > ppK.ProfPos.x : j -= 1 : End While
                If i <= j Then
                    SwapPov(ln(i), ln(j)) : i += 1 : j -= 1
                End If
            Loop Until i > j
            If First < j Then Call SortPovX(ln, First, j)
            If i < Last Then Call SortPovX(ln, i, Last)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Orders routes by ListIndex and swallows exceptions, as SortPovX does.
    ''' </summary>
    Public Shared Sub SortTrassesByListIndex(ByRef trs As Trasses, ByVal First As Integer, ByVal Last As Integer)
        Dim i As Integer, j As Integer, ppK As Trassa

        i = First : j = Last
        ppK = trs((First + Last) \ 2)
        Try

            Do
                While trs(i).ListIndex < ppK.ListIndex : i += 1 : End While
                While trs(j).ListIndex > ppK.ListIndex : j -= 1 : End While
                If i <= j Then
                    SwapTrs(trs(i), trs(j)) : i += 1 : j -= 1
                End If
            Loop Until i > j

            If First < j Then Call SortTrassesByListIndex(trs, First, j)
            If i < Last Then Call SortTrassesByListIndex(trs, i, Last)

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The caller's reference moves to the former end point, whose base becomes a copy of the
    ''' former start; the parameter must therefore be ByRef.
    ''' </summary>
    Public Shared Sub InvertCoordLine(ByRef Ln As piket)
        Dim Pbase = Ln.Copy(True)
        Ln = Ln.base
        Ln.base = Pbase
    End Sub

    ''' <summary>
    ''' Works on collection elements because VB copies ByRef property arguments back after the call.
    ''' </summary>
    Private Shared Sub SwapPiket(ByRef p1 As piket, ByRef p2 As piket)
        Dim t As piket
        t = p1 : p1 = p2 : p2 = t
    End Sub
    Private Shared Sub SwapPov(ByRef p1 As ObjPoverh, ByRef p2 As ObjPoverh)
        Dim t As ObjPoverh
        t = p1 : p1 = p2 : p2 = t
    End Sub
    Public Shared Sub SwapTrs(ByRef t1 As Trassa, ByRef t2 As Trassa)
        Dim t As Trassa
        t = t1 : t1 = t2 : t2 = t
    End Sub
    ''' <summary>
    ''' The loop ends only on the first exception. It sums segment lengths and tracks min and max
    ''' over both ends of each segment. Pipe heights then raise HMAX but never lower HMin. The
    ''' result carries x=0, y set to the total length, and the min and max height descriptors.
    ''' </summary>
    Public Shared Function GetRangeGroundBlack(ByVal p As piket) As piket
        Dim Len = 0.0#
        Dim HMAX As Double = p.H1.H
        Dim HMin As Double = p.H1.H
        p.Reset()
        Do
            p.MoveNext()

            Try


                Len = Len + p.Current.Len
                HMAX = Math.Max(HMAX, p.Current.H1.H)
                HMin = Math.Min(HMin, p.Current.H1.H)
                HMAX = Math.Max(HMAX, p.Current.base.H1.H)
                HMin = Math.Min(HMin, p.Current.base.H1.H)
            Catch ex As Exception
                Exit Do
            End Try
        Loop

        'Обрабтка трубы
        Dim trblist = psm_Vars.ActiveTrassa.Trubs

        For i = 0 To trblist.Count - 1


            HMAX = Math.Max(HMAX, trblist(i).AXE.H1.H)
            HMAX = Math.Max(HMAX, trblist(i).AXE.base.H1.H)

        Next


        trblist = Nothing

        Return New piket(0, Len, New descrH(HMin), New descrH(HMAX))
    End Function



    Public Shared Function psm_Get_Center_Line(ByVal p As piket) As piket
        Try
            Dim dx, dy As Double
            Dim H, d As Double

            dx = Math.Min(p.x, p.base.x)
            dy = Math.Min(p.y, p.base.y)

            H = Math.Abs(p.x - p.base.x) / 2
            d = Math.Abs(p.y - p.base.y) / 2

            ' Midpoint of p and p.base: for (2,10) and (6,4) it gives (4,7). Any exception returns
            ' Nothing.
            Return New piket(dx + H, dy + d)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#Region "Перечисления"

    ''' <summary>
    ''' These fillers append to the caller's list without clearing it, so a repeat call duplicates
    ''' entries. Insertion order is the resulting list order.
    ''' </summary>
    Public Shared Sub LOAD_EU(ByRef str As List(Of String))
        str.Add("ПРОЦЕНТ")
        str.Add("Промилле")
        str.Add("Безразмерно")
    End Sub

    Public Shared Sub LOAD_OUT_OTM(ByRef str As List(Of String))
        str.Add("Вывод отметки без линии")
        str.Add("Вывод отметки с линией")
    End Sub

    Public Shared Sub LOAD_MAS_SEC(ByRef str As List(Of String))
        str.AddRange({"1:1", "1:10", "1:15", "1:20", "1:25", "1:40", "1:50", "1:75", "1:100"})
    End Sub

    Public Shared Sub LOAD_YESNO(ByRef str As List(Of String))
        str.Add("Да")
        str.Add("Нет")
    End Sub

    Public Shared Sub LOAD_SUB_TYPE_OBJ(ByRef str As List(Of String))
        str.Add("Здание")
        str.Add("Котлован")
        str.Add("ШРП")
    End Sub


    Public Shared Sub LOAD_CODE_PAGE(ByRef str As List(Of String))

        str.Add(LOC_RUS)
        str.Add(LOC_LTV)
    End Sub
#End Region

End Class
End Namespace
