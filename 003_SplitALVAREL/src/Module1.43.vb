' Interprets one text command that asks for per-interval summaries of recorded channels and writes
' them as a tab-separated table. Keywords in the command set the interval length, the suffix
' range, the sample range, the date column and the destination. The text after extract_sources
' lists the columns. Each column is a channel, a channel prefix completed with a numeric suffix,
' or a braced remark. Each column is resolved once into a source kind and channel. Then each
' suffix that Exists_Suffix accepts gets one row per whole interval, filled from FindSection or
' ScanForRemarksParameter. The text goes to the clipboard, a spreadsheet or Macro.MacroString2,
' and the function returns True only after that export.
Partial Public Module Module1

    Public Function Interpret_Extract_By_Interval(ByVal Terp As String) As Boolean
        Dim CommandString As String
        Dim Destination As String
        Dim i As Integer
        Dim SectionValue As Single
        Dim NextIntervalStart As Integer
        Dim IntervalEnd As Integer
        Dim Suffix As Integer
        Dim bExportString As Boolean
        Dim ColumnHeadings() As String
        Dim ExtractCount As Integer
        Dim ExtractSources() As String
        Dim ExtractMethod() As String
        ' One code per extracted column, such as L90M or Mnz, appended to the column's name in the
        ' header line.
        Dim ExtractParams() As String
        Dim ErrMsg As String
        ' Source kind per column: 1 is a fixed channel, 2 is a prefix completed by each row's
        ' suffix, 3 is a remark, and 0 means none of the checks accepted it.
        Dim SourceContent() As Integer
        Dim ChannelNumber() As Integer
        Dim Param As String
        Dim ExtractTime As String
        Dim lParam As Integer
        Dim SuffixMin As Integer
        Dim SuffixMax As Integer
        Dim zVal As Integer
        Dim MinDate As Boolean
        Dim S As Integer
        Dim E As Integer
        Dim StartSS As Integer
        Dim StopSS As Integer
        Dim zCol As String
        Dim InternationalDate As Boolean
        Dim b_SelectedEpoch As Boolean
        Dim bStartHour As Boolean
        Dim zChan As Integer
        Dim StartIntervalSS As Integer
        Dim MethodEnd As Integer
        ' Interval length taken from interval_sec, or interval_min times 60, and added directly to
        ' sample indexes.
        Dim EpochLength As Single
        Dim TempDP As String
        Dim SuppressZeros() As Boolean
        Dim WholeCycleOnly() As Boolean
        Dim PercentmostValue() As Integer
        Dim bColumns As Boolean
        Dim ctxt As Text.StringBuilder

        Dim Primary_Sources() As String
        Dim Param_Offset As Integer
        Dim ExportFileName As String
        Dim bTimeStampFound As Boolean
        Dim bTypeWarned As Boolean

        ' Every early exit below leaves the result False. Keyword tests are substring searches on
        ' the lowercased command, so keyword order does not matter.
        Interpret_Extract_By_Interval = False

        bExportString = False
        InternationalDate = False
        ctxt = New Text.StringBuilder

        '   replace all tabs with spaces
        Terp = Replace(Terp, vbTab, " ")
        Terp = Replace(Terp, "  ", " ")
        ' Lowercased copy used for keyword searches. Terp keeps the original case for column
        ' names, and both have the same length, so positions found here also index Terp.
        Destination = LCase(Terp)

        MinDate = InStr(Destination, "date_time") > 0
        b_SelectedEpoch = InStr(Destination, "selected") > 0
        bStartHour = InStr(Destination, "start_hour") > 0
        bColumns = InStr(Destination, "columns") > 0

        InternationalDate = InStr(Destination, "international_date") > 0

        EpochLength = 0.0
        Dim lMin As Single = Val(GetStringParameterString(Destination, "interval_min"))
        Dim lSec As Integer = Val(GetStringParameterString(Destination, "interval_sec"))
        ' interval_min takes priority over interval_sec and is rounded to whole seconds, so 1.5
        ' gives 90. If neither is positive, the command is refused.
        If lMin > 0 Then
            EpochLength = CInt(lMin * 60)
        ElseIf lSec > 0 Then
            EpochLength = lSec
        Else
            MsgBox("Invalid interval:" & Str(EpochLength) & " sec(s)", MsgBoxStyle.Exclamation)
            Exit Function
        End If


        Param_Offset = InStr(Destination, "suffix_min")
        SuffixMin = 1
        ' The value is read from the space after the keyword, five characters at most, so
        ' suffix_min 3 gives 3. Without the keyword the range defaults to 1 through 24.
        If Param_Offset > 0 And Param_Offset < Len(Destination) Then
            Param_Offset = InStr(Param_Offset + 1, Destination, " ")
            If Param_Offset > 0 Then
                SuffixMin = Val(Mid(Destination, Param_Offset, 5))
            End If
        End If

        Param_Offset = InStr(Destination, "suffix_max")
        SuffixMax = 24
        If Param_Offset > 0 And Param_Offset < Len(Destination) Then
            Param_Offset = InStr(Param_Offset + 1, Destination, " ")
            If Param_Offset > 0 Then
                SuffixMax = Val(Mid(Destination, Param_Offset, 5))
            End If
        End If

        ExportFileName = "clipboard"
        ' The default destination is clipboard. A destination keyword replaces it, and a string
        ' keyword then overrides both.
        If InStr(Destination, "destination") > 0 Then ExportFileName = GetStringParameterString(Destination, "destination")

        bExportString = InStr(Destination, "string") > 0
        If bExportString Then ExportFileName = "string"


        Param_Offset = InStr(Destination, "extract_sources")
        If Param_Offset < 1 Then
            MsgBox("No extraction sources specified", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' E is the space after extract_sources, and everything past it is the source list. A
        ' missing space, or a space at the very end, means there are no sources.
        E = InStr(Param_Offset, Destination, " ")
        If E < Param_Offset Or E = Len(Destination) Then
            MsgBox("No extraction sources specified", MsgBoxStyle.Exclamation)
            Exit Function
        End If


        '   new reading of extraction source
        Destination = Mid(Terp, E + 1, Len(Destination))

        ' Breaking before each : and { puts every source on its own line. The trailing line break
        ' guarantees a final empty entry, which keeps the compaction below within the array
        ' bounds.
        Destination = Replace(Destination, ":", vbCrLf & ":")
        Destination = Replace(Destination, "{", vbCrLf & "{")
        Destination = Replace(Destination, vbTab, " ")
        Destination = Replace(Destination, "  ", " ")
        Destination = Replace(Destination, "  ", " ")
        Destination = Trim(Destination)
        Destination = Destination & vbCrLf

        Primary_Sources = Split(Destination, vbCrLf)
        For i = 0 To UBound(Primary_Sources)
            Param = Trim(Primary_Sources(i))
            ' Lines that start with ":" and are longer than 3 characters are checked, lines
            ' starting with "{" are kept as remarks, and all others are cleared. A name ending in
            ' "_" must match an existing prefix, and any other name must be a known channel.
            If Mid(Param, 1, 1) = ":" And Len(Param) > 3 Then
                '   here seeking the first column name
                Param = Mid(Param, 2, Len(Param))
                ' Only the name before the first space is validated. A line with no space after
                ' the name is kept here but skipped later when headings are built.
                Param_Offset = InStr(Param, " ")
                If Param_Offset > 1 And Param_Offset < Len(Param) Then
                    Param = Trim(Mid(Param, 1, Param_Offset - 1))
                    If Mid(Param, Len(Param), 1) = "_" Then
                        If Not Exists_Prefix(Param) Then
                            Primary_Sources(i) = ""
                        End If
                    Else
                        If GetChannelNumber(Param) < 0 Then
                            Primary_Sources(i) = ""
                        End If
                    End If
                End If
            ElseIf Mid(Param, 1, 1) = "{" And InStr(Param, "}") > 2 Then
                ' Anything after the closing brace is dropped, so only the braced text is kept.
                Primary_Sources(i) = Mid(Param, 1, InStr(Param, "}"))
            Else
                Primary_Sources(i) = ""
            End If
        Next

        ErrMsg = ""
        ' Moves the kept entries to the front. Primary_Sources then ends with one extra empty
        ' slot, which the loops below skip.
        ReDim ExtractSources(UBound(Primary_Sources))
        Param_Offset = 0
        For i = 0 To UBound(Primary_Sources)
            If Primary_Sources(i) <> "" Then
                ExtractSources(Param_Offset) = Primary_Sources(i)
                Param_Offset = Param_Offset + 1
            End If
        Next
        For i = 0 To Param_Offset
            Primary_Sources(i) = ExtractSources(i)
        Next
        ReDim Preserve Primary_Sources(Param_Offset)

        '   Redim arrays for number of extraction 
        ReDim ColumnHeadings(UBound(Primary_Sources))
        ReDim ExtractMethod(UBound(Primary_Sources))
        ReDim PercentmostValue(UBound(Primary_Sources))
        ReDim WholeCycleOnly(UBound(Primary_Sources))
        ReDim SuppressZeros(UBound(Primary_Sources))
        ReDim ExtractParams(UBound(Primary_Sources))

        ' ExtractCount is the last filled index, so -1 means nothing has been found yet.
        ExtractCount = -1
        For i = 0 To UBound(Primary_Sources)
            CommandString = Trim(Primary_Sources(i))
            CommandString = Replace(CommandString, vbTab, " ")
            CommandString = Replace(CommandString, "  ", " ")
            CommandString = Replace(CommandString, "  ", " ")
            CommandString = Trim(CommandString)
            '
            If CommandString <> "" Then
                Param_Offset = InStr(CommandString, " ")
                If Param_Offset > 1 And Mid(CommandString, 1, 1) = ":" Then
                    ExtractCount = ExtractCount + 1
                    ' The heading is the text between ":" and the first space, so ":act_ mean"
                    ' gives "act_". The second word is the method, and MethodEnd marks the
                    ' space after it.
                    ColumnHeadings(ExtractCount) = Trim(Mid(CommandString, 2, Param_Offset - 1))
                    Destination = LCase(CommandString)
                    MethodEnd = InStr(Param_Offset + 1, Destination, " ")
                    If MethodEnd > Param_Offset And MethodEnd < Len(Destination) Then
                        ExtractMethod(ExtractCount) = Trim(Mid(Destination, Param_Offset, MethodEnd - Param_Offset + 1))
                    Else
                        ExtractMethod(ExtractCount) = Trim(Mid(Destination, Param_Offset, Len(Destination)))
                    End If
                    '   method of computation if value is not specified is mean
                    PercentmostValue(ExtractCount) = 100
                    ' For the percentage methods, up to three characters after the method are read
                    ' with % turned into a space, so :act_ most_level 90% gives 90. Other methods
                    ' keep 100.
                    Select Case ExtractMethod(ExtractCount)
                        Case "most_level", "zenith", "nadir"
                            If MethodEnd > Param_Offset And MethodEnd < Len(Destination) Then
                                TempDP = Mid(Destination, MethodEnd + 1, 3)
                                TempDP = Replace(TempDP, "%", " ")
                                PercentmostValue(ExtractCount) = Val(TempDP)
                            End If
                    End Select
                    ' An absent method defaults to Mean. Case is ignored when the codes are built
                    ' below.
                    If ExtractMethod(ExtractCount) = "" Then ExtractMethod(ExtractCount) = "Mean"
                    ' These flags are searched anywhere after the first character of this source's
                    ' line, not only after the method.
                    If InStr(Destination, "no_zeros") > 1 Then SuppressZeros(ExtractCount) = True
                    If InStr(Destination, "whole_cycle") > 1 Then WholeCycleOnly(ExtractCount) = True
                Else
                    '   directly computed remark
                    If Mid(CommandString, 1, 1) = "{" Then
                        ' A remark takes a column and keeps its braces in the heading, which is
                        ' how the next loop recognises it.
                        ExtractCount = ExtractCount + 1
                        ColumnHeadings(ExtractCount) = CommandString
                        ExtractMethod(ExtractCount) = "mean"
                    End If
                End If
            End If
        Next

        ' Without any usable source nothing is exported and the function returns False.
        If ExtractCount < 0 Then
            MsgBox("No extracted data sources found.")
            Exit Function
        End If
        '
        ReDim Preserve ColumnHeadings(ExtractCount)
        ' The fresh SourceContent array starts at 0, so a source that none of the checks below
        ' accept stays kind 0.
        ReDim SourceContent(UBound(ColumnHeadings))
        ReDim ChannelNumber(UBound(ColumnHeadings))
        '   convert Mask to channel number
        For i = 0 To UBound(ColumnHeadings)
            CommandString = Trim(ColumnHeadings(i))
            '
            If CommandString <> "" Then
                ' A heading that is itself a channel name is kind 1, with its channel fixed for
                ' all rows.
                ChannelNumber(i) = GetChannelNumber(CommandString)
                '   assume the channel is simply a channel
                If ChannelNumber(i) >= 0 Then
                    SourceContent(i) = 1
                Else
                    If InStr(CommandString, "{") = 1 Then
                        '   set source as a remark
                        CommandString = Replace(CommandString, "{", " ")
                        CommandString = Replace(CommandString, "}", " ")
                        CommandString = Trim(CommandString)
                        ' A remark is accepted only if its text occurs in ALVAREL.Remarks after
                        ' the first character and contains "_" after its first character.
                        If InStr(LCase(ALVAREL.Remarks), LCase(CommandString)) > 1 And InStr(CommandString, "_") > 1 Then
                            SourceContent(i) = 3
                            ColumnHeadings(i) = CommandString
                        End If
                    Else
                        ' A prefix counts as kind 2 if any suffix from SuffixMin to SuffixMax
                        ' forms a known channel. The channel found here is only a probe, because
                        ' rows look up the channel again for their own suffix.
                        For lParam = SuffixMin To SuffixMax
                            ChannelNumber(i) = GetChannelNumber(CommandString & Format(lParam, ""))
                            If ChannelNumber(i) >= 0 Then
                                Exit For
                            End If
                        Next
                        If ChannelNumber(i) >= 0 Then
                            SourceContent(i) = 2
                        End If
                    End If
                End If
            End If
        Next

        If ErrMsg <> "" Then
            i = MsgBox(ErrMsg, MsgBoxStyle.Critical)
            Exit Function
        End If
        '
        For i = 0 To ExtractCount
            ' Builds the heading code: L, N or Z plus the percentage and M; R for range; SD for
            ' standard deviation; M otherwise. nz is appended when zeros are suppressed, so zenith
            ' 75 with no_zeros gives Z75Mnz.
            Select Case LCase(ExtractMethod(i))
                Case "most_level", "level"
                    ExtractTime = "L" & Format(PercentmostValue(i), "") & "M"
                Case "nadir"
                    ExtractTime = "N" & Format(PercentmostValue(i), "") & "M"
                Case "zenith"
                    ExtractTime = "Z" & Format(PercentmostValue(i), "") & "M"
                Case "range"
                    ExtractTime = "R"
                Case "mean"
                    ExtractTime = "M"
                Case "stddev", "std_dev"
                    ExtractTime = "SD"
                Case Else
                    ExtractTime = "M"
            End Select
            If SuppressZeros(i) Then ExtractTime = ExtractTime & "nz"
            ExtractParams(i) = ExtractTime
        Next
        '
        ctxt.Clear()
        ExtractTime = ""
        ' The header starts with DateTime when date_time is requested, then Animal, which is the
        ' column holding each row's suffix number.
        If MinDate Then ExtractTime = "DateTime" & vbTab
        ExtractTime = ExtractTime & "Animal"


        For zVal = 0 To UBound(ColumnHeadings)
            CommandString = ColumnHeadings(zVal)
            ' The heading is cut at its last _ when that lies past the second character, then the
            ' code is added. So act_ gives act_L90M, and a remark named feed_total gives feed_M.
            Param_Offset = InStrRev(CommandString, "_")
            '   strip prefixes
            If Param_Offset > 2 Then
                CommandString = Mid(CommandString, 1, Param_Offset - 1)
            End If

            CommandString = CommandString & "_" & ExtractParams(zVal)

            ExtractTime = ExtractTime & vbTab & CommandString
        Next

        ExtractTime = ExtractTime & vbCrLf

        ctxt.Append(ExtractTime)

        ' The range is limited only when the cursor has a selection and the selected keyword is
        ' present. Otherwise every sample from 0 to Samples-1 is used.
        If zCursor.Selected And b_SelectedEpoch Then
            StartSS = zCursor.FromSample
            StopSS = zCursor.ToSample
        Else
            StartSS = 0
            StopSS = ALVAREL.Samples - 1
        End If

        ' need to adjust for the whole epoch

        bTimeStampFound = False

        ' For whole-minute intervals, StartSS moves forward to the first sample whose time ends in
        ' :00. The time is taken at the interval's midpoint unless start_hour is set, so with 300
        ' samples per interval the probe is S+150.
        If EpochLength Mod 60 = 0 Then
            S = StartSS
            Do
                If Not bStartHour Then
                    ExtractTime = GetSampleDateAndTime(S + EpochLength / 2, 5, vbTab)
                Else
                    ExtractTime = GetSampleDateAndTime(S, 5, vbTab)
                End If

                If Mid(ExtractTime, Len(ExtractTime) - 2, 3) = ":00" Then
                    bTimeStampFound = True
                    StartSS = S
                    Exit Do
                Else
                    If S - StartSS > 60 Then
                        '   Give up after looking for 60 sec for the beginning of the minute
                        Exit Do
                    End If
                End If
                S = S + 1
            Loop
        End If

        ' Runs when no whole minute was found, or when the interval is a multiple of 30 but not of
        ' 60. It looks for :30 instead, and if that also fails, StartSS keeps its value.
        If EpochLength Mod 30 = 0 And Not bTimeStampFound Then
            S = StartSS
            Do
                If Not bStartHour Then
                    ExtractTime = GetSampleDateAndTime(S + EpochLength / 2, 5, vbTab)
                Else
                    ExtractTime = GetSampleDateAndTime(S, 5, vbTab)
                End If

                If Mid(ExtractTime, Len(ExtractTime) - 2, 3) = ":30" Then
                    StartSS = S
                    Exit Do
                Else
                    If S - StartSS > 60 Then
                        '   Give up after looking for 60 sec for the beginning of the minute
                        Exit Do
                    End If
                End If
                S = S + 1
            Loop
        End If

        ' Each accepted suffix gets its own block of rows over the same intervals, all starting
        ' from the aligned StartSS.
        For Suffix = SuffixMin To SuffixMax
            If Exists_Suffix(Suffix) Then
                NextIntervalStart = StartSS
                Do
                    StartIntervalSS = NextIntervalStart
                    ' Each interval covers EpochLength samples, StartIntervalSS to IntervalEnd
                    ' inclusive. For example, with start 0 and length 60 it covers 0..59 and
                    ' the next one starts at 60. The loop stops once an interval would end
                    ' past StopSS or hold fewer than 6 samples, so a trailing partial interval
                    ' is dropped.
                    IntervalEnd = NextIntervalStart + EpochLength - 1

                    NextIntervalStart = IntervalEnd + 1
                    ' A negative start or an interval shorter than 6 samples also ends the block
                    ' at once, so an interval of 5 or fewer produces no rows.
                    If StartIntervalSS < 0 Or IntervalEnd - StartIntervalSS < 5 Or IntervalEnd > StopSS Then
                        Exit Do
                    End If
                    '
                    '   Start export line
                    If MinDate Then
                        If Not bStartHour Then
                            If InternationalDate Then
                                ' The date is taken one past the integer half of the interval, so
                                ' 0..59 gives sample 30. Format 5 is used for international_date
                                ' and 3 otherwise. With start_hour, the first sample is stamped
                                ' instead.
                                ExtractTime = GetSampleDateAndTime(StartIntervalSS + (IntervalEnd - StartIntervalSS) \ 2 + 1, 5, vbTab) & vbTab
                            Else
                                ExtractTime = GetSampleDateAndTime(StartIntervalSS + (IntervalEnd - StartIntervalSS) \ 2 + 1, 3, vbTab) & vbTab
                            End If
                        Else
                            If InternationalDate Then
                                ExtractTime = GetSampleDateAndTime(StartIntervalSS, 5, vbTab) & vbTab
                            Else
                                ExtractTime = GetSampleDateAndTime(StartIntervalSS, 3, vbTab) & vbTab
                            End If
                        End If
                        ctxt.Append(ExtractTime)
                    End If
                    ExtractTime = Format(Suffix, "")
                    ctxt.Append(ExtractTime)
                    For i = 0 To UBound(ColumnHeadings)
                        Select Case SourceContent(i)
                            Case 2
                                zCol = ColumnHeadings(i)
                                ' The channel is looked up per row from prefix plus suffix, so
                                ' act_ with suffix 3 reads act_3. A suffix without that channel
                                ' gets a dot.
                                zChan = GetChannelNumber(zCol & Format(Suffix, ""))
                                If zChan >= 0 Then
                                    ' FindSection is given the column's method, the interval's
                                    ' first and last samples, the percentage, the channel and the
                                    ' zero flag. Its result is written as text.
                                    SectionValue = FindSection(ExtractMethod(i), StartIntervalSS, IntervalEnd, PercentmostValue(i), zChan,
                                                               SuppressZeros(i), 0, 0, False)
                                    ExtractTime = "" & vbTab & Format(SectionValue, "")
                                Else
                                    ExtractTime = "" & vbTab & "."
                                End If
                                ctxt.Append(ExtractTime)
                            Case 1
                                zCol = ColumnHeadings(i)
                                ' Kind 1 uses the channel fixed earlier, so every suffix block
                                ' repeats that channel's value for the same interval.
                                zChan = ChannelNumber(i)
                                If zChan >= 0 Then
                                    SectionValue = FindSection(ExtractMethod(i), StartIntervalSS, IntervalEnd, PercentmostValue(i), zChan,
                                                               SuppressZeros(i), 0, 0, False)
                                    ExtractTime = "" & vbTab & Format(SectionValue, "")
                                Else
                                    ExtractTime = "" & vbTab & "."
                                End If
                                ctxt.Append(ExtractTime)
                            Case 3
                                zCol = ColumnHeadings(i)
                                ' Remark values are looked up under the braced name with the
                                ' suffix appended, for example {feed_3}. An empty result prints a
                                ' dot.
                                zCol = "{" & zCol & Format(Suffix, "") & "}"
                                CommandString = Trim(ScanForRemarksParameter(zCol))
                                If CommandString <> "" Then
                                    ExtractTime = vbTab & CommandString
                                Else
                                    ExtractTime = "" & vbTab & "."
                                End If
                                ctxt.Append(ExtractTime)
                            Case Else
                                ' Kind 0 columns print a dot in every row, and the message is
                                ' shown once per call.
                                If Not bTypeWarned Then
                                    MsgBox("unknown column type " & Str(SourceContent(i)))
                                    bTypeWarned = True
                                End If
                                ExtractTime = "" & vbTab & "."
                                ctxt.Append(ExtractTime)
                        End Select
                    Next

                    ExtractTime = vbCrLf
                    ctxt.Append(ExtractTime)
                Loop

            End If
        Next

        ' Trim drops the final line break. The header always contains Animal, so the columns
        ' keyword alone decides whether RemoveAnimalIDColumn is applied.
        ErrMsg = Trim(ctxt.ToString)
        Param_Offset = InStr(LCase(ErrMsg), "animal")
        If bColumns And Param_Offset > 0 And ErrMsg <> "" Then
            ErrMsg = SplitALVAREL.Interpret.StringConversionUtils.RemoveAnimalIDColumn(ErrMsg)
        End If
        ' Any other destination value is reported, and the function returns False with nothing
        ' exported.
        Select Case ExportFileName
            Case "clipboard"
                Clipboard.Clear()
                Clipboard.SetText(ErrMsg)
            Case "spreadsheet"
                StringToSpreadSheet(ErrMsg, False)
            Case "string"
                Macro.MacroString2 = ErrMsg
            Case Else
                MsgBox("Extract by interval: Destination " & ExportFileName & " not recognized.", MsgBoxStyle.Exclamation)

                Exit Function
        End Select

        Interpret_Extract_By_Interval = True

    End Function

End Module
