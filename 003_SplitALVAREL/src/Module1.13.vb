Imports System.Windows.Forms.DataVisualization.Charting
Imports CompareMethod = Microsoft.VisualBasic.CompareMethod
Imports LibDataAnalysis

Partial Module Module1

  Public Function StringToExcel(a As String, Optional Name As String = "") As Boolean
    Dim i As Integer
    Dim aParse(1) As String
    Dim fields(1) As String
    Dim dateColumns(1000) As Integer
    Dim bDateString As Boolean

    Try
      If (a = "") Then Return False

      bDateString = False
      Dim xl As Object
      Dim wb As Object

      If InStr(a, vbCrLf) > 0 Then
        aParse = Split(a, vbCrLf, 10)
        ' Type detection needs at least four lines and looks only at the third, split on tabs.
        If UBound(aParse) > 2 Then
          If InStr(aParse(2), vbTab) > 0 Then
            fields = Split(aParse(2), vbTab)
            If UBound(fields) > 0 Then
              ' Slots beyond the fields stay 0. That matches only at index 0, and the loop always
              ' sets that slot.
              ReDim dateColumns(UBound(fields) + 5)
              For i = 0 To UBound(fields)
                ' A field holding both "/" and ":" marks its column as a date. Other columns get
                ' -1.
                If InStr(fields(i), "/") > 0 And InStr(fields(i), ":") > 0 Then
                  dateColumns(i) = i
                  bDateString = True
                Else
                  dateColumns(i) = -1
                End If
              Next
            End If
          End If
        End If
      End If


      ' The text is pasted at A1, so Excel splits tabs into columns and line breaks into rows.
      ' Whatever was on the clipboard is replaced.
      Clipboard.SetDataObject(a)   'works around STA errors
      xl = CreateObject("Excel.Application")
      wb = xl.Workbooks.Add()
      wb.Worksheets(1).Range("A1").Select()
      wb.Worksheets(1).Paste()
      If bDateString Then
        For i = 0 To UBound(dateColumns)
          If dateColumns(i) = i Then
            ' a is no longer needed after the paste, so it is reused for the column letter.
            a = GetExcelColumnFromNumber(i)
            wb.Worksheets(1).Columns(a).NumberFormat = "mm/dd/yyyy hh:mm:ss"
          End If
        Next
      End If
      wb.Worksheets(1).Columns.Autofit()
      ' Excel is left open and visible for the user. The workbook is not saved.
      xl.Visible = True

      StringToExcel = True
      Exit Function

    Catch ex As Exception
      MsgBox("Could not launch and/or transfer data to Excel:" & vbCrLf & Err.Description)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Turns a number into an Excel-reference column letter.
  ''' </summary>
  ''' <param name="Num">Column number</param>
  ''' <returns>String</returns>
  Public Function GetExcelColumnFromNumber(ByVal Num As Integer) As String
    ' Num is zero-based: 0 is "A", 25 is "Z", 26 is "AA" and 701 is "ZZ". Three-letter columns
    ' fall outside the range and return "-".
    If Num < 0 Or Num >= 702 Then Return "-"

    If Num < 26 Then Return Chr(Num + 65)

    Return Chr(Num \ 26 + 64) & Chr(Num Mod 26 + 65)
  End Function

  ''' <summary>
  ''' Interpret for GENERAL command
  ''' </summary>
  ''' <param name="Op">Command string</param>
  ''' <returns>True if successful</returns>
  Public Function Interpret_General(ByVal Op As String) As Boolean
    Dim p As Integer
    Dim OldActive As Integer
    Dim m As String
    Dim n As String
    Dim o As String
    Dim Oper As String
    Dim b As Integer
    Dim ReturnValue As Boolean
    Dim Start As Integer
    Dim Finish As Integer
    Dim Temp() As Boolean
    Dim TempMark() As Boolean

    OldActive = ALVAREL.Active
    p = InStr(LCase(Op), "expression")
    ' The expression is everything after the first space following "expression". For example,
    ' "general expression x*2" gives "x*2".
    If p > 1 And p < Len(Op) Then p = InStr(p + 1, Op, " ")
    If p < 1 Or p = Len(Op) Then
      ALVAREL.ErrorString = "General transform syntax error: Expression not specified"
      Return False
    End If
    o = Trim(Mid(Op, p, Len(Op)))
    If o = "" Then
      ALVAREL.ErrorString = "General transform syntax error: Expression not specified"
      Return False
    End If

    ' The word "selected" anywhere in the command limits the range only if a selection exists.
    ' Otherwise the whole recording is used.
    If InStr(LCase(Op), "selected") > 0 And zCursor.Selected Then
      Start = zCursor.FromSample
      Finish = zCursor.ToSample
    Else
      Start = 0
      Finish = ALVAREL.Samples - 1
    End If

    ' The masks span the whole recording, so they are indexed by absolute sample number even when
    ' only a selection is processed.
    ReDim Temp(ALVAREL.Samples - 1) : ReDim TempMark(ALVAREL.Samples - 1)

    o = Trim(o)

    ' The first placeholder is looked up in the remarks before the fixed names below are tried.
    o = ScanForRemarksParameter(o)
    o = ScanForParameter(o)

    p = InStr(LCase(o), "if ")
    If p = 1 Then
      b = InStr(LCase(o), " then ")
      If b < p + 3 Then
        MsgBox("IF without THEN error.", MsgBoxStyle.Critical)
        Return False
      End If

      Dim AndOrPresent As Boolean  'false, or contains "and" or "or"
      Dim z As String 'expression
      Dim x As String 'else clause

      AndOrPresent = False
      ' o starts with "if ", so the condition is the text from position 3 up to the space before "
      ' then ". For "if x>1 then y=0", b is 7, m becomes "x>1" and o becomes "y=0".
      m = LCase(Trim(Mid(o, 3, b - 3)))
      If InStr(m, "(") = 1 Then Mid(m, 1, 1) = " "
      If InStr(m, ")") = Len(m) Then Mid(m, Len(m), 1) = " "

      m = Trim(m)
      o = Trim(Mid(o, b + 5, Len(o)))
      z = o
      x = ""

      ' The condition is split once, at the first " and ". Each side fills its own mask over
      ' Start..Finish, and the two masks are combined sample by sample into TempMark.
      p = InStr(m, " and ")
      If p > 0 And p < Len(m) - 6 Then
        n = Trim(Mid(m, p + 4, Len(m)))
        m = Trim(Mid(m, 1, p))
        ReturnValue = Do_General(m, Start, Finish, 1, TempMark)
        If ReturnValue Then
          ReturnValue = Do_General(n, Start, Finish, 1, Temp)
          If ReturnValue Then
            For p = Start To Finish
              TempMark(p) = TempMark(p) And Temp(p)
            Next
          End If
          AndOrPresent = True
        End If
        If Not ReturnValue Then
          ALVAREL.ErrorString = "Transformation error encountered in conditional test."
          ' During macro playback with marker errors ignored, a failed test reports success so the
          ' macro keeps running. ErrorString is still set.
          If Macro.IgnoreMarkerErrors And Macro.PlayingBack Then Return True
          Return False
        End If
      End If


      p = InStr(m, " or ")
      If p > 0 And p < Len(m) - 5 Then
        n = Trim(Mid(m, p + 3, Len(m)))
        m = Trim(Mid(m, 1, p))
        ReturnValue = Do_General(m, Start, Finish, 1, TempMark)
        If ReturnValue Then
          ReturnValue = Do_General(n, Start, Finish, 1, Temp)
          If ReturnValue Then
            For p = Start To Finish
              TempMark(p) = TempMark(p) Or Temp(p)
            Next
          End If
          AndOrPresent = True
        End If
        If Not ReturnValue Then
          ALVAREL.ErrorString = "Transformation error encountered in conditional test."
          If Macro.IgnoreMarkerErrors And Macro.PlayingBack Then Return True
          Return False
        End If
      End If



      If Not AndOrPresent Then
        ReturnValue = Do_General(m, Start, Finish, 1, TempMark)
        If Not ReturnValue Then
          ALVAREL.ErrorString = "Transformation error encountered in conditional test."
          MsgBox(ALVAREL.ErrorString)
          If Macro.IgnoreMarkerErrors And Macro.PlayingBack Then Return True
          Return False
        End If
      End If

      ' The ELSE part is split off the action text, not off the condition.
      p = InStr(LCase(o), " else ")
      If p > 1 And p < Len(o) - 5 Then
        z = Trim(Mid(o, 1, p))
        x = Trim(Mid(o, p + 5, Len(o)))

      End If

      ' Mode 1 is passed when building the mask, 2 for the THEN clause and 3 for the ELSE clause.
      ' The THEN and ELSE calls both get the same TempMark.
      ReturnValue = Do_General(z, Start, Finish, 2, TempMark)
      If Not ReturnValue Then
        ALVAREL.ErrorString = "' Transformation error encountered."
        MsgBox(ALVAREL.ErrorString)
        If Macro.IgnoreMarkerErrors And Macro.PlayingBack Then Return True
        ' A failed THEN clause is rolled back with undo before returning. A failed condition test
        ' is not.
        Interpret("undo")
        Return False
      End If
      If x <> "" Then
        ReturnValue = Do_General(x, Start, Finish, 3, TempMark)

      End If

    Else
      ReturnValue = Do_General(o, Start, Finish, 0, TempMark)
    End If

    If Not ReturnValue Then
      ALVAREL.ErrorString = "' Transformation error encountered."
      If Macro.IgnoreMarkerErrors And Macro.PlayingBack Then Return True
      If OldActive = ALVAREL.Active Then Interpret("undo")
    End If
    Return ReturnValue

  End Function

  ''' <summary>
  ''' Parses string for begin/end parentheses parameter and replaces them with the corresponding value from the REMARKS in ALVAREL.
  ''' </summary>
  ''' <param name="a">String to parse for begin/end parentheses parameter</param>
  ''' <returns>Parameter string</returns>
  ''' <remarks>The remark is assumed to be written in the correct format.  To wit, the parameter to be used must have the format " item=value" where item and value occur 
  ''' immediately after a space character and item is followed by an equals sign (=).  Parameter names are not case sensitive.  If a parameter of that name is not found in 
  ''' the REMARKS parameter, the string will not be changed.  For example,  string 
  ''' "ica {active_suffix}" 
  ''' will cause the string to be considered valid (the parentheses delimiters {} are scanned for) and that the parameter is to be replaced by an active suffix parameter.  If the REMARKS string contains a parameter like
  ''' " Active_suffix=5 "
  ''' then the returned string will be
  ''' "ica 5" 
  ''' as "{active_suffix}" will be replaced by "5."  In this case, " active_suffix=5 " must occur after a space character in the REMARKS parameter.</remarks>
  Function ScanForRemarksParameter(ByVal a As String) As String
    Dim j As Integer
    Dim b As Integer
    Dim eq As Integer
    Dim m As String
    Dim n As String
    Dim ReturnValue As String
    Dim x As Single
    Dim p As String

    j = InStr(a, "{")
    b = InStr(a, "}")
    ' Only the first {...} pair is handled.
    If j < 1 Then Return a  'no parameter scan requested
    If b < 1 Then
      ' A missing "}" cancels the running macro and returns an empty command.
      MsgBox("Unbalanced parentheses in scan_for!", MsgBoxStyle.Critical)
      Macro.Cancel = True
      Return ""
    End If
    If j > 1 Then m = Mid(a, 1, j - 1) Else m = "" 'left side
    If b < Len(a) Then n = Mid(a, b + 1, Len(a)) Else n = "" 'right side
    p = LCase(Mid(a, j + 1, b - j - 1))
    ' The name is matched case-insensitively anywhere in Remarks, not only as a whole word.
    j = InStr(LCase(ALVAREL.Remarks), p)
    If j < 1 Then Return a
    b = InStr(j, ALVAREL.Remarks, " ")
    eq = InStr(j, ALVAREL.Remarks, "=")
    If b < 1 Or (eq > 0 And eq < b) Then b = eq
    If b < 1 Then b = InStr(j, ALVAREL.Remarks, vbTab)
    If b < 1 Then b = InStr(j, ALVAREL.Remarks, Chr(13))
    ' The delimiter must lie within Len(p)+5 characters of the match, otherwise the command is
    ' returned unchanged. Example: with Remarks "gain = 2.5" and {gain}, j is 1, b is 5 and the
    ' value read is "2.5".
    If b < 1 Or b = Len(ALVAREL.Remarks) Or b - j > Len(p) + 5 Then
      Return a
    End If
    ReturnValue = Trim(Mid(ALVAREL.Remarks, b + 1, 15))
    If Mid(ReturnValue, 1, 1) = "=" Then Mid(ReturnValue, 1, 1) = " "
    ReturnValue = Trim(ReturnValue)
    ' At most 15 characters are read, and Val keeps only a leading number, so non-numeric text
    ' yields 0.
    x = Val(ReturnValue)

    ReturnValue = Format(x, "")
    ReturnValue = m & ReturnValue & n
    Return ReturnValue
  End Function

  ''' <summary>
  ''' Parses string for begin/end parentheses parameter and replaces them with the corresponding value.
  ''' </summary>
  ''' <param name="ToSearch">String to parse for begin/end parentheses parameter</param>
  ''' <returns>Parameter string</returns>
  ''' <remarks>The following types of strings can be scanned for:
  ''' <list type="bullet">
  ''' <item>active suffix</item>
  ''' <item>maximum suffix</item>
  ''' <item>macro string</item>
  ''' <item>string</item>
  ''' <item>string2</item>
  ''' <item>active title</item>
  ''' <item>markers</item>
  ''' <item>active channel number</item>
  ''' <item>samples / recording samples</item>
  ''' <item>channels / recording channels</item>
  ''' <item>interval / sampling interval</item>
  ''' <item>frequency / sampling frequency</item>
  ''' <item>start of selection</item>
  ''' <item>end of selection</item>
  ''' <item>selected n</item>
  ''' <item>selected</item>
  ''' <item>true</item>
  ''' <item>false</item>
  ''' </list>
  ''' The strings are all delimited by parentheses and are not case sensitive.
  ''' </remarks>
  Public Function ScanForParameter(ByVal ToSearch As String) As String
    Dim i As Integer

    Dim ReturnValue As String
    Dim b1 As Integer
    Dim a As Integer
    If ToSearch = "" Then Return ToSearch


    i = InStr(LCase(ToSearch), "{active_suffix}")
    If i > 0 Then
      ReturnValue = ALVAREL.Units(ALVAREL.Active)
      ' The suffix is the number after the last "_" in the active channel's title, so "EMG_12"
      ' gives 12. With no "_", or a trailing one, the placeholder stays in place.
      a = InStrRev(ReturnValue, "_")
      b1 = 0
      If a > 0 And a < Len(ReturnValue) Then
        b1 = Val(Mid(ReturnValue, a + 1, 5))
        ' Every replacement lowercases the whole command, including values substituted by earlier
        ' placeholders.
        ToSearch = Replace(LCase(ToSearch), "{active_suffix}", Format(b1, ""), , , CompareMethod.Binary)
      End If
    End If


    i = InStr(LCase(ToSearch), "{max_suffix}")
    If i > 0 Then
      ToSearch = Replace(LCase(ToSearch), "{max_suffix}", Format(MaxSuffix(True, ""), ""), , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{macro_string}")
    If i > 0 Then
      ToSearch = Replace(LCase(ToSearch), "{macro_string}", Macro.MacroString, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{string}")
    If i > 0 Then
      ToSearch = Replace(LCase(ToSearch), "{string}", Macro.MacroString2, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{string2}")
    If i > 0 Then
      ToSearch = Replace(LCase(ToSearch), "{string2}", Macro.MacroString3, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{active_title}")
    If i > 0 Then
      ReturnValue = ALVAREL.Units(ALVAREL.Active)
      ToSearch = Replace(LCase(ToSearch), "{active_title}", ReturnValue, , , CompareMethod.Binary)
    End If


    i = InStr(LCase(ToSearch), "{markers}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.Markers, "")
      ToSearch = Replace(LCase(ToSearch), "{markers}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{active_channel_number}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.Active, "")
      ToSearch = Replace(LCase(ToSearch), "{active_channel_number}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{samples}")
    If i > 0 Then
      ' This is the last sample index, not the count: 1000 samples give "999".
      ReturnValue = Format(ALVAREL.Samples - 1, "")
      ToSearch = Replace(LCase(ToSearch), "{samples}", ReturnValue, , , CompareMethod.Binary)
    End If
    i = InStr(LCase(ToSearch), "{recording_samples}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.Samples - 1, "")
      ToSearch = Replace(LCase(ToSearch), "{recording_samples}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{channels}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.Channels, "")
      ToSearch = Replace(LCase(ToSearch), "{channels}", ReturnValue, , , CompareMethod.Binary)
    End If
    i = InStr(LCase(ToSearch), "{recording_channels}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.Channels, "")
      ToSearch = Replace(LCase(ToSearch), "{recording_channels}", ReturnValue, , , CompareMethod.Binary)
    End If


    i = InStr(LCase(ToSearch), "{interval}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.SInt, "")
      ToSearch = Replace(LCase(ToSearch), "{interval}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{sampling_interval}")
    If i > 0 Then
      ReturnValue = Format(ALVAREL.SInt, "")
      ToSearch = Replace(LCase(ToSearch), "{sampling_interval}", ReturnValue, , , CompareMethod.Binary)
    End If


    i = InStr(LCase(ToSearch), "{frequency}")
    If i > 0 Then
      ' Frequency is the reciprocal of the interval, so an interval of 0.001 gives 1000.
      ReturnValue = Format(1 / ALVAREL.SInt, "")
      ToSearch = Replace(LCase(ToSearch), "{frequency}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{sampling_frequency}")
    If i > 0 Then
      ReturnValue = Format(1 / ALVAREL.SInt, "")
      ToSearch = Replace(LCase(ToSearch), "{sampling_frequency}", ReturnValue, , , CompareMethod.Binary)
    End If


    i = InStr(LCase(ToSearch), "{start_selection}")
    If i > 0 Then
      If zCursor.Selected Then
        ReturnValue = Format(zCursor.FromSample, "")
      Else
        ReturnValue = "0"
      End If
      ToSearch = Replace(LCase(ToSearch), "{start_selection}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{end_selection}")
    If i > 0 Then
      If zCursor.Selected Then
        ReturnValue = Format(zCursor.ToSample, "")
      Else
        ' Without a selection the end is the last sample index, pairing with a start of 0.
        ReturnValue = Format(ALVAREL.Samples - 1, "")
      End If
      ToSearch = Replace(LCase(ToSearch), "{end_selection}", ReturnValue, , , CompareMethod.Binary)
    End If


    i = InStr(LCase(ToSearch), "{selected_n}")
    If i > 0 Then
      If zCursor.Selected Then
        ' The count is inclusive: FromSample 10 to ToSample 19 gives 10.
        ReturnValue = Format((zCursor.ToSample - zCursor.FromSample + 1), "")
      Else
        ReturnValue = "0"
      End If
      ToSearch = Replace(LCase(ToSearch), "{selected_n}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{selected}")
    If i > 0 Then
      If zCursor.Selected Then
        ReturnValue = "1"
      Else
        ReturnValue = "0"
      End If
      ToSearch = Replace(LCase(ToSearch), "{selected}", ReturnValue, , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{true}")
    If i > 0 Then
      ToSearch = Replace(LCase(ToSearch), "{true}", "1", , , CompareMethod.Binary)
    End If

    i = InStr(LCase(ToSearch), "{false}")
    If i > 0 Then
      ToSearch = Replace(LCase(ToSearch), "{false}", "0", , , CompareMethod.Binary)
    End If

    Return ToSearch

  End Function

End Module
