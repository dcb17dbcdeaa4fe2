' Interprets one script command that builds a text result from the loaded recording and then
' either hands it to Do_Write or stores its numeric value in ALVAREL.UserVars. The command is
' normalized and split into words. The code decides whether the second word is a source keyword or
' a target name, takes the source keyword into s3 and its argument into sa, and finds the
' destination from a "to" word. One large Select Case then fills ResultText from ALVAREL, zCursor
' and zData, or from expression helpers, with "." meaning nothing was found. A final block routes
' ResultText to a kNN user constant, to the spreadsheet or clipboard, or to a user variable chosen
' by index.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module Module1

    ''' <summary>
    ''' Returns True once ResultText has been stored or passed on, and False on a bad destination, a
    ''' bad kNN index, a missing instrument or parameter, or any exception.
    ''' </summary>
    Function Interpret_WriteStuff(ByVal a As String) As Boolean
        ' Write to spreadsheet or to a user variable or constant
        '
        Dim sa, ResultText, col1 As String
        ' indxvar is the UserVars slot for a user_constant or user_variable destination and is
        ' always clamped to 1..50 before use; DateTimeFormat is a code passed on to
        ' GetSampleDateAndTime.
        Dim i, j, k, m, n, p1, p2, indxvar, DateTimeFormat, selend As Integer
        Dim spr, goodvar As Boolean
        Dim s1, s2, s3, s4, s5 As String
        Dim s6, q1, ba As String
        Dim insoon, insoonfound As Boolean
        Dim dest As String
        Dim paramindx As Integer
        Dim fromsamp, tosamp As Integer

        Dim onechar, FormatWord As String
        Dim argc As Integer

        ' "." is the placeholder result for every lookup that finds nothing; stored into a user
        ' constant it becomes Val(".") = 0.
        ResultText = "."
        sa = ""

        ' Starting at False means each early Exit Function below reports failure without writing
        ' anything.
        Interpret_WriteStuff = False

        Try

            ' Tabs become spaces and " = " is removed, so "k01 = general 2" splits exactly like
            ' "k01 general 2".
            a = Replace(a, vbTab, " ")
            a = Replace(a, " = ", " ")
            ' This is a single pass, so a run of three or more spaces still leaves a double space
            ' and Split then yields empty words; the Case Else branch skips empty words for that
            ' reason.
            a = Replace(a, "  ", " ")
            Dim argv() As String = Split(a, " ")
            ' argc is the last index, not the word count: "write k01 general 2" gives argc = 3.
            argc = UBound(argv)
            ' The array is grown to argc*2+1 slots, so look-ups such as argv(3), argv(j + 1) or a
            ' word after a trailing keyword land on empty slots instead of throwing; with argc 3,
            ' slots 0..6 exist.
            ReDim Preserve argv(argc * 2)

            ' look for "to spreadsheet"
            dest = LCase(GetStringParameterString(a, "to"))

            ' A command with no "to" parameter writes to the spreadsheet.
            If dest = "" Then dest = "spreadsheet"

            ' For a user_constant or user_variable destination, the slot number is read from the
            ' parameter of that name; Val then clamps it, so 0 or a negative becomes 1 and 70
            ' becomes 50, and a missing value leaves slot 1.
            If dest = "user_constant" Or dest = "user_variable" Then
                indxvar = 1
                onechar = LCase(GetStringParameterString(a, "user_constant"))
                If onechar = "" Then
                    onechar = LCase(GetStringParameterString(a, "user_variable"))
                End If
                If onechar <> "" Then
                    indxvar = Val(onechar)
                    If indxvar < 1 Then indxvar = 1
                    If indxvar > 50 Then indxvar = 50
                End If
            End If

            ' The first word (argv(0)) is not read here; the second word decides how the rest is
            ' parsed.
            s2 = argv(1)

            ' spr marks the second word as a source keyword; every other word is taken as a target
            ' name. Keywords absent from this list, such as selected_data_start or
            ' scan_channel_suffix, are therefore only recognized as the third word.
            spr = False

            Select Case LCase(s2)

                Case "general", "general_expression", "expression"
                    spr = True

                Case "search_num_left", "search_left", "search_number_left", "search_param", "search_param_reverse"
                    spr = True

                Case "scan_param", "scan_param_reverse"
                    spr = True

                Case "search_num_right", "search_right", "search_number_right"
                    spr = True

                Case "search_str_right", "search_string_right"
                    spr = True

                Case "scan_filename", "scan_remarks"
                    spr = True

                Case "file_data", "data"
                    spr = True

                Case "user_constant"
                    spr = True

                Case "file_information", "file_info"
                    spr = True

                Case "remarks"
                    spr = True

                Case "hrs_from_Jan01"
                    spr = True

                Case "active_ch_title"
                    spr = True

            End Select


            ' In the target-name branch with only three words, sa keeps this "." because argv(3)
            ' is not read.
            sa = "."

            ' When argv(1) is not a source keyword, it is the target for Do_Write (cut to 24
            ' characters) or a kNN user constant, argv(2) is the source and argv(3) its argument.
            ' Otherwise argv(1) is the source and argv(2) its argument. Both branches
            ' lowercase s3, since Select Case s3 compares case-sensitively.
            If (Not spr) Then

                s2 = Trim(Left(s2, 24))
                s3 = Trim(LCase(argv(2)))
                s6 = argv(2)
                If UBound(argv) > 2 Then
                    sa = Trim(LCase(argv(3)))
                End If

            Else
                s3 = LCase(s2)
                sa = Trim(LCase(argv(2)))
            End If


            ' Only the start and end keywords take a format word: "date", "time" and
            ' "date[tab]time" map to codes 6, 2 and 7, and anything else keeps 5.
            If s3 = "selected_data_start" Or s3 = "selected_data_end" Then

                DateTimeFormat = 5
                FormatWord = LCase(argv(3))
                If FormatWord = "date" Then
                    DateTimeFormat = 6
                ElseIf FormatWord = "time" Then
                    DateTimeFormat = 2
                ElseIf FormatWord = "date[tab]time" Then
                    DateTimeFormat = 7
                End If

            End If


            ' The words are scanned for a literal "to" followed by at least one more word, and the
            ' following word overrides dest. For example, "... to user_variable 7" gives dest
            ' user_variable and indxvar 7. A "to" as the very last word is ignored, and the loop
            ' stops at the first usable "to".
            For j = 2 To UBound(argv)

                s1 = LCase(argv(j))

                If s1 = "to" Then

                    If j < argc Then

                        j = j + 1
                        dest = LCase(argv(j))

                        If dest = "user_constant" Or dest = "user_variable" Then
                            indxvar = 1
                            If j < argc Then
                                j += 1
                                indxvar = Val(argv(j))
                                If indxvar < 1 Then indxvar = 1
                                If indxvar > 50 Then indxvar = 50
                            End If

                        End If

                        Exit For

                    End If

                End If

            Next j

            ' A leading space lets a key at the very start of the remarks match the " " & sa and
            ' sa & delimiter searches. s4 keeps the original case with the same length, so
            ' positions found in s1 address the same characters in s4.
            s1 = " " & Trim(LCase(ALVAREL.Remarks))
            s4 = " " & Trim(ALVAREL.Remarks)

            Select Case s3

                ' Returns the text after the last underscore in the active channel's Units string;
                ' for example "temp_C" gives "C". No underscore, or an underscore as the last
                ' character, gives ".".
                Case "scan_channel_suffix"

                    s1 = ALVAREL.Units(ALVAREL.Active)

                    i = InStrRev(s1, "_")

                    If i > 0 And i < Len(s1) Then
                        ResultText = Mid(s1, i + 1, Len(s1))
                    Else
                        ResultText = "."
                    End If


                Case "search_param_reverse", "search_param", "scan_param_reverse", "scan_param"
                    Dim searchinstr As String
                    searchinstr = LCase(s1)

                    'Look for 'instrument:' 
                    insoonfound = False
                    ' The instrument name is the word after the first word containing
                    ' "instrument", so both "instrument" and "instrument:" work.
                    For j = 1 To argc
                        s1 = LCase(argv(j))
                        If InStr(s1, "instrument") > 0 Then
                            insoonfound = True
                            Exit For
                        End If
                    Next j

                    ba = ""
                    If insoonfound Then ba = LCase(argv(j + 1))

                    insoonfound = False
                    paramindx = 0

                    'Look for 'parameter:'
                    For j = 1 To argc
                        s1 = LCase(argv(j))
                        If InStr(s1, "parameter") > 0 Then
                            insoonfound = True
                            Exit For
                        End If
                    Next j

                    ' The parameter number is the word after the first word containing
                    ' "parameter"; when no such word exists, insoonfound stays False and the
                    ' command fails below.
                    paramindx = CInt(GetValue(argv(j + 1), 0))

                    ResultText = "."

                    ' Without an instrument name and a positive parameter number the command
                    ' returns False and nothing is written.
                    If (insoonfound And ba <> "" And paramindx > 0) Then

                        'Find title of the instrument ('x')
                        '------------------------------------
                        '
                        ' Look for "scan parameter" or "search parameter"
                        '
                        ' if "search" search from beginning of remarks, 
                        ' otherwise (scan) search from end of remarks
                        '
                        If InStr(LCase(s3), "rev") > 1 Then
                            i = InStrRev(LCase(ALVAREL.Remarks), ba & ": ")
                        Else
                            i = InStr(LCase(ALVAREL.Remarks), ba & "")
                        End If

                        If i > 0 Then

                            ' Starting at the instrument name, k steps to the paramindx-th "["
                            ' after it. With remarks "amp: [gain] [offset]" and parameter 2, k
                            ' lands on the second "[" and the result is "offset", in its original
                            ' case.
                            k = i

                            For m = 1 To paramindx
                                k = InStr(k + 1, ALVAREL.Remarks, "[")
                                If k < 1 Then Exit For
                            Next m

                            ' At this point, k is the start of the description of the parameter
                            If k > i And k < Len(ALVAREL.Remarks) Then

                                ' At most 15 characters after "[" are taken and cut at "]"; if no
                                ' "]" falls within them, all 15 are kept. If there are too few "["
                                ' signs, k ends at 0 and the result stays ".", but it is still
                                ' written.
                                ResultText = Mid(ALVAREL.Remarks, k + 1, 15)
                                k = InStr(ResultText, "]")

                                If k > 1 Then ResultText = Mid(ResultText, 1, k - 1)
                            End If

                        Else
                            ' An instrument name that does not occur in the remarks fails the
                            ' whole command, unlike a missing bracket.
                            Interpret_WriteStuff = False
                            Exit Function

                        End If

                    Else
                        Interpret_WriteStuff = False
                        Exit Function

                    End If

                ' Without a selection, the start is sample 0 and the end is the last sample
                ' (Samples - 1).
                Case "selected_data_start"

                    If zCursor.Selected Then
                        ResultText = GetSampleDateAndTime(zCursor.FromSample, DateTimeFormat, vbTab)
                    Else
                        ResultText = GetSampleDateAndTime(0, DateTimeFormat, vbTab)
                    End If


                Case "selected_data_end"
                    If zCursor.Selected Then
                        ResultText = GetSampleDateAndTime(zCursor.ToSample, DateTimeFormat, vbTab)
                    Else
                        ResultText = GetSampleDateAndTime(ALVAREL.Samples - 1, DateTimeFormat, vbTab)
                    End If


                ' Finds the word containing "general" and rebuilds the expression from the words
                ' after it, up to a "to". For example, "k01 general 2 * 3 to spreadsheet" gives "2
                ' * 3".
                Case "general_expression", "general"

                    'look for expression
                    For j = 1 To argc
                        s1 = LCase(argv(j))
                        If InStr(s1, "general") > 0 Then Exit For
                    Next j

                    a = ""

                    ' Concatenate all arguments until the word "to" is encountered
                    For i = j + 1 To argc
                        If LCase(argv(i)) = "to" Then Exit For
                        a = a & " " & argv(i)
                    Next i

                    a = Trim(a)
                    a = ScanForRemarksParameter(a)

                    ' A purely numeric text after ScanForRemarksParameter is used as it is;
                    ' anything else is evaluated by GetGeneralResult. Str adds a leading space to
                    ' non-negative numbers, which Trim removes.
                    If IsNumeric(a) Then
                        ResultText = a
                    Else
                        a = ScanForParameter(a)
                        ResultText = Trim(Str(GetGeneralResult(a)))
                    End If

                ' Finds sa in the lowercased remarks when it is preceded by a space, "=" or a tab,
                ' then reads the number just to its left.
                Case "search_num_left", "search_left", "search_number_left"

                    i = InStr(s1, " " & sa)

                    If i < 1 Then
                        i = InStr(s1, "=" & sa)
                        If i < 1 Then

                            i = InStr(s1, vbTab & sa)
                            If i < 1 Then
                                ResultText = "."
                                Exit Select
                            End If
                        End If
                    End If


                    ResultText = "."
                    goodvar = False

                    ' Looks back up to 20 characters before the key for the last digit of the
                    ' number.
                    For j = i - 1 To i - 20 Step -1
                        If j < 1 Then Exit For
                        s6 = Mid(s1, j, 1)
                        If s6 >= "0" And s6 <= "9" Then goodvar = True : Exit For
                    Next j

                    If goodvar = False Then ResultText = "." : Exit Select

                    a = Space(20)

                    ' Collects number characters backwards, right-aligned in a 20-character
                    ' buffer. For " 12.5 volts" with sa "volts", the key starts at 6, the digit
                    ' "5" is at 5, and the characters "5", ".", "2", "1" fill the buffer from its
                    ' end, giving "12.5". The letters e and d count as number characters so that
                    ' exponent forms are kept.
                    For i = j To j - 20 Step -1
                        If i < 1 Then Exit For
                        s6 = Mid(s1, i, 1)
                        If InStr("0123456789.-ed+", s6) > 0 Then
                            Mid(a, 20 - (j - i), 1) = s6
                        Else
                            Exit For
                        End If
                    Next i

                    ResultText = Trim(a)

                ' The delimiter after sa is tried in the order space, "=", ":", tab, and a
                ' remembers which one matched.
                Case "search_num_right", "search_right", "search_number_right"
                    ResultText = "."

                    'see if "sa" is followed by a space
                    '
                    i = InStr(s1, sa & " ")
                    If i > 0 Then a = " "

                    If i < 1 Then
                        ' see if "sa" is followed by an equal sign
                        i = InStr(s1, sa & "=")
                        If (i > 0) Then a = "="

                        If i < 1 Then
                            ' see if "sa" is followed by a colon
                            i = InStr(s1, sa & ":")
                            If (i > 0) Then a = ":"

                            If i < 1 Then
                                ' see if "sa" is followed by a tab
                                i = InStr(s1, sa & vbTab)
                                If (i > 0) Then a = vbTab

                                If i < 1 Then
                                    ' "sa" is not found
                                    ResultText = "."
                                    Exit Select
                                End If
                            End If

                        End If
                    End If

                    If a = "" Then Exit Select

                    ' find a number after space, equal or tab

                    j = InStr(i + 1, s1, a)

                    If j < 1 Then Exit Select

                    ' found a space
                    i = j

                    goodvar = False


                    ' The number must start with a digit, "-" or "." within 20 characters after
                    ' the delimiter; otherwise the result stays ".".
                    For j = i + 1 To (i + 20)
                        If (j > Len(s1)) Then Exit For
                        s6 = Mid(s1, j, 1)
                        If (s6 >= "0" And s6 <= "9") Or (s6 = "-") Or (s6 = ".") Then goodvar = True : Exit For
                    Next j

                    If goodvar = False Then Exit Select

                    a = ""
                    i = j

                    ' Up to 21 number characters are collected, but only the first "." is kept, so
                    ' "1.2.3" reads as "1.23".
                    For j = i To (i + 20)
                        If (j > Len(s1)) Then Exit For
                        s6 = Mid(s1, j, 1)
                        If (InStr("0123456789.-ed+", s6) > 0) Then
                            If InStr(a, ".") < 1 Then
                                a = a & s6
                            ElseIf s6 <> "." Then
                                a = a & s6
                            End If
                        Else
                            Exit For
                        End If
                    Next j

                    ResultText = Trim(a)


                Case "search_str_right", "search_string_right"
                    ResultText = "."
                    a = ""
                    'see if "sa" is followed by a space
                    '
                    i = InStr(s1, sa & " ")
                    If i > 0 Then a = " "

                    If i < 1 Then
                        ' see if "sa" is followed by an equal sign
                        i = InStr(s1, sa & "=")
                        If (i > 0) Then a = "="

                        If i < 1 Then
                            ' see if "sa" is followed by a colon
                            i = InStr(s1, sa & ":")
                            If (i > 0) Then a = ":"

                            If i < 1 Then
                                ' see if "sa" is followed by a tab
                                i = InStr(s1, sa & vbTab)
                                If (i > 0) Then a = vbTab

                                If i < 1 Then Exit Select
                            End If

                        End If
                    End If

                    If a = "" Then Exit Select

                    ' look for start of a "word" a few characters following a space
                    ' word is delimited with a space, so find a space first
                    '
                    j = InStr(i + 1, s1, a)
                    If j < 1 Then Exit Select

                    ' found a space
                    i = j

                    goodvar = False


                    ' Skips spaces and control characters (codes 32 and below) for up to 50
                    ' characters to reach the start of the word.
                    For j = i + 1 To (i + 50)
                        If (j > Len(s1)) Then Exit For
                        s6 = Mid(s1, j, 1)
                        If Asc(s6) > 32 Then goodvar = True : Exit For
                    Next j

                    If goodvar = False Then Exit Select

                    i = j

                    a = ""

                    ' The word ends at the next space or control character. For example, remarks
                    ' "Operator: Smith rest" with sa "operator" gives "Smith".
                    For j = i To (i + 50)
                        If (j > Len(s1)) Then Exit For
                        s6 = Mid(s4, j, 1)
                        If Asc(s6) > 32 Then
                            a = a & s6
                        Else
                            Exit For
                        End If
                    Next j

                    ResultText = Trim(a)

                Case "scan_filename"

                    If Len(sa) < 1 Then ResultText = "." : Exit Select

                    ' The result is the 1-based position of sa in the lowercased file name, or "0"
                    ' when sa is absent.
                    ResultText = Trim(Str(InStr(LCase(ALVAREL.FileName), sa)))

                Case "scan_remarks"

                    If Len(sa) < 1 Then ResultText = "." : Exit Select

                    ' The result is the 1-based position of sa in the lowercased remarks, or "0"
                    ' when sa is absent.
                    ResultText = Trim(Str(InStr(LCase(ALVAREL.Remarks), sa)))

                Case "file_data", "data"
                    If Len(sa) < 1 Then ResultText = "." : Exit Select
                    ' The cursor range is used whether or not zCursor.Selected is set; only the
                    ' start is clamped at 0 and only the end at the last sample.
                    fromsamp = zCursor.FromSample
                    tosamp = zCursor.ToSample
                    If fromsamp < 0 Then fromsamp = 0
                    If tosamp > ALVAREL.Samples - 1 Then tosamp = ALVAREL.Samples - 1

                    Select Case LCase(sa)
                        Case "selected_data_start"
                            ResultText = Trim(Str(zData(ALVAREL.Active)(fromsamp)))
                        Case "selected_data_end"
                            ResultText = Trim(Str(zData(ALVAREL.Active)(tosamp)))
                        Case "cursor_samples"
                            ResultText = Trim(Str(fromsamp))
                        Case "cursor_seconds"
                            ' The times are cursor start sample × sample interval: sample 120 at
                            ' 0.5 s gives 60 seconds or 1 minute. An unknown sub-keyword leaves
                            ' ".".
                            ResultText = Trim(Str(fromsamp * ALVAREL.SInt))
                        Case "cursor_minutes"
                            ResultText = Trim(Str(fromsamp * ALVAREL.SInt / 60))
                        Case "cursor_hours"
                            ResultText = Trim(Str(fromsamp * ALVAREL.SInt / 3600))
                    End Select

                Case "user_constant"

                    ResultText = "."
                    ' User is requesting number of a user constant
                    '   sa contains  "kxx" where xx is user constant index (01, 02, ..)
                    '   or sa contains xx 
                    '   or sa contains the name of a user constant

                    If Len(sa) < 1 Then Exit Select

                    'user knows variable index

                    If Len(sa) < 4 And Len(sa) > 1 And Left(sa, 1) = "k" Then
                        ' "k7" and "k07" both give index 7. An out-of-range index such as "k99"
                        ' falls through to the number test and then to the name search.
                        i = Val(Mid$(sa, 2, 2))
                        If (i > 0) And (i < 51) Then
                            ResultText = Trim(Str(ALVAREL.UserVars(i)))
                            Exit Select
                        End If
                    End If

                    'user does NOT know variable index, but uses a number instead of an identifier

                    If IsNumeric(sa) = True Then
                        ' Val returns a Double, and assigning it to the Integer rounds it, so
                        ' "7.9" reads slot 8.
                        i = Val(sa)
                        If (i > 0) And (i < 51) Then
                            ResultText = Trim(Str(ALVAREL.UserVars(i)))
                            Exit Select
                        End If
                    End If

                    'user does NOT know variable index, 
                    ' but uses a name for a user constant

                    If ALVAREL.UserVarNames = "" Then Exit Select
                    Dim varlist() As String
                    ' The names text is split into at most 90 lines, and the last piece holds any
                    ' remainder.
                    varlist = Split(LCase(ALVAREL.UserVarNames), vbCrLf, 90)
                    For i = 0 To UBound(varlist)
                        s6 = Trim(varlist(i))

                        If Len(s6) > 3 Then

                            If Left(s6, 1) = "k" Then

                                j = InStr(s6, sa)

                                ' A names line matches when it starts with "k", is longer than 3
                                ' characters and ends with sa as a whole name (at position 4 or
                                ' after a character that is not a letter, digit or underscore);
                                ' the index comes from its 2nd and
                                ' 3rd characters. Example: "k05 gain" with sa "gain" reads
                                ' UserVars(5). Only the first occurrence of sa in the line is
                                ' tested, so sa must not appear earlier in that line.
                                If j > 0 AndAlso j = Len(s6) - Len(sa) + 1 AndAlso (j <= 4 OrElse Not (Char.IsLetterOrDigit(s6(j - 2)) OrElse s6(j - 2) = "_"c)) Then

                                    k = Val(Mid(s6, 2, 2))

                                    If k > 0 And k < 51 Then
                                        ResultText = Trim(Str(ALVAREL.UserVars(k)))
                                        Exit For
                                    End If

                                End If
                            End If
                        End If
                    Next i

                Case "file_information", "file_info"

                    If Len(sa) < 1 Then Exit Select

                    ' sa is already lowercase here, so "hrs_from_jan01" matches however the
                    ' command spelled it.
                    Select Case sa
                        Case "file_name"
                            ResultText = Trim(ALVAREL.FileName)

                        Case "file_number"
                            ResultText = Trim(Str(GetFileNumber(Trim(ALVAREL.FileName))))

                        Case "channels"
                            ResultText = Trim(Str(ALVAREL.Channels))

                        Case "samp_interval"
                            ResultText = Trim(Str(ALVAREL.SInt))

                        Case "date_end"
                            If ALVAREL.Year >= 1980 Then
                                ' The date is converted to text in the current culture's short
                                ' date form; years before 1980 give the placeholder instead.
                                ResultText = DateSerial(ALVAREL.Year, ALVAREL.Month, ALVAREL.Day)
                            Else
                                ResultText = "??/??/????"
                            End If

                        Case "time_end"
                            ' Each part is clamped to its clock range and padded to two digits:
                            ' hour 7, minute 5, second 30 gives "07:05:30".
                            k = ALVAREL.Hour
                            If k < 0 Then k = 0
                            If k > 23 Then k = 23
                            ResultText = Trim(Str(k))
                            If Len(ResultText) = 1 Then ResultText = "0" & ResultText

                            k = ALVAREL.Minute
                            If k < 0 Then k = 0
                            If k > 59 Then k = 59
                            sa = Trim(Str(k))
                            If Len(sa) = 1 Then sa = "0" & sa
                            ResultText = ResultText & ":" & sa

                            k = ALVAREL.Second
                            If k < 0 Then k = 0
                            If k > 59 Then k = 59
                            sa = Trim(Str(k))
                            If Len(sa) = 1 Then sa = "0" & sa
                            ResultText = ResultText & ":" & sa

                        Case "remarks"
                            sa = Trim(ALVAREL.Remarks)

                            ' Spaces become underscores, so "run 3 ok" is returned as "run_3_ok".
                            For i = 1 To Len(sa)
                                s6 = Mid(sa, i, 1)
                                If s6 = " " Then Mid$(sa, i, 1) = "_"
                            Next i
                            ResultText = sa

                        Case "hrs_from_jan01"
                            ResultText = Trim(Str(HoursSinceNewYear()))

                        Case "active_ch_title"
                            sa = ALVAREL.Units(ALVAREL.Active)

                            ResultText = Trim(sa)

                    End Select


                Case Else

                    'not interp or general, spreadsheet or clipboard
                    ' write out first valid argument after "to spreadsheet"
                    ' or after "to clipboard"
                    sa = ""
                    ' The comparison is case-sensitive and the word keeps its original case:
                    ' "write label Hello to spreadsheet" gives "Hello".
                    For j = 2 To argc
                        q1 = argv(j)
                        If q1 <> "to" And q1 <> "spreadsheet" And q1 <> "clipboard" Then
                            If (q1 <> "") Then
                                sa = q1
                                Exit For
                            End If
                        End If
                    Next j
                    ResultText = sa

            End Select

            ' A target of the form k1..k99 takes precedence over any "to" destination. "k12
            ' general 2 * 3" stores 6 in UserVars(12), while "k0" or "k60" only shows a message
            ' and returns False.
            If Mid(LCase(s2), 1, 1) = "k" And Len(s2) > 1 And Len(s2) < 4 Then
                ' user is making a user constant
                indxvar = Val(Mid(s2, 2, 3))
                If indxvar > 0 And indxvar <= 50 Then
                    ' Val keeps the leading number and uses "." as the decimal point, matching
                    ' Str; a "." result stores 0.
                    ALVAREL.UserVars(indxvar) = Val(ResultText)
                    Interpret_WriteStuff = True
                Else
                    MsgBox("User variable index error - Returned " & ResultText)
                    Interpret_WriteStuff = False
                End If

            Else

                ' at this point, dest says where to write the ResultText
                Select Case dest

                    Case "spreadsheet", "clipboard"
                        ' s2 is the target name, or the source keyword when no target was given;
                        ' the function reports True whatever Do_Write returns.
                        insoon = Do_Write(s2, ResultText, dest)

                    Case "user_constant", "user_variable"
                        ' indxvar comes from the "to" parameter or the argument scan, and is 1
                        ' when no index was given.
                        ALVAREL.UserVars(indxvar) = Val(ResultText)

                    Case Else
                        ' Any other destination, such as "to printer", reports the word and
                        ' returns False without writing.
                        MsgBox("Unknown Destination " & dest)
                        Interpret_WriteStuff = False
                        Exit Function

                End Select

                Interpret_WriteStuff = True

            End If

        Catch e As Exception

            ' Any failure, such as a command of fewer than two words, is recorded in
            ' ALVAREL.ErrorString and reported as False.
            ALVAREL.ErrorString = Err.Description
            Interpret_WriteStuff = False

        End Try

    End Function

End Module
