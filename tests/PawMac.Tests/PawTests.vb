Imports System.IO
Imports System.Text.RegularExpressions

Public Class PawTests

    ''' <summary>
    ''' The stub InPaws executable is built for .NET Framework 4.8 under the repository's stubs
    ''' folder; the automation test points the settings at it.
    ''' </summary>
    Private Shared ReadOnly InPaws As String = Path.Combine(Harness.Root, "stubs", "InPaws", "bin", "Debug", "net48", "inpaws.exe")

    Private Shared Function Convert(h As Harness, Optional listing As String = Nothing) As String
        ' With no listing given, the stock game.txt is converted. The result is always read from
        ' output.paw in the harness folder.
        h.Choose("Convert to PAW", If(listing, h.Data("game.txt")))
        Return File.ReadAllText(Path.Combine(h.Folder, "output.paw"))
    End Function

    ''' <summary>Settings that run InPaws, found at the given path, after each conversion.</summary>
    Private Shared Function Automate(inPawsPath As String) As Action(Of Configuration.ApplicationSettingsBase)
        ' The returned action edits the application settings passed to it, switching automation on
        ' and setting the executable's location.
        Return Sub(s)
                   s("AutomateInPaws") = True
                   s("InPawsLocation") = inPawsPath
               End Sub
    End Function

    ''' <summary>The numbers of the CHARACTERS block, the count of fonts among them.</summary>
    Private Shared Function Characters(paw As String) As Integer()
        ' Group 1 is the text between the first "{" after CHARACTERS and the next "}". An absent
        ' block gives an empty string and so no numbers.
        Dim block = Regex.Match(paw, "CHARACTERS\s*\{([^}]*)\}").Groups(1).Value
        ' Fails when two digits are separated only by whitespace, so every number in the block
        ' must be followed by a separator such as a comma.
        Assert.DoesNotMatch("\d\s+\d", block)
        Return Regex.Matches(block, "\d+").Cast(Of Match).Select(Function(m) CInt(m.Value)).ToArray()
    End Function

    <Fact>
    Public Sub ListingConvertsToPaw()
        Using h As New Harness()
            Dim paw = Convert(h)
            Dim order = {"DEFAULTS", "LOCATION 0", "LOCATION 4", "MESSAGES", "RESPONSE", "PROCESS 1", "PROCESS 2", "VOCABULARY", "OBJECT 0", "OBJECT 4", "CHARACTERS", "SYSMESSAGES"}
            ' Sorting the headers by their first position and comparing the result with the given
            ' order proves the sections appear in that order. Each header must end its line, and a
            ' missing header gets -1, sorts first and breaks the match.
            Assert.Equal(order, order.OrderBy(Function(s) paw.IndexOf(s & vbLf)))
            Assert.Contains("CHARSET: 2;", paw)
            Assert.Contains(vbTab & "IN TO 3", paw)
            Assert.Contains(vbTab & "2: ""This is a very long message", paw)
            Assert.Contains("EXAM _:  MESSAGE 1  DONE;", paw)
            Assert.Contains("GET A2ND: AT 2 MESSAGE 1  DONE;", paw)
            Assert.Contains("NOUN 28: ""2ND"",""A2ND"";", paw)
            Assert.Contains("INITIALLYAT WORN;", paw)
            Assert.Contains("INITIALLYAT NOTCREATED;", paw)
            ' The search starts at PROCESS 2, so the CHANCE entry must sit in that table rather
            ' than earlier in the file.
            Assert.Contains("* _: CHANCE 50 ANYKEY;", paw.Substring(paw.IndexOf("PROCESS 2")))
            ' The block holds 280 numbers, then the font count at index 280, then 768 numbers for
            ' each of the two fonts: 280 + 1 + 1536 = 1817.
            Assert.Equal(280 + 1 + 768 * 2, Characters(paw).Length)
            ' The system messages must be numbered 0 through 53, in ascending order, with no gap
            ' or repeat.
            Assert.Equal(Enumerable.Range(0, 54), Regex.Matches(paw.Substring(paw.IndexOf("SYSMESSAGES")), "\t(\d+): ").Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)))
            Assert.EndsWith("}", paw.TrimEnd())
            Assert.Contains("Summary:", File.ReadAllText(Path.Combine(h.Folder, "output.log")))
            Assert.Equal(8, h.Ctl(Of DataGridView)("DataGridView1").Rows.Count)
            Assert.Contains("had to change 1 entries", h.Shown.Single())
        End Using
    End Sub

    <Fact>
    Public Sub EveryObjectAndVocabularyGroupIsWritten()
        Using h As New Harness()
            Dim paw = Convert(h, h.Data("game.txt", Function(t) t.Replace(Space(44) & ";A lamp" & vbLf, "") _
                .Replace("7dc6: Object   4", "7dc5: Object 100 is initially in room   2." & vbLf & Space(44) & ";A box" & vbLf & "7dc6: Object   4") _
                .Replace("named _", "named _" & vbLf & "7dd2: Object 100 named BOX") _
                .Replace("7dba: Word  32: I", "7db9: Word  32: INVE" & vbLf & "7dba: Word  32: I") _
                .Replace("Word  33: EXAM", "Word  33: EXAM" & vbLf & "7dbd: Word  33: _")))
            Assert.Contains("OBJECT 1" & vbLf & "{" & vbLf & vbTab & """A coat"";", paw)
            Assert.Contains("WORDS BOX _;", paw)
            ' Listing words 32 and 33 come out as VERB 34 and 35, each with all its synonyms in
            ' one entry.
            Assert.Contains("VERB 34: ""INVE"",""I"";", paw)
            Assert.Contains("VERB 35: ""EXAM"",""_"";", paw)
        End Using
    End Sub

    <Fact>
    Public Sub InPawsRunsOnTheNewPaw()
        Using h As New Harness(settingsChange:=Automate(InPaws))
            Dim paw = Convert(h)
            ' InPaws runs after the conversion has returned, so the test waits for the message
            ' that mentions the .tap file.
            Assert.True(h.WaitFor(Function() h.Said(".tap file")))
            Dim tap = File.ReadAllBytes(Path.Combine(h.Folder, "output_paw.tap"))
            Assert.Contains("InPaws successfully created the .tap file at", h.Shown.Last())
            Assert.Contains("output_paw.tap", h.Shown.Last())
            Assert.Contains("Resulting file:", h.Log())
            ' A 40-character slice of the PAW text, starting at offset 10, must appear in the tap
            ' bytes read with the default encoding. This ties the tap to this conversion.
            Assert.Contains(paw.Substring(10, 40), Text.Encoding.Default.GetString(tap))
        End Using
    End Sub

    <Fact>
    Public Sub MissingInPawsIsReported()
        Using h As New Harness(settingsChange:=Automate("/nowhere/inpaws.exe"))
            Convert(h)
            Assert.Contains("cannot locate InPaws", h.Shown.Last())
        End Using
    End Sub

    <Fact>
    Public Sub TruncationCutsTextsOrEmptiesTheLongest()
        Using h As New Harness()
            ' With the mode set to Messages, message 2 is cut to "This is a very long" while the
            ' location text "You are in a tunnel." stays whole.
            h.Ctl(Of TextBox)("txtMaxLen").Text = "20.4"
            h.Ctl(Of ComboBox)("cmbTruncate").Text = "Messages"
            Dim paw = Convert(h)
            Assert.Contains(vbTab & "2: ""This is a very long"";", paw)
            Assert.Contains("""You are in a tunnel."";", paw)
            Assert.Contains("Messages truncated: 1", h.Shown.Last())

            ' With chkTopPercent ticked and the mode set to Both, the crater text disappears from
            ' the locations, and messages 2 and 1 become a single space while message 0 is kept.
            h.Tick("chkTopPercent")
            h.Ctl(Of TextBox)("txtMaxLen").Text = "40.4"
            h.Ctl(Of ComboBox)("cmbTruncate").Text = "Both"
            paw = Convert(h)
            ' The substring runs from the first LOCATION header up to MESSAGES, so it covers every
            ' location block and nothing else.
            Assert.DoesNotContain("crater", paw.Substring(paw.IndexOf("LOCATION"), paw.IndexOf("MESSAGES") - paw.IndexOf("LOCATION")))
            Assert.Contains("""You are in a tunnel."";", paw)
            Assert.Contains(vbTab & "2: "" "";" & vbLf & vbTab & "1: "" "";" & vbLf & vbTab & "0: ""The lamp is lit."";", paw)
            Assert.Contains("Locations truncated: 2" & vbCrLf & vbCrLf & "Messages truncated: 2", h.Shown.Last())
        End Using
    End Sub

    <Fact>
    Public Sub FontChoiceSetsFontsAndOrder()
        Using h As New Harness()
            Dim fonts = h.Ctl(Of ComboBox)("cmbfonts")
            ' Each value gives the font count at index 280, the first number of the first font at
            ' 281, and the first number of the second font at 281 + 768, with -1 where the block
            ' is too short. "Both (Reverse)" thus swaps the two fonts that "Both" writes.
            Dim expected = New Dictionary(Of String, Integer()) From {
                {"Both (Reverse)", {2, 64, 128}}, {"Both", {2, 128, 64}}, {"First", {1, 128, -1}}, {"Second", {2, 64, -1}}, {"None", {0, -1, -1}}}
            For Each choice In expected
                fonts.Text = choice.Key
                ' The same harness converts once for each choice; only the font box changes
                ' between runs.
                Dim numbers = Characters(Convert(h))
                Dim seen = {numbers(280), If(numbers.Length > 281, numbers(281), -1), If(numbers.Length > 281 + 768, numbers(281 + 768), -1)}
                Assert.Equal(choice.Value, seen)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub FontMappingAndTextOptionsChangeTheOutput()
        Using h As New Harness()
            h.Ctl(Of ComboBox)("cmbPatchMap").Text = "LET 28 7 = CHARSET 1"
            h.Tick("chkControlCode")
            h.Tick("chkSmartJustify")
            h.Tick("chkVerbose")
            Dim paw = Convert(h, h.Data("game.txt", Function(t) t.Replace(";You are in a tunnel.", ";You crawl along a narrow passage in the rock.<,>Its walls drip with cold water and moss.")))
            ' With the patch map chosen, the output holds CHARSET commands in the process entries.
            Assert.Contains("* _: AT 3 GOTO 0 CHARSET 2;", paw)
            ' The "<,>" in the edited text becomes {7} with chkControlCode. The expected strings
            ' carry a space inside a word ("a nd", "le ads"); "You are in the crater. A path le"
            ' is 32 characters long.
            Assert.Contains("""You crawl along a narrow passage in the rock.{7}Its walls drip with cold water a nd moss."";", paw)
            Assert.Contains("* _: AT 1 CHARSET 1;", paw)
            Assert.Contains("""You are in the crater. A path le ads north."";", paw)
            Assert.Contains("Sentences smart justified:", h.Shown.Last())
            Assert.Contains("Added default LISTOBJ entries.", h.Log())
        End Using
    End Sub

    <Fact>
    Public Sub LimitReachedTakesThePawSystemMessages()
        Using h As New Harness()
            ' Putting "Limit reached" into system message 30 makes the converter use the PAW
            ' system messages, so 18 and 23 take the PAW wording and neither the marker nor the
            ' listing's own "You're not wearing it." is written.
            Dim paw = Convert(h, h.Data("game.txt", Function(t) t.Replace("System message 30:" & vbLf & "      Y", "System message 30:" & vbLf & "      Limit reached")))
            Assert.Contains(vbTab & "18: ""turn"";", paw)
            Assert.Contains(vbTab & "23: ""You are not wearing one of those."";", paw)
            Assert.DoesNotContain("Limit reached", paw)
            Assert.DoesNotContain("You're not wearing it.", paw)
        End Using
    End Sub

    <Fact>
    Public Sub LogIsNamedAfterTheChosenPaw()
        Using h As New Harness()
            Dim games = Directory.CreateDirectory(Path.Combine(h.Folder, "Games")).FullName
            h.Ctl(Of TextBox)("txtOutput").Text = Path.Combine(games, "MyGame.PAW")
            h.Choose("Convert to PAW", h.Data("game.txt"))
            Assert.True(File.Exists(Path.Combine(games, "MyGame.PAW")))
            ' The log takes the chosen PAW file's base name, MyGame.log beside MyGame.PAW, instead
            ' of output.log.
            Assert.Contains("Summary:", File.ReadAllText(Path.Combine(games, "MyGame.log")))
        End Using
    End Sub

End Class
