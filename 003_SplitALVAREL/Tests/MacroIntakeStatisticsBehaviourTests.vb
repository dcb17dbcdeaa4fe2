''' <summary>
''' The macro language's intake and body mass, statistics and output, and Promethion behaviour
''' (ethoscan) commands, run as macros through InterpretThisMacro on small data files; the
''' channels, spreadsheet cells, user variables, clipboard and strings they write are checked.
''' </summary>
<TestClass>
Public Class MacroIntakeStatisticsBehaviourTests

    ''' <summary>A scale (level, ±0.001 g) that loses each bout's grams over 40 noisy samples.</summary>
    Private Shared Function Scale(s As Integer, level As Single, ParamArray bouts As (Start As Integer, Grams As Single)()) As Single
        Dim v = level + If(s Mod 2 = 0, 0.001F, -0.001F)
        For Each b In bouts
            If s >= b.Start + 40 Then
                v -= b.Grams
            ElseIf s >= b.Start Then
                v -= b.Grams * (s - b.Start) / 40.0F + If(s Mod 2 = 0, 0.4F, -0.4F)
            End If
        Next
        Return v
    End Function

    Private Shared Function Cell(row As Integer, column As String) As String
        Return CStr(FrmSplitALVAREL.DGV1.Rows(row).Cells(column).Value)
    End Function

    <TestMethod>
    Public Sub BodyMassProcessing_NativeLibraryTurnsTheScaleIntoTheAnimalsMass()
        ' Habitat 200 g, the animal in at 225 g, out, in at 227.5 g after the tare drifts to 200.5.
        Dim file = TestSupport.MakeDataFile("bodymass", {"bodymass_1"}, 500,
            Function(c, s) CSng(Choose(s \ 100 + 1, 200, 225, 200.5, 227.5, 200.5)) + If(s Mod 2 = 0, 0.02F, -0.02F))
        Const Command = "transform body_mass_processing channel bodymass_1 sd_slide 15 max_sd 0.1 min_mass 10 max_mass 100 z_value 0.5"

        TestSupport.OpenDataFile(file)
        Assert.AreEqual(-1, TestSupport.RunMacro(Command))
        Dim mass = TestSupport.Channel(0)
        Assert.AreEqual(25, mass(0), 0.01)
        Assert.AreEqual(25, mass(199), 0.01)
        Assert.AreEqual(26, mass(250), 0.05)
        Assert.AreEqual(27, mass(300), 0.01)
        Assert.AreEqual(27, mass(499), 0.01)

        TestSupport.OpenDataFile(file)
        Assert.AreEqual(-1, TestSupport.RunMacro(Command & " no_extrapolation"))
        mass = TestSupport.Channel(0)
        Assert.AreEqual(0, mass(99))
        Assert.AreEqual(25, mass(100), 0.01)
        Assert.AreEqual(27, mass(399), 0.01)
        Assert.AreEqual(0, mass(400))
    End Sub

    <TestMethod>
    Public Sub IntakeMacros_StatsNaiveIntakeAndWindowedMass()
        ' food_1 loses 1 g at sample 300 and 2 g at 700; a 30 g animal steps on bodymass_1 every
        ' 200 samples.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("intake24", {"food_1", "bodymass_1"}, 1200,
            Function(c, s) If(c = 0, Scale(s, 100, (300, 1.0F), (700, 2.0F)), If(s Mod 200 < 100, 200, 230) + If(s Mod 2 = 0, 0.001F, -0.001F))))
        ' Both events lie within 1000 s, so their 3 g make one meal; each event row is listed once.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_1 min_meal_mass 2.5 max_meal_pause 1000 save_summary summary_destination string"))
        Assert.AreEqual(1, UDTIntake.MealN)
        Assert.AreEqual(1, Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None).Count(Function(l) l.Contains(vbTab & "0002" & vbTab)))
        ' The 5-sample SD sees event 1 over samples 298..342 and event 2 over 698..742 (1 s each),
        ' so the meal lasts 742 - 298 = 444 s and holds 1 + 2 = 3 g. The 356 s pause between them
        ' is over a max_meal_pause of 300, which makes them two meals.
        Assert.AreEqual(3, UDTIntake.MealMean, 0.01)
        Assert.AreEqual(444, UDTIntake.MealDurMin, 1)
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_1 min_meal_mass 0.5 max_meal_pause 300"))
        Assert.AreEqual(2, UDTIntake.MealN)
        Assert.AreEqual(-1, TestSupport.RunMacro(
            "transform intake_pattern channel food_1" & vbLf & "getstats intake" & vbLf &
            "writestats UpN to user_variable 4" & vbLf & "writestats UpMean to user_variable 5" & vbLf &
            "transform naive_intake channel food_1" & vbLf &
            "transform intermittent_mass_processing_windelta channel bodymass_1 window_secs 120 min_mass 15 max_mass 60"))
        Assert.AreEqual(2, ALVAREL.UserVars(4))
        Assert.AreEqual(1.5, ALVAREL.UserVars(5), 0.1)
        ' Naive intake: grams eaten since the start. The channel it borrows is given back.
        Dim food = TestSupport.Channel(0)
        Assert.AreEqual(0, food(100), 0.01)
        Assert.AreEqual(1, food(500), 0.05)
        Assert.AreEqual(3, food(1199), 0.05)
        Assert.AreEqual("bodymass_1", ALVAREL.Units(1))
        Assert.IsTrue(TestSupport.Channel(1).All(Function(v) Math.Abs(v - 30) < 0.01))

        ' food_1 is shaken, with no mass lost, at 380..389 and 500..509; food_2 stays still.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("intakeshaken", {"food_1", "food_2"}, 1200,
            Function(c, s) If(c = 0, Scale(s, 100, (300, 1.0F), (700, 2.0F)) + If((s >= 380 And s < 390) Or (s >= 500 And s < 510), If(s Mod 2 = 0, 0.3F, -0.3F), 0), Scale(s, 50))))
        ' A scale with no event has no meal either.
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_2 max_meal_pause 300"))
        Assert.AreEqual(0, UDTIntake.InN)
        Assert.AreEqual(0, UDTIntake.MealN)
        ' Its rows, pasted without a header, are none: the clipboard is cleared.
        Clipboard.SetText("before")
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_2 paste_summary no_header"))
        Assert.AreEqual("", Clipboard.GetText())
        ' Each shaking alone is no event, so it places no markers: four for each of the two events.
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_1 min_intake_mass 0.1 make_markers"))
        Assert.AreEqual(8, ALVAREL.Markers)
        ' Shaking 38 s after the 1 g event, within a 60 s pause, leaves it as it is: 298..342, 0.75 min.
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_1 min_intake_mass 0.1 max_pause_sec 60"))
        Assert.AreEqual(2, UDTIntake.InN)
        Assert.AreEqual(0.75, UDTIntake.InDurMin, 0.001)
        ' Without a channel the active one, food_1, is analysed, and its rows are cage 1's.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern save_summary summary_destination string"))
        StringAssert.StartsWith(Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None)(1), "1" & vbTab & "0001" & vbTab)
        ' At 2 s a sample the 1 g event's 45 samples last 1.5 min: 0.667 g/min.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("assign sampling_interval 2" & vbLf & "transform intake_pattern channel food_1 save_summary summary_destination string"))
        Assert.AreEqual("0.667", Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None)(1).Split(vbTab(0))(9))

        ' Tag 101 eats the 1 g and tag 102, which the lookup file maps to no animal, the 2 g. The
        ' summary file's header has a column for 101 alone, as its rows have.
        TestSupport.MakeDataFile("intakerfid", {"food_1", "RFIDfood_1"}, 1200,
            Function(c, s) If(c = 0, Scale(s, 100, (300, 1.0F), (700, 2.0F)), If(s >= 300 And s < 340, 101, If(s >= 700 And s < 740, 102, 0))))
        File.WriteAllText(Path.Combine(TestSupport.WorkDir, "intakerfid_lookups.json"), "{""tags"": {""2000000000000000"": 102}}")
        TestSupport.OpenDataFile(TestSupport.WorkDir & "\intakerfid.exp")
        Assert.AreEqual(-1, TestSupport.RunMacro("transform intake_pattern channel food_1 rfid_channel RFIDfood_1 save_summary summary_destination file"))
        Dim lines = File.ReadAllLines(Directory.GetFiles(TestSupport.WorkDir, "intakerfid_*.csv").Single())
        StringAssert.EndsWith(lines(3), ",Accum_g,RFID,101")
        Assert.AreEqual(lines(3).Split(","c).Length, lines(4).Split(","c).Length)
    End Sub

    <TestMethod>
    Public Sub GroupedRfidIntake_OneAnimalThatEatsButNeverDrinks()
        ' Tag 101 eats 1 g at sample 300 and 2 g at 700; the water scale stays still. Opened by a
        ' Windows-style name, as the tag lookup takes the file name up to ".exp".
        TestSupport.MakeDataFile("grouped", {"fooda_1", "RFIDfooda_1", "watera_1", "RFIDwatera_1", "xpos_1"}, 1200,
            Function(c, s) CSng(Choose(c + 1, Scale(s, 100, (300, 1.0F), (700, 2.0F)),
                                       If((s >= 300 And s < 340) Or (s >= 700 And s < 740), 101, 0), Scale(s, 50), 0, s Mod 5)))
        TestSupport.OpenDataFile(TestSupport.WorkDir & "\grouped.exp")
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("transform grouped_rfid_intake suffix 1 bin_minutes 5"))
        Dim rows = Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        StringAssert.StartsWith(rows(0), "minutes" & vbTab & "diffMin" & vbTab & " 101_food_g" & vbTab & " 0_food_g")
        ' The last 5-minute bin holds the running totals: 3 g of food, no water.
        CollectionAssert.AreEqual({"3.00", ".00", ".00", ".00"}, rows.Last().Split(vbTab(0)).Skip(2).ToArray())
    End Sub

    <TestMethod>
    Public Sub StatisticsMacros_WriteStatsStuffAndStatCommand()
        ' One channel, y = 3 s + 1.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("stats", {"y"}, 100, Function(c, s) 3 * s + 1))
        zCursor.Selected = False
        Spread_Delete()
        ALVAREL.Remarks = "cage gain=4 mouse 12"
        Assert.AreEqual(-1, TestSupport.RunMacro(
            "getstats linear_regression timebase seconds from 10 to 19" & vbLf & "writestats Slope" & vbLf &
            "getstats integrate timebase seconds from 0 to 10" & vbLf & "writestats Area" & vbLf &
            "statcommand Sum = Slope_y_1 + Area_y_1" & vbLf &
            "statcommand Fn = int(Slope_y_1) + abs(Area_y_1)" & vbLf &
            "writestuff general 2 * 3 to user_variable 6" & vbLf &
            "writestuff general {gain} to user_variable 8" & vbLf &
            "getstats mean from 10 to 19" & vbLf & "writestats Mean to user_variable 7"))
        Assert.AreEqual("3", Cell(0, "Slope_y_1"))
        Assert.AreEqual("160", Cell(0, "Area_y_1"))
        Assert.AreEqual("163", Cell(0, "Sum"))
        Assert.AreEqual("163", Cell(0, "Fn"))               ' int before abs
        ' The first column takes a new formula like any other.
        Assert.AreEqual(-1, TestSupport.RunMacro("statcommand Slope_y_1 = Slope_y_1 * 2"))
        Assert.AreEqual("6", Cell(0, "Slope_y_1"))
        Assert.AreEqual(6, ALVAREL.UserVars(6))
        Assert.AreEqual(4, ALVAREL.UserVars(8))             ' gain=4 followed by more remarks
        Assert.AreEqual(44.5, ALVAREL.UserVars(7), 0.001)
        Assert.AreEqual(0, TestSupport.RunMacro("writestats NoSuchStatistic"))
        ' from/to may come before the timebase; without a timebase the area is refused.
        Assert.AreEqual(-1, TestSupport.RunMacro("getstats integrate from 0 to 10 timebase seconds"))
        Assert.AreEqual(160, StatsStuff(0).NumValue, 0.001)
        Assert.AreEqual(0, TestSupport.RunMacro("getstats integrate from 0 to 10"))

        ' A condition joined by "and" holds only where both sides do.
        Spread_Delete()
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("assign string a,n" & vbLf & "assign string 1,0" & vbLf & "assign string 2,0" & vbLf & "assign string 3,0" & vbLf &
                                                 "assign string to spreadsheet" & vbLf & "statcommand if a > 1 and a < 3 then b = 7"))
        CollectionAssert.AreEqual({".", "7", "."}, {0, 1, 2}.Select(Function(r) Cell(r, "b")).ToArray())
        ' A header-only paste names every column of the grid, and rename still finds its column.
        Spread_Delete()
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("assign string a,n" & vbLf & "assign string to spreadsheet" & vbLf & "statcommand rename n m"))
        Assert.AreEqual("m", Spread_GetTitle(1))
        ' The short alias renames too, and new alone empties the grid.
        Assert.AreEqual(-1, TestSupport.RunMacro("statcommand ren m k"))
        Assert.AreEqual("k", Spread_GetTitle(1))
        Assert.AreEqual(-1, TestSupport.RunMacro("statcommand new"))
        Assert.AreEqual("", Spread_GetTitle(1))
    End Sub

    <TestMethod>
    Public Sub FindAsymptote_ReadsItsLastArgumentAndRefusesUnknownOnes()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("asymptote", {"y"}, 200, Function(c, s) CSng(50 * (1 - Math.Exp(-s / 20.0)))))
        zCursor.Selected = False
        Assert.AreEqual(-1, TestSupport.RunMacro("getstats find_asymptote all_samples"))
        Assert.AreEqual("Asymptote", StatsStuff(0).Description)
        Assert.AreEqual(50, StatsStuff(0).NumValue, 0.5)
        Assert.AreEqual(200, StatsStuff(3).NumValue)
        Assert.AreEqual(Format(ALVAREL.EndDate, "yyyy/MM/dd"), StatsStuff(19).StringValue)
        Assert.AreEqual(Format(ALVAREL.EndDate, "HH:mm:ss"), StatsStuff(20).StringValue)
        Assert.AreEqual(0, TestSupport.RunMacro("getstats find_asymptote all_sample"))
    End Sub

    <TestMethod>
    Public Sub GetLagAndGetZ_MeasureTheResponseAfterEachValveSwitch()
        ' valve closes at sample 100 of every 200. co2 starts falling 4 samples later; cz decays
        ' toward 5 with a time constant of 3 samples.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("lagz", {"valve", "co2", "cz"}, 3000,
            Function(c, s)
                Dim m = s Mod 200
                If c = 0 Then Return If(m < 100, 1, 0)
                If c = 1 Then Return If(m >= 104, 5 + 10 * CSng(Math.Exp(-(m - 104) / 3.0)), 15)
                Return 5 + 10 * CSng(Math.Exp(-(Math.Max(m, 90) - 100) / 3.0))
            End Function))
        Assert.AreEqual(-1, TestSupport.RunMacro("get_lag channel co2 criterion valve"))
        Assert.AreEqual(4, ALVAREL.LagSamples)
        Assert.AreEqual(-1, TestSupport.RunMacro("get_z channel cz criterion valve"))
        Assert.AreEqual(1 / 3, ALVAREL.ZStored, 0.01)
        Assert.AreEqual(1, ALVAREL.UserVars(50))
        ' The last fit's statistics carry the file's sample count and the date and time it ends.
        Assert.AreEqual(3000, StatsStuff(24).NumValue)
        Assert.AreEqual(Format(ALVAREL.EndDate, "yyyy/MM/dd"), StatsStuff(19).StringValue)
        Assert.AreEqual(Format(ALVAREL.EndDate, "HH:mm:ss"), StatsStuff(20).StringValue)
        Assert.AreEqual(0, TestSupport.RunMacro("get_z channel cz criterion nosuch"))
    End Sub

    <TestMethod>
    Public Sub ExtractMacros_ByCriterionValueSectionAndInterval()
        ' crit is 1 on samples 100-109 and 400-409, 2 on 200-209 and 500-509. val_1 is 10 x crit
        ' plus 1 in the second half; val_2 is 100 plus 1 in the second half.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("extract", {"sig", "crit", "val_1", "val_2"}, 600,
            Function(c, s)
                Dim m = s Mod 300
                Dim crit As Single = If(m >= 100 And m < 110, 1, If(m >= 200 And m < 210, 2, 0))
                Return CSng(Choose(c + 1, s, crit, crit * 10 + s \ 300, 100 + s \ 300))
            End Function))
        zCursor.Selected = False
        Spread_Delete()
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_data source val_1 criterion crit from 1 to 2"))
        ' One column per criterion value, one row per section.
        Assert.AreEqual("10", Cell(0, "val_1"))
        Assert.AreEqual("11", Cell(1, "val_1"))
        Assert.AreEqual("20", Cell(0, "val_2"))
        Assert.AreEqual("21", Cell(1, "val_2"))
        ' To the clipboard, the cells are added tab-separated to its existing lines.
        Clipboard.SetText("a" & vbCrLf & "b" & vbCrLf & "c" & vbCrLf)
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_data source val_1 criterion crit from 1 to 2 destination clipboard"))
        Assert.AreEqual("a" & vbTab & "val_1" & vbTab & "val_2" & vbCrLf & "b" & vbTab & "10" & vbTab & "20" & vbCrLf & "c" & vbTab & "11" & vbTab & "21" & vbCrLf, Clipboard.GetText())
        ' The column of the last line's last field is titled; the text ends with a line break.
        Assert.AreEqual(-1, TestSupport.RunMacro("assign column_title Mean to clipboard"))
        Assert.AreEqual("a" & vbTab & "val_1" & vbTab & "Mean" & vbCrLf & "b" & vbTab & "10" & vbTab & "20" & vbCrLf & "c" & vbTab & "11" & vbTab & "21" & vbCrLf, Clipboard.GetText())

        ' Sections of value n are read from the root's channel val_n.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_by_criterion crit_channel crit extract_sources :val_ mean destination string"))
        Assert.AreEqual("Animal" & vbTab & "val_M" & vbCrLf & "1" & vbTab & "10" & vbCrLf & "1" & vbTab & "11" & vbCrLf &
                        "2" & vbTab & "100" & vbCrLf & "2" & vbTab & "101" & vbCrLf, Macro.MacroString2)
        ' With date_time every row starts with a date, and all four rows are kept.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_by_criterion crit_channel crit extract_sources :val_ mean destination string date_time"))
        Assert.AreEqual(5, Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)

        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_by_interval interval_sec 200 suffix_min 1 suffix_max 2 extract_sources :val_ mean destination string"))
        Assert.AreEqual("Animal" & vbTab & "val_M" & vbCrLf & "1" & vbTab & "0.5" & vbCrLf & "1" & vbTab & "1.5" & vbCrLf & "1" & vbTab & "2.5" & vbCrLf &
                        "2" & vbTab & "100" & vbCrLf & "2" & vbTab & "100.5" & vbCrLf & "2" & vbTab & "101" & vbCrLf, Macro.MacroString2)

        ' Zenith without a percentage takes the whole interval; sig is channel 0.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_by_interval interval_sec 200 suffix_min 1 suffix_max 1 extract_sources :val_ zenith :sig destination string"))
        StringAssert.StartsWith(Macro.MacroString2, "Animal" & vbTab & "val_Z100M" & vbTab & "sig_M" & vbCrLf & "1" & vbTab & "0.5" & vbTab & "99.5" & vbCrLf)

        ' More criterion values than the spreadsheet has columns: columns are added.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("extractwide", {"v", "k"}, 130, Function(c, s) s))
        Spread_Delete()
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_data source v criterion k from 1 to 120"))
        Assert.AreEqual("120", Cell(0, "v_120"))

        ' k is 1 on samples 10-14, 2 on 30-34, 50-54 and 70-74, 3 on 90-94. To a cleared clipboard,
        ' a value with fewer sections leaves its cells empty, each row keeping its columns.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("extractuneven", {"v", "k"}, 100,
            Function(c, s) If(c = 0, s, If(s Mod 20 >= 10 And s Mod 20 < 15, If(s < 20, 1, If(s < 90, 2, 3)), 0))))
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_data source v criterion k from 2 to 3 destination clipboard clear_first"))
        Assert.AreEqual("v_2" & vbTab & "v_3" & vbCrLf & "32" & vbTab & "92" & vbCrLf & "52" & vbTab & vbCrLf & "72" & vbTab & vbCrLf, Clipboard.GetText())
        ' A later value with three times the sections of the FROM value gets a row for each.
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_data source v criterion k from 1 to 2 destination clipboard clear_first"))
        Assert.AreEqual("v_1" & vbTab & "v_2" & vbCrLf & "12" & vbTab & "32" & vbCrLf & vbTab & "52" & vbCrLf & vbTab & "72" & vbCrLf, Clipboard.GetText())
        ' Appended to those four lines, the one section of value 3 leaves the last two cells empty.
        Assert.AreEqual(-1, TestSupport.RunMacro("extract_data source v criterion k from 3 to 3 destination clipboard"))
        Assert.AreEqual("v_1" & vbTab & "v_2" & vbTab & "v_3" & vbCrLf & "12" & vbTab & "32" & vbTab & "92" & vbCrLf &
                        vbTab & "52" & vbTab & vbCrLf & vbTab & "72" & vbTab & vbCrLf, Clipboard.GetText())
        ' With "selected", only the sections within the selection are extracted.
        Spread_Delete()
        Assert.AreEqual(-1, TestSupport.RunMacro("select data from 0 to 60" & vbLf & "extract_data source v criterion k from 2 to 2 selected"))
        Assert.AreEqual("32", Cell(0, "v_2"))
        Assert.AreEqual("52", Cell(1, "v_2"))
        Assert.IsNull(Cell(2, "v_2"))
        zCursor.Selected = False
    End Sub

    ''' <summary>
    ''' Two Promethion cages: animal n walks between x 5 and 15, eats 1 g from fooda_n at sample
    ''' 400 + 300 (n - 1) and sits 300 samples in the habitat from 1000 + 200 (n - 1).
    ''' </summary>
    Private Shared Sub OpenPromethionFile()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("etho", {"fooda_1", "bodymass_1", "xpos_1", "ypos_1", "fooda_2", "bodymass_2", "xpos_2", "ypos_2"}, 2000,
            Function(c, s)
                Dim animal = c \ 4
                Dim noise As Single = If(s Mod 2 = 0, 0.001F, -0.001F)
                Dim bout = 400 + 300 * animal
                Dim home = 1000 + 200 * animal
                Select Case c Mod 4
                    Case 0 : Return If(s < bout, 100, If(s < bout + 60, 100 - (s - bout) / 60.0F + 300 * noise, 99)) + noise
                    Case 1 : Return If(s >= home And s < home + 300, 30, 0) + noise
                    Case 2 : Return If(s Mod 20 < 10, 5, 15)
                    Case Else : Return 10
                End Select
            End Function))
        ALVAREL.Remarks = "Recorded by Promethion Live"
    End Sub

    <TestMethod>
    Public Sub EthoscanMacros_ListBudgetsAndTransitionMeans()
        OpenPromethionFile()
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("make_ethoscan_list destination string animals 1 2"))
        Dim meals = Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None).Where(Function(l) l.Contains(vbTab & "EFODA" & vbTab)).ToList()
        Assert.AreEqual(2, meals.Count)
        StringAssert.StartsWith(meals(1), "2" & vbTab)
        ' Animals chosen by "all" or by a cage range are listed too.
        For Each pick In {"animals all", "start_cage 1 end_cage 2"}
            Macro.MacroString2 = ""
            Assert.AreEqual(-1, TestSupport.RunMacro("make_ethoscan_list destination string " & pick))
            Assert.AreEqual(2, Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None).Count(Function(l) l.Contains(vbTab & "EFODA" & vbTab)))
        Next

        Clipboard.Clear()
        Assert.AreEqual(-1, TestSupport.RunMacro("make_ethoscan_timebudget start_animal 1 end_animal 2"))
        Dim budget = Clipboard.GetText().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.AreEqual(3, budget.Length)
        StringAssert.StartsWith(budget(0), "Animal" & vbTab & "EfodA" & vbTab & "TfodA")
        ' Of each animal's 1998 s: eating 55, in the habitat 291, lounging 397 + 547 + 708.
        CollectionAssert.AreEqual({"1", "2.75", "14.56", "82.68"}, budget(1).Split(vbTab(0)).Where(Function(v) v <> "0.00").ToArray())

        ' Meters walked while eating: 60 samples of 10 cm back and forth; while lounging, 3.9 +
        ' 5.4 + 7.0 m.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("make_ethoscan_locobudget destination string meters start_animal 1 end_animal 2"))
        CollectionAssert.AreEqual({"1", "0.60", "16.30"}, Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None)(1).Split(vbTab(0)).Where(Function(v) v <> "0.00").ToArray())

        ' Both animals go from eating to a long lounge, so the mean over cages is 100 %.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("make_ethoscan_btm destination string means start_animal 1 end_animal 2"))
        Dim afterEating = Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("efoda" & vbTab)).Split(vbTab(0))
        Assert.AreEqual("100.00", afterEating(8))
        ' 13 values under the 13 headings, then the sum.
        Assert.AreEqual("sum:100%", afterEating(14))
        ' Linearized, each cage's row has a title for its number and each of the 156 transitions
        ' among the 13 behaviours.
        Macro.MacroString2 = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("make_ethoscan_btm destination string linearized start_animal 1 end_animal 2"))
        Dim linear = Macro.MacroString2.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(vbTab(0))).ToArray()
        Assert.AreEqual(3, linear.Length)
        Assert.AreEqual(157, linear(0).Length)
        Assert.AreEqual(157, linear(2).Length)
        Assert.AreEqual("2", linear(2)(0))
        Assert.AreEqual("Animal", linear(0)(0))
        Assert.AreEqual("efoda_tfoda", linear(0)(1))
        Assert.AreEqual("twatrb_dwatrb", linear(0)(156))

        ' A cage with fewer than two of the counted channels gives no records, so nothing is put
        ' on the clipboard.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("etholone", {"xpos_1", "ypos_1"}, 200, Function(c, s) 10))
        ALVAREL.Remarks = "Recorded by Promethion Live"
        For Each line In {"make_ethoscan_list animals 1", "make_ethoscan_locobudget dendro animals 1", "make_ethoscan_btm animals 1"}
            Clipboard.SetText("old")
            Assert.AreEqual(-1, TestSupport.RunMacro(line), line)
            Assert.IsFalse(Clipboard.ContainsText(), line)
        Next
    End Sub

    <TestMethod>
    Public Sub Ethoscan_RefusesOtherFilesAndUnknownOptions()
        OpenPromethionFile()
        Assert.AreEqual(0, TestSupport.RunMacro("make_ethoscan_btm destination string no_such_option"))
        ALVAREL.Remarks = "Recorded by another system"
        Assert.AreEqual(0, TestSupport.RunMacro("make_ethoscan animal 1 destination string"))
    End Sub

End Class
