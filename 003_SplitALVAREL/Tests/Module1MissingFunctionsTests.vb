''' <summary>
''' The interpreter functions of Module1.54.vb, each run as the program runs it: macro lines on a
''' small data file, the Create Criterion dialog's text, the Visualizer's OK and the import of
''' date-stamped columns.
''' </summary>
<TestClass>
Public Class Module1MissingFunctionsTests

    ''' <summary>crit holds 1 on samples 10-19 and 40-49 and 2 on 25-30; x is the sample number.</summary>
    Private Shared Sub OpenCriterionFile()
        ' The value function gets channel index c and sample s over samples 0-99: channel 1 (x)
        ' returns s, and channel 0 (crit) returns the section value. For example s = 15 gives 1, s
        ' = 27 gives 2 and s = 35 gives 0.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("criterion", {"crit", "x"}, 100,
            Function(c, s) If(c = 1, s, If((s >= 10 And s < 20) Or (s >= 40 And s < 50), 1, If(s >= 25 And s <= 30, 2, 0)))))
    End Sub

    ''' <summary>
    ''' FindInPath returning an empty string fails the test with a clear message here, rather than
    ''' later inside a daemon call.
    ''' </summary>
    Private Shared Function Python3() As String
        Dim p = FindInPath("python3")
        Assert.AreNotEqual("", p, "python3 must be on the PATH")
        Return p
    End Function

    ''' <summary>The test's own daemon script: copies the instruction file to "&lt;file&gt;.out".</summary>
    Private Shared Function DaemonScript() As String
        ' The script is rewritten on each call into WorkDir, and copying argv[1] to a ".out" file
        ' lets a test read back exactly the instructions the program wrote.
        Dim script = Path.Combine(TestSupport.WorkDir, "daemon.py")
        File.WriteAllText(script, "import sys, shutil" & vbLf & "shutil.copy(sys.argv[1], sys.argv[1] + '.out')" & vbLf)
        Return script
    End Function

    <TestMethod>
    Public Sub SelectCriterionValue_SelectsEachSectionInTurnThenClears()
        OpenCriterionFile()
        ' Clearing the selection first makes the following check depend only on this select line,
        ' not on state left by an earlier test.
        zCursor.Selected = False
        Assert.IsTrue(Interpret("select criterion_value crit 1"))
        Assert.IsTrue(zCursor.Selected)
        Assert.AreEqual(10, zCursor.FromSample)
        Assert.AreEqual(19, zCursor.ToSample)
        ' "next" moves on to the following run of value 1, which is 40-49.
        Assert.IsTrue(Interpret("select criterion_value crit 1 next"))
        Assert.AreEqual(40, zCursor.FromSample)
        Assert.AreEqual(49, zCursor.ToSample)
        ' There is no third run of value 1, so this step is expected to clear the selection.
        Interpret("select criterion_value crit 1 next")
        Assert.IsFalse(zCursor.Selected)
    End Sub

    <TestMethod>
    Public Sub ForMoreCriterionValues_RunsTheBodyOncePerSection()
        OpenCriterionFile()
        zCursor.Selected = False
        ' Each "assign line" appends its text plus CrLf to MacroString2, so it starts empty.
        Macro.MacroString2 = ""
        ' crit has one section of value 2 (25-30) and two of value 1, so the two loops run the
        ' body three times in all.
        Dim result = TestSupport.RunMacro("for more criterion_values crit 2" & vbLf & "assign line seen" & vbLf & "next criterion_value" & vbLf &
                                          "for more criterion_values crit 1" & vbLf & "assign line seen" & vbLf & "next criterion_value")
        ' A completed run is expected to return -1, while the unknown-channel test expects 0.
        Assert.AreEqual(-1, result)
        Assert.AreEqual("seen" & vbCrLf & "seen" & vbCrLf & "seen" & vbCrLf, Macro.MacroString2)
        Assert.IsFalse(zCursor.Selected)
    End Sub

    <TestMethod>
    Public Sub SelectCriterionValue_UnknownChannelCancelsTheLoop()
        OpenCriterionFile()
        Macro.MacroString2 = ""
        ' No channel is named nosuch, so the loop is cancelled, the result is 0 and the body never
        ' appends to MacroString2.
        Assert.AreEqual(0, TestSupport.RunMacro("for more criterion_values nosuch 1" & vbLf & "assign line seen" & vbLf & "next criterion_value"))
        Assert.AreEqual("", Macro.MacroString2)
    End Sub

    <TestMethod>
    Public Sub CreateCriterionDialog_TextCreatesTheCriterionChannel()
        OpenCriterionFile()
        Dim d As New DlgCreateCriterion()
        ' The source list is filled from the open file's channels.
        Assert.IsTrue(d.CmbSource.Items.Contains("x"))
        d.TxtName.Text = "high"
        d.CmbSource.Text = "x"
        d.CmbOperator.Text = ">="
        d.TxtLimit.Text = "60"
        d.TxtValue.Text = "3"
        ' Read builds a macro line from the dialog fields, and interpreting it creates "high" as 3
        ' where x >= 60 and 0 elsewhere, so sample 59 gives 0 and samples 60 and 99 give 3.
        Assert.IsTrue(Interpret(d.Read()))
        Dim high = GetChannelNumber("high")
        Assert.IsTrue(high >= 0)
        Assert.AreEqual(0, zData(high)(59))
        Assert.AreEqual(3, zData(high)(60))
        Assert.AreEqual(3, zData(high)(99))
    End Sub

    <TestMethod>
    Public Sub IntakePattern_FindsTheMealWithoutChangingTheChannel()
        ' A scale with 0.005 g of noise loses 1 g in a noisy bout at samples 300-339.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("intake", {"food_1"}, 800,
            Function(c, s) If(s < 300, 100, If(s < 340, 100 - (s - 300) / 40.0F + If(s Mod 2 = 0, 0.4F, -0.4F), 99)) + If(s Mod 2 = 0, 0.005F, -0.005F)))
        ' The samples are copied before the transform so that a changed channel would show up in
        ' the last assertion.
        Dim before = TestSupport.Channel(0)
        Assert.IsTrue(Interpret("transform intake_pattern channel food_1"))
        Assert.AreEqual(1, UDTIntake.InN)
        ' The scale drops from 100 to 99, so the single meal totals about 1 g within 0.1.
        Assert.AreEqual(1, UDTIntake.InTotal, 0.1)
        CollectionAssert.AreEqual(before, TestSupport.Channel(0))
    End Sub

    <TestMethod>
    Public Sub DaemonMacro_SavesInstructionsAndInvokesPythonFoundInPath()
        OpenCriterionFile()
        ' {python.exe} is looked for in the PATH: a python.exe there that is python3.
        Dim binDir = Path.Combine(TestSupport.WorkDir, "bin")
        Directory.CreateDirectory(binDir)
        Dim pyExe = Path.Combine(binDir, "python.exe")
        ' This shell wrapper is named python.exe and forwards all its arguments to python3, so
        ' {python.exe} resolves to it. It is written only if it is absent from WorkDir.
        If Not File.Exists(pyExe) Then File.WriteAllText(pyExe, "#!/bin/sh" & vbLf & "exec " & Python3() & " ""$@""" & vbLf)
        Process.Start("chmod", "+x " & pyExe).WaitForExit()
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        ' Putting binDir first makes this wrapper the first python.exe found on the PATH.
        Environment.SetEnvironmentVariable("PATH", binDir & Path.PathSeparator & oldPath)
        Try
            Dim instructions = Path.Combine(TestSupport.WorkDir, "instructions.txt")
            Macro.MacroString2 = ""
            ' The order matters: the executable, script and instruction path are set first, then
            ' the string is saved as the instructions and invoke runs the script on them.
            Dim result = TestSupport.RunMacro("assign daemon_executable {python.exe}" & vbLf &
                                              "assign daemon_script " & DaemonScript() & vbLf &
                                              "assign daemon_instructions " & instructions & vbLf &
                                              "assign string hello daemon" & vbLf &
                                              "save_daemon_instructions" & vbLf &
                                              "invoke")
            Assert.AreEqual(-1, result)
            ' Daemon_Executable holds the resolved full path, not the {python.exe} placeholder.
            Assert.AreEqual(pyExe, Macro.Daemon_Executable)
            Assert.AreEqual("hello daemon" & vbCrLf, File.ReadAllText(instructions & ".out"))
        Finally
            ' PATH is restored even when an assertion fails, so later tests see the original
            ' search path.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    <TestMethod>
    Public Sub Visualizer_OkWritesTheGroupsAndRunsTheScript()
        Macro.Daemon_Executable = Python3()
        Macro.Daemon_Script = DaemonScript()
        Macro.Daemon_Instructions = Path.Combine(TestSupport.WorkDir, "viz.txt")
        ' Only the file name of this path is expected in the written instructions, "run1.csv".
        Macro.Daemon_Source_Data = "C:\data\run1.csv"
        Macro.Daemon_Destination = "run1_vis"
        Dim v As New FrmVisualizer()
        v.Show()
        ' Typed lines end with LF alone.
        v.TxtGroup.Text = "1,2" & vbLf & "3, 4"
        ' DoEvents lets the form handle the text change before the click.
        Application.DoEvents()
        v.BtnOK.PerformClick()
        Dim written = File.ReadAllText(Path.Combine(TestSupport.WorkDir, "viz.txt.out"))
        StringAssert.Contains(written, "data_file = run1.csv")
        ' Each group is written on its own CrLf-ended line, and "3, 4" comes out as "3,4" without
        ' the space.
        StringAssert.Contains(written, "group = 1,2" & vbCrLf & "group = 3,4")
    End Sub

    <TestMethod>
    Public Sub MetadataToXmlWorksheet_WritesTheMacrosXmlFile()
        ' Opened by a Windows-style name, as the reader splits the folder off at the last "\".
        TestSupport.MakeDataFile("xmlname", {"a"}, 10, Function(c, s) s)
        TestSupport.OpenDataFile(TestSupport.WorkDir & "\xmlname.exp")
        ' The expected name is built from the data file name, Macro.FileName and Macro.ThisMacro.
        ' Deleting it first means only the interpreter can make the next assertion pass.
        Dim xml = Path.Combine(TestSupport.WorkDir, "xmlname_macro_" & Macro.FileName & "_" & Format(Macro.ThisMacro, "") & ".xml")
        If File.Exists(xml) Then File.Delete(xml)
        Assert.IsTrue(Interpret("assign metadata to excel_xml_worksheet"))
        Assert.IsTrue(File.Exists(xml))
    End Sub

    <TestMethod>
    Public Sub Speak_WritesTheTextToTheSpeechLog()
        ' The memory target keeps just the message text logged to "Speech", so it can be compared
        ' exactly with the spoken words.
        Dim log As New NLog.Targets.MemoryTarget("speech") With {.Layout = "${message}"}
        Dim previous = NLog.LogManager.Configuration
        Dim config As New NLog.Config.LoggingConfiguration()
        config.AddRuleForAllLevels(log, "Speech")
        NLog.LogManager.Configuration = config
        Try
            Assert.IsTrue(Interpret("speak Hello there"))
            CollectionAssert.Contains(log.Logs.ToList(), "Hello there")
        Finally
            NLog.LogManager.Configuration = previous
        End Try
    End Sub

    <TestMethod>
    Public Sub ImportDatestampedColumn_HoldsEachRowUntilTheNext()
        OpenCriterionFile()
        ' Rows at samples 20, 50 and 80 of the open data, as FrmImport1 passes them: tab-delimited,
        ' the header on line 0 and the data from line 1.
        Dim lines As New List(Of String) From {"DateTime" & vbTab & "Temp"}
        For Each row In {(20, "21.5"), (50, "22.5"), (80, "23.5")}
            ' Each timestamp is GetSampleDate of its sample, so the rows fall on samples 20, 50
            ' and 80 of the open file.
            lines.Add(Format(GetSampleDate(row.Item1), "yyyy/MM/dd HH:mm:ss") & vbTab & row.Item2)
        Next
        Assert.IsTrue(ImportChannelFromDatestamped(lines.ToArray(), 2, "Temp", 1, vbTab))
        Dim temp = GetChannelNumber("Temp")
        ' Sample 10 comes before the first row, so it stays 0. Sample 35 lies between the rows at
        ' 20 and 50 and holds 21.5, and sample 65 holds 22.5.
        Assert.AreEqual(0, zData(temp)(10))
        Assert.AreEqual(21.5, zData(temp)(35), 0.001)
        Assert.AreEqual(22.5, zData(temp)(65), 0.001)
    End Sub

    <TestMethod>
    Public Sub IgnoreMarkerErrors_LetsTheMacroGoOn()
        Macro.MacroString2 = ""
        ' The line after ignore_marker_errors still runs, and the macro completes with -1.
        Assert.AreEqual(-1, TestSupport.RunMacro("ignore_marker_errors = true" & vbLf & "assign line after"))
        Assert.AreEqual("after" & vbCrLf, Macro.MacroString2)
    End Sub

End Class
