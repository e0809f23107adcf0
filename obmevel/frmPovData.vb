' Shows a surface element's axis scaled into the cBox picture box and lets the user pick a
' covering for each side of it. The timer builds the screen line once through GetLine; then on
' every tick SetMid recomputes model-space side points from LastEditPov.AXE and DrawModelComm
' repaints the line with two coloured circles. Clicking a circle records the side in CurrStat and
' opens the psm_povs menu, filled from the global covering catalog. Choosing an item calls SetPov,
' which writes the name and the matching model point into LastEditPov.
Imports psm_atm.obmevel
Imports obmevel.psm_knl
Imports obmevel.psm_knl.psm_Util
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_Display

Partial Public Class FrmPovData
    Dim pnt As psm_point2d
    'какое покрытие выбирать слева или справа от оси (+1/-1)
    Dim CurrStat As Int64
    'Дополнительные переменные отрисовки
    Dim x1, y1, x2, y2 As Single
    ''' <summary>
    ''' Screen-space line from GetLine, holding (x1,y1) with base (x2,y2). It stays Nothing until
    ''' GetLine first returns a value.
    ''' </summary>
    Dim Ln As psm_Kernel.piket = Nothing
    ''' <summary>
    ''' Model-space points set by SetMid: the axis midpoint and two points 2 units to each side of
    ''' it, stored by SetPov.
    ''' </summary>
    Dim Ln_Mid, Ln_Left, Ln_Right As psm_Kernel.piket
    ''' <summary>
    ''' Angle in radians of the vector from AXE to AXE.base in model coordinates.
    ''' </summary>
    Dim LnAng As Double
    'Выбранное покрытие справа и слева
    Dim pLF As Point
    Dim pRT As Point
    'точность выбора покрытия
    Dim pRM As Integer = 10
    'картинка на которую ссыается объект изображение
    Dim BitMaket As Bitmap

    ''' <summary>
    ''' Example: AXE (0,0) with base (10,0) gives Ln_Mid (5,0) and LnAng 0, so Ln_Left is (5,-2) at
    ''' LnAng-90° and Ln_Right is (5,2) at LnAng+90°.
    ''' </summary>
    Private Sub SetMid()
        'Нахождение срединной линии

        Dim Left, Top, Width, Height As Double
        With psm_Global.psm_Vars.LastEditPov.AXE
            Left = Math.Min(.x, .base.x)
            Top = Math.Min(.y, .base.y)
            Width = Math.Abs(.x - .base.x)
            Height = Math.Abs(.y - .base.y)
            Ln_Mid = New psm_Kernel.piket(Left + Width / 2, Top + Height / 2, Nothing, Nothing, Nothing, Nothing, "")
            LnAng = Math.Atan2(psm_Global.psm_Vars.LastEditPov.AXE.base.y - psm_Global.psm_Vars.LastEditPov.AXE.y, psm_Global.psm_Vars.LastEditPov.AXE.base.x - psm_Global.psm_Vars.LastEditPov.AXE.x)
            Ln_Left = New psm_Kernel.piket(Ln_Mid.x + 2 * Math.Cos(LnAng - Math.PI / 2), Ln_Mid.y + 2 * Math.Sin(LnAng - Math.PI / 2), Nothing, Nothing, Nothing, Nothing, "")
            Ln_Right = New psm_Kernel.piket(Ln_Mid.x + 2 * Math.Cos(LnAng + Math.PI / 2), Ln_Mid.y + 2 * Math.Sin(LnAng + Math.PI / 2), Nothing, Nothing, Nothing, Nothing, "")
        End With

    End Sub

    ''' <summary>
    ''' Ln and the screen coordinates are computed only once, when Ln is still Nothing. The model
    ''' side points and the picture are redone on every tick.
    ''' </summary>
    Private Sub TmrRedraw_Tick(sender As Object, e As EventArgs) Handles TmrRedraw.Tick

        If Ln Is Nothing Then Ln = GetLine(True) 'sets x1,y1,x2,y2

        SetMid()

        DrawModelComm()

    End Sub

    ''' <summary>
    ''' Рисует в cBox ось элемента поверхности (x1, y1)-(x2, y2) и две точки выбора покрытия по
    ''' сторонам от её середины: pLF - слева (Ln_Left), pRT - справа (Ln_Right), залитые цветом
    ''' выбранного покрытия.
    ''' </summary>
    Private Sub DrawModelComm()
        If Ln Is Nothing Or psm_Vars.LastEditPov Is Nothing Then Exit Sub
        ' If no bitmap is obtained, nothing is drawn and the previous image stays in cBox.
        If Not psm_function_system.CreateOrGetBitmap(BitMaket, New Point(cBox.Width, cBox.Height)) Then Exit Sub
        Dim gr As Graphics = Graphics.FromImage(BitMaket)
        gr.Clear(Color.White)
        gr.DrawLine(Pens.Black, x1, y1, x2, y2)
        ' The screen y axis runs down, so the model's left side (LnAng - 90 degrees) is at +90 on screen.
        Dim a As Double = Math.Atan2(y2 - y1, x2 - x1)
        Dim mid As New PointF((x1 + x2) / 2, (y1 + y2) / 2)
        ' Example: a horizontal line from (40,100) to (240,100) gives a=0 and mid (140,100), so
        ' pLF is (140,130) and pRT is (140,70), 3*pRM pixels off the line.
        pLF = New Point(CInt(mid.X + 3 * pRM * Math.Cos(a + Math.PI / 2)), CInt(mid.Y + 3 * pRM * Math.Sin(a + Math.PI / 2)))
        pRT = New Point(CInt(mid.X + 3 * pRM * Math.Cos(a - Math.PI / 2)), CInt(mid.Y + 3 * pRM * Math.Sin(a - Math.PI / 2)))
        Dim sides() As Point = {pLF, pRT}
        Dim povs() As String = {psm_Vars.LastEditPov.PovLeft, psm_Vars.LastEditPov.PovRight}
        For i As Integer = 0 To 1
            Dim r As New Rectangle(sides(i).X - pRM, sides(i).Y - pRM, 2 * pRM, 2 * pRM)
            ' Appending "" turns a Nothing covering name into an empty string, so an unset side is
            ' still drawn and gets the default white brush.
            gr.FillEllipse(GetColorPov(povs(i) & ""), r)
            gr.DrawEllipse(Pens.Black, r)
            gr.DrawString(povs(i) & "", Me.Font, Brushes.Black, sides(i).X + pRM, sides(i).Y - pRM)
        Next
        gr.Dispose()
        cBox.Image = BitMaket
        cBox.Invalidate()
    End Sub

    ''' <summary>
    ''' True when x and y change in opposite directions between base and point, counting equal x as
    ''' either direction. And binds tighter than Or. Example: point (10,0) with base (0,10) gives
    ''' True.
    ''' </summary>
    Private Function VectorIsRB_to_LU(Ln As psm_Kernel.piket) As Boolean
        Return Ln.y < Ln.base.y And Ln.x >= Ln.base.x Or Ln.y > Ln.base.y And Ln.x <= Ln.base.x

    End Function

    ''' <summary>
    ''' Fits the AXE client rectangle into cBox, leaving a 40-pixel margin on each side. The line is
    ''' drawn as a diagonal of the scaled rectangle, centred in the box. Only the perev=True branch
    ''' sets the x1..y2 fields that DrawModelComm reads.
    ''' </summary>
    Private Function GetLine(perev As Boolean) As psm_Kernel.piket
        If psm_Vars.LastEditPov Is Nothing Then Return Nothing

        Dim bb = 40 'смещение от края

        Dim ClientRect As psm_Kernel.piket

        Dim pnt1, Ln_Center As psm_Kernel.piket 'точки отрисовки линии
        Dim Left, Top, Width, Height As Double
        Dim WorkRect As Rectangle
        Dim center As Point
        Dim endYX As Double
        Dim endXY As Double
        Dim setscale As Double
        Dim neWorkRect As Point
        Dim oneWorkRect As Point
        '1. Берем рабочую область
        ClientRect = psm_Vars.LastEditPov.AXE.ClientRect(1)
        pnt1 = New psm_Kernel.piket(cBox.Width, cBox.Height, Nothing, Nothing, Nothing, Nothing, "")
        'получаем размер абетки
        Width = Math.Abs(ClientRect.base.x - ClientRect.x)
        Height = Math.Abs(ClientRect.base.y - ClientRect.y)

        neWorkRect = New Point(cBox.Width - bb, cBox.Height - bb)
        ' oneWorkRect is the drawing area left after the margin on both sides; endYX and endXY are
        ' the scale factors that fill it horizontally and vertically.
        oneWorkRect = New Point(cBox.Width - 2 * bb, cBox.Height - 2 * bb)
        'Max Коэфициэты масштабирования X и Y
        endYX = oneWorkRect.X / Width
        endXY = oneWorkRect.Y / Height
        'Находим центр абетки
        Ln_Center = New psm_Kernel.piket(Width / 2, Height / 2, Nothing, Nothing, Nothing, Nothing, "")
        'Находим центр АбеткиБ
        center = New Point(cBox.Width \ 2, cBox.Height \ 2)
        'Находим минимааьный коэфициент
        'Находим какая сторона абетки больше XY или XY
        setscale = endYX
        ' Uses the smaller factor so that the whole rectangle fits. Example: extent 100x100 in a
        ' 280x180 box gives an area of 200x100 and factors 2 and 1. Since 1 > 0.5, setscale is 1
        ' and the line spans x 90..190, y 40..140.
        If Height / Width > oneWorkRect.Y / oneWorkRect.X Then setscale = endXY

        If perev Then
            ' With screen y pointing down, opposite-direction axes run top-left to bottom-right
            ' (y1 < y2); other axes run bottom-left to top-right.
            If VectorIsRB_to_LU(psm_Vars.LastEditPov.AXE) Then
                x1 = center.X - Ln_Center.x * setscale
                x2 = center.X + Ln_Center.x * setscale
                y1 = center.Y - Ln_Center.y * setscale
                y2 = center.Y + Ln_Center.y * setscale
            Else
                x1 = center.X - Ln_Center.x * setscale
                x2 = center.X + Ln_Center.x * setscale
                y1 = center.Y + Ln_Center.y * setscale
                y2 = center.Y - Ln_Center.y * setscale
            End If
            Return New psm_Kernel.piket(x1, y1, Nothing, Nothing, New psm_Kernel.piket(x2, y2, Nothing, Nothing, Nothing, Nothing, ""), Nothing, "")
        Else
            ' These locals shadow the fields, so this branch leaves x1..y2 of the form unchanged.
            Dim x1, y1, x2, y2, A As Single
            x1 = center.X - Ln_Center.x * setscale
            x2 = center.X + Ln_Center.x * setscale
            y1 = center.Y + Ln_Center.y * setscale
            y2 = center.Y - Ln_Center.y * setscale
            Return New psm_Kernel.piket(x1, y1, Nothing, Nothing, New psm_Kernel.piket(x2, y2, Nothing, Nothing, Nothing, Nothing, ""), Nothing, "")
        End If


    End Function

    ''' <summary>
    ''' The first branch whose Str_FindSubStr check passes picks the brush, so the order of branches
    ''' matters. If no branch matches, the brush is White.
    ''' </summary>
    Private Function GetColorPov(typePov As String) As Brush
        If psm_sys.Str_FindSubStr("Асфальт:Ac:A", typePov, True, 0) Then
            Return Brushes.Gray
        ElseIf psm_sys.Str_FindSubStr("Бетон:Бт:Б", typePov, True, 0) Then
            Return Brushes.LightGray
        ElseIf psm_sys.Str_FindSubStr("Брусчатка:Бр:Б", typePov, True, 0) Then
            Return Brushes.Gray
        ElseIf psm_sys.Str_FindSubStr("Цемент:Цем.:Ц", typePov, True, 0) Then
            Return Brushes.DarkGray
        ElseIf psm_sys.Str_FindSubStr("Цемент разб.:Цем.раз:Цр", typePov, True, 0) Then
            Return Brushes.DarkGray
        ElseIf psm_sys.Str_FindSubStr("Дер.настил:Дер.н:Д.н", typePov, True, 0) Then
            Return Brushes.DarkOliveGreen
        ElseIf psm_sys.Str_FindSubStr("Газон:Гзн:Гн", typePov, True, 0) Then
            Return Brushes.Lime
        ElseIf psm_sys.Str_FindSubStr("Грунт:Гр:Г", typePov, True, 0) Then
            Return Brushes.Brown
        ElseIf psm_sys.Str_FindSubStr("Гранит:Грн:Гт", typePov, True, 0) Then
            Return Brushes.DarkMagenta
        ElseIf psm_sys.Str_FindSubStr("Гравий:Грв:Гр", typePov, True, 0) Then
            Return Brushes.DarkRed
        ElseIf psm_sys.Str_FindSubStr("Газон:Гн", typePov, True, 0) Then
            Return Brushes.Green
        End If
        Return Brushes.White
    End Function

    ''' <summary>
    ''' CurrStat is set by cBox_MouseDown before the menu opens. A value of 1 writes the left side;
    ''' any other value, including the initial 0, writes the right side.
    ''' </summary>
    Private Sub SetPov(povName As String)
        If CurrStat = 1 Then
            psm_Vars.LastEditPov.PovLeft = povName
            psm_Vars.LastEditPov.PntLeft = New psm_point2d(Ln_Left.x, Ln_Left.y)
        Else
            psm_Vars.LastEditPov.PovRight = povName
            psm_Vars.LastEditPov.PntRight = New psm_point2d(Ln_Right.x, Ln_Right.y)
        End If
    End Sub

    ''' <summary>
    ''' The menu item's caption becomes the stored covering name.
    ''' </summary>
    Private Sub АсфальтToolStripMenuItem_Click(sender As Object, e As EventArgs) _
        Handles GRUNT.Click,
        ASF.Click,
        GAZON.Click,
        БетонToolStripMenuItem.Click,
        БрусчаткаToolStripMenuItem.Click,
        ГравийToolStripMenuItem.Click,
        ГранитToolStripMenuItem.Click,
        ДерНастилToolStripMenuItem.Click,
        ЦементToolStripMenuItem.Click,
        БетонРазбToolStripMenuItem.Click
        SetPov(CType(sender, ToolStripMenuItem).Text)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    ''' <summary>
    ''' Shared Click handler for the menu items that Load_vals_pov creates from the catalog.
    ''' </summary>
    Public Sub Event_Post(sender As Object, e As EventArgs)
        SetPov(CType(sender, ToolStripMenuItem).Text)
    End Sub

    ''' <summary>
    ''' Clears the menu first, so repeated clicks do not add duplicate entries.
    ''' </summary>
    Public Sub Load_vals_pov()
        psm_povs.Items.Clear()

        Try
            Dim ls = psm_Vars.GlobalDB_.GetListGlobalCatalogs(psm_Db.globalDbName.Pov).RecordsCatalog
            ' Reads the second catalog record, one value per line-feed-separated line.
            Dim mas_vals = ls(1).Split(Chr(10))
            Dim tstItems As ToolStripItem
            Dim event_1 As EventHandler
            For i = 0 To mas_vals.Count - 1
                ' Only the text before the first colon is shown and later stored as the covering
                ' name.
                Dim valpov = mas_vals(i).Split(CChar(":"))(0)
                event_1 = New System.EventHandler(AddressOf Event_Post)
                tstItems = psm_povs.Items.Add(valpov, Nothing, event_1)
            Next
        Catch ex As Exception
            ' Any failure, such as a catalog with fewer than two records, leaves a single item
            ' with this message.
            psm_povs.Items.Add("ошибка загрузки значений из базы данных")
        End Try
    End Sub

    ''' <summary>
    ''' Hit test against a square of 2*pRM pixels around each circle centre, using strict bounds.
    ''' Since the centres are 6*pRM apart, at most one test matches.
    ''' </summary>
    Private Sub cBox_MouseDown(sender As Object, e As MouseEventArgs) Handles cBox.MouseDown

        If e.Location.X > pLF.X - pRM And e.Location.X < pLF.X + pRM And e.Location.Y > pLF.Y - pRM And e.Location.Y < pLF.Y + pRM Then
            CurrStat = 1
            Load_vals_pov()
            psm_povs.Show(CType(sender, PictureBox), e.Location)
        End If

        If e.Location.X > pRT.X - pRM And e.Location.X < pRT.X + pRM And e.Location.Y > pRT.Y - pRM And e.Location.Y < pRT.Y + pRM Then
            CurrStat = -1
            Load_vals_pov()
            psm_povs.Show(CType(sender, PictureBox), e.Location)
        End If
    End Sub


End Class
