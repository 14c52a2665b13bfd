' Writes the converted game data held in Form1's QTP tables to one text file, section by section:
' header, locations with their connections, messages, RESPONSE, PROCESS 1 and 2, vocabulary,
' objects, character sets, system messages and footer. Texts can be blanked or shortened according
' to the form's options. Words the target compiler rejects are rewritten, such as nouns that are
' also verbs or words that start with digits. Each change is reported through UpdateLog. The
' response step rewrites tblQTPEvent in place, and later steps look words up in that rewritten
' table, so the sections must be produced in this order. When the file is closed, the method fills
' txtOutput if it was empty, then shows and logs a summary.
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Printing.PrinterSettings
Imports Microsoft.Win32
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects the QTP tables, udglist and both charset lists to be filled already. It changes
    ''' shared state: when chkTopPercent is checked, tblQTPLocations and tblQTPMessages are replaced
    ''' by sorted copies, and verbs in tblQTPEvent may be rewritten to "_".
    ''' </summary>
    Public Sub OldWriteQTPOutput()

        ' PawIsBroken and countSentences record noun/verb clashes fixed in the response table;
        ' together they turn the closing message into a warning. countMessages and countLocations
        ' count texts that were blanked or shortened.
        Dim PawIsBroken As Boolean = False
        Dim countMessages As Integer = 0
        Dim countLocations As Integer = 0
        Dim countSentences As Integer = 0


        Dim masterrow As DataRow

        'local variables for processing after the tables are copied out
        Dim quillednumber, quilledverb, quillednoun, quilledmessage, quilledlogic, quilledcondition As String
        Dim quilleddesc, quilledword As String


        Dim qtpfile As StreamWriter
        Dim outputfilename As String
        ' With no output path, the file goes beside the input as output.paw. A given path without
        ' a .paw ending keeps only its folder, so "C:\games\out.txt" becomes
        ' "C:\games\output.paw".
        If txtOutput.Text = "" Then
            outputfilename = Path.GetDirectoryName(txtPath.Text) & "\output.paw"
        Else
            outputfilename = txtOutput.Text
            If Not outputfilename.ToLower.EndsWith(".paw") Then
                outputfilename = Path.GetDirectoryName(outputfilename) & "\output.paw"
            End If
        End If

        'Start file
        Dim chosenCharset As Integer = 0
        ' The header template's YYY and ZZZ markers are replaced by the product name with its
        ' version and by the URL setting, each followed by two tabs.
        Dim qtpstart As String = My.Settings.QTPStart
        qtpstart = Replace(qtpstart, "YYY", "Created by " & My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString & vbTab & vbTab)
        qtpstart = Replace(qtpstart, "ZZZ", My.Settings.URL & vbTab & vbTab)

        ' The append flag is False, so an existing file of the same name is overwritten. Text is
        ' encoded in the system's default ANSI code page.
        qtpfile = My.Computer.FileSystem.OpenTextFileWriter(outputfilename, False, System.Text.Encoding.Default)

        ' Charset 2 wins over charset 1 when both are present and enabled. The header changes only
        ' if the template holds the exact text "CHARSET: 0;". chosenCharset is reported in the
        ' final summary.
        If charset2list.Count > 0 And boolconvertchar2 Then
            qtpfile.WriteLine(Replace(qtpstart, "CHARSET: 0;", "CHARSET: 2;"))
            chosenCharset = 2
        ElseIf charset1list.Count > 0 And boolconvertchar1 Then
            qtpfile.WriteLine(Replace(qtpstart, "CHARSET: 0;", "CHARSET: 1;"))
            chosenCharset = 1
        Else
            qtpfile.WriteLine(qtpstart)
        End If

        ' rownum is a row's position in the length-sorted order. The top-percent rule uses it to
        ' decide which texts to blank.
        Dim rownum As Integer = 0

        If chkTopPercent.Checked Then
            ' ToTable replaces the shared field with a sorted copy, longest description first, so
            ' the blanking below removes the longest texts.
            tblQTPLocations.DefaultView.Sort = "QuillRoomDescFullLength DESC"
            tblQTPLocations = tblQTPLocations.DefaultView.ToTable
        End If

        For Each masterrow In tblQTPLocations.Rows
            quillednumber = masterrow.Item("QuillLocNo")
            quilledmessage = masterrow.Item("RoomDescFull") & ""

            qtpfile.WriteLine("")
            qtpfile.WriteLine("LOCATION " & quillednumber)
            qtpfile.WriteLine("{")
            ' In top-percent mode txtMaxLen is read as a percentage, capped at 100. With 50
            ' locations and a value of 10, rows 0 to 4 give 0, 2, 4, 6 and 8, all below 10, so the
            ' five longest descriptions are written as empty strings.
            If chkTopPercent.Checked And IsNumeric(txtMaxLen.Text) And booltruncateLocations Then
                Dim intmaxlen As Integer = CInt(txtMaxLen.Text)
                If intmaxlen > 100 Then
                    intmaxlen = 100
                End If

                If (rownum / tblQTPLocations.Rows.Count) * 100 < intmaxlen Then
                    qtpfile.WriteLine(vbTab & """" & """" & ";")
                    UpdateLog("Location:  " & quillednumber & " - " & quilledmessage & " was updated to: {EMPTY}")
                    countLocations = countLocations + 1
                Else
                    qtpfile.WriteLine(vbTab & """" & quilledmessage & """" & ";")
                End If
            ElseIf Not chkTopPercent.Checked And IsNumeric(txtMaxLen.Text) And booltruncateLocations Then

                ' Trunco's output is written, and it is then compared with the original text, so
                ' only texts it actually changed are logged and counted.
                qtpfile.WriteLine(vbTab & """" & Trunco(quilledmessage, False) & """" & ";")
                If Not Trunco(quilledmessage, False) = quilledmessage And booltruncateLocations Then
                    UpdateLog("Location:  " & quillednumber & " - " & quilledmessage & " was updated to: " & Trunco(quilledmessage, False))
                    countLocations = countLocations + 1
                End If
            Else
                qtpfile.WriteLine(vbTab & """" & quilledmessage & """" & ";")
            End If


            Dim qtpjoins As DataRow()
            ' Connections are looked up by the location number as text. Each matching row writes
            ' its second and third columns as "x TO y", and the CONNECTIONS block is left out when
            ' there are none.
            qtpjoins = tblQTPJoins.Select("QuillLocNo = '" & quillednumber & "'")
            If qtpjoins.Length > 0 Then
                qtpfile.WriteLine(vbTab & "CONNECTIONS {")
                For Each r In qtpjoins
                    qtpfile.WriteLine(vbTab & r.Item(1) & " TO " & r.Item(2))
                Next
                qtpfile.WriteLine(vbTab & "}" & ";")
            End If
            qtpfile.WriteLine("}")
            rownum = rownum + 1
        Next

        qtpfile.WriteLine("")
        rownum = 0

        If chkTopPercent.Checked Then
            tblQTPMessages.DefaultView.Sort = "QuillMessageLength DESC"
            tblQTPMessages = tblQTPMessages.DefaultView.ToTable
        End If

        qtpfile.WriteLine("MESSAGES")
        qtpfile.WriteLine("{")
        For Each masterrow In tblQTPMessages.Rows

            ' Message rows are read by position: column 0 is the number and column 1 is the text.
            quillednumber = masterrow.Item(0) 'number
            quilledmessage = masterrow.Item(1) 'message

            If chkTopPercent.Checked And IsNumeric(txtMaxLen.Text) And booltruncateMessages Then
                Dim intmaxlen As Integer = CInt(txtMaxLen.Text)
                If intmaxlen > 100 Then
                    intmaxlen = 100
                End If

                ' Here rownum grows only when a message is blanked. Once the ratio reaches the
                ' limit it stops growing, so the same leading share of the longest messages is
                ' blanked as in the location loop.
                If (rownum / tblQTPMessages.Rows.Count) * 100 < intmaxlen Then
                    ' A blanked message is written as a single space between the quotes, not as an
                    ' empty string as with locations.
                    qtpfile.WriteLine(vbTab & quillednumber & ": """ & " " & """" & ";")
                    UpdateLog("Messages:  " & quillednumber & " - " & quilledmessage & " was updated to: {EMPTY}")
                    countMessages = countMessages + 1
                    rownum = rownum + 1
                Else
                    qtpfile.WriteLine(vbTab & quillednumber & ": """ & quilledmessage & """" & ";")
                End If
            ElseIf Not chkTopPercent.Checked And IsNumeric(txtMaxLen.Text) And booltruncateMessages Then

                qtpfile.WriteLine(vbTab & quillednumber & ": """ & Trunco(quilledmessage, False) & """" & ";")

                If Not Trunco(quilledmessage, False) = quilledmessage And booltruncateMessages Then
                    UpdateLog("Messages:  " & quillednumber & " - " & quilledmessage & " was updated to: " & Trunco(quilledmessage, False))
                    countMessages = countMessages + 1
                End If
            Else
                qtpfile.WriteLine(vbTab & quillednumber & ": """ & quilledmessage & """" & ";")
            End If

        Next
        qtpfile.WriteLine("}")
        qtpfile.WriteLine("")
        UpdateLog("----------------------------------------------")
        'Response first (do process 1/2 text later) 

        qtpfile.WriteLine("RESPONSE")
        qtpfile.WriteLine("{")
        quilledverb = ""
        quillednoun = ""
        quilledlogic = ""
        quilledcondition = ""

        ' Each event row becomes one RESPONSE line "verb noun: condition logic;" after its words
        ' have been checked.
        For Each masterrow In tblQTPEvent.Rows
            quilledverb = masterrow.Item(0)
            quillednoun = masterrow.Item(1)
            quilledlogic = masterrow.Item(2)
            quilledcondition = masterrow.Item(3)


            'If a noun is also used as a verb, replace it with _ or the InPaws compiler will crash
            For Each row As DataRow In tblQTPEvent.Rows

                ' A clash is a noun that is also some row's verb. With 2 rows using the word as a
                ' verb and 3 using it as a noun, every verb use becomes "_". With 3 verb uses and
                ' 2 noun uses, or a tie, only this row's noun becomes "_". Either branch stops
                ' later inner iterations from matching again.
                If row.Item(0) = quillednoun And Not quillednoun = "_" And Not quillednoun = "*" Then
                    Dim nounasverbcount As Integer = tblQTPEvent.Select("QuillEventVerb = '" & quillednoun & "'").Length
                    Dim verbasnouncount As Integer = tblQTPEvent.Select("QuillEventNoun = '" & quillednoun & "'").Length
                    If verbasnouncount > nounasverbcount Then
                        For Each r In tblQTPEvent.Select("QuillEventVerb = '" & quillednoun & "'")
                            r.Item("QuillEventVerb") = "_"
                        Next
                        ' Committing the edits lets the later Select calls, including those in the
                        ' process and vocabulary steps, see the "_" verbs.
                        tblQTPEvent.AcceptChanges()
                        UpdateLog("Response table: " & quilledverb & " " & quillednoun & ": " & Trim(quilledcondition) & " " & Trim(quilledlogic) & " was replaced by _ " & quillednoun)
                    Else
                        UpdateLog("Response table: " & quilledverb & " " & quillednoun & ": " & Trim(quilledcondition) & " " & Trim(quilledlogic) & " was replaced by " & quilledverb & " _")
                        quillednoun = "_"
                    End If

                    PawIsBroken = True
                    countSentences = countSentences + 1
                End If
            Next

            'If a word starts with a number, replace it with an "A" to avoid an InPaws error

            If Regex.Match(quillednoun, number_alphabet_regex).Success Then
                Dim replacement As String = "A" & quillednoun
                UpdateLog("Response table: InPaws rejects alphabetical words that start with numbers, so " & quilledverb & " " & replacement & " replaces " & quilledverb & " " & quillednoun & ".")
                quillednoun = replacement
            End If

            If Regex.Match(quilledverb, number_alphabet_regex).Success Then
                Dim replacement As String = "A" & quilledverb
                UpdateLog("Response table: InPaws rejects alphabetical words that start with numbers, so " & replacement & " " & quillednoun & " replaces " & quilledverb & " " & quillednoun & ".")
                quilledverb = replacement
            End If

            qtpfile.WriteLine(vbTab & quilledverb & " " & quillednoun & ": " & Trim(quilledcondition) & " " & Trim(quilledlogic) & ";")
        Next

        qtpfile.WriteLine("}")
        qtpfile.WriteLine("")

        UpdateLog("----------------------------------------------")

        'Assemble process 1 and add to qtpfile
        qtpfile.WriteLine("PROCESS 1")
        qtpfile.WriteLine("{")
        ' Status rows tagged 1 go to PROCESS 1. Columns 0 to 2 hold verb, noun and logic, and
        ' column 4 holds the condition.
        For Each r In tblQTPStatus.Select("PAWStatus1or2 = 1")
            quilledverb = r.Item(0)
            quillednoun = r.Item(1)
            quilledlogic = r.Item(2)
            ' The condition column may be DBNull; it is written as an empty string instead.
            If IsDBNull(r.Item(4)) Then
                quilledcondition = ""
            Else
                quilledcondition = r.Item(4)
            End If

            'check if verb is an illegal verb and if the _ placeholder is not defined in the table
            If tblQTPEvent.Select("QuillEventVerb = '" & quilledverb & "'").Length = 0 And Not quilledverb = "_" And Not quilledverb = "*" Then

                If boolverbose Then
                    UpdateLog("Process 1 table: replaced illegal verb " & quilledverb & " with placeholder.")
                End If
                quilledverb = "_"
            End If
            'check for illegal nouns
            If tblQTPEvent.Select("QuillEventVerb = '" & quillednoun & "'").Length > 0 And Not quillednoun = "_" And Not quillednoun = "*" Then
                If boolverbose Then
                    UpdateLog("Process 1 table: replaced illegal noun " & quillednoun & " with placeholder.")
                End If
                quillednoun = "_"

            End If

            'If a word starts with a number, replace it with an "A" to avoid an InPaws error

            If Regex.Match(quillednoun, number_alphabet_regex).Success Then
                Dim replacement As String = "A" & quillednoun
                UpdateLog("Process 1Response table: InPaws rejects alphabetical words that start with numbers, so " & quilledverb & " " & replacement & " replaces " & quilledverb & " " & quillednoun & ".")
                quillednoun = replacement
            End If

            If Regex.Match(quilledverb, number_alphabet_regex).Success Then
                Dim replacement As String = "A" & quilledverb
                UpdateLog("Process 1Response table: InPaws rejects alphabetical words that start with numbers, so " & replacement & " " & quillednoun & " replaces " & quilledverb & " " & quillednoun & ".")
                quilledverb = replacement
            End If


            qtpfile.WriteLine(vbTab & quilledverb & " " & quillednoun & ": " & Trim(quilledcondition) & " " & Trim(quilledlogic) & ";")
        Next
        qtpfile.WriteLine("}")
        qtpfile.WriteLine("")
        UpdateLog("----------------------------------------------")

        'Assemble process 2 and add to qtpfile
        qtpfile.WriteLine("PROCESS 2")
        qtpfile.WriteLine("{")
        ' PROCESS 2 applies the same rules to rows tagged 2, and in addition logs every row it
        ' moves.
        For Each r In tblQTPStatus.Select("PAWStatus1or2 = 2")
            quilledverb = r.Item(0)
            quillednoun = r.Item(1)
            quilledlogic = r.Item(2)
            If IsDBNull(r.Item(4)) Then
                quilledcondition = ""
            Else
                quilledcondition = r.Item(4)
            End If

            'check if verb is an illegal verb and if the _ placeholder is not defined in the table
            If tblQTPEvent.Select("QuillEventVerb = '" & quilledverb & "'").Length = 0 And Not quilledverb = "_" And Not quilledverb = "*" Then

                If boolverbose Then
                    UpdateLog("Process 2 table: replaced illegal verb " & quilledverb & " with placeholder.")
                End If
                quilledverb = "_"
            End If
            'check for illegal nouns
            If tblQTPEvent.Select("QuillEventVerb = '" & quillednoun & "'").Length > 0 And Not quillednoun = "_" And Not quillednoun = "*" Then

                If boolverbose Then
                    UpdateLog("Process 2 table: replaced illegal noun " & quillednoun & " with placeholder.")
                End If
                quillednoun = "_"

            End If
            'If a word starts with a number, replace it with an "A" to avoid an InPaws error

            If Regex.Match(quillednoun, number_alphabet_regex).Success Then
                Dim replacement As String = "A" & quillednoun
                UpdateLog("Process 2Response table: InPaws rejects alphabetical words that start with numbers, so " & quilledverb & " " & replacement & " replaces " & quilledverb & " " & quillednoun & ".")
                quillednoun = replacement
            End If

            If Regex.Match(quilledverb, number_alphabet_regex).Success Then
                Dim replacement As String = "A" & quilledverb
                UpdateLog("Process 2Response table: InPaws rejects alphabetical words that start with numbers, so " & replacement & " " & quillednoun & " replaces " & quilledverb & " " & quillednoun & ".")
                quilledverb = replacement
            End If


            qtpfile.WriteLine(vbTab & quilledverb & " " & quillednoun & ": " & Trim(quilledcondition) & " " & Trim(quilledlogic) & ";")
            UpdateLog("Process 2 table: Moved " & quilledverb & " " & quillednoun & ": " & Trim(quilledcondition) & " " & Trim(quilledlogic) & " to Process 2")
        Next
        qtpfile.WriteLine("}")
        qtpfile.WriteLine("")

        qtpfile.WriteLine("")
        qtpfile.WriteLine("VOCABULARY")
        qtpfile.WriteLine("{")
        Dim linestart As String = ""
        Dim comma As String = ","
        ' 9999 is a starting value that makes the first vocabulary row open a new group.
        Dim lastnum As Integer = 9999
        Dim outline As String = ""

        Dim vocabIsNoun As String = "NOUN "

        ' Consecutive rows with the same number are joined into one line, so rows (12, "GET") and
        ' (12, "TAKE") give one line: 12: "GET","TAKE". This relies on rows of the same number
        ' being adjacent.
        For Each masterrow In tblQTPVocab.Rows
            quillednumber = masterrow.Item(0)
            quilledmessage = masterrow.Item(1)

            If quillednumber = lastnum Then
                outline = outline & comma & """" & quilledmessage & """"

                ' A synonym that is an event verb turns the whole line into a VERB entry, even
                ' after earlier words were added as a noun.
                If tblQTPEvent.Select("QuillEventVerb = '" & quilledmessage & "'").Length > 0 Then
                    vocabIsNoun = "VERB "
                    outline = outline.Replace(vbTab & "NOUN ", vbTab & vocabIsNoun)
                End If

            Else
                If outline <> "" Then
                    outline = outline & ";"
                    qtpfile.WriteLine(outline)
                    outline = ""
                    ' The type is reset only when a finished line is written, so each group starts
                    ' as a NOUN unless its first word is a verb.
                    vocabIsNoun = "NOUN "
                End If

                If tblQTPEvent.Select("QuillEventVerb = '" & quilledmessage & "'").Length > 0 Then
                    vocabIsNoun = "VERB "
                End If

                outline = vbTab & vocabIsNoun & quillednumber & ":" & " " & """" & quilledmessage & """"
                lastnum = quillednumber
            End If
        Next

        ' The loop writes a group only when the next one begins, so the last group is flushed
        ' here, unless "_" is its only word.
        If quilledmessage <> "_" Or outline.Contains(",") Then
            qtpfile.WriteLine(outline & ";")
        End If

        qtpfile.WriteLine("}")
        qtpfile.WriteLine("")

        quillednumber = ""
        quilledverb = ""
        quilleddesc = ""
        quilledword = ""

        ' Object rows hold number, starting location, description and word in columns 0 to 3.
        For Each masterrow In tblQTPObjects.Rows
            quillednumber = masterrow.Item(0)
            quilledverb = masterrow.Item(1)
            quilleddesc = masterrow.Item(2)
            quilledword = masterrow.Item(3)

            'if quilledword in the EVENT table, set the object to "_" as a noun
            If tblQTPEvent.Select("QuillEventVerb = '" & quilledword & "' AND QuillEventVerb <> '_' ").Length > 0 Then
                UpdateLog("Removed " & quilledword & " as an object word because it is also defined as a verb.")
                quilledword = "_"
            End If

            ' The pattern needs only one leading digit to match, so "3RD" is dropped too.
            If Regex.Match(quilledword, "^\d{1,4}").Success Then
                UpdateLog("Removed " & quilledword & " as an object word because it starts with a number, which causes an InPaws error.")
                quilledword = "_"
            End If

            ' The codes 9999, 9998 and 9997 become NOTCREATED, CARRIED and WORN. Any other value
            ' is written unchanged as a location.
            If quilledverb = "9999" Then
                quilledverb = "NOTCREATED"
            End If

            If quilledverb = "9998" Then
                quilledverb = "CARRIED"
            End If

            If quilledverb = "9997" Then
                quilledverb = "WORN"
            End If

            qtpfile.WriteLine("OBJECT " & quillednumber)
            qtpfile.WriteLine("{")
            qtpfile.WriteLine(vbTab & """" & quilleddesc & """" & ";")
            qtpfile.WriteLine(vbTab & "INITIALLYAT " & quilledverb & ";")
            ' Each object gets its word with "_" as the second word, and weight 1.
            qtpfile.WriteLine(vbTab & "WORDS " & quilledword & " _" & ";")
            qtpfile.WriteLine(vbTab & "WEIGHT 1" & ";")
            qtpfile.WriteLine("}")
            qtpfile.WriteLine("")

        Next
        qtpfile.WriteLine("")

        qtpfile.WriteLine("CHARACTERS")
        qtpfile.WriteLine("{")
        ' The items are written eight per line, each followed by ", ". An item at a multiple of 8
        ' that is also the last joins the previous line, so 9 items give a single line of 9. An
        ' empty list writes nothing.
        For i = 0 To udglist.Count - 1

            If i Mod 8 = 0 And i > 0 And i < udglist.Count - 1 Then
                qtpfile.WriteLine(vbTab & linestart)
                linestart = udglist(i) & ", "
            ElseIf i = udglist.Count - 1 Then
                qtpfile.WriteLine(vbTab & linestart & udglist(i) & ", ")
                linestart = ""
            Else
                linestart = linestart & udglist(i) & ", "
            End If
        Next

        ' This indicator line matches the charset chosen for the header, using the same
        ' precedence.
        If charset2list.Count > 0 And boolconvertchar2 Then
            qtpfile.WriteLine(vbTab & "2,")
        ElseIf charset1list.Count > 0 And boolconvertchar1 Then
            qtpfile.WriteLine(vbTab & "1,")
        Else

            qtpfile.WriteLine(vbTab & "0,")


        End If

        ' By default charset 1 is written before charset 2. boolReverseFonts moves it after
        ' charset 2.
        If charset1list.Count > 0 And boolconvertchar1 And Not boolReverseFonts Then
            linestart = ""
            For i = 0 To charset1list.Count - 1

                If i Mod 8 = 0 And i > 0 And i < charset1list.Count - 1 Then
                    qtpfile.WriteLine(vbTab & linestart)
                    linestart = charset1list(i) & ", "
                ElseIf i = charset1list.Count - 1 Then
                    qtpfile.WriteLine(vbTab & linestart & charset1list(i) & ", ")
                    linestart = ""
                Else
                    linestart = linestart & charset1list(i) & ", "
                End If
            Next
        End If

        If charset2list.Count > 0 And boolconvertchar2 Then
            linestart = ""
            For i = 0 To charset2list.Count - 1
                If i Mod 8 = 0 And i > 0 And i < charset2list.Count - 1 Then
                    qtpfile.WriteLine(vbTab & linestart)
                    linestart = charset2list(i) & ", "
                ElseIf i = charset2list.Count - 1 Then
                    ' Only charset 2 ends without a trailing comma, and it closes the list
                    ' unless charset 1 follows it.
                    qtpfile.WriteLine(vbTab & linestart & charset2list(i) & If(charset1list.Count > 0 And boolconvertchar1 And boolReverseFonts, ", ", ""))
                    linestart = ""
                Else
                    linestart = linestart & charset2list(i) & ", "
                End If

            Next
        End If

        ' In reversed order charset 1 comes last, and its final line still ends with ", ".
        If charset1list.Count > 0 And boolconvertchar1 And boolReverseFonts Then
            linestart = ""
            For i = 0 To charset1list.Count - 1
                If i Mod 8 = 0 And i > 0 And i < charset1list.Count - 1 Then
                    qtpfile.WriteLine(vbTab & linestart)
                    linestart = charset1list(i) & ", "
                ElseIf i = charset1list.Count - 1 Then
                    qtpfile.WriteLine(vbTab & linestart & charset1list(i) & ", ")
                    linestart = ""
                Else
                    linestart = linestart & charset1list(i) & ", "

                End If
            Next

        End If
        qtpfile.WriteLine("}")
        qtpfile.WriteLine("")
        qtpfile.WriteLine("")
        qtpfile.WriteLine("SYSMESSAGES")
        qtpfile.WriteLine("{")
        ' System messages are written as number: "text"; without truncation or word checks.
        For Each masterrow In tblQTPSysMessages.Rows
            quillednumber = masterrow.Item(0)
            quilledmessage = masterrow.Item(1)
            qtpfile.WriteLine(vbTab & quillednumber & ": """ & quilledmessage & """" & ";")
        Next
        qtpfile.WriteLine("}")
        ' The footer template ends the file, and Close flushes the writer.
        qtpfile.WriteLine(My.Settings.QTPEnd)
        qtpfile.Close()

        PopGrid(tblQTPStatus, "none")
        If txtOutput.Text = "" Then
            txtOutput.Text = outputfilename
        End If

        Dim outtitle As String = ""
        Dim outtype As MsgBoxStyle = vbInformation
        ' The warning icon is used only when noun/verb clashes were rewritten.
        If PawIsBroken Then
            outtype = vbExclamation
            outtitle = My.Application.Info.Title & " had to change " & countSentences & _
                " entries in the EVENT table which contained entries used as nouns that are also used as verbs." & _
                vbCrLf & vbCrLf & _
                "Please review the output log and correct any issues in the RESPONSE table in PAWS." & _
                vbCrLf & vbCrLf
        End If

        If countLocations > 0 Then
            outtitle = outtitle & "Locations truncated: " & countLocations & vbCrLf & vbCrLf
        End If
        If countMessages > 0 Then
            outtitle = outtitle & "Messages truncated: " & countMessages & vbCrLf & vbCrLf
        End If

        If justifycount > 0 Then
            outtitle = outtitle & "Sentences smart justified: " & justifycount & vbCrLf & vbCrLf
        End If

        outtitle = outtitle & "Saved output to: " & vbCrLf & vbCrLf & outputfilename
        MsgBox(outtitle, outtype, My.Application.Info.Title)


        ' These counts are taken after any sorting. ToTable keeps every row, so they match the
        ' original number of rows.
        Dim locountStart As Integer = tblQTPLocations.Rows.Count
        Dim messagecountStart As Integer = tblQTPMessages.Rows.Count

        UpdateLog("=================================")
        UpdateLog(outtitle)
        UpdateLog("=================================")
        UpdateLog("Summary:" & vbCrLf & _
                  "Locations: " & locountStart & vbCrLf & _
        "Message: " & messagecountStart & vbCrLf & _
        "Fonts: " & chosenCharset)

    End Sub
End Class
