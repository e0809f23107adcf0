' Loads a class library from a file path and creates an instance of a named type in it by
' reflection; both functions return Nothing on failure, but only Load_Class shows the error in a
' message box.
Imports obmevel.psm_atm

Public Module psm_External_function

    Public Function Load_Class(ByVal dllFile As String, ByVal ClassName As String) As Object
        'стандартный вариант подключения
        Try
            Dim mOBJ As Object
            Dim Ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(dllFile)
            ' An unknown type name makes GetType return Nothing, so CreateInstance throws and the
            ' Catch block reports it.
            mOBJ = Activator.CreateInstance(Ass.GetType(ClassName))
            If Not mOBJ Is Nothing Then
                Return mOBJ
            Else
                Ass = Nothing
            End If
        Catch ex As Exception
            psm_Msg_Box("Err load class " & vbCrLf & ex.Message & " для класса " & ClassName, vbOKOnly, "ПС Профиль")
            Return Nothing
        End Try
        Return Nothing
    End Function

    Public Function Create_Inst_ClassName(ByVal dllFile As String, ByVal ClassName As String) As Object
        Try
            Dim mOBJ As Object
            Dim Ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(dllFile)
            mOBJ = Activator.CreateInstance(Ass.GetType(ClassName))
            Return mOBJ  'установка создания определённого класса
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Module
