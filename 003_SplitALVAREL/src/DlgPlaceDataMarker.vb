Public Class DlgPlaceDataMarker

    Private Sub DlgPlaceDataMarker_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' single_data_marker tests the active channel.
        Me.Text = "Place Data Marker, Channel " & ALVAREL.Units(ALVAREL.Active)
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
    ''' "assign single_data_marker [selected] op value marker name". Only >, &lt; and &lt;&gt; are
    ''' offered: Interpret_Assign drops every "= ", so "=", ">=" and "&lt;=" would not arrive.
    ''' </summary>
    Public Function Read() As String
        Dim s As String = "assign single_data_marker "
        If ChkSelected.Checked Then s &= "selected "
        s &= CmbOperator.Text & " " & TxtValue.Text & " marker " & CmbMarker.Text
        Return s
    End Function

End Class
