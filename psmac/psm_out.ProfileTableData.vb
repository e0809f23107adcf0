Imports Autodesk.AutoCAD.DatabaseServices
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Kernel

Partial Public Class psm_out

    ''' <summary>
    ''' Fills the profile table of trs under its header: at every segment end the point name
    ''' (PIK_NUM), existing and planned ground (PIK_BLK, PIK_RED), pipe axis, top and bottom (PIK_AXE,
    ''' PIK_VER, PIK_NIZ) and the depths to the bottom and the axis (PIK_ZAL, AXE_ZAL); between the
    ''' ends the distances (PIK_LEN), slope and length (LEN_UKL) and the pipe diameter (TRB_RMG).
    ''' Rows the header lacks are skipped. With WithUslGorAndMash the conventional horizon is written
    ''' as well. The BIM model of the route is not read by these rows.
    ''' </summary>
    Public Shared Sub COMM_DRAW_PROFIL_SHAPKA_FILL_DATA(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal WithUslGorAndMash As Boolean, ByVal dbDoc As Database, ByVal BimModel As Object)
        Dim imgs As List(Of acad_ImageDataPrimitive) = ents
        Dim sha As Shap = trs.MyShapka
        If sha Is Nothing OrElse trs.Trubs.Count = 0 Then Exit Sub
        Dim mshtg As Double = trs.ms.x
        Dim mshtb As Double = trs.ms.y
        Dim tably As Double = trs._UGor * mshtb - (sha.Range.Base.Y - sha.Range.Y)
        Dim htxt As Double = psm_Cmd.psm_commads.DEF_HTXT

        If WithUslGorAndMash Then
            Dim sx As Double = If(trs.OutShapka = "слева", -2 - sha.Range.Base.X, trs.RangeBlackGround.Y + 2 + sha.Range.Base.X)
            ents.Add(acadnet_CreateImage_Text(New piket(sx, trs._UGor * mshtb + htxt), "Условный горизонт " + StdVal_ToString(trs._UGor * mshtb, psm_constants.F_PIK_).Replace(".", ","), htxt, 0, TextHorizontalMode.TextLeft, TextVerticalMode.TextBottom, 0, "_PSM_TABL", True, False))
        End If

        ' segment ends along the route, plan distance from the start
        Dim ends As New List(Of piket)
        ends.Add(trs.Trubs(0).AXE)
        For Each trb As Communic In trs.Trubs
            ends.Add(trb.AXE.base)
        Next

        Dim rowText = Sub(key As String, x As Double, s As String, vertical As Boolean)
                          Dim row As piket = sha.GetStringByKey(key)
                          If row Is Nothing OrElse s = "" Then Exit Sub
                          imgs.Add(acadnet_CreateImage_Text(New piket(x, tably + row.y), s, htxt, IIf(vertical, Math.PI / 2, 0),
                                                            TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, 7, "_PSM_TABL_" & key, True, True))
                      End Sub
        Dim fH = Function(h As Double) Format(h, "0.00").Replace(".", ",")

        For i = 0 To ends.Count - 1
            Dim p As piket = ends(i)
            Dim x As Double = p.x * mshtg
            Dim trb As Communic = trs.Trubs(Math.Min(i, trs.Trubs.Count - 1))
            Dim r As Double = trb.GetProjectDia(False) / 2000
            rowText("PIK_NUM", x, p.Name, True)
            Dim blk As piket = trs.GetBlkZemPiket(x)
            Dim red As piket = trs.GetRedZemPiket(x)
            If blk IsNot Nothing Then rowText("PIK_BLK", x, fH(blk.H1.H), True)
            If red IsNot Nothing Then rowText("PIK_RED", x, fH(red.H1.H), True)
            If p.H1 Is Nothing Then Continue For
            rowText("PIK_AXE", x, fH(p.H1.H), True)
            rowText("PIK_VER", x, fH(p.H1.H + r), True)
            rowText("PIK_NIZ", x, fH(p.H1.H - r), True)
            Dim zem As piket = If(red, blk)
            If zem IsNot Nothing Then
                rowText("PIK_ZAL", x, fH(zem.H1.H - (p.H1.H - r)), True)
                rowText("AXE_ZAL", x, fH(zem.H1.H - p.H1.H), True)
            End If
        Next

        For Each trb As Communic In trs.Trubs
            Dim xm As Double = (trb.AXE.x + trb.AXE.base.x) / 2 * mshtg
            Dim len As Double = trb.AXE.base.x - trb.AXE.x
            rowText("PIK_LEN", xm, fH(len), False)
            If trb.AXE.H1 IsNot Nothing AndAlso trb.AXE.base.H1 IsNot Nothing AndAlso len > 0 Then
                Dim ukl As Double = (trb.AXE.base.H1.H - trb.AXE.H1.H) / len * 1000
                rowText("LEN_UKL", xm, Format(ukl, "0") & " / " & fH(len), False)
            End If
            rowText("TRB_RMG", xm, "Ø" & trb.GetProjectDia(False).ToString, False)
        Next
    End Sub

    ''' <summary>
    ''' Where a segment ends at another height than the next one starts, the drop is written above
    ''' the joint, e.g. "перепад 0,25".
    ''' </summary>
    Public Shared Sub COMM_DRAW_PEREPAD_TEXT(ByVal trs As Trassa, ByRef ents As List(Of acad_ImageDataPrimitive))
        For i = 0 To trs.Trubs.Count - 2
            Dim a As piket = trs.Trubs(i).AXE.base
            Dim b As piket = trs.Trubs(i + 1).AXE
            If a.H1 Is Nothing OrElse b.H1 Is Nothing Then Continue For
            Dim dh As Double = Math.Abs(a.H1.H - b.H1.H)
            If dh < 0.005 Then Continue For
            Dim pos As New piket(a.x * trs.ms.x, Math.Max(a.H1.H, b.H1.H) + trs.Trubs(i).GetProjectDia(False) / 1000 + psm_Cmd.psm_commads.DEF_HTXT)
            ents.Add(acadnet_CreateImage_Text(pos, "перепад " & Format(dh, "0.00").Replace(".", ","), psm_Cmd.psm_commads.DEF_HTXT, Math.PI / 2,
                                              TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, 0, "_PSM_PEREPAD_TEXT", True, True))
        Next
    End Sub

End Class
