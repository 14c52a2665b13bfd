' Writes the adventure held in the form's tables out as two Adventuron source files. The 'a' file
' gets settings, integer flags, locations, connections, strings, vocabulary, objects and a theme
' carrying the system messages; the 'b' file gets on_command match blocks, score, on_describe and
' on_tick sections. Most fixed text comes from My.Settings templates whose placeholders are
' replaced before writing. Event conditions and actions are turned into text by
' AdventuronCondition and AdventuronLogic, and the shared nestif counter gives the number of extra
' braces closed after each entry before it is reset to zero. An exception while writing ends the
' run with a message box; otherwise a summary is shown and logged.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the 'a' file, derives the 'b' file name from it, writes the 'b' file, then reports.
    ''' Both files are opened for overwrite, so an earlier export at the same path is replaced.
    ''' </summary>
    Public Sub WriteQTAvonOutput()

        Dim strMessageOut As String = ""
        Dim boolVerbNounConflict As Boolean = False
        Dim intTruncatedLocationCount As Integer = 0
        Dim intTruncatedMessageCount As Integer = 0
        Dim intEventChangeCount As Integer = 0
        Dim SWlog As System.IO.StreamWriter
        Dim strFileName As String
        Dim intFontNo As Integer = 0


        If txtOutput.Text = "" Then
            'If the output is blank then save the file to the resource folder
            strFileName = Path.GetDirectoryName(txtPath.Text) & "\" & "output_avon_a.txt"
        Else
            ' A chosen name ending in "_b.txt" is mapped back to its "_a.txt" partner, so choosing
            ' the 'b' file still writes 'a' first; e.g. C:\games\mygame_b.txt becomes
            ' C:\games\mygame_a.txt.
            strFileName = txtOutput.Text
            Dim strFileNameOnly As String
            Dim strPath As String
            strFileNameOnly = Path.GetFileName(strFileName)
            strPath = Path.GetDirectoryName(strFileName)

            strFileNameOnly = strFileNameOnly.Replace("_b.txt", "_a.txt")
            strFileName = strPath & "\" & strFileNameOnly

            ' A ".paw" file chosen as output is not written to; output_avon_a.txt in the same
            ' folder is used instead.
            If strFileNameOnly.ToLower.EndsWith(".paw") Then
                strFileName = strPath & "\" & "output_avon_a.txt"
            End If

        End If

        ' QTAvonStart carries the placeholders YYY (program name and version) and ZZZ (the URL
        ' setting); QTAvonInfo uses ZZZ for name and version only.
        Dim strOutSetings As String = My.Settings.QTAvonStart
        Dim strOptionsFile As String = My.Settings.QTAvonInfo

        strOutSetings = Replace(strOutSetings, "YYY", "Created by " & My.Application.Info.ProductName & " " &
            My.Application.Info.Version.ToString & vbTab & vbTab)

        strOutSetings = Replace(strOutSetings, "ZZZ", My.Settings.URL & vbTab & vbTab)

        strOptionsFile = Replace(strOptionsFile, "ZZZ", My.Application.Info.ProductName & " " &
                My.Application.Info.Version.ToString & vbTab & vbTab)

        Dim PartAScore As String
        Dim Acount As Integer

        Try
            ' False means overwrite rather than append; Encoding.Default is the system's default
            ' code page.
            SWlog = My.Computer.FileSystem.OpenTextFileWriter(strFileName, False, System.Text.Encoding.Default)

            SWlog.WriteLine(strOutSetings)
            SWlog.WriteLine("")
            SWlog.WriteLine(strOptionsFile)
            SWlog.WriteLine("")

            SWlog.WriteLine("##replicate the quill flags using integer variables##")
            SWlog.WriteLine("integers {")

            ' Declares flag_0 through flag_32, 33 integers each limited to 0..255, followed by the
            ' two fixed limit variables.
            For Acount = 0 To 32
                SWlog.WriteLine("flag_" & Acount.ToString & "  : integer default = " & Chr(34) & "0" & Chr(34) & " min=" & Chr(34) & "0" & Chr(34) & " max=" & Chr(34) & "255" & Chr(34) & ";")
            Next
            SWlog.WriteLine("worn_item_limit : integer default = " & Chr(34) & "255" & Chr(34) & " ; // carry item limit (carried + worn)")
            SWlog.WriteLine("flag_37 : integer default = " & Chr(34) & "7" & Chr(34) & " ; // carry item limit")

            SWlog.WriteLine("}")
            SWlog.WriteLine("")
            SWlog.WriteLine(My.Settings.QTABooleans)

            Acount = 0
            ' The field is pointed at a sorted copy, longest description first, so the locations
            ' and connections sections below and any later use of tblQTPLocations follow that
            ' order.
            If chkTopPercent.Checked Then
                tblQTPLocations.DefaultView.Sort = "QuillRoomDescFullLength DESC"
                tblQTPLocations = tblQTPLocations.DefaultView.ToTable
            End If

            SWlog.WriteLine("")
            SWlog.WriteLine()

            SWlog.WriteLine("locations { ")

            For Each myDataRow As DataRow In tblQTPLocations.Rows
                Dim strLocNo As String = myDataRow("QuillLocNo")
                ' Appending an empty string makes a null description come out as empty text
                ' instead of failing the String assignment.
                Dim strLocDesc As String = myDataRow("RoomDescFull") & ""
                SWlog.WriteLine("loc_" & strLocNo & vbTab & ": location " & Chr(34) & strLocDesc & Chr(34) & ";")
                Acount = Acount + 1
            Next
            SWlog.WriteLine("}")
            SWlog.WriteLine("")

            SWlog.WriteLine("connections {")
            SWlog.WriteLine("from, direction, to = [")
            Acount = 0

            ' Connections are grouped by location in the same order as the locations block; every
            ' join is written as a one-way link.
            For Each myDataRow As DataRow In tblQTPLocations.Rows
                Dim strLocNo As String = myDataRow("QuillLocNo")
                Dim strLocDesc As String = myDataRow("RoomDescFull") & ""
                ' The filter matches QuillLocNo as quoted text; column 1 of a join is the
                ' direction passed to expandir and column 2 the destination location number.
                For Each Row In tblQTPJoins.Select("QuillLocNo = '" & strLocNo & "'")
                    SWlog.WriteLine(vbTab & "loc_" & strLocNo & " , " & expandir(Row(1), strLocNo) & "_oneway , loc_" & Row(2))
                Next
            Next
            SWlog.WriteLine("]")
            SWlog.WriteLine("}")
            SWlog.WriteLine("")

            SWlog.WriteLine("strings []")
            SWlog.WriteLine("{")

            ' Column 0 is the message number and column 1 its text, written as mess<number> with
            ' the text unescaped between quotes.
            For Each myDataRow As DataRow In tblQTPMessages.Rows
                Dim strMessNo As String = myDataRow(0)
                Dim strMessage As String = myDataRow(1)

                SWlog.WriteLine(vbTab & "mess" & strMessNo & " : string " & Chr(34) & strMessage & Chr(34) & ";")

            Next

            SWlog.WriteLine("}")
            SWlog.WriteLine("")
            SWlog.WriteLine("")

            SWlog.WriteLine("vocabulary {")
            ' 9999 acts as a "no previous entry" marker so the first vocabulary row always starts
            ' a new entry.
            Dim intOldVoc As Integer = 9999
            Dim strAdventuronLine As String = ""
            Dim strAliases As String = ""
            Dim strNounOrVerb As String = "noun "
            Dim boolConflict As Boolean = False
            Dim strVocabEntry As String

            ' Rows sharing a number are synonyms of one word and are joined only when they are
            ' adjacent in the table. Example in Quill-Avon mode: (10,NORTH),(10,N),(11,GET) writes
            ' `: word { aliases =[ "NORT", "N" ] ua= [ "NORT" ] }` when GET starts the next entry.
            For Each myDataRow As DataRow In tblQTPVocab.Rows
                Dim strVocNo As String = myDataRow(0)
                strVocabEntry = myDataRow(1)

                ' Only the first four letters are kept, e.g. "LANTERN" becomes "LANT".
                If strVocabEntry.Length > 4 Then
                    strVocabEntry = strVocabEntry.Substring(0, 4)
                End If

                ' The number column is read as text and compared numerically, so "010" and 10
                ' count as the same entry.
                If CType(strVocNo, Double) = intOldVoc Then

                    If strAdventuronLine.Contains("aliases") Then

                        If boolQuillAvonVocab Then
                            strAdventuronLine = strAdventuronLine & ", " & Chr(34) & strVocabEntry & Chr(34)
                            ' Only four-letter words enter the ua list; after truncation that
                            ' means words whose original length was four or more.
                            If strVocabEntry.Length >= 4 Then
                                If strAliases = "" Then
                                    strAliases = strAliases & Chr(34) & strVocabEntry & Chr(34)
                                Else
                                    strAliases = strAliases & ", " & Chr(34) & strVocabEntry & Chr(34)
                                End If

                            End If
                        Else
                            strAdventuronLine = strAdventuronLine & ", " & Chr(34) & strVocabEntry & Chr(34)
                        End If

                    End If

                    ' A synonym used as an event verb turns the entry into a verb for the rest of
                    ' the group.
                    Dim drVerbs() As DataRow = tblQTPEvent.Select("QuillEventVerb = '" & strVocabEntry & "'")
                    If drVerbs.Length > 0 Then
                        strNounOrVerb = "verb "
                    End If

                Else

                    ' A new number: the pending entry is flushed first, then the new word starts a
                    ' fresh line.
                    Dim drVerbs() As DataRow = tblQTPEvent.Select("QuillEventVerb = '" & strVocabEntry & "'")

                    If strAdventuronLine <> "" Then
                        ' In the non Quill-Avon form the first word is written without a leading
                        ' quote; a closing quote is added only if the line does not already end in
                        ' one.
                        If Not strAdventuronLine.EndsWith(Chr(34)) Then
                            strAdventuronLine = strAdventuronLine & Chr(34)
                        End If
                        ' ua lists only the four-letter aliases gathered in strAliases; it is left
                        ' empty when there are none.
                        strAdventuronLine = strAdventuronLine & " ] ua= [ " & strAliases & " ] }"
                        SWlog.WriteLine(strAdventuronLine)
                        ' The warning follows the entry it refers to, because boolConflict is set
                        ' after that entry was started and is cleared only after its flush.
                        If boolConflict Then
                            SWlog.WriteLine("## You may need to delete the above entry as Adventuron may class it as a preposition. Adventuron should still process match entries containing the word. ##")
                        End If
                        strAdventuronLine = ""
                        strNounOrVerb = "noun "
                        boolConflict = False
                        strAliases = ""
                    End If

                    If drVerbs.Length > 0 Then
                        strNounOrVerb = "verb "
                    End If

                    ' The Quill-Avon form writes a generic word block; the other form writes noun
                    ' or verb as decided from the first word's event lookup.
                    If boolQuillAvonVocab Then
                        strAdventuronLine = vbTab & " : word { aliases =[ " & Chr(34) & strVocabEntry & Chr(34)
                        If strVocabEntry.Length >= 4 Then
                            strAliases = Chr(34) & strVocabEntry & Chr(34)
                        End If
                    Else
                        strAdventuronLine = vbTab & " : " & strNounOrVerb & "{" & vbNewLine & vbTab & "aliases" & vbTab & "=[" & strVocabEntry
                    End If

                    ' The number is stored so following rows with the same value are treated as
                    ' synonyms.
                    intOldVoc = CType(strVocNo, Integer)

                End If

                ' The four listed words set the warning flag for the current entry and are
                ' reported in the log straight away.
                If strVocabEntry = "IN" OrElse strVocabEntry = "ON" OrElse strVocabEntry = "AT" OrElse strVocabEntry = "TO" Then
                    UpdateLog(strNounOrVerb.ToUpper & " " & strVocabEntry & " may cause a " & Trim(strNounOrVerb) & "/" & "preposition conflict in Adventuron.")
                    boolConflict = True
                End If

            Next

            ' The last entry is never flushed inside the loop, so it is written and closed here,
            ' unless "_" is its only word.
            If strVocabEntry <> "_" Or strAdventuronLine.Contains(",") Then
                SWlog.WriteLine(strAdventuronLine & " ] ua= [ " & strAliases & " ] }")
            End If

            SWlog.WriteLine("}")
            SWlog.WriteLine("")

            SWlog.WriteLine("objects {")

            Dim strObjectNo As String = ""
            Dim strStartLoc As String = ""
            Dim strObjectDesc As String = ""
            Dim strNoun As String = ""
            Dim strObjStartString As String = " object "


            ' Object columns are 0 number, 1 start location, 2 description, 3 noun.
            For Each myDataRow As DataRow In tblQTPObjects.Rows
                Dim strObjectStart As String = ""
                strObjStartString = " object "
                strObjectNo = myDataRow(0)
                strStartLoc = myDataRow(1)
                strObjectDesc = myDataRow(2)
                strNoun = myDataRow(3)

                ' An object listed in tblQTAvonWearObj gets a wearable setting inside its block.
                If tblQTAvonWearObj.Select("QuillObjectNo = " & strObjectNo).Length > 0 Then
                    strObjectStart = "wearable= " & Chr(34) & "true" & Chr(34)
                End If

                ' A noun that is also an event verb is replaced by "_", which below means "no
                ' noun"; "_" itself is never treated as a verb here.
                If tblQTPEvent.Select("QuillEventVerb = '" & strNoun & "' AND QuillEventVerb <> '_' ").Length > 0 Then
                    UpdateLog("Removed " & strNoun & " as an object word because it is also defined as a verb.")
                    strNoun = "_"
                End If

                ' 9999, 9998 and 9997 are start-location codes for not created, carried and worn;
                ' any other value is a location number. A worn object is declared as wearable
                ' instead of object.
                If strStartLoc = "9999" Then
                    strStartLoc = "NOTCREATED"

                End If
                If strStartLoc = "9998" Then
                    strStartLoc = "CARRIED"
                End If
                If strStartLoc = "9997" Then
                    strStartLoc = "WORN"
                    strObjStartString = " wearable "
                End If
                ' An empty description becomes "empty" so the quoted text is never blank.
                If strObjectDesc = "" Then
                    strObjectDesc = "empty"
                End If

                Dim strDesc As String = vbTab & "obj" & strObjectNo & strObjStartString _
                    & Chr(34) & strObjectDesc & Chr(34)
                SWlog.WriteLine(vbTab & "obj" & strObjectNo & " : " & strObjStartString & Chr(34) & strObjectDesc & Chr(34) & " ")

                ' A brace block is opened only when there is a start place, a noun or a wearable
                ' flag to put in it; otherwise the object ends with a semicolon.
                If strNoun <> "_" Or strObjectStart <> "" Or strStartLoc <> "NOTCREATED" Then
                    SWlog.WriteLine(vbTab & "{")
                End If

                ' Not-created objects get no start_at line; carried and worn objects start in the
                ' inventory, and worn ones are also marked wearable and initially worn.
                If IsNumeric(strStartLoc) Then
                    SWlog.WriteLine(vbTab & "start_at= " & Chr(34) & "loc_" & strStartLoc & Chr(34))
                ElseIf strStartLoc = "CARRIED" Then
                    SWlog.WriteLine(vbTab & "start_at= " & Chr(34) & "inventory" & Chr(34))
                ElseIf strStartLoc = "WORN" Then
                    SWlog.WriteLine(vbTab & "start_at= " & Chr(34) & "inventory" & Chr(34))
                    SWlog.WriteLine(vbTab & "wearable= " & Chr(34) & "true" & Chr(34))
                    SWlog.WriteLine(vbTab & "initially_worn = " & Chr(34) & "true" & Chr(34))
                End If

                If strNoun <> "_" Or strObjectStart <> "" Or strStartLoc <> "NOTCREATED" Then
                    If strNoun <> "_" Then
                        SWlog.WriteLine(vbTab & "noun = " & strNoun)
                    End If
                    If strObjectStart <> "" Then
                        SWlog.WriteLine(vbTab & strObjectStart)
                    End If
                    SWlog.WriteLine("}")
                Else
                    ' Example: an object at 9999 with noun "_" and no wear entry is written as its
                    ' header line followed by ";" alone.
                    SWlog.WriteLine(";")
                End If

            Next

            SWlog.WriteLine("}")
            SWlog.WriteLine("")
            SWlog.WriteLine("")


            Dim strSysMessNo1 As String = ""
            Dim strSysMessNo2 As String = ""
            Dim strSysMessDetail As String = ""

            ' Column 0 is the system message number and column 1 its text.
            For Each myDataRow As DataRow In tblQTPSysMessages.Rows
                Dim strSysMessNo As String = myDataRow(0)
                Dim strMessage As String = myDataRow(1)

                ' Messages 21 and 22 are kept for the score template written in the 'b' file.
                If CType(strSysMessNo, Double) = 21.0 Then
                    strSysMessNo1 = strMessage
                End If
                If CType(strSysMessNo, Double) = 22.0 Then
                    strSysMessNo2 = strMessage
                End If

                ' Each lookup row maps the message number to an Adventuron name in column 1; empty
                ' messages are skipped.
                For Each row In tblQTAvonSysLookup.Select("QuillSysMessNo = " & strSysMessNo)
                    If strMessage <> "" Then
                        strSysMessDetail = strSysMessDetail & vbTab & vbTab & row(1) & vbTab & vbTab & "=" & strMessage & vbNewLine
                    End If
                Next

            Next

            ' The block is built only when at least one message was mapped, so an empty theme gets
            ' nothing at "mmm".
            If strSysMessDetail <> "" Then
                strSysMessDetail = vbTab & "system_messages {" & vbNewLine & strSysMessDetail & vbNewLine & "} ##end of sysmessages"
            End If


            ' The message block goes into the sub theme at "mmm", and the sub theme fills both
            ' "xx" and "yy" of the master theme.
            Dim PartAMasterTheme As String = My.Settings.QTAvonMasterTheme
            Dim PartASubTheme As String = My.Settings.QTAvonSubTheme
            PartASubTheme = PartASubTheme.Replace("mmm", strSysMessDetail)
            PartAMasterTheme = PartAMasterTheme.Replace("xx", PartASubTheme)
            PartAMasterTheme = PartAMasterTheme.Replace("yy", PartASubTheme)

            SWlog.WriteLine(PartAMasterTheme)
            SWlog.WriteLine("")

            SWlog.WriteLine(My.Settings.QTAvonSettings)
            SWlog.WriteLine("")
            SWlog.WriteLine("")
            SWlog.WriteLine("## end of 'a' file ##")
            SWlog.WriteLine("")
            SWlog.WriteLine("")

            SWlog.Close()

            ' The 'a' path is recorded here because strFileName is about to be replaced by the 'b'
            ' path.
            strMessageOut = strMessageOut & "Saved initial output to: " & vbNewLine & vbNewLine & strFileName & vbNewLine & vbNewLine

            ' The second file's name comes from the first by swapping "_a." for "_b.". A first
            ' name without "_a." gets "_b" before its extension, so the 'a' output is kept.
            If strFileName.Contains("_a.") Then
                strFileName = strFileName.Replace("_a.", "_b.")
            Else
                strFileName = Path.ChangeExtension(strFileName, Nothing) & "_b" & Path.GetExtension(strFileName)
            End If

            ' A failure opening the second file reaches the Catch with the first file already
            ' closed.
            SWlog = My.Computer.FileSystem.OpenTextFileWriter(strFileName, False, System.Text.Encoding.Default)
            SWlog.WriteLine("##part_b##")
            SWlog.WriteLine("")

            UpdateLog("----------------------------------------------")
            SWlog.WriteLine("on_command {")
            SWlog.WriteLine("")
            SWlog.WriteLine(My.Settings.QTAMatchDiag)

            SWlog.WriteLine("")

            Dim strMatchColumnOne As String = ""
            Dim strMatchColumnTwo As String = ""
            Dim strMatchLogic As String = ""
            Dim strMatchCondition As String = ""


            '*** NOUN * loop here
            For Each myDataRow As DataRow In tblQTPEvent.Select("QuillEventNoun = '*'")

                ' Event columns are 0 verb, 1 noun, 2 action logic, 3 condition. Entries with a
                ' wildcard noun are all written before any other event.
                strMatchColumnOne = myDataRow(0)
                strMatchColumnTwo = myDataRow(1)
                strMatchLogic = myDataRow(2)
                strMatchCondition = myDataRow(3)

                ' The original condition and logic are kept as a ## comment above each generated
                ' match block.
                SWlog.WriteLine(vbTab & "##" & strMatchColumnOne & " " & strMatchColumnTwo & ": " & Trim(strMatchCondition) & " " & Trim(strMatchLogic) & ";##")
                SWlog.WriteLine(vbTab & ": match " & Chr(34) & strMatchColumnOne.ToLower & " " & strMatchColumnTwo.ToLower & Chr(34) & " {")
                ' Condition text comes before logic text so the actions sit inside the condition
                ' block closed just below.
                SWlog.WriteLine(AdventuronCondition(SWlog, Trim(strMatchCondition)))
                SWlog.WriteLine(AdventuronLogic(SWlog, Trim(strMatchLogic)))
                ' An empty condition opens no block, so only the match brace is closed.
                If strMatchCondition <> "" Then
                    SWlog.WriteLine(vbTab & vbTab & "}")
                End If
                SWlog.WriteLine(vbTab & "}")
                ' nestif extra braces are closed, then it is reset so the count does not carry
                ' into the next entry.
                For x As Integer = 1 To nestif
                    SWlog.WriteLine(vbTab & "}")
                Next
                nestif = 0
            Next
            '*** end of NOUN * loop

            For Each myDataRow As DataRow In tblQTPEvent.Select("QuillEventNoun <> '*'", "QuillEventNoun DESC")

                ' The remaining events follow in descending noun order and are written the same
                ' way as the wildcard-noun entries.
                strMatchColumnOne = myDataRow(0)
                strMatchColumnTwo = myDataRow(1)
                strMatchLogic = myDataRow(2)
                strMatchCondition = myDataRow(3)

                SWlog.WriteLine(vbTab & "##" & strMatchColumnOne & " " & strMatchColumnTwo & ": " & Trim(strMatchCondition) & " " & Trim(strMatchLogic) & ";##")
                SWlog.WriteLine(vbTab & ": match " & Chr(34) & strMatchColumnOne.ToLower & " " & strMatchColumnTwo.ToLower & Chr(34) & " {")
                SWlog.WriteLine(AdventuronCondition(SWlog, Trim(strMatchCondition)))
                SWlog.WriteLine(AdventuronLogic(SWlog, Trim(strMatchLogic)))
                If strMatchCondition <> "" Then
                    SWlog.WriteLine(vbTab & vbTab & "}")
                End If
                SWlog.WriteLine(vbTab & "}")
                For x As Integer = 1 To nestif
                    SWlog.WriteLine(vbTab & "}")
                Next
                nestif = 0
            Next


            ' The MimicAbility template is written only for a positive value; "xx" receives the
            ' number.
            Dim intAbility As Integer = GetAbility()
            If intAbility > 0 Then
                Dim PartAAbility As String = My.Settings.MimicAbility
                PartAAbility = PartAAbility.Replace("xx", intAbility)
                SWlog.WriteLine(PartAAbility)
            End If

            SWlog.WriteLine(My.Settings.QTAvonScore)

            SWlog.WriteLine("}")
            SWlog.WriteLine("")


            ' Score text uses system messages 21 and 22 when message 21 was found; if 21 exists
            ' but 22 does not, "YYY" becomes empty text. Without message 21 the defaults "Your
            ' score is: " and "%%." are used.
            PartAScore = My.Settings.QTAvonSub

            If strSysMessNo1 <> "" Then
                PartAScore = PartAScore.Replace("XXX", strSysMessNo1)
                PartAScore = PartAScore.Replace("YYY", strSysMessNo2)
            Else
                PartAScore = PartAScore.Replace("XXX", "Your score is: ")
                PartAScore = PartAScore.Replace("YYY", "%%.")
            End If

            SWlog.WriteLine(PartAScore)
            SWlog.WriteLine("")
            UpdateLog("----------------------------------------------")
            ' on_describe only calls the quill_after_redescribe subroutine; status rows are
            ' written into on_tick below.
            SWlog.WriteLine("on_describe {")
            SWlog.WriteLine("## pawmac moves everything in status to on_tick. amend as needed.##")
            SWlog.WriteLine("")
            SWlog.WriteLine(": gosub " & Chr(34) & "quill_after_redescribe" & Chr(34) & ";")
            SWlog.WriteLine("}")
            SWlog.WriteLine("")


            UpdateLog("----------------------------------------------")

            SWlog.WriteLine(My.Settings.QTAvonPostTick)
            SWlog.WriteLine("")

            ' on_tick starts with a debug call guarded by bool_diagnostics, then the status
            ' entries.
            SWlog.WriteLine("on_tick{")
            SWlog.WriteLine("")
            SWlog.WriteLine("## remove / comment out the following prior to release##")
            SWlog.WriteLine(":if(bool_diagnostics) {")
            SWlog.WriteLine(":gosub " & Chr(34) & "debug_block" & Chr(34) & ";")
            SWlog.WriteLine("}")
            SWlog.WriteLine("")

            For Each myDataRow As DataRow In tblQTPStatus.Rows

                ' Status rows use column 2 as logic and column 4 as condition; a null condition
                ' becomes empty so no condition brace is written.
                strMatchColumnOne = myDataRow(0)
                strMatchColumnTwo = myDataRow(1)
                strMatchLogic = myDataRow(2)
                If IsDBNull(myDataRow(4)) Then
                    strMatchCondition = ""
                Else
                    strMatchCondition = myDataRow(4)
                End If

                ' Status entries get no match wrapper, so only the condition brace and the nestif
                ' braces are closed.
                SWlog.WriteLine(vbTab & "##" & strMatchCondition & " " & strMatchLogic & "##")
                SWlog.WriteLine(AdventuronCondition(SWlog, Trim(strMatchCondition)))
                SWlog.WriteLine(AdventuronLogic(SWlog, Trim(strMatchLogic)))
                If strMatchCondition <> "" Then
                    SWlog.WriteLine(vbTab & vbTab & "}")
                End If
                For x As Integer = 1 To nestif
                    SWlog.WriteLine(vbTab & "}")
                Next
                nestif = 0
            Next
            SWlog.WriteLine("}")
            SWlog.WriteLine("")
            SWlog.Close()
            PopGrid(tblQTPStatus, "none")
        Catch ex As Exception
            ' Any failure while writing either file closes it and ends the method here, so no
            ' summary is shown or logged.
            If SWlog IsNot Nothing Then SWlog.Close()
            MsgBox("Unable to save output due to an error: " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
            Exit Sub
        End Try


        ' At this point strFileName holds the 'b' path, so a blank output box is filled with it;
        ' the next export maps it back to "_a.txt".
        If txtOutput.Text = "" Then
            txtOutput.Text = strFileName
        End If

        Dim msgStyle As MsgBoxStyle

        msgStyle = MsgBoxStyle.Information
        If boolVerbNounConflict = True Then
            msgStyle = MsgBoxStyle.Exclamation
            strMessageOut = My.Application.Info.Title & " had to change " & intEventChangeCount & " entries in the EVENT table which contained entries used as nouns that are also used as verbs." & vbNewLine & vbNewLine & "Please review the output log and correct any issues in the RESPONSE table in PAWS." & vbNewLine & vbNewLine
        End If

        If intTruncatedLocationCount > 0 Then
            strMessageOut = strMessageOut & "Locations truncated: " & intTruncatedLocationCount & vbNewLine & vbNewLine
        End If
        If intTruncatedMessageCount > 0 Then
            strMessageOut = strMessageOut & "Messages truncated: " & intTruncatedMessageCount & vbNewLine & vbNewLine
        End If
        ' justifycount is a form field; its line appears in the summary only when it is above
        ' zero.
        If justifycount > 0 Then
            strMessageOut = strMessageOut & "Sentences smart justified: " & justifycount & vbNewLine & vbNewLine
        End If
        strMessageOut = strMessageOut & "Saved final output to: " & vbNewLine & vbNewLine & strFileName

        MsgBox(strMessageOut, msgStyle, My.Application.Info.Title)

        ' Counts are taken from the current tables, including the sorted copy of the locations if
        ' one was made.
        Dim intLocs As Integer = tblQTPLocations.Rows.Count
        Dim intMessages As Integer = tblQTPMessages.Rows.Count

        UpdateLog("=================================")
        UpdateLog(strMessageOut)
        UpdateLog("=================================")
        UpdateLog("Summary:" & vbNewLine & "Locations: " & intLocs & vbNewLine & "Message: " & intMessages & vbNewLine & "Fonts: " & intFontNo)
    End Sub

    ''' <summary>
    ''' Returns the number that follows the first word of a status logic line containing ABILITY, or
    ''' 0 when none is found.
    ''' </summary>
    Public Function GetAbility() As Integer
        Dim strStatusLogic As String = ""
        Dim intAbility As Integer = 0
        Dim words As String()

        ' When several status rows match, the last one read decides the result.
        For Each row In tblQTPStatus.Select("QuillStatusLogic like '%ABILITY%'")
            strStatusLogic = row(2)
        Next

        ' Splitting on single spaces; e.g. "ABILITY 10 50" gives three words and the result 10. An
        ' empty string gives one word, so the result stays 0.
        words = strStatusLogic.Split(New [String]() {" "}, StringSplitOptions.None)

        If words.Length > 1 Then
            ' The second word is converted implicitly; a non-numeric word throws, and the
            ' exception reaches the caller's Catch.
            intAbility = words(1)
        End If

        Return intAbility
    End Function


End Class
