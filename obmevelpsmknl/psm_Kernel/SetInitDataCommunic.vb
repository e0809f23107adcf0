' Wraps a Communic pipe for editing in a property grid, where the ComponentModel attributes supply
' each row's category, numbered display name and description. Material and diameter read and write
' straight through to the edited pipe. Sand height, index and the start and end connection
' settings are kept in this object with defaults. Trss is hidden from the grid and starts empty.
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Kernel

Public Class SetInitDataCommunic
    Inherits sys_filter_propertyBase
    Public EditObj As Communic
    ''' <summary>
    ''' typeComm only feeds the read-only TypeTrs row and is not written to the pipe.
    ''' </summary>
    Public Sub New(ByVal Edit As Communic, ByVal typeComm As String)
        EditObj = Edit
        _typeComm = typeComm
        Trss = New List(Of Trassa)
    End Sub
    ''' <summary>
    ''' The constructor sets this to an empty list, so callers can add routes without a null check.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property Trss As System.Collections.Generic.List(Of Trassa)
    '########################################################
    'Категория Общие
    '########################################################
    <ComponentModel.Category(" Общие")>
    <ComponentModel.DisplayName("01.Тип сети")>
    <ComponentModel.Description("Тип сети")>
    Public ReadOnly Property TypeTrs As String
        Get
            Return _typeComm
        End Get
    End Property
    Private _typeComm As String
    <ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <ComponentModel.DisplayName("02.Материал")>
    <ComponentModel.Category("1) Общие")>
    <ComponentModel.Description("Материал из которого изготавливается труба (Имя каталога труб из базы данных).")>
    Public Property Mater As String
        Get
            ' Reads and writes go straight to the edited pipe, so a grid change applies to the
            ' pipe at once.
            Return EditObj.Mater
        End Get
        Set(value As String)
            EditObj.Mater = value
        End Set
    End Property

    <ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <ComponentModel.Category("1) Общие")>
    <ComponentModel.DisplayName("03.Диаметр")>
    <ComponentModel.Description("Диаметр трубы, мм.")>
    Public Property Dia As String

        Get

            ' The grid text is Dia_project and sw joined by a colon, with Presentation_Dia
            ' appended after another colon when it is set, e.g. "200:5". The setter parses the
            ' same layout.
            If EditObj.Presentation_Dia <> "" Then
                Return EditObj.Dia_project & ":" & EditObj.sw & ":" & EditObj.Presentation_Dia

            Else

                Return EditObj.Dia_project & ":" & EditObj.sw

            End If
        End Get
        Set(value As String)
            Try
                ' The first part becomes Dia_project and the second becomes sw. The full entered
                ' string, not just the first part, goes to Correction_Lotok and
                ' SetPresentationDia.
                Dim spl() As String = value.Split(":")
                EditObj.Dia_project = spl(0).Trim()
                If EditObj.MyTrassa IsNot Nothing Then
                    ' For the network type literal "Теплосеть" the presentation text is cleared.
                    ' For other types it is rebuilt from the entered text, and routes that are
                    ' both IsSamotek and isNVK get Correction_Lotok first.
                    If EditObj.MyTrassa.TypeComm = "Теплосеть" Then
                        EditObj.Presentation_Dia = ""
                    Else
                        ' And evaluates both calls, so isNVK runs even when IsSamotek returns
                        ' False.
                        Dim isnvk As Boolean = EditObj.MyTrassa.IsSamotek(False) And EditObj.MyTrassa.isNVK()
                        If isnvk = True Then EditObj.Correction_Lotok(value)
                        EditObj.Presentation_Dia = psm_Vars.SetPresentationDia(value)

                    End If
                Else
                    EditObj.Presentation_Dia = psm_Vars.SetPresentationDia(value)
                End If
                ' This runs last, so a text without a colon fails here after Dia_project and
                ' Presentation_Dia were already updated, and the catch then resets them.
                EditObj.sw = _CDBL(spl(1))

            Catch ex As Exception
                ' Plain numeric input such as "250" ends up as Dia_project 250 with an empty
                ' Presentation_Dia and sw unchanged. Other failures keep whatever Dia_project the
                ' try block managed to set and still clear the presentation.
                If IsNumeric(value.Trim()) Then
                    EditObj.Dia_project = CInt(value)
                End If
                EditObj.Presentation_Dia = ""

            End Try
        End Set
    End Property
    Private _HPesok As Integer = 100
    <ComponentModel.Category("1) Общие")>
    <ComponentModel.Description("Высота песчаного основания под трассу, в мм (не более 5000 мм)")>
    <ComponentModel.DisplayName("04.Песок")>
    Public Property HPesok As Integer
        Get
            Return _HPesok
        End Get
        Set(value As Integer)
            ' Only 1 to 4999 is accepted. Any other value is dropped silently and the previous
            ' height, 100 by default, stays.
            If value > 0 And value < 5000 Then _HPesok = value
        End Set
    End Property
    ''' <summary>
    ''' Placeholder text shown until an index is chosen.
    ''' </summary>
    Private _TrsIndex As String = "(не выбрано)"
    <ComponentModel.DisplayName("05.Индекc")>
    <ComponentModel.Category("1) Общие")>
    <ComponentModel.Description("Индекс пикета трассы)")>
    Public Property TrsIndex As String
        Get
            Return _TrsIndex
        End Get
        Set(value As String)
            _TrsIndex = value
        End Set
    End Property


    '#################################################################
    '# Категория подключения в начале
    '#################################################################
    Private _StartZal As Double = 0
    ''' <summary>
    ''' The start depth defaults to 0, while the end depth Zal2 defaults to 1.
    ''' </summary>
    <ComponentModel.DisplayName("01.Заложение")>
    <ComponentModel.Description("Глубина заложения трассы в метрах.")>
    <ComponentModel.Category("2) Подключения в начале")>
    Public Property Zal1 As Double
        Get
            Return _StartZal
        End Get
        Set(value As Double)
            _StartZal = value
        End Set
    End Property


    Private _StartElement As String
    <ComponentModel.Description("Тип подключения или концевого элемента")>
    <ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <ComponentModel.Category("2) Подключения в начале")>
    <ComponentModel.DisplayName("02.Тип подкл.")>
    Public Property TypeConnect1 As String
        Get
            Return _StartElement
        End Get
        Set(value As String)
            _StartElement = value
        End Set
    End Property

    ''' <summary>
    ''' Both connection-search flags default to "Да".
    ''' </summary>
    Private _FndConnect1 As String = "Да"
    <ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <ComponentModel.Category("2) Подключения в начале")>
    <ComponentModel.Description("Устанавливает, следует ли искать отметку подключения и приравнивать ее к другой")>
    <ComponentModel.DisplayName("03.Подкл.")>
    Public Property FndConnect1 As String
        Get
            Return _FndConnect1
        End Get
        Set(value As String)
            _FndConnect1 = value
        End Set
    End Property

    ''' <summary>
    ''' The start and end offsets are independent fields with no range checks; unlike HPesok, any
    ''' value, zero or negative, is kept.
    ''' </summary>
    Private _OffY1 As Double = 0
    <ComponentModel.DisplayName("04.Смещ.отм.")>
    <ComponentModel.Description("Смещение отметки от оси в мм (Для теплосети расстояние между изоляциями:" & vbCrLf &
                                                                                          " > 0 - ответвление вверх" & vbCrLf &
                                                                                          " < 0 - ответвление вниз")>
    <ComponentModel.Category("2) Подключения в начале")>
    Public Property Start_OffY As Double
        Get
            Return _OffY1
        End Get
        Set(value As Double)
            _OffY1 = value
        End Set

    End Property


    '**************************************************************
    '# Категория подключения в конце
    '**************************************************************

    Private _EndZal As Double = 1
    <ComponentModel.Description("Глубина заложения трассы в метрах.")>
    <ComponentModel.DisplayName("01.Заложение")>
    <ComponentModel.Category("3) Подключения в конце")>
    Public Property Zal2 As Double
        Get
            Return _EndZal
        End Get
        Set(value As Double)
            _EndZal = value
        End Set
    End Property

    Private _EndElement As String

    <ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <ComponentModel.DisplayName("02.Тип подкл.")>
    <ComponentModel.Description("Тип подключения или концевого элемента")>
    <ComponentModel.Category("3) Подключения в конце")>
    Public Property TypeConnect2 As String
        Get
            Return _EndElement
        End Get
        Set(value As String)
            _EndElement = value
        End Set
    End Property

    Private _FndConnect2 As String = "Да"
    <ComponentModel.Category("3) Подключения в конце")>
    <ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <ComponentModel.Description("Устанавливает, следует ли искать отметку подключения и приравнивать ее к другой")>
    <ComponentModel.DisplayName("03.Подкл.")>
    Public Property FndConnect2 As String
        Get
            Return _FndConnect2
        End Get
        Set(value As String)
            _FndConnect2 = value
        End Set
    End Property

    Private _OffY2 As Double = 0
    <ComponentModel.Category("3) Подключения в конце")>
    <ComponentModel.Description("Смещение отметки от оси в мм (Для теплосети расстояние между изоляциями:" & vbCrLf &
                                                                                          " > 0 - ответвление вверх" & vbCrLf &
                                                                                          " < 0 - ответвление вниз")>
    <ComponentModel.DisplayName("04.Смещ.отм.")>
    Public Property OffY2 As Double
        Get
            Return _OffY2
        End Get
        Set(value As Double)
            _OffY2 = value
        End Set
    End Property

End Class


End Namespace
