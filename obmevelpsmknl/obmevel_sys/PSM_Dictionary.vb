' Serializable value types: 2D and 3D points that format their coordinates with a dot as the
' decimal mark, a string key/value pair, and a string list whose "key:value" entries can be read
' back as pairs. Dicts filters only what goes through its own Add, using the none and unic
' switches. The switches can be changed at any time and affect only later additions.
Imports obmevel.psm_knl.psm_Kernel


Namespace obmevel_sys

    <Serializable()> Public Class psm_point2d
        ''' <summary>
        ''' Default pattern for FX, FY and FZ: at least three integer digits and two decimals, so
        ''' 5.1 gives "005.10".
        ''' </summary>
        Public Const F_PIK As String = "000.00"
        Private px As Double
        Private py As Double
        Public Property x() As Double
            Get
                Return px
            End Get
            Set(ByVal Value As Double)
                px = Value
            End Set
        End Property
        Public Property y() As Double
            Get
                Return py
            End Get
            Set(ByVal Value As Double)
                py = Value
            End Set
        End Property

        ''' <summary>
        ''' Format follows the current culture, so a comma decimal mark is turned into a dot
        ''' afterwards: "005,10" becomes "005.10". Any other comma the pattern produces is replaced
        ''' too.
        ''' </summary>
        Public Function FX(Optional ByVal Frm As String = F_PIK) As String
            Return Replace(Format(px, Frm), ",", ".")
        End Function
        Public Function FY(Optional ByVal frm As String = F_PIK) As String
            Return Replace(Format(py, frm), ",", ".")
        End Function

        Public mode As Boolean
        Public _H1 As String = "нет значения"
        Public _H2 As String = ""


        Sub New()

        End Sub
        Sub New(ByVal newx As Double, ByVal newy As Double)
            px = newx
            py = newy
        End Sub
    End Class

    <Serializable()> Public Class psmPoint3d
        Inherits psm_point2d
        Private _z As Double

        Public Sub New()
            MyBase.New()
        End Sub

        Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            MyBase.New(x, y)
            _z = z
        End Sub

        Public Property z() As Double
            Get
                Return _z
            End Get
            Set(ByVal Value As Double)
                _z = Value
            End Set
        End Property
        Public Function FZ(Optional ByVal frm As String = F_PIK) As String
            Return Replace(Format(z, frm), ",", ".")
        End Function
    End Class

    <Serializable()> Public Class Dict

        Private _Key As String
        Private _Value As String

        Public Property Key() As String
            Get
                Return _Key
            End Get
            Set(ByVal Value As String)
                _Key = Value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal Value As String)
                _Value = Value
            End Set
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal nKey As String, ByVal nVal As String)
            _Key = nKey
            _Value = nVal
        End Sub


    End Class
    ''' <summary>
    ''' Entries are plain strings; getDict expects them in "key:value" form.
    ''' </summary>
    <Serializable()> Public Class Dicts
        Inherits List(Of String)

        Public Function getDict(ByVal index As Integer) As Dict
            Try
                ' Splits on ':' and uses the first two parts, so "a:b:c" gives Key "a" and Value
                ' "b". An entry without a colon, or an index out of range, throws and yields
                ' Nothing.
                Return New Dict(Me.Item(index).Split(":")(0), Me.Item(index).Split(":")(1))
            Catch Ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' _unic rejects exact, case-sensitive duplicates, and _none rejects blank or
        ''' whitespace-only items. Both start as False.
        ''' </summary>
        Private _unic As Boolean
        Private _none As Boolean

        Public Property none() As Boolean
            Get
                Return _none
            End Get
            Set(ByVal Value As Boolean)
                _none = Value
            End Set
        End Property

        Public Property unic() As Boolean
            Get
                Return _unic
            End Get
            Set(ByVal Value As Boolean)
                _unic = Value
            End Set
        End Property


        ''' <summary>
        ''' Shadows hides List.Add rather than overriding it. Calls made through a List(Of String)
        ''' variable, and Insert or AddRange, skip both filters.
        ''' </summary>
        Public Shadows Sub Add(ByVal item As String)
            If _none Then
                If Trim(item) = "" Then
                    Exit Sub
                End If
            End If
            If _unic Then
                If MyBase.IndexOf(item) = -1 Then
                    MyBase.Add(item)
                End If
            Else
                MyBase.Add(item)
            End If
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal nUnic As Boolean)
            _unic = nUnic
        End Sub

    End Class


End Namespace
