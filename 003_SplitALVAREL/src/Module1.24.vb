' Handles correction commands on the sample data held in zData. Interpret_Correction reads a
' command line, works out a sample range, calls MakeUndo and passes the whole line to the handler
' chosen by its second word. Interpret_Baseline_Criterion is one of those handlers. It finds runs
' of samples where a criterion channel holds a given value and averages the active channel over
' each run. It then builds a baseline through those averages and subtracts it from the data, or
' scales the data by it, over the range. The code shares ALVAREL.Samples, ALVAREL.Active, zCursor
' and the progress bar, and GetBaseMean averages a short window of one channel.
Partial Public Module Module1


#Region "Interpret Event"

#Region "Noise Correction"

    ''' <summary>
    ''' Returns False when a channel number is negative or no section matches. Otherwise it changes
    ''' zData(ALVAREL.Active) over the range and returns True.
    ''' </summary>
    Function Interpret_Baseline_Criterion(ByVal a As String) As Boolean
        ' Optional Parameters
        ' from <starting sample> to <ending sample>
        ' criterion_channel <channel name>
        ' criterion_value <value>
        ' invert_when_done
        ' search_type (zenith, nadir, level)
        ' search_percent (part of each criterion section, 1 to 100)
        ' span <value> (0 subtracts the baseline, otherwise scales to the value)

        Dim interp(ALVAREL.Samples) As Single
        Dim channel As Integer = ALVAREL.Active
        Dim SearchType As String = ""
        Dim invert As Boolean = False
        Dim SpanValue As Single = 0
        Dim cName As String = ""

        Dim k, kLast, sp As Integer
        Dim start, finish, Length, ss, zz, degree As Integer

        Dim SectionStart() As Integer
        Dim SectionEnd() As Integer
        Dim k0 As Integer
        ' Stays 0 unless a criterion_channel keyword gives a channel name.
        Dim criterionChannel As Integer

        Dim sa As Single
        Dim c As Integer

        Dim FF, Z As Single
        Dim y0, y1, y2, y As Double
        Dim u As Double
        Dim done As Boolean
        Dim CriterionValue, PercentSearch As Single
        Dim keep As Boolean

        Dim curve() As Single
        Dim curveTime() As Integer

        a = Replace(a, vbTab, " ")
        ' After this, a form like "span = 5" reads "span 5", so each keyword is directly followed
        ' by its value token.
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        Dim b() As String
        b = Split(LCase(a), " ")

        Dim di0 As Integer = UBound(b)

        ' The padding lets a keyword in the last token still read b(k + 1), an empty slot, instead
        ' of going past the array.
        ReDim Preserve b(di0 * 2)

        Dim FromSample As Integer = -1
        Dim ToSample As Integer = -1

        ' The cursor range is used only when the text contains " selected" and a selection exists.
        ' Otherwise the from/to parameters are used, and -1 stands for not given.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            FromSample = zCursor.FromSample
            ToSample = zCursor.ToSample
        Else
            FromSample = GetStringParameterInteger(a, "from")
            ToSample = GetStringParameterInteger(a, "to")
        End If

        If FromSample < 0 Then FromSample = 0
        If ToSample < 0 Or ToSample >= ALVAREL.Samples Then ToSample = ALVAREL.Samples - 1

        ' Tokens 0 and 1 are the command words, so keyword parsing starts at token 2.
        For k = 2 To di0
            Select Case LCase(b(k))


                Case "criterion_channel"
                    k += 1
                    cName = b(k)
                    criterionChannel = GetChannelNumber(cName)

                Case "criterion_value"
                    k += 1
                    CriterionValue = GetValue(b(k), 0)


                Case "catmull_rom", "catmull_rom_spline"
                    keep = True
                Case "walk_ainteger"
                    keep = False


                Case "invert_when_done"
                    invert = True


                Case "extrapolate_left", "extrap_left"
                Case "extrapolate_right", "extrap_right"

                Case "temporary", "temporary_only", "temp", "copy_only", "copy"

                Case "extrapolate_none"
                Case "interpolate"

                Case "search_type"
                    k += 1
                    SearchType = LCase(b(k))

                Case "search_percent"
                    k += 1
                    PercentSearch = Val(b(k))

                Case "degree", "max_degree", "maxdegree"
                    k += 1

                    degree = Val(b(k))
                    If degree < 1 Then degree = 1
                    If degree > 5 Then degree = 5


                Case "span_value", "span"
                    k += 1

                    ' Reusing a is harmless here because b is already split, and a is cleared
                    ' before it is used again.
                    a = b(k)
                    a = ScanForRemarksParameter(a)
                    a = ScanForParameter(a)


                    ' Get the value
                    SpanValue = GetValue(a, 0)

            End Select
        Next


        If channel < 0 Or criterionChannel < 0 Then
            Return False
        End If


        ' c codes the window mode: -1 zenith, 0 nadir, 1 level, and 2 (any other or no
        ' search_type) averages the whole section.
        Select Case LCase(SearchType)

            Case "zenith"
                c = -1

            Case "nadir"

                c = 0

            Case "level", "most_level"
                c = 1


            Case Else
                c = 2

        End Select


        If PercentSearch > 100 Then PercentSearch = 100
        ' When search_percent is missing it is 0, which becomes 1 percent.
        If PercentSearch < 1 Then PercentSearch = 1


        ' Scan sections that meet criterion

        ReDim SectionStart(ALVAREL.Samples \ 2)
        ReDim SectionEnd(ALVAREL.Samples \ 2)

        InitProgressBar()

        k0 = 0
        kLast = 0
        sp = 0
        ss = 0

        ' Example: criterion samples 0,1,1,1,0 with value 1 give start 1, and the end search stops
        ' at sample 4. SectionEnd is then 3, and the next search begins at 5.
        While kLast < ALVAREL.Samples - 1

            ' Find the start of the next section holding the criterion value
            done = False
            ' The search starts at kLast + 1, so sample 0 is never tested as a section start. Each
            ' section also uses at least two samples, which keeps ss within the Samples \ 2 bounds
            ' of SectionStart and SectionEnd.
            For k = kLast + 1 To ALVAREL.Samples - 1
                If zData(criterionChannel)(k) = CriterionValue Then done = True
                If done Then Exit For
            Next
            If Not done Then
                Exit While
            End If

            ss += 1
            k0 = k
            SectionStart(ss) = k0

            ' Find the end of the section
            done = False
            For k = k0 + 1 To ALVAREL.Samples - 1
                ' The end index is the first sample that no longer holds the criterion value, or
                ' the last sample. The section ends before that first sample, and the next search
                ' starts after it.
                If Not (zData(criterionChannel)(k) = CriterionValue) Or k = ALVAREL.Samples - 1 Then done = True
                If done Then Exit For
            Next
            ' If no end is found, drop the section AND STOP!
            If Not done Then
                ' A match at the very last sample has no later sample to end it, so that section
                ' is dropped.
                ss -= 1
                Exit While
            End If

            kLast = k

            ' The section includes kLast only when the scan stopped at the last sample while it
            ' still matched.
            SectionEnd(ss) = If(zData(criterionChannel)(kLast) = CriterionValue, kLast, kLast - 1)


            UpdateProgressBar(100.0# * (kLast / ALVAREL.Samples))
        End While

        InitProgressBar()

        If ss < 1 Then
            HideProgressBar()
            Return False
        End If

        If ss < 5 Then
            ' Too few sections for a spline
            If keep Then
                degree = 1
                keep = False
            End If
        End If


        ' Find baseline equation OK!

        ReDim curve(ss + 2)
        ReDim curveTime(ss + 2)


        a = ""


        For k = 1 To ss

            ' Example: a 20-sample section with search_percent 25 gives a 5-sample window.
            Length = (SectionEnd(k) - SectionStart(k) + 1) * (PercentSearch / 100)

            If Length < 1 Then Length = 1


            If FF < 1 Then FF = 1

            start = SectionStart(k)
            finish = SectionEnd(k)

            ' Adjust search regions according to search_type
            If c < 2 Then
                ' search_type zenith, nadir, level EXACT!
                Select Case c
                    Case -1
                        start = FindZenithSection1(channel, start, finish + 1, Length)
                    Case 0
                        start = FindNadirSection1(channel, start, finish + 1, Length)
                    Case 1
                        start = FindLevelSection1(channel, start, finish + 1, Length)

                End Select
                ' The helper returns the start of a Length-sample window inside the section, and
                ' the window ends Length - 1 samples later.
                finish = start + Length - 1
            End If


            sa = 0
            For zz = start To finish
                sa += zData(channel)(zz)
            Next
            sa /= (finish - start + 1)

            curve(k) = sa
            ' The mean is placed at the window midpoint. Example: start 10 and finish 15 give 10 +
            ' 5 \ 2 = 12.
            curveTime(k) = start + (finish - start) \ 2

            UpdateProgressBar(100.0# * (k / ss))

        Next

        InitProgressBar()


        ReDim interp(ALVAREL.Samples)

        Dim k00 As Integer
        Dim x0 As Integer
        Dim x1 As Integer

        ' Catmull-Rom spline between the section means
        For k = 2 To ss - 2

            y0 = curve(k - 1)
            y1 = curve(k)
            y2 = curve(k + 1)
            y = curve(k + 2)

            x0 = curveTime(k)
            x1 = curveTime(k + 1)

            u = 0
            Do
                FF = curveTime(k) + u * (x1 - x0)
                ' This is the Catmull-Rom cubic on four neighbouring section means. It gives y1 at
                ' u = 0 and y2 at u = 1, so the curve passes through each mean at its midpoint.
                Z = 0.5 * (2 * y1 + (-y0 + y2) * u + (2 * y0 - 5 * y1 + 4 * y2 - y) * u ^ 2 + (-y0 + 3 * y1 - 3 * y2 + y) * u ^ 3)
                ' FF is a Single, so using it as an index rounds it to the nearest sample.
                If FF < ALVAREL.Samples Then interp(FF) = Z
                u += 0.0001
            Loop Until u > 1

            UpdateProgressBar(100.0# * (k / ss))
        Next

        ' Continue the last spline segment

        u = 1
        ' Uses the values left from the last spline segment and runs u from 1 to 2, carrying that
        ' cubic past curveTime(ss - 1).
        Do
            FF = x0 + u * (x1 - x0)
            Z = 0.5 * (2 * y1 + (-y0 + y2) * u + (2 * y0 - 5 * y1 + 4 * y2 - y) * u ^ 2 + (-y0 + 3 * y1 - 3 * y2 + y) * u ^ 3)
            If FF < ALVAREL.Samples Then interp(FF) = Z
            u += 0.0001
        Loop Until u > 2

        ' Linear between the first two section means
        k00 = curveTime(2) - curveTime(1)
        ' The first two means are joined by a straight line. Example: means 2 and 4 at times 10
        ' and 20 give slope 0.2, so sample 15 gets 3.
        u = (curve(2) - curve(1)) / k00
        For k = curveTime(1) To curveTime(2) - 1
            FF = curve(1) + (k - curveTime(1)) * u
            interp(k) = FF
        Next


        ' extrapolate on the far left
        For k = 0 To curveTime(1)
            interp(k) = curve(1)
        Next

        'number of samples in second to last to final region
        k00 = curveTime(ss) - curveTime(ss - 1)
        u = (curve(ss) - curve(ss - 1)) / k00
        ' These writes come after the spline, so they replace anything the spline put between the
        ' last two midpoints.
        For k = curveTime(ss - 1) To curveTime(ss) - 1
            ' linear slope
            FF = curve(ss - 1) + (k - curveTime(ss - 1)) * u
            interp(k) = FF
        Next

        ' extrapolate on the far right
        For k = curveTime(ss) To ALVAREL.Samples - 1
            interp(k) = curve(ss)
        Next


        ' Perform correction

        Select Case SpanValue
            Case 0
                ' A span of 0 subtracts the baseline. Only this mode applies invert_when_done.
                For k = FromSample To ToSample
                    zData(channel)(k) -= interp(k)
                Next
                If invert Then
                    For k = FromSample To ToSample
                        zData(channel)(k) *= -1
                    Next
                End If

            Case Else

                For k = FromSample To ToSample

                    ' Scaling makes a sample that equals the baseline take the span value.
                    ' Example: baseline 50, span 100 and sample 45 give 90.
                    zData(channel)(k) *= (SpanValue / interp(k))
                Next

        End Select


        HideProgressBar()


        Return True

    End Function


    ''' <summary>
    ''' Returns the chosen handler's result, or False with ALVAREL.ErrorString set when the second
    ''' word is unknown. The handler gets the normalised line and parses its own parameters.
    ''' </summary>
    Function Interpret_Correction(ByVal a As String) As Boolean

        Dim FromSample, ToSample As Integer

        a = Replace(a, vbTab, " ")

        a = Replace(a, "  ", " ")
        ' Two passes turn a run of up to four spaces into one.
        a = Replace(a, "  ", " ")

        Dim b() As String
        b = Split(a, " ")
        Dim di0 As Integer = UBound(b)
        ' With a single token the padding makes b(1) exist as an empty slot, so the command falls
        ' through to Case Else instead of failing on the index.
        ReDim Preserve b(di0 * 2 + 1)

        FromSample = -1
        ToSample = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            FromSample = zCursor.FromSample
            ToSample = zCursor.ToSample
        Else
            FromSample = GetStringParameterInteger(a, "from")
            ToSample = GetStringParameterInteger(a, "to")
        End If

        If FromSample < 0 Then FromSample = 0
        If ToSample < 0 Or ToSample >= ALVAREL.Samples Then ToSample = ALVAREL.Samples - 1

        ' This runs before dispatch, so it happens once for every command, including unknown ones.
        MakeUndo()


        ' The split keeps the original case, so only the command word is lowercased for matching.
        Select Case LCase(b(1))

            Case "baseline_criterion_channel"
                Return Interpret_Baseline_Criterion(a)

            Case "bool", "boolean"
                Return Interpret_Boolean(a)


            Case "dezero", "de_zero"

                Return Interpret_Dezero(a)

            Case "destep"
                Return Interpret_DeStep(a)

            Case "count_rollover"
                Return Interpret_Rollover(a)

            Case "despike"
                Return Interpret_Despike(a)

            Case "summation_rollover"
                ' Both rollover keywords reach the same handler, which gets the full line.
                Return Interpret_Rollover(a)


            Case "smooth", "smooth_boxcar", "smooth_nearest_neighbor"
                Return Interpret_Smooth(a)

            Case "smooth_polynomial"
                Return Interpret_Smooth_Polynomial(a)

            Case "smooth_triangular"
                Return Interpret_Smooth_Triangular(a)

            Case "lag", "left_shift", "shift_left"
                Return Interpret_Lag(a)

            Case "zero_channel", "zero_correction"
                Return Interpret_Zero_Channel(a)

            Case "span_channel", "span_correction"
                Return Interpret_Span_Channel(a)

            Case Else

                ALVAREL.ErrorString = "Correction command " & b(1) & " not found/yet implemented in this version"


        End Select
        Return False
    End Function

    ''' <summary>
    ''' Averages Number + 1 samples from sample forward when Number is positive, or backward when it
    ''' is negative, stopping at either end of the data.
    ''' </summary>
    Function GetBaseMean(ByVal Channel As Integer, ByVal sample As Integer, ByVal Number As Integer) As Single
        Dim avg As Double = 0
        Dim k As Integer
        Dim c As Integer = 0

        If sample < 0 Then sample = 0
        ' Clamping keeps the first sample in range, so c is at least 1 whenever Samples is at
        ' least 1.
        If sample > ALVAREL.Samples - 1 Then sample = ALVAREL.Samples - 1

        Select Case Number

            Case Is > 0
                ' Example: sample 10 and Number 3 average samples 10 through 13, which is four
                ' values.
                For k = sample To sample + Number
                    If k > ALVAREL.Samples - 1 Then Exit For
                    avg += zData(Channel)(k)
                    c += 1
                Next

            Case Is < 0
                For k = sample To sample + Number Step -1
                    If k < 0 Then Exit For
                    avg += zData(Channel)(k)
                    c += 1
                Next

            Case Else
                ' A Number of 0 returns the single sample.
                avg += zData(Channel)(sample)
                c += 1

        End Select

        Return (avg / c)

    End Function

#End Region


#End Region


End Module
