' Holds one user's local settings for loading drawing data (layer lists, block and attribute
' names, entity types and load sources) and shows them in a property grid through the DisplayName,
' Category, Description, TypeConverter and Editor attributes. The settings are stored as XML. Save
' serializes the whole object with XmlSerializer and writes it to a file in the user's data folder
' named after NameSett. FromXmlString rebuilds an instance from such text. Since XmlSerializer
' writes only public read/write properties, the read-only grid properties are not stored in the
' file.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Kernel
  <System.Serializable()>
  Public Class SettingsLocal
    ''' <summary>
    ''' These initial values apply to a new instance and to any element missing from the XML.
    ''' XmlSerializer first calls the parameterless constructor and then sets only the properties it
    ''' finds.
    ''' </summary>
    Private _MakeTrg As String = "Нет"
    Private _FILTER_NAME_PIKET As String
    Private _name As String = "мои настройки"
    Private _wsGeology As String
    Private _wsPikets As String
    Private _wsDOROGS As String
    Private _wsBLKNMS As String
    Private _wsBLKATT As String
    Private _modeLoadExComm As String = "файл AutoCAD"
    Private _modeLoadPik As String = "файл AutoCAD"
    Private _modeLoadTrg As String = "файл AutoCAD"
    Private _wsacadTypes As String

    <DisplayName("Размещение")>
    <Category(" Общие")>
    <System.Xml.Serialization.XmlIgnoreAttribute()>
    <Description("Имя файла настроек")>
    Public ReadOnly Property FileSttName As String
      Get
        ' The file path comes from NameSett, so renaming the settings changes which file Save
        ' writes, for example NameSett "мои настройки" gives "<user data folder>\мои
        ' настройки.xml". If the folder lookup throws, this returns an empty path, and Save then
        ' fails into its own error message. XmlIgnore keeps the path itself out of the XML.
        Try : Return psmSettings.GET_PATH_CURRENT_USER_FOR_DATA() & "\" & Me.NameSett & ".xml"
        Catch ex As Exception : Return ""
        End Try
      End Get
    End Property
    <Category(" Общие")>
    <DisplayName("Имя")>
    Public Property NameSett As String
      Get
        Return _name
      End Get
      Set(value As String)
        _name = value
      End Set
    End Property


    <DisplayName("06 Загр.гот.пов.")>
    <Description("Указывает, следует ли загружать объекты ранее подготовленных поверхностей, выраженных в объектах ""3DFACE""")>
    <System.ComponentModel.TypeConverter(GetType(DynamicPropertyList))>
    <Category("Управление загрузкой данных")>
    Public Property CanLoadMakeTrg As String
      Get
        Return _MakeTrg
      End Get
      Set(value As String)
        _MakeTrg = value
      End Set
    End Property

    <DisplayName("08 Источник пов.")>
    <Description("Указывает источник загрузки данных поверхностей")>
    <TypeConverter(GetType(DynamicPropertyList))>
    <Category("Управление загрузкой данных")>
    Public Property ModeLoadTrg As String
      Get
        Return _modeLoadTrg
      End Get
      Set(value As String)
        _modeLoadTrg = value
      End Set
    End Property
    <TypeConverter(GetType(DynamicPropertyList))>
    <Description("Указывает источник загрузки данных имеющихся сетей")>
    <DisplayName("09 Источник сетей")>
    <Category("Управление загрузкой данных")>
    Public Property ModeLoadExComm As String
      Get
        Return _modeLoadExComm
      End Get
      Set(value As String)
        _modeLoadExComm = value
      End Set
    End Property
    <TypeConverter(GetType(DynamicPropertyList))>
    <Category("Управление загрузкой данных")>
    <DisplayName("Фильтр имен блоков")>
    <Description("Устанавливает условие отбора объектов отметок (в виде блоков), по имени блока с ключевым словом ""PIKET"", для загрузки их в систему Профиль")>
    Public Property FILTER_NAME_PIKET As String
      Get
        ' Reading the property fills a Nothing or empty value with the placeholder condition,
        ' because VB treats Nothing as equal to "". From then on the placeholder is stored in the
        ' field and gets serialized like a user value.
        If _FILTER_NAME_PIKET = "" Then _FILTER_NAME_PIKET = "содержит <Ключевое имя блока>"
        Return _FILTER_NAME_PIKET
      End Get
      Set(value As String)
        _FILTER_NAME_PIKET = value
      End Set
    End Property
    <Category("Управление загрузкой данных")>
    <DisplayName("01 Слои отметок")>
    <Description("Перечень имен слоев, в которых должны находиться исходные примитивы натурных отметок земли: " & vbCrLf & "блоки, точки, окружности, эллипсы, дуги, полилинии, тексты со значением высот отметок.")>
    <Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
    Public ReadOnly Property wsDiaPikets As String
      Get
        Return _wsPikets
      End Get
    End Property

    <Category("Геология")>
    <Description("Перечень имен слоев, для примитивы геологических скважин")>
    <Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
    <DisplayName("Слои скважин")>
    Public ReadOnly Property wsDiaGeology As String
      Get
        Return _wsGeology
      End Get
    End Property


    <Description("Перечень ключевых имен блоков для загрузки натурных отметок земли")>
    <Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
    <DisplayName("Имена блоков")>
    <Category("Управление загрузкой данных")>
    Public ReadOnly Property wsDialogBloks As String
      Get
        Return _wsBLKNMS
      End Get
    End Property

    <Category("Управление загрузкой данных")>
    <DisplayName("Имена атрибутов")>
    <Description("Перечень ключевых имен атирибутов в блоках для загрузки натурных отметок земли")>
    <Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
    Public ReadOnly Property wsDialogATT As String
      Get
        Return _wsBLKATT
      End Get
    End Property

    <Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
    <Description("Перечень типов примитивов AutoCAD (для натрурных отметок), учитываемыхпри загрузке с чертежа плана в память программы Профиль")>
    <DisplayName("Типы примитивов")>
    <Category("Управление загрузкой данных")>
    Public ReadOnly Property wsDiaacadTypes As String
      Get
        ' Shows wsacadTypes read-only in the grid. The stored value goes through the hidden
        ' wsacadTypes property.
        Return Me.wsacadTypes
      End Get
    End Property

    ''' <summary>
    ''' Browsable(False) hides this property from the grid. Because it is public and read/write,
    ''' XmlSerializer still saves and restores it, so it carries the value that wsDiaacadTypes
    ''' displays.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    Public Property wsacadTypes As String
      Get
        Return _wsacadTypes
      End Get
      Set(value As String)
        _wsacadTypes = value
      End Set
    End Property


    Public Sub Save()
      Try
        ' Overwrites the whole file in code page 1251. The statistic is recorded only when the
        ' write does not throw.
        System.IO.File.WriteAllText(Me.FileSttName, Me._ToxmlString(), Encoding.GetEncoding(1251))
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_SETTINGS_LOCAL_SAVE)
      Catch ex As Exception
        ' Errors are shown to the user and not rethrown, so callers get no sign that the save
        ' failed.
        psm_Msg_Box("Ошибка записи данных в файл " & Me.FileSttName & "." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
      End Try
    End Sub

    Protected Function _ToxmlString() As String
      Dim xs As New XmlSerializer(GetType(SettingsLocal))
      Dim sb As New StringBuilder
      ' The invariant culture keeps any culture-dependent formatting the same regardless of the
      ' user's locale.
      Dim xstr As New StringWriter(sb, CultureInfo.InvariantCulture)
      xs.Serialize(xstr, Me)
      Return sb.ToString
    End Function

    Public Shared Function FromXmlString(ByVal xmlStr As String) As SettingsLocal
      Try
        Dim xs As New XmlSerializer(GetType(SettingsLocal))
        Dim xstr As New StringReader(xmlStr)
        Try
          ' Any deserialization error, such as empty or malformed text or a different root
          ' element, is swallowed here.
          Return CType(xs.Deserialize(xstr), SettingsLocal)
        Catch ex As Exception
        End Try
      Catch ex As Exception
      End Try
      ' Every failure ends here, so callers must check for Nothing before using the result.
      Return Nothing
    End Function
  End Class
End Namespace
