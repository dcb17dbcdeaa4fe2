' Expands and evaluates macro text and reads the current sample data. Macro text comes from the
' shared MacroCollection string via ExtractMacroFromCollection. ReplaceCalls uses it to inline
' every call_sub line with the body of its labelled subroutine, then drops the trailing subroutine
' definitions. Get_EndIf and Get_Boolean_Macro_String count if/end if nesting to find block edges.
' The marker checks and GetSampleFromTime work on sample indexes bounded by ALVAREL.Samples.
' GetGeneralResult maps user variable names to K-numbered names before Expression and zEval
' evaluate the text, and GRoundOff formats a result to the precision a step size implies.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module Module1

    Public Function ReplaceCalls(ByVal e As String, Optional ByVal MacroNumber As Integer = 0) As String
        Dim Offset As Integer
        Dim SubLabel As String
        Dim SubText As String
        Dim SubStartTag As Integer
        Dim SubStartText As Integer
        Dim SubEndTag As Integer
        Dim MacroTrim As String
        Dim CallEnd As Integer

        ' The case-insensitive pre-check returns the text untouched when it has no call at all, so
        ' the shared collection is only read when needed.
        If InStr(LCase(e), "call_sub", CompareMethod.Binary) < 1 Then Return e
        ' A MacroNumber of 0 means the macro that is currently running.
        If MacroNumber = 0 Then MacroNumber = Macro.ThisMacro
        MacroTrim = ExtractMacroFromCollection(MacroNumber)

        ' The added line break guarantees that even a call on the last line has a following
        ' vbCrLf, which the label extraction below relies on.
        e = e & vbCrLf
        Do
            Offset = 0
            Do
                ' The inner loop picks the next usable "call_sub " match. A match within 14
                ' characters after a line break is skipped when an apostrophe precedes it on that
                ' line, so commented-out calls stay in place. All other matches are taken. A match
                ' at position 1 fits neither branch, so the search moves on past it.
                Offset = InStr(Offset + 1, LCase(e), "call_sub ")
                If Offset > 1 Then
                    SubStartTag = InStrRev(e, vbCrLf, Offset, CompareMethod.Binary)
                    If Offset - SubStartTag < 15 And Offset - SubStartTag > 0 Then
                        Dim SubCommapart As String = Mid(e, SubStartTag + 1, Offset - SubStartTag - 1)
                        If InStr(SubCommapart, "'", CompareMethod.Binary) < 1 Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                End If
            Loop While Offset >= 1  'Repeat if "Call_sub" was repeated later on the line, and was not found

            ' Offset is 0 only when no further usable call exists, which ends the expansion.
            If Offset < 1 Then Exit Do

            ' The call runs from Offset to the next line break. Because of the appended vbCrLf
            ' this search finds one whenever the call is on the final line.
            SubStartTag = InStr(Offset + 1, e, vbCrLf, CompareMethod.Binary)
            If SubStartTag < Offset + 8 Then
                'There was no parameter for Call_sub.
                Macro.Cancel = True
                ALVAREL.ErrorString = "Subroutine error. Cannot continue."
                Return "" 'CANCELS MACRO!
            End If
            CallEnd = SubStartTag
            ' The label starts 8 characters in, just after "call_sub", and runs to the line break,
            ' then is trimmed. For example, "call_sub 3" followed by a line break at Offset 1
            ' gives Mid(e, 9, 2) = " 3", which becomes "3".
            SubLabel = Trim(Mid(e, Offset + 8, SubStartTag - (Offset + 8)))
            ' The label must appear as "sub <label>:" in the macro text. Every failure below sets
            ' Macro.Cancel and returns an empty string, so callers treat an empty result as a
            ' cancelled macro.
            SubStartTag = InStr(LCase(MacroTrim), "sub " & LCase(SubLabel) & ":", CompareMethod.Binary)
            If SubStartTag < 1 Then
                Macro.Cancel = True
                ALVAREL.ErrorString = "Subroutine labeled sub " & SubLabel & ": not found in macro" & Str(MacroNumber) & ". Cannot continue."
                MsgBox(ALVAREL.ErrorString)
                Return "" 'CANCELS MACRO!
            End If

            ' The body starts just after the first colon that follows the "sub" tag.
            SubStartText = InStr(SubStartTag, MacroTrim, ":", CompareMethod.Binary) + 1
            ' The four end spellings are tried in this fixed order, and the first spelling found
            ' anywhere after the body start wins, not the nearest one.
            SubEndTag = InStr(SubStartText, LCase(MacroTrim), "endsub", CompareMethod.Binary)
            If SubEndTag < SubStartText Then SubEndTag = InStr(SubStartText, LCase(MacroTrim), "end sub", CompareMethod.Binary)
            If SubEndTag < SubStartText Then SubEndTag = InStr(SubStartText, LCase(MacroTrim), "end call", CompareMethod.Binary)
            If SubEndTag < SubStartText Then SubEndTag = InStr(SubStartText, LCase(MacroTrim), "endcall", CompareMethod.Binary)
            If SubEndTag < SubStartText Then
                Macro.Cancel = True
                ALVAREL.ErrorString = "Subroutine " & SubLabel & " end marker ('end sub') not found. Cannot continue."
                MsgBox(ALVAREL.ErrorString)
                Return "" 'CANCELS MACRO!
            End If
            ' The end marker itself is excluded, so only the statements between the colon and the
            ' marker are inserted.
            SubText = Mid(MacroTrim, SubStartText, SubEndTag - SubStartText)
            ' This call, up to its line break, is replaced. The outer loop then
            ' searches again, so calls inside the inserted body are expanded on later passes.
            e = Left(e, Offset - 1) & SubText & Mid(e, CallEnd)
        Loop

        ' Once every call is expanded, a line starting with "sub " marks where subroutine
        ' definitions begin. If its colon lies within 20 characters, everything from that line on
        ' is removed.
        SubStartText = InStr(LCase(e), vbCrLf & "sub ", CompareMethod.Binary)
        If SubStartText > 0 Then
            SubEndTag = InStr(SubStartText, e, ":", CompareMethod.Binary)
            If SubStartText > 1 And SubEndTag - SubStartText < 20 Then 'Has to be the first statement in the macro.
                ' Keeping SubStartText + 1 characters keeps the vbCrLf pair before the first "sub
                ' " line. The closing tag appended next uses Macro.ThisMacro even when another
                ' MacroNumber was passed.
                e = Mid(e, 1, SubStartText + 1)
                e = e & vbCrLf & "[/macro" & Str(Macro.ThisMacro) & "]"
            End If
        End If

        Return e

    End Function
    Public Function ExtractMacroFromCollection(ByVal MacroNumber As Integer, Optional ByVal Silent As Boolean = False) As String
        'COMPACT MACRO:

        Dim StartTag As String
        Dim EndTag As String
        Dim StartF As Integer
        Dim EndF As Integer
        Dim MacroText As String


        ' A blank collection returns an empty string without any message, even when Silent is
        ' False.
        If Trim(MacroCollection) = "" Then Return ""

        ' Str gives a leading space for non-negative numbers, so macro 3 is looked up as "[macro
        ' 3]" and closed by "[/macro 3]". The search runs on a lowercased copy, so tag case in the
        ' collection does not matter.
        StartTag = "[macro" & Str(MacroNumber) & "]"
        EndTag = "[/macro" & Str(MacroNumber) & "]"
        StartF = InStr(LCase(MacroCollection), StartTag, CompareMethod.Binary)
        If StartF < 1 Then
            If Not Silent Then MsgBox("Macro" & Str(MacroNumber) & " not found.", MsgBoxStyle.Critical)
            Return ""
        End If

        EndF = InStr(LCase(MacroCollection), EndTag, CompareMethod.Binary) 'End-tag itself included in the macro
        ' An end tag that is missing (0) or lies before the start tag is not used. The macro is
        ' then cut off just before the next "[" after its start tag.
        If EndF < StartF Then
            EndF = InStr(StartF + 1, MacroCollection, "[", CompareMethod.Binary)
            If EndF > StartF Then
                EndF = EndF - 1
            Else
                'No offending end command:
                MacroCollection = MacroCollection & EndTag & vbCrLf
                EndF = InStr(StartF + 1, MacroCollection, EndTag, CompareMethod.Binary)
                EndF = EndF + Len(EndTag) + 2
            End If
        Else
            ' Adding Len(EndTag) + 2 makes the extracted text run through the end tag and the two
            ' characters after it, normally its vbCrLf.
            EndF = EndF + Len(EndTag) + 2
        End If
        MacroText = Mid(MacroCollection, StartF, EndF - StartF)

        'Total trim of characters/tabs/spaces: 
        Dim z As Integer
        ' Tabs become spaces in place. Trim then strips spaces only from both ends of the whole
        ' text.
        For z = 1 To Len(MacroText)
            If Mid(MacroText, z, 1) = vbTab Then Mid(MacroText, z, 1) = " "
        Next
        Return Trim(MacroText)

    End Function

    Public Function GetSampleFromTime(ByVal StartAt As Integer, ByVal TimeString As String) As Integer
        'TimeString must be in the time format of the spreadsheet, 'hh:mm:ss xx', where xx=AM/PM

        Dim StartDateTime As Date
        Dim StartDateTimeText As String
        Dim StartTimeText As String
        Dim StartDateText As String
        Dim TargetDateTimeText As String
        Dim TargetDateText As String


        ' The start of the span is read from the sample at StartAt in three forms: full date-time
        ' (5), time alone (2) and date alone (6).
        StartDateTimeText = GetSampleDateAndTime(StartAt, 5, vbTab)
        StartTimeText = GetSampleDateAndTime(StartAt, 2, vbTab) 'This allows times without dates
        StartDateText = GetSampleDateAndTime(StartAt, 6, vbTab)
        ' A target time earlier than the start time is taken to be on the day after StartDateText.
        If GetSecondsFromTime(TimeString) < GetSecondsFromTime(StartTimeText) Then 'Assume rollover at midnight
            ' Example: start 23:59:50 and target 00:00:10 compare as earlier, so the target date
            ' becomes the next day and the span is 20 seconds rather than almost a whole day back.
            TargetDateText = Format(DateAdd("d", 1, StartDateText), "yyyy/MM/dd")
        Else
            TargetDateText = StartDateText
        End If
        TargetDateTimeText = TimeString & " " & TargetDateText
        StartDateTime = CDate(StartDateTimeText)
        Dim TargetDateTime As Date = CDate(TargetDateTimeText)
        Dim Offset As Double = DateDiff("s", StartDateTime, TargetDateTime)
        ' The second count is divided by the sample interval and rounded with CInt, which rounds
        ' halves to even. With SInt 2 and an offset of 20 seconds, the result is 10 samples after
        ' StartAt.
        Dim Temp As Integer = CInt(Offset / ALVAREL.SInt)
        ' A result past the last sample index (Samples - 1) is reported as -1.
        If StartAt + Temp <= ALVAREL.Samples - 1 Then
            Return StartAt + Temp
        Else
            Return -1
        End If
    End Function


    Public Function Exists_Marker(ByVal MyMarker As String, Optional ByVal Ignore_Case As Boolean = False, Optional ByVal ScanFromEndSelect As Boolean = False) As Boolean
        Dim DecodeMarker As String
        Dim S As Integer
        Dim MK As Integer
        Dim MT As Integer
        Dim CurrentMarkerNum As Integer
        DecodeMarker = MyMarker
        If Len(DecodeMarker) < 1 Then Return False

        'Decode polymorph marker IF necessary
        If Len(DecodeMarker) > 2 Then
            ' A marker may also be given as "n(" followed by a character code. Val reads up to
            ' three characters after "n(", stopping at the first non-digit, so "n(65)" decodes to
            ' Chr(65). Codes outside 0..MyDarkRed fail at once.
            If LCase(Left(DecodeMarker, 2)) = "n(" Then
                MK = Val(Mid(DecodeMarker, 3, 3))
                If MK < 0 Or MK > MyDarkRed Then
                    Return False
                End If
                DecodeMarker = Chr(MK)
            End If
        End If

        ' After decoding, the marker must be exactly one character no higher than MyDarkRed.
        If Len(DecodeMarker) <> 1 Then Return False
        If Asc(DecodeMarker) > MyDarkRed Then Return False

        If Ignore_Case Then DecodeMarker = LCase(DecodeMarker)
        Dim CurrentMarker As String

        ' The scan covers every marker from sample 0, or only those after the selection end when
        ' ScanFromEndSelect is set.
        If ScanFromEndSelect Then
            S = zCursor.ToSample + 1
        Else
            S = 0
        End If
        CurrentMarker = ""
        For MK = 0 To UBound(Markers)
            ' Each Markers entry packs two values: the remainder modulo 1,000,000 is the sample
            ' index, and the quotient is the character code. For example, 65000123 is code 65 at
            ' sample 123.
            MT = Markers(MK) Mod 1000000
            CurrentMarkerNum = Markers(MK) \ 1000000
            If MT >= S Then
                If MT <= ALVAREL.Samples - 1 Then
                    If CurrentMarkerNum >= 0 Then
                        If CurrentMarkerNum <= MyDarkRed Then
                            CurrentMarker = Chr(CurrentMarkerNum)
                            If Ignore_Case Then CurrentMarker = LCase(CurrentMarker)
                            If DecodeMarker = CurrentMarker Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' CurrentMarker keeps the last character examined. It equals the wanted marker only if the
        ' loop exited on a match, so a full scan without a match returns False.
        Return DecodeMarker = CurrentMarker
    End Function
    Public Function Get_EndIf(ByVal StartAt As Integer, ByRef Macroz() As String) As Integer
        'Find the next Else or ENDIF statement in macro, scanning from Start
        'Will always skip to the next LEVEL 0 tag, no matter "if (...) & if" or "If(...) & Else (..."

        Dim TestLine As String
        Dim n As Integer
        Dim LL As Integer

        ' The level starts at 1 for the If that opened the block. Lines starting with "if " raise
        ' it, and only "end if" or "endif" lines lower it. The returned index is the line that
        ' brings it to 0. Example: from StartAt, the lines "if x", "end if", "end if" give levels
        ' 2, 1, 0, so the third line's index is returned.
        LL = 1 '(Level)
        For n = StartAt To UBound(Macroz)
            TestLine = Trim(LCase(Macroz(n)))

            If Mid(TestLine, 1, 3) = "if " Then LL = LL + 1 'Nested If statements should be skipped
            If TestLine = "end if" Or TestLine = "endif" Then LL = LL - 1

            If LL < 1 Then Exit For
        Next
        If LL = 0 Then Return n
        ' If the lines run out first, or StartAt is past the last line, LL stays above 0 and -1 is
        ' returned.
        Return -1
    End Function
    Public Function MatchColumnTitle(ByVal LookFor As String) As Integer

        Dim IsOK As Boolean = False
        Dim IT As String
        Dim Ilook As String
        Dim Qq As Integer

        ' The requested title is trimmed and lowercased, but grid titles are only lowercased, so a
        ' title with surrounding spaces never matches.
        Ilook = Trim(LCase(LookFor))
        If Ilook = "" Then Return -1

        IT = ""
        For Qq = 0 To FrmSplitALVAREL.dgv1.ColumnCount - 1
            IT = LCase(Spread_GetTitle(Qq))
            ' The scan stops at the first empty title, so columns after a blank title are never
            ' searched and give -1.
            If IT = "" Then Exit For
            If IT = Ilook Then
                IsOK = True
                Exit For
            End If
        Next
        If IsOK Then
            Return Qq
        Else
            Return -1
        End If

    End Function

    Public Function Exists_Marker_Pair(ByVal MyMarker1 As String, ByVal MyMarker2 As String, Optional ByVal Ignore_Case As Boolean = False, Optional ByVal ScanFromEndSelect As Boolean = False) As Boolean
        Dim DecodeMarker1 As String
        Dim DecodeMarker2 As String
        Dim S As Integer
        Dim MK As Integer
        Dim MT As Integer
        Dim CurrentMarkerNum As Integer
        DecodeMarker1 = MyMarker1
        DecodeMarker2 = MyMarker2
        If Len(DecodeMarker1) < 1 Or Len(DecodeMarker2) < 1 Then Return False

        'Decode polymorph marker IF necessary
        If Len(DecodeMarker1) > 2 Then
            If LCase(Left(DecodeMarker1, 2)) = "n(" Then
                MK = Val(Mid(DecodeMarker1, 3, 3))
                If MK < 0 Or MK > MyDarkRed Then
                    Return False
                End If
                DecodeMarker1 = Chr(MK)
            End If
        End If
        If Len(DecodeMarker2) > 2 Then
            If LCase(Left(DecodeMarker2, 2)) = "n(" Then
                MK = Val(Mid(DecodeMarker2, 3, 3))
                If MK < 0 Or MK > MyDarkRed Then
                    Return False
                End If
                DecodeMarker2 = Chr(MK)
            End If
        End If


        If Len(DecodeMarker1) <> 1 Or Len(DecodeMarker2) <> 1 Then Return False
        If Asc(DecodeMarker1) > MyDarkRed Or Asc(DecodeMarker2) > MyDarkRed Then Return False
        If Ignore_Case Then
            DecodeMarker1 = LCase(DecodeMarker1)
            DecodeMarker2 = LCase(DecodeMarker2)
        End If

        Dim CurrentMarker As String
        If ScanFromEndSelect Then
            S = zCursor.ToSample + 1
        Else
            S = 0
        End If
        Dim Seen1 As Boolean = False
        Dim Seen2 As Boolean = False
        Dim Index1 As Integer = -1
        Dim Index2 As Integer = -1

        CurrentMarker = ""
        ' The same range and decoding rules as Exists_Marker apply, but the scan only needs both
        ' markers somewhere in range, in any order. When the same marker is given twice, its first
        ' hit sets Seen1 and any later hit sets Seen2, so it must occur at least twice.
        For MK = 0 To UBound(Markers)
            MT = Markers(MK) Mod 1000000
            CurrentMarkerNum = Markers(MK) \ 1000000
            If MT >= S Then
                If MT <= ALVAREL.Samples - 1 Then
                    If CurrentMarkerNum >= 0 Then
                        If CurrentMarkerNum <= MyDarkRed Then
                            CurrentMarker = Chr(CurrentMarkerNum)
                            If Ignore_Case Then CurrentMarker = LCase(CurrentMarker)
                            If DecodeMarker1 = DecodeMarker2 Then
                                'Same marker. Need two occurences per sweep.
                                If DecodeMarker1 = CurrentMarker Then
                                    If Not Seen1 Then
                                        Seen1 = True
                                    Else
                                        Seen2 = True
                                    End If
                                End If
                            Else
                                If DecodeMarker1 = CurrentMarker Then
                                    Seen1 = True
                                End If
                                If DecodeMarker2 = CurrentMarker Then
                                    Seen2 = True
                                End If
                            End If

                            If Seen1 And Seen2 Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Return Seen1 And Seen2
    End Function

    Public Function IsAnExpression(ByVal e As String) As Boolean
        Dim Q As Integer
        Dim S As String
        ' The text counts as an expression as soon as any character is one of * / - + ^ or "(". A
        ' leading minus alone, as in "-5", is enough. An empty string returns False.
        For Q = 1 To Len(e)
            S = Mid(e, Q, 1)
            If S <> "*" Then
                If S <> "/" Then
                    If S <> "-" Then
                        If S <> "+" Then
                            If S <> "^" Then
                                If S <> "(" Then
                                    'not an expression
                                Else
                                    Return True
                                End If
                            Else
                                Return True
                            End If
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Next
        Return False
    End Function
    Public Function GetGeneralResult(ByVal MyGenString As String) As Single
        Dim MyString As String
        Dim TVN As String
        Dim Q As Integer
        Dim QQ As Integer
        Dim Q1 As Integer
        Dim Result As Single
        Dim ReplacementString As String
        Dim ReplacementIstr As String
        Dim TestCommand As String
        Dim VariableValuesAreOK As Boolean
        Dim VNames(,) As String
        Dim CommandText As String
        Dim TC As String
        Dim CmdRec As String
        Dim IsOK As Boolean
        Dim TempMacString As String

        ' Everything is uppercased, so variable names match regardless of case.
        MyString = Trim(UCase(MyGenString))

        TVN = UCase(Trim(ALVAREL.UserVarNames))
        If Len(TVN) > 0 Then
            ReDim VNames(50, 2)
            TVN = TVN & vbCrLf
            Dim SN() As String
            ' UserVarNames holds lines such as K3="Back pressure". Each line needs an "=" after at
            ' least two characters and a leading K. The number before "=" (Val stops at "=") must
            ' be 1 to 50 and selects the slot. Row 0 of VNames is never used.
            SN = Split(TVN, vbCrLf, 90)
            For Q = 0 To UBound(SN)
                TVN = Trim(SN(Q))
                If TVN <> "" Then
                    Q1 = InStr(TVN, "=")
                    If Q1 > 2 Then
                        If InStr(LCase(TVN), "k") = 1 Then
                            QQ = Val(Mid(TVN, 2, Q1 - 1))
                            If QQ > 0 And QQ <= 50 Then
                                VNames(QQ, 2) = Str(QQ)
                                CommandText = ""
                                If Q1 < Len(TVN) Then
                                    ' At most 16 characters after "=" are taken, quotes included.
                                    ' Quotes are then dropped and spaces become underscores, so
                                    ' K3="Back pressure" stores BACK_PRESSURE in slot 3 with " 3"
                                    ' as its number. Expressions must therefore write the name
                                    ' with underscores.
                                    TVN = Trim(Mid(TVN, Q1 + 1, 16))
                                    For Q1 = 1 To Len(TVN)
                                        TC = Mid(TVN, Q1, 1)
                                        If TC <> ControlChars.Quote Then
                                            If TC = " " Then TC = "_"
                                            CommandText = CommandText & TC
                                        End If
                                    Next
                                    VNames(QQ, 1) = UCase(CommandText)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            'Sort so longest names are tested for first, such as 'BACKPRESSURE', 'AIR', instead of replacing A with K2
            For Q = 1 To 49
                ' This exchange sort orders slots 1 to 50 by descending name length and swaps name
                ' and number together. Empty slots sink to the end.
                For Q1 = Q + 1 To 50
                    If Len(VNames(Q, 1)) < Len(VNames(Q1, 1)) Then
                        CommandText = VNames(Q, 1) : CmdRec = VNames(Q, 2)
                        VNames(Q, 1) = VNames(Q1, 1) : VNames(Q, 2) = VNames(Q1, 2)
                        VNames(Q1, 1) = CommandText : VNames(Q1, 2) = CmdRec
                    End If
                Next Q1
            Next Q

            For Q = 1 To 50
                TestCommand = VNames(Q, 1)
                If TestCommand <> "" Then
                    QQ = 0
                    Do
                        QQ = QQ + 1
                        ' QQ is advanced one past the previous hit before each search, so a
                        ' replacement is never rescanned at its own start. A name already spelled
                        ' as its own "K<n>" is left alone.
                        If QQ <= Len(MyString) Then QQ = InStr(QQ, MyString, TestCommand, CompareMethod.Binary) Else QQ = 0
                        If QQ > 0 Then 'Ignores variable names embedded within other variable names
                            If TestCommand <> "K" & Trim(VNames(Q, 2)) Then
                                IsOK = True 'false if should not be replaced
                                ' A hit is replaced only when the characters on both sides are
                                ' operators, "=", "<", ">", a space, a matching parenthesis, or
                                ' the string edge. For example, AIR in "AIR*2" becomes "K2*2", but
                                ' the AIR inside "HAIR*2" is left alone.
                                If QQ > 1 Then
                                    TC = Mid(MyString, QQ - 1, 1)
                                    If InStr("^*/\+-=><( ", TC, CompareMethod.Binary) < 1 Then IsOK = False
                                End If
                                If QQ <= Len(MyString) - Len(TestCommand) Then
                                    TC = Mid(MyString, QQ + Len(TestCommand), 1)
                                    If InStr("^*/\+-=><) ", TC, CompareMethod.Binary) < 1 Then IsOK = False
                                End If
                                If IsOK = True Then
                                    If QQ > 1 Then
                                        CmdRec = Left(MyString, QQ - 1)
                                    Else
                                        CmdRec = ""
                                    End If
                                    CmdRec = CmdRec & "K" & Trim(VNames(Q, 2))
                                    Q1 = Len(TestCommand)
                                    If QQ + Q1 <= Len(MyString) Then CmdRec = CmdRec & Mid(MyString, QQ + Q1, Len(MyString))
                                    MyString = CmdRec
                                End If
                            End If
                        End If
                    Loop While QQ >= 1
                End If
            Next Q


        End If

        Dim TValues(100) As Single
        Dim TSamps As Integer

        ' The rewritten text is prepared by Expression together with TSamps and TValues. An empty
        ' MyString afterwards is treated as a parse failure.
        Expression(MyString, TSamps, TValues)
        If MyString = "" Then
            ALVAREL.ErrorString = "Transformation could not be parsed."
            Return Missing
        End If

        ' zEval reports success and leaves the value in Result. On failure, ErrorString is set and
        ' the Missing value is returned.
        VariableValuesAreOK = zEval(MyString, TSamps, TValues, Result, 0)
        If VariableValuesAreOK = False Then
            'No valid entry:
            ALVAREL.ErrorString = "Transformation could not be parsed."
            Return Missing
        End If

        Return Result
    End Function

    Public Function Get_Boolean_Macro_String(ByVal BoolVal As Boolean, ByVal MacroString As String) As String
        Dim SR As String
        Dim Q As Integer
        Dim Q1 As Integer
        Dim Macz() As String
        Dim TestLine As String
        Dim LL As Integer

        'Gets the True or the Else/Not part of a macro string.

        Q = InStr(LCase(MacroString), "else", CompareMethod.Binary)
        ' When "else" appears nowhere, even as part of a word, the whole string is the True part
        ' and the False part is empty.
        If Q < 1 Then If BoolVal Then Return MacroString Else Return ""

        Macz = Split(MacroString, vbCrLf, -1, CompareMethod.Binary)
        Dim ElseFound As Boolean = False
        LL = 0 '(Level)
        For Q = 0 To UBound(Macz)
            TestLine = Trim(LCase(Macz(Q)))

            ' Only an exact "else" line at nesting level 0 splits the text. Else lines inside
            ' nested if/end if blocks stay with their block.
            If Mid(TestLine, 1, 3) = "if " Then LL = LL + 1 'Nested If statements should be skipped
            If TestLine = "end if" Or TestLine = "endif" Then LL = LL - 1
            If TestLine = "else" And LL = 0 Then ElseFound = True : Exit For
        Next
        Dim TR As String
        Dim FR As String
        TR = "" : FR = ""
        ' Lines before the split form the True part and lines after it the False part, each
        ' rejoined with a trailing vbCrLf. If "else" occurs only inside other words, the False
        ' part stays empty.
        If ElseFound Then
            'Find True part and False part of macro:
            For Q1 = 0 To Q - 1
                TR = TR & Macz(Q1) & vbCrLf
            Next
            For Q1 = Q + 1 To UBound(Macz)
                FR = FR & Macz(Q1) & vbCrLf
            Next
        Else
            For Q1 = 0 To UBound(Macz)
                TR = TR & Macz(Q1) & vbCrLf
            Next
        End If
        If BoolVal Then
            SR = TR
        Else
            SR = FR
        End If
        Return SR
    End Function

    Public Function GRoundOff(ByVal nn As Single, ByVal StepSize As Single) As String
        Dim TN As String
        Dim QQ As Integer
        ' Missing values are shown as a single dot.
        If nn = Missing Then Return "."
        StepSize = Abs(StepSize)
        If StepSize < 1 Then
            'Experiment with this value. Here it takes two decimals for Stepsize 0.1, three decimals for 0.01, etc..
            QQ = CInt(Log(StepSize) / Log(10)) 'Base 10 LOG
            ' The number of decimals is one more than the step's power of ten, capped at 5. For a
            ' step of 0.1, CInt(log10) is -1, giving 2 decimals, and 0.01 gives 3. For 0.25, log10
            ' is about -0.6, which rounds to -1, giving 2 decimals.
            QQ = Abs(QQ) + 1
            If QQ > 5 Then QQ = 5
            TN = Format$(Round(nn, QQ), "")
        Else
            ' Steps of 1 or more give whole numbers. Adding 0.001 pushes exact halves up before
            ' CInt's round-to-even, so 2.5 becomes 3 instead of 2.
            nn = CInt(nn + 0.001)
            TN = Format$(Round(nn, 1), "")
        End If
        ' A missing leading zero is restored, so "-.5" becomes "-0.5" and ".5" becomes "0.5".
        If Left(TN, 2) = "-." Then TN = "-0." & Mid(TN, 3, Len(TN))
        If Left(TN, 1) = "." Then TN = "0" & TN
        Return TN
    End Function


End Module
