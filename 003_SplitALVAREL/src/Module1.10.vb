' Applies a conditional linear transform to sample data, driven by a text command.
' Interpret_Boolean cleans up the command and splits it into words. It works out a sample range
' from the cursor selection or from the from/to parameters, then scans the words for channel
' choices, slope, intercept and an if clause. For each sample in range whose source value passes
' the data test, it writes slope times value plus intercept into the target channel. Failures set
' ALVAREL.ErrorString, sometimes with a message box, and return False.
Partial Module Module1

    ''' <summary>
    ''' Returns True only after a "data" test has run over the range. A missing conditional, a bad
    ''' operator, an unknown channel or a "sample" test returns False.
    ''' </summary>
    Public Function Interpret_Boolean(ByVal a As String) As Boolean

        Dim u As String
        Dim i As Integer, c As Boolean
        Dim z As Integer
        ' Tabs become spaces and runs of spaces are squeezed twice, so Split yields mostly
        ' single-word tokens.
        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        a = LCase(a)
        Dim v() As String = Split(LCase(a), " ")
        z = UBound(v)
        u = ""
        ' Doubles the word array so that the look-ahead reads (i += 1) past the last real word
        ' land on padding instead of throwing.
        ReDim Preserve v(z * 2)
        Dim p As zBoolean


        Dim j As Integer = 0, k As Integer = ALVAREL.Samples - 1

        ' Starts at -1 so the clamping below turns any value that is not set into the full range.
        j = -1 : k = -1

        ' A selection is used only when the command says "selected" and the cursor really has one;
        ' otherwise from/to parameters apply, and "all_samples" then overrides both.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            j = zCursor.FromSample
            k = zCursor.ToSample
        Else
            j = GetStringParameterInteger(a, "from")
            k = GetStringParameterInteger(a, "to")
        End If
        If InStr(a, "all_samples") > 0 Then
            j = 0
            k = ALVAREL.Samples - 1
        End If
        If j < 0 Then j = 0
        ' An end that is negative or too large becomes the last sample; for example, with 1000
        ' samples, k = -1 becomes 999.
        If k < 0 Or k >= ALVAREL.Samples Then k = ALVAREL.Samples - 1

        Dim Channel As Integer = ALVAREL.Active
        Dim Dest As Integer = ALVAREL.Target
        Dim sourceValue As Single
        u = GetStringParameterString(a, "slope")
        p.Slope = GetValue(u, 0)
        u = GetStringParameterString(a, "intercept")
        p.Intercept = GetValue(u, 0)
        p.ElseClause = False
        p.Conditional = ""
        p.Type = ""
        Dim t As Integer
        Dim l As Single = Missing
        ' The first two words are not scanned for keywords. Each keyword consumes its argument by
        ' advancing i inside the loop.
        For i = 2 To z - 1
            Select Case v(i)
                Case "source_channel"
                    i += 1
                    Channel = GetChannelNumber(v(i))
                Case "target_channel"
                    i += 1
                    Dest = GetChannelNumber(v(i))
                    a = v(i)
                Case "selected"
                Case "slope"
                    i += 1
                    p.Slope = GetValue(v(i), 0)
                    ' An unreadable value falls back to 0 here.
                    If p.Slope = Missing Then p.Slope = 0
                Case "intercept"
                    i += 1
                    p.Intercept = GetValue(v(i), 0)
                    If p.Intercept = Missing Then p.Intercept = 0
                Case "if"
                    i += 1
                    a = v(i)
                    Select Case a
                        Case "data"
                            i += 1
                            a = v(i)
                            ' InStr gives 0 when the token is not in the list and 1 for an empty
                            ' token, so "< 2" rejects both. A shorter token such as "=" still
                            ' passes because it occurs inside ">=" or "==".
                            If InStr(" < > >= <= < >= == !=", a) < 2 Then
                                ALVAREL.ErrorString = "Bad boolean operator: " & a
                                MsgBox(ALVAREL.ErrorString)
                                Return False
                            End If
                            p.Conditional = a
                            i += 1
                            p.TestFloat = GetValue(v(i), 0)
                            t = 0
                            p.Type = "data"
                        Case "samples", "sample"
                            t = 1 : p.Type = "sample"
                            i += 1
                            a = v(i)
                            If InStr(" < > >= <= < >= ", a) < 2 Then
                                ALVAREL.ErrorString = "Bad boolean operator: " & a
                                MsgBox(ALVAREL.ErrorString)
                                Return False
                            End If
                            p.Conditional = a
                            i += 1
                            ' The sample count must be positive; zero or negative aborts.
                            If GetValue(v(i), 0) > 0 Then
                                p.TestInt = CInt(GetValue(v(i), 0))
                            Else
                                ALVAREL.ErrorString = "Bad boolean operator: " & a
                                MsgBox(ALVAREL.ErrorString)
                                Return False
                            End If
                            i += 1
                            If i > z Then
                                ALVAREL.ErrorString = "Bad boolean test"
                                MsgBox(ALVAREL.ErrorString)
                                Return False
                            End If
                            a = v(i)
                            ' Only "and" or "or" chains a second test; any other word clears
                            ' Conditional2 and ends all keyword parsing.
                            If a = "and" Or a = "or" Then p.Conditional2 = a Else p.Conditional2 = "" : Exit For
                            i += 1
                            a = v(i)
                            If a = "sample" Or a = "samples" Then
                                i = i + 1
                                a = v(i)
                            End If
                            If InStr(" < > >= <= < >= == !=", a) < 2 Then
                                ALVAREL.ErrorString = "Bad boolean operator: " & a
                                Return False
                            End If
                            p.Conditional3 = a
                            i += 1
                            p.Test3 = CInt(GetValue(v(i), 0))

                    End Select
            End Select
        Next i

        ' An if clause is required; without one nothing is changed.
        If p.Conditional = "" Or p.Type = "" Then
            ALVAREL.ErrorString = "Boolean: No conditional found."
            Return False
        End If

        ' A negative channel number means the name did not resolve to a channel.
        If Dest < 0 Or Channel < 0 Then
            ALVAREL.ErrorString = "Boolean: Source or destination channel does not exist"
            Return False
        End If

        If p.Type = "" Then p.Type = "data"
        ' An undo snapshot is taken before writing, but only when the destination is the active
        ' channel.
        If Dest = ALVAREL.Active Then MakeUndo()
        If LCase(p.Type) = "sample" Then t = 1
        Select Case p.Type
            Case "data"
                For i = j To k
                    sourceValue = zData(Channel)(i)
                    l = Missing
                    c = False
                    Select Case p.Conditional
                        Case ">"
                            If sourceValue > p.TestFloat Then c = True
                        Case ">="
                            If sourceValue >= p.TestFloat Then c = True
                        Case "<"
                            If sourceValue < p.TestFloat Then c = True
                        Case "<="
                            If sourceValue <= p.TestFloat Then c = True
                        Case "=", "=="
                            ' Equality uses a 0.000001 tolerance, since stored values are Single.
                            If Math.Abs(sourceValue - p.TestFloat) < 0.000001 Then c = True
                        Case Else
                            ' Any other accepted operator, including "!=", is treated as "not
                            ' equal beyond the tolerance".
                            If Math.Abs(sourceValue - p.TestFloat) > 0.000001 Then c = True
                    End Select
                    ' Samples that fail the test keep their current destination value. For
                    ' example, with test "> 5", slope 2 and intercept 1, a value of 7 becomes 15,
                    ' while a value of 3 leaves the destination unchanged.
                    If c = True Then
                        zData(Dest)(i) = (sourceValue * p.Slope) + p.Intercept
                    End If
                Next i
            Case "sample"
                ' Sample-count tests are parsed but not applied; the command fails after parsing.
                MsgBox("Sample boolean not yet implemented")
                Return False

        End Select

        Return True
    End Function


End Module
