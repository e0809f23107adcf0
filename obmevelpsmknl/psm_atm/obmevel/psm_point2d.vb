' Holds an x/y point that serializes to XML under the type name atm_point2d and turns its
' coordinates into zero-padded text; the 3D subclass reuses this rule for z.
Namespace Global.psm_atm.obmevel
<System.Serializable(), System.Xml.Serialization.XmlType("atm_point2d")> _
Public Class psm_point2d
    Public Const F_PIK As String = "000.00"
    Private px As Double
    Public Property x() As Double
        Get
            Return px
        End Get
        Set(ByVal Value As Double)
            px = Value
        End Set
    End Property
    Private py As Double
    Public Property y() As Double
        Get
            Return py
        End Get
        Set(ByVal Value As Double)
            py = Value
        End Set
    End Property
    Public mode As Boolean
    Public _H1 As String = "нет значения"
    Public _H2 As String = ""

    Public Function FX(Optional ByVal Frm As String = F_PIK) As String
        ' With the default F_PIK, 7.5 becomes "007.50" and 1234.5 keeps every digit as "1234.50".
        ' Turning commas into dots keeps the output dot-separated under cultures that use a comma
        ' for decimals.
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

End Namespace
