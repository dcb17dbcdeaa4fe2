' Script-command handlers for a recording held in the shared ALVAREL object and the zData sample
' arrays. They cover lag finding, lag shifting, z-scoring, renaming of numbered channels and the
' reconstruction of an intake channel. Every handler tidies the command text, splits it into
' lowercase words and walks keyword/value pairs before validating and calling a worker routine.
' Interpret_Get_Lag stores the lag in LagSamples and raises UserVars(50) for a positive lag. The
' get_value options of Interpret_Lag and Interpret_z_Transform only take their stored values while
' that flag is 1, so Get_Lag must run first.
Imports System.IO
Imports System.Math
Imports System.Windows.Forms.DataVisualization.Charting
Imports CompareMethod = Microsoft.VisualBasic.CompareMethod
Imports LibDataAnalysis
Imports LibDataAnalysis.Filtering
Imports LibDataAnalysis.ProcessTimeSeries
Imports LibDataAnalysis.Normalizing
Imports LibDataAnalysis.Regression
Imports LibExpeData
Imports LibExpeDataUI
Imports NLog

Partial Public Module Module1

    ''' <summary>
    ''' Finds the lag between a data channel and a criterion channel and stores it in
    ''' ALVAREL.LagSamples. UserVars(50) becomes 1 only for a positive lag, and the get_value options
    ''' of Lag and z_Transform check that flag.
    ''' </summary>
    Public Function Interpret_Get_Lag(a As String) As Boolean
        'central lag calculation and data adjustment
        Dim ChanNum As Integer
        Dim CriteriaChannel, ChannelName As String
        Dim CriteriaChanNum As Integer
        Dim Lag As Integer
        Dim words() As String
        Dim wnums As Integer
        Dim wcount As Integer
        Dim c As String

        ChanNum = ALVAREL.Active
        ' Tabs become spaces, " = " becomes a single space and one pass collapses double spaces,
        ' so "channel = hr" and "channel hr" give the same words.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ") 'to mmake sure...
        words = Split(LCase(a), " ")

        wnums = UBound(words)
        ' The word array is stretched to twice its upper bound, so a keyword in the last position
        ' can still read a following slot (Nothing) without going past the array; with four words,
        ' wnums 3 grows to 6.
        ReDim Preserve words(wnums * 2)

        ChannelName = ""
        ' Parsing starts at index 1, so word 0, the command name, is skipped; the counter is
        ' bumped inside a case to step over the value that follows a keyword.
        For wcount = 1 To wnums
            c = LCase(words(wcount))
            Select Case c
                Case "channel"
                    wcount = wcount + 1
                    ChannelName = words(wcount)
                Case "criterion"
                    wcount = wcount + 1
                    CriteriaChannel = words(wcount)
                Case Else
                    MsgBox("Get_Lag: Command " & words(wcount) & " not found.", vbExclamation)
                    Return False
            End Select
        Next wcount

        'validating parameters...
        If ChannelName = "" Then
            ' With no channel keyword, the active channel's name is taken from Units, because
            ' DoGetLag receives channel names rather than indices.
            ChannelName = ALVAREL.Units(ALVAREL.Active)
        Else
            ChanNum = GetChannelNumber(ChannelName)
            If ChanNum < 0 Then
                MsgBox("Get_lag: Data Channel " & ChannelName & " does not exist!", vbExclamation)
                Return False
            End If
        End If
        'validate criterion channel existence
        CriteriaChanNum = GetChannelNumber(CriteriaChannel)
        If CriteriaChanNum < 0 Then
            MsgBox("Get_Lag: Criterion Channel " & CriteriaChannel & " does not exist!", vbExclamation)
            Return False
        End If


        ' The lag comes back as a sample count; the third argument is passed as 0.
        Lag = DoGetLag(ChannelName, CriteriaChannel, 0)

        ' Only a strictly positive lag arms the flag, while LagSamples is stored whatever the
        ' sign, so a zero or negative result is kept but never used by get_value.
        If Lag > 0 Then ALVAREL.UserVars(50) = 1 Else ALVAREL.UserVars(50) = 0
        ALVAREL.LagSamples = Lag
        Return True
    End Function
    ''' <summary>
    ''' Parses channel, z, get_value and all_samples, then converts the chosen channel to z scores
    ''' through Do_Z_Transform, whose result it returns; all_samples is accepted but changes nothing
    ''' here.
    ''' </summary>
    Public Function Interpret_z_Transform(a As String) As Boolean
        'transform channel to Z score for given V_O2max
        Dim ChanNum As Integer
        Dim ChannelName As String
        Dim z As Single = 0
        Dim b As Boolean = False
        Dim words() As String
        Dim wnums As Integer
        Dim wcount As Integer
        Dim c As String

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ") 'to mmake sure...
        words = Split(LCase(a), " ")

        wnums = UBound(words)
        ReDim Preserve words(wnums * 2)

        ChannelName = ""
        ' Unlike Get_Lag, checking starts at index 2, so the first two words are never treated as
        ' parameters.
        For wcount = 2 To wnums
            c = LCase(words(wcount))
            Select Case c
                Case "channel"
                    wcount = wcount + 1
                    ChannelName = words(wcount)
                Case "z"
                    wcount = wcount + 1
                    ' GetValue is called with 0 as its second argument, and a z left at 0 is
                    ' rejected further down.
                    z = GetValue(words(wcount), 0)
                Case "get_value"
                    b = True
                Case "all_samples"
                Case Else
                    MsgBox("Z transform: Unexpected parameter! " & words(wcount), vbExclamation)
                    Return False
            End Select
        Next wcount

        'validating parameters...
        If ChannelName = "" Then
            ChanNum = ALVAREL.Active
        Else
            ChanNum = GetChannelNumber(ChannelName)
            If ChanNum < 0 Then
                MsgBox("Z_transform: Data Channel " & ChannelName & " does not exist!", vbExclamation)
                Return False
            End If
        End If

        ' With get_value, a positive ZStored replaces any explicit z, but only while Get_Lag has
        ' set UserVars(50) to 1; otherwise the explicit z is kept.
        If b And ALVAREL.ZStored > 0 And ALVAREL.UserVars(50) = 1 Then z = ALVAREL.ZStored

        'validate value
        If z <= 0 Then
            MsgBox("Z transform: Legitimate Z value not found!", vbExclamation)
            Return False
        End If
        ' Reached only with z > 0; a missing or non-positive z stops the handler above with a
        ' message.
        Return Do_Z_Transform(ChanNum, z)
    End Function
    Public Function Interpret_Lag(a As String) As Boolean
        'central lag calculation and data adjustment
        Dim ChanNum As Integer
        Dim ChannelName As String
        Dim Lag As Integer = 0
        Dim b As Boolean = False
        Dim words() As String
        Dim wnums As Integer
        Dim wcount As Integer
        Dim c As String
        Dim v As Single

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ") 'to mmake sure...
        words = Split(LCase(a), " ")

        wnums = UBound(words)
        ReDim Preserve words(wnums * 2)

        ChannelName = ""
        For wcount = 2 To wnums
            c = LCase(words(wcount))
            Select Case c
                Case "channel"
                    wcount = wcount + 1
                    ChannelName = words(wcount)
                Case "shift"
                    wcount = wcount + 1
                    ' shift is a count of samples; negative counts are rejected immediately.
                    Lag = CInt(GetValue(words(wcount), 0))
                    If Lag < 0 Then
                        MsgBox("Lag correction: bad shift parameter! " & words(wcount), vbExclamation)
                        Return False
                    End If
                Case "seconds"
                    wcount = wcount + 1
                    v = GetValue(words(wcount), 0)
                    If v >= 0 Then
                        ' Seconds become samples by dividing by the sample interval; CInt rounds
                        ' half to even, so 1.25 s at SInt 0.5 gives 2.5, which becomes 2.
                        Lag = CInt(v / ALVAREL.SInt)
                    Else
                        MsgBox("Lag correction: bad seconds parameter! " & words(wcount), vbExclamation)
                        Return False
                    End If
                Case "get_value"
                    b = True
                Case "all_samples"
                Case Else
                    MsgBox("Lag correction: Unexpected parameter! " & words(wcount), vbExclamation)
                    Return False
            End Select
        Next wcount

        'validating parameters...
        If ChannelName = "" Then
            ChanNum = ALVAREL.Active
        Else
            ChanNum = GetChannelNumber(ChannelName)
            If ChanNum < 0 Then
                MsgBox("Lag correction: Data Channel " & ChannelName & " does not exist!", vbExclamation)
                Return False
            End If
        End If

        ' The stored lag overrides shift and seconds only if it is positive and the flag is 1. A
        ' final lag of 0 returns True without calling Do_Lag, so the data stay unchanged.
        If b And ALVAREL.LagSamples > 0 And ALVAREL.UserVars(50) = 1 Then Lag = ALVAREL.LagSamples

        'validate value
        If Lag < 0 Then
            MsgBox("Lag correction: Legitimate lag value not found!", vbExclamation)
            Return False
        End If

        'check for valid lag value
        If Lag > 0 Then Call Do_Lag(ChanNum, Lag)

        Return True
    End Function

    ''' <summary>
    ''' Deletes a fixed list of channels, then adds baseNumber to the numeric suffixes in the
    ''' remarks and channel names, and bumps letter suffixes by one character.
    ''' </summary>
    Public Function StripChannels(baseNumber As Integer) As Boolean
        Dim i As Integer
        Dim Buff, s As String
        Dim a2, UnderscorePos, maxSuffix As Integer
        'first delete some useless stuff
        Interpret("delete channels BP* commMs ElSeconds Markers scratchpad RQ_A RQ_B VO2_A VO2_b VH2O_A VH2O_B")
        'shift the numeric suffixes 24..1 in the remarks by baseNumber
        maxSuffix = GetMaxSuffix()
        ' Counting down from 24 keeps a suffix from being shifted twice: with baseNumber 2, "_3 "
        ' becomes "_5 " before "_1 " becomes "_3 ". The trailing space keeps "_1 " from matching
        ' inside "_12 ".
        i = 24
        Do
            ALVAREL.Remarks = Replace(ALVAREL.Remarks, "_" & Format(i, "") & " ", "_" & Format(i + baseNumber, "") & " ", 1, -1, CompareMethod.Binary)
            i -= 1
        Loop While i >= 1
        'add filename to the beginning of remarks
        Buff = "NOTE:" & vbCrLf & "File " & ALVAREL.FileName & " was edited to add" & Str(baseNumber) & " to the numeric suffixes of all suffixed channels!" & vbCrLf
        Buff = Buff & "All suffixed parameters in the remarks were also updated in the same way." & vbCrLf & "----------------------------------------------------------" & vbCrLf
        ALVAREL.Remarks = Buff & ALVAREL.Remarks

        'update channel names
        For i = 0 To ALVAREL.Channels - 1
            Buff = ALVAREL.Units(i)
            UnderscorePos = InStrRev(Buff, "_")
            ' The underscore must be among the last four characters but not the last one, so the
            ' suffix is one to three characters long.
            If UnderscorePos >= Len(Buff) - 3 And UnderscorePos < Len(Buff) Then
                ' Only the first two suffix characters are read.
                s = Mid(Buff, UnderscorePos + 1, 2)
                If IsNumeric(s) Then
                    'bring up the back number
                    a2 = CInt(Val(s))
                    ' A name of one to three characters with no underscore also passes the test
                    ' above with UnderscorePos = 0. This guard, and the same one on the letter
                    ' branch, keep such a name unchanged.
                    If UnderscorePos > 0 Then
                        a2 += baseNumber
                        ' Everything after the underscore is replaced by the new number: "VO2_3"
                        ' with baseNumber 4 becomes "VO2_7".
                        Buff = Mid(Buff, 1, UnderscorePos) & Format(a2, "")
                        ALVAREL.Units(i) = Buff
                    End If
                ElseIf UnderscorePos > 0 Then
                    'bring up the middle letter
                    a2 = Asc(s)
                    ' A letter suffix moves to the next character code and anything after it is
                    ' dropped: "Temp_A" becomes "Temp_B".
                    a2 = a2 + 1
                    Buff = Mid(Buff, 1, UnderscorePos) & Chr(a2)
                    ALVAREL.Units(i) = Buff
                End If
            End If
        Next i

        ' Called after the names change so the form shows the new channel names.
        FrmSplitALVAREL.UpdateInfo()
        Return True
    End Function

    ''' <summary>
    ''' Returns the largest numeric suffix of up to three characters after a final underscore, or 0
    ''' when no name has one.
    ''' </summary>
    Public Function GetMaxSuffix() As Integer
        Dim i, MaxSuffix As Integer
        GetMaxSuffix = 0
        MaxSuffix = 0
        For i = 0 To ALVAREL.Channels - 1
            Dim Buff As String
            Dim dummy As Integer
            Buff = ALVAREL.Units(i)
            dummy = InStrRev(Buff, "_")
            ' With no underscore, InStrRev gives 0, which also passes for a name of three
            ' characters or fewer; Mid then reads the whole name, so a purely numeric short name
            ' counts as a suffix.
            If dummy >= Len(Buff) - 3 And dummy < Len(Buff) Then
                Buff = Mid(Buff, dummy + 1, 3)
                If IsNumeric(Buff) Then
                    'bring up the back number
                    dummy = CInt(Val(Buff))
                    If dummy > MaxSuffix Then MaxSuffix = dummy
                End If
            End If
        Next i
        GetMaxSuffix = MaxSuffix
    End Function

    ''' <summary>
    ''' Rebuilds a cumulative intake curve from a raw channel. It smooths the channel, marks
    ''' low-velocity "quiet" samples in a temporary Boolean channel and merges close quiet blocks.
    ''' It then bridges long zero stretches, interpolates across non-quiet samples and finally
    ''' expresses the result as the amount fallen since the first sample.
    ''' </summary>
    Public Function Interpret_NaiveIntake(ByVal a As String) As Boolean
        Dim ChanNum As Integer = ALVAREL.Active
        ' Defaults, used when no keyword overrides them: a 15-sample smoothing window, a 0.002
        ' cutoff on squared velocity and a 60-sample minimum quiet run.
        Dim FilterWindow As Integer = 15
        Dim QuietCutOff As Single = 2.0 / 1000
        Dim QuietMinDur As Integer = 60
        Dim OrigChanNum As Integer = ALVAREL.Active
        Dim v, v1, v3 As Single, i2 As Integer
        Dim i As Integer
        Dim i0 As Integer
        Dim j As Integer
        Dim words() As String
        Dim wnums As Integer
        Dim wcount As Integer
        Dim c As String
        Dim WorkData(ALVAREL.Samples), v0 As Single
        Dim SavedData() As Single
        Dim BooleanChannel As Integer
        Dim BorrowedChannel As Integer = -1
        Dim cc2 As String ' ChannelOriginalName
        Dim BorrowedChannelFound As Boolean

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ") 'to mmake sure...
        words = Split(LCase(a), " ")

        wnums = UBound(words)
        ReDim Preserve words(wnums * 2)

        ' As in the other handlers, the first two words are skipped.
        For wcount = 2 To wnums
            c = LCase(words(wcount))
            Select Case c
                Case "channel"
                    wcount = wcount + 1
                    c = words(wcount)
                    ChanNum = GetChannelNumber(c)
                    If ChanNum < 0 Then
                        MsgBox("Naive_intake: Channel " & c & " does not exist!", vbExclamation)
                        Return False
                    End If
                Case "filter_window"
                    wcount += 1
                    c = words(wcount)
                    FilterWindow = CInt(GetValue(c, 0))
                    If FilterWindow < 5 Or FilterWindow > 50 Then
                        MsgBox("Naive_intake: Bad filter_window (must be 5-50):" & Str(FilterWindow), vbExclamation)
                        Return False
                    End If
                Case "quiet_cutoff"
                    wcount = wcount + 1
                    QuietCutOff = GetValue(words(wcount), 0)
                    If QuietCutOff < 0.00001 Then
                        MsgBox("Naive_intake: Bad quiet_cutoff (must be > 0.00001):" & Str(QuietCutOff), vbExclamation)
                        Return False
                    End If
                Case "quiet_minimum_duration"
                    wcount = wcount + 1
                    QuietMinDur = CInt(GetValue(words(wcount), 0))
                    If QuietMinDur < 10 Or QuietMinDur > 300 Then
                        MsgBox("Naive_intake: Bad quiet_min_duration (must be 10-300 samples):" & Str(QuietMinDur), vbExclamation)
                        Return False
                    End If
                Case Else
                    MsgBox("Naive_intake: Unrecognized command: " & words(wcount), vbExclamation)
                    Return False
            End Select
        Next wcount
        'arrange original channel
        If ChanNum = ALVAREL.Active Then MakeUndo()

        ReDim SavedData(ALVAREL.Samples)
        'find last non-food, non-water channel
        c = ""
        BorrowedChannelFound = False
        BorrowedChannel = -1
        ' Searches from the last channel down to channel 0 for the first name containing neither
        ' "food" nor "water". That channel is borrowed: its data and name are saved and restored
        ' later, so no new channel is needed.
        i = ALVAREL.Channels
        Do
            i -= 1
            cc2 = LCase(ALVAREL.Units(i))
            If InStr(cc2, "food") < 1 And InStr(cc2, "water") < 1 Then
                BorrowedChannelFound = True
                Exit Do
            End If
        Loop While i > 0
        If BorrowedChannelFound Then
            'found, use that.
            BorrowedChannel = i
            c = ALVAREL.Units(BorrowedChannel)
            For i = 0 To ALVAREL.Samples - 1
                SavedData(i) = zData(BorrowedChannel)(i)
            Next i
            ' The name changes now so that GetChannelNumber and the interpolate command can find
            ' it as NaiveBoolean.
            ALVAREL.Units(BorrowedChannel) = "NaiveBoolean"
        Else
            'not found create new one
            Interpret_Create("create channel NaiveBoolean")
        End If

        BooleanChannel = GetChannelNumber("NaiveBoolean")

        For i = 0 To ALVAREL.Samples - 1
            WorkData(i) = zData(ChanNum)(i)
        Next i
        ' The coefficient array has FilterWindow+1 slots. For the default 15 the offsets run from
        ' -7 to 7, filling 15 coefficients and leaving i2 at 15.
        Dim sg_coeffs(FilterWindow) As Double
        i2 = 0
        For i = (1 - FilterWindow) / 2 To (FilterWindow - 1) / 2
            sg_coeffs(i2) = Savitzky_Golay_Smooth_Coeff(i, FilterWindow)
            i2 += 1
        Next i
        Dim smoothData(ALVAREL.Samples) As Single
        ' Each interior sample becomes the weighted sum of the window centred on it. The first and
        ' last (FilterWindow-1)/2 samples lack a full window and are filled from the nearest
        ' computed value below.
        For i = (FilterWindow - 1) / 2 To ALVAREL.Samples - 1 - CInt((FilterWindow - 1) / 2)
            v = 0
            For i0 = 0 To i2 - 1
                v += WorkData(i - (FilterWindow - 1) \ 2 + i0) * sg_coeffs(i0)
            Next i0
            smoothData(i) = v
        Next i
        For i = 0 To (FilterWindow - 1) / 2 - 1
            smoothData(i) = smoothData((FilterWindow - 1) / 2)
        Next i
        For i = ALVAREL.Samples - CInt((FilterWindow - 1) / 2) To ALVAREL.Samples - 1
            smoothData(i) = smoothData(ALVAREL.Samples - 1 - CInt((FilterWindow - 1) / 2))
        Next i
        For i = 0 To ALVAREL.Samples - 1
            WorkData(i) = smoothData(i)
        Next i
        smoothData = Nothing

        'obtain velocities
        Dim v2(ALVAREL.Samples) As Single
        ' A central difference over neighbours i-1 and i+1 is scaled by 60/SInt; the two end
        ' samples copy their neighbours.
        For i = 1 To ALVAREL.Samples - 2
            v2(i) = WorkData(i + 1) - WorkData(i - 1)
            v2(i) *= 60 / ALVAREL.SInt
        Next i
        v2(0) = v2(1)
        v2(ALVAREL.Samples - 1) = v2(ALVAREL.Samples - 2)
        'find velocity variations (acceleration?)
        For i = 0 To ALVAREL.Samples - 1
            ' Squaring removes the sign, so the default cutoff 0.002 accepts speeds up to about
            ' 0.0447 in magnitude.
            WorkData(i) = (v2(i)) ^ 2
        Next i
        v2 = Nothing

        'determine quiet periods
        For i = 0 To ALVAREL.Samples - 1 : zData(BooleanChannel)(i) = 0 : Next
        ' The first and last eight samples always stay 0. A sample where the raw channel is
        ' exactly 0 is never marked quiet, however still it is.
        For i = 8 To ALVAREL.Samples - 9 'find value 1 or 0
            If WorkData(i) <= QuietCutOff And zData(ChanNum)(i) <> 0 Then zData(BooleanChannel)(i) = 1 Else zData(BooleanChannel)(i) = 0
        Next i

        'do a contiguous to fill spaces between significant quiet periods
        ALVAREL.Active = BooleanChannel
        ' The command text names no channel, so Active is pointed at the Boolean channel just
        ' before it and set back to ChanNum later.
        a = "contiguous value 1 zero_value 0 min_duration "
        a = a & Format(QuietMinDur, "") & " allowed_interrupt 2 min_start_valid 2"
        Dim b2 As Boolean
        b2 = Interpret_Contiguous(a)
        ' On failure, only a borrowed channel is given back its name and data before the handler
        ' returns False.
        If Not b2 Then
            'restore Original info and exit
            If BorrowedChannel >= 0 And c <> "" Then
                ALVAREL.Units(BorrowedChannel) = c
                For i = 0 To ALVAREL.Samples - 1
                    zData(BorrowedChannel)(i) = SavedData(i)
                Next i
            End If
            MsgBox("Naive intake: Error in Boolean creation", vbExclamation)
            Return False
        End If

        'Find all rectangular ups whose average intake lies within 2 above the previous up, and clear them with their borders.
        v0 = 100
        ' The scan starts at sample 11 because i is incremented before each test. j and k mark the
        ' first and last sample of each run of 1s.
        i = 10
        i2 = 0
        a = ""
        Dim j2 As Integer
        Dim k As Integer
        Do
            b2 = False
            Do
                i = i + 1
                If i > ALVAREL.Samples - 1 Then Exit Do
                If zData(BooleanChannel)(i) = 1 Then
                    b2 = True : Exit Do
                End If
            Loop
            If Not b2 Then Exit Do 'completed
            j = i
            'get the end of ups 
            b2 = False
            Do
                i = i + 1
                If i > ALVAREL.Samples - 1 Then
                    ' A run reaching the end of the data is closed at the last index, so k stops
                    ' one sample short of it.
                    i = i - 1 : b2 = True : Exit Do
                End If
                If zData(BooleanChannel)(i) = 0 Then
                    b2 = True : Exit Do
                End If
            Loop
            If Not b2 Then Exit Do 'completed
            k = i - 1
            'get the average intake in the current up
            v = 0
            For i = j To k : v = v + zData(ChanNum)(i) : Next i
            v = v / (k - j + 1)
            ' A block is cleared with one sample on each side when its mean is above the previous
            ' block's mean by less than 2. With a previous mean of 10, a mean of 11.5 is cleared,
            ' while 12.5 or 9 are kept.
            If i2 > 0 And v0 - v < -0.0 And Abs(v0 - v) < 2 Then
                'join with previous...
                For i = j - 1 To k + 1
                    zData(BooleanChannel)(i) = 0
                Next i
            End If
            ' v0 takes the current mean even when the block was cleared, so the next block is
            ' compared with this one.
            i2 += 1 : v0 = v
        Loop
        'find the stretches where the intake channel stays at zero for more than 300 samples
        Dim UpCount As Integer = 0
        ' At most 99 stretches are recorded, starting at index 1; FlagList marks those longer than
        ' 300 samples.
        Dim UpList(100), UpListF(100) As Integer : Dim FlagList(100) As Boolean
        For i = 0 To ALVAREL.Samples - 4
            ' A stretch starts at three consecutive zeros and ends just before three consecutive
            ' non-zero samples.
            If zData(ChanNum)(i) = 0 And zData(ChanNum)(i + 1) = 0 And zData(ChanNum)(i + 2) = 0 Then
                UpCount += 1 : If UpCount > 99 Then Exit For
                UpList(UpCount) = i : FlagList(UpCount) = False
                Do While i < ALVAREL.Samples - 4
                    i += 1
                    If zData(ChanNum)(i) <> 0 And zData(ChanNum)(i + 1) <> 0 And zData(ChanNum)(i + 2) <> 0 Then
                        UpListF(UpCount) = i - 1
                        If (UpListF(UpCount) - UpList(UpCount)) > 300 Then
                            FlagList(UpCount) = True
                        Else
                            ' A stretch of 300 samples or fewer gives its slot back, so the next
                            ' one overwrites it. A stretch with no end before the last samples
                            ' stays counted but unflagged.
                            If UpCount >= 1 Then UpCount -= 1
                        End If
                        Exit Do
                    End If
                Loop
            End If
        Next i
        'bridge each stretch with the intake at the quiet points around it and shift the rest down
        k = 0 : j2 = 0 : v0 = 0 : v1 = 0 : v3 = 0
        For i = 1 To UpCount
            If FlagList(i) Then
                i2 = UpList(i)
                'find the quiet point before this 
                Do
                    ' These walks run back from the stretch start, and forward from its end, to
                    ' the nearest quiet sample, stopping at either end of the data.
                    If i2 = 0 Then Exit Do
                    i2 -= 1
                Loop While zData(BooleanChannel)(i2) <> 1
                v0 = zData(ChanNum)(i2) : k = i2
                i2 = UpListF(i)
                Do
                    If i2 = ALVAREL.Samples - 1 Then Exit Do
                    i2 += 1
                Loop While zData(BooleanChannel)(i2) <> 1
                v1 = zData(ChanNum)(i2) : j2 = i2
                For i2 = k To j2
                    zData(ChanNum)(i2) = v0
                Next i2
                ' Samples from k to j2 are held at the level before the gap, and everything after
                ' is moved by the jump across it. With v0 = 50 and v1 = 45, v3 is -5, so later
                ' samples rise by 5.
                v3 = v1 - v0
                For i2 = j2 + 1 To ALVAREL.Samples - 1
                    zData(ChanNum)(i2) -= v3
                Next i2
            End If
        Next i

        ALVAREL.Active = ChanNum
        MakeUndo()
        ' The interpolation is given the Boolean channel by name and value 0, so it works across
        ' the non-quiet samples.
        b2 = Interpret_Interpolate_Across_Criterion("interpolate_across_criterion criterion_channel NaiveBoolean criterion_value 0", True)
        ' The borrowed channel is restored only after the interpolation, because until then the
        ' criterion must still be found under the name NaiveBoolean.
        If BorrowedChannel >= 0 And c <> "" Then
            ALVAREL.Units(BorrowedChannel) = c
            For i = 0 To ALVAREL.Samples - 1
                zData(BorrowedChannel)(i) = SavedData(i)
            Next i
        End If

        ' A failed interpolation leaves a zeroed channel but still reports success.
        If Not b2 Then
            'zero the channel, just in case
            For i = 0 To ALVAREL.Samples - 1
                zData(ChanNum)(i) = 0
            Next i
            Return True
        End If

        ' Each sample becomes the first sample minus itself, so the curve starts at 0; a first
        ' value of 200 and a later 185 give 15.
        v = zData(ChanNum)(0)
        For i = 0 To ALVAREL.Samples - 1
            v1 = (v - zData(ChanNum)(i))
            zData(ChanNum)(i) = v1
        Next i

        Return True
    End Function

End Module
