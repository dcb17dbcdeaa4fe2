''' <summary>
''' The macro commands of files (save, save_csv, save_text, americanize, reload, minimum_version),
''' external programs (daemon_*, save_daemon_instructions, invoke), export (spreadsheet to
''' clipboard, string, Excel and XML worksheets, excel_save_exit), variables and state (assign,
''' make, let, append, use/drop_analysis, placeholders) and prompts (message, prompt, announce),
''' each run as a short macro on a small data file opened by a Windows-style name.
''' </summary>
<TestClass>
Public Class MacroFilesExportVariablesTests

    ''' <summary>Writes a data file of channels a (the sample number) and b (twice it) and opens it.</summary>
    Private Shared Sub OpenAB(name As String)
        ' Sample s of channel c holds s*(c+1), so a is 0..9 and b is 0, 2, ..., 18.
        TestSupport.MakeDataFile(name, {"a", "b"}, 10, Function(c, s) s * (c + 1))
        ' The data file is opened through a backslash path.
        TestSupport.OpenDataFile(TestSupport.WorkDir & "\" & name & ".exp")
        ' MacroString2 collects the text that "assign line" and "assign string" add, so it is
        ' cleared for each test.
        Macro.MacroString2 = ""
    End Sub

    ''' <summary>
    ''' Answers the next message box with the button of that text and returns its message, as
    ''' the shared closer answers Cancel; the closer is paused until then.
    ''' </summary>
    Private Shared Function AnswerMessageBox(button As String) As Func(Of String)
        Dim closer = DismissTimer
        ' The shared closer is paused, because it would answer Cancel by closing the box.
        closer.Stop()
        Dim text As String = Nothing
        Dim tm As New Timer With {.Interval = 20}
        AddHandler tm.Tick, Sub()
                                ' Message boxes are found by the type name MessageBoxForm.
                                Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm")
                                If f Is Nothing Then Return
                                tm.Dispose()
                                ' The closer resumes before the click, so later boxes are handled
                                ' as usual again.
                                closer.Start()
                                ' The message is read before the click closes the box.
                                text = MessageText(f)
                                f.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
                            End Sub
        tm.Start()
        ' A function is returned because the text is set only later, by the tick; it is read by
        ' calling it after the macro has run.
        Return Function() text
    End Function

    <TestMethod>
    Public Sub Files_SaveReloadCsvTextAndAmericanize()
        OpenAB("files")
        ' RunMacro returns -1 when the macro reaches its end, and 0 when a command stops it.
        Dim result = TestSupport.RunMacro("minimum_version 1.0" & vbLf &
                                          "assign string 1,5;2,5" & vbLf &
                                          "americanize string" & vbLf &
                                          "save_csv suffix _us" & vbLf &
                                          "save_text" & vbLf &
                                          "assign channel a 7" & vbLf &
                                          "save suffix _m revert" & vbLf &
                                          "reload original")
        Assert.AreEqual(-1, result)
        ' americanize turns "1,5;2,5" into "1.5,2.5". save_csv with suffix _us writes
        ' files_us.csv, save_text writes files.txt, and both hold that string.
        Assert.AreEqual("1.5,2.5" & vbCrLf, File.ReadAllText(Path.Combine(TestSupport.WorkDir, "files_us.csv")))
        Assert.AreEqual("1.5,2.5" & vbCrLf, File.ReadAllText(Path.Combine(TestSupport.WorkDir, "files.txt")))
        ' "original" read files.exp back; "processed" reads the saved files_m.exp.
        Assert.AreEqual(3, TestSupport.Channel(0)(3))
        Assert.AreEqual(-1, TestSupport.RunMacro("reload processed"))
        ' The saved copy files_m.exp kept a at 7 on all 10 samples.
        Assert.AreEqual("files_m.exp", ALVAREL.FileName)
        CollectionAssert.AreEqual(Enumerable.Repeat(7.0F, 10).ToArray(), TestSupport.Channel(0))
    End Sub

    <TestMethod>
    Public Sub Save_PathOptionWritesThere_AMissingFolderStopsTheMacro()
        OpenAB("saveto")
        Dim folder = Path.Combine(TestSupport.WorkDir, "out")
        Directory.CreateDirectory(folder)
        ' With revert the loaded file keeps its own folder and name: the next save_csv goes beside
        ' it, and "reload original" rereads it.
        Assert.AreEqual(-1, TestSupport.RunMacro("save suffix _m revert path " & TestSupport.WorkDir & "\out" & vbLf & "save_csv suffix _next" & vbLf & "reload original"))
        Assert.IsTrue(File.Exists(Path.Combine(folder, "saveto_m.exp")))
        Assert.IsTrue(File.Exists(Path.Combine(TestSupport.WorkDir, "saveto_next.csv")))
        ' After the save with revert, the loaded file name is still saveto.exp.
        Assert.AreEqual("saveto.exp", ALVAREL.FileName)
        ' Without revert, only the written file in the out folder is checked.
        Assert.AreEqual(-1, TestSupport.RunMacro("save suffix _c path " & TestSupport.WorkDir & "\out"))
        Assert.IsTrue(File.Exists(Path.Combine(folder, "saveto_c.exp")))
        ' A save to a missing folder returns 0, and the following "assign line" never adds its
        ' text.
        Assert.AreEqual(0, TestSupport.RunMacro("save path " & TestSupport.WorkDir & "\nosuch" & vbLf & "assign line after"))
        Assert.AreEqual("", Macro.MacroString2)
    End Sub

    <TestMethod>
    Public Sub MinimumVersion_AboveTheProgramsStopsTheMacro()
        Macro.MacroString2 = ""
        ' The "= 99" form is read as the version; a minimum above the program's version stops the
        ' macro before the next line.
        Assert.AreEqual(0, TestSupport.RunMacro("minimum_version = 99" & vbLf & "assign line after"))
        Assert.AreEqual("", Macro.MacroString2)
    End Sub

    <TestMethod>
    Public Sub Daemon_ExecutableByPathScriptByWindowsNameInstructionsInAppData()
        Macro.MacroString2 = ""
        ' The script upper-cases the instruction file into "<file>.out"; its name has a space and
        ' is given with a backslash, the instruction file by a bare name.
        File.WriteAllText(Path.Combine(TestSupport.WorkDir, "up case.py"),
                          "import sys" & vbLf & "open(sys.argv[1] + '.out', 'w').write(open(sys.argv[1]).read().upper())" & vbLf)
        ' FindInPath gives the path of the python3 executable.
        Dim python3 = FindInPath("python3")
        Dim result = TestSupport.RunMacro("assign daemon_executable " & python3 & vbLf &
                                          "assign daemon_script " & TestSupport.WorkDir & "\up case.py" & vbLf &
                                          "assign string hello daemon" & vbLf &
                                          "save_daemon_instructions job28.txt" & vbLf &
                                          "invoke_daemon")
        Assert.AreEqual(-1, result)
        Assert.AreEqual(python3, Macro.Daemon_Executable)
        ' A bare instruction file name is placed in Setup.AppDir.
        Assert.AreEqual(Path.Combine(Setup.AppDir, "job28.txt"), Macro.Daemon_Instructions)
        ' The script wrote the instructions in upper case; TrimEnd drops the trailing line break.
        Assert.AreEqual("HELLO DAEMON", File.ReadAllText(Macro.Daemon_Instructions & ".out").TrimEnd())
        ' The files are deleted because they sit in AppDir, not in WorkDir.
        File.Delete(Macro.Daemon_Instructions) : File.Delete(Macro.Daemon_Instructions & ".out")
    End Sub

    <TestMethod>
    Public Sub Daemon_MissingExecutableOrFailingScriptStopsTheMacro()
        Macro.Daemon_Executable = FindInPath("python3")
        ' A missing executable stops the macro and keeps the previous Daemon_Executable value.
        Assert.AreEqual(0, TestSupport.RunMacro("assign daemon_executable /no/such/python"))
        Assert.AreEqual(FindInPath("python3"), Macro.Daemon_Executable)
        Dim script = Path.Combine(TestSupport.WorkDir, "fails.py")
        ' This script ends with exit code 3.
        File.WriteAllText(script, "import sys" & vbLf & "sys.exit(3)" & vbLf)
        Macro.MacroString2 = ""
        ' invoke with the failing script stops the macro, so the line after it never runs.
        Assert.AreEqual(0, TestSupport.RunMacro("assign daemon_script " & script & vbLf & "invoke" & vbLf & "assign line after"))
        Assert.AreEqual("", Macro.MacroString2)
    End Sub

    <TestMethod>
    Public Sub Export_SpreadsheetToClipboardStringExcelAndXmlWorksheets()
        OpenAB("export")
        ' XMLname gives the worksheet file's name; an old copy is deleted so the checks below read
        ' only what this run writes.
        Dim xml = Path.Combine(TestSupport.WorkDir, XMLname())
        If File.Exists(xml) Then File.Delete(xml)
        Dim result = TestSupport.RunMacro("delete spreadsheet" & vbLf &
                                          "assign string name,value" & vbLf &
                                          "assign string x,1.5" & vbLf &
                                          "assign string R&D,2" & vbLf &
                                          "assign string to spreadsheet" & vbLf &
                                          "assign spreadsheet to clipboard" & vbLf &
                                          "assign spreadsheet to excel" & vbLf &
                                          "assign spreadsheet to excel_worksheet Results" & vbLf &
                                          "assign excel_save_exit" & vbLf &
                                          "assign spreadsheet to excel_xml_worksheet Q&A" & vbLf &
                                          "assign spreadsheet to string")
        Assert.AreEqual(-1, result)
        ' The first string line, "name,value", becomes the header, so grid row 0 holds x and 1.5.
        Assert.AreEqual("x", FrmSplitALVAREL.DGV1.Rows(0).Cells(0).Value)
        Assert.AreEqual("1.5", FrmSplitALVAREL.DGV1.Rows(0).Cells(1).Value)
        ' The string export is tab separated with CRLF line ends and begins with the header.
        StringAssert.StartsWith(Macro.MacroString2, "name" & vbTab & "value" & vbCrLf & "x" & vbTab & "1.5" & vbCrLf)
        ' The clipboard text equals the string export.
        Assert.AreEqual(Macro.MacroString2, Clipboard.GetText())
        ' The Excel workbook is saved as "<data file>_analysis_<date>.xlsx" in the data folder.
        Dim book = Directory.GetFiles(TestSupport.WorkDir, "export_analysis_*.xlsx").Single()
        ' The first three lines of the book are the sheet name followed by the tab-separated rows.
        CollectionAssert.AreEqual({"Results", "name" & vbTab & "value", "x" & vbTab & "1.5"}, File.ReadAllLines(book).Take(3).ToArray())
        Dim sheet = File.ReadAllText(xml)
        ' Names and text are escaped, so the workbook reads as XML.
        StringAssert.Contains(sheet, "<ss:Worksheet ss:Name=""Q&amp;A"">")
        StringAssert.Contains(sheet, "<ss:Data ss:Type=""Number"">1.5</ss:Data>")
        ' After parsing, R&D comes back as plain text.
        Assert.IsTrue(System.Xml.Linq.XDocument.Parse(sheet).Descendants().Any(Function(e) e.Value = "R&D"))
        ' A workbook held open elsewhere is reported, and the macro stops.
        Dim message = AnswerMessageBox("OK")
        ' FileShare.None holds the file exclusively, so the export cannot write to it while this
        ' block lasts.
        Using held As New FileStream(xml, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Assert.AreEqual(0, TestSupport.RunMacro("assign spreadsheet to excel_xml_worksheet Sheet10"))
        End Using
        ' The message is read only after the run, once the tick has captured it.
        StringAssert.Contains(message(), "open in another")
    End Sub

    <TestMethod>
    Public Sub Export_EmptySpreadsheetGivesANotice_WithoutToIsRefused()
        Assert.IsTrue(Interpret("delete spreadsheet"))
        Assert.IsTrue(Interpret("assign spreadsheet to string"))
        ' An empty spreadsheet exported to a string gives the text "No data available".
        Assert.AreEqual("No data available", Macro.MacroString2)
        ' Without "to" the command is refused, and so are "assign metadata" and a bare "assign".
        Assert.IsFalse(Interpret("assign spreadsheet string"))
        Assert.IsFalse(Interpret("assign metadata"))
        Assert.IsFalse(Interpret("assign"))
    End Sub

    <TestMethod>
    Public Sub Variables_AssignMakeLetAppendAnalysisAndPlaceholders()
        OpenAB("vars")
        ReDim Macro.Analysis(100)   ' as Run does
        Dim result = TestSupport.RunMacro("assign user_variable 3 2.5" & vbLf &
                                          "assign constant_alias 3 speed" & vbLf &
                                          "assign channel b speed" & vbLf &
                                          "make user_variable 2 {samples}" & vbLf &
                                          "active a" & vbLf &
                                          "select data from 2 to 5" & vbLf &
                                          "assign selected 9" & vbLf &
                                          "assign macro_string hello" & vbLf &
                                          "append macro_string + world" & vbLf &
                                          "assign string out {data_folder}" & vbLf &
                                          "use_analysis rq" & vbLf &
                                          "use_analysis meals" & vbLf &
                                          "drop_analysis MEALS" & vbLf &
                                          "let title a = speed_1")
        Assert.AreEqual(-1, result)
        ' User variable 3 holds 2.5.
        Assert.AreEqual(2.5F, ALVAREL.UserVars(3))
        ' The alias is kept as the line "k3=speed".
        Assert.AreEqual("k3=speed" & vbCrLf, ALVAREL.UserVarNames)
        ' The alias speed is expanded to 2.5, and every sample of channel b takes that value.
        CollectionAssert.AreEqual(Enumerable.Repeat(2.5F, 10).ToArray(), TestSupport.Channel(1))
        ' {samples} is expanded to the sample count, 10.
        Assert.AreEqual(10.0F, ALVAREL.UserVars(2))
        ' "let title a" renames channel a, whose name is Units(0).
        Assert.AreEqual("speed_1", ALVAREL.Units(0))
        ' Samples 2 through 5 of a, ends included, were selected and set to 9.
        CollectionAssert.AreEqual({0F, 1, 9, 9, 9, 9, 6, 7, 8, 9}, TestSupport.Channel(0))
        ' append adds the text after "+" and a trailing space.
        Assert.AreEqual("hello world ", Macro.MacroString)
        ' The text after "out" and two spaces is the data folder, ALVAREL.PathName.
        Assert.AreEqual("out  " & ALVAREL.PathName & vbCrLf, Macro.MacroString2)
        CollectionAssert.Contains(Macro.Analysis, "rq")
        ' drop_analysis MEALS removed "meals" even though the case differs.
        CollectionAssert.DoesNotContain(Macro.Analysis, "meals")
    End Sub

    <TestMethod>
    Public Sub Variables_OutOfRangeIndexOrUnknownChannelStopsTheMacro()
        OpenAB("varerr")
        ' Each of these lines is refused and returns 0: user variable 51, an unknown channel, and
        ' alias number 0.
        Assert.AreEqual(0, TestSupport.RunMacro("assign user_variable 51 1"))
        Assert.AreEqual(0, TestSupport.RunMacro("assign channel nosuch 1"))
        Assert.AreEqual(0, TestSupport.RunMacro("assign constant_alias 0 speed"))
    End Sub

    <TestMethod>
    Public Sub Prompts_MessageShowsTheTextAndAnnounceSpeaksIt()
        OpenAB("prompts")
        ' The memory target keeps each message text, and the rule below routes the Speech logger
        ' to it.
        Dim log As New NLog.Targets.MemoryTarget("speech") With {.Layout = "${message}"}
        ' The previous configuration is put back in Finally so other tests keep their logging.
        Dim previous = NLog.LogManager.Configuration
        Dim config As New NLog.Config.LoggingConfiguration()
        config.AddRuleForAllLevels(log, "Speech")
        NLog.LogManager.Configuration = config
        Try
            ' The answer is armed before the run, because message blocks in its box.
            Dim shown = AnswerMessageBox("OK")
            ' In the message text, \n becomes a line break, and {channels} becomes 2.
            Dim result = TestSupport.RunMacro("message Two lines\nof {channels} channels" & vbLf &
                                              "announce {channels} channels" & vbLf &
                                              "assign line after")
            Assert.AreEqual(-1, result)
            ' A placeholder lower-cases the whole text.
            Assert.AreEqual("two lines" & vbNewLine & "of 2 channels", shown())
            ' announce logs the spoken text to the Speech logger.
            CollectionAssert.Contains(log.Logs.ToList(), "2 channels")
            ' The line after the prompts still runs.
            Assert.AreEqual("after" & vbCrLf, Macro.MacroString2)
        Finally
            NLog.LogManager.Configuration = previous
        End Try
    End Sub

    <TestMethod>
    Public Sub Prompts_CancelStopsTheMacro_BatchingSkipsThePrompt()
        Macro.MacroString2 = ""
        ' With the shared closer answering Cancel, prompt stops the macro, so the line after it is
        ' never run.
        Assert.AreEqual(0, TestSupport.RunMacro("prompt" & vbLf & "assign line after"))
        Assert.AreEqual("", Macro.MacroString2)
        ' While Batching is on, msgbox is skipped and the macro goes on. The flag is reset in
        ' Finally so later tests show their prompts.
        Macro.Batching = True
        Try
            Assert.AreEqual(-1, TestSupport.RunMacro("msgbox not while batching" & vbLf & "assign line after"))
            Assert.AreEqual("after" & vbCrLf, Macro.MacroString2)
        Finally
            Macro.Batching = False
        End Try
    End Sub
End Class
