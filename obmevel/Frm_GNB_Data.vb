''' <summary>
''' Keeps a list of bores for the active route, each holding two parallel number columns that the
''' grid shows. On load the route's list is copied into gdata, or a one-entry list is made. The list
''' box shows the names, and selecting one fills the grid. Clipboard paste parses the text into the
''' grid, then reads the grid back into gdata. Only Button2 writes gdata back to the route and asks
''' it to recalculate, while Button1 closes and drops the edits.
''' </summary>
Public Class Frm_GNB_Data
    Dim gdata As List(Of psm_knl.psm_Kernel.GNB_Data)


    Private Sub GetData(ByVal p As List(Of psm_knl.psm_Kernel.GNB_Data))
        ' The form edits copies of the route's bores, which reach the route only through OK.
        If p IsNot Nothing Then Me.gdata = p.Select(Function(g) New psm_knl.psm_Kernel.GNB_Data(g.Name) With {.Data = g.Data, .DataZem = g.DataZem}).ToList()
    End Sub


    Private Sub Frm_GNB_Data_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If psm_knl.psm_Global.psm_Vars.ActiveTrassa Is Nothing Then Exit Sub

        GetData(psm_knl.psm_Global.psm_Vars.ActiveTrassa.gnb_Datas)
        ' When the route has no list yet, the form starts with a single bore named with the prefix
        ' and 1.
        If Me.gdata Is Nothing Then
            Me.gdata = New List(Of psm_knl.psm_Kernel.GNB_Data)
            Dim k As Integer = 1
            Dim gd As psm_knl.psm_Kernel.GNB_Data
            gd = New psm_knl.psm_Kernel.GNB_Data("Прокол" + k.ToString)
            Me.gdata.Add(gd)
        End If


        ' Filling the list selects index 0, which raises SelectedIndexChanged and so fills the
        ' grid with the first bore.
        Me.FillListProcols()
    End Sub

    Private Sub bAdd_Click(sender As Object, e As EventArgs) Handles bAdd.Click
        Try

            Dim c As Integer = gdata.Count
            Dim key As Boolean = True
            ' The new name comes from the count, so with three bores it is the prefix plus 4.
            Dim newname As String = "Прокол" + (c + 1).ToString

            ' The name check ignores case. If a bore already has the new name, for example after a
            ' rename, nothing is added.
            For Each g As psm_knl.psm_Kernel.GNB_Data In Me.gdata
                If newname.ToUpper = g.Name.ToUpper Then
                    key = False
                    Exit For
                End If
            Next

            If key Then
                Dim gd As psm_knl.psm_Kernel.GNB_Data
                gd = New psm_knl.psm_Kernel.GNB_Data(newname)
                Me.gdata.Add(gd)
                Me.FillListProcols()

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FillListProcols()
        Me.LG.Items.Clear()
        For Each p As psm_knl.psm_Kernel.GNB_Data In Me.gdata
            Me.LG.Items.Add(p.Name)
        Next
        If Me.LG.Items.Count > 0 Then Me.LG.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Reads DataZem by the same index as Data, so both lists need at least Data.Count items.
    ''' </summary>
    Private Sub Fill_Procol_data(ByVal p As psm_knl.psm_Kernel.GNB_Data)
        Me.GridGNB.Rows.Clear()
        For i As Integer = 0 To p.Data.Count - 1
            Me.GridGNB.Rows.Add((i + 1).ToString, p.Data(i).ToString, p.DataZem(i).ToString)
        Next
    End Sub

    ''' <summary>
    ''' With WithAdd set, pasted rows go after the existing rows. Each row's number is the row count
    ''' at the moment it is added.
    ''' </summary>
    Private Sub Fill_Procol_data1(ByRef data As List(Of Double), ByRef dataZal As IList(Of Integer), WithAdd As Boolean)
        If Not WithAdd Then Me.GridGNB.Rows.Clear()
        For i As Integer = 0 To data.Count - 1
            Me.GridGNB.Rows.Add(Me.GridGNB.Rows.Count.ToString, data(i).ToString, dataZal(i).ToString)
        Next
    End Sub

    Private Sub LG_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LG.SelectedIndexChanged
        Try
            Dim q As Integer = CType(sender, ListBox).SelectedIndex
            Fill_Procol_data(gdata(q))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every line must parse before anything reaches the grid. One bad line shows a message and
    ''' leaves the grid as it was.
    ''' </summary>
    Public Sub Fill_ActivePFromString(ByVal S As String, ByVal WithAdd As Boolean)
        Try

            Dim data1 As New List(Of Double)
            Dim dataZal As New List(Of Integer)

            Dim a() As String = S.Split(ControlChars.CrLf)
            Dim pp As String
            ' The last piece after splitting is read only when it holds text. Clipboard text copied
            ' from a table ends with a line break, so that piece is then the empty remainder.
            For i As Integer = 0 To a.Length - 1
                ' Commas become points so that a value such as 12,5 is read as 12.5.
                pp = a(i).Trim.Replace(",", ".")
                If i = a.Length - 1 AndAlso pp = "" Then Exit For

                If IsNumeric(pp) Then
                    data1.Add(_CDBL(pp))
                    ' A line with a single number gets -9999 in the second column.
                    dataZal.Add(-9999)


                Else
                    Dim key = False
                    Try
                        ' A line such as 12.5, a tab, then 3 gives 12.5 and 3. A line with no tab
                        ' has no ss(1), so the exception path below marks it as bad.
                        Dim ss() As String = (pp.Split(ControlChars.Tab))
                        If IsNumeric(ss(0).Trim) And IsNumeric(ss(1).Trim) Then
                            data1.Add(_CDBL(ss(0).Trim))
                            dataZal.Add(CInt(_CDBL(ss(1).Trim)))
                            Exit Try

                        Else
                            key = True
                        End If


                    Catch CE As Exception
                        key = True
                    End Try
                    If key Then
                        MsgBox("Не могу скопировать данные в таблицу." + ControlChars.CrLf _
                               + "Возможно источник имеет неверный формат.", , "ПС Профиль")
                        Exit Sub

                    End If

                End If
            Next
            Fill_Procol_data1(data1, dataZal, WithAdd)

            ' After the grid is filled, its contents are read back so that gdata matches what is
            ' shown.
            GetFromDataTable()
        Catch ex As Exception
            MsgBox(ex.Message, , "ПС Профиль")


        End Try
    End Sub

    Public Sub GetFromDataTable()
        Dim d1 As New List(Of Double)
        Dim z1 As New List(Of Integer)

        For i As Integer = 0 To Me.GridGNB.Rows.Count - 1
            Dim q1 As Object = Me.GridGNB.Rows(i).Cells(1).Value
            Dim q2 As Object = Me.GridGNB.Rows(i).Cells(2).Value
            ' Rows with an empty cell are skipped, such as the grid's blank new-entry row.
            If (Not q1 Is Nothing) And (Not q2 Is Nothing) Then
                Dim v1 As String = q1.ToString
                Dim v2 As String = q2.ToString
                If IsNumeric(v1) And IsNumeric(v2) Then
                    d1.Add(CDbl(v1))
                    z1.Add(CDbl(v2))
                Else
                    ' A non-numeric row ends the method before the assignments below, so the
                    ' stored lists keep their earlier values.
                    Exit Sub
                End If
            End If

        Next
        gdata(0).Data = d1
        gdata(0).DataZem = z1
    End Sub

    Public Sub GetFromBuffer(ByVal With_Add As Boolean)
        Try
            Dim f As String = Clipboard.GetText()

            Fill_ActivePFromString(f, With_Add)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This returns True only when the clipboard holds text that can be read.
    ''' </summary>
    Public Function IsStatusBuffer() As Boolean
        Try
            Dim f As String = Clipboard.GetText()
            ' An empty clipboard counts as unusable, the same as a clipboard read that throws.
            If f = "" Then Return False
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Replaces the grid's rows with the clipboard data.
        If IsStatusBuffer() Then GetFromBuffer(False)
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Appends the clipboard data after the grid's current rows.
        If IsStatusBuffer() Then GetFromBuffer(True)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If psm_knl.psm_Global.psm_Vars.ActiveTrassa Is Nothing Then
            Me.Close()
            Exit Sub
        End If
        ' The route takes the form's list object itself. The calculation then runs on the edited
        ' data.
        psm_knl.psm_Global.psm_Vars.ActiveTrassa.gnb_Datas = gdata
        psm_knl.psm_Global.psm_Vars.ActiveTrassa.GNB_CALC_FROM_PROTOCOL()
        Me.Close()
    End Sub

End Class
