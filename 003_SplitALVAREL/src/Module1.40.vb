' Provides Excel automation helpers and an interpreter for the reopen/reread/reload command. The
' helpers share the module fields xlApp, xlWorkBook and xlWorkSheet. AddNewWorksheet starts Excel
' through StartExcel when no instance exists, then pastes clipboard text into a reused default
' sheet or a newly added one. ExitExcelAndSave saves the workbook next to the current data file,
' quits Excel and clears the fields, so the next AddNewWorksheet call opens a new instance.
' Interpret_Reopen maps keywords in the command onto sibling file names derived from ALVAREL.Name,
' reloads the chosen file through FrmSplitALVAREL and lists its channels in TxtAnalyze.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Module Module1
    'Excel-specific variables
    'Checks if a worksheet named Name already exists in the current workbook
    Public Function CheckForWorksheet(Name As String) As Boolean
        ' Both sides are trimmed and lower-cased, so "Sheet1 " matches "sheet1". Any exception
        ' while walking the sheets, for instance when no workbook is open, is swallowed and ends
        ' in False.
        Name = Trim(LCase(Name))
        Try
            ' xlSheet is declared As Object, so .Name is resolved at run time, which depends on
            ' Option Strict Off.
            For Each xlSheet As Object In xlWorkBook.Sheets
                If Trim(LCase(xlSheet.Name)) = Name Then
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function
    Public Function GetNumberOfExcelSheets(xlworkbook As Excel.Workbook) As Integer
        Dim Count As Integer = 0
        Try
            For Each xlSheet As Object In xlworkbook.Sheets
                Count += 1
            Next
        Catch ex As Exception
            ' Any failure gives 0, and AddNewWorksheet passes this count on as a worksheet index.
            Return 0
        End Try
        Return Count
    End Function
    Public Function StartExcel() As Boolean
        'Initialize Excel and open a new workbook
        '-- ! See note --
        'Only works when .NET framework targeted to v4.5 instead of 4.0, see
        'References for "Microsoft.Office.Core" and "Microsoft.Office.Interop.Excel"
        'and see for details: https://support.microsoft.com/en-us/kb/306022
        'This relates (for better or worse...) to changes in the Excel object model
        '-- End of Note --
        Try
            xlApp = New Excel.Application
            If xlApp Is Nothing Then
                MsgBox("Excel is not properly installed - cannot continue.", vbExclamation)
                Return False
            End If
            xlApp.Visible = True
            'Add a new workbook
            xlWorkBook = xlApp.Workbooks.Add
            ' The default sheet is looked up by the name "sheet1"; AddNewWorksheet later reuses
            ' and renames such default sheets.
            xlWorkSheet = xlWorkBook.Sheets("sheet1")
            'Remove all styles not builtin
            Dim S As Excel.Style
            ' Only non-built-in styles are deleted, so the workbook keeps the standard style set.
            For Each S In xlWorkBook.Styles
                If S.BuiltIn = False Then
                    S.Delete()
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Function ExitExcelAndSave(Optional FileN As String = "") As Boolean
        Dim FilName As String
        Dim PathN As String
        Dim DateString As String
        Dim Ext As Integer
        'Routine to properly save and close Excel
        If xlApp Is Nothing Then
            Return False
        End If
        PathN = ALVAREL.PathName
        ' The trailing backslash lets PathN & FilName form a full path at SaveAs.
        If Mid(PathN, Len(PathN), 1) <> "\" Then
            PathN &= "\"
        End If
        FilName = ALVAREL.FileName
        ' A start of -1 searches from the end, so only the last extension is removed: "run.1.exp"
        ' becomes "run.1". A name without a dot is kept whole.
        Ext = InStrRev(FilName, ".", -1, CompareMethod.Binary)
        If Ext > 0 Then
            FilName = Mid(FilName, 1, Ext - 1)
        End If
        ' Example: FileName "trial.exp" with FileN "speed" is saved as "trial_speed.xlsx". Without
        ' FileN the name gets "_analysis_" plus the current time in yyyy-MM-dd HH-mm-ss form,
        ' which uses hyphens because colons are not allowed in Windows file names.
        DateString = DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss")
        If FileN = "" Then
            FilName &= "_analysis_" & DateString & ".xlsx"
        Else
            FilName &= "_" & FileN & ".xlsx"
        End If
        Try
            ' With alerts off, SaveAs replaces an existing file of the same name without asking.
            xlApp.DisplayAlerts = False
            xlWorkBook.SaveAs(PathN & FilName)
            xlApp.Quit()
            ' The sheet, then the workbook, then the application are released after Quit. The
            ' fields are then cleared so that a later AddNewWorksheet sees xlApp Is Nothing and
            ' starts Excel again.
            releaseObject(xlWorkSheet)
            releaseObject(xlWorkBook)
            releaseObject(xlApp)
            xlWorkSheet = Nothing
            xlWorkBook = Nothing
            xlApp = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' obj is passed ByVal, so setting it to Nothing only clears the local copy, which is why
    ''' callers clear their own fields. GC.Collect in Finally runs whether or not the release
    ''' succeeds.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub
    Public Function AddNewWorksheet(Title As String, Optional Autofit As Boolean = True,
                                    Optional IgnoreDefaults As Boolean = False) As Boolean
        Dim I As Integer
        Dim NewSheet As Excel.Worksheet
        Dim NewSheetIndex As Integer
        Dim TitleName As String
        Dim Found As Boolean = False
        'Add a new Worksheet with content of Clipboard
        If xlApp Is Nothing Then
            StartExcel()
        End If
        ' The second test returns False when StartExcel could not create the application.
        If xlApp Is Nothing Then
            Return False
        End If
        Try
            'First send to sheet1 etc. and rename
            If Not IgnoreDefaults Then
                ' Default names sheet1 to sheet3 are matched case-insensitively, and the first one
                ' found is renamed to Title. Existing default sheets are therefore filled before
                ' any sheet is added.
                For I = 1 To 3
                    If CheckForWorksheet("sheet" & Format(I, "")) Then
                        xlWorkSheet = xlWorkBook.Sheets("sheet" & Format(I, ""))
                        xlWorkSheet.Name = Title
                        Found = True
                        Exit For
                    End If
                Next
            End If
            TitleName = Title
            If Not Found Then
                'No defaults found so add a new one
                NewSheetIndex = GetNumberOfExcelSheets(xlWorkBook)
                ' The index equals the sheet count, so the new sheet goes after the last one.
                NewSheet = xlWorkBook.Worksheets.Add(After:=xlWorkBook.Worksheets(NewSheetIndex))
                'See if this title is available
                '-- then rename 
                Do
                    If CheckForWorksheet(TitleName) Then
                        TitleName = Title & "_" & Format(I, "")
                        I += 1
                    Else
                        Exit Do
                    End If
                    If I > 20 Then
                        MsgBox("Cannot create new worksheet - naming conflict" & vbCrLf &
                               "(Tried up to " & TitleName & ")", vbExclamation)
                        Return False
                    End If
                Loop
                NewSheet.Name = TitleName
            End If
            ' On the rename path TitleName still equals Title, so this picks either the renamed
            ' default sheet or the new one.
            xlWorkSheet = xlWorkBook.Sheets(TitleName)
            ' Paste without a destination fills the current selection, which is why the sheet is
            ' activated and A1 selected first. DoEvents lets pending Windows messages run between
            ' the steps. Without clipboard text the sheet stays empty and True is still returned.
            If Clipboard.ContainsText Then
                xlWorkSheet.Activate()
                xlWorkSheet.Range("A1").Select()
                System.Windows.Forms.Application.DoEvents()
                xlWorkSheet.Paste()
                System.Windows.Forms.Application.DoEvents()
                If Autofit Then
                    xlWorkSheet.Columns.AutoFit()
                End If
            End If
            System.Windows.Forms.Application.DoEvents()
            NewSheet = Nothing
        Catch ex As Exception
            Dim msg As String = "Error adding worksheet to Excel: " & vbCrLf
            msg &= "(Unfortunately this can only be solved by rebooting & starting over." & vbCrLf
            msg &= "This is a Microsoft language bug, not a Macro Interpreter bug.)" & vbCrLf
            MsgBox(msg & "Complete MSFT error message:" & vbCrLf & ex.ToString)
            Return False
        End Try
        ' False is returned after an exception reported above, a missing Excel instance or a
        ' naming conflict.
        Return True
    End Function

    Public Function Interpret_Reopen(InputString As String) As Boolean
        'Reopen currently open ALVAREL file, or open a different ALVAREL file
        'possible strings: reopen, reread, reload
        '  ... original, ... modified / processed, ... behavior
        Dim Temp, Tem2, Orig As String
        Dim I, P As Integer
        Dim BehavioronlyBool As Boolean
        ' Empty input returns False without reloading anything.
        If InputString = "" Then
            Return False
        End If
        ' Example: "Reopen<tab>= Original" becomes "reopen  original" and then "reopen original".
        ' Each Replace makes a single pass, so runs of three or more spaces can still leave double
        ' spaces.
        Temp = LCase(InputString)
        Temp = Replace(Temp, vbTab, " ")
        Temp = Replace(Temp, "= ", " ")
        Temp = Replace(Temp, "  ", " ")
        ' Names are compared in lower case, and ALVAREL.Name is replaced with this lower-cased form
        ' whenever another file is loaded.
        Orig = LCase(ALVAREL.Name)
        Tem2 = Orig
        ' The test is > 1, not > 0, so the keyword must follow another word, as in "reopen
        ' original"; a bare "original" skips this branch. Branches are tried in this order:
        ' original, processed, behavior, suffix, then default. The first match returns.
        If InStr(Temp, "original") > 1 Then
            'Reload the info-only file
            P = InStrRev(Tem2, "_m.exp")
            P = P + InStrRev(Tem2, "_behav.exp")
            If P < 1 Then
                FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                Temp = ""
                ' Each channel gets one line with its index and unit separated by a tab. Two
                ' channels give "0<tab>unit" and "1<tab>unit". Every branch builds the same
                ' listing.
                For I = 0 To ALVAREL.Channels - 1
                    Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                Next
                FrmSplitALVAREL.TxtAnalyze.Text = Temp
                Return True
            Else
                ' "rat_behav.exp" and "rat_m.exp" both map back to "rat.exp". ALVAREL.Name is
                ' changed only after the file is found, so a missing file leaves the current name
                ' unchanged.
                Tem2 = Replace(Tem2, "_behav.exp", ".exp")
                Tem2 = Replace(Tem2, "_m.exp", ".exp")
                If File.Exists(Tem2) Then
                    ALVAREL.Name = Tem2
                    FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                    Temp = ""
                    For I = 0 To ALVAREL.Channels - 1
                        Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                    Next
                    FrmSplitALVAREL.TxtAnalyze.Text = Temp
                    Return True
                Else
                    MsgBox("Original file " & Tem2 & " not found!")
                    Return False
                End If
            End If
        End If
        Tem2 = Orig
        If InStr(Temp, "processed") > 1 Or InStr(Temp, "modified") > 1 Then
            'Reload the data preceded by instruction mode
            Tem2 = Replace(Tem2, "_behav.exp", "_m.exp")
            P = InStrRev(Tem2, "_m.exp")
            If P > 0 Then
                If Not File.Exists(Tem2) Then
                    MsgBox("Processed file " & Tem2 & " not found!")
                    Return False
                End If
                ALVAREL.Name = Tem2
                FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                Temp = ""
                For I = 0 To ALVAREL.Channels - 1
                    Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                Next
                FrmSplitALVAREL.TxtAnalyze.Text = Temp
                Return True
            Else
                Tem2 = Orig
                Tem2 = Replace(Tem2, ".exp", "_m.exp")
                If File.Exists(Tem2) Then
                    ALVAREL.Name = Tem2
                    FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                    Temp = ""
                    For I = 0 To ALVAREL.Channels - 1
                        Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                    Next
                    FrmSplitALVAREL.TxtAnalyze.Text = Temp
                    Return True
                Else
                    MsgBox("Processed file " & Tem2 & " not found!")
                    Return False
                End If
            End If
        End If
        Tem2 = Orig
        If InStr(Temp, "behavior") > 1 Or InStr(Temp, "behaviour") > 1 Then
            'Reload the data with only behavioral instructions
            BehavioronlyBool = False
            ' A file that is already behavior-only is reloaded under its own name without an
            ' existence check.
            P = InStrRev(Tem2, "_behav.exp")
            If P > 0 Then
                ALVAREL.Name = Tem2
                FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                Temp = ""
                For I = 0 To ALVAREL.Channels - 1
                    Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                Next
                FrmSplitALVAREL.TxtAnalyze.Text = Temp
                Return True
            ElseIf InStr(Tem2, "_m.exp") > 0 Then
                'First check the combined file if a current filename is in use
                Tem2 = Replace(Tem2, "_m.exp", "_behav.exp")
                If File.Exists(Tem2) Then
                    ALVAREL.Name = Tem2
                    FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                    Temp = ""
                    For I = 0 To ALVAREL.Channels - 1
                        Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                    Next
                    FrmSplitALVAREL.TxtAnalyze.Text = Temp
                    Return True
                End If
                Tem2 = Orig
            End If
            Tem2 = Replace(Tem2, ".exp", "_behav.exp")
            If File.Exists(Tem2) Then
                ALVAREL.Name = Tem2
                FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                Temp = ""
                For I = 0 To ALVAREL.Channels - 1
                    Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                Next
                FrmSplitALVAREL.TxtAnalyze.Text = Temp
                Return True
            Else
                MsgBox("Behavior file " & Tem2 & " not found!")
                Return False
            End If
        End If
        'Maybe a filename is present, but without full fullname specified
        'Assume the file is in the same folder/path and is identified by " _xxx"  
        '   at the end of the existing file name, where xxx is the user input
        ' (usually 3 letters)
        P = InStr(Temp, " _")
        ' The bound requires at least one character after "_": "reopen _a" (length 9, P 7) passes,
        ' while "reopen _" falls through to a plain reload. Everything from " _" to the end,
        ' trimmed, becomes the suffix. With current file "d:\data\rat.exp", the input "reopen
        ' _abc" opens "d:\data\rat_abc.exp".
        If P > 0 And P <= Len(Temp) - 2 Then
            Temp = Trim(LCase(Mid(Temp, P, Len(Temp))))
            P = InStrRev(Tem2, ".exp")
            Tem2 = Mid(Tem2, 1, P - 1)
            Tem2 = Tem2 & Temp & ".exp"
            If File.Exists(Tem2) Then
                ALVAREL.Name = Tem2
                FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
                Temp = ""
                For I = 0 To ALVAREL.Channels - 1
                    Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
                Next
                FrmSplitALVAREL.TxtAnalyze.Text = Temp
                Return True
            Else
                MsgBox("File " & Tem2 & " not found!")
                Return False
            End If
        End If
        'Default action: just reload the current file
        FrmSplitALVAREL.ALVAREL_Read_DataFile(Nothing)
        Temp = ""
        For I = 0 To ALVAREL.Channels - 1
            Temp &= Format(I, "") & vbTab & ALVAREL.Units(I) & vbCrLf
        Next
        FrmSplitALVAREL.TxtAnalyze.Text = Temp
        Return True
    End Function
End Module
