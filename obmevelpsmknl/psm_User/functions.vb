' Spreads the markers for a route's crossings along the profile's x axis so that neighbouring
' markers do not overlap, moving them into the route's free cells. StreachObjects drives the pass.
' It builds one marker per positioned crossing, separates markers that share an x, and groups them
' into clusters whose neighbours are closer than the standard spacing. It then records each
' marker's starting position as its base, lays every cluster out over the free cells around the
' cluster's centre, and keeps merging and re-laying adjacent clusters until none overlap. Helpers
' read and write the shared trs.FreeRects, trs.HarPnts and psm_Vars state, so trs.FreeRects must
' exist and SetBaseX must run before any layout that measures from base positions.
Imports System
Imports obmevel.psm_atm.psm_logError
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports obmevel.psm_atm.psm_function_system
Imports obmevel.psm_atm.psm_base_diam
Imports obmevel.psm_atm.psm_string
Imports obmevel.psm_atm.psm_xml

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_traceLogic
Imports obmevel.psm_atm.constDrawLines
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_atm.psm_sys

Namespace psm_User

    Partial Public Class functions
        Public Shared a As Integer
        Public Shared b As Integer
        Public Shared c As Integer

        Public Const LOC_RUS As String = "Россия (1251)"
        Public Const LOC_LTV As String = "Литва (1257)"
        Public Shared CurrentPikets As Object = New arrPikets()

        ''' <summary>
        ''' Compares names case-insensitively by upper-casing both sides and returns the first
        ''' matching section, or Nothing when none matches; a Nothing name throws as soon as one
        ''' section is checked.
        ''' </summary>
        Public Shared Function SelectSecByName(ByRef psm_lib As Libs, Name As String) As psm_uni_Sec.psm_Universal_Sec
            For Each curSec As psm_uni_Sec.psm_Universal_Sec In psm_lib.Secs
                If curSec.Name.ToUpper = Name.ToUpper Then
                    Return curSec
                End If
            Next

            Return Nothing

        End Function
        ''' <summary>
        ''' Returns the reciprocal of the active section's masOut, for example 0.002 for a masOut of
        ''' 500, and falls back to 1 when there is no active section index or no active section
        ''' object.
        ''' </summary>
        Public Shared Function getDopmas() As Double

            If psm_Vars.ActiveSecIndex <> -1 Then
                If psm_Vars.uActiveSec IsNot Nothing Then
                    Return 1.0R / psm_Vars.uActiveSec.masOut
                End If
            End If

            Return 1.0R
        End Function


        ''' <summary>
        ''' Returns an empty string until settings have been loaded, and otherwise delegates to the
        ''' system user lookup.
        ''' </summary>
        Public Shared Function sys_GetUser() As String

            If psm_Vars.psmSettings Is Nothing = True Then Return ""

            Return Global.psm_atm.psm_sys.sys_GetUserA

        End Function


        ''' <summary>
        ''' Works only while a route is active, and uses the settings' NormaLen as the standard cell
        ''' spacing, with 0.27 used when there are no settings.
        ''' </summary>
        Public Shared Sub StreachObjects(ByRef trs As Trassa)

            If trs Is Nothing Then Return
            If psm_Vars.ActiveTrassaIndex = -1 Then Return

            Dim _DStand As Object
            _DStand = IIf(psm_Vars.psmSettings Is Nothing, 0.27, psm_Vars.psmSettings.NormaLen)

            ' Free cells are computed only when absent, so cells left from an earlier call are
            ' reused as they are.
            If trs.FreeRects Is Nothing Then trs.Get_free_cell(_DStand)

            Dim Piks As List(Of piket) = Get_Special_Pikest(trs, _DStand)

            ' Fewer than two positioned crossings give Nothing, so there is nothing to spread.
            If Piks Is Nothing Then Return

            SortLineXByPiketLien(Piks, 0, Piks.Count - 1)

            SpecialSetDx(trs, Piks)

            ' Sorts again because SpecialSetDx has just changed the x of duplicate markers.
            SortLineXByPiketLien(Piks, 0, Piks.Count - 1)

            '#  формируем Кластера площадей подходящих
            Dim Locs As List(Of piket()) = Get_special_Local(Piks, _DStand)

            '# определяем базовые координаты 
            SetBaseX(Locs)

            '#  раздвигаем каждый кластер этого трубопровода/участка трубопровода
            For i As Integer = 0 To Locs.Count - 1
                ' The first layout passes WB = True, so each cluster's width is measured from the
                ' base positions recorded by SetBaseX.
                Streach_Blok(trs, Locs(i), _DStand, Locs, True)
            Next

            ' Each call merges at most one overlapping pair and returns True, and every merge
            ' removes a cluster, so the loop ends once no adjacent clusters touch.
            Do While Steach_Blocks(trs, Locs, _DStand, False) = True
            Loop


            ResetOneFreeCell(Locs, trs, _DStand)

            '#  задаем для всех элементов profpos.x = базовые координаты
            Set_OffSet_Peres(trs, Locs)

            ' Saves the spread layout of the crossings for this route.
            psm_acad_Global.ObjAcfNet.acadnet_Oformlenie_Peres_Xrec_Save(trs)

        End Sub

        ''' <summary>
        ''' Returns a lone marker to its base x when nothing forced it to move: it must lie at least
        ''' DX_STD from every HarPnts x, sit exactly on a free cell, and have both neighbouring
        ''' cells unoccupied.
        ''' </summary>
        Public Shared Sub ResetOneFreeCell(ByRef Locs As List(Of piket()), ByRef trs As Trassa, DX_STD As Double)

            For Each curBlock As piket() In Locs
                If curBlock.Length = 1 Then

                    Dim onlyPeres As Boolean = True

                    '# проверка кластера на пренадлежность только к пересечению

                    Dim curX As Double
                    Dim mindx As Double

                    For i2 As Integer = 0 To trs.HarPnts.Count - 1

                        curX = trs.HarPnts(i2).x
                        mindx = Math.Abs((curBlock(0).base.x - curX))

                        ' A base x within DX_STD of any HarPnts point means the marker is not a
                        ' bare crossing, so it stays where it was placed.
                        If mindx < DX_STD Then
                            onlyPeres = False
                            Exit For
                        End If

                    Next

                    If onlyPeres = True Then

                        Dim idxFreeRect As Int32 = -1

                        '# определяем индекс свободной ячейки для одного пересечения
                        For i2 As Integer = 0 To trs.FreeRects.Count - 1

                            ' Exact equality is used, which works because Streach_Blok copies
                            ' free-cell x values directly into markers.
                            If curBlock(0).x = trs.FreeRects(i2).x Then
                                idxFreeRect = i2
                                Exit For
                            End If
                        Next

                        If idxFreeRect <> -1 Then

                            '# проверяем на возможный сдвиг
                            Dim difpix As Double = curBlock(0).x - curBlock(0).base.x

                            If difpix <> 0 Then
                                ' Both neighbours must be inside the list and free; a marker on
                                ' the first or last cell is therefore never reset.
                                Dim _rightidx As Integer = idxFreeRect - 1
                                Dim _leftidx As Integer = idxFreeRect + 1

                                Dim bRight As Boolean = False
                                Dim bLeft As Boolean = False

                                If _rightidx >= 0 And _rightidx < trs.FreeRects.Count Then
                                    bRight = IsFreeRect(Locs, trs.FreeRects(_rightidx))
                                End If


                                If _leftidx >= 0 And _leftidx < trs.FreeRects.Count Then
                                    bLeft = IsFreeRect(Locs, trs.FreeRects(_leftidx))
                                End If

                                If bRight And bLeft Then
                                    curBlock(0).x = curBlock(0).base.x
                                End If
                            End If

                        End If

                    End If

                End If
            Next

        End Sub

        ''' <summary>
        ''' A cell counts as free when no marker in any cluster has exactly its x; an empty Locs
        ''' makes every cell free.
        ''' </summary>
        Public Shared Function IsFreeRect(ByRef Locs As List(Of piket()), rect As piket) As Boolean

            For Each curBlock As piket() In Locs

                For Each curPket As piket In curBlock

                    If curPket.x = rect.x Then Return False

                Next

            Next

            Return True

        End Function

        ''' <summary>
        ''' Records each marker's current x and y as a new base piket, which later layout with WB =
        ''' True and ResetOneFreeCell measure against.
        ''' </summary>
        Public Shared Sub SetBaseX(ByRef Locs As List(Of piket()))
            For i As Integer = 0 To Locs.Count - 1
                Dim curP As piket
                For Each curP In Locs(i)

                    curP.base = New piket(curP.x, curP.y, Nothing, Nothing)

                Next
            Next

        End Sub

        ''' <summary>
        ''' Pushes each repeated x to the right by an amount that grows along the run, with the step
        ''' being 0.0005 of the route scale's x. For example, with ms.x 1000 and markers at 10, 10,
        ''' 10, the second moves to 10.5 and the third to 11, because every comparison is made
        ''' against the run's first marker.
        ''' </summary>
        Public Shared Sub SpecialSetDx(ByRef trsA As Trassa, ByRef piks As List(Of piket))

            ''# max Dx - Set
            Dim mDX As Double = 0.0005 * trsA.ms.x
            Dim dblDX As Double = 0

            Dim startIDX As Integer = 0

            For i As Integer = 0 To piks.Count - 2

                ' startIDX of -1 means no run is open, so the comparison starts from the current
                ' marker.
                Dim PosIDX As Integer = IIf(startIDX = -1, i, startIDX)

                Dim startX As Double = piks(PosIDX).x
                Dim nextX As Double = piks(i + 1).x

                Dim dx As Double = nextX - startX
                If dx = 0 Then

                    If startIDX = -1 Then
                        startIDX = i
                    End If

                    ' Moves the matching crossing's profile position and mirrors it into the
                    ' marker. When no crossing is found, the offset still accumulates for later
                    ' duplicates.
                    Dim p As Communic = trsA.Pereses.FindByHandelIDs_ByX(piks(i + 1).ID, False,
                                                                            trsA.AXE.ID, nextX, piks(i + 1).H1)

                    dblDX += mDX

                    If p IsNot Nothing Then
                        p.ProfPos.x += dblDX
                        piks(i + 1).x = p.ProfPos.x
                    End If

                Else
                    ' Any change in x closes the run and resets the accumulated offset.
                    dblDX = 0.0
                    startIDX = -1
                End If
            Next
        End Sub

        '#####################################################################################

        Public Shared Function GetIndexFreeRect(ByRef trs As Trassa, ByRef arr As piket(),
                                       D_STD As Double, FromBaseXCalcW As Boolean) As Integer


            ' Width comes from current positions, or from base positions when FromBaseXCalcW is
            ' set; the centre is always taken from the current first x.
            Dim w As Double = arr(arr.Length - 1).x - arr(0).x
            If FromBaseXCalcW = True Then
                w = arr(arr.Length - 1).base.x - arr(0).base.x
            End If

            Dim cX As Double = arr(0).x + w / 2.0R

            ' The search radius is the cluster width, or twice the spacing for narrow clusters.
            ' For example, with D_STD 0.27 and w 0.1, only cells within 0.54 of the centre
            ' qualify.
            Dim mindx As Double = IIf(w < D_STD, D_STD * 2.0R, w)

            Dim idx As Double = -1
            Dim distdx As Double
            Dim rdx As Double

            For i As Integer = 0 To trs.FreeRects.Count - 1

                distdx = Math.Abs(trs.FreeRects(i).x - cX)
                rdx = trs.FreeRects(i).x - cX

                If mindx > distdx Then
                    mindx = distdx
                    idx = i

                    ' When the nearest cell lies right of the centre, the cell to its left is
                    ' chosen. With cells at 5.0 and 5.3 and a centre of 5.2, the result is 0. The
                    ' result is -1 when no cell is within the radius.
                    If rdx > 0 And i > 0 Then
                        idx = i - 1
                    End If

                End If

            Next

            Return idx

        End Function


        Public Shared Function Get_Special_Pikest(trs As Trassa, D_STD As Double) As List(Of piket)

            If trs Is Nothing Then Return Nothing
            Dim returnL As New List(Of piket)

            For Each curP As Communic In trs.Pereses
                ' Crossings without a profile position produce no marker.
                If curP.ProfPos Is Nothing = False Then

                    Dim dblH As Double = HErrVAl()

                    ' When the height cannot be read, the error value from HErrVAl is kept.
                    Try
                        dblH = curP.ProfPos.H1.H
                    Catch ex As Exception
                    End Try

                    Dim curNewP As New piket(curP.ProfPos.x, curP.ProfPos.y, New descrH(dblH, "не определен"), Nothing)
                    curNewP.ID = curP.AXE.ID

                    ' Project crossings are keyed by their own route's axis rather than by the
                    ' crossing's axis.
                    If curP.IsProject = True Then
                        curNewP.ID = curP.MyTrassa.AXE.ID
                    End If


                    returnL.Add(curNewP)
                End If
            Next

            Dim IsGaz As Boolean = trs.IsGAZ

            If returnL.Count > 1 Then
                Return returnL
            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' Splits the ordered markers into clusters wherever the gap to the next marker reaches
        ''' D_STD. For example, with D_STD 0.27, x values 0, 0.1 and 1.0 give clusters [0, 0.1] and
        ''' [1.0]. The two end-of-list branches make sure the final cluster is added.
        ''' </summary>
        Public Shared Function Get_special_Local(ByRef piks As List(Of piket), D_STD As Double) As List(Of piket())
            Dim loc As New List(Of piket())
            Dim Ploc As New List(Of piket)
            Ploc.Add(piks(0))
            Dim dxr As Double

            For i As Integer = 0 To piks.Count - 2

                dxr = piks(i + 1).x - piks(i).x

                If dxr < D_STD Then
                    Ploc.Add(piks(i + 1))
                    If i = piks.Count - 2 Then
                        loc.Add(Ploc.ToArray)
                        Ploc.Clear()
                    End If
                Else
                    loc.Add(Ploc.ToArray)
                    Ploc.Clear()

                    If i = piks.Count - 2 Then
                        Ploc.Clear()
                        Ploc.Add(piks(i + 1))
                        loc.Add(Ploc.ToArray)
                    Else
                        Ploc.Add(piks(i + 1))
                    End If

                End If

            Next

            Return loc

        End Function

        Public Shared Sub Streach_Blok(ByRef trs As Trassa, ByRef arr As piket(), D_STD As Double, ByRef Locs As List(Of piket()), WB As Boolean)
            Dim length As Integer = arr.Length

            If length > 1 Then
                Dim fi As Double
                Dim ce As Double
                Dim imin As Integer
                Dim start_i As Integer

                Dim ind As Integer
                Dim cx As Double
                Dim st As Double

                Dim index As Integer

                Dim idx As Integer


                st = arr(0).base.x
                ' By default the span is measured from base positions; WB = False uses the current
                ' positions instead, as the re-layout after a merge does.
                fi = arr(length - 1).base.x - st

                If WB = False Then
                    st = arr(0).x
                    fi = arr(length - 1).x - st
                End If

                cx = st + fi / 2.0R

                '#  точка центра прямоугольника( квадрата ) стримывания для четного числа елементов из прямоугольника( квадрата )
                '# точка центра прямоугольника( квадрата ) стримывания для нечетного числа елементов из прямоугольника( квадрата )

                imin = IIf(length Mod 2 = 0, (length / 2.0R - 1.0R), (Math.Round((length / 2.0R) - 0.5R) - 1.0R))

                '# начальная позиция во втором цикле ( третьем )
                start_i = imin + 1

                '# максимально знаячение смещения для HalfLines
                ce = D_STD / 2.0R

                '# начальная Индекс свободного прямоугольника вокруг cx
                index = GetIndexFreeRect(trs, arr, D_STD, WB)

                '# первая смест для второго  цикла
                ind = 0

                '# для левого случая проверка на то есть ли нечетное число 
                If length Mod 2 <> 0 Then


                    ' For an odd count, the middle marker takes the chosen cell itself, and both
                    ' sides then start one cell away from it.
                    ce = 0
                    If index <> -1 Then
                        arr(imin + 1).x = trs.FreeRects(index).x
                    End If

                    start_i = imin + 2
                    ind = 1
                End If

                If index <> -1 Then

                    '# умный пересчет координат !
                    Dim iLeft As Integer = 0

                    '# первый цикл

                    For i As Integer = imin To 0 Step -1
                        ' The left half fills cells index - ind downward. Once cells run out,
                        ' markers are placed at -D_STD/2, -3*D_STD/2 and so on, measured from
                        ' zero.
                        idx = index - ind

                        If idx >= 0 And idx <= trs.FreeRects.Count - 1 Then
                            arr(i).x = trs.FreeRects(idx).x
                        Else
                            '# от центра через пол елемента и новые добавляемые 
                            Dim lPosX As Double = -(D_STD) / 2 - iLeft * D_STD
                            arr(i).x = lPosX
                            iLeft += 1
                        End If

                        ind += 1
                    Next


                    Dim iRight As Integer = 0

                    '# второй цикл
                    ind = 1


                    ' The right half fills cells upward, and any overflow continues past the last
                    ' HarPnts x in steps of D_STD starting at half a step.
                    For i As Integer = start_i To length - 1
                        idx = index + ind

                        If idx >= 0 And idx <= trs.FreeRects.Count - 1 Then
                            arr(i).x = trs.FreeRects(idx).x

                        Else
                            Dim rPosX As Double = trs.HarPnts(trs.HarPnts.Count - 1).x
                            Dim x As Double = rPosX + (D_STD) / 2 + iRight * D_STD
                            arr(i).x = x
                            iRight += 1
                        End If

                        ind += 1
                    Next

                End If

            Else
                ' A single marker takes the nearest cell if it is unoccupied, otherwise the next
                ' cell. An index of -1 or a cell past the end raises an exception, which is
                ' swallowed and leaves x unchanged.
                Dim index As Integer = GetIndexFreeRect(trs, arr, D_STD, WB)
                Try
                    If IsFreeRect(Locs, trs.FreeRects(index)) Then
                        arr(0).x = trs.FreeRects(index).x
                    Else
                        arr(0).x = trs.FreeRects(index + 1).x
                    End If
                Catch ex As Exception
                End Try

            End If

        End Sub

        ''' <summary>
        ''' Scans adjacent clusters and treats them as overlapping when the last marker's right
        ''' half-cell edge reaches the next cluster's left edge, compared at three decimals. For
        ''' example, with D_STD 0.27, 5.3 + 0.135 = 5.435 is at least 5.5 - 0.135 = 5.365.
        ''' </summary>
        Public Shared Function Steach_Blocks(ByRef trs As Trassa, ByRef locs As List(Of piket()),
                            D_STD As Double, WB As Boolean) As Boolean

            If locs.Count > 1 Then
                For i As Integer = 0 To locs.Count - 2
                    Dim cB As piket() = locs(i)
                    Dim nB As piket() = locs(i + 1)

                    Dim length As Integer = cB.Length
                    Dim cR As Double = cB(length - 1).x + D_STD / 2.0R
                    Dim nL As Double = nB(0).x - D_STD / 2.0R

                    If Math.Round(cR, 3) >= Math.Round(nL, 3) Then

                        ' locs(i) is a list indexer passed ByRef, so VB writes the enlarged array
                        ' back into the list after the call.
                        AddArray(locs(i), nB)
                        locs.Remove(nB)
                        ' Re-lays the merged cluster and stops scanning, because the list has
                        ' changed; the caller repeats the scan.
                        Streach_Blok(trs, locs(i), D_STD, locs, WB)
                        Return True
                    End If

                Next

            End If

            Return False

        End Function

        ''' <summary>
        ''' Enlarges dst with ReDim Preserve and appends a new piket for each added marker, copying
        ''' its x, y, base and ID.
        ''' </summary>
        Public Shared Sub AddArray(ByRef dst As piket(), add As piket())
            Dim dIndex As Integer = UBound(dst)
            Dim newIndex As Integer = dIndex + UBound(add) + 1

            ReDim Preserve dst(newIndex)
            Dim curP As piket

            For i As Integer = dIndex + 1 To newIndex
                curP = add(i - dIndex - 1)
                dst(i) = New piket(curP.x, curP.y)
                dst(i).base = curP.base
                dst(i).ID = curP.ID
            Next

        End Sub

        ''' <summary>
        ''' Rebuilds the route's offset collection from each crossing's offData in crossing order,
        ''' creating the collection first if needed.
        ''' </summary>
        Public Shared Sub ADD_OFFSETS_TO_TRASSA(ByRef trs As Trassa)

            If trs.offSets Is Nothing Then
                trs.offSets = New CLSOFFSETS
            End If

            trs.offSets.Clear()

            For Each curP As Communic In trs.Pereses
                trs.offSets.Add(curP.offData)
            Next

        End Sub
        ''' <summary>
        ''' Appends to Rets each index where the crossing at i has a negative offX and the crossing
        ''' at i + 1 a positive one, with crossings looked up by base x. Rets is not cleared first.
        ''' </summary>
        Public Shared Function GetFirstDmaxDmin(ByRef trs As Trassa, ByRef arr As piket(), ByRef Rets As List(Of Integer),
                                                ByRef Lind As Integer, ByRef Rind As Integer) As Integer

            For i As Integer = 0 To arr.Length - 2

                Dim pereses As Communic = trs.Pereses.FindByHandelIDs_ByX(arr(i).ID, False,
                                                    trs.AXE.ID, arr(i).base.x, arr(i).H1)

                Dim pereses2 As Communic = trs.Pereses.FindByHandelIDs_ByX(arr(i + 1).ID, False,
                                                    trs.AXE.ID, arr(i + 1).base.x, arr(i + 1).H1)


                If pereses Is Nothing = False And pereses2 Is Nothing = False Then
                    If pereses.offData.offX < 0 And pereses2.offData.offX > 0 Then

                        Rets.Add(i)

                    End If
                End If

            Next

            Lind = -1
            Rind = -1

            '#  отдельно проверяем случай когда указывающий пикет на пересечение стоит левее , правее оси при этом не обнаруживаем пересечения
            If Rets.Count = 0 Then

                Dim firstpereses As Communic = trs.Pereses.FindByHandelIDs_ByX(arr(0).ID, False,
                                                    trs.AXE.ID, arr(0).base.x, arr(0).H1)
                If firstpereses Is Nothing = False Then
                    If firstpereses.offData.offX < 0 Then
                        Lind = arr.Length - 2
                    End If

                    If firstpereses.offData.offX > 0 Then
                        Rind = 0
                    End If

                End If
            End If


        End Function

    End Class
End Namespace
