' SecKanal holds the editable properties of a transport-network channel, such as insulation,
' status, inner size, wall, floor, collector diameter and cover slab, for display in a filtered
' property grid. It works against an owning psm_Universal_Sec, which must be set before the
' inner-size logic can work. The inner width is either computed from the pipes' axis distances in
' GET_INNER_SIZE_KANAL, or typed in, in which case it spreads the spare width into the outer gaps
' of the first and last pipe. A typed inner height moves the section's Verh instead. The nested
' PER structure parses a slab description string into numbers, and the remaining classes are
' serializable catalogs of wells and pipe diameter lists, with ColodCatalog built from
' colon-separated text rows.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.sys_prFilter
Imports System.ComponentModel


Namespace Sec_Clsses
    'Канал транспортной сети
    <Serializable()> _
    <ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> Public Class SecKanal
        Inherits sys_filter_propertyBase
        ''' <summary>
        ''' Back-reference to the owning section. It is not written to XML, so after XML loading it
        ''' stays Nothing until the second constructor or SetMySec assigns it; every inner-size
        ''' calculation reads pipes through it.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public MySec As psm_uni_Sec.psm_Universal_Sec
        Public vgIzol As Integer = 30
        ''' <summary>
        ''' The NonSerialized fields here are skipped by binary serialization, so after such a load
        ''' they hold only their type defaults, not these initial values.
        ''' </summary>
        <NonSerialized()> Private _vSecGidro As Int32 = 0
        Dim _GidroYesNo As String = "Да"
        <NonSerialized()> Private _vSecStats As String = _SecStats.DefVal
        ''' <summary>
        ''' The default mode matches neither isVisInW nor isVisInH, so a new channel shows both
        ''' inner sizes as read-only and takes its width from the pipe distances.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Private _FixInSize As String = "привязать ширину и высоту"


        <Xml.Serialization.XmlIgnore()> Private _InW As Int32 = 0

        <Xml.Serialization.XmlIgnore()> Private _InН As Int32 = 0
        <NonSerialized()> Private _w As Integer = 200
        Private _Hpol As Integer = 250
        Dim _SPER As String = pPers.DefVal
        <NonSerialized()> <System.Xml.Serialization.XmlIgnore()> _
        Dim initPer As PER
        ''' <summary>
        ''' Field initializers run in declaration order, so _SPER already holds its default text
        ''' when it is parsed here; init fills initPer itself and returns a copy of it.
        ''' </summary>
        <NonSerialized()> <System.Xml.Serialization.XmlIgnore()> _
        Dim _HPER As PER = initPer.init(_SPER)


        ''' <summary>
        ''' Backs Koll_Diametr and is used as the collector's outer diameter, 2000 mm by default.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Dim _Koll_R As Integer = 2000

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(_mysec As psm_uni_Sec.psm_Universal_Sec)
            MyBase.New()
            MySec = _mysec
        End Sub
        ''' <summary>
        ''' Lets the owner attach itself after construction or deserialization, when the
        ''' parameterless constructor left MySec empty.
        ''' </summary>
        Public Sub SetMySec(_MyS As psm_uni_Sec.psm_Universal_Sec)
            MySec = _MyS
        End Sub

        ''' <summary>
        ''' The filter attribute ties this value to GidroYesNo holding "Да"; a value of 0 means the
        ''' insulation covers the whole wall height.
        ''' </summary>
        <DynamicPropertyFilter("GidroYesNo", "Да")> _
        <ComponentModel.DisplayName("Изоляция(высота)")> _
        <System.ComponentModel.Description("Высота гидроизоляции по стенкам канала сети, мм." _
                                       & "Если = 0, то по всей высоте стенки канала")> Public Property HiGidro() As Int32
            Get
                Return _vSecGidro
            End Get
            Set(ByVal value As Int32)
                _vSecGidro = value
            End Set
        End Property
        <TypeConverter(GetType(DynamicPropertyList))> _
        <ComponentModel.DisplayName("изоляция")> _
        <System.ComponentModel.Description("Высота гидроизоляции по стенкам канала сети, мм." _
                                      & "Если = 0, то по всей высоте стенки канала")> _
        Public Property GidroYesNo() As String
            Get
                Return _GidroYesNo
            End Get
            Set(ByVal value As String)
                _GidroYesNo = value
            End Set
        End Property
        ''' <summary>
        ''' Supplies the two status choices, and its DefVal gives the initial _vSecStats.
        ''' </summary>
        Function _SecStats() As sValues
            Return New sValues("Проектируемый", "Существующий")
        End Function
        <ComponentModel.DisplayName("Статус")> _
        <ComponentModel.TypeConverter(GetType(DynamicPropertyList))> _
        <System.ComponentModel.Description("Статус канала сети.")> Public Property secStatus() As String
            Get
                Return _vSecStats
            End Get
            Set(ByVal value As String)
                _vSecStats = value
            End Set
        End Property

        <TypeConverter(GetType(DynamicPropertyList))> _
        <ComponentModel.DisplayName(" Привязка размеров")> _
        <System.ComponentModel.Description("Способ привязки внутренних размеров канала к расстояниям между трубами." & _
                                    " Если установить значение ""не привязывать"", то внутренную высоту и ширину канала можно задать.")> _
        Public Property FixInSize() As String
            Get
                Return _FixInSize
            End Get
            Set(ByVal value As String)
                _FixInSize = value
                ' Changing the mode at once recomputes the bound width; a missing MySec or any
                ' other failure is swallowed, so the stored mode changes anyway.
                Try
                    GET_INNER_SIZE_KANAL(MySec)
                Catch ex As Exception

                End Try

            End Set
        End Property
        ''' <summary>
        ''' True when the width may be typed, that is when it is not bound; isVisInH mirrors this
        ''' for the height. These flags pick between the editable InW/InН and the read-only
        ''' sInW/sInН.
        ''' </summary>
        <Browsable(False)> Public ReadOnly Property isVisInW() As Boolean
            Get
                Return FixInSize = "не привязывать" Or FixInSize = "привязать по высоте"
            End Get
        End Property
        <Browsable(False)> Public ReadOnly Property isVisInH() As Boolean
            Get
                Return FixInSize = "не привязывать" Or FixInSize = "привязать по ширине"
            End Get
        End Property

        ''' <summary>
        ''' Returns the inner width and height as a point. Any exception returns (0, 0), and _InW is
        ''' left unchanged if the failure happens before the loop finishes.
        ''' </summary>
        Public Function GET_INNER_SIZE_KANAL(sec As psm_Universal_Sec) As psm_point2d

            Dim In_w As Integer = _InW
            Dim In_H As Integer = _InН

            Try
                With sec

                    ' This runs only when the width is bound. The width is every pipe's
                    ' DIST_AXE.Right plus DIST_AXE.Left of the first pipe, so Right 500, 600, 400
                    ' and first Left 300 give 1800. Height is never recomputed here; the stored
                    ' _InН is returned.
                    If Not (Me.isVisInW) Then
                        In_w = 0
                        Dim tsec() As SecTruba = .GetArrayTrub
                        ' The loop count comes from uTCount, not from the array length, so if
                        ' uTCount is larger than the array the index fails and the catch returns
                        ' (0, 0).
                        For i As Integer = 0 To .uTCount - 1
                            In_w = In_w + tsec(i).DIST_AXE.Right
                            If i = 0 Then
                                In_w = In_w + tsec(i).DIST_AXE.Left
                            End If
                        Next
                        _InW = In_w
                    End If


                End With

                Return New psm_point2d(In_w, In_H)

            Catch ex As Exception
                Return New psm_point2d(0, 0)
            End Try
        End Function
        <ComponentModel.Description("Ширина внутри канала, мм.")> _
        <ComponentModel.DisplayName("внутр. ширина")> _
        <DynamicPropertyFilter("isVisInW", "True")> _
        Public Property InW() As Int32
            Get
                Return _InW
            End Get
            Set(ByVal value As Int32)

                ' The new value is stored before the pipe update, so it is kept even if that
                ' update fails, for example when MySec is Nothing or there are no pipes.
                _InW = value
                Try
                    With MySec
                        ' The mode is read through the owning section's GKanal rather than this
                        ' instance's field.
                        Dim fsize As String = MySec.GKanal.FixInSize
                        If fsize = "не привязывать" Or _
                           fsize = "привязать по высоте" Then
                            Dim bokvn As Integer
                            Dim wcen As Integer = 0
                            Dim tsec() As SecTruba = MySec.GetArrayTrub
                            ' Core width wcen is each pipe's trbD(1, False) plus the DIST.Right
                            ' gap after every pipe except the last.
                            For i = 0 To tsec.Length - 1
                                wcen = wcen + tsec(i).trbD(1, False)
                                If i < tsec.Length - 1 Then
                                    wcen = wcen + tsec(i).DIST.Right
                                End If
                            Next
                            'боковая выемка в канале
                            bokvn = (_InW - wcen) \ 2
                            ' With pipes of 500 and 400 and a gap of 300 between them, wcen =
                            ' 1200; InW = 2000 gives 400 on each outer side. Integer division
                            ' drops an odd millimetre, so 2001 also gives 400, and an InW smaller
                            ' than wcen gives negative gaps.
                            tsec(0).DIST.Left = bokvn
                            tsec(tsec.Length - 1).DIST.Right = bokvn
                        End If
                    End With

                Catch ex As Exception
                End Try
            End Set
        End Property

        <ComponentModel.Description("Высота внутри канала, мм.")> _
        <ComponentModel.DisplayName("внутр. высота")> _
        <DynamicPropertyFilter("isVisInH", "True")> _
        Public Property InН() As Int32
            Get
                Return _InН
            End Get
            Set(ByVal value As Int32)
                _InН = value
                Try
                    With MySec
                        Dim fsize As String = MySec.GKanal.FixInSize
                        If fsize = "не привязывать" Or _
                           fsize = "привязать по ширине" Then
                            ' For example, InН = 1500 and a top level of 0.9 give Verh = 1500 −
                            ' 900 = 600, because the pipe level is multiplied by 1000 before
                            ' subtracting.
                            Dim verx_tr As Double = MySec.GetverhTRB 'берем верхнй уровень самой верхней трубы
                            MySec.Verh = _InН - verx_tr * 1000.0
                        End If
                    End With
                Catch ex As Exception
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Read-only mirrors of the same stored values, shown in the grid when the matching
        ''' visibility flag is False.
        ''' </summary>
        <ComponentModel.Description("Ширина внутри канала, мм.")> _
        <ComponentModel.DisplayName("внутр. ширина")> _
        <DynamicPropertyFilter("isVisInW", "False")> Public ReadOnly _
        Property sInW() As Int32
            Get
                Return _InW
            End Get
        End Property
        <ComponentModel.Description("Высота внутри канала, мм.")> _
        <ComponentModel.DisplayName("внутр. высота")> _
        <DynamicPropertyFilter("isVisInH", "False")> Public ReadOnly Property sInН() As Int32
            Get
                Return _InН
            End Get
        End Property

        <ComponentModel.DisplayName("Стенка")> _
        <ComponentModel.Description("Ширина стенки канала мм.")> _
        Public Property Kw() As String
            Get
                Return _w
            End Get
            Set(ByVal value As String)
                ' The size is exposed as text but stored as an Integer. Non-numeric input is
                ' silently ignored and the previous value kept, and numeric text is converted
                ' implicitly, rounding any fraction. KHpol works the same way.
                If IsNumeric(value) Then
                    _w = value
                End If
            End Set
        End Property
        <ComponentModel.DisplayName("Пол")> _
        <ComponentModel.Description("Высота пола канала, мм.")> Public Property KHpol() As String
            Get
                Return _Hpol
            End Get
            Set(ByVal value As String)
                If IsNumeric(value) Then
                    _Hpol = value
                End If
            End Set
        End Property
        <ComponentModel.Browsable(False)> _
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property IsCirKollektor() As Boolean
            Get
                ' True only when an owner is set and its SecType is exactly "Коллектор Круг.сеч.";
                ' it controls whether Koll_Diametr is shown.
                Return Not MySec Is Nothing AndAlso MySec.SecType = "Коллектор Круг.сеч."
            End Get
        End Property

        <ComponentModel.DisplayName("Диаметр коллектора, мм.")> _
        <ComponentModel.Description("Внешний диаметр сооружения коллектора, мм.")> _
        <DynamicPropertyFilter("IsCirKollektor", "True")> _
        Public Property Koll_Diametr() As Int32
            Get
                Return _Koll_R
            End Get
            Set(ByVal value As Int32)
                _Koll_R = value
            End Set
        End Property
        <ComponentModel.Browsable(False)> Public Property kHPER() As PER
            Get
                Return _HPER
            End Get
            Set(ByVal value As PER)
                ' The incoming PER's numbers are discarded: they are re-parsed from the current
                ' _SPER, so kHPER always matches the slab text in sHPER.
                _HPER = value.init(_SPER)
            End Set
        End Property
        <ComponentModel.TypeConverter(GetType(DynamicPropertyList))> _
        <ComponentModel.DisplayName("Перекрытие")> _
        <ComponentModel.Description("Список типовых плит перекрытия канала, мм.")> Public Property sHPER() As String
            Get
                Return _SPER
            End Get
            Set(ByVal value As String)
                ' The text is stored first because both the parse below and the kHPER setter read
                ' it; text without "(" and a ";" inside the parentheses makes PER.init throw.
                _SPER = value
                _HPER = initPer.init(value)
                kHPER = _HPER
            End Set
        End Property

        ''' <summary>
        ''' Each entry has the form "name (Ш=a:b; В=c:d)" or "name (Ш=a; В=c)", which is the format
        ''' PER.init expects.
        ''' </summary>
        Public Function pPers() As sValues
            Return New sValues("Без плиты (Ш=0; В=0)", _
                                   "КП-21 (Ш=2500:2100; В=240:190)", _
                                    "КП-25 (Ш=2900:2500; В=240:190)", _
                                    "КП-30 (Ш=3400:3000; В=260:210)", _
                                    "КП-36 (Ш=4000:3600; В=280:230)", _
                                    "КП-42 (Ш=4600:4200; В=300:250)", _
                                    "ДПО-14 (Ш=4800:4400; В=360:310)", _
                                    "ДПО-15 (Ш=5400:5000); В=450:400)", _
                                    "ВП-16-6 (Ш=1610; В=160)", _
                                    "ВП-19-6 (Ш=1910; В=160)", _
                                    "ВП-22-6 (Ш=2210; В=160)", _
                                    "ВП-25-12 (Ш=2520; В=220)", _
                                    "ВП-28-12 (Ш=2820; В=220)", _
                                    "ВП-31-12 (Ш=3130; В=260)", _
                                    "ВП-34-12 (Ш=3430; В=260)", _
                                    "ВП-37-12 (Ш=3740; В=320)", _
                                    "ВП-40-12 (Ш=4040; В=320)", _
                                    "ВП-43-12 (Ш=4300; В=360)", _
                                    "ВП-46-12 (Ш=4600; В=360)", _
                                    "ВП-55-6 (Ш=5500; В=400)", _
                                    "ВП-49-6 (Ш=4900; В=360)", _
                                    "В4B3 (Ш=750; В=60)", _
                                    "В6B3 (Ш=950; В=70)", _
                                    "В8B3 (Ш=1150; В=90)", _
                                    "В10B3 (Ш=1400; В=100)", _
                                    "В12B3 (Ш=1600; В=120)", _
                                    "В16B3 (Ш=2000; В=160)")
        End Function


        Public Overrides Function ToString() As String
            ' Produces "2x" followed by the wall, floor and slab text, e.g. "2x200;250;КП-21
            ' (Ш=2500:2100; В=240:190)".
            Return 2 & "x" & _w & ";" & _Hpol & ";" & _SPER
        End Function
        ''' <summary>
        ''' Holds two width numbers and two height numbers taken from a slab description; a second
        ''' number that is missing becomes 0.
        ''' </summary>
        Structure PER
            Public w0 As Integer
            Public w1 As Integer
            Public h0 As Integer
            Public h1 As Integer
            Function init(ByVal kHper As String) As PER
                ' "КП-21 (Ш=2500:2100; В=240:190)" becomes "2500:2100; 240:190" after these
                ' replacements, then splits into "2500:2100" and " 240:190". Every ")" is removed,
                ' so the extra bracket in the ДПО-15 entry does no harm.
                Dim strvls As String = kHper.Split("(")(1)
                strvls = Replace(strvls, ")", "")
                strvls = Replace(strvls, "Ш=", "")
                strvls = Replace(strvls, "В=", "")
                Dim strw As String = strvls.Split(";")(0)
                Dim strh As String = strvls.Split(";")(1)
                ' The first number of each pair goes to w1/h1; implicit conversion accepts the
                ' leading space in " 240".
                w1 = strw.Split(":")(0)
                h1 = strh.Split(":")(0)
                Try
                    ' A single-value entry such as "ВП-16-6 (Ш=1610; В=160)" has no second
                    ' element, so the index fails and w0 and h0 fall back to 0.
                    w0 = strw.Split(":")(1)
                Catch ex As Exception
                    w0 = 0
                End Try
                Try
                    h0 = strh.Split(":")(1)
                Catch ex As Exception
                    h0 = 0
                End Try
                Return Me
            End Function
        End Structure
    End Class
    <Serializable()> _
    Public Class psm_Colodec
        Public Property GabaritCol As piket
        Public Property TypeCol As String
        Public Property massa As Integer
        Public ReadOnly Property F_V_COLODEC As Double
            Get
                ' Volume from millimetre dimensions: 1500 × 1000 × 2000 mm gives 1.5 × 1.0 × 2.0 =
                ' 3.0.
                Return GabaritCol.x / 1000.0 * (GabaritCol.y / 1000.0) * (GabaritCol.H1.H / 1000.0)
            End Get
        End Property
    End Class

    <Serializable()> _
    Public Class TrubCatalog
        Public Property Name() As String
        Private _Dias As New List(Of String)

        Public Sub New()

        End Sub
        Public Sub New(newName As String, _Listdias As List(Of String))
            Name = newName
            ' The caller's list object is kept, not copied, so later changes made by the caller
            ' show up here.
            _Dias = _Listdias
        End Sub
        Public Property Dias() As List(Of String)
            Get
                Return _Dias
            End Get
            Set(ByVal value As List(Of String))
                _Dias = value
            End Set
        End Property

    End Class
    <Serializable()> _
    Public Class ColodCatalog
        Private _NameCatalog As String
        Private _Cols As New List(Of psm_Colodec)
        Public Sub New(newName As String, _data As String(), TypeComm As String)
            _NameCatalog = newName
            ' Starts at index 1, so the first row is never read; empty or single-row input yields
            ' an empty catalog.
            For i = 1 To _data.Length - 1
                Try


                    Dim _r As String = _data(i)
                    Dim mc As New psm_Colodec
                    Dim _sm As String() = _r.Split(":")
                    mc.TypeCol = _sm(0)
                    ' Rows in these two catalogs carry "type:x:y:height:mass", e.g.
                    ' "A:1200:900:1100:500" gives 1200×900, height 1100, mass 500.
                    If TypeComm = "Телефонная канализация" Or (TypeComm = "Кабельная канализация") Then
                        mc.GabaritCol = New piket(CInt(_sm(1).Trim), CInt(_sm(2).Trim), New descrH(CInt(_sm(3).Trim), "не определен"), Nothing, Nothing, Nothing, "")
                        Try
                            ' A missing or non-numeric mass field is ignored and massa stays 0.
                            mc.massa = _sm(4).Trim
                        Catch ex As Exception

                        End Try
                    Else
                        Try
                            ' Other catalogs carry only "type:size:height", and the single size is
                            ' used for both x and y, so "B:1000:1500" gives 1000×1000 with height
                            ' 1500.
                            mc.GabaritCol = New piket(CInt(_sm(1).Trim), CInt(_sm(1).Trim), New descrH(CInt(_sm(2).Trim), "не определен"), Nothing, Nothing, Nothing, "")
                        Catch ex As Exception
                            ' The row is skipped and not added below.
                            MsgBox("Ошибка 652: " & ex.Message & " len = " & _sm.Length)
                            Continue For
                        End Try

                    End If
                    ' Reached only when the row parsed; a conversion failure in the first branch
                    ' goes to the outer catch and drops the row without any message.
                    _Cols.Add(mc)

                Catch ex As Exception

                End Try
            Next

        End Sub
        Public Property Colods() As List(Of psm_Colodec)
            Get
                Return _Cols
            End Get
            Set(ByVal value As List(Of psm_Colodec))
                _Cols = value
            End Set
        End Property
    End Class
End Namespace
