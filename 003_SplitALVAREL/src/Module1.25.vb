' Command handlers that clean up or transform one sampled waveform held in zData, each taking a
' command line as its text argument. Most of them tokenise the line the same way, choose a sample
' range from the cursor selection, from/to parameters or all_samples, clamp that range to
' ALVAREL.Samples, and call MakeUndo before changing any data. The smoothing, derivative and
' cumulative routines read channel ALVAREL.Active and write channel ALVAREL.Target. Dezero, DeStep
' and Rollover edit the active channel in place, and Despike edits one or all channels in place.
' Each returns False only when its parameters are rejected.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing.Color

Partial Module Module1
    
#Region "Equation Evaluation"

#End Region
#Region "Improvements"
    Public Function Interpret_Smooth(ByVal a As String) As Boolean ' "Smooth From $A To $B Rep $R0 Neighbors $w0"
        Dim b() As String
        Dim bL As Integer
        Dim FromW, ToW As Integer
        Dim Jr As Integer
        Dim Neighbors As Integer
        Dim nn As Integer
        Dim Reps As Integer
        Dim kk As Integer
        Dim ys As Double
        Dim tz() As Single
        Dim UseIir As Boolean
        Dim w0 As String
        Dim xj As Integer
        Dim sj As Integer
        Dim ZZ As Integer
        ' Tabs, spaced equals signs and double spaces are collapsed so Split on single spaces
        ' yields one keyword or value per token; only one pass of double-space removal is done.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        a = LCase(a)
        b = Split(a)
        bL = UBound(b)
        ' The token array is padded to twice its length so that reading b(Jr) right after a
        ' keyword found at the last index finds Nothing instead of going out of bounds.
        ReDim Preserve b(bL * 2)
        FromW = -1
        ToW = -1
        ' The selection is used only when the command mentions it and the cursor really has one; a
        ' later all_samples overrides both sources.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            FromW = zCursor.FromSample
            ToW = zCursor.ToSample
        Else
            FromW = GetStringParameterInteger(a, "from")
            ToW = GetStringParameterInteger(a, "to")
        End If
        If InStr(a, "all_samples") > 0 Then
            FromW = 0
            ToW = ALVAREL.Samples - 1
        End If
        If FromW < 0 Then FromW = 0
        If ToW < 0 Or ToW >= ALVAREL.Samples Then ToW = ALVAREL.Samples - 1
        Neighbors = 5
        Reps = 1
        UseIir = False
        ' Parsing starts at the third token, so the first two words of the command are never
        ' treated as keywords. A keyword that takes a value advances Jr so the value is not
        ' scanned again, and a non-positive value falls back to 3 neighbours or 1 repeat.
        For Jr = 2 To bL
            w0 = LCase(b(Jr))
            Select Case w0
                Case "neighbors", "neighbor", "width", "nearest_neighbor", "boxcar"
                    Jr += 1
                    a = b(Jr)
                    If GetValue(a, 0) > 0 Then
                        Neighbors = GetValue(b(Jr), 0)
                    Else
                        Neighbors = 3
                    End If
                Case "iir"
                    UseIir = True
                Case "repeat", "repeats"
                    Jr += 1
                    a = b(Jr)
                    If GetValue(a, 0) > 0 Then
                        Reps = GetValue(b(Jr), 0)
                    Else
                        Reps = 1
                    End If
            End Select
        Next Jr
        ' MakeUndo runs only after the parameters pass this check, so a rejected command leaves no
        ' undo entry.
        If Neighbors < 1 Then Return False
        MakeUndo()

        ReDim tz(ToW)

        ' Boxcar path: an even width is raised to the next odd number so the window is centred.
        ' For example, 4 becomes 5, giving nn = 2, and tz(j) is the mean of samples j-2 through
        ' j+2.
        If Not UseIir Then
            If Neighbors Mod 2 = 0 Then
                Neighbors += 1
            End If
            nn = Neighbors \ 2
            For ZZ = 1 To Reps
                For Jr = FromW + nn To ToW - nn
                    ys = 0.0#
                    xj = Jr - nn
                    kk = Jr + nn
                    For sj = xj To kk : ys = ys + zData(ALVAREL.Active)(sj) : Next sj
                    tz(Jr) = (ys / Neighbors)
                    ' DoEvents keeps the interface responsive during long ranges.
                    Application.DoEvents()
                Next Jr
                For Jr = FromW + nn To ToW - nn : zData(ALVAREL.Target)(Jr) = tz(Jr) : Next Jr
                ' Samples from FromW to FromW+nn+1 and from ToW down to ToW-nn-1 take their
                ' unsmoothed Active values, because a full window does not fit near the ends of
                ' the range.
                For Jr = FromW To FromW + nn + 1 : zData(ALVAREL.Target)(Jr) = zData(ALVAREL.Active)(Jr) : Next Jr
                For Jr = ToW To ToW - nn - 1 Step -1 : zData(ALVAREL.Target)(Jr) = zData(ALVAREL.Active)(Jr) : Next Jr
            Next ZZ
            tz = Nothing
        Else
            ' IIR path: tz starts as a copy of the active samples, and each repeat filters tz
            ' again, so the passes compound.
            For Jr = 0 To ToW : tz(Jr) = zData(ALVAREL.Active)(Jr) : Next Jr
            For ZZ = 1 To Reps
                ys = tz(FromW)
                For Jr = FromW To ToW
                    ' This is an exponential moving average with weight 1/Neighbors on the new
                    ' sample. With Neighbors = 5, a previous output of 10 and an input of 20, the
                    ' result is (40 + 20) / 5 = 12. Seeding ys with tz(FromW) makes the first
                    ' output equal the first input, and Neighbors = 1 passes the data through
                    ' unchanged.
                    ys = (ys * (Neighbors - 1) + tz(Jr)) / Neighbors
                    tz(Jr) = ys
                    Application.DoEvents()
                Next Jr
                For Jr = FromW To ToW : zData(ALVAREL.Target)(Jr) = tz(Jr) : Next Jr
            Next ZZ
            tz = Nothing

        End If
        Return True
    End Function

    ''' <summary>
    ''' Triangular-weighted moving average over an odd window, parsed like Interpret_Smooth but
    ''' without the iir option and without rejecting a zero width.
    ''' </summary>
    Public Function Interpret_Smooth_Triangular(ByVal a As String) As Boolean ' "Smooth From $A To $B Rep $R0 Neighbors $w0"
        Dim b() As String
        Dim bL As Integer
        Dim FromW, ToW As Integer
        Dim Jr As Integer
        Dim Neighbors As Integer
        Dim nn As Integer
        Dim ys As Double
        Dim tw As Integer
        Dim tv As Integer
        Dim tz() As Single
        Dim Reps As Integer
        Dim w0 As String
        Dim xj As Integer
        Dim ZZ As Integer
        Dim xfi, kkl As Integer
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        a = LCase(a)
        b = Split(a)
        bL = UBound(b)
        ReDim Preserve b(bL * 2)
        FromW = -1
        ToW = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            FromW = zCursor.FromSample
            ToW = zCursor.ToSample
        Else
            FromW = GetStringParameterInteger(a, "from")
            ToW = GetStringParameterInteger(a, "to")
        End If
        If InStr(a, "all_samples") > 0 Then
            FromW = 0
            ToW = ALVAREL.Samples - 1
        End If
        Reps = 1
        Neighbors = 5
        If FromW < 0 Then FromW = 0
        If ToW < 0 Or ToW >= ALVAREL.Samples Then ToW = ALVAREL.Samples - 1
        For Jr = 2 To bL
            w0 = LCase(b(Jr))
            Select Case w0
                Case "neighbors", "neighbor", "width"
                    Jr += 1
                    a = b(Jr)
                    If GetValue(a, 0) > 0 Then
                        Neighbors = GetValue(b(Jr), 0)
                    Else
                        Neighbors = 3
                    End If
                Case "repeat", "repeats"
                    Jr += 1
                    a = b(Jr)
                    If GetValue(a, 0) > 0 Then
                        Reps = GetValue(b(Jr), 0)
                    Else
                        Reps = 1
                    End If
            End Select
        Next Jr

        MakeUndo()
        If Neighbors Mod 2 = 0 Then
            Neighbors += 1
        End If
        nn = Neighbors \ 2
        ReDim tz(ToW)

        For ZZ = 1 To Reps
            ' Centres start one sample further in than the half width, so the window never reaches
            ' outside FromW..ToW.
            For Jr = FromW + nn + 1 To ToW - nn - 1
                tv = 0
                tw = 0
                ys = 0.0
                xfi = Jr - nn : kkl = Jr
                ' The left half gives weights 1..nn+1 from the far left up to the centre, and the
                ' right loop gives weights 1..nn from the far right inward. For nn = 2 the weights
                ' are 1,2,3,2,1 and tw = 9, so tz(j) is the weighted sum divided by 9.
                For xj = xfi To kkl
                    tv += 1 : tw += tv : ys += (tv * zData(ALVAREL.Active)(xj))
                Next xj
                tv = 0
                For xj = Jr + nn To Jr + 1 Step -1
                    tv += 1 : tw += tv : ys += (tv * zData(ALVAREL.Active)(xj))
                Next xj
                tz(Jr) = ys / tw
            Next Jr
            ' The whole range is copied first, including edge slots of tz that were never
            ' computed. The next two loops then overwrite each edge with the Active value of the
            ' first or last sample that was actually smoothed.
            For Jr = FromW To ToW : zData(ALVAREL.Target)(Jr) = tz(Jr) : Next Jr
            For Jr = FromW To FromW + nn : zData(ALVAREL.Target)(Jr) = zData(ALVAREL.Active)(FromW + nn + 1) : Next Jr
            For Jr = ToW To ToW - nn Step -1 : zData(ALVAREL.Target)(Jr) = zData(ALVAREL.Active)(ToW - nn - 1) : Next Jr
        Next ZZ
        tz = Nothing
        Return True
    End Function


    ''' <summary>
    ''' Edits the active channel in place: near-zero or huge values are set to zero, then each run
    ''' of zeros is filled with values from its nonzero neighbours.
    ''' </summary>
    Public Function Interpret_Dezero(ByVal a As String) As Boolean
        'dezero - replace zeros in a waveform with interpolated values 5 nov 2010
        Dim Temp1, Initial, i, bL, ii As Integer
        Dim k As Integer
        Dim b() As String
        Dim y1, y2, m As Single
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        b = Split(a)
        bL = UBound(b)
        ReDim Preserve b(bL * 2)
        Temp1 = ALVAREL.Active

        Initial = 0

        Dim ndfrom As Integer = ALVAREL.Samples - 1

        MakeUndo()

        ' The first and last samples are skipped here, so they are zeroed only if they already are
        ' exactly zero.
        For i = 1 To ALVAREL.Samples - 2
            If Abs(zData(Temp1)(i)) < 1.0E-20 Then zData(Temp1)(i) = 0
            If Abs(zData(Temp1)(i)) > 1.0E+20 Then zData(Temp1)(i) = 0
        Next i

        y1 = 0

        For i = 0 To ALVAREL.Samples - 1
            ' y1 holds the most recent nonzero sample and acts as the left end of the next gap.
            If zData(Temp1)(i) <> 0 Then y1 = zData(Temp1)(i)
            If zData(Temp1)(i) = 0 Then
                ii = i
                Do
                    ii = ii + 1
                    ' No nonzero sample follows, so the trailing zeros are filled with the last
                    ' nonzero value, or with zero if none was seen, and the scan stops.
                    If ii > ALVAREL.Samples - 1 Then
                        For k = i To ALVAREL.Samples - 1
                            zData(Temp1)(k) = y1
                        Next k
                        Exit Do
                    End If
                    If zData(Temp1)(ii) <> 0 Then
                        y2 = zData(Temp1)(ii)
                        If Not y1 = 0 Then

                            ' This is a linear ramp from y1 to y2 that reaches y2 exactly at ii.
                            ' For example, with y1 = 2 at index 3, zeros at 4 and 5, and y2 = 8 at
                            ' 6, m = 6 / 3 = 2 and indexes 4, 5 and 6 become 4, 6 and 8.
                            m = (y2 - y1) / (ii - i + 1)

                            For k = i To ii
                                zData(Temp1)(k) = y1 + m * (k - i + 1)
                            Next k
                        Else
                            ' Leading zeros have no left neighbour, so they take the first nonzero
                            ' value.
                            For k = i To ii
                                zData(Temp1)(k) = y2
                            Next k
                        End If
                        Exit Do
                    End If
                Loop
                If ii > ALVAREL.Samples - 1 Then Exit For
            End If
        Next i


        Return True
    End Function

    ' 5 jan 2017
    Public Function Interpret_DeStep(ByVal a As String) As Boolean
        'destep - remove jumps larger than max_step from a waveform
        Dim Temp1, Initial, i, bL, ii As Integer
        Dim b() As String
        Dim y0 As Single
        Dim maxstep As Single
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        b = Split(a)
        bL = UBound(b)
        ReDim Preserve b(bL * 2)
        maxstep = 10.0
        If InStr(LCase(a), "max_step") > 0 Then
            maxstep = GetStringParameterFloat(a, "max_step")
            ' Values of 1 or less are refused with a message and no undo entry; when max_step is
            ' absent the threshold stays at 10.
            If maxstep <= 1 Then
                MsgBox("DeStep: max step size must be > 1")
                Return False
            End If
        End If
        Temp1 = ALVAREL.Active
        Initial = 0
        Dim ndfrom As Integer = ALVAREL.Samples - 1
        MakeUndo()
        For i = 0 To ALVAREL.Samples - 2
            ' When a jump is found, every later sample is shifted by it, so sample i+1 becomes
            ' equal to sample i and the rest of the trace keeps its shape. For example, 0,1,50,51
            ' with max_step 10 becomes 0,1,1,2, and later comparisons see the shifted values.
            If Abs(zData(Temp1)(i + 1) - zData(Temp1)(i)) > maxstep Then
                y0 = zData(Temp1)(i + 1) - zData(Temp1)(i)
                For ii = i + 1 To ALVAREL.Samples - 1
                    zData(Temp1)(ii) -= y0
                Next ii
            End If
        Next i
        Return True
    End Function

    ''' <summary>
    ''' Unwraps a counter that has rolled over, so the active channel becomes non-decreasing; the
    ''' command text is ignored.
    ''' </summary>
    Public Function Interpret_Rollover(ByVal a As String) As Boolean
        Dim j, i As Integer
        Dim Lowest As Long
        Dim Rollover As Boolean
        Dim IntR() As Long
        ReDim IntR(ALVAREL.Samples)
        Dim InInteger As Boolean
        InInteger = True
        For i = 0 To ALVAREL.Samples - 1
            If zData(ALVAREL.Active)(i) >= Integer.MaxValue Or zData(ALVAREL.Active)(i) < Integer.MinValue Then
                InInteger = False
                Exit For
            End If
            ' Conversion to Long rounds, so fractional parts are lost when the data is written
            ' back.
            IntR(i) = zData(ALVAREL.Active)(i)
        Next i

        ' If any sample lies outside the Integer range, the data is left untouched, no undo entry
        ' is made and True is returned.
        If Not InInteger Then Return True

        MakeUndo()
        ' Each pass finds the first drop, adds the size of the drop to every later sample and
        ' rescans from the start until no drop remains. For example, 250,5,10 becomes 250,250,255.
        Do
            Rollover = False
            For i = 0 To ALVAREL.Samples - 2
                If IntR(i) > IntR(i + 1) Then
                    Lowest = IntR(i) - IntR(i + 1)
                    Rollover = True
                    For j = i + 1 To ALVAREL.Samples - 1
                        IntR(j) = IntR(j) + Lowest
                    Next j
                    Exit For
                End If
            Next i
        Loop Until Not Rollover
        For i = 0 To ALVAREL.Samples - 1 : zData(ALVAREL.Active)(i) = IntR(i) : Next i
        Return True
    End Function

    ''' <summary>
    ''' Finds short spikes in a derivative trace and flattens them. Spike slopes are judged against
    ''' the distribution of slopes within the range, and the active channel, or all channels, is
    ''' edited in place.
    ''' </summary>
    Public Function Interpret_Despike(ByVal a As String) As Boolean
        Dim b() As String
        Dim bL As Integer
        Dim FromW, ToW As Integer
        Dim Jr As Integer
        Dim SpikeWidth As Integer
        Dim DerivativeTrigger As Single
        Dim deSpikes As Single
        Dim deSpc As Single
        Dim w0 As String
        Dim TC As Integer
        Dim cp() As Single
        Dim a0 As Single
        Dim a1, bc As Integer
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        b = Split(LCase(a))
        bL = UBound(b)
        ReDim Preserve b(bL * 2)
        FromW = -1
        ToW = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            FromW = zCursor.FromSample
            ToW = zCursor.ToSample
        Else
            FromW = GetStringParameterInteger(a, "from")
            ToW = GetStringParameterInteger(a, "to")
        End If

        If FromW < 0 Then FromW = 0
        If ToW < 0 Or ToW >= ALVAREL.Samples Then ToW = ALVAREL.Samples - 1
        SpikeWidth = 3
        DerivativeTrigger = 75
        deSpikes = 0.0#
        TC = ALVAREL.Active
        For Jr = 2 To bL
            w0 = b(Jr)
            Select Case w0
                ' Option values are read one token ahead of the keyword; spike widths outside
                ' 1..20 are rejected below.
                Case "max_spike_width", "max_width", "maxwidth"
                    SpikeWidth = GetValue(b(Jr + 1), 0)
                    Jr += 1
                Case "derivative_trigger", "deriv_trig", "deriv_trigger", "derivative_trig"
                    DerivativeTrigger = GetValue(b(Jr + 1), 0)
                    Jr += 1
                Case "all_channels"
                    ' This value only marks that all channels were asked for; it is tested after
                    ' parsing and then replaced by the loop variable.
                    TC = 1010101
            End Select
        Next Jr
        If SpikeWidth < 1 Or SpikeWidth > 20 Then Return False
        Dim ssChan, esChan As Integer
        ssChan = ALVAREL.Active
        esChan = ALVAREL.Active

        ' In all-channels mode channels 1 through Channels-1 are processed, with an undo point
        ' made before each channel.
        If TC = 1010101 Then
            ssChan = 1
            esChan = ALVAREL.Channels - 1
        End If
        For TC = ssChan To esChan

            If ssChan <> esChan Then MakeUndo()
            ReDim cp(ToW)
            Dim minDiff, maxDiff, range As Single
            minDiff = 1.0E+32F
            maxDiff = -minDiff
            For Jr = FromW To ToW - 1
                ' Differences are scaled by 60 before use; only their positions relative to
                ' minDiff and range matter for the thresholds.
                cp(Jr) = zData(TC)(Jr + 1) - zData(TC)(Jr)
                cp(Jr) = cp(Jr) * 60
                If cp(Jr) < minDiff Then minDiff = cp(Jr)
                If cp(Jr) > maxDiff Then maxDiff = cp(Jr)
            Next Jr
            range = maxDiff - minDiff
            If range > 0.000000000001 Then
                Dim histogram(51) As Integer
                Dim v As Single
                Dim bin As Integer
                ' A 51-bin histogram of the normalised slopes is built; the fullest bin, maxBin,
                ' marks the most common slope.
                For Jr = FromW To ToW
                    v = cp(Jr)
                    v -= minDiff
                    v /= range
                    bin = v * 50
                    If bin < 0 Then bin = 0
                    If bin > 50 Then bin = 50
                    histogram(bin) += 1
                Next Jr
                Dim maxBinValue As Integer = 0
                Dim maxBin As Integer = 0
                For Jr = 0 To 50
                    If histogram(Jr) > maxBinValue Then
                        maxBinValue = histogram(Jr)
                        maxBin = Jr
                    End If
                Next Jr
                ' d1 and d2 bound the band of normal slopes around the mode, narrowed by
                ' DerivativeTrigger percent. For example, with maxBin 25 and a trigger of 75, the
                ' bins are CInt(6.25) = 6 and CInt(43.75) = 44, so d1 = minDiff + 0.12·range and
                ' d2 = minDiff + 0.88·range.
                Jr = CInt(maxBin * (100.0F - DerivativeTrigger) / 100.0F) : If Jr < 2 Then Jr = 2
                Dim d1 As Double = minDiff + (Jr / 50.0#) * range
                Jr = CInt(50.0F - (50 - maxBin) * (100.0F - DerivativeTrigger) / 100.0F) : If Jr > 49 Then Jr = 49
                Dim d2 As Double = minDiff + (Jr / 50.0#) * range
                For Jr = FromW To ToW - SpikeWidth
                    'find upper ramp
                    v = cp(Jr)
                    ' A spike is an out-of-band slope that is followed within SpikeWidth samples
                    ' by another out-of-band slope of similar magnitude, within a quarter of the
                    ' band width.
                    If (v > d2 Or v < d1) And Jr < ToW Then
                        For a1 = Jr + 1 To Jr + SpikeWidth
                            If a1 >= ALVAREL.Samples - 1 Then Exit For
                            a0 = cp(a1)
                            If a0 > d2 Or a0 < d1 Then
                                If Abs(Abs(v) - Abs(a0)) < (d2 - d1) * 0.25 Then
                                    deSpikes += 1
                                    ' The samples between the two ramps are replaced by the mean
                                    ' of the sample before the spike and the sample after it.
                                    deSpc = (zData(TC)(Jr) + zData(TC)(a1 + 1)) / 2
                                    For bc = Jr + 1 To a1 : zData(TC)(bc) = deSpc : Next bc
                                End If
                                Exit For
                            End If
                        Next a1
                    End If
                Next Jr
            End If
        Next TC
        Return True
    End Function


    ''' <summary>
    ''' Writes a central-difference derivative of the active channel into the target channel.
    ''' </summary>
    Public Function Interpret_Derivative(ByVal a As String) As Boolean
        Dim b() As String
        Dim bL As Integer
        Dim FromW, ToW As Integer
        Dim Jr As Integer
        Dim tz() As Single
        Dim tw As String
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        b = Split(LCase(a))
        bL = UBound(b)
        ReDim Preserve b(bL * 2)
        FromW = -1
        ToW = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            FromW = zCursor.FromSample
            ToW = zCursor.ToSample
        Else
            FromW = GetStringParameterInteger(a, "from")
            ToW = GetStringParameterInteger(a, "to")
        End If
        If FromW < 0 Then FromW = 0
        If ToW < 0 Or ToW >= ALVAREL.Samples Then ToW = ALVAREL.Samples - 1
        Dim sample_DivFact As Single = 1
        ' Only "timebase minutes" or "timebase hours" change the divisor; any other value keeps a
        ' divisor of 1.
        For Jr = 2 To bL - 1
            tw = b(Jr)
            Select Case tw
                Case "timebase"
                    Jr += 1
                    a = LCase(b(Jr))
                    Select Case a
                        Case "minutes"
                            sample_DivFact = 60.0#
                        Case "hours"
                            sample_DivFact = 3600.0#
                    End Select
                    Jr += 1
            End Select
        Next Jr
        If sample_DivFact < 1 Then Return False
        ' The divisor is twice the sample interval scaled by the timebase. With SInt = 60 and
        ' minutes, it is 2 · (60 / 60) = 2, so each output is (y[j+1] - y[j-1]) / 2.
        sample_DivFact = ALVAREL.SInt / sample_DivFact
        sample_DivFact *= 2
        ReDim tz(ToW)
        For Jr = FromW + 1 To ToW - 1
            tz(Jr) = zData(ALVAREL.Active)(Jr + 1) - zData(ALVAREL.Active)(Jr - 1)
            tz(Jr) = tz(Jr) / sample_DivFact
        Next Jr
        ' The end points have no sample on one side, so each copies its inner neighbour.
        tz(FromW) = tz(FromW + 1)
        tz(ToW) = tz(ToW - 1)
        For Jr = FromW To ToW : zData(ALVAREL.Target)(Jr) = tz(Jr) : Next Jr
        tz = Nothing
        Return True
    End Function


    ''' <summary>
    ''' Writes a running sum of sample-to-sample changes from FromW into the target channel.
    ''' </summary>
    Public Function Interpret_ADS(ByVal a As String) As Boolean
        'average derivative sign
        Dim b() As String
        Dim bL As Integer
        Dim FromW, ToW As Integer
        Dim Jr As Integer
        Dim sum As Single
        Dim cumsum() As Single
        Dim smp1 As Single
        Dim dif As Single
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        b = Split(LCase(a))
        bL = UBound(b)
        ReDim Preserve b(bL * 2)
        FromW = -1
        ToW = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            FromW = zCursor.FromSample
            ToW = zCursor.ToSample
        Else
            FromW = GetStringParameterInteger(a, "from")
            ToW = GetStringParameterInteger(a, "to")
        End If
        If FromW < 0 Then FromW = 0
        If ToW < 0 Or ToW >= ALVAREL.Samples Then ToW = ALVAREL.Samples - 1
        ReDim cumsum(ToW)
        sum = 0
        smp1 = 0.0
        For Jr = FromW + 1 To ToW
            dif = zData(ALVAREL.Active)(Jr) - zData(ALVAREL.Active)(Jr - 1)
            ' Because smp1 stays at zero, every difference is added as its absolute value.
            ' cumsum(Jr) is therefore the total absolute change from FromW to Jr, and
            ' cumsum(FromW) is 0.
            If smp1 = 0 Then dif = Abs(dif)
            sum += dif
            cumsum(Jr) = sum
        Next Jr
        For Jr = FromW To ToW : zData(ALVAREL.Target)(Jr) = cumsum(Jr) : Next Jr
        Return True
    End Function

#End Region

End Module
