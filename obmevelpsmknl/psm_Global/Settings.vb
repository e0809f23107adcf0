Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports System.Xml.Serialization
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_Global
    ''' <summary>
    ''' The program settings, kept in SETTINGS\psm_stt.xml in code page 1251 and shown in the
    ''' PropertyGrid of the main panel. "Да"/"Нет" settings are text, as the grid lists offer them.
    ''' </summary>
    <Serializable()>
    Public Class Settings

        ''' <summary>
        ''' Path of the settings file. XmlIgnore keeps it out of the XML, so an object just read
        ''' from text starts with it empty, and Save then falls back to the default path.
        ''' </summary>
        <XmlIgnore()>
        Public _FileSttName As String = ""
        ''' <summary>
        ''' Read-only view of _FileSttName, hidden from the grid; Save fills the field, not this
        ''' property, when no path is set yet.
        ''' </summary>
        <XmlIgnore(), Browsable(False)>
        Public ReadOnly Property FileSttName As String
            Get
                Return _FileSttName
            End Get
        End Property

#Region "Servers and users"
        ''' <summary>
        ''' Root folder from which each of the four server folders below is derived when its own
        ''' value is empty.
        ''' </summary>
        Public Property ROOT_PROFIL_SERVER As String = ""
        ''' <summary>
        ''' Backing values, as typed, for the public, statistics, users and base folders; the public
        ''' getters return derived paths instead. XmlSerializer saves the getter's result, so an
        ''' empty public folder under root D:\PSM is written as D:\PSM\PUBLIC and comes back from
        ''' the file as an explicit value.
        ''' </summary>
        Private _pub, _stat, _users, _base As String
        ''' <summary>An empty server folder stands for its default under ROOT_PROFIL_SERVER.</summary>
        Public Property ROOT_PUBLIC_SERVER As String
            Get
                Return SubServer(_pub, "PUBLIC")
            End Get
            Set(value As String)
                _pub = value
            End Set
        End Property
        Public Property ROOT_STAT_SERVER As String
            Get
                Return SubServer(_stat, "STAT")
            End Get
            Set(value As String)
                _stat = value
            End Set
        End Property
        Public Property ROOT_USERS_SERVER As String
            Get
                Return SubServer(_users, "USERS")
            End Get
            Set(value As String)
                _users = value
            End Set
        End Property
        Public Property ROOT_BASE_SERVER As String
            Get
                Return SubServer(_base, "BASE")
            End Get
            Set(value As String)
                _base = value
            End Set
        End Property
        ''' <summary>
        ''' A non-empty typed folder wins as it is; otherwise the area name is appended to the root,
        ''' and with no root either the result is empty. For example, an empty folder, root E:\Srv
        ''' and name STAT give E:\Srv\STAT, while folder F:\Stat is returned unchanged.
        ''' </summary>
        Private Function SubServer(ByVal folder As String, ByVal name As String) As String
            If Not String.IsNullOrEmpty(folder) Then Return folder
            If String.IsNullOrEmpty(ROOT_PROFIL_SERVER) Then Return ""
            Return ROOT_PROFIL_SERVER & "\" & name
        End Function
        ''' <summary>
        ''' User names for the data and statistics folders; an empty one means the system user, see
        ''' UserOr.
        ''' </summary>
        Public Property PROJ_USER As String = ""
        Public Property STAT_USER As String = ""
        ''' <summary>
        ''' Grid row mirroring ROOT_PROFIL_SERVER that opens the myClassEditor editor; being
        ''' read-only and ignored, it is never written to the file.
        ''' </summary>
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property SettingsNet As String
            Get
                Return ROOT_PROFIL_SERVER
            End Get
        End Property
        ''' <summary>Folder of the local licence server.</summary>
        Public Property LSP As String = ""
        ''' <summary>
        ''' Hidden, unsaved mirror of LSP for code that reads the path under this name.
        ''' </summary>
        <XmlIgnore(), Browsable(False)>
        Public ReadOnly Property Local_ServerPath As String
            Get
                Return LSP
            End Get
        End Property
        ''' <summary>Licence mode: SERVER, CLOUDE, SERVER_35, STAB, LOCAL_SRV, OPEN_KEY or empty.</summary>
        <Browsable(False)>
        Public Property LicMode As String = ""
        ''' <summary>Host of the licence and update server.</summary>
        Public Property LIC_SERVER As String = "127.0.0.1"
        ''' <summary>
        ''' The grid edits this text through the DynamicPropertyList converter, as it does for every
        ''' property that carries that attribute.
        ''' </summary>
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Source_Data_solution As String = "Локальный сервер решений"
        ''' <summary>
        ''' Database file as typed, which may be relative or empty; only the getter below resolves
        ''' it.
        ''' </summary>
        Private _dbFile As String = ""
        ''' <summary>
        ''' File of the materials database; a name without a drive or a leading separator lies in
        ''' the program folder, and an empty one is RESOURCES\psm_db.xml there.
        ''' </summary>
        Public Property GlobalFileNameDataBase As String
            Get
                ' An empty value falls back to the default relative name, so the getter never
                ' returns an empty path.
                Dim f As String = If(String.IsNullOrEmpty(_dbFile), "RESOURCES\psm_db.xml", _dbFile)
                ' A colon marks a drive or other rooted form, and a leading slash of either kind
                ' marks a rooted path; such names are returned unchanged. Any other name, for
                ' example DATA\db.xml, becomes the work folder followed by \DATA\db.xml.
                If f.Contains(":") OrElse f.StartsWith("\") OrElse f.StartsWith("/") Then Return f
                ' Because XmlSerializer reads this getter when saving, the file stores the
                ' resolved absolute path, even when the typed value was empty.
                Return psm_function_system.sys_GetAppPathWork(True) & "\" & f
            End Get
            Set(value As String)
                _dbFile = value
            End Set
        End Property

        ''' <summary>Statistics folder of the current user, ROOT_STAT_SERVER\user.</summary>
        Public Function GET_PATH_CURRENT_USER_FOR_STAT() As String
            ' With STAT_USER empty and ROOT_STAT_SERVER at E:\Srv\STAT, the result is E:\Srv\STAT\
            ' followed by the system user name; if no server folder is known at all, the result
            ' starts with a bare backslash.
            Return ROOT_STAT_SERVER & "\" & UserOr(STAT_USER)
        End Function
        ''' <summary>Data folder of the current user, ROOT_USERS_SERVER\user.</summary>
        Public Function GET_PATH_CURRENT_USER_FOR_DATA() As String
            ' Same rule as for statistics, applied to the users folder and PROJ_USER.
            Return ROOT_USERS_SERVER & "\" & UserOr(PROJ_USER)
        End Function
        Private Function UserOr(ByVal name As String) As String
            ' An empty or missing name is replaced by the user from sys_GetUser; any other text,
            ' even blanks only, is used as it stands.
            If String.IsNullOrEmpty(name) Then Return psm_User.functions.sys_GetUser()
            Return name
        End Function
#End Region

#Region "Loading data"
        ''' <summary>
        ''' Stored names used when data is loaded; most are shown in the grid only through the
        ''' read-only mirrors below, which they also feed.
        ''' </summary>
        Public Property wsPikets As String = ""
        Public Property wsPikets_RED As String = ""
        ''' <summary>
        ''' The default lists two block names separated by a semicolon.
        ''' </summary>
        Public Property wsBlkNames As String = "PIKET;PSM_PIKET"
        Public Property wsBlkNames_RED As String = ""
        Public Property wsBlkATT As String = ""
        Public Property wsBlkATT_RED As String = ""
        Public Property wsTreangles As String = "_PSM_TRG"
        Public Property wsVector As String = "_PSM_VECTOR"
        Public Property wsDorogs As String = ""
        Public Property wsAddPiket As String = "_PSM_PIKET"
        Public Property wsPoverh As String = "_PSM_POVERH"
        Public Property wsComm As String = ""
        ''' <summary>
        ''' This and the following mirrors return a stored setting unchanged, so the grid can show
        ''' it with the myClassEditor editor button. Being read-only and XmlIgnore, they are not
        ''' saved; the value lives in the property each one returns.
        ''' </summary>
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDiaPikets As String
            Get
                Return wsPikets
            End Get
        End Property
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDiaPikets_RED As String
            Get
                Return wsPikets_RED
            End Get
        End Property
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDialogBloks As String
            Get
                Return wsBlkNames
            End Get
        End Property
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDialogBloks_RED As String
            Get
                Return wsBlkNames_RED
            End Get
        End Property
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDialogATT As String
            Get
                Return wsBlkATT
            End Get
        End Property
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDiaDorogs As String
            Get
                Return wsDorogs
            End Get
        End Property
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDictDiaLayers As String
            Get
                Return wsComm
            End Get
        End Property
        ''' <summary>
        ''' Saved in the file but hidden from the grid; it is shown there only through
        ''' wsDiaacadTypes.
        ''' </summary>
        <Browsable(False)>
        Public Property wsacadTypes As String = ""
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDiaacadTypes As String
            Get
                Return wsacadTypes
            End Get
        End Property
        ''' <summary>
        ''' Layer names per entity type, each saved on its own; wsDiaPikSL only joins them for
        ''' display.
        ''' </summary>
        Public Property SL_Point As String = ""
        Public Property SL_Circle As String = ""
        Public Property SL_Ellipce As String = ""
        Public Property SL_Arc As String = ""
        Public Property SL_Poly As String = ""
        ''' <summary>The layers of each entity type, in the order of FrmPiksTS: point, circle, ellipse, arc, polyline.</summary>
        <XmlIgnore(), Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public ReadOnly Property wsDiaPikSL As String
            Get
                ' With SL_Point set to PNT, SL_Arc set to ARC and the rest empty, the text is "PNT
                ' |  |  | ARC | ". Empty slots are kept, so each position still matches its type.
                Return String.Join(" | ", {SL_Point, SL_Circle, SL_Ellipce, SL_Arc, SL_Poly})
            End Get
        End Property
        ''' <summary>
        ''' Stored as the filter's display text, not as a number; FilterPiketCode turns it into an
        ''' index.
        ''' </summary>
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property FILTER_NAME_PIKET As String = "содержит <Ключевое имя блока>"
        ''' <summary>How block names are matched, as Str_FindSubStr's mode: 0 contains, 1 starts, 2 ends, 3 equals.</summary>
        Public Function FilterPiketCode() As Integer
            Dim l As New List(Of String)
            psm_User.functions.LOAD_FILTERS(l)
            ' The mode is the position of the stored text in the list that LOAD_FILTERS fills.
            ' Text missing from that list gives IndexOf -1, which Math.Max raises to 0, the first
            ' mode.
            Return Math.Max(0, l.IndexOf(FILTER_NAME_PIKET))
        End Function
        Public Property AttColNumColBlk As String = ""
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ModeLoadPik As String = "файл AutoCAD"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ModeLoadTrg As String = "файл AutoCAD"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ModeLoadTrg_red As String = "файл AutoCAD"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property modeLoadTrgActiveTrs As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property CanLoadMakeTrg As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property CanLoadMakeTrgP As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ModeSelMText As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Find_Hval As String = "Нет"
        ''' <summary>
        ''' Has no list converter, so the grid edits it as free text.
        ''' </summary>
        Public Property Get_At_Z As String = "Нет"
        ''' <summary>Flags of the reload dialog, one "0"/"1" character per data kind.</summary>
        Public Property RELOADMODE As String = "11111111"
        Public Property NO_COLNLOR_SLOY As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property txtDupDel As String = "Да"
        Public Property DistFndText As Double = 5
        Public Property DIST_LOCAL As Integer = 0
        Public Property TRG_LEN_GRAN As Double = 200
        Public Property DopuskPlanLen As Double = 0.01
        Public Property minPiketRadius As Double = 0.1
        Public Property maxPiketRadius As Double = 1
        Public Property BAD_VAL As Integer = -999
#End Region

#Region "Network"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property defTypeComm As String = "Водопровод"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ModeSetName As String = "Задано именем слоя оси сети"
        Public Property ModeAngPlan As String = "Внутренний"
        Public Property AxeAdd As Integer = 0
        Public Property def_H_GOLOV As Double = 0
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Auto_podborka_golrovina As String = "Да"
        Public Property Draw_Gorlovina As String = "Да"
        Public Property podgotovka_beton_default As Integer = 100
        Public Property podgotovka_gravel_default As Integer = 100
        Public Property NormaLen As Double = 0.27
        ''' <summary>Mode of the storm sewer flow calculation; its first character is a digit.</summary>
        Public Property Q_VDS_mode As String = "1"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property AutoGNB As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property MID_OUT As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property DemUklon As String = "Промилле"
        ''' <summary>"0"/"1" flags of the parameters compared when similar pipes are sought.</summary>
        Public Property ParamsSimilar As String = "1111111111111"
        Public Property StepNumCol As Integer = 1
        ''' <summary>
        ''' Unlike the Да/Нет text switches, this one is a Boolean and is written as true or false
        ''' in the XML.
        ''' </summary>
        Public Property PERES_2 As Boolean = False
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property POS_Tabl_Out As String = "Да"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property format_posV As String = "0.00"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property format_uklon As String = "0.000"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property format_otmetka As String = "0.00"
#End Region

#Region "Profile and drawing"
        Public Property OUT_SCALE As Double = 1
        Public Property Hprof As Double = 2
        Public Property StepUG As Integer = 1
        Public Property minHG As Integer = 0
        Public Property DistDiamCol As Double = 0
        Public Property DistVertical As Double = 1
        Public Property SizeCross As Double = 2
        Public Property UDF As Integer = 0
        Public Property acadHtxt As String = "2.5"
        Public Property txtNaklon As Double = 0
        Public Property txtWithFactor As Double = 0.8
        Public Property RED_TREANG_COLOR As Integer = 1
        Public Property OptionView As String = "1111111111111111"
        Public Property OptionViewPlan As String = "1111111111111111"
        Public Property HorGridLine As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property grid_out As String = "Да"
        Public Property OutOtm As String = "Вывод отметки с линией"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property OnLineToBlackZem As String = "Нет"
        Public Property ShowPerepad As String = "Нет"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Draw_Connect_PIKET As String = "В профиле"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Kanal_Hatch As String = "Да"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Out_PrPeres_CAD_SYSTEM As String = "Нет"
        Public Property OformlDataOnlyCol As String = "Нет"
        Public Property Oforml_Comment_Dist As Double = 0
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Oforml_ControlMode As String = "по конструкции"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Oforml_Dia_Acad As String = "Нет"
        Public Property Oforml_Draw_PointsName As String = "Нет"
        Public Property Oforml_GNB_STEP As Double = 10
        Public Property Oforml_OUT_PEREPAD As String = "Нет"
        Public Property Oforml_Out_Glubina_mode As String = "От существующей земли"
        Public Property Oforml_Out_Len As String = "По оси"
        Public Property Oforml_Out_pik_mode As String = "Надстрочный"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Oforml_RND As String = "до 0.1 м."
        Public Property Oforml_STYLE_PERES As String = "По ГОСТ 21.704-2011"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Oforml_SecDarwMode As String = "под углом 90 гр."
        Public Property Oforml__FormatAngel As String = "Целое число в градусах"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property Oforml_piket_index As String = "как показатель степени выражения ПК"
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ShowCmd As String = "Нет"
        Public Property ShowPan As String = "Да"
        ''' <summary>Position of the main window, "left:top:width:height".</summary>
        Public Property WinPos As String = "50:50:600:400"
        ''' <summary>
        ''' XmlSerializer cannot store a Color's value, so both colors are ignored here and saved
        ''' through the ARGB integers below.
        ''' </summary>
        <XmlIgnore()>
        Public Property foneBackColor As Color = Color.White
        <XmlIgnore()>
        Public Property foneBackColorList As Color = Color.White
        ''' <summary>
        ''' Hidden integer twin of foneBackColor that carries it through the XML; reading the file
        ''' sets it, which rebuilds the Color. White is stored as -1, its ARGB value FFFFFFFF read
        ''' as a signed integer.
        ''' </summary>
        <Browsable(False)>
        Public Property foneBackColorArgb As Integer
            Get
                Return foneBackColor.ToArgb
            End Get
            Set(value As Integer)
                foneBackColor = Color.FromArgb(value)
            End Set
        End Property
        ''' <summary>
        ''' Same round trip for the list background color.
        ''' </summary>
        <Browsable(False)>
        Public Property foneBackColorListArgb As Integer
            Get
                Return foneBackColorList.ToArgb
            End Get
            Set(value As Integer)
                foneBackColorList = Color.FromArgb(value)
            End Set
        End Property
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property CodePage As String = "1251"
        <XmlIgnore(), Browsable(False)>
        Public ReadOnly Property getCodePage As Integer
            Get
                Dim cp As Integer
                If Integer.TryParse(CodePage, cp) Then Return cp
                ' A value that is not a whole number, such as empty text, falls back to 1251; a
                ' parsed number is returned without checking that such a code page exists.
                Return 1251
            End Get
        End Property
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property ForTets As String = "Нет"
        Public Property psmTest As Integer = 0
        <TypeConverter(GetType(DynamicPropertyList))>
        Public Property isProfilCalc As String = "Да"
        ''' <summary>True when the profile is recalculated before it is checked.</summary>
        Public Function isCalcPROF() As Boolean
            ' Only the exact text Да gives True; Нет, empty text or any other value gives False.
            Return isProfilCalc = "Да"
        End Function
#End Region

        ''' <summary>
        ''' Writes every saved property to the file. On any failure the error is shown in a message
        ''' box and not passed on, so the caller cannot tell from the call whether the write worked.
        ''' </summary>
        Public Sub Save()
            Try
                ' With no path set yet, the default under the work folder is used and kept for
                ' later saves; the SETTINGS folder has to exist, or the write fails into the
                ' message box.
                If FileSttName = "" Then _FileSttName = psm_function_system.sys_GetAppPathWork(True) & "\SETTINGS\psm_stt.xml"
                ' The text is encoded with code page 1251 regardless of the CodePage setting, and
                ' any existing file is replaced.
                File.WriteAllText(FileSttName, _ToxmlString(), Encoding.GetEncoding(1251))
            Catch ex As Exception
                psm_function_system.psm_Msg_Box("Ошибка записи данных в файл " & FileSttName & "." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub

        ''' <summary>
        ''' Builds the whole XML in memory first, so a serialization error is thrown before Save
        ''' opens the file and the old file stays as it was.
        ''' </summary>
        Protected Function _ToxmlString() As String
            Dim xs As New XmlSerializer(GetType(Settings))
            Dim sb As New StringBuilder
            Dim xstr As New StringWriter(sb, CultureInfo.InvariantCulture)
            xs.Serialize(xstr, Me)
            Return sb.ToString
        End Function

        ''' <summary>Reads settings written by Save; throws when the text is no settings XML.</summary>
        Public Shared Function FromXmlString(ByVal xmlStr As String) As Settings
            ' Members absent from the text keep their initializer defaults, so a file written
            ' before a setting existed still loads. XmlIgnore members such as the file path come
            ' back empty.
            Dim xs As New XmlSerializer(GetType(Settings))
            ' Malformed or foreign XML makes Deserialize throw InvalidOperationException, which
            ' reaches the caller.
            Return CType(xs.Deserialize(New StringReader(xmlStr)), Settings)
        End Function
    End Class
End Namespace
