Public Class DlgContiguous

    Private Sub DlgContiguous_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' contiguous rewrites the active channel.
        Me.Text = "Find Contiguous Criterion Sections, Channel " & ALVAREL.Units(ALVAREL.Active)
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
    ''' "contiguous value v zero_value z min_duration d allowed_interrupt i min_start_valid m";
    ''' the command takes no other word.
    ''' </summary>
    Public Function Read() As String
        Return "contiguous value " & TxtValue.Text & " zero_value " & TxtZeroValue.Text &
            " min_duration " & TxtMinDuration.Text & " allowed_interrupt " & TxtInterrupt.Text &
            " min_start_valid " & TxtMinStart.Text
    End Function

End Class
