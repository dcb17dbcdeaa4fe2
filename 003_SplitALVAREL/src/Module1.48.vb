Option Strict Off
Option Explicit On

Imports ExpeData.VB6Tools.Constants
Imports ExpeData.VB6Tools.FileIO
Imports ExpeData.VB6Tools.Strings
Imports System.IO
Imports LibDataAnalysis
Imports LibDataAnalysis.FFT
Imports LibDataAnalysis.General
Imports LibDataAnalysis.Regression
Imports LibDataAnalysis.SavGol
Imports LibExpeData.Zeta.CommandEcho
Imports LibExpeDataUI
Imports System.Windows.Forms
Imports LibExpeData
Imports ExpeData.ExpeData
Imports LibExpeData.Zeta.GeneralTools
Imports ExpeData


Partial Public Module Module1

    ''' <summary>
    ''' Fits ln|zD - Y| against sample index and searches for the offset Y that gives the
    ''' straightest line, i.e. the highest R². The return value is the magnitude of that line's
    ''' slope (log units per sample), or 0 when the fit fails the thresholds. The asymptote itself
    ''' goes to RegParams.Asymptote and StatsStuff(0).
    ''' </summary>
    Public Function getAsymptote(ByVal zD() As Single, Optional minZ As Single = 0.05, Optional maxZ As Single = 0.6, Optional minR2 As Single = 0.97) As Single
        Dim R_2, a, b, c, xc, yc As Double
        Dim zx, sy, SlopeS, asy, Intc, SESlope, SS_model, SS_residuals, TSE, SEEstimate As Single
        Dim counter, i As Integer
        Dim iMax As Integer
        Dim Ffit As Single
        Dim Prob As Single
        Dim Start As Integer = 0
        ' The whole array is fitted; Start and Cend are also reported as the sample range in
        ' StatsStuff(10) and (11).
        Dim Cend As Integer = UBound(zD)
        Dim max As Single = 0

        ' StatsStuff is replaced on every call, so values from a previous fit never carry over. It
        ' has 43 slots, of which only 0 to 25 are named.
        StatsStuff = New zStats2(42) {}
        StatsStuff(0).Description = "Asymptote"
        StatsStuff(1).Description = "Slope_samp"
        StatsStuff(2).Description = "Intercept"
        StatsStuff(3).Description = "N"
        StatsStuff(4).Description = "RSquared"
        StatsStuff(5).Description = "F"
        StatsStuff(6).Description = "Prob"
        StatsStuff(7).Description = "NewLine"
        StatsStuff(8).Description = "SESlope"
        StatsStuff(9).Description = "SEEstimate"
        StatsStuff(10).Description = "StartSample"
        StatsStuff(11).Description = "EndSample"
        StatsStuff(12).Description = "StartSecs"
        StatsStuff(13).Description = "EndSecs"
        StatsStuff(14).Description = "StartTime"
        StatsStuff(15).Description = "EndTime"
        StatsStuff(16).Description = "StartDaysJan01"
        StatsStuff(17).Description = "EndDaysJan01"
        StatsStuff(18).Description = "FileName"
        StatsStuff(19).Description = "FileEndDate"
        StatsStuff(20).Description = "FileEndTime"
        StatsStuff(21).Description = "FileNumber"
        StatsStuff(22).Description = "Remarks"
        StatsStuff(23).Description = "Interval"
        StatsStuff(24).Description = "TotalSamples"
        StatsStuff(25).Description = "OperatorID"

        ' With fewer than three samples the residual divisor n - 2 is zero or negative. The first
        ' ten fields are marked "." but the fit still runs.
        If Cend - Start + 1 < 3 Then
            For i = 0 To 9
                StatsStuff(i).StringValue = "."
            Next i

        End If
        Dim g() As Single
        Dim BestR2, minsig, maxsig As Single
        Dim nr As Double
        Dim YAsCorr, asymp As Single
        ' Ar holds one column per trial offset. Row 0 is the offset Y, 1 is R², 2 the slope, 3 the
        ' intercept, 4 F, 5 SE of slope and 6 SE of estimate. Rows 2 to 6 are filled only in the
        ' fine scan.
        Dim Ar(6, 300) As Double

        '-----------------------------------test the endpoints
        maxsig = -10 ^ 32
        minsig = 10 ^ 32
        For i = Start To Cend
            If zD(i) > maxsig Then maxsig = zD(i)
            If zD(i) < minsig Then minsig = zD(i)
        Next i

        ' A falling signal (first > last) gets its asymptote below the data, a rising one above
        ' it. The trial offset starts 0.1% of the range beyond the extreme sample so the log
        ' argument is positive for every sample.
        If (zD(Start) > zD(Cend)) Then
            '-----if first > last, start at lower bound
            YAsCorr = minsig - 0.001 * (maxsig - minsig)
            nr = 0
            counter = 0
            ' REM Keep subtracting a little; smallest (neg) x will give strightest line
            Do
                ReDim g(UBound(zD))
                For i = Start To Cend
                    ' YAsCorr only moves away from the data, so zD(i) - YAsCorr stays positive and
                    ' Math.Log never sees zero or a negative value.
                    g(i) = Math.Log(zD(i) - YAsCorr)  'take the log of everything
                Next i
                Ar(0, counter) = YAsCorr
                a = 0
                c = 0
                b = 0
                xc = 0
                yc = 0
                For i = Start To Cend
                    ' The x axis is the sample index, not time, so slope and intercept are per
                    ' sample.
                    zx = i
                    sy = g(i)
                    xc = xc + zx
                    yc = yc + sy
                Next i
                xc = xc / (Cend - Start + 1)
                yc = yc / (Cend - Start + 1)
                For i = Start To Cend      ' Sum of prod. of deviations
                    zx = i
                    sy = g(i)
                    zx = zx - xc         '   from respective means for
                    sy = sy - yc         '   for slope and r-square
                    b = b + zx * sy
                    a = a + zx * zx
                    c = c + sy * sy
                Next i
                If a > 1.0E-35 Then
                    SlopeS = b / a                '  Slope by least squares
                    SS_model = b ^ 2 / a  '   Sum of squares model
                Else
                    SlopeS = 0
                    SS_model = 0
                End If
                Intc = yc - SlopeS * xc         '  Intercept
                SS_residuals = c - SS_model  ' Sum of squares residuals
                ' Residual variance with n - 2 degrees of freedom (two fitted parameters).
                TSE = SS_residuals / (Cend - Start + 1 - 2)   '   Total standard erroer (Std Dev)
                If TSE < 0 Then TSE = 0
                If TSE > 0 Then
                    Ffit = SS_model / TSE
                Else
                    ' A perfect fit has no residual variance, so F is capped at 1e6 instead of
                    ' dividing by zero.
                    Ffit = 10 ^ 6
                End If
                ' The square root of the residual variance is the standard error of estimate,
                ' reported as "SEEstimate".
                SEEstimate = Math.Sqrt(TSE)
                If c > 1.0E-30 Then
                    R_2 = SS_model / c    '  R square Coeff of determination
                Else
                    R_2 = 1
                End If
                If R_2 > 1 Then R_2 = 1
                If R_2 < 0 Then R_2 = 0
                If a > 1.0E-35 Then 'REM If slope septum EQ zero, sqrt(0) looses sign ==> negative SESlope
                    SESlope = Math.Sqrt(TSE / a)      'REM alternate method, keeping sign
                Else
                    SESlope = 0
                End If    ' REM Std error of slope
                Ar(1, counter) = R_2   ' REM Fill in values for possible use later
                If counter > 3 Then
                    ' The scan stops after R² has dropped three times in a row (four strictly
                    ' falling values). Otherwise it stops after 300 steps.
                    If Ar(1, counter - 3) > Ar(1, counter - 2) And Ar(1, counter - 1) < Ar(1, counter - 2) And Ar(1, counter) < Ar(1, counter - 1) Then Exit Do
                End If
                counter = counter + 1
                ' Coarse step is 1% of the range. For example, with min 2 and max 12 the trials
                ' are 1.99, 1.89, 1.79 and so on.
                YAsCorr = YAsCorr - 0.01 * (maxsig - minsig)
            Loop Until counter = 300
        Else
            YAsCorr = maxsig + 0.001 * (maxsig - minsig) 'REM  Keep adding a little; smallest (pos) x will give straightest line
            nr = 0
            counter = 0
            Do
                ReDim g(UBound(zD))
                For i = Start To Cend
                    g(i) = Math.Log(YAsCorr - zD(i))  'take the log of everything
                Next i
                Ar(0, counter) = YAsCorr
                a = 0
                c = 0
                b = 0
                xc = 0
                yc = 0
                For i = Start To Cend
                    zx = i
                    sy = g(i)
                    xc = xc + zx
                    yc = yc + sy
                Next i
                xc = xc / (Cend - Start + 1)
                yc = yc / (Cend - Start + 1)
                For i = Start To Cend      ' Sum of prod. of deviations
                    zx = i
                    sy = g(i)
                    zx = zx - xc         '   from respective means for
                    sy = sy - yc         '   for slope and r-square
                    b = b + zx * sy
                    a = a + zx * zx
                    c = c + sy * sy
                Next i
                If a > 1.0E-35 Then
                    SlopeS = b / a                '  Slope by least squares
                    SS_model = b ^ 2 / a  '   Sum of squares model
                Else
                    SlopeS = 0
                    SS_model = 0
                End If
                Intc = yc - SlopeS * xc         '  Intercept
                SS_residuals = c - SS_model  ' Sum of squares residuals
                TSE = SS_residuals / (Cend - Start + 1 - 2)   '   Total standard erroer (Std Dev)
                If TSE < 0 Then TSE = 0
                If TSE > 0 Then
                    Ffit = SS_model / TSE
                Else
                    Ffit = 10 ^ 6
                End If
                SEEstimate = Math.Sqrt(TSE)
                If c > 1.0E-30 Then
                    R_2 = SS_model / c    '  R square Coeff of determination
                Else
                    R_2 = 1
                End If
                If R_2 > 1 Then R_2 = 1
                If R_2 < 0 Then R_2 = 0
                If a > 1.0E-35 Then 'REM If slope septum EQ zero, sqrt(0) looses sign ==> negative SESlope
                    SESlope = Math.Sqrt(TSE / a)      'REM alternate method, keeping sign
                Else
                    SESlope = 0
                End If    ' REM Std error of slope
                Ar(1, counter) = R_2   ' REM Fill in values for possible use later
                If counter > 3 Then
                    If Ar(1, counter - 3) > Ar(1, counter - 2) And Ar(1, counter - 1) < Ar(1, counter - 2) And Ar(1, counter) < Ar(1, counter - 1) Then Exit Do
                End If
                counter = counter + 1
                YAsCorr = YAsCorr + 0.01 * (maxsig - minsig)   'REM  Keep adding a little; smallest (pos) x will give straightest line
            Loop Until counter = 300
        End If
        '-----Now find the highest
        BestR2 = 0
        asy = 0
        Dim p As Integer
        ' p runs to counter inclusive. Ar has 301 columns, so column 300 is readable even when the
        ' scan ran all 300 steps.
        For p = 0 To counter
            If Ar(1, p) > BestR2 Then
                BestR2 = Ar(1, p)
                asy = Ar(0, p)
                iMax = p
            End If
        Next p
        ' The fine scan restarts one coarse step before the best coarse offset, so it covers the
        ' region on both sides of the peak.
        If (zD(Start) > zD(Cend)) Then
            '-----if first > last, start at lower bound
            If iMax > 0 Then
                YAsCorr = Ar(0, iMax - 1)
            Else
                YAsCorr = Ar(0, iMax)
            End If

            counter = 0
            Do
                ReDim g(UBound(zD))
                For i = Start To Cend
                    g(i) = Math.Log(zD(i) - YAsCorr)  'take the log of everything
                Next i
                Ar(0, counter) = YAsCorr
                a = 0
                c = 0
                b = 0
                xc = 0
                yc = 0
                For i = Start To Cend
                    zx = i
                    sy = g(i)
                    xc = xc + zx
                    yc = yc + sy
                Next i
                xc = xc / (Cend - Start + 1)
                yc = yc / (Cend - Start + 1)
                For i = Start To Cend      ' Sum of prod. of deviations
                    zx = i
                    sy = g(i)
                    zx = zx - xc         '   from respective means for
                    sy = sy - yc         '   for slope and r-square
                    b = b + zx * sy
                    a = a + zx * zx
                    c = c + sy * sy
                Next i
                If a > 1.0E-35 Then
                    SlopeS = b / a                '  Slope by least squares
                    SS_model = b ^ 2 / a  '   Sum of squares model
                Else
                    SlopeS = 0
                    SS_model = 0
                End If
                Intc = yc - SlopeS * xc         '  Intercept
                SS_residuals = c - SS_model  ' Sum of squares residuals
                TSE = SS_residuals / (Cend - Start + 1 - 2)   '   Total standard erroer (Std Dev)
                If TSE < 0 Then TSE = 0
                If TSE > 0 Then
                    Ffit = SS_model / TSE
                Else
                    Ffit = 10 ^ 6
                End If
                SEEstimate = Math.Sqrt(TSE)
                If c > 1.0E-30 Then
                    R_2 = SS_model / c    '  R square Coeff of determination
                Else
                    R_2 = 1
                End If
                If R_2 > 1 Then R_2 = 1
                If R_2 < 0 Then R_2 = 0
                If a > 1.0E-35 Then 'REM If slope septum EQ zero, sqrt(0) looses sign ==> negative SESlope
                    SESlope = Math.Sqrt(TSE / a)      'REM alternate method, keeping sign
                Else
                    SESlope = 0
                End If    ' REM Std error of slope
                Ar(1, counter) = R_2   ' REM Fill in values for possible use later
                Ar(2, counter) = SlopeS
                Ar(3, counter) = Intc
                Ar(4, counter) = Ffit
                Ar(5, counter) = SESlope
                Ar(6, counter) = SEEstimate
                If counter > 3 Then
                    If Ar(1, counter - 3) > Ar(1, counter - 2) And Ar(1, counter - 1) < Ar(1, counter - 2) And Ar(1, counter) < Ar(1, counter - 1) Then Exit Do
                End If
                counter = counter + 1
                ' Fine step is 0.1% of the range, ten times finer than the coarse scan. With a
                ' range of 10 this is 0.01 per step.
                YAsCorr = YAsCorr - 0.001 * (maxsig - minsig)
            Loop Until counter = 300
        Else
            If iMax > 0 Then
                YAsCorr = Ar(0, iMax - 1)
            Else
                YAsCorr = Ar(0, iMax)
            End If
            counter = 0
            Do
                ReDim g(UBound(zD))
                For i = Start To Cend
                    g(i) = Math.Log(YAsCorr - zD(i))  'take the log of everything
                Next i
                Ar(0, counter) = YAsCorr
                a = 0
                c = 0
                b = 0
                xc = 0
                yc = 0
                For i = Start To Cend
                    zx = i
                    sy = g(i)
                    xc = xc + zx
                    yc = yc + sy
                Next i
                xc = xc / (Cend - Start + 1)
                yc = yc / (Cend - Start + 1)
                For i = Start To Cend      ' Sum of prod. of deviations
                    zx = i
                    sy = g(i)
                    zx = zx - xc         '   from respective means for
                    sy = sy - yc         '   for slope and r-square
                    b = b + zx * sy
                    a = a + zx * zx
                    c = c + sy * sy
                Next i
                If a > 1.0E-35 Then
                    SlopeS = b / a                '  Slope by least squares
                    SS_model = b ^ 2 / a  '   Sum of squares model
                Else
                    SlopeS = 0
                    SS_model = 0
                End If
                Intc = yc - SlopeS * xc         '  Intercept
                SS_residuals = c - SS_model  ' Sum of squares residuals
                TSE = SS_residuals / (Cend - Start + 1 - 2)   '   Total standard erroer (Std Dev)
                If TSE < 0 Then TSE = 0
                If TSE > 0 Then
                    Ffit = SS_model / TSE
                Else
                    Ffit = 10 ^ 6
                End If
                SEEstimate = Math.Sqrt(TSE)
                If c > 1.0E-30 Then
                    R_2 = SS_model / c    '  R square Coeff of determination
                Else
                    R_2 = 1
                End If
                If R_2 > 1 Then R_2 = 1
                If R_2 < 0 Then R_2 = 0
                If a > 1.0E-35 Then 'REM If slope septum EQ zero, sqrt(0) looses sign ==> negative SESlope
                    SESlope = Math.Sqrt(TSE / a)      'REM alternate method, keeping sign
                Else
                    SESlope = 0
                End If    ' REM Std error of slope
                Ar(1, counter) = R_2   ' REM Fill in values for possible use later
                Ar(2, counter) = SlopeS
                Ar(3, counter) = Intc
                Ar(4, counter) = Ffit
                Ar(5, counter) = SESlope
                Ar(6, counter) = SEEstimate
                If counter > 3 Then
                    If Ar(1, counter - 3) > Ar(1, counter - 2) And Ar(1, counter - 1) < Ar(1, counter - 2) And Ar(1, counter) < Ar(1, counter - 1) Then Exit Do
                End If
                counter = counter + 1
                YAsCorr = YAsCorr + 0.001 * (maxsig - minsig)   'REM  Keep adding a little; smallest (pos) x will give straightest line
            Loop Until counter = 300
        End If
        '-----Now find the highest
        BestR2 = 0
        asymp = Ar(0, 0)
        ' Every column up to counter was rewritten by the fine scan, so this picks the best fine
        ' offset only.
        For p = 0 To counter
            If Ar(1, p) > BestR2 Then
                BestR2 = Ar(1, p)
                asymp = Ar(0, p)
                iMax = p
            End If
        Next p

        '-----Attach attributes and exit
        StatsStuff(0).Description = "Asymptote"
        StatsStuff(1).Description = "Slope_samp"
        StatsStuff(2).Description = "Intercept"
        StatsStuff(3).Description = "N"
        StatsStuff(4).Description = "RSquared"
        StatsStuff(5).Description = "F"
        StatsStuff(6).Description = "Prob"
        StatsStuff(7).Description = "NewLine"
        StatsStuff(8).Description = "SESlope"
        StatsStuff(9).Description = "SEEstimate"
        ' All reported fit values are taken from the best column iMax, not from the last trial.
        RegParams.Slope_Samples = Ar(2, iMax)
        RegParams.Intercept = Ar(3, iMax)
        RegParams.Asymptote = Ar(0, iMax)
        StatsStuff(0).NumValue = Ar(0, iMax)
        StatsStuff(1).NumValue = Ar(2, iMax)
        StatsStuff(2).NumValue = Ar(3, iMax)
        StatsStuff(3).NumValue = Cend - Start + 1
        StatsStuff(4).NumValue = Ar(1, iMax)
        StatsStuff(5).NumValue = Ar(4, iMax)
        Prob = fprob(Ar(4, iMax), 1, Cend - Start + 1 - 2)
        StatsStuff(6).NumValue = Prob
        StatsStuff(8).NumValue = Ar(5, iMax)
        StatsStuff(9).NumValue = Ar(6, iMax)
        StatsStuff(7).StringValue = vbCrLf
        StatsStuff(10).NumValue = Start
        StatsStuff(11).NumValue = Cend
        StatsStuff(12).NumValue = Start * ALVAREL.SInt
        StatsStuff(13).NumValue = Cend * ALVAREL.SInt
        StatsStuff(14).StringValue = GetCursorTime(Start)
        StatsStuff(15).StringValue = GetCursorTime(Cend)
        ' Counts back from HoursSinceNewYear() by the time between this sample and the last one.
        ' With 3600 samples, SInt = 1 s and Start = 0, that is one hour (1/24 day) earlier.
        StatsStuff(16).StringValue = Str((HoursSinceNewYear() - (ALVAREL.Samples - Start) * ALVAREL.SInt / 3600) / 24)
        StatsStuff(17).StringValue = Str((HoursSinceNewYear() - (ALVAREL.Samples - Cend) * ALVAREL.SInt / 3600) / 24)
        StatsStuff(18).StringValue = ALVAREL.FileName
        StatsStuff(19).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 6)
        StatsStuff(20).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 2)
        counter = GetFileNumber(ALVAREL.FileName)
        StatsStuff(21).NumValue = counter
        StatsStuff(22).StringValue = ALVAREL.Remarks
        StatsStuff(23).NumValue = ALVAREL.SInt
        StatsStuff(24).NumValue = ALVAREL.Samples
        Dim am, r2 As Single
        am = Math.Abs(Ar(2, iMax))
        r2 = Ar(1, iMax)
        ' Zero is the rejection value. All three conditions must hold: slope magnitude at least
        ' minZ, F probability at most maxZ, and R² at least minR2.
        If (am >= minZ) And (Prob <= maxZ) And (r2 >= minR2) Then
            Return am
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Returns the index after Start where the channel value changes (Find = -10) or next equals
    ''' Find, or -1 if none is found before the last sample.
    ''' </summary>
    Public Function getNextN(ByVal Start As Integer, ByVal Find As Integer, ByVal Channel As Integer) As Integer
        '-------Finds the next data point with a number equal to or greater than the start index
        Dim i As Integer
        Dim ch, comp As Integer
        Dim flag As Boolean = 0
        ch = Channel
        If ch < 0 Then
            MsgBox("Criterion channel not found (" & ch & ")!", vbExclamation)
            Return -1
        End If

        ' There must be at least one sample after Start to examine.
        If Start >= ALVAREL.Samples - 1 Then Return -1 ' Include final sample
        Select Case Find
            Case -10
                i = Start
                ' comp is an Integer, so the start value is rounded. Later samples are compared
                ' unrounded, so a non-integer sample never equals comp and counts as a change.
                comp = zData(ch)(i)
                '----- loop until a change is found
                Do While i < ALVAREL.Samples - 1
                    i = i + 1
                    If (comp = zData(ch)(i)) = False Then
                        flag = True
                        Exit Do
                    End If
                Loop
            Case Else '----see if we're already at the target
                i = Start
                comp = zData(ch)(i)
                ' When Start already sits on the target, the run of target values is skipped first
                ' so the next, separate occurrence is found. If the run lasts to the end, there is
                ' none.
                If comp = Find Then
                    Do While i < ALVAREL.Samples - 1
                        i = i + 1
                        If (comp = zData(ch)(i)) = False Then
                            flag = True
                            Exit Do
                        End If
                    Loop
                    If flag = False Then
                        Return -1
                    End If
                End If
                'If we get here, in Case Else, we're not at the target or we're moving off it'
                flag = False
                Do While i < ALVAREL.Samples - 1
                    i = i + 1
                    ' CInt rounds to the nearest integer with halves to even, so 2.5 matches 2 and
                    ' 3.5 matches 4.
                    If Find = CInt(zData(ch)(i)) Then
                        flag = True
                        Exit Do
                    End If
                Loop
        End Select
        If flag Then
            Return i
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Central-difference derivative in units per second, written back into zD.
    ''' </summary>
    Public Sub getDerivative(ByRef zD() As Single)
        Dim n As Integer = UBound(zD)
        Dim i As Integer
        Dim interval As Single = 1
        interval = ALVAREL.SInt / interval
        interval = interval * 2
        ' A separate buffer is needed because each point uses both neighbours. Updating zD in
        ' place would feed already-differentiated values into the next point.
        Dim g(n) As Single
        For i = 1 To n - 1
            g(i) = zD(i + 1) - zD(i - 1)
            ' Divides by 2*SInt. For example, with SInt = 0.5 and values 1, 2, 4, g(1) = (4 - 1) /
            ' 1 = 3.
            g(i) = g(i) / interval
        Next i
        ' End points have only one neighbour, so they copy the nearest central value. Needs at
        ' least two elements; with exactly two, both outputs are 0.
        g(0) = g(1)
        g(n) = g(n - 1)
        For i = 0 To n
            zD(i) = g(i)
        Next i
    End Sub

    Public Sub Swap(ByRef v1 As Single, ByRef v2 As Single)
        Dim dummy As Single = v1
        v1 = v2
        v2 = dummy
    End Sub

    ''' <summary>
    ''' Quickselect. arrx is passed ByVal, but that copies only the array reference, so the swaps
    ''' reorder the caller's array.
    ''' </summary>
    Public Function QuickMedian(ByVal arrx() As Single, Optional size As Integer = 0) As Single
        '-----Establish upper bounds 
        Dim u, i, m As Integer
        If size > 0 Then
            u = size
            If u > UBound(arrx) + 1 Then u = UBound(arrx) + 1
        Else
            u = UBound(arrx) + 1
        End If
        ' A count below one gives 0.
        If u < 1 Then
            QuickMedian = 0
            Exit Function
        End If

        Dim l, j, k As Integer
        Dim a As Single
        l = 0
        ' u is the element count and k = u \ 2 is the middle index. For example, u = 5 gives k = 2
        ' and u = 4 gives k = 2. Selection then runs over indices 0 to u - 1.
        k = u \ 2
        u = u - 1


        Do While u > l + 1
            m = (l + u) >> 1
            Swap(arrx(m), arrx(l + 1))
            ' Median-of-three ordering leaves arrx(l) <= pivot <= arrx(u). These act as sentinels
            ' that stop the two scans below without bounds checks.
            If arrx(l) > arrx(u) Then Swap(arrx(l), arrx(u))
            If arrx(l + 1) > arrx(u) Then Swap(arrx(l + 1), arrx(u))
            If arrx(l) > arrx(l + 1) Then Swap(arrx(l), arrx(l + 1))
            i = l + 1
            j = u
            a = arrx(l + 1)

            Do
                Do
                    i = i + 1
                Loop While arrx(i) < a
                Do
                    j = j - 1
                Loop While arrx(j) > a
                If j < i Then
                    Exit Do
                End If
                Swap(arrx(i), arrx(j))
            Loop
            arrx(l + 1) = arrx(j)
            arrx(j) = a

            ' Keep only the side that still contains index k. When j = k, both bounds move and the
            ' loop ends.
            If j >= k Then u = j - 1
            If j <= k Then l = i
        Loop
        ' Two elements remain; ordering them settles position k.
        If u = l + 1 And arrx(u) < arrx(l) Then Swap(arrx(l), arrx(u))


        QuickMedian = arrx(k)
    End Function

    ''' <summary>
    ''' Order matters. Commas become points before semicolons become commas; in reverse order, every
    ''' separator would end up as a point. "1,5;2,7" becomes "1.5,2.7".
    ''' </summary>
    Public Sub Do_Americanize(ByRef a As String)
        a = Replace(a, ",", ".")
        a = Replace(a, ";", ",")
    End Sub

    Public Function Interpret_americanize(ByVal InputString As String) As Boolean
        Dim InStrStart As Integer
        InputString = Trim(LCase(InputString))
        InputString = Replace(InputString, vbTab, " ")
        ' Two passes fold up to four consecutive spaces into one.
        InputString = Replace(InputString, "  ", " ")
        InputString = Replace(InputString, "  ", " ")
        InStrStart = InStr(InputString, " ")
        ' The command word must be at least eight characters, and something must follow it. InStr
        ' returns 0 when there is no space, which also fails here.
        If (InStrStart < 9) Or InStrStart = Len(InputString) Then
            MsgBox("Americanize string: No string specified")
            Return False
        End If

        'reduce to a single space between parameters.  Find the first space.  Remove everything before that space is instr(inputparams," ").

        InputString = Mid(InputString, InStrStart + 1, Len(InputString))
        ' The parameter must be exactly "string" or "clipboard" after lowercasing. Any extra word
        ' makes it invalid.
        Select Case InputString
            Case "string"
                Do_Americanize(Macro.MacroString2)
            Case "clipboard"
                Dim a As String = Clipboard.GetText
                Do_Americanize(a)
                If a <> "" Then Clipboard.SetText(a)
            Case Else
                MsgBox("Americanize: " & InputString & " is not a valid parameter")
                Return False
        End Select
        Return True
    End Function

    Public Function Interpret_Save_CSV(ByVal inputstring As String, Optional ftype As String = "csv") As Boolean
        Dim InStrStart As Integer
        Dim iArray() As String
        Dim i As Integer
        Dim suffix As String = ""
        Dim source As String = "string"
        Dim a, b, path As String

        inputstring = Trim(LCase(inputstring))
        inputstring = Replace(inputstring, vbTab, " ")
        inputstring = Replace(inputstring, "  ", " ")
        inputstring = Replace(inputstring, "  ", " ")
        InStrStart = InStr(inputstring, " ")
        iArray = Split(LCase(inputstring), " ")
        Dim iArray2() As String = Split(inputstring, " ")

        '----interpret each one
        For i = 1 To UBound(iArray)
            If i = UBound(iArray) AndAlso (iArray(i) = "suffix" Or iArray(i) = "source" Or iArray(i) = "file_type") Then
                MsgBox("Save_CSV: No value for parameter " & iArray(i))
                Return False
            End If
            Select Case iArray(i)
                Case "suffix"
                    i = i + 1
                    suffix = iArray(i)
                Case "source"
                    i = i + 1
                    source = iArray(i)
                Case "file_type"
                    i = i + 1
                    ftype = iArray(i)
                Case Else
                    ' Empty tokens left by longer runs of spaces are ignored.
                    If Not iArray(i) = "" Then
                        MsgBox("Save_CSV: Unrecognized parameter " & iArray(i))
                        Return False
                    End If
            End Select
        Next i

        '-----extablish the source data
        If source = "string" Then
            a = Macro.MacroString2
        Else
            a = Clipboard.GetText
        End If
        '-----replace \t with commas, and \t\r\n (called by Excel) with \r\n .  Won't work for empty fields but we don't have those.
        a = Replace(a, vbTab, ",")
        a = Replace(a, "," & vbCrLf, vbCrLf)
        '---establish output file name  
        b = ALVAREL.FileName
        ' Only the part from the last ".exp" on is dropped, and only past the first character. For
        ' example, "run12.exp" with suffix "_a" gives "run12_a.csv".
        i = InStrRev(b, ".exp")
        If i > 1 Then b = Mid(b, 1, i - 1)
        b += suffix
        b = b & "." & ftype
        ' --- Establish output path
        path = ALVAREL.PathName

        ' PathName may or may not end in a backslash; exactly one is placed before the file name.
        If Not Mid(path, Len(path), 1) = "\" Then path += "\"
        path += b
        Try
            ' File.CreateText overwrites an existing file of the same name. The whole input was
            ' lowercased, so suffix and file type are lowercase too.
            Using SW As StreamWriter = File.CreateText(path)
                SW.Write(a)
                SW.Flush()
                SW.Close()
            End Using
        Catch ex As Exception
            MsgBox("Could not write file " & b)
            Return False
        End Try
        Return True
    End Function

End Module
