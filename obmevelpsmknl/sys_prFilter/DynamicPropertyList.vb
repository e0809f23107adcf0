' Supplies the fixed choice lists for drop-down properties shown in a PropertyGrid. The two
' Supported/Exclusive overrides turn on a closed drop-down for every property that uses this
' converter. GetStandardValues reads the upper-cased name of the property being edited and fills
' one List(Of String) for it. The list comes from a literal array wrapped in sValues, from a
' loader routine that fills the list in place, or from a list held on the edited object itself.
' For the DIA property a first pass reads the material from the selected object, and the diameter
' lookup later uses it; the well-type case depends on the active route through LOAD_TYPES_COLS.
Imports obmevel.psm_knl.Sec_Clsses
Imports System.Xml.XPath
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User.functions
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Windows.Forms.PropertyGrid
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.psm_Kernel

Namespace sys_prFilter
    Public Class DynamicPropertyList
        Inherits StringConverter
        'Проверяем, поддерживает ли класс стандартные значения для настраиваемого выпадающего списка
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' Returning True makes the grid show a drop-down button for the property instead of a
            ' plain text box.
            Return True
        End Function
        ''' <summary>
        ''' Returning True marks the list as the only allowed set of values, so the grid offers a
        ''' pick-list rather than accepting free text.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Builds the list of well types (the TypeCol of each catalog entry) for the communication
        ''' type of the active route. It returns an empty list when there is no active route or when
        ''' its TypeComm matches none of the texts below.
        ''' </summary>
        Private Function LOAD_TYPES_COLS() As List(Of String)
            Dim idx As Integer
            Dim idx1, idx2, idx3 As Integer
            Dim t As String = ""
            ' Without an active route t stays "", no branch matches, and the drop-down comes out
            ' empty.
            If Not ActiveTrassa Is Nothing Then
                t = ActiveTrassa.TypeComm
            End If

            Dim temp As New List(Of String)
            ' Each branch compares the exact Russian text of TypeCol's owning route type, so a
            ' value spelled differently falls through to the empty list.
            If t = "Телефонная канализация" Then
                ' Telephone and cable ducts each have their own dedicated catalog object; the
                ' other types index into cat_cols.
                With db_Colodec_catalogTEL
                    For idx = 0 To .Colods.Count - 1
                        temp.Add(.Colods.Item(idx).TypeCol)
                    Next
                End With
            ElseIf t = "Кабельная канализация" Then
                With db_Colodec_catalogKKN
                    For idx1 = 0 To .Colods.Count - 1
                        temp.Add(.Colods.Item(idx1).TypeCol)
                    Next
                End With
            ElseIf t = "Водопровод" Then
                ' Water supply reads cat_cols entry 0, storm sewer and drainage read entry 1, and
                ' both domestic and pressure sewers read entry 2, so cat_cols must hold at least
                ' three entries for these branches.
                For idx2 = 0 To cat_cols.Item(0).Colods.Count - 1 Step 1
                    temp.Add(cat_cols.Item(0).Colods.Item(idx2).TypeCol)
                Next
            ElseIf t = "Дождевая канализация" Or t = "Дренаж" Then
                For idx3 = 0 To cat_cols.Item(1).Colods.Count - 1 Step 1
                    temp.Add(cat_cols.Item(1).Colods.Item(idx3).TypeCol)
                Next
            ElseIf t = "Бытовая канализация" Then
                For idx4 As Integer = 0 To cat_cols.Item(2).Colods.Count - 1 Step 1
                    temp.Add(cat_cols.Item(2).Colods.Item(idx4).TypeCol)
                Next
            ElseIf t = "Напорная канализация" Then
                ' Pressure sewer reads the same cat_cols entry 2 as domestic sewer, so both route
                ' types offer an identical list.
                For idx5 As Integer = 0 To cat_cols.Item(2).Colods.Count - 1 Step 1
                    temp.Add(cat_cols.Item(2).Colods.Item(idx5).TypeCol)
                Next
            End If

            ' Entries keep catalog order and repeated TypeCol values are not merged.
            Return temp
        End Function
        'Загружаем выбор из выпадающего списка
        Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            ' Stays empty unless the property is DIA, where the first Select fills it with the
            ' material of the selected object.
            Dim TEMP_Mater As String = ""
            Dim temp As New List(Of String)
     
            Dim tArr As EditorCommunic()
            'Получаем имя объекта, который выбран в PropertyGrid 
            Select Case UCase(context.PropertyDescriptor.Name)

                Case "DIA"
                    ' When several objects are selected the grid passes an array as Instance, and
                    ' only the first element's material is used. For example, with three
                    ' EditorCommunic objects selected, the diameters come from tArr(0).Mater
                    ' alone.
                    If IsArray(context.Instance) Then
                        tArr = CType(context.Instance, EditorCommunic())
                        TEMP_Mater = tArr(0).Mater
                    Else
                        TEMP_Mater = CType(context.Instance, EditorCommunic).Mater
                    End If
            End Select

            ' Each Case label is upper-cased with ToUpper so it matches the UCase'd property name.
            ' For example, the property "Type_Otm" becomes "TYPE_OTM" and hits the first Case. A
            ' name that matches no Case leaves temp empty, giving an empty drop-down.
            Select Case UCase(context.PropertyDescriptor.Name)
                Case "Type_Otm".ToUpper
                    ' Cases using sValues replace temp with a new list built from a fixed array,
                    ' so the list order is the array order.
                    temp = New sValues({"верх", "ось", "лоток", "низ"}).List
                Case "Oforml_BLK_MODE".ToUpper
                    temp = New sValues({"Только в характерных точках", "Во всех местах изменения рельефа"}).List
                Case "Oforml_RND".ToUpper
                    temp = New sValues({"до 0.1 м.", "до 0.5 м.", "до 0.01 м."}).List
                Case "Oforml_SecDarwMode".ToUpper
                    temp = New sValues({"под углом 90 гр.", "под реальным углом"}).List
                Case "TrbTypeProkl".ToUpper
                    ' Loader calls receive temp and fill it in place rather than returning a new
                    ' list.
                    LOAD_TC_TYPE_PROKL(temp)
                Case "FIXATORPIKET".ToUpper
                    LOAD_LEFT_RIGHT(temp)
                Case "TYPECOMM".ToUpper
                    ' The same loader serves DEFTYPECOMM further down with True instead of False,
                    ' so the flag is what separates the two lists.
                    psm_u_data.[function].LOAD_TYPECOMM(temp, False)
                Case "MASX".ToUpper
                    LOAD_MASX(temp)
                Case "MASY".ToUpper
                    LOAD_MASY(temp)
                Case "INVERTMAKE".ToUpper
                    LOAD_INVERT(temp)
                Case "FILTER_NAME_PIKET".ToUpper
                    LOAD_FILTERS(temp)
                Case "KABELTYPE".ToUpper
                    LOAD_TYPE_KABEL(temp)
                Case "OUTSHAPKA".ToUpper
                    LOAD_LEFT_RIGHT(temp)
                Case "SHAPKANAME".ToUpper
                    LOAD_SHAP_NAME(temp, False)
                Case "OnLineToBlackZem".ToUpper
                    LOAD_YESNO(temp)
                Case "eStatus".ToUpper
                    temp = New sValues({"Проектируемый", "Существующий"}).List
                Case "ShowObj".ToUpper
                    LOAD_YESNO(temp)
                Case "euTypeCol".ToUpper
                    ' The well-type list depends on the communication type of the active route,
                    ' not on the edited object.
                    temp = LOAD_TYPES_COLS()
                Case "eFixedDno".ToUpper
                    LOAD_YESNO(temp)
                Case "modeLoadTrgActiveTrs".ToUpper
                    LOAD_YESNO(temp)
                Case "GroupeSecName".ToUpper
                    LOAD_GROUPE_NAME(temp)
                Case "TOSN".ToUpper
                    LOAD_TYPE_OSN(temp)
                Case "LIBSEC".ToUpper
                    LOAD_TYPE_SEC(temp)
                Case "GIDROYESNO".ToUpper
                    LOAD_YESNO(temp)
                Case "MODESELMTEXT".ToUpper
                    LOAD_YESNO(temp)
                Case "CANLOADMAKETRG".ToUpper
                    LOAD_YESNO(temp)
                Case "CANLOADMAKETRGP".ToUpper
                    LOAD_YESNO(temp)
                Case "SECTYPE".ToUpper
                    ' This case and others that cast context.Instance assume a single selected
                    ' object of the named type, because the list is read from that object.
                    temp = CType(context.Instance, psm_Universal_Sec).SecTypes.List
                Case "UTCOUNT".ToUpper
                    LOAD_U_TCOUNT(temp, CType(context.Instance, psm_Universal_Sec))
                Case "CATALOG".ToUpper
                    LOAD_MATERIAL(temp, True)
                Case "EDIT_DIAMETR".ToUpper
                    ' EDIT_DIAMETR takes its catalog name from the edited SecTruba, while DIA
                    ' below uses the material found in the first Select.
                    LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(temp, CType(context.Instance, SecTruba).CATALOG, False)
                Case "DIA".ToUpper
                    ' TEMP_Mater was set in the first Select, so the diameter list follows the
                    ' material of the first selected object.
                    LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME(temp, TEMP_Mater, False)
                Case "ZalMode".ToUpper
                    temp = New sValues({"от существующей земли", "от планируемой земли"}).List
                Case "grid_out".ToUpper
                    LOAD_YESNO(temp)
                Case "IS_UPD_SETI".ToUpper
                    LOAD_YESNO(temp)
                Case "KranMode".ToUpper
                    LOAD_POSMODE(temp)
                Case "Oforml_ControlMode".ToUpper
                    temp = New sValues({"по конструкции", "по трубе"}).List
                Case "SECSTATUS".ToUpper
                    ' SECSTATUS and SHPER both take lists stored on the edited SecKanal rather
                    ' than building them here.
                    temp = CType(context.Instance, SecKanal)._SecStats.List
                Case "SHPER".ToUpper
                    temp = CType(context.Instance, SecKanal).pPers.List
                Case "OTYPE".ToUpper
                    ' getTypesOtm receives the edited Otmetka, so the mark types can differ from
                    ' object to object.
                    temp = getTypesOtm(CType(context.Instance, Otmetka))
                Case "MATER".ToUpper
                    LOAD_MATERIAL(temp, False)
                Case "MODELOADPIK".ToUpper
                    temp = New sValues({"файл AutoCAD", "внешний источник (файлы: *.opsm)"}).List
                Case "MODELOADTRG".ToUpper
                    temp = New sValues({"файл AutoCAD", "внешний источник (файлы: *.tpsm)"}).List
                Case "MODELOADPIK_RED".ToUpper
                    temp = New sValues({"файл AutoCAD", "внешний источник (файлы: *.vpsm)"}).List
                Case "MODELOADTRG_RED".ToUpper
                    temp = New sValues({"файл AutoCAD", "внешний источник (файлы: *.rpsm)"}).List
                Case "MODELOADEXCOMM".ToUpper
                    temp = New sValues({"файл AutoCAD", "внешний источник (файлы: *.cpsm)"}).List
                Case "AUTOCALCPIKET".ToUpper
                    LOAD_YESNO(temp)
                Case "FIXINSIZE".ToUpper
                    temp = New sValues({"не привязывать", "привязать по ширине и высоте", "привязать по ширине", "привязать по высоте"}).List
                Case "HSTATUS".ToUpper
                    temp = New sValues({"жилое", "нежилое"}).List
                Case "TYPEPOSIZO".ToUpper
                    temp = New sValues({"Снизу", "Сверху"}).List
                Case "SHOWCMD".ToUpper
                    LOAD_YESNO(temp)
                Case "MAINNUMBERTRUB".ToUpper
                    temp = CType(context.Instance, psm_Universal_Sec).GetVisibleList
                Case "ASMAIN".ToUpper
                    LOAD_YESNO(temp)
                Case "PR_SEC_LOCAL_LIST".ToUpper
                    ' The Boolean chooses between the two section lists. False serves
                    ' PR_SEC_LOCAL_LIST and True serves PR_SEC_ALL_LIST.
                    temp = ObjAcCmd.COMM_GET_SEC_LIST(False)
                Case "PR_SEC_ALL_LIST".ToUpper
                    temp = ObjAcCmd.COMM_GET_SEC_LIST(True)
                Case "MODESETNAME".ToUpper
                    temp = New sValues({"Задано пользователем и помещается в слой",
                                        "Задано именем слоя оси сети",
                                        "Задано пользователем (не зависит от имени слоя оси сети)"}).List
                Case "QUALTYVIS".ToUpper
                    temp = New sValues({"низкое", "высокое"}).List
                Case "SHOWKOMMENT".ToUpper
                    LOAD_YESNO(temp)
                Case "AUTOUPDATE".ToUpper
                    temp = New sValues({"Обновлять автоматически (при каждом изменении сети)",
                                        "Обновлять по команде с панели", "Не обновлять"}).List
                Case "Server_Lock".ToUpper
                    LOAD_YESNO(temp)
                Case "SIMETRIC".ToUpper
                    LOAD_YESNO(temp)
                Case "DEFTYPECOMM".ToUpper
                    psm_u_data.[function].LOAD_TYPECOMM(temp, True)
                Case "DEMUKLON".ToUpper
                    LOAD_EU(temp)
                Case "OUTOTM".ToUpper
                    LOAD_OUT_OTM(temp)
                Case "OUTPEROTM".ToUpper
                    LOAD_YESNO(temp)
                Case "SHOWMAKETSEC".ToUpper
                    LOAD_YESNO(temp)
                Case "TXTDUPDEL".ToUpper
                    LOAD_YESNO(temp)
                Case "Kanal_Hatch".ToUpper
                    LOAD_YESNO(temp)
                Case "Piket_peres_Show".ToUpper
                    LOAD_YESNO(temp)
                Case "NamaGroupe".ToUpper
                    ObjAcCmd.COMM_LOAD_GR_PROFILES(temp)
                Case "OutPerPiket".ToUpper
                    LOAD_YESNO(temp)
                Case "OutPerPiket_txt".ToUpper
                    LOAD_YESNO(temp)
                Case "Oforml_DiaMaket".ToUpper
                    LOAD_YESNO(temp)
                Case "Oforml_Dia_Acad".ToUpper
                    LOAD_YESNO(temp)
                Case "LoadAutoPeres".ToUpper
                    LOAD_YESNO(temp)
                Case "opMode".ToUpper
                    temp = New sValues({"Вручную, от заданной точки",
                                        "По всей сети", "Только в местах поворотов сети"}).List
                Case "ForTets".ToUpper
                    LOAD_YESNO(temp)
                Case "isProfilCalc".ToUpper
                    LOAD_YESNO(temp)
                Case "isCalcProjectPeres".ToUpper
                    LOAD_YESNO(temp)
                Case "Oforml_Vert_Line_red_Zem".ToUpper
                    LOAD_YESNO(temp)
                Case "Def_ShapkaName".ToUpper
                    ' Def_ShapkaName uses the same header-name loader as SHAPKANAME with the flag
                    ' set to True instead of False.
                    LOAD_SHAP_NAME(temp, True)
                Case "Find_Hval".ToUpper
                    LOAD_YESNO(temp)
                Case "Ppu_Elem_Name".ToUpper
                    ' The element names come from GlobalDB_, and the result replaces temp instead
                    ' of being filled in place.
                    temp = Load_PPU_ELE_Names_Catalog_From_psmDB(GlobalDB_, 2)
                Case "Hk_FBS".ToUpper
                    ' The block heights are offered as text, since standard values here are
                    ' strings.
                    temp = New sValues({"300", "600", "900", "1200"}).List
                Case "Otv_Vis".ToUpper
                    LOAD_YESNO(temp)
                Case "D_otv_list".ToUpper
                    ' Both tee cases read the edited Troinik_otvetvlenie. The branch diameters
                    ' depend only on it, while the main-pipe diameters also use the fixed catalog
                    ' name passed in.
                    LOAD_PPU_OTV_DIAMETRS(temp, CType(context.Instance, Troinik_otvetvlenie))
                Case "Dmain_troinik".ToUpper
                    LOAD_LIST_TRUB_DIAMETRS_BYCATOLOGNAME_OTV(temp, "Ст.тр.ППУ", CType(context.Instance, Troinik_otvetvlenie))
                Case "PositionLog".ToUpper
                    temp = New sValues({"Отвод вниз", "Отвод вверх", "Отвод параллельно влево", "Отвод параллельно вправо"}).List
                Case "format_uklon".ToUpper
                    LOAD_FORMAT_UKLON(temp)
                Case "format_posV".ToUpper
                    LOAD_FORMAT_POS_V(temp)
                Case "format_otmetka".ToUpper
                    LOAD_FORMAT_OTMETKA(temp)
                Case "POS_Tabl_Out".ToUpper
                    LOAD_YESNO(temp)
                Case "peresLock".ToUpper
                    LOAD_YESNO(temp)
                Case "Zaglushka".ToUpper
                    temp = New sValues({"Нет", "В начале трассы", "В конце трассы", "В начале и в конце трассы"}).List
                Case "type_Connect".ToUpper
                    temp = New sValues({"Как вентель", "Как патрубок"}).List

                Case "Draw_Connect_PIKET".ToUpper
                    ' The doubled quotes produce literal quote characters around the column name
                    ' in the displayed text.
                    temp = New sValues({"В профиле и в графе ""развернутый план""", "В профиле", "В графе ""развернутый план"""}).List
                Case "Out_PrPeres_CAD_SYSTEM".ToUpper
                    LOAD_YESNO(temp)
                Case "eFreeze".ToUpper
                    temp = New sValues({"Привязать канал к трубе", "Канал не зависит от трубы", _
                                             "Заморозить канал"}).List
                Case "PikOutMode".ToUpper
                    temp = New sValues({"Пикеты", "Номера точек и колодцев"}).List
                Case "SelectUserTrassa".ToUpper
                    LOAD_LIST_SUB_TRASSES(temp)
                Case "MID_OUT".ToUpper
                    LOAD_YESNO(temp)
                Case "futMater".ToUpper
                    temp = New sValues({"Ст.", "ПНД", "Ж/б"}).List
                Case "gnbObrez".ToUpper
                    LOAD_YESNO(temp)

                Case "Source_Data_solution".ToUpper
                    temp = New sValues({"Локальный сервер решений", "Облачный сревер решений"}).List
                Case "Edit_DobavkaLEN".ToUpper
                    ' The connection-length options are loaded into temp in place, like the other
                    ' loader calls.
                    COMM_GET_CONNECT_LEN_LIST(temp)
                Case "Oforml_piket_index".ToUpper
                    temp = New sValues({"как показатель степени выражения ПК", "перед выражением ПК"}).List
                Case "Oforml_OUT_PIKET_COLODEC".ToUpper
                    LOAD_YESNO(temp)
                Case "AutoGNB".ToUpper
                    LOAD_YESNO(temp)
                Case "masOutShow".ToUpper
                    LOAD_MAS_SEC(temp)
                Case "Oforml_OUT_ZAL_TYPE".ToUpper
                    temp = New sValues({"По низу трубы", "По низу траншеи"}).List
                Case "Oforml_OUT_UGOL".ToUpper
                    LOAD_YESNO(temp)
                Case "Auto_podborka_golrovina".ToUpper
                    LOAD_YESNO(temp)
                Case "SubTypeObj".ToUpper
                    LOAD_SUB_TYPE_OBJ(temp)
                Case "CodePage".ToUpper
                    ' CodePage is the last recognised name, and any property after it in the grid
                    ' gets no list from this converter.
                    LOAD_CODE_PAGE(temp)
            End Select

            'Возвращаем список
            Return New StandardValuesCollection(temp)
        End Function

    End Class
End Namespace
