' Interprets one line of the macro language's assign command and applies it to the program's
' shared state, choosing a branch by the line's second word. The line is first normalised (tabs to
' spaces, most "= " pairs dropped, double spaces halved) and split into a padded word array, while
' an untouched copy stays available to branches that need the raw text with its case and spacing.
' Branches change sample data in zData, file properties on ALVAREL, the module-level Markers
' array, the text buffers on Macro, the clipboard and the FrmSplitALVAREL spreadsheet grid. The
' threshold and clock searches pass each hit back into this same function as an "assign marker
' <sample> <name>" line, while the selection, event and circadian branches store the same sample +
' 1000000 × code encoding themselves.
Imports LibExpeDataUI.Dataoperations
Imports System.IO
Imports LibExpeData
Imports System.Drawing.Imaging
Imports LibDataAnalysis.Statistics
Imports System.Text.RegularExpressions

Partial Public Module Module1

    ''' <summary>
    ''' Returns False when a required word is missing, unreadable or out of range, and True
    ''' otherwise; branches with no Return of their own finish at the closing Return True. Each
    ''' recursive "assign marker" call made by a search branch runs and returns before the search
    ''' moves on, and its result is not checked.
    ''' </summary>
    Public Function Interpret_Assign(a As String) As Boolean ' command assign
        Dim idx As Integer
        Dim value As Single
        Dim minLength As Integer
        Dim jump As Integer
        Dim words() As String
        ' original keeps the line exactly as passed in, with tabs, case and "=" signs intact; the
        ' daemon, string and line branches cut their text from it rather than from words, so paths
        ' and free text keep their spaces and capitals.
        Dim original As String = a
        a = Replace(a, vbTab, " ")
        ' Every "=" followed by a space is removed together with that space, so "k = 5"
        ' reaches the parser as "k 5". A comparison keeps its "=": the one ending ">=", "<=",
        ' "==" or "!=", and a lone "=" where a data-marker action (after any "selected") or
        ' start_event takes its operator. Any other "=" word survives only at the end of a line.
        a = Regex.Replace(a, "(?<![<>=!]|_data_markers? +(selected +)?|start_event +)= ", " ", RegexOptions.IgnoreCase)
        ' One Replace pass halves every run of spaces, so a run of three or more still leaves a
        ' double space; Split then yields an empty word there, which the option loops below treat
        ' as the end of the line.
        a = Replace(a, "  ", " ")
        ' In the lines this function builds for itself, words(0) is "assign" and words(1) is the
        ' keyword matched by the Select Case below; words(0) is never checked.
        words = Split(a, " ")
        ' Pads the array to twice its upper bound, so option lookups past the last word read
        ' Nothing instead of throwing. Nothing compares equal to "" in VB string tests.
        ' Example: 4 words (upper bound 3) become 7 slots (upper bound 6), so words(6) can be
        ' read. Shorter lines are padded to upper bound 6 as well.
        ReDim Preserve words(Math.Max(UBound(words) * 2, 6))
        ' jump keeps -1 unless a data-marker branch reads its skip distance into it.
        jump = -1
        ' lastWord is the padded upper bound, not the count of typed words, so loops bounded by it
        ' also pass over the Nothing slots and must stop at the first empty word themselves.
        Dim lastWord As Integer = UBound(words)
        ' Keyword matching ignores case; many sub-options are also compared through LCase, but
        ' some are compared exactly as typed, for example "selected" in the listed and boolean
        ' data-marker branches, "start_event", "end_event_false_sec" and "min_length".
        Select Case LCase(words(1))
            Case "channel"
                Dim channel As Integer
                Dim level As Single
                a = words(2)
                ' A negative result means the word names no channel, and the command ends with
                ' False before any sample changes.
                channel = GetChannelNumber(a)
                If channel < 0 Then
                    Return False
                End If
                a = words(3)
                level = GetValue(a, 0)
                ' A level equal to Missing is refused; otherwise every sample from 0 to
                ' ALVAREL.Samples - 1 of that channel gets the same value, so "assign channel
                ' <name> 0" flattens the whole channel to zero.
                If level <> Missing Then
                    For idx = 0 To ALVAREL.Samples - 1
                        zData(channel)(idx) = level
                    Next idx
                    Return True
                End If
                Return False

            ' The executable is taken from the raw line so that a path with spaces survives.
            ' Example: in "assign daemon_executable D:\apps\my tool.exe" the keyword starts at
            ' position 8, the next space is at 25, and Mid from 25 followed by Trim gives the
            ' whole path including its inner space.
            Case "daemon_executable"
                Dim lineText As String
                Dim position As Integer
                lineText = LCase(original)
                position = InStr(LCase(lineText), "daemon_executable")
                position = InStr(position + 1, lineText, " ")
                lineText = Trim(Mid(original, position, Len(original)))
                ' Two placeholders make the code search: {python.exe} and {r.exe} are looked up
                ' with FindInPath, and an empty result falls back to Setup.DaemonLocation when
                ' that file exists, otherwise the user is told and False is returned. Any other
                ' text is used as the path itself.
                Select Case LCase(lineText)
                    Case "{python.exe}"
                        a = FindInPath("python.exe")
                        If a = "" Then
                            If File.Exists(Setup.DaemonLocation) Then
                                a = Setup.DaemonLocation
                            Else
                                MsgBox("Daemon_Executable: Python was not found in the PATH collection or the setup data. You will need to specify the exact location of python.exe.", MsgBoxStyle.Exclamation)
                                Return False
                            End If
                        End If
                    Case "{r.exe}"
                        a = FindInPath("r.exe")
                        If a = "" Then
                            If File.Exists(Setup.DaemonLocation) Then
                                a = Setup.DaemonLocation
                            Else
                                MsgBox("Daemon_Executable: R was not found in the PATH collection or the setup data. You will need to specify the exact location of r.exe.", MsgBoxStyle.Exclamation)
                                Return False
                            End If
                        End If
                    Case Else
                        ' the implication is that a full path is used and the executable is not searched for
                        a = lineText
                End Select
                ' Every route, placeholder or literal, must end at an existing file before
                ' Macro.Daemon_Executable changes, so a rejected line leaves the previous setting
                ' in place; on success the branch ends at the closing Return True.
                If Not File.Exists(a) Then
                    MsgBox("Daemon_Executable: the executable program was not found at:" & vbCrLf & a, MsgBoxStyle.Exclamation)
                    Return False
                End If
                Macro.Daemon_Executable = a

            ' Same slicing as daemon_executable: the rest of the raw line after the keyword,
            ' trimmed, becomes Macro.Daemon_Script with case and spaces kept. No existence check
            ' is made here.
            Case "daemon_script"
                Dim lineText As String
                Dim position As Integer
                lineText = LCase(original)
                position = InStr(lineText, "daemon_script")
                position = InStr(position + 1, lineText, " ")
                a = Trim(Mid(original, position, Len(original)))
                Macro.Daemon_Script = a

            ' Stores the trimmed rest of the raw line after the keyword in
            ' Macro.Daemon_Instructions, using the same slicing as daemon_script.
            Case "daemon_instructions"
                Dim lineText As String
                Dim position As Integer
                lineText = LCase(original)
                position = InStr(lineText, "daemon_instructions")
                position = InStr(position + 1, lineText, " ")
                a = Trim(Mid(original, position, Len(original)))
                Macro.Daemon_Instructions = a

            Case "operatorid", "operator_id", "operator"
                ' Only words(2) is stored, so an operator name typed with spaces keeps just its
                ' first word.
                ALVAREL.zOperator = words(2)
                Return True

            ' words(2), lowercased, picks the action on Macro.MacroString: clear, append, export
            ' with "to", import with "from", rename, or, for any other word, replace the buffer
            ' with the rest of the line.
            Case "macro_string"
                Dim replacement As String
                a = LCase(words(2))
                Select Case LCase(a)
                    ' The third label is a pair of double-quote characters, so typing "" also
                    ' clears the buffer.
                    Case "null", "nothing", """"""
                        Macro.MacroString = ""
                    Case "append", "add", "+=", "+"
                        idx = 3
                        ' words(3) is appended before any test, so a bare "append" adds one space;
                        ' later words are added, each followed by one space, until an empty word
                        ' or the last padded slot. Example: "assign macro_string append run 2"
                        ' adds "run 2 ".
                        Do
                            Macro.MacroString = Macro.MacroString & words(idx) & " "
                            idx += 1
                            If idx > lastWord Then Exit Do
                            If words(idx) = "" Then Exit Do
                        Loop
                    ' The target is read from words(3); uppercase and lowercase rewrite the buffer
                    ' in place, while spreadsheet and clipboard copy it out unchanged.
                    Case "to"
                        idx = 3
                        Select Case LCase(words(idx))
                            Case "spreadsheet"
                                StringToSpreadSheet(Macro.MacroString, False)
                            Case "clipboard"
                                Clipboard.SetText(Macro.MacroString)
                            Case "uppercase"
                                Macro.MacroString = UCase(Macro.MacroString)
                            Case "lowercase"
                                Macro.MacroString = LCase(Macro.MacroString)
                            Case Else
                                MsgBox("Cannot assign " & words(idx) & " to macro_string")
                                Return False
                        End Select
                    ' From the clipboard the buffer is replaced by its text; an unknown source
                    ' word shows a message and returns False.
                    Case "from"
                        idx = 3
                        Select Case LCase(words(idx))
                            Case "clipboard"
                                Macro.MacroString = Clipboard.GetText()
                            Case "spreadsheet"
                            Case Else
                                MsgBox("Cannot assign macro_string to" & words(idx))
                                Return False
                        End Select
                    ' Both the search word and the replacement must be present. Replace with
                    ' CompareMethod.Text swaps every occurrence whatever its case, so "rename ab
                    ' XY" turns "Ab ab " into "XY XY ".
                    Case "rename"
                        idx = 3
                        a = words(idx)
                        idx += 1
                        replacement = words(idx)
                        If a = "" Or replacement = "" Then
                            MsgBox("error in rename macro_string")
                            Return False
                        End If
                        Macro.MacroString = Replace(Macro.MacroString, a, replacement, 1, -1, CompareMethod.Text)
                    ' Any other word replaces the buffer with words(2) onward, each followed by
                    ' one space, until the first empty word. Because the regex dropped "= ",
                    ' "assign macro_string = hello world" arrives as "macro_string hello world"
                    ' and leaves "hello world " in the buffer.
                    Case Else
                        idx = 2
                        Macro.MacroString = words(idx) & " "
                        idx += 1
                        Do
                            If idx <= lastWord Then
                                If words(idx) = "" Then Exit Do
                                Macro.MacroString = Macro.MacroString & words(idx) & " "
                            End If
                            idx += 1
                            If idx > lastWord Then Exit Do
                        Loop
                End Select
                Return True

            Case "sampling_interval"
                value = GetValue(words(2), 0)
                ' Zero and negative intervals are refused; event_markers divides by ALVAREL.SInt.
                If value <= 0 Then Return False
                ALVAREL.SInt = value
                Return True

            Case "macro_name"
                If Macro.FileName <> "" Then
                    ' With a named collection the block records its name, its path and the running
                    ' macro number; when unnamed, it records only that fact and the macro number.
                    a = "Macro metadata appended on " & Now.ToString & ":" & vbCrLf
                    a += "Macro collection name " & Macro.FileName & "(called in macro #" & Format(Macro.ThisMacro) & ")" & vbCrLf
                    a += "Macro path " & Macro.FilePath & vbCrLf
                Else
                    a = "Macro metadata appended on " & Now.ToString & ":" & vbCrLf
                    a += "Append_Macro command: Macro collection not yet named. (Called in macro #" & Format(Macro.ThisMacro) & ")" & vbCrLf
                End If
                ' The block is appended to ALVAREL.Remarks after a line of asterisks. The date
                ' text follows the current culture.
                ALVAREL.Remarks += vbCrLf & "*******" & vbCrLf & a
                Return True

            ' Builds the same kind of header as macro_name but worded "Macro data"; when the
            ' collection is unnamed no date line is written, only the notice and the macro number.
            Case "macro_text"
                If Macro.FileName <> "" Then
                    a = "Macro data appended on " & Now.ToString & ":" & vbCrLf
                    a += "Macro collection name " & Macro.FileName & "(called in macro #" & Format(Macro.ThisMacro) & ")" & vbCrLf
                    a += "Macro path " & Macro.FilePath & vbCrLf
                Else
                    a = "Append_Macro command: Macro collection not yet named. (Called in macro #" & Format(Macro.ThisMacro) & ")" & vbCrLf
                End If
                ALVAREL.Remarks += vbCrLf & "*******" & vbCrLf & a
                Return True

            Case "spreadsheet"
                Dim destination As String
                Dim xmlFileName As String
                If LCase(words(2)) = "to" Then
                    ' SpreadSheetToString serialises the grid; an empty result is replaced by a
                    ' fixed notice so the destination never receives an empty string.
                    a = SpreadSheetToString()
                    If a = "" Then a = "No data available"
                    destination = LCase(words(3))
                    ' The string destinations are offset by one: "string" fills
                    ' Macro.MacroString2, "string2" fills MacroString3 and "string3" fills
                    ' MacroString4, the same pairing the string, string2 and string3 branches use.
                    Select Case destination
                        Case "excel"
                            ' StringToExcel's result is returned directly; the clipboard and
                            ' string destinations leave the Select and finish at the closing
                            ' Return True.
                            Return StringToExcel(a, "")
                        Case "clipboard"
                            Clipboard.Clear()
                            Clipboard.SetText(a)
                        Case "string"
                            Macro.MacroString2 = a
                        Case "string2"
                            Macro.MacroString3 = a
                        Case "string3"
                            Macro.MacroString4 = a
                        ' The worksheet routes pass the text through the clipboard: it is cleared
                        ' and filled, Application.DoEvents lets pending window messages run, and
                        ' AddNewWorksheet then creates the sheet named by words(4).
                        Case "excel_worksheet", "new_excel_worksheet", "new_worksheet"
                            Clipboard.Clear()
                            Clipboard.SetText(a)
                            Application.DoEvents()
                            ' no_autofit may sit in either of the two words after the sheet name;
                            ' when present, the second argument to AddNewWorksheet is False
                            ' instead of True.
                            If LCase(words(5)) = "no_autofit" Or LCase(words(6)) = "no_autofit" Then
                                Return AddNewWorksheet(words(4), False, False)
                            Else
                                Return AddNewWorksheet(words(4), True, False)
                            End If
                        Case "excel_xml_worksheet", "open_xml_worksheet"
                            xmlFileName = XMLname()
                            ' The text is stored in MacroString4 and ToXMLWorksheet is handed the
                            ' buffer name "string3", the name the offset pairing gives that
                            ' buffer; XMLname supplies the file name and ALVAREL.PathName the
                            ' folder.
                            Macro.MacroString4 = a
                            Return ToXMLWorksheet("string3", words(4), xmlFileName, ALVAREL.PathName, False)
                    End Select
                Else
                    Return False
                End If

            Case "clipboard"
                Dim xmlFileName As String
                ' Only words(3) is read, so the word between the keyword and the destination,
                ' normally "to", is not checked.
                Select Case LCase(words(3))
                    Case "excel"
                        a = Clipboard.GetText()
                        Return StringToExcel(a, "")
                    Case "string"
                        ' When the clipboard holds no text, the buffer gets a fixed notice instead
                        ' of keeping its old content.
                        If Clipboard.ContainsText() Then
                            Macro.MacroString2 = Clipboard.GetText()
                        Else
                            Macro.MacroString2 = "No text found in the clipboard"
                        End If
                        Return True
                    Case "string2"
                        If Clipboard.ContainsText() Then
                            Macro.MacroString3 = Clipboard.GetText()
                        Else
                            Macro.MacroString3 = "No text found in the clipboard"
                        End If
                    Case "string3"
                        If Clipboard.ContainsText() Then
                            Macro.MacroString4 = Clipboard.GetText()
                        Else
                            Macro.MacroString4 = "No text found in the clipboard"
                        End If
                        Return True
                    ' Unlike the spreadsheet branch, the clipboard is neither cleared nor refilled
                    ' here, so AddNewWorksheet works with whatever it holds; only words(5) is
                    ' tested for no_autofit.
                    Case "excel_worksheet", "new_excel_worksheet", "new_worksheet"
                        If LCase(words(5)) = "no_autofit" Or LCase(words(5)) = "no_autofit" Then
                            Return AddNewWorksheet(words(4), False, False)
                        Else
                            Return AddNewWorksheet(words(4), True, False)
                        End If
                    Case "excel_xml_worksheet", "open_xml_worksheet"
                        xmlFileName = XMLname()
                        ' The source name passed is "clipboard" rather than one of the buffer
                        ' names, with the sheet name taken from words(4).
                        Return ToXMLWorksheet("clipboard", words(4), xmlFileName, ALVAREL.PathName, False)
                    Case Else
                        Return False
                End Select

            ' This branch works on Macro.MacroString3, following the offset pairing.
            Case "string2"
                Dim replacement As String
                Dim xmlFileName As String
                ' Each test looks for an exact lowercase phrase in the raw line, so the words must
                ' be in this order and separated by single spaces; a line matching none of the
                ' phrases changes nothing and ends at the closing Return True.
                If InStr(LCase(original), "assign string2 to clipboard") > 0 Then
                    If Macro.MacroString3 <> "" Then Clipboard.SetText(Macro.MacroString3)
                    Return True
                ElseIf InStr(LCase(original), "assign string2 to spreadsheet") > 0 Then
                    Return StringToSpreadSheet(Macro.MacroString3, False)
                ElseIf InStr(LCase(original), "assign string2 to lowercase") > 0 Then
                    Macro.MacroString3 = LCase(Macro.MacroString3)
                    Return True
                ElseIf InStr(LCase(original), "assign string2 to uppercase") > 0 Then
                    Macro.MacroString3 = UCase(Macro.MacroString3)
                    Return True
                ElseIf InStr(LCase(original), "assign string2 rename") > 0 Then
                    ' For "assign string2 rename old new", words(3) is the text to find and
                    ' words(4) its replacement; an empty replacement is accepted and deletes every
                    ' match, case-insensitively.
                    a = words(3)
                    replacement = words(4)
                    If a = "" Then
                        MsgBox("error in rename macro_string2")
                        Return False
                    End If
                    Macro.MacroString3 = Replace(Macro.MacroString3, a, replacement, 1, -1, CompareMethod.Text)
                    Return True
                ElseIf InStr(LCase(original), "assign string2 to open_xml_worksheet") > 0 Then
                    xmlFileName = XMLname()
                    ' words(4) is the sheet name, since the phrase fills words(1) to words(3).
                    Return ToXMLWorksheet("string2", words(4), xmlFileName, ALVAREL.PathName, False)
                End If

            ' Mirrors the string2 branch phrase for phrase, acting on Macro.MacroString4.
            Case "string3"
                Dim replacement As String
                Dim xmlFileName As String
                If InStr(LCase(original), "assign string3 to clipboard") > 0 Then
                    If Macro.MacroString4 <> "" Then Clipboard.SetText(Macro.MacroString4)
                    Return True
                ElseIf InStr(LCase(original), "assign string3 to spreadsheet") > 0 Then
                    Return StringToSpreadSheet(Macro.MacroString4, False)
                ElseIf InStr(LCase(original), "assign string3 to lowercase") > 0 Then
                    Macro.MacroString4 = LCase(Macro.MacroString4)
                    Return True
                ElseIf InStr(LCase(original), "assign string3 to uppercase") > 0 Then
                    Macro.MacroString4 = UCase(Macro.MacroString4)
                    Return True
                ElseIf InStr(LCase(original), "assign string3 rename") > 0 Then
                    a = words(3)
                    replacement = words(4)
                    If a = "" Then
                        MsgBox("error in rename macro_string3")
                        Return False
                    End If
                    Macro.MacroString4 = Replace(Macro.MacroString4, a, replacement, 1, -1, CompareMethod.Text)
                    Return True
                ElseIf InStr(LCase(original), "assign string3 to open_xml_worksheet") > 0 Then
                    xmlFileName = XMLname()
                    Return ToXMLWorksheet("string3", words(4), xmlFileName, ALVAREL.PathName, False)
                End If

            ' Acts on Macro.MacroString2; besides the fixed phrases, any other "assign string ..."
            ' line appends its text as a new line of the buffer.
            Case "string"
                Dim replacement As String
                Dim xmlFileName As String
                Dim position As Integer
                ' Quotes are removed and double spaces halved in the raw copy before the phrase
                ' tests, so quoted text and doubled spaces still match; string2 and string3 test
                ' the raw line unchanged.
                original = Replace(original, """", "")
                original = Replace(original, "  ", " ")
                If InStr(LCase(original), "assign string to clipboard") > 0 Then
                    If Macro.MacroString2 <> "" Then Clipboard.SetText(Macro.MacroString2)
                    Return True
                ElseIf InStr(LCase(original), "assign string to spreadsheet") > 0 Then
                    Return StringToSpreadSheet(Macro.MacroString2, False)
                ElseIf InStr(LCase(original), "assign string to lowercase") > 0 Then
                    Macro.MacroString2 = LCase(Macro.MacroString2)
                    Return True
                ElseIf InStr(LCase(original), "assign string to uppercase") > 0 Then
                    Macro.MacroString2 = UCase(Macro.MacroString2)
                    Return True
                ElseIf InStr(LCase(original), "assign string rename") > 0 Then
                    ' These words come from the normalised line, which still carries any quotes,
                    ' so a quoted search word keeps its quote characters.
                    a = words(3)
                    replacement = words(4)
                    If a = "" Then
                        MsgBox("error in rename macro_string")
                        Return False
                    End If
                    Macro.MacroString2 = Replace(Macro.MacroString2, a, replacement, 1, -1, CompareMethod.Text)
                    Return True
                ElseIf InStr(LCase(original), "assign string to open_xml_worksheet") > 0 Or InStr(LCase(original), "assign string to excel_xml_worksheet") > 0 Then
                    ' Either worksheet phrase produces the same XML export of MacroString2 under
                    ' the buffer name "string".
                    xmlFileName = XMLname()
                    Return ToXMLWorksheet("string", words(4), xmlFileName, ALVAREL.PathName, False)
                End If
                ' The first "string" in the line is the keyword itself, so Mid from position + 6
                ' starts just after it. Example: "assign string Run summary" appends "Run summary"
                ' and a CRLF.
                position = InStr(LCase(original), "string")
                If position > 0 Then
                    a = Trim(Mid(original, position + 6, Len(original)))
                    ' Each placeholder truncates the text at its position and appends a space and
                    ' the generated name, so text typed after a placeholder is dropped. The checks
                    ' run in a fixed order on the already-changed text: a later check still finds
                    ' a placeholder lying before an earlier one, but nothing that lay after a
                    ' replaced one.
                    position = InStr(LCase(a), "{data_folder}")
                    If position > 0 Then
                        a = Mid(a, 1, position - 1)
                        a += " " & ALVAREL.PathName
                    End If
                    ' The base name is ALVAREL.FileName lowercased, with its last ".exp" removed
                    ' unless it starts the name. Example: "Run1.EXP" gives "run1" and then
                    ' "run1_CalR.csv", the added suffix keeping its capitals.
                    position = InStr(LCase(a), "{calr}")
                    If position > 0 Then
                        Dim CalRName As String
                        CalRName = LCase(ALVAREL.FileName)
                        idx = InStrRev(CalRName, ".exp")
                        If idx > 1 Then CalRName = Mid(CalRName, 1, idx - 1)
                        CalRName += "_CalR"
                        CalRName += ".csv"
                        a = Mid(a, 1, position - 1)
                        a += " " & CalRName
                    End If
                    ' Builds the name the same way with "_Macro13.csv", e.g. "run1_Macro13.csv".
                    position = InStr(LCase(a), "{macro13}")
                    If position > 0 Then
                        Dim CSVName As String
                        CSVName = LCase(ALVAREL.FileName)
                        idx = InStrRev(CSVName, ".exp")
                        If idx > 1 Then CSVName = Mid(CSVName, 1, idx - 1)
                        CSVName += "_Macro13"
                        CSVName += ".csv"
                        a = Mid(a, 1, position - 1)
                        a += " " & CSVName
                    End If
                    ' Same base name with "_visualizations" and no extension, e.g.
                    ' "run1_visualizations".
                    position = InStr(LCase(a), "{destination_folder}")
                    If position > 0 Then
                        Dim FolderName As String
                        FolderName = LCase(ALVAREL.FileName)
                        idx = InStrRev(FolderName, ".exp")
                        If idx > 1 Then FolderName = Mid(FolderName, 1, idx - 1)
                        FolderName += "_visualizations"
                        a = Mid(a, 1, position - 1)
                        a += " " & FolderName
                    End If
                    ' Same base name with ".docx", e.g. "run1.docx".
                    position = InStr(LCase(a), "{destination_document}")
                    If position > 0 Then
                        Dim DocumentName As String
                        DocumentName = LCase(ALVAREL.FileName)
                        idx = InStrRev(DocumentName, ".exp")
                        If idx > 1 Then DocumentName = Mid(DocumentName, 1, idx - 1)
                        DocumentName += ".docx"
                        a = Mid(a, 1, position - 1)
                        a += " " & DocumentName
                    End If
                    ' Text that ends up empty adds nothing; otherwise it becomes one
                    ' CRLF-terminated line of MacroString2.
                    If a <> "" Then Macro.MacroString2 += a & vbCrLf
                    Return True
                End If
                position = InStr(LCase(original), "string2")
                If position > 0 Then
                    a = Trim(Mid(original, position + 6, Len(original)))
                    If a <> "" Then Macro.MacroString3 += a & vbCrLf
                    Return True
                End If
                position = InStr(LCase(original), "string3")
                If position > 0 Then
                    a = Trim(Mid(original, position + 6, Len(original)))
                    If a <> "" Then Macro.MacroString4 += a & vbCrLf
                    Return True
                End If

            ' Appends the text after "line " as a new line of Macro.MacroString2; unlike the
            ' string branch, empty text still adds a blank line, and no placeholders are replaced.
            Case "line"
                Dim position As Integer
                original = Replace(original, """", "")
                position = InStr(LCase(original), "line ")
                If position > 0 Then
                    ' position + 4 lands on the space after "line", which Trim removes; the search
                    ' finds the first "line " in the raw line, which in "assign line ..." is the
                    ' keyword.
                    a = Trim(Mid(original, position + 4, Len(original)))
                    Macro.MacroString2 += a & vbCrLf
                    Return True
                End If

            Case "metadata"
                Dim xmlFileName As String
                ' Assembles a plain-text report of the file name, path, end date, sample count,
                ' sampling interval and saved remarks, then sends it to the destination in
                ' words(3).
                a = "Metadata for file " & ALVAREL.FileName & vbCrLf & "---------------------------------" & vbCrLf
                a += "Path name: " & ALVAREL.PathName & vbCrLf
                a += "Recording ended at: " & ALVAREL.EndDate.ToString & vbCrLf
                a += "Samples recorded: " & Format(ALVAREL.Samples + 1) & vbCrLf
                a += "Sampling interval (seconds/sample): " & Format(ALVAREL.SInt) & vbCrLf & "---------------------------------" & vbCrLf
                a += "Remarks saved with file:" & vbCrLf & ALVAREL.Remarks & vbCrLf
                Select Case LCase(words(3))
                    Case "excel"
                        Return StringToExcel(a, "")
                    Case "excel_worksheet", "new_excel_worksheet", "new_worksheet"
                        Clipboard.Clear()
                        Clipboard.SetText(a)
                        If LCase(words(5)) = "no_autofit" Or LCase(words(5)) = "no_autofit" Then
                            Return AddNewWorksheet(words(4), False, False)
                        Else
                            Return AddNewWorksheet(words(4), True, False)
                        End If
                    Case "excel_xml_worksheet", "open_xml_worksheet"
                        xmlFileName = XMLname()
                        ' For the XML export the report is stored in MacroString2, passed as
                        ' buffer "string", and the sheet is always named "Metadata"; words(4) is
                        ' not used.
                        Macro.MacroString2 = a
                        Return ToXMLWorksheet("string", "Metadata", xmlFileName, ALVAREL.PathName, False)
                    ' The clipboard destination leaves the Select and finishes at the closing
                    ' Return True.
                    Case "clipboard"
                        Clipboard.Clear()
                        Clipboard.SetText(a)
                    Case Else
                        Return False
                End Select

            Case "excel_save_exit"
                ' Hands an empty string to ExitExcelAndSave and returns its result.
                Return ExitExcelAndSave("")

            ' Overwrites the selected samples of the active channel, either with a constant, with
            ' the matching samples of another channel, or, with match_origins or merge_origins,
            ' with the other channel bent to meet the active channel at both selection edges.
            Case "selected", "selection"
                Dim matchOrigins As Boolean
                Dim source As Integer
                matchOrigins = False
                ' Nothing happens without a cursor selection.
                If Not zCursor.Selected Then Return False
                idx = 2
                a = words(idx)
                If a = "" Then Return False
                source = 0
                ' A numeric word is a constant; source stays 0 and the constant route below runs.
                If IsNumeric(a) Then
                    value = GetValue(a, 0)
                Else
                    ' A word that names a channel becomes the source; one that does not is read as
                    ' a value, which must lie from 0 to ALVAREL.Channels - 1.
                    source = GetChannelNumber(a)
                    If source < 0 Then
                        value = GetValue(a, 0)
                        If value < 0 Or value >= ALVAREL.Channels Then Return False 'this allows individual zeros as values
                    End If
                End If
                idx += 1
                a = words(idx)
                ' The option word after the source is compared case-insensitively; both spellings
                ' select the same blending.
                If LCase(a) = "match_origins" Or LCase(a) = "merge_origins" Then matchOrigins = True
                ' MakeUndo runs before any sample is written, so the previous data can be
                ' restored.
                MakeUndo()
                'now we have loaded value; all that remains is to add it in
                If source < 1 Then
                    'assign selected 1.01
                    For idx = zCursor.FromSample To zCursor.ToSample
                        ' A source below 1 writes the constant into every sample of the active
                        ' channel from FromSample to ToSample inclusive. Example: "assign selected
                        ' 1.01" with samples 100 to 199 selected sets those 100 samples to 1.01.
                        zData(ALVAREL.Active)(idx) = value
                    Next idx
                    Return True
                End If
                If matchOrigins = False Then
                    'this part simply assigns samples from the source channel to the active channel
                    For idx = zCursor.FromSample To zCursor.ToSample
                        ' Plain copy, sample for sample at the same indices, with no level
                        ' matching.
                        zData(ALVAREL.Active)(idx) = zData(source)(idx)
                    Next idx
                ElseIf matchOrigins = True Then
                    ' assign selected 2 match_origins or merge_origins
                    ' this part modifies samples using 3rd-degree polynomials to match end- and beginning-values
                    Dim points(1)() As Single
                    ' fit receives the coefficients from PolCalcSmall with fit(0) as the constant
                    ' term, so the value at x is fit(0) + fit(1)·x + fit(2)·x² + fit(3)·x³;
                    ' points(0) holds the x positions 0 to 7 and points(1) the eight sample
                    ' values.
                    Dim fit(10) As Single
                    Dim degree As Integer
                    Dim pointIndex As Integer
                    Dim power As Integer
                    Dim activeBefore, sourceStart, sourceEnd, activeAfter As Single
                    Dim offset As Single
                    Dim ratio As Single
                    points(0) = New Single(7) {}
                    points(1) = New Single(7) {}
                    ' degree 3 fits a cubic to each group of eight samples.
                    degree = 3
                    ' With more than eight samples before the selection, the cubic through
                    ' FromSample-8 to FromSample-1 (x = 0 to 7) is read at x = 9 and used as
                    ' activeBefore; with fewer, the raw active sample at FromSample is used.
                    If zCursor.FromSample > 8 Then
                        pointIndex = 0
                        For idx = zCursor.FromSample - 8 To zCursor.FromSample - 1
                            points(0)(pointIndex) = pointIndex
                            points(1)(pointIndex) = zData(ALVAREL.Active)(idx)
                            pointIndex += 1
                        Next idx
                        PolCalcSmall(points, degree, fit)
                        activeBefore = fit(0)
                        'now we have a vector
                        'adjust to actual point in graph and add
                        For power = 1 To degree
                            activeBefore += fit(power) * 9 ^ power
                        Next power
                    Else
                        activeBefore = zData(ALVAREL.Active)(zCursor.FromSample)
                    End If
                    ' right cannot begin before 8*interval from zcursor.samples
                    If zCursor.FromSample < ALVAREL.Samples - 8 Then
                        ' The source's starting level comes from the cubic through FromSample+1 to
                        ' FromSample+8 (x = 0 to 7) read at x = -1, the position of FromSample;
                        ' near the end of the data the raw source sample at FromSample is used
                        ' instead.
                        pointIndex = 0
                        For idx = zCursor.FromSample + 1 To zCursor.FromSample + 8
                            points(0)(pointIndex) = pointIndex
                            points(1)(pointIndex) = zData(source)(idx)
                            pointIndex += 1
                        Next idx
                        PolCalcSmall(points, degree, fit)
                        sourceStart = fit(0)
                        'now we have a vector
                        'adjust to actual point in graph and add
                        For power = 1 To degree
                            sourceStart += fit(power) * (-1) ^ power
                        Next power
                    Else
                        sourceStart = zData(source)(zCursor.FromSample)
                    End If
                    ' The source's ending level comes from the cubic through ToSample-8 to
                    ' ToSample-1 read at x = 9; with eight or fewer samples before ToSample the
                    ' raw source value at ToSample is used.
                    If zCursor.ToSample > 8 Then 'determines if there are enough data points in the right curve, where curve begins at 0
                        pointIndex = 0
                        For idx = zCursor.ToSample - 8 To zCursor.ToSample - 1
                            points(0)(pointIndex) = pointIndex
                            points(1)(pointIndex) = zData(source)(idx)
                            pointIndex += 1
                        Next idx
                        PolCalcSmall(points, degree, fit)
                        sourceEnd = fit(0)
                        'now we have a vector
                        'adjust to actual point in graph and add
                        For power = 1 To degree
                            sourceEnd += fit(power) * 9 ^ power
                        Next power
                    Else
                        sourceEnd = zData(source)(zCursor.ToSample)
                    End If
                    ' right side again
                    If zCursor.ToSample < ALVAREL.Samples - 8 Then
                        ' The active channel's level after the selection comes from the cubic
                        ' through ToSample+1 to ToSample+8 read at x = -1, the position of
                        ' ToSample; near the end of the data the raw active value at ToSample is
                        ' used.
                        pointIndex = 0
                        For idx = zCursor.ToSample + 1 To zCursor.ToSample + 8
                            points(0)(pointIndex) = pointIndex
                            points(1)(pointIndex) = zData(ALVAREL.Active)(idx)
                            pointIndex += 1
                        Next idx
                        PolCalcSmall(points, degree, fit)
                        activeAfter = fit(0)
                        'now we have a vector
                        'adjust to actual point in graph and add
                        For power = 1 To degree
                            activeAfter += fit(power) * (-1) ^ power
                        Next power
                    Else
                        activeAfter = zData(ALVAREL.Active)(zCursor.ToSample)
                    End If
                    ' offset lifts the source to the active level at the left edge, and ratio is
                    ' the factor that brings the shifted source end to the active level at the
                    ' right edge. Example: activeBefore 10 and sourceStart 8 give offset 2;
                    ' sourceEnd 12 shifted to 14 and activeAfter 7 give ratio 0.5.
                    offset = activeBefore - sourceStart
                    ratio = activeAfter / (sourceEnd + offset)
                    ' Each sample becomes (source + offset) × (1 + (ratio − 1) × t), with t rising
                    ' linearly from 0 at FromSample to 1 at ToSample. Continuing the example, a
                    ' source value of 12 at ToSample becomes 14 × 0.5 = 7, meeting the active
                    ' channel, while the first sample is only shifted by 2.
                    For idx = zCursor.FromSample To zCursor.ToSample
                        zData(ALVAREL.Active)(idx) = (zData(source)(idx) + offset) + (zData(source)(idx) + offset) * CSng((ratio - 1) * ((idx - zCursor.FromSample) / (zCursor.ToSample - zCursor.FromSample)))
                    Next idx
                End If
                Return True

            Case "no_markers", "no_marker"
                ' Clears the marker count and replaces the Markers array with a fresh two-slot
                ' array, dropping every stored marker.
                ALVAREL.Markers = 0
                ReDim Markers(1)
                Return True

            ' Places one marker at the first sample, in the whole recording or after the
            ' selection, whose clock time shows the requested hour and minute.
            Case "time_marker"
                ' implemented 20111110
                Dim fromSelection As Boolean
                Dim markerTime As String
                Dim timeOfDay As Date
                Dim sampleTime As Date
                Dim sampleTimeText As String
                Dim found As Boolean
                Dim sample As Integer
                fromSelection = False
                ' selected is optional. If selected is omitted,
                ' this instruction works on the whole data, else only after the selection
                markerTime = ""
                ' Options may come in any order: "selected" or "from_selected" (counted only when
                ' a selection exists), "marker" followed by the name, and "time" followed by the
                ' clock time; any other non-empty word makes the line invalid, and padding slots
                ' count as empty.
                For idx = 2 To lastWord
                    Select Case LCase(words(idx))
                        Case "selected", "from_selected"
                            If zCursor.Selected Then fromSelection = True
                        Case "marker"
                            idx += 1
                            a = words(idx)
                        Case "time"
                            idx += 1
                            markerTime = words(idx)
                        Case Else
                            If words(idx) <> "" Then Return False
                    End Select
                Next idx
                If fromSelection Then
                    ' Searching after the selection starts at the sample following ToSample, and
                    ' fails when that lies beyond the data.
                    idx = zCursor.ToSample + 1
                    'first sample after selection
                    If idx >= ALVAREL.Samples Then Return False
                Else
                    idx = 0
                End If
                ' The time is reduced to "HH:mm", so seconds are ignored. Example: "time 14:30:45"
                ' becomes "14:30", and the first sample whose formatted clock time is 14:30 gets
                ' the marker; text that IsDate cannot read returns False.
                If IsDate(markerTime) Then
                    timeOfDay = CDate(markerTime)
                    markerTime = Format(timeOfDay, "HH:mm")
                    timeOfDay = CDate(markerTime)
                Else
                    Return False
                End If
                ' got marker time and sample to start from.
                ' Look for time as requested
                found = False
                For sample = idx To ALVAREL.Samples - 1
                    sampleTime = GetSampleDate(sample)
                    sampleTimeText = Format(sampleTime, "HH:mm")
                    If sampleTimeText = markerTime Then
                        found = True
                        Exit For
                    End If
                Next sample
                If found Then
                    ' Str puts a leading space before a non-negative number, so the synthesised
                    ' line reads like "assign marker 1234 X" and is handled by the marker branch.
                    Interpret_Assign("assign marker" & Str(sample) & " " & a)
                End If
                ' True is returned whether or not a matching sample was found.
                Return True

            Case "circadian_markers", "circadian_criterion"
                ' Derives a 24-hour day/night cycle from the clock times of the samples and either
                ' places markers at each switch or writes day and night levels into the active
                ' channel; levels holds one entry per sample, all starting at 0.
                Dim levels(ALVAREL.Samples - 1) As Single
                Dim dayValue, nightValue As Single
                Dim useMarkers, pulsed As Boolean
                Dim dayMarker, nightMarker, dayStartTime As String
                Dim dayLength, nightLength, totalSeconds, state As Integer
                Dim endDate, dataStart, dayStart, dayEnd, sampleTime As Date

                ' Set default values:
                dayValue = 1
                ' Defaults: day level 1, night level 0, markers X and Y, a 12-hour day starting at
                ' 06:00, marker mode, no pulses.
                nightValue = 0
                useMarkers = True
                dayMarker = "X"
                nightMarker = "Y"
                dayLength = 43200 '12 hours in seconds
                dayStartTime = "06:00:00"
                pulsed = False
                ' Options may appear in any order, and the last marker or value option decides the
                ' mode: marker names switch to marker mode, values or "pulsed" to overwriting the
                ' active channel. Unknown non-empty words return False.
                For idx = 2 To lastWord
                    Select Case LCase(words(idx))
                        Case "diurnal_start"
                            idx += 1
                            dayStartTime = words(idx)
                        Case "diurnal_duration", "diurnal_hours"
                            idx += 1
                            value = GetValue(words(idx), 0)
                            ' Hours become whole seconds in an Integer, e.g. 14.5 hours gives
                            ' 52200 seconds; the night then lasts 86400 − 52200 = 34200 seconds.
                            dayLength = value * 3600 ' convert hours to seconds
                        Case "diurnal_marker"
                            idx += 1
                            dayMarker = words(idx)
                            useMarkers = True
                        Case "nocturnal_marker"
                            idx += 1
                            nightMarker = words(idx)
                            useMarkers = True
                        Case "diurnal_value"
                            idx += 1
                            dayValue = GetValue(words(idx), 0)
                            useMarkers = False
                        Case "nocturnal_value"
                            idx += 1
                            nightValue = GetValue(words(idx), 0)
                            useMarkers = False
                        Case "pulsed"
                            idx += 1
                            ' The word after "pulsed" is skipped by the extra idx step.
                            pulsed = True
                            useMarkers = False
                        Case Else
                            If words(idx) <> "" Then Return False
                    End Select
                Next idx

                ' our day ends at ALVAREL.EndDate; data may be truncated
                ' data begins totalSeconds seconds before ALVAREL.EndDate
                endDate = ALVAREL.EndDate
                ' The first sample is placed SInt × Samples seconds before ALVAREL.EndDate, the
                ' product rounded into an Integer. Example: 1440 samples at 60 s start 86400 s,
                ' one full day, before the end.
                totalSeconds = ALVAREL.SInt * ALVAREL.Samples
                dataStart = DateAdd("s", -totalSeconds, endDate)
                a = dataStart.ToString("MM-dd-yyyy")
                a = a & " " & dayStartTime
                ' The day start is built from the start date, formatted month-day-year, plus the
                ' diurnal_start time, and parsed back with CDate.
                dayStart = CDate(a)
                dayEnd = DateAdd("s", dayLength, dayStart)
                ' If the day built on the start date has already ended before the data begins, the
                ' cycle moves to the next day. Example: data starting at 20:00 with a 06:00 start
                ' and a 12-hour day ends at 18:00, so the first day becomes 06:00 next morning and
                ' the first sample counts as night.
                If dayEnd < dataStart Then dayStart = DateAdd("s", 86400, dayStart)
                ' at this point, day 1 starts before or at dataStart
                ' each day is 24h in length
                ' determine length of nocturnal period
                nightLength = 86400 - dayLength
                ' diurnal period ends at
                dayEnd = DateAdd("s", dayLength, dayStart)
                sampleTime = dataStart
                'night is all times that are not day
                'We first start with default value
                If useMarkers Then
                    ' In marker mode one slot is added for the marker at sample 0.
                    ALVAREL.Markers += 1
                    ReDim Preserve Markers(ALVAREL.Markers)
                End If
                If sampleTime >= dayStart And sampleTime < dayEnd Then
                    levels(0) = dayValue
                    state = dayValue
                    ' A marker packs its sample with the character code of the marker's first
                    ' character times 1000000; "X" has code 88, so a marker at sample 0 is stored
                    ' as 88000000.
                    If useMarkers Then Markers(ALVAREL.Markers - 1) = 0 + 1000000 * Asc(dayMarker)
                Else
                    'night or pulse
                    levels(0) = nightValue
                    state = nightValue
                    If useMarkers Then Markers(ALVAREL.Markers - 1) = 0 + 1000000 * Asc(nightMarker)
                End If
                For idx = 0 To ALVAREL.Samples - 1
                    ' Each sample's date and time text from GetSampleDateAndTime is parsed back
                    ' with CDate for the comparisons.
                    a = GetSampleDateAndTime(idx, 3, vbTab)
                    sampleTime = CDate(a)
                    ' corrected 20160119: range do do lookup values when alvarel is not circadian synchronised
                    ' careful attention must be paid to ranges
                    Select Case state
                        ' state is an Integer compared against the Single day and night values;
                        ' with the defaults it holds 1 during the day and 0 at night, and the
                        ' first Case whose value equals it is taken.
                        Case dayValue
                            ' we are in a diurnal period
                            If sampleTime > dayEnd Then
                                ' diurnal period has expired
                                levels(idx) = nightValue
                                ' Passing dayEnd switches to night; only samples strictly after
                                ' dayEnd do so. The next day starts nightLength seconds after
                                ' dayEnd, which is 24 hours after the day just ended began.
                                state = nightValue
                                ' begin of next diurnal period
                                dayStart = DateAdd("s", nightLength, dayEnd)
                                If useMarkers Then
                                    ALVAREL.Markers += 1
                                    ' The array is grown with five spare slots beyond the count
                                    ' while markers are being added.
                                    ReDim Preserve Markers(ALVAREL.Markers + 5)
                                    If useMarkers Then Markers(ALVAREL.Markers - 1) = idx + 1000000 * Asc(nightMarker)
                                End If
                            End If
                        Case nightValue
                            ' night time
                            If sampleTime >= dayStart Then
                                ' night time ends
                                levels(idx) = dayValue
                                ' Reaching dayStart switches to day, and dayEnd moves dayLength
                                ' seconds past the new start.
                                state = dayValue
                                ' begin next diurnal period
                                dayEnd = DateAdd("s", dayLength, dayStart)
                                If useMarkers Then
                                    ALVAREL.Markers += 1
                                    ReDim Preserve Markers(ALVAREL.Markers + 5)
                                    Markers(ALVAREL.Markers - 1) = idx + 1000000 * Asc(dayMarker)
                                End If
                            End If
                    End Select
                    ' Without "pulsed" every sample gets the current level; with it only the first
                    ' sample and each switching sample are set, and the rest keep the array's
                    ' default 0.
                    If Not pulsed Then levels(idx) = state
                Next idx
                If useMarkers Then
                    idx = ALVAREL.Samples - 1
                    ' State 1 is the default day level, so a recording that ends in daytime gets
                    ' the night marker on its last sample and one that ends at night gets the day
                    ' marker.
                    If state = 1 Then
                        a = nightMarker
                    Else
                        a = dayMarker
                    End If
                    ALVAREL.Markers += 1
                    ReDim Preserve Markers(ALVAREL.Markers)
                    If useMarkers Then Markers(ALVAREL.Markers - 1) = idx + 1000000 * Asc(a)
                    MarkerSort()
                Else
                    ' In value mode the active channel is overwritten with levels after MakeUndo,
                    ' so the change can be undone.
                    MakeUndo()
                    For idx = 0 To ALVAREL.Samples - 1
                        zData(ALVAREL.Active)(idx) = levels(idx)
                    Next idx
                End If
                Return True

            Case "first_hour_marker"
                ' implement 20111108
                Dim fromSelection As Boolean
                Dim foundSample As Integer
                Dim previous, secondsInHour As Single
                Dim timeText As String
                Dim seconds As Integer
                ' Marks the first sample at which the clock passes a full hour, searching the
                ' whole recording or the part after the selection.
                idx = 2
                fromSelection = False
                ' "selected" or "from_selected" is honoured only when a selection exists;
                ' otherwise that word is taken as the marker name.
                If zCursor.Selected Then
                    If LCase(words(idx)) = "selected" Or LCase(words(idx)) = "from_selected" Then
                        ' 20170127 replaced "selection" by "selected" to allow "from_selected"
                        fromSelection = True
                        idx = 3
                    End If
                End If
                a = words(idx)
                If fromSelection Then
                    ' The search starts at the sample after the selection and fails when there is
                    ' none.
                    idx = zCursor.ToSample + 1 ' first sample after selection
                    If idx >= ALVAREL.Samples Then Return False
                Else
                    idx = 0
                End If
                foundSample = -1
                ' previous starts at -1, so the first sample cannot match, because its seconds
                ' within the hour are at least 0.
                previous = -1
                Do
                    timeText = GetSampleDateAndTime(idx, 2, vbTab)
                    seconds = GetSecondsFromTime(timeText)
                    secondsInHour = seconds Mod 3600
                    ' A sample matches when its seconds past the hour are not larger than the
                    ' previous sample's, i.e. the hour has turned over. Example: a previous value
                    ' of 3570 followed by 30 marks the sample giving 30.
                    If secondsInHour <= previous Then
                        foundSample = idx
                        Exit Do
                    End If
                    previous = secondsInHour
                    idx += 1
                Loop Until idx = ALVAREL.Samples
                If foundSample >= 0 Then
                    ' idx still equals foundSample here, because the loop left at that sample.
                    Interpret_Assign("assign marker" & Str(idx) & " " & a)
                End If
                Return True

            Case "single_data_marker"
                Dim channel, comparison, fromSample, toSample As Integer
                Dim threshold, sampleValue As Single
                Dim onlySelected, isMet As Boolean
                ' Places one marker at the first sample of the active channel, in the selection or
                ' the whole recording, that meets a comparison with a threshold.
                channel = ALVAREL.Active
                idx = 2
                onlySelected = False
                If LCase(words(idx)) = "selected" Then
                    onlySelected = True
                    idx = 3
                End If
                a = words(idx)
                ' A lone "=" reaches this point because the normalising regex spares an "=" after
                ' "_data_marker" or "_data_markers" and an optional "selected"; each operator is
                ' mapped to a code 0 to 5 used in the loop below.
                Select Case a
                    Case ">"
                        comparison = 0
                    Case ">="
                        comparison = 1
                    Case "<"
                        comparison = 2
                    Case "<="
                        comparison = 3
                    Case "="
                        comparison = 4
                    Case "<>"
                        comparison = 5
                    Case Else
                        Return False
                End Select
                idx += 1
                If words(idx) <> "" Then
                    threshold = GetValue(words(idx), 0)
                Else
                    Return False
                End If
                idx += 1
                a = LCase(words(idx))
                ' The word "marker" before the name is optional.
                If a = "marker" Then
                    idx += 1
                    a = words(idx)
                End If
                If a = "" Then Return False
                ' at this point:
                ' a = marker
                If onlySelected Then
                    fromSample = zCursor.FromSample
                    toSample = zCursor.ToSample
                Else
                    fromSample = 0
                    toSample = ALVAREL.Samples - 1
                End If
                isMet = False
                ' Only the first hit is marked, after which the loop exits. Example: "> 12.1" on
                ' values 11, 12.5, 13 marks the second sample.
                For idx = fromSample To toSample
                    sampleValue = zData(channel)(idx)
                    Select Case comparison
                        Case 0
                            isMet = (sampleValue > threshold)
                        Case 1
                            isMet = (sampleValue >= threshold)
                        Case 2
                            isMet = (sampleValue < threshold)
                        Case 3
                            isMet = (sampleValue <= threshold)
                        Case 4
                            isMet = (sampleValue = threshold)
                        Case 5
                            isMet = (sampleValue <> threshold)
                    End Select
                    If isMet Then
                        Interpret_Assign("assign marker" & Str(idx) & " " & a)
                        Exit For
                    End If
                Next idx
                Return True

            Case "incrementing_data_markers"
                ' assign incrementing_data_markers > 12.1 jump 12 n()
                Dim channel, comparison, fromSample, toSample, markerCode As Integer
                Dim threshold, sampleValue As Single
                Dim onlySelected, isMet As Boolean
                ' Marks every sample meeting the comparison, skipping a fixed number of samples
                ' after each hit, and names the markers n(code) with the code rising by one per
                ' marker.
                channel = ALVAREL.Active
                idx = 2
                onlySelected = False
                If LCase(words(idx)) = "selected" Then
                    onlySelected = True
                    idx = 3
                End If
                ' The range is fixed from the "selected" word before the operator is read.
                If onlySelected Then
                    fromSample = zCursor.FromSample
                    toSample = zCursor.ToSample
                Else
                    fromSample = 0
                    toSample = ALVAREL.Samples - 1
                End If
                a = words(idx)
                Select Case a
                    Case ">"
                        comparison = 0
                    Case ">="
                        comparison = 1
                    Case "<"
                        comparison = 2
                    Case "<="
                        comparison = 3
                    Case "="
                        comparison = 4
                    Case "<>"
                        comparison = 5
                    Case Else
                        Return False
                End Select
                idx += 1
                If words(idx) <> "" Then
                    threshold = GetValue(words(idx), 0)
                Else
                    Return False
                End If
                idx += 1
                a = words(idx)
                ' "jump" before the number is optional; the number must be present and not
                ' negative.
                If a = "jump" Then
                    idx += 1
                    a = words(idx)
                End If
                If a = "" Then Return False
                jump = GetValue(a, 0)
                If jump < 0 Then Return False
                idx += 1
                a = LCase(words(idx))
                If a = "marker" Or a = "start_marker" Then
                    idx += 1
                    a = words(idx)
                End If
                If a = "" Then Return False
                ' For a name of two or more characters the starting code is that of its second
                ' character, otherwise of its only character. Example: "A" starts at 65.
                If Len(a) > 1 Then
                    markerCode = Asc(Mid(a, 2, 1))
                Else
                    markerCode = Asc(a)
                End If
                isMet = False
                For idx = fromSample To toSample
                    sampleValue = zData(channel)(idx)
                    Select Case comparison
                        Case 0
                            isMet = (sampleValue > threshold)
                        Case 1
                            isMet = (sampleValue >= threshold)
                        Case 2
                            isMet = (sampleValue < threshold)
                        Case 3
                            isMet = (sampleValue <= threshold)
                        Case 4
                            isMet = (sampleValue = threshold)
                        Case 5
                            isMet = (sampleValue <> threshold)
                    End Select
                    If isMet Then
                        ' The name is written as n(code) so the marker branch reads the number
                        ' back; code 65 gives "n(65)". The code stops growing once it reaches 128.
                        a = "n(" & Trim(Str(markerCode)) & ")"
                        If markerCode <= 127 Then markerCode += 1
                        Interpret_Assign("assign marker" & Str(idx) & " " & a)
                        ' Changing the For variable skips ahead: after a hit at 100 with jump 12,
                        ' idx becomes 112 and Next moves to 113, so the next test is jump + 1
                        ' samples later.
                        idx += jump
                    End If
                Next idx
                Return True

            Case "listed_data_markers"
                ' assign listed_data_markers selected > 12.1 jump 2 markers + - ++ --

                Dim channel, comparison, fromSample, toSample, markerCount, markerIndex, sample As Integer
                Dim threshold, sampleValue As Single
                Dim onlySelected, isMet As Boolean
                Dim markerNames() As String
                ' Marks samples meeting the comparison, skipping after each hit, and names the
                ' markers by cycling through the list given after "markers".
                channel = ALVAREL.Active
                idx = 2
                onlySelected = False
                ' "selected" is matched exactly as typed here.
                If words(idx) = "selected" Then
                    onlySelected = True
                    idx = 3
                End If
                If onlySelected Then
                    fromSample = zCursor.FromSample
                    toSample = zCursor.ToSample
                Else
                    fromSample = 0
                    toSample = ALVAREL.Samples - 1
                End If
                a = words(idx)
                Select Case a
                    Case ">"
                        comparison = 0
                    Case ">="
                        comparison = 1
                    Case "<"
                        comparison = 2
                    Case "<="
                        comparison = 3
                    ' This branch also accepts "==" for equality and "!=" for inequality; the
                    ' regex leaves both intact because the "=" in each follows "=" or "!".
                    Case "=", "=="
                        comparison = 4
                    Case "<>", "!="
                        comparison = 5
                    Case Else
                        Return False
                End Select
                idx += 1
                If words(idx) <> "" Then
                    threshold = GetValue(words(idx), 0)
                Else
                    MsgBox("Numerical comparison target not found!")
                    Return False
                End If
                idx += 1
                a = words(idx)
                If a = "jump" Then
                    idx += 1
                    a = words(idx)
                End If
                ' Without the "jump" word, the word after the threshold is read as the jump; it
                ' must be at least 1.
                jump = GetValue(a, 0)
                If jump < 1 Then
                    MsgBox("Valid jump value not found!")
                    Return False
                End If

                ' The list starts at the word "markers", searched for from the current word
                ' onward.
                Do
                    If LCase(words(idx)) = "markers" Then Exit Do
                    idx += 1
                Loop While idx < UBound(words) - 1
                If LCase(words(idx)) <> "markers" Then
                    MsgBox("Markers not specified!")
                    Return False
                End If
                markerCount = 0
                ReDim markerNames(1000)
                ' Names are taken from the words after "markers" until the first empty word; up to
                ' 1001 fit in the array.
                Do
                    idx += 1
                    a = words(idx)
                    If a <> "" Then
                        markerNames(markerCount) = a
                        markerCount += 1
                    End If
                Loop Until a = "" Or idx >= UBound(words)
                If markerCount = 0 Then Return False
                ' The array is cut to markerCount + 1 slots.
                ReDim Preserve markerNames(markerCount)
                isMet = False
                markerIndex = 0
                For sample = fromSample To toSample
                    sampleValue = zData(channel)(sample)
                    Select Case comparison
                        Case 0
                            isMet = (sampleValue > threshold)
                        Case 1
                            isMet = (sampleValue >= threshold)
                        Case 2
                            isMet = (sampleValue < threshold)
                        Case 3
                            isMet = (sampleValue <= threshold)
                        Case 4
                            isMet = (sampleValue = threshold)
                        Case 5
                            isMet = (sampleValue <> threshold)
                    End Select
                    If isMet Then
                        ' Names are used in turn and wrap with Mod. Example: with "markers + -"
                        ' three hits are named +, - and +.
                        a = markerNames(markerIndex)
                        markerIndex += 1
                        markerIndex = markerIndex Mod markerCount
                        Interpret_Assign("assign marker" & Str(sample) & " " & a)
                        ' As in the incrementing branch, the next test falls jump + 1 samples
                        ' after a hit.
                        sample += jump
                    End If
                Next sample
                Return True

            Case "boolean_data_markers"
                ' assign boolean_data_markers selected > 12.1 jump 2 min_length 10 markers p q
                Dim channel, comparison, fromSample, toSample, markerCount, markerIndex, eventStart, eventEnd, sample As Integer
                Dim threshold, sampleValue As Single
                Dim onlySelected, isMet, inEvent As Boolean
                Dim markerNames() As String
                Dim startMarker As String
                ' Finds runs of samples meeting the comparison and, when a run is longer than
                ' min_length samples, places a start marker on its first sample and an end marker
                ' on its last.
                channel = ALVAREL.Active 'data column to be used
                idx = 2
                onlySelected = False
                If words(idx) = "selected" Then
                    onlySelected = True
                    idx = 3
                End If
                If onlySelected Then
                    fromSample = zCursor.FromSample
                    toSample = zCursor.ToSample
                Else
                    fromSample = 0
                    toSample = ALVAREL.Samples - 1
                End If
                a = words(idx)
                Select Case a
                    Case ">"
                        comparison = 0
                    Case ">="
                        comparison = 1
                    Case "<"
                        comparison = 2
                    Case "<="
                        comparison = 3
                    Case "="
                        comparison = 4
                    Case "<>"
                        comparison = 5
                    Case Else
                        Return False
                End Select
                idx += 1
                If words(idx) <> "" Then
                    threshold = GetValue(words(idx), 0)
                Else
                    Return False
                End If
                idx += 1
                a = words(idx)
                If a = "jump" Then
                    idx += 1
                    a = words(idx)
                End If
                jump = GetValue(a, 0)
                If jump < 0 Then Return False
                idx += 1
                If words(idx) = "min_length" Then
                    idx += 1
                    ' "min_length" is matched exactly; a zero or negative length becomes 0, so any
                    ' run of at least one sample qualifies.
                    minLength = GetValue(words(idx), 0)
                    If minLength <= 0 Then minLength = 0
                End If
                ' The list begins at the word "markers", searched for from the current word up to
                ' the last slot.
                Do
                    If LCase(words(idx)) = "markers" Then Exit Do
                    idx += 1
                Loop While idx < UBound(words)
                If LCase(words(idx)) <> "markers" Then Return False
                markerCount = 0
                ReDim markerNames(1000)
                Do
                    idx += 1
                    a = words(idx)
                    If a <> "" Then
                        markerNames(markerCount) = a
                        markerCount += 1
                    End If
                Loop Until a = "" Or idx >= UBound(words)
                If markerCount = 0 Then Return False
                ReDim Preserve markerNames(markerCount)
                markerIndex = 0
                inEvent = False
                For sample = fromSample To toSample
                    isMet = False
                    sampleValue = zData(channel)(sample)
                    Select Case comparison
                        Case 0
                            isMet = (sampleValue > threshold)
                        Case 1
                            isMet = (sampleValue >= threshold)
                        Case 2
                            isMet = (sampleValue < threshold)
                        Case 3
                            isMet = (sampleValue <= threshold)
                        Case 4
                            isMet = (sampleValue = threshold)
                        Case 5
                            isMet = (sampleValue <> threshold)
                    End Select
                    ' Names are consumed in turn for starts and ends alike: with "markers p q"
                    ' each run gets p at its start and q at its end, and a run found too short
                    ' still consumes both names.
                    If isMet And Not inEvent Then
                        markerIndex = markerIndex Mod markerCount
                        startMarker = markerNames(markerIndex)
                        markerIndex += 1
                        eventStart = sample
                        ' After the start the scan skips jump samples; if that reaches toSample,
                        ' the run is left unmarked and the scan ends.
                        sample += jump
                        inEvent = True
                        If sample >= toSample Then Exit For
                        ' indicate end of section
                        For idx = sample + 1 To toSample
                            ' From the sample after the skip, this looks for the next sample
                            ' where the condition no longer holds. The event ends one sample
                            ' before it.
                            sampleValue = zData(channel)(idx)
                            isMet = False
                            Select Case comparison
                                Case 0
                                    isMet = (sampleValue > threshold)
                                Case 1
                                    isMet = (sampleValue >= threshold)
                                Case 2
                                    isMet = (sampleValue < threshold)
                                Case 3
                                    isMet = (sampleValue <= threshold)
                                Case 4
                                    isMet = (sampleValue = threshold)
                                Case 5
                                    isMet = (sampleValue <> threshold)
                            End Select
                            If Not isMet Then
                                markerIndex = markerIndex Mod markerCount
                                a = markerNames(markerIndex)
                                markerIndex += 1
                                ' The end is the last sample before the first failing one.
                                eventEnd = idx - 1
                                ' The run length must exceed minLength. Example: a run from 10 to
                                ' 25 has length 16, so with min_length 10 both markers are set, at
                                ' 10 and 25.
                                If (eventEnd - eventStart + 1) > minLength Then
                                    Interpret_Assign("assign marker" & Str(eventStart) & " " & startMarker)
                                    Interpret_Assign("assign marker" & Str(eventEnd) & " " & a)
                                End If
                                inEvent = False
                                Exit For
                            End If
                        Next idx
                        ' The scan resumes jump samples after the failing sample, and Next adds
                        ' one more: failing at 26 with jump 2 resumes at 29. When no failing
                        ' sample exists, idx is past toSample and the scan ends.
                        sample = idx + jump
                        ' get next marker first start
                    End If
                Next sample
                Return True

            ' Marks FromSample of the current selection with the given name, writing the encoded
            ' marker directly.
            Case "selection_start_marker", "sel_start_marker"
                Dim markerCode As Integer
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                idx = 2
                If words(idx) = "" Then Return False
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                If Not zCursor.Selected Then Return False
                a = Trim(words(idx))
                markerCode = 0
                ' Names of three or more characters count only when they start with "n(", whose
                ' number of up to three digits becomes the code ("n(12)" gives 12); other long
                ' names give code 0. One- or two-character names use the first character's code,
                ' so "AB" gives 65.
                If Len(a) >= 3 Then
                    If Left(LCase(a), 2) = "n(" Then
                        markerCode = Val(Mid(a, 3, 3))
                    End If
                Else
                    a = Left(a, 1)
                    markerCode = Asc(a)
                End If
                ALVAREL.Markers += 1
                ' The array keeps ten spare slots past the count.
                ReDim Preserve Markers(ALVAREL.Markers + 10)
                idx = zCursor.FromSample
                ' The stored value is sample + code × 1000000, e.g. sample 250 with "n(12)" gives
                ' 12000250.
                idx = idx + markerCode * 1000000
                Markers(ALVAREL.Markers - 1) = idx
                FrmSplitALVAREL.UpdateInfo()
                Return True

            ' Same as the start marker, but placed at ToSample.
            Case "selection_end_marker", "sel_end_marker"
                Dim markerCode As Integer
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                idx = 2
                If words(idx) = "" Then Return False
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                If Not zCursor.Selected Then Return False
                a = Trim(words(idx))
                markerCode = 0
                If Len(a) >= 3 Then
                    If Left(LCase(a), 2) = "n(" Then
                        markerCode = Val(Mid(a, 3, 3))
                    End If
                Else
                    a = Left(a, 1)
                    markerCode = Asc(a)
                End If
                ALVAREL.Markers += 1
                ReDim Preserve Markers(ALVAREL.Markers + 10)
                idx = zCursor.ToSample
                idx = idx + markerCode * 1000000
                Markers(ALVAREL.Markers - 1) = idx
                FrmSplitALVAREL.UpdateInfo()
                Return True

            ' Same as the start marker, but placed halfway through the selection.
            Case "selection_mid_marker", "sel_mid_marker"
                Dim markerCode As Integer
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                idx = 2
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                If Not zCursor.Selected Then Return False
                a = Trim(words(idx))
                markerCode = 0
                If Len(a) >= 3 Then
                    If Left(LCase(a), 2) = "n(" Then
                        markerCode = Val(Mid(a, 3, 3))
                    End If
                Else
                    a = Left(a, 1)
                    markerCode = Asc(a)
                End If
                ALVAREL.Markers += 1
                ReDim Preserve Markers(ALVAREL.Markers + 10)
                ' CInt rounds a .5 half-length to the even integer: from 10 to 15 gives 2.5,
                ' rounded to 2, so sample 12; from 10 to 17 gives 3.5, rounded to 4, so sample 14.
                idx = zCursor.FromSample + CInt((zCursor.ToSample - zCursor.FromSample) / 2)
                idx = idx + markerCode * 1000000
                Markers(ALVAREL.Markers - 1) = idx
                FrmSplitALVAREL.UpdateInfo()
                Return True

            ' Finds every event where the active channel meets a comparison, ending only after the
            ' condition has stayed false for a minimum number of seconds, and places a start and
            ' end marker pair for each.
            Case "event_markers"
                ' assign event_markers start_event > 40.0 end_event_false_sec = 60 start_marker = n(1) end_marker = n(2)
                Dim comparisonText As String
                Dim threshold, minFalseSeconds, sampleValue As Single
                Dim markerCode, startCode, endCode, windowSamples As Integer
                Dim eventStart, eventEnd, windowEnd, j As Integer
                Dim isMet As Boolean
                ' words(2) must be "start_event" exactly; the regex keeps a lone "=" after it as
                ' the operator.
                If words(2) <> "start_event" Then
                    idx = 2
                    Return False
                End If
                idx = 3
                comparisonText = words(idx)
                ' get operator
                If InStr("<>=", Left(comparisonText, 1)) < 1 Then Return False
                ' The operator must begin with <, > or =; the comparisons below handle >, >=, =, <
                ' and <=.
                idx += 1
                threshold = GetValue(words(idx), 0)
                ' get threshold
                idx += 1
                ' Keywords here are matched exactly; an "=" left as a separate word after a
                ' keyword is skipped.
                If words(idx) <> "end_event_false_sec" Then Return False
                idx += 1
                If words(idx) = "=" Then idx += 1
                ' assume optional "=" was found
                minFalseSeconds = GetValue(words(idx), 0)
                ' The minimum false time must be positive.
                If minFalseSeconds <= 0 Then Return False
                idx += 1
                ' get duration
                If words(idx) <> "start_marker" Then Return False
                idx += 1
                If words(idx) = "=" Then idx += 1
                ' assume optional "=" was found
                a = Trim(words(idx))
                markerCode = 0
                If Len(a) >= 3 Then
                    If Left(LCase(a), 2) = "n(" Then
                        markerCode = Val(Mid(a, 3, 3))
                    End If
                Else
                    a = Left(a, 1)
                    markerCode = Asc(a)
                End If
                ' Start and end names are parsed like the selection markers: n(k) gives k, and a
                ' one- or two-character name gives its first character's code.
                startCode = markerCode
                ' get start_marker
                idx += 1
                If words(idx) <> "end_marker" Then Return False
                idx += 1
                If words(idx) = "=" Then idx += 1
                ' assume optional "=" was found
                a = Trim(words(idx))
                markerCode = 0
                If Len(a) >= 3 Then
                    If Left(LCase(a), 2) = "n(" Then
                        markerCode = Val(Mid(a, 3, 3))
                    End If
                Else
                    a = Left(a, 1)
                    markerCode = Asc(a)
                End If
                endCode = markerCode
                ' get end_marker
                windowSamples = minFalseSeconds / ALVAREL.SInt
                ' windowSamples now contains the number of samples in the minimal event
                idx = -1
                ' windowSamples is minFalseSeconds / SInt rounded into an Integer, e.g. 60 s at 5
                ' s per sample gives 12. The outer loop repeats per event; the first inner loop
                ' steps forward to the next sample that meets the condition.
                Do
                    isMet = False
                    Do
                        idx += 1
                        sampleValue = zData(ALVAREL.Active)(idx)
                        Select Case comparisonText
                            Case ">"
                                If sampleValue > threshold Then isMet = True
                            Case ">="
                                If sampleValue >= threshold Then isMet = True
                            Case "="
                                If sampleValue = threshold Then isMet = True
                            Case "<"
                                If sampleValue < threshold Then isMet = True
                            Case "<="
                                If sampleValue <= threshold Then isMet = True
                        End Select
                    Loop Until isMet Or idx = ALVAREL.Samples - 1
                    ' Reaching the last sample ends the whole search, even when that sample meets
                    ' the condition.
                    If idx = ALVAREL.Samples - 1 Then Exit Do
                    ' causes total exit from do/loop
                    eventStart = idx - 2
                    ' The marked start is two samples before the first true sample; a first true
                    ' sample at index 0 or 1 gives a start of 1, while one at index 2 gives 0.
                    If eventStart < 0 Then eventStart = 1
                    ' allow event to start before start of data.

                    ' search for condition becoming untrue
                    Do
                        isMet = False
                        idx += 1
                        ' The end search moves one sample at a time and checks the window from idx
                        ' to idx + windowSamples; it continues while any sample in that window
                        ' meets the condition, and stops the whole search if the window passes the
                        ' last sample.
                        windowEnd = idx + windowSamples
                        If windowEnd > ALVAREL.Samples - 1 Then Exit Do
                        'exit do .. loop when end of samples is reached while searching for event's end
                        For j = idx To windowEnd
                            ' is event still true during the minimal false period?
                            sampleValue = zData(ALVAREL.Active)(j)
                            Select Case comparisonText
                                Case ">"
                                    If sampleValue > threshold Then isMet = True
                                Case ">="
                                    If sampleValue >= threshold Then isMet = True
                                Case "="
                                    If sampleValue = threshold Then isMet = True
                                Case "<"
                                    If sampleValue < threshold Then isMet = True
                                Case "<="
                                    If sampleValue <= threshold Then isMet = True
                            End Select
                            If isMet Then Exit For
                        Next j
                    Loop While isMet
                    If windowEnd > ALVAREL.Samples - 1 Then Exit Do
                    ' the logic is as follows:
                    ' the condition may be true again for some time or so.
                    ' in the second stage, we search backwards for the last sample within the window
                    ' for which the condition is true.
                    ' if the min length is reached, start_sample and the new end_sample are
                    ' assigned the requested marker numbers to be used in the statistics command.
                    isMet = False
                    ' Because the window that ended the previous loop held no true sample, this
                    ' backward scan runs down to j = idx, so eventEnd below is idx + 3, three
                    ' samples past the first sample of the false window.
                    j = windowEnd
                    Do
                        j -= 1
                        sampleValue = zData(ALVAREL.Active)(j)
                        Select Case comparisonText
                            Case ">"
                                If sampleValue > threshold Then isMet = True
                            Case ">="
                                If sampleValue >= threshold Then isMet = True
                            Case "="
                                If sampleValue = threshold Then isMet = True
                            Case "<"
                                If sampleValue < threshold Then isMet = True
                            Case "<="
                                If sampleValue <= threshold Then isMet = True
                        End Select
                    Loop Until isMet Or j = idx
                    eventEnd = j + 3
                    ' 20100921 hack to avoid duration values to be processed as one additional marker
                    ' extend end sample beyond last true sample to keep track of cases in which
                    ' the condition barely becomes false and then again true
                    If eventEnd > ALVAREL.Samples - 1 Then eventEnd = ALVAREL.Samples - 1
                    ' Two markers are appended, each time keeping ten spare slots: eventStart +
                    ' startCode × 1000000, then eventEnd + endCode × 1000000.
                    ALVAREL.Markers += 1
                    ReDim Preserve Markers(ALVAREL.Markers + 10)
                    idx = eventStart + startCode * 1000000
                    Markers(ALVAREL.Markers - 1) = idx
                    ALVAREL.Markers += 1
                    ReDim Preserve Markers(ALVAREL.Markers + 10)
                    idx = eventEnd + endCode * 1000000
                    Markers(ALVAREL.Markers - 1) = idx
                    ' The next event search begins half a window after eventEnd (integer
                    ' division): eventEnd 50 with a 12-sample window sets idx to 56, and the
                    ' search loop steps once before testing, so 57 is tested first.
                    idx = eventEnd + windowSamples \ 2
                    If idx >= ALVAREL.Samples - 1 Then Exit Do
                    ' prevent sample overflow
                Loop
                ' UpdateInfo is called once after all pairs are stored, not per event.
                FrmSplitALVAREL.UpdateInfo()
                Return True

            Case "line_color", "line_colour"
                Dim lineNumber As Integer
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                lineNumber = GetChannelNumber(words(2))
                If lineNumber < 0 Then
                    lineNumber = GetValue(words(2), 0)
                End If
                If lineNumber < 0 Then
                    Return False
                End If
                ' get line number
                a = words(3)
                idx = GetValue(a, 0)
                Return False

            Case "columntitle", "column_title", "name_column", "column_name"
                Dim newName As String
                Dim columnName As String
                ' Renames a spreadsheet column: with two names the column whose trimmed name
                ' matches the first, ignoring case, takes the second; with one name the current
                ' column is renamed; "<name> to clipboard" hands over to Do_Column_Title.
                a = Trim(words(2))
                newName = Trim(words(3))
                If LCase(newName) = "to" And UBound(words) >= 4 Then
                    If LCase(words(4)) = "clipboard" Then
                        Do_Column_Title(a, "clipboard", -1, 0, 0)
                        Return True
                    End If
                End If
                If a = "" Then Return False
                If newName = "" Then
                    ' A SpreadSheet.Col of -1 or less means no current column, and column 0 is
                    ' renamed instead.
                    If SpreadSheet.Col > -1 Then
                        FrmSplitALVAREL.DGV1.Columns(SpreadSheet.Col).Name = a
                        Return True
                    End If
                    FrmSplitALVAREL.DGV1.Columns(0).Name = a
                    Return True
                End If
                columnName = ""
                ' The first matching column wins; when none matches, nothing is renamed and True
                ' is still returned.
                For idx = 0 To FrmSplitALVAREL.DGV1.ColumnCount - 1
                    columnName = LCase(Trim(FrmSplitALVAREL.DGV1.Columns(idx).Name.ToString))
                    If columnName = LCase(a) Then Exit For
                Next idx
                If columnName = LCase(a) Then FrmSplitALVAREL.DGV1.Columns(idx).Name = newName
                Return True

            Case "write_position_row_col", "write_pos_row_col"
                Dim row, column As Integer
                row = GetValue(words(2), 0)
                ' Row must lie inside the grid and column from 1 upward, so column 0 cannot be
                ' chosen; the values only move SpreadSheet's write position.
                If row < 0 Or row >= FrmSplitALVAREL.DGV1.RowCount Then Return False
                column = GetValue(words(3), 0)
                If column < 1 Or column >= FrmSplitALVAREL.DGV1.ColumnCount Then Return False
                SpreadSheet.Col = column
                SpreadSheet.Row = row
                Return True

            Case "title", "channel_title"
                Dim channel, source As Integer
                Dim zeroChannel As Boolean
                ' Sets the unit text of a channel chosen by name, by "end_channel" or
                ' "last_channel", or by number; "zero_channel" anywhere in the line also sets that
                ' channel's samples to 0.
                If LCase(words(2)) = "end_channel" Or LCase(words(2)) = "last_channel" Then
                    channel = ALVAREL.Channels - 1
                Else
                    channel = GetChannelNumber(words(2))
                    If channel < 0 And IsNumeric(words(2)) Then
                        channel = Val(words(2))
                        ' A number above the last channel is clamped to it, so "assign title 99
                        ' mV" on a four-channel file labels channel 3.
                        If channel > ALVAREL.Channels - 1 Then channel = ALVAREL.Channels - 1
                        If channel < 0 Then Return False
                    End If
                End If 'added 20080302
                If channel < 0 Then Return False
                ' Only words(3) is stored, so a multi-word title keeps its first word.
                a = words(3)
                If words(3) = "" Then Return False
                If words(3) = "=" Then
                    If words(4) = "" Then Return False
                    If Not IsNumeric(words(4)) Then
                        source = GetChannelNumber(words(4))
                        If source < 0 Then
                            ALVAREL.Units(channel) = words(4)
                            ' for unit_name
                            Return True
                        Else
                            For idx = 0 To ALVAREL.Samples - 1
                                zData(channel)(idx) = zData(source)(idx)
                            Next idx
                            Return True
                        End If
                    End If
                End If

                ' zeroes the channel if ZERO_CHANNEL is found in the line
                zeroChannel = False
                ' idx is still 0 on every path reaching this loop, so the scan starts at words(0)
                ' and stops at the first empty word or the last slot.
                While Not (words(idx) = "" Or idx = UBound(words))
                    If LCase(words(idx)) = "zero_channel" Then
                        zeroChannel = True
                        Exit While
                    End If
                    idx += 1
                End While
                If a <> "" Then
                    ' The text is stored in ALVAREL.Units for this channel, and zero_channel also
                    ' clears its samples.
                    ALVAREL.Units(channel) = Trim(a)
                    If zeroChannel Then
                        For idx = 0 To ALVAREL.Samples - 1
                            zData(channel)(idx) = 0
                        Next idx
                    End If
                End If
                Return True

            Case "constant_value", "user_constant_value", "userconstantvalue", "user_constant", "user_variable"
                ' Stores a numeric value in ALVAREL.UserVars for constant slots 1 to 50.
                Dim constantIndex As Integer
                If words(2) = "" Then Return False
                ' Val reads the leading digits, so "7" and "7b" both select slot 7; anything
                ' outside 1 to 50 returns False.
                constantIndex = Val(words(2))
                If constantIndex < 1 Or constantIndex > 50 Then Return False
                If words(3) <> "" Then
                    ' "mean" copies StatsStuff(0).NumValue; a missing value stores 0.
                    If LCase(words(3)) = "mean" Then
                        value = StatsStuff(0).NumValue
                    Else
                        value = GetValue(words(3), 0)
                    End If
                Else
                    value = 0
                End If
                ALVAREL.UserVars(constantIndex) = value
                Return True

            Case "constant_alias", "user_constant_alias", "userconstantalias", "constant_name"
                ' Gives constant slot k a name by rewriting ALVAREL.UserVarNames, which holds one
                ' "kN=name" entry per line.
                Dim constantIndex, aliasIndex, position, lineCount As Integer
                Dim entry As String
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                constantIndex = Val(words(2))
                If constantIndex < 1 Or constantIndex > 50 Then
                    Return False
                End If
                ' An "=" word between slot and name is skipped.
                If words(3) = "=" Then
                    idx = 4
                Else
                    idx = 3
                End If
                a = words(idx) ' assign to temp string
                If a = "" Then
                    Return False
                End If
                If Len(ALVAREL.UserVarNames) > 0 Then
                    Dim aliasLines(100) As String
                    Dim aliases(100) As String
                    ' Split stops at 90 pieces, so any text after the 89th line break stays in the
                    ' last piece.
                    aliasLines = Split(ALVAREL.UserVarNames, vbCrLf, 90)
                    lineCount = UBound(aliasLines)
                    For idx = 0 To lineCount
                        entry = Trim(aliasLines(idx))
                        If entry <> "" Then
                            ' An entry counts only when it starts with k or K and its "=" is at
                            ' position 3 or later. Example: "k12=Temp" has "=" at 4, Mid(entry, 2,
                            ' 3) is "12=", and Val reads 12.
                            position = InStr(entry, "=")
                            ' no blanks allowed in = sign
                            If position > 2 Then
                                If InStr(LCase(entry), "k") = 1 Then
                                    aliasIndex = Val(Mid(entry, 2, position - 1))
                                    If aliasIndex > 0 And aliasIndex <= 50 Then
                                        aliases(aliasIndex) = entry
                                    End If
                                End If
                            End If
                        End If
                    Next idx
                    ' The new name overwrites slot constantIndex; entries with other numbers keep
                    ' their text.
                    aliases(constantIndex) = "k" & Trim(Str(constantIndex)) & "=" & a
                    ' next add to all variables
                    ALVAREL.UserVarNames = ""
                    ' The list is rebuilt in slot order 1 to 50, one CRLF-terminated line each, so
                    ' repeated slots collapse to the last one read and lines that did not parse
                    ' are dropped.
                    For idx = 1 To 50
                        If aliases(idx) <> "" Then ALVAREL.UserVarNames += aliases(idx) & vbCrLf
                    Next idx
                Else
                    ' With no names yet, the list becomes this single entry; the branch then ends
                    ' at the closing Return True.
                    ALVAREL.UserVarNames = "k" & Trim(Str(constantIndex)) & "=" & a & vbCrLf
                End If

            Case "marker"
                ' Every marker created through a recursive "assign marker" line is encoded and
                ' stored here.
                Dim sample, markerCode As Integer
                If words(2) = "" Then
                    idx = 2
                    Return False
                End If
                sample = GetValue(words(2), 0)
                ' A negative sample returns False; one past the last sample is moved onto the last
                ' sample.
                If sample < 0 Then Return False
                ' now sample contains a valid x co-ordinate
                If sample > ALVAREL.Samples - 1 Then sample = ALVAREL.Samples - 1
                ' No markers can be assigned subsequent to last sample
                If words(3) = "=" Then
                    ' An "=" word before the name is skipped.
                    idx = 4
                Else
                    idx = 3
                End If
                If words(idx) = "" Then Return False
                a = Trim(words(idx))
                markerCode = 0
                ' Same name parsing as the selection markers: "n(k)" gives k (up to three digits),
                ' a one- or two-character name its first character's code, any other name 0.
                If Len(a) >= 3 Then
                    If Left(LCase(a), 2) = "n(" Then
                        markerCode = Val(Mid(a, 3, 3))
                    End If
                Else
                    a = Left(a, 1)
                    markerCode = Asc(a)
                End If
                ' Entries start at index 0, so the newest one sits at the count less one.
                ALVAREL.Markers += 1
                ReDim Preserve Markers(ALVAREL.Markers + 10)
                ' Include capacity to modify last 10 markers
                ' Markers are encoded XXXYYYZZZ
                idx = sample + markerCode * 1000000
                ' Example: "assign marker 1234 X" stores 1234 + 88 × 1000000 = 88001234;
                ' FrmSplitALVAREL.UpdateInfo is then called and the branch returns True at the
                ' end.
                Markers(ALVAREL.Markers - 1) = idx
                FrmSplitALVAREL.UpdateInfo()

            Case Else
                ' An unknown keyword returns False.
                Return False
        End Select
        ' The daemon, string, constant_alias, marker and other branches without their own Return
        ' finish here with True.
        Return True
    End Function

End Module
