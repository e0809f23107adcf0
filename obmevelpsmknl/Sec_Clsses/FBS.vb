' Holds the size of a block (width, height above the ground surface, fill height below it) as an
' object that is serializable and editable in a property grid as an expandable entry. It also
' carries two drawing X positions that are hidden from the grid. The defaults are 1180, 210 and
' 390 mm.
Imports System.ComponentModel

Namespace Sec_Clsses
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class FBS
        Inherits sys_filter_propertyBase
        ''' <summary>
        ''' ширина
        ''' </summary>
        Private _w As Integer = 1180
        ''' <summary>
        ''' высота над поверхностью
        ''' </summary>
        Private _h1 As String = 210
        ''' <summary>
        ''' высота до поверхности
        ''' </summary>
        Private _h2 As String = 390
        ''' <summary>
        ''' Binary serialization leaves out the drawing positions, so a deserialized copy has both
        ''' at 0 until they are set again.
        ''' </summary>
        <NonSerialized()>
        Private _drawX1 As Double = 0.0#
        <NonSerialized()>
        Private _drawX2 As Double = 0.0#
        <Description("Ширина ФБС, мм."), DisplayName("Ширина")> Public Property w As Integer
            Get
                Return _w
            End Get
            Set(ByVal value As Integer)
                _w = value
            End Set
        End Property

        ''' <summary>
        ''' The heights arrive as integers and are stored in the String fields through implicit
        ''' conversion.
        ''' </summary>
        Public Sub New(ByVal nW As Integer, ByVal nh1 As Integer, ByVal nh2 As Integer)
            _w = nW
            _h1 = nh1
            _h2 = nh2
        End Sub

        ''' <summary>
        ''' The backing field is a String, so each get converts it to Integer and each set converts
        ''' the value back to text.
        ''' </summary>
        <Description("Высота выступа ФБС над поверхностью земли, мм."), DisplayName("над поверхн.")> Public Property h1 As Integer
            Get
                Return _h1
            End Get
            Set(ByVal value As Integer)
                _h1 = value
            End Set
        End Property
        <Description("Высота засыпки ФБС, мм."), DisplayName("под поверхн.")> Public Property h2 As Integer
            Get
                Return _h2
            End Get
            Set(ByVal value As Integer)
                _h2 = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden from the property grid, so users cannot edit the drawing positions there.
        ''' </summary>
        <Browsable(False)> Public Property drawX1 As Double
            Get
                Return _drawX1
            End Get
            Set(ByVal value As Double)
                _drawX1 = value
            End Set
        End Property
        <Browsable(False)> Public Property drawX2 As Double
            Get
                Return _drawX2
            End Get
            Set(ByVal value As Double)
                _drawX2 = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the raw fields, so the default object gives "1180x210:390".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _w & "x" & _h1 & ":" & _h2
        End Function

        ''' <summary>
        ''' Keeps the field defaults for code that creates the object without arguments.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Namespace
