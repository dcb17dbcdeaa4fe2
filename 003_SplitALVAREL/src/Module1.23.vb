' Builds a smoothed channel from a measured one. Sections where a criterion channel passes a
' comparison are found one after another. In each, a window is averaged from the source channel,
' and the average is placed at the window centre. These points are joined by linear or Catmull-Rom
' interpolation into the destination channel. Interpret_Create_Interpolated reads its keyword
' command text, collects the points in one pass over the shared zData channels up to
' ALVAREL.Samples, then clears and rewrites the destination channel.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ExpeDataNS
Imports DataAnalysis

Partial Module Module1

    '12.11.05 module with processor functions

    Public Function Interpret_Create_Interpolated(ByVal a As String) As Boolean

        '08.02.18

        Dim v() As Single
        Dim idx() As Integer
        Dim PointCount As Integer

        Dim SourceChNum As Integer
        Dim DestChNum As Integer

        ' -1 means no selection_channel was given, and the source channel is used instead.
        Dim SelectionChannel As Integer = -1
        Dim CompareOperator As String = ""

        Dim ValueChNum As Integer
        Dim CriterionValue As Single
        Dim SelectionType As String = ""

        Dim SelectStart As Integer
        Dim SelectEnd As Integer
        Dim SelectLengthPerc As Single
        Dim SelectLength As Integer

        ' Only the catmull_rom names pick the spline; any other text gives the linear fill.
        Dim InterpolationText As String = "linear"

        Dim n1, n2, n3 As Integer
        Dim MidIdx As Integer

        Dim v1, v12 As Single
        Dim di12 As Integer
        Dim yg As Single

        Dim RetVal As Boolean
        Dim Ind As Integer

        ' Tabs become spaces, and the two passes collapse runs of up to four spaces into one
        ' separator.
        a = Replace(a, vbTab, " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        ' Lower-casing makes keywords and comparison operators case-insensitive.
        Dim b() As String = Split(LCase(a), " ")
        Dim Dim1 As Integer = UBound(b)
        ' Doubling the upper bound adds spare slots, so a keyword at the end that reads its
        ' arguments at Ind + 1 to Ind + 3 does not index past the array.
        ReDim Preserve b(Dim1 * 2)

        Dim Temp As String
        ' Tokens 0 and 1 are not read as keywords. Each keyword advances Ind over its arguments,
        ' so an argument is never taken as a keyword, and low_valid, high_valid, marker1 and
        ' marker2 consume one token and discard it.
        For Ind = 2 To Dim1
            Temp = LCase(b(Ind))
            Select Case Temp
                Case "source_channel"
                    Ind += 1
                    SourceChNum = GetChannelNumber(b(Ind))
                Case "selection_channel"
                    Ind += 1
                    SelectionChannel = GetChannelNumber(b(Ind))
                Case "low_valid"
                    Ind += 1
                Case "high_valid"
                    Ind += 1
                Case "destination_channel"
                    Ind += 1
                    DestChNum = GetChannelNumber(b(Ind))
                Case "marker1"
                    Ind += 1
                Case "marker2"
                    Ind += 1
                Case "value_channel"
                    Ind += 1
                    ' value_channel takes three tokens: channel, operator and criterion, as in
                    ' "value_channel X >= 2.5".
                    ValueChNum = GetChannelNumber(b(Ind))
                    Ind += 1
                    CompareOperator = b(Ind)
                    Ind += 1
                    CriterionValue = GetValue(b(Ind), 0)
                Case "selection"
                    Ind += 1
                    SelectionType = b(Ind)
                Case "percent", "percentage"
                    Ind += 1
                    SelectLengthPerc = GetValue(b(Ind), 0)
                Case "interpolation", "interpolate"
                    Ind += 1
                    InterpolationText = LCase(b(Ind))
            End Select
        Next

        If CompareOperator = "" Then CompareOperator = "="

        ' Points are stored from index 1, and PointCount counts them.
        ReDim v(ALVAREL.Samples), idx(ALVAREL.Samples)

        If SourceChNum < 0 Or _
           DestChNum < 0 Or _
           ValueChNum < 0 Then
            MsgBox("Create_Interpolated: Source, target or criterion channel does not exist")
            Return False
        End If

        ' The window search runs on this channel, but the averages are always taken from the
        ' source channel.
        If SelectionChannel < 0 Then SelectionChannel = SourceChNum
        InitProgressBar()

        n2 = 0
        n3 = 0
        n1 = 0
        PointCount = 0

        a = ""
        Do
            RetVal = False
            ' Each pass finds one section. n2 is the first sample after the previous n3 that
            ' passes the comparison, starting at sample 1 on the first pass. n3 is the first later
            ' sample that fails it.
            For Ind = n3 + 1 To ALVAREL.Samples - 1
                v1 = zData(ValueChNum)(Ind)
                Select Case CompareOperator
                    Case "="
                        ' Equality is tested within 1e-6 because the values are Single.
                        If Abs(v1 - CriterionValue) < 0.000001 Then RetVal = True
                    Case ">="
                        If v1 >= CriterionValue Then RetVal = True
                    Case "<="
                        If v1 <= CriterionValue Then RetVal = True
                    Case ">"
                        If v1 > CriterionValue Then RetVal = True
                    Case "<"
                        If v1 < CriterionValue Then RetVal = True
                    Case "<>"
                        If v1 <> CriterionValue Then RetVal = True
                End Select
                If RetVal Then Exit For
            Next
            If Not RetVal Then Exit Do
            n2 = Ind
            RetVal = False
            ' The second scan uses the negated comparison to find where the section ends.
            For Ind = n2 + 1 To ALVAREL.Samples - 1
                v1 = zData(ValueChNum)(Ind)
                Select Case CompareOperator
                    Case "="
                        If Abs(v1 - CriterionValue) >= 0.000001 Then RetVal = True
                    Case ">="
                        If v1 < CriterionValue Then RetVal = True
                    Case "<="
                        If v1 > CriterionValue Then RetVal = True
                    Case ">"
                        If v1 <= CriterionValue Then RetVal = True
                    Case "<"
                        If v1 >= CriterionValue Then RetVal = True
                    Case "<>"
                        If v1 = CriterionValue Then RetVal = True
                End Select
                If RetVal Then Exit For
            Next
            ' A section running to the end closes at the last sample. The next scan then starts
            ' past the end and finds nothing, and since n3 grows every pass the loop always stops.
            If Not RetVal Then Ind = ALVAREL.Samples - 1
            n3 = Ind
            UpdateProgressBar(CInt(100 * (n3 / ALVAREL.Samples)))
            ' With n2=100, n3=300 and percent 10, the length is CInt(200 * 0.1) = 20. With no
            ' percent given, the length is 1 and the section adds no point.
            SelectLength = CInt((n3 - n2) * (SelectLengthPerc / 100))
            If SelectLength < 1 Then SelectLength = 1
            ' Windows shorter than two samples produce no point.
            If SelectLength >= 2 Then
                Select Case LCase(SelectionType)
                    Case "level", "most_level"
                        ' The helper returns the window start, and the end is clipped to the last
                        ' sample.
                        SelectStart = FindLevelSection1(SelectionChannel, n2, n3, SelectLength)
                        SelectEnd = SelectStart + SelectLength - 1
                        If SelectEnd > ALVAREL.Samples - 1 Then SelectEnd = ALVAREL.Samples - 1
                    Case "zenith"
                        SelectStart = FindZenithSection1(SelectionChannel, n2, n3, SelectLength)
                        SelectEnd = SelectStart + SelectLength - 1
                        If SelectEnd > ALVAREL.Samples - 1 Then SelectEnd = ALVAREL.Samples - 1
                    Case "nadir"
                        SelectStart = FindNadirSection1(SelectionChannel, n2, n3, SelectLength)
                        SelectEnd = SelectStart + SelectLength - 1
                        If SelectEnd > ALVAREL.Samples - 1 Then SelectEnd = ALVAREL.Samples - 1
                    Case Else
                        ' "middle", and a missing or unknown selection. With n2=100, n3=300 and
                        ' length 50, this gives 175..225, which is 51 samples, centred in the section.
                        SelectStart = CInt(n2 + ((n3 - n2) / 2) - (SelectLength / 2))
                        SelectEnd = CInt(n2 + ((n3 - n2) / 2) + (SelectLength / 2))
                        If SelectEnd > ALVAREL.Samples - 1 Then SelectEnd = ALVAREL.Samples - 1
                End Select

                ' The window is inclusive at both ends, so the divisor below counts SelectEnd -
                ' SelectStart + 1 samples.
                yg = 0
                For Ind = SelectStart To SelectEnd
                    yg += zData(SourceChNum)(Ind)
                Next

                ' For the 175..225 window the point sits at 175 + 25 = 200.
                MidIdx = SelectStart + ((SelectEnd - SelectStart) \ 2)
                PointCount += 1
                v(PointCount) = yg / (SelectEnd - SelectStart + 1)
                idx(PointCount) = MidIdx
            Else

            End If
        Loop

        If PointCount < 1 Then Return False

        ' Zeroing the destination lets the linear fill below treat zero as "no value yet".
        For Ind = 0 To ALVAREL.Samples - 1
            zData(DestChNum)(Ind) = 0
        Next

        Select Case InterpolationText
            Case "catmull_rom_spline", "catmull_rom"
                InitProgressBar()
                Dim p0, p1, p2, p3, t As Double
                Dim s1, s2 As Integer

                ' The segment from point Ind to Ind+1 uses neighbours Ind-1 and Ind+2, so only
                ' segments 2 to PointCount-2 are drawn this way. Stepping t by 0.0001 reaches
                ' every sample between points up to 10000 samples apart, and later steps that
                ' round to the same index overwrite earlier ones.
                For Ind = 2 To PointCount - 2
                    p0 = v(Ind - 1)
                    p1 = v(Ind)
                    p2 = v(Ind + 1)
                    p3 = v(Ind + 2)


                    s1 = idx(Ind)
                    s2 = idx(Ind + 1)

                    t = 0
                    Do
                        v1 = idx(Ind) + (t * (s2 - s1))
                        ' At t=0 the polynomial gives p1 and at t=1 it gives p2, so adjacent
                        ' segments meet at the points.
                        v12 = 0.5 * ((2 * p1) + t * (-p0 + p2) + t ^ 2 * (2 * p0 - 5 * p1 + 4 * p2 - p3) + t ^ 3 * (-p0 + 3 * p1 - 3 * p2 + p3))
                        If v1 <= ALVAREL.Samples - 1 Then zData(DestChNum)(CInt(v1)) = v12
                        t = t + 0.0001
                    Loop While t <= 1
                    UpdateProgressBar(CInt(100 * (Ind / PointCount)))
                Next Ind

                ' The cubic of the last drawn segment is continued for t from 1 to 2, writing up
                ' to s2 - s1 samples past s2.
                t = 1
                Do
                    v1 = s1 + (t * (s2 - s1))
                    v12 = 0.5 * ((2 * p1) + t * (-p0 + p2) + t ^ 2 * (2 * p0 - 5 * p1 + 4 * p2 - p3) + t ^ 3 * (-p0 + 3 * p1 - 3 * p2 + p3))
                    If v1 <= ALVAREL.Samples - 1 Then zData(DestChNum)(CInt(v1)) = v12
                    t = t + 0.0001
                Loop While t <= 2

                'Linear before first
                di12 = idx(2) - idx(1)
                ' The first interval is filled linearly from point 1 to point 2, and samples 0 to
                ' idx(1) are held at v(1). With v(1)=2 at 100 and v(2)=4 at 150, the slope is 0.04
                ' and sample 120 gets 2.8.
                t = (v(2) - v(1)) / di12
                For Ind = idx(1) To idx(2) - 1
                    v12 = v(1) + (Ind - idx(1)) * t
                    zData(DestChNum)(Ind) = v12
                Next Ind
                For Ind = 0 To idx(1)
                    zData(DestChNum)(Ind) = v(1)
                Next Ind

                'Linear after last
                di12 = idx(PointCount) - idx(PointCount - 1)
                ' The same is done at the end. These writes come after the t 1..2 pass, so they
                ' replace its values from idx(PointCount-1) on, and samples past the last point
                ' hold v(PointCount).
                t = (v(PointCount) - v(PointCount - 1)) / di12
                For Ind = idx(PointCount - 1) To idx(PointCount) - 1
                    v12 = v(PointCount - 1) + (Ind - idx(PointCount - 1)) * t
                    zData(DestChNum)(Ind) = v12
                Next Ind
                For Ind = idx(PointCount) To ALVAREL.Samples - 1
                    zData(DestChNum)(Ind) = v(PointCount)
                Next Ind

                HideProgressBar()

            Case Else
                For Ind = 1 To PointCount
                    ' The averages are written at their centre indices, and every other sample
                    ' stays zero.
                    zData(DestChNum)(idx(Ind)) = v(Ind)
                Next Ind

                'Linear fill to next non zero
                n2 = 0
                RetVal = False
                ' The first non-zero sample becomes the left anchor. A point whose average is
                ' exactly 0 cannot be told from an empty sample and is filled over.
                For Ind = n2 + 1 To ALVAREL.Samples - 1
                    If zData(DestChNum)(Ind) <> 0 Then
                        RetVal = True
                        n2 = Ind
                        Exit For
                    End If
                Next

                If Not RetVal Then
                    Return False
                End If
                ' Each pass finds the next non-zero sample n3 and draws a straight line from n2 to
                ' it. With 4 at 200 and 7 at 260, the slope is 0.05 and sample 220 gets 5.
                Do
                    RetVal = False
                    For Ind = n2 + 1 To ALVAREL.Samples - 1
                        If zData(DestChNum)(Ind) <> 0 Then
                            RetVal = True
                            n3 = Ind
                            Exit For
                        End If
                    Next
                    If RetVal Then
                        v1 = (zData(DestChNum)(n3) - zData(DestChNum)(n2)) / (n3 - n2)
                        For k As Integer = n2 + 1 To n3 - 1
                            zData(DestChNum)(k) = zData(DestChNum)(n2) + (k - n2) * v1
                        Next k
                        n2 = n3
                    End If
                Loop Until Not RetVal

                'Copy first non zero before first non zero
                For Ind = 0 To ALVAREL.Samples - 1
                    ' Ind stops at the first non-zero sample, and every earlier sample takes its
                    ' value.
                    If zData(DestChNum)(Ind) <> 0 Then
                        RetVal = True
                        Exit For
                    End If
                Next
                If RetVal Then
                    For k As Integer = 0 To Ind - 1
                        zData(DestChNum)(k) = zData(DestChNum)(Ind)
                    Next k
                End If

                'Copy last non zero after last non zero
                For Ind = ALVAREL.Samples - 1 To 0 Step -1
                    ' Scanning backwards, Ind stops at the last non-zero sample, and every later
                    ' sample takes its value.
                    If zData(DestChNum)(Ind) <> 0 Then
                        RetVal = True
                        Exit For
                    End If
                Next
                If RetVal Then
                    For k As Integer = Ind + 1 To ALVAREL.Samples - 1
                        zData(DestChNum)(k) = zData(DestChNum)(Ind)
                    Next k
                End If
        End Select

        ' True means the destination channel has been rewritten with at least one point.
        Return True

    End Function

End Module
