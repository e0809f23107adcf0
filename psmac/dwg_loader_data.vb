Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl.psm_Kernel
Imports psm_ac.psm_Cmd

Module dwg_loader_data
    ''' <summary>
    ''' Открыть файл проекта в контексте приложения
    ''' </summary>
    ''' <param name="dwgFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FUNC_OPEN_DATABASE(ByVal dwgFileName As String, ByVal With_OpenHost As Boolean) As Database
        Dim db As Database = Nothing

        If With_OpenHost Then
            Dim acadApp As New DwgHost
        End If
        Try
            db = New Database()
        Catch ex As Exception
            Return Nothing
        End Try
        Dim prevDb As Database = Nothing
        If Not db Is Nothing Then
            ' The new database becomes the working database before the file is read and stays so
            ' after a successful return.
            prevDb = HostApplicationServices.WorkingDatabase
            HostApplicationServices.WorkingDatabase = db
        End If
        Try
            ' FileShare.ReadWrite allows opening a file that is already open elsewhere. On
            ' failure, the message is shown and Nothing is returned.
            db.ReadDwgFile(dwgFileName, System.IO.FileShare.ReadWrite, False, Nothing)
            Return db
        Catch ex As Exception
            MsgBox("Не могу прочесть данные из файла " & dwgFileName & vbCr & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            HostApplicationServices.WorkingDatabase = prevDb
            db.Dispose() : Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' пропишем трассе имя и соберем все в одном месте
    ''' </summary>
    ''' <param name="Trs"></param>
    ''' <remarks></remarks>
    Public Sub COMM_TRASSA_SET_NAME_TO_FILE(ByVal Trs As Trassa)
        '' пропишем трассе имя и соберем все в одном месте
        Dim FileMyTrss As String = Trs.MyDWGPlanFileName
        Dim dbTarget As Database = dwg_loader_data.FUNC_OPEN_DATABASE(FileMyTrss, True)
        If dbTarget Is Nothing Then Exit Sub
        Try
            acadnet_Trassa_SetXdata(Trs, "", dbTarget)

            ' CloseInput(True) loads all objects and releases the file, so SaveAs can overwrite the
            ' same path.
            dbTarget.CloseInput(True)

            dbTarget.SaveAs(FileMyTrss, DwgVersion.Current)
        Finally
            If HostApplicationServices.WorkingDatabase Is dbTarget Then HostApplicationServices.WorkingDatabase = Nothing
            dbTarget.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Загрузить все элементы из списка файлов
    ''' </summary>
    ''' <param name="ListFile"></param>
    ''' <remarks></remarks>
    Public Sub COMM_LOAD_ALL(ByVal ListFile As List(Of String))
        ' Files are loaded in list order.
        For Each il As String In ListFile
            milania.dwg_loader.acadnet_load_all(il)
        Next
    End Sub
End Module
