' Holds the field-level state of the main window: caption strings for context-menu items, view and
' mouse state for several drawing surfaces, off-screen bitmaps, selection and editing flags, and
' Win32 declarations for layered-window transparency. The fields carry values between the form's
' members, so what a field means at a given moment depends on which member last wrote it. Fields
' declared with Dim are private to the class, while Public ones can be changed from outside the
' form. Reference-typed fields start as Nothing, and value-typed ones start at zero or False,
' until they are first assigned.
Imports Microsoft.Win32


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer-pattern container for non-visual components owned by the form; it stays Nothing
    ''' until something creates it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses in the class attach to these controls' events, and assigning
    ''' a new control to the field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents mnuDrawSecToDWG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnMonit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton31 As System.Windows.Forms.ToolStripButton

    ''' <summary>
    ''' Flags for SetLayeredWindowAttributes: 1 applies the colour key and 2 applies the alpha byte.
    ''' They can be OR'd to 3 to apply both at once.
    ''' </summary>
    Private Const LWA_COLORKEY As Integer = 1
    Private Const LWA_ALPHA As Integer = 2
    ''' <summary>
    ''' Index -20 makes GetWindowLong and SetWindowLong read or write the extended window style
    ''' rather than the normal one.
    ''' </summary>
    Private Const GWL_EXSTYLE As Integer = -20
    ''' <summary>
    ''' Equals &amp;H80000. The layered bit has to be OR'd into the extended style before
    ''' SetLayeredWindowAttributes has any effect: read the style, OR in this bit, then write it
    ''' back. For example, &amp;H100 Or &amp;H80000 gives &amp;H80100.
    ''' </summary>
    Private Const WS_EX_LAYERED As Integer = 524288
    ''' <summary>
    ''' Caption for the choice that covers every network.
    ''' </summary>
    Private Const TC_ALL As String = "Все сети"
    ''' <summary>
    ''' Captions for context-menu items. The delete group and the copy group below use identical
    ''' texts, so an item found by its caption alone cannot be told apart between the two menus.
    ''' </summary>
    Private Const NameMenu_Cover_COL As String = "Плита перекрытия"
    Private Const NameMenu_Cover_GAZ As String = "Ковер газовый"
    Private Const NameMenu_Luk_resht As String = "Люк, решётка"
    Private Const NameMenu_Plit_Opor As String = "Опорная плита"
    Private Const NameMenu_Plit_Lest As String = "Лестница"
    Private Const NameMenu_Kolco_Gor As String = "Кольца горловины"
    Private Const NameMenu_Colod_Typ As String = "Элемент для сборки"
    Private Const NameMenu_Solut_Typ As String = "Типовые решения"
    Private Const NameMenu_Colod_Lot As String = "Лотковая чаша"
    Private Const NameMenu_Colod_Dno As String = "Днище"
    Private Const NameMenu_Colod_Kol As String = "Кольца для колодца"
    Private Const NameMenu_Colod_CPY As String = "Копировать"
    Private Const NameMenu_Colod_INS As String = "Вcтавить"
    Private Const NameMenu_Colod_CLR As String = "Удалить"
    Private Const NameMenu_Colod_CLR_ESEL As String = "Выбранный элемент: "
    Private Const NameMenu_Colod_CLR_ELUK As String = "Элементы покрывной части"
    Private Const NameMenu_Colod_CLR_GORL As String = "Элементы горловины"
    Private Const NameMenu_Colod_CLR_BODY As String = "Элементы камеры колодца"
    Private Const NameMenu_Colod_CLR_ELOT As String = "Элементы лотковой части"
    Private Const NameMenu_Colod_CLR_EALL As String = "Все элементы"
    Private Const NameMenu_Colod_CPY_ELUK As String = "Элементы покрывной части"
    Private Const NameMenu_Colod_CPY_GORL As String = "Элементы горловины"
    Private Const NameMenu_Colod_CPY_BODY As String = "Элементы камеры колодца"
    Private Const NameMenu_Colod_CPY_ELOT As String = "Элементы лотковой части"
    Private Const NameMenu_Colod_CPY_EALL As String = "Все элементы"
    Private Const NameMenu_Colod_PES As String = "Песчаное основание"
    Private Const NameMenu_Sdvig_kry As String = "Со смещением"
    Private Const NameMenu_rect_resh As String = "Под решётку"
    Private Const NameMenu_Make_Gorlo_K7 As String = "Подбирать кольца К-7"
    Private Const NameMenu_Make_Gorlo_K8 As String = "Подбирать кольца К-8"
    Private Const NameMenu_CopySol_Left As String = "Копировать влево"
    Private Const NameMenu_CopySol_Right As String = "Копировать вправо"
    Private Const NameMenu_CopySol_ToBase As String = "Добавить в базу решений"
    Private Const NameMenu_CreatorCl As String = "Перенос решения ..."
    Private Const NameMenu_Colod_Rot As String = "Повернуть колодец"


    Public load_C As Integer
    Public Specif_Global_Num_Categoty As Integer

    ''' <summary>
    ''' Class-level Dim fields are Private, and Boolean ones start as False.
    ''' </summary>
    Dim Opt_Update As Boolean
    Dim Opt_Update_Plan_ As Boolean


    'Присуствие панелей и тулбаров в общем списке
    Public FlFirstDraw As Boolean 'Нужно перерисовать в тиймере
    Public FromExeLoad As Boolean

    'Любые значения не в форме  и не в заголовках
    Public gHtxt As Double
    Public mas_Global As Double
    Dim mSec As Double
    Dim mp As Double
    Dim k As Double
    Public X_FIX As Double


    '___________________________

    Dim ModeMove As Integer
    Dim DestLen As Double
    Dim Color_Marker As Pen
    Dim Santimetrovka As Boolean
    Dim SecSelectNameParam As String
    Dim DY_move As Double
    Dim MAX_AXE_X As Integer
    Dim FocusedPLan As Boolean
    Dim OldInterval As Integer
    Dim CanCopyTrb As Boolean 'Флаг кангла по тербронированию копирования пикетов при добавлении трубного участка
    Dim flLineykaStart As Boolean
    Public At As Integer
    Dim ActiveCommIndex As Integer
    Dim ActiveIndTRect As Integer
    Dim OldPntPixel As Point
    Dim CanFndTruba As Boolean
    Dim RectRef As List(Of RT)
    Dim BuffActiveIndexTrassa As Integer
    ''' <summary>
    ''' In VB.NET the As String clause applies to every name in the list, so TP is a String as well.
    ''' </summary>
    Dim TP, ActiveCAT As String
    Dim LastFolder As String
    Dim NumGr As Integer
    Dim defTExtVin As String

    Public LastLocationForm As Point
    Dim activeIndexNode As Integer


    ''' <summary>
    ''' All four names are typed Font, and each is Nothing until a font is assigned to it.
    ''' </summary>
    Public gkfnt, gkfnt_mini, gkfntIND, gkfnt_MIP As Font

    Dim FL_MILTI_SELECT As Boolean
    Dim ST_MILTI_INDEX As Integer
    Dim EN_MILTI_INDEX As Integer

    Dim flStartMove As Boolean

    Dim CanScale As Boolean

    Dim FL_UPDT_AXE As Boolean
    Dim FL_UPDT_TRG As Boolean
    Dim FL_UPDT_CMM As Boolean

    Dim FL_COPY_SEC As Boolean

    Dim CanSelectPrObj As Boolean
    Dim CanMovePrObj As Boolean

    Dim PntGetMouse As Point

    ''' <summary>
    ''' Positions are kept in two forms, as integer Point values and as psm_knl piket values. Fields
    ''' ending in P or Sec repeat the same set of types.
    ''' </summary>
    Dim realGetMouse As psm_knl.psm_Kernel.piket
    Dim PntMouse As Point
    Dim PntMouseP As Point
    Dim PntCentr As Point
    Dim PntCentrP As Point
    Dim PntCentrSec As Point
    Dim PntOldCentr As Point
    Dim PntOldCentrP As Point
    Dim WH As Point
    Dim WHP As Point
    Dim WHSEC As Point

    Dim PntCentrImage As psm_knl.psm_Kernel.piket
    Dim PntCentrImageP As psm_knl.psm_Kernel.piket
    Dim PntCentrImageSec As psm_knl.psm_Kernel.piket
    Public realPnt As psm_knl.psm_Kernel.piket
    Dim realPntP As psm_knl.psm_Kernel.piket
    Dim SelectPrObject As psm_knl.psm_Kernel.Communic

    'Общие размеры проекта по Y
    '_____________________________

    Dim Project_Get_LeftAxeY As Double
    Dim Project_Get_RightAxeY As Double
    '_____________________________

    Dim Project_Get_KamY As Double
    Dim ScaleDelta As Integer
    Dim CurrentProjectH As psm_knl.psm_Kernel.piket

    'линеечка - это объект показывающий глубину и состояние точки на оси
    Dim pLineyka As psm_knl.psm_Kernel.piket
    Dim oldlineyka As psm_knl.psm_Kernel.piket
    Dim VinMoveMode As Integer

    'Новая прорисовка панелей на форме
    Public okMid As Boolean
    Dim GetVin As Boolean
    Dim VinDmove As psm_knl.psm_Kernel.piket
    Dim DinamicUG As Integer
    Dim FlSetUG As Boolean
    Dim FLMoveStUG As Boolean
    Dim flactiveTrg As Boolean

    'Флаги клавиши
    Dim FL_PRESS_CTRL As Boolean
    Dim FL_PRESS_LEFT As Boolean
    Dim FL_PRESS_RIGHT As Boolean

    Dim TrsRefID As String
    Dim L_Find_PntColZemMarker As psm_knl.psm_Kernel.piket
    Dim R_Find_PntColZemMarker As psm_knl.psm_Kernel.piket
    Dim Find_Edit_TrbByCol As psm_knl.psm_Kernel.Communic

    Dim PLits_Menu As ContextMenuStrip

    Dim RegionFillPlit As Boolean

    'запись активного сечения 
    'Администрирвание 
    Dim Flag_select_interval As Integer

    'Прорисовка на форме
    Dim EditLeft As TextBox
    Dim EditRight As TextBox

    Dim ActiveSecTrb_ As psm_knl.psm_uni_Sec.SecTruba
    Dim ActiveSecTrbFlag As Boolean

    Dim Flag_Set_EditText As Boolean

    Dim DiamsMenu As ContextMenuStrip

    Public Flag_find_colodec As Integer
    Public Rect_Col As psm_knl.psm_Kernel.piket

    Dim ColodecMenu As ContextMenuStrip
    Dim active_Truba As psm_knl.psm_Kernel.Communic
    ''' <summary>
    ''' Bitmaps hold GDI resources, so replacing one without disposing the previous instance keeps
    ''' that memory until the garbage collector frees it.
    ''' </summary>
    Dim BiClrProfil As Bitmap
    Dim BiClrPlan As Bitmap

    ''' <summary>
    ''' Declared without New, so this field is Nothing until a list is assigned, and calling Add on
    ''' it before then throws NullReferenceException. The same applies to the other List fields in
    ''' the class.
    ''' </summary>
    Public BuferMamerials As List(Of psm_knl.psm_Kernel.Colodec_Izdelie)
    'Текущий буфер изделий


    '____________________________
    ' Вывод графики
    '_______________________
    Dim BitmProfil As Bitmap
    Dim BitmPlan As Bitmap
    Dim BitmMaket As Bitmap

    'Работа по построению профиля в клиентской области 
    '_______________
    Dim vRect As psm_knl.psm_Kernel.piket
    Dim ActTrgAngeles As List(Of String)
    Dim Coltrb2 As psm_knl.psm_Kernel.Communic
    Dim propGr As Graphics

    Dim DescrSel As DescriptorSelect

    Dim SL As psm_knl.psm_uni_Sec.psm_Universal_Sec
    Dim SR As psm_knl.psm_uni_Sec.psm_Universal_Sec


    Dim SecL As psm_knl.psm_uni_Sec.psm_Universal_Sec
    Dim SecR As psm_knl.psm_uni_Sec.psm_Universal_Sec

    Dim VertexTrg As psm_knl.psm_Kernel.piket
    Dim CanVertexEditRef As Boolean
    Dim StartPlanMove As Boolean
    Dim GetPlanPointStartMove As Point


    Dim BUF_HPANEL As Integer


    Dim PolyGR As psm_knl.psm_Kernel.piket

    Dim SelTrg As psm_knl.psm_Kernel.piket
    Dim SelPik As psm_knl.psm_Kernel.piket

    '______________________________________
    ' Добавление нового колодца
    '___________________________________

    Public insertWithCol As Boolean
    Dim OnLineyka As Boolean
    Public CanPrint As Boolean
    Public CanPrintPlan As Boolean
    Public ReCalc_All As Boolean

    Dim ManagerFlag As Boolean
    Dim CurrState As Boolean

    Dim SecSelect_TCount As Integer

    Public bufComm As psm_knl.psm_Kernel.Communic
    Dim BufLastPov As psm_knl.psm_Kernel.ObjPoverh
    Dim Tabls As psm_knl.psm_Kernel.Col_Tabs
    Public _pos_show As Boolean
    Dim FL_USER_SELECT As Boolean


    ''' <summary>
    ''' SelectUserPrObjs uses the one-based VB Collection, unlike the zero-based List fields.
    ''' EditorObjs is an array that stays Nothing until ReDim or an assignment gives it a size.
    ''' </summary>
    Dim SelectUserPrObjs As Collection
    Public EditorObjs() As psm_knl.psm_Kernel.EditorCommunic


    '________________________________________________
    Public isRemoteActiveTrassa As Boolean
    '________________________________________________

    ' Режимы эффекта высвечивания
    ' панели "Документов в папке" на закладке дерева сечений.
    '________________________________
    Dim TreeBackColorBuf As Color

    ''' <summary>
    ''' The ANSI entry points are enough here because only integers pass through these calls, and
    ''' the style is handled as a 32-bit Integer.
    ''' </summary>
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    ''' <summary>
    ''' bAlpha runs from 0 (fully transparent) to 255 (opaque) and takes effect when dwFlags
    ''' includes LWA_ALPHA. crKey is a colour whose pixels become transparent when LWA_COLORKEY is
    ''' set. For example, alpha 128 with flag 2 draws the window at about half opacity.
    ''' </summary>
    Private Declare Function SetLayeredWindowAttributes Lib "user32" (ByVal hWnd As IntPtr, ByVal crKey As Integer, ByVal bAlpha As Byte, ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' Returns the handle of the calling thread's active window as an Integer, or zero when that
    ''' thread has no active window.
    ''' </summary>
    Private Declare Function GetActiveWindow Lib "user32" () As Integer


End Class
