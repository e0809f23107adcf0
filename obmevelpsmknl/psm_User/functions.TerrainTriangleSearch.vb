' Looks up terrain data in a grid of cells (LocalRange). A coordinate maps to a cell by flooring
' it by SizeLocal and subtracting indexRange, and the code then gathers points or triangles from
' every cell that a segment, point or triangle covers. NextFindTrg asks a point for a candidate
' triangle, and CanAddTrg tests that candidate against nearby triangles with CrossLineTreang and
' vertex containment. Accepted candidates go into Treangles and then into the grid.
' GetLastCrossPnt, SelectPntFrom2Pnt and RemovePnt mark entries of CurrentPikets through FlRemove.
' All methods are Shared and work on the shared LocalRange, SizeLocal, indexRange, CurrentPikets
' and Treangles.
Imports System.Math
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports psm_atm.psm_sys

Imports obmevel.psm_dc.psm_dc_Func
Imports obmevel.psm_dc.psm_dc_NRS
Imports obmevel.psm_dc.psm_dc_Vars

Imports obmevel.psm_knl.psm_net
Imports obmevel.psm_knl.psm_atm
Namespace psm_User


    Partial Public Class functions

        ''' <summary>
        ''' Collects the triangles of one layer (TypeZem 0 to 3) from every grid cell whose square
        ''' meets Line. Triangles with the same ID_trg are added once, and triangles whose vertex
        ''' heights hold a Double extreme are skipped.
        ''' </summary>
        Public Shared Function SelectTrgsForLine(ByVal Line As piket, ByVal TypeZem As Integer) As arrPikets
            Dim lnrect As piket = Nothing
            Dim FlAdd As Boolean
            Dim fLocalSize As Integer
            Dim pntminIndexLocal As piket
            Dim pntMaxIndexLocal As piket
            Dim minIndex As piket

            Dim newArrTrg As New arrPikets
            ' ClientRect(1) yields the bounding rectangle: the corner in x and y, and the opposite
            ' corner in base.x and base.y.
            lnrect = Line.ClientRect(1)
            fLocalSize = SizeLocal

            ' Math.Floor rather than truncation keeps negative coordinates in the right cell. For
            ' example, with SizeLocal 100, x = -30 gives -1 and not 0.
            pntminIndexLocal = New piket(Math.Floor(lnrect.x / fLocalSize), Math.Floor(lnrect.y / fLocalSize))
            pntMaxIndexLocal = New piket(Math.Floor(lnrect.base.x / fLocalSize), Math.Floor(lnrect.base.y / fLocalSize))
            ' minIndex carries both cell ranges, the low cell in x/y and the high cell in base.
            ' For example, SizeLocal 100, rect x 250..430, y 120..180 and indexRange (1,0) give
            ' columns 1..3 and row 1.
            minIndex = New piket(pntminIndexLocal.x - indexRange.x, pntminIndexLocal.y - indexRange.y, , , New piket(pntMaxIndexLocal.x - indexRange.x, pntMaxIndexLocal.y - indexRange.y))
            ' The low bound is clamped to 0 and the high bound to the array's upper bounds. If the
            ' whole rect lies outside the grid, the For loops simply run zero times.
            minIndex.x = Math.Max(minIndex.x, 0)
            minIndex.y = Math.Max(minIndex.y, 0)
            minIndex.base.x = Math.Min(minIndex.base.x, UBound(LocalRange))
            minIndex.base.y = Math.Min(minIndex.base.y, UBound(LocalRange, 2))

            ' FlAdd is True unless the relevant load-mode setting contains "autocad". Layers 2 and
            ' 3 always use True, so only layers 0 and 1 consult a setting.
            FlAdd = Not Str_FindSubStr(psmSettings.ModeLoadTrg, "autocad", True, 0)
            If TypeZem = 1 Then FlAdd = Not Str_FindSubStr(psmSettings.ModeLoadTrg_red, "autocad", True, 0)
            If TypeZem = 2 Or TypeZem = 3 Then FlAdd = True
            Dim i As Integer
            Dim j As Integer
            Dim trg1 As piket
            Dim MasTrgs As arrPikets
            Dim q As Integer
            Dim m As Integer
            Dim FlNewTrg As Boolean
            Dim TrgID As String

            For i = minIndex.x To minIndex.base.x
                For j = minIndex.y To minIndex.base.y
                    If LocalRange(i, j) Is Nothing = False Then
                        trg1 = LocalRange(i, j).pos.Copy(True)
                        ' Builds the cell's square from its pos corner to pos + fLocalSize in both
                        ' axes, so the line test runs per cell.
                        trg1.Add(New piket(trg1.x + fLocalSize, trg1.y + fLocalSize))
                        If trg1.Rect_UnionLine(Line) Then
                            MasTrgs = Nothing
                            If TypeZem = 0 Then MasTrgs = LocalRange(i, j).eTrg 'треугольник окружающей среды
                            If TypeZem = 1 Then MasTrgs = LocalRange(i, j).pTrg 'треугольник зем. покрова
                            If TypeZem = 2 Then MasTrgs = LocalRange(i, j).gTrg 'Геологические границы
                            If TypeZem = 3 Then MasTrgs = LocalRange(i, j).iTrg 'Слои внутр. дренир.

                            If MasTrgs Is Nothing = False Then
                                For q = 0 To MasTrgs.Count - 1
                                    FlNewTrg = True

                                    TrgID = MasTrgs.Item(q).ID_trg
                                    ' The new triangle is compared with each triangle already
                                    ' collected, and the scan stops at the first comparison that
                                    ' gives False.
                                    For m = 0 To newArrTrg.Count - 1

                                        If FlAdd Then
                                            FlNewTrg = (TrgID <> newArrTrg.Item(m).ID_trg)
                                        Else
                                            ' In "autocad" mode the comparison is False, and the
                                            ' candidate is dropped, either when the IDs match or
                                            ' when ObjAcCmd reports that the compared collected ID
                                            ' does not exist.
                                            FlNewTrg = (TrgID <> newArrTrg.Item(m).ID_trg) And ObjAcCmd.COMM_ACAD_PRIMITIVE_ISEXIST(newArrTrg.Item(m).ID_trg)
                                        End If
                                        If FlNewTrg = False Then Exit For
                                    Next


                                    If FlNewTrg Then
                                        Dim ea As Double
                                        Dim eb As Double
                                        Dim ec As Double
                                        Dim FlNotTrg As Boolean
                                        ' The three vertices are trg, trg.base and trg.base.base,
                                        ' and H1.H is each vertex's height.
                                        ea = MasTrgs.Item(q).H1.H
                                        eb = MasTrgs.Item(q).base.H1.H
                                        ec = MasTrgs.Item(q).base.base.H1.H
                                        ' A height equal to Double.MaxValue or Double.MinValue
                                        ' rejects the triangle. Or is used here, not OrElse, so
                                        ' all six comparisons are always evaluated.
                                        FlNotTrg = (ea = Double.MaxValue Or ea = Double.MinValue _
                                                   Or eb = Double.MaxValue Or eb = Double.MinValue _
                                                   Or ec = Double.MaxValue Or ec = Double.MinValue)
                                        If FlNotTrg = False Then newArrTrg.Add(MasTrgs.Item(q))
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Next
            Return newArrTrg
        End Function

        ''' <summary>
        ''' Returns the cell index of a point with the same floor-and-offset rule. For example,
        ''' SizeLocal 100, point (250, -30) and indexRange (1,-2) give cell (2-1, -1+2) = (1, 1).
        ''' </summary>
        Public Shared Function index_getLocalRect_ForPiket(ByVal pnt As piket) As piket
            ' The result is not clamped, so callers must check it against the bounds of
            ' LocalRange.
            Return New piket(Math.Floor(pnt.x / SizeLocal) - indexRange.x, Math.Floor(pnt.y / SizeLocal) - indexRange.y)
        End Function

        ''' <summary>
        ''' Gathers the ePks points of the square block of cells within r cells of pk's cell, so r =
        ''' 0 reads just that one cell. A point stored in several cells is added once per cell.
        ''' </summary>
        Public Shared Function index_get_Local_Pikets(ByVal pk As piket, ByVal r As Integer) As arrPikets
            Dim pOff As piket = indexRange.Copy(True)
            Dim indexLocal As piket

            indexLocal = index_getLocalRect_ForPiket(pk)

            ' The block is clamped on each side separately, so near an edge of the grid it shrinks
            ' instead of failing.
            Dim minIndex As New piket(indexLocal.x - r, indexLocal.y - r)
            Dim MaxIndex As New piket(indexLocal.x + r, indexLocal.y + r)
            If minIndex.x < 0 Then minIndex.x = 0
            If minIndex.y < 0 Then minIndex.y = 0
            If MaxIndex.x > UBound(LocalRange) Then MaxIndex.x = UBound(LocalRange)
            If MaxIndex.y > UBound(LocalRange, 2) Then MaxIndex.y = UBound(LocalRange, 2)
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim newArr As New arrPikets

            newArr.Clear()
            For i = minIndex.x To MaxIndex.x
                For j = minIndex.y To MaxIndex.y
                    If LocalRange(i, j) Is Nothing = False Then
                        For k = 0 To LocalRange(i, j).ePks.Count - 1
                            newArr.Add(LocalRange(i, j).ePks.Item(k))
                        Next
                    End If
                Next
            Next

            Return newArr
        End Function

        ''' <summary>
        ''' Gives True only when LastTrg exists and InTreang reports pnt inside it. A Nothing
        ''' triangle gives False.
        ''' </summary>
        Private Shared Function PntInLastTrg(ByVal pnt As piket, ByVal LastTrg As piket) As Boolean
            If LastTrg Is Nothing = False Then
                If LastTrg.InTreang(pnt) Then Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the eTrg triangles of every cell under Trg's bounding rectangle, with no
        ''' duplicate filtering. Indices are not clamped here, so the rectangle must map inside
        ''' LocalRange.
        ''' </summary>
        Public Shared Function GetTrgsSosedTrg(ByVal Trg As piket) As arrPikets
            Dim fLocalSize As Integer = SizeLocal
            Dim lnrect As piket = Nothing
            Dim newArrTrg As New arrPikets
            lnrect = Trg.ClientRect(1)
            Dim pntMaxIndexLocal As piket
            Dim pntminIndexLocal As piket
            Dim minIndex As piket
            pntminIndexLocal = New piket(Math.Floor(lnrect.x / fLocalSize), Math.Floor(lnrect.y / fLocalSize))
            pntMaxIndexLocal = New piket(Math.Floor(lnrect.base.x / fLocalSize), Math.Floor(lnrect.base.y / fLocalSize))
            minIndex = New piket(pntminIndexLocal.x - indexRange.x, pntminIndexLocal.y - indexRange.y, , , New piket(pntMaxIndexLocal.x - indexRange.x, pntMaxIndexLocal.y - indexRange.y))

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer


            For i = minIndex.x To minIndex.base.x
                For j = minIndex.y To minIndex.base.y
                    If LocalRange(i, j) Is Nothing = False Then

                        ' A triangle listed in several covered cells is added once for each such
                        ' cell.
                        For k = 0 To LocalRange(i, j).eTrg.Count - 1
                            newArrTrg.Add(LocalRange(i, j).eTrg.Item(k))
                        Next
                    End If
                Next
            Next
            Return newArrTrg
        End Function


        ''' <summary>
        ''' Works like GetTrgsSosedTrg but widens the cell block by one cell on every side, which
        ''' also catches triangles stored only in neighbouring cells.
        ''' </summary>
        Public Shared Function GetTrgsSosedTrg1(ByVal Trg As piket) As arrPikets
            Dim fLocalSize As Integer = SizeLocal
            Dim lnrect As piket = Nothing
            Dim newArrTrg As New arrPikets
            lnrect = Trg.ClientRect(1)
            Dim pntMaxIndexLocal As piket
            Dim pntminIndexLocal As piket
            Dim minIndex As piket
            pntminIndexLocal = New piket(Math.Floor(lnrect.x / fLocalSize), Math.Floor(lnrect.y / fLocalSize))
            pntMaxIndexLocal = New piket(Math.Floor(lnrect.base.x / fLocalSize), Math.Floor(lnrect.base.y / fLocalSize))
            minIndex = New piket(pntminIndexLocal.x - indexRange.x, pntminIndexLocal.y - indexRange.y, , , New piket(pntMaxIndexLocal.x - indexRange.x, pntMaxIndexLocal.y - indexRange.y))

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer


            ' The widened range can leave the array near the edges. The Try around each cell
            ' swallows that error, so such cells are skipped, as is any cell whose read fails part
            ' way.
            For i = minIndex.x - 1 To minIndex.base.x + 1
                For j = minIndex.y - 1 To minIndex.base.y + 1
                    Try
                        If LocalRange(i, j) Is Nothing = False Then


                            For k = 0 To LocalRange(i, j).eTrg.Count - 1
                                newArrTrg.Add(LocalRange(i, j).eTrg.Item(k))
                            Next
                        End If
                    Catch ex As Exception

                    End Try

                Next
            Next
            Return newArrTrg
        End Function


        ''' <summary>
        ''' Tests segment pLine1-pLine2 against the three edges of trg in the order edge 1, 2, 3. A
        ''' Nothing endpoint gives False.
        ''' </summary>
        Public Shared Function CrossLineTreang(ByVal pLine1 As piket, ByVal pLine2 As piket, ByVal trg As piket) As Boolean
            If pLine1 Is Nothing = False And pLine2 Is Nothing = False Then
            Else
                Return False
            End If
            ' The segment is held as one piket: its x/y come from pLine1, and base points to
            ' pLine2.
            Dim Lines As piket = New piket(pLine1.x, pLine1.y, , , pLine2)
            Dim LinePnts(1) As piket
            LinePnts(0) = Nothing
            LinePnts(1) = Nothing
            ' TrgCross is the same array object as LinePnts, so the three CrossLine calls share
            ' one output buffer.
            Dim TrgCross() As piket = LinePnts

            'Проверка: Если пересечений совсем нет , то..
            If Not Lines.ShodLine(trg, trg.base) Then
                If Lines.CrossLine(trg, trg.base, TrgCross, 0, True) = 0 Then Return True
            End If

            If Not Lines.ShodLine(trg.base, trg.base.base) Then
                If Lines.CrossLine(trg.base, trg.base.base, TrgCross, 0, True) = 0 Then Return True
            End If

            If Not Lines.ShodLine(trg.base.base, trg) Then
                ' If no edge returns early, control falls off the end and the function gives the
                ' Boolean default, False.
                If Lines.CrossLine(trg.base.base, trg, TrgCross, 0, True) = 0 Then Return True
            End If
        End Function


        ''' <summary>
        ''' Asks p for a triangle over CurrentPikets and classifies it with CanAddTrg. The first
        ''' pass (SecontFind False) never accepts a triangle: it only hands the candidate out
        ''' through noneTrg.
        ''' </summary>
        Public Shared Function NextFindTrg(ByVal p As piket, ByVal SecontFind As Boolean, ByRef noneTrg As piket) As piket
            Dim i As Integer
            Dim j As Integer
            Dim l As Integer
            ' The index outputs i, j and l of FindTrg are not used afterwards.
            Dim newTrg As piket = p.FindTrg(CurrentPikets, i, j, l)
            ' FlAdd starts at 1, so when no triangle is found the acceptance branch below is not
            ' taken.
            Dim FlAdd As Integer = 1
            If newTrg Is Nothing = False Then
                FlAdd = CanAddTrg(newTrg, p)
                If FlAdd = 0 And SecontFind Then
                    ' On the second pass an accepted triangle (code 0) goes into Treangles first
                    ' and into the grid afterwards, in the branch below.
                    Treangles.Add(newTrg)
                End If
                ' Code 2 means p already lies in a neighbouring triangle. The candidate is then
                ' returned in both passes, without being stored.
                If FlAdd = 2 Then Return newTrg
            End If
            If SecontFind = False Then
                ' noneTrg may be Nothing here if FindTrg found nothing.
                noneTrg = newTrg
                Return Nothing
            Else
                If newTrg Is Nothing = False And FlAdd = 0 Then
                    Dim newArrTrg As New arrPikets
                    newArrTrg.Add(newTrg)
                    ' Registers the accepted triangle in the grid cells under layer 0, the same
                    ' layer that GetTrgsSosedTrg reads, so later calls of CanAddTrg see it.
                    index_Add_Treang_LocalSpace(newArrTrg, 0, False)
                    Return newTrg
                End If
            End If
            Return Nothing
        End Function


        ' Return 2 - Если точка в треугольнике
        ' Return 1 - Соседние треугольники 
        Public Shared Function CanAddTrg(ByVal newtrg As piket, ByVal p As piket) As Integer
            ' Neighbours are the layer-0 triangles from the cells under newtrg's bounding
            ' rectangle. Each neighbour is checked in list order, and the first one that decides
            ' the result wins.
            Dim necTrgs As arrPikets = GetTrgsSosedTrg(newtrg)

            If necTrgs Is Nothing Then Return 0

            Dim i As Integer
            Dim trg As piket
            For i = 0 To necTrgs.Count - 1
                If necTrgs(i) Is Nothing = False Then
                    trg = necTrgs(i)

                    ' Containment of p is checked before any conflict test, so a neighbour holding
                    ' p gives 2 even if it would also give 1.
                    If trg.InTreang(p) Then
                        Return 2
                    End If


                    ' Each of newtrg's three edges is tested against the neighbour, and so is each
                    ' triangle's vertices lying inside the other. Any hit gives 1.
                    If CrossLineTreang(newtrg, newtrg.base, trg) Then Return 1
                    If CrossLineTreang(newtrg.base, newtrg.base.base, trg) Then Return 1
                    If CrossLineTreang(newtrg.base.base, newtrg, trg) Then Return 1

                    If trg.TrgPntInTrg(newtrg) Or newtrg.TrgPntInTrg(trg) Then Return 1
                End If
            Next
            Return 0
        End Function


        ''' <summary>
        ''' Crosses segment ln with the three edges of trg and keeps the first crossing point of
        ''' each edge. When two edges cross, the point farther from ln is returned and its paired
        ''' value among c, a and b goes to RemovePnt.
        ''' </summary>
        Public Shared Function GetLastCrossPnt(ByVal ln As piket, ByVal trg As piket) As piket
            Dim part1(1) As piket
            Dim part2(1) As piket
            Dim part3(1) As piket
            part1(0) = Nothing
            part1(1) = Nothing
            part2(0) = Nothing
            part2(1) = Nothing
            part3(0) = Nothing
            part3(1) = Nothing

            Dim newp As piket = Nothing
            ' Edge trg-base pairs with c, base-base.base with a, and base.base-trg with b.
            ln.CrossLine(trg, trg.base, part1, 0, True)
            ln.CrossLine(trg.base, trg.base.base, part2, 0, True)
            ln.CrossLine(trg.base.base, trg, part3, 0, True)

            If part1(0) Is Nothing = False And part2(0) Is Nothing = False Then
                RemovePnt(SelectPntFrom2Pnt(ln, part1(0), part2(0), newp, c, a))
            Else
                If part2(0) Is Nothing = False And part3(0) Is Nothing = False Then
                    RemovePnt(SelectPntFrom2Pnt(ln, part2(0), part3(0), newp, a, b))
                Else
                    If part3(0) Is Nothing = False And part1(0) Is Nothing = False Then
                        RemovePnt(SelectPntFrom2Pnt(ln, part3(0), part1(0), newp, b, c))
                    Else
                        ' Only zero or one crossing reaches this branch. One crossing is returned
                        ' and its paired value flagged, and with none the result is Nothing and
                        ' nothing is flagged.
                        If newp Is Nothing Then
                            ' On a single-line If, both statements after Then depend on the
                            ' condition, so RemovePnt runs only for an edge that crossed.
                            If part1(0) Is Nothing = False Then newp = part1(0) : RemovePnt(c)
                            If part2(0) Is Nothing = False Then newp = part2(0) : RemovePnt(a)
                            If part3(0) Is Nothing = False Then newp = part3(0) : RemovePnt(b)
                        End If
                    End If
                End If
            End If
            Return newp

        End Function

        ''' <summary>
        ''' Sets FlRemove on one entry of CurrentPikets. An index out of range, or any other error,
        ''' is swallowed and nothing is marked.
        ''' </summary>
        Public Shared Sub RemovePnt(ByVal index As Integer)
            Try

                CurrentPikets.Item(index).FlRemove = True
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Returns, through retPnt, whichever of p1 and p2 is farther from base, together with its
        ''' paired index. Ties go to p1. For example, base (0,0), p1 (3,4) at length 5 and p2 (6,8)
        ''' at length 10 give p2 and ind2.
        ''' </summary>
        Public Shared Function SelectPntFrom2Pnt(ByVal base As piket, ByVal p1 As piket, ByVal p2 As piket, ByRef retPnt As piket, ByVal ind1 As Integer, ByVal ind2 As Integer) As Integer
            If base.Len(p1) >= base.Len(p2) Then retPnt = p1 : Return ind1
            retPnt = p2 : Return ind2
        End Function


    End Class
End Namespace
