' Holds the settings of a casing pipe for the property grid: wall offsets, axis shifts, spacer
' distance, material and a diameter text. The diameter text has the form diameter:wall. GetDF and
' FutStenka split it into its two numbers, and StdTrubaString and ToString(sender) join them back
' as "DxS".
Imports System.ComponentModel
Imports obmevel.psm_atm.psm_sys
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel
<Serializable, TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class psmFutlar
    Inherits sys_filter_propertyBase

#Region "ФУТЛЯРНАЯ ТРУБА"
    Private _leftDy As Double
    Private _RightDy As Double
    Private _leftDx As Double
    Private _RightDx As Double
    Private _fdia As String
    <Description("Расстояние между спейсерами или направляющими кольцами, мм. (только для сетей газа)"), DisplayName("Расстояние, мм")> Public Property LenSpace As Integer
        Set(ByVal value As Integer)
            ' For the four listed network types of the active route, any input is stored as 0.
            ' Otherwise the value is kept, and it reads -1 until first set.
            If psm_Vars.ActiveTrassa IsNot Nothing Then
                If psm_Vars.ActiveTrassa.TypeComm = "Водопровод" Or psm_Vars.ActiveTrassa.TypeComm = "Напорная канализация" Or psm_Vars.ActiveTrassa.TypeComm = "Азотопровод" Or psm_Vars.ActiveTrassa.TypeComm = "Сеть СО2" Then
                    _lnSp = 0
                    Exit Property
                End If
            End If

            _lnSp = value
        End Set
        Get
            Return _lnSp
        End Get
    End Property
    <Description("Смещение оси футляра, относительно оси трубы, мм."), DisplayName("Смещение оси слева")> _
        Public Property LY() As Integer
        Get
            Return _leftDy
        End Get
        Set(ByVal value As Integer)
            _leftDy = value
        End Set
    End Property
    <Description("Смещение оси футляра, относительно оси трубы, мм."), DisplayName("Смещение оси справа")> _
    Public Property RY() As Integer
        Get
            Return _RightDy
        End Get
        Set(ByVal value As Integer)
            _RightDy = value
        End Set
    End Property
    <DisplayName("Отступ слева"), Description("Расстояние от стенки колодца до футляра, слева, мм.")> Public Property LX() As Integer
        Get
            Return _leftDx
        End Get
        Set(ByVal value As Integer)
            ' Negative input is ignored and the previous offset stays.
            If value >= 0 Then _leftDx = value
        End Set
    End Property
    <DisplayName("Отступ справа"), Description("Расстояние от стенки колодца до футляра, справа, мм.")> Public Property RX() As Integer
        Get
            Return _RightDx
        End Get
        Set(ByVal value As Integer)
            If value >= 0 Then _RightDx = value
        End Set
    End Property

    <DisplayName("Диаметр"), Description("Диаметр футляра, (в формате [диаметр]:[толщ. стенки трубы])")> Public Property DF() As String
        Get
            Return _fdia
        End Get
        Set(ByVal value As String)
            _fdia = value
        End Set
    End Property


    Public Function StdTrubaString() As String
        Return GetDF.ToString & "x" & FutStenka.ToString
    End Function
    Public Overloads Function ToString(ByVal sender As Object) As String
        Return GetDF.ToString & "x" & FutStenka.ToString
    End Function
    ''' <summary>
    ''' Tries ':', Latin 'X' and Cyrillic 'Х' in that order and returns the numeric part before the
    ''' first separator found; "325:8" gives 325. Failing that, a purely numeric text is returned
    ''' whole, else 0. Lowercase 'x' is not a separator.
    ''' </summary>
    Public Function GetDF() As Integer
        If DF Is Nothing Then Return 0
        Dim sSeparators() As Char = {":"c, "X"c, "Х"c}
        For Each l As Char In sSeparators
            If DF.IndexOf(l) <> -1 Then
                Dim sDiams = DF.Split(l)
                Dim sDiam = sDiams(0)
                If IsNumeric(sDiam) Then
                    Return sDiam
                End If
            End If
        Next
        If IsNumeric(DF) Then Return DF
        Return 0
    End Function
    Dim _mater As Object = "Ст."
    <Category(" Общие"), DisplayName("Материал"), TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> Public Property futMater As String
        Get
            ' A stored "Сталь" is rewritten to "Ст." on read, so the field itself changes.
            If _mater = "Сталь" Then _mater = "Ст."
            Return _mater
        End Get
        Set(ByVal value As String)
            _mater = value
        End Set
    End Property

    Public Function FutStenka() As Double
        Dim sSeparators() As String = {":", "X", "Х"}
        For Each l As String In sSeparators
            If Str_FindSubStr(DF, l, True, 0) Then
                Dim sDiams = DF.Split(l)
                ' The part after the separator has '.' turned into ',' before the numeric test, so
                ' "325:7.5" is tested as "7,5". Text with no separator gives 0.
                Dim sDiam As String = sDiams(1) : sDiam = sDiam.Replace(".", ",")
                If IsNumeric(sDiam) Then
                    Return sDiam
                End If
            End If
        Next
        Return 0
    End Function
#End Region
    Private _lnSp As Integer = -1
    Public Overrides Function toString() As String
        Return ""
    End Function

    Public Sub New()

    End Sub
    ''' <summary>
    ''' The integer diameter is stored without a wall value, so FutStenka returns 0 until DF is
    ''' edited.
    ''' </summary>
    Public Sub New(ByVal _Dia As Integer)
        Try
            _fdia = _Dia
        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
