' Holds the headers of a longitudinal-profile table, and a collection that stores, finds and
' persists them. Each Shap carries a name, a range piket and two Pikets lists: one of drawing
' elements and one of labelled pikets looked up by key. Shaps reads and writes the whole set as
' XML with XmlSerializer, which works through the public read/write properties, so the
' NonSerialized marks on the backing fields do not keep them out of the XML. sValues is a small
' list of string choices whose first entry becomes the default.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Text
Imports System.IO
Imports System.Globalization
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel

    ''' <summary>
    ''' Шапка продольного профиля
    ''' </summary>

    <Serializable()> Public Class Shap
        <NonSerialized()> Private _shName As String
        <NonSerialized()> Private _Range As piket
        'Список пикетов - элементов шапки
        <NonSerialized()> Private _ImObjs = New Pikets
        'Список пикетов с подписями
        <NonSerialized()> Private _Strs = New Pikets

        Sub New(ByVal _name As String)
            _shName = _name
        End Sub
        ''' <summary>
        ''' Parameterless constructor needed by XmlSerializer; the name stays Nothing until set.
        ''' </summary>
        Sub New()
        End Sub
        <Browsable(False)> Public Property Range() As piket
            Get
                Return _Range
            End Get
            Set(ByVal value As piket)
                _Range = value
            End Set
        End Property

        <DisplayName("Имя"), Description("Наименования шапки профильной таблицы")> Public Property Name() As String
            Get
                Return _shName
            End Get
            Set(ByVal value As String)
                ' Blank or whitespace-only names are ignored and the old name is kept.
                If Trim(value) <> "" Then
                    _shName = value
                End If
            End Set
        End Property

        <Browsable(False)> Public Property ImageObjs() As Pikets
            Get
                Return _ImObjs
            End Get
            Set(ByVal value As Pikets)
                _ImObjs = value
            End Set
        End Property
        <Browsable(False)> Public Property Strings() As Pikets
            Get
                Return _Strs
            End Get
            Set(ByVal value As Pikets)
                _Strs = value
            End Set
        End Property

        Public Function GetStringByKey(ByVal Key As String) As piket
            ' Looks the key up among the labelled pikets in Strings.
            Return Strings.FindById(Key)
        End Function

    End Class
    '***************************************
    'Семейство шапок
    <Serializable()> Public Class Shaps
        Inherits CollectionBase
        'Шапка для выбора
        Public Function dialogInfo() As CustomCollection
            Return New CustomCollection(Count, "shp", False, "")
        End Function

        Public Sub Add(ByVal item As Shap)
            ' Any error from List.Add is suppressed, so an item that fails to add is dropped
            ' without notice.
            On Error Resume Next
            List.Add(item)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal val As Shap)
            List.Insert(index, val)
        End Sub

        '*********************************************
        Public Function FindByName(ByVal Name As String) As Shap
            ' Names are compared exactly. With duplicates, the first match in list order is
            ' returned; with no match, ElementAt(0) throws and Nothing is returned.
            Dim found = From Shapka In Me Where Shapka.Name = Name
            Try
                FindByName = CType(found.ElementAt(0), Shap)
            Catch ex As Exception
                FindByName = Nothing
            End Try
        End Function


        Public Sub Remove(ByVal Index As Integer)
            ' Проверка диапазона Index
            ' больше чем нижняя граница массива? 
            ' меньше чем верхняя граница массива? 
            If Index > Count - 1 Or Index < 0 Then
                Throw New System.ArgumentOutOfRangeException("Индекс вне диапазона")
            Else
                List.RemoveAt(Index)
            End If
        End Sub

        Default Public Property Item(ByVal index As Integer) As Shap
            Get
                ' Errors are suppressed, so an out-of-range index returns Nothing instead of
                ' throwing; the setter has no such guard.
                On Error Resume Next
                Return CType(List.Item(index), Shap)
            End Get
            Set(ByVal Value As Shap)
                List(index) = Value
            End Set
        End Property
        Public Shared Function FromXmlString(ByVal xmlStr As String) As Shaps
            Try
                ' Deserialize   Text File
                Dim xmlSerializer As New XmlSerializer(GetType(Shaps))
                Dim stringReader As New System.IO.StringReader(xmlStr)
                Try
                    Dim settings As New XmlReaderSettings()
                    ' DTDs are prohibited and no resolver is set, so a document with a DOCTYPE
                    ' fails to read. Any failure, including malformed XML or a wrong root, returns
                    ' Nothing.
                    settings.DtdProcessing = DtdProcessing.Prohibit
                    settings.XmlResolver = Nothing
                    Using xmlReader As XmlReader = XmlReader.Create(stringReader, settings)
                        Return CType(xmlSerializer.Deserialize(xmlReader), Shaps)
                    End Using
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
        Protected Function Shap_ToxmlString() As String
            ' Serialize text file
            Dim xmlSerializer As New XmlSerializer(GetType(Shaps))
            Dim sb = New System.Text.StringBuilder()
            Dim stringwriter As New System.IO.StringWriter(sb, _
             CultureInfo.InvariantCulture)
            xmlSerializer.Serialize(stringwriter, Me)
            Return sb.ToString()
        End Function
        Public Sub SavetoXML(ByVal xmlFileName As String)
            Try
                ' Code page 1251 is the default, and psmSettings, when present, supplies another.
                ' Write errors are shown in a message box, not thrown.
                Dim nCC = 1251
                If psmSettings IsNot Nothing Then nCC = psmSettings.getCodePage
                IO.File.WriteAllText(xmlFileName, Shap_ToxmlString, System.Text.Encoding.GetEncoding(nCC))
            Catch ex As Exception
                psm_Msg_Box("Ошибка записи данных в файл " & xmlFileName & "." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub
    End Class
    <Serializable()> Public Class sValues
        Private _defVal As String
        ''' <summary>
        ''' Held as Object, so the Add in the constructor is late-bound on the List(Of String).
        ''' </summary>
        Private _List As Object = New List(Of String)

        Public Property DefVal As String
            Get
                Return _defVal
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public Property List As List(Of String)
            Get
                Return _List
            End Get
            Set(ByVal value As List(Of String))
                _List = value
            End Set
        End Property

        Sub New(ByVal ParamArray vals As String())
            Try
                For n = 0 To vals.Length - 1
                    _List.Add(vals(n))
                Next
                ' The first value becomes the default, and _defVal is assigned only here. With no
                ' arguments Item(0) throws, the exception is swallowed and the default stays
                ' Nothing.
                _defVal = List.Item(0)
            Catch ex As Exception

            End Try

        End Sub
    End Class
End Namespace
