' Holds the editable settings of a pipe, control point or valve attached to a Communic route
' object, and draws it on the profile drawing. The left and right offsets are kept complementary
' against the length of the owner's AXE, so reading or setting either one recomputes the other.
' Ctrb_Draw and GetLenH locate the point along the axis the same way and compare ground level with
' the axis height. DrawAsKran draws either a valve assembly or a pipe section marker at the left
' offset. The owner reference is not written to XML, so after deserialization SetMyObj must be
' called first; until then offsets do not sync, drawing ends in its catch blocks and GetLenH
' returns 0.
Imports System.ComponentModel
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel
<Serializable()> _
<TypeConverter(GetType(ExpandableObjectConverter))> Public Class ControlTruba
    Inherits sys_filter_propertyBase


    'параметры трубы, контрольной точки  или крана
    Private _posX1 As Integer
    ''' <summary>
    ''' Offsets in mm from each end of the AXE. SetValue2 keeps _posX1 + _posX2 equal to the AXE
    ''' length in mm whenever the written value lies within that length.
    ''' </summary>
    Private _posX2 As Integer

    ''' <summary>
    ''' Excluded from XML, so a deserialized instance has no owner until SetMyObj or the constructor
    ''' supplies one.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public _MyObj As Communic

    Private _cntDia As Integer = 57
    Private _Show As String
    Private _KranMode As String
    ''' <summary>
    ''' The sign sets the direction in which extra valves are stepped and the magnitude sets how
    ''' many are drawn.
    ''' </summary>
    Private _KranCount As Integer = 1


    ''' <summary>
    ''' Riser lengths in mm below and above the valve; DrawAsKran divides them by 1000 into drawing
    ''' height units.
    ''' </summary>
    Private _KranTrbLen As Integer = 200
    Private _KranTrbLen2 As Integer = 400

    ''' <summary>
    ''' Only used when KranMode is "сверху вниз"; a negative value moves the branch the other way.
    ''' </summary>
    Private _KranSdvig As Integer = 0

    Public Sub New()

    End Sub

    Public Sub New(ByVal MyObj As Communic)
        Me._MyObj = MyObj
    End Sub

    Public Sub SetMyObj(ByVal Obj As Communic)
        _MyObj = Obj
    End Sub


    <Description("Диаметр трубы, мм."), DisplayName("Диаметр, мм")> _
    Public Property DIA() As Integer
        Get
            Return _cntDia
        End Get
        Set(ByVal value As Integer)
            _cntDia = value
        End Set
    End Property


    <Description("Отступ слева от края участка, мм."), DisplayName("отступ слева")> _
    Public Property posX1() As Integer
        Get
            ' Every read recomputes _posX2 from _posX1, so the partner tracks the current AXE
            ' length even if the axis changed since the last write.
            SetValue2(_posX1, _posX2)
            Return _posX1
        End Get
        Set(ByVal value As Integer)
            _posX1 = value
            ' Example: with an AXE of 12.5 m, setting 3000 stores 3000 here and 9500 into _posX2.
            SetValue2(value, _posX2)
        End Set
    End Property

    <Description("Отступ справа от края участка, мм."), DisplayName("отступ справа")> _
    Public Property posX2() As Integer
        Get
            ' Mirror of posX1: each read recomputes _posX1 as the AXE length in mm minus _posX2.
            SetValue2(_posX2, _posX1)
            Return _posX2
        End Get
        Set(ByVal value As Integer)
            _posX2 = value
            SetValue2(value, _posX1)
        End Set
    End Property

    <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList)), _
     System.ComponentModel.Description("Показывать объект на чертеже профиля"), _
     System.ComponentModel.DisplayName("Показать")> Public Property ShowObj() As String
        Get
            ' Nothing or empty is normalised to "Нет" and written back into the field.
            If _Show Is Nothing Then _Show = "Нет"
            If _Show = "" Then _Show = "Нет"
            Return _Show
        End Get
        Set(ByVal value As String)
            _Show = value

        End Set
    End Property


    <DisplayName("Разместить"), _
     TypeConverter(GetType(sys_prFilter.DynamicPropertyList)), _
     Description("Способ размещения объекта")> _
    Public Property KranMode() As String
        Get
            ' Defaults to "снизу"; DrawAsKran also compares against "сверху" and "сверху вниз".
            If _KranMode Is Nothing Then _KranMode = "снизу"
            If _KranMode = "" Then _KranMode = "снизу"
            Return _KranMode
        End Get
        Set(ByVal value As String)
            _KranMode = value
        End Set
    End Property


    <Description("Количество объектов"), DisplayName("Количество")> _
    Public Property KranCount() As Integer
        Get
            Return _KranCount
        End Get
        Set(ByVal value As Integer)
            ' Values outside -3..3 are dropped and the old value kept. 0 is accepted: DrawAsKran
            ' then draws no valve symbols but still draws both riser pipes.
            If value >= -3 And value <= 3 Then _KranCount = value
        End Set
    End Property

    <Description("Длина трубы до крана, мм."), DisplayName("Длина 1")> _
    Public Property KranTrbLen() As Integer
        Get
            Return _KranTrbLen
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative lengths are ignored, keeping the previous length.
            If value > 0 Then _KranTrbLen = value
        End Set
    End Property

    <Description("Длина трубы после крана, мм."), DisplayName("Длина 2")> _
    Public Property KranTrbLen2() As Integer
        Get
            Return _KranTrbLen2
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then _KranTrbLen2 = value
        End Set
    End Property

    <Description("Смещение трубы от места врезки, мм."), DisplayName("Смещение")> _
    Public Property KranSdvig() As Integer
        Get
            Return _KranSdvig
        End Get
        Set(ByVal value As Integer)
            _KranSdvig = value
        End Set
    End Property

    Private Sub SetValue2(ByVal val As Integer, ByRef setval As Integer)
        ' Without an owner no length is known, so the partner offset is left unchanged.
        If _MyObj Is Nothing Then Exit Sub
        ' AXE.Len is in metres; times 1000 gives mm, converted to Integer.
        Dim lAXE As Integer = _MyObj.AXE.Len(Nothing) * 1000
        ' Out-of-range values, negative or longer than the axis, leave the partner untouched, so
        ' the pair can disagree. Example: lAXE 12500, val 13000 leaves setval unchanged.
        If val >= 0 And val <= lAXE Then setval = lAXE - val
    End Sub
    Public Sub Ctrb_Draw(ByVal gr As System.Drawing.Graphics, ByVal trb As Communic)
        Dim Z As Double = 0
        Dim H As Double = 0
        Try

            ' Horizontal scale factor: x positions are multiplied by ms before drawing, heights
            ' are not.
            Dim ms As Double = _MyObj.MyTrassa.ms.x
            Dim i As Integer
            Dim ls As Double
            Dim lx As Integer = 0
            Dim PT() As Double

            Try
                ' lx is read from trb while the position below uses _MyObj's axis. If RX throws,
                ' lx keeps LX; if LX throws, it stays 0.
                lx = trb.prFut.LX
                If trb.AXE.base.H1.H > trb.AXE.H1.H Then
                    lx = 0 - trb.prFut.RX
                End If
            Catch ex As Exception
            End Try

            ' Position in metres along the route. Example: AXE.x 250.0, _posX1 1500, lx 300 gives
            ' 251.8.
            ls = _MyObj.AXE.x + (Me._posX1 + lx) / 1000
            Z = _MyObj.MyTrassa.GetRedZem(ls)
            ' When the design ground returns the error value, the first relief line is sampled
            ' instead, at the scaled coordinate ls * ms.
            If Z = HErrVAl() Then

                Z = _MyObj.MyTrassa.RelefLines(0).pGetCurrentH(ls * ms, False).H1.H
            End If
            ' Axis height at ls raised by GetDF()/2000, which turns a mm value into metres and
            ' halves it.
            H = _MyObj.AXE.pGetCurrentH(ls, False).H1.H + _MyObj.prFut.GetDF() / 2000
            i = 0
            ' With i fixed at 0 both entries equal ls * ms, so the second vertical line below is
            ' not drawn.
            PT = New Double() {(ls - i / 2000) * ms, (ls + i / 2000) * ms}
            SetPen(Fore_BW_Color(), 2)
            If Fmain_ IsNot Nothing Then
                Fmain_._DrawLine(PT(0), Z, PT(0), H, 0, gr, global_BlackPen)
                If i > 0 Then
                    Fmain_._DrawLine(PT(1), Z, PT(1), H, 0, gr, global_BlackPen)
                End If
                ' Two mirrored bracket marks 0.1 to 0.2 units either side of the line, spanning
                ' Z-0.1 down to Z-0.4.
                Fmain_._DrawLine(PT(0) - 0.2, Z - 0.1, PT(0) - 0.1, Z - 0.1, 0, gr, global_BlackPen)
                Fmain_._DrawLine(PT(0) - 0.1, Z - 0.1, PT(0) - 0.1, Z - 0.4, 0, gr, global_BlackPen)
                Fmain_._DrawLine(PT(0) - 0.2, Z - 0.4, PT(0) - 0.1, Z - 0.4, 0, gr, global_BlackPen)

                Fmain_._DrawLine(PT(1) + 0.2, Z - 0.1, PT(1) + 0.1, Z - 0.1, 0, gr, global_BlackPen)
                Fmain_._DrawLine(PT(1) + 0.1, Z - 0.1, PT(1) + 0.1, Z - 0.4, 0, gr, global_BlackPen)
                Fmain_._DrawLine(PT(1) + 0.1, Z - 0.4, PT(1) + 0.2, Z - 0.4, 0, gr, global_BlackPen)

            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Same location steps as Ctrb_Draw, but lx comes from _MyObj.prFut. Returns the vertical gap
    ''' |Z - H|, e.g. Z 152.40 and H 150.10 give 2.30, and 0 on any exception.
    ''' </summary>
    Public Function GetLenH() As Double
        Dim Z As Double = 0
        Dim H As Double = 0
        Dim LenH As Double = 0
        Try
            With _MyObj
                Dim ms As Double = .MyTrassa.ms.x
                Dim i As Integer
                Dim ls As Double
                Dim lx As Integer = 0

                Try
                    lx = .prFut.LX
                    If .AXE.base.H1.H > .AXE.H1.H Then
                        lx = 0 - .prFut.RX
                    End If
                Catch ex As Exception
                End Try

                ls = _MyObj.AXE.x + (Me._posX1 + lx) / 1000
                Z = _MyObj.MyTrassa.GetRedZem(ls)
                If Z = HErrVAl() Then
                    Z = _MyObj.MyTrassa.RelefLines(0).pGetCurrentH(ls * ms, False).H1.H
                End If
                H = _MyObj.AXE.pGetCurrentH(ls, False).H1.H + _MyObj.prFut.GetDF() / 2000
                i = 0
                Dim PT() As Double = New Double() {(ls - i / 2000) * ms, (ls + i / 2000) * ms}


                LenH = Math.Abs(Z - H)

                GetLenH = LenH

            End With


        Catch ex As Exception
            GetLenH = 0
        End Try
    End Function

    ''' <summary>
    ''' Draws one valve as two horizontal bars of width 2*wk at offsets r+Ht and r+Ht+Hk from H,
    ''' joined by crossing diagonals. km = 1 draws upward, -1 downward.
    ''' </summary>
    Public Sub OneKran(ByVal gr As System.Drawing.Graphics, ByVal ox As Double, ByVal wk As Double, ByVal km As Double, ByVal r As Double, ByVal H As Double, ByVal Ht As Double, ByVal Hk As Double)

        If Fmain_ IsNot Nothing Then                           'начертить ветку
            Fmain_._DrawLine(ox - wk, H + km * (r + Ht), ox + wk, H + km * (r + Ht), 0, gr)
            Fmain_._DrawLine(ox - wk, H + km * (r + Ht + Hk), ox + wk, H + km * (r + Ht + Hk), 0, gr)
            Fmain_._DrawLine(ox - wk, H + km * (r + Ht), ox + wk, H + km * (r + Ht + Hk), 0, gr)
            Fmain_._DrawLine(ox - wk, H + km * (r + Ht + Hk), ox + wk, H + km * (r + Ht), 0, gr)
        End If

    End Sub

    ''' <summary>
    ''' With isTPS the valve assembly is drawn on risers; otherwise a four-corner section marker of
    ''' the pipe is drawn at the offset.
    ''' </summary>
    Public Sub DrawAsKran(ByVal gr As System.Drawing.Graphics, ByVal isTPS As Boolean)
        Try

            'ms
            Dim ms As Double
            ms = _MyObj.MyTrassa.ms.x

            Dim trb As Communic
            trb = _MyObj


            ' r is the project diameter in mm turned into a radius in metres; ox is still unscaled
            ' here.
            Dim r As Double = trb.GetProjectDia() / 2000
            Dim ox As Double = trb.AXE.x + _posX1 / 1000

            If isTPS Then

                Dim sh As Double = CDbl(IIf(KranMode = "сверху вниз", _KranSdvig / 1000 * ms, 0))    'размер ветки
                ' Fixed symbol sizes: with kx 0.5, Ht is 0.25, ht2 0.2, toch 0.04 and wk 0.1.
                Dim kx As Double = 0.5
                Dim Ht As Double = 0.5 * kx 'длина врезки строительного крана
                Dim Hk As Double = KranTrbLen / 1000 'высота трубы до Крана
                Dim Hk2 As Double = KranTrbLen2 / 1000 'высота трубы до Крана (верхней)
                Dim ht2 As Double = 0.4 * kx
                Dim toch As Double = 0.08 * kx 'точность
                Dim wk As Double = 0.2 * kx
                ' Only "сверху" draws upward; "снизу" and "сверху вниз" both give -1.
                Dim km As Integer = IIf(KranMode = "сверху", 1, -1)


                ' Sampled before ox is scaled below, because pGetCurrentH takes the unscaled
                ' position.
                Dim H As Double = trb.AXE.pGetCurrentH(ox, False).H1.H



                ox = ox * ms ' пересчет в масштабы рисунка
                ' sh is nonzero only for "сверху вниз" with a nonzero shift. The branch then links
                ' the tap point to the shifted riser at r+0.2 on the opposite side.
                If sh <> 0 Then
                    'Ветка 100%
                    If Fmain_ IsNot Nothing Then
                        Fmain_._DrawLine(ox, H - km * (r + 0.2), ox + sh, H - km * (r + 0.2), 0, gr)
                        Fmain_._DrawLine(ox + sh, H + km * r, ox + sh, H - km * (r + 0.2), 0, gr)
                        Fmain_._DrawLine(ox, H - km * r, ox, H - km * (r + 0.2), 0, gr)
                    End If
                End If

                ox = ox + sh

                If Fmain_ IsNot Nothing Then
                    Fmain_._DrawLine(ox, H + km * r, ox, H + km * (r + Hk), 0, gr)
                End If

                ' Example: KranCount -2 gives klap -1, dox -0.25 and iLast 1, so valves sit at ox
                ' and ox-0.25.
                Dim klap As Integer = Math.Sign(KranCount)
                Dim dox As Double = klap * 0.25
                Dim toch2 As Double = 0.1
                Dim iLast As Integer = Math.Abs(KranCount) - 1
                Dim i As Integer
                For i = 0 To iLast
                    ' The riser length Hk fills OneKran's Ht parameter and the valve height Ht
                    ' fills its Hk, so each symbol starts at the riser's end and spans Ht beyond
                    ' it.
                    OneKran(gr, ox + i * dox, wk, km, r, H, Hk, Ht)

                    If i > 0 Then
                        If Fmain_ IsNot Nothing Then
                            ' Each extra valve is fed from a horizontal run toch2 below the
                            ' riser's end, with short stubs below and above the symbol.
                            Fmain_._DrawLine(ox, H + km * (r + Hk - toch2), ox + i * dox, H + km * (r + Hk - toch2), 0, gr)
                            Fmain_._DrawLine(ox + i * dox, H + km * (r + Hk), ox + i * dox, H + km * (r + Hk - toch2), 0, gr)
                            Fmain_._DrawLine(ox + i * dox, H + km * (r + Hk + Ht), ox + i * dox, H + km * (r + Hk + Ht + toch2), 0, gr)
                        End If
                    End If

                Next

                If Fmain_ IsNot Nothing Then
                    ' Stub above the first valve, matching those drawn for the extra valves.
                    Fmain_._DrawLine(ox, H + km * (r + Hk + Ht), ox, H + km * (r + Hk + Ht + toch2), 0, gr)
                End If

                'доведение до верха
                If KranMode = "сверху вниз" Then
                    ' The run goes toward the axis base x, or toward the axis x when valves step
                    ' in the negative direction.
                    Dim oxTrb As Double = trb.AXE.base.x * ms
                    If KranCount < 0 Then oxTrb = trb.AXE.x * ms

                    If Fmain_ IsNot Nothing Then
                        Fmain_._DrawLine(ox, H + km * (r + Hk + Ht + toch2), oxTrb, H + km * (r + Hk + Ht + toch2), 0, gr)
                    End If

                End If

                ' The upper pipe of length Hk2 rises from the last valve and ends in an arrowhead
                ' of half-width toch and depth ht2.
                ox = ox + iLast * dox
                If Fmain_ IsNot Nothing Then
                    Fmain_._DrawLine(ox, H + km * (r + Hk + Ht), ox, H + km * (r + Hk + Ht + Hk2), 0, gr)
                    Fmain_._DrawLine(ox - toch, H + km * (r + Hk + Ht + Hk2 - ht2), ox, H + km * (r + Hk + Ht + Hk2), 0, gr)
                    Fmain_._DrawLine(ox + toch, H + km * (r + Hk + Ht + Hk2 - ht2), ox, H + km * (r + Hk + Ht + Hk2), 0, gr)
                End If

            Else

                Dim H1, H2 As Double
                H1 = 0 : H2 = 0


                ' Offsetting by r/ms makes the marker 2r wide once multiplied by ms, matching its
                ' 2r height.
                Dim tx1 As Double = ox - r / ms
                Dim tx2 As Double = ox + r / ms

                'сдвиг по оси трубы задан?
                If Me._posX1 = 0 Then
                    'нет - 
                    H1 = _MyObj.AXE.pGetCurrentH(ox, False).H1.H

                    H2 = _MyObj.AXE.pGetCurrentH(ox + r / ms, False).H1.H
                    ' With no offset, the slope just right of ox is mirrored to the left. Example:
                    ' 100.00 at ox and 100.02 at ox+r/ms give H1 99.98.
                    H1 = H1 - (H2 - H1)
                Else
                    'да -
                    H1 = _MyObj.AXE.pGetCurrentH(tx1, False).H1.H
                    H2 = _MyObj.AXE.pGetCurrentH(tx2, False).H1.H
                End If

                'пиками
                Dim p(3) As piket
                ' Corners in order: left top, left bottom, right bottom, right top, each r above
                ' or below the sampled height.
                p(0) = New piket(tx1 * ms, H1 + r, Nothing, Nothing, Nothing, Nothing, "")
                p(1) = New piket(tx1 * ms, H1 - r, Nothing, Nothing, Nothing, Nothing, "")
                p(2) = New piket(tx2 * ms, H2 - r, Nothing, Nothing, Nothing, Nothing, "")
                p(3) = New piket(tx2 * ms, H2 + r, Nothing, Nothing, Nothing, Nothing, "")

                'пики
                Dim pks() As piket = p
                Dim pk As piket = pks(0)
                ' p(0) is the head; the rest are added in the order p(1), p(3), p(2), not in index
                ' order.
                pk.Add(pks(1))
                pk.Add(pks(3))
                pk.Add(pks(2))
                If Fmain_ IsNot Nothing Then _
                Fmain_._DrawPolyLine(pk, 0, gr, True)
            End If

        Catch ex As Exception
        End Try


    End Sub


    ''' <summary>
    ''' Returning an empty string leaves the collapsed row blank when the expandable converter shows
    ''' this object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function
End Class
End Namespace
