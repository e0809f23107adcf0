' Holds the serializable parameter sets for one position. pos_Data ties a name, a list index and a
' Trassa to nested trench, excavation, backfill and two surface-cover records. Each nested record
' is created together with the pos_Data instance, so it exists as soon as the object is built. The
' Trassa link is excluded from XML serialization, so after deserializing MyTrass stays Nothing
' until it is set again.
Imports obmevel.psm_knl.Structures_psm
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_enums


Namespace psm_Kernel
<Serializable()> _
Public Class pos_Data


    <System.Xml.Serialization.XmlIgnore()> _
    Public Property MyTrass As Trassa


    Public Property posName As String

    Public Property IndexToList As Integer

    ''' <summary>
    ''' Reads the linked Trassa's full length; any exception, including a Trassa that is Nothing
    ''' after deserialization, gives 0.
    ''' </summary>
    Public ReadOnly Property posLength As Integer
        Get
            Try
                Return MyTrass.Get_Len_Full
            Catch ex As Exception
                Return 0
            End Try

        End Get

    End Property


    Public Property Transhea As New pos_Transhea

    Public Property Razrabotka As New pos_Razrabotka

    Public Property Zameshenie As New pos_Zameshenie

    Public Property Pokrytia1 As New pos_Pokrytia

    Public Property Pokrytia2 As New pos_Pokrytia

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Links the position to an existing route; the parameterless constructor is what XML
    ''' deserialization needs.
    ''' </summary>
    Public Sub New(ByVal _tr As Trassa)
        MyTrass = _tr
    End Sub
End Class
<Serializable()> _
Public Class pos_Transhea
    '    Высота траншеи, мм
    Public Property posHeight As Integer
    '    Ширина траншеи, мм
    Public Property posW1 As Double
    Public Property posW2 As Double
    '    Откос от уровня земли
    Public Property IsOtkos As Boolean
    '    Ширина низа траншеи, мм
    Public Property posWniz As Double
    '    Котлован
    Public Property IsKotlovan As Boolean
    '    Зараза
    Public Property Zaraza As Double


End Class
<Serializable()> _
Public Class pos_Razrabotka

    '    Ручная разработка 
    Public Property Manual As Double
    '    Разработка в талых грунтах 
    Public Property WoterGrunt As Double
    '    Тип крепления Н,П,Д
    Public Property TypeKreplania As String
End Class
<Serializable()> _
Public Class pos_Zameshenie

    Public Property Diam As Integer
    Public Property Mater As String
    '    Сечение, м.кв
    Public Property Sec As Double
    '    Основание 100
    Public Property SOsn As Double
    '    ВКК 100
    Public Property VKK As Double
    '    Пирамидка с увл. песка 10
    Public Property Pesok As Double

End Class
<Serializable()> _
Public Class pos_Pokrytia


    '    "Тротуар"
    Public Property Trotuar As Double
    '   Проезд
    Public Property vProezd As Double
    '    Магистральные
    Public Property Magistr As Double
    '    "Газон"
    Public Property Gazon As Double
End Class
End Namespace
