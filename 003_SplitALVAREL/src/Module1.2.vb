' Holds the shared sample buffer zData and the routines that turn marked runs in a criterion
' channel into a smooth curve, plus a least-squares polynomial fit, a name-value text lookup and
' progress-bar helpers. Do_Create_Interpolated and Do_Baseline scan CritChan for runs and reduce
' each run to one mean placed at a sample location, optionally choosing a sub-window through the
' Find*Section searches. From those means they build a curve: flat before the first mean, a
' straight line to the second, Catmull-Rom cubics through the interior means, a straight line into
' the last mean and flat after it. Do_Create_Interpolated writes that curve into TargChan, while
' Do_Baseline subtracts it from TargChan or divides TargChan by it. Both drive the FrmSplitALVAREL
' progress bar through InitProgressBar, UpdateProgressBar and HideProgressBar, and assume every
' channel holds ALVAREL.Samples samples.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Math
Imports ExpeData

Partial Public Module Module1

    ''' <summary>
    ''' Indexed as zData(channel)(sample). This module reads samples 0 to ALVAREL.Samples - 1 and
    ''' writes results back in place.
    ''' </summary>
    Public zData()() As Single

#Region "Complex Math"


    Public Sub VectorToClipboard(ByVal ThisVector()() As String, Optional ByVal Append As Boolean = True, Optional ByVal Delimiter As String = vbTab)
        If Append = False Then
            Clipboard.Clear()
        End If
        Dim X As String = Clipboard.GetText
    End Sub

    ''' <summary>
    ''' Returns the start of the flattest window of Samples points ending before EndAt, or StartAt
    ''' if no window fits. Returns -1 if an index falls outside zData. The search is
    ''' FindLevelSection's, whose end is the last sample a window may reach.
    ''' </summary>
    Public Function FindLevelSection1(ByVal Channel As Integer, ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer) As Integer
        ' Only this wrapper catches, so it alone can hand -1 to a caller; FindZenithSection1 and
        ' FindNadirSection1 let exceptions through.
        Try
            ' EndAt - 1 becomes the last sample the search may use, so with EndAt = 50 no window
            ' extends past sample 49.
            Return FindLevelSection(StartAt, EndAt - 1, Samples, Channel)
        Catch Ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the start of the window of Samples points ending before EndAt with the highest mean,
    ''' or StartAt if no window fits: FindZenithSection up to EndAt - 1.
    ''' </summary>
    Public Function FindZenithSection1(ByVal Channel As Integer, ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer) As Integer
        Return FindZenithSection(StartAt, EndAt - 1, Samples, Channel)
    End Function

    ''' <summary>
    ''' Has the same shape as FindZenithSection1: it delegates to FindNadirSection with the end
    ''' moved back by one sample, and it has no Try, so errors from the search propagate.
    ''' </summary>
    Public Function FindNadirSection1(ByVal Channel As Integer, ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer) As Integer
        Return FindNadirSection(StartAt, EndAt - 1, Samples, Channel)
    End Function

    ''' <summary>
    ''' Fits a least-squares polynomial of degree Degree to points with x in MyData(0) and y in
    ''' MyData(1). It builds the normal equations from power sums and solves them by Gauss-Jordan
    ''' elimination. On success TheResults(0..Degree) holds the coefficients from the constant
    ''' upward, TheResults(Degree+1) holds R² and TheResults(Degree+2) holds the standard error, so
    ''' TheResults needs Degree+3 slots. With too few points or a singular system, only
    ''' TheResults(1) is set to 0.
    ''' </summary>
    Public Sub PolCalcSmall(ByVal MyData As Single()(), ByVal Degree As Integer, ByVal TheResults As Single())
        Dim Denominator As Single
        Dim PointX As Single
        Dim PointY As Single
        Dim a As Integer
        Dim i As Integer
        Dim Solution As Boolean
        Dim Reply As Double
        Dim sum As Double
        Dim SSy As Double
        Dim n As Integer
        ' SumX must reach index 2*Degree+1, so Degree may be at most 14; a larger value raises
        ' IndexOutOfRangeException.
        Dim Matrix(20, 20) As Double
        Dim SumY(20) As Double
        Dim SumX(30) As Double
        ' n counts the x values; MyData(1) is read over the same indices.
        n = UBound(MyData(0)) - LBound(MyData(0)) + 1
        ' Needs Degree+2 points so the residual degrees of freedom, n - Degree - 1, is at least 1;
        ' a straight line needs three points.
        If n < Degree + 2 Then
            TheResults(1) = 0.0
            Exit Sub
        End If
        ' SumX(k) holds the sum of x^(k-1), so SumX(1) is the point count; it is set here because
        ' the loop below starts at k = 2.
        SumX(1) = n
        Dim Other As Integer
        For Other = LBound(MyData(0)) To UBound(MyData(0))
            PointX = MyData(0)(Other)
            PointY = MyData(1)(Other)
            ' The Single Denominator serves as an integer index throughout the method; here it
            ' takes the whole numbers 2 to 2*Degree+1.
            For Denominator = 2.0 To (2 * Degree) + 1
                SumX(Denominator) = SumX(Denominator) + (PointX ^ (Denominator - 1))
            Next Denominator
            For i = 1 To Degree + 1
                ' Writes the running total including this point, so after the loop column Degree+2
                ' equals SumY(i) and forms the right-hand side of the normal equations.
                Matrix(i, Degree + 2) = SumY(i) + (PointY * (PointX ^ (i - 1)))
                SumY(i) = SumY(i) + (PointY * (PointX ^ (i - 1)))
            Next i
            ' SumY(Degree+2) collects the sum of y squared for the total sum of squares below.
            SumY(Degree + 2) = SumY(Degree + 2) + (PointY ^ 2)
        Next Other
        ' Matrix(r, c) = SumX(r + c - 1), the sum of x^(r+c-2), which fills the symmetric
        ' normal-equation matrix.
        For Denominator = 1.0 To Degree + 1
            For i = 1 To Degree + 1
                Matrix(Denominator, i) = SumX(Denominator + i - 1)
            Next i
        Next Denominator

        Solution = True
        ' For each column, this finds a row at or below the diagonal whose entry exceeds 1e-18 in
        ' magnitude and swaps it up. It then scales that row and clears the column from every
        ' other row, so the last column ends up holding the coefficients.
        For Denominator = 1.0 To Degree + 1
            i = Denominator - 1
            Do
                i = i + 1
            Loop Until Abs(Matrix(i, Denominator)) > 1.0E-18 Or i = Degree + 2
            For Other = 1 To Degree + 2
                Reply = Matrix(Denominator, Other)
                Matrix(Denominator, Other) = Matrix(i, Other)
                Matrix(i, Other) = Reply
            Next Other
            If i = Degree + 2 Then
                Solution = False
                GoTo Do_Expo_CD_Sub1
            End If
            ' Scales the row by one over the pivot's magnitude, which makes the diagonal entry 1
            ' when the pivot is positive.
            If Abs(Matrix(Denominator, Denominator)) > 0 Then
                Reply = 1 / Abs(Matrix(Denominator, Denominator))
            Else
                Solution = False
                GoTo Do_Expo_CD_Sub1
            End If
            For Other = 1 To Degree + 2
                Matrix(Denominator, Other) = Reply * Matrix(Denominator, Other)
            Next Other
            For i = 1 To Degree + 1
                ' Skips the pivot row itself so that it keeps its 1 on the diagonal.
                If i = Denominator Then GoTo Do_Expo_CD_Sub0
                Reply = -Matrix(i, Denominator)
                For Other = 1 To Degree + 2
                    Matrix(i, Other) = Matrix(i, Other) + (Reply * Matrix(Denominator, Other))
                Next Other
Do_Expo_CD_Sub0:
            Next i
        Next Denominator
Do_Expo_CD_Sub1:
        If Solution = False Then
            TheResults(1) = 0.0
            Exit Sub
        End If
        ' sum becomes the regression sum of squares, each coefficient b_k times SumY(k) -
        ' SumX(k)*SumY(1)/n, with the constant term left out. For the points (0,1), (1,3), (2,5)
        ' at Degree 1, the solution is 1 + 2x and sum = 2*(13 - 3*9/3) = 8.
        sum = 0
        For Denominator = 2.0 To (Degree + 1)
            sum = sum + (Matrix(Denominator, Degree + 2) * (SumY(Denominator) - (SumX(Denominator) * SumY(1) / n)))
        Next Denominator
        ' SSy is the total sum of squares about the mean and Reply is the residual; in the
        ' example, SSy = 35 - 81/3 = 8, so R² = 8/8 = 1. When all y are equal, R² is stored as 0.
        SSy = SumY(Degree + 2) - ((SumY(1) ^ 2) / n)
        Reply = SSy - sum
        If SSy <> 0 Then
            Denominator = CType(sum / SSy, Single)
        Else
            Denominator = 0.0
        End If
        ' n now holds the residual degrees of freedom.
        n = n - Degree - 1
        ' SumX is reused as the output buffer: index 0 the constant, 1..Degree the higher
        ' coefficients, then R² and the standard error.
        SumX(0) = Matrix(1, Degree + 2)
        For a = 1 To Degree
            SumX(a) = Matrix(a + 1, Degree + 2)
        Next a
        SumX(Degree + 1) = Denominator
        ' A zero or negative residual, such as 0 in the example, stores 0 rather than taking a
        ' square root; Math.Sqrt of a negative value would give NaN.
        If (Reply / n) <= 0.0 Then
            SumX(Degree + 2) = 0.0
        Else
            SumX(Degree + 2) = Sqrt(Reply / n)
        End If
        For a = 0 To Degree + 2
            TheResults(a) = CType(SumX(a), Single)
        Next a
        Matrix = Nothing
        SumX = Nothing
        SumY = Nothing
    End Sub

#End Region

#Region " Dialog Calls "

    ''' <summary>
    ''' Resets the status-strip bar to an empty 0-100 range and shows it; the two Do_ routines call
    ''' this again between phases to restart the bar.
    ''' </summary>
    Public Sub InitProgressBar()
        FrmSplitALVAREL.ToolStripProgressBar1.Minimum = 0
        FrmSplitALVAREL.ToolStripProgressBar1.Maximum = 100
        FrmSplitALVAREL.ToolStripProgressBar1.Value = 0
        FrmSplitALVAREL.ToolStripProgressBar1.Visible = True
    End Sub

    ''' <summary>
    ''' Clamps x because setting a ProgressBar Value outside Minimum..Maximum throws. DoEvents then
    ''' lets the bar repaint while the caller's loop holds the UI thread, and other queued UI events
    ''' may also run during that call.
    ''' </summary>
    Public Sub UpdateProgressBar(ByVal x As Integer)
        If x < 0 Then x = 0
        If x > 100 Then x = 100
        FrmSplitALVAREL.ToolStripProgressBar1.Value = x
        Application.DoEvents()
    End Sub

    Public Sub HideProgressBar()
        FrmSplitALVAREL.ToolStripProgressBar1.Visible = False
    End Sub

#End Region

#Region "  String Handling"

    ''' <summary>
    ''' Finds a name in free text and returns the number after it, or Missing. Braces around the
    ''' name are removed, matching ignores case, and tabs and '=' count as spaces, so 'Gain=2.5' and
    ''' 'gain 2.5' both match. Up to 15 characters after the separator go to Val, so text after the
    ''' number is ignored and non-numeric text yields 0.
    ''' </summary>
    Public Function GetStringParameterFloat(ByVal SourceString As String, ByVal a As String) As Single
        a = Trim(a)
        If InStr(a, "{") = 1 And InStr(a, "}") = Len(a) Then
            a = Replace(a, "{", " ")
            a = Replace(a, "}", " ")
            a = Trim(a)
        End If
        SourceString = Replace(SourceString, vbTab, " ")
        SourceString = Replace(SourceString, "=", " ")
        ' This is a single pass: three spaces become two, so extra spaces before a value use up
        ' part of the 15-character window read below.
        SourceString = Replace(SourceString, "  ", " ")
        Dim ValueText As String
        Dim SpacePos As Integer
        ' In multi-line text the name may also start a line or the text instead of following a
        ' space. In single-line text it needs a space on both sides, so a name at the very start
        ' is not found.
        If InStr(SourceString, vbCrLf) > 0 Then
            SpacePos = InStr(LCase(Replace(vbLf & SourceString, vbLf, " ")), " " & LCase(a) & " ")
            ' Steps back one to undo the prepended character, keeping positions aligned with
            ' SourceString; a match at position 1 stays, which still lands on the separator after
            ' the name.
            If SpacePos > 1 Then SpacePos = SpacePos - 1
        Else
            SpacePos = InStr(LCase(SourceString), " " & LCase(a) & " ")
        End If
        If SpacePos < 1 Then Return Missing
        ' SpacePos now sits on or just before the separator after the name, so the InStr below
        ' finds that separator.
        SpacePos = SpacePos + Len(a)
        If SpacePos >= Len(SourceString) Then Return Missing
        Dim EndPos As Integer
        EndPos = InStr(SpacePos, SourceString, " ")
        ' No separator, a separator as the final character, or a separator too far away means no
        ' value follows.
        If EndPos < 1 Or EndPos = Len(SourceString) Or EndPos - SpacePos > Len(a) + 5 Then Return Missing
        ' For 'Mode 3 Gain=2.5' and a = 'Gain', the text becomes 'Mode 3 Gain 2.5' and ' gain ' is
        ' found at 7. SpacePos becomes 11 and EndPos 12, so Mid from 13 gives '2.5'.
        ValueText = Trim(Mid(SourceString, EndPos + 1, 15))
        If Mid(ValueText, 1, 1) = "=" Then Mid(ValueText, 1, 1) = " "
        Return CType(Val(ValueText), Single)
    End Function

#End Region

#Region " Scan Shots-History "

    ''' <summary>
    ''' Finds successive runs where CritChan meets CritOperator against CritVal and averages
    ''' SourceChan over a window in each run. It then overwrites all of TargChan with a curve
    ''' through those means. It returns False, leaving TargChan untouched, when a channel index is
    ''' negative or no run yields a mean.
    ''' </summary>
    Public Function Do_Create_Interpolated(ByVal TargChan As Integer, ByVal CritChan As Integer, ByVal CritVal As Integer, ByVal CritOperator As String,
                                ByVal SourceChan As Integer, ByVal SelChan As Integer, ByVal BaseType As String, ByVal BasePerc As Single) As Boolean
        ' An empty operator means equality; an unrecognised operator never starts a run, so the
        ' call returns False.
        If CritOperator = "" Then CritOperator = "="
        Dim I As Integer
        Dim J As Integer
        Dim BaseStartAt As Integer
        Dim BaseEndAt As Integer
        Dim Value1 As Single
        Dim BasePoints As Integer
        Dim Means(ALVAREL.Samples) As Single
        Dim Locs(ALVAREL.Samples) As Integer
        Dim MeanCount As Integer
        Dim MidSearch As Single
        Dim DoneScan As Boolean
        Dim DoneStartScan As Integer
        Dim DoneEndScan As Integer
        Dim NowInit1 As Double
        Dim NowInit2 As Double
        Dim NowE1 As Double
        Dim NowE2 As Double
        Dim NowLoc1 As Integer
        Dim NowLoc2 As Integer
        Dim NowX As Double
        Dim NowY As Single
        Dim NowFinalX As Single
        Dim BaseString As String
        If TargChan < 0 Or CritChan < 0 Or SourceChan < 0 Then Return False
        ' A negative SelChan makes the window search run on the source channel.
        If SelChan < 0 Then SelChan = SourceChan
        InitProgressBar()
        DoneStartScan = 0
        DoneEndScan = 0
        BaseString = ""
        MeanCount = 0
Top:
        DoneScan = False
        ' Each start search resumes one past the previous run's end; on the first pass it starts
        ' at sample 1, so sample 0 is never tested.
        For I = DoneEndScan + 1 To ALVAREL.Samples - 1
            MidSearch = zData(CritChan)(I)
            Select Case CritOperator
                Case "="
                    ' The start test for '=' allows a 1e-6 tolerance, while the end test below
                    ' uses exact inequality.
                    If Abs(MidSearch - CritVal) < 0.000001 Then DoneScan = True
                Case ">="
                    If MidSearch >= CritVal Then DoneScan = True
                Case "<="
                    If MidSearch <= CritVal Then DoneScan = True
                Case ">"
                    If MidSearch > CritVal Then DoneScan = True
                Case "<"
                    If MidSearch < CritVal Then DoneScan = True
                Case "<>"
                    If Not MidSearch = CritVal Then DoneScan = True
            End Select
            If DoneScan = True Then
                Exit For
            End If
        Next I
        If DoneScan = False Then GoTo Bottom
        DoneStartScan = I
        DoneScan = False
        ' The run ends at the first sample that fails the criterion, and DoneEndScan becomes that
        ' sample.
        For I = DoneStartScan + 1 To ALVAREL.Samples - 1
            MidSearch = zData(CritChan)(I)
            Select Case CritOperator
                Case "="
                    If Not MidSearch = CritVal Then DoneScan = True
                Case ">="
                    If MidSearch < CritVal Then DoneScan = True
                Case "<="
                    If MidSearch > CritVal Then DoneScan = True
                Case ">"
                    If MidSearch <= CritVal Then DoneScan = True
                Case "<"
                    If MidSearch >= CritVal Then DoneScan = True
                Case "<>"
                    If MidSearch = CritVal Then DoneScan = True
            End Select
            If DoneScan = True Then Exit For
        Next I
        ' A run still open at the last sample is dropped, and scanning stops.
        If DoneScan = False Then GoTo Bottom
        DoneEndScan = I
        UpdateProgressBar(CType((DoneEndScan / ALVAREL.Samples) * 100.0, Integer))
        BaseString = BaseString & "[" & Str(DoneStartScan) & Str(DoneEndScan) & "]"
        ' The window is BasePerc percent of End - Start, so a run from 100 to 150 at 20 gives
        ' CInt(50 * 0.2) = 10 points. Runs giving fewer than 2 points add no mean.
        BasePoints = CInt((DoneEndScan - DoneStartScan) * (BasePerc / 100.0F))
        If BasePoints < 1 Then BasePoints = 1
        If BasePoints >= 2 Then
            Select Case LCase(BaseType)
                Case "level", "most_level"
                    BaseStartAt = FindLevelSection(SelChan, DoneStartScan, DoneEndScan, BasePoints)
                    BaseEndAt = BaseStartAt + BasePoints - 1
                    If BaseEndAt > ALVAREL.Samples - 1 Then BaseEndAt = ALVAREL.Samples - 1
                Case "zenith"
                    BaseStartAt = FindZenithSection(SelChan, DoneStartScan, DoneEndScan, BasePoints)
                    BaseEndAt = BaseStartAt + BasePoints - 1
                    If BaseEndAt > ALVAREL.Samples - 1 Then BaseEndAt = ALVAREL.Samples - 1
                Case "nadir"
                    BaseStartAt = FindNadirSection(SelChan, DoneStartScan, DoneEndScan, BasePoints)
                    BaseEndAt = BaseStartAt + BasePoints - 1
                    If BaseEndAt > ALVAREL.Samples - 1 Then BaseEndAt = ALVAREL.Samples - 1
                Case "middle"
                    ' For a run 100..150 with 10 points, 'middle' spans 120..130, which is 11
                    ' samples.
                    BaseStartAt = CInt(DoneStartScan + ((DoneEndScan - DoneStartScan) / 2) - (BasePoints / 2))
                    BaseEndAt = CInt(DoneStartScan + ((DoneEndScan - DoneStartScan) / 2) + (BasePoints / 2))
                    If BaseEndAt > ALVAREL.Samples - 1 Then BaseEndAt = ALVAREL.Samples - 1
            End Select
            Value1 = 0
            For I = BaseStartAt To BaseEndAt
                Value1 = Value1 + zData(SourceChan)(I)
            Next I
            Value1 = Value1 / (BaseEndAt - BaseStartAt + 1)
            ' Each mean sits at its window's midpoint, using integer division. Means and Locs fill
            ' from index 1, and their Samples+1 slots exceed the number of runs possible.
            NowX = BaseStartAt + ((BaseEndAt - BaseStartAt) \ 2)
            MeanCount = MeanCount + 1
            Means(MeanCount) = Value1
            Locs(MeanCount) = CInt(NowX)
        End If
        GoTo Top
Bottom:
        If MeanCount < 1 Then
            Return False
        End If
        ' Clears the target so any sample not written below reads 0.
        For I = 0 To ALVAREL.Samples - 1
            zData(TargChan)(I) = 0
        Next I
        InitProgressBar()
        ' For each interior pair Locs(J)..Locs(J+1), the cubic through Means(J-1..J+2) is sampled
        ' in t steps of 0.0001 and t is mapped linearly onto sample indices. CInt rounds, so many
        ' t values hit one sample and the last one wins. With means 1, 2, 4, 5, t = 0 gives
        ' 0.5*(2*2) = 2 and t = 1 gives 0.5*(4+3+3-2) = 4. At least four means are needed for any
        ' segment.
        For J = 2 To MeanCount - 2
            NowInit1 = Means(J - 1)
            NowInit2 = Means(J)
            NowE1 = Means(J + 1)
            NowE2 = Means(J + 2)
            NowLoc1 = Locs(J)
            NowLoc2 = Locs(J + 1)
            For NowX = 0 To 1 Step 0.0001
                NowFinalX = CType(Locs(J) + (NowX * (NowLoc2 - NowLoc1)), Single)
                NowY = CType(0.5 * (2.0 * NowInit2 + (-NowInit1 + NowE1) * NowX + (2.0 * NowInit1 - 5.0 * NowInit2 + 4.0 * NowE1 - NowE2) * NowX ^ 2.0 + (-NowInit1 + 3.0 * NowInit2 - 3.0 * NowE1 + NowE2) * NowX ^ 3.0), Single)
                If NowFinalX <= ALVAREL.Samples - 1 Then zData(TargChan)(CInt(NowFinalX)) = NowY
            Next NowX
            UpdateProgressBar(CType((J / MeanCount) * 100.0, Integer))
        Next J
        For NowX = 1 To 2 Step 0.0001
            NowFinalX = CType(NowLoc1 + (NowX * (NowLoc2 - NowLoc1)), Single)
            NowY = CType(0.5 * (2.0 * NowInit2 + (-NowInit1 + NowE1) * NowX + (2.0 * NowInit1 - 5.0 * NowInit2 + 4.0 * NowE1 - NowE2) * NowX ^ 2.0 + (-NowInit1 + 3.0 * NowInit2 - 3.0 * NowE1 + NowE2) * NowX ^ 3.0), Single)
            If NowFinalX <= ALVAREL.Samples - 1 Then zData(TargChan)(CInt(NowFinalX)) = NowY
        Next NowX
        Dim Dif As Integer
        ' The first interval has no point before it for a cubic, so it gets a straight line
        ' between the first two means; with a single mean the range is empty.
        Dif = Locs(2) - Locs(1)
        NowInit1 = (Means(2) - Means(1)) / Dif
        For I = Locs(1) To Locs(2) - 1
            NowY = CType(Means(1) + ((I - Locs(1)) * NowInit1), Single)
            zData(TargChan)(I) = NowY
        Next I
        ' Samples up to Locs(1) are held at the first mean, and samples from Locs(MeanCount) on
        ' are held at the last mean.
        For I = 0 To Locs(1)
            zData(TargChan)(I) = Means(1)
        Next I
        ' The last interval also gets a straight line, since no point follows Means(MeanCount).
        If MeanCount > 1 Then
            Dif = Locs(MeanCount) - Locs(MeanCount - 1)
            NowInit1 = (Means(MeanCount) - Means(MeanCount - 1)) / Dif
            For I = Locs(MeanCount - 1) To Locs(MeanCount) - 1
                NowY = CType(Means(MeanCount - 1) + ((I - Locs(MeanCount - 1)) * NowInit1), Single)
                zData(TargChan)(I) = NowY
            Next I
        End If
        For I = Locs(MeanCount) To ALVAREL.Samples - 1
            zData(TargChan)(I) = Means(MeanCount)
        Next I
        HideProgressBar()
        Return True
    End Function

    ''' <summary>
    ''' Estimates a baseline for TargChan from runs where CritChan equals CritVal exactly, then
    ''' removes it. With Span = 0 the baseline is subtracted and the result optionally negated;
    ''' otherwise each sample is scaled by Span over the baseline. Fewer than five runs returns
    ''' False with the data unchanged.
    ''' </summary>
    Public Function Do_Baseline(ByVal TargChan As Integer, ByVal CritChan As Integer, ByVal CritVal As Integer, ByVal BaseType As String, ByVal BasePerc As Single, Optional ByVal InvertWhenDone As Boolean = False, Optional ByVal Span As Single = 0.0) As Boolean
        Dim I As Integer
        Dim J As Integer
        Dim BaseStartAt As Integer
        Dim BaseEndAt As Integer
        Dim BaseType2 As Integer = Nothing
        Dim Value1 As Single
        Dim BasePoints As Integer
        Dim StartLocs() As Integer
        Dim EndLocs() As Integer
        Dim Means() As Single
        Dim Locs() As Integer
        Dim MeanCount As Integer
        Dim NowX As Double
        Dim NowY As Single
        Dim DoneScan As Boolean
        Dim DoneStartScan As Integer
        Dim DoneEndScan As Integer
        Dim NowInit1 As Double
        Dim NowInit2 As Double
        Dim NowE1 As Double
        Dim NowE2 As Double
        Dim NowLoc1 As Integer
        Dim NowLoc2 As Integer
        Dim ThisEndAt As Integer
        Dim Baseline(ALVAREL.Samples) As Single
        If TargChan < 0 Or CritChan < 0 Then
            Return False
        End If
        Dim l As String
        l = LCase(BaseType)
        ' BaseType picks each run's window: -1 the highest-mean window, 0 the nadir search, 1 the
        ' flattest window, and any other text (2) uses the whole run.
        Select Case l
            Case "zenith"
                BaseType2 = -1
            Case "nadir"
                BaseType2 = 0
            Case "level", "most_level"
                BaseType2 = 1
            Case Else
                BaseType2 = 2
        End Select
        If BasePerc > 100 Then BasePerc = 100
        If BasePerc < 1 Then BasePerc = 1
        ' Each run takes at least two samples and starts at 1 or later, so at most Samples \ 2
        ' runs fit; the arrays are used from index 1.
        ReDim StartLocs(ALVAREL.Samples \ 2)
        ReDim EndLocs(ALVAREL.Samples \ 2)
        InitProgressBar()
        DoneStartScan = 0
        DoneEndScan = 0
        ThisEndAt = 0
        MeanCount = 0
Top:
        If Not DoneEndScan < ALVAREL.Samples - 1 Then GoTo Bottom
        DoneScan = False
        For I = DoneEndScan + 1 To ALVAREL.Samples - 1
            If zData(CritChan)(I) = CritVal Then
                DoneScan = True
            End If
            If DoneScan = True Then Exit For
        Next I
        If DoneScan = False Then
            GoTo Bottom
        End If
        MeanCount = MeanCount + 1
        DoneStartScan = I
        StartLocs(MeanCount) = DoneStartScan
        DoneScan = False
        For I = DoneStartScan + 1 To ALVAREL.Samples - 1
            ' The run ends at the first sample not equal to CritVal or at the last sample. Unlike
            ' Do_Create_Interpolated, a run reaching the end is kept, and its ending sample is
            ' counted in the span below.
            If zData(CritChan)(I) <> CritVal Or I = ALVAREL.Samples - 1 Then
                DoneScan = True
            End If
            If DoneScan = True Then Exit For
        Next I
        ' The end search runs empty only when a run starts on the last sample; that run is then
        ' uncounted.
        If DoneScan = False Then
            MeanCount = MeanCount - 1
            GoTo Bottom
        End If
        DoneEndScan = I
        EndLocs(MeanCount) = DoneEndScan
        UpdateProgressBar(CType((DoneEndScan / ALVAREL.Samples) * 100.0, Integer))
        GoTo Top
Bottom:
        InitProgressBar()
        If MeanCount < 5 Then
            Return False
        End If
        ReDim Means(MeanCount + 2)
        ReDim Locs(MeanCount + 2)
        For J = 1 To MeanCount
            ' Here both ends count: a run 100..150 at 20 percent gives CInt(51 * 0.2) = 10 points.
            BasePoints = CInt((EndLocs(J) - StartLocs(J) + 1) * (BasePerc / 100.0F))
            If BasePoints < 1 Then BasePoints = 1
            If NowY < 1 Then NowY = 1
            BaseStartAt = StartLocs(J)
            BaseEndAt = EndLocs(J)
            If BaseType2 < 2 Then
                Select Case BaseType2
                    Case -1
                        ' The search runs on TargChan itself, and the wrappers keep each window
                        ' before EndLocs(J).
                        BaseStartAt = FindZenithSection1(TargChan, BaseStartAt, BaseEndAt, BasePoints)
                    Case 0
                        BaseStartAt = FindNadirSection1(TargChan, BaseStartAt, BaseEndAt, BasePoints)
                    Case 1
                        BaseStartAt = FindLevelSection1(TargChan, BaseStartAt, BaseEndAt, BasePoints)
                End Select
                BaseEndAt = BaseStartAt + BasePoints - 1
            End If
            Value1 = 0
            For I = BaseStartAt To BaseEndAt
                Value1 = Value1 + zData(TargChan)(I)
            Next I
            Value1 = Value1 / (BaseEndAt - BaseStartAt + 1)
            Means(J) = Value1
            ' Whole-run mode averages StartLocs..EndLocs; in both modes Locs(J) is the window's
            ' midpoint.
            Locs(J) = BaseStartAt + ((BaseEndAt - BaseStartAt) \ 2)
            UpdateProgressBar(CType((J / MeanCount) * 100.0, Integer))
        Next J
        InitProgressBar()
        ReDim Baseline(ALVAREL.Samples)
        ' Builds the same curve as Do_Create_Interpolated into Baseline, with NowY as the sample
        ' index and Value1 as the curve value. Five or more runs guarantee at least two cubic
        ' segments.
        For J = 2 To MeanCount - 2
            NowInit1 = Means(J - 1)
            NowInit2 = Means(J)
            NowE1 = Means(J + 1)
            NowE2 = Means(J + 2)
            NowLoc1 = Locs(J)
            NowLoc2 = Locs(J + 1)
            For NowX = 0 To 1 Step 0.0001
                NowY = CType(Locs(J) + (NowX * (NowLoc2 - NowLoc1)), Single)
                Value1 = CType(0.5 * (2.0 * NowInit2 + (-NowInit1 + NowE1) * NowX + (2.0 * NowInit1 - 5.0 * NowInit2 + 4.0 * NowE1 - NowE2) * NowX ^ 2.0 + (-NowInit1 + 3.0 * NowInit2 - 3.0 * NowE1 + NowE2) * NowX ^ 3.0), Single)
                If NowY < ALVAREL.Samples Then Baseline(CInt(NowY)) = Value1
            Next NowX
            UpdateProgressBar(CType((J / MeanCount) * 100.0, Integer))
        Next J
        For NowX = 1 To 2 Step 0.0001
            NowY = CType(NowLoc1 + (NowX * (NowLoc2 - NowLoc1)), Single)
            Value1 = CType(0.5 * (2.0 * NowInit2 + (-NowInit1 + NowE1) * NowX + (2.0 * NowInit1 - 5.0 * NowInit2 + 4.0 * NowE1 - NowE2) * NowX ^ 2.0 + (-NowInit1 + 3.0 * NowInit2 - 3.0 * NowE1 + NowE2) * NowX ^ 3.0), Single)
            If NowY < ALVAREL.Samples Then Baseline(CInt(NowY)) = Value1
        Next NowX
        Dim Dif As Integer
        Dif = Locs(2) - Locs(1)
        NowX = (Means(2) - Means(1)) / Dif
        For J = Locs(1) To Locs(2) - 1
            Value1 = CType(Means(1) + ((J - Locs(1)) * NowX), Single)
            Baseline(J) = Value1
        Next J
        For I = 0 To Locs(1)
            Baseline(I) = Means(1)
        Next I
        Dif = Locs(MeanCount) - Locs(MeanCount - 1)
        NowX = (Means(MeanCount) - Means(MeanCount - 1)) / Dif
        For J = Locs(MeanCount - 1) To Locs(MeanCount) - 1
            Value1 = CType(Means(MeanCount - 1) + ((J - Locs(MeanCount - 1)) * NowX), Single)
            Baseline(J) = Value1
        Next J
        For I = Locs(MeanCount) To ALVAREL.Samples - 1
            Baseline(I) = Means(MeanCount)
        Next I
        ' With Span = 0, a sample of 3.0 over a baseline of 2.0 becomes 1.0, or -1.0 with
        ' InvertWhenDone. Any other Span gives 3.0 * Span / 2.0, so baseline-level samples map to
        ' Span. A zero baseline sample yields Infinity or NaN, since Single division does not
        ' throw.
        Select Case Span
            Case 0
                For I = 0 To ALVAREL.Samples - 1
                    zData(TargChan)(I) = zData(TargChan)(I) - Baseline(I)
                Next I
                If InvertWhenDone = True Then
                    For I = 0 To ALVAREL.Samples - 1
                        zData(TargChan)(I) = zData(TargChan)(I) * -1
                    Next I
                End If
            Case Else
                For I = 0 To ALVAREL.Samples - 1
                    zData(TargChan)(I) = zData(TargChan)(I) * (Span / Baseline(I))
                Next I
        End Select
        HideProgressBar()
        Return True
    End Function

#End Region

End Module
