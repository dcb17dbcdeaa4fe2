' Builds behaviour-to-behaviour transition tables for selected cages and sends them to the
' clipboard, a macro string or a spreadsheet. The option string is parsed into a cage bitmask,
' layout flags and tuning values. MakeEthoscanList supplies each chosen cage's behaviour list, and
' each line is paired with the line after it to count which behaviour follows which. These counts
' become row percentages, laid out as linearized rows, normalized blocks or averages over cages.
' Optional DOT digraph text for a Markov-chain drawing can be appended.
Partial Public Module Module1

    '_______________________________________________________________
    Public Function Interpret_Ethoscan_BTM(zargz As String) As Boolean

        Dim args() As String
        Dim ArgsList() As String
        Dim ArgsListLower() As String
        Dim ArgNum As Integer
        Dim entry As String
        Dim I As Integer
        Dim jj As Integer
        Dim II As Integer
        Dim y As Integer
        Dim date0 As Date
        Dim DendroLayout As Boolean
        Dim TempY As Double
        Dim FromAnimal As Integer
        Dim ToAnimal As Integer
        Dim ReadValues() As Double
        Dim tempStr As String
        Dim str As String
        Dim aa As String
        Dim OutputData As String
        Dim PW As Single
        Dim Wheel_Mode As Boolean

        Dim fromSamp As Integer
        Dim toSamp As Integer
        Dim Bad_Path As Boolean = False
        Dim NumericColumns As Boolean = False
        Dim totalBehaviorsCount As Single = 0
        Dim bitmask(0 To 128) As Boolean
        Dim firstStrDn As Single = 0.0
        Dim destination As String = "clipboard"
        Dim Slnges() As Integer
        Dim MergeSegmentL() As Single
        Dim opt_draw_ethoscan As Boolean = False
        Dim normalize As Boolean = False
        Dim linearized As Boolean = False
        Dim meansOnly As Boolean = False
        Dim minpercent As Single = 0.0

        Dim read_chan_num As Integer
        Dim chan_func As String

        Dim TMS As String
        Dim min_slnge_sec As Single
        Dim max_slnge_sec As Single
        Dim wheel_cm As Single
        Dim food_SD As Single
        Dim water_SD As Single
        Dim mass_cv As Single
        Dim min_mass_sec As Single

        Dim const_EF_o_s_FODA As Integer
        Dim const_ET_o_s_FODA As Integer
        Dim const_EF_o_s_FODb As Integer
        Dim const_ET_o_s_FODb As Integer
        Dim const_D_O_s_watrA As Integer
        Dim const_T_O_s_watrA As Integer
        Dim const_D_O_s_watrB As Integer
        Dim const_T_O_s_watrB As Integer
        Dim const_WHEEL As Integer
        Dim const_I_home As Integer
        Dim const_T_home As Integer
        Dim const_SLNGE As Integer
        Dim const_LLNGE As Integer

        Dim count_efoda As Integer
        Dim count_tfoda As Integer
        Dim count_efodb As Integer
        Dim count_tfodb As Integer
        Dim count_wheel As Integer
        Dim count_total As Integer
        Dim count_twatra As Integer
        Dim count_twatrb As Integer
        Dim count_dwatra As Integer
        Dim count_dwatrb As Integer
        Dim count_ihome As Integer
        Dim count_thome As Integer
        Dim count_slnge As Integer
        Dim count_llnge As Integer
        Dim fields() As String
        Dim behav_num As Integer
        Dim column_num As Integer
        Dim data_segment() As String
        Dim output_data_string_array(,) As String
        Dim Weighted_Average(,) As Single
        Dim Count(,) As Integer
        Dim AnimalNum As Integer

        ' First check for Promethion, don't even try otherwise.

        Dim is_pro As Boolean = False
        If IsPromethion() Then is_pro = True

        ' Nothing is parsed or written unless the file-type check passes; the False return tells
        ' the caller the command failed.
        If is_pro = False Then MsgBox("Cannot do an ethoscan on a non-Promethion file!", MsgBoxStyle.Exclamation) : Return False

        ' Collapsing " = " and repeated spaces or tabs lets "wheel_cm = 10" and "wheel_cm 10"
        ' split into the same tokens.
        zargz = Replace(zargz, " = ", " ")
        zargz = Replace(zargz, "  ", " ")
        zargz = Replace(zargz, vbTab, " ")
        zargz = Replace(zargz, "  ", " ")
        ArgsList = Split(zargz)
        zargz = LCase(zargz)
        ArgsListLower = Split(zargz, " ")

        ' Token 0 is never read as an option, because the loop below starts at 1.
        ArgNum = UBound(ArgsListLower)
        fromSamp = 0
        ' By default the whole file is covered; "selected" narrows this to the cursor range.
        toSamp = ALVAREL.Samples - 1
        ' These defaults apply unless the matching option below replaces them.
        min_slnge_sec = 1.0
        max_slnge_sec = 60.0
        wheel_cm = 11.43
        food_SD = 0.05
        water_SD = 0.02
        mass_cv = 5
        min_mass_sec = 10
        Dim channel_count As Integer = 0 'So we can count the channels in the file.
        Dim read_channel_num(20) As Integer
        Dim read_column_name(20) As String
        Dim read_function_name(20) As String

        ' Every read channel defaults to the "mean" function; entries are filled from index 1, so
        ' index 0 stays unused.
        For I = 1 To 20 '21-1
            read_function_name(I) = "mean"
        Next

        DendroLayout = False
        Dim ThreeDigits As Boolean = False
        Dim UseSuffix As Boolean = False
        Dim FastData As Boolean = True
        Wheel_Mode = True

        For I = 1 To ArgNum
            entry = ArgsListLower(I)
            Select Case entry
                Case "start_animal", "start_cage", "from_animal", "from_cage"
                    I = I + 1
                    ' GetValue's second argument is the fallback value; FromAnimal starts at 0 if
                    ' this option never appears.
                    FromAnimal = GetValue(ArgsListLower(I), 0)
                Case "end_animal", "end_cage", "to_animal", "to_cage"
                    I = I + 1
                    ToAnimal = GetValue(ArgsListLower(I), 0)
                    ' The range is applied when the end option is read, so the start option must
                    ' come before it; for example "from_cage 3 to_cage 5" marks cages 3 to 5 that
                    ' have a suffix.
                    For jj = FromAnimal To ToAnimal
                        If ExistsSuffix(jj) Then bitmask(jj) = True
                    Next
                Case "animals"
                    ' "animals all" marks only cages 1 to 64, even though the bitmask goes up to
                    ' 128.
                    If ArgsListLower(I + 1) = "all" Then
                        For jj = 1 To 64
                            If ExistsSuffix(jj) Then bitmask(jj) = True
                        Next
                    Else
                        ' The list is read until the tokens run out or a token has a value below
                        ' 1. For example, "animals 2 7 x" marks 2 and 7, then stops at "x", whose
                        ' Val is 0. Empty tokens are skipped.
                        Do
                            I = I + 1
                            If I > ArgNum Then Exit Do
                            If ArgsListLower(I) <> "" Then
                                II = Val(ArgsListLower(I))
                                If II < 1 Then Exit Do
                                If ExistsSuffix(II) Then bitmask(II) = True
                            End If
                        Loop
                    End If
                    ' "animals" ends option parsing, so any option written after the cage list is
                    ' ignored.
                    Exit For

                Case "destination", "to"
                    I = I + 1
                    destination = ArgsListLower(I)


                ' Accepted so that it does not trigger the syntax error, but it sets nothing.
                Case "all_samples"
                Case "dendro", "dendrogram"
                    DendroLayout = True


                Case "means", "means_only"
                    meansOnly = True


                Case "linear", "linearized"
                    linearized = True
                Case "normal"
                    normalize = True
                Case "make_digraph", "make_dot"
                    opt_draw_ethoscan = True
                Case "min_weight"
                    I += 1
                    ' Val gives 0 for non-numeric text; an edge is drawn only when its percentage
                    ' is strictly above this value.
                    minpercent = Val(ArgsListLower(I))

                Case "selected" ' Need to update the samples range.
                    ' The range is taken from the current cursor; if it is under 100 samples, it
                    ' is reset to the whole file after parsing.
                    fromSamp = zCursor.FromSample
                    toSamp = zCursor.ToSample
                Case "no_wheel", "nowheel"
                    Wheel_Mode = False
                Case "wheel", "with_wheel"
                    Wheel_Mode = True

                Case "min_slnge_sec"
                    I += 1
                    min_slnge_sec = GetValue(ArgsListLower(I), 0)
                Case "max_slnge_sec"
                    I += 1
                    max_slnge_sec = GetValue(ArgsListLower(I), 0)
                Case "wheel_cm"
                    I += 1
                    wheel_cm = GetValue(ArgsListLower(I), 0)
                Case "food_sd"
                    I += 1
                    food_SD = GetValue(ArgsListLower(I), 0)
                Case "water_sd"
                    I += 1
                    water_SD = GetValue(ArgsListLower(I), 0)
                Case "mass_cv"
                    I += 1
                    mass_cv = GetValue(ArgsListLower(I), 0)
                Case "min_mass_sec"
                    I += 1
                    min_mass_sec = GetValue(ArgsListLower(I), 0)

                Case "numeric_codes"
                    NumericColumns = True

                Case "read_channel", "read_channels"
                    ' Parse the channel names, column names, and function names.
                    ' Save the information for later.
                    read_chan_num = 0
                    ' Every token after the keyword is treated as a channel spec, so this option
                    ' must be the last one.
                    For jj = I + 1 To UBound(ArgsListLower)
                        tempStr = Trim(ArgsList(jj))
                        y = InStr(tempStr, ":")
                        ' The colon must have text on both sides. "VO2:max" becomes channel "VO2"
                        ' with function "max". A token without such a colon is looked up whole,
                        ' with function "mean".
                        If y > 1 And y < Len(tempStr) Then
                            chan_func = Mid(LCase(tempStr), y + 1, Len(tempStr))
                            tempStr = Mid(tempStr, 1, y - 1)

                        Else
                            chan_func = "mean"
                        End If
                        'Now check for a match with the available channels.
                        y = GetChannelNumber(tempStr)
                        ' A name that GetChannelNumber cannot match (a negative result) is skipped
                        ' without adding an entry.
                        If y >= 0 Then
                            read_chan_num += 1
                            ' The arrays start with room for 20 channels and grow one slot at a
                            ' time when more names match.
                            If read_chan_num > UBound(read_channel_num) Then
                                ReDim Preserve read_channel_num(0 To read_chan_num)
                                ReDim Preserve read_column_name(0 To read_chan_num)
                                ReDim Preserve read_function_name(0 To read_chan_num)
                            End If
                            read_channel_num(read_chan_num) = y
                            read_column_name(read_chan_num) = tempStr
                            read_function_name(read_chan_num) = chan_func
                        End If
                    Next
                    channel_count = read_chan_num
                    Exit For
                ' Any unknown word stops the command at once with False, before any output is
                ' made.
                Case Else
                    MsgBox("Syntax error in Make_EthoScan_BTM: " & ArgsListLower(I), MsgBoxStyle.Critical)
                    Return False
            End Select

        Next
        ' A range shorter than 100 samples, including the default-0 case, is replaced by the full
        ' file.
        If toSamp - fromSamp < 100 Then
            fromSamp = 0
            toSamp = ALVAREL.Samples - 1
        End If

        TMS = vbTab ' Tab delimiter
        ' Each column constant equals the index of the same behaviour in FunctionName, so column k
        ' of the tables belongs to FunctionName(k) and to numeric code k.
        const_EF_o_s_FODA = 1
        const_ET_o_s_FODA = 2
        const_D_O_s_watrA = 3
        const_T_O_s_watrA = 4
        const_WHEEL = 5
        const_I_home = 6
        const_T_home = 7
        const_LLNGE = 8
        const_SLNGE = 9
        const_EF_o_s_FODb = 10
        const_ET_o_s_FODb = 11
        const_D_O_s_watrB = 12
        const_T_O_s_watrB = 13

        ' Indexes 1 to 13 hold the behaviour names matched against the behaviour column of
        ' MakeEthoscanList's output and used in headers and node names.
        Dim FunctionName(0 To 16) As String
        FunctionName(1) = "efoda"
        FunctionName(2) = "tfoda"
        FunctionName(3) = "dwatra"
        FunctionName(4) = "twatra"
        FunctionName(5) = "wheel"
        FunctionName(6) = "ihome"
        FunctionName(7) = "thome"
        FunctionName(8) = "llnge"
        FunctionName(9) = "slnge"
        FunctionName(10) = "efodb"
        FunctionName(11) = "tfodb"
        FunctionName(12) = "dwatrb"
        FunctionName(13) = "twatrb"

        ' Collects one digraph text per cage with output, stored from index 1 in the order cages
        ' are written; DorkLine counts them.
        Dim DorkList(0 To 128) As String
        Dim DorkLine As Integer = 0

        'Write out the titles line

        str = ""

        If linearized Then
            ' The linearized header titles the cage number column (left out in the dendrogram
            ' layout) and then pairs each of behaviours 1 to 13 with every other behaviour, giving
            ' 156 columns as in the rows below. Whole names keep A and B apart. The trailing tab
            ' is then trimmed.
            If Not DendroLayout Then str = "Animal" & TMS
            For I = 1 To 13
                For jj = 1 To 13

                    If I <> jj Then str = str & FunctionName(I) + "_" + FunctionName(jj) + TMS

                Next
            Next
            y = InStrRev(str, TMS)
            If y > 1 Then str = Mid(str, 1, y - 1)
            str = str & vbCrLf
        End If
        If meansOnly Then

            For jj = 1 To 15

                str = FunctionName(jj) + TMS
            Next
            jj = InStrRev(str, TMS)
            str = Mid(str, 1, jj - 1) + vbCrLf

        End If
        ' Because this assignment does not append, only this header remains here even if
        ' linearized also built one.
        If normalize = True Then
            str = "Animal" & TMS & "Behav" & TMS
            For jj = 1 To 15
                str = str & FunctionName(jj) & TMS
            Next
            jj = InStrRev(str, TMS)
            str = Mid(str, 1, jj - 1) + vbCrLf

        End If

        For AnimalNum = 1 To MyDarkRed

            ' The tables are re-created for every cage, so each cage starts from zero; with
            ' means_only the sums and counts gather over all cages for the averages.
            ReDim output_data_string_array(16, 16)
            If AnimalNum = 1 Or Not meansOnly Then ReDim Weighted_Average(16, 16) : ReDim Count(16, 16)
            OutputData = ""

            ' Cages not in the bitmask, or whose list comes back empty, add no rows, no digraph
            ' and no DorkLine entry.
            If bitmask(AnimalNum) Then
                ' The lowercased option string is passed on, so MakeEthoscanList sees the same
                ' options in lower case.
                OutputData = MakeEthoscanList(AnimalNum, zargz, True)
            End If

            If OutputData <> "" Then

                data_segment = Split(OutputData, vbCrLf)
                DorkLine = DorkLine + 1
                ReDim Slnges(0 To ALVAREL.Samples)
                ReDim MergeSegmentL(0 To ALVAREL.Samples)

                ' Each pass takes one "from" behaviour and counts which behaviour appears on the
                ' line right after each of its occurrences.
                For behav_num = 1 To 14
                    count_efoda = 0
                    count_tfoda = 0
                    count_dwatra = 0
                    count_twatra = 0
                    count_wheel = 0
                    count_ihome = 0
                    count_thome = 0
                    count_llnge = 0
                    count_slnge = 0
                    count_efodb = 0
                    count_tfodb = 0
                    count_dwatrb = 0
                    count_twatrb = 0
                    count_total = 0

                    I = 0
                    Do
                        I = I + 1
                        If Not (I < UBound(data_segment)) Then Exit Do
                        aa = Trim(data_segment(I))
                        If aa <> "" Then
                            fields = Split(aa, TMS)
                            ' The behaviour column is the first field that is non-blank, not
                            ' numeric and has no "/" or ":", which passes over dates, times and
                            ' numbers. If no field qualifies, column 5 is used.
                            column_num = 5
                            For II = 0 To UBound(fields)
                                If Not IsNumeric(fields(II)) And InStr(fields(II), "/") < 1 And InStr(fields(II), ":") < 1 And Trim(fields(II)) <> "" Then
                                    column_num = II
                                    Exit For
                                End If
                            Next
                            ' The current line is matched only by behaviour name. The following
                            ' line, read at the same column, may hold either the name or the
                            ' numeric code.
                            If LCase(fields(column_num)) = FunctionName(behav_num) Then
                                aa = Trim(data_segment(I + 1))
                                If aa <> "" Then
                                    fields = Split(aa, TMS)
                                    Select Case LCase(fields(column_num))
                                        Case "efoda", "1"
                                            count_total += 1
                                            count_efoda += 1
                                            ' totalBehaviorsCount is never reset, so it keeps
                                            ' counting over every cage processed so far.
                                            totalBehaviorsCount += 1
                                        Case "tfoda", "2"
                                            count_tfoda += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "dwatra", "3"
                                            count_dwatra += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "twatra", "4"
                                            count_twatra += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "wheel", "5"
                                            count_wheel += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "ihome", "6"
                                            count_ihome += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "thome", "7"
                                            count_thome += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "llnge", "8"
                                            count_llnge += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "slnge", "9"
                                            count_slnge += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "efodb", "10"
                                            count_total += 1
                                            count_efodb += 1
                                            totalBehaviorsCount += 1
                                        Case "tfodb", "11"
                                            count_tfodb += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "dwatrb", "12"
                                            count_dwatrb += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                        Case "twatrb", "13"
                                            count_twatrb += 1
                                            count_total += 1
                                            totalBehaviorsCount += 1
                                    End Select
                                End If
                            End If
                        End If
                    Loop

                    ' A behaviour that never had a follower leaves its row as empty strings, which
                    ' are written as "0" later.
                    If count_total > 0 Then
                        ' Each cell is the share of followers, in percent. For example, if efoda
                        ' is followed 8 times, 2 by tfoda and 6 by dwatra, the cells are "25.00"
                        ' and "75.00"; the format pads 5 to "05.00".
                        output_data_string_array(behav_num, const_EF_o_s_FODA) = Format(count_efoda / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_ET_o_s_FODA) = Format(count_tfoda / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_D_O_s_watrA) = Format(count_dwatra / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_T_O_s_watrA) = Format(count_twatra / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_WHEEL) = Format(count_wheel / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_I_home) = Format(count_ihome / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_T_home) = Format(count_thome / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_LLNGE) = Format(count_llnge / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_SLNGE) = Format(count_slnge / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_EF_o_s_FODb) = Format(count_efodb / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_ET_o_s_FODb) = Format(count_tfodb / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_D_O_s_watrB) = Format(count_dwatrb / count_total * 100, "00.00")
                        output_data_string_array(behav_num, const_T_O_s_watrB) = Format(count_twatrb / count_total * 100, "00.00")
                        ' Raw percentages are summed, and Count records how many cages added to
                        ' each cell. With means_only the tables persist across cages, so dividing
                        ' later gives the mean over the cages that showed that behaviour.
                        Weighted_Average(behav_num, const_EF_o_s_FODA) = Weighted_Average(behav_num, const_EF_o_s_FODA) + count_efoda / count_total * 100
                        Weighted_Average(behav_num, const_ET_o_s_FODA) = Weighted_Average(behav_num, const_ET_o_s_FODA) + count_tfoda / count_total * 100
                        Weighted_Average(behav_num, const_D_O_s_watrA) = Weighted_Average(behav_num, const_D_O_s_watrA) + count_dwatra / count_total * 100
                        Weighted_Average(behav_num, const_T_O_s_watrA) = Weighted_Average(behav_num, const_T_O_s_watrA) + count_twatra / count_total * 100
                        Weighted_Average(behav_num, const_WHEEL) = Weighted_Average(behav_num, const_WHEEL) + count_wheel / count_total * 100
                        Weighted_Average(behav_num, const_I_home) = Weighted_Average(behav_num, const_I_home) + count_ihome / count_total * 100
                        Weighted_Average(behav_num, const_T_home) = Weighted_Average(behav_num, const_T_home) + count_thome / count_total * 100
                        Weighted_Average(behav_num, const_LLNGE) = Weighted_Average(behav_num, const_LLNGE) + count_llnge / count_total * 100
                        Weighted_Average(behav_num, const_SLNGE) = Weighted_Average(behav_num, const_SLNGE) + count_slnge / count_total * 100
                        Weighted_Average(behav_num, const_EF_o_s_FODb) = Weighted_Average(behav_num, const_EF_o_s_FODb) + count_efodb / count_total * 100
                        Weighted_Average(behav_num, const_ET_o_s_FODb) = Weighted_Average(behav_num, const_ET_o_s_FODb) + count_tfodb / count_total * 100
                        Weighted_Average(behav_num, const_D_O_s_watrB) = Weighted_Average(behav_num, const_D_O_s_watrB) + count_dwatrb / count_total * 100
                        Weighted_Average(behav_num, const_T_O_s_watrB) = Weighted_Average(behav_num, const_T_O_s_watrB) + count_twatrb / count_total * 100
                        Count(behav_num, const_EF_o_s_FODA) += 1
                        Count(behav_num, const_ET_o_s_FODA) += 1
                        Count(behav_num, const_D_O_s_watrA) += 1
                        Count(behav_num, const_T_O_s_watrA) += 1
                        Count(behav_num, const_WHEEL) += 1
                        Count(behav_num, const_I_home) += 1
                        Count(behav_num, const_T_home) += 1
                        Count(behav_num, const_LLNGE) += 1
                        Count(behav_num, const_SLNGE) += 1
                        Count(behav_num, const_EF_o_s_FODb) += 1
                        Count(behav_num, const_ET_o_s_FODb) += 1
                        Count(behav_num, const_D_O_s_watrB) += 1
                        Count(behav_num, const_T_O_s_watrB) += 1
                    End If
                Next

                ' Because the total carries over from earlier cages, a later cage with no
                ' transitions can still write rows here, with all cells "0".
                If totalBehaviorsCount > 0 Then

                    'Write out percentages by FODAs, FODBs, watrA's and watrB's.

                    If linearized Then
                        If Not DendroLayout Then str = str + Format(AnimalNum, "") + TMS

                        For I = 1 To 13
                            For jj = 1 To 13

                                If I <> jj Then
                                    If output_data_string_array(jj, I) = "" Then output_data_string_array(jj, I) = "0"
                                    str = str + output_data_string_array(jj, I) + TMS
                                End If
                            Next
                        Next
                        y = InStrRev(str, TMS)
                        If y > 1 Then str = Mid(str, 1, y - 1)
                        str = str & vbCrLf
                    End If
                    If normalize Then

                        ' One line per "from" behaviour, made of the cage number, the behaviour
                        ' name or its numeric code, and then the percentages.
                        For jj = 1 To 13
                            str = str + Format(AnimalNum, "") + TMS
                            If NumericColumns Then
                                str = str + Format(jj, "") + TMS
                            Else
                                str = str + FunctionName(jj) + TMS
                            End If
                            For I = 1 To 13
                                If output_data_string_array(jj, I) = "" Then output_data_string_array(jj, I) = "0"
                                str = str + output_data_string_array(jj, I) + TMS
                            Next
                            If output_data_string_array(jj, 13) = "" Then output_data_string_array(jj, 13) = "0"
                            str = str + output_data_string_array(jj, 13) + TMS
                            ' The "sum:100%" tag marks rows whose cells add to 100 up to rounding;
                            ' a row for a behaviour with no follower is all zeros.
                            str = str + "sum:100%" & vbCrLf

                        Next

                    End If

                End If

                If opt_draw_ethoscan = True Then

                    ' From here OutputData is reused for DOT text, since the ethoscan list for
                    ' this cage has already been fully scanned.
                    OutputData = ""
                    OutputData = OutputData & "digraph " & Chr(34) & "Animal_" & Format(AnimalNum, "") & Chr(34) & " {" & vbCrLf
                    ' Only the first nine behaviours are declared as nodes; the others appear in
                    ' the graph only through the edges that name them.
                    For I = 1 To 9
                        OutputData = OutputData + FunctionName(I) & ";" & vbCrLf
                    Next

                    For jj = 1 To 13
                        For I = 1 To 13
                            ' Without means_only this holds just this cage's percentages. With
                            ' means_only it holds the sums built up so far, not yet divided.
                            If Weighted_Average(jj, I) > minpercent Then
                                OutputData = OutputData & FunctionName(jj) & " -> " &
                                    FunctionName(I) & "  [key=0, Label = " & Format(Weighted_Average(jj, I), "#0.0") &
                                    ", weight=" & Format(Weighted_Average(jj, I), "#0.00")
                                ' The pen width is the percentage divided by 10, with a floor of
                                ' 0.25. For example, 42.5 gives 4.25, while 1.8 gives 0.18, which
                                ' is raised to 0.25.
                                PW = Weighted_Average(jj, I) / 10
                                If PW < 0.25 Then PW = 0.25
                                OutputData = OutputData & ", penwidth = " & Format(PW, "#0.00") & ", color = "
                                ' The edge color depends on the target behaviour, so all arrows
                                ' into the same behaviour share one color.
                                Select Case FunctionName(I)
                                    Case "efoda" : OutputData = OutputData & "brown4"
                                    Case "tfoda" : OutputData = OutputData & "chocolate"
                                    Case "dwatra" : OutputData = OutputData & "blue"
                                    Case "twatra" : OutputData = OutputData & "deepskyblue2"
                                    Case "wheel" : OutputData = OutputData & "red"
                                    Case "ihome" : OutputData = OutputData & "green"
                                    Case "thome" : OutputData = OutputData & "greenyellow"
                                    Case "llnge" : OutputData = OutputData & "darkviolet"
                                    Case "slnge" : OutputData = OutputData & "darkorchid1"
                                    Case "efodb" : OutputData = OutputData & "gray20"
                                    Case "tfodb" : OutputData = OutputData & "gray50"
                                    Case "dwatrb" : OutputData = OutputData & "yellow"
                                    Case "twatrb" : OutputData = OutputData & "orange"
                                    Case Else : OutputData = OutputData & "black"
                                End Select

                                OutputData = OutputData & "];" & vbCrLf
                            End If
                        Next
                    Next
                    OutputData = OutputData & "}" & vbCrLf
                    DorkList(DorkLine) = OutputData
                End If
            End If
        Next

        'Combine all the digraph files if requested.
        If (linearized Or normalize) And opt_draw_ethoscan Then
            str = str & vbCrLf & vbCrLf & ".dot format (For Markov chain graphic) shown below." & vbCrLf
            str = str & "Visualizers: http://www.graphviz.org/ or (online) http://rise4fun.com/agl." & vbCrLf
            str = str & "Feel free to edit colors etc. to your liking (see graphviz.org)." & vbCrLf & vbCrLf
            For I = 1 To DorkLine
                str = str & DorkList(I) & vbCrLf
            Next
        End If

        'Write out the averages by function and animal.
        If meansOnly Then
            ' Assigning instead of appending drops any table text built above, so means_only
            ' output contains only the averages and their digraph.
            str = TMS
            For I = 1 To 13
                str = str & FunctionName(I) & TMS
            Next
            str = str & FunctionName(15) & vbCrLf

            For jj = 1 To 13
                For I = 1 To 13
                    ' Dividing by the number of contributing cages gives the mean percentage. For
                    ' example, 20 and 40 from two cages give 60 / 2 = 30. A cell with a count of 0
                    ' stays 0 and prints as "0.00".
                    If Count(jj, I) > 0 Then Weighted_Average(jj, I) = Weighted_Average(jj, I) / Count(jj, I)
                Next
            Next

            For jj = 1 To 13
                tempStr = ""
                If NumericColumns Then
                    tempStr = tempStr & Format(jj, "") + TMS
                Else
                    tempStr = tempStr & FunctionName(jj) & TMS
                End If
                For I = 1 To 13
                    tempStr = tempStr & Format(Weighted_Average(jj, I), "#0.00") & TMS
                Next
                str = str & tempStr & "sum:100%" & vbCrLf
            Next
            If opt_draw_ethoscan Then
                str = str & vbCrLf & vbCrLf & ".dot format (for Markov chain graphic) shown below." & vbCrLf
                str = str & "Visualizers: http://www.graphviz.org/ or (online) http://rise4fun.com/agl." & vbCrLf
                str = str & "Feel free to edit colors etc. to your liking (see graphviz.org)." & vbCrLf & vbCrLf
                OutputData = ""
                ' The combined graph gets an empty quoted name, unlike the per-cage graphs named
                ' "Animal_n".
                OutputData = OutputData & "digraph " & Chr(34) & Chr(34) & " {" & vbCrLf
                For I = 1 To 9
                    OutputData = OutputData & FunctionName(I) & ";" & vbCrLf
                Next

                For jj = 1 To 13
                    For I = 1 To 13
                        If Weighted_Average(jj, I) > minpercent Then
                            OutputData = OutputData & FunctionName(jj) & " -> " &
                                FunctionName(I) & "  [key=0, label=" & Format(Weighted_Average(jj, I), "#0.0") &
                                ", weight=" & Format(Weighted_Average(jj, I), "#0.00")
                            PW = Weighted_Average(jj, I) / 10
                            If PW < 0.25 Then PW = 0.25
                            OutputData = OutputData & ", penwidth=" & Format(PW, "#0.00") & ", color="
                            Select Case FunctionName(I)
                                Case "efoda" : OutputData = OutputData & "brown4"
                                Case "tfoda" : OutputData = OutputData & "chocolate"
                                Case "dwatra" : OutputData = OutputData & "blue"
                                Case "twatra" : OutputData = OutputData & "deepskyblue2"
                                Case "wheel" : OutputData = OutputData & "red"
                                Case "ihome" : OutputData = OutputData & "green"
                                Case "thome" : OutputData = OutputData & "greenyellow"
                                Case "llnge" : OutputData = OutputData & "darkviolet"
                                Case "slnge" : OutputData = OutputData & "darkorchid1"
                                Case "efodb" : OutputData = OutputData & "gray20"
                                Case "tfodb" : OutputData = OutputData & "gray50"
                                Case "dwatrb" : OutputData = OutputData & "yellow"
                                Case "twatrb" : OutputData = OutputData & "orange"
                                Case Else : OutputData = OutputData & "black"
                            End Select

                            OutputData = OutputData & "];" & vbCrLf
                        End If
                    Next
                Next
                OutputData = OutputData & "}" & vbCrLf
                str = str & OutputData
            End If

        End If

        ' Trimming removes the leading tab of the means_only header and any trailing line breaks
        ' before the text is delivered.
        tempStr = Trim(str)

        ' A destination that matches none of these cases delivers nothing, but the function still
        ' returns True.
        Select Case destination
            Case "clipboard"

                Clipboard.Clear()
                ' Without output the clipboard is left empty, as SetText refuses empty text.
                If tempStr <> "" Then Clipboard.SetText(tempStr)

            Case "string"


                ' The result is stored in Macro.MacroString2 for the macro that called this
                ' command to read.
                Macro.MacroString2 = tempStr


            Case "spreadsheet"

                ' The False argument is passed through unchanged to StringToSpreadSheet.
                Call StringToSpreadSheet(tempStr, False)

        End Select


        ' True means parsing succeeded and the output step ran, even when no cage produced rows.
        Return True


    End Function


End Module
