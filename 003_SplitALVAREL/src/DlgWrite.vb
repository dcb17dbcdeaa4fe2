''' <summary>
''' Writes one value (file information, cursor data, a user constant or an expression) under a
''' column title to the spreadsheet, the clipboard or a user constant.
''' </summary>
Public Class DlgWrite

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>"writestuff title source item to destination", plus the K# for a user constant.</summary>
    Public Function Read() As String
        Dim s As String = String.Format("writestuff {0} {1} {2} to {3}", Trim(TxtTitle.Text), Trim(CmbSource.Text), Trim(CmbItem.Text), Trim(CmbDestination.Text))
        If Trim(CmbDestination.Text) = "user_constant" Then s &= " " & Trim(TxtKNum.Text)
        Return s
    End Function

    ''' <summary>The item list follows the source; a user constant or an expression is typed.</summary>
    Private Sub CmbSource_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbSource.SelectedIndexChanged
        CmbItem.Items.Clear()
        Select Case CmbSource.Text
            Case "file_information"
                CmbItem.Items.AddRange(New Object() {"file_name", "file_number", "channels", "samp_interval", "date_end", "time_end", "remarks", "hrs_from_jan01", "active_ch_title"})
            Case "file_data"
                CmbItem.Items.AddRange(New Object() {"selected_data_start", "selected_data_end", "cursor_samples", "cursor_seconds", "cursor_minutes", "cursor_hours"})
            Case "user_constant"
                CmbItem.Text = "k1"
                Exit Sub
            Case Else
                CmbItem.Text = ""
                Exit Sub
        End Select
        CmbItem.Text = CmbItem.Items(0).ToString
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
