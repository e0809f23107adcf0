''' <summary>
''' The dialogs that a job of the panel or of the CAD commands opens: each is shown modeless,
''' answered through its own buttons and its result read back as the caller reads it.
''' </summary>
Public Class DialogTests

    Private Shared Function Ctl(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Adding a POS section: the chosen group name comes back with POST set.</summary>
    <Fact>
    Public Sub PosGroup_OkReturnsTypedGroup()
        Using f As New Frm_pos_add_grupa(New List(Of String) From {"Г1", "Г2"}, "Г2")
            f.Show()
            Assert.Equal(2, Ctl(Of ComboBox)(f, "cbGroup").Items.Count)
            Assert.Equal("Г2", Ctl(Of ComboBox)(f, "cbGroup").Text)
            Ctl(Of ComboBox)(f, "cbGroup").Text = "Новая"
            Ctl(Of Button)(f, "OK_Button").PerformClick()
            Assert.True(f.POST)
            Assert.Equal("Новая", f.GrName)
        End Using
        Using f As New Frm_pos_add_grupa(Nothing, "")
            f.Show()
            Ctl(Of Button)(f, "Cancel_Button").PerformClick()
            Assert.False(f.POST)
        End Using
    End Sub

    ''' <summary>A point with two levels: the pick, and the pick fixed for the next points only when asked.</summary>
    <Fact>
    Public Sub TwoLevels_PickAndFixedChoice()
        Using f As New FrmHDia
            f.SELECT_PNT = New piket(1, 2, New descrH(100.5), New descrH(101.25), Nothing, Nothing, "")
            f.cH1.Text = "100.50" : f.cH2.Text = "101.25"
            f.Show()
            Ctl(Of CheckBox)(f, "chFix").Checked = True
            Ctl(Of Button)(f, "btnH2").PerformClick()
            Assert.Equal(2, f.RES_H_SELECT)
            Assert.Equal(2, f.FixVal)
        End Using
        Using f As New FrmHDia
            f.Show()
            Ctl(Of Button)(f, "btnBoth").PerformClick()
            Assert.Equal(3, f.RES_H_SELECT)
            Assert.Equal(-1, f.FixVal)
        End Using
        Using f As New FrmHDia
            f.Show()
            Ctl(Of Button)(f, "Cancel_Button").PerformClick()
            Assert.Equal(0, f.RES_H_SELECT)
        End Using
    End Sub

    ''' <summary>The section's GTU text: the edited text is taken only after OK.</summary>
    <Fact>
    Public Sub MtextEditor_OkOnly()
        Using f As New FrmEditMtext
            f.MT.Text = "строка 1" & vbCrLf & "строка 2"
            f.Show()
            Ctl(Of Button)(f, "OK_Button").PerformClick()
            Assert.True(f.isOK)
            Assert.Equal("строка 1@строка 2", f.MT.Text.Replace(vbCrLf, "@"))
        End Using
        Using f As New FrmEditMtext
            f.Show()
            Ctl(Of Button)(f, "Cancel_Button").PerformClick()
            Assert.False(f.isOK)
        End Using
    End Sub

    ''' <summary>
    ''' The data wizard: a step back from its last step to the planned levels and Next again keep
    ''' the planned levels checked there, summed up once.
    ''' </summary>
    <Fact>
    Public Sub DataWizard_BackFromLastStep_KeepsPlannedLevels()
        Using f As New FrmWizData
            f.Show()
            Dim grid As DataGridView = Ctl(Of DataGridView)(f, "Grid_LoadImage")
            grid.Rows.Add(True, "INSERT", "ОТМ", "PIK", "PIK", "H1", "4")
            Ctl(Of Button)(f, "bNext").PerformClick()
            grid.Rows.Add(True, "INSERT", "ПЛАН", "RED", "RED", "H", "2")
            Ctl(Of Button)(f, "bNext").PerformClick()
            Dim shown As String = Ctl(Of TextBox)(f, "ResultData").Text
            Assert.Contains("Слои отметок: ПЛАН", shown)
            Ctl(Of Button)(f, "bBack").PerformClick()
            Ctl(Of Button)(f, "bNext").PerformClick()
            Assert.Equal(shown, Ctl(Of TextBox)(f, "ResultData").Text)
        End Using
    End Sub

    ''' <summary>Profile output: the sheet dialog sets cancel / to-file for the output that follows.</summary>
    <Fact>
    Public Sub SheetDialog_SetsOutputFlags()
        Using f As New FrmFormatky
            f.Show()
            Ctl(Of Button)(f, "btnFile").PerformClick()
            Assert.False(FrmMain.prof_CancelProfil_OUT)
            Assert.True(FrmMain.prof_Profil_OUT_toFile)
        End Using
        Using f As New FrmFormatky
            f.Show()
            Ctl(Of Button)(f, "Cancel_Button").PerformClick()
            Assert.True(FrmMain.prof_CancelProfil_OUT)
        End Using
    End Sub

End Class
