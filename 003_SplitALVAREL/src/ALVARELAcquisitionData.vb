' Presents a recording held in shared module state (the ALVAREL header, the zData sample arrays
' and the Markers array) through IAcquisitionData. Start and end times are fixed once in the
' constructor, and the time conversions scale sample indices by SInt seconds. Each marker is
' packed into one number as key code times 1,000,000 plus sample; ReadMarkers decodes these and
' AddMarker appends them.
Imports LibExpeData

Public Class ALVARELAcquisitionData
    Implements IAcquisitionData


    Dim _startDate As DateTime
    Dim _endDate As DateTime

    Public Sub New()
        ' The header time marks the end of the recording; the start is found by stepping back over
        ' all samples. With 3600 samples and SInt 2, that is 7200 seconds back.
        _endDate = New DateTime(ALVAREL.Year, ALVAREL.Month, ALVAREL.Day, ALVAREL.Hour, ALVAREL.Minute, ALVAREL.Second)
        _startDate = _endDate.AddSeconds(-(ALVAREL.Samples * ALVAREL.SInt))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' Searches Units, the array GetChannels exposes as channel names, and returns the first
    ''' matching index, or -1 when none matches.
    ''' </summary>
    Public Function GetChannelByName(name As String) As Integer Implements IAcquisitionData.GetChannelByName
        For i = 0 To ALVAREL.Channels - 1
            If ALVAREL.Units(i) = name Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function GetChannels() As List(Of Channel) Implements IAcquisitionData.GetChannels
        Dim ret As New List(Of Channel)
        For i = 0 To ALVAREL.Units.Length - 1
            Dim ch As New Channel
            If ALVAREL.Units(i) Is Nothing Then Continue For
            ch.Name = ALVAREL.Units(i)
            ch.Units = ALVAREL.Units2(i)
            ret.Add(ch)
        Next
        Return ret
    End Function

    Public Function ReadSampleCount() As UInteger Implements IAcquisitionData.ReadSampleCount
        Return ALVAREL.Samples
    End Function

    Public Function ReadSample(channel As Integer, sample As Long) As Single Implements IAcquisitionData.ReadSample
        Return zData(channel)(sample)
    End Function

    Public Function ReadMarkers() As List(Of Marker) Implements IAcquisitionData.ReadMarkers
        Dim ret As New List(Of Marker)
        If Markers Is Nothing Then Return ret
        ' The array keeps spare slots; ALVAREL.Markers counts the entries in use.
        For i = 0 To ALVAREL.Markers - 1
            Dim m = Markers(i)
            Dim mm As New Marker
            ' Integer division splits the packed value: 65000123 gives key 65 and sample 123, so a
            ' sample at or above 1,000,000 would spill into the key.
            mm.Key = m \ 1000000
            mm.Sample = m Mod 1000000
            ret.Add(mm)
        Next
        Return ret
    End Function

    Public Function SampleToDateTime(sample As Long) As DateTime Implements IAcquisitionData.SampleToDateTime
        Return _startDate.AddSeconds(sample * ALVAREL.SInt)
    End Function

    Public Function DateTimeToSample(dateTime As DateTime, sampleCount As Long) As Long Implements IAcquisitionData.DateTimeToSample
        ' Example with SInt 2: 7 seconds after start gives 3.5, which CLng rounds to the even
        ' value 4; the result is then clamped to the range 0 through Samples.
        Dim sample = CLng(dateTime.Subtract(_startDate).TotalSeconds / ALVAREL.SInt)
        If sample < 0 Then sample = 0
        If sample > ALVAREL.Samples Then sample = ALVAREL.Samples
        Return sample
    End Function

    Public Sub AddMarker(sample As Long, key As Char) Implements IAcquisitionData.AddMarker
        ' The new upper bound equals the old count, which leaves exactly one free slot at the end;
        ' the count rises only after the write, so it indexes that slot.
        ReDim Preserve Markers(ALVAREL.Markers)
        Markers(ALVAREL.Markers) = sample + AscW(key) * 1000000
        ALVAREL.Markers += 1
    End Sub

    Public Sub AddMarker(sample As Long, key As Char, note As String) Implements IAcquisitionData.AddMarker
    End Sub
End Class
