' Handles the menu and button events for spreadsheet, macro and data-file input and output in the
' FrmSplitALVAREL form. Spreadsheet text moves between files, the clipboard and Excel through
' SpreadSheetToString and StringToSpreadSheet. File saves and loads also update IsModified and
' IsSaved. Macro collections are read into the shared MacroCollection string, and single macros
' are pulled out by number into TxtMacro, whose Tag carries the number that Run copies into
' Macro.ThisMacro. Loaded ALVAREL data can be saved whole, split into one file per numbered
' channel suffix, or saved as a chosen subset; the split and subset paths build a Boolean channel
' mask for the writer routines. Several data actions do nothing unless ALVAREL holds enough
' samples.
Imports System.IO
Imports System.Text
Imports LibDataAnalysis
Imports LibDataAnalysis.FastFourier
Imports LibExpeData
Imports LibExpeData.ALVAREL
Imports NLog

Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs a fixed sequence of Interpret commands and shows each return value. ALVAREL.ErrorString
    ''' is shown after the transform, and the stats are then fetched and written a second time,
    ''' after the transform has run.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        MsgBox("active " + Str(Interpret("active channel O2_A")))
        MsgBox("getstats " + Str(Interpret("getstats mean O2_A")))
        MsgBox("write " + Str(Interpret("writestats mean to spreadsheet")))

        MsgBox("transform " + Str(Interpret("transform general all_samples expression O2_A/co2_a")))

        MsgBox(ALVAREL.ErrorString)


        MsgBox("getstats " + Str(Interpret("getstats mean O2_A")))
        MsgBox("write " + Str(Interpret("writestats mean to spreadsheet")))

    End Sub

    ''' <summary>
    ''' Whitespace-only spreadsheet text returns before any dialog opens.
    ''' </summary>
    Private Sub SaveSpreadsheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveSpreadsheetToolStripMenuItem.Click
        Dim txt As String
        Dim FileName As String

        txt = SpreadSheetToString()
        If Trim(txt) = "" Then Return

        'save tab delimited data
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "CSV, TXT Files (*.csv, *.txt) |*.csv;*.txt|All files (*.*) |*.*"
        ' The dialog's result is not checked; FileName was cleared just above, so a cancel leaves
        ' it empty and the test below returns.
        SaveFileDialog1.ShowDialog()
        FileName = SaveFileDialog1.FileName
        If FileName = "" Then Return

        Dim objWriter As StreamWriter
        ' File.CreateText replaces any existing file, and WriteLine adds one line break after the
        ' text.
        objWriter = File.CreateText(FileName)
        objWriter.WriteLine(txt)
        objWriter.Flush()
        objWriter.Close()

        'mark as saved
        SpreadSheet.IsModified = False
        SpreadSheet.IsSaved = True

    End Sub

    ''' <summary>
    ''' Reads a text file, turns its delimiters into tabs and its line breaks into LF, then loads it
    ''' into the spreadsheet unless the sample check finds non-ASCII characters.
    ''' </summary>
    Private Sub OpenSpreadsheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenSpreadsheetToolStripMenuItem.Click
        Dim txt As String
        Dim FileName As String

        OpenFileDialog1.Filter = "CSV, TXT Files (*.csv, *.txt) |*.csv;*.txt|All files (*.*) |*.*"
        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return
        FileName = OpenFileDialog1.FileName
        If FileName = "" Then Return

        If My.Computer.FileSystem.FileExists(FileName) Then
            Dim objReader As StreamReader
            objReader = File.OpenText(FileName)
            txt = objReader.ReadToEnd
            objReader.Close()

            If Trim(txt) = "" Then Return

            ' A semicolon marks the style where commas are decimal separators: commas become dots
            ' and semicolons become tabs, so "1,5;2,0" turns into "1.5<tab>2.0". Without a
            ' semicolon the next line turns commas into tabs, so "1.5,2.0" gives the same result.
            If InStr(txt, ";") > 0 Then
                txt = Replace(txt, ",", ".")
                txt = Replace(txt, ";", vbTab)
            End If

            txt = Replace(txt, ",", vbTab)
            ' Line endings become LF only and double quotes are dropped, so quoted fields lose
            ' their quotes before the text is split.
            If InStr(txt, vbCrLf) > 0 Then txt = Replace(txt, vbCrLf, vbLf)
            If InStr(txt, """") > 0 Then txt = Replace(txt, """", "")


            txt = Trim(txt)

            'Check whether file is NOT binary.
            Dim isbinary As Boolean
            isbinary = False
            Dim i As Integer
            ' Only the first tenth of the characters is examined, e.g. 10 of a 100-character text;
            ' one character code above 127 among them is enough to reject the file.
            For i = 1 To Len(txt) \ 10
                If AscW(Mid(txt, i, 1)) > 127 Then
                    isbinary = True
                    Exit For
                End If
            Next
            If isbinary Then
                MsgBox("Binary content detected!" & vbCrLf & "Only true ASCII UTF-8 files can be loaded.", vbExclamation)
                ToolStripStatusLabel1.Text = ""
                Exit Sub
            Else
                ' After loading, the spreadsheet's Col and Row are reset and its flags mark it
                ' unmodified and saved, so a freshly opened file counts as saved.
                StringToSpreadSheet(txt, False)
                SpreadSheet.Col = -1
                SpreadSheet.Row = 0

                SpreadSheet.IsModified = False
                SpreadSheet.IsSaved = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clipboard text goes to StringToSpreadSheet as it is, without the delimiter and quote
    ''' conversion done when opening a file; empty text leaves the spreadsheet unchanged.
    ''' </summary>
    Private Sub PasteScreadsheetFromClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteScreadsheetFromClipboardToolStripMenuItem.Click
        If Clipboard.ContainsText = False Then
            MsgBox("No text found on the clipboard.")
            Exit Sub
        End If

        Dim txt As String
        txt = Clipboard.GetText
        If txt <> "" Then
            StringToSpreadSheet(txt, False)
        End If

    End Sub

    ''' <summary>
    ''' Copies the same tab-delimited text that Save writes; an empty string leaves the clipboard
    ''' untouched.
    ''' </summary>
    Private Sub CopySpreadsheetToClipboardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopySpreadsheetToClipboardToolStripMenuItem.Click
        Dim txt As String
        txt = SpreadSheetToString()
        If txt <> "" Then
            Clipboard.SetText(txt)
        End If

    End Sub

    ''' <summary>
    ''' Sends the spreadsheet text to StringToExcel with an empty second argument; nothing is sent
    ''' when the text is empty.
    ''' </summary>
    Private Sub CopySpreradsheetToExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopySpreradsheetToExcelToolStripMenuItem.Click
        Dim txt As String
        txt = SpreadSheetToString()
        If txt <> "" Then
            StringToExcel(txt, "")
        End If
    End Sub

    Private Sub DelimiterIsTabToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DelimiterIsTabToolStripMenuItem.Click

        MsgBox(sender.ToString)
        sender = "&Delimiter is Comma"
    End Sub

    Private Sub SpreadsheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpreadsheetToolStripMenuItem.Click

    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click

        ' Only a No answer returns; Yes clears the spreadsheet through Interpret_Clear_Spreadsheet
        ' with an empty argument.
        Select Case MsgBox("This will clear the existing spreadsheet." & vbCrLf & vbCrLf & "Continue anyway?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
            Case MsgBoxResult.No
                Return
        End Select

        Interpret_Clear_Spreadsheet("")

    End Sub

    ''' <summary>
    ''' The dialog opens at the folder and name stored in Setup by the last successful load, when a
    ''' folder has been stored.
    ''' </summary>
    Private Sub LoadMacroCollectionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadMacroCollectionToolStripMenuItem.Click
        Dim filename As String
        If Setup.LastMacroPath <> "" Then
            OpenFileDialog1.InitialDirectory = Setup.LastMacroPath
            OpenFileDialog1.FileName = Setup.LastMacroName
        End If
        OpenFileDialog1.Filter = "*.mac|*.mac|*.*|*.*"
        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        filename = OpenFileDialog1.FileName
        If filename = "" Then Exit Sub

        ' A missing file only refreshes the Run and Stop buttons.
        If Not File.Exists(filename) Then
            Update_Macro_RunStop_Buttons()
            Return
        Else
            OpenMacroFile(filename)

            'We assume some file has been loaded.
            If Trim(MacroCollection) = "" Then
                LabMacroName.Text = "No Macro Loaded"
                Update_Macro_RunStop_Buttons()
                Exit Sub
            End If

            'At least one macro will be extracted for sure and put in the macro zone.
            TxtMacro.Text = ExtractMacroFromCollection(1, False)
            ' Macro 1 is shown in the editor, and the Tag records its number for the Run button,
            ' which reads it back into Macro.ThisMacro.
            TxtMacro.Tag = "1"
            'Delete any previous items.
            CmbMacroNumber.Items.Clear()
            'Fill the list of available macros in the collection.
            Dim i As Integer = 0
            Dim Pos As Integer
            Dim Delim As String
            ' Str puts a leading space before positive numbers, so the marker for 1 is "[macro
            ' 1]", matched against the lowercased collection. The loop stops at the first number
            ' with no marker, so with macros 1, 2 and 4 only 1 and 2 are listed.
            Do
                i += 1
                Delim = "[macro" & Str(i) & "]"
                Pos = InStr(LCase(MacroCollection), Delim)
                If Pos > 0 Then CmbMacroNumber.Items.Add(Format(i, ""))
            Loop Until Pos < 1
            'Now, display the first item in the list, which is incidentally the content of the macro zone.
            CmbMacroNumber.Text = "1"

            'Display or activate some stuff.
            TabControl1.SelectedIndex = 1
            ' After a successful load, the file name and folder set by OpenMacroFile are kept in
            ' Setup for the next dialog.
            Update_Macro_RunStop_Buttons()
            SaveMacroCollectionToolStripMenuItem.Enabled = True
            Setup.LastMacroName = Macro.FileName
            Setup.LastMacroPath = Macro.FilePath
        End If

    End Sub

    ''' <summary>
    ''' Replacing CRLF with LF and then every LF with CRLF makes every line ending CRLF, whether the
    ''' file used CRLF or bare LF. The active macro resets to 1, and Macro keeps the file's name and
    ''' its folder, which Path.GetDirectoryName gives without a trailing separator.
    ''' </summary>
    Sub OpenMacroFile(ByVal filename As String)
        Dim objReader As StreamReader
        objReader = File.OpenText(filename)
        MacroCollection = Replace(Replace(objReader.ReadToEnd, vbCrLf, vbLf), vbLf, vbCrLf)
        objReader.Close()

        Macro.ThisMacro = 1
        Macro.FileName = Path.GetFileName(filename)
        Macro.FilePath = Path.GetDirectoryName(filename)

    End Sub

    Private Sub CmbMacroNumber_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbMacroNumber.SelectedIndexChanged
        If CmbMacroNumber.Text Is Nothing Then Return

        ' Val reads the leading number of the selected text, e.g. "3" gives 3; that macro is shown
        ' and its number goes into the Tag for the Run button.
        Dim Mac As Integer = CInt(Val(CmbMacroNumber.Text))
        'I extract the required macro from the collection.
        TxtMacro.Text = ExtractMacroFromCollection(Mac, False)
        TxtMacro.Tag = Mac.ToString
    End Sub

    Private Sub BtnMacroRun_Click(sender As Object, e As EventArgs) Handles BtnMacroRun.Click

        ' Tag holds the number of the macro in the editor, set on load or on picking a number; the
        ' editor text, edits included, is what runs, not the stored collection.
        Macro.ThisMacro = CInt(Val(TxtMacro.Tag.ToString))

        Execute_Macro(TxtMacro.Text)

    End Sub

    Private Sub BtnMacroStop_Click(sender As Object, e As EventArgs) Handles BtnMacroStop.Click
        Macro.Cancel = True
        Macro.Running = False
        Update_Macro_RunStop_Buttons()
    End Sub

    ''' <summary>
    ''' With no collection loaded, the editor text becomes the collection; text not starting with
    ''' "[macro " is wrapped as macro 1 between "[macro 1]" and "[\macro 1]", the marker form the
    ''' load handler searches for.
    ''' </summary>
    Private Sub SaveMacroCollectionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveMacroCollectionToolStripMenuItem.Click
        Dim FileName As String
        Dim FilePath As String
        Dim FullPathName As String
        Dim K As Integer

        Dim txt As String = MacroCollection
        'Asks for what macro to save if nothing has been loaded yet.
        If txt = "" Then
            txt = TxtMacro.Text
            If txt = "" Then
                MsgBox("No macro to save!", vbExclamation)
                Exit Sub
            Else
                txt = Trim(txt)
                If Mid(LCase(txt), 1, 7) <> "[macro " Then
                    txt = "[macro 1]" & vbCrLf & txt & vbCrLf & "[\macro 1]"
                End If
                MacroCollection = txt
            End If
        End If

        ' The dialog proposes the name of the last loaded or saved macro file.
        SaveFileDialog1.FileName = Macro.FileName
        SaveFileDialog1.Filter = " * .mac|*.mac|*.*|*.*"
        If SaveFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        FullPathName = SaveFileDialog1.FileName
        If FullPathName = "" Then Exit Sub

        ' K is the position of the last separator, with slashes counted as backslashes, so
        ' "C:\m\a.mac" gives K = 5, FileName "a.mac" and FilePath "C:\m\" with its trailing
        ' separator. A name with no separator past the first character gets FilePath "?".
        K = InStrRev(Replace(FullPathName, "/", "\"), "\")
        If K > 1 Then
            FileName = Mid(FullPathName, K + 1, Len(FullPathName))
            FilePath = Mid(FullPathName, 1, K)
        Else
            FileName = FullPathName
            FilePath = "?"
        End If

        Dim objWriter As StreamWriter
        ' Writes the whole collection, replacing any existing file.
        objWriter = File.CreateText(FullPathName)
        objWriter.WriteLine(MacroCollection)
        objWriter.Flush()
        objWriter.Close()

        Macro.FileName = FileName
        Macro.FilePath = FilePath

    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        Dim k As Integer

        ' Nothing is saved when no samples are loaded.
        If ALVAREL.Samples = 0 Then Return

        SaveFileDialog1.FileName = ""
        SaveFileDialog1.InitialDirectory = ALVAREL.PathName
        SaveFileDialog1.Filter = "*.exp|*.exp|*.*|*.*"
        ' A cancelled dialog returns with the cleared name, so the test below ends the handler.
        SaveFileDialog1.ShowDialog()
        Dim FullPathName As String = SaveFileDialog1.FileName
        If FullPathName = "" Then Return
        k = InStrRev(Replace(FullPathName, "/", "\"), "\")
        ' Only a full path with a backslash or slash is written. FileName is the part after the
        ' last one, and PathName keeps it.
        If k > 0 Then
            ALVAREL.FileName = Mid(FullPathName, k + 1, Len(FullPathName))
            ALVAREL.PathName = Mid(FullPathName, 1, k)
            ' Name holds the full path, and the whole data file is written only after FileName,
            ' PathName and Name are updated.
            ALVAREL.Name = FullPathName
            ALVAREL_Write_Entire_Datafile()
        End If

    End Sub

    ''' <summary>
    ''' Lists each channel's index and unit name on its own line, with the sample count in
    ''' parentheses at the end.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Dim i As Integer
        Dim txt As String = ""

        For i = 0 To ALVAREL.Channels - 1
            txt += Format(i, "") & vbTab & ALVAREL.Units(i) & vbCrLf
        Next

        TxtAnalyze.Text = txt & " (" & Format(ALVAREL.Samples, "") & ")"

    End Sub


    ''' <summary>
    ''' Writes one file per numbered suffix from 1 to 32, in four blocks of eight: A covers 1–8, B
    ''' 9–16, C 17–24 and D 25–32. Each file gets the block's shared channels (unit names ending in
    ''' the block letter, such as "_a", or with no underscore at all) plus the channels ending in
    ''' that number.
    ''' </summary>
    Sub SplitFileByEachSuffix()
        'var
        Dim txt As String = ""
        ' ch holds one flag per channel index, with a spare slot at index Channels; it is the mask
        ' handed to the writer and is rebuilt for every number.
        Dim ch(ALVAREL.Channels) As Boolean
        Dim K As Integer
        Dim i As Integer
        Dim dummy As String
        Dim UnitName As String
        Dim Count As Integer
        Dim j0 As Integer

        'code
        j0 = 1
        ' Clearing the mask at the start of each pass keeps one number's channels out of the next
        ' file.
        Do
            For i = 0 To ALVAREL.Channels - 1
                ch(i) = False
            Next

            ToolStripStatusLabel1.Text = "Preparing To save A, 1-8..."
            Application.DoEvents()
            For i = 0 To ALVAREL.Channels - 1
                ' The appended space anchors the suffix to the end of the name: "o2_1 " contains
                ' "_1 " but "o2_12 " does not. InStr above 1 also requires something before the
                ' underscore.
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_a "
                If InStr(UnitName, dummy) > 1 Or InStr(UnitName, "_") < 1 Then
                    ch(i) = True
                    txt = txt & ALVAREL.Units(i) & "  " & Str(ch(i)) & vbCrLf
                End If
            Next i
            Count = 0
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_" & Format(j0, "") & " "
                If InStr(UnitName, dummy) > 1 Then
                    ch(i) = True
                    Count += 1
                End If
            Next i
            ' A number with no matching channel produces no file, so only suffixes present in the
            ' data are written.
            If Count > 0 Then
                ToolStripStatusLabel1.Text = "Saving A, cage data #" & Format(j0, "")
                Application.DoEvents()
                ' For FileName "run.exp", K = 4, the base is "run" and the extension ".exp" (Mid
                ' takes at most five characters from the dot), giving "run_3.exp" for number 3.
                ' With no dot, a leading dot or a trailing dot, the number is appended to the
                ' whole name.
                K = InStrRev(ALVAREL.FileName, ".")  'before extension
                If K > 1 And K < Len(ALVAREL.FileName) Then
                    UnitName = Mid(ALVAREL.FileName, 1, K - 1)
                    dummy = Mid(ALVAREL.FileName, K, 5)
                Else
                    UnitName = ALVAREL.FileName
                    dummy = ""
                End If
                UnitName = UnitName & "_" & Format(j0, "") & dummy 'add the # near the end, but before .exp
                ALVAREL_Write_Transformed_Datafile_ALVAREL(ch, UnitName)
            End If
            j0 += 1
        Loop Until j0 > 8

        ' Blocks B, C and D repeat block A's steps with "_b", "_c" and "_d" as shared suffixes and
        ' numbers 9–16, 17–24 and 25–32, also showing "Done." after each file.
        j0 = 9
        Do
            ToolStripStatusLabel1.Text = "Preparing To save B, 9-16..."
            Application.DoEvents()
            For i = 0 To ALVAREL.Channels - 1
                ch(i) = False
            Next
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_b "
                If InStr(UnitName, dummy) > 1 Or InStr(UnitName, "_") < 1 Then
                    ch(i) = True
                End If
            Next i
            Count = 0
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_" & Format(j0, "") & " "
                If InStr(UnitName, dummy) > 1 Then
                    ch(i) = True
                    Count += 1
                End If
            Next i
            If Count > 0 Then
                ToolStripStatusLabel1.Text = "Saving B, cage data #" & Format(j0, "")
                Application.DoEvents()
                K = InStrRev(ALVAREL.FileName, ".")  'before extension
                If K > 1 And K < Len(ALVAREL.FileName) Then
                    UnitName = Mid(ALVAREL.FileName, 1, K - 1)
                    dummy = Mid(ALVAREL.FileName, K, 5)
                Else
                    UnitName = ALVAREL.FileName
                    dummy = ""
                End If
                UnitName = UnitName & "_" & Format(j0, "") & dummy 'add the # near the end, but before .exp
                ALVAREL_Write_Transformed_Datafile_ALVAREL(ch, UnitName)
                ToolStripStatusLabel1.Text = "Done."
                Application.DoEvents()
            End If
            j0 += 1
        Loop Until j0 > 16

        j0 = 17
        Do
            ToolStripStatusLabel1.Text = "Preparing To save C, 17-24..."
            Application.DoEvents()
            For i = 0 To ALVAREL.Channels - 1
                ch(i) = False
            Next
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_c "
                If InStr(UnitName, dummy) > 1 Or InStr(UnitName, "_") < 1 Then
                    ch(i) = True
                End If
            Next i
            Count = 0
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_" & Format(j0, "") & " "
                If InStr(UnitName, dummy) > 1 Then
                    ch(i) = True
                    Count += 1
                End If
            Next i
            If Count > 0 Then
                ToolStripStatusLabel1.Text = "Saving C, cage data #" & Format(j0, "")
                Application.DoEvents()
                K = InStrRev(ALVAREL.FileName, ".")  'before extension
                If K > 1 And K < Len(ALVAREL.FileName) Then
                    UnitName = Mid(ALVAREL.FileName, 1, K - 1)
                    dummy = Mid(ALVAREL.FileName, K, 5)
                Else
                    UnitName = ALVAREL.FileName
                    dummy = ""
                End If
                UnitName = UnitName & "_" & Format(j0, "") & dummy 'add the # near the end, but before .exp
                ALVAREL_Write_Transformed_Datafile_ALVAREL(ch, UnitName)
                ToolStripStatusLabel1.Text = "Done."
                Application.DoEvents()
            End If
            j0 += 1
        Loop Until j0 > 24

        j0 = 25
        Do
            ToolStripStatusLabel1.Text = "Preparing To save D, 25-32..."
            Application.DoEvents()
            For i = 0 To ALVAREL.Channels - 1
                ch(i) = False
            Next
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_d "
                If InStr(UnitName, dummy) > 1 Or InStr(UnitName, "_") < 1 Then
                    ch(i) = True
                End If
            Next i
            Count = 0
            For i = 0 To ALVAREL.Channels - 1
                UnitName = LCase(ALVAREL.Units(i)) & " "
                dummy = "_" & Format(j0, "") & " "
                If InStr(UnitName, dummy) > 1 Then
                    ch(i) = True
                    Count += 1
                End If
            Next i
            If Count > 0 Then
                ToolStripStatusLabel1.Text = "Saving D, cage data #" & Format(j0, "")
                Application.DoEvents()
                K = InStrRev(ALVAREL.FileName, ".")  'before extension
                If K > 1 And K < Len(ALVAREL.FileName) Then
                    UnitName = Mid(ALVAREL.FileName, 1, K - 1)
                    dummy = Mid(ALVAREL.FileName, K, 5)
                Else
                    UnitName = ALVAREL.FileName
                    dummy = ""
                End If
                UnitName = UnitName & "_" & Format(j0, "") & dummy 'add the # suffix near the end, but before .exp
                ALVAREL_Write_Transformed_Datafile_ALVAREL(ch, UnitName)
                ToolStripStatusLabel1.Text = "Done."
                Application.DoEvents()
            End If
            j0 += 1
        Loop Until j0 > 32

        ToolStripStatusLabel1.Text = "Done." 'clear

    End Sub


    ''' <summary>
    ''' Splitting runs only with more than 100 samples.
    ''' </summary>
    Private Sub SplitFileToIndividualChannelsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SplitFileToIndividualChannelsToolStripMenuItem.Click
        If ALVAREL.Samples > 1 * 100 Then
            SplitFileByEachSuffix()
        End If
    End Sub

    ''' <summary>
    ''' Scratch.Cancel is set to True before the dialog opens, so the save goes ahead only if it
    ''' comes back False. The dialog's string picks the format, and the names to save come from
    ''' SelectedChannelNames.
    ''' </summary>
    Private Sub SaveSubsetOfChannelsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveSubsetOfChannelsToolStripMenuItem.Click
        If ALVAREL.Samples < 100 Then Exit Sub

        Scratch.Cancel = True
        FrmSelectChannels.ShowDialog()

        'I determine in which format to save the data.
        Dim Format As String = "alvarel"

        If Scratch.Cancel Then Return
        If Scratch.JustAString <> "" Then
            ' Any occurrence of "csv" in the dialog's string selects CSV. Otherwise the alvarel
            ' format is kept.
            If InStr(LCase(Scratch.JustAString), "csv") > 0 Then Format = "csv"
        End If
        SaveSelectedChannels(SelectedChannelNames, Format)
    End Sub

    ''' <summary>
    ''' The names are turned into a channel mask, and names GetChannelNumber cannot match (negative
    ''' index) are skipped. Count is the array's upper bound, so a single-element array returns
    ''' without saving, and the loop runs from 0 through Count.
    ''' </summary>
    Private Sub SaveSelectedChannels(ByVal ChannelsToSave() As String, Optional ByVal Format As String = "alvarel")
        Dim txt As String = ""
        Dim ch(ALVAREL.Channels) As Boolean
        Dim FullPathName As String
        Dim i As Integer
        Dim ChIndex As Integer
        Dim dummy As String
        Dim Count As Integer
        Dim j0 As Integer


        'code
        For i = 0 To ALVAREL.Channels - 1
            ch(i) = False
        Next

        'Fetch the number of selected channels.
        Count = UBound(ChannelsToSave)
        If Count < 1 Then Exit Sub

        txt = ""

        For j0 = 0 To Count
            ChIndex = GetChannelNumber(ChannelsToSave(j0))
            If ChIndex >= 0 Then ch(ChIndex) = True
        Next

        ToolStripStatusLabel1.Text = "Preparing To save selected channels..."
        Application.DoEvents()

        SaveFileDialog1.FileName = ""
        SaveFileDialog1.InitialDirectory = ALVAREL.PathName
        ' Format only needs to contain "csv", in any case; anything else saves in the .exp format.
        If InStr(LCase(Format), "csv") > 0 Then
            SaveFileDialog1.Filter = "*.csv|*.csv|*.*|*.*"
            SaveFileDialog1.DefaultExt = "csv"
        Else
            SaveFileDialog1.Filter = "*.exp|*.exp|*.*|*.*"
            SaveFileDialog1.DefaultExt = "exp"
        End If
        SaveFileDialog1.ShowDialog()
        ' The writers take a name with a backslash as a full path.
        FullPathName = Replace(SaveFileDialog1.FileName, "/", "\")
        If FullPathName = "" Then Exit Sub

        If InStr(LCase(Format), "csv") > 0 Then
            ToolStripStatusLabel1.Text = "Saving - this may take a while..."
        Else
            ToolStripStatusLabel1.Text = "Saving..."
        End If
        Application.DoEvents()

        If InStr(LCase(Format), "csv") > 0 Then

            ' InStr below 2 means ".csv" is absent or starts the name, so "C:\d\out" becomes
            ' "C:\d\out.csv"; a name holding ".csv" anywhere else is left as it is.
            If InStr(LCase(FullPathName), ".csv") < 2 Then FullPathName += ".csv"
            ALVAREL_Write_Transformed_Datafile_CSV(ch, FullPathName, -1, -1)
        Else
            If InStr(LCase(FullPathName), ".exp") < 2 Then FullPathName += ".exp"
            ALVAREL_Write_Transformed_Datafile_ALVAREL(ch, FullPathName)
        End If

        ToolStripStatusLabel1.Text = "Done." 'clear
        Application.DoEvents()

    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click

    End Sub

    ''' <summary>
    ''' Shows UserVars 1 to 50 as ten lines of five tab-separated entries; n runs 1, 6, …, 46 and
    ''' each line covers n to n + 4.
    ''' </summary>
    Private Sub UserVariablesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UserVariablesToolStripMenuItem.Click
        Dim txt As String = ""
        Dim seg As String = ""
        Dim n As Integer

        If ALVAREL.Samples < 100 Then Exit Sub

        For n = 1 To 50 Step 5
            seg = ""
            Dim i As Integer
            For i = n To n + 4
                seg = seg & "Var" & Str(i) & " = " & Str(ALVAREL.UserVars(i)) & vbTab
            Next i
            txt = txt & seg & vbCrLf
        Next n
        MsgBox(txt)

    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs)
        MsgBox(Str(Missing) & vbCrLf & Str(Missing = -2.1474836E+09F))
    End Sub

    Private Sub AutorenameChannelsPromethionStandardToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutorenameChannelsPromethionStandardToolStripMenuItem.Click

        ' Renaming runs only with more than 100 samples.
        If ALVAREL.Samples <= 100 Then Exit Sub
        CorrectChannelNames()

    End Sub

    ''' <summary>
    ''' Each column added to DGV1 is made not sortable, so clicking a header does not reorder rows.
    ''' </summary>
    Private Sub DGV1_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles DGV1.ColumnAdded
        DGV1.Columns(e.Column.Index).SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

End Class
