' Keeps a list of file paths and stores it in a drawing dictionary named "LOADERS" through
' acad_function_net. acad_Load replaces Names with the stored list. acad_Save rebuilds the
' dictionary: it may first rename paths from OldName to NewName, then it writes each path with one
' of seven file types as a string record keyed by its list index.
Imports psm_intf
Imports psm_atm
Namespace PanelCommands
Public Class acad_Loaders
    Public Names = New List(Of String)
    Public xmlNamesR = New List(Of String)
    Public xmlNamesB = New List(Of String)



    Sub acad_Save(ByVal OldName As String, ByVal NewName As String)

        Dim SName = "LOADERS"
        acad_function_net.acadnet_add_dict(SName)
        acad_function_net.acadnet_Xrecord_Clear(SName, -1)

        Try
            ' The rename runs only when at least one name is non-blank and the trimmed names
            ' differ, but entries are matched against the untrimmed OldName.
            If OldName.Trim <> "" Or NewName.Trim <> "" Then
                If OldName.Trim <> NewName.Trim Then
                    For i = 0 To Names.Count - 1
                        ' Only a path equal to OldName, or one in the folder OldName, is renamed.
                        If Names(i) = OldName Then
                            Names(i) = NewName
                        ElseIf Names(i).StartsWith(OldName & "\") Then
                            ' Example: with OldName "C:\A" and NewName "D:\B", "C:\A\x.opsm"
                            ' becomes "D:\B\x.opsm".
                            Names(i) = NewName & Names(i).Substring(OldName.Length)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception

        End Try

        For i = 0 To Names.Count - 1
            If psm_sys.isFileType(Names(i), ".opsm") Then
                ' Keys are list indexes, so a skipped path leaves a gap, such as keys "0" and "2".
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If
            If psm_sys.isFileType(Names(i), ".rpsm") Then
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If
            If psm_sys.isFileType(Names(i), ".tpsm") Then
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If

            If psm_sys.isFileType(Names(i), ".cpsm") Then
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If
            If psm_sys.isFileType(Names(i), ".ppsm") Then
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If
            If psm_sys.isFileType(Names(i), ".gpsm") Then
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If

            If psm_sys.isFileType(Names(i), ".ipsm") Then
                acad_function_net.acadnet_Xrecord_Set_String(SName, i.ToString, Names(i), False)
            End If
        Next

    End Sub
    Sub acad_Load()
        Try
            ' If loading fails, the exception is swallowed and Names keeps its previous contents.
            Names = acad_function_net.acad_Xrecord_LoadToList("LOADERS")
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
