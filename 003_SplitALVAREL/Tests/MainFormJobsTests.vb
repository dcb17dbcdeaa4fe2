
''' <summary>
''' The main form's jobs run from its menus: Open, Reopen, Save As, Import, the Tools splits and
''' saves, Run Batch, the spreadsheet and User Variables. The dialogs they raise are answered in
''' order from a timer; any other message box is closed and its text kept in Messages.
''' </summary>
<TestClass>
Public Class MainFormJobsTests

    ''' <summary>
    ''' Ticks every 50 ms, and AnswerNext handles each tick. That interval is what turns the
    ''' 100-tick limit in AnswerNext into about five seconds.
    ''' </summary>
    Private Shared WithEvents Answerer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Steps are answered strictly in the order they were queued, because AnswerNext only looks at
    ''' the head. A test must therefore queue its answers in the order its dialogs appear, and a
    ''' dialog for a later step waits until every earlier step has run.
    ''' </summary>
    Private Shared ReadOnly Steps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    ''' <summary>
    ''' Holds the text of every message box, whether a step answered it or it was closed unclaimed,
    ''' plus "unanswered &lt;title&gt;" for timed-out dialogs. Tests assert on its count and order,
    ''' so it is emptied before each test.
    ''' </summary>
    Private Shared ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' True from the moment a step is dequeued until its action starts on the form's queue. Ticks
    ''' in that gap return at once, so the same target is not matched again and no later step jumps
    ''' ahead.
    ''' </summary>
    Private Shared Acting As Boolean
    ''' <summary>
    ''' Counts consecutive ticks on which a modal form was shown but no step ran. Dispatching a
    ''' step, or a tick with no modal form, sets it back to 0.
    ''' </summary>
    Private Shared Waited As Integer

    <TestInitialize>
    Public Sub StartAnswering()
        ' DismissTimer stays stopped for the whole test and is started again in StopAnswering, so
        ' only this class's timer acts on the forms meanwhile.
        DismissTimer.Stop()
        ' Drops steps left by a test that ended before its dialogs appeared; otherwise they would
        ' answer the next test's dialogs.
        Steps.Clear()
        ' Clears a flag left set if the last test ended after a step was dispatched but before its
        ' action ran; a stuck True would make every tick return early.
        Acting = False
        Messages.Clear()
        Answerer.Start()
    End Sub

    <TestCleanup>
    Public Sub StopAnswering()
        ' Stopped before DismissTimer restarts, so the two timers never run together.
        Answerer.Stop()
        DismissTimer.Start()
    End Sub

    ''' <summary>The next shown form whose type name or title is name gets act.</summary>
    Private Shared Sub Answer(name As String, act As Action(Of Form))
        ' The name is later compared with both the form's type name and its Text, so one queue
        ' serves dialog types and titled prompts alike.
        Steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(name, act))
    End Sub

    ''' <summary>A file dialog: the path is typed into its file name box and Open/Save clicked.</summary>
    Private Shared Sub AnswerFile(path As String)
        Answer("DialogForm", Sub(f)
                                 ' The file name box is found as the first combo box with editable
                                 ' drop-down style, and the path typed there may hold several
                                 ' quoted names.
                                 f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                                 ' Clicking whichever button reads Open or Save lets one helper
                                 ' serve both open and save dialogs.
                                 f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open" Or b.Text = "Save").PerformClick()
                             End Sub)
    End Sub

    ''' <summary>A message box answered with the given button; its text is kept too.</summary>
    Private Shared Sub AnswerMessage(button As String)
        Answer("MessageBoxForm", Sub(f)
                                     ' The text is read before the click, because the click closes
                                     ' the box.
                                     Messages.Add(MessageText(f))
                                     f.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
                                 End Sub)
    End Sub

    ''' <summary>The import's sampling interval prompt (an InputBox) answered with text.</summary>
    Private Shared Sub AnswerInterval(text As String)
        ' Matched by its title, not its type.
        Answer("Sampling Interval", Sub(f)
                                        ' Typed into the dialog's first text box before OK is
                                        ' clicked.
                                        f.Controls.OfType(Of TextBox).First().Text = text
                                        f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                    End Sub)
    End Sub

    Private Shared Sub AnswerNext(sender As Object, e As EventArgs) Handles Answerer.Tick
        If Acting Then Return
        ' The main form is left out, so its own title or visibility never makes it a match or
        ' count as a dialog; hidden forms are ignored too.
        Dim shown = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f IsNot FrmSplitALVAREL).ToList()
        ' Found first because an open message box blocks every other step unless that step targets
        ' it.
        Dim box = shown.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
        If Steps.Count > 0 Then
            Dim name = Steps.Peek().Key
            ' Takes the last match in OpenForms, normally the most recently opened form with that
            ' name or title.
            Dim target = shown.LastOrDefault(Function(f) f.GetType().Name = name Or f.Text = name)
            ' If some other message box is open, the step waits; further down the box is recorded
            ' and closed, and a later tick runs the step.
            If target IsNot Nothing AndAlso (box Is Nothing OrElse target Is box) Then
                Dim act = Steps.Dequeue().Value
                Acting = True
                Waited = 0
                ' Run from the form's queue, so a dialog the step opens does not hold up this timer.
                target.BeginInvoke(Sub()
                                       ' Cleared before act runs, because act may open a modal
                                       ' dialog and not return until it closes. Later ticks must
                                       ' stay free to answer that dialog.
                                       Acting = False
                                       act(target)
                                   End Sub)
                ' Skips the rest of the tick, so a message box that a step just claimed is not
                ' also closed by default.
                Return
            End If
        End If
        If box IsNot Nothing Then
            ' An unclaimed message box still leaves its text, so a test can check a refusal
            ' without queuing an answer.
            Messages.Add(MessageText(box))
            box.Close()
        End If
        ' A dialog that no step answers is closed after five seconds, so the test fails instead of waiting.
        Dim unanswered = shown.LastOrDefault(Function(f) f.Modal)
        ' Counts up only while some visible modal form stays open and no step runs.
        Waited = If(unanswered Is Nothing, 0, Waited + 1)
        ' 101 ticks at 50 ms is just over five seconds; the form is then closed and noted in
        ' Messages.
        If Waited > 100 Then
            Messages.Add("unanswered " & unanswered.Text)
            unanswered.Close()
        End If
    End Sub

    ''' <summary>Samples of a channel of a data file on disk, read with LibExpeData.</summary>
    Private Shared Function ReadBack(file As String) As (Names As String(), Samples As Single()())
        ' Reads the file independently of the program's own reader, so the checks do not rest on
        ' the code under test.
        Using data = ExpeDataFile.FromFile(file)
            Dim names = data.Channels.Select(Function(c) c.Name).ToArray()
            ' Builds samples(channel)(sample), one inner array per channel, each SampleCount long.
            Dim samples = Enumerable.Range(0, names.Length).Select(Function(c) Enumerable.Range(0, CInt(data.SampleCount)).Select(Function(s) data.ReadSample(c, s)).ToArray()).ToArray()
            Return (names, samples)
        End Using
    End Function

    <TestMethod>
    Public Sub Open_ExpFileIsReadAndShownOnTheInfoTab()
        ' Each sample holds c * 100 + s, so channel 1, sample 149 holds 249.
        Dim file = MakeDataFile("open", {"O2_A", "VO2_1"}, 150, Function(c, s) c * 100 + s)
        AnswerFile(file)
        ' The click shows the file dialog modally; the queued step fills it in on a timer tick
        ' while the click waits.
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Dim info = FrmSplitALVAREL.TxtInfo.Lines
        Assert.AreEqual("open.exp", info(0))
        Assert.AreEqual("Channels: 2, samples: 150", info(1))
        Assert.AreEqual(249, Channel(1)(149))
        Assert.AreEqual("open.exp", Setup.LastFileName)
        ' A save under another name goes into the opened file's folder.
        ALVAREL.FileName = "opencopy.exp"
        ' Only FileName changed, so the copy is written into the folder the file was opened from.
        FrmSplitALVAREL.ALVAREL_Write_Entire_Datafile()
        Assert.IsTrue(IO.File.Exists(Path.Combine(WorkDir, "opencopy.exp")))
    End Sub

    <TestMethod>
    Public Sub Open_UndatedFileTakesTheDateChosenOrIsNotReadOnCancel()
        ' The program's own writer saves a copy with no recording date.
        OpenDataFile(MakeDataFile("dated", {"a"}, 120, Function(c, s) s))
        ALVAREL.PathName = WorkDir & "/"
        ALVAREL.FileName = "undated.exp"
        ' A Day of 0 is how this copy ends up without a recording date.
        ALVAREL.Day = 0
        ' A remark longer than 240 characters; it is checked after reopening to come back whole.
        ALVAREL.Remarks = New String("r"c, 240) & " cage 7"
        FrmSplitALVAREL.ALVAREL_Write_Entire_Datafile()
        ' Another file is opened first, so a cancelled open shows up as its 130 samples staying
        ' loaded.
        OpenDataFile(MakeDataFile("other", {"a", "b"}, 130, Function(c, s) s))

        AnswerFile(Path.Combine(WorkDir, "undated.exp"))
        Answer("FrmDateSelector", Sub(f) CType(f, FrmDateSelector).ButtonCancel.PerformClick())
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        ' Cancelling the date dialog left the 130-sample file in place, so the undated file was
        ' not read.
        Assert.AreEqual(130, ALVAREL.Samples)

        AnswerFile(Path.Combine(WorkDir, "undated.exp"))
        Answer("FrmDateSelector", Sub(f)
                                      Dim d = CType(f, FrmDateSelector)
                                      d.DateTimeSelected.Value = New Date(2024, 3, 5, 10, 20, 30)
                                      d.ButtonOK.PerformClick()
                                  End Sub)
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual(120, ALVAREL.Samples)
        Assert.AreEqual(New Date(2024, 3, 5, 10, 20, 30), New Date(ALVAREL.Year, ALVAREL.Month, ALVAREL.Day, ALVAREL.Hour, ALVAREL.Minute, ALVAREL.Second))
        ' The long remark, including the part after 240 characters, survived the write and the
        ' read.
        Assert.AreEqual(New String("r"c, 240) & " cage 7", ALVAREL.Remarks)
        Assert.IsFalse(FrmSplitALVAREL.SaveToolStripMenuItem.Enabled)
    End Sub

    <TestMethod>
    Public Sub Open_CsvIsImportedWithTheSamplingIntervalAsked()
        Dim file = Path.Combine(WorkDir, "table.csv")
        ' A header row and 60 data rows; row 3 reads 23 and 1.5.
        IO.File.WriteAllLines(file, {"Temp,Hum"}.Concat(Enumerable.Range(0, 60).Select(Function(i) $"{20 + i},{i * 0.5}")))
        AnswerFile(file)
        AnswerInterval("2")
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual("table.csv", FrmSplitALVAREL.TxtInfo.Lines(0))
        Assert.AreEqual(2, ALVAREL.SInt)
        CollectionAssert.AreEqual({"Temp", "Hum"}, ALVAREL.Units.Take(ALVAREL.Channels).ToArray())
        Assert.AreEqual(23, zData(0)(3))
        Assert.AreEqual(1.5, zData(1)(3), 0.0001)
        ' Every data row is a sample.
        Assert.AreEqual(60, ALVAREL.Samples)
        Assert.AreEqual(79, zData(0)(59))

        ' Without a final line break; the last row's time stamp is the end date.
        IO.File.WriteAllText(file, "Time,Temp" & vbLf & String.Join(vbLf, Enumerable.Range(0, 55).Select(Function(i) $"2024/03/05 10:00:{i:00},{i}")))
        AnswerFile(file)
        AnswerInterval("1")
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual(55, ALVAREL.Samples)
        Assert.AreEqual(54, zData(1)(54))
        ' The last of 55 rows, i = 54, is stamped 10:00:54.
        Assert.AreEqual(New Date(2024, 3, 5, 10, 0, 54), ALVAREL.EndDate)

        ' Without a header row.
        IO.File.WriteAllLines(file, Enumerable.Range(0, 55).Select(Function(i) $"{i},{i}"))
        AnswerFile(file)
        AnswerInterval("1")
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual(55, ALVAREL.Samples)
        Assert.AreEqual(54, zData(0)(54))

        ' Fields separated by spaces only.
        IO.File.WriteAllLines(file, Enumerable.Range(0, 55).Select(Function(i) $"{i} {i * 2}"))
        AnswerFile(file)
        AnswerInterval("1")
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual(2, ALVAREL.Channels)
        ' Split on spaces, row 54 reads 54 and 108.
        Assert.AreEqual(108, zData(1)(54))
    End Sub

    <TestMethod>
    Public Sub Open_TextThatIsNotDataIsRefusedAndAFileWithNoSamplesIsNotSaved()
        OpenDataFile(MakeDataFile("kept", {"a"}, 140, Function(c, s) s))
        Dim shortCsv = Path.Combine(WorkDir, "short.csv")
        ' 40 rows, under the 50-sample minimum named in the first expected message.
        File.WriteAllLines(shortCsv, Enumerable.Range(0, 40).Select(Function(i) $"{i},{i}"))
        Dim note = Path.Combine(WorkDir, "note.dat")
        File.WriteAllText(note, "This is not a data file.")
        AnswerFile(shortCsv)
        AnswerInterval("1")
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        AnswerFile(note)
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        ' Both refusals are recorded in the order they happened, and the 140-sample file stays
        ' loaded.
        CollectionAssert.AreEqual({"This file contains < 50 samples!" & vbCrLf & "Only files >= 50 samples can be loaded.", "The file is too short to analyze."}, Messages)
        Assert.AreEqual(140, ALVAREL.Samples)

        ' A file with zero samples still opens, showing 0 samples on the info tab.
        AnswerFile(MakeDataFile("empty", {"a"}, 0, Function(c, s) 0))
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        Assert.AreEqual("Channels: 1, samples: 0", FrmSplitALVAREL.TxtInfo.Lines(1))
        ' Save As shows no dialog when there is nothing to write.
        FrmSplitALVAREL.SaveToolStripMenuItem.PerformClick()
        ' Still two messages: Save As raised neither a dialog nor a message box.
        Assert.AreEqual(2, Messages.Count)
    End Sub

    <TestMethod>
    Public Sub Reopen_AtStartReadsTheLastFileAgain()
        AnswerFile(MakeDataFile("reopen", {"a"}, 110, Function(c, s) s))
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        ' Changing the sample in memory shows whether Reopen really reads the file from disk
        ' again.
        zData(0)(5) = -1
        ALVAREL.Name = ""
        FrmSplitALVAREL.ReopenToolStripMenuItem.PerformClick()
        Assert.AreEqual(5, zData(0)(5))
        Assert.AreEqual("reopen.exp", FrmSplitALVAREL.TxtInfo.Lines(0))

        ' A text file is imported again, its sampling interval asked once more.
        Dim csv = Path.Combine(WorkDir, "reopen.csv")
        File.WriteAllLines(csv, Enumerable.Range(0, 60).Select(Function(i) $"{i},{i}"))
        AnswerFile(csv)
        AnswerInterval("1")
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        ALVAREL.Name = ""
        ' The interval is asked again on Reopen; answering 3 instead of 1 proves the import ran
        ' anew.
        AnswerInterval("3")
        FrmSplitALVAREL.ReopenToolStripMenuItem.PerformClick()
        Assert.AreEqual(3, ALVAREL.SInt)

        ' The last file is gone: Reopen does nothing, however often it is clicked.
        Dim gone = MakeDataFile("gone", {"a"}, 105, Function(c, s) s)
        AnswerFile(gone)
        FrmSplitALVAREL.OpenToolStripMenuItem.PerformClick()
        File.Delete(gone)
        ALVAREL.Name = ""
        FrmSplitALVAREL.ReopenToolStripMenuItem.PerformClick()
        FrmSplitALVAREL.ReopenToolStripMenuItem.PerformClick()
        ' With the file deleted, the data opened before it (105 samples) is still loaded after two
        ' clicks.
        Assert.AreEqual(105, ALVAREL.Samples)
    End Sub

    <TestMethod>
    Public Sub SaveAs_WritesAFileThatReadsBack()
        ' A marker with a note: its key is the note's number.
        OpenDataFile(MakeDataFile("saveas", {"a", "b"}, 120, Function(c, s) c + s, {(30, ChrW(1))}, {"lights off"}))
        zData(1)(7) = 42
        Dim saved = Path.Combine(WorkDir, "saved.exp")
        AnswerFile(saved)
        FrmSplitALVAREL.SaveToolStripMenuItem.PerformClick()
        Dim back = ReadBack(saved)
        CollectionAssert.AreEqual({"a", "b"}, back.Names)
        Assert.AreEqual(42, back.Samples(1)(7))
        ' Channel b holds 1 + s, so sample 8 still reads 9; only sample 7 was changed.
        Assert.AreEqual(9, back.Samples(1)(8))
        Using data = ExpeDataFile.FromFile(saved)
            Assert.AreEqual("lights off", data.Markers(0).Note.Trim())
        End Using
        Assert.AreEqual("saved.exp", ALVAREL.FileName)

        File.Delete(saved)
        ' Cancelling Save As after deleting the file must leave nothing written.
        Answer("DialogForm", Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick())
        FrmSplitALVAREL.SaveToolStripMenuItem.PerformClick()
        Assert.IsFalse(File.Exists(saved))
    End Sub

    <TestMethod>
    Public Sub ImportGeneralCsv_AddsTheDatestampedColumnsAsChannels()
        OpenDataFile(MakeDataFile("import", {"a"}, 100, Function(c, s) s))
        Dim csv = Path.Combine(WorkDir, "logger.csv")
        ' Rows for i = 1 to 9 stamped at sample i * 10, reading i.5 and i * 10.
        IO.File.WriteAllLines(csv, {"DateTime,Temp,Hum"}.Concat(Enumerable.Range(1, 9).Select(Function(i) Format(GetSampleDate(i * 10), "yyyy/MM/dd HH:mm:ss") & $",{i}.5,{i * 10}")))
        Answer("FrmImport1", Sub(f) CType(f, FrmImport1).BtnOK.PerformClick())
        AnswerFile(csv)
        AnswerMessage("OK")
        FrmSplitALVAREL.GeneralcsvDataToolStripMenuItem.PerformClick()
        StringAssert.Contains(Messages(0), "Overlap found")
        Dim temp = GetChannelNumber("Temp")
        Dim hum = GetChannelNumber("Hum")
        ' Sample 35 reads row 3's values (3.5 and 30), not a value between rows 3 and 4, which
        ' would give 4.0 for Temp.
        Assert.AreEqual(3.5, zData(temp)(35), 0.0001)
        Assert.AreEqual(30, zData(hum)(35), 0.0001)

        ' A file of a header and one line is refused with a message.
        IO.File.WriteAllText(csv, "DateTime,Temperature,Humidity" & vbCrLf & Format(GetSampleDate(10), "yyyy/MM/dd HH:mm:ss") & ",1.5,10")
        Messages.Clear()
        Answer("FrmImport1", Sub(f) CType(f, FrmImport1).BtnOK.PerformClick())
        AnswerFile(csv)
        AnswerMessage("OK")
        ' After the refusal the import form shows again, and this step closes it to end the job.
        Answer("FrmImport1", Sub(f) f.Close())
        FrmSplitALVAREL.GeneralcsvDataToolStripMenuItem.PerformClick()
        StringAssert.Contains(Messages.Single(), "Invalid data at end of timestamped block")
    End Sub

    <TestMethod>
    Public Sub Split_WritesCageGroupAndSingleCageFiles()
        ' Every sample holds its channel number, so VO2_9, channel 5, reads 5.
        OpenDataFile(MakeDataFile("cages", {"Temp", "O2_A", "VO2_1", "VO2_2", "O2_B", "VO2_9"}, 120, Function(c, s) c))
        FrmSplitALVAREL.SplitFileInto18916ToolStripMenuItem.PerformClick()
        CollectionAssert.AreEqual({"Temp", "O2_A", "VO2_1", "VO2_2"}, ReadBack(Path.Combine(WorkDir, "cages_(1-8).exp")).Names)
        CollectionAssert.AreEqual({"Temp", "O2_B", "VO2_9"}, ReadBack(Path.Combine(WorkDir, "cages_(9-16).exp")).Names)
        ' No channel names a cage from 17 to 24, so no file is written for that group.
        Assert.IsFalse(File.Exists(Path.Combine(WorkDir, "cages_(17-24).exp")))

        FrmSplitALVAREL.SplitFileToIndividualChannelsToolStripMenuItem.PerformClick()
        ' Cage 2's file keeps Temp, O2_A and VO2_2 and leaves out cage 1's and group B's channels.
        CollectionAssert.AreEqual({"Temp", "O2_A", "VO2_2"}, ReadBack(Path.Combine(WorkDir, "cages_2.exp")).Names)
        Dim cage9 = ReadBack(Path.Combine(WorkDir, "cages_9.exp"))
        CollectionAssert.AreEqual({"Temp", "O2_B", "VO2_9"}, cage9.Names)
        Assert.AreEqual(5, cage9.Samples(2)(0))
        Assert.IsFalse(File.Exists(Path.Combine(WorkDir, "cages_3.exp")))
    End Sub

    <TestMethod>
    Public Sub SaveSelectedChannels_WritesTheTickedChannelsAsExpOrCsv()
        OpenDataFile(MakeDataFile("select", {"Temp", "VO2_1", "VO2_2"}, 100, Function(c, s) c * 1000 + s))
        ' The same dialog answers run twice, first writing .exp, then .csv.
        For Each asCsv In {False, True}
            Answer("FrmSelectChannels", Sub(f)
                                            Dim d = CType(f, FrmSelectChannels)
                                            d.CheckedListBox1.SetItemChecked(d.CheckedListBox1.Items.IndexOf("VO2_2"), True)
                                            d.CheckedListBox1.SetItemChecked(d.CheckedListBox1.Items.IndexOf("Temp"), True)
                                            d.RadCSV.Checked = asCsv
                                            d.BtnExecute.PerformClick()
                                        End Sub)
            AnswerFile(Path.Combine(WorkDir, If(asCsv, "picked.csv", "picked.exp")))
            FrmSplitALVAREL.SaveSubsetOfChannelsToolStripMenuItem.PerformClick()
        Next
        Dim back = ReadBack(Path.Combine(WorkDir, "picked.exp"))
        CollectionAssert.AreEqual({"Temp", "VO2_2"}, back.Names)
        ' VO2_2 is channel 2, so sample 99 holds 2 * 1000 + 99.
        Assert.AreEqual(2099, back.Samples(1)(99))
        Dim csv = File.ReadAllLines(Path.Combine(WorkDir, "picked.csv"))
        Assert.AreEqual("Temp,VO2_2", csv(0))
        ' Row 100 is the last sample, 99, after the header in row 0.
        Assert.AreEqual("99,2099", csv(100))
    End Sub

    <TestMethod>
    Public Sub AutoRename_GivesOldChannelNamesTheirCurrentForm()
        OpenDataFile(MakeDataFile("rename", {"a", "b", "c"}, 110, Function(c, s) s))
        ALVAREL.Units(0) = "AmbRH_1"
        ALVAREL.Units(1) = "masterfr_A"
        FrmSplitALVAREL.AutorenameChannelsPromethionStandardToolStripMenuItem.PerformClick()
        ' Only the two renamed channels change; the third name is left as it was.
        CollectionAssert.AreEqual({"EnviroRH_1", "FRSet_a", "c"}, ALVAREL.Units.Take(3).ToArray())
    End Sub

    <TestMethod>
    Public Sub RunBatch_RunsTheMacroOnEachFile()
        Dim b1 = MakeDataFile("batch1", {"a"}, 110, Function(c, s) s)
        Dim b2 = MakeDataFile("batch2", {"a"}, 120, Function(c, s) s)
        ' The if block adds "first" once, on the first file only; "ran" is added once per file.
        FrmSplitALVAREL.TxtMacro.Text = "if batch_start" & vbCrLf & "assign line first" & vbCrLf & "end if" & vbCrLf & "assign line ran"
        Macro.MacroString2 = ""
        ' Both files are given at once, each path quoted, in the file name box.
        AnswerFile($"""{b1}"" ""{b2}""")
        AnswerMessage("Yes")
        FrmSplitALVAREL.RunBatchToolStripMenuItem.PerformClick()
        ' The confirmation message lists the chosen files, one per line.
        StringAssert.Contains(Messages(0), "batch1.exp" & vbCrLf & "batch2.exp")
        Assert.AreEqual("first" & vbCrLf & "ran" & vbCrLf & "ran" & vbCrLf, Macro.MacroString2)
        Assert.AreEqual("batch2.exp", ALVAREL.FileName)
        Assert.AreEqual(120, ALVAREL.Samples)
        ' Batching is off again once the batch has finished.
        Assert.IsFalse(Macro.Batching)
    End Sub

    <TestMethod>
    Public Sub RunBatch_RefusesFilesThatAreNotExp()
        Dim b1 = MakeDataFile("batch3", {"a"}, 110, Function(c, s) s)
        Dim notes = Path.Combine(WorkDir, "notes.txt")
        File.WriteAllText(notes, "not data")
        FrmSplitALVAREL.TxtMacro.Text = "assign line ran"
        Macro.MacroString2 = ""
        AnswerFile($"""{b1}"" ""{notes}""")
        ' No step is queued for the refusal; AnswerNext closes it and keeps its text.
        FrmSplitALVAREL.RunBatchToolStripMenuItem.PerformClick()
        StringAssert.Contains(Messages.Single(), "'notes.txt' is rejected")
        Assert.AreEqual("", Macro.MacroString2)
    End Sub

    <TestMethod>
    Public Sub Spreadsheet_ChannelDataIsSavedOpenedBackAndRowsDeleted()
        ' Channel b reads 1 and a reads 11 throughout; the sheet lists a first.
        OpenDataFile(MakeDataFile("sheet", {"b", "a"}, 120, Function(c, s) c * 10 + 1))
        FrmSplitALVAREL.ChannelDataToSpreadsheetToolStripMenuItem.PerformClick()
        Dim sheet = Path.Combine(WorkDir, "sheet.csv")
        AnswerFile(sheet)
        FrmSplitALVAREL.SaveSpreadsheetToolStripMenuItem.PerformClick()
        ' The header is tab-separated even though the file is named .csv.
        Assert.AreEqual("Name" & vbTab & "Number" & vbTab & "Mean" & vbTab & "Min" & vbTab & "Max" & vbTab & "Range", File.ReadAllLines(sheet)(0))

        AnswerMessage("Yes")
        FrmSplitALVAREL.ToolStripMenuItem2.PerformClick()
        ' The clear was confirmed with Yes, so the first cell is empty.
        Assert.IsNull(FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)

        AnswerFile(sheet)
        FrmSplitALVAREL.OpenSpreadsheetToolStripMenuItem.PerformClick()
        Assert.AreEqual("a", FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)
        Assert.AreEqual("11.0000", FrmSplitALVAREL.DGV1.Rows(0).Cells(2).Value)
        Assert.AreEqual("b", FrmSplitALVAREL.DGV1.Rows(1).Cells(0).Value)
        ' The file ends with a line break; saving it again gives back just its rows.
        AnswerFile(sheet & ".txt")
        FrmSplitALVAREL.SaveSpreadsheetToolStripMenuItem.PerformClick()
        ' Writing the reopened sheet again gives a file equal to the first one, with no extra
        ' empty row from the final line break.
        Assert.AreEqual(File.ReadAllText(sheet), File.ReadAllText(sheet & ".txt"))

        ' Sets which row Delete removes: row 0, here a.
        Scratch.IntVar1 = 0
        FrmSplitALVAREL.DeleteRowToolStripMenuItem.PerformClick()
        Assert.AreEqual("b", FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)

        ' Cancelling Open keeps the sheet as it is.
        Answer("DialogForm", Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick())
        FrmSplitALVAREL.OpenSpreadsheetToolStripMenuItem.PerformClick()
        Assert.AreEqual("b", FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)
    End Sub

    <TestMethod>
    Public Sub Spreadsheet_CopiesToClipboardAndExcelAndPastesBack()
        OpenDataFile(MakeDataFile("clip", {"b", "a"}, 120, Function(c, s) c * 10 + 1))
        FrmSplitALVAREL.ChannelDataToSpreadsheetToolStripMenuItem.PerformClick()
        ' Taken before the copy, so the clipboard can be compared with the sheet as it was.
        Dim text = SpreadSheetToString()
        FrmSplitALVAREL.CopySpreadsheetToClipboardToolStripMenuItem.PerformClick()
        Assert.AreEqual(text, Clipboard.GetText())

        ' Clearing first means the columns and values after the paste can only have come from the
        ' clipboard.
        Interpret_Clear_Spreadsheet("")
        FrmSplitALVAREL.PasteScreadsheetFromClipboardToolStripMenuItem.PerformClick()
        Assert.AreEqual("Mean", FrmSplitALVAREL.DGV1.Columns(2).Name)
        Assert.AreEqual("1.0000", FrmSplitALVAREL.DGV1.Rows(1).Cells(2).Value)

        ' The Excel copy pastes through the clipboard; the visible Excel shows the cells.
        Clipboard.Clear()
        Dim shown As New StringWriter()
        Dim out = Console.Out
        ' Output is captured for the assertions below; the Finally restores the console even if
        ' the click throws.
        Console.SetOut(shown)
        Try
            FrmSplitALVAREL.CopySpreradsheetToExcelToolStripMenuItem.PerformClick()
        Finally
            Console.SetOut(out)
        End Try
        Assert.AreEqual(SpreadSheetToString(), Clipboard.GetText())
        ' No message box appeared during the copy; any that did are joined into the failure text.
        Assert.AreEqual(0, Messages.Count, String.Join(" | ", Messages))
        StringAssert.Contains(shown.ToString(), "Name" & vbTab & "Number" & vbTab & "Mean")
    End Sub

    <TestMethod>
    Public Sub Spreadsheet_OpenRefusesABinaryFile()
        ' Values of s * 1000 make file bytes that the spreadsheet reader refuses.
        Dim data = MakeDataFile("binarysheet", {"a"}, 110, Function(c, s) s * 1000)
        Interpret_Clear_Spreadsheet("")
        AnswerFile(data)
        FrmSplitALVAREL.OpenSpreadsheetToolStripMenuItem.PerformClick()
        StringAssert.StartsWith(Messages.Single(), "Binary content detected!")
        ' The sheet stays empty after the refusal.
        Assert.IsNull(FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)
    End Sub

    <TestMethod>
    Public Sub UserVariables_AreListedInAMessage()
        OpenDataFile(MakeDataFile("uservars", {"a"}, 110, Function(c, s) s))
        ALVAREL.UserVars(3) = 7
        FrmSplitALVAREL.UserVariablesToolStripMenuItem.PerformClick()
        ' Variable 3 appears in the message as "Var 3 =  7", with two spaces after the equals
        ' sign.
        StringAssert.Contains(Messages.Single(), "Var 3 =  7")
    End Sub
End Class
