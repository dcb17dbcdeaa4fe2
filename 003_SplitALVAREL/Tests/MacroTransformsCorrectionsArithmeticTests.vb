''' <summary>
''' The macro language's transform, correction and channel-arithmetic commands, run as macros
''' through InterpretThisMacro on small data files; each channel is checked against what the
''' command's name says it computes.
''' </summary>
<TestClass>
Public Class MacroTransformsCorrectionsArithmeticTests

    Private Shared Function Ch(name As String) As Single()
        Return TestSupport.Channel(GetChannelNumber(name))
    End Function

    <TestMethod>
    Public Sub Transforms_EachCommandComputesItsFunction()
        ' Every channel holds the sample number, except alt (0, 2, 0, 2 ...) and flag (0). A
        ' channel named p must not change the p inside pi, and a tab-indented line still runs.
        Dim names = {"x", "norm", "alt", "deriv", "gen", "flag", "integ", "sd", "zt", "lin", "pow", "log", "p", "circ", "intx"}
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("transforms", names, 10,
            Function(c, s) If(names(c) = "alt", 2 * (s Mod 2), If(names(c) = "flag", 0, s))))
        Assert.AreEqual(-1, TestSupport.RunMacro(
            "active channel norm" & vbLf & "transform normalize" & vbLf &
            "active channel alt" & vbLf & "transform difference_sum" & vbLf &
            "active channel deriv" & vbLf & "transform derivative timebase minutes" & vbLf &
            "active channel x" & vbLf & "transform general expression gen = x*2+1" & vbLf &
            "transform general expression if x>4 then flag=1 else flag=-1" & vbLf &
            "transform general expression circ = 2*pi" & vbLf &
            "transform general expression intx = int(x/2)" & vbLf &
            "active channel integ" & vbLf & "transform integrate" & vbLf &
            "active channel sd" & vbLf & "transform sliding_sd window 3" & vbLf &
            "active channel zt" & vbLf & "transform z_transform z 2" & vbLf &
            "active channel lin" & vbLf & "transform linear slope -0.5 intercept 3 from 2 to 5" & vbLf &
            "active channel pow" & vbLf & vbTab & "transform power exponent 2" & vbLf &
            "active channel log" & vbLf & "transform logarithm base 2"))

        Assert.AreEqual(1 / 3.0F, Ch("norm")(3), 0.0001)
        Assert.AreEqual(1.0F, Ch("norm")(9), 0.0001)
        Assert.AreEqual(18.0F, Ch("alt")(9), 0.0001)            ' nine changes of 2
        Assert.AreEqual(60.0F, Ch("deriv")(5), 0.0001)          ' 1 per second is 60 per minute
        Assert.AreEqual(9.0F, Ch("gen")(4), 0.0001)
        Assert.AreEqual(-1.0F, Ch("flag")(4))
        Assert.AreEqual(1.0F, Ch("flag")(5))
        Assert.AreEqual(2 * Math.PI, Ch("circ")(0), 0.0001)
        Assert.AreEqual(3.0F, Ch("intx")(7))                    ' int(3.5) drops the fraction
        Assert.AreEqual(10.0F, Ch("integ")(4), 0.0001)          ' 0+1+2+3+4
        Assert.AreEqual(1.0F, Ch("sd")(5), 0.0001)
        Assert.AreEqual(5.5F, Ch("zt")(5), 0.0001)              ' slope 1 over z 2 added
        CollectionAssert.AreEqual({0.0F, 1, 2, 1.5F, 1, 0.5F, 6}, Ch("lin").Take(7).ToArray())
        Assert.AreEqual(81.0F, Ch("pow")(9), 0.0001)
        Assert.AreEqual(3.0F, Ch("log")(8), 0.0001)
        Assert.AreEqual(0.0F, Ch("log")(0))                     ' no log of 0
    End Sub

    <TestMethod>
    Public Sub Corrections_EachCommandMendsItsChannel()
        ' box and tri: 10 every fifth sample, else 2; poly: s^2; spike: s with 100 at 10;
        ' gaps: s with 0 at 7 and 8; roll: a counter that wraps at 10, bigroll the same in steps
        ' of 16 from 150,000,000; the others: s.
        Dim names = {"box", "tri", "poly", "spike", "gaps", "roll", "bigroll", "lag", "zero", "span"}
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("corrections2", names, 20,
            Function(c, s)
                Select Case names(c)
                    Case "box", "tri" : Return If(s Mod 5 = 0, 10, 2)
                    Case "poly" : Return s * s
                    Case "spike" : Return If(s = 10, 100, s)
                    Case "gaps" : Return If(s = 7 Or s = 8, 0, s)
                    Case "roll" : Return s Mod 10
                    Case "bigroll" : Return 150000000 + 16 * (s Mod 10)
                    Case Else : Return s
                End Select
            End Function))
        Assert.AreEqual(-1, TestSupport.RunMacro(
            "active channel box" & vbLf & "correction smooth neighbors 3" & vbLf &
            "active channel tri" & vbLf & "correction smooth_triangular neighbors 3" & vbLf &
            "active channel poly" & vbLf & "correction smooth_polynomial neighbors 5" & vbLf &
            "active channel spike" & vbLf & "correction despike max_width 3" & vbLf &
            "active channel gaps" & vbLf & "correction dezero" & vbLf &
            "active channel roll" & vbLf & "correction count_rollover" & vbLf &
            "active channel bigroll" & vbLf & "correction count_rollover" & vbLf &
            "active channel lag" & vbLf & "correction lag shift 2" & vbLf &
            "active channel zero" & vbLf & "correction zero_channel from 0 to 4" & vbLf &
            "active channel span" & vbLf & "correction span_channel span 10 from 0 to 4"))

        Assert.AreEqual(14 / 3.0F, Ch("box")(4), 0.0001)        ' (2+2+10)/3
        Assert.AreEqual(2.0F, Ch("box")(2), 0.0001)
        Assert.AreEqual(6.0F, Ch("tri")(5), 0.0001)             ' (2+2*10+2)/4
        Assert.AreEqual(49.0F, Ch("poly")(7), 0.001)            ' a quadratic stays
        Assert.AreEqual(10.0F, Ch("spike")(10), 0.0001)
        CollectionAssert.AreEqual({6.0F, 7, 8, 9}, Ch("gaps").Skip(6).Take(4).ToArray())
        Assert.AreEqual(18.0F, Ch("roll")(19))                  ' the wrap holds 9, then counts on
        Assert.AreEqual(150000288.0F, Ch("bigroll")(19))
        Assert.AreEqual(7.0F, Ch("lag")(5))
        Assert.AreEqual(19.0F, Ch("lag")(19))
        Assert.AreEqual(-2.0F, Ch("zero")(0), 0.0001)           ' minus the mean of samples 0..4
        Assert.AreEqual(50.0F, Ch("span")(10), 0.0001)          ' mean 2 of 0..4 scaled to 10
    End Sub

    <TestMethod>
    Public Sub BaselineCriterion_SubtractsTheMeanOfEachCriterionSection()
        ' y is 0 where k is 1 (the first 10 of every 20 samples) and 10 elsewhere, without drift.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("drift", {"y", "k"}, 200,
            Function(c, s) If(s Mod 20 < 10, c, 10 * (1 - c))))
        Assert.AreEqual(-1, TestSupport.RunMacro("active channel y" & vbLf & "correction baseline_criterion_channel criterion_channel k criterion_value 1"))
        Assert.AreEqual(10.0F, Ch("y")(115), 0.0001)
        Assert.AreEqual(0.0F, Ch("y")(105), 0.0001)
    End Sub

    <TestMethod>
    Public Sub BaselineCriterionZenith_AveragesTheBestWindowAtTheSectionsEnd()
        ' k marks 10..29 and 50..69, where y rises from 10 to 29; 25 % is 5 samples, and the
        ' highest window is 25..29 (mean 27) in both sections, so the baseline is flat at 27.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("zenith", {"y", "k"}, 100,
            Function(c, s) If(c = 0, s Mod 40, If(s < 80 And s Mod 40 >= 10 And s Mod 40 < 30, 1, 0))))
        Assert.AreEqual(-1, TestSupport.RunMacro("active channel y" & vbLf & "correction baseline_criterion_channel criterion_channel k criterion_value 1 search_type zenith search_percent 25"))
        Assert.AreEqual(-27.0F, Ch("y")(0), 0.0001)
    End Sub

    <TestMethod>
    Public Sub InterpolateAcrossCriterion_RampsOverTheRunAndKeepsTheRest()
        ' y is the sample number, with 1000 where k is 1 (20..29); the run ends at the first
        ' other sample, 30.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("across", {"y", "k"}, 100,
            Function(c, s) If(s >= 20 And s < 30, If(c = 0, 1000, 1), If(c = 0, s, 0))))
        Assert.AreEqual(-1, TestSupport.RunMacro("interpolate_across_criterion channel y criterion_channel k criterion_value 1"))
        ' A ramp from the mean of 17..19 (18) at 20 to the mean of 31..33 (32) at 30.
        CollectionAssert.AreEqual({19.0F, 25, 32, 31, 99}, {19, 25, 30, 31, 99}.Select(Function(s) Ch("y")(s)).ToArray())
    End Sub

    <TestMethod>
    Public Sub EqualizeChannels_ValueSectionWindowsStayInsideTheSection()
        ' c marks 20..39 and 60..79; a jumps to 1000 on the first sample after each. At 100 %
        ' the only window is the whole section, so zenith and level take the same one.
        Dim file = TestSupport.MakeDataFile("equalwin", {"a", "b", "c"}, 120,
            Function(ch, s) If(ch = 2, If(s Mod 40 >= 20, 1, 0), If(ch = 0 AndAlso s Mod 40 = 0, 1000, 10 + ch)))
        Dim results As New List(Of Single())
        For Each selection In {"zenith", "level"}
            TestSupport.OpenDataFile(file)
            Assert.AreEqual(-1, TestSupport.RunMacro("equalize_channels channel_1 a channel_2 b value_channel c = 1 selection " & selection & " percent 100 interpolation linear"))
            results.Add(Ch("a").Concat(Ch("b")).ToArray())
        Next
        CollectionAssert.AreEqual(results(0), results(1))
    End Sub

    <TestMethod>
    Public Sub DoZ_ShowsZAndTheMacroGoesOn()
        ' No criterion change after sample 1000, so no breath is fitted and Z is 0.
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("doz", {"o2", "valve"}, 100, Function(c, s) 0))
        TestSupport.LastMessage = ""
        Assert.AreEqual(-1, TestSupport.RunMacro("do z gas_channel o2 criterion_channel valve"))
        Assert.AreEqual("O2 Z =  0", TestSupport.LastMessage)
    End Sub

    <TestMethod>
    Public Sub ChannelArithmetic_GasExchangeEnergyAndChannelTools()
        ' bp reads 200 (out of range) at sample 3; cnt counts up, msk holds 1 at 20..29;
        ' wheel_1 turns once a sample at 60..69; xp, yp and xq, yq step 3 and 4 a sample; ramp has
        ' a glitch; ip counts up.
        Dim names = {"bp", "wvp", "flow", "o2d", "co2d", "o2c", "flowc", "vo2", "vco2", "vh2o", "rq", "ee",
                     "prod", "quot", "eq", "xp", "yp", "dist", "cnt", "msk", "wheel_1", "ramp", "xq", "yq", "ip"}
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("arithmetic", names, 100,
            Function(c, s)
                Select Case names(c)
                    Case "bp" : Return If(s = 3, 200, 100)
                    Case "wvp" : Return 2
                    Case "flow" : Return 500
                    Case "o2d", "o2c" : Return 0.01F
                    Case "co2d" : Return 0.008F
                    Case "xp", "xq" : Return 3 * s
                    Case "yp", "yq" : Return 4 * s
                    Case "cnt", "ip" : Return s
                    Case "msk" : Return If(s >= 20 And s < 30, 1, 0)
                    Case "wheel_1" : Return If(s >= 60 And s < 70, 1, 0)
                    Case "ramp" : Return If(s >= 43 And s <= 46, 1000, s)
                    Case Else : Return 0
                End Select
            End Function))
        ALVAREL.Remarks = "Recorded by Promethion Live"
        Assert.AreEqual(-1, TestSupport.RunMacro(
            "do bp_correct gas_channel o2c bp_channel bp" & vbLf &
            "do wvp_correct gas_channel o2c bp_channel bp wvp_channel wvp" & vbLf &
            "do flow_correct flow_channel flow bp_channel bp wvp_channel wvp target_channel flowc" & vbLf &
            "do vo2 flow_channel flow o2_channel o2d co2_channel co2d target_channel vo2" & vbLf &
            "do vco2 flow_channel flow o2_channel o2d co2_channel co2d target_channel vco2" & vbLf &
            "do vh2o flow_channel flow gas_channel o2d target_channel vh2o" & vbLf &
            "do rq o2_channel vo2 co2_channel vco2 target_channel rq" & vbLf &
            "do ee_weir o2_channel vo2 co2_channel vco2 target_channel ee" & vbLf &
            "do multiply x_channel flow y_channel o2d target_channel prod" & vbLf &
            "do divide x_channel flow constant 4 target_channel quot" & vbLf &
            "do equate x_channel eq y_channel flow" & vbLf &
            "xy_to_distance x_channel xp y_channel yp destination_channel dist" & vbLf &
            "xy_to_distance x_channel xq y_channel yq" & vbLf &
            "mask_counter counter_channel cnt mask_if msk == 1" & vbLf &
            "make_wheel_pattern animals all" & vbLf &
            "active channel ramp" & vbLf & "select data from 40 to 50" & vbLf & "interpolate linear selected" & vbLf &
            "active channel ip" & vbLf & "interpolate from 40 to 50 value 7 constant"))

        Assert.AreEqual(0.01F * 101.325F / 98, Ch("o2c")(3), 0.000001)   ' BP to 101.325 kPa, then dry
        Assert.AreEqual(490.0F, Ch("flowc")(0), 0.001)
        Dim vo2 = 500 * (0.01 - 0.2094 * 0.008) / (1 - 0.2094)
        Dim vco2 = 500 * (0.008 + 0.0004 * 0.01) / 1.0004
        Assert.AreEqual(vo2, Ch("vo2")(0), 0.0001)
        Assert.AreEqual(vco2, Ch("vco2")(0), 0.0001)
        Assert.AreEqual(500 * 0.01 / 0.99, Ch("vh2o")(0), 0.0001)
        Assert.AreEqual(vco2 / vo2, Ch("rq")(0), 0.0001)
        Assert.AreEqual(60 * (3.941 * vo2 + 1.106 * vco2) / 1000, Ch("ee")(0), 0.0001) ' kcal/h from ml/min
        Assert.AreEqual(5.0F, Ch("prod")(0), 0.0001)
        Assert.AreEqual(125.0F, Ch("quot")(0))
        Assert.AreEqual(500.0F, Ch("eq")(0))
        Assert.AreEqual(50.0F, Ch("dist")(10), 0.001)
        Assert.AreEqual(50.0F, Ch("xq")(10), 0.001)                      ' written over x
        ' The counter stands still while masked and the 10 counts gained there come off later.
        ' The unmasked first samples keep their own counts.
        Assert.AreEqual(0.0F, Ch("cnt")(0))
        Assert.AreEqual(19.0F, Ch("cnt")(25))
        Assert.AreEqual(40.0F, Ch("cnt")(50))
        Assert.AreEqual(89.0F, Ch("cnt")(99))
        ' One bout from sample 60: 11 samples, 10 revolutions, no pause, 3.59 m.
        StringAssert.Contains(Macro.MacroString2, "1" & vbTab & "000060" & vbTab)
        StringAssert.Contains(Macro.MacroString2, vbTab & "11" & vbTab & "10" & vbTab & "0" & vbTab & "3.59" & vbTab)
        ' The selection becomes a ramp from sample 40's value to sample 50's, in steps of 1.
        CollectionAssert.AreEqual({44.0F, 45, 50, 51}, {44, 45, 50, 51}.Select(Function(s) Ch("ramp")(s)).ToArray())
        Assert.AreEqual(7.0F, Ch("ip")(45))
    End Sub

    <TestMethod>
    Public Sub Rules_BadCommandsAreRejectedAndLeaveTheData()
        TestSupport.OpenDataFile(TestSupport.MakeDataFile("rules", {"x", "y"}, 10, Function(c, s) s))
        Assert.IsTrue(Interpret("active channel x"))
        Dim before = TestSupport.Channel(0)
        For Each line In {"transform bogus",
                          "transform linear intercept 1",
                          "transform power",
                          "transform normalize channel nosuch",
                          "transform general expression if x>1 x=1",
                          "correction bogus",
                          "do vo2 flow_channel x o2_channel nosuch co2_channel y target_channel x",
                          "do rq o2_channel x co2_channel y",
                          "do divide x_channel y constant 0 target_channel x",
                          "mask_counter counter_channel x mask_if nosuch == 1",
                          "xy_to_distance x_channel x y_channel nosuch",
                          "transform general expression x = c9*2",
                          "transform savitzky_golay window 5 z_value 0",
                          "correction",
                          "use_analysis"}
            Assert.IsFalse(Interpret(line), line)
            CollectionAssert.AreEqual(before, TestSupport.Channel(0), line)
        Next
        ' A general transform that fails part way is undone on any active channel.
        Assert.IsTrue(Interpret("active channel y"))
        Assert.IsFalse(Interpret("transform general expression y = (5-x)^0.5"))
        CollectionAssert.AreEqual(before, TestSupport.Channel(1))
        Assert.IsFalse(Interpret("transform general expression"))
        StringAssert.Contains(ALVAREL.ErrorString, "Expression not specified")
        zCursor.Selected = False
        Assert.IsFalse(Interpret("interpolate linear"))
    End Sub
End Class
