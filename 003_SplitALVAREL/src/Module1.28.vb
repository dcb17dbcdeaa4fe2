' Evaluates text formulas into Single values for rows of FrmSplitALVAREL.DGV1, returning the
' Missing value whenever a step fails. Evaluate repeatedly picks the deepest parenthesised group
' and evaluates its content through EvaluateSimpleExpression. It stores that number in
' SpreadSheet.Var and rewrites the group as a three-digit varNNN token, so each pass sees a
' flatter formula. When a short name precedes the group, the stored value goes through Fernct,
' which reads a var, col or k argument and applies a named math function. EvaluateOperator splits
' one expression at its first operator and combines two operands obtained from GetValue.
Imports ExpeDataDll.DataUtil
Imports System.Math

Partial Public Module Module1


    '###########################################################################################################################################################
    '   Evaluate Expression


    Public Function EvaluateOperator(ByVal Express As String, ByVal Index As Integer) As Single
        ' Splits Express at the first operator character found left to right, evaluates the text
        ' on each side with GetValue for row Index and combines the two. Unsplittable text, a
        ' Missing operand or division by zero yields Missing.
        Dim I, J As Integer
        Dim K As Integer
        Dim Operateur As String
        Dim Operand1 As Single
        Dim Operand2 As Single
        Dim Temp As String
        Dim St As String
        Dim Resultat As Single
        Dim Length As Integer

        Temp = ""
        Length = Len(Express)
        ' With no operator character the loop ends with K = Length + 1, which the word-operator
        ' branch below tests; an empty string leaves Temp empty.
        For K = 1 To Length
            Temp = Mid(Express, K, 1)
            If InStr("-+*/\^><=", Temp) > 0 Then
                Exit For
            End If
        Next
        If Temp = "" Then
            EvaluateOperator = Missing
            Exit Function
        End If
        Express = LCase(Express)
        Resultat = Missing
        Operateur = ""
        ' Word operators are looked up only when no symbol operator exists. Because "or" is
        ' searched after "and", the Or split wins when both occur, and K > 1 requires some left
        ' operand before the word.
        If K > Len(Express) Then
            K = InStr(Express, "and")
            If K > 1 Then
                Operateur = "And"
                I = K - 1
                ' J points just past the word; for "1 and 3", K = 3, the left text is "1 " and the
                ' right text starts at 6.
                J = K + 3
                If J > Len(Express) Then
                    EvaluateOperator = Missing
                    Exit Function
                End If
            End If

            K = InStr(Express, "or")
            If K > 1 Then
                Operateur = "Or"
                I = K - 1
                J = K + 2
                If J > Len(Express) Then
                    EvaluateOperator = Missing
                    Exit Function
                End If
            End If
            If Operateur = "" Then
                EvaluateOperator = Missing
                Exit Function
            End If
        Else
            I = K - 1
            J = K + 1
            Operateur = Temp
            If Operateur = ">" Then
                Temp = Mid(Express, K + 1, 1)
                If Temp = "=" Then
                    Operateur = Operateur & "="
                    J = J + 1
                End If
            End If
            If Operateur = "<" Then
                Temp = Mid(Express, K + 1, 1)
                If Temp = "=" Then
                    Operateur = Operateur & "="
                    J = J + 1
                End If
                If Temp = ">" Then
                    Operateur = Operateur & ">"
                    J = J + 1
                End If
            End If
        End If
        St = Trim(LCase(Left(Express, I)))
        Operand1 = GetValue(St, Index)
        St = Trim(LCase(Mid(Express, J, Len(Express))))
        Operand2 = GetValue(St, Index)
        If Operand1 = Missing Or Operand2 = Missing Then
            EvaluateOperator = Missing
            Exit Function
        End If
        Resultat = Missing
        Select Case Operateur
            Case "+"
                Resultat = Operand1 + Operand2
            Case "-"
                Resultat = Operand1 - Operand2
            Case "*"
                Resultat = Operand1 * Operand2
            Case "/"
                If Operand2 <> 0 Then
                    Resultat = Operand1 / Operand2
                End If
            Case "\"
                If Operand2 <> 0 Then
                    ' Int floors rather than truncates, so 7 \ 2 gives 3 but -7 \ 2 gives -4.
                    Resultat = Int(Operand1 / Operand2)
                End If
            Case "^"
                Resultat = Operand1 ^ Operand2
            ' Equality allows a 1E-6 tolerance for Single rounding, whereas <> below compares
            ' exactly.
            Case "="
                Resultat = Abs(Operand1 - Operand2) < 0.000001
            ' Comparison results are Booleans converted to Single, so true becomes -1 and false
            ' becomes 0, which also suits the bitwise And/Or on whole numbers below.
            Case ">"
                Resultat = (Operand1 > Operand2)
            Case ">="
                Resultat = (Operand1 >= Operand2)
            Case "<"
                Resultat = (Operand1 < Operand2)
            Case "<="
                Resultat = (Operand1 <= Operand2)
            Case "<>"
                Resultat = Operand1 <> Operand2
            Case "And"
                Resultat = CLng(Operand1) And CLng(Operand2)
            Case "Or"
                Resultat = CLng(Operand1) Or CLng(Operand2)
        End Select

        EvaluateOperator = Resultat
    End Function


    '#################################################################################################################################################
    Public Function Evaluate(ByVal Express As String, ByVal Index As Integer) As Single
        ' Reduces a parenthesised formula one innermost group per pass until none remain, then
        ' evaluates the rest with EvaluateSimpleExpression.
        Dim I, J, K As Integer
        Dim Operateur As String
        Dim Operand1 As Single
        Dim Operand2 As Single
        Dim Temp As String
        Dim St As String
        Dim Resultat As Single
        Dim Length As Integer
        Dim N As Integer
        Dim Formula As String

        Formula = LCase(Trim(Express))
        ' Slot numbering restarts from VarStart on each call, so tokens from an earlier formula
        ' are reused by this one.
        SpreadSheet.Var(102) = Missing
        SpreadSheet.VarNum = SpreadSheet.VarStart
        ' Without any parenthesis, the untrimmed, original-case text goes straight to
        ' EvaluateSimpleExpression.
        K = InStr(Express, "(")
        If K = 0 Then
            Evaluate = EvaluateSimpleExpression(Express, Index)
            Exit Function
        End If
        Do
            I = 0
            J = 0
            K = 0
            N = 0
            Length = Len(Formula)
            For N = 1 To Length
                Operateur = Mid(Formula, N, 1)
                If Operateur = "(" Then I += 1
                If Operateur = ")" Then I -= 1
                If I > J Then
                    J = I
                    K = N
                End If
            Next
            If J = 0 Then
                Resultat = EvaluateSimpleExpression(Formula, Index)
                Exit Do
            End If
            If K = Len(Formula) Then
                Resultat = Missing
                Exit Do
            End If
            ' The first ")" after K closes the innermost group. N < K + 4 rejects a missing ")" (N
            ' = 0) and any group with fewer than three characters inside, so "(5)" fails.
            N = InStr(K + 1, Formula, ")")
            If N < K + 4 Then
                Resultat = Missing
                Exit Do
            End If
            St = Trim(Mid(Formula, K + 1, N - K - 1))
            Resultat = EvaluateSimpleExpression(St, Index)
            If Resultat = Missing Then Exit Do
            ' The inner value gets its own slot so that Fernct can read it back by number.
            SpreadSheet.VarNum += 1
            SpreadSheet.Var(SpreadSheet.VarNum) = Resultat
            J = K - 1
            If J < 1 Then J = 1

            ' A letter just before "(" marks a function call. FindNextFun searches from up to five
            ' characters back, and a name of two to four characters between J and K is rebuilt as
            ' name(varNNN) for Fernct. K then moves to J so that the name is replaced along with
            ' the group.
            If Mid(Formula, J, 1) >= "a" Then
                J = K - 5
                If J < 1 Then J = 1
                J = FindNextFun(J, Formula)
                If J > 0 Then
                    If (K - J > 1) And (K - J < 5) Then
                        St = Mid(Formula, J, K - J)
                        Operateur = St & "(var"
                        St = Trim(Str(SpreadSheet.VarNum))
                        ' Padding to three digits matches Fernct, which reads exactly three
                        ' characters after "var".
                        Do While Len(St) < 3
                            St = "0" & St
                        Loop
                        Operateur = Operateur & St & ")"
                        Resultat = Fernct(Operateur, Index)
                        If Resultat = Missing Then Exit Do
                        K = J
                    End If
                End If
            End If
            Operateur = ""
            If K > 1 Then
                Operateur = Left(Formula, K - 1)
            End If
            ' The final value, which is the function result when one was applied, goes into a
            ' fresh slot and the whole group is replaced by its token. For "2*(3+4)" with VarNum
            ' at 10, the inner value lands in slot 11, this store uses slot 12, and the text
            ' becomes "2*var012".
            SpreadSheet.VarNum += 1
            SpreadSheet.Var(SpreadSheet.VarNum) = Resultat
            St = Trim(Str(SpreadSheet.VarNum))
            Do While Len(St) < 3
                St = "0" & St
            Loop
            St = "var" & St
            Temp = ""
            If N < Len(Formula) Then
                Temp = Trim(Mid(Formula, N + 1, Len(Formula) - N + 1))
                ' The space keeps the token's digits apart from a following word operator such as
                ' "and".
                If Left(Temp, 1) >= "a" Then Temp = " " & Temp
            End If
            Formula = Operateur & St & Temp
        Loop
        Evaluate = Resultat
        ' Only the parenthesised path reaches this line; the early return above leaves IsSaved
        ' untouched.
        SpreadSheet.IsSaved = False
    End Function


    '################################################################################################################################################
    Public Function Fernct(ByVal Express As String, ByVal Index As Integer) As Single
        ' Applies the function named before "(" to one argument. The argument forms are tried in
        ' order: varNNN reads SpreadSheet.Var, colNNN reads column NNN of DGV1 row Index, and kNNN
        ' reads ALVAREL.UserVars. An unknown name or unusable argument gives Missing.
        Dim I, J As Integer
        Dim K As Integer
        Dim Operateur As String
        Dim Operand1 As Single
        Dim Operand2 As Single
        Dim Temp As String
        Dim St As String
        Dim Resultat As Single

        Express = Trim(LCase(Express))
        I = InStr(Express, "(")
        ' I < 3 requires at least two characters of name before the parenthesis.
        If I < 3 Then
            Fernct = Missing
            Exit Function
        End If
        Operateur = Left(Express, I - 1)
        J = 0
        J = InStr(I, Express, "var")
        Operand1 = Missing
        If J > I Then
            ' Six characters must follow the start of "var", enough for three digits and the
            ' closing parenthesis; "sin(var012)" has J = 5 and length 11.
            If Len(Express) - J < 6 Then
                Fernct = Missing
                Exit Function
            End If
            Operand1 = Val(Mid(Express, J + 3, 3))
            Operand1 = SpreadSheet.Var(Operand1)
            If Operand1 = Missing Then
                Fernct = Missing
                Exit Function
            End If
        End If
        If J = 0 Then
            J = InStr(I, Express, "col")
            If J > I Then
                If Len(Express) - J < 6 Then
                    Fernct = Missing
                    Exit Function
                End If
                Operand1 = Val(Mid(Express, J + 3, 3))
                If FrmSplitALVAREL.DGV1.Rows(Index).Cells(CInt(Operand1)).Value <> Nothing Then
                    St = FrmSplitALVAREL.DGV1.Rows(Index).Cells(CInt(Operand1)).Value.ToString()
                Else
                    St = ""
                End If
                ' A cell holding "." counts as missing data, while an empty cell gives Val("") = 0
                ' and so counts as zero.
                If St = "." Then
                    Operand1 = Missing
                Else
                    Operand1 = Val(St)
                End If
                If Operand1 = Missing Then
                    Fernct = Missing
                    Exit Function
                End If
            End If
        End If
        If J = 0 Then
            J = InStr(I, Express, "k")
            If J > I Then
                ' The k form needs three digits and ")" after the letter, hence at least four
                ' characters after J.
                If Len(Express) - J < 4 Then
                    Fernct = Missing
                    Exit Function
                End If
                Operand1 = Val(Mid(Express, J + 1, 3))
                Operand1 = ALVAREL.UserVars(Operand1)
            End If
        End If
        If Operand1 = Missing Then
            Fernct = Missing
            Exit Function
        End If
        Resultat = Missing
        Select Case Operateur

            Case "sqr"
                If Operand1 >= 0 Then Resultat = Sqrt(Operand1)
            Case "ln"
                If Operand1 > 0 Then Resultat = Log(Operand1)
            Case "log"
                ' The base-10 logarithm is computed as ln(x) / ln(10). Non-positive input leaves
                ' Resultat Missing here and for ln, as does negative input for sqr.
                If Operand1 > 0 Then Resultat = Log(Operand1) / CSng(Log(10))
            Case "exp"
                Resultat = Exp(Operand1)
            Case "sin"
                Resultat = Sin(Operand1)
            Case "asn"
                Resultat = Asin(Operand1)
            Case "cos"
                Resultat = Cos(Operand1)
            Case "tan"
                Resultat = Tan(Operand1)
            Case "atn"
                Resultat = Atan(Operand1)
            Case "abs"
                Resultat = Abs(Operand1)
            Case "fix"
                Resultat = Fix(Operand1)
            ' Fix truncates toward zero while Int floors, so for -2.5 fix gives -2, int gives -3
            ' and frac gives 0.5.
            Case "int"
                Resultat = Int(Operand1)
            Case "frac"
                Resultat = Operand1 - Int(Operand1)
            Case "rnd"
                ' Rnd returns a value in [0, 1), which is scaled by the argument.
                Resultat = Rnd() * Operand1
            Case "sgn"
                Select Case Operand1
                    Case Is > 0
                        Resultat = 1
                    Case 0
                        Resultat = 0
                    Case Else
                        Resultat = -1
                End Select
            Case Else
                Resultat = Missing
        End Select

        Fernct = Resultat
    End Function
End Module
