''' <summary>
''' The marker, interpolate/extract and contiguous/mask/equalize dialogs of the graph's Tools
''' menu: each dialog is opened on a data file, its controls are set, and the text Read() gives
''' must be accepted by Interpret and change the markers, data or spreadsheet.
''' </summary>
<TestClass>
Public Class DialogsMarkerTests

    Private Shared Function HasMarker(sample As Integer, key As Char) As Boolean
        Return Markers.Contains(sample + AscW(key) * 1000000)
    End Function

    <TestMethod>
    Public Sub MarkerDialogs_PlaceDataEventTimeAndCircadianMarkers()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgmarkers", {"Sig"}, 300, Function(ch, s) If(s >= 100 AndAlso s < 120, 50.0F, 0.0F)))
        Assert.IsTrue(Interpret("active channel Sig"))

        Dim p As New DlgPlaceDataMarker()
        p.Show()
        p.TxtValue.Text = "10"
        p.CmbMarker.Text = "P"
        Assert.IsTrue(Interpret(p.Read()))
        p.Close()
        Assert.IsTrue(HasMarker(100, "P"c))

        ' The event starts two samples before the first sample above 10 and ends three after
        ' the last one.
        Dim ev As New DlgEventMarkers()
        ev.Show()
        ev.TxtThreshold.Text = "10"
        ev.TxtFalseSec.Text = "5"
        ev.CmbStartMarker.Text = "S"
        ev.CmbEndMarker.Text = "E"
        Assert.IsTrue(Interpret(ev.Read()))
        ev.Close()
        Assert.IsTrue(HasMarker(98, "S"c) AndAlso HasMarker(123, "E"c))

        Dim minute As String = Format(GetSampleDate(200), "HH:mm")
        Dim t As New DlgTimeMarker()
        t.Show()
        t.TxtTime.Text = minute
        t.CmbMarker.Text = "T"
        Assert.IsTrue(Interpret(t.Read()))
        t.Close()
        Dim placed = Markers.Where(Function(m) m \ 1000000 = AscW("T"c)).Select(Function(m) m Mod 1000000).ToList()
        Assert.AreEqual(1, placed.Count)
        Assert.IsTrue(placed(0) <= 200 AndAlso Format(GetSampleDate(placed(0)), "HH:mm") = minute)

        ' A one-hour light phase starting at sample 150: dark marker at the start and the end,
        ' light marker where the phase begins.
        Dim c As New DlgCircadian()
        c.Show()
        c.TxtStart.Text = Format(GetSampleDate(150), "HH:mm:ss")
        c.TxtHours.Text = "1"
        Assert.IsTrue(Interpret(c.Read()))
        c.Close()
        Assert.IsTrue(HasMarker(0, "Y"c) AndAlso HasMarker(150, "X"c) AndAlso HasMarker(299, "Y"c))
    End Sub

    <TestMethod>
    Public Sub InterpolateAndExtractDialogs_BridgeCriterionRunAndWriteColumns()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgextract", {"Sig", "Crit", "Val"}, 300,
            Function(ch, s)
                Dim crit As Single = If(s >= 100 AndAlso s < 110, 1.0F, If(s >= 200 AndAlso s < 210, 2.0F, 0.0F))
                Select Case ch
                    Case 0 : Return If(crit = 1, 1000.0F, CSng(s))
                    Case 1 : Return crit
                    Case Else : Return If(crit = 2, 20.0F, 7.0F)
                End Select
            End Function))

        Dim x As New DlgExtractData()
        x.Show()
        Assert.IsTrue(x.CmbCriterion.Items.Contains("Crit"))
        x.CmbSource.Text = "Val"
        x.CmbCriterion.Text = "Crit"
        x.TxtFrom.Text = "2"
        x.TxtTo.Text = "2"
        Assert.IsTrue(Interpret(x.Read()))
        x.Close()
        ' One column named after the source and the criterion value, holding the mean of Val in
        ' each section where Crit is 2.
        Dim col = FrmSplitALVAREL.DGV1.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Name = "Val_2").Index
        Assert.AreEqual("20", FrmSplitALVAREL.DGV1.Rows(0).Cells(col).Value.ToString())

        ' The run 100..109 of criterion 1 (up to the first other sample, 110) becomes a ramp from
        ' the mean of samples 97..99 (98) to that of 111..113 (112).
        Dim i As New DlgInterpolate()
        i.Show()
        Assert.AreEqual("Sig", i.CmbChannel.Text)
        i.CmbCriterion.Text = "Crit"
        Assert.IsTrue(Interpret(i.Read()))
        i.Close()
        Assert.AreEqual(98 + 5 * 14 / 10, TestSupport.Channel(0)(105), 0.001)

        ' A range limits the search: the run of criterion 2 at 200..209 lies outside 0..150, given
        ' as the selection or as from and to, so Val keeps it; from 150 to 250 bridges it.
        Assert.IsTrue(Interpret("select data from 0 to 150"))
        Assert.IsFalse(Interpret("interpolate_across_criterion channel Val criterion_channel Crit criterion_value 2 selected"))
        Assert.IsFalse(Interpret("interpolate_across_criterion channel Val criterion_channel Crit criterion_value 2 from 0 to 150"))
        Assert.AreEqual(20.0F, TestSupport.Channel(2)(205))
        Assert.IsTrue(Interpret("interpolate_across_criterion channel Val criterion_channel Crit criterion_value 2 from 150 to 250"))
        Assert.AreEqual(7.0F, TestSupport.Channel(2)(205))
        zCursor.Selected = False
    End Sub

    <TestMethod>
    Public Sub ContiguousMaskAndEqualizeDialogs_RewriteChannels()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("dlgcontig", {"Act", "Cnt", "Msk", "A1", "A2"}, 300,
            Function(ch, s)
                Select Case ch
                    Case 0 : Return If((s >= 10 AndAlso s <= 14) OrElse (s >= 50 AndAlso s <= 100), 1.0F, 0.0F)
                    Case 1 : Return s
                    Case 2 : Return If(s >= 100 AndAlso s < 150, 1.0F, 0.0F)
                    Case 3 : Return 10.0F
                    Case Else : Return 30.0F
                End Select
            End Function,
            {(20, "X"c), (60, "Y"c), (120, "X"c), (160, "Y"c), (220, "X"c), (260, "Y"c)}))
        Assert.IsTrue(Interpret("active channel Act"))

        ' Runs shorter than 10 samples are zeroed, longer ones kept.
        Dim g As New DlgContiguous()
        g.Show()
        g.TxtMinDuration.Text = "10"
        Assert.IsTrue(Interpret(g.Read()))
        g.Close()
        Assert.AreEqual(0.0F, TestSupport.Channel(0)(12))
        Assert.AreEqual(1.0F, TestSupport.Channel(0)(70))

        ' While Msk is 1 (samples 100..149) the counter stands still, and the 50 counts it gained
        ' there are taken off every later sample.
        Dim m As New DlgMaskCounter()
        m.Show()
        m.CmbCounter.Text = "Cnt"
        m.CmbMask.Text = "Msk"
        m.TxtValue.Text = "1"
        Assert.IsTrue(Interpret(m.Read()))
        m.Close()
        Assert.AreEqual(99.0F, TestSupport.Channel(1)(120))
        Assert.AreEqual(249.0F, TestSupport.Channel(1)(299))

        ' Both channels are scaled toward the mean of their levels between X and Y markers.
        Dim q As New DlgEqualizeChannels()
        q.Show()
        Assert.IsTrue(q.CmbMarker1.Items.Contains("X") AndAlso q.CmbMarker1.Items.Contains("Y"))
        q.CmbChannel1.Text = "A1"
        q.CmbChannel2.Text = "A2"
        q.CmbMarker1.Text = "X"
        q.CmbMarker2.Text = "Y"
        q.TxtPercent.Text = "50"
        Assert.IsTrue(Interpret(q.Read()))
        q.Close()
        Assert.AreEqual(20.0F, TestSupport.Channel(3)(150), 0.001F)
        Assert.AreEqual(20.0F, TestSupport.Channel(4)(150), 0.001F)
    End Sub
End Class
