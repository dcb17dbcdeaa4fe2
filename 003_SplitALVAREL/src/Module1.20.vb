Option Explicit On
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization

Partial Public Module Module1

    ' A variable name is being searched. If that name exists in the list of valid
    ' variables, then return a valid variable name string, which is the variable name
    ' that it can look up in the LinearSet structure which holds all such information.
    ' "Varrr" is incremented for each variable which was found, and a variable is assigned
    ' to the spreadsheet variable structure
    Public Function LookupVar(ByVal TheVar As String, ByRef Varrr As Int32) As String

        Dim i As Integer
        Dim FoundVar As Boolean
        Dim FoundPosition As Integer
        Dim C As String
        Dim UVar As String
        Dim SplitCount As Int32
        Dim Splitt() As String
        Dim Lines() As String
        Dim TempLin As Single
        Dim LVar As String


        ' Matching is case-insensitive and ignores surrounding spaces.
        LVar = Trim(LCase(TheVar))

        ' Now...If the first character is an alpha - Check
        ' the names of global variables for a match - if we find a match - proceed and
        ' make relations. If we do not find a match, then abort and return false.

        LookupVar = ""
        Select Case LVar
            Case "or" : Return " " & TheVar & " "
            Case "and" : Return " " & TheVar & " "
            Case "then" : Return " " & TheVar & " "
            Case "else" : Return " " & TheVar & " "
            Case "if" : Return "if"
            ' These map to fixed slots and do not use Varrr.
            Case "row" : Return "var101"
            Case "missing" : Return "var102"
        End Select
        If (IsNumeric(LVar)) Then
            Varrr += 1
            ' Each literal takes a new slot, even when the same number appears twice.
            SpreadSheet.Var(Varrr) = CSng(Val(LVar))
            C = Trim(Str(Varrr))
            ' Str adds a leading space that Trim removes, and the padding gives three digits, so
            ' slot 7 becomes "var007".
            While (Len(C) < 3)
                C = "0" + C
            End While
            Return "var" + C
        End If
        If (LVar = "pi") Then
            TempLin = CSng(Math.PI)
            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin
            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If
        If (LVar = "e") Then
            TempLin = CSng(Math.E)
            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin
            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If

        ' Now for the special recording variables
        If (LVar = "sampling_interval") Then
            TempLin = ALVAREL.SInt
            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin
            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If
        If (LVar = "recording_samples") Then
            TempLin = ALVAREL.Samples
            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin
            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If
        If (LVar = "julian_end_recording") Then
            ' Hours are divided by 24 to give days, so 36 hours gives 1.5.
            TempLin = CSng(HoursSinceNewYear() / 24)
            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin
            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If
        If (LVar = "julian_start_recording") Then
            ' The amount of time elapsed since the end of the recording
            TempLin = CSng((HoursSinceNewYear() - ALVAREL.Samples * ALVAREL.SInt / 3600) / 24)
            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin
            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If


        ' Column titles are checked before user constant names, so a constant that shares a column
        ' title resolves to the column. GetColumnNames resizes the array itself, and with no
        ' titles it leaves an empty array, so both column loops below are skipped.
        ReDim SpreadSheet.ColNames(5)
        GetColumnNames(SpreadSheet.ColNames)
        For i = 0 To UBound(SpreadSheet.ColNames)
            If (LVar = Trim(LCase(SpreadSheet.ColNames(i)))) Then
                FoundVar = True
                Exit For
            End If
        Next i
        If (FoundVar = True) Then
            C = "col" + Format(i, "000")
            Return C
        End If

        FoundVar = False
        ' The test does not use i, and the body runs only when at least one title exists.
        For i = 0 To UBound(SpreadSheet.ColNames)
            If (Len(LVar) > 3) Then
                If (Left(LVar, 3) = "col") Then
                    If (Len(LVar) > 3) Then
                        ' At most three digits are read, so "col12" gives 12. With six titles
                        ' UBound is 5, so col1 to col5 pass and col0 or col6 fall through.
                        TempLin = Val(Mid(LVar, 4, 3))
                        If (TempLin > 0) And (TempLin <= UBound(SpreadSheet.ColNames)) Then
                            FoundVar = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next i
        If (FoundVar = True) Then
            C = "col" + Format(TempLin, "000")
            Return C
        End If

        ' In order to move on to the user variables we must FIRST check the structure.

        ' Else - we have a complex variable expression to compile - proceed.
        ' First check the names of global variables for a match. If we find a match
        ' - proceed and make relations. If we do not find a match, then abort and
        ' return false.
        UVar = Trim(ALVAREL.UserVarNames)

        ReDim Splitt(101)
        If (Len(UVar) > 0) Then
            UVar = UVar & vbCrLf
            ' The limit of 51 keeps at most 51 pieces, and the last piece holds any remaining
            ' lines.
            Lines = Split(UVar, vbCrLf, 51)
            ' Count the number of complete 'funtion lines'
            Dim m, n As Integer
            ' UBound passes back the valueof the upper boundary.
            For i = 0 To UBound(Lines)                                                     ' Loop once for each user equation.
                UVar = Trim(Lines(i))
                ' Only if we did NOT find something blank - the end of the list of equations.
                If (UVar <> "") Then
                    ' We should have recieved a string of "K" = something.
                    ' First, find the "=" sign.
                    m = InStr(UVar, "=")
                    ' m must exceed 2 so that at least one character sits between the "k" and the
                    ' "=", as in "k1=...".
                    If (m > 2) Then
                        ' True - We found a real equation.
                        ' Is the first character a 'k'?
                        If (InStr(LCase(UVar), "k") = 1) Then
                            ' Get the value of the number between the 'k' and the equals sign.
                            n = CInt(Val(Mid(UVar, 2, m - 1)))
                            ' Then - get the name for that user function.
                            If (n > 0) And (n <= 50) And (Len(UVar) > m) Then
                                ' Only indexes 1 to 50 are filled and each name keeps at most 20
                                ' characters. A later line with the same index replaces the
                                ' earlier name.
                                Splitt(n) = Trim(LCase(Mid(UVar, m + 1, 20)))
                            End If
                        End If
                    End If
                End If
            Next i
        End If

        ' Search list of analysis names for match with "LVar"
        ' The actual VALUES are stored in ALVAREL.UserVars
        ' Names and values correspond to the same index.
        FoundVar = False
        ' Names and values in ALVAREL.UserVars share the same index.
        For i = 1 To UBound(Splitt)
            If (LVar = Trim(LCase(Splitt(i)))) Then
                FoundVar = True
                Exit For
            End If
        Next i
        If (FoundVar) Then
            TempLin = ALVAREL.UserVars(i)
            Varrr += 1

            SpreadSheet.Var(Varrr) = TempLin


            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C

        End If

        ' Is the first character a 'k'?
        FoundVar = False
        For i = 1 To UBound(Splitt)
            If (Left(LVar, 1) = "k") Then
                If (Len(LVar) > 1) Then
                    ' Up to three digits are read, so "k7" gives 7, accepted from 1 to 101.
                    TempLin = CInt(Val(Mid(LVar, 2, 3)))
                    If (TempLin > 0) And (TempLin <= UBound(Splitt)) Then
                        FoundVar = True
                        Exit For
                    End If
                End If
            End If
        Next i
        If (FoundVar) Then
            TempLin = ALVAREL.UserVars(CInt(TempLin))

            Varrr += 1
            SpreadSheet.Var(Varrr) = TempLin


            C = Trim(Str(Varrr))
            While (Len(C) < 3)
                C = "0" + C
            End While
            C = "var" + C
            Return C
        End If

        ' An empty result means the word was not recognised, and Varrr is left unchanged.
        Return ""

    End Function

    Public Sub GetColumnNames(ByRef Names() As String)

        Dim i As Int32, UP As Int32
        UP = -1
        Dim Def As String

        ' The loop stops at the first empty title, and ReDim Preserve trims the array to the
        ' titles found.
        ReDim Names(FrmSplitALVAREL.DGV1.ColumnCount)
        For i = 0 To FrmSplitALVAREL.DGV1.ColumnCount - 1
            Def = Spread_GetTitle(i)
            If (Def = "") Then Exit For
            UP += 1
            Names(UP) = Def
        Next i
        ReDim Preserve Names(UP)
        Return
    End Sub

End Module
