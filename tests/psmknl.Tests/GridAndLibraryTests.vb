Imports System.ComponentModel
Imports System.Text
Imports obmevel.psm_knl.Sec_Clsses
Imports obmevel.psm_knl.psm_uni_Sec

''' <summary>PropertyGrid rows filtered by DynamicPropertyFilter, and the section library kept in XML.</summary>
<Collection("kernel files")>
Public Class GridAndLibraryTests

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

    <Fact>
    Public Sub Section_library_written_in_1251_and_read_back()
        Dim lib_ As New Libs
        Dim sec As New psm_Universal_Sec("Сечение №1")
        sec.uTCount = "2"
        sec.Truba2.EDIT_DIAMETR = "300"
        lib_.Secs.Add(sec)
        Dim fn As String = Path.Combine(Path.GetTempPath(), "psmknl_" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(fn, lib_._ToxmlString(), Encoding.GetEncoding(1251))

        Dim back As Libs = psm_function_system.sys_Lib_Load(fn)
        Assert.Equal(1, back.Secs.Count)
        Dim s As psm_Universal_Sec = back.Secs.FindByName("сечение №1")
        Assert.NotNull(s)
        Assert.Equal("2", s.uTCount)
        Assert.Equal("300", s.Truba2.EDIT_DIAMETR)
    End Sub
End Class
