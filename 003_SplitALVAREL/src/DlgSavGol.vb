''' <summary>
''' Savitzky-Golay filter of the active channel: smooth, differentiate, or add the derivative
''' divided by a Z value (instantaneous response).
''' </summary>
Public Class DlgSavGol

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>"transform savitzky_golay window n", then "differentiate" or "z_value z".</summary>
    Public Function Read() As String
        Dim s As String = "transform savitzky_golay window " & Trim(TxtWindow.Text)
        If RadDiff.Checked Then s &= " differentiate"
        If RadZ.Checked Then s &= " z_value " & Trim(TxtZ.Text)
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
