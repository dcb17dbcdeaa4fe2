' Writes reduced copies of the loaded ALVAREL data. Each save builds a Boolean keep-array with one
' slot per channel, chosen by the channel's lowercase unit label, and passes it with a derived
' output name to ALVAREL_Write_Transformed_Datafile_ALVAREL. One menu command keeps channels whose
' labels are a known measurement prefix plus a cage number up to ALVAREL.MaxCage, and saves them
' as name_m.ext. The other splits the data into up to four files, pairing letter suffixes A to D
' with cage groups 1-8, 9-16, 17-24 and 25-32. Every path reads ALVAREL.Channels, Units and
' FileName, so data must already be loaded.
Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    Private Sub SaveTransformedFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveTransformedFileToolStripMenuItem.Click
        Dim ch, ch2, e2 As Integer
        Dim u2, SaveFilter As String
        ' Declared with upper bound Channels, so it has Channels+1 slots; the loop below sets
        ' indexes 0 to Channels-1, and the extra slot keeps its default False.
        Dim chk(ALVAREL.Channels) As Boolean   ' filter array

        ToolStripStatusLabel1.Text = "Preparing to save..."
        ' DoEvents lets the status label repaint before the blocking label scan and write.
        Application.DoEvents()
        SaveFilter = ""
        For ch = 0 To ALVAREL.Channels - 1
            chk(ch) = False
            ' Lowercasing both sides makes the match case-insensitive, but matches are
            ' whole-label: with MaxCage 4, "VO2_3" is kept, while "VO2_5" and "VO2_3x" are not.
            u2 = LCase(ALVAREL.Units(ch))

            For e2 = 1 To ALVAREL.MaxCage
                ' Format(e2, "") yields the bare cage number, so cage 12 gives the compared name
                ' "vo2_12".
                If u2 = LCase("VO2_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("VCO2_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("RQ_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("EE_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("kcal_hr_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("VH2O_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("BodyMass_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("FoodA_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("FoodB_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("FoodC_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("FoodD_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("FoodE_" + Format(e2, "")) Then chk(ch) = True

                If u2 = LCase("Water_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WaterB_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WaterC_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WaterD_" + Format(e2, "")) Then chk(ch) = True


                If u2 = LCase("Access_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("XPos_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("YPos_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("ZPos_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("XBreak_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("YBreak_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("ZBreak_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("PedMeters_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("PedSpeed_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WheelCount_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("Wheel_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WheelMeters_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WheelSpeed_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("WheelState_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("Quiet_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("Active_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("Running_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("Walking_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("EnviroTemp_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("EnviroRH_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("EnviroLight_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("EnviroSound_" + Format(e2, "")) Then chk(ch) = True
                If u2 = LCase("EnviroPIR_" + Format(e2, "")) Then chk(ch) = True

                ' Because these three names sit inside the cage loop, they are matched only when
                ' MaxCage is at least 1.
                If u2 = LCase("RespCage_A") Then chk(ch) = True
                If u2 = LCase("RespCage_B") Then chk(ch) = True
                If u2 = LCase("RespCage_C") Then chk(ch) = True

            Next


            SaveFilter = SaveFilter & ALVAREL.Units(ch) & "  " & Str(chk(ch)) & vbCrLf
        Next
        ToolStripStatusLabel1.Text = "Saving..."
        Application.DoEvents()

        ' The last dot splits the name. At most five characters from the dot on are kept as the
        ' extension. For example, "run.txt" becomes "run_m.txt".
        ch = InStrRev(ALVAREL.FileName, ".")
        ' ch > 1 rejects a leading dot and ch < Len rejects a trailing one. In those cases, or
        ' with no dot (InStrRev gives 0), the suffix goes after the whole name, so "run." becomes
        ' "run._m".
        If ch > 1 And ch < Len(ALVAREL.FileName) Then
            u2 = Mid(ALVAREL.FileName, 1, ch - 1)
            SaveFilter = Mid(ALVAREL.FileName, ch, 5)
        Else
            u2 = ALVAREL.FileName
            SaveFilter = ""
        End If
        u2 = u2 + "_m" + SaveFilter

        ' Passes the keep-array built above and the derived name; SplitFileBySuffix uses the same
        ' writer with its own arrays.
        ALVAREL_Write_Transformed_Datafile_ALVAREL(chk, u2)
        ToolStripStatusLabel1.Text = "Done."
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Writes up to four files in the order A, B, C, D. Each pass clears chk, marks the channels
    ''' for its group, and writes only when some label ends in that group's letter suffix. Labels
    ''' without an underscore go into every file.
    ''' </summary>
    Sub SplitFileBySuffix()
        Dim ch, e2, idx As Integer
        Dim u2, str2, suf2 As String
        Dim chk(ALVAREL.Channels) As Boolean   ' filter array


        str2 = ""

        idx = 0
        ' chk is shared by all four passes, so it is cleared before each one; otherwise a pass
        ' would carry over the previous group's channels.
        For ch = 0 To ALVAREL.Channels - 1
            chk(ch) = False
        Next
        ToolStripStatusLabel1.Text = "Preparing to save A, 1-8..."
        Application.DoEvents()

        For ch = 0 To ALVAREL.Channels - 1
            ' The appended space makes "_a " match only at the end of a label or before an inner
            ' space. InStr > 1 needs a character before the underscore, so a label of just "_a" is
            ' not taken.
            u2 = LCase(ALVAREL.Units(ch)) + " "
            suf2 = "_a "
            ' InStr returns 0 when there is no underscore, so such labels are treated as common to
            ' all groups.
            If InStr(u2, suf2) > 1 Or InStr(u2, "_") < 1 Then chk(ch) = True
        Next

        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "

            For e2 = 1 To 8
                ' The trailing space keeps cage numbers apart: "vo2_12 " contains "_12 " but not
                ' "_1 ", so cage 12 stays out of the 1-8 file.
                suf2 = "_" + Format(e2, "") + " "
                If InStr(u2, suf2) > 1 Then chk(ch) = True
            Next e2

        Next 'ch

        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            ' Only the last four characters are tested, so "rq_a " becomes "q_a ", where "_a " is
            ' at position 2 and counts. idx counts A-suffixed labels only, so number-suffixed
            ' channels alone never cause a write.
            If u2.Length > 4 Then u2 = u2.Substring(u2.Length - 4)
            suf2 = "_a "
            If InStr(u2, suf2) > 1 Then
                idx += 1
            End If
        Next
        ' With no A-suffixed label, the 1-8 file is skipped even when channels for cages 1-8
        ' exist.
        If idx > 0 Then
            ToolStripStatusLabel1.Text = "Saving A, 1-8..."
            Application.DoEvents()

            ch = InStrRev(ALVAREL.FileName, ".")
            If ch > 1 And ch < Len(ALVAREL.FileName) Then
                u2 = Mid(ALVAREL.FileName, 1, ch - 1)
                suf2 = Mid(ALVAREL.FileName, ch, 5)
            Else
                u2 = ALVAREL.FileName
                suf2 = ""
            End If
            ' Uses the same naming as the _m save, so "run.txt" becomes "run_(1-8).txt".
            u2 = u2 + "_(1-8)" + suf2

            ALVAREL_Write_Transformed_Datafile_ALVAREL(chk, u2)
        End If


        ' The B pass repeats the A steps with "_b " and cages 9-16.
        For ch = 0 To ALVAREL.Channels - 1
            chk(ch) = False
        Next
        ToolStripStatusLabel1.Text = "Preparing to save B, 9-16..."
        Application.DoEvents()
        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            suf2 = "_b "
            If InStr(u2, suf2) > 1 Or InStr(u2, "_") < 1 Then chk(ch) = True
        Next

        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "

            For e2 = 9 To 16
                suf2 = "_" + Format(e2, "") + " "
                If InStr(u2, suf2) > 1 Then chk(ch) = True
            Next e2

        Next 'ch

        ' idx must be reset here; otherwise the A count would let the B file be written with no B
        ' label present.
        idx = 0
        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            If u2.Length > 4 Then u2 = u2.Substring(u2.Length - 4)
            suf2 = "_b "
            If InStr(u2, suf2) > 1 Then
                idx += 1
            End If
        Next
        If idx > 0 Then
            ToolStripStatusLabel1.Text = "Saving B, 9-16..."
            Application.DoEvents()

            ch = InStrRev(ALVAREL.FileName, ".")
            If ch > 1 And ch < Len(ALVAREL.FileName) Then
                u2 = Mid(ALVAREL.FileName, 1, ch - 1)
                suf2 = Mid(ALVAREL.FileName, ch, 5)
            Else
                u2 = ALVAREL.FileName
                suf2 = ""
            End If
            u2 = u2 + "_(9-16)" + suf2

            ALVAREL_Write_Transformed_Datafile_ALVAREL(chk, u2)
        End If

        ' The C pass uses "_c " with cages 17-24 and writes name_(17-24).ext.
        For ch = 0 To ALVAREL.Channels - 1
            chk(ch) = False
        Next
        ToolStripStatusLabel1.Text = "Preparing to save C, 17-24..."
        Application.DoEvents()
        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            suf2 = "_c "
            If InStr(u2, suf2) > 1 Or InStr(u2, "_") < 1 Then chk(ch) = True
        Next

        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "

            For e2 = 17 To 24
                suf2 = "_" + Format(e2, "") + " "
                If InStr(u2, suf2) > 1 Then chk(ch) = True
            Next e2

        Next 'ch

        idx = 0
        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            If u2.Length > 4 Then u2 = u2.Substring(u2.Length - 4)
            suf2 = "_c "
            If InStr(u2, suf2) > 1 Then
                idx += 1
            End If
        Next
        If idx > 0 Then
            ToolStripStatusLabel1.Text = "Saving C, 17-24..."
            Application.DoEvents()

            ch = InStrRev(ALVAREL.FileName, ".")
            If ch > 1 And ch < Len(ALVAREL.FileName) Then
                u2 = Mid(ALVAREL.FileName, 1, ch - 1)
                suf2 = Mid(ALVAREL.FileName, ch, 5)
            Else
                u2 = ALVAREL.FileName
                suf2 = ""
            End If
            u2 = u2 + "_(17-24)" + suf2

            ALVAREL_Write_Transformed_Datafile_ALVAREL(chk, u2)
        End If

        ' The D pass uses "_d " with cages 25-32. A label such as "vo2_33" matches no group, so it
        ' goes into none of the four files.
        For ch = 0 To ALVAREL.Channels - 1
            chk(ch) = False
        Next
        ToolStripStatusLabel1.Text = "Preparing to save D, 25-32..."
        Application.DoEvents()
        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            suf2 = "_d "
            If InStr(u2, suf2) > 1 Or InStr(u2, "_") < 1 Then chk(ch) = True
        Next

        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "

            For e2 = 25 To 32
                suf2 = "_" + Format(e2, "") + " "
                If InStr(u2, suf2) > 1 Then chk(ch) = True
            Next e2

        Next 'ch

        idx = 0
        For ch = 0 To ALVAREL.Channels - 1
            u2 = LCase(ALVAREL.Units(ch)) + " "
            If u2.Length > 4 Then u2 = u2.Substring(u2.Length - 4)
            suf2 = "_d "
            If InStr(u2, suf2) > 1 Then
                idx += 1
            End If
        Next
        If idx > 0 Then
            ToolStripStatusLabel1.Text = "Saving D, 25-32..."
            Application.DoEvents()

            ch = InStrRev(ALVAREL.FileName, ".")
            If ch > 1 And ch < Len(ALVAREL.FileName) Then
                u2 = Mid(ALVAREL.FileName, 1, ch - 1)
                suf2 = Mid(ALVAREL.FileName, ch, 5)
            Else
                u2 = ALVAREL.FileName
                suf2 = ""
            End If
            u2 = u2 + "_(25-32)" + suf2

            ALVAREL_Write_Transformed_Datafile_ALVAREL(chk, u2)
        End If

        ToolStripStatusLabel1.Text = "Done."
        Application.DoEvents()
    End Sub

    Private Sub SplitFileInto18916ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SplitFileInto18916ToolStripMenuItem.Click
        ' With 100 samples or fewer, the command returns at once and leaves the status label
        ' unchanged.
        If ALVAREL.Samples <= 100 Then Exit Sub
        SplitFileBySuffix()

    End Sub

End Class
