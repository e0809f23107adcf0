' Lets the user view, rename, delete and edit named rules plus four numeric parameters, loaded
' from and saved to a resource file through ManagerPravil. Rules fill the LP list box and the
' parameters fill Tp1–Tp4. Selecting a rule shows its data in LV, and typing in LV parses the text
' back into that rule. Rules are matched by name throughout. Nothing reaches the file until OK
' rebuilds ListPr in LP's order and saves.
Imports milania
Imports obmevel.psm_knl.psm_function_system

Public Class FrmParamUklon

  Private colorRed = Color.FromArgb(255, 192, 192)
  Private vals As List(Of Double)
  Private ListEdit As List(Of PraviloUklonov)
  Private FileUKLON As String = _sys_GetAppPathWork(True) & "\RESOURCES\psm_data_uklon.dpsm"
  ''' <summary>
  ''' Stays False until Load has fetched vals, so TextChanged events raised earlier don't index a
  ''' list that isn't there yet.
  ''' </summary>
  Private CanSetVals As Boolean
  ''' <summary>
  ''' True while LV is filled from a rule, so LV_TextChanged doesn't parse that text back into the
  ''' same rule.
  ''' </summary>
  Private FlLoad As Boolean
  Private Sub FrmParamUklon_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    ManagerPravil.load(FileUKLON)

    ListEdit = ManagerPravil.pravila.ListPr
    vals = ManagerPravil.pravila.Params

    CanSetVals = True

    RELOAD_LP()

  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles bCancel.Click
    Me.Close()
  End Sub
  Private Sub Button2_Click(sender As Object, e As EventArgs) Handles bOK.Click
    ' The saved list follows LP's order, and a name with no matching rule is dropped.
    ManagerPravil.pravila.ListPr = GET_LIST_PR()
    ManagerPravil.save(FileUKLON)
    Me.Close()
  End Sub


#Region "LP/LV"

  Private Sub LP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LP.SelectedIndexChanged
    Dim SelVal As String = DirectCast(sender, ListBox).SelectedItem
    Dim item = GET_ITEM_LP(SelVal)
    If item Is Nothing Then Return
    selectlem.Text = "Выбран элемент: " + item.name
    FlLoad = True
    LOAD_LV(item)
    FlLoad = False
  End Sub
  Private Sub LV_TextChanged(sender As Object, e As EventArgs) Handles LV.TextChanged
    If FlLoad Then Return
    ' Each keystroke replaces the selected rule's whole data dictionary with whatever the current
    ' text parses to.
    ITEM_EDIT_DATA(LP.SelectedItem, GET_LV_(DirectCast(sender, TextBox).Text))
  End Sub

  Private Function GET_LIST_PR() As List(Of PraviloUklonov)
    Dim newList As New List(Of PraviloUklonov)
    For Each sitem As String In LP.Items
      Dim ritem = GET_ITEM_LP(sitem)
      If ritem IsNot Nothing Then newList.Add(ritem)
    Next
    Return newList
  End Function

  Private Sub RELOAD_LP()

    Try
      LP.Items.Clear()
      For Each pr In ListEdit
        LP.Items.Add(pr.name)
      Next
      ' Selecting index 0 fills LV for the first rule. Setting the Tp texts below fires
      ' TextChanged, which re-validates each box and writes its value back into vals.
      If LP.Items.Count > 0 Then LP.SelectedIndex = 0


      Tp1.Text = vals(0).ToString
      Tp2.Text = vals(1).ToString
      Tp3.Text = vals(2).ToString
      Tp4.Text = vals(3).ToString

    Catch ex As Exception
      psm_Msg_Box("Не могу загрузить правила уклонов:" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
    End Try
  End Sub
  ''' <summary>
  ''' Linear, case-sensitive name match that returns the first hit, or Nothing.
  ''' </summary>
  Private Function GET_ITEM_LP(_name As String) As PraviloUklonov

    For i As Integer = 0 To ListEdit.Count - 1
      If _name = ListEdit(i).name Then
        Return ListEdit(i)
      End If
    Next
    Return Nothing
  End Function
  Private Sub ITEM_EDIT_DATA(_name As String, data As Dictionary(Of Integer, Double))
    If ListEdit Is Nothing Then Return
    For i As Integer = 0 To ListEdit.Count - 1
      If _name = ListEdit(i).name Then
        ListEdit(i).data = data
        Exit For
      End If
    Next
  End Sub
  Private Sub LOAD_LV(p As PraviloUklonov)
    Dim str As String = ""
    For Each item In p.data
      ' Writes one "key : value" line per entry, e.g. "3 : 0.5". GET_LV_ relies on the
      ' PraviloUklonov constructor to read this text back.
      str += item.Key.ToString + " : " + item.Value.ToString + vbCrLf
    Next
    LV.Text = str
  End Sub
  Private Function GET_LV_(str As String) As Dictionary(Of Integer, Double)
    Dim puk As New PraviloUklonov("", str)
    Return puk.data
  End Function

  Private Sub LP_KeyDown(sender As Object, e As KeyEventArgs) Handles LP.KeyDown

    Dim canDel As Boolean = (e.KeyCode = Keys.F2) Or (e.KeyCode = Keys.Delete)

    If canDel Then

      Dim SelVal As String = DirectCast(sender, ListBox).SelectedItem
      Dim item = GET_ITEM_LP(SelVal)
      If item Is Nothing Then Return

      Select Case e.KeyCode
        Case Keys.F2
          'Переименовать
          COMM_RENAME(item, SelVal)
        Case Keys.Delete
          'удалить
          COMM_DELETE(item, SelVal)
      End Select
    End If

  End Sub

  Private Sub COMM_RENAME(ByRef p As PraviloUklonov, n As String)

    Dim newName = InputBox("Новое имя правила уклонов", "ПС Профиль", n)
    If (newName <> "") And (newName <> n) Then

      ' The check ignores case, so "ABC" is refused when "abc" exists. An empty result, as from
      ' Cancel, or an unchanged name does nothing.
      Dim r = ManagerPravil.pravila.ListPr.Find(Function(x) x.name.ToUpper = newName.ToUpper)
      If r Is Nothing Then
        'ok
        p.name = newName
        RELOAD_LP()
      Else
        MessageBox.Show("Правило с таким именем уже есть", "ПС Профиль")
      End If
    End If

  End Sub
  Private Sub COMM_DELETE(ByRef p As PraviloUklonov, n As String)
    If MessageBox.Show("Удалить правило: " + n + "?", "ПС Профиль", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
      ListEdit.Remove(p)
      RELOAD_LP()
    End If
  End Sub

#End Region

#Region "TextBox"
  Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles Tp4.TextChanged, Tp3.TextChanged, Tp2.TextChanged, Tp1.TextChanged
    If Not CanSetVals Then Return
    Dim txt As TextBox = DirectCast(sender, TextBox)
    Dim tag As Integer = CInt(txt.Tag)
    ' Tag must convert to an index 0–3. Because the list indexer is passed ByRef, VB copies the
    ' new value back into vals.
    ControlInput(txt, vals(tag))
  End Sub

  Private Sub ControlInput(txt As TextBox, ByRef retVal As Double)

    Dim inputDbl As Double = 0
    Dim res As Boolean = IsValidInput(txt, inputDbl)

    If res Then
      ' Input is stored as its magnitude: "-2.5" gives 2.5, while the box still shows "-2.5".
      retVal = (Math.Abs(inputDbl))
    End If

    ' Save is enabled only when all four boxes hold valid numbers.
    bOK.Enabled = res AndAlso IsValidInput(Tp1) AndAlso IsValidInput(Tp2) AndAlso IsValidInput(Tp3) AndAlso IsValidInput(Tp4)
    If res Then
      txt.BackColor = SystemColors.Window
    Else
      txt.BackColor = colorRed
    End If
  End Sub

  Private Function IsValidInput(txt As TextBox, Optional ByRef value As Double = 0) As Boolean
    Dim sept As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    ' Both '.' and ',' become the culture's separator, so "2,5" and "2.5" both give 2.5, but under
    ' a '.' culture "1,000" becomes 1.
    Return Double.TryParse(txt.Text.Replace(".", sept).Replace(",", sept), value)
  End Function

#End Region
End Class
