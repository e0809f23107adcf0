' Holds property-grid data for a loaded point or triangle set. The constructor fixes the item
' count, the file extension and the Vis flag. The getters read the shared Psm_Global.psm_Vars
' state afresh on every call. SoureceFile derives a path from the active document when no source
' was given, and AllLenTrs and the LENS_TC_* properties total route lengths from PrTrasses. The
' ComponentModel attributes give each row its category, caption and description, and
' DynamicPropertyFilter pairs SoureceFile with Vis and AllLenTrs with IsTRS.
Imports System.ComponentModel
Imports psm_atm.psm_sys

Namespace psm_Kernel

    Public Class CustomCollection
        Inherits sys_filter_propertyBase

#Region "Приватные поля"
        Private _c As Integer
        Private _Sourse As String = ""
        Private _vis As Boolean
        ''' <summary>
        ''' Holds the extension without its dot, such as "tpsm" or "opsm" from the dialogInfo
        ''' callers, and is appended when SoureceFile derives a path.
        ''' </summary>
        Private _BinaryTypeFile As String
#End Region
#Region "Методы, свойства  "
        ''' <summary>
        ''' Source overrides the derived path only when it is not empty, and
        ''' visibleDialogDataSouurce becomes Vis, the value the filter on SoureceFile compares with
        ''' "True".
        ''' </summary>
        Public Sub New(c As Integer, BinType As String, visibleDialogDataSouurce As Boolean, Source As String)
            _BinaryTypeFile = BinType
            _vis = visibleDialogDataSouurce
            _c = c
            _Sourse = Source
        End Sub
        <Category(" Общие"), Browsable(True), Description("Показывает количество элементов набора"), DisplayName("Количество")>
        Public Property Count() As Integer
            Get
                Return _c
            End Get
            Set(value As Integer)
                _c = value
            End Set
        End Property

        <Browsable(False)>
        Public Property Vis() As Boolean
            Get
                Return _vis
            End Get

            Set(value As Boolean)
                _vis = value
            End Set
        End Property
        ''' <summary>
        ''' Returns True in every case, because Return True cannot throw, so the "True" that the
        ''' AllLenTrs filter compares with is always met.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property IsTRS() As Boolean
            Get
                Try
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property
        <Category(" Общие")>
        <Description("Имя файла источника данных")>
        <DisplayName("Загружено из")>
        <sys_prFilter.DynamicPropertyFilter("Vis", "True")>
        Public ReadOnly Property SoureceFile() As String
            Get
                If _Sourse <> "" Then Return _Sourse
                ' If Str_FindSubStr finds "autocad" in either load-mode setting, the active
                ' document's full name is returned unchanged; Or evaluates both checks.
                If psm_atm.psm_sys.Str_FindSubStr(Psm_Global.psm_Vars.psmSettings.ModeLoadTrg, "autocad", True, 0) Or Str_FindSubStr(Psm_Global.psm_Vars.psmSettings.ModeLoadTrg_red, "autocad", True, 0) Then
                    Return Psm_Global.psm_Vars.__GetFullNameActiveDocument
                Else
                    Dim source As String = Psm_Global.psm_Vars.__GetFullNameActiveDocument
                    ' Drops the last four characters and adds the extension, so "C:\w\plan.abc"
                    ' with "tpsm" gives "C:\w\plan.tpsm"; a name shorter than four characters
                    ' makes the length negative and Mid throws.
                    Return Mid(source, 1, source.Length - 4) & "." & _BinaryTypeFile
                End If
            End Get
        End Property

        <sys_prFilter.DynamicPropertyFilter("IsTRS", "True")>
        <Description("Обшая протяженность всех проектируемых сетей, м.")>
        <DisplayName("Длина сетей, м.")>
        <Category(" Общие")>
        Public ReadOnly Property AllLenTrs() As Integer
            Get
                ' Sums Get_Len_Full of every route as Double and rounds only once, with CInt,
                ' which uses banker's rounding (12.5 gives 12, 13.5 gives 14); any exception, such
                ' as PrTrasses being Nothing, yields 0.
                Try
                    Dim Sum As Double
                    With Psm_Global.psm_Vars.PrTrasses
                        For i As Integer = 0 To .Count - 1
                            Sum += .Item(i).Get_Len_Full
                        Next
                    End With
                    Return CInt(Sum)
                Catch ex As Exception
                    Return 0
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Each LENS_TC_* getter asks PrTrasses.Get_LenAll for one network type by name and formats
        ''' the result with "##0.00", which keeps at least one integer digit and two decimals in the
        ''' current culture: 1234.5 becomes "1234.50" and 0.456 becomes "0.46".
        ''' </summary>
        <Category("Суммы длин по типам сетей"), DisplayName("Сеть электроснабжения от 110 кВ, м.")>
        Public ReadOnly Property LENS_TC_ELE() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Сеть электроснабжения от 110 кВ"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Газопровод, м.")>
        Public ReadOnly Property LENS_TC_GAZ() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Газопровод"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Бытовая канализация, м.")>
        Public ReadOnly Property LENS_TC_KSM() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Бытовая канализация"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Телефонная канализация, м.")>
        Public ReadOnly Property LENS_TC_TEL() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Телефонная канализация"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Теплосеть, м.")>
        Public ReadOnly Property LENS_TC_TPS() As Double
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Теплосеть"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Водопровод, м.")>
        Public ReadOnly Property LENS_TC_VDP() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Водопровод"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Дождевая канализация, м.")>
        Public ReadOnly Property LENS_TC_VDS() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Дождевая канализация"), "##0.00")
            End Get
        End Property

        <Category("Суммы длин по типам сетей"), DisplayName("Дренаж, м.")>
        Public ReadOnly Property LENS_TC_VDS_D() As String
            Get
                Return Format(Psm_Global.psm_Vars.PrTrasses.Get_LenAll("Дренаж"), "##0.00")
            End Get
        End Property
#End Region
    End Class
End Namespace
