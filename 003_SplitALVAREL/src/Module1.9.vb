Imports LibDataAnalysis.DataAnalysis
Imports LibExpeData.ExpeData
Imports NLog

Partial Public Module Module1

#Region "Macro instructions"

    Function Interpret_Extract_Columns(a As String) As Boolean  ' MACRO FUNCTION

        ' Macro syntax: Extract_Columns Delim = ~z[dataDelim], Begin_With = "~z[fromSample]", End_With = "~z[toSample]", Sampling = ~z[smplRate], Rate_with_data = ~z[DataWithinSmplRate], generate_rates = ~z[GenRates]
        '               :Source=<src_chnl_name>, Column_Title=<criterion_column_title>, Criterion=<criterion_channel>, Destination=spreadsheet | clipboard,
        '               International_date=true, CLEAR_FIRST=true, FROM=<criterion_value|first|first_valid> to <criterion_value|last>
        '               extraction_proc=average|most_level|zenith|nadir, extraction_type=range|sd, percentage=33

        ' Given the name of the Criterion_column_title and corresponding values in the Criterion_channel,
        ' extract the source channel values from the criterion_value to the last criterion_value.
        '
        ' Within the Macro the following variables must be assigned:
        '  Source_channel_name:
        '       The name of the channel from which the values are extracted
        '  Criterion_column_title:
        '       The name of the column that contains the values defined in this macro
        '  Criterion_channel_name
        '       The name of the channel where the criterion values are compared to the criterion value
        '       This criterion channel may contain only integer values
        '  Criterion values
        '       The columns are defined as per value in the criterion channel.
        '  FROM and TO
        '       define the range of criterion values to be extracted.
        '       first, start or first_valid stands for the smallest positive criterion value, last or end for the largest
        '
        ' Parameter(optional): clear_first: The clipboard is first cleared

        Dim WindowSamples As Integer
        Dim ToSample As Integer
        Dim criteria As Single
        Dim criteriaEnd As Single
        Dim Are(10, 10) As String

        ' These replacements turn "key = value" into adjacent tokens, so each key below reads its
        ' value from the next token.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        Dim zArg() As String = Split(a, Chr(32))
        Dim Ub As Integer = UBound(zArg)
        ' Grows the token array so that the "i += 1" look-ahead after a key can never index past
        ' the end. The loop still stops at Ub, and the extra slots stay Nothing. Example: 5 tokens
        ' give Ub = 4 and an array of 9 slots.
        ReDim Preserve zArg(Ub * 2)
        Dim zSrc As String = ""
        Dim zCol As String = ""
        Dim zCriTitle As String = ""
        Dim zClear As Boolean = False
        Dim zDestination As String = "spreadsheet"
        Dim decimalPlaces As Integer = -1
        Dim selZLimit As Integer = -1
        Dim selZRef As Integer = -1
        ' Parse the macro argument
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            selZRef = zCursor.FromSample
            selZLimit = zCursor.ToSample
        End If
        ' Clamps the range to the channel's samples, from 0 to Samples - 1.
        If selZRef < 0 Then selZRef = 0
        If selZLimit < 0 Or selZLimit >= ALVAREL.Samples Then selZLimit = ALVAREL.Samples - 1

        Dim zPercentage As Single
        Dim interDate As Boolean  ' International_date
        Dim zExtract As Boolean
        Dim zChnlName As String = ""
        Dim zChnlTitle As String = ""
        Dim zCriterion As String = ""
        Dim zExtType As String = ""
        Dim zExtProc As String = ""
        interDate = False

        Dim aStr As Text.StringBuilder
        Dim sFormat As String
        Dim numb As Double
        Dim kRow As Integer
        Dim i As Integer
        Dim j As Integer

        ' Token 0 is the macro command itself, so parsing starts at 1.
        For i = 1 To Ub
            Select Case LCase(zArg(i))
                Case "source_channel", "source"
                    i += 1
                    zChnlName = zArg(i)
                Case "column_title", "title"
                    i += 1
                    zChnlTitle = zArg(i)
                Case "criterion_channel", "criterion"
                    i += 1
                    zCriterion = zArg(i)
                Case "destination"
                    i += 1
                    zDestination = LCase(zArg(i))

                Case "international_date"
                    interDate = True

                Case "clear_first"
                    zClear = True
                Case "from"
                    i += 1
                    If zArg(i) = "first" Or zArg(i) = "start" Or zArg(i) = "first_valid" Then
                        ' -1000 marks "first". After the scan it becomes the smallest positive
                        ' criterion value.
                        criteria = -1000                          ' till start
                    Else
                        criteria = GetValue(zArg(i), 0)             ' Extract with loop
                    End If

                Case "to"
                    i += 1
                    If zArg(i) = "last" Or zArg(i) = "end" Then
                        ' 10000 marks "last". After the scan it becomes the largest positive
                        ' criterion value.
                        criteriaEnd = 10000
                    Else
                        If zArg(i) = "first" Or zArg(i) = "start" Or zArg(i) = "first_valid" Then        ' extract till start
                            criteriaEnd = -1000
                        Else
                            criteriaEnd = GetValue(zArg(i), 0)         ' extract with loop
                        End If
                    End If
                Case "extraction_type"
                    i += 1
                    zExtType = zArg(i)

                Case "extraction_proc", "extraction_procedure"
                    i += 1
                    zExtProc = zArg(i)

                Case "percentage", "percent"
                    i += 1
                    zPercentage = Val(zArg(i))

                Case "decimal_places"
                    i += 1
                    decimalPlaces = Val(zArg(i))

                Case "user_vars"
                    zExtract = True
            End Select
        Next i

        ' Statistics variables initiation
        Dim SectionSum As Double = 0
        Dim zAveCount As Integer = 0
        Dim SectionSumSq As Double = 0
        Dim zAveAccu As Double = 0
        Dim zSqAccu As Double
        Dim zVal As Single
        Dim zLargest As Double
        Dim zSmallest As Double
        Dim zCount As Integer

        If zDestination = "clipboard" Then
            ' The clipboard is kept unless clear_first is given, so the later branch can append
            ' new columns to the text already there.
            If zClear Or Not Clipboard.ContainsText Then
                Clipboard.Clear()
            End If
        End If
        aStr = New Text.StringBuilder("")

        sFormat = ""
        ' Builds a format with a fixed number of decimals. Example: 2 gives "########0.00". With
        ' -1 the format stays empty and values are written unformatted.
        If decimalPlaces >= 0 Then
            sFormat = "########0"
            If decimalPlaces > 0 Then
                sFormat &= "."
            End If
            For kRow = 1 To decimalPlaces
                sFormat &= "0"
            Next kRow
        End If


        ' partially check the criterion channel for integer only values
        Dim jFound As Integer
        Dim k As Integer

        Dim iMinCriteria As Integer
        Dim iMaxCriteria As Integer
        Dim jMinText As String

        Dim iCh As Integer
        Dim jCrit As Integer
        Dim iCrita As Integer
        Dim iNthFound As Integer
        Dim jFind As Boolean
        Dim iDisDeStart As Integer
        Dim iDisDeEnd As Integer
        Dim iCritaPos As Integer
        Dim ColumnTitle As String
        Dim zStr As String
        Dim iTotal As Integer
        Dim zLines() As String

        If LCase(zChnlName) <> "[date_and_time]" Then
            iCh = GetChannelNumber(zChnlName)
            If iCh < 0 Then
                ALVAREL.ErrorString = "Extract data: Source channel " & zChnlName & " does not exist."
                Return False
            End If
        Else
            iCh = -1
        End If

        jCrit = GetChannelNumber(zCriterion)

        If jCrit < 0 Then
            ALVAREL.ErrorString = "Extract data: Criterion channel " & zCriterion & " does not exist."
            Return False
        End If

        jFound = 0
        ' Only positive criterion values count. If there are none, the minimum stays 100000 and
        ' the maximum stays 0.
        iMinCriteria = 100000
        iMaxCriteria = 0
        For k = selZRef To selZLimit
            ' Check if integer only
            If zData(jCrit)(k) <> Int(zData(jCrit)(k)) Then
                jFound = 1
                Exit For
            End If
            ' acquire min and max criteria
            If zData(jCrit)(k) > 0 And zData(jCrit)(k) < iMinCriteria Then iMinCriteria = zData(jCrit)(k)
            If zData(jCrit)(k) > 0 And zData(jCrit)(k) > iMaxCriteria Then iMaxCriteria = zData(jCrit)(k)
        Next k

        If jFound = 1 Then
            ALVAREL.ErrorString = "Extract_Data: Criterion channel " & zCriterion & " must be integers only!"
            Return False
        End If

        If criteriaEnd = 10000 Then
            criteriaEnd = iMaxCriteria
        End If
        If criteria = -1000 Then
            criteria = iMinCriteria
            ' With FROM first, a TO below the smallest value is raised to it, so at least one
            ' value is processed.
            If criteriaEnd < iMinCriteria Then criteriaEnd = iMinCriteria
        End If
        Dim iResult As Integer
        If Not zExtract Then
            If zDestination = "spreadsheet" Then
                SpreadSheet.Row = 0
                iResult = -1
                SpreadSheet.Col = -1
                ' Finds the first column with an empty title and keeps five spare columns ahead.
                ' The search stops past column 1000.
                Do
                    SpreadSheet.Col += 1
                    If Spread_GetTitle(SpreadSheet.Col) = "" Then Exit Do
                    If SpreadSheet.Col >= FrmSplitALVAREL.DGV1.ColumnCount - 5 Then
                        If SpreadSheet.Col > 1000 Then Exit Do
                        FrmSplitALVAREL.DGV1.Columns.Add("", "")
                    End If
                Loop
                If SpreadSheet.Col > 1000 Then
                    ALVAREL.ErrorString = "Column limit of 1000 (!) exceeded"
                    Return False
                End If
            ElseIf zDestination = "clipboard" Then
                ' Find the total number of criterion values available
                iTotal = 0
                ' Counts the separate runs of each value from FROM to TO and keeps the largest
                ' count, as each value's sections fill the rows of its own column. The inner loop
                ' skips the rest of each run so that it counts once. A missing FROM value stops
                ' the count at 0.
                For iCrita = CInt(criteria) To CInt(criteriaEnd)
                    iNthFound = 0
                    For j = selZRef To selZLimit
                        If zData(jCrit)(j) = iCrita Then
                            iNthFound += 1
                            Do Until j >= selZLimit - 1
                                j += 1
                                If zData(jCrit)(j) <> iCrita Then Exit Do
                            Loop
                        End If
                    Next j
                    If iNthFound > iTotal Then iTotal = iNthFound
                    If iTotal < 1 Then Exit For
                Next iCrita
                If iTotal < 1 Then
                    ALVAREL.ErrorString = "Extract_Data: Criterion value" & Str(criteria) & " not found."
                    Return False
                End If
                ' Adds 110% to the count, giving about 2.1 times as many rows. Example: 10 runs
                ' give 21 rows.
                iTotal += iTotal * 1.1
                ' Appended to the clipboard's text, the table needs a row for each of its lines.
                If Clipboard.ContainsText Then iTotal = Math.Max(iTotal, UBound(Split(Clipboard.GetText, vbCrLf)))
                iResult = 0
                ' Row 0 holds the column titles, and there is one column per criterion value from
                ' FROM to TO.
                ReDim Are(iTotal, CInt(criteriaEnd - criteria + 1))
            End If
        End If
        ' For clipboard output this makes the first title step land on column 0.
        iResult -= 1
        For iCrita = CInt(criteria) To CInt(criteriaEnd)
            ' Find the starting point of the criteria found
            iNthFound = 0
            jFind = False
            For i = selZRef To selZLimit
                If zData(jCrit)(i) = iCrita Then
                    jFind = True
                    Exit For
                End If
            Next i
            If jFind Then
                For k = selZRef To selZLimit
                    GetCriterionSection(k, jCrit, iCrita, iDisDeStart, iDisDeEnd)
                    ' The search runs on to the end of the data, so a section starting past the
                    ' selection is not taken.
                    If iDisDeStart <> -1 And iDisDeStart <= selZLimit Then
                        ' The window length is the section length times the percentage, and never
                        ' less than 1. Example: a section from 200 to 299 at 33% gives 99 * 0.33 =
                        ' 32.67, stored as 33. A missing percentage gives 0, which becomes 1.
                        WindowSamples = iDisDeEnd - iDisDeStart
                        WindowSamples = WindowSamples * (zPercentage / 100)
                        If WindowSamples < 1 Then WindowSamples = 1
                        If LCase(zChnlName) <> "[date_and_time]" Then ' find the selected sample to extract
                            Select Case LCase(zExtProc)
                                Case "most_level"
                                    iCritaPos = FindLevelSection(iDisDeStart, iDisDeEnd, WindowSamples, iCh)
                                Case "zenith"
                                    iCritaPos = FindZenithSection(iDisDeStart, iDisDeEnd, WindowSamples, iCh)
                                Case "nadir"
                                    iCritaPos = FindNadirSection(iDisDeStart, iDisDeEnd, WindowSamples, iCh)
                                Case "middle"
                                    ' Centres the window in the section. Example: a section from
                                    ' 200 to 299 with WindowSamples 33 gives 200 + 49 - 16 = 233.
                                    iCritaPos = iDisDeStart + (iDisDeEnd - iDisDeStart) \ 2 - WindowSamples \ 2
                                Case "start"
                                    iCritaPos = iDisDeStart + WindowSamples - 1
                                Case "end"
                                    iCritaPos = iDisDeEnd - WindowSamples - 5  ' just a little away from the end
                                    If iCritaPos < iDisDeStart Then iCritaPos = iDisDeStart
                                Case Else
                                    WindowSamples = iDisDeEnd - iDisDeStart
                                    iCritaPos = iDisDeStart
                            End Select
                            If zExtType = "range" Then
                                zLargest = -(10 ^ 32)
                                zSmallest = 10 ^ 32
                                ' The bounds are inclusive, so each window covers WindowSamples + 1
                                ' samples.
                                For j = iCritaPos To iCritaPos + WindowSamples
                                    zVal = zData(iCh)(j)
                                    If zVal > zLargest Then zLargest = zVal
                                    If zVal < zSmallest Then zSmallest = zVal
                                Next j
                                zVal = zLargest - zSmallest
                            ElseIf zExtType = "sd" Or zExtType = "std_dev" Then ' Standard deviation
                                zAveAccu = 0
                                zSqAccu = 0
                                zCount = 0
                                For j = iCritaPos To iCritaPos + WindowSamples
                                    zAveAccu += zData(iCh)(j)
                                    zSqAccu += zData(iCh)(j) ^ 2
                                    zCount += 1
                                Next j
                                ' Sum of squares minus sum²/n is the sum of squared deviations.
                                ' Rounding can push it slightly below zero, hence the clamp, and n
                                ' - 1 gives the sample deviation. Example: for 2, 4, 6 this is 56
                                ' - 144/3 = 8, then 8/2 = 4, so the SD is 2.
                                zAveAccu = zSqAccu - zAveAccu ^ 2 / zCount
                                If zAveAccu < 0 Then zAveAccu = 0
                                If zCount > 1 Then
                                    zVal = Math.Sqrt(zAveAccu / (zCount - 1))
                                Else
                                    zVal = 0
                                End If
                            Else    ' Assume average
                                zAveAccu = 0
                                zCount = 0
                                For j = iCritaPos To iCritaPos + WindowSamples
                                    zAveAccu += zData(iCh)(j)
                                    zCount += 1
                                Next j
                                zVal = zAveAccu / zCount
                            End If
                            ' Extract user variables
                            SectionSum += zVal
                            zAveCount += 1
                            SectionSumSq += zVal * zVal

                            If Not zExtract Then
                                If iNthFound = 0 Then
                                    If zChnlTitle = "" Then
                                        ColumnTitle = zChnlName
                                        ' The title is the source name up to its last underscore,
                                        ' plus the criterion value. Example: "Pressure_raw" with
                                        ' value 3 gives "Pressure_3". An underscore at position 1
                                        ' is kept.
                                        If InStrRev(ColumnTitle, "_") > 1 Then
                                            ColumnTitle = Mid(ColumnTitle, 1, InStrRev(ColumnTitle, "_") - 1)
                                        End If
                                        ColumnTitle &= "_" & Format(iCrita, "")
                                        iResult += 1
                                    Else
                                        ColumnTitle = zChnlTitle
                                        iResult += 1
                                    End If
                                    If zDestination = "spreadsheet" Then
                                        If Spread_GetTitle(SpreadSheet.Col) <> "" Then SpreadSheet.Col += 1 ' the next criterion value gets the next column
                                        Spread_SetTitle(SpreadSheet.Col, ColumnTitle)
                                        ' Set to -1 so that the first increment writes the first
                                        ' value to row 0.
                                        SpreadSheet.Row = -1
                                    ElseIf zDestination = "clipboard" Then
                                        Are(0, iResult) = ColumnTitle
                                    End If
                                End If     ' if not
                                iNthFound += 1
                                If zDestination = "spreadsheet" Then
                                    SpreadSheet.Row += 1
                                    ' Keeps at least five rows spare by adding 100 rows at a time.
                                    If SpreadSheet.Row >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                                        FrmSplitALVAREL.DGV1.Rows.Add(100)
                                    End If
                                    FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value = Format(zVal, sFormat)
                                ElseIf zDestination = "clipboard" Then
                                    ' Row 0 holds the title, so the nth section goes to row n.
                                    Are(iNthFound, iResult) = Format(zVal, sFormat)
                                End If  ' end of destination
                            End If       ' if not exact
                        Else
                            If Not zExtract Then
                                If iNthFound = 0 Then
                                    iResult += 1
                                    If zDestination = "spreadsheet" Then
                                        If Spread_GetTitle(SpreadSheet.Col) <> "" Then SpreadSheet.Col += 1 ' the next criterion value gets the next column
                                        Spread_SetTitle(SpreadSheet.Col, "Date_Time_" & Format(iCrita, ""))
                                        SpreadSheet.Row = -1
                                    ElseIf zDestination = "clipboard" Then
                                        Are(0, iResult) = "Date_Time_" & Format(iCrita, "")
                                    End If
                                End If
                                iNthFound += 1
                                If zDestination = "spreadsheet" Then
                                    ' Dates are taken at the position of the centred window.
                                    iCritaPos = iDisDeStart + (iDisDeEnd - iDisDeStart) \ 2 - WindowSamples \ 2
                                    SpreadSheet.Row += 1
                                    If SpreadSheet.Row >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                                        FrmSplitALVAREL.DGV1.Rows.Add(100)
                                    End If
                                    If interDate Then
                                        FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value =
                                             GetSampleDateAndTime(iCritaPos, 5, vbTab)
                                    Else
                                        FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value =
                                             GetSampleDateAndTime(iCritaPos, 3, vbTab)
                                    End If
                                ElseIf zDestination = "clipboard" Then
                                    iCritaPos = iDisDeStart + (iDisDeEnd - iDisDeStart) \ 2 - WindowSamples \ 2
                                    If interDate Then
                                        Are(iNthFound, iResult) = GetSampleDateAndTime(iCritaPos, 5, vbTab)
                                    Else
                                        Are(iNthFound, iResult) = GetSampleDateAndTime(iCritaPos, 3, vbTab)
                                    End If
                                End If ' destination
                            End If ' not exact
                        End If 'selected channel
                        ' Continues the scan after the section just handled.
                        k = iDisDeEnd + 1
                    End If  'disDeStart
                Next k
            End If 'jFInd

        Next iCrita
        If zExtract Then
            ' Place user variable if statistic extract
            If zAveCount > 0 Then
                ' UserVars 1 is the mean of the section results, 2 their sample standard deviation
                ' and 3 the number of sections.
                ALVAREL.UserVars(1) = SectionSum / zAveCount
                zAveAccu = SectionSumSq - SectionSum ^ 2 / zAveCount
                If zAveAccu < 0 Then zAveAccu = 0
                If zAveCount > 1 Then
                    zAveAccu = Math.Sqrt(zAveAccu / (zAveCount - 1))
                Else
                    zAveAccu = 0
                End If
                ALVAREL.UserVars(2) = zAveAccu
                ALVAREL.UserVars(3) = zAveCount
            Else
                ALVAREL.UserVars(1) = 0
                ALVAREL.UserVars(2) = 0
                ALVAREL.UserVars(3) = 0
            End If
            ' With user_vars, no column or clipboard text is written.
            Return True
        End If

        If zDestination = "spreadsheet" Then
            SpreadSheet.Col += 1
            ' assign column click to event DGV_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV1.ColumnHeaderMouseClick
            For iCh = 0 To FrmSplitALVAREL.DGV1.Columns.Count - 1
                ' Programmatic mode leaves sorting to the header-click handler, because the grid
                ' does not sort on its own.
                FrmSplitALVAREL.DGV1.Columns.Item(iCh).SortMode = DataGridViewColumnSortMode.Programmatic
            Next iCh
        ElseIf zDestination = "clipboard" Then
            If zClear Or Not Clipboard.ContainsText Then
                ' The buffer is sized at 15 characters per cell, doubled. A Mid$ assignment never
                ' lengthens a string, so text beyond the buffer is dropped. Trim later removes the
                ' unused trailing spaces.
                iNthFound = 15 * CInt(iTotal * (criteriaEnd - criteria + 1))
                sFormat = Space(iNthFound * 2)
                iNthFound = 1
                For j = 0 To UBound(Are) - 1
                    ' Fields are tab-separated, an empty cell keeping its place, and CrLf follows
                    ' the last column. Rows past the last section hold only tabs and are left out.
                    zStr = ""
                    For i = 0 To UBound(Are, 2) - 1
                        If i > 0 Then zStr &= vbTab
                        zStr &= Trim(Are(j, i))
                    Next i
                    If Replace(zStr, vbTab, "") <> "" Then
                        zStr &= vbCrLf
                        Mid$(sFormat, iNthFound, Len(zStr)) = zStr
                        iNthFound += Len(zStr)
                    End If
                Next j
                sFormat = Trim(sFormat)
                Clipboard.SetText(sFormat)
            Else
                ' Append mode: row j of the table is added to the end of existing clipboard line
                ' j. Stops at the first empty line.
                zStr = Clipboard.GetText
                zLines = Split(zStr, vbCrLf)
                aStr.Clear()
                For j = 0 To UBound(zLines)
                    If zLines(j) <> "" Then
                        aStr.Append(zLines(j) & vbTab)
                        For i = 0 To UBound(Are, 2) - 1
                            If i > 0 Then aStr.Append(vbTab)
                            aStr.Append(Are(j, i))
                        Next i
                        aStr.Append(Are(j, UBound(Are, 2)) & vbCrLf)
                    Else
                        Exit For
                    End If
                Next j
                ' The clipboard is only replaced when the combined text is longer than 10
                ' characters.
                If Len(aStr.ToString) > 10 Then
                    Clipboard.Clear()
                    Clipboard.SetText(aStr.ToString)
                End If
            End If
        End If

        ' An empty ErrorString signals success to the caller.
        ALVAREL.ErrorString = ""
        Return True
    End Function

    ''' <summary>
    ''' DisDeStart is -1 when EqualTo is not found, or is found only at the last sample. Otherwise
    ''' DisDeEnd is the last index of that run. DisDeEnd is left unchanged when DisDeStart is -1.
    ''' </summary>
    Sub GetCriterionSection111(StartAt As Integer, ThisChannel As Integer, EqualTo As Single, ByRef DisDeStart As Integer, ByRef DisDeEnd As Integer)
        ' Gets the start of the next occurrence of EqualTo in the Channel with number ThisChannel. Returns the position where it does and does not occur.
        Dim f As Single
        Dim i As Integer

        For i = StartAt To ALVAREL.Samples - 1
            f = zData(ThisChannel)(i)
            If f = EqualTo Then Exit For
        Next i
        If f = EqualTo And i < ALVAREL.Samples - 1 Then
            DisDeStart = i
        Else
            DisDeStart = -1
            Exit Sub
        End If

        For i = DisDeStart + 1 To ALVAREL.Samples - 1
            f = zData(ThisChannel)(i)
            If f <> EqualTo Then Exit For
        Next i
        DisDeEnd = i - 1
    End Sub

    ''' <summary>
    ''' The clipboard text needs a title line and at least one data line. Otherwise it returns False
    ''' and leaves the clipboard unchanged.
    ''' </summary>
    Public Function Do_Column_Title(Column As String, Optional Destination As String = "clipboard",
                                     Optional DecimalPoints As Integer = -1, Optional zRow As Integer = 0,
                                     Optional zColumn As Integer = 0) As Boolean
        ' Inserts the given column title in the title line, at the column of the last data field
        Select Case LCase(Destination)
            Case "clipboard"
                If Not Clipboard.ContainsText Then Return False
                Dim zText As String = Clipboard.GetText()
                If zText = "" Then Return False
                ' Line breaks that end the text are left out, so the last line is the last data line.
                Dim zRows() As String = Split(zText.TrimEnd(vbCrLf.ToCharArray()), vbCrLf)
                If UBound(zRows) < 1 Then Return False
                ' After spliting titles, titles are not compared. Eastablished delimiter may be different
                Dim zRowTitle() As String = Split(zRows(0), ALVAREL.Delimiter)
                Dim sData As String
                ' Everything after the first CrLf is kept unchanged as the data part.
                Dim i As Integer = InStr(zText, vbCrLf)
                If i > 0 Then
                    sData = Mid(zText, i + 2, Len(zText))
                Else
                    Return False
                End If

                ' The title field at the index of the last field of the last line is replaced.
                ' Example: a last line with 4 fields replaces title 3.
                Dim zRowData() As String = Split(zRows(UBound(zRows)), ALVAREL.Delimiter)
                zRowTitle(UBound(zRowData)) = Column
                Dim str = ""
                For k = 0 To UBound(zRowTitle) - 1
                    str &= zRowTitle(k) & ALVAREL.Delimiter
                Next k
                str &= zRowTitle(UBound(zRowTitle)) & vbCrLf

                zText = str & sData     'Put data together again

                Clipboard.SetText(zText)
            Case "spreadsheet"
                ' Renames the current spreadsheet column.
                FrmSplitALVAREL.DGV1.Columns(SpreadSheet.Col).Name = Column
        End Select
        Return True
    End Function

#End Region

End Module
