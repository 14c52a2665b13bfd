Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Conversion"
    Function AdventuronLogic(file As StreamWriter, strLogic As String) As String
        Dim strCode As String = ""
        Dim strReader As String()
        Dim A As String

        ' Runs of spaces are collapsed so Split yields no empty tokens between words.
        strLogic = Regex.Replace(strLogic, " {2,}", " ")
        strReader = strLogic.Split(New String() {" "}, StringSplitOptions.None)

        For x As Integer = 0 To strReader.Length - 1
            ' Numeric tokens are operands. The keyword before them already reads them at x+1 and
            ' x+2, so they are skipped here.
            If IsNumeric(strReader(x)) = False Then
                A = strReader(x)

                Select Case A
                    'verbs
                    Case "GOTO"
                        ' Every keyword reads its operands by position with no bounds check. A
                        ' keyword missing its operand at the end raises IndexOutOfRangeException.
                        strCode &= vbCrLf & vbTab & ": goto ""loc_" & strReader(x + 1) & """;"
                    Case "DESC"
                        strCode &= vbCrLf & vbTab & ": " & "redescribe" & ";"
                    Case "DONE"
                        strCode &= vbCrLf & vbTab & ": " & "done" & ";"
                    Case "LISTOBJ"
                        strCode &= vbCrLf & vbTab & ": " & "inventory" & ";"
                    Case "ANYKEY"
                        strCode &= vbCrLf & vbTab & ": " & "press_any_key" & ";"
                    Case "MESSAGE"
                        strCode &= vbCrLf & vbTab & ": " & "print" & " ref=""" & "mess" & strReader(x + 1) & """;"
                    ' The lowercased keyword is itself the output command, e.g. GET 7 gives get
                    ' "obj7".
                    Case "CREATE", "DESTROY", "DROP", "GET", "WEAR"
                        strCode &= vbCrLf & vbTab & ": " & strReader(x).ToLower & " ""obj" & strReader(x + 1) & """" & ";"
                    Case "REMOVE"
                        strCode &= vbCrLf & vbTab & ": unwear ""obj" & strReader(x + 1) & """;"
                    Case "PAUSE"
                        ' The token is converted to Integer implicitly. A non-numeric token throws
                        ' InvalidCastException.
                        strCode &= vbCrLf & vbTab & ": " & "pause" & " """ & fixpause(strReader(x + 1)) & """;"
                    Case "SWAP"
                        strCode &= vbCrLf & vbTab & ": " & "swap o1 = ""obj" & strReader(x + 1) & """ o2=""obj" & strReader(x + 2) & """" & ";"
                    Case "PLACE"
                        strCode &= vbCrLf & vbTab & ": " & "create ""obj" & strReader(x + 1) & """ target=""loc_" & strReader(x + 2) & """" & ";"
                    Case "LET"
                        strCode &= vbCrLf & vbTab & ": " & "set_integer var = ""flag_" & strReader(x + 1) & """ value=""" & strReader(x + 2) & """" & ";"
                    Case "PLUS"
                        strCode &= vbCrLf & vbTab & ": " & "add var = ""flag_" & strReader(x + 1) & """ value=""" & strReader(x + 2) & """" & ";"
                    Case "MINUS"
                        ' MINUS is emitted as add with a negated value. MINUS 5 3 gives add var =
                        ' "flag_5" value="-3".
                        strCode &= vbCrLf & vbTab & ": " & "add var = ""flag_" & strReader(x + 1) & """ value=""-" & strReader(x + 2) & """" & ";"
                    Case "BEEP"
                        strCode &= vbCrLf & vbTab & ": " & "beep millis = """ & fixbeepduration(strReader(x + 1)) & """ pitch=""" & fixbeeppitch(strReader(x + 2)) & """" & ";"
                    Case "SET"
                        ' A set flag is stored as 255 and a cleared one as 0.
                        strCode &= vbCrLf & vbTab & ": " & "set_integer var = ""flag_" & strReader(x + 1) & """ value=""" & "255" & """" & ";"
                    Case "CLEAR"
                        strCode &= vbCrLf & vbTab & ": " & "set_integer var = ""flag_" & strReader(x + 1) & """ value=""" & "0" & """" & ";"
                    Case "CLS"
                        strCode &= vbCrLf & vbTab & ": " & "clear_screen" & ";"
                    Case "QUIT"
                        strCode &= vbCrLf & vbTab & ": " & "ask_quit" & ";"
                    Case "SAVE", "LOAD", "RAMSAVE", "RAMLOAD", "TURNS"
                        strCode &= vbCrLf & vbTab & ": " & strReader(x).ToLower & ";"
                    Case "OK"
                        strCode &= vbCrLf & vbTab & ": ok_done;"
                    Case "INVEN"
                        strCode &= vbCrLf & vbTab & ": inventory;"
                    Case "END"
                        strCode &= vbCrLf & vbTab & ": end_game;"
                    Case "NEWLINE"
                        strCode &= vbCrLf & vbTab & ": print ""\n"";"
                    Case "SCORE"
                        strCode &= vbCrLf & vbTab & ": gosub ""show_score"";"
                    Case "CHARSET"
                        strCode &= vbCrLf & vbTab & ": gosub ""subfont" & strReader(x + 1) & """;"
                    ' These keywords emit nothing, the same as any unlisted word.
                    Case "ABILITY"
                    Case "AUTOG"
                    Case "AUTOD"
                    Case "AUTOR"
                    Case "AUTOW"
                End Select
            End If
        Next

        Return strCode
    End Function


    Public Function fixpause(intPauseValue As Integer)
            'minimum pause length appears to be fifty
            If intPauseValue < 50 Then
                intPauseValue = 50
            End If

        Return intPauseValue
    End Function

    Public Function fixbeepduration(intbeepduration As Integer)
        'beep duration is too fast, multiply by 10
        intbeepduration = (intbeepduration * 10)
        Return intbeepduration
    End Function

    Public Function fixbeeppitch(intbeeppitch As Integer)
        'frequency range is too large, divide by 2 and subtract 60
        intbeeppitch = (intbeeppitch / 2) - 60
        Return intbeeppitch
    End Function

    Public Function AtGreaterOrLess(stringArray As String(), intcount As Integer) As String
        Dim AtGreaterOrLessString As String = ""
        Dim strWhere As String = ""

        For i As Integer = 0 To stringArray.Length - 1
            If (stringArray(i) = "ATGT") Then
                If strWhere = "" Then
                    ' Each ATGT or ATLT adds a bound on QuillLocNo to the DataTable filter.
                    ' Without either, the empty filter selects every location.
                    strWhere = "QuillLocNo > " & stringArray(i + 1)
                Else
                    strWhere &= "And QuillLocNo > " & stringArray(i + 1)
                End If
            End If
            If (stringArray(i) = "ATLT") Then
                If strWhere = "" Then
                    strWhere = "QuillLocNo < " & stringArray(i + 1)
                Else
                    strWhere &= "And QuillLocNo < " & stringArray(i + 1)
                End If
            End If
        Next

        ' tblQTPLocations must already be filled and have a QuillLocNo column. Item(0) below is
        ' read as the location number.
        Dim rowsToMatch As DataRow() = tblQTPLocations.Select(strWhere)
        Dim LocCount As Integer = tblQTPLocations.Rows.Count
        Dim rowcount As Integer = rowsToMatch.Length

        Dim VerbUsed As String = stringArray(intcount)
        Dim strInvert As String = ""
        ' Inverting pays off when more than half the locations match. Then the shorter complement
        ' list is negated and joined with &&. With 10 locations and 7 matching, the 3 others
        ' become !is_at "locN" && ... for each of them.
        If rowcount > LocCount / 2 Then
            strInvert = "!"

        End If

        strWhere = "QuillLocNo Not In ( "
        For Each row As DataRow In rowsToMatch
            If AtGreaterOrLessString = "" Then
                AtGreaterOrLessString &= strInvert & "is_at ""loc" & row.Item(0) & """"
            Else
                AtGreaterOrLessString &= " && " & strInvert & "is_at ""loc" & row.Item(0) & """"
            End If
            'QuillLocNo IN ( 93, 94, 135 )
            strWhere &= row.Item(0) & ","
            'and change strings from : is_at "loc3" is_at "loc4" ... to: is_at "loc3" && is_at "loc4"
        Next
        ' This drops the trailing comma, giving e.g. QuillLocNo Not In ( 93,94,135 ).
        strWhere = strWhere.Substring(0, strWhere.Length - 1) & " )"
        'now see the amount of rows that match next search
        Dim rows As DataRow() = If(rowcount = 0, rowsToMatch, tblQTPLocations.Select(strWhere))
        Dim rowcount2 As Integer = rows.Length


        'if number is smaller than previous found rows then
        'this is better, inverting is more efficient
        If rowcount2 < rowcount Then
            AtGreaterOrLessString = ""
            For Each row As DataRow In rows
                If AtGreaterOrLessString = "" Then
                    AtGreaterOrLessString &= strInvert & "is_at ""loc" & row.Item(0) & """"
                Else
                    AtGreaterOrLessString &= " && " & strInvert & "is_at ""loc" & row.Item(0) & """"
                End If
            Next
        End If

        ' An un-inverted list means "at any of these", so every && becomes ||. This is safe
        ' because this string holds no other &&. The list is bracketed, e.g. (is_at "loc3" ||
        ' is_at "loc4").
        If strInvert = "" Then
            AtGreaterOrLessString = AtGreaterOrLessString.Replace("&&", "||")
            AtGreaterOrLessString = "(" & AtGreaterOrLessString & ")"
        End If
        Return AtGreaterOrLessString
    End Function


    Public Function buildcode(buildstring As String, stringArray As String(), intcount As Integer, boolcontinue As Boolean) As String
        'this function will check if the flag, start of bracket and operator is preceeded by a predicate opening round bracket and if not, add it
        'same for end bracket, if there no ending opening bracket then add it
        'for the start bracket only add one if the code does not end with ad ending brace
        Dim AtGreaterOrLessString As String = ""
        Dim strPredicate As String = ""
        Dim strContinue As String = ""
        'I need a global nestif counter, for every sort of nestedif
        'I can call the function and use the counter to decide if it is an open or close
        'this will check to see if it is an open of close nested if,
        'no need to process trailing ands for nested ifs
        'first of flag, we need to see if the string is "" or ends with '{ or ')
        'load the strcode value into a sting we can process

        If intcount = 0 Then
            'if we are just staring the statement:
            '1. we need an open round bracket
            If boolcontinue Then
                ' At the first condition a true test opens the if directly. A false one, such as
                ' NOTAT or ABSENT, is negated with "!".
                strPredicate = " :if(" & buildstring & stringArray(intcount + 1) & BuildSuffix(stringArray, intcount)
            Else
                'there should not be any trailing AND .. so we need continue to be false
                'also this is a bracket so we should add an [} bracket
                strPredicate = " :if(!" & buildstring & stringArray(intcount + 1) & BuildSuffix(stringArray, intcount)
            End If
        Else
            'are we part of a predicate
            'if we are part of a predicate we just need to add a &&
            'when boolcontinue is true it means we have clearly determined the operator matches the predicate
            'when boolcontinue is false it means one of two things:
            '1. there is no operator in effect or
            '2. an operator does exist but does not not match the predicate
            'option 2 can only be determined at the end of the line command, but we do not need to decide at this time
            If boolcontinue = True Then
                'we clearly know its part of an existing predicate so no need for brackets
                strPredicate = " && " & buildstring & stringArray(intcount + 1) & BuildSuffix(stringArray, intcount)
            Else
                'we are starting off a block of statements with and or brackets, so we need the round and curly brackets
                'but we do not know if this statement will last beyond the thing we are testing for so:
                'it might have to be...
                ': if(!flag_19z<3){
                'I know how i think I can avoid trialing ands somewhere, so I will handle it here
                'I will check if the opeator is the last condition, and if so not add a &&
                'just need to record it does
                strPredicate = "){ :if(!" & buildstring & stringArray(intcount + 1) & BuildSuffix(stringArray, intcount)
                strPredicate = strPredicate.Replace("!flag", "flag")
                ' nestif counts nested ifs opened. It is never reset in these methods.
                nestif = nestif + 1
            End If
        End If

        'This check is where we will find out about trailing ands 
        'the problem is when there is no operator to specify
        If (stringArray.Length - 2) = intcount Then
            strPredicate = strPredicate + ") {"
        End If

        strContinue = strPredicate

        Return strContinue
    End Function

    Public Function BuildSuffix(ByVal stringArray As String(), intcount As Integer) As String
        ' The default suffix is a closing quote for the quoted names begun in buildstring, e.g.
        ' is_at "loc_5". ATGT and ATLT need none, e.g. location_number() >5.
        Dim AtGreaterOrLessString As String = """"
        If stringArray(intcount) = "ZERO" Then
            AtGreaterOrLessString = "==0"
        End If
        If stringArray(intcount) = "NOTZERO" Then
            AtGreaterOrLessString = "!=0"
        End If
        If stringArray(intcount) = "EQ" Then
            ' The value is two tokens on, after the flag number. "EQ 5 3" gives flag_5==3.
            AtGreaterOrLessString = "==" & stringArray(intcount + 2)
        End If
        If stringArray(intcount) = "LT" Then
            AtGreaterOrLessString = "<" & stringArray(intcount + 2)
        End If
        If stringArray(intcount) = "GT" Then
            AtGreaterOrLessString = ">" & stringArray(intcount + 2)
        End If
        If stringArray(intcount) = "CHANCE" Then
            ' This closes the bracket opened by " chance(", e.g. " chance(50) ".
            AtGreaterOrLessString = ") "
        End If
        If stringArray(intcount) = "ATGT" Or stringArray(intcount) = "ATLT" Then
            AtGreaterOrLessString = ""
        End If
        Return AtGreaterOrLessString

    End Function


    Function AdventuronCondition(file As StreamWriter, strCondition As String) As String
        Dim strCode As String = ""
        Dim strReader As String()
        Dim strTemp As String = ""
        Dim buildstring As String = ""
        Dim A As String
        'because we need to add the brackets and operators later we need to set up re space between condition words

        'first build the condition structure.
        If strCondition = "" Then
            ' Exit Function returns Nothing, not "", for an empty condition.
            Exit Function
        End If
        'all code should have conditions, and at least a round bracket to match the condition
        strCondition = Regex.Replace(strCondition, " {2,}", " ")
        strReader = strCondition.Split(New String() {" "}, StringSplitOptions.None)

        For x As Integer = 0 To strReader.Length() - 1
            If IsNumeric(strReader(x)) = False Then
                A = strReader(x)
                Select Case A
                    'conditions
                    Case "AT"
                        buildstring = buildcode("is_at ""loc_", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "NOTAT"
                        ' The NOT forms and ABSENT pass False, so they come out as negated tests.
                        buildstring = buildcode("is_at ""loc_", strReader, x, False)
                        strCode = strCode & buildstring
                    Case "ATGT"
                        buildstring = buildcode("location_number() >", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "ATLT"
                        buildstring = buildcode("location_number() <", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "PRESENT"
                        buildstring = buildcode("is_present ""obj", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "ABSENT"
                        buildstring = buildcode("is_present ""obj", strReader, x, False)
                        strCode = strCode & buildstring
                    Case "CARRIED"
                        buildstring = buildcode("is_carried ""obj", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "WORN"
                        buildstring = buildcode("is_worn ""obj", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "NOTWORN"
                        buildstring = buildcode("is_worn ""obj", strReader, x, False)
                        strCode = strCode & buildstring
                    Case "NOTCARR"
                        buildstring = buildcode("is_carried ""obj", strReader, x, False)
                        strCode = strCode & buildstring
                    Case "ZERO"
                        buildstring = buildcode("flag_", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "NOTZERO"
                        buildstring = buildcode("flag_", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "EQ", "GT", "LT"
                        buildstring = buildcode("flag_", strReader, x, True)
                        strCode = strCode & buildstring
                    Case "CHANCE"
                        buildstring = buildcode(" chance(", strReader, x, True)
                        strCode = strCode & buildstring
                    Case Else

                End Select
            End If
        Next
        'now clean up eneded if added without nestedif
        If strCode.EndsWith(") {") = False Then
            strCode = strCode & ") {"
        End If
        ' These rewrite flags 1 and 31 into items_carried() and ticks(). Each pattern includes the
        ' operator character, so flag_12< or flag_310= are left untouched.
        strCode = strCode.Replace("flag_1=", "items_carried()=")
        strCode = strCode.Replace("flag_1!", "items_carried()!")
        strCode = strCode.Replace("flag_1<", "items_carried()<")
        strCode = strCode.Replace("flag_1>", "items_carried()>")
        strCode = strCode.Replace("flag_31=", "ticks()=")
        strCode = strCode.Replace("flag_31!", "ticks()!")
        strCode = strCode.Replace("flag_31<", "ticks()<")
        strCode = strCode.Replace("flag_31>", "ticks()>")
        Return strCode
    End Function
#End Region
End Class
