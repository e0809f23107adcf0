''' <summary>
''' Collects the program's shared constants in one module. These include Russian captions and option
''' texts, drawing layer names, extended-data and dictionary names, catalog and tree keys, number
''' formats, colour numbers, enums and integer command codes for modal panels. Nothing here
''' executes; it only supplies values. Many texts are prefixes or exact copies of others, so
''' StartsWith and equality tests against them behave differently. Const values are compiled into
''' every caller, so an edit takes effect only after rebuilding the code that uses it. The one
''' mutable member is the public SH_KEY array of 53 header keys (indices 0 to 52); any code can
''' reassign its elements at run time.
''' </summary>
Public Module psm_constants
    ''' <summary>
    ''' Members have no explicit values, so VB numbers them from 0 in declaration order:
    ''' Проектируемая is 0 and Существующая is 8. Converting a status to or from Integer depends on
    ''' this order, and inserting a member shifts every later value.
    ''' </summary>
    Enum CStatus
        Проектируемая
        Действующая
        Бездействующая
        Демонтируемая
        Строящаяся
        Выполнена
        Текущая
        Строится
        Существующая
        ''' <summary>
        ''' The two Latin-named members follow the nine Cyrillic ones, which gives destroyed = 9 and
        ''' sEXIST_D = 10.
        ''' </summary>
        destroyed
        sEXIST_D
    End Enum

    'секции ветки Сервер проектов
    Public Const H_RASTV As Integer = 20 'отступ между блоками в панели настроек

    ''' <summary>
    ''' TOP_ZDANIE holds the same text as OBJ_ZDANIE, and TOP_KOTLOV the same as TK_KOTLOV and
    ''' OBJ_KOTLOVAN. A string comparison cannot tell which of these constants produced a value.
    ''' </summary>
    Public Const TOP_ZDANIE As String = "Здание"
    Public Const TOP_KOTLOV As String = "Котлован"
    Public Const TOP_SH_GAZ As String = "ШРП"
    Public Const G_KOL_K7 As String = "К-7"
    Public Const G_KOL_K8 As String = "К-8"


    Public Const stdMater_VCHSHG As String = "Чугун серый"
    'секция описание материала оборудования ИКП
    Public Const Prefix_IKP As String = "_ИКП_"


    ''' <summary>
    ''' Both texts start with "По низу " and differ only in the last word, so they must be compared
    ''' whole; a prefix test on that start accepts both.
    ''' </summary>
    Public Const ZAL_TYPE_TRB As String = "По низу трубы"
    Public Const ZAL_TYPE_TRN As String = "По низу траншеи"

    Public Const LOAD_SOLUTION_SERVER_LOCAL As String = "Локальный сервер решений"
    Public Const LOAD_SOLUTION_SERVER_CLOUD As String = "Облачный сревер решений"

    ''' <summary>
    ''' NAME_OTM_EXIST has the same text as NAME_GROUPE_PIKETS further down, so the two compare
    ''' equal.
    ''' </summary>
    Public Const NAME_OTM_EXIST As String = "Существующие отметки"
    Public Const NAME_TRG_EXIST As String = "Существующие треугольники"
    Public Const NAME_TRG_PLANR As String = "Планируемые треугольники"

    Public Const NAME_NET_EXIST As String = "Существующие сети"


    ''' <summary>
    ''' CD_VPOS "Объемы" is the start of CAT_POS_V "Объемы сущ. земли", so StartsWith(CD_VPOS) is
    ''' also true for CAT_POS_V; only equality separates them.
    ''' </summary>
    Public Const CD_VPOS As String = "Объемы"
    Public Const CAT_POS_V As String = "Объемы сущ. земли"

    ''' <summary>
    ''' CD_RAZMER holds the same text as CD_DIMEN below, so the two captions are indistinguishable
    ''' as strings.
    ''' </summary>
    Public Const CD_KONSTR As String = "Конструкция крепления"
    Public Const CD_RAZMER As String = "Размеры"

    '*****************************************************
    Public Const TK_DEREVO As String = "Деревянное"
    Public Const TK_STRUBY As String = "Стальные трубы"
    Public Const TK_RAMNOE As String = "Рамное"
    Public Const TK_KOTLOV As String = "Котлован"
    '*****************************************************
    '***  величина припуска для котлована в процентах от глубины 
    Public Const T_PRIBAVKA As Double = 0.15 '%% 
    ''' <summary>
    ''' Shares the value 0.15 with T_PRIBAVKA above. The notes speak of percent, but the stored
    ''' number acts as a fraction when multiplied: a depth of 2.0 times 0.15 gives 0.3, which is 15
    ''' percent of the depth.
    ''' </summary>
    Public Const T_OBREZKA As Double = 0.15 '%%


    ''' <summary>
    ''' These four layer names share the "_PSM_POS_" start with SL_POS_POKR further down, so a
    ''' prefix test on "_PSM_POS_" selects all five layers at once.
    ''' </summary>
    Public Const _SLOY_DOSKA As String = "_PSM_POS_DOSKA_50"
    Public Const _SLOY_TRUBA As String = "_PSM_POS_TRUBA"
    Public Const _SLOY_POJAS As String = "_PSM_POS_POJAS"
    Public Const _SLOY_DTAVR As String = "_PSM_POS_DVUTAVR"


    Public Const OFORM_PIKET_POKAZATEL As String = "как показатель степени выражения ПК"
    Public Const OFORM_PIKET_MNOZHETEL As String = "перед выражением ПК"

    ''' <summary>
    ''' "(не выбрана)" differs from NO_SET "(не выбрано)" only in the last letter, so a value equal
    ''' to one never equals the other; compare against the one the list actually fills in.
    ''' </summary>
    Public Const _NOT_SLELCT As String = "(не выбрана)"

    Public Const _BIM_COLODEC_PLAN_BLOCKNAME As String = "_PSM_COLODEC_PROJECT"

    Public Const FOLDERTYPE_USER_NAME As String = "По имени пользователя"
    Public Const FOLDERTYPE_COMP_NAME As String = "По имени компьютера"

    Public Const PRODUCT_NAME As String = "ПС Профиль"
    Public Const DEMO_MESSAGE As String = "В демо-версии нет функции вывода профиля в dwg-файл."

#Region "Константы имён слоёв 3D модели"

    ''' <summary>
    ''' Every name in this region starts with "_PSM_3D_MODEL_", so that prefix separates the 3D
    ''' model layers from the program's other "_PSM_" layers.
    ''' </summary>
    Public Const _3D_SLOY_AXIS As String = "_PSM_3D_MODEL_AXIS"
    Public Const _3D_SLOY_TEMP As String = "_PSM_3D_MODEL_TEMP"

    ''' <summary>
    ''' "_PSM_3D_MODEL_KANAL" is the start of _3D_SLOY_KANAL_POV, so StartsWith(_3D_SLOY_KANAL) also
    ''' matches that layer; only equality picks this one alone.
    ''' </summary>
    Public Const _3D_SLOY_KANAL_POV As String = "_PSM_3D_MODEL_KANAL_POVOROT"
    Public Const _3D_SLOY_KANAL As String = "_PSM_3D_MODEL_KANAL"

    ''' <summary>
    ''' _3D_SLOY_COLOD is a prefix of the COVER, DNO and GORLO layer names, so a StartsWith test
    ''' with it collects all four.
    ''' </summary>
    Public Const _3D_SLOY_COLOD As String = "_PSM_3D_MODEL_COLOD"
    Public Const _3D_SLOY_COLOD_COVER As String = "_PSM_3D_MODEL_COLOD_COVER"
    Public Const _3D_SLOY_COLOD_DNO As String = "_PSM_3D_MODEL_COLOD_DNO"
    Public Const _3D_SLOY_COLOD_GORLO As String = "_PSM_3D_MODEL_COLOD_GORLOVINA"

    Public Const _3D_SLOY_PLITA_PER As String = "_PSM_3D_MODEL_PLITA_PER"
    Public Const _3D_SLOY_PLITA_COL As String = "_PSM_3D_MODEL_PLITA_COLODEC"

    Public Const _3D_SLOY_FBS As String = "_PSM_3D_MODEL_BLOCK_FBS"

    Public Const _3D_SLOY_KAMERA As String = "_PSM_3D_MODEL_KAMERА"

    ''' <summary>
    ''' The four cable layers share "_PSM_3D_MODEL_KABEL_", so that text selects them as a group.
    ''' </summary>
    Public Const _3D_SLOY_KABEL_SILAV As String = "_PSM_3D_MODEL_KABEL_SILA"
    Public Const _3D_SLOY_KABEL_SSVZI As String = "_PSM_3D_MODEL_KABEL_SS"
    Public Const _3D_SLOY_KABEL_TPIZO As String = "_PSM_3D_MODEL_KABEL_TEPLO_IZOL"
    Public Const _3D_SLOY_KABEL_LOTOK As String = "_PSM_3D_MODEL_KABEL_LOTOK"

    ''' <summary>
    ''' "_PSM_3D_MODEL_TRUBA" is the start of every TRUBA layer from KRAN to OTVOD.
    ''' StartsWith(_3D_SLOY_TRUBA_ANY) therefore matches all nine pipe layers, while equality
    ''' matches only this one.
    ''' </summary>
    Public Const _3D_SLOY_TRUBA_ANY As String = "_PSM_3D_MODEL_TRUBA"
    Public Const _3D_SLOY_TRUBA_KRAN As String = "_PSM_3D_MODEL_TRUBA_KRAN"
    Public Const _3D_SLOY_TRUBA_FUTLR As String = "_PSM_3D_MODEL_TRUBA_FUTLAR"
    Public Const _3D_SLOY_TRUBA_CNT As String = "_PSM_3D_MODEL_TRUBA_COLNTROL"
    Public Const _3D_SLOY_TRUBA_PEREHOD As String = "_PSM_3D_MODEL_TRUBA_PEREHOD"
    Public Const _3D_SLOY_TRUBA_ZAGLUJZKA As String = "_PSM_3D_MODEL_TRUBA_ZAGLUZHKA"
    Public Const _3D_SLOY_TRUBA_NER_SOED As String = "_PSM_3D_MODEL_TRUBA_NER_SOED"
    Public Const _3D_SLOY_TRUBA_TROYNIK As String = "_PSM_3D_MODEL_TRUBA_TROYNIK"
    Public Const _3D_SLOY_TRUBA_OTVOD As String = "_PSM_3D_MODEL_TRUBA_OTVOD"

    Public Const _3D_SLOY_SHTOK As String = "_PSM_3D_MODEL_SHTOK"

    Public Const _3D_SLOY_LESN As String = "_PSM_3D_MODEL_LESN"

    ''' <summary>
    ''' The three support layers share "_PSM_3D_MODEL_OPORA_" and can be selected together by that
    ''' prefix.
    ''' </summary>
    Public Const _3D_SLOY_OP_SKOLZ As String = "_PSM_3D_MODEL_OPORA_SK"
    Public Const _3D_SLOY_OP_NEPODV As String = "_PSM_3D_MODEL_OPORA_NEPODV"
    Public Const _3D_SLOY_OP_VYSOK As String = "_PSM_3D_MODEL_OPORA_VYSOKАYA"

    Public Const _3D_SLOY_KOLLEKTOR As String = "_PSM_3D_MODEL_KOLLEKTOR"
    Public Const _3D_SLOY_METRO As String = "_PSM_3D_MODEL_METRO"
    Public Const _3D_SLOY_OBOYMA As String = "_PSM_3D_MODEL_OBOYMA"
    Public Const _3D_SLOY_SHIT As String = "_PSM_3D_MODEL_SHIT"
    Public Const _3D_SLOY_MTONNEL As String = "_PSM_3D_MODEL_MICRO_TONNEL"
#End Region


    Public Const ANGEL_DOPUSK_1 As Integer = 1 'допусим отклонение при расчёте трассы Превысив этот угол трасса будет разрезаться
    ''' <summary>
    ''' Both limits are Integer, so fractional limits such as 1.5 cannot be set without changing the
    ''' type. By their notes they mark two ranges: with 1 and 4, a deviation of 3 is past the
    ''' cutting limit yet still within the stitching limit.
    ''' </summary>
    Public Const ANGEL_DOPUSK2 As Integer = 4 'угол до которого будет проходить сшивка

    ''' <summary>
    ''' MATER_STD_STEEL_MINI "Ст." is also the start of DB_CAT_SUB_PPU_TRB "Ст.тр.ППУ", so
    ''' StartsWith("Ст.") accepts both, while "Сталь" matches neither.
    ''' </summary>
    Public Const MATER_STD_STEEL As String = "Сталь"
    Public Const MATER_STD_STEEL_MINI As String = "Ст."
    Public Const MATER_STD_PND As String = "ПНД"
    Public Const MATER_STD_JBI As String = "Ж/б"

    ''' <summary>
    ''' A single comma. Splitting "a,b,,c" on it gives four parts, the third one empty, so
    ''' consecutive delimiters produce empty fields.
    ''' </summary>
    Public Const DelimDF As String = ","
    ''' <summary>
    ''' Unlike most layer names here it has no "_PSM_" start, so filters on that prefix skip this
    ''' layer.
    ''' </summary>
    Public Const STANDRD_SLOY_PR_SETI_TC As String = "_ТС_ОСЬ"


    'секция названий слоёв
    Public Const SL_PROF_TRASSA_PESOK As String = "_PSM_TRASSA_LINE_PEROK"
    ''' <summary>
    ''' "_PSM_PIKET_LOCAL" and PSM_PIKET_SLOY_BORD "_PSM_PIKET_BORD" share "_PSM_PIKET_", so that
    ''' prefix matches both layers.
    ''' </summary>
    Public Const SL_PIK_LOCAL As String = "_PSM_PIKET_LOCAL"

    Public Const MSG_ADD_SEC_TOPROJECT As String = "Внести в проект"
    Public Const MSG_ADD_SEC_TO_TEMPL As String = "Внести в шаблоны"

    Public Const XDIC_LOCAL_SECS As String = "PSM_LOCAL_SECS"


    'название параметров обработки строки определяющей что-то
    Public Const SKV_01 As String = "Скважина №1"
    Public Const SKV_02 As String = "Скважина №2"

    'секция настроек форматной рамки
    Public Const MODE_OUT_NUMBER As String = "Номера точек и колодцев"
    Public Const MODE_OUT_PIKET As String = "Пикеты"

    ''' <summary>
    ''' ASF1 to ASF3 hold "A1" to "A3" and GAZON holds "A4". They equal the member names of the
    ''' FORMATS enum, not its values: FORMATS.A1.ToString() returns "A1", but FORMATS.A1 is 3.
    ''' </summary>
    Public Const ASF1 As String = "A1"
    Public Const ASF2 As String = "A2"
    Public Const ASF3 As String = "A3"
    Public Const GAZON As String = "A4"


    Public Const SL_POS_POKR As String = "_PSM_POS_POKR"

    ''' <summary>
    ''' Begins and ends with a backslash, so it fits between a folder path without a trailing
    ''' separator and a file name. base &amp; FOLDER_RES &amp; IMGNUM_SEC gives
    ''' base\RESOURCES\sec.bmp, while a base that already ends in "\" yields a doubled separator.
    ''' </summary>
    Public Const FOLDER_RES As String = "\RESOURCES\"

    ''' <summary>
    ''' A Const Boolean, so any branch that tests it is fixed when the code is compiled and cannot
    ''' be switched at run time.
    ''' </summary>
    Public Const PesokOut As Boolean = False
    Public Const PODSYPKA_DEFAUTL As Integer = 100


    'секция константных имен слоев чертежа
    Public Const SL_PROF_TXT_TRASSA_NIZ_PESOK As String = "_PSM_TABL_TXT_TRASSA_NIZ_PESOK"
    ''' <summary>
    ''' Both sand text layers start with "_PSM_TABL_TXT_TRASSA_", which is SL_PROF_TXT_TRASSA_ANY
    ''' plus an underscore, so a StartsWith test with that constant picks them up too.
    ''' </summary>
    Public Const SL_PROF_TXT_TRASSA_ZAL_PESOK As String = "_PSM_TABL_TXT_TRASSA_ZAL_PESOK"


    '----------------------------------- 
    'Option drawing connect

    Public Const PSM_CONNECT_DRAW_ONLY_RAZPLAN As String = "В графе " & Chr(34) & "развернутый план" & Chr(34)
    Public Const PSM_CONNECT_DRAW_ONLY_PROFIL As String = "В профиле"
    ''' <summary>
    ''' Chr(34) inserts a double quote, so this option and PSM_CONNECT_DRAW_ONLY_RAZPLAN both end
    ''' with the quoted phrase "развернутый план". Editing the phrase in one leaves the two options
    ''' worded differently.
    ''' </summary>
    Public Const PSM_CONNECT_DRAW_RAZPLAN_PROFIL As String = "В профиле и в графе " & Chr(34) & "развернутый план" & Chr(34)

    Public Const PSM_CONNECT_TYPE_VENT As String = "Как вентель"
    Public Const PSM_CONNECT_TYPE_PATR As String = "Как патрубок"


    ''' <summary>
    ''' ZAGL_12 is a separate text, not a combination of ZAGL_1 and ZAGL_2, so the three options are
    ''' distinct strings and each compares only to itself.
    ''' </summary>
    Public Const ZAGL_1 As String = "В начале трассы"
    Public Const ZAGL_2 As String = "В конце трассы"
    Public Const ZAGL_12 As String = "В начале и в конце трассы"

    Public Const DC_LEN_LOCAL As String = "Суммы длин по типам сетей"

    'секция имён цветов
    Public Const C_Bruschatka = 253
    ''' <summary>
    ''' These colour constants have no As clause, so each takes the Integer type of its literal.
    ''' C_Gazon is a number and is unrelated to the sheet-size string GAZON.
    ''' </summary>
    Public Const C_Asfalt = 252
    Public Const C_Bord = 254
    Public Const C_Gazon = 3
    Public Const C_Voda = 4
    Public Const C_Listia = 92
    Public Const C_Siniy = 5


    ''' <summary>
    ''' The text ends with a space, so appending a number gives "автор без имени 1"; trimming the
    ''' value would change what it compares equal to.
    ''' </summary>
    Public Const NOT_DATA_FIO As String = "автор без имени "
    Public Const ADD_NEW_VAL_MATER As String = "(Добавить новый...)"
    Public Const AttrName1 As String = "H1"
    Public Const AttrName2 As String = "H2"
    Public Const SOU_2 As String = "2 источника"

    Public Const DB_CAT_SUB_PPU_NAME_TrOtv_90_45 As String = "Тройниковые ответвления (90-45)"
    Public Const DB_CAT_SUB_PPU_NAME_TrOtv_Parall As String = "Тройниковые ответвления параллельные"
    Public Const DB_CAT_SUB_PPU_NAME_Otvody_standart As String = "ОТВОДЫ"

    Public Const DB_CAT_SUB_PPU_TRB As String = "Ст.тр.ППУ"

    ''' <summary>
    ''' All five well category names begin with "Колодцы ", so a prefix test on that word gathers
    ''' them together.
    ''' </summary>
    Public Const DB_CAT_SUB_TELEPHONE_COLODEC As String = "Колодцы для сетей связи"
    Public Const DB_CAT_SUB_VOD_COLODEC As String = "Колодцы водопроводные"
    Public Const DB_CAT_SUB_KAN_COLODEC As String = "Колодцы канализационные"
    Public Const DB_CAT_SUB_VDS_COLODEC As String = "Колодцы водосточные"
    Public Const DB_CAT_SUB_BLK_KANAL_COLODEC As String = "Колодцы кабельной канализации"

    Public Const RUS_DOWN As String = "Отвод вниз"
    Public Const RUS_UP As String = "Отвод вверх"
    Public Const RUS_LEFT_PARAL As String = "Отвод параллельно влево"
    Public Const RUS_RIGHT_PARAL As String = "Отвод параллельно вправо"

    Public Const SL_PPU_TROINIK_OTV As String = "_PSM_PPU_TROINIK_OTVETVLENIE"
    Public Const NUM_CAT_PPU_ELE As Integer = 2
    Public Const NUM_CAT_TRB_IZO As Integer = 1
    Public Const NUM_CAT_SEC_NAME As Integer = 5

    ''' <summary>
    ''' "выноска" is the start of "выноска вода", so StartsWith(NAME_BLOCK_VINOSKA_TPS) also matches
    ''' the water block name; use equality to tell the two apart.
    ''' </summary>
    Public Const NAME_BLOCK_VINOSKA_TPS As String = "выноска"
    Public Const NAME_BLOCK_VINOSKA_VOD As String = "выноска вода"

    Public Const CM_GABARIT As String = "по конструкции"
    Public Const CM_TRUBA As String = "по трубе"

    ''' <summary>
    ''' DB_CAT_TRB "КАТАЛОГИ ТРУБ" is the start of DB_CAT_IZT. All these names are upper case, so a
    ''' case-sensitive comparison needs the exact upper-case text.
    ''' </summary>
    Public Const DB_CAT_TRB As String = "КАТАЛОГИ ТРУБ"
    Public Const DB_CAT_IZT As String = "КАТАЛОГИ ТРУБ В ИЗОЛЯЦИИ"
    Public Const DB_CAT_IZE As String = "КАТАЛОГИ ЭЛЕМЕНТОВ ПРЕДИЗОЛИРОВАННЫХ ТРУБОПРОВОДОВ"
    Public Const DB_CAT_SEC As String = "КАТАЛОГИ ПОПЕРЕЧНИКОВ"
    Public Const DB_CAT_MAT As String = "КАТАЛОГИ МАТЕРИАЛОВ"
    Public Const DB_CAT_POK As String = "ТИПЫ ПОКРЫТИЙ"
    Public Const DB_CAT_TPR As String = "ТИПЫ ПРОКЛАДКИ СЕТЕЙ"
    Public Const DB_CAT_OSN As String = "ТИПЫ ОСНОВАНИЙ"
    Public Const DB_CAT_PER As String = "ПЛИТЫ ПЕРЕКРЫТИЙ"
    Public Const DB_CAT_COL As String = "ЭЛЕМЕНТЫ ДЛЯ КОЛОДЦЕВ"
    Public Const DB_CAT_KAN As String = "КАНАЛЫ"
    Public Const DB_CAT_ARM As String = "АРМАТУРА ЗАПОРНАЯ"
    Public Const DB_CAT_RES As String = "РЕЗЕРВУАРЫ"

    'название базовых типов отметок оси сетей
    Public Const type_otm_Ver As String = "верх"
    Public Const type_otm_Axe As String = "ось"
    Public Const type_otm_Lot As String = "лоток"
    Public Const type_otm_Niz As String = "низ"
    Public Const type_otm_None As String = "(не определён)"

    Public Const OFORML_BLAK_ALL As String = "Во всех местах изменения рельефа"
    Public Const OFORML_BLAK_ONLY_PNT As String = "Только в характерных точках"

    ''' <summary>
    ''' The rounding options are listed as 0.1, 0.5 and 0.01, not in order of precision. They are
    ''' plain text, so a number has to be parsed out of them if the step is needed.
    ''' </summary>
    Public Const RND_010 As String = "до 0.1 м."
    Public Const RND_050 As String = "до 0.5 м."
    Public Const RND_001 As String = "до 0.01 м."

    Public Const OFORML_SEC_90 As String = "под углом 90 гр."
    Public Const OFORML_SEC_REAL As String = "под реальным углом"

    ''' <summary>
    ''' "_PSM_VINOSKA" is the start of both SL_PROFIL_VINOSKA_TXT and SL_PROFIL_VINOSKA_LINE, so
    ''' StartsWith(SL_PLAN_VINOSKA) matches the plan layer and both profile layers.
    ''' </summary>
    Public Const SL_PLAN_VINOSKA As String = "_PSM_VINOSKA"

    Public Const SL_PLAN_NUMCOL_TEXT As String = "_PSM_NUMBER_COLODEC_TEXT"
    Public Const SL_PLAN_NUMCOL_LINE As String = "_PSM_NUMBER_COLODEC_LINE"

    Public Const SL_PROFIL_VINOSKA_TXT As String = "_PSM_VINOSKA_TEXT"
    Public Const SL_PROFIL_VINOSKA_LINE As String = "_PSM_VINOSKA_LINE"

    Public Const SL_PLAN_OPORA As String = "_PSM_OBJECTS_POVERH_OPORA"

    Public Const SL_PLAN_FUTLAR As String = "_PSM_PR_FUTLARS"

    Public Const EXCOMM_ZAL_BLK As String = "от существующей земли"
    Public Const EXCOMM_ZAL_RED As String = "от планируемой земли"

    ''' <summary>
    ''' FIX_ALL, FIX_WDT and FIX_HIG all start with "привязать по", while FIX_NOT does not, so only
    ''' equality separates the three binding options.
    ''' </summary>
    Public Const FIX_NOT As String = "не привязывать"
    Public Const FIX_ALL As String = "привязать по ширине и высоте"
    Public Const FIX_WDT As String = "привязать по ширине"
    Public Const FIX_HIG As String = "привязать по высоте"
    ' constants for different POV
    Public Const TPO_PESOK As String = "песок"
    Public Const TPO_GRAVI As String = "гравий"
    Public Const TPO_BETON As String = "бетон"


    ''' <summary>
    ''' Each surface entry packs up to three colon-separated forms, longest first. Split(":")
    ''' returns three parts for most entries but only two for POV_GZN, so index 2 exists only for
    ''' three-part entries. The last parts are not unique: POV_BET and POV_BRS both end in "Б", and
    ''' "Гр" is the last part of POV_GRV and the middle part of POV_GRN.
    ''' </summary>
    Public Const POV_ASF As String = "Асфальт:Ac:A"
    Public Const POV_GZN As String = "Газон:Гн"
    Public Const POV_BET As String = "Бетон:Бт:Б"
    Public Const POV_BRS As String = "Брусчатка:Бр:Б"
    Public Const POV_GRV As String = "Гравий:Грв:Гр"

    ''' <summary>
    ''' The first part "Газон" repeats that of POV_GZN, so a lookup by full name alone finds two
    ''' entries.
    ''' </summary>
    Public Const POV_GAZ As String = "Газон:Гзн:Гн"
    Public Const POV_GRT As String = "Гранит:Грн:Гт"
    Public Const POV_GRN As String = "Грунт:Гр:Г"
    Public Const POV_DER As String = "Дер.настил:Дер.н:Д.н"
    Public Const POV_CEM As String = "Цемент:Цем.:Ц"
    Public Const POV_CMR As String = "Цемент разб.:Цем.раз:Цр"

    ' различные типы трубопроводов
    Public Const TC_TP_BS As String = "бесканально"
    Public Const TC_TP_RP As String = "в разруз. плитах"
    Public Const TC_TP_GL As String = "в гильзах"
    ''' <summary>
    ''' "в канале" is the start of TC_TP_KZ and TC_TP_KO, so a StartsWith test with TC_TP_KN matches
    ''' all three channel placements.
    ''' </summary>
    Public Const TC_TP_KN As String = "в канале"
    Public Const TC_TP_KZ As String = "в канале засыпном"
    Public Const TC_TP_KO As String = "в канале на опорах"
    Public Const TC_TP_ON As String = "наземно на низк. опорах"
    Public Const TC_TP_OV As String = "наземно на выс. опорах"
    ''' <summary>
    ''' TC_TP_FT "в футлярах" and TC_TP_FTL "в футляре" differ only in their endings and never
    ''' compare equal.
    ''' </summary>
    Public Const TC_TP_FT As String = "в футлярах"
    Public Const TC_TP_OB As String = "в обойме"
    Public Const TC_TP_SH As String = "в щите"
    Public Const TC_TP_МТ As String = "в микротоннеле"
    Public Const TC_TP_KL As String = "в коллекторе"
    Public Const TC_TP_OPR As String = "открытая"
    Public Const TC_TP_BSN As String = "бурошнек"
    Public Const TC_TP_ZAK As String = "закрытая"
    Public Const TC_TP_FTL As String = "в футляре"

    ' режимы прокладки нового входящего / исходящего участка
    Public Const opMode_All As String = "По всей сети"
    Public Const opMode_Node As String = "Только в местах поворотов сети"
    Public Const opMode_Manual As String = "Вручную, от заданной точки"


    Public Const POV_K As Double = 0.31


    Public Const SL_PROF_TXT_SEC_NUM As String = "_PSM_TRASSA_TEXT_NUM_SEC"
    Public Const SL_PROF_TXT_TYP_PRO As String = "_PSM_TRASSA_TEXT_TYPE_PROKLADKI"
    Public Const OBJ_OPORA As String = "Опора"
    Public Const OBJ_ZDANIE As String = "Здание"
    Public Const OBJ_KOTLOVAN As String = "Котлован"


    Public Const COMM_TXT_POINT_OPORA As String = "Укажите точку (x,y) размещения опоры"
    Public Const COMM_TXT_POINT_FUTLAR As String = "Укажите точку (x,y) размещения футляра"

    ''' <summary>
    ''' Same number as RED_PIKET_COLOR further down.
    ''' </summary>
    Public Const ACLW_40 As Integer = 40 'цвет вертикальных объектов

    ''' <summary>
    ''' "Развернутый план" is the start of the four names after it, so StartsWith(SLOY_RAZV_PLAN)
    ''' matches all five. Unlike most layer names here, these contain spaces and carry no "_PSM_"
    ''' prefix.
    ''' </summary>
    Public Const SLOY_RAZV_PLAN As String = "Развернутый план"
    Public Const SLOY_RAZV_PLAN_KANAL As String = "Развернутый план канал"
    Public Const SLOY_RAZV_PLAN_FUT As String = "Развернутый план футляр"
    Public Const SLOY_RAZV_PLAN_CTRL As String = "Развернутый план контрольная трубка"
    Public Const SLOY_RAZV_PLAN_OPORA As String = "Развернутый план опора"

    Public Const OFRM_OTM_LINE_YES As String = "Вывод отметки с линией"
    Public Const OFRM_OTM_LINE_NO As String = "Вывод отметки без линии"


    ''' <summary>
    ''' EU_PROCENT is all upper case while the other two are capitalised, so a case-sensitive
    ''' comparison must use each text exactly as written.
    ''' </summary>
    Public Const EU_NOSIZE As String = "Безразмерно"
    Public Const EU_PROMILLE As String = "Промилле"
    Public Const EU_PROCENT As String = "ПРОЦЕНТ"


    ''' <summary>
    ''' %%D and %%C are AutoCAD text control codes that display as the degree and diameter signs.
    ''' psm_sGradus and psm_sDiams hold the Unicode characters themselves, so replacing one form
    ''' with the other converts text between representations: "45%%D" becomes "45°".
    ''' </summary>
    Public Const acad_sGradus As String = "%%D"
    Public Const acad_sDiam As String = "%%C"

    Public Const psm_sGradus As String = "°"
    Public Const psm_sDiams As String = "∅"


    ''' <summary>
    ''' By declaration order, KNIGA is 0 and ALBOM is 1.
    ''' </summary>
    Public Enum ORIENT
        KNIGA
        ALBOM
    End Enum

    ''' <summary>
    ''' Sheets are numbered from the smallest, A4 = 0, up to A0 = 4, so a larger value means a
    ''' larger sheet.
    ''' </summary>
    Public Enum FORMATS
        A4
        A3
        A2
        A1
        A0
    End Enum
    '*********************************************************

    Public Const PSM_SLOY_PIKET As String = "_PSM_GORIZONTALI"
    ''' <summary>
    ''' "_PSM_GORIZONTALI" is the start of "_PSM_GORIZONTALI_RED", so StartsWith(PSM_SLOY_PIKET)
    ''' matches both layers.
    ''' </summary>
    Public Const PSM_SLOY_PIKET_RED As String = "_PSM_GORIZONTALI_RED"

    Public Const PSM_PIKET_SLOY_BORD As String = "_PSM_PIKET_BORD"

    '****************************************************************
    'секIия для описания каталогов
    Public Const CAT_SOL As String = "Проектные решения"
    Public Const CAT_SEC As String = "Конструкции поперечников"
    Public Const CAT_PLN As String = "Планы сетей"
    Public Const CAT_STT As String = "Настройки"
    Public Const CAT_SOU As String = "Исходные данные"
    Public Const CAT_DBM As String = "База данных материалов"
    Public Const CAT_SHP As String = "Шапки профильных таблиц"
    Public Const CAT_SHT As String = "Основные штампы"
    '****************************************************************
    Public Const SLOY_BLK_TRG As String = "_PSM_TREANGS"
    ''' <summary>
    ''' The two face names differ only in "ПЛ" versus "НТ" after "ГРАНЬ ", so the prefix "ГРАНЬ "
    ''' covers both.
    ''' </summary>
    Public Const RED_TRG_GRANI_XD_NAME As String = "ГРАНЬ ПЛ.З"
    Public Const BLK_TRG_GRANI_XD_NAME As String = "ГРАНЬ НТ.З"
    Public Const SLOY_BLK_GRANI_TRG As String = "_PSM_TRG_GRANI_BLK"
    Public Const SLOY_RED_GRANI_TRG As String = "_PSM_TRG_GRANI_RED"

    ''' <summary>
    ''' Three consecutive state codes, 0 to 2.
    ''' </summary>
    Public Const APP_STAT_WORK As Integer = 0
    Public Const APP_STAT_TIME As Integer = 1
    Public Const APP_STAT_DEMO As Integer = 2

    ''' <summary>
    ''' An Integer. Compared with a Double it widens to -9999.0, so equality holds only for a value
    ''' that is exactly -9999.
    ''' </summary>
    Public Const ZErrVAl As Integer = -9999

    Public Const TEL_ZALIVKA As String = "_PSM_TEL_ZALIVKA"

    Public Const PR_EXIST_ALPHA As Integer = 180

    ''' <summary>
    ''' These are masculine forms, so CStatus.Проектируемая.ToString() does not equal COL_STAT_PR,
    ''' and CStatus.Существующая.ToString() does not equal COL_STAT_EX.
    ''' </summary>
    Public Const COL_STAT_PR As String = "Проектируемый"
    Public Const COL_STAT_EX As String = "Существующий"

    Public Const GR_POV As String = "Граница поверхностей"

    Public Const WORK_ONE As String = "ONE"

    Public Const YES_RUS As String = "Да"
    Public Const NO_RUS As String = "Нет"

    Public Const NO_SET As String = "(не выбрано)"
    ' constants for specify missing data in other units
    Public Const NO_DATA As String = "нет данных"
    ''' <summary>
    ''' NO_ZAK_SEL and NO_VAL_SEL hold identical text, so once stored as a string a value cannot
    ''' show which of the two it came from.
    ''' </summary>
    Public Const NO_ZAK_SEL As String = "не выбран..."
    Public Const NO_VAL_SEL As String = "не выбран..."
    Public Const NO_VAL_SET As String = "не установлен..."
    Public Const NO_VAL As String = "нет значения"

    Public Const FREEZE_NONE As String = "Привязать канал к трубе"
    Public Const FREEZE_FREE As String = "Канал не зависит от трубы"
    Public Const FREEZE_FULL As String = "Заморозить канал"

    ''' <summary>
    ''' POS_VER "сверху" is the start of POS_VNZ "сверху вниз", so StartsWith(POS_VER) is true for
    ''' both positions.
    ''' </summary>
    Public Const POS_NIZ As String = "снизу"
    Public Const POS_VER As String = "сверху"
    Public Const POS_VNZ As String = "сверху вниз"
    '---------------------------------------------
    '- Const define for build Razplan (update or auto)

    Public Const UPD_AUTO_ As String = "Обновлять автоматически (при каждом изменении сети)"
    Public Const UPD_MANUAL As String = "Обновлять по команде с панели"
    Public Const UPD_NO As String = "Не обновлять"


    Public Const brang As Double = 0.025    'ширина бровок
    ''' <summary>
    ''' A linetype definition in the AutoCAD .lin text format. The first line gives
    ''' "*name,description", and after vbCrLf comes the pattern line: "A" is the alignment flag,
    ''' positive numbers are dash lengths and negative ones are gaps. One repeat is .3175 + .0635 +
    ''' .0635 + .0635 = .508 units: long dash, gap, short dash, gap.
    ''' </summary>
    Public Const DEF_TEXT_ST_LINE As String = "*psmaxe,Psmaxe____ _ ____ _ ____ _ ____ _ ____ _ ____" _
     & vbCrLf & "A, .3175, -.0635, .0635, -.0635"


    ' константы для того чтобы при удалении можно было ориентироваться на слои

    Public Const SL_PROF_TRASSA_FUTLAR As String = "_PSM_TRASSA_FUTLAR"


    ''' <summary>
    ''' Most layers in this group share "_PSM_TRASSA_", but SL_PROF_TABL_OTMETKA_SETI holds a
    ''' "_PSM_TABL_" name, so a prefix test on "_PSM_TRASSA_" leaves it out.
    ''' </summary>
    Public Const SL_PROF_TRASSA_VERH As String = "_PSM_TRASSA_TRUBA_VERH"
    Public Const SL_PROF_TRASSA_OBECH As String = "_PSM_TRASSA_TRUBA_OBECH"
    Public Const SL_PROF_TRASSA_LOTOK As String = "_PSM_TRASSA_TRUBA_LOTOK"
    Public Const SL_PROF_TRASSA_NIZ As String = "_PSM_TRASSA_TRUBA_NIZ"
    Public Const SL_PROF_TRASSA_AXE As String = "_PSM_TRASSA_TRUBA_AXIS"
    Public Const SL_PROF_TRASSA_KANAL_NIZ_LINE As String = "_PSM_TRASSA_KANAL_NIZ_LINE"
    Public Const SL_PROF_TRASSA_KANAL_VER_LINE As String = "_PSM_TRASSA_KANAL_VERH_LINE"
    ''' <summary>
    ''' "_PSM_TRASSA_KAMERA" is the start of the BETON and PESOK layers that follow it, so
    ''' StartsWith(SL_PROF_TRASSA_KAMERA) collects all three.
    ''' </summary>
    Public Const SL_PROF_TRASSA_KAMERA As String = "_PSM_TRASSA_KAMERA"
    Public Const SL_PROF_TRASSA_KAMERA_BETON As String = "_PSM_TRASSA_KAMERA_BETON"
    Public Const SL_PROF_TRASSA_KAMERA_PESOK As String = "_PSM_TRASSA_KAMERA_PESOK"
    Public Const SL_PROF_TABL_OTMETKA_SETI As String = "_PSM_TABL_TXT_OMETKA_SETI"
    Public Const SL_PROF_TRASSA_COLODEC As String = "_PSM_TRASSA_COLODEC"

    ''' <summary>
    ''' SL_PROF_PERES_LINE is a prefix of SL_PROF_PERES_LINE_CONNECT. SL_PROF_PR_PERES_TXT does not
    ''' begin with "_PSM_PERES_", so a prefix test on that text excludes it.
    ''' </summary>
    Public Const SL_PROF_PERES_TXT As String = "_PSM_PERES_TXT"
    Public Const SL_PROF_PR_PERES_TXT As String = "_PSM_PR_PERES_TXT"
    Public Const SL_PROF_PERES_LINE As String = "_PSM_PERES_LINE"
    Public Const SL_PROF_PERES_LINE_CONNECT As String = "_PSM_PERES_LINE_CONNECT"
    Public Const SL_PROF_PERES_KAB_LINE As String = "_PSM_PERES_KAB_LINE"

    Public Const SL_PROF_GRAN_POVERHN As String = "_PSM_GRAN_POVERHN"
    ''' <summary>
    ''' SL_PERES_ACR_PIKET and SL_PERES_ARC_200 both begin with the full text of SL_PERES_ARC, so
    ''' StartsWith(SL_PERES_ARC) matches all three arc layers.
    ''' </summary>
    Public Const SL_PERES_ACR_PIKET As String = "_PSM_PERES_OVAL_ARC_PIKET"
    Public Const SL_PERES_ARC As String = "_PSM_PERES_OVAL_ARC"
    Public Const SL_PERES_ARC_200 As String = "_PSM_PERES_OVAL_ARC_200"
    Public Const SL_PERES_ELPS As String = "_PSM_PERES_ELLIPSE"
    Public Const SL_PERES_ELPS_FUT As String = "_PSM_PERES_ELLIPSE_FUTLAR"

    ''' <summary>
    ''' These two names also begin with "_PSM_PERES_ELLIPSE", so StartsWith(SL_PERES_ELPS) matches
    ''' four layers: the ellipse, its futlar variant and both project variants.
    ''' </summary>
    Public Const SL_PROF_PERES_PROJ_ELLIPSE As String = "_PSM_PERES_ELLIPSE_PROJECT"
    Public Const SL_PROF_PERES_PROJ_ELLIPSE_FUT As String = "_PSM_PERES_ELLIPSE_PROJECT_FUTLAR"

    ''' <summary>
    ''' "_PSM_GEO_ZEM_BLACK" is the start of both BLACK_VERT layers, and "_PSM_GEO_ZEM_RED" is the
    ''' start of the RED_VERT_LINE layer, so prefix tests on the base names also catch the
    ''' vertical-line layers.
    ''' </summary>
    Public Const SL_PROF_GEO_ZEM_BLACK As String = "_PSM_GEO_ZEM_BLACK"
    Public Const SL_PROF_GEO_ZEM_RED As String = "_PSM_GEO_ZEM_RED"
    Public Const SL_PROF_GEO_ZEM_GEO As String = "_PSM_GEO_ZEM_GEO"
    Public Const SL_PROF_GEO_ZEM_ING As String = "_PSM_GEO_ZEM_ING"
    Public Const SL_PROF_GEO_ZEM_BLK_VERT_LINE_ As String = "_PSM_GEO_ZEM_BLACK_VERT_LINE"
    Public Const SL_PROF_GEO_ZEM_BLK_VERT_LINE_MINI As String = "_PSM_GEO_ZEM_BLACK_VERT_TABL"

    Public Const SL_PROF_GEO_ZEM_RED_VERT_LINE As String = "_PSM_GEO_ZEM_RED_VERT_LINE"
    Public Const SL_PROF_GEO_ZABOR As String = "_PSM_GEO_ZABOR"
    Public Const SL_PROF_GEO_RELSA As String = "_PSM_GEO_RELSA"
    Public Const SL_PROF_GEO_ZDANIE As String = "_PSM_GEO_ZDANIE"
    ''' <summary>
    ''' SL_PROF_GEO_OPORA holds "_PSM_TRASSA_OPORA", so by value it falls under the "_PSM_TRASSA_"
    ''' prefix, as do the two support layers after it, rather than under "_PSM_GEO_".
    ''' </summary>
    Public Const SL_PROF_GEO_OPORA As String = "_PSM_TRASSA_OPORA"
    Public Const SL_PROF_FBS_OPORA As String = "_PSM_TRASSA_FBS_OPORA"
    Public Const SL_PROF_VYS_OPORA As String = "_PSM_TRASSA_VYSOKAYA_OPORA"

    ''' <summary>
    ''' "_PSM_TABL" is the start of the table line, text, image and magistral layer names, so
    ''' StartsWith(SL_PROF_TABL) matches every one of them.
    ''' </summary>
    Public Const SL_PROF_TABL As String = "_PSM_TABL"
    Public Const SL_PROF_TABL_LINE As String = "_PSM_TABL_LINE"
    ''' <summary>
    ''' "_PSM_TABL_TXT" is the start of every table text layer, including the trace, ground and
    ''' colodec-number ones.
    ''' </summary>
    Public Const SL_PROF_TABL_LINE_TXT As String = "_PSM_TABL_TXT"
    Public Const SL_PROF_TRASSA_NUMCOL As String = "_PSM_TABL_TXT_TRASSA_NUMCOL"
    Public Const SL_PROF_ROTATE_TXT_ As String = "_PSM_TABL_TXT_UGOL"
    Public Const SL_PROF_ROTATE_IMG As String = "_PSM_TABL_IMG_UGOL"

    Public Const SL_PROF_RAZPLAN_MAGISTRAL As String = "_PSM_TABL_LINE_MAGISTRAL"

    Public Const SL_PROF_TXT_BLACK_ZEM As String = "_PSM_TABL_TXT_BLACK_ZEM"
    Public Const SL_PROF_TXT_RED_ZEM As String = "_PSM_TABL_TXT_RED_ZEM"
    Public Const SL_PROF_TXT_GEO_ZEM As String = "_PSM_TABL_TXT_GEO_ZEM"
    ''' <summary>
    ''' Every "_PSM_TABL_TXT_TRASSA_" layer (VERH_, NIZ, ZAL_, UKLON, DIST, NUMPIKET and the sand
    ''' ones) starts with this text, so StartsWith collects them all.
    ''' SL_PROF_TXT_TRASSA_NUMPIKET_UG_100 holds "_PSM_USL_GOR_PIKET_100" and falls outside.
    ''' </summary>
    Public Const SL_PROF_TXT_TRASSA_ANY As String = "_PSM_TABL_TXT_TRASSA"

    Public Const SL_PROF_TXT_TRASSA_VERH_ As String = "_PSM_TABL_TXT_TRASSA_VERH"

    Public Const SL_PROF_TXT_TRASSA_NIZ As String = "_PSM_TABL_TXT_TRASSA_NIZ"
    ''' <summary>
    ''' The value has no "NIZ" after "TRASSA_", so StartsWith(SL_PROF_TXT_TRASSA_NIZ) does not match
    ''' it, unlike the NIZ_PESOK and NIZ_TRN_ layers.
    ''' </summary>
    Public Const SL_PROF_TXT_TRASSA_NIZ_KANAL_LOTOK As String = "_PSM_TABL_TXT_TRASSA_КАNAL_LOTOK"

    Public Const SL_PROF_TXT_TRASSA_NIZ_TRN_ As String = "_PSM_TABL_TXT_TRASSA_NIZ_TRANSH"

    ''' <summary>
    ''' "_PSM_TABL_TXT_TRASSA_ZAL" is the start of the ZAL_KAM, ZAL_VERH, ZAL_AXE and ZAL_PESOK
    ''' layers, so StartsWith with it gathers all five.
    ''' </summary>
    Public Const SL_PROF_TXT_TRASSA_ZAL_ As String = "_PSM_TABL_TXT_TRASSA_ZAL"
    Public Const SL_PROF_TXT_TRASSA_ZAL_KAM As String = "_PSM_TABL_TXT_TRASSA_ZAL_KAMERA"
    Public Const SL_PROF_TXT_TRASSA_ZAL_VERH As String = "_PSM_TABL_TXT_TRASSA_ZAL_VERH"
    Public Const SL_PROF_TXT_TRASSA_ZAL_AXE As String = "_PSM_TABL_TXT_TRASSA_ZAL_AXE"

    Public Const SL_PROF_TXT_TRASSA_UKLON As String = "_PSM_TABL_TXT_TRASSA_UKLON"
    Public Const SL_PROF_TXT_TRASSA_DIST As String = "_PSM_TABL_TXT_TRASSA_DIST"
    Public Const SL_PROF_TXT_TRASSA_NUMPIKET As String = "_PSM_TABL_TXT_TRASSA_NUMPIKET"
    Public Const SL_PROF_TXT_TRASSA_NUMPIKET_UG_100 As String = "_PSM_USL_GOR_PIKET_100"

    Public Const SL_PROF_TXT_COLODEC_TYPE As String = "_PSM_PFOFIL_TXT_COLODEC_TYPE"
    Public Const SL_PROF_TXT_COLODEC_OTMETKA As String = "_PSM_PFOFIL_TXT_COLODEC_OTMETKA"


    ''' <summary>
    ''' The per-network layers share nothing beyond "_PSM_", so each one has to be matched by its
    ''' own name.
    ''' </summary>
    Public Const SL_PROF_PER_KAN As String = "_PSM_KANALIZACIA"
    Public Const SL_PROF_PER_TPS As String = "_PSM_TEPLO"
    Public Const SL_PROF_PER_VDP As String = "_PSM_VODA"
    Public Const SL_PROF_PER_VDS As String = "_PSM_D_KAN"
    Public Const SL_PROF_PER_KAB As String = "_PSM_KABELI"
    Public Const SL_PROF_ARM As String = "_PSM_ARM"
    Public Const SL_PROF_KAM As String = "_PSM_KAMERA"

    Public Const SL_PROF_EX_SOP As String = "_PSM_EX_LINE"

    ''' <summary>
    ''' MODE_SET_NAME_USER_LAYER and MODE_SET_NAME_BY_ONLY_USER both start with "Задано
    ''' пользователем", so only whole-string comparison separates them.
    ''' </summary>
    Public Const MODE_SET_NAME_BY_LAER As String = "Задано именем слоя оси сети"
    Public Const MODE_SET_NAME_USER_LAYER As String = "Задано пользователем и помещается в слой"
    Public Const MODE_SET_NAME_BY_ONLY_USER As String = "Задано пользователем (не зависит от имени слоя оси сети)"

    Public Const MODE_VIS_QUALTY_HI As String = "высокое"
    Public Const MODE_VIS_QUALTY_LOW As String = "низкое"




    Public Const WGIZO As Double = 0.03
    Public Const USER_PLAN_W As Double = 0.3
    Public Const USER_PLAN_P As Double = 0.6

    ''' <summary>
    ''' Unlike the layer-style names it has no leading underscore. It is therefore not a prefix of
    ''' "_PSM_PIKET_LOCAL", although Contains would still find it inside that name.
    ''' </summary>
    Public Const DEF_NAME_PIKET As String = "PSM_PIKET"
    Public Const DEF_NAME_PIKET_RED As String = "PSM_RED_PIKET"

    Public Const NAME_GROUPE_SETTINGS As String = "Общие"
    Public Const NAME_GROUPE_SETT_LOCAL As String = "LOCAL_SEC"

    ''' <summary>
    ''' Group captions are Russian display text, while the TREE_KEY_ values are short Latin keys;
    ''' every TREE_KEY_ value in the module differs from the others.
    ''' </summary>
    Public Const TREE_KEY_SETTING As String = "SYS_SETTINGS"


    Public Const NAME_GROUPE_DATA_TRASSES As String = "Профили проектируемых сетей"
    Public Const NAME_GROUPE_DATA_SERVERS As String = "Профили других пользователей"

    Public Const TREE_KEY_PRTRASSES As String = "PR_TRS"
    Public Const TREE_KEY_SVTRASSES As String = "SV_TRS"

    Public Const NAME_GROUPE_COMMUNICS As String = "Участки имеющихся сетей"
    Public Const TREE_KEY_EXCOMM As String = "EX_COMMS"


    Public Const NAME_GROUPE_TREANGLES As String = "Элементы сущ. поверхности"
    Public Const TREE_KEY_TREANGLES As String = "EX_TREANGS"
    Public Const TREE_KEY_TREANGLES_GEO As String = "GEO_TREANGS"

    Public Const NAME_GROUPE_PIKETS As String = "Существующие отметки"
    Public Const NAME_GROUPE_GEO_POV As String = "Геологические поверхности"
    Public Const NAME_GROUPE_INJ_POV As String = "Поверхности инженерной подготовки"

    Public Const TREE_KEY_PIKETS As String = "EX_PIKET"
    Public Const NAME_GROUPE_GEOLOGY As String = "Геологические скважины"
    Public Const TREE_KEY_GEOLOGY As String = "PIK_GEO"

    Public Const TREE_KEY_GEO_TRG As String = "TRG_GEO"
    Public Const TREE_KEY_INJ_TRG As String = "TRG_INJ"

    Public Const NAME_GROUPE_TREANGLES_RED As String = "Элементы план. поверхности"
    Public Const NAME_GROUPE_PIKETS_RED As String = "Планируемые отметки"
    Public Const TREE_KEY_PIKETS_RED As String = "RED_PIKET"
    Public Const TREE_KEY_TREANGLES_RED As String = "RED_TREANGS"


    Public Const NAME_GROUPE_POV As String = "Элементы на поверхности земли"
    Public Const TREE_KEY_POV As String = "POV"


    Public Const NAME_GROUPE_SHAPKY As String = "Шапки профильных таблиц"
    Public Const TREE_KEY_SHAPKY As String = "SHAPKY_KEY"

    Public Const NAME_GROUPE_SEC_PROJECT As String = "Поперечники проекта"
    Public Const NAME_GROUPE_SEC_BASE As String = "Шаблоны поперечников"
    Public Const NAME_GROUPE_SHT As String = "Данные основного штампа"
    Public Const NAME_GROUPE_DB As String = "База данных"
    Public Const NAME_GROUPE_PLANS_MY As String = "Проекты с моим участием"
    Public Const TREE_KEY_PLAN_MY As String = "PLAN_MY"

    Public Const NAME_GROUPE_PLANS_OTHER As String = "Другие проекты"
    Public Const TREE_KEY_PLAN_OTHER As String = "PLAN_OTHER"

    ''' <summary>
    ''' "SEC_KEY" is the start of "SEC_KEY_REMOTE", so a key lookup by prefix would return both
    ''' groups.
    ''' </summary>
    Public Const TREE_KEY_SEC As String = "SEC_KEY"
    Public Const TREE_KEY_SEC_REMOTE As String = "SEC_KEY_REMOTE"
    ' константы форм
    Public Const CD_PROFIL As String = "Для профиля"
    Public Const CD_PLAN As String = "Для плана"
    ''' <summary>
    ''' CD_SEC and CD_PRIM begin with a space, unlike the other CD_ captions, so " Сечение" does not
    ''' equal "Сечение" and trimming a value changes whether it matches.
    ''' </summary>
    Public Const CD_SEC As String = " Сечение"
    Public Const CD_PRIM As String = " Общие"

    Public Const CD_PUB As String = "Публикация"

    Public Const CD_GEO As String = "Геометрия"
    Public Const CD_SERVICE As String = "Оформление"
    ''' <summary>
    ''' "Размеры" is the start of CD_DIMEN_ALL and CD_DIMEN_IND, so StartsWith(CD_DIMEN) matches all
    ''' three captions.
    ''' </summary>
    Public Const CD_DIMEN As String = "Размеры"
    Public Const CD_POL As String = "Размещение"
    Public Const CD_DIMEN_ALL As String = "Размеры общие"
    Public Const CD_DIMEN_IND As String = "Размеры для труб"
    Public Const CD_DIMEN_KAN As String = "Канал"
    Public Const CD_ADD_OBJ As String = "Дополнительные объекты"
    Public Const CD_ADD_COLS As String = "Колодцы участка"
    Public Const CD_POS As String = "Для ПОС"
    Public Const CD_LOAD As String = "Управление загрузкой данных"
    Public Const CD_GEOLOGY As String = "Геология"
    Public Const CD_NET As String = "Сетевые установки"

    Public Const CD_GNB As String = "Для ГНБ"

    Public Const CD_PR_SERV As String = "Сервер проектов"

    Public Const CD_SHOW As String = "Вид окон"

    Public Const CD_OMT As String = "Отметки"

    Public Const SEL_SEC_EXIST As String = "Указать сечение участку"
    Public Const SEL_PIK_EXIST As String = "Выбрать отметки с плана"
    Public Const SEL_SEC_RESET As String = "Сбросить сечение с участка в общее"
    Public Const SEL_SEC_DEFAULT As String = "Указать общее сечение всей сети"
    ''' <summary>
    ''' These three menu texts begin with a space, so a trimmed caption no longer compares equal to
    ''' them.
    ''' </summary>
    Public Const SEL_SEC_EDIT As String = " Редактировать сечение участка сети"
    Public Const SEL_SEC_EDIT_L As String = " Редактировать сечение участка сети слева"
    Public Const SEL_SEC_EDIT_R As String = " Редактировать сечение участка сети справа"

    Public Const AS_KAMERA As String = "Показать участок как камеру"
    Public Const DEL_STOAK_L As String = "Удалить вертикальный участок слева"
    Public Const DEL_STOAK_R As String = "Удалить вертикальный участок справа"

    Public Const COL_LEFT As String = "Показать колодец слева"
    Public Const COL_RIGHT As String = "Показать колодец справа"

    Public Const ADD_STOAK_L_ As String = "Вставить вертикальный участок слева"
    Public Const ADD_STOAK_R As String = "Вставить вертикальный участок справа"
    Public Const OBXOD_90_TXT As String = "Обход под углом в 90 гр"
    Public Const OBXOD_45_TXT As String = "Обход под углом в 45 гр"


    Public Const MENU_SET_DIA As String = "Диаметр трубы..."
    Public Const MENU_SET_DIA_F As String = "Диаметр футляра..."
    Public Const MENU_SET_RSV As String = "Резервуары..."
    Public Const MENU_SET_VERH_LEFT As String = "Приравнять верх слева"
    Public Const MENU_SET_LOTOK_LEFT As String = "Приравнять лоток слева"
    Public Const MENU_SET_VERH_RIGHT As String = "Приравнять верх справа"
    Public Const MENU_SET_LOTOK_RIGHT As String = "Приравнять лоток справа"

    Public Const MENU_ADD_MUFTA As String = "Вставить соединительную муфту"
    Public Const MENU_ADD_PLITA As String = "Вставить блок плит"
    Public Const MENU_ADD_TPIZO As String = "Вставить блок теплоизоляции"
    Public Const MENU_ADD_RENAME_PNT As String = "Назначить номер точке"
    Public Const MENU_DEL_POINT_L As String = "Удалить характерную точку слева"
    Public Const MENU_DEL_POINT_R As String = "Удалить характерную точку справа"
    ''' <summary>
    ''' The shortcut appears only as caption text; a string constant assigns no key.
    ''' </summary>
    Public Const MENU_ADD_SEL_ALL As String = "Выбрать все участки сети CTRL + A"
    Public Const MENU_RAZREZ_TRS As String = "Разрезать профиль"

    Public Const MENU_POL_LEFT As String = "Приравнять пол канала слева"
    Public Const MENU_POL_RIGHT As String = "Приравнять пол канала справа"

    Public Const SIZEBAR As Integer = 60


    Public Const IMGNUM_DELOBJ As String = "del_obj.bmp"
    Public Const IMGNUM_SETTINGS As String = "sett.bmp"
    Public Const IMGNUM_SETTINGS_LOCAL As String = "Settings.bmp"


    Public Const IMGNUM_TREANGS As String = "trgs_m.bmp"
    Public Const IMGNUM_ING_TRG As String = "ing_trg.bmp"
    Public Const IMGNUM_TREANGS_RED As String = "Redtreangs.bmp"
    Public Const IMGNUM_TRASSA As String = "trs.bmp"
    Public Const IMGNUM_TRASSES_S As String = "trs (2).bmp"
    Public Const IMGNUM_PLANS As String = "plans.bmp"
    ''' <summary>
    ''' IMGNUM_PLAN and IMGNUM_PLANS name the same file, so both resolve to one picture.
    ''' </summary>
    Public Const IMGNUM_PLAN As String = "plans.bmp"
    Public Const IMGNUM_SEC As String = "sec.bmp"

    Public Const IMGNUM_EXCOMMS As String = "Ex_comms.bmp"
    Public Const IMGNUM_EX_KAB As String = "comm_line.bmp"
    Public Const IMGNUM_EX_TELPH As String = "comm_tel.bmp"
    Public Const IMGNUM_EX_TRB As String = "comm_Elps.bmp"
    Public Const IMGNUM_EX_KAN As String = "comm_rect.bmp"

    Public Const IMGNUM_PIKETS As String = "pikets.bmp"
    Public Const IMGNUM_PIKETS_RED As String = "Redpikets.bmp"

    Public Const IMGNUM_PLIT_CNTR As String = "Plita_Centr.bmp"
    Public Const IMGNUM_PLIT_SMECH As String = "Plita_Shmech.bmp"
    Public Const IMGNUM_PLIT_RECT As String = "Plita_Rect.bmp"


    Public Const IMGNUM_POV_ALL As String = "pov.bmp"
    Public Const IMGNUM_ZAB As String = "pov_Zabor.bmp"
    Public Const IMGNUM_POV As String = "pov_dor.bmp"
    Public Const IMGNUM_HOM As String = "pov_home.bmp"
    Public Const IMGNUM_KOTL As String = "pov_kotlovan.bmp"
    Public Const IMGNUM_RLS As String = "pov_relsa.bmp"

    Public Const IMGNUM_TRS_LOCK As String = "Trs_close.bmp"
    Public Const IMGNUM_SHAP As String = "shap.bmp"
    Public Const IMGNUM_SHAPKY As String = "shaps.bmp"
    Public Const IMGNUM_OPORA As String = "Opora.bmp"

    Public Const IMGNUM_SHT As String = "Shtamp.bmp"


    Public Const XDATA_POS_POK As String = "ПОКРЫТИЕ"
    Public Const XDATA_POS_REG As String = "ПОС.КОНТУР"

    Public Const XDATA_PIKET As String = "ОТМЕТКА v 3.0"

    Public Const XDATA_PIKET_H_TXT_1 As String = "ВЫСОТА ОТМЕТКИ 1"
    Public Const XDATA_PIKET_H_TXT_2 As String = "ВЫСОТА ОТМЕТКИ 2"

    ''' <summary>
    ''' "ПР.СЕТЬ" is the start of XDATA_PRTRS2 "ПР.СЕТЬ2", but not of XDATA_TRASSA_POS, whose text
    ''' has a space after the dot.
    ''' </summary>
    Public Const XDATA_EXCOMM As String = "ИМЕЮЩ. СЕТЬ"
    Public Const XDATA_PRTRS As String = "ПР.СЕТЬ"
    Public Const XDATA_PRTRS2 As String = "ПР.СЕТЬ2"
    Public Const XDATA_BIM_ZEM_BLAK As String = "СУЩ.ЗЕМЛЯ"
    Public Const XDATA_CNUM As String = "НОМ.КОЛ"
    Public Const XDATA_TRASSA_PR_PIKET As String = "ПР. ПИКЕТ"
    Public Const XDATA_TRASSA_POS As String = "ПР. СЕТЬ ДЛЯ ПОС"
    Public Const RED_PIKET_XD_NAME As String = "ОТМ.ПЛ v3.0"
    Public Const XDATA_TROINIK_PPU_OTV As String = "ТРОЙНИК.ОТВ.ППУ.v3.0"

    Public Const XDATA_PLAN_PIKET_VINOSKA As String = "ВЫНОСКА ПИКЕТА В ПЛАНЕ.v3.0"

    Public Const XDATA_NUMCOL_LINE As String = "PSM_NUM_COL_LINE"
    Public Const XDATA_NUMCOL_TEXT As String = "PSM_NUM_COL_TEXT"

    Public Const XDATA_PRKONTUR As String = "ПР.КОНТУР"
    ''' <summary>
    ''' "ЭЛ.ПОВ." is the start of RED_TREANG_XD_NAME "ЭЛ.ПОВ.ПЛ.", so StartsWith(XDATA_TREANG)
    ''' matches both the existing and the planned surface elements.
    ''' </summary>
    Public Const XDATA_TREANG As String = "ЭЛ.ПОВ."
    Public Const XDATA_PROBJS As String = "ПР.ОБЪЕКТЫ"
    Public Const XDATA_POV_OBJ As String = "ПОВ. ОБ."
    Public Const XDATA_FUT_OBJ As String = "ПР.ФУТЛЯР"

    Public Const DEFAULT_PROFIL_FONT_STYLE As String = "psm_profil"
    ''' <summary>
    ''' Carries the .shx extension, whereas VINOSKA_TXT_NAME holds the same base name without it;
    ''' Path.GetFileNameWithoutExtension on this value gives that other text.
    ''' </summary>
    Public Const ACAD_STD_FONT_NAME As String = "wwcade.shx"
    Public Const DEFAULT_PROFIL_FONT_COMPRES As Double = 0.8

    Public Const CNUM_SLOY As String = "_PSM_C_NUM"

    Public Const VINOSKA_TXTH As Double = 2.5
    Public Const VINOSKA_TXT_NAME As String = "wwcade"
    Public Const VINOSKA_TXT_SCALE As Integer = 1
    Public Const VINOSKA_RADIUS As Integer = 4

    ''' <summary>
    ''' The trailing underscore means that appending a number gives names such as VYNOSKA_1.
    ''' </summary>
    Public Const VNAME As String = "VYNOSKA_"


    ''' <summary>
    ''' The radius 0.2 matches RADIUS_PIKET, and the colour 40 matches ACLW_40.
    ''' </summary>
    Public Const RED_PIKET_LAEYR As String = "_PSM_RED_PIKET"
    Public Const RED_PIKET_COLOR As Integer = 40
    Public Const RED_PIKET_RADIUS As Double = 0.2

    Public Const RED_TREANG_LAYER As String = "_PSM_RED_TREANG"
    Public Const RED_TREANG_XD_NAME As String = "ЭЛ.ПОВ.ПЛ."


    Public Const RADIUS_PIKET As Double = 0.2
    Public Const WORK_COLOR As Integer = 6

    ''' <summary>
    ''' Same number as C_Siniy.
    ''' </summary>
    Public Const WORK_COLOR_H2 As Integer = 5
    Public Const PERES_SIZE_KAB As Double = 0.2
    Public Const PERES_SIZE_HI_KAB As Double = 0.05


    ''' <summary>
    ''' These are DXF extended-data group codes: 1001 for the registered application name, 1000 for
    ''' a string, 1040 for a real number and 1070 for a 16-bit integer, whose range is -32768 to
    ''' 32767.
    ''' </summary>
    Public Const XD_APP As Integer = 1001
    Public Const XD_16B As Integer = 1070
    Public Const XD_DBL As Integer = 1040
    Public Const XD_STR As Integer = 1000
    'штриховки
    Public Const ACAD_STRIH_FOR_BETON As String = "ANSI35"
    Public Const ACAD_STRIH_MAS As Double = 0.5

    Public Const STEP_SIZE As Integer = 1
    Public Const COMM_SEPARATOR As String = "________________________________"

    ''' <summary>
    ''' The explicit values run 0 to 13 with no gaps, so a value can index a 14-element array; a new
    ''' member keeps that property only if it takes 14.
    ''' </summary>
    Public Enum PPU_ELEMENT
        PPU_KRAN = 0
        PPU_VOZ_KRAN = 1
        PPU_KRAN_VOZ = 2
        PPU_VOZ = 3
        PPU_TROYNIK_STD = 4
        PPU_TROYNIK_OTV = 5
        PPU_TROYNIK_OTV_PAR = 6
        PPU_OTVOD = 7
        PPU_OTVOD_VERT = 8
        PPU_STYK_SVARNOY = 9
        PPU_VOZDUSHNIK = 10
        PPU_TROINIK_BARABOTKA = 11
        PPU_TROINIK_KOTEL = 12
        PPU_TROINIK_OTVOD = 13
    End Enum

    ''' <summary>
    ''' These are .NET custom formats: # is an optional digit and 0 a required one, and the "."
    ''' prints the current culture's decimal separator, which is a comma in Russian culture. F_ZAL
    ''' and F_LEN always show two decimals (2.5 gives "2.50"). F_LEN_S shows one or two: 2.5 gives
    ''' "2.5", 2.567 gives "2.57" and 2 gives "2.0".
    ''' </summary>
    Public Const F_ZAL As String = "#0.00"
    Public Const F_LEN As String = "##0.00"
    Public Const F_LEN_S As String = "##0.0#"

    ''' <summary>
    ''' F_INT rounds to a whole number (12.6 gives "13"), and F_PIK_ pads to three integer digits
    ''' (5.3 gives "005.30").
    ''' </summary>
    Public Const F_INT As String = "##0"
    Public Const F_PIK_ As String = "000.00"

    Public Const MIN_LOAD_LEN As Double = 0.01

    Public Const WPLITA As Double = 1.5
    Public Const TRB_DIST As Double = 0.3


    Public Const MSG_SET_XY_PIKET_1 As String = "Укажите положение(x;y) 1 точки"
    Public Const MSG_SET_XY_PIKET_2 As String = "Укажите положение(x;y) 2 точки"

    Public Const MSG_SET_HT_PIKET_1 As String = "Укажите высоту отметки трубы для 1 точки"
    Public Const MSG_SET_HT_PIKET_2 As String = "Укажите высоту отметки трубы для 2 точки"

    Public Const MSG_SET_HK_PIKET_1 As String = "Укажите высоту отметки канала для 1 точки"
    Public Const MSG_SET_HK_PIKET_2 As String = "Укажите высоту отметки канала для 2 точки"

    ''' <summary>
    ''' Inside a VB string "" stands for one double quote, so the prompt shows Текст in quotes.
    ''' </summary>
    Public Const MSG_SET_TXT_TRUBA As String = "Укажите примитив ""Текст"", описывающий специфику сечения сети"
    Public Const MSG_SET_TXT_KANAL As String = "Укажите примитив ""Текст"", описывающий габариты канала"

    Public Const XDIC_PR_TRS_AXE As String = "PSM_TRASSES"
    Public Const XREC_PR_TRS_AXE As String = "PSM_TRS_AXE"

    Public Const XDIC_PR_TRS_OBJECTS As String = "PSM_DIC_OBJ"

    Public Const XDIC_OFORM_PER_OFFS As String = "PSM_DIC_OFFS"
    Public Const XDIC_MAIN_DATA As String = "PSM_DIC_PLAN_DATA"


    Public Const XDIC_PR_TRS_DEF_SEC As String = "PSM_DIC_DEF_SEC"
    Public Const XREC_PR_TRS_DEF_SEC As String = "PSM_TRS_DEF_SEC"

    Public Const TYPE_KAB_U1 As String = "Низкого напряжения (до 110 kB)"
    Public Const TYPE_KAB_U2 As String = "Высокого напряжения"

    ''' <summary>
    ''' The F suffix makes the literal a Single. 1.0 widens to Double exactly, but a literal such as
    ''' 0.1F would not.
    ''' </summary>
    Public Const USL_W As Double = 1.0F


    ''' <summary>
    ''' The message spans two lines: the first ends with ". " before vbCrLf, and the second states
    ''' that the command stopped.
    ''' </summary>
    Public Const ERR_MSG_INPUT_NOT_FULL_DATA As String = "Не все данные введены. " _
      & vbCrLf & "Выполнение команды прервано."

    Public Const SH_OTSTUP As Integer = 2 'отступ пиктограммы от края графы

    Public Const TYPE_STRING As Integer = 1

    ''' <summary>
    ''' These texts end with a period, so TP_KAN_ZP "в канале засыпном." never equals TC_TP_KZ "в
    ''' канале засыпном" above.
    ''' </summary>
    Public Const TP_GRUNT As String = "в грунте."
    Public Const TP_KAN_ZP As String = "в канале засыпном."
    Public Const TP_KAN_OP As String = "в канале на опорах."
    Public Const TP_POV_OP As String = "на поверхности на ФБС."

    ''' <summary>
    ''' TP_KOL_CIR and TP_KOL_REC share "Коллектор " and differ only in the section words.
    ''' </summary>
    Public Const TP_OBOYMA As String = "В обойме"
    Public Const TP_KOL_CIR As String = "Коллектор Круг.сеч."
    Public Const TP_KOL_REC As String = "Коллектор Прям.сеч."
    Public Const TP_KAB_LINE As String = "Кабельная линия"

#Region "команды модальных панелей"

    ''' <summary>
    ''' Across this region the STAT_ and PSTAT_ codes use each integer from 0 to 62 exactly once, so
    ''' a new command needs 63 or above to avoid sharing a value with an existing one.
    ''' </summary>
    Public Const STAT_RELOAD_ALL As Integer = 0
    Public Const STAT_SAVE_PIK As Integer = 1
    Public Const STAT_SET_PRAXE As Integer = 2
    Public Const STAT_TRG_PROGNOZE As Integer = 3
    Public Const STAT_TRG_ADD As Integer = 4

    Public Const STAT_TRG_DEL_ALLAUTO As Integer = 5

    Public Const STAT_COMM_ADD_KABEL As Integer = 6
    Public Const STAT_COMM_ADD_TELE As Integer = 7
    Public Const STAT_COMM_ADD_TRUBA As Integer = 8
    Public Const STAT_COMM_ADD_KANAL As Integer = 9
    Public Const STAT_COMM_ADD_TRUBA_EDIT As Integer = 10
    Public Const STAT_COMM_ADD_KANAL_EDIT As Integer = 11


    Public Const STAT_POV_ADD_ZABOR As Integer = 12
    Public Const STAT_POV_ADD_DORGA As Integer = 13
    Public Const STAT_POV_ADD_RELSA As Integer = 14
    Public Const STAT_POV_ADD_HOME As Integer = 15

    Public Const STAT_PIK_SET_H1 As Integer = 16
    Public Const STAT_PIK_SET_H2 As Integer = 17
    Public Const STAT_PIK_NEW As Integer = 18
    Public Const STAT_PIK_DOP As Integer = 19
    Public Const STAT_TRG_DOP As Integer = 20
    Public Const STAT_SEC_ADD As Integer = 21
    Public Const STAT_TEXT_CORRECT As Integer = 22
    Public Const STAT_SHAP_LOAD As Integer = 23
    Public Const STAT_FILEPLAN_MAKE As Integer = 24

    Public Const STAT_RED_LINE As Integer = 25
    Public Const STAT_RED_ADD_PIK As Integer = 26
    Public Const STAT_RED_ADD_TRG As Integer = 27

    ''' <summary>
    ''' These take 40 and 41 out of declaration order, between PSTAT_TRS_SAVE (39) and
    ''' STAT_SETTINGS_SAVE (42).
    ''' </summary>
    Public Const STAT_SHOW_ABOUT As Integer = 40
    Public Const STAT_SHOW_HELP As Integer = 41

    'значения статусов для модальной панели профиля
    Public Const PSTAT_UKL_ALL As Integer = 28
    Public Const PSTAT_UKL_LOC As Integer = 29
    Public Const PSTAT_TRS_UP_DWN As Integer = 30
    Public Const PSTAT_TRS_ZAL As Integer = 31
    Public Const PSTAT_TRS_REFRESH As Integer = 32

    Public Const PSTAT_MODE_SELECT As Integer = 33

    Public Const PSTAT_MODE_VERT As Integer = 34

    Public Const PSTAT_ADD_PLAN_PIKETPOINT As Integer = 35
    Public Const PSTAT_PROFIL_SENDTOACAD As Integer = 36
    Public Const PSTAT_PROFIL_SENDTOSERVER As Integer = 37

    Public Const PSTAT_SHOW_MAKET_PLAN As Integer = 38

    ''' <summary>
    ''' 43 is declared between 38 and 39, so declaration order does not follow the values here;
    ''' check the whole list before picking a number.
    ''' </summary>
    Public Const PSTAT_PROFIL_INS_PNT As Integer = 43

    Public Const PSTAT_TRS_SAVE As Integer = 39
    Public Const STAT_SETTINGS_SAVE As Integer = 42
    Public Const STAT_OUT_PLAN_KONTUR As Integer = 44

    Public Const STAT_EDIT_PLAN_PRAXE As Integer = 45
    Public Const STAT_SET_HIDE_SLOY As Integer = 46
    Public Const STAT_CALL_LINEYKA As Integer = 47
    Public Const STAT_COPY_PROJECT_AXE As Integer = 48
    Public Const STAT_SEC_COPY As Integer = 49
    Public Const STAT_SEC_SAVE As Integer = 50
    Public Const STAT_SETTINGS_LOCAL_SAVE As Integer = 51

    Public Const STAT_ADD_3_PIKET_1_TRG As Integer = 52
    Public Const STAT_ADD_4_PIKET_2_TRG As Integer = 53

    Public Const STAT_RAZREZ_PROJECT_AXE As Integer = 54
    Public Const STAT_TRASSA_ADD_FROM_FILE As Integer = 55
    Public Const STAT_EXCOMMS_DELETE As Integer = 56
    Public Const STAT_PROFIL_MULTY_SENDTOACAD As Integer = 57
    Public Const STAT_PLAN_OPORA_ADD As Integer = 58
    Public Const STAT_PROFIL_COPY_DATA As Integer = 59
    Public Const STAT_PROFIL_SET_AXE_POS As Integer = 60
    Public Const STAT_COMM_ADD_RECT As Integer = 61
    Public Const STAT_POV_ADD_KOTLOVAN As Integer = 62
#End Region


    'массив заголовков шапки профильной таблицы
    Public SH_KEY() As String = _
    {"PIK_NUM", "PIK_RED", "PIK_BLK", "PIK_LEN", "POK_BLK", _
    "POK_RED", "PIK_VER", "PIK_AXE", "PIK_NIZ", "LEN_UKL", _
    "KAN_LOT", "TRN_NIZ", "TRN_ZAL", "TRN_ZALR", "ABRIS", _
    "TYP_OSN", "PLN_RAZ", "TYP_PRK", "TRB_RMG", "PIK_LEN_KOL", _
    "PIK_DNO", "KOL_OTV", "TRB_TYP", "OPR_LEN", "PIK_VOP", _
    "NUM_SEC", "PIK_LEN_K", "PIK_PRO", "PIK_PRO_2", "ZAL_FBS", _
    "LEN_ZEM", "AXE_ZAL", "PIK_CDN", "PIK_POL_KANAL", "LEN_UKL_KANAL", _
    "PIK_SLIV_LOTOK", "LEN_UKL_SLIV", "LEN_SLIV", "ZAL_SLIV", "TRB_RMG_SLIV", _
    "ZAL_VER", "NUM_COL", "PIK_DX", "MAR_COL", "PSM_QV", _
    "PIK_GEO", "GNB_NUM", "GNB_PIK", "TRS_LEN", "PIK_NIZ_VER", _
    "POK_LEN_POK", "PRO_WORK", "PIK_ZAL"}


    ''' <summary>
    ''' The two plan layers share "_PSM_PLAN_", so that prefix selects both.
    ''' </summary>
    Public Const SLOY_PLAN_SOLID As String = "_PSM_PLAN_SOLID"
    Public Const SLOY_PLAN_KONTUR As String = "_PSM_PLAN_KONTUR"
End Module
