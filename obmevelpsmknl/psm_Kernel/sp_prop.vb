' Property-grid value types for a height mark (Otmetka), a 3D point, and two section sizes, plus
' descrS and descrH, which carry pipe height data. Otmetka keeps its own height and type and
' copies both into a shared descrH whenever either property is set. descrH raises its single
' registered ChangePiket delegate when its H actually changes, so editing an Otmetka in a grid can
' notify the owning Communic. The classes with ExpandableObjectConverter return an empty ToString,
' so their collapsed grid rows show no summary text.
Imports obmevel.psm_knl.psm_Kernel
Imports psm_atm.obmevel
Imports psm_atm.pr_filtres
Imports psm_atm.psm_sys
Imports psm_atm.sys_prFilter
Imports psm_atm.sys_prFilter.support_function
Imports psm_atm.sys_prFilter.sys_filter_propertyBase
Imports System.ComponentModel
Namespace psm_Kernel


    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Otmetka
        Inherits sys_filter_propertyBase

#Region "Scale"
        Dim _val As Double
        <Description("Высота, м."), DisplayName("Высота")> _
        Public Property Val() As String
            Get
                Return StdVal_ToString(_val, "000.00")
            End Get
            Set(ByVal value As String)
                ' StdVal_SetHval receives the text together with _val; whatever _val holds
                ' afterwards is what SetMedescrH copies into medescrH.
                StdVal_SetHval(value, _val, True, True)
                ' Setting Val updates medescrH in place, so a handler registered on it
                ' is kept and runs when the height changes.
                SetMedescrH()

            End Set
        End Property


        Dim _typ As String
        <TypeConverter(GetType(sys_prFilter.DynamicPropertyList)), Description("Тип отметки"), DisplayName("Тип")> _
        Property oType As String
            Get
                Return _typ
            End Get
            Set(ByVal value As String)
                _typ = value
                ' Changing the type also updates medescrH in place, keeping any
                ' registered handler.
                SetMedescrH()
            End Set
        End Property

        ''' <summary>Updates medescrH in place, or makes it when there is none yet.</summary>
        Private Sub SetMedescrH()
            ' medescrH is Nothing after the parameterless constructor, or when the other
            ' constructor is given Nothing.
            If medescrH Is Nothing Then
                ' The descrH constructor writes mH directly, so creating it raises no notification
                ' and no handler is registered yet.
                medescrH = New descrH(_val, _typ)
            Else
                ' type is assigned before H, so when the H setter raises its notification, type
                ' already holds the new value.
                medescrH.type = _typ
                medescrH.H = _val
            End If
        End Sub

        ''' <summary>
        ''' Picks the Communic treated as currently edited. With no Fmain_, it returns LastEditComm,
        ''' which may be Nothing. With a hidden Fmain_ and a LastEditComm, it returns LastEditComm.
        ''' With an active trassa whose index is not -1, it returns GetEditComm, or Nothing when
        ''' GetEditPeresID is "-1". Without an active trassa it returns ActiveExComm.
        ''' </summary>
        Function Active_ExComm() As Communic
            If Not Fmain_ Is Nothing Then
                If Not psm_Global.psm_Vars.LastEditComm Is Nothing And Not Fmain_.Visible Then
                    Return psm_Global.psm_Vars.LastEditComm
                End If
            Else
                Return psm_Global.psm_Vars.LastEditComm
            End If

            If Not psm_Global.psm_Vars.ActiveTrassa Is Nothing And Not psm_Global.psm_Vars.ActiveTrassaIndex = -1 Then
                If Not psm_Global.psm_Vars.ActiveTrassa.GetEditPeresID = "-1" Then Return psm_Global.psm_Vars.ActiveTrassa.GetEditComm
            Else
                Return psm_Global.psm_Vars.ActiveExComm
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The expandable converter's string form falls back to ToString, so the grid row shows
        ''' nothing beside the expand button.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""
        End Function
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Fields are written directly, not through the setters, so dH is stored as given and is
        ''' not synced with nval and ntype until Val or oType is set.
        ''' </summary>
        Public Sub New(ByVal nval As Double, ByVal ntype As String, ByRef dH As descrH, ByVal _forOnlyTrb As Boolean)
            forOnlyTrub = _forOnlyTrb
            _val = nval
            _typ = ntype
            medescrH = dH
        End Sub
        ''' <summary>
        ''' Holds a reference, so in-place updates from SetMedescrH are visible to every other
        ''' holder of the same descrH.
        ''' </summary>
        Public medescrH As descrH
        Public forOnlyTrub As Boolean

#End Region

    End Class


    <System.Serializable()> Public Class Point3d
        Inherits psm_atm.obmevel.psm_point2d
        Sub New()

        End Sub
        Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            MyBase.New(x, y)
            _z = z
        End Sub
        Dim _z As Double

        Public Property z() As Double
            Get
                Return _z
            End Get
            Set(ByVal value As Double)
                _z = value
            End Set
        End Property
        ''' <summary>
        ''' Commas become dots, so the result uses a dot whatever the culture's decimal separator.
        ''' For example, z = 5.3 gives "005.30".
        ''' </summary>
        Function FZ(Optional ByVal frm As String = "000.00") As String
            Return Replace(Format(z, frm), ",", ".")
        End Function
    End Class

    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
 Public Class SemplGabarit
        Inherits sys_filter_propertyBase

        Public Sub New()
            _x = 0
            _y = 0
        End Sub
        ''' <summary>
        ''' The Try swallows any failure, such as a Nothing size, leaving 0 by 0 (or only _y at 0 if
        ''' reading y fails).
        ''' </summary>
        Public Sub New(ByVal size As psm_atm.obmevel.psm_point2d)
            _x = 0
            _y = 0
            Try
                _x = size.x
                _y = size.y
            Catch ex As Exception

            End Try

        End Sub

        Private _x As Integer
        Private _y As Integer

        <Description("Ширина, мм."), DisplayName("Ширина")> _
        Public Property w() As Integer
            Get
                Return _x
            End Get
            Set(ByVal value As Integer)
                _x = value
            End Set
        End Property


        <Description("Высота, мм."), DisplayName("Высота")> _
        Public Property h() As Integer
            Get
                Return _y
            End Get
            Set(ByVal value As Integer)
                _y = value
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return ""
        End Function
    End Class
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class Gabarit
        Inherits sys_filter_propertyBase
        Public Sub New()
            _x = "100"
            _y = "100"
        End Sub
        ''' <summary>
        ''' Coordinates are multiplied by 1000; for example, size.x = 0.25 gives "250". Any failure
        ''' keeps the "100" default.
        ''' </summary>
        Public Sub New(ByVal size As psm_atm.obmevel.psm_point2d)
            _x = "100"
            _y = "100"
            Try
                _x = size.x * 1000
                _y = size.y * 1000
            Catch ex As Exception

            End Try
        End Sub
        Private _x As String
        Private _y As String

        <Description("Ширина сечения, мм."), DisplayName("Ширина")> _
        Public Property w() As String
            Get
                Return _x
            End Get
            Set(ByVal value As String)
                ' The value is reset to "100" first, so only numeric, non-zero input replaces it,
                ' stored as an absolute integer. For example, "-150.6" becomes "151", while "abc"
                ' or "0" yields "100".
                _x = "100"
                If IsNumeric(value) AndAlso _CDBL(value) <> 0 Then
                    _x = Math.Abs(CInt(value)).ToString
                End If
            End Set
        End Property


        <Description("Высота сечения, мм."), DisplayName("Высота")> _
        Public Property h() As String
            Get
                Return _y
            End Get
            Set(ByVal value As String)
                ' Same rule as w: non-numeric or zero input leaves "100".
                _y = "100"
                If IsNumeric(value) AndAlso _CDBL(value) <> 0 Then
                    _y = Math.Abs(CInt(value)).ToString
                End If
            End Set
        End Property


        Public Overrides Function ToString() As String
            Return ""
        End Function
    End Class


#Region "descrS"
    '*************************************************************************
    'Класс характеризующий списки пикетов
    '*************************************************************************
    <Serializable()> Public Class descrS
        Private _size As piket
        ''' <summary>
        ''' A new descrS starts with a count of 1.
        ''' </summary>
        Private _tCount As Integer = 1
        Property tCount As Integer
            Get
                Return _tCount
            End Get
            Set(ByVal value As Integer)
                _tCount = value
            End Set
        End Property
        Property Size As piket
            Get
                Return _size
            End Get
            Set(ByVal value As piket)
                _size = value
            End Set
        End Property

    End Class

    <Serializable()> Public Class descrH

        ''' <summary>
        ''' trb is skipped by XML serialization, and Notify is private, so a deserialized descrH has
        ''' no handler until RegisterHandler is called again.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public trb As Communic
        Private mtype As String
        Private mH As Double


        Public Delegate Sub ChangePiket(ByVal sender As Communic, ByVal NewValue As Double)
        Private Notify As ChangePiket
        ''' <summary>
        ''' Only the first registration takes effect; later calls are ignored, including their _trb,
        ''' and nothing here removes a handler.
        ''' </summary>
        Public Sub RegisterHandler(ByVal _del As ChangePiket, ByVal _trb As Communic)

            If Me.Notify Is Nothing Then
                Notify = _del
                trb = _trb
            End If
        End Sub
        Property [type] As String
            Get
                Return mtype
            End Get
            Set(ByVal value As String)
                mtype = value
            End Set
        End Property

        Property H As Double
            Get
                Return mH
            End Get
            Set(ByVal value As Double)
                ' The handler runs only when one exists and the value really changes. For example,
                ' setting 12.5 over 12.5 calls nothing. mH is assigned before the call, so a
                ' handler reading H sees the new value.
                If Me.Notify IsNot Nothing AndAlso Not mH = value Then
                    mH = value
                    Me.Notify(Me.trb, value)
                Else
                    mH = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' The Double.MinValue sentinel is replaced by HErrVAl(). When asProjectPiket is set, Frmt
        ''' is overridden by the global F_PIK_PR. Dots become commas, so H = 7.25 prints "007,25".
        ''' </summary>
        Public Function FH(ByVal asProjectPiket As Boolean, Optional ByVal Frmt As String = "000.00") As String
            Dim hl As Double = 0
            hl = H
            If H = Double.MinValue Then hl = HErrVAl()
            If asProjectPiket Then Frmt = psm_Global.psm_Vars.F_PIK_PR
            Return Replace(Format(hl, Frmt), ".", ",")
        End Function

        Sub New()
        End Sub

        ''' <summary>
        ''' mH is written directly, bypassing the H setter's notification.
        ''' </summary>
        Sub New(ByVal newH As Double, Optional ByVal newtype As String = "не определен")
            mH = newH
            mtype = newtype
        End Sub
    End Class

#End Region

End Namespace
