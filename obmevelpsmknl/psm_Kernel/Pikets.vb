' Defines two piket containers. arrPikets is a typed List with rectangle and ID lookups, a slope
' between neighbouring points, and binary save and load through psm_IO, in which each triangle is
' stored as three consecutive point records. Pikets is a late-bound CollectionBase counterpart
' with a range lookup, index-checked removal and XML serialization. Both return a CustomCollection
' for display: arrPikets with "tpsm" and Vis False, Pikets with "opsm" and Vis True.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Serialization

Namespace psm_Kernel
    <Serializable()>
    Public Class arrPikets
        Inherits List(Of piket)

        ''' <summary>
        ''' Appends only when Contains finds no equal piket already present, so a duplicate under
        ''' List equality is dropped; an empty list always takes the item.
        ''' </summary>
        Public Overloads Sub Add(ByRef item As piket, unicum As Boolean)
            If Me.Count > 0 Then
                If Not Me.Contains(item) Then
                    MyBase.Add(item)
                End If
            Else
                MyBase.Add(item)
            End If
        End Sub
        ''' <summary>
        ''' Starting from Double.MinValue lets any height win: heights 3, 7 and 5 give 7, and an
        ''' empty list returns Double.MinValue.
        ''' </summary>
        Public Function MaxH() As Double
            Dim h As Double = Double.MinValue

            For Each o As piket In Me
                h = Math.Max(h, o.H1.H)
            Next

            Return h
        End Function

        Public Function dialogInfo() As CustomCollection
            Return New CustomCollection(Me.Count, "tpsm", False, "")
        End Function
        Public Overloads Sub RemoveByIndex(index As Integer)
            MyBase.RemoveAt(index)
        End Sub
        ''' <summary>
        ''' pRect serves as a rectangle, with its own x,y as the low corner and pRect.Base x,y as
        ''' the high corner, both inclusive; with corners 0,0 and 10,5, a point at 10,5 is kept and
        ''' one at 10.1,2 is not.
        ''' </summary>
        Public Function GetByRect(pRect As piket) As arrPikets
            Dim ResultArr As New arrPikets
            Dim res As arrPikets
            Try
                Dim ArrayLinq As IEnumerable(Of piket) = Me.Where(Function(piket) piket.x >= pRect.x And piket.x <= pRect.Base.x And piket.y >= pRect.y And piket.y <= pRect.Base.y)
                Dim cntring As Integer = 0
                ' Each ElementAt reruns the lazy Where from the start, and the first exception
                ' ends the loop. An error inside the filter, such as pRect.Base being Nothing,
                ' also ends it here, so only the matches found so far are returned.
                Do
                    Try
                        Dim p As piket = ArrayLinq.ElementAt(cntring)
                        ResultArr.Add(p)
                        cntring += 1
                    Catch ex As Exception
                        Exit Do
                    End Try
                Loop
                res = ResultArr
            Catch ex As Exception
                GoTo queqCell
            End Try
            Return res
queqCell:
            Return Nothing
        End Function
        Public Function FindById(id As String) As piket
            Try
                ' Returns the first piket in list order whose ID equals id; with no match
                ' ElementAt throws and Nothing comes back.
                Dim ArrayLinq As IEnumerable(Of piket) = Me.Where(Function(piket) piket.ID = id)
                Return ArrayLinq.ElementAt(0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Function FindBy3Id_(id1 As String, id2 As String, id3 As String) As arrPikets
            Try
                ' Returns the first three matches in list order, not in argument order, and
                ' Nothing when fewer match; duplicate IDs count separately, so two pikets with id1
                ' and one with id2 qualify without id3.
                Dim ArrayLinq As IEnumerable(Of piket) = Me.Where(Function(piket) piket.ID = id1 Or piket.ID = id2 Or piket.ID = id3)
                Dim arrResult As New arrPikets
                If (Not ArrayLinq Is Nothing) Then
                    If ArrayLinq.Count >= 3 Then
                        arrResult.Add(ArrayLinq.ElementAt(0))
                        arrResult.Add(ArrayLinq.ElementAt(1))
                        arrResult.Add(ArrayLinq.ElementAt(2))
                        Return arrResult
                    Else
                        Return Nothing
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns True when the file is absent or when the user answers Yes to the replace prompt;
        ''' a No means the save methods write nothing.
        ''' </summary>
        Public Function CanSaveFile(FileName As String) As Boolean
            Dim res As Boolean
            If FileIO.FileSystem.FileExists(FileName) Then
                Dim selRes As MsgBoxResult = psm_function_system.psm_Msg_Box("Файл с именем " & FileName & " уже существует. Заменить его?", MsgBoxStyle.YesNo, "ПС Профиль")
                res = selRes = MsgBoxResult.Yes
            Else
                res = True
            End If
            Return res
        End Function
        Public Sub SaveAsPiket(FileName As String)
            If CanSaveFile(FileName) Then
                ' FileMode.Create truncates an existing file, which is why the CanSaveFile prompt
                ' comes first; each piket becomes one record keyed by its ID.
                Using bw = New BinaryWriter(File.Open(FileName, FileMode.Create))
                    For Each obj As piket In Me
                        psm_IO.WritePnt(bw, obj, True, obj.ID, False)
                    Next
                End Using
            End If
        End Sub
        Public Sub SaveAsTrg(FileName As String)
            If CanSaveFile(FileName) Then
                Using bw = New BinaryWriter(File.Open(FileName, FileMode.Create))
                    For Each obj As piket In Me
                        ' Writes each triangle as its first vertex keyed by ID_trg, then Base and
                        ' Base.Base with ID "-1"; LoadAsTrg reads in this triple order and takes
                        ' the triangle's ID from the first record.
                        psm_IO.WritePnt(bw, obj, False, obj.ID_trg, True)
                        psm_IO.WritePnt(bw, obj.Base, False, "-1", True)
                        psm_IO.WritePnt(bw, obj.Base.Base, False, "-1", True)
                    Next
                End Using
            End If
        End Sub
        Public Sub LoadAsTrg(FileName As String)
            ' Clears the global Treangles collection, not this list; the triangles that are read
            ' are appended to Me.
            Psm_Global.psm_Vars.Treangles.Clear()
            Dim br As BinaryReader = Nothing
            Dim f As FileStream
            Try
                f = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Catch ex As Exception
                psm_function_system.psm_Msg_Box("Не могу открыть файл с треугольниками " & FileName, MsgBoxStyle.OkOnly, "ПС Профиль")
                Exit Sub
            End Try
            br = New BinaryReader(f)
            Dim cnt As Integer = 0
            ' Reads records three at a time and stops at the first triple with a missing point or
            ' at any exception, discarding a partial trailing triple.
            Do
                Try
                    Dim arrPik As piket() = {psm_IO.LoadPnt(br, False, True, cnt), psm_IO.LoadPnt(br, False, False, cnt), psm_IO.LoadPnt(br, False, False, cnt)}
                    If ((Not arrPik(0) Is Nothing) And (Not arrPik(1) Is Nothing) And ((Not arrPik(2) Is Nothing))) Then
                        Dim trg As New piket
                        trg = trg.CreateTreang(arrPik(0), arrPik(1), arrPik(2))
                        trg.ID_trg = arrPik(0).ID
                        Me.Add(trg)
                    Else
                        Exit Do
                    End If
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
            f.Close()
        End Sub
        ''' <summary>
        ''' Gives the percentage slope from the previous point: previous 100,10 and current 150,11
        ''' give 1/50*100 = 2. Index 0 and equal x give 0, and an out-of-range index throws before
        ''' the Try.
        ''' </summary>
        Public Function gnb_GetProcent(index As Integer) As Double
            If index = 0 Then
                Return 0
            Else
                Dim DL As Double = Me(index).y - Me(index - 1).y
                Dim GL As Double = Me(index).x - Me(index - 1).x
                Try
                    If GL = 0 Then Return 0
                    Return DL / GL * 100
                Catch ex As Exception
                    Return 0
                End Try
            End If

        End Function
        ''' <summary>
        ''' Appends every element without the duplicate check that Add performs.
        ''' </summary>
        Public Sub AddFromArray(arr As piket())
            Me.AddRange(arr)
        End Sub
    End Class
    <Serializable()>
    Public Class Pikets
        Inherits CollectionBase

        Public Overloads Function dialogInfo() As CustomCollection
            Return New CustomCollection(Me.Count, "opsm", True, "")
        End Function
        Public Overloads Sub Add(item As piket)
            ' Discards any error from List.Add, so a failed add passes silently.
            On Error Resume Next
            Me.List.Add(item)
        End Sub
        Sub Insert(index As Integer, val As piket)
            MyBase.List.Insert(index, val)
        End Sub
        Public Overloads Function GetByRange(r As piket) As arrPikets
            ' Applies the same inclusive rectangle rule as GetByRect, but late-bound. ToArray runs
            ' the filter inside the Try, so any failure, including a non-piket element, returns
            ' Nothing instead of a partial list.
            Dim ArrayLinq As IEnumerable(Of Object) = Me.Cast(Of Object).Where(Function(p) p.x >= r.x And p.x <= r.Base.x And p.y >= r.y And p.y <= r.Base.y)
            Dim piket As Object()
            Try
                piket = ArrayLinq.ToArray
                If (piket Is Nothing) Then
                    Return Nothing
                Else
                    Dim res As New arrPikets
                    For i As Integer = 0 To piket.Length - 1
                        res.Add(DirectCast(piket(i), piket))
                    Next
                    Return res
                End If

            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Function FindById(id As String) As piket
            Dim ArrayLinq As IEnumerable(Of Object) = Me.Cast(Of Object).Where(Function(Piket) Piket.id = id)
            Try
                Return ArrayLinq.ElementAt(0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Sub Remove(Index As Integer)
            'Проверка, имеется ли Item с таким Индексом:   
            If (Index > Count - 1 Or (Index < 0)) Then
                Throw New ArgumentOutOfRangeException("Index", "Индекс вне диапазона")
            End If
            List.RemoveAt(Index)
        End Sub

        Default Public Property Item(index As Integer) As piket
            Get
                ' Makes an invalid index return Nothing instead of throwing; the setter has no
                ' such guard.
                On Error Resume Next
                Return CType(List(index), piket)
            End Get

            Set(value As piket)
                List(index) = value
            End Set
        End Property
        Public Function XmlToString() As String
            ' XmlSerializer writes the elements through the public Add and the default Item, and
            ' the StringWriter reports UTF-16, which the XML declaration then names.
            Dim xmlSerializer As New xmlSerializer(GetType(Pikets))
            Dim sb As New System.Text.StringBuilder
            Dim sw As New System.IO.StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
            xmlSerializer.Serialize(sw, Me)
            Return sb.ToString
        End Function
    End Class
End Namespace
