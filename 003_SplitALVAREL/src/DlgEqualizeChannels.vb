Public Class DlgEqualizeChannels

    Private Sub DlgEqualizeChannels_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(CmbChannel1)
        StuffComboWithChannelTitles(CmbChannel2)
        StuffComboWithMarkers(CmbMarker1)
        StuffComboWithMarkers(CmbMarker2)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' "equalize_channels channel_1 a channel_2 b marker1 x marker2 y selection w percent p
    ''' interpolation i": the sections run from each marker x to the next marker y.
    ''' </summary>
    Public Function Read() As String
        Return "equalize_channels channel_1 " & CmbChannel1.Text & " channel_2 " & CmbChannel2.Text &
            " marker1 " & CmbMarker1.Text & " marker2 " & CmbMarker2.Text &
            " selection " & CmbSelection.Text & " percent " & TxtPercent.Text &
            " interpolation " & CmbInterpolation.Text
    End Function

End Class
