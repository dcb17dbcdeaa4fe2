''' <summary>
''' Dialog for choosing, ordering and running mean statistics on the active channel. On load it runs
''' the plain mean command, restores the checklist from its list file and shows the output. The
''' condition dialog hands its text back through Scratch.JustAString; Execute replays the mean
''' command with that condition, then writes the checked statistics to the chosen destination and K
''' number. OK saves the checklist order and checks, and every close path clears the shared string.
''' </summary>
Public Class DlgMean
    Private Conditional As String = ""

    Dim listFile As String = "ListMean.bin"
    Private Sub BtnCondit_Click(sender As Object, e As EventArgs) Handles BtnCondit.Click
        DlgMeanCondit.ShowDialog()
        ' Kept so that Execute reruns the mean command with the same condition.
        Conditional = Scratch.JustAString
        Dim str As String = "getstats mean " & Scratch.JustAString
        Interpret(str)
        TxtOutput.Text = GetStatisticsOutput(List1)
    End Sub

    Private Sub DlgMean_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        List1.Items.Clear()
        CmbKNum.Items.Clear()
        For i = 1 To 50
            CmbKNum.Items.Add("K" & Format(i))
        Next i
        CmbKNum.Text = "K1"
        Me.Text = "Mean, Channel " & ALVAREL.Units(ALVAREL.Active)
        Interpret("getstats mean")
        GetStatsList(List1, listFile)
        ' The third statistic's value becomes the lag only when it is below 10; for example, 12
        ' gives a lag of 0.
        If StatsStuff(2).NumValue < 10 Then
            ALVAREL.LagSamples = StatsStuff(2).NumValue
        Else ALVAREL.LagSamples = 0
        End If
        TxtOutput.Text = GetStatisticsOutput(List1)
        Scratch.JustAString = ""
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        SetStatsList(List1, listFile)
        Scratch.JustAString = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Scratch.JustAString = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BtnUp_Click(sender As Object, e As EventArgs) Handles BtnUp.Click
        MoveUpList(List1)
    End Sub

    Private Sub BtnDown_Click(sender As Object, e As EventArgs) Handles BtnDown.Click
        MoveDownList(List1)
    End Sub

    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click
        Dim str As String
        TxtOutput.Text = GetStatisticsOutput(List1)
        ' Conditional starts empty, so before any condition is set this is just "getstats mean".
        str = "getstats mean " & Conditional & vbNewLine
        ExecuteInteractiveMacro(str)
        str = ExtractWriteMacroCommands(List1, CmbDestination, CmbKNum)
        ExecuteInteractiveMacro(str)
    End Sub

    Private Sub BtnCopyToClipboard_Click(sender As Object, e As EventArgs) Handles BtnCopyToClipboard.Click
        Clipboard.Clear()
        Clipboard.SetText(TxtOutput.Text)
    End Sub

    Private Sub BtnReset_Click(sender As Object, e As EventArgs) Handles BtnReset.Click
        Dim i As Integer
        Dim str As String
        List1.Items.Clear()
        ' Rebuilds the list from the statistics table, skipping entries with blank descriptions.
        For i = 0 To 42
            str = StatsStuff(i).Description
            If str <> "" Then List1.Items.Add(str)
        Next i
        ' Checks the first three items, so the list needs at least three non-blank descriptions.
        For i = 0 To 2
            List1.SetItemChecked(i, True)
        Next i
    End Sub

End Class
