' Provides drawing commands for the routes (Trassa) held in psm_Global.psm_Vars: volume-of-works
' tables for wells and trenches, length and material reports and labels, tables built from the
' clipboard or from the active route, deletion of routes by type, and a check that recolors 3D
' faces crossed by contour polylines. The report commands read PrTrasses or ActiveTrassa and turn
' route pipes into tab-separated rows. Those rows are either copied to the clipboard or passed to
' a table builder. COMM_POS_TRS_V sorts rows into a well list and a trench list and hands each to
' CreateVtab, which sorts, lays out and totals a six-column table, then asks where to place it.
' Plan labels go at the midpoint of each pipe's plan segment.
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports psm_proj
Imports Database = Autodesk.AutoCAD.DatabaseServices.Database
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors
Imports CommandMethod = Autodesk.AutoCAD.Runtime.CommandMethodAttribute

Namespace PanelCommands
    Partial Public Class Commander
        ''' <summary>
        ''' Text height for every cell written by CreateVtab and for the plan labels placed by the
        ''' label commands.
        ''' </summary>
        Public Const vert_Htxt As Double = 2.5

        ''' <summary>
        ''' создает таблицу ведомости объемов работ
        ''' </summary>
        ''' <param name="recs">список строк объема</param>
        ''' <param name="NameF">заголовки типа работы</param>
        ''' <remarks></remarks>
        Public Sub CreateVtab(ByVal recs As List(Of String), ByVal NameF As String())
            ' Sorts the caller's list in place, so the caller sees the new order. The rows are
            ' still in NormalizeRec form here, so the sort runs on that text before UnNormalizeRec
            ' converts each row back.
            recs.Sort()
            Dim i As Integer
            For i = 0 To recs.Count - 1
                recs(i) = obmevel.psm_knl.psm_function_system.UnNormalizeRec(recs(i), ".")
                ' Only the first tab becomes "-", which joins the first two fields into one
                ' interval cell; "1<tab>2<tab>…" becomes "1-2<tab>…". The remaining fields stay
                ' tab-separated for the split below.
                recs(i) = Replace(recs(i), vbTab, "-", 1, 1)
            Next
            Dim tab As Teigha.DatabaseServices.Table
            tab = New Teigha.DatabaseServices.Table()
            tab.SetDatabaseDefaults()

            tab.IsHeaderSuppressed = True
            tab.IsTitleSuppressed = True
            tab.ColorIndex = 7

            Dim cb As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, 7)

            ' There are two header rows, then one row per record starting at row 2, then a final
            ' totals row; an empty list gives three rows holding only the headers and "Итого:".
            ' The six columns are the interval, two size columns and three volume columns.
            tab.SetSize(recs.Count + 3, 6)
            ' "Интервал" spans both header rows of column 0, and the size and volume captions span
            ' columns 1-2 and 3-5 of row 0. "Итого:" spans columns 0-2 of the last row, so the
            ' totals sit under the volume columns.
            psm_ac.psm_Cmd.psm_commads.SetMergeCell(tab, 0, 0, 1, 0)
            psm_ac.psm_Cmd.psm_commads.SetMergeCell(tab, 0, 1, 0, 2)
            psm_ac.psm_Cmd.psm_commads.SetMergeCell(tab, 0, 3, 0, 5)
            psm_ac.psm_Cmd.psm_commads.SetMergeCell(tab, tab.Rows.Count - 1, 0, tab.Rows.Count - 1, 2)

            Dim ColW As Double
            ColW = 16
            ' Column 0, which holds the interval, is 20 wide and every other column is 16.
            psm_ac.psm_Cmd.psm_commads.SetWithCol(tab, 0, 20)
            For i = 1 To tab.Columns.Count - 1
                psm_ac.psm_Cmd.psm_commads.SetWithCol(tab, i, ColW)
            Next
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 0, 0, "Интервал", cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 0, 1, "Показатели размеров", cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 0, 3, "Объемы, м3", cb, 0, vert_Htxt)

            ' Only NameF(0) is read; it captions the first size column, for example "h, м" for
            ' wells or "L, м" for trenches.
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 1, 1, NameF(0), cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 1, 2, "s, м2", cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 1, 3, "V вынут.", cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 1, 4, "V замещ.", cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, 1, 5, "V обрат.", cb, 0, vert_Htxt)
            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, tab.Rows.Count - 1, 0, "Итого:", cb, 0, vert_Htxt)
            Dim irows As Integer = 2
            ' Running sums of the three volume columns, indexed j - 3 for columns 3 to 5.
            Dim dbl(2) As Double
            For i = 0 To recs.Count - 1
                ' Each record must split into at least six fields after the merge above. With
                ' fewer fields, mas(j) raises an index error outside the Try, and that error
                ' propagates out of the method before any table is placed.
                Dim mas() As String = recs(i).Split(Chr(9))
                For j = 0 To tab.Columns.Count - 1
                    psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, i + irows, j, mas(j), cb, 0, vert_Htxt)
                    If j > 2 Then
                        ' CDbl on a non-numeric volume field also throws outside the Try. Worked
                        ' example: volumes 1.5, 2 and 0.5 in column 3 give dbl(0) = 4.
                        dbl(j - 3) += CDbl(mas(j))
                    End If
                    ' Totals are written while handling the last record. For j from 0 to 2 the
                    ' index j - 3 is negative, so the array access throws and the empty Catch
                    ' skips it; only columns 3 to 5 receive a total.
                    Try
                        If i = recs.Count - 1 Then
                            psm_ac.psm_Cmd.psm_commads.SetValsCell(tab, tab.Rows.Count - 1, j, CStr(dbl(j - 3)), cb, 0, vert_Htxt)
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Next
            ' The table is placed only when Get_ActiveFile returns True and the user picks a
            ' point; otherwise it is built and then discarded.
            If Get_ActiveFile() Then
                Dim piPnt As psm_Kernel.piket = acad_function_net.acadnet_GetPoint("Укажите точку размещения таблицы", "", False)
                If piPnt IsNot Nothing Then
                    tab.Position = New Point3d(piPnt.x, piPnt.y, 0)

                    Dim strHand As String = ""
                    ' A clone is added to the drawing because the in-memory original is disposed
                    ' just after, whether or not it was placed.
                    acad_function_net.acadnet_add_entity(CType(tab.Clone(), Teigha.DatabaseServices.Entity), strHand, "")
                End If
            End If
            tab.Dispose()
        End Sub
        <CommandMethod("PSM_TRS_LENS_REPORT")>
        Public Sub REPORT_LENS()
            ' Nothing happens when no project routes are loaded.
            If psm_Global.psm_Vars.PrTrasses IsNot Nothing Then
                Dim lstTrs As List(Of psm_Kernel.Trassa) = psm_Global.psm_Vars.PrTrasses.ToList
                If lstTrs.Count = 0 Then Exit Sub
                ' The empty check runs again after this filter, so a project with no storm-sewer
                ' routes ends the command without a report.
                lstTrs = lstTrs.FindAll(Function(x) x.TypeComm = "Дождевая канализация")
                If lstTrs.Count = 0 Then Exit Sub
                ' The BIM model is built from the filtered routes only, and Add_Materials is
                ' called with 1 and pos = 1 to fill the specif list read below.
                Dim bimmod As New BIM_Model(lstTrs)
                Dim pos As Integer = 1
                bimmod.Add_Materials(1, pos)
                Dim strSpecif As String = ""
                For Each midd As InfoMaterials In bimmod.specif
                    ' Each specification entry becomes one CRLF-terminated line of position, name,
                    ' quantity and unit, separated by tabs.
                    strSpecif &= midd.NumPos & vbTab & midd.name & vbTab & midd.Count & vbTab & midd.EdIzm & vbCrLf
                Next
                ' The report goes to the clipboard and is also shown in full in the message box.
                System.Windows.Forms.Clipboard.SetText(strSpecif)
                MsgBox("Отчет по длинам в буфере обмена " & vbCrLf & strSpecif)
            End If
        End Sub
        <CommandMethod("PSM_TRS_LENS_MLEADER")>
        Public Sub COMM_TRS_ML()
            Dim ed As Editor = acad_function_net.acadnet_document_Get.Editor
            Dim pso As PromptEntityOptions = New PromptEntityOptions(vbCrLf & "Выберите объекты: ")
            Dim prGet As PromptSelectionResult = ed.GetSelection()

            ' A cancelled or failed selection ends the command with no output.
            If prGet.Status = PromptStatus.OK Then
                ' Holds one entry per distinct leader name together with its summed length.
                Dim LeadList As New List(Of infoUnit)
                Try
                    For Each selObj As SelectedObject In prGet.Value
                        Dim midd As String = ""
                        Dim pl As psm_Kernel.piket = Nothing
                        Dim objMl As Teigha.DatabaseServices.Entity = acad_function_net.acadnet_Primitive_GetByID(selObj.ObjectId, Nothing, midd, pl)
                        If TypeOf objMl Is MLeader Then
                            Try
                                ' The upper-cased MText is split on every "L": part 0 is the name
                                ' and part 1 the length. For example, "pe110 l=12,5" gives name
                                ' "PE110" and length text "=12,5". A name that itself contains L
                                ' is cut at that letter, so part 1 is not a number and the leader
                                ' is skipped; text with no L fails on midInfo(1), and the inner
                                ' Catch skips it.
                                Dim midInfo() As String = CType(objMl, MLeader).MText.Text.ToUpper.Split("L"c)
                                Dim Len As Double = 0
                                Dim strName As String = midInfo(0).Trim
                                Dim friju As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                                ' The comma becomes the current culture's decimal separator and
                                ' "=" is dropped, so "=12,5" parses as 12.5 under either separator
                                ' convention.
                                Dim strCountcool As String = midInfo(1).Trim.Replace(",", friju).Replace("=", "")
                                If Double.TryParse(strCountcool, Len) Then
                                    ' Names are matched exactly after trimming and upper-casing. A
                                    ' repeated name adds its length, so two "PE110" leaders of
                                    ' 12.5 and 7 give 19.5.
                                    Dim find As infoUnit = LeadList.Find(Function(x) x.Name = strName)
                                    If find Is Nothing Then
                                        Dim newpipe As New infoUnit(strName, Len)
                                        LeadList.Add(newpipe)
                                    Else
                                        find.Count += Len
                                    End If

                                End If
                            Catch ex As Exception

                            End Try

                        End If
                    Next
                Catch ex As Exception

                End Try

                ' Nothing is reported when no leader text parsed.
                If LeadList.Count > 0 Then
                    Dim strOut As String = ""
                    Dim poz As Integer = 1
                    For Each pip As infoUnit In LeadList
                        ' The total length is divided by 6 and rounded up: 19.5 / 6 = 3.25 gives
                        ' 4, and 12 gives 2.
                        Dim rounds As Integer = CInt(Math.Ceiling(pip.Count / 6))
                        ' Each line reads position, name, then total length and the rounded count
                        ' separated by " / ".
                        strOut &= poz & vbTab & pip.Name & vbTab & pip.Count & " / " & rounds & vbCrLf
                        poz += 1
                    Next
                    System.Windows.Forms.Clipboard.SetText(strOut)
                    MsgBox("Очет по длинам в буфере обмена" & vbCrLf & strOut)
                End If
            End If


        End Sub
        ''' <summary>
        ''' отчет по длинам не через команду отчет а при помощи мтекста на чертеже
        ''' </summary>
        ''' <remarks></remarks>
        <CommandMethod("PSM_TRS_LENS_TEXT_TO_PLAN")>
        Public Sub COMM_TRS_MATERS()
            If psm_Global.psm_Vars.PrTrasses IsNot Nothing Then
                If psm_Global.psm_Vars.PrTrasses.Count = 0 Then Exit Sub
                For Each trs As psm_Kernel.Trassa In psm_Global.psm_Vars.PrTrasses
                    For Each trb As psm_Kernel.Communic In trs.Trubs
                        ' The length text comes from LEN_T1_T2 with the same pipe passed as both
                        ' ends, formatted by ToString in the current culture.
                        Dim lenS As String = trs.LEN_T1_T2(trb, trb).ToString
                        Dim pimid As psm_Kernel.piket = trb.AXE.PlanSegment
                        ' A temporary Line from the segment point to its base point serves only to
                        ' find the midpoint and is never added to the drawing. For example, (0,0)
                        ' to (10,4) gives (5,2).
                        Dim lin As New Teigha.DatabaseServices.Line(New Teigha.Geometry.Point3d(pimid.X, pimid.Y, 0), New Teigha.Geometry.Point3d(pimid.base.X, pimid.base.Y, 0))
                        Dim pt3d As Teigha.Geometry.Point3d = lin.GetPointAtDist(lin.Length / 2)
                        ' Adds centered text at the midpoint on layer _PSM_TRS_LENS with height
                        ' vert_Htxt and color 7, one label for every pipe of every route.
                        acad_function_net.acadnet_add_text(New psm_Kernel.piket(pt3d.X, pt3d.Y, Nothing, Nothing, Nothing, Nothing, "", False), lenS, vert_Htxt, 0, "_PSM_TRS_LENS", TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 7)
                    Next
                Next
            End If
        End Sub
        ''' <summary>
        ''' подписи материала и диаметра труб текстом на чертеже (слой _PSM_TRS_MATER)
        ''' </summary>
        ''' <remarks></remarks>
        <CommandMethod("PSM_TRS_MATERIAL_TEXT_TO_PLAN")>
        Public Sub COMM_TRS_LENS()
            If psm_Global.psm_Vars.PrTrasses IsNot Nothing Then
                If psm_Global.psm_Vars.PrTrasses.Count = 0 Then Exit Sub
                For Each trs As psm_Kernel.Trassa In psm_Global.psm_Vars.PrTrasses
                    For Each trb As psm_Kernel.Communic In trs.Trubs
                        Dim lenS As String = trs.LEN_T1_T2(trb, trb).ToString
                        Dim pimid As psm_Kernel.piket = trb.AXE.PlanSegment
                        Dim lin As New Teigha.DatabaseServices.Line(New Teigha.Geometry.Point3d(pimid.X, pimid.Y, 0), New Teigha.Geometry.Point3d(pimid.base.X, pimid.base.Y, 0))
                        Dim pt3d As Teigha.Geometry.Point3d = lin.GetPointAtDist(lin.Length / 2)
                        ' Uses the same midpoint and alignment as the length labels, so both sets
                        ' overlap on the plan and differ only by layer. The text is the material
                        ' followed by the diameter in brackets, for example "PE(110)".
                        acad_function_net.acadnet_add_text(New psm_Kernel.piket(pt3d.X, pt3d.Y, Nothing, Nothing, Nothing, Nothing, "", False), trb.Mater & "(" & trb.ShowDiam(False) & ")", vert_Htxt, 0, "_PSM_TRS_MATER", TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 7)
                    Next
                Next
            End If
        End Sub
        ''' <summary>
        ''' выводит таблицу из буфера построчно(где табуляции=ячейка)
        ''' </summary>
        ''' <remarks></remarks>
        <CommandMethod("PSM_TABL_BUFF")>
        Public Shared Sub COMM_SMPL_TABL()
            ' Reads plain text from the clipboard; an empty clipboard ends the command.
            Dim myCopy As String = System.Windows.Forms.Clipboard.GetText
            If myCopy = "" Then Exit Sub
            Dim pt As psm_Kernel.piket = acad_function_net.acadnet_GetPoint("Укажите точку вставки:", "", False)
            ' Splits on carriage return only. With CRLF text, each following line keeps its
            ' leading line feed, and a trailing CRLF leaves one extra last element; both are
            ' passed on as they are.
            Dim subsF As String() = myCopy.Split(Chr(13))
            ' Any failure while building the table is swallowed, so the command ends silently.
            Try
                psm_ac.psm_Cmd.psm_commads.CreateSmlpTable(subsF.ToList, pt)
            Catch ex As Exception

            End Try
        End Sub
        <CommandMethod("PSM_TRS_TABL_NUM_X_Y_ANG_LEN")>
        Public Shared Sub COMM_N_X_Y_A_LEN()
            If psm_Global.psm_Vars.ActiveTrassa IsNot Nothing Then
                ' getdataTrassa turns the active route into text, which then goes through the same
                ' carriage-return split and table builder as the clipboard command.
                Dim STRS As String = psm_ac.psm_Cmd.psm_commads.getdataTrassa(psm_Global.psm_Vars.ActiveTrassa)
                If STRS = "" Then Exit Sub
                Dim pt As psm_Kernel.piket = acad_function_net.acadnet_GetPoint("Укажите точку вставки:", "", False)
                Dim subsF As String() = STRS.Split(Chr(13))
                Try
                    psm_ac.psm_Cmd.psm_commads.CreateSmlpTable(subsF.ToList, pt)
                Catch ex As Exception

                End Try
            End If
        End Sub
        <CommandMethod("PSM_TRS_TAB_V")>
        Public Sub COMM_POS_TRS_V()
            If psm_Global.psm_Vars.PrTrasses IsNot Nothing Then
                If psm_Global.psm_Vars.PrTrasses.Count = 0 Then Exit Sub
                Dim rigrows As New List(Of String)
                Dim pous As New List(Of String)
                ' Base well list; wells for routes flagged Is_DP_Resh are looked up in it by
                ' IndexCol below.
                Dim lstcol As List(Of psm_Kernel.DataColdec) = psm_Global.psm_Vars.PrTrasses.getBaseColodec("Дождевая канализация", 2, "ПУ")
                For Each trs As psm_Kernel.Trassa In psm_Global.psm_Vars.PrTrasses
                    ' For a route flagged Is_DP_Resh only the first pipe is considered, giving at
                    ' most one well row, taken from the lstcol entry for its left well.
                    If trs.Is_DP_Resh = True Then
                        ' Wells whose number contains "ПУ" are left out.
                        If trs.Trubs(0).dtColLeft.Col_Number.IndexOf("ПУ") = -1 Then
                            Dim dtcol As psm_Kernel.DataColdec = lstcol.Find(Function(x) x.IndexCol = trs.Trubs(0).dtColLeft.IndexColl)
                            If dtcol IsNot Nothing Then
                                Dim strRow As String = GetRecTrn(trs.Trubs(0), dtcol)
                                ' Continue For here moves on to the next route.
                                If strRow = "" Then Continue For
                                rigrows.Add(obmevel.psm_knl.psm_function_system.NormalizeRec(strRow, "."))
                            End If
                        End If
                    Else
                        ' The first pipe can give up to two rows here. It gives a well row when
                        ' its left well is_RESH_DK, and a trench row when it is not
                        ' IsResh_UCH(3.2) and its plan segment is longer than 3.2.
                        Dim kounIt As Integer = 0
                        If trs.Trubs(0).dtColLeft IsNot Nothing Then
                            If trs.Trubs(0).dtColLeft.is_RESH_DK Then
                                Dim strRow As String = GetRecTrn(trs.Trubs(0), trs.Trubs(0).GET_COLODEC(True))
                                If strRow <> "" Then
                                    rigrows.Add(obmevel.psm_knl.psm_function_system.NormalizeRec(strRow, "."))
                                    kounIt = 1
                                End If
                            End If
                            ' If neither row was produced, kounIt stays 0 and the loop below
                            ' reconsiders the first pipe under the general rules. Under those
                            ' rules a short pipe that is not IsResh_UCH(3.2) still gets a trench
                            ' row.
                            If trs.Trubs(0).IsResh_UCH(3.2) = False Then
                                If trs.Trubs(0).AXE.PlanSegment.Len(Nothing) > 3.2 Then
                                    Dim strRow As String = GetRecTrn(trs.Trubs(0), Nothing)
                                    If strRow <> "" Then
                                        pous.Add(obmevel.psm_knl.psm_function_system.NormalizeRec(strRow, "."))
                                        kounIt = 1
                                    End If
                                End If
                            End If
                        End If
                        ' kounIt is 1 only when a row for the first pipe was already written, so
                        ' the loop then starts at the second pipe.
                        For i As Integer = kounIt To trs.Trubs.Count - 1
                            Dim trb As psm_Kernel.Communic = trs.Trubs(i)
                            ' если решение или труба
                            If trb.IS_PU("ПУ") = False Then
                                If trb.IsResh_UCH(3.2) Then
                                    Dim strRow As String = GetRecTrn(trb, trb.GET_COLODEC(True))
                                    If strRow = "" Then Continue For
                                    rigrows.Add(obmevel.psm_knl.psm_function_system.NormalizeRec(strRow, "."))
                                Else
                                    Dim strRow As String = GetRecTrn(trb, Nothing)
                                    If strRow = "" Then Continue For
                                    pous.Add(obmevel.psm_knl.psm_function_system.NormalizeRec(strRow, "."))
                                End If
                            End If
                        Next
                    End If
                Next
                ' Only the first element of each array reaches the table, where CreateVtab uses it
                ' as the size-column header.
                Dim tip1 As String() = {"h, м", _
                                        "h - высота засыпки колодца, рассчитана как полная высота за вычетом 0,95 м", _
                                        "s - средняя площадь котлована под дождеприёмный и магистральный колодцы. Рассчитывается с учетом диаметра колодцев", _
                                        "V1 - средний объем вынимаемого грунта, V1 = h х s", _
                                        "V2 - объем замещения колодцами и участком труб между колодцами. Рассчитывается с учетом диметра трубы и колодцев", _
                                        "V3 - объем засыпки до линии земельного полотна дороги, V3 = V1 - V2"}
                Dim tip2 As String() = {"L, м", _
                                       "L - длина участка между границами котлованов колодцев", _
                                       "s - средняя площадь поперечного сечения траншеи", _
                                       "V1 - средний объем вынимаемого грунта, V1 = L х s", _
                                       "V2 - объем замещения прокладываемой трубой с учетом диаметра трубы.", _
                                       "V3 - объем засыпки до линии земельного полотна дороги, V3 = V1 - V2"}
                ' Builds two tables, each prompting for its own insertion point: wells first, then
                ' trenches. An empty list still yields a table with headers and a totals row.
                CreateVtab(rigrows, tip1)
                CreateVtab(pous, tip2)
            End If
        End Sub
        ''' <summary>
        ''' буфер сохранения оси на чертеж для тестов
        ''' </summary>
        ''' <remarks></remarks>
        <CommandMethod("PSM_TRS_AXIS_BUF")>
        Public Sub SAVE_TEST_AXE_TRS()
            If psm_Global.psm_Vars.ActiveTrassa IsNot Nothing Then
                ' Copies the active route's axis, serialized by XmlToString_Piket, to the
                ' clipboard; does nothing when there is no active route.
                System.Windows.Forms.Clipboard.SetText(psm_Global.psm_Vars.ActiveTrassa.AXE.XmlToString_Piket)
            End If
        End Sub
        ''' <summary>
        ''' команда удаляет все решения
        ''' </summary>
        <CommandMethod("PSM_TRS_DELETE_ALL")>
        Sub TRS_DELETE_ALL()
            If psm_Global.psm_Vars.PrTrasses Is Nothing Then Exit Sub
            Dim trss As Trasses = psm_Global.psm_Vars.PrTrasses
            If trss.Count = 0 Then Exit Sub
            Dim frmdlgDel As New frmDeletetype
            ' Del_List_type is filled with the types used in the project before the dialog opens.
            ' The loop below reads the same shared list after the dialog closes, so whatever the
            ' dialog leaves there decides which types are deleted.
            psm_Global.psm_Vars.Del_List_type = Get_Used_ListType_PrTrasses()
            frmdlgDel.ShowDialog()
            ' The dialog's result is not read; only this Yes/No box can stop the deletion.
            If MsgBox("Удалить решения выбранных типов?", vbYesNo, "ПС Профиль") = vbNo Then Exit Sub
            Dim delcount As Integer = 0
            ' Each listed type's routes are removed by deleting their axis entity by ID. A type
            ' for which FindByType returns Nothing is skipped, and only successful deletions are
            ' counted.
            For Each item As String In psm_Global.psm_Vars.Del_List_type
                Dim find As List(Of psm_Kernel.Trassa) = trss.FindByType(item)
                If find Is Nothing Then Continue For
                For Each trs As psm_Kernel.Trassa In find
                    If acad_function_net.acadnet_Primitive_Delete(trs.AXE.ID) = True Then delcount += 1
                Next
            Next
            ' The summary appears only when at least one route was deleted.
            If delcount > 0 Then
                MsgBox("Удалено с плана " & delcount.ToString & " Ващих решений :(" & vbCrLf & "Если вы хотите вернуть решения - не сохранйте текущий файл плана")
            End If
        End Sub
        <CommandMethod("PSM_VERT_TRG_AUDIT")>
        Public Sub TRG_AUDT()
            Dim dbBase As Database = acad_function_net.acadnet_document_GetDatabase
            Dim dOcum As HostMgd.ApplicationServices.Document = acad_function_net.acadnet_document_Get
            Dim sHandle As String = ""
            Dim bFlag As Boolean = False
            ' The first pick supplies the layer used to select contour polylines; bFlag is reset
            ' before the second pick.
            If acad_function_net.acadnet_Primitive_GetUserEnt(sHandle, "Укажите линию вертикальной планировки", "", False, bFlag) Then
                Dim linev3M As Teigha.DatabaseServices.Entity = acad_function_net.acadnet_Primitive_GetByHandle(sHandle, dbBase)
                bFlag = False
                If acad_function_net.acadnet_Primitive_GetUserEnt(sHandle, "Укажите 3М грань", "", False, bFlag) Then
                    Dim gran As Teigha.DatabaseServices.Entity = acad_function_net.acadnet_Primitive_GetByHandle(sHandle, dbBase)
                    Dim maincontur As New List(Of Teigha.DatabaseServices.Entity)
                    Dim grans As New List(Of Teigha.DatabaseServices.Entity)
                    ' With the document locked, a read-only pass over model space collects every
                    ' non-erased lightweight polyline on the picked line's layer and every
                    ' non-erased 3D face. DXF names are compared in upper case.
                    Using dOcum.LockDocument
                        If dbBase Is Nothing Then Exit Sub
                        Using tr As Teigha.DatabaseServices.Transaction = dbBase.TransactionManager.StartTransaction
                            Dim blOb As Teigha.DatabaseServices.BlockTableRecord = CType(tr.GetObject(Teigha.DatabaseServices.SymbolUtilityServices.GetBlockModelSpaceId(dbBase), OpenMode.ForRead), BlockTableRecord)
                            For Each idModel As Teigha.DatabaseServices.ObjectId In blOb
                                Dim ent As Teigha.DatabaseServices.Entity = CType(tr.GetObject(idModel, OpenMode.ForRead), Teigha.DatabaseServices.Entity)
                                Dim typeClassOBJ As String = ent.GetRXClass.DxfName.ToUpper
                                If Not ent.IsErased Then
                                    If typeClassOBJ = "LWPOLYLINE" And ent.Layer = linev3M.Layer Then maincontur.Add(ent)
                                    If typeClassOBJ = "3DFACE" Then grans.Add((ent))
                                End If
                            Next
                            ' Commit only ends the transaction; nothing was modified.
                            tr.Commit()
                        End Using
                    End Using
                    ' Shows how many contours and faces were found.
                    MsgBox(maincontur.Count & vbCr & grans.Count)
                    ' Every contour is tested against every face, so 3 contours and 200 faces mean
                    ' 600 intersection calls. A face crossed at least once is set to color index
                    ' 1, and is set again for each further contour that crosses it.
                    For Each polyli As Teigha.DatabaseServices.Entity In maincontur
                        For Each gr As Teigha.DatabaseServices.Entity In grans
                            Dim pnts As psm_Kernel.Pikets = acad_function_net.acadnet_primitive_Cross(polyli, gr)
                            If pnts IsNot Nothing Then
                                If pnts.Count > 0 Then
                                    acad_function_net.acadnet_Primitive_SetColor(gr.Handle.ToString, 1, dbBase, CType(Nothing, HostMgd.ApplicationServices.Document))
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        End Sub
        
    End Class
End Namespace
