Imports System.Drawing
Imports LibExpeDataUI

''' <summary>
''' Jobs 14-16 from View > Graph &amp; Analyze: the chart and its selection, zoom, highlight, fixed
''' axes and multi-channel modes with the analysis dialog DlgAnalyze; every Transform / Tools
''' command that opens a dialog; and the Extract dialogs (mean, linear and asymptote regression).
''' Dialogs are answered from a timer tick inside their ShowDialog.
''' </summary>
<TestClass>
Public Class GraphAnalyzeJobsTests

    ''' <summary>
    ''' Every graph file has 200 samples. DoEvents lets the graph form load its chart before the
    ''' first ExpeDataChart is taken.
    ''' </summary>
    Private Shared Function OpenGraph(name As String, channels As String(), value As Func(Of Integer, Integer, Single),
                                      Optional markers As (Integer, Char)() = Nothing) As ExpeDataChart
        OpenDataFile(MakeDataFile(name, channels, 200, value, markers))
        FrmSplitALVAREL.GraphToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Return Graph.Controls.OfType(Of ExpeDataChart)().First()
    End Function

    ''' <summary>The statistics DlgAnalyze shows, by label ("Mean", "Min" ...).</summary>
    Private Shared Function Stats() As Dictionary(Of String, String)
        ' Each line reads "Label: value". The key is the text before the first colon, and the
        ' value is taken from character 10 on. A repeated label would make ToDictionary throw.
        Dim dlg = Application.OpenForms.OfType(Of DlgAnalyze)().Last()
        Return dlg.Controls.OfType(Of TextBox)().First().Lines.ToDictionary(Function(l) l.Split(":"c)(0), Function(l) l.Substring(10))
    End Function

    <TestMethod>
    Public Sub GraphAndAnalyze_DrawsSelectsZoomsHighlightsFixesAxesAndPlotsTwoAxes()
        ' Alpha repeats 7 7 7 3 4 5 6 7 8 9 every ten samples.
        Dim chart = OpenGraph("graphjob", {"Alpha", "Beta"}, Function(c, s) If(c = 1, 2 * s, If(s Mod 10 < 3, 7, s Mod 10)), {(50, "A"c)})
        Assert.AreEqual("Alpha", chart.Series(0).Name)
        Assert.AreEqual(3, chart.Series(0).Points(23).YValues(0))
        Assert.IsTrue(chart.Annotations.Any(Function(a) a.Text = "A" AndAlso a.AnchorX = 50))
        ' Only the markers in use are drawn, not the array's spare slots; a macro's letters are lower case.
        Assert.AreEqual(-1, RunMacro("marker B create at 100"))
        ' The chart is redrawn so the marker the macro added shows up among the annotations.
        chart.UpdateChart()
        CollectionAssert.AreEqual({"A 50", "b 100"}, chart.Annotations.Select(Function(a) a.Text & " " & a.AnchorX).ToArray())

        Item(Graph, "View.Selected Data").PerformClick()
        ' With nothing selected, all 200 samples are analyzed.
        Assert.AreEqual("200", Stats()("Samples"))
        ' A drag in Select mode analyzes samples 20..59 and selects them for the commands.
        chart.SampleSelectionChange(20, 59)
        ' The file's start time is its end minus Samples × SInt; Min and Max are reported as
        ' offsets from it.
        Dim began = ALVAREL.EndDate.AddSeconds(-ALVAREL.Samples * ALVAREL.SInt)
        Assert.AreEqual("40", Stats()("Samples"))
        ' Samples 20..59 are four full periods, each summing to 63, which gives a mean of 6.3.
        ' Sorted, one period is 3 4 5 6 7 7 7 7 8 9, so the median and mode are both 7. The
        ' squared deviations of a period sum to 30.1, giving a population SD of √(30.1/10).
        Assert.AreEqual(6.3, CSng(Stats()("Mean")), 0.0001)
        Assert.AreEqual("7", Stats()("Median"))
        Assert.AreEqual("7", Stats()("Mode"))
        Assert.AreEqual(Math.Sqrt(30.1 / 10), CSng(Stats()("Std.Dev.")), 0.0001)
        ' The first 3 in the range is at sample 23 and the first 9 at sample 29, one second apart
        ' from the start.
        Assert.AreEqual("3 at " & began.AddSeconds(23).ToString(), Stats()("Min"))
        Assert.AreEqual("9 at " & began.AddSeconds(29).ToString(), Stats()("Max"))

        ' A command of the analysis menu changes the selection only; the dialog and graph follow.
        Answer(Of DlgSimpleInput)(Sub(f) f.TextBox1.Text = "10")
        Item(Application.OpenForms.OfType(Of DlgAnalyze)().Last(), "Transform.Add or Subtract Constant to/from Selection").PerformClick()
        Application.DoEvents()
        ' Sample 19 lies outside the selection and keeps its 9; sample 20 goes from 7 to 17, and
        ' the mean rises by 10 to 16.3.
        Assert.AreEqual(9, Channel(0)(19))
        Assert.AreEqual(17, Channel(0)(20))
        Assert.AreEqual(16.3, CSng(Stats()("Mean")), 0.0001)
        Assert.AreEqual(17, chart.Series(0).Points(20).YValues(0))

        Item(Graph, "Edit.Selection Mode.Zoom").PerformClick()
        chart.SampleSelectionChange(100, 150)
        ' In Zoom mode the drag sets the x-axis range.
        Assert.AreEqual(100, chart.ChartAreas(0).AxisX.Minimum)
        Assert.AreEqual(150, chart.ChartAreas(0).AxisX.Maximum)

        Item(Graph, "Edit.Selection Mode.Highlight").PerformClick()
        chart.SampleSelectionChange(110, 120)
        chart.UpdateChart()     ' as the mouse-up after the drag does
        ' The highlight strip starts at 110 with width 10 (120 - 110).
        Assert.IsTrue(chart.ChartAreas(0).AxisX.StripLines.Any(Function(s) s.BackColor = Color.Yellow AndAlso s.IntervalOffset = 110 AndAlso s.StripWidth = 10))
        ' As an Alt drag does: the erased range is cut out of the highlight.
        chart.RemoveHighlight(112, 115, Color.Yellow)
        chart.UpdateChart()
        ' Cutting out 112..115 leaves 110..112 (width 2) and 115..120 (width 5).
        CollectionAssert.AreEqual({"110 2", "115 5"}, chart.ChartAreas(0).AxisX.StripLines.Where(Function(s) s.BackColor = Color.Yellow).Select(Function(s) s.IntervalOffset & " " & s.StripWidth).ToArray())

        ' Multi-channel mode: Alpha kept on the primary axis, Beta added on the secondary one.
        Item(Graph, "View.Multi-Channel Mode").PerformClick()
        CType(Graph.Controls.Find("btnPrimaryAdd", True)(0), Button).PerformClick()
        CType(Graph.Controls.Find("listChannels", True)(0), ListBox).SelectedIndex = 1
        Application.DoEvents()
        CollectionAssert.AreEqual({"Alpha Primary", "Beta Secondary"}, chart.Series.Select(Function(s) s.Name & " " & s.YAxisType.ToString()).ToArray())

        ' The axis dialog is matched by its form name and closed with its btnApply button instead
        ' of OK.
        Answer(Of Form)(Sub(f)
                            f.Controls.Find("tbMinPrimaryY", True)(0).Text = "-5"
                            f.Controls.Find("tbMaxPrimaryY", True)(0).Text = "50"
                        End Sub, "btnApply", "DlgGraphAxisFilter")
        Item(Graph, "View.Fixed Axes").PerformClick()
        Application.DoEvents()
        Assert.AreEqual(-5, chart.ChartAreas(0).AxisY.Minimum)
        Assert.AreEqual(50, chart.ChartAreas(0).AxisY.Maximum)
        ' The graph is closed so its forms don't stay open into later tests.
        Graph.Close()
    End Sub

    <TestMethod>
    Public Sub GraphMenus_EachDialogCommandOpensOkRunsItsCommandCancelRunsNothing()
        ' Alpha holds s + 0.5. Crit switches between 0 and 1 every 20 samples, so the criterion
        ' dialogs find both values.
        Dim file = MakeDataFile("graphwalk", {"Alpha", "Crit"}, 200, Function(c, s) If(c = 0, s + 0.5F, (s \ 20) Mod 2), {(20, "A"c), (60, "B"c)})
        OpenDataFile(file)
        FrmSplitALVAREL.GraphToolStripMenuItem.PerformClick()
        Dim leaves As New List(Of ToolStripMenuItem)
        Dim walk As Action(Of ToolStripItemCollection) = Nothing
        ' The walk recurses into submenus and collects only the leaf items, the ones that run a
        ' command.
        walk = Sub(items)
                   For Each i In items.OfType(Of ToolStripMenuItem)()
                       If i.HasDropDownItems Then walk(i.DropDownItems) Else leaves.Add(i)
                   Next
               End Sub
        walk(Item(Graph, "Transform").DropDownItems)
        walk(Item(Graph, "Tools").DropDownItems)

        ' The first dialog of each kind is accepted with its defaults, later ones are cancelled;
        ' a dialog that refuses its defaults is cancelled on the next tick.
        Dim seen As New HashSet(Of String), opened As String = Nothing, accepted As Boolean
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso x.Name.StartsWith("Dlg"))
                                If f Is Nothing Then Return
                                ' Because of AndAlso, seen.Add only runs for the first dialog of a
                                ' click. A dialog still open on a later tick, for example after
                                ' refusing OK, finds opened set and is cancelled.
                                accepted = opened Is Nothing AndAlso seen.Add(f.Name)
                                opened = f.Name
                                CType(f.Controls.Find(If(accepted, "OK_Button", "Cancel_Button"), True)(0), Button).PerformClick()
                            End Sub
        tm.Start()
        Try
            For Each leaf In leaves
                ' Reopening the file before each leaf keeps an earlier command's changes out of
                ' the next one.
                OpenDataFile(file)
                opened = Nothing
                ' Only the macro text appended after this point is examined for the click.
                Dim before = FrmSplitALVAREL.TxtMacro.Text.Length
                leaf.PerformClick()
                If opened Is Nothing Then Continue For
                ' Each executed command shows up as an "'Interpret: " line. A non-empty one must
                ' appear exactly when the dialog was accepted.
                Dim commands = Split(FrmSplitALVAREL.TxtMacro.Text.Substring(before), vbCrLf).Where(Function(l) l.StartsWith("'Interpret: ")).ToList()
                Assert.AreEqual(accepted, commands.Any(Function(l) l.Trim() <> "'Interpret:"), leaf.Text & " / " & opened)
            Next
        Finally
            ' The timer is disposed even when an assertion fails, so it can't click dialogs in
            ' later tests.
            tm.Dispose()
        End Try
        FrmSplitALVAREL.ChkRecMacro.Checked = False
        Graph.Close()
        ' Each listed dialog must have been accepted at least once during the walk.
        CollectionAssert.IsSubsetOf({"DlgDrift", "DlgIntake", "DlgIntermittentMass", "DlgEthoscan", "DlgSavGol", "DlgEqualize",
            "DlgInterpolateData", "DlgCreateCriterion", "DlgWrite", "DlgMarkerSelection", "DlgPlaceDataMarker", "DlgTimeMarker",
            "DlgEventMarkers", "DlgInterpolate", "DlgExtractData", "DlgContiguous", "DlgMaskCounter", "DlgEqualizeChannels",
            "DlgCircadian", "DlgSimpleInput", "DlgCombo", "DlgBooleanData", "DlgChooseChannel"}, seen.ToList())
    End Sub

    <TestMethod>
    Public Sub ExtractMenu_MeanWrittenAndListKept_LinearAndAsymptoteRegressionsOnKnownData()
        ' Lin is 3s + 2 and Decay is 2 + 10·e^(-s/20); the selection 10..109 holds 100 samples.
        Dim chart = OpenGraph("graphextract", {"Lin", "Decay"}, Function(c, s) If(c = 0, 3 * s + 2, 2 + 10 * Math.Exp(-s / 20)))
        chart.SampleSelectionChange(10, 109)
        Dim extract = Function(name As String) Item(Application.OpenForms.OfType(Of DlgAnalyze)().Last(), "Extract." & name)
        Spread_Delete()
        Answer(Of DlgMean)(Sub(f)
                               f.CmbDestination.Text = "Spreadsheet"
                               f.BtnExecute.PerformClick()
                               f.BtnCopyToClipboard.PerformClick()
                               f.List1.SetItemChecked(f.List1.Items.IndexOf("Max"), True)
                           End Sub)
        extract("Mean").PerformClick()
        ' Mean, StdDev and N of 3s+2 over samples 10..109.
        Assert.AreEqual("180.5", FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)
        ' The mean of s over 10..109 is 59.5, so 3 × 59.5 + 2 = 180.5; cell 2 holds the count,
        ' 100.
        Assert.AreEqual("100", FrmSplitALVAREL.DGV1.Rows(0).Cells(2).Value)
        StringAssert.Contains(Clipboard.GetText(), "Mean = 180.5")
        ' OK kept the list in AppData: the next DlgMean opens with Max checked (Reset restores it).
        Dim maxKept As Boolean
        Answer(Of DlgMean)(Sub(f)
                               ' The answer reads the checkbox state as the second DlgMean opens,
                               ' before Reset runs.
                               maxKept = f.List1.GetItemChecked(f.List1.Items.IndexOf("Max"))
                               f.BtnReset.PerformClick()
                           End Sub)
        extract("Mean").PerformClick()
        Assert.IsTrue(maxKept)

        ' Against minutes: 3 per second is 180 per minute; the fitted line runs through the data.
        Dim residuals As Double() = Nothing, lineStart As Double = 0
        Answer(Of DlgSlopeOptions)(Sub(f) f.CmbTimeBase.Text = "minutes")
        Answer(Of DlgRegLinear)(Sub(f)
                                    residuals = f.ChartResiduals.Series(0).Points.Select(Function(p) p.YValues(0)).ToArray()
                                    lineStart = f.ChartRegression.Series(1).Points(0).YValues(0)
                                End Sub)
        extract("Regression").PerformClick()
        ' The intercept stays 2, the value at time zero. The first fitted point, at sample 10, is
        ' 3 × 10 + 2 = 32, and there is one residual per selected sample.
        Assert.AreEqual(180, StatsStuff(0).NumValue, 0.01)
        Assert.AreEqual(2, StatsStuff(1).NumValue, 0.01)
        Assert.AreEqual(100, residuals.Length)
        Assert.IsTrue(residuals.All(Function(r) Math.Abs(r) < 0.01))
        Assert.AreEqual(32, lineStart, 0.01)

        ' Decay falls toward 2 as exp(-s/20).
        Assert.IsTrue(Interpret("active channel Decay"))
        Answer(Of DlgSlopeOptions)(Sub(f) f.RadAsymptote.Checked = True)
        Answer(Of DlgRegAsymptote)(Sub(f) Return)
        extract("Regression").PerformClick()
        Assert.AreEqual("Asymptote", StatsStuff(0).Description)
        Assert.AreEqual(2, StatsStuff(0).NumValue, 0.02)
        ' The rate -0.05 is -1/20, the exponent of the decay.
        Assert.AreEqual(-0.05, StatsStuff(1).NumValue, 0.001)
        Graph.Close()
    End Sub

    ''' <summary>The graph's grey cursor band as the chart last drew it, as (start, width).</summary>
    Private Shared Function CursorBand(chart As ExpeDataChart) As (Double, Double)
        ' Single throws if the chart has no grey band or more than one.
        Dim band = chart.ChartAreas(0).AxisX.StripLines.Single(Function(s) s.BackColor = Color.LightGray)
        Return (band.IntervalOffset, band.StripWidth)
    End Function

    <TestMethod>
    Public Sub GraphOpens_OnTheActiveChannelAndSelection_AZoomKeepsTheSelection()
        ' Alpha comes first in the graph's sorted channel list, Zeta first in the file.
        OpenDataFile(MakeDataFile("graphjoin", {"Zeta", "Alpha", "Temp_12", "Temp_7"}, 200, Function(c, s) c * 1000 + s))
        Assert.AreEqual(-1, RunMacro("active channel Alpha" & vbLf & "select data from 39 to 91"))
        FrmSplitALVAREL.GraphToolStripMenuItem.PerformClick()
        Application.DoEvents()
        Dim chart = Graph.Controls.OfType(Of ExpeDataChart)().First()
        Assert.AreEqual("Alpha", chart.Series.Single().Name)
        Assert.AreEqual("Alpha", CType(Graph.Controls.Find("listChannels", True)(0), ListBox).SelectedItem)
        Assert.AreEqual(1, ALVAREL.Active)
        ' The band starts at 39 and is 91 - 39 = 52 wide; Active 1 is Alpha's index in the file,
        ' not in the sorted list.
        Assert.AreEqual((39.0, 52.0), CursorBand(chart))

        Item(Graph, "Edit.Selection Mode.Zoom").PerformClick()
        chart.SampleSelectionChange(100, 150)
        ' A zoom drag leaves the command selection unchanged.
        Assert.AreEqual((39, 91), (zCursor.FromSample, zCursor.ToSample))
        Graph.Close()
    End Sub

    <TestMethod>
    Public Sub SelectMacro_MovesTheGraphsCursor()
        Dim chart = OpenGraph("graphselect", {"A"}, Function(c, s) s, {(50, "A"c), (120, "B"c)})
        Assert.AreEqual(-1, RunMacro("select between_markers all_samples marker1 A marker2 B"))
        Assert.AreEqual((CDbl(zCursor.FromSample), CDbl(zCursor.ToSample - zCursor.FromSample)), CursorBand(chart))
        Assert.AreEqual(50, zCursor.FromSample)
        ' A band from sample 0 gives way to the next; one starting left of a zoomed view still shows.
        Assert.AreEqual(-1, RunMacro("select data from 0 to 50" & vbLf & "select data from 20 to 60"))
        ' The second selection replaces the first: it starts at 20 with width 60 - 20 = 40.
        Assert.AreEqual((20.0, 40.0), CursorBand(chart))
        Item(Graph, "Edit.Selection Mode.Zoom").PerformClick()
        chart.SampleSelectionChange(40, 108)
        Assert.AreEqual((20.0, 40.0), CursorBand(chart))
        Graph.Close()
    End Sub

    <TestMethod>
    Public Sub RecordedRegressionCommands_ReplayLineByLine()
        Dim chart = OpenGraph("graphrec", {"Lin", "Decay"}, Function(c, s) If(c = 0, 3 * s + 2, 2 + 10 * Math.Exp(-s / 20)))
        chart.SampleSelectionChange(10, 109)
        Dim extract = Item(Application.OpenForms.OfType(Of DlgAnalyze)().Last(), "Extract.Regression")
        ' The macro box is cleared so the recorded text holds only these two regressions.
        FrmSplitALVAREL.TxtMacro.Text = ""
        FrmSplitALVAREL.ChkRecMacro.Checked = True
        Answer(Of DlgSlopeOptions)(Sub(f) Return)
        Answer(Of DlgRegLinear)(Sub(f) f.BtnExecute.PerformClick())
        extract.PerformClick()
        Answer(Of DlgSlopeOptions)(Sub(f) f.RadAsymptote.Checked = True)
        Answer(Of DlgRegAsymptote)(Sub(f) f.BtnExecute.PerformClick())
        extract.PerformClick()
        FrmSplitALVAREL.ChkRecMacro.Checked = False
        Graph.Close()

        Dim recorded = FrmSplitALVAREL.TxtMacro.Text
        CollectionAssert.IsSubsetOf({"getstats linear_regression timebase seconds", "getstats find_asymptote"}, Split(recorded, vbCrLf))
        ' The description is cleared first, so the assertion proves the replay wrote it again.
        StatsStuff(0).Description = ""
        Assert.AreEqual(-1, RunMacro(recorded))
        Assert.AreEqual("Asymptote", StatsStuff(0).Description)
    End Sub

    <TestMethod>
    Public Sub GraphTimes_FollowTheSamplingIntervalOfTheFile()
        OpenDataFile(MakeDataFile("graphtimes", {"A"}, 100, Function(c, s) s))
        ALVAREL.SInt = 2
        FrmSplitALVAREL.UpdateInfo()
        Dim data As New ALVARELAcquisitionData()
        ' 100 samples 2 s apart end at the file's end.
        Assert.AreEqual(ALVAREL.EndDate, data.SampleToDateTime(100))
        ' With 2 s between samples, 100 s before the end is 50 samples earlier, so the sample is
        ' 100 - 50 = 50.
        Assert.AreEqual(50, data.DateTimeToSample(ALVAREL.EndDate.AddSeconds(-100), 100))
    End Sub

    <TestMethod>
    Public Sub LinearRegression_AgainstTheFirstChannel()
        ' Y = 4s + 1 = 2X + 1, so the fit against X gives slope 2 and intercept 1. StatsStuff(8)
        ' holds the x channel's name.
        OpenDataFile(MakeDataFile("regfirst", {"X", "Y"}, 50, Function(c, s) If(c = 0, 2 * s, 4 * s + 1)))
        zCursor.Selected = False
        Assert.IsTrue(Interpret("active channel Y"))
        Assert.IsTrue(Interpret("getstats linear_regression xchannel X"))
        Assert.AreEqual(2, StatsStuff(0).NumValue, 0.001)
        Assert.AreEqual(1, StatsStuff(1).NumValue, 0.001)
        Assert.AreEqual("X", StatsStuff(8).StringValue)
    End Sub
End Class
