' Holds three grid-editable helpers for a pipe segment. psmKanalData keeps no values of its own
' and forwards the left and right channel marks to its Communic. Q_definition looks up two
' coefficients for its diameter in psm_Vars.DWK and combines them with the segment's slope to give
' flow and velocity. psmEmkost stores reservoir dimensions and a show flag that its diameter and
' length setters keep in step.
Imports System.ComponentModel
Imports obmevel.psm_atm.psm_sys
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel
<Serializable, TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class psmKanalData
    ''' <summary>
    ''' Must be set before LOtm or ROtm is read or written, since both go straight to this
    ''' Communic's KANAL_otm_LEFT and KANAL_otm_RIGHT.
    ''' </summary>
    Public EditObj As Communic
    <DisplayName("Отметка слева"), Description("Отметка верха, низа или величина заложения канала по верху слева")> _
    Public Property LOtm() As Otmetka
        Get
            Return EditObj.KANAL_otm_LEFT
        End Get
        Set(ByVal value As Otmetka)
            EditObj.KANAL_otm_LEFT = value
        End Set
    End Property

    Public Property ROtm() As Otmetka
        Get
            Return EditObj.KANAL_otm_RIGHT
        End Get
        Set(ByVal value As Otmetka)
            EditObj.KANAL_otm_RIGHT = value
        End Set
    End Property

    Public Property uklon() As Double
        Get

        End Get
        Set(ByVal value As Double)

        End Set
    End Property

    Private _kanal_Left_Omt As New Otmetka
    Private _kanal_Right_Omt As New Otmetka
    Private _kanal_Uklon As Double = 0
End Class

<Serializable, TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class Q_definition
    Inherits sys_filter_propertyBase
    Public EditObj As Communic
    Sub New(ByVal _Dia As Integer, ByVal _EditObj As Communic)
        Dia = _Dia
        EditObj = _EditObj
    End Sub
    ''' <summary>
    ''' Each DWK entry is split on ':' as diameter:first:second. The first entry whose diameter
    ''' equals Dia wins. withW returns the second field, otherwise the third; no match gives 0.
    ''' Example: "100:0.5:0.02" with Dia 100 gives W 0.5 and K 0.02.
    ''' </summary>
    Function getVal(ByVal withW As Boolean) As Double
        For i = 0 To psm_Vars.DWK.Length - 1
            Dim ww = psm_Vars.DWK(i).Split(":")
            Dim iDia As Integer = ww(0).Trim
            If Dia = iDia Then
                If withW Then
                    Return _CDBL(ww(1).Trim)
                Else
                    Return _CDBL(ww(2).Trim)
                End If
            End If

        Next
        Return 0
    End Function

    '    Q(расход) м3/с 
    '    V(cкорость) м / с 
    <DisplayName("Скоростная хар-ка")> _
    Public ReadOnly Property W() As Double
        Get
            Return getVal(True)
        End Get
    End Property

    <DisplayName("Расходная хар-ка")> _
    Public ReadOnly Property K() As Double
        Get
            Return getVal(False)
        End Get
    End Property

    <DisplayName("Q (расход, м3/с)")> _
    Public ReadOnly Property Q() As String
        Get
            Try
                ' Slope is (end elevation - start elevation) / Dist, and only its magnitude is
                ' used, so direction does not matter. Example: K 2 and slope 0.01 give 2 * 0.1 =
                ' "0.200". Any exception yields "0".
                Dim qIUklon = (EditObj.AXE.base.H1.H - EditObj.AXE.H1.H) / EditObj.Dist
                Return Format(K * Math.Sqrt(Math.Abs(qIUklon)), "#0.000")
            Catch ex As Exception
                Return 0
            End Try

        End Get
    End Property

    <DisplayName("V (cкорость, м/с)")> _
    Public ReadOnly Property V() As String
        Get
            Try
                Dim qIUklon = (EditObj.AXE.base.H1.H - EditObj.AXE.H1.H) / EditObj.Dist
                ' Same slope as Q, scaled by W instead of K and formatted to two decimals.
                Return Format(W * Math.Sqrt(Math.Abs(qIUklon)), "#0.00")
            Catch ex As Exception
                Return 0
            End Try

        End Get
    End Property

    Public Overrides Function toString() As String
        Try
            Return "Q=" & Q & " V=" & V
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Public Dia As Integer

    ''' <summary>
    ''' Both values have '.' replaced by ',', giving a comma decimal separator whatever culture
    ''' Format used.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property ResultData As String
        Get
            Return "Q=" + Q.Replace(".", ",") + "; V=" + V.Replace(".", ",")
        End Get
    End Property
End Class
<Serializable, TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class psmEmkost
    Inherits sys_filter_propertyBase

#Region "Внешний вид"
    ''' <summary>
    ''' Stored as free text; the separators named in the description are not parsed in this class.
    ''' </summary>
    <Description("Расстояния (в мм) между люками. Если необходимо создать несколько люков, необходимо ввести расстояния черенз запятую, пробел или точку с запятой")> _
    <DisplayName("Расстояния,  мм")> _
    Public Property Dists As String
    <DisplayName("Высоты горловин,  мм")> _
    <Description("Высоты горловин (в мм). Для каждго люка значения перечисляются через запятую, пробел или точку с запятой")> _
    Public Property Dgor As String
    <DisplayName("Диаметры горловин,  мм")> _
    <Description("Диаметры горловин (в мм). Для каждго люка значения перечисляются через запятую, пробел или точку с запятой")> _
    Public Property Hgor As String
#End Region
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets the diameter directly, so the show flag stays "Нет" until eD or eL is assigned.
    ''' </summary>
    Public Sub New(ByVal _dia As Integer)
        _eDia = _dia
    End Sub

    <Description("Устанавливает, следует ли показывать на участке накопительную ёмкость"), DisplayName("Показать"), TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> Public Property ShowObj() As String
        Get
            Return _show
        End Get
        Set(ByVal value As String)
            _show = value
        End Set
    End Property
    Private _eDia As Integer
    Private _eLen As Integer
    Private _show As String = "Нет"
    <DisplayName("Диаметр"), Description("Диаметр резервуара, мм.")> Public Property eD() As Integer
        Get
            Return _eDia
        End Get
        Set(ByVal value As Integer)
            ' Any positive diameter turns the flag to "Да", and zero or less clears it, whatever
            ' the length holds. Example: eL = 2000 then eD = 0 leaves "Нет".
            If value > 0 Then
                _eDia = value
                _show = "Да"
            Else
                _eDia = 0
                _show = "Нет"
            End If

        End Set
    End Property

    <DisplayName("Длина"), Description("Длина резервуара, мм.")> Public Property eL() As Integer
        Get
            Return _eLen
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then
                _eLen = value
                _show = "Да"
            Else
                _eLen = 0
                _show = "Нет"
            End If
        End Set
    End Property

    Public Overrides Function toString() As String
        Return "D ёмк.=" & _eDia & "мм"
    End Function
End Class

End Namespace
