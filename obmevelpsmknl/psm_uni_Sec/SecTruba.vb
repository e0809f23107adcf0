' Models one pipe in a cross-section that holds up to six pipes (Truba1..Truba6 of
' psm_Universal_Sec), together with DISTANTIONS, the clearance box that each pipe carries twice.
' DIST measures clearances from the outer edge of the insulation and DIST_AXE measures them from
' the pipe axis. Setting a side of either box calls back into the owning pipe, which rebuilds the
' other box from it and then copies the shared boundaries into the neighbouring pipes. Setting
' EDIT_DIAMETR rebuilds the support, the FBS block and both boxes. When this pipe is the section's
' main pipe, it also pushes its catalog and diameter to every pipe whose AsMain is "Да". The
' constructor must create and bind both boxes before the default catalog is applied, because the
' diameter setter reads _DIST.
Imports System.ComponentModel
Imports psm_atm.obmevel

Namespace psm_uni_Sec

    <Serializable()> _
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class SecTruba
        Inherits sys_filter_propertyBase

#Region " Agregate "

        <DisplayName("Материал")> _
        Public Property Specif1 As String

        <DisplayName("Специфика прокладки")> _
        Public Property Specif2 As String

        ''' <summary>
        ''' Not written to XML, so after deserialization this is Nothing until it is assigned again;
        ''' many members below catch the resulting exceptions.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public MySec As psm_Universal_Sec

        <Browsable(False)> _
        Public Property Num As Integer = 0

        <Xml.Serialization.XmlIgnore()>
        Public gCentr As psm_Kernel.piket

        ''' <summary>
        ''' Cached neighbours, filled lazily from the section's Truba slots by PrevTrb and NextTrb,
        ''' and written back by UpdateSosedTrubs.
        ''' </summary>
        Private _PrevTrb As SecTruba
        Private _NextTrb As SecTruba

#End Region

#Region " Constructors "


        ''' <summary>
        ''' Parameterless constructor for serializers that need one; it leaves MySec, DIST, DIST_AXE
        ''' and Num at their defaults.
        ''' </summary>
        Public Sub New()

            Dim pp As Integer

            pp = 0


        End Sub


        ''' <summary>
        ''' The boxes are bound to this pipe before SelectDefKatalogTrub runs, because that call
        ''' reaches the EDIT_DIAMETR setter, which reads _DIST. Num is still 0 during that call, so
        ''' no neighbour or main-pipe case matches until it is assigned afterwards.
        ''' </summary>
        Public Sub New(_Num As Integer, _MySec As psm_Universal_Sec)


            MySec = _MySec

            _DIST = New DISTANTIONS()
            _DIST_AXE = New DISTANTIONS()

            _DIST.SET_PARAM(Me, "dst", _MySec)
            _DIST_AXE.SET_PARAM(Me, "axe", _MySec)

            SelectDefKatalogTrub(MySec)

            Num = _Num

        End Sub

#End Region

#Region " Prop "

        ''' <summary>
        ''' The previous pipe is the slot numbered one higher (Num 1 -&gt; Truba2 ... Num 5 -&gt;
        ''' Truba6); Num 6 or any other number yields Nothing unless set explicitly.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        <Browsable(False)> _
        Public Property PrevTrb As SecTruba

            Get

                ' The slot is read only while the cache is empty, so a value set through the
                ' setter takes precedence over the section's slots.
                If _PrevTrb Is Nothing Then

                    With MySec

                        If Num = 1 Then

                            _PrevTrb = .Truba2

                        End If

                        If Num = 2 Then

                            _PrevTrb = .Truba3

                        End If

                        If Num = 3 Then

                            _PrevTrb = .Truba4

                        End If

                        If Num = 4 Then

                            _PrevTrb = .Truba5

                        End If

                        If Num = 5 Then

                            _PrevTrb = .Truba6

                        End If

                    End With

                End If


                Return _PrevTrb

            End Get
            Set(value As SecTruba)

                _PrevTrb = value

            End Set


        End Property

        ''' <summary>
        ''' The next pipe is the slot numbered one lower (Num 2 -&gt; Truba1 ... Num 6 -&gt;
        ''' Truba5); Num 1 has no next pipe.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        <Browsable(False)> _
        Public Property NextTrb As SecTruba

            Get

                If _NextTrb Is Nothing Then

                    With MySec

                        If Num = 2 Then

                            _NextTrb = .Truba1

                        End If

                        If Num = 3 Then

                            _NextTrb = .Truba2

                        End If

                        If Num = 4 Then

                            _NextTrb = .Truba3

                        End If

                        If Num = 5 Then

                            _NextTrb = .Truba4

                        End If

                        If Num = 6 Then

                            _NextTrb = .Truba5

                        End If

                    End With

                End If


                Return _NextTrb

            End Get
            Set(value As SecTruba)

                _NextTrb = value

            End Set


        End Property


        Private _CATALOG As String = ""

        <DisplayName(" Каталог")> _
        <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
        Public Property CATALOG As String

            Get

                Return _CATALOG

            End Get
            Set(value As String)

                _CATALOG = value


                ' Any failure, such as a missing MySec after deserialization, is swallowed, so the
                ' catalog value is still stored.
                Try

                    Dim tmp As Integer = MySec.MainNumberTrub

                    ' The Integer main-pipe number is compared with the string form of Num; with
                    ' implicit conversion this holds when Num equals MainNumberTrub.
                    If Num.ToString() = tmp Then

                        Dim S() As SecTruba = MySec.GetArrayTrub

                        Dim i As Integer

                        For i = 0 To S.Length - 1

                            ' Only followers with AsMain "Да" are updated, and they are not the
                            ' main pipe, so their own CATALOG setters do not propagate any
                            ' further.
                            If S(i).Num <> tmp And S(i).AsMain = "Да" Then

                                S(i).CATALOG = CATALOG
                                S(i).EDIT_DIAMETR = EDIT_DIAMETR

                            End If

                        Next

                    End If

                Catch ex As Exception

                End Try

            End Set

        End Property

        ''' <summary>
        ''' New pipes follow the main pipe's catalog and diameter by default.
        ''' </summary>
        Private _AsMain As String = "Да"

        <DisplayName("Диаметр как у задающей нити")> _
        <Description("Устанавливает, будет ли диаметр, автоматически устанавливаться, при изменении диаметра задающей нити.")> _
        <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
        Public Property AsMain As String

            Get

                Return _AsMain

            End Get
            Set(value As String)

                _AsMain = value


            End Set

        End Property


        ''' <summary>
        ''' Shown only when VGRUNTE is true; a value above zero replaces the insulation diameter in
        ''' trbD(1).
        ''' </summary>
        Private _Fut_Dia As Integer

        <DisplayName("Футляр")> _
                <Description("Диаметр футляра, мм.")> _
        <sys_prFilter.DynamicPropertyFilter("VGRUNTE", "True")> _
        Public Property FUT_DIAMETR As Integer

            Get

                Return _Fut_Dia

            End Get
            Set(value As Integer)

                _Fut_Dia = value


            End Set

        End Property


        ''' <summary>
        ''' Holds "pipe:insulation" in mm, for example "219:400", and is parsed by trbD.
        ''' </summary>
        Private _Dia As String

        <DisplayName("Диаметр")> _
                <Description("Диаметр трубы:изоляции слева, мм.")> _
        <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
        Public Property EDIT_DIAMETR As String

            Get

                Return _Dia

            End Get
            Set(value As String)

                _Dia = value


                ' Without a section, only the text is stored and no geometry is rebuilt.
                Dim MySc As psm_Universal_Sec = MySec

                If MySc Is Nothing Then

                    Return

                End If

                Dim PrevAxeLeftDist As Integer = 0
                Dim NextAxeRightDist As Integer = 0

                Dim SizeOfOpora As Integer

                ' myL is half of the outer diameter (insulation, or the case when FUT_DIAMETR is
                ' set). With "219:400", myL = 200.
                Dim myL As Integer = CInt(trbD(1) / 2)

                ' Integer assignment rounds half to even, so a neighbour of 325 gives 162.
                If MySc.GetVisiblePrev(Me) Then _
                        PrevAxeLeftDist = PrevTrb.trbD(1) / 2

                If MySc.GetVisibleNext(Me) Then _
                        NextAxeRightDist = NextTrb.trbD(1) / 2

                Dim S() As SecTruba

                ' SizeOfOpora here holds the main pipe number, not a size.
                SizeOfOpora = MySc.MainNumberTrub

                If Num.ToString() = SizeOfOpora Then

                    S = MySc.GetArrayTrub

                    Dim i As Integer

                    For i = 0 To S.Length - 1

                        If S(i).Num <> SizeOfOpora And S(i).AsMain = "Да" Then

                            ' Followers get the diameter before this pipe's own layout is
                            ' finished; their setters then run the full rebuild for themselves.
                            S(i).CATALOG = CATALOG
                            S(i).EDIT_DIAMETR = EDIT_DIAMETR

                        End If

                    Next

                End If

                If MySc.Log_Pov Then _
           MySc.BlockFBS = Me.SelectSizeBlockFBS()

                ' The support exists only in the two section types tested here; every other type
                ' falls to the Else branch, where the edge box has a zero bottom.
                If MySc.Log_KanOp Or MySc.Log_Pov Then

                    ' SelectOpora returns metres; the *1000 turns them back into mm. For 219 the
                    ' point (0.16, 0.1) gives the arguments 100, 160 and 300 (pad from
                    ' SelectWOpPodushka).
                    Dim pointasneed As psm_point2d = Me.SelectOpora
                    Dim _H As Integer = Me.SelectWOpPodushka
                    OPORA = New TrbOpora(pointasneed.y * 1000, pointasneed.x * 1000, _H, Me)

                    ' Axis left = previous half + edge left + own half. With a previous 300
                    ' insulation (half 150), DIST.Left 100 and myL 200, the result is 450. Axis
                    ' bottom stacks oH + pH + myL. SetSize is used so no setter callback loop
                    ' starts.
                    Me._DIST_AXE.SetSize(PrevAxeLeftDist + _DIST.Left + myL, Me._DIST_AXE.Top, myL + _DIST.Right + NextAxeRightDist, CInt(Me.OPORA.oH + Me.OPORA.pH + myL))

                    If MySc.Log_Pov Then

                        ' For "219:400": 200 - 109.5 = 90.5, stored as 90 (half to even), so the
                        ' edge bottom becomes oH - 90.
                        Dim Dst_H_D2 As Integer = myL - Me.trbD(0) / 2 ' расстояние от верха башмака до осевой трубы 

                        _DIST.SetSize(_DIST.Left, _DIST.Top, _DIST.Right, Me.OPORA.oH - Dst_H_D2)

                    Else

                        _DIST.SetSize(_DIST.Left, _DIST.Top, _DIST.Right, Me.OPORA.oH + Me.OPORA.pH)

                    End If

                Else

                    ' The axis bottom is kept as is; only the horizontal axis distances are
                    ' rebuilt.
                    Me._DIST_AXE.SetSize(PrevAxeLeftDist + _DIST.Left + myL, Me._DIST_AXE.Top, myL + _DIST.Right + NextAxeRightDist, Me._DIST_AXE.Bottom)

                    _DIST.SetSize(_DIST.Left, _DIST.Top, _DIST.Right, 0)

                End If

                Me.UpdateSosedTrubs()


            End Set

        End Property


        ''' <summary>
        ''' Inverse of UpdateDist: each axis distance is the edge distance plus own half diameter,
        ''' plus the visible neighbour's half diameter on the sides. It is called after an edge
        ''' ("dst") side changes.
        ''' </summary>
        Public Sub UpdateAxeDist()

            Dim myL As Integer = CInt(Me.trbD(1) / 2)

            Dim PrevAxeLeftDist As Integer = 0
            Dim NextAxeRightDist As Integer = 0

            If MySec.GetVisiblePrev(Me) Then _
                    PrevAxeLeftDist = PrevTrb.trbD(1) / 2

            If MySec.GetVisibleNext(Me) Then _
                    NextAxeRightDist = NextTrb.trbD(1) / 2

            ' The top and bottom get only myL, since neighbours sit only to the left and right.
            ' Edge bottom 0 with myL 200 gives axis bottom 200.
            Me._DIST_AXE.SetSize(Me._DIST.Left + myL + PrevAxeLeftDist, Me._DIST.Top + myL, Me._DIST.Right + myL + NextAxeRightDist, Me._DIST.Bottom + myL)


            ' On a surface support, the support height follows the axis: axis bottom minus half
            ' the bare pipe diameter.
            If MySec.Log_Pov Then _
      Me.OPORA.SetoH(Me._DIST_AXE.Bottom - CInt(Me.trbD(0) / 2))


            Me.UpdateSosedTrubs()

        End Sub

        ''' <summary>
        ''' Rebuilds the edge box from the axis box by subtracting the same halves that
        ''' UpdateAxeDist adds. Axis left 450, myL 200 and previous half 150 give edge left 100,
        ''' which is consistent in both directions. SetDefDist is not read.
        ''' </summary>
        Public Sub UpdateDist(SetDefDist As Boolean)

            Dim myL As Integer = CInt(Me.trbD(1) / 2)

            Dim PrevAxeLeftDist As Integer = 0
            Dim NextAxeRightDist As Integer = 0

            If MySec.GetVisiblePrev(Me) Then

                PrevAxeLeftDist = PrevTrb.trbD(1) / 2

            End If

            If MySec.GetVisibleNext(Me) Then

                NextAxeRightDist = NextTrb.trbD(1) / 2

            End If

            ' Negative results are not clamped, so an axis distance smaller than the halves yields
            ' a negative clearance.
            Me._DIST.SetSize(Me._DIST_AXE.Left - myL - PrevAxeLeftDist, Me._DIST_AXE.Top - myL, Me._DIST_AXE.Right - myL - NextAxeRightDist, Me._DIST_AXE.Bottom - myL)


            If MySec.Log_Pov Then

                Me.OPORA.SetoH(Me._DIST_AXE.Bottom - CInt(Me.trbD(0) / 2))

            End If

            Me.UpdateSosedTrubs()

        End Sub

        ''' <summary>
        ''' Copies this pipe's shared boundaries into its neighbours: the previous pipe's right
        ''' becomes this pipe's left and the next pipe's left becomes this pipe's right. Both the
        ''' edge box and the axis box are copied. SetSize avoids the neighbours' setter callbacks,
        ''' so nothing recurses.
        ''' </summary>
        Public Sub UpdateSosedTrubs()


            If Not PrevTrb Is Nothing Then

                With PrevTrb._DIST_AXE

                    .SetSize(.Left, .Top, Me._DIST_AXE.Left, .Bottom)

                End With

                With PrevTrb._DIST

                    .SetSize(.Left, .Top, Me._DIST.Left, .Bottom)

                End With


            End If

            If Not NextTrb Is Nothing Then

                With NextTrb._DIST_AXE

                    .SetSize(Me._DIST_AXE.Right, .Top, .Right, .Bottom)

                End With

                With NextTrb._DIST

                    .SetSize(Me._DIST.Right, .Top, .Right, .Bottom)

                End With


            End If

            ' Stores the resolved neighbours back into the section slots around this pipe; errors
            ' such as a missing MySec are ignored.
            Try

                With MySec

                    If Num = 1 Then .Truba2 = PrevTrb

                    If Num = 2 Then

                        .Truba3 = PrevTrb
                        .Truba1 = NextTrb

                    End If

                    If Num = 3 Then

                        .Truba4 = PrevTrb
                        .Truba2 = NextTrb

                    End If

                    If Num = 4 Then

                        .Truba5 = PrevTrb
                        .Truba3 = NextTrb

                    End If

                    If Num = 5 Then

                        .Truba6 = PrevTrb
                        .Truba4 = NextTrb

                    End If


                    If Num = 6 Then .Truba5 = NextTrb

                End With

            Catch ex As Exception

            End Try

        End Sub


        <DisplayName("Расстояния от края")> _
        <Description("Расстояния от края трубы по изоляции трубы, мм.")> _
        Public Property DIST As DISTANTIONS

        <DisplayName("Расстояния от оси")> _
        <Description("Расстояния от центров труб, мм.")> _
        Public Property DIST_AXE As DISTANTIONS

        <DisplayName("Опора")> _
        <Description("Опорная контрукция под трубу")> _
        <sys_prFilter.DynamicPropertyFilter("TBLKFBS_OR_KAN_OP", "True")> _
        Public Property OPORA As TrbOpora
            Get

                Return _Opora
            End Get

            Set(value As TrbOpora)

                _Opora = value

            End Set
        End Property
        ''' <summary>
        ''' Declared as Object and created with zero sizes, so OPORA is never Nothing before the
        ''' first diameter change. It is owned by this pipe.
        ''' </summary>
        Private _Opora As Object = New TrbOpora(0, 0, 0, Me)

#End Region

#Region " Overide "

        ''' <summary>
        ''' An empty string makes the collapsed row of the expandable property show no text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""
        End Function

#End Region

#Region " Function Prop Visible  "

        ''' <summary>
        ''' Property-grid visibility flags: they compare SecType with fixed strings and give False
        ''' if MySec is missing. They are referenced by name from DynamicPropertyFilter attributes.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property TPKAN_OP() As Boolean

            Get


                Try

                    Return (MySec.SecType = "в канале на опорах.")

                Catch ex As Exception

                    Return False

                End Try

            End Get

        End Property
        <Browsable(False)> _
        Public ReadOnly Property TBLKFBS_OR_KAN_OP() As Boolean

            Get


                Try


                    Return ((MySec.SecType = "в канале на опорах.") Or (MySec.SecType = "на поверхности на ФБС."))


                Catch ex As Exception

                    Return False

                End Try


            End Get

        End Property

        <Browsable(False)> _
        Public ReadOnly Property VGRUNTE As Boolean

            Get


                Try


                    ' If this throws, the getter falls through and returns the Boolean default,
                    ' False.
                    Return (MySec.SecType = "в грунте.")


                Catch ex As Exception


                End Try


            End Get

        End Property

#End Region

#Region " Private Function "

        ''' <summary>
        ''' Applies the first catalog's name and its first diameter through the setters, so the full
        ''' diameter rebuild runs. With no catalogs, or on any error, the current values stay.
        ''' </summary>
        Public Sub SelectDefKatalogTrub(sec As psm_Universal_Sec)


            If Not (sec Is Nothing) Then

                Try


                    Dim ctcg As Sec_Clsses.TrubCatalog = psm_Global.GlobalDB_.TrbCatalogs(0)


                    Me.CATALOG = ctcg.Name
                    Me.EDIT_DIAMETR = ctcg.Dias(0)


                Catch ex As Exception

                End Try

            End If

        End Sub

        ''' <summary>
        ''' Returns the ParamArray unchanged, turning an argument list into an Integer array.
        ''' </summary>
        Private Function _CreateArray(ParamArray a() As Integer) As Integer()

            Return a

        End Function

        ''' <summary>
        ''' Izo selects the part of EDIT_DIAMETR: 0 is the bare pipe and 1 is the insulation. For
        ''' "219:400" with FUT_DIAMETR 500: trbD(1) = 500, trbD(1, True) = 400, trbD(0) = 219.
        ''' </summary>
        Public Function trbD(Optional ByVal Izo As Integer = 0, Optional NotFular As Boolean = False) As Integer

            Try

                If Izo = 1 And FUT_DIAMETR > 0 And NotFular = False Then Return FUT_DIAMETR


                ' A missing text, a missing part or a non-numeric part throws and yields 0.
                Return EDIT_DIAMETR.Split(":")(Izo)

            Catch ex As Exception

                Return 0

            End Try


        End Function


        ''' <summary>
        ''' Looks up the support point by exact bare-pipe diameter; any unlisted diameter keeps
        ''' (126, 67). When several lines match, the last one wins.
        ''' </summary>
        Private Function SelectOpora() As psm_point2d

            Dim asn As New psm_point2d(126, 67)

            Dim pipediameter As Double = Me.trbD(0)

            If pipediameter = 76 Then asn = New psm_point2d(141, 67)

            If pipediameter = 89 Then asn = New psm_point2d(141, 67)

            If pipediameter = 108 Then asn = New psm_point2d(80, 100)

            If pipediameter = 133 Then asn = New psm_point2d(120, 100)

            If pipediameter = 159 Then asn = New psm_point2d(130, 100)

            If pipediameter = 219 Then asn = New psm_point2d(160, 100)

            If pipediameter = 273 Then asn = New psm_point2d(180, 150)

            If pipediameter = 325 Then asn = New psm_point2d(280, 150)

            If pipediameter = 426 Then asn = New psm_point2d(280, 150)

            If pipediameter = 530 Then asn = New psm_point2d(380, 150)

            If pipediameter = 630 Then asn = New psm_point2d(380, 150)

            If pipediameter = 720 Then asn = New psm_point2d(500, 150)

            If pipediameter = 820 Then asn = New psm_point2d(500, 150)

            If pipediameter = 920 Then asn = New psm_point2d(500, 150)

            If pipediameter = 1020 Then asn = New psm_point2d(700, 150)

            If pipediameter = 1220 Then asn = New psm_point2d(700, 150)

            If pipediameter = 1420 Then asn = New psm_point2d(700, 150)


            ' Converted from mm to metres; the caller multiplies by 1000 again.
            Return New psm_point2d(asn.x / 1000, asn.y / 1000)


        End Function

        ''' <summary>
        ''' Returns the support pad value for the bare diameter, with 200 for diameters outside the
        ''' table; it is passed as the third TrbOpora argument.
        ''' </summary>
        Private Function SelectWOpPodushka() As Integer

            Dim pipediameter As Integer = Me.trbD(0)

            If pipediameter = 219 Then Return 300
            If pipediameter = 273 Then Return 300
            If pipediameter = 325 Then Return 400
            If pipediameter = 426 Then Return 500
            If pipediameter = 530 Then Return 650
            If pipediameter = 630 Then Return 750
            If pipediameter = 720 Then Return 900
            If pipediameter = 820 Then Return 900
            If pipediameter = 920 Then Return 1200
            If pipediameter = 1020 Then Return 1200
            If pipediameter = 1220 Then Return 1500
            If pipediameter = 1420 Then Return 1500

            Return 200


        End Function

        ''' <summary>
        ''' Returns a spacing by bare diameter, with 440 both for 159 and for unlisted diameters.
        ''' </summary>
        Private Function SelectDistTrb() As Integer

            Dim pipediameter As Integer = Me.trbD(0)

            If pipediameter = 159 Then Return 440
            If pipediameter = 219 Then Return 500
            If pipediameter = 273 Then Return 600
            If pipediameter = 325 Then Return 700
            If pipediameter = 426 Then Return 800
            If pipediameter = 530 Then Return 900
            If pipediameter = 630 Then Return 1000
            If pipediameter = 720 Then Return 1100
            If pipediameter = 820 Then Return 1250

            Return 440

        End Function


        ''' <summary>
        ''' Returns the FBS block dimensions for the bare diameter; unlisted diameters get the same
        ''' block as 159 and 219. It is used only when Log_Pov is set.
        ''' </summary>
        Private Function SelectSizeBlockFBS() As Sec_Clsses.FBS

            Dim pipediameter As Integer = Me.trbD(0)

            If pipediameter = 159 Then Return New Sec_Clsses.FBS(1180, 210, 390)
            If pipediameter = 219 Then Return New Sec_Clsses.FBS(1180, 210, 390)
            If pipediameter = 273 Then Return New Sec_Clsses.FBS(1180, 213, 387)
            If pipediameter = 325 Then Return New Sec_Clsses.FBS(2380, 217, 383)
            If pipediameter = 426 Then Return New Sec_Clsses.FBS(2380, 210, 390)
            If pipediameter = 530 Then Return New Sec_Clsses.FBS(2380, 220, 380)
            If pipediameter = 630 Then Return New Sec_Clsses.FBS(2380, 225, 375)
            If pipediameter = 720 Then Return New Sec_Clsses.FBS(2380, 220, 380)
            If pipediameter = 820 Then Return New Sec_Clsses.FBS(2380, 220, 380)

            Return New Sec_Clsses.FBS(1180, 210, 390)

        End Function

        ''' <summary>
        ''' Returns a pair by bare diameter, with (0.3, 0.01) as the fallback. The second value is
        ''' 0.01 in every case.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property mPlast As psm_point2d

            Get

                Dim pipediameter As Integer = Me.trbD(0)

                If pipediameter = 159 Then Return New psm_point2d(0.3, 0.01)
                If pipediameter = 219 Then Return New psm_point2d(0.3, 0.01)
                If pipediameter = 273 Then Return New psm_point2d(0.4, 0.01)
                If pipediameter = 325 Then Return New psm_point2d(0.4, 0.01)
                If pipediameter = 426 Then Return New psm_point2d(0.4, 0.01)
                If pipediameter = 530 Then Return New psm_point2d(0.5, 0.01)
                If pipediameter = 630 Then Return New psm_point2d(0.5, 0.01)
                If pipediameter = 720 Then Return New psm_point2d(0.65, 0.01)
                If pipediameter = 820 Then Return New psm_point2d(0.65, 0.01)

                Return New psm_point2d(0.3, 0.01)

            End Get

        End Property
#End Region

    End Class

    <Serializable()> _
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class DISTANTIONS
        Inherits sys_filter_propertyBase


#Region " Agregate "

        ''' <summary>
        ''' Raw clearances in mm. The public setters trigger recalculation; SetSize and direct field
        ''' writes do not.
        ''' </summary>
        Private _left As Integer = 0
        Private _right As Integer = 0
        Private _top As Integer = 0
        Private _bottom As Integer = 0

        ''' <summary>
        ''' Owning pipe, used for callbacks. It is rebuilt by SetAllMyObj when empty.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Private __myObj As SecTruba
        <Xml.Serialization.XmlIgnore()> Public MySec As psm_Universal_Sec

        ''' <summary>
        ''' "dst" for the edge box or "axe" for the axis box; it selects which recalculation
        ''' _UpdateParentSize runs.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public TypeSize As String = ""


        Public Sub SET_PARAM(ByVal MyrefObj As SecTruba, ByVal TpSize As String, ByVal _Mysec As psm_Universal_Sec)

            __myObj = MyrefObj
            TypeSize = TpSize
            MySec = _Mysec

        End Sub


        ''' <summary>
        ''' Relinks the boxes of all six pipes of the globally active section to their pipes, for
        ''' boxes whose owner was never bound (for example after deserialization). It stops at the
        ''' first error, such as an empty slot.
        ''' </summary>
        Private Sub SetAllMyObj()

            Try

                psm_Global.uActiveSec.Truba1.DIST.__myObj = psm_Global.uActiveSec.Truba1
                psm_Global.uActiveSec.Truba1.DIST_AXE.__myObj = psm_Global.uActiveSec.Truba1
                psm_Global.uActiveSec.Truba2.DIST.__myObj = psm_Global.uActiveSec.Truba2
                psm_Global.uActiveSec.Truba2.DIST_AXE.__myObj = psm_Global.uActiveSec.Truba2

                psm_Global.uActiveSec.Truba3.DIST.__myObj = psm_Global.uActiveSec.Truba3
                psm_Global.uActiveSec.Truba3.DIST_AXE.__myObj = psm_Global.uActiveSec.Truba3
                psm_Global.uActiveSec.Truba4.DIST.__myObj = psm_Global.uActiveSec.Truba4
                psm_Global.uActiveSec.Truba4.DIST_AXE.__myObj = psm_Global.uActiveSec.Truba4

                psm_Global.uActiveSec.Truba5.DIST.__myObj = psm_Global.uActiveSec.Truba5
                psm_Global.uActiveSec.Truba5.DIST_AXE.__myObj = psm_Global.uActiveSec.Truba5
                psm_Global.uActiveSec.Truba6.DIST.__myObj = psm_Global.uActiveSec.Truba6
                psm_Global.uActiveSec.Truba6.DIST_AXE.__myObj = psm_Global.uActiveSec.Truba6
            Catch ex As Exception

            End Try


        End Sub


        Private Function f_myObj() As SecTruba

            If __myObj Is Nothing Then SetAllMyObj()

            Return __myObj


        End Function

#End Region

#Region " Public Function "

        ''' <summary>
        ''' Plain assignment with no callbacks; internal updates use it to avoid setter recursion
        ''' between pipes and boxes.
        ''' </summary>
        Public Sub SetSize(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)

            _left = left
            _right = right
            _top = top
            _bottom = bottom

        End Sub


        ''' <summary>
        ''' An axis change rebuilds the edge box (UpdateDist) and an edge change rebuilds the axis
        ''' box (UpdateAxeDist). Both then push the boundaries to the neighbours. Failures are
        ''' ignored.
        ''' </summary>
        Private Sub _UpdateParentSize()

            Try


                If TypeSize = "axe" Then f_myObj.UpdateDist(False)
                If TypeSize = "dst" Then f_myObj.UpdateAxeDist()


            Catch ex As Exception


            End Try


        End Sub


#End Region

        <DisplayName(" Слева"), Description("Расстояние слева, мм.")> _
        Public Property Left As Integer
            Get


                Return _left

            End Get
            Set(value As Integer)

                _left = value

                Dim MyPar As SecTruba = f_myObj()

                ' In symmetric mode, the last pipe's left clearance is mirrored into the right
                ' side of the last array element. It is written straight into the fields so no
                ' extra update chain runs, and the axis value adds half the outer diameter (100 +
                ' 400/2 = 300).
                If Not MyPar Is Nothing AndAlso Not MyPar.MySec Is Nothing AndAlso MyPar.MySec.Simetric = "Да" Then

                    Dim S() As SecTruba = MyPar.MySec.GetArrayTrub

                    If MyPar.Num = S.Length Then

                        S(S.Length - 1).DIST._right = value
                        S(S.Length - 1).DIST_AXE._right = value + S(S.Length - 1).trbD(1) / 2

                    End If

                End If

                ' The recalculation runs after the mirror, and the channel's inner size is then
                ' recomputed from the new clearances; a missing section or channel is ignored.
                Me._UpdateParentSize()

                Try

                    MySec.GKanal.GET_INNER_SIZE_KANAL(MySec)

                Catch ex As Exception

                End Try


            End Set

        End Property


        <Browsable(False)> _
        <DisplayName("Сверху"), Description("Расcтояние сверху, мм.")> _
        Public Property Top As Integer

            Get


                Return _top

            End Get
            Set(value As Integer)


                _top = value

                ' The top and bottom setters recalculate the owner but, unlike left and right, do
                ' not recompute the channel size.
                Me._UpdateParentSize()

            End Set
        End Property

        <DisplayName("Снизу"), Description("Расcтояние снизу, мм.")> _
        <sys_prFilter.DynamicPropertyFilter("VisUpDwn", "True")> _
        Public Property Bottom As Integer

            Get


                Return _bottom

            End Get
            Set(value As Integer)


                _bottom = value

                Me._UpdateParentSize()

            End Set
        End Property

        ''' <summary>
        ''' The bottom is shown unless the section reports Log_KanZapOrGrunt. Without a bound
        ''' section, the object selected in the main form's property grid is used instead, and any
        ''' failure hides the field.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property VisUpDwn As Boolean

            Get

                Try


                    If MySec Is Nothing Then

                        If Not psm_acad_Global.Fmain_ Is Nothing Then

                            Return Not (CType(psm_acad_Global.Fmain_.PropObj.SelectedObject, psm_Universal_Sec).Log_KanZapOrGrunt)

                        Else

                            Return False

                        End If

                    Else

                        Return Not (MySec.Log_KanZapOrGrunt)

                    End If


                Catch ex As Exception

                    Return False

                End Try


            End Get
        End Property


        <Description("Растояние справа, мм."), DisplayName(" Справа")> _
        Public Property Right As Integer

            Get

                Return _right

            End Get
            Set(value As Integer)

                _right = value

                ' Mirror of Left: the first pipe's right clearance is copied into the left side of
                ' the first array element.
                If Not f_myObj() Is Nothing AndAlso Not f_myObj.MySec Is Nothing AndAlso f_myObj.MySec.Simetric = "Да" Then

                    Dim S() As SecTruba = f_myObj.MySec.GetArrayTrub

                    Dim ClnNum As Integer = f_myObj.Num

                    If f_myObj.Num = 1 Then

                        S(0).DIST._left = value
                        S(0).DIST_AXE._left = value + S(0).trbD(1) / 2

                    End If

                End If

                Me._UpdateParentSize()

                Try

                    MySec.GKanal.GET_INNER_SIZE_KANAL(MySec)

                Catch ex As Exception

                End Try

            End Set
        End Property


        Public Overrides Function ToString() As String
            Return ""
        End Function

        ''' <summary>
        ''' Serialises as "left;right;bottom", for example "100;150;0"; the top is not included.
        ''' </summary>
        Public Function DATA_STR() As String

            Return _left.ToString + ";" + _right.ToString + ";" + _bottom.ToString

        End Function
    End Class

End Namespace
