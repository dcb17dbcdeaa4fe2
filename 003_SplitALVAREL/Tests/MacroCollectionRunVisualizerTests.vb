''' <summary>
''' Macros on the main form: Load / Save Macro Collection with picking a macro (combo, "?" list,
''' double-click), Run and Stop, and the Tools > Visualizer wizard. Dialogs are answered from a
''' timer inside their ShowDialog.
''' </summary>
<TestClass>
Public Class MacroCollectionRunVisualizerTests

    ''' <summary>
    ''' Answers the next modal dialogs in turn: a message box by the button of that text, a file
    ''' dialog or input box by typing the text into its name box and clicking its accept button.
    ''' The shared message box closer is paused meanwhile, as closing a box answers Cancel.
    ''' </summary>
    Private Shared Sub Answer(ParamArray answers As String())
        ' DismissTimer is the shared closer of message boxes. It is stopped so it cannot close a
        ' dialog first, since closing a dialog answers Cancel.
        Dim closer = DismissTimer
        closer.Stop()
        ' The answers are used in the order given, one for each dialog that appears.
        Dim queue As New Queue(Of String)(answers)
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                ' The topmost visible modal form is taken. FrmVisualizer is left
                                ' out so that only the dialogs it opens are answered, never the
                                ' wizard itself.
                                Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is FrmVisualizer)
                                If f Is Nothing Then Return
                                Dim a = queue.Dequeue()
                                ' Once the last answer has been taken, this timer is disposed and
                                ' the shared closer resumes, before the click is made.
                                If queue.Count = 0 Then tm.Dispose() : closer.Start()
                                ' A button whose text equals the answer is clicked directly;
                                ' otherwise the answer is treated as text to type.
                                Dim button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = a)
                                If button Is Nothing Then
                                    ' Only the form's direct child controls are searched: the
                                    ' first editable (DropDown) combo box, else the first text
                                    ' box, receives the text. First throws if the form has
                                    ' neither.
                                    f.Controls.OfType(Of ComboBox).Where(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Cast(Of Control).Concat(f.Controls.OfType(Of TextBox)).First().Text = a
                                    ' With text typed, the form's AcceptButton confirms it.
                                    button = CType(f.AcceptButton, Button)
                                End If
                                button.PerformClick()
                            End Sub
        tm.Start()
    End Sub

    Private Shared Sub LoadCollection(file As String)
        Answer(file)
        ' The menu click blocks while its dialog is shown, which is why Answer is armed first.
        FrmSplitALVAREL.LoadMacroCollectionToolStripMenuItem.PerformClick()
    End Sub

    Private Shared Sub SaveCollection(file As String)
        Answer(file)
        FrmSplitALVAREL.SaveMacroCollectionToolStripMenuItem.PerformClick()
    End Sub

    <TestMethod>
    Public Sub MacroCollection_LoadPickAndSaveGiveTheSameMacrosBack()
        Dim two = Path.Combine(WorkDir, "two.mac")
        ' A collection written with LF line ends.
        File.WriteAllText(two, "[macro 1]" & vbLf & "' doubles a" & vbLf & "active a" & vbLf & "[/macro 1]" & vbLf &
                               "[macro 2]" & vbLf & "' adds one to b" & vbLf & "active b" & vbLf & "[/macro 2]" & vbLf)
        ' Loading fills the macro number combo and shows macro 1 in TxtMacro.
        LoadCollection(two)
        Dim f = FrmSplitALVAREL
        CollectionAssert.AreEqual({"1", "2"}, f.CmbMacroNumber.Items.Cast(Of String).ToArray())
        Dim macro1 = f.TxtMacro.Text
        ' Lines stored with LF come back with CRLF in the text box.
        StringAssert.StartsWith(macro1, "[macro 1]" & vbCrLf & "' doubles a")
        ' Choosing the second entry shows macro 2, and TxtMacro.Tag takes that macro's number as
        ' text.
        f.CmbMacroNumber.SelectedIndex = 1
        StringAssert.StartsWith(f.TxtMacro.Text, "[macro 2]" & vbCrLf & "' adds one to b")
        Assert.AreEqual("2", f.TxtMacro.Tag)

        ' The "?" list shows each macro's description; a double-click on one picks it.
        f.BtnMacros.PerformClick()
        ' Each macro is shown under a "** MACRO n **" heading, followed by its comment line with
        ' the quote replaced by two leading spaces, and entries are separated by a blank line.
        Assert.AreEqual(vbCrLf & "** MACRO 1 **" & vbCrLf & "  doubles a" & vbCrLf & vbCrLf & "** MACRO 2 **" & vbCrLf & "  adds one to b" & vbCrLf, f.TxtMacros.Text)
        ' The caret is put inside macro 1's description, so the double-click resolves to macro 1.
        f.TxtMacros.SelectionStart = f.TxtMacros.Text.IndexOf("doubles")
        ' OnDoubleClick is protected, so it is invoked through reflection to raise DoubleClick as
        ' a real double-click would.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.TxtMacros, {EventArgs.Empty})
        Assert.AreEqual(macro1, f.TxtMacro.Text)
        Assert.AreEqual("1", f.TxtMacro.Tag)

        Dim saved = Path.Combine(WorkDir, "saved.mac")
        SaveCollection(saved)
        ' Macro.FileName holds just the name of the saved file, without its folder.
        Assert.AreEqual("saved.mac", Macro.FileName)
        ' The collection is emptied so the macros seen after the reload can only have come from
        ' the saved file.
        MacroCollection = ""
        LoadCollection(saved)
        CollectionAssert.AreEqual({"1", "2"}, f.CmbMacroNumber.Items.Cast(Of String).ToArray())
        Assert.AreEqual(macro1, f.TxtMacro.Text)
    End Sub

    <TestMethod>
    Public Sub SaveOfLooseText_IsWrappedAsMacro1ThatLoadsBackAndRuns_NoTextIsRefused()
        OpenDataFile(MakeDataFile("loose", {"a"}, 10, Function(c, s) s))
        Dim f = FrmSplitALVAREL
        MacroCollection = ""
        f.TxtMacro.Text = ""
        LastMessage = ""
        ' With no macro text and an empty collection, Save only shows a message, which is why no
        ' Answer is armed here.
        f.SaveMacroCollectionToolStripMenuItem.PerformClick()
        ' No file dialog is shown.
        Assert.AreEqual("No macro to save!", LastMessage)
        Assert.AreEqual("", MacroCollection)

        Dim loose = Path.Combine(WorkDir, "loose.mac")
        ' This text has no [macro n] tags.
        f.TxtMacro.Text = "active a" & vbCrLf & "transform linear slope 2 intercept 0"
        SaveCollection(loose)
        ' Loose text is saved wrapped as macro 1.
        StringAssert.StartsWith(File.ReadAllText(loose), "[macro 1]" & vbCrLf & "active a")
        LoadCollection(loose)
        CollectionAssert.AreEqual({"1"}, f.CmbMacroNumber.Items.Cast(Of String).ToArray())
        f.BtnMacroRun.PerformClick()
        ' Channel a holds the sample number, so slope 2 turns sample 9 into 18.
        Assert.AreEqual(18.0F, Channel(0)(9))
    End Sub

    <TestMethod>
    Public Sub LoadingAFileWithoutMacros_LoadsNone()
        Dim empty = Path.Combine(WorkDir, "empty.mac")
        File.WriteAllText(empty, "")
        LoadCollection(empty)
        ' An empty file loads nothing, and the label says so.
        Assert.AreEqual("No Macro Loaded", FrmSplitALVAREL.LabMacroName.Text)
        Dim untagged = Path.Combine(WorkDir, "untagged.mac")
        ' Text without any [macro n] tag gives a "not found" message and leaves both the combo box
        ' and the macro text empty.
        File.WriteAllText(untagged, "active a")
        LastMessage = ""
        LoadCollection(untagged)
        StringAssert.Contains(LastMessage, "not found")
        Assert.AreEqual(0, FrmSplitALVAREL.CmbMacroNumber.Items.Count)
        Assert.AreEqual("", FrmSplitALVAREL.TxtMacro.Text)
    End Sub

    <TestMethod>
    Public Sub RunButton_RunsTheMacroOnTheOpenData_StopCancelsALongOne()
        OpenDataFile(MakeDataFile("runstop", {"a"}, 10, Function(c, s) s))
        Dim f = FrmSplitALVAREL
        ' Typed lines end with LF alone.
        f.TxtMacro.Text = "active a" & vbLf & "transform linear slope 2 intercept 0"
        ' The Tag names the macro being run as number 1.
        f.TxtMacro.Tag = "1"
        ' The tab at index 1 is selected before Run is clicked.
        f.TabControl1.SelectedIndex = 1
        f.BtnMacroRun.PerformClick()
        Assert.AreEqual(18.0F, Channel(0)(9))

        ' Each pass adds one to a; Stop is clicked while the loop runs.
        f.TxtMacro.Text = "for {i} = 1 to 100000" & vbCrLf & "transform linear slope 1 intercept 1" & vbCrLf & "next {i}"
        Dim stopOn, runOn As Boolean
        ' This tick fires while the Run click is still running, since the macro loop lets messages
        ' through. It records the button states mid-run and then clicks Stop.
        Dim tm As New Timer With {.Interval = 500}
        AddHandler tm.Tick, Sub()
                                ' The timer is disposed first so it fires only once.
                                tm.Dispose()
                                stopOn = f.BtnMacroStop.Enabled
                                runOn = f.BtnMacroRun.Enabled
                                f.BtnMacroStop.PerformClick()
                            End Sub
        tm.Start()
        LastMessage = ""
        ' This call returns only when the macro has ended or been stopped.
        f.BtnMacroRun.PerformClick()
        Assert.IsTrue(stopOn)
        Assert.IsFalse(runOn)
        ' A stop partway through leaves sample 0 strictly between its start of 0 and the full
        ' 100000.
        Assert.IsTrue(Channel(0)(0) > 0 AndAlso Channel(0)(0) < 100000)
        ' The buttons are back to Run.
        Assert.AreEqual("Exited from macro", LastMessage)
        Assert.IsTrue(f.BtnMacroRun.Enabled AndAlso Not f.BtnMacroStop.Enabled)
    End Sub

    <TestMethod>
    Public Sub Visualizer_WizardWritesTheInstructionsAndRunsTheScript()
        Dim data = Path.Combine(WorkDir, "vizrun.csv")
        ' The data file has a header line only.
        File.WriteAllText(data, "time,cage1" & vbLf)
        ' The test's own daemon copies the instruction file it is given.
        Dim script = Path.Combine(WorkDir, "vizdaemon.py")
        Dim ran = Path.Combine(WorkDir, "vizdaemon.out")
        ' The script copies the instruction file it receives as its first argument to
        ' vizdaemon.out, so the test can compare it with what the wizard wrote.
        File.WriteAllText(script, "import sys, shutil" & vbLf & "shutil.copy(sys.argv[1], r'" & ran & "')" & vbLf)
        ' With both settings cleared, the wizard has to ask for the executable and the script.
        Setup.DaemonLocation = ""
        Setup.VizScriptName = ""
        ' The flag starts at True, so the final IsFalse check proves the tick really read a
        ' disabled group box.
        Dim groupsAfterCancel As Boolean = True
        Dim steps As New Timer With {.Interval = 100}
        AddHandler steps.Tick, Sub()
                                   ' The steps run only once the wizard is visible; the wizard is
                                   ' opened by the blocking menu click below.
                                   Dim v = Application.OpenForms.OfType(Of FrmVisualizer)().FirstOrDefault(Function(x) x.Visible)
                                   If v Is Nothing Then Return
                                   steps.Dispose()
                                   ' python3 stands for Python.exe: picked by hand, then the script, the data and the folder name.
                                   Answer("Yes", FindInPath("python3"))
                                   v.BtnLocateExecutable.PerformClick()
                                   Answer(script, "OK")
                                   v.BtnLocateScript.PerformClick()
                                   Answer(data)
                                   v.BtnLocateData.PerformClick()
                                   ' Cancel on the folder name sets no destination.
                                   Answer("Cancel")
                                   v.BtnDestination.PerformClick()
                                   ' After a cancelled destination, the group box stays disabled.
                                   groupsAfterCancel = v.TxtGroup.Enabled
                                   Answer("OK")
                                   v.BtnDestination.PerformClick()
                                   ' Two lines of groups become two "group =" lines in the
                                   ' instructions.
                                   v.TxtGroup.Text = "1,2" & vbCrLf & "3"
                                   v.BtnOK.PerformClick()
                               End Sub
        steps.Start()
        ' Armed before the blocking menu click, this answers OK to the first modal dialog other
        ' than the wizard, which Answer's filter leaves out.
        Answer("OK")
        FrmSplitALVAREL.VisualizerToolStripMenuItem.PerformClick()
        ' The wizard writes PromethionDaemon.txt in the application folder.
        Dim written = File.ReadAllText(Path.Combine(Setup.AppDir, "PromethionDaemon.txt"))
        ' The data folder is written with a trailing forward slash, and the destination is the
        ' data file's stem plus _vis.
        StringAssert.Contains(written, "data_folder = " & WorkDir & "/" & vbCrLf & "data_file = vizrun.csv" & vbCrLf & "destination_folder = vizrun_vis")
        StringAssert.Contains(written, "group = 1,2" & vbCrLf & "group = 3")
        ' The file copied by the script matches the written instructions, which proves the script
        ' was run on that file.
        Assert.AreEqual(written, File.ReadAllText(ran))
        Assert.IsFalse(groupsAfterCancel)
    End Sub
End Class
