' Two typed collections built on CollectionBase: Trasses holds Trassa items and Communics holds
' Communic items, and each wraps the inner List with typed Add, Insert, Remove and a default Item
' property. Both offer lookups by ID or name that run a LINQ query and return its first match, or
' Nothing when there is none. Trasses can serialize itself to XML and compress that text, and
' totals network length by communication type. Communics finds communications by axis ID, either
' through their own AXE or through their owning trassa, and can narrow the result by profile
' position and height; it also saves to and loads from XML text.
#Region " Imports "

Imports System.IO
Imports System.Text
Imports psm_u_data.StringExtension
Imports System.Xml.Serialization

Imports obmevel.psm_knl.psm_Kernel
#End Region ' Imports

Namespace psm_Kernel

    <Serializable()>
    Public Class Trasses
        Inherits CollectionBase
        Public ActiveIndex As Integer = -1
        ''' <summary>
        ''' Set only by the New(isserv) constructor; dialogInfo uses it to choose the dialog label.
        ''' </summary>
        Private IsServer As Boolean



        ''' <summary>
        ''' The whole collection is written through a StringWriter into a StringBuilder. Any
        ''' exception returns Nothing instead of propagating, and To_ZIP relies on that.
        ''' </summary>
        Public Function XmlToString_Trasses() As String
            Try
                Dim XML_SERIALISER As New XmlSerializer(GetType(Trasses))
                Dim FrBuilder As New StringBuilder
                Dim writer As New StringWriter(FrBuilder, System.Globalization.CultureInfo.InvariantCulture)
                XML_SERIALISER.Serialize(writer, Me)
                Return FrBuilder.ToString
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Returns Nothing when serialization failed; otherwise it returns the GZip-compressed XML
        ''' text.
        ''' </summary>
        Public Function To_ZIP() As String
            Dim _str As String = Nothing
            Dim v1 = XmlToString_Trasses()
            If v1 IsNot Nothing Then


                ' Code page 1251 is passed to the compressor, so whoever decompresses the text
                ' must use the same encoding.
                _str = Global.psm_u_data.StringExtension.GZipCompress(v1, IO.Compression.CompressionMode.Compress, System.Text.Encoding.GetEncoding(1251))
            End If
            Return _str
        End Function


        ''' <summary>
        ''' For each item, scans types until the first non-empty entry equal to its TypeComm, and
        ''' adds that entry to the set. For example, types {"A", "", "B"} with items typed "B", "B"
        ''' and "C" gives {"B"}. The HashSet drops duplicates and empty entries are skipped. The
        ''' array is only read.
        ''' </summary>
        Public Function AddTabs(ByRef types As String()) As HashSet(Of String)
            Dim [set] As New HashSet(Of String)
            For Each i In Me
                For Each s As String In types
                    If s <> "" Then
                        If i.TypeComm = s Then
                            [set].Add(s)
                            Exit For
                        End If
                    End If
                Next
            Next
            Return [set]
        End Function

        ''' <summary>
        ''' Cached total, updated only when Get_LenAll is called with an empty type. Until then it
        ''' may be stale.
        ''' </summary>
        Private _LEN_ALL As Double
        <System.ComponentModel.DisplayName("Общая длина сетей, м.")>
        Public ReadOnly Property LEN_ALL As Double
            Get
                Return _LEN_ALL
            End Get
        End Property
        ''' <summary>
        ''' Sums Get_Len_Full over items whose TypeComm equals the argument; an empty argument
        ''' matches every item. With items A=10 and B=5, "A" gives 10 and "" gives 15, and the ""
        ''' call also stores 15 in LEN_ALL.
        ''' </summary>
        Public Function Get_LenAll(_TypeComm As String) As Double
            Dim len As Double = 0
            For i As Integer = 0 To Count - 1
                If (Me(i).TypeComm = _TypeComm) Or (_TypeComm = "") Then
                    len += Me(i).Get_Len_Full
                End If
            Next
            If _TypeComm = "" Then _LEN_ALL = len
            Return len
        End Function

        Public Function dialogInfo() As CustomCollection
            If IsServer Then
                Return New CustomCollection(Me.Count, "trs", False, "Сервер проектов")
            Else
                Return New CustomCollection(Me.Count, "trs", False, "")
            End If
        End Function

        Public Function ToList() As List(Of Trassa)
            Dim myLIST As New List(Of Trassa)
            For Each trs As Trassa In Me
                myLIST.Add(trs)
            Next
            Return myLIST
        End Function

        Public Function FindById(id As String) As Trassa
            ' The query is deferred. ElementAt(0) throws when nothing matches, and the Catch turns
            ' that, or any error raised while evaluating items, into Nothing. The first match in
            ' list order wins.
            Dim findedResult = From Trassa In Me Where Trassa.AXE.ID = id
            Try
                FindById = findedResult.ElementAt(0)
            Catch ex As Exception
                FindById = Nothing
            End Try
        End Function
        Public Function FindByName(Name As String) As Trassa
            Dim findedResult = From Trassa In Me Where Trassa.SolutionName = Name
            Try
                FindByName = findedResult.ElementAt(0)
            Catch ex As Exception
                FindByName = Nothing
            End Try
        End Function
        Public Function FindByIndexPIKET(IndexPiket As String) As Trassa
            Dim findedResult = From Trassa In Me Where Trassa.INDEX_PIK = IndexPiket
            Try
                FindByIndexPIKET = findedResult.ElementAt(0)
            Catch ex As Exception
                FindByIndexPIKET = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Removes only the first item with no AXE. Exit Sub is needed because removal shifts later
        ''' indices while the loop bound stays fixed. To clear every such item, call it repeatedly.
        ''' </summary>
        Public Sub RemoveAxe_IsNothing()
            For itr As Integer = 0 To Me.Count - 1
                Dim tr As Trassa = Me(itr)
                If tr.AXE Is Nothing Then
                    Me.Remove(itr)
                    Exit Sub
                End If
            Next
        End Sub

        Public Sub Add(ByVal item As Trassa)
            ' Any error raised by the add is swallowed, so Add never throws.
            On Error Resume Next
            List.Add(item)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal val As Trassa)
            List.Insert(index, val)
        End Sub

        Public Sub Remove(ByVal Index As Integer)
            ' Valid indices are 0 to Count-1; anything else raises ArgumentOutOfRangeException
            ' before the list is touched.
            If Index > Count - 1 Or Index < 0 Then
                Throw New ArgumentOutOfRangeException("Index", "Индекс вне диапазона")
            Else
                List.RemoveAt(Index)
            End If
        End Sub

        Default Public Property Item(ByVal index As Integer) As Trassa
            Get
                Try
                    ' An empty slot, an out-of-range index or any other error yields Nothing, so
                    ' callers test for Nothing. The setter has no such guard.
                    If List.Item(index) IsNot Nothing Then Return CType(List.Item(index), Trassa) Else Return Nothing
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(ByVal value As Trassa)
                List.Item(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Parameterless constructor; XmlSerializer needs it to deserialize this type.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(isserv As Boolean)

            IsServer = isserv

        End Sub

    End Class

    <Serializable()>
    Public Class Communics
        Inherits CollectionBase

        Public Function dialogInfo() As CustomCollection
            ' Unlike Trasses, this always uses an empty label.
            Return New CustomCollection(Me.Count, "cmm", False, "")
        End Function
        Public Sub SelectedReset()
            For i As Integer = 0 To Count - 1
                ' Goes through the Item getter, so each index must hold a Communic.
                Me(i).Selected = False
            Next
        End Sub
        Public Sub Add(ByVal item As psm_Kernel.Communic)
            On Error Resume Next
            List.Add(item)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal val As psm_Kernel.Communic)
            List.Insert(index, val)
        End Sub

        Public Sub Remove(ByVal Index As Integer)
            If Index > Count - 1 Or Index < 0 Then
                Throw New ArgumentOutOfRangeException("Index", "Индекс вне диапазона")
            Else
                List.RemoveAt(Index)
            End If
        End Sub

        Default Public Property Item(ByVal index As Integer) As Communic
            Get
                ' An out-of-range index leaves the return value at its default, Nothing.
                On Error Resume Next
                Return CType(List.Item(index), Communic)
            End Get
            Set(ByVal value As Communic)
                List.Item(index) = value
            End Set
        End Property

        Public Function FindByHandelID(h_ID As String) As Communic
            Dim findedResult = From Communic In Me Where Communic.AXE.ID = h_ID
            Try
                FindByHandelID = findedResult.ElementAt(0)
            Catch ex As Exception
                FindByHandelID = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Gets candidates from FindByHandelIDs. If a non-project search finds none, it retries in
        ''' project mode but keeps isProj False for the match test. It then returns the first
        ''' candidate whose ProfPos.x equals ProfPosX exactly.
        ''' </summary>
        Public Function FindByHandelIDs_ByX(h_ID As String, isProj As Boolean, TrassaSeftID As String, ProfPosX As Double, HZ As descrH) As Communic
            Dim comms = FindByHandelIDs(h_ID, isProj, TrassaSeftID)
            If comms Is Nothing AndAlso isProj = False Then
                comms = FindByHandelIDs(h_ID, True, TrassaSeftID)
            End If
            If comms IsNot Nothing Then
                For Each cm As Communic In comms
                    If cm IsNot Nothing AndAlso ProfPosX = cm.ProfPos.x Then
                        ' In project mode a match also needs both ProfPos.H1 and HZ present and
                        ' their H values equal. Otherwise the loop moves on to the next candidate.
                        If isProj = False Then Return cm Else If Not cm.ProfPos.H1 Is Nothing And Not HZ Is Nothing Then If HZ.H = cm.ProfPos.H1.H Then Return cm
                    End If
                Next
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Project mode matches on the owning trassa's AXE.ID; the other mode matches on the item's
        ''' own AXE.ID. Both skip autoFutlar items and IDs equal to TrassaSeftID. An empty result or
        ''' any exception returns Nothing, never an empty collection.
        ''' </summary>
        Public Function FindByHandelIDs(h_ID As String, isProj As Boolean, TrassaSeftID As String) As Communics
            If isProj Then
                ' Items without myTrassa are filtered into resComms first. The second query then
                ' reads myTrassa.AXE.ID, and this pre-filter keeps it off null trassas.
                Dim findedResult = From Communic In Me Where Not (Communic.myTrassa Is Nothing) And (Not Communic.autoFutlar)
                Dim resComms As New Communics

                Try

                    For Each trm In findedResult.ToArray
                        resComms.Add(trm)
                    Next
                Catch ex As Exception
                    Return Nothing
                End Try

                Dim findedResult2 = From Communic In resComms Where (Communic.myTrassa.AXE.ID = h_ID) And (Communic.myTrassa.AXE.ID <> TrassaSeftID)
                Try
                    Dim trsscoolection As New Communics
                    Dim projComms = findedResult2.ToList
                    For itx = 0 To projComms.Count - 1
                        trsscoolection.Add(projComms(itx))
                    Next
                    If trsscoolection.Count = 0 Then
                        Return Nothing
                    Else
                        Return trsscoolection
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try

            Else

                ' Direct mode reads each item's own AXE, so an item without one raises an error,
                ' and the Catch turns that into Nothing.
                Dim findedResult3 = From Communic In Me Where (Communic.AXE.ID = h_ID) And
                    Not (Communic.autoFutlar) And (Communic.AXE.ID <> TrassaSeftID)
                Try
                    Dim resultCollection As New Communics
                    For Each cm In findedResult3.ToArray
                        resultCollection.Add(cm)
                    Next
                    If resultCollection.Count = 0 Then
                        Return Nothing
                    Else
                        Return resultCollection
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try

            End If
        End Function
        ''' <summary>
        ''' No error handling here: serializer exceptions reach the caller, and Save catches them.
        ''' </summary>
        Public Function XmlToString() As String
            Dim XML_SERIALISER As New XmlSerializer(GetType(Communics))
            Dim FrBuilder As New StringBuilder
            Dim writer As New StringWriter(FrBuilder, System.Globalization.CultureInfo.InvariantCulture)
            XML_SERIALISER.Serialize(writer, Me)
            Return FrBuilder.ToString
        End Function
        Public Function Save(FileName As String) As Boolean
            Try
                ' The file is written in code page 1251, so readers must decode it with the same
                ' encoding before passing the text to FromXmlString.
                System.IO.File.WriteAllText(FileName, XmlToString(), System.Text.Encoding.GetEncoding(1251))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Any failure, whether while building the serializer or while deserializing, ends at the
        ''' final Return Nothing.
        ''' </summary>
        Public Shared Function FromXmlString(xmlStr As String) As Communics
            Try
                Dim XML_SERIALISER As New XmlSerializer(GetType(Communics))
                Dim reader As New StringReader(xmlStr)
                Try
                    Return CType(XML_SERIALISER.Deserialize(reader), Communics)
                Catch ex2 As Exception
                End Try
            Catch ex As Exception
            End Try
            Return Nothing
        End Function


    End Class

End Namespace
