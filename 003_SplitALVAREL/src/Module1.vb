' Keeps the program-wide state for one loaded dataset and provides routines that inspect its
' channel names and rewrite its channel data. ALVAREL holds the channel count, the sample count,
' the channel names (Units) and the layout flags, while values are read and written as
' zData(channel)(sample). AnalyzeFile classifies the dataset by calling MaxSuffix,
' GetChannelNumber and HazChannelPrefix over the names, and it stores what it finds back on
' ALVAREL. The Do_ routines take channel indices, and most of them reject a negative index, which
' is what GetChannelNumber returns for an unknown name. They overwrite one or two channels in
' place, so the order of calls decides what each later step reads. Most of them update the shared
' progress bar every 10000 samples.
Option Strict On
Option Explicit On
Option Infer On
Imports LibExpeData
Imports LibExpeDataUI
Imports LibDataAnalysis

Partial Module Module1

    ''' <summary>
    ''' Named colours kept as single Integer constants so the rest of the program can refer to them
    ''' by name.
    ''' </summary>
    Public Const MyBlack As Integer = 0
    Public Const MyDarkRed As Integer = 128
    Public Const MyRed As Integer = 255
    Public Const MyPink As Integer = 16711935
    Public Const MyRose As Integer = 13408767
    Public Const MyBrown As Integer = 13209
    Public Const MyOrange As Integer = 26367
    Public Const MyLightOrange As Integer = 39423
    Public Const MyGold As Integer = 52479
    Public Const MyTan As Integer = 10079487
    Public Const MyOliveGreen As Integer = 13107
    Public Const MyDarkYellow As Integer = 32896
    Public Const MyLime As Integer = 52377
    Public Const MyYellow As Integer = 65535
    Public Const MyLightYellow As Integer = 10092543
    Public Const MyDarkGreen As Integer = 13056
    Public Const MyGreen As Integer = 32768
    Public Const MySeaGreen As Integer = 6723891
    Public Const MyBrightGreen As Integer = 65280
    Public Const MyLightGreen As Integer = 13434828
    Public Const MyDarkTeal As Integer = 6697728
    Public Const MyTeal As Integer = 8421376
    Public Const MyAqua As Integer = 13421619
    Public Const MyTurquoise As Integer = 16776960
    Public Const MyLightTurquoise As Integer = 16777164
    Public Const MyDarkBlue As Integer = 8388608
    Public Const MyBlue As Integer = 16711680
    Public Const MyLightBlue As Integer = 16737843
    Public Const MySkyBlue As Integer = 16763904
    Public Const MyPaleBlue As Integer = 16764057
    Public Const MyIndigo As Integer = 10040115
    Public Const MyBlueGrey As Integer = 10053222
    Public Const MyViolet As Integer = 8388736
    Public Const MyPlum As Integer = 6697881
    Public Const MyLavender As Integer = 16751052
    Public Const MyGrey80 As Integer = 3355443
    Public Const MyGrey50 As Integer = 8421504
    Public Const MyGrey40 As Integer = 6908265
    Public Const MyGrey25 As Integer = 12632256

    ''' <summary>
    ''' Descriptor of the loaded dataset. The functions below read Channels, Samples, Units, Active
    ''' and ZStored from it, and AnalyzeFile writes the layout flags MaxCage, MaxMux, IsPromethion,
    ''' IsMultiplexed, HazMetabolic and HazRawMetabolic.
    ''' </summary>
    Public ALVAREL As zExpeDataStruct
    Public UDTIntake As zIntake
    Public Intake As zIntake
    Public IntakeParams As zIntakeParams
    Public RegParams As RegressParams
    Public IntParams As IntegrateParams
    Public BooleanParams As zBoolean
    Public Macro As MacroStuff
    Public MacroCollection As String
    Public StatsStuff As zStats2()
    Public zCursor As zSel
    Public QuickStats As zQuickStats
    Public Scratch As zScratch
    Public SpreadSheet As zSpread
    Public zClipboard As zSpread
    Public Extract_Columns As zExtract_Columns
    Public Setup As Setupp
    Public Ghostt As Single()()
    Public Markers As Integer()
    Public StoredMarkers As Integer()
    Public Undo As Single()
    Public LoadThese As Boolean()
    Public ProgramVersion As Single
    Public UserVNames As String()
    Public SelectedChannelNames As String()
    Public xlApp As Microsoft.Office.Interop.Excel.Application
    Public xlWorkBook As Microsoft.Office.Interop.Excel.Workbook
    Public xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
    Public Graph As LibExpeDataUI.Graph
    Public MyStringBuilder As New System.Text.StringBuilder("")
    ''' <summary>
    ''' Shared marker value for a missing sample. None of the routines in this module test for it,
    ''' so it goes through their formulas like any other number.
    ''' </summary>
    Public Missing As Single = -2.1474836E+09!


    ''' <summary>
    ''' Maps out Savitsky-Golay smoothing commands
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Interpret_Smooth_Polynomial(ByVal a As String) As Boolean

        ' smooth[polynomial]{neighbors=#}  or {width=#}
        ' the explicit syntax may allow more than 1 order subsequently
        Dim Value As Single
        Dim Width As Integer

        ' default width (least squares regression window)
        Width = 0

        ' The keys are tried in the order neighbors, width, window, and a later key is read only
        ' while no earlier one has given 5 or more. The text is lowercased so keys match in any
        ' case. For example, "smooth[polynomial]{Width=7}" finds no usable neighbors value and
        ' then reads width as 7.
        Value = GetStringParameterInteger(LCase(a), "neighbors")
        If (Value >= 5) Then Width = CInt(Value)

        If (Width < 5) Then
            Value = GetStringParameterInteger(LCase(a), "width")
            If (Value >= 5) Then Width = CInt(Value)
        End If

        If (Width < 5) Then
            Value = GetStringParameterInteger(LCase(a), "window")
            If (Value >= 5) Then Width = CInt(Value)
        End If

        ' When no key gives 5 or more, nothing is smoothed and False is returned.
        If (Width < 5) Then Return False

        ' The smoothing is applied to the active channel, ALVAREL.Active, and its outcome becomes
        ' this function's result.
        Return Do_Savitsky_Golay_Smooth(ALVAREL.Active, Width)

    End Function


    ''' <summary>
    ''' Fills ReturnByteArray with exactly Length bytes: first all spaces, then one byte per
    ''' character of InString, stopping at Length. Short text is therefore space-padded and long
    ''' text is truncated; for example, "AB" with Length 4 gives 65, 66, 32, 32. With Length below 1
    ''' the array passed in is left as it was, and with InString Nothing the result is all spaces.
    ''' </summary>
    Sub ProcruString(ByVal InString As String, ByVal Length As Integer, ByRef ReturnByteArray As Byte())
        '****************************************************************
        '* Purpose: NIDAQmx does not like long VB strings.
        '*          This function converts VB Strings to Byte Arrays.
        '****************************************************************

        Dim i As Integer
        Dim strLen As Integer
        Dim IntChar As Integer

        If Length < 1 Then
            Return
        End If

        ReDim ReturnByteArray(Length - 1)
        For i = 0 To Length - 1
            ReturnByteArray(i) = CByte(Asc(" "c))
        Next i

        If (InString Is Nothing) Then
            Return
        End If

        strLen = Len(InString)
        For i = 1 To strLen
            If i > Length Then
                Return
            End If
            IntChar = Asc(Mid(InString, i, 1))
            ' A character code above 255 cannot fit in a byte, so it is stored as 63 instead.
            If IntChar > 255 Then IntChar = 63
            ReturnByteArray(i - 1) = CByte(IntChar)
        Next i
    End Sub

    ''' <summary>
    ''' Returns a string of exactly TotalLength characters, space-padding a short input and cutting
    ''' a long one: "abc" with 5 gives "abc  ", and "abcdef" with 4 gives "abcd".
    ''' </summary>
    Function PadString(ByVal Instring As String, ByVal TotalLength As Integer) As String

        If Len(Instring) < TotalLength Then
            Return Instring & Space(TotalLength - Len(Instring))
        End If
        Return Mid(Instring, 1, TotalLength)

    End Function

    Public Function GetChannelNumber(ByVal Chan As String) As Integer
        Dim i As Integer
        Dim b As Boolean
        Dim Ch, Ch0 As String

        ' Channel names are held in ALVAREL.Units. The match is exact apart from case, and the first
        ' match wins.
        Ch0 = LCase(Chan)

        For i = 0 To ALVAREL.Channels - 1
            Ch = LCase(ALVAREL.Units(i))
            If Ch = Ch0 Then
                b = True
                Exit For
            End If
        Next i
        ' -1 signals that no name matched; callers such as AnalyzeFile and Do_Rename test for a
        ' negative result.
        If Not b Then Return -1

        Return i

    End Function


    ''' <summary>
    ''' Scans the channel names for a suffix from "_1" to "_32" (numeric mode) or from "_A" to "_F"
    ''' (letter mode), optionally preceded by Root. It returns the highest suffix found, or -1 if
    ''' there is none. In letter mode the result is a character code from 65 to 70, not a position,
    ''' so "_C" yields 67. Matching is by substring, so with Root "VO2" a name containing "VO2_12"
    ''' satisfies both j = 1 and j = 12.
    ''' </summary>
    Public Function MaxSuffix(Optional ByVal IsNumeric As Boolean = True, Optional ByVal Root As String = "") As Integer
        ' returns highest number cage number if IsNumeric is true
        ' returns highest letter cage number if IsNumeric is false

        Dim Fail As Boolean
        Dim i As Integer
        Dim k As Byte
        Dim t As String

        Fail = False

        ' A non-empty Root drops out of this Select to the Root-aware code after it. An empty Root
        ' is handled entirely in Case Else, which exits before reaching that code.
        Select Case Root
            Case Is <> ""  ' handled below

            Case Else
                If IsNumeric Then

                    MaxSuffix = -1

                    Dim j As Byte
                    j = 1

                    ' Every candidate from 1 to 32 is tried, and each hit overwrites the result,
                    ' so the last hit, which is the largest number, is returned. For example,
                    ' names "T_2" and "T_5" give 5.
                    Do Until Fail

                        ' t can be e.g. "_03"
                        t = "_" & Format(j, "")

                        For i = 0 To ALVAREL.Channels - 1
                            ' This comparison is not uppercased, which makes no difference because
                            ' "_" and digits have no case.
                            If InStr(ALVAREL.Units(i), t) > 0 Then
                                MaxSuffix = j
                                Exit For
                            End If
                        Next
                        j += CByte(1)
                        If (j > 32) Then Fail = True
                    Loop

                Else

                    MaxSuffix = -1
                    k = 65
                    ' k runs through codes 65 to 70, the letters A to F, and is compared against
                    ' uppercased names, so a lowercase suffix such as "_b" also counts.
                    Do Until Fail

                        t = "_" & Chr(k)

                        For i = 0 To ALVAREL.Channels - 1
                            If InStr(UCase(ALVAREL.Units(i)), t) > 0 Then
                                MaxSuffix = k
                                Exit For
                            End If
                        Next
                        k += CByte(1)
                        If (k > 70) Then Fail = True
                    Loop

                End If
                Exit Function
        End Select

        If IsNumeric Then
            MaxSuffix = -1

            Dim j As Byte
            j = 1

            Do Until Fail

                ' The Root is uppercased and compared with uppercased names, so Root matching
                ' ignores case; for example, "vo2" finds "VO2_4".
                t = UCase(Root) & "_" & Format(j, "")
                For i = 0 To ALVAREL.Channels - 1
                    If InStr(UCase(ALVAREL.Units(i)), t) > 0 Then
                        MaxSuffix = j
                        Exit For
                    End If
                Next
                j += CByte(1)
                If (j > 32) Then Fail = True
            Loop
        Else
            MaxSuffix = -1
            k = 65
            Do Until Fail

                t = UCase(Root) & "_" & Chr(k)
                For i = 0 To ALVAREL.Channels - 1
                    If InStr(UCase(ALVAREL.Units(i)), t) > 0 Then
                        MaxSuffix = k

                        Exit For
                    End If
                Next
                k += CByte(1)
                If (k > 70) Then Fail = True
            Loop
        End If

    End Function


    ''' <summary>
    ''' Mirror of MaxSuffix that returns the lowest suffix present instead, because each loop stops
    ''' at its first hit. Since matching is by substring, a name ending in "_12" already satisfies j
    ''' = 1, so a single name "X_12" gives 1. Letter mode again returns a character code, for
    ''' example 65 for "_A", and -1 means no suffix was found.
    ''' </summary>
    Public Function MinSuffix(Optional ByVal IsNumeric As Boolean = True, Optional ByVal Root As String = "") As Integer
        ' returns lowest number cage number if IsNumeric is true
        ' returns lowest letter cage number if IsNumeric is false

        Dim Fail As Boolean
        Dim i As Integer
        Dim k As Byte
        Dim t As String

        Fail = False

        Select Case Root
            Case Is = ""
                If IsNumeric Then
                    MinSuffix = -1

                    Dim j As Byte
                    j = 1

                    Do Until Fail

                        t = "_" & Format(j, "")
                        For i = 0 To ALVAREL.Channels - 1
                            If InStr(ALVAREL.Units(i), t) > 0 Then
                                MinSuffix = j
                                Exit For
                            End If
                        Next
                        ' Comparing the result with the current candidate tells whether this pass
                        ' found a match. The result starts at -1, which no candidate equals.
                        If (MinSuffix = j) Then Exit Do
                        j += CByte(1)
                        If (j > 32) Then Fail = True
                    Loop
                Else
                    MinSuffix = -1
                    k = 65
                    Do Until Fail

                        t = "_" & Chr(k)
                        For i = 0 To ALVAREL.Channels - 1
                            If InStr(UCase(ALVAREL.Units(i)), t) > 0 Then
                                MinSuffix = k
                                Exit For
                            End If
                        Next
                        If (MinSuffix = k) Then Exit Do
                        k += CByte(1)
                        If (k > 70) Then Fail = True
                    Loop
                End If
                Exit Function
            Case Else
                If IsNumeric Then
                    MinSuffix = -1

                    Dim j As Byte
                    j = 1

                    Do Until Fail

                        t = UCase(Root) & "_" & Format(j, "")
                        For i = 0 To ALVAREL.Channels - 1
                            If InStr(UCase(ALVAREL.Units(i)), t) > 0 Then
                                MinSuffix = j
                                Exit For
                            End If
                        Next
                        If (MinSuffix = j) Then Exit Do
                        j += CByte(1)
                        If (j > 32) Then Fail = True
                    Loop
                Else
                    MinSuffix = -1
                    k = 65
                    Do Until Fail

                        t = UCase(Root) & "_" & Chr(k)
                        For i = 0 To ALVAREL.Channels - 1
                            If InStr(UCase(ALVAREL.Units(i)), t) > 0 Then
                                MinSuffix = k

                                Exit For
                            End If
                        Next
                        If (MinSuffix = k) Then Exit Do
                        k += CByte(1)
                        If (k > 70) Then Fail = True
                    Loop
                End If
                Exit Function
        End Select

    End Function


    ''' <summary>
    ''' Case-insensitive starts-with test that returns True when any channel name begins with Pref.
    ''' For example, "FoodA" matches "foodA_3" but not "xFoodA". An empty Pref gives True whenever
    ''' there is at least one channel, since InStr returns 1 for an empty search string.
    ''' </summary>
    Public Function HazChannelPrefix(ByVal Pref As String) As Boolean
        '    Loose coding
        Dim i As Integer
        Dim Prefix As String
        Dim b As Boolean


        b = False

        Prefix = LCase(Pref)

        For i = 0 To ALVAREL.Channels - 1
            If InStr(LCase(ALVAREL.Units(i)), Prefix) = 1 Then
                b = True
                Exit For
            End If
        Next

        Return b

    End Function


    ''' <summary>
    ''' Classifies the loaded dataset from its channel names, sets the layout flags on ALVAREL and
    ''' returns a multi-line report of what it found. The steps must run in this order because each
    ''' one reuses MaxCage and MaxMux values set by the step before it.
    ''' </summary>
    Public Function AnalyzeFile() As String
        Dim i As Integer
        Dim R, T As String

        R = ""

        ALVAREL.MaxCage = MaxSuffix(True) ' looking for the cage number
        ' Without any "_n" numeric suffix the dataset is not treated as cage data: the report ends
        ' here and no flags are changed.
        If ALVAREL.MaxCage < 1 Then

            R = "This is not a conventional Promethion file." & vbCrLf &
            "Analysis is done."
            Return R

        End If


        R = "Probable Promethion file detected." & vbCrLf

        ALVAREL.IsPromethion = True
        ALVAREL.HazMetabolic = False
        ALVAREL.HazRawMetabolic = False

        ' A VO2 column with a cage suffix marks derived metabolic data and sets MaxCage from those
        ' columns. Otherwise MaxCage goes back to the largest suffix found on any channel.
        ALVAREL.MaxCage = MaxSuffix(True, "VO2") ' looking for the cage number
        If ALVAREL.MaxCage > 0 Then
            ALVAREL.HazMetabolic = True
        Else
            ALVAREL.MaxCage = MaxSuffix(True)
        End If

        ALVAREL.MaxMux = 0
        ' The O2 letter search runs only when no VO2 columns were found. After this block at least
        ' one of HazMetabolic and HazRawMetabolic is True: finding raw chains sets the raw flag,
        ' and otherwise HazMetabolic is forced True.
        If ALVAREL.HazMetabolic = False Then ALVAREL.MaxMux = MaxSuffix(IsNumeric:=False, Root:="O2")
        If ALVAREL.MaxMux > 0 Then
            ALVAREL.HazRawMetabolic = True
        Else
            ALVAREL.HazRawMetabolic = False
            ALVAREL.HazMetabolic = True
        End If

        ' MaxMux is recomputed here whatever branch was taken above, so a file with both VO2
        ' columns and O2 chain letters is still marked multiplexed. A result of 65 or more means
        ' some "O2_A" to "O2_F" substring exists.
        ALVAREL.MaxMux = MaxSuffix(IsNumeric:=False, Root:="O2") ' looking for analyzer chain letters
        If (ALVAREL.MaxMux >= 65) Then
            ALVAREL.IsMultiplexed = True
            R = R & "File contains multiplexed metabolic data." & vbCrLf

            ' Chains are checked from A to D, and each chain present raises MaxCage to its last
            ' cage, so the highest chain present wins; for example, A and C present gives 24.
            ' These lookups need a channel named exactly "O2_A" and so on (in any case), which is
            ' stricter than the substring test that set MaxMux.
            i = GetChannelNumber("O2_A")
            If i >= 0 Then
                R = R & "Analyzer chain A (cages 1-8) detected." & vbCrLf
                ALVAREL.HazRawMetabolic = True
                ALVAREL.MaxCage = 8
            End If

            i = GetChannelNumber("O2_B")
            If i >= 0 Then
                R = R & "Analyzer chain B (cages 9-16) detected." & vbCrLf
                ALVAREL.HazRawMetabolic = True
                ALVAREL.MaxCage = 16
            End If

            i = GetChannelNumber("O2_C")
            If i >= 0 Then
                R = R & "Analyzer chain C (cages 17-24) detected." & vbCrLf
                ALVAREL.HazRawMetabolic = True
                ALVAREL.MaxCage = 24
            End If

            i = GetChannelNumber("O2_D")
            If i >= 0 Then
                R = R & "Analyzer chain D (cages 25-32) detected." & vbCrLf
                ALVAREL.HazRawMetabolic = True
                ALVAREL.MaxCage = 32
            End If

            ALVAREL.IsMultiplexed = True

        Else
            R = R & "Multiplexed metabolic data not found." & vbCrLf

            ALVAREL.MaxMux = 0
            ALVAREL.IsMultiplexed = False

        End If

        If (Not ALVAREL.HazMetabolic) And (Not ALVAREL.HazRawMetabolic) Then
            'look for most recent cage
            ALVAREL.MaxCage = MaxSuffix(True)
        End If

        ' Str puts a leading space before a non-negative number, so this line reads, for example,
        ' "Maximum cage number: 16."
        R = R & "Maximum cage number:" & Str(ALVAREL.MaxCage) & "." & vbCrLf

        R = R & "Cage sensors:"

        T = ""

        ' Each prefix found appends one label with a leading space, with XPos reported as "XY" and
        ' Env as "Enviro". With FoodA and Wheel channels the line reads "Cage sensors: FoodA
        ' Wheel".
        If HazChannelPrefix("FoodA") Then T = T & " FoodA"
        If HazChannelPrefix("FoodB") Then T = T & " FoodB"
        If HazChannelPrefix("WaterA") Then T = T & " WaterA"
        If HazChannelPrefix("WaterB") Then T = T & " WaterB"

        If HazChannelPrefix("BodyMass") Then T = T & " BodyMass"
        If HazChannelPrefix("Wheel") Then T = T & " Wheel"

        If HazChannelPrefix("XPos") Then T = T & " XY"
        If HazChannelPrefix("ZPos") Then T = T & " Z"
        If HazChannelPrefix("Env") Then T = T & " Enviro"

        If T = "" Then
            R = R & "None" & vbCrLf
        Else : R = R & T & vbCrLf : End If

        Return R

    End Function

    ''' <summary>
    ''' Replaces each value x with x + x'/Z, where x' is the five-point central difference (x[i-2] -
    ''' 8x[i-1] + 8x[i+1] - x[i+2]) / 12. For data rising by 1 per sample with Z = 2, x' is 1 and
    ''' each value grows by 0.5. The function returns False, leaving the data untouched, for a
    ''' channel index out of range or an effective Z of 0.
    ''' </summary>
    Public Function Do_Z_Transform(ByVal ChanNum As Integer, ByVal Z As Single) As Boolean
        Dim t As Single
        Dim y() As Single
        Dim pz As Single, dz As Single
        Dim i As Integer

        If (ChanNum < 0) Or (ChanNum > ALVAREL.Channels - 1) Then
            Return False
        End If

        ' A negative Z falls back to ALVAREL.ZStored, which then faces the same zero test.
        If Z < 0 Then Z = ALVAREL.ZStored
        ' double zero means no-op
        If Z = 0 Then
            Return False
        End If


        ' Results go into a separate array so that every difference uses original values. Writing
        ' into zData during the loop would feed already-shifted samples into later differences.
        ReDim y(ALVAREL.Samples - 1)
        ' 0.020 seconds for 9 x 7 minutes
        ' use same incantation as derivative, since essentially what we are doing
        ' is a derivative, with second defined as 'dz' on the Z axis.
        For i = 2 To ALVAREL.Samples - 3
            t = zData(ChanNum)(i - 2) - 8 * zData(ChanNum)(i - 1) + 8 * zData(ChanNum)(i + 1) - zData(ChanNum)(i + 2)

            ' t is now the numerator of the five-point derivative (for low noise data)
            ' with individual sample distances equal to 1.0
            pz = t / 12.0!

            dz = pz / Z
            y(i) = zData(ChanNum)(i) + dz
        Next i

        ' fill in the first 2 values & last two values
        y(0) = y(2)
        y(1) = y(2)
        ' Neither end has a full five-point window, so the outer two samples on each side copy the
        ' nearest computed value: y(2) at the start and y(Samples - 3) at the end.
        y(ALVAREL.Samples - 1) = y(ALVAREL.Samples - 3)
        y(ALVAREL.Samples - 2) = y(ALVAREL.Samples - 3)

        ' overwrite the original data
        For i = 0 To ALVAREL.Samples - 1
            zData(ChanNum)(i) = y(i)
        Next i

        Return True

    End Function

    ''' <summary>
    ''' Shifts a channel earlier by Lag samples, so sample i takes the value that was at i + Lag.
    ''' With 6 samples, Lag 2 and values a0 to a5, the result is a2, a3, a4, a5, a5, a5. A negative
    ''' Lag returns False without any change.
    ''' </summary>
    Public Function Do_Lag(ByVal ChanNum As Integer, ByVal Lag As Integer) As Boolean

        ' for progressive lag, standard in calorimetry (Lusk, Pauly, ex Kleiber)
        ' 2 samples = 2 minutes typically (not checked to be true at present)

        Dim Gas As Integer

        Gas = ChanNum
        Dim lastS As Integer

        lastS = ALVAREL.Samples - 1
        'do lag (minutes)

        Dim l As Integer
        Dim i As Integer

        l = Lag


        If l < 0 Then Return False

        ' Copying in ascending order is what makes the in-place shift work, because index i + l is
        ' always read before this loop overwrites it.
        For i = 0 To lastS - l
            zData(Gas)(i) = zData(Gas)(i + l)
        Next i

        ' Index lastS - l now holds the original last sample, so the tail is padded with that value.
        ' Lag 0 leaves the channel unchanged.
        For i = lastS - l To lastS
            zData(Gas)(i) = zData(Gas)(lastS - l)
        Next i

        Return True

    End Function

    ''' <summary>
    ''' Multiplies the gas channel by B / (B - W) at each sample, in place. With B = 100, W = 2 and
    ''' G = 20 the result is about 20.41. Only the gas channel changes. A sample where B equals W
    ''' divides by zero, which Single arithmetic turns into an infinite or NaN value, not an
    ''' exception.
    ''' </summary>
    Public Function Do_WVP_Dil_Corr(ByVal Bnum As Integer, ByVal Wnum As Integer, ByVal Gnum As Integer) As Boolean

        Dim i As Integer

        'cor=mx/(m-o)

        If Gnum < 0 Or Wnum < 0 Or Bnum < 0 Then Return False

        Try

            InitProgressBar()

            For i = 0 To ALVAREL.Samples - 1

                zData(Gnum)(i) = zData(Bnum)(i) * zData(Gnum)(i) / (zData(Bnum)(i) - zData(Wnum)(i))

                If i Mod 10000 = 0 Then
                    UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                End If

            Next

            HideProgressBar()

        Catch ex As Exception
            Return False
        End Try

        Return True


    End Function

    ''' <summary>
    ''' Scales a gas channel by 101.325 / BP at each sample, using the pressure channel, and can
    ''' also divide by 100. For G = 20.9 and BP = 100 the result is about 21.18, or 0.2118 with
    ''' ConvertPercToFraction.
    ''' </summary>
    Public Function Do_BP_Corr(ByVal Bnum As Integer, ByVal Gnum As Integer, Optional ByVal ConvertPercToFraction As Boolean = False) As Boolean
        ' we could merge this with O2_cor to manage situations where water vapor correction already done

        Dim i As Integer
        Dim BP As Single = 0

        If Gnum < 0 Or Bnum < 0 Then Return False

        Try


            InitProgressBar()

            For i = 0 To ALVAREL.Samples - 1

                ' A non-positive pressure reading is skipped, and the last positive value is
                ' reused for this sample.
                If zData(Bnum)(i) > 0 Then
                    BP = zData(Bnum)(i)
                End If

                zData(Gnum)(i) = CSng(zData(Gnum)(i) * 101.325 / BP)

                If (ConvertPercToFraction) Then zData(Gnum)(i) /= 100.0!

                If i Mod 10000 = 0 Then
                    UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                End If

            Next

            HideProgressBar()
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Turns the flow, O2 and CO2 channels into two computed rates, written over the O2 and CO2
    ''' channels: VO2 = F(O - 0.2094 C) / 0.7906 and VCO2 = F(C + h O) / (1 + h). Here h is the
    ''' per-sample value of channel Inum when one is given, and the fixed 0.00045 otherwise. With F
    ''' = 100, O = 1, C = 0.8 and no Inum, VO2 is about 105.3 and VCO2 about 80.01.
    ''' </summary>
    Public Function Do_VO2_VCO2(ByVal Fnum As Integer, ByVal Onum As Integer, ByVal Cnum As Integer, Optional ByVal Inum As Integer = -1) As Boolean
        ' F = Flow

        ' ("cal_vlmetoxy{volume=v3;standard=v4;dew_point=has;water_term=has}")

        Dim VO2 As Double
        Dim VCO2 As Double

        Dim i As Integer

        Dim H2Ofactor As Single = 0.0!

        ' this code is not correct, because Expedata does not yet support waterfactor, dew_point, humid calculations
        ' we don't yet know how the code will handle the dew point correction etc.
        ' we need to transfer the actual code for humid correction here

        ' 0.00045 is about right for a gas mix scrubbed to a mole fraction of 0.001 - 0.002 (or 0.1% - 0.2% H2O), ~ dew point of 6 C.

        If Inum < 0 Then H2Ofactor = 0.00045!

        If Onum < 0 Or Fnum < 0 Or Cnum < 0 Then Return (False)

        Try

            InitProgressBar()

            For i = 0 To ALVAREL.Samples - 1

                VO2 = zData(Fnum)(i) * (zData(Onum)(i) - 0.2094 * zData(Cnum)(i)) / 0.7906

                If Inum >= 0 Then
                    VCO2 = zData(Fnum)(i) * (zData(Cnum)(i) + zData(Inum)(i) * zData(Onum)(i)) / (1.0! + zData(Inum)(i))
                Else
                    VCO2 = zData(Fnum)(i) * (zData(Cnum)(i) + H2Ofactor * zData(Onum)(i)) / (1.0! + H2Ofactor)
                End If

                ' Both rates are computed from the original O and C before either channel is
                ' overwritten. Computing VCO2 after this write would make it use the new VO2 value
                ' in place of O.
                zData(Onum)(i) = CSng(VO2)

                zData(Cnum)(i) = CSng(VCO2)

                If i Mod 10000 = 0 Then
                    UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                End If

            Next

            HideProgressBar()

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Turns a water channel into a rate: W times the flow, divided by (1 + I) when an Inum channel
    ''' is given. A second pass then multiplies the result by 0.803 × 60 / 1000 = 0.04818. For F =
    ''' 1, W = 10 and no Inum, the result is 0.4818. Only the water channel changes.
    ''' </summary>
    Public Function Do_VH2O(ByVal Fnum As Integer, ByVal Wnum As Integer, Optional ByVal Inum As Integer = -1) As Boolean
        ' F = Flow


        Dim i As Integer

        Dim H2Ofactor As Single = 0.0!

        If Wnum < 0 Or Fnum < 0 Then Return (False)

        Try

            InitProgressBar()

            ' note that we _do not_ touch the oxygen values

            If (Inum > -1) Then

                For i = 0 To ALVAREL.Samples - 1

                    zData(Wnum)(i) = zData(Fnum)(i) * zData(Wnum)(i) / (1.0! + zData(Inum)(i))
                    ' careful, zData(O2Num) is not being (and should not be) adjusted for this effect, 
                    ' although we could adjust the oxygen to be in the N2 fraction of the (1 + F) volume of gas.

                    If i Mod 10000 = 0 Then
                        UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                    End If

                Next

            Else

                For i = 0 To ALVAREL.Samples - 1

                    zData(Wnum)(i) = zData(Fnum)(i) * zData(Wnum)(i)
                    ' careful, zData(O2Num) is not being (and should not be) adjusted for this effect, 
                    ' although we could adjust the oxygen to be in the N2 fraction of the (1 + F) volume of gas.

                    If i Mod 10000 = 0 Then
                        UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                    End If

                Next

            End If

            ' This second pass runs after the progress updates and does not move the bar.
            For i = 0 To ALVAREL.Samples - 1

                zData(Wnum)(i) = CSng(zData(Wnum)(i) * 0.803 * 60.0 / 1000.0) ' convert mg/min to kg/h (= liters/h)


            Next

            HideProgressBar()

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Reduces the flow channel by the factor (B - W) / B at each sample, in place. For example, B
    ''' = 100, W = 2 and F = 500 give 490. The pressure and water channels are not changed.
    ''' </summary>
    Public Function Do_WVP_Flow_Corr(ByVal Bnum As Integer, ByVal Wnum As Integer, ByVal Fnum As Integer) As Boolean

        Dim i As Integer

        If Fnum < 0 Or Wnum < 0 Or Bnum < 0 Then Return False

        Try

            InitProgressBar()

            For i = 0 To ALVAREL.Samples - 1

                'F = ((BP - WVP) / BP) * F
                zData(Fnum)(i) = (zData(Bnum)(i) - zData(Wnum)(i)) * zData(Fnum)(i) / zData(Bnum)(i)

                If i Mod 10000 = 0 Then
                    UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                End If

            Next

            HideProgressBar()

        Catch ex As Exception
            Return False
        End Try

        Return True


    End Function


    ''' <summary>
    ''' Fills RQChan with CO2 / O2 at each sample. Where O2 is zero, the divisor is the last nonzero
    ''' O2 value seen, or 0.001 if there has been none yet; for example, O2 values 2, 0 with CO2
    ''' values 1.6, 1.5 give 0.8, 0.75. There is no Try here, so an out-of-range index raises an
    ''' exception to the caller.
    ''' </summary>
    Public Function Do_RQ(ByVal O2chan As Integer, ByVal CO2Chan As Integer, ByVal RQChan As Integer) As Boolean

        Dim i As Integer
        Dim L As Single

        If O2chan < 0 Or CO2Chan < 0 Or RQChan < 0 Then Return False

        L = 0.001!

        InitProgressBar()

        For i = 0 To ALVAREL.Samples - 1
            If Not zData(O2chan)(i) = 0 Then
                zData(RQChan)(i) = zData(CO2Chan)(i) / zData(O2chan)(i)
                L = (zData(O2chan)(i))
            Else
                zData(RQChan)(i) = zData(CO2Chan)(i) / L
            End If

            If i Mod 10000 = 0 Then
                UpdateProgressBar(CInt((100.0 * (i / ALVAREL.Samples))))
            End If

        Next
        HideProgressBar()
        Return True

    End Function


    ''' <summary>
    ''' Fills EEChan with base = 0.003941·O2 + 0.001106·CO2 times a multiplier chosen by Units,
    ''' which is matched case-insensitively. The multiplier is 60 for kcal_hr and 1440 for kcal_day;
    ''' j_hr and j_day use 4.18 times those (250.8 and 6019.2), and w or j_sec uses 4180 / 60. For
    ''' O2 = 1 and CO2 = 0.8, base is 0.0048258 and kcal_hr gives about 0.2896.
    ''' </summary>
    Public Function Do_EE(ByVal O2Chan As Integer, ByVal CO2Chan As Integer, ByVal EEChan As Integer, Optional ByVal Units As String = "kcal_hr") As Boolean

        Dim i As Integer

        If O2Chan < 0 Or CO2Chan < 0 Or EEChan < 0 Then Return (False)

        InitProgressBar()

        Select Case LCase(Units)

            Case Is = "kcal_hr"
                For i = 0 To ALVAREL.Samples - 1
                    zData(EEChan)(i) = CSng(60.0 * (0.003941 * zData(O2Chan)(i) + 0.001106 * zData(CO2Chan)(i)))

                    If i Mod 10000 = 0 Then UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                Next

            Case Is = "kcal_day", "kcal_24h"
                For i = 0 To ALVAREL.Samples - 1
                    zData(EEChan)(i) = CSng(1440.0 * (0.003941 * zData(O2Chan)(i) + 0.001106 * zData(CO2Chan)(i)))

                    If i Mod 10000 = 0 Then UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                Next

            Case Is = "j_hr"
                For i = 0 To ALVAREL.Samples - 1
                    zData(EEChan)(i) = CSng(250.79999999999998 * (0.003941 * zData(O2Chan)(i) + 0.001106 * zData(CO2Chan)(i)))

                    If i Mod 10000 = 0 Then UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                Next

            Case Is = "j_day", "j_24h"
                For i = 0 To ALVAREL.Samples - 1
                    zData(EEChan)(i) = CSng(6019.2 * (0.003941 * zData(O2Chan)(i) + 0.001106 * zData(CO2Chan)(i)))

                    If i Mod 10000 = 0 Then UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                Next

            Case Is = "w", "j_sec"
                For i = 0 To ALVAREL.Samples - 1
                    zData(EEChan)(i) = CSng((4180.0 / 60.0) * (0.003941 * zData(O2Chan)(i) + 0.001106 * zData(CO2Chan)(i)))

                    If i Mod 10000 = 0 Then UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))
                Next

            ' An unrecognised Units string returns False before any sample is written, so EEChan
            ' keeps its old values.
            Case Else
                Return False

        End Select

        HideProgressBar()
        Return True

    End Function


    ''' <summary>
    ''' Renames the first channel whose name matches OldName, ignoring case, and returns False if
    ''' none does. NewName is not checked against existing names, so if it duplicates one, later
    ''' lookups by that name find the lower-numbered channel.
    ''' </summary>
    Public Function Do_Rename(ByVal OldName As String, ByVal NewName As String) As Boolean
        Dim ChanNum As Integer

        ChanNum = GetChannelNumber(OldName)
        If ChanNum < 0 Then
            Return False
        End If

        ALVAREL.Units(ChanNum) = NewName
        Return True

    End Function

    ''' <summary>
    ''' Divides a gas channel by the pressure channel at each sample, in place. For example, G =
    ''' 20.9 and BP = 100 give 0.209.
    ''' </summary>
    Public Function Do_FractionalConc(ByVal GasNum As Integer, ByVal BPNum As Integer) As Boolean

        Dim i As Integer
        Dim BP As Single

        If GasNum < 0 Or BPNum < 0 Then Return False

        Try

            InitProgressBar()

            For i = 0 To ALVAREL.Samples - 1

                ' A non-positive pressure reading is skipped, and the last positive value is
                ' reused as the divisor.
                If zData(BPNum)(i) > 0 Then
                    BP = zData(BPNum)(i)
                End If

                zData(GasNum)(i) /= BP

                If i Mod 10000 = 0 Then UpdateProgressBar(CInt((100 * (i / ALVAREL.Samples))))

            Next

            HideProgressBar()
        Catch ex As Exception
            Return False
        End Try

        Return True


    End Function


End Module
