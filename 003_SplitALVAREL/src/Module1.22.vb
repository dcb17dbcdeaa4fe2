Partial Module Module1

    Public Function GetFileNumber(ByVal zf As String) As Integer

        'This function gets the last numeric value in the string, presuming it follows a . (period) or is at the end.

        Dim j As Integer
        Dim i As Integer
        Dim s As String
        Dim DotPos As Integer

        ' -100 means no rule has matched yet. Every rule code is 0 to 4, so each later test runs
        ' only while GetFileNumber is still negative, and the first rule that matches wins.
        GetFileNumber = -100
        DotPos = InStrRev(zf, ".")
        If DotPos = Len(zf) Then
            If DotPos > 1 Then
                'This channel name ends with a period which should be ignored.
                zf = Left(zf, DotPos - 1)
                DotPos = 0
            End If
        End If
        If DotPos < 1 Then
            'There is no period.
            If IsNumeric(Mid(zf, Len(zf), 1)) Then
                'The last digit in the channel name is numeric so use it.
                GetFileNumber = 0
            End If
        End If
        If DotPos > 0 Then
            'The filename has a period. See if anything after the last period is numeric.
            '   It might be this __.ext (i.e. tmp.0) or __ .element.ext where the numbering is put (123427.0).
            '   Use the last . to find the number
            j = 0
            ' Any digit after the last period selects rule 1, so "file378.0" yields 0, not 378.
            For i = DotPos + 1 To Len(zf)
                If IsNumeric(Mid(zf, i, 1)) Then j = 1
            Next i
            If j = 1 Then
                GetFileNumber = 1
            End If
        End If

        'See if the filename has any period, then numbers at the end.
        If DotPos > 0 And GetFileNumber < 0 Then
            'The name ends with a number. Use it.
            If IsNumeric(Mid(zf, Len(zf), 1)) Then
                GetFileNumber = 2
            End If
        End If
        If DotPos > 1 And GetFileNumber < 0 Then
            'see if the period has a number next to it
            If IsNumeric(Mid(zf, DotPos - 1, 1)) Then
                GetFileNumber = 3
            End If
        End If

        If DotPos > 3 And GetFileNumber < 0 Then
            If LCase(Mid(zf, DotPos - 2, 2)) = "_m" Then
                'If the character before that is a number, use it.
                If IsNumeric(Mid(zf, DotPos - 3, 1)) Then
                    GetFileNumber = 4
                End If
            End If
        End If

        ' FileNumber holds the result and stays -1 when no digits are read.
        Dim FileNumber As Integer = -1
        Select Case GetFileNumber
            Case 0
                'Value is at the end of the name.
                j = 0
                For i = Len(zf) To 1 Step -1
                    s = Mid(zf, i, 1)
                    If IsNumeric(s) Then
                        j = j + 1
                    Else
                        Exit For
                    End If
                Next i
                If j > 0 Then
                    s = Left(zf, Len(zf) - j)
                    ' Trailing digits, such as "chan12", give 12.
                    FileNumber = CInt(Val(Right(zf, j)))
                End If
            Case 1
                'Value is right after the last period.
                j = 0
                For i = DotPos + 1 To Len(zf)
                    s = Mid(zf, i, 1)
                    If IsNumeric(s) Then
                        j = j + 1
                    Else
                        Exit For
                    End If
                Next i
                ' Only digits directly after the period are read, so "run.12b" gives 12, while
                ' "run.b1" selects rule 1 but reads no digits and gives -1.
                If j > 0 Then
                    s = Left(zf, DotPos)
                    FileNumber = CInt(Val(Trim(Mid(zf, DotPos + 1, j))))
                End If
            Case 2
                'Value is at the end of a name that has a period in it such as 434.27.
                j = 0
                For i = Len(zf) To DotPos Step -1
                    s = Mid(zf, i, 1)
                    If IsNumeric(s) Then
                        j = j + 1
                    Else
                        Exit For
                    End If
                Next i
                If j > 0 Then
                    s = Left(zf, Len(zf) - j)
                    FileNumber = CInt(Val(Right(zf, j)))
                End If
            Case 3
                'Value is right before the last period such as 'file378.ext' the 378 is retrieved as the file number.
                j = 0
                For i = DotPos - 1 To 1 Step -1
                    s = Mid(zf, i, 1)
                    If IsNumeric(s) Then
                        j = j + 1
                    Else
                        Exit For
                    End If
                Next i
                If j > 0 Then
                    s = Left(zf, DotPos - 1 - j)
                    ' A digit run too large for Integer makes CInt throw, and here that yields -1.
                    Try
                        FileNumber = CInt(Val(Mid(zf, DotPos - j, j)))
                    Catch ex As Exception
                        FileNumber = -1
                    End Try
                End If
            Case 4
                ' This finds the "_m" that ends just before the period, so the digit scan starts
                ' in front of it.
                DotPos = InStrRev(LCase(zf), "_m", DotPos)
                'Value is right before '_M' such as 'file378_m.ext' the 378 is retrieved as the file number.
                If DotPos > 1 Then
                    j = 0
                    For i = DotPos - 1 To 1 Step -1
                        s = Mid(zf, i, 1)
                        If IsNumeric(s) Then
                            j = j + 1
                        Else
                            Exit For
                        End If
                    Next i
                    If j > 0 Then
                        s = Left(zf, DotPos - 1 - j)
                        Try
                            FileNumber = CInt(Val(Mid(zf, DotPos - j, j)))
                        Catch ex As Exception
                            FileNumber = -1
                        End Try
                    End If
                End If
            Case Else
                FileNumber = -1
        End Select
        GetFileNumber = FileNumber
    End Function

    Public Function Interpret_GetStats(ByVal a As String) As Boolean
        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        ' token(1) is the second word of the command, so the line needs at least two words. The
        ' two passes collapse runs of up to four spaces; longer runs leave empty tokens. An
        ' unknown name returns False.
        Dim token() As String = Split(LCase(a), " ")
        Select Case token(1)
            Case "mean"
                Interpret_GetStats = Interpret_Mean(a)
            Case "uptake", "intake"
                Interpret_GetStats = Interpret_Stuff_Intake_Params(a)
            Case "linear_regression"
                Interpret_GetStats = Interpret_LinReg(a)
            Case "integral", "integrate", "area"
                Interpret_GetStats = Interpret_Integrate(a)
            Case "find_asymptote"
                Interpret_GetStats = Interpret_RegFindAsymptote(a)
        End Select
    End Function

    Public Function Interpret_Transform(ByVal a As String) As Boolean
        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        a = LCase(a)
        Dim token() As String = Split(a, " ")
        Dim ChanName As String = GetStringParameterString(a, "channel")
        If ChanName = "" Then ChanName = ALVAREL.Units(ALVAREL.Active)
        Dim Samp0 As Integer = 0
        Dim Samp1 As Integer = ALVAREL.Samples - 1
        Samp0 = -1
        Samp1 = -1
        ' The cursor range is used only when " selected" appears and a selection exists; otherwise
        ' from/to are read.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            Samp0 = zCursor.FromSample
            Samp1 = zCursor.ToSample
        Else
            Samp0 = GetStringParameterInteger(a, "from")
            Samp1 = GetStringParameterInteger(a, "to")
        End If
        ' all_samples overrides both the selection and from/to.
        If InStr(LCase(a), "all_samples") > 0 Then
            Samp0 = 0
            Samp1 = ALVAREL.Samples - 1
        End If
        ' A negative start becomes 0, and a negative or past-the-end stop becomes the last sample.
        ' If start ends up past stop, the loops below do nothing.
        If Samp0 < 0 Then Samp0 = 0
        If Samp1 < 0 Or Samp1 >= ALVAREL.Samples Then Samp1 = ALVAREL.Samples - 1
        ' This runs before dispatch, so it also runs when the name is unknown or the slope is
        ' missing.
        MakeUndo()

        ' Only linear, power and logarithm use Samp0 and Samp1. The other routines receive only
        ' the command text.
        Select Case LCase(token(1))
            Case "normalize", "normal"
                Interpret_Transform = Interpret_Normalize(a)
            Case "difference_sum", "absolute_difference_sum"
                Interpret_Transform = Interpret_ADS(a)
            Case "differentiate", "differ", "deriv", "derivative", "slope"
                Interpret_Transform = Interpret_Derivative(a)
            Case "general"
                Interpret_Transform = Interpret_General(a)
            Case "integrate", "integral", "area"
                Interpret_Transform = Interpret_Integral(a)
            Case "sliding_sd"
                Interpret_Transform = Interpret_Sliding_SD(a)
            Case "intermittent_mass_processing", "intermittent_mass"
                Interpret_Transform = Interpret_Intermittent_Mass(a)
            Case "body_mass_processing"
                Interpret_Transform = Interpret_bodyMass3(a)
            Case "uptake_processing", "intake_processing"
                Interpret_Transform = Interpret_Intake(a)
            Case "naive_uptake", "naive_intake"
                Interpret_Transform = Interpret_NaiveIntake(a)
            Case "grouped_rfid_intake", "grouped_rfid_uptake"
                Interpret_Transform = Interpret_Intake_GroupedRFID(a)
            Case "intake_pattern", "intake_pattern_analysis"
                Interpret_Transform = Interpret_Intake(a & " only_pattern_analysis")
            Case "intermittent_mass_processing_windelta"
                Interpret_Transform = Interpret_Mass_Processing_winDelta(a)
            Case "savitsky_golay", "savitzky_golay"
                Interpret_Transform = Interpret_SavGol(a)

            Case "linear"
                Dim Slope As Single
                Dim Intercept As Single
                Dim pr As String
                pr = GetStringParameterString(a, "slope")
                Slope = GetValue(pr, 0)
                pr = GetStringParameterString(a, "intercept")
                Intercept = GetValue(pr, 0)
                ' A missing intercept defaults to 0, so the transform is a pure scale.
                If Intercept = Missing Then
                    Intercept = 0
                End If
                If Slope = Missing Or GetStringParameterString(a, "slope") = "" Then
                    'Fail if there is no slope. Slope is required.
                    Return False
                End If
                Dim j As Integer
                ' The result is read from the Active channel and written to the Target channel.
                ' Target samples outside the range keep their old values. With slope 2 and
                ' intercept 1, a value of 3 becomes 7.
                For j = Samp0 To Samp1
                    'Do the work here. 
                    zData(ALVAREL.Target)(j) = zData(ALVAREL.Active)(j) * Slope + Intercept
                Next j
                Interpret_Transform = True
            Case "z_transform"
                Interpret_Transform = Interpret_z_Transform(a)

            Case "power"
                Dim Exponent As Single
                Dim pr As String
                pr = GetStringParameterString(a, "exponent")
                Exponent = GetValue(pr, 0)
                'Fail if there is no exponent. Exponent is required.
                If Exponent = Missing Or pr = "" Then Return False
                Dim j As Integer
                ' A negative sample raised to a fractional exponent gives NaN.
                For j = Samp0 To Samp1
                    'Do the work here. 
                    zData(ALVAREL.Target)(j) = CSng(zData(ALVAREL.Active)(j) ^ Exponent)
                Next j
                Interpret_Transform = True
            Case "logarithm"
                Dim Base As Single
                Dim pr As String
                pr = GetStringParameterString(a, "base")
                Base = GetValue(pr, 0)
                Base = GetValue(pr, 0)
                Dim j As Integer
                ' A base of 0 or less uses the natural log. With base 10, a value of 100 becomes
                ' 2.
                For j = Samp0 To Samp1
                    'Do the work here. 
                    Dim v As Single = zData(ALVAREL.Active)(j)
                    If v > 0 Then
                        If Base > 0 Then
                            v = CSng(Math.Log(v) / Math.Log(Base))
                        Else
                            v = CSng(Math.Log(v))
                        End If
                    Else
                        ' Log is undefined for values of 0 or less, so they are written as 0.
                        v = 0
                    End If
                    zData(ALVAREL.Target)(j) = v
                Next j
                Interpret_Transform = True
            Case "exponential"
                Dim Base As Single
                Dim pr As String
                pr = GetStringParameterString(a, "base")
                Base = GetValue(pr, 0)
                Dim j As Integer
                ' A missing base, or one of 0 or less, uses e. With base 10, a value of 2 becomes
                ' 100.
                For j = Samp0 To Samp1
                    If Base > 0 Then
                        zData(ALVAREL.Target)(j) = CSng(Base ^ zData(ALVAREL.Active)(j))
                    Else
                        zData(ALVAREL.Target)(j) = CSng(Math.Exp(zData(ALVAREL.Active)(j)))
                    End If
                Next j
                Interpret_Transform = True
            Case "sum", "absolute_sum"
                Dim RunningSum As Single = 0
                Dim j As Integer
                ' Running sum of the samples, or of their absolute values: 1, -2, 3 gives 1, -1, 2,
                ' or 1, 3, 6 as absolute_sum.
                For j = Samp0 To Samp1
                    If token(1) = "sum" Then RunningSum += zData(ALVAREL.Active)(j) Else RunningSum += Math.Abs(zData(ALVAREL.Active)(j))
                    zData(ALVAREL.Target)(j) = RunningSum
                Next j
                Interpret_Transform = True
            Case "remove_mode"
                ' The mode is the mean of the fullest bin when the samples are binned sd_multiplier
                ' standard deviations wide; it is subtracted, so the commonest level becomes 0.
                Dim Values() As Single = zData(ALVAREL.Active).Skip(Samp0).Take(Samp1 - Samp0 + 1).ToArray()
                Dim Mean As Single = Values.Average()
                Dim Width As Double = GetValue(GetStringParameterString(a, "sd_multiplier"), 0) * Math.Sqrt(Values.Average(Function(v) (v - Mean) ^ 2))
                If Width <= 0 Then Width = 1
                Dim ModeValue As Single = Values.GroupBy(Function(v) Math.Floor(v / Width)).OrderByDescending(Function(g) g.Count()).First().Average()
                Dim j As Integer
                For j = Samp0 To Samp1
                    zData(ALVAREL.Target)(j) = zData(ALVAREL.Active)(j) - ModeValue
                Next j
                Interpret_Transform = True
            Case Else
                MsgBox("Transform " & token(1) & " is not recognized. Cannot continue.", MsgBoxStyle.Exclamation)
                Interpret_Transform = False
        End Select
    End Function

    Public Function Interpret_Sliding_SD(ByVal a As String) As Boolean
        ' The array holds Samples + 1 entries, indexes 0 to Samples, and only the first Samples
        ' entries are copied.
        Dim sds(ALVAREL.Samples) As Single
        Dim slide As Integer = 10
        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        Dim token() As String = Split(LCase(a), " ")
        Dim n As Integer = UBound(token)
        ReDim Preserve token(2 * n)

        ' slide_samples takes priority and window is the fallback. A window below 3 becomes 10.
        slide = GetStringParameterInteger(a, "slide_samples")
        If slide < 1 Then
            slide = GetStringParameterInteger(a, "window")
        End If
        If slide < 3 Then slide = 10
        Dim SDChan As Integer = ALVAREL.Active
        Dim SD As Boolean = MakeSlidingSD(slide, SDChan, sds)
        ' The Target channel is changed only when MakeSlidingSD reports success. It is then
        ' overwritten across all samples, regardless of any from/to range.
        If SD Then
            Dim j As Integer
            For j = 0 To ALVAREL.Samples - 1
                zData(ALVAREL.Target)(j) = sds(j)
            Next
        End If
        Return SD
    End Function

End Module
