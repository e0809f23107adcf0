Imports System.Text.RegularExpressions
Imports obmevel.psm_knl.psm_Global

''' <summary>
''' The string helpers of psm_sys (Str_FindSubStr, _CDBL, IsNumeric ...) are reached through
''' psm_function_system as well.
''' </summary>
Partial Public Class psm_function_system
    Inherits psm_sys

    Public Shared Function _sys_GetAppPathWork(ByVal ReplText As Boolean) As String
        Return sys_GetAppPathWork(ReplText)
    End Function

    ''' <summary>Settings from SETTINGS\psm_stt.xml; CallPlace names the caller for the trace.</summary>
    Public Shared Function sys_Load_Settings(ByVal CallPlace As String) As Settings
        Trace.WriteLine("sys_Load_Settings " & CallPlace)
        Return sys_Load_Settings()
    End Function

    ''' <summary>The other settings files of the SETTINGS folder (every *.xml but psm_stt.xml).</summary>
    Public Shared Function sys_Load_Settings_Other() As List(Of Settings)
        Dim res As New List(Of Settings)
        Dim folder As String = sys_GetAppPathWork(True) & "\SETTINGS"
        If Not Directory.Exists(folder) Then Return res
        For Each fn As String In Directory.GetFiles(folder, "*.xml")
            If Path.GetFileName(fn).ToUpper = "PSM_STT.XML" Then Continue For
            Try
                Dim st As Settings = Settings.FromXmlString(File.ReadAllText(fn, System.Text.Encoding.GetEncoding(1251)))
                st._FileSttName = fn
                res.Add(st)
            Catch ex As Exception
            End Try
        Next
        Return res
    End Function

    ''' <summary>Roots of the network drives, upper case ("Z:\").</summary>
    Public Shared Function GetNetDrivers() As List(Of String)
        Dim res As New List(Of String)
        For Each d As DriveInfo In DriveInfo.GetDrives()
            If d.DriveType = DriveType.Network Then res.Add(d.Name.ToUpper)
        Next
        Return res
    End Function

    ''' <summary>Brings the main panel to the front after a command changed its data.</summary>
    Public Sub FmainShow()
        If psm_acad_Global.Fmain_ Is Nothing Then Return
        psm_acad_Global.Fmain_.Show()
        psm_acad_Global.Fmain_.BringToFront()
    End Sub

    Private Const NORM_WIDTH As Integer = 10

    ''' <summary>
    ''' Pads the whole part of every number of a record with zeros to a fixed width, so that
    ''' records sort by their numbers as text: "2" comes before "10". delim is the decimal mark.
    ''' </summary>
    Public Shared Function NormalizeRec(ByVal rec As String, ByVal delim As String) As String
        If rec Is Nothing Then Return Nothing
        Return Regex.Replace(rec, "(?<![\d" & Regex.Escape(delim) & "])\d+",
                             Function(m As Match) m.Value.PadLeft(NORM_WIDTH, "0"c))
    End Function

    ''' <summary>Takes back the padding of NormalizeRec.</summary>
    Public Shared Function UnNormalizeRec(ByVal rec As String, ByVal delim As String) As String
        If rec Is Nothing Then Return Nothing
        Return Regex.Replace(rec, "(?<![\d" & Regex.Escape(delim) & "])\d{" & NORM_WIDTH & ",}",
                             Function(m As Match) If(m.Value.TrimStart("0"c) = "", "0", m.Value.TrimStart("0"c)))
    End Function
End Class
