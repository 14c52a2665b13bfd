' Reads a text listing line by line and sorts its contents into in-memory tables of locations,
' connections, vocabulary, messages, system messages, objects and process entries, plus byte lists
' for user graphics and up to two character sets. Each line is routed by the text it contains, and
' several branches pull further lines from the same reader, so the order of sections in the
' listing matters. Process entries are built up across many lines and pass through PatchLogic,
' which rewrites some command sequences and records WEAR and REMOVE object numbers, and
' Process1or2, which picks process 1 or 2. After the loop, default Status rows are added, rows
' with blank logic are deleted and one of two writers is called, or an error message is shown when
' boolvalid is False. UpdateLog gathers every note in txtLog.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Runtime

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the form-level tables from the listing at filename in one forward pass. Because
    ''' branches read ahead on the same reader, a connection header must come before its joins and
    ''' object entries before the lines that name them. The caller sets boolvalid before the call,
    ''' and listunusedvocabnumbers must gain free numbers before a word 253 or 254 is met.
    ''' </summary>
    Sub QuillToPAW(filename As String)
        ' Reset because the error path after the loop tests it to choose a message, so a value
        ' left over from an earlier run would change that choice.
        LocationZeroText = ""
        ' Holds the number of the first font array met, with 0 meaning none yet; it decides
        ' whether later font bytes belong to the first or the second character set.
        Dim charsetpage As Integer = 0
        Dim charset1pagecount As Integer = 0
        Dim charset2pagecount As Integer = 0
        Dim boolNotQuill As Boolean = False
        Dim udgCount As Integer = 0
        Dim error_message As String = ""
        Dim paragraphcount As Integer
        justifycount = 0
        txtLog.Text = ""
        'Clear output data tables before loop
        tblQTPLocations.Clear()
        tblQTPJoins.Clear()
        tblQTPEvent.Clear()
        tblQTPMessages.Clear()
        tblQTPSysMessages.Clear()
        tblQTPObjects.Clear()
        tblQTPStatus.Clear()
        tblQTPVocab.Clear()
        udglist.Clear()
        charset1list.Clear()
        charset2list.Clear()
        'Loop through Lines of the UnQuill File
        Dim i As Integer = 0
        ' Holds the listing line number of the latest join, so the fallback branch can pass over
        ' the blank line that follows it.
        Dim lastjoinline As Integer = 0
        Dim strActionText As String = ""
        Dim strConditionText As String = ""
        Dim boolconditions As Boolean = False
        ' These three carry vocabulary state between lines: oldword is the last number stored
        ' (before the +2 shift), tempnewword is the last original 253 or 254 that was moved, and
        ' tempword is the free number it was moved to.
        Dim tempword As Integer
        Dim oldword As Integer
        Dim tempnewword As Integer
        ' Set by each connection header and read by the join lines after it, so every join is
        ' credited to the most recent header.
        Dim strLocNo As String

        Try
            ' Using disposes the reader even when an exception jumps to the Catch below.
            Using reader As StreamReader = New StreamReader(filename)
                While reader.EndOfStream = False
                    Dim line As String
                    line = reader.ReadLine
                    ' Trailing spaces are removed so tests such as EndsWith("};") and the word
                    ' splits below see the same text whatever padding the line had.
                    line = line.TrimEnd()
                    i = i + 1
                    'Should find a connection description if it exists......
                    If line.Contains("Connections from") = True And line.Contains(";") Then
                        paragraphcount = paragraphcount + 1
                        Dim strLocDesc As String
                        Dim arrConnect As String()
                        ' With a limit of 3 the split stops after the second colon, so any colons
                        ' inside the description stay in arrConnect(2).
                        arrConnect = Split(line, ":", 3, CompareMethod.Text)
                        ' The location number is the text between the first two colons with the
                        ' label removed, e.g. " Connections from 12" gives "12".
                        strLocNo = Trim(Replace(arrConnect(1), "Connections from", ""))
                        ' chkControlCode picks ScrubRoom or ParsePaw for the text; the same switch
                        ' is used for messages, system messages and object descriptions below.
                        If chkControlCode.Checked = True Then
                            strLocDesc = ScrubRoom(arrConnect(2), True, True)
                        Else
                            strLocDesc = ParsePaw(arrConnect(2), False)
                        End If

                        ' Single quotes are doubled so the number can sit inside the Select filter
                        ' literal; only the first description for a location number is kept, and
                        ' later duplicates are dropped.
                        Dim foundRows As DataRow() = tblQTPLocations.Select("QuillLocNo = '" & strLocNo.Replace("'", "''") & "'")
                        If foundRows.Length = 0 Then
                            Dim newRow As DataRow = tblQTPLocations.NewRow
                            newRow.Item(0) = strLocNo
                            newRow.Item(1) = strLocDesc
                            newRow.Item(2) = Len(strLocDesc)
                            tblQTPLocations.Rows.Add(newRow)
                            ' Location 0's description is kept apart because the error handling
                            ' after the loop tests it.
                            If strLocNo = "0" Then
                                LocationZeroText = strLocDesc
                            End If
                        End If


                    ElseIf line.Contains("Player can carry") = True Then
                        ' Only 1 to 3 digits are captured; a line that has the phrase but no match
                        ' adds nothing.
                        Dim re = New Regex("Player can carry (?<objects>[0-9]{1,3}) objects")
                        Dim m As Match = re.Match(line)
                        Dim intMax As Integer
                        If m.Success Then
                            intMax = CInt(m.Groups("objects").Value)
                            ' The carry limit becomes a process 1 Status entry with "*" and "_" as
                            ' verb and noun and no condition column set, e.g. 6 gives "ABILITY 6
                            ' 6".
                            Dim newRow As DataRow = tblQTPStatus.NewRow
                            newRow.Item(0) = "*"
                            newRow.Item(1) = "_"
                            newRow.Item(2) = "ABILITY " & CStr(intMax) & " " & CStr(intMax)
                            newRow.Item(3) = 1
                            tblQTPStatus.Rows.Add(newRow)
                            If boolConvertAdventuron = False Then
                                UpdateLog("Max objects carried converted to Process 1 ABILITY " & CStr(intMax) & " " & CStr(intMax))
                            Else
                                UpdateLog("Max objects carried converted to bespoke Adventuron routine. Max: " & CStr(intMax))
                            End If

                        End If


                    ElseIf line.Contains("  to ") = True And line.Contains(";") = True And line.Length > 12 Then
                        Dim v = New Regex("to {1,}[0-9]{1,3} {1,};")
                        Dim m As Match = v.Match(line)
                        If (m.Success) Then
                            ' After spaces are collapsed and everything from the first ";" is cut,
                            ' the line keeps its leading space, so words(0) is empty; e.g. "  N
                            ' to  12 ;" becomes " N to 12 ", which splits to "", "N", "to", "12",
                            ' "" and gives direction N and destination 12.
                            line = Regex.Replace(line, " {2,}", " ")
                            line = Split(line, ";", 2, CompareMethod.Text)(0)
                            Dim words() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                            ' Lines with 3 or fewer words are skipped without adding a row.
                            If words.Length > 3 Then
                                Dim strDirection As String = words(1)
                                Dim strToLocNo As String = words(3)
                                Dim newRow As DataRow = tblQTPJoins.NewRow
                                newRow.Item(0) = strLocNo
                                newRow.Item(1) = strDirection
                                newRow.Item(2) = strToLocNo
                                tblQTPJoins.Rows.Add(newRow)
                                'Save line number to prevent imposter strings in message triggering the empty line condition, resulting in a valid connection failing to join. 
                                lastjoinline = i
                            End If
                        End If

                    ElseIf line.Contains(": Word ") Then
                        ' A word line splits on ":" into a label, " Word N" and the word itself;
                        ' newword stays a String and is converted implicitly in the numeric tests
                        ' below.
                        Dim words() As String = line.Split(New String() {":"}, StringSplitOptions.None)
                        Dim newword As String = Trim(Replace(words(1), "Word", ""))
                        Dim strvocabulary As String = Trim(words(2))
                        'Add blank lines to space vocab numbers
                        If ((newword - oldword) > 1) And (newword > 20 And newword < 252) Then
                            For f = oldword + 1 To newword - 1
                                listunusedvocabnumbers.Add(CInt(f))
                            Next
                        End If
                        ' Numbers 253 and 254 are moved to a free number. When the same original
                        ' number comes again straight after, tempnewword matches and the slot kept
                        ' in tempword is reused, so the synonyms share one number.
                        If newword >= 253 And newword < 255 Then
                            If tempnewword > 0 And tempnewword = newword Then
                                newword = tempword
                                UpdateLog("Inserted " & strvocabulary & " into empty VOCAB value " & newword + 2 & ".")
                            Else
                                ' The first free number is taken and removed from the list; if the
                                ' list is empty, the index throws and the Catch below marks the
                                ' run invalid.
                                Console.WriteLine(listunusedvocabnumbers(0))
                                tempword = listunusedvocabnumbers(0)
                                listunusedvocabnumbers.Remove(tempword)
                                tempnewword = newword
                                newword = tempword
                                UpdateLog("Inserted " & strvocabulary & " into empty VOCAB value " & newword + 2 & ".")
                            End If
                        End If

                        ' Stored numbers are shifted by 2, e.g. listing word 31 becomes 33;
                        ' oldword keeps the unshifted value, which after a move is the free
                        ' number, not 253 or 254.
                        Dim newRow As DataRow = tblQTPVocab.NewRow
                        newRow.Item(0) = newword + 2
                        newRow.Item(1) = strvocabulary
                        oldword = newword
                        tblQTPVocab.Rows.Add(newRow)
                        'InPaws does not correctly parse vocabulary words which have a number followed by text. This code adds a synonym with the A prefix.
                        If System.Text.RegularExpressions.Regex.Match(strvocabulary, number_alphabet_regex).Success = True And boolConvertAdventuron = False Then
                            Dim strtempWord As String = "A" & strvocabulary
                            newRow = tblQTPVocab.NewRow
                            newRow.Item(0) = newword + 2
                            newRow.Item(1) = strtempWord
                            tblQTPVocab.Rows.Add(newRow)
                            UpdateLog("Inserted " & strtempWord & " as a synonym of " & strvocabulary & ". (InPaws has issues with vocabulary words that start with a number and contain text.)")
                        End If


                    ElseIf line.Contains(": Message ") Then
                        ' A message header is followed by its text on the next line, which is read
                        ' here so the If chain never routes it; words(2) with its colon removed is
                        ' the message number.
                        Dim words() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                        Dim strMessageNo As String = Trim(Replace(words(2), ":", ""))
                        ' At end of stream ReadLine returns Nothing and TrimEnd throws, which ends
                        ' the run through the Catch.
                        line = reader.ReadLine
                        line = line.TrimEnd()
                        Dim strMessage As String
                        If chkControlCode.Checked = True Then
                            strMessage = ScrubRoom(line, True, True)
                        Else
                            strMessage = ParsePaw(line, False)
                        End If
                        Dim newRow As DataRow = tblQTPMessages.NewRow
                        newRow.Item(0) = strMessageNo
                        newRow.Item(1) = strMessage
                        newRow.Item(2) = Len(strMessage)
                        tblQTPMessages.Rows.Add(newRow)
                        intMessageCount += 1
                    ElseIf line.Contains(": System message ") Then
                        Dim words() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                        ' "System message" has one more word than "Message", so the number is
                        ' words(3).
                        Dim strMessageNo As String = Trim(Replace(words(3), ":", ""))
                        line = reader.ReadLine
                        line = line.TrimEnd()
                        Dim strSysMessage As String
                        If chkControlCode.Checked = True Then
                            strSysMessage = ScrubRoom(line, True, True)
                        Else
                            ' ParsePaw gets True for system messages and False for all other text.
                            strSysMessage = ParsePaw(line, True)
                        End If
                        ' strMessageNo is a String compared with numbers through implicit
                        ' conversion in the tests below.
                        If boolConvertAdventuron = False Then
                            ' For system messages 14 and 16, a "{18}{1}" or "{20}{1}" with no
                            ' matching {0} pair gets that pair appended, then "{7}" is added if
                            ' missing; e.g. "X{18}{1}" becomes "X{18}{1}{18}{0}{7}". The log line
                            ' is written even when nothing changed.
                            If strMessageNo = 16 Or strMessageNo = 14 Then
                                If (strSysMessage.Contains("{18}{1}") And Not strSysMessage.Contains("{18}{0}")) Then
                                    strSysMessage = strSysMessage & "{18}{0}"
                                End If
                                If (strSysMessage.Contains("{20}{1}") And Not strSysMessage.Contains("{20}{0}")) Then
                                    strSysMessage = strSysMessage & "{20}{0}"
                                End If
                                If Not strSysMessage.EndsWith("{7}") Then
                                    strSysMessage = strSysMessage & "{7}"
                                End If
                                UpdateLog("Added newline to end of system message " & strMessageNo & " so it will render correctly.")
                            End If
                            ' Messages 17 and 21 get one trailing space only when they lack one.
                            If strMessageNo = 17 Then
                                If Not strSysMessage.EndsWith(" ") Then
                                    strSysMessage = strSysMessage & " "
                                End If
                                UpdateLog("Added a space to end of system message 17 so turns will render correctly.")
                            End If
                            'Add space after score message.
                            If strMessageNo = 21 Then
                                If Not strSysMessage.EndsWith(" ") Then
                                    strSysMessage = strSysMessage & " "
                                End If
                                UpdateLog("Added a space to end of system message 21 so score will render correctly.")
                            End If
                        End If
                        ' Only system messages numbered below 32 are kept; higher numbers are read
                        ' and dropped.
                        If strMessageNo < 32 Then
                            Dim newRow As DataRow = tblQTPSysMessages.NewRow
                            newRow.Item(0) = strMessageNo
                            newRow.Item(1) = strSysMessage
                            tblQTPSysMessages.Rows.Add(newRow)
                        End If


                    ElseIf line.Contains("Conditions:") Then
                        ' A process block starts here and the inner loop reads its own lines.
                        ' Before boolconditions is set, the loop runs to the "Process [Status]
                        ' table" heading and every entry goes to the Event table; once it is set,
                        ' entries go to Status and the loop ends at the "There are N Objects."
                        ' line.
                        line = Regex.Replace(line, " {2,}", " ")
                        Dim words() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                        Dim verb As String = Trim(words(1))
                        Dim noun As String = Trim(words(2))
                        ' words(1) and words(2) give the verb and noun, and words(3) is expected
                        ' to be "Conditions:", which starts the block in condition mode.
                        Dim strKeyword As String = Trim(words(3))
                        Dim strActionPart As String
                        Dim strConditionPart As String
                        strActionText = ""
                        strConditionText = ""
                        While line.Contains("Process [Status] table") = False
                            line = reader.ReadLine
                            line = line.TrimEnd()
                            ' From an "Actions:" line on, body text is added to the actions
                            ' instead of the conditions until the next header.
                            If line.Contains("Actions:") Then
                                strKeyword = "Actions"
                            End If
                            ' This flushes the previous entry. Only the Status row gets a process
                            ' number, and it is taken from the actions.
                            If line.Contains("Conditions:") Or line.Contains("Process [Status] table") Then

                                strKeyword = "Conditions:"

                                ' The entry gathered so far is written before the new header's
                                ' verb and noun replace it; Event rows hold actions then
                                ' conditions, while Status rows hold actions, process number and
                                ' conditions.
                                If boolconditions = True Then
                                    Dim newRow As DataRow = tblQTPStatus.NewRow
                                    newRow.Item(0) = verb
                                    newRow.Item(1) = noun
                                    newRow.Item(2) = PatchLogic(strActionText, verb, noun, "STATUS")
                                    newRow.Item(3) = Process1or2(strActionText)
                                    newRow.Item(4) = PatchLogic(strConditionText, verb, noun, "STATUS")
                                    tblQTPStatus.Rows.Add(newRow)
                                Else
                                    Dim newRow As DataRow = tblQTPEvent.NewRow
                                    newRow.Item(0) = verb
                                    newRow.Item(1) = noun
                                    newRow.Item(2) = PatchLogic(strActionText, verb, noun, "EVENT")
                                    newRow.Item(3) = PatchLogic(strConditionText, verb, noun, "EVENT")
                                    tblQTPEvent.Rows.Add(newRow)
                                End If
                                strActionText = ""
                                strActionPart = ""
                                strConditionText = ""
                                strConditionPart = ""
                                ' The new header is split the same way as the first one to load
                                ' the next verb and noun.
                                line = Regex.Replace(line, " {2,}", " ")
                                Dim headerwords() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                                verb = Trim(headerwords(1))
                                noun = Trim(headerwords(2))

                            End If
                            ' Text before the first ";" is split on ":" and the part after the
                            ' first colon is appended with spaces collapsed, e.g. "   Actions:
                            ' MESSAGE 3" adds " MESSAGE 3" to the actions; blank lines, a bare
                            ' "Actions:" and headers add nothing.
                            Dim strConditions() As String = line.Split(New String() {";"}, StringSplitOptions.None)
                            ' The object-count line closes the Status section: the last entry is
                            ' written, the inner loop is left and the outer loop resumes on the
                            ' next line.
                            Dim m As Match = Regex.Match(strConditions(0), "There are [0-9]{1,3} Objects.")
                            If m.Success = True Then
                                Dim newRow As DataRow = tblQTPStatus.NewRow
                                newRow.Item(0) = verb
                                newRow.Item(1) = noun
                                newRow.Item(2) = PatchLogic(strActionText, verb, noun, "STATUS")
                                newRow.Item(3) = Process1or2(strActionText)
                                newRow.Item(4) = PatchLogic(strConditionText, verb, noun, "STATUS")
                                tblQTPStatus.Rows.Add(newRow)
                                Exit While
                            ElseIf Trim(strConditions(0)) <> "" And Trim(strConditions(0)) <> "Actions:" And Not strConditions(0).Contains("Conditions:") Then

                                Dim strKey() As String = strConditions(0).Split(New String() {":"}, StringSplitOptions.None)
                                If strKeyword = "Conditions:" Then
                                    strConditionPart = Regex.Replace(strKey(1), " {2,}", " ")
                                    strConditionText = strConditionText & strConditionPart
                                Else
                                    strActionPart = Regex.Replace(strKey(1), " {2,}", " ")
                                    strActionText = strActionText & strActionPart
                                End If
                            End If
                        End While
                        ' The first block reads every event entry up to the Status heading, so
                        ' every later block is a Status block.
                        boolconditions = True

                    ElseIf line.Contains("is initially") Then
                        ' After spaces are collapsed, the token count picks the location. 8 tokens
                        ' give the number in token 7 with its full stop removed. 7 tokens give
                        ' 9999. 6 tokens give 9998 when the last is "carried." and 9997 otherwise.
                        ' Any other count leaves 0.
                        ' A header read where the description should be starts the next object.
                        Do
                            line = Regex.Replace(line, " {2,}", " ")
                            Dim words() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                            Dim intObjectLoc As Integer
                            If words.Length = 7 Then
                                intObjectLoc = 9999
                            ElseIf words.Length = 6 Then
                                If words(5) = "carried." Then
                                    intObjectLoc = 9998
                                Else
                                    intObjectLoc = 9997
                                End If
                            ElseIf words.Length = 8 Then
                                ' The token loses its full stop and converts implicitly, e.g.
                                ' "12." gives 12.
                                intObjectLoc = Replace(words(7), ".", "")
                            End If

                            ' words(2) is the object number; the description is on the next line.
                            Dim strObjectNo As String = Trim(words(2))
                            line = reader.ReadLine
                            line = line.TrimEnd()

                            ' A run of 44 spaces followed by ";" is removed before conversion;
                            ' other padding stays.
                            line = line.Replace("                                            ;", "")
                            Dim strObjectDesc As String
                            If chkControlCode.Checked = True Then
                                strObjectDesc = ScrubRoom(line, True, True)
                            Else
                                strObjectDesc = ParsePaw(line, False)
                            End If
                            ' When the line read as the description is itself another "is
                            ' initially" header, no row is written and the Do loop repeats with
                            ' that line as the header. Column 3 holds "_" until a naming line
                            ' fills in the object word.
                            If line.Contains("is initially") = False Then
                                Dim newRow As DataRow = tblQTPObjects.NewRow
                                newRow.Item(0) = strObjectNo
                                newRow.Item(1) = intObjectLoc
                                newRow.Item(2) = strObjectDesc
                                newRow.Item(3) = "_"
                                tblQTPObjects.Rows.Add(newRow)
                            End If
                        Loop While line.Contains("is initially")
                    ElseIf line.StartsWith("static char") Then
                        ' words(2) is the array name, and lines are read until one ends in "};";
                        ' each comma-separated value goes through HexToBin, ReverseBin and
                        ' ToDecimal in that order. Values on the declaration line itself are not
                        ' read.
                        line = Regex.Replace(line, " {2,}", " ")
                        Dim words() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                        Dim castagegraphicname = Trim(words(2))
                        While line.EndsWith("};") = False
                            line = reader.ReadLine
                            line = line.TrimEnd()
                            Dim bytesarray() As String = line.Split(New String() {","}, StringSplitOptions.None)
                            For p = 0 To bytesarray.Length - 1
                                Dim castagegraphichex = Trim(bytesarray(p).Replace("};", ""))
                                If castagegraphichex <> "" Then
                                    Dim castagegraphicbin As String = HexToBin(castagegraphichex)
                                    Dim castagegraphicreversed As String = ReverseBin(castagegraphicbin)
                                    Dim castagegraphicdec As Integer = ToDecimal(castagegraphicreversed)
                                    ' Names starting "udg" feed udglist. Names starting "font"
                                    ' take the character at position 4 as the charset number, e.g.
                                    ' "font2" gives 2, and use 1 when it is not numeric, e.g.
                                    ' "font_".
                                    If castagegraphicname.StartsWith("udg") Then
                                        udglist.Add(castagegraphicdec)
                                        udgCount = udgCount + 1
                                    ElseIf castagegraphicname.StartsWith("font") Then
                                        Dim charsetnumber As Integer
                                        If IsNumeric(castagegraphicname.Substring(4, 1)) Then
                                            charsetnumber = castagegraphicname.Substring(4, 1)
                                        Else
                                            charsetnumber = 1
                                        End If
                                        'Is this the first charset?
                                        If charsetpage = 0 Then
                                            charsetpage = charsetnumber
                                            charset1pagecount = charsetpage
                                        End If
                                        'If this is the same charset, store in charset1list
                                        If charsetpage = charsetnumber Then
                                            charset1list.Add(castagegraphicdec)
                                        Else
                                            'If not then store in charset2list
                                            charset2list.Add(castagegraphicdec)
                                            charset2pagecount = charsetnumber
                                        End If
                                    End If
                                End If
                            Next
                        End While
                        ' The loops below regroup each list: values are written into the array
                        ' with the character index changing fastest and read back with the byte
                        ' index changing fastest.
                        Dim listarraytracker As Integer = 0

                        'Fill UDG array 
                        If castagegraphicname.StartsWith("udg") Then

                            ' The 168 values fill udgArray so value k lands at (k Mod 21, k \ 21);
                            ' reading back by o then p puts it at position 8 * (k Mod 21) + (k \
                            ' 21), e.g. value 21 moves to position 1 and value 1 moves to position
                            ' 8. Fewer than 168 values make the index throw.
                            For m = 0 To 7
                                For n = 0 To 20
                                    udgArray(n, m) = udglist(listarraytracker)
                                    listarraytracker = listarraytracker + 1
                                Next

                            Next
                            listarraytracker = 0

                            ' udgCount is recounted during the read back and ends at 168.
                            udglist.Clear()
                            udgCount = 0
                            For o = 0 To 20
                                For p = 0 To 7
                                    udglist.Add(udgArray(o, p))
                                    udgCount = udgCount + 1
                                Next
                            Next

                        End If
                        'Fill charset1 array
                        If castagegraphicname.StartsWith("font" & CStr(charset1pagecount)) Or castagegraphicname.StartsWith("font_") Then
                            For n = 0 To 7
                                For m = 0 To 95
                                    charset1Array(m, n) = charset1list(listarraytracker)
                                    listarraytracker = listarraytracker + 1
                                Next
                            Next
                            listarraytracker = 0

                            charset1list.Clear()
                            For o = 0 To 95
                                For p = 0 To 7
                                    charset1list.Add(charset1Array(o, p))
                                Next
                            Next
                        End If
                        'Fill charset2 array
                        If castagegraphicname.StartsWith("font" & CStr(charset2pagecount)) Then
                            For n = 0 To 7
                                For m = 0 To 95
                                    charset2Array(m, n) = charset2list(listarraytracker)
                                    listarraytracker = listarraytracker + 1
                                Next
                            Next
                            listarraytracker = 0

                            charset2list.Clear()
                            For o = 0 To 95
                                For p = 0 To 7
                                    charset2list.Add(charset2Array(o, p))
                                Next
                            Next
                        End If
                        'Add any remaining shade data to the udglist object
                        If castagegraphicname.StartsWith("udg") Then
                            While udgCount <> 168
                                udglist.Add(255)
                                udgCount = udgCount + 1
                            End While
                            Dim shaderstart As Integer = udgCount
                            While udgCount <> 280
                                udglist.Add(remainingShades(udgCount - shaderstart))
                                udgCount = udgCount + 1
                            End While
                        End If

                    Else
                        'Step 0 Exit If header is not found
                        If line = "" And (i - 1) = lastjoinline Then
                        ElseIf line.Contains("Connections from   0:") = True And line.Contains(";") = False Then
                            boolNotQuill = True
                            boolvalid = False
                            Exit While
                        ElseIf line.Contains(": Object") = True And line.Contains("named ") = True Then
                            ' Naming lines are split on single spaces without collapsing, so
                            ' padding creates empty tokens; the position of "named" (index 3, 4 or
                            ' 5) locates the object number just before it and the word just after
                            ' it.
                            Dim strobjwords() As String = line.Split(New String() {" "}, StringSplitOptions.None)
                            Dim strobjname As String
                            Dim strobjno As String

                            If strobjwords(3) = "named" Then
                                strobjno = strobjwords(2)
                                strobjname = strobjwords(4)
                            ElseIf strobjwords(4) = "named" Then
                                strobjno = strobjwords(3)
                                strobjname = strobjwords(5)
                            ElseIf strobjwords(5) = "named" Then
                                strobjno = strobjwords(4)
                                strobjname = strobjwords(6)
                            End If
                            ' "_" means the object has no word; otherwise every object row with
                            ' that number gets the word, which is why the object entries must
                            ' already have been read.
                            If strobjname <> "_" Then
                                Dim updaterows() As DataRow
                                updaterows = tblQTPObjects.Select("QuillObjectNo =" & strobjno)

                                For Each updaterow As DataRow In updaterows
                                    updaterow("QuillObjectWord") = strobjname
                                    If boolverbose = True Then
                                        UpdateLog("Updated Object " & strobjno & " with object word " & strobjname & ".")
                                    End If
                                Next
                                ' AcceptChanges commits the updates so the rows no longer count as
                                ' modified.
                                tblQTPObjects.AcceptChanges()
                            End If
                        End If
                    End If

                End While
            End Using
            'Add LISTOBJ to Status if user has not opted to convert to Adventuron
            If boolConvertAdventuron = False Then
                ' These two Status rows are added after everything that was read, so they come
                ' last: "NEWLINE LISTOBJ" under "ZERO 0 ABSENT 0" and "LISTOBJ" under "PRESENT 0",
                ' both in process 1.
                Dim newRow As DataRow = tblQTPStatus.NewRow
                newRow.Item(0) = "*"
                newRow.Item(1) = "_"
                newRow.Item(2) = "NEWLINE LISTOBJ"
                newRow.Item(3) = 1
                newRow.Item(4) = "ZERO 0 ABSENT 0"
                tblQTPStatus.Rows.Add(newRow)
                newRow = tblQTPStatus.NewRow
                newRow.Item(0) = "*"
                newRow.Item(1) = "_"
                newRow.Item(2) = "LISTOBJ"
                newRow.Item(3) = 1
                newRow.Item(4) = "PRESENT 0"
                tblQTPStatus.Rows.Add(newRow)
                If boolverbose = True Then
                    UpdateLog("Added default LISTOBJ entries.")
                End If
            End If

        Catch ex As Exception
            ' Any exception, such as an index or conversion failure on an unexpected line, marks
            ' the run invalid; the exception text is added to the message only when booldebug is
            ' set.
            boolvalid = False
            If booldebug Then
                error_message = vbCrLf & "QuillToPaw Error: " & vbCrLf & ex.Message.ToString
            End If
        End Try
        ' Chooser sets boolvalid before each run, so output is written only if nothing failed.
        If boolvalid = False Then
            ' The wrong-format message takes priority; otherwise PhoneHome is called when snaName
            ' or LocationZeroText holds text, and the generic parse error is shown only when both
            ' are empty.
            If boolNotQuill = True Then
                MsgBox("The file " & filename & " is the wrong type of UnQuill file for " & My.Application.Info.Title & "." & vbCrLf & vbCrLf &
                       UnQuillOptionsWarning, MsgBoxStyle.Critical, My.Application.Info.Title)
            ElseIf snaName <> "" Or LocationZeroText <> "" Then
                PhoneHome()
            Else
                MsgBox("Cannot parse " & filename & "." & vbCrLf & vbCrLf & "Is it a valid UnQuill file?" & error_message, MsgBoxStyle.Critical,
                  My.Application.Info.Title)
            End If
            Exit Sub
        Else
            'Delete blank conditions from Status table
            Dim emptyStatus As DataRow() = tblQTPStatus.Select("QuillStatusLogic =''")
            ' Each row whose logic is an empty string is deleted and logged; AcceptChanges after
            ' the loop removes the deleted rows from the table.
            For Each row As DataRow In emptyStatus
                row.Delete()
                UpdateLog("Deleted blank row from the Status table.")
            Next
            'Show changes in Status table   
            tblQTPStatus.AcceptChanges()

            'Delete blank conditions from Event table
            Dim emptyEvent As DataRow() = tblQTPEvent.Select("QuillEventLogic =''")
            For Each row As DataRow In emptyEvent
                row.Delete()
                UpdateLog("Deleted blank row from the Event table.")
            Next
            'Show changes in Event table   
            tblQTPEvent.AcceptChanges()
            ' Any combo box text other than "Convert to PAW" goes to WriteQTAvonOutput.
            If cmbFunction.Text = "Convert to PAW" Then
                Call WriteQTPOutput()
            Else
                Call WriteQTAvonOutput()
            End If

            If chklog.Checked = True Then
                Call WriteQTPLog()
            End If
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Appends a line to txtLog, separated by a CRLF except for the first line. When called off the
    ''' UI thread with a non-empty log, it calls itself again through Invoke; the empty-log case
    ''' sets the text directly without that check.
    ''' </summary>
    Sub UpdateLog(ByVal strText As String)
        If txtLog.Text = "" Then
            txtLog.Text = strText
        Else
            If Me.InvokeRequired Then
                Me.Invoke(Sub() UpdateLog(strText))
            Else
                Me.txtLog.AppendText(vbCrLf & strText)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rewrites command sequences in a logic string and returns the result; it is called for both
    ''' the actions and the conditions of every process entry, so its table side effects run for
    ''' both.
    ''' </summary>
    Public Function PatchLogic(ByVal strLogic As String, ByVal strverb As String, ByVal strnoun As String, ByVal strType As String) As String
        ' The input is kept so the verbose log can show the text before and after.
        Dim strLogic_original As String = strLogic
        ' Only one charset mapping applies, and boolConvert287toCharset1 takes precedence; e.g.
        ' "LET 28 7" becomes "CHARSET 1" under it and "CHARSET 2" under boolConvert287toCharset2.
        If boolConvert287toCharset1 = True Then
            strLogic = strLogic.Replace("LET 28 7", "CHARSET 1")
            strLogic = strLogic.Replace("LET 28 8", "CHARSET 2")
        ElseIf boolConvert287toCharset2 = True Then
            strLogic = strLogic.Replace("LET 28 7", "CHARSET 2")
            strLogic = strLogic.Replace("LET 28 8", "CHARSET 1")
        End If
        ' The fixed "PAUSE 50" form must be replaced before the general pattern on the next line,
        ' which would otherwise turn it into RAMSAVE.
        strLogic = strLogic.Replace("LET 28 21 PAUSE 50", "RAMLOAD 254")
        strLogic = Regex.Replace(strLogic, "LET 28 21 PAUSE [0-9]{1,3}", "RAMSAVE")
        strLogic = Regex.Replace(strLogic, "LET 28 12 PAUSE [0-9]{1,3}", "END")
        'Converts Quill ability statement to PAW/Inform style ability statement
        Dim v = New Regex("LET 28 11 PAUSE (?<ability>[0-9]{1,3})")
        ' e.g. "LET 28 11 PAUSE 6" becomes "ABILITY 6 6"; the replacement uses the number from the
        ' first match for every occurrence.
        Dim m As Match = v.Match(strLogic)
        If (m.Success) Then
            strLogic = Regex.Replace(strLogic, "LET 28 11 PAUSE (?<ability>[0-9]{1,3})", "ABILITY " & m.Groups("ability").Value & " " & m.Groups("ability").Value)
        End If
        If strLogic_original <> strLogic And boolverbose = True Then
            UpdateLog(strType & ": " & strverb & " " & strnoun & " " & strLogic_original & " converted to " & strLogic & ".")
        End If
        'Record objects that are worn or removed.
        If strLogic.Contains("WEAR") Then
            Dim Wearobjvar = New Regex("WEAR (?<objects>[0-9]{1,3})")
            Dim Wearobj As Match = Wearobjvar.Match(strLogic)
            If (Wearobj.Success) Then
                Dim WearID As Integer = CInt(Wearobj.Groups("objects").Value)
                Dim newRow As DataRow = tblQTAvonWearObj.NewRow
                newRow.Item(0) = WearID
                tblQTAvonWearObj.Rows.Add(newRow)
            End If
        End If

        If strLogic.Contains("REMOVE") Then
            Dim removeobjvar = New Regex("REMOVE (?<objects>[0-9]{1,3})")
            Dim removeobj As Match = removeobjvar.Match(strLogic)
            If (removeobj.Success) Then
                Dim removeID As Integer = CInt(removeobj.Groups("objects").Value)
                Dim newRow As DataRow = tblQTAvonWearObj.NewRow
                newRow.Item(0) = removeID
                tblQTAvonWearObj.Rows.Add(newRow)
            End If
        End If


        Return strLogic
    End Function

    ''' <summary>
    ''' Returns 2 when the logic applies one of the listed tests to a number starting with 5 to 8,
    ''' or uses ANYKEY, and returns 1 otherwise. Only the first digit after the space is checked, so
    ''' "GT 7 3" and "GT 70 3" both give 2, while "GT 4 3" gives 1.
    ''' </summary>
    Public Function Process1or2(ByVal strLogic As String) As Integer
        Dim outputvar As Integer = 1
        Dim v = New Regex("ZERO [5-8]|NOTZERO [5-8]|EQ [5-8]|NOTEQ [5-8]|GT [5-8]|LT [5-8]|SAME [5-8]|NOTSAME [5-8]|ANYKEY")
        Dim m As Match = v.Match(strLogic)
        If (m.Success) Then
            outputvar = 2
        End If
        Return outputvar
    End Function

End Class
