Imports obmevel.psm_knl.psm_uni_Sec
Imports obmevel.psm_knl.Sec_Clsses

''' <summary>Cross-sections: the pipes in them, their sizes and the section library in XML.</summary>
Public Class SectionTests

    ''' <summary>Two pipes in a filled channel: 219 in 300 insulation, 600 mm between the axes.</summary>
    Private Shared Function TwoPipes() As psm_Universal_Sec
        Dim sec As New psm_Universal_Sec("ТС 2x219")
        sec.SecType = psm_constants.TP_KAN_ZP
        sec.uTCount = "2"
        sec.Niz = 150
        sec.Verh = 250
        For Each t As SecTruba In {sec.Truba1, sec.Truba2}
            t.EDIT_DIAMETR = "219:300"
            t.DIST_AXE.SetSize(400, 0, 600, 150)
        Next
        sec.Truba1.DIST_AXE.SetSize(600, 0, 400, 150)
        Return sec
    End Function

    <Fact>
    Public Sub Pipes_run_left_to_right_and_give_the_sizes()
        Dim sec As psm_Universal_Sec = TwoPipes()
        Dim tr() As SecTruba = sec.GetArrayTrub
        Assert.Equal(2, tr.Length)
        Assert.Same(sec.Truba2, tr(0))
        Assert.Same(sec.Truba1, tr(1))
        Assert.True(sec.GetVisiblePrev(sec.Truba1))
        Assert.False(sec.GetVisiblePrev(sec.Truba2))
        ' Left 400, then 600 and 400 to the right: 1400 mm inside, with walls on top.
        Assert.Equal(1400.0, sec.GetKanW(0), 9)
        Assert.Equal(300, sec.GetMaxDia)
        Assert.Equal(0.3, sec.GetverhTRB, 9)
        Assert.Equal(150, sec.Fniz)
        Assert.True(sec.Log_AnyKanal And sec.Log_KanZapOrGrunt)
        Assert.False(sec.isKollektor)
    End Sub

    <Fact>
    Public Sub Channel_bound_to_the_pipes_is_as_wide_as_the_section()
        Dim sec As psm_Universal_Sec = TwoPipes()
        ' The leftmost pipe's outer gap 400, then 600 and 400 to the right.
        Assert.Equal(1400.0, sec.GKanal.GET_INNER_SIZE_KANAL(sec).x, 9)
    End Sub

    <Fact>
    Public Sub Library_of_sections_read_back_from_xml()
        Dim lib_ As New Libs
        lib_.Secs.Add(TwoPipes())
        lib_.Secs.Add(New psm_Universal_Sec("Грунт"))
        Dim ser As New Xml.Serialization.XmlSerializer(GetType(Libs))
        Dim sw As New StringWriter
        ser.Serialize(sw, lib_)
        Dim back As Libs = Libs.FromXmlString(sw.ToString)
        Assert.Equal(2, back.Secs.Count)
        Dim sec As psm_Universal_Sec = back.Secs.FindByName("тс 2X219")
        Assert.NotNull(sec)
        Assert.Equal(psm_constants.TP_KAN_ZP, sec.SecType)
        Assert.Equal("219:300", sec.Truba2.EDIT_DIAMETR)
        ' The pipes know their section again after loading, so its rules work on them: in a
        ' symmetric section the outer gap of the leftmost pipe is mirrored on the rightmost one.
        Assert.Same(sec, sec.GetArrayTrub(0).MySec)
        Assert.Equal(1400.0, sec.GetKanW(0), 9)
        sec.Simetric = "Да"
        sec.Truba2.DIST.Left = 250
        Assert.Equal(250, sec.Truba1.DIST.Right)
        ' A copy is a separate section with the same data.
        Dim cp As psm_Universal_Sec = psm_User.functions.Usec_Copy(sec)
        Assert.NotSame(sec, cp)
        Assert.Equal(sec.XmlToString, cp.XmlToString)
    End Sub

    <Fact>
    Public Sub Trench_bottom_under_a_surface_laid_pipe()
        ' A 200 mm pipe, its axis at 100 m, 500 mm over the bottom of its section, on 100 mm bedding.
        Dim sec As New psm_Universal_Sec("Н1")
        sec.SecType = psm_constants.TP_POV_OP
        sec.Truba1.DIST.SetSize(0, 0, 0, 500)
        Dim trb As New Communic(New piket(0, 0, New descrH(100), Nothing, New piket(40, 0, New descrH(100))), True, True)
        trb.Dia_project = 200
        trb.Podsypka = 100
        trb.prSecSt = sec
        Assert.Equal(99.3, psm_User.functions.psm_GetNizTranshei(trb, False, False, False), 6)
    End Sub
End Class
