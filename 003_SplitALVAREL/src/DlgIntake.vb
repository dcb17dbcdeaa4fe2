''' <summary>
''' Intake processing of a scale channel. The detected intake replaces the channel with its
''' cumulative intake.
''' </summary>
Public Class DlgIntake

    Public Sub New()
        InitializeComponent()
        StuffComboWithChannelTitles(CmbChannel)
        CmbChannel.Text = ALVAREL.Units(ALVAREL.Active)
    End Sub

    ''' <summary>"transform intake_processing channel c ..." with the event settings.</summary>
    Public Function Read() As String
        Dim s As String = String.Format("transform intake_processing channel {0} minimum_event_seconds {1} maximum_pause_seconds {2} trigger_sd {3} slide_samples {4} max_prob {5}",
                                        Trim(CmbChannel.Text), Trim(TxtMinEvent.Text), Trim(TxtMaxPause.Text), Trim(TxtTriggerSD.Text), Trim(TxtSlide.Text), Trim(TxtMaxProb.Text))
        If ChkMarkers.Checked Then s &= " make_markers"
        Return s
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
