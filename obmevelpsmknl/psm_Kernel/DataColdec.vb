' Keeps the elevations, sizes and type of one structure placed between a left and a right
' Communic, along with its list of Colodec_Izdelie items. It derives levels from those items, from
' the pipe axes and from the ground. CalcZem reads the ground height Hzem0 at the profile position
' from the first relief line of the pipes' Trassa, and Ymin and Ymax give the lowest pipe axis and
' the highest pipe top. Many getters fill a default on first read and write it back into the
' field. Hgorlovina, cVerh, cDno, cH and SetGorlovinaParams update each other, so reading one
' property can change others. Many exceptions are caught and ignored, which leaves the earlier
' values in place.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports obmevel.psm_knl.psm_Global
Imports obmevel.psm_knl.psm_User
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_knl.Sec_Clsses

Namespace psm_Kernel
    <Serializable()> _
    Public Class DataColdec
        ''' <summary>
        ''' True by default, while AutoPodborka_K8 starts as False.
        ''' </summary>
        Private _autoPodborkaK7 As Boolean = True
        Public Property AutoPodborka_K7 As Boolean
            Get
                Return _autoPodborkaK7
            End Get
            Set(ByVal value As Boolean)
                _autoPodborkaK7 = value
            End Set
        End Property
        Public Property AutoPodborka_K8 As Boolean
        ''' <summary>
        ''' Adds item heights upward from lot minus the cZazor gap, converting mm to m. Forma 0, 2
        ''' and 4 add a 20 mm joint, Forma 0, 2, 4, 6 and 8 add Gabarit.Y, Forma 6 and 8 then take
        ''' 200 mm back, and Forma 11 adds H2Lot + 20. NizPlita receives the result minus 20 mm and
        ''' minus the Gabarit.Y of the last Forma 2 or 4 item. Example: lot 100.0, cZazor 300, a
        ''' Forma 0 with Y 1000, then a Forma 2 with Y 160 give 99.7 + 1.02 + 0.18 = 100.90, and
        ''' NizPlita = 100.72.
        ''' </summary>
        Public Function Get_Otmetka_Colodec_Verh_prekr(ByVal lot As Double, ByRef NizPlita As Double) As Double
            Dim lettVerh As Double
            lettVerh = lot - Me.cZazor / 1000.0
            ' With no list, an empty one is created, so the result is lot minus the gap and
            ' NizPlita is 20 mm lower.
            If Me.Materials Is Nothing Then Me.Materials = New List(Of Colodec_Izdelie)
            Dim plitaSize As Integer = 0
            For Each mm In Me.Materials
                Dim forma As Integer = mm.Forma

                If forma = 2 Or forma = 4 Or forma = 0 Then
                    lettVerh = lettVerh + 20 / 1000.0
                End If

                If forma = 0 Or forma = 2 Or forma = 4 Or forma = 8 Or forma = 6 Then
                    If forma = 2 Or forma = 4 Then plitaSize = mm.Gabarit.Y

                    lettVerh = lettVerh + mm.Gabarit.Y / 1000.0
                    If forma = 6 Then lettVerh = lettVerh - 200 / 1000.0
                    If forma = 8 Then
                        lettVerh = lettVerh - 200 / 1000.0
                    End If
                End If
                If forma = 11 Then
                    lettVerh = lettVerh + (mm.H2Lot + 20) / 1000.0
                End If
            Next
            NizPlita = lettVerh - (20 + plitaSize) / 1000.0
            Return lettVerh
        End Function

        ''' <summary>
        ''' Walks backward so RemoveAt does not shift items that are still to be checked; Materials
        ''' must not be Nothing.
        ''' </summary>
        Public Sub RemoveCategory(ByVal forma As Integer)
            Dim i As Integer
            For i = Me.Materials.Count - 1 To 0 Step -1
                If Me.Materials(i).Forma = forma Then
                    Me.Materials.RemoveAt(i)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Sorts each item into one of seven columns of grp by Forma, adds its Marka to that
        ''' column's hs and stores the Marka's position there in ColumnIndex. grp needs at least
        ''' seven entries with hs set. A Forma not listed keeps the column of the previous item, or
        ''' column 0 for the first item.
        ''' </summary>
        Public Sub Add_fields(ByRef grp() As DT_GRP_COL_TAB)

            Dim columndIndex As Integer = 0
            For Each mat In Me.Materials
                Dim forma As Integer = mat.Forma
                If forma = 1 Or forma = 11 Or forma = 12 Then columndIndex = 0
                If forma = 0 Or forma = 6 Or forma = 8 Then columndIndex = 1
                If forma = 2 Or forma = 4 Then columndIndex = 2
                If forma = 9 Then columndIndex = 3
                If forma = 7 Then columndIndex = 4
                If forma = 3 Then columndIndex = 5
                If forma = 5 Then columndIndex = 6
                grp(columndIndex).hs.Add(mat.Marka)
                ' IndexOf returns the first match, so items with the same Marka in one column get
                ' the same ColumnIndex.
                Dim m As Integer = grp(columndIndex).hs.ToList.IndexOf(mat.Marka)
                mat.ColumnIndex = m
            Next
        End Sub
        <Browsable(False)> _
        Public Property Materials As List(Of Colodec_Izdelie)

        ''' <summary>
        ''' Returns the items in their order, leaving out every Forma 9 item.
        ''' </summary>
        Public Function GetMainMaterials() As List(Of Colodec_Izdelie)
            Dim l As New List(Of Colodec_Izdelie)
            Dim forma As Integer
            For Each mat In Me.Materials
                forma = mat.Forma
                If forma <> 9 Then
                    l.Add(mat)
                End If
            Next
            Return l
        End Function

        ''' <summary>
        ''' Sums heights in mm from a base of 20. Every Forma 0 item adds Gabarit.Y + 20, and Forma
        ''' 6 and 8 add Gabarit.Y. Forma 2 and 4 items at or before the last isBodyElem item add
        ''' Gabarit.Y + 20. Example: a Forma 0 with Y 1000 and a Forma 2 with Y 160 before the body
        ''' item give 20 + 1020 + 180 = 1220.
        ''' </summary>
        Public Function GetWorkH() As Integer
            Dim h As Integer = 20
            Dim forma As Integer
            Dim valKolc_Plit As Integer = 0
            Dim kolc As New List(Of Colodec_Izdelie)
            ' With no isBodyElem item every item is scanned. An empty list gives -1, so the loops
            ' are skipped and 20 is returned.
            Dim finelem As Integer = Me.Materials.Count - 1
            For i As Integer = Me.Materials.Count - 1 To 0 Step -1
                If Me.Materials(i).isBodyElem Then finelem = i : Exit For
            Next
            For i As Integer = finelem To 0 Step -1
                forma = Me.Materials(i).Forma
                If forma = 2 Or forma = 4 Then
                    kolc.Add(Me.Materials(i))
                End If
            Next


            For i As Integer = 0 To kolc.Count - 1
                valKolc_Plit += (kolc(i).Gabarit.Y + 20)
            Next

            For Each mat In Me.Materials
                forma = mat.Forma
                If forma = 0 Then
                    h += (mat.Gabarit.Y + 20)
                End If
                If forma = 8 Then h += mat.Gabarit.Y
                If forma = 6 Then h += mat.Gabarit.Y
            Next
            h += valKolc_Plit
            Return h
        End Function

        ''' <summary>
        ''' Returns 0 when Materials is Nothing or when all five flags are set. Otherwise it writes
        ''' into elems a message naming each missing group and returns 1. Forma 0, 6 and 8 set both
        ''' res and dno, Forma 1 sets only dno, and Forma 2 or 4, 5 and 3 set plita, lyuk and opora.
        ''' </summary>
        Public Function isMaterial(ByRef elems As String) As Integer
            If Me.Materials Is Nothing Then Return 0

            Dim res As Boolean = False
            Dim dno As Boolean = False
            Dim plita As Boolean = False
            Dim lyuk As Boolean = False
            Dim opora As Boolean = False
            Dim forma As Integer
            For Each mm In Me.Materials
                forma = mm.Forma
                If forma = 0 Or forma = 8 Then
                    res = True
                    dno = True
                End If
                If forma = 6 Then
                    dno = True
                    res = True
                End If
                If forma = 1 Then dno = True
                If forma = 2 Or forma = 4 Then plita = True
                If forma = 5 Then lyuk = True
                If forma = 3 Then opora = True
            Next
            If res = True And dno = True And plita = True And lyuk = True And opora = True Then Return 0
            elems = "Не моду добавить это решение"
            elems = elems + vbCrLf + "Необходимо выбрать: "
            elems = elems + vbCrLf
            If res = False Then elems = elems + "  - элемент камеры колодца;" & vbCrLf
            If dno = False Then elems = elems + "  - дно;" & vbCrLf
            If plita = False Then elems = elems + "  - плита перекрытия;" & vbCrLf
            If opora = False Then elems = elems + "  - опорная плита;" & vbCrLf
            If lyuk = False Then elems = elems + "  - люк."
            Return 1
        End Function

        Public Sub AuotoComplectData()
            Dim h As Integer = Me.Hgorlovina
            Dim r As Boolean = False
            h = Math.Round(h / 50.0) * 50.0
            Dim hi() As Integer = {100, 150, 300, 350, 500, 600, 900, 1000}
            Dim hs As New List(Of Integer)
            For Each v As Integer In hi
                Dim val As Integer = Math.Truncate(h \ v)
                hs.Add(val)
            Next
            Dim minRes As Integer = 1000
            For Each v As Integer In hs
                If v > 0 Then
                    minRes = Math.Min(v, minRes)
                End If
            Next

        End Sub
        Private _fixedDno As String
        ''' <summary>
        ''' An empty or Nothing value reads as "Нет" and is stored that way.
        ''' </summary>
        Public Property FixedDno As String
            Get
                If _fixedDno = "" Then _fixedDno = "Нет"
                Return _fixedDno
            End Get
            Set(value As String)
                _fixedDno = value
            End Set
        End Property

        ''' <summary>
        ''' Applies Value only when StdVal_SetHval accepts its text form with cVerh. For the "Инд."
        ''' type it derives cH from Value minus cDno, and Hgorlovina from ground minus Value, both
        ''' in mm. Otherwise it moves cDno to Value minus cH and HPlit, then sets cZazor to Ymin
        ''' minus that bottom. Example: Value 102, cH 2000, HPlit 160 and Ymin 100.0 give cDno 99.84
        ''' and cZazor 160.
        ''' </summary>
        Public Sub SetGorlovinaParams(ByVal Value As Integer)

            Dim v As String = Value
            If psm_function_system.StdVal_SetHval(v, Me.cVerh, True, True) Then
                ' An exception, such as a missing Hzem0, is ignored, and fields written before it
                ' keep their new values.
                Try
                    If Me.IsCustomColodec Then
                        _cH = (Value - cDno) * 1000
                        _hgorlovina = (Me.Hzem0.H1.H - Value) * 1000
                    Else
                        _cDno = Value - (cH + HPlit) / 1000.0

                        _cZaz = (Me.Ymin - cDno) * 1000
                        _hgorlovina = (Me.Hzem0.H1.H - Value) * 1000
                    End If
                Catch ex As Exception

                End Try
            End If

        End Sub

        ''' <summary>
        ''' Reads through typeCol_, whose getter can change the type first.
        ''' </summary>
        Public Function IsCustomColodec() As Boolean
            Return typeCol_ = "Инд."
        End Function
        ''' <summary>
        ''' Acts only while the type is "Инд.": "Телефонная канализация" switches it to "ККСр-3-10",
        ''' and "Кабельная канализация" keeps "Инд.". In both cases height and diameter are copied
        ''' from the catalog entry when one is found. Any other case, including a type other than
        ''' "Инд.", sets the type to "Инд.".
        ''' </summary>
        Public Sub Set_DefaultColodecType(ByVal typeComm As String)
            If typeComm = "Телефонная канализация" And Me._typeCol = "Инд." Then
                _typeCol = "ККСр-3-10"

                Dim cl As psm_Colodec = functions.select_psm_colodecBytypeCol(_typeCol, typeComm)

                If Not cl Is Nothing Then
                    Me.cH = cl.GabaritCol.H1.H
                    Me.cDia = cl.GabaritCol.x
                End If
            ElseIf typeComm = "Кабельная канализация" And Me._typeCol = "Инд." Then

                Dim cl As psm_Colodec = functions.select_psm_colodecBytypeCol(_typeCol, typeComm)

                If Not cl Is Nothing Then
                    Me.cH = cl.GabaritCol.H1.H
                    Me.cDia = cl.GabaritCol.x
                End If

            Else
                _typeCol = "Инд."
            End If
        End Sub
        ''' <summary>
        ''' XmlSerializer skips both pipe links, so a deserialized instance has no pipes until they
        ''' are assigned.
        ''' </summary>
        <XmlIgnore()> _
        Public _LeftTrb As Communic
        <XmlIgnore()> _
        Public _RightTrb As Communic
        ''' <summary>
        ''' Prefers the left pipe's Trassa, and uses the right one only when there is no left pipe.
        ''' </summary>
        Function GetTrassa() As Trassa
            If Not _LeftTrb Is Nothing Then Return Me._LeftTrb.MyTrassa
            If Not _RightTrb Is Nothing Then Return Me._RightTrb.MyTrassa
            Return Nothing
        End Function
        ''' <summary>
        ''' Prefers the right pipe's AXE.x, otherwise uses the left pipe's AXE.base.x, and returns 0
        ''' with no pipes.
        ''' </summary>
        Function ProfXpos() As Double
            If Not _RightTrb Is Nothing Then Return _RightTrb.AXE.x
            If Not _LeftTrb Is Nothing Then Return _LeftTrb.AXE.base.x
            Return 0
        End Function
        ''' <summary>
        ''' Sets Hzem0 from the first relief line at the profile position scaled by the Trassa's
        ''' ms.x, and retries 0.01 earlier when no point comes back. Without a Trassa or relief
        ''' lines, Hzem0 keeps its value, and exceptions are ignored.
        ''' </summary>
        Public Sub CalcZem()
            Dim t As Trassa = GetTrassa()
            If t Is Nothing Then Exit Sub
            Dim mr As Double = t.ms.x
            Dim dist As Double = Me.ProfXpos
            If t.RelefLines Is Nothing = False Then
                Try
                    If t.RelefLines(0) Is Nothing = False Then
                        Hzem0 = t.RelefLines(0).pGetCurrentH(dist * mr, False)
                    End If
                    If Hzem0 Is Nothing Then
                        Hzem0 = t.RelefLines(0).pGetCurrentH(dist * mr - 0.01, False)
                    End If
                Catch ex As Exception

                End Try
            End If
        End Sub
        Public RZems As New List(Of piket)
        ''' <summary>
        ''' HPlit starts at 160 mm.
        ''' </summary>
        Private _Hplit As Integer = 160
        ''' <summary>
        ''' Ground point found by CalcZem, read by the neck, top and parameter calculations.
        ''' </summary>
        Public Hzem0 As piket
        Public Hzem1 As piket
        Public Hzem2 As piket
        Public pDno As piket
        Public pleft As piket
        Public pRight As piket

        Private _pContur As piket

        ''' <summary>
        ''' No pipes are set yet, so GetTrassa returns Nothing and CalcZem leaves Hzem0 unset.
        ''' </summary>
        Sub New()
            CalcZem()
        End Sub
        ''' <summary>
        ''' Stores the fields before CalcZem, which needs the pipes to find the Trassa.
        ''' </summary>
        Sub New(ByVal _gorl As Integer, ByVal st As String, ByVal col As Integer, ByVal Dia As Integer, ByVal leftTrb As Communic, ByVal rightTrb As Communic, ByVal _Number As String)
            _wgorlovina = _gorl
            _color = col
            Status = st
            _cDia = Dia
            _LeftTrb = leftTrb
            _RightTrb = rightTrb
            ' Guards against a missing left pipe or Trassa, in which case the type stays as it
            ' was.
            Try
                Set_DefaultColodecType(leftTrb.MyTrassa.TypeComm)
            Catch ex As Exception

            End Try

            _C_Number = _Number
            CalcZem()
        End Sub

        ''' <summary>
        ''' Checks the left pipe first, and returns "" with no pipe or on any error.
        ''' </summary>
        Function GetTypeComm() As String
            Try
                If Not _LeftTrb Is Nothing Then Return _LeftTrb.MyTrassa.TypeComm
                If Not _RightTrb Is Nothing Then Return _RightTrb.MyTrassa.TypeComm
            Catch ex As Exception

            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Left pipe levels come from AXE.base and right pipe levels from AXE. With no pipe it
        ''' returns BAD_VAL from settings, or 0 if the settings cannot be read.
        ''' </summary>
        Function Ymin() As Double

            If Not _RightTrb Is Nothing And Not _LeftTrb Is Nothing Then
                Return Math.Min(_LeftTrb.AXE.base.H1.H, _RightTrb.AXE.H1.H)
            Else
                If Not _RightTrb Is Nothing Then Return _RightTrb.AXE.H1.H
                If Not _LeftTrb Is Nothing Then Return _LeftTrb.AXE.base.H1.H
            End If
            Dim err As Double
            Try
                err = psm_Vars.psmSettings.BAD_VAL
            Catch ex As Exception
                err = 0
            End Try
            Return err
        End Function

        ''' <summary>
        ''' Highest pipe top, taken as axis level plus Dia_project in mm. Example: left 100.0 with
        ''' 300 and right 100.1 with 500 give max(100.3, 100.6) = 100.6. With no pipe it stays 0,
        ''' which CorrectDEfaultHGorlovinaVal treats as no data.
        ''' </summary>
        Function Ymax() As Double
            Dim res As Double = 0
            If Not _RightTrb Is Nothing And Not _LeftTrb Is Nothing Then
                Dim dr As Double = _LeftTrb.Dia_project / 1000.0
                Dim dl As Double = _RightTrb.Dia_project / 1000.0
                res = Math.Max(_LeftTrb.AXE.base.H1.H + dr, _RightTrb.AXE.H1.H + dl)
            Else
                If Not _RightTrb Is Nothing Then
                    res = _RightTrb.AXE.H1.H + _RightTrb.Dia_project / 1000.0
                End If
                If Not _LeftTrb Is Nothing Then
                    res = _LeftTrb.AXE.base.H1.H + _LeftTrb.Dia_project / 1000.0
                End If
            End If
            Dim y As Double = GetYConnect()
            If y <> psm_function_system.HErrVAl() Then
                res = Math.Max(res, y)
            End If
            Return res
        End Function

        Private Function GetYConnect() As Double
            Return psm_function_system.HErrVAl()
        End Function

        Public Property HPlit() As Integer
            Get
                Return _Hplit
            End Get
            Set(ByVal value As Integer)
                _Hplit = value
            End Set
        End Property
        Private _cVerh As Double
        Public Property cVerh() As Double
            Get
                ' Fills an unset top on first read from Ymin plus the height, forcing _cH to 2000
                ' mm when it is 0. The raw field is used, so the 780 default of cH does not apply
                ' here. Example: Ymin 100.0 and _cH 0 give 102.0.
                If Ymin() <> 0 AndAlso _cVerh = 0 Then
                    If _cH = 0 Then
                        _cH = 2000
                    End If
                    Try
                        If Ymin() <> psm_Vars.psmSettings.BAD_VAL Then
                            _cVerh = Ymin() + _cH / 1000.0
                        End If
                    Catch ex As Exception

                    End Try

                End If
                Return _cVerh
            End Get
            Set(ByVal value As Double)
                _cVerh = value
                Try
                    ' 0 or BAD_VAL is replaced by the ground height, and without Hzem0 the given
                    ' value stays.
                    If value = 0 Or value = psm_Vars.psmSettings.BAD_VAL Then
                        Try
                            _cVerh = Me.Hzem0.H1.H
                        Catch ex As Exception

                        End Try
                    End If
                Catch ex As Exception
                End Try

            End Set
        End Property
        Private _cDno As Double
        Public Property cDno() As Double
            Get
                Try
                    ' An unset bottom takes Ymin on read, unless Ymin is BAD_VAL.
                    If _cDno = 0 And Ymin() <> psm_Vars.psmSettings.BAD_VAL Then
                        _cDno = Ymin()
                    End If
                Catch ex As Exception

                End Try

                Return _cDno
            End Get
            Set(ByVal value As Double)
                _cDno = value
            End Set
        End Property
        ''' <summary>
        ''' Ensures the ground point. When ground minus the neck height in mm lies below Ymax, it
        ''' resets the neck to 100 and passes that to SetGorlovinaParams. Returns early when Ymax is
        ''' 0.
        ''' </summary>
        Public Sub CorrectDEfaultHGorlovinaVal()
            If Me.Hzem0 Is Nothing Then CalcZem()
            If Me.Hzem0 Is Nothing = False Then
                Dim v As Double = Ymax()
                If v = 0 Then Return
                If Me.Hzem0.H1.H - _hgorlovina / 1000.0 < v Then
                    _hgorlovina = 100
                    SetGorlovinaParams(_hgorlovina)
                End If
            End If
        End Sub
        Private _hgorlovina As Integer
        Public Property Hgorlovina() As Integer
            Get
                ' Telecom types get 225 mm when the value is unset.
                If GetTypeComm() = "Телефонная канализация" Or GetTypeComm() = "Кабельная канализация" Then
                    If _hgorlovina = 0 Then _hgorlovina = 225
                End If
                Try
                    ' A def_H_GOLOV setting of 0 or more replaces the stored value on every read.
                    ' It also recomputes cVerh as ground minus neck and cH as top minus bottom, so
                    ' reading this property changes both. Example: ground 103.0, setting 500 and
                    ' cDno 100.0 give cVerh 102.5 and cH 2500.
                    If psm_Vars.psmSettings IsNot Nothing Then
                        If psm_Vars.psmSettings.def_H_GOLOV >= 0 Then
                            _hgorlovina = psm_Vars.psmSettings.def_H_GOLOV
                            Dim v As Integer = _hgorlovina
                            Try
                                Me.cVerh = Me.Hzem0.H1.H - v / 1000.0
                                Me.cH = (Me.cVerh - cDno) * 1000.0
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                Catch ex As Exception

                End Try
                Return _hgorlovina
            End Get
            Set(ByVal value As Integer)
                If Me.Hzem0 Is Nothing Then CalcZem()

                If Me.Hzem0 Is Nothing = False Then
                    ' A neck that would put the top below Ymin is forced to 0 and passed to
                    ' SetGorlovinaParams before being stored.
                    If Me.Hzem0.H1.H - value / 1000.0 < Ymin() Then
                        value = 0
                        SetGorlovinaParams(value)
                    End If
                End If


                _hgorlovina = value
            End Set
        End Property
        Private _cH As Integer
        Public Property cH() As Integer
            Get
                ' Telecom types read an unset height as 780 mm and store it.
                If GetTypeComm() = "Телефонная канализация" Or GetTypeComm() = "Кабельная канализация" Then
                    If _cH = 0 Then _cH = 780
                End If

                Return _cH
            End Get
            Set(ByVal value As Integer)
                _cH = value
            End Set
        End Property
        Private _cZaz As Integer = 0
        Public Property cZazor() As Integer
            Get
                ' For telecom types a negative gap reads as 300 mm, while other types return it
                ' unchanged.
                If GetTypeComm() = "Телефонная канализация" Or GetTypeComm() = "Кабельная канализация" Then
                    If _cZaz < 0 Then _cZaz = 300
                End If
                Return _cZaz
            End Get
            Set(ByVal value As Integer)
                _cZaz = value
            End Set
        End Property
        <Browsable(False)> _
        Public Property ID_Plita As String
        Private _cDia As Integer
        Public Property cDia() As Integer
            Get
                Return _cDia
            End Get
            Set(ByVal value As Integer)
                _cDia = value
            End Set
        End Property
        Private _typeCol As String = ""
        Public Property typeCol_() As String
            Get
                ' Called for the right pipe, then for the left pipe only while the type is still
                ' "Инд.". A missing pipe only skips its call.
                If _typeCol = "Инд." Then
                    Try
                        Set_DefaultColodecType(Me._RightTrb.MyTrassa.TypeComm)
                    Catch ex As Exception

                    End Try
                    Try
                        If _typeCol = "Инд." Then Set_DefaultColodecType(Me._LeftTrb.MyTrassa.TypeComm)
                    Catch ex As Exception

                    End Try

                End If
                Return _typeCol
            End Get
            Set(ByVal value As String)
                _typeCol = value
                Try
                    ' Looks the type up with the active Trassa's TypeComm rather than this
                    ' instance's pipes. It copies the height always, and the diameter only for
                    ' types other than "Инд.". A failed lookup leaves both unchanged.
                    Dim cl As psm_Colodec = functions.select_psm_colodecBytypeCol(_typeCol, psm_Vars.ActiveTrassa.TypeComm)
                    If Not cl Is Nothing Then
                        Me.cH = cl.GabaritCol.H1.H
                        If Me.IsCustomColodec = False Then
                            Me.cDia = cl.GabaritCol.x
                        End If
                    End If
                Catch ex As Exception

                End Try

            End Set
        End Property
        Private _color As Integer
        Public Property Color() As Integer
            Get
                Return _color
            End Get
            Set(ByVal value As Integer)
                _color = value
            End Set
        End Property
        Private _wgorlovina As Integer
        Public Property Wgorlovina() As Integer
            Get
                ' 0 or a negative value reads as 840 mm and is stored.
                If _wgorlovina <= 0 Then
                    _wgorlovina = 840
                End If
                Return _wgorlovina
            End Get
            Set(ByVal value As Integer)
                _wgorlovina = value
            End Set
        End Property

        Public Property pContur() As piket
            Get
                Return _pContur
            End Get
            Set(ByVal value As piket)
                _pContur = value
            End Set
        End Property
        Private _Status As String
        Public Property Status() As String
            Get
                ' Empty or Nothing reads as "Проектируемый" and is stored.
                If _Status = "" Then _Status = "Проектируемый"

                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = value
            End Set
        End Property
        Private _C_Number As String
        Public Property Col_Number() As String
            Get
                Return _C_Number

            End Get
            Set(ByVal value As String)
                _C_Number = value

            End Set
        End Property
    End Class
End Namespace
