''' <summary>
''' Drift correction of the active channel: either a baseline taken from the sections where a
''' criterion channel holds a value and subtracted, or the removal of steps larger than a maximum.
''' </summary>
Public Class DlgDrift

    Public Sub New()
        InitializeComponent()
        ' Criterion channels hold whole numbers, such as a valve or baseline flag channel.
        StuffComboWithCriterionChannelTitles(CmbCriterion)
    End Sub

    ''' <summary>
    ''' "correction destep max_step n", or "correction baseline_criterion_channel ..." with the
    ''' criterion channel, its value, the search type and the search percent.
    ''' </summary>
    Public Function Read() As String
        If RadDestep.Checked Then Return "correction destep max_step " & Trim(TxtMaxStep.Text)
        Return String.Format("correction baseline_criterion_channel criterion_channel {0} criterion_value {1} search_type {2} search_percent {3}",
                             Trim(CmbCriterion.Text), Trim(TxtValue.Text), Trim(CmbSearchType.Text), Trim(TxtPercent.Text))
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
