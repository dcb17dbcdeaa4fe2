' Pulls keyword-tagged values out of free-text command strings, reads bracketed calibration
' numbers from ALVAREL.Remarks, and edits the shared recording in place. Channel samples live in
' zData, indexed by the number GetChannelNumber returns. Markers are packed integers (code *
' 1000000 + sample position) held in Markers, with ALVAREL.Markers as their count. DoStoreMarkers
' must run before DoRestoreMarkers can bring back that snapshot. Interpret_XY_To_Distance ties
' parsing and channel data together by replacing a channel with the cumulative path length of an
' X/Y trace.
Option Explicit On

Imports LibExpeData
Imports System.Math
Imports System.Text

Partial Public Module Module1


#Region "Data and the data header (as recorded on disk)"

#End Region

#Region "VB6"

#End Region

#Region "Operation logic"

#Region "Interpreter commands - general parameters"

    ''' <summary>
    ''' Returns -1003 when the keyword or its value cannot be located. Example: "cmd width 12" with
    ''' a = "width" finds " width " at 4, steps to 9 (last letter), finds the space at 10, then
    ''' reads "12" from 11.
    ''' </summary>
    Public Function GetStringParameterInteger(ByVal SourceString As String, ByVal a As String) As Integer
        ' looks for an integer number following string:
        ' "a #<integer>#" or "a #={<integer>}#" or "a <integer>"
        Dim s As String
        Dim width, value As Integer

        a = Trim$(a)
        ' A keyword written as "{width}" is reduced to "width" before searching.
        If InStr(a, "{") = 1 And InStr(a, "}") = Len(a) Then
            a = Replace(a, "{", " ")
            a = Replace(a, "}", " ")
            a = Trim$(a)
        End If
        SourceString = Replace(SourceString, vbTab, " ")
        ' Turning "=" into a space makes "width=12" and "width = 12" read like "width 12".
        SourceString = Replace(SourceString, "=", " ")
        SourceString = Replace(SourceString, "  ", " ")

        ' With line breaks present, no leading space is demanded, so a keyword starting a line
        ' (right after vbCrLf) still matches; value is then the first letter rather than the
        ' leading space.
        If InStr(SourceString, vbCrLf) > 0 Then
            value = InStr(LCase(SourceString), LCase(a) & " ")
        Else
            value = InStr(LCase(SourceString), " " & LCase(a) & " ")
        End If
        If value < 1 Then Return -1003
        value = value + Len(a)
        If value >= Len(SourceString) Then Return -1003
        width = InStr(value, SourceString, " ")
        ' The space after the keyword must exist, must not be the last character and must lie
        ' within Len(a)+5 characters, otherwise the match is rejected.
        If width < 1 Or width = Len(SourceString) Or width - value > Len(a) + 5 Then Return -1003

        s = Trim$(Mid$(SourceString, width + 1, 15))
        If Mid$(s, 1, 1) = "=" Then Mid$(s, 1, 1) = " "
        ' Commas become points so Val reads "12,6" as 12.6; Val stops at the first non-numeric
        ' character and CInt then rounds, giving 13.
        s = Replace(s, ",", ".")
        Return CInt(Val(s))
    End Function

    ''' <summary>
    ''' Uses the same keyword lookup as GetStringParameterInteger but returns the single
    ''' space-delimited token after it, or "" when not found; "=" is not stripped here.
    ''' </summary>
    Public Function GetStringParameterString(ByVal SourceString As String, ByVal a As String) As String
        'looks for a string parameter following string "a".
        Dim value, width As Integer
        Dim s As String

        a = Trim$(a)
        SourceString = Replace(SourceString, vbTab, " ")
        SourceString = Replace(SourceString, "  ", " ")

        If InStr(SourceString, vbCrLf) > 0 Then
            value = InStr(LCase(SourceString), LCase(a) & " ")
        Else
            value = InStr(LCase(SourceString), " " & LCase(a) & " ")
        End If
        If value < 1 Then Return ("")
        value = value + Len(a)
        If value >= Len(SourceString) Then Return ("")
        width = InStr(value, SourceString, " ")
        If width < 1 Or width = Len(SourceString) Or width - value > Len(a) + 5 Then Return ("")

        s = Trim$(Mid$(SourceString, width + 1, Len(SourceString)))
        value = InStr(s, " ") 'find "space" delimiting the parameter value
        ' Cutting at the first space keeps only the first word, so "name alpha beta" yields
        ' "alpha".
        If value > 1 Then s = Mid$(s, 1, value - 1)
        Return Trim$(s)
    End Function

    ''' <summary>
    ''' Returns every space-separated token after the keyword; on a failed lookup the result is a
    ''' two-slot array whose entries are Nothing.
    ''' </summary>
    Public Function GetStringParameterStrings(ByVal SourceString As String, ByVal a As String, Optional Parameters As Integer = 0) As String()
        Dim value, width As Integer
        Dim s As String
        Dim ReturnList(1) As String

        a = Trim$(a)
        SourceString = Replace(SourceString, vbTab, " ")
        SourceString = Replace(SourceString, "  ", " ")
        'looks for a string parameter following string "a".
        If InStr(SourceString, vbCrLf) > 0 Then
            value = InStr(LCase(SourceString), LCase(a) & " ")
        Else
            value = InStr(LCase(SourceString), " " & LCase(a) & " ")
        End If
        If value < 1 Then Return ReturnList
        value = value + Len(a)
        width = InStr(value, SourceString, " ")
        If width < 1 Or width = Len(SourceString) Or width - value > Len(a) + 5 Then Return ReturnList

        s = Trim$(Mid$(SourceString, width + 1, Len(SourceString)))
        s = Replace(s, "  ", " ")

        ReturnList = Split(s, " ")
        ' A positive Parameters fixes the upper bound at Parameters, truncating extra tokens or
        ' padding with Nothing.
        If Parameters > 0 Then ReDim Preserve ReturnList(Parameters)

        Return ReturnList
    End Function

#End Region

#Region "Calibration factors"

    ''' <summary>
    ''' Returns -1 for an empty instrument or ParamNum &lt; 1, and Missing when the "instrument:"
    ''' tag or the requested bracket is absent. With Remarks "WP: 1776 [-40] [5.3] [0201]", ParamNum
    ''' 2 lands on the second "[" and Val reads 5.3, stopping at "]".
    ''' </summary>
    Public Function GetCalParameterValue(ByVal Instrument As String, ByVal ParamNum As Integer, Optional ByVal InReverse As Boolean = False) As Single
        'Returns calibration factor from Remarks.
        'GetCalParameterValue(Instrument, ParamNum)
        ' Example zero value or resistor calibration from Remarks (station WP, 1st parameter, "[...]"
        'GetCalParameterValue("WP", 1, 0)
        ' does not search in reverse unless InReverse is set

        Dim s As String, keyword As String
        Dim i, k, sPosition As Integer

        If Instrument = ("") Or ParamNum < 1 Then Return (-1.0F)
        keyword = LCase(Instrument) & ":"
        s = LCase(ALVAREL.Remarks)
        ' Reverse search picks the last "instrument:" entry, so a later entry for the same
        ' instrument wins.
        If InReverse Then
            k = InStrRev(s, keyword)
        Else
            k = InStr(s, keyword)
        End If
        If k < 1 Then Return (Missing)

        sPosition = k
        For i = 1 To ParamNum
            ' Each search starts one past the previous bracket, so the loop advances to the
            ' ParamNum-th "[" after the tag.
            sPosition = InStr(sPosition + 1, s, "[")
            If sPosition < 1 Then Exit For
        Next
        ' A failed search leaves sPosition 0, which is below k; a bracket as the final character
        ' has no number after it.
        If sPosition < k Or sPosition = Len(s) Then Return (Missing)

        Return (CSng(Val(Mid$(s, sPosition + 1, 15))))

    End Function

    ''' <summary>
    ''' Rescales every sample of the channel by NewGain / StoredGain, where StoredGain is the second
    ''' bracketed Remarks value for that channel name; e.g. stored 5.3 and NewGain 1 multiply each
    ''' sample by about 0.1887.
    ''' </summary>
    Public Function Do_Correct_WVP_Gain(ByVal WVPChan As String, ByVal CritGain As Single, Optional ByVal NewGain As Single = 1) As Boolean
        ' corrects WVPChan gain values (2nd cal. parameter) for the given probe to the new value (or =1)
        Dim GainChan As Integer
        Dim ip As Integer
        Dim Coeff As Single, StoredGain As Single

        'How to get zero from Remarks: WP: 1776  [-40]  [5.3]  [0201]=WP1.1 ...
        GainChan = GetChannelNumber(WVPChan)
        ' A negative channel number means the name did not resolve, so nothing is changed.
        If GainChan < 0 Then Return (False)

        StoredGain = GetCalParameterValue(WVPChan, 2, True)
        If StoredGain = Missing Then Return (False)

        Coeff = NewGain / StoredGain

        For ip = 0 To ALVAREL.Samples - 1
            zData(GainChan)(ip) = zData(GainChan)(ip) * Coeff
        Next
        Return (True)

    End Function
#End Region

#Region "Manipulation with markers"

    ''' <summary>
    ''' Entries are checked in array order, so the result is the first qualifying entry stored, not
    ''' necessarily the smallest position. An entry 77000250 decodes to position 250 and code 77.
    ''' </summary>
    Public Function GetAnyMarkerPosition(ByVal ScanFrom As Integer, ByVal MaxCode As Integer, ByRef ASCIICode As Integer) As Integer
        ' returns position (as INTEGER) of the 1st marker in a range of positions [ScanFrom - ALVAREL.Samples-1].
        ' ASCII Code > MaxCode is ignored
        ' In ASCIICode returns ASCII code of the marker

        Dim WasFound As Boolean
        Dim i, j, MarkerASCIICode, MarkerPosition As Integer

        WasFound = False
        For i = 0 To UBound(Markers)
            MarkerPosition = Markers(i) Mod 1000000
            MarkerASCIICode = Markers(i) \ 1000000
            Select Case MarkerPosition
                ' The range is inclusive; a ScanFrom beyond the last sample matches nothing.
                Case ScanFrom To ALVAREL.Samples - 1
                    If MarkerASCIICode <= MaxCode Then
                        WasFound = True
                        Exit For
                    End If
            End Select
        Next

        If WasFound Then
            j = MarkerPosition
            ASCIICode = MarkerASCIICode
        Else
            j = -1 : ASCIICode = -1
        End If
        Return (j)

    End Function

    ''' <summary>
    ''' Deletes every marker whose code matches the first character of Mark (both cases when
    ''' anyCase), compacts the survivors and lowers ALVAREL.Markers to the new count.
    ''' </summary>
    Public Sub EraseAnyMarker(ByVal Mark As String, Optional ByVal anyCase As Boolean = True)
        'reconstruct makers by deleting all Mark(s); length of the Markers() is ALVAREL.markers-1 !!!!!!!!
        Dim OFascii, OFasciil As Integer
        Dim i, p, s As Integer
        Dim NewMarkers() As Integer

        If Mark = "" Or ALVAREL.Markers = 0 Then Exit Sub
        If anyCase Then
            OFascii = Asc(Mid$(UCase(Mark), 1, 1))
            OFasciil = Asc(Mid$(LCase(Mark), 1, 1))
        Else
            ' -5 as the lower-case code can never equal a decoded code, so only the exact
            ' character matches.
            OFascii = Asc(Mid$(Mark, 1, 1)) : OFasciil = -5
        End If

        For i = 0 To UBound(Markers)
            p = Markers(i) Mod 1000000
            s = Markers(i) \ 1000000
            If s = OFascii Or s = OFasciil Then
                ' -5 flags the entry for removal; the copy loop keeps only non-negative entries.
                Markers(i) = -5
            End If
        Next

        ' Only the first ALVAREL.Markers entries are markers, so spare slots past them are not
        ' copied.
        ReDim NewMarkers(ALVAREL.Markers)

        s = 0
        For i = 0 To Math.Min(UBound(Markers), ALVAREL.Markers - 1)
            If Markers(i) >= 0 Then
                NewMarkers(s) = Markers(i) : s = s + 1
            End If
        Next

        ' When nothing was removed the arrays and count are left untouched.
        If s = ALVAREL.Markers Then Exit Sub
        For i = 0 To s - 1
            Markers(i) = NewMarkers(i)
        Next
        ' If every marker was removed, s is 0 and Markers becomes an empty array.
        ReDim Preserve Markers(s - 1)
        ALVAREL.Markers = s
    End Sub

    ''' <summary>
    ''' ScanTo = 0 means "to the last sample", so a range ending exactly at sample 0 cannot be
    ''' requested; results follow array order as in GetAnyMarkerPosition.
    ''' </summary>
    Public Function GetMarkerPosition(ByVal ScanFrom As Integer, ByVal ASCIICode As Integer, Optional ByVal ScanTo As Integer = 0, Optional ByVal AnyCase As Boolean = False) As Integer
        'returns position of the 1st marker with given ASCIICode, within range [ScanFrom - ScanTo] or [ScanFrom - ALVAREL.Samples - 1].
        'If AnyCase=True, then marker's ASCII code is converted to UPPER code
        Dim WasFound As Boolean
        Dim i, MarkerPosition, MarkerASCIICode As Integer
        Dim s As String

        If AnyCase Then
            i = Asc(UCase(Chr(ASCIICode)))
            ASCIICode = i
        End If

        If ALVAREL.Markers < 1 Then Return (-1)
        If ScanTo = 0 Then ScanTo = ALVAREL.Samples - 1
        ' ScanFrom is clamped to the last sample so an oversized start still checks the final
        ' position.
        If ScanFrom > ALVAREL.Samples - 1 Then ScanFrom = ALVAREL.Samples - 1

        WasFound = False
        For i = 0 To UBound(Markers)
            MarkerPosition = Markers(i) Mod 1000000
            MarkerASCIICode = Markers(i) \ 1000000
            If AnyCase Then
                s = UCase(Chr(MarkerASCIICode))
                MarkerASCIICode = Asc(s)
            End If
            Select Case MarkerPosition
                Case ScanFrom To ScanTo
                    If MarkerASCIICode = ASCIICode Then WasFound = True : Exit For
            End Select
        Next
        If WasFound Then
            Return (MarkerPosition)
        Else
            Return (-1)
        End If
    End Function

    ''' <summary>
    ''' Snapshots Markers into StoredMarkers with upper bound equal to the marker count, and records
    ''' that count for DoRestoreMarkers.
    ''' </summary>
    Public Sub DoStoreMarkers()
        Dim i As Integer
        ' Only entries that fit in ALVAREL.Markers + 1 slots are copied.
        ReDim StoredMarkers(ALVAREL.Markers)
        ALVAREL.StoredMarkers = ALVAREL.Markers
        For i = 0 To UBound(Markers)
            If i <= UBound(StoredMarkers) Then
                StoredMarkers(i) = Markers(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A stored count of zero only clears ALVAREL.Markers; the Markers array itself is not resized.
    ''' </summary>
    Public Sub DoRestoreMarkers()
        Dim i As Integer
        If ALVAREL.StoredMarkers = 0 Then
            ALVAREL.Markers = 0 : Exit Sub
        End If

        ' The count is capped at the snapshot's upper bound so the copy loop cannot read past
        ' StoredMarkers.
        If UBound(StoredMarkers) < ALVAREL.StoredMarkers Then ALVAREL.StoredMarkers = UBound(StoredMarkers)

        ReDim Markers(ALVAREL.StoredMarkers - 1)
        For i = 0 To ALVAREL.StoredMarkers - 1
            Markers(i) = StoredMarkers(i)
        Next
        ALVAREL.Markers = ALVAREL.StoredMarkers
    End Sub

#End Region

#Region "Conversion of X/Y to distance"

    ''' <summary>
    ''' Word 0 is skipped and each recognised keyword consumes the following word as its value; all
    ''' words are lower-cased before use, including channel names.
    ''' </summary>
    Public Function Interpret_XY_To_Distance(ByVal a As String) As Boolean
        'looks for X_CHANNEL, Y_CHANNEL, MINIMUM_DISTANCE, DESTINATION_CHANNEL commands
        ' in the argument string 'a'
        Dim X_Channel, Y_Channel, DestinationChannel As String
        Dim NumberX, NumberY, DestNumber As Integer
        Dim i, p As Integer
        Dim MinimumDistance, Factor As Single
        Dim Re, Rf, Rsx, Rsy, TempDistance, TotalDistance As Single

        X_Channel = ""
        Y_Channel = ""
        MinimumDistance = 0.0
        Factor = 1
        DestinationChannel = ""

        Try
            a = Replace(a, vbTab, " ")
            ' Collapsing " = " lets "x_channel = 3" parse as the pair "x_channel 3".
            a = Replace(a, " = ", " ")
            a = Replace(a, "  ", " ")

            Dim Parts() As String = Split(LCase(a), " ")
            i = UBound(Parts)
            ' Doubling the array lets a keyword given as the last word read Nothing as its value
            ' instead of indexing past the end.
            ReDim Preserve Parts(i * 2)
            For p = 1 To i
                Select Case LCase(Parts(p))
                    Case "xchannel", "x_channel"
                        p += 1 : X_Channel = Parts(p)
                    Case "ychannel", "y_channel"
                        p += 1 : Y_Channel = Parts(p)
                    Case "destination_channel"
                        p += 1 : DestinationChannel = Parts(p)
                    Case "minimum_distance"
                        p += 1 : MinimumDistance = GetValue(Parts(p), 0)
                    Case "cm_per_unit"
                        p += 1 : Factor = GetValue(Parts(p), 0)
                End Select

            Next

            ' Without a destination the result overwrites the X channel.
            If DestinationChannel = "" Then DestinationChannel = X_Channel
            NumberX = GetChannelNumber(X_Channel)
            NumberY = GetChannelNumber(Y_Channel)
            DestNumber = GetChannelNumber(DestinationChannel)

            If NumberX < 0 Or NumberY < 0 Or DestNumber < 0 Then
                ALVAREL.ErrorString = "XY to Distance: Channel not found"
                Return (False)
            End If

            'if minimum distance <> 0 then Compare distance to minimum distance
            Dim Distances(ALVAREL.Samples - 1) As Single
            TotalDistance = 0.0
            For p = 1 To ALVAREL.Samples - 1
                Re = zData(NumberX)(p - 1) * Factor
                Rf = zData(NumberY)(p - 1) * Factor
                Rsx = zData(NumberX)(p) * Factor
                Rsy = zData(NumberY)(p) * Factor

                ' A step is skipped when any scaled coordinate reaches magnitude 10000, and the
                ' running total is carried forward unchanged. From (0,0) to (3,4) with factor 1
                ' the step is 5; with minimum_distance 6 it is not added.
                If (Abs(Re) < 10000.0 And Abs(Rsx) < 10000.0 _
                        And Abs(Rf) < 10000.0 And Abs(Rsy) < 10000.0) Then
                    TempDistance = CSng(Sqrt(((Re - Rsx) ^ 2 + (Rf - Rsy) ^ 2)))
                    If TempDistance >= MinimumDistance Then TotalDistance += TempDistance
                End If
                Distances(p) = TotalDistance
            Next
            ' Results are written only after the whole pass because the destination may be the X
            ' channel, whose earlier samples the distance loop still reads; sample 0 is left
            ' unchanged.
            For p = 1 To ALVAREL.Samples - 1
                zData(DestNumber)(p) = Distances(p)
            Next
            Interpret_XY_To_Distance = True

        Catch ex As Exception
            ALVAREL.ErrorString = Err.Description
            Interpret_XY_To_Distance = False
        End Try

    End Function

#End Region

#End Region

End Module
