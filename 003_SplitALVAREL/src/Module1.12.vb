' Resolves script names to numbers, keeps the marker list ordered, converts sample indices and
' time text into dates and seconds, and moves the grid DGV1 to and from delimited text. GetValue
' reads shared recording state (ALVAREL, zData, zCursor, Macro) and the grid, and returns Missing
' for any name it cannot resolve. MarkerSort rewrites the global Markers array and ALVAREL.Markers
' in place. Each marker packs sample and code as code * 1000000 + sample. SpreadSheetToString
' writes a header line of column names, and StringToSpreadSheet reads such a header back into
' column names.
Option Strict Off
Option Explicit On

Imports LibDataAnalysis.Statistics
Imports LibDataAnalysis.Stats
Imports System.Text
Imports System.IO
Imports System.Globalization.CultureInfo
Imports LibDataAnalysis
Imports LibExpeData.ALVAREL

Partial Public Module Module1


    ''' <summary>
    ''' Tries, in order: a plain number, a fixed keyword, "var"/"col"/"k" prefixed references, names
    ''' declared in ALVAREL.UserVarNames, then parameters in ALVAREL.Remarks; Index picks the grid
    ''' row used by "colN" names.
    ''' </summary>
    Public Function GetValue(ThisVar As String, Optional Index As Integer = 0) As Single
        Dim k As Integer
        Dim FoundName As Boolean
        Dim tmpVar As Single
        Dim MaxVar As Single
        Dim MinVar As Single
        Dim i As Integer
        Dim j As Integer

        ' The length test runs before trimming, so a single non-digit character returns Missing
        ' before the keyword table is consulted.
        If Len(ThisVar) = 1 Then
            If Not IsNumeric(ThisVar) Then
                Return (Missing)
            End If
        End If

        ThisVar = Trim(ThisVar)
        ' Strips one pair of enclosing braces, so "{Samples}" resolves like "samples"; braces that
        ' do not both sit at the ends are kept.
        If InStr(ThisVar, "{") = 1 And InStr(ThisVar, "}") = Len(ThisVar) Then
            Mid(ThisVar, 1, 1) = " "
            Mid(ThisVar, Len(ThisVar), 1) = " "
            ThisVar = Trim(ThisVar)
        End If

        ThisVar = LCase(Trim(ThisVar))
        ' Numeric text is returned through Val, so "2.5" gives 2.5 regardless of the current
        ' culture.
        If (IsNumeric(ThisVar)) Then
            GetValue = Val(ThisVar)
            Exit Function
        End If

        Select Case ThisVar
            Case "pi"
                Return Math.PI
            Case "e"
                Return Math.E
            Case "recording_samples", "samples"
                Return ALVAREL.Samples
            Case "sampling_interval", "interval"
                Return ALVAREL.SInt
            Case "sampling_frequency", "frequency"
                ' Frequency is the reciprocal of the interval: SInt = 0.002 s gives 500; a zero
                ' interval is not guarded.
                Return 1 / ALVAREL.SInt
            Case "recording_markers", "markers"
                Return ALVAREL.Markers
            Case "julian_end_recording"
                Return (HoursSinceNewYear() / 24)
            Case "julian_start_recording"
                ' Start is the end minus the recording length in hours, in days: 3600 samples at 2
                ' s subtract 7200 s, which is 2 hours.
                Return ((HoursSinceNewYear() - ALVAREL.Samples * ALVAREL.SInt / 3600.0!) / 24)
            Case "active_suffix", "suffix"
                Dim ThisName As String

                ' The text after the last underscore of the active channel's unit name is parsed:
                ' "ch_12" gives 12, while "ch_" or a name without "_" gives -1.
                ThisName = ALVAREL.Units(ALVAREL.Active)
                i = InStrRev(ThisName, "_")
                If i > 0 And i < Len(ThisName) Then
                    GetValue = Val(Mid(ThisName, i + 1, Len(ThisName)))
                    Exit Function
                Else
                    Return (-1)
                End If
            Case "max_suffix"
                Return (MaxSuffix(True, ""))
            Case "min_suffix"
                Return (MinSuffix(True, ""))
            Case "true"
                Return 1
            Case "false"
                Return 0
            Case "start_selection"
                If zCursor.Selected Then
                    Return zCursor.FromSample
                Else
                    Return (-1)
                End If
            Case "end_selection"
                If zCursor.Selected Then
                    Return zCursor.ToSample
                Else
                    Return (-1)
                End If
            Case "selected", "selected_bool"
                ' CInt(True) is -1 in Visual Basic, so Abs turns the flag into 1 or 0.
                Return Math.Abs(CInt(zCursor.Selected))
            Case "selected_mean"
                If zCursor.Selected Then
                    tmpVar = 0
                    ' The bounds are inclusive: samples 10 to 19 sum ten values and divide by 10.
                    For k = zCursor.FromSample To zCursor.ToSample
                        tmpVar = tmpVar + zData(ALVAREL.Active)(k)
                    Next k
                    Return tmpVar / (zCursor.ToSample - zCursor.FromSample + 1)
                Else
                    Return Missing
                End If
            Case "selected_min"
                If zCursor.Selected Then
                    ' The 1.0E+32 sentinel is replaced by the first sample, so a non-empty
                    ' selection always returns a real value.
                    tmpVar = 1.0E+32
                    For k = zCursor.FromSample To zCursor.ToSample
                        If zData(ALVAREL.Active)(k) < tmpVar Then
                            tmpVar = zData(ALVAREL.Active)(k)
                        End If
                    Next k
                    Return tmpVar
                Else
                    Return Missing
                End If
            Case "selected_max"
                If zCursor.Selected Then
                    tmpVar = -1.0E+32
                    For k = zCursor.FromSample To zCursor.ToSample
                        If zData(ALVAREL.Active)(k) > tmpVar Then
                            tmpVar = zData(ALVAREL.Active)(k)
                        End If
                    Next k
                    Return tmpVar
                Else
                    Return Missing
                End If
            Case "selected_range", "selected_amp"
                If zCursor.Selected Then
                    ' Max and min are tracked in one pass; unlike selected_min and selected_max,
                    ' no selection returns -1 rather than Missing.
                    MaxVar = -1.0E+32
                    MinVar = 1.0E+32
                    For k = zCursor.FromSample To zCursor.ToSample
                        If zData(ALVAREL.Active)(k) > MaxVar Then
                            MaxVar = zData(ALVAREL.Active)(k)
                        End If
                        If zData(ALVAREL.Active)(k) < MinVar Then
                            MinVar = zData(ALVAREL.Active)(k)
                        End If
                    Next k
                    Return MaxVar - MinVar
                Else
                    Return (-1)
                End If

            Case "selection", "n_selection", "selection_n", "selected_n", "n_selected"
                If zCursor.Selected Then
                    ' Count of samples in the inclusive selection, e.g. 10 to 19 gives 10.
                    Return zCursor.ToSample - zCursor.FromSample + 1
                Else
                    Return (-1)
                End If
            Case "active_channel", "active"
                Return ALVAREL.Active
            Case "batch", "batching"
                If Macro.Batching Then
                    Return (1)
                Else
                    Return (0)
                End If
            Case "no_batch", "not_batching"
                If Macro.Batching Then
                    Return (0)
                Else
                    Return (1)
                End If
            Case Else
                Dim Col As String


                'Check spreadsheet var
                i = InStr(ThisVar, "var")
                If i = 1 Then
                    If Len(ThisVar) < 4 Then
                        GoTo NoVar
                    Else
                        ' Up to three digits after "var" select the sheet variable: "var12" reads
                        ' SpreadSheet.Var(12). A non-numeric suffix such as "variance" gives 0 and
                        ' ends in Missing, so names starting with "var" never reach the user-name
                        ' lookup.
                        j = Val(Mid(ThisVar, 4, 3))
                        If j = 0 Then
                            GoTo SkipList
                        Else
                            j = Val(Mid(ThisVar, 4, 3))
                            Return (SpreadSheet.Var(j))
                        End If
                    End If
                Else
                    'Check spreadsheet cell
                    i = InStr(ThisVar, "col")
                    If i = 1 Then
                        If Len(ThisVar) < 4 Then
                            GoTo NoVar
                        Else
                            ' "col3" reads column 3 of grid row Index; "." marks an empty or
                            ' out-of-range cell and leads to Missing, while non-numeric cell text
                            ' gives 0 through Val.
                            j = Val(Mid(ThisVar, 4, 3))
                            Col = "."
                            If Index < FrmSplitALVAREL.DGV1.RowCount And j < FrmSplitALVAREL.DGV1.ColumnCount Then
                                If FrmSplitALVAREL.DGV1.Rows(Index).Cells(j).Value <> Nothing Then
                                    Col = Trim(FrmSplitALVAREL.DGV1.Rows(Index).Cells(j).Value.ToString)
                                End If
                            End If
                            If Col = "." Then GoTo NoVar
                            Return Val(Col)
                        End If
                    Else
                        'check user defined variable
                        i = InStr(ThisVar, "k")
                        If i = 1 Then
                            If Len(ThisVar) < 2 Then
                                GoTo NoVar
                            Else
                                ' "k7" returns UserVars(7); only 1 to 50 are accepted. Any other
                                ' name starting with "k", such as "kappa", parses to 0 and returns
                                ' Missing without a name lookup.
                                j = Val(Mid(ThisVar, 2, 3))
                                If j = 0 Or j > 50 Then
                                    GoTo NoVar
                                Else
                                    Return ALVAREL.UserVars(j)
                                End If
                            End If
                        Else
                            'check list\combobox element
                            Col = Trim(ALVAREL.UserVarNames)

                            Dim Uservar(101) As String

                            'Fill the uservar list according the variables names
                            If Len(Col) > 0 Then
                                ' The trailing line break makes the last declaration a complete
                                ' line before splitting.
                                Col = Col & vbCrLf
                                Dim lines(100) As String
                                ' At most 51 pieces are produced; anything beyond the 50th break
                                ' stays joined in the last piece.
                                lines = Split(Col, vbCrLf, 51)
                                For i = 0 To UBound(lines)
                                    Col = Trim(lines(i))
                                    If Col <> "" Then
                                        j = InStr(Col, "=")
                                        If j > 2 Then
                                            If InStr(LCase(Col), "k") = 1 Then
                                                ' For "k3=depth" the '=' is at 3, Mid gives "3=" and
                                                ' Val gives 3, so Uservar(3) = "depth". Indices
                                                ' outside 1 to 50 and lines with nothing after '='
                                                ' are ignored, and names are cut to 20 characters.
                                                k = Val(Mid(Col, 2, j - 1))
                                                If k <= 0 Or k > 50 Then
                                                ElseIf Len(Col) <= j Then
                                                Else
                                                    Uservar(k) = Trim(LCase(Mid(Col, j + 1, 20)))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next i
                            End If


                            'compare requested variable and declared user variables
                            FoundName = False
                            ' The first declared slot whose lowercased name equals the request
                            ' wins, and i keeps that slot number for the return.
                            For i = 1 To UBound(Uservar)
                                If ThisVar = Trim(LCase(Uservar(i))) Then
                                    FoundName = True
                                    Exit For
                                End If
                            Next

                            'return value
                            If FoundName Then
                                Return ALVAREL.UserVars(i)
                            Else
                                ' Names not declared as user variables are looked up as parameters
                                ' in the recording's remarks text.
                                tmpVar = GetStringParameterFloat(ALVAREL.Remarks, ThisVar)
                                If tmpVar <> Missing Then
                                    Return (tmpVar)
                                Else
                                    GoTo NoVar
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
' Falls through to NoVar, so a "var" reference with index 0 also returns Missing.
SkipList:


NoVar:
        Return (Missing)
    End Function
    ''' <summary>
    ''' Drops markers that share a sample with a later marker or lie outside 0 to Samples - 1, then
    ''' sorts the rest by sample and writes them back packed, updating ALVAREL.Markers to the kept
    ''' count.
    ''' </summary>
    Public Sub MarkerSort()
        Dim N As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim markerCode As Integer
        Dim sampleIndex As Integer
        Dim otherSampleIndex As Integer
        Dim tmpData(,) As Integer
        Dim Step0 As Integer
        Dim [Step] As Integer
        Dim TotOutOfFile As Integer
        Dim CodeCol As Integer
        Dim DataInd As Integer
        Dim SampleCol As Integer

        N = ALVAREL.Markers
        If N < 2 Then GoTo SmallFile

        'Lookup for multiple markers on the same sample
        ReDim tmpData(N, 1)
        For i = 0 To N - 1
            ' Decodes the packed value: 3000125 gives sample 125 and code 3.
            sampleIndex = Markers(i) Mod 1000000
            markerCode = Markers(i) \ 1000000
            For j = i + 1 To N - 1
                otherSampleIndex = Markers(j) Mod 1000000
                k = Markers(j) \ 1000000
                If otherSampleIndex = sampleIndex Then
                    ' The earlier marker of a pair on the same sample is overwritten with Samples
                    ' + 2. While that stays below 1000000 its sample part is out of range, so the
                    ' next pass drops it and only the last marker on a sample survives.
                    Markers(i) = ALVAREL.Samples + 2
                End If
            Next j
        Next i

        'Erase markers outside of file
        TotOutOfFile = 0
        DataInd = 0
        SampleCol = 0
        CodeCol = 1
        ' Kept markers are compacted into tmpData rows 0 to DataInd - 1, with column 0 holding the
        ' sample and column 1 the code.
        For i = 0 To N - 1
            sampleIndex = Markers(i) Mod 1000000
            markerCode = Markers(i) \ 1000000
            Select Case sampleIndex
                Case 0 To ALVAREL.Samples - 1
                    tmpData(DataInd, SampleCol) = sampleIndex
                    tmpData(DataInd, CodeCol) = markerCode
                    DataInd = DataInd + 1
                Case Else
                    TotOutOfFile = TotOutOfFile + 1
            End Select
        Next i
        N = DataInd
        ALVAREL.Markers = DataInd
        If N < 2 Then GoTo SmallFile

        'sort
        [Step] = N \ 2
        ' Shell sort: the gap halves from N \ 2 down to 1, and for each gap the passes repeat
        ' until one makes no swap.
        Do Until [Step] <= 0
            Step0 = N - [Step]
' Each repeat scans only up to the last swap position, since pairs beyond it are already ordered
' for this gap.
BCL1:
            j = 0
            For i = 0 To Step0 - 1
                If tmpData(i, SampleCol) > tmpData(i + [Step], SampleCol) Then
                    sampleIndex = tmpData(i, SampleCol)
                    markerCode = tmpData(i, CodeCol)
                    tmpData(i, SampleCol) = tmpData(i + [Step], SampleCol)
                    tmpData(i, CodeCol) = tmpData(i + [Step], CodeCol)
                    tmpData(i + [Step], SampleCol) = sampleIndex
                    tmpData(i + [Step], CodeCol) = markerCode
                    j = i + 1
                End If
            Next i
            Step0 = j
            If j <> 0 Then GoTo BCL1
            [Step] = [Step] \ 2
        Loop

        ' Repacks the sorted pairs, so Markers is ordered by sample with codes kept alongside.
        For i = 0 To N - 1
            sampleIndex = tmpData(i, SampleCol)
            markerCode = tmpData(i, CodeCol)
            Markers(i) = sampleIndex + 1000000 * markerCode
        Next i

        tmpData = Nothing
SmallFile:

    End Sub
    ''' <summary>
    ''' The last sample is stamped with ALVAREL.EndDate, so sample s lies SInt * (Samples - 1 - s)
    ''' seconds earlier: with 100 samples at 0.5 s, sample 0 is 49.5 s before the end.
    ''' </summary>
    Public Function GetSampleDate(sample As Integer) As Date
        Dim d As Double
        Dim SampleDate As Date

        SampleDate = ALVAREL.EndDate
        d = (ALVAREL.SInt * (ALVAREL.Samples - 1 - sample))
        Return DateAdd("s", -d, SampleDate)
    End Function

    ''' <summary>
    ''' Parses "h", "h:m" or "h:m:s" text into seconds, with a "p" anywhere adding 12 hours.
    ''' </summary>
    Public Function GetSecondsFromTime(TimeString As String) As Integer
        Dim colon As Integer
        Dim txt As String
        Dim hourSeconds As Integer = 0
        Dim minuteSeconds As Integer = 0
        Dim seconds As Integer = 0

        colon = InStr(TimeString, ":")
        ' Without a colon, or with one in first place, the whole text is read as decimal hours:
        ' "1.5" gives 5400.
        If colon <= 1 Then
            Return (3600 * Val(TimeString))
        End If

        txt = Mid(TimeString, 1, colon - 1)
        hourSeconds = CInt(Val(txt)) * 3600
        ' A "p" adds 12 hours outside the noon hour: "1:30 pm" gives 48600.
        If InStr(LCase(TimeString), "p") > 0 And hourSeconds <> 12 * 3600 Then
            hourSeconds = hourSeconds + 12 * 3600
        End If
        If colon < Len(TimeString) Then
            txt = Mid(TimeString, colon + 1, Len(TimeString))
            ' Val stops at the next non-digit, so in "12:05:07" this reads 5 and adds 300.
            minuteSeconds = CInt(Val(txt)) * 60
        End If
        If colon = Len(TimeString) Then
            GoTo Done
        End If
        ' The second colon is searched after the first; its tail gives the seconds, so "12:05:07"
        ' ends at 43200 + 300 + 7.
        colon = InStr(colon + 1, TimeString, ":")
        If colon <= 1 Then
            GoTo Done
        End If
        If colon < Len(TimeString) Then
            txt = Mid(TimeString, colon + 1, Len(TimeString))
            seconds = CInt(Val(txt))
        End If


Done:
        Return (hourSeconds + minuteSeconds + seconds)
    End Function

    ''' <summary>
    ''' Exports the filled block of the grid: the header line holds column names and each row
    ''' follows, with ALVAREL.Delimiter between cells, CRLF after each line and "." for empty cells.
    ''' </summary>
    Public Function SpreadSheetToString() As String
        Dim i As Integer
        Dim j As Integer
        Dim lastRow As Integer
        Dim MaxCol As Integer


        ' Width is taken from row 0: columns are counted until the first empty cell, so a gap in
        ' row 0 cuts off all columns to its right.
        i = -1
        Do
            i = i + 1
            If i >= FrmSplitALVAREL.DGV1.ColumnCount Then Exit Do
            If FrmSplitALVAREL.DGV1.Rows(0).Cells(i).Value Is Nothing Then Exit Do
        Loop Until FrmSplitALVAREL.DGV1.Rows(0).Cells(i).Value Is Nothing
        MaxCol = i - 1


        ' Height is taken from column 0 in the same way, so a row with an empty first cell ends
        ' the export.
        j = -1
        Do
            j = j + 1
            If j >= FrmSplitALVAREL.DGV1.RowCount Then Exit Do
            If FrmSplitALVAREL.DGV1.Rows(j).Cells(0).Value Is Nothing Then Exit Do
        Loop Until FrmSplitALVAREL.DGV1.Rows(j).Cells(0).Value Is Nothing
        lastRow = j - 1


        ' A grid holding only its first cell, or nothing, exports as an empty string.
        If lastRow < 1 And MaxCol < 1 Then Return ""

        Dim e As New StringBuilder("")

        'Write line
        For i = 0 To MaxCol - 1
            ' The last column gets a line break instead of a delimiter, so no line ends with a
            ' delimiter.
            If FrmSplitALVAREL.DGV1.Columns(i).Name IsNot Nothing Then
                e.Append(FrmSplitALVAREL.DGV1.Columns(i).Name.ToString() & ALVAREL.Delimiter)
            Else
                e.Append("." & ALVAREL.Delimiter)
            End If
        Next i
        If FrmSplitALVAREL.DGV1.Columns(MaxCol).Name IsNot Nothing Then
            e.Append(FrmSplitALVAREL.DGV1.Columns(MaxCol).Name.ToString() & vbCrLf)
        Else
            e.Append("." & vbCrLf)
        End If


        For j = 0 To lastRow
            For i = 0 To MaxCol - 1
                If FrmSplitALVAREL.DGV1.Rows(j).Cells(i).Value IsNot Nothing Then
                    e.Append(FrmSplitALVAREL.DGV1.Rows(j).Cells(i).Value.ToString() & ALVAREL.Delimiter)
                Else
                    e.Append("." & ALVAREL.Delimiter)
                End If
            Next i
            If FrmSplitALVAREL.DGV1.Rows(j).Cells(MaxCol).Value IsNot Nothing Then
                e.Append(FrmSplitALVAREL.DGV1.Rows(j).Cells(MaxCol).Value.ToString() & vbCrLf)
            Else
                e.Append("." & vbCrLf)
            End If
        Next j

        SpreadSheetToString = e.ToString()

    End Function

    ''' <summary>
    ''' Fills the grid from delimited text, either from row 0 or after the last filled row when
    ''' Append is set; it returns False for empty text or text with no tab, comma or space.
    ''' </summary>
    Public Function StringToSpreadSheet(a As String, Optional Append As Boolean = False) As Boolean
        Dim newrow() As String
        Dim newline() As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim MaxDelimCount As Integer
        Dim delimiter As String = ""
        Dim StartRow As Integer
        Dim HasHeader As Boolean

        a = Trim(a).TrimEnd(ControlChars.Cr, ControlChars.Lf) ' final line breaks too
        If a = "" Then Return False

        ' The append point is the first row whose column 0 is empty, or RowCount when all rows are
        ' filled.
        If Append Then
            i = -1
            Do
                i = i + 1
                If i >= FrmSplitALVAREL.DGV1.RowCount Then Exit Do
            Loop While FrmSplitALVAREL.DGV1.Rows(i).Cells(0).Value IsNot Nothing
            StartRow = i
            If StartRow < 0 Then StartRow = 0
        Else
            StartRow = 0
        End If

        'Find delim
        If InStr(a, vbTab) > 0 Then
            ' Tab outranks comma and comma outranks space, so a tab-separated line containing
            ' spaces still splits on tabs.
            delimiter = vbTab
        ElseIf InStr(a, ",") > 0 Then
            delimiter = ","
        ElseIf InStr(a, " ") > 0 Then
            delimiter = " "
        End If

        'Check to see if strings have appropriate format
        If delimiter = "" Then Return False

        'Read Line
        ReDim newline(1)
        ' The first break style found decides the split, so text with CRLF is never split on a
        ' lone CR or LF.
        If InStr(a, vbCrLf) > 0 Then
            newline = Split(a, vbCrLf)
        ElseIf InStr(a, vbCr) > 0 Then
            newline = Split(a, vbCr)
        ElseIf InStr(a, vbLf) > 0 Then
            newline = Split(a, vbLf)
        Else
            newline = New String() {a}
        End If

        If newline Is Nothing Then Return False

        'Read Row
        MaxDelimCount = 0
        HasHeader = False
        ReDim newrow(1)
        j = 0
        HasHeader = True
        newrow = Split(newline(0), delimiter)
        If newrow Is Nothing Then Return False
        ' Only the first field is tested, however many fields there are: a numeric first field
        ' means the first line is data, otherwise it is a header.
        For i = 0 To UBound(newrow)
            If IsNumeric(newrow(0)) Then
                HasHeader = False
            End If
        Next i

        'HasHeader = Check to see if the first line has a header
        If HasHeader Then
            j = 1
            If UBound(newrow) <> 0 Then
                ' Grows the column count to about 1.5 times the highest field index: 4 fields give
                ' UBound 3, and 4.5 rounds to even, 4.
                FrmSplitALVAREL.DGV1.ColumnCount = UBound(newrow) * 1.5
            End If
            For i = 0 To UBound(newrow)
                FrmSplitALVAREL.DGV1.Columns(i).Name = newrow(i)
            Next i
        End If


        'Paste
        For k = j To UBound(newline)
            ' Rows are added 100 at a time once the target row comes within 5 of RowCount, keeping
            ' spare rows below the data.
            If StartRow + k - j >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                FrmSplitALVAREL.DGV1.Rows.Add(100)
            End If
            newrow = Split(newline(k), delimiter)
            If newrow Is Nothing Then Exit For
            For i = 0 To UBound(newrow)
                ' Columns are added one at a time while the field index is within 5 of
                ' ColumnCount.
                If i >= FrmSplitALVAREL.DGV1.ColumnCount - 5 Then
                    FrmSplitALVAREL.DGV1.Columns.Add("", "")
                End If
                ' With a header, data line k goes to grid row StartRow + k - 1, so the header
                ' takes no grid row.
                FrmSplitALVAREL.DGV1.Rows(StartRow + k - j).Cells(i).Value = Trim(newrow(i))
            Next i
        Next k
        ' After a full loop k is one past the last line index, the number of lines including any
        ' header; Col = -1 leaves no column chosen.
        SpreadSheet.Row = k
        SpreadSheet.Col = -1
        Return True

    End Function
End Module
