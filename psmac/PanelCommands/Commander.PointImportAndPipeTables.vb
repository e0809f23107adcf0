' Commands that move survey points and pipe-route data between drawing entities, the shared
' collections in psm_Vars, the clipboard and text files. Points can come from the centers of
' selected circles or ellipses and be added to psm_Vars.mggtPiketsAll, which PSM_PIKET_TO_MLEADER
' then labels with multileaders. Points can also be imported from whitespace-separated XYZ text as
' point entities, or exported from circle and ellipse centers in the same space-separated form.
' The two table commands first call ControlTrasses on psm_Vars.PrTrasses, then build tab-separated
' text for pasting into a spreadsheet. StringPlus and Clear_SpaceAndTab_String serve the length
' table and the import.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Runtime
Imports obmevel.psm_knl.psm_Kernel
Imports Autodesk.AutoCAD.EditorInput
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global
Imports psm_ac.psm_Cmd.psm_commads
Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Builds one piket per selected entity and adds it to psm_Vars.mggtPiketsAll through
    ''' COMM_PIKET_ADD_MODEL. Each piket takes the center X and Y as its position and the center Z
    ''' as its elevation, with a fixed description. Only "CIRCLE" and "ELLIPSE" create points; any
    ''' other typeElem adds nothing. An exception ends the whole loop without a message, and points
    ''' added before it stay in the collection.
    ''' </summary>
    Public Sub COMM_PIKET_MAKE_FROM_ELEM(msg As String, typeElem As String)

        Dim selSet_Piket As SelectionSet = acadnet_getSelectUserSet(msg, typeElem, "*", "")

        If Not selSet_Piket Is Nothing Then
            Try
                For Each selObj As SelectedObject In selSet_Piket
                    Dim objID As Teigha.DatabaseServices.ObjectId = selObj.ObjectId
                    Dim ent1 As Entity
                    Dim errMsg As String = ""
                    ent1 = acadnet_Primitive_GetByID(objID, Nothing, errMsg, Nothing)
                    If Not ent1 Is Nothing Then
                        Dim pkt As piket = Nothing


                        If typeElem = "CIRCLE" Then
                            ' Assigning the Entity straight to Circle relies on implicit
                            ' narrowing. An entity of another type throws InvalidCastException,
                            ' which is caught by the outer Catch and stops the loop.
                            Dim cir1 As Circle = ent1

                            pkt = New piket(cir1.Center.X, cir1.Center.Y, New descrH(cir1.Center.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                        ElseIf typeElem = "ELLIPSE" Then
                            Dim ell1 As Ellipse = ent1
                            pkt = New piket(ell1.Center.X, ell1.Center.Y, New descrH(ell1.Center.Z, "не определен"), Nothing, Nothing, Nothing, "", False)
                        End If

                        If Not pkt Is Nothing Then
                            Dim H1 As Double = pkt.H1.H
                            ' The elevation is passed separately from the piket, together with
                            ' HErrVAl().
                            psm_Cmd.psm_commads.COMM_PIKET_ADD_MODEL(psm_Vars.mggtPiketsAll, pkt, H1, HErrVAl(), False, 0.0, True, Nothing, "")
                        End If
                    End If
                Next
            Catch ex As System.Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Places one multileader per loaded point, labelled with its elevation H1.H. The second piket,
    ''' offset by +5 in X and +5 in Y from the point, is passed along with it; for a point at (100,
    ''' 200) that gives (105, 205).
    ''' </summary>
    <CommandMethod("PSM_PIKET_TO_MLEADER")>
    Public Sub COMM_PIKET_TO_MLEADER()
        ' A null collection and an empty collection both show the same message and end the
        ' command.
        If psm_Vars.mggtPiketsAll Is Nothing Then
            MsgBox("Ошибка 9: Существующие отметки не загружены в ПС Профиль")
            Exit Sub
        End If
        If psm_Vars.mggtPiketsAll.Count = 0 Then
            MsgBox("Ошибка 9: Существующие отметки не загружены в ПС Профиль")
            Exit Sub
        End If


        For Each pkt In psm_Vars.mggtPiketsAll
            psm_Cmd.psm_commads.acadnet_add_MLeader(pkt.H1.H, pkt, "_PSM_NUMS_PIKET", vert_Htxt, "0.6", 1.0, New piket(pkt.x + 5, pkt.y + 5, Nothing, Nothing, Nothing, Nothing, "", False), 0.0, 10.0, Nothing)
        Next

    End Sub

    ''' <summary>
    ''' sNum is a Double, so a string argument is converted when the call is made and turned back
    ''' into text for TryParse. res grows by the parsed value, or stays unchanged when parsing
    ''' fails.
    ''' </summary>
    Public Sub StringPlus(sNum As Double, ByRef res As Double)
        Dim dbl As Double = 0.0

        If Double.TryParse(sNum, dbl) Then
            res += dbl
        End If

    End Sub

    '_ТАБЛИЦА ДАННЫХ ТРУБ

    Public Function ControlTrasses()
        ' Returns False after a message when PrTrasses is null or empty. Both table commands exit
        ' on False.
        If psm_Vars.PrTrasses Is Nothing Then
            MsgBox("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль")
            Return False
        End If
        If psm_Vars.PrTrasses.Count = 0 Then
            MsgBox("Ошибка 8: Проектируемые трассы не загружены в ПС Профиль")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Collects one text row per pipe through RecDataTrub, sorts the rows, puts a header on top and
    ''' copies the result to the clipboard.
    ''' </summary>
    <CommandMethod("PSM_TRS_TAB_DATA")>
    Public Sub COMM_TRS_TABS_DATA()
        If Not ControlTrasses() Then Exit Sub

        Dim errMsg As String = ""
        Dim cntTrs As Integer = 0
        Dim resstring As List(Of String) = New List(Of String)


        For Each trr As Trassa In psm_Vars.PrTrasses
            ' res starts at 1 and drops to 0 on an exception, so cntTrs counts only routes that
            ' finished. Null routes are never counted, yet the final message still uses
            ' PrTrasses.Count as the total.
            Dim res As Integer = 1
            If Not trr Is Nothing Then
                Try
                    If Not trr.Trubs Is Nothing Then
                        ' For three pipes with no "!" names, the rows are pipe 0 (False), pipe 1,
                        ' pipe 2 (False) and pipe 2 again (True). The last pipe therefore appears
                        ' twice, the second time with the flag set. An empty Trubs list throws
                        ' here, and the route is reported as failed.
                        resstring.Add(trr.Trubs(0).RecDataTrub(False))
                        For i = 1 To trr.Trubs.Count - 1
                            Dim trb As Communic = trr.Trubs(i)
                            If trb.AXE.NameHar1 <> "!" Then
                                resstring.Add(trb.RecDataTrub(False))
                            End If
                        Next
                        resstring.Add(trr.Trubs(trr.Trubs.Count - 1).RecDataTrub(True))
                    End If
                Catch ex As System.Exception
                    res = 0
                    errMsg += trr.SolutionName & vbCrLf

                End Try
                cntTrs += res
            End If
        Next

        Dim errMsgtext As String = ""
        If errMsg <> "" Then errMsgtext = vbCrLf & vbCrLf & "Следующие трассы были обработаны с ошибками:" & vbCrLf & errMsg
        ' Rows are sorted as text, so "10" comes before "2". The header is inserted after sorting
        ' so that it stays first.
        resstring.Sort()
        resstring.Insert(0, "№ точки" & vbTab & "отм. земли" & vbTab & "отм. в.тр." & vbTab & "Описание")
        Dim out_res = ""
        For Each rstr In resstring
            ' Line breaks inside a record are removed so that each record occupies a single pasted
            ' row.
            out_res += rstr.Replace(vbCrLf, "") & vbCrLf
        Next
        Clipboard.SetText(out_res)
        MsgBox("Обработано трасс: " & cntTrs.ToString & " из " & psm_Vars.PrTrasses.Count & vbCrLf & "Таблица данын о сетях помещена в " & vbCrLf & "буфер обмена вашего компьютера." & vbCrLf & "Можете втавить таблицу в MS Excel (Ctrl+V), " & vbCrLf & "предварительно установив ячейкам MS Excel числовых данных в нужный формат." & errMsgtext)
    End Sub

    ''' <summary>
    ''' Builds a length table per route: one row per interval between named points, a subtotal per
    ''' route and a grand total, all copied to the clipboard.
    ''' </summary>
    <CommandMethod("PSM_TRS_TAB_LEN")>
    Public Sub COMM_TRS_TABS_LENS()
        If Not ControlTrasses() Then Exit Sub

        Dim resStr As String = ""
        Dim errMsg As String = ""
        Dim cntTrs As Integer = 0
        Dim dblALL As Double

        For Each trr As Trassa In psm_Vars.PrTrasses
            Dim res As Integer = 1
            If Not trr Is Nothing Then
                Try
                    ' The route heading is written inside the Try. A route that fails later still
                    ' leaves its partial lines in the output.
                    resStr += vbTab & trr.SolutionName & vbCrLf
                    resStr += "№пп" & vbTab & "Интервал точек" & vbTab & "длина, м" & vbCrLf
                    If Not trr.Trubs Is Nothing Then
                        Dim lstItems As New List(Of TrbInterval)
                        For i = 0 To trr.Trubs.Count - 1

                            ' Each pipe is wrapped in a TrbInterval, which supplies the names
                            ' Name1 and Name2 and the dist measurement used below.
                            lstItems.Add(New TrbInterval(trr.Trubs(i)))
                        Next

                        If lstItems.Count = 1 Then
                            ' Format with "#0.00" rounds to two decimals in the current culture.
                            ' The "." is then replaced by "," for the spreadsheet. A route with a
                            ' single pipe writes no subtotal line.
                            Dim dbl = Format(lstItems(0).dist(trr.Trubs(0)), "#0.00")

                            resStr += "1" & vbTab & lstItems(0).Name1 & "-" & lstItems(0).Name2 & vbTab & dbl.Replace(".", ",") & vbCrLf
                            StringPlus(dbl, dblALL)
                        Else

                            ' trb is the start pipe of the segment currently being measured.
                            ' Intervals whose Name2 is "!" are skipped, so they close no row and
                            ' do not move trb.
                            Dim trb As Communic = lstItems(0).T1
                            Dim ll As Integer = 1
                            Dim dblParc = 0.0
                            resStr += ll.ToString & vbTab & lstItems(0).Name1
                            For i = 1 To lstItems.Count - 1
                                If Not lstItems(i).Name2 = "!" Then
                                    ' The rounded text is what gets added to the subtotal, so the
                                    ' subtotal is the sum of the printed lengths, for example
                                    ' 12.50 + 7.25 = 19.75.
                                    Dim dbl = Format(lstItems(i).dist(trb), "#0.00")
                                    StringPlus(dbl, dblParc)

                                    resStr += " - " & lstItems(i).Name2 & vbTab & dbl.Replace(".", ",")
                                    ' The next segment starts at the pipe after this interval's
                                    ' T1.
                                    trb = lstItems(i).T1.GetNextTrb(1)
                                    ll += 1
                                    ' The next row opens with the current end name, so rows chain
                                    ' as "1 A - B 12,50" and then "2 B - C …". No row is opened
                                    ' after the last interval.
                                    If i < lstItems.Count - 1 Then resStr += vbCrLf & ll.ToString & vbTab & lstItems(i).Name2
                                End If
                            Next
                            ' The subtotal is written with plain ToString and no fixed format,
                            ' with "." replaced by ",".
                            resStr += vbCrLf & vbTab & "подитог:" & vbTab & dblParc.ToString.Replace(".", ",") & vbCrLf
                            dblALL += dblParc
                        End If
                    End If

                Catch ex As System.Exception
                    res = 0
                    errMsg += trr.SolutionName & vbCrLf

                End Try
                cntTrs += res
            End If
        Next

        ' dblALL holds the sum of the single-pipe lengths and the route subtotals.
        resStr += vbCrLf & vbTab & "Длина всего, м" & vbTab & dblALL.ToString.Replace(".", ",")
        Dim errMsgtext As String = ""
        If errMsg <> "" Then errMsgtext = vbCrLf & vbCrLf & "Следующие трассы были обработаны с ошибками:" & vbCrLf & errMsg
        Clipboard.SetText(resStr)
        MsgBox("Обработано трасс: " & cntTrs.ToString & " из " & psm_Vars.PrTrasses.Count & vbCrLf & "Таблица длин помещена в " & vbCrLf & "буфер обмена вашего компьютера." & vbCrLf & "Можете втавить таблицу в MS Excel (Ctrl+V), " & vbCrLf & "предварительно установив ячейкам MS Excel числовой формат для колонки данных длин." & errMsgtext)
    End Sub

    ''' <summary>
    ''' Trims the text, turns tabs into spaces, then repeatedly replaces double spaces until the
    ''' length stops changing. For example "1&lt;tab&gt;&lt;tab&gt; 2" becomes "1   2" and then "1
    ''' 2". Empty input returns "".
    ''' </summary>
    Public Function Clear_SpaceAndTab_String(s As String) As String
        If s.Length = 0 Then Return ""
        s = s.Trim()
        Dim char1 As Char = vbTab
        Dim spaceStr As String = " "
        Dim lgth = s.Length
        Do
            s = s.Replace(char1, spaceStr)
            If s.Length = lgth Then Exit Do
            lgth = s.Length
        Loop
        lgth = s.Length
        Do
            s = s.Replace(spaceStr & spaceStr, spaceStr)
            If s.Length = lgth Then Exit Do
            lgth = s.Length
        Loop
        Return s
    End Function


    <CommandMethod("PSM_IMPORT_PIKET")>
    Public Sub psm_import_piket()
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Файлы(*.txt;*.dat)|*.txt;*.dat"
        dlg.ShowDialog()
        ' A cancelled dialog leaves FileName empty, and nothing is imported.
        If dlg.FileName <> "" Then
            Dim fil As String = dlg.FileName
            Dim ll As Integer = 0
            ' Six prompts in order: offsets for X, Y and Z, a scale, and the minimum and maximum
            ' elevation kept.
            Dim sx As Double = acadnet_getDistance("Укажите величину смещения по оси X")
            Dim sy As Double = acadnet_getDistance("Укажите величину смещения по оси Y")
            Dim sz As Double = acadnet_getDistance("Укажите величину смещения по оси Z")
            Dim masc As Double = acadnet_getDistance("Укажите масштаб")
            Dim zSee As Double = acadnet_getDistance("Минимальная отметка отсчения")
            Dim zTop As Double = acadnet_getDistance("Максимальная отметка отсечения")
            Dim collect As New List(Of Entity)
            Dim sep As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Using sr As System.IO.StreamReader = System.IO.File.OpenText(fil)
                While Not sr.EndOfStream
                    Dim ss As String = sr.ReadLine()
                    ss = Clear_SpaceAndTab_String(ss)
                    ' Both "." and "," are mapped to the culture's decimal separator, so
                    ' Double.Parse accepts either form in the file.
                    ss = ss.Replace(".", sep).Replace(",", sep).Replace(".", sep)
                    If ss.Trim <> "" Then
                        Try
                            Dim sep1 As String = " "


                            ' The offset is applied before scaling: X=100, sx=10 and masc=2 give
                            ' 220. Only the first three space-separated fields are read. A line
                            ' with fewer fields or non-numeric text throws and is counted in ll.
                            Dim x As Double = (Double.Parse(ss.Split(sep1)(0).Trim) + sx) * masc

                            Dim y As Double = (Double.Parse(ss.Split(sep1)(1).Trim) + sy) * masc

                            Dim z As Double = (Double.Parse(ss.Split(sep1)(2).Trim) + sz) * masc
                            ' The elevation filter uses the offset and scaled z, with both bounds
                            ' inclusive.
                            If z >= zSee And z <= zTop Then

                                Dim db1 As DBPoint = New DBPoint
                                db1.Position = New Teigha.Geometry.Point3d(x, y, z)
                                collect.Add(db1)
                            End If
                        Catch ex As System.Exception
                            ll += 1
                        End Try
                    End If
                End While
            End Using
            ' All accepted points are added in one call under the name "ОБЛАКО ТОЧЕК".
            acadnet_add_array_entity(collect.ToArray, "ОБЛАКО ТОЧЕК")
            MsgBox("Чиcло ошибок загрузки = " & ll)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when z*10 is within 0.001 of an integer, meaning z is within 0.0001 of a
    ''' multiple of 0.1. For example 12.30004 gives True and 12.35 gives False.
    ''' </summary>
    Public Function is10(z As Double)
        z *= 10
        Return Math.Abs(z - Math.Round(z)) < 0.001
    End Function

    <CommandMethod("PSM_REMOVE_FROM_CONTUR")>
    Public Sub COMM_REMOVE_FROM_CONTUR()
        ' The first selection supplies lightweight polylines as contours. From the second
        ' selection, only ellipses are tested against them.
        Dim selSet_staroe As SelectionSet = acadnet_getSelectUserSet("Укажите границы застройки", "LWPOLYLINE", "*", "")

        If Not selSet_staroe Is Nothing Then

            Dim selSet_new As SelectionSet = acadnet_getSelectUserSet("Укажите эллипс", "", "*", "")
            If Not selSet_new Is Nothing Then


                Dim contur As New List(Of piket)
                Dim nRes As Integer


                For Each selObj As SelectedObject In selSet_staroe
                    Dim objID As Teigha.DatabaseServices.ObjectId = selObj.ObjectId
                    Dim ent1 As Entity
                    Dim errMsg As String = ""
                    ent1 = acadnet_Primitive_GetByID(objID, Nothing, errMsg, Nothing)
                    ' Each polyline is loaded by its handle into a piket contour. Null results are
                    ' skipped.
                    Dim p2 As piket = acad_Primitive_Load_CoordPolyLine2D(ent1.Handle.ToString, -1.0, nRes, False, False, False, False, False)
                    If Not p2 Is Nothing Then contur.Add(p2)

                Next

                For Each selObj As SelectedObject In selSet_new
                    Dim objID As Teigha.DatabaseServices.ObjectId = selObj.ObjectId
                    Dim ent1 As Entity
                    Dim errMsg As String = ""
                    ent1 = acadnet_Primitive_GetByID(objID, Nothing, errMsg, Nothing)
                    If TypeOf ent1 Is Ellipse Then
                        Dim pkt As piket
                        Dim el As Ellipse = ent1
                        pkt = New piket(el.Center.X, el.Center.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        ' The handle is stored so that the delete call removes the source ellipse.
                        pkt.ID = el.Handle.ToString


                        Dim isObl As Boolean = False

                        ' With no contours loaded, isObl stays False and nothing is deleted.
                        If Not contur Is Nothing Then
                            If contur.Count > 0 Then
                                ' Only the ellipse center decides whether the ellipse lies inside
                                ' a contour.
                                isObl = psm_piket_Is_In_Conturs(pkt, contur)

                            End If
                        End If

                        If isObl Then
                            acadnet_Primitive_Delete(pkt.ID)
                        End If
                    End If

                Next
            End If

        End If
    End Sub

    <CommandMethod("PSM_EXPORT_CIR")>
    Public Sub psm_export_from_circle()
        Dim selSet_new As SelectionSet = acadnet_getSelectUserSet("Укажите эллипс", "", "*", "")
        If Not selSet_new Is Nothing Then
            Dim resTxt As String = ""

            For Each selObj As SelectedObject In selSet_new
                Dim objID As Teigha.DatabaseServices.ObjectId = selObj.ObjectId
                Dim ent1 As Entity
                Dim errMsg As String = ""
                ent1 = acadnet_Primitive_GetByID(objID, Nothing, errMsg, Nothing)
                If Not ent1 Is Nothing Then


                    If TypeOf ent1 Is Ellipse Then
                        Dim el As Ellipse = ent1
                        ' Coordinates are written with the current culture's number formatting and
                        ' separated by spaces. This matches the line layout that PSM_IMPORT_PIKET
                        ' reads.
                        resTxt += el.Center.X & " " & el.Center.Y & " " & el.Center.Z & vbCrLf

                    ElseIf TypeOf ent1 Is Circle Then
                        Dim el As Circle = ent1
                        resTxt += el.Center.X & " " & el.Center.Y & " " & el.Center.Z & vbCrLf
                    End If

                End If
            Next


            ' The save dialog appears only when at least one circle or ellipse center was
            ' collected.
            If Not resTxt = "" Then
                Dim dlg As New SaveFileDialog
                dlg.Filter = "*|*.txt"
                dlg.ShowDialog()
                If Not dlg.FileName = "" Then
                    System.IO.File.WriteAllText(dlg.FileName, resTxt)
                    MsgBox("Сохранен файл с отметками: " & dlg.FileName)
                End If
            End If

        End If
    End Sub


End Class
End Namespace
