Public Class DlgCircadian

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' "assign circadian_markers diurnal_start t diurnal_hours h" followed by the two marker
    ''' names, or by the two values (and pulsed) that are written to the active channel.
    ''' </summary>
    Public Function Read() As String
        Dim s As String = "assign circadian_markers diurnal_start " & TxtStart.Text & " diurnal_hours " & TxtHours.Text
        If RadMarkers.Checked Then
            s &= " diurnal_marker " & CmbDayMarker.Text & " nocturnal_marker " & CmbNightMarker.Text
        Else
            s &= " diurnal_value " & TxtDayValue.Text & " nocturnal_value " & TxtNightValue.Text
            ' pulsed is last, because the action skips the word after it.
            If ChkPulsed.Checked Then s &= " pulsed"
        End If
        Return s
    End Function

End Class
