Imports System.IO
Imports System.Text.RegularExpressions


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Load grid with UnQuill output file
    Public Sub PopulateGrid(filename As String)
        Dim boolWrongVersion As Boolean = False
        Dim strSubtitle As String = ""
        Dim currentlocationnumber, intConnectionNo, intIndex, intLastExitLine As Integer
        Dim strLine, strLocationdescription, strLocationdescriptionfull, prevlocationno, direction, tolocno As String
        Dim datarow As DataRow
        'Clear table datagrid view data source to avoid updates as load grid
        boolMakeMap = True
        tblRooms.Clear()
        tblJoins.Clear()
        startx = 100
        starty = 100
        maxx = 100
        maxy = 100
        intIndex = 0
        intLastExitLine = 0
        'If general options not initialised...initailise with defaults
        If IsNumeric(txtmapinterval.Text) Then
            mapinterval = CInt(txtmapinterval.Text)
        Else
            mapinterval = 150
        End If


        'Read UnQuill file
        Try
            Using oSR As StreamReader = New StreamReader(filename)
                currentlocationnumber = 1
                Do While oSR.EndOfStream = False
                    strLine = oSR.ReadLine.TrimEnd
                    intIndex = intIndex + 1

                    'Extract connections line
                    If strLine.Contains("Connections from") And strLine.Contains(";") Then
                        intConnectionNo = intConnectionNo + 1
                        Dim newarray() As String
                        newarray = strLine.Split(New String() {":"}, System.StringSplitOptions.None)
                        prevlocationno = Trim(Strings.Replace(newarray(1), "Connections from", ""))
                        strLocationdescription = ScrubRoom(newarray(2), False, False)
                        strLocationdescriptionfull = ScrubRoom(newarray(2), True, False)

                        Dim drStart() As DataRow
                        drStart = tblRooms.Select("QuillLocNo = '" & prevlocationno & "'")
                        ' If several rows match, the last one's coordinates are used.
                        For Each dr As DataRow In drStart
                            startx = dr(2)
                            starty = dr(3)
                        Next
                        If drStart.Length = 0 Then

                            'If from and to locations dont exist then we have the very first 2 rooms linked. Reset counters for map
                            If intConnectionNo > 1 Then
                                ' A room with no known position that is not the first connection
                                ' starts a new cluster one interval right of the widest room so
                                ' far, e.g. maxx 400 with interval 150 gives x 550.
                                startx = maxx + mapinterval
                                starty = maxy
                                If startx > maxx Then maxx = startx
                                If starty > maxy Then maxy = starty
                            End If

                            'Check this coord has not already been used
                            Dim drCheck() As DataRow
                            ' On a clash the room moves once, diagonally beyond both maxima; the
                            ' new spot is not checked again.
                            drCheck = tblRooms.Select("Startx = '" & startx & "' and StartY = '" & starty & "'")
                            For Each dr1 As DataRow In drCheck
                                'If already exists update existing row with new location
                                startx = maxx + mapinterval
                                starty = maxy + mapinterval
                            Next

                            datarow = tblRooms.NewRow
                            ' FromLocNo is left empty for the first room of a cluster.
                            datarow(0) = prevlocationno
                            datarow(2) = startx
                            datarow(3) = starty
                            datarow(4) = currentlocationnumber
                            datarow(5) = strLocationdescription
                            datarow(6) = strLocationdescriptionfull

                            tblRooms.Rows.Add(datarow)
                            currentlocationnumber = currentlocationnumber + 1


                            'Update map if first connecting room thats been input
                            maxx = startx
                            maxy = starty
                        End If

                        'Extract to location line
                    ElseIf strLine.Contains("  to ") And strLine.Length > 12 And strLine.Contains(";") Then
                        ' Only destinations of one to three digits are accepted; other "to" lines
                        ' are skipped.
                        If Regex.Match(strLine, "to {1,}[0-9]{1,3} {1,};").Success Then
                            ' Runs of spaces are collapsed so tokens sit at fixed positions. The
                            ' line keeps its leading space, so " N to 12 " splits into "", "N",
                            ' "to", "12", "", giving direction N and destination 12.
                            strLine = System.Text.RegularExpressions.Regex.Replace(strLine, " {2,}", " ")
                            Dim newarray() As String
                            ' Splits only at the first semicolon, so the description may contain
                            ' further semicolons.
                            newarray = Split(strLine, ";", 2, CompareMethod.Text)
                            strLine = newarray(0)
                            strLocationdescription = ScrubRoom(newarray(1), False, False)
                            strLocationdescriptionfull = ScrubRoom(newarray(1), True, False)

                            Dim arrstr() As String
                            arrstr = strLine.Split(New String() {" "}, System.StringSplitOptions.None)
                            If arrstr.Length > 3 Then
                                direction = arrstr(1)

                                tolocno = arrstr(3)

                                'Check if the tolocno exists as a from no (i.e. this location has already been mapped
                                ' so only need to add connecting, i.e. yellow lines, not a new room)
                                Dim drCheckFromNo() As DataRow
                                drCheckFromNo = tblRooms.Select("QuillLocNo = '" & tolocno & "' AND FromLocNo='" & prevlocationno & "'")
                                Dim drCheckToNo() As DataRow
                                drCheckToNo = tblRooms.Select("QuillLocNo = '" & tolocno & "'")

                                'Check if already have a record in the joins table
                                Dim drCheckJoins() As DataRow
                                ' A join in either direction counts as existing, so A to B and B
                                ' to A give a single join.
                                drCheckJoins = tblJoins.Select("(dockindex0id = '" & tolocno & "' AND dockindex1id='" & prevlocationno & "' OR dockindex0id = '" & prevlocationno & "' AND dockindex1id='" & tolocno & "')")

                                If drCheckFromNo.Length = 0 And drCheckJoins.Length = 0 Then


                                    'Update location of start point for finding connecting lines
                                    'Do this only if from and to locations dont exist
                                    UpdateRoomOffset(direction)

                                    'Find records with location coords
                                    Dim drCheck() As DataRow
                                    drCheck = tblRooms.Select("Startx = '" & startx & "' and StartY = '" & starty & "'")

                                    'If tolocno row does not exist then create  (theres a from exit row in the database)
                                    If drCheckToNo.Length = 0 Then
                                        datarow = tblRooms.NewRow
                                        datarow(0) = tolocno
                                        datarow(1) = prevlocationno
                                        datarow(2) = startx
                                        datarow(3) = starty
                                        'Check if this coord has not already been used
                                        For Each dr1 As DataRow In drCheck
                                            'If already exists update existing row with new location
                                            datarow(2) = startx + 10
                                            datarow(3) = starty + 10
                                        Next
                                        datarow(4) = currentlocationnumber
                                        datarow(5) = strLocationdescription
                                        datarow(6) = strLocationdescriptionfull
                                        tblRooms.Rows.Add(datarow)


                                        currentlocationnumber = currentlocationnumber + 1
                                    End If

                                    'Insert record as a join
                                    datarow = tblJoins.NewRow
                                    datarow(0) = prevlocationno
                                    datarow(1) = tolocno
                                    datarow(2) = direction
                                    ' The inverse direction is a side effect of UpdateRoomOffset
                                    ' above, so this must follow that call.
                                    datarow(3) = currentinversedirection
                                    ' Rooms and joins share this counter, so numbers are unique
                                    ' across both tables.
                                    datarow(4) = currentlocationnumber
                                    'shows join on datagrid
                                    datarow(5) = "Y"
                                    tblJoins.Rows.Add(datarow)
                                    currentlocationnumber = currentlocationnumber + 1
                                Else
                                    'If the room exists, has it already been linked
                                    If drCheckJoins.Length > 0 Then
                                        'If already been linked disable it on the map, otherwise it
                                        'will keep relinking them
                                        For Each dr2 As DataRow In drCheckJoins
                                            ' A join met a second time is hidden with "N" rather
                                            ' than duplicated.
                                            dr2(5) = "N"
                                        Next
                                    End If


                                End If
                                ' Remembers the line of the last exit, so only a blank line
                                ' directly after an exit ends a page.
                                intLastExitLine = intIndex
                            End If
                        End If

                        'Check for a blank line as the end of pages
                    ElseIf strLine = "" And intIndex - 1 = intLastExitLine Then
                        If startx > maxx Then maxx = startx
                        If starty > maxy Then maxy = starty

                        'Check if no connections in this page if so exit
                    ElseIf strLine.Contains("Connections from   0:") And Not strLine.Contains(";") Then
                        'This string indicates that this is a Quill UnQuill file without the -TZ parameters
                        boolWrongVersion = True
                        boolvalid = False
                        Exit Do
                    End If


                Loop
            End Using
        Catch ex As Exception
            boolvalid = False
            If booldebug Then strSubtitle = vbCrLf & "PopulateGrid Error:" & vbCrLf & ex.Message.ToString
        End Try

        boolMakeMap = False

        ' boolvalid is only ever cleared in this method, so the grid is updated only if it was
        ' already true before the call.
        If Not boolvalid Then
            If boolWrongVersion Then
                MsgBox("The file " & filename & " is the wrong type of UnQuill file for " & My.Application.Info.Title & "." & vbCrLf & vbCrLf & UnQuillOptionsWarning, MsgBoxStyle.Critical, My.Application.Info.Title)
                Exit Sub
            End If
            MsgBox("Cannot parse " & filename & "." & vbCrLf & vbCrLf & "Is it a valid UnQuill file?" & strSubtitle, MsgBoxStyle.Critical, My.Application.Info.Title)
            Exit Sub
        End If

        'Update grid with values
        updateGrid(intConnectionNo)
    End Sub

    'Load tables with UnPAWS output file
    Public Sub TranslatePawsToQuill(filename As String)
        Dim strSubtitle As String = ""
        Dim strLine As String
        Dim direction, tolocno, fromlocno, fromlocdesc, textline As String
        Dim datarow As DataRow
        Dim boolcompleted As Boolean
        tblPAWJoins.Clear()
        tblPAWRooms.Clear()
        finalPaw.Clear()
        txtPath.Text = filename

        'Read UnPAWS file
        Try
            Using oSR As StreamReader = New StreamReader(filename)
                Do While oSR.EndOfStream = False
                    strLine = oSR.ReadLine.TrimEnd

                    If strLine.StartsWith("Location ") And Not strLine.Contains(":") Then
                        'Paws locations are saved as datatable
                        Dim arrstr() As String
                        arrstr = strLine.Split(New String() {" "}, System.StringSplitOptions.None)
                        fromlocno = Trim(arrstr(arrstr.Length - 1))
                        ' The description is taken from the line after the header. If the file
                        ' ends here, ReadLine returns Nothing, the TrimEnd call throws, and the
                        ' load fails.
                        textline = oSR.ReadLine.TrimEnd
                        fromlocdesc = ScrubRoom(textline, True, False)
                        textline = ScrubRoom(textline, False, False)

                        datarow = tblPAWRooms.NewRow
                        datarow(0) = fromlocno
                        datarow(1) = textline
                        datarow(2) = fromlocdesc
                        tblPAWRooms.Rows.Add(datarow)


                    ElseIf strLine.StartsWith("Location ") And strLine.Contains(":") And Not strLine.Contains("graphics flags: Subroutine") Then
                        'Paws joins are saved as datatable
                        strLine = System.Text.RegularExpressions.Regex.Replace(strLine, " {2,}", " ")
                        Dim arrstr() As String
                        arrstr = strLine.Split(New String() {" "}, System.StringSplitOptions.None)
                        ' The last three tokens are the source number with its colon, the
                        ' direction and the destination, e.g. "Location 5: N 6" gives 5, N and 6.
                        tolocno = arrstr(arrstr.Length - 1) 'Destination
                        direction = arrstr(arrstr.Length - 2)
                        fromlocno = Replace(arrstr(arrstr.Length - 3), ":", "")

                        datarow = tblPAWJoins.NewRow
                        datarow(0) = fromlocno
                        datarow(1) = direction
                        datarow(2) = tolocno
                        tblPAWJoins.Rows.Add(datarow)
                        boolcompleted = False
                        ' Following lines up to a blank one are further exits of the same room,
                        ' written as direction then destination.
                        Do While Not boolcompleted
                            strLine = (oSR.ReadLine & "").TrimEnd
                            If strLine = "" Then
                                boolcompleted = True
                                Exit Do
                            Else
                                strLine = Trim(System.Text.RegularExpressions.Regex.Replace(strLine, " {2,}", " "))
                                arrstr = strLine.Split(New String() {" "}, System.StringSplitOptions.None)
                                tolocno = arrstr(1)
                                direction = arrstr(0)
                                datarow = tblPAWJoins.NewRow
                                datarow(0) = fromlocno
                                datarow(1) = direction
                                datarow(2) = tolocno
                                tblPAWJoins.Rows.Add(datarow)
                            End If
                        Loop
                    End If


                Loop
            End Using


            'Put values in a table as they must be entered into the database appropriately
            'i.e. each entry for a connecting room must be a child row
            For Each rowParent As DataRow In tblPAWRooms.Rows
                ' The relation named here must be defined on the DataSet that holds the rooms
                ' table, or this call throws.
                Dim rowsChilds() As DataRow = rowParent.GetChildRows("PAWRoomsJoins")
                If rowsChilds.Length > 0 Then
                    For Each rowChild As DataRow In rowsChilds
                        finalPaw.Rows.Add(rowParent("QuillLocNo"), rowParent("RoomDesc"), rowChild("CompassDirection"), rowChild("QuillLocTONo"), rowParent("RoomDescFull"))
                    Next
                Else
                    'Add rows that do not have exits
                    finalPaw.Rows.Add(rowParent("QuillLocNo"), rowParent("RoomDesc"), Nothing, Nothing, rowParent("RoomDescFull"))
                End If


            Next
            ' A False return leaves boolvalid as it was.
            If WriteTempPawOutput() Then boolvalid = True

        Catch ex As Exception
            boolvalid = False
            If booldebug Then strSubtitle = vbCrLf & "PopulateGrid Error:" & vbCrLf & ex.Message.ToString
        End Try


        If Not boolvalid Then
            MsgBox("Cannot parse " & filename & "." & vbCrLf & vbCrLf & "Is it a valid UnPAWS file?" & strSubtitle, MsgBoxStyle.Critical, My.Application.Info.Title)
        End If

    End Sub

    'Update current map location with current direction
    Sub UpdateRoomOffset(compasspoint As String)
        'Update start point to be relative to previous location
        Select Case compasspoint
            ' Y grows downward, so north subtracts. Up and down are placed like north and south.
            Case "N"
                starty = starty - mapinterval
                currentinversedirection = "S"
            Case "U"
                starty = starty - mapinterval
                currentinversedirection = "D"
            Case "ASCEN" 'shows a joined room to another page at same coords, do not display
                starty = starty - mapinterval
                currentinversedirection = "DESCE" 'shows a joined room to another page at same coords, do not display
            Case "S"
                starty = starty + mapinterval
                currentinversedirection = "N"
            Case "D"
                starty = starty + mapinterval
                currentinversedirection = "U"
            Case "DESCE" 'shows a joined room to another page at same coords, do not display
                starty = starty + mapinterval
                currentinversedirection = "ASCEN" 'shows a joined room to another page at same coords, do not display
            Case "E"
                startx = startx + mapinterval
                currentinversedirection = "W"
            Case "W"
                startx = startx - mapinterval
                currentinversedirection = "E"
            Case "NW"
                startx = startx - mapinterval
                starty = starty - mapinterval
                currentinversedirection = "SE"
            Case "NE"
                startx = startx + mapinterval
                starty = starty - mapinterval
                currentinversedirection = "SW"
            Case "SE"
                startx = startx + mapinterval
                starty = starty + mapinterval
                currentinversedirection = "NW"
            Case "SW"
                startx = startx - mapinterval
                starty = starty + mapinterval
                currentinversedirection = "NE"
            Case Else
                ' Unknown directions step 20 left and 20 down, and the inverse is the direction
                ' itself.
                startx = startx - 20
                starty = starty + 20
                currentinversedirection = compasspoint
        End Select

        'Check this coord has not already been used, if so update page
        Dim drCheck() As DataRow
        ' Each retry moves another full step in the same direction, so a taken spot pushes the
        ' room further out along that line. With a 150 interval, N from (250,250) tries (250,100)
        ' and then (250,-50).
        drCheck = tblRooms.Select("Startx = '" & startx & "' and StartY = '" & starty & "'")
        If drCheck.Length > 0 Then
            UpdateRoomOffset(compasspoint)
        End If
    End Sub

    'Update current map location with current direction
    Sub NewUpdateRoomOffset(compasspoint As String, ByRef currentxpos As Integer, ByRef currentypos As Integer)
        'Update start point to be relative to previous location
        Select Case compasspoint
            Case "N"
                currentypos = currentypos - mapinterval
                currentinversedirection = "S"
            Case "U"
                currentxpos = currentxpos - mapinterval
                currentinversedirection = "D"
            Case "ASCEN" 'shows a joined room to another page at same coords, do not display
                currentypos = currentypos - mapinterval
                currentinversedirection = "DESCE" 'shows a joined room to another page at same coords, do not display
            Case "S"
                currentypos = currentypos + mapinterval
                currentinversedirection = "N"
            Case "D"
                currentxpos = currentxpos + mapinterval
                currentinversedirection = "U"
            Case "DESCE" 'shows a joined room to another page at same coords, do not display
                currentypos = currentypos + mapinterval
                currentinversedirection = "ASCEN" 'shows a joined room to another page at same coords, do not display
            Case "E"
                currentxpos = currentxpos + mapinterval
                currentinversedirection = "W"
            Case "W"
                currentxpos = currentxpos - mapinterval
                currentinversedirection = "E"
            Case "NW"
                currentxpos = currentxpos - mapinterval
                currentypos = currentypos - mapinterval
                currentinversedirection = "SE"
            Case "NE"
                currentxpos = currentxpos + mapinterval
                currentypos = currentypos - mapinterval
                currentinversedirection = "SW"
            Case "SE"
                currentxpos = currentxpos + mapinterval
                currentypos = currentypos + mapinterval
                currentinversedirection = "NW"
            Case "SW"
                currentxpos = currentxpos - mapinterval
                currentypos = currentypos + mapinterval
                currentinversedirection = "NE"
            Case Else
                currentxpos = currentxpos - 20
                currentypos = currentypos + 20
                currentinversedirection = compasspoint
        End Select

        'Check this coord has not already been used, if so update page
        Dim drCheck() As DataRow
        drCheck = tblRooms.Select("Startx = '" & currentxpos & "' and StartY = '" & currentypos & "'")
        If drCheck.Length > 0 Then
            NewUpdateRoomOffset(compasspoint, currentxpos, currentypos)
        End If
    End Sub

    Function ParsePaw(desc As String, Optional boolIsSys As Boolean = False) As String
        'from https://en.wikipedia.org/wiki/PAWS_(software)
        '   < EOLine >	
        '   {n}	0–7	Print this in ink n (only makes sense if inside a message)
        '   {16}{n}	
        '   	
        '  {17}{n} 0–7	Print this on paper n (only makes sense if inside a message)
        '   {7}	200	Carriage return
        '   {127}	169	© symbol
        '   %1	N/A	Placeholder, used to control the game and system messages

        If cmbFunction.Text <> "Convert to PAW" Then
            desc = ParseAvon(desc, boolIsSys)
            ParsePaw = desc
        Else
            'Convert the text to PAW equilavent
            desc = desc.Replace("\", "\\")
            desc = desc.Replace("{", "\{")
            desc = desc.Replace("^", "\^")

            ' Tags become control codes only after literal braces are escaped, so the braces
            ' inserted here stay unescaped. Only a single digit is accepted, so "<INK=12>" is not
            ' converted here and is dropped by the tag strip below.
            Dim regexstring = "<INK=(?<ink>[0-9])>"
            Dim results = Regex.Matches(desc, regexstring, RegexOptions.IgnoreCase)

            For Each mymatch As Match In results
                Dim intinkcolour As String = mymatch.Groups("ink").Value
                desc = desc.Replace(mymatch.ToString, "{16}{" & intinkcolour & "}")
            Next

            regexstring = "<PAPER=(?<paper>[0-9])>"
            results = Regex.Matches(desc, regexstring, RegexOptions.IgnoreCase)

            For Each mymatch As Match In results
                Dim intpapercolour As String = mymatch.Groups("paper").Value
                desc = desc.Replace(mymatch.ToString, "{17}{" & intpapercolour & "}")
            Next

            ' The doubled form must be replaced before the single one, or "<,><,>" would become
            ' "{7}{7}" instead of one "{7}".
            desc = desc.Replace("<,><,>", "{7}")
            desc = desc.Replace("<,>", "{7}")
            ' These matches are case-sensitive, unlike the INK and PAPER patterns, so "<bright>"
            ' is not converted and is removed by the tag strip below. Each code takes 1 to switch
            ' on and 0 to switch off.
            desc = desc.Replace("<BRIGHT>", "{19}{1}")
            desc = desc.Replace("</BRIGHT>", "{19}{0}")
            'blink
            desc = desc.Replace("<FLASH>", "{18}{1}")
            desc = desc.Replace("<BLINK>", "{18}{1}")
            desc = desc.Replace("</BLINK>", "{18}{0}")
            desc = desc.Replace("</FLASH>", "{18}{0}")
            desc = desc.Replace("<INVERSE>", "{20}{1}")
            desc = desc.Replace("</INVERSE>", "{20}{0}")

            'Removes any htmls tags from text i.e any thing between <> 
            desc = System.Text.RegularExpressions.Regex.Replace(desc, "<.*?>", "")

            ' Quotes are escaped first; a doubled quote then collapses to one escaped quote, e.g.
            ' "" becomes \"\" and then \".
            desc = desc.Replace("""", "\""")
            desc = desc.Replace("\""\""", "\""")
            desc = desc.Trim

            ' Only one leading semicolon is dropped.
            If desc.StartsWith(";") Then
                desc = desc.Substring(1)
            End If

            'Convert any character strings to their character codes
            '%hh; Character whose ASCII code is the hexadecimal value hh
            regexstring = "%(?<hex>[0-9A-F]{2});"

            results = Regex.Matches(desc, regexstring, RegexOptions.IgnoreCase)

            For Each mymatch As Match In results
                Dim strhex As String = mymatch.Groups("hex").Value

                desc = desc.Replace(mymatch.ToString, "{" & Convert.ToInt32(strhex, 16) & "}")
            Next

            desc = desc.Replace("&copy;", "{127}")
            ' Decoded after "&copy;" so that "&amp;copy;" ends as the literal text "&copy;" rather
            ' than "{127}".
            desc = desc.Replace("&amp;", "&")

            desc = desc.Replace("n %1;", "")
            desc = desc.Replace("th%1;", "")

            If chkSmartJustify.Checked Then desc = SmartJustify(desc)
            If chkNewLine.Checked Then
                ' Applies to every "{7}", including those made from "<,>" above, and runs after
                ' SmartJustify.
                desc = desc.Replace("{7}", " ")
                desc = desc.Replace("\n", " ")
            End If

            desc = desc.Trim
            ParsePaw = desc
        End If
    End Function

End Class
