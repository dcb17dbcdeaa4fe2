''' <summary>
''' Integrates the active channel over the selection with the options of DlgIntegrateParams
''' ("getstats integrate"), shows the statistics and writes the checked ones, as DlgMean does.
''' </summary>
Public Class DlgIntegrate

    ''' <summary>
    ''' GetStatsList reads this file to restore List1's order and checks, and SetStatsList writes it
    ''' back.
    ''' </summary>
    Dim listFile As String = "ListIntegrate.bin"
    ''' <summary>
    ''' Command holds the getstats command built on Load, so BtnExecute can replay the same
    ''' integration before its write commands.
    ''' </summary>
    Private Command As String = ""

    Private Sub DlgIntegrate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim baseline As String
        List1.Items.Clear()
        CmbKNum.Items.Clear()
        ' Write commands can target columns K1 to K50, with K1 preselected.
        For i = 1 To 50
            CmbKNum.Items.Add("K" & Format(i))
        Next i
        CmbKNum.Text = "K1"
        Me.Text = "Integral, Channel " & ALVAREL.Units(ALVAREL.Active)
        ' The first true flag wins, in the order Zero, FirstCursor, SecondCursor, PropCursor; with
        ' none set, Val turns a non-numeric ManualEntry into 0.
        If IntParams.Zero Then
            baseline = "zero"
        ElseIf IntParams.FirstCursor Then
            baseline = "first_cursor"
        ElseIf IntParams.SecondCursor Then
            baseline = "second_cursor"
        ElseIf IntParams.PropCursor Then
            baseline = "prop"
        Else
            baseline = "manual value " & Format(Val(IntParams.ManualEntry))
        End If
        ' Example: Zero set, averages "10" and "5", time base "seconds" give "getstats integrate
        ' baseline zero start_average 10 end_average 5 timebase seconds".
        Command = "getstats integrate baseline " & baseline & " start_average " & Format(Val(IntParams.AverageBeforeSel)) &
                  " end_average " & Format(Val(IntParams.AverageAfterSel)) & " timebase " & IntParams.TimeBase
        ' The command is interpreted before List1 is filled and TxtOutput is built.
        Interpret(Command)
        GetStatsList(List1, listFile)
        TxtOutput.Text = GetStatisticsOutput(List1)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' Only OK saves the list's order and checks to listFile.
        SetStatsList(List1, listFile)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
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
        TxtOutput.Text = GetStatisticsOutput(List1)
        ' The getstats line goes into the macro first, so the write commands of the checked items
        ' follow it.
        ExecuteInteractiveMacro(Command & vbNewLine)
        ExecuteInteractiveMacro(ExtractWriteMacroCommands(List1, CmbDestination, CmbKNum))
    End Sub

    Private Sub BtnCopyToClipboard_Click(sender As Object, e As EventArgs) Handles BtnCopyToClipboard.Click
        Clipboard.Clear()
        Clipboard.SetText(TxtOutput.Text)
    End Sub

    Private Sub BtnReset_Click(sender As Object, e As EventArgs) Handles BtnReset.Click
        Dim i As Integer
        Dim str As String
        List1.Items.Clear()
        ' Indices 0 to 42 of StatsStuff are scanned, and empty descriptions are skipped; checking
        ' items 0 to 2 needs at least three non-empty descriptions.
        For i = 0 To 42
            str = StatsStuff(i).Description
            If str <> "" Then List1.Items.Add(str)
        Next i
        For i = 0 To 2
            List1.SetItemChecked(i, True)
        Next i
    End Sub

End Class
