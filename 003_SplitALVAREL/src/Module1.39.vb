' Builds a text EthoScan report for one cage of a Promethion recording and sends it to the
' clipboard, a macro string, the spreadsheet or a file next to the data file. Interpret_Ethoscan
' first parses a space-separated argument line into flags and parameters, then asks
' MakeEthoscanList for a tab-separated behavior list for the chosen cage. That list is re-split
' and scanned four times: for a time budget, a locomotion budget with the wheel, one without it,
' and a first-order behavior transition matrix. Each section is appended to one report string in
' that order, and the raw behavior list follows them.
Imports System.IO

Partial Public Module Module1

#Region "Ethoscan"
    ' =========================================================================================
    ' Ethoscan: format to spreadsheet, stats vs cage
    ' =========================================================================================
    Public Function Interpret_Ethoscan(zArgz As String) As Boolean
        ' Extracts behavior list all behaviors for one animal
        ' ------------------------------------------------------
        ' Note that from_animal and to_animal are now aliased as start_animal and end_animal because "to" is a Basic command.
        ' Likewise, from_cage and to_cage are now start_cage and end_cage.
        Dim vLine As Integer            ' current token
        ' vArgs holds the lowercased tokens used for matching keys, while vArgs2 (declared during
        ' parsing) keeps the original case of the same tokens at the same indexes.
        Dim vArgs() As String           ' current line's split arguments
        ' Bounds of a start_animal/end_animal range; the range is applied only when the end key is
        ' read, so the start key has to come before it.
        Dim vFromLine As Integer        ' first animal of a range
        Dim vToLine As Integer          ' last animal of a range
        Dim vLine2 As Integer           ' loop counter
        Dim ii As Integer               ' loop counter
        Dim vFromSample As Integer      ' first sample for list
        Dim vToSample As Integer        ' last sample for list
        ' vAnimalNumber is the one cage the report is built for; it is set only by the animal/cage
        ' key and becomes -1 when ExistsSuffix rejects that cage, which the check after parsing
        ' turns into an error. vAnimalAsked keeps the requested number for that message.
        Dim vAnimalNumber As Integer    ' animal number to be Ethoscanned
        Dim vAnimalAsked As Single      ' animal number as requested
        Dim vStats As String            ' return string
        Dim vBehavList As String        ' behavior list
        Dim vIsProm As Boolean          ' if true, this is a promethion file
        ' Default destination; the destination/to key replaces it with a lowercased token, and
        ' anything other than clipboard, string or spreadsheet writes a file.
        Dim vTargetFile As String = "clipboard" ' clipboard, string, spreadsheet or path

        ' Ethoscan parameters
        Dim vMinSlngeSec As Single
        Dim vMaxSlngeSec As Single
        ' vWheelCircumference is in centimetres: it is multiplied by wheel revolutions and by
        ' 3.1415, then divided by 100 to give metres.
        Dim vWheelCircumference As Single
        Dim vFoodStdDev As Single
        Dim vWaterStdDev As Single
        Dim vMassChangeStdDev As Single
        Dim vMinMassSec As Single

        ' channels to read
        Dim vNumberOfBehavLists As Integer  ' number of channels to read
        ' Filled by the read_channel key: each accepted channel takes the next slot, starting at
        ' 1, in the parallel arrays vAnimalLists, vBehavLists and vAggregates.
        Dim vChannelCount As Integer        ' channels found so far
        Dim vChannelName As String          ' channel name
        Dim vColon As Integer               ' position of the suffix separator
        Dim vChannelNumber As Integer       ' channel number
        Dim vSuffix As String               ' channel suffix (mean, meandelta, cumulative, sum, max)
        Dim vIndex As Integer               ' loop counter

        ' lists that are parallel arrays
        Dim vKeysChecked() As Boolean = New Boolean(0 To 128) {} ' for each key, true or false if record is to be generated
        ' Holds a number read from the animals list; a value below 1, including a word that Val
        ' reads as 0, ends the list.
        Dim vFoundItem As Integer               ' temporary variable

        ' working variables
        Dim vTab As String                      ' one tab
        ' Set by numeric_codes: behavior column values are then read with Val and used directly as
        ' array indexes instead of being looked up by name, and the matrix's row labels switch to
        ' numbers.
        Dim vHasNumericCodes As Boolean = False ' if true, use numbers in the suffix fields instead of text names
        Dim vWithWheel As Boolean               ' if true, include the wheel
        ' vData sums seconds per behavior index and vBehavDistance sums metres; slot 0 collects
        ' rows whose code matched no name, and every total adds only slots 1 to 13.
        Dim vData() As Double                   ' data for reporting
        Dim vBehavDistance() As Single          ' for recording distance
        Dim vBehav As Integer                   ' current behavior
        Dim vLoopNumber As Integer              ' cache offset
        Dim vBehavElapsedSeconds As Double      ' for recording time
        Dim vBehavTotalDist As Single = 0.0F    ' for the locomotion budget
        ' Sum of seconds over all behaviors of the current section; each behavior's metres per
        ' hour is divided by this whole-session time, not by that behavior's own time.
        Dim vBehavTotalTime As Double           ' for the locomotion budget
        Dim vHours As Single                    ' for rate of walking
        Dim vBehavNames() As String             ' name of the behaviors
        Dim vBehavList2() As String             ' behaviors, line by line
        Dim vLists As String                    ' one line of the behavior list
        Dim vParsed() As String                 ' parsed behavior list
        Dim vFoundBehavior As String            ' what behavior did we find (as text)
        Dim vLocoBudget As String               ' locomotion budget with wheel
        Dim vLocoBudgetNoWheel As String        ' locomotion budget without wheel

        ' behavior transitions
        Dim vTotalsALVAREL() As Integer
        Dim vTotalsFSSCF() As Single
        ' vTransitions sums row percentages and vConnector counts how many times a row was added
        ' into each cell; vBehaviorMap holds the formatted percentages that are printed.
        Dim vTransitions(,) As Single           ' behavior transition matrix
        Dim vConnector(,) As Single             ' number of rows added per cell
        Dim vBehaviorMap(,) As String           ' behavior percentages
        Dim vOutputString As String             ' transition matrix text
        Dim vFirstBehavior As Integer           ' this behavior
        ' Counts every recognized transition across all rows; if it stays 0 the matrix body is
        ' left out and only its header is written.
        Dim vTotalBehaviors As Single = 0.0F    ' number of transitions found
        Dim vTempString As String               ' temporary string variable
        Dim vBehavList2b() As String            ' parsed line
        ' Index of the field holding the behavior code, found per row by looking for the first
        ' field that is not numeric, not a date or time and not blank; 5 is used if none
        ' qualifies.
        Dim vIsCage As Integer                  ' column of the behavior code
        Dim vIndexO As Integer                  ' loop counter

        ' transition counters
        Dim vMeter, vMeterFodA, vMeterToFoodA, vMeterH2oA, vMeterTowatra, vMeterWheel, vMeterIhome As Integer
        ' One counter per possible next behavior, reset for each first behavior; vMeter counts all
        ' recognized next behaviors and is the percentage denominator.
        Dim vMeterThome, vMeterLlnge, vMeterSlnge, vMeterFodB, vMeterToFoodB, vMeterH2oB, vMeterTowatrb As Integer

        ' row & columns for behavior transitions (indexes)
        Dim vIndexFodA, vIndexToFoodA, vIndexH2oA, vIndexTowatra, vIndexWheel, vIndexIhome, vIndexThome As Integer
        ' These indexes give each behavior its row and column in the matrices and match the
        ' positions of the names in vBehavNames.
        Dim vIndexLlnge, vIndexSlnge, vIndexFodB, vIndexToFoodB, vIndexH2oB, vIndexTowatrb As Integer

        ' Writer for the file destination; it is opened, written once and closed inside that
        ' branch.
        Dim vSaveFile As StreamWriter   ' file handle on disk
        Dim vSaveFileName As String     ' file name on disk

        ' Only Promethion recordings are accepted; any other file stops here with a message and a
        ' False result, before any argument is read.
        vIsProm = False

        If IsPromethion() Then vIsProm = True

        ' test to make sure that the particular file is promethion, exit if not
        If Not vIsProm Then
            MsgBox("Cannot do an ethoscan on a non-Promethion file!", MsgBoxStyle.Exclamation)
            Return False
        End If

        ' parse args
        zArgz = Replace(zArgz, " = ", " ")
        ' With ' = ' already turned into a space, 'key = value' reads as 'key value'; tabs become
        ' spaces, and the two double-space passes shrink runs of up to four spaces to one, e.g. 'a
        ' b' gives 'a  b' and then 'a b'.
        zArgz = Replace(zArgz, "  ", " ")
        zArgz = Replace(zArgz, vbTab, " ")
        zArgz = Replace(zArgz, "  ", " ")
        ' vArgs2 is split before lowercasing and vArgs after, from the same text, so index i names
        ' the same token in both; read_channel uses vArgs2 to keep channel names in their original
        ' case.
        Dim vArgs2 As String() = Split(zArgz, " ")
        ' From here zArgz is lowercase, and this lowercased line is the one later handed to
        ' MakeEthoscanList.
        zArgz = LCase(zArgz)
        vArgs = Split(zArgz, " ") ' break the line in tokens
        ' UBound gives the last token index, so a line of three tokens has vArgzNum 2; token 0 is
        ' never examined by the key loop.
        Dim vArgzNum As Integer = UBound(vArgs) ' count number of tokens
        ' defaults
        vFromSample = 0
        ' By default the whole recording, samples 0 to Samples - 1, is reported.
        vToSample = ALVAREL.Samples - 1

        ' Ethoscan parameters
        vMinSlngeSec = 1.0F
        ' Default thresholds; each can be overridden by its own key followed by a number read
        ' through GetValue.
        vMaxSlngeSec = 60.0F
        vWheelCircumference = 11.43F
        vFoodStdDev = 0.05F
        vWaterStdDev = 0.02F
        vMassChangeStdDev = 5.0F
        vMinMassSec = 10.0F

        ' channels to read
        vNumberOfBehavLists = 0
        ' Slots 1 to 20 are preallocated; read_channel grows all three arrays together when it
        ' accepts more channels, so they stay parallel.
        Dim vAnimalLists(0 To 20) As Integer
        Dim vBehavLists(0 To 20) As String
        Dim vAggregates(0 To 20) As String

        ' Every slot defaults to the mean aggregate; a channel given without a usable ':suffix'
        ' also gets mean.
        For vIndex = 1 To 20
            vAggregates(vIndex) = "mean"
        Next vIndex

        ' include the wheel by default
        vWithWheel = True

        ' parse each key
        For vLine = 1 To vArgzNum
            ' Key matching starts at token 1. A key that takes a value advances vLine itself, so
            ' the value token is consumed and is not tested as a key on the next pass.
            Select Case vArgs(vLine)

                ' Only records the range start; nothing is flagged until an end key arrives.
                Case "start_animal", "start_cage", "from_animal", "from_cage"
                    vLine = vLine + 1
                    vFromLine = GetValue(vArgs(vLine), 0)

                Case "end_animal", "end_cage", "to_animal", "to_cage"
                    vLine = vLine + 1
                    vToLine = GetValue(vArgs(vLine), 0)
                    ' Flags every cage from the start to the end value that ExistsSuffix accepts,
                    ' e.g. start_animal 2 end_animal 4 flags 2, 3 and 4. When no start key was
                    ' given, vFromLine still holds 0 and the range begins there.
                    For vLine2 = vFromLine To vToLine
                        If ExistsSuffix(vLine2) Then vKeysChecked(vLine2) = True
                    Next

                Case "animals"
                    ' "all" takes every animal, otherwise read the list of numbers
                    If vArgs(vLine + 1) = "all" Then
                        ' 'all' checks cages 1 to 64; otherwise the following tokens are read as a
                        ' list of numbers.
                        For vLine2 = 1 To 64
                            If ExistsSuffix(vLine2) Then vKeysChecked(vLine2) = True
                        Next
                    Else
                        ' Empty tokens are skipped, and the list ends when the tokens run out or
                        ' one is worth less than 1. E.g. 'animals 3 5 nowheel' flags 3 and 5 and
                        ' stops at 'nowheel'.
                        Do
                            vLine = vLine + 1
                            If vLine > vArgzNum Then Exit Do
                            If vArgs(vLine) <> "" Then
                                vFoundItem = Val(vArgs(vLine))
                                If vFoundItem < 1 Then Exit Do
                                If ExistsSuffix(vFoundItem) Then vKeysChecked(vFoundItem) = True
                            End If
                        Loop
                    End If

                    ' Parsing ends after the animals key in both branches, so no key after it is
                    ' read, including the token that stopped the list.
                    Exit For

                Case "animal", "cage"
                    vLine = vLine + 1
                    ' This is the only key that sets the cage the report is built for; the range
                    ' and list keys only set flags. A rejected cage becomes -1 so the check after
                    ' the loop can report the requested number.
                    vAnimalNumber = Val(vArgs(vLine))
                    vAnimalAsked = vAnimalNumber

                    If ExistsSuffix(vAnimalNumber) Then
                        vKeysChecked(vAnimalNumber) = True
                    Else
                        vAnimalNumber = -1
                    End If

                ' The next token becomes the target; because tokens are lowercased, a path given
                ' here arrives in lower case.
                Case "destination", "to"
                    vLine = vLine + 1
                    vTargetFile = vArgs(vLine)

                Case "all_samples"
                    ' just a place holder; this is the default

                Case "selected"
                    ' Takes the sample range from the current cursor selection; after parsing it
                    ' is widened back to the whole recording if it spans fewer than 100 samples.
                    vFromSample = zCursor.FromSample
                    vToSample = zCursor.ToSample

                ' Affects only the time budget; both locomotion sections set the wheel flag
                ' themselves.
                Case "no_wheel", "nowheel"
                    vWithWheel = False

                Case "wheel", "with_wheel"
                    vWithWheel = True

                Case "min_slnge_sec"
                    vLine = vLine + 1
                    vMinSlngeSec = GetValue(vArgs(vLine), 0)

                Case "max_slnge_sec"
                    vLine = vLine + 1
                    vMaxSlngeSec = GetValue(vArgs(vLine), 0)

                Case "wheel_cm"
                    vLine = vLine + 1
                    vWheelCircumference = GetValue(vArgs(vLine), 0)

                Case "food_sd"
                    vLine = vLine + 1
                    vFoodStdDev = GetValue(vArgs(vLine), 0)

                Case "water_sd"
                    vLine = vLine + 1
                    vWaterStdDev = GetValue(vArgs(vLine), 0)

                Case "mass_cv"
                    vLine = vLine + 1
                    vMassChangeStdDev = GetValue(vArgs(vLine), 0)

                Case "min_mass_sec"
                    vLine = vLine + 1
                    vMinMassSec = GetValue(vArgs(vLine), 0)

                Case "numeric_codes"
                    vHasNumericCodes = True

                Case "read_channel", "read_channels"
                    vChannelCount = 0
                    ' Every remaining token is treated as a channel name, read from vArgs2 so the
                    ' name keeps its case for GetChannelNumber while the suffix is lowercased.
                    For vIndex = vLine + 1 To UBound(vArgs)

                        vChannelName = Trim(vArgs2(vIndex))
                        vColon = InStr(vChannelName, ":")

                        ' A suffix is split off only when the colon is neither the first nor the
                        ' last character: 'Mass:max' gives channel 'Mass' with suffix 'max', while
                        ' 'Mass:' or ':max' keep the whole token as the name and use 'mean'.
                        If vColon > 1 And vColon < Len(vChannelName) Then
                            vSuffix = Mid(LCase(vChannelName), vColon + 1, Len(vChannelName))
                            vChannelName = Mid(vChannelName, 1, vColon - 1)
                        Else
                            vSuffix = "mean"
                        End If
                        ' Channels that GetChannelNumber rejects with a negative number are
                        ' skipped without taking a slot, so accepted channels fill consecutive
                        ' slots.
                        vChannelNumber = GetChannelNumber(vChannelName)
                        If Not (vChannelNumber < 0) Then
                            vChannelCount = vChannelCount + 1
                            ' Once more than 20 channels are accepted, ReDim Preserve grows the
                            ' arrays one slot at a time and keeps earlier entries.
                            If vChannelCount > UBound(vAnimalLists) Then
                                ReDim Preserve vAnimalLists(0 To vChannelCount)
                                ReDim Preserve vBehavLists(0 To vChannelCount)
                                ReDim Preserve vAggregates(0 To vChannelCount)
                            End If
                            vAnimalLists(vChannelCount) = vChannelNumber
                            vBehavLists(vChannelCount) = vChannelName
                            vAggregates(vChannelCount) = vSuffix
                        End If
                    Next
                    vNumberOfBehavLists = vChannelCount

                    ' All tokens after read_channel have been consumed, so the key loop stops
                    ' here.
                    Exit For

                ' Any token not matched above, including a value given to a key that takes none,
                ' aborts the whole command with a message and returns False.
                Case Else
                    MsgBox("Syntax error in Make_EthoScan: " & vArgs(vLine), MsgBoxStyle.Critical)
                    Return False
            End Select

        Next

        ' A span shorter than 100 samples falls back to the whole recording, e.g. a selection of
        ' samples 10 to 50 (span 40) becomes 0 to Samples - 1. This range appears in the report
        ' heading and in the file name.
        If (vToSample - vFromSample) < 100 Then
            vFromSample = 0
            vToSample = ALVAREL.Samples - 1
        End If

        ' Reached only when the animal/cage key named a cage that ExistsSuffix rejected; with no
        ' such key vAnimalNumber stays 0 and passes this check.
        If vAnimalNumber < 0 Then
            MsgBox("Animal #" & Str(vAnimalAsked) & " does not exist in this file.", MsgBoxStyle.Critical)
            Return False
        End If

        ' initialize some key items
        vTab = vbTab           ' one tab

        ' row & columns for behavior transitions (indexes)
        vIndexFodA = 1      ' food task A
        ' These values must match the order of vBehavNames and the numeric codes 1 to 13 accepted
        ' in the transition matrix, since the same number selects the row, the column and the
        ' printed name.
        vIndexToFoodA = 2   ' to food hopper A
        vIndexH2oA = 3      ' water task A
        vIndexTowatra = 4   ' to water dispenser A
        vIndexWheel = 5     ' wheel
        vIndexIhome = 6     ' into the habitat
        vIndexThome = 7     ' to the habitat
        vIndexLlnge = 8     ' long lounge
        vIndexSlnge = 9     ' short lounge
        vIndexFodB = 10     ' food task B
        vIndexToFoodB = 11  ' to food hopper B
        vIndexH2oB = 12     ' water task B
        vIndexTowatrb = 13  ' to water dispenser B

        ' list of behaviors
        ReDim vBehavNames(0 To 16)
        ' Positions 1 to 13 hold the lowercase codes that behavior-list rows are compared against;
        ' slot 0 and slots 14 to 16 stay empty.
        vBehavNames(1) = "efoda"
        vBehavNames(2) = "tfoda"
        vBehavNames(3) = "dwatra"
        vBehavNames(4) = "twatra"
        vBehavNames(5) = "wheel"
        vBehavNames(6) = "ihome"
        vBehavNames(7) = "thome"
        vBehavNames(8) = "llnge"
        vBehavNames(9) = "slnge"
        ' additional behaviors
        vBehavNames(10) = "efodb"
        vBehavNames(11) = "tfodb"
        vBehavNames(12) = "dwatrb"
        vBehavNames(13) = "twatrb"

        ' -----------------------------------------------------------------
        ' pre-cache behaviors
        ' -----------------------------------------------------------------
        vBehavList = ""

        ' The behavior list is built only if the report's cage was flagged during parsing;
        ' MakeEthoscanList receives the lowercased argument line.
        If vKeysChecked(vAnimalNumber) Then vBehavList = MakeEthoscanList(vAnimalNumber, zArgz, True)

        ' An empty list, whether the cage was not flagged or nothing came back, ends the command
        ' with False before any output is produced.
        If vBehavList = "" Then Return False

        ' -----------------------------------------------------------------
        ' start the output string with sample and animal code
        ' -----------------------------------------------------------------
        vStats = "EthoScan: Data for cage " & Format(vAnimalNumber) & ", from file " & ALVAREL.FileName & "." & vbCrLf
        ' Sample times here use GetSampleDateAndTime with format code 5; the file name later uses
        ' codes 6 and 2 for the same samples.
        vStats = vStats & "Analyzed from " & GetSampleDateAndTime(vFromSample, 5, vTab) & " to " & GetSampleDateAndTime(vToSample, 5, vTab) & vbCrLf
        vStats = vStats & vbCrLf
        ' The legend lists all thirteen codes in the same order as vBehavNames, whether or not
        ' they occur in the list.
        vStats = vStats & "Behavior codes (not all may be present in this recording):" & vbCrLf
        vStats = vStats & "EFODA" & vTab & "Intake from food hopper A (significant intake found)" & vbCrLf
        vStats = vStats & "TFODA" & vTab & "Interaction with food hopper A (no significant intake)" & vbCrLf
        vStats = vStats & "DWATRA" & vTab & "Intake from water dispenser A(significant intake found)" & vbCrLf
        vStats = vStats & "TWATRA" & vTab & "Interaction with water dispenser A(no significant intake)" & vbCrLf
        vStats = vStats & "WHEEL" & vTab & "Interaction with wheel (>= 1 revolution)" & vbCrLf
        vStats = vStats & "IHOME" & vTab & "Entered habitat (stable mass reading)" & vbCrLf
        vStats = vStats & "THOME" & vTab & "Interaction with habitat (no stable mass reading)" & vbCrLf
        vStats = vStats & "LLNGE" & vTab & "Long lounge (> 60 sec, no non-XY sensor interactions)" & vbCrLf
        vStats = vStats & "SLNGE" & vTab & "Short lounge (5 - 60 sec, no non-XY sensor interactions)" & vbCrLf
        vStats = vStats & "EFODB" & vTab & "Intake from food hopper B (significant intake found)" & vbCrLf
        vStats = vStats & "TFODB" & vTab & "Interaction with food hopper B (no significant uptake)" & vbCrLf
        vStats = vStats & "DWATRB" & vTab & "Intake from water dispenser B (significant intake found)" & vbCrLf
        vStats = vStats & "TWATRB" & vTab & "Interaction with water dispenser B (no significant intake)" & vbCrLf
        vStats = vStats & vbCrLf

        '       -------------------------------------------------------------
        '       time budget
        '       -------------------------------------------------------------
        ' start with the time budget: number of minutes per behavior
        ReDim vData(0 To 14)
        ReDim vBehavDistance(0 To 14)

        ' Row 0 of the split list is its header and is skipped; each following row is
        ' tab-separated, with column 5 read as seconds and column 6 as the behavior code.
        vBehavList2 = Split(vBehavList, vbCrLf) ' split

        ' find cache offset for behavior ID numbers (old list starts with ID number; new list starts with animal ID)
        vLoopNumber = 0
        If Mid(LCase(vBehavList2(0)), 1, 3) = "ani" Then vLoopNumber = 1

        For vLine2 = 1 To UBound(vBehavList2)

            vLists = vBehavList2(vLine2)

            vParsed = Split(vLists, vbTab) ' split each line of the behavior list

            ' Rows with 11 or fewer fields, such as blank or trailing lines, are ignored.
            If UBound(vParsed) > 10 Then
                vFoundBehavior = LCase(vParsed(6))
                If vHasNumericCodes Then
                    vBehav = Val(vFoundBehavior)
                Else
                    ' A name that matches none of the 13 codes leaves the For loop with vBehav =
                    ' 14, which is mapped to slot 0 so it is excluded from every total.
                    For vBehav = 1 To 13
                        If vFoundBehavior = vBehavNames(vBehav) Then Exit For
                    Next
                    If vBehav > 13 Then vBehav = 0
                End If

                ' Wheel time is counted only when the wheel is included, the default; with
                ' no_wheel it drops out of both numerator and total, so the other percentages
                ' rise.
                If vBehav <> vIndexWheel Then
                    vData(vBehav) = vData(vBehav) + Val(vParsed(5))
                Else
                    If vWithWheel Then vData(vBehav) = vData(vBehav) + Val(vParsed(5))
                End If
            End If

        Next vLine2

        vStats = vStats & "Time Budget:" & vbCrLf
        vStats = vStats & "Animal" & vTab & "Behavior" & vTab & "Percent" & vTab & "Minutes" & vbCrLf
        vBehavElapsedSeconds = 0.0

        ' The percentage base is the sum over slots 1 to 13 only. E.g. 1800 s of llnge in a 7200 s
        ' total prints 25.00 percent and 30.00 minutes.
        For vBehav = 1 To 13
            vBehavElapsedSeconds += vData(vBehav)
        Next vBehav

        ' When no seconds were found, only the heading and column titles are written and no rows
        ' follow.
        If vBehavElapsedSeconds > 0 Then

            For vBehav = 1 To 13

                vStats = vStats & Format(vAnimalNumber) & vTab
                vStats = vStats & vBehavNames(vBehav) & vTab
                vStats = vStats & Format(100.0 * vData(vBehav) / vBehavElapsedSeconds, "#0.00") & vTab
                vStats = vStats & Format(vData(vBehav) / 60.0, "#0.00") & vbCrLf

            Next vBehav

        End If

        vStats = vStats & vbCrLf

        '       -------------------------------------------------------------
        '       locomotion budget: time distance with wheel
        '       -------------------------------------------------------------
        vWithWheel = True

        ' initialize
        ReDim vData(0 To 14)
        ' The wheel flag is forced to True just above, so this section always includes the wheel
        ' whatever no_wheel said.
        ReDim vBehavDistance(0 To 14)

        vBehavList2 = Split(vBehavList, vbCrLf) ' split

        ' find cache offset for behavior ID numbers (old list starts with ID number; new list starts with animal ID)
        vLoopNumber = 0
        If Mid(LCase(vBehavList2(0)), 1, 3) = "ani" Then vLoopNumber = 1

        For vLine2 = 1 To UBound(vBehavList2)

            vLists = vBehavList2(vLine2)

            vParsed = Split(vLists, vbTab) ' split each line of the behavior list

            If UBound(vParsed) > 10 Then
                vFoundBehavior = LCase(vParsed(6))
                If vHasNumericCodes Then
                    vBehav = Val(vFoundBehavior)
                Else
                    For vBehav = 1 To 13
                        If vFoundBehavior = vBehavNames(vBehav) Then Exit For
                    Next
                    If vBehav > 13 Then vBehav = 0
                End If

                ' Non-wheel distance comes from column 11 in centimetres, divided by 100 for
                ' metres; ihome rows add their time but no distance.
                If vBehav <> vIndexWheel Then
                    If vBehav <> vIndexIhome Then
                        vBehavDistance(vBehav) = vBehavDistance(vBehav) + Val(vParsed(11)) / 100
                    End If
                    vData(vBehav) = vData(vBehav) + Val(vParsed(5))
                Else
                    If vWithWheel Then
                        ' Wheel distance is revolutions from column 7 times the circumference and
                        ' 3.1415, over 100: 10 revolutions at 11.43 give 10 * 11.43 * 3.1415 /
                        ' 100, about 3.59 metres.
                        vBehavDistance(vBehav) = vBehavDistance(vBehav) + Val(vParsed(7)) * vWheelCircumference * 3.1415 / 100
                        vData(vBehav) = vData(vBehav) + Val(vParsed(5))
                    End If
                End If
            End If

        Next vLine2

        ' now, create the locomotion budget: number of meters walked per behavior
        vBehavTotalDist = 0
        ' Totals over slots 1 to 13 give the percentage base and the hours used for every
        ' metres-per-hour value.
        vBehavTotalTime = 0
        For vBehav = 1 To 13
            vBehavTotalDist = vBehavTotalDist + vBehavDistance(vBehav)
            vBehavTotalTime = vBehavTotalTime + vData(vBehav)
        Next vBehav

        vLocoBudget = "Locomotion Budget (with wheel, total distance " & Format(vBehavTotalDist, "#0.0") & " meters):" & vbCrLf
        vLocoBudget = vLocoBudget & "Animal" & vTab & "Behavior" & vTab & "Percent" & vTab & "Meters" & vTab & "Meters/hr" & vbCrLf

        ' Rows are written only when both totals are positive, which also keeps the divisions
        ' below off zero.
        If vBehavTotalDist > 0.0 And vBehavTotalTime > 0.0 Then
            For vBehav = 1 To 13

                vLocoBudget = vLocoBudget & Format(vAnimalNumber) & vTab
                vLocoBudget = vLocoBudget & vBehavNames(vBehav) & vTab
                vLocoBudget = vLocoBudget & Format((100 * vBehavDistance(vBehav) / vBehavTotalDist), "00.00") & vTab
                vLocoBudget = vLocoBudget & Format(vBehavDistance(vBehav), "#0.00") & vTab
                ' Every row divides by the same whole-session hours: 50 m in a section with 7200 s
                ' of total behavior time gives 7200 / 3600 = 2 hours and 25.000 metres per hour.
                vHours = vBehavTotalTime / 3600.0
                vLocoBudget = vLocoBudget & Format(vBehavDistance(vBehav) / vHours, "#0.000") & vbCrLf

            Next vBehav
        End If

        vStats = vStats & vLocoBudget & vbCrLf

        '       -------------------------------------------------------------
        '       locomotion budget: time distance without wheel
        '       -------------------------------------------------------------
        vWithWheel = False

        ' initialize
        ReDim vData(0 To 14)
        ' The wheel flag is set to False just above, so wheel rows add neither time nor distance
        ' here; the totals, and with them the percentages and hourly rates, cover only the other
        ' behaviors.
        ReDim vBehavDistance(0 To 14)

        vBehavList2 = Split(vBehavList, vbCrLf) ' split

        ' find cache offset for behavior ID numbers (old list starts with ID number; new list starts with animal ID)
        vLoopNumber = 0
        If Mid(LCase(vBehavList2(0)), 1, 3) = "ani" Then vLoopNumber = 1

        For vLine2 = 1 To UBound(vBehavList2)

            vLists = vBehavList2(vLine2)

            vParsed = Split(vLists, vbTab) ' split each line of the behavior list

            If UBound(vParsed) > 10 Then
                vFoundBehavior = LCase(vParsed(6))
                If vHasNumericCodes Then
                    vBehav = Val(vFoundBehavior)
                Else
                    For vBehav = 1 To 13
                        If vFoundBehavior = vBehavNames(vBehav) Then Exit For
                    Next
                    If vBehav > 13 Then vBehav = 0
                End If

                If vBehav <> vIndexWheel Then
                    If vBehav <> vIndexIhome Then
                        vBehavDistance(vBehav) = vBehavDistance(vBehav) + Val(vParsed(11)) / 100
                    End If
                    vData(vBehav) = vData(vBehav) + Val(vParsed(5))
                Else
                    If vWithWheel Then
                        vBehavDistance(vBehav) = vBehavDistance(vBehav) + Val(vParsed(7)) * vWheelCircumference * 3.1415 / 100
                        vData(vBehav) = vData(vBehav) + Val(vParsed(5))
                    End If
                End If
            End If

        Next vLine2

        vBehavTotalDist = 0
        vBehavTotalTime = 0
        For vBehav = 1 To 13
            vBehavTotalDist = vBehavTotalDist + vBehavDistance(vBehav)
            vBehavTotalTime = vBehavTotalTime + vData(vBehav)
        Next vBehav

        vLocoBudgetNoWheel = "Locomotion Budget (without wheel, total distance " & Format(vBehavTotalDist, "#0.0") & " meters):" & vbCrLf
        vLocoBudgetNoWheel = vLocoBudgetNoWheel & "Animal" & vTab & "Behavior" & vTab & "Percent" & vTab & "Meters" & vTab & "Meters/hr" & vbCrLf

        If vBehavTotalDist > 0.0 And vBehavTotalTime > 0.0 Then
            For vBehav = 1 To 13
                ' The wheel row, which holds only zeros in this section, is left out of this
                ' table.
                If vBehav <> vIndexWheel Then
                    vLocoBudgetNoWheel = vLocoBudgetNoWheel & Format(vAnimalNumber) & vTab
                    vLocoBudgetNoWheel = vLocoBudgetNoWheel & vBehavNames(vBehav) & vTab
                    vLocoBudgetNoWheel = vLocoBudgetNoWheel & Format((100 * vBehavDistance(vBehav) / vBehavTotalDist), "00.00") & vTab
                    vLocoBudgetNoWheel = vLocoBudgetNoWheel & Format(vBehavDistance(vBehav), "#0.00") & vTab
                    vHours = vBehavTotalTime / 3600.0
                    vLocoBudgetNoWheel = vLocoBudgetNoWheel & Format(vBehavDistance(vBehav) / vHours, "#0.000") & vbCrLf
                End If
            Next vBehav
        End If

        vStats = vStats & vLocoBudgetNoWheel & vbCrLf

        ' -----------------------------------------------------------------
        ' Behavior transition matrix
        ' -----------------------------------------------------------------
        vBehavList2 = Split(vBehavList, vbCrLf) ' split

        ReDim vTotalsALVAREL(0 To ALVAREL.Samples)
        ReDim vTotalsFSSCF(0 To ALVAREL.Samples)

        ' Slots 0 and 14 are allocated, but only rows and columns 1 to 13 are filled.
        ReDim vTransitions(0 To 14, 0 To 14)                    ' sum of transition percentages
        ReDim vConnector(0 To 14, 0 To 14)                      ' number of percentages added per cell
        ReDim vBehaviorMap(0 To 14, 0 To 14)                    ' the list of behavior percentages

        vOutputString = "Behavior Transition Probability Matrix:" & vbCrLf
        vOutputString = vOutputString & "The matrix is viewed left to right (not vertically). The BEHAV column shows the initial behaviors; the" & vbCrLf
        vOutputString = vOutputString & "other columns along a given row show the percent probability of the first subsequent behavior." & vbCrLf
        vOutputString = vOutputString & "Animal" & vTab & "Behav" & vTab
        For vBehav = 1 To 13
            vOutputString = vOutputString & vBehavNames(vBehav) & vTab
        Next vBehav

        ' remove last vTab
        vBehav = InStrRev(vOutputString, vTab)
        ' InStrRev finds the trailing tab after the last behavior name and Mid keeps the text
        ' before it, so the header row ends with the name; vBehav is reused here as a character
        ' position.
        vOutputString = Mid(vOutputString, 1, vBehav - 1)
        vOutputString = vOutputString & vbCrLf

        ' count the behaviors that follow each behavior
        For vFirstBehavior = 1 To 13
            ' Each of the 13 possible first behaviors gets a full pass over the list, with all its
            ' follower counters reset to zero.
            vMeterFodA = 0
            vMeterToFoodA = 0
            vMeterH2oA = 0
            vMeterTowatra = 0
            vMeterWheel = 0
            vMeterIhome = 0
            vMeterThome = 0
            vMeterLlnge = 0
            vMeterSlnge = 0
            vMeterFodB = 0
            vMeterToFoodB = 0
            vMeterH2oB = 0
            vMeterTowatrb = 0
            vMeter = 0

            vLine2 = 0
            Do
                vLine2 = vLine2 + 1
                ' vLine2 runs from 1 up to the second-to-last row, since each matched row needs a
                ' following row; row 0, the header, is never a first behavior.
                If Not (vLine2 < UBound(vBehavList2)) Then Exit Do

                vTempString = Trim(vBehavList2(vLine2))

                If vTempString <> "" Then

                    vBehavList2b = Split(vTempString, vTab)

                    ' find the column holding the behavior code
                    vIsCage = 5

                    ' The code column is the first field that is not numeric, contains no '/' or
                    ' ':' (so dates and times are passed over) and is not blank; if none qualifies
                    ' it stays 5. The same column is then read from the following row.
                    For vIndexO = 0 To UBound(vBehavList2b)
                        If Not IsNumeric(vBehavList2b(vIndexO)) And InStr(vBehavList2b(vIndexO), "/") < 1 And InStr(vBehavList2b(vIndexO), ":") < 1 And Trim(vBehavList2b(vIndexO)) <> "" Then
                            vIsCage = vIndexO
                            Exit For
                        End If
                    Next vIndexO

                    ' ascertain that the current line has the desired behavior
                    If LCase(vBehavList2b(vIsCage)) = vBehavNames(vFirstBehavior) Then

                        ' obtain the subsequent behavior
                        vTempString = Trim(vBehavList2(vLine2 + 1))
                        ' The current row is matched by name only, while the next row's code may
                        ' be a name or its number 1 to 13; a blank next row or an unrecognized
                        ' code is not counted.
                        If vTempString <> "" Then
                            vBehavList2b = Split(vTempString, vTab)

                            Select Case LCase(vBehavList2b(vIsCage))

                                ' intake from food A
                                Case "efoda", "1"
                                    ' Each recognized follower raises its own counter, the row
                                    ' total vMeter and the overall vTotalBehaviors.
                                    vMeter = vMeter + 1
                                    vMeterFodA = vMeterFodA + 1
                                    vTotalBehaviors += 1

                                ' food A, but ate nothing
                                Case "tfoda", "2"
                                    vMeterToFoodA = vMeterToFoodA + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' intake from water A
                                Case "dwatra", "3"
                                    vMeterH2oA = vMeterH2oA + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' water A, but drank nothing
                                Case "twatra", "4"
                                    vMeterTowatra = vMeterTowatra + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' wheel
                                Case "wheel", "5"
                                    vMeterWheel = vMeterWheel + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' entered the habitat
                                Case "ihome", "6"
                                    vMeterIhome = vMeterIhome + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' interaction with the habitat but did not enter
                                Case "thome", "7"
                                    vMeterThome = vMeterThome + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' long lounge
                                Case "llnge", "8"
                                    vMeterLlnge = vMeterLlnge + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' short lounge
                                Case "slnge", "9"
                                    vMeterSlnge = vMeterSlnge + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' additional behaviors
                                ' intake from food B
                                Case "efodb", "10"
                                    vMeter = vMeter + 1
                                    vMeterFodB = vMeterFodB + 1
                                    vTotalBehaviors += 1

                                ' food B, but ate nothing
                                Case "tfodb", "11"
                                    vMeterToFoodB = vMeterToFoodB + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' intake from water B
                                Case "dwatrb", "12"
                                    vMeterH2oB = vMeterH2oB + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                                ' water B, but drank nothing
                                Case "twatrb", "13"
                                    vMeterTowatrb = vMeterTowatrb + 1
                                    vMeter = vMeter + 1
                                    vTotalBehaviors += 1

                            End Select
                        End If
                    End If
                End If
            Loop

            ' save statistics
            If vMeter > 0 Then
                ' Each percentage is its counter over vMeter: after slnge, 2 efoda and 1 wheel
                ' followers give 66.67 for efoda and 33.33 for wheel. Rows with no followers leave
                ' their cells empty.
                vBehaviorMap(vFirstBehavior, vIndexFodA) = Format(vMeterFodA / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexToFoodA) = Format(vMeterToFoodA / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexH2oA) = Format(vMeterH2oA / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexTowatra) = Format(vMeterTowatra / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexWheel) = Format(vMeterWheel / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexIhome) = Format(vMeterIhome / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexThome) = Format(vMeterThome / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexLlnge) = Format(vMeterLlnge / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexSlnge) = Format(vMeterSlnge / vMeter * 100.0, "00.00")
                ' additional behaviors
                vBehaviorMap(vFirstBehavior, vIndexFodB) = Format(vMeterFodB / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexToFoodB) = Format(vMeterToFoodB / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexH2oB) = Format(vMeterH2oB / vMeter * 100.0, "00.00")
                vBehaviorMap(vFirstBehavior, vIndexTowatrb) = Format(vMeterTowatrb / vMeter * 100.0, "00.00")

                ' record partial & totals in percent variables
                ' vmeter will always be > 0 because of if statement
                vTransitions(vFirstBehavior, vIndexFodA) = vTransitions(vFirstBehavior, vIndexFodA) + vMeterFodA / vMeter * 100.0
                ' vTransitions adds the same percentages as numbers; because each first behavior
                ' is visited once per call, every filled row is added exactly once.
                vTransitions(vFirstBehavior, vIndexToFoodA) = vTransitions(vFirstBehavior, vIndexToFoodA) + vMeterToFoodA / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexH2oA) = vTransitions(vFirstBehavior, vIndexH2oA) + vMeterH2oA / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexTowatra) = vTransitions(vFirstBehavior, vIndexTowatra) + vMeterTowatra / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexWheel) = vTransitions(vFirstBehavior, vIndexWheel) + vMeterWheel / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexIhome) = vTransitions(vFirstBehavior, vIndexIhome) + vMeterIhome / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexThome) = vTransitions(vFirstBehavior, vIndexThome) + vMeterThome / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexLlnge) = vTransitions(vFirstBehavior, vIndexLlnge) + vMeterLlnge / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexSlnge) = vTransitions(vFirstBehavior, vIndexSlnge) + vMeterSlnge / vMeter * 100.0
                ' additional behaviors
                vTransitions(vFirstBehavior, vIndexFodB) = vTransitions(vFirstBehavior, vIndexFodB) + vMeterFodB / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexToFoodB) = vTransitions(vFirstBehavior, vIndexToFoodB) + vMeterToFoodB / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexH2oB) = vTransitions(vFirstBehavior, vIndexH2oB) + vMeterH2oB / vMeter * 100.0
                vTransitions(vFirstBehavior, vIndexTowatrb) = vTransitions(vFirstBehavior, vIndexTowatrb) + vMeterTowatrb / vMeter * 100.0

                ' record denominator
                vConnector(vFirstBehavior, vIndexFodA) = vConnector(vFirstBehavior, vIndexFodA) + 1.0F
                ' vConnector counts the additions per cell, so vTransitions divided by vConnector
                ' would give the mean percentage; within one call each filled cell ends at 1.
                vConnector(vFirstBehavior, vIndexToFoodA) = vConnector(vFirstBehavior, vIndexToFoodA) + 1.0F
                vConnector(vFirstBehavior, vIndexH2oA) = vConnector(vFirstBehavior, vIndexH2oA) + 1.0F
                vConnector(vFirstBehavior, vIndexTowatra) = vConnector(vFirstBehavior, vIndexTowatra) + 1.0F
                vConnector(vFirstBehavior, vIndexWheel) = vConnector(vFirstBehavior, vIndexWheel) + 1.0F
                vConnector(vFirstBehavior, vIndexIhome) = vConnector(vFirstBehavior, vIndexIhome) + 1.0F
                vConnector(vFirstBehavior, vIndexThome) = vConnector(vFirstBehavior, vIndexThome) + 1.0F
                vConnector(vFirstBehavior, vIndexLlnge) = vConnector(vFirstBehavior, vIndexLlnge) + 1.0F
                vConnector(vFirstBehavior, vIndexSlnge) = vConnector(vFirstBehavior, vIndexSlnge) + 1.0F
                ' additional behaviors
                vConnector(vFirstBehavior, vIndexFodB) = vConnector(vFirstBehavior, vIndexFodB) + 1.0F
                vConnector(vFirstBehavior, vIndexToFoodB) = vConnector(vFirstBehavior, vIndexToFoodB) + 1.0F
                vConnector(vFirstBehavior, vIndexH2oB) = vConnector(vFirstBehavior, vIndexH2oB) + 1.0F
                vConnector(vFirstBehavior, vIndexTowatrb) = vConnector(vFirstBehavior, vIndexTowatrb) + 1.0F
            End If

        Next vFirstBehavior

        ' end the behaviormap
        If vTotalBehaviors > 0 Then
            ' Cells never filled, from behaviors with no counted followers, print as 0. The first
            ' 12 columns end with a tab; column 13 is written separately before the literal
            ' sum:100% label, which is added to every row.
            For vBehav = 1 To 13
                vOutputString = vOutputString & Format(vAnimalNumber) & vTab
                ' With numeric_codes, row labels are the numbers 1 to 13, while the header still
                ' shows the names.
                If vHasNumericCodes Then
                    vOutputString = vOutputString & Format(vBehav) & vTab
                Else
                    vOutputString = vOutputString & vBehavNames(vBehav) & vTab
                End If
                For vIndex = 1 To 12
                    If vBehaviorMap(vBehav, vIndex) = "" Then vBehaviorMap(vBehav, vIndex) = "0"
                    vOutputString = vOutputString & vBehaviorMap(vBehav, vIndex) & vTab
                Next vIndex
                If vBehaviorMap(vBehav, 13) = "" Then vBehaviorMap(vBehav, 13) = "0"
                vOutputString = vOutputString & vBehaviorMap(vBehav, 13) & vTab
                vOutputString = vOutputString & "sum:100%" & vbCrLf
            Next vBehav
        End If

        vStats = vStats & vOutputString & vbCrLf

        ' define the output string
        vStats = vStats & "Behavior list follows. 'Amount' is cm (SLNGE, LLNGE), revolutions (WHEEL), grams (EFODx, IHOME) or mL (DWATR)" & vbCrLf
        ' The full behavior list, header included, closes the report, so the rows the sections
        ' were computed from travel with them.
        vStats = vStats & vBehavList & vbCrLf

        ' -----------------------------------------------------------------
        ' Save to destination
        ' -----------------------------------------------------------------

        ' clipboard, string, spreadsheet, path to a .csv text file
        Select Case LCase(vTargetFile)

            ' The destination was lowercased with the rest of the arguments, and this match
            ' lowercases it again.
            Case "clipboard"

                ' to clipboard
                Clipboard.Clear()
                ' The clipboard is cleared before the whole report is placed on it as text.
                Clipboard.SetText(vStats)

            Case "string"
                ' Hands the report to Macro.MacroString2 instead of displaying or saving it.
                Macro.MacroString2 = vStats

            Case "spreadsheet"
                ' StringToSpreadSheet receives the tab-separated report with False as its second
                ' argument.
                StringToSpreadSheet(vStats, False)

            ' Any other destination value, a path included, writes a file into the folder of the
            ' data file; the value itself is not used in the name.
            Case Else

                ' to csv file
                vSaveFileName = ALVAREL.FileName
                ' The extension after the last dot of the data file name is replaced by
                ' '_Etho_Animal_' and the cage number; a name with no dot keeps its whole text.
                ' E.g. 'run1.txt' for cage 3 gives 'run1_Etho_Animal_3'.
                ii = InStrRev(vSaveFileName, ".")
                If ii < 1 Then
                    vSaveFileName = vSaveFileName & "_Etho_Animal_" & Format(vAnimalNumber)
                Else
                    ii = InStrRev(vSaveFileName, ".")
                    vSaveFileName = Mid(vSaveFileName, 1, ii - 1) & "_Etho_Animal_" & Format(vAnimalNumber)
                End If

                ' The from and to parts use GetSampleDateAndTime codes 6 and 2 for the first and
                ' last samples of the range, after any widening to the whole recording.
                vSaveFileName = vSaveFileName & "_from_" & GetSampleDateAndTime(vFromSample, 6, vTab) & "_" & GetSampleDateAndTime(vFromSample, 2, vTab)
                vSaveFileName = vSaveFileName & "_to_" & GetSampleDateAndTime(vToSample, 6, vTab) & "_" & GetSampleDateAndTime(vToSample, 2, vTab)
                vSaveFileName = vSaveFileName & ".csv"

                ' Slashes and colons from the date and time pieces become dashes; this runs before
                ' the folder is prefixed, so a drive colon or path separators are not touched.
                For ii = 1 To Len(vSaveFileName)
                    If Mid(vSaveFileName, ii, 1) = "/" Then Mid(vSaveFileName, ii, 1) = "-"
                    If Mid(vSaveFileName, ii, 1) = ":" Then Mid(vSaveFileName, ii, 1) = "-"
                Next ii

                vTempString = ALVAREL.PathName
                ' A trailing backslash is added only when the folder lacks one, so the joined path
                ' has exactly one separator.
                If Mid(vTempString, Len(vTempString), 1) <> "\" Then vTempString = vTempString & "\"

                vSaveFileName = vTempString & vSaveFileName
                ' File.CreateText creates the file or overwrites one of the same name; the report
                ' is written as one block with a final line break, its fields tab-separated as in
                ' the other destinations.
                vSaveFile = File.CreateText(vSaveFileName)
                vSaveFile.WriteLine(vStats)
                vSaveFile.Flush()
                vSaveFile.Close()

        End Select

        ' True is returned for every destination once the report is delivered; each early exit
        ' above returns False.
        Return True

    End Function

#End Region

End Module
