' Holds two editable marks, each with a left offset and an elevation, as strings for a property
' grid. Each setter parses its text through StdVal_SetAbsNumeric into a Double backing field. When
' MyLine is assigned, the setter then copies the result onto the linked piket: the first mark goes
' to MyLine itself and the second to MyLine.base.
Imports obmevel.psm_atm.psm_sys
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace psm_Kernel
<Serializable> Public Class EditorManualRedPiket
    <XmlIgnore> Private _dist1 As Double = 0
    <XmlIgnore> Private _dist2 As Double = 0

    <XmlIgnore> Private _myLine As piket
    ''' <summary>
    ''' Assigning the link does not copy the stored values onto the piket. Only edits made after
    ''' MyLine is set are pushed to it.
    ''' </summary>
    <Browsable(False)> Public Property MyLine() As piket
        Get
            Return _myLine
        End Get
        Set(ByVal value As piket)
            _myLine = value
        End Set
    End Property
    <Description("Расстояние слева для 1 отметки, в метрах"), DisplayName("Отступ 1")> Public Property Dist1 As String
        Get
            Return _dist1
        End Get
        Set(ByVal value As String)
            StdVal_SetAbsNumeric(value, _dist1)
            If MyLine IsNot Nothing Then MyLine.x = _dist1
        End Set
    End Property
    <DisplayName("Отступ 2"), Description("Расстояние слева для 2 отметки, в метрах")> Public Property Dist2 As String
        Get
            Return _dist2
        End Get
        Set(ByVal value As String)
            StdVal_SetAbsNumeric(value, _dist2)
            If MyLine IsNot Nothing Then MyLine.base.x = _dist2

        End Set
    End Property

    <XmlIgnore> Private _pik1 As Double = 0
    <XmlIgnore> Private _pik2 As Double = 0
    <Description("Отметка 1, в метрах"), DisplayName("Отметка 1")> Public Property PIK1() As String
        Get
            Return _pik1
        End Get
        Set(ByVal value As String)
            StdVal_SetAbsNumeric(value, _pik1)
            ' Each edit replaces H1 with a new descrH instead of changing the existing one, so its
            ' text is reset to the fixed "не определен" every time.
            If MyLine IsNot Nothing Then MyLine.H1 = New descrH(_pik1, "не определен")
        End Set
    End Property
    <DisplayName("Отметка 2"), Description("Отметка 2, в метрах")> Public Property PIK2() As String
        Get
            Return _pik2
        End Get
        Set(ByVal value As String)
            StdVal_SetAbsNumeric(value, _pik2)
            If MyLine IsNot Nothing Then MyLine.base.H1 = New descrH(_pik2, "не определен")
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps this choice and CurrentIndexTrub out of serialized output. The list of
    ''' choices is supplied through the DynamicPropertyList type converter.
    ''' </summary>
    <DisplayName("Участок"), Description("Участок проектируемой сети для построения отметок планировки"), TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> <XmlIgnore> Public Property NumUch As String
        Get
            Return _NumUch
        End Get
        Set(ByVal value As String)
            _NumUch = value
        End Set
    End Property
    <XmlIgnore> Dim _NumUch As String
    <XmlIgnore> Public CurrentIndexTrub As Integer
End Class
End Namespace
