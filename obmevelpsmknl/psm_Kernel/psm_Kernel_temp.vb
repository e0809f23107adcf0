' Defines containers for named tabs and for seven fixed groups of string sets, plus a helper that
' finds which given type names occur among the global PrTrasses items.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Namespace psm_Kernel
Public Class COL_TAB
    Public color As Integer
    Public tName As String
    Public Recs As List(Of String)
    Sub New(ByVal n As String)
        Me.tName = n
        Me.Recs = New List(Of String)
    End Sub
End Class

Public Class Col_Tabs
    Public cTabs As List(Of COL_TAB)
    ''' <summary>
    ''' Bound 6 gives seven slots, matching the seven names in the constructor; adding a group means
    ''' changing both, or the loop reads past grpNames.
    ''' </summary>
    Public GrpColum(6) As DT_GRP_COL_TAB
    Sub New()
        Dim grpNames() As String = {"Днище", "Рабочая часть", "Перекрытия", "Горловина", "Лестница", "Опорно-укрывные элементы", "Люк"}
        Me.cTabs = New List(Of COL_TAB)
        Dim i As Integer
        For i = 0 To Me.GrpColum.Length - 1
            Me.GrpColum(i) = New DT_GRP_COL_TAB(grpNames(i))
        Next
    End Sub
End Class

Public Class DT_GRP_COL_TAB
    Public Name As String
    Public hs As HashSet(Of String)
    Public Sub New(ByVal _Name As String)
        Me.Name = _Name
        Me.hs = New HashSet(Of String)
    End Sub
End Class

Public Class functional
    ''' <summary>
    ''' Each PrTrasses item is read late-bound through TypeComm; empty type names are skipped and
    ''' the inner loop stops at the first match. For types {"A", "", "B"} and items with TypeComm
    ''' "B", "B", "C" the result is {"B"}.
    ''' </summary>
    Public Shared Function AddTabs(ByRef types() As String) As HashSet(Of String)
        Dim pos As Object
        Dim typ As String
        Dim hs As New HashSet(Of String)
        For Each pos In PrTrasses
            For Each typ In types
                If typ <> "" Then
                    If pos.TypeComm = typ Then
                        hs.Add(typ)
                        Exit For
                    End If
                End If
            Next
        Next
        Return hs
    End Function
End Class
End Namespace
