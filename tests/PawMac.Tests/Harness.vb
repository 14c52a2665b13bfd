Imports System.Configuration
Imports System.IO
Imports System.Reflection

''' <summary>
''' Starts Form1 as the program does and answers each other window that opens meanwhile (message
''' boxes and dialogs) from a WinForms timer, as a user would, keeping the text each one showed.
''' </summary>
Public NotInheritable Class Harness
    Implements IDisposable

    Public ReadOnly Form As Form
    Public ReadOnly Shown As New List(Of String)
    ''' <summary>Handles a window that opened; returns the answer that closes it, or None when it closed itself.</summary>
    Public Answer As Func(Of Form, DialogResult) = Function(f) DialogResult.Yes
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "pawmac" & Guid.NewGuid().ToString("N"))
    Private ReadOnly handled As New HashSet(Of Form)
    Private WithEvents Closer As New Timer With {.Interval = 100}

    ''' <summary>The program's My.Settings; each Harness resets them to their defaults.</summary>
    Public Shared ReadOnly Property Settings As ApplicationSettingsBase
        Get
            Return CType(Type.GetType("PawMac.My.MySettings, PawMac").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        End Get
    End Property

    ''' <summary>The folder of the test assembly, which holds the test data and PawMac.exe.</summary>
    Public Shared ReadOnly Here As String = Path.GetDirectoryName(New Uri(GetType(Harness).Assembly.CodeBase).LocalPath)

    Public Shared ReadOnly Property Root As String
        Get
            Dim dir As String = Here
            Do Until Directory.Exists(Path.Combine(dir, "stubs"))
                dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
            Loop
            Return dir
        End Get
    End Property

    Sub New(Optional checkversion As Boolean = False, Optional settingsChange As Action(Of ApplicationSettingsBase) = Nothing)
        Directory.CreateDirectory(Folder)
        Settings.Reset()
        Settings("checkversion") = checkversion
        If settingsChange IsNot Nothing Then settingsChange(Settings)
        Closer.Start()
        Form = CType(Activator.CreateInstance(Type.GetType("PawMac.Form1, PawMac")), Form)
        Form.Show()
    End Sub

    Public Function Ctl(Of T As Control)(name As String) As T
        Return CType(Form.Controls(name), T)
    End Function

    Public Sub Tick(check As String, Optional value As Boolean = True)
        Ctl(Of CheckBox)(check).Checked = value
    End Sub

    ''' <summary>Copies a file from the test data into this test's folder and returns its path.</summary>
    Public Function Data(name As String, Optional change As Func(Of String, String) = Nothing) As String
        Dim text As String = File.ReadAllText(Path.Combine(Here, "data", name))
        If change IsNot Nothing Then text = change(text)
        Dim target As String = Path.Combine(Folder, name)
        File.WriteAllText(target, text)
        Return target
    End Function

    ''' <summary>Picks a function and a listing, then runs Chooser as Button1 does after its file dialog.</summary>
    Public Sub Choose(func As String, listing As String)
        If Ctl(Of ComboBox)("cmbFunction").Text <> func Then Ctl(Of ComboBox)("cmbFunction").Text = func
        Ctl(Of TextBox)("txtPath").Text = listing
        Call Form.GetType().GetMethod("Chooser").Invoke(Form, Nothing)
    End Sub

    Public Function Said(part As String) As Boolean
        Return Shown.Any(Function(s) s.Contains(part))
    End Function

    Public Function Log() As String
        Return Ctl(Of TextBox)("txtLog").Text
    End Function

    ''' <summary>Lets the form run until the condition holds or the time is up.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f Is Form OrElse Not f.Visible OrElse Not handled.Add(f) Then Continue For
            Shown.Add(TextOf(f))
            Dim result As DialogResult = Answer(f)
            If result <> DialogResult.None Then f.DialogResult = result
        Next
    End Sub

    ''' <summary>The window's title, its controls' texts and its own text fields (a message box keeps its text in one).</summary>
    Public Shared Function TextOf(c As Control) As String
        Dim parts As New List(Of String) From {c.Text}
        For Each field As FieldInfo In c.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If field.FieldType Is GetType(String) Then parts.Add(CStr(field.GetValue(c)))
        Next
        For Each child As Control In c.Controls
            parts.Add(TextOf(child))
        Next
        Return String.Join(" | ", parts)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub

End Class
