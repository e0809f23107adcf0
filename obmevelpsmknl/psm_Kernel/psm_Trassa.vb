' Models the parts of a pipe-route profile drawing kept alongside each segment: a
' thermal-insulation layer, saved label offsets for profile points, title-block stamps, and
' work-zone outlines. TeploIzo holds the insulation geometry as offsets from the two ends of a
' segment plus a width, and keeps these three values consistent whenever one of them is edited.
' tIzDraw turns that geometry into a hatched polygon in drawing units, placed either below or
' above the pipe. CLSOFFSETS and osnStamps are typed CollectionBase lists with lookup helpers, and
' osnStamps also saves itself to XML. WorkZone gathers one region outline per route.
Imports System.Drawing.Drawing2D
Imports System.Xml.Serialization
Imports obmevel.psm_knl.psm_Global
Namespace psm_Kernel

    ''' <summary>
    ''' Insulation layer for one segment. PX1 and PX2 are the segment's start and end x, and LX, RX
    ''' and WP must fit between them: PX1 + LX &lt;= PX2 - RX, with WP = (PX2 - PX1 - LX - RX) *
    ''' 1000 in millimetres.
    ''' </summary>
    <Serializable(), System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Class TeploIzo
        Inherits sys_filter_propertyBase
#Region " --- PRIVATE VARS ---"
        ''' <summary>
        ''' Offsets are stored in metres, while _W, _H and _Hots are stored in millimetres.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Private _LX As Double = 0
        <Xml.Serialization.XmlIgnore()> Private _RX As Double = 0
        ''' <summary>
        ''' Layer height defaults to 150 mm. tIzDraw draws nothing when the scaled height is not
        ''' positive.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Private _H As Integer = 150
        ''' <summary>
        ''' Zero means the width has not been worked out yet. The WP getter then rebuilds it from
        ''' the segment bounds and offsets.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Private _W As Integer = 0
        ''' <summary>
        ''' tIzDraw compares this text, ignoring case, against "снизу" (below) and "сверху" (above).
        ''' Any other value draws nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Private _Pos As String = "снизу"
        ''' <summary>
        ''' PX1 and PX2 are marked XmlIgnore, so they are not restored when the object is loaded.
        ''' They must be set through LoadPX12 or the two-argument constructor before LX, RX or WP
        ''' are edited.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public PX1 As Double
        <Xml.Serialization.XmlIgnore()> Public PX2 As Double
        Private _Hots As Integer
        ''' <summary>
        ''' Copies the segment bounds from the route's AXE. Call it before user edits, because the
        ''' validation in the LX, RX and WP setters reads PX1 and PX2.
        ''' </summary>
        Public Sub LoadPX12(ByVal trb As Communic)
            PX1 = trb.AXE.x
            PX2 = trb.AXE.base.x
        End Sub

#End Region

#Region " --- PUBLIC VARS  ---"
        '----------- Общие хар-ки
        <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList)),
            System.ComponentModel.DisplayName("Размещение"),
            System.ComponentModel.Description("Указывает способ размещение теплоизоляционного слоя")>
        Public Property TypePosIzo() As String
            Get
                Return _Pos
            End Get
            Set(ByVal value As String)
                _Pos = value
            End Set
        End Property

        '----------- Размеры
        <System.ComponentModel.Description("Растояние слева от характерной точки до левого края изоляции (в метрах)."),
            System.ComponentModel.DisplayName("Отступ слева, м.")>
        Public Property LX() As String
            Get
                ' Exposed as text with two decimals so the property grid can show and accept
                ' metres.
                Return StdVal_ToString(_LX, "##0.00")
            End Get
            Set(ByVal value As String)
                ' While INIT_LOAD is True, the value is stored as given. At that point PX1 and PX2
                ' may still be zero, and the range check would reject or distort the saved value.
                If INIT_LOAD = True Then
                    Call StdVal_SetHval(value, _LX, True, True)
                Else
                    ' The old value is kept so an offset that would push past the right edge can
                    ' be undone.
                    Dim LASTv As Double = _LX
                    Call StdVal_SetHval(value, _LX, True, True)
                    ' Negative input is treated as its magnitude.
                    _LX = Math.Abs(_LX)
                    ' Example: PX1 = 10, PX2 = 22, RX = 2. Setting LX to 12 gives 22 > 20, so LX
                    ' goes back to its old value. Setting LX to 1 gives 11 <= 20, so it is kept.
                    If PX1 + _LX > PX2 - _RX Then _LX = LASTv
                    ' Width follows the offsets. With the numbers above and LX = 1, W = (22 - 10 -
                    ' 3) * 1000 = 9000 mm, converted to Integer.
                    _W = (PX2 - PX1 - (_RX + _LX)) * 1000
                    ' Refreshes the property grid so the recomputed width appears.
                    Call RefreshDia()
                End If
            End Set
        End Property

        <System.ComponentModel.DisplayName("Отступ справа, м."),
        System.ComponentModel.Description("Растояние справа от характерной точки до правого края изоляции (в метрах).")>
        Public Property RX() As String
            Get
                Return StdVal_ToString(_RX, "##0.00")
            End Get
            Set(ByVal value As String)
                If INIT_LOAD = True Then
                    Call StdVal_SetHval(value, _RX, True, True)
                Else

                    ' Same pattern as LX, mirrored for the right edge.
                    Dim LASTv As Double = _RX
                    Call StdVal_SetHval(value, _RX, True, True)
                    _RX = Math.Abs(_RX)
                    ' Example: PX1 = 10, PX2 = 22, LX = 1. RX = 15 gives 7 < 11, so RX is
                    ' reverted. RX = 2 gives 20 >= 11, so it is kept.
                    If PX2 - _RX < PX1 + _LX Then _RX = LASTv
                    _W = (PX2 - PX1 - (_RX + _LX)) * 1000
                    Call RefreshDia()
                End If
            End Set
        End Property

        <System.ComponentModel.Description("Ширина слоя теплоизоляции, мм."),
        System.ComponentModel.DisplayName("Ширина, мм.")>
        Public Property WP() As Integer
            Get
                ' Rebuilds the width lazily, for example after loading or constructing with zero
                ' width.
                If _W = 0 Then
                    _W = (PX2 - PX1 - (_RX + _LX)) * 1000
                End If
                Return _W
            End Get
            Set(ByVal value As Integer)
                ' During loading the width is taken as stored, for the same reason as in LX.
                If INIT_LOAD = True Then
                    _W = value
                Else

                    Dim LASTW = _W
                    ' Input is in millimetres and is converted to metres for comparison with the
                    ' segment length.
                    Dim Vnow As Double = Math.Abs(value) / 1000
                    Dim LL As Double = PX2 - PX1
                    ' Anything under 10 mm becomes 1 m, giving W = 1000 mm.
                    If Vnow < 0.01 Then Vnow = 1
                    ' The width may not exceed the length left after the left offset. If it would,
                    ' the previous width is kept.
                    If Vnow > LL - _LX Then
                        _W = LASTW
                    Else
                        _W = Vnow * 1000
                    End If
                    ' RX is derived from the width, so LX stays fixed. Example: PX1 = 10, PX2 = 22
                    ' gives LL = 12. With LX = 1 and a new width of 5000 mm, W = 5000 and RX = |12
                    ' - 1 - 5| = 6.
                    _RX = Math.Abs(LL - _LX - _W / 1000)
                    RefreshDia()
                End If
            End Set
        End Property

        <System.ComponentModel.DisplayName("Высота, мм."),
        System.ComponentModel.Description("Высота слоя теплоизоляции, мм.")>
        Public Property HP() As Integer
            Get
                Return _H
            End Get
            Set(ByVal value As Integer)
                ' Height is always stored as a non-negative value. Zero suppresses drawing.
                _H = Math.Abs(value)
            End Set
        End Property

        <System.ComponentModel.Description("Отступ теплоизоляции по вертикали, мм."),
        System.ComponentModel.DisplayName("Отступ, мм.")>
        Public Property otsHP() As Integer
            Get
                Return _Hots
            End Get
            Set(ByVal value As Integer)
                ' Vertical gap between the layer and the pipe, stored as a non-negative value in
                ' millimetres. tIzDraw moves the layer away from the pipe by this amount.
                _Hots = Math.Abs(value)
            End Set
        End Property

#End Region
        ''' <summary>
        ''' Draws the layer as a four-point hatched outline. It uses trb's current AXE coordinates
        ''' rather than PX1 and PX2. ms.X scales x and ms.Y scales heights, and millimetre values
        ''' are divided by 1000 first.
        ''' </summary>
        Public Sub tIzDraw(ByVal gr As Graphics, ByVal trb As Communic)
            Dim KMs As Double = ActiveTrassa.ms.X
            Dim HMs As Double = ActiveTrassa.ms.Y
            ' Example: _H = 150 with a vertical scale of 10 gives hh = 1.5 drawing units.
            Dim hh As Double = _H / 1000.0 * HMs
            If hh <= 0 Then Exit Sub
            ' Inner edges: the left offset moves right from the segment start, and the right
            ' offset moves left from the segment end.
            Dim xl As Double = (trb.AXE.x + _LX) * KMs
            Dim xr As Double = (trb.AXE.base.x - _RX) * KMs
            Dim IsPlitaDwn As Double = 0.0

            ' Case-insensitive match. Only one of IsDwn and IsUp can be true, so at most one
            ' polygon is drawn.
            Dim IsDwn As Boolean = TypePosIzo.ToUpper() = "снизу".ToUpper()
            Dim IsUp As Boolean = TypePosIzo.ToUpper() = "сверху".ToUpper()

            ' Slab thickness is only worked out for a layer below the pipe. It is subtracted later
            ' only if trb.IsDwnTp is set.
            If trb.Plita IsNot Nothing And IsDwn = True Then IsPlitaDwn = (trb.Plita.HP * HMs) / 1000.0
            Dim hpodsw As Double
            ' Any failure while reading heights or drawing is swallowed. In that case the layer is
            ' simply not drawn for this segment.
            Try
                ' Heights are read at the two inner edges, so a sloped segment gives a sloped
                ' layer.
                Dim hl As Double = trb.AXE.pGetCurrentH(trb.AXE.x + _LX, False).H1.H * HMs
                Dim hr As Double = trb.AXE.pGetCurrentH(trb.AXE.base.x - _RX, False).H1.H * HMs
                Dim ikm As Double = otsHP / 1000.0 * HMs
                ' Below the pipe, the top of the layer is lowered by the podsypka thickness, then
                ' the slab if present, then the vertical gap. The layer then hangs hh below that
                ' point.
                If IsDwn = True Then
                    If trb.Podsypka > 0 Then
                        hpodsw = (trb.Podsypka / 1000.0 * HMs)
                        hl -= hpodsw
                        hr -= hpodsw
                    End If
                    If trb.IsDwnTp = True Then
                        hl -= IsPlitaDwn
                        hr -= IsPlitaDwn
                    End If
                    hl -= ikm
                    hr -= ikm

                    ' Points run top-left, bottom-left, bottom-right, top-right. Drawing is
                    ' skipped when Fmain_ is Nothing.
                    Dim lineDw As New piket(xl, hl, Nothing, Nothing, Nothing, Nothing, "")
                    lineDw.Add(New piket(xl, hl - hh, Nothing, Nothing, Nothing, Nothing, ""))
                    lineDw.Add(New piket(xr, hr - hh, Nothing, Nothing, Nothing, Nothing, ""))
                    lineDw.Add(New piket(xr, hr, Nothing, Nothing, Nothing, Nothing, ""))
                    If Fmain_ IsNot Nothing Then
                        Call Fmain_._DrawStrihovkaPolygon(lineDw, Drawing2D.HatchStyle.DiagonalCross, gr, 0, False, False)
                        Call Fmain_._DrawPolyLine(lineDw, 0, gr)
                    End If
                End If
                ' Above the pipe, the layer starts at the edge height plus the gap plus the
                ' project diameter, and rises by hh.
                If IsUp = True Then
                    hl += ikm
                    hr += ikm
                    ' The project diameter is in millimetres and is converted with the same
                    ' vertical scale as the heights.
                    Dim hp As Double = trb.GetProjectDia() / 1000.0 * HMs
                    Dim lineUP As New piket(xl, hl + hp, Nothing, Nothing, Nothing, Nothing, "")
                    lineUP.Add(New piket(xl, hl + hp + hh, Nothing, Nothing, Nothing, Nothing, ""))
                    lineUP.Add(New piket(xr, hr + hp + hh, Nothing, Nothing, Nothing, Nothing, ""))
                    lineUP.Add(New piket(xr, hr + hp, Nothing, Nothing, Nothing, Nothing, ""))
                    If Fmain_ IsNot Nothing Then
                        Call Fmain_._DrawStrihovkaPolygon(lineUP, Drawing2D.HatchStyle.DiagonalCross, gr, 0, False, False)
                        Call Fmain_._DrawPolyLine(lineUP, 0, gr)
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub

#Region " --- OVERRIDE FThis Method's  ---"
        ''' <summary>
        ''' An empty string keeps the collapsed row of the expandable property in the grid free of
        ''' the type name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""

        End Function

#End Region

#Region " --- OTHER Method's  ---"
        ''' <summary>
        ''' Only the grid's display is refreshed. No geometry is recalculated here.
        ''' </summary>
        Private Sub RefreshDia()
            If Fmain_ IsNot Nothing Then Fmain_.PropObj.Refresh()
        End Sub

#End Region

        '----------- New()
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets the segment bounds directly. Offsets stay zero and _W stays zero, so WP reports the
        ''' full segment length in millimetres.
        ''' </summary>
        Public Sub New(ByVal x1 As Double, ByVal x2 As Double)
            PX1 = x1
            PX2 = x2
        End Sub
    End Class

    ''' <summary>
    ''' Saved placement of a label for one route point. It is keyed by IDCOMM together with its plan
    ''' position, and carries x/y offsets, label text, a mode value and a text shift.
    ''' </summary>
    <Serializable()>
    Public Class profil_per_offset
        <Xml.Serialization.XmlIgnore()> Private _IDCOMM As String
        <Xml.Serialization.XmlIgnore()> Private _PlanPos As Point3d
        <Xml.Serialization.XmlIgnore()> Private _offx As Double
        <Xml.Serialization.XmlIgnore()> Private _offy As Double
        <Xml.Serialization.XmlIgnore()> Private _prVin As String
        <Xml.Serialization.XmlIgnore()> Private _posPrVin As Point3d
        <Xml.Serialization.XmlIgnore()> Private _modePrVin As Integer
        <Xml.Serialization.XmlIgnore()> Private _offYText As Integer

        Public Property IDCOMM() As String
            Get
                Return _IDCOMM
            End Get

            Set(ByVal value As String)
                _IDCOMM = value
            End Set
        End Property
        Public Property offX() As Double
            Get
                Return _offx
            End Get
            Set(ByVal value As Double)
                _offx = value
            End Set
        End Property
        Public Property PlanPos() As Point3d
            Get
                Return _PlanPos
            End Get
            Set(ByVal value As Point3d)
                _PlanPos = value
            End Set
        End Property
        Public Property offY() As Double
            Get
                Return _offy
            End Get
            Set(ByVal value As Double)
                _offy = value
            End Set
        End Property
        Public Property profVinoska() As String
            Get
                Return _prVin
            End Get
            Set(ByVal value As String)
                _prVin = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> Public Property offsetVin() As Point3d
            Get
                Return _posPrVin
            End Get
            Set(ByVal value As Point3d)
                _posPrVin = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> Public Property modePrVin() As Integer
            Get
                Return _modePrVin
            End Get
            Set(ByVal value As Integer)
                _modePrVin = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)> Public Property OffYtext() As Integer
            Get
                Return _offYText
            End Get
            Set(ByVal value As Integer)
                _offYText = value
            End Set
        End Property

        ''' <summary>
        ''' Serialises this single item with XmlSerializer into an in-memory string, using invariant
        ''' culture so numbers always use a dot.
        ''' </summary>
        Public Function _ToxmlString() As String
            Dim xs = New XmlSerializer(GetType(profil_per_offset))
            Dim sb = New System.Text.StringBuilder()
            Dim writer = New System.IO.StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
            xs.Serialize(writer, Me)
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Typed list of label offsets built on CollectionBase.
    ''' </summary>
    <Serializable()>
    Public Class CLSOFFSETS
        Inherits CollectionBase

        Public Function FindById(ByVal id As String, ByVal posPlan As Point3d) As profil_per_offset


            ' Late-bound query over the list. An item matches when IDCOMM is equal and x, y and z
            ' agree after rounding to 3 decimals, so positions that differ by float noise still
            ' match. The query is deferred and only runs inside the Try below.
            Dim source As IEnumerable(Of Object) = From profil_per_offset In Cast(Of Object)() Where profil_per_offset.IDCOMM = id And Math.Round(posPlan.x, 3) = Math.Round(profil_per_offset.PlanPos.x, 3) And Math.Round(posPlan.y, 3) = Math.Round(profil_per_offset.PlanPos.y, 3) And System.Math.Round(posPlan.z, 3) = Math.Round(profil_per_offset.planpos.z, 3)
            Try
                ' Returns the first match. It returns Nothing when there is no match or when
                ' evaluating the query throws.
                Return source(0)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Sub Add(ByVal item As profil_per_offset)
            ' CollectionBase rejects Nothing items by throwing. That error is ignored here, so
            ' adding Nothing does nothing.
            On Error Resume Next
            List.Add(item)
        End Sub
        Public Sub Insert(ByVal index As Integer, ByVal val As profil_per_offset)
            List.Insert(index, val)
        End Sub
        ''' <summary>
        ''' An out-of-range index throws ArgumentOutOfRangeException instead of being ignored.
        ''' </summary>
        Public Sub Remove(ByVal Index As Integer)
            'Проверка корректности индекса
            If Index > Count - 1 Or Index < 0 Then
                Throw New ArgumentOutOfRangeException("Index", "Индекс вне диапазона")
            Else
                'Удаление элемента
                List.RemoveAt(Index)
            End If
        End Sub

        Default Public Property Item(ByVal index As Integer) As profil_per_offset
            Get
                Try
                    ' A bad index returns Nothing instead of throwing. The setter below has no
                    ' such guard.
                    If List(index) IsNot Nothing Then Return List(index) Else Return Nothing
                Catch ex As Exception
                    Return Nothing
                End Try

            End Get
            Set(ByVal value As profil_per_offset)
                List(index) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Title-block stamp. The numbered DisplayName prefixes keep the fields in a fixed order in the
    ''' property grid, and Name identifies the stamp in osnStamps.FindByName.
    ''' </summary>
    <Serializable()>
    Public Class OsnStamp
        Inherits sys_filter_propertyBase
        Public Sub New()
            ' Every new stamp starts with this default name, so FindByName returns the first of
            ' several unrenamed stamps.
            _N = "основной штамп"
        End Sub
        Private _N As String
        <System.ComponentModel.Description("Имя штампа"), System.ComponentModel.DisplayName(" Имя")> Public Property Name() As String
            Get
                Return _N
            End Get
            Set(ByVal value As String)
                _N = value
            End Set
        End Property

        Private _f1 As String
        <System.ComponentModel.DisplayName("01.Разработал:")>
        Public Property f1 As String
            Get
                Return _f1
            End Get
            Set(ByVal value As String)
                _f1 = value
            End Set
        End Property
        Private _f2 As String
        <System.ComponentModel.DisplayName("02.Проверил:")>
        Public Property f2 As String
            Get
                Return _f2
            End Get
            Set(ByVal value As String)
                _f2 = value
            End Set
        End Property

        Private _f3 As String
        <System.ComponentModel.DisplayName("03.Утвердил:")>
        Public Property f3 As String
            Get
                Return _f3
            End Get
            Set(ByVal value As String)
                _f3 = value
            End Set
        End Property

        Private _f4 As String
        <System.ComponentModel.DisplayName("04.Нач.отдела(ГИП):")>
        Public Property f4 As String
            Get
                Return _f4
            End Get
            Set(ByVal value As String)
                _f4 = value
            End Set
        End Property

        Private _f5 As String
        <System.ComponentModel.DisplayName("05.Норма контроль:")>
        Public Property f5 As String
            Get
                Return _f5
            End Get
            Set(ByVal value As String)
                _f5 = value
            End Set
        End Property

        Private _A As String
        <System.ComponentModel.DisplayName("06.Номер документа:")>
        Public Property A As String
            Get
                Return _A
            End Get
            Set(ByVal value As String)
                _A = value
            End Set
        End Property

        Private _B As String
        <System.ComponentModel.DisplayName("07.Объект:")>
        Public Property B As String
            Get
                Return _B
            End Get
            Set(ByVal value As String)
                _B = value
            End Set
        End Property

        Private _C As String
        <System.ComponentModel.DisplayName("08.Название технолг.:")>
        Public Property Cf As String
            Get
                Return _C
            End Get
            Set(ByVal value As String)
                _C = value
            End Set
        End Property

        Private _D As String
        <System.ComponentModel.DisplayName("09.Название чертежа:")>
        Public Property D As String
            Get
                Return _D
            End Get
            Set(ByVal value As String)
                _D = value
            End Set
        End Property

        Private _S As String
        <System.ComponentModel.DisplayName("10.Стадия:")>
        Public Property Stadition As String
            Get
                Return _S
            End Get
            Set(ByVal value As String)
                _S = value
            End Set
        End Property

        Private _L As String
        <System.ComponentModel.DisplayName("11.Лист:")>
        Public Property L As String
            Get
                Return _L
            End Get
            Set(ByVal value As String)
                _L = value
            End Set
        End Property

        Private _LL As String
        <System.ComponentModel.DisplayName("12.Листов:")>
        Public Property LL As String
            Get
                Return _LL
            End Get
            Set(ByVal value As String)
                _LL = value
            End Set
        End Property

        Private _Firma As String
        <System.ComponentModel.DisplayName("13.Организация:")>
        Public Property Firma As String
            Get
                Return _Firma
            End Get
            Set(ByVal value As String)
                _Firma = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Stamp list that is saved as XML to the RESOURCES folder and rebuilt with FromXmlString.
    ''' </summary>
    <Serializable()>
    Public Class osnStamps
        Inherits CollectionBase
        Public Sub New()

        End Sub
        Public Sub Add(ByVal item As OsnStamp)
            ' As in CLSOFFSETS.Add, adding Nothing is silently ignored.
            On Error Resume Next
            List.Add(item)
        End Sub


        Public Sub Insert(ByVal index As Integer, ByVal val As OsnStamp)
            List.Insert(index, val)
        End Sub

        ''' <summary>
        ''' Returns the first stamp whose Name equals the argument, or Nothing if none matches or
        ''' the query fails.
        ''' </summary>
        Public Function FindByName(ByVal Name As String) As OsnStamp
            'проверка по имени
            Dim source As IEnumerable(Of Object) = From OsnStamp In Cast(Of Object)() Where OsnStamp.Name = Name
            Try
                Return source(0)
            Catch
                Return Nothing
            End Try

        End Function

        Public Sub Remove(ByVal Index As Integer)
            'Проверка корректности индекса
            If Index > Count - 1 Or Index < 0 Then
                Throw New ArgumentOutOfRangeException("Index", "Индекс вне диапазона")
            Else
                'Удаление элемента
                List.RemoveAt(Index)
            End If
        End Sub

        Default Public Property Item(ByVal index As Integer) As OsnStamp
            Get
                ' On a bad index the Return is skipped and the getter yields Nothing.
                On Error Resume Next
                Return List(index)
            End Get
            Set(ByVal value As OsnStamp)
                List(index) = value
            End Set
        End Property
        ''' <summary>
        ''' Writes the whole list to psm_sht.xml in Windows-1251. A write failure is reported in a
        ''' message box and not rethrown.
        ''' </summary>
        Public Sub Save()
            Dim File As String = sys_GetAppPathWork(True) & "\RESOURCES\psm_sht.xml"
            Try
                System.IO.File.WriteAllText(File, Me._ToxmlString, System.Text.Encoding.GetEncoding(1251))
            Catch ex As Exception
                psm_Msg_Box("Ошибка записи данных в файл " & File & "." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ПС Профиль")
            End Try

        End Sub
        ''' <summary>
        ''' Serialises the whole collection in the same way as profil_per_offset._ToxmlString.
        ''' </summary>
        Protected Function _ToxmlString() As String
            Dim xs As New XmlSerializer(GetType(osnStamps))
            Dim sb As New System.Text.StringBuilder()
            Dim writer As New System.IO.StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture)
            xs.Serialize(writer, Me)
            Return sb.ToString()
        End Function
        ''' <summary>
        ''' Inverse of _ToxmlString. It returns Nothing for empty, malformed or incompatible XML
        ''' instead of throwing.
        ''' </summary>
        Public Shared Function FromXmlString(ByVal xmlStr As String) As osnStamps
            Try
                Dim xs As New XmlSerializer(GetType(osnStamps))
                Dim reader As New System.IO.StringReader(xmlStr)
                Try
                    Return DirectCast(xs.Deserialize(reader), osnStamps)
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Holds one region outline per route, built for a given working radius.
    ''' </summary>
    Public Class WorkZone
        ''' <summary>
        ''' Outlines accumulate here in route order.
        ''' </summary>
        Public wzItems As arrPikets

        Public Sub New()
            wzItems = New arrPikets
        End Sub

        ''' <summary>
        ''' Does nothing when PrTrasses is Nothing. Otherwise it asks each route for its region at
        ''' radius workR.
        ''' </summary>
        Public Sub UpdateZones(ByVal workR As Double)
            If PrTrasses Is Nothing Then Exit Sub
            Dim trls As Trasses = PrTrasses
            For i As Integer = 0 To trls.Count - 1
                Dim pk As piket = trls.Item(i).GET_REGION_W(workR)
                ' Results are appended without clearing first, so each call adds another full set
                ' of outlines.
                wzItems.Add(pk)
            Next
            trls = Nothing
        End Sub

    End Class


End Namespace
