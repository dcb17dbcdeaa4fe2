''' <summary>
''' Options of Extract > Integral, kept in IntParams for DlgIntegrate: the baseline subtracted
''' before integrating (zero, the mean at the selection start or end, the line between both, or a
''' typed value), how many samples those means take in, and the time base.
''' </summary>
Public Class DlgIntegrateParams

    Private Sub DlgIntegrateParams_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CmbTimeBase.Text = "seconds"
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        IntParams.Zero = RadZero.Checked
        IntParams.FirstCursor = RadFirstCursor.Checked
        IntParams.SecondCursor = RadSecondCursor.Checked
        IntParams.PropCursor = RadProp.Checked
        IntParams.ManualEntry = TxtManual.Text
        IntParams.AverageBeforeSel = TxtAverageBefore.Text
        IntParams.AverageAfterSel = TxtAverageAfter.Text
        IntParams.TimeBase = CmbTimeBase.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
