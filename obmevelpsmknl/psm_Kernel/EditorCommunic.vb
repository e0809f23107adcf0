' Adapts one Communic network segment to a property grid: each visible property reads or writes a
' field of the wrapped segment, and the hidden Boolean properties are named by
' DynamicPropertyFilter attributes to show or hide editors by network type, by chamber status and
' by whether attached objects exist. Text input is parsed into numbers for distances, wall
' thickness, diameter and elevations. The elevation, depth and slope setters all go through the
' same path: change one end of the axis, mark the well at that end, carry the new elevation to the
' linked or neighbouring segment, then reassign the grid's selected objects. The telephone block
' setters recompute the project height, and the trench width is derived from the block values. The
' FixatorSize and FixatorAutoCalc values set here decide which end a slope edit keeps fixed and
' whether neighbours of a gravity line follow.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_CollImp
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Global.psm_sec_calc_impoint
Imports obmevel.psm_knl.psm_Global.settings
Imports obmevel.psm_knl.psm_Global.psm_Vars

Namespace psm_Kernel
''' <summary>
''' Property-grid view of a single Communic. Apart from the cached channel geometry and the two
''' section-name strings, every value lives in the wrapped segment, so several editors over one
''' segment always show the same data.
''' </summary>
<Serializable()> Public Class EditorCommunic
    Inherits sys_filter_propertyBase

    ''' <summary>
    ''' The wrapped segment. It is set once in the constructor and read by every property, including
    ''' the section-name lookup that runs right after it is assigned.
    ''' </summary>
    Dim EditObj As Communic

    <ComponentModel.Category(" Общие"), ComponentModel.Description("Устанавливает, следует ли рисовать трубу на участке"),
     ComponentModel.DisplayName("Рисовать")>
    Property ShowPipe() As Boolean
        Get
            Return EditObj.ShowPipe
        End Get
        Set(ByVal value As Boolean)
            EditObj.ShowPipe = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the raw text as last accepted. The setter stores the text and the parsed
    ''' list together, and only when parsing finds at least one number, so sDists and dists stay in
    ''' step; text with no number leaves both unchanged.
    ''' </summary>
    <ComponentModel.Category(" Сечение"), ComponentModel.DisplayName("Между трубами"), ComponentModel.Description("Расстояния между осями труб, мм " & vbCrLf & "(по умолчанию принимается как L=2D)" & vbCrLf & _
                                     " Примеры ввода:" & vbCrLf & "800 или 350 500")>
    Property DistTrb() As String
        Get
            Return EditObj.sDists

        End Get
        Set(ByVal value As String)
            Dim vals As List(Of Integer) = Nothing
            ' isValidVals has no declared return type, so its result is an Object and is converted
            ' here. For example, "350 500" gives a new list [350, 500] that replaces dists.
            If CBool(isValidVals(value, " ", vals)) Then
                EditObj.sDists = value
                EditObj.dists = vals
            End If
        End Set
    End Property
    ''' <summary>
    ''' Parses separated integers into vals, which is cleared or created first, and returns True
    ''' when the list is not empty. Runs of three and then two spaces are shortened before the
    ''' split, and any empty tokens left by longer runs fail IsNumeric and are skipped.
    ''' </summary>
    Private Function isValidVals(ByVal s As String, ByVal sep As String, ByRef vals As List(Of Integer))
        s = s.Replace("   ", " ")
        s = s.Replace("  ", " ")
        If vals Is Nothing Then
            vals = New List(Of Integer)
        Else
            vals.Clear()
        End If
        Try
            Dim ss = s.Split(sep)
            ' Non-numeric tokens are dropped silently, so "800 x 500" yields 800 and 500 and is
            ' accepted. Text is accepted when at least one number is found. A fractional distance
            ' is rounded to whole millimetres, as the segment reads its text.
            For Each ns As String In ss
                If IsNumeric(ns) Then
                    ' CInt rounds halves to the even integer, so "350.5" gives 350 and "351.5"
                    ' gives 352.
                    vals.Add(CInt(_CDBL(ns)))
                End If
            Next
            Return vals.Count > 0
        Catch ex As Exception
            ' If the split throws, the whole trimmed text is tried as one number, so a single
            ' value can still be accepted.
            If IsNumeric(s.Trim) Then
                vals.Add(CInt(_CDBL(s.Trim)))
                Return vals.Count > 0
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' EditObj has to be assigned before GetNameSec runs, because the lookup reads the segment's
    ''' own section and then its route's default. Both section lists start with the same name.
    ''' </summary>
    Sub New(ByRef Obj As Communic)
        EditObj = Obj
        _PRSEC = GetNameSec()
        _PRSEC_ALL = GetNameSec()
    End Sub

    <ComponentModel.Description("Толщина стенки трубы, в миллиметрах."), ComponentModel.DisplayName("Стенка трубы"),
     ComponentModel.Category("Геометрия"), sys_prFilter.DynamicPropertyFilter("isPro", "True")>
    Public Property wTrb() As String
        Get
            ' If no wall thickness is stored and SDR is positive, the thickness is derived as
            ' diameter / SDR and written back into the segment, so reading this property can
            ' change the model. For example, Dia_project 110 with SDR 11 gives "10.0". The 1e-9
            ' threshold stops a division by zero.
            If EditObj.wTrb = 0 AndAlso EditObj.wSDR > 1.0E-09 Then
                EditObj.wTrb = StdVal_ToString(EditObj.Dia_project / EditObj.wSDR, "0.0")
            End If
            Return StdVal_ToString(EditObj.wTrb, "0.#")
        End Get
        Set(ByVal value As String)
            ' The text is parsed into the segment's wTrb field, which is passed by reference.
            StdVal_SetHval(value, EditObj.wTrb, False, True)
        End Set
    End Property


    <ComponentModel.Description("Коэффициент. Отношение диаметра трубы Dia к толище стенки s трубы (Dia/s)"),
     ComponentModel.DisplayName("SDR"), ComponentModel.Browsable(False), ComponentModel.Category("Геометрия"),
     sys_prFilter.DynamicPropertyFilter("isPro", "True")>
    Public Property wSDR() As Double
        Get
            ' A gas line whose SDR is still 0 gets 17.6 stored on first read. wTrb reads
            ' EditObj.wSDR directly, so this default only feeds the thickness after this getter
            ' has run.
            If EditObj.MyTrassa IsNot Nothing AndAlso (EditObj.MyTrassa.TypeComm = "Газопровод" And EditObj.wSDR = 0) Then
                EditObj.wSDR = 17.6
            End If
            Return EditObj.wSDR
        End Get
        Set(ByVal value As Double)
            EditObj.wSDR = value
        End Set
    End Property

    <ComponentModel.Browsable(False)>
    Public ReadOnly Property IsVisDia() As Boolean
        Get
            Try
                ' The diameter editor is shown only for lines that are not electric, telephone or
                ' cable, not a chamber and not a heating network. And evaluates every operand, so
                ' a missing route throws here, and the Catch then hides the editor.
                Return Not IsEle And Not EditObj.IsKamera And Not EditObj.MyTrassa.TypeComm = "Теплосеть" And Not IsTel
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    <ComponentModel.Browsable(False)>
    Public ReadOnly Property isPro() As Boolean
        Get
            ' Drives the "isPro" filter that shows the project-only fields, such as wall
            ' thickness, trench data, bedding layers and picket text. An exception hides them.
            Try
                Return EditObj.IsProject
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Channel geometry is built from the segment on first read and then cached for the life of
    ''' this editor, unless the setter replaces it.
    ''' </summary>
    Private _KG As Kanal_Geometric
    Private _strProjDia As String = ""
    <ComponentModel.Category("Геометрия"), ComponentModel.DisplayName("Геометрия канала"), ComponentModel.Description("Данные положения канала"), sys_prFilter.DynamicPropertyFilter("IsTPS", "True")>
    Public Property gDataKanal() As Kanal_Geometric
        Get
            If _KG Is Nothing Then
                _KG = New Kanal_Geometric(EditObj)
            End If
            Return _KG
        End Get
        Set(ByVal value As Kanal_Geometric)
            _KG = value
        End Set
    End Property

    <ComponentModel.DisplayName("Угол откоса"), sys_prFilter.DynamicPropertyFilter("isPro", "True"),
     ComponentModel.Category("Для ПОС"), ComponentModel.Description("Угол откоса (в градусах от 90-30)")>
    Property pos_Ugol_otkosa() As Integer
        Get
            ' A stored 0 means the angle is unset. For a telephone duct it becomes 76. If the
            ' route cannot be read, 90 is stored. For any other network type it stays 0 and 0 is
            ' returned.
            If EditObj.pos_Ugol_otkosa = 0 Then
                Try
                    If _MyTrassa().TypeComm = "Телефонная канализация" Then EditObj.pos_Ugol_otkosa = 76
                Catch ex As Exception
                    EditObj.pos_Ugol_otkosa = 90
                End Try
            End If
            Return EditObj.pos_Ugol_otkosa
        End Get
        Set(ByVal value As Integer)
            ' The angle is clamped to 30..90 degrees, so entering 120 stores 90 and entering 10
            ' stores 30.
            If value < 30 Then value = 30
            If value > 90 Then value = 90
            EditObj.pos_Ugol_otkosa = Math.Abs(value)
        End Set
    End Property
    ''' <summary>
    ''' The default trench bottom width is pipes × block height + (pipes − 1) × 20 + 2 × 100. For
    ''' example, 2 pipes with a 110 block height give 220 + 20 + 200 = 440. The result is also
    ''' written back through the pos_width_trashei property.
    ''' </summary>
    Sub Tel_Set_Def_WTranshei()
        Dim b2 As Integer = 20
        Dim w2 As Integer = tel_Count_trub_gorizontal
        Dim b1 As Integer = 100
        Dim w1 As Integer = HBLOCK
        EditObj.pos_width_trashei = w2 * w1 + (w2 - 1) * b2 + b1 * 2
        pos_width_trashei = EditObj.pos_width_trashei
    End Sub


    <ComponentModel.Category("Для ПОС"), ComponentModel.Description("Ширина низа траншеи, мм."), sys_prFilter.DynamicPropertyFilter("isPro", "True"),
     ComponentModel.DisplayName("Ширина низа, мм.")>
    Property pos_width_trashei() As Integer
        Get
            ' A stored 0 means unset and is replaced by 960, which is persisted, so a width of 0
            ' can never be kept.
            If EditObj.pos_width_trashei = 0 Then EditObj.pos_width_trashei = 960
            Return EditObj.pos_width_trashei
        End Get
        Set(ByVal value As Integer)
            EditObj.pos_width_trashei = value
        End Set
    End Property

    <ComponentModel.Category("Дополнительные объекты"), ComponentModel.Description("Высота слоя песчанной подготовки, мм."),
     sys_prFilter.DynamicPropertyFilter("isPro", "True"), ComponentModel.DisplayName("Подготовка песком, мм.")>
    Property ShowPodgotovka_pesok() As Integer
        Get
            Return EditObj.Podsypka
        End Get
        Set(ByVal value As Integer)
            EditObj.Podsypka = value
        End Set
    End Property
    <ComponentModel.Category("Дополнительные объекты"), ComponentModel.Description("Высота слоя бетонной подготовки, мм."),
     sys_prFilter.DynamicPropertyFilter("isPro", "True"), ComponentModel.DisplayName("Подготовка бетоном, мм.")>
    Property ShowPodgotovka_beton() As Integer
        Get
            Return EditObj.Betonka
        End Get
        Set(ByVal value As Integer)
            EditObj.Betonka = value
        End Set
    End Property

    <ComponentModel.Category("Оформление"), ComponentModel.Description("Текст комментария для пикета")>
    <sys_prFilter.DynamicPropertyFilter("isPro", "True")>
    <ComponentModel.DisplayName("ПИКЕТ")>
    Property PiketString() As String
        Get
            Return EditObj.Piket_String
        End Get
        Set(ByVal value As String)
            EditObj.Piket_String = value
        End Set
    End Property


    ''' <summary>
    ''' The value is stored as given. The DynamicPropertyList converter on this attribute supplies
    ''' the grid's drop-down for this property.
    ''' </summary>
    <ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList)),
     ComponentModel.Description("Тип прокладки участка сети"),
     ComponentModel.DisplayName("Тип прокладки сети"), ComponentModel.Category(" Общие")>
    Public Property TrbTypeProkl() As String
        Get
            Return EditObj.TrbTypeProkl
        End Get
        Set(ByVal value As String)
            EditObj.TrbTypeProkl = value
        End Set
    End Property

    <ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList)), ComponentModel.Description("Диаметр трубы, мм."), ComponentModel.Category("Геометрия"), sys_prFilter.DynamicPropertyFilter("IsVisDia", "True"), ComponentModel.DisplayName("Диаметр")>
    Property Dia() As String
        Get
            ' Diameter and wall are shown as "diameter:wall", for example "110:10", and the setter
            ' splits on the colon.
            Return EditObj.Dia_project & ":" & EditObj.sw
        End Get
        Set(ByVal value As String)
            Try
                ' Input with no colon, such as "110", assigns parts(0) first and then throws on
                ' parts(1). The Catch then stores the numeric value as the diameter again, and the
                ' wall is left unchanged.
                Dim parts() As String = value.Split(":")
                EditObj.Dia_project = parts(0)
                EditObj.sw = parts(1)
            Catch ex As Exception
                If IsNumeric(value.Trim) Then
                    EditObj.Dia_project = CInt(value)
                End If
            End Try
        End Set
    End Property

    <ComponentModel.Browsable(False)>
    ReadOnly Property IsEle() As Boolean
        Get
            Try
                ' Also True for telephone and cable ducts, so the HELE height editor appears for
                ' those lines as well as for the 110 kV electric network.
                Return EditObj.MyTrassa.TypeComm = "Сеть электроснабжения от 110 кВ" Or IsTel
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property IsTel() As Boolean
        Get
            Try
                Return EditObj.MyTrassa.TypeComm = "Телефонная канализация" Or EditObj.MyTrassa.TypeComm = "Кабельная канализация"
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property IsTPS() As Boolean
        Get
            Try
                ' Heating networks other than chambers show the channel geometry and the section
                ' lists.
                Return EditObj.MyTrassa.TypeComm = "Теплосеть" And Not EditObj.IsKamera
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.DisplayName("Высота линии"), ComponentModel.Description("Высота одной линии блока, мм."),
     ComponentModel.Category("Геометрия"), sys_prFilter.DynamicPropertyFilter("IsTel", "True")>
    Property HBLOCK() As Integer
        Get
            ' The order of the setter matters. The block height is stored first, then the project
            ' height is recomputed from it, and then the trench width is rebuilt using the new
            ' height.
            Return EditObj.TEL_H_BLOCK
        End Get
        Set(ByVal value As Integer)
            EditObj.TEL_H_BLOCK = value
            SetProjDia_for_telephone()
            Tel_Set_Def_WTranshei()
        End Set
    End Property

    Sub SetProjDia_for_telephone()
        ' Project height = H × projected rows + H × |existing rows| + gap × (rows − 1). For
        ' example, H 110 with 2 projected rows, 1 existing row and a 20 gap gives 220 + 110 + 40 =
        ' 370. A negative existing count is treated as positive. When there are no rows at all, sz
        ' − 1 is −1, so the result is minus one gap.
        Dim sz = EditObj.Tel_Proj_HCount + Math.Abs(EditObj.Tel_Exist_HCount)
        EditObj.Dia_project = EditObj.TEL_H_BLOCK * EditObj.Tel_Proj_HCount +
            EditObj.TEL_H_BLOCK * Math.Abs(EditObj.Tel_Exist_HCount) + EditObj.TEL_H_BLOCK_ZAZOR * (sz - 1)
    End Sub

    <ComponentModel.Description("Расстояние (по вертикали) между трубами блока, мм."),
     ComponentModel.DisplayName("Между трубами"), sys_prFilter.DynamicPropertyFilter("IsTel", "True"),
     ComponentModel.Category("Геометрия")>
    Property HBLOCK_ZAZOR() As Integer
        Get
            Return EditObj.TEL_H_BLOCK_ZAZOR
        End Get
        Set(ByVal value As Integer)
            ' Only the project height is recomputed here. The trench width formula uses its own
            ' fixed 20 spacing, so it does not depend on this gap.
            EditObj.TEL_H_BLOCK_ZAZOR = value
            SetProjDia_for_telephone()
        End Set
    End Property

    <ComponentModel.Description("Количество существующих рядов (по вертикали)"), ComponentModel.DisplayName("Кол-во сущ."),
     sys_prFilter.DynamicPropertyFilter("IsTel", "True"), ComponentModel.Category("Геометрия")>
    Property HtCountExist() As Integer
        Get
            Return EditObj.Tel_Exist_HCount
        End Get
        Set(ByVal value As Integer)
            ' Changing the existing row count rebuilds the project height, which is stored in
            ' Dia_project.
            EditObj.Tel_Exist_HCount = value
            SetProjDia_for_telephone()
        End Set
    End Property
    <ComponentModel.Description("Количество проектируемых рядов (по вертикали)"), ComponentModel.DisplayName("Кол-во пр."),
     sys_prFilter.DynamicPropertyFilter("IsTel", "True"), ComponentModel.Category("Геометрия")>
    Property HtCountProj() As Integer
        Get
            Return EditObj.Tel_Proj_HCount
        End Get
        Set(ByVal value As Integer)
            EditObj.Tel_Proj_HCount = value
            SetProjDia_for_telephone()
        End Set
    End Property

    <ComponentModel.Description("Количество проектируемых труб (по горизонтали)"), ComponentModel.DisplayName("Кол-во пр. по ширине"),
     sys_prFilter.DynamicPropertyFilter("IsTel", "True"), ComponentModel.Category("Геометрия")>
    Property tel_Count_trub_gorizontal() As Integer
        Get
            Return EditObj.tel_Count_trub_gorizontal
        End Get
        Set(ByVal value As Integer)
            ' The horizontal count is held at 1 or more, so the (pipes − 1) term of the trench
            ' formula is never negative.
            If value <= 0 Then value = 1
            EditObj.tel_Count_trub_gorizontal = value
            Tel_Set_Def_WTranshei()
        End Set
    End Property

    <ComponentModel.Description("Количество труб в сечении"), ComponentModel.DisplayName("Кол-во труб всего"),
     sys_prFilter.DynamicPropertyFilter("IsTel", "True"), ComponentModel.Category("Геометрия")>
    Property tel_Count_trub_ALL() As Integer
        Get
            Return EditObj.tel_Count_trub_ALL
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative counts are ignored without any message.
            If value > 0 Then EditObj.tel_Count_trub_ALL = value
        End Set
    End Property

    <ComponentModel.DisplayName("Высота"), ComponentModel.Category("Геометрия"),
     sys_prFilter.DynamicPropertyFilter("IsEle", "True"), ComponentModel.Description("Высота канала или блока сети, мм.")>
    Property HELE() As Integer
        Get
            ' HELE and KamH both edit Dia_project. For electric and duct lines, and for chambers,
            ' this shared field holds a height rather than a pipe diameter.
            Return EditObj.Dia_project
        End Get
        Set(ByVal value As Integer)
            EditObj.Dia_project = value
        End Set
    End Property
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property IsKam() As Boolean
        Get
            Try
                Return EditObj.IsKamera
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.Category("Геометрия"), sys_prFilter.DynamicPropertyFilter("IsKam", "True"), ComponentModel.Description("Высота камеры, мм."),
     ComponentModel.DisplayName("Высота")>
    Property KamH() As Integer
        Get
            Return EditObj.Dia_project
        End Get
        Set(ByVal value As Integer)
            EditObj.Dia_project = value
        End Set
    End Property

    <sys_prFilter.DynamicPropertyFilter("IsKam", "True"), ComponentModel.Category("Геометрия"), ComponentModel.Description("Отметка низа камеры, м."), ComponentModel.DisplayName("Отм низа")>
    Property KamHNiz() As String
        Get
            ' A chamber with no bottom elevation gets one copied from its top elevation, so the
            ' first read shows the top elevation as the bottom. The getter and the setter both
            ' create it when it is missing.
            If EditObj.AXE.H2 Is Nothing Then EditObj.AXE.H2 = New descrH(EditObj.AXE.H1.H, "не определен")
            Return StdVal_ToString(EditObj.AXE.H2.H, F_PIK_PR)
        End Get
        Set(ByVal value As String)
            If EditObj.AXE.H2 Is Nothing Then EditObj.AXE.H2 = New descrH(EditObj.AXE.H1.H, "не определен")
            StdVal_SetHval(value, EditObj.AXE.H2.H, True, True)
        End Set
    End Property

    Function _MyTrassa() As Trassa
        Return EditObj.MyTrassa
    End Function

    ''' <summary>
    ''' Returns the offset that converts between the stored axis elevation and the elevation the
    ''' route is measured at. It is −radius for a tray or bottom reading and +radius for a top
    ''' reading, and only for gas and water lines. It is 0 for any other case and on any exception.
    ''' </summary>
    Function GetRadiusForSetValH() As Double
        Dim f As Boolean = False
        GetRadiusForSetValH = 0
        Try
            f = _MyTrassa().TypeComm = "Газопровод" Or _MyTrassa().TypeComm = "Водопровод"
            If f Then
                If _MyTrassa().Type_Otm = "лоток" Or _MyTrassa().Type_Otm = "низ" Then
                    GetRadiusForSetValH = (-(EditObj.GetProjectRadius))
                ElseIf _MyTrassa.Type_Otm = "верх" Then
                    GetRadiusForSetValH = (EditObj.GetProjectRadius)
                End If
            End If
        Catch ex As Exception
            Return GetRadiusForSetValH
        End Try
        Return GetRadiusForSetValH
    End Function

    ''' <summary>
    ''' XmlIgnore keeps this derived depth out of XML serialization, since it is recomputed from
    ''' ground and axis elevations.
    ''' </summary>
    <ComponentModel.DisplayName("Заложение слева"), ComponentModel.Category("Геометрия"), Xml.Serialization.XmlIgnore(),
     ComponentModel.Description("Величина заложения участка сети слева от существующей (преимущественно от планируемой) земли, м."),
     sys_prFilter.DynamicPropertyFilter("IsKam", "False")>
    Property ZalLeft() As String
        Get
            ' Ground is sampled at the left end's x times the route's horizontal scale. If no
            ' point is found there, it is tried again 0.01 earlier. Planned ground is preferred
            ' over the first relief line.
            Try
                Dim r As Double = GetRadiusForSetValH()
                Dim xs = EditObj.AXE.x
                Dim mxs = _MyTrassa().ms.x
                Dim pRelef = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs, False)
                Dim pRed = _MyTrassa().GetRedZemPiket(xs * mxs)
                If pRelef Is Nothing Then
                    pRelef = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs - 0.01, False)
                End If
                If pRed Is Nothing Then
                    pRed = _MyTrassa().GetRedZemPiket(xs * mxs - 0.01)
                End If
                If pRed IsNot Nothing Then
                    ' Depth = ground − axis − offset − SelectSW/1000. For example, ground 150.00,
                    ' axis 148.00, a bottom reading with offset −0.05 and SelectSW 0 give 2.05.
                    Return StdVal_ToString((pRed.H1.H - EditObj.AXE.H1.H) - r - (EditObj.SelectSW / 1000), "#0.00")
                ElseIf pRelef IsNot Nothing Then
                    Return StdVal_ToString((pRelef.H1.H - EditObj.AXE.H1.H) - r - (EditObj.SelectSW / 1000), "#0.00")
                Else
                    ' When neither ground source has a point, and on any error, 0 is returned and
                    ' shown as "0".
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As String)
            ' The setter turns a depth into an elevation: ground − typed depth, for example 150.00
            ' − 2.00 = 148.00. The result is passed as text to the HLeft setter, so the well
            ' update, neighbour propagation and grid refresh there also apply.
            Try
                Dim r As Double = GetRadiusForSetValH()
                Dim xs = EditObj.AXE.x
                Dim mxs = _MyTrassa().ms.x
                Dim p = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs, False)
                Dim pRed = _MyTrassa().GetRedZemPiket(xs * mxs)
                If p Is Nothing Then
                    p = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs - 0.01, False)
                End If
                If pRed Is Nothing Then
                    pRed = _MyTrassa().GetRedZemPiket(xs * mxs - 0.01)
                End If
                Dim dd As piket = Nothing
                If p IsNot Nothing Then dd = p
                ' Planned ground wins when both sources exist. If neither exists, dd stays
                ' Nothing, the exception is swallowed, and no elevation changes.
                If pRed IsNot Nothing Then dd = pRed
                Dim valInput As Double = 0
                StdVal_SetHval(value, valInput, True, True)
                Dim valD As Double
                Dim ds = (dd.H1.H - valInput)
                StdVal_SetHval(CStr(ds), valD, True, True)
                Dim dh As New descrH(valD, "не определен")
                HLeft = dh.FH(True, "000.00")
            Catch ex As Exception

            End Try
        End Set
    End Property

    <sys_prFilter.DynamicPropertyFilter("IsKam", "False"), ComponentModel.DisplayName("Заложение справа"),
     ComponentModel.Category("Геометрия"), Xml.Serialization.XmlIgnore(),
     ComponentModel.Description("Величина заложения участка сети справа от существующей (преимущественно от планируемой) земли, м.")>
    Property ZalRight() As String
        Get
            Try
                Dim r As Double = GetRadiusForSetValH()
                ' The right side mirrors ZalLeft but uses AXE.base, the right end of the segment
                ' axis, for both the sampling x and the axis elevation.
                Dim xs = EditObj.AXE.base.x
                Dim mxs = _MyTrassa().ms.x
                Dim pRelef = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs, False)
                Dim pRed = _MyTrassa().GetRedZemPiket(xs * mxs)
                If pRelef Is Nothing Then
                    pRelef = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs - 0.01, False)
                End If
                If pRed Is Nothing Then
                    pRed = _MyTrassa().GetRedZemPiket(xs * mxs - 0.01)
                End If
                If pRed IsNot Nothing Then
                    Return StdVal_ToString((pRed.H1.H - EditObj.AXE.base.H1.H) - r - (EditObj.SelectSW / 1000), "#0.00")
                ElseIf pRelef IsNot Nothing Then
                    Return StdVal_ToString((pRelef.H1.H - EditObj.AXE.base.H1.H) - r - (EditObj.SelectSW / 1000), "#0.00")
                Else
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As String)
            ' Same depth-to-elevation path as ZalLeft, but the result is written through HRight,
            ' so the right-end neighbour rules apply.
            Try
                Dim r As Double = GetRadiusForSetValH()
                Dim xs = EditObj.AXE.base.x
                Dim mxs = _MyTrassa().ms.x
                Dim p = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs, False)
                Dim pRed = _MyTrassa().GetRedZemPiket(xs * mxs)
                If p Is Nothing Then
                    p = _MyTrassa().RelefLines(0).pGetCurrentH(xs * mxs - 0.01, False)
                End If
                If pRed Is Nothing Then
                    pRed = _MyTrassa().GetRedZemPiket(xs * mxs - 0.01)
                End If
                Dim dd As descrH = Nothing
                If p IsNot Nothing Then dd = New descrH(p.H1.H, "не определен")
                If pRed IsNot Nothing Then dd = New descrH(pRed.H1.H, "не определен")
                Dim valInput As Double = 0
                StdVal_SetHval(value, valInput, True, True)
                Dim valD As Double
                Dim ds = (dd.H - valInput)
                StdVal_SetHval(CStr(ds), valD, True, True)
                Dim dh As New descrH(valD, "не определен")
                HRight = dh.FH(True, "000.00")
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Converts a typed elevation to an axis elevation. A "низ" route adds the radius and a "верх"
    ''' route subtracts it. For example, 148.00 at the bottom with radius 0.05 gives 148.05. If the
    ''' route cannot be read, the parsed value is returned unchanged.
    ''' </summary>
    Private Function SetVal_OtmetkaByType(ByVal str_val As String) As Double
        Dim val As Double
        StdVal_SetHval(str_val, val, True, True)
        Try
            Dim n As Trassa = EditObj.MyTrassa
            Dim r As Double = EditObj.GetProjectRadius
            If n.Type_Otm = "низ" Then
                Return val + r
            ElseIf n.Type_Otm = "верх" Then
                Return val - r
            Else
                Return val
            End If
        Catch ex As Exception
            Return val
        End Try
    End Function
    <ComponentModel.Category("Геометрия"), ComponentModel.Description("Отметка слева, м."),
     ComponentModel.DisplayName("Отм. слева"), sys_prFilter.DynamicPropertyFilter("IsKam", "False")>
    Property HLeft() As String
        Get
            ' The getter asks the segment for the left elevation in the route's measurement type
            ' and adds back the SelectSW/1000 offset that the setter removes.
            Dim l1 = EditObj.GetVal_OtmetkaByType(False)
            Return StdVal_ToString(l1 + EditObj.SelectSW() / 1000, F_PIK_PR)
        End Get
        Set(ByVal value As String)
            Dim l = EditObj.AXE.H1.H
            ' The offset is subtracted before storing, so reading the property after a write
            ' returns the typed value whenever the segment's conversion mirrors
            ' SetVal_OtmetkaByType.
            Dim l1 = SetVal_OtmetkaByType(value)
            EditObj.AXE.H1.H = l1 - (EditObj.SelectSW() / 1000)
            ' The left well is marked as changed before any neighbour is touched.
            EditObj.SetColodecChange(False)
            Dim prevTrb = EditObj.GetPrevTrb(1)
            ' A first segment has no previous segment, so its left elevation goes into
            ' TrassaPiket.x and the route's segment data is saved.
            If prevTrb Is Nothing Then
                EditObj.MyTrassa.TrassaPiket.x = EditObj.AXE.H1.H
                _MyTrassa().SaveLocal_Data_Segments(False, False)
            Else
                ' A previous segment on a non-gravity line takes the new value at its right end,
                ' unless an LV_Trb link exists. A linked segment is updated below instead,
                ' whatever the line type.
                If (EditObj.MyTrassa.IsSamotek = False) And EditObj.LV_Trb Is Nothing Then
                    prevTrb.AXE.base.H1.H = EditObj.AXE.H1.H
                End If
            End If
            If EditObj.LV_Trb IsNot Nothing Then
                EditObj.LV_Trb.AXE.base.H1.H = EditObj.AXE.H1.H
            End If
            ' Reassigning SelectedObjects makes the grid read every property again, so derived
            ' values such as the slope and depths show the new elevation.
            If Fmain_ IsNot Nothing Then
                Fmain_.PropObj.SelectedObjects = Fmain_.EditorObjs
            End If
        End Set
    End Property
    <sys_prFilter.DynamicPropertyFilter("IsKam", "False"), ComponentModel.Category("Геометрия"), ComponentModel.Description("Отметка справа, м."),
     ComponentModel.DisplayName("Отм. справа")>
    Property HRight() As String
        Get
            Dim l1 = EditObj.GetVal_OtmetkaByType(True)
            Return StdVal_ToString(l1 + EditObj.SelectSW() / 1000, F_PIK_PR)
        End Get
        Set(ByVal value As String)
            ' This mirrors HLeft for the right end. A last segment writes TrassaPiket.y, and
            ' otherwise the next segment or the RV_Trb link takes the value at its left end.
            Dim l1 = SetVal_OtmetkaByType(value)
            EditObj.AXE.base.H1.H = l1 - (EditObj.SelectSW() / 1000)
            EditObj.SetColodecChange(True)
            Dim nextTrb = EditObj.GetNextTrb(1)
            If nextTrb Is Nothing Then
                EditObj.MyTrassa.TrassaPiket.y = EditObj.AXE.base.H1.H
                _MyTrassa().SaveLocal_Data_Segments(False, False)
            Else
                If (EditObj.MyTrassa.IsSamotek = False) And EditObj.RV_Trb Is Nothing Then
                    nextTrb.AXE.H1.H = EditObj.AXE.base.H1.H
                End If
            End If
            If EditObj.RV_Trb IsNot Nothing Then
                EditObj.RV_Trb.AXE.H1.H = EditObj.AXE.base.H1.H
            End If
            If Fmain_ IsNot Nothing Then
                Fmain_.PropObj.SelectedObjects = Fmain_.EditorObjs
            End If
        End Set
    End Property
    <sys_prFilter.DynamicPropertyFilter("IsKam", "False"), ComponentModel.Category("Геометрия"), ComponentModel.Description("Уклон трубы"), ComponentModel.DisplayName("Уклон")>
    Property Uklon() As String
        Get
            Return StdVal_ToString(EditObj.func_Uklon(), F_UKL)
        End Get
        Set(ByVal value As String)
            ' The slope keeps one end fixed. With "слева", right = left + V × Dist, so left
            ' 148.00, slope 0.005 and length 40 give 148.20. Otherwise left = right − V × Dist.
            Dim V As Double
            StdVal_SetHval(value, V, True, True)
            If FixatorSize = "слева" Then
                EditObj.AXE.base.H1.H = EditObj.AXE.H1.H + (V * (EditObj.Dist()))
                EditObj.SetColodecChange(True)
                If EditObj.RV_Trb IsNot Nothing Then
                    EditObj.RV_Trb.AXE.H1.H = EditObj.AXE.base.H1.H
                End If
                Dim nextTrb = EditObj.GetNextTrb(1)
                If nextTrb Is Nothing Then
                    EditObj.MyTrassa.TrassaPiket.y = EditObj.AXE.base.H1.H
                Else
                    ' Taken together with the next If, the neighbour follows on a pressure line
                    ' only when there is no RV_Trb link. It always follows on a gravity line when
                    ' auto-alignment is "Да". On a gravity line without auto-alignment it never
                    ' follows, except through the link.
                    If (EditObj.MyTrassa.IsSamotek = False Or FixatorAutoCalc = "Да") And EditObj.RV_Trb Is Nothing Then
                        nextTrb.AXE.H1.H = EditObj.AXE.base.H1.H
                    End If
                    If EditObj.MyTrassa.IsSamotek And FixatorAutoCalc = "Да" Then
                        nextTrb.AXE.H1.H = EditObj.AXE.base.H1.H
                    End If
                End If
            Else
                ' The right end is fixed here, so only the left end moves, and the left well,
                ' LV_Trb and the previous segment get the same propagation rules mirrored.
                EditObj.AXE.H1.H = EditObj.AXE.base.H1.H - (V * (EditObj.Dist()))
                EditObj.SetColodecChange(False)
                If EditObj.LV_Trb IsNot Nothing Then
                    EditObj.LV_Trb.AXE.base.H1.H = EditObj.AXE.H1.H
                End If
                Dim prevTrb = EditObj.GetPrevTrb(1)
                If prevTrb Is Nothing Then
                    EditObj.MyTrassa.TrassaPiket.x = EditObj.AXE.H1.H
                Else
                    If (EditObj.MyTrassa.IsSamotek = False Or FixatorAutoCalc = "Да") And EditObj.LV_Trb Is Nothing Then
                        prevTrb.AXE.base.H1.H = EditObj.AXE.H1.H
                    End If
                    If EditObj.MyTrassa.IsSamotek And FixatorAutoCalc = "Да" Then
                        prevTrb.AXE.base.H1.H = EditObj.AXE.H1.H
                    End If
                End If

            End If
            If Fmain_ IsNot Nothing Then
                Fmain_.PropObj.SelectedObjects = Fmain_.EditorObjs
            End If
        End Set
    End Property
    <ComponentModel.Category(" Общие"), ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))> _
    <sys_prFilter.DynamicPropertyFilter("IsKam", "False"), ComponentModel.DisplayName("Фиксатор"), ComponentModel.Description("Указавает, с какой стороны необходимо зафиксировать отмеку для изменения уклона участка.")>
    Property FixatorPiket() As String
        Get
            ' The fixator starts at "слева" on first read, so slope edits move the right end until
            ' the user changes it.
            If FixatorSize Is Nothing Then FixatorSize = "слева"
            Return FixatorSize
        End Get
        Set(ByVal value As String)
            ' After storing the side, the project selector is refreshed and the grid is reloaded.
            ' When there are no editor objects, the active route's editor is selected instead.
            FixatorSize = value
            If Fmain_ IsNot Nothing Then
                Fmain_.Project_Selector_Set()
                If Fmain_.EditorObjs Is Nothing Then
                    Fmain_.PropObj.SelectedObject = psm_User.functions.ActiveTrassaE()
                Else
                    Fmain_.PropObj.SelectedObjects = Fmain_.EditorObjs
                End If
            End If
        End Set
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property ShowAutoCalc() As Boolean
        Get
            Try
                ' Auto-alignment is offered only for gravity lines, the only case in which Uklon
                ' checks FixatorAutoCalc.
                Return EditObj.MyTrassa.IsSamotek
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <sys_prFilter.DynamicPropertyFilter("ShowAutoCalc", "True"), ComponentModel.DisplayName("Автовыравнивание")>
    <ComponentModel.Category(" Общие"), ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))> _
    <ComponentModel.Description("Указавает, следует ли приравнивать отметки участков фиксированной стороны. при изменении уклона.")>
    Property AutoCalcPiket() As String
        Get
            ' Defaults to "Да", so on gravity lines neighbours follow slope edits unless the user
            ' turns it off.
            If FixatorAutoCalc Is Nothing Then FixatorAutoCalc = "Да"
            Return FixatorAutoCalc
        End Get
        Set(ByVal value As String)
            FixatorAutoCalc = value
            If Fmain_ IsNot Nothing Then
                If Fmain_.EditorObjs Is Nothing Then
                    Fmain_.PropObj.SelectedObject = psm_User.functions.ActiveTrassaE()
                Else
                    Fmain_.PropObj.SelectedObjects = Fmain_.EditorObjs
                End If
            End If
        End Set
    End Property
    <sys_prFilter.DynamicPropertyFilter("IsKam", "False"), ComponentModel.Category(" Общие"), ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList)), ComponentModel.Description("Материал из которого изготавливается труба (Имя каталога труб из базы данных)."),
     ComponentModel.DisplayName("Материал")>
    Property Mater() As String
        Get
            Return EditObj.Mater
        End Get
        Set(ByVal value As String)
            If IsKam() Then EditObj.Mater = ""
            EditObj.Mater = value
        End Set
    End Property

    <ComponentModel.Browsable(False)>
    ReadOnly Property IsVisPlit() As Boolean
        Get
            ' The slab and insulation editors appear only when the segment already has those
            ' objects.
            Return Not EditObj.Plita Is Nothing
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property IsVisTep() As Boolean
        Get
            Return Not EditObj.TpIzo Is Nothing
        End Get
    End Property
    <ComponentModel.Category("Дополнительные объекты"), sys_prFilter.DynamicPropertyFilter("IsVisPlit", "True"), ComponentModel.Description("Железобетонные плиты"),
     ComponentModel.DisplayName("Плиты")>
    Property Plita() As Plit
        Get
            Return EditObj.Plita
        End Get
        Set(ByVal value As Plit)
            EditObj.Plita = value
        End Set
    End Property
    <ComponentModel.Category("Дополнительные объекты"), ComponentModel.Description("Теплоизоляционный блок"), ComponentModel.DisplayName("Теплоизоляция"),
     sys_prFilter.DynamicPropertyFilter("IsVisTep", "True")>
    Property Teplo() As TeploIzo
        Get
            Return EditObj.TpIzo
        End Get
        Set(ByVal value As TeploIzo)
            EditObj.TpIzo = value
        End Set
    End Property
    ''' <summary>
    ''' Cached section names shown in the two lists. Both are set to the current section in the
    ''' constructor and updated only through the setters.
    ''' </summary>
    Dim _PRSEC As String
    Dim _PRSEC_ALL As String
    ''' <summary>
    ''' Takes the segment's own section name first, then the route's default section, and returns ""
    ''' when both lookups fail.
    ''' </summary>
    Private Function GetNameSec() As String
        Try
            Return EditObj.prSecEn.Name
        Catch ex As Exception
            Try
                Return EditObj.MyTrassa.prdefSec.Name
            Catch ex_ As Exception
                Return ""
            End Try
        End Try
    End Function
    <ComponentModel.DisplayName("Сечения этой сети"), ComponentModel.Description("Список имен поперечных сечений, ранее выбранных для участков проектируемой сети."),
     ComponentModel.Category("Дополнительные объекты"), sys_prFilter.DynamicPropertyFilter("IsTPS", "True"), ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    Property PR_SEC_LOCAL_LIST() As String
        Get
            Return _PRSEC
        End Get
        Set(ByVal value As String)
            _PRSEC = value
            ' The False flag applies a name from the network's own list of used sections. The
            ' all-sections setter passes True for the library list.
            ObjAcCmd.COMM_SET_SEC_TRUBA(EditObj, value, False)
        End Set
    End Property
    <ComponentModel.Category("Дополнительные объекты"), ComponentModel.Description("Полный список имен поперечных сечений в из библиотеки."),
     ComponentModel.DisplayName("Все сечения"), sys_prFilter.DynamicPropertyFilter("IsTPS", "True"), ComponentModel.TypeConverterAttribute(GetType(sys_prFilter.DynamicPropertyList))>
    Property PR_SEC_ALL_LIST() As String
        Get
            Return _PRSEC_ALL
        End Get
        Set(ByVal value As String)
            _PRSEC_ALL = value
            ObjAcCmd.COMM_SET_SEC_TRUBA(EditObj, value, True)
        End Set
    End Property
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property IsVisFut() As Boolean
        Get
            Try
                Dim tmp = EditObj.MyTrassa.TypeComm
                ' Casings, storage tanks and sleeves share this filter. It covers eight network
                ' types, but not heating networks or cable ducts.
                Return tmp = "Газопровод" Or tmp = "Водопровод" Or _
                   tmp = "Дождевая канализация" Or tmp = "Дренаж" Or tmp = _
                   "Бытовая канализация" Or tmp = "Сеть электроснабжения от 110 кВ" Or tmp = "Телефонная канализация" Or tmp = "Напорная канализация"
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property


    <ComponentModel.Browsable(False)>
    ReadOnly Property IsLeftVisCol() As Boolean
        Get
            ' And binds tighter than Or, so the LColVis flag only qualifies water lines and
            ' pressure sewers. Rain, drainage and domestic sewers, telephone and cable ducts and
            ' heating networks always show the left well. There is no Catch here, so the route
            ' must be set.
            Dim v = EditObj.MyTrassa.TypeComm
            Return (EditObj.LColVis And v = "Водопровод") Or _
            (v = "Дождевая канализация" Or v = "Дренаж" Or _
             v = "Бытовая канализация" Or v = "Телефонная канализация" Or v = "Кабельная канализация" Or v = "Теплосеть" Or v = "Напорная канализация" And EditObj.LColVis)
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property IsRightVisCol() As Boolean
        Get
            ' Same rule as the left side, using RColVis for the right well.
            Dim v = EditObj.MyTrassa.TypeComm
            Return (EditObj.RColVis And v = "Водопровод") Or _
            (v = "Дождевая канализация" Or v = "Дренаж" Or _
             v = "Бытовая канализация" Or v = "Телефонная канализация" Or v = "Кабельная канализация" Or v = "Теплосеть" Or v = "Напорная канализация" And EditObj.RColVis)
        End Get
    End Property

    <ComponentModel.Browsable(False)>
    ReadOnly Property ISGAZ() As Boolean
        Get
            Try
                Return EditObj.MyTrassa.TypeComm = "Газопровод"
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property ISGAZ_TPS() As Boolean
        Get
            Try
                Return EditObj.MyTrassa.TypeComm = "Газопровод" Or EditObj.MyTrassa.TypeComm = "Теплосеть"
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property IS_TPS() As Boolean
        Get
            Try
                Return EditObj.MyTrassa.TypeComm = "Теплосеть"
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <ComponentModel.Browsable(False)>
    ReadOnly Property ISVodKan() As Boolean
        Get
            Try
                ' Hydraulic characteristics are shown only for rain sewers, domestic sewers and
                ' drainage.
                Return EditObj.MyTrassa.TypeComm = "Дождевая канализация" Or EditObj.MyTrassa.TypeComm = "Бытовая канализация" Or EditObj.MyTrassa.TypeComm = "Дренаж"
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property
    <sys_prFilter.DynamicPropertyFilter("ISVodKan", "True"), ComponentModel.DisplayName("Гидравл. хар-ки"), ComponentModel.Category("Дополнительные объекты"),
     ComponentModel.Description("Данные годравлических характеристик")>
    ReadOnly Property Q_DEF() As Q_definition
        Get
            Return EditObj.qDef
        End Get
    End Property
    <sys_prFilter.DynamicPropertyFilter("IsVisFut", "True"), ComponentModel.DisplayName("Футляр"), ComponentModel.Category("Дополнительные объекты"),
     ComponentModel.Description("Данные проектируемого футляра")>
    Property PR_FUTLAR() As psmFutlar
        Get
            Return EditObj.prFut
        End Get
        Set(ByVal value As psmFutlar)
            EditObj.prFut = value
        End Set
    End Property


    <sys_prFilter.DynamicPropertyFilter("IsVisFut", "True"), ComponentModel.Category("Дополнительные объекты"), ComponentModel.DisplayName("Накопительная емкость"),
     ComponentModel.Description("Параметры накопительной емкости")>
    Property PR_EMKOST() As psmEmkost
        Get
            Return EditObj.prEmk
        End Get
        Set(ByVal value As psmEmkost)
            EditObj.prEmk = value
        End Set
    End Property

    <sys_prFilter.DynamicPropertyFilter("IsVisFut", "True"), ComponentModel.Category("Дополнительные объекты"), ComponentModel.DisplayName("Обойма"),
     ComponentModel.Description("Данные проектируемой обоймы")>
    Property PR_OBOYMA() As psmFutlar
        Get
            Return EditObj.prOboyma
        End Get
        Set(ByVal value As psmFutlar)
            EditObj.prOboyma = value
        End Set
    End Property

    <ComponentModel.DisplayName("Контрольная трубка"), ComponentModel.Description("Данные для контрольной трубки"),
     ComponentModel.Category("Дополнительные объекты"), sys_prFilter.DynamicPropertyFilter("ISGAZ", "True"), Xml.Serialization.XmlIgnore()>
    Property eContTRb() As ControlTruba
        Get
            Return EditObj.TrbControl
        End Get
        Set(ByVal value As ControlTruba)
            EditObj.TrbControl = value
        End Set
    End Property

    ''' <summary>
    ''' There is no visibility filter here, so the tee branch editor appears for every network type.
    ''' </summary>
    <ComponentModel.DisplayName("Тройниковое ответвление"), ComponentModel.Description("Тройниковое ответвление в ППУ изоляции для спускников ТС"), ComponentModel.Category("Дополнительные объекты"), Xml.Serialization.XmlIgnore()>
    Property eTroinicTRb() As Troinik_otvetvlenie
        Get
            Return EditObj.Troynic
        End Get
        Set(ByVal value As Troinik_otvetvlenie)
            EditObj.Troynic = value
        End Set
    End Property

    <ComponentModel.DisplayName("Кран типовой"), ComponentModel.Description("Данные размещения крана типового по справочнику"), ComponentModel.Category("Дополнительные объекты"),
     sys_prFilter.DynamicPropertyFilter("ISTPS", "True"), Xml.Serialization.XmlIgnore()>
    Property PPU_Kran() As Kran_PPU
        Get
            Return EditObj.trb_Kran_PPU
        End Get
        Set(ByVal value As Kran_PPU)
            EditObj.trb_Kran_PPU = value
        End Set
    End Property

    <ComponentModel.DisplayName("Кран усл.об."), ComponentModel.Description("Данные размещения крана условным обозначением"),
     ComponentModel.Category("Дополнительные объекты"), sys_prFilter.DynamicPropertyFilter("ISGAZ_TPS", "True"), Xml.Serialization.XmlIgnore()>
    Property eKran() As ControlTruba
        Get
            Return EditObj.Kran
        End Get
        Set(ByVal value As ControlTruba)
            EditObj.Kran = value
        End Set
    End Property


    <ComponentModel.DisplayName("Колодец слева"), ComponentModel.Description("Данные колодца слева от участка"),
     ComponentModel.Category("Колодцы участка"), sys_prFilter.DynamicPropertyFilter("IsLeftVisCol", "True"), Xml.Serialization.XmlIgnore()>
    Property eDtColLeft() As EditorColodec
        Get
            ' Every read builds a new EditorColodec for the segment and its left well. The setter
            ' stores the wrapper's EditObj as the left well.
            Return New EditorColodec(EditObj, EditObj.dtColLeft)
        End Get
        Set(ByVal value As EditorColodec)
            EditObj.dtColLeft = value.EditObj
        End Set
    End Property
    <ComponentModel.DisplayName("Колодец справа"), ComponentModel.Description("Данные колодца справа от участка"),
     ComponentModel.Category("Колодцы участка"), sys_prFilter.DynamicPropertyFilter("IsRightVisCol", "True"), Xml.Serialization.XmlIgnore()>
    Property eDtColRight() As EditorColodec
        Get
            ' When a next segment exists, the right well is that segment's left well, so adjacent
            ' segments share one well record. Only the last segment edits its own dtColRight.
            If Not EditObj.GetNextTrb(1) Is Nothing Then
                Return New EditorColodec(EditObj.GetNextTrb(1), EditObj.GetNextTrb(1).dtColLeft)
            Else
                Return New EditorColodec(EditObj, EditObj.dtColRight)
            End If
        End Get
        Set(ByVal value As EditorColodec)
            If Not EditObj.GetNextTrb(1) Is Nothing Then
                EditObj.GetNextTrb(1).dtColLeft = value.EditObj
            Else
                EditObj.dtColRight = value.EditObj
            End If
        End Set
    End Property
End Class
End Namespace
