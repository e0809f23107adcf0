' Interactive drawing commands that place height markers, set the sand layer on pipes, create
' standard layers, reset old pipe depths, number wells along the active route, and label contour
' lines with heights. Each command reads or changes the shared state in psm_Vars: the route list,
' the active route, existing networks and the piket collection. The work in the drawing goes
' through the acad_function_net helpers. Several commands first call Get_ActiveFile and stop when
' it returns False. Most of them wrap their work in Try blocks that silently swallow errors.
Imports obmevel.psm_atm
Imports obmevel.psm_intf

Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.milania

Imports psm_ac.psm_Cmd

Imports System.Linq
Imports System.Collections.Generic
Imports System.Globalization

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices

Namespace PanelCommands
Partial Public Class Commander

    ''' <summary>
    ''' Holds the late-bound standards form. It is created on the first PSM_STD call and kept for
    ''' later calls, so Init runs only once and the user's earlier choices stay in the form.
    ''' </summary>
    Public Shared FrmStd As Object
    ''' <summary>
    ''' Отметки для начальной точки 
    ''' </summary>
    <CommandMethod("PSM_TRG")> _
    Public Shared Sub COMM_ADD_SPECIAL_ONE_TRG()
        ' Nothing is drawn unless Get_ActiveFile reports an active file.
        If Get_ActiveFile() = False Then Exit Sub
        Dim VerticalText As Boolean = False ' запрашиваем горизонтальные или вертикальные отметки'
        Dim H As Double = 0
        ' Repeats until the point prompt returns Nothing. Any exception within one pass is
        ' swallowed and the loop goes on to the next point.
        While 1
            Dim H1 As Double = 0
            Dim result As Boolean = GET_PIKET_VAL("Укажите отметку", H1)
            ' When the height prompt succeeds, its value replaces H. Otherwise H keeps the last
            ' value and the InputBox below asks for it again, offering that value as the default.
            If result = True Then H = H1
            Try
                Dim pnt As piket = acad_function_net.acadnet_GetPoint("Укажите точку", "", False)
                If pnt Is Nothing Then Exit While
                Dim art1_dist As Double = 0.7
                Dim trg_pnt(0 To 2) As piket
                Dim trg_pnt1(0 To 2) As piket
                ' Builds a triangle with its tip 0.7 left of the picked point and its other two
                ' corners 0.7 to the right, above and below. For a pick at (10,5) the corners are
                ' (9.3,5), (10.7,5.7) and (10.7,4.3).
                trg_pnt(0) = New piket(pnt.x - art1_dist, pnt.y)
                trg_pnt(1) = New piket(pnt.x + art1_dist, pnt.y + art1_dist)
                trg_pnt(2) = New piket(pnt.x + art1_dist, pnt.y - art1_dist)
                If result = False Then
                    H = InputBox("Высота отметки", "", H.ToString)
                End If
                For ic As Integer = 0 To trg_pnt1.Length - 1
                    ' Each corner is added to mggtPiketsAll on layer _PSM_GORIZONTALI, all three
                    ' with the same height H. The trg_pnt1 entries passed here are then used as
                    ' the triangle corners.
                    COMM_PIKET_ADD_MODEL(psm_Global.psm_Vars.mggtPiketsAll, trg_pnt(ic), H, psm_function_system.HErrVAl(), VerticalText, 0, True, _
                                         trg_pnt1(ic), "_PSM_GORIZONTALI")
                Next
                COMM_ADD_TREANG_AUTO(trg_pnt1(0), trg_pnt1(1), _
                                     trg_pnt1(2), False, _
                                     True, 6, LineWeight.ByLayer)
            Catch ex As System.Exception
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Draws the same kind of marker without prompts, at a given point and height. It is smaller
    ''' (0.3) and its tip lies exactly on pik. For pik at (10,5) the corners are (10,5), (10.3,5.3)
    ''' and (10.3,4.7). Errors are swallowed.
    ''' </summary>
    Public Shared Sub COMM_ADD_SPECIAL_ONE_TRG_BY_PNT(ByRef pik As piket, H As Double)
        If Get_ActiveFile() = False Then Exit Sub
        Dim VerticalText As Boolean = False ' запрашиваем горизонтальные или вертикальные отметки'
        Try ' Нижний левый угол
            If pik Is Nothing Then Exit Sub
            Dim art1_dist As Double = 0.3
            Dim trg_pnt(0 To 2) As piket
            Dim trg_pnt1(0 To 2) As piket
            trg_pnt(0) = New piket(pik.x, pik.y)
            trg_pnt(1) = New piket(pik.x + art1_dist, pik.y + art1_dist)
            trg_pnt(2) = New piket(pik.x + art1_dist, pik.y - art1_dist)
            For ic As Integer = 0 To trg_pnt1.Length - 1
                COMM_PIKET_ADD_MODEL(psm_Global.psm_Vars.mggtPiketsAll, trg_pnt(ic), H, psm_function_system.HErrVAl(), VerticalText, 0, True, _
                                     trg_pnt1(ic), "_PSM_GORIZONTALI")
            Next
            COMM_ADD_TREANG_AUTO(trg_pnt1(0), trg_pnt1(1), _
                                 trg_pnt1(2), False, _
                                 True, 6, LineWeight.ByLayer)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Прописать песок
    ''' по всем профилям суперплоскости
    ''' </summary>

    <CommandMethod("PSM_GAZ_PESOK")> _
    Public Shared Sub COMM_SET_PESOK()
        ' Asks for the sand layer thickness, with "100" as the default. A non-numeric reply stops
        ' the command before anything is changed.
        Dim cmd As String = InputBox("Слой песка", "ПС Профиль", "100").Trim
        If psm_sys.IsNumeric(cmd) = False Then Exit Sub
        Dim podsypka As Integer = cmd
        ' For each route, the stored project record is loaded, Podsypka is set on every pipe, and
        ' the record is saved again. A failure shows a message for that route only, and the loop
        ' goes on with the rest.
        With psm_Vars.PrTrasses
            For i As Integer = 0 To .Count - 1
                Try
                    acad_function_net.acadnet_Project_XRec_Load(.Item(i))
                    For j As Integer = 0 To .Item(i).Trubs.Count - 1
                        .Item(i).Trubs.Item(j).Podsypka = podsypka
                    Next
                    acad_function_net.acadnet_Project_XRec_Save(.Item(i), False, False, False, False)
                Catch ex As Exception
                    psm_function_system.psm_Msg_Box("err = " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            Next
        End With
    End Sub

    ''' <summary>
    ''' Измениь текст на один шаг
    ''' </summary>
    <CommandMethod("PSM_REPL_PLUS", CommandFlags.Modal)> _
    Public Shared Sub COMM_REPLACE_TEXT_1()
        ' Adds 0.1 per call. The step down uses the fixed format "#0.00" instead of F_PIK_.
        Add_val_to_text(0.1, psm_constants.F_PIK_, False)
    End Sub

    ''' <summary>
    ''' Измениь текст на один шаг
    ''' </summary>

    <CommandMethod("PSM_REPL_MINUS", CommandFlags.Modal)> _
    Public Shared Sub COMM_REPLACE_TEXT_2()
        ' Lowers the selected text value by 0.1 per call.
        Add_val_to_text(-0.1, "#0.00", False)
    End Sub

    <CommandMethod("PSM_STD")> _
       Public Shared Sub COMM_PLAN_STANDRD()

        ' Network codes and object kinds. Their order fixes the row and column indices of the
        ' color and w tables below.
        Dim Sel_net() As String = {"НВ", "К1", "К2", "TC", "НК", "CC"}
        Dim Sel_obj() As String = {"ТЕКСТ", "ОСЬ", "ТРУБА", "ФУТЛЯР", "КОЛОДЕЦ", "ВЫНОСКА", "РАЗМЕРЫ", "НОМЕРА"}
        If FrmStd Is Nothing Then
            FrmStd = New Frm_Std
            FrmStd.Init(Sel_net, Sel_obj)
        End If

        ' The dialog fills Firma, SEL_NET and SEL_OBJ, which drive the layer loop.
        FrmStd.ShowDialog()
        Dim firma As String = FrmStd.Firma.Text

        ' Each d_ and w_ array has one entry per Sel_obj item, in the same order. color(i) and
        ' w(i) choose the row by the index of the network in Sel_net.
        Dim d_TEXT() As Integer = {7, 4, 5, 7, 5, 7, 7, 7}
        Dim d_OSYS() As Integer = {7, 4, 24, 7, 24, 7, 7, 7}
        Dim d_TRUB() As Integer = {7, 4, 40, 7, 40, 7, 7, 7}
        Dim d_FUT() As Integer = {7, 4, 3, 7, 3, 7, 7, 7}
        Dim d_KOLOD() As Integer = {7, 4, 34, 7, 34, 7, 7, 7}
        Dim d_VYNOSKA() As Integer = {7, 4, 114, 7, 114, 7, 7, 7}

        Dim w_TEXT() As Integer = {5, 5, 40, 5, 5, 5, 5, 5}
        Dim w_OSYS() As Integer = {5, 5, 40, 5, 5, 5, 5, 5}
        Dim w_TRUB() As Integer = {5, 5, 40, 5, 5, 5, 5, 5}
        Dim w_FUT() As Integer = {5, 5, 40, 5, 5, 5, 5, 5}
        Dim w_KOLOD() As Integer = {5, 5, 40, 5, 5, 5, 5, 5}
        Dim w_VYNOSKA() As Integer = {5, 5, 40, 5, 5, 5, 5, 5}

        Dim color(0 To 5)() As Integer
        color(0) = d_TEXT
        color(1) = d_OSYS
        color(2) = d_TRUB
        color(3) = d_FUT
        color(4) = d_KOLOD
        color(5) = d_VYNOSKA

        Dim w(0 To 5)() As Integer
        w(0) = w_TEXT
        w(1) = w_OSYS
        w(2) = w_TRUB
        w(3) = w_FUT
        w(4) = w_KOLOD
        w(5) = w_VYNOSKA

        ' Creates one layer for each selected network and object pair, named firma_net_obj. For
        ' example, network К1 (i=1) with ТРУБА (obi=2) uses w_OSYS(2)=40 and d_OSYS(2)=24.
        For i As Integer = 0 To Sel_net.Length - 1
            If Not FrmStd.SEL_NET.Contains(Sel_net(i)) Then Continue For
            For obi As Integer = 0 To Sel_obj.Length - 1
                If Not FrmStd.SEL_OBJ.Contains(Sel_obj(obi)) Then Continue For
                acad_function_net.acadnet_add_layer_STD(firma & "_" & Sel_net(i) & "_" & Sel_obj(obi), w(i)(obi), color(i)(obi))
            Next
        Next


    End Sub

    '''<summary>
    ''' Включить актуальное заложение
    ''' если оно автоматически сбросилось
    ''' из за неверного установления расстояния
    ''' от центра COMM до центра трубы.
    ''' </summary>
    <CommandMethod("PSM_PERES_ZAL_0")> _
    Sub PSM_PERES_SET_ZAL_NULL()
        Try
            Dim count As Integer = 0
            ' First pass only counts pipe networks whose depth is exactly 0.7, so the user can see
            ' the number before agreeing to change them.
            For Each Comm1 As Communic In psm_Vars.ExComms
                If Comm1.isTruba AndAlso Comm1._Zal = 0.7 Then
                    count = count + 1
                End If
            Next

            If count > 0 Then
                If psm_function_system.psm_Msg_Box("Найдено " & CStr(count) & " моделей существующих сетей типа ""ТРУБА""" & vbNewLine _
                              & "Заложение которых = 0.7 м. " & vbNewLine _
                              & "Возможно эти модели были сделаны вами при в работе с прежней версией ""ПС Профиль""" & vbNewLine _
                              & "Записать заложение = 0  в эти модели?" & vbNewLine _
                              & "Предупреждение: Если не записать заложение = 0, то места пересечений будут рассчитаны неверно" _
                              , MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation, "ПС Профиль") _
                              = vbYes Then
                    ' Second pass runs only after a Yes. It sets the depth to 0 and writes it back
                    ' to each entity's xdata.
                    For Each Comm1 As Communic In psm_Vars.ExComms
                        If Comm1.isTruba AndAlso Comm1._Zal = 0.7 Then
                            Comm1._Zal = 0
                            acad_function_net.acadnet_ExComm_setXdata(Comm1)
                        End If
                    Next
                End If
                ' Set whenever matching pipes were found, whether the user answered Yes or No.
                psm_Global.psm_Vars.MsgStart = True
            End If
        Catch ex As System.Exception
        End Try

    End Sub

    '''<summary>
    ''' Запись начала номеров on_screen
    ''' </summary>
    <CommandMethod("PSM_TRS_SET_NUMCOL")> _
    Public Sub COMM_GET_SEL()
        ' The prefix is "K" by default and becomes "N" for a route of type Водопровод.
        Dim Zam As String = "K"
        ' Колодец
        If psm_Global.psm_Vars.ActiveTrassaIndex = -1 _
         OrElse (psm_Global.psm_Vars.ActiveTrassa Is Nothing) Then Exit Sub

        ' The starting number is read through the distance prompt and converted with CInt, which
        ' rounds a fractional entry to the nearest integer.
        Dim number As Integer = CInt(acadnet_getDistance("Начальный номер колодца"))
        ' Resets the axis enumerator so numbering starts from the first vertex.
        psm_Global.psm_Vars.ActiveTrassa.AXE.Reset()
        If psm_Global.psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Then Zam = "N"
        Dim h As Double = 1.5

        ' Places one label per axis vertex, offset by h in both x and y, and increases the number
        ' each time. A final label goes at Lastbase. Starting at 5 on three vertices gives K5, K6
        ' and K7, then K8 at Lastbase.
        Do While psm_Global.psm_Vars.ActiveTrassa.AXE.MoveNext = True
            acad_function_net.acadnet_Primitive_SetColorByID(acad_function_net.acadnet_add_text(New piket(psm_Global.psm_Vars.ActiveTrassa.AXE.Current.X + _
                                                                      h, psm_Global.psm_Vars.ActiveTrassa.AXE.Current.Y + h), Zam & CStr(number), _
                     1, 0, "_PSM_NUM_COL_" + psm_Global.psm_Vars.ActiveTrassa.SolutionName, TextHorizontalMode.TextCenter, TextVerticalMode.TextBase, 192), psm_Global.psm_Vars.ActiveTrassa.color)
            number = number + 1
        Loop

        acad_function_net.acadnet_Primitive_SetColorByID(acad_function_net.acadnet_add_text(New piket(psm_Global.psm_Vars.ActiveTrassa.AXE.Lastbase.X + _
                                                                  h, psm_Global.psm_Vars.ActiveTrassa.AXE.Lastbase.Y + h), Zam & CStr(number), _
                     1, 0, "_PSM_NUM_COL_" + psm_Global.psm_Vars.ActiveTrassa.SolutionName, TextHorizontalMode.TextCenter, TextVerticalMode.TextBase, 192), psm_Global.psm_Vars.ActiveTrassa.color)
        number = number + 1
    End Sub


#Region "Обновление высотной сети"

    <CommandMethod("PSM_HOR")> _
    Sub COMM_SET_H_HORIZONTALI() '' Простановка отметок на горизонтали
        If Get_ActiveFile() = False Then Exit Sub
        Dim types As IList(Of String) = New List(Of String)
        Dim layers As IList(Of String) = New List(Of String)
        Dim selLines As SelectionSet
        Dim selTexts As SelectionSet
        Dim lines As List(Of piket)
        Dim texts As List(Of piket)
        ' Keeps prompting until the user has picked one text and one polyline. Picks of other
        ' types, or a repeat of a type already picked, are ignored. The layer of the first pick of
        ' each type is remembered.
        Do
            Dim ent As Entity = Nothing
            Dim entType As String = ""
            Dim handle As String = ""
            Dim cancel As Boolean = False
            If Not acad_function_net.acadnet_Primitive_GetUserEnt(handle, "Укажите элемент на чертеже", "", False, cancel) Then Exit Sub
            ent = acad_function_net.acadnet_Primitive_GetByHandle(handle, Nothing, False)
            If ent Is Nothing Then Continue Do
            If TypeOf ent Is DBText Then entType = "TEXT"
            If TypeOf ent Is Polyline Then entType = "LWPOLYLINE"
            If entType = "" Then Continue Do
            If types.IndexOf(entType) = -1 Then
                types.Add(entType)
                layers.Add(ent.Layer)
            End If
        Loop While types.Count <> 2
        selLines = Nothing
        selTexts = Nothing
        Dim outHandle As String
        For r As Integer = 0 To types.Count - 1
            Try
                ' Selects everything of that type on that layer. The set is classified by its
                ' first entity, so a failed or empty selection leaves that set as Nothing.
                Dim sel As SelectionSet = acad_function_net.acadnet_primitive_Select(layers(r), types(r), "", Nothing)
                Dim firstId As ObjectId = sel(0).ObjectId
                outHandle = ""
                Dim outPnt As piket = Nothing
                Dim firstEnt As Entity = acad_function_net.acadnet_Primitive_GetByID(firstId, Nothing, outHandle, outPnt)
                If firstEnt IsNot Nothing Then
                    If TypeOf firstEnt Is DBText Then selTexts = sel
                    If TypeOf firstEnt Is Polyline Then selLines = sel
                End If
            Catch ex As System.Exception
            End Try
        Next
        lines = New List(Of piket)
        texts = New List(Of piket)
        ' Converts the two selection sets into piket lists before they are disposed of.
        NormalizePikets_1(selLines, lines)
        NormalizePikets_1(selTexts, texts)
        acad_function_net.SelSet_Dispose(selLines)
        acad_function_net.SelSet_Dispose(selTexts)
        ' The search radius, in drawing units, for height texts around a contour segment point.
        Dim dist As Double = 10
        For z As Integer = 0 To lines.Count - 1
            Dim horLine As piket = lines(z)
            horLine.Reset()
            While horLine.MoveNext()
                Dim seg As piket = horLine.GetCurrentSegment()
                ' Texts within dist of the current segment point are candidates. At least two are
                ' needed to bracket the line.
                Dim near As IEnumerable(Of piket) = texts.Where(Function(pk As piket) Math.Sqrt((pk.x - seg.x) ^ 2 + (pk.y - seg.y) ^ 2) <= dist)
                Dim leftIdx As Integer = -1
                Dim rightIdx As Integer = -1
                If near IsNot Nothing Then
                    Dim arr() As piket = near.ToArray()
                    If arr IsNot Nothing AndAlso arr.Length > 1 Then
                        For dc As Integer = 0 To arr.Length - 1
                            ' PntStatus1 gives the side of the segment the text lies on, -1 or 1.
                            ' The latest text found on each side is kept.
                            Dim status As Integer = psm_function_system.PntStatus1(seg, seg.base, arr(dc))
                            If status = -1 Then leftIdx = dc
                            If status = 1 Then rightIdx = dc
                            If Not (leftIdx = -1) And Not (rightIdx = -1) Then
                                Dim sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                                ' Both decimal marks are mapped to the current culture's
                                ' separator, so "124,5" and "124.5" both parse.
                                Dim rightText As String = arr(rightIdx).Name.Replace(",", sep).Replace(".", sep).Trim
                                Dim leftText As String = arr(leftIdx).Name.Replace(",", sep).Replace(".", sep).Trim
                                If psm_sys.IsNumeric(rightText) And psm_sys.IsNumeric(leftText) Then
                                    Dim hRight As Double = CDbl(rightText)
                                    Dim hLeft As Double = CDbl(leftText)
                                    Dim diff As Double = Math.Abs(CDbl(rightText) - CDbl(leftText))
                                    ' Only texts whose heights differ by less than 2 are used. The
                                    ' line joining them must also cross the segment (CrossLine
                                    ' returns 0).
                                    If diff < 2 Then
                                        Dim cross(1) As piket
                                        If seg.CrossLine(arr(rightIdx), arr(leftIdx), cross, 0, True) = 0 Then
                                            Dim hVal As Double
                                            Dim newEnt As Entity = Nothing
                                            outHandle = ""
                                            acad_function_net.acadnet_add_Line(arr(leftIdx), seg, 1, LineWeight.ByLayer, "0", "", newEnt, outHandle)
                                            newEnt = Nothing
                                            outHandle = ""
                                            acad_function_net.acadnet_add_Line(arr(rightIdx), seg, 1, LineWeight.ByLayer, "0", "", newEnt, outHandle)
                                            ' The height is the midpoint of the two texts, rounded
                                            ' to a multiple of 0.5. For 123.4 and 124.6 this gives
                                            ' 124.0. Math.Round rounds halves to even, so 120.25
                                            ' becomes 120.0.
                                            hVal = Math.Min(hRight, hLeft) + diff / 2
                                            hVal = Math.Round(hVal * 2) / 2
                                            acad_function_net.acadnet_add_text(seg, Format(hVal, psm_constants.F_PIK_), 1, 0, "PSM_HOR", TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 3)
                                            ' Gives the polyline its elevation and color 3, next
                                            ' to the text label and the two helper lines.
                                            acad_function_net.acadnet_Primitive_Set_Elevation(horLine.ID, hVal, Nothing)
                                            Dim db As Database = Nothing
                                            Dim doc As Document = Nothing
                                            acad_function_net.acadnet_Primitive_SetColor(horLine.ID, 3, db, doc)
                                            ' Leaves the segment loop, so each contour line is
                                            ' labelled at most once.
                                            Exit While
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                near = Nothing
            End While
        Next
    End Sub
#End Region

End Class
End Namespace
