' Keeps a serializable catalog database. psm_db holds named psm_dbCatalog entries, seeded from the
' fixed DictData headings by CreateDefaultCatalogs, plus groups of UsedMaterials. The whole object
' round-trips through XmlSerializer: _ToxmlString produces the text, SaveToFile writes it and then
' rebuilds TrbCatalogs from this instance, and FromXmlString reads it back. TrbCatalogs is
' excluded from both XML and binary serialization, so a deserialized psm_db has it as Nothing
' until it is set. A separate module holds material catalog classes whose attributes supply
' display names and descriptions.
Imports obmevel.psm_knl.fExternal
Imports obmevel.psm_knl.Sec_Clsses
Imports System.Xml.Serialization

''' <summary>
''' Pairs a type name with a list of material names; the empty constructor lets XmlSerializer create
''' instances.
''' </summary>
<Serializable()> Public Class UsedMaterials
    Public CommNameType As String
    Public ListMaters As Generic.List(Of String)

    Sub New()

    End Sub


    ''' <summary>
    ''' Keeps the caller's list object itself, so later changes to that list appear here too.
    ''' </summary>
    Sub New(ByRef Maters As Generic.List(Of String), Nametype As String)
        Me.ListMaters = Maters
        Me.CommNameType = Nametype
    End Sub
End Class

'///<summary>
'///Типовая классификация для секций
'///в соответствии с омоним 009-2014
'///</summary>
<Serializable()> Public Class psm_db
    'Все классы схем
    Public Shared DictData As String() = {"КАТАЛОГИ ТРУБ", "КАТАЛОГИ ТРУБ В ИЗОЛЯЦИИ",
                   "КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ",
                   "КАТАЛОГИ ПОПЕРЕЧНИКОВ",
                   "КАТАЛОГИ МАТЕРИАЛОВ",
                   "ТИПЫ ПОКРЫТИЙ", "ТИПЫ ПРОКЛАДКИ СЕТЕЙ",
                   "ТИПЫ ОСНОВАНИЙ",
                   "ПЛИТЫ ПЕРЕКРЫТИЙ", "ЭЛЕМЕНТЫ ДЛЯ КОЛОДЦЕВ",
                   "КАНАЛЫ", "АРМАТУРА ЗАПОРНАЯ",
                   "РЕЗЕРВУАРЫ"}


    Public Property UsedMaterials As Generic.List(Of UsedMaterials)

    ''' <summary>
    ''' NonSerialized stops binary serialization and XmlIgnore stops XML serialization, so neither
    ''' format stores the catalogs.
    ''' </summary>
    <System.NonSerialized(), XmlIgnore()>
    Private _TrbCatalogs As Sec_Clsses.TrubCtalogs
    <ComponentModel.Browsable(False), XmlIgnore()>
    Public Property TrbCatalogs As Sec_Clsses.TrubCtalogs
        Get
            Return _TrbCatalogs
        End Get
        Set(value As Sec_Clsses.TrubCtalogs)
            _TrbCatalogs = value
        End Set
    End Property

    Sub New()

    End Sub


    '/////////////////////////////////////////////////////////////////////


#Region "id_global_catalogs"
    ''' <summary>
    ''' Stays Nothing until CreateDefaultCatalogs, the setter or deserialization fills it;
    ''' psmdb_load_category_to_list throws if it is still Nothing.
    ''' </summary>
    Private Global_List As Generic.List(Of psm_dbCatalog)
    Public Property GetListGlobalCatalogs As Generic.List(Of psm_dbCatalog)
        Get
            Return Global_List
        End Get
        Set(value As Generic.List(Of psm_dbCatalog))
            Global_List = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the tree, then adds one root node per catalog in list order. Every node gets the same
    ''' key_category key, so a lookup by key finds only the first node. The same image index is used
    ''' for both the normal and the selected state.
    ''' </summary>
    Public Sub psmdb_load_category_to_list(ByVal key_category As String, ByRef tree As Windows.Forms.TreeView, imgNum As Integer)

        With tree
            .Nodes.Clear()
            For i = 0 To Global_List.Count - 1
                .Nodes.Add(key_category, Global_List.Item(i).Name, imgNum, imgNum)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Appends rather than replaces: calling it twice gives 26 entries, each heading twice.
    ''' </summary>
    Public Sub CreateDefaultCatalogs()
        If Global_List Is Nothing Then Global_List = New Generic.List(Of psm_dbCatalog)
        Dim val As psm_dbCatalog

        For i = 0 To psm_db.DictData.Count - 1
            val = New psm_dbCatalog(DictData(i))
            Global_List.Add(val)
        Next
    End Sub

    ''' <summary>
    ''' Any failure, such as malformed XML or a different root type, returns Nothing without a
    ''' message.
    ''' </summary>
    Public Shared Function FromXmlString(xmlStr As String) As psm_db
        Try
            Dim serial = New XmlSerializer(GetType(psm_db))
            Dim sr = New IO.StringReader(xmlStr)

            Try
                Return DirectCast(serial.Deserialize(sr), psm_db)
            Catch ex2 As Exception
            End Try
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' The file is written before TrbCatalogs is rebuilt, so a failed write keeps the old
    ''' TrbCatalogs, shows a message and returns the default False.
    ''' </summary>
    Public Function SaveToFile(ByVal FileName As String) As Boolean
        Try
            IO.File.WriteAllText(FileName, _ToxmlString, System.Text.Encoding.GetEncoding(1251))
            Me.TrbCatalogs = New TrubCtalogs(Me)
            Return True
        Catch ex As Exception
            psm_function_system.psm_Msg_Box("Ошибка записи данных в файл " & FileName & "." + vbNewLine + ex.Message, vbOKOnly, _
                                            "ПС Профиль")
        End Try
    End Function

    ''' <summary>
    ''' Serializes the whole object, including UsedMaterials and GetListGlobalCatalogs, into an
    ''' in-memory string with invariant culture formatting.
    ''' </summary>
    Protected Function _ToxmlString() As String
        Dim serial = New XmlSerializer(GetType(psm_db))
        Dim sb As New System.Text.StringBuilder()
        Dim sw As New IO.StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
        serial.Serialize(sw, Me)

        Return sb.ToString()

    End Function

#End Region

End Class

<Serializable()> Public Class psm_dbCatalog
    Private _Name As String
    Private _recordsCatlog As Generic.List(Of String)

    Sub New()

    End Sub

    Sub New(_Name As String)
        Me.Name = _Name
    End Sub

    ''' <summary>
    ''' Stores each catalog as two consecutive entries, the name and then defListData. For example,
    ''' AddCatalog("Steel","x") gives {"Steel","x"}; a later AddCatalog(" Steel ","y") trims to
    ''' "Steel", finds it at index 0 and returns False. Empty or whitespace names also return False.
    ''' The duplicate search covers the data entries too, so a name equal to any stored defListData
    ''' is rejected.
    ''' </summary>
    Public Function AddCatalog(NameCatalog As String, defListData As String) As Boolean

        NameCatalog = NameCatalog.Trim
        If NameCatalog <> "" Then
            With RecordsCatalog
                Dim nInd As Integer = .IndexOf(NameCatalog)
                If nInd = -1 Then
                    .Add(NameCatalog)
                    .Add(defListData)
                    Return True
                End If
            End With
        End If
    End Function

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' The getter creates an empty list on demand, so it never returns Nothing, even after Nothing
    ''' is assigned.
    ''' </summary>
    Public Property RecordsCatalog() As Generic.List(Of String)
        Get

            If _recordsCatlog Is Nothing Then _recordsCatlog = New Generic.List(Of String)

            Return _recordsCatlog
        End Get

        Set(ByVal value As Generic.List(Of String))
            _recordsCatlog = value
        End Set
    End Property
End Class

Module psm_db_materials
    <Serializable()>
    Public Class psmDataBase
        Public Catalogs As Generic.List(Of psmDBCatalog)
        Public Groupes As Generic.List(Of String)
        Public Sub load_All()

        End Sub

    End Class

    <Serializable()>
    Public Class psmDBCatalog
        Private _Manufacture As String
        Private _cName As String
        Private _Groupe As String

        ''' <summary>
        ''' DisplayName and Description supply the Russian caption and hint shown wherever these
        ''' component attributes are read, such as a property grid.
        ''' </summary>
        <ComponentModel.DisplayName("Производитель")>
        <ComponentModel.[Description]("Наименование производителя изделий")>
        Public Property Manufacture As String
            Get
                Return _Manufacture
            End Get
            Set(value As String)
                _Manufacture = value
            End Set
        End Property

        <ComponentModel.DisplayName("Наименование")>
        <ComponentModel.[Description]("Наименование каталога изделий")>
        Public Property cName As String
            Get
                Return _cName
            End Get
            Set(value As String)
                _cName = value
            End Set
        End Property

        ''' <summary>
        ''' Has no display attributes, so it appears under its own name.
        ''' </summary>
        Public Property Grpupe As String
            Get
                Return _Groupe
            End Get
            Set(value As String)
                _Groupe = value
            End Set
        End Property

    End Class
End Module
