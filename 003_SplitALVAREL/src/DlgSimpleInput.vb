''' <summary>
''' Asks for one value. Callers put the entered text into their own macro command, so Read returns
''' only the text.
''' </summary>
Public Class DlgSimpleInput

    Public Sub New(title As String, prompt As String)
        InitializeComponent()
        Me.Text = title
        Label1.Text = prompt
    End Sub

    Public Function Read() As String
        Return Trim(TextBox1.Text)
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
