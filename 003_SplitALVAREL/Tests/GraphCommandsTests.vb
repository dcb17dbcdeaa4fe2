''' <summary>
''' The graph's live commands: View > Graph &amp; Analyze binds the ModGraphCommands functions to the
''' Graph's menus (BindLiveMacros, MacroExec.ReadFunction), and the command texts they build are
''' accepted by Interpret and change the data.
''' </summary>
<TestClass>
Public Class GraphCommandsTests

    ''' <summary>Answers the next DlgSimpleInput with text and OK from a timer tick inside its ShowDialog.</summary>
    Private Shared Sub AnswerSimpleInput(text As String)
        ' The Tick handler runs inside the message loop of the dialog's ShowDialog, so this timer
        ' has to be started before the click that opens the dialog, because that click does not
        ' return until the dialog is closed.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Until a DlgSimpleInput form is open, each tick returns without
                               ' doing anything, so the timer keeps polling every 100 ms.
                               Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = "DlgSimpleInput")
                               If f Is Nothing Then Return
                               ' The timer is disposed as soon as the dialog is found, so it
                               ' answers exactly one dialog and cannot touch a later one.
                               t.Dispose()
                               ' Find searches nested controls as well, and indexing the result
                               ' throws if the form has no TextBox1.
                               f.Controls.Find("TextBox1", True)(0).Text = text
                               ' Setting DialogResult on a modal form closes it, so its ShowDialog
                               ' returns OK with the text just typed.
                               f.DialogResult = DialogResult.OK
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Only the first expected.Length samples are compared, so the actual channel may be longer;
    ''' each sample may differ by up to 0.001.
    ''' </summary>
    Private Shared Sub AssertChannel(expected As Single(), actual As Single(), what As String)
        For s = 0 To expected.Length - 1
            Assert.AreEqual(expected(s), actual(s), 0.001, what & " sample " & s)
        Next
    End Sub

    <TestMethod>
    Public Sub GraphMenus_TransformAndToolsCommandsRunAndRecord()
        ' Sample s of channel c holds c*100+s, so Alpha runs 0..49 and Beta runs 100..149.
        OpenDataFile(MakeDataFile("graphmenus", {"Alpha", "Beta"}, 50, Function(c, s) c * 100 + s))
        Assert.IsTrue(Interpret("active channel Alpha"))
        FrmSplitALVAREL.GraphToolStripMenuItem.PerformClick()

        ' Recording is switched on only around the Flip click, so the macro text receives just
        ' that one recorded command.
        FrmSplitALVAREL.ChkRecMacro.Checked = True
        Item(Graph, "Transform.Common.Flip").PerformClick()
        FrmSplitALVAREL.ChkRecMacro.Checked = False
        ' Flip maps each sample s to -s, which is the linear transform with slope -1 and intercept
        ' 0 that is checked in the recorded text below.
        AssertChannel(Enumerable.Range(0, 50).Select(Function(s) CSng(-s)).ToArray(), Channel(0), "Flip")
        StringAssert.Contains(FrmSplitALVAREL.TxtMacro.Text, "'RecordMacroCommand: " & vbCrLf & "transform linear all_samples slope -1 intercept 0")

        ' The answer is armed before the click because the menu item's handler blocks in the name
        ' dialog; the new channel is named Gamma.
        AnswerSimpleInput("Gamma")
        Item(Graph, "Tools.Create.New Channel").PerformClick()
        ' The two original channels plus the new one make three.
        Assert.AreEqual(3, ALVAREL.Channels)
        Assert.IsTrue(GetChannelNumber("Gamma") >= 0)
        Graph.Close()
    End Sub

    <TestMethod>
    Public Sub TransformCommands_SpanExponentialReciprocalCenterSumsAndRemoveMode()
        Dim input = {-1.0F, -1.0F, 4.0F, 2.0F}
        OpenDataFile(MakeDataFile("graphtransforms", {"X"}, 4, Function(c, s) input(s)))
        Assert.IsTrue(Interpret("active channel X"))
        Dim e = CSng(Math.E)
        ' The values are worked from the input -1, -1, 4, 2: Linear spans the minimum to 0 and the
        ' maximum to 1, so 2 becomes (2+1)/5 = 0.6; Center subtracts the mean (4/4 = 1); Sum gives
        ' running totals and AbsoluteSum gives running totals of the absolute values; Remove Mode
        ' subtracts -1.
        Dim expected As New Dictionary(Of String, Single()) From {
            {"TransformLinear", {0, 0, 1, 0.6}},
            {"TransformExponentialTenTo", {0.1, 0.1, 10000, 100}},
            {"TransformExponentialETo", {1 / e, 1 / e, e ^ 4, e ^ 2}},
            {"TransformExponential2To", {0.5, 0.5, 16, 4}},
            {"TransformReciprocal", {-1, -1, 0.25, 0.5}},
            {"TransformCommonCenter", {-2, -2, 3, 1}},
            {"TransformSum", {-1, -2, 2, 4}},
            {"TransformAbsoluteSum", {1, 2, 6, 8}},
            {"TransformAdvancedRemoveMode", {0, 0, 5, 3}}}
        For Each kv In expected
            ' Each transform changes the channel in place, so the four input values are copied
            ' back into zData(0) before every command; without this the transforms would pile on
            ' one another.
            input.CopyTo(zData(0), 0)
            ' Remove Mode asks for the SD multiplier: bins 0.1 SD wide make -1 the mode.
            If kv.Key = "TransformAdvancedRemoveMode" Then AnswerSimpleInput("0.1")
            ' ReadFunction gives the command text bound to that name, and Interpret returns True
            ' only when it accepts the command.
            Assert.IsTrue(Interpret(Macro.MacroExec.ReadFunction(kv.Key)), kv.Key)
            AssertChannel(kv.Value, Channel(0), kv.Key)
        Next
    End Sub

    <TestMethod>
    Public Sub ConvertCommands_CelsiusToSaturationKpaAndBack()
        ' The Temp channel holds 0 and 20, read as degrees C.
        OpenDataFile(MakeDataFile("graphconvert", {"Temp"}, 2, Function(c, s) 20 * s))
        Assert.IsTrue(Interpret("active channel Temp"))
        ' The values at 0 and 20 degrees C are the expected saturation pressures in kPa, 0.6108
        ' and 2.3381.
        Assert.IsTrue(Interpret(Macro.MacroExec.ReadFunction("TransformConversionsCtokPa")))
        AssertChannel({0.6108, 2.3381}, Channel(0), "kPa")
        ' The reverse conversion has to bring both samples back to 0 and 20 within the 0.001
        ' tolerance.
        Assert.IsTrue(Interpret(Macro.MacroExec.ReadFunction("TransformConversionskPaToC")))
        AssertChannel({0, 20}, Channel(0), "deg C")
    End Sub

    <TestMethod>
    Public Sub DeleteMarkersCommands_RemoveEveryMarker()
        ' The file carries marker A at sample 2 and marker B at sample 5, and the same file serves
        ' both command names.
        Dim file = MakeDataFile("graphmarkers", {"Sig"}, 10, Function(c, s) s, {(2, "A"c), (5, "B"c)})
        For Each name In {"ToolsDeleteMarkers", "ToolsMarkersDelete"}
            ' The file is reopened on each pass because the previous pass deleted every marker.
            OpenDataFile(file)
            Assert.AreEqual(2, ALVAREL.Markers)
            Assert.IsTrue(Interpret(Macro.MacroExec.ReadFunction(name)), name)
            Assert.AreEqual(0, ALVAREL.Markers, name)
        Next
    End Sub
End Class
