' Keeps the sizes of one pipe support (oH, oW, pW) and links it lazily to its SecTruba and section
' so that derived values can read the pipe's geometry. The links are filled by the four-argument
' constructor or by SetAllMyObj, which walks all six pipes of a section, the active one when none
' is given. When the section's Log_Pov() is true, setting oH resizes the pipe's DIST_AXE and DIST
' through SetSize. pH and fpH read that geometry back, and VisOp drives the DynamicPropertyFilter
' marks on pW and pH.
Imports obmevel.psm_knl.psm_Kernel
Imports obmevel.psm_atm


Namespace psm_uni_Sec


#Region "Класс Опора"

    ''' <summary>
    ''' Класс Опора
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Class TrbOpora

        Inherits sys_filter_propertyBase

        ''' <summary>
        ''' Backing fields for oH, oW and pW, in millimetres per the property descriptions; SetoH
        ''' writes _oH directly.
        ''' </summary>
        Private _oH As Integer = 0
        Private _oW As Integer = 0
        Private _pW As Integer = 0
        ''' <summary>
        ''' Моя труба
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Private _myTrb As SecTruba
        ''' <summary>
        ''' Моё сечение
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public MySec As psm_Universal_Sec

        ''' <summary>
        ''' Установить в пути на свежем проекте ВСЕ мои обьекты
        ''' </summary>
        Private Sub SetAllMyObj(ByVal sec As psm_Universal_Sec)
            ' Points the OPORA of each of the six pipes back to its own pipe and section. With no section
            ' given, the active section is used instead.
            Try
                If sec Is Nothing Then sec = psm_Global.psm_Vars.uActiveSec

                sec.Truba1.OPORA._myTrb = sec.Truba1
                sec.Truba1.OPORA.MySec = sec
                sec.Truba2.OPORA._myTrb = sec.Truba2
                sec.Truba2.OPORA.MySec = sec
                sec.Truba3.OPORA._myTrb = sec.Truba3
                sec.Truba3.OPORA.MySec = sec
                sec.Truba4.OPORA._myTrb = sec.Truba4
                sec.Truba4.OPORA.MySec = sec
                sec.Truba5.OPORA._myTrb = sec.Truba5
                sec.Truba5.OPORA.MySec = sec
                sec.Truba6.OPORA._myTrb = sec.Truba6
                sec.Truba6.OPORA.MySec = sec


            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns the linked pipe, first calling SetAllMyObj when the link is empty. SetAllMyObj
        ''' links only the OPORA objects of the six pipes of sec or of the active section, so a
        ''' support not owned by one of them keeps _myTrb as Nothing and Nothing is returned.
        ''' </summary>
        Private Function f_myTrb(ByVal sec As psm_Universal_Sec) As SecTruba

            If _myTrb Is Nothing Then
                Call SetAllMyObj(sec)
            End If
            Return _myTrb
        End Function


        ''' <summary>
        ''' Leaves both links empty; f_myTrb, pH or fpH fill them later through SetAllMyObj.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Links at once and takes the section from MyTrb, so MyTrb must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal oH As Integer, ByVal oW As Integer, ByVal pW As Integer, ByVal MyTrb As SecTruba)

            Me._oH = oH
            Me._oW = oW
            Me._pW = pW
            Me._myTrb = MyTrb
            MySec = Me._myTrb.MySec

        End Sub

        ''' <summary>
        ''' Stores the height without the DIST_AXE and DIST resizing done by the oH setter.
        ''' </summary>
        Public Sub SetoH(ByVal val As Integer)
            _oH = val
        End Sub

        <ComponentModel.Description("Высота опоры под трубу, мм.")>
        <ComponentModel.DisplayName(" Высота опоры")>
        Public Property oH As Integer
            Get
                Return _oH
            End Get
            Set(ByVal value As Integer)
                _oH = value
                Try
                    ' Called first so that _myTrb and MySec are linked before MySec is read. Any
                    ' failure, such as no linked section, is swallowed after _oH is already
                    ' stored, leaving the geometry unchanged.
                    Call f_myTrb(Nothing)
                    If MySec.Log_Pov() Then
                        ' The Double halves are rounded to Integer; a trbD of 200 gives 100, so oH
                        ' 150 passes 250 as the last SetSize argument of DIST_AXE.
                        Dim halfD0 As Integer = f_myTrb(Nothing).trbD(0, False) / 2
                        Dim halfD1 As Integer = f_myTrb(Nothing).trbD(1, False) / 2
                        With _myTrb.DIST_AXE
                            .SetSize(.Left, .Top, .Right, value + halfD0)
                        End With
                        ' Reads DIST_AXE.Bottom after the first SetSize, so the two With blocks
                        ' must stay in this order; a trbD(1, False) of 180 subtracts 90.
                        With _myTrb.DIST
                            .SetSize(.Left, .Top, .Right, _myTrb.DIST_AXE.Bottom - halfD1)
                        End With
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property


        <ComponentModel.Description("Ширина опоры по трубу, мм.")>
        <ComponentModel.DisplayName(" Ширина опоры")>
        Public Property oW As Integer
            Get
                Return _oW
            End Get
            Set(ByVal value As Integer)
                _oW = value
            End Set
        End Property

        ''' <summary>
        ''' Ties the visibility of pW to VisOp returning "True".
        ''' </summary>
        <psm_knl.sys_prFilter.DynamicPropertyFilter("VisOp", "True")>
        <ComponentModel.Description("Ширина бетонного основания под опору, мм.")>
        <ComponentModel.DisplayName("Ширина осн.")>
        Public Property pW As Integer
            Get
                Return _pW
            End Get
            Set(ByVal value As Integer)
                _pW = value
            End Set
        End Property


        <ComponentModel.Browsable(False)>
        Public ReadOnly Property VisOp As Boolean
            Get
                Try
                    ' Without a link it asks the active section. A failed lookup falls through to
                    ' Return Nothing, which for a Boolean is False.
                    If _myTrb Is Nothing Then
                        Return psm_Global.psm_Vars.uActiveSec.Log_KanOp()
                    Else
                        Return MySec.Log_KanOp()
                    End If

                Catch ex As Exception

                End Try

                Return Nothing
            End Get
        End Property


        <psm_knl.sys_prFilter.DynamicPropertyFilter("VisOp", "True")>
        <ComponentModel.Description("Высота бетонного основания под опору, мм.")>
        <ComponentModel.DisplayName("Высота осн.")>
        Public ReadOnly Property pH As Integer
            Get
                Try
                    If _myTrb Is Nothing Then Call SetAllMyObj(Nothing)
                    ' Works back from the geometry written by the oH setter: a DIST_AXE.Bottom of
                    ' 400, oH 150 and trbD(0, False) 200 give 400 - 150 - 100 = 150. Any failure,
                    ' including an unlinked support, gives 0.
                    Return _myTrb.DIST_AXE.Bottom - oH - _myTrb.trbD(0, False) / 2
                Catch
                    Return 0
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Высота бетонного основания под опору, мм.
        ''' </summary>
        Public Function fpH(ByVal sec As psm_Universal_Sec) As Integer
            ' Same as pH, except that the link is sought in the given section rather than the
            ' active one; once linked, sec is ignored.
            Try
                If _myTrb Is Nothing Then Call SetAllMyObj(sec)
                Return _myTrb.DIST_AXE.Bottom - oH - _myTrb.trbD(0, False) / 2
            Catch
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' Returns empty text, so the expandable converter shows no summary beside the nested
        ''' fields.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""
        End Function

    End Class

#End Region

End Namespace
