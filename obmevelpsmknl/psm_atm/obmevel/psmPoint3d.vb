' Adds a z coordinate to the 2D point, built empty or from three values, and formats z with the
' same rule the base class uses for x and y.
Namespace Global.psm_atm.obmevel
<System.Serializable()> _
Public Class psmPoint3d
    Inherits psm_point2d
    Private _z As Double

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        MyBase.New(x, y)
        _z = z
    End Sub

    Public Property z() As Double
        Get
            Return _z
        End Get
        Set(ByVal value As Double)
            _z = value
        End Set
    End Property

    Public Function FZ(Optional ByVal frm As String = F_PIK) As String
        Return Replace(Format(z, frm), ",", ".")
    End Function
End Class
End Namespace
