' Turns the program's raw text into output strings and keeps the form's options and controls in
' step with the chosen task. ParseAvon and ScrubRoom each run a fixed chain of replacements on one
' description or room name, calling AdventuronReplace and, when the check boxes ask for it,
' SmartJustify and SingleLine. Combo box and check box handlers copy the user's choices into
' shared Boolean fields that these methods and the conversion code read later. A dropped file
' starts the unquill run and arms Timer1, which hands the result to Chooser once boolcallchooser
' is raised.
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.IO

Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Each pass works on the output of the one before, so the order matters; boolIsSys only
	''' decides whether SingleLine is applied at the end.
	''' </summary>
	Function ParseAvon(desc As String, Optional boolIsSys As Boolean = False) As String

		' A bright ink is mapped to its index plus 8, so "<INK=2><BRIGHT>" becomes "<INK=10>"
		' before the ink tags are rewritten below.
		Dim pattern As String = "<INK=(?<ink>[0-9])><BRIGHT>|<BRIGHT><INK=(?<ink>[0-9])>"
		Dim result As MatchCollection = Regex.Matches(desc, pattern, RegexOptions.IgnoreCase)
		Dim m As Match
		Dim lastink As Integer = -1
		Dim loopcount As Integer = 0
		For Each m In result
			Dim b As String = m.Groups.Item("ink").Value
			b = CStr(CDbl(b) + 8)
			' String.Replace changes every copy of the matched tag, not just this match.
			desc = desc.Replace(m.ToString, "<INK=" & b & ">")
		Next

		' Each ink tag is turned into a bracket that closes the previous span with its ink, so
		' "<INK=2>red<INK=4>blue" becomes "<red<2>><blue<4>>".
		pattern = "<INK=(?<ink>[0-9]{0,2})>"
		lastink = -1
		loopcount = 0
		result = Regex.Matches(desc, pattern, RegexOptions.IgnoreCase)
		For Each m In result
			Dim b As String = m.Groups.Item("ink").Value
			If loopcount = 0 Then
				' The VB Replace call with count 1 swaps only the first occurrence, which is the
				' tag this match found because earlier ones are already gone.
				desc = Replace(desc, m.ToString, "<", 1, 1)
				If result.Count = 1 Then
					desc = desc & "<" & b & ">>"
				End If
			ElseIf loopcount = result.Count - 1 Then
				desc = Replace(desc, m.ToString, "<" & lastink & ">><", 1, 1)
				desc = desc & "<" & b & ">>"
			Else
				desc = Replace(desc, m.ToString, "<" & lastink & ">><", 1, 1)
			End If
			lastink = CInt(b)
			loopcount = loopcount + 1
		Next

		' Paper tags are removed outright, with no colour carried over.
		pattern = "<PAPER=(?<paper>[0-9])>"
		result = Regex.Matches(desc, pattern, RegexOptions.IgnoreCase)
		For Each m In result
			Dim b As String = m.Groups.Item("paper").Value
			desc = desc.Replace(m.ToString, "")
		Next

		' Longer runs are replaced first so that a run of separators gives a single "\n" and not
		' one per separator.
		desc = desc.Replace("<,><,><,><,>", "\n")
		desc = desc.Replace("<,><,><,>", "\n")
		desc = desc.Replace("<,><,>", "\n")
		desc = desc.Replace("<,>", "\n")

		desc = desc.Replace("<BRIGHT>", "")
		desc = desc.Replace("</BRIGHT>", "")
		desc = desc.Replace("<FLASH>", "")
		desc = desc.Replace("<BLINK>", "")
		desc = desc.Replace("</BLINK>", "")
		desc = desc.Replace("</FLASH>", "")
		desc = desc.Replace("<INVERSE>", "")
		desc = desc.Replace("</INVERSE>", "")

		' Each quote is escaped, then a doubled escaped quote is folded back to one.
		desc = desc.Replace("""", "\""")
		desc = desc.Replace("\""\""", "\""")
		desc = desc.Trim

		If desc.StartsWith(";") Then desc = desc.Substring(1)
		'convert hex codes to decimal values so dee.bas likes them

		pattern = "%(?<hex>[0-9A-F]{2});"
		' A code such as "%41;" becomes "{65}".
		result = Regex.Matches(desc, pattern, RegexOptions.IgnoreCase)
		For Each m In result
			Dim b As String = m.Groups.Item("hex").Value
			desc = desc.Replace(m.ToString, "{" & System.Convert.ToInt32(b, 16) & "}")
		Next

		'symbol for percent is %25% so needs higher priority
		desc = desc.Replace("{37}", "%%")

		'remove any control codes for movable objects
		desc = Regex.Replace(desc, "\{1[3-6][0-9]\}", " ")

		' Collapses the runs of spaces left by the removals above.
		pattern = "[ ]{2,}"
		desc = Regex.Replace(desc, pattern, " ")

		desc = desc.Replace("&copy;", "\u00a9")
		desc = desc.Replace("&amp;", "&")
		desc = desc.Replace("&pound;", "£")

		' Runs after the hex pass, so "{65}" comes out as "{{65}}".
		desc = AdventuronReplace(desc)
		desc = desc.Replace("n %1;", "")
		desc = desc.Replace("th%1;", "")
		desc = desc.Replace("<BR>", "")

		' SingleLine runs after AdventuronReplace, so the "^" characters it adds are not doubled.
		If chkSmartJustify.Checked Then desc = SmartJustify(desc)
		If chksingleline.Checked And Not boolIsSys Then desc = SingleLine(desc)
		If chkNewLine.Checked Then desc = desc.Replace("{7}", " ")
		If chkNewLine.Checked Then desc = desc.Replace("\n", " ")

		Return desc.Trim

	End Function

	''' <summary>
	''' Doubles the characters ^ [ ] { } ~ and ` so each is taken literally, and doubles every lone
	''' backslash.
	''' </summary>
	Function AdventuronReplace(strText As String) As String

		Dim strNewText As String = ""
		strNewText = strText

		strNewText = strNewText.Replace("^", "^^")
		strNewText = strNewText.Replace("[", "[[")
		strNewText = strNewText.Replace("]", "]]")
		strNewText = strNewText.Replace("}", "}}")
		strNewText = strNewText.Replace("{", "{{")

		' A backslash that starts "\"" or "\n" is kept single, since those are escapes already
		' written by the callers.
		Dim i As Integer = strNewText.IndexOf("\")
		Dim ix As Integer
		Dim ix2 As Integer

		While Not (i = -1)
			ix = strNewText.IndexOf("\", i)
			ix2 = strNewText.IndexOf("\""", i)
			Dim ix3 As Integer
			ix3 = strNewText.IndexOf("\n", i)
			' ix equals i here, so comparing it with ix2 and ix3 tests whether this backslash
			' begins a quote or newline escape; a backslash at index 0 is left as it is.
			If ix > 0 And ix <> ix2 And ix <> ix3 Then
				strNewText = strNewText.Remove(ix, 1)
				' After the swap i is moved on so the next search starts past both backslashes;
				' "a\b" becomes "a\\b" and the search from index 3 ends the loop.
				strNewText = strNewText.Insert(ix, "\\")
				i = i + 1
			End If
			i = strNewText.IndexOf("\", i + 1)

		End While

		strNewText = strNewText.Replace("~", "~~")
		strNewText = strNewText.Replace("`", "``")
		Return strNewText
	End Function

	''' <summary>
	''' The prefix comes from the application settings and is placed before the text, with the
	''' marker "^m^" after it.
	''' </summary>
	Function SingleLine(strDesc As String) As String
		strDesc = My.Settings.QTASingleLine & strDesc & "^m^"
		Return strDesc
	End Function

	''' <summary>
	''' Measures a plain copy of the text against 32-column rows and splits any word that crosses a
	''' row edge, copying that split into the formatted text, which is then returned.
	''' </summary>
	Function SmartJustify(strDesc As String) As String

		Dim OldDesc As String = strDesc
		Dim newDesc As String = OldDesc
		Dim pattern As String
		Dim result As MatchCollection
		Dim m As Match

		Try
			'store version of description with formatting codes
			'clumsy regex patterns don't process formatting codes elegantly

			strDesc = strDesc.Replace("{7}", Chr(13) & Chr(10))
			' Both line-break forms become CRLF so the split below sees one line per row.
			strDesc = strDesc.Replace("\n", Chr(13) & Chr(10))

			strDesc = strDesc.Replace("\""", """")

			' Codes in braces and, with boolConvertAdventuron set, ink brackets are removed so
			' only printed characters count toward the 32.
			strDesc = Regex.Replace(strDesc, "\{[0-9]{1,3}\}", "")

			If boolConvertAdventuron Then
				strDesc = Regex.Replace(strDesc, "<[0-9]>", "")
				strDesc = Regex.Replace(strDesc, "<", "")
				strDesc = Regex.Replace(strDesc, ">", "")
			End If

			Dim sptext() As String
			sptext = strDesc.Split(New String() {Chr(13) & Chr(10)}, StringSplitOptions.None)
			Dim strchar As String = ""
			Dim intMaxChars As Integer = 32

			'check each line in turn
			'a single word could itself exceed 32 chars, which is not handled here
			For Each st As String In sptext
				intMaxChars = 32
				If st.Length > 32 Then
					' For each row edge: "abcdefghijklmnopqrstuvwxyza window sill" has "d" at
					' column 32, so "window" becomes "wind ow".
					While intMaxChars <= st.Length
						strchar = st.Substring(intMaxChars - 1, 1)
						If strchar <> " " And strchar <> "." Then
							st = st.Insert(intMaxChars, " ")
							' InStr and InStrRev are 1-based; int1 is the next space after the
							' inserted one and instrrevint the space before the word, so the
							' Substring starting at instrrevint begins with the word's first
							' letter.
							Dim int1 As Integer = InStr(intMaxChars + 2, st, " ")
							If int1 = 0 Then int1 = st.Length
							Dim instrrevint As Integer = InStrRev(st, " ", intMaxChars - 1)
							Dim mystring As String = st.Substring(instrrevint, (int1 - instrrevint) - 1)
							Dim mystringtrimmed As String = Replace(mystring, " ", "")
							' Every copy of the whole word in the formatted text gets the space,
							' not just the one on this row.
							newDesc = newDesc.Replace(mystringtrimmed, mystring)
							justifycount += 1
							' Counts the inserted space so the next row edge, 32 further on, stays
							' aligned.
							intMaxChars += 1
						End If
						intMaxChars += 32
					End While
				End If
			Next

		Catch
			' Any exception returns the text unchanged, and the period spacing below is skipped.
			Return OldDesc
		End Try

		'spaces need a bit more work, let's do single spaces only
		pattern = "\.(?<nextchar>[A-Za-z])"
		result = Regex.Matches(newDesc, pattern, RegexOptions.IgnoreCase)

		For Each m In result
			Dim nextchar As String = m.Groups.Item("nextchar").Value
			newDesc = newDesc.Replace(m.ToString, ". " & nextchar)
		Next

		pattern = "[ ]{2,}"
		newDesc = Regex.Replace(newDesc, pattern, " ")

		' Repairs a quote escape split by an inserted space, turning "\ "" into " \"".
		newDesc = newDesc.Replace("\ """, " \""")
		Return newDesc

	End Function

	''' <summary>
	''' Reduces room text to a short plain name: by default it is cut at the first period and at
	''' maxScrubRoomlength, and booldisplayfull keeps the whole text.
	''' </summary>
	Function ScrubRoom(desc As String, Optional booldisplayfull As Boolean = False, Optional boolLeavePunct As Boolean = False) As String

		desc = desc.Replace("n %1;", "")
		desc = desc.Replace("th%1;", "")

		' Outside map making, backslash, brace and caret are escaped with a backslash.
		If Not boolMakeMap Then
			desc = desc.Replace("\", "\\")
			desc = desc.Replace("{", "\{")
			desc = desc.Replace("^", "\^")
		End If

		desc = Trim(desc)

		desc = Regex.Replace(desc, "\{[0-9]{1,3}\}", "")

		' The separator tokens become "\n" for boolConvertAdventuron, a space for map making, and
		' "{7}" otherwise.
		If boolConvertAdventuron Then
			desc = desc.Replace("<,><,><,><,>", "\n")
			desc = desc.Replace("<,><,><,>", "\n")
			desc = desc.Replace("<,><,>", "\n")
			desc = desc.Replace("<,>", "\n")
			desc = AdventuronReplace(desc)
		ElseIf boolMakeMap Then
			desc = desc.Replace("<,><,>", " ")
			desc = desc.Replace("<,>", " ")
		Else
			desc = desc.Replace("<,><,>", "{7}")
			desc = desc.Replace("<,>", "{7}")
		End If

		'remove avon ink and paper codes
		desc = Regex.Replace(desc, "<.*?>", "")

		'remove any flag symbols
		desc = Regex.Replace(desc, "%.*?;", "")


		If desc.StartsWith(";") Then desc = desc.Substring(1)
		'remove crap characters and symbols
		Dim outputString As New System.Text.StringBuilder
		' Without boolLeavePunct every symbol and every punctuation mark except the period is
		' dropped; with it, quotes are escaped the same way ParseAvon does.
		If boolLeavePunct = False Then
			For Each c In desc
				If Not Char.IsSymbol(c) Then
					If Char.IsPunctuation(c) And c <> "." Then
						Continue For
					End If
					outputString.Append(c)
				End If
			Next
			desc = outputString.ToString.Trim
		Else
			desc = Regex.Replace(desc, """""", """ """)
			desc = Regex.Replace(desc, """", "\""")
			desc = Regex.Replace(desc, "\""\""", "\""")
		End If
		'truncate room name at first full stop, unless displaying in full
		If desc.Contains(".") And Not booldisplayfull Then desc = desc.Substring(0, desc.IndexOf("."))

		'truncate room name at max chars, unless displaying in full
		If desc.Length > Me.maxScrubRoomlength And Not booldisplayfull Then desc = desc.Substring(0, Me.maxScrubRoomlength)

		If chkSmartJustify.Checked Then desc = SmartJustify(desc)
		If chkNewLine.Checked Then desc = desc.Replace("{7}", " ")
		If chkNewLine.Checked Then desc = desc.Replace("\n", " ")

		Return desc.Trim
	End Function

	Sub updateGrid(lines As Integer)
		'display table in grid
		tblRooms.DefaultView.Sort = "QuillLocNo ASC"
		tblRooms = tblRooms.DefaultView.ToTable
		DataGridView1.DataSource = tblRooms
		DataGridView1.AutoResizeColumns()
		'resize columns

		DataGridView1.Columns(0).Width = 50
		DataGridView1.Columns(1).Width = 50
		DataGridView1.Columns(2).Width = 50
		DataGridView1.Columns(3).Width = 50
		DataGridView1.Columns(6).Width = 400

		DataGridView1.Columns(4).Visible = False
		DataGridView1.Columns(5).Visible = False

	End Sub

	''' <summary>
	''' The "none" default skips sorting, and the sorted copy lives only in the grid, not in the
	''' caller's table.
	''' </summary>
	Public Sub PopGrid(tblDisplay As DataTable, Optional sortcolumn As String = "none")
		'display table in grid
		If sortcolumn <> "none" Then
			tblDisplay.DefaultView.Sort = sortcolumn & " ASC"
			tblDisplay = tblDisplay.DefaultView.ToTable
		End If
		DataGridView1.DataSource = tblDisplay
		DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCellsExceptHeader
		DataGridView1.AutoResizeColumns()
	End Sub

	Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click

		Dim tmpForm2 As New Form2
		tmpForm2.ShowDialog()


	End Sub

	''' <summary>
	''' Two modes come from the function text: map making, and boolConvertAdventuron for the convert
	''' option; the second block runs last and overrides what the first set.
	''' </summary>
	Private Sub cmbFunction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFunction.SelectedIndexChanged


		'if mapmaking then restrict Dead only and don't show charset or locations chkboxes
		Dim boolmapmaking As Boolean
		If cmbFunction.Text = "Create Map File" Then
			boolmapmaking = True
			chkLegacy.Text = "Use legacy mapping"
			lbllegacy.Text = "(if final map isn't to your liking)"
			gap1.Text = "Gap between rooms"
			gap2.Text = "(150 recommended)"
			gap1.Left = 361
			gap2.Left = 361
			Button1.Text = "Get UnQuill / UnPaws Output"
			chkNewLine.Visible = Not boolmapmaking
			chksingleline.Visible = Not boolmapmaking

		Else
			boolmapmaking = False
			chkControlCode.Text = "Remove control codes"
			lbllegacy.Text = "(Strip ink and paper commands from text)"
			gap1.Text = "Truncate <choose below> after X chars (try 200 first, then reduce)"
			gap2.Text = "(Useful if you're getting out of memory errors from InPaws)"
			gap1.Left = 426
			gap2.Left = 426
			Button1.Text = "Get UnQuill Output"
			chklog.Checked = True
		End If

		chkTopPercent.Visible = Not boolmapmaking
		chkDead.Visible = boolmapmaking
		lblDead.Visible = boolmapmaking
		chkLegacy.Visible = boolmapmaking

		chkControlCode.Visible = Not boolmapmaking
		txtmapinterval.Visible = boolmapmaking
		txtMaxLen.Visible = Not boolmapmaking
		txtOutput.Text = ""
		chklog.Visible = Not boolmapmaking
		chkVerbose.Visible = Not boolmapmaking
		cmbfonts.Visible = Not boolmapmaking
		chkSmartJustify.Visible = Not boolmapmaking
		cmbTruncate.Visible = Not boolmapmaking
		lblTruncate.Visible = Not boolmapmaking
		lblFonts.Visible = Not boolmapmaking
		cmbPatchMap.Visible = Not boolmapmaking
		lblPatchMap.Visible = Not boolmapmaking
		' Setting the index fires cmbfonts_SelectedIndexChanged when the index changes, which
		' resets the font flags to the first entry.
		If cmbfonts.Items.Count > 0 Then cmbfonts.SelectedIndex = 0

		If cmbFunction.Text = "Convert to Adventuron" Then
			boolConvertAdventuron = True
			' boolmapmaking is False here, so these controls are disabled and the font picker is
			' hidden, while both line options are shown.
			cmbfonts.Enabled = boolmapmaking
			cmbTruncate.Enabled = boolmapmaking
			cmbPatchMap.Enabled = boolmapmaking
			chkTopPercent.Enabled = boolmapmaking
			txtMaxLen.Enabled = boolmapmaking
			cmbfonts.Visible = boolmapmaking
			lblFonts.Visible = boolmapmaking
			chkNewLine.Visible = True
			chksingleline.Visible = True
			chklog.Checked = False
		Else
			boolConvertAdventuron = False
			cmbfonts.Enabled = Not boolmapmaking
			cmbTruncate.Enabled = Not boolmapmaking
			cmbPatchMap.Enabled = Not boolmapmaking
			chkTopPercent.Enabled = Not boolmapmaking
			txtMaxLen.Enabled = Not boolmapmaking
			chkNewLine.Visible = False
			chksingleline.Visible = False
		End If


	End Sub

	Private Sub cmbfonts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbfonts.SelectedIndexChanged

		' Reset first so only "Both (Reverse)" leaves the reverse flag on.
		boolReverseFonts = False
		If cmbfonts.Text = "Both" Then
			boolconvertchar1 = True
			boolconvertchar2 = True
		ElseIf cmbfonts.Text = "Both (Reverse)" Then
			boolconvertchar1 = True
			boolconvertchar2 = True
			boolReverseFonts = True
		ElseIf cmbfonts.Text = "First" Then
			boolconvertchar1 = True
			boolconvertchar2 = False
		ElseIf cmbfonts.Text = "Second" Then
			boolconvertchar1 = False
			boolconvertchar2 = True
		Else
			boolconvertchar1 = False
			boolconvertchar2 = False
		End If

	End Sub

	Private Sub cmbTruncate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTruncate.SelectedIndexChanged

		' Any other text leaves both truncate flags as they were.
		If cmbTruncate.Text = "Both" Then
			booltruncateLocations = True
			booltruncateMessages = True
		ElseIf cmbTruncate.Text = "Locations" Then
			booltruncateLocations = True
			booltruncateMessages = False
		ElseIf cmbTruncate.Text = "Messages" Then
			booltruncateLocations = False
			booltruncateMessages = True
		End If

	End Sub

	Private Sub chkTopPercent_CheckedChanged(sender As Object, e As EventArgs) Handles chkTopPercent.CheckedChanged
		If chkTopPercent.Checked Then
			gap1.Text = "Enter percentage of longest locations / messages to truncate"
			gap2.Text = "Enter as a number, max 100. Omit the % sign"
		Else
			gap1.Text = "Truncate <choose below> after X chars (try 200 first, then reduce)"
			gap2.Text = "(Useful if you're getting out of memory errors from InPaws)"
		End If
	End Sub


	Private Sub cmbPatchMap_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPatchMap.SelectedIndexChanged
		' The two flags are set as an exclusive pair; any other text leaves them unchanged.
		If cmbPatchMap.Text = "LET 28 8 = CHARSET 1" Then
			boolConvert287toCharset2 = True
			boolConvert287toCharset1 = False
		ElseIf cmbPatchMap.Text = "LET 28 7 = CHARSET 1" Then
			boolConvert287toCharset1 = True
			boolConvert287toCharset2 = False
		End If
	End Sub

	Private Sub chkVerbose_CheckedChanged(sender As Object, e As EventArgs) Handles chkVerbose.CheckedChanged
		If chkVerbose.Checked Then boolverbose = True Else boolverbose = False
	End Sub

	Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
		Dim tmpfrmSettings As New frmSettings
		tmpfrmSettings.ShowDialog()

	End Sub

	Private Sub chksingleline_CheckedChanged(sender As Object, e As EventArgs) Handles chksingleline.CheckedChanged
		' The two line options exclude each other; unchecking one does nothing, so the handlers do
		' not loop.
		If chksingleline.Checked Then
			chkNewLine.Checked = False
		End If
	End Sub

	Private Sub chkNewLine_CheckedChanged(sender As Object, e As EventArgs) Handles chkNewLine.CheckedChanged
		If chkNewLine.Checked Then
			chksingleline.Checked = False
		End If
	End Sub

	'drop an sna file into form to start DoUnQuill process
	Private Sub Form1_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop

		Dim filenames() As String
		filenames = e.Data.GetData(DataFormats.FileDrop)
		' Each dropped file is checked and confirmed on its own, with a case-insensitive ".sna"
		' test.
		For Each filename In filenames
			If filename.ToLower.EndsWith(".sna") Then
				Dim ans As Integer

				ans = MsgBox("Do you want to UnQuill" & vbCrLf & vbCrLf & filename & "?", vbYesNo + vbQuestion, "UnQuill?")
				If ans = vbYes Then
					snaName = IO.Path.GetFileNameWithoutExtension(filename)
					txtPath.Text = filename
					' The timer is started before the run so that its tick can pass the result on
					' to Chooser once boolcallchooser is set.
					Timer1.Enabled = True
					DoUnQuillNew()
				Else
					UpdateLog("UnQuill cancelled by user.")
				End If
			Else
				MsgBox("UnQuill needs an .sna file to work.", vbExclamation + vbOKOnly, "UnQuill cancelled.")
				UpdateLog("UnQuill cancelled - invalid file type.")
			End If

		Next

	End Sub

	'drag over form
	Private Sub Form1_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter

		If e.Data.GetDataPresent(DataFormats.FileDrop) Then
			' Only file drops get the Copy effect; other data keeps no effect and the drop is
			' refused.
			e.Effect = DragDropEffects.Copy
		End If
	End Sub

	Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
		' Each tick does nothing until boolcallchooser is set; the output text then moves into
		' txtPath and the timer stops, so Chooser runs once.
		If boolcallchooser Then
			txtPath.Text = txtOutput.Text
			txtOutput.Text = ""
			boolcallchooser = False
			Timer1.Enabled = False
			Chooser()
		End If
	End Sub

	Public Sub PhoneHome()
		Dim appVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
		' The file name and location 0 text are URL-escaped before going into the query string.
		Dim strDetails As String = "?ver=" & appVersion.ToString & "&sna=" + Uri.EscapeDataString(snaName) & "&loc0=" & Uri.EscapeDataString(LocationZeroText)

		Dim myString As String = "PawMac was unable to process this UnQuill file." _
					& vbCrLf & vbCrLf & "Can the app send" _
					& vbCrLf & vbCrLf & "-current PawMac version" _
					& vbCrLf & "-name of any .sna file" _
					& vbCrLf & "-location 0 text" _
					& vbCrLf & vbCrLf & "back to our servers so we can fix PawMac?"
		Dim ans As Integer
		ans = MsgBox(myString, vbYesNo + vbInformation, "PawMac Error")

		' Nothing is sent unless the user answers Yes.
		If Not ans = vbYes Then
			UpdateLog("No data sent.")
		Else
			Dim handle As New Net.WebClient
			Try
				' The query is appended to the URL from the settings; any exception is caught and
				' ignored, so a failed request writes nothing to the log.
				myString = handle.DownloadString(My.Settings.phonehomeurl & strDetails)
				If myString.Contains("OK") Then UpdateLog("Data received.Thanks.")
			Catch ex As Exception
			End Try
		End If
	End Sub

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			' The designer's component container is released only when disposing from code, and
			' the base Dispose always runs.
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

End Class
