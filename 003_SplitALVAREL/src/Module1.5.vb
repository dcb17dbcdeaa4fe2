Imports System.IO
Imports System.Windows.Forms
Imports System.Math
Imports System.Runtime.InteropServices

Partial Module Module1

    Public Function GetSampleDateAndTime(ByVal sample As Integer, Optional ByVal MyFormat As Integer = 5, Optional ByVal Delimiter As String = vbTab) As String
        Dim dat As Date = ALVAREL.EndDate
        Dim ret As Date
        Dim ss As String
        Dim ipos As Integer
        ' The last sample (Samples - 1) falls at EndDate, and each earlier sample is SInt seconds
        ' before the one after it. Example: Samples 100, SInt 2 and sample 0 give 198 seconds
        ' before EndDate.
        Dim secs As Double = ALVAREL.SInt * (ALVAREL.Samples - 1 - sample)
        ret = DateAdd("s", -secs, dat) ' The date and time of ThisSample
        ' In these patterns "/" and ":" are replaced by the current culture's date and time
        ' separators. Unknown MyFormat values fall through to the format 5 layout.
        Select Case MyFormat
            Case 1
                'MM/dd/yyyy HH:mm:ss -> MM/dd/yyyy<tab>HH:mm:ss
                ss = Format(ret, "MM/dd/yyyy HH:mm:ss")
                ipos = InStr(ss, " ")
                ' An empty Delimiter falls back to a tab. The split is at the first space, between
                ' date and time.
                If Delimiter = "" Then Delimiter = vbTab
                ss = Left(ss, ipos - 1) + Delimiter + Mid(ss, ipos + 1, Len(ss))
                Return ss
            Case 2
                'HH:mm:ss
                Return Format(ret, "HH:mm:ss")
            Case 3
                'MM/dd/yyyy HH:mm:ss
                Return Format(ret, "MM/dd/yyyy HH:mm:ss")
            Case 4
                'MM/dd/yyyy
                Return Format(ret, "MM/dd/yyyy")
            Case 5
                'yyyy/MM/dd HH:mm:ss
                Return Format(ret, "yyyy/MM/dd HH:mm:ss")
            Case 6
                'yyyy/MM/dd
                Return Format(ret, "yyyy/MM/dd")
            Case 7
                'yyyy/MM/dd HH:mm:ss -> yyyy/MM/dd<tab>HH:mm:ss
                ss = Format(ret, "yyyy/MM/dd HH:mm:ss")
                ipos = InStr(ss, " ")
                If Delimiter = "" Then Delimiter = vbTab
                ss = Left(ss, ipos - 1) + Delimiter + Mid(ss, ipos + 1, Len(ss))
                Return ss
        End Select
        'yyyy/MM/dd HH:mm:ss
        Return Format(ret, "yyyy/MM/dd HH:mm:ss") ' Date and Time of ThisSample
    End Function

    Public Function GetMonthName(ByVal zMonth As Integer) As String
        Select Case zMonth
            ' Values below 2, including 0 and negatives, give January, and values above 11 give
            ' December, so no input raises an error.
            Case Is < 2
                Return "January"
            Case 2
                Return "February"
            Case 3
                Return "March"
            Case 4
                Return "April"
            Case 5
                Return "May"
            Case 6
                Return "June"
            Case 7
                Return "July"
            Case 8
                Return "August"
            Case 9
                Return "September"
            Case 10
                Return "October"
            Case 11
                Return "November"
            Case Else
                Return "December"
        End Select
    End Function

    Public Function HoursSinceNewYear() As Double
        Dim zDate As String
        Dim s1 As Date
        Dim e1 As Date

        'Make Current Date String
        zDate = GetMonthName(ALVAREL.Month) + " " + Format(ALVAREL.Day, "") + ", " + Format(ALVAREL.Year, "")
        zDate += " " + Format(ALVAREL.Hour, "") + ":" + Format(ALVAREL.Minute, "") + ":" + Format(ALVAREL.Second, "")

        ' CDate parses the built string under the current culture, so whether it parses depends on
        ' that culture. The year start below is DateSerial(Year, 1, 0), which is December 31 of
        ' the previous year. So a clock of midnight on January 1 gives 24, not 0.
        If IsDate(zDate) Then
            'convert date string to date
            s1 = CDate(zDate)
            'Calculate Beginning of Current Year
            e1 = DateSerial(Year(s1), 1, 0)
            'Calculate Hours between Current Year BEGINNING AND DATE IN QUESTION
            HoursSinceNewYear = DateDiff(DateInterval.Hour, e1, s1, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        Else
            ' 10000 is returned when the ALVAREL fields do not form a parseable date.
            ' StuffStatsGeneric builds its day counts from this value without checking it.
            Return 10000
        End If
    End Function

    Public Function GetCursorTime(ByVal CursorPos As Integer) As String
        Dim zDate As String
        Dim s1 As Date
        Dim s2 As Date
        Dim zTime As String
        Dim ipos As Integer
        Dim TimeType As Double
        Dim secs As Double

        'Make Current Date String
        zDate = GetMonthName(ALVAREL.Month) + " " + Format(ALVAREL.Day, "") + ", " + Format(ALVAREL.Year, "")
        zDate += " " + Format(ALVAREL.Hour, "") + ":" + Format(ALVAREL.Minute, "") + ":" + Format(ALVAREL.Second, "")

        If IsDate(zDate) Then
            'convert date string to date
            s1 = CDate(zDate)

            ' Time is measured back from the ALVAREL clock. A CursorPos equal to Samples gives that
            ' time itself, and each step lower is SInt seconds earlier.
            ipos = ALVAREL.Samples - CursorPos
            secs = -1 * (ipos * ALVAREL.SInt)
            s2 = DateAdd("s", secs, s1)
            zDate = Format(s2, "Long Time")
            ' The culture's long-time pattern may carry an AM/PM designator. "pm" found after the
            ' first character marks an afternoon time, which is moved to the 24-hour clock below.
            If InStr(LCase(zDate), "pm") > 1 Then 'MIDNIGHT TO NOON=0;NOON TO MIDNIGHT=12
                TimeType = 12
            Else
                TimeType = 0
            End If
            ' Dropping everything from the first space on removes the designator.
            ipos = InStr(zDate, " ")
            If ipos > 0 Then
                zDate = Trim$(Mid(zDate, 1, ipos))
            End If
            ipos = InStr(zDate, ":")
            ' A single-digit hour puts the first colon at position 2. The "0" makes the hour two
            ' characters, so Left(zDate, 2) and Mid(zDate, 1, 2) act on the whole hour. Example:
            ' "3:15:00" becomes "03:15:00", and "15:15:00" for a PM time.
            If ipos < 3 Then
                zDate = "0" + zDate
            End If
            If TimeType > 0 Or InStr(LCase(Format(s2, "Long Time")), "am") > 1 Then
                Dim NewHour As Single
                NewHour = (Val(Left(zDate, 2)) Mod 12) + TimeType
                Mid(zDate, 1, 2) = Format(NewHour, "00")
            End If
            Return zDate
        Else
            Return "---"
        End If
    End Function

    Public Sub TimeStuff(ByRef zDate As String, ByRef zTime As String)
        ' Under On Error Resume Next, an invalid date from the ALVAREL fields does not raise an
        ' error. The Err.Number check below turns it into the placeholder.
        On Error Resume Next
        Dim zyear As Integer

        zyear = ALVAREL.Year
        ' Years below 1900 are taken as two-digit years; for example, 95 becomes 1995.
        If zyear < 1900 Then zyear = 1900 + zyear
        zDate = Str(DateSerial(zyear, ALVAREL.Month, ALVAREL.Day))
        If Err.Number <> 0 Then
            zDate = "??/??/????"
            Err.Clear()
        End If

        Dim zHour, xMin As String
        Dim zSec As String
        Dim yHour, yMin, ySec As Integer

        yHour = ALVAREL.Hour
        ' Each field is clamped into its clock range and padded to two digits. For example, hour 7
        ' becomes "07" and minute 75 becomes "59".
        If yHour < 0 Then yHour = 0
        If yHour > 23 Then yHour = 23
        zHour = Trim(Str(Int(yHour)))
        If Len(zHour) = 1 Then zHour = "0" + zHour

        yMin = ALVAREL.Minute
        If yMin < 0 Then yMin = 0
        If yMin > 59 Then yMin = 59
        xMin = Trim(Str(Int(yMin)))
        If Len(xMin) = 1 Then xMin = "0" + xMin

        ySec = ALVAREL.Second
        If ySec < 0 Then ySec = 0
        If ySec > 59 Then ySec = 59
        zSec = Trim(Str(Int(ySec)))
        If Len(zSec) = 1 Then zSec = "0" + zSec

        zTime = zHour + ":" + xMin + ":" + zSec
    End Sub

    Public Sub MakeUndo()
        ' Undo must already hold at least Samples elements. Only one channel is copied, and
        ' CanUndo is set only after the copy finishes.
        If Undo Is Nothing Then Exit Sub
        Dim zSampleNum, zChan As Integer

        'MAKE UNDO DATA FILE
        zChan = ALVAREL.Active
        If zChan <> ALVAREL.Target And ALVAREL.Target < ALVAREL.Samples Then zChan = ALVAREL.Target
        For zSampleNum = 0 To ALVAREL.Samples - 1
            Undo(zSampleNum) = zData(zChan)(zSampleNum) '*** ADDED 022103
        Next
        ALVAREL.CanUndo = True
    End Sub

    ''' <summary>
    ''' Finds the quietest stretch of Samples consecutive points between StartAt and EndAt, judged
    ''' by the smallest sum of squared deviations from its own mean. Its mean, SD and n are returned
    ''' in QS.
    ''' </summary>
    Public Sub GetLevelMean(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer, ByRef QS As zQuickStats, Optional ByVal Channel As Integer = -1)
        '** FINDS QUIESCENT LEVEL, DO NO LET LEVEL CROSS ABOVE THIS SAMPLE
        Dim SampleNum As Integer
        Dim zSampleNum As Integer
        Dim zNum As Integer
        Dim ZSum, zCumSS, BestMean As Double
        Dim zValue As Single
        Dim cSD As Single

        Dim localSS As Double = 1.0E+32
        Dim localSampleStartMeanAt As Integer = StartAt

        'MAKE SURE TARGET CHANNEL IS LEGAL
        If Channel < 0 Then Channel = ALVAREL.Active

        'TO SEARCH FROM LAST SAMPLE
        If EndAt >= ALVAREL.Samples Then EndAt = ALVAREL.Samples - 1

        ' When the range holds no more points than one window, the plain mean of the whole range
        ' is returned with SD 0. An empty range (EndAt < StartAt) gives mean 0 and n 0.
        If EndAt - StartAt + 1 <= Samples Then
            zNum = 0
            ZSum = 0
            BestMean = 0
            For zSampleNum = StartAt To EndAt
                ZSum += zData(Channel)(zSampleNum) ' <- ADD TO RUNNING SUM
                zNum += 1 ' <- MAKE NUMBER OF SAMPLES IN SWEEP
            Next
            If zNum > 0 Then BestMean = ZSum / zNum
            QS.Mean = CSng(BestMean)
            QS.SD = 0.0!
            QS.n = zNum
            Exit Sub
        End If

        'SWEEP AND FIND BEST STARTING SAMPLE
        For SampleNum = StartAt To EndAt - Samples
            ' Each candidate is the window of Samples consecutive points starting at SampleNum.
            ' Example: StartAt 0, EndAt 99 and Samples 5 try starts 0 to 94, so the last window
            ' tried ends at 98.
            ZSum = 0
            zCumSS = 0
            For zSampleNum = SampleNum To SampleNum + (Samples - 1)
                zValue = zData(Channel)(zSampleNum)
                ZSum += zValue ' <- ADD TO RUNNING SUM
            Next
            ZSum /= Samples

            ' Deviations are taken about the mean from the first pass, so each window is read
            ' twice.
            For zSampleNum = SampleNum To SampleNum + (Samples - 1)
                zValue = zData(Channel)(zSampleNum)
                zCumSS += (zValue - ZSum) ^ 2 ' <- ADD TO SUM OF SQUARES
            Next

            ' Only a strictly smaller sum of squares replaces the best, so among equally quiet
            ' windows the earliest wins.
            If zCumSS < localSS Then ' <- IF THIS IS A BETTER SS, UPDATE OUTPUT
                localSS = zCumSS
                localSampleStartMeanAt = SampleNum
                BestMean = ZSum
                ' This is the sample standard deviation with n - 1 in the divisor. Example: 5
                ' points with a sum of squares of 8 give Sqrt(8 / 4) = 1.41.
                cSD = localSS / (Samples - 1)
                If cSD < 0 Then cSD = 0
                cSD = Sqrt(cSD)
            End If
        Next
        QS.Mean = CSng(BestMean)
        QS.SD = cSD
        QS.n = Samples
    End Sub

    Public Function tProb(ByVal t As Single, ByVal dfn As Integer) As Single
        Dim a As Single = dfn / 2#
        Dim b As Single = 0.5
        ' This is the two-tailed p-value of Student's t with dfn degrees of freedom, computed as
        ' I_x(dfn/2, 1/2) with x = dfn / (dfn + t^2). The sign of t does not matter. t = 0 gives
        ' 1, and large |t| tends to 0; for example, dfn 10 and t 2.228 give about 0.05.
        Dim x As Single = dfn / (dfn + t ^ 2)
        Return BetaI(a, b, x)
    End Function

    Public Function BetaI(ByVal a As Single, ByVal b As Single, ByVal x As Single) As Single
        'University of Oregen, computational statistics
        'http://www-class.uoregon.edu/ClassDyn/ClaSS/Statistics.html
        'This function returns the incomplete beta function Ix(a,b & that was 
        'said to have "...proved useful in my experience, as well as in the 
        'experience of naive students." 
        '
        'Press et.al. have a numerical recipe that exploits symmetry to decide 
        'which of two methods of calculation will provide most rapid convergence. 
        'This adds an unneeded "If" statement, and this also uses the fact that 
        'exp(z) = 1/exp(-z) to simplify their formula. According to Press et al.,
        '"The incomplete beta function is (we think) one of the two or three most 
        'important special functions in mathematical physics." so why not make 
        'it fool proof? 
        '

        Dim bt As Double
        ' An x outside 0 to 1 returns -1 rather than raising an error, so callers must test for
        ' it.
        If x < 0 Or x > 1 Then
            Return -1
        End If

        ' At the ends bt is 0, so the result is exactly 0 for x = 0 and exactly 1 for x = 1.
        If x = 0 Or x = 1 Then
            bt = 0.0
        Else
            ' The gamma terms are combined as logarithms and exponentiated once, so large a or b
            ' do not overflow the separate gamma values.
            bt = Exp(GammaLN(a + b) - GammaLN(a) - GammaLN(b) + a * Log(x) + b * Log(1 - x))
        End If
        If x < (a + 1) / (a + b + 2) Then
            Return bt * BetaCF(a, b, x) / a
        Else
            Return 1.0 - bt * BetaCF(b, a, 1 - x) / b
        End If
    End Function

    ''' <summary>
    ''' The formula needs xx &gt; 0; at xx = 0 it divides by zero.
    ''' </summary>
    Public Function GammaLN(ByVal xx As Single) As Double
        'University of Oregen, computational statistics
        'http://www-class.uoregon.edu/ClassDyn/ClaSS/Statistics.html
        '
        'input   xx           value to evaluate ln Gamma(xx)
        'returns ln(gamma(z)  using Lanczos (1964) approximation
        '
        Dim j As Integer
        Dim X As Double, Y As Double, Tmp As Double, ser As Double
        Dim cof(6) As Double
        cof(0) = 76.1800917294715
        cof(1) = -86.5053203294168
        cof(2) = 24.0140982408309
        cof(3) = -1.23173957245016
        cof(4) = 0.00120865097386618
        cof(5) = -0.000005395239384953

        X = xx
        Y = xx
        Tmp = Y + 5.5
        Tmp -= (Y + 0.5) * Log(Tmp)
        ser = 1.00000000019002
        j = 0
        ' There are six series terms, at xx + 1 through xx + 6, one for each of cof(0) to cof(5).
        ' The coefficients and the constants must stay together exactly as listed.
        Do
            X += 1
            ser += cof(j) / X
            j += 1
        Loop While j <= 5

        GammaLN = -Tmp + Log(2.506628274631 * ser / Y)
        cof = Nothing
    End Function

    Public Function BetaCF(ByVal a As Single, ByVal b As Single, ByVal x As Single) As Double
        'University of Oregen, computational statistics
        'http://www-class.uoregon.edu/ClassDyn/ClaSS/Statistics.html
        'modified Lentz's method which was described in "Numerical Recipes In C"
        'by Press, SA Teukolsky, WT Vetterling and BP Flannery, Cambridge University 
        'Press 1992. ISBN 0 52143108 5 (CD-ROM). 
        Dim MAXIT As Integer = 100
        Dim EPS As Double = 3.0E-07
        Dim FPMIN As Double = 1.0E-30

        Dim qab As Double, qap As Double, qam As Double
        Dim h As Double, aa As Double, del As Double, d As Double, c As Double
        Dim m As Integer, M2 As Double

        qab = a + b
        qap = a + 1
        qam = a - 1
        c = 1.0
        d = 1.0 - qab * x / qap
        If Abs(d) < FPMIN Then
            d = FPMIN
        End If
        d = 1.0 / d
        h = d
        ' Each pass applies the even and then the odd step of the continued fraction. FPMIN
        ' replaces any near-zero d or c, so the divisions never hit zero.
        For m = 1 To MAXIT
            M2 = 2 * m
            aa = m * (b - m) * x / ((qam + M2) * (a + M2))
            d = 1.0 + aa * d
            If Abs(d) < FPMIN Then
                d = FPMIN
            End If
            c = 1.0 + aa / c
            If Abs(c) < FPMIN Then
                c = FPMIN
            End If
            d = 1.0 / d
            h = h * d * c
            aa = -(a + m) * (qab + m) * x / ((a + M2) * (qap + M2))
            d = 1.0 + aa * d
            If Abs(d) < FPMIN Then
                d = FPMIN
            End If
            c = 1.0 + aa / c
            If Abs(c) < FPMIN Then
                c = FPMIN
            End If
            d = 1.0 / d
            del = d * c
            h *= del
            ' The loop stops when a step changes h by a factor within EPS of 1. If MAXIT passes
            ' run without that, the last h is returned with no error.
            If Abs(del - 1.0) < EPS Then
                Exit For
            End If
        Next
        Return h
    End Function

    Public Function Savitzky_Golay_Diff_Coeff(ByVal RelativeSample As Integer, ByVal WindowWidth As Integer) As Double
        'if you had a five point window this would calculate the coefficient for the first derivititive
        'of the center point
        'is called from: Macro_Function_Grok5, Macro_Function_Grok6, Macro_Function_Grok7, 
        'Do_Savitsky_Golay_Diff, Macro_Function_Grok11, Do_Savitsky_Golay_Smooth
        '
        'Subtitle: PURPOSE OF THIS FUNCTION
        'The Savitzky-Golay algorithm smooths noisy data by 
        'replacing each y-value with that calculated from a polynomial that
        'is fit to the data in a window around the y-value.
        'For more information run a net search in "Savitzky-Golay Convolution"
        'That evaluates the polynomial at the y-data-point as well as the derivitives of the y-data-point
        'this function calculates the derivitive coeffecients if it sees WindowWidth in terms
        'of the relative sample number
        'dxl:of the point of interest by 
        'calling this functions for smoothing the data
        'if you where interested in the derivitives of the data at all points in the window
        'you could evaluate this function by the same method

        Dim WidthAsDouble As Double
        Dim RelativeSampleAsDouble As Double
        WidthAsDouble = WindowWidth
        RelativeSampleAsDouble = RelativeSample
        Dim CoeffValue As Double

        ' The coefficients are odd in RelativeSample: p and -p give opposite signs and the centre
        ' gives 0. They are per sample step, with no division by SInt. Example for WindowWidth 5,
        ' p = -2 to 2: 1/12, -8/12, 0, 8/12, -1/12.
        CoeffValue = ((5 * (3 * WidthAsDouble ^ 4 - 18 * WidthAsDouble ^ 2 + 31) * RelativeSampleAsDouble) - (28 * (3 * WidthAsDouble ^ 2 - 7) * (RelativeSampleAsDouble ^ 3)))
        ' This divisor is zero for WindowWidth 1, 2 and 3. The callers shown reject windows below
        ' 5.
        CoeffValue = CoeffValue / (WidthAsDouble * (WidthAsDouble ^ 2 - 1) * (3 * WidthAsDouble ^ 4 - 39 * WidthAsDouble ^ 2 + 108) / 15)
        Return CoeffValue
    End Function

    Public Function Savitzky_Golay_Smooth_Coeff(ByVal RelativeSample As Integer, ByVal WindowWidth As Integer) As Double
        'if you had a five point window this would calculate the coefficient for the first derivititive 
        'of the center point
        'REF:Savitzky-Golay Convolution 
        'Subtitle: PURPOSE OF THIS FUNCTION
        'The Savitzky-Golay algorithm smooths noisy data by 
        'replacing each y-value with that calculated from a polynomial that
        'is fit to the data in a window around the y-value.
        'dxl:of the point of interest by 

        Dim WidthAsDouble As Double ' THIS IS SO I CAN USE VARTYPE OPERATIONS ON THE SAMPLE NUMBER
        Dim RelativeSampleAsDouble As Double
        WidthAsDouble = WindowWidth
        RelativeSampleAsDouble = RelativeSample
        Dim CoeffValue As Double

        CoeffValue = ((3 * WidthAsDouble ^ 2 - 7 - 20 * RelativeSampleAsDouble ^ 2) / 4)
        ' Example for WindowWidth 5: the weights are -3, 12, 17, 12, -3 over 35. They sum to 1, so
        ' a constant signal passes unchanged. The divisor is zero for width 2.
        CoeffValue = CoeffValue / (WidthAsDouble * (WidthAsDouble ^ 2 - 4) / 3)
        Return CoeffValue
    End Function

    ''' <summary>
    ''' Fills 18 consecutive StatsStuff entries starting at Generix, growing the array if needed.
    ''' StatsStuff must already be allocated for UBound to work. zEnd = 0 means the last sample, so
    ''' a range ending at sample 0 cannot be requested. Always returns True.
    ''' </summary>
    Public Function StuffStatsGeneric(ByVal Generix As Integer, Optional ByVal zStart As Integer = 0, Optional ByVal zEnd As Integer = 0) As Boolean
        'Use zStart=0 AND zEnd=0 unless you know what you are doing

        If zEnd = 0 Then zEnd = ALVAREL.Samples - 1

        If UBound(StatsStuff) < (Generix + 17) Then ReDim Preserve StatsStuff(Generix + 17)
        StatsStuff(Generix).Description = "StartSample" : StatsStuff(Generix + 1).Description = "EndSample"
        StatsStuff(Generix + 2).Description = "StartSecs" : StatsStuff(Generix + 3).Description = "EndSecs"
        StatsStuff(Generix + 4).Description = "StartTime" : StatsStuff(Generix + 5).Description = "EndTime"
        StatsStuff(Generix + 6).Description = "StartDate" : StatsStuff(Generix + 7).Description = "EndDate"
        StatsStuff(Generix + 8).Description = "StartDate_Time" : StatsStuff(Generix + 9).Description = "EndDate_Time"
        StatsStuff(Generix + 10).Description = "StartDaysJan01" : StatsStuff(Generix + 11).Description = "EndDaysJan01"
        StatsStuff(Generix + 12).Description = "FileName" : StatsStuff(Generix + 13).Description = "FileStartDate"
        StatsStuff(Generix + 14).Description = "FileStartTime" : StatsStuff(Generix + 15).Description = "FileEndDate"
        StatsStuff(Generix + 16).Description = "FileEndTime"
        StatsStuff(Generix + 17).Description = "Operator"

        StatsStuff(Generix).NumValue = zStart : StatsStuff(Generix + 1).NumValue = zEnd
        ' Seconds are counted from sample 0. Example: SInt 0.5 and zEnd 99 give 49.5.
        StatsStuff(Generix + 2).NumValue = zStart * ALVAREL.SInt : StatsStuff(Generix + 3).NumValue = zEnd * ALVAREL.SInt
        StatsStuff(Generix + 4).StringValue = GetSampleDateAndTime(zStart, 2) : StatsStuff(Generix + 5).StringValue = GetSampleDateAndTime(zEnd, 2)
        StatsStuff(Generix + 6).StringValue = GetSampleDateAndTime(zStart, 6) : StatsStuff(Generix + 7).StringValue = GetSampleDateAndTime(zEnd, 6)
        StatsStuff(Generix + 8).StringValue = GetSampleDateAndTime(zStart, 5) : StatsStuff(Generix + 9).StringValue = GetSampleDateAndTime(zEnd, 5)
        ' The ALVAREL clock is taken as the time of the last sample, and the span back to zStart is
        ' subtracted. Example: Samples 3601, SInt 1 and zStart 0 subtract one hour before dividing
        ' by 24 to get days. Str puts a leading space before a positive number.
        StatsStuff(Generix + 10).StringValue = Str((HoursSinceNewYear() - (((ALVAREL.Samples - 1) - zStart) * ALVAREL.SInt) / 3600) / 24)
        StatsStuff(Generix + 11).StringValue = Str((HoursSinceNewYear() - (((ALVAREL.Samples - 1) - zEnd) * ALVAREL.SInt) / 3600) / 24)
        StatsStuff(Generix + 12).StringValue = ALVAREL.FileName
        StatsStuff(Generix + 13).StringValue = GetSampleDateAndTime(0, 6) : StatsStuff(Generix + 14).StringValue = GetSampleDateAndTime(0, 2)
        StatsStuff(Generix + 15).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 6) : StatsStuff(Generix + 16).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 2)
        StatsStuff(Generix + 17).StringValue = ALVAREL.zOperator
        Return True
    End Function

    Public Function Do_Savitsky_Golay_Diff(ByVal ChanNum As Integer, ByVal Window As Integer) As Boolean
        'this function is called by:Macro_Function_Grok5, Macro_Function_Grok6, Macro_Function_Grok7
        'because I was too lazy to add the 3point and 5 point autosmooth 
        '
        'the function: Savitzky_Golay_Diff_Coeff 
        'is called from: Macro_Function_Grok5, Macro_Function_Grok6, Macro_Function_Grok7, 
        'Do_Savitsky_Golay_Diff, Macro_Function_Grok11, Do_Savitsky_Golay_Smooth
        '
        'DOES THE SAVITZKY GOLAY DIFFERENTIAL ON A CHANNEL
        'WITH A ODD SMOOTHING WINDOW GREATER THAN 1.
        'Window is the number of points to be smoothed 
        'if the first and last few data points have to smoothed bye evaluating
        'the points that would have addes, but do not exist (this is called padding)
        'that is far before the first data point in the smoothing window
        'and far after the last data point in the smoothing window

        Dim zWindow As Integer
        Dim SavitzFactor As Double 'STORE THE RESULT OF THE CONVOLUTION
        Dim CoeffFactor As Double  'Product of the convolution factor and the data point it is convoluted with
        Dim p As Integer 'the number of points you have to look back or forward in time to smooth 
        Dim WindowReference As Integer 'reference variable for z
        Dim Zptr As Integer 'used to smooth the first few data points so they do not look like nosie

        If Window < 5 Then Return False
        zWindow = 0

        ' The array has Window + 6 elements, so index Window, read by the convolution loop below,
        ' is in range and holds 0.
        Dim SavitzkyCoef(Window + 5) As Double
        'FILL ARRAY WITH FACTOR COEFFICIENTS SAV-GOLAY DIFF
        For p = ((1 - Window) / 2) To ((Window - 1) / 2)
            SavitzkyCoef(zWindow) = Savitzky_Golay_Diff_Coeff(p, Window)
            zWindow += 1
        Next

        Dim zDiff(ALVAREL.Samples) As Single ' = zNEW ARRAY
        Zptr = zWindow


        ' The inner loop runs to Zptr = Window, one index past the last filled coefficient. At the
        ' last reference point that makes p equal Samples, and the p < Samples test skips that
        ' read. SavitzkyCoef(Window) was never filled, so it stays 0 and adds nothing to any sum.
        For WindowReference = ((Window - 1) / 2) To (ALVAREL.Samples - 1 - ((Window - 1) / 2))
            SavitzFactor = 0
            For zWindow = 0 To Zptr
                '
                '**** SHIFTS DOWN SO THAT SERIES IS  CENTERED ABOUT MIDDLE
                'NOTE WINDOW IS ODD
                '
                p = WindowReference - ((Window - 1) \ 2) + zWindow
                If p < (ALVAREL.Samples) Then
                    CoeffFactor = zData(ChanNum)(p) * SavitzkyCoef(zWindow)
                    SavitzFactor += CoeffFactor
                End If
            Next
            zDiff(WindowReference) = SavitzFactor
        Next

        '****** NOW TACK ON FRONT AND END
        For WindowReference = 0 To (Window - 1) / 2 - 1
            zDiff(WindowReference) = zDiff((Window - 1) / 2)
        Next
        For WindowReference = (ALVAREL.Samples - CInt((Window - 1) / 2)) To (ALVAREL.Samples - 1)
            zDiff(WindowReference) = zDiff(ALVAREL.Samples - 1 - CInt((Window - 1) / 2))
        Next
        '

        '****** THEN SMOOTH CHANNEL
        For WindowReference = 0 To ALVAREL.Samples - 1
            ' The channel is overwritten in place and no undo copy is taken here. MakeUndo must
            ' run first if the change is to be reversible.
            zData(ChanNum)(WindowReference) = zDiff(WindowReference)
        Next

        'DISPOSE MEMORY USED BY LOCATION VARIABLES
        zDiff = Nothing
        SavitzkyCoef = Nothing

        Return True
    End Function

    Public Function Do_Savitsky_Golay_Smooth(ByVal ChanNum As Integer, ByVal Window As Integer) As Boolean
        '    the function:Savitzky_Golay_Smooth_Coeff 
        ' is called by:   Macro_Function_Grok13a, Do_Savitsky_Golay_Smooth,Macro_Function_Grok13 
        '
        'DOES THE SAVITZKY GOLAY SMOOTH ON A CHANNEL
        'WITH A ODD SMOOTHING WINDOW GREATER THAN 1.
        ' Window is the number of points to be smoothed
        'if the first and last few data points have to smoothed bye evaluating
        'the points that would have addes, but do not exist (this is called padding)
        'that is far before the first data point in the smoothing window
        'and far after the last data point in the smoothing window
        'rename to cascading triangular smooth it could be easily expanded
        'because I was too lazy to add the 3point and 5 point autosmooth


        Dim zWindow As Integer
        Dim SavitzFactor, CoeffFactor As Double 'CoeffFactor as double because test to see if out of zSavitzCoef because
        'not defined in lower 3 points 
        Dim p As Integer 'the number of points you have to look back or forward in time to smooth 
        Dim WindowsReference As Integer 'reference variable for z
        Dim Zptr As Integer 'used to smooth the first few data points so they do not look like nosie

        If Window < 5 Then Return False
        ' An even Window is raised to the next odd number, so 6 becomes 7 and the window centres
        ' on a sample.
        If (Window / 2) = (Window \ 2) Then Window += 1
        If ChanNum < 0 Or ChanNum > ALVAREL.Channels - 1 Then Return False 'MAKE SURE LEGAL CHANNEL
        zWindow = 0
        Dim SavitzkyCoef(Window) As Double
        'FILL ARRAY WITH FACTOR COEFFICIENTS SAV-GOLAY DIFF
        For p = ((1 - Window) / 2) To ((Window - 1) / 2)
            SavitzkyCoef(zWindow) = Savitzky_Golay_Smooth_Coeff(p, Window)
            zWindow += 1
        Next

        Dim zSmooth(ALVAREL.Samples) As Single '= zNEW ARRAY
        ' Zptr is the last filled index, so exactly Window coefficients are used and p stays
        ' within 0 to Samples - 1.
        Zptr = zWindow - 1

        For WindowsReference = ((Window - 1) / 2) To (ALVAREL.Samples - 1 - CInt((Window - 1) / 2))
            SavitzFactor = 0
            For zWindow = 0 To Zptr
                'PUT DATA IN ARRAY            USE MIDDLE EXTENT OF BUFF
                '**** SHIFTS DOWN SO THAT SERIES IS  CENTERED ABOUT MIDDLE
                'NOTE WINDOW IS ODD
                p = WindowsReference - ((Window - 1) \ 2) + zWindow
                CoeffFactor = zData(ChanNum)(p) * SavitzkyCoef(zWindow)
                SavitzFactor += CoeffFactor
            Next
            '*** SMOOTHED RESULT
            zSmooth(WindowsReference) = SavitzFactor
        Next

        '****** NOW TACK ON FRONT AND END
        For WindowsReference = 0 To (Window - 1) / 2 - 1
            ' The first and last (Window - 1) / 2 points have no full window, so they copy the
            ' nearest computed value. Example: with Window 7, points 0 to 2 take the value at
            ' point 3.
            zSmooth(WindowsReference) = zSmooth((Window - 1) / 2)
        Next
        For WindowsReference = (ALVAREL.Samples - CInt((Window - 1) / 2)) To (ALVAREL.Samples - 1)
            zSmooth(WindowsReference) = zSmooth(ALVAREL.Samples - 1 - CInt((Window - 1) / 2))
        Next
        '

        '****** THEN SMOOTH CHANNEL
        For WindowsReference = 0 To ALVAREL.Samples - 1
            ' The channel is overwritten in place and no undo copy is taken here. MakeUndo must
            ' run first if the change is to be reversible.
            zData(ChanNum)(WindowsReference) = zSmooth(WindowsReference)
        Next

        'DISPOSE MEMORY USED BY LOCATION VARIABLES
        zSmooth = Nothing
        SavitzkyCoef = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Replaces interior Rejectvalue() with linear interpolation
    ''' Replaces exterior Rejectvalue() with end values
    ''' </summary>
    Public Sub StitchChannel(ByRef Values() As Single, Optional ByVal noExtrapolation As Boolean = False, Optional ByVal RejectValue As Single = 0)
        ' A sample counts as rejected only when it exactly equals RejectValue, so with the default
        ' 0 every real zero reading is filled in too. An empty or all-rejected array is returned
        ' unchanged.
        Dim i0, i, iend, j As Integer
        Dim y, z0 As Single
        i0 = UBound(Values)
        'Find First Sample that is NOT Rejectvalue
        i = -1
        Do
            i += 1
            If i > i0 Then Exit Do
        Loop While Values(i) = RejectValue

        If i > i0 Then
            'All Reject
            Exit Sub
        End If
        'Go from Left to First Interpolation (i0+1)
        iend = i
        z0 = Values(iend)
        ' Leading rejected samples take the first valid value, and trailing ones later take the
        ' last valid value. With noExtrapolation, both keep RejectValue.
        If noExtrapolation = False Then
            'Take care of Extrapolation Left
            For j = 0 To iend
                Values(j) = z0
            Next
        End If

        Do
            'Go until you hit another valid sample or end
            'Fill in this Region Linearly
            Do
                i += 1
                If i > i0 Then Exit Do
            Loop While Values(i) = RejectValue
            If i > i0 Then
                'that was the end of array
                Exit Do
            End If
            ' Example: Values 5, 0, 0, 11 with RejectValue 0 give y = (11 - 5) / 3 = 2, filling in
            ' 5, 7, 9, 11.
            If i - iend > 1 Then
                'We Found Another Valid Sample so 
                'Interp to Get whatever is Missing
                y = (Values(i) - z0) / (i - iend)
                'Values(iend) AND Values(i) remain the same
                For j = iend To i - 1
                    Values(j) = z0 + (j - iend) * y
                Next
            End If
            iend = i
            z0 = Values(iend)
        Loop
        'Extrapolation Right
        If noExtrapolation = False Then
            'Take care of Extrapolation Right
            For j = iend To i0
                Values(j) = z0
            Next
        End If

    End Sub


End Module
