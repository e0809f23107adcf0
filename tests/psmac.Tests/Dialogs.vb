Imports System.Reflection

''' <summary>
''' Answers the modal dialogs (message boxes, input boxes, forms) that a command opens while it
''' runs on the test thread: a timer of that thread ticks inside the dialog's message loop. Each
''' dialog is described in Seen, then handed to the answer function; when that does not answer it,
''' the dialog is closed (a message box then gives Cancel, an input box "").
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Private ReadOnly tmr As New Timer With {.Interval = 30}
    Private ReadOnly handled As New HashSet(Of Form)
    Private ReadOnly answer As Func(Of Form, Boolean)

    ''' <summary>"type: caption | message and control texts" of every dialog met, in order.</summary>
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(Optional ByVal answer As Func(Of Form, Boolean) = Nothing)
        Me.answer = answer
        AddHandler tmr.Tick, AddressOf Tick
        tmr.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        tmr.Stop()
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If Not f.Modal OrElse Not f.Visible OrElse handled.Contains(f) Then Continue For
                handled.Add(f)
                ' a form shown again once it has closed (a dialog reused) is answered again
                AddHandler f.VisibleChanged, Sub() If Not f.Visible Then handled.Remove(f)
                Seen.Add(Describe(f))
                If answer Is Nothing OrElse Not answer(f) Then f.Close()
            Next
        Finally
            tmr.Start()
        End Try
    End Sub

    Public Shared Function Describe(ByVal f As Form) As String
        Dim parts As New List(Of String)
        ' A message box draws its text itself and keeps it in a field.
        Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If fi IsNot Nothing Then parts.Add(CStr(fi.GetValue(f)))
        For Each c As Control In All(f)
            If c.Text <> "" Then parts.Add(c.Text)
        Next
        Return f.GetType().Name & ": " & f.Text & " | " & String.Join(" | ", parts)
    End Function

    Public Shared Function All(ByVal c As Control) As IEnumerable(Of Control)
        Dim l As New List(Of Control)
        For Each k As Control In c.Controls
            l.Add(k)
            l.AddRange(All(k))
        Next
        Return l
    End Function

    ''' <summary>Clicks the button with this text; False when the dialog has none.</summary>
    Public Shared Function Click(ByVal f As Form, ByVal buttonText As String) As Boolean
        Dim b As Button = All(f).OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = buttonText)
        If b Is Nothing Then Return False
        b.PerformClick()
        Return True
    End Function

    ''' <summary>Types the text into the dialog's first text box and presses its accept button.</summary>
    Public Shared Function Type(ByVal f As Form, ByVal text As String) As Boolean
        Dim tb As TextBox = All(f).OfType(Of TextBox)().FirstOrDefault()
        If tb Is Nothing OrElse f.AcceptButton Is Nothing Then Return False
        tb.Text = text
        f.AcceptButton.PerformClick()
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
    End Sub
End Class
