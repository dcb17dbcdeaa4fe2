' Implements three script commands that act on the zData channel arrays of the loaded ALVAREL data
' set and report problems in a message box with a False return. One fills a new channel with the
' cage numbers of a group of eight animals, cycling through them. One overwrites the runs where a
' criterion channel equals a given value in a target channel, either with a straight line or by
' copying a source channel. One collects running-wheel pattern text for chosen animals. The two
' word-parsing commands fold tabs, " = " and double spaces to single spaces, then pad their word
' arrays so that looking one word past the end reads an empty entry instead of failing.
Imports System.IO

Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting
Imports LibDataAnalysis
Imports LibDataAnalysis.clsResampler
Imports M_Graphics = LibExpeDataUI.Module_Graphics
Imports LibDataAnalysis.clsMatrix
Imports LibExpeData.Module_EventLists


Partial Module Module1


    ''' <summary>
    ''' Fills a new channel titled RespCage_ plus the suffix with the suffix number of each existing
    ''' animal in that suffix's group of eight, each for an equal share of the cycle, then zeros for
    ''' the leftover, repeating to the end of the data. Returns True without creating anything when
    ''' no animal in the group exists, and False on a bad suffix, a too-short cycle or a channel
    ''' that can't be found.
    ''' </summary>
    Public Function Interpret_Create_RespCage(AlphaSuffix As String, _
                                              Optional ByVal CycleTimeSecs As Integer = 5 * 60) As Boolean

        ' create_respcage A
        ' create animals A...H cahnnels named RespCage_A ... RespCage_H

        If CycleTimeSecs < 1 Then CycleTimeSecs = 5 * 60

        Dim j As Integer
        ' Each letter picks a block of eight suffix numbers: A gives 1..8, B gives 9..16, up to H
        ' with 57..64. The match ignores case.
        Select Case UCase(AlphaSuffix)
            Case "A" : j = 1
            Case "B" : j = 9
            Case "C" : j = 17
            Case "D" : j = 25
            Case "E" : j = 33
            Case "F" : j = 41
            Case "G" : j = 49
            Case "H" : j = 57
            Case Else
                MsgBox("Create_RespCage: Invalid suffix '" & UCase(AlphaSuffix) & "'")
                Return False
        End Select

        Dim i As Integer
        Dim k As Integer
        Dim NOn As Integer = 0
        ' Slots 1..NOn hold the existing suffix numbers in ascending order; slot 0 is not used.
        Dim Suffix(9) As Integer
        For i = j To j + 7
            If Exists_Suffix(i) Then
                NOn += 1
                Suffix(NOn) = i
            End If
        Next
        If NOn = 0 Then Return True

        Dim OnTimeSamples As Integer
        Dim RestTimeSamples As Integer
        ' Integer division first splits the seconds among the cages, then the Integer /= converts
        ' the Double quotient back by rounding. Example: 300 s and 7 cages give 42 s each; with
        ' ALVAREL.SInt = 5 that is 8.4, stored as 8 samples.
        OnTimeSamples = CycleTimeSecs \ NOn
        OnTimeSamples /= ALVAREL.SInt

        ' Each cage needs at least one second of the cycle, and at least one sample.
        If NOn >= CycleTimeSecs Or OnTimeSamples < 1 Then
            MsgBox("Cycle time specified (" & Format(CycleTimeSecs) & " sec) is too short for" & Str(NOn) & " cages!")
            Return False
        End If

        ' The lookup below finds the new channel through the title that the assign command gives
        ' last_channel.
        Interpret_Create("create channel")

        Dim ChannelName As String
        ChannelName = "RespCage_" & UCase(AlphaSuffix)
        Interpret_Assign("assign title last_channel " & ChannelName)

        ' The seconds left over by the split become a zero gap after each full round of cages.
        ' With 300 s, 7 cages and SInt 5, 6 s gives 1 zero sample, so one round is 7 × 8 + 1 = 57
        ' samples.
        RestTimeSamples = CycleTimeSecs Mod NOn
        RestTimeSamples /= ALVAREL.SInt


        Dim c As Integer = GetChannelNumber(ChannelName)
        If c < 0 Then
            MsgBox("Channel " & ChannelName & " not found or created. Cannot continue.")
            Return False
        End If

        ' Writes start at sample 0 and the index is checked after every write, so filling stops at
        ' ALVAREL.Samples - 1 even partway through a cage's share or the gap.
        i = 0
        Do
            For j = 1 To NOn
                For k = 1 To OnTimeSamples
                    zData(c)(i) = Suffix(j)
                    i += 1
                    If i > ALVAREL.Samples - 1 Then Exit Do ' enough is enough
                Next
                If i > ALVAREL.Samples - 1 Then Exit Do ' enough is enough
            Next
            If i > ALVAREL.Samples - 1 Then Exit Do ' enough is enough

            ' When the cycle divides evenly this loop runs zero times and the rounds follow each
            ' other with no gap.
            For j = 1 To RestTimeSamples
                zData(c)(i) = 0
                i += 1
                If i > ALVAREL.Samples - 1 Then Exit Do ' enough is enough

            Next
            If i > ALVAREL.Samples - 1 Then Exit Do ' enough is enough

        Loop

        Return True

    End Function

    ''' <summary>
    ''' Finds the runs where the criterion channel equals criterion_value and overwrites each run in
    ''' the target channel, widened by pre_samples and post_samples. Without source_channel each run
    ''' becomes a straight line between the means of its neighbouring samples; with it, the source
    ''' values are copied in. NoErr silences only the no-runs message.
    ''' </summary>
    Public Function Interpret_Interpolate_Across_Criterion(ByVal a As String, Optional NoErr As Boolean = False) As Boolean

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        Dim i, j As Integer
        Dim Source_Channel_Number As Integer
        Dim sCriterionChannel As String
        Dim criterion_channel_number As Integer
        Dim criterion_value As Single
        Dim sTargetChannel As String
        Dim Target_Channel_Number As Integer
        Dim inequality_pre_samples As Integer
        Dim inequality_post_samples As Integer
        Dim i_All, i_From_Sample, ArgError As Boolean
        Dim n As Integer
        Dim FromSample, ToSample As Integer
        Dim Samples As Integer
        Dim LastChannel As Integer
        Dim VerboseText As String
        Dim VerboseType As Integer
        Dim SessionNumber As Integer
        Dim MinimumMinutesPerSession As Single
        Dim dv_m, dv_post As Single
        Dim p1, p2, deltap, delta As Single
        Dim m1, m2 As Single
        Dim m As Single
        Dim i1, i2 As Integer
        Dim CriterionChangeOnSamples() As Integer
        Dim CriterionChangeOffSamples() As Integer
        Dim p() As Single
        Dim pi() As Integer

        ' words(0) is the verb. The ReDim pads with empty entries so the lookahead words(i + 1)
        ' after the last word stays in range.
        Dim words() As String = Split(LCase(a), " ")
        Dim NWords As Integer = UBound(words)
        ReDim Preserve words(NWords * 2)

        Dim aw As String

        ' The target defaults to the active channel. criterion_channel_number keeps its Integer
        ' default of 0 unless given, so channel 0 is the criterion by default.
        Target_Channel_Number = ALVAREL.Active

        i_All = False
        i_From_Sample = False
        ArgError = False

        ' The cursor selection is used only when the command contains " selected" and a selection
        ' exists; a later from, to or all overrides it.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            FromSample = zCursor.FromSample
            ToSample = zCursor.ToSample
        Else
            FromSample = 0
            ToSample = ALVAREL.Samples - 1
        End If
        Samples = ALVAREL.Samples
        LastChannel = ALVAREL.Active


        ' we start at 1 since a gets verb
        MinimumMinutesPerSession = 0
        inequality_pre_samples = 0
        SessionNumber = 0
        VerboseText = ""
        VerboseType = 0
        Source_Channel_Number = -1

        ' Parsing stops at the first unrecognised non-empty word, which flags an argument error.
        For i = 1 To NWords - 1
            aw = words(i)

            Select Case aw

                Case "selected"


                Case "from"
                    FromSample = GetValue(words(i + 1), 0)
                    i += 1

                Case "to"
                    ToSample = GetValue(words(i + 1), 0)
                    ' A "to" past the end of the data is also an argument error.
                    If ToSample >= ALVAREL.Samples Then ArgError = True
                    i += 1

                Case "of"
                    ' Changes only the sample count that a later "all" uses for its range end.
                    Samples = GetValue(words(i + 1), 0)
                    i += 1

                Case "channel"
                    i += 1
                    sTargetChannel = words(i)
                    Target_Channel_Number = GetChannelNumber(sTargetChannel)

                Case "criterion_channel"
                    i += 1
                    sCriterionChannel = words(i)
                    criterion_channel_number = GetChannelNumber(sCriterionChannel)

                Case "criterion_value"
                    i += 1
                    criterion_value = GetValue(words(i), 0)


                Case "pre_samples"
                    i += 1
                    inequality_pre_samples = GetValue(words(i), 0)

                Case "post_samples"
                    i += 1
                    inequality_post_samples = GetValue(words(i), 0)

                Case "source_channel"
                    i += 1
                    Source_Channel_Number = GetChannelNumber(words(i))


                Case "all", "all_samples"
                    FromSample = 0
                    ToSample = Samples - 1


                Case "="

                Case Else
                    If words(i) <> "" Then ArgError = True
                    Exit For

            End Select

        Next


        If ArgError Then
            MsgBox("Argument or data error in criterion channel interpolation command.")
            Return False
        End If


        If criterion_channel_number < 0 Then
            MsgBox("Channel " & sCriterionChannel & " not found.")
            Return False
        End If

        If Target_Channel_Number < 0 Then
            MsgBox("Channel " & sTargetChannel & " not found.")
            Return False
        End If

        ' Each run uses an on sample and a later off sample, and the next search resumes after
        ' that off sample, so half the sample count bounds the number of runs. Both arrays are
        ' used from index 1.
        ReDim CriterionChangeOnSamples(ALVAREL.Samples \ 2)
        ReDim CriterionChangeOffSamples(ALVAREL.Samples \ 2)

        Dim LastOnSample As Integer = 0
        Dim LastOffSample As Integer = FromSample
        Dim NrOfMatches As Integer = 0
        Dim NrOfOffMatches As Integer = 0
        Dim WasOn As Boolean

        deltap = 0

        ' Runs are looked for after the range's first sample. A run starts at the first sample equal
        ' to criterion_value (an exact Single comparison). It ends at the next sample that differs,
        ' or at the range's last sample.
        Do While LastOffSample < ToSample
            ' first find next ON
            WasOn = False
            For j = LastOffSample + 1 To ToSample
                If zData(criterion_channel_number)(j) = criterion_value Then WasOn = True
                If WasOn Then Exit For
            Next
            If Not WasOn Then Exit Do
            NrOfMatches += 1
            LastOnSample = j
            CriterionChangeOnSamples(NrOfMatches) = LastOnSample

            ' then find OFF
            WasOn = False
            For j = LastOnSample + 1 To ToSample
                If Not zData(criterion_channel_number)(j) = criterion_value Or j = ToSample Then WasOn = True
                If WasOn Then Exit For
            Next
            ' A match found only on the range's last sample has no end sample, so it is dropped.
            If Not WasOn Then
                NrOfMatches -= 1
                Exit Do
            End If
            LastOffSample = j
            CriterionChangeOffSamples(NrOfMatches) = LastOffSample
        Loop

        If NrOfMatches < 1 Then
            If Not NoErr Then MsgBox("No criterion matches found to " & Format(criterion_value) & " in channel " & sCriterionChannel)
            Return False
        End If

        ReDim p(NrOfMatches + 2)
        ReDim pi(NrOfMatches + 2)
        NrOfOffMatches = NrOfMatches


        Samples = NrOfMatches

        ' Called once, before the first write to zData in either branch.
        MakeUndo()

        delta = 0
        If Source_Channel_Number < 0 Then

            ' set 1st interval
            If CriterionChangeOnSamples(1) < 10 Then
                For i = 0 To CriterionChangeOffSamples(1)
                    zData(Target_Channel_Number)(i) = zData(Target_Channel_Number)(CriterionChangeOffSamples(1))
                Next
            End If

            a = ""
            ' start interpolation
            For i = 1 To NrOfOffMatches

                ' i1 and i2 run from pre_samples before the first matching sample to post_samples
                ' after the off sample, clamped to the data. With no padding the off sample
                ' itself, the first non-matching one, is also replaced.
                i1 = CriterionChangeOnSamples(i) - inequality_pre_samples
                If i1 < 0 Then i1 = 0
                p1 = zData(Target_Channel_Number)(i1)

                i2 = CriterionChangeOffSamples(i) + inequality_post_samples

                If i1 < 0 Then i1 = 0
                If i2 > ALVAREL.Samples - 1 Then i2 = ALVAREL.Samples - 1

                If j = 1 Then p2 = p1 '---- this prevents deltap from being "large" on start of interpolation and source_channel
                deltap = (p1 - p2)
                If Math.Abs(deltap) > 50 And i > 1 Then
                    a = a & ALVAREL.Units(Target_Channel_Number) & vbTab & Str(i1) & vbTab & Str(deltap) & vbCrLf
                End If
                p2 = p1


                ' m1 averages up to three target samples just before i1 and m2 up to three just
                ' after i2. Runs are handled in order, so a neighbour can already hold the
                ' previous run's ramp.
                m1 = 0
                dv_m = 0
                j = i1 - 1
                Do While j >= 0 And i1 - j < 4
                    m1 = m1 + zData(Target_Channel_Number)(j) - delta
                    dv_m += 1
                    j -= 1
                Loop
                If dv_m > 0 Then m1 /= dv_m

                m2 = 0
                dv_post = 0
                j = i2 + 1
                Do While j <= ALVAREL.Samples - 1 And j - i2 < 4
                    m2 = m2 + zData(Target_Channel_Number)(j) - delta
                    dv_post += 1
                    j += 1
                Loop

                For j = i1 To i2
                    zData(Target_Channel_Number)(j) -= delta
                Next
                If dv_post > 0 Then m2 /= dv_post


                ' With neighbours on only one side the missing mean copies the other, giving a
                ' flat fill. With neighbours on neither side the stretch keeps its values.
                If dv_post > 0 Or dv_m > 0 Then

                    If dv_m = 0 Then m1 = m2
                    If dv_post = 0 Then m2 = m1

                    ' The ramp runs from m1 at i1 to m2 at i2. Example: m1 = 10, m2 = 20 over
                    ' samples 100..104 gives 10, 12.5, 15, 17.5, 20.
                    m = (m2 - m1) / (i2 - i1)

                    For j = i1 To i2
                        zData(Target_Channel_Number)(j) = m1 + m * (j - i1)
                    Next
                End If

            Next

        Else

            ' As in the other branch, an early first run fills samples 0 through its off sample,
            ' here with the source channel's value at that off sample.
            If CriterionChangeOnSamples(1) < 10 Then
                For j = 0 To CriterionChangeOffSamples(1)
                    zData(Target_Channel_Number)(j) = zData(Source_Channel_Number)(CriterionChangeOffSamples(1))
                Next
            End If

            ' start interpolation
            For i = 1 To NrOfOffMatches

                ' The same widened and clamped bounds as above, but the stretch is copied sample
                ' for sample from the source channel; target samples outside the runs keep their
                ' values.
                i1 = CriterionChangeOnSamples(i) - inequality_pre_samples
                i2 = CriterionChangeOffSamples(i) + inequality_post_samples
                If i1 < 0 Then i1 = 0
                If i2 > ALVAREL.Samples - 1 Then i2 = ALVAREL.Samples - 1

                For j = i1 To i2
                    zData(Target_Channel_Number)(j) = zData(Source_Channel_Number)(j)
                Next
            Next

        End If


        Return True

    End Function


    ''' <summary>
    ''' Joins the text MakeWheelPattern returns for each animal chosen by the "animals" keyword and
    ''' stores it as the destination parameter says. Works only when IsPromethion reports a
    ''' Promethion file; otherwise it warns and returns False. Past that check it returns True, even
    ''' when no pattern text results.
    ''' </summary>
    Public Function Interpret_Wheel_Pattern(inputString As String) As Boolean

        inputString = LCase(inputString)

        inputString = Replace(inputString, vbTab, " ")
        inputString = Replace(inputString, " = ", " ")
        inputString = Replace(inputString, "  ", " ")

        Dim words() As String = Split(inputString, " ")
        Dim NWords As Integer = UBound(words)
        ReDim Preserve words(NWords * 2)

        ' Only "clipboard" and "string" store the text; any other destination leaves it unstored.
        Dim destination As String = GetStringParameterString(inputString, "destination")
        If destination = "" Then destination = "string"

        Dim AnimalOn(MyDarkRed) As Boolean
        Dim i, j As Integer
        Dim wAnimal As Integer
        Dim Output As String
        Dim TmpOutput As String
        Dim bFirst As Boolean
        Dim Promethion As Boolean = False
        If IsPromethion() Then Promethion = True

        If Not Promethion Then
            MsgBox("Cannot do wheel pattern analysis on a non-Promethion file!", MsgBoxStyle.Exclamation)
            Return False
        End If

        ' "animals all" selects each suffix 1..64 for which ExistsSuffix is True. Otherwise the
        ' words after "animals" are read until one whose Val is below 1, such as a keyword, so
        ' "animals 3 5 destination clipboard" selects 3 and 5 if they exist. Empty words are
        ' skipped.
        For i = 1 To NWords
            If words(i) = "animals" Then
                If words(i + 1) = "all" Then
                    For j = 1 To 64
                        If ExistsSuffix(j) Then AnimalOn(j) = True
                    Next
                    Exit For
                Else
                    Do
                        i += 1
                        If i > NWords Then Exit Do
                        If words(i) <> "" Then
                            wAnimal = Val(words(i))
                            If wAnimal < 1 Then Exit Do
                            If ExistsSuffix(wAnimal) Then AnimalOn(wAnimal) = True
                        End If
                    Loop
                    Exit For
                End If
            End If
        Next
        Output = ""

        bFirst = True
        ' Animals are processed in ascending suffix order. bFirst stays True until an animal
        ' yields text, so it marks the first non-empty result, not the first chosen animal.
        For i = 1 To MyDarkRed
            If AnimalOn(i) Then
                TmpOutput = MakeWheelPattern(i, words, bFirst)
                If TmpOutput <> "" Then
                    Output &= TmpOutput
                    bFirst = False
                End If
            End If
        Next
        Output = Trim(Output)

        ' The fallback message is stored like a result, so the destination never receives empty
        ' text.
        If Output = "" Then
            Output = "No valid running wheel data were found in file " & ALVAREL.FileName
        End If
        If destination = "clipboard" Then
            System.Windows.Forms.Clipboard.Clear()
            System.Windows.Forms.Clipboard.SetText(Output)
        ElseIf destination = "string" Then
            Macro.MacroString2 = Output
        Else
        End If

        Return True

    End Function

End Module
