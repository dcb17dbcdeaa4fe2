' Interprets text commands that rewrite or summarise one channel of zData in the ALVAREL
' recording. Each parser turns tabs into spaces, lowercases and splits the command, then pads the
' token array to twice its upper bound so a keyword near the end can read a following slot without
' an index error. Interpret_Intermittent_Mass builds a sliding-SD trace with MakeSlidingSD, uses
' its quiet stretches to find step changes inside a mass window, and writes the result back after
' StitchChannel. Interpret_Interpolate overwrites a range with a constant or a straight line.
' Interpret_Mean fills StatsStuff with summary statistics, optionally only for samples that pass a
' criterion on another channel.
Option Strict Off
Option Explicit On

Imports ExpeDataUI
Imports VB = Microsoft.VisualBasic
Imports ExpeData
Imports DataAnalysis

Partial Public Module Module1

    ''' <summary>
    ''' Reads options from the tokens, then replaces channel Ch with masses found as steps between
    ''' quiet stretches of its sliding SD. Returns False only when the channel is not found; every
    ''' later outcome returns True, with ErrorString carrying any warning.
    ''' </summary>
    Public Function Interpret_Intermittent_Mass(ByVal a As String) As Boolean
        Dim SlideSamples As Int32
        Dim SDThreshold, Mass As Single
        Dim FirstAt As Int32
        Dim ChannelName As String = ""
        Dim MassName As String = ""
        Dim MinMass As Single = 5
        Dim MaxMass As Single = 1000
        Dim NoExtrapolation As Boolean = False
        Dim MinValue, MaxValue, Value As Single
        Dim i As Int32
        Dim StartValue, EndValue As Single
        Dim StartAt, EndAt, Ch As Int32
        Dim Animal As Int32 = 0
        ' Both arrays hold one value per sample; MassData stays zero except where a step was
        ' accepted or a known mass was seeded.
        Dim SDData(ALVAREL.Samples - 1) As Single
        Dim MassData(ALVAREL.Samples - 1) As Single
        Dim ls() As String
        Dim ua As Int32
        Dim FirstMass, SecondMass, Found As Single

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        ls = Split(LCase(a), " ")

        ua = UBound(ls)
        ' With the padding, a keyword given as the last token reads an empty slot for its argument
        ' rather than raising an index error.
        ReDim Preserve ls(ua * 2)

        ' Tokens 0 and 1 are not examined; an option taking an argument advances i so the argument
        ' is not read as a keyword.
        For i = 2 To ua
            Select Case ls(i)
                Case "no_extrapolation"
                    NoExtrapolation = True
                Case "channel"
                    i += 1
                    ChannelName = ls(i)
                    Animal = GetSuffix(ls(i))
                Case "slide_samples", "sd_slide"
                    i += 1
                    Value = Val(ls(i))
                    ' The given value is divided by ALVAREL.SInt, e.g. 2 with SInt 0.5 gives 4
                    ' samples.
                    SlideSamples = CInt(Value / ALVAREL.SInt)
                Case "trigger_sd", "sd_threshold"
                    i += 1
                    SDThreshold = Val(ls(i))
                Case "max_mass", "maximum_mass"
                    i += 1
                    MaxMass = Val(ls(i))
                Case "min_mass", "minimum_mass"
                    i += 1
                    MinMass = Val(ls(i))
                Case "mass_string", "mass_name"
                    i += 1
                    ' The animal number from the channel token is appended, so "channel" must come
                    ' earlier for it to count; e.g. mass_name bw with animal 3 looks up "bw_3".
                    MassName = ls(i) & "_" & Format(Animal, "")
                    Mass = GetStringParameterFloat(ALVAREL.Remarks, MassName)
                    If Mass < 0 Then Mass = 0
                    If Math.Abs(Mass) > 1000000.0 Then Mass = 0
                    ' A positive stored mass sets the accepted step size to 60% to 160% of it,
                    ' e.g. 25 gives 15 to 40.
                    If Mass > 0 Then
                        MinMass = Mass * 0.6
                        MaxMass = Mass * 1.6
                    End If
                ' An optional positive number after "verify" is taken as the mass; otherwise the
                ' remarks are searched for mass_g_N, then mass_N, then bodymass_N, where N is the
                ' animal number.
                Case "verify"
                    If i < ua Then
                        If Val(ls(i + 1)) > 0 Then
                            i += 1
                            Mass = Val(ls(i))
                        End If
                    End If
                    If Mass = 0 Then
                        If ChannelName <> "" Then
                            Mass = GetStringParameterFloat(ALVAREL.Remarks, "mass_g_" & Format(Animal, ""))
                            If Mass <= 0 Then Mass = GetStringParameterFloat(ALVAREL.Remarks, "mass_" & Format(Animal, ""))
                            If Mass <= 0 Then Mass = GetStringParameterFloat(ALVAREL.Remarks, "bodymass_" & Format(Animal, ""))
                            If Math.Abs(Mass) > 1000000.0 Then Mass = 0
                        Else
                            Mass = GetStringParameterFloat(ALVAREL.Remarks, ChannelName)
                        End If
                    End If
                    If Mass > 0 Then
                        MinMass = Mass * 0.6
                        MaxMass = Mass * 1.6
                    End If
            End Select
        Next

        Ch = GetChannelNumber(ChannelName)
        If Ch < 0 Then
            ALVAREL.ErrorString = "Channel " & ChannelName & " not found"
            Return False
        End If

        ' Fewer than 3 samples falls back to 5 / ALVAREL.SInt.
        If SlideSamples < 3 Then SlideSamples = CInt(5 / ALVAREL.SInt)
        ' A mass given directly after "verify" has not yet been range checked, so values beyond a
        ' million are dropped here.
        If Math.Abs(Mass) > 1000000.0 Then Mass = 0
        If Mass > 0 Then
            MinMass = Mass * 0.6
            MaxMass = Mass * 1.6
        End If
        ' An unset or zero threshold becomes 5.
        If SDThreshold = 0 Then SDThreshold = 5
        ' Undo is saved only when the channel being rewritten is the active one.
        If Ch = ALVAREL.Active Then MakeUndo()

        MaxValue = -1.0E+32
        MinValue = 1.0E+32
        For i = 0 To ALVAREL.Samples - 1
            Value = zData(Ch)(i)
            If Value > MaxValue Then MaxValue = Value
            If Value < MinValue Then MinValue = Value
        Next

        ' When the whole channel spans less than half the smallest accepted step, no step can be
        ' found, so it is filled with the known mass or zeros; e.g. MinMass 15 gives a cut-off
        ' span of 7.5.
        If MaxValue - MinValue < MinMass / 2 Then
            If Mass > 0 Then
                For i = 0 To ALVAREL.Samples - 1
                    zData(Ch)(i) = Mass
                Next
            Else
                For i = 0 To ALVAREL.Samples - 1
                    zData(Ch)(i) = 0
                Next
            End If
            Return True
        End If

        MakeSlidingSD(SlideSamples, Ch, SDData)
        If Mass > 0 Then MassData(0) = Mass

        ' Each pass takes a quiet sample (SD at or below threshold) as the step start, moves on to
        ' the next noisy sample, then to a quiet sample whose value differs from the start by at
        ' least MinMass. Scanning resumes after that end sample.
        i = 1
        Do
            i += 1
            If i >= ALVAREL.Samples - 1 Then Exit Do
            If SDData(i) <= SDThreshold Then
                StartValue = zData(Ch)(i)
                StartAt = i
                Do While i < ALVAREL.Samples - 1
                    i += 1
                    If SDData(i) > SDThreshold Then Exit Do
                Loop
                Do While i < ALVAREL.Samples - 1
                    i += 1
                    If SDData(i) <= SDThreshold And Math.Abs(StartValue - zData(Ch)(i)) >= MinMass Then Exit Do
                Loop
                ' A step whose end search reaches the last sample is discarded.
                If i < ALVAREL.Samples - 1 Then
                    EndValue = zData(Ch)(i)
                    EndAt = i
                    Value = Math.Abs(EndValue - StartValue)
                    ' The step size is stored at the midpoint, e.g. StartAt 10 and EndAt 30 store
                    ' it at sample 20; CInt rounds halves to even, so 10 and 31 also give 20.
                    If Value >= MinMass And Value <= MaxMass Then MassData(CInt((StartAt + EndAt) / 2)) = Value
                End If
            End If
        Loop While i < ALVAREL.Samples - 1

        FirstMass = 0
        SecondMass = 0
        For i = 0 To ALVAREL.Samples - 1
            If FirstMass = 0 Then
                If MassData(i) > 0 Then
                    FirstMass = MassData(i)
                    FirstAt = i
                    Exit For
                End If
            End If
        Next
        ' A second reading is searched for only when the first lies more than 10 samples before
        ' the end; if no reading was found, FirstAt stays 0.
        If FirstAt < ALVAREL.Samples - 10 Then
            For i = FirstAt + 1 To ALVAREL.Samples - 1
                If SecondMass = 0 Then
                    If MassData(i) > 0 Then
                        SecondMass = MassData(i)
                        Exit For
                    End If
                End If
            Next
        End If
        If FirstMass > 0 And SecondMass > 0 Then
            ' If the first two readings differ by more than 10, the first takes the second's
            ' value, e.g. 25 then 40 leaves 40 at both positions.
            If Math.Abs(FirstMass - SecondMass) > 10 Then MassData(FirstAt) = SecondMass
        End If

        StitchChannel(MassData, NoExtrapolation, 0.0!)

        Found = 0
        For i = 0 To ALVAREL.Samples - 1
            If MassData(i) <> 0 Then
                Found = 1
                Exit For
            End If
        Next

        MinValue = 100000
        MaxValue = 0
        If Found > 0 Then
            Value = 0
            For i = 0 To ALVAREL.Samples - 1
                zData(Ch)(i) = MassData(i)
                Value += zData(Ch)(i)
                If zData(Ch)(i) < MinValue Then MinValue = zData(Ch)(i)
                If zData(Ch)(i) > MaxValue Then MaxValue = zData(Ch)(i)
            Next
            Return True
        ElseIf Mass > 0 Then
            For i = 0 To ALVAREL.Samples - 1
                zData(Ch)(i) = Mass
            Next
            ALVAREL.ErrorString = "Sub-optimal body mass readings found for animal" & Str(Animal)
            Return True
        Else
            For i = 0 To ALVAREL.Samples - 1
                zData(Ch)(i) = 0
            Next
            ALVAREL.ErrorString = "Usable body mass readings not found for animal" & Str(Animal)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Overwrites a sample range of the active channel with a constant or a straight line; a cursor
    ''' selection is required even when from/to or all_samples are given.
    ''' </summary>
    Public Function Interpret_Interpolate(ByVal a As String) As Boolean
        Dim i, lCount, ua As Int32, UnknownKeyword As Boolean

        Dim FromAt, ToAt, FromSD, ToSD As Int32
        Dim BaseValue As Single
        Dim ls() As String
        Dim FromMean, ToMean, ChangePerSample As Single
        Dim c(,) As Single, m() As Single
        Dim Method As Int32

        If zCursor.Selected = False Then
            MsgBox("Cannot interpolate unless AddressOf data section is selected.", MsgBoxStyle.Exclamation)
            Interpret_Interpolate = False
            Exit Function
        End If

        FromAt = zCursor.FromSample
        ToAt = zCursor.ToSample
        UnknownKeyword = False
        FromSD = 0
        ToSD = 0
        ' BaseValue stays Missing unless a "value" token sets it, so constant mode without one
        ' writes Missing.
        BaseValue = Missing
        Method = 1

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        ls = Split(LCase(a), " ")

        ua = UBound(ls)
        ReDim Preserve ls(ua * 2)

        i = 1
        ' Tokens 1 to ua are examined.
        Do While i <= ua
            ' An unknown keyword stops parsing, and the function returns False before any data is
            ' changed.
            Select Case ls(i)
                Case "constant"
                    Method = 0
                Case "linear"
                    Method = 1
                Case "degree"
                    i += 1
                    ' Only Method 0 and 1 act below; any other degree writes nothing and still
                    ' returns True.
                    Method = GetValue(ls(i), 0)
                Case "value"
                    i += 1
                    Select Case ls(i)
                        Case "start_cursor"
                            BaseValue = zData(ALVAREL.Active)(FromAt)
                        Case "end_cursor"
                            BaseValue = zData(ALVAREL.Active)(ToAt)
                        Case "mean_cursor"
                            ' mean_cursor averages just the two end samples, not the whole range.
                            BaseValue = (zData(ALVAREL.Active)(FromAt) + zData(ALVAREL.Active)(ToAt)) / 2
                        Case Else
                            BaseValue = GetValue(ls(i), 0)
                    End Select
                Case "selected", "polynomial"
                Case "from"
                    ' "from" and "to" override the cursor positions read above.
                    FromAt = GetValue(ls(i + 1), 0)
                    i += 1
                Case "to"
                    ToAt = GetValue(ls(i + 1), 0)
                    i += 1
                Case "no_macro", ""
                Case "all_samples"
                    FromAt = 0
                    ToAt = ALVAREL.Samples - 1
                ' Section lengths set how many samples GetBaseMean receives at each end; the start
                ' length is passed negated.
                Case "start_section", "start_average"
                    i += 1
                    FromSD = GetValue(ls(i), 0)
                Case "end_section", "end_average"
                    i += 1
                    ToSD = GetValue(ls(i), 0)
                Case Else
                    UnknownKeyword = True
                    Exit Do
            End Select

            i += 1
        Loop

        If UnknownKeyword = True Then
            MsgBox("Error in Interpolate command")
            Return False
        End If

        Select Case Method
            Case 0 'Constant
                MakeUndo()
                For i = FromAt To ToAt
                    zData(ALVAREL.Active)(i) = BaseValue
                Next i
            Case 1 'Linear
                MakeUndo()
                FromMean = GetBaseMean(ALVAREL.Active, FromAt, -FromSD)
                ToMean = GetBaseMean(ALVAREL.Active, ToAt, ToSD)
                ' The range is widened by half of each section, rounded to even on assignment and
                ' then clamped to the channel; e.g. FromAt 100 with FromSD 3 gives 98.5, which
                ' becomes 98.
                FromAt = FromAt - FromSD / 2
                If FromAt < 0 Then FromAt = 0
                ToAt = ToAt + ToSD / 2
                If ToAt > ALVAREL.Samples - 1 Then ToAt = ALVAREL.Samples - 1
                ' The difference is spread over ToAt - FromAt steps, so over 98..202 the last
                ' sample gets ToMean.
                ChangePerSample = (ToMean - FromMean) / (ToAt - FromAt)
                For i = FromAt To ToAt
                    zData(ALVAREL.Active)(i) = FromMean + ChangePerSample * (i - FromAt)
                Next i
        End Select

        Return True

    End Function

    ''' <summary>
    ''' For each sample i, writes the sample SD of samples i - Slide\2 to i + Slide\2, a window of
    ''' 2*(Slide\2)+1, so Slide 4 and 5 both use 5 samples. zResults is reallocated to Samples
    ''' entries before the checks, so a False return leaves it all zero.
    ''' </summary>
    Public Function MakeSlidingSD(ByVal Slide As Int32, ByVal ChanNum As Int32, ByRef zResults() As Single) As Boolean

        Dim i, C, lCount As Int32
        Dim Total, Sum2, Variance As Double 'Stop precision rounding errors
        Dim iA() As Single
        Dim DataValue As Double

        ReDim zResults(ALVAREL.Samples - 1)
        If Slide < 2 Or ChanNum < 0 Or ChanNum > ALVAREL.Channels - 1 Then Return False

        ReDim iA(ALVAREL.Samples - 1)

        If ChanNum = ALVAREL.Active Then MakeUndo()
        For i = Slide \ 2 To ALVAREL.Samples - 1 - Slide \ 2
            Total = 0
            Sum2 = 0
            lCount = 0
            For C = i - Slide \ 2 To i + Slide \ 2
                lCount += 1
                DataValue = zData(ChanNum)(C)
                Total += DataValue
                Sum2 += DataValue ^ 2
            Next
            ' Sum of squares less Total^2/n is the total squared deviation; rounding can push it
            ' slightly below zero, hence the clamp.
            Variance = Sum2 - ((Total ^ 2) / (lCount))
            If Variance < 0 Then Variance = 0
            iA(i) = System.Math.Sqrt(Variance / (lCount - 1))
        Next

        'Fill in the ends
        For i = 0 To Slide \ 2 - 1
            ' Samples nearer an end than half a window copy the nearest full-window SD; with Slide
            ' 4, samples 0 and 1 take the value at sample 2.
            iA(i) = iA(Slide \ 2)
            iA(ALVAREL.Samples - 1 - i) = iA(ALVAREL.Samples - 1 - Slide \ 2)
        Next
        For i = 0 To ALVAREL.Samples - 1
            zResults(i) = iA(i)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Fills StatsStuff with statistics of the active channel over a sample range, optionally
    ''' counting only samples where MeetsCriterion passes for another channel. Returns False only
    ''' when that criterion channel is not found.
    ''' </summary>
    Public Function Interpret_Mean(ByVal a As String) As Boolean

        Dim i, CriterionChanNum As Int32
        Dim Total, Sum2, Sum3, Sum4, Variance, SD, Value As Double 'Stop precision rounding errors
        Dim N As Double
        Dim ChannelNumber As Int32
        Dim Min As Single = 1.0E+38
        Dim Max As Single = -1.0E+38

        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")

        Dim ls() As String = Split(LCase(a), " ")
        Dim ua As Int32 = UBound(ls)
        ReDim Preserve ls(ua * 2)

        Dim FromSample As Int32 = 0
        Dim ToSample As Int32 = 0
        Dim CriterionChan As String = ""
        Dim Criterion As String = ""
        Dim LimitValue As Single = 0.0!
        Dim TotalSamples As Int32
        ChannelNumber = ALVAREL.Active
        FromSample = -1
        ToSample = -1
        ' A selection takes precedence over from/to parameters; bounds out of range fall back to
        ' the first and last samples.
        If zCursor.Selected = True Then
            FromSample = zCursor.FromSample
            ToSample = zCursor.ToSample
        Else
            FromSample = GetStringParameterInteger(a, "from")
            ToSample = GetStringParameterInteger(a, "to")
        End If
        If FromSample < 0 Then FromSample = 0
        If ToSample < 0 Or ToSample >= ALVAREL.Samples Then ToSample = ALVAREL.Samples - 1
        i = 2
        Do While i <= ua
            Select Case ls(i)
                Case "selected"
                ' The numbers after "from" and "to" are skipped because they were read above.
                Case "from"
                    i += 1
                Case "to"
                    i += 1
                Case "all_samples"
                ' The criterion takes three tokens: channel name, operator and limit value.
                Case "criterion_channel", "criterion"
                    i += 1
                    CriterionChan = ls(i)
                    i += 1
                    Criterion = ls(i)
                    i += 1
                    LimitValue = GetValue(ls(i), 0)
            End Select
            i += 1
        Loop
        CriterionChanNum = -1
        If Criterion = "" Then
        Else
            CriterionChanNum = GetChannelNumber(CriterionChan)
            If CriterionChanNum < 0 Then Return False
        End If

        ' An empty or reversed range, e.g. from 50 to 50, runs from FromSample to the last sample.
        If ToSample <= FromSample Then ToSample = ALVAREL.Samples - 1
        ReDim StatsStuff(42)
        StatsStuff(0).Description = "Mean"
        StatsStuff(1).Description = "StdDev"
        StatsStuff(2).Description = "N"
        StatsStuff(3).Description = "SEMean"
        StatsStuff(4).Description = "CI95"
        StatsStuff(5).Description = "NewLine"
        StatsStuff(6).Description = "Channel"
        StatsStuff(7).Description = "Mode"
        StatsStuff(8).Description = "Min"
        StatsStuff(9).Description = "Max"
        StatsStuff(10).Description = "Range"
        StatsStuff(11).Description = "Skewness"
        StatsStuff(12).Description = "Kurtosis"
        ' Entries 0 to 12 are described here; StuffStatsGeneric is passed 13 with the range.
        StuffStatsGeneric(13, FromSample, ToSample)
        N = 0
        If CriterionChanNum < 0 Then
            For i = FromSample To ToSample
                Value = zData(ChannelNumber)(i)
                If Value > Max Then Max = Value
                If Value < Min Then Min = Value
                Total += Value
                Sum2 += Value ^ 2
                Sum3 += Value ^ 3
                Sum4 += Value ^ 4
            Next
            N = ToSample + 1 - FromSample
        Else
            For i = FromSample To ToSample
                Value = zData(CriterionChanNum)(i)
                ' An unrecognised operator selects no samples, so the output becomes "."
                ' placeholders.
                If MeetsCriterion(Value, Criterion, LimitValue) Then
                    Value = zData(ChannelNumber)(i)
                    If Value > Max Then Max = Value
                    If Value < Min Then Min = Value
                    Total += Value
                    Sum2 += Value ^ 2
                    Sum3 += Value ^ 3
                    Sum4 += Value ^ 4
                    TotalSamples += 1
                End If
            Next
            N = TotalSamples
        End If
        TotalSamples = N


        If TotalSamples > 0 Then
            If TotalSamples > 1 Then
                ' Sample variance uses N - 1; e.g. 2, 4, 6 give Total 12, Sum2 56, variance (56 -
                ' 48) / 2 = 4 and SD 2.
                Variance = (Sum2 - ((Total ^ 2) / (N))) / (N - 1)
                If Variance > 0 Then
                    SD = System.Math.Sqrt(Variance)
                Else
                    SD = 0
                End If
            Else
                SD = 0
            End If
            StatsStuff(0).NumValue = Total / TotalSamples
            StatsStuff(1).NumValue = SD
            StatsStuff(2).NumValue = TotalSamples
            ' SEMean is SD / sqrt(N), about 1.155 in the example above; CI95 is stored as twice
            ' the SD and Mode as 0.
            StatsStuff(3).NumValue = SD / System.Math.Sqrt(TotalSamples)
            StatsStuff(4).NumValue = SD * 2
            StatsStuff(5).StringValue = vbCrLf
            StatsStuff(6).NumValue = ChannelNumber
            StatsStuff(7).NumValue = 0.0!
            StatsStuff(8).NumValue = Min
            StatsStuff(9).NumValue = Max
            Value = Max - Min
            If Value < 0 Then Value = 0
            StatsStuff(10).NumValue = Value
            If SD > 0 And TotalSamples > 2 And TotalSamples < 100000 Then
                ' The numerator is N times the sum of cubed deviations written in power sums,
                ' giving the adjusted sample skewness; 2, 4, 6 give 864 - 2016 + 1152 = 0.
                Value = (N * Sum3 - 3 * (Total * Sum2) + 2 * (Total ^ 3) / N) / ((N - 1) * (N - 2) * (SD ^ 3))
            Else
                Value = 0
            End If
            StatsStuff(11).NumValue = Value
            If TotalSamples > 3 And TotalSamples < 100000 And SD > 0.000001 Then
                ' The bracket is N times the sum of fourth-power deviations; after the division
                ' and subtracting 3(N-1)^2/((N-2)(N-3)) this is the sample excess kurtosis, which
                ' needs at least 4 samples.
                Value = (N + 1) * (N * Sum4 - 4 * Total * Sum3 + 6 * (Total ^ 2 * Sum2 / N) - 3 * (Total ^ 4 / N ^ 2))
                Value /= (N - 1) * (N - 2) * (N - 3) * (SD ^ 4)
                Value -= (3 * (N - 1) ^ 2) / ((N - 2) * (N - 3))
            Else
                Value = 0
            End If
            StatsStuff(12).NumValue = Value
        Else
            ' With no samples, every statistic but N becomes "." and N is 0.
            StatsStuff(0).StringValue = "."
            StatsStuff(1).StringValue = "."
            StatsStuff(2).NumValue = TotalSamples
            StatsStuff(3).StringValue = "."
            StatsStuff(4).StringValue = "."
            StatsStuff(5).StringValue = vbCrLf
            StatsStuff(6).StringValue = "."
            StatsStuff(7).StringValue = "."
            StatsStuff(8).StringValue = "."
            StatsStuff(9).StringValue = "."
            StatsStuff(10).StringValue = "."
            StatsStuff(11).StringValue = "."
            StatsStuff(12).StringValue = "."
        End If
        Return True 'All seems to have worked OK.

    End Function

End Module
