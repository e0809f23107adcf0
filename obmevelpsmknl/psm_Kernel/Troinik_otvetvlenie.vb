' Describes a pipe tee branch as an expandable property-grid object whose lengths are filled in
' from a catalog of tee branches. Setting the main diameter stores it, asks
' psm_User.functions.LOAD_PPU_OTV_DIAMETRS for branch diameters, takes the first as the branch
' diameter and then looks up the main length. Setting the branch diameter looks up the branch
' length. Both lookups read the same subcatalog text, one record per line with colon-separated
' fields, and match field 0 against the third colon field of the main-diameter value. Fields
' marked XmlIgnore stay out of XML serialization.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Kernel
<Serializable()> _
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class Troinik_otvetvlenie
    Inherits sys_filter_propertyBase
    <XmlIgnore()> Public Dmain As Integer
    <XmlIgnore()> Public DSlave As Integer
    <XmlIgnore()> Public Color As Integer
    <XmlIgnore()> Private _MyObj As Communic
    <XmlIgnore()> Private _AXE As piket

    ''' <summary>
    ''' Hands the whole object to ObjAcfPPU.acadnet_PPU_Troinik_SetXdata; nothing is written by this
    ''' class itself.
    ''' </summary>
    Sub Save()
        ObjAcfPPU.acadnet_PPU_Troinik_SetXdata(Me)
    End Sub
    <Browsable(False)> Public Property AXE() As piket
        Get
            Return _AXE
        End Get
        Set(ByVal value As piket)
            _AXE = value
        End Set
    End Property
    <XmlIgnore()> Public CurrOtmH As Double = HErrVAl()
    <XmlIgnore()> Public Trb_master As Communic
    <XmlIgnore()> Public Trb_slave As Communic
    ''' <summary>
    ''' Parameterless constructor, which XmlSerializer needs to rebuild the object.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Writes the backing fields directly, so no catalog lookup runs and the given lengths are kept
    ''' as passed.
    ''' </summary>
    Sub New(ByVal MyObj As Communic, ByVal aDmain As String, ByVal aLmain As Integer, ByVal aOtvLen As Integer, ByVal master_mode As Boolean)
        _MyObj = MyObj
        _Dmain_troinik = aDmain
        _Lmain = aLmain
        _L_otv = aOtvLen
        _MasterMode = master_mode
    End Sub
    '***размещение
    <DisplayName("Размещение")> _
            <Description("Способ размещения объекта")> _
            <TypeConverter(GetType(DynamicPropertyList))> _
            Public Property PositionLog() As String
        Get
            Return _position_log
        End Get
        Set(ByVal Value As String)
            _position_log = Value
        End Set
    End Property

    Private _position_log As String

    <Browsable(False)> <XmlIgnore()> Public Property MasterMode() As Boolean
        Get
            Return _MasterMode
        End Get

        Set(ByVal value As Boolean)
            _MasterMode = value
        End Set
    End Property
    Private _MasterMode As Boolean

    <Browsable(False)> <XmlIgnore()> Public Property DataStroka() As String
        Get
            Return _DataStroka
        End Get

        Set(ByVal value As String)
            _DataStroka = value
        End Set
    End Property
    Private _DataStroka As String

    ''' <summary>
    ''' The numeric prefixes in the display names set the order of the properties when the grid
    ''' sorts them alphabetically.
    ''' </summary>
    <Description("Устанавливает, следует ли рисовать объект")> _
    <DisplayName("1 Показать")> _
    <TypeConverter(GetType(DynamicPropertyList))> _
    Public Property Otv_Vis() As String
        Get
            If _otv_Vis = "Да" Then

            End If
            Return _otv_Vis
        End Get
        Set(value As String)
            _otv_Vis = value
        End Set
    End Property
    Private _otv_Vis As String = "Нет"

    <TypeConverter(GetType(DynamicPropertyList))> _
    <Description("Диаметр магистральной трубы, мм.")> _
    <DisplayName("2 Диаметр трубы, мм.")> _
    Public Property Dmain_troinik() As String
        Get
            Return _Dmain_troinik
        End Get
        Set(value As String)
            Try

                ' The field must be set before the loader runs, because the loader receives Me and
                ' the branch-diameter setter parses _Dmain_troinik.
                _Dmain_troinik = value
                Dim lstD As New List(Of String)
                psm_User.functions.LOAD_PPU_OTV_DIAMETRS(lstD, Me)
                ' With an empty list, the previous branch diameter and branch length stay
                ' unchanged.
                If lstD.Count > 0 Then
                    D_otv_list = lstD(0)

                End If
                ' Any exception from these lookups is swallowed below, so whatever was already set
                ' remains.
                SET_TROINIK_LEN_MAGISTRAL()

            Catch ex As Exception

            End Try
        End Set
    End Property
    Private _Dmain_troinik As String = ""

    ''' <summary>
    ''' Finds the catalog record whose first field equals, trimmed and case-insensitively, the third
    ''' colon field of the main diameter, and takes that record's third field as the main length.
    ''' With no match or a malformed value, Lmain stays as it was.
    ''' </summary>
    Sub SET_TROINIK_LEN_MAGISTRAL()

        Dim db_catalog As psm_dbCatalog = psm_User.functions.Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")
        Dim str_katalog As String = psm_User.functions.Get_DB_SubCatalog_ByName("Тройниковые ответвления (90-45)", db_catalog.RecordsCatalog)

        Dim lst = str_katalog.Split(vbLf)
        Try
            Dim dm_main = _Dmain_troinik.Split(":")(2)
            For i = 0 To lst.Length - 1
                Dim dm = lst(i).Split(":")(0)
                If dm.Trim.ToUpper = dm_main.Trim.ToUpper Then
                    ' The string field is converted implicitly to Integer; a non-numeric value
                    ' throws, and the exception is swallowed.
                    Lmain = lst(i).Split(":")(2).Trim
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    <TypeConverter(GetType(DynamicPropertyList))> _
    <Description("Диаметр ответвления, мм.")> _
    <DisplayName("3 Диаметр отв.")> _
    Public Property D_otv_list() As String
        Get
            Return _D_otv
        End Get
        Set(value As String)
            _D_otv = value
            SET_TROINIK_LEN_OTVOD()
        End Set
    End Property
    Private _D_otv As String

    ''' <summary>
    ''' Matches the record the same way as SET_TROINIK_LEN_MAGISTRAL, then reads the branch length
    ''' for the current branch diameter.
    ''' </summary>
    Sub SET_TROINIK_LEN_OTVOD()
        Dim db_catalog As psm_dbCatalog = psm_User.functions.Get_DB_Catalog_ByName("КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ")
        Dim str_katalog As String = psm_User.functions.Get_DB_SubCatalog_ByName("Тройниковые ответвления (90-45)", db_catalog.RecordsCatalog)

        Dim lst = str_katalog.Split(vbLf)
        Try
            Dim dm_main = _Dmain_troinik.Split(":")(2)
            For i = 0 To lst.Length - 1
                Dim dm = lst(i).Split(":")(0)
                If dm.Trim.ToUpper = dm_main.Trim.ToUpper Then
                    ' Field 1 holds the allowed branch range as "from-to"; spaces and T letters
                    ' are removed before splitting on the dash.
                    Dim lst_otv_d = lst(i).Split(":")(1).Replace(" ", "").Replace("T", "")
                    Dim lst_otv_d2() = lst_otv_d.Split("-")
                    Dim List_len As New List(Of String)
                    Dim current_otv_d = D_otv_list.Split(":")(2).Replace("T", "")
                    Dim iind As Integer
                    For j As Integer = CInt(lst_otv_d2(0).Trim) To CInt(lst_otv_d2(1).Trim)
                        If j = CInt(current_otv_d.Trim) Then

                            ' Branch lengths start at field 3, one per value in the range. For
                            ' example, with range 2-5 and a current branch value of 4, iind = 4 -
                            ' 2 + 3 = 5.
                            iind = j - CInt(lst_otv_d2(0)) + 3
                            _L_otv = lst(i).Split(":")(iind).Trim

                        End If

                    Next
                    ' Only the first matching record is used.
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    <DisplayName("5 Длина трубы, мм.")> _
    <Description("Длина трубы, мм.")> _
    Public Property Lmain() As Integer
        Get
            Return _Lmain
        End Get
        Set(value As Integer)
            _Lmain = value
        End Set
    End Property
    Private _Lmain As Integer

    <Description("длина ответвляемой трубы, мм.")>
    <DisplayName("4 Длина ответвления., мм.")>
    Public Property L_otv() As Integer
        Get
            Return _L_otv
        End Get
        Set(value As Integer)
            _L_otv = value
        End Set
    End Property
    Private _L_otv As Integer

    ''' <summary>
    ''' An empty string keeps the collapsed row of this expandable object blank in the property
    ''' grid.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class
End Namespace
