' Re-exposes the external point class in this namespace, and psmPoint3d adds a z coordinate, with
' FZ formatting z as text.
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Kernel
<Serializable()>
Public Class psm_point2d
    Inherits Global.psm_atm.obmevel.psm_point2d

    Public Sub New()

    End Sub
    Public Sub New(ByVal newx As Double, ByVal newy As Double)
        MyBase.New(newx, newy)
    End Sub

End Class

<Serializable()>
Public Class psmPoint3d
    Inherits psm_point2d

    Public Sub New()


    End Sub
    Public Sub New(ByVal x As Double, y As Double, ByVal z As Double)
        MyBase.New(x, y)
        _z = z
    End Sub
    Private _z As Double
    Public Property z As Double
        Get
            Return _z
        End Get
        Set(value As Double)
            _z = value
        End Set
    End Property
    Public Function FZ(Optional ByVal frm As String = F_PIK) As String
        ' Commas are replaced with dots, so a comma decimal separator from Format, e.g. "12,5",
        ' comes out as "12.5".
        Return Replace(Format(Z, frm), ",", ".")
    End Function

End Class
End Namespace
