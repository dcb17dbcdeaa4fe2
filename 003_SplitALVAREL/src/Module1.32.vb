' Interprets text commands that save the loaded ALVAREL data under a derived file name and that
' edit its marker list. Both command functions clean up the text the same way and split it into
' space-separated tokens. Both read a sample range either from the cursor selection or from "from"
' and "to" parameters. Markers live in the shared Markers array as integers that pack a sample
' index below 1,000,000 with a code times 1,000,000, and ALVAREL.Markers holds the count. Store
' and restore copy that list to and from StoredMarkers, and a save sets ALVAREL.FileName and
' PathName before calling the form's whole-file writer.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO

Partial Module Module1

    ''' <summary>
    ''' Returns True only when the whole file was written. An "excel" command returns whatever
    ''' ExitExcelAndSave returns, and every other outcome returns False.
    ''' </summary>
    Public Function Interpret_Save(a As String) As Boolean

        Interpret_Save = True

        ' Tabs become spaces and " = " collapses, so "suffix = _b" reads as the two tokens suffix
        ' and _b. A single pass of the double-space replace only halves longer runs, so four
        ' spaces still leave two.
        a = Replace(a, ChrW(9), " ")
        a = Replace(a, " = ", " ")
        a = Replace(a, "  ", " ")

        Dim BI() As String = Split(a, " ")
        Dim n As Integer = UBound(BI)
        ' Doubling the upper bound pads the token array with unset slots, so an option word in the
        ' last position can still read BI(Counter + 1).
        ReDim Preserve BI(0 To n * 2)

        ' Any mention of excel anywhere in the command, even inside a path, hands the whole save
        ' to ExitExcelAndSave.
        If InStr(LCase(a), "excel") > 0 Then
            Return ExitExcelAndSave("")
        End If

        Dim zFrom As Integer = -1
        Dim zTo As Integer = -1

        ' " selected" needs a leading space and an active cursor selection. Otherwise the range
        ' comes from the from/to parameters, and a negative start or an end outside the data is
        ' clamped to the full range.
        If InStr(LCase(a), " selected") > 0 And zCursor.Selected Then
            zFrom = zCursor.FromSample
            zTo = zCursor.ToSample
        Else
            zFrom = GetStringParameterInteger(a, "from")
            zTo = GetStringParameterInteger(a, "to")
        End If

        If (zFrom < 0) Then zFrom = 0
        If (zTo < 0 Or zTo >= ALVAREL.Samples) Then zTo = ALVAREL.Samples - 1

        Dim mySuffix As String = ""
        Dim myPrefix As String = ""
        Dim myExtension As String = ""
        Dim myExtToRoot As Boolean = False
        Dim myFileName As String = ""

        Dim myDelimiter As String = ALVAREL.Delimiter
        If (myDelimiter = "" Or myDelimiter = " ") Then myDelimiter = ","

        Dim myOutputALVAREL As Boolean = True
        Dim myAverage As Boolean = False
        zFrom = 0
        Dim myPath As String = ALVAREL.PathName
        Dim SkipEvery As Integer = 1
        Dim myStripSuffix As Boolean = False
        Dim myRevertToInputFilename As Boolean = False
        Dim myInputFileName As String = ALVAREL.FileName
        Dim myInputPathName As String = ALVAREL.PathName
        Dim myInputName As String = ALVAREL.Name


        ' Parsing starts at token 1 and leaves token 0 unread. Options that take a value advance
        ' Counter past that value.
        For Counter = 1 To n
            Select Case LCase(BI(Counter))
                Case "skip", "skip_every"
                    SkipEvery = Val(BI(Counter + 1))
                    Counter = Counter + 1
                Case "suffix"
                    mySuffix = BI(Counter + 1)
                    Counter = Counter + 1
                Case "revert", "revert_name"
                    myRevertToInputFilename = True
                Case "strip_suffix"
                    myStripSuffix = True
                Case "filename", "name"
                    myFileName = BI(Counter + 1)
                    Counter = Counter + 1
                Case "prefix"
                    myPrefix = BI(Counter + 1)
                    Counter = Counter + 1
                Case "extension", "ext"
                    myExtension = BI(Counter + 1)
                    Counter = Counter + 1
                    ' A leading dot is dropped, so ".csv" and "csv" give the same extension, but a
                    ' lone "." is kept.
                    If (Left(myExtension, 1) = "." And Len(myExtension) > 1) Then myExtension = Mid(myExtension, 2, Len(myExtension) - 1)
                Case "delimiter", "delimit", "del"
                    a = BI(Counter + 1)
                    ' Only a tab or a comma replaces the delimiter. A value such as ";" is
                    ' ignored, and the ALVAREL.Delimiter default stays in place (a comma when that
                    ' default is blank or a space).
                    If (InStr(ChrW(9) & ",", a) > 0) Then myDelimiter = a
                    Counter = Counter + 1
                Case "ascii", "text"
                    myOutputALVAREL = False
                Case "alvarel"
                    myOutputALVAREL = True
                Case "average", "avg"
                    myAverage = True
                Case "ext_to_root", "extension_to_root"
                    myExtToRoot = True
                Case "path"
                    myPath = BI(Counter + 1)
                    Counter = Counter + 1
                    ' The path swallows every remaining token, padding included. A folder name may
                    ' therefore contain spaces, but any option written after path becomes part of
                    ' the path. Trim drops the trailing spaces left by the empty padding slots.
                    While Counter + 1 < UBound(BI)
                        Counter = Counter + 1
                        myPath = myPath & " " & BI(Counter)
                    End While
                    myPath = Trim(myPath)
            End Select
        Next Counter

        If SkipEvery < 1 Then Return False

        ' A trailing backslash is added before the existence check, and the folder must already
        ' exist because nothing is created.
        If Right(myPath, 1) <> "\" Then myPath = myPath & "\"
        If Not Directory.Exists(myPath) Then Return False


        If (myFileName = "") Then myFileName = ALVAREL.FileName

        ' With ext_to_root, the first dot becomes an underscore and up to ten characters after it
        ' are kept. For example, "run.dat" becomes "run_dat" and "a.b.txt" becomes "a_b.txt". A
        ' name whose only dot is its first character is left alone.
        If (myExtToRoot) Then
            If InStrRev(myFileName, ".") > 1 Then
                a = Left(myFileName, InStr(myFileName, ".") - 1)
                If InStr(myFileName, ".") < Len(myFileName) Then
                    BI(0) = Trim(Mid(myFileName, InStr(myFileName, ".") + 1, 10))
                Else
                    BI(0) = ""
                End If
                myFileName = a & "_" & BI(0)
            End If
        End If

        ' The prefix is applied after the root step and before the extension step, so it becomes
        ' part of the root.
        If myPrefix <> "" Then myFileName = myPrefix & myFileName

        ' An extension after the last dot is replaced, and a name with no dot gains one. For
        ' example, with ext csv, "run.dat" becomes "run.csv" and "run_dat" becomes "run_dat.csv".
        ' A name whose only dot is its first character matches neither test.
        If (myExtension <> "" And InStrRev(myFileName, ".") > 1) Then
            myFileName = Left(myFileName, InStrRev(myFileName, ".") - 1)
            myFileName = myFileName & "." & myExtension
        End If

        If (myExtension <> "" And InStrRev(myFileName, ".") < 1) Then
            myFileName = myFileName & "." & myExtension
        End If

        If (mySuffix <> "") Then

            ' strip_suffix is only considered when a suffix is given. For "run_01.csv", the last
            ' underscore is at 4 and the dot at 7 lies within the last six characters. So ".csv"
            ' is held aside (the dot plus at most four characters), the name is cut to "run", and
            ' it is rebuilt as "run.csv". When the dot is further from the end, nothing is held
            ' aside and everything from the underscore on is dropped.
            If (myStripSuffix) Then

                n = InStrRev(myFileName, "_")
                If (n > 1) Then
                    BI(0) = ""
                    Dim myIn As Integer = InStrRev(myFileName, ".")
                    If myIn >= Len(myFileName) - 5 And myIn > 2 Then
                        BI(0) = Mid(myFileName, myIn, 5)
                        myFileName = Mid(myFileName, 1, myIn - 1)
                    End If
                    myFileName = Mid(myFileName, 1, n - 1)
                    myFileName = myFileName & BI(0)
                End If
            End If


            ' The suffix goes before an extension of at most four characters, and otherwise at the
            ' very end. For "run.csv" with suffix "_b", the dot is at 4, which is neither below 2
            ' nor below 7 - 4, so the result is "run_b.csv". A dotless "run" becomes "run_b".
            n = InStrRev(myFileName, ".")
            If n < 2 Or n < Len(myFileName) - 4 Then
                myFileName = myFileName & mySuffix
            Else
                a = Left(myFileName, n - 1)
                If n < Len(myFileName) Then
                    BI(0) = Trim(Mid(myFileName, n + 1, 10))
                Else
                    BI(0) = ""
                End If
                myFileName = a & mySuffix & "." & BI(0)
            End If
        End If

        ' Interpret_Save is still True here, so only ALVAREL output reaches the write. The ascii/text
        ' option returns False.
        If myOutputALVAREL <> Interpret_Save Then

        Else

            ' With zFrom already 0, this test passes when zTo reaches the last sample and no
            ' skipping was asked. The new name and folder go into ALVAREL before the writer is
            ' called, which takes no arguments.
            If zFrom = 0 And zTo = ALVAREL.Samples - 1 And SkipEvery = 1 Then
                ALVAREL.FileName = myFileName
                ALVAREL.PathName = myPath
                FrmSplitALVAREL.ALVAREL_Write_Entire_Datafile()
                ' The loaded file gets back its own name, folder and full name after the write.
                If (myRevertToInputFilename) Then ALVAREL.FileName = myInputFileName : ALVAREL.PathName = myInputPathName : ALVAREL.Name = myInputName
                Return True
            End If

        End If

        ' Reached for ascii output, a partial range or a skip step above 1.
        Return False

    End Function
    ''' <summary>
    ''' BI(1) is either a whole-list command (store, restore, create_from_channel, write_to_channel)
    ''' or a one-letter marker name, in which case BI(2) names the action. False comes only from an
    ''' unknown action or a swap target that is not one character.
    ''' </summary>
    Public Function Interpret_Markers(InputString As String) As Boolean

        InputString = Replace(InputString, ChrW(9), " ")
        InputString = Replace(InputString, " = ", " ")
        InputString = Replace(InputString, "  ", " ")
        Dim BI = Split(InputString, " ")
        Dim n As Integer = UBound(BI)
        ReDim Preserve BI(0 To n * 2)

        Dim Value As Integer
        Dim zFrom As Integer = -1
        Dim zTo As Integer = -1

        If InStr(LCase(InputString), " selected") > 0 And zCursor.Selected Then
            zFrom = zCursor.FromSample
            zTo = zCursor.ToSample
        Else
            zFrom = GetStringParameterInteger(InputString, "from")
            zTo = GetStringParameterInteger(InputString, "to")
        End If

        If (zFrom < 0) Then zFrom = 0
        If (zTo < 0 Or zTo >= ALVAREL.Samples) Then zTo = ALVAREL.Samples - 1

        Dim MarkerName As String = LCase(BI(1))
        Dim a As String = ""

        Select Case MarkerName

            Case "store"
                Interpret_Store_Markers()
                Return True

            Case "restore"
                Interpret_Restore_Markers()
                Return True


            Case "create_from_channel"
                Dim V As Integer
                ' Each new marker packs its sample and code as S + 1,000,000 × V, so a channel
                ' value 3 at sample 250 gives 3000250. Only values from 0 up to below MyDarkRed
                ' count, and NewMarkers is filled from index 1.
                Dim NewMarkers(0 To ALVAREL.Samples + 20) As Integer

                n = 0
                For S As Integer = 0 To ALVAREL.Samples - 1
                    V = zData(ALVAREL.Active)(S)
                    If V >= 0 And V < MyDarkRed Then
                        n += 1
                        NewMarkers(n) = S + 1000000 * V
                    End If
                Next S
                If n > 0 Then
                    ALVAREL.Markers = ALVAREL.Markers + n
                    ReDim Preserve Markers(0 To ALVAREL.Markers + n + 20)
                    ' The new markers land after the existing ones, at the old count through new
                    ' count - 1, reading NewMarkers(1) to NewMarkers(n). Sorting then restores the
                    ' order.
                    For S As Integer = ALVAREL.Markers - n To ALVAREL.Markers - 1
                        Markers(S) = NewMarkers(S - ALVAREL.Markers + n + 1)
                    Next S
                    MarkerSort()
                End If

                Return True

            Case "write_to_channel"
                ' The channel is cleared to -1, and then each marker writes its code at its
                ' sample, the reverse of create_from_channel. When two markers share a sample, the
                ' later one in the array wins.
                For S As Integer = 0 To ALVAREL.Samples - 1
                    zData(ALVAREL.Active)(S) = -1
                Next S
                Dim yy As Integer
                For n = 0 To ALVAREL.Markers - 1
                    yy = Markers(n) \ 1000000
                    Value = Markers(n) Mod 1000000
                    zData(ALVAREL.Active)(Value) = yy
                Next
                Return True


            Case Else
                Select Case BI(2)
                    Case "shift", "move"
                        a = BI(3) & " "

                        ' A numeric third token (non-zero, or literally 0) is the shift itself.
                        ' Otherwise "left N" negates N and "right N" keeps it, and any other word
                        ' leaves Value at 0.
                        If Val(a) <> 0 Or a = "0 " Then
                            Value = GetValue(a, 0)
                        Else
                            Select Case a
                                Case "left "
                                    a = BI(4) & " "
                                    Value = -GetValue(a, 0)
                                Case "right "
                                    a = BI(4) & " "
                                    Value = GetValue(a, 0)
                            End Select
                        End If
                    Case "create"
                        a = BI(4) & " "
                        ' Create reads the position from the fifth token. A positive number is
                        ' clamped into the data, and a word starting with "sta" or "end" takes the
                        ' range start or end. Anything else, including a negative number, leaves
                        ' Value at 0.
                        If (Val(a) > 0 Or a = "0 ") Then
                            Value = GetValue(a, 0)
                            If Value < 0 Then Value = 0
                            If Value >= ALVAREL.Samples Then Value = ALVAREL.Samples - 1
                        Else
                            If Left(a, 3) = "sta" Then Value = zFrom
                            If Left(a, 3) = "end" Then Value = zTo
                        End If
                    Case "swap", "swop", "exchange"
                        a = BI(3)
                        If Len(a) <> 1 Then Return False

                    Case Else
                        Return False

                End Select

                Select Case BI(2)
                    Case "shift", "move"
                        ' Every slot up to UBound is checked, spare ones included. Codes below 27
                        ' are letter numbers (1 is "a"), and larger codes are character codes that
                        ' get lower-cased, so code 1 and code 65 both match marker a. A shifted
                        ' marker is clamped into the data and stored again with the lower-case
                        ' character code of the name, so code 1 becomes 97.
                        For i = 0 To UBound(Markers)
                            Dim x As Integer = Markers(i) \ 1000000
                            If x < 27 Then x = 96 + x
                            Dim MarkerLetter As String = LCase(Chr(x))
                            If (MarkerLetter = MarkerName) Then
                                Dim s As Integer = Markers(i) Mod 1000000
                                s = s + Value

                                If s < 0 Then s = 0
                                If s >= ALVAREL.Samples Then s = ALVAREL.Samples - 1
                                Markers(i) = s + Asc(MarkerName) * 1000000
                            End If
                        Next i

                    Case "create"
                        ' A new marker is appended after the last one, coded with the first
                        ' character of the lower-cased name. The array keeps ten spare slots past
                        ' the count.
                        ALVAREL.Markers = ALVAREL.Markers + 1
                        ReDim Preserve Markers(0 To ALVAREL.Markers + 10)
                        Markers(ALVAREL.Markers - 1) = Value + 1000000 * Asc(MarkerName)
                    Case "swap", "swop", "exchange"
                        Dim xx As String
                        ' Matching markers keep their sample and take the character code of the
                        ' target exactly as typed. An upper-case target therefore stores an
                        ' upper-case code, which later still matches its lower-case name.
                        For i = 0 To UBound(Markers)
                            Dim x As Integer = Markers(i) \ 1000000
                            If x < 27 Then x = 96 + x
                            xx = LCase(Chr(x))
                            If xx = MarkerName Then
                                Dim s As Integer = Markers(i) Mod 1000000
                                Markers(i) = s + Asc(a) * 1000000
                            End If
                        Next i


                End Select


                Return True

        End Select

    End Function

    ''' <summary>
    ''' Saves a copy of the current markers for a later restore, in an array one slot longer than
    ''' the count. With no markers, the previous copy and its count are left untouched.
    ''' </summary>
    Public Sub Interpret_Store_Markers()

        If ALVAREL.Markers < 1 Then Exit Sub
        ALVAREL.StoredMarkers = ALVAREL.Markers
        ReDim StoredMarkers(0 To ALVAREL.StoredMarkers)
        For i = 0 To ALVAREL.StoredMarkers - 1
            StoredMarkers(i) = Markers(i)
        Next i

    End Sub
    ''' <summary>
    ''' Restores the saved markers once. The stored count is zeroed afterwards, so a second restore
    ''' does nothing until the next store, and the list is sorted again. The target gets spare
    ''' slots, so the whole stored array, one longer than the count, fits.
    ''' </summary>
    Public Sub Interpret_Restore_Markers()

        If ALVAREL.StoredMarkers <= 0 Then Exit Sub
        ALVAREL.Markers = ALVAREL.StoredMarkers
        ReDim Markers(0 To ALVAREL.Markers + 5)
        For i = 0 To UBound(StoredMarkers)
            Markers(i) = StoredMarkers(i)
        Next i
        ALVAREL.StoredMarkers = 0

        MarkerSort()

    End Sub
End Module
