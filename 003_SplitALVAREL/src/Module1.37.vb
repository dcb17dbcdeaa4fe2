' Turns a space-separated command string into per-animal Promethion ethoscan output and sends it
' to the clipboard, a macro string or a spreadsheet. Both functions share the same argument
' normalization and animal-selection grammar. Each marks the chosen animals in a Boolean array
' indexed by animal number, then calls MakeEthoscanList once per marked animal.
' Interpret_Ethoscan_List joins those lists as returned. Interpret_Ethoscan_Locobudget instead
' parses each list's tab-separated rows, sums distance and duration per behaviour channel, and
' writes one budget row per animal. Neither runs unless IsPromethion reports a Promethion file.
Imports System.IO
Imports System.Math
Imports System.Windows.Forms.DataVisualization
Imports System.Windows.Forms.DataVisualization.Charting
Imports LibDataAnalysis.ClusterAnalysis


Partial Module Module1

    ''' <summary>
    ''' Returns False when the file is not Promethion or no animal is selected. Otherwise it returns
    ''' True after delivering the output, even when every animal's list came back empty or the
    ''' destination is unknown.
    ''' </summary>
    Function Interpret_Ethoscan_List(zArgz As String) As Boolean

        Const myDelimiter = " "
        Const myListDelimiter = vbTab
        Dim z, result As String
        Dim animal, i, k, l, m As Integer
        Dim DemandedToDestination As String
        Dim NoError As Boolean
        Dim promethionFile As Boolean
        Dim animalN(MyDarkRed) As Boolean
        Dim mz As Integer

        ' default parameters:
        NoError = False
        DemandedToDestination = "clipboard"
        promethionFile = False
        If IsPromethion() Then promethionFile = True
        If Not promethionFile Then
            MsgBox("Cannot do an ethoscan on a non-Promethion file!", MsgBoxStyle.Exclamation)
            Return False
        End If

        ' The replacements run in this order so that "name = value" becomes "name value" and tabs
        ' turn into blanks before the split on a single space. Each Replace pass halves a run of
        ' blanks, so long runs can still leave empty items, which the animal list below passes
        ' over.
        zArgz = Replace(zArgz, " = ", " ")
        zArgz = Replace(zArgz, "  ", " ")
        zArgz = Replace(zArgz, vbTab, " ")
        zArgz = Replace(zArgz, "  ", " ")   ' extra spaces confuse the routine
        Dim myitems() = Split(zArgz, myDelimiter)
        Dim myLcaseItems() = Split(LCase(zArgz), myDelimiter)    ' ease the parsing by considering only lower-case items

        mz = UBound(myLcaseItems)
        Dim nAnimalSelected = 0
        Dim animalID As Integer

        ' get cage interval
        For i = 1 To mz
            ' Item 0 is skipped, so the first token is taken as the command word. A start keyword
            ' only stores the lower bound. The matching end keyword then marks every animal from
            ' that bound to its own value for which ExistsSuffix holds, so start must come before
            ' end. E.g. "from_cage 3 to_cage 5" marks 3, 4 and 5 if they exist.
            Select Case myLcaseItems(i)
                Case "start_animal", "start_cage", "from_animal", "from_cage"
                    i += 1
                    animal = GetValue(myLcaseItems(i), 0)
                Case "end_animal", "end_cage", "to_animal", "to_cage"
                    i += 1
                    k = GetValue(myLcaseItems(i), 0)
                    For l = animal To k
                        If ExistsSuffix(l) Then animalN(l) = True : nAnimalSelected += 1
                    Next
                Case "destination", "to"
                    i += 1
                    ' The destination word is stored lower-case and compared later against
                    ' clipboard, string and spreadsheet.
                    DemandedToDestination = myLcaseItems(i)
                Case "animals"            ' do all the animals
                    If myLcaseItems(i + 1) = "all" Then
                        For l = 1 To 64
                            If ExistsSuffix(l) Then animalN(l) = True : nAnimalSelected += 1
                        Next l
                    Else
                        ' Every later token is read as an animal number, and blank tokens are
                        ' passed over. Val of a non-numeric token gives 0, which ends the list, so
                        ' "animals 2 7 x 9" selects 2 and 7 only.
                        For m = i + 1 To mz
                            If myLcaseItems(m) <> "" Then
                                animalID = CInt(Val(myLcaseItems(m)))
                                If animalID < 1 Then Exit For
                                If ExistsSuffix(animalID) Then
                                    animalN(animalID) = True
                                    nAnimalSelected += 1
                                End If
                            End If
                        Next
                    End If
                    ' Exit For ends option parsing, so "animals" must be the last option; nothing
                    ' after it is read as a keyword.
                    Exit For
                ' Unknown keywords are ignored here, whereas Interpret_Ethoscan_Locobudget rejects
                ' them.
                Case Else
            End Select
        Next

        ' No animal selected by the range, "all" or the list: nothing to do.
        If nAnimalSelected < 1 Then
            Return False
        End If
        ' get animals
        Dim separator As String = vbTab
        Dim subResult As String
        result = ""
        ' NoError starts True and is cleared once an animal returns text, so calls after the first
        ' animal that yields output receive False. Each animal's text is appended unchanged, so
        ' any separation between animals must come from MakeEthoscanList.
        NoError = True
        For animal = 1 To MyDarkRed
            If animalN(animal) Then
                subResult = MakeEthoscanList(animal, zArgz, NoError)
                If subResult <> "" Then
                    result = result & subResult
                    NoError = False
                End If
            End If
        Next animal
        result = Trim(result)

        ' An unrecognised destination produces no output, yet the function still returns True.
        Select Case DemandedToDestination
            Case "clipboard"
                Clipboard.Clear()
                ' Without records the clipboard is left empty, as SetText refuses empty text.
                If result <> "" Then Clipboard.SetText(result)
            Case "string"
                ' The text is handed back through Macro.MacroString2 rather than shown anywhere.
                Macro.MacroString2 = result
            Case "spreadsheet"
                StringToSpreadSheet(result, False)
            Case Else
        End Select

        Return True

    End Function
    ''' <summary>
    ''' Builds a behaviour budget. For each selected animal it sums, per channel, a distance value
    ''' and a duration from the animal's ethoscan list. It then prints each channel as meters,
    ''' meters per hour or percent of the animal's total. Returns False on a non-Promethion file or
    ''' any unrecognised keyword; otherwise True, even if no animal is selected or none yields a
    ''' row.
    ''' </summary>
    Function Interpret_Ethoscan_Locobudget(zargz As String) As Boolean

        Const myDelimiter = " "
        Const mylistdelimiter = vbTab
        Dim item, z, result, prevresult As String
        Dim animal, i, k, j, i2, nz, parIndex, parIndex2 As Integer
        Dim i_efoda, i_tfoda, i_efodb, i_tfodb, i_dwatra, i_twatra, i_dwatrb, i_twatrb, i_wheel, i_ihome, i_thome, i_slnge, i_llnge As Integer
        Dim totHols As Double
        Dim dumi_11, dumi_2, dumi_4, dumi_6, dumi_3, dumi_5, dumi_7 As Single
        Dim DemandedToDestination As String
        Dim animalN(MyDarkRed) As Boolean
        Dim MyFromSample As Integer
        Dim MyToSample As Integer
        Dim dTotMeters As Single
        Dim MyDistArray() As String
        Dim MyTotmeters As Double
        Dim MyFromsuffix, MyTosuffix, MyModality, mychar As String
        Dim bb, blocco, binte, btotei, btotes, bpei, bnewei, bmei, bnewes, bpes, bmes As Integer
        Dim beei, bpoei, bmoei, btei, btchg, btcb, btotec, btotee, btotcb, btota As Integer
        Dim bek, bck, befd, btfd, bewd, btwd As Integer
        Dim bnhg, bnhb, bnhrg, bnhrb, bncbg, bncbb, bnfg, bnfb As Integer
        Dim nhols() As Double
        Dim serror As Boolean = False
        Dim promethionFile As Boolean
        Dim blocker, blockeb, blockcb As Boolean
        Dim justcb, justmeters, meters_hour, justperc As Boolean
        Dim dendro As Boolean
        Dim hours As Single
        Dim minsleep, maxsleep, wheelcm, foodsd, watersd, masscv, minms As Single
        Dim cic As Integer
        Dim items() As String
        Dim NumberOfChannels As Integer
        Dim channelNumbers() As Integer
        Dim selectMeasures() As String
        Dim selectCodes() As String
        Dim numericcodes As Boolean = False
        Dim chans() As String
        Dim itchanneldelim() As String
        Dim totalnormal, chtot As Single
        Dim withwheel As Boolean
        Dim mindom, k0 As Integer
        Dim totvals(), watchele As Single
        Dim CategoryValues As Single
        Dim channelNumber As Integer
        Dim channelItemCode As String
        Dim channelItemFunction As String
        Dim selectedtitles() As String
        Dim nseltitles As Integer
        Dim arrayIndex As Integer
        Dim FileN As String
        Dim fullCsvRecord() As String
        Dim inquotemark As Boolean
        Dim nmyinit As Integer
        Dim mrow, mcolumn, ncolumn, nrow As Single
        Dim filenumber As Integer
        Dim thecsvstring As String
        Dim elabbasename() As String
        ' default parameters:
        DemandedToDestination = "clipboard"
        promethionFile = False
        If IsPromethion() Then promethionFile = True
        If Not promethionFile Then
            MsgBox("Cannot do an ethoscan on a non-Promethion file!", MsgBoxStyle.Exclamation)
            Return False
        End If

        zargz = Replace(zargz, " = ", " ")
        zargz = Replace(zargz, "  ", " ")
        zargz = Replace(zargz, vbTab, " ")
        zargz = Replace(zargz, "  ", " ")   ' extra spaces confuse the routine
        Dim myitems() = Split(zargz, myDelimiter)
        ' Lower-casing zargz here means MakeEthoscanList below receives the lower-case string,
        ' whereas Interpret_Ethoscan_List passes it in its original case.
        zargz = LCase(zargz)
        ' Both arrays come from the same normalized text, so an index into one addresses the same
        ' token in the other. read_channel relies on this to read channel names in their original
        ' case.
        Dim myLcaseItems() = Split(zargz, myDelimiter)    ' ease the parsing by considering only lower-case items

        k0 = UBound(myLcaseItems)

        ' By default the range spans every sample; "selected" can replace it with the cursor
        ' range.
        MyFromSample = 0
        MyToSample = ALVAREL.Samples - 1
        minsleep = 1.0
        maxsleep = 60.0
        wheelcm = 11.43
        foodsd = 0.05
        watersd = 0.02
        masscv = 5.0
        minms = 10.0
        NumberOfChannels = 0
        ' Slots 1 to 20 are preallocated with "mean" as the default code, and slot 0 is not used.
        ' read_channel grows the arrays past 20 when needed.
        ReDim channelNumbers(20), selectMeasures(20), selectCodes(20)
        For j = 1 To 20
            selectCodes(j) = "mean"
        Next j
        ' Output defaults to percentages with the wheel included.
        dendro = False
        justmeters = False
        meters_hour = False
        justperc = True
        withwheel = True
        withwheel = True

        ' Parsing starts at token 1, and the selection keywords behave as in
        ' Interpret_Ethoscan_List, except that no count of selected animals is kept.
        For j = 1 To k0
            Select Case myLcaseItems(j)
                Case "start_animal", "start_cage", "from_animal", "from_cage"
                    j += 1
                    animal = GetValue(myLcaseItems(j), 0)
                Case "end_animal", "end_cage", "to_animal", "to_cage"
                    j += 1
                    k = GetValue(myLcaseItems(j), 0)
                    For i = animal To k
                        If ExistsSuffix(i) Then animalN(i) = True
                    Next i
                Case "destination", "to"
                    j += 1
                    DemandedToDestination = myLcaseItems(j)
                Case "animals"            ' do all the animals
                    If myLcaseItems(j + 1) = "all" Then
                        For i = 1 To 64
                            If ExistsSuffix(i) Then animalN(i) = True
                        Next i
                    Else
                        For nz = j + 1 To k0
                            If myLcaseItems(nz) <> "" Then
                                i2 = CInt(Val(myLcaseItems(nz)))
                                If i2 < 1 Then Exit For
                                If ExistsSuffix(i2) Then animalN(i2) = True
                            End If
                        Next
                    End If
                    Exit For
                ' all_samples is accepted but changes nothing, since the full range is already the
                ' default.
                Case "all_samples"
                Case "dendro", "dendrogram"
                    dendro = True
                ' The three output modes clear one another, so the last one given wins and exactly
                ' one stays set.
                Case "meters", "distance"
                    justmeters = True
                    justperc = False
                    meters_hour = False
                Case "meters_hour"
                    meters_hour = True
                    justperc = False
                    justmeters = False
                Case "percent", "percentage"
                    justmeters = False
                    justperc = True
                    meters_hour = False
                Case "selected"
                    MyFromSample = zCursor.FromSample
                    MyToSample = zCursor.ToSample
                Case "no_wheel", "nowheel"
                    withwheel = False
                Case "wheel", "with_wheel"
                    withwheel = True
                ' Each numeric option consumes the following token as its value.
                Case "min_slnge_sec"
                    j += 1
                    minsleep = GetValue(myLcaseItems(j), 0)
                Case "max_slnge_sec"
                    j += 1
                    maxsleep = GetValue(myLcaseItems(j), 0)
                Case "wheel_cm"
                    j += 1
                    wheelcm = GetValue(myLcaseItems(j), 0)
                Case "food_sd"
                    j += 1
                    foodsd = GetValue(myLcaseItems(j), 0)
                Case "water_sd"
                    j += 1
                    watersd = GetValue(myLcaseItems(j), 0)
                Case "mass_cv"
                    j += 1
                    masscv = GetValue(myLcaseItems(j), 0)
                Case "min_mass_sec"
                    j += 1
                    minms = GetValue(myLcaseItems(j), 0)
                Case "numeric_codes"
                    numericcodes = True
                Case "read_channel", "read_channels"
                    ' expected syntax: "Read_Channel[s] name1:value name2   "   Blank terminates
                    mindom = 0
                    ' Every remaining token is taken as a channel. The name is read from myitems
                    ' to keep its case, and the code after a colon is lower-cased. E.g.
                    ' "EfodA:sum" gives name EfodA and code sum.
                    For i = j + 1 To UBound(myLcaseItems)
                        mychar = Trim(myitems(i))
                        parIndex = InStr(mychar, ":")
                        ' A colon at the start or end of a token, or no colon at all, leaves the
                        ' whole token as the name with code "mean".
                        If parIndex > 1 And parIndex < Len(mychar) Then
                            z = Mid(LCase(mychar), parIndex + 1, Len(mychar))
                            mychar = Mid(mychar, 1, parIndex - 1)
                        Else
                            z = "mean"
                        End If
                        parIndex = GetChannelNumber(mychar)
                        ' Tokens for which GetChannelNumber returns a negative number are dropped
                        ' without error. mindom counts only accepted channels, so entries are
                        ' packed from slot 1 upward.
                        If parIndex >= 0 Then
                            mindom += 1
                            If mindom > UBound(channelNumbers) Then
                                ReDim Preserve channelNumbers(mindom)
                                ReDim Preserve selectMeasures(mindom)
                                ReDim Preserve selectCodes(mindom)
                            End If
                            channelNumbers(mindom) = parIndex
                            selectMeasures(mindom) = mychar
                            selectCodes(mindom) = z
                        End If
                    Next i
                    NumberOfChannels = mindom


                    Exit For    ' the code has run through all of the channels.
                ' Any other keyword aborts the whole command with a message.
                Case Else
                    MsgBox("Syntax error in Make_EthoScan_LocoBudget: " & myLcaseItems(j), MsgBoxStyle.Critical)
                    Return False
            End Select
        Next

        If MyToSample - MyFromSample < 100 Then     ' reset the default whole range
            ' E.g. a cursor selection from 500 to 550 spans only 50 samples and is replaced by the
            ' whole range.
            MyFromSample = 0
            MyToSample = ALVAREL.Samples - 1
        End If

        ' get cage interval
        Dim separator As String = vbTab

        ' These indices give each channel's slot in chans, totvals and nhols, and so its column
        ' order in the output and header.
        i_efoda = 1 : i_tfoda = 2 : i_dwatra = 3 : i_twatra = 4 : i_wheel = 5 : i_ihome = 6 : i_thome = 7 : i_llnge = 8 : i_slnge = 9 : i_efodb = 10 : i_tfodb = 11 : i_dwatrb = 12 : i_twatrb = 13

        ' Only slots 1 to 13 are filled. The names are lower-case because they are compared with
        ' the lower-cased field 6 of each row.
        ReDim chans(16)
        chans(1) = "efoda"
        chans(2) = "tfoda"
        chans(3) = "dwatra"
        chans(4) = "twatra"
        chans(5) = "wheel"
        chans(6) = "ihome"
        chans(7) = "thome"
        chans(8) = "llnge"
        chans(9) = "slnge"
        chans(10) = "efodb"
        chans(11) = "tfodb"
        chans(12) = "dwatrb"
        chans(13) = "twatrb"

        ' In dendro mode neither the header nor the animal column is written, leaving only the
        ' numeric values.
        If dendro Then
            result = ""
        Else
            If withwheel Then
                result = "Animal" & separator & "EfodA" & separator & "TfodA" & separator & "DWatrA" & separator & "TWatrA" & separator & "Wheel" & separator & "IHome" & separator & "THome" & separator & "LLnge" & separator & "SLnge" & separator & "EfodB" & separator & "TfodB" & separator & "DWatrB" & separator & "TWatrB" & vbCrLf
            Else
                result = "Animal" & separator & "EfodA" & separator & "TfodA" & separator & "DWatrA" & separator & "TWatrA" & separator & "IHome" & separator & "THome" & separator & "LLnge" & separator & "SLnge" & separator & "EfodB" & separator & "TfodB" & separator & "DWatrB" & separator & "TWatrB" & vbCrLf
            End If
        End If

        For cic = 1 To MyDarkRed
            prevresult = ""
            ' Each selected animal's list is fetched with False as the last argument. Animals that
            ' are not selected or return nothing are skipped.
            If animalN(cic) Then prevresult = MakeEthoscanList(cic, zargz, False)
            If prevresult <> "" Then
                ' The accumulators are fresh for each animal. Index 0 collects rows whose field 6
                ' matches no channel, and it is left out of the totals.
                ReDim nhols(14), totvals(14)
                fullCsvRecord = Split(prevresult, vbCrLf)

                mindom = 0
                ' mindom first serves as the starting row, skipping a header line that begins with
                ' "ani". It is then reused inside the loop as the channel index.
                If Mid(LCase(fullCsvRecord(0)), 1, 3) = "ani" Then mindom = 1

                For j = mindom To UBound(fullCsvRecord)
                    items = Split(fullCsvRecord(j), vbTab)
                    ' Only rows with at least 12 tab-separated fields are counted; shorter rows,
                    ' such as an empty trailing line, are skipped.
                    If UBound(items) > 10 Then

                        MyModality = LCase(items(6))
                        If numericcodes Then
                            mindom = CInt(Val(MyModality))
                        Else
                            ' After an unmatched search the loop leaves mindom at 14, which is
                            ' then mapped to 0.
                            For mindom = 1 To 13
                                If MyModality = chans(mindom) Then
                                    Exit For
                                End If
                            Next
                            If mindom > 13 Then mindom = 0
                        End If
                        ' Each row adds field 5 to its channel's duration and field 11 divided by
                        ' 100 to its distance. IHome rows add duration only, so the IHome column
                        ' is always zero.
                        If mindom <> i_wheel Then
                            If mindom <> i_ihome Then totvals(mindom) += Val(items(11)) / 100
                            nhols(mindom) += Val(items(5))
                        Else
                            If withwheel Then
                                ' Wheel rows take their distance from field 7 times π times
                                ' wheelcm, divided by 100. E.g. 10 in field 7 with wheelcm 11.43
                                ' gives 10 * 11.43 * 3.1415 / 100 ≈ 3.59. With no_wheel, wheel
                                ' rows add nothing, so they drop out of the totals and
                                ' percentages.
                                totvals(mindom) += Val(items(7)) * wheelcm * 3.1415 / 100
                                nhols(mindom) += Val(items(5))
                            End If
                        End If
                    End If
                Next
                chtot = 0.0
                totHols = 0.0
                For j = 1 To 13
                    chtot += totvals(j)
                    totHols += nhols(j)
                Next
                ' Animals with no distance or no duration produce no row, which also keeps the
                ' divisions below away from zero.
                If chtot > 0 And totHols > 0 Then
                    If Not dendro Then result = result & Format(cic, "") & separator


                    ' find the values to be exported:
                    For j = 1 To 13
                        prevresult = ""

                        If justmeters Then prevresult = Format(totvals(j), "#0.00") & separator
                        If meters_hour Then
                            ' The summed field 5 durations are taken as seconds. E.g. 7200 s gives
                            ' 2 h, and a total of 30 prints as 15.000.
                            hours = totHols / 3600.0
                            prevresult = Format(totvals(j) / hours, "#0.000") & separator
                        End If
                        ' E.g. a channel holding 2.5 out of an animal total of 10 prints as 25.00.
                        If justperc Then prevresult = Format(100.0F * totvals(j) / chtot, "00.00") & separator
                        ' With no_wheel the wheel column is dropped, matching the shorter header.
                        If withwheel = False And j = i_wheel Then prevresult = ""

                        If prevresult <> "" Then result = result & prevresult
                    Next j

                    ' get rid of the extra "tab" char at the end
                    parIndex = InStrRev(result, separator)
                    If parIndex > Len(result) - 3 Then result = Mid(result, 1, parIndex - 1)

                    ' then add the carriage return
                    result = result & vbCrLf
                End If

            End If
        Next
        result = Trim(result)

        ' Destinations behave as in Interpret_Ethoscan_List, and an unknown one still returns
        ' True.
        Select Case DemandedToDestination
            Case "clipboard"
                Clipboard.Clear()
                ' Without records the clipboard is left empty, as SetText refuses empty text.
                If result <> "" Then Clipboard.SetText(result)
            Case "string"
                Macro.MacroString2 = result
            Case "spreadsheet"
                StringToSpreadSheet(result, False)
            Case Else
        End Select

        Return True
    End Function


End Module
