' Two macro commands that edit the loaded recording held in zData and the ALVAREL fields. Each
' takes the raw command text, turns tabs, " = " and double spaces into single spaces, splits it
' into tokens, and reads its keywords from index 1 onward. Interpret_Mask_Counter rewrites one
' counter channel so that the counts it gains while a condition on a second channel holds are
' taken out, then fills every sample left unset. Interpret_Delete picks an action from its first
' keyword: it clears markers, macro strings, the clipboard, a spreadsheet or an XML file, or it
' removes channels or a sample range while keeping the channel count, markers, cursor and active
' and target channels in step.
Option Strict Off
Option Explicit On

Partial Public Module Module1


        ''' <summary>
        ''' Expects "counter_channel NAME" and "mask_if" (or "mask_channel") followed by a channel,
        ''' an operator and a value; it returns False with ALVAREL.ErrorString set when either
        ''' channel or the mask details are missing, and otherwise True after the counter channel
        ''' has been rewritten in place.
        ''' </summary>
        Public Function Interpret_Mask_Counter(ByVal a As String) As Boolean
            a = Replace(a, vbTab, " ")
            a = Replace(a, " = ", " ")
            a = Replace(a, "  ", " ")
            Dim ss() As String = Split(a, " ")
            Dim u As Integer = UBound(ss)
            ' Raises the upper bound to twice its value, so the look-ahead reads after a keyword
            ' find Nothing instead of going out of range, as long as the doubled bound reaches
            ' them.
            ReDim Preserve ss(u * 2)

            Dim i As Integer
            Dim x As Single
            Dim last_value As Single

            Dim counter As String
            Dim ch As Integer

            Dim T As Single

            Dim mc As Integer

            Dim mask_channel_string As String
            Dim mask_operator As String

            Dim mask_value As Single

            Dim mask As Boolean

            Dim c2 As Single

            Dim xmask() As Single
            Dim m As Integer
            Dim bsample As Integer
            Dim n2 As Integer

            Dim _from As Integer = -1
            Dim _to As Integer = -1

            If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
                _from = zCursor.FromSample
                _to = zCursor.ToSample
            Else
                _from = GetStringParameterInteger(a, "from")
                _to = GetStringParameterInteger(a, "to")
            End If
            If _from < 0 Then _from = 0
            If _to < 0 Or _to >= ALVAREL.Samples Then _to = ALVAREL.Samples - 1

            mask_channel_string = ""
            mask_operator = ""
            mask_value = Missing
            counter = ""

            ' Each keyword consumes the tokens after it by advancing i, so the For loop resumes
            ' after the last value it consumed; a keyword given twice keeps its last values.
            For i = 1 To u
                Select Case ss(i)
                    Case "counter_channel"
                        i = i + 1 : counter = ss(i)

                    Case "mask_if", "mask_channel"
                        i = i + 1 : mask_channel_string = ss(i)
                        i = i + 1 : mask_operator = ss(i)
                        i = i + 1 : mask_value = GetValue(ss(i), 0)
                End Select
            Next i

            ch = GetChannelNumber(counter)
            mc = GetChannelNumber(mask_channel_string)

            ' GetChannelNumber is treated as giving a negative result for an unknown name;
            ' mask_value still equal to the Missing sentinel means no value was parsed.
            If ch < 0 Or mc < 0 Then
                ALVAREL.ErrorString = "Counter Or mask channel Not found" : Return False
            ElseIf mask_operator = "" Or mask_value = Missing Then
                ALVAREL.ErrorString = "Mask information Not found" : Return False
            End If

            ' -1003 marks a sample whose result is not yet known; the fill passes below replace
            ' every such entry.
            ReDim xmask(ALVAREL.Samples - 1)
            For i = 0 To ALVAREL.Samples - 1
                xmask(i) = -1003
            Next
            ' The undo snapshot is taken before any zData write, so the whole rewrite can be
            ' undone as one step.
            MakeUndo()

            ' T is the running total of counts dropped during masked stretches; each output sample
            ' is its raw counter value minus T.
            T = 0
            i = -1
            Do
                i = i + 1 : If i > ALVAREL.Samples - 1 Then Exit Do
                x = zData(ch)(i)
                mask = False
                ' Equality uses a tolerance of 0.000001 for Single values; with an unrecognized
                ' operator mask stays False, T stays 0 and the channel keeps its values.
                Select Case mask_operator
                    Case "=", "=="
                        mask = Math.Abs(zData(mc)(i) - mask_value) < 0.000001
                    Case ">"
                        mask = zData(mc)(i) > mask_value
                    Case "<"
                        mask = zData(mc)(i) < mask_value
                    Case ">="
                        mask = zData(mc)(i) >= mask_value
                    Case "<="
                        mask = zData(mc)(i) <= mask_value
                    Case "<>", "!="
                        mask = zData(mc)(i) <> mask_value
                End Select
                If Not mask Then
                    xmask(i) = x - T
                    last_value = xmask(i)
                Else
                    ' Walks forward while the condition holds; on exit bsample is the last masked
                    ' index and i is the first unmasked one, or one past the end.
                    Do
                        bsample = i
                        i = i + 1 : If i > ALVAREL.Samples - 1 Then Exit Do
                        mask = False
                        Select Case mask_operator
                            Case "=", "=="
                                mask = Math.Abs(zData(mc)(i) - mask_value) < 0.000001
                            Case ">"
                                mask = zData(mc)(i) > mask_value
                            Case "<"
                                mask = zData(mc)(i) < mask_value
                            Case ">="
                                mask = zData(mc)(i) >= mask_value
                            Case "<="
                                mask = zData(mc)(i) <= mask_value
                            Case "<>", "!="
                                mask = zData(mc)(i) <> mask_value
                        End Select
                    Loop While mask
                    ' Example with counter 10,11,12,20,21,22 masked at indices 2 and 3: x=12,
                    ' xmask(3..4)=12, T becomes 21-12=9, index 5 gets 22-9=13, and index 2 is
                    ' later filled with 11, giving 10,11,11,12,12,13.
                    If i < ALVAREL.Samples - 1 Then
                        For n2 = bsample To (i)
                            xmask(n2) = x - T
                        Next
                        T = T + (zData(ch)(i) - x)
                        bsample = 0 'the loop fills every later sample, so no tail is left
                    Else
                        ' The mask held up to the last sample, so the rest is filled after the
                        ' loop from last_value.
                        Exit Do
                    End If

                End If
            Loop

            'si fanno i restanti
            If bsample > 0 And bsample < ALVAREL.Samples - 1 Then
                ' Reached when the run ended at the second-to-last sample, which leaves bsample at
                ' Samples-2 and fills the last two samples with the last unmasked result.
                For n2 = bsample To ALVAREL.Samples - 1
                    xmask(n2) = last_value
                Next
            End If

            c2 = 0
            ' This finds the first set value and, when it lies after sample 0, copies it over every
            ' sample up to that index.
            For i = 0 To ALVAREL.Samples - 1
                If xmask(i) <> -1003 Then
                    If i > 0 Then
                        c2 = xmask(i)
                        For m = 0 To i
                            xmask(m) = c2
                        Next
                    End If
                    Exit For
                End If
            Next
            ' i at or past the last sample means no set value was found before the last sample, and
            ' the counter channel is set to all zeros.
            If i >= ALVAREL.Samples - 1 Then
                For i = 0 To ALVAREL.Samples - 1
                    zData(ch)(i) = 0
                Next
                Erase xmask
                Return True
            End If

            ' Forward fill: each -1003 entry takes the nearest set value before it, held in c2.
            Do
                bsample = i
                c2 = xmask(i)
                i = i + 1 : If i >= ALVAREL.Samples Then Exit Do
                If xmask(i) = -1003 Then
                    Do
                        xmask(i) = c2
                        i = i + 1 : If i >= ALVAREL.Samples Then Exit Do
                    Loop Until xmask(i) <> -1003
                    If i >= ALVAREL.Samples Then Exit Do
                End If
            Loop

            ' Ensures the last sample holds the carried value even if the fill loop stopped before
            ' writing it.
            If xmask(ALVAREL.Samples - 1) = -1003 Then
                xmask(ALVAREL.Samples - 1) = c2
            End If

            ' Only the counter channel is overwritten; the mask channel and all other channels
            ' keep their data.
            For i = 0 To ALVAREL.Samples - 1
                zData(ch)(i) = xmask(i)
            Next
            Erase xmask

            Return True
        End Function

        ''' <summary>
        ''' Dispatches on the keyword in ss(1) and returns False for an unknown keyword; most
        ''' branches return True even when they find nothing to delete, such as an unknown channel
        ''' or no matching names.
        ''' </summary>
        Public Function Interpret_Delete(ByVal a As String) As Boolean


            a = Replace(a, vbTab, " ")
            a = Replace(a, " = ", " ")
            a = Replace(a, "  ", " ")
            Dim ss() As String = Split(a, " ")
            Dim u As Integer = UBound(ss)
            ReDim Preserve ss(u * 2)

            Dim _from As Integer = -1
            Dim _to As Integer = -1

            ' The range is used only by "all_data"; with the word "selected" and an active
            ' selection the cursor range wins, and otherwise from/to parameters apply, with
            ' negative or oversized values widened to the whole recording.
            If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
                _from = zCursor.FromSample
                _to = zCursor.ToSample
            Else
                _from = GetStringParameterInteger(a, "from")
                _to = GetStringParameterInteger(a, "to")
            End If
            If _from < 0 Then _from = 0
            If _to < 0 Or _to >= ALVAREL.Samples Then _to = ALVAREL.Samples - 1
            Dim i As Integer
            Dim di As Integer
            Dim m As Integer
            Dim s1 As Integer
            Dim s2 As Integer

            Dim n As Integer

            Select Case LCase(ss(1))
                Case "marker"
                    ' "case_sensitive" anywhere in the command passes False to EraseAnyMarker;
                    ' without it True is passed.
                    If InStr(LCase(a), "case_sensitive") > 0 Then
                        EraseAnyMarker(ss(2), False)
                    Else
                        EraseAnyMarker(ss(2), True)
                    End If
                    Return True

                Case "all_markers"
                    ' Resets the count and replaces Markers with a new array of 101 slots.
                    ALVAREL.Markers = 0
                    ReDim Markers(100)
                    Return True
                Case "spreadsheet"
                    Return Spread_Delete()

                Case "xml_file"
                    ' The word "root" anywhere in the command, not only in ss(2), selects the
                    ' "root" mode.
                    If InStr(LCase(a), "root") > 0 Then
                        Return XML_Delete(ss(2), "root")
                    Else
                        Return XML_Delete(ss(2), " ")
                    End If

                Case "string"
                    ' The keyword numbering runs one behind the field names: "string" clears
                    ' MacroString2, and so on up to MacroString4.
                    Macro.MacroString2 = "" : Return True
                Case "string2"
                    Macro.MacroString3 = "" : Return True
                Case "string3"
                    Macro.MacroString4 = "" : Return True

                Case "clipboard"
                    Clipboard.Clear()
                    Return True

                Case "channel"
                    ' The channel may be given by name or, when no name matches, by number; an
                    ' index out of range, or removing the only channel, returns True without
                    ' changing anything.
                    If ss(2) = "" Then Return False
                    s1 = GetChannelNumber(ss(2))
                    If s1 < 0 Then s1 = GetValue(ss(2), 0)
                    If s1 < 0 Or s1 > ALVAREL.Channels - 1 Then Return True
                    If s1 = 0 And ALVAREL.Channels = 1 Then Return True

                    ' Channels above s1 shift down one place with their units; for the last
                    ' channel only its unit is cleared and the count is reduced, and zData keeps
                    ' its rows.
                    Select Case s1
                        Case 0
                            For i = 1 To ALVAREL.Channels - 1
                                ALVAREL.Units(i - 1) = ALVAREL.Units(i)
                                For m = 0 To ALVAREL.Samples - 1
                                    zData(i - 1)(m) = zData(i)(m)
                                Next m
                            Next i
                            ALVAREL.Units(ALVAREL.Channels - 1) = ""
                            ALVAREL.Channels -= 1
                            If ALVAREL.Active > ALVAREL.Channels - 1 Then ALVAREL.Active = ALVAREL.Channels - 1

                        Case Is < ALVAREL.Channels - 1
                            For i = s1 + 1 To ALVAREL.Channels - 1
                                ALVAREL.Units(i - 1) = ALVAREL.Units(i)
                                For m = 0 To ALVAREL.Samples - 1
                                    zData(i - 1)(m) = zData(i)(m)
                                Next m
                            Next i
                            ALVAREL.Units(ALVAREL.Channels - 1) = ""
                            ALVAREL.Channels -= 1
                            If ALVAREL.Active > ALVAREL.Channels - 1 Then ALVAREL.Active = ALVAREL.Channels - 1

                        Case ALVAREL.Channels - 1
                            ALVAREL.Units(ALVAREL.Channels - 1) = ""
                            ALVAREL.Channels -= 1
                            If ALVAREL.Active > ALVAREL.Channels - 1 Then ALVAREL.Active = ALVAREL.Channels - 1
                    End Select

                    ' Active and Target are kept within the new channel range.
                    If ALVAREL.Target > ALVAREL.Channels - 1 Then ALVAREL.Target = ALVAREL.Channels - 1

                    Return True

                Case "all_data"
                    ' Each marker packs a sample index below 1000000 and a second part above it.
                    ' Example with from=100, to=199, so di=100: marker 3000250 becomes 3000150,
                    ' while a marker at 150 moves to Samples+2, past the new end.
                    MarkerSort()
                    di = _to - _from + 1
                    If Markers IsNot Nothing Then
                        For i = 0 To UBound(Markers)
                            s1 = Markers(i) Mod 1000000
                            s2 = Markers(i) \ 1000000
                            Select Case s1
                                Case 0 To _from - 1
                                Case _from To _to
                                    s1 = ALVAREL.Samples + 2
                                Case Else
                                    s1 = s1 - di
                            End Select
                            Markers(i) = s1 + 1000000 * s2
                        Next i
                        MarkerSort()
                    End If

                    ' Shifts every channel left by di over the deleted range; the last di samples
                    ' become surplus and are cut by the ReDim below.
                    For i = 0 To ALVAREL.Channels - 1
                        For m = _from To ALVAREL.Samples - 1 - di
                            zData(i)(m) = zData(i)(m + di)
                        Next m
                    Next i
                    ' Only when the deleted range ends within 10 samples of the end is EndDate
                    ' moved back by SInt*di seconds, with its date and time parts copied into the
                    ' separate fields.
                    If ALVAREL.Samples - _to <= 10 Then Dim dx As Date = ALVAREL.EndDate : Dim dy As Double = ALVAREL.SInt * di : ALVAREL.EndDate = DateAdd("s", -dy, dx) : ALVAREL.Second = ALVAREL.EndDate.Second : ALVAREL.Minute = ALVAREL.EndDate.Minute : ALVAREL.Hour = ALVAREL.EndDate.Hour : ALVAREL.Day = ALVAREL.EndDate.Day : ALVAREL.Month = ALVAREL.EndDate.Month : ALVAREL.Year = ALVAREL.EndDate.Year
                    ALVAREL.Samples -= di
                    ' zData keeps Channels+1 rows, one more than the channel count, as the
                    ' "channels" branch also allocates.
                    ReDim Preserve zData(ALVAREL.Channels)
                    For i = 0 To ALVAREL.Channels
                        ReDim Preserve zData(i)(ALVAREL.Samples - 1)
                    Next i

                    ' The cursor is clamped to the shorter recording, with FromSample at least 3
                    ' below ToSample.
                    If zCursor.ToSample >= ALVAREL.Samples Then zCursor.ToSample = ALVAREL.Samples - 1
                    If zCursor.FromSample > zCursor.ToSample - 3 Then zCursor.FromSample = zCursor.ToSample - 3
                    zCursor.Samples = ALVAREL.Samples

                    Return True

                Case "channels"

                    Dim ch(1000) As String

                    Dim co As Integer = 0
                    Dim ci As Integer

                    ci = 0
                    ' With "macro_string" the channel list comes from Macro.MacroString, whose
                    ' space-separated words overwrite the tokens from index 2 onward.
                    a = Trim(ss(ci + 2))
                    If InStr(LCase(a), "macro_string") > 0 Then
                        Dim x2() As String = Split(Macro.MacroString, " ")
                        ReDim Preserve ss(UBound(x2) + 5)
                        For m = 0 To UBound(x2)
                            ss(m + 2) = x2(m)
                        Next m
                    End If

                    ' Collects channel names until an empty token; a name without "*" is kept only
                    ' if it resolves to a channel.
                    Do
                        a = Trim(ss(ci + 2))
                        If a <> "" Then ci = ci + 1 Else Exit Do
                        If ci > UBound(ss) + 2 Then Exit Do
                        i = InStr(a, "*")
                        If i < 1 Then
                            s1 = GetChannelNumber(a)

                            If s1 >= 0 Then
                                ch(co) = a : co += 1
                            End If
                        Else
                            ' "*" must be the last character and not the first; "temp*" adds every
                            ' channel whose unit name, ignoring case, starts with "temp".
                            If i < Len(a) Or i = 1 Then Return False
                            a = LCase(Mid(a, 1, i - 1))
                            For m = 0 To ALVAREL.Channels - 1
                                If Mid(LCase(ALVAREL.Units(m)), 1, i - 1) = a Then
                                    ch(co) = LCase(ALVAREL.Units(m))
                                    co += 1
                                End If
                            Next m
                        End If

                    Loop Until a = "" Or ci + 2 >= UBound(ss)

                    If co < 1 Then Return True
                    ' Names are resolved again at each step because every removal shifts the
                    ' indices of the channels after it.
                    For m = 0 To co - 1
                        Dim sf As Integer = GetChannelNumber(ch(m))
                        If sf >= 0 Then
                            Select Case sf
                                ' Removing the last channel only reduces the count and trims
                                ' Units; its data row is dropped when zData is rebuilt below.
                                Case ALVAREL.Channels - 1
                                    ALVAREL.Channels -= 1
                                    ReDim Preserve ALVAREL.Units(ALVAREL.Channels - 1)
                                Case Else
                                    For n = sf To (ALVAREL.Channels - 2)
                                        For i = 0 To ALVAREL.Samples - 1
                                            zData(n)(i) = zData(n + 1)(i)
                                        Next i
                                    Next n
                                    If Macro.Cancel Then Return False

                                    For n = sf To ALVAREL.Channels - 2
                                        ALVAREL.Units(n) = ALVAREL.Units(n + 1)
                                    Next n
                                    ALVAREL.Channels -= 1
                                    ReDim Preserve ALVAREL.Units(ALVAREL.Channels)
                            End Select
                        End If
                    Next m

                    ' Rebuilds zData through a copy so that it has exactly Channels+1 rows of
                    ' Samples values, with the extra row at index Channels left at zero.
                    Dim cd(ALVAREL.Channels - 1)() As Single
                    For m = 0 To ALVAREL.Channels - 1
                        ReDim cd(m)(ALVAREL.Samples - 1)
                        For n = 0 To ALVAREL.Samples - 1
                            cd(m)(n) = zData(m)(n)
                        Next n
                    Next m
                    Erase zData
                    ReDim zData(ALVAREL.Channels)
                    For m = 0 To ALVAREL.Channels
                        ReDim zData(m)(ALVAREL.Samples - 1)
                    Next m
                    For m = 0 To ALVAREL.Channels - 1
                        For n = 0 To ALVAREL.Samples - 1
                            zData(m)(n) = cd(m)(n)
                        Next n
                    Next m
                    For m = 0 To ALVAREL.Channels - 1
                        Erase cd(m)
                    Next m
                    Erase cd
                    ' After the deletions Active is clamped to the last channel and Target is set
                    ' to match it.
                    If ALVAREL.Active >= ALVAREL.Channels - 1 Then ALVAREL.Active = ALVAREL.Channels - 1
                    ALVAREL.Target = ALVAREL.Active
                    Return True

                Case Else : Return False
            End Select

        End Function

    End Module
