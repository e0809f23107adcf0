' Defines AutoCAD command handlers and helpers that work on the trasses in
' psm_Global.psm_Vars.PrTrasses and on the currently active trassa. Some commands run manhole
' selection or ground recalculation per pipe, then save the segments. Others turn block
' attributes, 3D polyline vertices or line endpoints into piket elevation points. GetRecTrn builds
' one tab-separated volume row for a pipe between two manholes. The commands share module-level
' state: PrTrasses, ActiveTrassa, RedPiketsAll, the SET_RI_init_* values and the main form's tree
' Fmain_.dTree.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports dbg = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.Colors

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_function_string
Imports obmevel.psm_intf.psm_InterfaceDB

Imports obmevel.milania.psm_direct_access

Imports obmevel.psm_knl.PsmVars.SetIniManagement
Imports psm_ac.acad_function_net
Imports psm_ac.psm_Cmd
Imports obmevel.psm_dc.Index_Manager

Namespace PanelCommands

    Partial Public Class Commander

        ''' <summary>
        ''' Builds a piket at the block's insertion X/Y and keeps the block handle as its ID.
        ''' Heights are read from the block's numeric attributes, with the insertion Z as a
        ''' fallback. Example: the text "1.25;130.40" becomes "1,25;130,40", and only the last ';'
        ''' segment, "130,40", is tested with IsNumeric.
        ''' </summary>
        Public Shared Function acadnet_primitive_loadPiketAsBlockRef(blk As BlockReference, asRed As Boolean, ByRef tr As Transaction, ByRef ListH() As String) As piket
            'Создаём вспомогательные переменные
            Dim H As descrH = Nothing
            ' H is the first height found and h2 the second; either can stay Nothing.
            Dim h2 As descrH = Nothing
            'Заполняем вспомогательные переменные
            Dim Colatt As AttributeCollection = blk.AttributeCollection
            If Colatt IsNot Nothing Then
                If Colatt.Count > 0 Then
                    For i As Integer = 0 To Colatt.Count - 1
                        Try
                            ' Any failure while reading or converting one attribute is caught
                            ' below and silently skips just that attribute.
                            Dim xatt As AttributeReference = tr.GetObject(Colatt(i), OpenMode.ForRead)
                            Dim sH As String
                            sH = Replace(xatt.TextString, ".", ",")
                            If sH.IndexOf(";") <> -1 Then
                                Dim ssH() As String
                                ssH = sH.Split(";")
                                sH = ssH(ssH.Length - 1)
                            End If
                            ' Non-numeric attribute text is ignored, whatever the attribute's tag.
                            If IsNumeric(sH) = True Then
                                ' With a tag list, a matching attribute fills H if it is still
                                ' empty and otherwise fills h2. The match ignores case. Without a
                                ' list, only tags H1 and H2 are used.
                                If ListH IsNot Nothing Then
                                    For k As Integer = 0 To ListH.Length - 1
                                        If UCase(xatt.Tag) = UCase(ListH(k)) And H Is Nothing Then
                                            H = New descrH(_CDBL(sH), "не определен")
                                        ElseIf UCase(xatt.Tag) = UCase(ListH(k)) And H IsNot Nothing Then
                                            h2 = New descrH(_CDBL(sH), "не определен")
                                            Exit For
                                        End If
                                    Next
                                Else
                                    If UCase(xatt.Tag) = "H1" Then
                                        H = New descrH(_CDBL(sH), "не определен")
                                    End If
                                    If UCase(xatt.Tag) = "H2" Then
                                        h2 = New descrH(_CDBL(sH), "не определен")
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If
            Dim IDprim As String = blk.Handle.ToString
            ' When no attribute gave a height, the insertion Z is used, but only if the Get_At_Z
            ' setting is "Да" and Z is above HErrVAl().
            If H Is Nothing And h2 Is Nothing Then
                If psmSettings.Get_At_Z = "Да" Then
                    If blk.Position.Z > HErrVAl() Then
                        H = New descrH(blk.Position.Z, "не определен")
                    End If
                End If
                Return New piket(blk.Position.X, blk.Position.Y, H, Nothing, Nothing, Nothing, "", False) With {.ID = IDprim}
            Else
                ' When only h2 was found, it is moved into H, so the second height is never set
                ' without the first.
                If H Is Nothing And h2 IsNot Nothing Then
                    H = New descrH(h2.H, "не определен")
                    h2 = Nothing
                End If
                Return New piket(blk.Position.X, blk.Position.Y, H, h2, Nothing, Nothing, "", False) With {.ID = IDprim}
            End If

        End Function


        ''' <summary>
        ''' Collects each distinct TypeComm among the non-null trasses. The HashSet drops
        ''' duplicates, so the order of the returned list follows the set, not the trasses.
        ''' </summary>
        Public Function Get_Used_ListType_PrTrasses() As List(Of String)
            Dim uniqueListString As HashSet(Of String) = New HashSet(Of String)
            For Each ntr2 As Trassa In psm_Global.psm_Vars.PrTrasses
                If Not ntr2 Is Nothing Then
                    uniqueListString.Add(ntr2.TypeComm)
                End If
            Next
            Return uniqueListString.ToList
        End Function
        ''' <summary>
        ''' Returns True when the trassa's TypeComm exactly equals one of the strings
        ''' (case-sensitive). Returns False for an empty list.
        ''' </summary>
        Public Function validtypeTrassa(ss As List(Of String), t As Trassa) As Boolean
            For Each t2 As String In ss
                If t2 = t.TypeComm Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Opens the FrmTestQuery form modally, so the command waits until the form closes.
        ''' </summary>
        <CommandMethod("PSM_SEND")>
        Public Sub comm_send()
            Dim FSender As New obmevel.FrmTestQuery
            FSender.ShowDialog()
        End Sub

        ''' <summary>
        ''' Draws a rectangle for every filled cell of the two-dimensional LocalRange grid, using
        ''' each cell's pos scaled by SizeLocal. Any error is shown in a message box, and the
        ''' drawing stops there.
        ''' </summary>
        <CommandMethod("PSM_RANGE_INDEX_DRAW")>
        Public Sub PSM_RANGE_INDEX_DRAW()
            Try
                For x As Integer = 0 To UBound(psm_Global.psm_Vars.LocalRange, 1)
                    For y As Integer = 0 To UBound(psm_Global.psm_Vars.LocalRange, 2)
                        If Not psm_Global.psm_Vars.LocalRange(x, y) Is Nothing Then
                            acadnet_add_polyLine2d(psm_Global.psm_Vars.LocalRange(x, y).pos.ToRect(psm_Global.psm_Vars.SizeLocal), True, False, "", "PSM_RAGNE_INDEX", 1, 1.0, 0.0, 0.0)
                        End If
                    Next
                Next
            Catch ex As Exception
                psm_Msg_Box(ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub



#Region "btn"

        <CommandMethod("PSM_COL_GENER")>
        Public Sub COMM_COL_GEN()
            AUTO_PODBOR_COL.COMM_COLODEC_GENERATOR()
        End Sub

        ''' <summary>
        ''' Recomputes the ground value for each pipe end of the active trassa that has a visible
        ''' manhole. It passes False for the left end and True for the right, rounds to 2 decimals,
        ''' stores the result on the pipe, and then saves the segments once.
        ''' </summary>
        <CommandMethod("PSM_COL_CALC_ZEM")>
        Public Sub COMM_COL_REFRESH_ZEM()
            If Not ActiveTrassa Is Nothing Then
                For Each trb As Communic In ActiveTrassa.Trubs
                    If trb.LColVis Then
                        Dim vn As Double = Math.Round(ActiveTrassa.Calc_Zem_Col(False, trb, True), 2)
                        trb.L_SelectZemValForColodec = vn
                    End If
                    If trb.RColVis Then
                        Dim vn As Double = Math.Round(ActiveTrassa.Calc_Zem_Col(True, trb, True), 2)
                        trb.R_SelectZemValForColodec = vn
                    End If
                Next
                ActiveTrassa.SaveLocal_Data_Segments(True, False, False)
            End If
        End Sub


        ''' <summary>
        ''' Runs automatic manhole selection on the active trassa only when its peresLock is "Нет".
        ''' A locked trassa is skipped without a message.
        ''' </summary>
        <CommandMethod("PSM_COL_PODBOR")>
        Public Sub COMM_COL_PODBOR()
            If Not ActiveTrassa Is Nothing Then
                If ActiveTrassa.peresLock = "Нет" Then
                    AUTO_PODBOR_COL.COMM_COLODEC_AUTO_CALC(ActiveTrassa)
                End If
            Else
                psm_Msg_Box("Ошибка 7 Трасса не выбрана.", MsgBoxStyle.OkOnly, "ПС Профиль")
            End If
        End Sub

        ''' <summary>
        ''' Runs grate manhole placement for every unlocked trassa that has exactly one pipe. A
        ''' failure on one trassa does not stop the others.
        ''' </summary>
        <CommandMethod("PSM_COL_PODBOR_RESH")>
        Public Sub COMM_COL_PODBOR_RESH()
            Dim findError As Boolean = False
            Dim Message As String = "для трасс:" & vbCrLf
            Dim mge As String = ""
            For Each trass As Trassa In psm_Global.psm_Vars.PrTrasses
                Try
                    If trass.peresLock = "Нет" Then
                        If trass.Trubs.Count = 1 Then
                            AUTO_PODBOR_COL.COMM_COLODEC_AUTO_CALC_RESH(trass)
                        End If
                    End If
                Catch ex As Exception
                    findError = True
                    mge = ex.Message
                    ' Every failing trassa's SolutionName is listed, but mge keeps only the last
                    ' exception message.
                    Message = Message & trass.SolutionName & vbCrLf
                End Try
            Next

            If findError = True Then
                psm_Msg_Box("Ошибка 200 В расстановке типовых дождеприёмных колодцев." & vbCrLf & mge & vbCrLf & Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End If
        End Sub


        ''' <summary>
        ''' Shows one line per single-pipe trassa, with its SolutionName and that pipe's Zal value.
        ''' </summary>
        <CommandMethod("PSM_RESH_AUDIT")>
        Public Sub COMM_COL_RESH_AUDIT()
            If Not PrTrasses Is Nothing Then
                Dim lstr As String = ""
                With PrTrasses
                    For i As Integer = 0 To .Count - 1
                        Dim tr2 As Trassa = .Item(i)
                        If tr2.Trubs.Count = 1 Then
                            Dim t2 As Communic = tr2.Trubs(0)
                            lstr = lstr & tr2.SolutionName & ": " & t2.Zal & vbCrLf
                        End If
                    Next
                End With
                MsgBox(lstr)
            End If

        End Sub



        ''' <summary>
        ''' Prompts for a start depth and a conventional horizon, then selects the tree node of each
        ''' single-pipe trassa while the SET_RI_init_* values and flag are set.
        ''' </summary>
        <CommandMethod("PSM_RESH_INIT")>
        Public Sub COMM_COL_RESH_INIT()
            If Not PrTrasses Is Nothing AndAlso Not Fmain_ Is Nothing Then

                Dim Hist As Double = acadnet_getDistance("Укажите начальную глубину от решеток Водостока")
                Dim UGOR As Double = acadnet_getDistance("Укажите условный горизонт")
                ' Exits only after both prompts have been answered. A negative depth cancels, and
                ' no globals are changed.
                If Hist < 0 Then Exit Sub
                ' The slope is fixed at -0.02 and is not asked for.
                Dim UKLN As Double = -0.02

                With PrTrasses
                    For i As Integer = 0 To .Count - 1
                        ' Nodes.Find searches all levels of the tree by the trassa's AXE.ID and
                        ' returns an empty array when there is no match. Indexing that empty array
                        ' throws, and the Try below swallows it.
                        Dim findedNodeList() As System.Windows.Forms.TreeNode = Fmain_.dTree.Nodes.Find(.Item(i).AXE.ID, True)
                        If Not findedNodeList Is Nothing Then
                            Try
                                If .Item(i).Trubs.Count = 1 Then
                                    ' The globals are written before SelectedNode changes, so
                                    ' anything reacting to the selection sees this run's values.
                                    SET_RI_init_GLUB = Hist
                                    SET_RI_init_UGOR = UGOR
                                    SET_RI_init_UKLN = UKLN
                                    SET_RI_init_FLAG = True
                                    Fmain_.dTree.SelectedNode = findedNodeList(0)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End With
                ' The flag is cleared only after every trassa has been processed. Later node
                ' selections then no longer carry the init values.
                SET_RI_init_FLAG = False
            End If
        End Sub
#End Region

#Region "Формирование стандартных таблиц выходных"

        <CommandMethod("PSM_TAB_COL")>
        Public Sub PMS_COMM_OUT_COL_TAB()
            'Инфы нет в TAG, поэтому пока берём как в профиле
            PSM_COMM_TAB()
        End Sub


#End Region


#Region "Работа с отметками по корректировке существующих данных"
        ''' <summary>
        ''' Both commands add points to the shared RedPiketsAll set, with asRed True.
        ''' </summary>
        <CommandMethod("PSM_RED_POLY_3D", CommandFlags.Modal)>
        Public Sub COMM_MAKE_PIKET_3D_POLY()
            Call COMM_PIKET_MAKE_FROM_3d_POLY(RedPiketsAll, True)
        End Sub
        <CommandMethod("PSM_RED_LINE", CommandFlags.Modal)>
        Public Sub COMM_MAKE_PIKET_LINE()
            Call COMM_PIKET_MAKE_FROM_LINE(RedPiketsAll, True)
        End Sub

        ''' <summary>
        ''' The user picks one entity. If it is a 3D polyline, every POLYLINE on the same layer is
        ''' read, and each vertex is added to retPiks with its Z as the height. Other entity types
        ''' add nothing and give no message.
        ''' </summary>
        Sub COMM_PIKET_MAKE_FROM_3d_POLY(ByRef retPiks As arrPikets, asRed As Boolean)
            If Not retPiks Is Nothing Then
                Dim selID As ObjectId
                acadnet_Primitive_UserSelectObjID("Укажите 3d-полилитнию", selID, "")
                Dim selEnt = acadnet_Primitive_GetByID(selID, Nothing, "", Nothing)
                If TypeOf (selEnt) Is Polyline3d Then
                    ' The selection covers the whole layer of the picked polyline, not just the
                    ' picked entity.
                    Dim polySelect As SelectionSet = acadnet_primitive_Select(selEnt.Layer, "POLYLINE", "", Nothing)
                    If Not polySelect Is Nothing Then
                        For i As Integer = 0 To polySelect.Count - 1
                            Dim polyObjID As ObjectId = polySelect(i).ObjectId
                            If acadnet_Primitive_GetByID(polyObjID, Nothing, "", Nothing) IsNot Nothing Then
                                Dim pointCollection As Point3dCollection = Get3dPoints(polyObjID)
                                For j As Integer = 0 To pointCollection.Count - 1
                                    Dim p As Point3d = pointCollection(j)
                                    'Определяем отметку
                                    COMM_PIKET_ADD_MODEL(retPiks,
                                                         New piket(p.X, p.Y, Nothing, Nothing, Nothing, Nothing, "", False),
                                                         p.Z, HErrVAl, asRed, 0.0, True, Nothing, "")
                                Next
                            End If
                        Next
                    End If
                End If
            Else
                MsgBox("Ошибка 555: Целевой набор отметок не определен")
            End If

        End Sub

        ''' <summary>
        ''' Works like the 3D polyline version, but for LINE entities on the picked line's layer. It
        ''' adds two points per line, the start and the end, each with its own Z.
        ''' </summary>
        Sub COMM_PIKET_MAKE_FROM_LINE(ByRef retPiks As arrPikets, asRed As Boolean)
            If Not retPiks Is Nothing Then
                Dim selID As ObjectId
                acadnet_Primitive_UserSelectObjID("Укажите отрезок", selID, "")
                Dim selEnt = acadnet_Primitive_GetByID(selID, Nothing, "", Nothing)
                If TypeOf (selEnt) Is Line Then
                    Dim polySelect As SelectionSet = acadnet_primitive_Select(selEnt.Layer, "LINE", "", Nothing)
                    If Not polySelect Is Nothing Then
                        For i As Integer = 0 To polySelect.Count - 1
                            Dim polyObjID As ObjectId = polySelect(i).ObjectId
                            Dim lineEnt = acadnet_Primitive_GetByID(polyObjID, Nothing, "", Nothing)
                            If Not lineEnt Is Nothing Then
                                Dim myLine As Line = CType(lineEnt, Line)

                                ' p0 and p1 only carry the X/Y, which are copied into the new
                                ' piket passed on.
                                Dim p0 As New piket(myLine.StartPoint.X, myLine.StartPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                COMM_PIKET_ADD_MODEL(retPiks,
                                                     New piket(p0.x, p0.y, Nothing, Nothing, Nothing, Nothing, "", False),
                                                     myLine.StartPoint.Z, HErrVAl, asRed, 0.0, True, Nothing, "")

                                Dim p1 As New piket(myLine.EndPoint.X, myLine.EndPoint.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                COMM_PIKET_ADD_MODEL(retPiks,
                                                     New piket(p1.x, p1.y, Nothing, Nothing, Nothing, Nothing, "", False),
                                                     myLine.EndPoint.Z, HErrVAl, asRed, 0.0, True, Nothing, "")

                            End If
                        Next
                    End If
                End If
            Else
                MsgBox("Ошибка 555: Целевой набор отметок не определен")
            End If

        End Sub
#End Region


        ''' <summary>
        ''' Returns one tab-separated row: start manhole number, end manhole number, length or
        ''' depth, width factor b, box volume VC, deducted volume V_F and net volume Vz. It returns
        ''' "" when no row applies.
        ''' </summary>
        Public Function GetRecTrn(trb As Communic, ColMag As DataColdec) As String
            Dim retCOL As String = ""
            Dim bleft As Boolean = trb.LColVis
            Dim brigth As Boolean = trb.RColVis
            ' Both the left and the right manhole must be visible, or no row is produced.
            If Not bleft Or Not brigth Then
                Return "" ' тогда отчет не нужен, оставляем приямки в покое
            End If

            ' Lgen is the pipe length taken from the axis base X minus the axis X, rounded to 2
            ' decimals.
            Dim Lgen As Double = Math.Round((trb.AXE.base.x - trb.AXE.x), 2)
            Dim LCOL_ST As Double = 0.00
            Dim LCOL_FIN As Double = 0.00
            Dim c1 As DataColdec = Nothing
            Dim c2 As DataColdec = Nothing
            Dim strCOLL_ST As String = ""
            Dim strCOLL_FIN As String = ""
            If bleft = True Then
                c1 = trb.dtColLeft
                strCOLL_ST = c1.Col_Number
                ' cDia / 2000 gives the manhole radius in metres when cDia is a diameter in
                ' millimetres, e.g. 1000 gives 0.5.
                LCOL_ST = c1.cDia / 2000
            End If
            ' When ColMag is given, it replaces the right manhole as the end manhole.
            If Not ColMag Is Nothing Then
                c2 = ColMag
            ElseIf brigth = True Then
                c2 = trb.GET_COLODEC(True)
            End If
            If Not c2 Is Nothing Then
                strCOLL_FIN = c2.Col_Number
                LCOL_FIN = c2.cDia / 2000
            End If

            ' GET_COLODEC may return Nothing, so there is no row without both manholes.
            If c1 Is Nothing Or c2 Is Nothing Then
                Return ""
            End If

            'Дальше ведём расчёты приямка как ящика по внешнему контуру (общей стоимости) за вычетом 
            'объёма стоков в трубопроводе и колодцах
            Dim d_Труб As Double = trb.GetProjectDia(False) / 2000 'Наружный радиус трубы в метрах:

            ' Clear length is the total length minus both radii and 0.5. Example: Lgen 40 with two
            ' 1000 mm manholes gives 40 - 0.5 - 0.5 - 0.5 = 38.5.
            Dim LCOL_CLEAR = Math.Round(Lgen - LCOL_ST - LCOL_FIN - 0.5, 2)
            ' With pipe radius 0.2 and clear length 38.5, V_F = π·0.04·38.5 ≈ 4.84.
            Dim V_F As Double = Math.PI * d_Труб * d_Труб * (LCOL_CLEAR)
            V_F = Math.Round(V_F, 2)
            ' Without ColMag, b stays 1.32, so VC = 1.32·38.5 = 50.82 and Vz = 50.82 - 4.84 =
            ' 45.98.
            Dim b = 1.32

            If Not ColMag Is Nothing Then
                ' The ColMag branch reuses LCOL_CLEAR as the mean of the two manhole depths, each
                ' GetHFull in millimetres converted to metres minus 0.95. From here on, VC is a
                ' depth-based volume.
                Dim HBOX_1 As Double = c1.GetHFull() / 1000 - 0.95
                Dim HBOX_2 As Double = c2.GetHFull() / 1000 - 0.95
                LCOL_CLEAR = (HBOX_1 + HBOX_2) / 2
                Dim Ш_Приямка As Double = 3.5
                Dim Д_Приямка As Double = 5.5
                ' The base pit is 3.5 × 5.5. It grows by 0.25 per side for a 1500 mm end manhole
                ' and by 0.5 for a 2000 mm one.
                If c2.cDia = 1500 Then
                    Ш_Приямка = Ш_Приямка + 0.25
                    Д_Приямка = Д_Приямка + 0.25
                End If
                If c2.cDia = 2000 Then
                    Ш_Приямка = Ш_Приямка + 0.5
                    Д_Приямка = Д_Приямка + 0.5
                End If
                ' b is rounded to a whole number: 3.5·5.5 = 19.25 gives 19, 3.75·5.75 = 21.5625
                ' gives 22, and 4·6 gives 24.
                b = Math.Round(Ш_Приямка * Д_Приямка)
                Dim D_MAG_1 As Double = LCOL_ST + 0.17
                Dim D_MAG_2 As Double = LCOL_FIN + 0.17
                Dim V_COL1 As Double = (Math.PI * LCOL_ST * LCOL_ST * LCOL_CLEAR) + (0.3141592653589793 * D_MAG_1 * D_MAG_1)
                Dim V_COL2 As Double = (Math.PI * LCOL_FIN * LCOL_FIN * LCOL_CLEAR) + (0.3141592653589793 * D_MAG_2 * D_MAG_2)

                V_F = V_F + Math.Round((V_COL1 + V_COL2), 2)
            End If

            ' VC and Vz are each rounded to 2 decimals after multiplying, so Vz is the difference
            ' of two rounded values.
            Dim VC As Double = Math.Round(b * LCOL_CLEAR, 2)
            Dim Vz As Double = Math.Round(VC - V_F, 2)

            ' Numbers are written with the "0.00" format.
            retCOL = strCOLL_ST &
            vbTab & strCOLL_FIN &
            vbTab & Format(LCOL_CLEAR, "0.00") &
            vbTab & Format(b, "0.00") &
            vbTab & Format(VC, "0.00") &
            vbTab & Format(V_F, "0.00") &
            vbTab & Format(Vz, "0.00")

            Return retCOL
        End Function

    End Class


End Namespace
