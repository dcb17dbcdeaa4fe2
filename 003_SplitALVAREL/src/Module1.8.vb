' Writes a named statistic or a caller-supplied value to one of two sinks: the DGV1 grid on
' FrmSplitALVAREL, or the clipboard text. The grid position comes from the shared SpreadSheet.Row
' and SpreadSheet.Col cursor, while the clipboard text grows as a header line followed by
' delimited data rows. Interpret_WriteStats parses a WRITESTATS command line and looks the name up
' in StatsStuff, so a GetStats command must have filled that first; it can also store the value in
' ALVAREL.UserVars. Do_Write does the grid and clipboard writes under a column name given by the
' caller. In both functions, a value of vbCrLf moves to a new row instead of writing, and any
' other value goes into the next column of the current row.
Option Explicit On

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Partial Public Module Module1

    ''' <summary>
    ''' Returns True only when the value was stored. All parameters are read from a before the grid
    ''' branch reuses a to hold column titles.
    ''' </summary>
    Public Function Interpret_WriteStats(a As String) As Boolean
        'WRITESTATS To = SpreadSheet|Clipboard|User_Variable|DataTable [user_variable = 1] 
        'StatsStuff(x).NumValue and .Units


        a = Replace(a, vbTab, " ")
        ' Turning tabs and " = " into single spaces makes "To = Clipboard" and "To Clipboard"
        ' split alike, so b(1) is the token after the command word.
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        Dim b() As String = Split(a, " ")
        Dim n As Integer = UBound(b)

        ' At least two tokens are needed: the command word and the statistic name.
        If n < 1 Then Return False

        ' The array is only extended with empty slots; only b(1) is read afterwards.
        ReDim Preserve b(n * 2)
        Dim name1 As String = b(1)
        Dim value1 As String = ""
        Dim SS As String    'To
        Dim SSname As String

        SS = LCase(GetStringParameterString(a, "To"))
        ' With no To parameter, the value goes to the grid.
        If SS = "" Then SS = "spreadsheet"

        Dim decimalplaces As String = LCase(GetStringParameterString(a, "decimal_places"))

        Dim k As Integer = 0

        Dim uservars As String = LCase(GetStringParameterString(a, "user_variable"))
        ' user_constant is accepted when user_variable is absent; either one gives the slot number
        ' used in the user_variable branch.
        If uservars = "" Then uservars = LCase(GetStringParameterString(a, "user_constant"))


        Dim format1 As String = ""
        ' A decimal_places of 2 gives "########0.00", and 0 gives "########0" with no point. A
        ' negative value leaves format1 empty, so values are written unformatted.
        If decimalplaces <> "" Then
            Dim places As Integer = Val(decimalplaces)
            If places >= 0 Then
                format1 = "########0"
                If places > 0 Then format1 += "."
                For i = 1 To places
                    format1 += "0"
                Next
            End If
        End If


        If StatsStuff Is Nothing Then
            MsgBox("The WRITESTATS Option can only be used after a GetStats command!")
            Return False
        End If

        ' The first StatsStuff entry whose Description matches name1, ignoring case, supplies the
        ' value. StringValue wins over NumValue when it is non-empty.
        For kv As Integer = 0 To UBound(StatsStuff)

            If LCase(StatsStuff(kv).Description) = LCase(name1) Then
                If StatsStuff(kv).StringValue <> "" Then
                    value1 = StatsStuff(kv).StringValue

                Else
                    value1 = Format(StatsStuff(kv).NumValue, "")
                End If
                Exit For
            End If
        Next
        ' An empty value1 means there was either no match or a match whose value formats to an
        ' empty string; both cases are reported as not found.
        If (value1 = "") Then
            ALVAREL.ErrorString = "Did Not find requested variable " & name1
            Return False
        End If



        Select Case SS
            Case "spreadsheet"

                ' A vbCrLf value ends the row. Col is set to -1 so the next write lands in column
                ' 0, and 100 rows are added once Row is within five of the grid's row count.
                If value1 = vbCrLf Then
                    SpreadSheet.Col = -1
                    SpreadSheet.Row += 1
                    If SpreadSheet.Row >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                        FrmSplitALVAREL.DGV1.Rows.Add(100)

                    End If
                    Return True
                End If

                SpreadSheet.Col += 1

                ' Row 0 holds the headers, so columns are named only when the row-0 value is
                ' written; later rows write under that name.
                If SpreadSheet.Row = 0 Then
                    SSname = ""
                    k = -1
                    ' Collects the existing column titles from Spread_GetTitle into a
                    ' space-separated list, stopping at the first empty title. A column is added
                    ' whenever k gets within five of ColumnCount, and the write is abandoned past
                    ' 1000 columns.
                    Do
                        k = k + 1
                        If k >= FrmSplitALVAREL.DGV1.ColumnCount - 5 Then
                            If k > 1000 Then
                                Exit Do
                            End If
                            FrmSplitALVAREL.DGV1.Columns.Add("", "")


                        End If
                        a = Spread_GetTitle(k)
                        If a = "" Then Exit Do
                        SSname = SSname & a & " "
                    Loop Until k = FrmSplitALVAREL.DGV1.ColumnCount
                    If k > 1000 Then Return False
                    SSname = SSname & " " 'helps Do below find last Stats column
                    k = 0
                    SS = " "
                    ' Picks the lowest k whose name1_Units_k is not already in the titles, using a
                    ' case-insensitive substring test. For example, with Len_mm_1 and Len_mm_2
                    ' present and Units "mm", the new column is named Len_mm_3.
                    Do

                        k = k + 1
                        SS = name1 & "_" & ALVAREL.Units(ALVAREL.Active) & "_" & Format(k, "")
                        If InStr(LCase(SSname), LCase(SS)) >= 1 Then
                            'skip to next number in the Stats list
                        Else
                            Exit Do
                        End If
                    Loop

                    FrmSplitALVAREL.DGV1.Columns(SpreadSheet.Col).Name = SS


                End If
                ' format1 applies only to numeric text; other strings are written as they are.
                If format1 = "" Then
                    FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value = value1
                Else
                    If IsNumeric(value1) Then
                        FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value = Format(Val(value1), format1)
                    Else
                        FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value = value1
                    End If
                End If

                Return True

            Case "clipboard"


                ' Clearing non-text clipboard content makes GetText return an empty string, which
                ' starts a new table below.
                If Not Clipboard.ContainsText Then Clipboard.Clear()
                Dim txt As String
                txt = Clipboard.GetText

                ' A line break is added only to existing text, so the table never starts with an
                ' empty line.
                If value1 = vbCrLf Then
                    If txt = "" Then
                        'do nothing
                    Else
                        txt = txt & vbCrLf
                        Clipboard.SetText(txt)
                    End If
                    Return True
                End If

                ' An empty clipboard starts a table, with a header ending in _1 on the first line
                ' and the value on the second.
                If txt = "" Then
                    SS = name1 & "_" & ALVAREL.Units(ALVAREL.Active) & "_1"
                    System.Windows.Forms.Clipboard.SetText(SS & vbCrLf & value1)
                    Return True
                End If

                ' The position of the last line break decides where the value goes. If it is at or
                ' after Len-1, the text ends with vbCrLf and the value starts the new row without
                ' a delimiter.
                k = InStrRev(txt, vbCrLf)
                Select Case k
                    Case Is < 1 ' no values yet, so the first values in the spreadsheet
                        txt = name1 & "_" & ALVAREL.Units(ALVAREL.Active) & "_1" & vbCrLf & value1
                        Clipboard.SetText(txt)

                    Case Is >= Len(txt) - 1
                        'the last line is empty, so put this in here
                        txt = txt & value1
                        Clipboard.SetText(txt)

                    Case Else
                        'dont do this unless the first line is a title line and has not already been edited!!
                        k = InStr(txt, vbCrLf)
                        k = InStr(k + 1, txt, vbCrLf)
                        If k < 1 Then 'then first line of spreadsheet has not been treated
                            k = InStr(txt, vbCrLf)
                            SSname = Mid(txt, 1, k - 1)
                            Dim txt1 As String
                            Dim nn As Integer
                            nn = 0
                            txt1 = " "
                            ' Uses the same lowest-unused-number search as the grid branch, but
                            ' checks only the header line.
                            Do
                                nn = nn + 1
                                txt1 = name1 & "_" & ALVAREL.Units(ALVAREL.Active) & "_" & Format(nn, "")
                                If InStr(LCase(SSname), LCase(txt1)) >= 1 Then
                                    'skip to next number 
                                Else
                                    Exit Do
                                End If
                            Loop

                            SSname = SSname & ALVAREL.Delimiter & txt1 & vbCrLf

                            ' k + 2 skips the two characters of vbCrLf.
                            txt1 = Mid(txt, k + 2, Len(txt))
                            txt1 = txt1 & ALVAREL.Delimiter & value1

                            txt = SSname & txt1
                            Clipboard.SetText(txt)

                        Else

                            ' Once there are two or more data lines, the header is left alone and
                            ' the value is appended to the last line.
                            txt = txt & ALVAREL.Delimiter & value1
                            Clipboard.SetText(txt)
                        End If

                End Select

                Return True

            Case "user_variable", "user_constant"
                If uservars = "" Then ALVAREL.ErrorString = "User variable Not defined" : Return False
                ' Slot numbers 0 to 50 are accepted, and value1 is converted through GetValue
                ' before being stored in ALVAREL.UserVars.
                If GetValue(uservars, 0) >= 0 And GetValue(uservars, 0) <= 50 Then
                    k = GetValue(uservars, 0)
                    ALVAREL.UserVars(k) = GetValue(value1, 0)
                    Return True
                Else
                    ALVAREL.ErrorString = "User variable Not recognized, Or K number <1 Or >50"
                    Return False
                End If

            ' Any other destination returns False without setting ErrorString.
            Case Else

                Return False
        End Select

    End Function

    ''' <summary>
    ''' Appends ToWrite under ColName to the grid or to the clipboard as delimited text. Returns
    ''' False and sets ALVAREL.ErrorString on empty input, an unknown destination or an exception.
    ''' </summary>
    Public Function Do_Write(ColName As String, ToWrite As String, Optional Destination As String = "clipboard") As Boolean
        'Destination = spreadsheet|clipboard|
        Destination = LCase(Destination)
        Try
            Dim k As Integer
            Dim SS As String
            Dim texttowrite As String = ""
            Dim txt As String

            ' An empty ToWrite jumps to Auggie, which sets ErrorString and returns False.
            If ToWrite = "" Then GoTo Auggie
            Select Case Destination
                Case "spreadsheet"

                    If ToWrite = vbCrLf Then
                        SpreadSheet.Col = -1
                        SpreadSheet.Row += 1
                        If SpreadSheet.Row >= FrmSplitALVAREL.DGV1.RowCount - 5 Then
                            FrmSplitALVAREL.DGV1.Rows.Add(100)

                        End If
                        Return True
                    End If



                    ' Unlike Interpret_WriteStats, this renames the column to ColName on every
                    ' row, not only on row 0. It also does no header lookup and adds no columns,
                    ' so Col must already be within the grid's columns.
                    SpreadSheet.Col += 1


                    FrmSplitALVAREL.DGV1.Columns(SpreadSheet.Col).Name = ColName


                    FrmSplitALVAREL.DGV1.Rows(SpreadSheet.Row).Cells(SpreadSheet.Col).Value = ToWrite

                    Return True

                Case "clipboard"

                    If Not Clipboard.ContainsText Then Clipboard.Clear()
                    txt = Clipboard.GetText()
                    If ToWrite = vbCrLf Then
                        If txt = "" Then
                            'do nothing
                        Else
                            txt = txt & vbCrLf
                            Clipboard.SetText(txt)
                        End If
                        Return True
                    End If
                    If txt = "" Then
                        ' The clipboard branch follows Interpret_WriteStats, but uses ColName as
                        ' the header without a numeric suffix.
                        Clipboard.SetText(ColName & vbCrLf & ToWrite)
                        Return True
                    End If


                    k = InStrRev(txt, vbCrLf)
                    Select Case k
                        Case Is < 1 ' no values yet, so the first values in the spreadsheet
                            txt = ColName & vbCrLf & ToWrite
                            Clipboard.SetText(txt)
                            Return True
                        Case Is >= Len(txt) - 1
                            'the last line is empty, so put this in here
                            txt = txt & ToWrite
                            Clipboard.SetText(txt)
                            Return True
                        Case Else

                            k = InStr(txt, vbCrLf)
                            k = InStr(k + 1, txt, vbCrLf)
                            ' With only one line break, ColName is appended to the header line and
                            ' ToWrite to the single data line; k + 2 skips vbCrLf.
                            If k < 1 Then 'then first line of spreadsheet Is a headers line

                                k = InStr(txt, vbCrLf)

                                texttowrite = Mid(txt, 1, k - 1)
                                texttowrite = texttowrite & ALVAREL.Delimiter & ColName & vbCrLf
                                SS = Mid(txt, k + 2, Len(txt))
                                SS = SS & ALVAREL.Delimiter & ToWrite
                                txt = texttowrite & SS
                                Clipboard.SetText(txt)
                            Else
                                'keep adding user data to next line of the tab-delimited string
                                txt = txt & ALVAREL.Delimiter & ToWrite
                                Clipboard.SetText(txt)
                            End If

                    End Select
                    Return True

                ' An unknown destination returns False here, before the Auggie label, so
                ' ErrorString is left unchanged.
                Case Else

                    Return False

            End Select
Auggie:
            ALVAREL.ErrorString = "Error writing To " & Destination
            Return False
        Catch ex As Exception
            ' Any exception, such as a clipboard access failure or a column index out of range, is
            ' reported through ErrorString.
            ALVAREL.ErrorString = "Error: " & Err.Description

            Return False
        End Try

    End Function


End Module
