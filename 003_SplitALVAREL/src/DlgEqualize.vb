''' <summary>
''' Equalizes two channels over the sections where a criterion channel meets a condition: both
''' are rescaled toward the mean of their section levels.
''' </summary>
Public Class DlgEqualize

    Public Sub New()
        InitializeComponent()
        StuffComboWithChannelTitles(CmbChannel1)
        StuffComboWithChannelTitles(CmbChannel2)
        StuffComboWithCriterionChannelTitles(CmbCriterion)
        CmbChannel1.Text = ALVAREL.Units(ALVAREL.Active)
    End Sub

    ''' <summary>
    ''' "equalize_channels channel_1 a channel_2 b value_channel c op v selection s percent p
    ''' interpolation i".
    ''' </summary>
    Public Function Read() As String
        Return String.Format("equalize_channels channel_1 {0} channel_2 {1} value_channel {2} {3} {4} selection {5} percent {6} interpolation {7}",
                             Trim(CmbChannel1.Text), Trim(CmbChannel2.Text), Trim(CmbCriterion.Text), Trim(CmbComparator.Text), Trim(TxtValue.Text),
                             Trim(CmbSelection.Text), Trim(TxtPercent.Text), Trim(CmbInterpolation.Text))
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
