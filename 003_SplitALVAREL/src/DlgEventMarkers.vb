Public Class DlgEventMarkers

    Private Sub DlgEventMarkers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' event_markers tests the active channel.
        Me.Text = "Event Markers, Channel " & ALVAREL.Units(ALVAREL.Active)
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
    ''' "assign event_markers start_event op value end_event_false_sec seconds start_marker a
    ''' end_marker b", in the fixed order the action reads. Only > and &lt; are offered, since
    ''' Interpret_Assign turns ">= " into "> " and drops a lone "=".
    ''' </summary>
    Public Function Read() As String
        Return "assign event_markers start_event " & CmbOperator.Text & " " & TxtThreshold.Text &
            " end_event_false_sec " & TxtFalseSec.Text &
            " start_marker " & CmbStartMarker.Text & " end_marker " & CmbEndMarker.Text
    End Function

End Class
