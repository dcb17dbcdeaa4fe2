''' <summary>
''' Dialog for building, ordering and running a list of statistics for the find-asymptote command on
''' the active channel. On load it fills the register choices K1 to K50, runs "getstats
''' find_asymptote", fills List1 through GetStatsList from the list file and shows the output text.
''' Execute runs getstats again, then runs the commands built from List1 and the two combo boxes.
''' </summary>
Public Class DlgRegAsymptote

    ''' <summary>
    ''' Both load and OK pass this one file name, so OK writes back to the file that load read.
    ''' </summary>
    Dim listFile As String = "FindAsymptote.bin"

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        SetStatsList(List1, listFile)
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        Scratch.JustAString = ""
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub BtnUp_Click(sender As Object, e As EventArgs) Handles BtnUp.Click

        MoveUpList(List1)

    End Sub

    Private Sub BtnDown_Click(sender As Object, e As EventArgs) Handles BtnDown.Click

        MoveDownList(List1)

    End Sub

    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click

        TxtOutput.Text = GetStatisticsOutput(List1)
        ' Getstats runs before the commands built from the list, destination and register.
        Dim str As String = "getstats find_asymptote" & vbNewLine
        ExecuteInteractiveMacro(str)

        str = ExtractWriteMacroCommands(List1, CmbDestination, CmbKNum)
        ExecuteInteractiveMacro(str)

    End Sub

    Private Sub BtnCopyToClipboard_Click(sender As Object, e As EventArgs) Handles BtnCopyToClipboard.Click

        Clipboard.Clear()
        Clipboard.SetText(TxtOutput.Text)

    End Sub

    Private Sub BtnReset_Click(sender As Object, e As EventArgs) Handles BtnReset.Click

        Dim J As Integer
        List1.Items.Clear()
        ' Covers StatsStuff entries 0 to 42 and skips blank descriptions, so a list index need not
        ' match a StatsStuff index.
        For J = 0 To 42
            Dim str As String = StatsStuff(J).Description
            If str <> "" Then
                List1.Items.Add(str)
            End If
        Next
        ' We also want the R^2, RMSE, and total points always visible
        For J = 0 To 2
            ' Needs at least three non-blank descriptions, or SetItemChecked fails on a missing
            ' index.
            List1.SetItemChecked(J, True)
        Next

    End Sub

    Private Sub DlgRegAsymptote_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim I As Integer

        List1.Items.Clear()
        CmbKNum.Items.Clear()
        For I = 1 To 50
            CmbKNum.Items.Add("K" & Format(I))
        Next
        CmbKNum.Text = "K1"

        Text = "Find Asymptote/1st Degree, Channel " & ALVAREL.Units(ALVAREL.Active)

        ' Getstats runs before GetStatsList and GetStatisticsOutput use List1.
        Call Interpret("getstats find_asymptote")

        GetStatsList(List1, listFile)
        TxtOutput.Text = GetStatisticsOutput(List1)
        Scratch.JustAString = ""

    End Sub

End Class
