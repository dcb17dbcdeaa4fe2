''' <summary>
''' Options of Extract > Regression, kept in RegParams for DlgRegLinear / DlgRegAsymptote: the
''' model (0 linear, 2 asymptote) and the X axis, either time in a time base (XChannel -1,
''' optionally starting at zero) or another channel.
''' </summary>
Public Class DlgSlopeOptions

    Private Sub DlgSlopeOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(CmbXChannel)
        CmbTimeBase.Text = "seconds"
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        If RadAsymptote.Checked Then RegParams.Model = 2 Else RegParams.Model = 0
        If RadTime.Checked Then
            RegParams.XChannel = -1
        Else
            RegParams.XChannel = GetChannelNumber(CmbXChannel.Text)
        End If
        RegParams.TimeBase = CmbTimeBase.Text
        RegParams.xStartAtZero = ChkStartAtZero.Checked
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
