' Compares two objects by the value of one named property found through reflection, for sorts that
' take an IComparer. The direction comes from a Windows Forms SortOrder, which defaults to
' Ascending; None makes every pair compare equal.
Imports System.Windows.Forms

Namespace psm_Kernel
Public Class SimpleComparer
    Implements System.Collections.IComparer
        Private _propertyToSort As String
        Private _sortOrder As SortOrder
        Public Sub New(ByVal propertyToSort As String)
            Me.New(propertyToSort, SortOrder.Ascending)
        End Sub

        Public Sub New(ByVal propertyToSort As String, ByVal sortOrder As SortOrder)
            _propertyToSort = propertyToSort
            _sortOrder = sortOrder
        End Sub

        Public Function Compare(ByVal _x As Object, ByVal _y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' The property is looked up on the first object's type and then read from both
            ' objects, so both must expose it; an unknown name leaves pi Nothing.
            Dim pi As System.Reflection.PropertyInfo = _x.[GetType]().GetProperty(PropertyToSort)
            If SortOrder = SortOrder.None OrElse pi.GetValue(_x, Nothing) = pi.GetValue(_y, Nothing) Then
                Return 0
            End If

            ' Values are compared late-bound, so their type must support = and >. Example: 5
            ' against 3 gives 1 when Ascending and -1 when Descending.
            If pi.GetValue(_x, Nothing) > pi.GetValue(_y, Nothing) Then
                If SortOrder = SortOrder.Ascending Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                If SortOrder = SortOrder.Ascending Then
                    Return -1
                Else
                    Return 1
                End If
            End If
        End Function

        Public Property SortOrder() As SortOrder
            Get
                Return _sortOrder
            End Get
            Set(ByVal value As SortOrder)
                _sortOrder = value
            End Set
        End Property

        Public Property PropertyToSort() As String
            Get
                Return _propertyToSort
            End Get
            Set(ByVal value As String)
                _propertyToSort = value
            End Set
        End Property
    End Class
End Namespace
