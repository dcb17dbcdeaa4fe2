' Builds a tab-separated table of labelled time segments for one animal from its recorded
' channels, returned as a single string. MakeEthoscanList first parses a space-separated option
' string into thresholds, a sample range and an optional list of extra channels to summarise. It
' then makes separate passes over the wheel, food A, food B, body mass, water A and water B
' channels. Each pass writes an activity code and an amount into per-sample arrays, so a later
' pass overwrites an earlier one wherever their bouts overlap. A final pass cuts the samples into
' runs of equal code and writes one row per run, with position, distance, rearing and any
' requested channel statistics.
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports LibDataAnalysis
Imports LibExpeData
Imports LibExpeDataUI


Partial Public Module Module1


    ''' <summary>
    ''' Returns "" when the animal has no suffix or fewer than two of its seven core channels exist.
    ''' Otherwise it returns the optional header plus one row per reported segment. Row order
    ''' follows sample order. The text is accumulated in the function-name variable and returned at
    ''' the end.
    ''' </summary>
    Public Function MakeEthoscanList(ByVal Animal As Integer, ByVal Argz As String, Optional ByVal IncludeHeader As Boolean = True) As String

        Dim ChN As Integer
        Dim Smp As Integer
        Dim Cnt As Integer
        Dim rtn As String = ""
        Dim tmpStr As String
        Dim tmpStr2 As String
        Dim Col As Integer
        Dim tmpVal As Single
        Dim tmpMin As Single
        Dim tmpMax As Single
        Dim FromSmp As Integer
        Dim ToSmp As Integer
        Dim CurCol As Integer
        Dim CurEvent As Integer
        Dim MovDirN As Integer
        Dim PosDivisor As Integer
        Dim ColSep As String
        Dim tmpDub As Double
        Dim Variance As Single
        Dim tmpSng As Single
        Dim varXPos As Integer
        Dim varYPos As Integer
        Dim varZPos As Integer
        Dim varSwtch As Boolean
        Dim varWheel As Integer
        Dim varFoodA As Integer
        Dim varFoodB As Integer
        Dim varWaterA As Integer
        Dim varWaterB As Integer
        Dim varMass As Integer
        Dim SlngeB As Boolean
        Dim SlngeN As Boolean
        Dim SlngeX As Boolean
        Dim FoodN As Boolean
        Dim FoodY As Boolean
        Dim WaterN As Boolean
        Dim WaterY As Boolean
        Dim WheelN As Boolean
        Dim WheelY As Boolean
        Dim MassN As Boolean
        Dim MassY As Boolean
        Dim XB As Single
        Dim XC As Single
        Dim XV As Single
        Dim XM As Single
        Dim tP As Integer
        Dim tDF As Integer
        Dim tTmp() As Single
        Dim SldngAskB As Single
        Dim SldngBskB As Single
        Dim MicksPerCage As Single
        Dim DarknessCalibr As Single
        Dim MassNadir As Single
        Dim DontMerge As Boolean
        Dim vtA As Single
        Dim vtB As Single
        Dim vnA As Integer
        Dim vnB As Integer
        Dim vdA As Double
        Dim vdB As Double
        Dim vdX As Double
        Dim vsX As Single
        Dim vDF As Integer
        Dim MinSlongeSec As Single
        Dim MaxSlongeSec As Single
        Dim MinFood As Single
        Dim MinWater As Single
        Dim MinMass As Single
        Dim MinMassSec As Single
        Dim VarianceRatio As Single
        Dim XMats As Single
        Dim XMate As Single
        Dim WheelSwtch As Boolean
        Dim RQ As Boolean
        Dim SlngeA As Single
        Dim XY As Single
        Dim MinVal As Single
        Dim HiY As Single
        Dim SampleVal As Single
        Dim SD_A As Double
        Dim N_A As Integer
        Dim MeanB As Single
        Dim SumSq As Double
        Dim N_B As Integer
        Dim MaxVal As Single
        Dim tCrit As Single
        Dim DF_A As Integer
        Dim tProb_A As Single
        Dim StatValue As Single
        Dim SldA As Single
        Dim SldB As Single
        Dim VarAvA As Double
        Dim VarAvB As Double
        Dim Ctr As Integer
        Dim T As Integer
        Dim TA As Integer
        Dim TB As Integer
        Dim TC As Integer
        Dim TD As Integer
        Dim T2 As Integer
        Dim I4 As Integer


        ' ExistsSuffix gates everything, so an unknown animal number yields an empty string rather
        ' than an exception.
        If ExistsSuffix(Animal) = False Then Return ""

        ' CurCol is used here only as a counter of which core channels exist for this animal;
        ' GetChannelNumber returns a negative value for a missing channel.
        CurCol = 0

        ChN = GetChannelNumber("xpos_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ChN = GetChannelNumber("fooda_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ChN = GetChannelNumber("foodb_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ChN = GetChannelNumber("bodymass_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ChN = GetChannelNumber("wheelcount_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ChN = GetChannelNumber("watera_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ChN = GetChannelNumber("waterb_" + Format(Animal, ""))
        If ChN >= 0 Then CurCol = CurCol + 1

        ' With only one core channel there is nothing to combine, so the animal is skipped with an
        ' empty result.
        If CurCol < 2 Then Return ""


        ' These codes are stored per sample in FoodDir, where 0 means no bout was found. They are
        ' printed either as names or, with numeric_codes, as these numbers. They also index
        ' SumOfMovements and VarSumOfMovmnts, which is why those arrays reach index 14.
        Dim CODE_EFODA As Integer = 1
        Dim CODE_TFODA As Integer = 2
        Dim CODE_DWATRA As Integer = 3
        Dim CODE_TWATRA As Integer = 4
        Dim CODE_WHEEL As Integer = 5
        Dim CODE_IHOME As Integer = 6
        Dim CODE_THOME As Integer = 7
        Dim CODE_LLNGE As Integer = 8
        Dim CODE_SLNGE As Integer = 9
        Dim CODE_EFODB As Integer = 10
        Dim CODE_TFODB As Integer = 11
        Dim CODE_DWATRB As Integer = 12
        Dim CODE_TWATRB As Integer = 13

        ColSep = vbTab

        ' Normalises the option text so "key = value" becomes "key value" and tabs become spaces.
        ' The two passes of double-space replacement collapse runs of up to four spaces into one
        ' before splitting.
        Argz = Replace(Argz, " = ", " ")
        Argz = Replace(Argz, "  ", " ")
        Argz = Replace(Argz, vbTab, " ")
        Argz = Replace(Argz, "  ", " ")

        ' Lower-casing here makes every option and read_channel token case-insensitive. The
        ' parsing loop starts at index 1, so Argv(0) is never examined as an option.
        Dim Argv() As String = Split(LCase(Argz), " ")
        Dim Argc As Integer = UBound(Argv)

        Dim FromSample As Integer = 0
        ' The default range covers every sample; "selected" may narrow it, subject to the
        ' 100-sample minimum applied after parsing.
        Dim ToSample As Integer = ALVAREL.Samples - 1
        Dim ColNum As Integer = 0
        Dim tmpLng As Integer
        Dim tmpSng2 As Single

        Dim NumCodes As Boolean = False

        ' Defaults for the tunable thresholds, each replaceable by the matching option below.
        MinSlongeSec = 1.0
        MaxSlongeSec = 60.0
        MicksPerCage = 11.43
        MinWater = 0.02
        MinFood = 0.05
        MinMass = 5.0
        MinMassSec = 10.0

        ColNum = 0
        ' Chans, ChanVars and Codes are parallel arrays indexed from 1 to ColNum, with index 0
        ' unused. Codes defaults to "mean", and all three grow together if more than 20 channels
        ' are requested.
        Dim Chans(20) As Integer
        Dim ChanVars(20) As String
        Dim Codes(20) As String
        For Ctr = 1 To 20
            Codes(Ctr) = "mean"
        Next
        Dim Dendro As Boolean = False
        Dim ShowLights As Boolean = True


        For Ctr = 1 To Argc
            Select Case Argv(Ctr)

                ' These options take a value that is consumed here without use, so the value token
                ' is not mistaken for another option.
                Case "start_animal", "start_cage", "from_animal", "from_cage"
                    Ctr = Ctr + 1

                Case "end_animal", "end_cage", "to_animal", "to_cage"
                    Ctr = Ctr + 1

                ' Parsing stops at "animals", so no token after it is read by this function.
                Case "animals"
                    Exit For

                Case "destination", "to"
                    Ctr = Ctr + 1

                Case "all_samples"

                Case "dendro", "dendrogram"
                    Dendro = True

                ' Takes the range from the cursor selection; it is replaced by the full recording
                ' if it spans fewer than 100 samples.
                Case "selected"
                    FromSample = zCursor.FromSample
                    ToSample = zCursor.ToSample


                Case "no_wheel", "nowheel"
                    ShowLights = False

                Case "wheel", "with_wheel"
                    ShowLights = True

                ' MinSlongeSec and MaxSlongeSec bound resting length in samples.
                Case "min_slnge_sec"
                    Ctr = Ctr + 1
                    MinSlongeSec = GetValue(Argv(Ctr), 0)

                Case "max_slnge_sec"
                    Ctr = Ctr + 1
                    MaxSlongeSec = GetValue(Argv(Ctr), 0)

                Case "wheel_cm"
                    Ctr = Ctr + 1
                    ' wheel_cm scales wheel counts into the distance accumulated for WHEEL
                    ' segments.
                    MicksPerCage = GetValue(Argv(Ctr), 0)

                Case "food_sd"
                    Ctr = Ctr + 1
                    ' food_sd is compared with the sliding series built from each food channel,
                    ' both to start and to end a feeding bout.
                    MinFood = GetValue(Argv(Ctr), 0)

                Case "water_sd"
                    Ctr = Ctr + 1
                    MinWater = GetValue(Argv(Ctr), 0)

                Case "mass_cv"
                    Ctr = Ctr + 1
                    ' mass_cv is a percentage; it is divided by 100 before being compared with the
                    ' SD/rise ratio of a mass bout.
                    MinMass = GetValue(Argv(Ctr), 0)

                Case "min_mass_sec"
                    Ctr = Ctr + 1
                    ' min_mass_sec sets how many samples the mass must stay near its nadir before
                    ' a mass bout counts as ended.
                    MinMassSec = GetValue(Argv(Ctr), 0)

                Case "numeric_codes"
                    NumCodes = True


                Case "read_channel", "read_channels"


                    ' Consumes following tokens of the form name:stat. Cnt restarts at 0, so a
                    ' second read_channel option replaces the first list instead of extending it.
                    Cnt = 0
                    For tmpLng = Ctr + 1 To UBound(Argv)
                        tmpStr = Trim(Argv(tmpLng))

                        ' The first token without a colon ends the list. Setting Ctr to one before
                        ' it lets the outer loop's Next land on that token, so it is still parsed
                        ' as an option.
                        Col = InStr(tmpStr, ":")
                        If Col < 1 Then
                            Ctr = tmpLng - 1
                            Exit For
                        End If

                        ' "name:" with nothing after the colon falls back to the mean; otherwise
                        ' the text after the colon is the statistic.
                        If Col < Len(tmpStr) Then
                            tmpStr2 = Mid(LCase(tmpStr), Col + 1, Len(tmpStr))
                            tmpStr = Mid(tmpStr, 1, Col - 1)
                        Else
                            tmpStr2 = "mean"
                            tmpStr = Mid(tmpStr, 1, Col - 1)
                        End If

                        Cnt = Cnt + 1
                        ' ReDim Preserve grows all three arrays in step, so an index valid in one
                        ' stays valid in the others.
                        If Cnt > UBound(Chans) Then
                            ReDim Preserve Chans(Cnt)
                            ReDim Preserve ChanVars(Cnt)
                            ReDim Preserve Codes(Cnt)
                        End If

                        ' A trailing "_" plus digits is cut back to the underscore so the current
                        ' animal's number can be appended later. For example, "temp_3:max" stores
                        ' ChanVars "temp_" and Codes "max", and for animal 5 the row reads channel
                        ' "temp_5".
                        Col = InStrRev(tmpStr, "_")
                        If Col > 0 And Col < Len(tmpStr) Then
                            If IsNumeric(Mid(tmpStr, Col + 1, 4)) Then
                                tmpStr = Mid(tmpStr, 1, Col)
                            End If
                        End If

                        Chans(Cnt) = 0
                        ChanVars(Cnt) = tmpStr
                        Codes(Cnt) = tmpStr2

                    Next
                    ' ColNum decides whether rows and header get extra columns; it stays 0 when
                    ' read_channel is absent.
                    ColNum = Cnt


            End Select
        Next

        ' Any range narrower than 100 samples, including an empty or inverted one, is replaced by
        ' the whole recording.
        If ToSample - FromSample < 100 Then
            FromSample = 0
            ToSample = ALVAREL.Samples - 1
        End If


        tmpStr = ""
        ' The header has twelve fixed columns and then one column per requested channel, named
        ' ChanVars + "_" + Codes. For "temp_3:max" that column is "temp__max".
        If IncludeHeader = True Then

            tmpStr = "Animal" + ColSep + "Sample" + ColSep + "Start_Date" + ColSep + "Start_Time" + ColSep + "End_Time" + ColSep
            tmpStr = tmpStr + "Durat_Sec" + ColSep + "Activity" + ColSep + "Amount" + ColSep + "Rear%" + ColSep + "X_cm" + ColSep + "Y_cm" + ColSep + "S_cm"

            If ColNum = 0 Then
                tmpStr = tmpStr + vbCrLf
            Else

                For I4 = 1 To ColNum
                    tmpStr = tmpStr + ColSep + ChanVars(I4)
                    tmpStr = tmpStr + "_" + Codes(I4)
                Next
                tmpStr = tmpStr + vbCrLf

            End If

        End If


        ' The function-name variable is the output accumulator from here on; each accepted row is
        ' appended to it.
        MakeEthoscanList = tmpStr
        ' Per-code totals indexed by the CODE_ values. SumOfMovements adds segment lengths in
        ' samples, and VarSumOfMovmnts adds distance, or wheel distance for WHEEL segments.
        Dim SumOfMovements(14) As Single
        Dim VarSumOfMovmnts(14) As Single
        ' FoodDir holds each sample's activity code and AmountOfFood the amount of the bout
        ' covering it. Every sample of a bout gets the same amount, so any sample of a segment can
        ' be read for its amount.
        Dim FoodDir(ALVAREL.Samples) As Integer
        Dim AmountOfFood(ALVAREL.Samples) As Single
        Dim AltAnimal(20000) As String


        Variance = 0

        varXPos = GetChannelNumber("xpos_" + Format(Animal, ""))
        varYPos = GetChannelNumber("ypos_" + Format(Animal, ""))
        varZPos = GetChannelNumber("zpos_" + Format(Animal, ""))
        PosDivisor = 1

        Dim XMax As Integer
        Dim YMax As Integer

        ' PosDivisor becomes 4 if any sample anywhere in the recording exceeds the channels'
        ' stated maxima, or 32 and 48 when no positive maxima are stored. Otherwise it stays 1.
        ' Mean positions and distances are divided by it.
        If varXPos >= 0 And varYPos >= 0 Then

            XMax = CInt(ALVAREL.ChannelVars(varXPos, 1))
            YMax = CInt(ALVAREL.ChannelVars(varYPos, 1))

            If XMax > 0 And YMax > 0 Then
                For Ctr = 0 To ALVAREL.Samples - 1
                    If zData(varXPos)(Ctr) > XMax Or zData(varYPos)(Ctr) > YMax Then
                        PosDivisor = 4
                        Exit For
                    End If
                Next
            Else
                For Ctr = 0 To ALVAREL.Samples - 1
                    If zData(varXPos)(Ctr) > 32.0 Or zData(varYPos)(Ctr) > 48.0 Then
                        PosDivisor = 4
                        Exit For
                    End If
                Next
            End If
        End If

        ' The channel named wheelcount_ is preferred, with wheel_ as the fallback name.
        varWheel = GetChannelNumber("wheelcount_" + Format(Animal, ""))

        If varWheel < 0 Then varWheel = GetChannelNumber("wheel_" + Format(Animal, ""))

        If varWheel >= 0 Then
            ' A bout starts at the first sample with a count. It ends at the first zero sample
            ' that begins a run of 11 samples with no count, so gaps of up to 10 quiet samples
            ' stay inside the bout. For example, counts at samples 100 to 130 followed by zeros
            ' give TC = 131.
            For T = FromSample To ToSample
                If zData(varWheel)(T) > 0 Then
                    TA = T
                    For TC = T To ToSample - 11
                        If zData(varWheel)(TC) < 1 Then
                            SlngeX = True
                            For TD = TC To TC + 10
                                If zData(varWheel)(TD) > 0 Then SlngeX = False
                            Next
                            If SlngeX = True Then Exit For
                        End If
                    Next

                    ' TB is set 10 samples before TC, so the example labels 100 to 121. Setting T
                    ' to TC makes the outer Next resume at TC + 1. If no quiet run is found, the
                    ' inner loop exits with TC = ToSample - 10.
                    TB = TC - 10
                    T = TB + 10

                    vdX = 0

                    For TC = TA To TB
                        vdX = vdX + zData(varWheel)(TC)
                    Next

                    ' When TB falls before TA, as in bouts of 10 samples or fewer, nothing is
                    ' labelled. vdX, the count summed over TA to TB, becomes the WHEEL amount.
                    If TA <= TB Then
                        For TC = TA To TB
                            FoodDir(TC) = CODE_WHEEL
                            AmountOfFood(TC) = vdX
                        Next
                    End If

                End If
            Next
        End If

        varFoodA = GetChannelNumber("fooda_" + Format(Animal, ""))
        If varFoodA >= 0 Then
            ' MakeSlidingSD fills tTmp, which is then read as one value per sample. Bouts are
            ' found on that series with the same start and end rules as the wheel pass, using
            ' MinFood as the threshold.
            MakeSlidingSD(4, varFoodA, tTmp)
            For T = FromSample To ToSample
                If tTmp(T) > MinFood Then
                    TA = T
                    For TC = T To ToSample - 11
                        If tTmp(TC) < MinFood Then
                            SlngeX = True
                            For TD = TC To TC + 10
                                If tTmp(TD) > MinFood Then SlngeX = False
                            Next
                            If SlngeX = True Then Exit For
                        End If
                    Next

                    TB = TC - 10
                    T = TB + 10

                    ' Bouts need 20 samples of room on each side, because the before and after
                    ' levels are measured over TA - 20 to TA and TB to TB + 20.
                    If TA > FromSample + 20 And TB < ToSample - 20 And TA <= TB Then
                        ' GetLevelMean leaves its mean, SD and count in the shared QuickStats.
                        ' Each result is copied out before the next call reuses QuickStats.
                        GetLevelMean(TA - 20, TA, 5, QuickStats, varFoodA)
                        vtA = QuickStats.Mean
                        vdA = QuickStats.SD ^ 2
                        vnA = QuickStats.n
                        GetLevelMean(TB, TB + 20, 5, QuickStats, varFoodA)
                        vtB = QuickStats.Mean
                        vdB = QuickStats.SD ^ 2
                        vnB = QuickStats.n
                        ' vdX is the level before minus the level after, so a drop in the channel
                        ' gives a positive amount. The divisor is the root of the averaged
                        ' variances.
                        vdX = vtA - vtB
                        vdB = (vdA + vdB) / 2
                        vdB = Math.Sqrt(vdB)
                        If Math.Abs(vdB) > 0.00000000000000000001 Then
                            ' Worked example: before 10.50 (SD 0.05, n 5) and after 10.20 (SD
                            ' 0.07, n 5). The pooled SD is sqrt(0.0037) = 0.0608, the divisor is
                            ' 0.0608 × sqrt(0.4) = 0.0385, and t = 0.30 / 0.0385 ≈ 7.8 with 8
                            ' degrees of freedom.
                            vsX = vdX / (vdB * Math.Sqrt(2 / vnA))
                        Else
                            ' A near-zero pooled SD gives t = 0 rather than a division by zero;
                            ' the bout is then judged by tProb(0).
                            vsX = 0
                        End If
                        vDF = vnA + vnB - 2
                        tProb_A = tProb(vsX, vDF)
                        ' Capping the probability at 0.6 cannot change the outcome, because only
                        ' values at or below 0.05 count as eating.
                        If tProb_A > 0.6 Then tProb_A = 0.6
                        ' An EFODA label needs both a probability at or below 0.05 and a level
                        ' that fell. Any other bout becomes TFODA, which writes no amount.
                        If tProb_A <= 0.05 And vtB < vtA Then
                            For TC = TA To TB
                                FoodDir(TC) = CODE_EFODA
                                AmountOfFood(TC) = vdX
                            Next
                        Else
                            For TC = TA To TB
                                FoodDir(TC) = CODE_TFODA
                            Next
                        End If

                    End If

                End If
            Next
        End If

        ' Food B follows the food A steps, with a first MakeSlidingSD argument of 5 and the
        ' EFODB/TFODB codes. It runs after food A, so it wins wherever their bouts overlap.
        varFoodB = GetChannelNumber("foodb_" + Format(Animal, ""))
        If varFoodB > -1 Then
            MakeSlidingSD(5, varFoodB, tTmp)
            For T = FromSample To ToSample
                If tTmp(T) > MinFood Then
                    TA = T
                    For TC = T To ToSample - 11
                        If tTmp(TC) < MinFood Then
                            SlngeX = True
                            For TD = TC To TC + 10
                                If tTmp(TD) > MinFood Then SlngeX = False
                            Next
                            If SlngeX = True Then Exit For
                        End If
                    Next

                    TB = TC - 10
                    T = TB + 10

                    If TA > FromSample + 20 And TB < ToSample - 20 And TA <= TB Then
                        GetLevelMean(TA - 20, TA, 5, QuickStats, varFoodB)
                        vtA = QuickStats.Mean
                        vdA = QuickStats.SD ^ 2
                        vnA = QuickStats.n
                        GetLevelMean(TB, TB + 20, 5, QuickStats, varFoodB)
                        vtB = QuickStats.Mean
                        vdB = QuickStats.SD ^ 2
                        vnB = QuickStats.n
                        vdX = vtA - vtB
                        vdB = (vdA + vdB) / 2
                        vdB = Math.Sqrt(vdB)
                        If Math.Abs(vdB) > 0.00000000000000000001 Then
                            vsX = vdX / (vdB * Math.Sqrt(2 / vnA))
                        Else
                            vsX = 0
                        End If
                        vDF = vnA + vnB - 2
                        tProb_A = tProb(vsX, vDF)
                        If tProb_A > 0.6 Then tProb_A = 0.6
                        If tProb_A <= 0.05 And vtB < vtA Then
                            For TC = TA To TB
                                FoodDir(TC) = CODE_EFODB
                                AmountOfFood(TC) = vdX
                            Next
                        Else
                            For TC = TA To TB
                                FoodDir(TC) = CODE_TFODB
                            Next
                        End If

                    End If

                End If
            Next
        End If

        varMass = GetChannelNumber("bodymass_" + Format(Animal, ""))
        If varMass >= 0 Then
            ' MassNadir is the baseline for the whole range. Samples more than 10 units above it
            ' are treated as the animal being on the mass sensor.
            GetNadirMean(FromSample, ToSample, 60, QuickStats, varMass)
            MassNadir = QuickStats.Mean

            For T = FromSample To ToSample
                If zData(varMass)(T) - MassNadir > 10 Then
                    TA = T
                    ' The search stops early enough that the TD check, which runs to TC +
                    ' MinMassSec, stays inside the range. With the default of 10, it checks 11
                    ' samples, the same as the other passes.
                    For TC = T To ToSample - Math.Max(11, CInt(Math.Ceiling(MinMassSec)) + 1)
                        If zData(varMass)(TC) - MassNadir < 10 Then
                            SlngeX = True
                            For TD = TC To CInt(TC + MinMassSec)
                                If zData(varMass)(TD) - MassNadir > 10 Then SlngeX = False
                            Next
                            If SlngeX = True Then Exit For
                        End If
                    Next

                    ' The bout end is still trimmed by a fixed 10 samples, whatever MinMassSec is.
                    TB = TC - 10
                    T = TB + 10

                    ' Mass bouts need 60 samples of margin on each side, unlike the 20 used for
                    ' food and water.
                    If TA > FromSample + 60 And TB < ToSample - 60 And TA <= TB Then
                        ' vsX is used here only as a flag: it stays 1, which means THOME, unless
                        ' the steadiness test below passes.
                        vsX = 1
                        ' Only bouts of more than 15 samples that start after sample 120 are
                        ' tested. The pre-bout baseline comes from GetNadirMean over the 120
                        ' samples before TA.
                        If TB - TA + 1 > 15 And TA > 120 Then
                            GetNadirMean(TA - 120, TA, 15, QuickStats, varMass)
                            vtA = QuickStats.Mean
                            ' TC is reused as the GetLevelMean parameter: a fifth of the bout
                            ' length, kept between 2 and 60. A bout with TB - TA = 40 uses 8.
                            TC = CInt((TB - TA) / 5)
                            If TC < 2 Then TC = 2
                            If TC > 60 Then TC = 60
                            GetLevelMean(TA, TB, TC, QuickStats, varMass)
                            vtB = QuickStats.Mean
                            vdX = vtB - vtA
                            If vdX > 10 Then
                                ' The bout's SD divided by the rise must fall below mass_cv / 100.
                                ' With a rise of 25 and SD 0.8 the ratio is 0.032, below 0.05,
                                ' giving IHOME with amount 25. With SD 2.0 the ratio is 0.08,
                                ' giving THOME.
                                If QuickStats.SD / vdX < MinMass / 100.0F Then
                                    vsX = 0.01
                                Else
                                    vsX = 1
                                End If
                            End If
                        End If
                        If vsX < 0.05 Then
                            For TC = TA To TB
                                FoodDir(TC) = CODE_IHOME
                                AmountOfFood(TC) = vdX
                            Next
                        Else
                            For TC = TA To TB
                                FoodDir(TC) = CODE_THOME
                            Next
                        End If
                    End If

                End If
            Next
        End If

        ' Water A repeats the food test on its own channel, using MinWater and the DWATRA/TWATRA
        ' codes, and overwrites any earlier labels it overlaps.
        varWaterA = GetChannelNumber("watera_" + Format(Animal, ""))
        If varWaterA >= 0 Then
            MakeSlidingSD(5, varWaterA, tTmp)
            For T = FromSample To ToSample
                ' Bouts start and end at the water_sd threshold.
                If tTmp(T) > MinWater Then
                    TA = T
                    For TC = T To ToSample - 11
                        If tTmp(TC) < MinWater Then
                            SlngeX = True
                            For TD = TC To TC + 10
                                If tTmp(TD) > MinWater Then SlngeX = False
                            Next
                            If SlngeX = True Then Exit For
                        End If
                    Next

                    TB = TC - 10
                    T = TB + 10

                    ' The same 20-sample margins are required so both level windows fit inside the
                    ' range.
                    If TA > FromSample + 20 And TB < ToSample - 20 And TA <= TB Then
                        GetLevelMean(TA - 20, TA, 5, QuickStats, varWaterA)
                        vtA = QuickStats.Mean
                        vdA = QuickStats.SD ^ 2
                        vnA = QuickStats.n
                        GetLevelMean(TB, TB + 20, 5, QuickStats, varWaterA)
                        vtB = QuickStats.Mean
                        vdB = QuickStats.SD ^ 2
                        vnB = QuickStats.n
                        vdX = vtA - vtB
                        vdB = (vdA + vdB) / 2
                        vdB = Math.Sqrt(vdB)
                        If Math.Abs(vdB) > 0.00000000000000000001 Then
                            ' The scale term here uses nA, as the food test does.
                            vsX = vdX / (vdB * Math.Sqrt(2 / vnA))
                        Else
                            vsX = 0
                        End If
                        vDF = vnA + vnB - 2
                        tProb_A = tProb(vsX, vDF)
                        If tProb_A > 0.6 Then tProb_A = 0.6
                        ' A significant drop labels DWATRA and stores the drop as the amount; any
                        ' other bout becomes TWATRA.
                        If tProb_A <= 0.05 And vtB < vtA Then
                            For TC = TA To TB
                                FoodDir(TC) = CODE_DWATRA
                                AmountOfFood(TC) = vdX
                            Next
                        Else
                            For TC = TA To TB
                                FoodDir(TC) = CODE_TWATRA
                            Next
                        End If

                    End If

                End If
            Next
        End If

        ' Water B runs last of all the passes, so its labels take precedence on shared samples.
        varWaterB = GetChannelNumber("waterb_" + Format(Animal, ""))
        If varWaterB >= 0 Then
            MakeSlidingSD(5, varWaterB, tTmp)
            For T = FromSample To ToSample
                If tTmp(T) > MinWater Then
                    TA = T
                    For TC = T To ToSample - 11
                        If tTmp(TC) < MinWater Then
                            SlngeX = True
                            For TD = TC To TC + 10
                                If tTmp(TD) > MinWater Then SlngeX = False
                            Next
                            If SlngeX = True Then Exit For
                        End If
                    Next

                    TB = TC - 10
                    T = TB + 10

                    If TA > FromSample + 20 And TB < ToSample - 20 And TA <= TB Then
                        GetLevelMean(TA - 20, TA, 5, QuickStats, varWaterB)
                        vtA = QuickStats.Mean
                        vdA = QuickStats.SD ^ 2
                        vnA = QuickStats.n
                        GetLevelMean(TB, TB + 20, 5, QuickStats, varWaterB)
                        vtB = QuickStats.Mean
                        vdB = QuickStats.SD ^ 2
                        vnB = QuickStats.n
                        vdX = vtA - vtB
                        vdB = (vdA + vdB) / 2
                        vdB = Math.Sqrt(vdB)
                        If Math.Abs(vdB) > 0.00000000000000000001 Then
                            vsX = vdX / (vdB * Math.Sqrt(2 / vnA))
                        Else
                            vsX = 0
                        End If
                        vDF = vnA + vnB - 2
                        tProb_A = tProb(vsX, vDF)
                        If tProb_A > 0.6 Then tProb_A = 0.6
                        If tProb_A <= 0.05 And vtB < vtA Then
                            For TC = TA To TB
                                FoodDir(TC) = CODE_DWATRB
                                AmountOfFood(TC) = vdX
                            Next
                        Else
                            For TC = TA To TB
                                FoodDir(TC) = CODE_TWATRB
                            Next
                        End If

                    End If

                End If
            Next
        End If

        ' SkipCount adds up the samples of segments that produce no row.
        Dim SkipCount As Integer = 0


        ' Splits the range into runs of equal FoodDir code. The first run starts at FromSample +
        ' 1, and each later run starts one sample after the previous TB.
        T = FromSample
        Do While T < ToSample

            TA = T + 1

            ' The body runs before the test, so every segment has at least one sample. For
            ' example, codes 0 at 1 to 49 and 2 at 50 to 80 give segments 1 to 49 and 50 to 80. A
            ' segment is also cut at ToSample - 1.
            Do
                T = T + 1

                If T >= ToSample - 1 Then Exit Do
            Loop While FoodDir(T) = FoodDir(T + 1)

            TB = T

            ' Two bouts with the same code that touch merge into one segment, and the amount then
            ' comes from the later bout, because it is read at TB.
            vdX = AmountOfFood(T)

            ' The sample number is zero-padded to six digits, so 42 prints as 000042. Duration is
            ' TB - TA + 1 samples.
            tmpStr = Format(Animal, "") & ColSep & Format(TA, "#000000") & ColSep & GetSampleDateAndTime(TA, 7, vbTab) & ColSep & GetSampleDateAndTime(TB, 2, vbTab) & ColSep
            tmpStr = tmpStr & Format(TB - TA + 1, "") & ColSep


            ' The mean X and mean Y over the segment are divided by PosDivisor. They stay 0 when
            ' the channel is absent.
            tmpSng2 = 0
            If varXPos >= 0 Then
                For T2 = TA To TB
                    tmpSng2 = tmpSng2 + zData(varXPos)(T2)
                Next
                tmpSng2 = tmpSng2 / (TB - TA + 1)
                tmpSng2 = tmpSng2 / PosDivisor

            End If

            tmpSng = 0
            If varYPos >= 0 Then
                For T2 = TA To TB
                    tmpSng = tmpSng + zData(varYPos)(T2)
                Next
                tmpSng = tmpSng / (TB - TA + 1)
                tmpSng = tmpSng / PosDivisor
            End If

            Dim Distanz As Single
            ' Distance is computed only when both mean positions are positive, so a missing
            ' position channel yields 0.
            If tmpSng > 0 And tmpSng2 > 0 Then
                Distanz = GetTotalDistanceFromXY(Animal, TA, TB, 1 * PosDivisor) / PosDivisor
            Else
                Distanz = 0
            End If

            ' RearPct is the share of segment samples with a positive Z value. Four of ten samples
            ' gives 40.0.
            Dim RearPct As Single = 0
            If varZPos >= 0 Then
                For T2 = TA To TB
                    If zData(varZPos)(T2) > 0 Then RearPct = RearPct + 1
                Next
                RearPct = 100.0F * RearPct / (TB - TA + 1)
            End If

            varSwtch = False

            ' The code at TB is the code of the whole segment, because every sample in a segment
            ' shares one code.
            Select Case FoodDir(TB)

                Case 0
                    ' Unlabelled segments are classed by TB - TA, which is the length minus one.
                    ' With the defaults, 49 samples (48) and 61 samples (60) are SLNGE, and 62
                    ' samples (61) is LLNGE.
                    If TB - TA >= MinSlongeSec And TB - TA <= MaxSlongeSec Then
                        If NumCodes = False Then
                            tmpStr = tmpStr + "SLNGE"
                        Else
                            tmpStr = tmpStr + Format(CODE_SLNGE, "")
                        End If
                        tmpStr = tmpStr + ColSep + Format(Distanz, "#000") + ColSep
                        SumOfMovements(CODE_SLNGE) = SumOfMovements(CODE_SLNGE) + (TB - TA + 1)
                        VarSumOfMovmnts(CODE_SLNGE) = VarSumOfMovmnts(CODE_SLNGE) + Distanz
                        varSwtch = True
                    Else
                        ' Unlabelled segments with TB - TA below MinSlongeSec, such as a single
                        ' sample when the minimum is 1, leave varSwtch False and print no row.
                        If TB - TA > MaxSlongeSec Then
                            If NumCodes = False Then
                                tmpStr = tmpStr + "LLNGE"
                            Else
                                tmpStr = tmpStr + Format(CODE_LLNGE, "")
                            End If
                            tmpStr = tmpStr + ColSep + Format(Distanz, "#000") + ColSep
                            SumOfMovements(CODE_LLNGE) = SumOfMovements(CODE_LLNGE) + (TB - TA + 1)
                            VarSumOfMovmnts(CODE_LLNGE) = VarSumOfMovmnts(CODE_LLNGE) + Distanz
                            varSwtch = True
                        End If
                    End If


                Case CODE_EFODA
                    If NumCodes = False Then
                        tmpStr = tmpStr + "EFODA"
                    Else
                        tmpStr = tmpStr + Format(CODE_EFODA, "")
                    End If
                    ' E, D and IHOME rows print the stored amount in the Amount column. T rows
                    ' print 0, and SLNGE/LLNGE rows print distance there.
                    tmpStr = tmpStr + ColSep + Format(vdX, "#0.000") + ColSep

                    SumOfMovements(CODE_EFODA) = SumOfMovements(CODE_EFODA) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_EFODA) = VarSumOfMovmnts(CODE_EFODA) + Distanz
                    varSwtch = True

                Case CODE_TFODA
                    If NumCodes = False Then
                        tmpStr = tmpStr + "TFODA"
                    Else
                        tmpStr = tmpStr + Format(CODE_TFODA, "")
                    End If
                    tmpStr = tmpStr + ColSep + "0" + ColSep

                    SumOfMovements(CODE_TFODA) = SumOfMovements(CODE_TFODA) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_TFODA) = VarSumOfMovmnts(CODE_TFODA) + Distanz

                    varSwtch = True

                Case CODE_EFODB
                    If NumCodes = False Then
                        tmpStr = tmpStr + "EFODB"
                    Else
                        tmpStr = tmpStr + Format(CODE_EFODB, "")
                    End If
                    tmpStr = tmpStr + ColSep + Format(vdX, "#0.000") + ColSep

                    SumOfMovements(CODE_EFODB) = SumOfMovements(CODE_EFODB) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_EFODB) = VarSumOfMovmnts(CODE_EFODB) + Distanz
                    varSwtch = True

                Case CODE_TFODB
                    If NumCodes = False Then
                        tmpStr = tmpStr + "TFODB"
                    Else
                        tmpStr = tmpStr + Format(CODE_TFODB, "")
                    End If
                    tmpStr = tmpStr + ColSep + "0" + ColSep

                    SumOfMovements(CODE_TFODB) = SumOfMovements(CODE_TFODB) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_TFODB) = VarSumOfMovmnts(CODE_TFODB) + Distanz
                    varSwtch = True


                Case CODE_DWATRA
                    If NumCodes = False Then
                        tmpStr = tmpStr + "DWATRA"
                    Else
                        tmpStr = tmpStr + Format(CODE_DWATRA, "")
                    End If
                    tmpStr = tmpStr + ColSep + Format(vdX, "#0.000") + ColSep
                    SumOfMovements(CODE_DWATRA) = SumOfMovements(CODE_DWATRA) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_DWATRA) = VarSumOfMovmnts(CODE_DWATRA) + Distanz
                    varSwtch = True

                Case CODE_DWATRB
                    If NumCodes = False Then
                        tmpStr = tmpStr + "DWATRB"
                    Else
                        tmpStr = tmpStr + Format(CODE_DWATRB, "")
                    End If
                    tmpStr = tmpStr + ColSep + Format(vdX, "#0.000") + ColSep
                    SumOfMovements(CODE_DWATRB) = SumOfMovements(CODE_DWATRB) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_DWATRB) = VarSumOfMovmnts(CODE_DWATRB) + Distanz
                    varSwtch = True


                Case CODE_TWATRA
                    If NumCodes = False Then
                        tmpStr = tmpStr + "TWATRA"
                    Else
                        tmpStr = tmpStr + Format(CODE_TWATRA, "")
                    End If
                    tmpStr = tmpStr + ColSep + "0" + ColSep
                    SumOfMovements(CODE_TWATRA) = SumOfMovements(CODE_TWATRA) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_TWATRA) = VarSumOfMovmnts(CODE_TWATRA) + Distanz
                    varSwtch = True

                Case CODE_TWATRB
                    If NumCodes = False Then
                        tmpStr = tmpStr + "TWATRB"
                    Else
                        tmpStr = tmpStr + Format(CODE_TWATRB, "")
                    End If
                    tmpStr = tmpStr + ColSep + "0" + ColSep
                    SumOfMovements(CODE_TWATRB) = SumOfMovements(CODE_TWATRB) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_TWATRB) = VarSumOfMovmnts(CODE_TWATRB) + Distanz
                    varSwtch = True


                Case CODE_IHOME
                    If NumCodes = False Then
                        tmpStr = tmpStr + "IHOME"
                    Else
                        tmpStr = tmpStr + Format(CODE_IHOME, "")
                    End If
                    ' On the mass sensor, rearing is reported as 0 whatever the Z channel shows.
                    tmpStr = tmpStr + ColSep + Format(vdX, "#00.000") + ColSep

                    RearPct = 0.0

                    SumOfMovements(CODE_IHOME) = SumOfMovements(CODE_IHOME) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_IHOME) = VarSumOfMovmnts(CODE_IHOME) + 0
                    varSwtch = True


                Case CODE_THOME
                    If NumCodes = False Then
                        tmpStr = tmpStr + "THOME"
                    Else
                        tmpStr = tmpStr + Format(CODE_THOME, "")
                    End If
                    tmpStr = tmpStr + ColSep + "0" + ColSep
                    SumOfMovements(CODE_THOME) = SumOfMovements(CODE_THOME) + (TB - TA + 1)
                    VarSumOfMovmnts(CODE_THOME) = VarSumOfMovmnts(CODE_THOME) + Distanz
                    varSwtch = True

                Case CODE_WHEEL
                    If NumCodes = False Then
                        tmpStr = tmpStr + "WHEEL"
                    Else
                        tmpStr = tmpStr + Format(CODE_WHEEL, "")
                    End If
                    ' WHEEL prints the summed count. Rearing and the row's distance are set to 0,
                    ' so wheel turns are not reported as movement in the cage.
                    tmpStr = tmpStr + ColSep + Format(vdX, "#000") + ColSep

                    RearPct = 0.0

                    SumOfMovements(CODE_WHEEL) = SumOfMovements(CODE_WHEEL) + (TB - TA + 1)
                    ' The wheel distance is count × wheel_cm / 100 × 3.141. With the default of
                    ' 11.43, 100 counts add about 35.9.
                    VarSumOfMovmnts(CODE_WHEEL) = VarSumOfMovmnts(CODE_WHEEL) + vdX * (MicksPerCage / 100.0F) * 3.141
                    Distanz = 0
                    varSwtch = True

            End Select

            ' Only segments that received a label or an accepted SLNGE/LLNGE class get the
            ' trailing columns and are appended.
            If varSwtch Then

                tmpStr = tmpStr + Format(RearPct, "00.0") + ColSep

                tmpStr = tmpStr + Format(tmpSng2, "##0.0") + ColSep + Format(tmpSng, "##0.0") + ColSep + Format(Distanz, "###000.0")

                If ColNum = 0 Then
                    tmpStr = tmpStr + vbCrLf
                Else

                    ' Each requested channel is looked up again for each segment. Its sum, sum of
                    ' squares, minimum and maximum over TA to TB feed the chosen statistic.
                    For I4 = 1 To ColNum
                        MaxVal = -1.0E+36F
                        MinVal = 1.0E+36F
                        SD_A = 0.0
                        SumSq = 0.0
                        ' A name ending in "_" was stripped of its animal number while parsing, so
                        ' the current animal's number is appended here.
                        If Mid(ChanVars(I4), Len(ChanVars(I4)), 1) = "_" Then
                            Chans(I4) = GetChannelNumber(ChanVars(I4) + Format(Animal, ""))
                        Else
                            Chans(I4) = GetChannelNumber(ChanVars(I4))
                        End If
                        StatValue = 0.0
                        If Chans(I4) >= 0 Then
                            For T2 = TA To TB
                                SampleVal = zData(Chans(I4))(T2)
                                SD_A = SD_A + SampleVal
                                SumSq = SumSq + CDbl(SampleVal) * CDbl(SampleVal)
                                If SampleVal < MinVal Then MinVal = SampleVal
                                If SampleVal > MaxVal Then MaxVal = SampleVal
                            Next
                            Select Case Codes(I4)
                                Case "sd", "std_dev"
                                    ' This is the sum-of-squares form of the SD. For the values 2,
                                    ' 4, 6 it gives 56 - 144/3 = 8, then 8/2 = 4, so SD 2 and SE
                                    ' 2/sqrt(3) ≈ 1.155. The clamp to 0 absorbs rounding below
                                    ' zero.
                                    SD_A = SumSq - SD_A ^ 2 / (TB - TA + 1)
                                    If SD_A < 0 Then SD_A = 0
                                    StatValue = Math.Sqrt(SD_A / (TB - TA + 1 - 1))
                                Case "se", "std_err"
                                    SD_A = SumSq - SD_A ^ 2 / (TB - TA + 1)
                                    If SD_A < 0 Then SD_A = 0
                                    StatValue = Math.Sqrt(SD_A / (TB - TA + 1 - 1))
                                    StatValue = StatValue / (Math.Sqrt(TB - TA + 1))
                                Case "range"
                                    StatValue = MaxVal - MinVal
                                Case "min"
                                    StatValue = MinVal
                                Case "max"
                                    StatValue = MaxVal
                                ' "mean" and any unrecognised statistic name both give the
                                ' average. For 2, 4, 6 that is 4.
                                Case Else
                                    StatValue = SD_A / (TB - TA + 1)
                            End Select
                        End If
                        ' A channel that cannot be found prints 0, so the column count stays in
                        ' step with the header.
                        tmpStr = tmpStr + ColSep + Format(StatValue, "")
                    Next
                    tmpStr = tmpStr + vbCrLf
                End If

                MakeEthoscanList = MakeEthoscanList + tmpStr
            Else
                ' The length of a dropped segment is added here, so SkipCount measures the
                ' unreported samples.
                SkipCount += (TB - TA) + 1
            End If

        Loop

        ' Returns the header, or "" without one, followed by every accepted row, each ending in CR
        ' LF.
        Return MakeEthoscanList

    End Function

End Module
