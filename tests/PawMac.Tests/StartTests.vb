''' <summary>
''' The tests check start-up: the main window's title and function list, the Adventuron entry
''' following its setting, and the refusal of a truncation length with no mode or of a file of
''' unknown type before any output is written. SettingsRun runs the real PawMac.exe twice, each time
''' in a new application domain. The first run types values into the settings dialog and presses
''' Done; the second only reads the dialog, so matching values prove they were saved. Start installs
''' an Application.Idle handler in the domain before running the program. That handler opens the
''' dialog, and a timer's Tick answers it while the modal loop runs.
''' </summary>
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
    Public Sub SettingsDialogValuesOutlastARestart()
        ' The GUID makes the path unique, so the second run can only show it if the first run
        ' saved it.
        Dim typed = {"/opt/" & Guid.NewGuid().ToString("N") & "/inpaws128.exe", "40", "/tmp/listing.txt", "True"}
        Call New SettingsRun With {.Typed = typed}.Start()
        Assert.Equal(typed, New SettingsRun().Start())
    End Sub

    <Fact>
    Public Sub TruncationWithoutModeStopsBeforeTheFileDialog()
        Using h As New Harness()
            ' A length with no truncation mode chosen must stop at a prompt before the file
            ' dialog.
            h.Ctl(Of TextBox)("txtMaxLen").Text = "100"
            h.Ctl(Of Button)("Button1").PerformClick()
            Assert.Contains("Please choose an option", h.Shown.Single())
        End Using
    End Sub

    <Fact>
    Public Sub FileOfUnknownTypeIsRefused()
        Using h As New Harness()
            ' The lambda discards the file's content, so the program gets plain text of no known
            ' listing type and must write no map.
            h.Choose("Create Map File", h.Data("unpaws.txt", Function(t) "just some text"))
            Assert.Contains("can't tell what type of file", h.Shown.Single())
            Assert.Empty(IO.Directory.GetFiles(h.Folder, "*.trizbort"))
        End Using
    End Sub

End Class

''' <summary>
''' Starts PawMac.exe as its own program (in an application domain of its own with its .exe.config, where it
''' is the entry assembly, so that My.Settings use its user.config), opens the settings dialog once the
''' window is up, types the values into it and presses Done (or only closes it), then closes the program.
''' </summary>
<Serializable>
Public Class SettingsRun
    Public Typed As String()

    ''' <summary>Returns what the dialog showed: InPaws path, -z value, UnQuill output path, InPaws automate box.</summary>
    Public Function Start() As String()
        Dim exe = IO.Path.Combine(Harness.Here, "PawMac.exe")
        ' Naming the program's .exe.config lets My.Settings find its user.config in this domain.
        Dim domain = AppDomain.CreateDomain("PawMac", Nothing, New AppDomainSetup With {.ApplicationBase = Harness.Here, .ConfigurationFile = exe & ".config"})
        ' DoCallBack runs WhenIdle inside the new domain; as the class is Serializable, a copy
        ' carrying Typed crosses over.
        domain.DoCallBack(AddressOf WhenIdle)
        domain.ExecuteAssembly(exe)
        ' Answer stores the values under "shown" in domain data; the result is Nothing if the
        ' settings dialog never appeared.
        Return CType(domain.GetData("shown"), String())
    End Function

    Private Sub WhenIdle()
        AddHandler Application.Idle, AddressOf Idle
    End Sub

    Private Sub Idle(sender As Object, e As EventArgs)
        ' Removed at once so the handler runs only on the first idle after the window is up.
        RemoveHandler Application.Idle, AddressOf Idle
        Dim main = Application.OpenForms("Form1")
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub() Answer(main)
        closer.Start()
        ' PerformClick blocks while the modal dialog runs, and the timer ticks every 100 ms inside
        ' that loop to fill in or close the dialog; the timer is stopped only after the click
        ' returns.
        CType(main.Controls("btnSettings"), Button).PerformClick()
        closer.Stop()
        main.Close()
    End Sub

    Private Sub Answer(main As Form)
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot main).ToList()
            ' Any form other than the settings dialog is dismissed with Cancel.
            If f.Name <> "frmSettings" Then
                f.DialogResult = DialogResult.Cancel
                Continue For
            End If
            Dim boxes = {f.Controls("txtInPawsPath"), f.Controls("txtzvalue"), f.Controls("txtUnQuillOutput"), f.Controls("chkInPawsAutomate")}
            Dim automate = CType(boxes(3), CheckBox)
            ' The values are recorded before anything is typed, so a run without Typed returns
            ' what was saved.
            AppDomain.CurrentDomain.SetData("shown", {boxes(0).Text, boxes(1).Text, boxes(2).Text, automate.Checked.ToString()})
            If Typed Is Nothing Then
                f.Close()
                Continue For
            End If
            ' Typed follows the order of boxes: InPaws path, -z value, UnQuill output path, then
            ' the automate box as "True" or "False".
            automate.Checked = CBool(Typed(3))
            For i = 0 To 2
                boxes(i).Text = Typed(i)
            Next
            CType(f.Controls("btnClose"), Button).PerformClick()
        Next
    End Sub
End Class
