' Builds triangle strips between pairs of picket lines picked in the drawing and passes each
' triangle to ObjAcfNet.acadnet_add_Treangle. SetGroupeData and SetGroupeDataAdd each get two
' lines from COMM_RED_ADD_PIKETS_LINE, may reverse the first so both run the same way, and zip
' them into alternating triangles. Add_Groupe_RedTrg then fans the leftover points of the longer
' line onto the last point of the shorter one. SetGroupeDataAdd hands the second line back through
' its ByRef argument, so tb_red_trgs2_Click can chain strip after strip until a pick returns
' Nothing.
Imports psm_atm
Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_acad_Global


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "TEMP TRG"
    ''' <summary>
    ''' Returns False as soon as either picket-line pick yields Nothing, so no triangles are added
    ''' unless both lines exist; otherwise returns True whatever the loop managed to add.
    ''' </summary>
    Private Function SetGroupeData() As Boolean
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RED_LINE)
        Dim Html As String = ""
        Dim Hsize As Double = -1
        Dim IsInverted As Boolean = False

        Dim piks1 As obmevel.psm_knl.psm_Kernel.arrPikets = ObjAcCmd.COMM_RED_ADD_PIKETS_LINE(Html, Hsize)
        If piks1 Is Nothing Then Return False
        Dim piks2 As obmevel.psm_knl.psm_Kernel.arrPikets = ObjAcCmd.COMM_RED_ADD_PIKETS_LINE(Html, Hsize, IsInverted)
        If piks2 Is Nothing Then Return False
        Dim line1 = functions.MakeLine(piks1(0), piks2(0))
        Dim line2 = functions.MakeLine(piks1(piks1.Count - 1), piks2(piks2.Count - 1))
        Dim prs2(1) As piket
        prs2(0) = Nothing
        prs2(1) = Nothing
        ' line1 joins the two first points and line2 the two last points; when CrossLine returns 0
        ' the first line is reversed before pairing, so indices 0 of both lists are matched from
        ' the other end.
        Dim prs = line1.CrossLine(line2, line2.base, prs2, 0, True)
        If prs = 0 Then piks1 = functions.InvertPikets(piks1)
        Dim j, i As Integer
        j = 0 : i = 0
        Dim IsEqual = (piks1.Count = piks2.Count)
        ' The loop has no bound test and stops at the first exception from either block. Because i
        ' and j always step together, triangle i is (a[i], b[i], b[i+1]) followed by (b[i+1],
        ' a[i], a[i+1]).
        While (True)
            Try
                Dim trg1 As piket = piks1(i).Copy(True)
                trg1.Add(piks2(j).Copy(True))
                trg1.Add(piks2(j + 1).Copy(True))
                ObjAcfNet.acadnet_add_Treangle(trg1, True)
            Catch ex As Exception
                Exit While
            End Try
            Try
                Dim trg2 As piket = piks2(j + 1).Copy(True)
                trg2.Add(piks1(i).Copy(True))
                trg2.Add(piks1(i + 1).Copy(True))
                ObjAcfNet.acadnet_add_Treangle(trg2, True)
            Catch ex As Exception
                Exit While
            End Try
            i += 1 : j += 1
        End While
        ' Equal counts need no fan; otherwise the final i and j tell Add_Groupe_RedTrg where the
        ' zipped part stopped.
        If Not IsEqual Then Add_Groupe_RedTrg(i, j, piks1, piks2)
        Return True
    End Function
    ''' <summary>
    ''' When piks1 is Nothing the first line is picked here; otherwise the caller's list, usually
    ''' the previous call's second line, is reused as the first side.
    ''' </summary>
    Private Function SetGroupeDataAdd(ByRef piks1 As arrPikets) As Boolean
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RED_LINE)
        Dim Html As String = ""
        Dim Hsize As Double = -1
        Dim IsInverted As Boolean = False

        If piks1 Is Nothing Then piks1 = ObjAcCmd.COMM_RED_ADD_PIKETS_LINE(Html, Hsize)
        If piks1 Is Nothing Then Return False
        Dim piks2 As obmevel.psm_knl.psm_Kernel.arrPikets = ObjAcCmd.COMM_RED_ADD_PIKETS_LINE(Html, Hsize, IsInverted)
        If piks2 Is Nothing Then Return False
        Dim line1 = functions.MakeLine(piks1(0), piks2(0))
        Dim line2 = functions.MakeLine(piks1(piks1.Count - 1), piks2(piks2.Count - 1))
        Dim prs2(1) As piket
        prs2(0) = Nothing
        prs2(1) = Nothing
        Dim prs = line1.CrossLine(line2, line2.base, prs2, 0, True)
        If prs = 0 Then piks1 = functions.InvertPikets(piks1)
        Dim j, i As Integer
        j = 0 : i = 0
        Dim IsEqual = (piks1.Count = piks2.Count)
        Dim cnt As Integer = 0
        While (True)
            Try
                ' Unlike SetGroupeData, each vertex is a bare piket built from x and y only, with
                ' the source ID copied onto it and onto the chained vertices reached through base
                ' and base.base.
                Dim trg1 As New piket(piks1(i).x, piks1(i).y, Nothing, Nothing, Nothing, Nothing, "")
                trg1.ID = piks1(i).ID
                trg1.Add(New piket(piks2(j).x, piks2(j).y, Nothing, Nothing, Nothing, Nothing, ""))
                trg1.base.ID = piks2(j).ID
                trg1.Add(New piket(piks2(j + 1).x, piks2(j + 1).y, Nothing, Nothing, Nothing, Nothing, ""))
                trg1.base.base.ID = piks2(j + 1).ID
                ObjAcfNet.acadnet_add_Treangle(trg1, True, True)
                cnt += 1
            Catch ex As Exception
                Exit While
            End Try
            Try
                Dim trg2 As New piket(piks2(j + 1).x, piks2(j + 1).y, Nothing, Nothing, Nothing, Nothing, "")
                trg2.ID = piks2(j + 1).ID
                trg2.Add(New piket(piks1(i).x, piks1(i).y, Nothing, Nothing, Nothing, Nothing, ""))
                trg2.base.ID = piks1(i).ID
                trg2.Add(New piket(piks1(i + 1).x, piks1(i + 1).y, Nothing, Nothing, Nothing, Nothing, ""))
                trg2.base.base.ID = piks1(j + 1).ID
                ObjAcfNet.acadnet_add_Treangle(trg2, True, True)
                cnt += 1
            Catch ex As Exception
                Exit While
            End Try
            i += 1 : j += 1
        End While
        If Not IsEqual Then Add_Groupe_RedTrg(i, j, piks1, piks2)
        ' piks1 is refilled with the second line's pikets, so through ByRef the caller's next call
        ' starts a new strip from where this one ended.
        piks1.Clear()
        For k = 0 To piks2.Count - 1
            piks1.Add(piks2(k))
            piks1(piks1.Count - 1).ID = piks2(k).ID
        Next
        Return True
    End Function
    ''' <summary>
    ''' Example: with piks1 a0..a2 and piks2 b0..b4, the loop adds (a0,b0,b1), (b1,a0,a1),
    ''' (a1,b1,b2), (b2,a1,a2), (a2,b2,b3). If reading a3 then throws, i=j=2, and x runs from 3 to
    ''' 3, adding (a2,b3,b4).
    ''' </summary>
    Private Sub Add_Groupe_RedTrg(ByVal i As Integer, ByVal j As Integer, ByVal piks1 As arrPikets, ByVal piks2 As arrPikets)
        If piks2.Count > piks1.Count Then
            ' With piks2 longer, the stop comes in the second block after b[j+1] was already used,
            ' so the fan on the last point of piks1 starts at j+1.
            For x = j + 1 To piks2.Count - 2
                Dim trg1 As piket = piks1(piks1.Count - 1).Copy(True)
                trg1.Add(piks2(x).Copy(True))
                trg1.Add(piks2(x + 1).Copy(True))
                ObjAcfNet.acadnet_add_Treangle(trg1, True)
            Next
        Else
            ' With piks1 at least as long, the stop comes in the first block before a[i] reached
            ' a[i+1], so the fan on the last point of piks2 starts at i.
            For x = i To piks1.Count - 2
                Dim trg1 As piket = piks2(piks2.Count - 1).Copy(True)
                trg1.Add(piks1(x).Copy(True))
                trg1.Add(piks1(x + 1).Copy(True))
                ObjAcfNet.acadnet_add_Treangle(trg1, True)
            Next
        End If
    End Sub
    Private Sub tb_red_trgs2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tb_red_trgs2.Click
        ' The timer stays off and the form hidden for the whole picking loop and are restored only
        ' after it ends.
        TIMER_SET(False)
        Me.Visible = False
        Dim piks1 As obmevel.psm_knl.psm_Kernel.arrPikets = Nothing
        Dim piks2 As obmevel.psm_knl.psm_Kernel.arrPikets = Nothing
        Dim k As Integer = 0
        Dim lst As obmevel.psm_knl.psm_Kernel.arrPikets = Nothing
        ' lst carries each strip's second line into the next call, so consecutive picks form a
        ' continuous surface; the loop ends when a pick returns Nothing.
        While (True)
            If Not SetGroupeDataAdd(lst) Then Exit While
            k += 1
        End While
        If Not piks1 Is Nothing Then
            For i As Integer = 0 To piks1.Count - 1
                ObjAcfNet.acadnet_Primitive_Delete(piks1(i).ID)
            Next
        End If
        Me.Visible = True
        TIMER_SET(True)
    End Sub
    Private Sub tb_red_trgs_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Visible = False
        Dim piks1 As obmevel.psm_knl.psm_Kernel.arrPikets = Nothing
        Dim piks2 As obmevel.psm_knl.psm_Kernel.arrPikets = Nothing
        ' On success the form is shown again and the handler returns at once; on failure it falls
        ' through to the end, which also shows the form.
        If Not SetGroupeData() Then
        Else
            Me.Visible = True : Return
        End If
        If Not piks1 Is Nothing Then
            For i As Integer = 0 To piks1.Count - 1
                ObjAcfNet.acadnet_Primitive_Delete(piks1(i).ID)
            Next
        End If
        Me.Visible = True
    End Sub
    Private Sub tb_red_pikets_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tb_red_pikets.Click
        TIMER_SET(False)
        ObjAcCmd.COMM_STATISTIC_ADD(STAT_RED_ADD_PIK)
        Me.Visible = False
        Dim Html As String = ""
        Dim Hsize As Double = -1
        ' Keeps asking for picket lines until the command returns Nothing; each returned list is
        ' dropped here.
        While (True)
            Dim piks1 = ObjAcCmd.COMM_RED_ADD_PIKETS_LINE(Html, Hsize)
            If piks1 Is Nothing Then Exit While
        End While
        Me.Visible = True
        TIMER_SET(True)
    End Sub
#End Region
    Private Sub ToolStripButton28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton28.Click
        ' Both buttons reload the specification table for psm_Vars.PrTrasses and differ only in
        ' the Boolean passed.
        COMM_RELOAD_SPECIFICATION_TABLE_ALL_OBJECTS(psm_Vars.PrTrasses, False)
    End Sub
    Private Sub ToolStripButton30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton30.Click
        COMM_RELOAD_SPECIFICATION_TABLE_ALL_OBJECTS(psm_Vars.PrTrasses, True)
    End Sub
End Class
