' Appends to a shared entity list the texts and lines that fill the data table under a
' directional-drilling profile of a route, together with the conditional horizon caption, the
' scale captions and the borehole drawing. Row positions come from the route's header template,
' looked up by the keys in ka, so each row is drawn only when the template defines it. A loop
' walks stations at a fixed step from the first pipe's start to the midpoint found from
' GetMaxAndMinKotlovan. At each station it labels point names, span lengths, ground, plan and pipe
' heights, and cover depths. The ground height and pipe height found at a station are kept in
' petList and pntNet so the cover-depth rows of the same pass can reuse them. Slope segments with
' bend radii, surface rows, work and material captions and the borehole drawing follow after the
' loop.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports acad_function_net
Imports Autodesk.AutoCAD.DatabaseServices
Imports psm_ac.psm_Cmd.psm_commads

Partial Public Class psm_out

    ''' <summary>
    ''' Nothing is drawn directly: every text and line is appended to ents as an image primitive,
    ''' and layer names group them by row. Positions are profile coordinates, so unscaled stations
    ''' are multiplied by trs.ms.X and heights by trs.ms.Y.
    ''' </summary>
    Public Shared Sub COMM_DRAW_PROFIL_SHAPKA_FILL_DATA_GNB(ByVal trs As obmevel.psm_knl.psm_Kernel.Trassa, ByRef ents As List(Of acad_function_net.acad_ImageDataPrimitive), ByVal WithUslGorAndMash As Boolean, ByVal dbDoc As Database)

        ' The position of a key in this array is the index used into strNUM_kw below, e.g. index 4
        ' is PIK_NIZ_VER and index 16 is PIK_RED, so reordering the array shifts every row.
        Dim ka() As String = {"GNB_NUM", "GNB_PIK", "TRS_LEN", "PIK_BLK", "PIK_NIZ_VER", "PIK_ZAL",
                              "LEN_UKL", "POK_LEN_POK",
                              "POK_BLK",
                              "PRO_WORK", "TRB_RMG", "TYP_OSN", "PIK_AXE", "PIK_AXE_ZAL", "PIK_VER", "PIK_NIZ", "PIK_RED",
                              "FUT_VER", "FUT_NIZ"}

        Dim sha As Shap = trs.MyShapka
        ' mshtb scales heights and mshtg scales stations throughout the method.
        Dim mshtb As Double = trs.ms.Y
        Dim mshtg As Double = trs.ms.X
        ' The table header sits left of the profile when OutShapka is "слева"; todp then moves the
        ' captions to negative x and right-aligns the scale captions.
        Dim todp As Boolean = trs.OutShapka = "слева"

        ' Left side: 2 units plus the template's Base.X left of zero. Right side: the same gap
        ' past RangeBlackGround.Y, whose Y field is used as an x coordinate here.
        Dim sx As Double = If(todp, -2 - sha.Range.Base.X, trs.RangeBlackGround.Y + 2 + sha.Range.Base.X)
        ' The caption sits one text height above the conditional horizon, scaled by the vertical
        ' scale.
        Dim pntH As New piket(sx, ((trs._UGor * mshtb) + DEF_HTXT), Nothing, Nothing, Nothing, Nothing, "", False)
        Dim p2 As obmevel.psm_knl.psm_Kernel.ObjPoverh = Nothing
        Dim p1 As obmevel.psm_knl.psm_Kernel.ObjPoverh = Nothing

        Dim pntUsl As Double = 0.0

        ' pntUsl becomes the midpoint of p1's ProfPos span, e.g. X 10 and Base.X 30 give 20. When
        ' nothing is found it stays 0, which makes ex below equal to -bx.
        If acad_function_outprofil.GetMaxAndMinKotlovan(trs, p1, p2) = True Then
            pntUsl = p1.ProfPos.X + (p1.ProfPos.Base.X - p1.ProfPos.X) / 2

        End If

        ' Like every number in this table, the value is formatted and its decimal point replaced
        ' by a comma.
        ents.Add(acadnet_CreateImage_Text(pntH, "Условный горизонт " + StdVal_ToString(trs._UGor * mshtb, psm_constants.F_PIK_).Replace(".", ","), DEF_HTXT, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom, 0, "_PSM_TABL", True, False))


        Dim alighMash As TextHorizontalMode = CType(IIf(todp, TextHorizontalMode.TextRight, TextHorizontalMode.TextLeft), TextHorizontalMode)
        ' Scale captions get their own x: 4.2 plus a text height left of zero, or 2 plus a text
        ' height right of the background.
        sx = CType(IIf(todp, -4.2 - DEF_HTXT, trs.RangeBlackGround.Y + 2 + DEF_HTXT), Double)


        Dim pntInfM As New piket(sx, pntH.Y + 2 * DEF_HTXT, Nothing, Nothing, Nothing, Nothing, "", False)
        ' The denominators are 100 divided by the scale factor, e.g. ms.Y = 0.5 gives "Mв 1:200".
        Dim tvm As String = "Mв 1:" & (100 / trs.ms.Y).ToString
        Dim tgm As String = "Mг 1:" & (100 / trs.ms.X).ToString
        ' This drawing style spells out the axis in words and moves both scale captions to the x
        ' of the conditional horizon caption.
        If psm_Global.psm_Vars.psmSettings.Oforml_STYLE_PERES = "По ГОСТ 21.704-2011" Then
            tvm = "M1:" & (100 / trs.ms.Y).ToString & " по вертикали"
            tgm = "M1:" & (100 / trs.ms.X).ToString & " по горизонтали"
            pntInfM.X = pntH.X
        End If
        ' The vertical-scale caption goes one text height above the horizontal one; bottom versus
        ' base alignment keeps the two lines apart.
        ents.Add(acadnet_CreateImage_Text(New piket(pntInfM.X, pntInfM.Y + DEF_HTXT, Nothing, Nothing, Nothing, Nothing, "", False), tvm, DEF_HTXT, 0, alighMash, TextVerticalMode.TextBottom, 0, "_PSM_TABL", True, False))
        ents.Add(acadnet_CreateImage_Text(pntInfM, tgm, DEF_HTXT, 0, alighMash, TextVerticalMode.TextBase, 0, "_PSM_TABL", True, False))


        'Координаты табло
        Dim bx As Double = trs.Trubs(0).AXE.X
        ' ex is the drilled length in unscaled units from the first pipe's start to pntUsl, e.g.
        ' pntUsl 250, mshtg 2 and bx 20 give 105.
        Dim ex As Double = pntUsl / mshtg - bx
        ' Station spacing in unscaled units comes from settings. The loop below reaches its exit
        ' station only when this is positive.
        Dim xstep As Double = psm_Global.psm_Vars.psmSettings.Oforml_GNB_STEP

        Dim _width As LineWeight = LineWeight.ByLayer

        ' Pipe count times WorkR. It is printed under the drilled length in row 2 and, rounded to
        ' an integer, as the pipe length in row 10.
        Dim mashT As Double = trs.Trubs.Count * trs.WorkR


        ' Top of the table is the scaled conditional horizon minus the template's height, so
        ' adding a row's Y from the template gives that row's absolute y.
        Dim tably As Double = trs._UGor * mshtb - (sha.Range.Base.Y - sha.Range.Y)


        ' There is one entry per key in ka order. An entry is Nothing when the template lacks that
        ' row, and each row block below tests for it.
        Dim strNUM_kw As New List(Of piket)
        For Each _k As String In ka
            strNUM_kw.Add(sha.GetStringByKey(_k))
        Next

        Dim _numH As Double
        Dim _len As Double
        Dim _uklonPikH As Double
        Dim _uklon As Double
        Dim _pokLenH As Double
        Dim _pokTipH As Double
        Dim _futVerH As Double
        Dim _futNizH As Double
        Dim _planH As Double

        ' GET_SH_H returns whether the row at the given index may be used and writes a height for
        ' it into its last argument; _numH, _len and _uklon later set the length of vertical
        ' ticks. The variable names do not follow the keys: _uklon comes from index 6, and
        ' _toPok_Len comes from index 7 yet guards row 5.
        Dim _toPik_Num As Boolean = GET_SH_H(strNUM_kw, 1, _numH)
        Dim _toPik_Zal As Boolean = GET_SH_H(strNUM_kw, 2, _len)
        Dim _toPik_Uklon As Boolean = GET_SH_H(strNUM_kw, 3, _uklonPikH) 'Не проверяется
        Dim _toLen_Pok As Boolean = GET_SH_H(strNUM_kw, 6, _uklon)
        Dim _toPok_Len As Boolean = GET_SH_H(strNUM_kw, 7, _pokLenH)
        Dim _toPok_Tip As Boolean = GET_SH_H(strNUM_kw, 8, _pokTipH)
        Dim _toFut_Ver As Boolean = GET_SH_H(strNUM_kw, 14, _futVerH)
        Dim _toFut_Niz As Boolean = GET_SH_H(strNUM_kw, 15, _futNizH)

        Dim _toPlan As Boolean = GET_SH_H(strNUM_kw, 16, _planH)

        Dim x_step As Double = 0
        Dim pikStep As Integer = 1 'В Табличке шаг пиетет от 1-го в пределах длины панели

        ' Each pass handles one station. With bx 0, ex 25 and xstep 10, the passes run at 0
        ' (entry), 10 and 20 (intermediate), then 30, which is clamped to 25 as the exit with a
        ' last span of 5 labelled at 22.5.
        Do While True
            ' When ex is 0 or less, the first pass is both the entry and the exit, so the loop
            ' runs once.
            Dim fstPnt As Boolean = x_step = 0
            Dim bytPnt As Boolean = x_step > 0 And x_step < ex
            Dim snd_lst_pnt As Boolean = x_step >= ex


            'Начиная с начала координат
            Dim Xgirort As Double = bx * mshtg + (x_step) * mshtg
            ' pik_x stays in unscaled units for comparison with pipe axis X values, whereas the
            ' relief and plan lookups take the scaled Xgirort.
            Dim pik_x As Double = bx + x_step 'Для поиска от начала пропуска
            Dim lenStep As Double = xstep
            ' strNum is the x of the middle of the span that ends at this station, where its
            ' length label goes.
            Dim strNum As Double = Xgirort - xstep / 2 * mshtg
            ' On the exit pass the station is pulled back to bx + ex. The span is measured from
            ' the previous station s1, so its length and midpoint reflect the shorter remainder.
            If snd_lst_pnt Then
                Dim s1 As Double = (bx) * mshtg + (x_step - xstep) * mshtg
                Xgirort = (bx + ex) * mshtg
                lenStep = (Xgirort - s1) / mshtg
                strNum = Xgirort - (Xgirort - s1) / 2
            End If

            If strNUM_kw(0) IsNot Nothing Then 'Названия точек привязки 
                Dim gnb_pik_hz As piket = strNUM_kw(0)
                Dim pntGNB As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                ' Row 0 names the stations: entry text right-aligned at the first one, running
                ' numbers 1, 2, ... at intermediate ones, and exit text left-aligned at the last.
                ' This way the end labels extend away from the span.
                If fstPnt Then
                    ents.Add(acadnet_CreateImage_Text(pntGNB, "Т. входа(A)", DEF_HTXT, 0, TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_HAR_PNT_SART", True, True))
                End If
                If bytPnt Then
                    ents.Add(acadnet_CreateImage_Text(pntGNB, pikStep.ToString, DEF_HTXT, 0, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_HAR_PNT_NUM", True, True))
                    pikStep += 1
                End If
                If snd_lst_pnt Then
                    ents.Add(acadnet_CreateImage_Text(pntGNB, "(В)Т. выхода", DEF_HTXT, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_HAR_PNT_END", True, True))
                    pikStep += 1
                End If


            End If


            ' Row 1 gets a tick of height _numH at every station and the preceding span's length,
            ' to one decimal, at the span's middle. The entry station has no span before it and so
            ' gets no label.
            If strNUM_kw(1) IsNot Nothing And _toPik_Num Then 'Точки участков 
                Dim gnb_pik_hz As piket = strNUM_kw(1)

                Dim pntGNBs As New piket(Xgirort, tably + gnb_pik_hz.Y + _numH / 2, Nothing, Nothing, Nothing, Nothing, "", False)
                Dim pntGNBe As New piket(Xgirort, tably + gnb_pik_hz.Y - _numH / 2, Nothing, Nothing, Nothing, Nothing, "", False)
                ents.Add(acadnet_CreateImage_line(pntGNBs, pntGNBe, 7, _width, "_PSM_GNB_TABL_HAR_PNT_LINE", "", Nothing))
                If bytPnt Then
                    Dim pntTxt As piket = New piket(strNum, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    ents.Add(acadnet_CreateImage_Text(pntTxt, String.Format("{0:0.0}", lenStep).Replace(".", ","), DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_HAR_PNT_TXT", True, True))
                End If
                If snd_lst_pnt Then
                    Dim pntTxt As piket = New piket(strNum, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    ents.Add(acadnet_CreateImage_Text(pntTxt, String.Format("{0:0.0}", lenStep).Replace(".", ","), DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_HAR_PNT_TXT", True, True))
                End If

            End If


            'Расстояние до заляга
            If strNUM_kw(2) IsNot Nothing And _toPik_Zal Then
                Dim gnb_pik_hz As piket = strNUM_kw(2)

                ' Row 2 ticks only the two ends of the drilled span.
                If fstPnt Or snd_lst_pnt Then

                    Dim pntGNBs As New piket(Xgirort, tably + gnb_pik_hz.Y + _len / 2, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim pntGNBe As New piket(Xgirort, tably + gnb_pik_hz.Y - _len / 2, Nothing, Nothing, Nothing, Nothing, "", False)
                    ents.Add(acadnet_CreateImage_line(pntGNBs, pntGNBe, 7, _width, "_PSM_GNB_TABL_LEN_LINE", "", Nothing))
                End If
                If snd_lst_pnt Then
                    ' At the exit, ex (two decimals) above and mashT below are centred over the
                    ' whole span and separated by a 1-unit dash on layer "0", e.g. "105,00" over
                    ' "48,00".
                    Dim xe As Double = bx * mshtg + ex / 2 * mshtg
                    Dim pntTxt As New piket(xe, tably + gnb_pik_hz.Y + DEF_HTXT / 1.5, Nothing, Nothing, Nothing, Nothing, "", False)
                    ents.Add(acadnet_CreateImage_Text(pntTxt, String.Format("{0:0.00}", ex).Replace(".", ","), DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_LEN_TXT", True, True))
                    pntTxt = New piket(xe, tably + gnb_pik_hz.Y - DEF_HTXT / 1.5, Nothing, Nothing, Nothing, Nothing, "", False)
                    ents.Add(acadnet_CreateImage_Text(pntTxt, String.Format("{0:0.00}", mashT).Replace(".", ","), DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_LEN_TXT", True, True))

                    ents.Add(acadnet_CreateImage_line(New piket(pntTxt.X - 0.5, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False),
                                                      New piket(pntTxt.X + 0.5, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False), 7, -1, "0", "", Nothing))




                End If
            End If

            ' Both values are reset to Nothing on every pass. Rows 5 and 13 print cover depths
            ' only when the ground and the pipe height were both found for this station.
            Dim petList As piket = Nothing
            Dim pntNet As piket = Nothing
            If strNUM_kw(3) IsNot Nothing Then 'Земля существует План
                Dim gnb_pik_hz As piket = strNUM_kw(3) 'Земля существует План
                ' Ground height is interpolated on the first relief line at the scaled station. A
                ' Nothing result leaves the cell empty.
                petList = trs.RelefLines(0).pGetCurrentH(Xgirort, False)
                If petList IsNot Nothing Then

                    Dim pntTxtZemExist As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    ' Heights in this and the following rows are written rotated by 90 degrees so
                    ' they fit a narrow column at each station.
                    ents.Add(acadnet_CreateImage_Text(pntTxtZemExist, String.Format("{0:0.00}", petList.H1.H).Replace(".", ","), DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_ZEM_EXIST_TXT", True, True))
                End If
            End If


            ' Row 16 prints the planned surface height from each red line under the station.
            If _toPlan Then
                Dim gnb_pik_hz As piket = strNUM_kw(16)
                If trs.redforPLN IsNot Nothing Then
                    For Each redLine As piket In trs.redforPLN
                        ' acadnet_FillCoord_piket yields the line's vertices. Each consecutive
                        ' pair becomes a temporary segment whose end heights are copied from Y, so
                        ' pGetCurrentH can interpolate the polyline's Y as a height.
                        Dim mrk_cur As arrPikets = acad_function_net.acadnet_FillCoord_piket(redLine, False)

                        For i As Integer = 0 To mrk_cur.Count - 2
                            Dim mrk1 As piket = mrk_cur(i).Copy(True)
                            If mrk_cur(i + 1) IsNot Nothing Then
                                mrk1.Add(mrk_cur(i + 1))

                                mrk1.H1 = New descrH(mrk1.Y, "не определен")
                                mrk1.Base.H1 = New descrH(mrk1.Base.Y, "не определен")

                                ' The comparisons are strict, so a station lying exactly on a
                                ' vertex is not labelled by this branch. Exit For leaves only the
                                ' segment loop of the current red line.
                                If Xgirort > mrk1.X And Xgirort < mrk1.Base.X Then
                                    Dim pointH As piket = mrk1.pGetCurrentH(Xgirort, False)
                                    If pointH IsNot Nothing Then
                                        Dim pntTxtPln As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                        ' Plan heights use colour 1 rather than the colour 7 of
                                        ' the other rows.
                                        ents.Add(acadnet_CreateImage_Text(pntTxtPln, String.Format("{0:0.00}", pointH.H1.H).Replace(".", ","), DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 1, "_PSM_GNB_TABL_ZEM_PLAN_TXT", True, True))
                                        Exit For
                                    End If
                                End If
                            End If

                            ' This is reached on the last segment unless Exit For fired earlier.
                            ' It writes the last vertex's Y at that vertex's own x, whatever the
                            ' station, on every pass that gets here.
                            If i = mrk_cur.Count - 2 Then 'Или все, или как на линиях

                                Dim pntTxtPln As New piket(mrk_cur(mrk_cur.Count - 1).X, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                                ents.Add(acadnet_CreateImage_Text(pntTxtPln, String.Format("{0:0.00}", mrk_cur(mrk_cur.Count - 1).Y).Replace(".", ","), DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 1, "_PSM_GNB_TABL_ZEM_PLAN_TXT", True, True))
                            End If
                        Next
                    Next
                End If
            End If

            ' Half of gnbGlobalDia (printed in mm in the work caption) divided by 1000, e.g. 500
            ' gives 0.25. It is added to or subtracted from the axis height to give the pipe's top
            ' and bottom.
            Dim piketH As Double = trs.gnbGlobalDia / 2000
            ' delta spreads the two rotated labels of one cell to either side of the station.
            Dim delta As Double = DEF_HTXT * 0.7

            'Дальше точка на машинном изображении по нитке сети
            If strNUM_kw(4) IsNot Nothing Then 'Пикет проектной отметки сети низа ПВХ труб
                Dim gnb_pik_hz As piket = strNUM_kw(4) 'Пикет проектной отметки сети низа ПВХ труб
                ' Only the first pipe whose axis covers pik_x is used; if interpolation on it
                ' fails, the search stops and pntNet stays Nothing. The left label is the bottom
                ' and the bracketed right label the top, e.g. axis 98,50 with piketH 0,25 gives
                ' 98,25 and (98,75).
                For Each com As Communic In trs.Trubs
                    If pik_x >= com.AXE.X And pik_x <= com.AXE.Base.X Then
                        pntNet = com.AXE.pGetCurrentH(pik_x, False)
                        If pntNet Is Nothing Then Exit For
                        Dim pntTxtPlanNet As New piket(Xgirort - delta, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim strh As String = String.Format("{0:0.00}", pntNet.H1.H - piketH).Replace(".", ",")
                        ents.Add(acadnet_CreateImage_Text(pntTxtPlanNet, strh, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_PIKET_NIZ_TXT", True, True))

                        Dim pntTxtPlanNetH As New piket(Xgirort + delta, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim strHH As String = "(" + String.Format("{0:0.00}", pntNet.H1.H + piketH).Replace(".", ",") + ")"
                        ents.Add(acadnet_CreateImage_Text(pntTxtPlanNetH, strHH, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_PIKET_VERT_TXT", True, True))

                        Exit For
                    End If
                Next
            End If

            ' Rows 14, 15 and 12 repeat the same pipe lookup, each overwriting pntNet with the
            ' same result, so the cover rows still get a pipe height when row 4 is absent.
            If strNUM_kw(14) IsNot Nothing Then 'Пикет проектной отметки сети верха ПВХ труб
                Dim gnb_pik_hz As piket = strNUM_kw(14)
                For Each com As Communic In trs.Trubs
                    If pik_x >= com.AXE.X And pik_x <= com.AXE.Base.X Then
                        pntNet = com.AXE.pGetCurrentH(pik_x, False)
                        If pntNet Is Nothing Then Exit For
                        Dim pntTxtPlanVerh As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim strh As String = String.Format("{0:0.00}", pntNet.H1.H + piketH).Replace(".", ",")
                        ents.Add(acadnet_CreateImage_Text(pntTxtPlanVerh, strh, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_PIKET_VER_TXT", True, True))

                        Exit For
                    End If
                Next
            End If


            If strNUM_kw(15) IsNot Nothing Then 'Пикет проектной отметки сети низа ПВХ труб
                Dim gnb_pik_hz As piket = strNUM_kw(15) 'Пикет проектной отметки сети
                For Each com As Communic In trs.Trubs
                    If pik_x >= com.AXE.X And pik_x <= com.AXE.Base.X Then
                        pntNet = com.AXE.pGetCurrentH(pik_x, False)
                        If pntNet Is Nothing Then Exit For
                        Dim pntTxtPlanNet As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim strh As String = String.Format("{0:0.00}", pntNet.H1.H - piketH).Replace(".", ",")
                        ents.Add(acadnet_CreateImage_Text(pntTxtPlanNet, strh, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_PIKET_NIZ_TXT", True, True))

                        Exit For
                    End If
                Next
            End If

            ' Row 12 prints the axis height itself, with no diameter offset.
            If strNUM_kw(12) IsNot Nothing Then 'Пикет проектной отметки сети оси сети
                Dim gnb_pik_hz As piket = strNUM_kw(12)
                For Each com As Communic In trs.Trubs
                    If pik_x >= com.AXE.X And pik_x <= com.AXE.Base.X Then
                        pntNet = com.AXE.pGetCurrentH(pik_x, False)
                        If pntNet Is Nothing Then Exit For
                        Dim pntTxtPlanVerh As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim strh As String = String.Format("{0:0.00}", pntNet.H1.H).Replace(".", ",")
                        ents.Add(acadnet_CreateImage_Text(pntTxtPlanVerh, strh, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_PIKET_AXIS_TXT", True, True))

                        Exit For
                    End If
                Next
            End If



            ' Row 5 shows the cover depth from ground to pipe bottom, and in brackets to pipe top,
            ' e.g. ground 100,00, axis 98,50 and piketH 0,25 give 1,75 and (1,25).
            If strNUM_kw(5) IsNot Nothing And _toPok_Len Then
                Dim gnb_pik_hz As piket = strNUM_kw(5)
                If petList IsNot Nothing And pntNet IsNot Nothing Then
                    Dim pntTxtPlanVerh As New piket(Xgirort - delta, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim strh As String = String.Format("{0:0.00}", petList.H1.H - pntNet.H1.H + piketH).Replace(".", ",")
                    ents.Add(acadnet_CreateImage_Text(pntTxtPlanVerh, strh, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_ZAL_NIZ_TXT", True, True))


                    Dim pntTxtPlanVerhH As New piket(Xgirort + delta, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim strHH As String = "(" + String.Format("{0:0.00}", petList.H1.H - pntNet.H1.H - piketH).Replace(".", ",") + ")"
                    ents.Add(acadnet_CreateImage_Text(pntTxtPlanVerhH, strHH, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_ZAL_VERH_TXT", True, True))

                End If
            End If

            ' Row 13 shows the depth from ground to the axis; the same numbers give 1,50.
            If strNUM_kw(13) IsNot Nothing Then
                Dim gnb_pik_hz As piket = strNUM_kw(13)
                If petList IsNot Nothing And pntNet IsNot Nothing Then
                    Dim pntTxtPlanVerh As New piket(Xgirort, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False)
                    Dim strh As String = String.Format("{0:0.00}", petList.H1.H - pntNet.H1.H).Replace(".", ",")
                    ents.Add(acadnet_CreateImage_Text(pntTxtPlanVerh, strh, DEF_HTXT, Math.PI / 2, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_ZAL_AXIS_TXT", True, True))

                End If
            End If
            ' Stop after drawing the exit station; otherwise advance by one step.
            If snd_lst_pnt Then
                Exit Do
            End If
            x_step += xstep
        Loop


        ' Row 6 groups consecutive pipes of equal slope into one segment. For each group it draws
        ' a tick at the group's end, a diagonal across the row in the slope's direction, the slope
        ' in percent and the group's length.
        If strNUM_kw(6) IsNot Nothing And _toLen_Pok Then
            Dim gnb_pik_hz As piket = strNUM_kw(6)
            Dim _top As Double = trs.Trubs(0).AXE.X
            ents.Add(acadnet_CreateImage_line(New piket(_top * mshtg, tably + gnb_pik_hz.Y - _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False),
                                              New piket(_top * mshtg, tably + gnb_pik_hz.Y + _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False), 7, -1, "0", "", Nothing))
            ' With fewer than two pipes this loop does not run, and only the start tick is drawn.
            For i As Integer = 0 To trs.Trubs.Count - 2
                Dim comA As Communic = trs.Trubs(i)
                Dim comB As Communic = trs.Trubs(i + 1)
                Dim bpt As Double = comA.AXE.X
                Dim uklonA As Double = comA.func_Uklon()
                Dim uklonB As Double = comB.func_Uklon()
                Dim last_pnt As Boolean = i = trs.Trubs.Count - 2
                ' Slopes are compared after rounding to 5 decimals, so tiny differences do not
                ' split a group. The last pair always closes the open group and extends it to
                ' comB's end.
                If Math.Round(uklonA, 5) <> Math.Round(uklonB, 5) Or last_pnt Then
                    Dim r_gnb As Integer = -1
                    ' A radius is fitted through control points i, i+1 and i+2 and written back
                    ' into ControlSPnt(i).R_GNB, which changes the route object. Any exception,
                    ' including a missing control point, leaves r_gnb at -1, and the radius is
                    ' then omitted from the label.
                    Try
                        Dim pntOne As New piket(trs.ControlSPnt(i).X, trs.ControlSPnt(i).Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim pntTwo As New piket(trs.ControlSPnt(i + 1).X, trs.ControlSPnt(i + 1).Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        Dim pntTri As New piket(trs.ControlSPnt(i + 2).X, trs.ControlSPnt(i + 2).Y, Nothing, Nothing, Nothing, Nothing, "", False)
                        r_gnb = psm_User.functions.Calc_R_by_2Chords(pntOne, pntTwo, pntTri)
                        If r_gnb <> -1 Then
                            trs.ControlSPnt(i).R_GNB = r_gnb
                        End If
                    Catch exCalc As Exception

                    End Try
                    Dim ept As Double = comA.AXE.Base.X
                    If last_pnt Then
                        ept = comB.AXE.Base.X
                    End If
                    ents.Add(acadnet_CreateImage_line(New piket(ept * mshtg, tably + gnb_pik_hz.Y - _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False),
                                                      New piket(ept * mshtg, tably + gnb_pik_hz.Y + _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False), 7, -1, "0", "", Nothing))

                    ' bx is moved to each group's end below, so strLen is the length of the
                    ' current group, not the distance from the entry point.
                    Dim strLen As String = String.Format("{0:0.0}", ept - bx).Replace(".", ",")
                    Dim isShow As Boolean = True
                    ' A falling slope puts its label at the group's right end and its length at
                    ' the left, with the diagonal running from top-left to bottom-right. For
                    ' example, uklonA -0.12 with radius 300 gives "12%(R300м)".
                    If uklonA < 0 Then    'Если отрицательный уклон
                        If isShow Then
                            Dim uklon_r As String = "(R" & r_gnb.ToString & "м)"
                            If r_gnb = -1 Then uklon_r = ""
                            Dim strUK As String = String.Format("{0:0}", Math.Abs(uklonA * 100)) & "%"
                            Dim pntUklon_r As New piket(ept * mshtg - 0.2, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                            ents.Add(acadnet_CreateImage_Text(pntUklon_r, strUK & uklon_r, DEF_HTXT, 0, TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_UKLON_AND_RADIUS", True, True))


                        ElseIf r_gnb <> -1 Then
                            Dim uklon_r As String = "R" & r_gnb & "м"
                            Dim pntUklon_r As New piket(ept * mshtg - 0.2, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                            ents.Add(acadnet_CreateImage_Text(pntUklon_r, uklon_r, DEF_HTXT, 0, TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_RADIUS", True, True))
                        Else
                            Dim strUK As String = String.Format("{0:0}", Math.Abs(uklonA * 100)) & "%"
                            Dim pntUKL2 As New piket(ept * mshtg - 0.2, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                            ents.Add(acadnet_CreateImage_Text(pntUKL2, strUK, DEF_HTXT, 0, TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_UKLON", True, True))
                        End If
                        Dim pntTxt As New piket(bx * mshtg + 0.2, tably + gnb_pik_hz.Y - _uklon / 2 + DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                        ents.Add(acadnet_CreateImage_Text(pntTxt, strLen, DEF_HTXT, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_LEN", True, True))
                        ents.Add(acadnet_CreateImage_line(New piket(bx * mshtg, tably + gnb_pik_hz.Y + _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False),
                                                          New piket(ept * mshtg, tably + gnb_pik_hz.Y - _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False), 7, -1, "0", "", Nothing))
                    ElseIf uklonA > 0 Then
                        If isShow Then
                            Dim uklon_r As String = "(R" & r_gnb.ToString & "м)"
                            If r_gnb = -1 Then uklon_r = ""
                            Dim strUK As String = String.Format("{0:0}", Math.Abs(uklonA * 100)) & "%"
                            Dim pntUklon_r As New piket(bx * mshtg + 0.2, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                            ents.Add(acadnet_CreateImage_Text(pntUklon_r, strUK & uklon_r, DEF_HTXT, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_UKLON_AND_RADIUS", True, True))

                        ElseIf r_gnb <> -1 Then
                            Dim uklon_r As String = "R" & r_gnb & "м"
                            Dim pntUklon_r As New piket(comA.AXE.X * mshtg + 0.2, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                            ents.Add(acadnet_CreateImage_Text(pntUklon_r, uklon_r, DEF_HTXT, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_RADIUS", True, True))

                        Else
                            Dim strUK As String = String.Format("{0:0}", Math.Abs(uklonA * 100)) & "%"
                            Dim pntUKL2 As New piket(bx * mshtg + 0.2, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                            ents.Add(acadnet_CreateImage_Text(pntUKL2, strUK, DEF_HTXT, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_UKLON", True, True))
                        End If
                        Dim pntTxt As New piket(ept * mshtg - 0.2, tably + gnb_pik_hz.Y - _uklon / 2 + DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                        ents.Add(acadnet_CreateImage_Text(pntTxt, strLen, DEF_HTXT, 0, TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_LEN", True, True))
                        ents.Add(acadnet_CreateImage_line(New piket(bx * mshtg, tably + gnb_pik_hz.Y - _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False),
                                                          New piket(ept * mshtg, tably + gnb_pik_hz.Y + _uklon / 2, Nothing, Nothing, Nothing, Nothing, "", False), 7, -1, "0", "", Nothing))
                    Else

                        ' A zero slope gets "0%" and the length centred in the group, with a
                        ' horizontal line at mid-row.
                        Dim pntUKL2 As New piket((bx + (ept - bx) / 2) * mshtg, tably + gnb_pik_hz.Y + _uklon / 2 - DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                        ents.Add(acadnet_CreateImage_Text(pntUKL2, "0%", DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_UKLON", True, True))
                        Dim pntTxt As New piket((bx + (ept - bx) / 2) * mshtg, tably + gnb_pik_hz.Y - _uklon / 2 + DEF_HTXT * 1.2, Nothing, Nothing, Nothing, Nothing, "", False)
                        ents.Add(acadnet_CreateImage_Text(pntTxt, strLen, DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_LEN", True, True))
                        ents.Add(acadnet_CreateImage_line(New piket(bx * mshtg, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False),
                                                          New piket(ept * mshtg, tably + gnb_pik_hz.Y, Nothing, Nothing, Nothing, Nothing, "", False), 7, -1, "0", "", Nothing))


                    End If
                    ' The next group starts where comA ends.
                    bx = comA.AXE.Base.X
                End If
            Next

        End If
        'Покрытие по длине
        If strNUM_kw(7) IsNot Nothing Then 'Покрытие по длине
            ' Row 7 is drawn entirely by COMM_DRAW_POVERH_TYPE, which receives the row key rather
            ' than an index.
            acad_function_outprofil.COMM_DRAW_POVERH_TYPE(trs, ents, "POK_LEN_POK", True)
        End If
        If strNUM_kw(8) IsNot Nothing And _toPok_Tip Then 'Покрытие поперечного сечения
            ' Row 8 passes the row's absolute y multiplied by the vertical scale.
            acad_function_outprofil.COMM_DRAW_POV_NAMES((tably + strNUM_kw(8).Y) * mshtb, trs, dbDoc, ents)
        End If

        'трасса
        Dim phorBegin As Double = trs.Trubs(0).AXE.X * mshtg
        ' Caption rows 9 to 11 are centred between the first pipe's scaled start and pntUsl.
        Dim phorEnd As Double = pntUsl
        Dim pphorCenter As Double = phorBegin + (phorEnd - phorBegin) / 2

        If strNUM_kw(9) IsNot Nothing Then
            Dim pntKw As piket = strNUM_kw(9)
            ' %%c is the AutoCAD text control code for the diameter sign.
            Dim strTXW As String = "Направленное бурение скважин %%c " & CType(trs.gnbGlobalDia, String) & " мм  установкой ГНБ тяговым усилием {??} кН с последующей протяжкой труб"
            Dim pntPikTxt As New piket(pphorCenter, tably + pntKw.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            ents.Add(acadnet_CreateImage_Text(pntPikTxt, strTXW, DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_WORK", True, True))
        End If

        If strNUM_kw(10) IsNot Nothing Then
            Dim pntKw As piket = strNUM_kw(10)
            ' Assigning the Double to an Integer rounds to the nearest integer, with ties going to
            ' even, e.g. 48.6 becomes 49. With two pipes the text then reads "2x49=98".
            Dim len_out As Integer = mashT
            Dim strMetr As String = len_out.ToString
            If trs.gnbtCount > 1 Then
                strMetr = trs.gnbtCount.ToString & "x" & strMetr & "=" & (len_out * trs.gnbtCount).ToString
            End If
            Dim fut_dop As String = ""
            ' The casing clause is added only for a positive casing diameter, and "для футляра" is
            ' stripped from the material name.
            If trs.GNB_DFut > 0 Then
                fut_dop = "в футляре %%C" & trs.GNB_DFut & "x" & trs.gnbStenkaFutl & " " & trs.gnbFutMater.Replace("для футляра", "")
            End If
            Dim mtrt As String = trs.gnbTrbMater & " %%c" & trs.gnbOneTrbDia & "x" & trs.gnbStenkaTrb & " " & trs.gnbtCount & " шт., длина " & strMetr & " м " & fut_dop

            Dim pntPikTxt As New piket(pphorCenter, tably + pntKw.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            ents.Add(acadnet_CreateImage_Text(pntPikTxt, mtrt, DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_MATER", True, True))
        End If
        If strNUM_kw(11) IsNot Nothing Then
            Dim pntKw As piket = strNUM_kw(11)
            Dim pntPikTxt As New piket(pphorCenter, tably + pntKw.Y, Nothing, Nothing, Nothing, Nothing, "", False)
            ' Row 11 always prints the same fixed base type.
            ents.Add(acadnet_CreateImage_Text(pntPikTxt, "естественное", DEF_HTXT, 0, TextHorizontalMode.TextMid, TextVerticalMode.TextVerticalMid, 7, "_PSM_GNB_TABL_NETWORK_OSVNOVANIE", True, True))
        End If

        Try
            ' Equal horizontal and vertical scales select COMM_GEO_DRAW_COMM_HOLE_GNB; otherwise
            ' COMM_GEO_DRAW_COMM_HOLE is used. An exception from either is swallowed, so the
            ' entities already added to ents remain.
            If trs.ms.X = trs.ms.Y Then

                Call COMM_GEO_DRAW_COMM_HOLE_GNB(trs, psm_Global.psm_Vars.psmSettings.DistVertical, ents, dbDoc)
            Else
                Call COMM_GEO_DRAW_COMM_HOLE(trs, psm_Global.psm_Vars.psmSettings.DistVertical, ents, dbDoc)

            End If
        Catch exDraw As Exception
        End Try
    End Sub

End Class
