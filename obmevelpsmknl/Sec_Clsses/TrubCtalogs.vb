' Holds an ordered collection of named catalogs, each a TrubCatalog built from a name and a list
' of value strings. The constructor fills it from a database's global catalogs: index 1 first, or
' built-in defaults, then index 0, or its own defaults, then index 11 through the loader that
' skips blank lines. The final order is therefore catalog 1 entries, then catalog 0 entries, then
' catalog 11 entries, reached by position or by name.
Imports obmevel.psm_knl.psm_Kernel

Namespace Sec_Clsses
Public Class TrubCtalogs
    Inherits CollectionBase

    Public Sub New(ByVal DB As obmevel.psm_knl.psm_db)
        If Load_TrubsCatalog_From_psmDB(DB, 1) = False Then
            ' Runs only when the first load fails; its Clear drops any entries that load added
            ' before failing.
            CreateDefaultTrub_IZO_Catalogs()
        End If
        If Load_TrubsCatalog_From_psmDB(DB, 0) = False Then
            ' Appended without clearing, so entries from index 1 or its defaults stay ahead of
            ' these.
            CreateDefaultTrub_Catalogs()
        End If
        ' The result is ignored; a missing or empty catalog 11 simply adds nothing.
        psm_database_Laod_Reservuar(DB, 11)
    End Sub
    ''' <summary>
    ''' Returns False for a null database, a missing or empty catalog, or any exception, leaving
    ''' entries added before the exception in place.
    ''' </summary>
    Public Function psm_database_Laod_Reservuar(ByVal db As obmevel.psm_knl.psm_db, ByVal indexGlobalCatalog As Integer) As Boolean
        Try
            If db Is Nothing Then Return False
            If db.GetListGlobalCatalogs(indexGlobalCatalog) Is Nothing Then Return False

            With db.GetListGlobalCatalogs(indexGlobalCatalog)
                If .RecordsCatalog.Count = 0 Then Return False

                Dim vals As List(Of String)
                Dim i1 As Integer


                ' RecordsCatalog alternates names at even indices with value blocks at odd ones.
                ' With 4 records i takes 1 and 3, pairing records 0/1 and 2/3; an odd count leaves
                ' the final name unpaired and skipped, and a count of 1 adds nothing yet returns
                ' True.
                For i = 1 To .RecordsCatalog.Count - 1 Step 2
                    vals = New List(Of String)
                    Dim record As String
                    record = .RecordsCatalog(i)
                    Dim rec As String() = record.Split(Chr(10))

                    For i1 = 0 To rec.Count - 1

                        ' A block "57х3.5" & Chr(10) & "76х?" & Chr(10) splits into three pieces;
                        ' the trailing empty one is dropped here, leaving two values.
                        If rec(i1).Trim = "" Then Continue For
                        vals.Add(rec(i1))
                    Next
                    Add(New TrubCatalog(.RecordsCatalog(i - 1), vals))
                Next
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The constructor uses the False result to decide whether to add the default catalogs.
    ''' </summary>
    Public Function Load_TrubsCatalog_From_psmDB(ByVal db As obmevel.psm_knl.psm_db, ByVal indexGlobalCatalog As Integer) As Boolean
        Try
            If db Is Nothing Then Return False
            If db.GetListGlobalCatalogs(indexGlobalCatalog) Is Nothing Then Return False

            With db.GetListGlobalCatalogs(indexGlobalCatalog)
                If .RecordsCatalog.Count = 0 Then Return False

                Dim vals As List(Of String)
                Dim i1 As Integer


                For i = 1 To .RecordsCatalog.Count - 1 Step 2
                    vals = New List(Of String)
                    Dim record As String
                    record = .RecordsCatalog(i)
                    Dim rec As String() = record.Split(Chr(10))

                    For i1 = 0 To rec.Count - 1
                        ' Every piece is kept here, so a trailing line feed leaves an empty string
                        ' at the list's end.
                        vals.Add(rec(i1))
                    Next
                    Add(New TrubCatalog(.RecordsCatalog(i - 1), vals))
                Next
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Private Sub CreateDefaultTrub_Catalogs()
        Add(New TrubCatalog("Ст.тр.(ГОСТ 10704-91) для футляра", New sValues("325х6", "426х7", "530х?", "630х8", "820х?", "920х?", "1020х?", "1220х?").List))
        Add(New TrubCatalog("Ст.тр.(ГОСТ 10704-91)", New sValues("57х3.5", "76х?", "89х?", "108х4", "133х?", "159х4.5", "219х?", "273х?", "325х6", "426х7", "530х?", "630х8").List))
        Add(New TrubCatalog("Тр.чуг.(ТУ 1461-037-50254094-2008)", New sValues("100", "150", "200", "250", "300", "350", "400", "500", "600", "700", "800", "900", "1000").List))
    End Sub
    Private Sub CreateDefaultTrub_IZO_Catalogs()
        Clear()
        Add(New TrubCatalog("Ст.тр.ППУ", New sValues("45:125", "57:125", "76:140", "89:160", "108:180", "133:225", "159:250", "219:315", "273:400", "325:450", "426:560", "530:710", "630:800", "720:900", "820:1000", "920:1100", "1020:1200", "1220:1425", "1420:1600").List))
        Add(New TrubCatalog("Ст.тр.МВ,а/ц.корка", New sValues("57:157", "76:176", "89:249", "108:268", "133:293", "159:319", "219:379", "273:463", "325:515", "426:616", "530:740", "630:810", "720:900", "820:1000", "920:1100", "1020:1200", "1220:1420", "1420:1620").List))
        Add(New TrubCatalog("Ст.тр.МВ,оцинковка", New sValues("57:197", "76:197", "89:229", "108:248", "133:273", "159:299", "219:359", "273:433", "325:485", "426:586", "530:710", "630:810", "720:900", "820:1000", "920:1100", "1020:1200", "1220:1420", "1420:1620").List))
        Add(New TrubCatalog("Касафлекс", New sValues("55:110", "66:125", "86:140", "109:160", "143:200").List))
        Add(New TrubCatalog("Изопрофлекс", New sValues("50:90", "63:100", "75:110", "90:110", "90:125", "110:145", "140:180", "160:200").List))
        Add(New TrubCatalog("Изопрофлекс-115А", New sValues("50:100", "63:110", "75:125", "90:145", "110:160", "125:180", "140:200", "160:225").List))
    End Sub
    Private Function SetListFromArray(ByVal ar As String()) As List(Of String)
        Dim lst As New List(Of String)
        For i1 = 0 To ar.Length - 1
            lst.Add(ar(i1))
        Next
        Return lst
    End Function
    Public Function dialogInfo() As CustomCollection
        Return New CustomCollection(Me.Count, "", False, "")
    End Function
    Public Sub Add(ByVal item As TrubCatalog)
        ' Errors are swallowed, so an item CollectionBase rejects, such as Nothing, is silently
        ' not added.
        On Error Resume Next
        List.Add(item)
    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal val As TrubCatalog)
        List.Insert(index, val)
    End Sub

    Public Sub Remove(ByVal Index As Integer)
        If Index > (Count - 1) Or Index < 0 Then
            Throw _
                New System.ArgumentOutOfRangeException("Индекс вне диапазона")
        Else
            List.RemoveAt(Index)
        End If
    End Sub

    Default Public Property Item(ByVal index As Integer) As TrubCatalog
        Get
            ' An out-of-range index returns Nothing instead of throwing; the setter has no such
            ' guard.
            On Error Resume Next
            Return DirectCast(List(index), TrubCatalog)
        End Get
        Set(ByVal value As TrubCatalog)
            List(index) = value
        End Set
    End Property

    Public Function FindByName(ByVal _Name As String) As TrubCatalog


        Dim sel = From TrubCatalog In Me.Cast(Of Object)() Where TrubCatalog.Name = _Name
        Try
            ' ElementAt(0) throws when nothing matched, which becomes Nothing; among duplicate
            ' names the first in list order wins.
            Return sel.ElementAt(0)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
End Namespace
