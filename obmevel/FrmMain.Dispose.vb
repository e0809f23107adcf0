' Disposes the designer components and the gkfnt_MIP, gkfnt and gkfntIND fields, then runs the
' base Form cleanup even if one of those calls throws.
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' Unlike components, these three are disposed whether or not disposing is True.
            If gkfnt_MIP IsNot Nothing Then gkfnt_MIP.Dispose()
            If gkfnt IsNot Nothing Then gkfnt.Dispose()
            If gkfntIND IsNot Nothing Then gkfntIND.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
