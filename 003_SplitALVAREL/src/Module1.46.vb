' Builds a tab-separated table of wheel-running bouts for one animal, and checks a required
' program version. MakeWheelPattern reads option keywords from an argument array and finds the
' wheel channel for the animal. It splits that channel's per-sample counts into bouts separated by
' quiet stretches. It writes one row per bout with distance, speeds, gaps to the neighbouring
' bouts, and optional statistics of other channels over the same samples. Channel data comes from
' zData through GetChannelNumber, and timing comes from ALVAREL.Samples and ALVAREL.SInt.
' Interpret_Minimum_Version reads a version number from a text line and compares it with
' ProgramVersion.
Option Strict Off
Option Explicit On

Imports ExcelLibrary
Imports ExcelLibrary.CompoundFileBinary
Imports ExcelLibrary.BinaryFormat
Imports ExcelLibrary.SpreadSheet

Imports System.Runtime.InteropServices

Imports Microsoft
Imports Microsoft.Win32

Imports DataPlot.Drawing
Imports DataPlot.CodeProject
Imports DataPlot

Imports LibDataAnalysis
Imports LibDataAnalysis.Lineal
Imports LibDataAnalysis.Extend

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading.Thread

Imports ExpeDataUI
Imports DataPlot.AnimalProperties


Partial Module Module1

    ''' <summary>
    ''' Returns the table text, with a header row when IncludeHeader is True. It returns an empty
    ''' string when ExistsSuffix rejects the animal, when neither wheel channel exists, when any
    ''' exception is raised, or when area statistics were requested and their total is exactly zero.
    ''' ArgCopy is read from index 1, so index 0 is ignored.
    ''' </summary>
    Function MakeWheelPattern(Animal As Integer, ArgCopy() As String,
                              Optional IncludeHeader As Boolean = True) As String
        Dim i, j, k, f, sc, AC, ItemCount As Integer
        Dim pString, fString As String
        Dim WheelDiameterCm As Single
        Dim wheel_runs As Boolean
        Dim wheel_revs() As Integer
        Dim wheel_start(),
            wheel_end(), wheel_pause() As Integer
        Dim np, di, nd, nf, ip, nstart As Integer
        Dim avg, NextSample As Single
        Dim revsum As Single
        Dim tm2, tmx1, tmn1 As Single
        Dim pinc As Single
        Dim slo1 As Single
        Dim ColSep As String
        Dim ReadingAreaUnderCurve As Single
        Dim TotalArea As Single
        Dim FromSample As Integer
        Dim ToSample As Integer
        Dim ReadChannelCount As Integer
        Dim MaxPauseSamples As Integer
        Dim sum, sum2 As Double
        Dim read_channels() As Integer
        Dim read_codes(), read_types() As String
        Dim WheelChannels As Integer = 0

        If Not ExistsSuffix(Animal) Then
            Return ""
        End If
        ' Either "wheelcount_N" or "wheel_N" is enough, and WheelChannels only records whether at
        ' least one exists.
        If Not GetChannelNumber("wheelcount_" & Format(Animal, "")) < 0 Then WheelChannels += 1
        If Not GetChannelNumber("wheel_" & Format(Animal, "")) < 0 Then WheelChannels += 1
        If WheelChannels < 1 Then
            Return ""
        End If

        Try
            ' Read-channel slots are used from index 1, and slot 0 stays unused. The arrays start
            ' with 33 entries and grow with ReDim Preserve when more channels are listed.
            ReDim read_channels(32)
            ReDim read_codes(32)
            ReDim read_types(32)
            TotalArea = -100.0F
            ColSep = ControlChars.Tab

            ItemCount = UBound(ArgCopy)
            FromSample = 0
            ToSample = ALVAREL.Samples - 1
            ReadChannelCount = 0
            WheelDiameterCm = 11.43
            MaxPauseSamples = 10
            For i = 1 To 20
                read_types(i) = "mean"
            Next
            ' Keywords that do not affect this table still step AC past their value, so that value
            ' is not read as a keyword. "animals" ends parsing, and any arguments after it are
            ' ignored.
            For AC = 1 To ItemCount
                Select Case ArgCopy(AC)
                    Case "max_pause", "maximum_pause"
                        AC = AC + 1
                        ' The pause length is truncated to a whole number of samples and kept at
                        ' least 1.
                        MaxPauseSamples = CInt(Int(GetValue(ArgCopy(AC), 0)))
                        If MaxPauseSamples < 1 Then MaxPauseSamples = 1
                    Case "start_animal", "start_cage", "from_animal", "from_cage"
                        AC = AC + 1
                    Case "end_animal", "end_cage", "to_animal", "to_cage"
                        AC = AC + 1

                    Case "animals"
                        Exit For
                    Case "destination", "to"
                        AC += 1
                    Case "all_samples"

                    Case "selected"
                        ' The cursor range only takes effect if it spans at least 100 samples,
                        ' because of the check after parsing.
                        FromSample = zCursor.FromSample
                        ToSample = zCursor.ToSample

                    Case "min_slnge_sec"
                        AC += 1
                    Case "max_slnge_sec"
                        AC += 1

                    Case "wheel_cm"
                        AC += 1
                        WheelDiameterCm = GetValue(ArgCopy(AC), 0)
                    Case "food_sd"
                        AC += 1
                    Case "water_sd"
                        AC += 1

                    Case "mass_cv"
                        AC += 1
                    Case "min_mass_sec"
                        AC += 1

                    Case "numeric_codes"

                    Case "read_channel", "read_channels"
                        ' Consumes the following items of the form code:type and stops at the
                        ' first item without a colon. Setting AC = i - 1 lets the outer Next land
                        ' on that item, so it is parsed as a keyword. For example, "read_channel
                        ' temp_3:max food_sd 2" reads one channel and then handles food_sd.
                        ip = 0
                        For i = AC + 1 To UBound(ArgCopy)
                            pString = Trim(ArgCopy(i))
                            di = InStr(pString, ":")
                            If di < 1 Then
                                AC = i - 1
                                Exit For
                            End If
                            ' The type is lower-cased but the code keeps its case. A trailing
                            ' colon, as in "temp_3:", gives type mean.
                            If di < Len(pString) Then
                                fString = Mid(LCase(pString), di + 1, Len(pString))
                                pString = Mid(pString, 1, di - 1)
                            Else
                                fString = "mean"
                                pString = Mid(pString, 1, di - 1)
                            End If
                            ip = ip + 1
                            If ip > UBound(read_channels) Then
                                ReDim Preserve read_channels(ip)
                                ReDim Preserve read_codes(ip)
                                ReDim Preserve read_types(ip)
                            End If
                            ' A numeric suffix after the last underscore is cut off, leaving the
                            ' underscore. "temp_3" is stored as "temp_" and later looked up as
                            ' "temp_" plus the current animal number. Only up to four characters
                            ' after the underscore are tested.
                            di = InStrRev(pString, "_")
                            If (di > 0 And di < Len(pString)) Then
                                If IsNumeric(Mid(pString, di + 1, 4)) Then
                                    pString = Mid(pString, 1, di)
                                End If
                            End If
                            read_channels(ip) = 0
                            read_codes(ip) = pString
                            read_types(ip) = fString
                            If InStr(read_types(ip), "area") > 0 Then TotalArea = 0.0F
                        Next
                        ReadChannelCount = ip

                End Select
            Next
            ' A range of fewer than 100 samples falls back to the whole recording.
            If (ToSample - FromSample) < 100 Then
                FromSample = 0
                ToSample = ALVAREL.Samples - 1
            End If

            ' The wheelcount channel is preferred when both names exist.
            sc = GetChannelNumber("wheelcount_" & Format(Animal, ""))
            If sc < 0 Then sc = GetChannelNumber("wheel_" & Format(Animal, ""))
            If sc < 0 Then
                Return ""
            End If

            ReDim wheel_start(ALVAREL.Samples)
            ReDim wheel_end(ALVAREL.Samples)
            ReDim wheel_revs(ALVAREL.Samples)
            ReDim wheel_pause(ALVAREL.Samples)
            nstart = 0

            ' Raising FromSample to 1 means sample 0 never starts a bout.
            If FromSample = 0 Then FromSample = 1
            ' A bout starts at any sample with a nonzero count. It ends at the first zero sample
            ' whose window of MaxPauseSamples samples, counted from that zero, sums below 1. With
            ' max_pause 10, that means ten quiet samples in a row. The loop stops MaxPauseSamples
            ' samples early so the window stays inside the data.
            For np = FromSample To ((ToSample - MaxPauseSamples) - 1)
                ' After a bout is recorded, np holds its end sample, so the For loop's Next
                ' resumes scanning just after the bout.
                If zData(sc)(np) > 0 Then
                    wheel_runs = False
                    wheel_start(nstart) = np
                    Do
                        np = np + 1
                        ' Near the end of the recording the bout is closed without a quiet window,
                        ' so the window sum never reads past the data. The limit uses
                        ' ALVAREL.Samples rather than ToSample, so a bout can run past ToSample.
                        If np >= (ALVAREL.Samples - MaxPauseSamples - 2) Then
                            wheel_runs = True
                            Exit Do
                        End If
                        If zData(sc)(np) < 1 Then
                            nd = 0
                            For f = np To np + MaxPauseSamples - 1
                                nd += zData(sc)(f)
                            Next
                            If nd < 1 Then
                                wheel_runs = True
                                Exit Do
                            End If
                        End If
                    Loop While np < ALVAREL.Samples - 2 - MaxPauseSamples
                    If Not (wheel_runs) Then
                        Exit For 'no more rotation on wheel
                    End If

                    ' The end is the first zero sample of the quiet window, or the cutoff sample,
                    ' and it is counted inside the bout.
                    wheel_end(nstart) = np
                    If wheel_end(nstart) < wheel_start(nstart) Then
                        wheel_end(nstart) = wheel_start(nstart)
                    End If
                    revsum = 0.0F
                    For j = wheel_start(nstart) To wheel_end(nstart)
                        revsum += zData(sc)(j)
                        ' Zero samples inside the bout, other than the end sample, count as pause.
                        ' Counts 3,0,2,0 ending on the last zero give 5 revs, 1 pause sample and a
                        ' duration of 4.
                        If zData(sc)(j) = 0 And j < wheel_end(nstart) Then
                            wheel_pause(nstart) += 1
                        End If
                    Next

                    ' revsum is Single while wheel_revs is Integer, so the total is rounded on
                    ' assignment.
                    wheel_revs(nstart) = revsum
                    nstart += 1
                End If
            Next

            If IncludeHeader Then
                fString = "Animal" & ColSep & "Sample" & ColSep & "StartDate" & ColSep & "StartTime" & ColSep & "EndTime" & ColSep
                fString = fString & "Dur_secs" & ColSep & "Wheel_Revs" & ColSep & "Still_secs" & ColSep
                fString = fString & "Wheel_Meters" & ColSep & "AvgMeters_sec" & ColSep & "RunMeters_sec" & ColSep & "PrevRun_sec" & ColSep
                fString = fString & "PostRun_sec"

                If ReadChannelCount = 0 Then
                    fString = fString & vbCrLf
                Else
                    For ip = 1 To ReadChannelCount
                        fString = fString & ColSep & read_codes(ip)
                        fString = fString & "_" & read_types(ip)
                    Next
                    ' A code kept with its trailing underscore would produce a double underscore
                    ' before the type. For example, "temp_" with max becomes "temp__max", which
                    ' this turns into "temp_max".
                    fString = Replace(fString, "__", "_")
                    fString = fString & vbCrLf
                End If
            Else
                fString = ""
            End If

            For np = 0 To nstart - 1
                pString = Format(Animal, "") & ColSep
                pString = pString & Format(wheel_start(np), "#000000") & ColSep
                pString = pString & GetSampleDateAndTime(wheel_start(np), 1, Chr(9)) & ColSep
                pString = pString & GetSampleDateAndTime(wheel_end(np), 2, Chr(9)) & ColSep
                ' Duration and Still_secs are sample counts, counting the start and end
                ' inclusively, and are not scaled by SInt.
                pString = pString & Format((wheel_end(np) - wheel_start(np)) + 1, "") & ColSep
                pString = pString & Format(wheel_revs(np), "") & ColSep
                pString = pString & Format(wheel_pause(np), "") & ColSep
                ' Distance in meters is revolutions times diameter times 3.1415, with 0.01
                ' converting centimeters to meters. For example, 100 revs at 11.43 cm gives 35.91.
                avg = wheel_revs(np) * WheelDiameterCm * 3.1415 * 0.01
                pString = pString & Format(avg, "#0.00") & ColSep
                slo1 = avg / ((wheel_end(np) - wheel_start(np)) + 1)
                pString = pString & Format(slo1, "#0.000") & ColSep
                ' The running speed divides by the non-pause samples only, floored at 1 so a bout
                ' made entirely of pauses does not divide by zero.
                nd = (wheel_end(np) - wheel_start(np)) + 1 - wheel_pause(np)
                If nd < 1 Then nd = 1
                slo1 = avg / nd
                pString = pString & Format(slo1, "#0.000") & ColSep
                ' The gaps to the previous and next bouts are in samples times SInt. The first
                ' bout's previous gap and the last bout's next gap are written as 0.
                If np > 0 Then
                    nd = wheel_start(np) - wheel_end(np - 1)
                Else
                    nd = 0
                End If
                pString = pString & Format(nd * ALVAREL.SInt, "#0.0")
                If np < nstart - 1 Then
                    avg = wheel_start(np + 1) - wheel_end(np)
                Else
                    avg = 0
                End If
                pString = pString & ColSep & Format(avg * ALVAREL.SInt, "#0.0")
                If ReadChannelCount = 0 Then
                    pString = pString + vbCrLf
                Else
                    di = wheel_start(np)
                    nf = wheel_end(np)
                    ' The end index is capped at Samples - 2, so the k + 1 read for the area stays
                    ' in range.
                    If nf >= ALVAREL.Samples - 1 Then nf = ALVAREL.Samples - 2
                    For ip = 1 To ReadChannelCount
                        tmx1 = -1.0E+36F
                        tmn1 = 1.0E+36F
                        sum = 0.0
                        sum2 = 0.0
                        ReadingAreaUnderCurve = 0.0F
                        ' A code ending in an underscore gets the animal number appended; any
                        ' other code names the same channel for every animal. A channel that is
                        ' not found leaves tm2 at 0, so its column shows 0.
                        If Mid(read_codes(ip), Len(read_codes(ip)), 1) = "_" Then
                            read_channels(ip) = GetChannelNumber(read_codes(ip) & Format(Animal, ""))
                        Else
                            read_channels(ip) = GetChannelNumber(read_codes(ip))
                        End If
                        tm2 = 0.0F
                        If Not read_channels(ip) < 0 Then
                            pinc = ALVAREL.SInt
                            For k = di To nf
                                tm2 = zData(read_channels(ip))(k)
                                sum += tm2
                                sum2 = sum2 + (CDbl(tm2) * CDbl(tm2))
                                If tm2 < tmn1 Then tmn1 = tm2
                                If tm2 > tmx1 Then tmx1 = tm2
                                If k < nf Then
                                    NextSample = zData(read_channels(ip))(k + 1)
                                    ' Trapezoid step, equal to (this + next) / 2 * SInt. Samples 2
                                    ' and 4 with SInt 1 add 3.
                                    ReadingAreaUnderCurve = ReadingAreaUnderCurve + tm2 * pinc + (NextSample - tm2) * pinc / 2.0F
                                End If
                            Next

                            Select Case read_types(ip)
                                Case "sd", "std_dev"
                                    ' The sum of squared deviations is computed as sum2 - sum²/n,
                                    ' clamped at zero against rounding, then divided by n - 1.
                                    ' Values 2 and 4 give sum 6 and sum2 20, so 20 - 18 = 2 and
                                    ' the result is sqrt(2), about 1.414.
                                    sum2 = sum2 - ((sum ^ 2) / (nf - di + 1))
                                    If sum2 < 0 Then sum2 = 0.0
                                    tm2 = Math.Sqrt(sum2 / (nf - di + 1 - 1))
                                Case "se", "std_err"
                                    sum2 = sum2 - ((sum ^ 2) / (nf - di + 1))
                                    If sum2 < 0.0 Then sum2 = 0.0
                                    tm2 = Math.Sqrt(sum2 / (nf - di + 1 - 1))
                                    ' The standard error is the standard deviation divided by
                                    ' sqrt(n).
                                    tm2 = tm2 / Math.Sqrt(nf - di + 1)
                                Case "range"
                                    tm2 = tmx1 - tmn1
                                Case "min"
                                    tm2 = tmn1
                                Case "max"
                                    tm2 = tmx1
                                Case "area_sec"
                                    tm2 = ReadingAreaUnderCurve
                                Case "area_min"
                                    tm2 = ReadingAreaUnderCurve / 60.0F
                                Case "area_hrs"
                                    tm2 = ReadingAreaUnderCurve / 3600.0F
                                ' Covers "mean" and any unrecognised type, since all of them get
                                ' the plain average.
                                Case Else
                                    tm2 = sum / (nf - di + 1)
                            End Select
                        End If
                        ' Once an area was requested, every read channel's area is added, whatever
                        ' that channel's own type.
                        If TotalArea >= 0 Then TotalArea += ReadingAreaUnderCurve

                        pString = pString + ColSep + Format(tm2, "")

                    Next
                    pString = pString + vbCrLf
                End If
                fString += pString
            Next

            ' This also returns empty when no bouts were found, because the total then stays zero.
            If TotalArea = 0.0F Then Return ""

            Return fString

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the number after the first space in the line is not above ProgramVersion.
    ''' It returns False when the line has no space or when the required version is higher.
    ''' </summary>
    Public Function Interpret_Minimum_Version(a As String) As Boolean
        Dim i As Integer
        Dim m As Single
        a = Trim(a)
        a = Replace(a, ControlChars.Tab, " ")
        a = Replace(a, " = ", " ")
        ' This is a single pass, so longer runs of spaces may remain; Val skips leading blanks, so
        ' the number is still read.
        a = Replace(a, "  ", " ")
        i = InStr(a, " ")
        If i < 1 Then Return False
        ' The six characters include the separating space, so at most five characters of the
        ' number are read. For example, "minimum_version = 2.5" becomes "minimum_version 2.5", and
        ' Val(" 2.5") gives 2.5.
        m = Val(Mid(a, i, 6))
        If ProgramVersion < m Then
            Return False
        End If
        Return True
    End Function


End Module
