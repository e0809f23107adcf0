' Creates an in-memory Line from (0,0,0) to (2,2,2), disposes of it without adding it to any
' database, and returns an empty string.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class psm_function_dxf
    Public Shared Function acaddxf_primitive_ToString() As String
        Dim p1 As New Point3d(0, 0, 0)
        Dim p2 As New Point3d(2, 2, 2)
        Dim l1 As New Line(p1, p2)
        Dim l2 As Line = Nothing
        Dim altv As AbstractViewTable = Nothing
        l1.Dispose()
        Return ""
    End Function

End Class
