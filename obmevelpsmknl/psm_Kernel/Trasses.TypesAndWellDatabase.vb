Namespace psm_Kernel

    Partial Public Class Trasses

        ''' <summary>Routes of one network type.</summary>
        Public Function FindByType(ByVal TypeComm As String) As List(Of Trassa)
            Dim res As New List(Of Trassa)
            For Each trs As Trassa In Me
                If trs IsNot Nothing AndAlso trs.TypeComm = TypeComm Then res.Add(trs)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Takes the routes off the local server: each route forgets its publication, and with
        ''' DeleteFiles the published files are deleted too.
        ''' </summary>
        Public Sub RESET_TRASSES(ByVal DeleteFiles As Boolean)
            For Each trs As Trassa In Me
                If trs Is Nothing Then Continue For
                Dim fn As String = trs.ShowDiaPublicFile
                If DeleteFiles AndAlso trs.IsValid(fn) AndAlso File.Exists(fn) Then File.Delete(fn)
                trs.PublicFile = ""
                trs.SaveLocal_MainData()
            Next
        End Sub

        ''' <summary>Publishes the routes: writes them, zipped, to the file public_path of the local server.</summary>
        Public Function Send_To_Loacal_Server(ByVal public_path As String) As Boolean
            Dim zip As String = To_ZIP()
            If zip Is Nothing Then Return False
            Try
                File.WriteAllText(public_path, zip)
                Return File.Exists(public_path)
            Catch ex As Exception
                psm_function_system.psm_Msg_Box("Ошибка записи данных в файл " & public_path & "." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
                Return False
            End Try
        End Function

#Region "Wells of all routes"
        ''' <summary>The wells of all routes, gathered by GET_DATABASE_COLODEC_ALL.</summary>
        <NonSerialized(), Xml.Serialization.XmlIgnore()>
        Public DataBaseColodec As New List(Of DataColdec)

        ''' <summary>
        ''' Gathers the visible wells of every route, each tied to its pipes: the start well of each
        ''' pipe and the end well of the last one.
        ''' </summary>
        Public Sub GET_DATABASE_COLODEC_ALL()
            DataBaseColodec.Clear()
            For Each trs As Trassa In Me
                If trs Is Nothing OrElse trs.Trubs Is Nothing Then Continue For
                For i As Integer = 0 To trs.Trubs.Count - 1
                    Dim trb As Communic = trs.Trubs(i)
                    If trb.LColVis AndAlso trb.dtColLeft IsNot Nothing Then
                        trb.dtColLeft._RightTrb = trb
                        trb.dtColLeft._LeftTrb = trb.GetPrevTrb(1)
                        DataBaseColodec.Add(trb.dtColLeft)
                    End If
                    If i = trs.Trubs.Count - 1 AndAlso trb.RColVis AndAlso trb.dtColRight IsNot Nothing Then
                        trb.dtColRight._LeftTrb = trb
                        trb.dtColRight._RightTrb = Nothing
                        DataBaseColodec.Add(trb.dtColRight)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' The gathered wells of routes of one type: those of rain inlet connections (isDk) and
        ''' those of the main lines (isMg).
        ''' </summary>
        Public Function SELECT_DATABASE_COLODEC(ByVal TypeComm As String, ByVal isDk As Boolean, ByVal isMg As Boolean) As List(Of DataColdec)
            Dim res As New List(Of DataColdec)
            For Each dc As DataColdec In DataBaseColodec
                Dim trs As Trassa = dc.GetTrassa()
                If trs Is Nothing OrElse trs.TypeComm <> TypeComm Then Continue For
                If (isDk And trs.Is_DP_Resh) Or (isMg And Not trs.Is_DP_Resh) Then res.Add(dc)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Wells of the main lines of one type, of one kind (1 existing, 2 projected), leaving out
        ''' the wells whose number holds excludeMark.
        ''' </summary>
        Public Function getBaseColodec(ByVal TypeComm As String, ByVal kind As Integer, ByVal excludeMark As String) As List(Of DataColdec)
            If DataBaseColodec.Count = 0 Then GET_DATABASE_COLODEC_ALL()
            Dim status As String = If(kind = 1, "Существующий", "Проектируемый")
            Dim res As New List(Of DataColdec)
            For Each dc As DataColdec In SELECT_DATABASE_COLODEC(TypeComm, False, True)
                If dc.Status <> status Then Continue For
                If excludeMark <> "" AndAlso dc.Col_Number IsNot Nothing AndAlso dc.Col_Number.IndexOf(excludeMark) <> -1 Then Continue For
                res.Add(dc)
            Next
            Return res
        End Function
#End Region

    End Class
End Namespace
