Option Strict Off
Option Explicit On



Partial Module Module1

    Public Function Interpret_NadZenLev(ByVal a As String) As Boolean
        Dim i, FoundAt As Integer

        'BLANK OUT TABS AND LEFT AND RIGHT MARKER ARGUMENTS
        a = Replace(a, vbTab, " ") 'BLANK OUT TABS
        a = Replace(a, " = ", " ") 'BLANK OUT EQUAL SIGN
        a = Replace(a, "  ", " ")
        Dim saflags() As String
        saflags = Split(LCase(a), Chr(32))
        Dim n1 As Integer = UBound(saflags)
        ' The array is grown to twice its upper bound so the saflags(i + 1) lookups below stay
        ' inside it when a flag is the last word.
        ReDim Preserve saflags(n1 * 2)


        Dim i1, i2 As Integer
        Dim n As Integer
        Dim SB, SE As Single
        Dim tLeft, tRight As String
        Dim tStr As String
        Dim MarkerSample As Double

        i1 = -1 : i2 = -1
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            'OVER-RIDE THAT BARF OF AN OPTION IF A SELECTION EXISTS 

            i1 = zCursor.FromSample : i2 = zCursor.ToSample
        Else
            i1 = GetStringParameterInteger(a, "from")
            i2 = GetStringParameterInteger(a, "to")

        End If

        ' Without from/to the search runs over the cursor range.
        If i1 < 0 Then i1 = zCursor.FromSample
        If i2 < 0 Then i2 = zCursor.ToSample
        If i2 >= ALVAREL.Samples Then i2 = ALVAREL.Samples - 1

        Dim chan As Integer = ALVAREL.Active
        Dim i0 As Integer = i1
        Dim i3 As Integer = i2
        Dim n2 As Integer
        Dim LeftS As Integer

        LeftS = ALVAREL.Samples
        ' Both markers start as these sentinels. If both are still unchanged at the marker step,
        ' no marker was named and the command fails.
        tLeft = "vog" : tRight = "gle"

        'CYCLE THROUGH LIST OF FLAGS AND SEE IF ANY HAVE A LEFT OR RIGHT MARKER ARGUMENT
        For i = 1 To n1
            Select Case saflags(i)
                Case "samples", "width"
                    i = i + 1
                    tStr = saflags(i)
                    tStr = ScanForParameter(tStr)
                    tStr = ScanForRemarksParameter(tStr)
                    n2 = GetValue(tStr, 0)
                Case "betweenmarkers", "next_markers", _
                 "nextmarkers", "between_markers"
                    tLeft = Macro.LastLeft
                    tRight = Macro.LastRight
                Case "marker1", "marker_1", "left_marker", "left"
                    tLeft = saflags(i + 1)
                    i = i + 1
                Case "marker2", "marker_2", "right_marker", "right"
                    tRight = saflags(i + 1)
                    i = i + 1
            End Select
        Next i

        Select Case saflags(1)
            Case "zenith"
                n = -1
            Case "nadir"
                n = 0
            Case "level", "most_level"
                n = 1
            Case "betweenmarkers", "nextmarkers", "next_markers", "between_markers"

                If tLeft = "" Or tRight = "" Then Return False

                'NOW GET INTO SOME SERIOUS GREAT APE MARKER PAIR STUFF IF IT HAS TO BE DONE
                'TO SET THE CURSOR INTERVAL
                ';1996 NOV St Louis Hyatt
                If tLeft & tRight = "voggle" Then Return False

                'IF A MARKER PAIR HAS BEEN CALLED AFTER A TREND, THEN PICK UP THE TREND
                'AFTER THE NEXT LEFT MARKER IN THE LIST.
                If saflags(1) = "nextmarkers" Or saflags(1) = "next_markers" Then
                    ' next_markers resumes just past the right marker of the last pair when that
                    ' marker lies at or beyond the selection end. The search then runs to the last
                    ' sample.
                    If Macro.LastMarker >= i3 And i3 < ALVAREL.Samples - 1 Then
                        i0 = Macro.LastMarker + 1
                        i3 = ALVAREL.Samples - 1
                    End If
                End If


                'look for the left marker
                Dim LeftAdr, RightAdr As Integer

                tStr = ""
                For i = 0 To UBound(Markers)
                    ' Each marker packs a label code times 1000000 plus its sample position. For
                    ' example, 66000250 gives position 250 and code 66, which reads as "b", as the
                    ' lower-cased command names it. Codes outside 0 to 128 read as "?".
                    MarkerSample = Markers(i) Mod 1000000
                    SB = Markers(i) \ 1000000

                    If MarkerSample >= i0 And MarkerSample <= i3 Then
                        If SB >= 0 And SB <= 128 Then tStr = LCase(Chr(SB)) Else tStr = "?"
                        If tStr = tLeft Then Exit For
                    End If
                Next i
                ' On a miss the loop ends with tStr holding the last label examined, so comparing
                ' it again tells found from not found. On a hit MarkerSample still holds the match
                ' position. The first match in array order wins.
                If tStr <> tLeft Then
                    MsgBox("Left Marker not found.")
                    ' LastMarker is cleared so a later next_markers does not resume from a stale
                    ' position.
                    Macro.LastMarker = 0
                    Return False
                Else
                    LeftAdr = MarkerSample
                    For i = 0 To UBound(Markers) 'LOOK FOR RIGHT MARKER
                        MarkerSample = Markers(i) Mod 1000000
                        SE = Markers(i) \ 1000000
                        ' The right marker must lie strictly after the left one and no later than
                        ' the end of the search range.
                        If MarkerSample >= LeftAdr + 1 And MarkerSample <= i3 Then
                            If SE >= 0 And SE <= 128 Then tStr = LCase(Chr(SE)) Else tStr = "?"
                            If tStr = tRight Then Exit For
                        End If
                    Next i
                    If tStr <> tRight Then
                        MsgBox("Right Marker " + tRight + " not found.")
                        Macro.LastMarker = 0
                        Return False
                    Else

                        RightAdr = MarkerSample
                        If RightAdr > LeftAdr Then
                            zCursor.FromSample = LeftAdr
                            zCursor.ToSample = RightAdr
                            ' The pair and its right position are kept so a later between_markers
                            ' or next_markers can reuse them.
                            Macro.LastMarker = RightAdr
                            Macro.LastLeft = tLeft
                            Macro.LastRight = tRight
                            Return True
                        Else
                            ALVAREL.ErrorString = "Could not find next marker pair."
                            Return False
                        End If
                    End If
                End If

            Case Else
                Return False
        End Select

        ' Only the window search needs the samples or width value. It must be at least 2 and below
        ' the width of the search range. A range of 0 to 99 allows 2 to 99.
        If n2 < 2 Or n2 >= i3 - i0 + 1 Then Return False
        'begin searching for minimum variance section of ones
        Select Case n
            Case -1 : FoundAt = FindZenithSection(i0, i3, n2)
            Case 0 : FoundAt = FindNadirSection(i0, i3, n2)
            Case 1 : FoundAt = FindLevelSection(i0, i3, n2)
        End Select
        zCursor.FromSample = FoundAt
        zCursor.ToSample = FoundAt + n2 - 1
        Return True
    End Function

    '-----------------------------------------------------------------------
    Function FindLevelSection(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer, Optional ByVal Channel As Integer = -1) As Integer

        'TO FINDTHE PORTION OF THE DATA IN WHICH THE SERIES OF DATA CONTINUOUS 'SAMPLES' 
        'ARE "MOST LEVEL".  I.E. THE 'MEAN VARIANCE' IS MINIMIZED.

        Dim i, j As Integer, d As Single
        Dim fSB, SumSqDev As Double
        Dim mean1 As Double
        Dim IAt As Integer

        fSB = 1.0E+32
        IAt = StartAt
        If Channel < 0 Then Channel = ALVAREL.Active
        ' Each window holds Samples values, i to i + Samples - 1. The last start is EndAt -
        ' Samples + 1, so the last window ends at EndAt. If the range is too short the loop is
        ' skipped and StartAt is returned.
        For i = StartAt To EndAt - Samples + 1
            mean1 = 0.0# : SumSqDev = 0.0#
            For j = i To i + Samples - 1
                d = zData(Channel)(j)
                mean1 = mean1 + d
            Next j
            mean1 = mean1 / Samples
            For j = i To i + Samples - 1
                d = zData(Channel)(j)
                ' This is the sum of squared deviations, not divided by the count. Every window
                ' has the same count, so the ranking is unchanged. The strict comparison keeps the
                ' earliest window on ties.
                SumSqDev = SumSqDev + (d - mean1) ^ 2
            Next j
            If SumSqDev < fSB Then
                fSB = SumSqDev
                IAt = i
            End If
        Next i
        Return IAt
    End Function


    Function FindZenithSection(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer, Optional ByVal Channel As Integer = -1) As Integer
        Dim i, j As Integer
        Dim d As Single

        Dim mean1, fSB As Double
        Dim IAt As Integer

        'TO FIND THE PORTION OF ALVAREL.DATA IN WHICH THE SERIES OF 'SAMPLES' ARE NEAREST 
        'THE ZENITH (LARGEST VALUES)

        fSB = -1.0E+32 : IAt = StartAt
        If Samples < 1 Then Return -1
        If Channel < 0 Then Channel = ALVAREL.Active
        For i = StartAt To EndAt - Samples + 1
            mean1 = 0.0#
            For j = i To i + Samples - 1
                d = zData(Channel)(j)
                mean1 = mean1 + d
            Next j
            ' The divisor is the same for every window, so windows rank as their sums do. The
            ' strict comparison keeps the earliest window on ties.
            mean1 = mean1 / Samples
            If mean1 > fSB Then fSB = mean1 : IAt = i
        Next i

        Return IAt
    End Function

    Function FindNadirSection(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer, Optional ByVal Channel As Integer = -1) As Integer
        'TO FIND THE PORTION OF THE DATA IN WHICH THE SERIES OF 'SAMPLES' ARE NEAREST 
        'THE NADIR (SMALLEST VALUES), BETWEEN StartAt AND EndAt.

        Dim i, j As Integer
        Dim d As Single

        Dim mean1 As Double
        Dim fSB As Double
        Dim IAt As Integer

        fSB = 1.0E+32 : IAt = StartAt
        If Samples < 1 Then Return -1
        If Channel < 0 Then Channel = ALVAREL.Active
        For i = StartAt To EndAt - Samples + 1
            mean1 = 0.0#
            For j = i To i + Samples - 1
                d = zData(Channel)(j)
                mean1 = mean1 + d
            Next j
            ' The divisor is the same for every window, so windows rank as their sums do. The
            ' strict comparison keeps the earliest window on ties.
            mean1 = mean1 / Samples
            If mean1 < fSB Then fSB = mean1 : IAt = i
        Next i

        Return IAt
    End Function

    Sub GetCriterionSection(ByVal StartAt As Integer, ByVal ThisChannel As Integer, ByVal EqualTo As Single, ByRef DisDeStart As Integer, ByRef DisDeEnd As Integer)
        '3-5-93

        'BECAUSE OF THE IMPROBABILITY OF THIS SUBROUTINE AND THE 
        'ERRERATIC INTERFACE DIRECTION OF THE MAIN MODULES, THIS 
        'SUBROUTINE MUST SCAN THE ENTIRE DATA WHEN GOING FROM LEFT TO RIGHT

        Dim i As Integer, d As Single
        For i = StartAt To ALVAREL.Samples - 1
            d = zData(ThisChannel)(i)
            If d = EqualTo Then Exit For
        Next i
        ' Exact equality is required. A match on the last sample is treated as not found. When
        ' nothing is found, DisDeEnd is left unchanged.
        If d = EqualTo And i < ALVAREL.Samples - 1 Then
            DisDeStart = i
        Else : DisDeStart = -1 : Exit Sub
        End If
        For i = DisDeStart + 1 To ALVAREL.Samples - 1
            d = zData(ThisChannel)(i)
            If d <> EqualTo Then Exit For
        Next i
        ' If the run reaches the end of the data, i ends at ALVAREL.Samples and DisDeEnd becomes the
        ' last sample.
        DisDeEnd = i - 1
        Return
    End Sub


    Function Interpret_StatCommand(ByVal InputString As String) As Boolean
        'SATURDAY OCTOBER 8 1987
        Dim a, a1 As String, i, j As Integer
        Dim k As Integer

        Dim collist(5) As String

        a1 = ""

        Interpret_StatCommand = False
        a = Trim(InputString)
        i = InStr(a, Chr(32))
        If i < 1 Then Exit Function

        'THESE ARE LINES THAT CONTAIN ALVAREL.COMMANDS PLUS ( A,B,C ....0r COLUMN NUMBERS)
        a = Trim(Mid(a, i, Len(a)))
        ' The command word has been dropped. At least three characters of formula must remain.
        If Len(a) < 3 Then Exit Function
        GetColumnNames(collist)
        ReDim SpreadSheet.Var(300)
        a1 = UCase(Trim(ALVAREL.UserVarNames))
        Dim flabel(101) As String
        If Len(a1) > 0 Then
            a1 = a1 + ControlChars.CrLf
            Dim saflaber() As String
            ' At most 51 lines are split off. Any remainder stays in the last piece.
            saflaber = Split(a1, vbCrLf, 51)
            For j = 0 To UBound(saflaber)
                a1 = Trim(saflaber(j))
                If a1 = "" Then Continue For

                i = InStr(a1, "=")
                ' Lines of the form K<n>=label need at least two characters before the equal sign.
                ' n must be 1 to 50. Only the first 20 characters of the label are kept.
                If i <= 2 Then Continue For
                If InStr(LCase(a1), "k") = 1 Then
                    k = Val(Mid(a1, 2, i - 1))
                    If k > 0 And k <= 50 Then
                        If Len(a1) > i Then
                            flabel(k) = (Trim(LCase(Mid(a1, i + 1, 20))))
                        End If
                    End If
                End If
            Next j
        End If

        a = ScanForRemarksParameter(a)
        a = ScanForParameter(a)

        ' The conditional form always reports success.
        If Left(LCase(a), 3) = "if " Then
            ConditionalTransform(a)
            Return True
        Else
            Return SimpleTransform(a)
        End If
    End Function

    Function SimpleTransform(ByVal Express As String) As Boolean

        Dim ColumnLetter As String

        Dim i As Integer
        Dim stmp, Expression As String

        Dim K As Integer
        Dim UsedBefore As Boolean
        Dim tData As String

        SimpleTransform = False
        If Express = "" Then Exit Function

        Express = Trim(Express)
        i = InStr(Express & " ", Chr(32))
        ' Only a first word of three or more characters is tried as a spreadsheet command, alone or
        ' with more words. Anything else falls through to the assignment form.
        If i > 3 Then
            If ParseSpreadCommand(Express & " ") Then
                Return True 'COMMANDS INCLUDE NEW,ERASE,RENAME
            End If
        End If

        i = InStr(Express, "=")
        ' The text must read name = expression, with the equal sign neither first nor last.
        If i < 2 Or i = Len(Express) Then Exit Function

        ColumnLetter = Trim(Left(Express, i - 1))
        Express = LCase(Trim(Mid(Express, i + 1, Len(Express))))

        SpreadSheet.VarStart = 0
        SpreadSheet.VarNum = 0
        Expression = TranslateExpression(Express)
        ' This first translation's result is replaced by the translations made for each row. An
        ' empty result aborts before any cell changes.
        If Expression = "" Then Exit Function
        SpreadSheet.VarStart = SpreadSheet.VarNum + 1
        ReDim SpreadSheet.MeLocal(frmSplitALVAREL.DGV1.RowCount + 1)
        Dim p As Integer
        Dim r1 As Integer = 0
        For p = 0 To frmSplitALVAREL.DGV1.RowCount
            stmp = Spread_GetCell(p, 0)
            If stmp = "" Then Exit For
        Next p
        ' p ends as the last row with a value in column 0. If row 0 is empty it becomes -1.
        p -= 1
        If p < 0 Then MsgBox("Rectangular array of real data Not found.", MsgBoxStyle.Information) : Return False
        For i = r1 To p
            ' Var(101) holds the current row index before the expression is translated again for
            ' that row.
            SpreadSheet.Var(101) = i
            Expression = TranslateExpression(Express)
            SpreadSheet.MeLocal(i) = Evaluate(Expression, i)
        Next i

        tData = ""
        UsedBefore = False

        Dim tColNames(5) As String

        GetColumnNames(tColNames)

        Dim k1 As Integer = UBound(tColNames)

        ' The search stops at the first unnamed column. So i ends at either the matching column or
        ' the first free one.
        For i = 0 To k1 'FIND A COLUMN NAME THAT MATCHES IF ANY
            tData = LCase(tColNames(i))
            If tData = "" Then Exit For

            If LCase(ColumnLetter) = tData Then UsedBefore = True : Exit For
        Next i
        If i < 1 And Not UsedBefore Then
            'NEH!  NO NAMES (NOT EVEN FIRST1st COLLUMN)
            ALVAREL.ErrorString = "Rectangular array of real data Not found."

            Return False
        End If

        ' A column is added when the target is within five of the column count. Beyond 1000
        ' columns the command is refused.
        If i >= frmSplitALVAREL.DGV1.ColumnCount - 5 Then 'star up a new column if necessary
            If i > 1000 Then Return False
            frmSplitALVAREL.DGV1.Columns.Add("", "")
        End If
        If UsedBefore = False Then
            frmSplitALVAREL.DGV1.Columns(i).Name = ColumnLetter
        End If

        'LOAD UP THE COLUMN WITH THE NEW ARRAY

        For K = 0 To p
            ' Missing values are written as ".". Str gives a leading space for positive numbers,
            ' which Trim removes.
            If SpreadSheet.MeLocal(K) <> Missing Then
                frmSplitALVAREL.DGV1.Rows(K).Cells(i).Value = Trim(Str(SpreadSheet.MeLocal(K)))
            Else
                frmSplitALVAREL.DGV1.Rows(K).Cells(i).Value = "."
            End If
        Next K
        Return True
    End Function


    Function ParseSpreadCommand(ByVal Comm As String) As Boolean
        Dim i, j As Integer
        Dim stmp, Col1, SubExpr As String

        ParseSpreadCommand = False

        i = InStr(Comm, Chr(32))
        If i < 4 Then Exit Function
        stmp = Trim(LCase(Left(Comm, i)))
        Select Case stmp
            Case "rename", "ren"
                If i < Len(Comm) Then
                    j = InStr(i + 1, Comm, Chr(32))
                    If j > i And j < Len(Comm) Then
                        ' The old name lies between the first and second spaces. The rest of the
                        ' text becomes the new name. Every column with a matching name is renamed,
                        ' ignoring case.
                        Col1 = Trim(Mid(Comm, i, j - i))
                        SubExpr = Trim(Mid(Comm, j, Len(Comm)))
                        Dim tcol(5) As String
                        GetColumnNames(tcol)
                        Dim k As Integer = frmSplitALVAREL.DGV1.ColumnCount
                        For j = 0 To k - 1
                            If frmSplitALVAREL.DGV1.Columns(j).Name Is Nothing Then Exit For
                            stmp = LCase(Trim(frmSplitALVAREL.DGV1.Columns(j).Name))
                            If stmp = "" Then Exit For
                            If LCase(stmp) = LCase(Col1) Then
                                frmSplitALVAREL.DGV1.Columns(j).Name = SubExpr
                            End If
                        Next j

                    End If
                End If
                ' This reports True even when no column matched.
                ParseSpreadCommand = True
            Case "delete", "erase", "nuke"
                If i < Len(Comm) Then
                    Col1 = Trim(Mid(Comm, i, Len(Comm)))
                    Try
                        frmSplitALVAREL.DGV1.Columns.Remove(Col1)
                    Catch ex As Exception
                        ParseSpreadCommand = False

                    End Try

                    ' This reports True whether or not a column of that name was removed.
                    ParseSpreadCommand = True
                End If
            Case "new", "delete_all", "erase_all"
                frmSplitALVAREL.DGV1.Rows.Clear()
                frmSplitALVAREL.DGV1.Columns.Clear()
                ' The grid is reset to 100 empty columns and 1000 rows, and marked unmodified and
                ' saved.
                frmSplitALVAREL.DGV1.ColumnCount = 100
                frmSplitALVAREL.DGV1.RowCount = 1000
                frmSplitALVAREL.DGV1.RowHeadersWidth = 60
                SpreadSheet.Col = -1
                SpreadSheet.Row = 0 : SpreadSheet.IsModified = False : SpreadSheet.IsSaved = True
                ParseSpreadCommand = True


        End Select


    End Function

End Module
