' Lists the loaded routes in a checkable tree, with one group node per distinct TypeComm value,
' and exports the checked routes to a file. Each leaf node keeps its Trassa in Tag, which is how
' the export click maps checked nodes back to objects. Button1 collects those objects into a
' Trasses collection, turns it into text with To_ZIP, and writes it to a timestamped .PSM file in
' the current order's folder. Button2 copies that folder path to the clipboard.
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Public Class FrmExportSolution
    Private Sub FrmExportSolution_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not psm_Global.psm_Vars.PrTrasses Is Nothing Then

            Dim lstTrassa = psm_Vars.PrTrasses.ToList()
            If lstTrassa Is Nothing Then Return

            ' The HashSet keeps each TypeComm value once, so routes that share a value end up
            ' under a single group node.
            Dim lstTypeComm As New HashSet(Of String)

            For Each itm As psm_knl.psm_Kernel.Trassa In psm_Vars.PrTrasses
                lstTypeComm.Add(itm.TypeComm)
            Next
            TreeSolution.CheckBoxes = True

            For Each nm As String In lstTypeComm
                Dim tn As New TreeNode
                tn.Text = nm
                tn.Checked = True

                ' Add returns the index of the new group, and the matching routes are then
                ' attached under that index as leaves.
                Dim Ind As Integer = TreeSolution.Nodes.Add(tn)


                Dim lstTTT = lstTrassa.FindAll(Function(x) x.TypeComm = nm)


                If Not lstTTT Is Nothing Then
                    For Each itm As psm_knl.psm_Kernel.Trassa In lstTTT
                        Dim ttn As New TreeNode
                        ttn.Checked = True
                        ttn.Text = itm.SolutionName
                        ttn.Tag = itm
                        TreeSolution.Nodes(Ind).Nodes.Add(ttn)
                    Next
                End If
            Next
        End If



    End Sub

    ''' <summary>
    ''' Setting a child's Checked raises this event again for that child, so the state cascades down
    ''' the tree and stops at the leaves. Unchecking a leaf does not change its parent.
    ''' </summary>
    Private Sub TreeSolution_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeSolution.AfterCheck
        For Each node As TreeNode In e.Node.Nodes
            node.Checked = e.Node.Checked
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim ltr As New psm_knl.psm_Kernel.Trasses

        ' Only second-level nodes are read, because group nodes carry no Tag.
        For Each n2 As TreeNode In TreeSolution.Nodes
            For Each nd As TreeNode In n2.Nodes
                If nd.Checked Then
                    If nd.Tag IsNot Nothing Then
                        If TypeOf nd.Tag Is psm_knl.psm_Kernel.Trassa Then
                            Dim T = CType(nd.Tag, psm_knl.psm_Kernel.Trassa)
                            ltr.Add(T)
                        End If
                    End If
                End If
            Next
        Next
        ' With nothing checked, no file is written.
        If ltr.Count = 0 Then Exit Sub
        Dim streams = ltr.To_ZIP

        If streams Is Nothing Then Exit Sub

        Dim flname As String
        Dim fname As String = psm_knl.psm_function_system.GET_FOLDER_FILE_CONTAINER(psm_Vars.CURR_PLAN_ZAKAZ)


        If fname <> "" Then
            ' The year is padded to four digits, milliseconds to three, and the other parts to
            ' two, so the names sort by time. The leading backslash joins the name to the folder
            ' path.
            Dim expName As String = "\EXPORT_" & Format(Date.Now.Year, "0000") & "_" & Format(Date.Now.Month, "00") & "_" & Format(Date.Now.Day, "00") & "_" & Format(Date.Now.Hour, "00") & "_" & Format(Date.Now.Minute, "00") & "_" & Format(Date.Now.Second, "00") & "_" & Format(Date.Now.Millisecond, "000")
            flname = fname & expName & ".PSM"
            System.IO.File.WriteAllText(flname, streams)

            ' ResFile shows the path only if the file exists after the write.
            If System.IO.File.Exists(flname) Then
                ResFile.Text = flname
            End If
        Else
            ' With no folder, FIRST_START is called and the collected routes are not written. If
            ' isreopen stays False, the form is shown again.
            If psm_acad_Global.ObjAcCmd IsNot Nothing Then
                Dim isreopen As Boolean = False
                psm_acad_Global.ObjAcCmd.FIRST_START(True, isreopen)

                If Not isreopen Then
                    Me.Visible = True
                    Exit Sub
                End If
            End If

        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim fname As String = psm_knl.psm_function_system.GET_FOLDER_FILE_CONTAINER(psm_Vars.CURR_PLAN_ZAKAZ)

        ' Clipboard.SetText throws on an empty string, so nothing is copied when the order has no folder.
        If fname <> "" Then Clipboard.SetText(fname)

    End Sub
End Class
