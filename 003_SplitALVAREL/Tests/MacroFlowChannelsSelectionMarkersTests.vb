''' <summary>
''' The macro language's flow control, channel, selection and marker commands, run as macros
''' through InterpretThisMacro (and once through the Analysis tab's Run) on small data files.
''' </summary>
<TestClass>
Public Class MacroFlowChannelsSelectionMarkersTests

    ''' <summary>a is the sample number, b is 100 minus it; markers A20 B50 A80 B110 C150.</summary>
    Private Shared Sub OpenMarkedFile()
        ' a holds the sample number s and b holds 100-s over 200 samples; the markers are keyed by
        ' a character.
        OpenDataFile(MakeDataFile("flow", {"a", "b"}, 200, Function(c, s) If(c = 0, s, 100 - s),
            {(20, "A"c), (50, "B"c), (80, "A"c), (110, "B"c), (150, "C"c)}))
        ' The data is made to end at 12:00:00.
        EndAt(12, 0)
        ' Nothing is selected at the start of each test.
        zCursor.Selected = False
    End Sub

    ''' <summary>The open data ends at this clock time, so the clock times used stay within one day.</summary>
    Private Shared Sub EndAt(hour As Single, minute As Single)
        ALVAREL.Hour = hour
        ALVAREL.Minute = minute
        ALVAREL.Second = 0
        FrmSplitALVAREL.UpdateInfo()
    End Sub

    ''' <summary>The lines "assign line" appended, separated by spaces.</summary>
    Private Shared Function Lines() As String
        ' Empty entries are dropped, which removes the piece after the final CRLF.
        Return Join(Split(Macro.MacroString2, vbCrLf).Where(Function(l) l <> "").ToArray(), " ")
    End Function

    ''' <summary>The counted markers (those a save writes), as key and sample: "A20 B50".</summary>
    Private Shared Function MarkerList() As String
        ' Each Markers entry is the key's character code times 1000000 plus the sample: A at 20 is
        ' 65000020, shown as "A20". Only the first ALVAREL.Markers entries count.
        Return Join(Markers.Take(ALVAREL.Markers).Select(Function(m) ChrW(m \ 1000000) & (m Mod 1000000)).ToArray(), " ")
    End Function

    Private Shared Function Clock(sample As Integer) As String
        ' Gives the clock time of a sample, in the form the macros' time arguments take.
        Return Format(GetSampleDate(sample), "HH:mm:ss")
    End Function

    Private Shared Sub AssertSelection(fromSample As Integer, toSample As Integer, what As String)
        Assert.IsTrue(zCursor.Selected, what)
        ' Both ends are compared as one string, so a failure shows the whole selection.
        Assert.AreEqual(fromSample & ".." & toSample, zCursor.FromSample & ".." & zCursor.ToSample, what)
    End Sub

    <TestMethod>
    Public Sub FlowControl_RunButtonRunsCommentsGotoStopLoopsSubsIfAndExit()
        OpenMarkedFile()
        Macro.MacroString2 = ""
        Dim f = FrmSplitALVAREL
        ' Expected run: comment lines and headers are skipped, and goto jumps over "skipped". The
        ' pairs A20-B50 and A80-B110 give two "pair", two "more" and two "pairs". call_sub gives
        ' "sub", run_macro 2 gives "second", and since marker C exists, exit_macro ends the run
        ' before "else" and "not reached".
        Dim body = "' comments and headers are skipped" & vbCrLf & "[section]" & vbCrLf & "/ remark" & vbCrLf & "; remark" & vbCrLf &
                   "goto counting" & vbCrLf & "assign line skipped" & vbCrLf & "counting:" & vbCrLf &
                   "stop" & vbCrLf &
                   "for {i} = 1 to 2" & vbCrLf & "assign line n{i}" & vbCrLf & "next {i}" & vbCrLf &
                   "for time_intervals " & Clock(20) & " to " & Clock(40) & vbCrLf & "assign user_variable 1 start_selection" & vbCrLf &
                   "assign user_variable 2 end_selection" & vbCrLf & "next time_intervals" & vbCrLf &
                   "for marker_pair A to B" & vbCrLf & "assign line pair" & vbCrLf & "next marker_pair" & vbCrLf &
                   "select data from 0 to 5" & vbCrLf &
                   "for more marker A" & vbCrLf & "assign line more" & vbCrLf & "select between_markers next marker1 A marker2 B" & vbCrLf & "next marker" & vbCrLf &
                   "select data from 0 to 5" & vbCrLf &
                   "for more marker_pairs A B" & vbCrLf & "assign line pairs" & vbCrLf & "select between_markers next marker1 A marker2 B" & vbCrLf & "next marker_pairs" & vbCrLf &
                   "call_sub tail" & vbCrLf & "run_macro 2" & vbCrLf &
                   "if exists_marker C then" & vbCrLf & "exit_macro" & vbCrLf & "else" & vbCrLf & "assign line else" & vbCrLf & "end if" & vbCrLf &
                   "assign line not reached" & vbCrLf &
                   "sub tail:" & vbCrLf & "assign line sub" & vbCrLf & "end sub"
        ' The collection holds the body as macro 1 and a second macro, so that run_macro 2 finds
        ' it.
        MacroCollection = "[macro 1]" & vbCrLf & body & vbCrLf & "[/macro 1]" & vbCrLf & "[macro 2]" & vbCrLf & "assign line second" & vbCrLf & "[/macro 2]" & vbCrLf
        ' STOP asks whether to go on: OK is clicked (closing the box would answer Cancel).
        Dim closer = DismissTimer
        ' The shared closer is paused so that STOP's box gets OK from the clicker rather than
        ' Cancel.
        closer.Stop()
        Dim clicker As New Timer With {.Interval = 100}
        AddHandler clicker.Tick, Sub()
                                     Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm")
                                     If box Is Nothing Then Return
                                     clicker.Dispose()
                                     closer.Start()
                                     box.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                 End Sub
        clicker.Start()
        Try
            f.TxtMacro.Text = body
            f.TxtMacro.Tag = "1"
            f.TabControl1.SelectedIndex = 1
            f.BtnMacroRun.PerformClick()
        Finally
            ' Finally disposes the clicker even if it never fired, restarts the closer, and
            ' empties the collection for the other tests.
            clicker.Dispose()
            closer.Start()
            MacroCollection = ""
        End Try
        ' A complete run leaves Macro.Cancel False.
        Assert.IsFalse(Macro.Cancel)
        Assert.AreEqual("n1 n2 pair pair more more pairs pairs sub second", Lines())
        ' start_selection and end_selection were the samples of the 20..40 interval.
        Assert.AreEqual(20, ALVAREL.UserVars(1))
        Assert.AreEqual(40, ALVAREL.UserVars(2))

        ' A trailing "selected" limits the intervals to the selection.
        Macro.MacroString2 = ""
        ' Of the intervals, only the one from 20 to 40 lies within the selection 10..199, so one
        ' "interval" line is written.
        Assert.AreEqual(-1, RunMacro("select data from 10 to 199" & vbLf & "for time_intervals " & Clock(20) & " to " & Clock(40) & " selected" & vbLf &
                                     "assign line interval" & vbLf & "next time_intervals"))
        Assert.AreEqual("interval", Lines())
        ' At an hour a sample the start time comes daily: the intervals are those that start
        ' within the selection, not only those after the first start in the data.
        ALVAREL.SInt = 3600
        Macro.MacroString2 = ""
        ' At 3600 s a sample the same clock time comes back every 24 samples, so within 100..199
        ' intervals start at 110, 134, 158 and 182; a fifth would start at 206, past the data. The
        ' last start_selection is 182.
        Assert.AreEqual(-1, RunMacro("select data from 100 to 199" & vbLf & "for time_intervals " & Clock(110) & " to " & Clock(114) & " selected" & vbLf &
                                     "assign line interval" & vbLf & "assign user_variable 1 start_selection" & vbLf & "next time_intervals"))
        Assert.AreEqual("interval interval interval interval", Lines())
        Assert.AreEqual(182.0F, ALVAREL.UserVars(1))
    End Sub

    <TestMethod>
    Public Sub MacroErrors_UnknownCommandMissingLabelOrMacroAndStopCancelEndTheMacro()
        OpenMarkedFile()
        Macro.MacroString2 = ""
        ' An unknown command returns 0 after "one" was written; "two" never runs.
        Assert.AreEqual(0, RunMacro("assign line one" & vbLf & "frobnicate" & vbLf & "assign line two"))
        ' goto to a missing label returns 0.
        Assert.AreEqual(0, RunMacro("goto nowhere" & vbLf & "assign line three"))
        ' STOP answered Cancel (the box is closed).
        Assert.AreEqual(0, RunMacro("stop" & vbLf & "assign line four"))
        ' A missing run_macro target gives the line it stood on.
        Assert.AreEqual(1, RunMacro("assign line five" & vbLf & "run_macro 9" & vbLf & "assign line six"))
        ' Of all these runs, only "one" and "five" were written.
        Assert.AreEqual("one five", Lines())
    End Sub

    <TestMethod>
    Public Sub ForLoops_StepLettersEmptyRangeExitForAndBadLoops()
        OpenMarkedFile()
        Macro.MacroString2 = ""
        ' Step -2 counts 5, 3, 1; letters count a to c; 3 to 1 without a step runs no pass; exit
        ' for leaves the loop after "n2", before "after2".
        Assert.AreEqual(-1, RunMacro("for {j} = 5 to 1 step -2" & vbLf & "assign line m{j}" & vbLf & "next {j}" & vbLf &
                                     "for {c} = a to c" & vbLf & "assign line {c}" & vbLf & "next {c}" & vbLf &
                                     "for {i} = 3 to 1" & vbLf & "assign line never" & vbLf & "next {i}" & vbLf &
                                     "for {i} = 1 to 5" & vbLf & "assign line n{i}" & vbLf & "if ({i} >= 2) then" & vbLf & "exit for" & vbLf & "end if" & vbLf &
                                     "assign line after{i}" & vbLf & "next {i}"))
        Assert.AreEqual("m5 m3 m1 a b c n1 after1 n2", Lines())
        ' A step of 0, a missing next, and a non-numeric bound each return 0 without writing
        ' anything, so the lines stay as before.
        Assert.AreEqual(0, RunMacro("for {i} = 1 to 3 step 0" & vbLf & "assign line x" & vbLf & "next {i}"))
        Assert.AreEqual(0, RunMacro("for {i} = 1 to 3" & vbLf & "assign line x"))
        Assert.AreEqual(0, RunMacro("for {i} = 1 to zz" & vbLf & "assign line x" & vbLf & "next {i}"))
        Assert.AreEqual("m5 m3 m1 a b c n1 after1 n2", Lines())
    End Sub

    <TestMethod>
    Public Sub IfConditions_RunTheTrueOrTheElseBranch()
        OpenMarkedFile()
        ALVAREL.Remarks = "mouse 12 diet"
        ' The Analysis array is sized before use_analysis, as Run does.
        ReDim Macro.Analysis(100)
        Interpret("use_analysis rq")
        ALVAREL.UserVars(1) = 7
        ' n(67) names marker C by its character code, as n(65) and n(66) name A and B. k1 reads
        ' user variable 1, which is 7, so "k1 > 7" is false; samples is the count, 200.
        Dim conditions = {("exists_in_remarks diet", True), ("exists_in_remarks cat", False), ("exists_analysis rq", True), ("exists_analysis ee", False),
                          ("exists_channel b", True), ("no_channel b", False), ("exist_channels a b", True), ("exist_channels a zz", False),
                          ("exists_marker C", True), ("exists_marker D", False), ("exists_marker_pair A B", True), ("exists_marker_pair C C", False), ("batch_start", False),
                          ("exists_marker n(67)", True), ("exists_marker n(68)", False), ("exists_marker_pair n(65) n(66)", True),
                          ("(3 > 2)", True), ("(3 < 2)", False), ("(3 >= 3)", True), ("(2 <= 1)", False), ("(2 = 2)", True), ("(2 == 3)", False),
                          ("(2 <> 3)", True), ("(2 != 2)", False), ("(1+1 = 2)", True), ("(samples = 200)", True), ("(k1 > 7)", False)}
        For Each c In conditions
            Macro.MacroString2 = ""
            Assert.AreEqual(-1, RunMacro("if " & c.Item1 & " then" & vbLf & "assign line T" & vbLf & "else" & vbLf & "assign line F" & vbLf & "end if"), c.Item1)
            Assert.AreEqual(If(c.Item2, "T", "F"), Lines(), c.Item1)
        Next
        Macro.MacroString2 = ""
        ' In the nested if, the inner else runs inside the true outer branch.
        RunMacro("if (1 = 1) then" & vbLf & "if (2 = 3) then" & vbLf & "assign line inner" & vbLf & "else" & vbLf & "assign line innerelse" & vbLf & "end if" & vbLf &
                 "else" & vbLf & "assign line outerelse" & vbLf & "end if")
        Assert.AreEqual("innerelse", Lines())
        ' An unknown test, and an if without "end if", both return 0 without writing anything.
        Assert.AreEqual(0, RunMacro("if no_such_test then" & vbLf & "assign line x" & vbLf & "end if"))
        Assert.AreEqual(0, RunMacro("if (1 = 1) then" & vbLf & "assign line x"))
        Assert.AreEqual("innerelse", Lines())
    End Sub

    <TestMethod>
    Public Sub Channels_ActiveCreateBaselineUndoDeleteRespCageAndRename()
        ' Sample s of channel c holds c*100+s: o2_1 runs 0..99 and o2_2 runs 100..199.
        OpenDataFile(MakeDataFile("cages", {"o2_1", "o2_2"}, 100, Function(c, s) c * 100 + s))
        ' The unnamed create takes the name c_o2_2. "active x" makes x, channel index 2, the
        ' channel the baseline is written to.
        Assert.AreEqual(-1, RunMacro("active channel o2_2" & vbLf & "create channel x" & vbLf & "create channel" & vbLf & "create channels p water_2" & vbLf &
                                     "active x" & vbLf & "create baseline_channel interval 10 duration 3"))
        CollectionAssert.AreEqual({"o2_1", "o2_2", "x", "c_o2_2", "p", "water_2"}, ALVAREL.Units.Take(ALVAREL.Channels).ToArray())
        Assert.AreEqual(2, ALVAREL.Active)
        ' An unnamed channel is a copy of the active one.
        Assert.AreEqual(150.0F, Channel(3)(50))
        ' The baseline written to x is 0 on samples 0..2, 1 on samples 3..9, and 0 at sample 10.
        CollectionAssert.AreEqual(New Single() {0, 0, 0, 1, 1, 1, 1, 1, 1, 1, 0}, Channel(2).Take(11).ToArray())

        ' undo removes x's baseline. p and c_o2_2 are deleted, the respiration cage channel is
        ' added, rename_channels renames water_2 to WaterA_2, and "active c2" leaves index 2, x,
        ' active.
        Assert.AreEqual(-1, RunMacro("undo" & vbLf & "delete channel p" & vbLf & "erase channels c_o2_2" & vbLf &
                                     "create respcage A cycle_secs 30" & vbLf & "rename_channels" & vbLf & "active c2"))
        CollectionAssert.AreEqual({"o2_1", "o2_2", "x", "WaterA_2", "RespCage_A"}, ALVAREL.Units.Take(ALVAREL.Channels).ToArray())
        Assert.AreEqual(2, ALVAREL.Active)
        Assert.IsTrue(Channel(2).All(Function(v) v = 0))
        ' Cages 1 and 2 take 15 s each of the 30 s cycle.
        CollectionAssert.AreEqual(New Single() {1, 1, 2, 2, 1}, {0, 14, 15, 29, 30}.Select(Function(s) Channel(4)(s)).ToArray())
        ' Deleting the first channel while the last is active leaves the new last one active.
        Assert.AreEqual(-1, RunMacro("active channel RespCage_A" & vbLf & "delete channel o2_1"))
        ' Four channels are left, so the last is index 3.
        Assert.AreEqual(3, ALVAREL.Active)
        ' Deleting the last 10 samples leaves every other sample at its clock time.
        Dim kept = GetSampleDate(50)
        Assert.AreEqual(-1, RunMacro("delete all_data from 90"))
        ' "from 90" removes samples 90..99, leaving 90.
        Assert.AreEqual(90, ALVAREL.Samples)
        Assert.AreEqual(kept, GetSampleDate(50))
        ' A sample interval longer than a cage's share of the cycle is refused.
        ALVAREL.SInt = 100
        Assert.AreEqual(0, RunMacro("create respcage A cycle_secs 30"))
        ' At 2 s a sample, 14 s a cage are 7 samples each, and the 28 s cycle leaves no rest.
        OpenDataFile(MakeDataFile("cages2", {"o2_1", "o2_2"}, 100, Function(c, s) s))
        ALVAREL.SInt = 2
        ' The 2 s samples split the 28 s cycle into 7-sample blocks: samples 0 and 6 are cage 1, 7
        ' and 13 are cage 2, and 14 starts cage 1 again.
        Assert.AreEqual(-1, RunMacro("create respcage A cycle_secs 28"))
        CollectionAssert.AreEqual(New Single() {1, 1, 2, 2, 1}, {0, 6, 7, 13, 14}.Select(Function(s) Channel(2)(s)).ToArray())
    End Sub

    <TestMethod>
    Public Sub StripChannels_RaisesSuffixesAndKeepsShortNames()
        OpenDataFile(MakeDataFile("strip", {"o2_1", "sig"}, 10, Function(c, s) s))
        ' With 2 as argument, o2_1 becomes o2_3, sig has no suffix and keeps its name, and the
        ' call returns True.
        Assert.IsTrue(StripChannels(2))
        CollectionAssert.AreEqual({"o2_3", "sig"}, ALVAREL.Units.Take(ALVAREL.Channels).ToArray())
    End Sub

    <TestMethod>
    Public Sub Selection_SelectStoreRestoreAnchorTimesAndFindWindows()
        OpenMarkedFile()
        RunMacro("select data from 10 to 50" & vbLf & "select store" & vbLf & "select all")
        AssertSelection(0, 199, "all")
        ' The restored 10..50 is widened to 60 on the right and moved 5 left to 5.
        RunMacro("select restore" & vbLf & "select change_right 10" & vbLf & "select change_left -5")
        AssertSelection(5, 60, "restore and change")
        ' A negative start counts back from the last sample: 199-20 = 179.
        RunMacro("select window from -20 to 199")
        AssertSelection(179, 199, "from the end")
        RunMacro("select data from " & Clock(20) & " to " & Clock(40))
        AssertSelection(20, 40, "clock times")
        ' C is at 150, and 20 samples to its left give 130..150.
        RunMacro("select marker_anchor C 20 samples left search_all_samples")
        AssertSelection(130, 150, "anchor")
        Assert.AreEqual(-1, RunMacro("select all" & vbLf & "select marker_anchor n(67) 10 samples right search_all_samples"))
        AssertSelection(150, 160, "anchor named n(67), that is C")
        ' a rises with the sample, so its highest 10-sample window is the last one, 190..199.
        RunMacro("select all" & vbLf & "findwindow zenith samples 10")
        AssertSelection(190, 199, "zenith of a")
        ' Limited to samples 0..100, the highest window ends at 100.
        RunMacro("select all" & vbLf & "findwindow zenith samples 10 from 0 to 100")
        AssertSelection(91, 100, "zenith within from and to")
        RunMacro("select data from 10 to 50" & vbLf & "findsection nadir samples 5")
        AssertSelection(10, 50, "find_section keeps the selection")
        Assert.AreEqual(-1, RunMacro("select all" & vbLf & "findwindow between_markers marker1 A marker2 B samples 5"))
        AssertSelection(20, 50, "between markers")
        ' next_markers moves on to the next A-B pair, 80..110.
        Assert.AreEqual(-1, RunMacro("findwindow next_markers samples 5"))
        AssertSelection(80, 110, "next markers")
        ' The selection runs from A at 20 to C at 150.
        Assert.AreEqual(-1, RunMacro("select between_markers A C all"))
        AssertSelection(20, 150, "bare markers and a last flag")
        Assert.AreEqual(-1, RunMacro("select all" & vbLf & "findwindow between_markers marker1 A marker2 B"))
        AssertSelection(20, 50, "between markers without a width")
        ' A width in seconds is converted to samples before it is checked: 2 s at 0.1 s a sample.
        ALVAREL.SInt = 0.1
        ' 2 s at 0.1 s a sample is 20 samples, so the result is the same as the sample-based
        ' anchor.
        Assert.AreEqual(-1, RunMacro("select marker_anchor C 2 seconds left search_all_samples"))
        AssertSelection(130, 150, "anchor in seconds")
    End Sub

    <TestMethod>
    Public Sub Markers_StoreShiftCreateSwapRestoreAndChannelRoundTrip()
        OpenMarkedFile()
        Assert.AreEqual(-1, RunMacro("markers store" & vbLf & "marker a shift 5" & vbLf & "marker b create at 100" & vbLf & "marker c swap Z"))
        ' The A markers were shifted by 5 and come back keyed a, C was swapped to Z, and the new b
        ' at 100 was appended last rather than placed in sample order.
        Assert.AreEqual("a25 B50 a85 B110 Z150 b100", MarkerList())
        ' restore brings back the stored markers. write_to_channel writes each marker's character
        ' code into channel b at its sample, A at 80 giving 65.
        Assert.AreEqual(-1, RunMacro("markers restore" & vbLf & "active b" & vbLf & "markers write_to_channel"))
        Assert.AreEqual("A20 B50 A80 B110 C150", MarkerList())
        Assert.AreEqual(65.0F, Channel(1)(80))
        ' Only the five marker samples are non-negative after the write.
        Assert.AreEqual(5, Channel(1).Count(Function(v) v >= 0))
        ' Once every marker is removed, create_from_channel rebuilds the same five from channel b.
        Assert.AreEqual(-1, RunMacro("assign no_markers" & vbLf & "markers create_from_channel"))
        Assert.AreEqual("A20 B50 A80 B110 C150", MarkerList())
        ' "delete marker a" removes both A markers even though the key is given in lower case.
        Assert.AreEqual(-1, RunMacro("delete marker a"))
        Assert.AreEqual("B50 B110 C150", MarkerList())

        ' A marker from sample 500000 on is written with its own code, not the next one.
        OpenDataFile(MakeDataFile("longmarked", {"a"}, 500200, Function(c, s) 0, {(500100, "A"c)}))
        Assert.AreEqual(-1, RunMacro("active a" & vbLf & "markers write_to_channel"))
        ' The code 65 is A.
        Assert.AreEqual(65.0F, Channel(0)(500100))

        ' Restored markers come back in sample order.
        OpenDataFile(MakeDataFile("unsorted", {"a"}, 50, Function(c, s) s, {(30, "C"c), (20, "B"c), (10, "A"c)}))
        Assert.AreEqual(-1, RunMacro("markers store" & vbLf & "markers restore"))
        Assert.AreEqual("A10 B20 C30", MarkerList())
    End Sub

    <TestMethod>
    Public Sub AssignMarkers_BooleanIncrementingSelectionAndHourMarkers()
        ' p is 1 on 20..39, 100..139 and 200..204; the file has a marker C at 300.
        OpenDataFile(MakeDataFile("pulses", {"p"}, 4000, Function(c, s) If((s >= 20 And s < 40) Or (s >= 100 And s < 140) Or (s >= 200 And s < 205), 1, 0), {(300, "C"c)}))
        EndAt(12, 30)
        ' The pulses at 20..39 and 100..139 get p/q pairs while 200..204 is too short. K, L and M
        ' mark 20, 100 and 200. n(83) is S at the selection start 10 and E at 50. H lands at
        ' 3999-1800 = 2199.
        Assert.AreEqual(-1, RunMacro("assign no_markers" & vbLf & "active p" & vbLf &
                                     "assign boolean_data_markers > 0.5 jump 2 min_length 10 markers p q" & vbLf &
                                     "assign incrementing_data_markers > 0.5 jump 50 marker K" & vbLf &
                                     "select data from 10 to 50" & vbLf & "assign selection_start_marker n(83)" & vbLf & "assign selection_end_marker E" & vbLf &
                                     "assign first_hour_marker H"))
        ' Events shorter than 11 samples get no markers; 12:00:00 is 1800 samples before the end.
        Assert.AreEqual("p20 q39 p100 q139 K20 L100 M200 S10 E50 H2199", MarkerList())
        ' assign no_markers removed C before the new markers were made.
        Assert.IsFalse(Exists_Marker("C"))
        ' ">=" and a lone "=" followed by a space stay the comparison written.
        Assert.AreEqual(-1, RunMacro("assign no_markers" & vbLf & "assign single_data_marker >= 1 marker G" & vbLf & "assign single_data_marker = 1 marker F"))
        Assert.AreEqual("G20 F20", MarkerList())
    End Sub

    <TestMethod>
    Public Sub EventMarkers_MarkEachEventOnce()
        ' p is 1 on 300..309 and 400..419. An event starts two samples before its first sample
        ' and ends three after the first sample of its false period.
        OpenDataFile(MakeDataFile("events", {"p"}, 600, Function(c, s) If((s >= 300 And s < 310) Or (s >= 400 And s < 420), 1, 0)))
        ' The pulse at 300..309 gives S at 300-2 = 298 and E at 310+3 = 313; the pulse at 400..419
        ' gives 398 and 423.
        Assert.AreEqual(-1, RunMacro("assign no_markers" & vbLf & "active p" & vbLf &
                                     "assign event_markers start_event > 0.5 end_event_false_sec 5 start_marker S end_marker E"))
        Assert.AreEqual("S298 E313 S398 E423", MarkerList())
        ' The ">=" comparison and "= 5" give the same markers.
        Assert.AreEqual(-1, RunMacro("assign no_markers" & vbLf & "assign event_markers start_event >= 1 end_event_false_sec = 5 start_marker S end_marker E"))
        Assert.AreEqual("S298 E313 S398 E423", MarkerList())
    End Sub

    <TestMethod>
    Public Sub MissingMarker_CancelsTheMacroUnlessMarkerErrorsAreIgnored()
        OpenMarkedFile()
        Macro.MacroString2 = ""
        ' Each of these missing-marker lines returns 0 without writing its line.
        Assert.AreEqual(0, RunMacro("select between_markers all_samples marker1 A marker2 D" & vbLf & "assign line one"))
        Assert.AreEqual(0, RunMacro("select marker_anchor D 10 samples" & vbLf & "assign line two"))
        Assert.AreEqual(0, RunMacro("findwindow between_markers marker1 A marker2 D samples 5" & vbLf & "assign line three"))
        ' With no D marker, the loop body is skipped but the macro still completes, and "four" is
        ' never written.
        Assert.AreEqual(-1, RunMacro("for more marker D" & vbLf & "assign line four" & vbLf & "next marker"))
        ' ignore_marker_errors lets the macro go on, and the selection runs from A at 20 to the
        ' last sample, 199.
        Assert.AreEqual(-1, RunMacro("ignore_marker_errors = true" & vbLf & "select between_markers all_samples marker1 A marker2 D" & vbLf & "assign line five"))
        Assert.AreEqual("five", Lines())
        AssertSelection(20, 199, "to the end when the second marker is missing")
    End Sub

End Class
