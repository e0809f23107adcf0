' Shared helpers that the rest of the program calls for paths, file loading, parsing of label text
' into descrH values, drawing colors and small geometry. Paths start either at the executing
' assembly's folder, reduced by sys_GetAppPathWork, or at psmSettings.ROOT_PUBLIC_SERVER followed
' by a ZakName or CURR_PLAN_ZAKAZ folder and OrgID. Most loaders read a file as code page 1251
' text and pass it to the target type's FromXmlString. On failure they return a fresh default
' object instead of throwing. The parsing helpers form a chain: str_GetH clears a piket,
' Str_GetPikets splits the text into two parts, and Str_GetPiketH reads each part into a descrH.
' The global psmSettings is the state most members read, so it must hold a loaded Settings before
' the color, rounding, server-path and statistics helpers run, because several of them dereference
' it without a check.
Imports psm_acd_constructor

Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.utils
Imports obmevel.psm_knl.userStat
Imports obmevel.psm_knl.psm_Global
Imports psm_acad_Global
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_acad_Types
Imports psm_atm.psm_sys
Imports psm_atm.psm_constants
Imports psm_u_data
Imports System.IO
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Runtime
Imports System.Runtime.CompilerServices

''' <summary>
''' Every member is Shared except GetDxDyByLenHorda and GetLenArcByHorda, which need an instance.
''' The class also nests a progress helper and the two structures that PIKET_GET_ABC returns.
''' </summary>
Public Class psm_function_system

#Region "api function"

    ''' <summary>
    ''' The desktop window handle comes back as an Integer rather than an IntPtr.
    ''' </summary>
    Public Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As Integer

    ''' <summary>
    ''' The caller supplies a preallocated String buffer and its capacity in nSize; GetUserNameA
    ''' fills the buffer and updates nSize through ByRef.
    ''' </summary>
    Public Declare Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

    ''' <summary>
    ''' Uses the same buffer protocol as GetUserName; sys_GetComputerA passes a 25-character buffer
    ''' and cuts the name at the terminating null.
    ''' </summary>
    Public Declare Function GetComputerName Lib "Kernel32.dll" Alias "GetComputerNameA" (ByVal lpBuffer As String, ByRef lpnSize As Integer) As Boolean

    ''' <summary>
    ''' SetLastError lets Marshal.GetLastWin32Error report the reason after a failed call, and the
    ''' IntPtr handles keep the declaration valid in 32- and 64-bit processes.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    End Function
#End Region
    ''' <summary>
    ''' Reads a value with ReadHash from RESOURCES\psm.stb under the work path and compares it with
    ''' SRV_OTV. A match returns 77 and anything else returns 0, the default of retHash.
    ''' </summary>
    Public Shared Function ControlHash() As Integer
        Dim retHash As Integer
        Dim FileName As String = sys_GetAppPathWork(True) & "\RESOURCES\psm.stb"
        ' An empty SRV_OTV returns 0 before the file is read.
        If SRV_OTV = "" Then Return 0


        If ReadHash(FileName) = SRV_OTV Then


            Return 77
        End If

        Return retHash
    End Function
    ''' <summary>
    ''' Creates the folder, with any missing parents, only when the name contains neither "не
    ''' найден" (checked by Str_FindSubStr) nor "НЕ ВЫБРАН" (checked on the upper-cased name), so a
    ''' path built from either text never reaches the disk. An existing folder is left as it is.
    ''' </summary>
    Public Shared Sub PSM_CREATE_DIRECTORY(Name As String)
        If Not Str_FindSubStr(Name, "не найден", True) Then
            If Name.ToUpper.IndexOf("НЕ ВЫБРАН") = -1 Then
                FileIO.FileSystem.CreateDirectory(Name)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Supplies the value written on failure, for example by StdVal_SetHval when the input is not a
    ''' number. If psmSettings is Nothing, reading BAD_VAL throws and -999 is returned instead.
    ''' </summary>
    Public Shared Function HErrVAl() As Integer
        Try

            Return psmSettings.BAD_VAL
        Catch ex As Exception
            Return -999
        End Try
    End Function
    ''' <summary>
    ''' Fills a 25-character space buffer through GetComputerName, with iLen passing that capacity
    ''' ByRef. If the call itself throws, Environment.MachineName is returned.
    ''' </summary>
    Public Shared Function sys_GetComputerA() As String
        Dim szobjName As String = New String(CChar(" "), 25)
        Dim Rezult As Integer
        Dim iReturn As String
        Dim iLen As Integer
        iLen = 25
        Try
            Rezult = -GetComputerName(szobjName, iLen)
        Catch ex As Exception
            Return Environment.MachineName
        End Try
        Try
            ' The name ends at the first null character. If the buffer holds none, InStr gives 0,
            ' Left gets -1 and throws, and "default_comp" is returned.
            iReturn = Left(szobjName, InStr(szobjName, vbNullChar) - 1)
        Catch ex As Exception
            iReturn = "default_comp"
        End Try
        Return iReturn
    End Function
    ''' <summary>
    ''' Keeps the caller's bitmap variable at the requested size. It creates b when b is Nothing,
    ''' replaces b when the width or height differ, and otherwise reuses b with its current pixels.
    ''' The result is True when b ends up set.
    ''' </summary>
    Public Shared Function CreateOrGetBitmap(ByRef b As Bitmap, ByVal SZ As Point) As Boolean
        Try
            ' Only when both sizes are zero or negative does this line return False. A single
            ' non-positive size reaches the Bitmap constructor, which throws, and the Catch then
            ' returns False.
            If SZ.X <= 0 And SZ.Y <= 0 Then Return False
            If b Is Nothing Then
                b = New Bitmap(SZ.X, SZ.Y)
                Return b IsNot Nothing
            Else
                ' The old bitmap is disposed before it is replaced, which releases its GDI
                ' resources. Because b is cleared first, a failing constructor leaves the caller's
                ' variable as Nothing and the method returns False.
                If (b.Width <> SZ.X Or b.Height <> SZ.Y) Then
                    b.Dispose()
                    b = Nothing
                    b = New Bitmap(SZ.X, SZ.Y)
                    Return b IsNot Nothing
                End If
                Return b IsNot Nothing
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Picks the number format for printed lengths: "##0.00" only for the exact setting "до 0.01
    ''' м.", otherwise "##0.0". "##0.0" is also used when psmSettings is missing and the read
    ''' throws. For example, 0.456 prints as "0.46" or "0.5".
    ''' </summary>
    Public Shared Function F_LEN_PR() As String
        Try
            If psmSettings.Oforml_RND = "до 0.01 м." Then Return "##0.00"

        Catch ex As Exception

        End Try


        Return "##0.0"
    End Function
    ''' <summary>
    ''' Picks a color that contrasts with psmSettings.foneBackColor: white when every channel is at
    ''' most 128, black otherwise. For example, (128,128,128) gives white and (200,40,40) gives
    ''' black. With no settings the result is black.
    ''' </summary>
    Public Shared Function Fore_BW_Color() As System.Drawing.Color
        Try
            If psmSettings Is Nothing Then Return Color.Black
        Catch ex As Exception
            Return Color.Black
        End Try

        With psmSettings.foneBackColor
            If .R <= 128 And .G <= 128 And .B <= 128 Then
                Return Color.White
            Else
                Return Color.Black
            End If
        End With
    End Function
    ''' <summary>
    ''' Uses the same brightness rule as Fore_BW_Color and returns the shared system brushes, which
    ''' callers must not dispose. With no settings it returns white.
    ''' </summary>
    Public Shared Function Fore_BW_Brush() As System.Drawing.Brush
        If psmSettings Is Nothing Then Return Brushes.White
        With psmSettings.foneBackColor
            If .R <= 128 And .G <= 128 And .B <= 128 Then
                Return Brushes.White
            Else
                Return Brushes.Black
            End If
        End With
    End Function
    ''' <summary>
    ''' Allocates a new SolidBrush on every call, so each caller owns its brush and has to dispose
    ''' it. White is used when psmSettings is Nothing.
    ''' </summary>
    Public Shared Function GET_BRUSH_FONE() As System.Drawing.Brush
        If psmSettings IsNot Nothing Then
            Return New SolidBrush(psmSettings.foneBackColor)
        Else
            Return New SolidBrush(Color.White)
        End If
    End Function
    ''' <summary>
    ''' w = 0 returns a shared system pen that must not be disposed; any other width allocates a new
    ''' Pen that the caller owns. psmSettings must be set, because it is read here without a check.
    ''' </summary>
    Public Shared Function Fore_BW_Pen(Optional ByVal w As Integer = 0) As System.Drawing.Pen
        With psmSettings.foneBackColor
            If w = 0 Then
                If .R <= 128 And .G <= 128 And .B <= 128 Then
                    Return Pens.White
                Else
                    Return Pens.Black
                End If
            Else
                Dim sColor As Color
                If .R <= 128 And .G <= 128 And .B <= 128 Then
                    sColor = Color.White
                Else
                    sColor = Color.Black
                End If
                Return New Pen(sColor, w)
            End If
        End With
    End Function
    ''' <summary>
    ''' Splits a plan label into a PLAN_PIKET. С gets the descriptive tail of the text, A.index and
    ''' B.index get fields 1 and 3 of the text split on "^", and both str fields are emptied. Each
    ''' step swallows its own exceptions, so a malformed label still returns a value, with "-1"
    ''' indexes and possibly an empty С.
    ''' </summary>
    Public Shared Function PIKET_GET_ABC(PlanMtext As String) As PLAN_PIKET
        Dim str_ As String = ""
        Dim tmparr() As String

        Try
            ' Takes the text after the first ")". When there is no ")", tmparr(1) throws and the
            ' comma-based variants below run instead. A label that ends in ")" yields an empty
            ' tail without an exception.
            tmparr = PlanMtext.Split(")")
            str_ = tmparr(1)
            '1й вариант (То=-933.567)
        Catch ex As Exception
            ' Fallback for labels without ")". When field 2 starts with a digit, fields 2 and
            ' later are joined; otherwise fields 1 and later are joined. A missing field 2 throws
            ' into the outer Catch, which also joins from field 1.
            tmparr = PlanMtext.Split(",")
            Try
                '2й вариант ,( или ,1 или ,14 или ,7 или ,н.тр.
                If IsNumeric(Mid(tmparr(2), 1, 1)) Then
                    ' The fields are concatenated without their commas, and Mid then drops the
                    ' first character. For example, "a,b,1xy" gives "1xy" and then "xy". An empty
                    ' join gives Mid a length of -1, which throws and leaves str_ empty.
                    For i As Integer = 2 To tmparr.Length - 1
                        str_ &= tmparr(i)
                    Next
                    str_ = Mid(str_, 2, Len(str_) - 1)
                Else

                    '3Й вариант н.к. или н.к. NN
                    Try
                        ' Same join-and-drop as above, starting at field 1. The inner Try keeps a
                        ' failure here from reaching the outer Catch.
                        For i As Integer = 1 To tmparr.Length - 1
                            str_ &= tmparr(i)
                        Next
                        str_ = Mid(str_, 2, Len(str_) - 1)
                    Catch ex22 As Exception
                    End Try
                End If
            Catch ex2 As Exception
                Try
                    For i As Integer = 1 To tmparr.Length - 1
                        str_ &= tmparr(i)
                    Next
                    str_ = Mid(str_, 2, Len(str_) - 1)
                Catch ex22 As Exception

                End Try

            End Try

        End Try
        PIKET_GET_ABC.С = str_
        If Not PIKET_GET_ABC.С = "" Then
            Try
                ' When the tail splits around "футляре" into exactly two parts, it becomes "н/к
                ' футляра" followed by the part after that word. The text before the word is
                ' discarded.
                If Str_FindSubStr(PIKET_GET_ABC.С, "футляре", True) Then


                    Dim stmp() As String = Split(PIKET_GET_ABC.С, "футляре")
                    If stmp.Length = 2 Then
                        PIKET_GET_ABC.С = "н/к футляра" & stmp(1)
                    End If


                End If
                ' Runs after the rule above and sees its result. The part before "под ковер" is
                ' kept together with the phrase itself, and anything after it is dropped.
                If Str_FindSubStr(PIKET_GET_ABC.С, "под ковер", True) Then


                    Dim stmp() As String = Split(PIKET_GET_ABC.С, "под ковер")
                    If stmp.Length = 2 Then
                        PIKET_GET_ABC.С = stmp(0) & "под ковер"
                    End If


                End If
            Catch ex As Exception

            End Try
        End If
        ' The indexes stay "-1" when the label has too few "^" fields. For example, "x^A1^y^B2"
        ' gives A.index "A1" and B.index "B2".
        PIKET_GET_ABC.A.index = CStr(-1)
        PIKET_GET_ABC.B.index = CStr(-1)
        Try
            PIKET_GET_ABC.A.index = PlanMtext.Split("^")(1)
        Catch ex As Exception

        End Try
        Try
            PIKET_GET_ABC.B.index = PlanMtext.Split("^")(3)
        Catch

        End Try
        PIKET_GET_ABC.A.str = ""
        PIKET_GET_ABC.B.str = ""

    End Function
    ''' <summary>
    ''' Cuts the bracketed part of txt, which is passed ByRef, according to which end index
    ''' INDEX_PIK names. UpIndexes(0) and UpIndexes(1) are the two end indexes, with "^" removed and
    ''' spaces trimmed. If either is missing or empty, txt is left unchanged. Comparisons ignore
    ''' letter case, and the first index wins when both are equal.
    ''' </summary>
    Public Shared Sub Raspredelenie_PIKET(INDEX_PIK As String, UpIndexes As List(Of String), ByRef txt As String)
        Dim IndexAStr As String = ""
        Dim IndexBStr As String = ""
        Try
            IndexAStr = UpIndexes(0).Replace("^", "").Trim
        Catch ex As Exception

        End Try
        Try
            IndexBStr = UpIndexes(1).Replace("^", "").Trim
        Catch ex As Exception

        End Try


        'Пикет крайний(0+49.797,н.к. или (0+407,н.к.)

        If IndexAStr = "" Or IndexBStr = "" Then
            Exit Sub
        End If

        If INDEX_PIK.ToUpper = IndexAStr.ToUpper Then
            Try
                ' For the first end, txt keeps "(" plus the text between the first and second "(",
                ' so "12(0+49.797,н.к.)" becomes "(0+49.797,н.к.)". Without "(" the split throws
                ' and txt stays as it was.
                txt = "(" & txt.Split("(")(1)
            Catch ex As Exception

            End Try
        Else
            If INDEX_PIK.ToUpper = IndexBStr.ToUpper Then
                Try
                    ' For the second end, the bracketed part is removed: the text before the first
                    ' "(" is joined to the text between the first and second ")". So
                    ' "ab(0+407,н.к.)cd" becomes "abcd".
                    txt = txt.Split("(")(0) & txt.Split(")")(1)
                Catch ex As Exception

                End Try

            End If

        End If

    End Sub
    ''' <summary>
    ''' Finds the "^" field equal to index, ignoring case and surrounding spaces, then reads the
    ''' number after the first "+" of the next field. Digits and the first "." or "," are collected
    ''' and other characters are skipped. The scan stops one character after the separator, so at
    ''' most one decimal digit survives: "0+49.797" returns "+49.7". No match, no following field or
    ''' no "+" returns "".
    ''' </summary>
    Public Shared Function getLocal_lenByIndex(index As String, txt As String) As String
        Dim retStr As String = ""
        Dim tmparr() As String = txt.Split("^")
        Dim StrIsEnd As Boolean = False
        Dim rLen As String
        Try
            For i As Integer = 0 To tmparr.Length - 1
                If tmparr(i).Trim.ToUpper = index.Trim.ToUpper Then
                    rLen = tmparr(i + 1).Split("+")(1).Trim
                    For k As Integer = 0 To rLen.Length - 1
                        Dim IsPoint As Boolean = rLen(k) = "." Or rLen(k) = ","
                        If IsNumeric(rLen(k)) Or IsPoint Then retStr = retStr & rLen(k)
                        ' This exit check runs before IsPoint is tested, so the character after
                        ' the separator has already been appended when the loop ends.
                        If StrIsEnd Then Exit For
                        If IsPoint Then StrIsEnd = True
                    Next
                    Exit For

                End If
            Next
        Catch ex As Exception

        End Try
        If retStr <> "" Then Return "+" & retStr
        Return ""

    End Function

    ''' <summary>
    ''' Splits txt by subtxt and joins the parts from StartIndex on, each followed by a space, so a
    ''' non-empty result ends in a space. A StartIndex past the last part gives "". A negative one
    ''' throws inside the Try and returns txt unchanged.
    ''' </summary>
    Public Shared Function getSubtext(txt As String, subtxt As String, StartIndex As Integer) As String
        Try
            Dim tmparr() As String = txt.Split(subtxt)
            Dim retStr As String
            If tmparr IsNot Nothing Then
                retStr = ""
                For i As Integer = StartIndex To tmparr.Length - 1
                    retStr &= tmparr(i) & " "
                Next
                Return retStr
            Else
                Return txt
            End If

        Catch ex As Exception
            Return txt
        End Try
    End Function
    ''' <summary>
    ''' Builds the profile output path without creating it. The path is the work path, then
    ''' PROJECTS\OUT_PROFILE, then the active drawing's name, or "чертеж_плана_без_имени" when that
    ''' name is empty. Any exception returns "c:\".
    ''' </summary>
    Public Shared Function OUT_ROOT_FOLDER_PROFILES() As String
        Try


            Dim sAppPath As String = sys_GetAppPathWork(True)
            Dim nn As String = psm_Global.psm_Vars.__GetOnlyNameActiveDocument
            If nn = "" Then nn = "чертеж_плана_без_имени"
            Return sAppPath & "\PROJECTS\OUT_PROFILE\" & nn

        Catch ex As Exception
            Return "c:\"
        End Try


    End Function
    ''' <summary>
    ''' Fills the combo with the names of the folders directly under psmSettings.ROOT_PUBLIC_SERVER.
    ''' The items are cleared first, so a later failure, such as a missing server folder, leaves an
    ''' empty or partly filled list and shows no message.
    ''' </summary>
    Public Shared Sub sys_LOAD_ZAKS(ByRef destList As ComboBox)
        Try


        destList.Items.Clear()
        Dim dirs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        dirs = sys_Get_Folders(psmSettings.ROOT_PUBLIC_SERVER & "\")
        For i As Integer = 0 To dirs.Count - 1

            Dim str As String = FileIO.FileSystem.GetName(dirs(i).ToString)
            destList.Items.Add(str)

        Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same listing as the ComboBox overload, written into a List(Of String) that is cleared first.
    ''' </summary>
    Public Shared Sub sys_LOAD_ZAKS(ByRef destList As List(Of String))
        Try


            destList.Clear()
            Dim dirs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            dirs = sys_Get_Folders(psmSettings.ROOT_PUBLIC_SERVER & "\")
            For i As Integer = 0 To dirs.Count - 1

                Dim str As String = FileIO.FileSystem.GetName(dirs(i).ToString)
                destList.Add(str)

            Next

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Thin wrapper over MsgBox so that all messages share the default title. The default style 0
    ''' shows only an OK button.
    ''' </summary>
    Public Shared Function psm_Msg_Box(ByVal StrMsg As String, Optional ByVal mStyle As MsgBoxStyle = 0 Or 0, _
                                    Optional ByVal Title As String = "ПС Профиль") As Microsoft.VisualBasic.MsgBoxResult
        Return MsgBox(StrMsg, mStyle, Title)
    End Function
    Public Shared Function GetAppPath() As String
        ' This is the assembly's folder without a trailing separator, in its own letter case.
        GetAppPath = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)

    End Function
    ''' <summary>
    ''' With ReplText False the result equals GetAppPath. get_psm_ac_Name uses that form to find
    ''' DLLs beside the assembly, while the RESOURCES, SETTINGS, PROJECTS and AC_LOADER paths use
    ''' the reduced form.
    ''' </summary>
    Public Shared Function sys_GetAppPathWork(ByVal ReplText As Boolean) As String
        sys_GetAppPathWork = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        If ReplText Then
            ' A marker is removed wherever it appears, in any letter case and with either
            ' separator. For example, "C:\PSM\MLOCAL\AC" becomes "C:\PSM".
            sys_GetAppPathWork = System.Text.RegularExpressions.Regex.Replace(sys_GetAppPathWork, "[\\/]M(LOCAL|REMOTE)[\\/](AC|OLD|ZW|BC)", "",
                                                                              System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If


    End Function
    ''' <summary>
    ''' Walks back from the last character to the last "\" and returns everything before it, without
    ''' a trailing separator. "C:\A\b.dwg" gives "C:\A", and "C:\A\" also gives "C:\A". A name
    ''' without "\" runs the index below zero, and Substring throws to the caller.
    ''' </summary>
    Public Shared Function sys_GetPath_ByFullName(ByVal FullName As String) As String
        Dim i As Long
        sys_GetPath_ByFullName = FullName
        i = sys_GetPath_ByFullName.Length - 1
        While sys_GetPath_ByFullName.Substring(i, 1) <> "\"
            i = i - 1
        End While
        sys_GetPath_ByFullName = sys_GetPath_ByFullName.Substring(0, i)

    End Function
    ''' <summary>
    ''' Same backward scan as sys_GetPath_ByFullName, with the same result and the same exception
    ''' when FN holds no "\".
    ''' </summary>
    Public Shared Function sys_GetFolder(ByVal FN As String) As String
        Dim i As Long
        sys_GetFolder = FN
        i = sys_GetFolder.Length - 1
        While sys_GetFolder.Substring(i, 1) <> "\"
            i = i - 1
        End While
        sys_GetFolder = sys_GetFolder.Substring(0, i)
    End Function
    ''' <summary>
    ''' Loads the osnStamps list from RESOURCES\psm_sht.xml. A parse error shows a message and
    ''' returns the empty list created first. A missing file produces a list with one entry named
    ''' "Штамп1", which is saved through osnStamps.Save before it is returned.
    ''' </summary>
    Public Shared Function sys_load_oShtamps() As osnStamps
        Dim FL As String = sys_GetAppPathWork(True) & "\RESOURCES\psm_sht.xml"
        sys_load_oShtamps = New osnStamps
        If File.Exists(FL) Then
            Try
                Dim txt As String = System.IO.File.ReadAllText(FL, System.Text.Encoding.GetEncoding(1251))
                sys_load_oShtamps = osnStamps.FromXmlString(txt)


            Catch ex As Exception
                psm_Msg_Box("ошибка в загрузки файла штампов")
            End Try
        Else
            Dim xml As New OsnStamp
            xml.Name = "Штамп1"
            sys_load_oShtamps.Add((xml))
            sys_load_oShtamps.Save()
        End If
    End Function
    ''' <summary>
    ''' Reads a Shaps file in the code page from psmSettings.getCodePage, or 1251 when there are no
    ''' settings. Unlike the other loaders, any read or parse failure returns Nothing, so callers
    ''' have to check the result.
    ''' </summary>
    Public Shared Function Load_Shapky(ByVal xml_fileName As String) As Shaps
        Dim ReturnShapky As New Shaps
        Try
            Dim cp As Integer = 1251
            If psmSettings IsNot Nothing Then
                cp = psmSettings.getCodePage

            End If
            Dim txt As String = System.IO.File.ReadAllText(xml_fileName, System.Text.Encoding.GetEncoding(cp))
            ReturnShapky = Shaps.FromXmlString(txt)
            Return ReturnShapky
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Makes sure the SETTINGS folder exists, then parses SETTINGS\psm_stt.xml. The read uses the
    ''' FileSttName property of the default object, whose _FileSttName was set just before. When
    ''' reading or parsing fails, that default object is returned with the name set.
    ''' </summary>
    Public Shared Function sys_Load_Settings() As Settings
        Dim pathSetts As String
        sys_Load_Settings = New Settings
        pathSetts = sys_GetAppPathWork(True) & "\SETTINGS\"
        If Not Directory.Exists(pathSetts) Then Directory.CreateDirectory(pathSetts)
        sys_Load_Settings._FileSttName = sys_GetAppPathWork(True) & "\SETTINGS\psm_stt.xml"

        Try
            Dim txt As String = System.IO.File.ReadAllText(sys_Load_Settings.FileSttName, System.Text.Encoding.GetEncoding(1251))
            sys_Load_Settings = Settings.FromXmlString(txt)
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Returns an empty psm_db when the file cannot be read or parsed; the exception is discarded.
    ''' </summary>
    Public Shared Function sys_Load_DB(ByVal fileName As String) As psm_db
        Dim retDB As New psm_db
        Try
            Dim txt As String = System.IO.File.ReadAllText(fileName, System.Text.Encoding.GetEncoding(1251))
            retDB = psm_db.FromXmlString(txt)

        Catch ex As Exception

        End Try
        Return retDB


    End Function
    ''' <summary>
    ''' Parses each file in the current user's data folder whose name contains ".xml" as a
    ''' SettingsLocal. A file that fails to read or parse is skipped, and a Nothing result is not
    ''' added. A failure while listing the folder returns what was gathered so far. psmSettings is
    ''' read outside the Try, so it must be set.
    ''' </summary>
    Public Shared Function sys_Load_SettingsLocal() As List(Of SettingsLocal)
        Dim hLocals As New List(Of SettingsLocal)
        Dim stmpl As New SettingsLocal
        Dim FolderStat As String = psmSettings.GET_PATH_CURRENT_USER_FOR_DATA

        Try
            Dim sfiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(FolderStat)
            For i As Integer = 0 To sfiles.Count - 1
                Dim NameFayl As String = sfiles(i)
                If Str_FindSubStr(NameFayl, ".xml", True) Then
                    Try
                        Dim txt As String = System.IO.File.ReadAllText(NameFayl, System.Text.Encoding.GetEncoding(1251))
                        stmpl = SettingsLocal.FromXmlString(txt)
                        If stmpl IsNot Nothing Then hLocals.Add(stmpl)
                    Catch ex As Exception
                    End Try
                End If
            Next

        Catch ex As Exception

        End Try
        Return hLocals
    End Function

    ''' <summary>
    ''' Same read-and-parse pattern, returning an empty Communics when the file is missing or
    ''' invalid.
    ''' </summary>
    Public Shared Function sys_Load_ExComms(ByVal FileName As String) As Communics
        Dim retEx_Comm As New Communics
        Try
            Dim txt As String = System.IO.File.ReadAllText(FileName, System.Text.Encoding.GetEncoding(1251))
            retEx_Comm = Communics.FromXmlString(txt)
        Catch ex As Exception

        End Try
        Return retEx_Comm

    End Function

    ''' <summary>
    ''' Never returns Nothing. When psm_stat.xml under the user's stat folder is missing or cannot
    ''' be parsed, it returns a new UserStatistic whose UserName comes from functions.sys_GetUser.
    ''' </summary>
    Public Shared Function sys_Load_Statistic() As UserStatistic
        Dim fileStatName As String = psmSettings.GET_PATH_CURRENT_USER_FOR_STAT & "\psm_stat.xml"
        Dim retUserStatistic As UserStatistic = Nothing
        Try
            Dim txt As String = System.IO.File.ReadAllText(fileStatName, System.Text.Encoding.GetEncoding(1251))
            retUserStatistic = functions.FromXmlUseStat(txt)
        Catch ex As Exception

        End Try
        If retUserStatistic Is Nothing Then
            retUserStatistic = New UserStatistic
            retUserStatistic.UserName = functions.sys_GetUser
        End If

        Return retUserStatistic


    End Function



    ''' <summary>
    ''' Reads the file named by the FileName of a default Libs instance. On failure the user sees
    ''' the exception text and that default Libs is returned.
    ''' </summary>
    Public Shared Function sys_Lib_Load() As Libs
        Dim loadLib As New Libs
        Try
            Dim txt As String = System.IO.File.ReadAllText(loadLib.FileName, System.Text.Encoding.GetEncoding(1251))
            loadLib = Libs.FromXmlString(txt)
        Catch ex As Exception
            psm_Msg_Box("Ошибка загрузки файла библиотеки сечений. " & vbCr & _
                        "Описание ошибки " & vbNewLine & ex.Message)
        End Try
        Return loadLib
    End Function
    ''' <summary>
    ''' Same as the parameterless overload, but for the given file and with no message on failure.
    ''' </summary>
    Public Shared Function sys_Lib_Load(ByVal FileName As String) As Libs
        Dim loadLib As New Libs

        Try
            Dim txt As String = System.IO.File.ReadAllText(FileName, System.Text.Encoding.GetEncoding(1251))
            loadLib = Libs.FromXmlString(txt)
        Catch ex As Exception

        End Try
        Return loadLib
    End Function

    ''' <summary>
    ''' Reads from the default instance's fileNameRemote and silently returns the default Libs on
    ''' failure.
    ''' </summary>
    Public Shared Function sys_Lib_Load_remote() As Libs
        Dim loadLib As New Libs
        Try
            Dim txt As String = System.IO.File.ReadAllText(loadLib.fileNameRemote, System.Text.Encoding.GetEncoding(1251))
            loadLib = Libs.FromXmlString(txt)
        Catch ex As Exception

        End Try
        Return loadLib
    End Function

    ''' <summary>
    ''' Returns ROOT_PUBLIC_SERVER\ZakName\OrgID\ followed by the plan file name, without touching
    ''' the disk. sys_SetPublicPath builds the same path and also records the plan in Info.txt.
    ''' </summary>
    Public Shared Function GET_FOLDER_FILE_CONTAINER(ByVal ZakName As String) As String
        Dim FNPlan As String = ObjAcfNet.GET_GUID_FILE_PLAN()
        Return psmSettings.ROOT_PUBLIC_SERVER & "\" & ZakName & "\" & OrgID.ToString & "\" & FNPlan

    End Function
    ''' <summary>
    ''' When the upper-cased ZakName does not contain "НЕ ВЫБРАН", registers the plan in Info.txt
    ''' and returns the same path as GET_FOLDER_FILE_CONTAINER; otherwise it returns "".
    ''' Save_Info_File_plan may throw on disk errors, and the Catch turns that into "" as well.
    ''' </summary>
    Public Shared Function sys_SetPublicPath(ByVal ZakName As String, ByVal ActiveDWGName As String) As String
        Try


            If ZakName.ToUpper.IndexOf("НЕ ВЫБРАН") = -1 Then
                Dim FNPlan As String = ObjAcfNet.GET_GUID_FILE_PLAN()
                Dim ss() As String = ActiveDWGName.Split("\")
                ' The record holds the plan file name, the user and the full drawing path,
                ' separated by tabs. Load_Info_File_plan later reads back only the first field.
                Save_Info_File_plan(FNPlan & vbTab & sys_GetUser() & vbTab & ActiveDWGName, ZakName)
                ActiveDWGName = ss(ss.Length - 1).ToUpper.Replace(".DWG", "")
                Return psmSettings.ROOT_PUBLIC_SERVER & "\" & ZakName & "\" & OrgID.ToString & "\" & FNPlan
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Keeps one record per line in ROOT_PUBLIC_SERVER\ZakName\OrgID\Info.txt, read and written as
    ''' code page 1251. An empty ZakName writes nothing, and exceptions are not caught here.
    ''' </summary>
    Public Shared Sub Save_Info_File_plan(ByVal Register_Data_Unit As String, ByVal ZakName As String)
        If ZakName = "" Then Exit Sub
        Dim Schet_Message As String = psmSettings.ROOT_PUBLIC_SERVER & "\" & ZakName & "\" & OrgID.ToString & "\"
        Dim NameFile As String = Schet_Message & "Info.txt"

        If System.IO.File.Exists(NameFile) Then
            Dim lines() As String = System.IO.File.ReadAllLines(NameFile, System.Text.Encoding.GetEncoding(1251))
            For Each line In lines
                ' A line equal to the record, ignoring case, already exists, so nothing is
                ' appended. This keeps repeated saves of the same drawing from adding duplicate
                ' lines.
                If line.ToUpper = Register_Data_Unit.ToUpper Then Exit Sub

            Next
            ' The newline goes before the record, so the file never ends with an empty line, and
            ' the first record written when the file is created has no newline.
            System.IO.File.AppendAllText(NameFile, vbNewLine & Register_Data_Unit, System.Text.Encoding.GetEncoding(1251))
        Else
            ' A new file is created only for a folder path without "НЕ ВЫБРАН". The folder is
            ' created first because WriteAllText needs it to exist.
            If Schet_Message.ToUpper.IndexOf("НЕ ВЫБРАН") = -1 Then
                If Not System.IO.Directory.Exists(Schet_Message) Then System.IO.Directory.CreateDirectory(Schet_Message)
                If System.IO.Directory.Exists(Schet_Message) Then System.IO.File.WriteAllText(NameFile, Register_Data_Unit, System.Text.Encoding.GetEncoding(1251))


            End If

        End If
    End Sub
    ''' <summary>
    ''' folder must end with a separator, because "Info.txt" is appended to it directly. Returns
    ''' Nothing when the file is missing or unreadable. Otherwise returns the set of first
    ''' tab-separated fields, which are the plan file names written by sys_SetPublicPath, with
    ''' duplicates merged. An empty file gives an empty set.
    ''' </summary>
    Public Shared Function Load_Info_File_plan(ByVal folder As String) As HashSet(Of String)
        Dim Schet_Message As String = folder
        Dim NameFile As String = Schet_Message & "Info.txt"
        Dim lines() As String = Nothing
        If System.IO.File.Exists(NameFile) Then
            Try
                lines = System.IO.File.ReadAllLines(NameFile, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception

            End Try

        End If
        If lines Is Nothing Then Return Nothing
        Load_Info_File_plan = New HashSet(Of String)
        For Each line In lines
            Load_Info_File_plan.Add(line.Split(vbTab)(0))
        Next

    End Function

    ''' <summary>
    ''' Loads a Trassa from compressed or plain XML text read as code page 1251. Every failure
    ''' returns Nothing, including a failed write of the .PSL copy after a successful parse.
    ''' </summary>
    Public Shared Function psm_Server_Solution_load(ByVal fileName As String, ByVal asPSL As Boolean) As Trassa
        Dim retSolution As New Trassa

        Try
            Dim ss As String = System.IO.File.ReadAllText(fileName, System.Text.Encoding.GetEncoding(1251))
            Dim IsPsl As Boolean = Not (fileName.ToUpper.IndexOf(".PSL") = -1)
            If IsPsl Then
                ' Loading a .PSL removes the .XML sibling once parsing succeeds. Loading an .XML
                ' writes a .PSL copy. IndexOf finds ".PSL" anywhere in the name; the sibling's name
                ' keeps the folder's letter case.
                ss = ss.GZipCompress(IO.Compression.CompressionMode.Decompress, System.Text.Encoding.GetEncoding(1251))
                retSolution = retSolution.FromXmlString(ss)
                If retSolution IsNot Nothing Then
                    Dim fss As String = System.Text.RegularExpressions.Regex.Replace(fileName, "\.PSL", ".XML", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If System.IO.File.Exists(fss) Then System.IO.File.Delete(fss)
                End If

            Else
                ' If this returns Nothing, the SaveXML call below throws and the method returns
                ' Nothing.
                retSolution = retSolution.FromXmlString(ss)

                ss = ss.GZipCompress(IO.Compression.CompressionMode.Compress, System.Text.Encoding.GetEncoding(1251))
                Dim fss As String = System.Text.RegularExpressions.Regex.Replace(fileName, "\.XML", ".PSL", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                retSolution.SaveXML(fss, True)
            End If
            Return retSolution
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Возвращает значения x (в плане) и y (в продольном профиле) от начальной точки движения в Bas проекте
    ''' </summary>
    ''' <param name="R">Радиус закругления</param>
    ''' <param name="AB">Длина Хорды</param>
    Public Function GetDxDyByLenHorda(ByVal R As Double, ByVal AB As Double) As piket

        ' Treats AB as a chord of a circle of radius R. The first value is half the chord, and the
        ' second is the distance from the centre to the chord, found by Pythagoras. For R = 5 and
        ' AB = 8 this gives (4, 3). A chord longer than 2R makes the square root NaN.
        Return New piket((AB / 2), Math.Sqrt((R * R) - (AB / 2) * (AB / 2)))

    End Function
    ''' <summary>
    ''' для плана
    ''' </summary>
    Public Function GetLenArcByHorda(ByVal R As Double, ByVal AB As Double)
        ' The arc length is R times the central angle, which is twice the angle whose tangent is
        ' half-chord over centre distance. For R = 5 and AB = 8, Atan2(4, 3) is about 0.9273, the
        ' angle is 1.8546 and the arc is about 9.273. The return type is undeclared, so callers
        ' receive an Object.
        Dim pTan As piket = GetDxDyByLenHorda(R, AB)
        Try
            Dim angle = 2 * Math.Atan2(pTan.x, pTan.y)

            Return (R * angle)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Splits a length ALen along a slope of procent percent into a horizontal part dx and a
    ''' vertical part dy, with dy/dx equal to procent/100. For 75 and ALen = 5, dx = √(25/1.5625) =
    ''' 4 and dy = 3. dy is never negative, because the sign of procent is lost when it is squared.
    ''' </summary>
    Public Shared Function GetDxDyByProcentUklon(ByVal procent As Double, ByVal ALen As Double) As piket

        Dim YProcent = procent / 100
        Dim dx As Double = Math.Sqrt((ALen * ALen) / ((YProcent * YProcent) + 1))
        Dim dy As Double = Math.Sqrt((ALen * ALen) - (dx * dx))
        Return New piket(dx, dy)
    End Function
    ''' <summary>
    ''' Parses a size text into s.Size, dividing the numbers by 1000. "d=" texts give equal
    ''' components and may put a first number into s.tCount; other texts give two components. s.Size
    ''' is not reset first, so a caller must pass it as Nothing to learn whether this text parsed.
    ''' Returns True when s.Size is set; if it is not, ErrMsg is shown first.
    ''' </summary>
    Public Shared Function str_GetS(ByVal str As String, ByRef s As descrS, ByVal ErrMsg As String) As Boolean
        ' The Cyrillic "х" is replaced by the Latin "x" so both spellings split the same way, and
        ' "d =" is joined so that the "d=" test below finds it.
        str = Replace(str, "х", "x")
        str = Replace(str, "d =", "d=")
        Dim i As Integer
        Dim Size3D As Double = 0
        Dim sizeW As Double = 0
        Dim CurrSymbolInt As Integer = 1

        If Str_FindSubStr(str, "d=") Then
            str = Trim(Replace(str, "d=", ""))
            Try
                Try

                    ' For "d=2x100", tCount is 2 and the size is 0.1 by 0.1. With no "x", or a
                    ' non-numeric first part, this throws and the Catch reads the whole text as
                    ' one size, so "d=500" gives 0.5 by 0.5.
                    Size3D = Trim(str.Split("x")(0))
                    sizeW = str_GetN(str.Split("x")(1)) / 1000
                    s.Size = New piket(sizeW, sizeW)
                    s.tCount = _CDBL(Size3D)
                Catch ex As Exception
                    Size3D = str_GetN(str) / 1000
                    s.Size = New piket(Size3D, Size3D)

                End Try
            Catch ex As Exception

            End Try
        Else

            Try
                ' For "500x340" this gives 0.5 by 0.34. Text without a second part throws and is
                ' left to the digit fallback below.
                Size3D = CDbl(Trim(str.Split("x")(0))) / 1000
                sizeW = CDbl(Trim(str.Split("x")(1))) / 1000
                s.Size = New piket(Size3D, sizeW)
            Catch ex As Exception

            End Try

        End If
        If s.Size Is Nothing Then
            Dim RetStrN As String = ""
            Dim curStr_N As String = ""
            ' Last resort: every digit in the text is gathered in order and everything else is
            ' ignored, so "ab12c3" gives 0.123 by 0.123.
            For i = 1 To str.Length
                Dim Curr_ As String = Mid(str, i, 1)

                If IsNumeric(Curr_) Then
                    curStr_N = curStr_N & Curr_
                Else
                    RetStrN = RetStrN & Curr_
                End If
            Next
            If IsNumeric(curStr_N) Then
                s.Size = New piket(CDbl(curStr_N) / 1000, CDbl(curStr_N) / 1000)
            End If
        End If
        If Not ErrMsg = "" And s.Size Is Nothing Then psm_Msg_Box(ErrMsg)

        Return Not s.Size Is Nothing
    End Function

    ''' <summary>
    ''' Returns the first separator in arrdecim that splits str into exactly two parts, or "-" when
    ''' none does. For "12.5-13.0" the result is "-". For "12.5 13.0" the first candidate gives one
    ''' part and the space gives two, so the space is returned.
    ''' </summary>
    Public Shared Function SplitVariant(str As String, arrdecim As String()) As String
        Dim tmparr() As String
        For i As Integer = 0 To arrdecim.Length - 1
            tmparr = str.Split(arrdecim(i))
            If (tmparr IsNot Nothing) AndAlso (tmparr.Length = 2) Then
                Return arrdecim(i)
            End If
        Next


        Return "-"
    End Function
    ''' <summary>
    ''' Reads up to two values from Str, split by the separator that SplitVariant picks, into p.H1
    ''' and p.H2. Parts after the second are parsed but ignored. A part that yields Nothing leaves
    ''' its field as it was, which is why str_GetH clears both fields first.
    ''' </summary>
    Public Shared Sub Str_GetPikets(ByVal Str As String, ByRef p As piket)
        Str = Trim(Str)
        Dim i As Integer
        Dim item As descrH
        Dim tmparr() As String
        Dim splitVar As String = SplitVariant(Str, New String() {"-", " ", "  "})

        tmparr = Str.Split(splitVar)
        Try
            For i = 0 To tmparr.Length - 1
                item = Str_GetPiketH(tmparr(i))
                If Not item Is Nothing And i = 0 Then p.H1 = item
                If Not item Is Nothing And i = 1 Then p.H2 = item
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads one descrH from text such as "5.36 н.тр.". The second pass searches only for a point,
    ''' so "5,36" returns Nothing. Nothing is also returned when no point leads to a numeric value.
    ''' </summary>
    Public Shared Function Str_GetPiketH(ByVal str As String) As descrH

        Dim dist_ As String = ""
        Dim type_ As String = ""
        For i = 1 To str.Length
            ' The first pass pads the front with zeros when the first separator sits at one-based
            ' position 2 or 3, so that three characters precede it: "5.36" becomes "005.36". A
            ' separator at any other position does not stop the scan.
            If Mid(str, i, 1) = "," Or Mid(str, i, 1) = "." Then
                If i = 2 Then
                    str = "00" & str
                    Exit For
                End If
                If i = 3 Then
                    str = "0" & str
                    Exit For
                End If
            End If

        Next

        For i = 0 To str.Length - 1
            Dim cCurrSymbol As String = str(i)
            '-45.366,н.тр.
            If cCurrSymbol = "." Then
                ' Takes up to three digits before the point and two after, joined by a comma, and
                ' skips non-digits in those slots. "005.36 н.тр." yields "005,36".
                If i - 3 >= 0 Then
                    If IsNumeric(str(i - 3)) Then dist_ &= str(i - 3)
                    If IsNumeric(str(i - 2)) Then dist_ &= str(i - 2)
                    If IsNumeric(str(i - 1)) Then dist_ &= str(i - 1)
                End If
                dist_ &= ","
                If i + 2 <= str.Length - 1 Then
                    If IsNumeric(str(i + 1)) Then dist_ &= str(i + 1)
                    If IsNumeric(str(i + 2)) Then dist_ &= str(i + 2)
                End If
                type_ = ""
                ' The label is the text after the two decimal places up to the next digit,
                ' trimmed. In the example it is "н.тр.", and an empty label becomes "не опред.".
                For k = i + 3 To str.Length - 1
                    If IsNumeric(str(k)) Then Exit For
                    type_ &= str(k)
                Next
                type_ = Trim(type_)
                ' If the collected value is not numeric, the scan continues with the next point,
                ' which may lie inside the label.
                If IsNumeric(dist_) Then
                    If Not type_ = "" Then
                        Return New descrH(_CDBL(dist_), type_)
                    Else
                        Return New descrH(_CDBL(dist_), "не опред.")
                    End If

                End If
            End If

        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Clears both fields of p, then parses str through Str_GetPikets. Success means at least one
    ''' of them was found. On failure ErrMsg is shown unless it is empty.
    ''' </summary>
    Public Shared Function str_GetH(ByVal str As String, ByRef p As piket, ByVal ErrMsg As String) As Boolean

        p.H1 = Nothing
        p.H2 = Nothing
        Str_GetPikets(str, p)
        If (p.H1 IsNot Nothing) Or (p.H2 IsNot Nothing) Then Return True
        If Not ErrMsg = "" Then psm_Msg_Box(ErrMsg)
        Return False
    End Function
    ''' <summary>
    ''' Replaces each "%%" followed by three digits with Chr of that number, so "ab%%176c" becomes
    ''' "ab" &amp; Chr(176) &amp; "c". A "%%" without three digits after it stays as text, as in
    ''' "%%45". The digits must form a value of 255 or less: a larger one makes CByte throw, and
    ''' nothing here catches it.
    ''' </summary>
    Public Shared Function str_repl_pr(ByVal s As String) As String
        'd=500x340%%45
        Dim retS As String = s
Lblre:
        For i = 1 To retS.Length
            If Mid(retS, i, 2) = "%%" Then
                Dim retcode As String = ""
                ' retS is indexed from zero while i comes from the one-based Mid, so retS(i + 1)
                ' is the character right after "%%". All three digits must be present. The length
                ' is checked first, and then And evaluates every call.
                Dim kk As Boolean = i + 3 <= retS.Length - 1 AndAlso (str_isByte(retS(i + 1), retcode) And str_isByte(retS(i + 2), retcode) And str_isByte(retS(i + 3), retcode))
                If kk Then
                    retS = str_DelSubStr(retS, i, 5, CByte(retcode))
                    ' The text is shorter after each replacement, so the scan restarts from the
                    ' beginning instead of continuing with stale positions.
                    GoTo Lblre
                End If
            End If
        Next
        Return retS
    End Function
    ''' <summary>
    ''' Appends s to code only when CByte accepts it, so the digit "7" turns code "17" into "177". A
    ''' letter or a space throws inside CByte and returns False.
    ''' </summary>
    Public Shared Function str_isByte(ByVal s As String, ByRef code As String) As Boolean
        Try
            code = code & CByte(s)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replaces Count characters, starting at the one-based position start, with the single
    ''' character Chr(InsUCode). For s = "ab%%176c", start 3 and Count 5 keep "ab" and "c" around
    ''' the new character. When start is 1, no prefix is kept.
    ''' </summary>
    Public Shared Function str_DelSubStr(ByVal s As String, _
                                    ByVal start As Integer, ByVal Count As Integer, _
                                    ByVal InsUCode As Byte) As String
        If start = 1 Then
            Return Chr(InsUCode) & Mid(s, Count + 1, Len(s) - Count)
        Else
            Return Mid(s, 1, start - 1) & Chr(InsUCode) & Mid(s, start + Count, s.Length - start - Count + 1)
        End If

    End Function
    ''' <summary>
    ''' Accepts a typed number whose decimal separator is "." or, when withAddChar is set, "/", "ю"
    ''' or "б"; all of them become ",". "12.5", and "12ю5" with withAddChar, both become "12,5". On
    ''' failure setVal gets HErrVAl, and a message is shown unless OutMsg is False.
    ''' </summary>
    Public Shared Function StdVal_SetHval(ByVal sVal As String, ByRef setVal As Double, ByVal withAddChar As Boolean, Optional ByVal OutMsg As Boolean = True) As Boolean
        sVal = Replace(sVal, ".", ",")
        If withAddChar Then
            sVal = Replace(sVal, "/", ",")
            sVal = Replace(sVal, "ю", ",")
            sVal = Replace(sVal, "б", ",")
        End If
        ' Runs of separators collapse into one comma: "1,,,,2" becomes "1,,2" on the first pass
        ' and "1,2" on the second.
        sVal = Replace(sVal, ",,", ",")
        sVal = Replace(sVal, ",,", ",")
        sVal = Replace(sVal, ",,,", ",")
        sVal = Replace(sVal, ",,,,", ",")
        If (IsNumeric(sVal)) Then
            setVal = _CDBL(sVal)

            Return True
        Else
            setVal = psm_function_system.HErrVAl()
            If OutMsg Then psm_function_system.psm_Msg_Box("Введённое значение не является числом.")
            Return False
        End If
    End Function
    ''' <summary>
    ''' Accepts only numbers of zero or more after turning "." into ",". A negative or non-numeric
    ''' value leaves setVal unchanged, and the function returns its default, False.
    ''' </summary>
    Public Shared Function StdVal_SetAbsNumeric(ByVal sVal As String, ByRef setVal As Double) As Boolean
        sVal = Replace(sVal, ".", ",")

        If (IsNumeric(sVal)) Then
            Dim ss As Double = _CDBL(sVal)
            If ss >= 0 Then
                setVal = ss
                Return True
            End If
        End If

    End Function
    ''' <summary>
    ''' Uses VB Format, so StdVal_ToString(3.14159, "##0.00") gives "3.14".
    ''' </summary>
    Public Shared Function StdVal_ToString(ByVal Val As Double, ByVal FormatVal As String) As String
        Return Format(Val, FormatVal)
    End Function
    ''' <summary>
    ''' Adjusts val.H by the label in val.type, adding or subtracting GabaritH / 2000 and, for two
    ''' labels, sStenka / 1000. For H = 10, GabaritH = 500 and sStenka = 20, "в.тр." gives 9.75 and
    ''' "лот." gives 10.27. Labels are tested in order and the first match wins. An unmatched label
    ''' returns Nothing, which is 0 as a Double.
    ''' </summary>
    Public Shared Function StdVal_HTruba(ByVal val As descrH, ByVal GabaritH As Integer, ByVal sStenka As Double) As Double
        If Str_FindSubStr(val.type, "в.тр.") Then
            Return val.H - GabaritH / 2000
        End If
        If Str_FindSubStr(val.type, "об.тр.") Then
            Return val.H - sStenka / 1000 + GabaritH / 2000
        End If
        If Str_FindSubStr(val.type, "о.тр.") Then
            Return val.H
        End If
        If Str_FindSubStr(val.type, "лот.") Then
            Return val.H + sStenka / 1000 + GabaritH / 2000
        End If

        If Str_FindSubStr(val.type, "н.тр.") Then
            Return val.H + GabaritH / 2000

        End If
        If Str_FindSubStr(val.type, "н.к.") Then
            Return val.H + GabaritH / 2000

        End If

        If Str_FindSubStr(val.type, "в.к.") Then
            Return val.H - GabaritH / 2000

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Treats each piket's H1.H and H2.H as a closed interval and reports whether the two intervals
    ''' overlap, by checking whether either end of one lies inside the other. On overlap, retDist
    ''' and HOut are left untouched. All four descrH values must be set, and psm_Vars.ActiveTrassa
    ''' must exist when the intervals do not overlap.
    ''' </summary>
    Public Shared Function CrossHIntervals(ByVal p1 As piket, ByVal p2 As piket, ByRef retDist As Double, ByRef HOut As Double) As Boolean
        Dim s1In_s2 As Boolean
        Dim s1s2_In As Boolean
        Dim s2In_s1 As Boolean
        Dim s2s1_In As Boolean


        Dim P1HIntervals As New piket(0, 0, New descrH(Math.Min(p1.H1.H, p1.H2.H), "не определен"), New descrH(Math.Max(p1.H1.H, p1.H2.H), "не определен"))
        Dim P2HIntervals As New piket(0, 0, New descrH(Math.Min(p2.H1.H, p2.H2.H), "не определен"), New descrH(Math.Max(p2.H1.H, p2.H2.H), "не определен"))

        s1In_s2 = ((P1HIntervals.H1.H >= P2HIntervals.H1.H) And (P1HIntervals.H1.H <= P2HIntervals.H2.H))
        s1s2_In = ((P1HIntervals.H2.H >= P2HIntervals.H1.H) And (P1HIntervals.H2.H <= P2HIntervals.H2.H))
        s2In_s1 = ((P2HIntervals.H1.H >= P1HIntervals.H1.H) And (P2HIntervals.H1.H <= P1HIntervals.H2.H))
        s2s1_In = ((P2HIntervals.H2.H >= P1HIntervals.H1.H) And (P2HIntervals.H2.H <= P1HIntervals.H2.H))
        Dim ff = s1In_s2 Or s1s2_In Or s2In_s1 Or s2s1_In
        If Not ff Then

            ' The gap is measured from the raw H1 and H2 values, not from the sorted interval
            ' ends. For p1 = (1, 2) and p2 = (5, 6), distH1 = 5 and distH2 = 3, so retDist = 3 and
            ' HOut = 2 + 1.5 = 3.5. When ActiveTrassa.isBlockKabKanaliz is set, HOut is 2 - 1.5 =
            ' 0.5 instead.
            Dim distH1 = Math.Abs(p1.H1.H - p2.H2.H)
            Dim distH2 = Math.Abs(p1.H2.H - p2.H1.H)
            If psm_Global.psm_Vars.ActiveTrassa.isBlockKabKanaliz Then
                If distH1 > distH2 Then
                    HOut = p1.H2.H - distH2 / 2
                Else
                    HOut = p2.H2.H - distH1 / 2
                End If
            Else
                If distH1 > distH2 Then
                    HOut = p1.H2.H + distH2 / 2
                Else
                    HOut = p2.H2.H + distH1 / 2
                End If
            End If

            retDist = Math.Min(distH1, distH2)
        End If

        Return ff


    End Function

    ''' <summary>
    ''' Adjusts val.H by its label: tp is added for "н.щ.п." and "н.б.п.", tk is subtracted for
    ''' "п.к." and GabaritH for "в.к.", each divided by 1000. For H = 10 and tk = 200, "п.к." gives
    ''' 9.8. An unmatched label returns 0.
    ''' </summary>
    Public Shared Function StdVal_HKanal(ByVal val As descrH, ByVal GabaritH As Integer, ByVal tk As Integer, ByVal tp As Integer) As Double
        If Str_FindSubStr(val.type, "н.щ.п.") Then
            Return val.H + tp / 1000
        End If
        If Str_FindSubStr(val.type, "н.б.п.") Then
            Return val.H + tp / 1000
        End If
        If Str_FindSubStr(val.type, "н.к.") Then
            Return val.H
        End If
        If Str_FindSubStr(val.type, "п.к.") Then
            Return val.H - tk / 1000
        End If
        If Str_FindSubStr(val.type, "в.к.") Then
            Return val.H - GabaritH / 1000
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Reverses StdVal_HKanal for the same label and sizes, testing labels in the same order.
    ''' Passing 9.8 back through "п.к." with tk = 200 gives 10, so a value round-trips between the
    ''' two.
    ''' </summary>
    Public Shared Function SetVal_Original_Kanal(ByVal Originalval As descrH, ByVal stdHVal As Double, ByVal GabaritH As Integer, ByVal tk As Integer, ByVal tp As Integer) As Double
        If Str_FindSubStr(Originalval.type, "н.щ.п.") Then
            Return stdHVal - tp / 1000
        End If
        If Str_FindSubStr(Originalval.type, "н.б.п.") Then
            Return stdHVal - tp / 1000
        End If
        If Str_FindSubStr(Originalval.type, "н.к.") Then
            Return stdHVal
        End If
        If Str_FindSubStr(Originalval.type, "п.к.") Then
            Return stdHVal + tk / 1000
        End If
        If Str_FindSubStr(Originalval.type, "в.к.") Then
            Return stdHVal + GabaritH / 1000
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits a line at ":" into a key and, when the rest parses as a number after "," is turned
    ''' into ".", a value in retH. It returns True when any SH_KEY entry matches the key through
    ''' Str_FindSubStr, and False otherwise. For the example above, the text after ":" is not a
    ''' number, so CDbl throws, retH keeps its old value and retKey is "ГЕОДЕЗИЧЕСКАЯ ОСНОВА".
    ''' Without ":" the whole text is the key.
    ''' </summary>
    Public Shared Function Str_find_Key_Shapka(ByVal txt As String, ByRef retKey As String, ByRef retH As Double) As Boolean
        'ГЕОДЕЗИЧЕСКАЯ ОСНОВА: Юж.Вх.Ванд= 65713.360 Зап.Вх.Контр.= 51030.834

        Dim sH As String
        retKey = txt
        Dim ss As String
        If Str_FindSubStr(txt, ":") Then
            Try
                retKey = txt.Split(":")(0)
                sH = txt.Split(":")(1)
                ss = sH.Replace(",", ".")
                retH = CDbl(ss)
            Catch ex As Exception

            End Try

        End If
        For i As Integer = 0 To SH_KEY.Length - 1
            If Str_FindSubStr(SH_KEY(i), retKey, True, 3) Then Return True
        Next
    End Function
    ''' <summary>
    ''' Maps a label to the codes that SetPiketHByCode turns back into labels, written as text such
    ''' as "0 or 1". Labels are tested in order and the first match wins; an unknown label returns
    ''' Nothing. "н.тр." gives "3 or 5", which SetPiketHByCode reads as "н.тр." and "н.к.".
    ''' </summary>
    Public Shared Function SetCodeForSelectorH(ByVal Htype As String) As String
        Htype = Trim(Htype)
        If Str_FindSubStr(Htype, "в.к.", True) Then Return "0 or 1"
        If Str_FindSubStr(Htype, "в.тр.", True) Then Return "0 or 1"
        If Str_FindSubStr(Htype, "о.тр.", True) Then Return "2"
        If Str_FindSubStr(Htype, "лот.", True) Then Return "7 or 3"
        If Str_FindSubStr(Htype, "н.тр.", True) Then Return "3 or 5"
        If Str_FindSubStr(Htype, "н.к.", True) Then Return "3 or 5"
        If Str_FindSubStr(Htype, "п.к.", True) Then Return "4"
        If Str_FindSubStr(Htype, "л.к.", True) Then Return "4"
        If Str_FindSubStr(Htype, "в.щ.п.", True) Then Return "3 or 5"
        If Str_FindSubStr(Htype, "в.б.п.", True) Then Return "3 or 5"
        If Str_FindSubStr(Htype, "н.щ.п.", True) Then Return "6"
        If Str_FindSubStr(Htype, "н.б.п.", True) Then Return "6"
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the exact strings "0" to "7" map to labels. Anything else, including " 3" or "8",
    ''' returns "".
    ''' </summary>
    Public Shared Function SetPiketHByCode(ByVal CodeH As String) As String

        If CodeH = "0" Then Return "в.к."
        If CodeH = "1" Then Return "в.тр."
        If CodeH = "2" Then Return "о.тр."
        If CodeH = "3" Then Return "н.тр."
        If CodeH = "4" Then Return "п.к."
        If CodeH = "5" Then Return "н.к."
        If CodeH = "6" Then Return "н.б.п."
        If CodeH = "7" Then Return "лот."
        Return ""

    End Function
    ''' <summary>
    ''' Lists the labels offered for otm, chosen from otm.Active_ExComm. isRect gives two labels,
    ''' isTruba or otm.forOnlyTrub gives the four ending in "тр." or "лот.", and anything else gives
    ''' the other four. isRect is tested first and takes priority. Active_ExComm must not be
    ''' Nothing, because isRect is read outside the Try.
    ''' </summary>
    Public Shared Function getTypesOtm(otm As Otmetka) As List(Of String)
        Dim Combo As sValues

        Dim TextLine As Communic

        Dim v_Vals() As String
        Dim isTruba As Boolean = False
        TextLine = otm.Active_ExComm

        Try
            isTruba = TextLine.isTruba Or otm.forOnlyTrub
        Catch ex As Exception

        End Try
        If TextLine.isRect Then

            v_Vals = New String() {"в.к.", "н.к."}
            Combo = New sValues(v_Vals)
            Return Combo.List
        Else
            If isTruba Then
                v_Vals = New String() {"в.тр.", "о.тр.", "н.тр.", "лот."}
                Combo = New sValues(v_Vals)
                Return Combo.List
            Else
                v_Vals = New String() {"в.к.", "п.к.", "н.к.", "н.б.п."}
                Combo = New sValues(v_Vals)
                Return Combo.List
            End If

        End If
    End Function


    ''' <summary>
    ''' With the setting "до 0.5 м." distances snap to the nearest half. A fraction below 0.25 is
    ''' dropped, a fraction from 0.25 up to 0.75 becomes .5, and 0.75 or more goes up to the next
    ''' whole number. So 12.2 gives 12, 12.3 gives 12.5 and 12.8 gives 13. For -1.2, Floor is -2 and
    ''' the fraction is 0.8, giving -1. Any other setting, or no settings, returns dist unchanged.
    ''' </summary>
    Public Shared Function NUM_ROUND_TYPE(ByVal dist As Double) As Double
        If psmSettings Is Nothing Then Return dist

        If psmSettings.Oforml_RND = "до 0.5 м." Then
            Dim Dstage As Integer = Math.Floor(dist)
            Dim Dist_stage As Double = dist - Dstage
            If Dist_stage < 0.25 Then Return Dstage
            If Dist_stage >= 0.25 And Dist_stage < 0.75 Then Return Dstage + 0.5
            If Dist_stage >= 0.75 Then Return Dstage + 1
        Else
            Return dist
        End If
    End Function


    ''' <summary>
    ''' Asks a Yes/No question with No as the default button, so pressing Enter declines.
    ''' DefaultDesktopOnly shows the box on the active desktop even without an owner window. Returns
    ''' True only for Yes.
    ''' </summary>
    Public Shared Function sys_msgWarnYesNo(ByVal Text As String) As Boolean
        Dim f As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show(Text, "Профиль", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.Forms.MessageBoxOptions.DefaultDesktopOnly, False)
        Return f = Windows.Forms.DialogResult.Yes
    End Function


#Region "Think Math"

    ''' <summary>
    ''' Applies the law of cosines with a = |p1p2|, b = |p2p3| and c = |p1p3| and returns (c² - a² -
    ''' b²) / (2ab), which is the negative cosine of the angle at p2. A right angle at p2 gives 0,
    ''' and p2 lying on the straight line between p1 and p3 gives 1. When p2 coincides with p1 or
    ''' p3, Double division by zero yields NaN or Infinity without an exception.
    ''' </summary>
    Public Shared Function arg(ByVal p1 As piket, ByVal p2 As piket, ByVal p3 As piket) As Double
        'теорема косинусов

        Dim tolLine As Double = Math.Sqrt((p1.x - p2.x) * (p1.x - p2.x) + (p1.y - p2.y) * (p1.y - p2.y))
        Dim cunt As Double
        Dim line2 As Double = Math.Sqrt((p2.x - p3.x) * (p2.x - p3.x) + (p2.y - p3.y) * (p2.y - p3.y))
        Dim line3 As Double = Math.Sqrt((p1.x - p3.x) * (p1.x - p3.x) + (p1.y - p3.y) * (p1.y - p3.y))
        Try
            cunt = (line3 * line3 - tolLine * tolLine - line2 * line2) / (2 * tolLine * line2)

        Catch ex As Exception
            cunt = 0
        End Try

        Return cunt

    End Function
    ''' <summary>
    ''' Computes the arc cosine as π/2 - Atan(x / √(1 - x²)). Values that round to 1 at four
    ''' decimals return 0 directly, which avoids dividing by zero. For x = 0 the result is π/2, and
    ''' for 0.5 it is about 1.0472. For -1 the division gives -Infinity, Atan gives -π/2 and the
    ''' result is π.
    ''' </summary>
    Public Shared Function ArcCos(ByVal x As Double) As Double

        Dim tmpdec As Double = 1
        On Error Resume Next
        If Math.Round(x, 4) = tmpdec Then
            ArcCos = 0
            Exit Function
        End If
        ArcCos = Math.PI / 2 - Math.Atan(x / Math.Sqrt(tmpdec - x * x))

    End Function
#End Region


    ''' <summary>
    ''' Builds a name part from the local time as year_MM_dd_HH_mm_ss_fff, padding every field after
    ''' the year to a fixed width, so names made in the same year sort in time order as plain text.
    ''' </summary>
    Public Shared Function CURR_TIME_FOR_FILENAME() As String
        Dim tNow As DateTime = Now
        CURR_TIME_FOR_FILENAME = tNow.Year.ToString & "_" & String.Format("{0:00}", tNow.Month) & "_" & String.Format("{0:00}", tNow.Day) & "_" & _
                                 String.Format("{0:00}", tNow.Hour) & "_" & String.Format("{0:00}", tNow.Minute) & "_" & _
                                 String.Format("{0:00}", tNow.Second) & "_" & String.Format("{0:000}", tNow.Millisecond)

    End Function


    ''' <summary>
    ''' Path of the current user's folder inside the CURR_PLAN_ZAKAZ folder on the public server,
    ''' with the user name from sys_GetUser. The folder is not created here.
    ''' </summary>
    Public Shared Function GET_MY_ZAKAZ_FOLDER() As String
        Return psmSettings.ROOT_PUBLIC_SERVER & "\" & CURR_PLAN_ZAKAZ & "\" & sys_GetUser()
    End Function
    ''' <summary>
    ''' Same CURR_PLAN_ZAKAZ folder with a trailing separator. GET_ALL_USER_FOLDERS lists its
    ''' subfolders.
    ''' </summary>
    Public Shared Function GET_ZAKAZ_ROOT() As String
        Return psmSettings.ROOT_PUBLIC_SERVER & "\" & CURR_PLAN_ZAKAZ & "\"
    End Function
    ''' <summary>
    ''' Returns Nothing when the folder is missing or cannot be read, so callers need a check before
    ''' using Count.
    ''' </summary>
    Public Shared Function GET_ALL_USER_FOLDERS() As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim rootPath As String = GET_ZAKAZ_ROOT()
        Try
            Return FileIO.FileSystem.GetDirectories(rootPath)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a "d=" text from diams. Each item of diams, split by delim, is counted with
    ''' Str_GetCountDia. An item with count 1 is written alone, a higher count is written as the
    ''' count, "x" and the item, and the pieces are joined with "+". Items with a count of zero are
    ''' skipped.
    ''' </summary>
    Public Shared Function Auto_default_SpecifDiametrs(diams As String, delim As String) As String
        Dim ss1 As String = diams & delim
        Try
            Dim ss As String = diams
            Dim tmpArr() As String = ss.Split(delim)
            Dim sDIs As String = ""
            Dim CountDia As Integer

            For k As Integer = 0 To tmpArr.Length - 1
                CountDia = Str_GetCountDia(ss1, tmpArr(k), delim)
                If CountDia > 0 Then

                    If CountDia = 1 Then sDIs &= tmpArr(k) & "+" Else sDIs &= CStr(CountDia) & "x" & tmpArr(k) & "+"
                End If

            Next
            ' Removes the trailing "+". If no item was added, Mid gets a length of -1 and throws,
            ' and the Catch returns "".
            sDIs = Mid(sDIs, 1, sDIs.Length - 1)
            If sDIs = "0" Then Return "" Else sDIs = "d=" & sDIs
            Return sDIs

        Catch ex As Exception
            Return ""
        End Try


    End Function
    ''' <summary>
    ''' Changes the shared global_BlackPen in place, so every later drawing with it uses this color
    ''' and width until the next call.
    ''' </summary>
    Public Shared Sub SetPen(c As Color, w As Single)
        With global_BlackPen
            .Color = c
            .Width = w
        End With
    End Sub
    ''' <summary>
    ''' Disposal errors, including a Nothing pen, are counted in ErrDeletePensCount instead of
    ''' propagating. The variable itself is not cleared.
    ''' </summary>
    Public Shared Sub _DisposePen(ByRef p As Pen)
        Try
            p.Dispose()
        Catch ex As Exception
            ErrDeletePensCount += 1
        End Try
    End Sub
    ''' <summary>
    ''' Zeroes the four pen counters, including the error count that _DisposePen raises.
    ''' </summary>
    Public Shared Sub ResetCountTest()
        DeletePensCount = 0
        CreatePensCount = 0
        ErrDeletePensCount = 0
        CallDeletePensCount = 0
    End Sub


    ''' <summary>
    ''' Increments var only when psmSettings.psmTest is 1. With no settings, the exception is
    ''' swallowed and var is unchanged.
    ''' </summary>
    Public Shared Sub _IncVar(ByRef var As Integer)
        Dim isTest As Boolean = False
        Try
            If psmSettings.psmTest = 1 Then var += 1

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Picks the DLL beside the assembly: psm_&lt;CAD_SUFF&gt;.dll by default, or
    ''' psm_&lt;CAD_SUFF&gt;_&lt;v&gt;.dll when the first line of AC_LOADER\ac_load_ver.txt under
    ''' the work path holds a non-empty v. A missing version file or an empty line gives the default
    ''' name, and that file's existence is not checked. A named version whose file is missing shows
    ''' a message and returns Nothing.
    ''' </summary>
    Public Shared Function get_psm_ac_Name(ByVal CAD_SUFF As String) As String
        Dim assemblyName As String = sys_GetAppPathWork(False) & "\psm_" & CAD_SUFF & ".dll"
        Dim retAsmName As String = assemblyName
        Try
            Dim versNumber As String = FileIO.FileSystem.ReadAllText(sys_GetAppPathWork(True) & "\AC_LOADER\ac_load_ver.txt")
            Try
                ' Only the text before the first carriage return counts, so a trailing CRLF and
                ' any later lines are ignored.
                Dim ss() As String = versNumber.Split(vbCr)
                versNumber = ss(0)

            Catch ex As Exception

            End Try
            versNumber = Trim(versNumber)
            If Not versNumber = "" Then
                assemblyName = sys_GetAppPathWork(False) & "\psm_" & CAD_SUFF & "_" & versNumber & ".dll"

                If FileIO.FileSystem.FileExists(assemblyName) Then
                    Return assemblyName
                Else
                    If FileIO.FileSystem.FileExists(assemblyName) Then
                        Return assemblyName
                    Else
                        psm_Msg_Box("файл " & assemblyName & vbCrLf & " не найден.", vbCritical)
                        Return Nothing
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
        Return retAsmName

    End Function

    ''' <summary>
    ''' Tells which side of the line from LP1 to LP2 the point P lies on, from the sign of the 2D
    ''' cross product. It returns 1 for the left side in axes with y pointing up, -1 for the right
    ''' side, and 0 when D rounds to 0.0 at one decimal. With LP1 = (0,0), LP2 = (1,0) and P =
    ''' (0,1), D = 1 and the result is 1. D grows with the segment's length, so the tolerance is not
    ''' a fixed distance.
    ''' </summary>
    Public Shared Function PntStatus1(ByVal LP1 As piket, ByVal LP2 As piket, ByVal P As piket) As Integer
        Dim D As Double = (LP2.x - LP1.x) * (P.y - LP1.y) - (LP2.y - LP1.y) * (P.x - LP1.x)
        If Math.Round(D, 1) > 0 Then Return 1
        If Math.Round(D, 1) < 0 Then Return -1
        Return 0
    End Function
    ''' <summary>
    ''' Maps integer color indexes to screen colors through a fixed table. -1 is black and 77
    ''' returns PIC_INDICATE_COLOR. Index 7, and any index not listed, gets Fore_BW_Color, which
    ''' depends on the background.
    ''' </summary>
    Public Shared Function acad_convert_color(acadColor As Integer) As Color
        If acadColor = -1 Then Return Color.Black
        If acadColor = 1 Then Return Color.Red
        If acadColor = 2 Then Return Color.Yellow
        If acadColor = 3 Then Return Color.Lime
        If acadColor = 4 Then Return Color.FromArgb(0, 255, 255)
        If acadColor = 5 Then Return Color.Blue
        If acadColor = 6 Then Return Color.FromArgb(255, 128, 255)
        If acadColor = 7 Then Return psm_function_system.Fore_BW_Color()
        If acadColor = 27 Then Return Color.SaddleBrown
        If acadColor = 16 Then Return Color.Brown
        If acadColor = 15 Then Return Color.Brown
        If acadColor = 30 Then Return Color.Orange
        If acadColor = 40 Then Return Color.FromArgb(255, 191, 0)
        If acadColor = 8 Then Return Color.Gray
        If acadColor = 106 Then Return Color.DarkGreen
        If acadColor = 94 Then Return Color.DarkGreen
        If acadColor = 254 Then Return Color.Gray
        If acadColor = 77 Then
            Return PIC_INDICATE_COLOR


        End If
        If acadColor = 14 Then Return Color.SandyBrown
        Return psm_function_system.Fore_BW_Color

    End Function

    ''' <summary>
    ''' Wraps the ToolStripProgressBar given to the constructor and reports progress as a
    ''' percentage, along with text in Fmain_.procTxt.
    ''' </summary>
    Public Class psm_Service_Progress
        Private CurrentVal As Integer = 0
        Private _ProcCount As Integer = 1

        Private _ProgControl As ToolStripProgressBar
        Public Sub New(ByRef control As ToolStripProgressBar, ByVal Proc_Count As Integer)
            _ProgControl = control
            _ProcCount = Proc_Count
        End Sub
        ''' <summary>
        ''' Shows val out of max as a whole percent: with val = 37 and max = 200, 3700 \ 200 = 18.
        ''' Nothing happens when Fmain_ is Nothing or max is not positive. A percent outside the
        ''' bar's range, such as when val exceeds max, leaves the bar as it was. Each update
        ''' refreshes the main form.
        ''' </summary>
        Public Sub OutCurrent_(val As Integer, max As Integer)
            'val Текущее знач,  max от чего... должно быть больше val 
            If Fmain_ Is Nothing Then Exit Sub

            If max > 0 Then
                Try



                    ' An empty CurrTypeObjLoad is replaced with "..." in the shared variable
                    ' itself, so later readers see it too.
                    If CurrTypeObjLoad = "" Then CurrTypeObjLoad = "..."
                    ' The maximum is forced to 100 on every call, so the computed percent always
                    ' matches the bar's scale whatever the caller set.
                    _ProgControl.Maximum = 100
                    Fmain_.procTxt.Text = "обработка объектов [" & CurrTypeObjLoad & "] " & val.ToString & " из " & CStr(max)

                    Dim ncount As Integer = (100 * val) \ max
                    If ncount >= _ProgControl.Minimum And ncount <= _ProgControl.Maximum Then
                        _ProgControl.Value = (100 * val) \ max
                        Fmain_.ME_REFRESH()
                    End If
                Catch ex As Exception

                End Try
            End If

        End Sub
    End Class

    ''' <summary>
    ''' PIKET_GET_ABC fills index from a "^" field, or with "-1", and always leaves str empty.
    ''' </summary>
    Public Structure LOCAL_PIKET
        Dim str As String
        Dim index As String

    End Structure

    ''' <summary>
    ''' Returned by PIKET_GET_ABC, holding both end entries and the descriptive tail of the plan
    ''' label.
    ''' </summary>
    Public Structure PLAN_PIKET
        Dim A As LOCAL_PIKET
        Dim B As LOCAL_PIKET
        Dim С As String

    End Structure

End Class
