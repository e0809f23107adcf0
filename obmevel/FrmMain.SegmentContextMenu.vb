' Builds the right-click menu for the segment being edited in the profile, and applies diameter
' choices made from that menu. The opening handler stores the edited segment in psm_Vars.trbEdit
' and rebuilds the menu from scratch each time. What it shows depends on the route type: diameter
' catalogs, cable blocks, gravity-line equalizing, sections, and pressure-line vertical segments.
' Catalog leaf items go to mnu_Set_dia_click, which parses the item text, writes to the same
' psm_Vars.trbEdit and saves the route. Most other items go to PMMMM_Click. CreateStoak and
' SELECT_ALL_SEGEMTS are helpers that change the route directly.
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User.functions


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form


    'sel sec

    Private Sub psm_sel_sec_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles psm_sel_sec.Opening


        ' Both toggles are cleared on every opening, even when the method leaves early at the null
        ' check below.
        tbInPnt.Checked = False
        TbInPnt_withoutColod.Checked = False

        Dim cntextMN As ContextMenuStrip = sender
        ' Items are removed and rebuilt on each opening, so entries built for a previously edited
        ' segment never remain.
        cntextMN.Items.Clear()

        ' The handlers read this shared field later, so it must be set here before any item can be
        ' clicked. When it is Nothing, the menu stays empty.
        psm_Vars.trbEdit = GetEditTrub()
        If psm_Vars.trbEdit Is Nothing Then Exit Sub

        SecL = Nothing
        SecR = Nothing

        Dim ExprSetDf As Boolean = False
        If Not psm_Vars.trbEdit Is Nothing Then

            SL = psm_Vars.trbEdit.prSecSt
            SR = psm_Vars.trbEdit.prSecEn


            ' ExprSetDf becomes True only when the segment's own start section differs from the
            ' route default. Any exception leaves it False, and it is later passed for the
            ' reset-section item.
            Try 'возможно без сечения?
                ExprSetDf = Not SL.Equals(psm_Vars.ActiveTrassa.prdefSec)
            Catch ex As Exception
            End Try

        End If


        ' Only the casing diameter leaves carry this tag. mnu_Set_dia_click compares Tag with
        ' "FUT" to route a click into the casing branch.
        Const TagTruboobr As String = "FUT"

        Dim applClck As New EventHandler(AddressOf PMMMM_Click)
        Dim applClck_set_dia_trubo As New EventHandler(AddressOf mnu_Set_dia_click)

        CType(sender, ToolStripDropDown).RightToLeft = RightToLeft.No

        Dim ResTRubi As Object = My.Resources.Resources.diametr


        ' The top-level items share the diameter handler but have no OwnerItem, so clicking them
        ' directly exits at that handler's OwnerItem check.
        Dim mnuPipeDia As ToolStripMenuItem = Add_MenuItem(sender, "MENU_SET_DIA", "Диаметр трубы...", applClck_set_dia_trubo, True, 0, ResTRubi, False)
        Dim mnuCasingDia As ToolStripMenuItem = Add_MenuItem(sender, "MENU_SET_DIAF", "Диаметр футляра...", applClck_set_dia_trubo, True, 0, ResTRubi, False)
        Dim mnuTanks As ToolStripMenuItem = Nothing

        If psm_Vars.ActiveTrassa.isNVK() Then
            mnuTanks = Add_MenuItem(sender, "MENU_SET_RSV", "Резервуары...", applClck_set_dia_trubo, True, 0, ResTRubi, False)
        End If
        '---вывести трубу из каталога труб
        Dim catlos_name_fut As New List(Of String)
        ' True loads the casing catalog list and False loads the pipe list. Each catalog becomes a
        ' submenu, and each of its diameters becomes a leaf.
        catlos_name_fut = LOAD_LIST_TRUB_CATALOG_BYNAME(True)
        For Each lsD As String In catlos_name_fut


            ' Catalog nodes get no handler. Their text later becomes the material, read through
            ' the clicked leaf's OwnerItem. Leaf names join the catalog and diameter strings so
            ' they stay distinct across catalogs.
            Dim fntNew As ToolStripMenuItem = Add_MenuSubItem(mnuCasingDia.DropDownItems, "MUNE_CATLOG_FUT_" & lsD, lsD, Nothing, True, 0, ResTRubi, "")
            Dim listD As New List(Of String)
            LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(listD, lsD, False)
            For Each lsFD As String In listD
                Add_MenuSubItem(fntNew.DropDownItems, "MUNE_CATLOG_FUT_DIA_" & lsD & lsFD, lsFD, applClck_set_dia_trubo, True, 0, ResTRubi, TagTruboobr)
            Next
        Next
        '---вывести трубу из каталога труб
        Dim catlos_name As New List(Of String)
        catlos_name = LOAD_LIST_TRUB_CATALOG_BYNAME(False)
        For Each ls As String In catlos_name

            Dim fntNew As ToolStripMenuItem = Add_MenuSubItem(mnuPipeDia.DropDownItems, "MUNE_CATLOGTRB_" & ls, ls, Nothing, True, 0, ResTRubi, "")
            Dim listD As New List(Of String)
            LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(listD, ls, False)
            For Each lsD As String In listD
                Add_MenuSubItem(fntNew.DropDownItems, "MUNE_CATLOGTRB_01_" & ls & lsD, lsD, applClck_set_dia_trubo, True, 0, ResTRubi, "")
            Next
        Next


        '---задать объект плиты 
        If psm_Vars.ActiveTrassa.IsKabel Then

            ' Plate and insulation blocks are offered only while the segment has none of that kind
            ' yet.
            If psm_Vars.trbEdit.Plita Is Nothing Then
                Add_MenuItem(sender, "MENU_ADD_PLITA", "Вставить блок плит", applClck, True, 0, My.Resources.Resources.kab_plit, False)
            End If

            If psm_Vars.trbEdit.TpIzo Is Nothing Then
                Add_MenuItem(sender, "MENU_ADD_TPIZO", "Вставить блок теплоизоляции", applClck, True, 0, My.Resources.Resources.kab_teploizo, False)
            End If
        End If
        '---Приравнять тоько для раздела ТВС
        If psm_Vars.ActiveTrassa.IsSamotek Then

            ' Each neighbour is looked up once for presence and then again for every value read
            ' from it.
            Dim HasPrevTrb As Boolean = Not psm_Vars.trbEdit.GetPrevTrb(1) Is Nothing
            Dim HasNextTrb As Boolean = Not psm_Vars.trbEdit.GetNextTrb(1) Is Nothing

            Dim prevVerh As Double = 0, nextVerh As Double = 0

            ' Elevations are rounded to 2 decimals so tiny float differences do not enable an
            ' equalize item. For example, 101.234 and 101.231 both become 101.23, so r1 is False.
            If HasPrevTrb Then prevVerh = Math.Round(psm_Vars.trbEdit.GetPrevTrb(1).AXE.Base.H1.H, 2)
            If HasNextTrb Then nextVerh = Math.Round(psm_Vars.trbEdit.GetNextTrb(1).AXE.H1.H, 2)

            Dim currLotok As Double = Math.Round(psm_Vars.trbEdit.AXE.H1.H, 2)
            Dim currVerh As Double = Math.Round(psm_Vars.trbEdit.AXE.Base.H1.H, 2)

            Dim r1 As Boolean = False
            Dim r2 As Boolean = False

            Dim r3 As Boolean = False
            Dim r4 As Boolean = False

            Dim currDia As Double = psm_Vars.trbEdit.GetProjectDia / 1000
            Dim prevDia As Double = 0
            Dim nextDia As Double = 0

            If HasPrevTrb Then prevDia = psm_Vars.trbEdit.GetPrevTrb(1).GetProjectDia / 1000
            If HasNextTrb Then nextDia = psm_Vars.trbEdit.GetNextTrb(1).GetProjectDia / 1000

            ' The left check pairs the previous segment's Base point with this segment's AXE
            ' point. The right check pairs this segment's Base with the next segment's AXE, the
            ' same ends CreateStoak joins.
            If HasPrevTrb Then r1 = prevVerh <> currLotok
            If HasNextTrb Then r2 = nextVerh <> currVerh

            ' Top is elevation plus diameter/1000. For example, previous 100.50 with dia 500 gives
            ' 101.00, and current 100.40 with dia 600 also gives 101.00, so r3 is False.
            If HasPrevTrb Then r3 = Math.Round(prevVerh + prevDia, 2) <> Math.Round(currLotok + currDia, 2)
            If HasNextTrb Then r4 = Math.Round(nextVerh + nextDia, 2) <> Math.Round(currVerh + currDia, 2)

            Dim VdRight As Boolean = HasPrevTrb And r1
            Dim LtRight As Boolean = HasNextTrb And r2

            Dim VdRight_dia As Boolean = HasPrevTrb And r3
            Dim LtRight_dia As Boolean = HasNextTrb And r4

            Add_MenuItem(sender, "MENU_SET_VERH_LEFT", "Приравнять верх слева", applClck, VdRight_dia, 0, My.Resources.Resources.EditLeftVerh, False)
            Add_MenuItem(sender, "MENU_SET_VERH_RIGHT", "Приравнять верх справа", applClck, LtRight_dia, 1, My.Resources.Resources.EditRightVerh, False)

            Add_MenuItem(sender, "MENU_SET_LOTOK_LEFT", "Приравнять лоток слева", applClck, VdRight, 0, My.Resources.Resources.EditLeftLot, False)
            Add_MenuItem(sender, "MENU_SET_LOTOK_RIGHT", "Приравнять лоток справа", applClck, LtRight, 0, My.Resources.Resources.EditRightLot, False)

            With psm_Vars.ActiveTrassa.Trubs

                ' IsSamotek already holds inside this branch, so both well items are added
                ' regardless of selection. Their last argument mirrors LColVis/RColVis.
                If .Item(0).Selected Or psm_Vars.ActiveTrassa.TypeComm = "Лотковый водосбор" Or psm_Vars.ActiveTrassa.IsSamotek Then Add_MenuItem(sender, "COL_LEFT", "Показать колодец слева", applClck, True, 0, Nothing, psm_Vars.trbEdit.LColVis)
                If .Item(.Count - 1).Selected Or psm_Vars.ActiveTrassa.TypeComm = "Лотковый водосбор" Or psm_Vars.ActiveTrassa.IsSamotek Then Add_MenuItem(sender, "COL_RIGHT", "Показать колодец справа", applClck, True, 0, Nothing, psm_Vars.trbEdit.RColVis)

            End With

        End If
        '---добавление или удаление сечения участку
        If psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Or psm_Vars.ActiveTrassa.IsKLL Then

            Add_MenuItem(sender, "SEL_SEC_EXIST", "Указать сечение участку", applClck, True, 0, Nothing, False)

            Dim listSECS = psm_Vars.ActiveTrassa.GetSecsColl()
            ' The COLL parent is created only when sections exist, so the loop below always has a
            ' parent to add to.
            If listSECS.Count > 0 Then

                Dim koll As ToolStripMenuItem = Nothing
                If listSECS.Count > 0 Then
                    koll = Add_MenuItem(sender, "COLL", "Выбрать для участка", Nothing, True, 0, Nothing, False)
                End If

                For k As Integer = 0 To listSECS.Count - 1
                    ' Entry names end with the index k rather than the section name, so they stay
                    ' unique even when two sections share a name.
                    Add_MenuSubItem(koll.DropDownItems, "SEL_SEC_EXIST_EXPRES_" & k.ToString, listSECS.Item(k).Name, applClck, True, 0, Nothing, "")
                Next

            End If

            ' ExprSetDf, computed above, is passed where most items pass True.
            Add_MenuItem(sender, "SEL_SEC_RESET", "Сбросить сечение с участка в общее", applClck, ExprSetDf, 0, Nothing, False)
            Add_MenuItem(sender, "SEL_SEC_DEFAULT", "Указать общее сечение всей сети", applClck, True, 1, Nothing, False)
            Add_MenuItem(sender, "SEL_SEC_EDIT", " Редактировать сечение участка сети", applClck, False, 0, Nothing, False)
            Add_MenuItem(sender, "SEL_SEC_EDIT_L", " Редактировать сечение участка сети слева", applClck, False, 0, Nothing, False)

            Dim CNT_STWR As Integer = 0
            ' CNT_STWR becomes 1 when a vertical segment exists on either side. It goes in the
            ' same argument slot as the 0/1 values of the other items.
            If Not psm_Vars.trbEdit.LV_Trb Is Nothing Or Not psm_Vars.trbEdit.RV_Trb Is Nothing Then CNT_STWR = 1
            Add_MenuItem(sender, "SEL_SEC_EDIT_R", " Редактировать сечение участка сети справа", applClck, False, CNT_STWR, Nothing, False)

            '-визуалтзация участка как камеры
            Add_MenuItem(sender, "AS_KAMERA", "Показать участок как камеру", applClck, True, 0, Nothing, False)

            '---Только для обьектов в теплосети и наличие в сечении под-каналов
            If (Not psm_Vars.trbEdit.GetSecObj Is Nothing) And (psm_Vars.ActiveTrassa.TypeComm = "Теплосеть") Then

                ' Floor-equalize items need a section object that reports at least one channel,
                ' and the route type must be heating network.
                If psm_Vars.trbEdit.GetSecObj.Log_AnyKanal Then
                    Dim Exprl1 As Boolean = True
                    Dim Exprl2 As Boolean = True

                    Add_MenuItem(sender, "MENU_SET_POL_LEFT", "Приравнять пол канала слева", applClck, Exprl1, 0, My.Resources.Resources.EditLeftVerh, False)
                    Add_MenuItem(sender, "MENU_SET_POL_RIGHT", "Приравнять пол канала справа", applClck, Exprl2, 0, My.Resources.Resources.EditRightVerh, False)

                End If
            End If
        End If

        '---Функции для раздела НАПОРА
        If psm_Vars.ActiveTrassa.IsNapor Then

            ' Delete-vertical items appear only for an existing vertical. Insert items below
            ' appear only when that side has none, so each side offers exactly one of the two.
            If Not psm_Vars.trbEdit.LV_Trb Is Nothing Then Add_MenuItem(sender, "DEL_STOAK_L", "Удалить вертикальный участок слева", applClck, True, 0, Nothing, False)
            If Not psm_Vars.trbEdit.RV_Trb Is Nothing Then Add_MenuItem(sender, "DEL_STOAK_R", "Удалить вертикальный участок справа", applClck, True, 0, Nothing, False)

            If psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация" Or psm_Vars.ActiveTrassa.TypeComm = "Теплосеть" Then
                Add_MenuItem(sender, "COL_LEFT", "Показать колодец слева", applClck, True, 0, Nothing, psm_Vars.trbEdit.LColVis)
                Add_MenuItem(sender, "COL_RIGHT", "Показать колодец справа", applClck, True, 0, Nothing, psm_Vars.trbEdit.RColVis)
            End If

            '--- Обход
            Dim situation_Exec_Obx As Boolean = (psm_Vars.trbEdit.LV_Trb Is Nothing) And (psm_Vars.trbEdit.RV_Trb Is Nothing)
            ' The 90 and 45 degree bypass items require both sides to be free of vertical
            ' segments.
            If situation_Exec_Obx Then
                Add_MenuItem(sender, "OBXOD_90", "Обход под углом в 90 гр", applClck, True, 0, Nothing, False)
                Add_MenuItem(sender, "OBXOD_45", "Обход под углом в 45 гр", applClck, True, 0, Nothing, False)
            End If


            If psm_Vars.trbEdit.LV_Trb Is Nothing Then Add_MenuItem(sender, "ADD_STOAK_L", "Вставить вертикальный участок слева", applClck, True, 0, Nothing, False)
            If psm_Vars.trbEdit.RV_Trb Is Nothing Then Add_MenuItem(sender, "ADD_STOAK_R", "Вставить вертикальный участок справа", applClck, True, 0, Nothing, False)

        End If


        If activeIndexNode <> -1 Then
            Try
                ' Index 0 is excluded by the lower bound. Exceptions from the lookup are
                ' swallowed, so a bad index simply adds no item.
                If activeIndexNode > 0 And activeIndexNode <= psm_Vars.ActiveTrassa.Trubs.Count - 1 Then
                    ' The rename-point item is offered only for nodes named "HIDE".
                    If psm_Vars.ActiveTrassa.Trubs.Item(activeIndexNode).Name = "HIDE" Then Add_MenuItem(sender, "MENU_ADD_RENAME_PNT", "Назначить номер точке", applClck, True, 0, Nothing, False)
                End If
            Catch ex As Exception
            End Try
        End If

        ' The bounds 1 and Trubs.Count - 1 keep position 0 from ever offering a profile cut.
        If prof_razrez.Checked And At >= 1 And At <= psm_Vars.ActiveTrassa.Trubs.Count - 1 Then
            Add_MenuItem(sender, "MENU_RAZREZ_TRS", "Разрезать профиль", applClck, True, 1, Nothing, False)
        End If


        ' FL_USER_SELECT is passed where most items pass True.
        Add_MenuItem(sender, "MENU_SEL_ALL", "Выбрать все участки сети CTRL + A", applClck, FL_USER_SELECT, 1, Nothing, False)
        Add_MenuItem(sender, "MENU_DEL_POINT_L", "Удалить характерную точку слева", applClck, True, 0, Nothing, False)
        Add_MenuItem(sender, "MENU_DEL_POINT_R", "Удалить характерную точку справа", applClck, True, 1, Nothing, False)

        Add_MenuItem(sender, "SEL_PIK_EXIST", "Выбрать отметки с плана", applClck, True, 0, Nothing, False)
        ' This only drops the local reference; the menu keeps its items.
        cntextMN = Nothing
    End Sub

    '---Создание вертикального участка
    Private Sub CreateStoak(ByRef trb As Communic, ByVal AsRight As Boolean, ByVal difValanimator As Double)

        '---Если необходимо создать справа
        If AsRight Then

            ' On the right side, the vertical runs from this segment's Base point to the next
            ' segment's AXE point. Both segments then hold the same Communic object, as RV_Trb and
            ' LV_Trb.
            Dim NextTrb As Communic = trb.GetNextTrb(1)
            If Not NextTrb Is Nothing Then

                ' The copy is taken before the raise, so the vertical keeps the original
                ' elevation. For example, with H 100.0 and difValanimator 1.5, the segment end
                ' moves to 101.5 while the vertical starts at 100.0.
                Dim PNT As piket = trb.AXE.Base.Copy(True)
                trb.AXE.Base.H1.H += difValanimator
                PNT.Add(NextTrb.AXE.Copy(True))

                trb.RV_Trb = New Communic(PNT, "")
                ' The vertical takes the segment's diameter.
                trb.RV_Trb.Dia_project = trb.Dia_project
                NextTrb.LV_Trb = trb.RV_Trb

            Else

                Dim PNT As piket = trb.AXE.Base.Copy(True)
                ' With no next segment, the second point reuses Base.x and the pre-raise H, so
                ' both points of the vertical carry the old elevation.
                PNT.Add(New piket(trb.AXE.Base.x, 0, New descrH(trb.AXE.Base.H1.H, "не определен"), Nothing, Nothing, Nothing, ""))
                trb.AXE.Base.H1.H += difValanimator

                trb.RV_Trb = New Communic(PNT, "")
                trb.RV_Trb.Dia_project = trb.Dia_project
            End If

        Else

            Dim PrevTrb As Communic = trb.GetPrevTrb(1)
            If Not PrevTrb Is Nothing Then

                Dim PNT As piket = PrevTrb.AXE.Base.Copy(True)
                ' Unlike the right side, AXE is raised before it is copied, so the vertical's
                ' second point carries the raised elevation.
                trb.AXE.H1.H += difValanimator
                PNT.Add(trb.AXE.Copy(True))

                trb.LV_Trb = New Communic(PNT, "")
                trb.LV_Trb.Dia_project = trb.Dia_project
                ' Sharing one object means a later change to this vertical shows on both
                ' neighbours.
                PrevTrb.RV_Trb = trb.LV_Trb

            Else

                ' With no previous segment, the first point sits at x 0 with the pre-raise
                ' elevation, and the copied AXE point is also taken before the raise.
                Dim PNT As piket = New piket(0, 0, New descrH(trb.AXE.H1.H, "не определен"), Nothing, Nothing, Nothing, "")
                PNT.Add(trb.AXE.Copy(True))
                trb.AXE.H1.H += difValanimator
                trb.LV_Trb = New Communic(PNT, "")
                trb.LV_Trb.Dia_project = trb.Dia_project

            End If

        End If

    End Sub


    ''' <summary>
    ''' Selects every segment, refreshes the selector and property grid, and writes the count to the
    ''' status label.
    ''' </summary>
    Private Sub SELECT_ALL_SEGEMTS()

        psm_Vars.ActiveTrassa.TrbSelectAll()
        Project_Selector_Set()

        ' When EditorObjs is Nothing, the property grid keeps its previous selection.
        If Not Me.EditorObjs Is Nothing Then
            Me.PropObj.SelectedObjects = Me.EditorObjs
        End If

        Dim CntTrb As Integer = psm_Vars.ActiveTrassa.Trubs.Count
        ' Both numbers use the same count, because every segment was just selected.
        Me.LSelectObj.Text = "выбрано участков: " & CntTrb & " из " & CntTrb

    End Sub


    '---Изменение параметров участка
    Private Sub mnu_Set_dia_click(ByVal sender As Object, ByVal e As System.EventArgs)

        If psm_Vars.trbEdit Is Nothing Then Exit Sub

        ' A locked segment is never changed, and the user is told so.
        If psm_Vars.trbEdit.isLock Then
            psm_Msg_Box("Элемент защищен от записи.", MsgBoxStyle.OkOnly, "ПС Профиль")
            Exit Sub
        End If

        ' Upper-casing lets a Latin "x" or a Cyrillic "х" in the label match the upper-case
        ' separators in getParamsDelimited.
        Dim str_diametr As String = CType(sender, ToolStripMenuItem).Text.Trim.ToUpper
        ' Tag is compared as an object. Pipe leaves carry "" and catalog nodes carry no handler,
        ' so only casing leaves set FL_FUT.
        Dim FL_FUT As Boolean = CType(sender, ToolStripMenuItem).Tag = "FUT"
        Dim FL_RSV As Boolean = CType(sender, ToolStripMenuItem).Tag = "RSV"
        ' The owner of a leaf is its catalog node, whose text becomes the material.
        If CType(sender, ToolStripMenuItem).OwnerItem Is Nothing Then Exit Sub
        Dim str_matrial As String = CType(sender, ToolStripMenuItem).OwnerItem.Text

        Dim prms() As String = getParamsDelimited(str_diametr)
        ' A label without any separator yields Nothing, so nothing is changed.
        If prms Is Nothing Then Exit Sub

        ' The first part becomes the diameter. For example, "108X4" gives d 108 and sw "4"; with
        ' no second part, sw stays "0".
        Dim d As Integer = prms(0).Trim()
        Dim sw As String = "0" : If prms.Length > 1 Then sw = prms(1)
        If Not IsNumeric(d) Then Exit Sub
        ' A casing choice is ignored when the segment has no casing object.
        If FL_FUT And psm_Vars.trbEdit.prFut Is Nothing Then Exit Sub
        If (Not psm_Vars.trbEdit.prFut Is Nothing And FL_FUT) Then
            ' The casing keeps the whole upper-cased label as DF, and the "{фут}" marker is
            ' removed from the catalog name to form the material.
            psm_Vars.trbEdit.prFut.DF = str_diametr
            psm_Vars.trbEdit.prFut.futMater = str_matrial.Replace("{фут}", "")
        ElseIf FL_RSV And (Not psm_Vars.trbEdit.prEmk Is Nothing) And IsNumeric(sw) And IsNumeric(d) Then
            ' The reservoir branch uses the two parsed numbers for eD and eL.
            psm_Vars.trbEdit.prEmk.eD = d
            psm_Vars.trbEdit.prEmk.eL = sw
        Else
            ' The default branch sets the pipe diameter and the catalog name as material. sw is
            ' applied only when numeric.
            psm_Vars.trbEdit.Dia_project = d
            psm_Vars.trbEdit.Mater = str_matrial
            If IsNumeric(sw) Then psm_Vars.trbEdit.sw = _CDBL(sw)

        End If
        ' The route is saved after whichever branch ran.
        psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)


    End Sub

    '---Получение параметров диаметра
    Private Function getParamsDelimited(ByVal Str As String) As String()
        ' Separators are tried in order, and the first one present is used for the split. For
        ' example, "57:3" becomes {"57", "3"} even if an "X" also appears.
        Dim ds As String() = {":", "X", "Х"}
        For Each p As String In ds
            If Str.IndexOf(p) <> -1 Then
                Return Str.Split(p)
            End If
        Next
        Return Nothing
    End Function


End Class
