' Works out and stores the assembly of prefabricated well parts for gravity-network wells, and
' opens the main panel window for the active drawing. PSM_SHOW_MAIN and Get_ActiveFile share the
' global work document and settings, so the document is expected to be captured before the panel
' is shown. COMM_COLODEC_AUTO_CALC passes each selected pipe to Select_data_colodec. That function
' turns ground and pipe levels into a ring count, builds the part list from the marks and sizes in
' Select_Gabarit_Name, and writes the result into the pipe's well data. The trassa is saved only
' when at least one well was filled.
Imports obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_acad_Global
Imports obmevel.psm_knl.psm_colodec_konstructor

Imports Autodesk.AutoCAD.DatabaseServices

Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices


Namespace PanelCommands
Partial Public Class Commander
    ''' <summary>
    ''' Holds a named list of piket records. The constructor sets only Name, so recs stays Nothing
    ''' until a caller assigns it.
    ''' </summary>
    Public Class GEO_TABLE
        Public Property recs As List(Of piket)
        Public Property Name As String
        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>
    ''' AddDocEvent only re-captures the active document through Get_ActiveFile, and the
    ''' unknown-command handler does nothing.
    ''' </summary>
    Public Class cls_Events
        Sub AddDocEvent()
            Get_ActiveFile()
        End Sub
        Public Sub acDoc_UnknownCommand(ByVal sender As Object,
        ByVal arg As HostMgd.ApplicationServices.UnknownCommandEventArgs)
        End Sub
    End Class

    ''' <summary>
    ''' Sets the reload flag, loads libraries and usage statistics, and, when WithShow is set,
    ''' rebuilds the main form. Any failure outside the inner Try blocks ends up in the single
    ''' "Ошибка 159" message.
    ''' </summary>
    Public Shared Sub PSM_SHOW_MAIN(WithShow As Boolean, AsNewForm As Boolean, aExeLoad As Boolean)

        Try
            psm_Global.psm_Vars.FL_RELOD_DATA = False
            ' The reload flag is raised when no previous document name is stored. OldDocName is
            ' updated only in the branch that follows, so an empty name stays empty here.
            If (psm_Global.psm_Vars.OldDocName = "") Then psm_Global.psm_Vars.FL_RELOD_DATA = True
            If (psm_Global.psm_Vars.OldDocName <> "" And psm_Cmd.psm_commads._WorkDoc.Name <> psm_Global.psm_Vars.OldDocName) Then
                psm_Global.psm_Vars.FL_RELOD_DATA = True
                psm_Global.psm_Vars.OldDocName = psm_Cmd.psm_commads._WorkDoc.Name
            End If
            psm_Global.psm_Vars.psm_lib = psm_Cmd.psm_commads.COMM_XREC_LOAD_SECS_SOLUTION()
            psm_Global.psm_Vars.psm_lib_remote = psm_function_system.sys_Lib_Load()

            ' Statistic loading and saving errors are swallowed so they cannot stop the panel from
            ' opening.
            Try
                psm_Global.psm_Vars.uStat = psm_function_system.sys_Load_Statistic
                psm_Global.psm_Vars.uStat.SetEveDay()
                psm_Global.psm_Vars.uStat.SaveDataVersion()
            Catch ex As Exception
            End Try

            If WithShow Then
                ' Any existing form is closed and a new one is always created, so only one main
                ' panel is alive at a time.
                If (Not Fmain_ Is Nothing) Then Fmain_.Close()
                psm_acad_Global.Fmain_ = New FrmMain
                Fmain_.FromExeLoad = aExeLoad
                Dim left As Integer = 50
                Try
                    ' If reading the left position fails, WinPos falls back to the default
                    ' four-field string and left keeps 50.
                    left = psm_Global.psm_Vars.GetLeftSetting()
                Catch ex As Exception
                    psm_Global.psm_Vars.psmSettings.WinPos = "50:50:600:400"
                End Try

                If milania.psm_sys.isSetDefPositionWin(left, 70) Then
                    Try
                        ' Only the first colon-separated field is reset to 50, and the other three
                        ' are kept. A WinPos with fewer than four fields raises IndexOutOfRange on
                        ' p(3), and the catch then restores the default string without saving.
                        Dim p() As String = psm_Global.psm_Vars.psmSettings.WinPos.Split(":"c)
                        psm_Global.psm_Vars.psmSettings.WinPos = "50:" & p(1) & ":" & p(2) & ":" & p(3)
                        psm_Global.psm_Vars.psmSettings.Save()
                    Catch ex As Exception
                        psm_Global.psm_Vars.psmSettings.WinPos = "50:50:600:400"
                    End Try
                End If

                Fmain_.SetWinPos()
                Fmain_.Show()

                Try
                    ' Reparents the form window to the desktop through the Win32 SetParent call,
                    ' and failures are ignored.
                    SetParent(Fmain_.Handle, GetDesktopWindow())
                Catch ex As Exception
                End Try

                CType(Fmain_.LicMonitor, System.Windows.Forms.ToolStripButton).ToolTipText = psm_Global.psm_Vars.SRV_STATUS

                ' Panel1 is shown only when ShowCmd contains "Да" according to Str_FindSubStr.
                Fmain_.Panel1.Visible = Str_FindSubStr(psm_Global.psm_Vars.psmSettings.ShowCmd, "Да", True, 0)

            End If
        Catch ex As Exception
            psm_Msg_Box("Ошибка 159. " & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try
    End Sub

    Public Shared Sub move_to_ModelSpace(dc As Document, msgErr As String)
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when the document manager cannot be reached.
    ''' </summary>
    Public Shared Function acadnet_Document_GetActive() As Document
        Try
            Return HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False without touching the work document when IsCorrectUser reports a non-zero code.
    ''' </summary>
    Public Shared Function Get_ActiveFile() As Boolean
        If psm_sys.IsCorrectUser() <> 0 Then Return False

        Try
            psm_Cmd.psm_commads._WorkDoc = HostMgd.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            move_to_ModelSpace(psm_Cmd.psm_commads._WorkDoc, "Перейдите в пространство модели")
            ' With no active document, _WorkDoc is Nothing and reading IsReadOnly throws
            ' NullReferenceException, which routes control to the message and a False result.
            Dim docReadOnly As Boolean = psm_Cmd.psm_commads._WorkDoc.IsReadOnly
            Return True
        Catch ex As Exception
            psm_Msg_Box("Нет активного документа AutoCAD " & vbCrLf &
                        "или приложение не соответствует текущей версии AutoCAD." & vbCrLf &
                        "Обратитесь к разработчику." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Strips six fixed "\MLOCAL\..." segments with case-sensitive String.Replace. For example,
    ''' "C:\P\MLOCAL\AC\lib" becomes "C:\P\lib", while a lowercase "\mlocal\ac" is left unchanged.
    ''' </summary>
    Public Shared Function ReplaceROOT(Root As String) As String
        Root = Root.Replace("\MLOCAL\AC", "")
        Root = Root.Replace("\MLOCAL\OLD", "")
        Root = Root.Replace("\MLOCAL\BC", "")
        Root = Root.Replace("\MLOCAL\ZW", "")
        Root = Root.Replace("\MLOCAL\NC", "")
        Root = Root.Replace("\MLOCAL\GS", "")
        Return Root
    End Function

    ''' <summary>
    ''' Pairs a pipe with the names of its two end points for listing.
    ''' </summary>
    Public Class TrbInterval
        Public T1 As Communic
        Public Name1 As String
        Public Name2 As String
        Public Sub New(t1 As Communic)
            Me.T1 = t1
            Dim t2 As Communic = t1.GetNextTrb(1)

            ' Name2 comes from the next pipe's start point. At the last pipe there is no next
            ' pipe, so the pipe's own base point is used instead.
            Name1 = t1.AXE.NameHar1
            If t2 IsNot Nothing Then
                Name2 = t2.AXE.NameHar1
            Else
                Name2 = t1.AXE.base.NameHar1
            End If
        End Sub

        ''' <summary>
        ''' Delegates to the trassa's LEN_T1_T2, measuring from start up to this interval's pipe.
        ''' </summary>
        Public Function dist(start As Communic) As Double
            dist = start.MyTrassa.LEN_T1_T2(start, Me.T1)

        End Function

    End Class

    ''' <summary>
    ''' Plain holder for two entities that are handled as a pair.
    ''' </summary>
    Public Class Para3dPoly
        Public Obj1 As Entity
        Public Obj2 As Entity

        Public Sub New(_obj1 As Entity, _obj2 As Entity)
            Obj1 = _obj1
            Obj2 = _obj2
        End Sub
    End Class

    Partial Public Class AUTO_PODBOR_COL

        ''' <summary>
        ''' Builds 30 well variants (3 hspace values × 10 diameters) and shows them in the library
        ''' form for the active trassa's network type.
        ''' </summary>
        Public Shared Sub COMM_COLODEC_GENERATOR()
            'Вызов команды генерации элементов из TXT

            Dim hspaces() As Integer = {1000, 1500, 2000}
            Dim lkBox As New List(Of List(Of Colodec_Izdelie))
            Dim FuncName As New List(Of String)

            Dim FrmText = "Решения для Водостока"


            For Each hspace As Integer In hspaces
                Dim pDias() As Double = {600, 900, 1200, 1500, 1800, 2100, 2400, 2700, 3100, 3300}

                ' pDias holds Doubles but is iterated As Integer, so each value is converted,
                ' which is exact for these whole numbers.
                For Each pDia As Integer In pDias
                    Dim los As New List(Of Colodec_Izdelie)

                    Dim hdno As String = Select_Marka_DNO(hspace)

                    los.Add(New Colodec_Izdelie(1, hdno, Select_Gabarit_Name(hdno), 1, 0, "Днище", ""))

                    ' ks is indexed by i, so ringMount must have at most three entries. Its
                    ' entries give the ring counts for the "-9", "-6" and "-3" suffixes in that
                    ' order.
                    Dim ringMount() As Integer = COLODEC_RING_AUTO_CALC_900_600_300(pDia)
                    Dim index As Integer = 0
                    Dim ks() As String = {"-9", "-6", "-3"}
                    For i = 0 To ringMount.Length - 1
                        For j = 0 To ringMount(i) - 1
                            Dim hrg As String = Select_Marka_RING(hspace)
                            Dim name As String = hrg & ks(i)
                            ' Each ring gets the next index, and the offset slab after the loop
                            ' takes the index that follows the last ring.
                            los.Add(New Colodec_Izdelie(0, name, Select_Gabarit_Name(name), 3, index, hrg, ""))
                            index += 1
                        Next
                    Next

                    los.Add(New Colodec_Izdelie(4, Select_Marka_PP(hspace), Select_Gabarit_PP(hspace), 3, index, "Со смещением", ""))
                    los.Add(New Colodec_Izdelie(3, "KO-6", Select_Gabarit_Name("KO-6"), 5, 0, "Опорная плита", ""))

                    los.Add(New Colodec_Izdelie(5, "ЛЧ С (В125)", Select_Gabarit_Name("ЛЧ С (В125)"), 6, 0, "Тяжелые", ""))
                    los.Add(New Colodec_Izdelie(7, "КЛ-2", New Point(480, 140), 0, 0, "Лестница", ""))

                    ' For example, hspace 1500 and pDia 900 give "MK-15-9 (" plus the offset slab
                    ' mark plus ")", because / yields the Doubles 15 and 9.
                    Dim func_Name = "MK-" & hspace / 100 & "-" & pDia / 100 & " (" & Select_Marka_PP(hspace) & ")"

                    ' Sorting runs over the whole list, from index 0 to Count-1, before the list
                    ' is stored.
                    SortOrderDraw(los, 0, los.Count - 1)

                    lkBox.Add(los)
                    FuncName.Add(func_Name)

                Next

            Next

            Dim frmLi As New milania.FrmLibConstr(FrmText, lkBox, FuncName)
            frmLi.NetType = psm_Global.psm_Vars.ActiveTrassa.TypeComm
            frmLi.ShowDialog()

        End Sub

        ''' <summary>
        ''' Fills the wells of selected pipes only, and only on a gravity (samotek) trassa.
        ''' </summary>
        Public Shared Sub COMM_COLODEC_AUTO_CALC(trs As Trassa)
            'Расчет заполнения колодцев конструктивными элементами

            If trs Is Nothing Then Exit Sub
            If Not trs.IsSamotek(False) Then
                psm_Msg_Box("Команда только для самотечной сети!", MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End If

            If trs.Trubs Is Nothing Then Exit Sub

            Dim kol As Integer = 0

            For Each trb As Communic In trs.Trubs
                If trb.Selected Then
                    If Select_data_colodec(trb, False) Then kol = kol + 1
                    ' The last pipe has no next pipe, so its right-hand well is also filled here.
                    ' This way the end well of the trassa is counted once.
                    If trb.GetNextTrb(1) Is Nothing Then If Select_data_colodec(trb, True) Then kol = kol + 1
                End If
            Next

            If kol > 0 Then
                ' Saves only when at least one well changed. The message names ActiveTrassa rather
                ' than trs.
                trs.SaveLocal_Data_Segments(True, False, False)
                psm_Msg_Box("Подобраны конструктивные элементы для " & kol.ToString & " колодцев " & vbCrLf &
                    "трассы " & vbCrLf & psm_Global.psm_Vars.ActiveTrassa.SolutionName & "!", MsgBoxStyle.OkOnly, "ПС Профиль")
            End If


        End Sub

        ''' <summary>
        ''' Handles only the first pipe's left well, and the ByRef result is written back to
        ''' Trubs(0).
        ''' </summary>
        Public Shared Sub COMM_COLODEC_AUTO_CALC_RESH(trs As Trassa)
            'Расчет заполнения колодцев конструктивными элементами

            If trs Is Nothing Then Exit Sub
            If Not trs.IsSamotek(False) Then Exit Sub
            If trs.Trubs Is Nothing Then Exit Sub

            Dim trb As Communic = trs.Trubs(0)
            Dim bStat As Boolean = Select_data_colodec_resh(trb, False)
            trs.Trubs(0) = trb

            If bStat Then
                trs.SaveLocal_Data_Segments(True, False, False)
            End If

        End Sub
        ''' <summary>
        ''' Fixed-layout variant that always uses one "-9" ring and one "-3" ring, a fixed 260
        ''' clearance, and cast-iron top parts.
        ''' </summary>
        Public Shared Function Select_data_colodec_resh(ByRef trb As Communic, AsRight As Boolean) As Boolean
            If trb Is Nothing Then Return False
            If trb.MyTrassa Is Nothing Then Return False

            Dim clds As DataColdec
            ' IIf evaluates both arguments, so both dtColRight and dtColLeft are read whichever
            ' side is requested.
            clds = IIf(AsRight, trb.dtColRight, trb.dtColLeft)
            If clds Is Nothing Then Return False

            If AsRight = False Then
                If trb.LColVis = False Then
                    Return False
                End If
            Else
                If trb.RColVis = False Then
                    Return False
                End If
            End If

            ' A ground level of exactly 0 after rounding to two decimals means no well is filled.
            Dim zems As Double = Math.Round(trb.MyTrassa.Calc_Zem_Col(AsRight, trb, False), 2)
            If zems = 0 Then Return False

            Dim pDia As Integer = clds.cDia
            Dim pHspace As Integer = 350

            Dim hpiket As Double = Math.Round(IIf(AsRight, trb.AXE.base.H1.H, trb.AXE.H1.H), 2)

            If AsRight = False Then
                ' For the left well the lower of this pipe's start level and the previous pipe's
                ' end level is used, so the well reaches the deeper of the two inverts.
                Dim prevtrb As Communic = trb.GetPrevTrb(1)
                If prevtrb IsNot Nothing Then
                    hpiket = Math.Min(hpiket, Math.Round(prevtrb.AXE.base.H1.H, 2))
                End If
            End If

            Dim skb As Integer = 100
            Dim hgCol As Integer = (zems - hpiket) * 1000 + skb - pHspace

            Dim mountCol() As Integer = {1, 0, 1}     'Сборные железобетонные кольца(Пример, {1, 0, 1} - 1 кольцо 900, 0 колец 600 и 1 кольцо 300
            Dim WellHg As Integer = StdH(mountCol)

            Dim Zklch As Integer = 260

            Dim uslHplch As Double = (hpiket * 1000 - Zklch) / 1000

            Dim hPlanUPos As Integer = trb.GetProjectDia(False) / 2 + Zklch     'Смещение по вертикали Днища

            Dim marka_dno As String = Select_Marka_DNO(pDia)
            Dim los As New List(Of Colodec_Izdelie)
            los.Add(New Colodec_Izdelie(1, marka_dno, Select_Gabarit_Name(marka_dno), 1, 0, "Днище", ""))

            Dim index As Integer = 0
            Dim ks() As String = {"-9", "-6", "-3"}
            For i = 0 To mountCol.Length - 1
                For j = 0 To mountCol(i) - 1
                    Dim hrg As String = Select_Marka_RING(pDia)
                    Dim name As String = hrg & ks(i)
                    los.Add(New Colodec_Izdelie(0, name, Select_Gabarit_Name(name), 3, index, hrg, ""))
                    index += 1
                Next
            Next

            los.Add(New Colodec_Izdelie(3, "ОП-1д", New Point(1600, 250), 5, 0, "Опорная плита", ""))
            los.Add(New Colodec_Izdelie(5, "ДУ2-400", New Point(1200, 120), 6, 0, "Чугунные", ""))


            SortOrderDraw(los, 0, los.Count - 1)

            If los.Count > 0 Then
                ' Materials is replaced by a new list, so any other holder of the old list keeps
                ' the old parts.
                clds.Materials = New List(Of Colodec_Izdelie)
                clds.cZazor = Zklch

                clds.Materials.AddRange(los.ToArray)
                Return True
            End If

            Return False

        End Function
        ''' <summary>
        ''' Sizes a well from the ground and invert levels, converted from metres to millimetres,
        ''' and writes its parts and clearance into the pipe's left or right well data.
        ''' </summary>
        Public Shared Function Select_data_colodec(ByRef trb As Communic, AsRight As Boolean) As Boolean
            If trb Is Nothing Then Return False
            If trb.MyTrassa Is Nothing Then Return False

            Dim clds As DataColdec
            clds = IIf(AsRight, trb.dtColRight, trb.dtColLeft)
            If clds Is Nothing Then Return False

            If AsRight = False Then
                If trb.LColVis = False Then
                    Return False
                End If
            Else
                If trb.RColVis = False Then
                    Return False
                End If
            End If

            Dim zems As Double = Math.Round(trb.MyTrassa.Calc_Zem_Col(AsRight, trb, False), 2)
            ' Ground levels at or below the HErrVAl() sentinel leave the well unfilled.
            If zems <= HErrVAl() Then Return False

            Dim pDia As Integer = clds.cDia

            ' The top-part height is the offset slab height plus the KO-6 height (70) plus 20.
            Dim pHspace As Integer = Select_Gabarit_PP(pDia).Y + Select_Gabarit_Name("KO-6").Y + 10 + 10

            Dim hpiket As Double = Math.Round(IIf(AsRight, trb.AXE.base.H1.H, trb.AXE.H1.H), 2)

            If AsRight = False Then
                Dim prevtrb As Communic = trb.GetPrevTrb(1)
                If prevtrb IsNot Nothing Then
                    hpiket = Math.Min(hpiket, Math.Round(prevtrb.AXE.base.H1.H, 2))
                End If
            End If

            Dim skb As Integer = 50 'Запас до кровли колодца

            Dim hgMinG As Integer = 0
            If psm_Global.psm_Vars.psmSettings IsNot Nothing Then
                hgMinG = psm_Global.psm_Vars.psmSettings.minHG

            End If

            ' The assignment to Integer rounds to the nearest value. For instance, zems 102.50,
            ' hpiket 100.00, a pHspace of 300 and hgMinG 0 give 2500 + 50 − 300 = 2250.
            Dim hgCol As Integer = (zems - hpiket) * 1000 + skb - pHspace - hgMinG

            Dim mountCol() As Integer = COLODEC_RING_AUTO_CALC_900_600_300(hgCol)     'Сборные железобетонные кольца(Пример, {1, 0, 1} - 1 кольцо 900, 0 колец 600 и 1 кольцо 300
            Dim WellHg As Integer = StdH(mountCol)

            ' The clearance is the gap left over after choosing standard rings. With WellHg 2400
            ' and hgCol 2250 it is 2400 − 2250 + 50 = 200.
            Dim Zklch As Integer = WellHg - hgCol + skb
            Dim uslHplch As Double = (hpiket * 1000 - Zklch) / 1000

            Dim hPlanUPos As Integer = trb.GetProjectDia(False) / 2 + Zklch     'Смещение по вертикали Днища

            Dim marka_dno As String = Select_Marka_DNO(pDia)
            Dim los As New List(Of Colodec_Izdelie)
            los.Add(New Colodec_Izdelie(1, marka_dno, Select_Gabarit_Name(marka_dno), 1, 0, "Днище", ""))

            Dim index As Integer = 0
            Dim ks() As String = {"-9", "-6", "-3"}
            For i = 0 To mountCol.Length - 1
                For j = 0 To mountCol(i) - 1
                    Dim hrg As String = Select_Marka_RING(pDia)
                    Dim name As String = hrg & ks(i)
                    los.Add(New Colodec_Izdelie(0, name, Select_Gabarit_Name(name), 3, index, hrg, ""))
                    index += 1
                Next
            Next

            los.Add(New Colodec_Izdelie(4, Select_Marka_PP(pDia), Select_Gabarit_PP(pDia), 3, index, "Со смещением", ""))
            los.Add(New Colodec_Izdelie(3, "KO-6", Select_Gabarit_Name("KO-6"), 5, 0, "Опорная плита", ""))
            ' The neck ring K7_5 (height 490 in the size table) is added only when the minimum
            ' neck setting is exactly 500.
            If hgMinG = 500 Then
                Dim gors As New Colodec_Izdelie(9, K7_5, Select_Gabarit_Name(K7_5), 4, 0, "Кольца горловины", "")
                los.Add(gors)
            End If


            los.Add(New Colodec_Izdelie(5, "ЛЧ С (В125)", Select_Gabarit_Name("ЛЧ С (В125)"), 6, 0, "Тяжелые", ""))
            los.Add(New Colodec_Izdelie(7, "КЛ-2", New Point(480, 140), 0, 0, "Лестница", ""))

            SortOrderDraw(los, 0, los.Count - 1)

            If los.Count > 0 Then
                ' An existing Materials list is cleared and refilled instead of replaced, so
                ' holders of that list see the new parts.
                If clds.Materials Is Nothing Then
                    clds.Materials = New List(Of Colodec_Izdelie)
                Else
                    clds.Materials.Clear()
                End If

                clds.cZazor = WellHg - hgCol + skb

                clds.Materials.AddRange(los)
                Return True
            End If

            Return False

        End Function
        ''' <summary>
        ''' Maps a part mark to a Point whose Y is used as the part height in the well sizing. Marks
        ''' not in the table give (0, 0), which adds no height.
        ''' </summary>
        Public Shared Function Select_Gabarit_Name(eName As String) As Point
            If eName = "УОП-6" Then Return New Point(1600, 330)
            If eName = "ОП-1д" Then Return New Point(1600, 160)
            If eName = "ОП-1k" Then Return New Point(1600, 160)

            If eName = "К-1А" Then Return New Point(1000, 180)
            If eName = "KO-6" Then Return New Point(840, 70)

            If eName = "ЛЧ С (В125)" Then Return New Point(770, 70)

            If eName = "ПН-10" Then Return New Point(1500, 100)
            If eName = "ПН-12" Then Return New Point(1400, 100)
            If eName = "ПН-15" Then Return New Point(2000, 120)
            If eName = "ПН-20" Then Return New Point(2500, 120)

            ' Ring heights follow the suffix: "-9" gives 890, "-6" gives 590 and "-3" gives 290.
            If eName = "КC-10-9" Then Return New Point(1000, 890)
            If eName = "КC-15-9" Then Return New Point(1500, 890)
            If eName = "КC-20-9" Then Return New Point(2000, 890)

            If eName = "КC-10-6" Then Return New Point(1000, 590)
            If eName = "КC-15-6" Then Return New Point(1500, 590)
            If eName = "КC-20-6" Then Return New Point(2000, 590)

            If eName = "КC-10-3" Then Return New Point(1000, 290)
            If eName = "КC-15-3" Then Return New Point(1500, 290)
            If eName = "КC-20-3" Then Return New Point(2000, 290)

            If eName = K7_5 Then Return New Point(700, 490)

            Return New Point(0, 0)
        End Function

        ''' <summary>
        ''' Converts four outer well diameters to inner ones, for example 1360 to 1200. Any other
        ''' value is returned unchanged.
        ''' </summary>
        Public Shared Function InnerColDia(CD As Integer) As Integer
            'Внутреннее диаметры колодцев в соответствии с укрупненным сортаментом сентябрь 2018
            If CD = 1160 Then Return 1000
            If CD = 1360 Then Return 1200
            If CD = 1680 Then Return 1500
            If CD = 2200 Then Return 2000

            Return CD

        End Function


    End Class

End Class
End Namespace
