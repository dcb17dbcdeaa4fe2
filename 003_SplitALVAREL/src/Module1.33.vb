' Equalizes two data channels from a space-separated command string, and also holds two small
' helpers. Interpret_Equalize_Channels reads its keywords and checks them. It then walks the
' recording section by section, using either marker pairs or runs where a value channel meets a
' comparison, and averages both channels over a window in each section. Those averages are
' interpolated across every sample, linearly or by Catmull-Rom, and both channels are rescaled
' toward the mean of the two curves. ReturnMarker turns a marker token into the text whose first
' character code identifies the marker, and SearchText finds text in an Excel text box.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports ExpeData
Imports ExpeDataUI
Imports Microsoft.Office.Interop

Partial Module Module1

    'Main Structures


    Function Interpret_Equalize_Channels(a As String) As Boolean

        ' Tabs become spaces and runs of spaces are collapsed to one. Leading or trailing spaces
        ' still leave empty tokens, which the keyword loop ignores.
        a = Replace(a, vbTab, " ")
        ' A single Replace pass turns three spaces into two, so it repeats until no double space
        ' is left.
        Do While InStr(a, "  ") > 0
            a = Replace(a, "  ", " ")
        Loop

        Dim i, j, k, MaxT, SyncMarker1, SyncMarker2, SyncMarkerA As Integer
        Dim V1 As String
        Dim V2 As String
        Dim VC As String

        Dim V As Single
        Dim VV As Single
        Dim VV1 As Single
        Dim VV2 As Single
        Dim VV3 As Single
        Dim VVV As Boolean
        Dim Pt0, Pt1, Pt2, Pt3 As Double
        Dim CB As Integer

        Dim p1 As Double
        Dim pp1 As Integer
        Dim c1 As Integer
        Dim q As Integer
        Dim c2 As Integer

        Dim Not_Understood As Boolean
        Dim MarkerX1 As Integer
        Dim MarkerX2 As Integer
        Dim WindowLen As Integer
        Dim CL1 As Integer
        Dim CL2 As Integer
        Dim CL3 As Integer
        Dim Comparator As String
        Dim Method As String
        Dim ZZD()() As Single
        Dim ZZX() As Single
        Dim ZZY() As Integer
        Dim ZZZ()() As Single
        Dim ZZZA() As Single

        Dim S1, S2 As Integer

        Dim sS1 As String

        Dim vA() As String

        ' Token 0 is never read as a keyword, because the keyword loop starts at index 1.
        vA = Split(a, " ")
        MaxT = UBound(vA)
        ' Keywords read their values by advancing i, and value_channel reads three. The extra
        ' empty slots let a keyword near the end read past the last real token without going
        ' outside the array.
        ReDim Preserve vA(MaxT * 2)

        S1 = -1
        S2 = -1

        ' The leading space means "selected" only matches as a separate word. It is used only
        ' while the cursor holds a selection; otherwise the from/to parameters give the range.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected = True Then
            S1 = zCursor.FromSample
            S2 = zCursor.ToSample
        Else
            S1 = GetStringParameterInteger(a, "from")
            S2 = GetStringParameterInteger(a, "to")
        End If

        ' A missing or negative start becomes sample 0, and a missing or out-of-range end becomes
        ' the last sample.
        If S1 < 0 Then S1 = 0
        If S2 < 0 Or S2 >= ALVAREL.Samples Then S2 = ALVAREL.Samples - 1

        Not_Understood = False
        ' VV left at Missing later selects marker-pair mode. A value_channel entry gives it a
        ' threshold and switches the section search to value mode.
        VV = Missing
        SyncMarker1 = -1
        SyncMarker2 = -1
        SyncMarkerA = -1
        Comparator = ""
        Method = ""
        ' Row 0 collects channel_1 window averages and row 1 collects channel_2 averages. Both are
        ' indexed from 1 by the section count pp1, and ZZY holds the sample index each average
        ' belongs to.
        ReDim ZZD(1)
        For j = 0 To 1
            ReDim ZZD(j)(ALVAREL.Samples)
        Next j

        ReDim ZZY(ALVAREL.Samples)

        ' Each keyword consumes its following tokens by advancing i, so values are never seen as
        ' keywords.
        For i = 1 To MaxT
            Select Case LCase(vA(i))
                Case "channel_1"
                    i = i + 1
                    V1 = vA(i)
                    c1 = GetChannelNumber(vA(i))
                Case "channel_2"
                    i = i + 1
                    V2 = vA(i)
                    c2 = GetChannelNumber(vA(i))
                Case "destination_channel"
                    i = i + 1
                    VC = vA(i)
                Case "marker1"
                    i = i + 1
                    ' The marker code is the character code of the first character that
                    ' ReturnMarker yields.
                    SyncMarker1 = Asc(ReturnMarker(vA(i)))
                Case "marker2"
                    i = i + 1
                    SyncMarker2 = Asc(ReturnMarker(vA(i)))
                Case "anchor_marker"
                    i = i + 1
                    SyncMarkerA = Asc(ReturnMarker(vA(i)))
                ' value_channel takes three tokens: channel, comparator and threshold, as in
                ' "value_channel 3 > 0.5".
                Case "value_channel"
                    i = i + 1
                    CB = GetChannelNumber(vA(i))
                    i = i + 1
                    Comparator = vA(i)
                    i = i + 1
                    VV = Val(vA(i))
                Case "selection"
                    i = i + 1
                    sS1 = LCase(vA(i))
                Case "percent", "percentage"
                    i = i + 1
                    V = Val(vA(i))
                Case "interpolation", "interpolate"
                    i = i + 1
                    Method = vA(i)
                Case Else
                    ' Empty tokens from leading or trailing spaces, and unfilled padding slots,
                    ' compare equal to "" and are ignored.
                    If vA(i) <> "" Then Not_Understood = True
            End Select
        Next i

        If c1 < 0 Or c2 < 0 Then Not_Understood = True

        ' A section source is required: both markers, or a value channel with a threshold, or an
        ' anchor marker.
        If (SyncMarker1 < 0 Or SyncMarker2 < 0) And (CB < 0 Or VV = Missing) And SyncMarkerA < 1 Then Not_Understood = True 'Need at least on of these
        ' A percentage that was never given stays 0 and fails this test.
        If V < 0.1 Then Not_Understood = True

        ' Every marker named in the command must occur at least once from sample 0 onward.
        If SyncMarker1 >= 0 Then
            If GetMarkerPosition(0, SyncMarker1, 0, False) < 0 Then Not_Understood = True
        End If
        If SyncMarker2 >= 0 Then
            If GetMarkerPosition(0, SyncMarker2, 0, False) < 0 Then Not_Understood = True
        End If
        If SyncMarkerA >= 0 Then
            If GetMarkerPosition(0, SyncMarkerA, 0, False) < 0 Then Not_Understood = True
        End If

        ' During macro playback with marker errors ignored, the command fails quietly without a
        ' message box.
        If Not_Understood = True And Macro.IgnoreMarkerErrors = True And Macro.PlayingBack = True Then Return False

        If Not_Understood = True Then
            MsgBox("Create interpolated channel: Errors in command string. Aborted.", MsgBoxStyle.Exclamation)
            Return False
        End If

        ' MarkerX2 carries the search start, so each section begins after the previous section's
        ' end.
        MarkerX1 = 0
        MarkerX2 = 0
        WindowLen = 0
        pp1 = 0
        a = ""
        Do
            Select Case VV
                Case Missing
                    ' Marker mode: a section runs from the next marker1 to the first marker2 after
                    ' it. The loop ends when either marker cannot be found.
                    MarkerX1 = GetMarkerPosition(MarkerX2 + 1, SyncMarker1, 0, False)
                    If MarkerX1 < 0 Then Exit Do
                    MarkerX2 = GetMarkerPosition(MarkerX1 + 1, SyncMarker2, 0, False)
                    If MarkerX2 < 0 Then Exit Do
                Case Else
                    VVV = False
                    ' Value mode: scan for the first sample after the previous section where the
                    ' comparison holds.
                    For k = MarkerX2 + 1 To ALVAREL.Samples - 1
                        VV2 = zData(CB)(k)
                        Select Case Comparator
                            Case "="
                                If VV2 = VV Then VVV = True
                            Case ">="
                                If VV2 >= VV Then VVV = True
                            Case "<="
                                If VV2 <= VV Then VVV = True
                            Case ">"
                                If VV2 > VV Then VVV = True
                            Case "<"
                                If VV2 < VV Then VVV = True
                            Case "<>"
                                If VV2 <> VV Then VVV = True
                            Case Else
                                ' Any comparator outside the six supported ones aborts the command
                                ' here, on the first scan.
                                ALVAREL.ErrorString = "Bad value comparator '" & Comparator & "' in Equalize_Channels"
                                Return False
                        End Select
                        If VVV = True Then Exit For
                    Next k
                    If VVV = False Then Exit Do
                    MarkerX1 = k

                    ' The section ends at the first later sample where the comparison stops
                    ' holding. Each test here is the negation of the matching one above.
                    VVV = False
                    For k = MarkerX1 + 1 To ALVAREL.Samples - 1
                        VV2 = zData(CB)(k)
                        Select Case Comparator
                            Case "="
                                If VV2 <> VV Then VVV = True
                            Case ">="
                                If VV2 < VV Then VVV = True
                            Case "<="
                                If VV2 > VV Then VVV = True
                            Case ">"
                                If VV2 <= VV Then VVV = True
                            Case "<"
                                If VV2 >= VV Then VVV = True
                            Case "<>"
                                If VV2 = VV Then VVV = True
                        End Select
                        If VVV = True Then Exit For
                    Next k
                    ' A run that lasts to the last sample never finds an end, so it is dropped and
                    ' the loop stops. Example: threshold 5 with ">" on values 1,2,6,7,8,3 gives
                    ' MarkerX1=2 and MarkerX2=5.
                    If VVV = False Then Exit Do
                    MarkerX2 = k
            End Select

            ' The window is the given percentage of the section length, rounded when stored as
            ' Integer. Example: a 40-sample section at 25 percent gives 10.
            WindowLen = (MarkerX2 - MarkerX1) * (V / 100)
            If WindowLen < 1 Then WindowLen = 1

            ' A window that works out to a single sample skips the section, and no average is
            ' recorded for it.
            If WindowLen >= 2 Then

                ' The selection keyword decides where the window sits in the section. An
                ' unrecognised keyword leaves CL2 and CL3 as they were, which is 0 on the first
                ' section.
                Select Case LCase(sS1)
                    Case "most_level", "level"
                        CL2 = FindLevelSection(MarkerX1, MarkerX2 - 1, WindowLen, CL1)
                        CL3 = CL2 + WindowLen - 1
                        If CL3 > ALVAREL.Samples - 1 Then CL3 = ALVAREL.Samples - 1
                    Case "zenith", "highest"
                        CL2 = FindZenithSection(MarkerX1, MarkerX2 - 1, WindowLen, CL1)
                        CL3 = CL2 + WindowLen - 1
                        If CL3 > ALVAREL.Samples - 1 Then CL3 = ALVAREL.Samples - 1
                    Case "nadir", "lowest"
                        CL2 = FindNadirSection(MarkerX1, MarkerX2 - 1, WindowLen, CL1)
                        CL3 = CL2 + WindowLen - 1
                        If CL3 > ALVAREL.Samples - 1 Then CL3 = ALVAREL.Samples - 1
                    ' The window is centred in the section. Example: MarkerX1=100, MarkerX2=140,
                    ' WindowLen=10 gives CL2=115 and CL3=125.
                    Case "middle"
                        CL2 = MarkerX1 + (MarkerX2 - MarkerX1) / 2 - WindowLen / 2
                        CL3 = MarkerX1 + (MarkerX2 - MarkerX1) / 2 + WindowLen / 2
                        If CL3 > ALVAREL.Samples - 1 Then CL3 = ALVAREL.Samples - 1
                End Select

                ' The mean of channel_1 over CL2..CL3 becomes this section's level for that
                ' channel.
                VV3 = 0
                For i = CL2 To CL3
                    VV3 = VV3 + zData(c1)(i)
                Next i

                ' The average is placed at the window centre, using integer division.
                j = CL2 + (CL3 - CL2) \ 2
                pp1 = pp1 + 1
                ZZD(0)(pp1) = VV3 / (CL3 - CL2 + 1)
                ZZY(pp1) = j

                '----------------------
                VV3 = 0
                For i = CL2 To CL3
                    VV3 = VV3 + zData(c2)(i)
                Next i

                ZZD(1)(pp1) = VV3 / (CL3 - CL2 + 1)

            End If
        Loop

        ' Returning Nothing from a Boolean function yields False, which happens when no section
        ' produced an average.
        If pp1 < 1 Then Return Nothing

        '----------------- Smooth out.
        ReDim ZZZ(1)
        For j = 0 To 1
            ReDim ZZZ(j)(ALVAREL.Samples)
        Next j
        ReDim ZZZA(ALVAREL.Samples)
        ' Catmull-Rom needs neighbours on both sides, so fewer than five points fall back to
        ' linear.
        If pp1 < 5 Or Method = "" Then Method = "linear"
        Select Case LCase(Method)
            Case "catmull_rom_spline"
                ReDim ZZX(ALVAREL.Samples)
                '------------------------------------#
                For j = 2 To pp1 - 2
                    Pt0 = ZZD(0)(j - 1)
                    Pt1 = ZZD(0)(j)
                    Pt2 = ZZD(0)(j + 1)
                    Pt3 = ZZD(0)(j + 2)
                    S1 = ZZY(j)
                    S2 = ZZY(j + 1)
                    p1 = 0
                    Do
                        ' VV is a Single used as an array index, so under Option Strict Off it is
                        ' rounded to the nearest sample.
                        VV = S1 + p1 * (S2 - S1)
                        ' Catmull-Rom cubic between Pt1 and Pt2, with Pt0 and Pt3 as the outer
                        ' neighbours; p1 runs 0..1 across the segment.
                        VV1 = 0.5 * (2 * Pt1 + (-Pt0 + Pt2) * p1 + (2 * Pt0 - 5 * Pt1 + 4 * Pt2 - Pt3) * p1 ^ 2 + (-Pt0 + 3 * Pt1 - 3 * Pt2 + Pt3) * p1 ^ 3)
                        If VV <= ALVAREL.Samples - 1 Then
                            ZZZ(0)(VV) = VV1
                        End If
                        ' The step is never larger than 0.0001, so every sample in a segment is
                        ' written. Example: a 50-sample segment gives 1/50=0.02, so 10000 steps of
                        ' 0.0001 are taken.
                        p1 = p1 + Math.Min(0.0001, 1 / (S2 - S1))
                    Loop Until p1 > 1
                Next j
                ' This continues the last segment's curve for p1 from 1 to 2, beyond its end
                ' point. It uses the Pt values and S1/S2 left by the final j.
                p1 = 1
                Do
                    VV = S1 + p1 * (S2 - S1)
                    VV1 = 0.5 * (2 * Pt1 + (-Pt0 + Pt2) * p1 + (2 * Pt0 - 5 * Pt1 + 4 * Pt2 - Pt3) * p1 ^ 2 + (-Pt0 + 3 * Pt1 - 3 * Pt2 + Pt3) * p1 ^ 3)
                    If VV <= ALVAREL.Samples - 1 Then
                        ZZZ(0)(VV) = VV1
                    End If
                    p1 = p1 + Math.Min(0.0001, 1 / (S2 - S1))
                Loop Until p1 > 2
                ' The segment from point 1 to point 2 has no point before it for Catmull-Rom, so
                ' it is filled by a straight line.
                q = ZZY(2) - ZZY(1)
                p1 = (ZZD(0)(2) - ZZD(0)(1)) / q
                For j = ZZY(1) To ZZY(2) - 1
                    VV1 = ZZD(0)(1) + (j - ZZY(1)) * p1
                    ZZZ(0)(j) = VV1
                Next j
                ' Samples up to the first point are held at that point's value.
                For j = 0 To ZZY(1)
                    ZZZ(0)(j) = ZZD(0)(1)
                Next j
                ' The last segment is drawn as a straight line, overwriting whatever part of the
                ' continued curve falls in it.
                q = ZZY(pp1) - ZZY(pp1 - 1)
                p1 = (ZZD(0)(pp1) - ZZD(0)(pp1 - 1)) / q
                For j = ZZY(pp1 - 1) To ZZY(pp1) - 1
                    VV1 = ZZD(0)(pp1 - 1) + (j - ZZY(pp1 - 1)) * p1
                    ZZZ(0)(j) = VV1
                Next j
                ' Samples from the last point onward are held at the last point's value.
                For j = ZZY(pp1) To ALVAREL.Samples - 1
                    ZZZ(0)(j) = ZZD(0)(pp1)
                Next j

                ' The same curve, end lines and flat ends are built for channel_2 in row 1.
                For j = 2 To pp1 - 2
                    Pt0 = ZZD(1)(j - 1)
                    Pt1 = ZZD(1)(j)
                    Pt2 = ZZD(1)(j + 1)
                    Pt3 = ZZD(1)(j + 2)
                    S1 = ZZY(j)
                    S2 = ZZY(j + 1)
                    p1 = 0
                    Do
                        VV = S1 + p1 * (S2 - S1)
                        VV1 = 0.5 * (2 * Pt1 + (-Pt0 + Pt2) * p1 + (2 * Pt0 - 5 * Pt1 + 4 * Pt2 - Pt3) * p1 ^ 2 + (-Pt0 + 3 * Pt1 - 3 * Pt2 + Pt3) * p1 ^ 3)
                        If VV <= ALVAREL.Samples - 1 Then
                            ZZZ(1)(VV) = VV1
                        End If
                        p1 = p1 + Math.Min(0.0001, 1 / (S2 - S1))
                    Loop Until p1 > 1
                Next j
                p1 = 1
                Do
                    VV = S1 + p1 * (S2 - S1)
                    VV1 = 0.5 * (2 * Pt1 + (-Pt0 + Pt2) * p1 + (2 * Pt0 - 5 * Pt1 + 4 * Pt2 - Pt3) * p1 ^ 2 + (-Pt0 + 3 * Pt1 - 3 * Pt2 + Pt3) * p1 ^ 3)
                    If VV <= ALVAREL.Samples - 1 Then
                        ZZZ(1)(VV) = VV1
                    End If
                    p1 = p1 + Math.Min(0.0001, 1 / (S2 - S1))
                Loop Until p1 > 2
                q = ZZY(2) - ZZY(1)
                p1 = (ZZD(1)(2) - ZZD(1)(1)) / q
                For j = ZZY(1) To ZZY(2) - 1
                    VV1 = ZZD(1)(1) + (j - ZZY(1)) * p1
                    ZZZ(1)(j) = VV1
                Next j
                For j = 0 To ZZY(1)
                    ZZZ(1)(j) = ZZD(1)(1)
                Next j
                q = ZZY(pp1) - ZZY(pp1 - 1)
                p1 = (ZZD(1)(pp1) - ZZD(1)(pp1 - 1)) / q
                For j = ZZY(pp1 - 1) To ZZY(pp1) - 1
                    VV1 = ZZD(1)(pp1 - 1) + (j - ZZY(pp1 - 1)) * p1
                    ZZZ(1)(j) = VV1
                Next j
                For j = ZZY(pp1) To ALVAREL.Samples - 1
                    ZZZ(1)(j) = ZZD(1)(pp1)
                Next j
            Case "linear"
                ' Linear mode first places each average at its centre sample. Any nonzero entry
                ' then counts as a point, so an average of exactly 0 is treated as an empty gap.
                For j = 1 To pp1
                    ZZZ(0)(ZZY(j)) = ZZD(0)(j)
                Next j
                MarkerX1 = 0
                VVV = False
                For j = MarkerX1 + 1 To ALVAREL.Samples - 1
                    If ZZZ(0)(j) <> 0 Then
                        VVV = True
                        MarkerX1 = j
                        Exit For
                    End If
                Next j
                If VVV = False Then Return Nothing
                ' Each pair of neighbouring points is joined by a straight line. The search then
                ' moves on from the right-hand point until none remain.
                Do
                    VVV = False
                    For j = MarkerX1 + 1 To ALVAREL.Samples - 1
                        If ZZZ(0)(j) <> 0 Then
                            VVV = True
                            MarkerX2 = j
                            Exit For
                        End If
                    Next j
                    If VVV = True Then
                        ' Example: a point at sample 10 with value 2 and one at 20 with value 4
                        ' give a slope of 0.2, so sample 15 becomes 3.
                        VV = (ZZZ(0)(MarkerX2) - ZZZ(0)(MarkerX1)) / (MarkerX2 - MarkerX1)
                        For k = MarkerX1 + 1 To MarkerX2 - 1
                            ZZZ(0)(k) = ZZZ(0)(MarkerX1) + VV * (k - MarkerX1)
                        Next k
                        MarkerX1 = MarkerX2
                    End If
                Loop Until VVV = False
                ' Samples before the first point are filled with its value.
                For j = 0 To ALVAREL.Samples - 1
                    If ZZZ(0)(j) <> 0 Then
                        VVV = True
                        Exit For
                    End If
                Next j
                If VVV = True Then
                    For k = 0 To j - 1
                        ZZZ(0)(k) = ZZZ(0)(j)
                    Next k
                End If
                ' Samples after the last point are filled with its value.
                For j = ALVAREL.Samples - 1 To 0 Step -1
                    If ZZZ(0)(j) <> 0 Then
                        VVV = True
                        Exit For
                    End If
                Next j
                If VVV = True Then
                    For k = j + 1 To ALVAREL.Samples - 1
                        ZZZ(0)(k) = ZZZ(0)(j)
                    Next k
                End If

                ' The same placement, joining and end filling are applied to channel_2 in row 1.
                For j = 1 To pp1
                    ZZZ(1)(ZZY(j)) = ZZD(1)(j)
                Next j
                MarkerX1 = 0
                VVV = False
                For j = MarkerX1 + 1 To ALVAREL.Samples - 1
                    If ZZZ(1)(j) <> 0 Then
                        VVV = True
                        MarkerX1 = j
                        Exit For
                    End If
                Next j
                If VVV = False Then Return Nothing
                Do
                    VVV = False
                    For j = MarkerX1 + 1 To ALVAREL.Samples - 1
                        If ZZZ(1)(j) <> 0 Then
                            VVV = True
                            MarkerX2 = j
                            Exit For
                        End If
                    Next j
                    If VVV = True Then
                        VV = (ZZZ(1)(MarkerX2) - ZZZ(1)(MarkerX1)) / (MarkerX2 - MarkerX1)
                        For k = MarkerX1 + 1 To MarkerX2 - 1
                            ZZZ(1)(k) = ZZZ(1)(MarkerX1) + VV * (k - MarkerX1)
                        Next k
                        MarkerX1 = MarkerX2
                    End If
                Loop Until VVV = False
                For j = 0 To ALVAREL.Samples - 1
                    If ZZZ(1)(j) <> 0 Then
                        VVV = True
                        Exit For
                    End If
                Next j
                If VVV = True Then
                    For k = 0 To j - 1
                        ZZZ(1)(k) = ZZZ(1)(j)
                    Next k
                End If
                For j = ALVAREL.Samples - 1 To 0 Step -1
                    If ZZZ(1)(j) <> 0 Then
                        VVV = True
                        Exit For
                    End If
                Next j
                If VVV = True Then
                    For k = j + 1 To ALVAREL.Samples - 1
                        ZZZ(1)(k) = ZZZ(1)(j)
                    Next k
                End If
        End Select

        ' The common target is the mean of the two smoothed channel curves at each sample.
        For j = 0 To ALVAREL.Samples - 1
            ZZZA(j) = (ZZZ(0)(j) + ZZZ(1)(j)) / 2
        Next j

        ' Each channel is scaled so its smoothed level meets the common mean. Example: curves of 2
        ' and 4 give a mean of 3, so channel_1 is multiplied by 1.5 and channel_2 by 0.75.
        For j = 0 To ALVAREL.Samples - 1
            zData(c1)(j) = zData(c1)(j) * (ZZZA(j) / ZZZ(0)(j))
        Next j
        For j = 0 To ALVAREL.Samples - 1
            zData(c2)(j) = zData(c2)(j) * (ZZZA(j) / ZZZ(1)(j))
        Next j

        Return True

    End Function

    '------------------ String to marker
    Function ReturnMarker(MarkerString As String) As String
        Dim Temp As String
        Dim t As Integer
        Dim tt As Integer

        Temp = MarkerString
        ' A single-character string is returned unchanged.
        If Len(Temp) > 1 Then
            ' With "= " after the first character, the marker is the string's last character.
            If InStr(Temp, "= ") > 1 Then
                Temp = Right(Temp, 1)
            Else
                ' The other accepted form starts with "n(" in any case and has a closing
                ' parenthesis after it.
                t = InStr(LCase(Temp), "n(")
                tt = InStr(Temp, ")")
                If t = 1 And tt > 2 Then
                    Temp = Left(Temp, tt)
                    ' The number is read from up to three characters after "n(". Example: "n(65)"
                    ' gives Mid "65)", Val 65, and the result "A".
                    tt = Val(Mid(Temp, 3, 3))
                    ' A number outside the range leaves the text cut just after ")", so callers
                    ' using Asc get the code of "n".
                    If tt > 32 And tt < MyDarkRed Then Temp = Chr(tt)
                End If
            End If
        End If
        ' Callers take Asc of the result, so only its first character matters to them.
        Return Temp

    End Function

    '---------------- FILE FUNCTIONS
    Public Function SearchText(text As Excel.TextBox, ByVal textToFind As String, Optional startPosition As Integer = 0, Optional endPosition As Integer = 0, Optional highlightText As Boolean = True, Optional matchCase As Boolean = False) As Integer
        'This function searches through the text of a text box with the start and End position defined as optional paramters
        'if highlight text is set to true it will Select the searchCharacters providing the focus to the textbox control
        '(SearchText(textBox1,"Search Text")
        Dim index As Integer

        'Forces the search to be from the start of the Text to the end of the text if no optional endPosition is used
        If endPosition < 1 Then
            ' With no end position given, the count runs from startPosition to the end of the
            ' text. A startPosition past the text length makes IndexOf throw.
            If matchCase Then
                index = text.Text.IndexOf(textToFind, startPosition, text.Text.Length - startPosition)
            Else
                ' Case-insensitive search lowers both the text and the search string. The lowered
                ' search string is also what gives the selection length further down.
                textToFind = textToFind.ToLower
                index = text.Text.ToLower.IndexOf(textToFind, startPosition, text.Text.Length - startPosition)
            End If
        Else
            If (matchCase) Then
                ' The third argument of String.IndexOf is a character count. This means
                ' endPosition is taken as a length measured from startPosition.
                index = text.Text.IndexOf(textToFind, startPosition, endPosition)
            Else
                textToFind = textToFind.ToLower
                index = text.Text.ToLower.IndexOf(textToFind, startPosition, endPosition)
            End If
        End If

        'if the searchcharacters are found then the index will be greater than negative 1
        If index > -1 Then
            If (highlightText = True) Then
                'Select the chars BUG: it is SelectionLength in Excel, not SelectedText.length
                text.Focus()               'You need to set the focus to the text box so that the selection will actually be visible
                text.SelectionStart = index   'Set the start of the selection to be at the first search character
                text.SelectionLength = textToFind.Length   'Set the end of the selections to be at the end of the found searchCharacters
            End If
        End If

        ' String.IndexOf returns -1 when the text is not found, and in that case nothing is
        ' selected.
        Return index 'return the beginning position of the searchText if found
    End Function

End Module
