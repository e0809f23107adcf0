Imports obmevel.psm_knl.psm_acad_Global
Imports System.Drawing.Drawing2D

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary> Повторный показ диалога форматок при выводе профиля </summary>
    Public Shared prof_ShowFormatky As Boolean = True
    ''' <summary> Вывод профиля отменён в диалоге форматок </summary>
    Public Shared prof_CancelProfil_OUT As Boolean = False
    ''' <summary> Вывод профиля в файл, а не в текущий чертёж </summary>
    Public Shared prof_Profil_OUT_toFile As Boolean = False

    ''' <summary> Группы сетей для группового вывода, заполняет FrmGrProfil </summary>
    Public OutTrasses As New List(Of Trasses)

    ''' <summary> Выбранные в дереве основной штамп и элемент поверхности </summary>
    Dim ActiveSHT As Object
    Dim ActiveExPov As ObjPoverh
    Dim TikCalc As Integer
    Dim CurrentRedsH As List(Of piket)

#Region "Инициализация"
    ''' <summary>
    ''' Sets the starting view state. k = 1.2 is the zoom step used by Picture_Sys_Scale.
    ''' mas_Global, mp and mSec are the pixel-per-unit scales of the profile, the plan and the
    ''' section. ModeMove -2 is none of the drag modes (-1, 0, 1, 4) that
    ''' Picture_Project_SetColodecChange reacts to.
    ''' </summary>
    Private Sub init_vars()
        k = 1.2
        mas_Global = 10
        mp = 1
        mSec = 100
        gHtxt = 0.25
        ModeMove = -2
        CanFndTruba = True
        RectRef = New List(Of RT)
        ActTrgAngeles = New List(Of String)
        SelectUserPrObjs = New Collection
        Color_Marker = New Pen(Color.Red, 1)
        ' The three fonts are sized from the scale at this moment. 0.25 × 10 gives 2.5 px, the
        ' mini font gets a fifth of that (0.5 px) and the MIP font twice that (5 px).
        gkfnt = New Font(psm_Vars.DEFAULT_FONT_NAME, CSng(gHtxt * mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
        gkfnt_mini = New Font(psm_Vars.DEFAULT_FONT_NAME, CSng(gHtxt * mas_Global / 5), FontStyle.Regular, GraphicsUnit.Pixel)
        gkfnt_MIP = New Font(psm_Vars.DEFAULT_FONT_NAME, CSng(2 * gHtxt * mas_Global), FontStyle.Regular, GraphicsUnit.Pixel)
    End Sub
#End Region

#Region "Окна вывода: размеры, центр, масштаб"
    ''' <summary> Размеры областей вывода профиля (WH), плана (WHP) и сечения (WHSEC) </summary>
    Private Sub Picture_Sys_SetSizeWindowOut()
        ' Each size is clamped to at least 1 pixel. A collapsed or minimized box then never yields
        ' a zero-sized bitmap or a zero width in the fit and centring formulas.
        WH = New Point(Math.Max(pBox.ClientSize.Width, 1), Math.Max(pBox.ClientSize.Height, 1))
        WHP = New Point(Math.Max(bPlan.ClientSize.Width, 1), Math.Max(bPlan.ClientSize.Height, 1))
        WHSEC = New Point(Math.Max(SecpBox.ClientSize.Width, 1), Math.Max(SecpBox.ClientSize.Height, 1))
    End Sub

    ''' <summary> Точка (-x, -y) чертежа встаёт в центр окна профиля </summary>
    Private Sub Picture_Sys_MoveCentrWindow(ByVal x As Double, ByVal y As Double)
        ' PntCentr is the screen position of the world origin, as Picture_Sys_Scale also derives
        ' it. For example, WH = (800, 600), mas_Global = 10 and (x, y) = (5, 2) give PntCentr =
        ' (450, 280). World point (-5, -2) then lands at (450 - 50, 280 + 20) = (400, 300), the
        ' window centre. The y term is subtracted because screen y grows downward.
        PntCentr = New Point(CInt(WH.X / 2 + x * mas_Global), CInt(WH.Y / 2 - y * mas_Global))
        ' PntOldCentr is the base that a middle-button drag adds the mouse offset to, so it must
        ' follow every recentring.
        PntOldCentr = PntCentr
    End Sub

    ''' <summary> Точка (-x, -y) сечения встаёт в центр окна сечения </summary>
    Private Sub Picture_Sys_SECLOCAL_MoveCentrWindow(ByVal x As Double, ByVal y As Double)
        ' Same centring as the profile but with the section scale mSec. It matches the direct
        ' section mapping in _WorldToPoint.
        PntCentrSec = New Point(CInt(WHSEC.X / 2 + x * mSec), CInt(WHSEC.Y / 2 - y * mSec))
    End Sub

    ''' <summary>
    ''' Масштаб колесом мыши: ScaleDelta меньше нуля увеличивает в k раз, иначе уменьшает
    ''' (Picture_Sys_CorrectError_m возвращает шаг назад). Точка под курсором остаётся на месте.
    ''' </summary>
    Private Sub Picture_Sys_Scale()
        ' The wheel acts on whichever window the cursor is over.
        FocusedPLan = MouseInPlanBox()
        ' A negative ScaleDelta gives kk = 1.2, which enlarges. Otherwise kk = 1/1.2, which
        ' shrinks.
        Dim kk As Double = IIf(ScaleDelta < 0, k, 1 / k)
        If FocusedPLan Then
            Dim pm As Point = bPlan.PointToClient(Cursor.Position)
            ' The world point under the cursor is read before the scale changes, so it can be
            ' pinned to the same pixel afterwards.
            Dim real As piket = Picture_Sys_PointToPiketP(pm)
            mp = mp * kk
            ' The new origin is chosen so that pm = origin + real × mp still holds. For example,
            ' cursor x = 400, real.x = 20 and mp going from 1 to 1.2 gives PntCentrP.X = 400 - 24
            ' = 376.
            PntCentrP = New Point(CInt(pm.X - real.x * mp), CInt(pm.Y + real.y * mp))
            PntOldCentrP = PntCentrP
        Else
            Dim pm As Point = pBox.PointToClient(Cursor.Position)
            Dim real As piket = Picture_Sys_PointToPiket(pm, False)
            mas_Global = mas_Global * kk
            PntCentr = New Point(CInt(pm.X - real.x * mas_Global), CInt(pm.Y + real.y * mas_Global))
            PntOldCentr = PntCentr
        End If
    End Sub

    ''' <summary> Graphics на буфере профиля: по нему ядро измеряет надписи </summary>
    Public Function GetGraphicsObjFromImage() As Graphics
        ' The profile bitmap is created on first request at the current window size. The function
        ' returns Nothing when creation fails. The caller owns and must dispose the returned
        ' Graphics.
        If BitmProfil Is Nothing Then
            Picture_Sys_SetSizeWindowOut()
            If Not psm_function_system.CreateOrGetBitmap(BitmProfil, New Point(WH.X, WH.Y)) Then Return Nothing
        End If
        Return Graphics.FromImage(BitmProfil)
    End Function
#End Region

#Region "Отрисовка"
    ''' <summary>
    ''' Clears exactly the WH area, which is the size the profile bitmap is requested with. The
    ''' brush is created per call and disposed here.
    ''' </summary>
    Private Sub Picture_Service_Draw_Clear(ByVal gr As Graphics)
        Dim br As Brush = psm_function_system.GET_BRUSH_FONE()
        gr.FillRectangle(br, 0, 0, WH.X, WH.Y)
        br.Dispose()
    End Sub

    ''' <summary>
    ''' Same clearing for the plan bitmap, using the plan size WHP.
    ''' </summary>
    Private Sub Picture_Service_Draw_ClearP(ByVal gr As Graphics)
        Dim br As Brush = psm_function_system.GET_BRUSH_FONE()
        gr.FillRectangle(br, 0, 0, WHP.X, WHP.Y)
        br.Dispose()
    End Sub

    ''' <summary>
    ''' Перерисовка профиля: шапка, сечение или профиль активной сети, что выбрано в дереве.
    ''' Для чужой (remote) сети не рисуются маркеры редактирования.
    ''' </summary>
    Private Sub Picture_Sys_Draw_Any(ByVal remote As Boolean)
        ' Sizes are re-read on every redraw, so a resized window is picked up before the bitmap is
        ' requested. When the bitmap cannot be had, nothing is drawn and the picture box keeps its
        ' old image.
        Try
            Picture_Sys_SetSizeWindowOut()
            If Not psm_function_system.CreateOrGetBitmap(BitmProfil, New Point(WH.X, WH.Y)) Then Exit Sub
            Dim gr As Graphics = Graphics.FromImage(BitmProfil)
            Picture_Service_Draw_Clear(gr)
            ' Errors while drawing are logged to the message list, and the partly drawn bitmap is
            ' still shown. The outer Try silently drops anything else, including failures in
            ' setup.
            Try
                ' Only one view is drawn. A header wins over a section, which wins over a route,
                ' and an index of -1 means nothing of that kind is active.
                If psm_Vars.ActiveShapIndex > -1 Then
                    Picture_Draw_Shapka(gr)
                ElseIf psm_Vars.ActiveSecIndex > -1 AndAlso psm_Vars.uActiveSec IsNot Nothing Then
                    Picture_Draw_Sec_Trubs(gr, psm_Vars.uActiveSec, False)
                ElseIf psm_Vars.ActiveTrassaIndex > -1 AndAlso psm_Vars.ActiveTrassa IsNot Nothing Then
                    ' realPnt is refreshed from the last mouse position so that the marker and the
                    ' ruler drawn below follow the current cursor.
                    realPnt = Picture_Sys_PointToPiket(PntMouse, False)
                    If Santimetrovka Then Picture_Sys_Draw_Santimetrovka(gr)
                    ' The order of these calls is the paint order. Later layers (axes, angle
                    ' marker, ruler, cursor marker) are drawn over the route, pipes and table.
                    Picture_Project_DrawTrassa(gr)
                    Picture_Project_DrawZalCol(gr)
                    Picture_Project_DrawTrubDY(gr)
                    If Not remote Then Picture_Project_DrawDY(gr)
                    Picture_Project_Draw_PIKETY(gr)
                    Picture_Project_DrawTable(gr)
                    Picture_Project_draw_Angel_and_ref(gr)
                    Picture_Service_Draw_Profil_Axe(gr)
                    Picture_draw_ugMarker(gr)
                    Picture_draw_user_lineyka(gr)
                    ' The cursor marker is skipped over the 60 px level strip on the left, the
                    ' same strip pBox_MouseDown uses for moving the reference level.
                    If PntMouse.X > 60 Then Picture_Service_DrawMarker(gr)
                End If
            Catch ex As Exception
                Lst_Comms_Add("Ошибка отрисовки: " & ex.Message)
            End Try
            gr.Dispose()
            pBox.Image = BitmProfil
            pBox.Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Перерисовка плана активной сети: треугольники поверхности, отметки, ось сети и
    ''' выбранная отметка. При первом показе план вписывается в окно по оси сети.
    ''' </summary>
    Private Sub Picture_sys_draw_plan()
        Try
            Picture_Sys_SetSizeWindowOut()
            If Not psm_function_system.CreateOrGetBitmap(BitmPlan, New Point(WHP.X, WHP.Y)) Then Exit Sub
            Dim gr As Graphics = Graphics.FromImage(BitmPlan)
            Picture_Service_Draw_ClearP(gr)
            Dim trs As Trassa = psm_Vars.ActiveTrassa
            If psm_Vars.ActiveTrassaIndex > -1 AndAlso trs IsNot Nothing AndAlso trs.AXE IsNot Nothing Then
                ' The plan is fitted only when no pan is in progress and PntCentrP is still
                ' Point.Empty (0, 0). After any zoom or pan the user's view is kept.
                If Not StartPlanMove And PntCentrP.IsEmpty Then
                    ' pmin and pmax start at the opposite extremes, so the first axis point sets
                    ' both corners of the bounding box.
                    Dim pmin As New piket(Double.MaxValue, Double.MaxValue, Nothing, Nothing, Nothing, Nothing, "")
                    Dim pmax As New piket(Double.MinValue, Double.MinValue, Nothing, Nothing, Nothing, Nothing, "")
                    Dim p As piket = trs.AXE
                    ' Walks the axis chain through base until Nothing, widening the box at each
                    ' point.
                    While p IsNot Nothing
                        pmin.x = Math.Min(pmin.x, p.x) : pmin.y = Math.Min(pmin.y, p.y)
                        pmax.x = Math.Max(pmax.x, p.x) : pmax.y = Math.Max(pmax.y, p.y)
                        p = p.base
                    End While
                    ' A margin of 10 world units is added to each span, and Math.Max(…, 1) avoids
                    ' division by zero for a one-point axis. For example, an axis spanning 200 ×
                    ' 50 in an 800 × 600 window gives mp = min(800/210, 600/60) ≈ 3.81, so the
                    ' wider direction decides.
                    mp = Math.Min(WHP.X / Math.Max(pmax.x - pmin.x + 10, 1), WHP.Y / Math.Max(pmax.y - pmin.y + 10, 1))
                    ' Puts the middle of the bounding box at the window centre, with y subtracted
                    ' in world terms because screen y grows downward.
                    PntCentrP = New Point(CInt(WHP.X / 2 - (pmin.x + pmax.x) / 2 * mp), CInt(WHP.Y / 2 + (pmin.y + pmax.y) / 2 * mp))
                    PntOldCentrP = PntCentrP
                End If
                ' Surface triangles are drawn closed, in colour 8, in plan coordinates.
                If mnuVisTrg.Checked AndAlso psm_Vars.Treangles IsNot Nothing Then
                    For i As Integer = 0 To psm_Vars.Treangles.Count - 1
                        _DrawPolyLine(psm_Vars.Treangles.Item(i), 8, gr, True, True)
                    Next
                End If
                If ExPik.Checked AndAlso psm_Vars.mggtPiketsAll IsNot Nothing Then
                    For i As Integer = 0 To psm_Vars.mggtPiketsAll.Count - 1
                        Dim pk As piket = psm_Vars.mggtPiketsAll.Item(i)
                        ' Only points that carry an H1 level are indicated. A selected point uses
                        ' style 1, others style 3.
                        If pk.H1 IsNot Nothing Then Picture_Geo_Piket_IndicateForTreang(0, pk, gr, IIf(pk.selected, 1, 3), True)
                    Next
                End If
                If planShowPrAxe.Checked Then _DrawPolyLine(trs.AXE, trs.color, gr, False, True, False, 2)
                ' The picked point gets a circle of radius 0.6 world units, filled at alpha 100.
                ' This radius matches the 0.6 tolerance used when picking triangle vertices in
                ' bPlan_MouseDown.
                If SelPik IsNot Nothing Then _DrawEllipce(SelPik, 0.6, 0.6, 0, gr, 1, 100, True)
            End If
            gr.Dispose()
            bPlan.Image = BitmPlan
            bPlan.Invalidate()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Примитивы в мировых координатах"
    ''' <summary> Мировая точка на экране: профиль (PntCentr, mas_Global), план (forplan) или сечение (forsec) </summary>
    Private Function _WorldToPoint(ByVal x As Double, ByVal y As Double, ByVal forplan As Boolean, ByVal forsec As Boolean) As PointF
        ' Section points map directly from PntCentrSec and mSec, with y negated for the downward
        ' screen axis.
        If forsec Then Return New PointF(CSng(PntCentrSec.X + mSec * x), CSng(PntCentrSec.Y - mSec * y))
        ' For plan and profile, the coordinates are wrapped in a piket so the existing
        ' piket-to-screen conversions can be reused.
        Dim p As New piket(x, y, Nothing, Nothing, Nothing, Nothing, "")
        If forplan Then Return Picture_Sys_PiketToPointP(p)
        Return Picture_Sys_PiketToPoint(p, False)
    End Function

    ''' <summary> Точки цепочки пикетов (p, p.base, p.base.base ...) на экране </summary>
    Private Function _WorldToPoints(ByVal pts As piket, ByVal forplan As Boolean, ByVal forsec As Boolean) As PointF()
        ' The input is a linked chain through base, which must end in Nothing. A Nothing head
        ' gives an empty array, which the drawing methods below reject by length.
        Dim res As New List(Of PointF)
        Dim p As piket = pts
        While p IsNot Nothing
            res.Add(_WorldToPoint(p.x, p.y, forplan, forsec))
            p = p.base
        End While
        Return res.ToArray
    End Function

    ''' <summary>
    ''' Draws one world-space segment. The target is chosen in order: the path if given, else the
    ''' caller's pen, else a 1 px pen in colour clr. Only the pen made here is disposed. Any
    ''' exception is swallowed, so a failed line simply does not appear.
    ''' </summary>
    Public Sub _DrawLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double,
                         ByVal clr As Integer, ByVal gr As Graphics, Optional ByVal pen As Pen = Nothing,
                         Optional ByVal forplan As Boolean = False, Optional ByVal forsec As Boolean = False,
                         Optional ByVal aPath As GraphicsPath = Nothing)
        Try
            Dim p1 As PointF = _WorldToPoint(x1, y1, forplan, forsec)
            Dim p2 As PointF = _WorldToPoint(x2, y2, forplan, forsec)
            ' With a path, the segment is only appended and nothing is drawn. The caller draws or
            ' fills the collected path later.
            If aPath IsNot Nothing Then aPath.AddLine(p1, p2) : Exit Sub
            If pen IsNot Nothing Then
                gr.DrawLine(pen, p1, p2)
            Else
                Using pn As New Pen(psm_function_system.acad_convert_color(clr), 1)
                    gr.DrawLine(pn, p1, p2)
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub _DrawPolyLine(ByVal points As piket, ByVal clr As Integer, ByVal gr As Graphics,
                             Optional ByVal closed As Boolean = False, Optional ByVal forplan As Boolean = False,
                             Optional ByVal forsec As Boolean = False, Optional ByVal width As Single = 1)
        Try
            Dim pts() As PointF = _WorldToPoints(points, forplan, forsec)
            ' DrawLines and DrawPolygon need at least two points, so a single point or an empty
            ' chain draws nothing.
            If pts.Length < 2 Then Exit Sub
            Using pn As New Pen(psm_function_system.acad_convert_color(clr), width)
                If closed Then
                    gr.DrawPolygon(pn, pts)
                Else
                    gr.DrawLines(pn, pts)
                End If
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Sub _DrawStrihovkaPolygon(ByVal points As piket, ByVal hs As HatchStyle, ByVal gr As Graphics,
                                     ByVal clr As Integer, ByVal forplan As Boolean, ByVal forsec As Boolean)
        Try
            Dim pts() As PointF = _WorldToPoints(points, forplan, forsec)
            ' A fill needs at least three vertices, otherwise nothing is drawn.
            If pts.Length < 3 Then Exit Sub
            ' The transparent background keeps what is already drawn visible between the hatch lines.
            Using hBrush As New HatchBrush(hs, psm_function_system.acad_convert_color(clr), Color.FromArgb(0, Color.White))
                gr.FillPolygon(hBrush, pts)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Sub _Draw_fill_region(ByVal points As piket, ByVal gr As Graphics, ByVal forplan As Boolean,
                                 ByVal clr As Color, ByVal alpha As Integer)
        Try
            ' This fill is never used for the section view: forsec is always False here.
            Dim pts() As PointF = _WorldToPoints(points, forplan, False)
            If pts.Length < 3 Then Exit Sub
            Using br As New SolidBrush(Color.FromArgb(alpha, clr))
                gr.FillPolygon(br, pts)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary> Прямоугольник: corner - середина нижней стороны, size - ширина и высота </summary>
    Private Function _WorldRect(ByVal corner As piket, ByVal size As piket, ByVal forplan As Boolean, ByVal forsec As Boolean) As RectangleF
        ' corner is the middle of the bottom side. For example, corner (10, 0) and size (4, 2)
        ' span world x 8…12 and y 0…2.
        Dim p1 As PointF = _WorldToPoint(corner.x - size.x / 2, corner.y, forplan, forsec)
        Dim p2 As PointF = _WorldToPoint(corner.x + size.x / 2, corner.y + size.y, forplan, forsec)
        ' The rectangle is rebuilt from min/max because the y flip makes the top screen edge come
        ' from the world top. A negative size would also invert the corners.
        Return RectangleF.FromLTRB(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y))
    End Function

    Public Sub _DrawRect(ByVal corner As piket, ByVal size As piket, ByVal clr As Integer, ByVal gr As Graphics,
                         ByVal pen As Pen, Optional ByVal forplan As Boolean = False, Optional ByVal forsec As Boolean = False)
        Try
            Dim r As RectangleF = _WorldRect(corner, size, forplan, forsec)
            If pen IsNot Nothing Then
                gr.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height)
            Else
                Using pn As New Pen(psm_function_system.acad_convert_color(clr), 1)
                    gr.DrawRectangle(pn, r.X, r.Y, r.Width, r.Height)
                End Using
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary> Заливка прямоугольника; alpha 0 - без прозрачности </summary>
    Public Sub _DrawFillRect(ByVal corner As piket, ByVal size As piket, ByVal clr As Integer, ByVal gr As Graphics,
                             ByVal alpha As Integer, ByVal forplan As Boolean, ByVal forsec As Boolean)
        Try
            ' An alpha of 0 or less is treated as fully opaque (255).
            If alpha <= 0 Then alpha = 255
            Using br As New SolidBrush(Color.FromArgb(alpha, psm_function_system.acad_convert_color(clr)))
                gr.FillRectangle(br, _WorldRect(corner, size, forplan, forsec))
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Эллипс с центром centre и полуосями rx, ry, контур толщиной width (0 - тонкий); при alpha
    ''' больше нуля он ещё и заливается цветом с этой прозрачностью; angle - поворот (радианы).
    ''' </summary>
    Public Sub _DrawEllipce(ByVal centre As piket, ByVal rx As Double, ByVal ry As Double, ByVal width As Single,
                            ByVal gr As Graphics, ByVal clr As Integer, ByVal alpha As Integer,
                            Optional ByVal forplan As Boolean = False, Optional ByVal angle As Double = 0,
                            Optional ByVal forsec As Boolean = False)
        Try
            Dim c As PointF = _WorldToPoint(centre.x, centre.y, forplan, forsec)
            ' Picks the same scale as _WorldToPoint for the chosen view, so rx and ry are in world
            ' units.
            Dim m As Double = IIf(forsec, mSec, IIf(forplan, mp, mas_Global))
            ' The rectangle is centred on (0, 0) because the translate below moves the origin to
            ' the ellipse centre. The rotation then turns it about its centre.
            Dim r As New RectangleF(CSng(-rx * m), CSng(-ry * m), CSng(2 * rx * m), CSng(2 * ry * m))
            Dim c_clr As Color = psm_function_system.acad_convert_color(clr)
            ' The graphics state is saved so that the translate and rotate do not stay on the
            ' shared Graphics for later drawing.
            Dim st As GraphicsState = gr.Save()
            gr.TranslateTransform(c.X, c.Y)
            ' The angle is converted from radians to degrees and negated. A counter-clockwise
            ' world angle appears clockwise-reversed on a y-down screen.
            gr.RotateTransform(CSng(-angle * 180 / Math.PI))
            If alpha > 0 Then
                Using br As New SolidBrush(Color.FromArgb(alpha, c_clr))
                    gr.FillEllipse(br, r)
                End Using
            End If
            ' A width of 0 or less draws a 1 px outline. The outline is drawn after the fill so it
            ' stays visible.
            Using pn As New Pen(c_clr, IIf(width > 0, width, 1))
                gr.DrawEllipse(pn, r)
            End Using
            gr.Restore(st)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Выбор узла дерева"
    ''' <summary>
    ''' Узел дерева становится активным объектом панели: сеть (своя или чужая), сечение проекта
    ''' или шаблон, шапка таблицы, элемент поверхности, участок имеющейся сети; узлы настроек
    ''' показывают в свойствах свои настройки, остальные корневые узлы - описание группы.
    ''' </summary>
    Private Sub SelectNode(ByVal node As TreeNode, ByVal sender As Object)
        ' The root node decides which kind of object the node is, so the parents are walked up to
        ' the top.
        If node Is Nothing Then Exit Sub
        Dim root As TreeNode = node
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        If node.Name = "Данные основного штампа" Then
            ' Main-stamp nodes map to oSHT by their position among their siblings.
            ActiveSHT = psm_Vars.oSHT.Item(node.Index)
            PropObj.SelectedObject = ActiveSHT
            Exit Sub
        End If
        ' The settings nodes (FrmMain.PropertyEditsAndAutoLoad.vb): "Общие" shows the program
        ' settings, a local node the local settings set of its name.
        If node.Name = psm_constants.TREE_KEY_SETTING Then
            PropObj.SelectedObject = psm_Vars.psmSettings
            Exit Sub
        End If
        If CStr(node.Tag) = psm_constants.NAME_GROUPE_SETT_LOCAL Then
            ' A local settings node is matched by name as TREE_KEY_SETTING followed by NameSett.
            ' With no match, List.Find gives Nothing and the property grid is cleared.
            PropObj.SelectedObject = psm_Vars.psmSettingsLocal.Find(Function(s) psm_constants.TREE_KEY_SETTING & s.NameSett = node.Name)
            Exit Sub
        End If
        ' Any other root node only shows the group description. It returns before UpdateEnabled,
        ' like the branches above.
        If node.Parent Is Nothing Then
            Update_ItemProp_ItemTree()
            Exit Sub
        End If
        Select Case root.Name
            Case "PR_TRS"
                ' Each kind that becomes active first calls ResetActiveAllIndex and then sets its
                ' own index. Picture_Sys_Draw_Any chooses the view by these indices.
                ResetActiveAllIndex(True)
                psm_Vars.Fl_Remote_Trassa = False
                Refresh_profil_FOR_NODE_SELECT(sender, True, psm_Vars.PrTrasses, False)
            Case "SV_TRS"
                ' Nodes of other networks that carry no Tag are ignored, and nothing is reset.
                If node.Tag Is Nothing Then Exit Sub
                ResetActiveAllIndex(True)
                psm_Vars.Fl_Remote_Trassa = True
                Refresh_profil_FOR_NODE_SELECT(sender, False, psm_Vars.SvTrasses, True)
            Case "SEC_KEY", "SEC_KEY_REMOTE"
                ResetActiveAllIndex(True)
                Dim isRemote As Boolean = (root.Name = "SEC_KEY_REMOTE")
                ' IIf returns Object, so Secs is reached late-bound on whichever library was
                ' chosen.
                Dim [lib] As Object = IIf(isRemote, psm_Vars.psm_lib_remote, psm_Vars.psm_lib)
                ' Section node keys are their positions in Secs (COMM_RELOAD_SEC_TREE).
                psm_Vars.ActiveSecIndex = CInt(node.Name)
                psm_Vars.uActiveSec = [lib].Secs(psm_Vars.ActiveSecIndex)
                PropObj.SelectedObject = psm_Vars.uActiveSec
                ' While a section is being chosen for the pipes or the route, OK takes this one.
                SecOK.Enabled = psm_Vars.callSelectSecForTruba
                tabImage.Text = "Сечение: " & psm_Vars.uActiveSec.Name & "  "
                Picture_Draw_Fit_All(isRemote)
            Case "SHAPKY_KEY"
                ResetActiveAllIndex(True)
                psm_Vars.ActiveShapIndex = node.Index
                PropObj.SelectedObject = psm_Vars.Libs_Shaps(node.Index)
                tabImage.Text = "Шапка: " & node.Text & "  "
                Picture_Draw_Fit_All(False)
            Case "POV"
                ' Every matching surface item is assigned in turn, so with duplicate IDs the last
                ' one stays selected.
                For i As Integer = 0 To psm_Vars.Poverhs.Count - 1
                    If psm_Vars.Poverhs(i).AXE.ID = CStr(node.Tag) Then
                        ActiveExPov = psm_Vars.Poverhs(i)
                        PropObj.SelectedObject = ActiveExPov
                    End If
                Next
            Case "EX_COMMS"
                For i As Integer = 0 To psm_Vars.ExComms.Count - 1
                    If psm_Vars.ExComms(i).AXE.ID = CStr(node.Tag) Then
                        psm_Vars.ActiveExComm = psm_Vars.ExComms(i)
                        PropObj.SelectedObject = psm_Vars.ActiveExComm
                    End If
                Next
        End Select
        ' Reached only for nodes under the roots handled in the Select Case. The settings, stamp
        ' and group branches return earlier.
        UpdateEnabled()
    End Sub
#End Region

#Region "Мышь: профиль"
    ''' <summary>
    ''' Левая кнопка: полоса оси слева - перенос условного горизонта, выноска перехода, выбор
    ''' участков (FL_USER_SELECT) или захват трубы/колодца для изменения отметок. Правая кнопка:
    ''' контекстное меню диаметров, плит сечения, элементов колодца или участка (psm_sel_sec, для
    ''' участка под курсором или выбранных в FL_USER_SELECT). Средняя - сдвиг чертежа.
    ''' </summary>
    Private Sub pBox_MouseDown(sender As Object, e As MouseEventArgs) Handles pBox.MouseDown
        ' The press position and its world point are kept for all buttons. Dragging measures from
        ' PntGetMouse, and the menus and hit tests use realPnt.
        PntMouse = e.Location
        PntGetMouse = e.Location
        FocusedPLan = False
        realGetMouse = Picture_Sys_PointToPiket(PntMouse, False)
        realPnt = realGetMouse
        ' A middle press starts panning. MouseMove adds the mouse offset to PntOldCentr.
        If e.Button = MouseButtons.Middle Then
            okMid = True
            flStartMove = True
            PntOldCentr = PntCentr
            Exit Sub
        End If
        If e.Button = MouseButtons.Right Then
            ' The menu is cleared first, so a right click that hits nothing shows no menu.
            pBox.ContextMenuStrip = Nothing
            If psm_Vars.ActiveSecIndex > -1 Then
                ' In the section view a pipe hit takes priority over a plate hit.
                If Find_Sec_Truba(PntMouse) Then
                    InitMenuDiams()
                ElseIf Find_Plita() Then
                    InitMenuPlits()
                End If
            ElseIf psm_Vars.ActiveTrassaIndex > -1 Then
                ' A non-zero Flag_find_colodec means a well element was hit, and its menu replaces
                ' the range menu.
                Flag_find_colodec = Find_Colodec(realPnt)
                If Flag_find_colodec <> 0 Then InitMenuElementsColodec(psm_Vars.ActiveTrassa.TypeComm)
                ' OrElse skips the pipe-interval analysis while user selection mode is on, because
                ' the range menu is then offered anyway.
                If Flag_find_colodec = 0 AndAlso (FL_USER_SELECT OrElse Project_Analize_IntervalTrubs(e.X)) Then pBox.ContextMenuStrip = psm_sel_sec
            End If
            Exit Sub
        End If
        If e.Button <> MouseButtons.Left Then Exit Sub
        If psm_Vars.ActiveTrassaIndex = -1 Or psm_Vars.ActiveTrassa Is Nothing Then Exit Sub

        ' The level strip left of the profile moves the reference level (_UGor), committed on MouseUp.
        If PntMouse.X <= 60 Then
            FLMoveStUG = True
            FlSetUG = True
            DinamicUG = psm_Vars.ActiveTrassa._UGor
            Exit Sub
        End If

        ' With a well-insert button checked the click inserts a point at the chainage under the
        ' cursor marker (its red line when an offset is typed), as InsPntPlan does in the plan.
        If tbInPnt.Checked Or TbInPnt_withoutColod.Checked Then
            Dim ind As Integer = -1
            ' When txtZal is red, the fixed X_FIX column is used instead of the click x. The x of
            ' the converted point is taken as the length along the route for looking up the plan
            ' point.
            Dim Pplan As piket = psm_Vars.ActiveTrassa.Get_PlanPnt_by_Len(Picture_Sys_PointToPiket(IIf(txtZal.ForeColor = Color.Red, New Point(CInt(X_FIX), e.Y), e.Location), True).x)
            ' Each step stops the insert when it yields Nothing. The plan point found, then the
            ' point chosen for the route with its index ind, then the insertion.
            If Pplan IsNot Nothing Then Pplan = ObjAcCmd.COMM_SELECT_POINT_TRASSA(psm_Vars.ActiveTrassa, ind, Pplan)
            If Pplan IsNot Nothing Then INSERT_PLAN_PNT(psm_Vars.ActiveTrassa, ind, Pplan, True)
            Exit Sub
        End If

        ' A hit on a crossing label starts moving that label. VinDmove accumulates its offset from
        ' zero.
        If Find_text_Komm(PntMouse) <> "-1" Then
            GetVin = True
            VinDmove = New piket(0, 0, Nothing, Nothing, Nothing, Nothing, "")
            Exit Sub
        End If

        If FL_USER_SELECT Then
            Project_Selection_PutGet(e.X)
            Exit Sub
        End If

        Project_Analize_IntervalTrubs(e.X)
        If Picture_Project_ActiveObject() Then
            CanMovePrObj = True
            flStartMove = True
            If SelectPrObject IsNot Nothing Then
                ' The starting levels of both ends, plus the chamber level H2 when present, are
                ' kept so that the drag can be applied relative to them.
                ModeMove = Picture_Project_SetSelectModeTruba(SelectPrObject)
                Project_Get_LeftAxeY = SelectPrObject.AXE.H1.H
                Project_Get_RightAxeY = SelectPrObject.AXE.base.H1.H
                If SelectPrObject.AXE.H2 IsNot Nothing Then Project_Get_KamY = SelectPrObject.AXE.H2.H
            ElseIf Coltrb1 IsNot Nothing And Coltrb2 IsNot Nothing Then
                ' A chamber between two pipes: the end of the left one and the start of the right one move together.
                ModeMove = 4
                ' For a chamber between two pipes, the end (base) of the left pipe and the start
                ' of the right pipe are taken. Picture_Project_SetColodecChange marks the same two
                ' ends.
                Project_Get_LeftAxeY = Coltrb1.AXE.base.H1.H
                Project_Get_RightAxeY = Coltrb2.AXE.H1.H
            Else
                CanMovePrObj = False
            End If
        Else
            ' When no project object is under the cursor, the click is passed to the
            ' existing-network crossing search with fresh local variables.
            Dim exComm As Communic = Nothing, peres As Communic = Nothing
            Dim pos As Point3d = Nothing
            Dim pov As ObjPoverh = Nothing
            Picture_Peres_FindExComm_ForSelect(exComm, peres, pos, pov)
        End If
    End Sub

    Private Sub pBox_MouseMove(sender As Object, e As MouseEventArgs) Handles pBox.MouseMove
        PntMouse = e.Location
        ' Without an active route only panning works. Every other drag state is ignored.
        If psm_Vars.ActiveTrassa Is Nothing Or psm_Vars.ActiveTrassaIndex = -1 Then
            If flStartMove And okMid Then
                PntCentr = New Point(PntOldCentr.X + e.X - PntGetMouse.X, PntOldCentr.Y + e.Y - PntGetMouse.Y)
            End If
            Exit Sub
        End If
        realPnt = Picture_Sys_PointToPiket(PntMouse, False)
        If FLMoveStUG Then
            ' The level being dragged is the world y divided by the vertical scale ms.y, rounded.
            ' For example, y = 152 with ms.y = 10 gives 15.
            DinamicUG = CInt(Math.Round(realPnt.y / psm_Vars.ActiveTrassa.ms.y))
        ElseIf GetVin Then
            Picture_Vinoska_move(False)
        ElseIf flStartMove And okMid Then
            PntCentr = New Point(PntOldCentr.X + e.X - PntGetMouse.X, PntOldCentr.Y + e.Y - PntGetMouse.Y)
        ElseIf flStartMove And CanMovePrObj Then
            ' The wells at the moved ends are marked only after the dynamic change for this mouse
            ' step.
            Picture_Project_DynamicModify()
            Picture_Project_SetColodecChange()
        End If
    End Sub

    ''' <summary>
    ''' Колодцы у концов, которые сдвинуло перетаскивание (ModeMove 4 - колодец между Coltrb1 и
    ''' Coltrb2, -1/1/0 - начало, конец или весь SelectPrObject), подбираются заново при сохранении.
    ''' </summary>
    Private Sub Picture_Project_SetColodecChange()
        ' Without vertical movement no well is marked.
        If DY_move = 0 Then Exit Sub
        If ModeMove = 4 Then
            ' True marks the end of a pipe and False its start, matching the left-pipe end and
            ' right-pipe start taken in pBox_MouseDown.
            Coltrb1.SetColodecChange(True)
            Coltrb2.SetColodecChange(False)
        ElseIf SelectPrObject IsNot Nothing Then
            ' ModeMove 0 (the whole pipe) marks both ends. -1 marks only the start and 1 only the
            ' end.
            If ModeMove = -1 Or ModeMove = 0 Then SelectPrObject.SetColodecChange(False)
            If ModeMove = 1 Or ModeMove = 0 Then SelectPrObject.SetColodecChange(True)
        End If
    End Sub
#End Region

#Region "Мышь: план"
    ''' <summary> Средняя кнопка сдвигает план, левая выбирает отметку или переходит к сети по ссылке </summary>
    Private Sub bPlan_MouseDown(sender As Object, e As MouseEventArgs) Handles bPlan.MouseDown
        PntMouseP = e.Location
        FocusedPLan = True
        ' A middle press starts panning the plan from the current centre.
        If e.Button = MouseButtons.Middle Then
            StartPlanMove = True
            GetPlanPointStartMove = e.Location
            PntOldCentrP = PntCentrP
            Exit Sub
        End If
        If e.Button <> MouseButtons.Left Then Exit Sub
        realPntP = Picture_Sys_PointToPiketP(e.Location)
        If psm_Vars.mggtPiketsAll IsNot Nothing Then
            ' Find_Pik searches the clicked world point, and SelPik is read afterwards.
            Find_Pik(realPntP)
            ' A picked point with two actual levels is marked as a triangle vertex.
            If SelPik IsNot Nothing Then
                ' VertexTrg keeps the picked point only when it lies within 0.6 units of the
                ' click, which is also the radius drawn around it. Otherwise VertexTrg is cleared.
                VertexTrg = IIf(IsIndicateTrgVertex(realPntP, SelPik, 0.6), SelPik, Nothing)
                PropObj.SelectedObject = SelPik
            End If
        End If
        ' The reference to another route is looked up on every left click, and the result may be
        ' none.
        TrsRefID = GetRefTrassa(e.Location)
    End Sub

    Private Sub bPlan_MouseMove(sender As Object, e As MouseEventArgs) Handles bPlan.MouseMove
        PntMouseP = e.Location
        ' Panning continues only while the middle button is held. Any other move ends it, but
        ' since PntCentrP is no longer empty, the plan is not refitted.
        If StartPlanMove And e.Button = MouseButtons.Middle Then
            PntCentrP = New Point(PntOldCentrP.X + e.X - GetPlanPointStartMove.X, PntOldCentrP.Y + e.Y - GetPlanPointStartMove.Y)
        Else
            StartPlanMove = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Смещения подписей переходов активной сети в профиле (offData) из записей, загруженных
    ''' с чертежа (offSets); переход без записи сохраняет свои данные.
    ''' </summary>
    Private Sub Calc_peres_AtiveTrassa_offX()
        If psm_Vars.ActiveTrassa Is Nothing Then Exit Sub
        ' Every crossing of the active route is checked. offData is replaced only when a stored
        ' record exists for that crossing.
        For Each p As Communic In psm_Vars.ActiveTrassa.Pereses
            Dim ofs As profil_per_offset = psm_User.functions.GetOffSets_Per_InActTrs(p)
            If ofs IsNot Nothing Then p.offData = ofs
        Next
    End Sub

End Class
