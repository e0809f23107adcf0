' Shared helpers for the application: it keeps start-up state (status, organisation code, mode
' flag and date) in shared fields and reads the Windows user name. It also holds string utilities
' for substring matching, character counting, list lookup, number parsing and flag strings.
' PSM_APP_INIT or SET_INIT_NEW should run first, because IsCorrectUser decides from OrgID whether
' to check anything. Str_FindSubStr is the matching core that str_FindAnyStringFromList reuses,
' and str_GetN relies on _CDBL. Nested serializable point, key/value and string-list classes sit
' at the end.
Imports System
Imports System.Drawing.Rectangle
Imports System.Math
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Public Class psm_sys
    ' константы 
    '------------------------------------------------------------------------
    ' VDP - водопровод, KSM - канализация, VDS - водосток, TEL - телефон
    '------------------------------------------------------------------------
    Public Const TC_VDP As String = "Водопровод"
    Public Const TC_KSM As String = "Бытовая канализация"
    Public Const TC_VDS As String = "Дождевая канализация"
    Public Const TC_LOT As String = "Лотковый водосбор"
    Public Const TC_TEL As String = "Телефонная канализация"
    Public Const TC_TPS As String = "Теплосеть"
    Public Const TC_ELE As String = "Сеть электроснабжения от 110 кВ"
    Public Const TC_GAZ As String = "Газопровод"
    Public Const TC_GNB As String = "Проект ГНБ"
    Public Const TC_KLL As String = "Коллектор"
    Public Const TC_MET As String = "Метрополитен"
    Public Const TC_POS As String = "Решение ПОС"
    Public Const TC_DRN As String = "Дренаж"
    Public Const TC_NONE As String = "(не установлен)"
    Public Const NO_SET As String = "(не выбранно)"
    ' DLL импорт
    ' получаем юзер-нейм для ПК
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer
    ''' <summary>
    ''' Start-up state: PSM_APP_INIT overwrites these fields, so their initial values hold only
    ''' until it runs.
    ''' </summary>
    Public Shared FOR_LT_VERTION As Boolean = False
    Public Shared OrgID As Integer = 112
    ''' <summary>
    ''' Codes for Psm_Status: 0 for work, 1 for time and 2 for demo; they are shared fields, not
    ''' constants.
    ''' </summary>
    Public Shared APP_STAT_WORK As Integer = 0
    Public Shared APP_STAT_TIME As Integer = 1
    Public Shared APP_STAT_DEMO As Integer = 2
    ' dets
    Public Shared DATA_MAKE As String
    Public Shared Psm_Status As Integer
    ''' <summary>
    ''' Copies its four arguments into the shared fields and does no checking.
    ''' </summary>
    Public Shared Sub PSM_APP_INIT(ByVal AppStatus As Integer, ByVal CodeOrganisation As Integer, _
                                   ByVal acLT_mode As Boolean, ByVal AppDate As String)
        FOR_LT_VERTION = acLT_mode
        DATA_MAKE = AppDate
        Psm_Status = AppStatus
        OrgID = CodeOrganisation
    End Sub
    ''' <summary>
    ''' Always starts in demo status with organisation -2 and the mode flag False; for_ac2007_2007
    ''' is not used, and only dateApp is passed on.
    ''' </summary>
    Public Shared Sub SET_INIT_NEW(ByVal for_ac2007_2007 As Boolean, ByVal dateApp As String)
        PSM_APP_INIT(APP_STAT_DEMO, -2, False, dateApp)
    End Sub
    Public Shared Sub SET_INIT(ByVal fl_2006_2007 As Boolean)
    End Sub
    ''' <summary>
    ''' Returns 0 or 1. Only organisations 1 and 111 are checked: 1 means a fixed directory is
    ''' missing or the check threw. Any other OrgID, such as the default 112 or -2 from
    ''' SET_INIT_NEW, returns 0 at once.
    ''' </summary>
    Public Shared Function IsCorrectUser() As Integer
        IsCorrectUser = 0
        If OrgID = 1 Or OrgID = 111 Then
            Dim mfl As Boolean
            Dim DFL As String
            Try
                IsCorrectUser = 0
                DFL = "C:\Program Files\Autodesk\AutoCAD 2015\\prof"
                mfl = FileIO.FileSystem.DirectoryExists(DFL)
                If mfl = False Then IsCorrectUser = 1
            Catch ex As Exception
                IsCorrectUser = 1
            End Try
        End If
        ' The message box appears only on a result of 1, so the caller gets both the code and a
        ' visible notice.
        If IsCorrectUser <> 0 Then
            MsgBox("Сервер ЗАО ""Альфа"" не доступен или не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
        End If
    End Function
    ''' <summary>
    ''' Returns the full paths of the subfolders, or Nothing when the path is missing or unreadable,
    ''' so callers must test for Nothing.
    ''' </summary>
    Public Shared Function sys_Get_Folders(ByVal Path As String) As ReadOnlyCollection(Of String)
        Try
            sys_Get_Folders = FileIO.FileSystem.GetDirectories(Path)
        Catch ex As Exception
            sys_Get_Folders = Nothing
        End Try
    End Function
    ' получаем имя пользователя в ПК
    Public Shared Function sys_GetUser()
        ' GetUserNameA writes the name into this 25-character buffer and ends it with Chr(0);
        ' lSize passes the buffer size in by reference.
        Dim sBuffer As New String(" ", 25)
        Dim lResult As Integer
        Dim lSize As Integer = 25
        Try
            lResult = GetUserName(sBuffer, lSize)
        Catch ex As Exception
            ' If the native call itself fails, the .NET user name is used instead.
            Return Environment.UserName
        End Try
        Try
            ' Keeps the text before the first Chr(0). If the buffer has no Chr(0), InStr gives 0,
            ' Left gets -1 and throws, and "default_user" is returned.
            sys_GetUser = Strings.Left(sBuffer, InStr(sBuffer, Chr(0)) - 1)
        Catch ex As Exception
            sys_GetUser = "default_user"
        End Try
    End Function
    ''' <summary>Functional version of the build; "usb" would mark a build bound to a USB key.</summary>
    Public Const Functional_ver As String = Global.psm_atm.psm_sys.Functional_ver
    ''' <summary>True when the text is a number with a dot or a comma as the decimal mark.</summary>
    Public Shared Function IsNumeric(ByVal val As Object) As Boolean
        Return Global.psm_atm.psm_sys.IsNumeric(val)
    End Function
    Public Shared Function Str_FindSubStr(ByVal Str As String, ByVal SubStr As String, Optional ByVal modeUp As Boolean = True, _
                                          Optional ByVal modeFnd As Integer = 0) As Boolean
        'modeFND - метод поиска подстроки
        ' 0 - содержит SubStr в Str
        ' 1 - Str начинается с SubStr
        ' 2 - содержит substr Substr конц.
        ' 3 - содержит substr равна Str
        ' 4 - после Trim равна Str
        If Str Is Nothing Or SubStr Is Nothing Then
            Str_FindSubStr = False
            Exit Function
        End If
        If modeUp Then Str = UCase(Str)
        If modeUp Then SubStr = UCase(SubStr)
        Try
            ' Contains-test: removing every SubStr makes the string shorter only if SubStr occurs
            ' at least once.
            If modeFnd = 0 Then Str_FindSubStr = (Str.Length > Replace(Str, SubStr, "").Length)
            If modeFnd = 1 Then Str_FindSubStr = (Mid(Str, 1, SubStr.Length) = SubStr)
            ' If SubStr is longer than Str, Mid gets a start below 1 and throws, and the Catch
            ' returns False.
            If modeFnd = 2 Then Str_FindSubStr = (Mid(Str, Str.Length - SubStr.Length + 1, SubStr.Length) = SubStr)
            If modeFnd = 3 Then Str_FindSubStr = (Str = SubStr)
            If modeFnd = 4 Then Str_FindSubStr = (Trim(Str) = SubStr)
        Catch ex As Exception
            Str_FindSubStr = False
        End Try
    End Function
    ''' <summary>
    ''' Counts removed characters, so a multi-character Ch gives occurrences times its length:
    ''' "ab-ab" with "ab" gives 4. A Nothing txt gives 0.
    ''' </summary>
    Public Shared Function sys_str_GetCountChar(ByVal txt As String, ByVal Ch As String)
        Dim buf As String = txt
        Try
            Dim s As Integer = txt.Length
            buf = buf.Replace(Ch, "")
            sys_str_GetCountChar = s - buf.Length
        Catch ex As Exception
            sys_str_GetCountChar = 0
        End Try
    End Function
    ''' <summary>
    ''' Splits sList on the first character of delim and skips blank items. It returns True for the
    ''' first item that matches fndStr under Str_FindSubStr mode filterCode, ignoring case. Items
    ''' are not trimmed, so spaces around them must match too. Example: "ГАЗ;ВОД" with "газопровод"
    ''' and mode 1 gives True.
    ''' </summary>
    Public Shared Function str_FindAnyStringFromList(ByVal sList As String, ByVal fndStr As String, _
                                                     ByVal filterCode As Integer, _
                                                     Optional ByVal delim As String = ";") As Boolean
        Try
            Dim cds() As String = sList.Split(CChar(delim))
            For i As Integer = 0 To cds.Length - 1
                If Not cds(i) Is Nothing Then
                    If (cds(i).Trim <> "") Then
                        If Str_FindSubStr(fndStr, cds(i), True, filterCode) = True Then
                            Return True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function
    ' выделяем первое числовое значение в строке 999[999]
    Public Shared Function str_GetN(ByVal str As String) As Double
        str = Trim(str)
        ' A fully numeric string is converted whole. Otherwise the leading numeric characters are
        ' collected: "150x200" gathers "150", stops at "x" and returns 150.
        If IsNumeric(str) Then Return _CDBL(str)
        Dim reStr As String = Nothing
        For i As Integer = 0 To str.Length - 1
            Try
                If Not IsNumeric(str(i)) Then Return _CDBL(reStr)
                reStr = reStr + CStr(str(i))
            Catch ex As Exception
            End Try
        Next
        ' Reached only when no character stopped the loop.
        Return 0
    End Function
    ''' <summary>
    ''' Tries the value with a dot as the decimal mark, then with a comma. This way "2,5" and "2.5"
    ''' both parse under either regional setting; if both tries fail, the exception reaches the
    ''' caller.
    ''' </summary>
    Public Shared Function _CDBL(ByVal val As String) As Double
        Dim v As String = Replace(val, ",", ".")
        Try
            Return CDbl(v)
        Catch ex As Exception
            v = Replace(val, ".", ",")
            Return CDbl(v)
        End Try
    End Function
    Public Shared Function isFileType(ByVal s As String, ByVal val As String) As Boolean
        s = UCase(s)
        ' Compares the last five characters, ignoring case, to val, such as ".DWG". For strings
        ' shorter than five characters, Mid gets a start below 1 and throws.
        Return (Mid(s, s.Length - 4, 5) = val.ToUpper)
    End Function
    Public Shared Function Sys_Str_GetFlagsFromString(ByVal str As String) As Boolean()
        Try
            ' Each character other than "0" becomes True: "1020" gives True, False, True, False.
            ' An empty string gives an empty array, and Nothing gives Nothing.
            Dim Rez(str.Length - 1) As Boolean
            For i As Integer = 0 To str.Length - 1
                Rez(i) = (CStr(str(i)) <> "0")
            Next
            Return Rez
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inverse of Sys_Str_GetFlagsFromString. It writes only "1" or "0", so "1020" read and written
    ''' back becomes "1010".
    ''' </summary>
    Public Shared Function Sys_Str_SetFlagsFromString(ByVal b() As Boolean) As String
        Dim reStr As String = ""
        Try
            For i As Integer = 0 To b.Length - 1
                Dim s As String = CStr(IIf(b(i) = True, "1", "0"))
                reStr = reStr + s
            Next
            Return reStr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' sdiams is changed for the caller. Example: "100;150;100" with dia "100" matches two whole
    ''' items, so it returns 2 and leaves ";150;". An empty dia returns 0.
    ''' </summary>
    Public Shared Function Str_GetCountDia(ByRef sdiams As String, ByVal dia As String, ByVal delim As String) As Integer
        Try
            If dia = "" Then Return 0
            ' Doubled delimiters are collapsed once before splitting, and sdiams keeps this change
            ' even when nothing matches. Because replacement does not overlap, ";;;" becomes ";;".
            sdiams = sdiams.Replace(delim + delim, delim)
            Dim parts() As String = sdiams.Split(New String() {delim}, StringSplitOptions.None)
            Dim N As Integer = 0
            For i As Integer = 0 To parts.Length - 1
                ' Both sides are trimmed, so " 100" matches "100". A matched item is blanked
                ' rather than removed, so the delimiters stay in place.
                If parts(i).Trim() = dia.Trim() Then
                    parts(i) = ""
                    N += 1
                End If
            Next
            sdiams = String.Join(delim, parts)
            Return N
        Catch ex As Exception
            Return 0
        End Try
    End Function
    <Serializable()> _
    Private Class psm_point2d
        Private px As Double
        Private py As Double
        Public mode As Boolean
        Public Property x() As Double
            Get
                Return px
            End Get
            Set(ByVal value As Double)
                px = value
            End Set
        End Property
        Public Property y() As Double
            Get
                Return py
            End Get
            Set(ByVal value As Double)
                py = value
            End Set
        End Property
        Public _H1 As String = "нет значения"
        Public _H2 As String = ""
        Public Function FX(Optional ByVal Frm As String = "000.00") As String
            ' Formats with the given pattern and then turns a comma into a dot, so 5.5 gives
            ' "005.50" under any regional setting.
            FX = Format(px, Frm)
            FX = Replace(FX, ",", ".")
        End Function
        Public Function FY(Optional ByVal frm As String = "000.00") As String
            FY = Format(py, frm)
            FY = Replace(FY, ",", ".")
        End Function
        Public Const F_PIK = "000.00"
        Public Sub New()

        End Sub
        Public Sub New(ByVal newx As Double, ByVal newy As Double)
            px = newx
            py = newy
        End Sub
    End Class
    <Serializable()> _
    Private Class psmPoint3d : Inherits psm_point2d
        Private _z As Double
        Public Sub New()

        End Sub
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            MyBase.New(x, y)
            _z = z
        End Sub
        Public Property z() As Double
            Get
                Return _z
            End Get
            Set(ByVal value As Double)
                _z = value
            End Set
        End Property
        Public Function FZ(Optional ByVal frm As String = "000.00") As String
            FZ = Format(z, frm)
            FZ = Replace(FZ, ",", ".")
        End Function
    End Class
    <Serializable()> _
    Private Class Dict
        Private _Key As String
        Private _Value As String
        Public Property Key() As String
            Get
                Return _Key
            End Get
            Set(ByVal value As String)
                _Key = value
            End Set
        End Property
        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal value As String)
                _Value = value
            End Set
        End Property
        Public Sub New()

        End Sub
        Public Sub New(ByVal nKey As String, ByVal nVal As String)
            _Key = nKey
            _Value = nVal
        End Sub
    End Class
    <Serializable()> _
    Private Class Dicts : Inherits List(Of String)
        Private _unic As Boolean
        Private _none As Boolean
        Public Function getDict(ByVal index As Integer) As Dict
            Try
                ' Splits on the colon and keeps only the first two parts, so "a:b:c" gives key "a"
                ' and value "b". An item with no colon, or a bad index, gives Nothing.
                Return New Dict(Me.Item(index).Split(Chr(58))(0), Me.Item(index).Split(Chr(58))(1))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Property none() As Boolean
            Get
                Return _none
            End Get
            Set(ByVal value As Boolean)
                _none = value
            End Set
        End Property
        Public Property unic() As Boolean
            Get
                Return _unic
            End Get
            Set(ByVal value As Boolean)
                _unic = value
            End Set
        End Property
        ''' <summary>
        ''' Shadows List.Add only for calls made through a Dicts reference. A call through a List(Of
        ''' String) reference reaches the base Add and skips both checks.
        ''' </summary>
        Overloads Sub Add(ByVal item As String)
            If _none Then
                If Trim(item) = "" Then Exit Sub
            End If
            If unic Then
                ' The duplicate test uses IndexOf, an exact, case-sensitive comparison of the
                ' untrimmed text.
                If Me.IndexOf(item) = -1 Then
                    MyBase.Add(item)
                End If
            Else
                MyBase.Add(item)
            End If
        End Sub
        Public Sub New()

        End Sub
        Public Sub New(ByVal nUnic As Boolean)
            _unic = nUnic
        End Sub
    End Class

End Class
