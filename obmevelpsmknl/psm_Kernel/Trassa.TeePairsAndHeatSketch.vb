' Pairs up branch tees where this heat-network route is crossed by project routes, and draws the
' route's profile sketch onto a GDI+ Graphics. PPU_troynik_OTV_CALC_AND_FIND reads the crossings
' and the tee specification, groups matching tees into ParaTrn pairs, and keeps in Para_TrnOtvs
' those pairs that Set_trubs_MasterAndSlave_for_troynik_otv_ppu accepts. ESKIZ_DRAW walks Trubs in
' order and calls clac_vertLine on each pipe first, so the left and right vertical pieces take
' their heights from the neighbouring pipes before the vertical helpers and the wall lines read
' them. tm_zamer formats a start and end time pair as text.
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Global.psm_Vars
Imports obmevel.psm_knl.psm_Kernel.psm_function_system
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_uni_Sec
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Math
Imports obmevel.psm_knl.psm_compass
Imports obmevel.psm_knl.ArxivClients.psm_ArxivClients
Namespace psm_Kernel

Partial Public Class Trassa
    Inherits sys_filter_propertyBase

#Region "функции класса Trassa"
    ''' <summary>
    ''' Only heat-network routes take part. For each project crossing with another heat-network
    ''' route that has a plan segment, the tees whose first vector is this route and whose second
    ''' vector is the crossing route are taken two at a time, in list order.
    ''' </summary>
    Public Sub PPU_troynik_OTV_CALC_AND_FIND()
        If Me.TypeComm <> "Теплосеть" Then Return
        Dim Cnt As Integer = 0
        Dim Trn1 As Troinik_otvetvlenie = Nothing
        Dim L_ParaTrnOtv As New List(Of ParaTrn)
        With Pereses
            For i = 0 To .Count - 1
                Dim Prj = .Item(i)
                If Not Prj.IsProject Then Continue For
                Dim T As Trassa = Prj.MyTrassa
                If T.TypeComm <> "Теплосеть" OrElse Prj.AXE.PlanSegment Is Nothing Then Continue For
                ' The counter and the first tee restart for each crossing, so an odd last tee of
                ' one crossing is dropped rather than paired with a tee from the next crossing.
                Cnt = 0
                Trn1 = Nothing

                With izSpec_TroynikOtvPPU
                    For z = 0 To .Count - 1
                        Dim zap As Troinik_otvetvlenie = .Item(z)
                        ' Matches 1 and 2 make one pair, 3 and 4 the next, and so on. Each pair
                        ' records this route as master, the crossing route as slave, and the
                        ' crossing's profile x.
                        If zap.AXE.ID_vector1 = Me.AXE.ID And zap.AXE.ID_vector2 = Prj.MyTrassa.AXE.ID Then
                            Cnt += 1
                            If Cnt = 1 Then
                                Trn1 = zap
                            ElseIf Cnt = 2 Then
                                Dim X0 As New ParaTrn
                                X0.Trn1 = Trn1
                                X0.Trn2 = zap
                                X0.trsMaster = Me
                                X0.trsSlave = Prj.MyTrassa
                                X0.X0 = Prj.ProfPos.x
                                L_ParaTrnOtv.Add(X0)
                                Cnt = 0
                            End If
                        End If
                    Next
                End With
            Next
        End With
        ' для найденных пересечений 
        If L_ParaTrnOtv.Count > 0 Then
            For j As Integer = 0 To L_ParaTrnOtv.Count - 1
                ' A pair enters Para_TrnOtvs only when the master and slave pipes could be set for
                ' it; rejected pairs are skipped without notice.
                If Not Me.Set_trubs_MasterAndSlave_for_troynik_otv_ppu(L_ParaTrnOtv(j)) Then Continue For
                Me.Para_TrnOtvs.add(L_ParaTrnOtv(j))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds text like "start [ms] - now [ms]", where the bracketed figures are the millisecond
    ''' parts that the default DateTime text leaves out.
    ''' </summary>
    Function tm_zamer(TmSt As DateTime) As String
        Dim d2 As DateTime = Now
        Return TmSt.ToString + "[" + TmSt.Millisecond.ToString + "] - " + d2.ToString + "[" + d2.Millisecond.ToString + "]"
    End Function

    ''' <summary>
    ''' Makes the pipe's vertical stubs bridge to its neighbours. The left vertical spans from the
    ''' previous pipe's end height to this pipe's start height, and the right vertical from this
    ''' pipe's end height to the next pipe's start height. At a route end with no neighbour, the
    ''' free height goes through StdVal_SetHval with HStartEx or HEndEx instead.
    ''' </summary>
    Sub clac_vertLine(ByRef trb As Communic)
        With trb
            If .LV_Trb IsNot Nothing Then
                .LV_Trb.AXE.base.H1.H = .AXE.H1.H
                If .GetPrevTrb(1) IsNot Nothing Then
                    .LV_Trb.AXE.H1.H = .GetPrevTrb(1).AXE.base.H1.H
                Else
                    If .LV_Trb.AXE IsNot Nothing AndAlso .LV_Trb.AXE.H1 IsNot Nothing Then
                        StdVal_SetHval(Me.HStartEx, .LV_Trb.AXE.H1.H, True, True)
                    End If
                End If
            End If
            If .RV_Trb IsNot Nothing Then
                .RV_Trb.AXE.H1.H = .AXE.base.H1.H
                If .GetNextTrb(1) IsNot Nothing Then
                    .RV_Trb.AXE.base.H1.H = .GetNextTrb(1).AXE.H1.H
                Else
                    If .RV_Trb.AXE.base IsNot Nothing AndAlso .RV_Trb.AXE.base.H1 IsNot Nothing Then
                        StdVal_SetHval(Me.HEndEx, .RV_Trb.AXE.base.H1.H, True, True)
                    End If
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Model x and heights are scaled by ms times m into pixels and measured from basePnt. Heights
    ''' are subtracted, so higher marks appear higher on screen. For example, ms.y=10 and m=2 give
    ''' 20 px per unit of height, so a mark of 3 at basePnt.Y=400 lands at y=340.
    ''' </summary>
    Sub ESKIZ_DRAW(ByRef gr As Graphics, basePnt As Point, m As Double)
        Dim Tm_St As DateTime = Now

        Dim clr As Color = acad_convert_color(Me.color)

        'переводим в пиксели
        Dim MorbX As Double = Me.ms.x * m
        Dim MorbY As Double = Me.ms.y * m

        Dim clrTermoAria As Pen
        Dim g_path_Axe, g_path_termo As Drawing2D.GraphicsPath

        Select Case Me.TypeComm
            Case "Теплосеть"
                'full-балк все TermoAria
                Dim g_path_termoALL As New GraphicsPath
                ' For heat networks a dash-dot black outline is drawn first: each non-chamber
                ' pipe's axis plus any left or right vertical at its ends. Each segment is its own
                ' figure, so segments are never joined to each other.
                Dim lv_x As Double, rv_x As Double, bs_H_beg As Double, bs_H_end As Double
                For Each trb As Communic In Trubs
                    lv_x = basePnt.X + trb.AXE.x * MorbX
                    rv_x = basePnt.X + trb.AXE.base.x * MorbX
                    bs_H_beg = basePnt.Y - trb.AXE.H1.H * MorbY
                    bs_H_end = basePnt.Y - trb.AXE.base.H1.H * MorbY
                    If trb.IsKamera Then Continue For
                    g_path_termoALL.StartFigure()
                    g_path_termoALL.AddLine(New Point(lv_x, bs_H_beg), New Point(rv_x, bs_H_end))

                    If trb.LV_Trb IsNot Nothing Then
                        g_path_termoALL.StartFigure()
                        g_path_termoALL.AddLine(New Point(lv_x, basePnt.Y - trb.LV_Trb.AXE.H1.H * m), New Point(lv_x, basePnt.Y - trb.LV_Trb.AXE.base.H1.H * m))
                    End If
                    If trb.RV_Trb IsNot Nothing Then
                        g_path_termoALL.StartFigure()
                        g_path_termoALL.AddLine(New Point(rv_x, basePnt.Y - trb.RV_Trb.AXE.H1.H * m), New Point(rv_x, basePnt.Y - trb.RV_Trb.AXE.base.H1.H * m))
                    End If
                Next
                g_path_termoALL.CloseAllFigures()
                Dim clrBalkAria As New Pen(System.Drawing.Color.Black, 1)
                clrBalkAria.DashStyle = DashStyle.DashDot
                gr.DrawPath(clrBalkAria, g_path_termoALL)
                g_path_termoALL.Dispose()
                clrBalkAria.Dispose()
        End Select


        'итоговые графические пути
        g_path_termo = New Drawing2D.GraphicsPath

        g_path_Axe = New Drawing2D.GraphicsPath

        For Each trb As Communic In Trubs
            Dim trb_x_beg As Double = basePnt.X + trb.AXE.x * MorbX

            Dim trb_x_end As Double = basePnt.X + trb.AXE.base.x * MorbX

            Dim trb_H_beg As Double = basePnt.Y - trb.AXE.H1.H * MorbY

            Dim trb_H_end As Double = basePnt.Y - trb.AXE.base.H1.H * MorbY

            ' Dividing the diameter by 2000 halves it and scales it by one thousandth, as the
            ' other sizes in this method are scaled. For example, 500 with ms.y=10 and m=2 gives
            ' trb_d_d=2.5 and trb_d_h=5 px.
            Dim trb_d As Integer = trb.GetProjectDia()

            Dim trb_d_d As Double = trb_d / 2000 * ms.y
            Dim trb_d_h As Double = trb_d / 2000 * MorbY

            'построение вертикальных по отводам
            clac_vertLine(trb)

            'соединятельные вертикальные линии труб
            Dim p1_beg As New Point(trb_x_beg, trb_H_beg - trb_d_h), p2_beg As New Point(trb_x_beg, trb_H_beg + trb_d_h)
            ' p1 points lie half a diameter above the axis on screen and p2 points half a diameter
            ' below it, forming the two wall lines. The points are rounded to whole pixels and
            ' handed to the vertical helpers before the walls use them.
            Dim p1_end As New Point(trb_x_end, trb_H_end - trb_d_h), p2_end As New Point(trb_x_end, trb_H_end + trb_d_h)
            '================= новый код =======================
            calc_data_for_vertical_Truba_Left(trb, MorbX, basePnt, trb_x_beg, m, p1_beg, p2_beg, g_path_termo)
            ' The last argument tells the right-hand helper whether this pipe is the last one in
            ' the route.
            calc_data_for_vertical_Truba_Right(trb, MorbX, basePnt, trb_x_end, m, p1_end, p2_end, g_path_termo, trb.GetNextTrb(1) Is Nothing)
            '================= новый код =======================
            If Not trb.IsKamera Then
                ' The top and bottom walls go in as separate closed figures, so the path never
                ' links one wall to the other or to the next pipe's walls.
                g_path_termo.StartFigure()
                g_path_termo.AddLine(p1_beg, p1_end)
                g_path_termo.CloseFigure()
                g_path_termo.StartFigure()
                g_path_termo.AddLine(p2_beg, p2_end)
                g_path_termo.CloseFigure()
            End If

            Select Case Me.TypeComm
                Case "Теплосеть"
                    'по таблице
                    If Not trb.IsKamera Then
                        ' Plan0 starts as a copy of the axis. When K_FREEZE_ is non-zero, its
                        ' heights are replaced by the channel axis heights and the pipe is marked
                        ' as channel-laid. Axe0 keeps the plain axis copy.
                        Dim Axe0 As piket = trb.AXE.Copy(False)
                        Dim ALPHA As Double = 0, BETA As Double = 0
                        Dim Plan0 As piket = trb.AXE.Copy(False)
                        Dim IsKanal As Boolean = False
                        If trb.K_FREEZE_ <> 0 Then
                            Plan0.H1 = trb.kanalAXE.H1
                            Plan0.base.H1 = trb.kanalAXE.base.H1
                            IsKanal = True
                        End If
                        Dim secobj As psm_Universal_Sec = trb.GetSecObj()
                        Dim OtmPolaKanala As Double = trb.GetOtmPolaKanala(False, secobj)
                        Dim OtmPolaKanala_end As Double = trb.GetOtmPolaKanala(True, secobj)

                        Dim otmetkaUzl As Double = 0
                        If secobj IsNot Nothing Then
                            ' The node mark is (Niz + Verh + diameter)/1000; for example, 200, 300
                            ' and 500 give 1.0.
                            otmetkaUzl = (secobj.Niz + secobj.Verh + trb_d) / 1000
                        End If
                        ' Without a section object nothing is drawn from the table for this pipe.
                        ' The same section object is passed as both the start and the end section,
                        ' with both angles at zero.
                        If secobj Is Nothing = False Then
                            'базовая ось
                            Call Picture_Draw_Specif_Teploset(gr, trb_x_beg, trb_x_end, Plan0,
                                                       trb_d_d, basePnt, m, secobj, secobj, ALPHA, BETA,
                                                       trb.DHLeft, trb.DHRight, IsKanal, Axe0,
                                                       OtmPolaKanala, OtmPolaKanala_end, otmetkaUzl, Nothing, trb.DrawDia)
                        End If
                    Else
                        ' A missing H2 is filled in on the pipe itself from H1, so drawing changes
                        ' the chamber's data as a side effect.
                        If trb.AXE.H2 Is Nothing Then
                            trb.AXE.H2 = New descrH(trb.AXE.H1.H, "не определен")
                        End If
                        ' The PointF is used only as a pair of numbers. X holds the screen y of
                        ' H2, the chamber bottom, and Y holds the drawn height, diameter*m/1000;
                        ' for example, 1000 with m=50 gives 50 px.
                        Dim hUzla As New PointF(basePnt.Y - trb.AXE.H2.H * m, trb_d * m / 1000)
                        Dim pen_kan As Pen = Pens.Black
                        ' Four lines close a rectangle that rises from the bottom mark by that
                        ' height, between the pipe's start and end x.
                        gr.DrawLine(pen_kan, New PointF(trb_x_beg, hUzla.X), New PointF(trb_x_beg, hUzla.X - hUzla.Y))
                        gr.DrawLine(pen_kan, New PointF(trb_x_beg, hUzla.X - hUzla.Y), New PointF(trb_x_end, hUzla.X - hUzla.Y))
                        gr.DrawLine(pen_kan, New PointF(trb_x_end, hUzla.X), New PointF(trb_x_end, hUzla.X - hUzla.Y))
                        gr.DrawLine(pen_kan, New PointF(trb_x_end, hUzla.X), New PointF(trb_x_beg, hUzla.X))
                        ' Bedding and concrete are drawn as lines below the bottom, stacked. The
                        ' concrete line sits at the bedding plus concrete thickness, so it moves
                        ' with Podsypka.
                        If trb.Podsypka > 0 Then gr.DrawLine(global_BlackPen, New PointF(trb_x_beg, hUzla.X + trb.Podsypka / 1000 * m), New PointF(trb_x_end, hUzla.X + trb.Podsypka / 1000 * m))
                        If trb.Betonka > 0 Then gr.DrawLine(global_BlackPen, New PointF(trb_x_beg, hUzla.X + (trb.Podsypka + trb.Betonka) / 1000 * m), New PointF(trb_x_end, hUzla.X + (trb.Podsypka + trb.Betonka) / 1000 * m))
                    End If


            End Select

        Next
        ' All wall and vertical figures are drawn in one pass, using the route's converted colour
        ' at width 2; the pens and paths are then released.
        g_path_termo.CloseAllFigures()



        Dim clrTermo As New Pen(clr, 2)
        clrTermoAria = New Pen(System.Drawing.Color.Green, 2)
        gr.DrawPath(clrTermo, g_path_termo)
        gr.DrawPath(clrTermoAria, g_path_Axe)

        g_path_termo.Dispose()
        g_path_Axe.Dispose()
        clrTermo.Dispose()
        clrTermoAria.Dispose()
    End Sub
#End Region

End Class


End Namespace
