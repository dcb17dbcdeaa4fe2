' Implements script commands that each take the rest of a command line, tidy tabs and spacing,
' split it into lower-case tokens, and then change the shared sample arrays in zData. ALVAREL
' supplies the sample count, the active and target channels and the sample interval, and zCursor
' supplies the user selection. The commands build a running sum of one channel into another, pass
' a channel to the Savitsky-Golay smoothing or derivative routines, and clean up runs of a marker
' value. Another command copies UDTIntake settings into the StatsStuff table, and a store/restore
' pair saves the cursor selection and reapplies it later. Options are written as a keyword with
' its value in the following token.
Imports System.Math
Imports LibDataAnalysis
Imports LibDataAnalysis.UDTsClass

Partial Module Module1


    'Have interpret the rest of the line to see what data are requested
    Public Function Interpret_Integral(a As String) As Boolean
        Dim b() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim StartI As Integer
        Dim EndI As Integer

        ' Collapsing " = " and double spaces makes "from = 10" and "from 10" split the same way.
        ' This is a single pass, so three or more spaces in a row can still leave empty tokens.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        b = Split(LCase(a), " ")
        i = UBound(b)
        ' Doubling the upper bound pads the token array with empty entries, so a keyword at the
        ' end of the line can read the token after it without going out of range.
        ReDim Preserve b(i * 2)


        StartI = -1
        EndI = -1
        ' The selection is used only when the line mentions "selected" and a selection exists;
        ' otherwise the from/to parameters are used. Negative results fall back to the start and
        ' end of the record.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            StartI = zCursor.FromSample
            EndI = zCursor.ToSample
        Else
            StartI = GetStringParameterInteger(a, "from")
            EndI = GetStringParameterInteger(a, "to")
        End If
        If StartI < 0 Then StartI = 0
        If EndI < 0 Or EndI >= ALVAREL.Samples Then EndI = ALVAREL.Samples - 1


        Dim unit As Single
        unit = 1
        Dim cont As Single
        ' Scanning starts at token 2, so tokens 0 and 1 are never checked for options, and
        ' unrecognised tokens are silently ignored.
        For j = 2 To i
            Select Case b(j)
                Case "timebase"
                    j += 1
                    Select Case LCase(b(j))
                        Case "minutes"
                            unit = 60
                        Case "hours"
                            unit = 60 * 60
                    End Select
                Case Else
            End Select
        Next
        ' Each sample adds its value times SInt divided by the timebase factor. With SInt = 10 and
        ' "timebase minutes", unit = 10/60, so two samples of 3 give running totals of 0.5 and
        ' then 1.0.
        unit = ALVAREL.SInt / unit

        cont = 0
        ' Only StartI..EndI of the target channel are written, and the sum starts from zero at
        ' StartI; target samples outside that range keep their old contents.
        For k = StartI To EndI
            cont += unit * zData(ALVAREL.Active)(k)
            zData(ALVAREL.Target)(k) = cont
        Next k
        Return True
    End Function
    'Have interpret the rest of the line to see what data are requested
    Public Function Interpret_SavGol(a As String) As Boolean
        Dim b() As String
        Dim i As Integer
        Dim window As Integer
        Dim j As Integer
        Dim k As Integer
        Dim operation As Integer
        Dim originalZ As Single
        Dim active As Integer
        Dim success As Boolean
        Dim parameter As String

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        b = Split(LCase(a), " ")
        i = UBound(b)
        ReDim Preserve b(i * 2)

        active = ALVAREL.Active
        operation = 0
        originalZ = 1
        success = True
        ' Options are read from token 1, and any unrecognised token shows a message and returns
        ' before the data are touched. If several operation keywords appear, the last one wins, so
        ' "diff z_value 2" runs the response correction.
        For j = 1 To i
            parameter = Trim(b(j))
            Select Case parameter
                Case ""
                Case "window", "neighbors", "width"
                    j += 1
                    If b(j) = "=" Then j += 1
                    window = GetValue(b(j), 0)
                Case "diff", "differentiate"  'differentiation
                    operation = 1
                Case "instantaneous", "z_transform", "response_correction" 'Differentiate and transform into instantaneous response
                    operation = 2
                    j += 1
                    If b(j) = "=" Then j += 1
                    originalZ = GetValue(b(j), 0)
                    ' A non-positive Z given with these keywords returns False without a message,
                    ' unlike the z_value keyword.
                    If originalZ <= 0 Then Return False
                Case "savitsky_golay", "savitzky_golay"
                Case "z_value"
                    j += 1
                    originalZ = GetValue(b(j), 0)
                    operation = 2
                    If originalZ <= 0 Then
                        MsgBox("Bad Z value: " & Str(originalZ))
                        Return False
                    End If

                Case Else
                    MsgBox("Bad parameter: " & b(j))
                    Return False
            End Select
        Next j

        ' window has no default, so leaving out the window option always fails here.
        If window < 5 Then
            MsgBox("Window too small: " & Str(window))
            Return False
        End If


        Select Case operation
            Case 0
                success = Do_Savitsky_Golay_Smooth(active, window)
            Case 1
                success = Do_Savitsky_Golay_Diff(active, window)
            Case 2
                ' Case 2 keeps a copy of the channel because the derivative routine overwrites it
                ' in place. If that routine fails, the copy is put back, leaving the channel
                ' unchanged.
                Dim orgArray(ALVAREL.Samples + 1) As Single
                For k = 0 To ALVAREL.Samples - 1
                    orgArray(k) = zData(active)(k)
                Next
                success = Do_Savitsky_Golay_Diff(active, window)
                If success = False Then
                    For k = 0 To ALVAREL.Samples - 1
                        zData(active)(k) = orgArray(k)
                    Next
                    Return False
                End If
                For k = 0 To ALVAREL.Samples - 1
                    ' Each sample becomes its original value plus the derivative divided by Z. For
                    ' example, an original of 2.0, a derivative of 0.5 and Z = 0.25 give 4.0.
                    zData(active)(k) = orgArray(k) + (zData(active)(k)) / originalZ
                Next
            Case Else
                Return False
        End Select

        Return True
    End Function


    'Have interpret the rest of the line to find periods of contiguous data
    Public Function Interpret_Contiguous(a As String) As Boolean
        Dim i, j, k, m As Integer
        Dim value, zeroValue As Integer
        Dim b() As String
        Dim numberParams As Integer
        Dim OptionsValid As Boolean
        Dim active As Integer
        Dim KeepRun As Boolean
        Dim MinStartValid As Integer
        Dim MinDuration As Integer
        Dim AllowedInterrupt As Integer
        Dim StartI As Integer
        Dim EndI As Integer

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        b = Split(LCase(a), " ")
        numberParams = UBound(b)
        ReDim Preserve b(numberParams * 2)

        StartI = -1
        EndI = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            StartI = zCursor.FromSample
            EndI = zCursor.ToSample
        Else
            StartI = GetStringParameterInteger(a, "from")
            EndI = GetStringParameterInteger(a, "to")
        End If
        If StartI < 0 Then StartI = 0
        If EndI < 0 Or EndI >= ALVAREL.Samples Then EndI = ALVAREL.Samples - 1

        'Default parameters
        zeroValue = 0
        value = 1
        MinStartValid = 60
        active = ALVAREL.Active

        ' The undo point is made before the options are parsed, so it exists even when the options
        ' are rejected and nothing changes.
        MakeUndo()

        'Look for the existence of  parameters
        OptionsValid = True
        ' Any unrecognised token rejects the whole command. MinDuration and AllowedInterrupt default to zero,
        ' so by default every run is kept.
        For j = 1 To numberParams
            Select Case Trim(b(j))
                Case ""
                Case "value"
                    j += 1
                    If b(j) = "=" Then j += 1
                    value = GetValue(b(j), 0)
                Case "zero_value"
                    j += 1
                    If b(j) = "=" Then j += 1
                    zeroValue = GetValue(b(j), 0)
                Case "min_duration", "minimum_duration"
                    j += 1
                    If b(j) = "=" Then j += 1
                    MinDuration = GetValue(b(j), 0)
                Case "allowed_interrupt"
                    j += 1
                    If b(j) = "=" Then j += 1
                    AllowedInterrupt = GetValue(b(j), 0)
                Case "min_start_valid"
                    j += 1
                    If b(j) = "=" Then j += 1
                    MinStartValid = GetValue(b(j), 0)              'transitions shorter than this are reported as too illegal
                Case Else
                    OptionsValid = False
            End Select
        Next

        If OptionsValid = False Then Return False

        ' The scan stops at Samples-1, so the last sample never starts a run. After a run is
        ' written, the outer increment steps past sample i, which is already known not to match.
        i = -1
        Do
            i += 1
            If i >= ALVAREL.Samples - 1 Then Exit Do
            If zData(active)(i) = value Then
                j = i
                KeepRun = False
                Do
                    Do
                        i += 1
                        If i >= ALVAREL.Samples - 1 Then Exit Do
                    Loop Until (zData(active)(i) <> value)

                    ' A run that reaches the end of the record is always kept, whatever its
                    ' length.
                    If i >= ALVAREL.Samples - 1 Then
                        KeepRun = True : Exit Do
                    End If
                    ' The length counts the first non-matching sample too: a run on samples 10-14
                    ' ends with i = 15 and counts 6. Once set, KeepRun stays set, and bridged gaps
                    ' count towards the length.
                    If i - j + 1 >= MinDuration Then
                        KeepRun = True
                    End If
                    ' Runs shorter than MinStartValid are not extended across gaps.
                    If i - j + 1 < MinStartValid Then Exit Do
                    ' m looks ahead for the next matching sample; if none is found before the end,
                    ' the run stops at i.
                    m = i
                    Do
                        m += 1
                        If m >= ALVAREL.Samples - 1 Then Exit Do
                    Loop Until zData(active)(m) = value
                    If m >= ALVAREL.Samples - 1 Then Exit Do
                    ' The gap length also counts both ends: non-matching samples 15-17 with the
                    ' next match at m = 18 give 4. Gaps up to AllowedInterrupt are bridged.
                    If m - i + 1 <= AllowedInterrupt Then i = m Else Exit Do
                Loop
                ' Bridged gaps are filled with value as well. With MinStartValid 5,
                ' AllowedInterrupt 4 and the default MinDuration, a run on 10-14, a gap on 15-17
                ' and a second run on 18-25 give i = 26 and a length of 17, so samples 10-25 all
                ' become value. A run that is not kept is overwritten with zeroValue.
                If KeepRun Then
                    For k = j To i - 1
                        zData(active)(k) = value
                    Next
                Else
                    For k = j To i - 1
                        zData(active)(k) = zeroValue
                    Next
                End If

            End If
        Loop
        Return True
    End Function

    Public Function Interpret_Stuff_Intake_Params(a As String) As Boolean
        Dim j As Integer
        Dim b() As String
        Dim StartI As Integer
        Dim EndI As Integer

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        b = Split(LCase(a), " ")
        j = UBound(b)
        ReDim Preserve b(j * 2)

        StartI = -1
        EndI = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            StartI = zCursor.FromSample
            EndI = zCursor.ToSample
        Else
            StartI = GetStringParameterInteger(a, "from")
            EndI = GetStringParameterInteger(a, "to")
        End If
        If StartI < 0 Then StartI = 0
        If EndI < 0 Or EndI >= ALVAREL.Samples Then EndI = ALVAREL.Samples - 1

        ' The table is resized to 43 entries, but only entries 0-21 are filled here. Entry 5 holds
        ' a line break as its string value instead of a number.
        ReDim StatsStuff(42)
        StatsStuff(0).Description = "UpMean"
        StatsStuff(1).Description = "UpSD"
        StatsStuff(2).Description = "UpN"
        StatsStuff(3).Description = "UpDurMin"
        StatsStuff(4).Description = "UpDurSD"
        StatsStuff(5).Description = "NewLine"
        StatsStuff(6).Description = "InterUpMin"
        StatsStuff(7).Description = "InterUpSD"
        StatsStuff(8).Description = "InterUpN"
        StatsStuff(9).Description = "MealMean"
        StatsStuff(10).Description = "MealSD"
        StatsStuff(11).Description = "MealN"
        StatsStuff(12).Description = "MealDurMin"
        StatsStuff(13).Description = "MealDurSD"
        StatsStuff(14).Description = "MinUpSec"
        StatsStuff(15).Description = "MinUpMass"
        StatsStuff(16).Description = "MaxPauseSec"
        StatsStuff(17).Description = "SDSlide"
        StatsStuff(18).Description = "SDCrit"
        StatsStuff(19).Description = "MaxProb"
        StatsStuff(20).Description = "MaxMealPause"
        StatsStuff(21).Description = "MinMealMass"
        StuffStatsGeneric(22, 0, 0)

        ' The values must stay in the same index order as the descriptions above. They are
        ' assigned after the StuffStatsGeneric call.
        StatsStuff(0).NumValue = UDTIntake.InMean
        StatsStuff(1).NumValue = UDTIntake.InSD
        StatsStuff(2).NumValue = UDTIntake.InN
        StatsStuff(3).NumValue = UDTIntake.InDurMin
        StatsStuff(4).NumValue = UDTIntake.InDurSD
        StatsStuff(5).StringValue = vbCrLf
        StatsStuff(6).NumValue = UDTIntake.InterInMin
        StatsStuff(7).NumValue = UDTIntake.InterInSD
        StatsStuff(8).NumValue = UDTIntake.InterInN
        StatsStuff(9).NumValue = UDTIntake.MealMean
        StatsStuff(10).NumValue = UDTIntake.MealSD
        StatsStuff(11).NumValue = UDTIntake.MealN
        StatsStuff(12).NumValue = UDTIntake.MealDurMin
        StatsStuff(13).NumValue = UDTIntake.MealDurSD
        StatsStuff(14).NumValue = UDTIntake.MinInSec
        StatsStuff(15).NumValue = UDTIntake.MinIntake
        StatsStuff(16).NumValue = UDTIntake.MaxPauseSec
        StatsStuff(17).NumValue = UDTIntake.SDSlideN
        StatsStuff(18).NumValue = UDTIntake.SDCrit
        StatsStuff(19).NumValue = UDTIntake.InProbability
        StatsStuff(20).NumValue = UDTIntake.MaxMealPause
        StatsStuff(21).NumValue = UDTIntake.MinMealMass
        Return True
    End Function

    ''' <summary>
    ''' Saves the current selection, or the whole record when nothing is selected, so that
    ''' Interpret_RestoreSelection can reapply it after a command.
    ''' </summary>
    Public Sub Interpret_StoreSelection()
        If zCursor.Selected = True Then
            zCursor.StartStore = zCursor.FromSample
            zCursor.EndStore = zCursor.ToSample
        Else
            zCursor.StartStore = 0
            zCursor.EndStore = ALVAREL.Samples - 1
        End If
    End Sub
    Public Sub Interpret_RestoreSelection()
        ' The end is clamped because the record may have become shorter since it was stored. Spans
        ' whose end is less than 3 samples past the start, such as 100 to 102, are not restored,
        ' and the current selection is left as it is.
        If zCursor.EndStore > ALVAREL.Samples - 1 Then zCursor.EndStore = ALVAREL.Samples - 1
        If zCursor.EndStore - zCursor.StartStore < 3 Then
            Exit Sub
        End If
        zCursor.FromSample = zCursor.StartStore
        zCursor.ToSample = zCursor.EndStore
        zCursor.Selected = True
    End Sub

End Module
