' Prepares a route's profile for output and draws its station (piket) marks. COMM_PROVERKA_PROFIL
' runs the input checks and turns the result code into a message through SelectErrMsg.
' OUT_PARA_PIKET works out the level breaks and label texts for one segment, then calls
' COMM_PIKET_OUT_ once for each table row to add tick lines and texts to the shared ents list
' passed ByRef. COMM_PROFIL_SERVICE_OUT_ONE and COMM_CREATE_DOCUMENT_AND_ACTIVATE open the profile
' template drawing and store it in psm_commads._WorkDoc. The drawing code reads global state from
' psm_Vars.psmSettings, psm_Vars.ActiveTrassa and psm_commads.DEF_HTXT.
Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_uni_Sec
Imports acad_function_net
Imports psm_ac.psm_Cmd

Partial Public Class acad_function_outprofil

    Public Const EST_sokr = "ест."
    Public Const PES_sokr = "пес."

    ''' <summary>
    ''' Equals the numeric value of AutoCAD's LineWeight.ByLayer; the line primitives below pass the
    ''' enum member directly.
    ''' </summary>
    Public Const _LwByL = -1

    '---------------------------------------------------------------------
    '--------------метод относится к ПС Профиль используется только для ПС профиль--------------
    '--------------------------------------------------------------------------------------


    ''' <summary>
    ''' Проверка профиля для последующего вывода
    ''' </summary>
    ''' <param name="trs">Рабочая трасса</param>
    Public Shared Function COMM_PROVERKA_PROFIL(trs As Trassa) As Integer

        'проверяем основные входные данные и стоит ли выводить подземный переход ГНБ
        Dim result As Integer = 0

        ' The GNB check runs first. A nonzero code from it skips the general check, so for a GNB
        ' route missing its pits, code 3 is the one reported.
        If (trs.IsGNB) Then 'это ГНБ?
            result = isPublicPrintGNB(trs)
        End If

        If (result = 0) Then
            ' Runs only when the GNB check passed or the route is not GNB, and its code is
            ' returned unchanged.
            result = psm_out.psmOut_profil_Proverka(trs, psm_Vars.psmSettings.isCalcPROF())
        End If

        ' Codes other than 1, 2 and 3 give an empty text, so no box is shown, but the code still
        ' goes back to the caller.
        Dim Msg As String = SelectErrMsg(result)

        If (Msg <> "") Then
            psm_Msg_Box(Msg, , "ПС Профиль")
        End If

        Return result

    End Function

    ''' <summary>
    ''' Процедура возвращает текст ошибки если она есть
    ''' </summary>
    ''' <param name="code">код ошибки</param>
    ''' <returns></returns>
    Public Shared Function SelectErrMsg(code As Integer) As String

        Dim ms As String

        ' Any code not listed, 0 included, falls through to an empty string, which
        ' COMM_PROVERKA_PROFIL takes as "nothing to show".
        If (code = 3) Then
            ms = "Ошибка 09. Рабочий и приёмный котлованы " & vbNewLine & _
                "не определены для сети ГНБ"
        ElseIf (code = 1) Then
            ms = "Ошибка 07" + ". " + "Ось пр. сети из плана не загружена"

        ElseIf (code = 2) Then
            ms = "Ошибка 08" + ". " + "Шапка профильной таблицы для сети" & vbNewLine & _
                                "не выбрана или не найдена в библиотеке шапок." & vbNewLine & _
                                "Загрузите библиотеку шапок или выберите нужную шапку для сети."

        Else
            ms = ""

        End If

        Return ms

    End Function

    ''' <summary>
    ''' Picks a dimension style by exact match on sec.masOut. For example, 25 gives
    ''' psm_dim_profil_SEC_025, while 30 or any other unlisted value falls back to DMSTYLE_Y.
    ''' </summary>
    Public Shared Function DMSTYLE_SEC(sec As psm_Universal_Sec) As String

        Dim res As String

        If (sec.masOut = 10) Then
            res = "psm_dim_profil_SEC_010"
        ElseIf (sec.masOut = 15) Then
            res = "psm_dim_profil_SEC_015"
        ElseIf (sec.masOut = 20) Then
            res = "psm_dim_profil_SEC_020"
        ElseIf (sec.masOut = 25) Then
            res = "psm_dim_profil_SEC_025"
        ElseIf (sec.masOut = 40) Then
            res = "psm_dim_profil_SEC_040"
        ElseIf (sec.masOut = 50) Then
            res = "psm_dim_profil_SEC_050"
        ElseIf (sec.masOut = 75) Then
            res = "psm_dim_profil_SEC_075"
        ElseIf (sec.masOut = 100) Then
            res = "psm_dim_profil_SEC_100"
        Else
            res = DMSTYLE_Y
        End If

        Return res

    End Function

    ''' <summary>
    ''' Adds one row's marks for a segment: a label and a vertical tick at its start and, when
    ''' lastOut is set, a tick and an optional label at its end. The row's y is NizShapka + PikPos.y
    ''' and the tick runs Hs2 above and below it.
    ''' </summary>
    Public Shared Sub COMM_PIKET_OUT_(NizShapka As Double, otstup1 As Double, trb As Communic, _
                                      PikPos As piket, color As Integer, lastOut As Boolean, Hs2 As Double, _
                                      OTM1 As String, LAST_OTM2 As String, otstup2 As Double, SLOY As String, _
                                      ByRef ents As List(Of acad_ImageDataPrimitive), Optional OnlyFirst As Boolean = False)

        Dim trs As Trassa = trb.MyTrassa

        ' The setting is compared with the literal "Да", so any other value turns the duplicate
        ' suppression off.
        Dim flagOform = (psm_Vars.psmSettings.OformlDataOnlyCol = "Да")  'нужно ли дублировать отметку шапки выводить только там, где есть колодцы
        ' The segment counts as a node when it lacks a neighbour on either side. Plain Or
        ' evaluates both lookups.
        Dim isUzlovaya = (trb.GetPrevTrb(1) Is Nothing Or trb.GetNextTrb(1) Is Nothing)

        ' Nothing is drawn only when every part is false: the route exists, suppression is on, the
        ' segment has both neighbours, the route is gravity-flow and no column is visible. OrElse
        ' stops at a Nothing route before IsSamotek is called.
        If (trs Is Nothing) OrElse Not (flagOform And Not isUzlovaya) OrElse Not (trs.IsSamotek(False)) OrElse (trb.GetPrevTrb(1) Is Nothing) OrElse (trb.IsColVis(False)) Then

            ' The label is moved by otstup1 but the tick is not, so the text sits beside the line
            ' rather than on it.
            Dim abvi As Double = trb.AXE.x * psm_Vars.ActiveTrassa.ms.x

            Dim pikTxt = New piket(abvi + otstup1, NizShapka + PikPos.y, Nothing, Nothing, Nothing, Nothing, "", False)

            ents.Add(psm_out.acadnet_CreateImage_Text(pikTxt, OTM1, psm_commads.DEF_HTXT, PikPos.Rotate,
                                              TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, color, SLOY, True, True))

            ' Tick endpoints. With Hs2 = 0.75 the tick is 1.5 drawing units tall.
            Dim piket2a = New piket(abvi, NizShapka + PikPos.y - Hs2, Nothing, Nothing, Nothing, Nothing, "", False)
            Dim piket2b = New piket(abvi, NizShapka + PikPos.y + Hs2, Nothing, Nothing, Nothing, Nothing, "", False)

            ents.Add(psm_out.acadnet_CreateImage_line(piket2a, piket2b, 0, LineWeight.ByLayer, "0", "", Nothing))

            'рисуем последний пикет
            If (lastOut) Then

                abvi = trb.AXE.base.x * psm_Vars.ActiveTrassa.ms.x 'здесь не нужно сдвиг не учитываем

                piket2a = New piket(abvi, NizShapka + PikPos.y - Hs2, Nothing, Nothing, Nothing, Nothing, "", False)
                piket2b = New piket(abvi, NizShapka + PikPos.y + Hs2, Nothing, Nothing, Nothing, Nothing, "", False)

                ents.Add(psm_out.acadnet_CreateImage_line(piket2a, piket2b, 0, LineWeight.ByLayer, "0", "", Nothing))

                ' Подпись последнего

                If (OnlyFirst = False) Then

                    ' The end label is skipped when OnlyFirst is set, but the end tick above is
                    ' still drawn.
                    pikTxt = New piket(abvi + otstup2, NizShapka + PikPos.y, Nothing, Nothing, Nothing, Nothing, "", False)

                    ents.Add(psm_out.acadnet_CreateImage_Text(pikTxt, LAST_OTM2, psm_commads.DEF_HTXT, PikPos.Rotate,
                                                  TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, color, SLOY, True, True))


                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Compares this segment's levels with its neighbours' to find level breaks at the joints, then
    ''' draws the main level row and, when withDnoCol is set, the column bottom, cover and bedding
    ''' rows. It also draws the structure-level labels when the plan mode setting asks for them.
    ''' </summary>
    Public Shared Sub OUT_PARA_PIKET(trb As Communic, prevTtrb As Communic, NextTtrb As Communic,
                                           otstup As Double, CountTrb As Integer, index As Integer,
                                           pos As piket, nizShap As Double, col As Integer, isTelBlock As Boolean, withDnoCol As Boolean,
                                           ByRef ents As List(Of acad_ImageDataPrimitive), onlyFirst As Boolean,
                                           PikSoor As piket, pos_Pik_Niz As piket, pos_Pik_Ver As piket, kx As Double)

        Dim leftShift As Boolean = False   'сдвиг влево
        Dim rightShift As Boolean = False  'сдвиг вправо
        Dim selHTR As Double = 0
        Dim prevHTR As Double = 0
        Dim nextHTR As Double = 0

        If (isTelBlock) Then
            ' Divided by 1000, which turns the diameter into the same units as the levels. Outside
            ' block mode it stays 0, so raw levels are compared.
            selHTR = trb.GetProjectDia(False) / 1000
        End If

        Dim k_svet As Integer = 1

        If (trb.MyTrassa.TypeComm = "Сеть электроснабжения от 110 кВ") Then
            ' A factor of -1 adds the diameter instead of subtracting it in every level expression
            ' below.
            k_svet = -1 'для верхнего исполнения
        End If
        'k_svet = 1 каждый документ может выводить любую коммуникацию НЕ только своей отрасли
        If (Not NextTtrb Is Nothing) Then
            If (isTelBlock) Then
                nextHTR = NextTtrb.GetProjectDia(False) / 1000
            End If
            ' A break at the right joint is a mismatch between this segment's end level and the
            ' next segment's start level, e.g. 10.50 against 10.30 gives True.
            rightShift = NextTtrb.AXE.H1.H - k_svet * nextHTR <> trb.AXE.base.H1.H - k_svet * selHTR  'сдвиг вправо
        End If
        ' Equivalent to prevTtrb IsNot Nothing.
        If (prevTtrb Is Nothing = Not True) Then
            If (isTelBlock) Then
                prevHTR = prevTtrb.GetProjectDia(False) / 1000
            End If
            leftShift = prevTtrb.AXE.base.H1.H - k_svet * prevHTR <> trb.AXE.H1.H - k_svet * selHTR  'сдвиг влево
        End If

        ' The end of the segment is marked on the last segment or wherever a break exists at
        ' either joint.
        Dim lastOut = (index = CountTrb - 1) Or rightShift Or leftShift

        ' Both labels default to the negative side. A left break moves only the start label to the
        ' positive side; e.g. otstup 2 puts it at x+2 instead of x-2.
        Dim otstup1 = -otstup
        Dim otstup2 = -otstup
        If (leftShift = True) Then
            otstup1 = otstup
        End If

        Dim text1 = trb.AXE.H1.FH(True, "#.00")
        Dim text2 = trb.AXE.base.H1.FH(True, "#.00")

        If (isTelBlock) Then
            ' In block mode the diameter is taken off both levels; e.g. 12.00 with a 100 mm
            ' diameter gives 11.90, or 12.10 when k_svet is -1.
            text1 = (New descrH(trb.AXE.H1.H - k_svet * selHTR, "не определен")).FH(True, "#.00")
            text2 = (New descrH(trb.AXE.base.H1.H - k_svet * selHTR, "не определен")).FH(True, "#.00")
        Else 'коммуникации кроме блок телефонной канализации
            If (Not trb.MyTrassa Is Nothing) AndAlso (trb.MyTrassa.IsSamotek(False)) Then 'Это самотёк
                ' For gravity-flow routes, SelectSWmetrs() is added to both end levels before
                ' formatting.
                Dim descr1 = New descrH(trb.AXE.H1.H + trb.SelectSWmetrs(), "не определен")
                Dim descr2 = New descrH(trb.AXE.base.H1.H + trb.SelectSWmetrs(), "не определен")

                text1 = descr1.FH(True, "#.00")
                text2 = descr2.FH(True, "#.00")

            End If
        End If
        ' The default 0.75 is kept if pos or its H2 is Nothing and the access throws.
        Dim Hs2 As Double = 0.75
        Try
            Hs2 = pos.H2.H / 2
        Catch ex As Exception
        End Try

        ' With no position for the main row, that row is skipped, but the plan and column rows
        ' below still run.
        If (pos IsNot Nothing) Then
            acad_function_outprofil.COMM_PIKET_OUT_(nizShap, otstup1, trb, pos, col, lastOut, Hs2, text1, text2, otstup2, "_PSM_TABL_TXT_TRASSA", ents, OnlyFirst:=onlyFirst)
        End If

        ' Keeps the original offset because priority mode sets otstup to 0 below, and the column
        ' rows must still use the offset passed in.
        Dim otstupRow As Double = otstup
        'Добавляем в работу переключение и отображение отметок в плане на пикете
        '-----------------------------------------------------------------------------
        If (psm_Vars.psmSettings.Oforml_Out_pik_mode = "Отметка сооружения в приоритете" Or _
            psm_Vars.psmSettings.Oforml_Out_pik_mode = "Отметка трубы (отм. сооружения)") AndAlso PikSoor IsNot Nothing Then

            Dim pref_otm As String = ""
            Dim suf_otm As String = ""

            ' The bracketed mode keeps the offset and wraps the end value in parentheses. Priority
            ' mode drops the offset so the labels sit on the structure x exactly.
            If psm_Vars.psmSettings.Oforml_Out_pik_mode = "Отметка трубы (отм. сооружения)" Then
                pref_otm = "("
                suf_otm = ")"
            Else
                otstup = 0
                otstup = 0
            End If

            Dim JustL As TextHorizontalMode = TextHorizontalMode.TextMid
            Dim JustR As TextHorizontalMode = TextHorizontalMode.TextMid
            Dim JustV As TextVerticalMode = TextVerticalMode.TextVerticalMid


            ' Подпись Формата

            Dim FormatTXT As String = psm_Vars.psmSettings.format_otmetka
            '-----------------------------------------------------------------------------
            Dim Otm1_txt, otm2_txt As String
            ' JustL and JustR are both TextMid, so horJ is TextMid whichever branch the If picks.
            Dim horJ As TextHorizontalMode
            '-----------------------------------------------------------------------------
            Dim isCenterJust As Boolean = False 'выравнивание по центру надписи трехстрочного штампа на пикетах в плане

            '------------------------------------------------------------------------------------------
            If (pos_Pik_Niz IsNot Nothing) Then 'выводим отметку сооружения в приоритете в плане на пикетах

                ' Formatted with the user's format string from settings rather than the fixed
                ' "#.00" used elsewhere.
                Otm1_txt = Format(PikSoor.H1.H, FormatTXT)

                horJ = If(isCenterJust, JustL, JustR)

                'вывод подписи для отображения отметков в плане на пикетах значения отметки нижней образующей 1ой колонны
                ents.Add(psm_out.acadnet_CreateImage_Text(New piket((PikSoor.x * kx) + otstup,
                                    nizShap + pos_Pik_Niz.y, Nothing, Nothing, Nothing, Nothing, "", False), _
                                    Otm1_txt, _
                                    psm_commads.DEF_HTXT, _
                                    Math.PI / 2, _
                                    horJ, JustV, 0, "PSM_TABL_TXT_TABL_SOOR_NIZ", True, True))


                ' In bracketed mode this produces text such as "(12.35)". The label is rotated by
                ' π/2 and placed at PikSoor.base.x * kx plus the offset.
                otm2_txt = pref_otm & Format(PikSoor.base.H1.H, FormatTXT) & suf_otm

                ents.Add(psm_out.acadnet_CreateImage_Text(New piket(((PikSoor.base.x * kx) + otstup), nizShap + pos_Pik_Niz.y, Nothing, Nothing, Nothing, Nothing, "", False), _
                                    otm2_txt, psm_commads.DEF_HTXT, Math.PI / 2, horJ, JustV, 0, "PSM_TABL_TXT_TABL_SOOR_NIZ", True, True))

            End If

            ' Same as the lower row, but it reads H2 instead of H1 and writes to the VER layer.
            If (pos_Pik_Ver IsNot Nothing) Then 'выводим отметку трубы (отм. сооружения) в плане на пикетах

                Otm1_txt = Format(PikSoor.H2.H, FormatTXT)

                horJ = If(isCenterJust, JustL, JustR)

                ents.Add(psm_out.acadnet_CreateImage_Text(New piket(((PikSoor.x * kx) + otstup), nizShap + pos_Pik_Ver.y, Nothing, Nothing, Nothing, Nothing, "", False), _
                                    Otm1_txt, psm_commads.DEF_HTXT, Math.PI / 2, horJ, JustV, 0, "PSM_TABL_TXT_TABL_SOOR_VER", True, True))

                otm2_txt = pref_otm & Format(PikSoor.base.H2.H, FormatTXT) & suf_otm

                ents.Add(psm_out.acadnet_CreateImage_Text(New piket(((PikSoor.base.x * kx) + otstup), nizShap + pos_Pik_Ver.y, Nothing, Nothing, Nothing, Nothing, "", False), _
                                    otm2_txt, psm_commads.DEF_HTXT, Math.PI / 2, horJ, JustV, 0, "PSM_TABL_TXT_TABL_SOOR_VER", True, True))
            End If

        End If
        '----------------------------------------------------------------------------------

        If (withDnoCol) Then

            ' The row positions come from the active route's header, not from trb.MyTrassa.
            Dim shap = psm_Vars.ActiveTrassa.MyShapka
            Dim PikInvert = shap.GetStringByKey("PIK_DNO")
            ' Only text2 is guarded. If the right column throws, text2 is left empty.
            text1 = (New descrH(trb.dtColLeft.cDno, "не определен")).FH(False, "#.00")

            Try
                text2 = (New descrH(trb.dtColRight.cDno, "не определен")).FH(False, "#.00")
            Catch ex As Exception
                text2 = ""
            End Try

            ' Falls back to 0.75 when the bottom row or its H2 is missing.
            Dim Hs = 0.75

            Try
                Hs = PikInvert.H2.H / 2
            Catch ex As Exception

            End Try

            ' Always on the negative side with the original offset, ignoring leftShift and the
            ' zero set in priority mode.
            Dim otstup3 = -otstupRow
            ' Recomputed without the shift flags, so on the column rows the end tick appears only
            ' on the last segment.
            lastOut = (index = CountTrb - 1)
            acad_function_outprofil.COMM_PIKET_OUT_(nizShap, otstup3, trb, PikInvert, col, lastOut, Hs, text1, text2, otstup2, "_PSM_TABL_TXT_TRASSA", ents)

            'вывод на пикет отметки верха колодца и низа люка
            Dim PikCvr As piket = shap.GetStringByKey("PIK_CVR")

            If (PikCvr IsNot Nothing) Then

                ' If the right column access throws, text2 keeps the bottom-level text from the
                ' row above.
                text1 = trb.dtColLeft.Hzem0.H1.FH(False, "#.00")

                Try
                    text2 = trb.dtColRight.Hzem0.H1.FH(False, "#.00")
                Catch ex As Exception

                End Try

                Dim Hs3 = 0.75

                Try
                    Hs3 = PikCvr.H2.H / 2
                Catch ex As Exception

                End Try

                acad_function_outprofil.COMM_PIKET_OUT_(nizShap, otstup3, trb, PikCvr, col, lastOut, Hs3, text1, text2, otstup2, "_PSM_TABL_TXT_TRASSA", ents)

            End If

            Dim PikCDN As piket = shap.GetStringByKey("PIK_CDN")

            If (PikCDN IsNot Nothing) Then

                Try
                    ' Hs2 is reused here. If PikCDN's H2 throws, it keeps the value taken from
                    ' pos.
                    Hs2 = PikCDN.H2.H / 2
                Catch ex As Exception

                End Try

                ' Bedding is stored in millimetres. A bottom of 5.20 with Podsypka 100 gives 5.10.
                text1 = (New descrH(trb.dtColLeft.cDno - trb.Podsypka / 1000, "не определен")).FH(False, "#.00")

                Try
                    text2 = (New descrH(trb.dtColRight.cDno - trb.Podsypka / 1000, "не определен")).FH(False, "#.00")
                Catch ex As Exception
                End Try

                ' Unlike the other column rows, this one uses otstup1, so a left break moves its
                ' start label to the positive side.
                acad_function_outprofil.COMM_PIKET_OUT_(nizShap, otstup1, trb, PikCDN, col, lastOut, Hs2, text1, text2, otstup2, "_PSM_TABL_TXT_TRASSA", ents)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Draws the full profile for one route: it checks the route and header, opens the template,
    ''' draws the relief and route, scales everything, then builds the sheet frame from the scaled
    ''' length.
    ''' </summary>
    Public Sub COMM_PROFIL_SERVICE_OUT_ONE(trs As Trassa)

        ' The text height is read before any drawing, because every label made below uses
        ' DEF_HTXT.
        psm_commads.DEF_HTXT = psm_commads.Get_acad_txtH()

        If (Not trassa_Correct_sec(trs, True)) Then Exit Sub

        If (trs.MyShapka Is Nothing) Then
            psm_Msg_Box("Шапка профильной таблицы не выбрана!", , "ПС Профиль")
            Exit Sub
        End If

        Dim isLeft = trs.OutShapka = "справа"    'отрисовка шапки справа

        ' Stored globally before drawing, since the drawing routines read the current route colour
        ' from psm_Vars.
        psm_Vars.CurrPrTrsColor = trs.color

        ' If the template is missing, the current _WorkDoc is used. If opening it throws, the
        ' command shows a message and ends.
        Dim fPath = _sys_GetAppPathWork(True) + "\RESOURCES\psm_profil.dwg"

        If System.IO.File.Exists(fPath) Then
            Try
                acad_function_net.acadnet_document_add_and_activate(fPath)
                psm_commads._WorkDoc = PanelCommands.Commander.acadnet_Document_GetActive()
            Catch ex As Exception
                psm_Msg_Box("Рисунок AutoCAD для вывода профиля не открыт!", , "ПС Профиль")
                Exit Sub
            End Try
        End If

        ' Reached when no template exists and no working document was set earlier.
        If psm_commads._WorkDoc Is Nothing Then
            psm_Msg_Box("Рисунок AutoCAD для вывода профиля не открыт!", , "ПС Профиль")
            Exit Sub
        End If

        COMM_DRAW_BLK_RELEF(psm_Vars.ActiveTrassa, Nothing)

        Dim ents As List(Of acad_ImageDataPrimitive) = Nothing
        COMM_DRAW_TRASSA(ents)
        ' SendStringToExecute queues these zoom and regen commands; they run after the current
        ' command ends, not between the steps here.
        psm_commads._WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)

        COMM_SCALE_ALL_DRAWING(psm_Vars.psmSettings.OUT_SCALE, Nothing)

        ' Full route length × output scale × trs.ms.x; this product becomes the width passed to
        ' COMM_FORMATKA_MAKE.
        Dim profil_Length = trs.Get_Len_Full() * psm_Vars.psmSettings.OUT_SCALE * trs.ms.x
        psm_commads._WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)
        COMM_FORMATKA_MAKE(profil_Length, psm_Vars.psmSettings.OUT_SCALE)
        psm_commads._WorkDoc.SendStringToExecute("'_.zoom _e ", True, False, False)
        psm_commads._WorkDoc.SendStringToExecute("(command ""regen"") ", True, False, False)

    End Sub

    ''' <summary>
    ''' Opens the profile template as the working document unless the SDI variable is "1". Returns
    ''' False when opening fails or no working document exists.
    ''' </summary>
    Public Function COMM_CREATE_DOCUMENT_AND_ACTIVATE() As Boolean

        'если режим SDI = 1 то создание документа не получится.
        'чтобы не было ошибки создания документа символом при SDI=1

        If (CStr(HostMgd.ApplicationServices.Application.GetSystemVariable("SDI")) <> "1") Then

            Dim fPath = _sys_GetAppPathWork(True) + "\RESOURCES\psm_profil.dwg"

            ' A missing template, like SDI mode, leaves any earlier _WorkDoc in place, and the
            ' check below decides the result.
            If System.IO.File.Exists(fPath) Then
                Dim newDoc = acad_function_net.acadnet_document_add_and_activate(fPath)
                If (newDoc IsNot Nothing) Then
                    psm_commads._WorkDoc = newDoc
                Else
                    Return False
                End If

            End If

        End If


        ' In SDI mode this is the only check, so True means an earlier working document is reused.
        If psm_commads._WorkDoc Is Nothing Then
            psm_Msg_Box("Рисунок AutoCAD для вывода профиля не открыт!", , "ПС Профиль")
            Return False
        End If

        Return True

    End Function

End Class
