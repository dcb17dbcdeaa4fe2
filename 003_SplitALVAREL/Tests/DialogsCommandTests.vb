''' <summary>
''' The graph command dialogs build macro text from their controls; each test sets the controls
''' as a user would, runs Read()'s text through Interpret and checks the data it changes.
''' </summary>
<TestClass>
Public Class DialogsCommandTests

    ''' <summary>Every line of the text must be accepted by Interpret.</summary>
    Private Shared Sub Run(text As String)
        For Each line In Split(text, vbCrLf)
            Assert.IsTrue(Interpret(line), line)
        Next
    End Sub

    <TestMethod>
    Public Sub CorrectionDialogs_RemoveDriftStepsAndDifferentiate()
        ' o2 drifts 0.01 per sample; valve marks the baseline sections, 20 samples every 100.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("corrections", {"o2", "valve", "ramp", "step"}, 1000,
            Function(c, s) Choose(c + 1, 20 + 0.01F * s, If(s Mod 100 < 20, 1, 0), 3 * s, If(s < 500, 0, 100))))

        ALVAREL.Active = 0
        Dim drift As New DlgDrift()
        Assert.IsTrue(drift.CmbCriterion.Items.Contains("valve"))
        drift.CmbCriterion.Text = "valve"
        Run(drift.Read())
        Assert.AreEqual(0, zData(0)(500), 0.05)

        ALVAREL.Active = 3
        drift = New DlgDrift()
        drift.RadDestep.Checked = True
        drift.TxtMaxStep.Text = "10"
        Run(drift.Read())
        Assert.AreEqual(0, zData(3)(999), 0.001)

        ALVAREL.Active = 2
        Dim sg As New DlgSavGol()
        sg.TxtWindow.Text = "7"
        sg.RadDiff.Checked = True
        Run(sg.Read())
        Assert.AreEqual(3, zData(2)(500), 0.01)
    End Sub

    <TestMethod>
    Public Sub SectionDialogs_EqualizeAndCreateInterpolatedChannel()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("sections", {"a", "b", "c", "valve"}, 1000,
            Function(c, s) Choose(c + 1, 4, 6, s, If(s Mod 100 < 20, 1, 0))))

        ALVAREL.Active = 0
        Dim eq As New DlgEqualize()
        eq.CmbChannel2.Text = "b"
        eq.CmbCriterion.Text = "valve"
        Run(eq.Read())
        Assert.AreEqual(5, zData(0)(500), 0.001)
        Assert.AreEqual(5, zData(1)(500), 0.001)

        ' The source's section means lie on its ramp, so the new channel follows the ramp.
        ALVAREL.Active = 2
        Dim ip As New DlgInterpolateData()
        ip.CmbCriterion.Text = "valve"
        Run(ip.Read())
        Dim dest = GetChannelNumber("interp_c")
        Assert.IsTrue(dest > 3)
        Assert.AreEqual(500, zData(dest)(500), 0.01)
        ' Without a selection the middle of each section is taken, as the dialog's default.
        zData(dest)(500) = 0
        Run("create interpolated_channel source_channel c destination_channel interp_c value_channel valve = 1 percent 50")
        Assert.AreEqual(500, zData(dest)(500), 0.01)
        ' Valve samples that differ from 1 only by float noise still belong to their section.
        For s = 1 To 999 Step 2
            If zData(3)(s) = 1 Then zData(3)(s) = 1.0000001F
        Next
        zData(dest)(500) = 0
        Run("create interpolated_channel source_channel c destination_channel interp_c value_channel valve = 1 percent 50")
        Assert.AreEqual(500, zData(dest)(500), 0.01)
    End Sub

    <TestMethod>
    Public Sub IntakeAndMassDialogs_ProcessScaleAndMassChannels()
        ' fooda_1 loses 1 g in a noisy bout at 400..459; bodymass_1 reads 30 g while the animal
        ' sits on the scale at 300..499.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("intake", {"fooda_1", "bodymass_1", "xpos_1"}, 1000,
            Function(c, s)
                Dim noise As Single = If(s Mod 2 = 0, 0.001F, -0.001F)
                Dim food As Single = If(s < 400, 100, If(s < 460, 100 - (s - 400) / 60.0F + 300 * noise, 99)) + noise
                Return Choose(c + 1, food, If(s >= 300 And s < 500, 30, 0), s Mod 7)
            End Function))

        Dim intake As New DlgIntake()
        intake.CmbChannel.Text = "fooda_1"
        intake.TxtMinEvent.Text = "10"
        Run(intake.Read())
        Assert.AreEqual(10, UDTIntake.MinInSec, 0.001)
        Assert.AreEqual(0, zData(0)(100), 0.001)
        Assert.AreEqual(1, zData(0)(999), 0.1)

        Dim mass As New DlgIntermittentMass()
        mass.CmbChannel.Text = "bodymass_1"
        mass.TxtMinMass.Text = "10"
        mass.TxtMaxMass.Text = "100"
        Run(mass.Read())
        Assert.AreEqual(30, zData(1)(0), 0.001)
        Assert.AreEqual(30, zData(1)(999), 0.001)

        ALVAREL.Remarks = "Recorded by Promethion Live"
        Dim etho As New DlgEthoscan()
        Assert.AreEqual("1", etho.CmbAnimal.Text)
        etho.CmbDestination.Text = "string"
        Run(etho.Read())
        StringAssert.StartsWith(Macro.MacroString2, "EthoScan: Data for cage 1")
    End Sub

    <TestMethod>
    Public Sub MarkerSelectionAndWriteDialogs_SelectBetweenMarkersAndWriteItsStart()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("markers", {"v"}, 1000, Function(c, s) 2 * s,
            {(200, "A"c), (600, "B"c)}))
        ALVAREL.Active = 0
        zCursor.Selected = False

        Dim sel As New DlgMarkerSelection()
        Assert.AreEqual("A", sel.CmbMarker1.Text)
        Assert.AreEqual("B", sel.CmbMarker2.Text)
        Run(sel.Read())
        Assert.IsTrue(zCursor.Selected)
        Assert.AreEqual(200, zCursor.FromSample)
        Assert.AreEqual(600, zCursor.ToSample)

        Dim w As New DlgWrite()
        w.TxtTitle.Text = "Start"
        w.CmbSource.Text = "file_data"
        w.CmbItem.Text = "selected_data_start"
        w.CmbDestination.Text = "user_constant"
        w.TxtKNum.Text = "3"
        Run(w.Read())
        Assert.AreEqual(400, ALVAREL.UserVars(3), 0.001)
    End Sub

End Class
