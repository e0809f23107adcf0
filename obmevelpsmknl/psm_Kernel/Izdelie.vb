' Holds product data types and a set of default lookup lists. psmDictonaries fills Items with
' psmDict value lists as soon as it is constructed, and each list is identified only by its
' position in Items. Izdelie describes one product, and its unit of measure is exposed through a
' property that carries display and converter attributes.
Imports obmevel.psm_knl.psm_Kernel
Namespace psm_Kernel
    Public Class Izd_Gabarit
        Public Property Dia1 As String
        Public Property Dia2 As String
    End Class

    <Serializable>
    Public Class psmDict
        Public Property Data As List(Of String)
        ''' <summary>
        ''' Leaves Data as Nothing, because only the ParamArray constructor creates the list;
        ''' callers using this one must assign Data before adding to it.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies the arguments in order; with no arguments it still gives an empty list rather
        ''' than Nothing.
        ''' </summary>
        Public Sub New(ParamArray List() As String)
            Data = New List(Of String)
            For Each s In List
                Data.Add(s)
            Next
        End Sub
    End Class
    <Serializable>
    Public Class psmDictonaries
        Public Property Items As List(Of psmDict)
        Public Sub New()
            ' Items is never set before this check in a new instance, so every construction
            ' creates the list and fills it with the defaults.
            If Items Is Nothing Then
                Items = New List(Of psmDict)
                Generate_defaul_Dictonaries()
            End If
        End Sub
        ''' <summary>
        ''' Appends rather than replaces, so a second call duplicates every list. Lists are told
        ''' apart only by index, so inserting or reordering an Add shifts the index of every later
        ''' list.
        ''' </summary>
        Public Sub Generate_defaul_Dictonaries()
            Items.Add(New psmDict("Сталь", "Чугун", "Бетон", "Полиэтилен", "Керамика", "Пластик", "полипропилен", "смешанный"))
            Items.Add(New psmDict("11", "22", "30", "45", "60", "90"))
            ' Unlike the neighbouring numeric lists, this one starts with a text entry before its
            ' numbers.
            Items.Add(New psmDict("Трубы стальные прямошевные", "25", "32", "45", "57", "76", "89", "108", "133", "159", "219", "273", "325", "377", "426", "530", "630", "720", "820", "920", "1020", "1220", "1420"))
            Items.Add(New psmDict("63", "110", "160", "180", "200", "225", "250", "315", "400"))
            ' Entries in this list and the next two are three colon-separated fields with a comma
            ' as decimal separator, e.g. "65:81:6,7", so parsing the third field needs a
            ' comma-decimal culture.
            Items.Add(New psmDict("65:81:6,7", "80:98:7,2", "100:118:7,5", "125:144:7,9", "150:170:8,3", "200:222:9,2", "250:274:10", "300:326:10,8", "350:378:11,7", "400:429:12,5", "500:532:14,2", "600:635:15,8", "700:738:17,5", "800:842:19,2", "900:945:20,6", "1000:1048:22,5"))
            Items.Add(New psmDict("65:81:7,4", "80:98:7,9", "100:118:8,3", "125:144:8,7", "150:170:9,2", "200:222:10,1", "250:274:11", "300:326:11,9", "350:378:12,8", "400:429:13,8", "500:532:15,6", "600:635:17,4", "700:738:19,3", "800:842:21,1", "900:945:22,3", "1000:1048:24,8"))
            Items.Add(New psmDict("65:81:8", "80:98:8,6", "100:118:9", "125:144:9,5", "150:170:10", "200:222:11", "250:274:12", "300:326:13", "350:378:14", "400:429:15", "500:532:17", "600:635:19", "700:738:21", "800:842:23", "900:945:25", "1000:1048:27"))
            Items.Add(New psmDict("ГОСТ 10704-91* [Трубы стальные электросварные прямошовные]", "ГОСТ 50838-2009 [Трубы из полиэтилена для газопроводов]", _
                                  "ГОСТ 17375-2001 [Отводы крутоизогнутые сталь] ", "ГОСТ 17376-2001 [Тройники сталь]", "ГОСТ 17378-2001 [Переходы сталь]", "ГОСТ 17379-2001 [Бесшевные приварные заглушки]", _
                                   "ГОСТ 17380-2001 [Бесшевные приварные заглушки, отводы, тройники, пререходы]", "ГОСТ 30732-2006 [Фасонные изделия в ППУ изоляции для подземной прокладки теплосети]", _
                                   "ГОСТ 8731-87(группа В) [Трубы стальные бесшевные горячедеформированные] ", "ТУ 2248-009-73011750-2009 [Соединение неразъемное]", "ТУ 2248-007-83855058-2014  [Трубы полипропиленовые гофриров. двуслойные]", _
                                  "ГОСТ 10705-80 [Трубы стальные электросварные]", "ГОСТ 9583-75* [Трубы чугунные напорные]", "КШГ 71.112 [Кран шаровой]", "ТУ 2248-009-73011750-2009 [фасонина ПЭ для газа (тройники, отводы, переход, заглушки...)]", _
                                  "ТУ 2291-034-00203803-2005 [спейсеры для стали]", "ТУ 2291-034-00203803-2005 [спейсеры для полиэтилена]"))
            Items.Add(New psmDict("ГОСТ 1050-2013 [Сталь 20]"))
            Items.Add(New psmDict("ООО Мосфлоулайн", "ООО СМИТ-Ярцево", "Очаковский ЖБИ"))
            Items.Add(New psmDict("м", "м2", "м3", "шт.", "кг", "т", "шт/м"))
            Items.Add(New psmDict("Труба", "Переход", "Отвод", "Тройник", "Кран", "Задвижка", "Заглушка", "неразъемное соединение", "Муфта", "Z-элемент", "Тройниковое ответвление"))
        End Sub
    End Class
    Public Class Izdelie
        Public Property Izd_Name As String
        Public Property Izd_GOST_TY As String
        Public Property Mater_GOST_TY As String
        Public Property IszManufactura As Object
        ''' <summary>
        ''' Backing field for IszEdIzm; a new product starts with "м", which also appears in the
        ''' units list built by psmDictonaries.
        ''' </summary>
        Dim ed_izm As String = "м"

        ''' <summary>
        ''' The attributes only change how component-model tools such as a property grid label and
        ''' convert the value. The getter and setter pass it through unchanged, with no check
        ''' against the units list.
        ''' </summary>
        <ComponentModel.Description("Единица измерения"), _
        ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList)), _
        ComponentModel.DisplayName("Ед. изм.")> _
        Public Property IszEdIzm() As String
            Get
                Return ed_izm
            End Get
            Set(value As String)
                ed_izm = value
            End Set
        End Property

    End Class
End Namespace
