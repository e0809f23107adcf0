' Supplies host application services to the drawing database API, overriding only file lookup.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace psm_Cmd

    Public Class DwgHost
        Inherits HostApplicationServices
        Public Overrides Function FindFile(fileName As String, database As Database, hint As FindFileHint) As String
            ' Returns an empty string for every request, ignoring the file name, database and
            ' hint.
            Return ""
        End Function
    End Class

End Namespace
