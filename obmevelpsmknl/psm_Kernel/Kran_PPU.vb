' Holds placement settings for an object shown on a Communic's profile: left and right offsets,
' show flag, plate and block heights, element name, count and a second distance, all edited in a
' property grid through the display attributes. SetValue2 keeps the two offsets complementary
' against the length of the linked Communic's AXE, and it runs on every get and set of either
' offset.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports obmevel.psm_knl.sys_prFilter
Namespace psm_Kernel
    <Serializable()> _
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Kran_PPU
        Inherits sys_filter_propertyBase
        Private _posX1, _posX2 As Integer
        ''' <summary>
        ''' XmlSerializer skips this link, and SetMyObj reattaches it. Until then, the offsets are
        ''' not kept in step.
        ''' </summary>
        <XmlIgnore()> _
        Public _MyObj As Communic

        Public Sub New()

        End Sub
        Public Sub New(ByVal MyObj As Communic)
            _MyObj = MyObj
        End Sub
        Public Sub SetMyObj(ByVal Obj As Communic)
            _MyObj = Obj
        End Sub
        <DisplayName("отступ слева"), Description("Отступ слева от края участка, мм.")> _
        Public Property posX1() As Integer
            Get
                ' Each read recomputes the other offset as length minus this one. Example: an AXE
                ' length of 12.5 m gives 12500 mm, so posX1 3000 sets posX2 to 9500.
                SetValue2(_posX1, _posX2)
                Return _posX1
            End Get
            Set(ByVal value As Integer)
                _posX1 = value
                SetValue2(value, _posX2)
            End Set
        End Property
        <DisplayName("отступ справа"), Description("Отступ справа от края участка, мм.")> _
        Public Property posX2() As Integer
            Get
                SetValue2(_posX2, _posX1)
                Return _posX2
            End Get
            Set(ByVal value As Integer)
                _posX2 = value
                SetValue2(value, _posX1)
            End Set
        End Property
        Private _Show As String
        <DisplayName("Показать"), TypeConverter(GetType(DynamicPropertyList)), Description("Показывать объект на чертеже профиля")> _
        Public Property ShowObj As String
            Get
                ' Nothing or empty reads as "Нет" and is stored.
                If _Show Is Nothing Then _Show = "Нет"
                If _Show = "" Then _Show = "Нет"
                Return _Show
            End Get
            Set(ByVal value As String)
                _Show = value
            End Set
        End Property
        Private _H_plita As Integer
        <Description("Высота плиты, мм."), DisplayName("Выс. плиты, мм.")> _
        Public Property H_plita As Integer
            Get
                Return _H_plita
            End Get
            Set(ByVal value As Integer)
                _H_plita = value
            End Set
        End Property
        Private _Hk_FBS As String = "300"
        <Description("Высота блоков ФБС, мм."), DisplayName("Высота ФБС"), TypeConverter(GetType(DynamicPropertyList))> _
        Public Property Hk_FBS As String
            Get
                ' Only Nothing falls back to "300"; an empty string is kept.
                If _Hk_FBS Is Nothing Then _Hk_FBS = "300"
                Return _Hk_FBS
            End Get
            Set(ByVal value As String)
                _Hk_FBS = value
            End Set
        End Property
        Private _Ppu_Elems As String
        <TypeConverter(GetType(DynamicPropertyList)), DisplayName("Тип элемента"), Description("Тип элемента")> _
        Public Property Ppu_Elem_Name As String
            Get
                Return _Ppu_Elems
            End Get
            Set(ByVal value As String)
                _Ppu_Elems = value

            End Set
        End Property
        Private _KranCount As Integer = 1
        <DisplayName("Количество"), Description("Количество объектов")> _
        Public Property KranCount() As Integer
            Get
                Return _KranCount
            End Get
            Set(ByVal value As Integer)
                ' Values outside -2 to 2 are ignored, and the old count stays.
                If value >= -2 And value <= 2 Then
                    _KranCount = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Writes len - val into setval only when an object is linked and val lies within 0 to the
        ''' AXE length in mm, after the Double length is converted to Integer. Otherwise setval is
        ''' unchanged.
        ''' </summary>
        Private Sub SetValue2(ByVal val As Integer, ByRef setval As Integer)
            If Not _MyObj Is Nothing Then
                Dim len As Integer = _MyObj.AXE.Len(Nothing) * 1000
                If val >= 0 And val <= len Then
                    setval = len - val
                End If
            End If

        End Sub
        ''' <summary>
        ''' Named with "True" in the DynamicPropertyFilter on Dist2, which ties Dist2 to a count of
        ''' 2.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property isCount2 As Boolean
            Get
                Return _KranCount = 2
            End Get
        End Property
        Private _Dist2 As Integer
        <DynamicPropertyFilter("isCount2", "True")>
        Public Property Dist2 As Integer
            Get
                Return _Dist2
            End Get
            Set(ByVal value As Integer)
                _Dist2 = value
            End Set
        End Property
        ''' <summary>
        ''' Returns empty text, so the expandable row in the property grid shows no summary.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""
        End Function

    End Class
End Namespace
