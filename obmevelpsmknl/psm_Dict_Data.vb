''' <summary>
''' Holds a dictionary from string keys to string arrays. The dictionary itself is marked XmlIgnore,
''' so XmlSerializer sees it only as a list of Key/Other elements built from it and rebuilt into it.
''' </summary>
<Serializable()> _
Public Class psm_Dict_Data
    <Xml.Serialization.XmlIgnore()> _
    Public Property dict As Generic.Dictionary(Of String, String())

    <Xml.Serialization.XmlArrayItem(ElementName:="Element")> _
    <Xml.Serialization.XmlArray(ElementName:="Elements")> _
    Public Property SerializableDictionary() As List(Of KeyValueElement)
        Get
            Return dict.Select(Function(x) New KeyValueElement With {.Key = x.Key, .Other = x.Value}).ToList()
        End Get
        Set(ByVal value As List(Of KeyValueElement))
            ' ToDictionary throws on a duplicate or null Key, so input like that makes
            ' deserialization fail.
            dict = value.ToDictionary(Function(x) x.Key, Function(x) x.Other)
        End Set
    End Property
End Class
<Serializable()> _
Public Class KeyValueElement

    Public Property Key() As String
    Public Property Other() As String()
End Class
