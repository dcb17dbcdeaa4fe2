Option Explicit On
Imports System.Math
Imports LibExpeData
Imports LibExpeDataUI
Imports LibDataAnalysis
Imports NLog

Partial Public Module Module1

#Region "Spreadsheet interfaces"

    Public Function Spread_GetCell(ByVal Row As Integer, ByVal Col As Integer) As String

        ' An empty cell reads as "" rather than Nothing.
        If FrmSplitALVAREL.DGV1.Rows(Row).Cells(Col).Value Is Nothing Then
            Return ""
        End If

        Return FrmSplitALVAREL.DGV1.Rows(Row).Cells(Col).Value.ToString

    End Function
    Public Function Spread_Delete() As Boolean

        FrmSplitALVAREL.DGV1.Rows.Clear()
        FrmSplitALVAREL.DGV1.Columns.Clear()
        FrmSplitALVAREL.DGV1.ColumnCount = 100
        FrmSplitALVAREL.DGV1.RowCount = 1000
        FrmSplitALVAREL.DGV1.RowHeadersWidth = 60

        ' Col is -1 so that the first column advance lands on column 0.
        SpreadSheet.Col = -1
        SpreadSheet.Row = 0
        SpreadSheet.IsModified = False
        SpreadSheet.IsSaved = True

        Return True

    End Function
    Public Function Spread_SetCell(ByVal Row As Integer, ByVal Col As Integer, ByVal Value As String) As Boolean

        'this first one actaully pushes the data to the spreadsheet
        Try
            ' Growth is triggered by the tracked SpreadSheet.Row, not the Row argument. It adds
            ' 100 rows once the tracked row is within 5 of the end.
            If SpreadSheet.Row >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                FrmSplitALVAREL.DGV1.Rows.Add(100)
            End If
            FrmSplitALVAREL.DGV1.Rows(Row).Cells(Col).Value = Value

            Return True

        Catch
            Return False
        End Try

    End Function
    Public Function Spread_NewLine() As Boolean

        Try
            SpreadSheet.Col = -1
            SpreadSheet.Row += 1

            If SpreadSheet.Row >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                FrmSplitALVAREL.DGV1.Rows.Add(100)
            End If
            Return True

        Catch
            Return False
        End Try

    End Function

#End Region

#Region "Statistics functions for macro use"

    Public Function Interpret_LinReg(ByVal a As String) As Boolean
        'interprets a LinearRegression macro command
        'is configured to return several values
        'first deltay and deltax are calculated and solved
        'and the results used to calculate the slope and intercept

        Dim ArgumentCount As Integer
        Dim xchan As Integer = -1
        Dim i As Integer
        Dim sumxsq, sumysq, sumxy As Double
        Dim x, y As Double
        Dim f As Single
        Dim startzero As Boolean
        Dim slope, intercept As Single
        Dim r2 As Single
        Dim s2 As Double
        Dim ssqfit As Double
        Dim seSlope As Double
        Dim vard As Double
        Dim F2 As Double
        Dim prob As Double
        Dim DeltaX As Double

        Dim degfree As Integer
        Dim seEstimate As Double
        Dim FromSample As Integer
        Dim ToSample As Integer
        Dim Inactive As Integer
        Dim Sample As Integer
        Dim s As String

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")          'get rid of unclean white space

        Dim p() As String = Split(a)
        ArgumentCount = UBound(p)
        ' Padding the array means p(i + 1) after the last token reads Nothing rather than
        ' throwing, so a keyword given without a value still parses.
        ReDim Preserve p(ArgumentCount * 2)

        'get our subrange if we have a cursor range
        Dim FromCursorSample As Integer = -1
        Dim ToCursorSample As Integer = -1

        'if we have our selection set, then use it
        If zCursor.Selected Then
            FromCursorSample = zCursor.FromSample
            ToCursorSample = zCursor.ToSample
        Else    'as a last resort
            FromCursorSample = GetStringParameterInteger(a, "from")    'expecting a 1-based value
            ToCursorSample = GetStringParameterInteger(a, "to")        'expecting a 1-based value
        End If


        'fudging values for the entire range if not 0 or above maxs
        If FromCursorSample < 0 Then FromCursorSample = 0
        If ToCursorSample < 0 Or ToCursorSample >= ALVAREL.Samples Then ToCursorSample = ALVAREL.Samples - 1

        FromSample = FromCursorSample
        ToSample = ToCursorSample

        'now process arguments
        'setup initial conditions for slope/intercept
        startzero = False
        f = 0      '0 if no 'timebase' argument; chan if 'xchan'
        RegParams.Degree = 1
        RegParams.Skip = 1
        RegParams.xStartAtZero = False
        RegParams.XChannel = 0
        RegParams.Slope = 0
        RegParams.Intercept = 0
        ' Tokens 0 and 1 are never read as arguments.
        For i = 2 To ArgumentCount
            Select Case LCase(p(i))
                Case "timebase"
                    ' Only the first three letters are compared, and the match is case sensitive.
                    ' For example, "minutes" gives 1/60, while "Minutes" or an unknown word falls
                    ' through to seconds (1).
                    s = Left(p(i + 1), 3)       'skip over the timebase parameter in normal interpretation
                    Select Case s
                        Case "mil"
                            f = 1000
                        Case "hou", "hrs"
                            f = 1 / 3600
                        Case "min"
                            f = 1 / 60
                        Case Else
                            f = 1
                    End Select
                    ' This moves past the value token so it is not also matched as a keyword.
                    i += 1
                    RegParams.XSecMultiplier = f  'passing this for the control panel
                    RegParams.XChannel = -1
                Case "startzero"
                    startzero = True
                    RegParams.xStartAtZero = True
                Case "xchannel"       'expecting a 0-based value for the channel, or its name
                    xchan = If(IsNumeric(p(i + 1)), Val(p(i + 1)), -1)
                    i += 1
                    If xchan < 0 Then
                        xchan = GetChannelNumber(p(i))
                    End If
                    ' Valid channels are 0 to Channels - 1.
                    If xchan < 0 Or xchan > ALVAREL.Channels - 1 Then
                        ALVAREL.ErrorString = "Invalid X channel in getstats linear_regression"
                        Return False
                    Else
                        RegParams.XChannel = xchan
                        RegParams.XSecMultiplier = 0
                    End If

                Case "all_samples"
                    FromSample = 0
                    ToSample = ALVAREL.Samples - 1

            End Select
        Next i

        If f = 0 And xchan < 0 Then
            Return False
        End If

        ' ReDim without Preserve clears every earlier result. Slots 0-11 hold the regression and
        ' the generic sample information starts at slot 12.
        ReDim StatsStuff(42)    'largest requirement

        StatsStuff(0).Description = "Slope"
        StatsStuff(1).Description = "Intercept"
        StatsStuff(2).Description = "N"
        StatsStuff(3).Description = "SESlope"
        StatsStuff(4).Description = "SEEstimate"
        StatsStuff(5).Description = "RSquared"
        StatsStuff(6).Description = "F"
        StatsStuff(7).Description = "Prob"
        StatsStuff(8).Description = "XAxis"
        StatsStuff(9).Description = "SSResids"
        StatsStuff(10).Description = "MSResids"
        StatsStuff(11).Description = "NewLine"
        StuffStatsGeneric(12, 0, 0)   'we always stuff the sample info

        'need at least 3 points to make this work
        If ToSample - FromSample + 1 < 3 Then
            For i = 0 To 11
                StatsStuff(i).StringValue = "."
            Next i
            Return False
        End If
        'calculate our slope and intercept

        sumxsq = 0
        sumysq = 0
        sumxy = 0

        'One pass through to find the averages of the x, y values (to enable centering)
        Dim xmean As Double = 0
        Dim ymean As Double = 0
        For Sample = FromSample To ToSample
            If xchan >= 0 Then
                x = zData(xchan)(Sample)
            Else
                If startzero Then
                    ' With startzero, x counts from the first selected sample. Otherwise x is
                    ' absolute: with SInt 0.5 and f 1/60, sample 120 gives x = 1 minute.
                    x = (Sample - FromSample) * ALVAREL.SInt * f   'for selection the slope approaches infinity
                    'so we're just going to start it at 0.
                Else
                    x = Sample * ALVAREL.SInt * f
                End If
            End If
            y = zData(ALVAREL.Active)(Sample)

            xmean += x
            ymean += y
        Next
        xmean = xmean / (ToSample - FromSample + 1)
        ymean = ymean / (ToSample - FromSample + 1)

        'Second pass through to calculate regression using 'centered' x and y values
        For Sample = FromSample To ToSample

            If xchan >= 0 Then
                x = zData(xchan)(Sample)
            Else
                If startzero Then
                    x = (Sample - FromSample) * ALVAREL.SInt * f   'for selection the slope approaches infinity
                    'so we're just going to start it at 0.
                Else
                    x = Sample * ALVAREL.SInt * f
                End If
            End If

            y = zData(ALVAREL.Active)(Sample)
            'center the regression around the averages of x and y
            x = x - xmean
            y = y - ymean

            sumxy += x * y
            'this is just s[x**2* n]
            sumxsq += (x * x)
            'this is just s[y**2 * n]
            sumysq += y * y
        Next Sample

        'calculate slope and intercept
        If sumxsq > 1.0E-35 Then
            slope = sumxy / sumxsq                   'this is just s[x*y] / s[x**2]
            ssqfit = sumxy ^ 2 / sumxsq              'this is just (s[x*y]**2)/(s[x**2*n])
        Else
            slope = 0
            ssqfit = 0
        End If


        ' The slope is the same with or without centring, but the intercept has to be taken back
        ' to raw units. For points (1,3), (2,5) and (3,7): xmean is 2, ymean is 5 and the slope is
        ' 2, so the intercept is 5 - 2*2 = 1.
        intercept = CSng(ymean - slope * xmean)                    'calculate the real intercept, compensating for the centering

        'now r2
        vard = sumysq - ssqfit
        degfree = ToSample - FromSample + 1 - 2
        s2 = vard / degfree
        ' Rounding can leave vard slightly below zero, so s2 is clamped at zero.
        If s2 < 0 Then
            s2 = 0
        End If
        If s2 > 0 Then
            F2 = ssqfit / s2                          'F with 1 degree of freedom
        Else
            ' With a perfect fit s2 is zero, so F is set to 1000000 instead of dividing by zero.
            F2 = 1000000
        End If

        'this is getting complicated, lol
        seEstimate = Sqrt(s2)
        ' A flat y gives a total of zero, which is reported as r2 = 1. The result is then held
        ' within 0 to 1.
        If sumysq > 1.0E-30 Then
            r2 = CSng(ssqfit / sumysq)              'this is just (slope**2 * s[x**2 * n]) / (s[y**2 * n])
        Else
            r2 = 1
        End If
        If r2 > 1 Then
            r2 = 1
        End If
        If r2 < 0 Then
            r2 = 0
        End If

        If sumxsq > 1.0E-35 Then
            seSlope = Sqrt(s2 / sumxsq)                  'this should be [ ((s[y**2 * n])-(slope**2)*(s[x**2*n])) / ((s[x**2 * n]) * (sample points - 2)) ]**(1/2)
        Else
            seSlope = 0
        End If

        ' The F test uses 1 degree of freedom for the fit and n - 2 for the residuals.
        prob = fprob(F2, 1, degfree)

        RegParams.Slope = slope         ' used to pass back for output strings, etc.
        RegParams.Intercept = intercept
        StatsStuff(0).NumValue = slope
        StatsStuff(1).NumValue = intercept
        StatsStuff(2).NumValue = ToSample - FromSample + 1
        StatsStuff(3).NumValue = CSng(seSlope)
        StatsStuff(4).NumValue = CSng(seEstimate)
        StatsStuff(5).NumValue = r2
        StatsStuff(6).NumValue = CSng(F2)
        StatsStuff(7).NumValue = CSng(prob)

        'finally stuff the xunit
        Dim xunit As String
        If xchan >= 0 Then
            xunit = ALVAREL.Units(xchan)
        Else
            ' The unit is recovered from the multiplier. 1000 is above 2 and gives millisec.
            ' 1/3600 is about 0.000278, below 1/3500, and gives hours. 1/60 is about 0.0167, below
            ' 1/50, and gives minutes. Anything else gives seconds.

            If f > 2 Then
                xunit = "millisec"
            ElseIf f < CSng(1 / 3500) Then
                xunit = "hours"
            ElseIf f < CSng(1 / 50) Then
                xunit = "minutes"
            Else
                xunit = "seconds"
            End If

        End If
        StatsStuff(8).StringValue = xunit

        StatsStuff(9).NumValue = CSng(vard)
        StatsStuff(10).NumValue = CSng(s2)

        StatsStuff(11).StringValue = vbNewLine

        Return True

    End Function
    ''' <summary>
    ''' Returns an F-test tail probability folded into 0 to 0.5. The branch depends on the parity of
    ''' v1 and v2: v1 even goes to label2, v2 even with v1 odd goes to label1, and both odd goes to
    ''' label3. With v1 = 1, as in a regression, the path follows the parity of n - 2.
    ''' </summary>
    Public Function fprob(f As Single, v1 As Integer, v2 As Integer) As Single
        'calculate probability of result of F test
        'i can't make this algorithm work!
        'i grinned at it a good hour
        'i should have just data mined some stats books
        'adapted from "Numerical Recipies in Basic"
        '  W.H. Press, B. P. Flannery,
        '  S. A. Teukolsky, W.T. Vetterling
        'Cambridge University Press, 1997
        'these are not the real ones given at the back of the book
        'i hacked them to get them to work.  a lot.

        Dim ia As Double
        Dim z, y As Double
        Dim term As Double
        Dim m As Double
        Dim i As Double
        Dim vn As Double
        Dim a1 As Single
        Dim prob As Double
        Dim flag As Double
        Dim rf As Double
        Dim v As Double
        Dim sum As Double
        Dim x As Double
        Dim y1 As Double
        Dim pi As Double

        pi = Math.PI

        ' Any F below 0.3 returns 0.4 without being computed.
        If f < 0.3 Then
            Return 0.4
        End If

        If v1 = 2 * Int(v1 / 2 + 0.1) Then GoTo label2
        If v2 = 2 * Int(v2 / 2 + 0.1) Then GoTo label1
        GoTo label3
label1:
        ' a1 stays 0 on the label2 path and is 1 only here, which selects the power applied at
        ' label4.
        a1 = 1
        x = 1 / (1 + f * v1 / v2)
        flag = v2 + 1
        v = v1 - 2
        GoTo label4
label2:
        x = 1 / (1 + v2 / (f * v1))
        flag = v1 + 1
        v = v2 - 2
label4:
        sum = 0
        term = 1
        z = 2
        Do
            sum = sum + term
            term = term * x * (z + v) / z
            z = z + 2
        Loop While z < flag
        y1 = Sqrt(1 - x)
        If a1 = 0 Then
            prob = sum * y1 ^ v2
            GoTo label6
        End If
        prob = sum * y1 ^ v1
        GoTo label6
label3:
        x = 1 / (1 + f * v1 / v2)
        y = 1 - x
        sum = 0
        term = 1
        z = 2
        flag = v2
        GoTo label7
label5:
        sum = sum + term
        term = term * x * z / (z + 1)
        z = z + 2
label7:
        If z < flag Then GoTo label5
        term = term * v2
        z = 3
        flag = v1 + 1
        v = v2 - 2
        GoTo label8
label9:
        sum = sum - term
        term = term * y * (z + v) / z
        z = z + 2
label8:
        If z < flag Then GoTo label9
        ia = Atan(Sqrt(f * v1 / v2))
        rf = sum * Sqrt(y * x)
        prob = 1 - 2 * (ia + rf) / pi
        rf = sum * Sqrt(y * x)
        prob = 1 - 2 * (ia + rf) / pi
label6:
        ' Values above one half are reflected, so the result never exceeds 0.5, and it is floored
        ' at 0.
        If prob > 0.5 Then
            prob = 1 - prob
            GoTo label11
        End If
label11:
        If prob < 0 Then prob = 0
        Return CSng(prob)

    End Function
    Public Function Interpret_Integrate(ByVal a As String) As Boolean
        'interprets a GetStats Integrate
        'also includes results of subtracting baseline due to problem
        'with integrating with a baseline
        'makes the baseline process a global parameter

        Dim ArgumentCount As Integer
        Dim i As Integer
        Dim X1 As Single
        Dim X2 As Single
        Dim y1 As Single
        Dim f As Single
        Dim x As Single
        Dim startzero As Boolean
        Dim y As Single
        Dim baseline As Single
        Dim startav As Integer
        Dim endav As Integer
        Dim InvalidArgument As Boolean
        Dim area() As Single
        Dim fx, fy As Single
        Dim TotChannel As Integer
        Dim Inactive As Integer
        Dim Sample As Integer
        Dim UnitSample As Integer
        Dim s As String
        Dim BaseType As String
        Dim StartValue As Single
        Dim EndValue As Single
        Dim dBase As Single
        Dim dArea() As Single
        Dim j As Integer

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")          'get rid of unclean white space

        Dim p() As String = Split(a)
        ArgumentCount = UBound(p)
        ReDim Preserve p(ArgumentCount * 2)

        'get our subrange if we have a cursor range
        Dim FromCursorSample As Integer = -1
        Dim ToCursorSample As Integer = -1

        'if we have our selection set, then use it
        If zCursor.Selected Then
            FromCursorSample = zCursor.FromSample
            ToCursorSample = zCursor.ToSample
        Else    'as a last resort
            FromCursorSample = GetStringParameterInteger(a, "from")    'expecting a 1-based value
            ToCursorSample = GetStringParameterInteger(a, "to")        'expecting a 1-based value
        End If


        'fudging values for the entire range if not 0 or above maxs
        If FromCursorSample < 0 Then FromCursorSample = 0
        If ToCursorSample < 0 Or ToCursorSample >= ALVAREL.Samples Then ToCursorSample = ALVAREL.Samples - 1

        TotChannel = ALVAREL.Active
        startav = 0
        endav = 0

        'now process arguments
        'setup initial conditions for slope/intercept
        startzero = False
        f = 0      '0 if no 'timebase' argument; chan if 'xchan'
        RegParams.XChannel = 0
        BaseType = ""
        ' Any token that is not a keyword, including an empty token left by extra spaces, makes the
        ' command fail. from and to were read above, so only their values are skipped here.
        For i = 2 To ArgumentCount
            Select Case LCase(p(i))
                Case "baseline"
                    ' The command string is not needed after the cursor range is read, so a is
                    ' reused to hold the baseline type.
                    a = p(i + 1)        'skip over 'baseline' parameter
                    i += 1
                    BaseType = a

                Case "value"
                    a = p(i + 1)
                    i += 1
                    If Len(a) > 0 Then
                        baseline = GetValue(a, 0)
                    Else
                        baseline = 0
                    End If

                ' This is a sample count for averaging. It is negated for the first cursor and
                ' passed unchanged for the second.
                Case "start_average"
                    i += 1
                    startav = GetValue(p(i), 0)

                Case "end_average"
                    i += 1
                    endav = GetValue(p(i), 0)

                Case "timebase"
                    s = Left(p(i + 1), 3)
                    Select Case s
                        Case "mil"
                            f = 1000
                        Case "hou"
                            f = 1 / 3600
                        Case "min"
                            f = 1 / 60
                        Case Else
                            f = 1
                    End Select
                    i += 1                          'skip timebase
                    IntParams.XSecMultiplier = f        'passing this for the control panel
                    IntParams.XChannel = 0
                Case "from", "to"
                    i += 1
                Case Else
                    'i.e. don't touch values after 'value'
                    InvalidArgument = True
                    Exit For
            End Select
        Next i

        If f = 0 And UnitSample = 0 Then
            InvalidArgument = True
        End If
        If InvalidArgument Then Return False

        'calculate area                   ***********

        'assign commonly used function values
        ReDim area(ToCursorSample)

        'can do multiple ranges
        'if nothing specified then just do the actives selected samples
        'product is an array of positive areas (one for each channel)?
        ReDim StatsStuff(42)    'switched to z(i) method (known largest requirement)

        StatsStuff(0).Description = "Area"
        StatsStuff(1).Description = "N"
        StatsStuff(2).Description = "Baseline"
        StatsStuff(3).Description = "BaseType"
        StatsStuff(4).Description = "TimeBase"
        StatsStuff(5).Description = "NewLine"

        'need at least 3 data points to make this work!
        If ToCursorSample - FromCursorSample + 1 < 3 Then
            For i = 0 To 5
                StatsStuff(i).StringValue = "."
            Next i
            Return False
        End If

        'precalculate our baseline value to subtract from our buffer here
        If BaseType = "zero" Then baseline = 0
        If BaseType = "first_cursor" Then
            baseline = GetBaseMean(ALVAREL.Active, FromCursorSample, -startav)
        End If
        If BaseType = "second_cursor" Then
            baseline = GetBaseMean(ALVAREL.Active, ToCursorSample, endav)
        End If
        If BaseType = "prop" Then
            StartValue = GetBaseMean(ALVAREL.Active, FromCursorSample, -startav)
            EndValue = GetBaseMean(ALVAREL.Active, ToCursorSample, endav)
            baseline = (StartValue + EndValue) / 2
        Else    'if we set a manual baseline then...
            StartValue = baseline
            EndValue = baseline
        End If

        'first subtract the baseline from a copy of our current active channel
        dBase = (EndValue - StartValue) / (ToCursorSample - FromCursorSample + 1)
        ReDim dArea(ToCursorSample)
        For j = FromCursorSample To ToCursorSample
            dArea(j) = zData(ALVAREL.Active)(j) - (StartValue + (j - FromCursorSample) * dBase)
        Next

        fy = 0
        ' The step width in the chosen time units.
        x = ALVAREL.SInt * f

        For j = FromCursorSample To ToCursorSample - 1
            y1 = dArea(j)
            fx = dArea(j + 1)
            ' This is the trapezoid rule, x*(y1 + fx)/2. Values 1 and 3 with a step of 0.5 add
            ' 1.0. area(j) keeps the running total up to sample j.
            fy = fy + (y1 * x) + ((fx - y1) * x / 2)
            area(j) = fy
        Next
        IntParams.Area = fy

        StatsStuff(0).NumValue = fy
        StatsStuff(1).NumValue = ToCursorSample - FromCursorSample + 1
        StatsStuff(2).NumValue = baseline
        StatsStuff(3).StringValue = BaseType
        StatsStuff(5).StringValue = vbNewLine

        'get unit string for time base
        If UnitSample > 0 Then
            s = Trim(Str(UnitSample))
        Else

            If f > 2 Then
                s = "millisec"
            ElseIf f < CSng(1 / 3500) Then
                s = "hours"
            ElseIf f < CSng(1 / 50) Then
                s = "minutes"
            Else
                s = "seconds"
            End If

        End If
        StatsStuff(4).StringValue = s

        StuffStatsGeneric(6, 0, 0)

        Return True

    End Function


#End Region

    Public Function Interpret_Zero_Channel(ByVal a As String) As Boolean
        'basically a speciallized CopyChannel that zeros the values pointed to by parameters.  
        'this routine outright violates the paradigm tha v=f(x)
        'in order to create the oposit effect of either
        '1) copy with offset or v=f(x)+c for a particular parameter set or value x

        'we simply take the average from the first and last samples and set that value to zero

        Dim FromSample As Integer = -1
        Dim ToSample As Integer = -1
        Dim i As Integer
        Dim MeanValue, sum As Double

        ' The leading space is required before "selected", and a cursor selection must exist.
        ' Otherwise the from and to parameters are used.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then 'selected samples...
            FromSample = zCursor.FromSample
            ToSample = zCursor.ToSample
        Else
            FromSample = GetStringParameterInteger(a, "from")
            ToSample = GetStringParameterInteger(a, "to")
        End If

        If FromSample < 0 Then FromSample = 0
        If ToSample < 0 Or ToSample >= ALVAREL.Samples Then ToSample = ALVAREL.Samples - 1

        MeanValue = 0
        sum = 0

        'get our mean at this point
        For i = FromSample To ToSample
            sum += zData(ALVAREL.Active)(i)
        Next
        ' The mean is taken over the range only, but it is subtracted from every sample of the
        ' channel. Results go to Target and are read from Active.
        MeanValue = sum / (ToSample - FromSample + 1)

        'Subtract the incumbent active value from every point won
        For i = 0 To ALVAREL.Samples - 1
            zData(ALVAREL.Target)(i) = zData(ALVAREL.Active)(i) - MeanValue
        Next i

        Return True

    End Function
    Public Function Interpret_Span_Channel(ByVal a As String) As Boolean
        'basically a speciallized CopyChannel that zeros the values pointed to by parameters.  
        'this routine outright violates the paradigm tha v=f(x)
        'in order to create the oposit effect of either
        '1) copy with offset or v=f(x)+c for a particular parameter set or value x

        'we simply take the average from the first and last samples and shoft that amount downward

        Dim FromSample As Integer = -1
        Dim ToSample As Integer = -1
        Dim i As Integer
        Dim meanvalue As Double
        Dim sum As Double

        ' Lower-casing and removing "=" let keywords and their values match as plain
        ' space-separated words.
        a = LCase(a)
        a = Replace(a, "=", " ")
        a = Replace(a, "  ", " ")

        Dim SpanValue As String = ""
        Dim Value As Single

        'get our span range if selected
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then 'selected samples...
            FromSample = zCursor.FromSample
            ToSample = zCursor.ToSample
        Else
            FromSample = GetStringParameterInteger(a, "from")
            ToSample = GetStringParameterInteger(a, "to")
        End If

        If InStr(a, "all_samples") > 0 Then
            FromSample = 0
            ToSample = ALVAREL.Samples - 1
        End If

        If FromSample < 0 Then FromSample = 0
        If ToSample < 0 Or ToSample >= ALVAREL.Samples Then ToSample = ALVAREL.Samples - 1

        SpanValue = GetStringParameterString(a, "span")
        Value = GetValue(SpanValue, 0)

        ' "span_value" is tried only when "span" is absent or zero.
        If Value = Missing Or Value = 0 Then
            SpanValue = GetStringParameterString(a, "span_value")
            Value = GetValue(SpanValue, 0)
        End If

        If Value = 0 Then
            MsgBox("Can't span to zero!", vbExclamation)
            Return False
        End If

        If Value = Missing Then
            MsgBox("Span value not found!", vbExclamation)
            Return False
        End If

        meanvalue = 0
        sum = 0

        'get our mean at this point
        For i = FromSample To ToSample
            sum += zData(ALVAREL.Active)(i)
        Next
        meanvalue = sum / (ToSample - FromSample + 1)

        'spanning to zero can result in missing values, so don't bother with this
        If meanvalue = 0 Then
            Return False
        End If

        ' This becomes a scale factor, not a shift. For example, a mean of 4 and a span of 10 give
        ' 2.5, so the range mean in Target becomes 10.
        meanvalue = Value / meanvalue 'get our downward shift at this point

        'Subtract the incumbent active value from every point won
        For i = 0 To ALVAREL.Samples - 1
            zData(ALVAREL.Target)(i) = zData(ALVAREL.Active)(i) * meanvalue
        Next i

        Return True

    End Function


    Public Function Interpret_Prompt(InputCopy As String) As Boolean
        'print something to the screen in the macro session
        'this should be a modeless dialog maybe

        Dim SpeakMode As Boolean
        Dim s As String
        Dim i As Integer

        InputCopy = InputCopy.Trim()

        'determine LCase(action) for "red" coloring or interactive mode
        SpeakMode = False
        ' The keyword must start the text. "speak" or "announce" routes the text to SayIt instead
        ' of a dialog.
        If InStr(LCase(InputCopy), "speak") = 1 Then SpeakMode = True
        If InStr(LCase(InputCopy), "announce") = 1 Then SpeakMode = True

        ' During log playback or batching nothing is shown and the macro goes on.
        If Not Macro.LogPlayBack And Not Macro.Batching Then

            ' The prompt text is everything after the first space. A bare keyword shows the
            ' default message.
            i = InStr(InputCopy, " ")
            If i > 1 Then
                s = Mid(InputCopy, i, Len(InputCopy))
                s = Trim(s)
            Else
                s = "Please click OK to continue."
            End If

            'new check for batched macros
            'look for "no_batch" as the initial argument of any batched macro command
            'quickly sanity test the length of the remainder of the string
            i = InStr(s, "no_batch")
            ' "no_batch" is 8 characters, so the text kept starts just after it. It is kept only
            ' when something follows.
            If i > 0 And Len(s) > i + 8 Then
                s = Trim(Mid(s, i + 8, Len(s)))
                If Macro.Batching Then
                    Return False
                End If
            End If

            'if s is a null value then the commands begin immediately after the "prompt" keyword
            ' 22.0.1 fix
            If s <> "" Then
                'first replace \n, \r and \t with appropriate characters
                s = Replace(s, "\n", vbNewLine)
                s = Replace(s, "\r", vbNewLine)
                s = Replace(s, "\t", vbTab)
            End If

            'input prompt remark parameters
            s = ScanForRemarksParameter(s)
            'input prompt parameters
            s = ScanForParameter(s)

            If SpeakMode Then
                SayIt(s)
            Else
                i = MsgBox(s, vbOKCancel, "Macro prompt")
                ' Cancel only raises Macro.Cancel, and the prompt still returns True.
                If (i = vbCancel) Then      'exit on cancel button
                    Macro.Cancel = True
                End If
            End If

            Return True

        End If
        Return True

    End Function

End Module
