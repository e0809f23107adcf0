' Declares an attribute that pairs a property name with the string value under which the marked
' property is meant to show, as TrbOpora does with "VisOp" and "True".
Namespace sys_prFilter

    ''' <summary>
    ''' Inherited:=True keeps the mark on overrides of the property.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, Inherited:=True)>
    Public Class DynamicPropertyFilterAttribute
        Inherits System.Attribute
        Private _propertyName As String
        Private _showOn As String

        Public ReadOnly Property PropertyName As String
            Get
                Return _propertyName
            End Get
        End Property

        Public ReadOnly Property ShowOn As String
            Get
                Return _showOn

            End Get
        End Property


        Public Sub New(ByVal propertyName As String, ByVal value As String)
            _propertyName = propertyName
            _showOn = value
        End Sub

    End Class


End Namespace
