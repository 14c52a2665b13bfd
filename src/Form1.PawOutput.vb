' Writes the converted adventure to one text source file in the block format the log messages tie
' to InPaws. The file holds a header, then LOCATION, MESSAGES, RESPONSE, PROCESS 1 and 2,
' VOCABULARY, OBJECT, CHARACTERS and SYSMESSAGES blocks, then a closing template, all built from
' the form's DataTables and lists. The sections must run in this order, because the RESPONSE pass
' rewrites clashing verb and noun entries of tblQTPEvent in place, and the process, vocabulary and
' object sections then test words against that rewritten table. Counters gathered along the way
' feed a closing message box and the log, and the user can then pass the file to DoInPawsNew.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub WriteQTPOutput()
        Dim userwarned As Boolean = False
        ' These counters record how many locations, messages and response rows were changed. They
        ' are used only in the final message and log text, and userwarned switches that message's
        ' icon to a warning.
        Dim InPQLocCount As Integer = 0
        Dim InPQMessageCount As Integer = 0
        Dim InPRespCount As Integer = 0
        Dim qlocno, qlocdesc, qmessid, qmesscont, qwordno, qword As String
        Dim QTPFile As IO.StreamWriter
        Dim qfilename As String
        ' An empty output box means "output.paw" in the folder of txtPath. A name not ending in
        ' .paw, checked case-insensitively, keeps only its folder, so "C:\games\out.txt" becomes
        ' "C:\games\output.paw" while "C:\games\X.PAW" is used as is.
        If txtOutput.Text = "" Then
            qfilename = System.IO.Path.GetDirectoryName(txtPath.Text) & "\" & "output.paw"
        Else
            qfilename = txtOutput.Text
            If Not qfilename.ToLower.EndsWith(".paw") Then qfilename = System.IO.Path.GetDirectoryName(qfilename) & "\" & "output.paw"
        End If


        Dim charsetstring, qtpstart, replacement As String
        Dim savefont As Integer = 0
        Dim QTPTotal, QPTopLimit As Integer
        ' The header comes from the QTPStart setting. Its YYY marker becomes the product name and
        ' version and its ZZZ marker the URL setting, each followed by two tabs.
        qtpstart = My.Settings.QTPStart
        qtpstart = Replace(qtpstart, "YYY", "Created by " & My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString & vbTab & vbTab)
        qtpstart = Replace(qtpstart, "ZZZ", My.Settings.URL & vbTab & vbTab)
        ' Append is False, so any existing file is overwritten. The writer stays open until the
        ' end of the method and is closed only after the SYSMESSAGES block.
        QTPFile = My.Computer.FileSystem.OpenTextFileWriter(qfilename, False, System.Text.Encoding.Default)
        ' Charset 2 takes precedence over charset 1 when both lists have entries and both
        ' conversions are on. The header's "CHARSET: 0;" is rewritten only if the template
        ' contains that exact text. savefont keeps the choice (0, 1 or 2) for the closing summary.
        If charset2list.Count > 0 And boolconvertchar2 Then
            QTPFile.WriteLine(Replace(qtpstart, "CHARSET: 0;", "CHARSET: 2;"))
            savefont = 2
        ElseIf charset1list.Count > 0 And boolconvertchar1 Then
            QTPFile.WriteLine(Replace(qtpstart, "CHARSET: 0;", "CHARSET: 1;"))
            savefont = 1
        Else
            QTPFile.WriteLine(qtpstart)
        End If
        QTPTotal = 0
        ' Top-percent mode sorts by description length, longest first, and replaces
        ' tblQTPLocations with the sorted copy. Output order follows that sort, and the field
        ' keeps the sorted table after this method returns.
        If chkTopPercent.Checked Then
            tblQTPLocations.DefaultView.Sort = "QuillRoomDescFullLength DESC"
            tblQTPLocations = tblQTPLocations.DefaultView.ToTable()
        End If
        For Each gridrow As DataRow In tblQTPLocations.Rows
            qlocno = CStr(gridrow.Item("QuillLocNo"))
            qlocdesc = gridrow.Item("RoomDescFull") & ""
            QTPFile.WriteLine("")
            QTPFile.WriteLine("LOCATION " & qlocno)
            QTPFile.WriteLine("{")
            ' With top-percent on, txtMaxLen is read as a percentage, and the longest descriptions
            ' up to that share are written as empty strings. Without top-percent, each description
            ' goes through Trunco instead.
            If chkTopPercent.Checked And IsNumeric(txtMaxLen.Text) And booltruncateLocations Then
                QPTopLimit = CInt(txtMaxLen.Text)
                ' The limit is capped at 100. At 100 every location is emptied, because QTPTotal
                ' never exceeds the row count minus one. A limit of zero or below empties nothing,
                ' since the ratio is never negative.
                If QPTopLimit > 100 Then QPTopLimit = 100
                ' VB "/" divides in floating point, so the ratio is this row's position as a
                ' percentage of all rows. With 10 rows and a limit of 30, positions 0, 1 and 2
                ' give 0, 10 and 20 and are emptied, while position 3 gives 30, which is not below
                ' 30, and is kept.
                If QTPTotal / tblQTPLocations.Rows.Count * 100 < QPTopLimit Then
                    QTPFile.WriteLine(vbTab & Chr(34) & Chr(34) & ";")
                    UpdateLog("Location: " & " " & qlocno & " - " & qlocdesc & " was updated to: " & "{EMPTY}")
                    InPQLocCount = InPQLocCount + 1
                Else
                    QTPFile.WriteLine(vbTab & Chr(34) & qlocdesc & Chr(34) & ";")
                End If
            ElseIf chkTopPercent.Checked = False And IsNumeric(txtMaxLen.Text) And booltruncateLocations Then
                QTPFile.WriteLine(vbTab & Chr(34) & Trunco(qlocdesc, False) & Chr(34) & ";")
                ' A location counts as truncated only when Trunco's result differs from the
                ' original text, so descriptions already short enough are neither logged nor
                ' counted.
                If Trunco(qlocdesc, False) <> qlocdesc And booltruncateLocations Then
                    UpdateLog("Location: " & " " & qlocno & " - " & qlocdesc & " was updated to: " & Trunco(qlocdesc, False))
                    InPQLocCount = InPQLocCount + 1
                End If
            Else
                QTPFile.WriteLine(vbTab & Chr(34) & qlocdesc & Chr(34) & ";")
            End If
            Dim joinrows As DataRow()
            ' Joins are matched on the location number as text. Columns 1 and 2 of each join row
            ' are written as "x TO y", and the CONNECTIONS block is left out when a location has
            ' no joins.
            joinrows = tblQTPJoins.Select("QuillLocNo = '" & qlocno & "'")
            If joinrows.Length > 0 Then  'do if fields exist
                QTPFile.WriteLine(vbTab & "CONNECTIONS {")
                For Each drow As DataRow In joinrows
                    QTPFile.WriteLine(vbTab & drow(1) & " TO " & drow(2))
                Next
                QTPFile.WriteLine(vbTab & "};")
            End If
            QTPFile.WriteLine("}")
            ' QTPTotal counts every location written, emptied or not, so the ratio above tracks
            ' the position in the sorted list.
            QTPTotal += 1
        Next


        QTPFile.WriteLine("")
        QTPTotal = 0
        If chkTopPercent.Checked Then
            ' Messages get the same longest-first sort, and tblQTPMessages is replaced by the
            ' sorted copy.
            tblQTPMessages.DefaultView.Sort = "QuillMessageLength DESC"
            tblQTPMessages = tblQTPMessages.DefaultView.ToTable()
        End If
        QTPFile.WriteLine("MESSAGES")
        QTPFile.WriteLine("{")
        For Each gridrow As DataRow In tblQTPMessages.Rows
            qmessid = gridrow.Item(0)
            qmesscont = gridrow.Item(1)
            If chkTopPercent.Checked And IsNumeric(txtMaxLen.Text) And booltruncateMessages Then
                QPTopLimit = CInt(txtMaxLen.Text)
                If QPTopLimit > 100 Then QPTopLimit = 100
                ' Unlike the location pass, QTPTotal here grows only when a message is emptied.
                ' The result is the same, because once the ratio reaches the limit it stops
                ' growing and every later message is kept. With 4 messages and a limit of 50, the
                ' ratios 0 and 25 empty the first two, and 50 keeps the rest. An emptied message
                ' is written as a single space, not an empty string.
                If QTPTotal / tblQTPMessages.Rows.Count * 100 < QPTopLimit Then
                    QTPFile.WriteLine(vbTab & qmessid & ": " & Chr(34) & " " & Chr(34) & ";")
                    UpdateLog("Messages: " & " " & qmessid & " - " & qmesscont & " was updated to: " & "{EMPTY}")
                    InPQMessageCount = InPQMessageCount + 1 : QTPTotal += 1
                Else
                    QTPFile.WriteLine(vbTab & qmessid & ": " & Chr(34) & qmesscont & Chr(34) & ";")
                End If
            ElseIf chkTopPercent.Checked = False And IsNumeric(txtMaxLen.Text) And booltruncateMessages Then
                QTPFile.WriteLine(vbTab & qmessid & ": " & Chr(34) & Trunco(qmesscont,
                    False) & Chr(34) & ";")
                If Trunco(qmesscont, False) <> qmesscont And booltruncateMessages Then
                    UpdateLog("Messages: " & " " & qmessid & " - " & qmesscont & " was updated to: " & Trunco(qmesscont, False))
                    InPQMessageCount = InPQMessageCount + 1
                End If
            Else
                QTPFile.WriteLine(vbTab & qmessid & ": " & Chr(34) & qmesscont & Chr(34) & ";")
            End If
        Next
        QTPFile.WriteLine("}")
        QTPFile.WriteLine("")


        UpdateLog("----------------------------------------------")


        QTPFile.WriteLine("RESPONSE")
        QTPFile.WriteLine("{")
        Dim qverb, qnoun, qlogic, qcondition As String
        qverb = "" : qnoun = "" : qlogic = "" : qcondition = ""
        ' This pass resolves words that appear as a verb in some event rows and as a noun in
        ' others. The more frequent use wins and the other uses become "_". Rows are edited in
        ' place, so later iterations and later sections see the changed values.
        For Each gridrow As DataRow In tblQTPEvent.Rows
            qverb = gridrow(0) : qnoun = gridrow(1) : qlogic = gridrow(2) : qcondition = gridrow(3)
            Dim checkifnoun, checkifverb, checkifnounb, checkifverbb As Integer
            ' The four counts are: rows using this row's noun as a verb, rows using it as a noun,
            ' rows using this row's verb as a verb, and rows using it as a noun. Each filter
            ' excludes "_" and "*" in the column it compares, so those placeholders never count as
            ' a clash.
            checkifverb = tblQTPEvent.Select("QuillEventVerb = '" & qnoun & "' And QuillEventVerb <> '_' And QuillEventVerb <> '*'").Length
            checkifnoun = tblQTPEvent.Select("QuillEventNoun = '" & qnoun & "' And QuillEventNoun <> '_' And QuillEventNoun <> '*'").Length
            checkifverbb = tblQTPEvent.Select("QuillEventVerb = '" & qverb & "' And QuillEventVerb <> '_' And QuillEventVerb <> '*'").Length
            checkifnounb = tblQTPEvent.Select("QuillEventNoun = '" & qverb & "' And QuillEventNoun <> '_' And QuillEventNoun <> '*'").Length
            ' Verb-side clash. If "LIGHT" is a verb in 2 rows and a noun in 3, the noun use wins
            ' and both verb rows become "_ noun". A tie keeps the verb use and blanks the noun
            ' rows.
            If checkifnounb > 0 Then
                If checkifnounb > checkifverbb Then
                    Dim clashrows = tblQTPEvent.Select("QuillEventVerb = '" & qverb & "'")
                    For Each drow As DataRow In clashrows
                        UpdateLog("Response table: " & drow("QuillEventVerb") & " " & drow("QuillEventNoun") & ": " & Trim(qcondition) & " " & Trim(qlogic) & " was replaced by _ " & drow("QuillEventNoun"))
                        drow("QuillEventVerb") = "_"
                        ' The current row is always among the clash rows here, so qverb is set to
                        ' "_" so that this row's own output line matches the edited table.
                        userwarned = True : InPRespCount += 1 : qverb = "_"
                    Next
                    ' AcceptChanges commits the edits. When the outer loop reaches an already
                    ' edited row, it reads "_", which the filters above ignore, so that row does
                    ' not trigger the clash again.
                    tblQTPEvent.AcceptChanges()
                Else
                    Dim clashrows = tblQTPEvent.Select("QuillEventNoun = '" & qverb & "'")
                    For Each drow As DataRow In clashrows
                        UpdateLog("Response table: " & drow("QuillEventVerb") & " " & drow("QuillEventNoun") & ": " & Trim(qcondition) & " " & Trim(qlogic) & " was replaced by " & drow("QuillEventVerb") & " " & "_")
                        drow("QuillEventNoun") = "_"
                        userwarned = True : InPRespCount += 1
                    Next
                    tblQTPEvent.AcceptChanges()

                End If

            End If

            ' Noun-side clash, with the same rule: the more frequent use wins and a tie keeps the
            ' verb use. Only the branch that blanks noun rows includes the current row, so only
            ' there does qnoun become "_".
            If checkifverb > 0 Then
                If checkifnoun > checkifverb Then
                    Dim clashrows = tblQTPEvent.Select("QuillEventVerb = '" & qnoun & "'")
                    For Each drow As DataRow In clashrows
                        UpdateLog("Response table: " & drow("QuillEventVerb") & " " & drow("QuillEventNoun") & ": " & Trim(qcondition) & " " & Trim(qlogic) & " was replaced by _ " & drow("QuillEventNoun"))
                        drow("QuillEventVerb") = "_"
                        userwarned = True : InPRespCount += 1
                    Next
                    tblQTPEvent.AcceptChanges()
                Else
                    Dim clashrows = tblQTPEvent.Select("QuillEventNoun = '" & qnoun & "'")
                    For Each drow As DataRow In clashrows
                        UpdateLog("Response table: " & drow("QuillEventVerb") & " " & drow("QuillEventNoun") & ": " & Trim(qcondition) & " " & Trim(qlogic) & " was replaced by " & drow("QuillEventVerb") & " " & "_")
                        drow("QuillEventNoun") = "_"
                        userwarned = True : InPRespCount += 1
                    Next
                    tblQTPEvent.AcceptChanges()
                    qnoun = "_"
                End If

            End If


            ' Words matching number_alphabet_regex get an "A" prefix. The noun is handled before
            ' the verb, so the verb's log line already shows any prefixed noun.
            If Regex.Match(qnoun, number_alphabet_regex).Success Then
                replacement = "A" & qnoun
                UpdateLog("Response table: InPaws rejects alphabetical words that start with numbers, so " & qverb & " " & replacement & " replaces " & qverb & " " & qnoun & ".")
                qnoun = replacement
            End If

            If Regex.Match(qverb, number_alphabet_regex).Success Then
                replacement = "A" & qverb
                UpdateLog("Response table: InPaws rejects alphabetical words that start with numbers, so " & replacement & " " & qnoun & " replaces " & qverb & " " & qnoun & ".")
                qverb = replacement
            End If

            ' Each entry is written as "verb noun: condition logic;", with condition and logic
            ' trimmed and joined by one space.
            QTPFile.WriteLine(vbTab & qverb & " " & qnoun & ": " & Trim(qcondition) & " " & Trim(qlogic) & ";")

        Next

        QTPFile.WriteLine("}")
        QTPFile.WriteLine("")
        UpdateLog("----------------------------------------------")
        QTPFile.WriteLine("PROCESS 1")
        QTPFile.WriteLine("{")
        ' Process 1 rows come from tblQTPStatus. Columns 0 to 2 must hold values, or CStr fails on
        ' DBNull. Column 4 may be DBNull and then gives an empty condition, and column 3 is not
        ' used.
        Dim qgridrow() As DataRow = tblQTPStatus.Select("PAWStatus1or2 = 1")
        For Each gridrow As DataRow In qgridrow
            qverb = CStr(gridrow.Item(0))
            qnoun = CStr(gridrow.Item(1))
            qlogic = CStr(gridrow.Item(2))
            If IsDBNull(gridrow.Item(4)) Then
                qcondition = ""
            Else
                qcondition = CStr(gridrow.Item(4))
            End If
            ' Legality is checked against tblQTPEvent as the RESPONSE pass left it. A verb must
            ' exist as an event verb, and a noun must not be one. Failing words become "_", while
            ' "_" and "*" pass through unchanged. These changes are logged only when boolverbose
            ' is set.
            If tblQTPEvent.Select("QuillEventVerb = '" & qverb & "'").Length = 0 And qverb <> "_" And qverb <> "*" Then
                If boolverbose Then UpdateLog("Process 1 table: replaced illegal verb " & qverb & " with placeholder.")
                qverb = "_"
            End If
            If tblQTPEvent.Select("QuillEventVerb = '" & qnoun & "'").Length > 0 And qnoun <> "_" And qnoun <> "*" Then
                If boolverbose Then UpdateLog("Process 1 table: replaced illegal noun " & qnoun & " with placeholder.")
                qnoun = "_"
            End If

            If Regex.Match(qnoun, number_alphabet_regex).Success Then
                replacement = "A" & qnoun
                UpdateLog("Process 1Response table: InPaws rejects alphabetical words that start with numbers, so " & qverb & " " & replacement & " replaces " & qverb & " " & qnoun & ".")
                qnoun = replacement
            End If
            If Regex.Match(qverb, number_alphabet_regex).Success Then
                replacement = "A" & qverb
                UpdateLog("Process 1Response table: InPaws rejects alphabetical words that start with numbers, so " & replacement & " " & qnoun & " replaces " & qverb & " " & qnoun & ".")
                qverb = replacement
            End If
            QTPFile.WriteLine(vbTab & qverb & " " & qnoun & ": " & Trim(qcondition) & " " & Trim(qlogic) & ";")
        Next
        QTPFile.WriteLine("}")
        QTPFile.WriteLine("")
        UpdateLog("----------------------------------------------")
        QTPFile.WriteLine("PROCESS 2")
        QTPFile.WriteLine("{")
        ' Process 2 follows the Process 1 rules. It also logs every row it writes, whether or not
        ' verbose logging is on.
        qgridrow = tblQTPStatus.Select("PAWStatus1or2 = 2")
        For Each gridrow As DataRow In qgridrow
            qverb = CStr(gridrow.Item(0))
            qnoun = CStr(gridrow.Item(1))
            qlogic = CStr(gridrow.Item(2))
            If IsDBNull(gridrow.Item(4)) Then
                qcondition = ""
            Else
                qcondition = CStr(gridrow.Item(4))
            End If
            If tblQTPEvent.Select("QuillEventVerb = '" & qverb & "'").Length = 0 And qverb <> "_" And qverb <> "*" Then
                If boolverbose Then UpdateLog("Process 2 table: replaced illegal verb " & qverb & " with placeholder.")
                qverb = "_"
            End If
            If tblQTPEvent.Select("QuillEventVerb = '" & qnoun & "'").Length > 0 And qnoun <> "_" And qnoun <> "*" Then
                If boolverbose Then UpdateLog("Process 2 table: replaced illegal noun " & qnoun & " with placeholder.")
                qnoun = "_"
            End If

            If Regex.Match(qnoun, number_alphabet_regex).Success Then
                replacement = "A" & qnoun
                UpdateLog("Process 2Response table: InPaws rejects alphabetical words that start with numbers, so " & qverb & " " & replacement & " replaces " & qverb & " " & qnoun & ".")
                qnoun = replacement
            End If
            If Regex.Match(qverb, number_alphabet_regex).Success Then
                replacement = "A" & qverb
                UpdateLog("Process 2Response table: InPaws rejects alphabetical words that start with numbers, so " & replacement & " " & qnoun & " replaces " & qverb & " " & qnoun & ".")
                qverb = replacement
            End If
            QTPFile.WriteLine(vbTab & qverb & " " & qnoun & ": " & Trim(qcondition) & " " & Trim(qlogic) & ";")
            UpdateLog("Process 2 table: Moved " & qverb & " " & qnoun & ": " & Trim(qcondition) & " " & Trim(qlogic) & " to Process 2")
        Next
        QTPFile.WriteLine("}")
        QTPFile.WriteLine("")
        QTPFile.WriteLine("")
        QTPFile.WriteLine("VOCABULARY")
        QTPFile.WriteLine("{")
        ' Vocabulary rows sharing a word number are merged into one line, but only when they are
        ' adjacent, so the table must be ordered by number. The 9999 starting value makes the
        ' first row open a new group. For example, 14 GET, 14 TAKE, 20 LAMP, with GET an event
        ' verb, gives a VERB 14 line with "GET","TAKE" and a NOUN 20 line with "LAMP".
        Dim nounnumb As Integer = 9999
        Dim currentline = ""
        Dim currentNVverb = "NOUN "
        For Each gridrow As DataRow In tblQTPVocab.Rows
            qwordno = CStr(gridrow.Item(0))
            qword = CStr(gridrow.Item(1))
            If CDbl(qwordno) = nounnumb Then
                currentline = currentline & ",""" & qword & """"
                ' If any synonym in a group is an event verb, the whole pending line switches from
                ' NOUN to VERB, even when an earlier word in the group did not.
                If tblQTPEvent.Select("QuillEventVerb = '" & qword & "'").Length > 0 Then
                    currentNVverb = "VERB "
                    currentline = currentline.Replace(vbTab & "NOUN ", vbTab & currentNVverb)
                End If
            Else
                ' A new number flushes the pending line with its ";" and resets the type to NOUN
                ' before the new group is checked.
                If currentline <> "" Then
                    currentline = currentline & ";"
                    QTPFile.WriteLine(currentline)
                    currentline = ""
                    currentNVverb = "NOUN "
                End If
                If tblQTPEvent.Select("QuillEventVerb = '" & qword & "'").Length > 0 Then
                    currentNVverb = "VERB "
                End If
                currentline = vbTab & currentNVverb & qwordno & ": " & Chr(34) & qword & Chr(34)
                ' Word numbers must be numeric, since CDbl and CInt throw on anything else.
                nounnumb = CInt(qwordno)
            End If

        Next
        ' The last group is only written here. It is skipped when "_" is its only word.
        If qword <> "_" Or currentline.Contains(",") Then
            QTPFile.WriteLine(currentline & ";")
        End If

        QTPFile.WriteLine("}")
        QTPFile.WriteLine("")

        Dim qobjno, qobjloc, qobjdesc, qobjword As String
        qobjno = "" : qobjloc = "" : qobjdesc = "" : qobjword = ""
        For Each gridrow As DataRow In tblQTPObjects.Rows
            qobjno = CStr(gridrow.Item(0)) : qobjloc = CStr(gridrow.Item(1)) : qobjdesc = CStr(gridrow.Item(2)) : qobjword = CStr(gridrow.Item(3))
            ' An object word that is also an event verb is replaced by "_". The "_" word itself is
            ' excluded from this test.
            If tblQTPEvent.Select("QuillEventVerb = '" & qobjword & "' AND QuillEventVerb <> '_' ").Length > 0 Then
                UpdateLog("Removed " & qobjword & " as an object word because it is also defined as a verb.")
                qobjword = "_"
            End If
            ' This pattern matches any word that begins with a digit, since it only anchors at the
            ' start.
            If Regex.Match(qobjword, "^\d{1,4}").Success Then
                UpdateLog("Removed " & qobjword & " as an object word because it starts with a number, which causes an InPaws error.")
                qobjword = "_"
            End If
            ' The reserved location numbers 9999, 9998 and 9997 become the NOTCREATED, CARRIED and
            ' WORN keywords. Any other value is written unchanged.
            If qobjloc = "9999" Then qobjloc = "NOTCREATED"
            If qobjloc = "9998" Then qobjloc = "CARRIED"
            If qobjloc = "9997" Then qobjloc = "WORN"
            QTPFile.WriteLine("OBJECT " & qobjno)
            QTPFile.WriteLine("{")
            QTPFile.WriteLine(vbTab & Chr(34) & qobjdesc & Chr(34) & ";")
            QTPFile.WriteLine(vbTab & "INITIALLYAT " & qobjloc & ";")
            ' Each object gets its word plus a "_" placeholder, and every object is given weight
            ' 1.
            QTPFile.WriteLine(vbTab & "WORDS " & qobjword & " _;")
            QTPFile.WriteLine(vbTab & "WEIGHT 1;")
            QTPFile.WriteLine("}")
            QTPFile.WriteLine("")

        Next

        QTPFile.WriteLine("")
        'FONTS
        QTPFile.WriteLine("CHARACTERS")
        QTPFile.WriteLine("{")

        'Write UDGs
        For i = 0 To udglist.Count - 1 'Write out user defined character codes
            ' Values are written eight per line, each followed by ", ". A full line is flushed
            ' when the next group starts, and the last value writes whatever remains. Ten values
            ' give a line of 8 and a line of 2. Nine values all land on one line, because index 8
            ' is also the last index and takes the final branch. charsetstring starts as Nothing,
            ' which VB concatenation treats as empty.
            If (i Mod 8 = 0) And (i > 0) And (i < (udglist.Count - 1)) Then
                QTPFile.WriteLine(vbTab & charsetstring)
                charsetstring = udglist.Item(i) & ", "

            ElseIf i = udglist.Count - 1 Then
                QTPFile.WriteLine(vbTab & charsetstring & udglist.Item(i) & ", ")
                charsetstring = ""
            Else
                charsetstring = charsetstring & udglist.Item(i) & ", "
            End If
        Next
        ' The charset count line uses the same precedence as the header: 2 if charset 2 applies,
        ' else 1, else 0.
        If charset2list.Count > 0 And boolconvertchar2 Then
            QTPFile.WriteLine(vbTab & "2,")
        ElseIf charset1list.Count > 0 And boolconvertchar1 Then
            QTPFile.WriteLine(vbTab & "1,")
        Else
            QTPFile.WriteLine(vbTab & "0,")
        End If
        ' When both charsets apply, both lists are written. Charset 1 comes before charset 2
        ' normally, and after it when boolReverseFonts is set.
        If charset1list.Count > 0 And boolconvertchar1 And Not boolReverseFonts Then
            charsetstring = ""
            For i = 0 To charset1list.Count - 1 'Write out user defined character codes
                If (i Mod 8 = 0) And (i > 0) And (i < charset1list.Count - 1) Then
                    QTPFile.WriteLine(vbTab & charsetstring)
                    charsetstring = charset1list.Item(i) & ", "

                ElseIf i = charset1list.Count - 1 Then
                    QTPFile.WriteLine(vbTab & charsetstring & charset1list.Item(i) & ", ")
                    charsetstring = ""
                Else
                    charsetstring = charsetstring & charset1list.Item(i) & ", "
                End If
            Next
        End If
        If charset2list.Count > 0 And boolconvertchar2 Then
            charsetstring = ""
            For i = 0 To charset2list.Count - 1 'Write out user defined character codes
                If (i Mod 8 = 0) And (i > 0) And (i < charset2list.Count - 1) Then
                    QTPFile.WriteLine(vbTab & charsetstring)
                    charsetstring = charset2list.Item(i) & ", "

                ElseIf i = charset2list.Count - 1 Then
                    ' The last charset 2 value has no trailing comma, unlike the other lists, unless
                    ' charset 1 follows it.
                    QTPFile.WriteLine(vbTab & charsetstring & charset2list.Item(i) & If(charset1list.Count > 0 And boolconvertchar1 And boolReverseFonts, ", ", ""))
                    charsetstring = ""
                Else
                    charsetstring = charsetstring & charset2list.Item(i) & ", "
                End If
            Next
        End If
        If charset1list.Count > 0 And boolconvertchar1 And boolReverseFonts Then
            charsetstring = ""
            For i = 0 To charset1list.Count - 1 'Write out user defined character codes
                If (i Mod 8 = 0) And (i > 0) And (i < charset1list.Count - 1) Then
                    QTPFile.WriteLine(vbTab & charsetstring)
                    charsetstring = charset1list.Item(i) & ", "

                ElseIf i = charset1list.Count - 1 Then
                    QTPFile.WriteLine(vbTab & charsetstring & charset1list.Item(i) & ", ")
                    charsetstring = ""
                Else
                    charsetstring = charsetstring & charset1list.Item(i) & ", "
                End If
            Next
        End If
        QTPFile.WriteLine("}")
        QTPFile.WriteLine("")
        QTPFile.WriteLine("")

        QTPFile.WriteLine("SYSMESSAGES")
        QTPFile.WriteLine("{")

        ' If system message 30 reads 'Limit reached', messflag is set. Then only messages numbered
        ' below 19 are written, and the QTPFixSysMess setting text is appended in their place.
        qgridrow = tblQTPSysMessages.Select("QuillSysMessageNo=30 and QuillSysMessageDesc = 'Limit reached'")
        Dim messflag As Boolean = False

        If qgridrow.Length > 0 Then
            messflag = True
        End If
        For Each gridrow As DataRow In tblQTPSysMessages.Rows
            qmessid = CStr(gridrow.Item(0))
            qmesscont = CStr(gridrow.Item(1))
            ' And binds tighter than Or, so the test reads (messflag And id < 19) Or Not messflag.
            ' Neither operator short-circuits, so CInt runs on every row, and every message id
            ' must convert to an integer.
            If messflag And CInt(qmessid) < 19 Or Not messflag Then QTPFile.WriteLine(vbTab & qmessid & ": " & Chr(34) & qmesscont & Chr(34) & ";")
        Next
        If messflag Then QTPFile.WriteLine(My.Settings.QTPFixSysMess)
        ' The QTPEnd setting closes the file, and Close flushes everything written so far.
        QTPFile.WriteLine(My.Settings.QTPEnd)
        QTPFile.Close()

        PopGrid(tblQTPStatus, "none") 'stats

        ' A generated file name is shown back in the output box so the next run and DoInPawsNew
        ' use it.
        If txtOutput.Text = "" Then txtOutput.Text = qfilename
        Dim totext As String = ""
        Dim img As MsgBoxStyle = MsgBoxStyle.Information
        ' The warning text and exclamation icon appear only when the RESPONSE pass changed rows.
        ' Truncation and justification counts are added only when they are above zero, and
        ' justifycount comes from elsewhere in the class.
        If userwarned Then img = MsgBoxStyle.Exclamation : totext = My.Application.Info.Title & " had to change " & InPRespCount & " entries in the EVENT table which contained entries used as nouns that are also used as verbs." & vbCrLf & vbCrLf & "Please review the output log and correct any issues in the RESPONSE table in PAWS." & vbCrLf & vbCrLf
        If InPQLocCount > 0 Then totext = totext & "Locations truncated: " & InPQLocCount & vbCrLf & vbCrLf
        If InPQMessageCount > 0 Then totext = totext & "Messages truncated: " & InPQMessageCount & vbCrLf & vbCrLf
        If justifycount > 0 Then totext = totext & "Sentences smart justified: " & justifycount & vbCrLf & vbCrLf
        totext = totext & "Saved output to: " & vbCrLf & vbCrLf & qfilename

        ' The InPaws run is offered only when the AutomateInPaws setting is on and the Adventuron
        ' conversion is off. The "User selected No" note is added after the box closes, so it
        ' appears only in the log.
        If My.Settings.AutomateInPaws And Not boolConvertAdventuron Then
            totext = totext & vbCrLf & vbCrLf & "____________________________________________________" & vbCrLf & vbCrLf & "Do you want to run the output against InPaws now?"
            If MsgBox(totext, img + MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.Yes Then
                txtOutput.Text = qfilename
                DoInPawsNew()
            Else
                totext = totext & vbCrLf & "- User selected No."
            End If
        Else
            MsgBox(totext, img + MsgBoxStyle.OkOnly, My.Application.Info.Title)
        End If

        Dim qLocations, qMessages As Integer
        ' These counts are taken after any top-percent sort, which changes only row order, not row
        ' count. A font value of 0 in the summary means neither charset was applied.
        qLocations = tblQTPLocations.Rows.Count : qMessages = tblQTPMessages.Rows.Count
        UpdateLog("=================================")
        UpdateLog(totext)
        UpdateLog("=================================")
        UpdateLog("Summary:" & vbCrLf & "Locations: " & qLocations & vbCrLf & "Message: " & qMessages & vbCrLf & "Fonts: " & savefont)

    End Sub


End Class
