' Fits exponential approach-to-asymptote curves to recorded channel data and estimates related
' timing quantities, writing results into shared stores: StatsStuff, RegParams and
' ALVAREL.ZStored. Interpret_RegFindAsymptote parses a command's range options. It then searches
' for the asymptote A that makes ln|y − A| most nearly linear in sample index, first in coarse
' steps and then in fine ones, and reports the best fit with file and time details through
' StatsStuff. Interpret_Get_z parses channel and criterion names and calls DoGetZ. DoGetZ walks
' criterion points, fits getAsymptote to short raw-data segments that follow steep derivative
' extremes, and stores the median estimate in ALVAREL.ZStored. DoGetLag walks the same criterion
' points and returns the median number of samples before the derivative crosses a threshold; it
' and DoGetZ give 0 on records shorter than 2500 samples.
Imports System.Math
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports SearchOption = System.IO.SearchOption

Partial Public Module Module1

    ''' <summary>
    ''' Returns False only for an unrecognised option. When the range is too short, it still returns
    ''' True, with "." in the fit fields. Options are read from token 2 onward, so the first two
    ''' words of the command are never examined.
    ''' </summary>
    Function Interpret_RegFindAsymptote(ByVal a As String) As Boolean

        'Purpose: provides a way of extracting a parameter near an asymptote, for
        'example the Vmax of a photosynthesis-light curve

        'Loop through the input string

        Dim j, bestx As Integer

        ' The three replacements normalise separators so that "from = 10", "from 10" and
        ' tab-separated forms all split into single-space tokens. The double-space replace runs
        ' once, so three or more consecutive spaces still leave an empty token, and that token is
        ' reported as an argument error.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        Dim ca() As String = Split(a, " ")
        Dim zUbound As Integer = UBound(ca)
        ' Doubling the upper bound pads the array with Nothing entries. ca(j + 1) after a trailing
        ' "from", "to" or "of" then reads past the typed tokens without an index error, and
        ' GetValue receives Nothing.
        ReDim Preserve ca(zUbound * 2)

        Dim NewLine As String

        Dim cerror As Boolean = False
        ' The range defaults to the cursor selection, so "selected" needs no action. Later options
        ' override earlier ones: "all_samples from 10" yields samples 10 to Samples − 1.
        Dim StartSample As Integer = zCursor.FromSample
        Dim EndSample As Integer = zCursor.ToSample
        ' This count is only reported, as TotalSamples in StatsStuff(24). "of" changes nothing in
        ' the fit or the day calculations, which read ALVAREL.Samples directly.
        Dim Samples As Integer = ALVAREL.Samples

        Dim a1 As Boolean = False
        Dim Proportional, Percentage As Boolean
        Dim f As Single = 0.0
        Dim bResult(,) As Double
        For j = 2 To zUbound
            Select Case ca(j)
                Case "selected"
                Case "all_samples"
                    StartSample = 0
                    EndSample = ALVAREL.Samples - 1
                Case "from"
                    ' Each value-taking option consumes the following token by advancing j inside
                    ' the For loop, so Next moves past the value.
                    StartSample = GetValue(ca(j + 1), 0)
                    j += 1
                Case "to"
                    EndSample = GetValue(ca(j + 1), 0)
                    j += 1
                Case "of"
                    Samples = GetValue(ca(j + 1), 0)
                    j += 1
                Case "proportional"
                    Proportional = True
                Case "percentage"
                    Percentage = True
                Case Else
                    cerror = True
                    Exit For
            End Select
        Next


        If cerror = True Then
            ' ca(j) names the offending token because Exit For leaves j on it.
            MsgBox("Argument error in find_asymptote: " & ca(j), MsgBoxStyle.Exclamation)
            Return False
        End If

        ' ReDim without Preserve replaces the array, so slots 26 to 42 hold default values and
        ' nothing from a previous command carries over.
        ReDim StatsStuff(42)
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

        Dim localN As Integer

        ' The log-linear fit needs at least three points, because the residual mean square divides
        ' by N − 2.
        If EndSample - StartSample + 1 < 3 Then
            For j = 0 To 9
                StatsStuff(j).StringValue = "."
            Next
        Else
            'Set up array to hold the values of each fit
            ReDim bResult(6, 300)
            'bResult(0,n) = asymptote
            'bResult(1,n) = R squared of the fit
            'bResult(2,n) = slope
            'bResult(3,n) = intercept
            'bResult(4,n) = F
            'bResult(5,n) = SE of the slope
            'bResult(6,n) = SE of the estimate

            Dim d As Integer = ALVAREL.Active
            ' Solve for the max and min Aref

            Dim AsympUpper As Single = -1.0E+32
            ' The minimum and maximum over the range bound the asymptote search. Their difference
            ' sets every step size: 0.1% for the starting offset and fine steps, and 1% for coarse
            ' steps.
            Dim AsympLower As Single = 1.0E+32
            For j = StartSample To EndSample
                If zData(d)(j) > AsympUpper Then
                    AsympUpper = zData(d)(j)
                End If
                If zData(d)(j) < AsympLower Then
                    AsympLower = zData(d)(j)
                End If
            Next

            ' TriggerUpwards = True if the starting Aref is higher than the ending Aref
            Dim TriggerUpwards As Boolean
            ' Only the first and last points decide the shape. A falling trace approaches its
            ' asymptote from above, so A is sought below the minimum; otherwise A is sought above
            ' the maximum. Equal endpoints take the second branch.
            If zData(d)(StartSample) > zData(d)(EndSample) Then
                TriggerUpwards = True
            Else
                TriggerUpwards = False
            End If

            Dim Asymp As Single
            Dim SaveProb As Double
            ' wLn holds ln|y − A| indexed by absolute sample number. It is re-dimensioned to
            ' EndSample on each pass, and indices below StartSample are left unused.
            Dim wLn() As Single
            Dim S, R, Sxy As Double
            Dim RSquared As Double
            Dim meanX, meanY As Double
            Dim Slope, Intercept, SSRegression, SSResidual, MSResidual, FStat, SE, SEEstimate As Single
            Dim xx, yy As Single

            If TriggerUpwards = True Then
                ' Starting 0.1% of the range below the minimum keeps every y − A positive, so
                ' Math.Log is defined. For example, a minimum of 2 and a maximum of 12 give A =
                ' 1.99, then 1.89, 1.79 and so on in steps of 0.1.
                Asymp = AsympLower - 0.001 * (AsympUpper - AsympLower)
                SaveProb = 0.0

                localN = 0
                Do

                    ReDim wLn(EndSample)
                    For j = StartSample To EndSample
                        wLn(j) = Math.Log(zData(d)(j) - Asymp)
                    Next
                    bResult(0, localN) = Asymp

                    S = 0.0 'SSx
                    R = 0.0  'sSy
                    Sxy = 0.0 'sSXY
                    meanX = 0.0
                    meanY = 0.0


                    ' x is the sample index j, not time. The slope is therefore per sample, and
                    ' the intercept is ln|y − A| extrapolated to sample 0, not to StartSample.
                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        meanX += xx
                        meanY += yy
                    Next

                    ' Means are computed first and subtracted in the second loop, so the sums of
                    ' squares are built from centred values, which limits rounding in the Single
                    ' variables.
                    meanX /= (EndSample - StartSample + 1)
                    meanY /= (EndSample - StartSample + 1)


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        xx = xx - meanX
                        yy = yy - meanY
                        Sxy += xx * yy
                        S = S + xx * xx
                        R += yy * yy
                    Next

                    ' The guard avoids dividing by a zero x spread; with three or more distinct
                    ' indices S is positive.
                    If S > 1.0E-35 Then
                        Slope = Sxy / S
                        SSRegression = (Sxy ^ 2) / S
                    Else
                        Slope = 0.0
                        SSRegression = 0.0
                    End If

                    Intercept = meanY - Slope * meanX

                    ' Rounding can make SSResidual slightly negative, hence the clamp of the mean
                    ' square to zero below.
                    SSResidual = R - SSRegression
                    ' Residual mean square, SSresid / (N - 2). It feeds F, SEEstimate and SE below.
                    MSResidual = SSResidual / (EndSample - StartSample + 1 - 2)
                    If MSResidual < 0.0 Then MSResidual = 0.0

                    If MSResidual > 0.0 Then
                        FStat = SSRegression / MSResidual
                    Else
                        ' A fit with no residual variance gets F fixed at 1000000 instead of a
                        ' division by zero.
                        FStat = 1000000.0#
                    End If
                    SEEstimate = Math.Sqrt(MSResidual)

                    If R > 1.0E-30 Then
                        ' RSquared is SSreg / SSyy, the r² of the log-linear fit. This is the value
                        ' bResult(1) stores, the one that picks the best asymptote, and the one
                        ' reported as "RSquared".
                        RSquared = SSRegression / R
                    Else
                        ' A near-constant ln|y − A| counts as a perfect fit, and the clamps below
                        ' keep RSquared within 0 to 1.
                        RSquared = 1.0
                    End If
                    If RSquared > 1.0 Then RSquared = 1.0
                    If RSquared < 0.0 Then RSquared = 0.0

                    If S > 1.0E-35 Then
                        ' The standard error of the slope is sqrt(MSResidual / SSx).
                        SE = Math.Sqrt(MSResidual / S)
                    Else
                        SE = 0.0
                    End If

                    bResult(1, localN) = RSquared
                    ' The search stops once R² has fallen three times in a row (values at n − 3 >
                    ' n − 2 > n − 1 > n), so it runs just past the peak. The check starts at the
                    ' fifth fit. Example: R² of 0.90, 0.95, 0.97, 0.96, 0.94, 0.93 stops at index
                    ' 5.
                    If localN > 3 Then
                        If bResult(1, localN - 3) > bResult(1, localN - 2) And bResult(1, localN - 1) < bResult(1, localN - 2) And bResult(1, localN) < bResult(1, localN - 1) Then
                            Exit Do
                        End If
                    End If
                    localN += 1
                    ' Each coarse step moves A a further 1% of the range away from the data. The
                    ' 300-fit cap matches bResult's second dimension, 0 to 300.
                    Asymp = Asymp - 0.01 * (AsympUpper - AsympLower)
                    If localN = 300 Then Exit Do
                Loop
            Else
                ' This is the downtrace case
                Asymp = AsympUpper + 0.001 * (AsympUpper - AsympLower)
                ' Mirror of the upward search: A starts 0.1% of the range above the maximum so A −
                ' y stays positive, and it rises by 1% of the range per step.
                SaveProb = 0.0

                localN = 0
                Do

                    ReDim wLn(EndSample)
                    For j = StartSample To EndSample
                        ' The difference is taken as A − y here, so the log argument is positive
                        ' for every point below A.
                        wLn(j) = Math.Log(Asymp - zData(d)(j))
                    Next
                    bResult(0, localN) = Asymp

                    S = 0.0 'SSx
                    R = 0.0  'sSy
                    Sxy = 0.0 'sSXY
                    meanX = 0.0
                    meanY = 0.0


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        meanX += xx
                        meanY += yy
                    Next

                    meanX /= (EndSample - StartSample + 1)
                    meanY /= (EndSample - StartSample + 1)


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        xx = xx - meanX
                        yy = yy - meanY
                        Sxy += xx * yy
                        S = S + xx * xx
                        R += yy * yy
                    Next


                    If S > 1.0E-35 Then
                        Slope = Sxy / S
                        SSRegression = (Sxy ^ 2) / S
                    Else
                        Slope = 0.0
                        SSRegression = 0.0
                    End If

                    Intercept = meanY - Slope * meanX

                    SSResidual = R - SSRegression
                    MSResidual = SSResidual / (EndSample - StartSample + 1 - 2)
                    If MSResidual < 0.0 Then MSResidual = 0.0

                    If MSResidual > 0.0 Then
                        FStat = SSRegression / MSResidual
                    Else
                        FStat = 1000000.0#
                    End If
                    SEEstimate = Math.Sqrt(MSResidual)

                    If R > 1.0E-30 Then
                        RSquared = SSRegression / R
                    Else
                        RSquared = 1.0
                    End If
                    If RSquared > 1.0 Then RSquared = 1.0
                    If RSquared < 0.0 Then RSquared = 0.0

                    If S > 1.0E-35 Then
                        SE = Math.Sqrt(MSResidual / S)
                    Else
                        SE = 0.0
                    End If

                    bResult(1, localN) = RSquared
                    If localN > 3 Then
                        If bResult(1, localN - 3) > bResult(1, localN - 2) And bResult(1, localN - 1) < bResult(1, localN - 2) And bResult(1, localN) < bResult(1, localN - 1) Then
                            Exit Do
                        End If
                    End If
                    localN += 1
                    ' Moving upward keeps A outside the data, just as the upward branch moves
                    ' downward.
                    Asymp = Asymp + 0.01 * (AsympUpper - AsympLower)
                    If localN = 300 Then Exit Do
                Loop
            End If

            ' maxx starts at 0, so only a fit with positive R² can be chosen. bestx otherwise
            ' keeps its earlier value, which is 0 on the first use.
            Dim maxx As Single = 0.0
            Dim bestAsymp As Single = 0.0

            ' The loop includes localN itself, so the fit that triggered the stop is considered
            ' too.
            For j = 0 To localN
                If bResult(1, j) > maxx Then
                    maxx = bResult(1, j)
                    bestAsymp = bResult(0, j)
                    bestx = j
                End If
            Next
            ' The next loop refines the fit with a finer stepwise asymptote, starting just before the best coarse value, and stores the
            ' slope and intercept of each fit. Thus, after finding bestx which describes the asymptote value that represents the best fit line to the data, we can pull
            ' the slope and intercept from the array that has the values for the best fit. We can also get the asymptote value by doing bResult(0,bestx) which gives
            ' us the best fit values for the asymptote

            ' It then spits out these values as the asymptote, the slope (slope_samp) and the intercept (intercept)

            If TriggerUpwards Then
                ' The fine search starts one coarse step back from the best value, toward the
                ' data, so the best value is bracketed. With coarse values 1.99, 1.89, 1.79, 1.69
                ' and the best at index 3, refinement starts at 1.79 and steps by 0.01: 1.78, 1.77
                ' and so on. At index 0 there is no earlier step, so it starts at the best value
                ' itself.
                If bestx > 0 Then
                    Asymp = bResult(0, bestx - 1)
                Else
                    Asymp = bResult(0, bestx)
                End If
                ' The fine pass overwrites bResult from index 0, replacing the coarse results.
                ' From here on, bestx refers to fine fits, and rows 2 to 6 are filled only in this
                ' pass.
                localN = 0
                Do

                    ReDim wLn(EndSample)
                    For j = StartSample To EndSample
                        wLn(j) = Math.Log(zData(d)(j) - Asymp)
                    Next
                    bResult(0, localN) = Asymp

                    S = 0.0 'SSx
                    R = 0.0  'sSy
                    Sxy = 0.0 'sSXY
                    meanX = 0.0
                    meanY = 0.0


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        meanX += xx
                        meanY += yy
                    Next

                    meanX /= (EndSample - StartSample + 1)
                    meanY /= (EndSample - StartSample + 1)


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        xx = xx - meanX
                        yy = yy - meanY
                        Sxy += xx * yy
                        S = S + xx * xx
                        R += yy * yy
                    Next

                    If S > 1.0E-35 Then
                        Slope = Sxy / S
                        SSRegression = (Sxy ^ 2) / S
                    Else
                        Slope = 0.0
                        SSRegression = 0.0
                    End If

                    Intercept = meanY - Slope * meanX
                    bResult(2, localN) = Slope
                    bResult(3, localN) = Intercept

                    SSResidual = R - SSRegression
                    MSResidual = SSResidual / (EndSample - StartSample + 1 - 2)
                    If MSResidual < 0.0 Then MSResidual = 0.0

                    If MSResidual > 0.0 Then
                        FStat = SSRegression / MSResidual
                    Else
                        FStat = 1000000.0#
                    End If
                    SEEstimate = Math.Sqrt(MSResidual)

                    If R > 1.0E-30 Then
                        RSquared = SSRegression / R
                    Else
                        RSquared = 1.0
                    End If
                    If RSquared > 1.0 Then RSquared = 1.0
                    If RSquared < 0.0 Then RSquared = 0.0

                    If S > 1.0E-35 Then
                        SE = Math.Sqrt(MSResidual / S)
                    Else
                        SE = 0.0
                    End If

                    bResult(1, localN) = RSquared
                    bResult(4, localN) = FStat
                    bResult(5, localN) = SE
                    bResult(6, localN) = SEEstimate

                    If localN > 3 Then
                        If bResult(1, localN - 3) > bResult(1, localN - 2) And bResult(1, localN - 1) < bResult(1, localN - 2) And bResult(1, localN) < bResult(1, localN - 1) Then
                            Exit Do
                        End If
                    End If
                    localN += 1
                    ' The fine step is 0.1% of the range, one tenth of the coarse step. The same
                    ' three-drop rule and the 300-fit cap end the pass.
                    Asymp = Asymp - 0.001 * (AsympUpper - AsympLower)
                    If localN = 300 Then Exit Do
                Loop
            Else
                ' Downtrace refinement mirrors the upward case: it starts one coarse step back and
                ' moves A upward by 0.1% of the range.
                If bestx > 0 Then
                    Asymp = bResult(0, bestx - 1)
                Else
                    Asymp = bResult(0, bestx)
                End If
                localN = 0
                Do

                    ReDim wLn(EndSample)
                    For j = StartSample To EndSample
                        wLn(j) = Math.Log(Asymp - zData(d)(j))
                    Next
                    bResult(0, localN) = Asymp

                    S = 0.0 'SSx
                    R = 0.0  'sSy
                    Sxy = 0.0 'sSXY
                    meanX = 0.0
                    meanY = 0.0


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        meanX += xx
                        meanY += yy
                    Next

                    meanX /= (EndSample - StartSample + 1)
                    meanY /= (EndSample - StartSample + 1)


                    For j = StartSample To EndSample
                        xx = j
                        yy = wLn(j)
                        xx = xx - meanX
                        yy = yy - meanY
                        Sxy += xx * yy
                        S = S + xx * xx
                        R += yy * yy
                    Next

                    If S > 1.0E-35 Then
                        Slope = Sxy / S
                        SSRegression = (Sxy ^ 2) / S
                    Else
                        Slope = 0.0
                        SSRegression = 0.0
                    End If

                    Intercept = meanY - Slope * meanX
                    bResult(2, localN) = Slope
                    bResult(3, localN) = Intercept

                    SSResidual = R - SSRegression
                    MSResidual = SSResidual / (EndSample - StartSample + 1 - 2)
                    If MSResidual < 0.0 Then MSResidual = 0.0

                    If MSResidual > 0.0 Then
                        FStat = SSRegression / MSResidual
                    Else
                        FStat = 1000000.0#
                    End If
                    SEEstimate = Math.Sqrt(MSResidual)

                    If R > 1.0E-30 Then
                        RSquared = SSRegression / R
                    Else
                        RSquared = 1.0
                    End If
                    If RSquared > 1.0 Then RSquared = 1.0
                    If RSquared < 0.0 Then RSquared = 0.0

                    If S > 1.0E-35 Then
                        SE = Math.Sqrt(MSResidual / S)
                    Else
                        SE = 0.0
                    End If

                    bResult(1, localN) = RSquared
                    bResult(4, localN) = FStat
                    bResult(5, localN) = SE
                    bResult(6, localN) = SEEstimate

                    If localN > 3 Then
                        If bResult(1, localN - 3) > bResult(1, localN - 2) And bResult(1, localN - 1) < bResult(1, localN - 2) And bResult(1, localN) < bResult(1, localN - 1) Then
                            Exit Do
                        End If
                    End If
                    localN += 1
                    Asymp = Asymp + 0.001 * (AsympUpper - AsympLower)
                    If localN = 300 Then Exit Do
                Loop
            End If

            ' Asymp defaults to the first fine value, and the final pick again takes the highest
            ' positive R² among the fine fits.
            maxx = 0.0
            Asymp = bResult(0, 0)

            For j = 0 To localN
                If bResult(1, j) > maxx Then
                    maxx = bResult(1, j)
                    Asymp = bResult(0, j)
                    bestx = j
                End If
            Next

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
            ' RegParams receives the chosen fit so other code can read it.
            RegParams.Slope_Samples = bResult(2, bestx)
            RegParams.Intercept = bResult(3, bestx)
            RegParams.Asymptote = bResult(0, bestx)

            StatsStuff(0).NumValue = bResult(0, bestx)
            StatsStuff(1).NumValue = bResult(2, bestx)
            ' ZStored receives the negated per-sample slope, which is positive when |y − A|
            ' shrinks along the trace.
            ALVAREL.ZStored = -StatsStuff(1).NumValue
            StatsStuff(2).NumValue = bResult(3, bestx)
            StatsStuff(3).NumValue = EndSample - StartSample + 1
            StatsStuff(4).NumValue = bResult(1, bestx)
            StatsStuff(5).NumValue = bResult(4, bestx)

            ' The probability uses F with 1 and N − 2 degrees of freedom, as for a regression with
            ' one predictor.
            StatsStuff(6).NumValue = FProb(bResult(4, bestx), 1, EndSample - StartSample + 1 - 2)
            StatsStuff(8).NumValue = bResult(5, bestx)
            StatsStuff(9).NumValue = bResult(6, bestx)
        End If

        ' NewLine and the fields below are filled on both paths, including the too-short range.
        StatsStuff(7).StringValue = vbCrLf

        StatsStuff(10).NumValue = StartSample
        StatsStuff(11).NumValue = EndSample
        ' Seconds are sample indices times ALVAREL.SInt, so they count from the first sample of
        ' the record, not from the range start.
        StatsStuff(12).NumValue = StartSample * ALVAREL.SInt
        StatsStuff(13).NumValue = EndSample * ALVAREL.SInt

        StatsStuff(14).StringValue = GetCursorTime(StartSample)
        StatsStuff(15).StringValue = GetCursorTime(EndSample)

        ' Days are HoursSinceNewYear() minus the time from the sample to the record's end
        ' ((Samples − index) × SInt / 3600 hours), divided by 24. For example, 48 hours, 3600
        ' samples, SInt 1 and StartSample 0 give (48 − 1) / 24 ≈ 1.958. Str puts a leading space
        ' before positive numbers.
        StatsStuff(16).StringValue = Str((HoursSinceNewYear() - (ALVAREL.Samples - StartSample) * ALVAREL.SInt / 3600.0!) / 24.0)
        StatsStuff(17).StringValue = Str((HoursSinceNewYear() - (ALVAREL.Samples - EndSample) * ALVAREL.SInt / 3600.0!) / 24.0)

        StatsStuff(18).StringValue = ALVAREL.FileName
        ' The file end date and time come from the last sample, Samples − 1. The second argument
        ' selects the format returned by GetSampleDateAndTime.
        StatsStuff(19).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 6)
        StatsStuff(20).StringValue = GetSampleDateAndTime(ALVAREL.Samples - 1, 2)

        j = GetFileNumber(ALVAREL.FileName)
        StatsStuff(21).NumValue = j
        StatsStuff(22).StringValue = ALVAREL.Remarks
        StatsStuff(23).NumValue = ALVAREL.SInt
        ' This reports the parsed count, which is the "of" value when one was given.
        StatsStuff(24).NumValue = Samples
        StatsStuff(25).StringValue = ""

        Return True

    End Function

    ''' <summary>
    ''' Returns the median asymptote estimate. It returns 0 when the record has fewer than 2500
    ''' samples, a channel is missing, or fewer than five estimates are found. ALVAREL.ZStored
    ''' changes only when the median is positive.
    ''' </summary>
    Function DoGetZ(GasChannel As String, CritChannel As String, Optional MinDeriv As Single = 0.0) As Single

        Dim FoundMin As Integer
        Dim n As Boolean
        Dim NewIterative As Boolean = True
        Dim GasChannelNum, k As Integer
        Dim CriteriaChannelNum As Integer
        Dim a As Single
        Dim Asymptote As Single
        Const IterativeMax As Integer = 1000
        ' FoundX starts at sample 1000 and is handed to getNextN as the point from which the first
        ' criterion search begins.
        Dim FoundX As Integer = IterativeMax
        Dim FoundU As Integer
        Const MaxPoints = 100
        Dim CriteriaArray(MaxPoints) As Single
        Dim J1 As Integer = 0
        ' TRef has Samples + 1 elements, and only indices 0 to Samples − 1 are filled from the
        ' channel.
        Dim TRef(ALVAREL.Samples) As Single


        If ALVAREL.Samples >= 2500 Then

            GasChannelNum = GetChannelNumber(GasChannel)
            If GasChannelNum < 0 Then
                MsgBox("GetZ: Gas channel " & GasChannel & " not found!", MsgBoxStyle.Exclamation)
                Return 0.0
            End If

            CriteriaChannelNum = GetChannelNumber(CritChannel) ' channel's number for time-correction
            If CriteriaChannelNum < 0 Then
                MsgBox("GetZ: Criterion channel " & CritChannel & " not found!", MsgBoxStyle.Exclamation)
                Return 0.0
            End If

            ' The first letter of the gas channel name sets the direction. "o" means a rising
            ' trace whose derivative peak must exceed MinDeriv; any other letter means a falling
            ' trace whose derivative minimum must go below it.
            Dim Direct As String = Mid(LCase(GasChannel), 1, 1)
            Dim UpTrace As Boolean
            If Direct = "o" Then
                UpTrace = True
            Else
                UpTrace = False
            End If

            ' Zero means "use the default": 0.01 for "o", −0.005 for "c" and −0.01 otherwise. A
            ' caller passing 0 explicitly also gets the default.
            If MinDeriv = 0.0 Then
                If Direct = "o" Then
                    MinDeriv = 0.01
                ElseIf Direct = "c" Then
                    MinDeriv = -0.005
                Else
                    MinDeriv = -0.01
                End If
            End If

            For k = 0 To ALVAREL.Samples - 1
                TRef(k) = zData(GasChannelNum)(k)
            Next

            ' The threshold tests below treat the values left in TRef as the derivative, while the
            ' segments handed to getAsymptote are read from the raw zData channel.
            Call getDerivative(TRef)

            J1 = 0
            FoundX = 1000
            ReDim CriteriaArray(MaxPoints)

            Do
                ' Each pass asks getNextN for the next criterion point after the previous one, and
                ' a second call with offset −10 gives the window's end. A negative result from
                ' either call ends the search.
                FoundX = getNextN(FoundX, 0, CriteriaChannelNum) ' Get the next time-correction point after ZStored
                If FoundX < 0 Then Exit Do

                FoundU = getNextN(FoundX, -10, CriteriaChannelNum)
                If FoundU < 0 Then Exit Do
                'Calling to a getNext subroutine again


                a = 0.0 ' the value stored in a is the derivative (or location) of a local minimum
                ' a starts at 0, so only negative derivatives (downtrace) or positive ones
                ' (uptrace) can be picked. If none is, a stays 0 and FoundMin keeps its previous
                ' value.
                For k = FoundX To FoundU ' this loop checks between FoundX and FoundU
                    ' for the minimum value, after which it is stored
                    ' in FoundMin
                    If UpTrace = False Then
                        n = (TRef(k) < a)
                    Else
                        If UpTrace = True Then
                            n = (TRef(k) > a)
                        End If
                    End If
                    If n Then
                        a = TRef(k)
                        FoundMin = k
                    End If
                Next
                ' this if statement checks to see if the minimum value found above is indeed,
                ' a local minimum or just the leftover value from

                If UpTrace = False Then
                    ' The extreme counts only if it lies beyond MinDeriv. With MinDeriv −0.01, a
                    ' minimum of −0.03 qualifies and −0.004 does not.
                    NewIterative = (a < MinDeriv)
                Else
                    If UpTrace = True Then
                        NewIterative = (a > MinDeriv)
                    End If
                End If
                If NewIterative Then ' if a local minimum is found, start the downtrace and see what the asymptote is for that point

                    ' The segment starts two samples before the steepest point, and its upper
                    ' index is the window's remaining length capped at 15. For a steepest point at
                    ' 5000 and FoundU at 5030, 30 is capped to 15, giving 16 values from 4998 to
                    ' 5013.
                    k = FoundMin - 2
                    FoundMin = FoundU - FoundMin
                    If FoundMin > 15 Then FoundMin = 15

                    Dim Sample(FoundMin) As Single
                    Dim m As Integer = 0
                    Do
                        Sample(m) = zData(GasChannelNum)(k)
                        m = m + 1
                        k += 1
                        If m > UBound(Sample) Then Exit Do
                    Loop

                    ' getAsymptote receives the raw segment with three fixed Single arguments.
                    Asymptote = getAsymptote(Sample, 0.05!, 0.6!, 0.97!)
                    'getAsymptote returns the baseline value (calculated by regression)

                    CriteriaArray(J1) = Asymptote
                    J1 = J1 + 1
                    ' At most 101 estimates are collected, indices 0 to 100.
                    If J1 > UBound(CriteriaArray) Then Exit Do
                End If
            Loop

            ' With fewer than five estimates the result is 0 and ZStored is not touched.
            If J1 < 5 Then
                Return 0.0
            End If

            ' Trimming to J1 entries keeps unfilled zero slots out of the median.
            If J1 <= UBound(CriteriaArray) Then
                ReDim Preserve CriteriaArray(J1 - 1)
            End If

            Asymptote = QuickMedian(CriteriaArray, 0)

            ' Only a positive median overwrites ZStored, but the value is returned either way.
            If Asymptote > 0.0 Then
                ALVAREL.ZStored = Asymptote
            End If

            Return Asymptote
        Else
            Return 0.0
        End If
    End Function

    ''' <summary>
    ''' Returns the median number of samples from a criterion point to the derivative's threshold
    ''' crossing. It returns 0 for a record shorter than 2500 samples, a missing channel, or fewer
    ''' than five accepted lags.
    ''' </summary>
    Function DoGetLag(GasChannel As String, CritChannel As String, Optional MinDeriv As Single = 0.0) As Integer

        Dim t As Boolean
        Dim n, k, GasChannelNum As Integer
        Const IterativeMax As Integer = 1000
        Dim FoundX As Integer = IterativeMax
        Const MaxPoints = 100
        Dim CriteriaArray(MaxPoints) As Single
        Dim J1 As Integer = 0
        Dim TRef(ALVAREL.Samples) As Single
        Dim NewIterative As Boolean = True
        Dim CriteriaChannelNum As Integer

        ' The defaults are: "o" looks for the derivative rising above 0.001; "c", "w" and other
        ' letters look for it falling below −0.001. A nonzero MinDeriv from the caller leaves
        ' NewIterative True, so the test is then "above MinDeriv" whatever its sign.
        If MinDeriv = 0.0 Then
            Dim TChannel As String = Mid(LCase(GasChannel), 1, 1)
            If TChannel = "o" Then
                MinDeriv = 0.001
            ElseIf TChannel = "c" Then
                MinDeriv = -0.001
                NewIterative = False
            ElseIf TChannel = "w" Then
                MinDeriv = -0.001
                NewIterative = False
            Else
                MinDeriv = -0.001
                NewIterative = False
            End If
        End If

        If ALVAREL.Samples < 2500 Then Return 0

        If GasChannel <> "" Then
            GasChannelNum = GetChannelNumber(GasChannel)
            If GasChannelNum < 0 Then
                MsgBox("GetLag: Gas channel " & GasChannel & " not found!", MsgBoxStyle.Exclamation)
                Return 0
            End If
        Else
            ' A blank gas channel falls back to the active channel.
            GasChannelNum = ALVAREL.Active
        End If

        CriteriaChannelNum = GetChannelNumber(CritChannel) ' channel's number for time-correction
        If CriteriaChannelNum < 0 Then
            MsgBox("GetLag: Criterion channel " & CritChannel & " not found!", MsgBoxStyle.Exclamation)
            Return 0
        End If
        'stores data in TRef again
        For k = 0 To ALVAREL.Samples - 1
            TRef(k) = zData(GasChannelNum)(k)
        Next

        ' As in DoGetZ, the crossing test below reads TRef after this call as a derivative series.
        Call getDerivative(TRef)

        FoundX = 1000
        ReDim CriteriaArray(MaxPoints)
        J1 = 0


        Do
            ' The criterion points are walked the same way as in DoGetZ, starting from sample
            ' 1000.
            FoundX = getNextN(FoundX, 0, CriteriaChannelNum) ' Get the next time-correction point after ZStored
            If FoundX < 0 Then Exit Do
            k = 0


            ' k counts the samples before the first one that crosses MinDeriv, looking at FoundX
            ' to FoundX + 12. Positions past the record's end still advance k. A first crossing at
            ' FoundX + 4 gives k = 4, and no crossing gives 13.
            For n = FoundX To FoundX + 12
                If n < ALVAREL.Samples Then
                    If NewIterative = False Then
                        t = (TRef(n) < MinDeriv)
                    Else
                        If NewIterative = True Then t = (TRef(n) > MinDeriv)
                    End If
                    If t = True Then Exit For
                End If
                k = k + 1
            Next
            ' Only lags of 2 to 10 samples are kept; crossings at offset 0 or 1 and misses are
            ' discarded.
            If k >= 2 And k < 11 Then
                CriteriaArray(J1) = k

                J1 = J1 + 1
                If J1 > UBound(CriteriaArray) Then Exit Do
            End If
        Loop


        If J1 < 5 Then
            Return 0
        End If

        If J1 <= UBound(CriteriaArray) Then
            ReDim Preserve CriteriaArray(J1 - 1)
        End If

        ' QuickMedian returns a Single, and assigning it to the Integer k rounds it.
        k = QuickMedian(CriteriaArray, 0)

        Return k
    End Function

    ''' <summary>
    ''' Tokens after the first are options. Returns False on an unknown option or a missing channel;
    ''' otherwise it returns True, even when no Z value was found.
    ''' </summary>
    Public Function Interpret_Get_z(ByVal a As String) As Boolean
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        ' The whole command is lowercased, so channel names reach GetChannelNumber and DoGetZ in
        ' lower case.
        Dim word() As String = Split(LCase(a), " ")
        Dim Ubound1 As Integer = UBound(word)
        ' The padding lets a trailing "channel" or "criterion" read Nothing. VB compares Nothing
        ' equal to "", so a missing channel name behaves as if none were given.
        ReDim Preserve word(Ubound1 * 2)
        Dim GasChannel As String = ""
        Dim GasChan As Integer
        Dim CritChannel As String = ""
        Dim CriteriaChan As Integer
        Dim ZValue As Single
        Dim j As Integer
        For j = 1 To Ubound1
            Select Case LCase(word(j))
                Case "channel"
                    j = j + 1
                    GasChannel = word(j)
                Case "criterion"
                    j = j + 1
                    CritChannel = word(j)
                Case Else
                    MsgBox("Get_z: Command " & word(j) & " not found.", MsgBoxStyle.Exclamation)
                    Return False
            End Select
        Next j
        If GasChannel <> "" Then
            GasChan = GetChannelNumber(GasChannel)
            If GasChan < 0 Then
                MsgBox("Get_z: Data Channel " & GasChannel & " does not exist!", MsgBoxStyle.Exclamation)
                Return False
            End If
        Else
            ' Without a channel option, the active channel's Units entry is passed to DoGetZ as
            ' the channel name, and its first letter chooses the trace direction.
            GasChannel = ALVAREL.Units(ALVAREL.Active)
        End If

        ' The criterion channel is required and is checked here before DoGetZ repeats the lookup.
        CriteriaChan = GetChannelNumber(CritChannel)
        If CriteriaChan < 0 Then
            MsgBox("Get_z: Criterion Channel " & CritChannel & " does not exist!", MsgBoxStyle.Exclamation)
            Return False
        End If

        ZValue = DoGetZ(GasChannel, CritChannel)

        ' UserVars(50) serves as a found flag: 1 for a positive Z and 0 otherwise.
        If ZValue > 0.0 Then
            ALVAREL.UserVars(50) = 1.0
        Else
            ALVAREL.UserVars(50) = 0.0
        End If

        ' Unlike DoGetZ, this stores the value even when it is 0, clearing any earlier ZStored.
        ALVAREL.ZStored = ZValue
        Return True
    End Function

End Module
