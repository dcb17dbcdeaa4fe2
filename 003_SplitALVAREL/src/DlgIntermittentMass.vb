''' <summary>
''' Intermittent mass processing: the mass channel is replaced by the weighings found between its
''' quiet stretches.
''' </summary>
Public Class DlgIntermittentMass

    Public Sub New()
        InitializeComponent()
        StuffComboWithChannelTitles(CmbChannel)
        CmbChannel.Text = ALVAREL.Units(ALVAREL.Active)
    End Sub

    ''' <summary>"transform intermittent_mass channel c ..." with the slide, trigger and mass limits.</summary>
    Public Function Read() As String
        Dim s As String = String.Format("transform intermittent_mass channel {0} slide_samples {1} trigger_sd {2} min_mass {3} max_mass {4}",
                                        Trim(CmbChannel.Text), Trim(TxtSlide.Text), Trim(TxtTriggerSD.Text), Trim(TxtMinMass.Text), Trim(TxtMaxMass.Text))
        If ChkNoExtrapolation.Checked Then s &= " no_extrapolation"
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
