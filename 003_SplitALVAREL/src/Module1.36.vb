' This part of the module supports channel lookup, window statistics, chart colouring and a
' behaviour time-budget report, all working on the shared ALVAREL recording, its zData sample
' arrays and the zCursor selection. Interpret_Ethoscan_TimeBudget first requires IsPromethion to
' accept the file's remarks, then parses its argument words and picks animals through
' ExistsSuffix. It then asks MakeEthoscanList for each chosen animal's event lines and turns the
' summed durations into a tab-separated table of percentages. Interpret_Colorize gives every
' channel a colour through GetNewColor, and GetNadirMean fills a zQuickStats with the lowest
' windowed mean of one channel.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms.DataVisualization.Charting


Partial Public Module Module1

    ''' <summary>
    ''' Returns True when some channel's Units text ends with "_" and the number, with at least one
    ''' character before the underscore. For Suffix 3 the target is "_3": "VO2_3" matches (found at
    ''' 4, which equals 5-2+1), while "VO2_31" does not (found at 4, but the end check needs 5).
    ''' </summary>
    Public Function ExistsSuffix(ByVal Suffix As Integer) As Boolean
        Dim j As Integer, zChannel As String, zTarget As String, Found As Integer
        Dim zFound As Boolean

        zFound = False
        zTarget = "_" & Format(Suffix)


        For j = 0 To ALVAREL.Channels - 1
            zChannel = ALVAREL.Units(j)
            Found = InStr(zChannel, zTarget)
            ' Found > 1 rejects a unit that is nothing but the suffix, and the position check
            ' demands that the match sit at the very end. InStr reports only the first occurrence,
            ' so the check applies to that occurrence alone.
            If (Found > 1) And (Found = Len(zChannel) - Len(zTarget) + 1) Then
                zFound = True
                Exit For
            End If
        Next j
        ExistsSuffix = zFound
    End Function
    Public Sub GetNadirMean(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal Samples As Integer, ByRef QS As zQuickStats, Optional ByVal Channel As Integer = -1)
        'Get mean, sd of minimum mean in StartAt...EndAt range in windows oif Samples width

        Dim i As Integer, j As Integer, X As Single, zMean As Double, zSd As Single, zTest As Double, nSamples As Integer
        Dim zX As Double, zNadir As Double, zNadirTest As Double

        ' Starts the running minimum at a value above any realistic mean, so the first window
        ' always replaces it.
        zX = 10 ^ 32
        j = StartAt
        If Channel < 0 Then Channel = ALVAREL.Active
        ' Clamps the end to the last sample so the window loops never index past the channel data.
        If EndAt >= ALVAREL.Samples Then EndAt = ALVAREL.Samples - 1

        ' When the range is no wider than one window, the result is the plain mean of the whole
        ' range with SD 0 and n equal to the number of points. An inverted range gives mean 0 and
        ' n 0.
        If EndAt - StartAt + 1 <= Samples Then
            nSamples = 0
            zMean = 0
            zSd = 0
            For i = StartAt To EndAt
                zMean += zData(Channel)(i)
                nSamples += 1
            Next i
            zSd = 0
            If nSamples > 0 Then zMean /= nSamples
            QS.Mean = zMean : QS.SD = zSd : QS.n = nSamples
        Else
            ' Each window spans Samples+1 points, from i to i+Samples. For StartAt 0, EndAt 99 and
            ' Samples 10, windows start at 0..89 and are averaged over 11 points.
            For i = StartAt To EndAt - Samples
                zMean = 0 : zTest = 0
                For j = i To i + Samples
                    X = zData(Channel)(j)
                    zMean += X
                Next j
                zMean = zMean / (Samples + 1)
                For j = i To i + Samples
                    X = zData(Channel)(j)
                    zTest += (X - zMean) ^ 2
                Next j
                ' The strict less-than keeps the earliest window when several share the same
                ' lowest mean. The sum of squared deviations is saved with it so the SD can be
                ' computed afterwards.
                If zMean < zX Then j = i : zNadir = zMean : zX = zMean : zNadirTest = zTest
            Next i
            If Samples > 1 Then
                ' The saved sum of squares is divided by Samples-1 before the square root, and n
                ' is reported as Samples, not as the window's point count.
                zSd = zNadirTest / (Samples - 1)
                If zSd < 0 Then zSd = 0
                zSd = Sqrt(zSd)
            Else
                zSd = 0
            End If
            QS.Mean = zNadir : QS.SD = zSd : QS.n = Samples
        End If
    End Sub
    Public Sub Interpret_Colorize()
        Dim i As Integer, Icolor As Integer, n As Integer

        For i = 0 To ALVAREL.Channels - 1
            ' Cycles through the 16 fixed colours, so channel 0 and channel 16 both get colour 1
            ' (MyBlack).
            n = (i Mod 16) + 1
            Icolor = GetNewColor(n)
            ALVAREL.GraphColor(i) = Icolor
        Next i
    End Sub
    Public Function GetNewColor(ByVal n As Integer) As Integer
        Dim Icolor As Integer

        Select Case n
            Case 1 : Icolor = MyBlack
            Case 2 : Icolor = MyRed
            Case 3 : Icolor = MyGreen
            Case 4 : Icolor = MyOrange
            Case 5 : Icolor = MyBlue
            Case 6 : Icolor = MyPink
            Case 7 : Icolor = MyYellow
            Case 8 : Icolor = MyLime
            Case 9 : Icolor = MyViolet
            Case 10 : Icolor = MyBlueGrey
            Case 11 : Icolor = MyLavender
            Case 12 : Icolor = MyDarkRed
            Case 13 : Icolor = MyLightOrange
            Case 14 : Icolor = MyPaleBlue
            Case 15 : Icolor = MyTeal
            Case 16 : Icolor = MyGrey50
            ' Outside 1..16 the colour starts from 0 and moves by 20 per step away from 15. For
            ' example, n=17 gives 40, and n=0 gives -300. Any result above MyRed is reset to 0.
            Case Else
                Icolor += (20 * (n - (15)))
                If Icolor > MyRed Then Icolor = 0
        End Select
        Return Icolor
    End Function
    ''' <summary>
    ''' Returns False, after a message box, for a non-Promethion file or an unknown keyword.
    ''' Otherwise it returns True after sending the table to the chosen destination, even when that
    ''' destination name matches no case.
    ''' </summary>
    Public Function Interpret_Ethoscan_TimeBudget(ByVal zArgz As String) As Boolean
        'e.g. Create_Ethoscan from_animal = 3 to_animal = 8 destination = clipboard	- Create a Spreadsheet based on animals #3...#8
        Dim i As Integer, j As Integer, n, k, zFound, Ch, StartAnimal As Integer
        Dim zEnd, zStart As Integer, zDestination, zAll, zList, zPr As String
        Dim zIx() As String, zOrig() As String
        Dim zTab As String, zAn As Integer
        Dim nWheelDyn, xWheel As Boolean, AnimalWanted(128) As Boolean

        Dim Dendrosize As Boolean
        Dim MinSlnge, MaxSlnge, WheelCm, FoodSd, WaterSd, MinMassSec, MassCv As Single
        Dim wSamples As Integer
        Dim Replicates() As Integer, Channels() As String, StatType() As String

        Dim ToAnimal As Integer

        zDestination = "clipboard"
        Dim DurationByType() As Double
        Dim wDrink() As Single
        nWheelDyn = False

        If Not IsPromethion() Then
            MsgBox("Cannot do an ethoscan on a non-Promethion file!", MsgBoxStyle.Exclamation)
            Return False
        End If

        ' Normalises the separators so that "key = value" and tab-separated arguments split into
        ' single words. zOrig keeps the original case for channel names, while zIx is lowercased
        ' for keyword matching. Word 0 is the command itself, so parsing starts at 1.
        zArgz = Replace(zArgz, " = ", " ")
        zArgz = Replace(zArgz, "  ", " ")
        zArgz = Replace(zArgz, vbTab, " ")
        zArgz = Replace(zArgz, "  ", " ")
        zOrig = Split(zArgz)
        zArgz = LCase(zArgz)
        zIx = Split(zArgz)
        n = UBound(zIx)
        zStart = 0
        zEnd = ALVAREL.Samples - 1
        MinSlnge = 1
        MaxSlnge = 60 : WheelCm = 11.43 : FoodSd = 0.05 : WaterSd = 0.02 : MassCv = 5.0
        MinMassSec = 10.0
        wSamples = 0
        ReDim Replicates(20), Channels(20), StatType(20)
        For i = 1 To 20
            StatType(i) = "mean"
        Next i
        Dendrosize = False
        xWheel = True

        For i = 1 To n
            Select Case zIx(i)
                ' The start animal must come before the range's end keyword, because the range is
                ' marked as soon as the end value is read.
                Case "start_animal", "start_cage", "from_animal", "from_cage"
                    i += 1
                    StartAnimal = GetValue(zIx(i), 0)
                Case "end_animal", "end_cage", "to_animal", "to_cage"
                    i += 1
                    ToAnimal = GetValue(zIx(i), 0)
                    For j = StartAnimal To ToAnimal
                        If ExistsSuffix(j) Then
                            AnimalWanted(j) = True
                        End If
                    Next j
                ' "animals all" checks suffixes 1 to 64. Otherwise numbers are read until the
                ' words run out or a value below 1 appears. Either way, Exit For ends parsing, so
                ' no keyword after the animal list is read.
                Case "animals"
                    If zIx(i + 1) = "all" Then
                        For j = 1 To 64
                            If ExistsSuffix(j) Then
                                AnimalWanted(j) = True
                            End If
                        Next j
                    Else
                        Do
                            i += 1
                            If i > n Then
                                Exit Do
                            ElseIf zIx(i) <> "" Then
                                ToAnimal = Val(zIx(i))
                                If ToAnimal < 1 Then
                                    Exit Do
                                ElseIf ExistsSuffix(ToAnimal) Then
                                    AnimalWanted(ToAnimal) = True
                                End If
                            End If
                        Loop
                    End If
                    Exit For
                Case "destination", "to"
                    i += 1
                    zDestination = zIx(i)
                Case "all_samples"
                Case "dendro", "dendrogram"
                    Dendrosize = True
                Case "selected"
                    zStart = zCursor.FromSample
                    zEnd = zCursor.ToSample

                Case "no_wheel", "nowheel"
                    xWheel = False
                Case "wheel", "with_wheel"
                    xWheel = True
                Case "min_slnge_sec"
                    i += 1 : MinSlnge = GetValue(zIx(i), 0)
                Case "max_slnge_sec"
                    i += 1 : MaxSlnge = GetValue(zIx(i), 0)
                Case "wheel_cm"
                    i += 1 : WheelCm = GetValue(zIx(i), 0)
                Case "food_sd"
                    i += 1 : FoodSd = GetValue(zIx(i), 0)
                Case "water_sd"
                    i += 1 : WaterSd = GetValue(zIx(i), 0)
                Case "mass_cv"
                    i += 1 : MassCv = GetValue(zIx(i), 0)
                Case "min_mass_sec" : i += 1 : MinMassSec = GetValue(zIx(i), 0)
                Case "numeric_codes" : nWheelDyn = True
                ' Consumes every remaining word as a channel spec, either "name" or "name:stat".
                ' The stat defaults to "mean" when there is no colon or it sits at either end.
                ' Names that GetChannelNumber does not resolve are skipped, and the arrays grow
                ' past 20 entries as needed.
                Case "read_channel", "read_channels"
                    'reading what the Column header means; i.e. 1:mean name vs name:mean
                    k = 0
                    For j = i + 1 To UBound(zIx)
                        zTab = Trim(zOrig(j))
                        zFound = InStr(zTab, ":")
                        If zFound > 1 And zFound < Len(zTab) Then
                            zPr = Mid(LCase(zTab), zFound + 1, Len(zTab))
                            zTab = Mid(zTab, 1, zFound - 1)
                        Else
                            zPr = "mean"
                        End If
                        Ch = GetChannelNumber(zTab)
                        If Ch >= 0 Then
                            k += 1
                            If k > UBound(Replicates) Then
                                ReDim Preserve Replicates(k), Channels(k), StatType(k)
                            End If
                            Replicates(k) = Ch
                            Channels(k) = zTab : StatType(k) = zPr
                        End If
                    Next j
                    wSamples = k
                    Exit For
                Case Else
                    MsgBox("Syntax error in Create_EthoScan: " & zIx(i), MsgBoxStyle.Critical)
                    Return False
            End Select
        Next i
        ' A span shorter than 100 samples, such as a tiny cursor selection, falls back to the
        ' whole recording.
        If zEnd - zStart < 100 Then
            zStart = 0 : zEnd = ALVAREL.Samples - 1
        End If
        zTab = vbTab

        ' Type codes 1 to 13 index both the name table and the duration array. Slot 0 collects
        ' event lines whose type name is not recognised, and it is left out of the totals.
        Dim etEfodA = 1
        Dim etTfodA = 2
        Dim etDwatrA = 3
        Dim etTwatrA = 4
        Dim etWheel = 5
        Dim etOut_ihome = 6
        Dim etOut_thome = 7
        Dim etLocMov_lnge = 8
        Dim etLocMov_slnge = 9
        Dim etEfodB = 10
        Dim etTfodB = 11
        Dim etDwatrB = 12
        Dim etTwatrB = 13
        Dim EtHoscanTypeName() As String

        ReDim EtHoscanTypeName(14)
        EtHoscanTypeName(etEfodA) = "efoda"
        EtHoscanTypeName(etTfodA) = "tfoda"
        EtHoscanTypeName(etDwatrA) = "dwatra"
        EtHoscanTypeName(etTwatrA) = "twatra"
        EtHoscanTypeName(etWheel) = "wheel"
        EtHoscanTypeName(etOut_ihome) = "ihome"
        EtHoscanTypeName(etOut_thome) = "thome"
        EtHoscanTypeName(etLocMov_lnge) = "llnge"
        EtHoscanTypeName(etLocMov_slnge) = "slnge"
        EtHoscanTypeName(etEfodB) = "efodb"
        EtHoscanTypeName(etTfodB) = "tfodb"
        EtHoscanTypeName(etDwatrB) = "dwatrb"
        EtHoscanTypeName(etTwatrB) = "twatrb"

        ' Dendrogram output has no header row and no animal column, so only the percentage values
        ' are written.
        If Dendrosize Then
            zAll = ""
        Else

            If xWheel Then
                zAll = "Animal" & zTab & "EfodA" & zTab & "TfodA" & zTab & "DWatrA" & zTab & "TWatrA" & zTab & "Wheel" & zTab & "IHome" & zTab & "THome" & zTab & "LLnge" & zTab & "SLnge" & zTab & "EfodB" & zTab & "TfodB" & zTab & "DWatrB" & zTab & "TWatrB" & vbCrLf
            Else
                zAll = "Animal" & zTab & "EfodA" & zTab & "TfodA" & zTab & "DWatrA" & zTab & "TWatrA" & zTab & "IHome" & zTab & "THome" & zTab & "LLnge" & zTab & "SLnge" & zTab & "EfodB" & zTab & "TfodB" & zTab & "DWatrB" & zTab & "TWatrB" & vbCrLf
            End If
        End If
        For zAn = 1 To 128
            zList = ""
            If AnimalWanted(zAn) Then zList = MakeEthoscanList(zAn, zArgz, False)
            If zList <> "" Then
                ReDim DurationByType(14) 'reset counter each sample
                ReDim wDrink(14)
                Dim Lines() As String = Split(zList, vbCrLf)
                Dim [cType] = 0
                ' A first line starting with "ani" is treated as a header and skipped by starting
                ' the loop at 1.
                If Mid(LCase(Lines(0)), 1, 3) = "ani" Then [cType] = 1
                For j = [cType] To UBound(Lines)
                    Dim Args() As String = Split(Lines(j), vbTab)
                    If UBound(Args) > 10 Then 'need 11 args in Lines file
                        ' Field 6 holds the behaviour type and field 5 its duration. With
                        ' numeric_codes the type field is taken as the code itself instead of
                        ' being matched against the name table.
                        Dim etToken = LCase(Args(6))
                        If nWheelDyn Then
                            [cType] = Val(etToken)
                        Else
                            [cType] = 1
                            While [cType] < 14
                                If etToken = EtHoscanTypeName([cType]) Then Exit While
                                [cType] = [cType] + 1
                            End While
                            If [cType] > 13 Then [cType] = 0
                        End If
                        ' Wheel durations are added only when the wheel is included, so excluding
                        ' it also removes wheel time from the total that the other percentages
                        ' divide by.
                        If [cType] <> etWheel Then
                            DurationByType([cType]) += Val(Args(5))
                        Else
                            If xWheel Then DurationByType([cType]) += Val(Args(5))
                        End If
                    End If
                Next


                Dim TotalDuration As Double = 0
                For k = 1 To 13
                    TotalDuration += DurationByType(k)
                Next
                ' An animal whose durations add up to zero gets no row at all. Each value is that
                ' type's share of the total, so durations of 30 for efoda and 90 for ihome give
                ' 25.00 and 75.00.
                If TotalDuration > 0 Then
                    If Not Dendrosize Then zAll &= Format(zAn) & zTab
                    For k = 1 To 13
                        zList = Format(100 * DurationByType(k) / TotalDuration, "#0.00") & zTab
                        If Not xWheel And k = etWheel Then zList = ""
                        If zList <> "" Then zAll &= zList
                    Next k
                    ' Every value is written with a trailing tab, so the last tab sits within the
                    ' final three characters and is cut before the line break.
                    i = InStrRev(zAll, zTab)
                    If i > (Len(zAll) - 3) Then zAll = Mid(zAll, 1, i - 1)
                    zAll &= vbCrLf
                End If
            End If
        Next zAn
        zList = Trim(zAll)
        ' The destination word was lowercased with the other arguments, so only these lowercase
        ' names match.
        Select Case zDestination
            Case "clipboard"
                Clipboard.Clear() : Clipboard.SetText(zList)
            Case "spreadsheet" : StringToSpreadSheet(zList, False)
            Case "string" : Macro.MacroString2 = zList
        End Select
        Interpret_Ethoscan_TimeBudget = True
    End Function
    Function IsPromethion() As Boolean
        Dim zScore As Integer = 0

        ' Every check adds a leading space to the remarks so that a marker at the very start
        ' still counts. Any single marker is enough.
        If InStr(" " & LCase(ALVAREL.Remarks), "promethion live") > 1 Then zScore += 1 'various signs of a Promethion file
        If InStr(" " & LCase(ALVAREL.Remarks), "im-3") > 1 Then zScore += 1
        If InStr(" " & LCase(ALVAREL.Remarks), "im3") > 1 Then zScore += 1
        If InStr(" " & LCase(ALVAREL.Remarks), "caloscreen") > 1 Then zScore += 1
        If InStr(" " & LCase(ALVAREL.Remarks), "metascreen") > 1 Then zScore += 1
        If InStr(" " & LCase(ALVAREL.Remarks), "sablescreen") > 1 Then zScore += 1
        Return zScore >= 1
    End Function

End Module
