' Runs one text "DO" command that derives new per-sample channel data from existing channels in
' zData, or reports a single Z value for an O2 channel. Interpret_Do first normalizes and
' tokenizes the command. It then maps keyword/value pairs into the Pars slot table, plus a
' constant, a no-flow flag and an energy-unit factor. Finally it dispatches on the operation word
' to one calculation loop over ALVAREL.Samples. Each failure shows a MsgBox and returns False. A
' target equal to ALVAREL.Active gets MakeUndo before it is overwritten.
Partial Public Module Module1
    ''' <summary>
    ''' Returns True only when the operation ran; the expected shape is "&lt;command&gt;
    ''' &lt;operation&gt; key value key value ...", with bare flags such as noflow or a unit name
    ''' allowed among the pairs.
    ''' </summary>
    Public Function Interpret_Do(ByVal a As String) As Boolean
        'Intepret a Do command
        Dim NewO2 As Single
        Dim T() As String
        Dim i, n, ParsAll, Pars(20), ParV As Integer
        Dim BP As Single
        Dim LastBP As Single
        ' Multiplier applied to the energy results; the base result of ee_weir and ee_weir_rq-
        ' corresponds to the kcal_hr unit, factor 1.
        Dim ConvKcalHr As Single = 1
        Dim NoFlow As Boolean = False
        Dim tmp As Single
        Dim FiCO2 As Single
        Dim H2OFract As Single
        Dim Left, Right As Single
        Dim Nup, Nuc As Single
        Dim LastVO2 As Single
        ' Stays equal to Missing unless a "constant" pair is given; multiply, divide and equate
        ' use that to choose between a Y channel and the constant.
        Dim XF As Single = Missing
        Dim ND As Integer
        Dim SimpleSpot As Single()
        Dim spots As Integer
        Dim MaxSpots As Integer
        Dim Increments As Single()
        Dim MaxAmp As Single
        Dim MaxSamp As Integer
        Dim tmpAmp As Single
        ' This eliminates the problem of getting zapped by hidden characters (usually in pasted text)
        a = Replace(a, Chr(9), " ")
        ' Lets "key = value" parse like "key value"; a token such as "key=value" without spaces
        ' stays one unknown token.
        a = Replace(a, " = ", " ")
        ' Collapsing runs of spaces keeps Split from producing empty tokens that would fall into
        ' the unknown-keyword branch.
        a = System.Text.RegularExpressions.Regex.Replace(a, " {2,}", " ")
        ' Lowercasing makes keyword and operation matching case-insensitive; T(0) is the command
        ' word, T(1) the operation, and parameters start at T(2).
        T = Split(LCase(a), " ")
        ParsAll = UBound(T)
        ' Fewer than five tokens cannot hold an operation plus at least one keyword/value pair, so
        ' the command is rejected without a message.
        If ParsAll < 4 Then
            Return False
        End If
        ' Doubling the array length means an i += 1 past the last real token reads Nothing instead
        ' of throwing an index error.
        ReDim Preserve T(ParsAll * 2)

        ' Every slot starts at -1, meaning "not given": 0 BP, 1 gas, 3 WVP, 4 flow, 5 O2, 6 CO2, 7
        ' FiCO2, 8 FiH2O, 9 X, 10 Y, 11 criterion.
        ParV = UBound(Pars)
        For i = 0 To ParV
            Pars(i) = -1
        Next
        ' Slot 2 is the target and uses its own sentinel; the operations treat any value above
        ' 10000 as "no target given", and some then default it to a source channel.
        Pars(2) = 10010
        ' The end index is fixed when the loop starts, so the last token (index ParsAll) is only
        ' read when a preceding keyword consumes it as its value.
        For i = 2 To ParsAll - 1
            Select Case T(i)
                Case "bp_channel"
                    ' Advancing i inside the loop consumes the value token, so the following Next
                    ' lands on the next keyword.
                    i += 1
                    ' GetChannelNumber gives a negative index for an unknown channel name, which
                    ' aborts the whole command.
                    Pars(0) = GetChannelNumber(T(i))
                    If Pars(0) < 0 Then
                        MsgBox("DO command " & T(1) & " - BP Channel " & T(i) & "does not exist!")
                        Return False
                    End If
                Case "criterion_channel"
                    i += 1
                    Pars(11) = GetChannelNumber(T(i))
                    If Pars(11) < 0 Then
                        MsgBox("DO command " & T(1) & " - Criterion Channel " & T(i) & "does not exist!")
                        Return False
                    End If
                Case "gas_channel"
                    i += 1
                    Pars(1) = GetChannelNumber(T(i))
                    If Pars(1) < 0 Then
                        MsgBox("DO command " & T(1) & " - Gas channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "wvp_channel"
                    i += 1
                    Pars(3) = GetChannelNumber(T(i))
                    If Pars(3) < 0 Then
                        MsgBox("DO command " & T(1) & " - WVP channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "target_channel", "destination_channel"
                    i += 1
                    Pars(2) = GetChannelNumber(T(i))
                    If Pars(2) < 0 Then
                        MsgBox("DO command " & T(1) & " - Target channel " & T(i) & " not found!")
                        Return False
                    ElseIf Pars(2) = ALVAREL.Active Then
                        MakeUndo()
                    End If
                Case "flow_channel"
                    i += 1
                    Pars(4) = GetChannelNumber(T(i))
                    If Pars(4) < 0 Then
                        MsgBox("DO command " & T(1) & " - flow channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "o2_channel"
                    i += 1
                    Pars(5) = GetChannelNumber(T(i))
                    If Pars(5) < 0 Then
                        MsgBox("DO command " & T(1) & " - O2 channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "co2_channel"
                    i += 1
                    Pars(6) = GetChannelNumber(T(i))
                    If Pars(6) < 0 Then
                        MsgBox("DO command " & T(1) & " - CO2 channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "fico2_channel"
                    i += 1
                    Pars(7) = GetChannelNumber(T(i))
                    If Pars(7) < 0 Then
                        MsgBox("DO command " & T(1) & " - FiCO2 channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "fih2o_channel"
                    i += 1
                    Pars(8) = GetChannelNumber(T(i))
                    If Pars(8) < 0 Then
                        MsgBox("DO command " & T(1) & " - FiH2O channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "x_channel"
                    i += 1
                    Pars(9) = GetChannelNumber(T(i))
                    If Pars(9) < 0 Then
                        MsgBox("DO command " & T(1) & " - X channel " & T(i) & " does not exist!")
                        Return False
                    End If
                Case "y_channel"
                    i += 1
                    Pars(10) = GetChannelNumber(T(i))
                    If Pars(10) < 0 Then
                        MsgBox("DO command " & T(1) & " - Y channel " & T(i) & " does not exist!")
                        Return False
                    End If

                Case "constant"
                    i += 1
                    ' A constant replaces the Y channel in multiply, divide and equate.
                    XF = GetValue(T(i), 0)
                Case "noflow", "no_flow"
                    ' With this flag the per-sample flow in vo2, vco2 and vh2o is replaced by 1.
                    NoFlow = True
                Case "kcal_hr"
                    ConvKcalHr = 1.0
                Case "kcal_day"
                    ' Example: 3 kcal/hr from ee_weir becomes 72 with kcal_day.
                    ConvKcalHr = 24.0
                Case "kcal_min"
                    ConvKcalHr = 1.0 / 60.0
                Case "watts", "joules_sec"
                    ' Derived from 4184 J per kcal over 3600 s per hour; joules_min below is 4184
                    ' / 60.
                    ConvKcalHr = 1.162222222
                Case "joules_hr"
                    ConvKcalHr = 4184.0
                Case "joules_min"
                    ConvKcalHr = 69.733333
                Case Else
                    ' Also reached by a stray token, such as a value whose keyword was misspelled,
                    ' because every non-consumed token must be a known keyword.
                    MsgBox("Unknown channel parameter in DO command - " & T(i))
                    Return False
            End Select
        Next
        ' Each operation checks only the slots it needs; slots given for other operations are
        ' ignored.
        Select Case T(1)
            Case "z"
                ' This section of code is for using a simple exponential rise to determine when 90% thru the breath for Z
                MaxAmp = 0  ' This is the largest excursion in the O2 channel
                MaxSamp = 0
                ND = 1000   ' ND is the number of samples from the previous exhale to the current exhale
                spots = 0
                MaxSpots = 100
                ReDim Increments(0 To MaxSpots)
                ' Holds a copy of the gas channel; peaks are searched in this copy after it is
                ' passed to getDerivative, while the fitted amplitudes come from the raw channel
                ' data.
                ReDim SimpleSpot(0 To ALVAREL.Samples)
                If Pars(1) >= 0 Then
                    For i = 0 To ALVAREL.Samples - 1 ' store the array into a more convenient form
                        SimpleSpot(i) = zData(Pars(1))(i)
                    Next
                    getDerivative(SimpleSpot)

                Else
                    MsgBox("Z: Gas channel not found")
                    Return False
                End If
                spots = 0
                ND = 1000
                ReDim Increments(0 To MaxSpots)
                ' Ends only when getNextN returns a negative index or Increments has no free slot,
                ' so progress depends on getNextN moving forward from ND.
                Do
                    ' ND and n bound one window taken from the criterion channel: n is the result
                    ' of the second call, which starts at ND and passes -10.
                    ND = getNextN(ND, 0, Pars(11))
                    If ND < 0 Then Exit Do
                    n = getNextN(ND, -10, Pars(11))
                    If n < 0 Then Exit Do

                    ' Resetting per window keeps the peak search local; a window with no value
                    ' above 0.01 contributes nothing.
                    MaxAmp = 0
                    For i = ND To n
                        If SimpleSpot(i) > MaxAmp Then
                            MaxAmp = SimpleSpot(i)
                            MaxSamp = i
                        End If
                    Next
                    If MaxAmp > 0.01 Then
                        ' Fitting starts two samples before the peak and takes at most 16 samples.
                        ' Example: peak 520 and n 540 gives start 518 and 540-520=20, capped to
                        ' 15, so vals holds 518..533.
                        i = MaxSamp - 2
                        MaxSamp = n - MaxSamp
                        If MaxSamp > 15 Then MaxSamp = 15
                        Dim vals(0 To MaxSamp) As Single
                        Dim tmp3 As Integer = 0
                        Do
                            vals(tmp3) = zData(Pars(1))(i)
                            tmp3 += 1
                            i += 1
                        Loop Until tmp3 > UBound(vals)
                        ' Only positive asymptotes are collected; others are dropped without
                        ' counting.
                        tmpAmp = getAsymptote(vals, 0.05F, 0.6F, 0.97F)

                        If tmpAmp > 0.0 Then
                            Increments(spots) = tmpAmp
                            spots += 1
                            ' This Exit Do leaves the outer window loop, since the inner fill loop
                            ' has already finished.
                            If spots > UBound(Increments) Then Exit Do

                        End If
                    End If
                Loop
                ' Trims unused slots so the median sees only collected values; when all 101 slots
                ' are filled, spots is 101 and no trim happens.
                If spots <= UBound(Increments) Then ReDim Preserve Increments(0 To spots - 1)
                ' The median of the per-window amplitudes, not their mean, becomes the reported Z,
                ' so a few bad fits do not shift it.
                MaxAmp = QuickMedian(Increments, 0)

                ' Z is only shown to the user; nothing is written to a channel.
                MsgBox("O2 Z = " + Str(MaxAmp))
                Return True
            ' Scales gas values to standard pressure: gas * 101.325 / BP, sample by sample.
            Case "bp_correct"
                If Pars(1) < 0 Then
                    MsgBox("DO command " & T(1) & " - Gas channel not specified!")
                    Return False
                End If
                ' Without a target the result overwrites the gas channel in place.
                If Pars(2) > 10000 Then
                    Pars(2) = Pars(1)
                    If Pars(2) = ALVAREL.Active Then MakeUndo()
                End If
                If Pars(0) < 0 Then
                    MsgBox("DO command " & T(1) & " - BP channel not specified!")
                    Return False
                End If
                ' Used until the first valid BP sample appears, so leading bad BP samples scale by
                ' 1.
                LastBP = 101.325
                For i = 0 To ALVAREL.Samples - 1
                    BP = zData(Pars(0))(i)
                    ' BP readings not strictly between 40 and 120 are treated as bad and replaced
                    ' by the last good one.
                    If BP > 40 And BP < 120 Then LastBP = BP Else BP = LastBP
                    ' Example: gas 20 at BP 90 gives 20 * 101.325 / 90 = 22.52.
                    zData(Pars(2))(i) = CSng(zData(Pars(1))(i) * 101.325 / BP)
                Next
                Return True
            ' Removes the water-vapour share: gas * BP / (BP - WVP), using the same BP filtering
            ' as bp_correct.
            Case "wvp_correct"
                If Pars(1) < 0 Then
                    MsgBox("DO command " & T(1) & " - Gas channel not specified!")
                    Return False
                End If
                If Pars(2) > 10000 Then
                    Pars(2) = Pars(1)
                    If Pars(2) = ALVAREL.Active Then MakeUndo()
                End If
                If Pars(0) < 0 Then
                    MsgBox("DO command - " & T(1) & " BP channel not specified!")
                    Return False
                End If
                If Pars(3) < 0 Then
                    MsgBox("DO command - " & T(1) & " WVP channel not specified!")
                    Return False
                End If
                BP = 101.0
                LastBP = 101.325
                For i = 0 To ALVAREL.Samples - 1
                    BP = zData(Pars(0))(i)
                    tmp = zData(Pars(3))(i)
                    If BP > 40 And BP < 120 Then LastBP = BP Else BP = LastBP
                    ' Example: gas 20, BP 100, WVP 5 gives 20 * 100 / 95 = 21.05.
                    zData(Pars(2))(i) = CSng(zData(Pars(1))(i) * BP / (BP - tmp))
                Next
                Return True
            ' Applies the inverse factor to flow, flow * (BP - WVP) / BP; without a target the
            ' flow channel is overwritten.
            Case "flow_correct"
                If Pars(4) < 0 Then
                    MsgBox("DO command " & T(1) & " - Flow channel not specified!")
                    Return False
                End If
                If Pars(2) > 10000 Then
                    Pars(2) = Pars(4)
                    If Pars(2) = ALVAREL.Active Then MakeUndo()
                End If
                If Pars(0) < 0 Then
                    MsgBox("DO command - " & T(1) & " BP channel not specified!")
                    Return False
                End If
                If Pars(3) < 0 Then
                    MsgBox("DO command - " & T(1) & " WVP channel not specified!")
                    Return False
                End If
                BP = 101.0
                LastBP = 101.325
                For i = 0 To ALVAREL.Samples - 1
                    BP = zData(Pars(0))(i)
                    tmp = zData(Pars(3))(i)
                    If BP > 40 And BP < 120 Then LastBP = BP Else BP = LastBP
                    ' Example: flow 500, BP 100, WVP 5 gives 500 * 95 / 100 = 475.
                    zData(Pars(2))(i) = CSng(zData(Pars(4))(i) * (BP - tmp) / BP)
                Next
                Return True
            Case "create_fc"
                If Pars(2) > 10000 Then
                    ' This may copy -1 when no gas channel was given, but the gas check below
                    ' returns before anything is written.
                    Pars(2) = Pars(1)
                    If Pars(2) = ALVAREL.Active Then MakeUndo()
                End If
                If Pars(0) < 0 Then
                    MsgBox("DO command - " & T(1) & " BP channel not specified!")
                    Return False
                End If
                If Pars(1) < 0 Then
                    MsgBox("DO command - " & T(1) & " gas partial pressure channel not specified!")
                    Return False
                End If
                BP = 101.0
                LastBP = 101.325
                For i = 0 To ALVAREL.Samples - 1
                    BP = zData(Pars(0))(i)
                    tmp = zData(Pars(1))(i)
                    If BP > 40 And BP < 120 Then LastBP = BP Else BP = LastBP
                    ' Converts a partial pressure into a fraction of BP. Example: 21.2 / 101 =
                    ' 0.2099.
                    zData(Pars(2))(i) = CSng(zData(Pars(1))(i) / BP)
                Next
                Return True

            ' No default target here or in the later operations; the O2 and CO2 channels hold the
            ' inspired-minus-expired differences.
            Case "vo2"
                If NoFlow = False And Pars(4) < 0 Then
                    MsgBox("DO command " & T(1) & " - Flow channel not specified!")
                    Return False
                End If
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - VO2 target channel not specified!")
                    Return False
                End If
                If Pars(5) < 0 Then
                    MsgBox("DO command - " & T(1) & " FiO2-FeO2 channel not specified!")
                    Return False
                End If
                If Pars(6) < 0 Then
                    MsgBox("DO command - " & T(1) & " FeCO2-FiCO2 channel not specified!")
                    Return False
                End If
                For i = 0 To ALVAREL.Samples - 1
                    Left = zData(Pars(5))(i)
                    Right = zData(Pars(6))(i)
                    If NoFlow = True Then
                        Nup = 1
                    Else
                        Nup = zData(Pars(4))(i)
                    End If
                    ' Example: O2 diff 0.01, CO2 diff 0.008, flow 1000 gives 1000 * (0.01 -
                    ' 0.0016752) / 0.7906 = 10.53.
                    zData(Pars(2))(i) = CSng(Nup * (Left - Right * 0.2094) / (0.7906))
                Next
                Return True

            ' The O2 difference channel is required as well because the formula uses it together
            ' with the inspired CO2.
            Case "vco2"
                If NoFlow = False And Pars(4) < 0 Then
                    MsgBox("DO command " & T(1) & " - Flow channel not specified!")
                    Return False
                End If
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - VCO2 target channel not specified!")
                    Return False
                End If
                If Pars(5) < 0 Then
                    MsgBox("DO command - " & T(1) & " FiO2-FeO2 channel not specified!")
                    Return False
                End If
                If Pars(6) < 0 Then
                    MsgBox("DO command - " & T(1) & " FeCO2-FiCO2 channel not specified!")
                    Return False
                End If
                If Pars(7) < 0 Then
                    ' Without a FiCO2 channel a fixed inspired fraction is used for every sample.
                    FiCO2 = 0.0004
                End If
                For i = 0 To ALVAREL.Samples - 1
                    Left = zData(Pars(5))(i)
                    Right = zData(Pars(6))(i)
                    If NoFlow = True Then
                        Nup = 1
                    Else
                        Nup = zData(Pars(4))(i)
                    End If
                    If Pars(7) >= 0 Then FiCO2 = zData(Pars(7))(i)
                    ' Example: CO2 diff 0.008, O2 diff 0.01, FiCO2 0.0004, flow 1000 gives 1000 *
                    ' 0.008004 / 1.0004 = 8.001.
                    zData(Pars(2))(i) = CSng(Nup * (Right + Left * FiCO2) / (1 + FiCO2))
                Next
                Return True


            Case "vh2o"
                If NoFlow = False And Pars(4) < 0 Then
                    MsgBox("DO command " & T(1) & " - Flow channel not specified!")
                    Return False
                End If
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - VH2O target channel not specified!")
                    Return False
                End If
                ' The gas channel here holds the expired-minus-inspired water fraction.
                If Pars(1) < 0 Then
                    MsgBox("DO command - " & T(1) & " FeH2O-FiH2O channel not specified!")
                    Return False
                End If
                ' A fixed inspired water fraction is used when no FiH2O channel is given.
                If Pars(8) < 0 Then H2OFract = 0.01
                For i = 0 To ALVAREL.Samples - 1
                    Left = zData(Pars(1))(i)
                    If NoFlow = True Then
                        Nup = 1
                    Else
                        Nup = zData(Pars(4))(i)
                    End If
                    If Pars(8) >= 0 Then H2OFract = zData(Pars(8))(i)
                    ' Example: difference 0.02, flow 1000, H2OFract 0.01 gives 20 / 0.99 = 20.20.
                    zData(Pars(2))(i) = CSng(Nup * Left / (1 - H2OFract))
                Next
                Return True

            ' The O2 and CO2 slots hold VO2 and VCO2 channels here, and the ratio is VCO2 / VO2.
            Case "rq"
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - RQ target channel not specified!")
                    Return False
                End If
                If Pars(5) < 0 Then
                    MsgBox("DO command - " & T(1) & " VO2 channel not specified!")
                    Return False
                End If
                If Pars(6) < 0 Then
                    MsgBox("DO command - " & T(1) & " VCO2 channel not specified!")
                    Return False
                End If
                ' Divisor used for zero VO2 samples before any non-zero VO2 has been seen.
                LastVO2 = 0.00001
                For i = 0 To ALVAREL.Samples - 1
                    NewO2 = zData(Pars(5))(i)
                    ' A zero VO2 reuses the last non-zero VO2, so a gap does not cause a division
                    ' by zero.
                    If NewO2 = 0 Then
                        NewO2 = LastVO2
                    Else
                        LastVO2 = NewO2
                    End If
                    tmp = zData(Pars(6))(i)
                    ' Example: VCO2 200, VO2 250 gives 0.8.
                    zData(Pars(2))(i) = CSng(tmp / NewO2)
                Next
                Return True

            ' The O2 and CO2 slots hold VO2 and VCO2; the result is scaled by the chosen energy
            ' unit.
            Case "ee_weir"
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - EE_Weir target channel not specified!")
                    Return False
                End If
                If Pars(5) < 0 Then
                    MsgBox("DO command - " & T(1) & " VO2 channel not specified!")
                    Return False
                End If
                If Pars(6) < 0 Then
                    MsgBox("DO command - " & T(1) & " VCO2 channel not specified!")
                    Return False
                End If
                For i = 0 To ALVAREL.Samples - 1
                    Nup = zData(Pars(5))(i)
                    Nuc = zData(Pars(6))(i)
                    ' Example: VO2 250, VCO2 200 gives 60 * (0.98525 + 0.2212) = 72.39 with
                    ' kcal_hr, or 1737.3 with kcal_day.
                    zData(Pars(2))(i) = CSng(60.0 * (0.003941 * Nup + 0.001106 * Nuc)) * ConvKcalHr
                Next
                Return True

            ' Uses only the O2 difference and flow, with no CO2 term.
            Case "ee_weir_rq-"
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - target channel not specified!")
                    Return False
                End If
                If Pars(5) < 0 Then
                    MsgBox("DO command - " & T(1) & " FiO2-FeO2 channel not specified!")
                    Return False
                End If
                If Pars(4) < 0 Then
                    MsgBox("DO command " & T(1) & " - Flow channel not specified!")
                    Return False
                End If
                For i = 0 To ALVAREL.Samples - 1
                    NewO2 = zData(Pars(5))(i)
                    Nup = zData(Pars(4))(i)
                    ' Example: flow 1000, O2 diff 0.01 gives 0.3 * 10 = 3.0 with kcal_hr.
                    zData(Pars(2))(i) = CSng(0.3 * Nup * NewO2) * ConvKcalHr
                Next
                Return True
            Case "multiply"
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - target channel not specified!")
                    Return False
                End If
                If Pars(9) < 0 Then
                    MsgBox("DO command - " & T(1) & " X channel not specified!")
                    Return False
                End If
                ' The Y channel is needed only when no constant was given.
                If XF = Missing And Pars(10) < 0 Then
                    MsgBox("DO command " & T(1) & " - Y channel not specified!")
                    Return False
                End If
                ' The constant, when given, takes precedence even if a Y channel was also named.
                If XF = Missing Then
                    For i = 0 To ALVAREL.Samples - 1
                        zData(Pars(2))(i) = zData(Pars(9))(i) * zData(Pars(10))(i)
                    Next
                Else
                    For i = 0 To ALVAREL.Samples - 1
                        zData(Pars(2))(i) = zData(Pars(9))(i) * XF
                    Next
                End If
                Return True

            Case "multiply_inverse"
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - target channel not specified!")
                    Return False
                End If
                If Pars(9) < 0 Then
                    MsgBox("DO command - " & T(1) & " X channel not specified!")
                    Return False
                End If
                If Pars(10) < 0 Then
                    MsgBox("DO command " & T(1) & " - Y channel not specified!")
                    Return False
                End If
                For i = 0 To ALVAREL.Samples - 1
                    ' Computes X * (1 - Y). Example: X 10, Y 0.2 gives 8; Y of exactly 1 writes 0.
                    If zData(Pars(10))(i) <> 1 Then
                        zData(Pars(2))(i) = CSng(zData(Pars(9))(i) * (1 - zData(Pars(10))(i)))
                    Else
                        zData(Pars(2))(i) = 0
                    End If
                Next
                Return True

            Case "divide"
                If Pars(2) > 10000 Then
                    MsgBox("DO command " & T(1) & " - target channel not specified!")
                    Return False
                End If
                If Pars(9) < 0 Then
                    MsgBox("DO command - " & T(1) & " X channel not specified!")
                    Return False
                End If
                If XF = Missing And Pars(10) < 0 Then
                    MsgBox("DO command " & T(1) & " - Y channel not specified!")
                    Return False
                End If
                ' Rejects a zero constant before the loop; a Missing constant passes this check.
                If XF = 0.0 Then
                    MsgBox("DO command " & T(1) & " - constant cannot equal zero!")
                    Return False
                End If
                ' Per-sample zero in Y writes 0 instead of dividing.
                If XF = Missing Then
                    For i = 0 To ALVAREL.Samples - 1
                        If zData(Pars(10))(i) <> 0 Then 'Do not allow divide by zero
                            zData(Pars(2))(i) = CSng(zData(Pars(9))(i) / zData(Pars(10))(i))
                        Else
                            zData(Pars(2))(i) = 0
                        End If
                    Next
                Else
                    For i = 0 To ALVAREL.Samples - 1
                        zData(Pars(2))(i) = CSng(zData(Pars(9))(i) / XF)
                    Next
                End If
                Return True

            ' Writes into the X channel itself, not the target; the target and its undo handling
            ' play no part here.
            Case "equate"
                If Pars(9) < 0 Then
                    MsgBox("DO command - " & T(1) & " X channel not specified!")
                    Return False
                End If
                If Pars(10) < 0 And XF = Missing Then
                    MsgBox("DO command " & T(1) & " - Y channel not specified!")
                    Return False
                End If
                If XF = Missing Then
                    For i = 0 To ALVAREL.Samples - 1
                        zData(Pars(9))(i) = zData(Pars(10))(i)
                    Next
                Else
                    For i = 0 To ALVAREL.Samples - 1
                        zData(Pars(9))(i) = XF
                    Next
                End If
                Return True
            Case Else
                ' Any operation word not matched above ends here without changing data.
                MsgBox("The DO command (" & T(1) & " is not yet implemented in this version of the program.")
                Return False
        End Select

        Return False
    End Function

End Module
