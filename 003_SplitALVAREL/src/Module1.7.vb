' Interprets one line of a macro script and runs the command it names. The line is first echoed to
' the macro text box, and comment or section lines are skipped. Whitespace is then normalised and
' the lower-cased first word chooses a branch, which is usually an Interpret_* handler given the
' whole line. A few commands are handled inline: changes to the Macro.Analysis list, unit
' conversion, undo and the error flag. The result is True when the command succeeded or is
' accepted without action, and False otherwise. The progress bar is hidden after every branch.
Imports LibExpeData.Constants
Imports System.Windows.Forms.DataVisualization.Charting
Imports LibExpeData.Analysis
Imports LibDataAnalysis.zFFT

Partial Public Module Module1

    Public Function Interpret(ByVal InputString As String) As Boolean

        FrmSplitALVAREL.TxtMacro.Text &= "'Interpret: " & InputString & ControlChars.NewLine
        ' Only spaces and tabs are trimmed here. This copy keeps its original case and inner
        ' spacing and is what the statcommand and transform branches receive.
        Dim TrimmedInput As String = InputString.Trim(" "c, ControlChars.Tab)
        ' Lines starting with an apostrophe, bracket or slash count as comments or headers and
        ' succeed without doing anything. A blank line gives an empty first character and falls
        ' through to the dispatch.
        Select Case Mid(TrimmedInput, 1, 1)
            Case "'", "[", "/"
                Return True
        End Select

        'Get rid of bad separators formats.
        InputString = Replace(InputString, ControlChars.Tab, " ")
        ' Each pass halves runs of spaces, so four spaces become one. Runs of five or more still
        ' leave a double space, which Split turns into an empty element.
        InputString = Replace(InputString, "  ", " ")
        InputString = Replace(InputString, "  ", " ")
        InputString = Trim(InputString)

        ' Param is lower-cased for matching keywords, while RawParam keeps the original case.
        Dim Param() As String = Split(LCase(InputString), " ")
        Dim RawParam() As String = Split(InputString, " ") 'for text...

        Dim i As Integer = 0
        Dim j As Integer = ALVAREL.Samples - 1
        i = -1
        j = -1
        ' The leading space means "selected" is only matched as a later word. The cursor range is
        ' used only when a selection actually exists.
        If InStr(LCase(InputString), " selected") > 0 And zCursor.Selected Then
            i = zCursor.FromSample
            j = zCursor.ToSample
        Else
            i = GetStringParameterInteger(InputString, "from")
            j = GetStringParameterInteger(InputString, "to")
        End If

        ' A negative start becomes the first sample. An end that is missing, negative or past the
        ' data becomes the last sample, so with 1000 samples "to 5000" gives 999.
        If i < 0 Then i = 0
        If j < 0 Or j >= ALVAREL.Samples Then j = ALVAREL.Samples - 1

        Dim NAD As String = ""
        Dim TimeUnits As String = "seconds"

        Dim Criterion As String = ""
        Dim Criterion2 As String = ""

        Dim Tolerance As Single = 0
        Dim Tolerance2 As Single = 2 'NE

        ' Split always returns at least one element, so Param(0) exists even for an empty line.
        Select Case Param(0)
            Case "get_z" : Interpret = Interpret_Get_z(InputString)
            Case "get_lag" : Interpret = Interpret_Get_Lag(InputString)
            Case "interpolate" : Interpret = Interpret_Interpolate(InputString)

            Case "use_analysis", "use_parameter"
                ' The name is stored in the first empty slot. If every slot is full, nothing is
                ' stored but True is still returned.
                If UBound(Param) < 1 OrElse Param(1) = "" Then
                    Interpret = False
                Else
                    For a = 0 To UBound(Macro.Analysis)
                        If Macro.Analysis(a) = "" Then
                            Macro.Analysis(a) = Param(1)
                            Exit For
                        End If
                    Next
                    Interpret = True
                End If
            Case "drop_analysis", "drop_parameter"
                If UBound(Param) < 1 OrElse Param(1) = "" Then
                    Interpret = False
                Else
                    ' Empty slots are skipped, and only the first case-insensitive match is
                    ' dropped.
                    For a = 0 To UBound(Macro.Analysis)
                        If Macro.Analysis(a) = "" Then Continue For
                        If LCase(Macro.Analysis(a)) = LCase(Param(1)) Then
                            ' The slot is overwritten rather than emptied, so use_analysis, which
                            ' fills only empty slots, will not reuse it.
                            Macro.Analysis(a) = "*^(&^(&^(*&^&*^^(&^^%%%" 'something really strange.
                            Exit For
                        End If
                    Next
                    Interpret = True
                End If
            Case "create_criterion" : Interpret = Interpret_Create_Criterion(InputString)
            Case "do" : Interpret = Interpret_Do(InputString)
            Case "active" : Interpret = Interpret_Active(InputString)
            Case "americanize" : Interpret = Interpret_americanize(InputString)

            Case "invoke", "invoke_daemon" : Interpret = Interpret_Invoke(InputString)
            Case "assign", "make", "let", "append" : Interpret = Interpret_Assign(InputString)
            Case "correction", "correct" : Interpret = Interpret_Correction(InputString)
            Case "convert"
                ' Deg C to saturation water vapour pressure in kPa (Tetens formula), or kPa back to
                ' the dew point in deg C, over samples i..j: 20 C gives 2.338 kPa.
                MakeUndo()
                ' The result is True only for the two known conversion names. Values are read from
                ' the Active channel and written to the Target channel after MakeUndo saves a
                ' copy. In reverse, 2.338 kPa gives 237.3*1.342/(17.27-1.342), about 20 C.
                Interpret = Param(1) = "celsius_to_kpa_wvp" Or Param(1) = "kpa_wvp_to_celsius"
                For k As Integer = i To j
                    Dim v As Single = zData(ALVAREL.Active)(k)
                    If Param(1) = "celsius_to_kpa_wvp" Then zData(ALVAREL.Target)(k) = CSng(0.61078 * Math.Exp(17.27 * v / (v + 237.3)))
                    If Param(1) = "kpa_wvp_to_celsius" Then zData(ALVAREL.Target)(k) = CSng(237.3 * Math.Log(v / 0.61078) / (17.27 - Math.Log(v / 0.61078)))
                Next
            Case "create" : Interpret = Interpret_Create(InputString)
            Case "delete", "erase" : Interpret = Interpret_Delete(InputString)
            Case "equalize_channels" : Interpret = Interpret_Equalize_Channels(InputString)
            Case "interpolate_across_criterion" : Interpret = Interpret_Interpolate_Across_Criterion(InputString, False)

            Case "auto_colorize"
                Interpret = True
            Case "ignore_marker_errors", "ignore_errors"
                Dim i2 As Integer = 1
                ' An optional "=" is skipped, so "ignore_errors = true" reads the third word. Any
                ' value other than "true" clears the flag.
                If Param(i2) = "=" Then i2 += 1
                If Param(i2) = "true" Then Macro.IgnoreMarkerErrors = True Else Macro.IgnoreMarkerErrors = False
                Interpret = True

            Case "contiguous" : Interpret = Interpret_Contiguous(InputString)

            Case "extract_data" : Interpret = Interpret_Extract_Columns(InputString)
            Case "extract_by_criterion" : Interpret = Interpret_Extract_By_Criterion(InputString)
            Case "extract_by_interval" : Interpret = Interpret_Extract_By_Interval(InputString)
            Case "findwindow", "find_window" : Interpret = Interpret_NadZenLev(InputString)
            Case "findsection", "find_section" 'not scroll!
                ' find_section runs the same handler as find_window, then puts the cursor range
                ' back so the selection is left unchanged.
                Dim SavedFrom As Integer = zCursor.FromSample
                Dim SavedTo As Integer = zCursor.ToSample

                Interpret = Interpret_NadZenLev(InputString)

                zCursor.FromSample = SavedFrom
                zCursor.ToSample = SavedTo
            Case "getstats"
                Interpret = Interpret_GetStats(InputString)
            Case "macro_message", "message", "prompt", "macro_prompt", "msgbox", "speak", "announce" : Interpret = Interpret_Prompt(InputString)
            Case "make_wheel_pattern" : Interpret = Interpret_Wheel_Pattern(InputString)
            Case "marker", "markers" : Interpret = Interpret_Markers(InputString)
            Case "mask_counter" : Interpret = Interpret_Mask_Counter(InputString)
            Case "save" : Interpret = Interpret_Save(InputString)
            Case "save_csv" : Interpret = Interpret_Save_CSV(InputString, "csv")
            Case "save_daemon_instructions" : Interpret = Interpret_Save_Daemon_Instructions(InputString)
            ' The text option is added to the line so the CSV handler produces the file.
            Case "save_text" : Interpret = Interpret_Save_CSV(InputString & " file_type txt", "csv")
            Case "select", "selection" : Interpret = Interpret_Select(InputString)
            Case "statcommand", "stat_command"
                Interpret = Interpret_StatCommand(TrimmedInput)

            Case "transform", "transformation" : Interpret = Interpret_Transform(TrimmedInput)
            Case "undo"
                ' The whole Active channel is restored from the Undo buffer, regardless of the
                ' from/to range. The loop reuses i as its counter.
                If ALVAREL.CanUndo Then
                    For i = 0 To ALVAREL.Samples - 1
                        zData(ALVAREL.Active)(i) = Undo(i)
                    Next
                    Interpret = True
                Else
                    Interpret = False
                End If

            Case "writestuff", "write_stuff", "write_parameter", "write_string", "writestring", "write_value" : Interpret = Interpret_WriteStuff(InputString)
            Case "writestats" : Interpret = Interpret_WriteStats(InputString)
            Case "xy_to_distance" : Interpret = Interpret_XY_To_Distance(InputString)
            ' Accepted without action so that scripts containing these commands keep running.
            Case "make_temp_data_copy", "overwrite_data_with_copy" : Interpret = True 'Not implemented anymore

            Case "minimum_version" : Interpret = Interpret_Minimum_Version(InputString)
            ' Accepted without action, like the line above.
            Case "no_graphics", "save_expanded" 'limit how far to expand in graphics mode
                Interpret = True 'Not implemented anymore


            Case "reload", "reopen"
                Interpret = Interpret_Reopen(InputString)

            Case "rename_channels"
                CorrectChannelNames()
                Interpret = True

            Case "make_ethoscan_timebudget"
                Interpret = Interpret_Ethoscan_TimeBudget(InputString)
            Case "make_ethoscan_locobudget"
                Interpret = Interpret_Ethoscan_Locobudget(InputString)
            Case "make_ethoscan_btm"
                Interpret = Interpret_Ethoscan_BTM(InputString)
            Case "make_ethoscan_list"
                Interpret = Interpret_Ethoscan_List(InputString)
            Case "make_ethoscan"
                Interpret = Interpret_Ethoscan(InputString)
            Case Else
                ' Unknown words longer than two characters show a message and fail. Shorter ones,
                ' such as a stray "x", succeed silently.
                If Len(Param(0)) > 2 Then
                    MsgBox("Command " & Param(0) & " Not recognized.")
                    Interpret = False
                Else
                    Interpret = True
                End If
        End Select

        ' Runs after every branch, including failures and unknown commands.
        HideProgressBar()

    End Function

End Module
