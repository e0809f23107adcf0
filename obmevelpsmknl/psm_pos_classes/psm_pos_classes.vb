Imports System.ComponentModel
Imports obmevel.psm_knl.psm_Kernel

Namespace psm_pos_classes

    ''' <summary>
    ''' Shoring of one POS section of a route: the section from X1 to X2 of the profile, its mean
    ''' depth and the pipe MyTechTrb whose cross-section sets the trench.
    ''' </summary>
    <Serializable()>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class Data_Kreplenie
        Inherits POS_TypeUchstok

        Private _MyTechTrb As Communic

        Public Sub New(ByVal Hsr As Double, ByVal MyTrs As Trassa, ByVal TechTrb As Communic, ByVal x1 As Double, ByVal x2 As Double)
            MyBase.New(Hsr, MyTrs)
            _MyTechTrb = TechTrb
            Me.X1 = x1
            Me.X2 = x2
        End Sub

        <Browsable(False)>
        Public ReadOnly Property MyTechTrb As Communic
            Get
                Return _MyTechTrb
            End Get
        End Property

        ''' <summary>Length of the section, m.</summary>
        <DisplayName("12. Длина участка, м")>
        <Category("Конструкция крепления")>
        Public ReadOnly Property LenUch As Double
            Get
                Return X2 - X1
            End Get
        End Property

        ''' <summary>Width of the trench of the section's pipe, mm; 0 without a pipe.</summary>
        <DisplayName("13. Ширина траншеи, мм")>
        <Category("Конструкция крепления")>
        Public ReadOnly Property Transh_Width As Double
            Get
                If _MyTechTrb Is Nothing Then Return 0
                Return _MyTechTrb.trnW
            End Get
        End Property
    End Class

    ''' <summary>A POS section of a route with its shoring and its volumes.</summary>
    <Serializable()>
    Public Class POS_UCHASTOK
        Inherits VMS

        Public Sub New()
        End Sub

        Public Sub New(ByVal v As pos_VData, ByVal krepl As Data_Kreplenie)
            MyBase.New(Nothing, v, krepl)
        End Sub

        <Browsable(False)>
        Public Property _pos_v As pos_VData
            Get
                Return _pos_v_LOC
            End Get
            Set(value As pos_VData)
                _pos_v_LOC = value
            End Set
        End Property

        Public Shadows ReadOnly Property KREPL As Data_Kreplenie
            Get
                Return TryCast(_pos_vkreplenie, Data_Kreplenie)
            End Get
        End Property

        Public Sub SetV_LOC(ByVal v As pos_VData)
            _pos_v_LOC = v
        End Sub
    End Class

    ''' <summary>
    ''' A stretch of a route from x1 to x2 with the mean depth Hsr of its trench and the pipe Trb
    ''' it lies on, used to cut a route into POS sections.
    ''' </summary>
    Public Class LocalPOS
        Public x1 As Double
        Public x2 As Double
        Public Hsr As Double
        Public Trb As Communic

        Public Sub New(ByVal Hsr As Double, ByVal trb As Communic, ByVal x1 As Double, ByVal x2 As Double)
            Me.Hsr = Hsr
            Me.Trb = trb
            Me.x1 = x1
            Me.x2 = x2
        End Sub

        ''' <summary>The stretch from this one's start to other's end, with the length-weighted mean depth.</summary>
        Public Function Union(ByVal other As LocalPOS) As LocalPOS
            Dim l1 As Double = x2 - x1
            Dim l2 As Double = other.x2 - other.x1
            Dim h As Double = Hsr
            If l1 + l2 > 0 Then h = (Hsr * l1 + other.Hsr * l2) / (l1 + l2)
            Return New LocalPOS(h, Trb, x1, other.x2)
        End Function

        ''' <summary>
        ''' True when other can join this stretch into one POS section: both lie on pipes of the
        ''' same cross-section and need the same shoring (the same step of the steel struts for
        ''' their depths).
        ''' </summary>
        Public Function CriteriaPOS(ByVal other As LocalPOS, ByVal trs As Trassa) As Boolean
            If Trb Is Nothing Or other.Trb Is Nothing Then Return False
            Dim u1 = Trb.GetSecObj()
            Dim u2 = other.Trb.GetSecObj()
            If u1 Is Nothing Or u2 Is Nothing OrElse Not u1.Equals(u2) Then Return False
            Dim k As New POS_TypeUchstok(Hsr, trs)
            Return k.comm_pos_select_StepTrubs(Hsr) = k.comm_pos_select_StepTrubs(other.Hsr)
        End Function
    End Class

End Namespace

Namespace psm_pos
    ''' <summary>Extended shoring data of a POS section, edited in the grid.</summary>
    <Serializable()>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class KREPL_ADD_DATA
        Inherits sys_filter_propertyBase

        <Description("Шаг стальных распорок, м.")>
        <DisplayName("Шаг распорок, м.")>
        Public Property krStepRaspor As String

        <Description("Номер двутавра пояса")>
        <DisplayName("Двутавр")>
        Public Property krDvutavr As String

        <Description("Количество ярусов распорок")>
        <DisplayName("Ярусов распорок")>
        Public Property krCountRaspor As String

        Public Overrides Function ToString() As String
            Return ""
        End Function
    End Class
End Namespace
