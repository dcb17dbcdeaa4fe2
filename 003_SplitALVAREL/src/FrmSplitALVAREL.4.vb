' Loads a recorded multi-channel data file into the shared ALVAREL record and the zData channel
' arrays. The header, markers and per-channel settings come from ExpeDataFile, and the float
' samples are then read straight from the same file. After that,
' InterpolateOverInvalidSampleValues and CorrectChannelNames run, with status text, the progress
' bar and Application.DoEvents keeping the form updated. The button handlers drive fixed sequences
' through the command interpreter: a body-mass gap analysis, column extraction, and statistics
' written to the spreadsheet. The grid handlers number rows and offer a right-click delete, which
' depends on the mouse-up handler first storing the clicked row index in Scratch.IntVar1.
Imports System.ComponentModel
Imports System.IO
Imports LibExpeData
Imports NLog

Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Expects ALVAREL.Name to hold the full file path, and passes preProcData on to
    ''' ExpeDataFile.FromFile. Only ExpeDataException is caught here; it is logged and shown in a
    ''' message box, and any other exception reaches the caller.
    ''' </summary>
    Public Sub ALVAREL_Read_DataFile(Optional preProcData As ExpeMetaData = Nothing)

        Dim channel, sample As Integer
        Dim ip, i As Integer
        Dim sdt As String
        Dim mark As Integer

        ' Splits at the last backslash or slash. For example, "C:\data\run1.dat" gives PathName "C:\data\",
        ' which keeps the trailing backslash, and FileName "run1.dat". A name with neither
        ' leaves both unchanged.
        ip = InStrRev(Replace(ALVAREL.Name, "/", "\"), "\")
        If ip > 0 Then
            ALVAREL.FileName = Mid(ALVAREL.Name, ip + 1, Len(ALVAREL.Name))
            ALVAREL.PathName = Mid(ALVAREL.Name, 1, ip)
            Me.Text = "Opening: " & ALVAREL.FileName
        End If

        If _fileLog IsNot Nothing Then
            _fileLog.Trace($"Reading file: {ALVAREL.Name}.")
        End If

        Try
            Dim watch As Stopwatch = Stopwatch.StartNew()
            ' The header is read and this object disposed before a separate FileStream opens the
            ' file again for the raw samples.
            Using dataFile As ExpeDataFile = ExpeDataFile.FromFile(ALVAREL.Name, preProcData)
                ALVAREL.Version = dataFile.Version
                TxtInfo.Text = "ALVAREL file verified, version" & Str(ALVAREL.Version) & vbCrLf
                ToolStripStatusLabel1.Text = "Opening file..."
                ALVAREL.Channels = dataFile.ChannelCount
                ' Leaves about ten percent spare channel slots. For example, 20 channels gives
                ' CInt(21.0) = 21, so arrays sized by MaxChannels have indexes 0 to 21. A single
                ' channel gives CInt(0.1) = 0, which is just one slot.
                ALVAREL.MaxChannels = CInt(1.1 * ALVAREL.Channels - 1)
                ALVAREL.OriginalFileName = ""
                ReDim ALVAREL.Units(ALVAREL.MaxChannels)
                ReDim ALVAREL.Units2(ALVAREL.MaxChannels)
                ReDim ALVAREL.Instrument(ALVAREL.MaxChannels)
                ReDim ALVAREL.UserVars(50)
                ' Has 22 columns per channel; the loop below fills columns 0 to 20 from the
                ' channel's Extra bytes.
                ReDim ALVAREL.ChannelVars(ALVAREL.Channels, 21)
                ReDim ALVAREL.GraphColor(ALVAREL.Channels)
                ALVAREL.Active = 0
                ALVAREL.Target = 0
                ALVAREL.Samples = CInt(dataFile.SampleCount)
                ALVAREL.SInt = dataFile.SampleInterval
                TxtInfo.Text = TxtInfo.Text & "Channels:" & Str(ALVAREL.Channels) & ", samples:" & Str(ALVAREL.Samples) & vbCrLf
                ToolStripProgressBar1.Minimum = 0
                ToolStripProgressBar1.Maximum = 100
                ToolStripProgressBar1.Value = 0
                ToolStripProgressBar1.Visible = True
                ' Drops the previous file's arrays. Every slot up to MaxChannels, spare ones
                ' included, then gets a full-length sample array.
                zData = Nothing

                ReDim zData(ALVAREL.MaxChannels)

                For channel = 0 To ALVAREL.MaxChannels
                    ReDim zData(channel)(ALVAREL.Samples - 1)
                Next
                ReDim Undo(ALVAREL.Samples)

                ALVAREL.Day = dataFile.Date.Day
                ALVAREL.Month = dataFile.Date.Month
                ALVAREL.Year = dataFile.Date.Year
                ALVAREL.Hour = dataFile.Date.Hour
                ALVAREL.Minute = dataFile.Date.Minute
                ALVAREL.Second = dataFile.Date.Second
                ' The file's timestamp is treated as the end of the recording. The text is built
                ' with Str, which puts a leading space before each non-negative number, and is
                ' then parsed back by CDate.
                sdt = Str(ALVAREL.Year) & "/" & Str(ALVAREL.Month) & "/" & Str(ALVAREL.Day) & " " & Str(ALVAREL.Hour) & ":" & Str(ALVAREL.Minute) & ":" & Str(ALVAREL.Second)
                Dim d As Date = CDate(sdt)
                ALVAREL.EndDate = d
                ' Start time is the end time minus Samples times SInt seconds. For example, 3600
                ' samples at SInt 0.5 gives a start 1800 seconds earlier.
                ALVAREL.StartDate = DateAdd(DateInterval.Second, -ALVAREL.Samples * ALVAREL.SInt, d)
                Application.DoEvents()

                ALVAREL.Remarks = dataFile.Remarks
                ALVAREL.SetupFile = Trim(ALVAREL.Remarks)
                ALVAREL.Markers = dataFile.MarkerCount
                TxtInfo.Text = TxtInfo.Text & "Markers:" & Str(ALVAREL.Markers) & vbCrLf
                If ALVAREL.Markers > 0 Then

                    ' Each marker is packed into one number as key * 1000000 + sample, and note
                    ' markers add 128 to the key. Key 3 at sample 4500 gives 3004500; as a note
                    ' marker it gives 131004500. Key and sample stay separable only while the
                    ' sample index is below 1000000.
                    ReDim Markers(ALVAREL.Markers - 1)
                    ALVAREL.NoteMarkers = dataFile.NoteCount
                    ReDim ALVAREL.NoteMarker(ALVAREL.NoteMarkers)
                    For mark = 0 To ALVAREL.Markers - 1
                        Dim currentMarker As Marker = dataFile.Markers(mark)
                        If currentMarker.Note IsNot Nothing Then
                            Markers(mark) = ((currentMarker.Key + 128) * 1000000 + CLng(currentMarker.Sample))
                            ' NoteMarker is indexed by the key minus one, so a note with key 1
                            ' lands at index 0.
                            ALVAREL.NoteMarker(currentMarker.Key - 1) = currentMarker.Note
                        Else
                            Markers(mark) = CInt(currentMarker.Key * 1000000 + currentMarker.Sample)
                        End If
                    Next mark
                Else
                    ' With no markers, a two-slot array is still allocated so Markers is not left
                    ' from the previous file.
                    ReDim Markers(1)
                End If

                ALVAREL.Channels = dataFile.ChannelCount
                For ip = 0 To ALVAREL.Channels - 1
                    ALVAREL.Units(ip) = dataFile.Channels(ip).Name
                    ALVAREL.Units2(ip) = dataFile.Channels(ip).Units
                    ALVAREL.Instrument(ip) = dataFile.Channels(ip).Instrument
                    ' Colour and channel variables are unpacked from the channel's Extra bytes as
                    ' 32-bit integers in machine byte order. The colour is at offset 68, followed
                    ' by 21 consecutive values at offsets 72 through 152.
                    ALVAREL.GraphColor(ip) = BitConverter.ToInt32(dataFile.Channels(ip).Extra, 68)
                    For i = 0 To 20
                        ALVAREL.ChannelVars(ip, i) = BitConverter.ToInt32(dataFile.Channels(ip).Extra, 72 + 4 * i)
                    Next i
                Next ip
                If dataFile.UserVars IsNot Nothing Then
                    ' The file's 0-based list goes into 1-based slots, leaving slot 0 untouched;
                    ' ALVAREL.UserVars has indexes 0 to 50.
                    For i = 1 To dataFile.UserVars.Length
                        ALVAREL.UserVars(i) = dataFile.UserVars(i - 1)
                    Next i
                End If

                ALVAREL.UserVarNames = dataFile.VariableList

                ALVAREL.SetupFile = dataFile.FileName
                ALVAREL.SetupFile = dataFile.FilePath
                If Len(ALVAREL.SetupFile) > 0 Then
                    TxtInfo.Text = TxtInfo.Text & "Setup file: " & ALVAREL.SetupFile & vbCrLf
                End If

                ALVAREL.Remarks = dataFile.Remarks
                ALVAREL.OriginalFileName = dataFile.OriginalFileName
                TxtInfo.Text = TxtInfo.Text & "Remarks:" & vbCrLf & ALVAREL.Remarks & vbCrLf

                'Data
            End Using

            ' Skips the first 20 bytes and then reads samples interleaved by channel: channel 0 of
            ' sample 0, channel 1 of sample 0, and so on, then sample 1. The reads assume Samples
            ' * Channels singles follow that offset.
            Using fsinput As New FileStream(ALVAREL.Name, FileMode.Open, FileAccess.Read)
                Using bin As New BinaryReader(fsinput)
                    ' Read in all pairs.
                    bin.BaseStream.Seek(20, SeekOrigin.Begin)
                    For sample = 0 To ALVAREL.Samples - 1
                        For channel = 0 To ALVAREL.Channels - 1
                            zData(channel)(sample) = bin.ReadSingle()
                            ' Progress is refreshed only on every thousandth sample. For example,
                            ' sample 250000 of 1000000 shows 25.
                            If sample Mod 1000 = 0 Then
                                ToolStripProgressBar1.Value = CInt(100 * (sample / ALVAREL.Samples))
                                Application.DoEvents()
                            End If
                        Next channel
                    Next sample
                    ToolStripProgressBar1.Value = 100
                End Using
            End Using

            ToolStripStatusLabel1.Text = "Checking sample values..."
            Application.DoEvents()
            ' Repair runs before the Graph menu is enabled, so anything opened from there sees
            ' only valid sample values.
            InterpolateOverInvalidSampleValues()

            ToolStripStatusLabel1.Text = "Checking channel names..."
            Application.DoEvents()
            CorrectChannelNames()

            ToolStripStatusLabel1.Text = "File opened."
            Me.Text = $"Opened: {ALVAREL.FileName}"
            ToolStripProgressBar1.Visible = False


            GraphToolStripMenuItem.Enabled = True
            ' Setup keeps the name and folder of the last file that opened successfully.
            Setup.LastFileName = ALVAREL.FileName
            Setup.LastFilePath = ALVAREL.PathName
            ImportToolStripMenuItem3.Enabled = True

        Catch error1 As ExpeDataException
            If _fileLog IsNot Nothing Then
                _fileLog.Trace($"Caught ExpeDataException: {error1.Message}.")
            End If
            MsgBox(error1.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Each invalid value is replaced by copying a valid neighbour, not by blending two. Sample 0
    ''' searches forward; every later sample searches backward. For example, [NaN, NaN, 5, 1E+25, 7]
    ''' becomes [5, 5, 5, 5, 7].
    ''' </summary>
    Private Sub InterpolateOverInvalidSampleValues()
        Dim channel As Int32

        For channel = 0 To ALVAREL.Channels - 1

            Dim invalidSampleCount As Int32 = 0
            For sampleIndex As Int32 = 0 To ALVAREL.Samples - 1

                If Not IsValidSampleValue(zData(channel)(sampleIndex)) Then

                    invalidSampleCount += 1

                    ' Stays 0 when the search finds nothing valid. A channel with no valid value
                    ' at all therefore becomes all zeros.
                    Dim replacementSampleValue As Single = 0
                    Dim sampleIndexEnd, sampleIndexStep As Int32

                    If IsFirstSample(sampleIndex) Then
                        ' At the beginning of the data we will have to search
                        ' forwards for a valid value
                        sampleIndexEnd = ALVAREL.Samples - 1
                        sampleIndexStep = 1

                    Else
                        ' For any other sample we search backwards for a valid value
                        sampleIndexEnd = 0
                        ' Earlier samples have already been repaired in this pass, and 0 also
                        ' counts as valid. So the backward search always stops at the sample just
                        ' before this one.
                        sampleIndexStep = -1

                    End If

                    ' Search for a valid sample value and use that as the replacement
                    ' value for the invalid value
                    For i = sampleIndex To sampleIndexEnd Step sampleIndexStep

                        If IsValidSampleValue(zData(channel)(i)) Then
                            replacementSampleValue = zData(channel)(i)
                            Exit For
                        End If

                    Next

                    zData(channel)(sampleIndex) = replacementSampleValue

                End If

            Next sampleIndex

            If invalidSampleCount > 0 And _fileLog IsNot Nothing Then
                _fileLog.Warn($"{invalidSampleCount} invalid values corrected in channel '{ALVAREL.Units(channel)}'")
            End If

            If ALVAREL.Channels > 1 Then
                ' Progress is reported per channel. Channel 2 of 5 gives 2 / 4 * 100 = 50; a
                ' single channel is skipped because the divisor would be zero.
                ToolStripProgressBar1.Value = channel / (ALVAREL.Channels - 1) * 100
            Else
                'No progress to report..
            End If
        Next channel

    End Sub

    ''' <summary>
    ''' A value is invalid if it is NaN or its magnitude is at least 1E+20. Infinities fail the
    ''' magnitude test.
    ''' </summary>
    Private Function IsValidSampleValue(value As Single) As Boolean

        If Single.IsNaN(value) Then
            Return False

        ElseIf Math.Abs(value) >= 1E+20 Then
            Return False

        End If

        Return True

    End Function

    Private Function IsLastSample(sample As Int32) As Boolean
        Return sample = ALVAREL.Samples - 1
    End Function

    Private Function IsFirstSample(sample As Int32) As Boolean
        Return sample = 0
    End Function

    ''' <summary>
    ''' Runs a fixed analysis on the bodymass_1 channel. It keeps only steady stretches, finds runs
    ''' that sit above the main level, and writes each long run's height above the nearby low level
    ''' into the channel, counting those runs.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim bodymass_ch As Integer
        Dim cname As String
        Dim i, n, f As Integer
        Dim v As Single
        Dim lv, sv As Single 'Longest Value, Shortest Value
        Dim t_min As Single = 100.0 'minimum number of breaths/min
        Dim t_max As Integer = 2000 'maximum number of breaths/min
        Dim hist() As Integer
        Dim hp As Integer
        Dim threshold As Single
        Dim t2(), v2() As Single
        Dim too, too2 As Single
        Dim z, acc As Single
        Dim GapStart, GapEnd, twitch As Integer

        TxtAnalyze.Text = ""

        cname = "bodymass_1"

        bodymass_ch = GetChannelNumber(cname)
        Dim v_in(ALVAREL.Samples - 1) As Single
        Dim sd(ALVAREL.Samples - 1) As Single
        Interpret("active channel " & cname)
        Interpret("create channel")
        Interpret("assign title 1000 = c_BodyMass_1")
        For i = 0 To ALVAREL.Samples - 1
            v_in(i) = zData(bodymass_ch)(i)
        Next
        ' The channel's contents after this call are added, doubled, to the saved original.
        ' Dividing by (1 / 2) multiplies by 2, so an original of 10 with 0.3 in the channel gives
        ' 10.6.
        Do_Savitsky_Golay_Diff(bodymass_ch, 7)
        For i = 0 To ALVAREL.Samples - 1
            zData(bodymass_ch)(i) = v_in(i) + zData(bodymass_ch)(i) / (1 / 2)
            v_in(i) = zData(bodymass_ch)(i)
        Next

        ' The four tests turn sd into a 0/1 mask. A value from 0.00001 to 0.25 ends as 1, because
        ' it passes only the third test. A value above 0.25 or below 0.00001 is set to 5000 and
        ' then to 0. For example, sd 0.1 gives 1, sd 0.5 gives 0, and sd 0 gives 0.
        MakeSlidingSD(7, bodymass_ch, sd)
        For i = 0 To ALVAREL.Samples - 1
            If sd(i) > 0.25 Then sd(i) = 5000.0
            If sd(i) < 0.00001 Then sd(i) = 5000.0
            If sd(i) < 1.0 Then sd(i) = 1.0
            If sd(i) > 1.0 Then sd(i) = 0.0
        Next

        Dim too_dt(ALVAREL.Samples - 1) As Single
        For i = 0 To ALVAREL.Samples - 1
            too_dt(i) = v_in(i) * sd(i)
        Next

        ' Finds the smallest and largest masked values between t_min and t_max; masked-out zeros
        ' fall below t_min and are ignored.
        sv = 10000.0
        lv = -sv
        For i = 0 To ALVAREL.Samples - 1
            v = too_dt(i)
            If v >= t_min And v <= t_max Then
                If v > lv Then lv = v
                If v < sv Then sv = v
            End If
        Next
        n = CInt(lv - sv)
        ' Uses bins 0.1 wide starting at sv. For example, with sv 150 the value 152.34 maps to
        ' CInt(23.41) = bin 23, and the 20 extra slots absorb rounding at the top.
        ReDim hist(n * 10 + 20)
        For i = 0 To ALVAREL.Samples - 1
            v = too_dt(i)
            If v >= sv And v <= lv Then
                n = CInt((v - sv + 0.001) * 10.0)
                hist(n) = hist(n) + 1
            End If
        Next

        n = 0
        hp = 0
        ' The peak is searched only in the lower half of the bins, less ten.
        For i = 0 To UBound(hist) \ 2 - 10
            If hist(i) > n Then
                n = hist(i)
                hp = i
            End If
        Next
        ' Sets the threshold from the most frequent level. For example, sv 150 and peak bin 23
        ' give CInt(152.3) = 152, then 157 after adding 5.
        threshold = CInt(sv + (hp / 10.0))
        threshold += 5.0

        ReDim t2(ALVAREL.Samples), v2(ALVAREL.Samples)

        For i = 0 To ALVAREL.Samples - 1
            v = too_dt(i)
            ' Masked samples are 0 and fall below the threshold, so they land in t2 as zeros. v2
            ' is nonzero only for steady values at or above the threshold.
            If v < threshold Then
                t2(i) = v
            Else
                v2(i) = v
            End If
        Next

        Dim downv(ALVAREL.Samples), work(ALVAREL.Samples - 1) As Single

        'We are placing a high pass filter over the DEAD values, using gaps in the data.

        i = -1
        twitch = 0
        While i < ALVAREL.Samples - 1
            i += 1
            ' Each run of nonzero v2 values is one gap. GapStart and GapEnd mark its first and
            ' last index, and downv collects its values with n counting them.
            If v2(i) > 0 Then

                GapStart = i
                n = 0
                While i < ALVAREL.Samples - 1
                    i += 1
                    If v2(i) = 0 Then Exit While
                    downv(n) = v2(i)
                    n += 1
                End While
                GapEnd = i - 1

                ' Only runs longer than five values are measured and counted in twitch.
                If n > 5 Then
                    twitch = twitch + 1
                    z = QuickMedian(downv, n - 1)
                    too = 0.0
                    too2 = 0.0

                    'Median of the low values after the gap.
                    n = GapEnd
                    f = 0
                    ' Collects the first run of low values after the gap, at most about 121 of
                    ' them. Its median is used only if more than five were collected.
                    Do
                        n += 1
                        If n >= ALVAREL.Samples - 1 Then Exit Do
                        If t2(n) > 0 Then
                            f = 0
                            Do
                                downv(f) = t2(n)
                                n += 1
                                If n >= ALVAREL.Samples - 1 Then Exit Do
                                f += 1
                                If f > 120 Then Exit Do
                                If t2(n) = 0 Then Exit Do
                            Loop
                            Exit Do
                        End If
                    Loop
                    If f > 5 Then too = QuickMedian(downv, f - 1)

                    'Median of the low values before the gap.
                    n = GapStart
                    f = 0
                    ' Does the same collection for the low values before the gap, scanning
                    ' backward and stopping before index 0.
                    Do
                        n -= 1
                        If n < 1 Then Exit Do
                        If t2(n) > 0 Then
                            f = 0
                            Do
                                downv(f) = t2(n)
                                n -= 1
                                If n < 1 Then Exit Do
                                f += 1
                                If f > 120 Then Exit Do
                                If t2(n) = 0 Then Exit Do
                            Loop
                            Exit Do
                        End If
                    Loop
                    If f > 5 Then too2 = QuickMedian(downv, f - 1)

                    f = 0
                    acc = 0.0
                    If too > 0 Then
                        acc += too
                        f += 1
                    End If
                    If too2 > 0 Then
                        acc += too2
                        f += 1
                    End If
                    ' z becomes the run's median minus the average of whichever low-level medians
                    ' were found. For example, 180 - (150 + 154) / 2 = 28 is written over the run.
                    ' Outside measured runs, work stays 0.
                    If f > 0 Then
                        acc /= f
                        z -= acc
                        For n = GapStart To GapEnd
                            work(n) = z
                        Next
                        TxtAnalyze.Text = TxtAnalyze.Text & Str(z) & Str(i) & vbCrLf
                        Application.DoEvents()
                    End If

                End If


            End If
        End While

        ' The processed work array, not the filtered input, replaces the channel's data.
        StitchChannel(work, False, 0)
        For i = 0 To ALVAREL.Samples - 1
            zData(bodymass_ch)(i) = work(i)
        Next

        MsgBox(Str(twitch))
        Interpret("speak The Experiment Has Finished")

    End Sub

    ''' <summary>
    ''' Case-insensitive lookup that returns the index of the first matching entry, or -1. For
    ''' example, "time" in {"Date", "Time"} gives 1.
    ''' </summary>
    Private Function GetHeaderMatch(srch() As String, fi As String) As Integer
        Dim i As Short

        For i = 0 To UBound(srch)
            If LCase$(srch(i)) = LCase$(fi) Then
                GetHeaderMatch = i
                Exit Function
            End If
        Next
        GetHeaderMatch = -1
        Exit Function
    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        MsgBox(Str(Interpret_Intake_GroupedRFID(1)))

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'Temp Button for Testing.
        MsgBox(Str("3.1412"))

    End Sub

    ''' <summary>
    ''' Runs fixed extract_data commands and shows each result. Only the first command clears its
    ''' target first, and the second is run three times. The spreadsheet is then turned into text
    ''' and passed to StringToExcel.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim interpreter As String
        Dim p As String

        interpreter = "extract_data source_channel [Date_and_Time] criterion_channel RespCage_A from 1 to 1 extraction_type End percent 50 clear_first destination clipboard"
        p = "spreadsheet"
        MsgBox(Interpret_Extract_Columns(interpreter))

        interpreter = "extract_data source_channel VO2_1 criterion_channel RespCage_A from 1 to 1 extraction_type End percent 50 destination clipboard"
        MsgBox(Interpret_Extract_Columns(interpreter))

        MsgBox(Interpret_Extract_Columns(interpreter))

        MsgBox(Interpret_Extract_Columns(interpreter))

        Dim s As String = SpreadSheetToString()

        MsgBox(Str(StringToExcel(s, "")))
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim n, o As String

        Clipboard.Clear()

        ' Column -1, row 0 places the spreadsheet cursor before the first cell, so the first write
        ' goes to the start.
        SpreadSheet.Col = -1
        SpreadSheet.Row = 0

        n = "VO2_1"
        o = "writestats Mean to spreadsheet decimal_places 3"
        ' The writestats command names no channel, so ALVAREL.Active is set before each mean and
        ' write.
        ALVAREL.Active = GetChannelNumber(n)
        MsgBox(n & " Mean: " & Str(Interpret_Mean(n)))
        MsgBox(n & " Write: " & Str(Interpret_WriteStats(o)))

        'Repeated Same Commands on Second Column..
        n = "VCO2_1"
        ALVAREL.Active = GetChannelNumber(n)
        MsgBox(n & " Mean: " & Str(Interpret_Mean(n)))
        MsgBox(n & " Write: " & Str(Interpret_WriteStats(o)))

        'New Column RQ
        n = "RQ_1"
        ALVAREL.Active = GetChannelNumber(n)
        MsgBox(n & " Mean: " & Str(Interpret_Mean(n)))
        MsgBox(n & " Write: " & Str(Interpret_WriteStats(o)))
        ' Newline ends the first row of three values. The second block repeats the same channels
        ' and adds a column title for each.
        MsgBox(n & " Write: " & Str(Interpret_WriteStats("writestats Newline to spreadsheet")))

        n = "VO2_1"
        ALVAREL.Active = GetChannelNumber(n)
        MsgBox(n & " Mean: " & Str(Interpret_Mean(n)))
        MsgBox(n & " Write: " & Str(Interpret_WriteStats(o)))
        MsgBox(n & " Title: " & Str(Do_Column_Title("VO2", "spreadsheet", -1, 0, 0)))

        'Repeated Same Commands on Second Column..
        n = "VCO2_1"
        ALVAREL.Active = GetChannelNumber(n)
        MsgBox(n & " Mean: " & Str(Interpret_Mean(n)))
        MsgBox(n & " Write: " & Str(Interpret_WriteStats(o)))
        MsgBox(n & " Title: " & Str(Do_Column_Title("VCO2", "spreadsheet", -1, 0, 0)))

        'New Column RQ
        n = "RQ_1"
        ALVAREL.Active = GetChannelNumber(n)
        MsgBox(n & " Mean: " & Str(Interpret_Mean(n)))
        MsgBox(n & " Write: " & Str(Interpret_WriteStats(o)))
        MsgBox(n & " Title: " & Str(Do_Column_Title("RQ", "spreadsheet", -1, 0, 0)))

        Dim s As String = SpreadSheetToString()

        MsgBox(Str(StringToExcel(s, "")))

        ' The clipboard was cleared at the start, so after this it holds only this run's
        ' spreadsheet text.
        Clipboard.SetText(s)

    End Sub


    Private Sub DGV1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)

    End Sub

    ''' <summary>
    ''' Renumbers every row header from 1 after each add or remove, so numbers stay contiguous. For
    ''' example, deleting row 2 of 4 relabels the old rows 3 and 4 as 2 and 3.
    ''' </summary>
    Private Sub NumberGridViewRows() Handles DGV1.RowsAdded, DGV1.RowsRemoved
        Dim item As DataGridViewRow

        For Each item In DGV1.Rows
            item.HeaderCell.Value = (item.Index + 1).ToString()
        Next
    End Sub

    Private Sub DGVContext1_Opening(sender As Object, e As CancelEventArgs) Handles DGVContext1.Opening

    End Sub

    Private Sub DeleteRowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteRowToolStripMenuItem.Click
        ' Uses the row index saved by the right-click handler. The grid's placeholder new row
        ' cannot be removed, so it is skipped.
        If DGV1.Rows(Scratch.IntVar1).IsNewRow = False Then
            DGV1.Rows.RemoveAt(Scratch.IntVar1)
        End If
    End Sub

    Private Sub DGV1_CellContentClick_1(sender As Object, e As DataGridViewCellEventArgs) Handles DGV1.CellContentClick

    End Sub

    Private Sub DGV1_CellMouseUp1(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGV1.CellMouseUp
        'If Right mouse button release
        If e.Button = MouseButtons.Right Then
            'If not cell titles,
            If e.RowIndex >= 0 Then
                'Then set everything up.
                DGV1.Rows(e.RowIndex).Selected = True
                ' Stores the clicked row for the context menu's Delete Row item, since the menu
                ' click carries no row index.
                Scratch.IntVar1 = e.RowIndex
                DGV1.CurrentCell = DGV1.Rows(e.RowIndex).Cells(0)
                'Finally show menu
                DGVContext1.Show(DGV1, e.Location)
                DGVContext1.Show(Cursor.Position)
            End If
        End If
    End Sub

End Class
