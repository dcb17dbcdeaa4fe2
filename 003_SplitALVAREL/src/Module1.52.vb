' Runs macro commands that transform or tabulate data channels in zData and holds the structures
' that carry analysis parameters and macro state. Each Interpret_ routine lower-cases the command,
' splits it into tokens, walks the tokens as keyword/value pairs, rejects bad values with a
' message box and a False result, and then writes into one target channel. getRealRFID maps an
' integer tag code to a 16-digit RFID read from a JSON lookup file stored beside the open data
' file. Interpret_Intake_GroupedRFID runs the intake_processing transform once per feeder channel
' and reads each event table back from Macro.MacroString2. It sums the events per tag into time
' bins, turns the bins into running totals and leaves a tab-separated table in MacroString2.
Partial Public Module Module1

    Public Structure zStats2
        Public IsChecked As Boolean
        Public Description As String
        Public NumValue As Single
        Public StringValue As String
        ''' <summary>
        ''' Shadows hides ValueType.ToString instead of overriding it, so this text only appears
        ''' when the variable is typed as zStats2, not when it is used through Object. A Nothing
        ''' StringValue compares equal to "" in VB, so it falls through to the numeric branch.
        ''' </summary>
        Public Shadows Function ToString() As String
            If StringValue <> "" Then
                Return $"{Description} = {StringValue}"
            Else
                Return $"{Description} = {Format(NumValue, "")}"
            End If
        End Function
    End Structure

    ''' <summary>
    ''' Given a file name find the real RFID code from the lookup table
    ''' </summary>
    Public Function getRealRFID(code As Integer) As Long
        ' The lookup name comes from the data file name with its case-insensitive "_m.exp" or
        ' "_mm.exp" ending removed. For example, "Cage1_M.exp" becomes "Cage1_lookups.json".
        Dim q As String = ALVAREL.FileName
        'Find the lookup file
        Dim n As Integer
        n = InStr(LCase(q), "_m.exp")
        If n < 1 Then n = InStr(LCase(q), "_mm.exp")
        If n > 1 Then
            q = Mid(q, 1, n - 1)
        Else
            ' A name with neither ending only loses ".exp", so "Cage1.exp" also becomes
            ' "Cage1_lookups.json".
            n = InStr(LCase(q), ".exp")
            q = Mid(q, 1, n - 1)
        End If
        q &= "_lookups.json"
        Dim p As String = ALVAREL.PathName
        ' PathName may or may not end in a backslash, and this makes sure exactly one separates it
        ' from the file name.
        If Mid(p, Len(p), 1) <> "\" Then p &= "\"
        If IO.File.Exists(p & q) Then
            'Open the file
            Dim ms As IO.StreamReader = IO.File.OpenText(p & q)
            Dim s As String = ms.ReadToEnd
            'This is a kludge to convert the json into a string that InStr can find, given the structure of our lookups file
            s = s.Replace("}}", ",}}")
            ms.Close()
            ' For code 5 the search text is the closing quote of a key, a colon, one space, "5"
            ' and a comma. The comma stops it matching 55 or 50, and the brace rewrite above lets
            ' the last entry match too. The JSON must have exactly one space after the colon.
            n = InStr(s, Chr(34) & ": " & Format(code, "") & ",")
            If n > 17 Then
                ' n points at the closing quote of the key, so Mid(n - 16, 16) takes the 16
                ' characters just before it, which are the end of the key string. The n > 17 test
                ' keeps that start position at 1 or more.
                s = Mid(s, n - 16, 16)
                ' This key value yields 0, and callers such as the grouped intake routine drop any
                ' tag whose real RFID is 0.
                If s = "2000000000000000" Then Return 0
                ' Val reads the leading numeric part of the 16 characters, and CLng turns it into
                ' the Long result.
                Return CLng(Val(s))
            End If
        End If
        ' If the file is missing or the code is not in it, the code is returned unchanged. The
        ' file is reopened and read on every call.
        Return code
    End Function


    ''' <summary>
    ''' This routine replaces the old body mass algorithm. It extrapolates the curve and uses 2 sliding windows to determine which one has a smaller SD
    ''' </summary>
    ''' <param name="a">The macro command to interpret</param>
    Public Function Interpret_bodyMass3(a As String) As Boolean
        Dim s(), ss, c As String, i, j As Integer
        ' Turning tabs into spaces and " = " into one space lets "key = value" and "key value"
        ' tokenize the same way. Only one pass removes doubled spaces.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        s = Split(LCase(a), " ")
        j = UBound(s)
        ' The array is padded to twice its length so that an "i += 1" after the last keyword still
        ' reads an in-bounds, empty slot instead of throwing.
        ReDim Preserve s(j * 2)
        Dim UserOffset As Single = 0
        Dim TargetChannel, SourceChannel As Integer
        Dim Min_Habitat_Mass As Single = 100
        Dim Max_Habitat_Mass As Single = 2000
        Dim max_SD As Single = 0.1
        Dim SD_slide As Integer = 15
        Dim Min_Animal_Mass As Single = 10
        Dim NoExtrapolation As Boolean = False
        Dim Max_Animal_Mass As Single = 1500
        Dim z As Single = 0.5

        SourceChannel = ALVAREL.Active

        TargetChannel = SourceChannel

        ' Token 0 is the command word and is skipped. Unknown tokens are ignored, and each keyword
        ' that takes a value consumes the next token by advancing i.
        For i = 1 To j
            Select Case LCase(s(i))
                Case "channel"
                    i += 1
                    SourceChannel = GetChannelNumber(s(i))
                    If SourceChannel < 0 Then
                        MsgBox("Intermittent_Mass3: Channel " & s(i) & " not found!", MsgBoxStyle.Exclamation)
                        Return False
                    Else
                        ' "channel" also resets the target, so "target" only wins when it comes
                        ' after "channel" in the command.
                        TargetChannel = SourceChannel
                    End If
                Case "target_channel", "target"
                    i += 1
                    TargetChannel = GetChannelNumber(s(i))
                    If TargetChannel < 0 Then
                        MsgBox("Intermittent_Mass3: Target channel " & s(i) & " not found!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                ' The call passes Not NoExtrapolation, so extrapolation is on by default.
                Case "no_extrapolate", "no_extrapolation"
                    NoExtrapolation = True
                Case "min_habitat_mass"
                    i += 1
                    Min_Habitat_Mass = GetValue(s(i), 0)
                    If Min_Habitat_Mass < 1 Or Min_Habitat_Mass > 1500 Then
                        MsgBox("Intermittent_Mass3: Minimum habitat mass " & s(i) & " invalid!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "max_habitat_mass"
                    i += 1
                    Max_Habitat_Mass = GetValue(s(i), 0)
                    ' An explicit maximum habitat mass is limited to 1..1500, while the default of
                    ' 2000 is used only when the keyword is absent.
                    If Max_Habitat_Mass < 1 Or Max_Habitat_Mass > 1500 Then
                        MsgBox("Intermittent_Mass3: Maximum habitat mass " & s(i) & " invalid!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "max_sd"
                    i += 1
                    max_SD = GetValue(s(i), 0)
                    If max_SD < 0.002 Then
                        MsgBox("Intermittent_Mass3: max_SD " & s(i) & ": must be >= 0.002!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "sd_slide", "slide_samples"
                    i += 1
                    ' GetValue's Single result is rounded into the Integer, so 3.4 becomes 3 and
                    ' passes the >= 3 check.
                    SD_slide = GetValue(s(i), 0)
                    If SD_slide < 3 Then
                        MsgBox("Intermittent_Mass3: SD_slide " & s(i) & ": must be >=3!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "min_mass"
                    i += 1
                    Min_Animal_Mass = GetValue(s(i), 0)
                    If Min_Animal_Mass < 1 Or Min_Animal_Mass > 1500 Then
                        MsgBox("Intermittent_Mass3: Minimum animal mass " & s(i) & " invalid!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "max_mass"
                    i += 1
                    Max_Animal_Mass = GetValue(s(i), 0)
                    If Max_Animal_Mass < 1 Or Max_Animal_Mass > 1500 Then
                        MsgBox("Intermittent_Mass3: Maximum animal mass " & s(i) & " invalid!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "z_value"
                    i += 1
                    z = GetValue(s(i), 0)
                    If z < 0.1 Then
                        MsgBox("Intermittent_Mass3: z_value " & s(i) & ": must be >= 0.1!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
            End Select
        Next

        ' MakeUndo is called before the target array is replaced, so it sees the data as it was
        ' before the analysis.
        MakeUndo()
        ' The whole source array goes to the native analysis, and its returned array replaces the
        ' target channel outright, even when source and target are the same channel.
        zData(TargetChannel) = LibDataAnalysis.DataAnalysisCpp.AnalyzeBodyMass(zData(SourceChannel), z, SD_slide, 0.00001F, max_SD, Min_Habitat_Mass, Max_Habitat_Mass, Min_Animal_Mass, Max_Animal_Mass, Not NoExtrapolation)
        Return True
    End Function
    ''' <summary>
    ''' Both parameter structures are marked Serializable, so the .NET serializers can persist them
    ''' as a whole.
    ''' </summary>
    <Serializable>
    Structure RegressParams
        Public XSecMultiplier As Single
        Public xStartAtZero As Boolean
        Public Skip As Integer
        Public XChannel As Integer
        Public YChannel As Integer
        Public Degree As Integer
        Public SpecialType As Integer
        Public Slope As Single
        Public Intercept As Single
        Public Slope_Samples As Single
        Public Asymptote As Single
        Public RSquared As Single
        Public Model As Integer
        Public TimeBase As String
    End Structure
    <Serializable>
    Structure IntegrateParams
        Public XSecMultiplier As Single
        Public Zero As Boolean
        Public FirstCursor As Boolean
        Public SecondCursor As Boolean
        Public PropCursor As Boolean
        Public ManualEntry As String
        Public XChannel As Integer
        Public SpecialType As Integer
        Public Area As Single
        Public TimeBase As String
        Public AverageBeforeSel As String
        Public AverageAfterSel As String
    End Structure
    ''' <summary>
    ''' Instances are shared by the macro routines. In this module, Macro.MacroString2 carries the
    ''' event table from the intake transform and the finished grouped-RFID table.
    ''' </summary>
    Structure MacroStuff
        'Most variables used by macros
        ''' <summary>
        ''' Is the program recording?
        ''' </summary>
        Public Recording As Boolean
        ''' <summary>
        ''' Is the program playing back?
        ''' </summary>
        Public PlayingBack As Boolean
        ''' <summary>
        ''' Next line to interpret
        ''' </summary>
        Public ThisLine As Integer
        Public ThisMacro As Integer
        Public CommandNumber As Integer
        Public Paused As Boolean
        ''' <summary>
        ''' Will tell routines that immediate playback is executing macro command
        ''' </summary>
        Public Running As Boolean
        Public Cancel As Boolean
        ''' <summary>
        ''' Temporarily loop break (for python)
        ''' </summary>
        Public LeaveLoop As Boolean
        ''' <summary>
        ''' Temporarily jump to end of macro (for python)
        ''' </summary>
        Public JumpToEnd As Boolean
        ''' <summary>
        ''' tell macro storage routine if write successful
        ''' </summary>
        Public Saved As Boolean
        ''' <summary>
        ''' Indicates macros are being run from macro batching routine
        ''' </summary>
        Public Batching As Boolean
        ''' <summary>
        ''' Saves the batch index
        ''' </summary>
        Public BatchIndex As Integer
        ''' <summary>
        ''' For macro-programs that don't need text or graphs
        ''' </summary>
        Public NoGraphics As Boolean
        ''' <summary>
        ''' Assume a missing or damaged marker is a synonym for 0
        ''' </summary>
        Public IgnoreMarkerErrors As Boolean
        Public LogPlayBack As Boolean
        ''' <summary>
        ''' Generic variable for storing a marker (can be used to add or subtract from a marker)
        ''' </summary>
        Public LastMarker As Integer
        ''' <summary>
        ''' Generic variable for storing markers, for example from cursor positions
        ''' </summary>
        Public LastLeft, LastRight, Remarks As String
        Public FilePath As String
        Public FileName As String
        ''' <summary>
        ''' Remember the data file name with a Concat command
        ''' </summary>
        Public ConCatDataFile As String
        ''' <summary>
        ''' Set to true when Milestone is run. Some commands need to specify segregate or specific channel selects
        ''' </summary>
        Public BioMedMode As Boolean
        Public MacroString As String
        ''' <summary>
        ''' Second macro string
        ''' </summary>
        Public MacroString2 As String
        Public MacroString3 As String
        Public MacroString4 As String
        Public Analysis() As String

        'Parameters used by Schedule Daemon
        Public Daemon_Executable As String
        Public Daemon_Script As String
        Public Daemon_Instructions As String
        Public Daemon_Source_Data As String
        Public Daemon_Destination As String
        ''' <summary>
        ''' Runs the graph and analyze command functions by name (BindLiveMacros)
        ''' </summary>
        Public Shared ReadOnly MacroExec As New MacroExec

    End Structure

    ''' <summary>
    ''' Min-max scales the source channel into the target channel, over the whole record or over the
    ''' cursor selection.
    ''' </summary>
    Public Function Interpret_Normalize(a As String) As Boolean
        Dim s(), ss, c As String, i, j As Integer
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        s = Split(LCase(a), " ")
        j = UBound(s)
        ReDim Preserve s(j * 2)
        Dim UserOffset As Single = 0
        Dim TargetChannel As Integer
        Dim SourceChannel As Integer
        ' Unlike Interpret_bodyMass3, "channel" here does not move the target, so the target stays
        ' the active channel unless "target" is given.
        TargetChannel = ALVAREL.Active
        SourceChannel = ALVAREL.Active
        Dim IsSelected As Boolean = False
        ' The extreme starting values make sure the first sample read replaces both MinY and MaxY.
        Dim MinY As Single = 1.0E+30, MaxY As Single = -MinY, iy As Single
        Dim StartSample As Integer = 0
        Dim EndSample As Integer = ALVAREL.Samples - 1
        For i = 1 To j
            ss = LCase(s(i))
            Select Case ss
                Case "selected"
                    IsSelected = True
                Case "offset"
                    i += 1
                    UserOffset = GetValue(s(i), 0)
                    ' A value that GetValue reports as Missing is treated as no offset.
                    If UserOffset = Missing Then UserOffset = 0

                Case "channel"
                    i += 1
                    SourceChannel = GetChannelNumber(s(i))
                    If SourceChannel < 0 Then
                        MsgBox("Normalize: Channel " & s(i) & " not found!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case "target_channel", "target"
                    i += 1
                    TargetChannel = GetChannelNumber(s(i))
                    If TargetChannel < 0 Then
                        MsgBox("Normalize: Target channel " & s(i) & " not found!", MsgBoxStyle.Exclamation)
                        Return False
                    End If
            End Select
        Next
        ' With "selected", both cursor samples are included, and samples outside the range are
        ' left untouched in the target.
        If IsSelected Then
            StartSample = zCursor.FromSample
            EndSample = zCursor.ToSample
        End If
        'Get the min and max
        For i = StartSample To EndSample
            iy = zData(SourceChannel)(i)
            If iy < MinY Then MinY = iy
            If iy > MaxY Then MaxY = iy
        Next
        Dim Diff As Single = MaxY - MinY
        ' A flat or empty range would divide by zero, so the divisor becomes 1. A flat signal then
        ' maps every sample to UserOffset.
        If Diff <= 0 Then Diff = 1
        For i = StartSample To EndSample
            ' With a minimum of 2, a maximum of 6 and an offset of 1, a sample of 4 becomes (4 -
            ' 2) / 4 + 1 = 1.5.
            zData(TargetChannel)(i) = (zData(SourceChannel)(i) - MinY) / Diff + UserOffset
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads up to three characters after the last underscore as a number. "fooda_12" gives 12 and
    ''' "x_1234" gives 123, while no underscore, a leading or trailing one, or non-numeric text
    ''' gives 0.
    ''' </summary>
    Public Function GetSuffix(a As String) As Integer
        Dim z As Integer
        GetSuffix = 0
        z = InStrRev(a, "_")
        If z > 1 And z < Len(a) Then
            GetSuffix = Val(Mid(a, z + 1, 3))
        End If
    End Function

#Region "Grouped_RFID"
    ''' <summary>
    ''' Fill matrix with cumulative feed/water
    ''' </summary>
    Public Function Interpret_Intake_GroupedRFID(aa As String) As Boolean
        Dim s(), ss, c As String, i, j As Integer
        aa = Replace(aa, vbTab, " ")
        aa = Replace(aa, " = ", " ")
        aa = Replace(aa, "  ", " ")
        'Prepare parameters
        s = Split(LCase(aa), " ")
        j = UBound(s)
        ReDim Preserve s(j * 2)
        Dim suffix As Integer
        Dim parameters As String = ""
        Dim SummarySuffix As Integer = 0
        Dim ExcludeCount As Integer = 0
        Dim BinMinutes As Integer = 5
        Dim doActivity As Boolean = False
        Dim Excludes(20) As String
        ' Tokens 0 and 1 are skipped, so keywords start at the third token.
        For i = 2 To j
            ss = LCase(s(i))
            Select Case ss
                Case "suffix"
                    i += 1
                    suffix = Val(s(i))
                    If Not Exists_Suffix(suffix) Then
                        MsgBox("grouped_RFID_intake: Channel suffix" & Str(suffix) & " does not exist!", MsgBoxStyle.Exclamation)
                        Return False
                    Else
                        SummarySuffix = suffix
                    End If
                ' The keyword includes the colon. A trailing underscore is added so that "fooda"
                ' and "fooda_" both match the "fooda_" test used when the feeders are chosen.
                Case "exclude:"
                    i += 1
                    If s(i) <> "" Then
                        ExcludeCount += 1
                        Excludes(ExcludeCount) = s(i)
                        If Mid(s(i), Len(s(i)), 1) <> "_" Then Excludes(ExcludeCount) &= "_"
                    End If
                Case "include_activity"
                    doActivity = True
                Case "bin_minutes"
                    i += 1
                    BinMinutes = GetValue(s(i), 0)
                    If BinMinutes < 1 Then BinMinutes = 1
                Case "intake_parameters"
                    ' All later non-empty tokens are copied into parameters, and the padded empty
                    ' slots are skipped by the <> "" test. The outer loop still goes on over those
                    ' same tokens, so they are also matched against the keywords above.
                    For suffix = i + 1 To j
                        If s(suffix) <> "" Then parameters &= s(suffix) & " "
                    Next
            End Select
        Next
        'Check existence
        If Not Exists_Suffix(SummarySuffix) Then
            Return False
        End If
        'Default parameters
        If parameters = "" Then parameters = " minimum_event_seconds 5 maximum_pause_seconds 8 trigger_sd 0.01 max_probability 0.05 minimum_uptake_mass 0 maximum_uptake_mass 20 sd_slide 5 save_summary summary_destination string rfid_tolerance 0.25 rfid_window 60 "
        'Get maximum number of macro strings
        Dim d As Date = ALVAREL.StartDate
        Dim BinCount As Integer = DateDiff(DateInterval.Minute, d, ALVAREL.EndDate)
        ' CInt rounds, so a 1442-minute record with 5-minute bins gives 288.4, which becomes 288
        ' bins. Each per-tag array then holds indices 0..289.
        BinCount = CInt(BinCount / BinMinutes)
        Dim ActivityPerBin(BinCount + 1) As Integer, Line As Integer
        Dim foodMatrix As New Dictionary(Of Integer, Single())
        Dim waterMatrix As New Dictionary(Of Integer, Single())
        Dim v As String
        Dim n As Integer
        Dim ms As DateTime
        Dim kk As Integer
        s = {"fooda", "foodb", "watera", "waterb"}
        ' Excluded feeders are skipped, and a feeder whose value channel or RFID channel is
        ' missing is also skipped below.
        For Each v In s.Where(Function(ch) Not Excludes.Contains(ch & "_"))
            Dim valuechannel = $"{v}_{SummarySuffix}"
            Dim rfidchannel = $"RFID{v}_{SummarySuffix}"
            i = GetChannelNumber(valuechannel)
            j = GetChannelNumber(rfidchannel)
            If i = -1 Or j = -1 Then Continue For
            Dim macroCommand As String = $"transform intake_processing channel {valuechannel} {parameters} rfid_channel {rfidchannel}"
            ALVAREL.Active = i
            ALVAREL.Target = i
            Macro.MacroString2 = "" ' a feeder without events writes no table, so none is read
            ' The transform is run on the active channel, and its event table is read from
            ' MacroString2 after the undo.
            Interpret(macroCommand)
            Interpret("undo")
            Dim targetdictionary = If(v.StartsWith("food"), foodMatrix, waterMatrix)
            ' The first line is a header and is skipped, and lines of 20 characters or fewer, such
            ' as a trailing blank, are ignored.
            For Each macroLine As String In Macro.MacroString2.Split(vbCrLf).Skip(1)
                If macroLine.Length <= 20 Then Continue For
                s = Split(macroLine, vbTab)
                ' Columns 4 and 5 give the event date and time, column 8 the amount and column 14
                ' the tag code.
                ms = CDate(s(4) & " " & s(5))
                n = DateDiff(DateInterval.Minute, d, ms)
                ' Minutes are rounded to the nearest bin with halves going to even. At 5-minute
                ' bins, 12 minutes goes to bin 2 and 13 minutes to bin 3.
                n = CInt(n / BinMinutes)
                kk = CInt(s(14))
                Dim z As Single = CSng(s(8))
                ' A tag gets its own zeroed bin array the first time it appears for this kind of
                ' intake.
                If Not targetdictionary.ContainsKey(kk) Then
                    Dim singles(BinCount + 1) As Single
                    targetdictionary.Add(kk, singles)
                End If
                targetdictionary(kk)(n) += z
            Next
        Next
        ' Each tag seen in either matrix gets a zero array in the other. Food keys only ever add
        ' to waterMatrix and water keys only to foodMatrix, so neither dictionary changes while
        ' its own keys are enumerated.
        For Each kk In foodMatrix.Keys.Concat(waterMatrix.Keys)
            Dim Singles(BinCount + 1) As Single
            If Not foodMatrix.ContainsKey(kk) Then foodMatrix.Add(kk, Singles)
            If Not waterMatrix.ContainsKey(kk) Then waterMatrix.Add(kk, Singles)
        Next
        ' Tag 0 and any tag whose lookup gives 0 are dropped. Each getRealRFID call rereads the
        ' lookup file.
        Dim kka() As Integer = foodMatrix.Keys.Where(Function(x) x <> 0).Where(Function(x) getRealRFID(x) <> 0).ToArray
        If kka.Count = 0 Then
            'No chow animals
            Macro.MacroString2 = ""
            Return True
        End If
        Dim k1, k2, time As Integer
        Dim ct As Single
        ' Only the first two tags are tabulated. With a single tag, k2 is 0, with empty columns.
        k1 = kka(0)
        If kka.Length > 1 Then
            k2 = kka(1)
        Else
            k2 = 0
            foodMatrix(k2) = New Single(BinCount + 1) {}
            waterMatrix(k2) = New Single(BinCount + 1) {}
        End If
        ct = 0
        ' Per-bin sums become running totals, so bins of 1, 0 and 2 grams become 1, 1 and 3. The
        ' extra last slot is not included.
        For Line = 0 To BinCount
            ct += foodMatrix(k1)(Line)
            foodMatrix(k1)(Line) = ct
        Next
        ct = 0
        For Line = 0 To BinCount
            ct += foodMatrix(k2)(Line)
            foodMatrix(k2)(Line) = ct
        Next
        ct = 0
        For Line = 0 To BinCount
            ct += waterMatrix(k1)(Line)
            waterMatrix(k1)(Line) = ct
        Next
        ct = 0
        For Line = 0 To BinCount
            ct += waterMatrix(k2)(Line)
            waterMatrix(k2)(Line) = ct
        Next
        Dim RFID1 As Long = getRealRFID(k1)
        Dim RFID2 As Long = getRealRFID(k2)
        If doActivity Then
            Dim xbreak, ybreak As Integer
            xbreak = GetChannelNumber("xbreak_" & Format(SummarySuffix, ""))
            ybreak = GetChannelNumber("ybreak_" & Format(SummarySuffix, ""))
            If ybreak >= 0 And xbreak >= 0 Then
                ' Sample indices are treated as seconds, one bin every BinMinutes * 60 samples. At
                ' 5-minute bins, bin 1 gets xbreak(300) - xbreak(0) plus the same difference for
                ' ybreak, and bin 0 stays 0.
                For time = BinMinutes * 60 To ALVAREL.Samples - 1 Step BinMinutes * 60
                    ActivityPerBin(CInt(time / 60 / BinMinutes)) = zData(xbreak)(time) - zData(xbreak)(time - BinMinutes * 60)
                    ActivityPerBin(CInt(time / 60 / BinMinutes)) += zData(ybreak)(time) - zData(ybreak)(time - BinMinutes * 60)
                Next
            End If
        End If
        v = "minutes" & vbTab & "diffMin" & vbTab
        ' Str puts a leading space before positive numbers, so the headers read like " 12_food_g".
        v &= Str(k1) & "_food_g" & vbTab
        v &= Str(k2) & "_food_g" & vbTab
        v &= Str(k1) & "_water_mL" & vbTab
        v &= Str(k2) & "_water_mL"
        If doActivity Then v &= vbTab & "Activity"
        v &= vbTab & "RFID" & Str(k1) & "=" & Str(RFID1) & " (0x" & Hex(RFID1) & ")"
        v &= vbTab & "RFID" & Str(k2) & "=" & Str(RFID2) & " (0x" & Hex(RFID2) & ")"
        If ExcludeCount > 0 Then
            v &= vbTab & "Excluded: "
            For i = 1 To ExcludeCount
                v &= Excludes(i) & " "
            Next
        End If
        v &= vbCrLf
        ' If the marker position is at or after sample 0, it is converted to a bin index with the
        ' same seconds-to-bin arithmetic. Otherwise xbin stays 0.
        Dim xbinTime As Integer = GetMarkerPosition(0, 48 + SummarySuffix, 0, True)
        Dim xbin As Integer = 0
        If xbinTime >= 0 Then xbin = CInt(xbinTime / 60 / BinMinutes)
        For Line = 0 To BinCount
            v &= Str(Line * BinMinutes) & vbTab
            ' The second column is the bin's start minute minus that xbin value.
            v &= Str(Line * BinMinutes - xbin) & vbTab
            v &= Format(foodMatrix(k1)(Line), "#.00") & vbTab
            v &= Format(foodMatrix(k2)(Line), "#.00") & vbTab
            v &= Format(waterMatrix(k1)(Line), "#.00") & vbTab
            v &= Format(waterMatrix(k2)(Line), "#.00")
            If doActivity Then v &= vbTab & Format(ActivityPerBin(Line), "")
            v &= vbCrLf
        Next
        ' The finished table replaces MacroString2, where the caller reads it.
        Macro.MacroString2 = v
        Return True
    End Function

#End Region


End Module
