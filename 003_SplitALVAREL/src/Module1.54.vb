Imports System.IO

Partial Module Module1

    ''' <summary>
    ''' select criterion_value &lt;channel&gt; &lt;value&gt; [next]
    ''' Selects the first section of samples where the criterion channel holds the value; with
    ''' "next" and a selection, the first such section after the selection. When no section is
    ''' left the selection is cleared and True is returned, which ends a "for more
    ''' criterion_values" loop. An unknown channel or value returns False.
    ''' </summary>
    Function Interpret_SelectCriterion(ByVal a As String) As Boolean
        a = Replace(a, vbTab, " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")
        Dim Items() As String = Split(Trim(a), " ")
        Dim ChannelName As String = ""
        Dim ValueText As String = ""
        Dim NextSection As Boolean = False
        Dim J As Integer

        ' Items 0 and 1 are "select" and "criterion_value".
        For J = 2 To UBound(Items)
            Select Case LCase(Items(J))
                Case ""
                Case "next"
                    NextSection = True
                Case Else
                    If ChannelName = "" Then ChannelName = Items(J) Else ValueText = Items(J)
            End Select
        Next

        Dim Ch As Integer = GetChannelNumber(ChannelName)
        If Ch < 0 Then
            MsgBox("Select criterion_value: channel " & ChannelName & " not found.", MsgBoxStyle.Exclamation)
            Return False
        End If
        Dim Value As Single = GetValue(ValueText, 0)
        If ValueText = "" Or Value = Missing Then
            MsgBox("Select criterion_value: no valid criterion value given.", MsgBoxStyle.Exclamation)
            Return False
        End If

        Dim StartAt As Integer = 0
        If NextSection And zCursor.Selected Then StartAt = zCursor.ToSample + 1
        Dim SectionStart, SectionEnd As Integer
        GetCriterionSection(StartAt, Ch, Value, SectionStart, SectionEnd)
        If SectionStart < 0 Then
            zCursor.Selected = False
        Else
            zCursor.FromSample = SectionStart
            zCursor.ToSample = SectionEnd
            zCursor.Selected = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' create_criterion channel &lt;name&gt; source_channel &lt;channel&gt; &lt;operator&gt; &lt;limit&gt; [criterion_value &lt;value&gt;]
    ''' Creates (or overwrites) the criterion channel: each sample whose source sample meets the
    ''' condition (=, ==, &lt;&gt;, !=, &gt;, &lt;, &gt;=, &lt;=) gets the criterion value (default 1), every other
    ''' sample 0. DlgCreateCriterion builds this text.
    ''' </summary>
    Public Function Interpret_Create_Criterion(ByVal a As String) As Boolean
        ' "=" is an operator here, so " = " is not removed.
        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        Dim words() As String = Split(Trim(a), " ")
        Dim n As Integer = UBound(words)
        ' Padding lets the look-ahead after a last keyword read empty words.
        ReDim Preserve words(n + 4)

        Dim Name As String = ""
        Dim Source As String = ""
        Dim Op As String = ""
        Dim Limit As Single = Missing
        Dim Value As Single = 1
        Dim i As Integer = 1
        Do While i <= n
            Select Case LCase(words(i))
                Case ""
                Case "channel", "criterion_channel"
                    i += 1
                    Name = words(i)
                Case "source_channel", "source"
                    ' Three words follow: channel name, operator, limit.
                    Source = words(i + 1)
                    Op = words(i + 2)
                    Limit = GetValue(words(i + 3), 0)
                    i += 3
                Case "criterion_value", "value"
                    i += 1
                    Value = GetValue(words(i), 0)
                Case Else
                    MsgBox("Create_Criterion: unrecognized argument " & words(i), MsgBoxStyle.Exclamation)
                    Return False
            End Select
            i += 1
        Loop

        Dim Src As Integer = GetChannelNumber(Source)
        If Src < 0 Then
            MsgBox("Create_Criterion: source channel " & Source & " not found.", MsgBoxStyle.Exclamation)
            Return False
        End If
        If Name = "" Or Limit = Missing Or Value = Missing Then
            MsgBox("Create_Criterion: channel name, limit or criterion value missing.", MsgBoxStyle.Exclamation)
            Return False
        End If
        Select Case Op
            Case "=", "==", "<>", "!=", ">", "<", ">=", "<="
            Case Else
                MsgBox("Create_Criterion: unknown operator " & Op, MsgBoxStyle.Exclamation)
                Return False
        End Select

        Interpret_Create("create channel " & Name)
        Dim Crit As Integer = GetChannelNumber(Name)
        If Crit < 0 Then
            MsgBox("Create_Criterion: channel " & Name & " could not be created.", MsgBoxStyle.Exclamation)
            Return False
        End If

        ' The same test as the criterion filter of getstats mean.
        For j As Integer = 0 To ALVAREL.Samples - 1
            If MeetsCriterion(zData(Src)(j), Op, Limit) Then zData(Crit)(j) = Value Else zData(Crit)(j) = 0
        Next
        Return True
    End Function

    ''' <summary>
    ''' Whether Value passes the test Op (=, ==, &lt;&gt;, !=, &gt;, &lt;, &gt;=, &lt;=) against Limit.
    ''' Equality uses a 1e-7 tolerance; an unrecognised operator passes nothing.
    ''' </summary>
    Public Function MeetsCriterion(ByVal Value As Double, ByVal Op As String, ByVal Limit As Single) As Boolean
        Select Case Op
            Case "=", "=="
                Return Math.Abs(Value - Limit) < 0.0000001
            Case "<>", "!="
                Return Math.Abs(Value - Limit) > 0.0000001
            Case ">"
                Return Value > Limit
            Case "<"
                Return Value < Limit
            Case ">="
                Return Value >= Limit
            Case "<="
                Return Value <= Limit
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Writes Macro.MacroString2 (the daemon instructions, as FrmVisualizer or "assign string"
    ''' lines build them) to the instruction file. a is either the macro line
    ''' "save_daemon_instructions [file]" or, from FrmVisualizer, the file name itself; without a
    ''' name Macro.Daemon_Instructions is used. A bare name goes to the application data folder.
    ''' Macro.Daemon_Instructions then holds the full name of the file written, for invoke.
    ''' </summary>
    Public Function Interpret_Save_Daemon_Instructions(ByVal a As String) As Boolean
        Dim FileName As String = Trim(a)
        If LCase(Left(FileName, 24)) = "save_daemon_instructions" Then FileName = Trim(Mid(FileName, 25))
        If FileName = "" Then FileName = Macro.Daemon_Instructions
        If FileName = "" Then
            MsgBox("Save_Daemon_Instructions: no instruction file named.", MsgBoxStyle.Exclamation)
            Return False
        End If
        Try
            If Not Path.IsPathRooted(FileName) Then FileName = Path.Combine(Setup.AppDir, FileName)
            File.WriteAllText(FileName, Macro.MacroString2)
        Catch ex As Exception
            MsgBox("Save_Daemon_Instructions: cannot write " & FileName & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try
        Macro.Daemon_Instructions = FileName
        Return True
    End Function

    ''' <summary>
    ''' Runs Macro.Daemon_Executable (python or R) on Macro.Daemon_Script with the instruction file
    ''' as its argument and waits for it to end. False when the executable is missing, cannot start
    ''' or ends with a non-zero exit code. The argument (the macro line, or "OK" from FrmVisualizer)
    ''' is not used.
    ''' </summary>
    Public Function Interpret_Invoke(ByVal a As String) As Boolean
        If Not File.Exists(Macro.Daemon_Executable) Then
            MsgBox("Invoke: the executable program was not found at:" & vbCrLf & Macro.Daemon_Executable, MsgBoxStyle.Exclamation)
            Return False
        End If
        Dim Daemon As New Process()
        Daemon.StartInfo.FileName = Macro.Daemon_Executable
        Daemon.StartInfo.Arguments = Replace("""" & Macro.Daemon_Script & """ """ & Macro.Daemon_Instructions & """", "\", Path.DirectorySeparatorChar)
        Daemon.StartInfo.UseShellExecute = False
        Try
            Daemon.Start()
            Daemon.WaitForExit()
        Catch ex As Exception
            MsgBox("Invoke: " & Macro.Daemon_Executable & " could not be started." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try
        If Daemon.ExitCode <> 0 Then
            MsgBox("Invoke: " & Macro.Daemon_Script & " ended with exit code" & Str(Daemon.ExitCode), MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The full name of SearchFile in the first folder of the PATH that holds it, or "".
    ''' </summary>
    Public Function FindInPath(ByVal SearchFile As String) As String
        Dim PathString As String = Environment.GetEnvironmentVariable("PATH")
        If PathString = "" Then Return ""
        Dim FullpathAndFilename As String
        For Each Folder As String In Split(PathString, Path.PathSeparator)
            If Folder = "" Then Continue For
            FullpathAndFilename = Path.Combine(Folder, SearchFile)
            If File.Exists(FullpathAndFilename) Then Return FullpathAndFilename
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The XML worksheet file name of this data file and macro, the name XML_Delete deletes:
    ''' "run12.exp" in macro 3 of "day.mac" gives "run12_macro_day.mac_3.xml". No folder.
    ''' </summary>
    Public Function XMLname() As String
        Dim fileName As String = ALVAREL.FileName
        Dim k As Integer = InStrRev(fileName, ".exp")
        If k > 0 Then fileName = Mid(fileName, 1, k - 1)
        Return fileName & "_macro_" & Macro.FileName & "_" & Format(Macro.ThisMacro, "") & ".xml"
    End Function

    ''' <summary>
    ''' Speaks the text of a "speak" or "announce" macro command.
    ''' </summary>
    Public Sub SayIt(ByVal Text As String)
        Dim Voice As New SpeechSynthesizer()
        Voice.Speak(Text)
    End Sub

    ''' <summary>
    ''' Adds channel ChannelName to the open data from column Column (1-based) of the date-stamped
    ''' lines, from line FirstDataLine on. Each line's value holds from the sample of its time
    ''' stamp until the sample of the next line; samples before the first line stay 0. Lines
    ''' without a date stamp or without that column are skipped. False when the channel cannot be
    ''' created or no line falls inside the data.
    ''' </summary>
    Public Function ImportChannelFromDatestamped(ByVal Lines() As String, ByVal Column As Integer, ByVal ChannelName As String, ByVal FirstDataLine As Integer, ByVal Delimiter As String) As Boolean
        ' A channel name is one word in macro commands.
        ChannelName = Replace(Trim(ChannelName), " ", "_")
        Interpret_Create("create channel " & ChannelName)
        Dim c As Integer = GetChannelNumber(ChannelName)
        If c < 0 Then
            MsgBox("Import: channel " & ChannelName & " could not be created.", MsgBoxStyle.Exclamation)
            Return False
        End If

        Dim StartDate As Date = GetSampleDate(0)
        Dim Fields() As String
        Dim Stamp As String
        Dim n, s, Sample As Integer
        Dim LastSample As Integer = 0
        Dim LastValue As Single = 0
        Dim HasRow As Boolean = False
        For L As Integer = FirstDataLine To UBound(Lines)
            Fields = Split(Trim(Lines(L)), Delimiter)
            If UBound(Fields) < Column - 1 Then Continue For
            Stamp = Fields(0)
            ' The date and the time may be in two columns, as FrmImport1 finds them.
            If InStr(Stamp, ":") < 1 And UBound(Fields) > 0 Then Stamp = Stamp & " " & Fields(1)
            n = InStr(Stamp, ".")
            If n > 0 Then Stamp = Mid(Stamp, 1, n - 1)
            If Not IsDate(Stamp) Then Continue For
            Sample = CInt(DateDiff(DateInterval.Second, StartDate, CDate(Stamp)) / ALVAREL.SInt)
            ' The previous line's value fills the samples up to this line's.
            If HasRow Then
                For s = Math.Max(LastSample, 0) To Math.Min(Sample, ALVAREL.Samples) - 1
                    zData(c)(s) = LastValue
                Next
            End If
            If Sample > ALVAREL.Samples - 1 Then Exit For
            LastSample = Sample
            LastValue = Val(Fields(Column - 1))
            HasRow = True
        Next
        If Not HasRow Then
            MsgBox("Import: no data line of column" & Str(Column) & " falls inside the data file.", MsgBoxStyle.Exclamation)
            Return False
        End If
        If LastSample >= 0 And LastSample <= ALVAREL.Samples - 1 Then zData(c)(LastSample) = LastValue
        Return True
    End Function

    ''' <summary>
    ''' The markers as text, one line each: the marker character, a tab and its sample.
    ''' </summary>
    Public Function GetStringFromMarkers() As String
        Dim s As String = ""
        Dim Code As Integer
        If Markers Is Nothing Then Return s
        For i As Integer = 0 To UBound(Markers)
            ' Each marker is code * 1000000 + sample; unused slots hold 0.
            Code = Markers(i) \ 1000000
            If Code < 1 Or Code > MyDarkRed Then Continue For
            s &= ChrW(Code) & vbTab & Format(Markers(i) Mod 1000000, "") & vbCrLf
        Next
        Return s
    End Function

End Module
