' Adds to Trassa the property-grid settings for horizontal drilling, a dated XML archive of the
' trassa, and the building of the drilling line. GNB_CALC and GNB_CALC_FROM_PROTOCOL each build a
' list of profile points and store it in ControlSPnt. GNB_SET_TRUBS_FROM_CONTROLPNTS then turns
' each pair of neighbouring points into one Communic in Trubs, and GNB_SET_CONTROLPNTS_FROM_TRUBS
' rebuilds the points from Trubs. Both calculations then save the main data and the segments.
' gnbPik, WorkR and the slope settings are shared state that the calculations read: gnbPik.x is
' the start offset and gnbPik.y is the end offset.
Imports System.ComponentModel

Imports obmevel.psm_knl.sys_prFilter

Imports System.Math
Imports psm_atm
Imports obmevel.psm_knl.psm_Global.psm_Vars


Namespace psm_Kernel

    Partial Public Class Trassa
        Inherits sys_filter_propertyBase

        <DynamicPropertyFilter("IsGNB", "True")>
        <DisplayName("2.Шаг уклона,%")>
        <Description("Шаг изменения уклона при редактировании участков линни ГНБ, %")>
        <Category("Для ГНБ")>
        Public Property GNBHag() As String
            Get
                Try

                    ' Always reports a dot as the decimal separator, whatever the culture; for
                    ' example 1,5 is shown as 1.5. If the field is Nothing, ToString throws and
                    ' the grid shows 1.
                    Return Me._GNBHag.ToString.Replace(",", ".")
                Catch ex As Exception
                    Return "1"
                End Try
            End Get
            Set(ByVal value As String)
                StdVal_SetHval(value, _GNBHag, True, True)
            End Set

        End Property

        ''' <summary>
        ''' A plain fraction rather than a percent. GNB_CALC multiplies the active trassa's value by
        ''' WorkR to get the rise per rod on the straight section; for example 3 × 0.02 = 0.06.
        ''' </summary>
        <Description("Уклон прямого прохода трассы (для газа рекомендован 0.02)")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <DisplayName("3.Уклон пр.прох.")>
        <Category("Для ГНБ")>
        Public Property gnbUklon() As Double
            Get
                Return _gnbUkl
            End Get
            Set(ByVal value As Double)
                _gnbUkl = value
            End Set
        End Property

        <Description("Граничная величина разницы уклонов между штангами, %")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <Category("Для ГНБ")>
        <DisplayName("4. Разн. уклонов, %")>
        Public Property GNB_USTAVKA() As Double
            Get
                ' A non-positive value is replaced on read and written back, so callers such as
                ' GNB_CALC never get zero or a negative step. It is the percent that the slope
                ' changes by on each rod.
                If _GNB_USTAVKA <= 0 Then _GNB_USTAVKA = 10.001

                Return _GNB_USTAVKA

            End Get
            Set(ByVal Value As Double)
                _GNB_USTAVKA = Value

            End Set
        End Property

        <Description("Даннные конструктора поперечного сечения бурового канала")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <Editor(GetType(myClassEditor), GetType(System.Drawing.Design.UITypeEditor))>
        <DisplayName("5.Сечение")>
        <Category("Для ГНБ")>
        Public Property GNB_SecData() As gnbSecdata
            Get
                Return _gnbSecData
            End Get
            Set(ByVal value As gnbSecdata)
                _gnbSecData = value
            End Set
        End Property

        <DisplayName("6.Отступ слева")>
        <Category("Для ГНБ")>
        <Description("Отступить слева от начала профиля, м.")>
        <DynamicPropertyFilter("IsGNB", "True")>
        Public Property DXgnb1() As Double
            Get
                ' The left offset is kept in gnbPik.x. GNB_CALC and GNB_CALC_FROM_PROTOCOL use it
                ' as the station where drilling starts.
                Return gnbPik.x
            End Get
            Set(ByVal value As Double)
                gnbPik.x = value
            End Set
        End Property

        <DisplayName("7.Отступ справа")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <Description("Отступить справа от конца профиля, м.")>
        <Category("Для ГНБ")>
        Public Property DXgnb2() As Double
            Get
                ' The right offset is kept in gnbPik.y. GNB_CALC subtracts it from the full length
                ' to get the end station.
                Return gnbPik.y
            End Get
            Set(ByVal value As Double)
                gnbPik.y = value
            End Set
        End Property

        <Description("Длина штанги, м.")>
        <DisplayName("8. Длина штанги, м.")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <Category("Для ГНБ")>
        Public Property WorkR() As Double
            Get
                ' Every computed step advances by one rod through GetDxDyByProcentUklon(uklon,
                ' WorkR). GNB_CALC also divides the uncovered length by this value to count the
                ' straight rods.
                Return _WorkR
            End Get
            Set(ByVal value As Double)
                _WorkR = value
            End Set
        End Property

        <CategoryAttribute("Для ГНБ")>
        <DisplayName("9.Обрезать штангу")>
        <Description("Указывает, следует ли обрезать штангу в конце профиля")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property gnbObrez() As String

        <DynamicPropertyFilter("IsGNB", "True")>
        <Editor(GetType(myClassEditor), GetType(System.Drawing.Design.UITypeEditor))>
        <Category("Для ГНБ")>
        <Description("Загрузка данных протокола бурения скажины")>
        <DisplayName("10.Протокол бур.")>
        Public Property gnbDatas() As String
            Get
                ' Only a placeholder text for the grid cell. Values that are assigned are
                ' discarded.
                Return "(...)"
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        <Description("Количество труб в сечении, м.")>
        <Browsable(False)>
        <DisplayName("Труб в сечении")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <Category("Для ГНБ")>
        Public Property gnbtCount() As Integer
            Get
                Return _gnbtCount
            End Get
            Set(ByVal value As Integer)
                ' Accepts only 1 to 254. Any other value is ignored silently and the previous
                ' count stays.
                If value > 0 And value < 255 Then
                    _gnbtCount = value
                End If
            End Set
        End Property

        <Browsable(False)>
        Public Property GNB_DPackTrb() As Integer


        <Browsable(False)>
        Public Property gnbTrbMater() As String

        <Browsable(False)>
        Public Property gnbOneTrbDia() As Integer

        <Browsable(False)>
        Public Property gnbFutMater() As String

        <Browsable(False)>
        Public Property gnbStenkaFutl() As String

        <Browsable(False)>
        Public Property gnbStenkaTrb() As String

        <Browsable(False)>
        <DisplayName("Футляр, мм")>
        <DynamicPropertyFilter("IsGNB", "True")>
        <Category("Для ГНБ")>
        <Description("Диаметр футляра, мм.")>
        Public Property GNB_DFut() As Integer
            Get
                Return CInt(_GNB_DFut)
            End Get
            Set(ByVal value As Integer)
                _GNB_DFut = value
            End Set
        End Property

        <DisplayName("Индекс")>
        <Description("Индекс сети для простановки пикетов в верхней части текста.")>
        <Category(" Общие")>
        Public Property INDEX_PIK() As String
            Get
                ' "-1" means no index has been set. The index is then taken from the third
                ' underscore-separated part of SolutionName; for example "Net_Main_07" gives "7".
                ' A shorter name throws, and the exception is swallowed. A non-numeric part also
                ' leaves "-1", so the parse is tried again on every read.
                If _INDEX_PIK = "-1" Then
                    Dim idxPart, solName As String
                    Try
                        solName = SolutionName
                        idxPart = solName.Split("_"c)(2)
                        If IsNumeric(idxPart) Then
                            _INDEX_PIK = CInt(idxPart).ToString
                        End If
                    Catch ex As Exception
                    End Try
                End If
                Return _INDEX_PIK
            End Get
            Set(ByVal value As String)
                _INDEX_PIK = value
            End Set
        End Property

        Public Function Arch_count() As Integer

            Try
                ' When the folder is missing, Arch_Get_List returns Nothing and .Count throws. The
                ' catch turns that case into 0.
                Dim myAFiles As ObjectModel.ReadOnlyCollection(Of String) = Arch_Get_List()
                Return myAFiles.Count
            Catch ex As Exception
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Lists every file, of any extension, in the current day's archive folder for this
        ''' solution. Returns Nothing if the folder is absent or the listing fails.
        ''' </summary>
        Public Function Arch_Get_List() As ObjectModel.ReadOnlyCollection(Of String)
            Dim archPath As String = Arch_GetPath()
            If FileIO.FileSystem.DirectoryExists(archPath) Then
                Try
                    Return FileIO.FileSystem.GetFiles(archPath)
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If
        End Function

        Public Function Arch_GetPath() As String
            Dim sDay, sMonth, sYear, subPath As String
            ' The year is padded to four digits and the month and day to two, giving
            ' ARCHIVES\year\month\day\SolutionName under the work path. A new folder is therefore
            ' used each day.
            sMonth = Format(Now.Month, "00")
            sDay = Format(Now.Day, "00")
            sYear = Format(Now.Year, "0000")
            subPath = sYear & "\" & sMonth & "\" & sDay & "\" & Me.SolutionName
            Return sys_GetAppPathWork(True) & "\ARCHIVES\" & subPath
        End Function

        Public Function Arch_NewFileName() As String
            Dim sDay, sMonth, sYear, sHour, sMinute, sMsec, sSecond As String
            ' Every part is zero-padded to a fixed width, so sorting the names alphabetically puts
            ' them in time order, down to the millisecond.
            sMonth = Format(Now.Month, "00")
            sDay = Format(Now.Day, "00")
            sYear = Format(Now.Year, "0000")
            sHour = Format(Now.Hour, "00")
            sMinute = Format(Now.Minute, "00")
            sSecond = Format(Now.Second, "00")
            sMsec = Format(Now.Millisecond, "000")
            Return sYear & "_" & sMonth & "_" & sDay & "_" & sHour & "_" & sMinute & "_" & sSecond & "_" & sMsec & ".xml"
        End Function

        Public Sub Arch_Save()
            Dim newFilePath As String
            Dim archPath As String = Arch_GetPath()
            newFilePath = archPath & "\" & Arch_NewFileName()
            ' If creating the folder fails, a message is shown and the method goes on. The check
            ' below then skips saving when the folder still does not exist.
            If Not FileIO.FileSystem.DirectoryExists(archPath) Then
                Try
                    PSM_CREATE_DIRECTORY(archPath)
                Catch ex As Exception
                    psm_Msg_Box("Ошибка создания папки " & vbCrLf & archPath, MsgBoxStyle.OkOnly, "ПС Профиль")
                End Try
            End If
            If FileIO.FileSystem.DirectoryExists(archPath) Then
                Dim archFiles As String() = IO.Directory.GetFiles(archPath, "*.xml", IO.SearchOption.TopDirectoryOnly)
                Try
                    ' Removes at most one file per save, and does so before writing. Five existing
                    ' files become four plus the new one, so the folder stays at about five
                    ' snapshots. A failed delete is ignored.
                    If archFiles.Length > 4 Then
                        IO.File.Delete(archFiles(0))
                    End If
                Catch ex As Exception
                End Try
                With Me
                    ' Converting through text drops the milliseconds from the stored time.
                    .PublicLastDateTime = CDate(Now.ToString)
                End With
                PublicSolutionName = SolutionName
                SaveXML(newFilePath, True)
            End If
        End Sub

        Public Sub GNB_SET_TRUBS_FROM_CONTROLPNTS()
            ' Builds Trubs again from ControlSPnt. N points give N−1 pipes, and fewer than two
            ' points leave Trubs empty.
            Dim pStart As piket
            Dim i As Integer
            Dim planStart, planEnd As piket
            Dim trb As Communic
            Dim lenStart, lenEnd As Double
            Dim p1, p2, p3 As piket
            Dim radius As Double
            With Trubs
                .Clear()
                For i = 0 To ControlSPnt.Count - 2
                    ' The control point's y becomes the height of the pipe-axis piket, labelled
                    ' "о.тр.". The piket's own y is 0. Point i+1 is chained on as the end.
                    pStart = New piket(ControlSPnt(i).x, 0, New descrH(ControlSPnt(i).y, "о.тр."), Nothing, Nothing, Nothing, "")
                    pStart.Add(New piket(ControlSPnt(i + 1).x, 0, New descrH(ControlSPnt(i + 1).y, "о.тр."), Nothing, Nothing, Nothing, ""))
                    trb = New Communic()
                    trb.AXE = pStart
                    ' A copy of the trassa axis is attached first. After that, the axis maps the
                    ' start and end stations to plan points, and the attachment is replaced by a
                    ' straight plan line between those points.
                    trb.AXE.PlanSegment = AXE.Copy(False)
                    lenStart = trb.AXE.x
                    lenEnd = trb.AXE.base.x
                    planStart = AXE.ProfilToPlan(trb.AXE, lenStart)
                    planEnd = AXE.ProfilToPlan(trb.AXE, lenEnd)
                    trb.AXE.PlanSegment = psm_User.functions.MakeLine(planStart, planEnd)
                    trb.Dia_project = gnbGlobalDia
                    trb.MyTrassa = Me
                    ' The bend radius is taken through three neighbouring points i, i+1 and i+2. A
                    ' result of −1 keeps the −1 marker. Point Count−2 always stays −1, and the
                    ' last point is not touched.
                    ControlSPnt(i).R_GNB = -1
                    If i < ControlSPnt.Count - 2 Then
                        p1 = New piket(ControlSPnt(i).x, ControlSPnt(i).y, Nothing, Nothing, Nothing, Nothing, "")
                        p2 = New piket(ControlSPnt(i + 1).x, ControlSPnt(i + 1).y, Nothing, Nothing, Nothing, Nothing, "")
                        p3 = New piket(ControlSPnt(i + 2).x, ControlSPnt(i + 2).y, Nothing, Nothing, Nothing, Nothing, "")
                        radius = CDbl(psm_User.functions.Calc_R_by_2Chords(p1, p2, p3))
                        If radius <> -1 Then
                            ControlSPnt(i).R_GNB = radius
                        End If
                    End If
                    .Add(trb)
                Next
            End With
        End Sub

        Public Sub GNB_SET_CONTROLPNTS_FROM_TRUBS(ByVal forMetro As Boolean)
            Dim i, lastIdx As Integer
            Dim fullLen As Double
            Dim j As Integer
            Dim trb As Communic
            With Trubs
                ' In metro mode both lists are cleared and only a single zero point remains,
                ' because the loop runs once.
                If forMetro Then
                    ControlSPnt.Clear()
                    Trubs.Clear()
                    For i = 0 To 0
                        ControlSPnt.Add(New piket(0, 0, Nothing, Nothing, Nothing, Nothing, ""))
                    Next
                Else
                    ControlSPnt.Clear()
                    lastIdx = .Count - 1
                    fullLen = Get_Len_Full()
                    For j = 0 To lastIdx
                        ' Works on a copy of each pipe, so Trubs is left unchanged. It takes one
                        ' point per pipe start plus the end of the last pipe, giving Count+1
                        ' points, which is the reverse of GNB_SET_TRUBS_FROM_CONTROLPNTS.
                        trb = .Item(j).Copy()
                        ControlSPnt.Add(New piket(trb.AXE.x, trb.AXE.H1.H, Nothing, Nothing, Nothing, Nothing, ""))
                        If j = lastIdx Then
                            ControlSPnt.Add(New piket(trb.AXE.base.x, trb.AXE.base.H1.H, Nothing, Nothing, Nothing, Nothing, ""))
                        End If
                    Next
                End If
            End With
        End Sub

        Public Sub MET_CALC(ByVal index As Integer)
            Dim pEnd, pStart As piket
            Dim pnts As arrPikets
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_.L_Spec.Visible = True
                psm_acad_Global.Fmain_.L_Spec.Text = "Подождите, расчет участоков линиии МЕТРО"
            End If
            ' When index is −1 and pipes exist, the method only resets the points in metro mode,
            ' which also clears Trubs, and stops without recalculating.
            If Trubs.Count > 0 And index = -1 Then
                GNB_SET_CONTROLPNTS_FROM_TRUBS(True)
                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    psm_acad_Global.Fmain_.L_Spec.Visible = False
                End If
                Exit Sub
            End If
            pnts = New arrPikets
            pStart = New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "")
            pEnd = New piket(Get_Len_Full(), 0, Nothing, Nothing, Nothing, Nothing, "")
            If Trubs(0) IsNot Nothing AndAlso Trubs(0).AXE IsNot Nothing AndAlso Trubs(0).AXE.base IsNot Nothing Then
                ' If the first pipe has an end piket, the line stops there instead of at the full
                ' length.
                pEnd = Trubs(0).AXE.base
            End If
            pnts.Add(pStart)
            pnts.Add(pEnd)
            ControlSPnt = pnts
            GNB_SET_TRUBS_FROM_CONTROLPNTS()
            SaveLocal_Data_Segments(True, True)
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_.L_Spec.Visible = False
            End If
        End Sub

        Public Sub GNB_CALC_FROM_PROTOCOL()
            Dim startX As Double
            Dim pStart As piket
            Dim pnts As New arrPikets
            startX = gnbPik.x
            ' The start height comes from TrassaPiket.x. Each protocol value is a percent slope
            ' covering one rod.
            pStart = New piket(startX, TrassaPiket.x, Nothing, Nothing, Nothing, Nothing, "")
            pnts.Add(pStart)
            Dim gData As GNB_Data
            Dim uklon As Double
            Dim i, sign As Integer
            Dim pNew, dxdy, planPnt, pLast As piket
            Dim hZem As Double
            Try
                gData = gnb_Datas(0)
                For i = 0 To gData.Data.Count - 1
                    uklon = gData.Data(i)
                    ' The sign of the protocol value sets the direction. For example, −3 gives
                    ' sign −1, so dxdy.y is subtracted from the height.
                    sign = CInt(IIf(uklon < 0, -1, 1))
                    dxdy = GetDxDyByProcentUklon(uklon, WorkR)
                    pLast = pnts(pnts.Count - 1)
                    planPnt = Get_PlanPnt_by_Len(pLast.x)
                    ' Entries whose ground value is not ZErrVAl add a marker at the plan point.
                    ' Its height is the current height plus the value divided by 100; for example
                    ' 250 adds 2.5.
                    If planPnt IsNot Nothing AndAlso gData.DataZem(i) <> ZErrVAl Then
                        hZem = pLast.y + gData.DataZem(i) / 100
                        psm_acad_Global.ObjAcCmdPanel.COMM_ADD_SPECIAL_ONE_TRG_BY_PNT(planPnt, hZem)
                    End If
                    pNew = New piket(pLast.x + dxdy.x, pLast.y + sign * dxdy.y, Nothing, Nothing, Nothing, Nothing, "")
                    pnts.Add(pNew)
                Next
                ' This is only reached if every entry was processed. If an exception occurs, for
                ' instance when there is no protocol, ControlSPnt stays as before, and the pipes
                ' are still rebuilt and saved from it.
                ControlSPnt = pnts
            Catch ex As Exception
            End Try
            Clear_Data_Segments()
            GNB_SET_TRUBS_FROM_CONTROLPNTS()
            GNB_CCount = ControlSPnt.Count
            SaveLocal_MainData()
            SaveLocal_Data_Segments(True, True)
        End Sub

        Public Sub GNB_CALC(ByVal index As Integer, Optional ByVal autocalc As Boolean = False)
            If Not IsGNB Then
                Exit Sub
            End If
            Dim startX, endOffset, lenGnb, lenPassed As Double
            Dim isUp As Boolean
            Dim dir As Integer
            Dim pNew, pEnd, pCur, pTurn As piket
            Dim pnts, relef As arrPikets
            Dim uklon, ustavka As Double
            Dim backPnts As arrPikets
            Dim i As Integer
            Dim yCur, yPrev As Double
            Dim dxdy As piket
            Dim straightCount, shiftX As Integer
            Dim hShift As Double
            Dim dh, yLine As Double
            Dim j, k As Integer
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_.L_Spec.Visible = True
                psm_acad_Global.Fmain_.L_Spec.Text = "Подождите, расчет участков линии ГНБ"
            End If
            ' Unless autocalc is set, index −1 with existing pipes only rebuilds ControlSPnt from
            ' Trubs and keeps the current line.
            If Not autocalc AndAlso (Trubs.Count > 0 And index = -1) Then
                GNB_SET_CONTROLPNTS_FROM_TRUBS(False)
                If psm_acad_Global.Fmain_ IsNot Nothing Then
                    psm_acad_Global.Fmain_.L_Spec.Visible = False
                End If
                Exit Sub
            End If
            pnts = New arrPikets
            startX = gnbPik.x
            endOffset = gnbPik.y
            uklon = GNBStartUklon
            pCur = New piket(startX, TrassaPiket.x, Nothing, Nothing, Nothing, Nothing, "")
            pEnd = New piket(Get_Len_Full() - endOffset, TrassaPiket.y, Nothing, Nothing, Nothing, Nothing, "")
            ' With index ≥ 1, points 0 to index are kept and the calculation restarts from point
            ' index. They are copied into pnts before ControlSPnt.Clear below; otherwise they
            ' would be lost.
            If index >= 1 Then
                For i = 0 To index
                    pnts.Add(ControlSPnt(i))
                Next
                pCur = ControlSPnt(index)
                uklon = Abs(ControlSPnt.gnb_GetProcent(index))
            Else
                pnts.Add(pCur)
            End If
            isUp = False
            If index >= 1 Then
                yCur = ControlSPnt(index).y
                yPrev = ControlSPnt(index - 1).y
                ' If the line rises into point index, the rest is calculated as a climb at a
                ' constant slope: dir is −1 and ustavka is 0, so every new point goes to backPnts
                ' and there is no straight section.
                isUp = yCur > yPrev
            End If
            Trubs.Clear()
            SaveLocal_Data_Segments(False, False)
            ControlSPnt.Clear()
            dir = 1
            lenPassed = 0
            lenGnb = pEnd.x - pCur.x
            backPnts = New arrPikets
            pTurn = Nothing
            ustavka = 12
            Try
                ustavka = GNB_USTAVKA
                If ustavka = 0 Then
                    ustavka = 10.001
                End If
            Catch ex As Exception
            End Try
            If isUp Then
                dir = -1
            End If
            relef = RelefLines
            If isUp Then
                ustavka = 0
            End If
            ' On the descent, the slope drops by ustavka on each rod. When it reaches ≤ 0 the turn
            ' is recorded and the slope grows again while the line climbs. For example, with a
            ' start of 30 and a step of 10.001 the rods use 30, 19.999 and 9.998; the value then
            ' becomes −0.003, so the line turns and climbs at 9.998, 19.999 and so on.
            Do
                dxdy = GetDxDyByProcentUklon(uklon, WorkR)
                lenPassed += dxdy.x
                pNew = New piket(pCur.x + dxdy.x, pCur.y - dir * dxdy.y, Nothing, Nothing, Nothing, Nothing, "")
                If dir = -1 Then
                    backPnts.Add(pNew)
                Else
                    pnts.Add(pNew)
                End If
                uklon -= dir * ustavka
                If uklon <= 0 Then
                    dir = -1
                    pTurn = New piket(pNew.x, pNew.y, Nothing, Nothing, Nothing, Nothing, "")
                    uklon -= dir * ustavka
                End If
                pCur = pNew
                ' The loop stops once a point reaches the end height or passes the end station.
                If pNew.y >= pEnd.y Or pNew.x > pEnd.x Then
                    Exit Do
                End If
            Loop
            Try
                ' Counts the whole rods that fit into the horizontal length the curve leaves
                ' uncovered. For example, (100 − 64) \ 3 = 12. A negative remainder gives no
                ' straight rods.
                straightCount = CInt((lenGnb - lenPassed) \ WorkR)
                If isUp Then
                    straightCount = 0
                End If
                hShift = 0
                ' If the line never turned, the turn is placed one rod to the left of the first
                ' climbing point. With no climbing points the exception is swallowed, pTurn stays
                ' Nothing and no straight rods are added.
                If straightCount > 0 AndAlso pTurn Is Nothing Then
                    Try
                        pTurn = New piket(backPnts(0).x - WorkR, backPnts(0).y, Nothing, Nothing, Nothing, Nothing, "")
                    Catch ex As Exception
                    End Try
                End If
                If pTurn IsNot Nothing Then
                    dh = WorkR * ActiveTrassa.gnbUklon
                    yLine = pTurn.y
                    ' Straight points start one rod after the turn and rise by dh on each rod.
                    ' hShift keeps the total rise.
                    For j = 0 To straightCount - 1
                        pTurn.x += WorkR
                        pnts.Add(New piket(pTurn.x, yLine, Nothing, Nothing, Nothing, Nothing, ""))
                        yLine += dh
                        hShift += dh
                    Next
                End If
                shiftX = 0
                If straightCount > 0 Then
                    ' CInt rounds the shift to a whole number; for example 12 × 3.5 = 42.
                    shiftX = CInt(straightCount * WorkR)
                End If
                For k = 0 To backPnts.Count - 1
                    ' The climbing branch is moved right and up by the length and rise of the
                    ' straight section, so it carries on from the section's end.
                    pnts.Add(New piket(backPnts(k).x + shiftX, backPnts(k).y + hShift, Nothing, Nothing, Nothing, Nothing, ""))
                Next
            Catch ex As Exception
            End Try
            ' From here on the same rebuild and save steps as in the protocol path run.
            ControlSPnt = pnts
            Clear_Data_Segments()
            GNB_SET_TRUBS_FROM_CONTROLPNTS()
            GNB_CCount = ControlSPnt.Count
            SaveLocal_MainData()
            SaveLocal_Data_Segments(True, True)
            If psm_acad_Global.Fmain_ IsNot Nothing Then
                psm_acad_Global.Fmain_.L_Spec.Visible = False
            End If
        End Sub

        Public Function getDefault_Suff() As String
            ' Matches the exact text of TypeComm. Two network types share "Д", and any other type
            ' gives an empty prefix.
            If TypeComm = "Бытовая канализация" Then
                Return "K"
            End If
            If TypeComm = "Водопровод" Then
                Return "В"
            End If
            If TypeComm = "Напорная канализация" Then
                Return "KН"
            End If
            If TypeComm = "Дождевая канализация" Then
                Return "Д"
            End If
            If TypeComm = "Дренаж" Then
                Return "Д"
            End If
            If TypeComm = "Телефонная канализация" Then
                Return "Т"
            End If
            If TypeComm = "Лотковый водосбор" Then
                Return "Л"
            End If
            Return ""
        End Function

        <Description("Приставка для нумерации колодцев и характерных точек")>
        <Category(" Общие")>
        <DisplayName("Приставка")>
        Public Property Suff() As String
            Get
                ' An empty prefix is filled lazily from the network type and stored. Setting it to
                ' "" brings the default back on the next read.
                If _Suff = "" Then
                    _Suff = getDefault_Suff()
                End If
                Return _Suff
            End Get
            Set(ByVal value As String)
                _Suff = value
            End Set
        End Property

    End Class

End Namespace
