Namespace psm_Kernel
''' <summary>
''' Has no members and carries no data.
''' </summary>
Public Class gnbSecdata

End Class
End Namespace
