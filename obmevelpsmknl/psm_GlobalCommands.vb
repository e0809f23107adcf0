' Serializable containers for material selections: Used_Materials pairs a type name with a list of
' GroupeMater, and each GroupeMater pairs a root string with a list of strings. The parameterless
' constructors let serializers create empty instances.
Imports System.Runtime.Serialization.Formatters.Binary
Imports obmevel.psm_PL_dc
<Serializable()> _
Public Class Used_Materials
    Public Sub New()

    End Sub
    Public Sub New(ByVal Maters As List(Of GroupeMater), Nametype As String)
        ListMaters = Maters
        CommNameType = Nametype
    End Sub
    Public CommNameType As String
    Public ListMaters As List(Of GroupeMater)

End Class
<Serializable()> _
Public Class GroupeMater
    Public Sub New()

    End Sub
    Public Sub New(ByVal lst As List(Of String), Root As String)
        RootDB = Root
        list = lst
    End Sub
    Public RootDB As String
    Public list As List(Of String)
End Class
