' Handles the profile editor's context-menu commands and draws two sets of height labels on the
' profile picture. PMMMM_Click reads the clicked item's Name and the fill value from txtZal, then
' dispatches. A few commands run a command and return at once. The rest edit trbEdit, its
' neighbours or the route's segments and reach FINSECTO_PROCESS, which saves the main data and
' segment data of ActiveTrassa unless a section-selection mode was started. Self-flow and cable
' routes end their own blocks early, so the later branches are reached only on other route kinds.
' The two drawing routines walk ActiveTrassa.Trubs in order and write vertical text through
' _DrawText_ at X positions scaled by ms.X.
Imports obmevel.psm_atm, obmevel.psm_dc
Imports obmevel.psm_knl
Imports obmevel.psm_atm.obmevel, obmevel.psm_knl.obmevel, obmevel.psm_dc.obmevel
Imports obmevel.psm_knl.psm_Kernel, obmevel.psm_knl.psm_function_system, obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_uni_Sec, obmevel.psm_knl.psm_Global, obmevel.psm_dc.psm_acad_object, obmevel.psm_dc.psm_dc_Kernel
Imports psm_dc_functions.obmevel, obmevel.psm_dc.psm_dc_functions_Acad

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Глобальные перменные для поиска подходящих сечений


#Region "Контекстные меню"

    ''' <summary>
    ''' Shared Click handler for the menu items; names are matched exactly except those tested with
    ''' Str_FindSubStr, and branches are tested in order, so a name handled early never reaches
    ''' later blocks.
    ''' </summary>
    Private Sub PMMMM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Stays True on every path except a started section-selection mode, and decides whether
        ' the route is saved at FINSECTO_PROCESS.
        Dim FL_COMMON_COMM As Boolean = True 'Флаг общей команды

        Dim pName As String = CType(sender, ToolStripItem).Name
        Dim valtxtZal As String

        'Вычисляем значение насыпи выемки
        Dim zal As Double = 0.5
        ' Commas become dots so input like "1,25" passes IsNumeric; non-numeric or empty text
        ' keeps the default 0.5.
        valtxtZal = txtZal.Text.Replace(",", ".")
        If IsNumeric(valtxtZal) Then zal = valtxtZal

        '==================================================


        'ADD_STOAK_L ДОБАВИТЬ ОТКОС СЛЕВА ======================================= -
        If pName = "ADD_STOAK_L" Then
            ' False builds the left slope and True the right, both using the fill value zal.
            CreateStoak(trbEdit, False, zal)
            GoTo FINSECTO_PROCESS
        End If

        'ADD_STOAK_R ДОБАВИТЬ ОТКОС СПРАВА ======================================= -
        If pName = "ADD_STOAK_R" Then
            CreateStoak(trbEdit, True, zal)
            GoTo FINSECTO_PROCESS
        End If

        'OBXOD_90  ОБХОД ================================================================================ -
        If pName = "OBXOD_90" Then
            ' The bypass adds slopes on both sides, left first.
            CreateStoak(trbEdit, False, zal)
            CreateStoak(trbEdit, True, zal)
            GoTo FINSECTO_PROCESS
        End If

        'OBXOD_45  ОБХОД - ВАРИАНТ 2 ==================================================================== -
        If pName = "OBXOD_45" Then
            ' This variant changes nothing but still goes through the save.
            GoTo FINSECTO_PROCESS
        End If

        '|=======================================================================================================

        'MENU_RAZREZ_TRS ======== РАЗРЕЗ ТРАССЫ ОБЩАЯ КОММАНДА ============================ -
        If pName = "MENU_RAZREZ_TRS" Then
            ' Runs the route-section command and switches the category view; Exit Sub skips the
            ' save at FINSECTO_PROCESS.
            ObjAcCmd.COMM_TRASSA_RAZREZ()
            Call CAT_SELECT("Проектные решения", True)
            Exit Sub
        End If


        'МЕНЮ РЕДАКТОРА ХАРАКТЕРНЫХ ТОЧЕК
        If pName = "MENU_DEL_POINT_L" Then
            ' The flag picks the side, False left and True right; it returns without saving.
            ObjAcCmd.COMM_DEL_HAR_PNT(False)
            Exit Sub
        End If

        If pName = "MENU_DEL_POINT_R" Then
            ObjAcCmd.COMM_DEL_HAR_PNT(True)
            Exit Sub
        End If

        ' Select-all is honoured only while FL_USER_SELECT is set; otherwise the name falls
        ' through to the later checks.
        If FL_USER_SELECT Then
            If pName = "MENU_SEL_ALL" Then
                SELECT_ALL_SEGEMTS()
                Exit Sub
            End If
        End If


        'КОНТЕКСТНОЕ МЕНЮ НА ГРАФ ОКНЕ ================================================ -
        If ActiveTrassa.IsSamotek Then
            'Раскрытие колонок

            Dim kCh As Integer = 0

            'Отображать колонку слева
            If pName = "COL_LEFT" Then
                ' Self-flow routes toggle columns here and then jump to the save, so the later
                ' COL_LEFT and COL_RIGHT branches, including the neighbour sync, never run for
                ' them.
                trbEdit.LColVis = Not trbEdit.LColVis
            End If

            'отобразить колонку справа
            If pName = "COL_RIGHT" Then
                trbEdit.RColVis = Not trbEdit.RColVis
            End If

            Dim P As Double
            Dim Pr As Double
            Dim Pn As Double

            ' Neighbours one step back and forward; either is Nothing at a route end, and then its
            ' diameter and SelectSW values stay 0.
            Dim Tr As Communic = trbEdit.GetPrevTrb(1)
            Dim Tn As Communic = trbEdit.GetNextTrb(1)

            ' Diameters and SelectSW values are divided by 1000 so they can be added to heights
            ' below.
            Dim K0 As Double = trbEdit.GetProjectDia / 1000
            Dim Kr As Double = 0
            Dim Kn As Double = 0


            If Not Tr Is Nothing Then Kr = Tr.GetProjectDia / 1000
            If Not Tn Is Nothing Then Kn = Tn.GetProjectDia / 1000

            ' A LEFT case on the first segment or a RIGHT case on the last dereferences a Nothing
            ' neighbour; the exception is swallowed and no height changes.
            Try

                Dim A0 As Double = trbEdit.SelectSW / 1000
                Dim Ar As Double = 0
                If Not Tr Is Nothing Then Ar = Tr.SelectSW / 1000
                Dim An As Double = 0
                If Not Tn Is Nothing Then An = Tn.SelectSW / 1000


                ' P and Pn are diameter minus SelectSW for the previous and the edited segment, Pr
                ' the same for the next one.
                P = Kr - Ar
                Pr = Kn - An

                Pn = K0 - A0

                ' dL and dR are the SelectSW differences to each neighbour, used only by the LOTOK
                ' cases.
                Dim dL As Double = Ar - A0
                Dim dR As Double = An - A0

                Select Case pName

                    Case "MENU_SET_LOTOK_LEFT"
                        ' Start height becomes the previous segment's end height plus dL; e.g.
                        ' previous end 100.00, Ar 0.02, A0 0.01 gives 100.01.
                        trbEdit.AXE.H1.H = Tr.AXE.[base].H1.H + dL

                    Case "MENU_SET_LOTOK_RIGHT"
                        ' End height becomes the next segment's start height plus dR.
                        trbEdit.AXE.[base].H1.H = Tn.AXE.H1.H + dR

                    Case "MENU_SET_VERH_LEFT"
                        ' VERH cases add the difference of the diameter-minus-SelectSW values;
                        ' e.g. Kr 0.5, Ar 0.02, K0 0.4, A0 0.01 gives P 0.48 and Pn 0.39, so the
                        ' start is 0.09 above the previous end.
                        trbEdit.AXE.H1.H = Tr.AXE.[base].H1.H + (P - Pn)

                    Case "MENU_SET_VERH_RIGHT"
                        trbEdit.AXE.[base].H1.H = Tn.AXE.H1.H + (Pr - Pn)


                End Select


            Catch ex As Exception


            End Try


            ' Every command name reaching this block, handled or not, ends in the save.
            GoTo FINSECTO_PROCESS

        End If


        '======================================================================================

        If ActiveTrassa.IsKabel Then

            ' On cable routes this command does nothing beyond the save.
            If pName = "MENU_ADD_MUFTA" Then GoTo FINSECTO_PROCESS

            If pName = "MENU_ADD_RENAME_PNT" Then
                Try
                    ' A blank or whitespace-only answer, including Cancel, leaves the point's name
                    ' unchanged.
                    Dim AXQCOOD As String = InputBox("Укажите номер характерной точки", "ПС Профиль. Ввод данных")
                    If Trim(AXQCOOD) <> "" Then
                        ' Any exception while setting the name is swallowed, so the name stays as
                        ' it was.
                        ActiveTrassa.HarPnts(activeIndexNode).Name = AXQCOOD
                    End If
                Catch ex As Exception

                End Try
            ElseIf pName = "MENU_ADD_CLEAR_PNT" Then
                Try
                    ' The name is replaced by the literal "HIDE".
                    ActiveTrassa.HarPnts(activeIndexNode).Name = "HIDE"
                Catch ex As Exception

                End Try
            ElseIf pName = "MENU_ADD_PLITA" Then
                ' Plate and insulation objects are built from the segment's start and end X,
                ' replacing any existing one, and then filled from the segment by LoadPX12.
                trbEdit.Plita = New Plit(trbEdit.AXE.x, trbEdit.AXE.[base].x)
                trbEdit.Plita.LoadPX12(trbEdit)
            ElseIf pName = "MENU_ADD_TPIZO" Then
                trbEdit.TpIzo = New TeploIzo(trbEdit.AXE.x, trbEdit.AXE.[base].x)
                trbEdit.TpIzo.LoadPX12(trbEdit)
            End If

            GoTo FINSECTO_PROCESS

        End If

        '55555555555555555555 КОНТЕКСТНОМ МЕНЮ ТОЧНОГО ЗАДАНИЯ СЕЧЕНИЙ 5555555555555555555555555 -
        'DEL_STOAK_L
        If pName = "DEL_STOAK_L" Then
            ' The left link is cleared before the Try, so it stays cleared even when there is no
            ' previous segment and the Try fails.
            trbEdit.LV_Trb = Nothing
            Try
                trbEdit.GetPrevTrb(1).RV_Trb = Nothing
                ' The previous segment's end height is set to this segment's start height so the
                ' joint has no step.
                trbEdit.GetPrevTrb(1).AXE.[base].H1.H = trbEdit.AXE.H1.H

            Catch ex As Exception

            End Try

            GoTo FINSECTO_PROCESS
        End If

        'DEL_STOAK_R
        If pName = "DEL_STOAK_R" Then
            trbEdit.RV_Trb = Nothing
            Try
                trbEdit.GetNextTrb(1).LV_Trb = Nothing
                ' Mirror of the left case: the next segment's start height takes this segment's
                ' end height.
                trbEdit.GetNextTrb(1).AXE.H1.H = trbEdit.AXE.[base].H1.H
            Catch ex As Exception

            End Try
            GoTo FINSECTO_PROCESS
        End If

        'Сброс сечений
        If pName = "SEL_SEC_RESET" Then
            'очищяем выделение
            For i = 0 To ActiveTrassa.Trubs.Count - 1
                ' Only selected segments are reset: both stored sections are cleared and the
                ' selection is removed.
                If ActiveTrassa.Trubs.Item(i).Selected Then
                    ActiveTrassa.Trubs.Item(i).prSecSt = Nothing
                    ActiveTrassa.Trubs.Item(i).prSecEn = Nothing
                    ActiveTrassa.Trubs.Item(i).Selected = False
                End If
            Next
            GoTo FINSECTO_PROCESS
        End If

        'Отображать колонку слева
        If pName = "COL_LEFT" Then
            trbEdit.LColVis = Not trbEdit.LColVis
            GoTo FINSECTO_PROCESS
        End If

        'отобразить колонку справа
        If pName = "COL_RIGHT" Then
            trbEdit.RColVis = Not trbEdit.RColVis

            Try
                ' The next segment's left column follows this segment's right column so both sides
                ' of the joint show the same state; on the last segment the exception is
                ' swallowed.
                trbEdit.GetNextTrb(1).LColVis = trbEdit.RColVis
            Catch ex As Exception

            End Try

            GoTo FINSECTO_PROCESS
        End If

        'РАБОТАХЕМ С ПЕРЕКРУТКОЙ ТРУБ =================================================================       -

        If Str_FindSubStr(pName, "SEL_SEC_EXIST_EXPRES_", True, 0) Then
            ' The clicked item's Text, not its Name, is the section handed to COMM_SET_SEC_TRUBA.
            Dim ActiveSection As String = CType(sender, ToolStripMenuItem).Text

            ObjAcCmd.COMM_SET_SEC_TRUBA(trbEdit, ActiveSection, False)
            GoTo FINSECTO_PROCESS
        End If

        If Str_FindSubStr(pName, "MENU_SET_POL_LEFT", True, 0) Then
            Dim Tr As Communic = trbEdit.GetPrevTrb(-1)
            If Not Tr Is Nothing Then

            End If
            GoTo FINSECTO_PROCESS
        End If

        If Str_FindSubStr(pName, "MENU_SET_POL_RIGHT", True, 0) Then
            Dim Tr As Communic = trbEdit.GetPrevTrb(-1)
            If Not Tr Is Nothing Then

            End If
            GoTo FINSECTO_PROCESS
        End If

        '======================== РАБОТАЕМ С КАМЕРАМИ =====================================================
        If Str_FindSubStr(pName, "AS_KAMERA", True, 0) Then

            ' Before a segment becomes a chamber its design diameter is set to 2000; the neighbour
            ' copy below overrides it when a neighbour exists.
            If trbEdit.IsKamera = False Then trbEdit.Dia_project = 2000

            trbEdit.IsKamera = Not trbEdit.IsKamera

            Dim Tr As Communic = trbEdit.GetPrevTrb(1)
            Dim Tn As Communic = trbEdit.GetNextTrb(1)
            ' In both toggle directions, H2 and design diameter come from the previous segment, or
            ' from the next one when there is no previous.
            If Not Tr Is Nothing Then
                trbEdit.AXE.H2 = Tr.AXE.H2
                trbEdit.Dia_project = Tr.Dia_project
            ElseIf Not Tn Is Nothing Then
                trbEdit.AXE.H2 = Tn.AXE.H2
                trbEdit.Dia_project = Tn.Dia_project
            End If

            ' Reassigning SelectedObject makes the property grid show the changed values.
            PropObj.SelectedObject = trbEdit
            GoTo FINSECTO_PROCESS
        End If
        '==================================================================================================

        FlStrartSecSelExistForTruba = (pName = "SEL_SEC_EXIST")
        FlStrartSecSelExistForDefault = (pName = "SEL_SEC_DEFAULT")
        FlStrartSecSelEditAll = (pName = "SEL_SEC_EDIT")        'запсук  вкладки «Изменить правое и левое сечение»
        FlStrartSecSelEditLeft = (pName = "SEL_SEC_EDIT_L")     'запсук  вкладки «Изменить левое сечение»
        FlStrartSecSelEditRight = (pName = "SEL_SEC_EDIT_R")    'запсук  вкладки «Изменить правое сечение»

        '====================================================================================================

        'Присвоение сечений
        If FlStrartSecSelEditLeft Or FlStrartSecSelEditAll Then
            ' Edit-left and edit-all load SL into SecL and clear SecR; edit-right loads SR and
            ' clears SecL, so only one side is pre-filled.
            SecL = SL
        End If
        If FlStrartSecSelEditRight Then
            SecR = SR
        End If
        If FlStrartSecSelEditLeft Or FlStrartSecSelEditAll Then
            SecR = Nothing
        End If
        If FlStrartSecSelEditRight Then
            SecL = Nothing
        End If

        ' The shared flag is True when any of the five selection modes was requested.
        psm_Vars.callSelectSecForTruba = FlStrartSecSelEditLeft Or FlStrartSecSelEditAll Or FlStrartSecSelEditRight Or FlStrartSecSelExistForDefault Or FlStrartSecSelExistForTruba

        If psm_Vars.callSelectSecForTruba Then
            Call SetStatusConrol(True)

            ' Both filter passes run, False first, then True.
            Call SelectSecFiletr(False)
            Call SelectSecFiletr(True)

            ' Starting a selection mode skips the final save and hides the plan if it is shown.
            FL_COMMON_COMM = False
            If planShow.Checked Then PlanVisible(False)
        End If


FINSECTO_PROCESS:
        ' Reached by falling through and by every GoTo, so picket picking works on all route
        ' kinds; the form is hidden while the command runs and shown again afterwards.
        If Str_FindSubStr(pName, "SEL_PIK_EXIST", True, 0) Then
            Me.Hide()
            ObjAcCmd.COMM_SELECT_PIKET(trbEdit)
            Me.Show()
        End If

        ' Saves main data first, then segment data.
        If FL_COMMON_COMM Then
            ActiveTrassa.SaveLocal_MainData()
            ActiveTrassa.SaveLocal_Data_Segments(True, True)
        End If



    End Sub


#End Region

    ''' <summary>
    ''' Labels the height step at each joint: the absolute difference between the previous segment's
    ''' end height and the next segment's start height; starting at 1 means fewer than two segments
    ''' draw nothing.
    ''' </summary>
    Private Sub Picture_Project_DrawTrubDY(ByVal gr As Graphics)

        For i = 1 To ActiveTrassa.Trubs.Count - 1
            Dim HP As Double = ActiveTrassa.Trubs.Item(i - 1).AXE.base.H1.H
            Dim HN As Double = ActiveTrassa.Trubs.Item(i).AXE.H1.H
            Dim d As descrH = New descrH(Math.Abs(HP - HN), "не определен")
            ' The label sits 0.1 left of the scaled joint X and 0.5 below the lower of the two
            ' heights, rotated by about π/2.
            Dim p As piket = New piket(((ActiveTrassa.Trubs.Item(i).AXE.x * ActiveTrassa.ms.X) - 0.1), Math.Min(HP, HN) - 0.5, Nothing, Nothing, Nothing, Nothing, "")
            ' Steps that round to 0.00 are skipped; e.g. 0.004 is not drawn, while 0.006 shows as
            ' 0.01.
            If Math.Round(d.H, 2) > 0 Then
                _DrawText_(p, StdVal_ToString(d.H, "#0.00"), 0, gr, BF.Font, 1.5707964F, 0, False, False, False, 0.0F, Nothing, False, False, Nothing, False, Nothing, False)
            End If
        Next

    End Sub

    ''' <summary>
    ''' For self-flow routes with a first relief line, labels depth below ground (ground height
    ''' minus pipe height) at each segment start and at the end of the last segment, 0.3 above the
    ''' ground.
    ''' </summary>
    Private Sub Picture_Project_DrawZalCol(ByVal gr As Graphics)

        If Not ActiveTrassa.IsSamotek Then Exit Sub


        Dim ms As Double = ActiveTrassa.ms.X

        Dim H As piket
        Dim x As Double
        Dim hz As descrH
        Dim d As piket

        Dim hp As descrH
        Dim dp As piket

        Dim hn As descrH
        Dim dn As piket
        Dim nx As Double

        If Not ActiveTrassa.RelefLines(0) Is Nothing Then

            'Цикл по трубам
            For i = 0 To ActiveTrassa.Trubs.Count - 1
                x = ActiveTrassa.Trubs.Item(i).AXE.X
                ' Ground height is looked up at the scaled start X; when none is found the start
                ' label is skipped, but the last segment's end label can still be drawn.
                H = ActiveTrassa.RelefLines(0).pGetCurrentH(x * ms, False)
                If Not H Is Nothing Then

                    'Слева
                    If i = 0 Then
                        d = New piket(ActiveTrassa.Trubs.Item(i).AXE.X * ms, H.H1.H + 0.3, Nothing, Nothing, Nothing, Nothing, "")
                        hz = New descrH(H.H1.H - ActiveTrassa.Trubs.Item(i).AXE.H1.H, "не определен")
                        _DrawText_(d, StdVal_ToString(hz.H, "#0.00"), 0, gr, BF.Font, 1.5707964F, 0, False, False, False, 0.0F, Nothing, False, False, Nothing, False, Nothing, False)
                    End If
                    If i > 0 Then
                        dp = New piket(ActiveTrassa.Trubs.Item(i).AXE.X * ms, H.H1.H + 0.3, Nothing, Nothing, Nothing, Nothing, "")
                        ' At inner joints the lower of the previous end and this start is used,
                        ' giving the greater depth; e.g. ground 105.20 with ends 102.00 and 101.80
                        ' shows 3.40.
                        hp = New descrH(H.H1.H - Math.Min(ActiveTrassa.Trubs.Item(i - 1).AXE.base.H1.H, ActiveTrassa.Trubs.Item(i).AXE.H1.H), "не определен")
                        _DrawText_(dp, StdVal_ToString(hp.H, "#0.00"), 0, gr, BF.Font, 1.5707964F, 0, False, False, False, 0.0F, Nothing, False, False, Nothing, False, Nothing, False)
                    End If
                End If

                'Справа
                If i = ActiveTrassa.Trubs.Count - 1 Then
                    ' The end label uses the relief line's Lastbase height, not a lookup at the
                    ' segment end X.
                    If Not ActiveTrassa.RelefLines(0).Lastbase Is Nothing Then
                        nx = ActiveTrassa.RelefLines(0).Lastbase.H1.H
                        dn = New piket(ActiveTrassa.Trubs.Item(i).AXE.base.X * ms, nx + 0.3, Nothing, Nothing, Nothing, Nothing, "")
                        hn = New descrH(nx - ActiveTrassa.Trubs.Item(i).AXE.base.H1.H, "не определен")
                        _DrawText_(dn, StdVal_ToString(hn.H, "#0.00"), 0, gr, BF.Font, 1.5707964F, 0, False, False, False, 0.0F, Nothing, False, False, Nothing, False, Nothing, False)
                    End If
                End If

            Next
        End If
    End Sub



End Class
