' Splits a Trassa into LocalPOS sections and then merges neighbouring ones. CreateLocalUsh steps
' along the route in steps of 0.25 and averages the height difference between the first relief
' line and the point NizTrnByX gives on the covering Communic. It closes a section when the
' section object changes, when a fixed number of samples is reached, or when the route runs out.
' CreatePOS_def_Ush calls it with a length of 2 and joins neighbouring sections that CriteriaPOS
' accepts. GetTrubaByX maps a position to its Communic for both passes. Results are appended to
' the caller's list, which is never cleared.
Imports obmevel.psm_knl.psm_Kernel

Namespace psm_pos_classes
Public Class psm_pos_function
    Public Shared Function CreatePOS_def_Ush(ByVal trs As Trassa, ByRef us As List(Of LocalPOS)) As Boolean
        Dim posList As New List(Of LocalPOS)
        ' On failure nothing is added to us.
        If Not CreateLocalUsh(trs, 2, posList) Then Return False
        Dim ck As LocalPOS = posList(0)
        Dim ch As LocalPOS
        For i = 1 To posList.Count - 1
            ch = posList(i)
            ' ck is the section being grown: each next section is merged while CriteriaPOS holds,
            ' otherwise ck is emitted and ch starts a new one.
            If ck.CriteriaPOS(ch, trs) Then
                ck = ck.Union(ch)
                ' The open section is emitted only at the last item, so a merge chain reaching the
                ' end is still added.
                If i = posList.Count - 1 Then
                    us.Add(ck)
                End If
            Else
                If i = posList.Count - 1 Then
                    ' A final stretch shorter than 2 units that is not deeper than the open
                    ' section is absorbed into it; otherwise it is a section of its own.
                    If ch.x2 - ch.x1 < 2 Then
                        If ch.Hsr <= ck.Hsr Then
                            ck = ck.Union(ch)
                        End If
                    End If
                    us.Add(ck)
                    ' ch is added on its own only if ck does not already reach ch's end.
                    If ck.x2 < ch.x2 Then us.Add(ch)
                Else
                    us.Add(ck)
                    ck = ch
                End If
            End If
        Next
        ' With a single section the loop body never runs, so it is added here.
        If posList.Count = 1 Then us.Add(ck)
        Return True
    End Function
    Public Shared Function CreateLocalUsh(ByVal trs As Trassa, ByVal LocaLen As Double, ByRef res As List(Of LocalPOS)) As Boolean
        Dim pr1 As Double = 0.25
        Dim ringFlag As Boolean
        Dim n As Integer
        Dim trba As Communic
        Dim beg, sum1 As Double
        Dim x1, x2 As Double
        Dim pk As piket
        Dim smh As Double
        Dim trb1 As Communic
        Dim u2, u1 As psm_uni_Sec.psm_Universal_Sec
        Dim enms As piket
        Dim nextTrb As Communic
        n = 0

        smh = trs.Get_Len_Full()
        trba = trs.Trubs(0)
        u1 = trba.GetSecObj()
        x1 = 0
        x2 = 0
        ringFlag = False
        beg = 0
        Dim i As Double
        For i = beg To smh Step pr1
            ringFlag = True
            ' Relief is looked up at i scaled by trs.ms.x, while the Communic is looked up at
            ' unscaled i.
            pk = trs.RelefLines(0).pGetCurrentH(i * trs.ms.x, False)
            trb1 = GetTrubaByX(trs, i)
            If pk IsNot Nothing And trb1 IsNot Nothing Then
                enms = trb1.NizTrnByX(i)
                If enms IsNot Nothing Then
                    ' n counts only samples where NizTrnByX returned a point, so the average
                    ' ignores the others.
                    sum1 = sum1 + pk.H1.H - enms.H1.H
                    n = n + 1
                End If
                u2 = trb1.GetSecObj()
                If u1 IsNot Nothing And u2 IsNot Nothing Then
                    If Not u1.Equals(u2) Then
                        ' The section ends at trb1's base x, and sampling continues past that
                        ' point.
                        x2 = trb1.AXE.base.x
                        res.Add(New LocalPOS(sum1 / n, trb1, x1, x2))
                        i = x2 + pr1
                        n = 0
                        trba = trb1
                        u1 = u2
                        sum1 = 0
                        ringFlag = False
                        x1 = x2
                    End If
                Else : Return False
                End If
                If ringFlag Then
                    ' With LocaLen 2 and a step of 0.25, CLng gives 8, so a section closes after 9
                    ' summed samples.
                    If n - 1 = CLng(LocaLen / pr1) Then
                        x2 = i
                        res.Add(New LocalPOS(sum1 / n, trb1, x1, x2))
                        sum1 = 0
                        trba = trb1
                        n = 0
                        x1 = x2
                    Else
                        nextTrb = GetTrubaByX(trs, i + pr1)
                        ' When the next step has no Communic, the samples gathered so far close a
                        ' final section.
                        If nextTrb Is Nothing Then
                            x2 = trb1.AXE.base.x
                            res.Add(New LocalPOS(sum1 / n, trb1, x1, x2))
                        End If
                    End If

                End If
            End If

        Next
        Return True
    End Function
    Public Shared Function GetTrubaByX(ByVal trs As Trassa, ByVal posX As Double) As Communic
        For Each itm As Communic In trs.Trubs
            ' Both bounds are inclusive, so a position on a shared boundary goes to the earlier
            ' item in trs.Trubs.
            If posX >= itm.AXE.x And posX <= itm.AXE.base.x Then
                Return itm
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
