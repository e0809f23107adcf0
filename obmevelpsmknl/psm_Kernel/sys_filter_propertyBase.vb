Imports System.ComponentModel
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Kernel
    ''' <summary>
    ''' Base of the objects shown in the PropertyGrid. A property marked
    ''' DynamicPropertyFilter(name, value) is shown only while property name of the same object
    ''' reads as value in text.
    ''' </summary>
    <Serializable()>
    Public Class sys_filter_propertyBase
        Implements ICustomTypeDescriptor

        ''' <summary>
        ''' Builds the list the grid shows. A property without the filter attribute always passes. A
        ''' filtered one passes only when its controlling property exists and the text of its
        ''' current value equals ShowOn. A missing controller or a null value hides it. Order
        ''' follows the standard list.
        ''' </summary>
        Private Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Passing True skips custom type descriptors, so this reads the class's own properties
            ' and does not call back into this method.
            Dim all As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
            Dim shown As New List(Of PropertyDescriptor)
            For Each pd As PropertyDescriptor In all
                Dim flt As DynamicPropertyFilterAttribute = pd.Attributes(GetType(DynamicPropertyFilterAttribute))
                If flt Is Nothing Then
                    shown.Add(pd)
                Else
                    ' The controller is found ignoring case and without the attribute filter, so
                    ' it is still found when a filter hides it from the grid.
                    Dim ctrl As PropertyDescriptor = TypeDescriptor.GetProperties(Me, True).Find(flt.PropertyName, True)
                    If ctrl IsNot Nothing Then
                        Dim v As Object = ctrl.GetValue(Me)
                        If v IsNot Nothing AndAlso v.ToString = flt.ShowOn Then shown.Add(pd)
                    End If
                End If
            Next
            Return New PropertyDescriptorCollection(shown.ToArray)
        End Function

        ''' <summary>
        ''' Uses the same filtering with no attribute restriction, so both overloads show the same
        ''' rows.
        ''' </summary>
        Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Return GetProperties(New Attribute() {})
        End Function

        ''' <summary>
        ''' Like the members below, this passes True to get the default reflection-based answer
        ''' without recursing into this descriptor.
        ''' </summary>
        Private Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        ''' <summary>
        ''' Returning this object makes each descriptor read and write values on this instance.
        ''' </summary>
        Private Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            Return Me
        End Function
    End Class
End Namespace
