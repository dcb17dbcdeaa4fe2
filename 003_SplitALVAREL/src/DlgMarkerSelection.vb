''' <summary>
''' Selects the data from a first marker to the next second marker, over the whole recording or
''' after the current selection.
''' </summary>
Public Class DlgMarkerSelection

    Public Sub New()
        InitializeComponent()
        StuffComboWithMarkers(CmbMarker1)
        StuffComboWithMarkers(CmbMarker2)
        If CmbMarker2.Items.Count > 1 Then CmbMarker2.Text = CmbMarker2.Items(1).ToString
    End Sub

    ''' <summary>"select between_markers all_samples|next marker1 a marker2 b".</summary>
    Public Function Read() As String
        Return String.Format("select between_markers {0} marker1 {1} marker2 {2}", If(ChkNext.Checked, "next", "all_samples"), Trim(CmbMarker1.Text), Trim(CmbMarker2.Text))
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
