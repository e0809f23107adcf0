Namespace psm_Kernel
''' <summary>
''' Dispose releases nothing. It only sets the disposed flag.
''' </summary>
Public Class GNB_Data
    Implements IDisposable

    Public Property Name As String
    Public Property Data As List(Of Double)
    Public Property DataZem As List(Of Integer)

    ''' <summary>
    ''' Leaves Data and DataZem as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Only Data is created. DataZem stays Nothing with either constructor.
    ''' </summary>
    Public Sub New(ByVal _Name As String)
        Me.Name = _Name
        Data = New List(Of Double)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then

        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


End Class
End Namespace
