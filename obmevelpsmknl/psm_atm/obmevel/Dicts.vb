' Keeps "key:value" strings in a string list and builds key/value pairs from them on demand. Add
' can drop blank entries (none) and duplicates (unic), and the second constructor turns unic on
' from the start. getDict splits an entry at its colons to build a Dict.
Namespace Global.psm_atm.obmevel
<System.Serializable()> _
Public Class Dict

    Private _Key As String
    Private _Value As String

    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal Value As String)
            _key = value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal nKey As String, ByVal nVal As String)
        _Key = nKey
        _Value = nVal
    End Sub
End Class
<System.Serializable()> _
Public Class Dicts
    Inherits List(Of String)
    Public Function getDict(ByVal index As Integer) As Dict
        Try
            ' Anything after a second colon is dropped, so "a:b:c" gives Key "a" and Value "b". An
            ' entry with no colon, or a bad index, throws here and the method returns Nothing.
            Return New Dict(Me.Item(index).Split(":"c)(0), Me.Item(index).Split(":"c)(1))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private _none As Boolean
    Public Property none() As Boolean
        Get
            Return _none
        End Get
        Set(ByVal value As Boolean)
            _none = value
        End Set
    End Property

    Private _unic As Boolean
    Public Property unic() As Boolean
        Get
            Return _unic
        End Get
        Set(ByVal value As Boolean)
            _unic = value
        End Set
    End Property

    ''' <summary>
    ''' Because this uses Shadows rather than Overrides, a call made through a List(Of String)
    ''' reference reaches the base Add and skips both filters.
    ''' </summary>
    Public Shadows Sub Add(ByVal item As String)
        If _none Then
            If Trim(item) = "" Then
                Return
            End If
        End If
        If unic Then
            If IndexOf(item) = -1 Then
                MyBase.Add(item)
            End If
        Else
            MyBase.Add(item)
        End If
    End Sub


    Public Sub New()

    End Sub

    Public Sub New(ByVal nUnic As Boolean)
        _unic = nUnic
    End Sub
End Class
End Namespace
