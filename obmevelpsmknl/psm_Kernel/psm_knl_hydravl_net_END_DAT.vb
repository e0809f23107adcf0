' Holds the data for one trench section of a water-supply network, its shoring and its earthwork
' volumes, in serializable classes that a property grid displays. POS_TypeUchstok keeps the
' section's mean depth, its start and end positions and its shoring counts, and derives two values
' from depth through fixed threshold tables. pos_VData carries a set of volumes plus a mean depth,
' which can be taken from a POS_TypeUchstok. VMS groups one shoring object with two volume sets,
' one for the section and one for the whole network, so the grid can show them as one object. The
' numbered display names order the rows, and the volume and depth properties pass their values
' through format strings before returning them.
Imports psm_crt_civil_types
Imports obmevel.psm_knl.psm_Global
Namespace psm_Kernel

        ''' <summary>
        ''' Класс описывает крепление участка узла сети водоснабжения
        ''' </summary>
        <Serializable()> _
        <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
        Public Class POS_TypeUchstok

            ''' <summary>
            ''' Read as the shoring type by Kreplenie_type; nothing in this class assigns it, so it
            ''' stays 0 unless set by other means.
            ''' </summary>
            Private _pos_type As Integer
            Private _hsr As Double
            Private _Len As Double
            Private _StepTruba As Integer
            Private _CountDT As Integer
            Private _NumDT As Integer
            Private _CountRaspoka As Integer
            ''' <summary>
            ''' Numeric state for the section's geometry and shoring parts; _hsr is set only by the
            ''' constructor and drives both depth tables.
            ''' </summary>
            Private _WTranshea As Double
            Private _Htrb As Double

            ''' <summary>
            ''' Section start and end positions in raw units; Disp_X1 and Disp_X2 scale them for
            ''' display.
            ''' </summary>
            Private _X1 As Double
            Private _X2 As Double
            Private _MidH As Double
            Private _midOtmetka As Double
            Private _HZem
            ''' <summary>
            ''' Defaults to 219, and the Dtrb setter keeps it positive.
            ''' </summary>
            Private _Dtrb As Integer = 219
            ''' <summary>
            ''' Kept so the display properties can divide positions by _MyTrs.ms.x.
            ''' </summary>
            Private _MyTrs As Trassa

            Public Overrides Function ToString() As String
                Return ""
            End Function

            ''' <summary>
            ''' The mean depth is fixed here, because SR_H has no setter, so StepTrub and
            ''' pos_VData's depth always use the value given at construction.
            ''' </summary>
            Public Sub New(ByVal Hsr As Double, ByRef MyTrs As Trassa)
                _hsr = Hsr
                _MyTrs = MyTrs
            End Sub

#Region "Public Properties"

            ''' <summary>Mean depth of the section, m.</summary>
            <System.ComponentModel.Browsable(False)> _
            Public ReadOnly Property SR_H() As Double
                Get
                    Return _hsr
                End Get
            End Property

            ''' <summary>
            ''' Hidden from the grid; the grid shows the formatted Disp_X1 and Disp_X2 instead.
            ''' </summary>
            <System.ComponentModel.Browsable(False)> _
            Public Property X1() As Double
                Get
                    Return _X1
                End Get
                Set(ByVal value As Double)
                    _X1 = value
                End Set
            End Property

            <System.ComponentModel.Browsable(False)> _
           Public Property X2() As Double
                Get
                    Return _X2
                End Get
                Set(ByVal value As Double)
                    _X2 = value
                End Set
            End Property
            ''' <summary>
            ''' Renders X1 divided by _MyTrs.ms.x with two decimals, e.g. X1 = 250 and a divisor of
            ''' 100 give "2.50".
            ''' </summary>
            <System.ComponentModel.DisplayName("10. Начало")> _
            <System.ComponentModel.Category("Конструкция крепления")> _
            <System.ComponentModel.Description("Начало учатска, м")> _
            Public ReadOnly Property Disp_X1() As String
                Get
                    Try
                        Return Format(Me._X1 / _MyTrs.ms.x, "0.00")
                    Catch ex As Exception
                        ' If the division throws, for example when _MyTrs is Nothing, the integer
                        ' 0 is returned and becomes the string "0", so the grid never shows an
                        ' exception.
                        Return 0
                    End Try

                End Get
            End Property


            <System.ComponentModel.Category("Конструкция крепления")> _
            <System.ComponentModel.DisplayName("11. Конец")> _
               <System.ComponentModel.Description("Конец учатска, м")> _
            Public ReadOnly Property Disp_X2() As String
                Get
                    Try
                        Return Format(Me._X2 / _MyTrs.ms.x, "0.00")
                    Catch ex As Exception
                        Return 0
                    End Try

                End Get

            End Property
#End Region

            ''' <summary>
            ''' Maps mean depth to a spacing count: 2 only when depth is strictly between 3 and 3.6,
            ''' otherwise 1. For example, 3.2 gives 2, and 4.5 or 2.8 give 1.
            ''' </summary>
            Public Function comm_pos_select_StepTrubs(ByVal Htrn As Double) As Double
                Dim HTRB As Integer = 1

                ' Both bounds are exclusive, so exactly 3 and exactly 3.6 stay at the default 1.
                If Htrn > 3 And Htrn < 3.6 Then
                    HTRB = 2
                End If


                If Htrn >= 3.6 And Htrn <= 4.1 Then
                    HTRB = 1
                End If

                Return HTRB

            End Function
            ''' <summary>
            ''' Depth-to-value table: depths up to 3 return a flat 3, and deeper sections return
            ''' depth + a band addition + 0.3. For example, 4.5 falls in the band from 4.1 to 5.1,
            ''' which adds 3.2, giving 4.5 + 3.2 + 0.3 = 8.0.
            ''' </summary>
            Public Function comm_pos_select_HTrubs(ByVal Htrn As Double) As Double

                ' This early return means the result jumps from 3 at depth 3.0 to about 5.8 just
                ' above it (3.0 + 2.5 + 0.3).
                If Htrn <= 3 Then
                    Return 3
                End If

                Dim Sum As Double
                Dim DumD As Double

                Sum = 0
                DumD = 0

                If Htrn > 3 And Htrn <= 3.5 Then
                    DumD = 2.5
                End If

                ' The bands meet without gaps: (3, 3.5], (3.5, 4.1), [4.1, 5.1), [5.1, 6], (6, 7]
                ' and above 7. Each depth above 3 therefore picks exactly one addition.
                If Htrn > 3.5 And Htrn < 4.1 Then
                    DumD = 2.7
                End If

                If Htrn >= 4.1 And Htrn < 5.1 Then
                    DumD = 3.2
                End If

                If Htrn >= 5.1 And Htrn <= 6 Then
                    DumD = 4.4
                End If

                If Htrn > 6 And Htrn <= 7 Then
                    DumD = 4.3
                End If

                If Htrn > 7 Then
                    DumD = 4.5
                End If

                ' Sum starts at 0, so the result is just depth + DumD + 0.3.
                Sum += Htrn + DumD + 0.3

                Return Sum
            End Function

#Region "Конструкция участка крепления"
            ''' <summary>
            ''' The getter returns the integer _pos_type as a string, and the setter ignores the
            ''' assigned value, so edits made in the grid do not change this field.
            ''' </summary>
            <System.ComponentModel.DisplayName("01. Тип крепления")> _
           <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
              <System.ComponentModel.Description("Тип крепления обустройства траншеи")> _
              <System.ComponentModel.Category("Конструкция крепления")> _
            Public Property Kreplenie_type() As String
                Get
                    Return _pos_type
                End Get
                Set(ByVal value As String)

                End Set
            End Property

            ''' <summary>
            ''' Non-positive entries are ignored, so the diameter keeps its previous value, 219 by
            ''' default.
            ''' </summary>
            <System.ComponentModel.DisplayName("02. Диаметр трубы")> _
            <System.ComponentModel.Category("Конструкция крепления")> _
            <System.ComponentModel.Description("Диаметр трубы")> _
            Public Property Dtrb() As Integer
                Get
                    Return _Dtrb
                End Get
                Set(ByVal value As Integer)
                    If value > 0 Then _Dtrb = value
                End Set
            End Property

            <System.ComponentModel.Description("Шаг стальных струб, м.")> _
           <System.ComponentModel.DisplayName("03. Шаг стальных струб, м.")> _
              <System.ComponentModel.Category("Конструкция крепления")> _
            Public ReadOnly Property StepTrub() As Integer
                Get
                    ' Wooden shoring gives 0; any other type uses the depth table. IIf evaluates
                    ' both branches, so comm_pos_select_StepTrubs always runs. Its Double result
                    ' is converted to Integer and cached in _StepTruba on every read.
                    _StepTruba = IIf(Kreplenie_type = "Деревянное", 0, comm_pos_select_StepTrubs(_hsr))
                    Return _StepTruba
                End Get
            End Property


            <System.ComponentModel.Category("Конструкция крепления")> _
            <System.ComponentModel.Description("Номер двутавра для пояса")> _
            <System.ComponentModel.DisplayName("04. Количество поясов")> _
            Public Property CountDT() As Integer
                Get
                    ' Computed lazily only while the stored count is 0. Once computed or set, the
                    ' value is nonzero and stays cached, even if NumDvutavr changes later.
                    If _CountDT = 0 Then
                        _CountDT = IIf(Kreplenie_type = "Деревянное", 1, 1)
                        ' This line decides the stored value: 2 when the beam number is above 30,
                        ' otherwise 1. For example, a beam number of 36 gives 2.
                        _CountDT = IIf(NumDvutavr > 30, 2, 1)
                    End If
                    Return _CountDT
                End Get
                Set(ByVal value As Integer)
                    If value > 0 Then _CountDT = value
                End Set
            End Property

      
            ''' <summary>
            ''' Returns _NumDT, and the setter ignores the assigned value, so grid edits here do not
            ''' change the number that CountDT reads.
            ''' </summary>
            <System.ComponentModel.Category("Конструкция крепления")> _
               <System.ComponentModel.TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
               <System.ComponentModel.Description("Номер двутавра для пояса")> _
              <System.ComponentModel.DisplayName("05. Двутавр")> _
              Public Property NumDvutavr() As Integer
                Get
                    Return _NumDT
                End Get
                Set(ByVal value As Integer)

                End Set
            End Property

            <System.ComponentModel.DisplayName("06. Объем досок")> _
             <System.ComponentModel.Description("Объем досок, м. куб.")> _
               <System.ComponentModel.Category("Конструкция крепления")> _
            Public ReadOnly Property VDoska() As Double
                Get

                End Get
            End Property


            <System.ComponentModel.Description("Длина труб, м.п.")> _
               <System.ComponentModel.Category("Конструкция крепления")> _
           <System.ComponentModel.DisplayName("07. Длина труб, м.п.")> _
             Public ReadOnly Property LenTrubs() As Double
                Get

                End Get
            End Property

            <System.ComponentModel.Description("Длина пояса из двутавров, м.п.")> _
           <System.ComponentModel.DisplayName("08. Длина пояса, м.п.")> _
       <System.ComponentModel.Category("Конструкция крепления")> _
        Public ReadOnly Property LenDvutavr() As Double
                Get

                End Get
            End Property
            ''' <summary>
            ''' Like Dtrb, the setter ignores zero and negative values, so the count can only be
            ''' replaced by a positive number.
            ''' </summary>
            <System.ComponentModel.Category("Конструкция крепления")> _
               <System.ComponentModel.DisplayName("09. Количество распорок")> _
               <System.ComponentModel.Description("Количество распорок из труб")> _
            Public Property CountRaspor() As Integer
                Get
                    Return _CountRaspoka
                End Get
                Set(ByVal value As Integer)
                    If value > 0 Then _CountRaspoka = value
                End Set
            End Property


#End Region


        End Class

        ''' <summary>
        ''' Top-level grid object for a section. It exposes the shoring as an expandable row and two
        ''' volume sets as read-only rows.
        ''' </summary>
        <Serializable()> _
        Public Class VMS
            Inherits sys_filter_propertyBase

            ''' <summary>
            ''' Public so code can fill the volume sets directly; V_ALL and V_LOC only read them.
            ''' </summary>
            Public _pos_v_All As pos_VData
            Public _pos_v_LOC As pos_VData
            Public _pos_vkreplenie As POS_TypeUchstok

            ''' <summary>
            ''' Leaves all three references Nothing; the grid rows then show empty values until the
            ''' fields are assigned.
            ''' </summary>
            Public Sub New()

            End Sub


            ''' <summary>
            ''' Stores the references as given, so later changes to these objects also show through
            ''' this VMS.
            ''' </summary>
            Public Sub New(ByVal v_all As pos_VData, ByVal v_loc As pos_VData, ByVal kreplenie As POS_TypeUchstok)
                _pos_v_All = v_all
                _pos_v_LOC = v_loc
                _pos_vkreplenie = kreplenie
            End Sub

            Public Overrides Function ToString() As String
                Return ""
            End Function

            <System.ComponentModel.Category("Конструкция крепления")> _
            <System.ComponentModel.DisplayName("01. Устройство крепления участка")> _
            <System.ComponentModel.Description("Данные об устройстве сооружения крепления")> _
            Public Property KREPL() As POS_TypeUchstok
                Get
                    Return _pos_vkreplenie
                End Get
                Set(ByVal value As POS_TypeUchstok)
                    _pos_vkreplenie = value
                End Set

            End Property


            <System.ComponentModel.Category("Объемы")> _
              <System.ComponentModel.Description("Общий объем по всем участкам проектируемой сети, м3")> _
                 <System.ComponentModel.DisplayName("02. Объемы участка, м3")> _
            Public ReadOnly Property V_LOC() As pos_VData
                Get
                    Return _pos_v_LOC
                End Get

            End Property


            <System.ComponentModel.DisplayName("03. Объемы всего, м3")> _
           <System.ComponentModel.Category("Объемы")> _
             <System.ComponentModel.Description("Общий объем по всем участкам проектируемой сети, м3")> _
            Public ReadOnly Property V_ALL() As pos_VData
                Get
                    Return _pos_v_All
                End Get

            End Property


        End Class

        ''' <summary>
        ''' ToString returns an empty string, so the collapsed row of this expandable object shows
        ''' no summary text.
        ''' </summary>
        <Serializable()> _
        <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
        Public Class pos_VData
            Inherits sys_filter_propertyBase
            Public _V_VG As Double
            Public _V_ZP As Double
            Public _V_ZE As Double
            Public _V_PS As Double
            Public _V_OB As Double
            Public _V_COL As Double
            Public _H_SR As Double
            Public isRemove As Boolean = False
            Public ConnectCount As Integer = 1
            Public _NameCol As String
            Public _TypeCol As String
            Public _NameUchstok As String
            ''' <summary>
            ''' Read once, when each instance is created, from the shared settings. Changing the
            ''' setting later does not affect existing instances.
            ''' </summary>
            Dim FF_V = psm_Vars.psmSettings.format_posV
            Private _data_uch As POS_TypeUchstok

            Private _Dtrb As Integer = 219

            Public Sub New()

            End Sub

            ''' <summary>
            ''' The parameter shares the field's name and hides it here, so the value is stored
            ''' through the data_uch property.
            ''' </summary>
            Public Sub New(ByVal _data_uch As POS_TypeUchstok)
                Me.data_uch = _data_uch
            End Sub

            <System.ComponentModel.Browsable(False)> _
            Public Property data_uch() As POS_TypeUchstok
                Get
                    Return _data_uch
                End Get
                Set(ByVal value As POS_TypeUchstok)
                    _data_uch = value
                End Set
            End Property

            Public Overrides Function ToString() As String
                Return ""
            End Function
            ''' <summary>
            ''' Stores the five volumes and the mean depth as given; no check or rounding happens
            ''' until the properties are read.
            ''' </summary>
            Public Sub New(ByVal v_vg As Double, ByVal v_zp As Double, ByVal v_ze As Double, ByVal v_ps As Double, ByVal v_ob As Double, ByVal h_sr As Double)
                _V_VG = v_vg
                _V_ZP = v_zp
                _V_ZE = v_ze
                _V_PS = v_ps
                _V_OB = v_ob
                _H_SR = h_sr
            End Sub
            ''' <summary>
            ''' Volumes of one section with its shoring; the mean depth comes from the shoring.
            ''' </summary>
            Public Sub New(ByVal v_vg As Double, ByVal v_zp As Double, ByVal v_ze As Double, ByVal v_ps As Double, ByVal v_ob As Double, ByVal _data_uch As POS_TypeUchstok)
                ' Delegates to the six-value constructor and takes the depth from the shoring, or
                ' 0 when it is Nothing. The shoring reference itself is then stored through the
                ' property, because the parameter hides the field.
                Me.New(v_vg, v_zp, v_ze, v_ps, v_ob, If(_data_uch Is Nothing, 0, _data_uch.SR_H))
                Me.data_uch = _data_uch
            End Sub
            <System.ComponentModel.Description("Объем, занимаемый колодцем, м3")> _
            <System.ComponentModel.DisplayName("V колодца")> _
               <System.ComponentModel.Category("Объемы сущ. земли")> _
            Public ReadOnly Property V_COL() As Double
                Get

                    ' Formats the raw volume with the shared pattern and converts the string back
                    ' to Double, so callers get the rounded number. The same pattern applies to
                    ' V_VG, V_ZP, V_ZE, V_PS and V_OB.
                    Return Format(_V_COL, FF_V)

                End Get
      
            End Property

            <System.ComponentModel.Category("Объемы сущ. земли")> _
               <System.ComponentModel.Description("Объем вынимаемого грунта, м3")> _
               <System.ComponentModel.DisplayName("V вын.гр.")> _
            Public ReadOnly Property V_VG() As Double
                Get

                    Return Format(_V_VG, FF_V)

                End Get

            End Property
            <System.ComponentModel.Description("Объем замещения грунта проектируемой сетью, м3")> _
               <System.ComponentModel.DisplayName("V зам.пр.сети")> _
            <System.ComponentModel.Category("Объемы сущ. земли")> _
            Public ReadOnly Property V_ZP() As Double
                Get

                    Return Format(_V_ZP, FF_V)
                End Get

            End Property
            <System.ComponentModel.Category("Объемы сущ. земли")> _
               <System.ComponentModel.DisplayName("V зам.сущ.сетей")> _
               <System.ComponentModel.Description("Объем замещения грунта существующими сетями, м3")> _
            Public ReadOnly Property V_ZE() As Double
                Get

                    Return Format(_V_ZE, FF_V)
                End Get
            End Property
            <System.ComponentModel.Description("Объем засыпки песком, м3")> _
               <System.ComponentModel.Category("Объемы сущ. земли")> _
            <System.ComponentModel.DisplayName("V зас.песком")> _
            Public ReadOnly Property V_PS() As Double
                Get

                    Return Format(_V_PS, FF_V)
                End Get
            End Property
            <System.ComponentModel.DisplayName("V обр.зас.")> _
             <System.ComponentModel.Description("Объем обратной засыпки грунтом, м3")> _
               <System.ComponentModel.Category("Объемы сущ. земли")> _
            Public ReadOnly Property V_OB() As Double
                Get

                    Return Format(_V_OB, FF_V)
                End Get
            End Property

            <System.ComponentModel.Category(" Общие")> _
              <System.ComponentModel.Description("Средння глубина на участке, м")> _
           <System.ComponentModel.DisplayName("Глуб.сред., м")> _
           Public ReadOnly Property SR_H() As Double
                Get
                    ' Rounds to two decimals through a string, e.g. 2.347 gives "2.35" and returns
                    ' 2.35. Unlike the volumes, it does not use the shared format setting.
                    Return Format(_H_SR, "0.00")
                End Get
            End Property
        End Class

End Namespace
