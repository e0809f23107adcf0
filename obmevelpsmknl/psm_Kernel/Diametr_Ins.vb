' Holds serializable data types for a network profile: a typed list of Stack objects, a surface
' object (ObjPoverh) with its typed list, and a product item (Colodec_Izdelie) classed by a
' numeric Forma code. ObjPoverh keeps its kind in _TypeObj, which is exposed as Name. Its grid
' attributes name other members by string ("Name", "opCreateble", "opEditor", "Soor", "SoorAny"),
' so whether one property is shown depends on the values of others. ObjPoverh.Copy makes a deep
' copy by an XML round trip. Colodec_Izdelie turns short text formulas into placement offsets, and
' Select_LOT_H1_H2 stores the second offset in H2Lot as a side effect.
Namespace psm_Kernel
''' <summary>
''' Plain container with a centre point, a double named mas and a flag that starts False; it has no
''' behavior of its own.
''' </summary>
Public Class StatusImageProfil
    Public CentrPnt As System.Drawing.Point
    Public mas As Double
    Public OneActivate As Boolean = False
End Class


'Сериализуемые классы для храниния объектов вставок диаметров
<Serializable()>
Public Class Historys
    Inherits CollectionBase
    ''' <summary>
    ''' Typed CollectionBase list of Stack items. On Error Resume Next makes Add swallow any
    ''' exception from the inner list, so a failed add leaves the list unchanged and gives the
    ''' caller no signal.
    ''' </summary>
    Public Sub Add(item As Stack)
        On Error Resume Next
        List.Add(item)
    End Sub
    ''' <summary>
    ''' Bounds are checked here rather than left to RemoveAt; with Count 3 only indexes 0 to 2 are
    ''' accepted, and anything else throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        ' проверка на попадание в диапазон индексов
        If (Index > Count - 1 Or Index < 0) Then
            Throw New System.ArgumentOutOfRangeException("Индекс вне диапазона")
        Else
            List.RemoveAt(Index)
        End If
    End Sub
    Default Public Property Item(ByVal index As Integer) As Stack
        Get
            ' Reads never throw: an out-of-range index or a failed cast is caught and returns
            ' Nothing, the same as a stored Nothing. The setter has no guard and lets the list
            ' throw.
            Try
                If List.Item(index) IsNot Nothing Then
                    Return CType(List.Item(index), Stack)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Stack)
            List.Item(index) = Value
        End Set
    End Property
End Class


''' <summary>
''' The filter strings on the properties below must be kept in step if Name, opCreateble, opEditor,
''' Soor or SoorAny are renamed, because they refer to these members by name.
''' </summary>
<Serializable()>
Public Class ObjPoverh
    Inherits sys_filter_propertyBase

    ''' <summary>
    ''' Both sides are upper-cased, so the match ignores case. _TypeObj must already be set, because
    ''' Name returns it directly and ToUpper on Nothing throws NullReferenceException.
    ''' </summary>
    Public Function IsCotlovan() As Boolean
        Return Me.Name.ToUpper = "Котлован".ToUpper
    End Function

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to rebuild the object inside Copy.
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' Ties the object to an axis and a Communic. Sizes and all other parameters keep their field
    ''' defaults.
    ''' </summary>
    Sub New(ByVal _axe As piket, ByVal _Name As String, ByVal myTrb As Communic, ByVal _subType As String)
        AXE = _axe
        _TypeObj = _Name
        MyTruba = myTrb
        _SubTypeObj = _subType
    End Sub
    ''' <summary>
    ''' Sets the two support sizes. AXE and MyTruba stay Nothing.
    ''' </summary>
    Sub New(ByVal _Name As String, ByVal aopH As Integer, ByVal aopL As Integer, ByVal _subType As String)
        _opH = aopH
        _opL = aopL
        _TypeObj = _Name
        _SubTypeObj = _subType
    End Sub

    Public AXE As piket ' оси сети. по идее один на всю сеть. в Axes хранятся все такие
    Public _TypeObj As String ' тип объекта
    Public _SubTypeObj As String  ' подвид объекта
    <System.ComponentModel.Browsable(False)>
    Public Property ProfPos As piket ' Позиция объекта на координатной оси
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property Name As String
        Get
            Return Me._TypeObj
        End Get
    End Property
    <System.ComponentModel.DisplayName("Тип")>
    <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
    <System.ComponentModel.Category(" Общие")>
    <System.ComponentModel.Description("Тип объекта")>
    Public Property SubTypeObj() As String
        Get
            Return _SubTypeObj
        End Get
        Set(value As String)
            _SubTypeObj = value
        End Set
    End Property
    Public PovRight As String ' признак слева (прямая сторона) хранится название трассы
    <System.ComponentModel.Browsable(False)>
    Public PntRight As psm_atm.obmevel.psm_point2d
    Public PovLeft As String '   признак справа (обратная сторона)
    <System.ComponentModel.Browsable(False)>
    Public PntLeft As psm_atm.obmevel.psm_point2d
    Public MyTruba As Communic 'связанная  труба !!!!!!
    '-----------------Параметры Опоры----------------------Параметры Опоры----------------------
    Private _opNum As String
    <System.ComponentModel.DisplayName("Номер")>
    <System.ComponentModel.Category(" Общие")>
    <sys_prFilter.DynamicPropertyFilter("opEditor", "True")>
    <System.ComponentModel.Description("Номер опоры")>
    Public Property opNum As String
        Get
            Return _opNum
        End Get
        Set(value As String)
            _opNum = value
        End Set
    End Property

    ''' <summary>
    ''' -1 means no start number. The setter maps every non-positive value to it, so 0 becomes -1
    ''' while 7 stays 7. Because of XmlIgnore, a Copy comes back with -1.
    ''' </summary>
    Private _opStartNum As Integer = -1
    <System.Xml.Serialization.XmlIgnore()>
    <System.ComponentModel.Description("Указавает с какого номера начать нумеровать опоры")>
    <System.ComponentModel.DisplayName("Начать с номера")>
    <System.ComponentModel.Category(" Общие")>
    <sys_prFilter.DynamicPropertyFilter("Name", "Опора")>
    Public Property opStartNum As Integer
        Get
            Return _opStartNum
        End Get
        Set(value As Integer)
            If value <= 0 Then value = -1
            _opStartNum = value
        End Set
    End Property
    Private _opH As Integer
    <System.ComponentModel.DisplayName("Размер поперёк, мм.")>
    <System.ComponentModel.Category("Геометрия")>
    <sys_prFilter.DynamicPropertyFilter("opCreateble", "True")>
    <System.ComponentModel.Description("Размер опоры поперек оси сети, мм.")>
    Public Property opH As Integer
        Get
            Return _opH
        End Get
        Set(value As Integer)
            _opH = value
        End Set
    End Property

    Private _opL As Integer
    <sys_prFilter.DynamicPropertyFilter("Name", "Опора")>
    <System.ComponentModel.Category("Геометрия")>
    <System.ComponentModel.DisplayName("Размер вдоль, мм.")>
    <System.ComponentModel.Description("Размер опоры вдоль оси сети, мм.")>
    Public Property opL As Integer
        Get
            Return _opL
        End Get

        Set(value As Integer)
            _opL = value
        End Set
    End Property

    Private _opMode As String = "Вручную, от заданной точки"
    <System.ComponentModel.DisplayName("Способ размещения")>
    <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
    <sys_prFilter.DynamicPropertyFilter("Name", "Опора")>
    <System.ComponentModel.Description("Способ размещения опор")>
    <System.ComponentModel.Category(" Общие")>
    Public Property opMode As String
        Get
            Return _opMode
        End Get
        Set(value As String)
            _opMode = value
        End Set
    End Property

    Private _opDist As Integer
    <System.ComponentModel.DisplayName("Дистанция, мм.")>
    <sys_prFilter.DynamicPropertyFilter("opCreateble", "True")>
    <System.ComponentModel.Description("Указывает на какое расстояние (в мм.) сместить объект от точки вставки вдоль оси сети")>
    <System.ComponentModel.Category("Геометрия")>
    Public Property opDist As Integer
        Get
            Return _opDist
        End Get
        Set(value As Integer)
            _opDist = value
        End Set
    End Property

    Private _opCountCreate As Integer = 1
    <System.Xml.Serialization.XmlIgnore()>
    <System.ComponentModel.Category(" Общие")>
    <sys_prFilter.DynamicPropertyFilter("opCreateble", "True")>
    <System.ComponentModel.DisplayName("Количество")>
    <System.ComponentModel.Description("Количество создаваемых опор")>
    Public Property opCountCreate As Integer
        Get
            Return _opCountCreate
        End Get
        Set(value As Integer)
            _opCountCreate = value
        End Set
    End Property

    Private _opCreateble As Boolean
    <System.ComponentModel.Browsable(False)>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property opCreateble As Boolean
        Get
            ' True only when the stored flag is set and Name is exactly "Опора". For any other
            ' type it is False whatever the flag holds.
            Return _opCreateble And Name = "Опора"
        End Get
        Set(value As Boolean)
            _opCreateble = value
        End Set
    End Property

    Private _opEditor As Boolean
    <System.ComponentModel.Browsable(False)>
    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property opEditor As Boolean
        Get
            ' For "Опора" exactly one of opCreateble and opEditor is True, so the grid shows opNum
            ' in edit mode and opH, opDist and opCountCreate in create mode. For other names both
            ' are False.
            Return Not _opCreateble And Name = "Опора"
        End Get
    End Property

    Private _HSt As String = "<Не определен>"
    <ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))>
    <sys_prFilter.DynamicPropertyFilter("Name", "Здание")>
    <System.ComponentModel.DisplayName("Статус")>
    <System.ComponentModel.Category(" Общие")>
    Public Property HStatus As String
        Get
            Return _HSt
        End Get
        Set(value As String)
            _HSt = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property Soor As Boolean
        Get
            ' The test SubTypeObj = "" is also True for Nothing, because VB string equality treats
            ' Nothing as empty. With no subtype, Name decides. Otherwise only the subtype counts,
            ' so Name "Здание" with subtype "X" gives False.
            If SubTypeObj = "" Then
                Return Name = "Здание" Or Name = "Котлован"
            Else
                Return SubTypeObj = "Котлован" Or SubTypeObj = "Здание"
            End If
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property SoorAny As Boolean
        Get
            ' True for any non-empty subtype, even one that is neither building nor pit. So HH and
            ' Zd_Mater appear in more cases than the fields filtered on Soor.
            Return SubTypeObj <> "" OrElse (Name = "Здание" Or Name = "Котлован")
        End Get
    End Property

    Private _HH As Double = 3

    <sys_prFilter.DynamicPropertyFilter("SoorAny", "True")>
    <System.ComponentModel.Category("Геометрия")>
    <System.ComponentModel.Description("Высота, надземной части сооружения, в метрах.")>
    <System.ComponentModel.DisplayName("Высота надзем.")>
    Public Property HH As Double
        Get
            Return _HH
        End Get
        Set(value As Double)
            Try
                _HH = value
            Catch ex As Exception
            End Try
        End Set
    End Property
    ' +++++++++++++  параметры котлована
    Private _H_Podval As Double = 1  'высота подвала (Котлован)
    <System.ComponentModel.Category("Геометрия")>
    <sys_prFilter.DynamicPropertyFilter("Soor", "True")>
    <System.ComponentModel.Description("Высота подземной части сооружения, в метрах")>
    <System.ComponentModel.DisplayName("01. Высота подзем.")>
    Public Property Hpodval As Double
        Get
            Return _H_Podval
        End Get
        Set(value As Double)
            Try
                ' Zero or negative input is ignored and the previous value (at first 1) is kept.
                If value > 0 Then _H_Podval = value
            Catch ex As Exception
            End Try

        End Set
    End Property
    Private _ZdEtazhCount As Integer = 0 ' количество этажей
    <System.ComponentModel.Description("Количество этажей здания")>
    <System.ComponentModel.DisplayName("02. Этажей")>
    <System.ComponentModel.Category("Геометрия")>
    <sys_prFilter.DynamicPropertyFilter("Soor", "True")>
    Public Property Zd_EtazhCount As Double
        Get
            Return _ZdEtazhCount
        End Get
        Set(value As Double)
            Try
                ' Setting the count also recomputes the total height from the floor height. For
                ' example, 5 floors with the default 3 m floor height gives Zd_H 15. Non-positive
                ' input changes nothing.
                If value > 0 Then
                    _ZdEtazhCount = CInt(value)
                    _Zd_H = value * _ZdEtH
                End If
            Catch ex As Exception
            End Try

        End Set
    End Property
    Private _ZdEtH As Double = 3
    <System.ComponentModel.DisplayName("03. Высота этажа")>
    <System.ComponentModel.Description("Условная высота одного этажа здания в метрах")>
    <System.ComponentModel.Category("Геометрия")>
    <sys_prFilter.DynamicPropertyFilter("Soor", "True")>
    Public Property Zd_Height As Double
        Get
            Return _ZdEtH
        End Get
        Set(value As Double)
            Try
                ' Changing the floor height recomputes Zd_H from the stored count: 4 floors at 2.5
                ' gives 10. While the count is still 0, Zd_H becomes 0.
                If value > 0 Then
                    _ZdEtH = value
                    _Zd_H = value * _ZdEtazhCount
                End If
            Catch ex As Exception
            End Try

        End Set
    End Property

    Private _ZdMat As String
    <System.ComponentModel.Category("Геометрия")>
    <sys_prFilter.DynamicPropertyFilter("SoorAny", "True")>
    <System.ComponentModel.Description("Материал или марка сооружения")>
    <System.ComponentModel.DisplayName("04. Материал")>
    Public Property Zd_Mater As String
        Get
            Return _ZdMat
        End Get
        Set(value As String)
            _ZdMat = value
        End Set
    End Property

    Private _Zd_Type As String
    <System.ComponentModel.DisplayName("05. Тип")>
    <sys_prFilter.DynamicPropertyFilter("Soor", "True")>
    <System.ComponentModel.Description("Тип здания")>
    <System.ComponentModel.Category("Геометрия")>
    Public Property Zd_Type As String
        Get
            ' The getter rewrites a Nothing or blank value to "<Нет>" and stores it. After any
            ' read the field is never empty, and a later Copy serializes the placeholder.
            If _Zd_Type Is Nothing Then
                _Zd_Type = "<Нет>"
            Else
                If _Zd_Type.Trim() = "" Then _Zd_Type = "<Нет>"
            End If

            Return _Zd_Type
        End Get
        Set(value As String)
            _Zd_Type = value
        End Set
    End Property

    Private _Zd_H As Double
    <System.ComponentModel.Category("Геометрия")>
    <sys_prFilter.DynamicPropertyFilter("Soor", "True")>
    <System.ComponentModel.Description("Высота сооружения")>
    <System.ComponentModel.DisplayName("06. Высота")>
    Public Property Zd_H As Double
        Get
            Return _Zd_H
        End Get
        Set(value As Double)
            ' A direct write overrides the floors × floor-height product until the count or the
            ' floor height is set again.
            _Zd_H = value
        End Set
    End Property


    ''' <summary>
    ''' Serializes to an XML string through an invariant-culture writer and reads it back into a new
    ''' instance. Only members XmlSerializer handles are carried over. XmlIgnore members come back
    ''' at their defaults: opStartNum -1, opCountCreate 1, opCreateble False. Any failure, such as a
    ''' member type the serializer cannot process, returns Nothing instead of throwing.
    ''' </summary>
    Public Function Copy() As ObjPoverh
        Dim Result As ObjPoverh
        Try
            Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(ObjPoverh))
            Dim sb As New System.Text.StringBuilder()
            Dim w As New System.IO.StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
            xs.Serialize(w, Me)
            Dim r As New System.IO.StringReader(sb.ToString())
            Result = CType(xs.Deserialize(r), ObjPoverh)
        Catch ex As Exception
            Return Nothing
        End Try
        Return Result
    End Function
End Class

<Serializable()>
Public Class ObjPoverhs
    Inherits CollectionBase

    Public Function dialogInfo() As CustomCollection ' получаем конфигурационный диалог объекта
        ' Only the current Count and fixed arguments are passed to CustomCollection; no item data
        ' is read.
        Dim Result As New CustomCollection(Count, "pov", False, "")
        Return Result
    End Function

    Public Sub Add(item As ObjPoverh)
        ' As in Historys, errors from the inner list are swallowed silently.
        On Error Resume Next
        List.Add(item)
    End Sub
    Public Sub Insert(index As Integer, val As ObjPoverh)
        ' No check of its own. List.Insert throws for an index below 0 or above Count, and index =
        ' Count appends.
        List.Insert(index, val)
    End Sub
    Public Sub Remove(ByVal Index As Integer)
        ' проверка на попадание в диапазон индексов
        If (Index > Count - 1 Or Index < 0) Then
            Throw New System.ArgumentOutOfRangeException("Индекс вне диапазона")
        Else
            List.RemoveAt(Index)
        End If
    End Sub
    Default Public Property Item(ByVal index As Integer) As ObjPoverh
        Get
            ' On Error Resume Next makes a bad index or an entry that is not an ObjPoverh return
            ' Nothing instead of throwing.
            On Error Resume Next
            Return CType(List.Item(index), ObjPoverh)
        End Get
        Set(ByVal Value As ObjPoverh)
            List.Item(index) = Value
        End Set
    End Property

    Public Function FindById(ByVal id As String) As ObjPoverh
        ' The range variable is typed Object, so AXE.ID is resolved late-bound at run time. The
        ' query is deferred and only runs inside ElementAt.
        Dim ret = From ObjPoverh As Object In Me Where ObjPoverh.AXE.ID = id
        Try
            ' With duplicate ids the first match wins. No match makes ElementAt throw, which is
            ' caught and returns Nothing. The same happens for any exception during the scan, such
            ' as an earlier item whose AXE is Nothing, even if a later item would match.
            Return ret.ElementAt(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class


''' <summary>
''' !!!!!!!!!!!Не должен иметь ничего общего с таблицей стали!!!!!!!!!!!!!!
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class Colodec_Izdelie
    ''' <summary>
    ''' Returns True when Forma equals any code in frms. With no match or an empty array the loop
    ''' ends and the function returns VB's default False.
    ''' </summary>
    Public Function isCriteriaMaterial(ByVal frms() As Integer) As Boolean
        For Each frm As Integer In frms
            If Forma = frm Then Return True
        Next
    End Function
    Public Function isCriteriaMaterial(ByVal sfrms As String, ByVal del As String) As Boolean
        ' CChar keeps only the first character of del, so "; " splits on ";". Tokens that are not
        ' integers are skipped: "0;x;6" with Forma 6 gives True.
        Dim as_() As String = sfrms.Split(CChar(del))
        For Each s As String In as_
            Dim i As Integer = -1
            If Integer.TryParse(s, i) Then
                If Forma = i Then Return True
            End If
        Next
    End Function
    Public Property ColumnIndex As Integer
    Public Property ParentMarka As String
    Public Property Forma As Integer
    Public Property Marka As String
    Public Property Gabarit As System.Drawing.Point
    Public Property DataLot As String
    Public Property DrawOrder As Integer
    Public Property AddOrder As Integer
    ''' <summary>
    ''' Not persisted. It gets a value only as a side effect of Select_LOT_H1_H2.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property H2Lot As Integer
    ''' <summary>
    ''' data needs at least two ";"-separated tokens, or at(1) throws IndexOutOfRangeException; any
    ''' further tokens are ignored. Example: "t+5;10+r" with h 2 and Dia 1000 gives X 450 and Y 600,
    ''' and H2Lot becomes 600.
    ''' </summary>
    Public Function Select_LOT_H1_H2(ByVal data As String, h As Double, Dia As Integer) As System.Drawing.Point
        Dim at() As String = data.Split(";"c)
        Dim result As System.Drawing.Point = New System.Drawing.Point(getVal(at(0), h, Dia), getVal(at(1), h, Dia))
        H2Lot = result.Y
        Return result
    End Function

    ''' <summary>
    ''' Steps: h below 0.7 gives 0, 0.7 up to 1.5 gives 300, 1.5 up to 3 gives 400, and 3 or more
    ''' gives 500. A boundary belongs to the higher band, so 1.5 gives 400.
    ''' </summary>
    Private Function SelectH_t(ByVal h As Double) As Integer
        Dim res As Integer = 0
        If h >= 0.7 And h < 1.5 Then
            Return 300
        End If
        If h >= 1.5 And h < 3 Then
            Return 400
        End If
        If h >= 3 Then
            Return 500
        End If
        Return res
    End Function

    ''' <summary>
    ''' Forma codes 0, 6 and 8 count as body elements. isBodyKamera simply delegates here.
    ''' </summary>
    Public Function isBodyElem() As Boolean
        Return Forma = 0 Or Forma = 6 Or Forma = 8
    End Function

    ''' <summary>Element of the working chamber (the body elements).</summary>
    Public Function isBodyKamera() As Boolean
        Return isBodyElem()
    End Function

    ''' <summary>Ring of the neck (form 7).</summary>
    Public Function isGorlRing() As Boolean
        Return Forma = 7
    End Function

    ''' <summary>Support and cover element: cover slab (2, 4), support slab (3) or hatch (5).</summary>
    Public Function isOUE() As Boolean
        Return Forma = 2 Or Forma = 3 Or Forma = 4 Or Forma = 5
    End Function

    ''' <summary>
    ''' Token grammar. A plain integer is multiplied by 10 ("25" gives 250). "d" gives d. "t+N"
    ''' gives SelectH_t(h) + N×10. "N+r" gives N×10 + d/2. "N-r" gives N×10 − d/2. Anything else
    ''' reaches the end and returns VB's default 0. The failure of the plain Integer.Parse is what
    ''' routes a token into these cases.
    ''' </summary>
    Private Function getVal(ByVal s As String, ByVal h As Double, ByVal d As Integer) As Integer
        Try
            Return Integer.Parse(s) * 10
        Catch ex As Exception
            If s = "d" Then
                Return d
            Else
                ' If the "+" form matches neither "t" nor "r", control falls through to the "-"
                ' check. A non-numeric N in these branches throws out of getVal, since the parse
                ' runs inside the Catch block.
                If s.IndexOf("+") <> -1 Then
                    Dim at() As String = s.Split("+"c)
                    If at(0) = "t" Then
                        Return SelectH_t(h) + Integer.Parse(at(1)) * 10
                    ElseIf at(1) = "r" Then
                        ' d/2 is a Double and CInt rounds halves to even. "10+r" with d 1001 gives
                        ' 100 + 500.5 = 600.5, which becomes 600.
                        Return CInt(Integer.Parse(at(0)) * 10 + d / 2)
                    End If
                End If

                If s.IndexOf("-") <> -1 Then
                    Dim at() As String = s.Split("-"c)
                    If at(1) = "r" Then
                        Return CInt(Integer.Parse(at(0)) * 10 - d / 2)
                    End If
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Parameterless constructor, which XmlSerializer requires. All properties keep their defaults,
    ''' including Forma 0, which isBodyElem treats as a body element.
    ''' </summary>
    Public Sub New()

    End Sub


    Public ReadOnly Property indexDraw_And_Add As Integer
        Get
            ' Combined sort key: DrawOrder 3 with AddOrder 7 gives 307. Keys stay distinct only
            ' while AddOrder is within 0 to 99; for example, (1, 150) and (2, 50) both give 250.
            Return Me.DrawOrder * 100 + AddOrder
        End Get
    End Property

    ''' <summary>
    ''' Sets every persisted property except ColumnIndex, which stays 0. H2Lot stays 0 until
    ''' Select_LOT_H1_H2 runs.
    ''' </summary>
    Public Sub New(_F As Integer, _Marka As String, _Gabarit As System.Drawing.Point, _drwOrder As Integer, _Addorder As Integer, _ParentMarka As String, dataL As String)
        Me.Forma = _F
        Me.Marka = _Marka
        Me.Gabarit = _Gabarit
        Me.DrawOrder = _drwOrder
        Me.AddOrder = _Addorder
        Me.ParentMarka = _ParentMarka
        Me.DataLot = dataL
    End Sub

End Class

End Namespace
