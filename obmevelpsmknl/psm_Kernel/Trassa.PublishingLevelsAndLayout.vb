' Partial Trassa members covering a designed network's publication data, profile drawing settings,
' end elevations and horizontal-directional-drilling (ГНБ) geometry. Most backing fields are
' stored as plain values, but several getters compute or lazily fill their result: TypeComm
' selects the color override, the default elevation type, the two-point flag and the collector
' scale, and SolutionName comes from the drawing layer. Left and right elevations live in
' TrassaPiket.x and .y. The Trubs pipe list drives the connection elevations and their visibility
' flags. Property-grid attributes and DynamicPropertyFilter entries such as IsGNB, IsExStart and
' IsExEnd decide which of these members the grid shows.
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel.psm_acad_Global
Imports psm_atm.psm_sys
Imports obmevel.psm_knl.psm_acad_Units
Imports obmevel.psm_knl.psm_sys_Core_fnc
Imports obmevel.psm_knl.psm_sys_Sistem
Imports obmevel.psm_knl.WK
Imports obmevel.psm_knl.psm_ext_Core
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace psm_Kernel
Partial Public Class Trassa : Inherits sys_filter_propertyBase

    'Угор для расчета глубин
    '****************************************************************
    '****************************************************************
    '****************************************************************

    'Масштабс

    <XmlIgnore()>
    Public acad_Db As Object

    '*************************************************************************************************
    '* PROPERTY: Server_Lock
    '* DESCRIPTION: Запрет на изменения сети другими пользователями.
    '*************************************************************************************************
    <Category("Публикация")> _
    <Description("Запрет на изменения сети другими пользователями.")> _
    <DisplayName("Запрет")> _
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    Public Property Server_Lock() As String
        Get
            Return _Server_Lock
        End Get
        Set(ByVal value As String)
            _Server_Lock = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the full publication file path as
    ''' REMOTE_ZAK\PR_&lt;stamp&gt;&lt;index&gt;_&lt;NAME&gt;.PSL. For example, with index "1" and
    ''' an active document named plan, the name is PR_YYYY_MM_DD_hh_mm_ss1_PLAN.PSL, with every
    ''' field zero-padded. activeDWGFile is only passed on to sys_SetPublicPath; the file name part
    ''' comes from the active document instead.
    ''' </summary>
    Public Function SetPublicFile(ByVal LOCAL_ZAK As String, ByVal activeDWGFile As String, Optional ByVal index As String = "") As String
        ' The timestamp runs from year down to second with fixed widths, so names sort
        ' chronologically. Resolution is one second; calls within the same second get distinct
        ' names only through index, which follows the timestamp.
        Dim TIME_STAMP As String = Format(Now.Year, "0000") & "_" & Format(Now.Month, "00") & "_" & Format(Now.Day, "00") _
                             & "_" & Format(Now.Hour, "00") & "_" & Format(Now.Minute, "00") & "_" & Format(Now.Second, "00")

        ' The target folder is whatever sys_SetPublicPath derives from the local customer folder
        ' and the drawing file; this function adds no separator logic beyond the single backslash
        ' below.
        Dim REMOTE_ZAK As String = sys_SetPublicPath(LOCAL_ZAK, activeDWGFile)
        ' Upper-casing the document name gives the published file name a consistent case whatever
        ' case the drawing has, and ".PSL" is appended in upper case to match.
        Dim dwg_name As String = __GetOnlyNameActiveDocument.ToUpper
        Dim dwg_solname As String = dwg_name & ".PSL"

        Return REMOTE_ZAK & "\PR_" & TIME_STAMP & index & "_" & dwg_solname
    End Function


    '*************************************************************************************************
    '* PROPERTY: RemoteSolution
    '* DESCRIPTION: Хранит информацию указывающую является ли публикуемая проектируемая 
    '* выполненной на удаленном компьютере.
    '*************************************************************************************************
    <Browsable(False)>
    Public Property RemoteSolution() As Boolean
        Get
            Return _remSol
        End Get
        Set(ByVal value As Boolean)
            _remSol = value
        End Set
    End Property
    '*************************************************************************************************
    '* PROPERTY: color
    '* DESCRIPTION: Индекс цвета проектируемой сети
    '*************************************************************************************************
    <Browsable(False)>
    Public ReadOnly Property color() As Int32
        Get
            Try

                ' Fixed per-type color indices apply only when the main form exists and either the
                ' solution is remote or the layer-position option is checked. In every other case,
                ' and for any TypeComm not listed below (such as plain "Проект ГНБ"), the color is
                ' read from the drawing entity instead.
                If psm_acad_Global.Fmain_ IsNot Nothing AndAlso (RemoteSolution Or psm_acad_Global.Fmain_.SloyPos.Checked) Then

                    ' Several types share an index: "Напорная канализация", "Бытовая канализация"
                    ' and "Кабельная канализация" all give 14, "Дождевая канализация" and
                    ' "Коллектор" both give 30, and both named ГНБ projects give 0.
                    If TypeComm = "Водопровод" Then
                        Return 5
                    ElseIf TypeComm = "Напорная канализация" Then
                        Return 14
                    ElseIf TypeComm = "Дождевая канализация" Then
                        Return 30
                    ElseIf TypeComm = "Дренаж" Then
                        Return 40
                    ElseIf TypeComm = "Теплосеть" Then
                        Return 3
                    ElseIf TypeComm = "Бытовая канализация" Then
                        Return 14
                    ElseIf TypeComm = "Сеть электроснабжения от 110 кВ" Then
                        Return 1
                    ElseIf TypeComm = "Газопровод" Then
                        Return 24
                    ElseIf TypeComm = "Проект ГНБ (кабель)" Then
                        Return 0
                    ElseIf TypeComm = "Проект ГНБ (газопровод)" Then
                        Return 0
                    ElseIf TypeComm = "Кабельная канализация" Then
                        Return 14
                    ElseIf TypeComm = "Коллектор" Then
                        Return 30
                    ElseIf TypeComm = "Телефонная канализация" Then
                        Return 84
                    ElseIf TypeComm = "Азотопровод" Then
                        Return 106
                    ElseIf TypeComm = "Сеть СО2" Then
                        Return 4

                    End If

                End If
                ' Fallback reads the color index of the network's axis entity in the drawing,
                ' located by the handle in AXE.ID.
                Return ObjAcfNet.acadnet_primitive_GetcolorIndexByHandle(AXE.ID)

            Catch ex As Exception
                ' Assigning to the property name inside its own Get sets the return value, so any
                ' failure in the checks above or the drawing lookup (for example, AXE being
                ' Nothing) makes the property return 6.
                color = 6
            End Try
        End Get
    End Property
    '*************************************************************************************************
    '* PROPERTY: Список соединений связи
    '* DESCRIPTION: Хранит список соединений связей (муфт) на проектируемой сети
    '* SOURCE: Cform_sys_measure.frmPubSec
    '* CREATE DATE: 14-08-2007
    '*************************************************************************************************
    <XmlIgnore()>
    <Browsable(False)>
    Public Property cols() As Communics
        Get

            Return _cols
        End Get
        Set(ByVal Value As Communics)
            _cols = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: Автор публикации
    '* DESCRIPTION: Указывает автора публикации
    '*************************************************************************************************
    <Category("Публикация"), DisplayName("Автор публикации")> _
    <Description("Автор публикации сети")> _
    Public ReadOnly Property disp_AutorName() As String
        Get
            Return _AuName
        End Get
    End Property

    <XmlIgnore()>
    <Browsable(False)>
    Public Property flLastEdit() As String
        Get
            Return _flLastEdit
        End Get
        Set(ByVal Value As String)
            _flLastEdit = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: GlobalDia
    '* DESCRIPTION: Величина общего диаметра сети
    '*************************************************************************************************
    <Browsable(False)> _
    <Category("Геометрия")> _
    <DisplayName("Общий диаметр")> _
    <Description("Общий диаметр (в миллиметрах) по всем участкам проектируемой сети.")> _
    Public Property GlobalDia() As Integer
        Get

            Return _globalDia
        End Get
        Set(ByVal Value As Integer)

            _globalDia = Value

        End Set

    End Property

    '*************************************************************************************************
    '* PROPERTY: HEnd
    '* DESCRIPTION: Отметка конечной точки
    '*************************************************************************************************
    <Browsable(True)>
    <DisplayName("Отметка справа")> _
    <Category("Геометрия")> _
    <Description("Значение отметки проектируемой сети справа (в метрах). Соответствует типу отметки проектируемой сети. Например, 134.09лот. означает, что сеть проектируется по лотку.")> _
    Public Property HEnd() As String
        Get
            ' The right-hand elevation is kept in TrassaPiket.y, while HStart uses TrassaPiket.x.
            ' The getter only formats that number with the "000.00" pattern.
            Return TrassaPiket.FY("000.00")
        End Get
        Set(ByVal Value As String)
            ' The same StdVal_SetHval helper, with the same two True flags, is used for HStart,
            ' Ugor and GNB_PIK. Each edit of an end elevation is followed by COMM_GREEN_HOLE on
            ' the command panel.
            StdVal_SetHval(Value, TrassaPiket.y, True, True)
            Call psm_acad_Global.ObjAcCmdPanel.COMM_GREEN_HOLE()
        End Set
    End Property

    <DisplayName("Подкл. справа")> _
    <Category("Геометрия")> _
    <sys_prFilter.DynamicPropertyFilter("IsExEnd", "True")> _
    <Description("Отметка подключения справа (в метрах).")> _
    Public Property HEndEx() As String
        Get
            ' With no explicit override, the connection elevation is taken from H1 of the last
            ' pipe's AXE.base. An empty Trubs (index -1) or any Nothing along that chain is caught
            ' and shows "000.00".
            If _HEndEx = "" Then
                Try
                    Return Trubs(Trubs.Count - 1).AXE.base.H1.FH(True, "000.00")
                Catch ex As Exception
                    Return "000.00"
                End Try
            Else
                Return _HEndEx
            End If

        End Get
        Set(ByVal Value As String)
            ' Non-numeric input, including an empty string, is ignored. Once a numeric override is
            ' stored, this setter cannot return the property to the derived value.
            If IsNumeric(Value) Then _HEndEx = Value
        End Set
    End Property

    <Browsable(True)>
    <DisplayName("Отметка cлева")> _
    <Category("Геометрия")> _
    <Description("Значение отметки проектируемой сети слева (в метрах). Соответствует типу отметки проектируемой сети. Например, 134.09лот. означает, что сеть проектируется по лотку.")> _
    Public Property HStart() As String
        Get
            Return TrassaPiket.FX("000.00")
        End Get
        Set(ByVal Value As String)
            StdVal_SetHval(Value, TrassaPiket.x, True, True)
            Call psm_acad_Global.ObjAcCmdPanel.COMM_GREEN_HOLE()
        End Set
    End Property

    ''' <summary>
    ''' Translates every ГНБ control point by the same offset so that the first point moves to
    ''' NewVal, then rebuilds the pipes from the moved points. A zero coordinate in NewVal means
    ''' "leave that axis". For example, with ControlSPnt(0) at (10, 5) and NewVal at (12, 0), dx = 2
    ''' and dy = 0, so every point shifts 2 along x only.
    ''' </summary>
    Public Sub gnb_OffSetControlPnts(ByVal NewVal As piket)

        ' For non-ГНБ networks the call does nothing: neither the control points nor the pipes are
        ' touched.
        If IsGNB Then
            Dim dx As Double = 0, dy As Double = 0
            If NewVal.x <> 0 Then
                dx = NewVal.x - ControlSPnt(0).x
            End If
            If NewVal.y <> 0 Then
                dy = NewVal.y - ControlSPnt(0).y
            End If
            For i As Integer = 0 To ControlSPnt.Count - 1
                ControlSPnt(i).x += dx
                ControlSPnt(i).y += dy
            Next
            ' The pipes are regenerated only after all points have been shifted, so they are
            ' rebuilt from the complete translated set.
            GNB_SET_TRUBS_FROM_CONTROLPNTS()
        End If

    End Sub

    <DisplayName("Подкл. cлева")> _
    <Category("Геометрия")> _
    <Description("Отметка подключения слева (в метрах).")> _
    <sys_prFilter.DynamicPropertyFilter("IsExStart", "True")> _
    Public Property HStartEx() As String
        Get
            ' The left counterpart of HEndEx, except that it reads AXE.H1 of the first pipe
            ' directly rather than going through AXE.base. A missing pipe or elevation gives
            ' "000.00".
            If _HStartEx = "" Then
                Try
                    Return Trubs(0).AXE.H1.FH(True, "000.00")
                Catch ex As Exception
                    Return "000.00"
                End Try
            Else
                Return _HStartEx
            End If

        End Get
        Set(ByVal Value As String)
            ' As with HEndEx, only numeric strings are accepted, so an empty value cannot clear an
            ' existing override.
            If IsNumeric(Value) Then _HStartEx = Value
        End Set
    End Property
    ''' <summary>
    ''' Controls the visibility of HEndEx through its DynamicPropertyFilter: true only when the last
    ''' pipe has a right-side linked pipe (RV_Trb). An empty Trubs list or a Nothing reference
    ''' yields False through the catch.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property IsExEnd() As Boolean
        Get
            Try
                Return Trubs(Trubs.Count - 1).RV_Trb IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Controls the visibility of HStartEx: true only when the first pipe has a left-side linked
    ''' pipe (LV_Trb). An empty or missing list yields False.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property IsExStart() As Boolean
        Get
            Try
                Return Trubs(0).LV_Trb IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    '*************************************************************************************************
    '* PROPERTY: Направление
    '* DESCRIPTION: Указывает в каком напровлении сети будет построен профиль
    '* Прямое - направление соответствует первоначальному направлению полилинии.
    '*************************************************************************************************
    <Browsable(False)>
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    <DisplayName("Направление")>
    <Description("Указывает в каком направлении сети будет построен профиль" & vbCrLf & "Прямое - направление соответствует первоначальному направлению полилинии.")> _
    <Category("Оформление")>
    Public Property InvertMake() As String
        Get
            Return _invertMake
        End Get
        Set(ByVal Value As String)
            ' The mode is derived from the newly stored text. Only the exact string "Прямое" gives
            ' MakeInvertMode 0; any other value, including an empty string, gives 1.
            _invertMake = Value
            If InvertMake = "Прямое" Then
                MakeInvertMode = 0
            Else : MakeInvertMode = 1
            End If
        End Set

    End Property


    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    <DisplayName("Масштаб гор.")> _
      <Category("Оформление")> _
    <Description("Номер горизонтального масштаба построения профиля)")> _
    Public Property masx() As String
        Get
            ' ms holds the profile scale factors, and the displayed scale number is 100 divided by
            ' the stored factor. The default piket(0.2, 1) reads as 500 horizontally (100 / 0.2)
            ' and 100 vertically (100 / 1).
            If ms Is Nothing Then ms = New piket(0.2, 1, Nothing, Nothing, Nothing, Nothing, "")

            ' For "Коллектор" every read replaces the whole ms with (1, 1). The horizontal scale
            ' then always reads 100, and any stored vertical factor is reset too. masy reflects
            ' this only after masx has been read at least once.
            If _TypeComm = "Коллектор" Then ms = New piket(1, 1, Nothing, Nothing, Nothing, Nothing, "")
            Return 100 / ms.x

        End Get
        Set(ByVal Value As String)
            If ms Is Nothing Then ms = New piket(0.2, 1, Nothing, Nothing, Nothing, Nothing, "")
            ' Stores the reciprocal form: entering "200" sets ms.x = 100 / 200 = 0.5, which the
            ' getter turns back into 100 / 0.5 = 200. Non-numeric text is ignored.
            If IsNumeric(Value) Then ms.x = 100 / CInt(Value)

        End Set

    End Property

    '*************************************************************************************************
    '* PROPERTY: masy
    '* DESCRIPTION: Вертикальный масштаб построения профиля
    '*************************************************************************************************
    <Category("Оформление")> _
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    <DisplayName("Масштаб верт.")> _
    <Description("Номер вертикального масштаба построения профиля)")> _
    Public Property masy() As String
        Get

            ' Same lazy default as masx, so masy can be read or set before masx has ever created
            ' ms.
            If ms Is Nothing Then ms = New piket(0.2, 1, Nothing, Nothing, Nothing, Nothing, "")
            Return 100 / ms.y

        End Get
        Set(ByVal Value As String)
            If ms Is Nothing Then ms = New piket(0.2, 1, Nothing, Nothing, Nothing, Nothing, "")
            ' Entering "50" stores ms.y = 100 / 50 = 2, which reads back as 50. Non-numeric text
            ' leaves the factor unchanged.
            If IsNumeric(Value) Then ms.y = 100 / CInt(Value)

        End Set

    End Property

    '*************************************************************************************************
    '* PROPERTY: SHAPKA
    '* DESCRIPTION: Выбранный шаблон шапки профильной таблицы
    '* SOURCE: Cform_GO_p2
    '* CREATE DATE: 10-03-2004
    '*************************************************************************************************
    <Browsable(False)> _
    Public ReadOnly Property MyShapka() As Shap
        Get
            ' Scans the global header-template library in order and returns the first template
            ' whose name matches ShapkaName under Str_FindSubStr. If none matches, the result is
            ' Nothing, so callers must handle a missing template.
            For i As Integer = 0 To obmevel.psm_knl.psm_Global.psm_Vars.Libs_Shaps.Count - 1
                If Str_FindSubStr(ShapkaName, obmevel.psm_knl.psm_Global.psm_Vars.Libs_Shaps.Item(i).Name, True, 3) Then
                    Return obmevel.psm_knl.psm_Global.psm_Vars.Libs_Shaps.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    '*************************************************************************************************
    '* PROPERTY: OFFSETS
    '* DESCRIPTION: Кратное выравнивание черчения профиля и таблицы под заданным масштабом горизонтальным масштабом чертежа
    '*************************************************************************************************
    <Browsable(False)> _
    Public Property offSets() As CLSOFFSETS
        Get
            Return _OFS
        End Get
        Set(ByVal Value As CLSOFFSETS)
            _OFS = Value
        End Set
    End Property


    '*************************************************************************************************
    '* PROPERTY: OutShapka
    '* DESCRIPTION: Cторона с которой будет напечатана шапка
    '*************************************************************************************************
    <Category("Оформление")> _
    <DisplayName("Печать шапки")> _
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    <Description("Указывает, с какой стороны печатать шапку профильной таблицы")> _
    Public Property OutShapka() As String
        Get

            Return _OutShap
        End Get
        Set(ByVal Value As String)

            _OutShap = Value

        End Set

    End Property

    '*************************************************************************************************
    '* PROPERTY: Pereses
    '* DESCRIPTION: Хранит список пересечений связей (муфты) публикуемой сети
    '* SOURCE: Cform_sys_measure.frmPubSec
    '* CREATE DATE: 14-08-2007
    '*************************************************************************************************
    <XmlIgnore()>
    <Browsable(False)>
    Public Property Pereses() As Communics
        Get
            Return _pereses
        End Get
        Set(ByVal Value As Communics)
            _pereses = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: Poverhes 
    '* DESCRIPTION: Хранит список пересечений верхние
    '* SOURCE: Cform_sys_measure.frmPubSec
    '* CREATE DATE: 14-08-2007
    '*************************************************************************************************


    <XmlIgnore()>
    <Browsable(False)>
    Public Property Poverhes() As ObjPoverhs
        Get
            Return _povs
        End Get
        Set(ByVal Value As ObjPoverhs)
            _povs = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property prdefSec() As psm_uni_Sec.psm_Universal_Sec
        Get
            Return _defprSec
        End Get
        Set(ByVal Value As psm_uni_Sec.psm_Universal_Sec)
            _defprSec = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: PublicFile
    '* DESCRIPTION: Имя файла содержащего информацию о публикации проектируемой сети
    '*************************************************************************************************
    <Browsable(False)>
    Public Property PublicFile() As String
        Get
            ' The getter substitutes the text "нет данных" when the stored file name fails
            ' IsValid. ShowDiaPublicFile, by contrast, returns the raw field.
            If IsValid(_pubFile) Then Return _pubFile Else Return "нет данных"
        End Get
        Set(ByVal Value As String)
            _pubFile = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: PublicLastDateTime
    '* DESCRIPTION: Дата и время последней публикации проектируемой сети
    '*************************************************************************************************
    <Browsable(False)>
    Public Property PublicLastDateTime() As Date
        Get
            Return _lastPubTime
        End Get
        Set(ByVal Value As Date)
            _lastPubTime = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: PRNAME
    '* DESCRIPTION: Возращает наменование публикуемой сети
    '*************************************************************************************************
    <Browsable(False)> _
    Public Property PublicSolutionName() As String
        Get
            Return _Pname
        End Get
        Set(ByVal Value As String)

            _Pname = Value

        End Set
    End Property


    '*************************************************************************************************
    '* PROPERTY: SHAPKA
    '* DESCRIPTION: Выбранный шаблон шапки профильной таблицы
    '* SOURCE: Cform_GO_p2
    '* CREATE DATE: 10-03-2004
    '*************************************************************************************************
    <Category("Оформление")> _
    <DisplayName("Шапка")> _
    <Description("Наименование шапки для профильной таблицы")> _
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    Public Property ShapkaName() As String
        Get
            Return _ShapName
        End Get
        Set(ByVal Value As String)
            _ShapName = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: ShowDiaPublicFile
    '* DESCRIPTION: Имя файла публикации
    '*************************************************************************************************
    <Category("Публикация"), DisplayName("Размещение")> _
    <Description("Имя файла, в котором, хранятся данные публикации сети.")> _
    Public ReadOnly Property ShowDiaPublicFile() As String
        Get

            ' Returns the stored value unchanged, with no placeholder, unlike PublicFile.
            Return _pubFile

        End Get
    End Property

    '*************************************************************************************************
    '* PROPERTY: SolutionEngName
    '* DESCRIPTION: Возращает наменование проетируемой сети
    '*************************************************************************************************
    <Category(" Общие")> _
    <Description("Наименование проектируемой сети. Задается по имени слоя в котором находится объект оси сети.")> _
    <DisplayName("Имя")> _
    Public Property SolutionName() As String
        Get

            ' A Nothing layer cache is normalized to an empty string, which then triggers the
            ' drawing lookup below. As a result, reading the name also writes acadSloy.
            If acadSloy Is Nothing Then acadSloy = ""

            Dim sloy As String = acadSloy
            Select Case sloy
                Case ""
                    ' With no cached layer name, the layer is read from the drawing entity by the
                    ' axis handle in acad_Db. This requires AXE to be set whenever acadSloy is
                    ' empty.
                    sloy = ObjAcfNet.acadnet_Primitive_GetLayerName(AXE.ID, acad_Db)
            End Select
            Select Case sloy


                ' Only networks on the "_ТС_ОСЬ" layer use SolName. For those, a blank SolName is
                ' replaced by a generated "Ось сети N", and the name is stored, so later reads
                ' return the same value.
                Case "_ТС_ОСЬ"
                    If SolName.Trim() = "" Then
                        Dim ii As Integer = 1
                        SolName = ("Ось сети " & ii)
1:
                        ' The search for a free number restarts from the first trassa after every
                        ' collision. The network skips itself by AXE.ID, and names are compared
                        ' without regard to surrounding spaces or case. For example, if others are
                        ' named "Ось сети 1" and "ось сети 2 ", the candidates go 1, then 2, then
                        ' 3, and "Ось сети 3" is kept.
                        For Each item As Trassa In psm_Global.psm_Vars.PrTrasses

                            If Not item.AXE.ID = AXE.ID Then
                                If SolName.Trim().ToUpper = item.SolName.Trim().ToUpper Then
                                    ii = ii + 1
                                    SolName = ("Ось сети " & ii)
                                    GoTo 1
                                End If
                            End If


                        Next

                    End If
                Case Else
                    ' On any other layer the layer name itself is the solution name, and SolName
                    ' is ignored.
                    Return sloy
            End Select

            Return SolName

        End Get
        Set(ByVal Value As String)
            ' The stored value becomes visible through the getter only while the network sits on
            ' the "_ТС_ОСЬ" layer; on other layers the getter keeps returning the layer name.
            SolName = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: GrName
    '* DESCRIPTION: Имя текущей сети
    '* SOURCE: Cform_Obj_Primitive
    '* CREATE DATE: 22-03-2004
    '*************************************************************************************************
    <Browsable(False)> _
    Public Property GrName() As String
        Get
            Return _GRName
        End Get
        Set(ByVal Value As String)
            _GRName = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: TRUBS
    '* DESCRIPTION: Хранит список участков трубопровода
    '* SOURCE: Cform_Obj_Primitive
    '* CREATE DATE: 22-03-2004
    '*************************************************************************************************
    <Browsable(False)>
    Public Property Trubs() As Communics
        Get
            Return _trbs
        End Get
        Set(ByVal Value As Communics)
            _trbs = Value
        End Set
    End Property

    '*************************************************************************************************
    '* FUNCTION: SelectDefTypeOtm
    '* DESCRIPTION: Определение типа отметки по умолчанию для проектируемой сети
    '* RETURN: String
    '* CREATE DATE: 29-09-2003
    '*************************************************************************************************
    Private Function SelectDefTypeOtm() As String
        ' Picks the default elevation reference from the network type. "Газопровод", "Водопровод"
        ' and "Напорная канализация" are measured at the pipe top ("верх"); every other type,
        ' including an empty one, uses the axis ("ось").
        If TypeComm = "Газопровод" Then
            SelectDefTypeOtm = "верх"
            Exit Function
        End If
        If TypeComm = "Водопровод" Then
            SelectDefTypeOtm = "верх"
            Exit Function
        End If
        If TypeComm = "Напорная канализация" Then
            SelectDefTypeOtm = "верх"
            Exit Function
        End If
        SelectDefTypeOtm = "ось"
    End Function

    '*************************************************************************************************
    '* PROPERTY: TYPEOTM
    '* DESCRIPTION: Указывает тип отметки проектируемой сети
    '* SOURCE: Cform_primitive, Cform_GO_p2
    '* CREATE DATE: 09-03-2004
    '*************************************************************************************************
    <Browsable(True)>
    <Category(" Общие")> _
    <DisplayName("Тип отметки")> _
    <Description("Тип отметки сети для участков труб.")> _
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    Public Property Type_Otm() As String
        Get

            ' The default is computed lazily on the first read, and an unset Nothing field also
            ' compares equal to "" here. Once stored, it does not follow later changes of
            ' TypeComm.
            If _Type_Otm = "" Then _Type_Otm = SelectDefTypeOtm()

            Return _Type_Otm
        End Get
        Set(ByVal Value As String)
            _Type_Otm = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: IS2TYPE
    '* DESCRIPTION: Проверяет двух-точечная ли сеть
    '* SOURCE: Cform_GO_p2.Rb2Com_CheckedChanged, Cform_sys_measure.frmPubSec 
    '* CREATE DATE: 24-03-2004
    '*************************************************************************************************
    <Browsable(False)>
    Public ReadOnly Property IS2Comm() As Boolean
        Get
            ' A network counts as two-point when it is a heating network ("Теплосеть") or any of
            ' the ГНБ types recognized by IsGNB.
            Return (TypeComm = "Теплосеть") Or IsGNB

        End Get
    End Property

    'КАБЕЛЬ, ГАКС

    Public Function isSlabotochka() As Boolean

        ' True only for the telephone and cable duct types. Every other type, including an empty
        ' one, gives False.
        If TypeComm = "Телефонная канализация" Or TypeComm = "Кабельная канализация" Then Return True
        Return False

    End Function

    '*************************************************************************************************
    '* PROPERTY: TYPECOMM
    '* DESCRIPTION: Тип проектируемой сети
    '* SOURCE: Cform_GO_p2, frmPubSec
    '* CREATE DATE: 16-03-2004
    '*************************************************************************************************
    <Description("Тип проектируемой сети.")>
    <DisplayName("Тип")>
    <Browsable(True)>
    <Category(" Общие")>
    <TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    Public Property TypeComm() As String
        Get
            Return _TypeComm
        End Get
        Set(ByVal Value As String)
            ' Only the immediately preceding type is kept: each assignment overwrites OldTypeComm,
            ' even when the new value equals the current one.
            OldTypeComm = _TypeComm
            _TypeComm = Value
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: UGor
    '* DESCRIPTION: Величина Условного горизонта  на чертеже профиля  трассы
    '* SOURCE: Cform_sys_measure.RadioButton2_CheckedChanged
    '* CREATE DATE: 20-05-2004
    '*************************************************************************************************

    <Category("Оформление")>
    <Description("Уровень определяющий условную высоту чертежа профиля, в метрах)")>
    <DisplayName("Условный горизонт")>
    <Browsable(True)>
    Public Property Ugor() As String
        Get
            ' _UGor is kept as a number and shown with the "000.00" pattern.
            Return StdVal_ToString(_UGor, "000.00")
        End Get
        Set(ByVal Value As String)
            Try


                ' The datum is kept below the terrain: a value above the lower of the two
                ' ground-range elevations is replaced by that minimum minus the profile height
                ' setting Hprof. For example, ground at 120.5 and 118.0 with Hprof 10 turns an
                ' input of 125 into 108.0.
                Dim MinCtTerran As Double = Math.Min(RangeBlackGround.H1.H, RangeBlackGround.H2.H)


                ' The string value is compared with and replaced by a Double through implicit
                ' conversion. Non-numeric text or a missing ground range throws, the exception is
                ' swallowed, and the original text goes on to StdVal_SetHval unchanged.
                If Value > MinCtTerran Then Value = MinCtTerran - psm_Vars.psmSettings.Hprof
            Catch ex As Exception

            End Try
            StdVal_SetHval(Value, _UGor, True, True)
        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: xmlRelBlackLines
    '* DESCRIPTION: Необходим для сохранение линий рельефа в XML файл трассы.
    '*************************************************************************************************
    <Browsable(False)> _
    Public Property xmlRelBlackLines() As Pikets
        Get
            ' Exists for XML serialization of the relief lines: reading takes a fresh snapshot of
            ' RelefLines into _xmlRL.
            Try

                Dim rlCount As Integer = RelefLines.Count
                _xmlRL.Clear()
                For i As Integer = 0 To rlCount - 1
                    ' Each read refills _xmlRL with the current relief lines after clearing it.
                    ' If RelefLines or _xmlRL is Nothing, the exception is swallowed and
                    ' whatever _xmlRL holds is returned.
                    _xmlRL.Add(RelefLines(i))
                Next

            Catch ex As Exception

            End Try
            Return _xmlRL
        End Get

        Set(ByVal Value As Pikets)
            ' The setter only replaces _xmlRL and does not push anything into RelefLines here. The
            ' next read clears this assigned collection and refills it from RelefLines.
            _xmlRL = Value

        End Set
    End Property

    '*************************************************************************************************
    '* PROPERTY: ZAK_NAME
    '* DESCRIPTION: НАИМЕНОВАНИЕ ЗАКАЗЧИКА (ЗАПОЛНЯЕТСЯ ПЕРЕМЕННЫМ НАХОДЯЩИМСЯ ВНУТРИ DWG ФАЙЛА)
    '*************************************************************************************************
    <Browsable(False)>
    Public Property ZakName() As String
        Get

            Return _ZakName

        End Get
        Set(ByVal Value As String)
            _ZakName = Value
        End Set

    End Property

    <Browsable(False)>
    Public ReadOnly Property IsKLL() As Boolean
        Get
            ' Matches the same "Коллектор" type for which masx forces a 1:1 horizontal factor.
            Return TypeComm = "Коллектор"
        End Get

    End Property

    <Browsable(False)>
    Public ReadOnly Property IsGNB() As Boolean
        Get
            ' Recognizes three ГНБ type strings. Plain "Проект ГНБ" is a ГНБ network here but has
            ' no entry in the color table, so it takes the entity color.
            Return TypeComm = "Проект ГНБ (кабель)" Or TypeComm = "Проект ГНБ (газопровод)" Or TypeComm = "Проект ГНБ"

        End Get

    End Property

    <Browsable(False)>
    Public Property gnbPiket() As piket
        Get
            Return gnbPik
        End Get
        Set(ByVal Value As piket)
            gnbPik = Value

        End Set

    End Property

    '*************************************************************************************************
    '* PROPERTY: gnbGlobalDia
    '* DESCRIPTION: 
    '*   Диаметр проектируемой сети
    '*************************************************************************************************
    <Description("Диаметр (в миллиметрах) по всей длине сети")> _
    <DisplayName("Диаметр, мм.")> _
    <Browsable(False)> _
    <Category("Для ГНБ")> _
    <sys_prFilter.DynamicPropertyFilter("IsGNB", "True")> _
    Public Property gnbGlobalDia() As Integer
        Get

            ' Kept in its own field, separate from GlobalDia; nothing in these members copies one
            ' diameter to the other.
            Return _gnbGlobalDia
        End Get
        Set(ByVal Value As Integer)

            _gnbGlobalDia = Value

        End Set

    End Property


    <Description("Отметка прохождения трассы")> _
    <Category("Для ГНБ")>
    <sys_prFilter.DynamicPropertyFilter("IsGNB", "True")>
    <DisplayName("Отметка низа")> _
    <Browsable(False)>
    Public Property GNB_PIK() As String
        Get
            Try
                ' Falls back to the left elevation TrassaPiket.x whenever gnbPik or its H1 is
                ' missing, so an unset ГНБ elevation displays the network's start elevation.
                Return gnbPik.H1.H
            Catch ex As Exception
                Return TrassaPiket.x
            End Try
        End Get
        Set(ByVal Value As String)
            ' A missing H1 is created first, seeded with the left elevation and the label "не
            ' определен", so StdVal_SetHval always has an elevation object to write into.
            If gnbPik.H1 Is Nothing Then
                gnbPik.H1 = New descrH(TrassaPiket.x, "не определен")
            End If
            StdVal_SetHval(Value, gnbPik.H1.H, True, True)
        End Set
    End Property


    <sys_prFilter.DynamicPropertyFilter("IsGNB", "True")>
    <Description("Начальный уклон, %")> _
    <Category("Для ГНБ")>
    <DisplayName("1.Нач. уклон, %")> _
    Public Property GNBStartUklon() As Double
        Get
            Return _GNBStartUklon
        End Get
        Set(ByVal value As Double)
            _GNBStartUklon = value

            ' Zero is treated as "not set" and replaced by 20, so a zero slope cannot be stored.
            ' Negative and other non-zero values are kept as given.
            If _GNBStartUklon = 0 Then _GNBStartUklon = 20

        End Set
    End Property

End Class
End Namespace
