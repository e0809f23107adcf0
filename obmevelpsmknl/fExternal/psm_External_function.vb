Imports System.Reflection

Namespace fExternal

    Public Module psm_External_function

        '''<summary>
        '''Функция загружает класс из DLL и создает его экземляр
        '''</summary>
        Public Function Load_Class(dllFile As String, ClassName As String) As Object
            Try
                Dim TheDll As Assembly = Assembly.LoadFrom(dllFile)
                Dim ob As Object = Activator.CreateInstance(TheDll.GetType(ClassName))
                If Not ob Is Nothing Then Return ob
                TheDll = Nothing
            Catch ex As Exception
                MsgBox(ex.Message)
                Return Nothing
            End Try
        End Function

        '''<summary>
        '''Функция создает экземляр класса из DLL и возвращает его 
        ''' Предполагается что его нет в списке
        '''</summary>
        Public Function Create_Inst_ClassName(dllFile As String, ClassName As String) As Object
            Try
                Dim TheDll As Assembly = Assembly.LoadFrom(dllFile)
                Dim ob As Object = Activator.CreateInstance(TheDll.GetType(ClassName))
                Create_Inst_ClassName = ob
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Module

End Namespace
