' Parses SELECT macro commands into a sample range held on the shared zCursor, and turns
' spreadsheet expressions into strings of looked-up variable names. Interpret_Select splits the
' command into words and picks a subcommand from the second word. It handles the window, all and
' marker_anchor forms itself and passes the whole line to helpers such as Interpret_BetweenMarkers
' for the others. After any of these it copies zCursor onto Graph when one exists.
' Interpret_BetweenMarkers searches the packed Markers array and leaves its failure reasons in
' ALVAREL.ErrorString. TranslateExpression uses FindNextFun to blank function names before it
' tokenises the text, then replaces each remaining name with the result of LookupVar.
Option Strict Off
Option Explicit On

Imports LibDataAnalysis
Imports LibExpeData
Imports LibExpeDataUI

Partial Public Module Module1




    ''' <summary>
    ''' Returns False for an unknown subcommand or a failed marker search. Otherwise it returns
    ''' True, even when the window was too narrow to change the selection.
    ''' </summary>
    Function Interpret_Select(a As String) As Boolean
        'Syntax: SELECT window = (selected, data, all) from = 45 to = 67
        'Syntax: SELECT window = selected 
        Dim ok As Boolean
        Dim Items() As String
        Dim K, I As Integer
        Dim J As Integer
        Dim B, B2 As Integer
        Dim MarkerPos As Integer
        Dim Itm As String
        Dim LastSel As Boolean

        ' Removing " = " makes "window = selected" read as "window selected". Items(0) is then the
        ' SELECT word, Items(1) the subcommand, and Items(2) onward its values.
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        Items = Split(a, " ")

        K = UBound(Items)
        ' The array is doubled so that reads past the last word, such as Items(J + 1) after
        ' "from", land on empty padding instead of running off the end.
        ReDim Preserve Items(K * 2)
        ok = True
        ' The range starts as the current selection, or as the whole record when nothing is
        ' selected, so words that are left out keep those bounds.
        If zCursor.Selected = False Then
            B = 0
            B2 = ALVAREL.Samples - 1
        Else
            B = zCursor.FromSample
            B2 = zCursor.ToSample
        End If
        Select Case LCase(Items(1))
            Case "store"
                Interpret_StoreSelection()
            Case "restore"
                Interpret_RestoreSelection()
            Case "selectedwindow", "selected_window", "window", "data"
                'Allows the syntax select window = all
                'or select window = all samples 
                For J = 2 To K
                    Itm = Items(J)
                    Select Case Itm
                        Case "selected"
                        Case "from"
                            J = J + 1
                            a = Items(J)
                            I = 0
                            If a = "next" Then
                                I = zCursor.ToSample
                                J = J + 1
                                a = Items(J)
                            End If
                            ' Only the first "h" is swapped for a colon, so "1h30" is read as the
                            ' time "1:30".
                            If InStr(LCase(a), "h") > 0 Then
                                Mid(a, InStr(LCase(a), "h"), 1) = ":"
                            End If
                            If InStr(a, ":") > 0 Then
                                B = GetSampleFromTime(I, a)
                            Else
                                If IsNumeric(a) Then
                                    B = Val(a)
                                Else
                                    ' A value that is neither a time nor a number is handed to
                                    ' GetValue, and the result is converted to a sample index.
                                    B = CInt(GetValue(a, 0))
                                End If
                            End If
                        Case "to"
                            J = J + 1
                            a = Items(J)
                            If a = "next" Then
                                J = J + 1
                                a = Items(J)
                            End If
                            If InStr(LCase(a), "h") > 0 Then
                                Mid(a, InStr(LCase(a), "h"), 1) = ":"
                            End If
                            If InStr(a, ":") > 0 Then
                                ' A time given for "to" is measured from the new start B, so the
                                ' end can be written as a length after the start.
                                B2 = GetSampleFromTime(B, a)
                            Else
                                If IsNumeric(a) Then
                                    B2 = Val(a)
                                Else
                                    B2 = CInt(GetValue(a, 0))
                                End If
                            End If
                            ' A negative end rejects the command. An end past the data is clamped
                            ' to the last sample.
                            If B2 < 0 Then
                                Return False
                            End If
                            If B2 > ALVAREL.Samples - 1 Then B2 = ALVAREL.Samples - 1
                        Case "all", "all_samples"
                            B = 0
                            B2 = ALVAREL.Samples - 1
                        Case Else
                    End Select
                Next J
                ' A start of -3 or less counts back from the end. For example, "from -100 to 500"
                ' gives B = 400, and the result is clamped at 0.
                If B <= -3 Then
                    B = B2 + B
                    If B < 0 Then B = 0
                End If
                ' Reversed bounds are swapped, so "from 500 to 400" selects 400..500.
                If B > B2 Then
                    J = B
                    B = B2
                    B2 = J
                End If
                ''''''''''''''''''''''''''''''
                If B2 - B > 2 Then
                    ' A span of 2 samples or fewer leaves zCursor unchanged, although the command
                    ' still returns True.
                    zCursor.FromSample = B
                    zCursor.ToSample = B2
                    zCursor.Selected = True
                End If
                ''''''''''''''''''''''''''''''
            Case "betweenmarkers", "between_markers"
                ' The helper gets the normalised line and splits it again itself.
                If Not Interpret_BetweenMarkers(a) Then Return False
            Case "criterion", "criterion_value"
                Interpret_SelectCriterion(a)
            Case "change_right"
                Interpret_Change_Right(a)
            Case "change_left"
                Interpret_Change_Left(a)
            Case "all", "all_samples"
                B = 0
                B2 = ALVAREL.Samples - 1
                ''''''''''''''''''''''''''''''
                If B2 - B > 2 Then
                    zCursor.FromSample = B
                    zCursor.ToSample = B2
                    zCursor.Selected = True
                End If
                ''''''''''''''''''''''''''''''
            Case "marker_anchor"
                ' Expected layout: marker, width, unit, side ("left", "middle"/"center", otherwise
                ' right), then "search_all_samples" or anything else to search after the current
                ' selection.
                Itm = Items(2)
                If Not Exists_Marker(Itm, False, False) Then
                    Return False
                End If
                J = Int(GetValue(Items(3), 0))
                ' The width is truncated to a whole number first, and one not given in samples is
                ' divided by ALVAREL.SInt, e.g. 2 with SInt 0.01 gives 200 samples; widths under 3
                ' samples are then rejected.
                If LCase(Items(4)) <> "samples" Then
                    J = J / ALVAREL.SInt
                End If
                If J < 3 Then
                    Return False
                End If
                Dim LeftRight As String = LCase(Items(5))
                Dim SearchAll As String = LCase(Items(6))
                ' The marker is identified by the code of the first character of its name, or
                ' by the number of an n(#) name, as Exists_Marker reads it above.
                MarkerPos = Asc(Itm)
                If Len(Itm) > 2 AndAlso LCase(Left(Itm, 2)) = "n(" Then MarkerPos = Val(Mid(Itm, 3, 3))
                ' The search starts at sample 0 for search_all_samples, otherwise just past the
                ' current selection end, so repeating the command steps through later markers.
                If SearchAll = "search_all_samples" Then
                    MarkerPos = GetMarkerPosition(0, MarkerPos, 0, False)
                Else
                    MarkerPos = GetMarkerPosition(zCursor.ToSample + 1, MarkerPos, 0, False)
                End If
                If MarkerPos < 0 Then Return False
                ' For example, with a marker at 1000 and a width of 200, "left" selects 800..1000,
                ' "middle" 900..1100, and any other word 1000..1200, before clamping.
                Select Case LeftRight
                    Case "left"
                        zCursor.FromSample = MarkerPos - J
                        zCursor.ToSample = MarkerPos
                    Case "middle", "center"
                        zCursor.FromSample = MarkerPos - J / 2
                        zCursor.ToSample = MarkerPos + J / 2
                    Case Else
                        zCursor.FromSample = MarkerPos
                        zCursor.ToSample = MarkerPos + J
                End Select
                If zCursor.FromSample < 0 Then
                    zCursor.FromSample = 0
                End If
                If zCursor.ToSample > ALVAREL.Samples - 1 Then
                    zCursor.ToSample = ALVAREL.Samples - 1
                End If
                zCursor.Selected = True
            Case Else
                Return False
        End Select

        ' Every successful subcommand, including those run by helpers, ends here so that the graph
        ' shows the same range as zCursor.
        If Graph IsNot Nothing Then
            Graph.SetSelection(zCursor.FromSample, zCursor.ToSample)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Selects from a first marker to the next later marker inside a search range. The markers can
    ''' be named by keywords, by n(#) codes, or as the first and second one-character words.
    ''' </summary>
    Function Interpret_BetweenMarkers(a As String) As Boolean
        Dim ok As Boolean
        Dim Items() As String
        Dim K, I As Integer
        Dim J As Integer
        Dim B, B2 As Integer
        Dim Itm As String
        Dim NextMarker As Integer
        Dim Ma1, Ma2 As String
        Dim CaseSensitive As Boolean = False
        Dim c As String
        Dim LastSel As Boolean

        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        Items = Split(a, " ")

        K = UBound(Items)
        ReDim Preserve Items(K * 2)
        ok = True
        If zCursor.Selected = False Then
            B = 0
            B2 = ALVAREL.Samples - 1
        Else
            B = zCursor.FromSample
            B2 = zCursor.ToSample
        End If
        ' These placeholders mean that no marker was given, and the check after the loop rejects
        ' the command while either one is still set.
        Ma1 = "vub"
        Ma2 = "ble"
        CaseSensitive = False
        NextMarker = 0
        ' A While loop is used because keywords that take a value advance J past that value.
        J = 2
        While J <= K
            Select Case LCase(Items(J))
                Case "selected"
                Case "from"
                    B = Val(Items(J + 1))
                    J = J + 1
                Case "to"
                    B2 = Val(Items(J + 1))
                    J = J + 1
                ' "next" moves the search range to start at the current selection end. It has no
                ' effect when the selection already reaches the last sample.
                Case "next"
                    If B2 < ALVAREL.Samples - 1 Then
                        B = B2
                        B2 = ALVAREL.Samples - 1
                    End If
                Case "all", "all_samples"
                    B = 0
                    B2 = ALVAREL.Samples - 1
                Case "case_sensitive"
                    CaseSensitive = True
                Case "marker1", "marker_1", "left_marker", "left"
                    Ma1 = Items(J + 1)
                    If Len(Ma1) > 2 Then
                        If Left(LCase(Ma1), 2) = "n(" Then
                            Ma1 = Chr(Val(Mid(Ma1, 3, 3)))
                        End If
                    End If
                    J = J + 1
                Case "marker2", "marker_2", "right_marker", "right"
                    Ma2 = Items(J + 1)
                    If Len(Ma2) > 2 Then
                        If Left(LCase(Ma2), 2) = "n(" Then
                            Ma2 = Chr(Val(Mid(Ma2, 3, 3)))
                        End If
                    End If
                    J = J + 1
                ' A bare one-character word fills the first marker, and every later one overwrites
                ' the second. Any other unknown word rejects the command.
                Case Else
                    If Len(Items(J)) = 1 Then
                        c = Items(J)
                        If Len(c) > 2 Then
                            If Left(LCase(c), 2) = "n(" Then
                                c = Chr(Val(Mid(c, 3, 3)))
                            End If
                        End If
                        If NextMarker = 0 Then
                            NextMarker = 1
                            Ma1 = c
                        Else
                            Ma2 = c
                        End If
                    Else
                        Return False
                    End If
            End Select
            J = J + 1
        End While
        If B > B2 Then
            J = B
            B = B2
            B2 = J
        End If

        ' With no error, ALVAREL.ErrorString keeps whatever it held before.
        If Ma1 = "vub" Or Ma2 = "ble" Then
            ALVAREL.ErrorString = "Markers not specified"
            Return False
        End If

        ' The two names together must be two characters long, as with "a" and "b". Otherwise a
        ' name cannot match a single stored marker character.
        If Len(Ma1 & Ma2) <> 2 Then
            ALVAREL.ErrorString = "Illegal markers"
            Return False
        End If

        ' Each Markers entry packs the character code times 1000000 plus the position. For
        ' example, 66001234 gives code 66 at sample 1234.
        NextMarker = 0
        For J = 0 To UBound(Markers)
            I = Markers(J) \ 1000000    'I has the Marker character
            If Not CaseSensitive Then
                c = LCase(Chr(I))
            Else
                c = Chr(I)
            End If
            K = Markers(J) Mod 1000000     'K has the Marker position
            If Not CaseSensitive Then
                If (c = LCase(Ma1)) And (K >= B) And (K <= B2) Then
                    NextMarker = 1
                    Exit For
                End If
            Else
                If (c = Ma1) And (K >= B) And (K <= B2) Then
                    NextMarker = 1
                    Exit For
                End If
            End If
        Next J

        ' K still holds the position of the entry matched by Exit For, so the first match in array
        ' order becomes the start.
        If NextMarker > 0 Then
            B = K
        Else
            ALVAREL.ErrorString = "First Marker not found: " & Ma1
            Return False
        End If

        ' The second marker must lie strictly after the first, so with equal characters the same
        ' marker is not used twice.
        NextMarker = 0
        For J = 0 To UBound(Markers)
            I = Markers(J) \ 1000000    'I has the Marker character
            If Not CaseSensitive Then
                c = LCase(Chr(I))
            Else
                c = Chr(I)
            End If
            K = Markers(J) Mod 1000000    'K has the Marker position
            If Not CaseSensitive Then
                If (c = LCase(Ma2)) And (K > B) And (K <= B2) Then
                    NextMarker = 1
                    Exit For
                End If
            Else
                If (c = Ma2) And (K > B) And (K <= B2) Then
                    NextMarker = 1
                    Exit For
                End If
            End If
        Next J

        If NextMarker > 0 Then
            B2 = K
        Else
            ' When marker errors are ignored, the selection runs from the first marker to the end
            ' of the search range.
            If Not Macro.IgnoreMarkerErrors Then
                ALVAREL.ErrorString = "Marker not found: " & Ma2
                Return False
            End If
        End If

        ''''''''''''''''''''''''''''    
        If B2 - B > 2 Then
            zCursor.FromSample = B
            zCursor.ToSample = B2
            zCursor.Selected = True
        End If
        ''''''''''''''''''''''''''''
        Return True
    End Function

    ''' <summary>
    ''' Builds the result by copying separators and function names from Express, and putting each
    ''' other token through LookupVar.
    ''' </summary>
    Function TranslateExpression(Express As String) As String
        '
        '****************************************************************************
        'Translates a user spreadsheet cell function/expression into one
        'variable name.
        'Mathematical functions must have this syntax: funct(x...) X denotes the argument
        'to the function
        'Returns "" if an error occured (and a message must be given to the user)
        '***************************************************************************
        '
        Dim A, J, NumEx As Integer
        Dim c1 As String
        Dim ch As String
        'A buffer to store all spreadsheet code variable names
        Dim EXPVAR(200) As String
        Dim K As String
        Dim D1 As String
        Dim NewName As String
        Dim Copy As String
        Dim Parent As Boolean
        Dim ck, bk As Integer

        TranslateExpression = ""
        If Trim(Express) = "" Then
            Exit Function
        End If
        ''''''''''''''''''''''''''''''''''''''''''''
        'CHECK IF THERE IS AN EDITOR STRING :
        If Mid(Express, 1, 1) = Chr(34) And Mid(Express, Len(Express), 1) = Chr(34) Then
            Mid(Express, 1, 1) = " "
            Mid(Express, Len(Express), 1) = " "
            Express = Trim(Express)
            If Express <> "" Then Express = Replace(Express, " ", "_")
            TranslateExpression = Express
            Exit Function
        End If
        ''''''''''''''''''''''''''''''''''''''''''''
        Express = Trim(LCase(Express))
        ' Copy is a working version the same length as Express. Function names are blanked in
        ' Copy, so the same positions in Express still hold them for output.
        Copy = Express

        ' Each pass blanks one function name up to its "(", and FindNextFun can no longer find it.
        ' For example, "sqr(x)" becomes "   (x)".
        Do
            J = FindNextFun(1, Copy)
            If J = 0 Then
                Exit Do
            End If
            ' The end check stops the blanking at the end of the string when no "(" follows.
            Do
                Mid(Copy, J, 1) = " "
                J = J + 1
                If J = Len(Copy) Then
                    Exit Do
                End If
            Loop Until Mid(Copy, J, 1) = "("
        Loop

        SpreadSheet.VarNum = 0

        'Note: don't initialise the spreadsheet but simply reset its variable number
        'fOR IT TO BE ABLE TO ACCEPT MORE THAN 200 VARIABLES CHAIGE THE NUMBER IN EXPVAR
        J = 0
        NumEx = 0
        NewName = ""
        K = ""
        Do
            J = J + 1
            ch = Mid(Copy, J, 1)

            Parent = False
            ' Characters that are not separators build up the current name, and a separator
            ' decides whether that name ends there.
            If (InStr(" +-><=*^/\()", ch) = 0) Then
                NewName = NewName & ch
            Else
                ' A sign after a name ending in "e" with a digit two places earlier is kept as an
                ' exponent. For example, "12e" followed by "-" continues as "12e-".
                If (InStr("+-", ch) > 0) And (NewName <> "") Then
                    If Right(NewName, 1) = "e" Then
                        If Len(NewName) > 2 Then
                            D1 = Mid(NewName, Len(NewName) - 2, 1)
                            If (D1 >= "0") And (D1 <= "9") Then
                                NewName = NewName & ch
                                Parent = True
                            End If
                        End If
                    End If
                End If
                ' A sign at the start, or after an operator or "(", is a unary sign and begins a
                ' new name, so "-3" stays one token.
                If (InStr("+-", ch) > 0) And (NewName = "") Then
                    If J > 1 Then
                        If InStr("+-><=*/\(", Mid(Copy, J - 1, 1)) > 0 Then
                            NewName = ch
                            Parent = True
                        End If
                    Else
                        NewName = ch
                        Parent = True
                    End If
                End If
                ' Parent set to True means the sign joined the name, so the name does not end
                ' here.
                If Parent = False Then
                    If NewName <> "" Then
                        NumEx = NumEx + 1
                        EXPVAR(NumEx) = Trim(NewName)
                        c1 = LookupVar(NewName, SpreadSheet.VarNum)

                        ' An unknown name returns "" in both cases, but the message is only shown
                        ' when not playing back with marker errors ignored.
                        If c1 = "" Then
                            If (Macro.PlayingBack) And Macro.IgnoreMarkerErrors Then
                                GoTo Clean3
                            Else
                                MsgBox("No such variable or function: " & Chr(34) & NewName & Chr(34))
                                TranslateExpression = ""
                                GoTo Clean3
                            End If
                        End If
                        K = K & c1
                        NewName = ""
                    End If
                    ' The separator is copied from Express, so blanked function-name letters come
                    ' back into the result in their places.
                    K = K & Mid(Express, J, 1)
                End If
            End If
        Loop Until J = Len(Copy)
        ' The loop ends on the last character, so a name running to the end of the text is
        ' finished here.
        If NewName <> "" Then
            NumEx = NumEx + 1
            EXPVAR(NumEx) = Trim(NewName)
            c1 = LookupVar(NewName, SpreadSheet.VarNum)
            If c1 = "" Then
                TranslateExpression = ""
                GoTo Clean3
            End If
            K = K & c1
        End If

        ' Only the counts of "(" and ")" are compared, not their order.
        ck = 0
        bk = 0
        For A = 1 To Len(K)
            c1 = Mid(K, A, 1)
            If (c1 = "(") Then
                ck = ck + 1
            End If
            If (c1 = ")") Then
                bk = bk + 1
            End If
        Next A

        If ck <> bk Then
            TranslateExpression = ""
            MsgBox("Unbalanced parentheses!", vbCritical)
            GoTo Clean3
        End If

        TranslateExpression = K
Clean3:
    End Function

    ''' <summary>
    ''' Each function name is tried in a fixed order, and the first one found is returned even if
    ''' another name appears earlier in the text. The caller blanks each hit and repeats, so every
    ''' listed name is handled.
    ''' </summary>
    Function FindNextFun(dStart As Integer, dString As String) As Integer
        Dim rh As Integer
        Dim Str1 As String
        'returns 0 if no function found
        'returns the starting position of a function if any
        Str1 = LCase(dString)
        rh = InStr(dStart, Str1, "log(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "ln(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "exp(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "sqr(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "abs(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "int(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "sin(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "asn(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "cos(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "tan(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "atn(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "rnd(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        rh = InStr(dStart, Str1, "sum(")
        If (rh > 0) Then
            FindNextFun = rh
            Exit Function
        End If
        ' Zero tells the caller that no listed function remains, which ends its blanking loop.
        FindNextFun = 0

    End Function


End Module
