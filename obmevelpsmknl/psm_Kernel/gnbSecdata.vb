' Declares an empty serializable class with no members or behavior.
Namespace psm_Kernel
<Serializable()>
Public Class gnbSecdata

End Class
End Namespace
