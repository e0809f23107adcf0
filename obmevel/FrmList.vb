Imports obmevel.psm_knl.psm_acad_Global

''' <summary>
''' Edits one ";"-separated name list of psmSettings in a checked list box: on load it merges the
''' drawing's layers with the saved names, and OK writes the checked items back.
''' </summary>
Public Class FrmList

    ' Which list of the settings is edited; set by the property editor before ShowDialog.
    Public forPikets_ As Boolean
    Public forPikets_RED As Boolean
    Public forbAtts As Boolean
    Public forComms As Boolean
    Public forDorog As Boolean
    Public forblockName_ As Boolean
    Public forblockName_red As Boolean

    ''' <summary> The ";"-joined value of the edited setting. </summary>
    Private Property ListValue As String
        Get
            With psm_Vars.psmSettings
                ' The getter and setter test the flags in the same order, so when several flags
                ' are set both use the first true one, e.g. forPikets_RED before forPikets_.
                If forPikets_RED Then Return .wsPikets_RED
                If forPikets_ Then Return .wsPikets
                If forbAtts Then Return .wsBlkATT
                If forComms Then Return .wsComm
                If forDorog Then Return .wsDorogs
                If forblockName_red Then Return .wsBlkNames_RED
                If forblockName_ Then Return .wsBlkNames
            End With
            ' With no flag set, the getter gives an empty string and the setter writes nothing.
            Return ""
        End Get
        Set(value As String)
            With psm_Vars.psmSettings
                If forPikets_RED Then
                    .wsPikets_RED = value
                ElseIf forPikets_ Then
                    .wsPikets = value
                ElseIf forbAtts Then
                    .wsBlkATT = value
                ElseIf forComms Then
                    .wsComm = value
                ElseIf forDorog Then
                    .wsDorogs = value
                ElseIf forblockName_red Then
                    .wsBlkNames_RED = value
                ElseIf forblockName_ Then
                    .wsBlkNames = value
                End If
            End With
        End Set
    End Property

    Private Sub FrmList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim names As New List(Of String)
        ' Block names and attributes are typed in; the other lists are layers of the drawing.
        If Not (forbAtts Or forblockName_ Or forblockName_red) Then
            Try
                ' If reading the layers fails, the list holds only the saved names.
                names.AddRange(ObjAcfNet.acadnet_Layer_loadList())
            Catch ex As Exception
            End Try
        End If
        Label1.Text = If(forbAtts, "Атрибуты блоков:", If(forblockName_ Or forblockName_red, "Имена блоков:", "Слои чертежа:"))
        ' Appending an empty string guards against a Nothing setting before Split.
        Dim chosen() As String = (ListValue & "").Split(";"c)
        For Each s As String In chosen
            ' Saved names not in the drawing are appended after the layers, each once; with "A;B"
            ' saved and only layer A present, B is added at the end.
            If s.Trim <> "" And Not names.Contains(s) Then names.Add(s)
        Next
        LST.Items.Clear()
        For Each s As String In names
            ' Only names present in the saved value start checked, matched exactly; all other
            ' layers are offered unchecked.
            LST.Items.Add(s, chosen.Contains(s))
        Next
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If txtAdd.Text.Trim = "" Then Exit Sub
        ' A typed name is added checked unless it is already listed; an existing item keeps its
        ' current check state.
        If Not LST.Items.Contains(txtAdd.Text.Trim) Then LST.Items.Add(txtAdd.Text.Trim, True)
        txtAdd.Text = ""
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim res As New List(Of String)
        For Each s As String In LST.CheckedItems
            res.Add(s)
        Next
        ' Only checked items are kept, in list order, so unchecking removes a name from the
        ' setting.
        ListValue = String.Join(";", res)
        ' Settings are saved at once, while Cancel leaves them untouched.
        psm_Vars.psmSettings.Save()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
