Imports ExpeData.expeDataFFT
Imports ExpeData.expeDataPlotting
Imports ExpeData.expeDataProcessing
Imports ExpeData.expeDataTypes
Imports System.IO
Imports System.Math

Partial Public Module Module1

#Region "XML creation utility macros"

    ''' <summary>
    ''' Exports the visible rows and columns of grdView as one worksheet named SheetName into
    ''' filePath\fileName. It returns True when the sheet was written and False after an I/O error,
    ''' which is shown in a message box. Column types and the ss:Column list come from the grid's
    ''' third row (row index 2), so the grid needs at least three rows; with fewer, the access
    ''' throws before any Try and the exception reaches the caller. filePath must not be empty,
    ''' because its last character is read with Mid at position Len(filePath).
    ''' </summary>
    Public Function SpreadsheetToXML(ByVal grdView As DataGridView, ByVal SheetName As String, ByVal fileName As String, ByVal filePath As String, Optional ByVal EraseFirst As Boolean = False) As Boolean

        Dim k As Integer, Sauce As String
        ' Indexed by grid column; an entry stays Nothing when that column's third-row cell is
        ' empty.
        Dim thisColumnType(grdView.Columns.Count) As String, ChanType As String
        SpreadsheetToXML = False
        ChanType = ""
        Dim bDone As Boolean = False

        If Mid(filePath, Len(filePath)) <> "\" Then filePath = filePath & "\"
        Dim newfilename = filePath & fileName
        For k = 0 To grdView.Columns.Count - 1
            ' A numeric third-row value marks the column as Number, and any other text leaves it
            ' String; IsNumeric runs last, so it decides for a value that also passes IsDate.
            If grdView.Item(k, 2).Value <> Nothing Then
                Sauce = grdView.Item(k, 2).Value.ToString
                thisColumnType(k) = "String"
                If IsDate(Sauce) Then thisColumnType(k) = "String"
                If IsNumeric(Sauce) Then thisColumnType(k) = "Number"
            End If
        Next
        ' With EraseFirst the old workbook is removed, so the write below starts a new file
        ' instead of appending a further sheet.
        If EraseFirst Then
            If File.Exists(newfilename) Then
                File.Delete(newfilename)
                Application.DoEvents()
            End If
        End If
        ' An existing file is extended at AppendData rather than overwritten; the new-file branch
        ' returns on its own and never falls through to that label.
        If File.Exists(newfilename) Then
            GoTo AppendData
        Else
            ' The header block defines style 1 (bold, centred, grey fill) for column titles and
            ' style 2 (vertically centred, wrapped) for data cells, and every Cell written below
            ' refers to one of these two IDs.
            Dim self As StreamWriter = New StreamWriter(newfilename, False)
            Try
                self.WriteLine("<?xml version=""1.0""?>")
                self.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
                self.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
                self.WriteLine("  <ss:Styles>")
                self.WriteLine("    <ss:Style ss:ID=""1"">")
                self.WriteLine("      <ss:Font ss:Bold=""1""/>")
                self.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
                self.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
                self.WriteLine("    </ss:Style>")
                self.WriteLine("    <ss:Style ss:ID=""2"">")
                self.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
                self.WriteLine("    </ss:Style>")
                self.WriteLine("  </ss:Styles>")
                ' SheetName and cell text are XML-escaped.
                self.WriteLine("<ss:Worksheet ss:Name=""" + Security.SecurityElement.Escape(SheetName) + """>")
                self.WriteLine("  <ss:Table>")
                ' Writes one ss:Column per column whose third-row cell holds a value: numeric
                ' columns auto-fit, others take the grid column's pixel width. Columns are not
                ' filtered by Visible here, unlike the header and data rows.
                For k = 0 To grdView.Columns.Count - 1
                    If grdView.Item(k, 2).Value <> Nothing Then
                        Select Case thisColumnType(k)
                            Case "Number"
                                self.WriteLine(String.Format("    <ss:Column ss:AutoFitWidth=""1""/>"))
                            Case Else
                                self.WriteLine(String.Format("    <ss:Column ss:Width=""" & Format(grdView.Columns(k).Width, "")) & """/>")
                        End Select
                    End If
                Next
                self.WriteLine("    <ss:Row>")
                For k = 0 To grdView.Columns.Count - 1
                    ' Header cells are written only for visible columns with non-empty header
                    ' text, all in the bold style 1.
                    If grdView.Columns(k).Visible And grdView.Columns(k).HeaderText <> Nothing Then
                        self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "1" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(grdView.Columns(k).HeaderText)))
                    End If
                Next
                self.WriteLine("    </ss:Row>")
                ' Visits rows 0 to RowCount - 1 and skips hidden ones; each written row keeps its
                ' on-screen height in ss:Height.
                For j As Integer = 0 To grdView.RowCount - 1
                    If grdView.Rows(j).Visible = True Then
                        self.WriteLine(String.Format("    <ss:Row ss:Height=""{0}"">", grdView.Rows(j).Height))
                        For p As Integer = 0 To grdView.Columns.Count - 1
                            If grdView.Columns(p).Visible Then
                                ' A cell with no value is not written at all, and since no
                                ' ss:Index is emitted, the cells after it in that row take the
                                ' next positions in the sheet.
                                If grdView.Item(p, j).Value <> Nothing Then
                                    Sauce = grdView.Item(p, j).Value.ToString
                                    If Sauce = Nothing Then Sauce = ""
                                    ' Non-numeric text is XML-escaped and typed with its column's
                                    ' type taken from the third row.
                                    If Not IsNumeric(Sauce) Then
                                        self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & thisColumnType(p) & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce)))
                                    Else
                                        ' Numbers are reformatted from their text: exactly zero
                                        ' becomes "0", magnitudes below 0.1 or above 1,000,000 use
                                        ' scientific notation, and the rest use general
                                        ' formatting. For example, 0.05 and 2500000 take the E
                                        ' format, while 12.5 stays general. The value passes
                                        ' through Single, so digits beyond its precision are lost.
                                        Dim y As Single, z As Single, Res1 As Boolean
                                        y = CSng(Val(Sauce))
                                        z = Abs(y)
                                        Res1 = (z = 0)
                                        If Res1 Then
                                            ChanType = "0"
                                            GoTo WrapIT001
                                        End If
                                        Res1 = (z < 0.1)
                                        If Res1 Then
                                            ChanType = Format(y, "E")
                                            GoTo WrapIT001
                                        End If
                                        Res1 = (z > 1000000.0)
                                        If Res1 Then
                                            ChanType = Format(y, "E")
                                            GoTo WrapIT001
                                        End If
                                        ChanType = Format(y, "")
WrapIT001:
                                        self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "Number" & """>{0}</ss:Data></ss:Cell>", ChanType))
                                    End If
                                End If
                            End If
                        Next
                        self.WriteLine("    </ss:Row>")
                    End If
                Next
                self.WriteLine("  </ss:Table>")
                self.WriteLine("</ss:Worksheet>")
                self.WriteLine("</ss:Workbook>")
                ' The closing workbook tag is written as the final line, and the append path
                ' relies on that when it drops the last line of an existing file.
                self.Close()
                bDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ERROR: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Err.Clear()
            Finally
                newfilename = Nothing
                self = Nothing
            End Try
            Return bDone
        End If
AppendData:
        ' The existing workbook is read completely before the same path is reopened, because a
        ' StreamWriter opened with append False truncates the file.
        Dim xlwkbk = File.ReadAllLines(newfilename)
        Dim selfAppend As StreamWriter = New StreamWriter(newfilename, False)
        Dim RowStatus As Integer
        Try
            ' Copies every line except the last, which drops the closing </ss:Workbook> tag so the
            ' new worksheet lands inside the workbook element. This depends on the file ending
            ' with that tag on its own line, as both writers in this module produce.
            For k = 0 To UBound(xlwkbk) - 1
                selfAppend.WriteLine(xlwkbk(k))
            Next
            selfAppend.WriteLine("<ss:Worksheet ss:Name=""" + Security.SecurityElement.Escape(SheetName) + """>")
            selfAppend.WriteLine("  <ss:Table>")
            For k = 0 To grdView.Columns.Count - 1
                If grdView.Item(k, 2).Value <> Nothing Then
                    Select Case thisColumnType(k)
                        Case "Number"
                            selfAppend.WriteLine(String.Format("    <ss:Column ss:AutoFitWidth=""1""/>"))
                        Case Else
                            selfAppend.WriteLine(String.Format("    <ss:Column ss:Width=""" & Format(grdView.Columns(k).Width, "")) & """/>")
                    End Select
                End If
            Next
            selfAppend.WriteLine("    <ss:Row>")
            For k = 0 To grdView.Columns.Count - 1
                If grdView.Columns(k).Visible And grdView.Columns(k).HeaderText <> Nothing Then
                    selfAppend.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "1" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(grdView.Columns(k).HeaderText)))
                End If
            Next
            selfAppend.WriteLine("    </ss:Row>")

            ' When the grid shows a new-row placeholder as its last row, the loop stops one row
            ' earlier so that empty entry row is not exported. Example: RowCount 10 with
            ' AllowUserToAddRows exports rows 0 to 8; without it, rows 0 to 9.
            If grdView.AllowUserToAddRows Then
                RowStatus = 2
            Else
                RowStatus = 1
            End If
            For j As Integer = 0 To grdView.RowCount - RowStatus
                If grdView.Rows(j).Visible = True Then
                    ' The format string has no placeholder, so rows written through this path
                    ' carry no ss:Height, unlike rows written to a new file.
                    selfAppend.WriteLine(String.Format("    <ss:Row>", grdView.Rows(j).Height))

                    For p As Integer = 0 To grdView.Columns.Count - 1
                        If grdView.Columns(p).Visible Then
                            If grdView.Item(p, j).Value <> Nothing Then
                                Sauce = grdView.Item(p, j).Value.ToString
                                If Sauce = Nothing Then Sauce = ""
                                If Not IsNumeric(Sauce) Then
                                    selfAppend.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & thisColumnType(p) & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce)))
                                Else
                                    Dim y As Single, z As Single, Res1 As Boolean
                                    y = CSng(Val(Sauce))
                                    z = Abs(y)
                                    Res1 = (z = 0)
                                    If Res1 Then
                                        ChanType = "0"
                                        GoTo WrapIT002
                                    End If
                                    Res1 = (z < 0.1)
                                    If Res1 Then
                                        ChanType = Format(y, "E")
                                        GoTo WrapIT002
                                    End If
                                    Res1 = (z > 1000000.0)
                                    If Res1 Then
                                        ChanType = Format(y, "E")
                                        GoTo WrapIT002
                                    End If
                                    ChanType = Format(y, "")
WrapIT002:
                                    selfAppend.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "Number" & """>{0}</ss:Data></ss:Cell>", ChanType))
                                End If
                            End If
                        End If
                    Next
                    selfAppend.WriteLine("    </ss:Row>")
                End If
            Next
            selfAppend.WriteLine("  </ss:Table>")
            selfAppend.WriteLine("</ss:Worksheet>")
            selfAppend.WriteLine("</ss:Workbook>")
            selfAppend.Close()
            bDone = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ERROR: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Err.Clear()
        Finally
            newfilename = Nothing
            selfAppend = Nothing
        End Try
        Return bDone
    End Function

    ''' <summary>
    ''' Writes tab-separated, CRLF-delimited text as a worksheet named SheetName into
    ''' filePath\fileName. Sauce selects the text without regard to case: "clipboard", or "string",
    ''' "string2" and "string3" for Macro.MacroString2, 3 and 4. Empty source text counts as success
    ''' with nothing written. An empty SheetName returns False, and an unknown source shows a
    ''' message and returns False. The first line becomes the bold header row and every later line a
    ''' data row.
    ''' </summary>
    Public Function ToXMLWorksheet(ByVal Sauce As String, ByVal SheetName As String, ByVal fileName As String, ByVal filePath As String, Optional ByVal EraseFirst As Boolean = False) As Boolean
        Dim k As Integer, j As Integer, Sauce2 As String, ChanType As String
        Dim dataLines() As String, cells() As String, NoOfColumns As Integer, ColumnType() As String, DataRows As Integer
        Dim ColumnWidth() As Integer
        ToXMLWorksheet = False
        ChanType = ""
        Dim bDone As Boolean = False
        Sauce = LCase(Sauce)
        Select Case Sauce
            Case "clipboard"
                If Clipboard.ContainsText = False Then
                    MsgBox("No text in spreadsheet to send to XML worksheet")
                    Return False
                End If
                Sauce2 = Clipboard.GetText
            Case "string"
                Sauce2 = Macro.MacroString2
            Case "string2"
                Sauce2 = Macro.MacroString3
            Case "string3"
                Sauce2 = Macro.MacroString4
            Case Else
                MsgBox(Sauce & " is not a valid source for XML worksheets")
                Return False
        End Select

        If Sauce2 = "" Then
            ToXMLWorksheet = True
            Exit Function
        End If
        If SheetName = "" Then
            ToXMLWorksheet = False
            Exit Function
        End If

        'determine no of columns in data
        dataLines = Split(Sauce2, vbCrLf)
        ' NoOfColumns ends as the highest zero-based cell index over all lines, one less than the
        ' widest line's cell count; for example, lines with 3 and 5 cells give 4.
        NoOfColumns = 0
        For k = 0 To UBound(dataLines)
            cells = Split(dataLines(k), vbTab)
            If UBound(cells) > NoOfColumns Then NoOfColumns = UBound(cells)
        Next
        'establish data type for each cell
        ReDim ColumnType(NoOfColumns)
        ' Every column defaults to String. Sampling starts at the third line (index 2): a date
        ' sets String, a numeric value sets Number, and other text leaves the type unchanged.
        DataRows = 0
        For k = 0 To NoOfColumns
            ColumnType(k) = "String"
        Next
        For j = 2 To UBound(dataLines)
            cells = Split(dataLines(j), vbTab)
            For k = 0 To UBound(cells)
                Sauce2 = cells(k)
                If Sauce2 <> "" Then
                    If IsDate(Sauce2) Then ColumnType(k) = "String"
                    If IsNumeric(Sauce2) Then ColumnType(k) = "Number"
                    DataRows = DataRows + 1
                    ' DataRows counts non-empty sampled cells rather than lines, and the scan ends
                    ' once it reaches NoOfColumns. Example: with NoOfColumns 4, the first four
                    ' non-empty cells end the scan, even partway through a line.
                    If DataRows = NoOfColumns Then GoTo GotRowCount
                End If
            Next

            If DataRows = NoOfColumns Then GoTo GotRowCount
        Next
GotRowCount:
        'calculate appropriate cell widths
        ReDim ColumnWidth(NoOfColumns + 1)
        ' Widths start from the longest trimmed text in each column across all lines, the header
        ' included; ColumnWidth has NoOfColumns + 2 slots, so every cell index of every line fits.
        For j = 0 To UBound(dataLines)
            cells = Split(dataLines(j), vbTab)
            For k = 0 To UBound(cells)
                If Len(Trim(cells(k))) > ColumnWidth(k) Then ColumnWidth(k) = Len(Trim(cells(k)))
            Next
        Next
        ' Each width is the character count times 8 plus 1, capped at 100 for Number and 500 for
        ' String columns, and then raised to at least 20. Example: 4 characters give 33; a
        ' 15-character number gives 121, capped to 100; an empty column gives 1, raised to 20.
        For k = 0 To NoOfColumns
            ColumnWidth(k) = ColumnWidth(k) * 8 + 1
            Select Case ColumnType(k)
                Case "Number"
                    If ColumnWidth(k) > 100 Then ColumnWidth(k) = 100
                Case "String"
                    If ColumnWidth(k) > 500 Then ColumnWidth(k) = 500
            End Select
            If ColumnWidth(k) < 20 Then ColumnWidth(k) = 20
        Next
        If Mid(filePath, Len(filePath)) <> "\" Then filePath = filePath & "\"
        Dim newfilename = filePath & fileName
        If EraseFirst Then
            If File.Exists(newfilename) Then
                File.Delete(newfilename)
                Application.DoEvents()
            End If
        End If
        ' As in SpreadsheetToXML, an existing file receives a further worksheet at AppendData, and
        ' a missing one is created with the two-style header.
        If File.Exists(newfilename) Then
            GoTo AppendData
        Else
            Dim self As StreamWriter = New StreamWriter(newfilename, False)
            Try
                self.WriteLine("<?xml version=""1.0""?>")
                self.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
                self.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
                self.WriteLine("  <ss:Styles>")
                self.WriteLine("    <ss:Style ss:ID=""1"">")
                self.WriteLine("      <ss:Font ss:Bold=""1""/>")
                self.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
                self.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
                self.WriteLine("    </ss:Style>")
                self.WriteLine("    <ss:Style ss:ID=""2"">")
                self.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
                self.WriteLine("    </ss:Style>")
                self.WriteLine("  </ss:Styles>")
                self.WriteLine("<ss:Worksheet ss:Name=""" + Security.SecurityElement.Escape(SheetName) + """>")
                self.WriteLine("  <ss:Table>")
                ' Unlike the grid export, every column from 0 to NoOfColumns gets an explicit
                ' width taken from the computed table.
                For k = 0 To NoOfColumns
                    self.WriteLine(String.Format("    <ss:Column ss:Width=""" & Format(ColumnWidth(k), "") & """/>"))
                Next
                self.WriteLine("    <ss:Row>")
                ' Empty header cells are skipped, so a blank title moves the later titles one
                ' position left.
                cells = Split(dataLines(0), vbTab)
                For k = 0 To UBound(cells)
                    Sauce2 = cells(k)
                    If Sauce2 <> "" Then
                        self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "1" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce2)))
                    End If
                Next
                self.WriteLine("    </ss:Row>")
                ' Every line after the header becomes a row. An empty last line left by a trailing
                ' CRLF therefore yields a row holding one empty String cell. Empty cells inside a
                ' line are written as empty String cells, which keeps the column positions.
                For j = 1 To UBound(dataLines)
                    cells = Split(dataLines(j), vbTab)
                    self.WriteLine("    <ss:Row>")
                    For k = 0 To UBound(cells)
                        Sauce2 = cells(k)
                        ' Dates and other non-numeric text are both written as escaped String
                        ' cells. Numbers go through the same zero, below-0.1 and above-1,000,000
                        ' formatting as the grid export.
                        If Not IsNumeric(Sauce2) Then
                            If IsDate(Sauce2) Then
                                self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce2)))
                            Else
                                self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce2)))
                            End If
                        Else
                            Dim y As Single, z As Single, Res1 As Boolean
                            y = CSng(Val(Sauce2))
                            z = Abs(y)
                            Res1 = (z = 0)
                            If Res1 Then
                                ChanType = "0"
                                GoTo WrapIT001
                            End If
                            Res1 = (z < 0.1)
                            If Res1 Then
                                ChanType = Format(y, "E")
                                GoTo WrapIT001
                            End If
                            Res1 = (z > 1000000.0)
                            If Res1 Then
                                ChanType = Format(y, "E")
                                GoTo WrapIT001
                            End If
                            ChanType = Format(y, "")
WrapIT001:
                            self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "Number" & """>{0}</ss:Data></ss:Cell>", ChanType))
                        End If
                    Next
                    self.WriteLine("    </ss:Row>")
                Next
                self.WriteLine("  </ss:Table>")
                self.WriteLine("</ss:Worksheet>")
                self.WriteLine("</ss:Workbook>")
                self.Close()
                bDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ERROR: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Err.Clear()
            Finally
                newfilename = Nothing
                self = Nothing
            End Try
            Return bDone
        End If
AppendData:
        ' The outer Try covers reading the file and opening it for writing. If that fails, for
        ' example while the workbook is open elsewhere, the user is told and False is returned.
        Try
            Dim xlwkbk = File.ReadAllLines(newfilename)
            Dim self As StreamWriter = New StreamWriter(newfilename, False)
            Try
                ' Drops the final </ss:Workbook> line before inserting the new worksheet; the
                ' closing tags are written again at the end.
                For k = 0 To UBound(xlwkbk) - 1
                    self.WriteLine(xlwkbk(k))
                Next
                self.WriteLine("<ss:Worksheet ss:Name=""" + Security.SecurityElement.Escape(SheetName) + """>")

                self.WriteLine("  <ss:Table>")
                For k = 0 To NoOfColumns
                    self.WriteLine(String.Format("    <ss:Column ss:Width=""" & Format(ColumnWidth(k), "") & """/>"))
                Next
                self.WriteLine("    <ss:Row>")
                cells = Split(dataLines(0), vbTab)
                For k = 0 To UBound(cells)
                    Sauce2 = cells(k)
                    If Sauce2 <> "" Then
                        self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "1" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce2)))
                    End If
                Next
                self.WriteLine("    </ss:Row>")
                For j = 1 To UBound(dataLines)
                    cells = Split(dataLines(j), vbTab)
                    self.WriteLine("    <ss:Row>")
                    For k = 0 To UBound(cells)
                        Sauce2 = cells(k)
                        If Not IsNumeric(Sauce2) Then
                            If IsDate(Sauce2) Then
                                self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce2)))
                            Else
                                self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "String" & """>{0}</ss:Data></ss:Cell>", Security.SecurityElement.Escape(Sauce2)))
                            End If
                        Else
                            Dim y As Single, z As Single, Res1 As Boolean
                            y = CSng(Val(Sauce2))
                            z = Abs(y)
                            Res1 = (z = 0)
                            If Res1 Then
                                ChanType = "0"
                                GoTo WrapIT002
                            End If
                            Res1 = (z < 0.1)
                            If Res1 Then
                                ChanType = Format(y, "E")
                                GoTo WrapIT002
                            End If
                            Res1 = (z > 1000000.0)
                            If Res1 Then
                                ChanType = Format(y, "E")
                                GoTo WrapIT002
                            End If
                            ChanType = Format(y, "")
WrapIT002:
                            self.WriteLine(String.Format("      <ss:Cell ss:StyleID=""" & "2" & """><ss:Data ss:Type=""" & "Number" & """>{0}</ss:Data></ss:Cell>", ChanType))
                        End If
                    Next
                    self.WriteLine("    </ss:Row>")
                Next
                self.WriteLine("  </ss:Table>")
                self.WriteLine("</ss:Worksheet>")
                self.WriteLine("</ss:Workbook>")
                self.Close()
                bDone = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ERROR: ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Err.Clear()
            Finally
                newfilename = Nothing
                self.Close()
                self = Nothing
            End Try
        Catch ex As Exception
            MsgBox("The XML file is open in another Windows process. Cannot continue." & vbCrLf & "Try running the macro again.")
            Return False
        End Try
        Return bDone
    End Function

    ''' <summary>
    ''' Deletes the macro output workbook in ALVAREL.PathName whose name is ALVAREL.FileName without
    ''' its .exp part, plus a second name derived when root is "root". Both names get the suffix
    ''' _macro_, Macro.FileName, an underscore, Macro.ThisMacro and .xml. It returns True unless a
    ''' delete throws, in which case the user is told and False is returned.
    ''' </summary>
    Public Function XML_Delete(ByVal argument As String, Optional ByVal root As String = " ") As Boolean
        Dim k As Integer
        Dim fileName As String = ALVAREL.FileName, ForDelete As String = ""

        ' InStrRev finds the last ".exp", matched with case, and everything from there on is cut.
        k = InStrRev(fileName, ".exp")
        If k > 0 Then fileName = Mid(fileName, 1, k - 1)
        If LCase(root) = "root" Then
            ' In the root form, a one-character suffix after a final underscore at position 3 or
            ' later is stripped; for example, "run12_a" gives "run12" because the underscore is at
            ' position 6 of 7.
            k = InStrRev(fileName, "_")
            If k = Len(fileName) - 1 And k > 2 Then
                ForDelete = Mid(fileName, 1, k - 1)
                GoTo BuildNames
            Else
                ' Otherwise a "_behav" that starts within the last eight characters is cut; for
                ' example, "trial_behav" (length 11) has it at position 6, and 6 >= 4, so the
                ' result is "trial".
                k = InStr(LCase(fileName), "_behav")
                If k > 0 And k >= Len(fileName) - 7 Then
                    ForDelete = Mid(fileName, 1, k - 1)
                End If
            End If
        End If
BuildNames:
        ' When root does not match, ForDelete is still empty, so the second name is only the
        ' _macro_ suffix and a file of that name is also deleted if present.
        fileName = fileName & "_macro_" & Macro.FileName & "_" & Format(Macro.ThisMacro, "") & ".xml"
        ForDelete = ForDelete & "_macro_" & Macro.FileName & "_" & Format(Macro.ThisMacro, "") & ".xml"
        Dim fileFolder As String = ALVAREL.PathName
        ' ALVAREL.PathName must not be empty.
        If Mid(fileFolder, Len(fileFolder), 1) <> "\" Then fileFolder = fileFolder + "\"

        ' Each delete is guarded by an existence check, so a missing file is not an error; only a
        ' file that cannot be deleted, such as one held open, reaches the Catch.
        Try
            If IO.File.Exists(fileFolder & fileName) Then IO.File.Delete(fileFolder & fileName)
            If IO.File.Exists(fileFolder & ForDelete) Then IO.File.Delete(fileFolder & ForDelete)

        Catch ex As Exception
            MsgBox("The destination data file '" & fileName & " or " & ForDelete & "' is open in another program or process." & vbCrLf & "Please close it and re-run this macro.")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' True when any ALVAREL.Units entry starts with channelPrefix followed by an underscore, compared
    ''' without regard to case. One trailing underscore in the argument is dropped first, so "Vel"
    ''' and "vel_" test the same prefix "vel_".
    ''' </summary>
    Public Function Exists_Prefix(ByVal channelPrefix As String) As Boolean
        Dim k As Integer
        Exists_Prefix = False
        ' An empty prefix cancels the running macro and reports it, but the search below still
        ' runs with the prefix "_".
        If Len(channelPrefix) > 0 Then
            ' Only an underscore in the last position is removed; an underscore elsewhere stays
            ' part of the prefix.
            k = InStrRev(channelPrefix, "_")
            If k = Len(channelPrefix) Then
                channelPrefix = Mid(channelPrefix, 1, k - 1)
            End If
        Else
            Macro.Cancel = True
            MsgBox("Channel " & channelPrefix & vbCrLf & "No prefixable channel specified.", MsgBoxStyle.Critical)
        End If
        channelPrefix = LCase(channelPrefix) & "_"
        Exists_Prefix = False
        ' Searches only Units entries 0 to ALVAREL.Channels - 1 and stops at the first match.
        For k = 0 To ALVAREL.Channels - 1
            If InStr(LCase(ALVAREL.Units(k)), channelPrefix) = 1 Then
                Exists_Prefix = True
                Exit For
            End If
        Next
    End Function

#End Region

End Module
