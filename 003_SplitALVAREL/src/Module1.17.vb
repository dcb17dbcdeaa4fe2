' Runs a macro script one line at a time and returns a status code to its caller. The text is
' first normalised to CRLF lines and expanded with ReplaceCalls. Each line is then treated as a
' remark or label, as a flow command (stop, exit for, run_macro, goto, exit_macro), as one of
' several FOR loop forms, as an IF...END IF block, or else handed to Interpret. Loop and IF bodies
' are rebuilt as new macro text and run by recursive calls to InterpretThisMacro. Nesting levels
' talk to each other only through the shared Macro flags Cancel, JumpToEnd, LeaveLoop and
' ThisMacro, which each level checks after a nested call returns.
Partial Module Module1

    ''' <summary>
    ''' Returns -1 when the text is empty, when JumpToEnd is set, on exit for, or when the macro
    ''' runs to its end. Returns 0 when Cancel is set or an IF condition fails to parse. Returns the
    ''' current line index when a run_macro target is not in the collection. ExitOnError is passed
    ''' on unchanged to run_macro calls, and nested loop and IF bodies are always run with False.
    ''' </summary>
    Public Function InterpretThisMacro(MyMacro As String, ExitOnError As Boolean, Optional BioMedMode As Boolean = False, Optional Recursive As Boolean = True) As Integer

        'originally for BioMed, but actually used by all modules

        Dim Sw As Stopwatch = Stopwatch.StartNew()
        ' Holds the result of the latest nested InterpretThisMacro call. It is tested only after
        ' run_macro, where a value above zero cancels this level too.
        Dim MacroLoaded As Integer
        Dim Answer As Integer
        ' Saved at entry so that ThisMacro can be restored after a run_macro call, which may run
        ' another collection macro at this same level.
        Dim CallingMacroNumber As Integer
        Dim EndOfLoop As Integer
        ' Marker codes for the marker loops: a character code for a single letter or digit, or the
        ' number given in n(#). These are declared at method level, so a value parsed on an
        ' earlier loop line of the same call is kept when a later line fails to parse.
        Dim Marker1AscII As Integer
        Dim Marker2ASCII As Integer
        ' Loop variable that walks the inclusive range of marker codes in FOR marker_pair.
        Dim MarkerV As Integer
        ' Result of an IF condition. It is handed to Get_Boolean_Macro_String, which picks the
        ' body text to run.
        Dim ExistsReturn As Boolean
        Dim NextFound As Boolean
        ' Declared outside the line loop, so a FOR time_intervals line with no space after its
        ' start token keeps the start time set by an earlier such line in this call (or the empty
        ' string).
        Dim StartTime As String = ""
        Dim J As Integer
        Dim Ch As Integer

        'track current running macro in case of invoking a macro from within a macro
        CallingMacroNumber = Macro.ThisMacro

        ' Reset here and again at exit, so a setting made by an earlier command does not carry
        ' into this run.
        Macro.IgnoreMarkerErrors = False

        'first resolve any macro call within this macro
        'Recursive parameter replaces old code that used to search for external macro calls, now always true
        ' Typed or pasted text may end its lines with LF alone; each line ends with CRLF here.
        MyMacro = Trim(Replace(Replace(MyMacro, vbCrLf, vbLf), vbLf, vbCrLf))
        If MyMacro = "" Then Return -1
        ' JumpToEnd is not cleared by this method, so once exit_macro sets it, every later call
        ' returns -1 right here until other code clears it.
        If Macro.JumpToEnd = True Then Return -1 'don't interpret if jump-to-end is called
        ' Calls are expanded before the text is split, so the lines of any inserted stored macro
        ' are interpreted here just like the caller's own lines.
        MyMacro = ReplaceCalls(MyMacro, 0) 'check to see if MyMacro contains a call to an internal macro in the collection and replace it with the stored macro

        ' The form shows the expanded text, not the text as typed.
        FrmSplitALVAREL.TxtMacro.Text = MyMacro 'show current macro in case macro display form is open
        Application.DoEvents()
        Dim MacroLines() As String
        Dim Lines As Integer
        Dim I As Integer
        Dim TempString As String
        Dim CurrentLine As String
        Dim Skip As Boolean

        ' vbNewLine is CRLF, which matches the normalisation above. With the 65000 limit, any
        ' lines past that count stay joined in the last element.
        MacroLines = Split(MyMacro, vbNewLine, 65000)
        ' Lines is reused later as scratch storage by the time_intervals, marker_pairs and IF
        ' handlers. A VB For evaluates its upper bound once, so the line loop below still ends at
        ' the original last index.
        Lines = UBound(MacroLines)

        Sw.Start()
        For I = 0 To Lines
            Application.DoEvents()
            ' ThisLine is what the STOP message reports as the line number.
            Macro.ThisLine = I
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Macro" & Str(Macro.ThisMacro) & " line" & Str(I) & " " & Trim(MacroLines(I))
            Application.DoEvents()
            CurrentLine = Trim(MacroLines(I))
            ' These checks run before a line is interpreted, so a Cancel or JumpToEnd set inside a
            ' nested call stops this level at its next line.
            If Macro.Cancel = True Then Exit For
            If Macro.JumpToEnd = True Then Exit For

            'first check for instructions to skip
            Skip = False
            ' Blank lines and remark lines skip interpretation but still pass through the control
            ' checks below, which none of them match.
            If CurrentLine = "" Then
                Skip = True
            Else
                TempString = Strings.Left(CurrentLine, 1)
                ' Lines starting with [, ', / or ; are remarks. They are appended to the remarks
                ' form and written to the trace log.
                If TempString = "[" Or TempString = "'" Or TempString = "/" Or TempString = ";" Then
                    Skip = True
                    FrmMacroRemarks.Txt1.AppendText(CurrentLine + vbNewLine)
                    Dim log As NLog.Logger = NLog.LogManager.GetCurrentClassLogger
                    log.Trace(CurrentLine)
                End If
                'If the line ends with ":"not one of the control specifiers (not an assignment statement), then just treat it as a label and skip it. Labels are
                'only sought for in a GOTO statement, and they are searched for preceding the GOTO only, so no line can refer forward to a label. This simplifies
                'GOTO but at present is seen as a reasonable compromise since a) GOTOs are not recommended for structured programming, and b) gotos
                'are possible only within a macro, not into or out of an end_for... next for loop.
                'It's necessary to ignore assignment statements, which must ultimately be interpreted because they can assign a value to a variable that can be recognized
                'as a label.
                TempString = Strings.Right(CurrentLine, 1)
                If TempString = ":" And (Strings.Mid(LCase(CurrentLine), 1, 6) <> "assign") Then Skip = True
            End If

            ' The comparison is case-insensitive and needs the whole line to be just "stop".
            If LCase(CurrentLine) = "stop" Then
                Answer = MsgBox("STOP command found on macro line" & Str(Macro.ThisLine) & "." & vbNewLine & vbNewLine & "Click OK to continue, or CANCEL to quit the macro and" & vbNewLine & "open an editable dialog showing the STOP location.", vbOKCancel + vbCritical, "Macro STOP")
                ' After OK the macro goes on with the next line.
                Skip = True
                ' Cancel is set before leaving, so every enclosing level also stops at its next
                ' check and the call returns 0.
                If Answer = vbCancel Then
                    Macro.Cancel = True
                    Exit For
                End If
            End If
            ' Returning at once drops the rest of the body. A FOR {var} loop and the IF handler
            ' both test LeaveLoop after their nested call to stop repeating the body.
            If LCase(CurrentLine) = "exit for" Then
                Skip = True
                Macro.LeaveLoop = True
                Return -1
            End If
            ' For "run_macro 3", Mid from position 10 starts at the space, Trim leaves "3", and
            ' Val gives 3. Val returns 0 for text that is not a number.
            If LCase(Strings.Left(CurrentLine, 10)) = "run_macro " And Len(CurrentLine) >= 11 Then
                Skip = True
                Dim MacroNo As Integer
                MacroNo = Val(Trim(Strings.Mid(CurrentLine, 10, Len(CurrentLine))))
                ' An empty result is taken to mean the number is not in the collection.
                TempString = ExtractMacroFromCollection(MacroNo, False)
                If TempString = "" Then
                    MsgBox("Macro" & Str(MacroNo) & " was not found in the macro collection.", vbCritical)
                    ' Returns the index of the current line. The caller treats a positive return
                    ' from a nested run as a signal to cancel.
                    Return I
                End If
                ' A result above zero can only come from the missing-macro path of a deeper
                ' run_macro, so that failure cancels every level above it.
                MacroLoaded = InterpretThisMacro(TempString, ExitOnError, False, True)
                If MacroLoaded > 0 Then
                    Macro.Cancel = True
                    Exit For
                End If
                Macro.ThisMacro = CallingMacroNumber 'reset current macro to current
            End If

            ' For "goto Loop1" the target becomes "loop1:". It is compared with the raw, untrimmed
            ' lines and is case-sensitive, so the label line must be written in lower case with no
            ' indentation to be found.
            If LCase(Strings.Left(CurrentLine, 5)) = "goto " And Len(CurrentLine) > 5 Then
                Skip = True
                TempString = LCase(Trim(Strings.Mid(CurrentLine, 5, Len(CurrentLine)))) & ":"
                Dim Found As Boolean
                Found = False
                If TempString <> "" Then
                    Dim Search As Integer
                    Search = 0
                    Do
                        If MacroLines(Search) = TempString Then
                            Found = True
                            Exit Do
                        End If
                        Search = Search + 1
                    Loop Until Search = UBound(MacroLines)
                    If Found Then
                        ' When Cancel is already set, no jump is made and the line loop ends at
                        ' the check below.
                        If Macro.Cancel = False Then I = Search
                    Else
                        Macro.Cancel = True
                        MsgBox("Label " & Strings.Left(TempString, Len(TempString) - 1) & " not found.", vbCritical)
                    End If
                End If
            End If
            Application.DoEvents()

            ' For "for {i} = 1 to 5": the first } after position 6 is at 7 and " = " is at 8, so
            ' both checks pass. ForVariable becomes "{i}", braces included, and this exact text is
            ' later replaced in the body.
            If Len(CurrentLine) > 12 Then
                If LCase(Strings.Left(CurrentLine, 5)) = "for {" Then
                    Dim y As Integer
                    Dim z As Integer
                    y = InStr(6, CurrentLine, "}")
                    z = InStr(CurrentLine, " = ")
                    ' These checks require the braces to enclose at least one character and the "
                    ' = " to come after them.
                    If y < 7 Or z < 8 Then
                        Macro.Cancel = True
                        MsgBox("FOR... TO syntax error.", vbCritical)
                        Exit For
                    End If

                    'find variable name
                    Dim ForVariable As String
                    ForVariable = LCase(Strings.Mid(CurrentLine, 5, y - 5 + 1))

                    Dim Index As Single
                    Dim SingleMacro As String
                    Dim EndValue As Single
                    Dim Start As Single

                    'look for end value
                    If InStr(LCase(CurrentLine), " to ") < 1 Then
                        Macro.Cancel = True
                        MsgBox("FOR " & ForVariable & " without TO.", vbCritical)
                        Exit For
                    End If

                    'look for forward NEXT
                    NextFound = False
                    Skip = True
                    y = 0
                    ' The search runs from the FOR line to the matching "next {var}". If the next
                    ' line contains "for" with the same variable, the scan stops and y stays
                    ' non-zero, which gives the nesting error below. Loops with different
                    ' variables may be nested.
                    For EndOfLoop = I To UBound(MacroLines)
                        If Trim(LCase(MacroLines(EndOfLoop))) = "next " & ForVariable Then
                            NextFound = True
                            Exit For
                        End If
                        If EndOfLoop < UBound(MacroLines) Then
                            y = InStr(LCase(MacroLines(EndOfLoop + 1)), "for " & LCase(ForVariable))
                            If y > 0 Then
                                NextFound = True
                                Exit For
                            End If
                        End If
                    Next

                    ' y is non-zero only when the scan stopped on a second FOR with the same
                    ' variable. A stop on the NEXT line leaves y at the value from the check
                    ' before it, which is zero.
                    If y > 0 Then
                        Macro.Cancel = True
                        MsgBox("FOR " & ForVariable & ": invalid nesting.", vbCritical)
                        Exit For
                    End If

                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR " & ForVariable & " without NEXT " & ForVariable & ".", vbCritical)
                        Exit For
                    End If

                    ' With "for {i} = 1 to 5": z = 8 + 2 = 10 and y = 12. CharStart = Trim(Mid(10,
                    ' 2)) = "1", and CharEnd = Trim(Mid(15)) = "5".
                    z = InStr(CurrentLine, " = ") + 2
                    y = InStr(LCase(CurrentLine), " to ")
                    Dim StepStart As Integer
                    StepStart = InStr(LCase(CurrentLine), " step ")
                    Dim CharVariable As Boolean
                    Dim CharStart As String
                    Dim CharEnd As String
                    CharVariable = False
                    CharStart = ""
                    CharEnd = ""

                    If y > z Then CharStart = Trim(Strings.Mid(CurrentLine, z, y - z))
                    If StepStart > y Then
                        ' When STEP is present, the end bound is the text between " to " and "
                        ' step ".
                        CharEnd = Trim(Strings.Mid(CurrentLine, y + 3, StepStart - y - 3))
                    Else
                        CharEnd = Trim(Strings.Mid(CurrentLine, y + 3, Len(CurrentLine)))
                    End If
                    ' GetValue yields Missing for text it cannot read as a value, and the test
                    ' below depends on that.
                    Start = GetValue(CharStart, 0)
                    EndValue = GetValue(CharEnd, 0)
                    ' If either bound is not numeric, both are taken as single characters. For
                    ' example, 'a to e' loops over 97..101 and substitutes the letter. With '1 to
                    ' c', the start becomes 49, the code of '1'.
                    If Start = Missing Or EndValue = Missing Then 'numeric values not provided, check for letter or number amd convert to(ascii)
                        ' Character loops accept only single characters, so "10 to c" is rejected
                        ' while "a to e" is accepted.
                        If Len(CharStart) > 1 Or Len(CharEnd) > 1 Then 'not valid
                            Macro.Cancel = True
                            MsgBox("FOR " & ForVariable & ": improper variables.", vbCritical)
                            Exit For
                        End If
                        Start = Strings.Asc(CharStart)
                        EndValue = Strings.Asc(CharEnd) 'convert letters and numbers to numeric  'but also check that the start is actually a CHR in regular usage
                        ' Only the end code is range-checked. Codes above 122 ('z') and the codes
                        ' 91 to 96 between 'Z' and 'a' are refused.
                        If EndValue > 122 Or (EndValue > 90 And EndValue < Strings.Asc("a")) Then
                            Macro.Cancel = True
                            MsgBox("FOR " & ForVariable & ": improper variables.", vbCritical)
                            Exit For
                        End If
                        CharVariable = True
                    End If

                    Dim StepSize As Single
                    StepSize = 1
                    y = InStr(LCase(CurrentLine), " step ")
                    If y > 0 Then  'STEP is specified
                        ' Mid starts at the space after "step", which Val skips. So "step 2" gives
                        ' 2, "step -1" counts down, and text that is not a number gives 0, which
                        ' is rejected.
                        StepSize = Val(Strings.Mid(CurrentLine, y + 5, Len(CurrentLine)))
                        If StepSize = 0 Then
                            Macro.Cancel = True
                            MsgBox("Illegal step size of 0 in FOR-NEXT.", vbCritical)
                            Exit For
                        End If
                    End If

                    'construct the code sequence to be repeated within the loop
                    Dim LoopString As String
                    LoopString = ""
                    ' The body is every line strictly between the FOR and NEXT lines, trimmed and
                    ' joined with CRLF.
                    For J = I + 1 To EndOfLoop - 1
                        LoopString = LoopString & Trim(MacroLines(J)) + vbNewLine
                    Next

                    'loop through the sequence
                    If LoopString = "" Then
                        Macro.Cancel = True
                        MsgBox("FOR " & ForVariable & " without NEXT " & ForVariable & ".", vbCritical)
                        Exit For
                    End If

                    ' Start, EndValue and StepSize are Singles read once, so the body cannot
                    ' change how many passes are made.
                    For Index = Start To EndValue Step StepSize
                        Macro.LeaveLoop = False
                        ' The result is stored back into LoopString, while substitution goes into
                        ' a separate copy. The "{i}" placeholder therefore survives for the next
                        ' pass.
                        LoopString = ReplaceCalls(LoopString, 0)
                        If Not CharVariable Then 'both start and end values are defined values not characters
                            ' Replace is case-sensitive here and ForVariable is in lower case, so
                            ' the body must write the variable in lower case, as in "{i}".
                            SingleMacro = Replace(LoopString, ForVariable, GRoundOff(Index, StepSize))
                        Else
                            ' Character loops substitute the letter itself. For "a to c" the
                            ' passes insert "a", "b" and "c".
                            SingleMacro = Replace(LoopString, ForVariable, Chr(Index))
                        End If


                        Debug.Print(SingleMacro & vbCrLf & Str(Macro.LeaveLoop))
                        ' Each pass is a full nested run. Cancel or LeaveLoop set inside it ends
                        ' this loop.
                        MacroLoaded = InterpretThisMacro(SingleMacro, False, False, True)
                        Debug.Print(SingleMacro & vbCrLf & Str(Macro.LeaveLoop))
                        If Macro.Cancel = True Then Exit For
                        If Macro.LeaveLoop Then
                            Macro.LeaveLoop = False
                            Exit For
                        End If
                    Next

                    ' Resumes after the NEXT line, so the body lines are not run again at this
                    ' level.
                    I = EndOfLoop
                End If
            End If

            'handle time_variable intervals
            If Len(CurrentLine) > 20 Then
                ' The prefix is 19 characters long, and the line must be longer than 20, so at
                ' least one start token is present.
                If LCase(Strings.Left(CurrentLine, 19)) = "for time_intervals " Then
                    Dim CommandFor As String 'the commands between "for..." and "next..." statements
                    NextFound = False
                    Skip = True
                    For EndOfLoop = I To UBound(MacroLines)
                        If LCase(Trim(MacroLines(EndOfLoop))) = "next time_intervals" Then
                            NextFound = True
                            Exit For
                        End If
                    Next
                    ' The error is reported but parsing carries on. The Cancel flag then stops the
                    ' nested runs and the outer line loop.
                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR time_intervals without NEXT time_intervals.", vbCritical)
                    End If

                    ' Mid from position 19 starts at the space after the keyword. For "for
                    ' time_intervals T1 to T2", TempString is "T1 to T2" and StartTime is "T1".
                    TempString = Trim(Strings.Mid(CurrentLine, 19, Len(CurrentLine)))
                    Lines = InStr(TempString, " ")
                    Dim EndTime As String
                    If Lines > 0 Then StartTime = Trim(Strings.Mid(TempString, 1, Lines))
                    If StartTime = "" Then
                        Macro.Cancel = True
                        MsgBox("No start time specified.", vbCritical)
                    End If
                    Lines = InStr(LCase(CurrentLine), " to ")
                    If Lines < 2 Then
                        Macro.Cancel = True
                        MsgBox("No TO.", vbCritical)
                    End If
                    ' Starting at Lines + 3 picks up the space after "to", so EndTime is "T2"
                    ' before the selection words are removed.
                    EndTime = Trim(Strings.Mid(CurrentLine, Lines + 3, Len(CurrentLine)))
                    ' A trailing selected or within_selected limits the loop below and is not part
                    ' of the end time.
                    EndTime = Trim(Replace(Replace(EndTime, "within_selected", "", Compare:=CompareMethod.Text), "selected", "", Compare:=CompareMethod.Text))
                    If EndTime = "" Then
                        Macro.Cancel = True
                        MsgBox("No end time specified.", vbCritical)
                    End If
                    Dim FirstSample As Integer
                    Dim LastSample As Integer
                    FirstSample = 0
                    ' By default the search covers every sample index, from 0 to Samples - 1.
                    LastSample = ALVAREL.Samples - 1
                    ' The selection limits apply only when the cursor actually has a selection.
                    ' Otherwise the whole recording is searched.
                    If InStr(LCase(CurrentLine), " within_selected") > 1 Or InStr(LCase(CurrentLine), " selected") > 1 Then
                        If zCursor.Selected Then
                            FirstSample = zCursor.FromSample
                            LastSample = zCursor.ToSample
                        End If
                    End If

                    'construct the code sequence to be repeated within the loop
                    CommandFor = ""
                    For J = I + 1 To EndOfLoop - 1
                        CommandFor = CommandFor & Trim(MacroLines(J)) + vbNewLine
                    Next

                    Dim SvTimeSample As Integer
                    Dim EvTimeSample As Integer
                    SvTimeSample = FirstSample

                    ' Each pass searches for the next start time from the end of the previous
                    ' interval, the first from FirstSample. It then selects that interval before
                    ' running the body. A start time not found (-1) ends the loop.
                    Do
                        SvTimeSample = GetSampleFromTime(SvTimeSample, StartTime)
                        If SvTimeSample < FirstSample Then Exit Do
                        ' Ends the loop when the start is found at or past LastSample - 1, which
                        ' leaves no room for an interval after it.
                        If SvTimeSample >= LastSample - 1 Then Exit Do
                        EvTimeSample = GetSampleFromTime(SvTimeSample, EndTime)
                        ' An end time not found after the start, or found at the same sample,
                        ' stops the loop, which also prevents an endless repeat.
                        If EvTimeSample <= SvTimeSample Then Exit Do
                        ' Str puts a leading space before positive numbers, so the result reads
                        ' "select data from 120 to 480". It is run through Interpret_Select so the
                        ' body acts on that interval.
                        TempString = "select data from" & Str(SvTimeSample) & " to " & Str(EvTimeSample)
                        Interpret_Select(TempString)

                        MacroLoaded = InterpretThisMacro(CommandFor, False, False, True)
                        If Macro.Cancel Then Exit Do
                        ' The next start time is searched from the end of this interval, so
                        ' intervals do not overlap.
                        SvTimeSample = EvTimeSample
                    Loop

                    I = EndOfLoop
                End If

            End If

            'handle marker pair intervals
            If Len(CurrentLine) > 20 Then
                ' For "for marker_pair a to c", TempString becomes "a to c" and " to " is found at
                ' 2.
                If LCase(Strings.Left(CurrentLine, 16)) = "for marker_pair " Then
                    Dim CommandFor As String 'the commands between "for..." and "next..." statements
                    NextFound = False
                    Skip = True
                    For EndOfLoop = I To UBound(MacroLines)
                        If LCase(Trim(MacroLines(EndOfLoop))) = "next marker_pair" Or LCase(Trim(MacroLines(EndOfLoop))) = "next marker_pairs" Then
                            NextFound = True
                            Exit For
                        End If
                    Next
                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR marker_pair without NEXT marker_pair.", vbCritical)
                    End If

                    TempString = Trim(Strings.Mid(CurrentLine, 16, Len(CurrentLine)))
                    If TempString = "" Then
                        Macro.Cancel = True
                        MsgBox("No markers specified.", vbCritical)
                    End If
                    Lines = InStr(LCase(TempString), " to ")
                    ' A value below 2 also covers a missing " to " (0), because some marker text
                    ' must come before it.
                    If Lines < 2 Then
                        Macro.Cancel = True
                        MsgBox("No TO.", vbCritical)
                    End If
                    ' NextFound is reused here as a parse flag. It is set when either marker
                    ' parses, so only both failing gives the syntax error.
                    NextFound = False
                    Dim Marker1 As String
                    Dim Marker2 As String

                    ' Left takes the marker and its trailing space, and Trim keeps "a", which
                    ' gives code 97.
                    Marker1 = Trim(Strings.Left(TempString, Lines))
                    If Marker1 = "" Then Marker1 = "aaargh" 'fool the test in case of "" with a guaranteed failure
                    If Len(Marker1) = 1 Then 'it's a letter or a number
                        Marker1AscII = Strings.Asc(Marker1)
                        NextFound = True
                    Else 'check for n(#)
                        If LCase(Strings.Left(Marker1, 2)) = "n(" And Len(Marker1) > 2 Then 'we have n(#):
                            ' Val stops at the closing bracket, so "n(5)" gives 5.
                            Marker1AscII = Val(Strings.Mid(Marker1, 3, Len(Marker1)))
                            NextFound = True
                        End If
                    End If
                    ' Mid from Lines + 3 starts at the space after "to", so "c" gives code 99.
                    Marker2 = Trim(Strings.Mid(TempString, Lines + 3, Len(TempString)))
                    If Marker2 = "" Then Marker2 = "aaargh" 'fool the test in case of "" with a guaranteed failure
                    If Len(Marker2) = 1 Then 'it's a letter or a number
                        Marker2ASCII = Strings.Asc(Marker2)
                        NextFound = True
                    Else 'check for n(#)
                        If LCase(Strings.Left(Marker2, 2)) = "n(" And Len(Marker2) > 2 Then 'we have n(#):
                            Marker2ASCII = Val(Strings.Mid(Marker2, 3, Len(Marker2)))
                            NextFound = True
                        End If
                    End If
                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR marker_pair syntax error.", vbCritical)
                    End If

                    'construct the code sequence to be repeated within the loop
                    CommandFor = ""
                    For J = I + 1 To EndOfLoop - 1
                        CommandFor = CommandFor & Trim(MacroLines(J)) + vbNewLine
                    Next
                    ' The range is inclusive. For a to c, the codes 97, 98 and 99 are each tried
                    ' in turn.
                    For MarkerV = Marker1AscII To Marker2ASCII
                        ' Codes for which no marker exists are skipped without running the body.
                        If Exists_Marker(Chr(MarkerV), False, False) Then
                            ' Both ends name the same marker, written as n(code). For code 97 the
                            ' command is "select between_markers all_samples marker1 n(97) marker2
                            ' n(97)".
                            TempString = "select between_markers all_samples marker1 n(" & Trim(Str(MarkerV)) & ") marker2 n(" & Trim(Str(MarkerV)) & ")"
                            Interpret_Select(TempString)
                            MacroLoaded = InterpretThisMacro(CommandFor, False, False, True)
                        End If
                        If Macro.Cancel Then Exit For
                    Next

                    I = EndOfLoop
                End If

            End If

            'handle Loops_in_a-row
            If Len(CurrentLine) > 16 Then
                ' For "for more marker b", Mid from position 16 starts at the trailing space, so
                ' Trim leaves "b".
                If LCase(Strings.Left(CurrentLine, 16)) = "for more marker " Then
                    Dim CommandFor As String 'the commands between "for..." and "next..." statements
                    NextFound = False
                    Skip = True
                    For EndOfLoop = I To UBound(MacroLines)
                        If LCase(Trim(MacroLines(EndOfLoop))) = "next marker" Then
                            NextFound = True
                            Exit For
                        End If
                    Next
                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR more marker without NEXT marker.", vbCritical)
                    End If

                    TempString = Trim(Strings.Mid(CurrentLine, 16, Len(CurrentLine)))
                    If TempString = "" Then
                        Macro.Cancel = True
                        MsgBox("No marker specified.", vbCritical)
                    End If

                    NextFound = False
                    Dim Marker1 As String

                    Marker1 = TempString
                    If Len(TempString) > 1 Then
                        ' Text longer than one character that is not n(#) is cut to its first
                        ' character. So "bx" is read as marker "b".
                        If LCase(Strings.Left(TempString, 2)) <> "n(" Then Marker1 = Trim(Strings.Left(TempString, 1))
                    End If
                    If Marker1 = "" Then Marker1 = "aaargh" 'fool the test in case of "" with a guaranteed failure
                    If Len(Marker1) = 1 Then 'it's a letter or a number
                        Marker1AscII = Strings.Asc(Marker1)
                        NextFound = True
                    Else 'check for n(#)
                        If LCase(Strings.Left(Marker1, 2)) = "n(" And Len(Marker1) > 2 Then 'we have n(#):
                            Marker1AscII = Val(Strings.Mid(Marker1, 3, Len(Marker1)))
                            NextFound = True
                        End If
                    End If

                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR more marker syntax error.", vbCritical)
                    End If

                    'construct the code sequence to be repeated within the loop
                    CommandFor = ""
                    For J = I + 1 To EndOfLoop - 1
                        CommandFor = CommandFor & Trim(MacroLines(J)) + vbNewLine
                    Next
                    Dim DoItAgain As Boolean
                    ' Exists_Marker is called with True as its third argument. The loop repeats
                    ' until that call returns False or Cancel is set, so that call or the body
                    ' must change state for the loop to end.
                    Do
                        DoItAgain = Exists_Marker(Chr(Marker1AscII), False, True)
                        If DoItAgain Then MacroLoaded = InterpretThisMacro(CommandFor, False, False, True)
                        If Macro.Cancel Then Exit Do
                    Loop Until DoItAgain = False

                    I = EndOfLoop
                End If

            End If

            'handle criterion values
            If Len(CurrentLine) > 26 Then
                ' The prefix is 26 characters long, including its trailing space.
                If LCase(Strings.Left(CurrentLine, 26)) = "for more criterion_values " Then
                    Dim CommandFor As String 'the commands between "for..." and "next..." statements
                    NextFound = False
                    Skip = True
                    For EndOfLoop = I To UBound(MacroLines)
                        If LCase(Trim(MacroLines(EndOfLoop))) = "next criterion_value" Then
                            NextFound = True
                            Exit For
                        End If
                    Next
                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR MORE criterion_values without NEXT criterion_value.", vbCritical)
                    End If

                    ' Mid from position 26 keeps the arguments after the keyword. They are wrapped
                    ' into "select criterion_value <arguments> next ", so each pass asks for the
                    ' next matching value.
                    TempString = LCase(Strings.Mid(CurrentLine, 26, Len(CurrentLine)))
                    TempString = "select criterion_value " & Trim(TempString) & " next "

                    'construct the code sequence to be repeated within the loop
                    CommandFor = ""
                    For J = I + 1 To EndOfLoop - 1
                        CommandFor = CommandFor & Trim(MacroLines(J)) + vbNewLine
                    Next
                    Do
                        If Macro.Cancel Then Exit Do
                        ' A False return is treated as an error and cancels the whole macro. The
                        ' normal way out is a call that leaves zCursor with no selection.
                        NextFound = Interpret_SelectCriterion(TempString)
                        If Not NextFound Then
                            Macro.Cancel = True
                            Exit Do
                        End If
                        ' The body runs only while a value is selected. The Loop Until test then
                        ' ends the loop as soon as the selection is cleared.
                        If zCursor.Selected Then
                            MacroLoaded = InterpretThisMacro(CommandFor, False, False, True)
                        End If
                    Loop Until zCursor.Selected = False

                    I = EndOfLoop
                End If

            End If
            'handle marker pairs
            If Len(CurrentLine) > 22 Then
                ' For "for more marker_pairs a c", Mid from position 22 starts at the space, so
                ' TempString is "a c".
                If LCase(Strings.Left(CurrentLine, 22)) = "for more marker_pairs " Then
                    Dim CommandFor As String 'the commands between "for..." and "next..." statements
                    NextFound = False
                    Skip = True
                    For EndOfLoop = I To UBound(MacroLines)
                        If LCase(Trim(MacroLines(EndOfLoop))) = "next marker_pair" Or LCase(Trim(MacroLines(EndOfLoop))) = "next marker_pairs" Then
                            NextFound = True
                            Exit For
                        End If
                    Next
                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR more marker_pairs without NEXT marker_pair.", vbCritical)
                    End If

                    TempString = Trim(Strings.Mid(CurrentLine, 22, Len(CurrentLine)))
                    If TempString = "" Then
                        Macro.Cancel = True
                        MsgBox("No markers specified.", vbCritical)
                    End If
                    Lines = InStr(LCase(TempString), " ")
                    ' With a single marker and no space, InStr returns 0, so the text is doubled.
                    ' "a" becomes "a a", and the pair's two ends then use the same marker.
                    If Lines < 2 Then
                        TempString = TempString & " " & TempString
                        Lines = InStr(LCase(TempString), " ")
                    End If
                    NextFound = False
                    Dim Marker1 As String
                    Dim Marker2 As String

                    Marker1 = Trim(Strings.Left(TempString, Lines))
                    If Marker1 = "" Then Marker1 = "aaargh" 'fool the test in case of "" with a guaranteed failure
                    If Len(Marker1) = 1 Then 'it's a letter or a number
                        Marker1AscII = Strings.Asc(Marker1)
                        NextFound = True
                    Else 'check for n(#)
                        If LCase(Strings.Left(Marker1, 2)) = "n(" And Len(Marker1) > 2 Then 'we have n(#):
                            Marker1AscII = Val(Strings.Mid(Marker1, 3, Len(Marker1)))
                            NextFound = True
                        End If
                    End If
                    ' Marker2 starts as a copy of Marker1, so it keeps that code if the second
                    ' marker fails to parse.
                    Marker2ASCII = Marker1AscII

                    ' Mid starts at the space found above, and Trim removes it. "a c" gives "c".
                    Marker2 = Trim(Strings.Mid(TempString, Lines, Len(TempString)))
                    If Marker2 = "" Then Marker2 = "aaargh" 'fool the test in case of "" with a guaranteed failure
                    If Len(Marker2) = 1 Then 'it's a letter or a number
                        Marker2ASCII = Strings.Asc(Marker2)
                        NextFound = True
                    Else 'check for n(#)
                        If LCase(Strings.Left(Marker2, 2)) = "n(" And Len(Marker2) > 2 Then 'we have n(#):
                            Marker2ASCII = Val(Strings.Mid(Marker2, 3, Len(Marker2)))
                            NextFound = True
                        End If
                    End If

                    If Not NextFound Then
                        Macro.Cancel = True
                        MsgBox("FOR more marker_pairs syntax error.", vbCritical)
                    End If

                    Dim Found1 As Boolean
                    Dim Found2 As Boolean
                    Dim TimeSample As Integer

                    'construct the code sequence to be repeated within the loop
                    CommandFor = ""
                    For J = I + 1 To EndOfLoop - 1
                        CommandFor = CommandFor & Trim(MacroLines(J)) + vbNewLine
                    Next
                    ' Each pass looks for the first marker after zCursor.ToSample, then for the
                    ' second marker after it. This code makes no selection, so the body must move
                    ' the cursor's end forward or every pass finds the same pair.
                    Do
                        Found1 = False
                        Found2 = False
                        ' A negative position means the marker was not found after the given
                        ' sample.
                        TimeSample = GetMarkerPosition(zCursor.ToSample + 1, Marker1AscII, 0, False)
                        If TimeSample >= 0 Then Found1 = True
                        TimeSample = GetMarkerPosition(TimeSample + 1, Marker2ASCII, 0, False)
                        If TimeSample >= 0 Then Found2 = True
                        If Found1 = True And Found2 = True Then MacroLoaded = InterpretThisMacro(CommandFor, False, False, True)
                        If Macro.Cancel Then Exit Do
                    Loop Until Found1 = False Or Found2 = False

                    I = EndOfLoop
                End If
            End If


            'handle IF...END IF construction
            If Len(CurrentLine) > 4 Then 'anything must be at least 5 characters
                ' The test is case-sensitive, so only a lowercase "if " opens a block. "If ..."
                ' goes to Interpret as an ordinary command.
                If Strings.Mid(CurrentLine, 1, 3) = "if " Then 'IF...THEN
                    Dim CommandIf As String
                    Dim Condition As String
                    Dim EndOfIf As Integer
                    Dim Chno As Integer
                    Dim FileName As String
                    NextFound = False
                    Skip = True

                    ' Get_EndIf returns the index of the closing end if line. A value below I + 1
                    ' means none was found.
                    EndOfIf = Get_EndIf(I + 1, MacroLines)
                    If EndOfIf < I + 1 Then
                        Macro.Cancel = True
                        MsgBox("Missing 'end if'.", vbCritical)
                    End If

                    'now determine the condition
                    Condition = Trim(Strings.Mid(CurrentLine, 3, Len(CurrentLine)))
                    Lines = InStr(Condition, " then")
                    ' Cutting at " then" removes the word and everything after it on the line.
                    If Lines > 0 Then Condition = Trim(Strings.Mid(Condition, 1, Lines))
                    ' A condition that starts with '(' and has a later ')' is reduced to the
                    ' bracketed text. After a keyword, as in 'exists_marker n(5)', brackets
                    ' belong to the argument.
                    If InStr(Condition, "(") = 1 And InStr(Condition, ")") > InStr(Condition, "(") Then
                        'it's a condition in parentheses on the command line: extract the condition delimited by parentheses.
                        Condition = Trim(Strings.Mid(Condition, InStr(Condition, "("), InStr(Condition, ")") - InStr(Condition, "(") + 1))
                        TempString = ""
                    Else
                        Lines = InStr(Condition, " ")

                        If Lines > 0 Then
                            'here something after the condition is on the same line, and the condition is NOT in parentheses. Extract the condition and the command
                            TempString = Trim(Strings.Mid(Condition, Lines, Len(Condition)))
                            Condition = Trim(Strings.Mid(Condition, 1, Lines))
                        Else
                            'here the condition is NOT in parentheses and there is nothing after the condition on the command line. Read the conditions from the line following the 'if'.
                            TempString = ""
                        End If
                    End If
                    ' The lower-cased data name is used as a path both for suffix tests and for
                    ' File.Exists.
                    FileName = LCase(ALVAREL.Name)

                    Select Case Condition
                        Case "exists_in_remarks"
                            If Len(TempString) < 1 Then
                                Macro.Cancel = True
                                MsgBox("Exists_in_Remarks: No string specified.", vbCritical)
                            End If
                            ' The test is a case-insensitive substring search of the remarks.
                            ExistsReturn = InStr(LCase(ALVAREL.Remarks), LCase(TempString)) > 0
                        Case "exists_analysis", "exists_parameter"
                            If Len(TempString) < 1 Then
                                Macro.Cancel = True
                                MsgBox("Exists_Analysis/parameter: No analysis or parameter name specified.", vbCritical)
                            End If
                            ExistsReturn = False
                            ' The match is case-insensitive and compares each whole entry against
                            ' the argument.
                            For J = 0 To UBound(Macro.Analysis)
                                If LCase(Macro.Analysis(J)) = LCase(TempString) Then
                                    ExistsReturn = True
                                    Exit For
                                End If
                            Next
                        Case "exists_original_file"
                            ' For "run1_m.exp" the base is "run1_m". Because it ends in "_m", the
                            ' test checks whether "run1.exp" exists. Names without "_m" count as
                            ' original unless root vo2 or pedmeters exists.
                            Lines = InStrRev(FileName, ".exp")
                            FileName = Strings.Mid(FileName, 1, Lines - 1)
                            ' MyMacro is no longer needed at this point, so it is reused to hold
                            ' the last two characters.
                            MyMacro = Strings.Mid(FileName, Len(FileName) - 1, 2)
                            If LCase(MyMacro) = "_m" Then
                                FileName = Strings.Mid(FileName, 1, Len(FileName) - 2) & ".exp"
                                ExistsReturn = IO.File.Exists(FileName)
                            Else
                                If Exists_Root("vo2") Or Exists_Root("pedmeters") Then
                                    'here the macro is already processed vo2 or pedmeters
                                    ExistsReturn = False
                                Else
                                    'otherwise it is an original file
                                    ExistsReturn = True
                                End If
                            End If
                        Case "exists_processed_file"
                            'check if Name contains "_M. If so, always true, if not then exists if the "_m" file exists
                            Lines = InStrRev(FileName, "_m.exp")
                            If Lines > 0 Then
                                ExistsReturn = True
                            Else
                                Lines = InStrRev(FileName, ".exp")
                                FileName = Strings.Mid(FileName, 1, Lines - 1)
                                FileName = FileName & "_m.exp"
                                ExistsReturn = IO.File.Exists(FileName)
                            End If
                        Case "exists_behavior_file", "exists_behaviour_file"
                            ' Works the same way as the processed-file test, using the
                            ' "_behav.exp" suffix.
                            Lines = InStrRev(FileName, "_behav.exp")
                            If Lines > 0 Then
                                ExistsReturn = True
                            Else
                                Lines = InStrRev(FileName, ".exp")
                                FileName = Strings.Mid(FileName, 1, Lines - 1)
                                FileName = FileName & "_behav.exp"
                                ExistsReturn = IO.File.Exists(FileName)
                            End If
                        Case "exists_channel_prefix", "exists_prefix"
                            ' One trailing underscore is removed so that "emg" and "emg_" both
                            ' become "emg_" below. The test is true when any Units entry starts
                            ' with it, ignoring case.
                            If Len(TempString) > 0 Then
                                Lines = InStrRev(TempString, "_")
                                If Lines = Len(TempString) Then
                                    TempString = Strings.Mid(TempString, 1, Lines - 1)
                                End If
                            Else 'not a prefixable channel name
                                Macro.Cancel = True
                                MsgBox("Channel " & TempString & vbNewLine & "No prefixable channel specified.", vbCritical)
                            End If
                            TempString = LCase(TempString & "_")
                            ExistsReturn = False
                            For J = 0 To ALVAREL.Channels - 1
                                If Strings.InStr(LCase(ALVAREL.Units(J)), TempString) = 1 Then
                                    ExistsReturn = True
                                    Exit For
                                End If
                            Next

                        Case "exists_channel_suffix", "exists_suffix"
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No channel suffix specified.", vbCritical)
                            End If
                            ' Only the first word is used, and it must be numeric. For "3" the
                            ' search text is "_3".
                            Lines = InStr(TempString, " ")
                            If Lines > 0 Then TempString = Trim(Strings.Left(TempString, Lines))
                            If Not IsNumeric(TempString) Then
                                Macro.Cancel = True
                                MsgBox("Non-numeric channel suffix found.", vbCritical)
                            End If
                            Lines = Val(TempString)
                            ExistsReturn = False
                            TempString = "_" & TempString
                            For Ch = 0 To ALVAREL.Channels - 1
                                Condition = ALVAREL.Units(Ch)
                                ' "_3" must occur after the first character and end the entry. For
                                ' "emg_3", InStr gives 4, which equals 5 - 2 + 1, so the test is
                                ' true.
                                Lines = InStr(Condition, TempString)
                                If Lines > 1 Then
                                    If Lines = Len(Condition) - Len(TempString) + 1 Then
                                        ExistsReturn = True
                                        Exit For
                                    End If
                                End If
                            Next
                        Case "batch_start", "start_batch"
                            ' True only during batch processing, on the item with BatchIndex 1.
                            ExistsReturn = ((Macro.Batching = True) And (Macro.BatchIndex = 1))
                        Case "exists_channel_title", "exists_channel"
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No channel specified.", vbCritical)
                            End If
                            TempString = Trim(TempString)
                            ' The whole argument text is passed as one channel name, with no split
                            ' at spaces.
                            Chno = GetChannelNumber(TempString)
                            ExistsReturn = (Chno >= 0)
                        Case "no_channel_title", "no_channel"
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No channel specified.", vbCritical)
                            End If
                            Lines = InStr(TempString, " ")
                            ' Only the first word is tested, and the result is true when no
                            ' channel by that name exists.
                            If Lines > 0 Then TempString = Trim(Strings.Left(TempString, Lines))
                            Chno = GetChannelNumber(TempString)
                            ExistsReturn = (Chno < 0)

                        Case "exist_channel_titles", "exist_channels"

                            Dim ChannelCount As Integer
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No channel specified.", vbCritical)
                            End If
                            Dim ChannelArray() As String
                            ' Every space-separated name must resolve. Empty tokens from repeated
                            ' spaces and any "then" token are ignored.
                            ChannelArray = Split(TempString, " ")
                            ChannelCount = UBound(ChannelArray)
                            Dim Bad As Integer
                            Bad = 0
                            For Ch = 0 To ChannelCount
                                TempString = Trim(ChannelArray(Ch))
                                If TempString <> "" And LCase(TempString) <> "then" Then
                                    Chno = GetChannelNumber(TempString)
                                    If Chno < 0 Then Bad = Bad + 1
                                End If
                            Next
                            ' True only when no name failed to resolve, so a single unknown
                            ' channel makes it false.
                            ExistsReturn = Bad = 0
                        Case "exists_column_title", "exists_column"
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No column specified.", vbCritical)
                            End If
                            ' Returns true when MatchColumnTitle gives a non-negative index for
                            ' the argument.
                            Chno = MatchColumnTitle(TempString)
                            ExistsReturn = Chno >= 0
                        Case "exist_column_titles", "exist_columns"
                            Dim ChannelCount As Integer
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No column(s) specified.", vbCritical)
                            End If
                            Dim ChannelArray() As String
                            ' Works like exist_channels, but each name is matched against column
                            ' titles.
                            ChannelArray = Split(TempString, " ")
                            ChannelCount = UBound(ChannelArray)
                            Dim Bad As Integer
                            Bad = 0
                            For Ch = 0 To ChannelCount
                                TempString = Trim(ChannelArray(Ch))
                                If TempString <> "" And LCase(TempString) <> "then" Then
                                    Chno = MatchColumnTitle(TempString)
                                    If Chno < 0 Then Bad = Bad + 1
                                End If
                            Next
                            ExistsReturn = Bad = 0
                        Case "exists_marker"
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No marker specified.", vbCritical)
                            End If
                            Lines = InStr(TempString, " ")
                            ' Only the first word is used as the marker name.
                            If Lines > 0 Then TempString = Trim(Strings.Left(TempString, Lines))
                            ExistsReturn = Exists_Marker(TempString, False, False)
                        Case "exists_marker_pair"
                            If TempString = "" Then
                                Macro.Cancel = True
                                MsgBox("No marker(s) specified.", vbCritical)
                            End If
                            Lines = InStr(TempString, " ")
                            Dim M1 As String
                            ' "a b" tests the pair a and b. A single name is used for both ends of
                            ' the pair.
                            If Lines > 0 Then
                                M1 = Trim(Strings.Mid(TempString, Lines, Len(TempString)))
                                TempString = Trim(Strings.Mid(TempString, 1, Lines))
                            Else
                                M1 = TempString
                            End If
                            ExistsReturn = Exists_Marker_Pair(TempString, M1, False, False)


                        Case Else
                            ' Only conditions written fully in brackets, such as "(x > 2)", reach
                            ' this branch. Any other unknown keyword is rejected.
                            If Mid(Condition, 1, 1) = "(" And Mid(Condition, Len(Condition), 1) = ")" Then
                                'now this should be a conditional expression to evaluate
                                Mid(Condition, 1, 1) = " "
                                Mid(Condition, Len(Condition), 1) = " "
                                Condition = Trim(LCase(Condition))
                                'check for any additional parentheses that might indicate a complex condition: not allowed
                                If InStr(Condition, ")") > 0 Or InStr(Condition, "(") > 0 Then
                                    Macro.Cancel = True
                                    MsgBox("Complex conditionals not allowed: '" & Condition & "'.", vbCritical)
                                End If
                                Dim [Operator] As String
                                [Operator] = ""
                                ' Two-character operators are tested first, so ">=" is not read as
                                ' ">". InStr must be above 1, so an operator at the very start is
                                ' not accepted. "!=" is rewritten as "<>" so its position can be
                                ' found below.
                                If InStr(Condition, ">=") > 1 Then [Operator] = ">="
                                If [Operator] = "" And InStr(Condition, "<=") > 1 Then [Operator] = "<="
                                If [Operator] = "" And InStr(Condition, "<>") > 1 Then [Operator] = "<>"
                                If [Operator] = "" And InStr(Condition, "!=") > 1 Then [Operator] = "<>" : Condition = Replace(Condition, "!=", "<>")
                                If [Operator] = "" And InStr(Condition, "==") > 1 Then [Operator] = "="
                                If [Operator] = "" And InStr(Condition, "=") > 1 Then [Operator] = "="
                                If [Operator] = "" And InStr(Condition, ">") > 1 Then [Operator] = ">"
                                If [Operator] = "" And InStr(Condition, "<") > 1 Then [Operator] = "<"
                                If [Operator] = "" Then
                                    Macro.Cancel = True
                                    MsgBox("syntax error in conditional: '" & Condition & "'.", vbCritical)
                                End If
                                Lines = InStr(Condition, [Operator])
                                Dim CP1 As String
                                Dim CP2 As String
                                ' For "x > 2", the operator is at 3, so CP1 = Mid(1, 2) trims to
                                ' "x".
                                CP1 = Strings.Mid(Condition, 1, Lines - 1)
                                If Len(Condition) < Lines + Len([Operator]) Then
                                    Macro.Cancel = True
                                    MsgBox("syntax error in conditional: '" & Condition & "'.", vbCritical)
                                End If
                                ' The operand starts one character past the end of the operator,
                                ' so a space must follow the operator. "x > 2" gives "2". For "x
                                ' == 2", the first "=" is found and the skipped character is the
                                ' second "=".
                                CP2 = Strings.Mid(Condition, Lines + Len([Operator]) + 1, Len(Condition))
                                CP1 = Trim(CP1)
                                CP2 = Trim(CP2)

                                'now check for macro parameters in conditon and replace with the numeric values.

                                CP1 = ScanForParameter(CP1)
                                CP1 = ScanForRemarksParameter(CP1)
                                CP2 = ScanForParameter(CP2)
                                CP2 = ScanForRemarksParameter(CP2)
                                If IsAnExpression(CP1) Then CP1 = Trim(Str(GetGeneralResult(CP1)))
                                If IsAnExpression(CP2) Then CP2 = Trim(Str(GetGeneralResult(CP2)))
                                Dim Value1 As Single
                                Dim Value2 As Single
                                Value1 = GetValue(CP1, 0)
                                Value2 = GetValue(CP2, 0)
                                [Operator] = Trim([Operator])
                                ' Both sides must resolve to values, because comparing against
                                ' Missing would give a meaningless result.
                                If Value1 = Missing Or Value2 = Missing Then
                                    Macro.Cancel = True
                                    MsgBox("syntax error in conditional: '" & [Operator] & "'.", vbCritical)
                                End If
                                ' The comparisons are made on Single values, so "=" is an exact
                                ' floating-point equality test.
                                Select Case [Operator]
                                    Case "="
                                        ExistsReturn = (Value1 = Value2)
                                    Case ">"
                                        ExistsReturn = (Value1 > Value2)
                                    Case "<"
                                        ExistsReturn = (Value1 < Value2)
                                    Case "<>"
                                        ExistsReturn = (Not (Value1 = Value2))
                                    Case ">="
                                        ExistsReturn = (Value1 >= Value2)
                                    Case "<="
                                        ExistsReturn = (Value1 <= Value2)
                                    Case Else
                                        Macro.Cancel = True
                                        MsgBox("syntax error in conditional: '" & [Operator] & "'.", vbCritical)
                                End Select
                            Else
                                Macro.Cancel = True
                                MsgBox("Cannot interpret conditional:" & vbNewLine & "'" & Condition & "' not recognized.", vbCritical)
                            End If

                    End Select

                    ' Any parse or argument error above stops the macro here, before the block
                    ' body runs.
                    If Macro.Cancel Then Return 0

                    CommandIf = ""
                    ' The block text is the lines strictly between the IF line and its end if,
                    ' trimmed and joined with CRLF.
                    For J = I + 1 To EndOfIf - 1
                        CommandIf = CommandIf & Trim(MacroLines(J)) + vbNewLine
                    Next

                    I = EndOfIf 'increment I to end of if
                    'handle any command after the Condition in the . if   statement.
                    CommandIf = Get_Boolean_Macro_String(ExistsReturn, CommandIf)


                    ' LeaveLoop is cleared before the nested run, so only an exit for inside this
                    ' body can set it.
                    Macro.LeaveLoop = False
                    MacroLoaded = InterpretThisMacro(CommandIf, False, False, True)
                    ' An EXIT FOR inside the body also ends the loop body around this IF.
                    If Macro.LeaveLoop Then Return -1
                End If
            End If

            ' JumpToEnd makes each enclosing level stop at its next check, and all of them return
            ' -1.
            Select Case LCase(CurrentLine)
                Case "exit_macro", "exit macro"
                    Macro.JumpToEnd = True
                    Exit For
                Case "endif", "end if" 'probably rare and unneccessary, but provided just in case
                    Skip = True 'there should always be a previous if in which case nothing happens, unless Stop Here case was imposed.
                Case Else
                    ' This test is case-sensitive. A line starting with lowercase "sub " ends the
                    ' macro in the same way as exit_macro.
                    If Mid(CurrentLine, 1, 4) = "sub " Then  'this should be a sub reached by catching/flowing into it, so declare End of Macro. Probably wrong, just to help debug
                        Macro.JumpToEnd = True
                        Exit For
                    End If
            End Select

            ' Only lines that no handler above claimed reach Interpret. A False result is
            ' reported, logged as an error and cancels the macro.
            If Skip = False Then
                Skip = Interpret(CurrentLine)
                If Skip = False Then
                    MsgBox("INTERPRET error, command " & CurrentLine)
                    Dim log As NLog.Logger = NLog.LogManager.GetCurrentClassLogger
                    log.Error("INTERPRET error, command: " & CurrentLine)
                    Macro.Cancel = True
                End If
            End If
            If Macro.Cancel Then Exit For
            EndOfLoop = I
        Next
        Macro.IgnoreMarkerErrors = False
        TempString = "Macro" & Str(Macro.ThisMacro) & " line" & Str(I)
        Sw.Stop()
        ' Format "#.000" shows 0.25 seconds as ".250". The status text ends up naming the last
        ' line handled and the elapsed time.
        If EndOfLoop <= UBound(MacroLines) Then TempString = TempString & " " & MacroLines(EndOfLoop) & " (completed, took " & Format(Sw.ElapsedMilliseconds / 1000, "#.000") & " seconds)"
        FrmSplitALVAREL.ToolStripStatusLabel1.Text = TempString
        ' JumpToEnd is tested before Cancel, so exit_macro returns -1 even if Cancel was also set.
        If Macro.JumpToEnd Then Return -1
        If Macro.Cancel Then Return 0
        Return -1
    End Function

End Module
