' Turns formula text into an indexed form and evaluates one-argument functions, and adds channels
' to the shared ALVAREL record and the zData sample rows. Expression first upper-cases and checks
' a formula. It pads C and K references to three digits and swaps PI, X and XX for fixed tokens.
' It then replaces each numeric literal with a numbered V slot whose value goes into zVars. Once
' the parentheses are gone, eFernct applies function names to those slots and uses Arrange2 to cut
' each name out of the string. Interpret_Create dispatches text commands: it can add one or many
' named channels, fill the active channel with a 0/1 baseline pattern, or hand off to other
' routines, keeping zData, the name arrays and ChannelVars in step with ALVAREL.Channels.
Option Compare Binary
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient

Imports NLog
Imports LibDataAnalysis.Statistics
Imports LibExpeData
Imports LibExpeDataUI.Dialogs_ms
Imports LibExpeDataUI.GeneralUI
Imports LibDataAnalysis.DataManipulation
Imports LibDataAnalysis.BaseMath
Imports LibExpeData.BaseExpe.ChannelsTypes

Imports LibExpeData.GeneralStringFunctions
Imports LibExpeDataUI.Dialogs_Forms
Imports LibExpeData.Pinch
Imports System.Drawing

Partial Public Module Module1


#Region "Expressions"
    ''' <summary>
    ''' Applies at most one occurrence of each supported function, and only when e has no "(" and
    ''' contains at least one of G, O, N, S, A or P (every name here does). For each name found, the
    ''' slot index is read from the three characters after the one that follows the name, the value
    ''' in v is replaced in place, and the name is cut out; "SQRV004" sets v(4) to its square root
    ''' and leaves "V004". OK is only ever set to False here, so the caller must set it first.
    ''' </summary>
    Public Sub eFernct(ByRef e As String, ByRef v() As Single, ByRef OK As Boolean)
        Dim k, m As Integer
        k = InStr(e, "G") + InStr(e, "O") + InStr(e, "N") + InStr(e, "S")
        k = k + InStr(e, "A") + InStr(e, "P")
        If k = 0 Then Exit Sub
        If InStr(e, "(") > 0 Then Exit Sub
        k = InStr(e, "SQR")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            ' A negative argument leaves v(m) unchanged and clears OK; the name is still removed
            ' so it is not found again.
            If v(m) >= 0 Then
                v(m) = Math.Sqrt(v(m))
            Else : OK = False
            End If
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "LN")
        If k > 0 Then
            ' LN has two letters, so the index starts one place earlier than for three-letter
            ' names.
            m = Val(Mid(e, k + 3, 3))
            ' Zero or negative input to LN or LOG clears OK the same way.
            If v(m) > 0 Then
                v(m) = Math.Log(v(m))
            Else : OK = False
            End If
            Arrange2(k, e, 2)
        End If
        k = InStr(e, "EXP")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Math.Exp(v(m))
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "LOG")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            If v(m) > 0 Then
                ' Base-10 logarithm, formed as a ratio of natural logarithms.
                v(m) = Math.Log(v(m)) / Math.Log(10)
            Else
                OK = False
            End If
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "ABS")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Math.Abs(v(m))
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "INT")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Int(v(m))
            Arrange2(k, e, 3)
        End If

        k = InStr(e, "SIN")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Math.Sin(v(m))
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "ASN")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Math.Asin(v(m))
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "RND")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            ' Scales a pseudo-random number in [0, 1) by the argument.
            v(m) = Rnd() * v(m)
            Arrange2(k, e, 3)
        End If
        ' TOS is the name mapped to cosine.
        k = InStr(e, "TOS")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Math.Cos(v(m))
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "TAN")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            v(m) = Math.Tan(v(m))
            Arrange2(k, e, 3)
        End If
        k = InStr(e, "RAD")
        If k > 0 Then
            m = Val(Mid(e, k + 4, 3))
            ' A zero argument clears OK and stays as is; any other value is multiplied by a fixed
            ' factor.
            If v(m) = 0 Then
                OK = False
            Else
                v(m) = v(m) * 0.017453277777777776
            End If
            Arrange2(k, e, 3)
        End If

    End Sub
    ''' <summary>
    ''' Deletes FLen characters starting at 1-based position t; a t of 0 or less leaves e unchanged.
    ''' For t=3, FLen=3, "V1SQRV002" becomes "V1V002".
    ''' </summary>
    Public Sub Arrange2(ByVal t As Integer, ByRef e As String, ByVal FLen As Integer)
        If t > 1 Then
            e = Left(e, t - 1) & Mid(e, t + FLen, Len(e))

        ElseIf t = 1 Then
            e = Mid(e, t + FLen, Len(e))

        End If
    End Sub
    ''' <summary>
    ''' Returns the first X that is not the middle letter of "EXP", or 0 if none; an X at position 1
    ''' is taken as is. For "EXP(X)" the X at 2 is skipped and 5 is returned.
    ''' </summary>
    Private Function FindLoneX(ByVal e As String) As Integer
        Dim p As Integer = InStr(e, "X")
        Do While p > 1 AndAlso Mid(e, p - 1, 3) = "EXP"
            p = InStr(p + 1, e, "X")
        Loop
        Return p
    End Function
    ''' <summary>
    ''' Normalises formula e in place and replaces each numeric literal with Vnnn, storing its value
    ''' in zVars(nnn) from index 1 up. Var returns the literal count. For example, "-2*C5+1.5"
    ''' becomes "V001*C005+V002" with zVars(1)=-2 and zVars(2)=1.5. On any error, e is cleared, the
    ''' last error found goes to ALVAREL.ErrorString, and the function returns False.
    ''' </summary>
    Public Function Expression(ByRef e As String, ByRef Var As Integer, ByRef zVars() As Single) As Boolean
        Dim Number, [Operator], DecimalPoint, zVarStr, znum, m, n As String
        Dim BalL, BalR, a, mlen, tt, pos As Integer
        Dim error_str, t As String
        Dim digit As String
        error_str = ""
        ' Only F(1) to F(nF) hold names; the rest of the array is unused.
        Const nF As Integer = 12
        Dim F(20) As String  'functions
        F(1) = "LOG"
        F(2) = "LN"
        F(3) = "SQR"
        F(4) = "RAD"
        F(5) = "EXP"
        F(6) = "TOS"
        F(7) = "TAN"
        F(8) = "SIN"
        F(9) = "ABS"
        F(10) = "INT"
        F(11) = "RND"
        F(12) = "ASN"
        'Functions: see eFernct
        Number = "0123456789"
        [Operator] = "()^*/+-><="
        DecimalPoint = "."
        ' Letters allowed in names; each run of them is checked below against the function names
        ' and E, C, K, PI, X and XX.
        zVarStr = "ABCDEGIKLMNOPQRSTX"
        znum = Number + [Operator] + zVarStr + DecimalPoint
        m = e
        BalL = 0
        BalR = 0
        n = ""
        ' Upper-cases a to z by subtracting 32 from codes above 96, drops spaces and control
        ' characters, and counts parentheses, so "sqr( c5 )" becomes "SQR(C5)". Only the two
        ' counts are compared, not their order.
        For a = 1 To Len(e)
            mlen = Asc(Mid(e, a, 1))
            If mlen > 96 Then
                mlen = mlen - 32
                n = n & Chr(mlen)
            ElseIf mlen > 32 Then
                n = n & Chr(mlen)
            End If
            If mlen = 40 Then BalL = BalL + 1
            If mlen = 41 Then BalR = BalR + 1
        Next a
        e = n
        If BalL <> BalR Then error_str = "Unbalanced parentheses"
        ' Any character outside znum, V included, marks the formula invalid.
        For a = 1 To Len(e)
            n = Mid(e, a, 1)
            If InStr(znum, n) = 0 Then error_str = "Unrecognized function, variable or channel title!"
        Next a
        ' A function name that appears must be followed directly by "(".
        For a = 1 To nF
            If InStr(e, F(a)) > 0 And InStr(e, F(a) & "(") = 0 Then error_str = "Missing function " & F(a)
        Next a
        tt = 0
        ' Splits e into runs of name letters; a digit or operator ends a run, so "C5" yields the
        ' run "C".
        Do
            n = ""
            Do
                tt = tt + 1
                t = Mid(e, tt, 1)
                pos = InStr(zVarStr, t)
                If pos > 0 Then n = n + t
            Loop Until pos = 0 Or tt > Len(e)
            If tt <= Len(e) And n <> "" Then
                pos = 0
                For a = 1 To nF
                    If n = F(a) Then pos = 1
                Next a
                If n = "E" Or n = "C" Or n = "K" Or n = "PI" Or n = "X" Or n = "XX" Then pos = 1
                If pos = 0 Then error_str = "Unrecognized function, variable or channel title!"
            End If
        Loop Until tt > Len(e)

        ' Each C or K must be followed by a digit; up to three digits are read and left-padded to
        ' three, so "C5+K12" becomes "C005+K012". A C or K with no digit becomes C000 or K000 and
        ' records an error.
        tt = 0
        Do
            Do
                tt = tt + 1
                t = Mid(e, tt, 1)
            Loop Until InStr("CK", t) > 0 Or tt > Len(e)
            ' tt past the end means no further C or K remains.
            If tt > Len(e) Then Exit Do
            pos = InStr(Number, Mid(e, tt + 1, 1))
            If pos = 0 Then error_str = "Function, alias or title not recognized"

            n = ""
            mlen = 0
            For a = tt + 1 To tt + 3
                digit = Mid(e, a, 1)
                If InStr(Number, digit) > 0 Then
                    n += digit
                    mlen = mlen + 1
                Else
                    Exit For
                End If
            Next a

            If Len(n) < 3 Then
                Do Until Len(n) = 3
                    n = "0" & n
                Loop
                ' Scanning resumes after the same C or K and passes over the padded digits, since
                ' they are neither C nor K.
                e = Left(e, tt) & n & Mid(e, tt + mlen + 1, Len(e))
            End If
        Loop

        ' Each pass replaces one PI with 3.14159 while any remain, then one XX with V49, and only
        ' once no XX is left, one lone X with V50. Those two-digit V slots are skipped as indices
        ' by the literal scan below, so they never enter zVars. Var and tt are reset here for that
        ' scan.
        Do
            Var = 0
            tt = 0
            pos = InStr(e, "PI")
            If pos = 1 Then
                e = "3.14159" & Mid(e, pos + 2, Len(e))
            ElseIf pos > 1 Then
                e = Left(e, pos - 1) & "3.14159" & Mid(e, pos + 2, Len(e))
            Else
                ' A lone X is replaced only while no XX remains, and the X inside EXP is skipped,
                ' so the X inside those tokens is not consumed first.
                If InStr(e, "XX") = 0 Then
                    pos = FindLoneX(e)
                Else
                    pos = 0
                End If
                If pos = 1 Then
                    e = "V50" & Mid(e, pos + 1, Len(e))
                ElseIf pos > 1 Then
                    e = Left(e, pos - 1) & "V50" & Mid(e, pos + 1, Len(e))
                Else
                    pos = InStr(e, "XX")
                    If pos = 1 Then
                        e = "V49" & Mid(e, pos + 2, Len(e))
                    ElseIf pos > 1 Then
                        e = Left(e, pos - 1) & "V49" & Mid(e, pos + 2, Len(e))
                    Else
                        Exit Do
                    End If
                End If
            End If
        Loop
        ' Digits right after V, K or C are an index and are skipped. A literal is read as digits,
        ' dots and E, plus a sign right after E, so "1E-3" is read whole and stored as 0.001.
        Do
            tt = tt + 1
            t = Mid(e, tt, 1)
            If InStr("VKC", t) > 0 Then
                Do
                    tt = tt + 1
                    t = Mid(e, tt, 1)
                Loop Until InStr(Number, t) = 0 Or tt > Len(e)
            End If
            If tt <= Len(e) Then
                If InStr(Number + ".", t) > 0 Then
                    Var = Var + 1
                    pos = tt
                    n = ""
2:                  Do
                        n = n & t
                        tt = tt + 1
                        t = Mid(e, tt, 1)
                    Loop Until InStr(Number & "E.", t) < 1 Or tt > Len(e)
                    If (t = "-" Or t = "+") And Mid(e, tt - 1, 1) = "E" Then GoTo 2
                    ' A minus at the very start of e is taken into the literal at position 2.
                    If pos = 2 Then
                        If Mid(e, 1, 1) = "-" Then
                            n = "-" & n
                            pos = 1
                        End If
                    End If
                    ' Elsewhere a minus is absorbed only when the character before it is an
                    ' operator: "2*-3" gives zVars(2) = -3 and e = "V001*V002".
                    If pos > 2 Then
                        If Mid(e, pos - 1, 1) = "-" Then
                            If InStr("+-*/^=><", Mid(e, pos - 2, 1)) > 0 Then
                                n = "-" & n
                                pos = pos - 1
                            End If
                        End If
                    End If
                    t = Format(Var, "000")
                    ' Splices in V plus the three-digit count; zVars must be large enough for
                    ' every literal found.
                    e = Left(e, pos - 1) & "V" & t & Mid(e, tt, Len(e))
                    zVars(Var) = Val(n)
                    ' Restarts from the beginning of the rewritten string; replaced literals are
                    ' now V indices and are skipped.
                    tt = 0
                End If
            End If
        Loop Until tt >= Len(e)
        If error_str <> "" Then
            e = ""
            ALVAREL.ErrorString = error_str
            Expression = False
        Else
            Expression = True
        End If

    End Function
#End Region

    ''' <summary>
    ''' Increments Channels, reallocates zData to that many rows, reassigns the old rows by
    ''' reference, and adds one zero-filled row of Samples values. Names, colours and ChannelVars
    ''' are not touched; Interpret_Create resizes them after the call.
    ''' </summary>
    Public Sub CreateChannel(ByRef zData()() As Single, ByRef ALVAREL As zExpeDataStruct)
        Dim aa()() As Single
        ALVAREL.Channels += 1
        aa = zData
        ReDim zData(ALVAREL.Channels - 1)
        For i As Integer = 0 To Math.Min(aa.Length, zData.Length) - 1
            zData(i) = aa(i)
        Next
        zData(ALVAREL.Channels - 1) = New Single(ALVAREL.Samples - 1) {}

    End Sub

    Public Function Interpret_Create(ByVal a As String) As Boolean
#Region "  Local Calculations  "
        ' Copy of ChannelVars kept because ChannelVars is later reallocated without Preserve,
        ' which clears it.
        Dim VariablesLocales(,) As Single
        Dim ac_str As String
        Dim nc, aa, ncf As Integer

        ac_str = a
        ReDim VariablesLocales(ALVAREL.Channels, 21)
        ncf = ALVAREL.Channels
        Dim is_add_channel As Boolean = False

        ' Tabs and "=" become spaces, and two collapsing passes shrink runs of up to four spaces
        ' to one; the appended space means Split gives at least two items. "create channel=Flow"
        ' yields create, channel, Flow and "".
        a = Replace(a, vbTab, " ")
        a = Replace(a, "=", " ")
        a = Replace(a, "  ", " ")
        a = Replace(a, "  ", " ")
        a = a & " "


        Dim main_array() = Split(a, " ")
        Dim nargs As Integer = UBound(main_array)
        ' Doubling the upper bound leaves room for lookups past the last token, such as
        ' main_array(4) below.
        ReDim Preserve main_array(nargs * 2)

        Dim param As Integer
        Dim play, ischannelfound As Boolean


        play = False
        ischannelfound = False


        param = 1
        ' Token 1 picks the command; token 0 is not examined, and an unknown command returns True
        ' without doing anything.
        Select Case LCase(main_array(1))
            Case "respcage"
                ' Cycle length is token 3, or token 4 when token 3 is the keyword cycle_secs;
                ' anything non-numeric becomes 300.
                If LCase(main_array(3)) = "cycle_secs" Then
                    a = main_array(4)
                Else
                    a = main_array(3)
                End If
                If Not IsNumeric(a) Then a = "300"
                Return Interpret_Create_RespCage(main_array(2), CInt(a))
            Case "channel"
                param = param + 1
                a = main_array(param)

                ' With no name given, the name is "c_" plus the active channel's unit cut to 22
                ' characters, and the new channel copies the active channel's data.
                If a = "" Then
                    a = ALVAREL.Units(ALVAREL.Active)
                    If Len(a) >= 23 Then a = Left(a, 22)
                    a = "c_" & a
                    is_add_channel = True 'means channel is created on the fly -> a bit more to do
                End If
                ' Matching is case-insensitive; an existing name returns True with nothing
                ' changed.
                For n = 0 To ALVAREL.Channels - 1
                    If LCase(ALVAREL.Units(n)) = LCase(a) Then
                        ischannelfound = True
                        Exit For
                    End If
                Next

                If ischannelfound Then Return True
                For n = 0 To ALVAREL.Channels - 1
                    For nc = 0 To 20
                        VariablesLocales(n, nc) = ALVAREL.ChannelVars(n, nc)
                    Next
                Next
                CreateChannel(zData, ALVAREL)
                ' Units, Units2, Instrument and GraphColor get Channels+1 elements, one more than
                ' the channel count.
                ReDim Preserve ALVAREL.Units(ALVAREL.Channels)
                ALVAREL.Units(ALVAREL.Channels - 1) = a
                ReDim Preserve ALVAREL.Units2(ALVAREL.Channels)

                ReDim Preserve ALVAREL.Instrument(ALVAREL.Channels)
                'Pour une raison obscure il y avait une incohérence entre Samples et Active.
                If is_add_channel Then
                    'the new channel starts as a copy of the active channel
                    For aa = 0 To ALVAREL.Samples - 1
                        zData(ALVAREL.Channels - 1)(aa) = zData(ALVAREL.Active)(aa)
                    Next aa
                End If
                ReDim Preserve ALVAREL.GraphColor(ALVAREL.Channels)
                ' ChannelVars is cleared by this ReDim, so the saved values are restored for the
                ' ncf channels that existed before; the new channel's row stays zero.
                ReDim ALVAREL.ChannelVars(ALVAREL.Channels, 21)
                For n = 0 To ncf - 1
                    For nc = 0 To 20
                        ALVAREL.ChannelVars(n, nc) = VariablesLocales(n, nc)
                    Next
                Next
                ' With 10 channels, 1.2*10 - 1 gives 11.
                ALVAREL.MaxChannels = CInt(1.2 * ALVAREL.Channels - 1)
                Return True
            Case "channels"
                Dim cl() As String = New String(1000) {}
                Dim nco As Integer = 0
                a = main_array(2)
                ' With macro_string, names come from Macro.MacroString split on spaces into at
                ' most 1000 parts; an empty macro string returns True at once.
                If InStr(LCase(a), "macro_string") > 0 Then
                    a = Macro.MacroString
                    If a = "" Then Return True
                    Dim tabz As String() = Split(a, " ", 1000)
                    a = ""
                    For n = 0 To UBound(tabz)
                        a += Format(n) & vbTab & tabz(n) & vbCrLf
                    Next
                    ReDim cl(UBound(tabz))
                    For n = 0 To UBound(tabz)
                        a = tabz(n)
                        ' Only names for which GetChannelNumber returns a negative number are
                        ' collected.
                        If GetChannelNumber(a) < 0 Then
                            cl(nco) = a
                            nco += 1
                        End If
                    Next

                Else
                    ' Names are read from token 2 on, stopping at the first empty token, the end
                    ' of the array, or 1000 collected names.
                    ac_str = ""
                    Do
                        param = param + 1
                        If param > UBound(main_array) Then Exit Do

                        a = Trim(main_array(param))

                        If a = "" Then Exit Do
                        If GetChannelNumber(a) < 0 Then
                            cl(nco) = a
                            nco += 1
                            If nco = 1000 Then Exit Do
                        End If

                    Loop
                End If
                ' No new names leaves everything as it was.
                If nco < 1 Then Return True
                Dim zDataD()() As Single
                ' Existing sample rows are copied into zDataD because zData is reallocated below
                ' without Preserve.
                ReDim zDataD(ALVAREL.Channels + nco)
                For n = 0 To ALVAREL.Channels - 1
                    For nc = 0 To 20
                        VariablesLocales(n, nc) = ALVAREL.ChannelVars(n, nc)
                    Next
                Next
                For n = 0 To ALVAREL.Channels - 1
                    ReDim zDataD(n)(ALVAREL.Samples - 1)
                    For x = 0 To ALVAREL.Samples - 1
                        zDataD(n)(x) = zData(n)(x)
                    Next
                Next
                ' Here the name arrays get exactly Channels+nco elements: for 3 channels and 2 new
                ' names they run 0 to 4, and cl(0), cl(1) go to indices 3 and 4.
                ReDim Preserve ALVAREL.Units2(ALVAREL.Channels + nco - 1)

                ReDim Preserve ALVAREL.Instrument(ALVAREL.Channels + nco - 1)

                ReDim Preserve ALVAREL.Units(ALVAREL.Channels + nco - 1)

                For n = ALVAREL.Channels To ALVAREL.Channels + nco - 1 : ALVAREL.Units(n) = cl(n - ALVAREL.Channels) : Next

                ALVAREL.Channels += nco

                ' Every row is reallocated as zeros; old data is copied back for the first
                ' Channels-nco rows only, so the new rows stay zero.
                ReDim zData(ALVAREL.Channels - 1)
                For x = 0 To ALVAREL.Channels - 1
                    ReDim zData(x)(ALVAREL.Samples - 1)
                Next

                For n = 0 To ALVAREL.Channels - nco - 1
                    For x = 0 To ALVAREL.Samples - 1
                        zData(n)(x) = zDataD(n)(x)
                    Next x
                Next n
                For n = 0 To ALVAREL.Channels - 1 : zDataD(n) = Nothing : Next n
                zDataD = Nothing

                ReDim Preserve ALVAREL.GraphColor(ALVAREL.Channels)


                ReDim ALVAREL.ChannelVars(ALVAREL.Channels, 21)
                For n = 0 To ncf - 1
                    For nc = 0 To 20
                        ALVAREL.ChannelVars(n, nc) = VariablesLocales(n, nc)
                    Next
                Next
                ALVAREL.MaxChannels = CInt(1.2 * ALVAREL.Channels - 1)
                Return True

            Case "interpolated_channel"
                ' Passes the original command text, before tabs, "=" and spaces were normalised.
                Return Interpret_Create_Interpolated(ac_str)

            Case "baseline_channel"
                Dim interval As Integer = -1
                Dim duration As Integer = -1

                ' Both values are read from the original text; either one below 1 returns False
                ' before any data changes.
                interval = GetStringParameterInteger(ac_str, "interval")
                duration = GetStringParameterInteger(ac_str, "duration")
                If interval < 1 Or duration < 1 Then Return False
                ' Snapshot taken before the active channel is overwritten.
                MakeUndo()
                'reset the channel at first
                For x = 0 To ALVAREL.Samples - 1
                    zData(ALVAREL.Active)(x) = 1
                Next x
                ' At each index that is a multiple of interval, other than the last sample,
                ' duration samples are set to 0, clipped at the end. With 10 samples, interval 4
                ' and duration 2 the channel becomes 0,0,1,1,0,0,1,1,0,0.
                For x = 0 To ALVAREL.Samples - 1
                    If x Mod interval = 0 And x < ALVAREL.Samples - 1 Then
                        For v = 1 To duration
                            If x + v - 1 < ALVAREL.Samples Then
                                zData(ALVAREL.Active)(x + v - 1) = 0
                            End If
                        Next
                    End If

                Next x

                Return True
        End Select
        Return True

#End Region

    End Function

End Module
