' Keeps an undo/redo history of a trassa's Trubs as snapshots in a 1-based VB Collection, with
' IndexMarker pointing at the current snapshot and 0 meaning empty. AddEdit stores a snapshot and
' drops any redo branch. Undo and Redo move the marker and return the stored snapshot. Each step
' updates the main form's buttons and its LHT history list.
Namespace psm_Kernel
    Public Class HistoryEditTrassa

        Public IDTrs
        Public IndexMarker As Integer = 0
        Public Items = New Collection

        Sub New(ByVal ID_Trassa As String)
            IDTrs = ID_Trassa
        End Sub

        Function CopyTrubs(ByVal trbs As Communics) As Communics
            CopyTrubs = New Communics
            With trbs
                For I = 0 To trbs.Count - 1
                    CopyTrubs.Add(trbs.Item(I).Copy)
                Next
            End With
        End Function

        Sub AddEdit(ByVal trs As Trassa)
            Dim Cnt As Integer = Items.Count
            ' Removes snapshots after the marker, from the end downwards, so the remaining indexes
            ' stay valid. With 5 items and marker 3, items 5 and 4 go, the new snapshot becomes
            ' item 4 and the marker becomes 4.
            For i = Cnt To (IndexMarker + 1) Step -1
                Items.Remove(i)
            Next
            Items.Add(CopyTrubs(trs.Trubs))
            IndexMarker = Items.Count

            obmevel.psm_knl.psm_Global.psm_Vars.Fmain.Redo.Enabled = False
            Serviece_Filldata()

        End Sub

        Sub RefreshButtons()
            obmevel.psm_knl.psm_Global.psm_Vars.Fmain.Undo.Enabled = (IndexMarker > 1)
            obmevel.psm_knl.psm_Global.psm_Vars.Fmain.Redo.Enabled = (IndexMarker < Items.Count)
        End Sub

        Function Undo() As Communics
            ' The first snapshot is the floor. The result is the stored instance itself, and with
            ' an empty history Items.Item(0) throws.
            If IndexMarker > 1 Then
                IndexMarker -= 1
            End If

            RefreshButtons()
            Serviece_Filldata()
            Undo = Items.Item(IndexMarker)
        End Function

        Function Redo() As Communics
            If IndexMarker < Items.Count Then
                IndexMarker += 1
            End If

            RefreshButtons()
            Serviece_Filldata()
            Redo = Items.Item(IndexMarker)

        End Function
        Sub Reset()
            Items.Clear()
            IndexMarker = 0
            RefreshButtons()
            obmevel.psm_knl.psm_Global.psm_Vars.Fmain.LHT.Items.Clear()
        End Sub

        Sub Serviece_Filldata()
            Dim Ex As Exception
            ' Errors are swallowed, so a snapshot with no items stops the listing at that entry.
            Try
                obmevel.psm_knl.psm_Global.psm_Vars.Fmain.LHT.Items.Clear()
                For I As Integer = 1 To Items.Count
                    Dim cm As Communics = Items(I)
                    obmevel.psm_knl.psm_Global.psm_Vars.Fmain.LHT.Items.Add("EDIT(" & I.ToString & ")" & cm(cm.Count - 1).AXE.base.H1.FH(True))
                Next
            Catch Ex
            End Try

            Try
                ' The list is 0-based while the marker is 1-based; a marker of 0 gives -1, which
                ' leaves nothing selected.
                obmevel.psm_knl.psm_Global.psm_Vars.Fmain.LHT.SelectedIndex = IndexMarker - 1
            Catch Ex
            End Try
        End Sub

    End Class

End Namespace
