' Exposes one well record to a property grid as editable fields. It converts between the grid's
' strings or integers and the record's elevations in metres and sizes in millimetres. Top, bottom,
' clearance, neck depth, chamber height and slab thickness are tied together, so each setter
' checks the new value against the pipe band Ymin..Ymax and then recomputes the dependent values.
' Standard wells keep chamber height cH fixed and move top and bottom together, while wells
' flagged IsCustomColodec keep the other end fixed and recompute cH. Setting the type pulls height
' and diameter from a catalogue looked up for the active route's communication type.
Imports System.ComponentModel
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel


  <TypeConverter(GetType(ExpandableObjectConverter)) _
  > Public Class EditorColodec
        Inherits sys_filter_propertyBase
        'Головной объект
        Public MainObj As Communic
        ''' <summary>
        ''' The well record that every property reads and writes; setters assign straight into it.
        ''' </summary>
        Public EditObj As DataColdec
        ''' <summary>
        ''' obj is ByRef but only the reference is stored, so later edits through EditObj reach the
        ''' caller's object.
        ''' </summary>
        Public Sub New(ByVal _mainObj As Communic, ByRef obj As DataColdec)
            MainObj = _mainObj
            EditObj = obj
        End Sub


        ''' <summary>
        ''' An empty string keeps the collapsed row of this expandable object blank in the property
        ''' grid.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ""
        End Function

        '01 Номер
        <DisplayName("01 Номер"), Description("Номер колода"), _
        Category(" Общие")> Public ReadOnly Property e_Num() As String
            Get
                ' Read-only, so the well number is shown but not edited here. The two-digit
                ' prefixes in the display names make the grid's alphabetical order match this
                ' file, and the leading space in " Общие" sorts that category first.
                Return EditObj.Col_Number
            End Get
        End Property
        '02 Тип колодца
        <DisplayName("02 Тип"), Description("Тип (марка) колодца или индивидуальный колодец"), _
           Category("Геометрия"), TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
        Public Property euTypeCol() As String
            Get
                Return EditObj.typeCol_
            End Get
            Set(ByVal Value As String)
                ' The type is stored before the lookup. An unknown type therefore stays in the
                ' record, while the message box reports that no catalogue element was found and cH
                ' and cDia keep their old values.
                EditObj.typeCol_ = Value
                Dim Col = psm_User.functions.select_psm_colodecBytypeCol(Value, psm_Vars.ActiveTrassa.TypeComm)
                If Col IsNot Nothing Then
                    ' Catalogue height H1.H goes to cH and gabarit x goes to cDia; top and bottom
                    ' are not recomputed here.
                    EditObj.cH = Col.GabaritCol.H1.H
                    EditObj.cDia = Col.GabaritCol.x
                Else
                    MsgBox("Нет элемента колодца")
                End If
            End Set
        End Property

        '03 Отметка верха
        <DisplayName("03 Отм. верх"), Description("Отметка верха крышки колодца, м."), Category("Геометрия")> Public Property eVerh() As String
            Get
                Return StdVal_ToString(EditObj.cVerh, psm_Vars.F_PIK_PR)
            End Get
            Set(ByVal Value As String)
                Dim okVer As Boolean = False
                ' Custom wells only need the top above Ymax plus the slab. Standard wells keep cH,
                ' so the bottom (top minus cH and the slab) must also stay below Ymin. Non-numeric
                ' text throws in CType before any check.
                If EditObj.IsCustomColodec Then
                    okVer = CType(Value, Double) > EditObj.Ymax + EditObj.HPlit / 1000

                Else
                    ' Example: cH 1800, HPlit 200, Ymax 101.20, Ymin 100.50. A top of 102.40
                    ' passes (102.40 > 101.40 and 102.40 - 2.00 = 100.40 < 100.50). A top of
                    ' 103.00 fails because its bottom, 101.00, is above Ymin.
                    okVer = CType(Value, Double) > EditObj.Ymax + EditObj.HPlit / 1000 And _
                      CType(Value, Double) - (EditObj.cH + EditObj.HPlit) / 1000 < EditObj.Ymin

                End If
                If Not okVer Then
                    psm_Msg_Box("Неверное значение отметки верха", MsgBoxStyle.OkOnly, "ПС Профиль")
                    Exit Property
                End If
                ' Dependent values change only when StdVal_SetHval reports success; otherwise the
                ' record's other fields stay as they were.
                If StdVal_SetHval(Value, EditObj.cVerh, True, True) Then
                    If EditObj.IsCustomColodec Then
                        ' Custom well: the bottom stays, so cH becomes the full top-to-bottom
                        ' distance in mm and neck depth becomes ground Hzem0 minus the new top.
                        EditObj.cH = (CType(Value, Double) - EditObj.cDno) * 1000
                        EditObj.Hgorlovina = (EditObj.Hzem0.H1.H - CType(Value, Double)) * 1000
                    Else
                        ' Standard well: cH and slab stay, so the bottom follows the top. With the
                        ' example above, the bottom is 100.40 and clearance cZazor is (100.50 -
                        ' 100.40)*1000 = 100 mm; on ground 103.00 the neck depth is 600 mm.
                        EditObj.cDno = CType(Value, Double) - (EditObj.cH + EditObj.HPlit) / 1000
                        EditObj.cZazor = (EditObj.Ymin - EditObj.cDno) * 1000
                        EditObj.Hgorlovina = (EditObj.Hzem0.H1.H - CType(Value, Double)) * 1000
                    End If
                End If
            End Set
        End Property

        '04 Отметка низа
        <DisplayName("04 Отм. низ"), _
        Description("Отметка дна колодца, м."), _
           Category("Геометрия")> Public Property eDno() As String
            Get
                Return StdVal_ToString(EditObj.cDno, psm_Vars.F_PIK_PR)
            End Get
            Set(ByVal Value As String)

                Dim okdno As Boolean = False
                If EditObj.IsCustomColodec Then

                    ' Custom well: the bottom only has to be at or below the pipe bottom Ymin.
                    okdno = CType(Value, Double) <= EditObj.Ymin
                Else
                    ' Standard well: the bottom must also be high enough that bottom plus cH
                    ' reaches above Ymax minus the slab.
                    okdno = CType(Value, Double) <= EditObj.Ymin And _
                            CType(Value, Double) + EditObj.cH / 1000 > EditObj.Ymax - EditObj.HPlit / 1000

                End If
                If Not okdno Then
                    psm_Msg_Box("Неверное значение отметки низа", MsgBoxStyle.OkOnly, "ПС Профиль")
                    Exit Property
                End If
                If StdVal_SetHval(Value, EditObj.cDno, True, True) Then
                    If EditObj.IsCustomColodec Then
                        ' Custom well: the top stays, and cH and clearance follow the bottom; neck
                        ' depth is unchanged because the top did not move.
                        EditObj.cH = (EditObj.cVerh - CType(Value, Double)) * 1000
                        EditObj.cZazor = (EditObj.Ymin - CType(Value, Double)) * 1000

                    Else
                        ' Standard well: the whole well shifts with the bottom, keeping cH and
                        ' slab.
                        EditObj.cVerh = CType(Value, Double) + (EditObj.cH + EditObj.HPlit) / 1000
                        EditObj.cZazor = (EditObj.Ymin - CType(Value, Double)) * 1000
                        EditObj.Hgorlovina = (EditObj.Hzem0.H1.H - EditObj.cVerh) * 1000
                    End If
                    'Столбец "фикс"
                    EditObj.FixedDno = "Да"
                End If
            End Set
        End Property
        '05 Фиксатор отметки дна
        <DisplayName("05 Фикс."), Description("Фиксатор отметки дна колодца"), Category("Геометрия"), _
         TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> Public Property eFixedDno() As String
            Get
                Return EditObj.FixedDno
            End Get
            Set(ByVal Value As String)
                EditObj.FixedDno = Value
            End Set
        End Property

        '06Диаметр
        <DisplayName("06 Диаметр, мм"), _
        Category("Геометрия"), Description("Диаметр колодца, мм.")> _
           Public Property eDia() As Integer
            Get
                Return EditObj.cDia
            End Get
            Set(ByVal Value As Integer)
                EditObj.cDia = Value
            End Set
        End Property

        '07 Глубина до плиты перекрытия колодца, мм.
        <DisplayName("07 Горлов. глуб., мм"), _
        Category("Геометрия"), Description("Глубина до плиты перекрытия колодца, мм.")> Public Property eHgorlovina() As Integer
            Get
                ' Reading this property applies the settings default. When def_H_GOLOV is zero or
                ' more, it overwrites Hgorlovina, moves the top to ground minus that depth and
                ' recomputes cH from top and bottom, so each grid refresh reapplies it. If any
                ' exception occurs, the Return is skipped and the getter yields 0.
                Try
                    If psmSettings IsNot Nothing Then
                        If psmSettings.def_H_GOLOV >= 0 Then
                            Dim d = psmSettings.def_H_GOLOV
                            EditObj.Hgorlovina = psmSettings.def_H_GOLOV
                            EditObj.cVerh = EditObj.Hzem0.H1.H - (d / 1000)
                            EditObj.cH = (EditObj.cVerh - EditObj.cDno) * 1000

                        End If
                    End If
                    Return EditObj.Hgorlovina
                Catch ex As Exception

                End Try
            End Get
            Set(ByVal Value As Integer)
                'Глубина горловины можеть быть задана как CustomColodec  по критериям пользователя
                'или ручными оправками в профиле
                'или Таблицами выбора
                'Проверка входного значения
                If Not IsNumeric(Value) Then Exit Property
                ' The resulting top, ground minus depth in metres, must stay above Ymax plus the
                ' slab, and the depth must not be negative; otherwise the value is dropped without
                ' a message. Example: with ground 103.00, Ymax 101.20 and a 200 mm slab, 600 mm
                ' gives a top of 102.40 > 101.40 and is accepted.
                Dim ok As Boolean = (EditObj.Hzem0.H1.H - CType(Value, Double) / 1000 > EditObj.Ymax + EditObj.HPlit / 1000) And CType(Value, Double) >= 0
                If Not ok Then
                    Exit Property
                End If
                EditObj.Hgorlovina = Value
                If EditObj.IsCustomColodec Then
                    EditObj.cVerh = EditObj.Hzem0.H1.H - CType(Value, Double) / 1000
                    ' Custom well: the bottom stays and cH absorbs the change.
                    EditObj.cH = (EditObj.cVerh - EditObj.cDno) * 1000
                Else
                    EditObj.cVerh = EditObj.Hzem0.H1.H - CType(Value, Double) / 1000
                    ' Standard well: cH and slab stay, so the bottom and clearance move with the
                    ' top.
                    EditObj.cDno = EditObj.cVerh - (EditObj.cH + EditObj.HPlit) / 1000
                    EditObj.cZazor = (EditObj.Ymin - EditObj.cDno) * 1000

                End If

            End Set
        End Property

        '08 Диаметр горловины колодца, мм.
        <DisplayName("08 Горлов. диаметр,  мм"), _
        Category("Геометрия"), Description("Диаметр горловины колодца, мм.")> Public Property eWgorlovina() As Integer
            Get
                Return EditObj.Wgorlovina
            End Get
            Set(ByVal Value As Integer)
                EditObj.Wgorlovina = Value
            End Set
        End Property
        '09 Высота камеры колодца, мм.
        <DisplayName("09 Высота, мм"), Description("Высота камеры колодца, мм."), Category("Геометрия")> Public Property eCH() As Integer
            Get
                ' On read, a zero height on a telephone-duct well is replaced by 780 mm, and the
                ' record keeps that value.
                If EditObj.cH = 0 And EditObj.GetTypeComm = "Телефонная канализация" Then
                    EditObj.cH = 780
                End If
                Return EditObj.cH
            End Get

            Set(ByVal Value As Integer)
                ' The bottom stays fixed. The new chamber top, bottom plus Value in metres, must
                ' be above Ymax plus the slab, and Value must be positive.
                Dim okvh As Boolean = (EditObj.cDno + Value / 1000 > EditObj.Ymax + EditObj.HPlit / 1000) And Value > 0
                If Not okvh Then
                    psm_Msg_Box("Неверное значение высоты колодца", MsgBoxStyle.OkOnly, "ПС Профиль")
                    Exit Property
                End If
                EditObj.cH = Value
                ' The top moves to bottom plus new height plus slab, and neck depth follows as
                ' ground minus top; this applies to custom and standard wells alike.
                EditObj.cVerh = EditObj.cDno + (Value + EditObj.HPlit) / 1000
                EditObj.Hgorlovina = (EditObj.Hzem0.H1.H - EditObj.cVerh) * 1000
            End Set
        End Property

        '10 Расстояние от низа сети до дна колодца, мм.
        <DisplayName("10 До дна, мм"), Description("Расстояние от низа сети до дна колодца, мм."), Category("Геометрия")> Public Property eRaz() As Integer
            Get
                Return EditObj.cZazor
            End Get
            Set(ByVal Value As Integer)
                ' A negative clearance is taken as its absolute value.
                Value = Math.Abs(Value)
                If EditObj.GetTypeComm() = "Телефонная канализация" Then
                    EditObj.cZazor = Value
                    Try
                        ' For telephone ducts the bottom stays, and the right pipe's axis is set
                        ' to bottom plus clearance plus its project diameter. If this assignment
                        ' throws, the exception is swallowed and only cZazor has changed.
                        EditObj._RightTrb.AXE.H1.H = EditObj.cDno + EditObj.cZazor / 1000 + EditObj._RightTrb.GetProjectDia / 1000
                    Catch ex As Exception

                    End Try
                ElseIf EditObj.IsCustomColodec Then
                    EditObj.cZazor = Value
                    ' Custom well: the bottom is placed Value mm below Ymin, and cH grows or
                    ' shrinks against the fixed top.
                    EditObj.cDno = EditObj.Ymin - EditObj.cZazor / 1000
                    EditObj.cH = (EditObj.cVerh - EditObj.cDno) * 1000
                Else

                    ' Standard well: with the bottom at Ymin minus Value and cH fixed, the chamber
                    ' top must stay above Ymax. Example: Ymin 100.50, cH 1800 and Value 100 give
                    ' 100.50 + 1.70 = 102.20 > 101.20, which passes.
                    Dim OkHor As Boolean = EditObj.Ymin + (EditObj.cH - Value) / 1000 > EditObj.Ymax
                    If Not OkHor Then
                        psm_Msg_Box("Отметка верха плиты перекрытия колодца" & vbCrLf & _
                                    "не должна быть ниже отметки верха трубы.",
                                      MsgBoxStyle.OkOnly, _
                                     "ПС Профиль")
                        Exit Property
                    End If

                    EditObj.cZazor = Value
                    EditObj.cDno = EditObj.Ymin - EditObj.cZazor / 1000
                    ' The whole well shifts; in the example, the bottom is 100.40 and, with a 200
                    ' mm slab, the top is 102.40.
                    EditObj.cVerh = EditObj.cDno + (EditObj.cH + EditObj.HPlit) / 1000
                    EditObj.Hgorlovina = (EditObj.Hzem0.H1.H - EditObj.cVerh) * 1000
                End If
            End Set
        End Property

        '11 Высота плиты перекрытия, мм
        <DisplayName("11 Плита, мм"), Description("Высота плиты перекрытия, мм"), Category(" Общие")> Public Property HPlit As Integer
            Get
                Return EditObj.HPlit
            End Get
            Set(ByVal Value As Integer)
                ' Slab thickness is stored as an absolute value. The bottom stays, and the top and
                ' neck depth move by the change, for custom and standard wells alike.
                Value = Math.Abs(Value)
                EditObj.HPlit = Value
                EditObj.cVerh = EditObj.cDno + (EditObj.cH + Value) / 1000
                EditObj.Hgorlovina = (EditObj.Hzem0.H1.H - EditObj.cVerh) * 1000

            End Set
        End Property

        '12 Статус
        <DisplayName("12 Статус"), Description("Статус колодца"), _
           Category(" Общие"), TypeConverter(GetType(sys_prFilter.DynamicPropertyList))> _
        Public Property eStatus() As String
            Get
                Return EditObj.Status
            End Get
            Set(ByVal Value As String)
                EditObj.Status = Value
            End Set
        End Property

    End Class
End Namespace
