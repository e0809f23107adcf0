' Presents a channel that runs along a pipe as property-grid fields: freeze mode, slope, floor
' elevations and cover depths at both ends. Floor elevations are not stored directly. Each is
' derived from an axis end minus the pipe radius and the section's Fniz (mm), plus the per-end
' offset DHLeft or DHRight, and each setter writes only that offset. GetActualAXE decides which
' axis is used: the pipe's live AXE when the channel is bound, otherwise the kanalAXE snapshot
' that eFreeze builds when another mode is chosen.
Imports System.ComponentModel
Imports obmevel.psm_knl.psm_Global

Namespace psm_Kernel
  <Serializable(), _
  TypeConverter(GetType(ExpandableObjectConverter)) _
  > Public Class Kanal_Geometric
        Inherits sys_filter_propertyBase
        ''' <summary>
        ''' The pipe record whose channel offsets and freeze mode are edited.
        ''' </summary>
        Dim EditObj As Communic
        Sub New(ByRef Obj As Communic)
            EditObj = Obj
        End Sub
        '20) Закрепить
        <TypeConverter(GetType(sys_prFilter.DynamicPropertyList)), _
                   Description("Способ закрепления канала: " & vbCrLf & _
                "1) не закреплять" & vbCrLf & _
                "2) полностью запретить менять данные канала " & vbCrLf & _
                "3) запретить менять данные канала при изменении данных сети"), _
                DisplayName("Закрепить")> _
        Public Property eFreeze() As String
            Get
                ' K_FREEZE_ values 1 and 2 map to their own labels; 0 and any other value read as
                ' bound to the pipe.
                If EditObj.K_FREEZE_ = 1 Then
                    Return "Канал не зависит от трубы"
                ElseIf EditObj.K_FREEZE_ = 2 Then
                    Return "Заморозить канал"
                End If
                Return "Привязать канал к трубе"
            End Get
            Set(value As String)
                ' A label outside the three leaves K_FREEZE_ unchanged.
                If value = "Канал не зависит от трубы" Then
                    EditObj.K_FREEZE_ = 1
                End If
                If value = "Заморозить канал" Then
                    EditObj.K_FREEZE_ = 2
                End If
                If value = "Привязать канал к трубе" Then
                    EditObj.K_FREEZE_ = 0
                End If
                ' A non-zero mode counts as True here. Each such set, even when re-choosing the
                ' current mode, rebuilds kanalAXE from the current pipe axis: a piket at AXE.x
                ' with the start height, plus a second piket at the base end with its height. In
                ' those modes GetActualAXE returns this snapshot, so later pipe edits no longer
                ' move the channel.
                If EditObj.K_FREEZE_ Then
                    EditObj.kanalAXE = New piket(EditObj.AXE.x, 0, New descrH(EditObj.AXE.H1.H, "не определен"), Nothing, Nothing, Nothing, "")
                    EditObj.kanalAXE.Add(New piket(EditObj.AXE.base.x, 0, New descrH(EditObj.AXE.base.H1.H, "не определен"), Nothing, Nothing, Nothing, ""))
                End If

            End Set
        End Property
        ''' <summary>
        ''' Compares the displayed label, so it is True exactly when K_FREEZE_ is 2; the elevation
        ''' properties below carry a DynamicPropertyFilter keyed on it with "False".
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property IsFreezeFull As Boolean
            Get
                Return eFreeze = "Заморозить канал"
            End Get
        End Property
        Public Function GetActualAXE() As piket
            ' Only mode 0, or an unknown mode, uses the live pipe axis.
            If eFreeze = "Привязать канал к трубе" Then
                Return EditObj.AXE
            Else
                Return EditObj.kanalAXE
            End If
        End Function
        Private _Ukilon As String
        Private _Otm_Pol_Left As String
        <Description("Уклон канала"),
    DisplayName("Уклон канала"), sys_prFilter.DynamicPropertyFilter("IsFreezeFull", "False")> Public Property Uklon() As String
            Get
                Return StdVal_ToString(EditObj.Uklon_Kanal, psm_Vars.F_UKL)
            End Get
            Set(ByVal Value As String)
                Dim newH As Double
                StdVal_SetHval(Value, newH, True, True)
                Dim r = EditObj.GetProjectRadius
                Dim fn As Double = 0
                Dim sec = EditObj.GetSecObj
                ' Fniz is in mm; without a section object this offset is 0.
                If sec IsNot Nothing Then fn = sec.Fniz / 1000
                ' The side named by FixatorSize keeps its floor, and the other end is placed along
                ' the slope over EditObj.Dist. Example: left floor 99.65, slope 0.005 and Dist 40
                ' give a right floor of 99.85. DHRight then becomes that value minus the base
                ' height plus r and fn.
                If FixatorSize = "слева" Then
                    Dim newHleft = GetActualAXE.H1.H - r - fn + EditObj.DHLeft
                    Dim newHright = newHleft + newH * EditObj.Dist
                    EditObj.DHRight = newHright - GetActualAXE.base.H1.H + r + fn
                Else
                    ' Otherwise the right floor stays, and the left end is found by going back
                    ' along the slope over Dist.
                    Dim newHright = GetActualAXE.base.H1.H - r - fn + EditObj.DHRight
                    Dim newHleft = newHright - newH * EditObj.Dist
                    EditObj.DHLeft = newHleft - GetActualAXE.H1.H + r + fn
                End If
                ' Reassigning SelectedObjects makes the main form's grid reread the properties, so
                ' the changed floors and depths show.
                If Fmain_ IsNot Nothing Then
                    Fmain_.PropObj.SelectedObjects = Fmain_.EditorObjs
                End If
            End Set
        End Property
        ' 11) Отметка пола лев.
        <DisplayName("Слева отметка пола"), Description("Отметка пола канала слева, м."),
   sys_prFilter.DynamicPropertyFilter("IsFreezeFull", "False")> Public Property POL_LEFT() As String
            Get
                Dim r = EditObj.GetProjectRadius
                Dim sec = EditObj.GetSecObj
                Dim fn As Double = 0
                If sec IsNot Nothing Then fn = sec.Fniz / 1000
                ' Floor = axis start height - fn - r + DHLeft. Example: axis 100.00, r 0.25, fn
                ' 0.10 and DHLeft 0 give 99.65.
                Dim newHleft = GetActualAXE.H1.H - fn - r + EditObj.DHLeft
                Return StdVal_ToString(newHleft, psm_Vars.F_PIK_PR)
            End Get
            Set(ByVal Value As String)
                ' The setter tests the record's K_FREEZE_FULL, not this class's IsFreezeFull,
                ' before changing anything.
                If EditObj.K_FREEZE_FULL Then
                    Exit Property
                End If
                Dim r = EditObj.GetProjectRadius
                Dim newHleft As Double = 0
                StdVal_SetHval(Value, newHleft, True, True)
                Dim sec = EditObj.GetSecObj
                Dim fn As Double = 0
                If sec IsNot Nothing Then fn = sec.Fniz / 1000
                ' Inverse of the getter: asking for 99.50 with the example values gives DHLeft =
                ' 99.50 - 100.00 + 0.10 + 0.25 = -0.15.
                EditObj.DHLeft = newHleft - GetActualAXE.H1.H + fn + r

            End Set
        End Property

        <DisplayName("Справа отметка пола"), Description("Отметка пола канала справа, м."),
sys_prFilter.DynamicPropertyFilter("IsFreezeFull", "False")> Public Property POL_RIGHT() As String
            Get
                Dim r = EditObj.GetProjectRadius
                Dim sec = EditObj.GetSecObj
                Dim fn As Double = 0
                If sec IsNot Nothing Then fn = sec.Fniz / 1000
                ' Same formula as the left floor, using the base end of the axis and DHRight.
                Dim newHright = GetActualAXE.base.H1.H - fn - r + EditObj.DHRight
                Return StdVal_ToString(newHright, psm_Vars.F_PIK_PR)
            End Get
            Set(ByVal Value As String)
                If EditObj.K_FREEZE_FULL Then
                    Exit Property
                End If
                Dim r = EditObj.GetProjectRadius
                Dim newHright As Double = 0
                StdVal_SetHval(Value, newHright, True, True)
                Dim sec = EditObj.GetSecObj
                Dim fn As Double = 0
                If sec IsNot Nothing Then fn = sec.Fniz / 1000
                EditObj.DHRight = newHright - GetActualAXE.base.H1.H + fn + r
            End Set
        End Property
        ' 16) Заложение лев.	
        <DisplayName("Слева заложение"), Description("Глубина заложения канала слева, м."),
  sys_prFilter.DynamicPropertyFilter("IsFreezeFull", "False")> Public Property ZAL_LEFT() As String
            Get
                ' Cover depth is the ground elevation at the start end of BLK_RED_ZEM minus the
                ' network top that psm_GetVerhSeti returns with False for the left side.
                Dim tr = EditObj.BLK_RED_ZEM.H1.H
                Dim ver = psm_User.functions.psm_GetVerhSeti(EditObj, False)
                Return StdVal_ToString(tr - ver, "#0.00")

            End Get
            Set(ByVal Value As String)
                If EditObj.K_FREEZE_FULL Then
                    Exit Property
                End If

                Dim tr = EditObj.BLK_RED_ZEM.H1.H
                Dim ver = psm_User.functions.psm_GetVerhSeti(EditObj, False)
                Dim Delta = tr - ver
                ' The string Value is converted to Double implicitly, and the floor offset is
                ' lowered by the requested increase in depth. Example: ground 102.00 and top
                ' 100.50 give a depth of 1.50; entering 1.80 lowers DHLeft by 0.30.
                Dim DeltaDelta = Value - Delta
                EditObj.DHLeft -= DeltaDelta

            End Set
        End Property

        ' 17) Заложение прав.
        <DisplayName("Справа заложение"), Description("Глубина заложения канала справа, м."),
  sys_prFilter.DynamicPropertyFilter("IsFreezeFull", "False")> Public Property ZAL_RIGHT() As String
            Get
                ' The right side uses the base end of the ground line and passes True to
                ' psm_GetVerhSeti.
                Dim tr = EditObj.BLK_RED_ZEM.base.H1.H
                Dim ver = psm_User.functions.psm_GetVerhSeti(EditObj, True)
                Return StdVal_ToString(tr - ver, "#0.00")
            End Get
            Set(ByVal Value As String)
                ' Same adjustment as ZAL_LEFT, applied to DHRight and skipped when K_FREEZE_FULL
                ' is set.
                If Not EditObj.K_FREEZE_FULL Then
                    Dim tr = EditObj.BLK_RED_ZEM.base.H1.H
                    Dim ver = psm_User.functions.psm_GetVerhSeti(EditObj, True)
                    Dim Delta = tr - ver
                    Dim DeltaDelta = Value - Delta
                    EditObj.DHRight -= DeltaDelta
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shown as the collapsed summary of this expandable object in the grid.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "..."
        End Function
    End Class

End Namespace
