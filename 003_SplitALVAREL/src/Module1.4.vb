' Runs an intake analysis on one data channel, driven by an option string, and returns True on
' success or False after reporting a bad option, a missing channel or a setting out of range. The
' string is split into keyword tokens that set detection and output options. A sliding SD of the
' channel then drives the search for active events. Nearby events are merged into bouts, and a
' bout is kept only if its mass change passes a t test against the noise before and after it and
' lies inside the mass limits. Each kept bout becomes a row of a delimited table, adds to running
' sums and spreads its mass over its samples in ZDest, whose running total is written back as a
' cumulative intake channel. Optional steps group events into meals, add RFID columns and send the
' table with summary statistics to a CSV file, a macro string or the clipboard, and results are
' stored in UDTIntake and StatsStuff.
Imports System.IO
Imports LibDataAnalysis
Imports LibDataAnalysis.PritaRix

Partial Public Module Module1

    Public Function Interpret_Intake(a As String) As Boolean

        ' Tabs become spaces and " = " becomes a single space, so "trigger_sd = 0.1" and
        ' "trigger_sd 0.1" give the same two tokens once the string is split on spaces.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        ' Everything is lowercased before splitting, so keywords match in any case and channel
        ' names, RFID text and the summary destination are all compared in lowercase.
        Dim all As String = LCase(a)
        Dim sb() As String = Split(all, " ")
        Dim u As Integer = UBound(sb)
        ' The upper bound is doubled, for example from 5 to 10. A keyword that takes a value but
        ' comes last then reads an added Nothing entry at k + 1 instead of indexing past the end
        ' of the array.
        ReDim Preserve sb(u * 2)

        Dim StartSample As Integer = 0
        Dim EndSample As Integer = 0
        ' Without a "channel" option the analysis runs on the currently active channel.
        Dim ThisChannel As Integer = ALVAREL.Active
        Dim i, k, q, W_i, W_j, df, MinEventSamples As Integer
        Dim sum As Single
        Dim ZDest() As Single
        Dim sddata() As Single
        Dim BoolIn() As Boolean
        Dim InForce As Single
        Dim FolderPath As String
        Dim W_Start As Integer
        Dim W_End As Integer
        Dim meany As Single
        Dim OldJ, OtherBounds As Integer
        Dim rate, sd2, sd3, otherbounds2 As Double
        Dim tp As Single
        Dim tr As Integer
        Dim ts As Single
        Dim M10 As Integer
        Dim El As String
        Dim LastTime As Single
        Dim inMin, InterIntake As Single
        Dim DelaySamples, MealIndex As Integer
        Dim sb1(), sb2() As String
        Dim SummaryHeader As String
        Dim LastRow As Integer
        Dim FieldDelimiter As String
        Dim SumForce, SumForce2, meanz As Single
        Dim tval, sdz As Double
        Dim IntakeCount As Integer
        Dim tinter, tinter2 As Double
        Dim InterIntakeCount As Integer
        Dim in_i, in_i2 As Double
        Dim InTimeCount As Integer
        Dim MealSum, MealSum2 As Double
        Dim M4 As Integer
        Dim MealDurSum, MealDurSum2 As Double
        Dim MealDurCount As Integer
        Dim txt As String
        Dim sW, W_Z, W_B As Single
        Dim IgnoreNegative As Boolean
        Dim SlideN As Integer
        Dim DoRFID As Boolean
        Dim DestinationChannel As Integer
        Dim SaveClipboard As Boolean
        Dim RFIDChannel As Integer
        ' These settings stay 0 unless an option sets them, and a 0 is replaced by a default
        ' further down.
        Dim Trigger_SD, MaxPauseSec, ThresholdSec, MaxProb, MinIntakeMass, MaxIntakeMass, MinMealMass, MaxMealPause As Single
        Dim AllowHML As Boolean
        Dim closestID As Integer
        Dim intakeEvent As IntakeEventData
        Dim candidateIntake As IntakeEventData
        Dim rawAvailable As Dictionary(Of Integer, Double)
        Dim df2 As Integer
        Dim DestinationName As String = ""
        Dim ChannelName As String = ""
        Dim SaveSummary As Boolean = False
        Dim PatternAnalysis As Boolean = False
        ' With save_summary and no summary_destination, the finished table goes to
        ' Macro.MacroString3 through the "string2" case at the end.
        Dim SummaryOutputType As String = "string2"
        Dim CircadianCycle As String = "?"
        Dim MakeStats As Boolean = True
        Dim AllRFIDs As New List(Of Integer)
        ' Passed to Undetected_RFID as its window only when no tag is detected directly inside an
        ' event.
        Dim RFIDSingleMax As Integer = 0
        ' An RFID ID must reach at least this value in the detection result to be picked as the
        ' event's animal.
        Dim RFIDMeasure As Single = 0.25
        ' Set only by make_markers, which also sizes the Markers array that the marker code writes
        ' into.
        Dim AllowMarkers As Boolean = False
        Dim IgnoreNegativeForce As Boolean = False

        FieldDelimiter = ALVAREL.Delimiter
        IgnoreNegative = True
        StartSample = 0
        EndSample = ALVAREL.Samples - 1
        ' Parsing starts at the third token, so the first two tokens are never read as options.
        ' Each keyword that takes a value advances k once more to consume it.
        k = 2
        While k <= u
            Select Case LCase(sb(k))
                Case "selected"
                    ' "selected" limits the analysis to the cursor range, but only when a
                    ' selection exists. It also sets PatternAnalysis, and with that set the
                    ' destination channel is neither resolved nor overwritten at the end.
                    If zCursor.Selected Then
                        StartSample = zCursor.FromSample
                        EndSample = zCursor.ToSample
                        PatternAnalysis = True
                    End If
                Case "make_markers"
                    AllowMarkers = True
                    ' Markers are reset to an empty list of 20001 slots (index 0 to 20000), and
                    ' events add to it from slot 1 upward.
                    ALVAREL.Markers = 0
                    ReDim Markers(20000)
                Case "paste_summary"
                    SaveClipboard = True
                    ' A tab delimiter is used so a table pasted from the clipboard splits into
                    ' spreadsheet columns. A later summary_destination file still switches the
                    ' delimiter to a comma.
                    FieldDelimiter = vbTab
                Case "destination_channel" ' destination channel
                    k += 1
                    DestinationName = sb(k)
                    ' The destination number set here is recomputed from DestinationName after
                    ' parsing whenever PatternAnalysis is off.
                    DestinationChannel = GetChannelNumber(ChannelName)
                Case "channel"
                    k += 1
                    ChannelName = sb(k)
                    ThisChannel = GetChannelNumber(ChannelName)
                Case "slide_samples", "sd_slide"
                    k += 1
                    SlideN = GetValue(sb(k), 0)
                Case "max_prob", "max_probability"
                    k += 1
                    MaxProb = GetValue(sb(k), 0)
                Case "rfid_channel"
                    k += 1
                    RFIDChannel = GetChannelNumber(sb(k))
                    ' RFID columns and tagging are switched on only when the named RFID channel
                    ' exists.
                    If RFIDChannel >= 0 Then DoRFID = True
                Case "minimum_event_seconds", "min_event_sec"
                    k += 1
                    ThresholdSec = GetValue(sb(k), 0)
                Case "maximum_pause_seconds", "max_pause_sec"
                    k += 1
                    MaxPauseSec = GetValue(sb(k), 0)
                Case "trigger_sd"
                    k += 1
                    Trigger_SD = GetValue(sb(k), 0)
                Case "minimum_intake_mass", "min_intake_mass", "minimum_uptake_mass", "min_uptake_mass"
                    k += 1
                    MinIntakeMass = GetValue(sb(k), 0)
                Case "maximum_intake_mass", "max_intake_mass", "maximum_uptake_mass", "max_uptake_mass"
                    k += 1
                    MaxIntakeMass = GetValue(sb(k), 0)
                Case "minimum_meal_mass", "min_meal_mass"
                    k += 1
                    MinMealMass = GetValue(sb(k), 0)
                    ' Giving either meal option turns on the meal grouping pass that follows event
                    ' detection.
                    AllowHML = True
                Case "maximum_meal_pause", "max_meal_pause"
                    k += 1
                    MaxMealPause = GetValue(sb(k), 0)
                    AllowHML = True
                Case "allow_negative"
                    IgnoreNegative = False
                    ' Options are applied in order, so a min_intake_mass given after
                    ' allow_negative replaces this -10.
                    MinIntakeMass = -10
                Case "save_summary" ' create a string with summary stats, for writing to file or sending as a macro variable
                    SaveSummary = True
                Case "no_header"
                    MakeStats = False
                Case "summary_destination"
                    k += 1
                    SummaryOutputType = sb(k)
                    ' The value has already been lowercased, so "File" also matches here. In file
                    ' mode the header row is not put into the event table; the file header is
                    ' built separately before writing.
                    If SummaryOutputType = "file" Then
                        FieldDelimiter = ","
                    End If
                Case "cycle", "circadian_cycle"
                    k += 1
                    CircadianCycle = sb(k)
                Case "only_pattern_analysis"
                    PatternAnalysis = True
                Case "rfid_window"
                    k += 1
                    ' These two values use direct conversion rather than GetValue, so non-numeric
                    ' text raises an exception instead of falling back to a default.
                    RFIDSingleMax = CInt(sb(k))
                Case "rfid_tolerance"
                    k += 1
                    RFIDMeasure = Convert.ToSingle(sb(k))
                ' Accepted with no effect. The range already covers all samples unless "selected"
                ' changed it.
                Case "all_samples"

                Case "filter_negative_force"
                    ' only include bouts where the change from start to end is positive
                    IgnoreNegativeForce = True

                Case Else
                    ' Any unknown token stops the analysis before any data is changed. ErrorString
                    ' records the token for callers and the message box shows it to the user.
                    ALVAREL.ErrorString = "Syntax error in Intake_Record: " & sb(k)
                    MsgBox("Unrecognized argument in intake analysis: " & sb(k))
                    Interpret_Intake = False
                    Exit Function
            End Select
            k += 1
        End While

        ' A negative result from GetChannelNumber is treated as "not found".
        If ThisChannel < 0 Then
            MsgBox("Intake: Channel " & ChannelName & " not found")
            Interpret_Intake = False
            Exit Function
        End If

        ' The name is needed below for the cage number and the output file name.
        If ChannelName = "" Then ChannelName = ALVAREL.Units(ALVAREL.Active)

        df2 = 0 ' cage number taken from the channel name
        ' The cage number is the numeric text after the last underscore. For example "weight_12"
        ' gives 12, and a name that has no underscore or ends in one leaves the cage number at 0.
        df = InStrRev(ChannelName, "_")
        If df > 0 And df < Len(ChannelName) Then
            a = Mid(ChannelName, df + 1, Len(ChannelName))
            df2 = GetValue(a, 0)
        End If

        ' In normal runs the result overwrites the analyzed channel unless destination_channel
        ' names another one, which must exist. In pattern analysis no destination is needed,
        ' because nothing is written back.
        If DestinationName = "" And Not PatternAnalysis Then
            DestinationName = ChannelName
            DestinationChannel = ThisChannel
        Else
            If Not PatternAnalysis Then
                DestinationChannel = GetChannelNumber(DestinationName)

                If DestinationChannel < 0 Then
                    MsgBox("Intake: Destination channel " & DestinationName & " not found")
                    Interpret_Intake = False
                    Exit Function
                End If
            End If
        End If

        ' The work arrays run from 0 to Samples, one slot more than the data's last index.
        ReDim ZDest(ALVAREL.Samples)
        ReDim sddata(ALVAREL.Samples)
        ReDim BoolIn(ALVAREL.Samples)

        ' An EndSample of 0 or past the data is treated as "up to the last sample".
        If EndSample = 0 Or EndSample >= ALVAREL.Samples Then EndSample = ALVAREL.Samples - 1

        ' Floors and defaults: events last at least 5 s, pauses up to at least 8 s are bridged,
        ' the probability limit defaults to 0.05, the SD trigger to 0.05, the upper mass limit to
        ' 50 g, and a slide width under 3 becomes 4.
        If ThresholdSec < 5 Then ThresholdSec = 5
        If MaxPauseSec < 8 Then MaxPauseSec = 8

        If MaxProb = 0 Then MaxProb = 0.05 ' 0.05 is a good threshold
        If Trigger_SD = 0 Then Trigger_SD = 0.05
        If MaxIntakeMass <= 0 Then MaxIntakeMass = 50
        If SlideN < 3 Then SlideN = 4
        ' These settings are kept in UDTIntake so they can be printed in the file summary and
        ' copied into StatsStuff at the end.
        UDTIntake.SDSlideN = SlideN
        UDTIntake.SDCrit = Trigger_SD
        UDTIntake.MaxPauseSec = MaxPauseSec
        UDTIntake.MinInSec = ThresholdSec
        UDTIntake.InProbability = MaxProb ' record this to the stats table
        UDTIntake.IgnoreNegative = IgnoreNegative
        UDTIntake.MinIntake = MinIntakeMass
        UDTIntake.MaxIntake = MaxIntakeMass
        UDTIntake.MinMealMass = MinMealMass
        UDTIntake.MaxMealPause = MaxMealPause

        With UDTIntake
            ' Result fields are cleared so that a run which finds no event reports zeros rather
            ' than the previous run's figures.
            .InDurMin = 0
            .InDurSD = 0
            .InMean = 0
            .InN = 0
            .InSD = 0
            .InTotal = 0
            .InForce = 0 ' force of eating events
            .InForceSD = 0
            .InterInMin = 0 ' inter-uptake interval
            .InterInSD = 0
            .InterInN = 0

            .MealDurMin = 0
            .MealDurSD = 0
            .MealMean = 0
            .MealN = 0
            .MealSD = 0
            .MealTotal = 0
        End With

        tval = 0
        sdz = 0
        IntakeCount = 0
        SumForce = 0
        SumForce2 = 0
        tinter = 0
        tinter2 = 0
        InterIntakeCount = 0
        in_i = 0
        in_i2 = 0
        InTimeCount = 0
        LastTime = 0
        InterIntake = 0
        MealIndex = 0
        MealSum = 0
        MealSum2 = 0
        M4 = 0
        MealDurSum = 0
        MealDurSum2 = 0
        MealDurCount = 0
        ' Seconds become sample counts. With SInt = 0.5 s, a 5 s minimum gives 10 samples and an 8
        ' s pause gives 16 samples. CInt rounds half to even.
        MinEventSamples = CInt(ThresholdSec / ALVAREL.SInt)
        DelaySamples = CInt(MaxPauseSec / ALVAREL.SInt)
        meany = Trigger_SD / 3
        If SlideN < 2 Then
            MsgBox("Intake: Slide value too small")
            Interpret_Intake = False
            Exit Function
        End If
        ' Only this check can still fail after the defaults above, for example when trigger_sd is
        ' given as a small positive or negative number.
        If Trigger_SD < 0.001 Then
            MsgBox("Intake: Minimum SD value too small")
            Interpret_Intake = False
            Exit Function
        End If
        If ThresholdSec < 2 Then
            MsgBox("Intake: Minimum event duration value too small")
            Interpret_Intake = False
            Exit Function
        End If

        ' An undo point is made only when the analyzed channel is the active one.
        If ThisChannel = ALVAREL.Active Then MakeUndo()

        ' sddata gets the sliding SD of the analyzed channel over SlideN samples. Every start, end
        ' and strength test below compares it with Trigger_SD.
        MakeSlidingSD(SlideN, ThisChannel, sddata)

        sum = 0
        For k = 0 To ALVAREL.Samples - 1
            sum += sddata(k)
        Next

        ' M10 numbers the accepted events, and that number is printed with four digits in the
        ' Event column.
        M10 = 0
        i = StartSample
        Dim txt2 As String = ""
        If DoRFID Then
            ' The RFID ID list sets the column order of the header and of every row, and it is
            ' filtered to IDs for which getRealRFID is nonzero.
            AllRFIDs = RFIDAnalysis.Extract_IDs_From_Channel(zData(RFIDChannel).ToList)
            AllRFIDs = AllRFIDs.Where(Function(r As Integer) getRealRFID(r) <> 0).ToList
        End If

        ' The header has 14 columns, from Cage at index 0 to Accum_g at index 13. The meal pass
        ' relies on the dates and times at indices 2 to 5 and on In_g at index 8.
        If MakeStats And SummaryOutputType <> "file" Then

            txt2 = "Cage" & FieldDelimiter & "Event" & FieldDelimiter & "StartDate" & FieldDelimiter & "StartTime" & FieldDelimiter & "EndDate" & FieldDelimiter & "EndTime" & FieldDelimiter & "InterIn_min" & FieldDelimiter & "In_min" & FieldDelimiter & "In_g" & FieldDelimiter & "In_g_min" & FieldDelimiter & "InF_g_min" & FieldDelimiter & "Stud_t" & FieldDelimiter & "Prob" & FieldDelimiter & "Accum_g"
            If DoRFID Then
                txt2 &= FieldDelimiter & "RFID"
                For Each singleID As Integer In AllRFIDs
                    txt2 &= FieldDelimiter & singleID
                Next
            End If
            txt2 &= vbCrLf
        End If

        ' Both values are sample counts passed to the event helpers. prefixpostscan also keeps
        ' every search at least that many samples from EndSample, so a window after the event
        ' always fits.
        Dim MinMeal As Integer = 20
        Dim prefixpostscan As Integer = 8

        ' The scan start may be moved forward here, and the main search begins from the index this
        ' returns.
        i = IntakeAnalysis.CheckForActiveEvent(i, sddata, Trigger_SD, 8)

        Dim sumIntakeList As New List(Of Single)
        ' One running total per RFID, in the same order as AllRFIDs, feeds the Accum_g column.
        ' Without RFID a single slot holds the total for all events.
        If DoRFID Then
            sumIntakeList = New List(Of Single)(AllRFIDs.Count)
            For Each singleID As Integer In AllRFIDs
                sumIntakeList.Add(0)
            Next
        Else
            sumIntakeList.Add(0)
        End If

        ' Each pass of this loop finds one bout, which may join several bursts of activity, and
        ' tests it.
        Do
            txt = "0"
            ' i moves to the next sample where activity begins. If that is too near EndSample the
            ' search ends.
            i = IntakeAnalysis.DetectActiveEvent(sddata, i, Trigger_SD)

            intakeEvent = New IntakeEventData With {.sub_events = New List(Of IntakeEventData)}
            intakeEvent.total_intake = 0

            If i >= EndSample - prefixpostscan - 1 Then Exit Do

            W_Start = i

            ' Sub-events are gathered while the next burst starts within DelaySamples of the last
            ' end. With DelaySamples = 16 and W_End = 100, a restart at 110 (a gap of 10) joins
            ' the bout and a restart at 130 (a gap of 30) closes it.
            Do 'find multiple intakes within a meal

                ' DetectEventEnd gives the end of the current burst, and the search for the next
                ' start begins one sample after it.
                i = IntakeAnalysis.DetectEventEnd(sddata, i, Trigger_SD, MinMeal)

                If i >= EndSample - prefixpostscan Then Exit Do

                W_End = i
                i = IntakeAnalysis.DetectActiveEvent(sddata, i + 1, Trigger_SD)

                ' The candidate is measured on the raw channel from W_Start to W_End, using
                ' MinMeal and prefixpostscan. A start_index of -1 means it could not be measured
                ' and ends the gathering.
                candidateIntake = IntakeAnalysis.CalculatePreAndPostEventData(zData(ThisChannel), W_Start, W_End, MinMeal, prefixpostscan)

                If candidateIntake.start_index = -1 Or intakeEvent.end_index > EndSample - prefixpostscan Or intakeEvent.start_index > EndSample - prefixpostscan Then Exit Do

                candidateIntake.mean_sd = Stats.CalculateAverage(sddata, W_Start, W_End)

                ' If a burst is too short, too small or too weak, W_Start does not move. The next
                ' candidate then spans from the same start across the pause up to the following
                ' end, so rejected bursts are merged rather than dropped.
                If candidateIntake.length >= MinEventSamples And candidateIntake.total_intake >= MinIntakeMass And candidateIntake.mean_sd >= Trigger_SD Then
                    intakeEvent.sub_events.Add(candidateIntake)
                    intakeEvent.total_intake += candidateIntake.total_intake
                    W_Start = i
                End If

            Loop While i < EndSample - prefixpostscan AndAlso (i - W_End <= DelaySamples) AndAlso EndSample - W_End > prefixpostscan

            ' The gathered sub-events are combined into one event. Its start and end indices,
            ' pre_mass, pre_sd, post_sd and total_intake are what the rest of this pass reads.
            intakeEvent = IntakeAnalysis.CombineIntakeEvents(intakeEvent)

            If intakeEvent.end_index - intakeEvent.start_index >= MinEventSamples Then
                intakeEvent.mean_sd = Stats.CalculateAverage(sddata, intakeEvent.start_index, intakeEvent.end_index)
                W_Start = intakeEvent.start_index
                W_End = intakeEvent.end_index

                ' BoutHistory holds the raw signal minus a straight line that starts at pre_mass
                ' and rises by sW per sample. Only indices W_Start to W_End are used.
                Dim BoutHistory(W_End) As Single
                ' For example, 2 g over 40 samples gives sW = 0.05 g per sample.
                sW = intakeEvent.total_intake / (W_End - W_Start + 1) ' sW = total mass over period length
                ReDim BoutHistory(W_End)
                For W_j = W_Start To W_End
                    BoutHistory(W_j) = zData(ThisChannel)(W_j) - CSng(intakeEvent.pre_mass + (W_j - W_Start) * sW)
                Next
                meanz = 0
                ' meanz is the trapezoid area of that residual, in gram-minutes, with a step of
                ' SInt/60 minutes. Residuals of 0.2 and 0.4 g at SInt = 1 s add (0.2+0.4)/2 × 1/60
                ' = 0.005. It is printed as InF_g_min and averaged into InForce.
                For W_j = W_Start To W_End - 1
                    W_Z = BoutHistory(W_j)
                    W_B = BoutHistory(W_j + 1)
                    meanz = meanz + W_Z * ALVAREL.SInt / 60 + (W_B - W_Z) * ALVAREL.SInt / 60 / 2
                Next

                If meanz < 0 And IgnoreNegativeForce Then
                    ' skip this bout and continue with the next intake search
                    Continue Do
                End If

                ' Four markers are added per bout, two near the start and two near the end. Each
                ' is a sample index plus a fixed offset that differs between the four. They are
                ' added only while the count is below the array bound.
                If AllowMarkers Then
                    If UBound(Markers) <> 0 Then
                        If ALVAREL.Markers < UBound(Markers) Then
                            ALVAREL.Markers += 1
                            Markers(ALVAREL.Markers) = W_Start - MinMeal + 66000000
                            ALVAREL.Markers += 1
                            Markers(ALVAREL.Markers) = W_Start + 67000000
                        End If
                    End If
                End If

                ' The variances before and after the event, each window taken as prefixpostscan =
                ' 8 samples, make a pooled SD for a two-sample t statistic on the mass change,
                ' with 8 + 8 − 2 = 14 degrees of freedom.
                sd2 = intakeEvent.pre_sd ^ 2
                sd3 = intakeEvent.post_sd ^ 2
                OldJ = prefixpostscan
                OtherBounds = prefixpostscan
                otherbounds2 = intakeEvent.total_intake

                If AllowMarkers Then
                    If UBound(Markers) <> 0 Then
                        If ALVAREL.Markers < UBound(Markers) Then
                            ALVAREL.Markers += 1
                            Markers(ALVAREL.Markers) = W_End + 69000000
                            ALVAREL.Markers += 1
                            Markers(ALVAREL.Markers) = W_End + MinMeal + 70000000
                        End If
                    End If
                End If

                closestID = 0
                ' The event is tagged with the ID whose detection value is highest and at least
                ' RFIDMeasure. On a tie the earlier ID in AllRFIDs is kept. For example {101: 0.3,
                ' 102: 0.6} gives 102, and {101: 0.2} gives 0, meaning untagged.
                If DoRFID Then
                    rawAvailable = RFIDAnalysis.Detected_RFID(zData(RFIDChannel).ToList, W_Start, W_End)
                    If rawAvailable.Count < 1 Then
                        ' If no tag is read inside the event, a second search using the
                        ' RFIDSingleMax window is tried.
                        rawAvailable = RFIDAnalysis.Undetected_RFID(zData(RFIDChannel).ToList, W_Start, W_End, RFIDSingleMax)
                    End If

                    For Each singleID As Integer In AllRFIDs
                        If rawAvailable.ContainsKey(singleID) Then
                            If rawAvailable(singleID) >= RFIDMeasure Then
                                If closestID = 0 Then
                                    closestID = singleID
                                ElseIf rawAvailable(closestID) < rawAvailable(singleID) Then
                                    closestID = singleID
                                End If
                            End If
                        Else
                            ' IDs not seen are added with 0 so that the column loop below can
                            ' index every ID.
                            rawAvailable(singleID) = 0
                        End If
                    Next
                    ' txt holds the chosen ID followed by each ID's rounded value, and it fills
                    ' the RFID columns of the row.
                    txt = CStr(closestID)

                    For Each singleID As Integer In AllRFIDs
                        txt &= FieldDelimiter & Math.Round(rawAvailable(singleID), 5)
                    Next

                End If

                ' Example: pre_sd = post_sd = 0.1 and 1 g eaten give rate 0.1 and tp = 1 / (0.1 ×
                ' √(2/8)) = 1 / 0.05 = 20.
                rate = Math.Sqrt((sd2 + sd3) / 2)

                ' A flat signal on both sides would divide by zero, so tp is set to 0 instead.
                If Math.Abs(rate) > 1.0E-20 Then
                    tp = otherbounds2 / (rate * Math.Sqrt(2 / OldJ))
                Else
                    tp = 0
                End If

                tr = OldJ + OtherBounds - 2
                ts = tProb(tp, tr)
                ' Reported probabilities are capped at 0.6. This affects which events are kept
                ' only if max_prob is set above 0.6.
                If ts > 0.6 Then ts = 0.6

                ' A bout is kept when its probability is below MaxProb and its mass is at least
                ' MinIntakeMass and below MaxIntakeMass. Only kept bouts are numbered, counted and
                ' written.
                If ts < MaxProb Then

                    If intakeEvent.total_intake >= MinIntakeMass And intakeEvent.total_intake < MaxIntakeMass Then

                        M10 += 1
                        txt2 &= Format(df2, "") & FieldDelimiter
                        txt2 &= Format(M10, "0000") & FieldDelimiter
                        ' Each call adds a date and a time field split by the delimiter, so start
                        ' and end fill columns 2 to 5.
                        txt2 &= GetSampleDateAndTime(W_Start, 7, FieldDelimiter) & FieldDelimiter
                        txt2 &= GetSampleDateAndTime(W_End, 7, FieldDelimiter) & FieldDelimiter
                        ' Duration counts both end samples. For example, W_End − W_Start = 39 at
                        ' SInt = 1.5 s gives 40 × 1.5 / 60 = 1 minute.
                        inMin = (W_End - W_Start + 1) * ALVAREL.SInt / 60

                        ' The gap runs from the previous kept event's end sample to this start, in
                        ' minutes. The first event has none, so it prints 0.00 and is not counted
                        ' in the interval statistics.
                        If LastTime > 0 Then
                            InterIntake = (W_Start - LastTime) * ALVAREL.SInt / 60
                            InterIntakeCount += 1
                            tinter += InterIntake
                            tinter2 += InterIntake * InterIntake
                        End If
                        LastTime = W_End

                        txt2 &= Format(InterIntake, "###0.00") & FieldDelimiter
                        txt2 &= Format(inMin, "###0.00") & FieldDelimiter
                        txt2 &= Format(intakeEvent.total_intake, "##0.000") & FieldDelimiter

                        ' Mass per sample, printed as g/min. For example, 2 g over 40 samples at
                        ' SInt = 1 s gives 0.05 × 60 = 3 g/min.
                        InForce = intakeEvent.total_intake / (W_End - W_Start + 1)
                        txt2 &= Format(InForce / ALVAREL.SInt * 60, "##0.000") & FieldDelimiter ' force, in g/min
                        txt2 &= Format(meanz, "##0.00") & FieldDelimiter
                        txt2 &= Format(tp, "##0.00") & FieldDelimiter
                        txt2 &= Format(ts, "##0.000") & FieldDelimiter
                        If DoRFID Then

                            ' An untagged event prints 0 as its Accum_g and adds to no animal's
                            ' total.
                            If closestID <> 0 Then
                                sumIntakeList(AllRFIDs.IndexOf(closestID)) += intakeEvent.total_intake
                                txt2 &= Format(sumIntakeList(AllRFIDs.IndexOf(closestID)), "##0.000") & FieldDelimiter
                            Else
                                txt2 &= Format(0, "##0.000") & FieldDelimiter
                            End If

                            txt2 &= Format(txt, "")
                        Else
                            ' Without RFID, Accum_g is the running total of all kept events and is
                            ' the row's last column.
                            sumIntakeList(0) += intakeEvent.total_intake
                            txt2 &= Format(sumIntakeList(0), "##0.000")
                        End If

                        txt2 &= vbCrLf

                        ' Each event sample gets mass/length, so the running sum at the end rises
                        ' by exactly the event's total across its samples.
                        For W_i = W_Start To W_End
                            ZDest(W_i) = InForce
                        Next

                        ' Sums and sums of squares feed the mean and SD formulas after the loop.
                        tval += intakeEvent.total_intake
                        sdz += intakeEvent.total_intake ^ 2
                        IntakeCount += 1
                        SumForce += meanz
                        SumForce2 += meanz ^ 2
                        in_i += inMin
                        in_i2 += inMin * inMin
                        InTimeCount += 1

                    End If

                End If

            End If

        Loop While i < EndSample - prefixpostscan

        If AllowHML Then

            ' txt2 ends with a line break, so the last split element is empty and is dropped by
            ' the length test. With a header and three events, elements 0 to 4 give LastRow = 3.
            sb1 = Split(txt2, vbCrLf)
            LastRow = UBound(sb1)
            If Len(Trim(sb1(LastRow))) < 10 Then LastRow = LastRow - 1
            Dim inTime2(), meallength2() As Integer
            Dim totalintake2() As Single
            Dim intakePerson(), intakeObj() As String
            ' The arrays are indexed by table row, with a few spare slots. meallength2 holds each
            ' event's end time in seconds, not a length.
            ReDim inTime2(LastRow + 4)
            ReDim meallength2(UBound(sb1) + 4)
            ReDim totalintake2(LastRow + 4)
            ReDim intakePerson(LastRow + 4)
            ReDim intakeObj(LastRow + 4)

            ' Start and end times are seconds from the first sample, read from the StartDate,
            ' StartTime, EndDate and EndTime columns; the mass is In_g in grams. An event starts at
            ' least prefixpostscan samples in, so (with SInt of 1/8 s or more) its start time is
            ' above 0, the "no meal open" value of bout. A header row in txt2 is row 0 and is
            ' skipped here and in the grouping below.
            Dim FirstRow As Integer = If(MakeStats And SummaryOutputType <> "file", 1, 0)
            ' All times below are seconds after the first sample, so MaxMealPause is compared in
            ' seconds.
            Dim FirstSampleTime As Date = CDate(GetSampleDateAndTime(0, 5))
            For k = FirstRow To LastRow
                sb2 = Split(sb1(k), FieldDelimiter)
                ' CDate parses the date and time text, so these columns must be in a format CDate
                ' reads.
                inTime2(k) = DateDiff("s", FirstSampleTime, CDate(sb2(2) & " " & sb2(3)))
                meallength2(k) = DateDiff("s", FirstSampleTime, CDate(sb2(4) & " " & sb2(5)))
                totalintake2(k) = CSng(Val(sb2(8)))
            Next

            Dim SumMealForce As Single = 0
            Dim SumMealForce2 As Single = 0
            Dim bout As Integer = 0

            ' Example: events spanning 100–160 s, 400–460 s and 2000–2050 s with MaxMealPause =
            ' 600. The first gap (240) opens a meal at 100. The second gap (1540) closes it on row
            ' 1, with mass e0 + e1 and duration 360 s. The last event is then handled alone after
            ' the loop. With MaxMealPause left at 0, no gap is below it and every event is judged
            ' as its own meal.
            For k = FirstRow To LastRow - 1

                ' Consecutive events closer than MaxMealPause belong to one meal. bout holds the
                ' meal's first start time. A meal counts only if its summed mass reaches
                ' MinMealMass; otherwise its columns show "-".
                If inTime2(k + 1) - meallength2(k) < MaxMealPause Then

                    If bout = 0 Then bout = inTime2(k)
                    SumMealForce += totalintake2(k)
                Else

                    If bout > 0 Then

                        SumMealForce += totalintake2(k)

                        If SumMealForce >= MinMealMass Then

                            ' Meal mass and duration appear only on the row that closes the meal.
                            ' Earlier rows of the same meal keep empty meal columns.
                            intakePerson(k) = Format(SumMealForce, "")
                            intakeObj(k) = Format(meallength2(k) - bout, "")
                            MealSum += SumMealForce
                            MealSum2 += SumMealForce ^ 2
                            M4 += 1
                            MealDurSum += meallength2(k) - bout
                            MealDurSum2 += (meallength2(k) - bout) ^ 2
                            MealDurCount += 1
                        Else
                            intakePerson(k) = "-"
                            intakeObj(k) = "-"
                        End If
                    Else
                        If totalintake2(k) >= MinMealMass Then

                            intakePerson(k) = Format(totalintake2(k), "")
                            intakeObj(k) = Format(meallength2(k) - inTime2(k), "")
                            MealSum += totalintake2(k)
                            MealSum2 += totalintake2(k) ^ 2
                            M4 += 1
                            MealDurSum += meallength2(k) - inTime2(k)
                            MealDurSum2 += (meallength2(k) - inTime2(k)) ^ 2
                            MealDurCount += 1
                        Else
                            intakePerson(k) = "-"
                            intakeObj(k) = "-"
                        End If

                    End If

                    SumMealForce = 0
                    SumMealForce2 = 0
                    bout = 0
                End If
            Next

            ' After the loop k equals LastRow, so the last event, which had no successor to
            ' compare with, is closed here. With no event k is past LastRow and nothing is closed.
            If bout > 0 Then
                ' a meal is still open at the last event
                SumMealForce += totalintake2(k)
                ' Same mass test as in the loop, using the meal's first start time.
                If SumMealForce >= MinMealMass Then
                    intakePerson(k) = Format(SumMealForce, "")
                    intakeObj(k) = Format(meallength2(k) - bout, "")
                    MealSum += SumMealForce
                    MealSum2 += SumMealForce ^ 2
                    M4 += 1
                    MealDurSum += meallength2(k) - bout
                    MealDurSum2 += (meallength2(k) - bout) ^ 2
                    MealDurCount += 1
                Else
                    intakePerson(k) = "-"
                    intakeObj(k) = "-"
                End If
            ElseIf k <= LastRow Then
                ' A lone last event counts as a meal only if its own mass reaches MinMealMass.
                If totalintake2(k) >= MinMealMass Then
                    intakePerson(k) = Format(totalintake2(k), "")
                    intakeObj(k) = Format(meallength2(k) - inTime2(k), "")
                    MealSum += totalintake2(k)
                    MealSum2 += totalintake2(k) ^ 2
                    M4 += 1
                    MealDurSum += meallength2(k) - inTime2(k)
                    MealDurSum2 += (meallength2(k) - inTime2(k)) ^ 2
                    MealDurCount += 1
                Else
                    intakePerson(k) = "-"
                    intakeObj(k) = "-"
                End If
            End If

            ' The event rows are written again, each followed by its meal columns.
            txt2 = ""
            ' Every row, including the header and the empty last element, is written with df2 in
            ' front and the two meal fields at the end.
            For k = 0 To UBound(sb1)
                sb2 = Split(sb1(k), FieldDelimiter)
                txt2 &= Format(df2, "") & FieldDelimiter
                For W_i = 0 To UBound(sb2)
                    txt2 &= sb2(W_i) & FieldDelimiter
                Next
                txt2 &= intakePerson(k) & FieldDelimiter & intakeObj(k) & vbCrLf
            Next

            ' The SD uses √((Σx² − (Σx)²/n) / (n − 1)). A negative remainder caused by rounding is
            ' clamped to 0, and a single meal leaves the SD at 0. Meal durations stay in seconds
            ' and are divided by 60 only when printed.
            If M4 > 0 Then
                UDTIntake.MealMean = MealSum / M4
                If M4 > 1 Then
                    UDTIntake.MealSD = MealSum2 - (MealSum ^ 2) / M4
                    If UDTIntake.MealSD < 0 Then UDTIntake.MealSD = 0
                    UDTIntake.MealSD = Math.Sqrt(UDTIntake.MealSD / (M4 - 1))
                End If
            End If
            UDTIntake.MealN = M4
            If M4 > 0 Then
                UDTIntake.MealDurMin = MealDurSum / M4
                If M4 > 1 Then
                    UDTIntake.MealDurSD = MealDurSum2 - (MealDurSum ^ 2) / M4
                    If UDTIntake.MealDurSD < 0 Then UDTIntake.MealDurSD = 0
                    UDTIntake.MealDurSD = Math.Sqrt(UDTIntake.MealDurSD / (M4 - 1))
                End If
            End If
        End If

        If IntakeCount > 0 Then

            ' InForce is the mean of the meanz areas, not of the g/min column.
            UDTIntake.InMean = tval / IntakeCount
            UDTIntake.InForce = SumForce / IntakeCount
            If IntakeCount > 1 Then
                UDTIntake.InSD = sdz - (tval ^ 2) / IntakeCount
                If UDTIntake.InSD < 0 Then UDTIntake.InSD = 0
                UDTIntake.InSD = Math.Sqrt(UDTIntake.InSD / (IntakeCount - 1)) ' sd = sqrt((Σx2 - (Σx)2/n) / (n - 1))
                UDTIntake.InForceSD = SumForce2 - (SumForce ^ 2) / IntakeCount
                If UDTIntake.InForceSD < 0 Then UDTIntake.InForceSD = 0
                UDTIntake.InForceSD = Math.Sqrt(UDTIntake.InForceSD / (IntakeCount - 1)) ' sd = sqrt((Σx2 - (Σx)2/n) / (n - 1))
            End If

        End If
        UDTIntake.InN = IntakeCount

        If InTimeCount > 0 Then
            UDTIntake.InDurMin = in_i / InTimeCount

            If InTimeCount > 1 Then
                UDTIntake.InDurSD = in_i2 - (in_i ^ 2) / InTimeCount
                If UDTIntake.InDurSD < 0 Then UDTIntake.InDurSD = 0
                UDTIntake.InDurSD = Math.Sqrt(UDTIntake.InDurSD / (InTimeCount - 1))
            End If

        End If
        UDTIntake.InDurN = InTimeCount

        ' The counts differ: the first kept event has no interval, so InterInN is one less than
        ' InN when any event is kept.
        If InterIntakeCount > 0 Then
            UDTIntake.InterInMin = tinter / InterIntakeCount

            If InterIntakeCount > 1 Then
                UDTIntake.InterInSD = tinter2 - (tinter ^ 2) / InterIntakeCount
                If UDTIntake.InterInSD < 0 Then UDTIntake.InterInSD = 0
                UDTIntake.InterInSD = Math.Sqrt(UDTIntake.InterInSD / (InterIntakeCount - 1)) ' sd = sqrt((Σx2 - (Σx)2/n) / (n - 1))
            End If

        End If
        UDTIntake.InterInN = InterIntakeCount

        ' ZDest accumulates into a cumulative intake curve, so InTotal equals the sum of the kept
        ' event masses. For example, events of 1.2 g and 0.8 g end the curve at 2.0. The channel
        ' is overwritten only for a full-range, non-pattern run.
        sum = 0
        For k = 0 To ALVAREL.Samples - 1
            sum += ZDest(k)
            If StartSample = 0 And EndSample = ALVAREL.Samples - 1 And Not PatternAnalysis Then zData(DestinationChannel)(k) = sum
        Next
        UDTIntake.InTotal = sum
        ALVAREL.ErrorString = "Analyzed from" & Str(StartSample) & " to" & Str(EndSample) & ", g eaten =" & Str(sum)

        If SaveSummary And SummaryOutputType = "file" Then
            SummaryHeader = "File " & ALVAREL.FileName & ", channel " & ChannelName & vbCrLf
            SummaryHeader &= "Intake data from " & GetSampleDateAndTime(StartSample, 7, FieldDelimiter)
            SummaryHeader &= " to " & GetSampleDateAndTime(EndSample, 7, FieldDelimiter) & vbCrLf & vbCrLf

            ' In file mode the event table was built without a header, so one is added here. With
            ' meal grouping no header is added.
            If Not AllowHML Then
                SummaryHeader &= "Cage" & FieldDelimiter & "Event" & FieldDelimiter
                SummaryHeader &= "StartDate" & FieldDelimiter & "StartTime" & FieldDelimiter & "EndDate" & FieldDelimiter & "EndTime" & FieldDelimiter
                SummaryHeader &= "InterIn_min" & FieldDelimiter
                SummaryHeader &= "In_min" & FieldDelimiter & "In_g" & FieldDelimiter & "In_g_min" & FieldDelimiter & "InF_g_min" & FieldDelimiter & "Stud_t" & FieldDelimiter & "Prob"
                SummaryHeader &= FieldDelimiter & "Accum_g"
                If DoRFID Then
                    SummaryHeader &= FieldDelimiter & "RFID"
                    ' The RFID list is rebuilt with the same filter as at the start, so these
                    ' header columns match the row values.
                    AllRFIDs = RFIDAnalysis.Extract_IDs_From_Channel(zData(RFIDChannel).ToList).Where(Function(r As Integer) getRealRFID(r) <> 0).ToList
                    For Each singleID As Integer In AllRFIDs
                        SummaryHeader &= FieldDelimiter & singleID
                    Next
                End If
                SummaryHeader &= vbCrLf
            End If

            txt2 = SummaryHeader & txt2
            txt2 &= vbCrLf & "Summary statistics (Intake):" & vbCrLf
            txt2 &= "Mean intake duration (minutes): " & Format(UDTIntake.InDurMin, "###00.00") & ", SD: " & Format(UDTIntake.InDurSD, "00.00") & ", N: " & Format(UDTIntake.InDurN, "#00") & vbCrLf
            txt2 &= "Mean intake (grams): " & Format(UDTIntake.InMean, "###00.000") & ", SD: " & Format(UDTIntake.InSD, "00.000") & ", N: " & Format(UDTIntake.InN, "#00") & vbCrLf
            txt2 &= "Mean intake force (grams/min): " & Format(UDTIntake.InForce, "###00.00") & ", SD: " & Format(UDTIntake.InForceSD, "#00.00") & ", N:" & Format(UDTIntake.InN, "#00") & vbCrLf
            txt2 &= "Mean inter-intake interval (minutes): " & Format(UDTIntake.InterInMin, "###00.00") & ", SD: " & Format(UDTIntake.InterInSD, "00.00") & ", N:" & Format(UDTIntake.InterInN, "#00") & vbCrLf
            If AllowHML Then
                txt2 &= vbCrLf & "Summary statistics (Meals):" & vbCrLf
                txt2 &= "Mean meal duration (minutes): " & Format(UDTIntake.MealDurMin / 60, "###00.00") & ", SD: " & Format(UDTIntake.MealDurSD / 60, "00.00") & ", N: " & Format(UDTIntake.MealN, "#00") & vbCrLf
                txt2 &= "Mean meal (grams): " & Format(UDTIntake.MealMean, "###00.000") & ", SD: " & Format(UDTIntake.MealSD, "00.000") & ", N: " & Format(UDTIntake.MealN, "#00") & vbCrLf
            End If
            txt2 &= vbCrLf & "Intake processing settings:" & vbCrLf
            txt2 &= "Sliding SD width:" & Str(UDTIntake.SDSlideN) & ", critical SD:" & Str(UDTIntake.SDCrit) & vbCrLf
            txt2 &= "Minimum intake duration (sec):" & Str(UDTIntake.MinInSec) & ", maximum within-intake pause (sec):" & Str(UDTIntake.MaxPauseSec) & vbCrLf

            ' The upper mass limit is printed only when it is below 10000.
            If MaxIntakeMass < 10000 Then
                txt2 &= "Maximum intake probability:" & Str(UDTIntake.InProbability) & ", ignore intake < " & Format(UDTIntake.MinIntake, "") & ", > " & Format(MaxIntakeMass, "") & " g" & vbCrLf
            Else
                txt2 &= "Maximum intake probability:" & Str(UDTIntake.InProbability) & ", ignore intake < " & Format(UDTIntake.MinIntake, "") & " g" & vbCrLf
            End If
            If AllowHML Then
                txt2 &= vbCrLf & "Meal analysis settings:" & vbCrLf
                txt2 &= "Minimum meal mass (g):" & Str(MinMealMass) & vbCrLf
                txt2 &= "Maximum intra-meal pause (sec):" & Str(MaxMealPause) & vbCrLf
            End If
        End If

        ' Output happens only when at least one event was kept, so an empty run leaves any earlier
        ' file or macro string untouched. The output target is matched in lowercase.
        If SaveSummary And UDTIntake.InN > 0 Then

            Select Case LCase(SummaryOutputType)
                Case "file"
                    El = ALVAREL.FileName
                    df = InStrRev(El, ".")
                    ' The extension is cut at the last dot. A name whose only dot is its first
                    ' character keeps that dot.
                    If df > 1 Then El = Left(El, df - 1)
                    El &= "_" & ALVAREL.Units(ThisChannel)
                    El &= "_from_" & GetSampleDateAndTime(StartSample, 6, vbTab) & "_" & GetSampleDateAndTime(StartSample, 2, vbTab)
                    El &= "_to_" & GetSampleDateAndTime(EndSample, 6, vbTab) & "_" & GetSampleDateAndTime(EndSample, 2, vbTab)
                    El &= ".csv"
                    ' "/" and ":" from the date and time text become "-" so the name is valid as a
                    ' file name.
                    For q = 1 To Len(El)
                        If Mid(El, q, 1) = "/" Then Mid(El, q, 1) = "-"
                        If Mid(El, q, 1) = ":" Then Mid(El, q, 1) = "-"
                    Next
                    FolderPath = ALVAREL.PathName
                    If Mid(FolderPath, Len(FolderPath), 1) <> "\" Then FolderPath &= "\"

                    ' File.CreateText replaces an existing file of the same name.
                    Dim objWriter As StreamWriter = File.CreateText(FolderPath & El)
                    objWriter.WriteLine(txt2)
                    objWriter.Flush()
                    objWriter.Close()

                Case "string"
                    Macro.MacroString2 = txt2

                ' This is the default target, Macro.MacroString3. A target name that matches no
                ' case produces no output.
                Case "string2"
                    Macro.MacroString3 = txt2

                Case "string3"
                    Macro.MacroString4 = txt2

                Case "clipboard"
                    Clipboard.SetText(txt2)

            End Select

        End If

        ' This runs independently of SaveSummary and InN, so the clipboard gets txt2 even when no
        ' event was found. With no_header and no event txt2 is empty and the clipboard is only
        ' cleared.
        If SaveClipboard Then
            ' DoEvents lets the clear take effect before new text is set. Clipboard.SetText raises
            ' an error on an empty string, so empty text is not set.
            Clipboard.Clear()
            Application.DoEvents()
            If txt2 <> "" Then Clipboard.SetText(txt2)
        End If

        ' StatsStuff holds 43 entries, of which 0 to 41 are filled. Entry 7 holds a line break as
        ' its string value, and entries 24 onward describe the analyzed range and the file.
        ReDim StatsStuff(42)

        StatsStuff(0).Description = "InMean" : StatsStuff(1).Description = "InSD" : StatsStuff(2).Description = "InN" : StatsStuff(3).Description = "InDurMin" : StatsStuff(4).Description = "InDurSD"
        StatsStuff(5).Description = "InForce" : StatsStuff(6).Description = "InForceSD" : StatsStuff(7).Description = "NewLine"
        StatsStuff(8).Description = "InterInMin" : StatsStuff(9).Description = "InterInSD" : StatsStuff(10).Description = "InterInN"
        StatsStuff(11).Description = "MealMean" : StatsStuff(12).Description = "MealSD" : StatsStuff(13).Description = "MealN" : StatsStuff(14).Description = "MealDurMin"
        StatsStuff(15).Description = "MealDurSD" : StatsStuff(16).Description = "MinInSec" : StatsStuff(17).Description = "MinInMass" : StatsStuff(18).Description = "MaxPauseSec"
        StatsStuff(19).Description = "SDSlide" : StatsStuff(20).Description = "SDCrit" : StatsStuff(21).Description = "MaxProb" : StatsStuff(22).Description = "MaxMealPause" : StatsStuff(23).Description = "MinMealMass"

        StatsStuff(0).NumValue = UDTIntake.InMean : StatsStuff(1).NumValue = UDTIntake.InSD : StatsStuff(2).NumValue = UDTIntake.InN
        StatsStuff(3).NumValue = UDTIntake.InDurMin : StatsStuff(4).NumValue = UDTIntake.InDurSD : StatsStuff(5).NumValue = UDTIntake.InForce
        StatsStuff(6).NumValue = UDTIntake.InForceSD : StatsStuff(7).StringValue = vbCrLf
        StatsStuff(8).NumValue = UDTIntake.InterInMin : StatsStuff(9).NumValue = UDTIntake.InterInSD : StatsStuff(10).NumValue = UDTIntake.InterInN
        StatsStuff(11).NumValue = UDTIntake.MealMean : StatsStuff(12).NumValue = UDTIntake.MealSD : StatsStuff(13).NumValue = UDTIntake.MealN : StatsStuff(14).NumValue = UDTIntake.MealDurMin
        StatsStuff(15).NumValue = UDTIntake.MealDurSD : StatsStuff(16).NumValue = UDTIntake.MinInSec : StatsStuff(17).NumValue = UDTIntake.MinIntake : StatsStuff(18).NumValue = UDTIntake.MaxPauseSec
        StatsStuff(19).NumValue = UDTIntake.SDSlideN : StatsStuff(20).NumValue = UDTIntake.SDCrit
        StatsStuff(21).NumValue = UDTIntake.InProbability : StatsStuff(22).NumValue = UDTIntake.MaxMealPause : StatsStuff(23).NumValue = UDTIntake.MinMealMass
        q = 24
        StatsStuff(q).Description = "StartSample" : StatsStuff(q + 1).Description = "EndSample" : StatsStuff(q + 2).Description = "StartSecs" : StatsStuff(q + 3).Description = "EndSecs"
        StatsStuff(q + 4).Description = "StartTime" : StatsStuff(q + 5).Description = "EndTime" : StatsStuff(q + 6).Description = "StartDate" : StatsStuff(q + 7).Description = "EndDate"
        StatsStuff(q + 8).Description = "StartDate_Time" : StatsStuff(q + 9).Description = "EndDate_Time" : StatsStuff(q + 10).Description = "StartDaysJan01" : StatsStuff(q + 11).Description = "EndDaysJan01"
        StatsStuff(q + 12).Description = "FileName" : StatsStuff(q + 13).Description = "FileStartDate" : StatsStuff(q + 14).Description = "FileStartTime"
        StatsStuff(q + 15).Description = "FileEndDate" : StatsStuff(q + 16).Description = "FileEndTime" : StatsStuff(q + 17).Description = "Operator"
        StatsStuff(q).NumValue = StartSample : StatsStuff(q + 1).NumValue = EndSample : StatsStuff(q + 2).NumValue = StartSample * ALVAREL.SInt : StatsStuff(q + 3).NumValue = EndSample * ALVAREL.SInt
        StatsStuff(q + 4).StringValue = GetSampleDateAndTime(StartSample, 2, vbTab) : StatsStuff(q + 5).StringValue = GetSampleDateAndTime(EndSample, 2, vbTab)
        StatsStuff(q + 6).StringValue = GetSampleDateAndTime(StartSample, 6, vbTab)
        StatsStuff(q + 7).StringValue = GetSampleDateAndTime(EndSample, 6, vbTab) : StatsStuff(q + 8).StringValue = GetSampleDateAndTime(StartSample, 5, vbTab)
        ' Days since Jan 01 take HoursSinceNewYear(), subtract the span from the sample to the end
        ' of the data in hours, and divide by 24. For example, 48 h − 3600 × 1 s / 3600 = 47 h
        ' gives 1.958 days.
        StatsStuff(q + 9).StringValue = GetSampleDateAndTime(EndSample, 5, vbTab) : StatsStuff(q + 10).StringValue = Str((HoursSinceNewYear() - (ALVAREL.Samples - StartSample) * ALVAREL.SInt / 3600) / 24)
        StatsStuff(q + 11).StringValue = Str((HoursSinceNewYear() - (ALVAREL.Samples - EndSample) * ALVAREL.SInt / 3600) / 24) : StatsStuff(q + 12).StringValue = ALVAREL.FileName
        StatsStuff(q + 13).StringValue = GetSampleDateAndTime(0, 6, vbTab)
        StatsStuff(q + 14).StringValue = GetSampleDateAndTime(0, 2, vbTab)
        StatsStuff(q + 15).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 6, vbTab) : StatsStuff(q + 16).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 2, vbTab)
        StatsStuff(q + 17).StringValue = ALVAREL.zOperator

        ' True is returned even when no event was kept. Callers can tell that case from InN = 0.
        Interpret_Intake = True

    End Function

End Module
