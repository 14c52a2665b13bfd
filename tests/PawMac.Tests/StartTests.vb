Public Class StartTests

    <Fact>
    Public Sub StartShowsTitleAndFunctions()
        Using h As New Harness()
            Dim functions = h.Ctl(Of ComboBox)("cmbFunction")
            Assert.Equal("PawMac 1.9.0.0", h.Form.Text)
            Assert.Equal({"Create Map File", "Convert to PAW", "Convert to Adventuron"}, functions.Items.Cast(Of String)())
            Assert.Equal("Convert to PAW", functions.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AdventuronIsOfferedOnlyWhenEnabled()
        Using h As New Harness(settingsChange:=Sub(s) s("EnableAdventuron") = False)
            Assert.Equal({"Create Map File", "Convert to PAW"}, h.Ctl(Of ComboBox)("cmbFunction").Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesAndShowsItsValues()
        Using h As New Harness()
            h.Answer = Function(f)
                           f.Controls("txtInPawsPath").Text = "/opt/inpaws128.exe"
                           f.Controls("txtzvalue").Text = "40"
                           f.Controls("txtUnQuillOutput").Text = "/tmp/listing.txt"
                           CType(f.Controls("chkInPawsAutomate"), CheckBox).Checked = True
                           CType(f.Controls("btnClose"), Button).PerformClick()
                           Return DialogResult.None
                       End Function
            h.Ctl(Of Button)("btnSettings").PerformClick()
            h.Answer = Function(f) DialogResult.Cancel
            h.Ctl(Of Button)("btnSettings").PerformClick()
            Dim settings = Harness.Settings
            Assert.Equal({"/opt/inpaws128.exe", "40", "/tmp/listing.txt"}, {settings("InPawsLocation"), settings("InPaws128zsetting"), settings("UnQuillOutputPath")})
            Assert.True(CBool(settings("AutomateInPaws")))
            Assert.Contains("/opt/inpaws128.exe", h.Shown(1))
            Assert.Contains("/tmp/listing.txt", h.Shown(1))
        End Using
    End Sub

    <Fact>
    Public Sub HelpButtonOpensHelpWithSupportLink()
        Using h As New Harness()
            h.Ctl(Of Button)("btnHelp").PerformClick()
            Assert.Contains("PawMac Help", h.Shown.Single())
            Assert.Contains("Support and downloads", h.Shown.Single())
        End Using
    End Sub

    <Fact>
    Public Sub TruncationWithoutModeStopsBeforeTheFileDialog()
        Using h As New Harness()
            h.Ctl(Of TextBox)("txtMaxLen").Text = "100"
            h.Ctl(Of Button)("Button1").PerformClick()
            Assert.Contains("Please choose an option", h.Shown.Single())
        End Using
    End Sub

    <Fact>
    Public Sub FileOfUnknownTypeIsRefused()
        Using h As New Harness()
            h.Choose("Create Map File", h.Data("unpaws.txt", Function(t) "just some text"))
            Assert.Contains("can't tell what type of file", h.Shown.Single())
            Assert.Empty(IO.Directory.GetFiles(h.Folder, "*.trizbort"))
        End Using
    End Sub

End Class
