''' <summary>
''' Declares the FrmUserMonitor class, which adds no members or handlers here.
''' </summary>
Public Class FrmUserMonitor

End Class
