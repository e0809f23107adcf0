' Positions the labels of crossing communications on a profile so neighbouring texts do not
' overlap, and provides related helpers: font choice, text width, rounding and merging of volume
' records, well-catalog lookup, the top height of a route, section XML loading and the section
' tree. Set_OffSet_Peres first sets each crossing's horizontal offset and anchor, then uses
' GetLenText to push vertical offsets outward from anchor indices. POS_CALC_V_COLODED_ALL sorts
' records with SortLineV and totals them with pos_V_plus. Most members read the shared psm_Vars
' globals and the main form Fmain_, and skip UI work when that form is absent.
Imports psm_GEO.psm_GEO_Global
Imports obmevel.psm_colods
Imports System.Math
Imports psm_atm.psm_atm_Global
Imports obmevel.psm_pr_station
Imports obmevel.psm_pr_station_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_pos_classes

Namespace psm_User
    Partial Public Class functions

        ''' <summary>
        ''' Locs holds groups of pikets along the route. Each piket is matched to its crossing
        ''' Communic, and every found crossing gets offX and a reset offY. Then, for each group,
        ''' offY values are chained outward from the anchor indices so each label clears the one
        ''' beside it. Groups are processed in list order, so a group can adjust the edge crossing
        ''' of the neighbouring group.
        ''' </summary>
        Public Shared Sub Set_OffSet_Peres(ByRef trs As Trassa, ByVal Locs As List(Of piket()))
            ' im is the index of the current group in Locs, used to reach the previous and next
            ' groups.
            Dim im As Integer = 0
            For Each pks In Locs
                Dim ip As Integer = 0
                For Each pk In pks
                    ' Lookup is by piket ID, route axis ID, base x and height; Nothing means the
                    ' piket has no crossing and is skipped.
                    Dim com = trs.Pereses.FindByHandelIDs_ByX(pk.ID, False, trs.AXE.ID, pk.base.x, pk.H1)
                    If com IsNot Nothing Then
                        ' offY is reset to 0 on every call, so offsets never build up across
                        ' repeated runs.
                        If com.offData Is Nothing Then com.offData = New profil_per_offset
                        com.offData.offY = 0
                        ' The sign of offX shows which side of its base point the label was moved
                        ' to. For example, x = 105 and base.x = 100 give offX = 5, moved right,
                        ' while 95 gives -5, moved left. The sweeps below branch on this sign.
                        com.offData.offX = pk.x - pk.base.x
                        ' A project crossing records the axis of the route that owns it, and any
                        ' other crossing records its own axis.
                        If com.IsProject Then
                            com.offData.IDCOMM = com.MyTrassa.AXE.ID
                        Else
                            com.offData.IDCOMM = com.AXE.ID
                        End If
                        ' PlanPos keeps the crossing's plan x and y with its profile height, and
                        ' is left unchanged when there is no CrossPik.
                        If com.CrossPik IsNot Nothing Then
                            com.offData.PlanPos = New Point3d(com.CrossPik.x, com.CrossPik.y, com.ProfPos.H1.H)
                        End If
                    End If
                    ip += 1
                Next
                If pks.Length > 0 Then
                    Dim ir As New List(Of Integer)
                    Dim Lp As New List(Of Integer)
                    Dim CooResD As New List(Of Integer)
                    Dim Dmax As Integer = -1
                    Dim Dmin As Integer = -1
                    ' Fills CooResD with anchor indices into pks and returns Dmax and Dmin, using
                    ' -1 for none.
                    GetFirstDmaxDmin(trs, pks, CooResD, Dmax, Dmin)
                    ' When no anchors are returned, Dmax and Dmin are used as anchors if set. If
                    ' neither is set, this group gets no stacking.
                    If CooResD.Count = 0 Then
                        If Dmax <> -1 Then CooResD.Add(Dmax)
                        If Dmin <> -1 Then CooResD.Add(Dmin)
                    End If
                    If CooResD.Count > 0 AndAlso psm_acad_Global.Fmain_ IsNot Nothing Then
                        Dim gr As Graphics = Fmain_.GetGraphicsObjFromImage
                        ' Exit Sub ends the whole call here, so later groups keep only the offX
                        ' and reset offY from the first loop.
                        If gr Is Nothing Then Exit Sub

                        ' A single piket has no neighbour, so stacking needs at least two.
                        If pks.Count > 1 Then
                            For ipp As Integer = 0 To CooResD.Count - 1
                                ' Backward sweep from one past the anchor toward index 0. The
                                ' inner loop restarts at each iy, so a shift made near the anchor
                                ' is carried again to labels farther away.
                                For iy As Integer = CooResD(ipp) + 1 To 1 Step -1
                                    For ik As Integer = iy To 1 Step -1
                                        Dim pcur = trs.Pereses.FindByHandelIDs_ByX(pks(ik).ID, False, trs.AXE.ID, pks(ik).base.x, pks(ik).H1)
                                        Dim pp = trs.Pereses.FindByHandelIDs_ByX(pks(ik - 1).ID, False, trs.AXE.ID, pks(ik - 1).base.x, pks(ik - 1).H1)
                                        If pcur IsNot Nothing And pp IsNot Nothing Then
                                            ' Walking left stops at the first label moved right.
                                            ' Only left-moved labels are stacked, and a zero offX
                                            ' is left unchanged.
                                            If pp.offData.offX > 0 Then
                                                Exit For
                                            ElseIf pp.offData.offX < 0 Then
                                                Dim len1 = GetLenText(pp, gr)
                                                Dim len2 = GetLenText(pcur, gr)
                                                ' pp is lifted by the amount the neighbour's text
                                                ' plus its own lift goes past pp's text. For
                                                ' example, len1 = 10, len2 = 14 and pcur offY = 0
                                                ' give offY = 4. With len1 = 20, len2 = 14 and pcur
                                                ' offY = 8, the sum 22 > 20 gives offY = 2.
                                                If len1 < len2 Or len2 + pcur.offData.offY > len1 Then
                                                    pp.offData.offY = len2 + pcur.offData.offY - len1
                                                End If
                                            End If
                                        End If
                                        ' Once the sweep reaches index 0 for the first anchor, the
                                        ' last crossing of the previous group is stacked against
                                        ' pks(0) with the same rule. Any error in that step is
                                        ' ignored.
                                        If ik = 1 And ipp = 0 AndAlso im - 1 >= 0 Then
                                            Try
                                                Dim dpc = Locs(im - 1)
                                                Dim pkk = dpc(dpc.Length - 1)
                                                Dim pr As Communic = trs.Pereses.FindByHandelIDs_ByX(dpc(dpc.Length - 1).ID, False, trs.AXE.ID, dpc(dpc.Length - 1).base.x, dpc(dpc.Length - 1).H1)
                                                If pr IsNot Nothing And pp IsNot Nothing Then
                                                    If pr.offData.offX < 0 Then
                                                        Dim len1 = GetLenText(pr, gr)
                                                        Dim len2 = GetLenText(pp, gr)
                                                        If len1 < len2 Or len2 + pp.offData.offY > len1 Then
                                                            pr.offData.offY = len2 + pp.offData.offY - len1
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    Next
                                Next

                                ' Forward sweep from the anchor to the end. It mirrors the
                                ' backward sweep: each right-moved label is lifted above its left
                                ' neighbour.
                                For iy As Integer = CooResD(ipp) To pks.Length - 2
                                    For ik As Integer = iy To pks.Length - 2
                                        Dim pcur = trs.Pereses.FindByHandelIDs_ByX(pks(ik + 1).ID, False, trs.AXE.ID, pks(ik + 1).base.x, pks(ik + 1).H1)
                                        Dim pp = trs.Pereses.FindByHandelIDs_ByX(pks(ik).ID, False, trs.AXE.ID, pks(ik).base.x, pks(ik).H1)
                                        If pcur IsNot Nothing And pp IsNot Nothing Then
                                            ' Walking right stops at the first label moved left.
                                            If pcur.offData.offX < 0 Then
                                                Exit For
                                            ElseIf pcur.offData.offX > 0 Then
                                                Dim len1 = GetLenText(pp, gr)
                                                Dim len2 = GetLenText(pcur, gr)
                                                ' Same rule with the roles swapped. For example,
                                                ' len1 = 12, pp offY = 3 and len2 = 10 give pcur
                                                ' offY = 5.
                                                If len2 < len1 Or len1 + pp.offData.offY > len2 Then
                                                    pcur.offData.offY = len1 + pp.offData.offY - len2
                                                End If
                                            End If
                                        End If
                                        ' At the last pair for the last anchor, the first crossing
                                        ' of the next group is lifted above pcur when it was moved
                                        ' left. Any error in that step is ignored.
                                        If ik = pks.Length - 2 And ipp = CooResD.Count - 1 AndAlso im + 1 < Locs.Count Then
                                            Try
                                                Dim dpc = Locs(im + 1)
                                                Dim pkk = dpc(0)
                                                Dim pr As Communic = trs.Pereses.FindByHandelIDs_ByX(dpc(0).ID, False, trs.AXE.ID, dpc(0).base.x, dpc(0).H1)
                                                If pr IsNot Nothing And pcur IsNot Nothing Then
                                                    If pr.offData.offX < 0 Then
                                                        Dim len2 = GetLenText(pr, gr)
                                                        Dim len1 = GetLenText(pcur, gr)
                                                        If len2 < len1 Or len1 + pcur.offData.offY > len2 Then
                                                            pr.offData.offY = len1 + pcur.offData.offY - len2
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        End If
                                    Next
                                Next
                            Next
                        End If
                    End If
                End If
                im += 1
            Next
        End Sub
        '#########################################################
        Public Shared Function GetActualFontName() As String
            ' Fonts in order of preference, and the first one installed on the system is returned.
            Dim fntn() As String = {"GOST 2.304 type A", "ISOCPEUR", "Arial"}
            For Each fn As String In fntn
                For Each ff In FontFamily.Families
                    If ff.Name = fn Then
                        Return fn
                    End If
                Next
            Next
            ' Arial is returned even when no listed font is installed.
            Return "Arial"
        End Function
        '##########################################################################
        Public Shared Function GetLenText(ByVal c As Communic, ByVal gr As Graphics) As Double
            ' Measures the profile comment text of the communication, which is the text that gets
            ' drawn.
            Dim setems As String = c.Profil_Comment(True)
            Dim res As Double
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                Try
                    ' The pixel width is divided by the form's global scale to get drawing units.
                    ' With no form, or if measuring throws, the result stays 0.
                    res = gr.MeasureString(setems, Fmain_.gkfnt).Width / Fmain_.mas_Global
                Catch ex As Exception
                End Try
            End If
            Return res
        End Function
        '###########################################################################

        Public Shared Function Select_Standard_Otvod_(ByVal d As Integer, ByVal u As Double, ByVal a() As Integer) As Integer
            ' Returns 180 minus the first standard angle that u falls within ±d of, and 0 when
            ' none matches. For example, d = 5, u = 43 and a = {30, 45, 60} skip 30, match 45 and
            ' return 135.
            For i As Integer = 0 To a.Length - 1
                Dim ars As Boolean = u >= a(i) - d And u <= a(i) + d
                If ars Then
                    Return 180 - a(i)
                End If
            Next
            Return 0
        End Function
        '###########################################################################
        Public Shared Function PointInPolygone(ByVal poly As piket, ByVal p As piket) As Boolean
            Dim res As Boolean

            Return res
        End Function
        '###############################################################################################
        Public Shared Function FromXML_SEC(ByVal xmlStr As String) As psm_uni_Sec.psm_Universal_Sec
            Dim res As psm_uni_Sec.psm_Universal_Sec
            Try
                ' Deserializes the XML text into a section object, and any parse or type error
                ' returns Nothing.
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(psm_uni_Sec.psm_Universal_Sec))
                Dim xmlTextReader As New System.IO.StringReader(xmlStr)
                res = CType(serializer.Deserialize(xmlTextReader), psm_uni_Sec.psm_Universal_Sec)
            Catch ex As Exception
                GoTo Xer
            End Try
            Return res
Xer:        Return Nothing
        End Function
        '###############################################################################################
        Public Shared Function ActiveTrassaE() As obmevel.psm_knl.psm_Kernel.Trassa
            If psm_knl.psm_Global.psm_Vars.ActiveTrassa IsNot Nothing Then
                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    ' For a "Теплосеть" route or a GNB route, the property grid is shown and bound
                    ' to a new Selector_Trassa that wraps the route's selector. For any other type
                    ' it is hidden. The active route is returned either way.
                    If psm_knl.psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Or psm_knl.psm_Global.psm_Vars.ActiveTrassa.IsGNB Then
                        With CType(Fmain_.PropSelector, PropertyGrid)
                            Dim trp As New Selector_Trassa
                            trp.SelectUserTrassa = psm_knl.psm_Global.psm_Vars.ActiveTrassa.SelectorT
                            .SelectedObject = trp
                            .Visible = True
                        End With
                    Else
                        With CType(Fmain_.PropSelector, PropertyGrid)
                            .Visible = False
                        End With
                    End If

                End If
                Return psm_knl.psm_Global.psm_Vars.ActiveTrassa
            End If
            Return Nothing
        End Function
        '##################################################################
        Public Shared Function pos_Val_standart(ByVal val As Double) As Double
            ' Format yields a string with the configured number format, which is then converted
            ' back to Double. This rounds the value. For example, format "0.00" turns 1.236 into
            ' 1.24.
            Return Format(val, psm_Global.psm_Vars.psmSettings.format_posV)
        End Function
        '#####################################################################
        Public Shared Sub pos_V_plus(ByVal VSource As pos_VData, ByRef VDest As pos_VData)
            ' Adds the rounded source values into the destination's backing fields, so totals add
            ' up the same rounded numbers that are shown.
            VDest._V_VG += pos_Val_standart(VSource.V_VG)
            VDest._V_ZP += pos_Val_standart(VSource.V_ZP)
        End Sub
        '##################################################################
        Public Shared Function POS_CALC_V_COLODED_ALL(ByVal Trss As Trasses) As List(Of pos_VData)
            ' The "Нет" setting turns off the table, and the caller gets Nothing instead of an
            ' empty list.
            If psm_Global.psm_Vars.psmSettings.POS_Tabl_Out = "Нет" Then Return Nothing
            Dim res As New List(Of pos_VData)

            Dim sy As Double = 0
            Dim V_poss_ng As New pos_VData(New Data_Kreplenie(sy, Nothing, Nothing, 0, 0))
            ' The range string "1,N" is parsed into zero-based indexes 0 to N-1, with N taken from
            ' the global PrTrasses count. If parsing fails, an empty list is returned.
            Dim str As String = "1," + psm_Global.psm_Vars.PrTrasses.Count.ToString
            Dim vals() As String = str.Split(CType(",", Char))
            Dim ist As Integer = 0
            Dim ien As Integer = Trss.Count - 1
            Try
                ist = CType(vals(0), Integer) - 1
                ien = CType(vals(1), Integer) - 1
            Catch e As Exception
                Return res
            End Try
            For i As Integer = ist To ien
                Dim tr As Trassa = Trss(i)
                If tr Is Nothing Then Continue For
                If tr.Trubs Is Nothing Then Continue For
                With tr.Trubs
                    For it As Integer = 0 To .Count - 1
                        For j As Integer = 0 To 1
                            Dim isDn As Integer = 0
                        Next
                    Next
                End With
            Next
            If res.Count > 0 Then
                ' Sorting by _NameCol makes records with the same name adjacent, which the merge
                ' loop below needs.
                SortLineV(res, 0, res.Count - 1)
            End If
            Dim isAdded As Boolean = False
            For i As Integer = 0 To res.Count - 2
                Dim v1 As pos_VData = res(i)
                Dim v2 As pos_VData = res(i + 1)
                ' Adjacent records with the same name merge into the later one: v1's V_ZP is moved
                ' out of V_VG into V_ZP. For example, A(VG 5, ZP 2) followed by A(VG 4, ZP 1)
                ' becomes A(VG 2, ZP 3) with one extra connection. In a run of three, the third
                ' absorbs the already-merged second.
                If v1._NameCol = v2._NameCol Then
                    v2._V_VG -= pos_Val_standart(v1.V_ZP)
                    v2._V_ZP += pos_Val_standart(v1.V_ZP)
                    v2.ConnectCount += 1
                    v1.isRemove = True
                    isAdded = True
                Else
                    isAdded = False
                End If
            Next
            ' Removal goes backward so indexes not yet visited stay valid.
            For i As Integer = res.Count - 1 To 0 Step -1
                If res(i).isRemove Then
                    res.RemoveAt(i)
                End If
            Next
            ' The totals record sums all remaining rows and is appended last, so callers find the
            ' overall row at the end.
            For i As Integer = 0 To res.Count - 1
                Dim pos As pos_VData = res(i)
                pos_V_plus(pos, V_poss_ng)
            Next
            res.Add(V_poss_ng)
            Return res
        End Function
        ''' <summary>
        ''' Hoare quicksort by _NameCol with the middle element as pivot. It needs First and Last to
        ''' be valid indexes, and is only called when the list is non-empty.
        ''' </summary>
        Public Shared Sub SortLineV(ByRef ln As List(Of pos_VData), ByVal First As Integer, ByVal Last As Integer)

            Dim FirstIndex As Integer = First
            Dim LastIndex As Integer = Last

            ' The pivot is held as an object reference, so its key stays fixed while swaps move it
            ' within the list.
            Dim Bounder As pos_VData = ln((First + Last) \ 2)
            Do
                ' Сравнение объектов
                Do While ln(FirstIndex)._NameCol < Bounder._NameCol
                    FirstIndex += 1
                Loop
                Do While ln(LastIndex)._NameCol > Bounder._NameCol
                    LastIndex -= 1
                Loop
                If FirstIndex <= LastIndex Then
                    ' VB copies list items passed ByRef back into the list after the call, so this
                    ' swap really reorders ln.
                    Swap_pos_VData(ln(FirstIndex), ln(LastIndex))
                    FirstIndex += 1
                    LastIndex -= 1
                End If
            Loop Until FirstIndex > LastIndex
            ' Recursion on the left part and the right part. The scan loops stop at the pivot
            ' value, so neither runs past the range.
            If First < LastIndex Then SortLineV(ln, First, LastIndex)
            If FirstIndex < Last Then SortLineV(ln, FirstIndex, Last)
        End Sub
        '##############################################################################################################################
        Private Shared Sub Swap_pos_VData(ByRef v1 As pos_VData, ByRef v2 As pos_VData)
            Dim temp As pos_VData = v1
            v1 = v2
            v2 = temp
        End Sub
        '##############################################################################################################################
        Public Shared Function select_psm_colodecBytypeCol(ByVal tColodec As String, ByVal typeComm As String) As Sec_Clsses.psm_Colodec
            Try
                Dim ict As Sec_Clsses.ColodCatalog = Nothing

                ' The communication type selects which well catalog to search. Domestic and
                ' pressure sewers share cat_cols(2), and storm sewer and drainage share
                ' cat_cols(1). An unknown type leaves ict Nothing, and the result is Nothing.
                If typeComm = "Телефонная канализация" Then
                    ict = psm_Global.psm_Vars.db_Colodec_catalogTEL
                End If
                If typeComm = "Кабельная канализация" Then
                    ict = psm_Global.psm_Vars.db_Colodec_catalogKKN
                End If
                If typeComm = "Водопровод" Then
                    ict = psm_Global.psm_Vars.cat_cols(0)
                End If
                'Колодцы фекальной канализации
                If typeComm = "Бытовая канализация" Then
                    ict = psm_Global.psm_Vars.cat_cols(2)
                End If

                'Колодцы ливневой канализации - дождевая и дренаж
                If typeComm = "Дождевая канализация" Or typeComm = "Дренаж" Then
                    ict = psm_Global.psm_Vars.cat_cols(1)
                End If

                'Для напорной канализации
                If typeComm = "Напорная канализация" Then
                    ict = psm_Global.psm_Vars.cat_cols(2)
                End If
                If ict IsNot Nothing Then
                    For Each cl In ict.Colods
                        ' Matching ignores case and surrounding spaces, and the first matching
                        ' well wins.
                        If cl.TypeCol.Trim.ToUpper() = tColodec.Trim.ToUpper() Then
                            Return cl
                        End If
                    Next
                End If
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        '##############################################################################################################################
        Public Shared Function Max_HPiket_Profil_ByTrassa(ByVal trs As Trassa) As Double
            ' The result starts from the error-height value, so a route with no usable heights
            ' returns that value.
            If trs Is Nothing Then Return psm_function_system.HErrVAl()
            Dim res As Double = psm_function_system.HErrVAl()
            With trs.allredLines
                For i As Integer = 0 To .Count - 1
                    Try
                        Dim pik1 As Double = .Item(i).H1.H
                        Dim pik2 As Double = .Item(i).base.H1.H
                        ' Only red-line pikets whose two heights both lie between -100 and 2000
                        ' count. Items that throw are skipped.
                        If pik1 < 2000 And pik1 > -100 And (pik2 < 2000 And pik2 > -100) Then
                            res = Max(res, Max(pik1, pik2))
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
            With trs.Trubs
                For i As Integer = 0 To .Count - 1
                    ' Pipe axis heights are taken without the range filter or error handling.
                    res = Max(res, Max(.Item(i).AXE.H1.H, .Item(i).AXE.base.H1.H))
                Next
            End With
            Return res
        End Function
        '#########################################################################################################
        Public Shared Sub COMM_ADD_CFGSEC(ByVal _Name As String)
            ' Adds a new named section to the project library, then rebuilds the tree so the
            ' section shows at once.
            Dim sec As psm_uni_Sec.psm_Universal_Sec = New psm_uni_Sec.psm_Universal_Sec(_Name)
            psm_Global.psm_Vars.psm_lib.Secs.Add(sec)
            COMM_RELOAD_SEC_TREE()
        End Sub
        '###################################################################################################################
        Public Shared Sub COMM_RELOAD_SEC_TREE()
            If psm_acad_Global.Fmain_ Is Nothing Then Exit Sub
            ' Gets or creates the project sections root, then rebuilds its children from the
            ' library. Each node key is the section's index in Secs.
            Dim rt = Fmain_.Forms_CreateOrGetRoot("SEC_KEY", "Поперечники проекта", "sec.bmp")
            rt.Nodes.Clear()
            If psm_knl.psm_Global.psm_Vars.psm_lib Is Nothing Then Exit Sub
            For i As Integer = 0 To psm_knl.psm_Global.psm_Vars.psm_lib.Secs.Count - 1
                Dim nd = rt.Nodes.Add(i.ToString, psm_knl.psm_Global.psm_Vars.psm_lib.Secs(i).Name, "sec.bmp", "sec.bmp")
                SetNodeImage(nd, "sec.bmp")
            Next
            ' The template tree is refreshed after the project tree. If the project library is
            ' Nothing, the early exit above skips this refresh.
            COMM_RELOAD_SEC_TREE_REMOTE()
        End Sub
        '########################################################
        Public Shared Sub COMM_RELOAD_SEC_TREE_REMOTE()
            If psm_acad_Global.Fmain_ Is Nothing Then Exit Sub
            Dim rt = Fmain_.Forms_CreateOrGetRoot("SEC_KEY_REMOTE", "Шаблоны поперечников", "sec.bmp")
            ' The template root is rebuilt from the remote library in the same way, with node keys
            ' equal to indexes into its Secs.
            rt.Nodes.Clear()
            If psm_knl.psm_Global.psm_Vars.psm_lib_remote Is Nothing Then Exit Sub
            For i As Integer = 0 To psm_knl.psm_Global.psm_Vars.psm_lib_remote.Secs.Count - 1
                Dim nd = rt.Nodes.Add(i.ToString, psm_knl.psm_Global.psm_Vars.psm_lib_remote.Secs(i).Name, "sec.bmp", "sec.bmp")
                SetNodeImage(nd, "sec.bmp")
            Next
        End Sub
    End Class
End Namespace
