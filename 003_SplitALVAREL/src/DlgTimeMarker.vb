''' <summary>
''' Builds one time marker macro line. OK and Cancel only set DialogResult and close the form. Read
''' then turns the checkbox, the marker combo and the time box into the text.
''' </summary>
Public Class DlgTimeMarker

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>"assign time_marker [from_selected] marker name time HH:mm".</summary>
    Public Function Read() As String
        Dim s As String = "assign time_marker "
        ' The option word goes before "marker", so a checked box with marker A at 12:30 gives
        ' "assign time_marker from_selected marker A time 12:30".
        If ChkSelected.Checked Then s &= "from_selected "
        s &= "marker " & CmbMarker.Text & " time " & TxtTime.Text
        Return s
    End Function

End Class
