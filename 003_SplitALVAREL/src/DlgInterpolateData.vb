''' <summary>
''' Creates a channel interpolated between the levels of a source channel in the sections where a
''' criterion channel meets a condition.
''' </summary>
Public Class DlgInterpolateData

    Public Sub New()
        InitializeComponent()
        StuffComboWithChannelTitles(CmbSource)
        StuffComboWithChannelTitles(CmbDestination)
        StuffComboWithCriterionChannelTitles(CmbCriterion)
        CmbSource.Text = ALVAREL.Units(ALVAREL.Active)
        CmbDestination.Text = "interp_" & ALVAREL.Units(ALVAREL.Active)
    End Sub

    ''' <summary>
    ''' "create interpolated_channel source_channel s destination_channel d value_channel c op v
    ''' selection x percent p interpolation i". The command needs an existing destination, so a
    ''' new name is first created with "create channel d" on the line before.
    ''' </summary>
    Public Function Read() As String
        Dim s As String = ""
        Dim dest As String = Trim(CmbDestination.Text)
        If GetChannelNumber(dest) < 0 Then s = "create channel " & dest & vbCrLf
        s &= String.Format("create interpolated_channel source_channel {0} destination_channel {1} value_channel {2} {3} {4} selection {5} percent {6} interpolation {7}",
                           Trim(CmbSource.Text), dest, Trim(CmbCriterion.Text), Trim(CmbComparator.Text), Trim(TxtValue.Text),
                           Trim(CmbSelection.Text), Trim(TxtPercent.Text), Trim(CmbInterpolation.Text))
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
