' Pairs two Communic objects as a serializable link in per1, per2.
Namespace psm_Kernel
<Serializable()> Public Class Svazka
    Public per1 As Communic
    Public per2 As Communic

    Public Sub New(ByVal p1 As Communic, ByVal p2 As Communic)
        per1 = p1
        per2 = p2
    End Sub
End Class
End Namespace
