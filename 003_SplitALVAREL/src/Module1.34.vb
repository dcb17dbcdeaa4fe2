' Command interpreters and helpers that act on the shared ALVAREL recording, its zData channel
' arrays, the zCursor selection and the FrmSplitALVAREL form. Channel names are normalised first,
' so later lookups by name find the current spellings. Cursor commands arrive as
' whitespace-separated strings whose tokens from index 2 on carry the arguments. Each cursor
' command either moves zCursor.FromSample and ToSample or finds a coded marker and sets a new
' selection around it. The mass-delta command rewrites one channel in place from windowed ranges,
' and the spreadsheet commands fill or reset the DGV1 grid together with the SpreadSheet state.
Imports System.Math
Imports LibExpeData.MODULEGeneral
Imports NLog
Imports LibDataAnalysis.modDataAnalysis


Partial Public Module Module1

#Region "Initialization"

    ''' <summary>
    ''' Rewrites each name in ALVAREL.Units in place, then lists every channel as "index TAB name"
    ''' lines in TxtAnalyze; it always returns True.
    ''' </summary>
    Function CorrectChannelNames() As Boolean

        Dim Ch As Integer
        Dim St, units As String
        Dim i, n As Integer, ss1, ss2 As String

        i = 0
        For Ch = 0 To ALVAREL.Channels - 1
            ' Matching runs on an upper-cased copy, so a name is stored upper-cased, with the new
            ' mixed-case prefix, only when a replacement occurs; each later check in this block
            ' sees the already replaced text.
            units = UCase(ALVAREL.Units(Ch))
            'in old data, ambient channel names were different. This could be fixed here.
            If InStr(units, "AMBRH_") > 0 Then units = Replace(units, "AMBRH_", "EnviroRH_") : ALVAREL.Units(Ch) = units
            If InStr(units, "AMBTEMPC_") > 0 Then units = Replace(units, "AMBTEMPC_", "EnviroTemp_") : ALVAREL.Units(Ch) = units
            If InStr(units, "AMBLIGHT_") > 0 Then units = Replace(units, "AMBLIGHT_", "EnviroLightLux_") : ALVAREL.Units(Ch) = units
            If InStr(units, "AMBSOUND_") > 0 Then units = Replace(units, "AMBSOUND_", "EnviroSound_") : ALVAREL.Units(Ch) = units
            If InStr(units, "AMBBP_") > 0 Then units = Replace(units, "AMBBP_", "EnviroBP_") : ALVAREL.Units(Ch) = units
            If InStr(units, "AMBOCCUPANCY_") > 0 Then units = Replace(units, "AMBOCCUPANCY_", "EnviroOccupancy_") : ALVAREL.Units(Ch) = units
            If InStr(units, "WATER_") > 0 Then units = Replace(units, "WATER_", "WaterA_") : ALVAREL.Units(Ch) = units
            'fix for old versions of DPA
            If InStr(units, "_1_A") > 0 Then units = Replace(units, "_1_A", "_A") : ALVAREL.Units(Ch) = units
            If InStr(units, "_1_B") > 0 Then units = Replace(units, "_1_B", "_B") : ALVAREL.Units(Ch) = units
            ' Numbered pairs map onto letters in order: "_1_A" becomes "_A", pair 2 A/B becomes
            ' C/D, and so on up to pair 4 becoming G/H.
            If InStr(units, "_2_A") > 0 Then units = Replace(units, "_2_A", "_C") : ALVAREL.Units(Ch) = units
            If InStr(units, "_2_B") > 0 Then units = Replace(units, "_2_B", "_D") : ALVAREL.Units(Ch) = units
            If InStr(units, "_3_A") > 0 Then units = Replace(units, "_3_A", "_E") : ALVAREL.Units(Ch) = units
            If InStr(units, "_3_B") > 0 Then units = Replace(units, "_3_B", "_F") : ALVAREL.Units(Ch) = units
            If InStr(units, "_4_A") > 0 Then units = Replace(units, "_4_A", "_G") : ALVAREL.Units(Ch) = units
            If InStr(units, "_4_B") > 0 Then units = Replace(units, "_4_B", "_H") : ALVAREL.Units(Ch) = units

            ' keep old versions working with new names of variables
            St = "masterfrset"
            ' Each rename below tests the lower-cased name for a prefix (InStr = 1). When it
            ' matches, the code stores the lower-cased name with every occurrence replaced, so the
            ' rest of the name ends up in lower case.
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "FR")
            End If
            ' masterfrset must be tested before masterfr: "masterfrsetA" becomes "FRa" and no
            ' longer starts with masterfr, whereas the reverse order would give "FRSetseta".
            St = "masterfr"
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "FRSet")
            End If
            St = "frps"
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "FR_PS")
            End If
            St = "cagefr"
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "Cage_FR")
            End If
            St = "anps"
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "AN_PS")
            End If

            St = "setantemp"
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "Set_AnTemp")
            End If
            St = "setsub"
            units = LCase(ALVAREL.Units(Ch))
            If InStr(LCase(units), St) = 1 Then
                ALVAREL.Units(Ch) = Replace(units, St, "Set_Sub")
            End If
        Next

        units = ""
        ' Builds the channel list with CRLF line ends for the analysis text box.
        For Ch = 0 To ALVAREL.Channels - 1
            units = units & Format(Ch, "") & Chr(9) & ALVAREL.Units(Ch) & Chr(13) & Chr(10)
        Next
        FrmSplitALVAREL.TxtAnalyze.Text = units

        Return True
    End Function

#End Region


#Region "Cursor function"


    ''' <summary>
    ''' Moves the right edge of the selection by a signed sample offset taken from token 2; with
    ''' FromSample 100 and ToSample 200, an offset of 50 gives 250, while -98 gives 102, which is
    ''' under 104, so the selection stays unchanged.
    ''' </summary>
    Sub Interpret_Change_Right(a As String)
        Dim xx() As String
        Dim n As Integer
        Dim i As Integer
        Dim o As Integer

        ' Tabs become spaces and double spaces are halved, so Split sees single-space separators
        ' in ordinary input.
        a = Replace(a, Chr(9), " ")
        a = Replace(a, "  ", " ")
        xx = Split(a, " ")
        n = UBound(xx)
        ' Padding to twice the upper bound adds empty elements past the last token, so with at
        ' least two tokens xx(2) can be indexed even when no offset was typed.
        ReDim Preserve xx(n * 2)
        o = GetValue(xx(2), 0)
        i = zCursor.ToSample

        i = i + o
        ' The right edge must stay at least 4 samples beyond FromSample or nothing changes;
        ' overshooting the end is clipped to the last sample.
        If i < zCursor.FromSample + 4 Then Exit Sub
        If i > ALVAREL.Samples - 1 Then i = ALVAREL.Samples - 1
        zCursor.ToSample = i
    End Sub
    ''' <summary>
    ''' Moves the left edge by the offset in token 2, clamping at sample 0 and refusing any move
    ''' that leaves fewer than 4 samples before ToSample; for example From 100, To 200 and offset
    ''' -150 give 0.
    ''' </summary>
    Sub Interpret_Change_Left(a As String)
        Dim xx() As String
        Dim n As Integer
        Dim i As Integer
        Dim o As Integer

        a = Replace(a, Chr(9), " ")
        a = Replace(a, "  ", " ")
        xx = Split(a, " ")
        n = UBound(xx)
        ReDim Preserve xx(n * 2)
        o = GetValue(xx(2), 0)
        i = zCursor.FromSample
        i = i + o
        If i < 0 Then i = 0
        If zCursor.ToSample - i < 4 Then Exit Sub

        zCursor.FromSample = i
    End Sub

    ''' <summary>
    ''' Token 2 is the one-character marker name, 3 the width, 4 "seconds" when the width is in
    ''' seconds rather than samples, and 5 the direction. Option words are matched anywhere from
    ''' token 2 on. Most failures set ALVAREL.ErrorString, and a bad direction shows a message box.
    ''' </summary>
    Function Interpret_MarkerAnchor(a As String) As Boolean
        'Sets the selection, fromsample - tosample to be around a marker.
        Dim xx() As String
        Dim n As Integer
        Dim i As Integer
        Dim width As Integer
        Dim b As Boolean


        Dim direction As String
        Dim ll As Integer
        Dim Found As Integer
        Dim Fr As Integer
        Dim Shift As Boolean
        Dim ThisMarker As Integer
        Dim MarkerNumber As Integer
        Dim marker As Integer

        a = Replace(a, Chr(9), " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        xx = Split(a, " ")
        n = UBound(xx)
        ReDim Preserve xx(n * 2)

        b = True


        Dim from As Integer
        Dim tos As Integer
        Dim CaseSensitive As Boolean = False

        ' The default search range is the current selection, or the whole record when nothing is
        ' selected; the option words below override it, and the last one given wins.
        If Not zCursor.Selected Then
            from = 0
            tos = ALVAREL.Samples - 1
        Else
            from = zCursor.FromSample
            tos = zCursor.ToSample
        End If

        Dim t As String = "ble"
        CaseSensitive = False
        Dim L$
        MarkerNumber = 0
        Shift = False
        For i = 2 To n
            Select Case LCase(xx(i))
                Case "search_from_selected"
                    from = zCursor.ToSample + 1 'SEARCH FROM CURSOR, not beyond
                    tos = ALVAREL.Samples - 1

                Case "search_all_samples"
                    from = 0
                    tos = ALVAREL.Samples - 1

                Case "search_selected"
                    from = zCursor.FromSample
                    tos = zCursor.ToSample

                Case "case_sensitive"
                    CaseSensitive = True

            End Select
        Next

        width = GetValue(xx(3), 0)
        ' Widths of 4 or less are rejected before the seconds conversion, so the limit applies to
        ' the number as typed.
        If width <= 4 Then Return False

        ' Divides by the sample interval and stores the result in an Integer; 10 seconds at SInt
        ' 0.5 gives 20 samples.
        If xx(4) = "seconds" Then width = width / ALVAREL.SInt

        t = xx(2)                       ' marker name 
        ' Reversed bounds are swapped, which happens for example when search_from_selected starts
        ' past the last sample.
        If from > tos Then
            i = from
            from = tos
            tos = i
        End If

        If t = "ble" Then
            ALVAREL.ErrorString = "Marker not specified"
            Return False
        End If

        ' Marker names are single characters.
        If Len(t) > 1 Then
            ALVAREL.ErrorString = "Illegal marker"
            Return False
        End If

        Found = 0
        ' Each Markers entry packs a character code and a sample index as code*1000000 + sample,
        ' so 65000250 is "A" at sample 250. The first entry in array order whose letter matches
        ' and whose sample lies within from..tos is used.
        For i = 0 To UBound(Markers)
            ThisMarker = Markers(i) \ 1000000
            If Not CaseSensitive Then
                L$ = LCase(Chr(ThisMarker))
            Else
                L$ = Chr(ThisMarker)
            End If
            marker = Markers(i) Mod 1000000

            If Not CaseSensitive Then
                If L$ = LCase(t) And marker >= from And marker <= tos Then
                    Found = 1
                    Exit For
                End If
            Else
                If L$ = t And marker >= from And marker <= tos Then
                    Found = 1
                    Exit For
                End If
            End If
        Next i

        If Found = 0 Then
            ALVAREL.ErrorString = "Marker " & t & " not found."
            Return False
        End If

        ' With width 20 and the marker at 250, right selects 250..269, left 231..250 and centered
        ' 240..260, an inclusive span of width+1 for even widths; each is clipped to the record.
        Select Case LCase(xx(5))
            Case "right"
                from = marker
                tos = marker + (width - 1)
                If tos >= ALVAREL.Samples Then tos = ALVAREL.Samples - 1
            Case "left"
                tos = marker
                from = marker - width + 1
                If from < 0 Then from = 0
            Case "centered"
                from = marker - (width \ 2)
                tos = marker + (width \ 2)
                If tos >= ALVAREL.Samples Then tos = ALVAREL.Samples - 1
                If from < 0 Then from = 0
            Case Else
                MsgBox("Command marker_anchor: Selection direction invalid.", MsgBoxStyle.Critical)
                Return False
        End Select

        ' A span of 3 or fewer samples is not applied, yet the function still returns True.
        If tos - from > 2 Then
            zCursor.FromSample = from
            zCursor.ToSample = tos
            zCursor.Selected = True
        End If

        Return True
    End Function


    ''' <summary>
    ''' Cuts the record into windows of window_secs and keeps each window's range of block means
    ''' when it lies between min_mass and max_mass. Only ranges within tol of the most frequent
    ''' range are kept, at window centres. StitchChannel then gets that array with the
    ''' no_extrapolation flag before it replaces the channel's data.
    ''' </summary>
    Function Interpret_Mass_Processing_winDelta(a As String) As Boolean
        Dim x As Integer
        Dim i As Integer
        Dim m As Integer
        Dim n As Integer
        Dim xx() As String
        Dim Ch As Integer

        Dim etc As Integer
        Dim so As String
        Dim mode As Single
        Dim mod2 As Single
        Dim win As Integer
        Dim winInt As Integer
        Dim mintol As Integer

        Dim tmp As Single
        Dim tm() As Single
        Dim tot As Single
        Dim fromG As Single
        Dim os As String = ""
        Dim tos As Single
        Dim mi As Single
        Dim ma As Single
        Dim k As Single
        Dim wins As Single
        Dim noe As Boolean = False
        Dim tm2() As Integer
        Dim verifyValue As Single
        Dim fr2 As Single
        Dim LastChannel As Integer
        Dim min As Single = 15
        Dim winSecs As Single = 60
        Dim max As Single = 60
        Dim tol As Single = 1

        a = Replace(a, Chr(9), " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        xx = Split(a, " ")
        n = UBound(xx)
        ReDim Preserve xx(n * 2)

        Ch = ALVAREL.Active
        Dim etci As Integer = 0
        Dim unit = ALVAREL.Units(Ch)
        ' /win and /tol are defined in secs and seconds, but internally, it is in samples
        m = InStrRev(unit, "_")                ' extract "etc"
        If m > 1 And m < Len(xx(i)) Then etci = Val(Mid(xx(i), m + 1, 5))

        ' Option values follow their keyword as the next token, so i is advanced past them, and
        ' any other word aborts with a syntax error. verify consumes the next token only when it
        ' is a positive number.
        For i = 2 To n
            Select Case LCase(xx(i))
                Case "channel"
                    i = i + 1
                    Ch = GetChannelNumber(xx(i))
                    If Ch < 0 Then Return False
                    m = InStrRev(xx(i), "_")                ' extract "etc"
                    If m > 1 And m < Len(xx(i)) Then etci = Val(Mid(xx(i), m + 1, 5))
                Case "no_extrapolation"
                    noe = True
                Case "window_secs", "win_secs"
                    i = i + 1
                    winSecs = GetValue(xx(i), 0)
                Case "mode_tolerance", "mode_tol"
                    i = i + 1
                    tol = GetValue(xx(i), 0)
             
                Case "min_mass", "minimum_mass"
                    i = i + 1
                    min = GetValue(xx(i), 0)           ' in units 
                Case "max_mass", "maximum_mass"
                    i = i + 1
                    max = GetValue(xx(i), 0)

                Case "verify"
                    If i < n Then
                        If GetValue(xx(i + 1), 0) > 0 Then
                            i = i + 1
                            verifyValue = GetValue(xx(i), 0)
                        End If
                    End If

                Case Else
                    ALVAREL.ErrorString = "Syntax error in Intermittent Mass Delta Processing: " & xx(i)
                    Return False
            End Select
        Next

        ' An undo copy is made only when the target is the active channel.
        If Ch = ALVAREL.Active Then MakeUndo()
        ' Windows and blocks are in samples: winSecs 60 at SInt 1 gives win 60 and mintol 6, and
        ' mintol never drops below 3.
        win = winSecs / ALVAREL.SInt
        mintol = win / 10
        If mintol < 3 Then mintol = 3
        ReDim tm(ALVAREL.Samples)

        etc = 0
        ' Windows start every win samples and a trailing partial window is skipped. tm, sized one
        ' past the last sample, stays 0 except at the centres of accepted windows.
        For i = 0 To ALVAREL.Samples - win - 1 Step win
            mi = 2000
            ma = -1000
            For m = i To i + win - mintol Step mintol
                tmp = 0
                ' Each block averages mintol+1 samples, m to m+mintol inclusive, so neighbouring
                ' blocks share one sample; block means outside -1E25..2000 are ignored.
                For n = m To m + mintol
                    tmp = tmp + zData(Ch)(n)
                Next
                tmp = tmp / (mintol + 1)
                If tmp > -1.0E+25 And tmp < 2000 Then
                    If tmp > ma Then ma = tmp
                    If tmp < mi Then mi = tmp
                End If
            Next
            ' With no usable block, ma-mi is -3000, below any positive min, so the window is
            ' dropped.
            tmp = ma - mi
            If tmp >= min And tmp <= max Then
                'increase etc
                etc = etc + 1
                tm(i + win \ 2) = tmp
            End If
        Next

        ' Accepted ranges are counted in 0.1-unit bins from min upward, and assigning (tmp-min)*10
        ' to an Integer rounds it. Stored ranges never exceed max, so the index stays inside the
        ' array. tm entries below min, including the zero fill when min is positive, are not
        ' counted.
        winInt = max - min
        ReDim tm2(winInt * 10 + 10 * 2)
        For i = 0 To ALVAREL.Samples - 1
            tmp = tm(i)
            If tmp >= min Then
                etc = (tmp - min) * 10
                tm2(etc) = tm2(etc) + 1
            End If
        Next
        winInt = 0
        etc = 0
        ' The strict comparison sends ties to the lowest bin.
        For i = 0 To UBound(tm2)
            If tm2(i) > winInt Then
                winInt = tm2(i)
                etc = i
            End If
        Next
        ' mode keeps the bin value: bin 237 with min 15 gives 38.7, and tol 1 keeps deltas
        ' from 37.7 to 39.7.
        mode = min + etc / 10
        mi = mode - tol
        ma = mode + tol
        ' Window ranges farther than tol from the mode are zeroed, leaving only the typical deltas
        ' for StitchChannel.
        For i = 0 To ALVAREL.Samples - 1
            tmp = tm(i)
            If tmp < mi Or tmp > ma Then tm(i) = 0
        Next

        StitchChannel(tm, noe, 0) ' handels temp with extension if tol<0

        ' verify fills the whole trace with the given value when nothing survived, judged by a
        ' zero sum after stitching.
        If verifyValue > 0 Then
            'flat trace, set to slope value
            tot = 0
            For i = 0 To ALVAREL.Samples - 1
                tot = tot + tm(i)
            Next
            If tot = 0 Then
                For i = 0 To ALVAREL.Samples - 1
                    tm(i) = verifyValue
                Next
            End If
        End If
        ' Overwrites the channel's samples in place; the extra last element of tm is not copied.
        For i = 0 To ALVAREL.Samples - 1
            zData(Ch)(i) = tm(i)
        Next
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Fills DGV1 with one row per channel holding the name, index, mean, minimum, maximum and
    ''' range over every sample, formatted to four decimals. Rows are sorted by name unless
    ''' "by_number" appears anywhere in the command, in any case. With zero samples the mean is 0/0,
    ''' NaN in Double, and min and max keep their ±1E38 seeds.
    ''' </summary>
    Public Function Interpret_ChannelInfoToSpreadsheet(a As String) As Boolean
        Dim Ch As Integer, i As Integer

        Dim tmin As Single = 1.0E+38F
        Dim tmax As Single = 1.0E+38F
        Dim sum As Double
        Dim tmp As Single
        Dim k As Integer
        Dim sortit As Boolean
        Dim L As Integer
        Dim t As Single

        sortit = True
        If InStr(LCase(a), "by_number") > 0 Then sortit = False

        Interpret_Clear_Spreadsheet("")
        ' Clearing leaves 1000 rows, and RowCount is then set to one more than the channel count,
        ' so before sorting row L matches the channel index.
        FrmSplitALVAREL.DGV1.RowCount = ALVAREL.Channels + 1
        FrmSplitALVAREL.DGV1.Columns(0).Name = "Name"
        FrmSplitALVAREL.DGV1.Columns(1).Name = "Number"
        FrmSplitALVAREL.DGV1.Columns(2).Name = "Mean"
        FrmSplitALVAREL.DGV1.Columns(3).Name = "Min"
        FrmSplitALVAREL.DGV1.Columns(4).Name = "Max"
        FrmSplitALVAREL.DGV1.Columns(5).Name = "Range"
        L = -1
        For Ch = 0 To ALVAREL.Channels - 1
            tmin = 1.0E+38F
            tmax = -1.0E+38F
            sum = 0

            For i = 0 To ALVAREL.Samples - 1
                tmp = zData(Ch)(i)
                sum = sum + tmp
                If tmp < tmin Then tmin = tmp
                If tmp > tmax Then tmax = tmp
            Next
            sum = sum / ALVAREL.Samples
            L = L + 1

            If L >= FrmSplitALVAREL.DGV1.RowCount Then FrmSplitALVAREL.DGV1.Rows.Add(1)
            FrmSplitALVAREL.DGV1.Rows(L).Cells(0).Value = ALVAREL.Units(Ch)
            FrmSplitALVAREL.DGV1.Rows(L).Cells(1).Value = Ch
            FrmSplitALVAREL.DGV1.Rows(L).Cells(2).Value = Format(sum, "###0.0000")
            FrmSplitALVAREL.DGV1.Rows(L).Cells(3).Value = Format(tmin, "###0.0000")
            FrmSplitALVAREL.DGV1.Rows(L).Cells(4).Value = Format(tmax, "###0.0000")
            FrmSplitALVAREL.DGV1.Rows(L).Cells(5).Value = Format(tmax - tmin, "###0.0000")
        Next

        If sortit Then
            ' Sorts ascending on the name column, comparing the names as text.
            FrmSplitALVAREL.DGV1.Columns(0).SortMode = DataGridViewColumnSortMode.Programmatic
            FrmSplitALVAREL.DGV1.Sort(FrmSplitALVAREL.DGV1.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Resets DGV1 to an empty grid of 100 columns by 1000 rows and resets the SpreadSheet write
    ''' position, so the sheet counts as unmodified and saved; the argument is not read.
    ''' </summary>
    Public Function Interpret_Clear_Spreadsheet(a As String) As Boolean
        FrmSplitALVAREL.DGV1.Rows.Clear()
        FrmSplitALVAREL.DGV1.Columns.Clear()

        FrmSplitALVAREL.DGV1.ColumnCount = 100
        FrmSplitALVAREL.DGV1.RowCount = 1000
        FrmSplitALVAREL.DGV1.RowHeadersWidth = 60

        SpreadSheet.Col = -1
        SpreadSheet.Row = 0

        SpreadSheet.IsModified = False
        SpreadSheet.IsSaved = True
        Return True
    End Function

End Module
