Imports System.ComponentModel

Namespace psm_Kernel
<Serializable, TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class EleMufta
    Inherits sys_filter_propertyBase

    ''' <summary>
    ''' The field starts as a new piket, so AXE returns an instance rather than Nothing before any
    ''' assignment, and the setter can still replace it with Nothing.
    ''' </summary>
    Private _AXE As Object = New piket
    <Browsable(False)> Public Property AXE() As piket
        Get
            Return _AXE
        End Get
        Set(ByVal value As piket)
            _AXE = value
        End Set
    End Property
    ''' <summary>
    ''' Length and radius backing fields hold metres. Defaults are a 10 m working zone, a 1 m radius and
    ''' a count of 1.
    ''' </summary>
    Private _w As Double = 10
    <Description("Длина рабочей зоны, м."), DisplayName("Длина")> Public Property W As String
        Get
            ' Format ##0.00 always gives two decimals, so the default 10 shows as 10.00 and 0.5 as
            ' 0.50.
            Return StdVal_ToString(_w, "##0.00")
        End Get
        Set(ByVal value As String)
            StdVal_SetHval(value, _w, True, True)
        End Set
    End Property

    Private _rk As Double = 1
    ''' <summary>
    ''' Uses the same format and parsing as W, so the default radius of 1 shows as 1.00.
    ''' </summary>
    <Description("Радиус компенсирующей зоны, м."), DisplayName("Радиус компенс.")> Public Property RK As String
        Get
            Return StdVal_ToString(_rk, "##0.00")
        End Get
        Set(ByVal value As String)
            StdVal_SetHval(value, _rk, True, True)
        End Set
    End Property

    Private _pC As Integer = 1
    ''' <summary>
    ''' With no description or display name, the grid shows the raw property name, and the setter
    ''' stores any integer as given, including zero or negative.
    ''' </summary>
    Public Property PCount As Integer
        Get
            Return _pC
        End Get
        Set(ByVal value As Integer)
            _pC = value
        End Set
    End Property

End Class

End Namespace
