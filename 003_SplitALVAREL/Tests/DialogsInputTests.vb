''' <summary>
''' The input dialogs of the graph commands, Extract > Regression / Integral, the mean's
''' conditional filter and File Remarks: each dialog is answered from a timer tick inside its
''' ShowDialog, and the text or parameters it leaves are checked against the interpreter.
''' </summary>
<TestClass>
Public Class DialogsInputTests

    <TestMethod>
    Public Sub SimpleInputAndCombos_ValuesBecomeCommandsTheInterpreterRuns()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlginput", {"A", "B"}, 20, Function(c, s) (c * 9 + 1) * s))

        ' Answer has to be queued before ReadFunction opens the dialog, because the dialog is
        ' modal and blocks until the timer answers it. The command it returns must make B, at
        ' index 1, the active channel.
        Answer(Of DlgChooseChannel)(Sub(f) f.ComboBox1.Text = "B")
        Dim cmd = Macro.MacroExec.ReadFunction("ToolsActive")
        Assert.IsTrue(Interpret(cmd), cmd)
        Assert.AreEqual(1, ALVAREL.Active)

        ' The constant is added only to the active channel B: at sample 5, 50 + 2.5 = 52.5, while
        ' A keeps its 5.
        Answer(Of DlgSimpleInput)(Sub(f) f.TextBox1.Text = "2.5")
        cmd = Macro.MacroExec.ReadFunction("TransformCommonAddSubtract")
        Assert.IsTrue(Interpret(cmd), cmd)
        Assert.AreEqual(52.5, zData(1)(5), 0.001)
        Assert.AreEqual(5, zData(0)(5), 0.001)

        ' After A is deleted, one channel is left, and B's unit name moves down to index 0.
        Answer(Of DlgCombo)(Sub(f) f.ComboBox1.Text = "A")
        cmd = Macro.MacroExec.ReadFunction("ToolsDeleteChannel")
        Assert.IsTrue(Interpret(cmd), cmd)
        Assert.AreEqual(1, ALVAREL.Channels)
        Assert.AreEqual("B", ALVAREL.Units(0))
    End Sub

    <TestMethod>
    Public Sub BooleanData_SetsTargetOnlyWhereSourcePassesTheTest()
        ' A holds s and B starts at zero, so the expected B is 9 for samples 15..19 and 0 for
        ' 0..14. The selection box is cleared, so the test runs over the whole file.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgbool", {"A", "B"}, 20, Function(c, s) If(c = 0, s, 0)))
        Answer(Of DlgBooleanData)(Sub(f)
                                      f.CmbSource.Text = "A"
                                      f.CmbTarget.Text = "B"
                                      f.CmbOperator.Text = ">="
                                      f.TxtValue.Text = "15"
                                      f.TxtSlope.Text = "0"
                                      f.TxtIntercept.Text = "9"
                                      f.ChkSelected.Checked = False
                                  End Sub)
        Dim cmd = Macro.MacroExec.ReadFunction("TransformCorrectionsClip")
        Assert.IsTrue(Interpret(cmd), cmd)
        CollectionAssert.AreEqual(Enumerable.Range(0, 20).Select(Function(s) If(s >= 15, 9.0F, 0.0F)).ToArray(), TestSupport.Channel(1))
    End Sub

    <TestMethod>
    Public Sub SlopeOptions_FillRegParamsForAsymptoteOnChannelAndLinearOnTime()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgslope", {"A", "B"}, 20, Function(c, s) s))
        Answer(Of DlgSlopeOptions)(Sub(f)
                                       f.RadAsymptote.Checked = True
                                       f.RadXChannel.Checked = True
                                       f.CmbXChannel.Text = "B"
                                   End Sub)
        ' ShowDialog is called directly here, so the result is read from RegParams: the asymptote
        ' model is 2, and channel B is x channel 1.
        Assert.AreEqual(DialogResult.OK, New DlgSlopeOptions().ShowDialog())
        Assert.AreEqual(2, RegParams.Model)
        Assert.AreEqual(1, RegParams.XChannel)

        ' This answer only sets the time base and start-at-zero. The assertions then expect the
        ' linear model 0 and x channel -1, meaning time.
        Answer(Of DlgSlopeOptions)(Sub(f)
                                       f.CmbTimeBase.Text = "minutes"
                                       f.ChkStartAtZero.Checked = True
                                   End Sub)
        Assert.AreEqual(DialogResult.OK, New DlgSlopeOptions().ShowDialog())
        Assert.AreEqual(0, RegParams.Model)
        Assert.AreEqual(-1, RegParams.XChannel)
        Assert.AreEqual("minutes", RegParams.TimeBase)
        Assert.IsTrue(RegParams.xStartAtZero)
    End Sub

    <TestMethod>
    Public Sub Integral_ManualBaselineAreaIsWrittenToTheSpreadsheet()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgintegrate", {"A"}, 100, Function(c, s) s))
        zCursor.Selected = False
        Spread_Delete()
        ' Both dialogs get their answers; the area is taken against a manual baseline of 10. The
        ' answer clicks BtnExecute, which writes the result to the spreadsheet.
        Answer(Of DlgIntegrateParams)(Sub(f)
                                          f.RadManual.Checked = True
                                          f.TxtManual.Text = "10"
                                      End Sub)
        Answer(Of DlgIntegrate)(Sub(f)
                                    f.CmbDestination.Text = "Spreadsheet"
                                    f.BtnExecute.PerformClick()
                                End Sub)
        ' The returned command text is not used; the Execute click inside the answer has already
        ' done the work.
        Macro.MacroExec.ReadFunction("AnaExtractIntegral")
        ' Trapezoids of (s - 10) over samples 0..99, one second apart.
        Assert.AreEqual("Area", StatsStuff(0).Description)
        ' Over the 99 intervals, the sum of ((s-10)+(s-9))/2 for s = 0..98 is 4851 - 940.5 =
        ' 3910.5.
        Assert.AreEqual(3910.5, StatsStuff(0).NumValue, 0.001)
        Assert.AreEqual("3910.5", FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)
    End Sub

    <TestMethod>
    Public Sub MeanCondit_FilterIsAcceptedByInterpretMean()
        ' A holds s and Crit holds s Mod 2, so Crit is 1 on exactly the odd samples.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgcondit", {"A", "Crit"}, 100, Function(c, s) If(c = 0, s, s Mod 2)))
        Assert.IsTrue(Interpret("active channel A"))
        zCursor.Selected = False
        Answer(Of DlgMeanCondit)(Sub(f)
                                     f.CmbChannel.Text = "Crit"
                                     f.CmbOperator.Text = "="
                                     f.TxtValue.Text = "1"
                                 End Sub)
        Assert.AreEqual(DialogResult.OK, New DlgMeanCondit().ShowDialog())
        ' The dialog leaves its filter as text in Scratch.JustAString, and the test appends that
        ' text to the getstats command.
        Assert.AreEqual("criterion_channel Crit = 1", Scratch.JustAString)
        Assert.IsTrue(Interpret("getstats mean " & Scratch.JustAString))
        ' Only the odd samples 1, 3 .. 99 are averaged.
        Assert.AreEqual(50, StatsStuff(2).NumValue)
        ' Fifty odd samples (the count in StatsStuff(2)) average to (1 + 99) / 2 = 50.
        Assert.AreEqual(50, StatsStuff(0).NumValue, 0.001)
    End Sub

    <TestMethod>
    Public Sub EditText_FileRemarksTakeTheEditedText()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgremarks", {"A"}, 10, Function(c, s) s))
        Answer(Of DlgEditText)(Sub(f) f.TextBox1.Text = "cage 3 re-run")
        FrmSplitALVAREL.FileRemarksToolStripMenuItem.PerformClick()
        Assert.AreEqual("cage 3 re-run", ALVAREL.Remarks)
    End Sub

    <TestMethod>
    Public Sub EditText_MarkersTakeTheEditedText()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgmarkers", {"A"}, 1000, Function(c, s) s, {(200, "A"c), (600, "B"c)}))
        ' The edited text mixes a tab and a space as separators and uses a bare LF. The expected
        ' result has tab separators and CRLF line ends, and B's old marker at 600 is gone.
        Answer(Of DlgEditText)(Sub(f) f.TextBox1.Text = "A" & vbTab & "250" & vbLf & "C 700")
        FrmSplitALVAREL.MarkersToolStripMenuItem.PerformClick()
        Assert.AreEqual(2, ALVAREL.Markers)
        Assert.AreEqual("A" & vbTab & "250" & vbCrLf & "C" & vbTab & "700" & vbCrLf, GetStringFromMarkers())
    End Sub
End Class
