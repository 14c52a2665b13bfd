' Main window of a converter that reads a game listing file and either builds a map file from it
' or hands it to QuillToPAW, also driving external command-line tools as child processes.
' Form1_Load defines the columns of the DataTables that later parsing code fills, links the room
' and join tables, fills the system-message lookup and can check a web page for a newer version.
' Button1_Click picks the input file, and Chooser routes it by cmbFunction and by the file kind
' that PrePopulateGrid reports. DoUnQuillNew and DoInPawsNew start the tools named in settings
' asynchronously. Their redirected output arrives on worker threads and is marshalled onto the UI
' thread into StdOutput and ErrorOutput, and each tool's exit is handled by an Exited handler.
Option Explicit On
Imports System.IO
Imports System.Data
Imports System.String
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public resultingfile As String = ""
    Public boolcallchooser As Boolean = False
    ''' <summary>
    ''' Set to True by CheckVersion just before it shows Form2 with a newer version number.
    ''' </summary>
    Public boolshowdownloadlink As Boolean = False
    Public Const UnQuillOptionsWarning As String = "Please ensure the UnQuill file was created using the -TZ -V options."
    ''' <summary>
    ''' Fragment of a user message, with a table name expected before it and further text after it.
    ''' </summary>
    Public Const reject_Numeric_Start As String = " table: InPaws rejects alphabetical words that start with numbers, so "
    ''' <summary>
    ''' Matches one to three digits followed by a non-digit, e.g. "2nd" matches on "2n".
    ''' </summary>
    Public Const number_alphabet_regex As String = "\d{1,3}\D"
    Public snaName As String = ""

    Dim justifycount As Integer = 0
    Dim intMessageCount As Integer = 0
    ''' <summary>
    ''' Cleared when a translation or parse fails. Chooser resets it to True at the start of every
    ''' run and only writes output while it stays True.
    ''' </summary>
    Dim boolvalid As Boolean = True
    Dim boolconvertchar2 As Boolean = True
    Dim boolconvertchar1 As Boolean = True
    Dim booltruncateLocations As Boolean = False
    Dim booltruncateMessages As Boolean = False
    ' store room list
    Private tblRooms As New DataTable("myRooms")
    Private tblJoins As New DataTable("myJoins")
    Private tblQTPLocations As New DataTable("mytblQTPLocations")
    Private tblQTPJoins As New DataTable("mytblQTPJoins")
    Private tblQTPVocab As New DataTable("mytblQTPVocab")
    Private tblQTPMessages As New DataTable("mytblQTPMessages")
    Private tblQTPSysMessages As New DataTable("mytblQTPSysMessages")
    Private tblQTPEvent As New DataTable("mytblQTPEvent")
    Private tblQTPStatus As New DataTable("mytblQTPStatus")
    Private tblQTPObjects As New DataTable("mytblQTPObjects")
    Private tblQTAvonSysLookup As New DataTable("mytblQTAvonSysLookup")
    Private tblQTAvonWearObj As New DataTable("tblQTAvonWearObj")

    Private tblPAWRooms As New DataTable("myPAWRooms")
    Private tblPAWJoins As New DataTable("myPAWJoins")
    Private finalPaw As New DataTable("myFinalPAW")

    Public LocationZeroText As String = ""

    Public booldebug As Boolean = False
    Dim intfiles As Integer = 0
    Dim startx As Integer = 100
    Dim starty As Integer = 100
    Dim maxx As Integer = 100
    Dim maxy As Integer = 100
    Dim maxScrubRoomlength As Integer = 30
    ''' <summary>
    ''' Read from settings when the form is constructed and shown in txtmapinterval on load.
    ''' </summary>
    Dim mapinterval As Integer = My.Settings.mapinterval
    Dim roomsize As Integer = 90
    Dim currentinversedirection As String
    Dim locationprefix As String = "L"
    Dim BoolConvertQuill As Boolean = True
    Dim pawsSet As DataSet = New DataSet

    Dim temploc As String = IO.Path.GetTempPath
    ''' <summary>
    ''' Fixed temporary file that Chooser passes to the map builders after TranslatePawsToQuill, so
    ''' each run overwrites the previous one.
    ''' </summary>
    Dim tempoutputpath As String = temploc & "pawtoquill.txt"

    Dim udglist As New List(Of Integer)
    Dim charset1list As New List(Of Integer)
    Dim charset2list As New List(Of Integer)

    ''' <summary>
    ''' VB array bounds are upper limits, so this holds 22 by 9 elements; the charset arrays below
    ''' hold 97 by 9.
    ''' </summary>
    Dim udgArray(21, 8) As Integer 'in x y format
    Dim charset1Array(96, 8) As Integer
    Dim charset2Array(96, 8) As Integer

    Dim newRoomXpos As Integer = 0
    Dim newRoomYpos As Integer = 0

    Private remainingShades() As Integer = New Integer() _
    {&HAA, &HAA, &H55, &H55, &HAA, &HAA, &H55, &H55, &H88, 0, 2, 0, _
     &H88, 0, &H20, 0, 0, 0, &H20, 0, 0, 0, 2, 0, _
     &H10, &H10, &H10, &H10, &H10, &H10, &H10, &H10, 0, 0, 0, &HFF, _
     0, 0, 0, 0, &H44, &H44, &H44, &H44, &H44, &H44, &H44, &H44, _
     0, &HFF, 0, 0, 0, &HFF, 0, 0, _
     &H80, &H40, &H20, &H10, 8, 4, 2, 1, 1, 2, 4, 8, _
     &H10, &H20, &H40, &H80, &H22, &H11, &H88, &H44, &H22, &H11, &H88, &H44, _
     &H44, &H88, &H11, &H22, &H44, &H88, &H11, &H22, &HC3, &H3C, &HC3, &H3C, _
     &HC3, &H3C, &HC3, &H3C, 4, 4, &HFF, &H40, &H40, &H40, &HFF, 4, _
     1, 3, 6, &HC, &H18, &H30, &H60, &HC0, 0, 0, 0, 0, _
     0, 0, 0, 0 _
     }

    Dim listunusedvocabnumbers As New List(Of Integer)

    Dim boolConvert287toCharset1 As Object = False
    Dim boolConvert287toCharset2 As Object = False
    Dim boolReverseFonts As Boolean = False
    Dim boolConvertAdventuron As Boolean = False
    Dim boolMakeMap As Boolean = False
    Dim boolverbose As Boolean = False
    Public ErrorOutput As New StringBuilder
    Public StdOutput As New StringBuilder

    ' Delegate and call AddHandlers to safely update the log from the worker thread
    Private delAppendOutput As New Action(Of DataReceivedEventArgs)(AddressOf AppendOutput)
    ''' <summary>
    ''' Both delegates are passed to Control.Invoke by OutputHandler and ErrorHandler, so the
    ''' StringBuilders are only appended to on the UI thread.
    ''' </summary>
    Private delAppendError As New Action(Of DataReceivedEventArgs)(AddressOf AppendError)

    ''' <summary>
    ''' Shared by DoUnQuillNew and DoInPawsNew. Starting a second run replaces this reference, and
    ''' the earlier Process object keeps its handlers.
    ''' </summary>
    Dim _conversionProcess As Process
    Dim nestif As Integer = 0
    Public boolQuillAvonVocab As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.AllowDrop = True
        chkSmartJustify.Checked = True
        boolConvertAdventuron = True
        chkSmartJustify.Checked = False
        boolConvertAdventuron = False

        ' Only the column layouts are defined here. Rows are added by the parsing and mapping
        ' routines, which rely on these exact column names.
        tblRooms.Columns.Add("QuillLocNo", GetType(Integer))
        tblRooms.Columns.Add("FromLocNo", GetType(String))
        tblRooms.Columns.Add("StartX", GetType(String))
        tblRooms.Columns.Add("StartY", GetType(String))
        tblRooms.Columns.Add("MapObjID", GetType(String))
        tblRooms.Columns.Add("RoomDesc", GetType(String))
        tblRooms.Columns.Add("RoomDescFull", GetType(String))

        tblJoins.Columns.Add("dockindex0id", GetType(String))
        tblJoins.Columns.Add("dockindex1id", GetType(String))
        tblJoins.Columns.Add("dockindex0port", GetType(String))
        tblJoins.Columns.Add("dockindex1port", GetType(String))
        tblJoins.Columns.Add("MapObjID", GetType(String))
        tblJoins.Columns.Add("OneWay", GetType(String))

        ' Assigns an Integer to a Text property, which relies on implicit conversion because
        ' Option Strict is not set.
        txtmapinterval.Text = mapinterval
        tblPAWRooms.Columns.Add("QuillLocNo", GetType(Integer))
        tblPAWRooms.Columns.Add("RoomDesc", GetType(String))
        tblPAWRooms.Columns.Add("RoomDescFull", GetType(String))

        tblPAWJoins.Columns.Add("QuillLocNo", GetType(Integer))
        tblPAWJoins.Columns.Add("CompassDirection", GetType(String))
        tblPAWJoins.Columns.Add("QuillLocTONo", GetType(Integer))

        pawsSet.Tables.Add(tblPAWRooms)
        pawsSet.Tables.Add(tblPAWJoins)
        ' Passing True creates constraints as well as the relation. QuillLocNo must be unique in
        ' tblPAWRooms, and every join row must name an existing room, or adding the row raises an
        ' exception.
        pawsSet.Relations.Add("PAWRoomsJoins", tblPAWRooms.Columns("QuillLocNo"), tblPAWJoins.Columns("QuillLocNo"), True)

        finalPaw.Columns.Add("QuillLocNo", GetType(Integer))
        finalPaw.Columns.Add("RoomDesc", GetType(String))
        finalPaw.Columns.Add("CompassDirection", GetType(String))
        finalPaw.Columns.Add("QuillLocTONo", GetType(Integer))
        finalPaw.Columns.Add("RoomDescFull", GetType(String))

        Me.Text = My.Application.Info.Title & " " & My.Application.Info.Version.ToString()
        chkDead.Checked = True
        If cmbFunction.Items.Count > 0 Then
            ' Selects the second entry of the function list as the default.
            cmbFunction.SelectedIndex = 1
        End If
        If cmbPatchMap.Items.Count > 0 Then
            cmbPatchMap.SelectedIndex = 0
        End If
        tblQTPLocations.Columns.Add("QuillLocNo", GetType(Integer))
        tblQTPLocations.Columns.Add("RoomDescFull", GetType(String))
        tblQTPLocations.Columns.Add("QuillRoomDescFullLength", GetType(Integer))

        tblQTPJoins.Columns.Add("QuillLocNo", GetType(Integer))
        tblQTPJoins.Columns.Add("CompassDirection", GetType(String))
        tblQTPJoins.Columns.Add("QuillLocTONo", GetType(Integer))

        tblQTPVocab.Columns.Add("QuillWordNo", GetType(Integer))
        tblQTPVocab.Columns.Add("QuillWordDesc", GetType(String))

        tblQTPMessages.Columns.Add("QuillMessageNo", GetType(Integer))
        tblQTPMessages.Columns.Add("QuillMessageDesc", GetType(String))
        tblQTPMessages.Columns.Add("QuillMessageLength", GetType(Integer))

        tblQTPSysMessages.Columns.Add("QuillSysMessageNo", GetType(Integer))
        tblQTPSysMessages.Columns.Add("QuillSysMessageDesc", GetType(String))

        tblQTPEvent.Columns.Add("QuillEventVerb", GetType(String))
        tblQTPEvent.Columns.Add("QuillEventNoun", GetType(String))
        tblQTPEvent.Columns.Add("QuillEventLogic", GetType(String))
        tblQTPEvent.Columns.Add("QuillEventCondition", GetType(String))

        tblQTPStatus.Columns.Add("QuillStatusVerb", GetType(String))
        tblQTPStatus.Columns.Add("QuillStatusNoun", GetType(String))
        tblQTPStatus.Columns.Add("QuillStatusLogic", GetType(String))
        ' Extra column that the event table does not have.
        tblQTPStatus.Columns.Add("PAWStatus1or2", GetType(String))
        tblQTPStatus.Columns.Add("QuillStatusCondition", GetType(String))

        tblQTPObjects.Columns.Add("QuillObjectNo", GetType(Integer))
        tblQTPObjects.Columns.Add("QuillObjectInitiallyAt", GetType(Integer))
        tblQTPObjects.Columns.Add("QuillObjectDesc", GetType(String))
        tblQTPObjects.Columns.Add("QuillObjectWord", GetType(String))

        '0 it is dark
        '1 object list header
        '6 unknown noun
        '7 you can't go that direction
        '8 I cannot do that
        '9 inventory list header
        '12 ask quit
        '13 Play again?
        '14 post quit
        '23 You don't wear that
        '26 not present
        '27 cannot carry any more
        '28 not holding that
        '29 you already wear that

        tblQTAvonSysLookup.Columns.Add("QuillSysMessNo", GetType(Integer))
        ' Maps a numeric system message to the text identifier that PopulateAvonSysLookup assigns
        ' to it.
        tblQTAvonSysLookup.Columns.Add("AvonSysMessID", GetType(String))

        tblQTAvonWearObj.Columns.Add("QuillObjectNo", GetType(Integer))

        chklog.Checked = True

        If My.Settings.checkversion Then
            CheckVersion()
        End If

        ' Runs after the default selection has been made, so removing this entry can shift which
        ' item the combo shows.
        If Not My.Settings.EnableAdventuron Then cmbFunction.Items.Remove("Convert to Adventuron")

        ' Must run after the lookup columns are added above, because Rows.Add fills values by
        ' column position.
        PopulateAvonSysLookup()

    End Sub

    Sub PopulateAvonSysLookup()
        'the source of this text is from the file Quill.bas, part of the file Avon, dated 12.04.1987, v.1.2
        tblQTAvonSysLookup.Rows.Add(0, "it_is_dark")
        tblQTAvonSysLookup.Rows.Add(1, "object_list_header")
        tblQTAvonSysLookup.Rows.Add(6, "unknown_noun")
        ' Number 6 is deliberately entered twice, so a lookup by number can return two rows.
        tblQTAvonSysLookup.Rows.Add(6, "unknown_verb")
        tblQTAvonSysLookup.Rows.Add(7, "you_cant_go_that_direction")
        tblQTAvonSysLookup.Rows.Add(8, "i_cant_do_that")
        tblQTAvonSysLookup.Rows.Add(9, "inventory_list_header")
        tblQTAvonSysLookup.Rows.Add(12, "ask_quit")
        tblQTAvonSysLookup.Rows.Add(13, "ask_new_game")
        tblQTAvonSysLookup.Rows.Add(14, "post_quit")
        tblQTAvonSysLookup.Rows.Add(23, "you_dont_wear")
        tblQTAvonSysLookup.Rows.Add(26, "not_present")
        tblQTAvonSysLookup.Rows.Add(27, "cannot_carry_any_more")
        tblQTAvonSysLookup.Rows.Add(28, "you_are_not_holding")
        tblQTAvonSysLookup.Rows.Add(29, "you_already_wear")

    End Sub


    Sub CheckVersion()
        ' Any failure later in this method, such as an unreachable address, a timeout or a
        ' malformed page, jumps to Errhandler and ends the check silently.
        On Error GoTo Errhandler
        Dim vernum As Integer
        Dim current As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Dim request As System.Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create(My.Settings.updateurl), Net.HttpWebRequest)
        ' Four-second limits on both connecting and reading stop a slow server from holding up
        ' Form1_Load for long.
        request.ReadWriteTimeout = 4000
        request.Timeout = 4000
        Dim sr As New System.IO.StreamReader(request.GetResponse().GetResponseStream())
        Dim latestversion As String = sr.ReadToEnd()
        sr.Close()

        Dim vercodestart As Integer
        Dim vercodeend As Integer
        Dim tempvercode As Integer
        Dim intcounter As Integer = 1

        Dim arrVerCodeNum As String()
        Dim strVerCodeNumber As String
        Dim verSplitter As Integer
        Dim verCode As Integer

        ' The page is searched for a marker of the form "[PAWMACVER:x.y.z]". The 11 added below is
        ' the length of "[PAWMACVER:", so Mid extracts only the dotted number.
        vercodestart = InStr(latestversion, "[PAWMACVER:")
        vercodeend = InStr(vercodestart, latestversion, "]")
        If vercodestart > 0 And vercodeend > vercodestart Then

            strVerCodeNumber = Mid(latestversion, vercodestart + 11, vercodeend - vercodestart - 11)
            arrVerCodeNum = strVerCodeNumber.Split("."c)
            verSplitter = arrVerCodeNum.Length - 1

            ' Parts are scanned from last to first with weights 1, 100 and 10000. "1.9.1" gives 1
            ' + 900 + 10000 = 10901. A part that fails to parse is skipped without raising the
            ' weight, and any part above 99 spills into the next position.
            While verSplitter >= 0
                If Integer.TryParse(arrVerCodeNum(verSplitter), verCode) Then 'try to convert to number
                    tempvercode += verCode * intcounter 'combine to make a verCode
                    intcounter *= 100 'add extra zero e.g. 1.9.1 = 10901; 1.11.1 = 11101
                End If
                verSplitter -= 1
            End While

            ' The running assembly's Major, Minor and Build values are packed the same way, so a
            ' strictly greater number means a newer release. The revision part is ignored.
            If tempvercode > ((current.Major * 10000) + (current.Minor * 100) + current.Build) Then
                ' Shows the main form first so the modal notice has an owner window during
                ' loading.
                Me.Show()
                boolshowdownloadlink = True
                Dim informform As New Form2
                informform.lnkSupport.Text = "A new version of PawMac (" & strVerCodeNumber & ") is available."
                informform.ShowDialog()
            End If
        End If
Errhandler:
    End Sub


    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' A truncation method is required whenever a top percentage or a maximum length is given.
        ' Without one, the run stops before any file is chosen.
        If chkTopPercent.Checked Or txtMaxLen.Text <> "" Then
            If cmbTruncate.Text = "" Then
                MsgBox("Please choose an option in the ""If necessary, truncate..."" dropdown.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Exit Sub
            End If
        End If

        Dim openFileDialog1 = New OpenFileDialog With {
            .Filter = "UnQuill output (*.txt)|*.txt",
            .RestoreDirectory = True
        }

        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            txtPath.Text = openFileDialog1.FileName
            ' Chooser reads the path back from txtPath, so the text box must be set first.
            Chooser()
        End If
    End Sub

    Sub Chooser()
        ' Reset before each run. A failed translation or parse clears it, and it is checked after
        ' translation and again before the output is written.
        boolvalid = True
        ' Any other selected function goes straight to QuillToPAW without checking the file type.
        If cmbFunction.Text = "Create Map File" Then
            ' The return value selects the route: 0 means a listing that can be mapped directly, 1
            ' means a file that must first be translated into the temporary listing, and anything
            ' else is rejected.
            Dim intvalid As Integer = PrePopulateGrid(txtPath.Text)

            If intvalid = 0 Then 'unquill
                If chkLegacy.Checked Then
                    PopulateGrid(txtPath.Text)
                Else
                    NewQuillMap(txtPath.Text)
                End If
            ElseIf intvalid = 1 Then 'paws
                TranslatePawsToQuill(txtPath.Text)
                ' A failed translation leaves no usable temporary file, so mapping is skipped
                ' entirely.
                If boolvalid = False Then
                    Exit Sub
                End If
                If chkLegacy.Checked Then
                    PopulateGrid(tempoutputpath)
                Else
                    NewQuillMap(tempoutputpath)
                End If
            Else
                MsgBox("Sorry, I can't tell what type of file that was.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Exit Sub
            End If


            If boolvalid = True Then
                WriteOutput()
            End If

        Else
            ' The conversion runs synchronously on the UI thread, so the wait cursor is the only
            ' sign of activity until it returns.
            Cursor = Cursors.WaitCursor
            QuillToPAW(txtPath.Text)
            Cursor = Cursors.Default
        End If
    End Sub

    Sub DoUnQuillNew()
        ' read in location of UnQuill from settings.
        ' read in quill file from pawpath
        ' set output location in settings

        Dim allTextstring As String

        Dim logtext As String = ""
        ' Path of the external executable, taken from settings. If it is empty, the user is sent
        ' to frmSettings below.
        Dim startInfoFilename As String = My.Settings.UnQuillLocation
        Dim startInfoArguments As String = txtPath.Text
        Dim startInfoOutput As String = My.Settings.UnQuillOutputPath


        'settings must be complete
        If startInfoFilename = "" Then
            logtext &= "No location specified for UnQuill"

            Dim s As New frmSettings
            s.ShowDialog()

            ' Re-read after the modal settings dialog closes. If it is still empty or wrong, the
            ' File.Exists check stops the run.
            startInfoFilename = My.Settings.UnQuillLocation

        End If

        ' The default output sits beside the input file. txtOutput is set too, and Timer1_Tick
        ' reads the listing's path from txtOutput.
        If startInfoOutput = "" Then
            startInfoOutput = System.IO.Path.GetDirectoryName(txtPath.Text) & "\output_unquill.txt"
            logtext &= "No output path specified for UnQuill. Using default path of: " & startInfoOutput
        End If
        txtOutput.Text = startInfoOutput

        If Not System.IO.File.Exists(startInfoFilename) Then
            MsgBox("Stopping UnQuill process as PawMac cannot locate UnQuill." & vbNewLine & vbNewLine & "Please confirm UnQuill location in settings.", MsgBoxStyle.Critical, Application.ProductName)
            Exit Sub
        End If

        ' Each path is wrapped in quotes so spaces survive. The -tz -v switches match the
        ' requirement stated in UnQuillOptionsWarning.
        allTextstring = """" & startInfoArguments & """ -tz -v -o""" & startInfoOutput & """"

        Dim psi2 As New ProcessStartInfo
        psi2.FileName = startInfoFilename
        psi2.Arguments = allTextstring
        psi2.RedirectStandardError = True
        psi2.RedirectStandardOutput = True
        UpdateLog("===============================================================")
        UpdateLog("Calling " & System.IO.Path.GetFileName(startInfoFilename))
        ' UseShellExecute must be False for output redirection to be allowed, and CreateNoWindow
        ' hides the console.
        psi2.UseShellExecute = False
        psi2.CreateNoWindow = True

        _conversionProcess = New Process
        _conversionProcess.StartInfo = psi2
        ' Needed for the Exited event to fire. ProcessExitedQHandler then takes over once the tool
        ' finishes.
        _conversionProcess.EnableRaisingEvents = True
        AddHandler _conversionProcess.OutputDataReceived, AddressOf OutputHandler
        AddHandler _conversionProcess.ErrorDataReceived, AddressOf ErrorHandler
        AddHandler _conversionProcess.Exited, AddressOf ProcessExitedQHandler

        _conversionProcess.Start()
        ' Reading starts only after Start. Lines then arrive asynchronously through OutputHandler
        ' and ErrorHandler on pool threads.
        _conversionProcess.BeginOutputReadLine()
        _conversionProcess.BeginErrorReadLine()
    End Sub

    Sub DoInPawsNew()

        Dim allTextstring As String

        Dim logtext As String = ""
        Dim startInfoFilename As String = My.Settings.InPawsLocation
        ' Input is the listing path held in txtOutput, normally the file that DoUnQuillNew
        ' produced.
        Dim startInfoArguments As String = txtOutput.Text
        Dim startInfoOutput As String = My.Settings.InPawsOutputPath
        Dim InPaws128zsetting As String = My.Settings.InPaws128zsetting

        'settings must be complete
        If startInfoFilename = "" Then
            logtext &= "No location specified for InPaws"

            Dim s As New frmSettings
            s.ShowDialog()

            startInfoFilename = My.Settings.InPawsLocation

        End If

        If startInfoOutput = "" Then
            ' Without a configured path, the output goes beside the input listing.
            startInfoOutput = System.IO.Path.GetDirectoryName(txtOutput.Text) & "\output_paw.tap"
            logtext &= "No output path specified for InPaws. Using default path of: " & startInfoOutput
        End If

        If Not IO.File.Exists(startInfoFilename) Then
            MsgBox("Stopping InPaws process as PawMac cannot locate InPaws.", MsgBoxStyle.Critical, Application.ProductName)
            Exit Sub
        End If

        allTextstring = "c " & """" & startInfoArguments & """ -o " & """" & startInfoOutput & """"

        ' The -z value is only added when the setting is a number from 1 to 100 and the
        ' executable's path contains "128". Otherwise the switch is left out.
        If IsNumeric(My.Settings.InPaws128zsetting) AndAlso My.Settings.InPaws128zsetting > 0 AndAlso My.Settings.InPaws128zsetting < 101 AndAlso startInfoFilename.Contains("128") Then
            allTextstring &= " -z " & My.Settings.InPaws128zsetting
        End If

        Dim psi1 As New ProcessStartInfo
        psi1.FileName = startInfoFilename
        psi1.Arguments = allTextstring
        psi1.RedirectStandardError = True
        psi1.RedirectStandardOutput = True
        UpdateLog("===============================================================")
        UpdateLog("Calling " & System.IO.Path.GetFileName(startInfoFilename))
        psi1.UseShellExecute = False
        psi1.CreateNoWindow = True

        _conversionProcess = New Process
        _conversionProcess.StartInfo = psi1
        _conversionProcess.EnableRaisingEvents = True
        AddHandler _conversionProcess.OutputDataReceived, AddressOf OutputHandler
        AddHandler _conversionProcess.ErrorDataReceived, AddressOf ErrorHandler
        ' Uses ProcessExitedHandler rather than the handler used for the first tool, so each stage
        ' has its own completion step.
        AddHandler _conversionProcess.Exited, AddressOf ProcessExitedHandler

        _conversionProcess.Start()
        _conversionProcess.BeginOutputReadLine()
        _conversionProcess.BeginErrorReadLine()

    End Sub

    Private Sub OutputHandler(ByVal sendingProcess As Object, ByVal e As DataReceivedEventArgs)
        ' Do the operations from the delegate on the GUI thread
        Invoke(delAppendOutput, {e})
    End Sub

    Private Sub ErrorHandler(ByVal sendingProcess As Object, ByVal e As DataReceivedEventArgs)
        ' Do the operations from the delegate on the GUI thread
        Invoke(delAppendError, {e})
    End Sub

    Private Sub AppendOutput(ByVal e As DataReceivedEventArgs)
        ' The final callback carries null Data to mark the end of the stream. Blank lines are also
        ' dropped.
        If Not String.IsNullOrEmpty(e.Data) Then StdOutput.Append(e.Data & Environment.NewLine)
    End Sub

    Private Sub AppendError(ByVal e As DataReceivedEventArgs)
        If Not String.IsNullOrEmpty(e.Data) Then ErrorOutput.Append(e.Data & Environment.NewLine)
    End Sub

End Class
