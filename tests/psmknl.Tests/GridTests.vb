Imports System.ComponentModel
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_uni_Sec

''' <summary>PropertyGrid rows filtered by DynamicPropertyFilter.</summary>
<Collection("kernel files")>
Public Class GridTests

    ''' <summary>The rows a PropertyGrid asks for: the browsable properties.</summary>
    Private Shared Function GridRows(ByVal obj As Object) As List(Of String)
        Return TypeDescriptor.GetProperties(obj, New Attribute() {BrowsableAttribute.Yes}).Cast(Of PropertyDescriptor).Select(Function(p) p.Name).ToList
    End Function

    <Fact>
    Public Sub Grid_shows_a_row_only_while_its_controlling_property_has_the_value()
        Dim kan As New SecKanal(New psm_Universal_Sec("С1"))
        kan.GidroYesNo = "Да"
        Assert.Contains("HiGidro", GridRows(kan))
        kan.GidroYesNo = "Нет"
        Assert.DoesNotContain("HiGidro", GridRows(kan))
        Assert.Contains("GidroYesNo", GridRows(kan))
    End Sub

    <Fact>
    Public Sub Grid_filter_reads_a_hidden_controlling_property()
        ' isVisInW is itself not browsable; with the width bound the editable InW gives way to sInW.
        Dim kan As New SecKanal(New psm_Universal_Sec("С1"))
        kan.FixInSize = "привязать по ширине и высоте"
        Dim rows As List(Of String) = GridRows(kan)
        Assert.Contains("sInW", rows)
        Assert.DoesNotContain("InW", rows)
        kan.FixInSize = "не привязывать"
        rows = GridRows(kan)
        Assert.Contains("InW", rows)
        Assert.DoesNotContain("sInW", rows)
    End Sub
End Class
