Imports LibExpeData

Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the whole in-memory dataset in the 1003.0 binary layout. The order of the writes
    ''' below is the file layout. OpenDataFile only treats a file as binary when its first Single is
    ''' 1003.0, so nothing may be written before that value.
    ''' </summary>
    Public Sub ALVAREL_Write_Entire_Datafile()
        Dim fstream As System.IO.FileStream
        Dim bwriter As System.IO.BinaryWriter
        Dim marker As Integer
        Dim tempsng As Single
        Dim nmarkers As Integer
        Dim mb() As Byte
        Dim sample As Integer
        Dim cs As Integer
        Dim tempstr1 As String
        Dim tempstr2 As String

        'First, backup file if it exists...
        If System.IO.File.Exists(ALVAREL.PathName & ALVAREL.FileName) Then
            ' The old file is copied to ".bak", replacing any earlier backup, before it is
            ' deleted. A save that fails part-way therefore still leaves the previous version on
            ' disk.
            System.IO.File.Copy(ALVAREL.PathName & ALVAREL.FileName, ALVAREL.PathName & ALVAREL.FileName & ".bak", True)
            System.IO.File.Delete(ALVAREL.PathName & ALVAREL.FileName)
        End If

        ALVAREL.Name = ALVAREL.PathName & ALVAREL.FileName

        'Save binary file to path name:
        ToolStripStatusLabel1.Text = "Saving file..."
        fstream = New System.IO.FileStream(ALVAREL.PathName & ALVAREL.FileName, IO.FileMode.Create)
        bwriter = New System.IO.BinaryWriter(fstream)

        'MACRO INTERPRETER VERSION:
        tempsng = 1003.0
        bwriter.Write(tempsng)

        'ALVAREL VERSION
        ALVAREL.Version = 1.02
        ' This sets Version to 1.02 in the shared ALVAREL state, not only in the file. Later
        ' transformed saves, which write ALVAREL.Version, also carry 1.02.
        tempsng = ALVAREL.Version
        bwriter.Write(tempsng)

        'CHANNELS:
        tempsng = ALVAREL.Channels
        ' Channels and Samples are stored as Single here. The channel count is written again
        ' further down as an Integer.
        bwriter.Write(tempsng)

        'SAMPLES:
        tempsng = ALVAREL.Samples
        bwriter.Write(tempsng)

        'SAMPLE INTERVAL:
        tempsng = ALVAREL.SInt
        bwriter.Write(tempsng)

        ' Samples are interleaved: every channel for sample 0, then every channel for sample 1,
        ' and so on. The block holds Samples × Channels values.
        For sample = 0 To ALVAREL.Samples - 1
            For cs = 0 To ALVAREL.Channels - 1
                'DATA SAMPLES:
                bwriter.Write(zData(cs)(sample))
            Next 'Going through each channels.
        Next 'Going through time...

        'NUMBER OF EVENTS PER CHANNEL:
        tempsng = 0 'NO LONGER USED!
        ' Ten zero Singles per channel are still written so the position of every field after them
        ' stays the same.
        For cs = 0 To ALVAREL.Channels - 1
            'EVENTS%
            For sample = 1 To 10
                bwriter.Write(tempsng)
            Next
        Next

        'TIME DATE FILE WAS RECORDED:
        'Day%, Month%, Year%, Hour%, Minute%, Second%
        'DAY
        tempsng = ALVAREL.Day
        bwriter.Write(tempsng)
        'MONTH
        tempsng = ALVAREL.Month
        bwriter.Write(tempsng)
        'YEAR
        tempsng = ALVAREL.Year
        bwriter.Write(tempsng)
        'HOUR
        tempsng = ALVAREL.Hour
        bwriter.Write(tempsng)
        'MINUTES
        tempsng = ALVAREL.Minute
        bwriter.Write(tempsng)
        'SECOND
        tempsng = ALVAREL.Second
        bwriter.Write(tempsng)

        'FILE HEADER/REMARKS:
        If Len(ALVAREL.Remarks) > 240 Then 'Will it fit in a 241 byte header?
            'It won't fit!
            tempstr1 = Mid(ALVAREL.Remarks, 1, 240)
            ' Remarks longer than 240 characters are split, not truncated. The remainder is saved
            ' in the length-prefixed "Citadel setup info" block near the end. For example, 300
            ' characters put 1–240 here and the last 60 there.
            tempstr2 = Mid(ALVAREL.Remarks, 241, Len(ALVAREL.Remarks))
        Else
            'It fits, so it is all the first string:
            tempstr1 = ALVAREL.Remarks
            tempstr2 = ""
        End If

        ReDim mb(240)
        ' The same mb buffer is reused for every fixed-width text field below, each time with the
        ' width passed to ProcruString.
        ProcruString(tempstr1, 240, mb)
        bwriter.Write(mb)

        'NUMBER OF MARKERS:
        bwriter.Write(ALVAREL.Markers)
        'MARKERS ARRAY:
        For marker = 0 To ALVAREL.Markers - 1
            ' Markers has no bounds check here, so it must hold at least ALVAREL.Markers entries.
            bwriter.Write(Markers(marker))
        Next

        'NOTE MARKERS
        nmarkers = ALVAREL.NoteMarkers
        bwriter.Write(nmarkers)

        If nmarkers > 0 Then
            For marker = 0 To nmarkers - 1
                ProcruString(ALVAREL.NoteMarker(marker), 256, mb)
                bwriter.Write(mb)
            Next
        End If

        'CHANNELS
        ' This Integer channel count and the Single in the header both come from ALVAREL.Channels, so
        ' they always agree.
        bwriter.Write(ALVAREL.Channels)
        For cs = 0 To ALVAREL.Channels - 1
            ProcruString(ALVAREL.Units(cs), 24, mb) 'Write UNITS1 to binary file
            bwriter.Write(mb)
            ProcruString(ALVAREL.Units2(cs), 16, mb) 'Write UNITS2 to binary file
            bwriter.Write(mb)
            ProcruString(ALVAREL.Instrument(cs), 32, mb) 'Write INSTRUMENT1 to binary file
            bwriter.Write(mb)
            ' Instrument 2 and 3 are always saved as "None". No ALVAREL value is stored for them.
            ProcruString("None", 32, mb) 'Write INSTRUMENT2 to binary file
            bwriter.Write(mb)
            ProcruString("None", 32, mb) 'Write INSTRUMENT3 to binary file
            bwriter.Write(mb)

            ' BASE is always written as 0.
            sample = 0  'Write BASE to binary file
            bwriter.Write(sample)

            bwriter.Write(ALVAREL.GraphColor(cs))  'Write GRAPHCOLOR to binary file

            ' There are 21 channel variables (indices 0 to 20), followed by 10 zero Singles. That
            ' makes 31 Singles after the two Integers of each channel record.
            For sample = 0 To 20 'Write CHANVARS to binary file
                tempsng = ALVAREL.ChannelVars(cs, sample)
                bwriter.Write(tempsng)
            Next

            tempsng = 0
            For sample = 1 To 10 'Write BLANK Channel variables to binary file
                bwriter.Write(tempsng)
            Next
        Next

        'USER VARIABLES:
        For cs = 1 To 50
            ' User variables 1 to 50 are saved; index 0 is never written.
            bwriter.Write(ALVAREL.UserVars(cs))
        Next

        'USER VARIABLE NAMES
        nmarkers = Len(ALVAREL.UserVarNames)
        ' Variable-length text is stored as an Integer length followed by the text. A zero length
        ' writes nothing after it.
        bwriter.Write(nmarkers)
        If nmarkers > 0 Then
            ProcruString(ALVAREL.UserVarNames, nmarkers, mb)
            bwriter.Write(mb)
        End If

        'Setup filename:
        'NOTE1: SETUP FILE INFO WAS ORIGINALLY SAVED AS OUT-OF-DATE SETUP INFO.
        'MUST NEVER TRY TO SET UP HARDCODED EDTASK NUMBERS AND GAIN VALUES AGAIN!
        'NOTE2: For now it will always save in version 1.99 format (192 bytes total)
        '                       (between now and the next save it will switch to version 1.00 style)
        nmarkers = 192
        ' 192 is the sum of the setup file field and the setup path field that follow: 64 + 128 =
        ' 192.
        bwriter.Write(nmarkers)

        'The name of the setup file:
        ProcruString(ALVAREL.SetupFile, 64, mb)
        bwriter.Write(mb)

        'The name of the setup path:
        ProcruString(ALVAREL.SetupPath, 128, mb)
        bwriter.Write(mb)

        'Citadel setup info:
        nmarkers = Len(tempstr2)
        ' This is the remarks overflow from above; its length is 0 when the remarks fit in 240
        ' characters.
        bwriter.Write(nmarkers)
        If nmarkers > 0 Then
            ProcruString(tempstr2, nmarkers, mb)
            bwriter.Write(mb)
        End If

        'CLOSE FILE:
        bwriter.Close()
        fstream.Close()

        ToolStripStatusLabel1.Text = "File saved."
        ' DoEvents lets the status label repaint before control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim tmpfilename As String

        ' The dialog's earlier name is remembered so it can be restored if OK comes back with an
        ' empty name.
        tmpfilename = OpenFileDialog1.FileName

        'Current path?:
        With OpenFileDialog1
            ' LastFilePath only sets the starting folder. FileName is cleared either way, so no
            ' earlier name is preselected.
            If Setup.LastFilePath <> "" Then
                .InitialDirectory = Setup.LastFilePath
                .FileName = ""
            Else
                .FileName = ""
            End If

            'Set Filter to all the types you want listed.
            .Filter = "ExpeData Files (*.exp) |*.exp|Text Files (*.csv, *.txt)|*.csv;*.txt|All files (*.*) |*.*"
            .Multiselect = False
            DialogResult = .ShowDialog()
        End With

        If DialogResult = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog1.FileName = "" Then
                Call Update_Macro_RunStop_Buttons()
                OpenFileDialog1.FileName = tmpfilename

            Else
                _fileLog.Trace(String.Format("Opening file: {0}", OpenFileDialog1.FileName))
                OpenDataFile(OpenFileDialog1.FileName)
                UpdateInfo()
                TabControl1.SelectedIndex = 0
                Call Update_Macro_RunStop_Buttons()
                Exit Sub

            End If

        Else
            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Chooses between text import and the binary reader. If an import fails, it returns before
    ''' FileName and PathName are set, so those keep the previous file's values.
    ''' </summary>
    Public Sub OpenDataFile(filename As String)

        Dim temp As Integer
        Dim actiontaken As Boolean

        ALVAREL.Name = filename

        'Is it a binary or text file?:
        actiontaken = False
        ' The test finds ".csv" or ".txt" anywhere in the lower-cased path, not only at its end.
        If InStr(LCase(ALVAREL.Name), ".csv") > 0 Or InStr(LCase(ALVAREL.Name), ".txt") > 0 Then
            'Is a CSV file, open as such:
            actiontaken = ImportASCII(ALVAREL.Name)
            If actiontaken = False Then Exit Sub
        Else
            Dim expdata As ExpeMetaData
            Dim fstream As System.IO.FileStream
            Dim breader As System.IO.BinaryReader
            Dim idSingle As Single
            Dim result As Boolean
            fstream = New System.IO.FileStream(ALVAREL.Name, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            breader = New System.IO.BinaryReader(fstream)
            ' Only the first 4 bytes are read to identify the format. A file shorter than that
            ' makes ReadSingle throw, and the file is closed either way.
            Try
                idSingle = breader.ReadSingle
            Finally
                breader.Close()
            End Try

            ' The exact comparison holds because 1003.0 is exactly representable as a Single and
            ' the save routines write it as is.
            If idSingle = 1003.0 Then
                'Is a macro 1003 file, open as such:
                expdata = Nothing
                ' expdata is passed to ALVAREL_Read_DataFile only when preprocessing returns True.
                result = ALVAREL_PreProcess_DataFile(ALVAREL.Name, False, expdata)
                If result Then
                    ALVAREL_Read_DataFile(expdata)
                Else
                    Exit Sub
                End If
            Else
                'Is perhaps an ASCII file, open as such:
                actiontaken = ImportASCII(ALVAREL.Name)
                If actiontaken = False Then Exit Sub
            End If

        End If

        'Filenames:
        temp = InStrRev(ALVAREL.Name, "\")
        ALVAREL.FileName = System.IO.Path.GetFileName(ALVAREL.Name)
        ' The folder keeps its trailing separator, as the save routines join PathName and
        ' FileName directly.
        ALVAREL.PathName = Mid(ALVAREL.Name, 1, Len(ALVAREL.Name) - Len(ALVAREL.FileName))
    End Sub

    Private Sub AnalyzeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AnalyzeToolStripMenuItem.Click
        TxtAnalyze.Text = AnalyzeFile()
    End Sub

    ''' <summary>
    ''' Runs only on multiplexed raw-metabolic data and works in place. Raw channels are overwritten
    ''' with derived values and renamed, so the raw signals are not kept in memory afterward.
    ''' </summary>
    Private Sub TransformToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TransformToolStripMenuItem.Click

        Dim thiscage As Byte
        Dim cagestr As String
        Dim FiO2num As Integer
        Dim FiCO2num As Integer
        Dim WVPnum As Integer
        Dim BPnum As Integer
        Dim flownum As Integer
        Dim Cagenum As Integer
        Dim FiCO2destnum As Integer
        Dim CageVO2num As Integer
        Dim CageVCO2num As Integer
        Dim CageRQnum As Integer
        Dim RQnum As Integer
        Dim firstcage As Integer
        Dim lastcage As Integer
        Dim VH2Odestnum As Integer
        Dim VH2Odata As Integer
        Dim EEdest As Integer
        Dim thiscagenum As Integer

        If Not (ALVAREL.IsMultiplexed And ALVAREL.HazRawMetabolic) Then
            Exit Sub
        End If

        'Lag correct the signals, take the fractional concentrations,
        'perform the Z-transform, do the WVP_Dil_Corr and the BP_Corr.
        For thiscage = 65 To ALVAREL.MaxMux
            ' Byte values from 65 upward are the letters "A", "B", …, giving suffixes "_A", "_B"
            ' up to Chr(MaxMux).
            cagestr = "_" & Chr(thiscage)

            'Cageify:
            FiO2num = GetChannelNumber("O2" & cagestr)
            FiCO2num = GetChannelNumber("CO2" & cagestr)
            WVPnum = GetChannelNumber("WVP" & cagestr)
            BPnum = GetChannelNumber("BP" & cagestr)
            flownum = GetChannelNumber("FR" & cagestr)
            Cagenum = GetChannelNumber("RespCage" & cagestr)

            ' A multiplexer letter missing any of these channels is skipped entirely.
            If FiO2num >= 0 And FiCO2num > 0 And WVPnum > 0 And BPnum > 0 Then

                ToolStripStatusLabel1.Text = "Correcting O2 " & cagestr & " lag..."
                ' Lags differ per gas (4, 2 and 1). They are applied before any step that combines
                ' channels.
                Do_Lag(FiO2num, 4)

                ToolStripStatusLabel1.Text = "Correcting CO2 " & cagestr & " lag..."
                Do_Lag(FiCO2num, 2)

                ToolStripStatusLabel1.Text = "Correcting H2O " & cagestr & " lag..."
                Do_Lag(WVPnum, 1)

                ToolStripStatusLabel1.Text = "Response correcting O2 " & cagestr & "..."
                Do_Z_Transform(FiO2num, 0.26!)

                ToolStripStatusLabel1.Text = "Response correcting CO2 " & cagestr & "..."
                Do_Z_Transform(FiCO2num, 0.26!)

                ToolStripStatusLabel1.Text = "Response correcting WVP " & cagestr & "..."
                Do_Z_Transform(WVPnum, 0.26!)

                ToolStripStatusLabel1.Text = "Gain correcting WVP " & cagestr & "..."
                ' WVP is gain-corrected here because the next two steps use it to dilution-correct
                ' O2 and CO2.
                Do_Correct_WVP_Gain("WVP" & cagestr, 1.03!, 1)

                ToolStripStatusLabel1.Text = "WVP dilution correcting O2 " & cagestr & "..."
                Application.DoEvents()
                Do_WVP_Dil_Corr(BPnum, WVPnum, FiO2num)

                ToolStripStatusLabel1.Text = "WVP dilution correcting CO2 " & cagestr & "..."
                Do_WVP_Dil_Corr(BPnum, WVPnum, FiCO2num)

                ToolStripStatusLabel1.Text = "BP correcting O2 " & cagestr & "..."
                Application.DoEvents()
                Do_BP_Corr(BPnum, FiO2num, False)

                ToolStripStatusLabel1.Text = "BP correcting CO2 " & cagestr & "..."
                Do_BP_Corr(BPnum, FiCO2num, True)

                'Temporarily set VacPress to FiCO2 so variables are consistent with gas transforms
                'macros.  VCO2 created from this will be set by convention
                Do_Rename("VacPress" & cagestr, "FiCO2" & cagestr)
                ' The VacPress channel slot is reused as the FiCO2 destination. It is renamed to
                ' RQ further down, so its final content is RQ.
                FiCO2destnum = GetChannelNumber("FiCO2" & cagestr)

                ToolStripStatusLabel1.Text = "Creating FiCO2 " & cagestr & "..."
                Do_Create_Interpolated(FiCO2destnum, Cagenum, 0, "=", FiCO2num, FiCO2num, "level", 25.0!)

                ToolStripStatusLabel1.Text = "Spanning O2" & cagestr & "..."
                Do_Baseline(FiO2num, Cagenum, 0, "level", 25.0!, False, 0.2094!)

                ToolStripStatusLabel1.Text = "Baselining O2" & cagestr & "..."
                Do_Baseline(FiO2num, Cagenum, 0, "level", 25.0!, True, 0!)

                ToolStripStatusLabel1.Text = "Baselining CO2" & cagestr & "..."
                Application.DoEvents()
                Do_Baseline(FiCO2num, Cagenum, 0, "level", 25.0!, False, 0!)

                ToolStripStatusLabel1.Text = "Calculating VO2" & cagestr & " & VCO2" & cagestr & "..."
                Application.DoEvents()
                ' VO2 and VCO2 replace the O2 and CO2 channel data, which is why those channels
                ' are renamed next.
                Do_VO2_VCO2(flownum, FiO2num, FiCO2num, FiCO2destnum)

                Do_Rename("O2" & cagestr, "VO2" & cagestr)
                Do_Rename("CO2" & cagestr, "VCO2" & cagestr)

                ToolStripStatusLabel1.Text = "Calculating H2O" & cagestr & "..."
                Application.DoEvents()
                Do_FractionalConc(WVPnum, BPnum)

                ToolStripStatusLabel1.Text = "Baselining H2O" & cagestr & "..."
                Do_Baseline(WVPnum, Cagenum, 0, "level", 25.0!, False, 0!)

                ToolStripStatusLabel1.Text = "Creating FiH2O" & cagestr & "..."
                ' FiCO2destnum is reused to hold FiH2O, overwriting the interpolated FiCO2. This
                ' step must therefore stay after Do_VO2_VCO2.
                Do_Create_Interpolated(FiCO2destnum, Cagenum, 0, "=", WVPnum, WVPnum, "level", 25.0!)

                ToolStripStatusLabel1.Text = "Calculating VH2O" & cagestr & "..."
                Do_VH2O(flownum, WVPnum, FiCO2destnum)
                Do_Rename("WVP" & cagestr, "VH2O" & cagestr)

                VH2Odata = WVPnum

                ' The same slot becomes the RQ destination passed to Do_RQ.
                Do_Rename("FiCO2" & cagestr, "RQ" & cagestr)

                RQnum = FiCO2destnum

                ToolStripStatusLabel1.Text = "Calculating RQ" & cagestr & "..."
                Do_RQ(FiO2num, FiCO2num, RQnum)

                ' Each multiplexer letter serves eight cages: "_A" gives cages 1–8, "_B" gives
                ' 9–16 and "_C" gives 17–24.
                firstcage = ((thiscage - 65) * 8) + 1
                lastcage = firstcage + 7
                For thiscagenum = firstcage To lastcage

                    ToolStripStatusLabel1.Text = "Extracting cage" & Str(thiscagenum) & " data..."
                    Application.DoEvents()
                    ' Per-cage results go into existing channels found by name after renaming
                    ' them. Cage numbers appear unpadded, as in "VO2_9".
                    Do_Rename("RT_VO2_" & Format$(thiscagenum, ""), "VO2_" & Format$(thiscagenum, ""))
                    CageVO2num = GetChannelNumber("VO2_" & Format$(thiscagenum, ""))

                    ToolStripStatusLabel1.Text = "Creating interpolated cage" & Str(thiscagenum) & " VO2 data..."
                    Do_Create_Interpolated(CageVO2num, Cagenum, thiscagenum, "=", FiO2num, RQnum, "level", 25.0!)

                    Do_Rename("RT_VCO2_" & Format$(thiscagenum, ""), "VCO2_" & Format$(thiscagenum, ""))
                    CageVCO2num = GetChannelNumber("VCO2_" & Format$(thiscagenum, ""))

                    ToolStripStatusLabel1.Text = "Creating interpolated cage" & Str(thiscagenum) & " VCO2 data..."
                    Do_Create_Interpolated(CageVCO2num, Cagenum, thiscagenum, "=", FiCO2num, RQnum, "level", 25.0!)

                    Do_Rename("RT_RQ_" & Format$(thiscagenum, ""), "RQ_" & Format$(thiscagenum, ""))
                    CageRQnum = GetChannelNumber("RQ_" & Format$(thiscagenum, ""))

                    ToolStripStatusLabel1.Text = "Creating interpolated cage" & Str(thiscagenum) & " RQ data..."
                    Do_Create_Interpolated(CageRQnum, Cagenum, thiscagenum, "=", RQnum, RQnum, "level", 25.0!)

                    ' Cage_FRSet_n and Cage_FR_n are overwritten as VH2O_n and kcal_hr_n. Those
                    ' two channels no longer exist under their old names after the transform.
                    Do_Rename("Cage_FRSet_" & Format$(thiscagenum, ""), "VH2O_" & Format$(thiscagenum, ""))
                    VH2Odestnum = GetChannelNumber("VH2O_" & Format$(thiscagenum, ""))

                    ToolStripStatusLabel1.Text = "Creating interpolated cage" & Str(thiscagenum) & " VH2O data..."
                    Do_Create_Interpolated(VH2Odestnum, Cagenum, thiscagenum, "=", VH2Odata, VH2Odata, "level", 25.0!)

                    Do_Rename("Cage_FR_" & Format$(thiscagenum, ""), "kcal_hr_" & Format$(thiscagenum, ""))
                    EEdest = GetChannelNumber("kcal_hr_" & Format$(thiscagenum, ""))

                    ToolStripStatusLabel1.Text = "Creating interpolated cage" & Str(thiscagenum) & " EE data..."
                    ' EE is computed from the cage VO2 and VCO2 channels just filled, so it must
                    ' come after them.
                    Do_EE(CageVO2num, CageVCO2num, EEdest, "kcal_hr")
                Next

            Else
                Continue For
            End If
        Next

        ToolStripStatusLabel1.Text = "Done."
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Writes only the channels flagged in WriteThis, which needs an entry for every index from 0
    ''' to Channels - 1. The layout matches ALVAREL_Write_Entire_Datafile, with the per-channel blocks
    ''' filtered and a length-prefixed original file name added at the end.
    ''' </summary>
    Private Sub ALVAREL_Write_Transformed_Datafile_ALVAREL(WriteThis() As Boolean, FileName As String)

        Dim fstream As System.IO.FileStream
        Dim bwriter As System.IO.BinaryWriter
        Dim tempsng As Single
        Dim nmarkers As Integer
        Dim marker As Integer
        Dim mb() As Byte
        Dim sample As Integer
        Dim cs As Integer
        Dim tempstr1 As String
        Dim tempstr2 As String
        Dim tempstr3 As String = ""
        Dim chancount As Integer
        Dim tempfilepath As String
        Dim tempnan() As Single

        ' A name without a backslash is placed in the folder of the current data file.
        If InStr(FileName, "\") > 0 Then
            'Assume valid full path name?:
            tempfilepath = FileName
        Else
            'Assume only filename or relative, so make it a path based on the Alvarel file name path:
            tempfilepath = ALVAREL.PathName & "\" & FileName
        End If

        'First, backup file if it exists...
        If System.IO.File.Exists(tempfilepath) Then
            System.IO.File.Copy(tempfilepath, tempfilepath & ".bak", True)
            System.IO.File.Delete(tempfilepath)
        End If

        'Save binary file to a new filename:
        fstream = New System.IO.FileStream(tempfilepath, System.IO.FileMode.Create)
        bwriter = New System.IO.BinaryWriter(fstream)

        'MACRO INTERPRETER VERSION: We will save all transformed files as V 1003.0 from now on, so
        '                           that any new 6 bytes added to header info can be read back in.
        tempsng = 1003.0
        bwriter.Write(tempsng)

        'ALVAREL VERSION
        tempsng = ALVAREL.Version
        bwriter.Write(tempsng)

        'CHANNELS: Set to checked, so not yet known until we loop through and see.
        chancount = 0
        For cs = 0 To ALVAREL.Channels - 1
            If WriteThis(cs) = True Then chancount = chancount + 1
        Next
        tempsng = chancount
        ' tempnan holds the last value written for each channel; every entry starts at 0.
        ReDim tempnan(ALVAREL.Channels) 'So we can keep a NaN previous data point holder!
        bwriter.Write(tempsng)

        'SAMPLES:
        tempsng = ALVAREL.Samples
        bwriter.Write(tempsng)

        'SAMPLE INTERVAL:
        tempsng = ALVAREL.SInt
        bwriter.Write(tempsng)

        For sample = 0 To ALVAREL.Samples - 1

            'DATA SAMPLES:
            For cs = 0 To ALVAREL.Channels - 1
                If WriteThis(cs) = True Then
                    ' Values beyond ±1,000,000 are replaced by the channel's last written value,
                    ' or by 0 if none has been written yet. NaN fails this comparison and is
                    ' written unchanged.
                    If Math.Abs(zData(cs)(sample)) > 1000000.0 Then
                        'Unrealistic data value, set to previous known good data point:
                        bwriter.Write(tempnan(cs))
                    Else
                        bwriter.Write(zData(cs)(sample))
                        ' Only values written as is update the holder, so a run of out-of-range
                        ' values repeats the same last value.
                        tempnan(cs) = zData(cs)(sample)
                    End If
                End If
            Next

        Next

        'NUMBER OF EVENTS PER CHANNEL:
        tempsng = 0 'NO LONGER USED!
        For cs = 0 To ALVAREL.Channels - 1
            If WriteThis(cs) = True Then
                'EVENTS%
                For sample = 1 To 10
                    bwriter.Write(tempsng)
                Next
            End If
        Next

        'TIME DATE FILE WAS RECORDED:
        'Day%, Month%, Year%, Hour%, Minute%, Second%
        'DAY
        tempsng = ALVAREL.Day
        bwriter.Write(tempsng)
        'MONTH
        tempsng = ALVAREL.Month
        bwriter.Write(tempsng)
        'YEAR
        tempsng = ALVAREL.Year
        bwriter.Write(tempsng)
        'HOUR
        tempsng = ALVAREL.Hour
        bwriter.Write(tempsng)
        'MINUTES
        tempsng = ALVAREL.Minute
        bwriter.Write(tempsng)
        'SECOND
        tempsng = ALVAREL.Second
        bwriter.Write(tempsng)

        'FILE HEADER/REMARKS:
        If Len(ALVAREL.Remarks) > 240 Then 'Will it fit in a 240 byte header?
            'It won't fit!
            tempstr1 = Mid(ALVAREL.Remarks, 1, 240)
            tempstr2 = Mid(ALVAREL.Remarks, 241, Len(ALVAREL.Remarks))
        Else
            'It fits, so it is all the first string:
            tempstr1 = ALVAREL.Remarks
            tempstr2 = ""
        End If
        ReDim mb(240)
        ProcruString(tempstr1, 240, mb)
        bwriter.Write(mb)

        'NUMBER OF MARKERS:
        bwriter.Write(ALVAREL.Markers)
        'MARKERS ARRAY:
        If ALVAREL.Markers > 0 Then
            For marker = 0 To ALVAREL.Markers - 1
                bwriter.Write(Markers(marker))
            Next
        End If

        'NOTE MARKERS
        nmarkers = ALVAREL.NoteMarkers
        bwriter.Write(nmarkers)

        If nmarkers > 0 Then
            For marker = 0 To nmarkers - 1
                ProcruString(ALVAREL.NoteMarker(marker), 256, mb)
                bwriter.Write(mb)
            Next
        End If

        'CHANNELS
        ' This count equals the Single channel count in the header, since both are chancount.
        bwriter.Write(chancount)
        For cs = 0 To ALVAREL.Channels - 1
            If WriteThis(cs) = True Then
                'Write UNITS1 to binary file
                ProcruString(ALVAREL.Units(cs), 24, mb)
                bwriter.Write(mb)

                'Write UNITS2 to binary file
                ProcruString(ALVAREL.Units2(cs), 16, mb)
                bwriter.Write(mb)

                'Write INSTRUMENT1 to binary file
                ProcruString(ALVAREL.Instrument(cs), 32, mb)
                bwriter.Write(mb)

                'Write INSTRUMENT2 to binary file
                ProcruString("None", 32, mb)
                bwriter.Write(mb)

                'Write INSTRUMENT3 to binary file
                ProcruString("None", 32, mb)
                bwriter.Write(mb)

                'Write BASE to binary file
                sample = 0
                bwriter.Write(sample)

                'Write GRAPHCOLOR to binary file
                bwriter.Write(ALVAREL.GraphColor(cs))

                'Write CHANVARS to binary file
                For sample = 0 To 20
                    tempsng = ALVAREL.ChannelVars(cs, sample)
                    bwriter.Write(tempsng)
                Next

                'Write BLANK Channel variables to binary file
                tempsng = 0
                For sample = 1 To 10
                    bwriter.Write(tempsng)
                Next
            End If
        Next

        'USER VARIABLES:
        For cs = 1 To 50
            bwriter.Write(ALVAREL.UserVars(cs))
        Next

        'USER VARIABLE NAMES
        nmarkers = Len(ALVAREL.UserVarNames)
        bwriter.Write(nmarkers)
        If nmarkers > 0 Then
            ProcruString(ALVAREL.UserVarNames, nmarkers, mb)
            bwriter.Write(mb)
        End If

        'Setup filename:
        nmarkers = 192 'Version 1.99 format
        bwriter.Write(nmarkers)

        'The name of the setup file:
        ProcruString(ALVAREL.SetupFile, 64, mb)
        bwriter.Write(mb)

        'The name of the setup path:
        ProcruString(ALVAREL.SetupPath, 128, mb)
        bwriter.Write(mb)

        'Citadel setup info:
        nmarkers = Len(tempstr2)
        bwriter.Write(nmarkers)
        If nmarkers > 0 Then
            ProcruString(tempstr2, nmarkers, mb)
            bwriter.Write(mb)
        End If

        'Original (parent) file name:
        nmarkers = Len(ALVAREL.OriginalFileName)
        ' This trailer is written only by the transformed save, not by ALVAREL_Write_Entire_Datafile.
        bwriter.Write(nmarkers)
        If nmarkers > 0 Then
            ProcruString(ALVAREL.OriginalFileName, nmarkers, mb)
            bwriter.Write(mb)
        End If

        'CLOSE FILE:
        bwriter.Close()
        fstream.Close()

    End Sub

    Private Sub ALVAREL_Write_Transformed_Datafile_CSV(WriteThis() As Boolean, FileName As String, Optional ByVal FromSample As Integer = -1, Optional ToSample As Integer = -1)

        'Writes a copy of the current datafile to a *.csv (ascii) file.
        '20030430: No longer write out as a single old-style NaN (for profix use), but use Excel/Matlab style NaN usage.

        Dim outtext As System.IO.StreamWriter
        Dim chan As Integer
        Dim sample As Integer
        Dim tempstr1 As String = ""
        Dim csvdata As New System.Text.StringBuilder("")
        Dim tempfilepath As String

        ' A negative FromSample means the whole recording, and ToSample is then ignored.
        If FromSample < 0 Then
            FromSample = 0
            ToSample = ALVAREL.Samples - 1
        End If

        ' ToSample is clamped to the last sample.
        If ToSample >= ALVAREL.Samples Then
            ToSample = ALVAREL.Samples - 1
        End If

        ' At least five samples are required: samples 10 to 14 pass (14 − 10 = 4), while 10 to 13
        ' are refused. A FromSample of 0 or more with ToSample left at −1 is also refused.
        If ToSample - FromSample < 4 Then
            MsgBox("Selected section is too small to save!", vbExclamation)
            Exit Sub
        End If

        If InStr(FileName, "\") > 0 Then
            'Assume valid full path name:
            tempfilepath = FileName
        Else
            'Assume only filename or relative, so make it a path based on the Alvarel file name path:
            tempfilepath = ALVAREL.PathName & FileName
        End If

        'First, backup file if it exists...
        If System.IO.File.Exists(tempfilepath) Then
            System.IO.File.Copy(tempfilepath, tempfilepath & ".bak", True)
            System.IO.File.Delete(tempfilepath)
        End If

        'Save data to a new file tempfilepath:
        For chan = 0 To ALVAREL.Channels - 1
            If WriteThis(chan) = True Then
                tempstr1 = tempstr1 & ALVAREL.Units(chan) & ","
            End If
        Next
        ' This drops the comma after the last unit name in the header row.
        csvdata.Append(Mid(tempstr1, 1, Len(tempstr1) - 1) & vbCrLf)

        'Write data:
        For sample = FromSample To ToSample
            For chan = 0 To ALVAREL.Channels - 1
                If WriteThis(chan) = True Then
                    csvdata.Append(Format$(zData(chan)(sample)) & ",")
                End If
            Next
            csvdata.Append(vbCrLf)
        Next

        'Remove the trailing comma at the end of each line:
        csvdata.Replace("," & vbCrLf, vbCrLf)

        'Open ASCII file, output data, close file...
        outtext = System.IO.File.CreateText(tempfilepath)
        ' WriteLine adds one more line break after the last row's own, so the file ends with an
        ' empty line.
        outtext.WriteLine(csvdata.ToString)
        outtext.Flush()
        outtext.Close()

    End Sub

End Class
