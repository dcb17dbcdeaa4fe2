''' <summary>
''' Dialog that imports date-stamped text or CSV columns as new channels, only when the file's time
''' range overlaps the open data file.
''' </summary>
Public Class FrmImport1
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each failure shows a message, sets the status bar, and exits before any channel is created.
    ''' Only the steps after the overlap confirmation change data.
    ''' </summary>
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click

        ' Import general date-stamped .csv data
        '
        ' Assumptions: Data files are comma, semicolon or tab delimited.
        ' Each data line starts with a date-time stamp ("yyyy/mm/dd hh:nn:ss", "dd-mm-yyyy hh:nn:ss"),
        ' or with the date and the time in two separate columns.
        ' A line before the first data line may hold the channel names.
        ' The program imports each data column after the date-time stamp as a channel.

        ' Assemble the fully qualified file name of the data import file (in .csv format)
        Me.OpenFileDialog1.InitialDirectory = ALVAREL.PathName
        Me.OpenFileDialog1.Filter = "Text files (*.txt, *.asc, *.csv)|*.txt;*.asc;*.csv|" & "All files (*.*)|*.*"
        If Me.OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        Dim Afile As String = Me.OpenFileDialog1.FileName
        If Afile = "" Then Exit Sub   ' bail out if no filename selected
        Dim M1 As String
        Dim LL() As String
        Dim Target, P, firstDataCol, Ncols As Integer
        Dim channelName As String
        Dim Ln() As String

        ' Read in the .csv as a stream
        Try
            Dim MyStream As System.IO.StreamReader = System.IO.File.OpenText(Afile)
            M1 = MyStream.ReadToEnd()
            MyStream.Close()
        Catch ex As Exception
            MsgBox("That file may be open in another process. Close that process & try again.", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        If Not System.IO.File.Exists(Afile) Then
            MsgBox("That file doesn't actually exist.", MsgBoxStyle.Exclamation)
            Exit Sub     ' reject if file doesn't exist
        End If
        If Len(M1) < 50 Then
            MsgBox("Input file must be at least 50 bytes long.")
            Exit Sub     ' Reject if file is too short
        End If

        FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Parsing file..."
        ' Any semicolon in the file marks it as semicolon-delimited with decimal commas. Commas
        ' must become points before semicolons become tabs, or the decimal parts would split into
        ' extra columns.
        If InStr(M1, ";") > 0 Then ' it is a semicolon-delimited file; replace commas by decimal points, then replace semicolons by tabs
            M1 = Replace(M1, ",", ".")
            M1 = Replace(M1, ";", vbTab)
        Else ' Import is in Tab or Comma delimited format
            If InStr(M1, ",") > 0 Then M1 = Replace(M1, ",", vbTab)
        End If
        Dim Delimit As String = vbTab
        ' Quotes are removed so quoted fields and header names parse as plain text.
        If InStr(M1, """") > 0 Then M1 = Replace(M1, """", "")         ' dump all quotes
        ' Joining CR/LF pairs first means the split on LF leaves no trailing CR in the last field
        ' of each line.
        If InStr(M1, vbCrLf) > 0 Then M1 = Replace(M1, vbCrLf, vbLf) ' replace each carriage return / line-feed pair with 1 linefeed
        LL = Split(M1, vbLf)
        ' Check a line from the middle of the file for the date format
        Target = UBound(LL) \ 2
        ' Dash dates are only checked in files with more than about 11 lines. For example, 21
        ' lines give UBound 20 and a sample line of 10.
        If Target > 5 Then
            ' Convert dashes in the date_stamp to slashes
            If InStr(LL(Target), "/") < 1 Then
                If InStr(Mid(LL(Target), 1, 10), "-") > 0 Then
                    ' Only the first 10 characters, the width of "dd-mm-yyyy", get their dashes
                    ' swapped. Minus signs in the data keep their meaning, and lines of 10
                    ' characters or fewer stay as they are. Afile is reused as a buffer from here
                    ' on.
                    For P = 0 To UBound(LL)
                        M1 = LL(P)
                        If Len(M1) > 10 Then
                            Afile = Mid(M1, 1, 10)
                            M1 = Mid(M1, 11, Len(M1))
                            Afile = Replace(Afile, "-", "/")
                            LL(P) = Afile & M1
                        End If
                    Next
                End If
            End If
        End If

        ' Read & test start time data line from new import file. Check for invalid date/start time format.
        Dim N, L1 As Integer
        Dim Sloop As Boolean
        Dim DT1, DT, DT4 As Date
        L1 = -1
        Sloop = False
        Do While L1 < UBound(LL)
            L1 = L1 + 1
            M1 = Trim(LL(L1))
            If M1 <> "" Then
                N = InStr(M1, "/")
                ' A slash at position 2 to 5 means the line starts with a date, such as "d/",
                ' "dd/" or "yyyy/". A leading slash does not count.
                If N > 1 And N <= 5 Then
                    ' Block of timestamped data found
                    ' Ensure date and time are both valid values
                    Ln = Split(M1, Delimit)      ' use temporary buffer to get date_stamps
                    M1 = Ln(0)
                    ' firstDataCol is the 1-based number of the first data column. It is 2 when date
                    ' and time share column 1, and 3 when they are split.
                    firstDataCol = 2     ' first column holding data
                    If InStr(M1, ":") < 1 Then
                        ' Date is separated from the time
                        M1 = M1 & " " & Ln(1)
                        firstDataCol = 3
                    End If
                    ' Strip any fractional seconds
                    N = InStr(M1, ".")
                    ' Cutting at the first "." turns "hh:nn:ss.25" into "hh:nn:ss", so IsDate and
                    ' the later Date conversion see whole seconds.
                    If N > 0 Then M1 = Mid(M1, 1, N - 1)
                    If Not IsDate(M1) Then
                        ' Bad date or time value found
                        If Len(M1) > 50 Then M1 = Mid(M1, 1, 50) & "..."
                        MsgBox("Valid data section must start with a date." & vbCrLf _
                               & "Not a valid date: Line" & Str(L1 + 1) _
                               & ", value " & M1, MsgBoxStyle.Exclamation)
                        FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
                        Exit Sub
                    End If
                    DT1 = M1  ' DT1 now contains the first date found
                    Sloop = True
                    Exit Do  ' Exit here
                End If
            End If
        Loop
        If Not Sloop Then
            MsgBox("No line starting with a valid date and time stamp was found.", MsgBoxStyle.Exclamation)
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
            Exit Sub
        End If

        M1 = GetSampleDateAndTime(ALVAREL.Samples - 1, 5, vbTab) ' Read the data file's end date stamp
        N = InStr(M1, ".")
        If N > 0 Then M1 = Mid(M1, 1, N - 1)  ' If a date_stamp with .00 to .99 seconds value found, strip them off

        DT = M1  ' DT contains end date stamp in the existing data file
        ' The ranges must overlap. An import that starts exactly at the data file's end is also
        ' rejected.
        If DT1 >= DT Then
            ' Error. Imported data begins after end of existing data. Bail out
            M1 = "Import start date: " & Format(DT1, "ddddd HH:mm:ss") & vbCrLf
            M1 = M1 & "Data file end date: " & Format(DT, "ddddd HH:mm:ss") & vbCrLf
            MsgBox(M1 & "The imported data start after the end of this data file," _
                   & vbCrLf & "and so cannot be imported!", MsgBoxStyle.Exclamation)
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
            Exit Sub
        End If

        ' Find the last completely valid timestamp in the import file, DT4
        M1 = ""
        If UBound(LL) >= 2 Then M1 = LL(UBound(LL) - 2)
        N = InStr(M1, "/")
        If N > 1 And N <= 5 Then
            ' block of timestamped data found
            ' Ensure time has valid values
            Ln = Split(M1, Delimit)      ' use temporary buffer to get date_stamps
            M1 = Ln(0)
            If InStr(M1, ":") < 1 Then
                ' Date is separated from the time
                M1 = M1 & " " & Ln(1)
            End If
            ' Strip any fractional seconds
            N = InStr(M1, ".")
            If N > 0 Then M1 = Mid(M1, 1, N - 1)
            If Not IsDate(M1) Then
                ' Bad date or time value found
                MsgBox("Valid date section must end with a date." & vbCrLf _
                       & "Not a valid date: Line" & Str(UBound(LL) - 2 + 1) _
                       & ", value " & M1, MsgBoxStyle.Exclamation)
                FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
                Exit Sub
            End If
            DT4 = M1  ' valid end data_stamp found in the import file
            Sloop = True
        Else
            MsgBox("Invalid data at end of timestamped block. You may need to edit the file.", MsgBoxStyle.Exclamation)
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
            Exit Sub
        End If

        ' Bail out if imported data end before existing data start
        '  find the data file's start date and time
        M1 = GetSampleDateAndTime(0, 5, vbTab)
        N = InStr(M1, ".")
        If N > 0 Then M1 = Mid(M1, 1, N - 1)  ' If a date_stamp with .00 to .99 seconds value found, strip them off

        Dim dta As Date
        dta = M1  ' dta contains start date stamp in the existing data file
        If DT4 <= dta Then
            ' Imported data ends before valid data starts. Error exit
            M1 = "Import end date: " & Format(DT4, "ddddd HH:mm:ss") & vbCrLf
            M1 = M1 & "Data file start date: " & Format(dta, "ddddd HH:mm:ss") & vbCrLf

            MsgBox(M1 & "The imported data end before the start of this data file," _
                   & vbCrLf & "and so cannot be imported!", MsgBoxStyle.Exclamation)
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
            Exit Sub
        End If

        ' Show the datestamps to the user:
        M1 = "Import start date: " & Format(DT1, "ddddd HH:mm:ss") & vbCrLf
        M1 = M1 & "Import end date: " & Format(DT4, "ddddd HH:mm:ss") & vbCrLf & vbCrLf
        M1 = M1 & "Data file start date: " & Format(dta, "ddddd HH:mm:ss") & vbCrLf
        M1 = M1 & "Data file end date: " & Format(DT, "ddddd HH:mm:ss") & vbCrLf
        M1 = M1 & vbCrLf & "Overlap found. Ready to import..."
        ' Cancel leaves the data file unchanged.
        N = CInt(MsgBox(M1, MsgBoxStyle.OkCancel))
        If N <> MsgBoxResult.Ok Then Exit Sub

        ' OK - we're ready to import.
        ' Get the number of columns in the data import file
        Ln = Split(LL(L1), Delimit) ' Get the first line of valid, date-stamped import data to get the column count
        ' The column count comes only from the first data line. Later lines are not checked.
        Ncols = UBound(Ln) + 1
        If Mid(Me.CmbImport.Text, 1, 1) = "A" Then
            ' import ALL columns after the date_stamp
            ' Import each successive column in turn
            For P = firstDataCol To Ncols  ' from the first column containing data
                ' L1 = 1 means exactly one line comes before the data, so it is read as the header
                ' row. With no leading line, or with several, generated names are used.
                If L1 = 1 Then
                    ' Find the column name of the lowest numbered data column.
                    Ln = Split(LL(0), Delimit)
                    ' Label the lowest data column with the import file name or channel name
                    If P <= UBound(Ln) + 1 Then
                        channelName = Ln(P - 1)
                        ' For example, an existing "Temp" in column 4 yields "Temp_4". Format(P,
                        ' "") gives the bare number.
                        If GetChannelNumber(channelName) >= 0 Then channelName = channelName & "_" & Format(P, "")  ' Use the channel name & avoid identical channel name
                    Else
                        channelName = TxtTitle.Text & "_" & Format(P, "")
                    End If
                Else
                    ' No channel names in the import data file
                    ' Label the lowest data column with the import file name.
                    channelName = TxtTitle.Text & "_" & Format(P, "")
                End If
                ' Now do the import for the Pth column of data
                Sloop = ImportChannelFromDatestamped(LL, P, channelName, L1, Delimit)
                ' The loop stops at the first failed column. Columns imported before it are not
                ' removed here.
                If Not Sloop Then Exit For ' Error: abort the import
            Next P
        Else ' import  SINGLE column P
            ' Val returns 0 for non-numeric text, which is raised to 1. A number past the last
            ' column is lowered to the last column.
            P = CInt(Val(Me.CmbSingle.Text))
            If P < 1 Then P = 1
            If P > UBound(Ln) + 1 Then P = UBound(Ln) + 1
            If L1 = 1 Then
                ' Find the column name of the lowest numbered data column.
                Ln = Split(LL(0), Delimit)
                ' Label the column with the import file name or channel name
                If P <= UBound(Ln) + 1 Then
                    channelName = Ln(P - 1)
                    If GetChannelNumber(channelName) >= 0 Then channelName = channelName & "_" & Format(P, "")  ' Use the channel name & avoid identical channel name
                Else
                    channelName = TxtTitle.Text & "_" & Format(P, "")
                End If
            Else
                ' No channel names in the import data file
                ' Label the lowest data column with the import file name.
                channelName = TxtTitle.Text & "_" & Format(P, "")
            End If
            ' Now do the import for the Pth column of data
            Sloop = ImportChannelFromDatestamped(LL, P, channelName, L1, Delimit)
        End If
        ' Sloop holds the result of the last import call. Channel info is refreshed only on
        ' success.
        If Sloop Then
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import succeeded."
            '---------------------------------------------------------------------------------------
            '      The datafile-based info values can change when a file is imported
            '---------------------------------------------------------------------------------------
            Call FrmSplitALVAREL.UpdateInfo()     ' update the .CSF parameter info after importing a channel
        Else
            FrmSplitALVAREL.ToolStripStatusLabel1.Text = "Import failed."
        End If ' Sloop
        Me.Close()

    End Sub


End Class
