' Evaluates spreadsheet-style formulas and applies conditional "If … Then … Else …" column
' transforms to the rows of the FrmSplitALVAREL.DGV1 grid. EvaluateSimpleExpression reduces an
' expression in stages: power, then multiplicative, then additive, then comparison, then boolean
' operators. At each step it replaces the leftmost operator and its two operands with a temporary
' "varNNN" name whose value is stored in SpreadSheet.Var. ConditionalTransform evaluates the
' condition for every filled row into a Boolean mask, then recomputes the target column for the
' rows where the mask is true. An Else clause is handled the same way with the mask inverted.
' Spread_GetTitle and Spread_SetTitle read and set column names, adding grid columns when the
' target nears the right edge.
Imports LibExpeData.Support
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms.DataVisualization.Charting
Imports NLog
Imports LibExpeData
Imports LibExpeDataUI
Imports LibDataAnalysis


Partial Public Module Module1

    ''' <summary>
    ''' Works by rewriting Express in place: each operator pair is handed to EvaluateOperator, and
    ''' its result is appended to SpreadSheet.Var at VarNum+1. Each reduction therefore uses one
    ''' more Var slot, and the caller's VarNum setting decides where the new temporaries land. A
    ''' Missing result from any step makes the whole expression Missing.
    ''' </summary>
    Public Function EvaluateSimpleExpression(Express As String, Index As Integer) As Single
        'a general procedure to evaluate spread operations
        'The following operations are implemented:

        'A_1_1   (row and col)
        'Indexed variables                      var001 thru varxxx
        'Curve constants K1, K2, etc            k3

        'Angle brackets     ( )

        'Arithmetic operators  ^, *, /, \, +, -
        'Comparitive operators >, < , =
        'Boolean operators  And, Or

        If Microsoft.VisualBasic.Left(Express, 1) = "(" Then Mid(Express, 1, 1) = " "
        ' The outer parentheses are blanked rather than removed, so the Trim below drops them.
        ' Only one enclosing pair is stripped; inner parentheses are left for EvaluateOperator to
        ' see.
        If Microsoft.VisualBasic.Right(Express, 1) = ")" Then Mid(Express, Len(Express), 1) = " "
        Express = LCase(Trim(Express))
        If Len(Express) < 7 Then
            Select Case Express
                ' The bare word "row" yields the row index passed in, as a number.
                Case "row" : Return Index
            End Select
        End If

        Dim FirstChr As Integer
        Dim LastChr As Integer
        Dim Col As Integer
        Dim InVar As Boolean
        Dim Pos As Integer
        Dim tBeg As Integer, tEnd As Integer
        Dim Start As Integer
        Dim s1 As String, s2 As String, s3 As String
        Dim Value As Single

        ' For short text, the value of a single operand is looked up. There is no Return here, so
        ' with no operators present the later stages find nothing and this Value is what the
        ' function returns.
        If Len(Express) < 7 Then
            'Test for a single variable name; var001-var999, Acol, K1-Kxx
            FirstChr = 0
            Pos = InStr(Express, "col")
            tBeg = InStr(Express, "var")
            tEnd = InStr(Express, "k")
            ' FirstChr becomes the position just after the token name: "var012" gives 4, and "k3"
            ' gives 2. A later token only wins if it starts beyond the current FirstChr.
            If Pos > FirstChr Then FirstChr = Pos + 3
            If tBeg > FirstChr Then FirstChr = tBeg + 3
            If tEnd > FirstChr Then FirstChr = tEnd + 1
            If FirstChr < 1 Then Return Missing
            If Len(Express) >= FirstChr Then
                ' Up to three characters after the token are read as the index. Mid("var012", 4,
                ' 3) = "012" gives 12, and "k3" gives 3.
                Col = CSng(Val(Mid(Express, FirstChr, 3)))
                If Pos > 0 Then
                    ' A grid cell with no value reads as "", which Val turns into 0. Only a
                    ' literal "." is treated as Missing.
                    If FrmSplitALVAREL.DGV1.Rows.Item(Index).Cells(Col).Value <> Nothing Then
                        s1 = FrmSplitALVAREL.DGV1.Rows.Item(Index).Cells(Col).Value.ToString
                    Else
                        s1 = ""
                    End If
                    If s1 = "." Then
                        Value = Missing
                    Else
                        Value = Val(s1)
                    End If
                End If
                ' "var" indexes the temporary/result store, while "k" indexes ALVAREL.UserVars.
                If tBeg > 0 Then Value = SpreadSheet.Var(Col)
                If tEnd > 0 Then Value = ALVAREL.UserVars(Col)
            Else
                'Only Row variablle    
                Return Missing
            End If
        End If


        'Create variables for every power term and then remove equation from   this   massive string
        InVar = True
        ' Pos is never advanced in this stage, so each pass finds the leftmost remaining "^" in
        ' the rewritten string.
        Pos = 1
        Do
            Pos = InStr(Pos, Express, "^")
            If Pos = 0 Then Exit Do
            FirstChr = 0
            ' The left operand starts at the latest col/var/k token found by searching backward
            ' from the operator. When none exists, FirstChr stays 0 and Math.Max below starts the
            ' slice at 1.
            Col = InStrRev(Express, "col", Pos)
            tBeg = InStrRev(Express, "var", Pos)
            tEnd = InStrRev(Express, "k", Pos)
            If Col > FirstChr Then FirstChr = Col
            If tBeg > FirstChr Then FirstChr = tBeg
            If tEnd > FirstChr Then FirstChr = tEnd
            LastChr = Len(Express)
            Col = InStr(Pos, Express, "col")
            tBeg = InStr(Pos, Express, "var")
            tEnd = InStr(Pos, Express, "k")
            ' The right operand ends five characters after a "col" or "var" token start, which
            ' covers a six-character name such as "var012". It ends three characters after a "k",
            ' and the nearest token after the operator is chosen.
            If Col > Pos Then If Col < LastChr Then LastChr = Col + 5
            If tBeg > Pos Then If tBeg < LastChr Then LastChr = tBeg + 5
            If tEnd > Pos Then If tEnd < LastChr Then LastChr = tEnd + 3
            ' Example: in "var001^var002*k1" the "^" is at 7. FirstChr is 1 and LastChr is 8+5 =
            ' 13, so s1 = "var001^var002". If VarNum becomes 3, Express is rewritten to
            ' "var003*k1".
            s1 = Mid(Express, Math.Max(FirstChr, 1), LastChr - Math.Max(FirstChr, 1) + 1)
            Value = EvaluateOperator(s1, Index)
            ' A Missing result aborts the stage, and the function then returns Missing. Otherwise
            ' the value is kept in the next Var slot.
            If Value <> Missing Then
                SpreadSheet.VarNum += 1
                SpreadSheet.Var(SpreadSheet.VarNum) = Value
                ' A three-digit suffix keeps the new name six characters long, matching the +5
                ' operand width used above. VarNum past 999 would break that width.
                s2 = Format(SpreadSheet.VarNum, "000")
                s2 = "var" + s2
                If FirstChr > 1 Then s1 = Trim(Microsoft.VisualBasic.Left(Express, FirstChr - 1)) Else s1 = ""
                If LastChr < Len(Express) Then
                    s3 = Trim(Mid(Express, LastChr + 1, Len(Express)))
                    ' The remainder is prefixed with a space only when it begins with a letter
                    ' (for example "and …"), so the new name does not fuse with a following word.
                    ' Operators and digits are joined directly.
                    If Microsoft.VisualBasic.Left(s3, 1) < "a" Then
                    Else
                        s3 = " " + s3
                    End If
                Else
                    s3 = ""
                End If
                Express = s1 + s2 + s3
            Else
                InVar = False
                Exit Do
            End If
        Loop
        If Not InVar Then Return Missing

        'Evaluate operators from left to right
        InVar = True
        ' This stage handles "*", "/" and "\" in the order they appear. Pos moves to each operator
        ' found, so the next search starts there in the rewritten text.
        Pos = 1
        FirstChr = 0
        LastChr = 0
        Do
            tBeg = InStr(Pos, Express, "*")
            FirstChr = InStr(Pos, Express, "/")
            LastChr = InStr(Pos, Express, "\")
            If tBeg = 0 And FirstChr = 0 And LastChr = 0 Then Exit Do
            Pos = Len(Express)
            If tBeg > 0 And tBeg < Pos Then Pos = tBeg
            If FirstChr > 0 And FirstChr < Pos Then Pos = FirstChr
            If LastChr > 0 And LastChr < Pos Then Pos = LastChr
            ' Pos still equal to Len means the nearest operator is the last character, so it has
            ' no right operand and the expression is treated as Missing.
            If Pos = Len(Express) Then
                InVar = False
                Exit Do
            End If
            tBeg = Pos
            FirstChr = 0
            Col = InStrRev(Express, "col", tBeg)
            Start = InStrRev(Express, "var", tBeg)
            LastChr = InStrRev(Express, "k", tBeg)
            If Col > FirstChr Then FirstChr = Col
            If Start > FirstChr Then FirstChr = Start
            If LastChr > FirstChr Then FirstChr = LastChr
            LastChr = Len(Express)
            Col = InStr(tBeg, Express, "col")
            Start = InStr(tBeg, Express, "var")
            tEnd = InStr(tBeg, Express, "k")
            If Col > tBeg Then If Col < LastChr Then LastChr = Col + 5
            If Start > tBeg Then If Start < LastChr Then LastChr = Start + 5
            If tEnd > tBeg Then If tEnd < LastChr Then LastChr = tEnd + 3
            s1 = Mid(Express, Math.Max(FirstChr, 1), LastChr - Math.Max(FirstChr, 1) + 1)
            Value = EvaluateOperator(s1, Index)
            If Value <> Missing Then
                SpreadSheet.VarNum += 1
                SpreadSheet.Var(SpreadSheet.VarNum) = Value
                s2 = Format(SpreadSheet.VarNum, "000")
                s2 = "var" + s2
                If FirstChr > 1 Then s1 = Microsoft.VisualBasic.Left(Express, FirstChr - 1) Else s1 = ""
                If LastChr < Len(Express) Then
                    s3 = Trim(Mid(Express, LastChr + 1, Len(Express)))
                    If Microsoft.VisualBasic.Left(s3, 1) < "a" Then
                    Else
                        s3 = " " + s3
                    End If
                Else
                    s3 = ""
                End If
                Express = s1 + s2 + s3
            Else
                InVar = False
                Exit Do
            End If
        Loop
        If Not InVar Then Return Missing

        'Evaluate operators from left to right
        InVar = True
        ' This is the additive stage, using the same leftmost-first splicing as above for "+" and
        ' "-".
        Pos = 1
        Do
            tBeg = InStr(Pos, Express, "+")
            FirstChr = InStr(Pos, Express, "-")
            If tBeg = 0 And FirstChr = 0 Then Exit Do
            LastChr = Len(Express)
            If tBeg > 0 And tBeg < LastChr Then LastChr = tBeg
            If FirstChr > 0 And FirstChr < LastChr Then LastChr = FirstChr
            If LastChr = Len(Express) Then
                InVar = False
                Exit Do
            End If
            Pos = LastChr
            FirstChr = 0
            Col = InStrRev(Express, "col", Pos)
            tBeg = InStrRev(Express, "var", Pos)
            tEnd = InStrRev(Express, "k", Pos)
            If Col > FirstChr Then FirstChr = Col
            If tBeg > FirstChr Then FirstChr = tBeg
            If tEnd > FirstChr Then FirstChr = tEnd
            LastChr = Len(Express)
            Col = InStr(Pos, Express, "col")
            tBeg = InStr(Pos, Express, "var")
            tEnd = InStr(Pos, Express, "k")
            If Col > Pos Then If Col < LastChr Then LastChr = Col + 5
            If tBeg > Pos Then If tBeg < LastChr Then LastChr = tBeg + 5
            If tEnd > Pos Then If tEnd < LastChr Then LastChr = tEnd + 3
            s1 = Mid(Express, Math.Max(FirstChr, 1), LastChr - Math.Max(FirstChr, 1) + 1)
            Value = EvaluateOperator(s1, Index)
            If Value <> Missing Then
                SpreadSheet.VarNum += 1
                SpreadSheet.Var(SpreadSheet.VarNum) = Value
                ' Str plus zero-padding produces the same three-digit "varNNN" name as Format(…,
                ' "000") in the earlier stages.
                s2 = Trim(Str(SpreadSheet.VarNum))
                Do Until Len(s2) >= 3
                    s2 = "0" + s2
                Loop
                s2 = "var" + s2
                If FirstChr > 1 Then s1 = Microsoft.VisualBasic.Left(Express, FirstChr - 1) Else s1 = ""
                If LastChr < Len(Express) Then
                    s3 = Trim(Mid(Express, LastChr + 1, Len(Express)))
                    If Microsoft.VisualBasic.Left(s3, 1) < "a" Then
                    Else
                        s3 = " " + s3
                    End If
                Else
                    s3 = ""
                End If
                Express = s1 + s2 + s3
            Else
                InVar = False
                Exit Do
            End If
        Loop
        If Not InVar Then Return Missing

        'Evaluate comparitive operators from left to right
        InVar = True
        ' This is the comparison stage. The slice runs from the left operand token to the end of
        ' the right one, so two-character operators such as "<=" or "<>" reach EvaluateOperator
        ' intact.
        Pos = 1
        tBeg = 0
        FirstChr = 0
        LastChr = 0
        Do
            tBeg = InStr(Pos, Express, ">")
            FirstChr = InStr(Pos, Express, "<")
            LastChr = InStr(Pos, Express, "=")
            If tBeg = 0 And FirstChr = 0 And LastChr = 0 Then Exit Do
            Pos = Len(Express)
            If tBeg > 0 And tBeg < Pos Then Pos = tBeg
            If FirstChr > 0 And FirstChr < Pos Then Pos = FirstChr
            If LastChr > 0 And LastChr < Pos Then Pos = LastChr
            If Pos = Len(Express) Then
                InVar = False
                Exit Do
            End If
            tBeg = Pos
            FirstChr = 0
            Col = InStrRev(Express, "col", tBeg)
            Start = InStrRev(Express, "var", tBeg)
            LastChr = InStrRev(Express, "k", tBeg)
            If Col > FirstChr Then FirstChr = Col
            If Start > FirstChr Then FirstChr = Start
            If LastChr > FirstChr Then FirstChr = LastChr
            LastChr = Len(Express)
            Col = InStr(tBeg, Express, "col")
            Start = InStr(tBeg, Express, "var")
            tEnd = InStr(tBeg, Express, "k")
            If Col > tBeg Then If Col < LastChr Then LastChr = Col + 5
            If Start > tBeg Then If Start < LastChr Then LastChr = Start + 5
            If tEnd > tBeg Then If tEnd < LastChr Then LastChr = tEnd + 3
            s1 = Mid(Express, Math.Max(FirstChr, 1), LastChr - Math.Max(FirstChr, 1) + 1)
            Value = EvaluateOperator(s1, Index)
            If Value <> Missing Then
                SpreadSheet.VarNum += 1
                SpreadSheet.Var(SpreadSheet.VarNum) = Value
                s2 = Trim(Str(SpreadSheet.VarNum))
                Do Until Len(s2) >= 3
                    s2 = "0" & s2
                Loop
                s2 = "var" + s2
                If FirstChr > 1 Then s1 = Microsoft.VisualBasic.Left(Express, FirstChr - 1) Else s1 = ""
                If LastChr < Len(Express) Then
                    s3 = Trim(Mid(Express, LastChr + 1, Len(Express)))
                    If Microsoft.VisualBasic.Left(s3, 1) < "a" Then
                    Else
                        s3 = " " + s3
                    End If
                Else
                    s3 = ""
                End If
                Express = s1 + s2 + s3
            Else
                InVar = False
                Exit Do
            End If
        Loop
        If Not InVar Then Return Missing


        'Evaluate boolean operators from left to right
        InVar = True
        ' This is the boolean stage. "and" and "or" are matched as plain substrings, whichever
        ' comes first.
        Pos = 1
        Do
            FirstChr = InStr(Pos, Express, "and")
            tBeg = InStr(Pos, Express, "or")
            If FirstChr = 0 And tBeg = 0 Then Exit Do
            LastChr = Len(Express)
            If FirstChr > 0 And FirstChr < LastChr Then LastChr = FirstChr
            If tBeg > 0 And tBeg < LastChr Then LastChr = tBeg
            If LastChr = Len(Express) Then
                InVar = False
                Exit Do
            End If
            Pos = LastChr
            tBeg = 0
            ' Here tBeg, not FirstChr, holds the left operand's start, because FirstChr is reused
            ' for the "k" search.
            Col = InStrRev(Express, "col", Pos)
            Start = InStrRev(Express, "var", Pos)
            FirstChr = InStrRev(Express, "k", Pos)
            If Col > tBeg Then tBeg = Col
            If Start > tBeg Then tBeg = Start
            If FirstChr > tBeg Then tBeg = FirstChr
            LastChr = Len(Express)
            Col = InStr(Pos, Express, "col")
            Start = InStr(Pos, Express, "var")
            tEnd = InStr(Pos, Express, "k")
            If Col > Pos Then If Col < LastChr Then LastChr = Col + 5
            If Start > Pos Then If Start < LastChr Then LastChr = Start + 5
            If tEnd > Pos Then If tEnd < LastChr Then LastChr = tEnd + 3
            s1 = Mid(Express, Math.Max(tBeg, 1), LastChr - Math.Max(tBeg, 1) + 1)
            Value = EvaluateOperator(s1, Index)
            If Value <> Missing Then
                SpreadSheet.VarNum += 1
                SpreadSheet.Var(SpreadSheet.VarNum) = Value
                s2 = Trim(Str(SpreadSheet.VarNum))
                Do Until Len(s2) >= 3
                    s2 = "0" & s2
                Loop
                s2 = "var" + s2
                If tBeg > 1 Then s1 = Microsoft.VisualBasic.Left(Express, tBeg - 1) Else s1 = ""
                If LastChr < Len(Express) Then
                    s3 = Trim(Mid(Express, LastChr + 1, Len(Express)))
                    If Microsoft.VisualBasic.Left(s3, 1) < "a" Then
                    Else
                        s3 = " " + s3
                    End If
                Else
                    s3 = ""
                End If
                Express = s1 + s2 + s3
            Else
                InVar = False
                Exit Do
            End If
        Loop
        If Not InVar Then Return Missing
        ' Value holds the result of the last reduction, or the single-operand lookup when no
        ' operator was present.
        Return Value
    End Function

    ''' <summary>
    ''' Evaluates the condition once per filled row into Actuator. Only rows whose condition is true
    ''' are recomputed in the Then column. When an Else clause exists, the inverted mask drives a
    ''' second column assignment. All other rows keep their existing value, or "." when the column
    ''' is new.
    ''' </summary>
    Public Sub ConditionalTransform(Express As String)
        'Supports the special case of the If than operator that transforms an entire column of spreadsheet data
        'Java language like implementation
        'Conditional expressions can be nested through the use of the Else keyword.
        'Syntax to conditionally tranform a column:

        'If Xi > 0.5 Then A_7 = i**2

        'Syntax to conditionally tranform a column and if false a second column:

        'If Xi > 0.5 Then A_7 = i**2 Else A_5 = 0.6*i

        'If Ivar = 1 Then C_4 = "Hello"

        'If Xi > 0.5 Then A_7 = i**2 Else If Xi >0.25 then A_5 = i**3 Else A_6 = 0.0

        'Valid conditional operators =, <>, <, <=, > , >=

        '>,  <,  <=,  >=,  =,  <>
        If Express = "" Then Exit Sub
        ' The original-case text is kept so the Else clause, and any new column title it creates,
        ' retains its case.
        Dim SS As String = Express
        Express = LCase(Express)
        If Microsoft.VisualBasic.Left(LCase(Express), 3) <> "if " Then Exit Sub
        If InStr(LCase(Express), " then ") < 2 Then Exit Sub
        ' Pos is the position of the space before "then". For example, in "if x > 1 then a = 2" it
        ' is 9.
        Dim Pos As Integer = InStr(LCase(Express), " then ")
        Dim BoolExpress As String
        Dim AssignExpress As String
        If Pos > 3 Then
            ' Mid(…, 3, Pos-3) takes the text between "if" and " then ", so the example gives "x >
            ' 1" after Trim.
            BoolExpress = Trim(Mid(Express, 3, Pos - 3))
        Else
            Exit Sub
        End If
        ' Before translating, VarNum is reset to 0. A trial translation that returns "" aborts
        ' before any cell changes. VarStart is then set to one past the slots this translation
        ' used.
        SpreadSheet.VarStart = 0
        SpreadSheet.VarNum = 0
        AssignExpress = TranslateExpression(BoolExpress)
        If AssignExpress = "" Then Exit Sub
        SpreadSheet.VarStart = SpreadSheet.VarNum + 1
        ' Both arrays are sized from the grid's row count plus two, so any row index up to
        ' RowCount is in range.
        Dim Actuator(FrmSplitALVAREL.DGV1.RowCount + 1) As Boolean
        SpreadSheet.MeLocal = New Single(FrmSplitALVAREL.DGV1.RowCount + 1) {}
        Dim RowStart As Integer = 0
        Dim LastFullRow As Integer
        ' The scan stops at the first row whose column 0 cell is empty, and the row before it is
        ' the last filled row. If every row is filled, the loop ends at RowCount and the result is
        ' RowCount-1.
        For LastFullRow = 0 To FrmSplitALVAREL.DGV1.RowCount - 1
            If Spread_GetCell(LastFullRow, 0) = "" Then Exit For
        Next
        LastFullRow = LastFullRow - 1
        ' This case is reached when column 0 holds at most one filled row.
        If LastFullRow < 1 Then
            MsgBox("Rectangular array of real data Not found.", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim tcolumn As Integer
        Dim tRow As Integer
        Dim tExpression As String
        Dim Value As Single
        Dim tstring As String
        For tRow = RowStart To LastFullRow
            ' Var(101) is loaded with the current row index before each row is translated and
            ' evaluated.
            SpreadSheet.Var(101) = tRow
            tExpression = TranslateExpression(BoolExpress)
            Value = Evaluate(tExpression, tRow)
            ' Any nonzero result counts as true.
            Actuator(tRow) = Value <> 0
        Next tRow
        ' Adding 5 moves from the space before "then" to the space after it. Trim then drops that
        ' space.
        Pos += 5
        ' With nothing after "then", the sub returns after computing the mask but without changing
        ' any cell.
        If Len(Express) <= Pos Then Exit Sub
        Express = Trim(Mid(Express, Pos, Len(Express)))

        Pos = InStr(LCase(Express), " else ")
        If Pos < 1 Then Pos = Len(Express)
        ' Without " else ", the whole remainder is the assignment. Otherwise the text up to the
        ' space before "else" is used.
        AssignExpress = Trim(Microsoft.VisualBasic.Left(Express, Pos))
        Pos = InStr(AssignExpress, "=")
        ' The first "=" must have a name before it and an expression after it.
        If Pos < 2 Or Pos = Len(AssignExpress) Then Exit Sub
        ' Express was lowercased, so this name, and any new column titled from it, is lowercase.
        Dim RealColumn As String = Trim(Microsoft.VisualBasic.Left(AssignExpress, Pos - 1))
        AssignExpress = Trim(Mid(AssignExpress, Pos + 1, Len(AssignExpress)))
        'Test for new column
        Dim columnExists As Boolean = False
        ' Column names are matched case-insensitively. The scan stops at the first unnamed column,
        ' which becomes the target when no name matches.
        For tcolumn = 0 To FrmSplitALVAREL.DGV1.ColumnCount - 1
            If FrmSplitALVAREL.DGV1.Columns(tcolumn).Name Is Nothing Then Exit For
            tstring = LCase(Trim(FrmSplitALVAREL.DGV1.Columns(tcolumn).Name.ToString))
            If tstring = "" Then Exit For
            If LCase(RealColumn) = tstring Then
                columnExists = True
                Exit For
            End If
        Next
        ' The target is either the matching column or the first unnamed column. If all columns are
        ' named, it is ColumnCount, and Spread_SetTitle then adds one.
        Dim xcolumn As Integer = tcolumn
        ' Column 0 is never used as a target, since it defines which rows are filled.
        If xcolumn < 1 Then
            MsgBox("Rectangular array of real data Not found.", MsgBoxStyle.Information)
            Exit Sub
        End If
        'Set the complete expulsion of prior data to "."
        SpreadSheet.MeLocal = New Single(FrmSplitALVAREL.DGV1.RowCount + 1) {}
        ' The array starts as all Missing, so rows not loaded or recomputed are written as ".".
        For tRow = RowStart To LastFullRow
            SpreadSheet.MeLocal(tRow) = Missing
        Next
        If Not columnExists Then
            Spread_SetTitle(xcolumn, RealColumn)
        Else
            For tRow = RowStart To LastFullRow
                ' Loading existing values stops at the first empty cell. Rows below it are written
                ' as "." unless their condition is true.
                If Spread_GetCell(tRow, xcolumn) = "" Then Exit For
                If Spread_GetCell(tRow, xcolumn) = "." Then Continue For
                tstring = Trim(Spread_GetCell(tRow, xcolumn))
                If tstring = "." Then SpreadSheet.MeLocal(tRow) = Missing Else SpreadSheet.MeLocal(tRow) = Val(tstring)
            Next
        End If

        SpreadSheet.VarStart = 0
        SpreadSheet.VarNum = 0
        tExpression = TranslateExpression(AssignExpress)
        If tExpression = "" Then Exit Sub
        SpreadSheet.VarStart = SpreadSheet.VarNum + 1
        ' Only rows whose condition was true get a new value. Each is retranslated with its own
        ' row index in Var(101).
        For tRow = RowStart To LastFullRow
            SpreadSheet.Var(101) = tRow
            If Actuator(tRow) Then
                tExpression = TranslateExpression(AssignExpress)
                SpreadSheet.MeLocal(tRow) = Evaluate(tExpression, tRow)
            End If
        Next
        ' Every row in the range is written back, not just the changed ones. Format with an empty
        ' pattern gives the general numeric form.
        For tRow = RowStart To LastFullRow
            If SpreadSheet.MeLocal(tRow) <> Missing Then
                Spread_SetCell(tRow, xcolumn, Format(SpreadSheet.MeLocal(tRow), ""))
            Else
                Spread_SetCell(tRow, xcolumn, ".")
            End If
        Next

        'test for no Else clause
        Express = SS
        ' The Else clause is searched in the original text. A " else " within its last five
        ' characters counts as having no Else clause.
        Pos = InStr(LCase(Express), " else ")
        If Pos < 1 Or Pos > Len(Express) - 5 Then
        Else
            ' Pos+5 lands on the space after "else". The clause is everything after the first "
            ' else ", split at its first "=" below.
            AssignExpress = Trim(Mid(Express, Pos + 5, Len(Express)))
            'Process the else clause in this expression
            'Realize that some spread cells for some rows have been changed in the assign expression
            For tRow = RowStart To LastFullRow
                ' Inverting the mask sends the rows whose condition was false to this clause.
                Actuator(tRow) = Not Actuator(tRow)
            Next
            Pos = InStr(AssignExpress, "=")
            If Pos < 2 Or Pos = Len(AssignExpress) Then Exit Sub
            RealColumn = Trim(Microsoft.VisualBasic.Left(AssignExpress, Pos - 1))
            AssignExpress = Trim(Mid(AssignExpress, Pos + 1, Len(AssignExpress)))
            'Test for new column
            columnExists = False
            ' Names are compared through Spread_GetTitle, which returns "" for an unnamed column,
            ' so this scan also stops at the first unnamed column.
            For tcolumn = 0 To FrmSplitALVAREL.DGV1.ColumnCount - 1
                tstring = LCase(Spread_GetTitle(tcolumn))
                If tstring = "" Then Exit For
                If LCase(RealColumn) = tstring Then
                    columnExists = True
                    Exit For
                End If
            Next
            xcolumn = tcolumn
            If xcolumn < 1 Then
                MsgBox("Rectangular array of real data Not found.", MsgBoxStyle.Information)
                Exit Sub
            End If
            SpreadSheet.MeLocal = New Single(FrmSplitALVAREL.DGV1.RowCount + 1) {}
            'Set the complete expulsion of prior data to "."
            For tRow = RowStart To LastFullRow
                SpreadSheet.MeLocal(tRow) = Missing
            Next
            If Not columnExists Then
                Spread_SetTitle(xcolumn, RealColumn)
            Else
                For tRow = RowStart To LastFullRow
                    If Spread_GetCell(tRow, xcolumn) = "" Then Exit For
                    If Spread_GetCell(tRow, xcolumn) = "." Then Continue For
                    ' Unlike the Then branch, cells are passed to Val without trimming.
                    SpreadSheet.MeLocal(tRow) = Val(Spread_GetCell(tRow, xcolumn))
                Next
            End If

            SpreadSheet.VarStart = 0
            SpreadSheet.VarNum = 0
            tExpression = TranslateExpression(AssignExpress)

            If tExpression = "" Then Exit Sub
            SpreadSheet.VarStart = SpreadSheet.VarNum + 1
            For tRow = RowStart To LastFullRow
                SpreadSheet.Var(101) = tRow
                If Actuator(tRow) Then
                    tExpression = TranslateExpression(AssignExpress)
                    SpreadSheet.MeLocal(tRow) = Evaluate(tExpression, tRow)
                End If
            Next
            For tRow = RowStart To LastFullRow
                If SpreadSheet.MeLocal(tRow) <> Missing Then
                    Spread_SetCell(tRow, xcolumn, Format(SpreadSheet.MeLocal(tRow), ""))

                Else
                    Spread_SetCell(tRow, xcolumn, ".")
                End If
            Next
        End If
        ' These flags are reached only when the sub runs to the end. Every early Exit Sub skips
        ' them.
        SpreadSheet.IsSaved = False
        SpreadSheet.IsModified = True
    End Sub

    ''' <summary>
    ''' Returns "" for a column with no Name, which lets callers use "" as the end-of-named-columns
    ''' marker.
    ''' </summary>
    Public Function Spread_GetTitle(ColumnNumber As Integer) As String
        If FrmSplitALVAREL.DGV1.Columns(ColumnNumber).Name Is Nothing Then Return ""
        Return Trim(FrmSplitALVAREL.DGV1.Columns(ColumnNumber).Name.ToString)
    End Function

    Public Function Spread_SetTitle(ColumnNumber As Integer, Title As String) As Boolean
        ' When the target is within five columns of the grid's right edge, one more column is
        ' added first. This keeps a margin, unless SpreadSheet.Col exceeds 1000, in which case the
        ' title is not set and False is returned.
        If ColumnNumber >= FrmSplitALVAREL.DGV1.ColumnCount - 5 Then
            If SpreadSheet.Col > 1000 Then Return False
            FrmSplitALVAREL.DGV1.Columns.Add("", "")
        End If
        FrmSplitALVAREL.DGV1.Columns(ColumnNumber).Name = Title
        Return True
    End Function


End Module
