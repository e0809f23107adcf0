' Keeps the user's library of sections in one collection and moves it to and from XML.
' `_ToxmlString` serializes the whole object with `XmlSerializer`. `SaveLocalDisk` writes that
' text to a fixed file under the working application path, and `SaveLocalDWG` hands the object to
' a drawing-side command. `FromXmlString` rebuilds an instance from text, and `fileNameRemote`
' builds the same relative file path under the current user's statistics folder.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO

Namespace Sec_Clsses
    <Serializable()> Public Class Libs
        ''' <summary>
        ''' Starts as an empty collection, so `Secs` is never Nothing on a new instance unless it is
        ''' assigned Nothing later. `XmlSerializer` reads and writes the library through the public
        ''' property.
        ''' </summary>
        Dim _Secs As Object = New SecUserCollection
        Public Property Secs() As SecUserCollection
            Get
                Return _Secs
            End Get
            Set(ByVal value As SecUserCollection)
                _Secs = value
            End Set
        End Property
        <DisplayName("Хранение"), Description("Имя файла в котором хранятся данные конструкции сечений")> Public ReadOnly Property FileName As String
            Get

                Return psm_function_system.sys_GetAppPathWork(True) & "\RESOURCES\psm_sec.xml"
            End Get
        End Property

        Public ReadOnly Property fileNameRemote As String
            Get
                ' When the settings lookup throws, the property returns an empty string instead of
                ' an exception, so callers must check for it.
                Try
                    Dim F As String = obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.GET_PATH_CURRENT_USER_FOR_STAT() & "\RESOURCES\psm_sec.xml"
                    Return obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.GET_PATH_CURRENT_USER_FOR_STAT() & "\RESOURCES\psm_sec.xml"
                Catch ex As Exception
                    Return ""
                End Try

            End Get
        End Property

        Sub SaveLocalDWG()
            ' Passes the whole library object, not its XML text, to the drawing command.
            psm_acad_Global.ObjAcCmd.COMM_XREC_SAVE_SECS_SOLUTION(Me)
        End Sub
        Sub SaveLocalDisk()
            ' The statistics entry is recorded before the write, so it is counted even when the
            ' write fails.
            psm_acad_Global.ObjAcCmd.COMM_STATISTIC_ADD(STAT_SEC_SAVE)
            Try
                ' Written in code page 1251; a write error is shown to the user.
                File.WriteAllText(FileName, _ToxmlString(), System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception
                psm_function_system.psm_Msg_Box("Ошибка записи данных в файл " & FileName & "." & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try
        End Sub

        ''' <summary>
        ''' DTD processing is prohibited and no resolver is set, so the input cannot pull in
        ''' external entities. Malformed input makes `Deserialize` throw `InvalidOperationException`
        ''' to the caller.
        ''' </summary>
        Public Shared Function FromXmlString(ByVal xmlStr As String) As Libs
            Dim serializer As New XmlSerializer(GetType(Libs))
            Dim stringReader As New StringReader(xmlStr)
            Dim settings As New System.Xml.XmlReaderSettings()
            settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            Dim obj As Libs = CType(serializer.Deserialize(System.Xml.XmlReader.Create(stringReader, settings)), Libs)
            stringReader.Close()
            Return obj
        End Function

        Public Function _ToxmlString() As String
            Dim serializer As New XmlSerializer(GetType(Libs))
            ' Invariant culture keeps number formatting the same whatever the user's locale is.
            Dim stringWriter As New StringWriter(New System.Text.StringBuilder, System.Globalization.CultureInfo.InvariantCulture)
            serializer.Serialize(stringWriter, Me)
            Return stringWriter.GetStringBuilder.ToString()
        End Function
    End Class
End Namespace
