' Records per-user usage statistics. UserStatistic holds a growing array of EveDay, and each
' EveDay holds 100 event counters indexed by event code. SetEveDay appends a day when IsNextDAY
' says the date has moved on, and it stamps the last day with Now. Counts grow through AddEve on a
' day such as the one GetLastDay returns. Save writes the whole object as XML in code page 1251 to
' the user statistics folder, falling back to the application work folder; psmProjectList and
' ListFormat are plain property holders.
Imports System.Xml.Serialization
Imports System.IO
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.man_SRV
Imports obmevel.psm_atm

Public Class psmProjectList

    Public Property Formatka As ListFormat
    Public Property Trasses As List(Of Trassa)
End Class

Public Class ListFormat
    Public Property DataStamp As OsnStamp
    Public Property MainType As String
    Public Property Kratnost As Integer

End Class

Namespace userStat

    <Serializable()>
    Public Class UserStatistic

        Private _tag As String
        Private _UserName As String
        ''' <summary>
        ''' Days in order of creation; the last element is the current day for GetLastDay and
        ''' SetEveDay.
        ''' </summary>
        Private _DataEvent() As EveDay

        Public Sub New()
        End Sub

        Public Property Tag As String
            Get
                Return Me._tag
            End Get
            Set(ByVal value As String)
                Me._tag = value
            End Set
        End Property

        Public Property UserName As String
            Get
                Return Me._UserName
            End Get
            Set(ByVal value As String)
                Me._UserName = value
            End Set
        End Property

        Public Property DataEvent As EveDay()
            Get
                Return Me._DataEvent
            End Get
            Set(ByVal value As EveDay())
                Me._DataEvent = value
            End Set
        End Property

        Public Function GetLastDay() As EveDay

            Try
                ' A Nothing or empty array throws here, and the Catch replaces it with one new day
                ' stamped Now, so a day is returned either way.
                Return _DataEvent(_DataEvent.Length - 1)
            Catch ex As Exception
                ReDim _DataEvent(0)
                _DataEvent(0) = New EveDay
                _DataEvent(0).EveData = Now
                Return _DataEvent(0)
            End Try

        End Function


        Public Sub SaveDataVersion()
            ' Overwrites the version file with DATA_MAKE each time; a write failure is ignored.
            Dim file1 As String = psm_Global.psm_Vars.psmSettings.GET_PATH_CURRENT_USER_FOR_STAT() & "\psm_version.txt"
            Try
                File.WriteAllText(file1, psm_atm.psm_sys.DATA_MAKE, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception

            End Try
        End Sub

        Public Sub Save()
            Dim file1 As String = psm_Global.psm_Vars.psmSettings.GET_PATH_CURRENT_USER_FOR_STAT() & "\psm_stat.xml"
            Try
                ' On any failure at the user path, the same XML is written to the folder given by
                ' sys_GetAppPathWork(True); if that also fails, nothing is saved and no error
                ' surfaces.
                File.WriteAllText(file1, Me._ToxmlString, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception
                file1 = psm_function_system.sys_GetAppPathWork(True) & "\psm_stat.xml"
                Try

                    File.WriteAllText(file1, Me._ToxmlString, System.Text.Encoding.GetEncoding(1251))
                Catch ex1 As Exception

                End Try
            End Try

        End Sub


        Public Sub SetEveDay()
            If Me._DataEvent Is Nothing Then
                ReDim Me._DataEvent(0)
                Me.DataEvent(0) = New EveDay
            Else
                Try
                    ' From length 3, ReDim Preserve to upper bound 3 gives length 4, and the new
                    ' day goes at index 3. A Nothing last element throws, and the Catch restarts
                    ' the history with a single day.
                    If IsNextDAY(Me._DataEvent(Me._DataEvent.Length - 1).EveData) Then
                        ReDim Preserve Me._DataEvent(Me._DataEvent.Length)
                        Me._DataEvent(Me._DataEvent.Length - 1) = New EveDay
                    End If
                Catch ex As Exception
                    ReDim Me._DataEvent(0)
                    Me.DataEvent(0) = New EveDay
                End Try

            End If
            ' Runs on every path, so later calls on the same day only refresh the last day's time,
            ' and a new day gets Now as its date.
            Me._DataEvent(Me._DataEvent.Length - 1).EveData = Now
        End Sub


        Public Function IsNextDAY(ByVal dt As DateTime) As Boolean
            ' Checked in order: within the same year and month, a later day of month; otherwise a
            ' larger month number; otherwise a larger year. Month 12 of last year against month 1
            ' now fails the month test and passes the year test. Falling through returns the
            ' Boolean default False.
            If Now.Year = dt.Year AndAlso Now.Month = dt.Month Then
                Return Now.Day > dt.Day
            ElseIf Now.Month > dt.Month Then
                Return True
            ElseIf Now.Year > dt.Year Then
                Return True
            End If
        End Function


        Protected Function _ToxmlString() As String
            ' Serializes the public properties Tag, UserName and DataEvent, with each day's
            ' EveData and Counts, into the string that Save writes.
            Dim xmlSerializer As New XmlSerializer(GetType(UserStatistic))
            Dim builder As New System.Text.StringBuilder()
            Dim writer As New StringWriter(builder, System.Globalization.CultureInfo.InvariantCulture)
            xmlSerializer.Serialize(writer, Me)
            Return builder.ToString
        End Function
    End Class

    <Serializable()>
    Public Class EveDay

        Public Sub New()
            ' 100 counters, so valid codes for AddEve and GetCountCodeEvent are 0 to 99; any other
            ' code throws IndexOutOfRangeException.
            ReDim Me._Counts(99)
        End Sub

        Public Function GetCountAllEvent() As Integer
            Dim count As Integer = 0
            Dim i As Integer
            For i = 0 To _Counts.Length - 1
                count += _Counts(i)
            Next
            Return count
        End Function


        Public Function GetCountCodeEvent(ByVal code As Integer) As Integer
            Return _Counts(code)
        End Function


        Private _Time As Date

        Public Property EveData As DateTime
            Get
                Return Me._Time
            End Get
            Set(ByVal value As DateTime)
                Me._Time = value
            End Set
        End Property

        Private _Counts() As Integer
        ''' <summary>
        ''' Assigning a new array here changes the range of valid codes to that array's length.
        ''' </summary>
        Public Property Counts As Integer()
            Get
                Return Me._Counts
            End Get
            Set(ByVal value As Integer())
                Me._Counts = value
            End Set
        End Property


        Public Sub AddEve(ByVal codeCom As Integer)
            Me._Counts(codeCom) += 1

        End Sub


    End Class

End Namespace
