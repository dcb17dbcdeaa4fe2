' Turns menu picks on the graph into text commands for the program's macro interpreter, and keeps
' the shared selection and channel state in step with what the graph reports. Each handler carries
' a GraphCommandAttribute whose dotted Name places it under a Transform or Tools heading. A
' handler either returns fixed command text or shows a dialog and builds the text from what the
' user entered. It returns an empty string when the dialog is not confirmed with OK.
' ExecuteMacroCommand wraps any handler in an Action that runs the returned text and then
' refreshes the form and the graph. The two selection handlers write the cursor range and active
' channel into ALVAREL and zCursor, which several handlers read back.
Imports LibDataAnalysis
Imports LibExpeData
Imports LibExpeDataUI
Imports SplitALVAREL.Module1
Imports LibExpeData.LabelData
Imports LibExpeData.Types

Module ModGraphCommands
    ''' <summary>
    ''' Marks a method with a dotted command path such as "Transform.Common.Flip". The attribute may
    ''' only be applied to methods, and the path is given as the single constructor argument.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class GraphCommandAttribute
        Inherits Attribute
        ''' <summary>
        ''' Set once by the constructor from the attribute argument. The dots split the path into
        ''' nested menu levels.
        ''' </summary>
        Public Name As String
        Sub New(ByVal n As String)
            Me.Name = n
        End Sub
    End Class

#Region "Transform handlers"
#Region "Undo"
    ''' <summary>
    ''' The single-line result "Undo" goes through the record-and-interpret branch of
    ''' ExecuteMacroCommand, like every other one-line command.
    ''' </summary>
    <GraphCommandAttribute("Transform.Undo")>
    Public Function TransformUndo(sender As Object, args As GraphEventArgs) As String
        Return "Undo"
    End Function
#End Region
#Region "Common"
    <GraphCommandAttribute("Transform.Common.Linear")>
    Public Function TransformLinear(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform normalize all_samples"
    End Function

    ''' <summary>
    ''' Fixed-exponent entries differ only in the exponent value. 0.33333333 is the decimal
    ''' approximation of 1/3 used for the cube root.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Exponent.Cube Root")>
    Public Function TransformExponentialCubeRoot(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform power all_samples exponent 0.33333333"
    End Function

    <GraphCommandAttribute("Transform.Common.Exponent.Square Root")>
    Public Function TransformExponentialSquareRoot(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform power all_samples exponent 0.50"
    End Function

    <GraphCommandAttribute("Transform.Common.Exponent.Square")>
    Public Function TransformExponentialSquare(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform power all_samples exponent 2.0"
    End Function

    <GraphCommandAttribute("Transform.Common.Exponent.Cube")>
    Public Function TransformExponentialCube(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform power all_samples exponent 3.0"
    End Function

    ''' <summary>
    ''' The exponent text from the dialog goes into the command as typed, with no parsing or range
    ''' check here. Any value problem is left to the interpreter.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Exponent.Other Power")>
    Public Function TransformExponentialOther(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim s As New DlgSimpleInput("User-Entered Exponent", "Exponent")
        If s.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("transform power all_samples exponent {0}", s.Read())
    End Function

    <GraphCommandAttribute("Transform.Common.Exponent.10^Y")>
    Public Function TransformExponentialTenTo(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform exponential all_samples base 10"
    End Function
    ''' <summary>
    ''' The e^Y entry leaves out the base argument, unlike the base 10 and base 2 entries beside it.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Exponent.e^Y")>
    Public Function TransformExponentialETo(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform exponential all_samples"
    End Function
    <GraphCommandAttribute("Transform.Common.Exponent.2^Y")>
    Public Function TransformExponential2To(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform exponential all_samples base 2"
    End Function

    <GraphCommandAttribute("Transform.Common.Logarithm.Base 2")>
    Public Function TransformLogarithmicBase2(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform logarithm all_samples base 2"
    End Function

    ''' <summary>
    ''' As with e^Y, the natural-log entry leaves out the base argument, while the base 2 and base
    ''' 10 entries name theirs.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Logarithm.Base e")>
    Public Function TransformLogarithmicBaseE(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform logarithm all_samples"
    End Function

    <GraphCommandAttribute("Transform.Common.Logarithm.Base 10")>
    Public Function TransformLogarithmicBase10(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform logarithm all_samples base 10"
    End Function

    ''' <summary>
    ''' A linear map with slope -1 and intercept 0 negates each sample, so 3 becomes -3.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Flip")>
    Public Function TransformFlip(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform linear all_samples slope -1 intercept 0"
    End Function

    ''' <summary>
    ''' Raising each sample to the power -1 gives its reciprocal, so 4 becomes 0.25.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Reciprocal")>
    Public Function TransformReciprocal(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform power all_samples exponent -1"
    End Function

    ''' <summary>
    ''' Division is expressed as a linear transform whose slope is the reciprocal of the divisor,
    ''' with intercept 0.
    ''' </summary>
    <GraphCommandAttribute("Transform.Common.Divide")>
    Public Function TransformCommonDivide(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim s As New DlgSimpleInput("User-Entered Divisor", "Divisor")
        s.TextBox1.Text = "100"
        If s.ShowDialog() <> DialogResult.OK Then Return ""
        ' Val reads the leading numeric part of the text and gives 0 for non-numeric input, so a
        ' blank or non-numeric entry falls into the zero check below.
        Dim divisor As Single = Val(s.Read())
        ' Any divisor whose magnitude is below this tiny threshold counts as zero. In that case
        ' the user is warned and no command is built.
        If Math.Abs(divisor) < 0.0000000000000000000000000000000000000001 Then
            MsgBox("No dividing by 0 in this program!", MsgBoxStyle.Exclamation)
            Return Nothing
        End If
        ' With the default divisor of 100 the slope becomes 0.01, and the command reads "transform
        ' linear all_samples slope 0.01  intercept 0".
        divisor = 1 / divisor
        Return "transform linear all_samples slope " & Format(divisor, "") & "  intercept 0"
    End Function

    <GraphCommandAttribute("Transform.Common.Multiply")>
    Public Function TransformCommonMultiply(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim s As New DlgSimpleInput("User-Entered Divisor", "Divisor")
        s.TextBox1.Text = "100"
        If s.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("transform linear intercept 0 slope {0}", s.Read())
    End Function

    <GraphCommandAttribute("Transform.Common.Add/Subtract")>
    Public Function TransformCommonAddSubtract(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim s As New DlgSimpleInput("Enter Number, - To Subtract", "Number")
        s.TextBox1.Text = "1"
        If s.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("transform linear slope 1.0 intercept {0}", s.Read())
    End Function

    <GraphCommandAttribute("Transform.Common.Center")>
    Public Function TransformCommonCenter(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction zero_channel all_samples"
    End Function

    <GraphCommandAttribute("Transform.Common.Normalize")>
    Public Function TransformCommonNormalize(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform normalize all_samples"
    End Function
#End Region
#Region "General"
    ''' <summary>
    ''' Passes the user's expression to the general transform unchanged, so the interpreter must
    ''' accept its syntax as typed.
    ''' </summary>
    <GraphCommandAttribute("Transform.General")>
    Public Function TransformGeneral(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim s As New DlgSimpleInput("General Macro Expression", "Expression")
        If s.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("transform general expression {0}", s.Read())
    End Function
#End Region
#Region "Calculus"
#Region "Integrate"
    ''' <summary>
    ''' The integrate entries and the differentiate entries below differ only in the timebase
    ''' keyword: seconds, minutes or hours.
    ''' </summary>
    <GraphCommandAttribute("Transform.Calculus.Integrate.vs Seconds")>
    Public Function TransformIntegrateSeconds(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform integrate all_samples timebase seconds"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Integrate.vs Minutes")>
    Public Function TransformIntegrateMinutes(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform integrate all_samples timebase minutes"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Integrate.vs Hours")>
    Public Function TransformIntegrateHours(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform integrate all_samples timebase hours"
    End Function
#End Region
#Region "Differentiate"
    <GraphCommandAttribute("Transform.Calculus.Differentiate.vs Seconds")>
    Public Function TransformDifferentiateSeconds(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform differentiate all_samples timebase seconds"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Differentiate.vs Minutes")>
    Public Function TransformDifferentiateMinutes(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform differentiate all_samples timebase minutes"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Differentiate.vs Hours")>
    Public Function TransformDifferentiateHours(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform differentiate all_samples timebase hours"
    End Function
#End Region
#Region "Sums"
    ''' <summary>
    ''' The four sum entries differ only in the transform keyword, and each is applied to all
    ''' samples.
    ''' </summary>
    <GraphCommandAttribute("Transform.Calculus.Sum.Simple Sum")>
    Public Function TransformSum(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform sum all_samples"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Sum.Absolute Sum")>
    Public Function TransformAbsoluteSum(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform absolute_sum all_samples"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Sum.Difference Sum")>
    Public Function TransformDifferenceSum(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform difference_sum all_samples"
    End Function

    <GraphCommandAttribute("Transform.Calculus.Sum.Absolute Difference Sum")>
    Public Function TransformAbsoluteDifferenceSum(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "transform absolute_difference_sum all_samples"
    End Function
#End Region
#End Region
#Region "Boolean"
    ''' <summary>
    ''' DlgBooleanData builds the whole command itself, so this handler returns the dialog's text
    ''' unchanged.
    ''' </summary>
    <GraphCommandAttribute("Transform.Boolean.Data Boolean")>
    Public Function TransformBooleanData(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim f As New DlgBooleanData("Boolean Data Filter")
        If f.ShowDialog() <> DialogResult.OK Then Return ""
        Return f.Read()
    End Function
    <GraphCommandAttribute("Transform.Boolean.Sample# Boolean")>
    Public Function TransformBooleanSample(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        MsgBox("Not yet implemented", MsgBoxStyle.Information)
        Return ""
    End Function
#End Region
#Region "Corrections"
#Region "Smooth"
    <GraphCommandAttribute("Transform.Corrections.Smooth.Nearest Neighbor/Boxcar")>
    Public Function TransformCorrectionsSmoothNN(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim NewSmooth As New DlgSimpleInput("Boxcar Smoothing Window", "Samples")
        NewSmooth.TextBox1.Text = "5"
        If NewSmooth.ShowDialog() <> DialogResult.OK Then Return ""
        If Val(NewSmooth.Read()) < 3 Then
            MsgBox("Window must be >= 3 samples!", MsgBoxStyle.Exclamation)
            Return ""
        End If
        Return String.Format("correction smooth_nearest_neighbor all_samples width {0}", NewSmooth.Read())
    End Function

    <GraphCommandAttribute("Transform.Corrections.Smooth.Triangular")>
    Public Function TransformCorrectionsSmoothTri(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim NewSmooth As New DlgSimpleInput("Triangular Smoothing Window", "Samples")
        NewSmooth.TextBox1.Text = "5"
        If NewSmooth.ShowDialog() <> DialogResult.OK Then Return ""
        If Val(NewSmooth.Read()) < 3 Then
            MsgBox("Window must be >= 3 samples!", MsgBoxStyle.Exclamation)
            Return ""
        End If
        Return String.Format("correction smooth_triangular all_samples width {0}", NewSmooth.Read())

    End Function

    <GraphCommandAttribute("Transform.Corrections.Smooth.Infinite Impulse Response")>
    Public Function TransformCorrectionsSmoothIIR(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim NewSmooth As New DlgSimpleInput("Infinite Impulse Response Window", "Samples")
        NewSmooth.TextBox1.Text = "5"
        If NewSmooth.ShowDialog() <> DialogResult.OK Then Return ""
        If Val(NewSmooth.Read()) < 3 Then
            MsgBox("Window must be >= 3 samples!", MsgBoxStyle.Exclamation)
            Return ""
        End If
        Return String.Format("correction smooth IIR all_samples width {0}", NewSmooth.Read())
    End Function

    <GraphCommandAttribute("Transform.Corrections.Smooth.Savitzky-Golay")>
    Public Function TransformCorrectionsSmoothSG(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim NewSmooth As New DlgSimpleInput("Savitzky-Golay Smoothing Window", "Samples")
        NewSmooth.TextBox1.Text = "15"
        If NewSmooth.ShowDialog() <> DialogResult.OK Then Return ""

        If Val(NewSmooth.Read()) < 5 Then
            MsgBox("Window must be >= 5 samples!", MsgBoxStyle.Exclamation)
            Return ""
        End If
        Return String.Format("transform savitzky_golay window {0}", NewSmooth.Read())
    End Function
#End Region
#Region "Drift Correction"
    ''' <summary>
    ''' DlgDrift assembles the drift-correction command, and this handler returns it unchanged.
    ''' </summary>
    <GraphCommandAttribute("Transform.Corrections.Drift Correction")>
    Public Function TransformCorrectionsDrift(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgDrift()
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Lag Correction"
    <GraphCommandAttribute("Transform.Corrections.Lag Correction.Seconds")>
    Public Function TransformCorrectionsLagSeconds(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim NewLag As New DlgSimpleInput("Correct time lag", "Lag (Seconds)")
        ' Prefills the dialog with the stored lag in seconds: LagSamples 4 times SInt 0.5 shows
        ' "2".
        NewLag.TextBox1.Text = Format(ALVAREL.LagSamples * ALVAREL.SInt, "")
        If NewLag.ShowDialog() <> DialogResult.OK Then Return ""

        ' Stores the entered seconds back as whole samples before the command runs. With SInt 0.5,
        ' an entry of 3 gives LagSamples 6. CInt rounds halves to even, so 1.25 seconds (2.5
        ' samples) stores 2.
        ALVAREL.LagSamples = CInt(Val(NewLag.Read()) / ALVAREL.SInt)
        Return String.Format("correction lag all_samples seconds {0}", NewLag.Read())
    End Function

    <GraphCommandAttribute("Transform.Corrections.Lag Correction.Samples")>
    Public Function TransformCorrectionsLagSamples(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim NewLag As New DlgSimpleInput("Correct time lag", "Lag (Samples)")
        NewLag.TextBox1.Text = Format(ALVAREL.LagSamples, "")
        If NewLag.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("correction lag all_samples shift {0}", NewLag.Read())
    End Function
#End Region
#Region "De-Spike Corrections"
    <GraphCommandAttribute("Transform.Corrections.De-Spike.De-Spike Active Channel")>
    Public Function TransformCorrectionsDespikeActive(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction despike all_samples derivative_trigger 75 max_spike_width 5"
    End Function

    <GraphCommandAttribute("Transform.Corrections.De-Spike.De-Spike All Channels")>
    Public Function TransformCorrectionsDespikeAll(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction despike all_samples derivative_trigger 75 max_spike_width 5 all_channels"
    End Function

    <GraphCommandAttribute("Transform.Corrections.De-Spike.De-Spike Settings")>
    Public Function TransformCorrectionsDespikeSettings(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction despike all_samples derivative_trigger 75 max_spike_width 5 all_channels"
    End Function
#End Region
#Region "Clip"
    <GraphCommandAttribute("Transform.Corrections.Clip")>
    Public Function TransformCorrectionsClip(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgBooleanData("Boolean Data Filter")
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Rollover"
    <GraphCommandAttribute("Transform.Corrections.Count Rollover")>
    Public Function TransformCorrectionsCount(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction count_rollover"
    End Function

    <GraphCommandAttribute("Transform.Corrections.Summation Rollover")>
    Public Function TransformCorrectionsSummation(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction summation_rollover"
    End Function
#End Region
#Region "Dezero"
    <GraphCommandAttribute("Transform.Corrections.Dezero")>
    Public Function TransformCorrectionsDezero(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "correction dezero"
    End Function
#End Region
#End Region
#Region "Advanced Currents"
#Region "Z-Transform"
    <GraphCommandAttribute("Transform.Advanced.Z Transform")>
    Public Function TransformAdvancedZ(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim Ztransform As New DlgSimpleInput("Z (Instantaneous) Transform", "Z Value")
        If ALVAREL.ZStored > 0 Then
            Ztransform.TextBox1.Text = Format(ALVAREL.ZStored, "")
        Else
            ALVAREL.ZStored = 0.25
            Ztransform.TextBox1.Text = Format(ALVAREL.ZStored, "")
        End If
        If Ztransform.ShowDialog() <> DialogResult.OK Then Return ""

        ' The entry is accepted only if it parses above 0.00001. Otherwise the handler returns an
        ' empty string and ZStored keeps its previous value.
        Dim zVal As Single = GetValue(Ztransform.Read(), 0)
        If zVal <= 0.00001 Then Return ""
        ALVAREL.ZStored = zVal
        ' ZStored holds the parsed value, but the command carries the text exactly as the user
        ' typed it.
        Return String.Format("transform z_transform all_samples z {0}", Ztransform.Read())
    End Function
#End Region
#Region "Intake"
    ''' <summary>
    ''' Intake, intermittent mass, EthoScan, Savitzky-Golay and equalize each delegate the whole
    ''' command to their own dialog and return its text.
    ''' </summary>
    <GraphCommandAttribute("Transform.Advanced.Intake Processing")>
    Public Function TransformAdvancedIntake(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgIntake()
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Intermittent Mass"
    <GraphCommandAttribute("Transform.Advanced.Intermittent Mass Processing")>
    Public Function TransformAdvancedMass(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim J As New DlgIntermittentMass
        If J.ShowDialog() <> DialogResult.OK Then Return ""
        Return J.Read()
    End Function
#End Region
#Region "EthoScan"
    <GraphCommandAttribute("Transform.Advanced.EthoScan")>
    Public Function TransformAdvancedEthoscan(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgEthoscan
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Savitzky-Golay"
    <GraphCommandAttribute("Transform.Advanced.Savitzky-Golay")>
    Public Function TransformAdvancedSavitzky(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgSavGol
        If j.ShowDialog <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Equalize Channels"
    <GraphCommandAttribute("Transform.Advanced.Equalize Channels")>
    Public Function TransformAdvancedEqualize(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgEqualize
        If j.ShowDialog <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#End Region
#Region "Advanced Genetics"
#Region "Std Dev"
    <GraphCommandAttribute("Transform.Advanced.Sliding Std Deviation")>
    Public Function TransformAdvancedSlidingSD(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim Slide As New DlgSimpleInput("Sliding Std Deviation", "Slide Samples")
        If Slide.ShowDialog <> DialogResult.OK Then Return ""
        Dim nValue As Single = GetValue(Slide.Read(), 0)
        If nValue <= 1.0 Then Return ""
        Return "transform sliding_sd all_samples slide_samples " & Slide.Read()
    End Function
#End Region
#Region "Remove Mode"
    <GraphCommandAttribute("Transform.Advanced.Remove Mode")>
    Public Function TransformAdvancedRemoveMode(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim SD As New DlgSimpleInput("Remove Mode", "Std Dev Multiplier")
        If SD.ShowDialog <> DialogResult.OK Then Return ""
        Dim nValue As Single = GetValue(SD.Read(), 0)
        If nValue <= 0.01 Then Return ""
        Return "transform remove_mode sd_multiplier " & SD.Read()
    End Function
#End Region
#End Region
#Region "Conversions"
#Region "Water Vapor"
    <GraphCommandAttribute("Transform.Conversions.Water Vapor.Deg C To Sat kPa WVP")>
    Public Function TransformConversionsCtokPa(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "convert celsius_to_kpa_wvp all_samples no_prompt"
    End Function

    <GraphCommandAttribute("Transform.Conversions.Water Vapor.Sat kPa WVP to Dewpoint Deg C")>
    Public Function TransformConversionskPaToC(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "Convert kpa_wvp_to_celsius all_samples no_prompt"
    End Function
#End Region
#Region "Temperature"
    <GraphCommandAttribute("Transform.Conversions.Temperature.C to F")>
    Public Function TransformConversionsCtoF(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "' Centigrade to Fahrenheit conversion" & vbCrLf & "transform linear all_samples slope 1.8 intercept 32"
    End Function

    <GraphCommandAttribute("Transform.Conversions.Temperature.F to C")>
    Public Function TransformConversionsFtoC(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "' Fahrenheit to Centigrade conversion" & vbCrLf & "transform linear all_samples slope 1 intercept -32" & vbCrLf & "transform linear all_samples slope 0.5555555 intercept 0"
    End Function

    <GraphCommandAttribute("Transform.Conversions.Temperature.C to K")>
    Public Function TransformConversionsCtoK(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "' Centigrade to Kelvin conversion" & vbCrLf & "transform linear all_samples slope 1 intercept 273.15"
    End Function

    <GraphCommandAttribute("Transform.Conversions.Temperature.K to C")>
    Public Function TransformConversionsKtoC(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "' Kelvin to Centigrade conversion" & vbCrLf & "transform linear all_samples slope 1 intercept -273.15"
    End Function
#End Region
#End Region
#Region "Selection"
#Region "Store Location"
    ''' <summary>
    ''' Store and Restore issue the paired selection commands. A restore has something to bring back
    ''' only after an earlier store.
    ''' </summary>
    <GraphCommandAttribute("Transform.Selection.Store Location")>
    Public Function TransformSelectionStore(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "selection store"
    End Function
#End Region
#Region "Restore Location"
    <GraphCommandAttribute("Transform.Selection.Restore Location")>
    Public Function TransformSelectionRestore(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "selection restore"
    End Function
#End Region

#Region "Change Left (Start)"
    <GraphCommandAttribute("Transform.Selection.Change Left")>
    Public Function TransformSelectionChangeLeft(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim ChLeft As New DlgSimpleInput("Change Selection Left (Start)", "Samples")
        ChLeft.TextBox1.Text = "-1"
        If ChLeft.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("selection change_left {0}", ChLeft.Read())
    End Function
#End Region
#Region "Change Right (End)"
    <GraphCommandAttribute("Transform.Selection.Change Right")>
    Public Function TransformSelectionChangeRight(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim ChRight As New DlgSimpleInput("Change Selection Right (End)", "Samples")
        ChRight.TextBox1.Text = "-1"
        If ChRight.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("selection change_right {0}", ChRight.Read())
    End Function
#End Region
#Region "Zeros"
    <GraphCommandAttribute("Transform.Selection.Zero Selected")>
    Public Function TransformZero(sender As Object, args As GraphEventArgs) As String
        Dim i = args.CursorStart
        Dim j = args.CursorEnd
        Dim activeTitle = args.SelectedChannels(0)
        Dim activeIndex = GetChannelNumber(activeTitle)

        ' A width of zero or less is rejected with an exception before any data is read. The
        ' exception leaves ExecuteMacroCommand before the refresh calls.
        If (j - i) <= 0 Then Throw New GraphCommandException("Invalid cursor, width is <= 0")
        ' Skip and Take select samples CursorStart up to CursorEnd-1. A cursor from 10 to 15
        ' therefore reads the five samples at indices 10 through 14 of that channel's zData row.
        Dim medianValue As Single = QuickMedian(zData(activeIndex).Skip(CInt(i)).Take(CInt(j - i)).ToArray(), 0)

        ' For channel CO2 with a median of 3.2, the result is "transform general expression
        ' CO2=CO2-3.2".
        Return String.Format("transform general expression {0}={1}-{2}", activeTitle, activeTitle, medianValue)
    End Function
#End Region

#Region "Span Selected"
    <GraphCommandAttribute("Transform.Selection.Span Selected")>
    Public Function TransformSpan(ByVal sender As Object, ByVal args As GraphEventArgs) As String

        Dim SpanInput As New DlgSimpleInput("Change Selection Right (End)", "Samples")
        SpanInput.TextBox1.Text = "0.2094"
        If SpanInput.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("correction span_channel selected span_value {0}", SpanInput.Read())
    End Function
#End Region
#Region "Replace With Constant (Add)"
    <GraphCommandAttribute("Transform.Selection.Replace With Constant")>
    Public Function TransformSelectionAdd(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgSimpleInput("Replace Selection With Constant", "Number")
        If j.ShowDialog() <> DialogResult.OK Then Return ""

        Return String.Format("assign selected = {0}", j.Read())
    End Function
#End Region
#Region "Interpolate Across"
    <GraphCommandAttribute("Transform.Selection.Interpolate Across")>
    Public Function TransformInterpolate(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "interpolate linear selected"
    End Function
#End Region
#End Region
#End Region

#Region "Tools handlers"
#Region "Active Channel"
    <GraphCommandAttribute("Tools.Active Channel")>
    Public Function ToolsActive(sender As Object, args As GraphEventArgs) As String
        Dim c As New DlgChooseChannel("Select Active Channel")
        If c.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("active channel {0}", c.Read())
    End Function
#End Region
#Region "Create"
#Region "Interpolated Channel"
    <GraphCommandAttribute("Tools.Create.Interpolated Channel")>
    Public Function ToolsCreateInterpolated(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim i As New DlgInterpolateData()
        If i.ShowDialog() <> DialogResult.OK Then Return ""
        Return i.Read()
    End Function
#End Region

#Region "New Channel"
    <GraphCommandAttribute("Tools.Create.New Channel")>
    Public Function ToolsCreateNewChannel(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim t As New DlgSimpleInput("Create New Channel", "Channel Name")
        If t.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("Create Channel {0}", t.Read())
    End Function
#End Region

#Region "New Channels"
    <GraphCommandAttribute("Tools.Create.New Channels")>
    Public Function ToolsCreateNewChannels(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim t As New DlgSimpleInput("Create New Channels", "Channel Names" & vbCrLf & "(Space Delimited)")
        If t.ShowDialog() <> DialogResult.OK Then Return ""
        Dim S As String = t.Read()
        ' InStr returns 0 when the text is absent, so each Replace runs only when there is
        ' something to change.
        If InStr(S, ",") > 0 Then S = Replace(S, ",", " ")          ' no comma
        If InStr(S, "  ") > 0 Then S = Replace(S, "  ", " ")        ' no double spaces
        Return "Create Channels " & S

    End Function
#End Region

#Region "Criterion Channel"
    <GraphCommandAttribute("Tools.Create.Criterion Channel")>
    Public Function ToolsCreateCriterion(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim m As New DlgCreateCriterion()
        If m.ShowDialog() <> DialogResult.OK Then Return ""
        Return m.Read()
    End Function
#End Region
#End Region
#Region "Delete"
#Region "Channel"
    <GraphCommandAttribute("Tools.Delete.Channel")>
    Public Function ToolsDeleteChannel(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        ' StuffComboWithChannelTitles must fill the combo before ShowDialog so the user can pick
        ' an existing channel title.
        Dim q As New DlgCombo("Delete Channel", "Channel Name")
        StuffComboWithChannelTitles(q.ComboBox1)
        If q.ShowDialog() <> DialogResult.OK Then Return ""

        Return String.Format("Delete Channel {0}", q.Read())
    End Function
#End Region
#Region "Channels"
    <GraphCommandAttribute("Tools.Delete.Channels")>
    Public Function ToolsDeleteChannels(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        ' Uses the same comma and double-space cleanup as New Channels. The prompt allows a
        ' trailing * in a name.
        Dim t As New DlgSimpleInput("Delete Channels", "Channel Names" & vbCrLf & "(Space Delimited!" & vbCrLf & "* = OK at end)")
        If t.ShowDialog() <> DialogResult.OK Then Return ""
        Dim S As String = t.Read()
        If InStr(S, ",") > 0 Then S = Replace(S, ",", " ")          ' no comma
        If InStr(S, "  ") > 0 Then S = Replace(S, "  ", " ")        ' no double spaces
        Return "Delete Channels " & S
    End Function
    ''' <summary>
    ''' Issues the same delete-all-markers command as the Marker Ops entry below.
    ''' </summary>
    <GraphCommandAttribute("Tools.Delete.Markers")>
    Public Function ToolsDeleteMarkers(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "Delete all_markers"
    End Function
#End Region
#End Region
#Region "Write"
    <GraphCommandAttribute("Tools.Write")>
    Public Function ToolsWrite(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim f As New DlgWrite()
        If f.ShowDialog() <> DialogResult.OK Then Return ""
        Return f.Read()
    End Function
#End Region
#Region "Marker Ops"

    <GraphCommandAttribute("Tools.Marker Ops.Delete Markers")>
    Public Function ToolsMarkersDelete(sender As Object, args As GraphEventArgs) As String
        Return "delete all_markers"
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Select Using Markers")>
    Public Function ToolsMarkersSelect(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        ' The marker dialog opens only when ALVAREL.Markers is at least 1. Otherwise the user is
        ' warned and an empty string is returned.
        If ALVAREL.Markers < 1 Then
            MsgBox("No markers found, so selecting with markers" & vbCrLf & "can't be done.", MsgBoxStyle.Exclamation)
            Return ""
        End If
        Dim asl As New DlgMarkerSelection()
        If asl.ShowDialog() <> DialogResult.OK Then Return ""

        Return asl.Read()
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Place Data Marker")>
    Public Function ToolsMarkersPlaceData(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim f As New DlgPlaceDataMarker()
        If f.ShowDialog() <> DialogResult.OK Then Return ""
        Return f.Read()
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Place Hour Marker")>
    Public Function ToolsMarkersPlaceHour(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim xq As New DlgCombo("Create First Hour Marker", "Choose/Enter Marker")
        xq.ComboBox1.Items.Clear()
        For x As Int16 = Asc("A") To Asc("Z")
            xq.ComboBox1.Items.Add(Chr(x))
        Next x
        For x As Int16 = Asc("0") To Asc("9")
            xq.ComboBox1.Items.Add(Chr(x))
        Next x
        xq.ComboBox1.Text = "A"
        If xq.ShowDialog() <> DialogResult.OK Then Return ""

        Dim ss As String = "assign first_hour_marker "
        ' The extra question is asked only when zCursor holds a selection. Only Yes adds
        ' from_selected, so No and Cancel both keep the default search. With Yes and "C" chosen,
        ' the result is "assign first_hour_marker from_selected C".
        If zCursor.Selected Then
            Dim ans As MsgBoxResult = MsgBox("Do you want to start searching only from" & vbCrLf & "the end of the current selected area?", MsgBoxStyle.YesNoCancel)
            If ans = MsgBoxResult.Yes Then ss &= "from_selected "
        End If
        ss &= xq.Read()
        Return ss
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Place Time Marker")>
    Public Function ToolsMarkersPlaceTime(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim f As New DlgTimeMarker()
        If f.ShowDialog() <> DialogResult.OK Then Return ""
        Return f.Read()
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.ASCII Markers From This Channel")>
    Public Function ToolsMarkersASCII(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "marker create_from_channel"
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Find Next Marker Pair")>
    Public Function ToolsMarkersFindNext(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim r As String = "findwindow next_markers selected" & vbCrLf
        r &= "select window"
        Return r
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Mark Selection Start")>
    Public Function ToolsMarkersMarkSelStart(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim xq As New DlgCombo("Selection Start", "Choose/Enter Marker")
        xq.ComboBox1.Items.Clear()
        For x As Int16 = Asc("A") To Asc("Z")
            xq.ComboBox1.Items.Add(Chr(x))
        Next x
        For x As Int16 = Asc("0") To Asc("9")
            xq.ComboBox1.Items.Add(Chr(x))
        Next x
        xq.ComboBox1.Text = "A"
        If xq.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("assign selection_start_marker {0}", xq.Read())
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Mark Selection End")>
    Public Function ToolsMarkersMarkSelEnd(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim xq As New DlgCombo("Selection End", "Choose/Enter Marker")
        xq.ComboBox1.Items.Clear()
        For x As Int16 = Asc("A") To Asc("Z")
            xq.ComboBox1.Items.Add(Chr(x))
        Next x
        For x As Int16 = Asc("0") To Asc("9")
            xq.ComboBox1.Items.Add(Chr(x))
        Next x
        xq.ComboBox1.Text = "A"
        If xq.ShowDialog() <> DialogResult.OK Then Return ""
        Return String.Format("assign selection_end_marker {0}", xq.Read())
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Event Markers")>
    Public Function ToolsMarkersEvent(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim i As New DlgEventMarkers()
        If i.ShowDialog() <> DialogResult.OK Then Return ""
        Return i.Read()
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Store Markers")>
    Public Function ToolsMarkersStore(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "markers store"
    End Function

    <GraphCommandAttribute("Tools.Marker Ops.Restore Markers")>
    Public Function ToolsMarkersRestore(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Return "markers restore"
    End Function
#End Region
#Region "Macro"
    <GraphCommandAttribute("Tools.Macro.Start Recording")>
    Public Function ToolsMacroEnd(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        FrmSplitALVAREL.ChkRecMacro.Checked = True
        Return ""
    End Function

    <GraphCommandAttribute("Tools.Macro.Stop Recording")>
    Public Function ToolsMacroStart(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        FrmSplitALVAREL.ChkRecMacro.Checked = False
        Return ""
    End Function
#End Region
#Region "Advanced"
#Region "Interpolate Across Criterion Channel"
    <GraphCommandAttribute("Tools.Advanced.Interpolate Across Criterion Channel")>
    Public Function ToolsAdvancedInterpolateAcross(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim i As New DlgInterpolate()
        If i.ShowDialog() <> DialogResult.OK Then Return ""
        Return i.Read
    End Function
#End Region

#Region "Create Interpolated Channel"
    <GraphCommandAttribute("Tools.Advanced.Create Interpolated Channel")>
    Public Function ToolsAdvancedInterpolatedChannel(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim i As New DlgInterpolateData()
        If i.ShowDialog() <> DialogResult.OK Then Return ""
        Return i.Read
    End Function
#End Region

#Region "Extract Data"
    <GraphCommandAttribute("Tools.Advanced.Extract Data")>
    Public Function ToolsAdvancedExtract(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim i As New DlgExtractData()
        If i.ShowDialog() <> DialogResult.OK Then Return ""
        Return i.Read
    End Function
#End Region


#Region "Find Contiguous Criterion Sections"
    <GraphCommandAttribute("Tools.Advanced.Find Contiguous Criterion Sections")>
    Public Function ToolsAdvancedFindContiguous(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgContiguous()
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Mask a Counter Channel"
    <GraphCommandAttribute("Tools.Advanced.Mask a Counter Channel")>
    Public Function ToolsAdvancedMaskCounter(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgMaskCounter()
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Equalize"
    <GraphCommandAttribute("Tools.Advanced.Equalize Reference Sections")>
    Public Function ToolsAdvancedEqualize(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgEqualizeChannels
        If j.ShowDialog <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#Region "Circadian Phases"
    <GraphCommandAttribute("Tools.Advanced.Mark Circadian Phases")>
    Public Function ToolsAdvancedMarkCircadian(ByVal sender As Object, ByVal args As GraphEventArgs) As String
        Dim j As New DlgCircadian()
        If j.ShowDialog() <> DialogResult.OK Then Return ""
        Return j.Read()
    End Function
#End Region
#End Region
#End Region

#Region "Handlers"
#Region "Channel"
    ''' <summary>
    ''' Records the change as an "active channel" macro line. ALVAREL.Active and ALVAREL.Target are
    ''' then both set to the first selected index, and ALVAREL.Selected is set. First() needs at
    ''' least one selected channel.
    ''' </summary>
    Public Sub Graph_OnChannelChange(ByVal sender As Object, args As GraphEventArgs)
        RecordMacroCommand(String.Format("active channel {0}", args.SelectedChannels.First()))
        ALVAREL.Active = args.SelectedChannelIndices.First()
        ALVAREL.Target = args.SelectedChannelIndices.First()
        ALVAREL.Selected = True
    End Sub
#End Region
#Region "Selection"
    ''' <summary>
    ''' Keeps two copies of the selection in step: the ALVAREL fields and zCursor. Code that reads
    ''' either one depends on both being set here.
    ''' </summary>
    Public Sub Graph_OnSelectionChange(ByVal sender As Object, args As GraphEventArgs)
        ' The recorded line carries start, end and total sample count, for example "select
        ' selectedwindow from 100 to 250 of 5000".
        RecordMacroCommand(String.Format("select selectedwindow from {0} to {1} of {2}", args.CursorStart, args.CursorEnd, args.Samples))

        ' CInt rounds the cursor positions to whole sample indices. The same values go into
        ' ALVAREL and zCursor so that both copies match.
        ALVAREL.SelFrom = CInt(args.CursorStart)
        ALVAREL.SelTo = CInt(args.CursorEnd)
        ALVAREL.Selected = True

        zCursor.Selected = True
        zCursor.FromSample = CInt(args.CursorStart)
        zCursor.ToSample = CInt(args.CursorEnd)
    End Sub
#End Region
#End Region

#Region "Internal"
    ''' <summary>
    ''' Returns a closure that calls the handler, runs its text, and then refreshes the form and the
    ''' graph. The refresh runs on every call, including when a handler returns an empty string.
    ''' </summary>
    Public Function ExecuteMacroCommand(ByVal callback As Func(Of Object, GraphEventArgs, String)) As Action(Of Object, GraphEventArgs)
        Return Sub(sender, args)
                   Dim command = callback(sender, args)
                   ' Text with a line break runs as an interactive macro and is not passed to
                   ' RecordMacroCommand here. A single line is recorded first and then
                   ' interpreted.
                   If InStr(command, vbCrLf) > 0 Then
                       ExecuteInteractiveMacro(command)
                   Else
                       RecordMacroCommand(command)
                       Interpret(command)
                   End If
                   ' The info panel and the graph are refreshed only after the command has run, so
                   ' both show its result. An exception thrown by the handler skips both
                   ' refreshes.
                   FrmSplitALVAREL.UpdateInfo()
                   Graph.UpdateGraph()
               End Sub

    End Function

    ''' <summary>
    ''' While ChkRecMacro is checked, each call appends two lines to TxtMacro: a
    ''' "'RecordMacroCommand: " comment line, then the command, each ending in vbCrLf.
    ''' </summary>
    Private Sub RecordMacroCommand(command As String)
        If FrmSplitALVAREL.ChkRecMacro.Checked Then
            FrmSplitALVAREL.TxtMacro.Text &= "'RecordMacroCommand: " & vbCrLf
            FrmSplitALVAREL.TxtMacro.Text &= command & vbCrLf
        End If
    End Sub
#End Region

End Module
