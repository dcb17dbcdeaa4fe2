' Parses an "Active" command to pick the working channel, turns dotted version strings into
' comparable integers, and sums path length from paired position channels. Interpret_Active
' resolves its argument through GetChannelNumber and GetValue, then sets ALVAREL.Active and
' Target, updates the graph and drops undo when the channel changes. GetTotalDistanceFromXY finds
' its x and y channels by a numeric suffix and walks zData sample by sample.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports LibDataAnalysis
Imports LibExpeData
Imports LibExpeDataUI
Imports NLog
Partial Public Module Module1

    Public Function Interpret_Active(ByVal InputString As String) As Boolean

        'Format:  "Active Variable-name" or "Active channel Cnnnnn"

        Dim i As Integer, previousActive As Integer
        Dim s As String


        previousActive = ALVAREL.Active

        i = InStr(LCase(InputString), "channel")
        ' When "channel" follows another word, i moves to the next space so the rest is the
        ' channel token, e.g. "Active channel C0085" gives s = "C0085".
        If i > 1 And i < Len(InputString) Then
            i = InStr(i + 1, InputString, " ")  'Find next space
        End If

        s = ""
        If i > 0 And i < Len(InputString) Then 'Active channel Cnnnnn  format
            s = Trim(Mid(InputString, i, Len(InputString)))
        End If
        If s = "" Then
            'No recognised 'channel' keyword present; maybe just "active Cnnnnn" though:

            i = InStr(LCase(InputString), " ")
            If (i > 1 And i < Len(InputString)) Then
                s = Trim(Mid(InputString, i, Len(InputString))) 'Remove leading blanks
            End If
            If s = "" Then
                ALVAREL.ErrorString = "Active channel not specified"
                Return False
            End If
        End If

        ' Tries a channel name first, then a plain number, then "C" followed by up to five digits.
        i = GetChannelNumber(s)
        If i < 0 Then
            'EG val("FPNPX") is zero
            Dim d As Single = GetValue(s, 0)
            ' A number is accepted only inside 0 to Channels-1, so an out-of-range value leaves i
            ' negative.
            If d >= 0 And d <= ALVAREL.Channels - 1 Then i = GetValue(s, 0)
            If i < 0 Then
                'If i = c0085 = "C0085", then mid(s,1,1) = Cnnn
                s = LCase(s)
                If Mid(s, 1, 1) = "c" And Len(s) >= 2 Then
                    ' For "c0085" this keeps "0085", which gives channel 85 if Channels is above
                    ' 85.
                    s = Mid(s, 2, 5)
                    d = GetValue(s, 0)
                    If d >= 0 And d <= ALVAREL.Channels - 1 Then i = GetValue(s, 0)
                End If
            End If
        End If

        If i < 0 Then
            'Name not found
            ALVAREL.ErrorString = "Active channel: " & s & " not found"
            Return False
        End If

        ALVAREL.Active = i
        ALVAREL.Target = i 'Graph: same 'active' and 'target' channel
        If Graph IsNot Nothing Then Graph.SetChannel(i)
        If Graph IsNot Nothing Then Graph.SetChannel(i)
        ' Undo is cleared only when the active channel actually changes.
        If previousActive <> i Then ALVAREL.CanUndo = False


        Return True
    End Function


    Public Function GetintegerFromVersionString(v As String) As Integer
        'Integer from version string: eg "7.17.02"  => 71702000
        Dim vint As Integer, v1 As Integer, v2 As Integer, s As String
        Dim i As Integer = InStr(v, ".")
        If i < 1 Then
            '7 => 70000000
            vint = 1E7 * Val(v)
            Return vint
        End If
        ' s keeps the first dot, e.g. "7.", which Val reads as 7.
        s = Mid(v, 1, i)
        vint = 1E7 * Val(s)
        If i = Len(v) Then
            Return vint
        End If
        Dim j As Integer = InStr(i + 1, v, ".")
        If j > i And j < Len(v) Then
            '7.17.02
            s = Mid(v, i + 1, j - i - 1)
            v1 = 1E5 * Val(s)
            ' For "7.17.02" the sum is 70000000 + 1700000 + 2000 = 71702000.
            v2 = 1E3 * Val(Mid(v, j + 1, 5))
        Else
            ' With one dot, "7.5" gives 70000000 + 500000.
            s = Mid(v, i + 1, 5)
            v1 = 1E5 * Val(s)
            v2 = 0
        End If
        Return vint + v1 + v2
    End Function
    Public Function GetTotalDistanceFromXY(ByVal AnNum As Integer, ByVal zStart As Integer, ByVal zEnd As Integer, Optional MinDist As Single = 0) As Single
        Dim i As Integer, ychan As Integer
        Dim xchan As Integer = GetChannelNumber("xpos_" & Format(AnNum))
        Dim zDist As Single, xTemp As Single, yTemp As Single, xPos As Single, yPos As Single
        ychan = GetChannelNumber("ypos_" & Format(AnNum))
        ' Returns -1 when either position channel is missing.
        If ychan < 0 Or xchan < 0 Then
            Return -1
        End If
        ' The loop reads sample i-1, so a start of 0 is raised to 1 and the first pair is samples
        ' 1 and 2.
        If zStart = 0 Then zStart = 1
        If zEnd >= ALVAREL.Samples Then zEnd = ALVAREL.Samples - 1

        Dim fTotalDist As Single = 0
        For i = zStart + 1 To zEnd
            xPos = zData(xchan)(i - 1)
            yPos = zData(ychan)(i - 1)
            xTemp = zData(xchan)(i)
            yTemp = zData(ychan)(i)
            ' A segment is skipped when any coordinate has magnitude 10000 or more.
            If Math.Abs(xPos) < 10000 And Math.Abs(xTemp) < 10000 And Math.Abs(yPos) < 10000 And Math.Abs(yTemp) < 10000 Then '10,000 => no connection
                zDist = Math.Sqrt((xPos - xTemp) ^ 2 + (yPos - yTemp) ^ 2)    'Micron
                ' Steps shorter than MinDist are ignored, e.g. (0,0) to (3,4) adds 5 unless
                ' MinDist exceeds 5.
                If zDist >= MinDist Then fTotalDist = fTotalDist + zDist
            End If
        Next i
        Return fTotalDist
    End Function


End Module
