' Builds the context menu for a well element shown in the picture box. Each call disposes the
' previous strip, creates a new ContextMenuStrip and fills it through mnu_Fill_items from parallel
' arrays of captions, integer type codes and semicolon-separated parameter strings. Most groups
' are fixed lists written inline. The neck-type group comes from Get_Grupe_Cols, and the material
' groups come from the catalog returned by ObjAcCmd.Get_Data_Catalog_contlist. Top-level items are
' added to the strip in display order, and the finished strip is attached to pBox at the end.
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_Global


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds ColodecMenu from scratch on every call. The TypeComm parameter only selects the
    ''' wells returned by Get_Grupe_Cols. The gas-cover section and the material catalog read
    ''' psm_Vars.ActiveTrassa.TypeComm instead.
    ''' </summary>
    Private Sub InitMenuElementsColodec(ByVal TypeComm As String)
        ' Disposing the old strip before dropping the reference releases it and the items it
        ' holds, since a new strip replaces it on every call.
        If ColodecMenu IsNot Nothing Then ColodecMenu.Dispose()
        ColodecMenu = Nothing
        Dim Colodec = Get_ActiveColodec()
        ' Execution continues after the message and the menu is still built. The only later use of
        ' Colodec, the K7 check state passed to mnu_Fill_items, checks it for Nothing.
        If Colodec Is Nothing Then
            MessageBox.Show("Нет элемента")
        End If

        ' ColodecMenu was set to Nothing just above, so this block runs on every call.
        If ColodecMenu Is Nothing Then
            ColodecMenu = New ContextMenuStrip
            ColodecMenu.RightToLeft = Windows.Forms.RightToLeft.No

            ' Top-level items take their captions from the NameMenu_ values and their icons by
            ' index from Im_Mnu_Profil, so every index used in this method must exist in that
            ' image list. Several items are created here but only added to the strip further down,
            ' which fixes their display order.
            Dim mnu_Colodec_Luk As New ToolStripMenuItem(NameMenu_Luk_resht, Im_Mnu_Profil.Images(3))
            Dim mnu_Colodec_Cover_GAZ As New ToolStripMenuItem(NameMenu_Cover_GAZ, Im_Mnu_Profil.Images(10))
            Dim mnu_Colodec_Plit_Opor As New ToolStripMenuItem(NameMenu_Plit_Opor, Im_Mnu_Profil.Images(8))
            Dim mnu_Colodec_Kolco_Gor As New ToolStripMenuItem(NameMenu_Kolco_Gor, Im_Mnu_Profil.Images(5))
            Dim mnu_Colodec_Cover_COL As New ToolStripMenuItem(NameMenu_Cover_COL, Im_Mnu_Profil.Images(7))
            Dim mnu_colodec_typ_15t As New ToolStripMenuItem(NameMenu_Colod_Typ, Im_Mnu_Profil.Images(9))
            Dim mnu_colodec_kolich As New ToolStripMenuItem(NameMenu_Colod_Kol, Im_Mnu_Profil.Images(6))
            Dim mnu_Plita_Less As New ToolStripMenuItem(NameMenu_Plit_Lest, Im_Mnu_Profil.Images(20))
            Dim mnu_colodec_dno As New ToolStripMenuItem(NameMenu_Colod_Dno, Im_Mnu_Profil.Images(4))
            Dim mnu_Colodec_PES As New ToolStripMenuItem(NameMenu_Colod_PES, Im_Mnu_Profil.Images(28))

            Dim mnu_Colodec_Lot As New ToolStripMenuItem(NameMenu_Colod_Lot, Im_Mnu_Profil.Images(24))

            Dim mnu_Colodec_Creator As New ToolStripMenuItem(NameMenu_CreatorCl, Im_Mnu_Profil.Images(19))
            Dim mnu_Solutoin_Typ As New ToolStripMenuItem(NameMenu_Solut_Typ, Im_Mnu_Profil.Images(9))

            Dim mnu_Colodec_Rot As New ToolStripMenuItem(NameMenu_Colod_Rot, Im_Mnu_Profil.Images(11))
            Dim mnu_Colodec_CopyModify As New ToolStripMenuItem(NameMenu_Colod_CPY, Im_Mnu_Profil.Images(36))
            Dim mnu_Colodec_CopyInsert As New ToolStripMenuItem(NameMenu_Colod_INS, Im_Mnu_Profil.Images(35))
            Dim ColodecSettings As New ToolStripMenuItem(NameMenu_Colod_CLR, Im_Mnu_Profil.Images(23))

            ColodecMenu.Items.Add(mnu_Colodec_Luk)

            'ЗАПОЛНЕНИЕ ГОРЛОВИН
            Dim mnu_Plita_Hard As New ToolStripMenuItem("Тяжелые", Im_Mnu_Profil.Images(15))
            Dim mnu_Plita_Greeb As New ToolStripMenuItem("Чугунные", Im_Mnu_Profil.Images(15))
            Dim mnu_Plita_Sam As New ToolStripMenuItem("Самонивелирующиеся", Im_Mnu_Profil.Images(15))
            Dim mnu_Plita_Betn As New ToolStripMenuItem("Железобетонные", Im_Mnu_Profil.Images(18))


            ' The three arrays given to each mnu_Fill_items call are parallel: entry k of the
            ' names, type codes and parameter strings describes one item, so they must keep the
            ' same length and order. Parameter strings are numbers separated by semicolons, with a
            ' dot as decimal point, such as "80.5;10.6".
            Dim Arr_gorlo_name() As String = {"ЛЧ-ВТМ(ОУЭ-600)",
                                              "ЛЧ-ГТС(т)",
                                              "ТС0298-250"}
            Dim Arr_gorlo_type() As Integer = {15, 15, 16}
            Dim Arr_gorlo_prop() As String = {"80.5;10.6",
                                              "80;10",
                                              "113.4;20"}

            ' Each neck-plate subgroup passes mnu_Colodec_Luk as the fourth argument, so all four
            ' groups share that receiving item. The trailing True is passed by every call in this
            ' method.
            mnu_Fill_items(mnu_Plita_Hard, Arr_gorlo_name, Arr_gorlo_type, mnu_Colodec_Luk, Arr_gorlo_prop, True)

            Arr_gorlo_name = {"ЛЧ(л)", "ЛЧ", "ЛЧ-ГТС(л)", "ЛЧ-зам", "Л-А15-8-55Х55-01", "ОБЛ-1"}
            Arr_gorlo_type = {15, 15, 15, 15, 17, 16}
            Arr_gorlo_prop = {"80;15", "80;15", "80;15", "80;12", "71;10.5", "75;13"}
            mnu_Fill_items(mnu_Plita_Greeb, Arr_gorlo_name, Arr_gorlo_type, mnu_Colodec_Luk, Arr_gorlo_prop, True)

            Arr_gorlo_name = {"ЛЧ-ВТМ-16 (ОУЭ-600-СМ/160)", "ЛЧ-ВТМ-20 (ОУЭ-600-СМ/200)"}
            Arr_gorlo_type = {15, 15}
            Arr_gorlo_prop = {"81;16", "81.5;20"}
            mnu_Fill_items(mnu_Plita_Sam, Arr_gorlo_name, Arr_gorlo_type, mnu_Colodec_Luk, Arr_gorlo_prop, True)

            Arr_gorlo_name = {"Л1-2 средний", "ЛБ-1 тяжелый"}
            Arr_gorlo_type = {18, 18}
            Arr_gorlo_prop = {"83;14", "83;14"}
            mnu_Fill_items(mnu_Plita_Betn, Arr_gorlo_name, Arr_gorlo_type, mnu_Colodec_Luk, Arr_gorlo_prop, True)


            ' The gas cover group is added only when the active route's TypeComm equals
            ' "Газопровод". Otherwise mnu_Colodec_Cover_GAZ is never filled or added.
            If psm_Vars.ActiveTrassa.TypeComm = "Газопровод" Then
                ColodecMenu.Items.Add(mnu_Colodec_Cover_GAZ)
                Dim Arr_poz_gaz() As String = {"Большой (325 мм)", "Средний (273 мм)", "Малый (159 мм)"}
                Dim ArrType_gaz() As Integer = {10, 10, 10}
                Dim ArrParam_gaz() As String = {"39;25", "39;25", "39;25"}
                mnu_Fill_items(mnu_Colodec_Cover_GAZ, Arr_poz_gaz, ArrType_gaz, Nothing, ArrParam_gaz, True)
            End If


            ColodecMenu.Items.Add(mnu_Colodec_Plit_Opor)
            ' The caption "ОП-1д" appears twice, and the two entries differ only in their
            ' parameter strings, "160;16" and "160;25".
            Dim ArrPos_Plita_L() As String = {"К-1а", "ОП-1д", "ОП-1д", "МОП-1", "УОП-6"}
            Dim ArrType_Plita_L() As Integer = {0, 2, 2, 2, 0}
            Dim ArrParam_Plita_L() As String = {"100;18", "160;16", "160;25", "110;16", "160;33"}
            mnu_Fill_items(mnu_Colodec_Plit_Opor, ArrPos_Plita_L, ArrType_Plita_L, Nothing, ArrParam_Plita_L, True)

            ColodecMenu.Items.Add(New ToolStripSeparator)

            Dim mnu_4K_Kolc_7 As New ToolStripMenuItem("К-7", Im_Mnu_Profil.Images(14))
            Dim mnu_4K_Kolc_8 As New ToolStripMenuItem("К-8", Im_Mnu_Profil.Images(14))
            Dim mnu_4K_Kolc_0_6 As New ToolStripMenuItem("К0-6", Im_Mnu_Profil.Images(12))
            mnu_4K_Kolc_0_6.Tag = "58;7;13"

            ' The vbCr entry sits at the same index in the caption and parameter arrays and
            ' carries type -1, which keeps all three arrays aligned at eight entries.
            Dim Arr_Hcol_7() As String = {"10", "9", "6", "5", vbCr, "3", "1,5", "1"}
            Dim ArrType_7() As Integer = {14, 14, 14, 14, -1, 12, 12, 12}
            Dim ArrParam_7() As String = {"70;100", "70;90", "70;60", "70;50", vbCr, "70;30", "70;15", "70;10"}
            ' К-7 and К-8 both pass mnu_Colodec_Kolco_Gor as the receiving item, so their height
            ' lists end up in the same group.
            mnu_Fill_items(mnu_4K_Kolc_7, Arr_Hcol_7, ArrType_7, mnu_Colodec_Kolco_Gor, ArrParam_7, True)

            Arr_Hcol_7 = {"10", "5", "2,5"}
            ArrType_7 = {14, 14, 14}
            ArrParam_7 = {"80;100", "80;50", "80;25"}
            mnu_Fill_items(mnu_4K_Kolc_8, Arr_Hcol_7, ArrType_7, mnu_Colodec_Kolco_Gor, ArrParam_7, True)


            ' Optional arguments are skipped by position here: there is no receiving item, and the
            ' trailing Boolean array gives this single entry its check state. AndAlso
            ' short-circuits, so a missing element yields False instead of reading AutoPodborka_K7
            ' from Nothing.
            mnu_Fill_items(mnu_Colodec_Kolco_Gor, {NameMenu_Make_Gorlo_K7}, {-1}, , {"0"}, True, , {Colodec IsNot Nothing AndAlso Colodec.AutoPodborka_K7})

            ColodecMenu.Items.Add(mnu_Colodec_Kolco_Gor)
            ColodecMenu.Items.Add(New ToolStripSeparator)

            Dim mnu_Cover_Central As New ToolStripMenuItem("По центру", Im_Mnu_Profil.Images(0))
            Dim mnu_Cover_HalfCol As New ToolStripMenuItem(NameMenu_Sdvig_kry, Im_Mnu_Profil.Images(1))
            Dim mnu_Cover_matrix As New ToolStripMenuItem("Квадрат", Im_Mnu_Profil.Images(2))
            Dim mnu_Cover_rect_resh As New ToolStripMenuItem(NameMenu_rect_resh, Im_Mnu_Profil.Images(22))

            ' Covers are split by placement, and all of them go to mnu_Colodec_Cover_COL.
            ' mnu_Cover_HalfCol receives two calls, one for the plain types and one for the ч
            ' types, both with type 1. The centred ц types use 0, the square one uses 2 and the
            ' rectangular grate uses 22.
            Dim Arr_tipcol() As String = {"ПК-1О", "ПК-12", "ПК-15", "ПК-20", vbCr}
            Dim ArrType() As Integer = {1, 1, 1, 1, 1}
            Dim ArrParam_cov() As String = {"120;12", "145;14", "170;14", "230;16", vbCr}
            mnu_Fill_items(mnu_Cover_HalfCol, Arr_tipcol, ArrType, mnu_Colodec_Cover_COL, ArrParam_cov, True)

            Arr_tipcol = {"ПК-1Оч", "ПК-15ч", "ПК-20ч"}
            ArrType = {1, 1, 1}
            ArrParam_cov = {"120;15", "145;15", "230;15"}
            mnu_Fill_items(mnu_Cover_HalfCol, Arr_tipcol, ArrType, mnu_Colodec_Cover_COL, ArrParam_cov, True)

            Arr_tipcol = {"ПК-1Оц", "ПК-15ц", "ПК-20ц"}
            ArrType = {0, 0, 0}
            ArrParam_cov = {"120;15", "145;15", "230;15"}
            mnu_Fill_items(mnu_Cover_Central, Arr_tipcol, ArrType, mnu_Colodec_Cover_COL, ArrParam_cov, True)

            mnu_Fill_items(mnu_Cover_matrix, {"ПК-1Окв"}, {2}, mnu_Colodec_Cover_COL, {"120;16"}, True)

            mnu_Fill_items(mnu_Cover_rect_resh, {"ПВК-8"}, {22}, mnu_Colodec_Cover_COL, {"100;17"}, True)

            ColodecMenu.Items.Add(mnu_Colodec_Cover_COL)

            ' These rings all go to mnu_colodec_kolich. The first number of each pair follows the
            ' size in the caption: К-10 gives 100 and К-20 gives 200. The second number is near
            ' ten times the height caption; for example, the caption "9" pairs with 89 under К-10
            ' and with 90 under КЦД-10.
            Dim mnu_4K_Kolc_10 As New ToolStripMenuItem("К-10", Im_Mnu_Profil.Images(14))
            Dim mnu_4K_Kolc_12 As New ToolStripMenuItem("К-12", Im_Mnu_Profil.Images(14))
            Dim mnu_4K_Kolc_15 As New ToolStripMenuItem("К-15", Im_Mnu_Profil.Images(14))
            Dim mnu_4K_Kolc_20 As New ToolStripMenuItem("К-20", Im_Mnu_Profil.Images(14))

            Dim mnu_1G_Kolc_8 As New ToolStripMenuItem("КЦД-8", Im_Mnu_Profil.Images(14))
            Dim mnu_1G_Kolc_10 As New ToolStripMenuItem("КЦД-10", Im_Mnu_Profil.Images(14))
            Dim mnu_1G_Kolc_12 As New ToolStripMenuItem("КЦД-12", Im_Mnu_Profil.Images(14))
            Dim mnu_1G_Kolc_15 As New ToolStripMenuItem("КЦД-15", Im_Mnu_Profil.Images(14))
            Dim mnu_1G_Kolc_20 As New ToolStripMenuItem("КЦД-20", Im_Mnu_Profil.Images(14))

            Dim Arr_Hcol_10() As String = {"10", "9", "6", "5", "3"}
            Dim ArrType_10() As Integer = {14, 14, 14, 14, 14}
            Dim ArrParam_10() As String = {"100;99", "100;89", "100;59", "100;49", "100;29"}
            mnu_Fill_items(mnu_4K_Kolc_10, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10"}
            ArrType_10 = {14}
            ArrParam_10 = {"120;100"}
            mnu_Fill_items(mnu_4K_Kolc_12, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10", "9", "6", "5", "3"}
            ArrType_10 = {14, 14, 14, 14, 14}
            ArrParam_10 = {"150;99", "150;89", "150;59", "150;49", "150;29"}
            mnu_Fill_items(mnu_4K_Kolc_15, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            ' The last К-20 entry is the vbCr placeholder, and it takes type 0 rather than 14.
            Arr_Hcol_10 = {"10", "9", "6", "5", vbCr}
            ArrType_10 = {14, 14, 14, 14, 0}
            ArrParam_10 = {"200;99", "200;89", "200;59", "200;49", vbCr}
            mnu_Fill_items(mnu_4K_Kolc_20, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10"}
            ArrType_10 = {14}
            ArrParam_10 = {"80;100"}
            mnu_Fill_items(mnu_1G_Kolc_8, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10", "9", "6"}
            ArrType_10 = {14, 14, 14}
            ArrParam_10 = {"100;100", "100;90", "100;60"}
            mnu_Fill_items(mnu_1G_Kolc_10, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10"}
            ArrType_10 = {14}
            ArrParam_10 = {"120;100"}
            mnu_Fill_items(mnu_1G_Kolc_12, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10", "9"}
            ArrType_10 = {14, 14}
            ArrParam_10 = {"150;100", "150;90"}
            mnu_Fill_items(mnu_1G_Kolc_15, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            Arr_Hcol_10 = {"10", "9"}
            ArrType_10 = {14, 14}
            ArrParam_10 = {"200;100", "200;90"}
            mnu_Fill_items(mnu_1G_Kolc_20, Arr_Hcol_10, ArrType_10, mnu_colodec_kolich, ArrParam_10, True)

            ColodecMenu.Items.Add(mnu_colodec_kolich)

            ' Golovina_list holds the wells grouped for TypeComm. When it is Nothing, the whole
            ' neck-type section, including mnu_colodec_typ_15t itself, is left out of the strip.
            Dim Golovina_list As List(Of Sec_Clsses.psm_Colodec) = Get_Grupe_Cols(TypeComm)
            If Golovina_list IsNot Nothing Then

                ' The HashSet keeps one entry per distinct TypeCol, so each type gets one pass of
                ' the loop below however many wells share it.
                Dim TypeElementArr As HashSet(Of String) = New HashSet(Of String)

                ' Counting from 1 skips the first entry of the list, here and in the For j loop below,
                ' so that entry never becomes a menu item.
                For i = 1 To Golovina_list.Count - 1
                    TypeElementArr.Add(Golovina_list(i).TypeCol)
                Next


                ' For each type, the matching wells are collected into three arrays that ReDim
                ' Preserve grows by one slot per match. This keeps earlier values and leaves count
                ' equal to their length. For example, entries 1 to 3 with TypeCol A (x 1000, H
                ' 900), A (x 1000, H 600) and B (x 1500, H 1000) give A two entries, captioned
                ' "900" and "600", and give B one entry.
                For Each typeEL In TypeElementArr
                    Dim j As Integer
                    Dim ArrPos() As String = Nothing
                    Dim ArrType_Poz() As Integer = Nothing
                    Dim ArrParam() As String = Nothing
                    Dim count As Integer = 0

                    Dim TypePoz As String = ""
                    For j = 1 To Golovina_list.Count - 1
                        If typeEL = Golovina_list(j).TypeCol Then
                            ReDim Preserve ArrPos(count)
                            ReDim Preserve ArrType_Poz(count)
                            ReDim Preserve ArrParam(count)

                            TypePoz = Golovina_list(j).TypeCol
                            ArrPos(count) = Golovina_list(j).GabaritCol.H1.H.ToString
                            ArrType_Poz(count) = 9
                            ' Sizes are divided by 10 before going into the parameter string,
                            ' while the caption in ArrPos(count) keeps the raw height. For example, x = 1000
                            ' and H = 900 give the caption "900" and the parameters "100;90".
                            ArrParam(count) = (Golovina_list(j).GabaritCol.x / 10) & ";" & Golovina_list(j).GabaritCol.H1.H / 10

                            count = count + 1
                        End If
                    Next

                    ' Two or more wells of one type get their own submenu, named after the type,
                    ' with one height per entry. A single well becomes one entry captioned with
                    ' the type name and placed straight into mnu_colodec_typ_15t. A count of 0
                    ' cannot reach here, because every type was taken from the same index range
                    ' that the j loop scans.
                    If count > 1 Then
                        Dim mnu_Plita_Gorlo As New ToolStripMenuItem(typeEL, Im_Mnu_Profil.Images(9))
                        mnu_Fill_items(mnu_Plita_Gorlo, ArrPos, ArrType_Poz, mnu_colodec_typ_15t, ArrParam, True)
                    ElseIf count = 1 Then
                        mnu_Fill_items(mnu_colodec_typ_15t, {TypePoz}, ArrType_Poz, Nothing, ArrParam, True)
                    End If

                Next

                ColodecMenu.Items.Add(mnu_colodec_typ_15t)
            End If

            ' The two plates carry different type codes, 20 and 21, and are filled directly into
            ' mnu_Plita_Less with no receiving item.
            Dim Arr_poz_les() As String = {"ВЛ-2", "КЛ-1"}
            Dim ArrType_les() As Integer = {20, 21}
            Dim ArrParam_les() As String = {"48;14", "41;33"}
            mnu_Fill_items(mnu_Plita_Less, Arr_poz_les, ArrType_les, Nothing, ArrParam_les, True)
            ColodecMenu.Items.Add(mnu_Plita_Less)
            ColodecMenu.Items.Add(New ToolStripSeparator)

            ' All six bottom plates share type 4. They differ only in caption and in the size
            ' pair, such as "120;12" for ПД-10.
            Dim Arr_Dno() As String = {"ПД-10", "ПД-12", "ПД-15", "ПД-20", "КД-30", "КД-36"}
            Dim ArrType_Dno() As Integer = {4, 4, 4, 4, 4, 4}
            Dim ArrParam_Dno() As String = {"120;12", "140;14", "170;14", "230;15", "208;16", "220;16"}

            mnu_Fill_items(mnu_colodec_dno, Arr_Dno, ArrType_Dno, Nothing, ArrParam_Dno, True)
            ColodecMenu.Items.Add(mnu_colodec_dno)

            ' The caption "Лот-15 (150-300)" appears twice, and its two entries differ by type
            ' code, 26 or 27, and by parameters. Several parameter strings here contain letter
            ' terms alongside numbers, so unlike the other groups they are not all plain number
            ' pairs.
            Dim Arr_lot() As String = {"Лот-15 (150-200)", "Лот-15 (250-300)", "Лот-15 (150-300)", "Лот-15 (150-300)", "Лот-20 (250-300)", "Лот-20 (200-300)"}
            Dim ArrType_lot() As Integer = {25, 25, 26, 27, 26, 27}
            Dim ArrParam_lot() As String = {"178;50;d", "178;t+10;d", "178;50-r;33+r", "178;60;d", "230;57;33", "224;57;33"}

            mnu_Fill_items(mnu_Colodec_Lot, Arr_lot, ArrType_lot, Nothing, ArrParam_lot, True)
            ColodecMenu.Items.Add(mnu_Colodec_Lot)

            mnu_Colodec_PES.Tag = "0;7"
            ' This item has no submenu, so its Tag and click handler act on it directly.
            ' mnu_Colodec_CopyInsert shares the handler but has no Tag set.
            AddHandler mnu_Colodec_PES.Click, AddressOf mnu_Catalog_Colodec_Click
            ColodecMenu.Items.Add(mnu_Colodec_PES)
            ColodecMenu.Items.Add(New ToolStripSeparator)

            ' заполнение списка материалов
            Dim listgrp As List(Of psm_knl.psm_Global.Groupe) = psm_knl.psm_acad_Global.ObjAcCmd.Get_Data_Catalog_contlist(psm_Vars.ActiveTrassa.TypeComm)
            For Each Grp In listgrp
                Dim mnu_Solutin_Typ_Group As New ToolStripMenuItem(Grp.Name, Im_Mnu_Profil.Images(9))
                Dim ArrType_Solutin_Typ() As Integer = Nothing
                Dim [Type] As Integer = 0
                Dim Arr_Solutin_Typ() As String = Nothing
                Dim ArrParam_Solutin_Typ() As String = Nothing
                ' resArr collects each subgroup's materts list in the same order as the captions,
                ' so index k of resArr belongs to caption k when it is passed as the seventh
                ' argument.
                Dim resArr As New List(Of List(Of psm_knl.psm_Kernel.Colodec_Izdelie))

                For Each subgr In Grp.SubList
                    resArr.Add(subgr.materts)
                    ReDim Preserve Arr_Solutin_Typ([Type])
                    ReDim Preserve ArrType_Solutin_Typ([Type])
                    ReDim Preserve ArrParam_Solutin_Typ([Type])

                    Arr_Solutin_Typ([Type]) = subgr.Name
                    ArrType_Solutin_Typ([Type]) = 9
                    ArrParam_Solutin_Typ([Type]) = ""
                    [Type] = [Type] + 1
                Next
                ' A group with no subgroups leaves the three arrays Nothing and resArr empty, so
                ' it is skipped rather than passed to mnu_Fill_items.
                If resArr.Count > 0 Then
                    mnu_Fill_items(mnu_Solutin_Typ_Group, Arr_Solutin_Typ, ArrType_Solutin_Typ, mnu_Solutoin_Typ, ArrParam_Solutin_Typ, True, resArr)
                End If
            Next
            ColodecMenu.Items.Add(mnu_Solutoin_Typ)


            ColodecMenu.Items.Add(New ToolStripSeparator)

            ' The three copy entries share type 19 and the parameter "0". They differ only by
            ' caption.
            Dim Arr_Solutoin_Creator() As String = {NameMenu_CopySol_Left, NameMenu_CopySol_Right, NameMenu_CopySol_ToBase}
            Dim ArrType_Solutoin_Creator() As Integer = {19, 19, 19}
            Dim ArrParam_Solutoin_Creator() As String = {"0", "0", "0"}
            mnu_Fill_items(mnu_Colodec_Creator, Arr_Solutoin_Creator, ArrType_Solutoin_Creator, Nothing, ArrParam_Solutoin_Creator, True)

            ColodecMenu.Items.Add(mnu_Colodec_CopyModify)


            Dim Arr_FilterString_Rotate() As String = {"Элементы покрывной части",
                      "Элементы горловины",
                      "Элементы камеры колодца",
                      "Элементы лотковой части",
                      "Все элементы"}
            ' These filters carry type codes 8, 5, 9, 24 and 19 and go to mnu_Colodec_CopyModify.
            ' Each parameter string lists numeric codes separated by semicolons, or the word
            ' "all".
            Dim ArrType_FilterString_Rotate() As Integer = {8, 5, 9, 24, 19}
            Dim strHeaderFilter_Rotate As String = ""
            ' These captions and parameter strings match the settings list Arr_FilterString000
            ' below. Only the type codes and the receiving menu differ, so change both lists
            ' together.
            Dim ArrParam_FilterString_Rotate() As String = {"3;5", "9", "0;2;4;6;7;8", "1;11;12", "all"}

            mnu_Fill_items(mnu_Colodec_CopyModify, Arr_FilterString_Rotate, ArrType_FilterString_Rotate, Nothing, ArrParam_FilterString_Rotate, True)
            ' mnu_Colodec_CopyInsert is added between the copy-modify and creator items, with no
            ' submenu of its own.
            AddHandler mnu_Colodec_CopyInsert.Click, AddressOf mnu_Catalog_Colodec_Click
            ColodecMenu.Items.Add(mnu_Colodec_CopyInsert)
            ColodecMenu.Items.Add(mnu_Colodec_Creator)

            Dim Arr_FilterString000() As String = {"Элементы покрывной части",
                                                  "Элементы горловины",
                                                  "Элементы камеры колодца",
                                                  "Элементы лотковой части",
                                                  "Все элементы"}
            ' These are the same five filters with type codes 30, 34, 31, 32 and 33, and they are
            ' filled into ColodecSettings, the last item added to the strip.
            Dim ArrType_FilterString000() As Integer = {30, 34, 31, 32, 33}
            Dim strHeaderFilter_FilterString000 As String = ""
            Dim ArrParam_FilterString000() As String = {"3;5", "9", "0;2;4;6;7;8", "1;11;12", "all"}

            mnu_Fill_items(ColodecSettings, Arr_FilterString000, ArrType_FilterString000, Nothing, ArrParam_FilterString000, True)


            ColodecMenu.Items.Add(ColodecSettings)
        End If

        ' The strip is attached to pBox on every call, replacing the one disposed at the start.
        ' The picture box therefore shows the menu just built.
        pBox.ContextMenuStrip = ColodecMenu
    End Sub

End Class
