' Holds one selected route name, shown in a property grid under the given category, with the
' attached type converter governing how it is edited and displayed.
Imports obmevel.psm_knl.psm_Kernel

Namespace psm_Kernel
Public Class Selector_Trassa


    Private _CurrentSelectTrassa As String
    <System.ComponentModel.DisplayName("Выбор трассы")> _
   <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Description( _
     "Выбор линии трассы для составной сети.")> _
    <System.ComponentModel.Category(" Общие")> _
    <System.ComponentModel.TypeConverter(GetType(obmevel.psm_knl.sys_prFilter.DynamicPropertyList))> _
    Public Property SelectUserTrassa() As String
        Get
            Return Me._CurrentSelectTrassa
        End Get
        Set(ByVal value As String)
            ' Stored as given, with no check against existing routes.
            Me._CurrentSelectTrassa = value
        End Set
    End Property
End Class
End Namespace
