' Places prepared tables into the drawing, handles route deletion with the reloads that follow it,
' and supports piket loading. PSM_COMM_TAB puts each table from Ent_Tabs_Col at a user-picked
' point and builds a well coordinate table from DataBaseColodec beside each one. For the first of
' those tables only, it also adds coupling tables and a summary text from TablMuft. DELETE_TRS
' removes route axes and then runs a fixed chain of reloads and spatial indexing, which stops
' early if region rectangles cannot be built. The piket helpers build selection filter strings
' from psmSettings and read height values from TEXT and MTEXT entities into an arrPikets list.
' Shared state such as CurrTypeObjLoad, DataBaseColodec and the piket buffers is read and written
' across these methods.
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports System.Windows.Forms
Imports obmevel
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_IO
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_User

Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global_Constant
Imports obmevel.psm_knl.psm_Kernel_Constant
Imports obmevel.psm_knl.psm_function_system

Imports psm_ac.PanelCommands
Imports psm_ac.PanelCommands.psm_interface_all

Imports milania.CollectionsOP
Imports milania.StringFuntion


Imports Oda = Autodesk.AutoCAD.DatabaseServices
Imports Acd = Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors

Namespace psm_Cmd
    Partial Public Class psm_commads

        ''' <summary>
        ''' Needs Ent_Tabs_Col to be filled beforehand and an active file, and the user picks the
        ''' insertion point. Tables are stacked downward from that point: ootst starts at the picked
        ''' y and drops by each placed table's height plus 10.
        ''' </summary>
        Public Shared Sub PSM_COMM_TAB()

            If Ent_Tabs_Col Is Nothing Then
                MessageBox.Show("Таблицы не сформированы")
                Exit Sub
            End If

            If Commander.Get_ActiveFile() Then

                Dim pnt = acad_function_net.acadnet_GetPoint("Укажите точку размещения таблицы", "", False)



                If Not pnt Is Nothing Then
                    Dim ootst = pnt.y

                    ' Reloads the well list and sorts it by the key Noramlize_Zero_Digit builds
                    ' from each Col_Number with 5, so the coordinate rows follow that order.
                    psm_Vars.PrTrasses.GET_DATABASE_COLODEC_ALL()
                    DataBaseColodec = DataBaseColodec.OrderBy(Function(x) Noramlize_Zero_Digit(x.Col_Number, 5)).ToList

                    Dim muftDone As Boolean = False
                    For Each Ent In Ent_Tabs_Col
                        Dim nameTable = ""

                        Dim btTabl = DirectCast(Ent, Oda.Table)
                        ' The source table is moved and a clone is added. nameTable is then used
                        ' as the handle to read the added copy back, and that copy's width fixes
                        ' smxx, the x of the coordinate table 15 units to its right. Example:
                        ' position x 100 and width 80 give smxx 195.
                        btTabl.Position = New Point3d(pnt.x, ootst, 0)
                        acad_function_net.acadnet_add_entity(btTabl.Clone(), nameTable, "")
                        Dim te = acad_function_net.acadnet_Primitive_GetByHandle(nameTable, Nothing, False)

                        Dim smxx = btTabl.Position.X + DirectCast(te, Oda.Table).Width + 15

                        ' The coordinate table is rebuilt on every pass from the same
                        ' DataBaseColodec data, so each placed table gets its own copy beside it.
                        Dim Tabl As New Oda.Table
                        Tabl.SetDatabaseDefaults()
                        Tabl.IsHeaderSuppressed = True
                        Tabl.IsTitleSuppressed = True
                        Tabl.ColorIndex = 7

                        Dim TxtColor As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(ColorMethod.ByAci, 7)

                        ' Rows are one title, one header, one per well and one spare. Wells
                        ' skipped below leave their rows empty at the bottom.
                        Tabl.SetSize(DataBaseColodec.Count + 2 + 1, 3)

                        Dim strs_col As New List(Of String)
                        For Each Dc In DataBaseColodec
                            If IsNothing(Dc) Then Continue For

                            Dim PLx As String = "0"
                            Dim PLy As String = "0"
                            ' Coordinates come from the right pipe's axis plan segment, or else
                            ' from the left one. They are rounded to two places and written with a
                            ' comma separator, e.g. 1234.567 becomes "1234,57".
                            If Dc._RightTrb IsNot Nothing Then
                                PLx = Format(Math.Round(Dc._RightTrb.AXE.PlanSegment.x, 2), "#.00").Replace(".", ",")
                                PLy = Format(Math.Round(Dc._RightTrb.AXE.PlanSegment.y, 2), "#.00").Replace(".", ",")
                            ElseIf Dc._LeftTrb IsNot Nothing Then
                                PLx = Format(Math.Round(Dc._LeftTrb.AXE.PlanSegment.x, 2), "#.00").Replace(".", ",")
                                PLy = Format(Math.Round(Dc._LeftTrb.AXE.PlanSegment.y, 2), "#.00").Replace(".", ",")
                            End If

                            ' A well with neither pipe keeps "0" and is left out. A formatted
                            ' value is never the literal "0", because "#.00" always emits a
                            ' decimal part.
                            If PLx <> "0" And PLy <> "0" Then strs_col.Add(Dc.Col_Number & vbTab & PLx & vbTab & PLy)
                        Next

                        Try
                            ' rinx starts at 1 so that the first data row lands on row 2, below
                            ' the title and header.
                            Dim rinx = 1
                            SetMergeCell(Tabl, 0, 0, 0, 2)
                            psm_out.SetTextTabl(Tabl, 0, 0, "Ведомость координат")


                            SetValsCell(Tabl, 1, 0, "Номер колодца", TxtColor, 0, 2.5)
                            SetValsCell(Tabl, 1, 1, "X", TxtColor, 0, 2.5)
                            SetValsCell(Tabl, 1, 2, "Y", TxtColor, 0, 2.5)
                            Tabl.Columns(0).Width = 20
                            Tabl.Columns(1).Width = 20
                            Tabl.Columns(2).Width = 20

                            For Each sc In strs_col
                                rinx += 1
                                Dim pa = sc.Split(vbTab)

                                SetValsCell(Tabl, rinx, 0, pa(0), TxtColor, 0, 2.5)
                                ' The column headed X receives the stored y value, and the column
                                ' headed Y receives the stored x value.
                                SetValsCell(Tabl, rinx, 1, pa(2), TxtColor, 0, 2.5)
                                SetValsCell(Tabl, rinx, 2, pa(1), TxtColor, 0, 2.5)
                            Next

                            Dim nameTable2 = ""
                            Tabl.Position = New Point3d(smxx, ootst, 0)
                            acad_function_net.acadnet_add_entity(Tabl.Clone(), nameTable2, "")
                            Dim te_2 = DirectCast(acad_function_net.acadnet_Primitive_GetByHandle(nameTable2, Nothing, False), Oda.Table)


                            ' The coordinate table's right edge plus 15 gives smxx2, where the
                            ' coupling tables start. The second coupling table goes a further 100
                            ' to the right.
                            Dim smxx2 = te_2.Position.X + te_2.Width + 15


                            Try

                                ' This block sits inside the loop over Ent_Tabs_Col; muftDone
                                ' limits the coupling tables and the summary text to the first
                                ' table in that list.
                                If TablMuft IsNot Nothing AndAlso Not muftDone Then
                                    muftDone = True


                                    Dim tmp_T = New List(Of String)
                                    For Each str As String In TablMuft
                                        ' Rows containing ПНД after upper-casing pass through
                                        ' ReplaceVal with 5 and "0.0". The first coupling table is
                                        ' then drawn from these rows at smxx2 on the picked y.
                                        If str.ToUpper.IndexOf("ПНД") <> -1 Then str = ReplaceVal(str, 5, "0.0")
                                        tmp_T.Add(str)
                                    Next
                                    CreateSmlpTable(tmp_T, New piket(smxx2, pnt.y, Nothing, Nothing, Nothing, Nothing, "", False))

                                    ' Make_list reduces tmp_T with the given index set, and mL2 is
                                    ' reduced again with {0, 2, 4}. The summary below reads three
                                    ' tab-separated fields from each mL2 row.
                                    tmp_T = Make_list(tmp_T, {0, 1, 2, 3, 5, 6})

                                    Dim mL2 = Make_list(tmp_T, {0, 2, 4})

                                    Dim hns = New HashSet(Of String)

                                    ' Rows 0 and 1 and the last row are skipped, so only the rows
                                    ' in between feed the keys. Example: with 5 rows, ii runs from
                                    ' 2 to 3. The HashSet keeps each distinct pair of the first
                                    ' two fields once.
                                    For ii = 2 To mL2.Count - 2
                                        Dim paz = mL2(ii).Split(vbTab)

                                        hns.Add(paz(0) & vbTab & paz(1))

                                    Next

                                    Dim rnl = New List(Of String)

                                    For Each txt In hns
                                        Dim paz = txt.Split(vbTab)
                                        ' The match is by the leading key fields over the rows the
                                        ' key loop read.
                                        Dim findLst = mL2.GetRange(2, mL2.Count - 3).FindAll(Function(x) x.StartsWith(txt & vbTab, StringComparison.Ordinal))
                                        If findLst Is Nothing Then Continue For

                                        Dim sum = 0.0
                                        Dim kol = 0
                                        ' Only rows whose third field converts to a value above
                                        ' zero add to kol and sum, while findLst.Count still
                                        ' counts every matching row. The comparison and addition
                                        ' on that string field rely on implicit conversion to a
                                        ' number.
                                        For Each sloka In findLst
                                            Dim paz2 = sloka.Split(vbTab)
                                            If paz2(2) > 0 Then
                                                kol += 1
                                                sum += paz2(2)
                                            End If
                                        Next

                                        ' Each distinct key yields one line with its total number
                                        ' of couplings, followed by the count and sum of the
                                        ' positive values.
                                        rnl.Add("Дкол = " & paz(0) & " мм " & vbTab & "всего: " & vbTab & findLst.Count.ToString & " муфт" & vbTab & "Заделка муфты DN/OD " & paz(1) & " бетоном В35 F2300 W12" & vbTab & "шт/м3" & vbTab & kol.ToString & vbTab & "/" & sum.ToString)
                                    Next

                                    Dim yxs = ""
                                    For Each ch In rnl
                                        yxs += ch & vbCrLf
                                    Next


                                    ' The summary lines are placed as MText at smxx, 50 units
                                    ' above the current stacking y, which puts them over the
                                    ' coordinate table.
                                    Dim MtTxt = acad_function_net.acadnet_Create_Mtext(New piket(smxx, ootst + 50, Nothing, Nothing, Nothing, Nothing, "", False), yxs, 2.5, 0, "0.6")
                                    If Not MtTxt Is Nothing Then
                                        Dim nmz = ""
                                        acad_function_net.acadnet_add_entity(MtTxt, nmz, "")
                                    End If


                                    ' The middle rows of tmp_T are deduplicated and sorted. The
                                    ' two head rows are then put back in front in their original
                                    ' order, so the second coupling table lists each distinct row
                                    ' once under the same heading.
                                    Dim strSootns = New HashSet(Of String)

                                    For i = 2 To tmp_T.Count - 2
                                        strSootns.Add(tmp_T(i))
                                    Next

                                    Dim vtmp_t = New List(Of String)
                                    vtmp_t.AddRange(strSootns)
                                    vtmp_t.Sort()
                                    vtmp_t.Insert(0, tmp_T(1))
                                    vtmp_t.Insert(0, tmp_T(0))

                                    CreateSmlpTable(vtmp_t, New piket(smxx2 + 100, pnt.y, Nothing, Nothing, Nothing, Nothing, "", False))



                                End If

                            Catch ex As Exception
                                ' A failure in the coupling part only shows this message, and the
                                ' coordinate table already added stays in the drawing.
                                MessageBox.Show("Ошибка 76 В выводе таблицы муфт")
                            End Try

                        Catch ex As Exception
                            MessageBox.Show("Ошибка в выводе ведомости координат: " & ex.Message)
                        End Try

                        ' Moves the next table down by the placed table's height plus a 10-unit
                        ' gap.
                        If te IsNot Nothing Then
                            ootst -= DirectCast(te, Oda.Table).Height + 10
                        End If

                    Next

                End If

            End If
        End Sub


        Sub COMM_TRASSES_ADD_EVENTS_TO_AXIS()


        End Sub

        ''' <summary>
        ''' Removes the drawing axis of every route in trs that has one, then clears PrComms.
        ''' Dependent data is rebuilt in a fixed order: axes, server solution, plans tree, vinosky,
        ''' the global object index, region rectangles, local-space indexes, then futlars and
        ''' specification. Errors in most steps are swallowed so that later steps still run.
        ''' </summary>
        Shared Sub DELETE_TRS(trs As Trasses)

            For Each trsItem As Trassa In trs
                If trsItem Is Nothing Then Continue For
                If trsItem.AXE Is Nothing Then Continue For
                acad_function_net.acadnet_Primitive_Delete(trsItem.AXE.ID)
            Next

            PrComms.Clear()

            Try
                COMM_RELOAD_PROJAXE(True, True, True)
            Catch ex As System.Exception
                MessageBox.Show("Ошибка загрузки осей трасс: " & ex.Message)

            End Try

            Try
                COMM_RELOAD_SERVER_SOLUTION_NEW()
            Catch ex As System.Exception

            End Try


            Try
                Dim myProjTrs As TreeNode = Fmain_.Forms_CreateOrGetRoot("PLAN_MY", "Проекты с моим участием", "plans.bmp")
                Dim OtherTrs As TreeNode = Fmain_.Forms_CreateOrGetRoot("PLAN_OTHER", "Другие проекты", "plans.bmp")
                COMM_ADD_ITEM_PLANS_TREE(myProjTrs, False)
            Catch ex As Exception

            End Try

            COMM_LOAD_VINOSKY()

            functions.INDEX_ADD_ALL_OBJECTS(False)

            Try

                Dim ff = functions.Index_Create_Global_RegionRects()

                ' If region rectangles are not built, or building them throws, the method returns
                ' here. In that case local indexing, futlars and specification are not reloaded.
                If ff = False Then Exit Sub

            Catch ex As Exception

                Exit Sub
            End Try


            Dim force As Boolean = False

            Try

                ' Project communications are indexed with 2 and server ones with 3. Pikets are
                ' indexed only when vPrPikets exists.
                functions.index_Add_AnyComm_LocalSpace(psm_Vars.PrComms, 2, True, force)
                functions.index_Add_AnyComm_LocalSpace(psm_Vars.SvComms, 3, True, force)

                If vPrPikets IsNot Nothing Then
                    functions.index_Add_Piket_LocalSpace(vPrPikets, 3, force)
                End If
            Catch ex As System.Exception

            End Try

            COMM_LOAD_PLAN_FUTLARS()
            COMM_LOAD_SPECIFICATION_ALL_OBJECTS()

        End Sub

        ''' <summary>
        ''' With resetZak, the start form is always shown and retZak reports whether the work state
        ''' afterwards is 3. Without it, state 3 calls acad_Plan_isZakazLife and sets retZak True,
        ''' and state 1 shows the form. In every other case retZak keeps the value the caller
        ''' passed.
        ''' </summary>
        Shared Sub FIRST_START(resetZak As Boolean, ByRef retZak As Boolean)

            If resetZak Then

                '------------------------------------
                Dim frm As New FrmFirstStart()
                frm.ShowDialog()
                Dim modstart = acad_function_net.acadnet_Plan_isWorkState()

                If modstart = 3 Then
                    retZak = True
                Else : retZak = False
                End If

            Else

                Dim modstart = acad_function_net.acadnet_Plan_isWorkState()

                If modstart = 3 Then
                    acad_function_net.acad_Plan_isZakazLife()
                    retZak = True
                End If

                If modstart = 1 Then
                    Dim frm As New FrmFirstStart()
                    frm.ShowDialog()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Draws the profile of ActiveTrassa through psm_out, always passing True as the fourth
        ''' argument, and returns that call's integer result.
        ''' </summary>
        Function COMM_PROFIL_OUT(ByVal pathOut As String, ByVal AsSaveFile As Boolean, fl As Boolean) As Integer
            Return psm_out.psmOut_profil_draw(ActiveTrassa, pathOut, AsSaveFile, True, fl)

        End Function
        ''' <summary>
        ''' Refreshes P_PATH_OTM from the main form when one exists, then looks up height values for
        ''' RedPiketsAll and clears CurrTypeObjLoad.
        ''' </summary>
        Shared Sub COMM_PIKET_LOAD_ALL(withtxtH As Boolean, prog As psm_Service_Progress)

            If Fmain_ IsNot Nothing Then
                P_PATH_OTM = Fmain_.CreatePointsForPath()
            End If

            COMM_FIND_HVALS_PIKETS(RedPiketsAll, True)

            CurrTypeObjLoad = ""

        End Sub

        ''' <summary>
        ''' All four buffers are cleared first, and Clear on the two Object parameters is resolved
        ''' at run time. In drawing mode the buffers are refilled by Commander.psm_load_piktes_all.
        ''' Otherwise each server loader name of type .opsm is passed to LoadAsPnt, and these
        ''' buffers are not filled here.
        ''' </summary>
        Shared Sub acadnet_piket_reload_all(ByRef BufferPik As Object,
                                   ByRef SourcePiketHVal As arrPikets,
                                   ByRef BufferPik_RED As Object,
                                   ByRef SourcePiketHVal_RED As arrPikets,
                                   withfindtxtH As Boolean)

            BufferPik.Clear()
            SourcePiketHVal.Clear()
            BufferPik_RED.Clear()
            SourcePiketHVal_RED.Clear()

            '=============
            If Str_FindSubStr(psmSettings.ModeLoadPik, "autocad", True, 0) Then

                Commander.psm_load_piktes_all(BufferPik, SourcePiketHVal, BufferPik_RED, SourcePiketHVal_RED, withfindtxtH)

            Else

                Dim listf = New List(Of arrPikets)

                For i = 0 To psm_acad_Global.SRV_LDR.Names.Count - 1

                    Dim name = psm_acad_Global.SRV_LDR.Names(i)

                    If psm_sys.isFileType(name, ".opsm") Then

                        LoadAsPnt(name, 0)

                    End If

                Next


            End If

        End Sub

        ''' <summary>
        ''' Builds a comma-separated name pattern from the block names in psmSettings, using the RED
        ''' list or the normal one. FilterPiketCode picks the wildcard form: 0 gives *name*, 1 gives
        ''' *name, 2 gives name*, and 3 gives the bare name. Example: PIKET;PSM_PIKET with code 0
        ''' gives *PIKET*,*PSM_PIKET*.
        ''' </summary>
        Shared Function acadnet_str_filter_snejinka(asRed As Boolean) As String

            Dim typ = psmSettings.FilterPiketCode()

            Dim pikets() As String = Nothing

            Try
                Dim buf As String = IIf(asRed, psmSettings.wsBlkNames_RED, psmSettings.wsBlkNames)


                ' When the setting is empty, the default block names are saved and read back
                ' into buf before it is split.
                If psmSettings.wsBlkNames = "" And Not asRed Then
                    ' Only the normal list gets this default, and the RED list is split as stored.
                    psmSettings.wsBlkNames = "PIKET;PSM_PIKET"
                    psmSettings.Save()
                    buf = psmSettings.wsBlkNames
                End If

                pikets = buf.Split(";")

            Catch ex As System.Exception

            End Try

            Dim sr = ""

            For i = 0 To pikets.Length - 1

                If typ = 0 Then
                    sr = sr & "*" & pikets(i) & "*" & ","
                End If

                If typ = 1 Then
                    sr = sr & "*" & pikets(i) & "" & ","
                End If

                If typ = 2 Then
                    sr = sr & "" & pikets(i) & "*" & ","
                End If

                If typ = 3 Then
                    sr = sr & "" & pikets(i) & "" & ","
                End If

            Next

            Try
                ' Drops the trailing comma. If the code is none of 0–3, sr stays empty, Mid gets a
                ' negative length and throws, and the empty string is returned.
                sr = Mid(sr, 1, sr.Length - 1)
            Catch ex As Exception

            End Try

            Return sr

        End Function

        ''' <summary>
        ''' Builds the entity type list for piket selection. ВСЕ, or a setting that cannot be read,
        ''' gives the full list. Otherwise each matched keyword appends its types in the fixed order
        ''' below, so Точка and Круг matching give point,circle whatever their order in the setting.
        ''' </summary>
        Shared Function acadnet_piket_filter_tyepObj() As String

            Dim rslt As String
            Dim stxx = ""
            Dim newTypPik = ""
            Try
                newTypPik = psmSettings.wsDiaacadTypes.ToUpper
            Catch ex As System.Exception
                newTypPik = "ВСЕ"
            End Try

            If newTypPik = "ВСЕ" Then
                rslt = "arc,ellipse,polyline,lwpolyline,circle,point,hatch"
            Else

                If Str_FindSubStr(newTypPik, "Точка", True, 0) Then
                    stxx = stxx & "point,"
                End If

                If Str_FindSubStr(newTypPik, "Дуга", True, 0) Then
                    stxx = stxx & "arc,"
                End If

                If Str_FindSubStr(newTypPik, "Эллипс", True, 0) Then
                    stxx = stxx & "ellipse,"
                End If

                If Str_FindSubStr(newTypPik, "Круг", True, 0) Then
                    stxx = stxx & "circle,"
                End If

                If Str_FindSubStr(newTypPik, "Поли", True, 0) Then
                    stxx = stxx & "lwpolyline,polyline,"
                End If

                If Str_FindSubStr(newTypPik, "Штрих", True, 0) Then
                    stxx = stxx & "hatch,"
                End If

                Try
                    ' Trims the trailing comma. When no keyword matched, stxx is empty, Mid is
                    ' called with start 0 and throws, and the result stays empty.
                    If Mid(stxx, stxx.Length, 1) = "," Then
                        stxx = Mid(stxx, 1, stxx.Length - 1)
                    End If
                Catch ex As Exception

                End Try

                rslt = stxx

            End If

            Return rslt

        End Function

        ''' <summary>
        ''' Reads piket heights from TEXT entities on layers sloys, then from MTEXT, each under a
        ''' document lock and a single transaction. Every non-null result of
        ''' acadnet_primitive_GetPiketH is added to SourcePikeHVal. CurrTypeObjLoad names the kind
        ''' being read while each loop runs.
        ''' </summary>
        Shared Sub acadnet_piket_load_textH(sloys As String, asRed As Boolean, ByRef SourcePikeHVal As arrPikets)

            Dim lyrs_txt_select = acad_function_net.acadnet_primitive_Select(sloys, "TEXT", "", Nothing)

            Dim db = acad_function_net.acadnet_document_GetDatabase()
            Dim doc = acad_function_net.acadnet_document_Get()


            Using doc.LockDocument

                If Not lyrs_txt_select Is Nothing Then

                    CurrTypeObjLoad = "текст"
                    Using tr As Oda.Transaction = db.TransactionManager.StartTransaction
                        For i = 0 To lyrs_txt_select.Count - 1

                            ' Progress is reported every 100 objects, or every 1000 when more than
                            ' 1000 are selected. Example: 2500 texts report at 0, 1000 and 2000.
                            Dim kolizy As Integer = IIf(lyrs_txt_select.Count > 1000, 1000, 100)

                            If i Mod kolizy = 0 Then
                                prog_load.OutCurrent_(i, lyrs_txt_select.Count)
                            End If

                            Dim oid = lyrs_txt_select(i).ObjectId
                            Dim h_red = acad_function_net.acadnet_primitive_GetPiketH(tr, oid)

                            If Not h_red Is Nothing Then
                                SourcePikeHVal.Add(h_red)
                            End If

                        Next
                        CurrTypeObjLoad = ""
                        tr.Commit()

                    End Using

                End If

            End Using

            ' The TEXT selection is released before the MTEXT selection is taken.
            acad_function_net.SelSet_Dispose(lyrs_txt_select)


            Using doc.LockDocument

                Dim lyrs_txt_select2 = acad_function_net.acadnet_primitive_Select(sloys, "MTEXT", "", Nothing)

                If Not lyrs_txt_select2 Is Nothing Then

                    CurrTypeObjLoad = "многострочный текст"
                    Using tr As Oda.Transaction = db.TransactionManager.StartTransaction
                        For i = 0 To lyrs_txt_select2.Count - 1

                            Dim kolizy As Integer = IIf(lyrs_txt_select2.Count > 1000, 1000, 100)

                            If (i Mod kolizy) = 0 Then
                                prog_load.OutCurrent_(i, lyrs_txt_select2.Count)
                            End If

                            Dim h_red = acad_function_net.acadnet_primitive_GetPiketH(tr, lyrs_txt_select2(i).ObjectId)
                            If Not h_red Is Nothing Then
                                SourcePikeHVal.Add(h_red)
                            End If


                        Next
                        CurrTypeObjLoad = ""
                        tr.Commit()
                    End Using
                End If

                acad_function_net.SelSet_Dispose(lyrs_txt_select2)
            End Using

        End Sub


    End Class
End Namespace
