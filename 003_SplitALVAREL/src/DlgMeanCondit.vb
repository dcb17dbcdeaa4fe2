''' <summary>
''' Builds the conditional filter of DlgMean: only samples where the criterion channel passes the
''' test are averaged. On OK the filter "criterion_channel &lt;ch&gt; &lt;op&gt; &lt;value&gt;"
''' that Interpret_Mean parses is left in Scratch.JustAString; otherwise it is "".
''' </summary>
Public Class DlgMeanCondit

    Private Sub DlgMeanCondit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Scratch.JustAString = ""
        StuffComboWithCriterionChannelTitles(CmbChannel)
        CmbOperator.Text = "="
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        Scratch.JustAString = "criterion_channel " & CmbChannel.Text & " " & CmbOperator.Text & " " & Trim(TxtValue.Text)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Scratch.JustAString = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
