' Models a base of slabs under one pipe segment that spans PX1 to PX2, in metres, taken from a
' Communic's axis. Left and right offsets (_LX, _RX, metres) and width (_W, millimetres) are tied
' by width = (PX2 - PX1 - (_RX + _LX)) * 1000. Editing an offset outside INIT_LOAD validates it
' against the neighbouring segments, recomputes the width and refreshes the property grid. Editing
' the width recomputes the right offset instead. pltDraw renders the slabs along the profile
' heights of the same Communic.
Imports obmevel.psm_Acad
Imports obmevel.psm_atm.psm_sys
Imports obmevel.psm_knl.psm_Acad
Imports obmevel.psm_knl.psm_Acad.psm_global_Sapr
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.sys_pr
Imports System.ComponentModel
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO

Namespace psm_Kernel
<Serializable, TypeConverter(GetType(ExpandableObjectConverter))> Public Class Plit
    Inherits sys_filter_propertyBase

    ''' <summary>
    ''' LZ and RZ read and write these same fields, and they are what XML serialization stores,
    ''' because Edit_LX and Edit_RX are XmlIgnore.
    ''' </summary>
    Private _LX As Double
    Private _RX As Double
    Private _H As Integer = 150
    ''' <summary>
    ''' Zero means not yet computed; the WP getter derives the width from the span on its next read.
    ''' </summary>
    Private _W As Integer = 0


    <Browsable(False)> Public Property LZ As Double
        Get
            Return _LX
        End Get
        Set(ByVal value As Double)
            _LX = value
        End Set
    End Property
    <Browsable(False)> Public Property RZ As Double
        Get
            Return _RX
        End Get
        Set(ByVal value As Double)
            _RX = value
        End Set
    End Property


    Private PX1, PX2 As Double
    Private OBJ As Communic

    ''' <summary>
    ''' Sets both the span and OBJ. Edit_LX and Edit_RX dereference OBJ whenever a negative offset
    ''' is entered outside INIT_LOAD, so this must run before such edits.
    ''' </summary>
    Sub LoadPX12(ByVal trb As Communic)
        PX1 = trb.AXE.x
        PX2 = trb.AXE.base.x
        OBJ = trb
    End Sub

    <Description("Растояние слева от характерной точки до левого края плит (в метрах)."), DisplayName("Отступ слева, м."), XmlIgnore> Public Property Edit_LX() As String
        Get
            Return StdVal_ToString(_LX, "##0.00")
        End Get
        Set(ByVal value As String)

            Dim OldLX = _LX
            ' This writes _LX to -1 or 1 through LZ before parsing. OldLX was captured first, so a
            ' rejected edit restores the pre-call value, not this sign value.
            If value < 0 Then LZ = -1 Else LZ = 1
            ' During loading only the value is stored: there are no neighbour checks, no width
            ' recompute and no refresh, so a loaded WP is kept as read.
            If psm_Vars.INIT_LOAD Then
                StdVal_SetHval(value, _LX, True, True)
            Else

                StdVal_SetHval(value, _LX, True, True)

                ' A negative offset extends the slabs back into the previous segment. It survives
                ' only if that segment exists, its slope rounded to 3 decimals equals this one's,
                ' and the overhang does not exceed its Dist; otherwise it becomes 0. Example:
                ' previous Dist 4 with -5 entered gives 0.
                If _LX < 0 Then
                    Dim PrevTrb = OBJ.GetPrevTrb(1)

                    If PrevTrb IsNot Nothing Then
                        Dim PrevUklon = Math.Round(PrevTrb.func_Uklon, 3)
                        Dim NowUklon = Math.Round(OBJ.func_Uklon, 3)
                        If PrevUklon <> NowUklon Then
                            _LX = 0
                        End If
                        If Math.Abs(_LX) > PrevTrb.Dist Then _LX = 0
                    Else
                        _LX = 0
                    End If
                End If


                ' Rejects a left edge that passes the right edge. Example: PX1=0, PX2=10, _RX=2,
                ' so 8.5 entered gives 8.5 > 8 and the old value is restored.
                If PX1 + _LX > PX2 - _RX Then
                    _LX = OldLX
                End If

                ' Example: PX1=0, PX2=10, _LX=1, _RX=2 gives (10 - 3) * 1000 = 7000 mm.
                _W = (PX2 - PX1 - (_RX + _LX)) * 1000
                RefreshDia()
            End If

        End Set
    End Property
    <XmlIgnore, DisplayName("Отступ справа, м."), Description("Растояние справа от характерной точки до правого края плит (в метрах).")> Public Property Edit_RX() As String
        Get
            Return StdVal_ToString(_RX, "##0.00")
        End Get
        Set(ByVal value As String)

            Dim OldRX = _RX
            If value < 0 Then RZ = -1 Else RZ = 1
            If psm_Vars.INIT_LOAD Then
                StdVal_SetHval(value, _RX, True, True)
            Else

                StdVal_SetHval(value, _RX, True, True)

                ' Mirrors the left-offset rules against the next segment: same rounded slope is
                ' required, and the overhang may not exceed that segment's Dist.
                If _RX < 0 Then
                    Dim NextTrb = OBJ.GetNextTrb(1)

                    If NextTrb IsNot Nothing Then
                        Dim NextUklon = Math.Round(NextTrb.func_Uklon, 3)
                        Dim NowUklon = Math.Round(OBJ.func_Uklon, 3)
                        If NextUklon <> NowUklon Then
                            _RX = 0
                        End If
                        If Math.Abs(_RX) > NextTrb.Dist Then _RX = 0
                    Else
                        _RX = 0
                    End If
                End If

                If PX2 - _RX < PX1 + _LX Then
                    _RX = OldRX
                End If

                _W = (PX2 - PX1 - (_RX + _LX)) * 1000

                RefreshDia()

            End If

        End Set
    End Property

    <Description("Ширина основания из плит, мм."), DisplayName("Ширина, мм.")> Public Property WP() As Integer
        Get
            ' Because zero is treated as not yet computed, a genuine zero width is recomputed on
            ' every read.
            If _W = 0 Then _W = (PX2 - PX1 - (_RX + _LX)) * 1000
            Return _W
        End Get
        Set(ByVal value As Integer)

            If psm_Vars.INIT_LOAD Then
                _W = value
            Else
                Dim OldW = _W
                ' Input is in millimetres with its sign dropped. Anything under 10 mm becomes 1 m.
                ' A width wider than the span minus the left offset keeps the old width. The right
                ' offset is then derived: span 10, _LX 1, width 6000 gives _RX = |10 - 1 - 6| = 3.
                Dim nWidth As Double = Math.Abs(value) / 1000
                Dim w2 As Double = PX2 - PX1
                If nWidth < 0.01 Then nWidth = 1
                If nWidth > (w2 - _LX) Then
                    _W = OldW
                Else
                    _W = nWidth * 1000
                End If

                _RX = Math.Abs(w2 - _LX - _W / 1000)
                RefreshDia()
            End If


        End Set
    End Property
    <Description("Высота основания из плит, мм."), DisplayName("Высота, мм.")> Public Property HP() As Integer
        Get
            Return _H
        End Get
        Set(ByVal value As Integer)

            ' Height keeps only the magnitude and, unlike the other setters, triggers no refresh.
            _H = Math.Abs(value)

        End Set
    End Property

    Public Sub pltDraw(ByVal gr As Graphics, ByVal OsnPos As Point, ByVal m As Double, ByVal trb As Communic)
        ' The horizontal scale is m times the active route's ms.x. The slab thickness y3 converts
        ' _H from millimetres through ms.y, so a zero height draws nothing.
        Dim m1x As Double = psm_Vars.ActiveTrassa.ms.x * m
        Dim m1y As Double = psm_Vars.ActiveTrassa.ms.y * m
        Dim ys = trb.AXE
        Dim x3 As Single = OsnPos.X + (ys.x + _LX) * m1x
        Dim x4 As Single = OsnPos.X + (ys.base.x - _RX) * m1x

        Dim y3 As Single = (_H / 1000) * m1y
        If y3 <= 0 Then Exit Sub

        Try
            Dim VisLH = ys.pGetCurrentH(ys.x + _LX, False)
            Dim VisRH = ys.pGetCurrentH(ys.base.x - _RX, False)

            ' When the left edge lies before this segment, its height is read from the previous
            ' segment at base.x + _LX, measuring the negative offset back from that segment's end.
            ' The right edge mirrors this with the next segment.
            If VisLH Is Nothing Then
                Dim PrevTrb = trb.GetPrevTrb(1)
                If PrevTrb IsNot Nothing Then
                    VisLH = PrevTrb.AXE.pGetCurrentH(PrevTrb.AXE.base.x + _LX, False)
                End If
            End If
            If VisRH Is Nothing Then
                Dim NextTrb = trb.GetNextTrb(1)
                If NextTrb IsNot Nothing Then
                    VisRH = NextTrb.AXE.pGetCurrentH(NextTrb.AXE.x - _RX, False)
                End If
            End If

            ' If a height is still missing, the failure lands in the outer Catch and ends drawing
            ' with no message, leaving whatever was already drawn.
            Dim y1 As Single = OsnPos.Y - VisLH.H1.H * m1y
            Dim y2 As Single = OsnPos.Y - VisRH.H1.H * m1y

            psm_function_system.SetPen(Fore_BW_Color, 2)
            gr.DrawLine(global_BlackPen, x3, y1 + y3, x4, y2 + y3)
            gr.DrawLine(global_BlackPen, x3, y1, x3, y1 + y3)
            gr.DrawLine(global_BlackPen, x4, y2, x4, y2 + y3)

            ' Draws a vertical tick every 1.5 m from the left edge. A failed height lookup stops
            ' only the ticks, not the outline already drawn.
            For i As Single = ys.x + _LX + 1.5 To ys.base.x - _RX Step 1.5
                Try
                    Dim Y10 As Single = OsnPos.Y - ys.pGetCurrentH(i, False).H1.H * m1y
                    Dim x10 As Single = OsnPos.X + i * m1x
                    gr.DrawLine(global_BlackPen, x10, Y10, x10, Y10 + y3)
                Catch ex As Exception
                    Exit For
                End Try

            Next

        Catch ex As Exception

        End Try

        ys = Nothing
    End Sub

    ''' <summary>
    ''' Returns an empty string, so the expandable grid row shows no summary text.
    ''' </summary>
    Public Overrides Function toString() As String
        Return ""
    End Function

    ''' <summary>
    ''' Refreshes the main form's property grid so the linked offset or width shows its new value.
    ''' </summary>
    Private Sub RefreshDia()
        If psm_acad_Global.Fmain_ IsNot Nothing Then
            psm_acad_Global.Fmain_.PropObj.Refresh()
        End If
    End Sub
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets only the span. OBJ stays Nothing until LoadPX12 runs.
    ''' </summary>
    Public Sub New(ByVal x1 As Double, ByVal x2 As Double)
        PX1 = x1
        PX2 = x2
    End Sub

    ''' <summary>
    ''' Serializes with invariant culture, then deserializes the text once as a check and discards
    ''' the result. A failure only shows a message; the serialized text is still returned.
    ''' </summary>
    Public Function XmlToString() As String
        Dim mySerializer As New XmlSerializer(GetType(Plit))
        Dim sb As New StringBuilder
        Dim sww As New StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
        mySerializer.Serialize(sww, Me)
        Try
            Dim dmySerializer As New XmlSerializer(GetType(Plit))
            Dim dsw = New StringReader(sb.ToString)
            Dim res = dmySerializer.Deserialize(dsw)
        Catch ex As Exception
            psm_Msg_Box("Ошибка в функции XmlToString:" & vbNewLine & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
        End Try

        Return sb.ToString
    End Function
End Class

End Namespace
