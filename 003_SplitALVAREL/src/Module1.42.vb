' Computes summary statistics over an inclusive index range of one channel of the shared zData
' arrays, and tests whether any channel unit name starts with a given root. FindSection chooses
' its statistic from a case-insensitive type string: the range, the average of the lowest-variance
' window, the lowest or highest moving-window average, the sample standard deviation, or a plain
' mean. A negative channel falls back to ALVAREL.Active. The optional prior-cycle scan can move
' the start to just after the nearest earlier marker in a criterion channel. Exists_Root reads
' ALVAREL.Channels and ALVAREL.Units.
Option Strict Off
Option Explicit On

Imports System.Math
Imports LibDataAnalysis.Statistics
Imports LibExpeData


Imports LibDataAnalysis
Imports NLog


Partial Module Module1

    Function FindSection(zType As String, StartAt As Integer, EndAt As Integer, Samples As Integer, Channel As Integer, _
                         Optional NoZeros As Boolean = False, Optional critChan As Integer = 0, Optional CritNum As Integer = 0, Optional priorCycle As Boolean = False) As Single
        Dim CycleFound As Boolean
        Dim priorStart As Integer
        Dim pD1, pD2 As Double
        If Channel < 0 Then Channel = ALVAREL.Active
        If StartAt > EndAt Then Return 0
        Dim z, Zc As Integer
        Dim Zs As Single

        ' Samples is a window size given as a percentage of the range length, and any value below
        ' 1 becomes 50 percent.
        If Samples < 1 Then Samples = 50

        '
        ' Add Scan for Prior cycle so that Back EDGE Function Works
        '
        If priorCycle Then
            CycleFound = False
            ' The scan runs only when StartAt is above 3. It walks back from StartAt - 1 toward 0
            ' until critChan equals CritNum, then starts just after that index. For example,
            ' StartAt 100 with a marker at 80 becomes 81.
            If StartAt > 3 Then
                priorStart = StartAt - 1
                For z = priorStart To 0 Step -1
                    If zData(critChan)(z) = CritNum Then
                        CycleFound = True
                        Exit For
                    End If
                Next
                If CycleFound Then StartAt = z + 1
            End If
        End If

        ' The percentage is turned into a point count here. For example, StartAt 0, EndAt 199 and
        ' Samples 50 give a window of 100 points.
        Samples = CInt((EndAt - StartAt + 1) * (Samples / 100))
        Select Case LCase(zType)
            Case "range"
                Dim Zmin, Zmax As Single
                ' Values at or below -1E+20 are skipped as missing. If no value qualifies, the
                ' sentinels stay in place and the result is -2E+35.
                Zmin = +1.0E+35 : Zmax = -Zmin
                If Not NoZeros Then
                    For z = StartAt To EndAt
                        Zs = zData(Channel)(z)
                        If Zs > -1.0E+20 Then
                            If Zs < Zmin Then Zmin = Zs
                            If Zs > Zmax Then Zmax = Zs
                        End If
                    Next
                Else
                    For z = StartAt To EndAt
                        Zs = zData(Channel)(z)
                        If Zs > -1.0E+20 And Zs <> 0 Then
                            If Zs < Zmin Then Zmin = Zs
                            If Zs > Zmax Then Zmax = Zs
                        End If
                    Next
                End If
                Return Zmax - Zmin
            ' Both names take the same path. Every window of Samples points is scored, and the
            ' mean of the best one is returned.
            Case "level", "most_level"
                Dim Zavg, ZStddev, ZStddMin As Double
                Dim ZavgMin As Integer
                ZStddMin = 1.0E+32

                ZavgMin = StartAt
                ' Each window starting between StartAt and EndAt - Samples + 1 is scored by its sum
                ' of squared deviations. Only a strictly smaller score replaces the best, so ties
                ' keep the earliest window.
                For z = StartAt To (EndAt - Samples + 1)
                    Zavg = 0
                    ZStddev = 0
                    For Zc = z To (z + Samples - 1)
                        Zs = zData(Channel)(Zc)
                        Zavg = Zavg + Zs
                    Next
                    Zavg = Zavg / Samples
                    For Zc = z To (z + Samples - 1)
                        Zs = zData(Channel)(Zc)
                        ZStddev = ZStddev + ((Zs - Zavg) ^ 2)
                    Next

                    If ZStddev < ZStddMin Then
                        ZStddMin = ZStddev
                        ZavgMin = z
                    End If
                Next
                '
                ' We have the optimum spot find the average
                '
                Zc = 0
                Zavg = 0
                ' This averages the chosen window again, so Zc ends equal to Samples.
                For z = ZavgMin To (ZavgMin + Samples - 1)
                    Zavg = Zavg + zData(Channel)(z)
                    Zc = Zc + 1
                Next
                Return Zavg / Zc

            Case "nadir"
                Dim Zmin As Single
                Zmin = 1.0E+32

                ' Only the smallest window sum is kept and then divided by Samples, giving the
                ' lowest moving average. For example, with Samples 3 the values 4, 1, 1, 5 give
                ' sums 6 and 7, so the result is 2.
                For z = StartAt To (EndAt - Samples + 1)
                    pD1 = 0
                    For Zc = z To (z + Samples - 1) 'Get the Average for this Section
                        Zs = zData(Channel)(Zc)
                        pD1 = pD1 + Zs
                    Next
                    If pD1 < Zmin Then Zmin = pD1
                Next
                Return Zmin / Samples

            Case "zenith"
                Dim Zmax As Single
                Zmax = -1.0E+32
                ' This mirrors nadir and keeps the largest window sum, giving the highest moving
                ' average.
                For z = StartAt To (EndAt - Samples + 1)
                    pD1 = 0
                    For Zc = z To (z + Samples - 1) 'Get the Average for this Section
                        Zs = zData(Channel)(Zc)
                        pD1 = pD1 + Zs
                    Next
                    If pD1 > Zmax Then Zmax = pD1
                Next
                Return Zmax / Samples
            Case "stddev", "std_dev" ' std dev
                Dim Zmax As Single
                Zc = 0
                For z = StartAt To EndAt
                    Zs = zData(Channel)(z)
                    pD1 = pD1 + Zs
                    pD2 = pD2 + Zs ^ 2
                    Zc = Zc + 1
                Next
                Zmax = 0
                If Zc > 1 Then
                    ' This is the one-pass sample variance with an n - 1 divisor. For values 1, 2,
                    ' 3, pD1 is 6 and pD2 is 14, so (14 - 12) / 2 = 1 and the result is 1. Fewer
                    ' than two points, or a non-positive variance, returns 0.
                    Zmax = (pD2 - (pD1 ^ 2) / Zc) / (Zc - 1)
                    If Zmax > 0 Then
                        Zmax = Sqrt(Zmax)
                    Else
                        Zmax = 0
                    End If
                End If
                Return Zmax
            ' Any other type string gives the plain mean, skipping values at or below -1E+25. It
            ' returns 0 when nothing qualifies.
            Case Else
                pD1 = 0
                Zc = 0

                If Not NoZeros Then
                    For z = StartAt To EndAt
                        Zs = zData(Channel)(z)
                        If Zs > -1.0E+25 Then
                            pD1 = pD1 + Zs
                            Zc = Zc + 1
                        End If
                    Next
                    If Zc > 0 Then
                        Return pD1 / Zc
                    Else
                        Return 0
                    End If
                Else
                    ' With NoZeros, exact zeros are also left out of both the sum and the count.
                    Zc = 0
                    For z = StartAt To EndAt
                        Zs = zData(Channel)(z)
                        If Zs <> 0 And Zs > -1.0E+25 Then
                            pD1 = pD1 + Zs
                            Zc = Zc + 1
                        End If
                    Next
                    If Zc > 0 Then
                        Return pD1 / Zc
                    Else
                        Return 0
                    End If
                End If
        End Select

    End Function

    Function Exists_Root(ByVal P As String) As Boolean
        'check for a Root

        Dim pos As Integer
        Dim CH As Integer
        Dim col As String
        Dim cr As Single
        Dim tR As Boolean

        P = LCase(Trim(P))

        ' Adding the underscore makes the root match only whole prefixes. For example, "temp"
        ' matches "temp_a" but not "temperature_a".
        If Mid(P, Len(P), 1) <> "_" Then
            P = P & "_"
        End If

        tR = False
        For CH = 0 To ALVAREL.Channels - 1
            col = LCase(ALVAREL.Units(CH))
            pos = InStrRev(col, "_", , CompareMethod.Binary)
            ' Only units that contain an underscore other than as the last character are tested. A
            ' match needs the root at position 1, and both sides are lowercased, so case is
            ' ignored.
            If pos > 0 And pos < Len(col) Then
                pos = InStr(col, P, CompareMethod.Binary)
                If pos = 1 Then
                    tR = True
                    Exit For
                End If
            End If
        Next
        Exists_Root = tR
    End Function


End Module
