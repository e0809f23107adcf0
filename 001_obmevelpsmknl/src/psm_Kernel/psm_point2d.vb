Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Kernel
<Serializable()>
Public Class psm_point2d
    Public Const F_PIK As String = "000.00"
    Private px As Double
    Private py As Double
    Public Property x As Double
        Get
            Return px
        End Get
        Set(value As Double)
            px = value
        End Set
    End Property
    Public Property y As Double
        Get
            Return py
        End Get
        Set(value As Double)
            py = value
        End Set
    End Property
    Public mode As Boolean
    Public _H1 As String = "нет значения"
    Public _H2 As String = ""
    Public Function FX(Optional ByVal Frm As String = F_PIK) As String
        ' Format follows the current culture, so a comma decimal separator is swapped for a point;
        ' 12.5 with "000.00" gives "012.50" on any culture.
        Return Replace(Format(px, Frm), ",", ".")
    End Function
    Public Function FY(Optional ByVal frm As String = F_PIK) As String
        Return Replace(Format(py, frm), ",", ".")
    End Function

    Public Sub New()

    End Sub
    Public Sub New(ByVal newx As Double, ByVal newy As Double)
        px = newx
        py = newy
    End Sub

End Class

''' <summary>
''' Adds a height to the plan point. The parameterless constructor leaves x, y and z at 0.
''' </summary>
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
        ' Formats the height the same way as FX and FY, always with a point as the separator.
        Return Replace(Format(Z, frm), ",", ".")
    End Function

End Class
End Namespace
