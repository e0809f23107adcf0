' Part of the main profile window that handles startup, activation and the periodic redraw. The
' constructor builds the controls, and Form1_Load then reads settings (through PSM_INIT when
' FromExeLoad is True), builds the well catalogs from the "ЭЛЕМЕНТЫ ДЛЯ КОЛОДЦЕВ" database
' catalog, sets category tags and reload-menu checks, and starts TmrAutoLoad. Activated starts
' TmrRedraw and TmrPlan and Deactivate stops them. Each tick turns its timer off before working
' and back on afterwards. The mouse helpers turn a screen x into a station with
' Picture_Sys_PointToPiket and search the pipes of psm_Vars.ActiveTrassa, whose span runs from
' AXE.x to AXE.base.x. All of them share state through psm_Vars.
Imports psm_atm ' = Библиотека xATM.dll. Здесь находятся базовые классы программы (point3D, polyline3D...) и функции для работы с ними.
Imports psm_dc ' = Библиотека для работы с устройствами вывода: Windows, Plotter, acad....
Imports obmevel.psm_knl 'Библиотека описаний основых типов приложения. polyPSMLine3D, PSM_Profile и тд.
Imports obmevel.DrawTmp.Colodec
Imports obmevel.PSM_SPEC ' пространство имен для диалога спецификации
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.PSM_BD
Imports obmevel.psm_knl.psm_user_check
Imports System.Math

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    '-------- Глобальные переменные и константы------

    ''' <summary>  Объекты отрисовки </summary>
#Region "9. Объекты отрисовки "

    Public WithEvents ToolStripButton32 As System.Windows.Forms.ToolStripButton

#End Region

    ''' <summary> Инициалмизация констант и переменных </summary>
#Region "14. Г Л О Б А Л Ь Н Ы Е    П Е Р Е М Е Н Н Ы Е"

    Public TrgPikets As New arrPikets 'psm_knl.psm_Kernel.

    Public TextRects As New arrPikets

    ''' <summary>Колодец (труба) слева от выделенного в профиле объекта; Coltrb2 - справа</summary>
    Dim Coltrb1 As Communic = Nothing
    ''' <summary> CheckBox  в секторе дерева </summary>
    Dim ch As New CheckBox
    ''' <summary>  Мин срез диаметров по решению </summary>
    Public Dmin As Integer = 0
    ''' <summary>  Макс срез диаметров по решению </summary>
    Public Dmax As Integer = 0

    Public EditSec As Boolean = False ' Код трубы панели от  Canvas или statusCH

    Dim Curr_UR As psm_atm.obmevel.psm_point2d = Nothing

    ''' <summary> Вспомогательный объект - активный индекс colPoints </summary>
    Public ActivePosIndex As Integer = -1

#End Region



    ''' <summary>
    ''' The controls are created first and init_vars runs after them. No settings are read here:
    ''' PSM_INIT is called from Form1_Load, and only when FromExeLoad is True.
    ''' </summary>
    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        ' Добавьте все инициалзированные действия после вызова InitializeComponent().
        InitializeComponent()
        init_vars()

    End Sub


#Region "Обмен данными между панелями"

    ''' <summary>
    ''' The list is cleared when it holds exactly 100 items, before the new one is added, so it
    ''' always keeps between 1 and 100 entries. For example, the 101st message empties the list and
    ''' becomes its only item.
    ''' </summary>
    Sub Lst_Comms_Add(str As String)
        If LstComms.Items.Count = 100 Then LstComms.Items.Clear()
        LstComms.Items.Add(str)
    End Sub

#End Region

#Region "Управление панелями"
    ''' <summary>
    ''' Redrawing restarts on every activation, and the plan timer restarts only while planShow is
    ''' checked. Each title step has its own Try, so a step that fails keeps the text set before it.
    ''' The order name is assigned after the offline mode, so it takes precedence over it.
    ''' </summary>
    Private Sub FrmMain_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        TmrRedraw.Enabled = True
        If planShow.Checked = True Then TmrPlan.Enabled = True
        If psm_Vars.ActiveTrassaIndex <> -1 AndAlso ActiveCAT = "Проектные решения" Then
            SelectNodeByTrassaActiveIndex()
        End If
        Dim strStateWorkerState As String = "режим: не определен"

        Try
            If ObjAcfNet.acadnet_Plan_isWorkState = 2 Then strStateWorkerState = "режим: автономный"
        Catch ex As Exception
        End Try

        Try
            If Trim(psm_Vars.CURR_PLAN_ZAKAZ) <> "" Then strStateWorkerState = "Заказ: " & psm_Vars.CURR_PLAN_ZAKAZ
        Catch ex As Exception

        End Try


        Try
            Me.Text = "Профиль [" + strStateWorkerState & "; " & psm_Vars.__GetFullNameActiveDocument() & "]"
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Win32 applies SetLayeredWindowAttributes only to windows that carry WS_EX_LAYERED, so the
    ''' style is set first.
    ''' </summary>
    Private Sub Transparent(ByVal x As Byte)
        Dim nHwnd As IntPtr 'hendl 
        Dim nCurValue As Long

        nHwnd = Me.Handle
        'Extended styles
        nCurValue = GetWindowLong(nHwnd, GWL_EXSTYLE)
        ' The existing extended style bits are OR-ed in, so the other bits are kept.
        SetWindowLong(nHwnd, GWL_EXSTYLE, nCurValue Or WS_EX_LAYERED)
        ' With LWA_ALPHA, x is the opacity of the whole window: 0 is fully transparent and
        ' 255 is opaque.
        SetLayeredWindowAttributes(nHwnd, 0, x, LWA_ALPHA)

    End Sub

    ''' <summary>
    ''' sys_load_oShtamps is outside the Try, so its errors reach the caller. If sys_Load_Settings
    ''' throws, trb_Maters and psmSettingsLocal are skipped and only DEFAULT_FONT_NAME is set.
    ''' LOAD_DB runs in every case when the command panel exists.
    ''' </summary>
    Sub PSM_INIT()
        psm_Vars.oSHT = sys_load_oShtamps()
        Try
            psm_Vars.psmSettings = sys_Load_Settings()
            psm_Vars.trb_Maters = New List(Of String)
            psm_Vars.psmSettingsLocal = sys_Load_SettingsLocal()
        Catch ex As Exception
            psm_Vars.DEFAULT_FONT_NAME = psm_User.functions.GetActualFontName ' Устанавливаю DEFAULT_FONT
        End Try


        If ObjAcCmdPanel IsNot Nothing Then ObjAcCmdPanel.LOAD_DB()

    End Sub



    Private Sub Create_Process()
    End Sub

    ''' <summary>
    ''' Repeats the visibility update that TmrRedraw_Tick performs and then redraws. The loop is
    ''' left only when the form is minimized and no route is active.
    ''' </summary>
    Private Sub MAIN_REDRAW()
        Do
            Dim T1 As Boolean = If(psm_Vars.ActiveTrassaIndex = -1, False, True)
            If Me.WindowState = FormWindowState.Minimized And T1 = False Then
                Return
            End If
            LSelectObj.Visible = (psm_Vars.ActiveTrassaIndex > -1)
            sol3dWarn.Visible = False

            If psm_Vars.ActiveTrassa IsNot Nothing Then
                Dim showSol3dWarn As Boolean = False
                ' The warning is shown when AutoUpdate is neither of the two listed modes and the
                ' route has both an order name and a last-edit mark. For example, AutoUpdate ""
                ' with ZakName "A" and flLastEdit "x" gives True. VB And evaluates every operand.
                showSol3dWarn = (psm_Vars.ActiveTrassa.AutoUpdate <> "Обновлять автоматически (при каждом изменении сети)" And
                                  psm_Vars.ActiveTrassa.AutoUpdate <> "Обновлять по команде с панели") And psm_Vars.ActiveTrassa.ZakName <> "" And psm_Vars.ActiveTrassa.flLastEdit <> ""
                sol3dWarn.Visible = showSol3dWarn And psm_Vars.ActiveTrassaIndex <> -1


                ' The panel is hidden when no edited crossing id is set ("-1" or blank). Otherwise
                ' its visibility is left as it was, because this code only hides it.
                If psm_Vars.ActiveTrassa.GetEditPeresID = "-1" Or (psm_Vars.ActiveTrassa.GetEditPeresID.Trim = "") Then
                    multiEdit.Visible = False
                End If
            Else
                multiEdit.Visible = False
            End If
            Picture_Sys_Draw_Any(psm_Vars.Fl_Remote_Trassa)
        Loop
    End Sub


    ''' <summary>
    ''' Stops both timers so nothing redraws while another window is active, and restores the
    ''' category tags to the values Form1_Load gives them. Activated restarts the timers.
    ''' </summary>
    Private Sub FrmMain_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        Cat_Solutions.Tag = "Проектные решения"
        optFind.Tag = "Проектные решения"
        Cat_Secs.Tag = "Конструкции поперечников"
        Cat_Plans.Tag = "Планы сетей"
        Cat_Settings.Tag = "Настройки"
        Cat_DataBase.Tag = "База данных материалов"
        Cat_Shapes.Tag = "Шапки профильных таблиц"
        Cat_loaders.Tag = "Исходные данные"
        Cat_OSN.Tag = "Основные штампы"
        TmrRedraw.Enabled = False
        TmrPlan.Enabled = False

    End Sub

    Public Shared Sub QUERY_CLOSE_LIC()
    End Sub

    Private Sub FrmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        QUERY_CLOSE_LIC()
    End Sub


#End Region

    ''' <summary> Загрузка </summary>
#Region "2. Загрузка"

    ''' <summary>
    ''' The tree colour and PERES_2 are read before PSM_INIT, while the canvas colours further down
    ''' are read after it. So when FromExeLoad is True, only the canvas colours come from the
    ''' freshly loaded settings.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StatusLicMonitor()

        If psm_Vars.psmSettings IsNot Nothing Then
            dTree.BackColor = psm_Vars.psmSettings.foneBackColorList
            ToolStripMenuItem1.Checked = psm_Vars.psmSettings.PERES_2
        End If

        PeresCount.Text = ""
        txtTimerLoad.Text = ""
        If FromExeLoad = True Then
            PSM_INIT()
        End If

        If psm_Vars.psmSettings IsNot Nothing Then
            pBox.BackColor = psm_Vars.psmSettings.foneBackColor
            SecpBox.BackColor = psm_Vars.psmSettings.foneBackColor
            psm_Vars.BRUSH_PLAN = New Drawing.SolidBrush(psm_Vars.psmSettings.foneBackColor)

        End If

        ' If this lookup yields Nothing, every pass of the loop below throws on
        ' dbColod.RecordsCatalog. Each pass then shows "Ошибка: 67" and leaves its cat_cols slot
        ' unset.
        Dim dbColod As psm_knl.psm_dbCatalog = psm_knl.psm_user.functions.Get_DB_Catalog_ByName("ЭЛЕМЕНТЫ ДЛЯ КОЛОДЦЕВ")

        ' These arrays are parallel by index. Pass i pairs a subcatalog name with the caption at
        ' the same index and fills cat_cols(i), so cat_cols needs at least three slots. For
        ' example, i = 1 puts "Колодцы водосточные" with "Дождевая канализация" into cat_cols(1).
        Dim arrlsColod() As String = {"Колодцы водопроводные", "Колодцы водосточные", "Колодцы канализационные"}
        Dim arrlsContentColod() As String = {"ВГ-12:140: 198: 13" + vbLf, "ВС-12:140: 198: 13" + vbLf, "КЛ-12:140: 198: 13" + vbLf}
        Dim arrlsContentColod_Head() As String = {"Водопровод", "Дождевая канализация", "Бытовая канализация"}
        For i As Integer = 0 To arrlsColod.Length - 1
            Dim str As String = arrlsColod(i)
            '----Дополняем таблицы об элементах для колодцев
            Try
                Dim dbtmp_ColodecElements As String = psm_knl.psm_user.functions.Get_DB_SubCatalog_ByName(str, dbColod.RecordsCatalog)

                ' A missing subcatalog comes back as an empty string. An empty subcatalog is then
                ' added, and the whole database is saved to the settings file only when AddCatalog
                ' reports success.
                If dbtmp_ColodecElements = "" Then
                    dbtmp_ColodecElements = ""
                    If dbColod.AddCatalog(str, dbtmp_ColodecElements) = True Then
                        psm_Vars.GlobalDB_.SaveToFile(psm_Global.psm_Vars.psmSettings.GlobalFileNameDataBase)
                    End If

                End If
                ' Records are split on line feeds. An empty subcatalog splits into one blank
                ' element, and a trailing line feed adds a final blank element.
                Dim arrTmp_dbColElements() As String = dbtmp_ColodecElements.Split(vbLf)
                psm_Global.psm_Vars.cat_cols(i) = New ColodCatalog(str, arrTmp_dbColElements, arrlsContentColod_Head(i))


            Catch ex As Exception
                MessageBox.Show("Ошибка: 67 " & ex.Message)
            End Try
        Next


        '----Дополняем таблицы об элементах для колодцев
        If dbColod IsNot Nothing Then
            ' Unlike the loop above, these two subcatalogs are not created when they are absent.
            ' This block also has no Try, so a failing lookup ends Load early.
            Dim dbtmp_ColodecElements_KKN As String = psm_knl.psm_user.functions.Get_DB_SubCatalog_ByName("Колодцы кабельной канализации", dbColod.RecordsCatalog)

            Dim arrTmp_dbColElementsKCN() As String = dbtmp_ColodecElements_KKN.Split(vbLf)
            psm_Vars.db_Colodec_catalogKKN = New ColodCatalog("Колодцы кабельной канализации", arrTmp_dbColElementsKCN, "Кабельная канализация")


            Dim dbtmp_ColodecElements_TEL As String = psm_knl.psm_user.functions.Get_DB_SubCatalog_ByName("Колодцы для сетей связи", dbColod.RecordsCatalog)
            Dim arrTmp_dbColElementsTEL() As String = dbtmp_ColodecElements_TEL.Split(vbLf)
            psm_Vars.db_Colodec_catalogTEL = New ColodCatalog("Колодцы для сетей связи", arrTmp_dbColElementsTEL, "Телефонная канализация")
        End If

        SetWinPos()
        Tool_Sec.Visible = False

        Cat_Solutions.Tag = "Проектные решения"
        optFind.Tag = "Проектные решения"
        Cat_Secs.Tag = "Конструкции поперечников"
        Cat_Plans.Tag = "Планы сетей"
        Cat_Settings.Tag = "Настройки"
        Cat_DataBase.Tag = "База данных материалов"
        Cat_Shapes.Tag = "Шапки профильных таблиц"
        Cat_loaders.Tag = "Исходные данные"
        Cat_OSN.Tag = "Основные штампы"
        psm_Vars.CAT_CURR = "Проектные решения"
        sec_bk.Tag = "в грунте."
        sec_kan.Tag = "в канале засыпном."
        sec_kan_op.Tag = "в канале на опорах."
        sec_FBS.Tag = "на поверхности на ФБС."
        LSelectObj.Text = ""
        psm_Vars.ActiveSecIndex = -1
        ' The current splitter position is saved in BUF_HPANEL before the splitter is pushed
        ' toward the far edge.
        BUF_HPANEL = Split_box_win_23_09.SplitterDistance
        Split_box_win_23_09.SplitterDistance = 10000

        Picture_Sys_SetSizeWindowOut()
        ResetActiveAllIndex(True)

        Picture_Sys_Draw_Clear()

        Dim visibleServiseFlag As Boolean

        Try
            ' "Да" shows the service group and any other value hides it. If the settings are
            ' Nothing, the access throws and the group is shown.
            visibleServiseFlag = psm_Global.psm_Vars.psmSettings.ShowPan = "Да"
            setVisServiceGroupe(visibleServiseFlag)
        Catch ex As Exception
            setVisServiceGroupe(True)
        End Try

        If psm_Global.psm_Vars.psmSettings IsNot Nothing Then
            ' The flags map by position onto the six menu items. An item with no matching flag
            ' hits the Catch and is checked. For example, with four flags reload_ex and reload_dor
            ' end up checked.
            Dim aFLsMenu() As Boolean = psm_atm.psm_sys.Sys_Str_GetFlagsFromString(psm_Global.psm_Vars.psmSettings.RELOADMODE)
            Dim mas_menuItem() As ToolStripMenuItem = New ToolStripMenuItem() {reload_all, reload_blk, reload_red, reload_pr, reload_ex, reload_dor}
            If aFLsMenu IsNot Nothing Then
                For i As Integer = 0 To mas_menuItem.Length - 1
                    Try
                        mas_menuItem(i).Checked = aFLsMenu(i)
                    Catch ex As Exception
                        mas_menuItem(i).Checked = True
                    End Try
                Next

            End If

        End If
        ' Auto-load starts only after the catalogs, tags and menus are ready.
        TmrAutoLoad.Enabled = True
        Create_Process()

    End Sub


#End Region


#Region "Управление отрисовкой"

    ''' <summary>
    ''' The wheel delta is passed to Picture_Sys_Scale through ScaleDelta. When the plan does not
    ''' have focus, the three fonts are rebuilt at the new scale mas_Global.
    ''' </summary>
    Private Sub FrmMain_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyBase.MouseWheel
        ScaleDelta = e.Delta
        Picture_Sys_Scale()
        If FocusedPLan = False Then

            If gkfnt IsNot Nothing Then gkfnt.Dispose()
            If gkfnt_mini IsNot Nothing Then gkfnt_mini.Dispose()
            If gkfnt_MIP IsNot Nothing Then gkfnt_MIP.Dispose()


            Dim hptxt As Double = gHtxt
            Try
                ' CDbl follows the current culture, so the text is tried with a dot first, then
                ' with a comma. If both fail or the settings are not loaded, the panel's own text
                ' height gHtxt is kept, so new fonts replace the disposed ones.
                hptxt = CDbl((psm_Global.psm_Vars.psmSettings.acadHtxt).Replace(",", "."))
            Catch ex As Exception
                Try
                    hptxt = CDbl((psm_Global.psm_Vars.psmSettings.acadHtxt).Replace(".", ","))
                Catch
                End Try
            End Try

            Try
                ' Sizes are pixels derived from the text height and the scale. For example, hptxt
                ' 2.5 and mas_Global 10 give 25 px, a mini font of 5 px and an MIP font of 50 px.
                ' Font rejects a size of zero or less, and the Try absorbs that error.
                gkfnt = New Font(psm_Vars.DEFAULT_FONT_NAME, CSng(hptxt * CSng(mas_Global)), FontStyle.Regular, GraphicsUnit.Pixel)

                gkfnt_mini = New Font(psm_Vars.DEFAULT_FONT_NAME, CSng(hptxt * CSng(mas_Global) / 5), FontStyle.Regular, GraphicsUnit.Pixel)
            Catch ex As Exception

            End Try

            Try
                gkfnt_MIP = New Font(psm_Vars.DEFAULT_FONT_NAME, CSng(2 * hptxt * CSng(mas_Global)), FontStyle.Regular, GraphicsUnit.Pixel)
            Catch ex As Exception
            End Try
        End If

    End Sub

#End Region

#Region "Обработка пользовательских событий"
    Private Sub pBox_DoubleClick(sender As Object, e As EventArgs) Handles pBox.DoubleClick

    End Sub


    ''' <summary>
    ''' Leaving the canvas turns off both point-input toggles, so point input does not continue on
    ''' return.
    ''' </summary>
    Private Sub pbox_LostFocus(sender As Object, e As EventArgs) Handles pBox.LostFocus
        tbInPnt.Checked = False
        TbInPnt_withoutColod.Checked = False
    End Sub


    Private Sub pbox_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pBox.Paint

    End Sub

#End Region

    ''' <summary>
    ''' The timer is off while a tick runs. It is turned back on only at the end and only if the
    ''' form is visible. A minimized form returns with the timer off until Activated turns it on
    ''' again.
    ''' </summary>
    Private Sub TmrRedraw_Tick(sender As Object, e As System.EventArgs) Handles TmrRedraw.Tick
        TmrRedraw.Enabled = False
        Try
            SetPositionText()
        Catch ex As Exception
        End Try

        If Me.WindowState = FormWindowState.Minimized Then TmrRedraw.Enabled = False : Return
        Try

            Dim T1 As Boolean = If(psm_Vars.ActiveTrassaIndex = -1, False, True)
            If Me.WindowState = FormWindowState.Minimized And T1 = False Then
                Return
            End If
            LSelectObj.Visible = (psm_Vars.ActiveTrassaIndex > -1)
            sol3dWarn.Visible = False

            If psm_Vars.ActiveTrassa IsNot Nothing Then
                Dim showSol3dWarn As Boolean = False
                showSol3dWarn = (psm_Vars.ActiveTrassa.AutoUpdate <> "Обновлять автоматически (при каждом изменении сети)" And
                                  psm_Vars.ActiveTrassa.AutoUpdate <> "Обновлять по команде с панели") And psm_Vars.ActiveTrassa.ZakName <> "" And psm_Vars.ActiveTrassa.flLastEdit <> ""
                sol3dWarn.Visible = showSol3dWarn And psm_Vars.ActiveTrassaIndex <> -1


                If psm_Vars.ActiveTrassa.GetEditPeresID = "-1" Or (psm_Vars.ActiveTrassa.GetEditPeresID.Trim = "") Then

                    multiEdit.Visible = False
                End If
            Else
                If multiEdit IsNot Nothing Then multiEdit.Visible = False
            End If
        Catch ex As Exception
            ' Any error in the visibility update is shown in the title, and drawing still
            ' proceeds.
            Me.Text = "Ошибка 203:" & ex.Message
        End Try

        ' This call is outside any Try, so an exception here leaves TmrRedraw off.
        Picture_Sys_Draw_Any(psm_Vars.Fl_Remote_Trassa)
        If Me.Visible Then TmrRedraw.Enabled = True
    End Sub

#Region "11. Перерисовка проекции трассы"
    ''' <summary>
    ''' Runs one plan redraw and keeps repeating only while planShow is checked. Unchecking it stops
    ''' the cycle after the current tick.
    ''' </summary>
    Private Sub TmrPlan_Tick(sender As Object, e As EventArgs) Handles TmrPlan.Tick
        TmrPlan.Enabled = False

        Picture_sys_draw_plan()
        If planShow.Checked = True Then TmrPlan.Enabled = True
    End Sub

    ''' <summary>
    ''' Only the x of the pointer matters, so y is 0. Returns the first pipe whose span contains the
    ''' station, ends included, or -1 when none does. For example, with spans 0–12.5 and 12.5–30, x
    ''' = 12.5 returns 0. ActiveTrassa must not be Nothing.
    ''' </summary>
    Private Function GetCurrentIndexTrub(ByVal xmouse As Integer) As Integer
        Dim North As piket = Me.Picture_Sys_PointToPiket(New Point(xmouse, 0), True)

        With psm_Vars.ActiveTrassa.Trubs

            For i As Integer = 0 To .Count - 1
                If North.x >= .Item(i).AXE.x And North.x <= .Item(i).AXE.base.x Then
                    Return i
                End If
            Next
        End With
        Return -1
    End Function


    ''' <summary>
    ''' Clears every pipe's selection and activeIndexNode, then selects the first pipe under the
    ''' pointer and returns True. When no pipe matches, it falls through to the Function default of
    ''' False.
    ''' </summary>
    Private Function Project_Analize_IntervalTrubs(ByVal xmouse As Integer) As Boolean

        activeIndexNode = -1
        If psm_Vars.ActiveTrassaIndex = -1 Then Return False
        Dim North As piket = Me.Picture_Sys_PointToPiket(New Point(xmouse, 0), True)

        With psm_Vars.ActiveTrassa.Trubs

            For i As Integer = 0 To .Count - 1
                .Item(i).Selected = False
            Next
            For i As Integer = 0 To .Count - 1
                If North.x >= .Item(i).AXE.x And North.x <= .Item(i).AXE.base.x Then
                    .Item(i).Selected = True
                    Dim Diam1 As Integer = 0
                    Try
                        ' cDia is in millimetres and divided by 1000 below, so cDia 1000 gives a
                        ' 1.0 m snap radius. A missing well leaves the diameter 0, and then no
                        ' node is snapped.
                        Diam1 = (.Item(i).dtColLeft.cDia)
                    Catch ex As Exception
                    End Try


                    Dim Diam2 As Integer = 0

                    Try
                        Diam2 = (.Item(i).dtColLeft.cDia)
                    Catch ex As Exception

                    End Try
                    Dim tmpLocal_DIAM1_MS As Double = Diam1 / 1000
                    Dim tmpLocal_DIAM2_MS As Double = Diam2 / 1000


                    Dim sx1 As Double = Abs(.Item(i).AXE.x - North.x)
                    Dim sx2 As Double = Abs(.Item(i).AXE.base.x - North.x)
                    ' The pointer snaps to a node when it lies within the radius of a pipe end.
                    ' For example, 0.4 m from the start with a radius of 1.0 m sets ModeMove 5 and
                    ' node i. The end test runs second, so it wins when both ends are within
                    ' reach.
                    If sx1 < tmpLocal_DIAM1_MS Or sx2 < tmpLocal_DIAM2_MS Then

                        ModeMove = 5 ' Режим мышки
                        If sx1 < tmpLocal_DIAM1_MS Then activeIndexNode = i
                        If sx2 < tmpLocal_DIAM2_MS Then activeIndexNode = i + 1
                    End If
                    Return True

                End If
            Next

        End With

    End Function


    ''' <summary>
    ''' Every pipe whose span contains the station toggles, not just the first, so at a shared node
    ''' both neighbours flip. While btnLock is checked, the lock flag toggles too and the segments
    ''' are saved once for each matching pipe.
    ''' </summary>
    Private Sub Project_Selection_PutGet(ByVal xmouse As Integer)
        If psm_Vars.ActiveTrassaIndex = -1 Then Return
        Dim North As piket = Me.Picture_Sys_PointToPiket(New Point(xmouse, 0), True)

        With psm_Vars.ActiveTrassa.Trubs

            For i As Integer = 0 To .Count - 1
                If North.x >= .Item(i).AXE.x And North.x <= .Item(i).AXE.base.x Then
                    .Item(i).Selected = Not (.Item(i).Selected)

                    If btnLock.Checked Then
                        .Item(i).isLock = Not (.Item(i).isLock)
                        psm_Vars.ActiveTrassa.SaveLocal_Data_Segments(True, True)
                    End If

                End If
            Next
        End With

    End Sub


#End Region



End Class
