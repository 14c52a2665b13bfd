Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the program through Harness to convert the sample game listing to Adventuron source, then
''' reads the two files it writes: the first holds the declarations (integers, locations, objects,
''' strings) and the second the command handlers and subroutines. The first test checks that names
''' used in the output are declared and spot-checks translated lines. The second test runs four
''' conversions on one form, so option ticks carry over from pass to pass and change both the
''' message text and the output file names.
''' </summary>
Public Class AdventuronTests

    ''' <summary>
    ''' Keeps the first capture group of each match and drops duplicates, so each pattern must wrap
    ''' the name in exactly one group.
    ''' </summary>
    Private Shared Function Names(text As String, pattern As String) As IEnumerable(Of String)
        Return Regex.Matches(text, pattern).Cast(Of Match).Select(Function(m) m.Groups(1).Value).Distinct()
    End Function

    <Fact>
    Public Sub ListingConvertsToAdventuron()
        Using h As New Harness()
            h.Choose("Convert to Adventuron", h.Data("game.txt"))
            Dim a = File.ReadAllText(Path.Combine(h.Folder, "output_avon_a.txt"))
            Dim b = File.ReadAllText(Path.Combine(h.Folder, "output_avon_b.txt"))
            Dim all = a & b
            Assert.Contains("Saved final output to", h.Shown.Single())
            Assert.Contains("start_at = loc_0", a)
            ' Subset passes when the second set (names used anywhere) lies within the first (names
            ' declared), so a reference without a declaration fails the test.
            Assert.Subset(Names(a, "(?m)^(flag_\d+|worn_item_limit) *: integer").ToHashSet(), Names(all, "\b(flag_\d+|worn_item_limit)\b").ToHashSet())
            Assert.Subset(Names(a, "(?m)^(loc_\d+)\t: location").ToHashSet(), Names(all, "\b(loc_\d+)\b").ToHashSet())
            Assert.Subset(Names(a, "(?m)^\t(obj\d+) : ").ToHashSet(), Names(b, """(obj\d+)""").ToHashSet())
            Assert.Subset(Names(a, "(?m)^\t(mess\d+) : string").ToHashSet(), Names(b, "ref=""(mess\d+)""").ToHashSet())
            Assert.Subset(Names(b, "(?m)^ *(\w+) : subroutine").ToHashSet(), Names(all, "gosub ""(\w+)""").ToHashSet())
            Assert.Contains("loc_0" & vbTab & ": location ""You are in the <crater<2>><. A path leads north.<7>>"";", a)
            Assert.Contains("loc_0 , enter_oneway , loc_3", a)
            Assert.Contains("loc_3 , leave_oneway , loc_0", a)
            Assert.Contains("initially_worn = ""true""", a)
            Assert.Matches("obj4 :  object ""A ring"" \r?\n\t\{\r?\n\tstart_at= ""loc_2""", a)
            Assert.Contains("aliases =[ ""EXAM"" ] ua= [ ""EXAM"" ] }", a)
            Assert.Contains(":if(is_at ""loc_0"" && flag_5==0) {", b)
            Assert.Contains(":if(!is_at ""loc_4"") {", b)
            Assert.Contains(":if( chance(50) ) {", b)
            Assert.Contains(": unwear ""obj2"";", b)
            Assert.Contains(": set_integer var = ""flag_13"" value=""255"";", b)
            Assert.Contains(": add var = ""flag_12"" value=""1"";", b)
            Assert.Contains(": set_integer var = ""flag_37"" value = ""4"";", b)
            Assert.Contains(": print {(""You have scored"" + flag_30 + ""%"")};", b)
        End Using
    End Sub

    <Fact>
    Public Sub TextOptionsAndOutputNames()
        Using h As New Harness()
            ' The listing gains a "<,>" inside the lamp message, which the checks expect as "\n"
            ' or a space in mess0, and a second Word 33 line "_", expected as an extra alias of
            ' EXAM.
            Dim listing = h.Data("game.txt", Function(t) t.Replace("      The lamp is lit.", "      The lamp is lit.<,>It glows.").Replace("Word  33: EXAM", "Word  33: EXAM" & vbLf & "7dbd: Word  33: _"))
            Dim outputs = {"chosen_b.txt", "chosen_b.txt", "mygame.paw", "mygame.txt"}
            Dim options = {"", "chkNewLine", "chksingleline", ""}
            Dim expected = {"mess0 : string ""The lamp is lit.\nIt glows."";", "mess0 : string ""The lamp is lit. It glows."";", "mess0 : string ""^n^The lamp is lit.\nIt glows.^m^"";", "mess0 : string ""^n^The lamp is lit.\nIt glows.^m^"";"}
            Dim written = {"chosen_a.txt", "chosen_a.txt", "output_avon_a.txt", "mygame.txt"}
            Dim second = {"chosen_b.txt", "chosen_b.txt", "output_avon_b.txt", "mygame_b.txt"}
            h.Ctl(Of ComboBox)("cmbFunction").Text = "Convert to Adventuron"
            ' Ticks are never undone, so pass 1 runs with no option, pass 2 with chkNewLine, and
            ' passes 3 and 4 with chkNewLine and chksingleline. The output name picks the files:
            ' chosen_b.txt gives chosen_a.txt and chosen_b.txt, mygame.paw gives output_avon_a.txt
            ' and output_avon_b.txt, and mygame.txt gives mygame.txt and mygame_b.txt.
            For i = 0 To 3
                If options(i) <> "" Then h.Tick(options(i))
                h.Ctl(Of TextBox)("txtOutput").Text = Path.Combine(h.Folder, outputs(i))
                h.Choose("Convert to Adventuron", listing)
                Assert.Contains(expected(i), File.ReadAllText(Path.Combine(h.Folder, written(i))))
                Assert.Contains("aliases =[ ""EXAM"", ""_"" ] ua= [ ""EXAM"" ] }", File.ReadAllText(Path.Combine(h.Folder, written(i))))
                Assert.Contains("on_command {", File.ReadAllText(Path.Combine(h.Folder, second(i))))
            Next
        End Using
    End Sub

End Class
