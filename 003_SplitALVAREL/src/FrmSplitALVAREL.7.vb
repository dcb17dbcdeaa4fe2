Imports System.IO
Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Private Function ImportASCII(fName As String) As Boolean
        '----------------------------------------
        ' read an ASCII file
        '----------------------------------------
        Dim percentDone, lens As Integer
        Dim sString As String
        Dim sRows() As String
        Dim sFields() As String
        Dim Samples, Channels, Err As Integer
        Dim lSt() As String
        Dim k As Integer = 0
        ToolStripStatusLabel1.Text = "Opening file"
        '----------------------------------------
        ' read the ASCII file
        '----------------------------------------
        Try
            Dim objReader As New System.IO.StreamReader(fName)
            sString = objReader.ReadToEnd()
            objReader.Close()
        Catch ex As Exception
            MsgBox("Error occurred when loading file:" + vbCrLf + fName + vbCrLf + ex.Message, MsgBoxStyle.Exclamation)
            ToolStripStatusLabel1.Text = ""
            Return False
        End Try
        ToolStripStatusLabel1.Text = "File loaded"
        '----------------------------------------
        '    make sure it at least looks a bit like an ASCII file
        '----------------------------------------
        lens = Len(sString)
        If lens < 100 Then
            MsgBox("The file is too short to analyze.", MsgBoxStyle.Exclamation)
            ToolStripStatusLabel1.Text = ""
            Return False
        End If
        Err = 0
        ' Only the first tenth of the text is scanned. For example, a 1000-character file has its
        ' first 100 characters checked. Any character above 127 rejects the file, including
        ' non-ASCII UTF-8 text.
        For i = 1 To lens \ 10 'test for binary data within the file
            If Asc(Mid(sString, i, 1)) > 127 Then
                Err = 1
                Exit For
            End If
        Next
        If Err = 1 Then
            MsgBox("Non-ALVAREL file with binary content detected!" & vbCrLf &
                   "Only ALVAREL or ASCII UTF-8 files can be loaded.", MsgBoxStyle.Exclamation)
            ToolStripStatusLabel1.Text = ""
            Return False
        End If
        '----------------------------------------
        ' get the sampling interval for this ascii file
        '----------------------------------------
        If ALVAREL.SInt = 0 Then ALVAREL.SInt = 1
        ' An empty or cancelled input makes Val return 0, and the import stops on the next line.
        ' The previous interval is offered as the default, or 1 if none was set.
        ALVAREL.SInt = Val(InputBox("Enter the sampling interval in seconds: ", "Sampling Interval", Format$(ALVAREL.SInt, "")))
        If ALVAREL.SInt <= 0 Then
            ToolStripStatusLabel1.Text = ""
            Return False
        End If
        '----------------------------------------
        ' Start to split ASCII file into samples
        '----------------------------------------
        ToolStripStatusLabel1.Text = "Examining file..."
        ' DoEvents lets the status text repaint before the long string replacements start.
        Application.DoEvents()
        ' Any semicolon marks a European file. Commas must become periods before semicolons become
        ' commas; reversing the order would turn every field separator into a period. For example,
        ' "1,5;2,0" becomes "1.5,2.0".
        If InStr(sString, ";") > 0 Then 'European CSV file?
            ToolStripStatusLabel1.Text = "Reformatting file to standard CSV format" & vbCrLf & "..."
            sString = Replace(sString, ",", ".") 'replace commas with periods
            sString = Replace(sString, ";", ",") 'replace semicolons with commas
        End If
        If InStr(sString, vbTab) > 1 Then sString = Replace(sString, vbTab, ",") 'replace tabs with commas
        sString = Replace(sString, """", "") 'remove all quotes
        ' LF is only converted when the file has no CR/LF at all, because the split below breaks
        ' lines on CR/LF only.
        If InStr(sString, vbLf) > 0 And InStr(sString, vbCrLf) < 1 Then
            ToolStripStatusLabel1.Text = "Converting file to [CR][LF] format..."
            sString = Replace(sString, vbLf, vbCrLf) 'make sure we have CR/LF at ends of lines
        End If
        If InStr(sString, " ") > 0 And InStr(sString, ",") < 1 Then 'spaces used as separators
            If InStr(sString, ",") < 1 And InStr(sString, vbTab) < 1 Then 'replace commas with spaces
                ToolStripStatusLabel1.Text = "Converting file to standard CSV format..."
                sString = Replace(sString, "  ", " ")
                sString = Replace(sString, "  ", " ")
                sString = Replace(sString, " ", ",")
            Else 'remove spaces if both commas & spaces
                sString = Replace(sString, " ", "")
            End If
        End If
        sString = Trim(sString).TrimEnd(ControlChars.Cr, ControlChars.Lf) 'cleanup some more, final line breaks too
        ToolStripStatusLabel1.Text = "Parsing file into samples (rows)..."
        Application.DoEvents()
        sRows = Split(sString, vbCrLf)
        ' The number of fields in the first row sets the channel count for the whole file.
        If InStr(sRows(0), ",") > 0 Then
            lSt = Split(sRows(0), ",")
        Else
            ReDim lSt(0)
            lSt(0) = sRows(0)
        End If
        ' UBound is the last row index, so this is the row count. For example, 102 rows give
        ' UBound 101 and Samples 102.
        Samples = UBound(sRows) + 1
        ' This check runs before any header row is subtracted, so a file with a header can still
        ' pass with 49 data rows.
        If Samples < 50 Then
            MsgBox("This file contains < 50 samples!" & vbCrLf &
                   "Only files >= 50 samples can be loaded.", MsgBoxStyle.Exclamation)
            ToolStripStatusLabel1.Text = ""
            Return False
        End If
        ALVAREL.Samples = Samples
        Channels = UBound(lSt) + 1
        ALVAREL.Channels = Channels
        ReDim ALVAREL.Units(Channels)
        ReDim ALVAREL.Units2(Channels)
        ReDim ALVAREL.Instrument(Channels)
        ReDim ALVAREL.UserVars(50)
        ReDim ALVAREL.ChannelVars(Channels, 21)
        ReDim ALVAREL.GraphColor(Channels)

        ToolStripStatusLabel1.Text = "Parsing - channels:" & Str$(Channels) & ", samples:" & Str$(Samples)
        Application.DoEvents()
        '----------------------------------------
        ' check for a header row
        '----------------------------------------
        If Not IsNumeric(lSt(0)) Then
            ' The header row is not data, so it is taken off the count. Setting k = 1 makes the
            ' data loop start at row 1 and store row j at zData(j - 1).
            ALVAREL.Samples -= 1
            For i = 0 To ALVAREL.Channels - 1
                ALVAREL.Units(i) = lSt(i)
            Next
            k = 1
        Else
            For i = 0 To ALVAREL.Channels - 1
                ALVAREL.Units(i) = "Chan_" + Format$(i + 1, "")
            Next
        End If
        '----------------------------------------
        'Create the data array zData() to contain
        'the data--the 1st index indicates
        'the channel number; the 2nd is the
        'discrete data item. Here we create
        'but do not fill the array.
        '----------------------------------------
        zData = Nothing
        ReDim zData(ALVAREL.Channels - 1)
        For i = 0 To ALVAREL.Channels - 1
            ReDim zData(i)(ALVAREL.Samples - 1)
        Next
        '----------------------------------------
        'dimension the Undo buffer that stores old
        'data for the undo function
        '----------------------------------------
        ReDim Undo(ALVAREL.Samples)
        '----------------------------------------
        ' check the last row entry can be a
        ' date: if so use it as the ending date
        ' in the ALVAREL file
        '----------------------------------------
        Dim Flg As Integer = 0 'date found in last sample
        Dim sDate As Date
        Dim sEndDate As Date
        Dim sYMD As String
        Dim StartDate As Date
        ' Row Samples - 1 + k is the last data row. Only its first field is tried as a date.
        sFields = Split(sRows(ALVAREL.Samples - 1 + k), ",")
        sString = sFields(0)
        If IsDate(sString) Then
            sDate = CDate(sString)
            Flg = 1
        Else
            ' If the first field is not a date, the file's last-write time becomes the end time.
            sDate = File.GetLastWriteTime(fName)
        End If
        ALVAREL.Day = sDate.Day
        ALVAREL.Month = sDate.Month
        ALVAREL.Year = sDate.Year
        ALVAREL.Hour = sDate.Hour
        ALVAREL.Minute = sDate.Minute
        ALVAREL.Second = sDate.Second
        sYMD = Str$(ALVAREL.Year) + "/" + Str$(ALVAREL.Month) + "/" +
               Str$(ALVAREL.Day) + " " + Str$(ALVAREL.Hour) + ":" +
               Str$(ALVAREL.Minute) + ":" + Str$(ALVAREL.Second)
        ' Rebuilding the end time from its parts drops any fraction of a second. CDate parses the
        ' string in the current culture.
        sEndDate = CDate(sYMD)
        ALVAREL.EndDate = sEndDate
        ' The start time is the end time minus Samples × SInt seconds. For example, 1000 samples
        ' at 0.5 s start 500 s before the end.
        StartDate = DateAdd(DateInterval.Second, -ALVAREL.Samples * ALVAREL.SInt, sEndDate)
        ALVAREL.StartDate = StartDate
        Application.DoEvents()
        '----------------------------------------
        ' put the data into the zData array
        '----------------------------------------
        ToolStripProgressBar1.Minimum = 0
        ToolStripProgressBar1.Maximum = 100
        ToolStripProgressBar1.Value = 0
        ToolStripProgressBar1.Visible = True
        For j = k To ALVAREL.Samples - 1 + k
            sFields = Split(sRows(j), ",")
            lens = UBound(sFields)
            For i = 0 To ALVAREL.Channels - 1
                ' Fields beyond the channel count are ignored. Missing fields leave that sample at
                ' 0.
                If i <= lens Then
                    ' Val returns 0 for text that does not start with a number.
                    zData(i)(j - k) = Val(sFields(i))
                End If
            Next
            If j Mod 100 = 0 Then 'every 100 samples
                ' Percent done is worked out from the row index. For example, j = 500 of 1000
                ' gives 50.
                percentDone = CInt(Int(100 * (j / ALVAREL.Samples))) 'calc the % completed
                If percentDone > 100 Then percentDone = 100
                ToolStripProgressBar1.Value = percentDone
                Application.DoEvents()
            End If
        Next
        ToolStripProgressBar1.Visible = False
        ALVAREL.Active = 0
        ALVAREL.Target = 0
        ALVAREL.Markers = 0
        ALVAREL.Remarks = "ASCII file, sampling interval " + Format$(ALVAREL.SInt, "") + " seconds." & vbCrLf
        ALVAREL.Remarks += "Recording started on " & Format$(StartDate, "yyyy/MM/dd HH:mm:ss") & ","
        ALVAREL.Remarks += vbCrLf & "ended on " & Format$(sEndDate, "yyyy/MM/dd HH:mm:ss") & vbCrLf
        If Flg = 0 Then
            ALVAREL.Remarks += "(Dates & times are taken from the file's metadata" + vbCrLf +
                            "and may not reflect actual data acquisition times)"
        Else
            ALVAREL.Remarks += "(Dates & times are taken from the file's date & time stamps)" & vbCrLf &
                            "in channel 0 (" + lSt(0) + ")" & vbCrLf
        End If
        ALVAREL.MaxChannels = ALVAREL.Channels
        ALVAREL.Version = 1.02
        ' Err is reused here as the position of the last backslash or slash. For example,
        ' "C:\data\run.csv" gives 8, so FileName is "run.csv" and PathName is "C:\data\". With
        ' neither the position is 0, PathName is empty and FileName is the whole name.
        Err = InStrRev(Replace(fName, "/", "\"), "\")
        ALVAREL.FileName = Mid(fName, Err + 1, Len(fName))
        ALVAREL.PathName = Mid(fName, 1, Err)
        ALVAREL.CanUndo = 0
        ALVAREL.NoteMarkers = 0
        ReDim Markers(10)
        ALVAREL.SetupFile = "Unknown"
        ALVAREL.zOperator = "Unknown"
        GraphToolStripMenuItem.Enabled = True
        Setup.LastFileName = ALVAREL.FileName
        Setup.LastFilePath = ALVAREL.PathName
        ImportToolStripMenuItem3.Enabled = True
        CorrectChannelNames()
        UpdateInfo()
        ToolStripStatusLabel1.Text = ""
        Return True
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
