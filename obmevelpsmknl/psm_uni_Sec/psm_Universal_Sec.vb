Imports System.ComponentModel
Imports System.Xml.Serialization
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.sys_prFilter

Namespace psm_uni_Sec

    ''' <summary>
    ''' A cross-section of a network: up to six pipes side by side (Truba6 on the left ... Truba1 on
    ''' the right, uTCount of them in use), laid in ground, in a filled or an open channel, on FBS
    ''' blocks at the surface or in a collector. Sizes are in millimetres; heights of pipes are
    ''' counted from the bottom of the lowest pipe (from the floor in an open channel or on blocks).
    ''' The library (Libs.Secs) keeps sections in XML.
    ''' </summary>
    <Serializable()>
    Public Class psm_Universal_Sec
        Inherits sys_filter_propertyBase

        Public Sub New()
            _Truba1 = New SecTruba(1, Me)
            _Truba2 = New SecTruba(2, Me)
            _Truba3 = New SecTruba(3, Me)
            _Truba4 = New SecTruba(4, Me)
            _Truba5 = New SecTruba(5, Me)
            _Truba6 = New SecTruba(6, Me)
            _GKanal = New SecKanal(Me)
        End Sub

        Public Sub New(ByVal newName As String)
            Me.New()
            Name = newName
        End Sub

#Region "Data"
        <Category(" Общие"), DisplayName("Имя"), Description("Имя конструкции поперечного сечения")>
        Public Property Name As String = ""

        <Category(" Общие"), DisplayName("Тип прокладки"), Description("Способ прокладки труб сечения"),
         TypeConverter(GetType(DynamicPropertyList))>
        Public Property SecType As String = TP_GRUNT

        <Category(" Общие"), DisplayName("Кол-во труб"), Description("Количество труб в сечении"),
         TypeConverter(GetType(DynamicPropertyList))>
        Public Property uTCount As String = "1"

        <Category(" Общие"), DisplayName("Задающая нить"), Description("Номер трубы, по оси которой строится профиль (1 - крайняя справа)"),
         TypeConverter(GetType(DynamicPropertyList))>
        Public Property MainNumberTrub As Integer = 1

        <Category(" Общие"), DisplayName("Симметрично"), Description("Крайние расстояния слева и справа равны"),
         TypeConverter(GetType(DynamicPropertyList))>
        Public Property Simetric As String = "Нет"

        <Category("Оформление"), DisplayName("Масштаб"), Description("Масштаб вывода сечения на чертеж"),
         TypeConverter(GetType(DynamicPropertyList)), XmlIgnore()>
        Public Property masOutShow As String
            Get
                Return "1:" & masOut
            End Get
            Set(ByVal value As String)
                Dim s() As String = value.Split(":")
                If s.Length = 2 AndAlso IsNumeric(s(1)) Then masOut = CInt(s(1))
            End Set
        End Property

        ''' <summary>Scale denominator of the drawn section, 20 for 1:20.</summary>
        <Browsable(False)>
        Public Property masOut As Integer = 20

        <Category("Геометрия"), DisplayName("Снизу"), Description("Расстояние от низа труб до дна траншеи или канала, мм.")>
        Public Property Niz As Integer = 100

        <Category("Геометрия"), DisplayName("Сверху"), Description("Расстояние от верха труб до перекрытия канала или верха подсыпки, мм.")>
        Public Property Verh As Integer = 200

        <Category("Геометрия"), DisplayName("Засыпка в канале"), Description("Высота песчаной засыпки над трубами в засыпном канале, мм.")>
        Public Property InHeight As Integer = 0

        <Category("Геометрия"), DisplayName("Угол откоса"), Description("Угол наклона стенок траншеи к горизонту, градусы (90 - вертикальные стенки)")>
        Public Property StenUgol As Double = 90

        <Category("Основание"), DisplayName("Тип основания"), TypeConverter(GetType(DynamicPropertyList))>
        Public Property TOSN As String = "песок"

        <Category("Основание"), DisplayName("Основание"), Description("Слои подготовки под трубами или каналом")>
        Public Property Osnovanie As OsnGabarit = New OsnGabarit

        <Category("Оформление"), DisplayName("ТУ"), Description("Технические условия (строки разделены знаком @)"),
         Editor(GetType(myClassEditor), GetType(Drawing.Design.UITypeEditor))>
        Public Property GTU As String = ""

        <Category("Канал"), DisplayName("Канал")>
        Public Property GKanal As SecKanal
            Get
                If _GKanal IsNot Nothing Then _GKanal.SetMySec(Me)
                Return _GKanal
            End Get
            Set(ByVal value As SecKanal)
                _GKanal = value
            End Set
        End Property
        Private _GKanal As SecKanal

        <Category("Геометрия"), DisplayName("Блоки ФБС")>
        Public Property BlockFBS As FBS = New FBS

        ' The pipe getters bind the pipe and its distances to this section: the links are not kept in XML.
        <Category("Трубы"), DisplayName("Труба 1")> Public Property Truba1 As SecTruba
            Get
                Return Bind(_Truba1)
            End Get
            Set(ByVal value As SecTruba)
                _Truba1 = value
            End Set
        End Property
        <Category("Трубы"), DisplayName("Труба 2")> Public Property Truba2 As SecTruba
            Get
                Return Bind(_Truba2)
            End Get
            Set(ByVal value As SecTruba)
                _Truba2 = value
            End Set
        End Property
        <Category("Трубы"), DisplayName("Труба 3")> Public Property Truba3 As SecTruba
            Get
                Return Bind(_Truba3)
            End Get
            Set(ByVal value As SecTruba)
                _Truba3 = value
            End Set
        End Property
        <Category("Трубы"), DisplayName("Труба 4")> Public Property Truba4 As SecTruba
            Get
                Return Bind(_Truba4)
            End Get
            Set(ByVal value As SecTruba)
                _Truba4 = value
            End Set
        End Property
        <Category("Трубы"), DisplayName("Труба 5")> Public Property Truba5 As SecTruba
            Get
                Return Bind(_Truba5)
            End Get
            Set(ByVal value As SecTruba)
                _Truba5 = value
            End Set
        End Property
        <Category("Трубы"), DisplayName("Труба 6")> Public Property Truba6 As SecTruba
            Get
                Return Bind(_Truba6)
            End Get
            Set(ByVal value As SecTruba)
                _Truba6 = value
            End Set
        End Property
        Private _Truba1, _Truba2, _Truba3, _Truba4, _Truba5, _Truba6 As SecTruba

        Private Function Bind(ByVal t As SecTruba) As SecTruba
            If t IsNot Nothing AndAlso t.MySec IsNot Me Then
                t.MySec = Me
                If t.DIST IsNot Nothing Then t.DIST.SET_PARAM(t, "dst", Me)
                If t.DIST_AXE IsNot Nothing Then t.DIST_AXE.SET_PARAM(t, "axe", Me)
            End If
            Return t
        End Function

#End Region

#Region "Laying type"
        Public Function SecTypes() As sValues
            Return New sValues(TP_GRUNT, TP_KAN_ZP, TP_KAN_OP, TP_POV_OP, TP_KOL_CIR, TP_KOL_REC, TP_KAB_LINE)
        End Function
        Public Function Log_Grunt() As Boolean
            Return SecType = TP_GRUNT
        End Function
        Public Function Log_KanZap() As Boolean
            Return SecType = TP_KAN_ZP
        End Function
        Public Function Log_KanOp() As Boolean
            Return SecType = TP_KAN_OP
        End Function
        Public Function Log_Pov() As Boolean
            Return SecType = TP_POV_OP
        End Function
        ''' <summary>A filled or an open channel; collectors are not counted.</summary>
        Public Function Log_AnyKanal() As Boolean
            Return Log_KanZap() Or Log_KanOp()
        End Function
        ''' <summary>Pipes lie on the bottom: in ground or in a filled channel.</summary>
        Public Function Log_KanZapOrGrunt() As Boolean
            Return Log_KanZap() Or Log_Grunt()
        End Function
        Public Function isKollektor() As Boolean
            Return SecType = TP_KOL_CIR Or SecType = TP_KOL_REC
        End Function
        Public Function Log_Koll_Round() As Boolean
            Return SecType = TP_KOL_CIR
        End Function
#End Region

#Region "Pipes"
        ''' <summary>Number of pipes in use, 1 to 6.</summary>
        Private Function Count() As Integer
            Dim n As Integer = 1
            If IsNumeric(uTCount) Then n = CInt(uTCount)
            Return Math.Max(1, Math.Min(6, n))
        End Function

        Private Function TrubaByNum(ByVal n As Integer) As SecTruba
            Select Case n
                Case 1 : Return Truba1
                Case 2 : Return Truba2
                Case 3 : Return Truba3
                Case 4 : Return Truba4
                Case 5 : Return Truba5
                Case 6 : Return Truba6
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' The pipes in use from left to right: Truba(uTCount) first, Truba1 last.
        ''' </summary>
        Public Function GetArrayTrub() As SecTruba()
            Dim n As Integer = Count()
            Dim res(n - 1) As SecTruba
            For i As Integer = 0 To n - 1
                res(i) = TrubaByNum(n - i)
            Next
            Return res
        End Function

        ''' <summary>The pipe left of trb (its PrevTrb) is in use.</summary>
        Public Function GetVisiblePrev(ByVal trb As SecTruba) As Boolean
            Return trb IsNot Nothing AndAlso trb.Num >= 1 AndAlso trb.Num < Count()
        End Function
        ''' <summary>The pipe right of trb (its NextTrb) is in use.</summary>
        Public Function GetVisibleNext(ByVal trb As SecTruba) As Boolean
            Return trb IsNot Nothing AndAlso trb.Num > 1 AndAlso trb.Num <= Count()
        End Function

        ''' <summary>Numbers of the pipes in use, the choice for MainNumberTrub.</summary>
        Public Function GetVisibleList() As List(Of String)
            Dim l As New List(Of String)
            For i As Integer = 1 To Count()
                l.Add(i.ToString)
            Next
            Return l
        End Function

        Friend Function MainTruba() As SecTruba
            Dim n As Integer = MainNumberTrub
            If n < 1 Or n > Count() Then n = 1
            Return TrubaByNum(n)
        End Function

        ''' <summary>Number of the pipe with the largest diameter (the first of equal ones).</summary>
        Public Function Get_DEFAULT_NumberTrubMAXD() As Integer
            Dim res As Integer = 1
            Dim d As Integer = Integer.MinValue
            For n As Integer = 1 To Count()
                If TrubaByNum(n).trbD(0) > d Then d = TrubaByNum(n).trbD(0) : res = n
            Next
            Return res
        End Function

        ''' <summary>Largest pipe diameter in use, mm.</summary>
        <Browsable(False)> Public ReadOnly Property MaxD As Integer
            Get
                Dim d As Integer = 0
                For Each t As SecTruba In GetArrayTrub()
                    d = Math.Max(d, t.trbD(0))
                Next
                Return d
            End Get
        End Property

        ''' <summary>Largest outer diameter (insulation or casing) in use, mm.</summary>
        Public Function GetMaxDia() As Integer
            Dim d As Integer = 0
            For Each t As SecTruba In GetArrayTrub()
                d = Math.Max(d, t.trbD(1))
            Next
            Return d
        End Function

        Public Function GetMain_FUT_DIA() As Integer
            Return MainTruba().FUT_DIAMETR
        End Function

        ''' <summary>Height of a pipe's axis above the base of the section, mm.</summary>
        Friend Function AxeY(ByVal t As SecTruba) As Double
            If Log_KanZapOrGrunt() And Not Log_Pov() Then Return t.trbD(1) / 2
            Return t.DIST_AXE.Bottom
        End Function

        ''' <summary>Top of the highest pipe above the base of the section, m.</summary>
        Public Function GetverhTRB() As Double
            Dim h As Double = 0
            For Each t As SecTruba In GetArrayTrub()
                h = Math.Max(h, AxeY(t) + t.trbD(1) / 2)
            Next
            Return h / 1000
        End Function

        ''' <summary>
        ''' Casing offsets against the main pipe, mm: H1 how far the lowest casing bottom lies below
        ''' the main pipe's outer bottom (0 or less), H2 how far the highest casing top lies above its
        ''' outer top (0 or more).
        ''' </summary>
        Public Function GetMinMaxOffsetFut() As psm_Kernel.piket
            Dim m As SecTruba = MainTruba()
            Dim mBot As Double = AxeY(m) - m.trbD(1) / 2, mTop As Double = AxeY(m) + m.trbD(1) / 2
            Dim lo As Double = 0, hi As Double = 0
            For Each t As SecTruba In GetArrayTrub()
                If t.FUT_DIAMETR > 0 Then
                    lo = Math.Min(lo, AxeY(t) - t.FUT_DIAMETR / 2 - mBot)
                    hi = Math.Max(hi, AxeY(t) + t.FUT_DIAMETR / 2 - mTop)
                End If
            Next
            Return New psm_Kernel.piket(0, 0, New psm_Kernel.descrH(lo), New psm_Kernel.descrH(hi))
        End Function

        ''' <summary>Diameters of the pipes in use, each after the prefix, joined by "+": "d=219+d=159".</summary>
        Public Function Get_Sec_Specif(ByVal prefix As String) As String
            Dim s As New List(Of String)
            For Each t As SecTruba In GetArrayTrub()
                s.Add(prefix & t.trbD(0))
            Next
            Return String.Join("+", s)
        End Function

        ''' <summary>A line for the section list of a route: name, laying, pipes and where it is used.</summary>
        Public Function USER_DECRIPTION_SEC(ByVal where As String) As String
            Return Name & vbTab & SecType & vbTab & Get_Sec_Specif("d=") & vbTab & where
        End Function
#End Region

#Region "Sizes"
        ''' <summary>
        ''' Inner width of the section, mm, plus add: from the left edge past the first pipe's left
        ''' distance and every pipe's right distance; a round collector gives its diameter.
        ''' </summary>
        Public Function GetKanW(ByVal add As Double) As Double
            If Log_Koll_Round() Then Return GKanal.Koll_Diametr + add
            Dim tr() As SecTruba = GetArrayTrub()
            Dim w As Double = tr(0).DIST_AXE.Left
            For Each t As SecTruba In tr
                w += t.DIST_AXE.Right
            Next
            Return w + add
        End Function

        ''' <summary>
        ''' Space below the main pipe down to the bottom, mm: Niz for pipes lying on the bottom, the
        ''' main pipe's support height on supports.
        ''' </summary>
        Public Function Fniz() As Integer
            If Log_KanOp() Or Log_Pov() Then Return MainTruba().DIST.Bottom
            Return Niz
        End Function

        ''' <summary>
        ''' Space above the pipes up to the cover, mm. fromMain counts it from the main pipe's top, so
        ''' a higher pipe beside it adds its difference.
        ''' </summary>
        Public Function Fverh(ByVal fromMain As Boolean) As Integer
            If Not fromMain Then Return Verh
            Dim m As SecTruba = MainTruba()
            Return CInt(Verh + GetverhTRB() * 1000 - (AxeY(m) + m.trbD(1) / 2))
        End Function

        ''' <summary>Sand bed area under the pipes or the channel across the section, m².</summary>
        <Browsable(False)> Public ReadOnly Property S_pesok_osnovanie As Double
            Get
                Dim w As Double = GetKanW(0) + 2 * CDbl(Osnovanie.w)
                If Log_AnyKanal() Then w += 2 * CDbl(GKanal.Kw)
                Return w * Osnovanie.hpesok / 1000000.0
            End Get
        End Property

        ''' <summary>
        ''' Axis of the waterproofing strip of width wg round the outside of a channel, in section
        ''' millimetres divided by km: up the left wall, along the bottom, up the right wall, as high as
        ''' GKanal.HiGidro (0 = the whole wall).
        ''' </summary>
        Public Function Set_gidroIzol_Axis(ByVal km As Double, ByVal wg As Integer) As psm_Kernel.arrPikets
            Dim res As New psm_Kernel.arrPikets
            If Not Log_AnyKanal() Then Return res
            Dim w As Double = GetKanW(0)
            If GKanal.isVisInW Then w = GKanal.InW
            Dim kw As Double = CDbl(GKanal.Kw), kpol As Double = CDbl(GKanal.KHpol)
            Dim yBot As Double = If(Log_KanOp(), 0, -Fniz()) - kpol - wg / 2
            Dim yTop As Double
            If Log_KanOp() Then
                yTop = GetverhTRB() * 1000 + Fverh(False)
            Else
                yTop = GetMaxDia() + Fverh(False)
            End If
            If GKanal.HiGidro > 0 Then yTop = Math.Min(yTop, yBot + GKanal.HiGidro)
            Dim xl As Double = -kw - wg / 2, xr As Double = w + kw + wg / 2
            res.Add(New psm_Kernel.piket(xl / km, yTop / km))
            res.Add(New psm_Kernel.piket(xl / km, yBot / km))
            res.Add(New psm_Kernel.piket(xr / km, yBot / km))
            res.Add(New psm_Kernel.piket(xr / km, yTop / km))
            Return res
        End Function

        ''' <summary>Width of the construction in plan, mm: inside, walls and base ledges.</summary>
        <Browsable(False)> Public ReadOnly Property PLAN_W As Double
            Get
                Dim w As Double = GetKanW(0) + 2 * CDbl(Osnovanie.w)
                If Log_AnyKanal() Then w += 2 * CDbl(GKanal.Kw)
                Return w
            End Get
        End Property

        ''' <summary>
        ''' The drawn section with a margin of 0.5 m, in metres: low corner with the high corner in
        ''' base. Fits the picture of the main panel.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property Range As psm_Kernel.piket
            Get
                Dim kw As Double = If(Log_AnyKanal(), CDbl(GKanal.Kw), 0)
                Dim left As Double = -(kw + CDbl(Osnovanie.w)) / 1000 - 0.5
                Dim right As Double = (GetKanW(0) + kw + CDbl(Osnovanie.w)) / 1000 + 0.5
                Dim kpol As Double = If(Log_AnyKanal(), CDbl(GKanal.KHpol), 0)
                Dim bottom As Double = -(Fniz() + kpol + Osnovanie.gH) / 1000 - 0.5
                Dim top As Double = GetverhTRB() + (Fverh(False) + If(Log_AnyKanal(), GKanal.kHPER.h1, 0)) / 1000 + 0.5
                If Log_Pov() Then bottom = Math.Min(bottom, -(BlockFBS.h1 + BlockFBS.h2) / 1000 - 0.6)
                Return New psm_Kernel.piket(left, bottom, Nothing, Nothing, New psm_Kernel.piket(right, top))
            End Get
        End Property

        ''' <summary>Title written over the section on the drawing.</summary>
        <Browsable(False), XmlIgnore()> Public Property SHeader As String = ""
#End Region

#Region "Copy and XML"
        Public Function XmlToString() As String
            Dim ser As New XmlSerializer(GetType(psm_Universal_Sec))
            Dim sw As New IO.StringWriter(New Text.StringBuilder, Globalization.CultureInfo.InvariantCulture)
            ser.Serialize(sw, Me)
            Return sw.ToString
        End Function

        ''' <summary>A separate section with the same data (through XML).</summary>
        Public Function Copy() As psm_Universal_Sec
            Return psm_User.functions.Usec_Copy(Me)
        End Function
#End Region

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
