Option Explicit On
Option Strict Off

Imports System.Drawing.Drawing2D
Imports LibDataAnalysis.MathsResearch
Imports LibDataAnalysis.FFT
Imports System.Text
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Math
Imports LibExpeData.SABLE.IO.BasicDataIO
Imports LibExpeData.SABLE.IO.ALVAREL
Imports LibExpeData.SABLE.DataStructures
Imports LibExpeData.SABLE.Utils
Imports LibDataAnalysis.Extensions


Partial Public Module Module1

    ''' <summary>
    ''' Fills combo boxes and checked lists from the loaded recording, which is held in shared
    ''' module state (ALVAREL, Markers, zData, StatsStuff, zCursor). It reorders checked-list items
    ''' and runs macro text line by line through Interpret, refreshing the form's info only when the
    ''' channel set or sample count changed. It builds macro commands and a statistics report from
    ''' the checked items that match a StatsStuff description. RegParams, IntParams and the stats
    ''' list are saved and restored with binary serialization in a ZalroRia folder under the user's
    ''' application data, and SetStatsList clears the list, so GetStatsList must run to refill it.
    ''' </summary>
    Public Sub StuffComboWithMarkers(MyCont As ComboBox)
        Dim a As Integer, zMarki As String, zstr1 As String = ""
        Dim MI As Integer, MII As Integer

        For a = 0 To UBound(Markers)
            MI = Markers(a) Mod 1000000
            ' Integer division keeps the part of the marker value above one million as a character
            ' code; for example 65000123 gives 65, which becomes "A".
            MII = Markers(a) \ 1000000
            zMarki = ""
            ' Only codes from 48 up to MyDarkRed turn into a character; any other code leaves
            ' zMarki empty.
            Select Case MII
                Case 48 To MyDarkRed
                    zMarki = Chr(MII)
            End Select
            ' zstr1 collects every character already added, so each marker character appears in
            ' the combo only once, however often it occurs in Markers.
            If (InStr(zstr1, zMarki) < 1) Then
                MyCont.Items.Add(zMarki)
                zstr1 &= zMarki
            End If
        Next
        ' Sorting is switched on after filling, so the first item shown below is the lowest
        ' character, not the first marker found.
        MyCont.Sorted = True
        If (MyCont.Items.Count > 0) Then
            MyCont.Text = MyCont.Items(0)
        Else
            MyCont.Text = "[none]"
        End If
    End Sub

    ''' <summary>
    ''' Keeps channels that look like integer code channels: ten spaced samples must all be whole
    ''' numbers within ±32000, and the title must not contain "set". A title beginning with "resp"
    ''' is preselected; otherwise the first kept title is used.
    ''' </summary>
    Public Sub StuffComboWithCriterionChannelTitles(MyCont As ComboBox)
        'a negative synonym method:)
        Dim x, z As Long, zStr As String
        Dim TestOK As Boolean, Chan As Integer, Val1 As Single, MyCnt As Long = 0

        MyCont.Items.Clear()
        For x = 0 To ALVAREL.Channels - 1 'scan through all channels producing STIM_0
            TestOK = True
            zStr = ALVAREL.Units(x) 'not all are real
            ' The title is mapped back to a channel number because zData is indexed by that
            ' number, not by the loop position.
            Chan = GetChannelNumber(zStr)
            ' With 1000 samples the step is 100, so samples 0, 100, … 900 are tested; one failure
            ' rejects the channel.
            For z = 0 To ALVAREL.Samples - 1 Step ALVAREL.Samples / 10 'y sampling
                Val1 = zData(Chan)(z)
                If Abs(Val1) > 32000 Then TestOK = False : Exit For
                If Val1 <> Int(Val1) Then TestOK = False : Exit For
            Next z
            If TestOK And InStr(LCase(zStr), "set") < 1 Then
                ' The "resp" preselection applies only while the combo text is still empty, so the
                ' first matching title wins.
                MyCnt += 1 : If Mid(LCase(zStr), 1, 4) = "resp" And MyCont.Text = "" Then MyCont.Text = zStr
                MyCont.Items.Add(zStr)
            End If
        Next x
        If MyCont.Text = "" And MyCnt >= 1 Then MyCont.Text = MyCont.Items(0).ToString
    End Sub

    ''' <summary>
    ''' Lists every channel title, sorted, and shows the first one after sorting.
    ''' </summary>
    Public Sub StuffComboWithChannelTitles(MyCont As ComboBox)
        'does just what it names!!!!
        Dim a As Integer, zstr As String
        MyCont.Items.Clear()
        For a = 0 To ALVAREL.Channels - 1
            zstr = ALVAREL.Units(a) 'not all are real
            MyCont.Items.Add(zstr)
        Next
        MyCont.Sorted = True
        MyCont.Text = MyCont.Items(0).ToString
    End Sub

    ''' <summary>
    ''' The checked state is read before removal because removing the item loses it; it is restored
    ''' at the new position. The item is stored back as its string.
    ''' </summary>
    Public Sub MoveUpList(List1 As CheckedListBox)
        Dim a As Integer, Str As String, ch As Boolean
        a = List1.SelectedIndex
        If a > -1 Then
            If a > 0 Then
                ch = List1.GetItemChecked(a)
                Str = List1.SelectedItem.ToString
                List1.Items.RemoveAt(a)
                List1.Items.Insert(a - 1, Str)
                List1.SelectedIndex = a - 1
                List1.SetItemChecked(a - 1, ch)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors MoveUpList. The last item and a missing selection are left unchanged.
    ''' </summary>
    Public Sub MoveDownList(List1 As CheckedListBox)
        Dim a As Integer, Str As String, ch As Boolean
        a = List1.SelectedIndex
        If a > -1 Then
            If a < (List1.Items.Count - 1) Then
                ch = List1.GetItemChecked(a)
                Str = List1.SelectedItem.ToString
                List1.Items.RemoveAt(a)
                List1.Items.Insert(a + 1, Str)
                List1.SelectedIndex = a + 1
                List1.SetItemChecked(a + 1, ch)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The sample count and the concatenated channel titles are captured before the macro runs.
    ''' UpdateInfo is called only if either differs afterward, so macros that change neither skip
    ''' the form refresh.
    ''' </summary>
    Public Sub ExecuteInteractiveMacro(Macro As String)
        'This executes the Macro text, or current content of the macro window
        Dim Zn As Integer, Lines() As String
        Dim zList As New StringBuilder, zList2 As New StringBuilder
        Dim oSamples As Integer = ALVAREL.Samples

        If (Macro = "") Then Exit Sub

        For Zn = 0 To (ALVAREL.Channels - 1)
            zList.Append(ALVAREL.Units(Zn))
        Next Zn

        ' Lines are split on CR+LF only; text joined by a bare LF reaches Interpret as a single
        ' line.
        Lines = Split(Macro, vbCrLf)
        ' The header line is appended to the macro window every time. The macro body is appended
        ' only when recording is checked.
        FrmSplitALVAREL.TxtMacro.Text &= "'ExecuteInteractiveMacro: " & vbCrLf
        For Zn = 0 To UBound(Lines)
            Interpret(Lines(Zn))
        Next
        If (FrmSplitALVAREL.ChkRecMacro.Checked = True) Then
            FrmSplitALVAREL.TxtMacro.Text &= vbCrLf & Macro
        End If

        For Zn = 0 To (ALVAREL.Channels - 1)
            zList2.Append(ALVAREL.Units(Zn))
        Next Zn

        If ((oSamples <> ALVAREL.Samples) Or (zList2.ToString() <> zList.ToString())) Then
            FrmSplitALVAREL.UpdateInfo()
        End If


    End Sub

    ''' <summary>
    ''' Returns nothing for Output_Only. Otherwise it emits one "writestats &lt;description&gt; to
    ''' &lt;destination&gt;" line per checked item whose text matches a StatsStuff description
    ''' case-insensitively. For User_Constant the K number is appended, e.g. "… to User_Constant 3".
    ''' </summary>
    Public Function ExtractWriteMacroCommands(List1 As CheckedListBox, CmbDestination As ComboBox, CmbKNum As ComboBox) As String
        Dim zstk As String, ae As Integer, be As Integer, zdetail As String = ""

        'exclude the obvious
        If CmbDestination.Text = "Output_Only" Then ExtractWriteMacroCommands = "" : Exit Function
        'build up and return the sequence to output the selection
        For ae = 0 To List1.Items.Count - 1
            If List1.GetItemChecked(ae) Then
                zstk = LCase(List1.Items(ae).ToString)
                For be = 0 To UBound(StatsStuff) - 1
                    If LCase(StatsStuff(be).Description) = zstk Then
                        zdetail &= "writestats " & StatsStuff(be).Description & " to " & CmbDestination.Text
                        If CmbDestination.Text = "User_Constant" Then zdetail &= " " & CmbKNum.Text
                        zdetail &= vbCrLf
                        Exit For
                    End If
                Next be
            End If
        Next ae
        ExtractWriteMacroCommands = zdetail
    End Function

    ''' <summary>
    ''' The header holds the file name, the active channel's title and the selection. Str pads
    ''' positive numbers with a space, so samples 100 to 200 read "Selection: 100 - 200". Each
    ''' checked item prints its StringValue if non-empty, else its formatted NumValue. "newline"
    ''' entries are skipped.
    ''' </summary>
    Public Function GetStatisticsOutput(List1 As CheckedListBox) As String
        Dim zstk As String, ae As Integer, be As Integer, zdetail As String = ""

        zdetail = "File: " & ALVAREL.FileName & vbCrLf
        zdetail &= "Channel: " & ALVAREL.Units(ALVAREL.Active) & vbCrLf
        zdetail &= "Selection:"
        If zCursor.Selected = True Then
            zdetail &= Str(zCursor.FromSample) & " -" & Str(zCursor.ToSample) & vbCrLf
        Else
            zdetail &= " whole recording (" & Format(ALVAREL.Samples) & " samples)" & vbCrLf
        End If
        zdetail &= "------ selected list ------" & vbCrLf
        For ae = 0 To List1.Items.Count - 1
            If List1.GetItemChecked(ae) Then
                zstk = LCase(List1.Items(ae).ToString)
                For be = 0 To UBound(StatsStuff)
                    If (LCase(StatsStuff(be).Description) = LCase(zstk)) And (zstk <> "newline") Then
                        If StatsStuff(be).StringValue <> "" Then
                            zdetail &= StatsStuff(be).Description & " = " & StatsStuff(be).StringValue & vbCrLf
                        Else
                            zdetail &= StatsStuff(be).Description & " = " & Format(StatsStuff(be).NumValue) & vbCrLf
                        End If
                        Exit For
                    End If
                Next be
            End If
        Next ae
        GetStatisticsOutput = zdetail
    End Function

    ''' <summary>
    ''' The path is the application-data folder plus "\ZalroRia" plus zFile. RegParams is replaced
    ''' only when the file exists and deserializes; if Deserialize throws, RegParams keeps its old
    ''' value and the exception propagates after the stream is closed.
    ''' </summary>
    Public Sub GetRegressionStructure(zFile As String)
        Dim zDir As String, iosr As IO.StreamReader, z1, zstr As String, zLines() As String, RP As RegressParams
        zDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        zDir &= "\ZalroRia"
        zDir = System.IO.Path.Combine(zDir, zFile)
        If System.IO.File.Exists(zDir) Then
            Dim ser_decerial As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim mstr As New System.IO.FileStream(zDir, IO.FileMode.OpenOrCreate)
            Try
                Dim ResParams As RegressParams = CType(ser_decerial.Deserialize(mstr), RegressParams)
                mstr.Flush()
                RegParams = ResParams
            Finally
                mstr.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The ZalroRia folder must already exist, or creating the FileStream throws. The current
    ''' RegParams is written whole.
    ''' </summary>
    Public Sub SetRegressionStructure(zFile As String)
        Dim ser_serrial As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim zDir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        zDir &= "\ZalroRia"
        zDir = System.IO.Path.Combine(zDir, zFile)

        Dim mstr As New System.IO.FileStream(zDir, IO.FileMode.OpenOrCreate)
        ser_serrial.Serialize(mstr, RegParams)
        mstr.Flush()
        mstr.Dispose()
    End Sub

    ''' <summary>
    ''' Same path rule as GetRegressionStructure, but IntParams is assigned after the Finally block,
    ''' once the stream is closed.
    ''' </summary>
    Public Sub GetIntegrationStructure(zFile As String)
        Dim zDir As String, iosr As IO.StreamReader, z1, zstr As String, zLines() As String, IP As IntegrateParams
        zDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        zDir &= "\ZalroRia"
        zDir = System.IO.Path.Combine(zDir, zFile)
        If System.IO.File.Exists(zDir) Then
            Dim ser_decerial As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim mstr As New System.IO.FileStream(zDir, IO.FileMode.OpenOrCreate)
            Try
                IP = CType(ser_decerial.Deserialize(mstr), IntegrateParams)
                mstr.Flush()
            Finally
                mstr.Dispose()
            End Try
            IntParams = IP
        End If
    End Sub

    ''' <summary>
    ''' Writes IntParams to the same location that GetIntegrationStructure reads from.
    ''' </summary>
    Public Sub SetIntegrationStructure(zFile As String)
        Dim ser_serrial As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim zDir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        zDir &= "\ZalroRia"
        zDir = System.IO.Path.Combine(zDir, zFile)
        Dim mstr As New System.IO.FileStream(zDir, IO.FileMode.OpenOrCreate)
        ser_serrial.Serialize(mstr, IntParams)
        mstr.Flush()
        mstr.Dispose()
    End Sub

    ''' <summary>
    ''' With a saved file, the list is rebuilt from a 43-entry array restoring each checked flag;
    ''' the file must hold at least 43 entries. Without one, the StatsStuff descriptions are listed
    ''' and the first three are checked as defaults.
    ''' </summary>
    Public Sub GetStatsList(ByRef List1 As CheckedListBox, listFile As String)
        Dim a, Lin As String, zDir As String, b As Integer
        zDir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        zDir &= "\ZalroRia"
        zDir = System.IO.Path.Combine(zDir, listFile)
        If System.IO.File.Exists(zDir) Then
            Dim z1(42) As zStats, ser_decerial As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim mstr As New System.IO.FileStream(zDir, IO.FileMode.OpenOrCreate)
            Try
                z1 = CType(ser_decerial.Deserialize(mstr), zStats())
                mstr.Flush()
            Finally
                mstr.Dispose()
            End Try
            List1.Items.Clear()
            For b = 0 To 42
                a = z1(b).Description
                ' Slots with no description are skipped. VB treats a missing string as equal to
                ' "", so unfilled slots saved by SetStatsList are skipped as well.
                If a <> "" Then
                    List1.Items.Add(a)
                    List1.SetItemChecked(b, z1(b).IsChecked)
                End If
            Next b
        Else
            List1.Items.Clear()
            For b = 0 To 42
                a = StatsStuff(b).Description
                If a <> "" Then List1.Items.Add(a)
            Next b
            For b = 0 To 2
                List1.SetItemChecked(b, True)
            Next b
        End If
    End Sub

    ''' <summary>
    ''' Copies the list's order, text and checked flags into a fixed 43-slot array, so the list may
    ''' hold at most 43 items. Unused slots are saved empty.
    ''' </summary>
    Public Sub SetStatsList(ByRef List1 As CheckedListBox, listFile As String)
        Dim b As Integer, z1(42) As zStats
        Dim ser_serrial As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim zDir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        zDir &= "\ZalroRia"
        zDir = System.IO.Path.Combine(zDir, listFile)
        Dim mstr As New System.IO.FileStream(zDir, IO.FileMode.OpenOrCreate)
        For b = 0 To List1.Items.Count - 1
            z1(b).IsChecked = List1.GetItemChecked(b)
            z1(b).Description = List1.Items(b).ToString
        Next
        ser_serrial.Serialize(mstr, z1)
        mstr.Flush()
        mstr.Dispose()
        ' The list is emptied after saving, so GetStatsList must be called to show it again.
        List1.Items.Clear()
    End Sub


End Module
