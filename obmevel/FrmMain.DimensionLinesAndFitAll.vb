' Draws dimension lines, axis marks and hatching onto the drawing surfaces, and fits the drawing
' scale and centre to whatever is currently active. Geometry is given in world units and turned
' into pixels through the shared scale mas_Global and the centre PntCentr; _DrawLine and
' _DrawText_ do the actual drawing. The fit routines choose a bounding range, derive the scale and
' fonts from it, and then recentre the window. Because fonts are rebuilt from mas_Global, a fit
' must run before text sizes match the current scale.
Option Explicit On

Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Global

Partial Public Class FrmMain
    Inherits Form

    ''' <summary>
    ''' Walks from the grid item up to three ancestors, taking the first property name that
    ''' Str_FindSubStr matches against AsociativeName. The match must then be exactly one of Truba1
    ''' to Truba6 to return that pipe of the section. A missing ancestor or a category item with no
    ''' PropertyDescriptor raises an exception, which is swallowed, so the result is Nothing.
    ''' </summary>
    Private Function IsSelAnyTruba(sec As psm_knl.psm_uni_Sec.psm_Universal_Sec, gi As GridItem, AsociativeName As String) As psm_knl.psm_uni_Sec.SecTruba
        Try
            Dim gii As GridItem = gi
            Dim TrAsName As String = AsociativeName  'Ассоциативное имя трубы для поиска - проверок
            Dim NameProp As String = ""
            If psm_atm.psm_sys.Str_FindSubStr(gi.PropertyDescriptor.Name, TrAsName, True, 0) Then NameProp = gi.PropertyDescriptor.Name : GoTo Met_1
            If psm_atm.psm_sys.Str_FindSubStr(gi.Parent.PropertyDescriptor.Name, TrAsName, True, 0) Then NameProp = gi.Parent.PropertyDescriptor.Name : GoTo Met_1
            If psm_atm.psm_sys.Str_FindSubStr(gi.Parent.Parent.PropertyDescriptor.Name, TrAsName, True, 0) Then NameProp = gi.Parent.Parent.PropertyDescriptor.Name : GoTo Met_1
            If psm_atm.psm_sys.Str_FindSubStr(gi.Parent.Parent.Parent.PropertyDescriptor.Name, TrAsName, True, 0) Then NameProp = gi.Parent.Parent.Parent.PropertyDescriptor.Name : GoTo Met_1
Met_1:
            Select Case NameProp
                Case "" : Return Nothing
                Case "Truba1" : Return sec.Truba1
                Case "Truba2" : Return sec.Truba2
                Case "Truba3" : Return sec.Truba3
                Case "Truba4" : Return sec.Truba4
                Case "Truba5" : Return sec.Truba5
                Case "Truba6" : Return sec.Truba6
            End Select
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    'Рисование линии размера в профиле секции
    Private Sub Picture_Sec_Draw_WSize(gr As Graphics, ymin As Double, x1 As Double, x2 As Double)
        ' Draws a horizontal dimension at height ymin from x1 to x2 with end ticks 0.1 tall,
        ' labelled with the width times 1000. For example, x1=0.2 and x2=1.4 give the label 1200,
        ' centred at x=0.8 and 0.025 above the line.
        Dim bScnd As Integer = 5
        Me._DrawLine(x1, ymin, x2, ymin, bScnd, gr, Nothing, False, False, Nothing)
        Me._DrawLine(x1, ymin - 0.05, x1, ymin + 0.05, bScnd, gr, Nothing, False, False, Nothing)
        Me._DrawLine(x2, ymin - 0.05, x2, ymin + 0.05, bScnd, gr, Nothing, False, False, Nothing)
        ' The pixel size is 0.05 times the scale, so the text keeps a fixed height in world units
        ' whatever the zoom.
        Dim _gkfnt As Font = New Font(psm_Vars.DEFAULT_FONT_NAME, 0.05 * CSng(mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
        Dim dim_size As String = psm_function_system.StdVal_ToString(((x2 - x1)) * 1000, "####")
        Me._DrawText_(New psm_knl.psm_Kernel.piket(x1 + (x2 - x1) / 2, ymin + 0.025, Nothing, Nothing, Nothing, Nothing, ""), dim_size, bScnd, gr, _gkfnt, 0, 0, False, False, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
        _gkfnt.Dispose()
    End Sub

    'Рисование линии размера в профиле секции
    Private Sub Picture_Draw_HSize(gr As Graphics, Y1 As Double, Y2 As Double, posX As Double, color As Integer)
        ' Vertical counterpart of the width dimension, drawn at posX in the given colour. The
        ' label is (Y2-Y1)*1000 passed through CStr without a format, so it turns negative when Y2
        ' lies below Y1.
        Dim tgp As New psm_knl.psm_Kernel.piket(posX, Y1, Nothing, Nothing, Nothing, Nothing, "")
        Dim tgp2 As New psm_knl.psm_Kernel.piket(posX, Y2, Nothing, Nothing, Nothing, Nothing, "")
        Me._DrawLine(posX, tgp.y, posX, tgp2.y, color, gr, Nothing, False, False, Nothing)
        Me._DrawLine(posX - 0.05, tgp.y, posX + 0.05, tgp.y, color, gr, Nothing, False, False, Nothing)
        Me._DrawLine(posX - 0.05, tgp2.y, posX + 0.05, tgp2.y, color, gr, Nothing, False, False, Nothing)
        '
        Dim _gkfnt As Font = New Font(psm_Vars.DEFAULT_FONT_NAME, 0.05 * CSng(mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
        ' A rotation of pi/2 stands the text upright along the line, 0.025 left of it and halfway
        ' between the ends.
        Me._DrawText_(New psm_knl.psm_Kernel.piket(tgp.x - 0.025, tgp.y + (tgp2.y - tgp.y) / 2, Nothing, Nothing, Nothing, Nothing, ""), CStr((tgp2.y - tgp.y) * 1000), color, gr, _gkfnt, Math.PI / 2, 0, False, False, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
        _gkfnt.Dispose()
    End Sub

    'Рисование линии размера в профиле секции
    Private Sub Picture_Sec_Draw_HSize(sec As psm_knl.psm_uni_Sec.psm_Universal_Sec, gr As Graphics, MaxR As Double, x As Double, Yup As Double)
        ' The bottom and top of the section height depend on its type, and the dimension always
        ' stands at x=-0.5. For a ground section with Niz=1000, MaxR=0.5, Osnovanie.h=100 and
        ' Verh=800, the bottom is -1-0.5-0.1=-1.6, the top is 0.8+0.5=1.3, and the label reads
        ' 2900.
        Dim bScnd As Integer = 5
        Dim tgp As psm_knl.psm_Kernel.piket = Nothing
        Dim tgp2 As psm_knl.psm_Kernel.piket = Nothing
        ' End ticks run from x-0.05 to this value, so with x=-0.5 they span -0.55 to -0.45,
        ' centred on the line.
        Dim xRight As Double = -0.45
        If sec.Log_Grunt Then
            tgp = New psm_knl.psm_Kernel.piket(-0.5, -sec.Niz / 1000 - MaxR - CDbl(sec.Osnovanie.h) / 1000, Nothing, Nothing, Nothing, Nothing, "")
            tgp2 = New psm_knl.psm_Kernel.piket(-0.5, sec.Verh / 1000 + MaxR, Nothing, Nothing, Nothing, Nothing, "")
        ElseIf sec.Log_Pov() Then
            tgp = New psm_knl.psm_Kernel.piket(-0.5, -sec.Niz / 1000, Nothing, Nothing, Nothing, Nothing, "")
            tgp2 = New psm_knl.psm_Kernel.piket(-0.5, Yup + MaxR, Nothing, Nothing, Nothing, Nothing, "")
        ElseIf sec.Log_KanOp() Then
        ElseIf sec.Log_KanZap() Then
            ' For this type, a status containing the existing-section text leaves out the base
            ' thickness.
            Dim bExist As Boolean = psm_atm.psm_sys.Str_FindSubStr(sec.GKanal.secStatus, "Существующий", True, 0)
            Dim hOsn As Double = CDbl(IIf(bExist, 0, CDbl(sec.Osnovanie.h) / 1000))
            ' KHpol is rounded to an integer by CInt, which rounds halves to even, before it is
            ' scaled by 1/1000.
            tgp = New psm_knl.psm_Kernel.piket(-0.5, -sec.Niz / 1000 - CInt(sec.GKanal.KHpol) / 1000 - hOsn, Nothing, Nothing, Nothing, Nothing, "")
            tgp2 = New psm_knl.psm_Kernel.piket(-0.5, 2 * MaxR + sec.Verh / 1000 + sec.GKanal.kHPER.h1 / 1000, Nothing, Nothing, Nothing, Nothing, "")
        End If
        ' A section that matches none of the branches, the Log_KanOp case included, leaves both
        ' points Nothing, and no dimension is drawn.
        If tgp IsNot Nothing And tgp2 IsNot Nothing Then
            Me._DrawLine(tgp.x, tgp.y, tgp2.x, tgp2.y, bScnd, gr, Nothing, False, False, Nothing)
            Me._DrawLine(tgp.x - 0.05, tgp.y, xRight, tgp.y, bScnd, gr, Nothing, False, False, Nothing)
            Me._DrawLine(tgp.x - 0.05, tgp2.y, xRight, tgp2.y, bScnd, gr, Nothing, False, False, Nothing)
            Dim _gkfnt As Font = New Font(psm_Vars.DEFAULT_FONT_NAME, 0.05 * CSng(mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
            Me._DrawText_(New psm_knl.psm_Kernel.piket(tgp.x - 0.025, tgp.y + (tgp2.y - tgp.y) / 2, Nothing, Nothing, Nothing, Nothing, ""), CStr((tgp2.y - tgp.y) * 1000), bScnd, gr, _gkfnt, Math.PI / 2, 0, False, False, False, 0, Nothing, False, False, Nothing, False, Nothing, False)
            _gkfnt.Dispose()
        End If
    End Sub

    Private Sub Picture_Draw_Sec_Size_Param(NameProp As String, MaxR As Double, gr As Graphics, Xc As Double)
    End Sub

    ''' <summary>
    ''' Draws a dash-dot axis from x1 to x2: dashes of length h1 separated by gaps h2, with a short
    ''' mark of length h3/2 centred in each gap in colour -1. For x1=0, x2=1, h1=0.3, h2=0.1 and
    ''' h3=0.04 it draws 0-0.3, a mark at 0.34-0.36, then 0.4-0.7, a mark at 0.74-0.76, and a last
    ''' dash cut to 0.8-1.
    ''' </summary>
    Private Sub _DrawAxeLine(x1 As Double, x2 As Double, y As Double, h1 As Double, h2 As Double, h3 As Double, gr As Graphics)
        Dim w As Double = h1 + h2
        Dim i As Integer = 0
        ' The loop ends only when a dash reaches x2, so h1+h2 must be positive.
        While True
            Dim x3 As Double = x1 + w * i + h1
            If x3 >= x2 Then x3 = x2 : Me._DrawLine(x1 + w * i, y, x3, y, 0, gr, Nothing, False, False, Nothing) : Exit While
            Me._DrawLine(x1 + w * i, y, x3, y, 0, gr, Nothing, False, False, Nothing)
            Dim h33 As Double = h3 / 4
            Me._DrawLine(x1 + w * i + h1 + h2 / 2 - h33, y, x1 + w * i + h1 + h2 / 2 + h33, y, -1, gr, Nothing, False, False, Nothing)
            i = i + 1
        End While
    End Sub

    ''' <summary>
    ''' Fills a world rectangle with a hatch pattern on a transparent background. Screen x is
    ''' PntCentr.X+x*mas_Global and screen y is PntCentr.Y-y*mas_Global because y points up; the top
    ''' edge comes from y1 minus the height, so y1 is treated as the lower edge. With
    ''' mas_Global=100, PntCentr=(400,300) and a rectangle from (0,0) to (2,1) the pixel rectangle
    ''' is (400,200,200,100).
    ''' </summary>
    Private Sub _DrawStrihovkaRect(x1 As Double, x2 As Double, y1 As Double, y2 As Double, hs As Drawing2D.HatchStyle, gr As Graphics)
        Try
            Dim rWorldHight = (Math.Abs(y1 - y2)) * mas_Global 'Высота прямоугольника
            Dim rWorldLen = (Math.Abs(x1 - x2)) * mas_Global 'Длина прямоугольника
            Dim hBrush As Drawing2D.HatchBrush = New Drawing2D.HatchBrush(hs, psm_function_system.Fore_BW_Color, Color.FromArgb(0, Color.White)) 'задаем кисть
            Dim r As Rectangle = New Rectangle(CInt(PntCentr.X + (x1) * mas_Global), CInt(PntCentr.Y - (y1) * mas_Global - rWorldHight), CInt(rWorldLen), CInt(rWorldHight))
            gr.FillRectangle(hBrush, r)
            hBrush.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    '------------------------------Функции общие-----------------------------

    'Рисование цетра осей
    Private Sub Picture_DrawDAxe(gr As Graphics, x As Double, y As Double, r As Double)
        ' Each arm reaches r/5 beyond the radius, so r=1 draws a cross 2.4 long in each direction.
        Dim drr = r / 5
        Me._DrawLine(x - r - drr, y, x + r + drr, y, 0, gr, Nothing, False, False, Nothing)
        Me._DrawLine(x, y - r - drr, x, y + r + drr, 0, gr, Nothing, False, False, Nothing)
    End Sub


    'Подгонка всего чертежа по ширине трисовки Бипмарт
    Private Sub Picture_Draw_Fit_All(Optional SecRemote As Boolean = False)
        ' Range candidates are checked in order, and each later one overrides the earlier, so
        ' priority runs upward from the whole plan through active shape, active section and active
        ' route to SecL and then SecR. If nothing applies, the view is left unchanged.
        Try
            Dim range As psm_knl.psm_Kernel.piket = Nothing
            If psm_Vars.DrawAllTrg Then range = psm_User.functions.psm_Get_Range_All_Plan() 'Весь чертеж - Весь
            '--------------------------------------------------------------
            If psm_Vars.ActiveShapIndex > -1 Then
                range = psm_Vars.Libs_Shaps(psm_Vars.ActiveShapIndex).Range
            End If
            If psm_Vars.ActiveSecIndex > -1 Then
                If SecRemote Then
                    range = psm_Vars.psm_lib_remote.Secs(psm_Vars.ActiveSecIndex).Range
                Else
                    range = psm_Vars.psm_lib.Secs(psm_Vars.ActiveSecIndex).Range
                End If
            End If
            If psm_Vars.ActiveTrassaIndex > -1 Then
                ' The route range spans from x=-1 to 0.5 past the last base point. Vertically it
                ' runs from 2 below the scaled _UGor level to 0.5 above the larger of the
                ' profile's highest point and the background top, both multiplied by the vertical
                ' scale ms.y.
                Dim Yd As Double = psm_Vars.ActiveTrassa.ms.y
                Dim Yh As Double = psm_User.functions.Max_HPiket_Profil_ByTrassa(psm_Vars.ActiveTrassa)
                Yh = Math.Max(psm_Vars.ActiveTrassa.RangeBlackGround.H2.H, Yh)
                range = psm_User.functions.MakeLine(New psm_knl.psm_Kernel.piket(-1, psm_Vars.ActiveTrassa._UGor * Yd - 2, Nothing, Nothing, Nothing, Nothing, ""), New psm_knl.psm_Kernel.piket(psm_Vars.ActiveTrassa.Ords.Lastbase.x + 0.5, Yh * Yd + 0.5, Nothing, Nothing, Nothing, Nothing, ""))
            End If
            If SecL IsNot Nothing And Me.Tool_Sec.Visible Then
                range = SecL.Range
            End If
            If SecR IsNot Nothing And Me.Tool_Sec.Visible Then
                range = SecR.Range
            End If
            '''----------------------------------------------------------------
            If range IsNot Nothing Then Me.Picture_Sys_FitAll(range) 'рисуем всё
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------Новая функция пропорциональное рисование
    'Подгонка всего чертежа по ширине трисовки Бипмарт
    Private Sub Picture_Sys_FitAll(range As psm_knl.psm_Kernel.piket)
        ' The range holds one corner in x,y and the opposite corner in base, so the size is their
        ' difference.
        Dim rr As psm_knl.psm_Kernel.piket = New psm_knl.psm_Kernel.piket(range.base.x - range.x, range.base.y - range.y, Nothing, Nothing, Nothing, Nothing, "") 'Размер чертежа
        PntCentrImage = New psm_knl.psm_Kernel.piket(range.x + rr.x / 2, range.y + rr.y / 2, Nothing, Nothing, Nothing, Nothing, "") '--точка центра картинки  картинки в глоб координатах
        '-- Масштаб ------------------------------------ 
        Try
            ' The window is fitted along its tighter axis: WH=(800,600) and a size of (4,2) give
            ' min(200,300)=200. A zero size yields Infinity or NaN, and then the previous scale is
            ' kept.
            Dim mg As Double = Math.Min(WH.X / rr.x, WH.Y / rr.y)
            If Not Double.IsInfinity(mg) AndAlso Not Double.IsNaN(mg) Then Me.mas_Global = mg
        Catch
        End Try
        '-- Шрифт --------------------------------------
        Try
            Dim hgtxth As Single = gHtxt * CSng(mas_Global)
            ' Font refuses a size of zero, so a minimum is substituted.
            If hgtxth = 0 Then hgtxth = 0.01
            Dim oldFnt As Font = Me.gkfnt
            Dim oldFntMini As Font = Me.gkfnt_mini
            Me.gkfnt = New Font(psm_Vars.DEFAULT_FONT_NAME, hgtxth, FontStyle.Regular, GraphicsUnit.Pixel)
            Me.gkfnt_mini = New Font(psm_Vars.DEFAULT_FONT_NAME, hgtxth / 5, FontStyle.Regular, GraphicsUnit.Pixel) 'Маленький 
            ' Old fonts are disposed only after both new ones are assigned; if a constructor
            ' throws, the previous fonts stay in place.
            If oldFnt IsNot Nothing Then oldFnt.Dispose()
            If oldFntMini IsNot Nothing Then oldFntMini.Dispose()
        Catch ex As Exception
        End Try
        '-- Перенос центра картинки в центр окна --------------------------------------------------------
        Me.Picture_Sys_MoveCentrWindow(-PntCentrImage.x, -PntCentrImage.y)
    End Sub

    'Стереть чертеж
    Private Sub Picture_Sys_Draw_Clear()
        Try
            ' The window size is refreshed first so the bitmap matches the current WH, and
            ' clearing stops if no bitmap can be obtained.
            Me.Picture_Sys_SetSizeWindowOut()
            If Not psm_function_system.CreateOrGetBitmap(BiClrProfil, New Point(WH.X, WH.Y)) Then Exit Sub
            Dim gr As Graphics = Drawing.Graphics.FromImage(BiClrProfil)
            Me.Picture_Service_Draw_Clear(gr)
            Me.pBox.Image = BiClrProfil
            gr.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    'Стереть PLAN
    Private Sub Picture_Sys_Draw_ClearP()
        ' Same steps as the profile clear, for the plan bitmap sized WHP and shown in bPlan,
        ' except that exceptions are not caught here.
        Me.Picture_Sys_SetSizeWindowOut()
        If Not psm_function_system.CreateOrGetBitmap(BiClrPlan, New Point(WHP.X, WHP.Y)) Then Exit Sub
        Dim gr As Graphics = Drawing.Graphics.FromImage(BiClrPlan)
        Me.Picture_Service_Draw_ClearP(gr)
        Me.bPlan.Image = BiClrPlan
        gr.Dispose()
    End Sub


    '-----------------SEC LOCAL - подгонка размеров---------------
    'Подгонка всей секции
    Private Sub Picture_Sys_SECLOCAL_FitAll_(range As psm_knl.psm_Kernel.piket)
        ' Fits the section view in the same way as the main fit, but it writes mSec and
        ' PntCentrImageSec instead. A zero width or height falls back to a fixed scale of 5, and
        ' any exception, including one from recentring, forces the scale to 1.
        Try
            Dim s As psm_knl.psm_Kernel.piket = New psm_knl.psm_Kernel.piket(range.base.x - range.x, range.base.y - range.y, Nothing, Nothing, Nothing, Nothing, "")
            PntCentrImageSec = New psm_knl.psm_Kernel.piket(range.x + s.x / 2, range.y + s.y / 2, Nothing, Nothing, Nothing, Nothing, "")
            If s.x = 0 Or s.y = 0 Then
                mSec = 5
            Else
                mSec = Math.Min(WHSEC.X / s.x, WHSEC.Y / s.y)
            End If
            Me.Picture_Sys_SECLOCAL_MoveCentrWindow(-PntCentrImageSec.x, -PntCentrImageSec.y)
        Catch ex As Exception
            mSec = 1
        End Try
    End Sub

End Class
