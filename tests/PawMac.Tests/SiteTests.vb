Imports System.IO
Imports System.Reflection

''' <summary>
''' xUnit's class fixture creates one Site for all tests in this class and disposes it after them,
''' so they share the server, its folder and its request log.
''' </summary>
Public Class SiteTests
    Implements IClassFixture(Of Site)

    Private ReadOnly site As Site

    Sub New(site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub NewerVersionOnTheSiteIsAnnounced()
        Using h As New Harness(checkversion:=True)
            Assert.Contains("A new version of PawMac (2.0.0) is available.", h.Shown.Single())
        End Using
    End Sub

    ''' <summary>
    ''' Only a reply tagged PAWMACVER with a version above the program's 1.9.0 is announced; an
    ''' equal or lower version, or an untagged reply, is not.
    ''' </summary>
    <Theory>
    <InlineData("PawMac [PAWMACVER:1.9.1]", True)>
    <InlineData("PawMac [PAWMACVER:1.9.0]", False)>
    <InlineData("PawMac [PAWMACVER:1.8.12]", False)>
    <InlineData("PawMac 2.0.0", False)>
    Public Sub OnlyANewerTaggedVersionIsAnnounced(reply As String, announced As Boolean)
        ' reply.txt is rewritten in the shared folder before each case; every case runs against
        ' the same server.
        File.WriteAllText(Path.Combine(site.Folder, "reply.txt"), reply)
        Using h As New Harness(checkversion:=True, settingsChange:=Sub(s) s("updateurl") = "http://127.0.0.1:8642/reply.txt")
            Assert.Equal(announced, h.Said("A new version of PawMac"))
        End Using
    End Sub

    <Fact>
    Public Sub StartGoesOnWhenTheSiteIsDown()
        Dim started As Date = Date.Now
        ' Nothing here listens on port 8643, so the update check must fail quietly: no message is
        ' shown and start-up finishes within 6 seconds.
        Using h As New Harness(checkversion:=True, settingsChange:=Sub(s) s("updateurl") = "http://127.0.0.1:8643/version.txt")
            Assert.Empty(h.Shown)
            Assert.True(Date.Now - started < TimeSpan.FromSeconds(6))
        End Using
    End Sub

    <Fact>
    Public Sub HelpButtonOpensHelpWhoseLinkOpensTheSite()
        ' BROWSER names a curl command writing to /dev/null, and the test then expects a "GET /"
        ' in the site's request log.
        Environment.SetEnvironmentVariable("BROWSER", "curl -so /dev/null")
        Using h As New Harness()
            h.Answer = Function(f)
                           Dim link = CType(f.Controls("lnkSupport"), LinkLabel)
                           ' OnLinkClicked is protected, so reflection raises the click on the
                           ' first link as a user's click would. Returning Cancel then closes the
                           ' help dialog.
                           GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
                           Return DialogResult.Cancel
                       End Function
            h.Ctl(Of Button)("btnHelp").PerformClick()
            Assert.Contains("PawMac Help", h.Shown.Single())
            Assert.Contains("Support and downloads", h.Shown.Single())
            Assert.True(h.WaitFor(Function() site.Log().Contains("""GET / HTTP")), site.Log())
            ' The main window must still be visible after help has been shown and closed.
            Assert.True(h.Form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FailedParseIsReportedToTheSite()
        Using h As New Harness()
            Dim listing = h.Data("game.txt")
            Dim broken = Path.Combine(h.Folder, "broken.txt")
            ' Cuts the listing at the UDG bitmap array and leaves "static char udg_bits[] = {"
            ' unterminated, so parsing fails.
            File.WriteAllText(broken, File.ReadAllText(listing).Split({"static char udg_bits"}, StringSplitOptions.None)(0) & "static char udg_bits[] = {")
            h.Choose("Convert to PAW", broken)
            Assert.Contains("unable to process this UnQuill file", h.Shown.Single())
            Assert.Contains("Data received.Thanks.", h.Log())
            ' The report is a GET to phonehome.txt carrying the version, an empty sna value and
            ' the URL-encoded start of location 0.
            Assert.Contains("GET /phonehome.txt?ver=1.9.0.0&sna=&loc0=You%20are%20in%20the", site.Log())

            ' A good listing converts afterwards, so a failed parse leaves the program usable.
            h.Choose("Convert to PAW", listing)
            Assert.True(File.Exists(Path.Combine(h.Folder, "output.paw")))
        End Using
    End Sub

End Class
