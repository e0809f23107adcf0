' Defines an attribute that pairs a property name with a string value; CustomCollection uses it
' with Vis and IsTRS, both paired with "True".
Imports System
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace sys_prFilter

    Public Class DynamicPropertyFilter
        Inherits Attribute
        ''' <summary>
        ''' Имя свойства
        ''' </summary>
        Public ReadOnly PropertyName As String
        ''' <summary>
        ''' Искомое значение
        ''' </summary>
        Public ReadOnly Value As String

        Public Sub New(propertyName As String, value As String)
            Me.Value = value
            Me.PropertyName = propertyName
        End Sub
    End Class
End Namespace
