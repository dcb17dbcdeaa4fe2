' Drives the main form's file, macro, graph, marker and setup actions, all working on the shared
' ALVAREL record and Macro state. Opening a file picks ASCII import or a binary path; the binary
' path pre-processes first, which may show a date dialog and toggle menus, and only then reads the
' data. UpdateInfo then builds the summary text and also stores start and end dates on ALVAREL.
' Macros are listed from the collection, and a double-click loads one into the editor;
' Execute_Macro runs it through the interpreter, and batch runs repeat read-then-execute for each
' accepted file. Setup values are written as "key value" lines when the form closes, the same
' shape GetSetupParameter reads back.
Imports LibExpeData
Imports LibExpeDataUI
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports NLog

Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    Private Sub ReopenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReopenToolStripMenuItem.Click

        ' An empty name means nothing is loaded yet, so the path is rebuilt from the saved setup
        ' as folder plus file name; if that file no longer exists the name is cleared again and
        ' nothing is opened.
        If ALVAREL.Name = "" Then
            ALVAREL.Name = Setup.LastFilePath
            If ALVAREL.Name = "" Then Exit Sub
            ' Adds a backslash only when the saved folder does not already end in one, so "C:\d"
            ' and "C:\d\" both give "C:\d\" before the file name is appended.
            If Mid(ALVAREL.Name, Len(ALVAREL.Name), 1) <> "\" Then
                ALVAREL.Name &= "\"
            End If
            ALVAREL.Name &= Setup.LastFileName
            If Not File.Exists(ALVAREL.Name) Then ALVAREL.Name = "" : Exit Sub
        End If

        TxtInfo.Text = ""
        TxtAnalyze.Text = ""
        _fileLog.Trace($"Reopening file: {ALVAREL.Name}")

        ' The extension test looks anywhere in the lowercased path, not only at its end, and such
        ' files never reach the binary check below.
        If InStr(LCase(ALVAREL.Name), ".csv") > 0 Or InStr(LCase(ALVAREL.Name), ".txt") > 0 Then
            Dim okay = ImportASCII(ALVAREL.Name)
            If Not okay Then Exit Sub
        Else
            Dim fs As New FileStream(ALVAREL.Name, FileMode.Open, FileAccess.Read)
            Dim bin1 As New BinaryReader(fs)


            Dim lValue As Single
            Try
                ' Only the first four bytes are read, as a Single, to identify the format; the
                ' reader is closed in Finally so the file is released before the later routines
                ' reopen it.
                lValue = bin1.ReadSingle() ' this is the first four bytes in the .exp file
            Finally
                bin1.Close()
            End Try

            ' A leading value of 1003 sends the file down the binary pre-process and read path;
            ' any other value falls back to ASCII import.
            If lValue = 1003 Then


                Dim fileProperties = New ExpeMetaData

                ' Interactive mode (False), so a recorded date makes the user confirm it;
                ' cancelling that dialog returns False and the file is not read.
                Dim preProcOk = ALVAREL_PreProcess_DataFile(ALVAREL.Name, False, fileProperties)

                If preProcOk Then
                    ALVAREL_Read_DataFile(fileProperties)

                Else
                    Exit Sub
                End If


            Else
                Dim okay = ImportASCII(ALVAREL.Name)
                If Not okay Then Exit Sub
            End If
        End If
        ' Reached only after a successful import or read, so the summary, tab and macro buttons
        ' always reflect a newly loaded file.
        UpdateInfo()
        TabControl1.SelectedIndex = 0
        Update_Macro_RunStop_Buttons()
    End Sub

    Private Sub ViewSpreadsheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ViewSpreadsheetToolStripMenuItem.Click
        TabControl1.SelectedIndex = 2
    End Sub

    Private Sub BtnMacros_Click(sender As Object, e As EventArgs) Handles BtnMacros.Click
        ' extract the user-defined macros to the user screen
        Dim icount As Integer, temp As String, MacroInfo As String, lineIndex As Integer, LoadedMacros As String
        Dim Txt() As String
        MacroInfo = ""
        ' Macros are numbered from 1; the scan stops at the first number whose extracted text is
        ' shorter than two characters, so a gap ends the list even if later macros exist.
        For icount = 1 To 200
            temp = ExtractMacroFromCollection(icount, True)
            If Len(temp) < 2 Then Exit For
            temp = Replace(temp, vbTab, " ")
            ' At most 50 pieces are split off; any remaining lines stay joined in the last piece.
            Txt = Split(temp, vbCrLf, 50)
            MacroInfo &= vbCrLf & "** MACRO" & Str(icount) & " **" & vbCrLf
            temp = ""
            For lineIndex = 0 To UBound(Txt)
                ' Each line gets vbCrLf appended, so the length test below is never zero and the
                ' remark keeps its own line ending when appended.
                temp = Txt(lineIndex) & vbCrLf
                If Len(temp) > 0 Then
                    ' Only the leading block of remark lines is shown: lines starting with an
                    ' apostrophe are added without it, lines starting with "[" (the macro tags)
                    ' are skipped, and the first other line ends that macro's description.
                    If Mid(temp, 1, 1) = "'" Then
                        MacroInfo &= " " & Mid(temp, 2, Len(temp))
                    ElseIf Mid(temp, 1, 1) = "[" Then
                    Else
                        Exit For
                    End If
                End If
            Next lineIndex
        Next icount
        ' An empty MacroInfo fails the length test, so no macros at all shows "None loaded".
        If Len(MacroInfo) > 5 Then TxtMacros.Text = MacroInfo Else TxtMacros.Text = "None loaded"
    End Sub
    Private Sub TxtMacros_TextChanged(sender As Object, e As EventArgs) Handles TxtMacros.TextChanged

    End Sub
    Private Sub TxtMacros_DoubleClick(sender As Object, e As EventArgs) Handles TxtMacros.DoubleClick
        'this subroutine uses some weird code to handle processing the characters, so need some variables
        Dim tempstring As String, lookfor As String, lookfor2 As String, isok As Boolean
        Dim lastpos1 As Long, Macronumber As Long
        Dim lastposition As Long
        lastposition = TxtMacros.SelectionStart

        ' Walks back from the caret until the nearest preceding "** MACRO " header; Mid is
        ' 1-based, so reaching position 0 means no header lies above the caret.
        Do
            lastposition -= 1
            If lastposition < 1 Then Exit Do
        Loop Until Mid(TxtMacros.Text, lastposition, 9) = "** MACRO "
        If lastposition < 1 Then Exit Sub
        lastposition += 9
        If lastposition >= Len(TxtMacros.Text) Then Exit Sub
        ' Str adds a leading space to positive numbers, so headers read "** MACRO 12 **"; after
        ' skipping nine characters, Val("12 *") gives 12, and Val stops at the first non-digit.
        Macronumber = Val(Mid(TxtMacros.Text, lastposition, 4))
        If Macronumber < 0 Then Exit Sub
        CmbMacroNumber.Text = Format(Macronumber)
        TxtMacro.Text = ExtractMacroFromCollection(Macronumber, False)
        ' The macro number is kept in the editor's Tag as text alongside the loaded macro body.
        TxtMacro.Tag = Macronumber.ToString

    End Sub

    Private Sub ChannelDataToSpreadsheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChannelDataToSpreadsheetToolStripMenuItem.Click
        ' Files of 100 samples or fewer are silently ignored here; nothing is written and the tab
        ' does not change.
        If ALVAREL.Samples > 100 Then
            Interpret_ChannelInfoToSpreadsheet("by_name")
            TabControl1.SelectedIndex = 2
        End If
    End Sub

    Private Sub TxtInfo_TextChanged(sender As Object, e As EventArgs) Handles TxtInfo.TextChanged
    End Sub

    Private Sub GraphToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GraphToolStripMenuItem.Click
        If ALVAREL.Channels = 0 Then
            MsgBox("Must load a data file before using the graph")
            Exit Sub
        End If
        ' Any open graph is closed and released first, so only one graph window exists and it
        ' always reflects the currently loaded data.
        If Graph IsNot Nothing Then
            Graph.Close()
            Graph = Nothing
        End If

        Graph = New LibExpeDataUI.Graph(New ALVARELAcquisitionData())
        ' Live macro commands are registered before Show so their menu items already exist when
        ' the window appears.
        If LiveMacros Then BindLiveMacros()

        Graph.Show()
        ' The graph shows and selects what the program has active and selected.
        Graph.SetChannel(ALVAREL.Active)
        ' The current cursor selection is passed on only when one is active, keeping the graph's
        ' selection in step with the main form.
        If zCursor.Selected Then Graph.SetSelection(zCursor.FromSample, zCursor.ToSample)
    End Sub

    ''' <summary>
    ''' Adds graph event handlers and builds the graph's menus by reflection: every public method
    ''' carrying the command attribute becomes a menu item named by that attribute, and its action
    ''' runs the macro function found by the method's name.
    ''' </summary>
    Private Sub BindLiveMacros()
        AddHandler Graph.OnChannelChange, AddressOf ModGraphCommands.Graph_OnChannelChange
        AddHandler Graph.OnSelectionChange, AddressOf ModGraphCommands.Graph_OnSelectionChange

        For Each m In (From que_m As MethodInfo In GetType(ModGraphCommands).GetMethods() Where que_m.GetCustomAttributes(GetType(ModGraphCommands.GraphCommandAttribute), False).Length > 0).ToArray()

            Graph.AddMenuItem(m.GetCustomAttribute(Of ModGraphCommands.GraphCommandAttribute)().Name, ModGraphCommands.ExecuteMacroCommand(Function() Macro.MacroExec.ReadFunction(m.Name)))
        Next

        ' Same discovery for analysis commands, registered on the graph's analyze menu instead of
        ' the main command menu.
        For Each m In (From que_m As MethodInfo In GetType(ModAnalyzeCommands).GetMethods() Where que_m.GetCustomAttributes(GetType(ModAnalyzeCommands.AnalyzeCommandAttribute), False).Length > 0).ToArray()
            Graph.RegisterAnalyzeMenuItem(m.GetCustomAttribute(Of ModAnalyzeCommands.AnalyzeCommandAttribute)().Name, ModGraphCommands.ExecuteMacroCommand(Function() Macro.MacroExec.ReadFunction(m.Name)))
        Next
    End Sub

    Private Sub RunBatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RunBatchToolStripMenuItem.Click
        ' attemp to run a macro in batch mode... use the user guide as protocol:
        '(0) Macro has previously been loaded / recorded in a colletion and is in "txtMacro"
        '(1) Use FileOpen to open a .exp file (interactively)
        '(2) Run Macro on this file (via one of the "Execute" methods from TxtMacros....
        '(3) Stop when complete.. maybe need a BREAK_HERE command to create a stop line!!
        Dim selectedFiles As String, FileOriginal As String, File As String, Fpos As Integer, startFileNumber As Integer

        ' A batch needs macro text in the editor, since that text is what runs on every file.
        If Trim(TxtMacro.Text) = "" Then
            MsgBox("A macro collection must be loaded before selecting files to batch-process.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim dlg = OpenFileDialog1
        If Setup.LastFilePath <> "" Then
            dlg.InitialDirectory = Setup.LastFilePath
            dlg.FileName = ""
        End If
        dlg.Filter = "ExpeData Files (*.exp) |*.exp|All files (*.*) |*.*"
        dlg.Multiselect = True
        If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        ' Only the local reference is dropped; OpenFileDialog1 still holds the selected names that
        ' the loops below read.
        dlg = Nothing
        If OpenFileDialog1.FileName = "" Then Exit Sub

        FileOriginal = ""
        selectedFiles = ""
        Dim filesOk = True

        For Each FileOriginal In OpenFileDialog1.FileNames
            File = FileOriginal
            Fpos = InStrRev(Replace(File, "/", "\"), "\")
            ' Names whose last separator is not past position 2, or that end in a separator, are
            ' left out of both the extension check and the confirmation list.
            If Fpos > 2 And Fpos < Len(File) Then
                File = Mid(File, Fpos + 1, Len(File))
                ' InStrRev returns 0 when ".exp" is absent, so "run.txt" (0 < 2) is rejected while
                ' "run.exp" (4 is not below 2) passes; one rejection cancels the whole batch.
                If InStrRev(LCase(File), ".exp") < (Len(File) - 5) Then
                    MsgBox("Batches can only be run on .exp files - file '" & File & "' is rejected. Please re-select.", MsgBoxStyle.Exclamation)
                    filesOk = False
                    Exit For
                End If
                selectedFiles &= File & vbCrLf
            End If
        Next FileOriginal
        If Not filesOk Then Exit Sub
        Dim myResponse = MsgBox("Execute macro " & Macro.FileName & " on these files?" & vbCrLf & selectedFiles, MsgBoxStyle.YesNo + vbQuestion)
        If myResponse <> MsgBoxResult.Yes Then Exit Sub


        ' Need to run a quick pre-processing routine (to tell us run from cancelled run)
        Dim fileList As List(Of String) = New List(Of String)
        Dim invalidFileList As List(Of String) = New List(Of String)

        ' One metadata object is reused; each pre-processing call replaces it through ByRef, and
        ' OrElse skips the Year test when pre-processing failed.
        Dim fileProperties = New ExpeMetaData

        For Each myFile In OpenFileDialog1.FileNames

            ' A failed pre-processing or a set Year marks a corrupt file, so only files that
            ' pre-process with no Year reach fileList. In batch mode no date dialog is shown.
            If Not ALVAREL_PreProcess_DataFile(myFile, True, fileProperties) OrElse Not fileProperties.Year Is Nothing Then
                invalidFileList.Add(Path.GetFileName(myFile))
            Else
                fileList.Add(myFile)
            End If
        Next

        ' Corrupt files are logged and listed, and the user may still go on with only the files
        ' that passed.
        If invalidFileList.Count > 0 Then
            Dim messageToUser = $"The following files will not be processed by {Macro.FileName}, as they are corrupt: {vbCrLf}{String.Join(vbCrLf, invalidFileList)}"
            _fileLog.Warn(messageToUser)
            myResponse = MsgBox($"{messageToUser}{vbCrLf}{vbCrLf}Do you want to proceed?", MsgBoxStyle.YesNo + vbQuestion)
            If myResponse <> MsgBoxResult.Yes Then Exit Sub
        End If


        ' BatchIndex counts files from 1 while Batching is set, so macro commands can tell which
        ' file of the batch they are working on.
        Macro.Batching = True : Macro.BatchIndex = 0
        For Each myFile In fileList
            Macro.BatchIndex += 1
            ALVAREL.Name = myFile
            ' Each file is read with a fresh, empty metadata object rather than the one filled
            ' during pre-processing.
            ALVAREL_Read_DataFile(New ExpeMetaData)
            selectedFiles = ""

            ' Rebuilds the channel-number and units list that macros and the user see on the
            ' analyze tab before the macro runs.
            For Fpos = 0 To ALVAREL.Channels - 1
                selectedFiles &= Format(Fpos) & vbTab & ALVAREL.Units(Fpos) & vbCrLf
            Next Fpos
            TxtAnalyze.Text = selectedFiles
            TabControl1.SelectedIndex = 1
            Execute_Macro(TxtMacro.Text)  ' added in ver 2.20 121223

            ' Cancel is checked only between files, so a cancelled macro finishes its current file
            ' and the remaining files are skipped.
            If Macro.Cancel Then Exit For

        Next
        Macro.Batching = False

    End Sub

    Public Sub Execute_Macro(macroText As String)

        Dim txt = macroText

        If txt = "" Then Exit Sub
        ' Macro text without the exact, case-sensitive "[macro 1]" opening is wrapped in the tags
        ' the interpreter expects.
        If Mid(txt, 1, 9) <> "[macro 1]" Then
            txt = "[macro 1]" & vbCrLf & txt & vbCrLf & "[/macro 1]"
        End If

        ' The collection is seeded only when empty; converting CRLF to LF and then LF to CRLF
        ' makes mixed endings uniform without doubling them, e.g. "a\r\nb\nc" becomes
        ' "a\r\nb\r\nc".
        If MacroCollection = "" Then MacroCollection = Replace(Replace(txt, vbCrLf, vbLf), vbLf, vbCrLf)
        ' revert to normal status..
        Macro.Cancel = False
        Macro.Running = True
        Macro.PlayingBack = True
        Macro.JumpToEnd = False

        ' ReDim with 100 gives indices 0 to 100 and discards any earlier analysis lines.
        ReDim Macro.Analysis(100)      ' fixed analysis sequence (up to 100 lines)
        Dim linenumber As Integer
        txt = Replace(txt, vbTab, " ")

        FrmMacroRemarks.Show()
        FrmMacroRemarks.Txt1.Text = ""
        Update_Macro_RunStop_Buttons()

        ' run the macro using the current macro language interpreter
        linenumber = InterpretThisMacro(txt, True, False, True)
        FrmMacroRemarks.Hide()
        ' A non-negative line number from the interpreter means it stopped early, and the user is
        ' told the macro was exited.
        If linenumber >= 0 Then
            MsgBox("Exited from macro")
        Else
            TxtMacro.Text = txt
        End If

        ' Running is cleared before the editor text is set back, so the TextChanged handler
        ' re-enables the run button.
        Macro.Running = False
        TxtMacro.Text = txt

        txt = ""
        ' The channel list is rebuilt because the macro may have added, removed or renamed
        ' channels.
        For linenumber = 0 To ALVAREL.Channels - 1
            txt &= Format(linenumber) & vbTab & ALVAREL.Units(linenumber) & vbCrLf
        Next
        TxtAnalyze.Text = txt
        Update_Macro_RunStop_Buttons()

        ' Forces an immediate repaint, since the macro may have run long without the form
        ' redrawing.
        Me.Update()
    End Sub

    ''' <summary>
    ''' Replaces preProcResults with the file's metadata. Returns False only when the user cancels
    ''' the date dialog, or when an ExpeDataException occurs in batch mode. An ExpeDataException is
    ''' shown to the user and otherwise still returns True, and other exceptions are not caught here.
    ''' </summary>
    Private Function ALVAREL_PreProcess_DataFile(fileName As String, batchMode As Boolean, ByRef preProcResults As LibExpeData.ExpeMetaData) As Boolean

        _fileLog.Trace($"Pre-processing file: {fileName}, batch mode is {batchMode}.")
        Dim retVal = True
        Try
            ' The result replaces the caller's object through ByRef, so nothing set before the
            ' call survives.
            preProcResults = LibExpeData.ExpeDataFile.PreProcessFile(fileName)

            If Not batchMode Then
                Dim dateSelectedByUser As DateTime
                If Not preProcResults.Year Is Nothing Then
                    Dim dateSelector = New FrmDateSelector(Path.GetFileName(fileName))
                    ' All six date fields are used together, so they must hold a valid date
                    ' whenever Year is set.
                    Dim myDate As New DateTime(preProcResults.Year, preProcResults.Month, preProcResults.Day, preProcResults.Hour, preProcResults.Minute, preProcResults.Second)
                    dateSelector.SetDate(myDate)
                    If dateSelector.ShowDialog = DialogResult.OK Then
                        dateSelectedByUser = dateSelector.GetDateSelected()

                        preProcResults.Year = dateSelectedByUser.Year
                        preProcResults.Month = dateSelectedByUser.Month
                        preProcResults.Day = dateSelectedByUser.Day
                        preProcResults.Hour = dateSelectedByUser.Hour
                        preProcResults.Minute = dateSelectedByUser.Minute
                        preProcResults.Second = dateSelectedByUser.Second

                    Else
                        retVal = False
                    End If
                End If

                If retVal Then

                    ' A Year still set after confirmation hides macros and disables saving and the
                    ' analyze tab; a file without one turns them back on.
                    If Not preProcResults.Year Is Nothing Then
                        MacrosToolStripMenuItem.Visible = False
                        SaveToolStripMenuItem.Enabled = False
                        TabControl1.TabPages(1).Enabled = False
                    Else
                        MacrosToolStripMenuItem.Visible = True
                        SaveToolStripMenuItem.Enabled = True
                        TabControl1.TabPages(1).Enabled = True
                    End If
                End If
            End If
        Catch ex As LibExpeData.ExpeDataException
            _fileLog.Trace($"Caught ExpeDataException: {ex.Message}.")
            MsgBox(ex.Message)
            ' In interactive mode the error is only shown and the call still returns True; batch
            ' mode reports failure so the file is listed as corrupt.
            If batchMode Then retVal = False
        End Try
        Return retVal

    End Function


    Private Sub Button8_Click(sender As Object, e As EventArgs)
        Dim appDataPath As String, fisok As String, PathString As String
        ' Shows whether python.exe is in the current working folder, then searches each
        ' semicolon-separated PATH entry for it and reports the result.
        appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        fisok = Str(File.Exists("python.exe"))
        MsgBox(fisok)
        PathString = Environment.GetEnvironmentVariable("PATH")
        MsgBox(PathString)
        Dim SearchFile As String = "python.exe"
        Dim items() As String = Split(PathString, ";")

        Dim endpos As Integer
        Dim ix As Integer
        Dim isok As Boolean = False
        Dim FullpathAndFilename As String
        For ix = 0 To UBound(items)
            FullpathAndFilename = Path.Combine(items(ix), SearchFile)
            If File.Exists(FullpathAndFilename) Then
                isok = True
                Exit For
            End If
        Next ix
        ' When nothing is found, the path shown is the last candidate tried, with isok False.
        MsgBox(Str(isok) & vbCrLf & FullpathAndFilename)

    End Sub

    ''' <summary>
    ''' Keeps the latest non-empty output line from a process in PyVal; VB's string comparison
    ''' treats a Nothing Data as "", so the end-of-stream event does not clear the last value.
    ''' </summary>
    Sub process_OutputDataReceived(sender As Object, e As System.Diagnostics.DataReceivedEventArgs)
        On Error Resume Next

        If (e.Data = "") Then
            Exit Sub
        Else
            PyVal = e.Data
        End If

    End Sub

    ''' <summary>
    ''' The dialog is preloaded with the current remarks, but on OK the new text is read from
    ''' Scratch.JustAString rather than from its text box.
    ''' </summary>
    Private Sub FileRemarksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FileRemarksToolStripMenuItem.Click
        DlgEditText.Text = "Edit File Remarks"
        DlgEditText.TextBox1.Text = ALVAREL.Remarks
        Dim st As DialogResult
        st = DlgEditText.ShowDialog
        If st = DialogResult.OK Then
            ALVAREL.Remarks = Scratch.JustAString
            UpdateInfo()
        End If
    End Sub

    Private Sub TxtMacro_TextChanged(sender As Object, e As EventArgs) Handles TxtMacro.TextChanged
        Update_Macro_RunStop_Buttons()
        ' Any edit to the macro text makes the collection savable, and the run button stays off
        ' while a macro is running.
        SaveMacroCollectionToolStripMenuItem.Enabled = True
        BtnMacroRun.Enabled = Not Macro.Running
    End Sub

    Sub UpdateInfo()
        Dim timerstring As String, StartTime As Date, EndTime As Date, tempstr As String

        TxtInfo.Text = ALVAREL.FileName & vbCrLf
        TxtInfo.Text &= "Channels:" & Str(ALVAREL.Channels) & ", samples:" & Str(ALVAREL.Samples) & vbCrLf
        TxtInfo.Text &= "Sampling interval (sec): " & Format(ALVAREL.SInt, "#0.000") & vbCrLf
        ' Years of 1980 or earlier are treated as having no recorded date. This routine also
        ' stores StartDate and EndDate on ALVAREL, so it does more than display.
        If ALVAREL.Year > 1980 Then
            timerstring = Str(ALVAREL.Year) & "/" & Str(ALVAREL.Month) & "/" & Str(ALVAREL.Day) & " " & Str(ALVAREL.Hour) & ":" & Str(ALVAREL.Minute) & ":" & Str(ALVAREL.Second)
            EndTime = CDate(timerstring)
            ALVAREL.EndDate = EndTime
            ' The start time is counted back from the stored end time: 3600 samples at 0.5 s is
            ' 1800 s, so an end of 12:30:00 gives a start of 12:00:00.
            StartTime = DateAdd(DateInterval.Second, -ALVAREL.Samples * ALVAREL.SInt, EndTime)
            TxtInfo.Text &= "File began: " & Format(StartTime, "yyyy/MM/dd HH:mm:ss") & vbCrLf
            TxtInfo.Text &= "File ended: " & Format(EndTime, "yyyy/MM/dd HH:mm:ss") & vbCrLf
            ALVAREL.StartDate = StartTime
        End If
        TxtInfo.Text &= "Markers:" & Str(ALVAREL.Markers) & vbCrLf
        If Len(ALVAREL.SetupFile) > 0 Then TxtInfo.Text &= "Setup file: " & ALVAREL.SetupFile & vbCrLf
        TxtInfo.Text &= "Remarks:" & vbCrLf & ALVAREL.Remarks & vbCrLf

        tempstr = ""
        For ichan As Integer = 0 To ALVAREL.Channels - 1
            tempstr &= Format(ichan) & vbTab & ALVAREL.Units(ichan) & vbCrLf
        Next
        TxtAnalyze.Text = tempstr
    End Sub

    Private Sub MarkersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarkersToolStripMenuItem.Click
        DlgEditText.Text = "Edit Markers"
        Dim tmp As String
        tmp = GetStringFromMarkers()
        DlgEditText.TextBox1.Text = Trim(tmp)
        Dim st As DialogResult
        st = DlgEditText.ShowDialog
        If st = DialogResult.OK Then
            ' Each line of the edited text is one marker: its character, a tab or space and its
            ' sample. The edited list replaces the markers.
            Dim Lines() As String = Split(Replace(Scratch.JustAString, vbCr, ""), vbLf)
            ' Ten spare slots above the line count leave room, and resetting the count to 0
            ' discards every old marker.
            ReDim Markers(UBound(Lines) + 10)
            ALVAREL.Markers = 0
            For Each Line As String In Lines
                Dim Fields() As String = Split(Trim(Replace(Line, vbTab, " ")), " ")
                ' Lines with fewer than two fields or a first field longer than one character are
                ' skipped; the last field is the sample, so extra spaces between fields do no
                ' harm.
                If UBound(Fields) < 1 OrElse Len(Fields(0)) <> 1 Then Continue For
                ' A marker packs its character and sample into one integer: "A 2500" gives 2500 +
                ' 65 * 1000000 = 65002500.
                Markers(ALVAREL.Markers) = CInt(Val(Fields(UBound(Fields)))) + AscW(Fields(0)) * 1000000
                ALVAREL.Markers += 1
            Next
            ' Sorting restores marker order after edits, before the count is shown again in the
            ' summary.
            MarkerSort()
            UpdateInfo()
        End If
    End Sub

    Private Function GetSetupParameter(p As String) As String
        Dim startpoint As Integer, endpoint As Integer
        Dim setupText As String

        setupText = Setup.SetupString
        ' Matching is case-insensitive and finds the first occurrence anywhere in the setup text,
        ' including inside a longer key.
        startpoint = InStr(LCase(setupText), LCase(Trim(p)))

        If startpoint <= 0 Then Return ""
        startpoint = InStr(startpoint, setupText, " ")     ' there will be a space after the SPCF method
        If startpoint <= 0 Then Return ""              ' none found to separate from the file name
        ' The value runs from the first space after the key to the next CRLF, so "LastMacroPath
        ' D:\m" followed by CRLF gives "D:\m"; a missing space or CRLF returns "".
        endpoint = InStr(startpoint, setupText, vbCrLf)
        If endpoint <= startpoint Then Return ""       ' no CRLF found to separate from the folder name
        Return Trim(Mid(setupText, startpoint, endpoint - startpoint))
    End Function


    Private Sub SaveSetup()
        Dim s1 As String = "LastFileName " & Setup.LastFileName & vbCrLf
        s1 &= "LastFilePath " & Setup.LastFilePath & vbCrLf
        s1 &= "LastMacroName " & Setup.LastMacroName & vbCrLf
        s1 &= "LastMacroPath " & Setup.LastMacroPath & vbCrLf
        s1 &= "DaemonLocation " & Setup.DaemonLocation & vbCrLf
        s1 &= "VizScriptName " & Setup.VizScriptName & vbCrLf
        s1 &= "VizGroups " & Setup.VizGroups & vbCrLf
        Dim SW As System.IO.StreamWriter
        ' CreateText overwrites the setup file, so only the seven keys written here remain after
        ' each save.
        SW = System.IO.File.CreateText(Setup.SetupFile)
        SW.Write(s1)
        SW.Flush()
        SW.Close()

    End Sub

    ''' <summary>
    ''' Setup is saved on every close, so the last file and macro locations are restored next
    ''' session.
    ''' </summary>
    Private Sub FrmSplitALVAREL_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        SaveSetup()

    End Sub

    Private Sub VisualizerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VisualizerToolStripMenuItem.Click
        Dim file = ALVAREL.FileName
        ' The warning appears only while the daemon location or script name is unset; once both
        ' are configured the visualizer opens directly.
        If Setup.DaemonLocation = "" Or Setup.VizScriptName = "" Then
            Dim myResponse = MsgBox("The visualizer is an advanced option & may be problematic for less-experienced users." & vbCrLf & vbCrLf & "Do you want to proceed?", MsgBoxStyle.OkCancel + MsgBoxStyle.Information)
            If myResponse <> MsgBoxResult.Ok Then Exit Sub
        End If


        FrmVisualizer.ShowDialog()
    End Sub


    Private Sub GeneralcsvDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GeneralcsvDataToolStripMenuItem.Click
        ' The general CSV import runs as a modal dialog, so this form waits until it closes.
        FrmImport1.ShowDialog()
    End Sub

End Class
