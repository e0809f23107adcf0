''' <summary>
''' Form whose PropObj grid FrmMain uses to edit support placement parameters.
''' </summary>
Public Class FrmEdit

End Class
