' Keeps undo and redo snapshots of a trassa as XML strings on two Stack objects, registering each
' new stack in a psm_Vars list. Add_History records the state after an edit. Undo_History and
' Redo_History move the top snapshot between the stacks and replace psm_Vars.ActiveTrassa with a
' trassa parsed from it. The main form's buttons and change counter follow whenever Fmain_ exists.
Imports obmevel.psm_knl.psm_Global

Public Module psm_History

    ''' <summary>
    ''' With init True this only seeds the history; with init False it also records the current
    ''' state as a new undoable step.
    ''' </summary>
    Sub Add_History(ByRef trs As psm_Kernel.Trassa, init As Boolean)
        'Добавление в список трасс
        Dim MyHistoryList As Stack
        MyHistoryList = trs.GetMyEditHistory
        If MyHistoryList Is Nothing Then
            MyHistoryList = New Stack
            psm_Vars.PrEditHistoryTrubs.Add(MyHistoryList)
            ' The baseline snapshot is what Undo finally returns to and is left out of the count:
            ' seeding then one edit gives [S0, S1], shown as 1 изм.
            MyHistoryList.Push(TrsToString(trs))
            If Not Fmain_ Is Nothing Then Fmain_.Btn_Undo.Enabled = False
        End If
        If Not init Then
            MyHistoryList.Push(TrsToString(trs))
            If Not Fmain_ Is Nothing Then Fmain_.Btn_Undo.Enabled = True
            ' A new edit makes the undone states stale, so redo is cut back to its bottom entry.
            Reset_RedoList()
        End If
        Izm_Show(MyHistoryList, False)
    End Sub

    Sub Reset_RedoList()
        'сброс REDO листа
        Dim RedoList As Stack
        RedoList = psm_Vars.ActiveTrassa.GetMyRedoList
        If RedoList Is Nothing Then Exit Sub
        ' Stops at one entry because the redo stack keeps its bottom seed, which matches the Count
        ' > 1 checks in Redo_History.
        While RedoList.Count > 1
            RedoList.Pop()
        End While
        If Not Fmain_ Is Nothing Then
            Fmain_.btn_Redo.Enabled = False
        End If
    End Sub

    Sub Reset_History(ByVal trs As psm_Kernel.Trassa)
        trs.Reset_MyRedoList()
        trs.Reset_MyEditHistory()
        If Not Fmain_ Is Nothing Then
            Fmain_.btn_Undo.Enabled = False
            Fmain_.btn_Redo.Enabled = False
        End If
    End Sub

    Function Redo_History() As Boolean
        Dim RedoList As Stack
        Dim V As Object
        Dim MyHistoryList As Stack
        RedoList = psm_Vars.ActiveTrassa.GetMyRedoList

        If Not RedoList Is Nothing Then
            ' The bottom seed is never redone, so at least two entries are needed.
            If RedoList.Count > 1 Then
                V = RedoList.Peek()
                If Not V Is Nothing Then
                    ' Taken before ActiveTrassa is replaced on the next line, so the snapshot
                    ' moves onto the history of the trassa being edited.
                    MyHistoryList = psm_Vars.ActiveTrassa.GetMyEditHistory
                    psm_Vars.ActiveTrassa = StringToTrs(CStr(V))
                    If Not MyHistoryList Is Nothing Then
                        RedoList.Pop()
                        MyHistoryList.Push(V)
                        If Not Fmain_ Is Nothing Then
                            ' Example: after one undo, redo holds [S1, S1]; it pops to [S1], so
                            ' Redo is disabled while the history becomes [S0, S1].
                            Fmain_.btn_Redo.Enabled = (RedoList.Count > 1)
                            Fmain_.btn_Undo.Enabled = (MyHistoryList.Count > 0)
                        End If
                        Izm_Show(MyHistoryList, False)
                        Redo_History = True
                    End If
                End If
            End If
        End If
    End Function

    Sub AddToRedolist()
        Dim RedoList As Stack

        RedoList = psm_Vars.ActiveTrassa.GetMyRedoList
        If RedoList Is Nothing Then
            ' Seeded like the history with a bottom entry that stays, so the first state undone
            ' can be redone too.
            RedoList = New Stack
            psm_Vars.PrEditRedoHistory.Add(RedoList)
            RedoList.Push(TrsToString(psm_Vars.ActiveTrassa))
        End If

        ' Pushes the current ActiveTrassa, which is the state being undone, because Undo_History
        ' calls this before loading the older snapshot.
        RedoList.Push(TrsToString(psm_Vars.ActiveTrassa))

        If Not Fmain_ Is Nothing Then
            Fmain_.btn_Redo.Enabled = True
        End If
    End Sub

    Function Undo_History() As Boolean

        Dim MyHistoryList As Stack
        Dim V As Object

        'берем историю
        MyHistoryList = psm_Vars.ActiveTrassa.GetMyEditHistory
        If MyHistoryList Is Nothing Then Exit Function

        'удаляем верхний элемент
        MyHistoryList.Pop()

        ' Popping has dropped the current state, so the snapshot below it is the one restored.
        ' Example: [S0, S1] pops to [S0], S0 is loaded, and Undo is disabled because only the
        ' baseline remains.
        V = MyHistoryList.Peek()
        ' AddToRedolist must run before ActiveTrassa is replaced, so the redo stack receives the
        ' state being left.
        If Not V Is Nothing Then
            'сохраняем текущее состояние в redo list
            Call AddToRedolist()

            'load из нового top
            psm_Vars.ActiveTrassa = StringToTrs(CStr(V))

            If Not Fmain_ Is Nothing Then
                Fmain_.btn_Undo.Enabled = (MyHistoryList.Count > 1)
                Fmain_.btn_Redo.Enabled = True
                Izm_Show(MyHistoryList, False)
            End If
            Undo_History = True
        End If
    End Function

    Sub Izm_Show(ByVal MyStk As Stack, ByVal init As Boolean)

        Dim p As Integer

        ' p is 1 unless init, which leaves the baseline snapshot out of the displayed count.
        p = IIf(init, 0, 1)

        If Not Fmain_ Is Nothing Then
            Fmain_.IzmCount.Text = (MyStk.Count - p).ToString + " изм."
        End If

    End Sub

    Sub Izm_Show()

        Dim MyHistoryList As Object

        Try
            If psm_Vars.ActiveTrassaIndex = -1 Then
                If Not Fmain_ Is Nothing Then
                    Fmain_.IzmCount.Text = ""
                End If
                Exit Sub
            End If

            ' Errors here, such as an index outside PrTrasses, are swallowed and leave the counter
            ' unchanged.
            MyHistoryList = psm_Vars.PrTrasses(psm_Vars.ActiveTrassaIndex).GetMyEditHistory
            If Not MyHistoryList Is Nothing Then
                If Not Fmain_ Is Nothing Then
                    Fmain_.IzmCount.Text = (MyHistoryList.Count - 1).ToString + " изм."
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when serialization throws. Undo_History and Redo_History skip a Nothing top
    ''' entry.
    ''' </summary>
    Public Function TrsToString(ByVal trs As psm_Kernel.Trassa) As String
        Dim T_ As String
        Try
            T_ = trs.XmlToString_Trassa
        Catch ex As Exception
            T_ = Nothing
        End Try
        Return T_
    End Function

    ''' <summary>
    ''' Parses on a fresh Trassa and returns what FromXmlString returns, or Nothing if parsing
    ''' throws.
    ''' </summary>
    Public Function StringToTrs(ByVal s As String) As psm_Kernel.Trassa
        Dim T_ As New psm_Kernel.Trassa
        Try
            Return T_.FromXmlString(s)
        Catch ex As Exception
            T_ = Nothing
            Return Nothing
        End Try
    End Function
End Module
