' Shared helpers for application start-up settings, the Windows user name, a per-organisation
' server check, folder listing and locale-tolerant string and number parsing. IsCorrectUser
' depends on the OrgID stored by PSM_APP_INIT or SET_INIT_NEW. str_FindAnyStringFromList runs
' Str_FindSubStr for each list entry, and str_GetN builds on IsNumeric and _CDBL.
Imports System.text
Imports System.IO

Namespace Global.psm_atm

    Public Class psm_sys
        ''' <summary>
        ''' Display captions for the kinds of network; TC_NONE and NO_SET are the captions used when
        ''' nothing is chosen.
        ''' </summary>
        Public Const TC_VDP = "Водопровод"
        Public Const TC_KSM = "Бытовая канализация"
        Public Const TC_VDS = "Дождевая канализация"
        Public Const TC_LOT = "Лотковый водосбор"
        Public Const TC_TEL = "Телефонная канализация"
        Public Const TC_TPS = "Теплосеть"
        Public Const TC_ELE = "Сеть электроснабжения от 110 кВ"
        Public Const TC_GAZ = "Газопровод"
        Public Const TC_GNB = "Проект ГНБ"
        Public Const TC_KLL = "Коллектор"
        Public Const TC_MET = "Метрополитен"
        Public Const TC_POS = "Решение ПОС"
        Public Const TC_DRN = "Дренаж"

        Public Const TC_NONE = "(не установлен)"
        Public Const NO_SET = "(не выбранно)"

        Public Shared FOR_LT_VERTION As Boolean = False
        Public Shared DATA_MAKE As String
        Public Shared OrgID As Integer = -2
        Public Shared APP_STAT_WORK As Integer = 0
        Public Shared APP_STAT_TIME As Integer = 1
        Public Shared APP_STAT_DEMO As Integer = 2
        Public Shared Psm_Status As Integer
        Public Shared Sub PSM_APP_INIT(ByVal AppStatus As Integer, ByVal CodeOrganisation As Integer, ByVal acLT_mode As Boolean, ByVal AppDate As String)
            FOR_LT_VERTION = acLT_mode
            DATA_MAKE = AppDate
            Psm_Status = AppStatus
            OrgID = CodeOrganisation
        End Sub

        Public Shared Sub SET_INIT_NEW(ByVal for_ac2007_2007 As Boolean, ByVal dateApp As String) 'ВЫЗОВ ОБЯЗАТЕЛЕН
            ' The first argument is ignored. This always sets demo status, organisation -2 and LT
            ' mode off, so IsCorrectUser then skips its server check.
            PSM_APP_INIT(APP_STAT_DEMO, -2, False, dateApp)
        End Sub
        Public Shared Sub SET_INIT(ByVal fl_2006_2007 As Boolean) 'ВЫЗОВ ОБЯЗАТЕЛЕН
        End Sub
        Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

        Public Shared Function IsCorrectUser() As Integer
            IsCorrectUser = 0
            ' Only organisation 1 is checked. It gets 1 when a fixed network folder is missing or
            ' the check throws, and any nonzero result shows a message box. Every other
            ' organisation gets 0.
            If OrgID = 1 Then
                Try
                    IsCorrectUser = 0
                    Dim strDirectory As String = "\\fileserver.example\common\user_folder\PR_SERVER"
                    Dim blnResult As Boolean = FileIO.FileSystem.DirectoryExists(strDirectory)
                    If Not blnResult Then
                        IsCorrectUser = 1
                    End If
                Catch ex As Exception
                    IsCorrectUser = 1
                End Try
            End If
            If IsCorrectUser <> 0 Then
                MsgBox("Сервер ЗАО ""Образец"" не доступен или не найден.", MsgBoxStyle.OkOnly, "ПС Профиль")
            End If

        End Function

        Public Shared Function sys_Get_Folders(ByVal Path As String) As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            Try
                ' Returns the full paths of the direct subfolders; a missing or unreadable path
                ' gives Nothing instead of an exception.
                sys_Get_Folders = FileIO.FileSystem.GetDirectories(Path)
            Catch ex As Exception
                sys_Get_Folders = Nothing
            End Try
        End Function

        Public Shared Function sys_GetUser()
            Dim ret As Integer
            Dim user As String = New String(Chr(32), 25)
            Dim bufferSize As Integer = 25
            Try
                ret = GetUserName(user, bufferSize)
            Catch ex As Exception
                ' If the API call itself cannot run, the .NET user name is used instead.
                Return Environment.UserName
            End Try
            Try
                ' Cuts the buffer at the first null character. If there is none, InStr returns 0,
                ' Left gets -1 and throws, and "default_user" is returned.
                Return Left(user, InStr(user, Chr(0)) - 1)
            Catch Ex As Exception
                Return "default_user"
            End Try
        End Function

        Public Shared Function sys_GetUserA() As String
            Return CStr(sys_GetUser())
        End Function

        ''' <summary>Functional version of the build; "usb" would mark a build bound to a USB key.</summary>
        Public Const Functional_ver As String = "net"
        ''' <summary>True when the text is a number with a dot or a comma as the decimal mark.</summary>
        Public Shared Function IsNumeric(ByVal val As Object) As Boolean
            If val Is Nothing Then Return False
            Dim d As Double
            ' Invariant culture keeps the result independent of the system locale. Float accepts
            ' surrounding spaces, a sign and an exponent, but not thousands separators.
            Return Double.TryParse(CStr(val).Trim.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
        End Function

        Public Shared Function Str_FindSubStr(ByVal Str As String, ByVal SubStr As String, Optional ByVal modeUp As Boolean = True, Optional ByVal modeFnd As Integer = 0) As Boolean
            '0-в сободном состоянии
            '1-в начале строки
            '2-в конце строки
            If Str Is Nothing Or SubStr Is Nothing Then
                Return False
            End If
            If modeUp Then
                Str = UCase(Str)
                SubStr = UCase(SubStr)
            End If

            Try
                If modeFnd = 0 Then
                    ' Any occurrence shortens the string once it is removed, so a drop in length
                    ' means found. Mode 3 compares whole strings and mode 4 trims only Str. Any
                    ' other mode falls through and returns False.
                    Return (Str.Length > Replace(Str, SubStr, "").Length)
                ElseIf modeFnd = 1 Then
                    Return (Mid(Str, 1, SubStr.Length) = SubStr)
                ElseIf modeFnd = 2 Then
                    ' If SubStr is longer than Str, the start is below 1 and Mid throws, which is
                    ' caught as False.
                    Return (Mid(Str, Str.Length - SubStr.Length + 1, SubStr.Length) = SubStr)
                ElseIf modeFnd = 3 Then
                    Return (Str = SubStr)
                ElseIf modeFnd = 4 Then
                    Return (Trim(Str) = SubStr)

                End If

            Catch Ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function sys_str_GetCountChar(ByVal txt As String, ByVal Ch As String)
            Dim Tmp As String = txt
            Try
                Dim l As Integer = txt.Length
                Tmp = Tmp.Replace(Ch, "")
                ' The length difference is the number of occurrences times the length of Ch:
                ' "a;b;c" with ";" gives 2. A null txt gives 0.
                Return l - Tmp.Length
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Public Shared Function str_FindAnyStringFromList(ByVal sList As String, ByVal fndStr As String, ByVal filterCode As Integer, Optional ByVal delim As String = ";") As Boolean
            Try
                ' CChar keeps only the first character of delim. Blank entries are skipped, and
                ' the entries themselves are not trimmed. The first entry matching fndStr under
                ' filterCode, ignoring case, gives True; when no entry matches, the loop ends and
                ' False is returned.
                Dim lst() As String = sList.Split(CChar(delim))
                For i = 0 To lst.Length - 1
                    If Not (lst(i) Is Nothing) Then
                        If Not (lst(i).Trim = "") Then
                            If Str_FindSubStr(fndStr, lst(i), True, filterCode) Then
                                Return True
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Shared Function str_GetN(ByVal str As String) As Double
            str = Trim(str)
            If IsNumeric(str) Then
                Return _CDBL(str)
            Else
                Dim nstr As String = Nothing
                For i = 0 To str.Length - 1
                    Try
                        ' Collects leading characters while each one alone is numeric. "12.5m"
                        ' stops at "." because a lone dot is not a number, and gives 12.
                        If Not (IsNumeric(str(i))) Then
                            Return _CDBL(nstr)
                        End If
                        nstr = nstr + str(i)
                    Catch ex As Exception

                    End Try

                Next
                Return 0
            End If
        End Function


        Public Shared Function _CDBL(ByVal val As String) As Double
            ' Commas become dots first. If CDbl rejects that under the current culture, dots
            ' become commas and it retries, so either mark parses. A second failure reaches the
            ' caller.
            val = Replace(val, ",", ".")
            Try
                _CDBL = CDbl(val)
            Catch ex As Exception
                val = Replace(val, ".", ",")
                _CDBL = CDbl(val)
            End Try
        End Function


        Public Shared Function isFileType(ByVal s As String, ByVal val As String) As Boolean
            s = UCase(s)
            ' Mid is 1-based, so this compares the last five characters: "report.xlsx" matches
            ' ".xlsx". An s shorter than five characters makes Mid throw.
            isFileType = (Mid(s, s.Length - 4, 5) = val.ToUpper)
        End Function

        Public Shared Function Sys_Str_GetFlagsFromString(ByVal str As String) As Boolean()
            Try
                Dim b() As Boolean
                ReDim b(str.Length - 1)
                For i = 0 To str.Length - 1
                    ' Any character other than "0" is True, so "101" gives True, False, True, and
                    ' Sys_Str_SetFlagsFromString turns that back into "101". An empty string gives
                    ' an empty array, and Nothing gives Nothing.
                    b(i) = Not (str(i) = "0")
                Next
                Return b
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Sys_Str_SetFlagsFromString(ByVal b() As Boolean) As String
            Dim Rstr As String = ""
            Try
                For i = 0 To b.Length - 1
                    Dim S As String = IIf(b(i), "1", "0")
                    Rstr = Rstr & S
                Next
                Return Rstr
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' sdiams is ByRef and is changed for the caller. The count is the removed length divided
        ''' by the length of dia: "100;200;100" with "100" gives 6/3 = 2, and sdiams ends as
        ''' ";200;". Doubled delimiters are collapsed in one pass before dia is removed. An empty
        ''' dia makes Replace throw, so 0 is returned.
        ''' </summary>
        Public Shared Function Str_GetCountDia(ByRef sdiams As String, ByVal dia As String, ByVal delim As String) As Integer
            Try
                Dim l1 = sdiams.Length
                Dim l2 = sdiams.Replace(dia, "").Length
                sdiams = sdiams.Replace(delim & delim, delim)
                Dim l = l1 - l2
                sdiams = sdiams.Replace(dia, "")
                Return l / dia.Length
            Catch ex As Exception
                Return 0
            End Try
        End Function
    End Class

End Namespace
