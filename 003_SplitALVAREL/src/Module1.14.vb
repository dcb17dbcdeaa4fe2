' Evaluates user-written arithmetic and comparison formulas sample by sample over the channel data
' in zData, either writing the results into a channel or filling a Boolean condition array.
' Do_General takes an optional "name =" target, finding or creating that channel. It rewrites
' channel names and user-variable names in the formula into C<index> and K<index> tokens, hands
' the result to Expression, and then calls zEval once per sample. zEval repeatedly isolates the
' innermost parenthesised group and collapses one operator at a time into a new V### slot, using
' Terms to read the fixed-width operands on each side. The v array is shared by reference across
' these calls, and zEval refills slots 48 to 50 for every sample.
Imports System.IO.Ports
Imports System.Math
Imports LibExpeData
Imports LibDataAnalysis
Imports Microsoft.VisualBasic.FileIO

Partial Public Module Module1

    ''' <summary>
    ''' Operation is ByRef and is rewritten in place, so the caller sees the stripped and tokenised
    ''' formula. Action 0 assigns, 1 writes a condition into Cndit, 2 assigns where Cndit is True
    ''' and 3 assigns where it is False; for actions 1 to 3, Cndit must cover zFrom to zTo. Returns
    ''' False on cancel, on a parse failure, or at the first sample zEval rejects.
    ''' </summary>
    Public Function Do_General(ByRef Operation As String, ByVal zFrom As Integer, ByVal zTo As Integer, ByVal Action As Integer, ByVal Cndit() As Boolean) As Boolean
        Dim i, j As Integer
        Dim zCh_Name, UCh_Name, zText, zExpr As String
        Dim vResult As Single
        Dim zVars, zIndex As Integer
        Dim v() As Single
        Dim Chain(,) As String
        Dim zSub As Boolean
        Dim k As Integer
        Dim l As Integer
        Dim UVNames As String

        ' Target starts at the current ALVAREL.Target and changes only when a channel prefix is
        ' recognised or created.
        Dim Target, DefaultTarget As Integer
        DefaultTarget = ALVAREL.Target
        Target = ALVAREL.Target


        'Looking for channel mention:
        i = InStr(Operation, "=")
        ' The "=" must come after the first character to mark an assignment. A space in the left
        ' part, or a preceding ">" or "<" as in "A >= 3", means the "=" belongs to the expression,
        ' so no target is taken.
        If i > 1 Then
            zCh_Name = Trim(Microsoft.VisualBasic.Left(Operation, i - 1))
            If InStr(zCh_Name, " ") > 0 Then GoTo NoChannel
            If Mid(Operation, i - 1, 1) = ">" Or Mid(Operation, i - 1, 1) = "<" Then GoTo NoChannel

            ' Names are matched case-insensitively against channel units first, then against the
            ' generic form, so "c2 = ..." targets channel 2.
            For j = 0 To ALVAREL.Channels - 1
                If LCase(ALVAREL.Units(j)) = LCase(zCh_Name) Then
                    Target = j
                    Operation = Trim(Mid(Operation, i + 1, Len(Operation)))
                    GoTo NoChannel
                End If
            Next j

            For j = 0 To ALVAREL.Channels - 1
                zText = "c" & Trim$(Str(j))
                If LCase(zCh_Name) = zText Then
                    Target = j
                    Operation = Trim(Mid(Operation, i + 1, Len(Operation)))
                    GoTo NoChannel
                End If
            Next j

            ' During macro playback the channel is created without asking. Any answer but OK
            ' cancels.
            If Macro.PlayingBack = False Then
                j = MsgBox("Create channel """ & zCh_Name & """?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question)
                If j <> MsgBoxResult.Ok Then
                    Scratch.ErrorMessage = "cancel"
                    Return False
                End If
            End If
            ' The new channel is appended and titled with the given name, which is why its index
            ' is Channels - 1.
            Interpret_Create("create channel")
            Interpret_Assign("assign title last_channel " & zCh_Name)
            Operation = Trim(Mid(Operation, i + 1, Len(Operation)))
            Target = ALVAREL.Channels - 1
        End If
NoChannel:

        ' From here on everything is upper case, so names match regardless of how they were typed.
        Operation = UCase(Operation)
        ' For each channel, Chain holds its upper-cased name (or C<index> when the name is empty)
        ' and its index. Str adds a leading space, which the later Trim calls remove.
        ReDim Chain(ALVAREL.Channels, 2)
        For i = 0 To ALVAREL.Channels - 1
            UCh_Name = ALVAREL.Units(i)
            UCh_Name = UCase(UCh_Name)
            If UCh_Name = "" Then UCh_Name = "C" & Trim$(Str(i))
            Chain(i, 1) = UCh_Name
            Chain(i, 2) = Str(i)
        Next i
        ' Sorting by descending name length makes longer names substitute first, so VOLTAGE is
        ' replaced before VOLT could match inside it.
        For i = 0 To ALVAREL.Channels - 1
            For j = i + 1 To ALVAREL.Channels - 1
                If Len(Chain(i, 1)) < Len(Chain(j, 1)) Then
                    UCh_Name = Chain(i, 1)
                    zText = Chain(i, 2)
                    Chain(i, 1) = Chain(j, 1)
                    Chain(i, 2) = Chain(j, 2)
                    Chain(j, 1) = UCh_Name
                    Chain(j, 2) = zText
                End If
            Next j
        Next i

        For i = 0 To ALVAREL.Channels - 1
            UCh_Name = Chain(i, 1)
            j = 0
            ' Scans every occurrence, starting one past the previous hit; j becomes 0 when the end
            ' is passed or nothing more matches, which ends the loop.
            Do
                j = j + 1
                If j > Len(Operation) Then j = 0 Else j = InStr(j, Operation, UCh_Name)
                If j > 0 Then
                    ' A name that is already of the form C<index> needs no substitution.
                    If UCh_Name <> "C" & Trim(Chain(i, 2)) Then
                        zSub = True
                        ' An occurrence is replaced only when an operator, parenthesis, space or
                        ' the string edge bounds it on both sides, so names inside longer words
                        ' are kept. Example: if channel 2 is named VOLT, "2*VOLT+1" becomes
                        ' "2*C2+1".
                        If j > 1 Then
                            zText = Mid(Operation, j - 1, 1)
                            If InStr("^*/\+-=><( ", zText) < 1 Then zSub = False
                        End If
                        If j <= Len(Operation) - Len(UCh_Name) Then
                            zText = Mid(Operation, j + Len(UCh_Name), 1)
                            If InStr("^*/\+-=><) ", zText) < 1 Then zSub = False
                        End If
                        If zSub Then
                            If j > 1 Then
                                zExpr = Microsoft.VisualBasic.Left(Operation, j - 1)
                            Else
                                zExpr = ""
                            End If
                            zExpr = zExpr & "C" & Trim(Chain(i, 2))
                            k = Len(UCh_Name)
                            If j + k <= Len(Operation) Then zExpr = zExpr & Mid(Operation, j + k, Len(Operation))
                            Operation = zExpr
                        End If
                    End If
                End If
            Loop Until j < 1
        Next i

        ' User variable names arrive as lines such as "k3 = gain". Only indices 1 to 50 are
        ' accepted. The name is taken from at most 16 characters after the "=", then loses its
        ' quotes, has spaces turned into underscores and is upper-cased.
        UVNames = UCase(Trim(ALVAREL.UserVarNames))
        If Len(UVNames) > 0 Then
            Dim UserVars(50, 2) As String
            UVNames = UVNames & Chr(13) & Chr(10)
            Dim vLine(100) As String
            vLine = Split(UVNames, Chr(13) & Chr(10), 90)
            For i = 0 To UBound(vLine)
                zCh_Name = Trim$(vLine(i))
                If zCh_Name <> "" Then
                    j = InStr(zCh_Name, "=")
                    If j > 2 Then
                        If InStr(LCase(zCh_Name), "k") = 1 Then
                            ' Val reads the number between the leading k and the "=", stopping at
                            ' the first non-digit.
                            k = Val(Mid(zCh_Name, 2, j - 1))
                            If k > 0 And k <= 50 Then
                                UserVars(k, 2) = Str(k)
                                UCh_Name = ""
                                If j < Len(zCh_Name) Then
                                    zCh_Name = Trim$(Mid(zCh_Name, j + 1, 16))
                                    For l = 1 To Len(zCh_Name)
                                        zText = Mid(zCh_Name, l, 1)
                                        If zText <> """" Then
                                            If zText = " " Then zText = "_"
                                            UCh_Name = UCh_Name & zText
                                        End If
                                    Next l
                                    UserVars(k, 1) = UCase(UCh_Name)
                                End If
                            End If
                        End If
                    End If
                End If
            Next i

            ' Uses the same longest-first ordering as for channels; empty slots sort to the end
            ' and are skipped below.
            For i = 1 To 49
                For j = i + 1 To 50
                    If Len(UserVars(i, 1)) < Len(UserVars(j, 1)) Then
                        zCh_Name = UserVars(i, 1)
                        zText = UserVars(i, 2)
                        UserVars(i, 1) = UserVars(j, 1)
                        UserVars(i, 2) = UserVars(j, 2)
                        UserVars(j, 1) = zCh_Name
                        UserVars(j, 2) = zText
                    End If
                Next j
            Next i

            ' Each name becomes a K<index> token under the same boundary rules that apply to
            ' channel names.
            For i = 1 To 50
                UCh_Name = UserVars(i, 1)
                If UCh_Name <> "" Then
                    j = 0
                    Do
                        j = j + 1
                        If j > Len(Operation) Then j = 0 Else j = InStr(j, Operation, UCh_Name)
                        If j > 0 Then
                            If UCh_Name <> "K" & Trim(UserVars(i, 2)) Then
                                zSub = True
                                If j > 1 Then
                                    zText = Mid(Operation, j - 1, 1)
                                    If InStr("^*/\+-=><( ", zText) < 1 Then zSub = False
                                End If
                                If j <= Len(Operation) - Len(UCh_Name) Then
                                    zText = Mid(Operation, j + Len(UCh_Name), 1)
                                    If InStr("^*/\+-=><) ", zText) < 1 Then zSub = False
                                End If
                                If zSub Then
                                    If j > 1 Then
                                        zExpr = Microsoft.VisualBasic.Left(Operation, j - 1)
                                    Else
                                        zExpr = ""
                                    End If
                                    zExpr = zExpr & "K" & Trim(UserVars(i, 2))
                                    k = Len(UCh_Name)
                                    If j + k <= Len(Operation) Then zExpr = zExpr & Mid(Operation, j + k, Len(Operation))
                                    Operation = zExpr
                                End If
                            End If
                        End If
                    Loop Until j < 1
                End If
            Next i
        End If

        ' v is shared with Expression and zEval. zVars is the slot number from which zEval numbers
        ' its intermediate results.
        ReDim v(100)
        zSub = Expression(Operation, zVars, v)
        If Operation = "" Or zSub = False Then
            ALVAREL.ErrorString = "Transformation could not be parsed:" & vbCrLf & ALVAREL.ErrorString
            Return False
        End If

        ' An undo snapshot is taken only when the active channel is about to be written; a pure
        ' condition changes no channel.
        If Target = ALVAREL.Active And Action <> 1 Then MakeUndo()

        ' Evaluation stops at the first sample zEval rejects, and the earlier samples keep their
        ' written values. If zFrom is greater than zTo the loop is skipped and the parse result is
        ' returned.
        For zIndex = zFrom To zTo
            zSub = zEval(Operation, zVars, v, vResult, zIndex)
            If zSub = False Then Exit For
            If Action = 0 Then  'Assignment
                zData(Target)(zIndex) = vResult
            ElseIf Action = 1 Then  'Condition
                ' Any nonzero result counts as true, so comparisons that yield 1 or 0 map straight
                ' onto Boolean.
                Cndit(zIndex) = Not vResult = 0
            ElseIf Action = 2 Then  'ConditionalAssignment
                If Cndit(zIndex) = True Then zData(Target)(zIndex) = vResult
            ElseIf Action = 3 Then  'InverseConditionalAssignment
                If Cndit(zIndex) = False Then zData(Target)(zIndex) = vResult
            End If
        Next zIndex
        ' Puts back the ALVAREL.Target value read on entry.
        ALVAREL.Target = DefaultTarget

        Return zSub

    End Function

    ''' <summary>
    ''' Returns False when any step fails: an undefined power, a division by zero unless errors are
    ''' ignored, or a channel index past the last channel. Result receives the last slot written.
    ''' Var is ByVal, so every call numbers its slots from the same base and overwrites the previous
    ''' sample's slots; v is an array, so its changes reach the caller.
    ''' </summary>
    Public Function zEval(ByVal e As String, ByVal Var As Integer, ByVal v() As Single, ByRef Result As Single, ByVal Index As Integer) As Boolean
        Dim i, j, k, l, p1, p2 As Integer
        Dim zBegin, zEnd As Integer
        Dim c0, c1, c2, c3 As String
        Dim A0, A1, A2 As Single
        Dim Operating As Integer
        Dim zOK As Boolean
        Dim e_orig As String
        Dim a As String

        zOK = True
        c0 = "0123456789"
        c1 = "()^*/+-><="
        c2 = "."
        c3 = "ABCDEGIKLNOPQR"
        a = c0 & c1 & c3 & c2
        ' Refilled for every sample: slot 50 is Index counted from zCursor.FromSample, slot 49 is
        ' Index from sample 0, both scaled by ALVAREL.SInt, and slot 48 is the active channel's
        ' value at Index.
        v(50) = (Index - zCursor.FromSample) * ALVAREL.SInt
        v(49) = Index * ALVAREL.SInt
        v(48) = zData(ALVAREL.Active)(Index)
        e_orig = e

        ' Each outer pass reduces one innermost parenthesised group to a single V token and
        ' splices it back. The passes continue until no "(" remains and the whole string is
        ' reduced with k = 0.
        Do
            i = 0
ReducePars2:
            i = i + 1
            c0 = Mid$(e, i, 1)
            If c0 <> "(" And i <= Len(e) Then GoTo ReducePars2
            If i > Len(e) Then
                k = 0
                l = Len(e) + 1
                GoTo Evaluate
            End If

            ' After the first "(", the scan moves on to the next bracket. Another "(" restarts the
            ' search from there, so k and l end up bounding a group with no brackets inside. An
            ' unclosed "(" makes the whole string the group.
            k = i
            Do
                i = i + 1
                c0 = Mid$(e, i, 1)
            Loop Until (InStr("()", c0) > 0) Or (i > Len(e))
            If i > Len(e) Then
                k = 0
                l = Len(e) + 1
                GoTo Evaluate
            End If

            If c0 = "(" Then
                i = i - 1
                GoTo ReducePars2
            End If
            l = i

Evaluate:
            c1 = e
            ' e now holds only the text strictly between k and l, while c1 keeps the full string
            ' for splicing.
            e = Mid$(c1, k + 1, l - k - 1)

            Do
                eFernct(e, v, zOK)
                ' One operator is applied per pass, in precedence order: "^", then whichever of
                ' "*" and "/" comes first, then whichever of "+" and "-" comes first, then the
                ' comparisons. j is the operator length plus one, passed to Terms as FLen.
                j = 2
                Operating = 0
                i = InStr(e, "^")
                If i > 0 Then
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    ' A negative base with a fractional exponent has no real result, so evaluation
                    ' fails.
                    If A1 < 0 And Not A2 = Int(A2) Then
                        zOK = False
                        A0 = 0
                    Else
                        A0 = A1 ^ A2
                    End If
                    Operating = 1
                End If
                p1 = InStr(e, "/")
                p2 = InStr(e, "*")
                If p2 > 0 And p1 > 0 And p2 < p1 And Operating = 0 Then
                    i = p2
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = A1 * A2
                    Operating = 1
                ElseIf p2 > 0 And p1 = 0 And Operating = 0 Then
                    i = p2
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = A1 * A2
                    Operating = 1
                End If
                If p1 > 0 And p2 > 0 And p1 < p2 And Operating = 0 Then
                    i = p1
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    ' Division by zero fails unless Macro.IgnoreMarkerErrors is set, in which case
                    ' it yields 0.
                    If A2 <> 0 Then
                        A0 = A1 / A2
                    Else
                        If Macro.IgnoreMarkerErrors <> True Then
                            zOK = False
                        Else
                            A0 = 0
                        End If
                    End If
                    Operating = 1
                ElseIf p1 > 0 And p2 = 0 And Operating = 0 Then
                    i = p1
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    If A2 <> 0 Then
                        A0 = A1 / A2
                    Else
                        If Macro.IgnoreMarkerErrors <> True Then
                            zOK = False
                        Else
                            A0 = 0
                        End If
                    End If
                    Operating = 1
                End If
                p1 = InStr(e, "+")
                p2 = InStr(e, "-")
                If p2 > 0 And p1 > 0 And p2 < p1 And Operating = 0 Then
                    i = p2
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = A1 - A2
                    Operating = 1
                ElseIf p2 > 0 And p1 = 0 And Operating = 0 Then
                    i = p2
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = A1 - A2
                    Operating = 1
                End If
                If p1 > 0 And p2 > 0 And p1 < p2 And Operating = 0 Then
                    i = p1
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = A1 + A2
                    Operating = 1
                ElseIf p1 > 0 And p2 = 0 And Operating = 0 Then
                    i = p1
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = A1 + A2
                    Operating = 1
                End If
                ' The two-character comparisons are tested before ">" and "<", so ">=" is not read
                ' as ">" followed by "=".
                i = InStr(e, ">=")
                If i > 0 And Operating = 0 Then
                    j = 3
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    ' CInt(True) is -1 in Visual Basic, so Abs turns a comparison into 1 or 0.
                    A0 = Abs(CInt(A1 >= A2))
                    Operating = 1
                End If
                i = InStr(e, "<=")
                If i > 0 And Operating = 0 Then
                    j = 3
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = Abs(CInt(A1 <= A2))
                    Operating = 1
                End If
                i = InStr(e, "<>")
                If i > 0 And Operating = 0 Then
                    j = 3
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = Abs(CInt(A1 <> A2))
                    Operating = 1
                End If
                i = InStr(e, ">")
                If i > 0 And Operating = 0 Then
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = Abs(CInt(A1 > A2))
                    Operating = 1
                End If
                i = InStr(e, "<")
                If i > 0 And Operating = 0 Then
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    A0 = Abs(CInt(A1 < A2))
                    Operating = 1
                End If
                i = InStr(e, "=")
                If i > 0 And Operating = 0 Then
                    Call Terms(e, i, A1, A2, j, zBegin, v, Index, zOK, zEnd)
                    ' Equality is true within 1E-6, not exact.
                    If Abs(A1 - A2) < 0.000001 Then
                        A0 = 1
                    Else
                        A0 = 0
                    End If
                    Operating = 1
                End If

                Select Case Operating
                    Case 0  'No operation to execute, searching for variable or channel reference
                        ' With no operator left, the first V, C or K token is read from the three
                        ' characters after its letter and copied into a new slot. e then becomes
                        ' that slot's V### name, and i = 0 ends the inner loop.
                        i = 0
                        Do
                            i = i + 1
                            c0 = Mid$(e, i, 1)
                            j = InStr("VCK", c0)
                        Loop Until j > 0 Or i >= Len(e)
                        i = Val(Mid$(e, i + 1, 3))
                        If j = 1 Then A0 = v(i)
                        If j = 2 Then A0 = zData(i)(Index)
                        If j = 3 Then A0 = ALVAREL.UserVars(i)
                        Var = Var + 1
                        v(Var) = A0
                        c0 = Format(Var, "000")
                        e = "V" & c0
                        i = 0
                    Case 1
                        ' The result goes into a new slot, and the operator with its operands is
                        ' replaced by V### text. Example: with e = "V001+V002*V003" and Var 3,
                        ' Terms at the "*" gives zBegin 6 and zEnd 14, which equals Len(e). So
                        ' "V002*V003" becomes "V004" and e becomes "V001+V004".
                        Var = Var + 1
                        v(Var) = A0
                        c0 = Format(Var, "000")
                        If zEnd < Len(e) And Mid$(e, zEnd, 1) >= "0" And Mid$(e, zEnd, 1) <= "9" Then zEnd = zEnd + 1
                        Dim s, r As String
                        If zBegin > 1 Then
                            If zEnd = Len(e) Then
                                s = Mid$(e, zBegin, Len(e))
                            Else
                                s = Mid$(e, zBegin, zEnd - zBegin)
                            End If
                            r = "V" & c0
                            e = Replace(e, s, r)
                        Else
                            ' When zBegin is not past 1, the new token is prefixed to the rest of
                            ' e. Example: "V001+V002" leaves zEnd at 9, which gives "V0032", and
                            ' the length-5 check cuts the stray digit to leave "V003".
                            r = e
                            e = "V" & c0 & Mid$(e, zEnd, Len(e))
                            If Len(e) = 5 Then e = Mid$(e, 1, 4)
                        End If
                        ' The loop repeats while any operator character is left in e.
                        i = InStr(e, "+") + InStr(e, "-") + InStr(e, "*")
                        i = i + InStr(e, "/") + InStr(e, "^") + InStr(e, "=")
                        i = i + InStr(e, "<") + InStr(e, ">")
                End Select
            Loop While i <> 0

            ' A failure anywhere in the group also sets Macro.Cancel.
            If zOK = False Then
                Macro.Cancel = True
                Exit Do
            End If
            ' The reduced token replaces the group, brackets included, inside the full string c1.
            If k > 0 Then
                e = Microsoft.VisualBasic.Left(c1, k - 1) & e & Mid$(c1, l + 1, Len(c1) - k - 3)
                eFernct(e, v, zOK)
            Else
                ' Here l is Len(c1) + 1, so nothing is appended and e is the final single token.
                e = e & Mid$(c1, l + 1, Len(e))
            End If
        Loop While k <> 0

        e = ""
        For k = 0 To Math.Min(1, ALVAREL.Channels - 1) ' a file may hold one channel
            e = e & "v" & Format(k, "000") & "=" & Str(v(k)) & vbCrLf
            e = e & "c" & Format(k, "000") & "=" & Str(zData(k)(Index)) & vbCrLf
        Next k
        ' The last slot written holds the value of the whole expression.
        Result = v(Var)
        e = e_orig
        Return zOK

    End Function

    ''' <summary>
    ''' Reads the operands on either side of the operator at P, assuming each is a four-character
    ''' token: a V, C or K letter followed by three digits, such as V012. V reads v, C reads zData
    ''' at Index (an index past the last channel sets OK to False and yields 0), and K reads
    ''' ALVAREL.UserVars. Begin returns the left token's start, and zEnd an end position that zEval
    ''' refines.
    ''' </summary>
    Public Sub Terms(ByRef e As String, ByRef P As Integer, ByRef e1 As Single, ByRef e2 As Single, ByRef FLen As Integer, ByRef Begin As Integer, v() As Single, ByVal Index As Integer, ByRef OK As Boolean, ByRef zEnd As Integer)
        Dim c As String
        Dim k As Integer
        Dim j As Integer
        ' An operator in first place, as in a leading minus, has no left operand and takes 0;
        ' Begin is then left as the caller passed it.
        If P = 1 Then
            e1 = 0
        Else
            ' Example: in "V001+V002" with P at 5, Begin is 1, the letter at position 1 is V, and
            ' the digits at 2 to 4 give v(1).
            Begin = P - 4
            c = Mid$(e, Begin + 1, 3)
            j = InStr("VCK", Mid$(e, Begin, 1))
            k = Val(c)
            If j = 1 Then e1 = v(k)
            If j = 2 Then
                If k > ALVAREL.Channels - 1 Then
                    OK = False
                    e1 = 0
                Else
                    e1 = zData(k)(Index)
                End If
            End If
            If j = 3 Then e1 = ALVAREL.UserVars(k)
        End If
        ' The right token starts at P+FLen-1: at P+1 for a one-character operator, and at P+2 for
        ' ">=", "<=" or "<>".
        c = Mid$(e, P + FLen, 3)
        j = InStr("VCK", Mid$(e, P + FLen - 1, 1))
        ' zEnd is P+FLen+1, moved one further when that character is a digit before the last; for
        ' "V001+V002" it goes from 8 to 9.
        zEnd = P + 1 + FLen
        If zEnd < Len(e) And Mid$(e, zEnd, 1) >= "0" And Mid$(e, zEnd, 1) <= "9" Then
            zEnd = zEnd + 1
        End If
        k = Val(c)
        If j = 1 Then e2 = v(k)
        If j = 2 Then
            If k > ALVAREL.Channels - 1 Then
                OK = False
                e2 = 0
            Else
                e2 = zData(k)(Index)
            End If
        End If
        If j = 3 Then e2 = ALVAREL.UserVars(k)
    End Sub

End Module
