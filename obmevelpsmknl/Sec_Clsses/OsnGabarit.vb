' Describes the bedding under a structure: the side offset, plus the heights of the concrete,
' gravel and sand layers, editable as an expandable property-grid entry. A layer value of -1 is
' read back as the default from the global settings. If reading the settings throws, the -1 itself
' is returned. `gH` adds the three layer heights into one total depth.
Imports System.ComponentModel

Namespace Sec_Clsses
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class OsnGabarit
        Inherits sys_filter_propertyBase
        ''' <summary>
        ''' Offset and concrete height are kept as integer text, starting at "0".
        ''' </summary>
        Dim _x As String = "0"
        Dim _y As String = "0"
        <DisplayName("1 Отступы"), Description("Отступы слева и справа, мм.")> Public Property w As String
            Get
                Return _x
            End Get
            Set(ByVal value As String)
                ' Non-numeric input is ignored without notice. `CInt` rounds to the nearest even
                ' number, so "12.5" is stored as "12" and "13.5" as "14".
                If IsNumeric(value) Then
                    _x = (CInt(value)).ToString
                End If
            End Set
        End Property
        <DisplayName("2 Бетон. высота слоя"), Description("Высота бетонной подготовки, мм.")> Public Property h As String
            Get
                Try
                    ' "-1" passes the setter (it is numeric), so a user can type -1 to request the
                    ' settings default.
                    If _y = "-1" Then ' значение по умолчанию
                        Return psm_Global.psm_Vars.psmSettings.podgotovka_beton_default
                    End If
                Catch ex As Exception

                End Try
                Return _y
            End Get
            Set(ByVal value As String)
                If IsNumeric(value) Then
                    _y = (CInt(value)).ToString()
                End If
            End Set
        End Property
        Dim _y1 As Integer
        <DisplayName("3. Щебень. высота слоя"), Description("Высота щебенной подготовки, мм.")> Public Property hCh As Integer
            Get
                Try
                    ' The setter below ignores negative values, so this -1 marker cannot be
                    ' assigned through the property.
                    If _y1 = -1 Then
                        Return psm_Global.psm_Vars.psmSettings.podgotovka_gravel_default
                    End If
                Catch ex As Exception

                End Try
                Return _y1
            End Get
            Set(ByVal value As Integer)
                ' Negative values are dropped and the previous value is kept.
                If value >= 0 Then
                    _y1 = value
                End If
            End Set
        End Property

        Dim _y2 As Integer
        <DisplayName("4. Песок. высота слоя"), Description("Высота песчанной подготовки , мм.")> Public Property hpesok As Integer
            Get
                Try
                    ' -1 is replaced by the settings default on read.
                    If _y2 = -1 Then
                        Return psm_Global.psm_Vars.psmSettings.podgotovka_beton_default
                    End If
                Catch ex As Exception

                End Try
                Return _y2
            End Get
            Set(ByVal value As Integer)
                If value >= 0 Then
                    _y2 = value
                End If
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property gH As Integer
            Get
                ' `h` is text, so it is converted to a number before the addition. For example, h
                ' "100", hCh 150 and hpesok 50 give 300.
                Return (h + hCh + hpesok)
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Shows raw fields, so a -1 marker appears as -1 rather than as the resolved default.
            Return "бет. " & _y & " щеб. " & _y1 & " пес." & _y2 & " отст." & _x
        End Function

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Scales both coordinates by 1000, for example x = 0.25 becomes "250". The result goes
        ''' straight to the fields, bypassing the setters' rounding. Gravel and sand heights stay 0.
        ''' If `size` is Nothing, the exception is swallowed and the "0" defaults remain.
        ''' </summary>
        Public Sub New(size As psm_atm.obmevel.psm_point2d)

            Try
                _x = size.x * 1000
                _y = (size.y * 1000)
            Catch ex As Exception

            End Try


        End Sub
    End Class
End Namespace
