' Shows a linear regression of the active channel against either time or another channel over the
' cursor range, and lets the user choose, order, export and write out the resulting statistics. On
' load it builds a getstats command, runs it through Interpret, reads slope and intercept from the
' first two StatsStuff entries, and fills both charts from the xPoints, yPoints and yRPoints
' fields. The right-click exporters reuse those arrays, so they rely on Load having filled them.
' The command text is kept in Scratch.JustAString so Execute can replay it, and OK and Cancel both
' clear it.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class DlgRegLinear
    ''' <summary>
    ''' File that holds which statistics are listed and checked; it is read on Load by GetStatsList
    ''' and written on OK by SetStatsList.
    ''' </summary>
    Dim listFile As String = "LinReg.bin"
    ''' <summary>
    ''' Filled once in Load and reused by both right-click exporters; yRPoints holds each y minus
    ''' the fitted line at the same x.
    ''' </summary>
    Dim xPoints() As Single
    Dim yPoints() As Single
    Dim yRPoints() As Single
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' The list is saved only on OK, so reordering or checking done before Cancel is not kept.
        SetStatsList(List1, listFile)
        ' Clearing the stored command keeps a later Execute from replaying this dialog's command.
        Scratch.JustAString = ""
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Scratch.JustAString = ""
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub BtnUp_Click(sender As Object, e As EventArgs) Handles BtnUp.Click
        MoveUpList(List1)
    End Sub

    Private Sub BtnDown_Click(sender As Object, e As EventArgs) Handles BtnDown.Click
        MoveDownList(List1)
    End Sub

    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click
        Dim Cmd As String
        ' Output is rebuilt from the current checks and order before the macros run.
        TxtOutput.Text = GetStatisticsOutput(List1)
        ' Replays the getstats command stored at Load, ended with a newline, and then sends the
        ' write commands built from the checked items, the destination and the chosen K slot.
        ExecuteInteractiveMacro(Scratch.JustAString & vbNewLine)
        Cmd = ExtractWriteMacroCommands(List1, CmbDestination, CmbKNum)
        ExecuteInteractiveMacro(Cmd)
    End Sub

    Private Sub BtnCopyToClipboard_Click(sender As Object, e As EventArgs) Handles BtnCopyToClipboard.Click
        System.Windows.Forms.Clipboard.Clear()
        System.Windows.Forms.Clipboard.SetText(TxtOutput.Text)
    End Sub

    Private Sub BtnReset_Click(sender As Object, e As EventArgs) Handles BtnReset.Click
        Dim Str As String
        Dim i As Integer
        List1.Items.Clear()
        ' Scans StatsStuff slots 0 to 42 in order and skips blank descriptions, so the reset list
        ' follows table order; the first three items are then checked as the default.
        For i = 0 To 42
            Str = StatsStuff(i).Description
            If Str <> "" Then List1.Items.Add(Str)
        Next i
        For i = 0 To 2
            List1.SetItemChecked(i, True)
        Next i
    End Sub

    Private Sub DlgRegLinear_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim Str As String
        Dim tdc As Integer
        Dim i As Integer
        Dim slope, intercept As Single

        List1.Items.Clear()
        CmbKNum.Items.Clear()
        ' Offers register names K1 to K50, with K1 preselected.
        For i = 1 To 50
            CmbKNum.Items.Add("K" & Format(i, ""))
        Next i
        CmbKNum.Text = "K1"


        Text = "Linear Regression, Channel " & ALVAREL.Units(ALVAREL.Active)
        ' A non-negative XChannel regresses against that channel and adds its unit name; a
        ' negative one uses the time base, with startzero appended when x starts at zero.
        Str = "getstats linear_regression "
        If RegParams.XChannel >= 0 Then
            Str = Str & "xchannel " & ALVAREL.Units(RegParams.XChannel)
        Else
            Str = Str & "timebase " & RegParams.TimeBase
            If RegParams.xStartAtZero Then Str = Str & " startzero"
        End If
        ' The command runs before the StatsStuff values are read further down.
        Interpret(Str)

        ' Load the statistics list, especially important is to remember to which statistics each item is checked.
        GetStatsList(List1, listFile)
        ' Gather the data to display in the charts for manual visual helping
        tdc = (zCursor.ToSample - zCursor.FromSample)
        ' tdc is an inclusive span and ReDim takes the upper bound, so FromSample 100 and ToSample
        ' 104 give tdc 4 and five elements, indexes 0 to 4.
        ReDim xPoints(tdc)
        ReDim yPoints(tdc)
        ReDim yRPoints(tdc)
        ' A positive multiplier makes x a time: sample index times sample interval times
        ' multiplier, counted from zero or from the absolute FromSample; otherwise x is read from
        ' the XChannel data over the same samples.
        If RegParams.XSecMultiplier > 0 Then
            If RegParams.xStartAtZero Then
                For i = 0 To tdc
                    xPoints(i) = (i * ALVAREL.SInt * RegParams.XSecMultiplier)
                Next i
            Else
                For i = 0 To tdc
                    xPoints(i) = ((zCursor.FromSample + i) * ALVAREL.SInt * RegParams.XSecMultiplier)
                Next i
            End If
        Else
            For i = 0 To tdc
                xPoints(i) = (zData(RegParams.XChannel)(zCursor.FromSample + i))
            Next i
        End If

        For i = 0 To tdc
            yPoints(i) = (zData(ALVAREL.Active)(zCursor.FromSample + i))
        Next i
        ' The first two StatsStuff entries are taken as slope and intercept.
        slope = StatsStuff(0).NumValue
        intercept = StatsStuff(1).NumValue

        DrawChartRegression(xPoints, yPoints, slope, intercept)
        For i = 0 To tdc
            ' Residual example: slope 2, intercept 1, x 3 and y 8 give 8 minus 7, which is 1.
            yRPoints(i) = yPoints(i) - (slope * xPoints(i) + intercept)
        Next i
        DrawChartResiduals(xPoints, yRPoints)

        ' Gather the output value for the checked items
        TxtOutput.Text = GetStatisticsOutput(List1)

        Scratch.JustAString = Str
    End Sub

    Private Sub DrawChartRegression(xPoints() As Single, yPoints() As Single, slope As Single, intercept As Single)
        Dim i As Integer

        ' Series 0 receives every sample; series 1 receives only two points, the fitted line
        ' evaluated at the first and last x.
        If xPoints.Length <> yPoints.Length Then Throw New ArgumentException("X Points and Y Points must have identical length")
        ChartRegression.Series(0).Points.Clear()

        For i = 0 To xPoints.Length - 1
            ChartRegression.Series(0).Points.AddXY(xPoints(i), yPoints(i))
        Next i
        ChartRegression.Series(1).Points.Clear()
        ChartRegression.Series(1).Points.AddXY(xPoints(0), intercept + xPoints(0) * slope)
        ChartRegression.Series(1).Points.AddXY(xPoints.Last, intercept + xPoints.Last * slope)
    End Sub

    Private Sub DrawChartResiduals(xPoints() As Single, yPoints() As Single)
        Dim i As Integer

        ' Same layout as the regression chart, but series 1 is a zero reference line between the
        ' first and last x.
        If xPoints.Length <> yPoints.Length Then Throw New ArgumentException("X Points and Y Points must have identical length")
        ChartResiduals.Series(0).Points.Clear()

        For i = 0 To xPoints.Length - 1
            ChartResiduals.Series(0).Points.AddXY(xPoints(i), yPoints(i))
        Next i
        ChartResiduals.Series(1).Points.Clear()
        ChartResiduals.Series(1).Points.AddXY(xPoints(0), 0)
        ChartResiduals.Series(1).Points.AddXY(xPoints.Last, 0)
    End Sub

    Private Sub ChartRegression_Click(sender As Object, e As EventArgs) Handles ChartRegression.Click

    End Sub

    Private Sub ChartRegression_MouseUp(sender As Object, e As MouseEventArgs) Handles ChartRegression.MouseUp
        Dim Dlg As MsgBoxResult
        Dim i As Integer
        ' Only the right button acts; every other button returns at once.
        If e.Button <> Windows.Forms.MouseButtons.Right Then Return
        Dlg = MsgBox("To copy the regression data to the clipboard" & vbCrLf &
                     "as a tab-delimited timeseries, click YES.", vbYesNo + vbInformation)
        If Dlg <> MsgBoxResult.Yes Then Return
        ' The builder is shared, so it is cleared first; the header row names x by the time base
        ' when the multiplier is positive, otherwise by the x channel unit, and one tab-delimited
        ' row follows per sample.
        With MyStringBuilder
            .Clear()
            If RegParams.XSecMultiplier > 0 Then
                .Append(RegParams.TimeBase)
            Else
                .Append(ALVAREL.Units(RegParams.XChannel))
            End If
            .Append(vbTab & ALVAREL.Units(ALVAREL.Active) & vbCrLf)
            For i = 0 To UBound(xPoints)
                .Append(Format(xPoints(i), "") & vbTab & Format(yPoints(i), "") & vbCrLf)
            Next i
            ' Clipboard failures are shown with the exception text rather than thrown.
            Try
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(.ToString)
                MsgBox("Done!")
            Catch ex As Exception
                MsgBox("Could not copy to clipboard." & vbCrLf & ex.ToString)
            End Try
        End With
    End Sub

    Private Sub ChartResiduals_MouseUp(sender As Object, e As MouseEventArgs) Handles ChartResiduals.MouseUp
        Dim Dlg As MsgBoxResult
        Dim i As Integer
        If e.Button <> Windows.Forms.MouseButtons.Right Then Return
        Dlg = MsgBox("To copy the residuals to the clipboard" & vbCrLf &
                     "as a tab-delimited timeseries, click YES.", vbYesNo + vbInformation)
        If Dlg <> MsgBoxResult.Yes Then Return
        With MyStringBuilder
            .Clear()
            If RegParams.XSecMultiplier > 0 Then
                .Append(RegParams.TimeBase)
            Else
                .Append(ALVAREL.Units(RegParams.XChannel))
            End If
            ' The y header gets a Res_ prefix to tell it from the raw channel, and each row pairs
            ' x with its residual.
            .Append(vbTab & "Res_" & ALVAREL.Units(ALVAREL.Active) & vbCrLf)
            For i = 0 To UBound(xPoints)
                .Append(Format(xPoints(i), "") & vbTab & Format(yRPoints(i), "") & vbCrLf)
            Next i
            Try
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(.ToString)
                MsgBox("Done!")
            Catch ex As Exception
                MsgBox("Could not copy to clipboard." & vbCrLf & ex.ToString)
            End Try
        End With
    End Sub

End Class
