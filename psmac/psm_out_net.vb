' Builds AutoCAD image primitives for pipeline profile drawings: a marker post, a building outline
' with an optional roof and label, pipe supports with elevation and fill-depth labels, well
' drawing for left and right wells, well neck wall outlines, and a column of foundation blocks
' beside a well. Most routines append to a caller-supplied ents list and return a Boolean. Where a
' Trassa is passed, heights are scaled by trs.ms.y and, for supports, widths by trs.ms.x. The last
' sub instead adds rectangles directly through acad_function_net.
Imports Autodesk.AutoCAD.Geometry, Point3d = Autodesk.AutoCAD.Geometry.Point3d
Imports Autodesk.AutoCAD.DatabaseServices
Imports acad_function_net
Imports System.Math
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_atm.psm_AtmKernel
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_function_system
Imports obmevel.psm_knl.psm_uni_Sec

Partial Public Class psm_out

    ''' <summary>
    ''' Draws a marker: a 0.08 stem upward from the profile point and a 0.04 crossbar at its top; it
    ''' always returns True.
    ''' </summary>
    Public Shared Function acadnet_add_Relsa(ByVal trs As Trassa, ByVal c As ObjPoverh, ByVal sloy As String, ByRef ents As List(Of acad_ImageDataPrimitive)) As Boolean
        Dim Kvs As Double = trs.ms.y
        Dim X As Double = c.ProfPos.x
        Dim HRelsa As Double = 0.08
        ' Only the height is scaled by the vertical factor Kvs; ProfPos.x is used unscaled.
        Dim Y As Double = c.ProfPos.y * Kvs
        ents.Add(acadnet_CreateImage_line(New piket(X, Y), New piket(X, Y + HRelsa), 0, 30, sloy))
        ents.Add(acadnet_CreateImage_line(New piket(X - 0.02, Y + HRelsa), New piket(X + 0.02, Y + HRelsa), 0, 30, sloy))
        Return True
    End Function
    ''' <summary>
    ''' Outlines a building as an open polyline running down from one top corner to the foundation,
    ''' across, and up to the other corner. Any exception returns False, and primitives already
    ''' added stay in ents.
    ''' </summary>
    Public Shared Function acadnet_add_Home(ByVal pov As ObjPoverh, ByVal sloy As String, ByRef ents As List(Of acad_ImageDataPrimitive)) As Boolean
        Try
            Dim X1 As Double = pov.ProfPos.x
            Dim X2 As Double = pov.ProfPos.base.x

            Dim Y1 As Double = pov.ProfPos.h1.h
            Dim Y2 As Double = pov.ProfPos.base.h1.h
            Dim maxY As Double = Math.Max(Y1, Y2)

            Dim err As Integer = 0
            ' The foundation level is the lower top minus the basement depth, e.g. Y1=10, Y2=12,
            ' Hpodval=2 gives 8.
            Dim H_osn_BIM As Double = IIf(Y1 < Y2, Y1 - pov.Hpodval, Y2 - pov.Hpodval)
            Dim pData As New piket(X1, Y1)
            pData.Add(New piket(X1, H_osn_BIM))
            pData.Add(New piket(X2, H_osn_BIM))
            pData.Add(New piket(X2, Y2))


            Dim homePl As acad_ImageDataPrimitive
            homePl = acadnet_createImage_polyLine2d(pData, False, False, sloy, err, 1)
            ents.Add(homePl)

            Dim zakr1 As Double = 0.1
            Dim zakr2 As Double = 0.2

            Dim Xm As Double = (X2 - X1) / 2
            Dim Xsred As Double = X1 + Xm
            ' koefpered is 0.5, so the ridge rises half the half-width above the wall top, e.g.
            ' X1=0, X2=10 gives Xm=5 and a ridge 2.5 higher.
            Dim koefpered As Double = zakr1 / zakr2
            ' The roof and label are drawn only when both the height and the floor count are
            ' positive.
            If pov.HH > 0# And pov.Zd_EtazhCount > 0# Then
                Dim H_verh_BIM As Double = IIf(Y1 < Y2, Y1 + pov.HH, Y2 + pov.HH)
                Dim pData_crish As New piket(X1, Y1)
                pData_crish.Add(New piket(X1, H_verh_BIM))
                ' Each eave overhangs the wall by 0.2 and drops 0.1 below the wall top.
                pData_crish.Add(New piket(X1 - zakr2, H_verh_BIM - zakr1))
                pData_crish.Add(New piket(Xsred, H_verh_BIM + Xm * koefpered))
                pData_crish.Add(New piket(X2 + zakr2, H_verh_BIM - zakr1))
                pData_crish.Add(New piket(X2, H_verh_BIM))
                pData_crish.Add(New piket(X2, Y2))

                Dim crishka As acad_ImageDataPrimitive
                crishka = acadnet_createImage_polyLine2d(pData_crish, False, False, "_PSM_HOME_PROFILE", err, 1)
                ents.Add(crishka)

                ' The label sits midway between the walls, half of HH above the average of the two
                ' top heights.
                Dim pSred As New piket(Xsred, Math.Min(Y1, Y2) + Abs(Y2 - Y1) / 2 + pov.HH / 2)

                Dim Text1 As String
                Text1 = pov.Zd_EtazhCount.ToString & " " & pov.Zd_Mater & "/" & pov.Zd_Type
                Dim coorText As acad_ImageDataPrimitive = psm_out.acadnet_CreateImage_Text(pSred, Text1, 0.25, 0, , , 7, "_PSM_HOME_PROFILE", True)
                ents.Add(coorText)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws a pipe support: stacked blocks down from the pipe bottom, an elevation label, a post
    ''' and a fill-depth label. On failure it shows the 1-based section number and returns False.
    ''' </summary>
    Public Shared Function acadnet_add_profil_Opora(ByVal trs As Trassa, ByVal c As ObjPoverh, ByVal sloy As String, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal indexTrb As Integer) As Boolean
        Try
            Dim Kvs As Double = trs.ms.y
            Dim Kvsdl As Double = trs.ms.x
            Dim X As Double = c.ProfPos.x
            Dim Y As Double = c.ProfPos.y * Kvs
            Dim HOpor = 0.6
            Dim H_opory As Double = 0.12
            Dim H_za As Communic = c.MyTruba
            ' Y0 stays 0 when there is no pipe or section object, and the block count is then
            ' computed from 0.
            Dim Y0 As Double = 0
            If Not H_za Is Nothing Then
                Dim trb_sec As psm_Universal_Sec = H_za.GetSecObj
                If Not trb_sec Is Nothing Then

                    H_opory = trb_sec.Truba1.OPORA.oH / 1000

                    ' The profile is sampled at the unscaled station X / Kvsdl, and the pipe
                    ' bottom offset is converted from millimetres to metres.
                    Y0 = H_za.AXE.pGethProfil(New piket(X / Kvsdl)).h1.h - trb_sec.Truba1.DIST_AXE.Bottom / 1000
                End If
            End If

            Dim Xskol As Double = 0.4
            Dim Xskol_res As Double = 0.5
            Dim oporP As New piket(Xskol * Kvsdl, HOpor)
            ' Blocks are 0.6 high, e.g. Y0=3 and Y=1.5 give Floor(2.5)+1 = 3 blocks.
            Dim kolopor0 As Integer = Floor((Y0 - Y) / oporP.y) + 1

            ' More than five blocks are replaced by a single tall rectangle, 0.5*Kvsdl wide, on a
            ' separate layer.
            If kolopor0 > 5 Then
                ents.Add(acadnet_CreateImage_RectByCenterX(New piket(X, Y0 - kolopor0 * oporP.y), 0, New piket(Xskol_res * Kvsdl, kolopor0 * oporP.y), "_PSM_TRASSA_VYSOKAYA_OPORA"))
            Else
                For ii As Integer = 0 To kolopor0 - 1
                    ents.Add(acadnet_CreateImage_RectByCenterX(New piket(X, Y0 - (ii + 1) * oporP.y), 0, oporP, "_PSM_TRASSA_FBS_OPORA"))
                Next
            End If


            Dim shap = trs.MyShapka
            ' H0 is the base height of the table header; the label rows are placed by adding the y
            ' offsets read from it by key.
            Dim H0 As Double = trs._UGor * Kvs - (shap.Range.base.y - shap.Range.y)
            ' A failure here only skips the elevation label; drawing of the support continues.
            Try
                Dim p_vop As piket = trs.MyShapka.GetStringByKey("PIK_VOP")
                If Not p_vop Is Nothing Then
                    Dim dy As Double = p_vop.y
                    Dim p_otm As New piket(X, H0 + dy)
                    Dim dh As New descrH(Y0, "не определен")
                    ents.Add(acadnet_CreateImage_Text(p_otm, dh.FH(True), psm_Cmd.psm_commads.DEF_HTXT, PI / 2, , , trs.color, "_PSM_OTMETKA_OPORA", True))
                End If
            Catch ex As Exception
            End Try

            Dim w As LineWeight = LineWeight.ByLayer
            ents.Add(acadnet_CreateImage_line(New piket(X, Y0), New piket(X, Y0 + H_opory), , w, sloy))
            ents.Add(acadnet_CreateImage_line(New piket(X - 0.02, Y0 + H_opory), New piket(X + 0.02, Y0 + H_opory), , w, sloy))

            Dim p_zal_fbs = shap.GetStringByKey("ZAL_FBS")
            If Not p_zal_fbs Is Nothing Then
                ' The fill depth is the distance from Y down to the bottom of the block stack,
                ' shown with two decimals.
                Dim zal As Double = Y - (Y0 - kolopor0 * oporP.y)
                ents.Add(acadnet_CreateImage_Text(New piket(X, H0 + p_zal_fbs.y), Format(zal, "#0.00"), psm_Cmd.psm_commads.DEF_HTXT, PI / 2, TextHorizontalMode.TextMid, , 0, "_PSM_TABL_ZAL_OPORA", True))
            End If

            Return True
        Catch ex As Exception
            psm_Msg_Box("Ошибка вывода опоры на участке № " & (indexTrb + 1).ToString, MsgBoxStyle.OkOnly, "ПС Профиль")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The left well is drawn when its flag is set; the right one also needs LstIsVisible.
    ''' </summary>
    Public Shared Sub ACAD_DRAW_COLODEC(trs As Trassa, trb As Communic, ByRef ents As List(Of acad_ImageDataPrimitive), ByVal LstIsVisible As Boolean)
        If trb.LColVis Then acadnet_Colodec_draw(trs, trb.dtColLeft, ents, LstIsVisible)
        If LstIsVisible Then
            If trb.RColVis Then acadnet_Colodec_draw(trs, trb.dtColRight, ents, LstIsVisible)
        End If
    End Sub
    ''' <summary>
    ''' Unless the setting is "Да", it returns the stored edge point unchanged. Otherwise it returns
    ''' a four-point path: the inner neck face, up to cVerh, out to the well edge, then down to the
    ''' edge base.
    ''' </summary>
    Public Shared Function Stenka_Gorlovinа_Make(col As DataColdec, asRight As Boolean, k As Double) As obmevel.psm_knl.psm_Kernel.piket
        If psm_Vars.psmSettings.Draw_Gorlovina <> "Да" Then
            If asRight Then
                Return col.pRight
            Else
                Return col.pleft
            End If
        End If

        With col
            Dim dKollDiam As Double = .cDia / 2000
            Dim Stenka As Double = .Wgorlovina / 2000
            Dim HGorl As Double = .Hgorlovina / 1000
            Dim hVerh As Double = .cVerh
            ' Sizes are converted from millimetres, with diameter halved to radius. For example,
            ' cDia=1500, Wgorlovina=700 and k=1 give dx = 0.75 - 0.35 = 0.4.
            Dim dx As Double = (dKollDiam - Stenka) * k
            If asRight Then
                Dim p As New piket(.pRight.x - dx, .pRight.y) : p.Add(New piket(.pRight.x - dx, hVerh)) : p.Add(New piket(.pRight.x, hVerh)) : p.Add(New piket(.pRight.x, .pRight.base.y))
                Return p
            Else
                Dim p As New piket(.pleft.x + dx, .pleft.y) : p.Add(New piket(.pleft.x + dx, hVerh)) : p.Add(New piket(.pleft.x, hVerh)) : p.Add(New piket(.pleft.x, .pleft.base.y))
                Return p
            End If
        End With

    End Function

    ''' <summary>
    ''' Stacks 0.6-high blocks from NZ upward beside the higher well side. The column sits 0.15
    ''' outside x1 if YL is higher, otherwise outside x2, and X is scaled by kx.
    ''' </summary>
    Public Shared Sub acad_draw_fbs_stenka_colodec(ByVal NZ As Double, ByVal x1 As Double, ByVal x2 As Double, ByVal YL As Double, ByVal YR As Double, ByVal kx As Double)
        Dim HColL As Double = Math.Min(YL, YR)
        Dim HColR As Double = Math.Max(YL, YR)
        Dim dY As Double = HColR - NZ
        ' Nothing is drawn unless the higher side is at least 1 above NZ.
        If dY < 1 Then Exit Sub

        Dim dS As Double = 0.15
        Dim dH As Double = 0.6
        Dim X As Double = IIf(YL > YR, (x1 - dS) * kx, (x2 + dS) * kx)
        Dim K1 As Integer = CInt(Fix(dY / dH))
        For I As Integer = 0 To K1 - 1
            Dim Y As Double = NZ + dH * I
            acad_function_net.acadnet_add_RectByCenterX(New piket(X, Y), 7, New piket(dS * 2, dH), , "_PSM_PROFIL_FBS_BLOCK")
            ' On the last pass, a rectangle from that block's base up to HColR is also added. For
            ' example, NZ=0 and HColR=2 give three blocks at 0, 0.6 and 1.2, plus one 0.8 high.
            If I = K1 - 1 Then
                acad_function_net.acadnet_add_RectByCenterX(New piket(X, Y), 7, New piket(dS * 2, HColR - Y), , "_PSM_PROFIL_FBS_BLOCK")
            End If
        Next
    End Sub

End Class
