Imports System.IO
Imports System.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ProcessExitedHandler(sender As Object, e As EventArgs)
        ' Exited can come before the last output lines; this waits until both streams are read.
        CType(sender, Process).WaitForExit()
        ' Clean up the process using the common method
        If _conversionProcess IsNot Nothing Then
            CleanUpProcess()
        End If
        UpdateLog(ErrorOutput.ToString)
        ' Get the entire StringBuilder content as a string
        Dim message As String = StdOutput.ToString()

        ' Check if the message contains the specific phrase
        If message.Contains("Working...") Then
            ' Find the index of the specific phrase in the string
            Dim startIndex As Integer = message.IndexOf("Working...")

            ' Remove everything up to and including the phrase
            message = message.Remove(0, startIndex + "Working...".Length)
        End If

        If message.Contains("Resulting file") Then
            ' Define the regular expression pattern to find the .tap file path in the message
            ' This pattern captures any characters that follow "Resulting file: " and end with ".tap"

            Dim pattern As String = "Resulting file: (?<tappath>.*.tap)"

            ' Match the pattern against the message
            Dim match As Match = Regex.Match(message, pattern)

            ' Check if a match is found and update the resultingfile variable
            If match.Success Then
                ' The path is replaced only on a successful match, so with no match resultingfile
                ' keeps whatever it held before this run.
                resultingfile = match.Groups("tappath").Value
            End If
        End If

        If message.Contains("Please increase the -z option percentage.") Then
            ' Appends the current setting so the user can see which percentage to raise.
            message += "(Current -z option is " & My.Settings.InPaws128zsetting & "%.)"
        End If

        UpdateLog(message)

        ' Any text at all on the error stream counts as failure, even when the standard output
        ' reports a resulting file.
        If ErrorOutput.ToString <> "" Then
            MsgBox("InPaws failed to create .tap file." & vbNewLine & "Please refer to log for details.", vbCritical + vbOKOnly, Application.ProductName)
        Else
            MsgBox("InPaws successfully created the .tap file at " & vbNewLine & resultingfile & vbNewLine & vbNewLine & "Please refer to log for details.", vbInformation + vbOKOnly, Application.ProductName)
        End If
        ' Both buffers are cleared only after the log and message box have used them, so the next
        ' run starts from empty output.
        ErrorOutput.Clear()
        StdOutput.Clear()
    End Sub

    Private Sub ProcessExitedQHandler(sender As Object, e As EventArgs)
        ' Exited can come before the last output lines; this waits until both streams are read.
        CType(sender, Process).WaitForExit()
        ' Clean up the process using the common method
        If _conversionProcess IsNot Nothing Then
            CleanUpQProcess()
        End If
        UpdateLog(ErrorOutput.ToString)
        ' Get the entire StringBuilder content as a string
        Dim message As String = StdOutput.ToString()

        ' Check if the message contains the specific phrase
        If message.Contains("Working...") Then
            ' Find the index of the specific phrase in the string
            Dim startIndex As Integer = message.IndexOf("Working...")

            ' Remove everything up to and including the phrase
            message = message.Remove(0, startIndex + "Working...".Length)
        End If

        UpdateLog(message)

        If ErrorOutput.ToString <> "" Then
            MsgBox("UnQuill failed to create .txt file." & vbNewLine & "Please refer to log for details.", vbCritical + vbOKOnly, Application.ProductName)
        Else
            If MsgBox("UnQuill successfully created the .txt file." & vbNewLine & vbNewLine &
                  "____________________________________________________" & vbNewLine &
                  vbNewLine &
                  "Do you want to convert the UnQuilled file?", vbYesNo + vbInformation, Application.ProductName) = vbYes Then
                ' Only ever set to True here; this handler never clears it.
                boolcallchooser = True
            End If
        End If
        ErrorOutput.Clear()
        StdOutput.Clear()
    End Sub

    ''' <summary>
    ''' Must remove the same Exited handler that was attached. RemoveHandler with a delegate that
    ''' isn't attached does nothing, so pairing this with the UnQuill run would leave
    ''' ProcessExitedQHandler attached.
    ''' </summary>
    Private Sub CleanUpProcess()
        If _conversionProcess IsNot Nothing Then
            RemoveHandler _conversionProcess.Exited, AddressOf ProcessExitedHandler
            RemoveHandler _conversionProcess.OutputDataReceived, AddressOf OutputHandler
            If Not _conversionProcess.HasExited Then
                ' Terminate the process if it is still running
                _conversionProcess.Kill()
            End If
            _conversionProcess.Dispose()
            _conversionProcess = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Twin of CleanUpProcess for UnQuill runs, differing only in the Exited handler it detaches.
    ''' </summary>
    Private Sub CleanUpQProcess()
        If _conversionProcess IsNot Nothing Then
            RemoveHandler _conversionProcess.Exited, AddressOf ProcessExitedQHandler
            RemoveHandler _conversionProcess.OutputDataReceived, AddressOf OutputHandler
            If Not _conversionProcess.HasExited Then
                ' Terminate the process if it is still running
                _conversionProcess.Kill()
            End If
            _conversionProcess.Dispose()
            _conversionProcess = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Example: "0x0A" parses as &amp;H0A = 10, which gives "1010", padded to "00001010". PadLeft
    ''' never truncates, so values above 255 return more than 8 digits. An empty string throws in
    ''' CInt.
    ''' </summary>
    Function HexToBin(ByVal strHex As String) As String
        Dim strBinary As String = ""
        strHex = strHex.Replace("0x", "")
        Dim intDecimal As Integer = CInt("&H" & strHex)
        If intDecimal = 0 Then strBinary = "00000000"
        Do While intDecimal > 0
            strBinary = (intDecimal Mod 2).ToString & strBinary
            intDecimal = intDecimal \ 2
        Loop
        Return strBinary.PadLeft(8, "0")
    End Function
    ''' <summary>
    ''' Example: "00001010" becomes "01010000".
    ''' </summary>
    Function ReverseBin(ByVal strBinary As String) As String
        Dim strReverse As String = ""
        For i As Integer = Len(strBinary) - 1 To 0 Step -1
            strReverse &= strBinary.Substring(i, 1)
        Next
        Return strReverse
    End Function
    Function ToDecimal(input As String) As String
        ' Throws on any character other than 0 or 1. The Integer result is returned as a String,
        ' so "01010000" gives "80".
        Return Convert.ToInt32(input, 2)
    End Function

    ''' <summary>
    ''' The first matching line decides the result. A file containing both markers returns whichever
    ''' appears first.
    ''' </summary>
    Function PrePopulateGrid(ByVal filename As String) As Integer
        'So this function takes the filename provided and reads it to identify what to do with it.
        'possible return values are as follows:
        '0 = Log comes from UnQuill
        '1 = Log comes from UNPAWS
        '2 = There was an error or starting word not found.
        Dim PrePopulateGridReturn As Integer = 2
        Try
            Using sr As StreamReader = New StreamReader(filename)
                Dim sText As String
                While Not sr.EndOfStream
                    sText = sr.ReadLine.TrimEnd
                    If sText.Contains("Generated by UnQuill") Then
                        PrePopulateGridReturn = 0
                        Exit While
                    ElseIf sText.Contains("Extracted by UNPAWS") Then
                        PrePopulateGridReturn = 1
                        Exit While
                    End If
                End While
            End Using
        Catch ex As Exception
            ' A missing or unreadable file is reported the same way as a file with no marker.
            PrePopulateGridReturn = 2
        End Try
        Return PrePopulateGridReturn
    End Function
    Public Sub WriteOutput()
        Dim row, row2 As DataRow
        Dim retlnth As Integer = 0
        Dim vbctext As String
        Dim vbcroomnumber, vbcconnnumber, vbcconnmod As String
        Dim vbcclocx, vbcclocy As String
        Dim vbcrmlocation, vbcrmdesc, vbcrmdescfull As String
        Dim vbcfrom, vbcto, vbcdir1, vbcdir2, vbconeway As String

        Dim outputfile As String
        Dim defaultpath As String

        ' With no output given, writes output.trizbort beside the input file.
        If txtOutput.Text = "" Then
            defaultpath = IO.Path.GetDirectoryName(txtPath.Text)
            outputfile = defaultpath & "\output.trizbort"
        Else
            outputfile = txtOutput.Text
            ' A value not ending in .trizbort, compared case-insensitively, is treated as a
            ' folder. For example, "C:\maps" becomes "C:\maps\output.trizbort".
            If Not outputfile.ToLower.EndsWith(".trizbort") Then
                outputfile = (outputfile & "\output.trizbort")
            End If
        End If
        'Now we have the output file sorted, we need to still make sure we get something written to the file.
        Dim VBTRIZOUT As StreamWriter
        Try
            ' False means an existing file is overwritten, not appended to.
            VBTRIZOUT = My.Computer.FileSystem.OpenTextFileWriter(outputfile, False)
            VBTRIZOUT.WriteLine(My.Settings.trizbortstart)
            For Each row In tblRooms.Rows
                vbctext = My.Settings.roomxml
                vbcroomnumber = row("QuillLocNo")
                ' Room ids are offset by 1000, and joins use the same offset for their from and to
                ' rooms, so the two must stay in step. For example, room 14 becomes 1014.
                vbcconnnumber = row("QuillLocNo") + 1000
                vbcclocx = row("StartX")
                vbcclocy = row("StartY")
                vbcrmlocation = row("QuillLocNo")
                ' Appending "" turns a DBNull description into an empty string.
                vbcrmdesc = row("RoomDesc") & ""
                vbcrmdescfull = row("RoomDescFull") & ""
                vbctext = vbctext.Replace("aaa", vbcconnnumber)
                vbctext = vbctext.Replace("bbb", locationprefix & vbcrmlocation)
                vbctext = vbctext.Replace("xxx", vbcclocx)
                vbctext = vbctext.Replace("yyy", vbcclocy)
                vbctext = vbctext.Replace("zzz", roomsize)
                ' The descriptions are inserted after the other tokens, so the earlier
                ' replacements never touch description text.
                vbctext = vbctext.Replace("qqq", vbcrmdesc)
                vbctext = vbctext.Replace("www", vbcrmdescfull)
                'Now we want to check if there is no connection to or from the current room
                'We have no interest in mapping the unconnecting rooms unless they have a room description.
                If tblJoins.Select("dockindex0id = '" & vbcroomnumber & "'" & " or " & "dockindex1id = '" & vbcroomnumber & "'").Length = 0 And
                    vbcrmdescfull = "" And chkDead.Checked = True Then
                    ' Counts the skipped rooms for the summary message.
                    retlnth = retlnth + 1
                Else
                    VBTRIZOUT.WriteLine(vbctext)
                End If
            Next
            For Each row2 In tblJoins.Rows
                'Note that there is a bug in Trizbort when exporting oneway exits by importing that export. 
                ' It reverses the command (but NOT the exit) and then flags the export as oneway (subsequently increasing their file size by a factor or 10 (ha ha)
                'The objective here, then, is to allow oneway exits in the UNPAWS export file to create oneway exits in the trizbort export file.
                'Firstly, we need to get them into the UNPAWS file.  Since they will already be there unless we add them (or one is missing) we need a delimiter to 
                'Indicate in some way "this is one way".  For now, I have established that a ! prepended to the direction specified indicates a oneway passage from the first room number shown
                'Also, the less restrictive UNPAWS export does not usually export passages between rooms that reference a specified Object, eg:
                '        EXITS (LADDER) up to room 14
                'Therefore, I have decided that UNPAWS will export the "down" unless it finds a "nodown" in the room definition.
                'While this and the ! up to the database creator, I would encourage to NEVER add a parameter that doesn't make sense (for UNPAWS and Trizbort) eg
                '        EXIT S TO 7, NODOWN
                'while valid in Trizbort is Selfexplanatory.
                vbctext = My.Settings.joinxml
                vbcconnmod = row2("MapObjID")
                vbcfrom = row2("dockindex0id") + 1000
                vbcdir1 = row2("dockindex0port")
                vbcto = row2("dockindex1id") + 1000
                vbcdir2 = row2("dockindex1port") & ""
                vbconeway = row2("OneWay") & ""
                ' Non-compass directions are drawn as N to S, and their real labels are carried as
                ' startText and endText.
                Select Case vbcdir1
                    Case "N", "S", "E", "W", "NW", "NE", "SW", "SE"
                        'no need to change anything - carry on!
                    Case Else
                        'Yes, I know this should be in English, but here we have america hating hawaii and that's just not fair!
                        vbcdir1 = "N"
                        ' When the outbound direction is a compass point, the inbound one is used
                        ' exactly as the data gives it.
                        vbcdir2 = "S"
                        ' This only takes effect if joinxml contains the exact text
                        ' description="". The insert keeps that text at its start, so the one-way
                        ' replace below can still match.
                        vbctext = Replace(vbctext, "description=""""", "description="""" startText=""" & row2("dockindex0port") & """ endText=""" & row2("dockindex1port") & """")
                End Select
                If vbconeway = "Y" Then
                    ' Only an exact "Y" marks a join as one-way.
                    vbctext = Replace(vbctext, "description=""""", "description="""" flow=""oneWay"" ")
                End If
                'Now the outbound direction is set, exchange the codes...
                vbctext = vbctext.Replace("aaa", vbcconnmod)
                vbctext = vbctext.Replace("bbb", vbcfrom)
                vbctext = vbctext.Replace("ccc", vbcdir1)
                vbctext = vbctext.Replace("ddd", vbcto)
                vbctext = vbctext.Replace("eee", vbcdir2)
                VBTRIZOUT.WriteLine(vbctext)
            Next
            VBTRIZOUT.WriteLine(My.Settings.trizbortend)
            VBTRIZOUT.Close()
        Catch ex As Exception
            If VBTRIZOUT IsNot Nothing Then VBTRIZOUT.Close()
            MsgBox("Unable to save output due to an error: " & ex.Message, vbExclamation + vbOKOnly, My.Application.Info.Title)
            Exit Sub
        End Try
        ' Fills the box only when it was empty, so the user sees which default path was used.
        If txtOutput.Text = "" Then txtOutput.Text = outputfile
        MsgBox("Saved output to: " & vbCrLf & vbCrLf & outputfile & vbCrLf & vbCrLf & "Dead rooms not mapped: " & retlnth, vbInformation + vbOKOnly, My.Application.Info.Title)
    End Sub
    Public Sub WriteQTPLog()
        Dim logfilename As String
        ' Every ".paw" or ".txt" in the name, in any case, is replaced, not just the extension;
        ' the rest keeps its case. For example, "C:\Games\Hobbit.TXT" becomes "C:\Games\Hobbit.log".
        logfilename = Replace(txtOutput.Text, ".paw", ".log", 1, -1, CompareMethod.Text)
        logfilename = Replace(logfilename, ".txt", ".log", 1, -1, CompareMethod.Text)
        Try
            Dim QTPLOG As StreamWriter
            ' Encoding.Default is the system ANSI code page, not UTF-8.
            QTPLOG = My.Computer.FileSystem.OpenTextFileWriter(logfilename, False, System.Text.Encoding.Default)
            QTPLOG.WriteLine(txtLog.Text)
            QTPLOG.Close()
        Catch ex As Exception
            MsgBox("Unable to save log output due to an error: " & ex.Message, vbExclamation + vbOKOnly, My.Application.Info.Title)
            Exit Sub
        End Try
    End Sub
End Class
