' Provides a typed list of universal sections on top of `CollectionBase`, with a lookup by name
' and a three-mode filter by section type. `Add` and the indexer getter swallow errors. `Insert`,
' `Remove` and the indexer setter let them propagate or throw.
Namespace Sec_Clsses

    <Serializable()> Public Class SecUserCollection
        Inherits CollectionBase
        Public Function dialogInfo() As obmevel.psm_knl.psm_Kernel.CustomCollection
            ' Only the current `Count` varies, and the other arguments are fixed.
            Return New obmevel.psm_knl.psm_Kernel.CustomCollection(Count, "", False, "")

        End Function
        Public Sub Add(item As psm_uni_Sec.psm_Universal_Sec)
            ' Any exception from the list is swallowed, so a rejected item, such as Nothing, is
            ' simply not added.
            On Error Resume Next
            Me.List.Add(item)
        End Sub
        Public Sub Insert(ByVal index As Integer, ByVal val As psm_uni_Sec.psm_Universal_Sec)
            Me.List.Insert(index, val)
        End Sub

        Public Function FindByName(ByVal Name As String) As psm_uni_Sec.psm_Universal_Sec
            ' The comparison ignores case. With duplicate names, the first entry in list order
            ' wins. No match gives Nothing.
            Dim query = From SC As psm_uni_Sec.psm_Universal_Sec In Me
                        Where SC.Name.ToString.ToUpper = Name.ToUpper

            ' The query runs only when it is indexed here, so errors inside it, such as a Nothing
            ' name, are caught and return Nothing.
            Try
                Return query(0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Function SelectFrom(ByVal SecType As String, ByVal Tcount As Integer, ByVal Dmin As Integer, ByVal Dmax As Integer) As Microsoft.VisualBasic.Collection
            Try
                Dim rColl As New Microsoft.VisualBasic.Collection

                ' The modes are checked in order: range, then "на опорах", then tube count. (0,
                ' 500) or (100, 100) is not treated as a range.
                Dim is_diapazon As Boolean = Dmin > 0 And Dmax > 0 And Dmin < Dmax
                Dim is_opory As Boolean = psm_atm.psm_sys.Str_FindSubStr(SecType, "на опорах", True, 0)
                If is_diapazon Then
                    Dim vCabletrays = From SC As psm_uni_Sec.psm_Universal_Sec In Me
                                      Where psm_atm.psm_sys.Str_FindSubStr(SC.SecType, SecType, True, 0) And SC.MaxD >= Dmin And SC.MaxD <= Dmax

                    For i As Integer = 0 To vCabletrays.Count - 1
                        rColl.Add(vCabletrays(i))
                    Next
                ElseIf is_opory Then
                    Dim vCabletrays = From SC As psm_uni_Sec.psm_Universal_Sec In Me
                                      Where psm_atm.psm_sys.Str_FindSubStr(SC.SecType, SecType, True, 0) Or psm_atm.psm_sys.Str_FindSubStr(SC.SecType, "Коллек", True, 0)

                    For i As Integer = 0 To vCabletrays.Count - 1
                        rColl.Add(vCabletrays(i))
                    Next
                Else
                    Dim vCabletrays = From SC As psm_uni_Sec.psm_Universal_Sec In Me
                                      Where psm_atm.psm_sys.Str_FindSubStr(SC.SecType, SecType, True, 0) And (SC.uTCount = Tcount.ToString Or Tcount = 0)

                    For i As Integer = 0 To vCabletrays.Count - 1
                        rColl.Add(vCabletrays(i))
                    Next
                End If
                ' A VB `Collection` is 1-based, so the first match is `rColl(1)`.
                Return rColl
            Catch ex As Exception
                ' Any failure returns Nothing rather than an empty collection.
                Return Nothing
            End Try
        End Function
        Public Sub Remove(ByVal Index As Integer)
            ' With `Count` 3, only indexes 0 to 2 are accepted.
            If Index > Count - 1 Or Index < 0 Then
                Throw New ArgumentOutOfRangeException("Index", "Индекс вне диапазона")
            End If
            List.RemoveAt(Index)
        End Sub
        Default Public Property Item(ByVal index As Integer) As psm_uni_Sec.psm_Universal_Sec
            Get
                ' A bad index makes the getter return Nothing, while the setter throws.
                On Error Resume Next
                Return DirectCast((Me.List.Item(index)), psm_uni_Sec.psm_Universal_Sec)
            End Get
            Set(value As psm_uni_Sec.psm_Universal_Sec)
                Me.List.Item(index) = value
            End Set
        End Property

    End Class
End Namespace
