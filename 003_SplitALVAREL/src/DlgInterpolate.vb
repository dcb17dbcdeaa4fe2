Public Class DlgInterpolate

    Private Sub DlgInterpolate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(CmbChannel)
        CmbChannel.Text = ALVAREL.Units(ALVAREL.Active)
        StuffComboWithCriterionChannelTitles(CmbCriterion)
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
    ''' "interpolate_across_criterion channel c criterion_channel k criterion_value v pre_samples
    ''' n post_samples m". It ends on a value, as the parser does not read a last lone word.
    ''' </summary>
    Public Function Read() As String
        Return "interpolate_across_criterion channel " & CmbChannel.Text &
            " criterion_channel " & CmbCriterion.Text & " criterion_value " & TxtValue.Text &
            " pre_samples " & TxtPre.Text & " post_samples " & TxtPost.Text
    End Function

End Class
