Imports System.Text
Imports System.Math
Partial Public Module Module1

    ''' <summary>
    ''' Returns True only after the output is written. Every early exit, including an unknown
    ''' destination, returns False.
    ''' </summary>
    Public Function Interpret_Extract_By_Criterion(ByVal Terp As String) As Boolean
        ' Extracts values section by section, sections are defined by the criterion channel:
        '   CRIT_CHANNEL       = criterion channel name.
        '   [SELECTED]         = if specified limits calculations to the region within cursors
        '   [ROOT]             = for a criterion channel resp_x, all the lettered channels resp_A .. resp_K are used
        '   EXTRACT_SOURCES    = list of sources
        '       : root1        = MOST_LEVEL, ZENITH, NADIR, RANGE, MEAN, STDDEV [X%] [No_Zeros] [whole_cycle]
        '       : root2        = MOST_LEVEL, ZENITH, NADIR, RANGE, MEAN, STDDEV [X%] [No_Zeros] [whole_cycle]
        '       {name}         = a parameter read from the remarks
        ' Note: sources without the ":" or "{" prefix are ignored.
        '
        ' X% is the percentage of baseline, default = 100%
        ' [no_zeros] and [whole_cycle] are passed on to the section calculation.
        '
        ' DESTINATION specifies where the output goes, either the clipboard (default), a spreadsheet or string (MacroString2).
        ' DESTINATION = SPREADSHEET will write output to a spreadsheet.
        ' DESTINATION = CLIPBOARD will write output to the clipboard
        ' DESTINATION = STRING will write the output to the macrostring (use in conjunction with TO_STRING).
        ' TO_STRING = ON, alias to_string=on, sends output to the macro string, not the clipboard, usually for later saving.
        '
        ' DATE_TIME adds a date and time column, START_HOUR shows the start of the section instead of its middle.
        ' If [COLUMNS] is specified then the animal ID column is removed.
        '
        Dim CriterionChannel As String
        Const MostLevel As String = "most_level"
        ' Each array has 21 slots, and the lettered loop fills at most 11 (A..K).
        Dim CriterionFound() As Integer = New Integer(20) {}
        Dim SectionStarts() As Integer = New Integer(20) {}, SectionEnds() As Integer = New Integer(20) {}
        Dim SearchRangeStartSample As Integer = 0, SearchRangeEndSample As Integer = 0
        Dim LastSample As Integer
        Dim i, ii As Integer
        Dim RootChannelNumbers() As Integer, Min, Max As Single
        Dim s, s2 As String
        Dim s1 As String = ""
        Dim sX As StringBuilder
        Dim Samp, j, k As Integer
        Dim Value As Single
        Dim RootNames() As String, HeaderNames() As String, RootPercents() As Integer
        Dim RootWholeCycle() As Boolean, RootNoZeros() As Boolean
        Dim Labels() As String, RootCycleNo As Integer
        Dim SelectedOnly, ToStringOnly As Boolean
        Dim ErrMessage As String
        Dim RootNoNumber() As Integer
        Dim AnimalIDLabel As Boolean
        Dim Destination As String
        Dim DateandTime, StartHour As Boolean
        Dim RootNamesPresent As Boolean
        Dim SplitText() As String
        Dim got As Integer
        Dim InternationalDate As Boolean = True ' use international dates and times

        ' Delete tabs and double spaces, make searching easier
        Terp = Replace(Terp, vbTab, " ")    ' change tabs to spaces
        Terp = Replace(Terp, "  ", " ")     ' change double spaces to spaces.
        '
        ' Interpret the terp string
        s = LCase(Terp)
        ' Options are found as substrings anywhere in the command. A channel or remark name
        ' containing a keyword such as "root" or "selected" also sets that option.
        DateandTime = (InStr(s, "date_time") > 0)
        StartHour = (InStr(s, "start_hour") > 0)    ' if specified, the time shown is the start of the section
        RootNamesPresent = InStr(s, "root") > 0  ' option to use all lettered resp channels
        SelectedOnly = InStr(s, "selected") > 0  ' option to be read. If true then only data within the cursor region is extracted
        AnimalIDLabel = InStr(s, "columns") > 0
        Destination = "clipboard"
        If InStr(s, "destination") > 0 Then Destination = GetStringParameterString(s, "destination")  ' destination (spreadsheet/clipboard/string)
        ToStringOnly = InStr(s, "to_string") > 0
        ' TO_STRING overrides any DESTINATION.
        If ToStringOnly Then Destination = "string"
        InternationalDate = (InStr(s, "international_date") > 0)   ' if checked, date in international date format
        '
        ' the "CriterionChannel" defines the sections
        ' -----------------------------------
        i = InStr(s, "crit_channel")
        If i < 1 Then
            MsgBox("No criterion channel - cannot proceed", vbExclamation)
            Exit Function
        End If
        j = InStr(i, s, " ")    ' j = position of first space after start of crit channel
        s1 = ""
        If j > i Then   ' i.e. we found a space after the start of the crit channel
            i = InStr(j + 1, s, " ")    ' look for next space after crit channel
            ' The name must be followed by a space and more text. A name at the very end of the
            ' command is rejected.
            If (i < j) Or (i = Len(s)) Then  ' check well formed
                MsgBox("No criterion channel - cannot proceed", vbExclamation)
                Exit Function
            End If
            CriterionChannel = Trim(Mid(s, j + 1, i - j))     ' get criterion channel name
        End If
        CriterionFound(0) = GetChannelNumber(CriterionChannel)
        If CriterionFound(0) < 0 Then
            MsgBox("Bad criterion channel: " + CriterionChannel)
            Exit Function
        End If
        i = InStr(s, "extract_sources")     ' locate the extraction sources
        If i < 1 Then
            MsgBox("No extraction sources specified", vbExclamation)
            Exit Function
        End If
        j = InStr(i, s, " ")
        ' EXTRACT_SOURCES must likewise be followed by at least one more term.
        If (j < i) Or (j = Len(s)) Then  ' check well formed
            MsgBox("No extraction sources specified", vbExclamation)
            Exit Function
        End If
        ' Positions found in the lowercase copy are applied to Terp, so source names keep their
        ' original case.
        s = Mid(Terp, j + 1, Len(s))    ' strip off command name and crit_channel
        ' ":root1 MODE [X%] :root2 MODE [X%] {name}"
        ' where MODE is one of: MOST_LEVEL, ZENITH, NADIR, RANGE, MEAN, STDDEV
        ' the default mode is mean if MODE not present
        ' X% is the percentage of baseline level for the criterion (default is 100%)
        s = Replace(s, ":", vbCrLf & ":")   ' add line breaks to make into multiple lines, one line per item
        s = Replace(s, "{", vbCrLf & "{")
        s = s + vbCrLf  ' add a terminating line break
        SplitText = Split(s, vbCrLf)
        RootNames = New String(UBound(SplitText)) {}    ' prepare arrays
        HeaderNames = New String(UBound(SplitText)) {}
        RootPercents = New Integer(UBound(SplitText)) {}
        RootNoZeros = New Boolean(UBound(SplitText)) {}
        RootWholeCycle = New Boolean(UBound(SplitText)) {}
        Labels = New String(UBound(SplitText)) {}
        ErrMessage = ""
        RootCycleNo = -1
        For i = 0 To UBound(SplitText)
            s = Trim(SplitText(i))
            s = Replace(s, vbTab, " ")    ' change tabs to spaces
            s = Replace(s, "  ", " ")     ' change double spaces to spaces.
            ' The second pass catches runs the first leaves: four spaces become two, then one.
            s = Replace(s, "  ", " ")     ' change double spaces to spaces (again).
            s = Trim(s)
            If s <> "" Then ' prevent blank lines in input
                j = InStr(s, " ")   ' find length of first term
                ' A source needs a term after its name. A bare ":root" has no space and is
                ' skipped.
                If (j > 1) And (Mid(s, 1, 1) = ":") Then
                    ' look for ":" as first character
                    s1 = Trim(Mid(s, 2, j - 1))      ' extract root name
                    If Exists_Root(s1) Then
                        RootCycleNo = RootCycleNo + 1
                        RootNames(RootCycleNo) = s1
                        s = LCase(s)
                        k = InStr(j + 1, s, " ") ' find end of second term
                        If (k > j) And k < Len(s) Then
                            Labels(RootCycleNo) = Trim(Mid(s, j, k - j + 1)) ' second term is the mode
                        Else
                            ' only one item found .. :root
                            Labels(RootCycleNo) = Trim(Mid(s, j, Len(s)))
                        End If
                        RootPercents(RootCycleNo) = 100
                        Select Case Labels(RootCycleNo)
                            Case MostLevel, "zenith", "nadir"
                                If (k > j) And (k < Len(s)) Then  ' test if a value is present for min
                                    ' Only the three characters after the mode are read, with "%"
                                    ' blanked: "50%" gives 50 and "100%" gives 100. Without a
                                    ' value the mode keeps 100.
                                    s1 = Mid(s, k + 1, 3) ' extract percentage
                                    s1 = Replace(s1, "%", " ")
                                    RootPercents(RootCycleNo) = CInt(GetValue(s1, 0))
                                End If
                        End Select
                        If Labels(RootCycleNo) = "" Then Labels(RootCycleNo) = "Mean" ' default
                        ' Position 1 is always ":", so > 1 means the flag appears anywhere on the
                        ' line.
                        RootNoZeros(RootCycleNo) = InStr(s, "no_zeros") > 1
                        RootWholeCycle(RootCycleNo) = InStr(s, "whole_cycle") > 1
                    End If
                Else
                    ' remarks parameter {name}
                    If (Mid(s, 1, 1) = "{") Then
                        RootCycleNo = RootCycleNo + 1
                        ' The braces stay in the name until the channel lookup below treats it as
                        ' a remarks source.
                        RootNames(RootCycleNo) = s
                        Labels(RootCycleNo) = "mean"
                    End If
                End If
            End If
        Next i
        If RootCycleNo < 0 Then
            MsgBox("No extracted data sources found.")
            Exit Function
        End If
        ' Only RootNames is cut down to the used entries. The other per-source arrays keep their
        ' full size and are read only up to RootCycleNo.
        ReDim Preserve RootNames(RootCycleNo)
        RootNoNumber = New Integer(UBound(RootNames)) {}
        RootChannelNumbers = New Integer(UBound(RootNames)) {}

        ' These are seeds that the lettered loop narrows to the actual suffix span.
        Min = 1000
        Max = 0
        s1 = LCase(CriterionChannel)
        j = GetChannelNumber(s1)
        k = 0
        If j >= 0 Then
            '
            ' handle the lettered resp channels (resp_A .. resp_K)
            ' --------------------------------------------------------
            '
            If (RootNamesPresent And Mid(s1, 1, 4) = "resp") And InStr(s1, "_") > 1 Then
                s = Mid(s1, 1, InStr(s1, "_"))
                For i = 65 To 75
                    s2 = s & Chr(i)
                    j = GetChannelNumber(s2)
                    If j >= 0 Then
                        CriterionFound(k) = j
                        ' Each letter owns a block of eight section suffixes: resp_A gives 1..8,
                        ' resp_C gives (67-64)*8 = 24, so 17..24, and resp_K ends at 88. Min and
                        ' Max track the overall suffix span.
                        Value = (i - 64) * 8
                        SectionEnds(k) = Value
                        If Value > Max Then Max = Value
                        Value = Value - 8 + 1
                        If Value < Min Then Min = Value
                        SectionStarts(k) = Value
                        k = k + 1
                    End If
                Next
            Else
                If Mid(s1, 1, 4) = "resp" Then
                    s = UCase(Mid(s1, Len(s1), 1))
                    ' The last character of the name picks the suffix block, so resp_b maps to
                    ' 9..16. A trailing digit has a code below 65 and adds no criterion.
                    got = Asc(s)
                    If got >= 65 Then
                        Value = (got - 64) * 8
                        CriterionFound(0) = j
                        SectionStarts(0) = Value - 8 + 1
                        Min = SectionStarts(0)
                        SectionEnds(0) = Value
                        Max = SectionEnds(0)
                        k = k + 1
                    End If
                Else
                    CriterionFound(0) = j
                    ' Without a lettered name, the criterion's own data range becomes the suffix
                    ' range. The Single limits are rounded when stored in the Integer arrays.
                    FindMinMax(j, Min, Max)
                    SectionStarts(0) = Min
                    SectionEnds(0) = Max
                    k = k + 1
                End If
            End If
        End If
        If k < 1 Then
            MsgBox("Criterion channel(s) not found. Cannot continue.")
            Exit Function
        End If
        '
        ' find the channel numbers of the extraction sources
        ' RootNoNumber(x) - 1 = channel, 2 = channel with suffix number, 3 = remarks parameter
        ' ----------------------------------------------------
        '
        For i = 0 To UBound(RootNames)
            s1 = Trim(RootNames(i))
            If s1 <> "" Then    ' only non-blank root names will have columns
                RootChannelNumbers(i) = GetChannelNumber(s1)  ' find the channel numbers
                If RootChannelNumbers(i) >= 0 Then
                    ' root channel normal operation
                    RootNoNumber(i) = 1
                Else
                    If InStr(s1, "{") = 1 Then
                        ' test for special Criterion-within-section {x}
                        s1 = Replace(s1, "{", " ")
                        s1 = Replace(s1, "}", " ")
                        s1 = Trim(s1)
                        ' A remarks source needs its name after the start of the remarks and an
                        ' underscore after its first character. It is stored without braces and
                        ' rebuilt for each section.
                        If (InStr(LCase(ALVAREL.Remarks), LCase(s1)) > 1) And (InStr(s1, "_") > 1) Then
                            ' column name is in {}, channel name is prefix in the remarks line followed by `_`
                            RootNoNumber(i) = 3
                            RootNames(i) = s1
                        End If
                    Else
                        ' Suffixed sources are resolved by trying the name plus each number in
                        ' Min..Max, e.g. flow1..flow8 for a range of 1..8. The first channel found
                        ' marks the source as type 2.
                        For j = CInt(Min) To CInt(Max)
                            RootChannelNumbers(i) = GetChannelNumber(s1 & Format(j))  ' find the first crit channel
                            If RootChannelNumbers(i) >= 0 Then Exit For
                        Next
                        If RootChannelNumbers(i) >= 0 Then
                            RootNoNumber(i) = 2
                        End If
                    End If
                End If
            End If
        Next
        If ErrMessage <> "" Then
            j = MsgBox(ErrMessage, vbCritical)
            Exit Function
        End If
        '
        ' Create column heading
        ' HeaderNames(x) - used as data identifiers, defined by the mode
        ' -------------------------
        '
        For i = 0 To RootCycleNo
            Select Case LCase(Labels(i))
                Case MostLevel, "level"
                    ' Header codes combine mode, percentage and flags: most_level at 50% with
                    ' whole_cycle and no_zeros gives "L50mwcnz".
                    s = "L" + Format(RootPercents(i), "") + "m"
                Case "nadir"
                    s = "N" + Format(RootPercents(i), "") + "m"
                Case "zenith"
                    s = "Z" + Format(RootPercents(i), "") + "m"
                Case "range"
                    s = "R"
                Case "mean"
                    s = "M"
                Case "stddev", "std_dev"
                    s = "SD"
                Case Else
                    s = "M"
            End Select
            If RootWholeCycle(i) Then s = s + "wc"
            If RootNoZeros(i) Then s = s + "nz"
            HeaderNames(i) = s
        Next
        '
        ' ---- make table header row
        '
        s = ""
        If DateandTime Then s = s + "DateTime" & vbTab
        s = s & "Animal"
        '
        ' ---- add columns, one for each root
        '
        For j = 0 To UBound(RootNames)
            s1 = RootNames(j)
            i = InStrRev(s1, "_")
            ' Text from the last underscore on is dropped when that underscore is past position 2,
            ' so "flow_1" in mean mode heads the column "flow_M".
            If i > 2 Then s1 = Mid(s1, 1, i - 1)
            s1 = s1 & "_" & HeaderNames(j)
            s = s & vbTab & s1
        Next
        s = s & vbCrLf
        sX = New StringBuilder()
        sX.Clear()
        sX.Append(s)
        '
        ' -----algorithm
        ' For each criterion channel and each section suffix that exists,
        '   find the sections of the criterion channel and
        '   write one line per section with a value for each source
        ' 
        '
        ' --- loop over all animals
        '
        For i = 0 To k - 1
            ' k counts the filled slots, so the loop stops at the last filled slot.
            If CriterionFound(i) < 0 Then Exit For
            '
            ' --- loop over specified sections for each animal
            '
            For ii = SectionStarts(i) To SectionEnds(i) ' start/end are controlled by the crit_channel
                If Exists_Suffix(ii) Then
                    ' The cursor region is used only when SELECTED is given and a selection
                    ' exists.
                    If zCursor.Selected And SelectedOnly Then
                        Samp = zCursor.FromSample
                        LastSample = zCursor.ToSample
                    Else
                        Samp = 0
                        LastSample = ALVAREL.Samples - 1
                    End If
                    ' --- loop over all sections for each animal/criterion channel
                    Do
                        GetCriterionSection(Samp, CriterionFound(i), ii, SearchRangeStartSample, SearchRangeEndSample)
                        ' A negative start or an end past LastSample ends the scan for this
                        ' suffix.
                        If SearchRangeStartSample < 0 Or SearchRangeEndSample > LastSample Then Exit Do
                        ' Samp moves past this section before the short-section test, so Continue
                        ' Do cannot find the same section again and loop forever.
                        Samp = SearchRangeEndSample + 2   ' move samp far enought for the next cycle
                        ' start a new line with the time
                        If SearchRangeEndSample - SearchRangeStartSample < 5 Then Continue Do
                        If DateandTime Then
                            If StartHour = False Then   ' offset the date to be the middle of the cycle.
                                If InternationalDate Then
                                    ' The midpoint uses integer division: start 100 and end 161
                                    ' give 100 + 61 \ 2 = 130. The format argument is 5 when
                                    ' international dates are asked for and 3 otherwise.
                                    s = GetSampleDateAndTime(SearchRangeStartSample + (SearchRangeEndSample - SearchRangeStartSample) \ 2, 5, vbTab) & vbTab
                                Else
                                    s = GetSampleDateAndTime(SearchRangeStartSample + (SearchRangeEndSample - SearchRangeStartSample) \ 2, 3, vbTab) & vbTab
                                End If
                            Else ' show the start of the cycle
                                If InternationalDate Then
                                    s = GetSampleDateAndTime(SearchRangeStartSample, 5, vbTab) & vbTab
                                Else
                                    s = GetSampleDateAndTime(SearchRangeStartSample, 3, vbTab) & vbTab
                                End If
                            End If
                            sX.Append(s)
                        End If
                        '
                        s = Format(ii) ' suffix number of the section
                        ' The row label under "Animal" is the section suffix number.
                        sX.Append(s)
                        ' --- now output the data for each root for each data
                        For k = 0 To UBound(RootNames)
                            Select Case RootNoNumber(k)
                                Case 2
                                    s1 = RootNames(k)
                                    j = GetChannelNumber(s1 + Format(ii)) ' find the first crit channel
                                    If j >= 0 Then
                                        Value = FindSection(Labels(k), SearchRangeStartSample, SearchRangeEndSample, RootPercents(k), j, RootNoZeros(k), CriterionFound(i), ii, RootWholeCycle(k))
                                        s = vbTab & Format(Value)
                                    Else
                                        ' A "." keeps the column in place when the suffixed
                                        ' channel does not exist for this section.
                                        s = vbTab & "."
                                    End If
                                    sX.Append(s)
                                Case 1
                                    s1 = RootNames(k)
                                    j = RootChannelNumbers(k)
                                    If j >= 0 Then
                                        Value = FindSection(Labels(k), SearchRangeStartSample, SearchRangeEndSample, RootPercents(k), j, RootNoZeros(k), CriterionFound(i), ii, RootWholeCycle(k))
                                        s = vbTab & Format(Value)
                                    Else
                                        s = vbTab & "."
                                    End If
                                    sX.Append(s)
                                Case 3
                                    ' [special section]
                                    s1 = RootNames(k)
                                    ' The section suffix goes inside the braces, so a source
                                    ' "{dose_}" looks up "{dose_3}" for section 3.
                                    s1 = "{" + s1 + Format(ii) + "}"
                                    s2 = Trim(ScanForRemarksParameter(s1))
                                    If s2 <> "" Then
                                        s = vbTab & s2
                                    Else
                                        s = vbTab & "."
                                    End If
                                    sX.Append(s)
                            End Select
                        Next
                        s = vbCrLf
                        sX.Append(s) ' AppendLine ends lines with a bare LF under Mono
                    Loop
                End If
            Next ii
        Next i
        '
        ' sX contains final report
        sX.Replace(vbTab & vbTab, "")
        s = sX.ToString
        k = InStr(LCase(s), "animal")
        If AnimalIDLabel And (k > 0) And (s <> "") Then s = Global.SplitALVAREL.SplitALVAREL.Interpret.StringConversionUtils.RemoveAnimalIDColumn(s)
        ' --- delete extra tabs and blank lines
        s = Replace(s, vbTab & vbTab, "")
        s = Replace(s, vbTab & vbTab, "")
        s = Replace(s, vbTab & vbTab, "")
        s = Replace(s, vbCrLf & vbCrLf, "")
        i = 0
        Do
            i = i + 1
            j = InStrRev(s, "/")   ' find last time break (i.e. text string is trimmed to last suffix)
            If j > 0 Then
                j = InStr(j, s, vbCrLf)    ' the end of the row that holds it, which is kept
                If j > 0 Then
                    s = Mid(s, 1, j + 1)
                End If
            Else
                Exit Do
            End If
        Loop While i < 3    ' only strip the minimum necessary back to a value
        ' now output results
        Select Case Destination
            Case "clipboard"
                Clipboard.Clear()
                Clipboard.SetText(s)
            Case "spreadsheet"
                StringToSpreadSheet(s, False)
            Case "string"
                Macro.MacroString2 = s
            Case Else
                MsgBox("Extract by criterion: Destination " + Destination + " not recognized.", vbExclamation)
                Exit Function
        End Select
        ' Unless TO_STRING is given, the clipboard ends up holding the trimmed text whatever the
        ' destination, including after spreadsheet output or DESTINATION = STRING.
        If s <> "" Then
            If Not ToStringOnly Then
                Clipboard.SetText(Trim(s))
            Else
                Macro.MacroString2 = s
            End If
        Else
            If Not ToStringOnly Then
                Clipboard.Clear()
            Else
                Macro.MacroString2 = ""
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Uses the cursor region whenever a selection exists, whether or not SELECTED was given. With
    ''' no samples the loop does not run, and Min and Max return 1E+35 and -1E+35.
    ''' </summary>
    Public Sub FindMinMax(ByVal Channel As Integer, ByRef Min As Single, ByRef Max As Single)
        ' find the minimum and maximum of the input channel
        Dim Samp1, Samp2 As Integer
        If zCursor.Selected Then
            Samp1 = zCursor.FromSample
            Samp2 = zCursor.ToSample
        Else
            Samp1 = 0
            Samp2 = ALVAREL.Samples - 1
        End If
        Dim Mi, Ma As Single
        Mi = 1.0E+35
        Ma = -Mi
        Dim i As Integer, X As Single
        For i = Samp1 To Samp2
            X = zData(Channel)(i)
            If X > Ma Then Ma = X
            If X < Mi Then Mi = X
        Next i
        Min = Mi
        Max = Ma
    End Sub
    ''' <summary>
    ''' Looks at channel units, not names. Val reads the leading number after the last underscore,
    ''' so "_7" and "_7a" both give 7.
    ''' </summary>
    Public Function Exists_Suffix(ByVal P As Integer) As Boolean
        ' Check of there are channels with the specified suffix number. eg. _7
        Dim i, j As Integer
        Dim s As String
        Dim N As Single
        For i = 0 To ALVAREL.Channels - 1
            s = ALVAREL.Units(i)
            j = InStrRev(s, "_")
            If (j > 0) And (j < Len(s)) Then
                N = CSng(Val(Mid(s, j + 1, Len(s))))
                If N = P Then Exit For
            End If
        Next
        ' N holds the last value examined. If no unit has a suffix, N stays 0, so P = 0 reports
        ' True.
        Exists_Suffix = (N = P)
    End Function

End Module
