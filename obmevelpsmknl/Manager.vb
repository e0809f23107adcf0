' Defines the object model for projects and their source and project databases, plus a set of
' route-section data classes described with component-model attributes for display in a property
' grid. psm_Projects_Manager builds one Psm_Project for each name it gets from
' psm_function_system.sys_LOAD_ZAKS and opens whichever project is set as ActiveProj. In psm_pos,
' posTrassa holds route-level parameters, and POS_CALC turns each pair of consecutive points in
' HarPnts into a posUchastok section. Each section keeps numeric input as text, derives a volume
' from three of those fields, and carries nested POK_ADD_DATA, POK_CUSTOM and RG_ADD_DATA objects
' that the grid expands in place.
Imports System.ComponentModel


Public Module psm_Manager


    Public Class psm_Projects_Manager
        Property Projects As New List(Of Psm_Project)
        Property ActiveProj As Psm_Project

        ''' <summary>
        ''' The list is handed to sys_LOAD_ZAKS, and each string rezl holds after that call becomes
        ''' one new project whose MainData.NameZakaz is that string. Projects is never cleared here,
        ''' so a second call appends a second copy of every project.
        ''' </summary>
        Sub LoadList()
            Dim rezl As New List(Of String)
            psm_function_system.sys_LOAD_ZAKS(rezl)


            Dim newProj As Psm_Project

            For Each zn In rezl
                newProj = New Psm_Project(zn)
                Projects.Add(newProj)
            Next

        End Sub

        ''' <summary>
        ''' ActiveProj has no default value, so it must be assigned before this call, or the call
        ''' fails with a NullReferenceException.
        ''' </summary>
        Sub OpenActiveProject()
            ActiveProj.ProjOpen()
        End Sub


    End Class

    ''' <summary>
    ''' DBSource and DBProj are declared without a type, so they are Object, and code that uses
    ''' their members needs a cast or late binding.
    ''' </summary>
    Public Class Psm_Project

        Property MainData As psm_Project_MainData
        Property DBSource

        Property DBProj

        ''' <summary>
        ''' This constructor does not create MainData, so it stays Nothing until a caller assigns
        ''' it.
        ''' </summary>
        Public Sub New()
            DBSource = New psm_source_database
            DBProj = New psm_Propect_DataBase
        End Sub

        ''' <summary>
        ''' Both constructors build fresh, empty source and project databases; only this one also
        ''' creates MainData and stores the given name as NameZakaz.
        ''' </summary>
        Public Sub New(Name As String)
            DBSource = New psm_source_database
            DBProj = New psm_Propect_DataBase


            MainData = New psm_Project_MainData
            MainData.NameZakaz = Name

        End Sub


        ''' <summary>
        ''' This method only shows a message box and does not read or change any project data.
        ''' </summary>
        Sub ReadMainData()
            psm_function_system.psm_Msg_Box("Read main data proj", MsgBoxStyle.OkOnly, "ПС Профиль")

        End Sub

        ''' <summary>
        ''' Like ReadMainData, this only shows a message box; OpenActiveProject relies on it and
        ''' gets nothing more from it.
        ''' </summary>
        Sub ProjOpen()
            psm_function_system.psm_Msg_Box("Open Proj", MsgBoxStyle.OkOnly, "ПС Профиль")

        End Sub
    End Class


    Public Class psm_Project_MainData
        Property NameZakaz As String
        Property AutorZakaz As String

    End Class


    ''' <summary>
    ''' The constructor fills the Object-typed Communcs and Poverhs with empty SourceData instances,
    ''' while BlackModel and RedModel stay Nothing until they are assigned.
    ''' </summary>
    Public Class psm_source_database

        ''' <summary>
        ''' Each instance gets its own SettingsLocal, created when the object is built.
        ''' </summary>
        Property LocSett As New psm_Kernel.SettingsLocal


        Property BlackModel As Model_Poverhn
        Property RedModel As Model_Poverhn
        Property Communcs
        Property Poverhs


        Sub New()
            Communcs = New SourceData
            Poverhs = New SourceData
        End Sub


        Sub Load_all()


        End Sub

    End Class


    ''' <summary>
    ''' Pikets and Trengles are not created here, so both are Nothing until a caller assigns them.
    ''' </summary>
    Public Class Model_Poverhn
        Property Pikets As SourceData
        Property Trengles As SourceData


    End Class

    ''' <summary>
    ''' Neither list is created, so both must be assigned before anything is added to them.
    ''' </summary>
    Public Class psm_Propect_DataBase
        Property Trases As List(Of psm_Kernel.Trassa)

        Property DBSecs As List(Of psm_uni_Sec.psm_Universal_Sec)
    End Class


    ''' <summary>
    ''' Objs starts as an empty list that is ready for Add, while the two string properties start as
    ''' Nothing.
    ''' </summary>
    Public Class SourceData
        Property Objs As New List(Of Object)
        Property SourceFileName As String
        Property Sourcetype As String

        Property locSett As New psm_Kernel.SettingsLocal

    End Class
End Module


Namespace psm_pos


    ''' <summary>
    ''' Marked Serializable, so the backing fields and public fields below are what a formatter
    ''' stores.
    ''' </summary>
    <Serializable>
    Public Class posTrassa
        Inherits sys_filter_propertyBase

        ''' <summary>
        ''' The leading space in " Общие" sorts this category ahead of the others when the grid
        ''' orders categories alphabetically.
        ''' </summary>
        <Category(" Общие")>
        <Description("ФИО исполнителя проекта ПОС")>
        <DisplayName("Составил")>
        Public Property posAutor As String
        Private _posZak As String

        <Category(" Общие")>
        <Description("Шифр заказа")>
        <DisplayName("Шифр")>
        Public Property posZakaz As String
            Set(value As String)
                _posZak = value
            End Set
            Get
                Return _posZak
            End Get
        End Property


        Private _posTypeComm As String

        <Category(" Общие")>
        <Description("Тип проектируемой коммуникации")>
        <DisplayName("Коммуникация")>
        Public Property posTypeComm As String
            Set(value As String)
                _posTypeComm = value
            End Set
            Get
                Return _posTypeComm
            End Get
        End Property

        Private _posKStren As Double
        <Category(" Общие")>
        <Description("Коэффициент стесненности")>
        <DisplayName("Коэффициент стесненности")>
        Public Property posKStren As Double
            Set(value As Double)
                _posKStren = value
            End Set
            Get
                Return _posKStren
            End Get
        End Property


        Private _posPostSval As Double

        <Category(" Общие")>
        <Description("Расстояние до постоянной свалки, км.")>
        <DisplayName("Пост. свалка, км.")>
        Public Property posPostSval As Double
            Set(value As Double)
                _posPostSval = value
            End Set
            Get
                Return _posPostSval
            End Get
        End Property


        Private _posTimeSval As Double
        <Category(" Общие")>
        <Description("Расстояние до временной свалки, км.")>
        <DisplayName("Врем. свалка км.")>
        Public Property posTimeSval As String
            Set(value As String)
                ' Parsed under the current culture first, then with a dot read as a comma; text
                ' that fails both is dropped and the old value stays.
                Dim parsed As Double
                If Double.TryParse(value, parsed) OrElse Double.TryParse(value.Replace(".", ","), parsed) Then
                    _posTimeSval = parsed
                End If
            End Set
            Get
                Return _posTimeSval
            End Get
        End Property


        ''' <summary>
        ''' These are public fields rather than properties, so a property grid does not list them.
        ''' UCHS and HarPnts start empty, while Ords and AXE start as Nothing.
        ''' </summary>
        Public UCHS As New List(Of posUchastok)
        Public Ords As psm_Kernel.piket
        Public HarPnts As New psm_Kernel.arrPikets
        Public AXE As psm_Kernel.piket
        ''' <summary>
        ''' Each adjacent pair of points becomes one section. With 4 points in HarPnts, pikeet runs
        ''' from 0 to 2 and adds 3 sections. With 0 or 1 point, the upper bound is -2 or -1, so the
        ''' loop does not run.
        ''' </summary>
        Public Sub POS_CALC()

            ' This reads psm_Global.psm_Vars.ActiveTrassa, so an active route must be set before
            ' POS_CALC runs, even when HarPnts is empty.
            Dim ms As psm_Kernel.piket = psm_Global.psm_Vars.ActiveTrassa.ms
            Dim len As Double
            Dim pk1, pk2 As psm_Kernel.piket

            Dim newUCH As posUchastok

            len = 0
            Dim pikeet As Integer

            For pikeet = 0 To HarPnts.Count - 2


                newUCH = New posUchastok
                pk1 = HarPnts(pikeet)
                pk2 = HarPnts(pikeet + 1)

                ' The section's axis is the first point of the pair. Its base is then set to the
                ' second point, so each section records where it starts and where it ends.
                newUCH.ProfilAXE = pk1
                newUCH.ProfilAXE.base = pk2

                ' UCHS is not cleared first, so calling POS_CALC again adds a new set of sections
                ' after the old ones.
                UCHS.Add(newUCH)
            Next

        End Sub

    End Class

    <Serializable>
    Public Class posUchastok
        Inherits sys_filter_propertyBase

        Private _pAxe As psm_Kernel.piket
        ''' <summary>
        ''' Browsable(False) hides the axis point from the property grid, so it can only be set from
        ''' code, as POS_CALC does.
        ''' </summary>
        <Browsable(False)>
        Public Property ProfilAXE As psm_Kernel.piket
            Set(value As psm_Kernel.piket)
                _pAxe = value
            End Set
            Get
                Return _pAxe
            End Get
        End Property


        ''' <summary>
        ''' Volumes are shown with three decimal places, for example 12 becomes "12.000" with the
        ''' culture's decimal separator.
        ''' </summary>
        Const FORMAT_POS As String = "#0.000"

        ''' <summary>
        ''' These strings are used as Category names, so they group the section's properties under
        ''' these headings in the grid.
        ''' </summary>
        Const CD_POS_EXS_OBJ As String = "Сущ. объекты"
        Const CD_POS_PRO_OBJ As String = "Пр. объекты"
        Const CD_POS_KREPL As String = "Крепления"
        Const CD_RAZR_GRUNT As String = "Разр. грунта"
        Const CD_ZASPKA As String = "Засыпка"

        Const CD_POKR As String = "Покрытия"


        ''' <summary>
        ''' Nothing is created here, so every text field and every nested object such as uKreplAdd
        ''' or uPokrRazbor starts as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        Private _uName As String
        <Category(" Общие")>
        <Description("Наименование или номер характерного участка")>
        <DisplayName("Наименование")>
        Public Property uName As String
            Set(value As String)
                _uName = value
            End Set
            Get
                Return _uName
            End Get
        End Property

        Private _uLen As String
        <Category(" Общие")>
        <Description("Длина характерного участка, м.")>
        <DisplayName("Длина, м.")>
        Public Property uLen As String
            Set(value As String)

                ' Dots are swapped for commas only for the check, so both "2.5" and "2,5" pass
                ' under a comma-decimal culture. Text that fails the check is ignored, and the
                ' previous length stays.
                If IsNumeric(value.Replace(".", ",")) Then


                    ' The text is stored exactly as typed, dot included; uV_all does its own
                    ' dot-to-comma swap before converting it.
                    _uLen = value

                End If
            End Set
            Get
                Return _uLen
            End Get
        End Property


        Private _uSredZal As String
        <Category(" Общие")>
        <Description("Усредненная глубина участка, м.")>
        <DisplayName("Глубина, м.")>
        Property uSredZal As String
            Set(value As String)

                ' Depth follows the same accept-or-ignore rule as uLen, and it is the third factor
                ' in uV_all.
                If IsNumeric(value.Replace(".", ",")) Then


                    _uSredZal = value
                End If
            End Set
            Get
                Return _uSredZal
            End Get
        End Property


        Private _uWidth As String
        <Category(" Общие")>
        <Description("Ширина участка, м.")>
        <DisplayName("Ширина, м.")>
        Property uWidth As String
            Set(value As String)

                ' Width is checked with the same rule, so uV_all's product only sees values that
                ' passed IsNumeric.
                If IsNumeric(value.Replace(".", ",")) Then


                    _uWidth = value
                End If

            End Set
            Get
                Return _uWidth
            End Get
        End Property

        Private _uV_All As String
        <Category(" Общие")>
        <Description("Ширина участка, м3.")>
        <DisplayName("Объем, м3.")>
        ReadOnly Property uV_all As String
            Get
                ' The volume is computed each time it is read and is never stored. It is width
                ' times length times depth, and the result starts at 0 so that a failed conversion
                ' still returns a number.
                Dim rtrn As Double

                rtrn = 0

                Dim ex As Exception


                Try

                    ' For example, width "0.8", length "10" and depth "1.5" become 0,8 × 10 × 1,5
                    ' = 12 under a comma-decimal culture. If any of the three fields is still
                    ' Nothing, Replace throws, the exception is caught, and the value stays 0.
                    rtrn = CDbl(_uWidth.Replace(".", ",")) * CDbl(_uLen.Replace(".", ",")) * CDbl(_uSredZal.Replace(".", ","))
                Catch ex

                End Try

                ' Format applies FORMAT_POS, so an unset section shows "0.000" rather than an
                ' empty cell.
                Return Format(rtrn, FORMAT_POS)

            End Get

        End Property

        Private _uKreplSposob As String
        <Category(CD_POS_KREPL)>
        <Description("Способ крепления")>
        <DisplayName("Способ")>
        Property uKreplSposob As String
            Set(value As String)
                _uKreplSposob = value
            End Set
            Get
                Return _uKreplSposob
            End Get
        End Property

        Private _uKreplAdd As KREPL_ADD_DATA
        <Category(CD_POS_KREPL)>
        <Description("Расширенные параметры для креплений")>
        <DisplayName("Дополнительно")>
        Property uKreplAdd As KREPL_ADD_DATA
            Set(value As KREPL_ADD_DATA)
                _uKreplAdd = value
            End Set
            Get
                Return _uKreplAdd
            End Get
        End Property

        Private _uProjSecSize As String
        <Category(CD_POS_PRO_OBJ)>
        <Description("Размеры (мм.) поперечника проектируемого линейного сооружения трубы, канала (формат ввода: A или (AхB) или (A,B)")>
        <DisplayName("Размеры, мм.")>
        Property uProjSecSize As String
            Set(value As String)
                _uProjSecSize = value
            End Set
            Get
                Return _uProjSecSize
            End Get
        End Property

        Private _uProjMat As String
        <Category(CD_POS_PRO_OBJ)>
        <Description("Материал проектируемой трубы")>
        <DisplayName("Материал")>
        Property uProjMat As String
            Set(value As String)
                _uProjMat = value
            End Set
            Get
                Return _uProjMat
            End Get
        End Property

        Private _uProjVKol As String
        <Category(CD_POS_PRO_OBJ)>
        <Description("Объем проектируемых колодцев, м3")>
        <DisplayName("Объем колодев")>
        Property uProjVKol As String
            Set(value As String)
                _uProjVKol = value
            End Set
            Get
                Return _uProjVKol
            End Get
        End Property

        Private _uProjSSoor As String
        <Category(CD_POS_PRO_OBJ)>
        <Description("Площадь дополнительного сооружения, м2")>
        <DisplayName("Площ. сооруж., м2")>
        Property uProjSSoor As String
            Set(value As String)
                _uProjSSoor = value
            End Set
            Get
                Return _uProjSSoor
            End Get
        End Property

        Private _uProjSOsn As String
        <Category(CD_POS_PRO_OBJ)>
        <Description("Площадь основания, м2")>
        <DisplayName("Площ. основания, м2")>
        Property uProjSOsn As String
            Set(value As String)
                _uProjSOsn = value
            End Set
            Get
                Return _uProjSOsn
            End Get
        End Property

        ''' <summary>
        ''' Unlike length, width and depth, the percentage fields are stored without any numeric
        ''' check.
        ''' </summary>
        Private _uRGManual As String
        <Category(CD_RAZR_GRUNT)>
        <Description("Процент ручной разработки грунта")>
        <DisplayName("Ручная, %")>
        Property uRGManual As String
            Set(value As String)
                _uRGManual = value
            End Set
            Get
                Return _uRGManual
            End Get
        End Property

        Private _uRGMokr As String
        <Category(CD_RAZR_GRUNT)>
        <Description("Процент мокрого грунта")>
        <DisplayName("Мокрый грунт, %")>
        Property uRGMokr As String
            Set(value As String)
                _uRGMokr = value
            End Set
            Get
                Return _uRGMokr
            End Get
        End Property

        Private _uRGAddParam As RG_ADD_DATA
        <Category(CD_RAZR_GRUNT)>
        <Description("Дополнительные параметры")>
        <DisplayName("Дополнительно")>
        Property uRGAddParam As RG_ADD_DATA
            Set(value As RG_ADD_DATA)
                _uRGAddParam = value
            End Set
            Get
                Return _uRGAddParam
            End Get
        End Property

        Private _uZasPesok As String
        <Category(CD_ZASPKA)>
        <Description("Процент засыпки песком")>
        <DisplayName("Песком, %")>
        Property uZasPesok As String
            Set(value As String)
                _uZasPesok = value
            End Set
            Get
                Return _uZasPesok
            End Get
        End Property

        Private _uZasGruntMestn As String
        <Category(CD_ZASPKA)>
        <Description("Процент засыпки местным грунтом")>
        <DisplayName("Грунтом местн., %")>
        Property uZasGruntMestn As String
            Set(value As String)
                _uZasGruntMestn = value
            End Set
            Get
                Return _uZasGruntMestn
            End Get
        End Property

        ''' <summary>
        ''' The expandable covering data for removal and restoration starts as Nothing, and the grid
        ''' has nothing to expand until an instance is assigned.
        ''' </summary>
        Private _uPokrRazbor As POK_ADD_DATA
        <Category(CD_POKR)>
        <Description("Данные для разбора покрытия")>
        <DisplayName("Разбор")>
        Property uPokrRazbor As POK_ADD_DATA
            Set(value As POK_ADD_DATA)
                _uPokrRazbor = value
            End Set
            Get
                Return _uPokrRazbor
            End Get
        End Property


        Private _uPokrVost As POK_ADD_DATA
        <Category(CD_POKR)>
        <Description("Данные для восстановления покрытия")>
        <DisplayName("Восстановление")>
        Property uPokrVost As POK_ADD_DATA
            Set(value As POK_ADD_DATA)
                _uPokrVost = value
            End Set
            Get
                Return _uPokrVost
            End Get
        End Property

    End Class

    ''' <summary>
    ''' ExpandableObjectConverter lets the grid show this object as a node whose own properties can
    ''' be opened and edited in place.
    ''' </summary>
    <Serializable>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class POK_ADD_DATA
        Inherits sys_filter_propertyBase

        Private _upokTrotar As Double
        <Description("Длина тротуарного покрытия, м.")>
        <DisplayName("Тротуар, м.")>
        Property upokTrotuar As Double
            Set(value As Double)
                _upokTrotar = value
            End Set
            Get
                Return _upokTrotar
            End Get
        End Property


        Private _upokDvor As Double
        <Description("Длина покрытий внутриквартальных проездов, м.")>
        <DisplayName("Дворы, м.")>
        Property upokDvor As Double
            Set(value As Double)
                _upokDvor = value
            End Set
            Get
                Return _upokDvor
            End Get
        End Property

        Private _upokStreet As Double
        <Description("Длина покрытий улиц жилой застройки")>
        <DisplayName("Улицы, м.")>
        Property upokStreet As Double
            Set(value As Double)
                _upokStreet = value
            End Set
            Get
                Return _upokStreet
            End Get
        End Property

        Private _upokRaion As Double
        <Description("Магистральные улицы районного значения")>
        <DisplayName("Магистрали, м.")>
        Property upokRaion As Double
            Set(value As Double)
                _upokRaion = value
            End Set
            Get
                Return _upokRaion
            End Get
        End Property

        Private _pokCustom As POK_CUSTOM
        <Description("Покрытие индивидуальное, м.")>
        <DisplayName("Другое")>
        Property PokCustom As POK_CUSTOM
            Set(value As POK_CUSTOM)
                _pokCustom = value
            End Set
            Get
                Return _pokCustom
            End Get
        End Property

        ''' <summary>
        ''' Returning an empty string leaves the collapsed row blank instead of showing the type
        ''' name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""
        End Function


    End Class


    <Serializable>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class POK_CUSTOM
        Inherits sys_filter_propertyBase


        Private _pokName As String
        <Description("Наименование покрытия")>
        <DisplayName("Наименование")>
        Property pokName As String
            Set(value As String)
                _pokName = value
            End Set
            Get
                Return _pokName
            End Get
        End Property

        Private _pokLen As Double
        <Description("Длина покрыти, м.")>
        <DisplayName("Длина, м.")>
        Property Len As Double
            Set(value As Double)
                _pokLen = value
            End Set
            Get
                Return _pokLen
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return ""
        End Function

    End Class

    ''' <summary>
    ''' All five values are stored as text with no check, so percentages and depths here accept any
    ''' string.
    ''' </summary>
    <Serializable>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class RG_ADD_DATA
        Inherits sys_filter_propertyBase


        Private _rgZalGreyfer As String
        <Description("Глубина разработки грейфером, м.")>
        <DisplayName("глубина грефером, м.")>
        Property rgZalGreyfer As String
            Set(value As String)
                _rgZalGreyfer = value
            End Set
            Get
                Return _rgZalGreyfer
            End Get
        End Property

        Private _rgSkol As String
        <Description("Скол асфальто/бетонного покрытия, м.")>
        <DisplayName("Скол, м.")>
        Property rgSkol As String
            Set(value As String)
                _rgSkol = value
            End Set
            Get
                Return _rgSkol
            End Get
        End Property

        Private _rgZasypkaObrManual As String
        <Description("Обратная засыпка в ручную, %")>
        <DisplayName("Обр. засыпка, %")>
        Property rgZasypkaObrManual As String
            Set(value As String)
                _rgZasypkaObrManual = value
            End Set
            Get
                Return _rgZasypkaObrManual
            End Get
        End Property

        Private _rgDobor As String
        <Description("Добор, %")>
        <DisplayName("Добор, %")>
        Property rgDobor As String
            Set(value As String)
                _rgDobor = value
            End Set
            Get
                Return _rgDobor
            End Get
        End Property

        Private _rgZapas As String
        <Description("Запас земли, %")>
        <DisplayName("Запас земли, %")>
        Property rgZapas As String
            Set(value As String)
                _rgZapas = value
            End Set
            Get
                Return _rgZapas
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return ""
        End Function

    End Class
End Namespace
