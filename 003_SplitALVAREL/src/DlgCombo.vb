''' <summary>
''' Lets the user pick an entry of ComboBox1 or type another one. Callers fill the list and put
''' the chosen text into their own macro command, so Read returns only the text.
''' </summary>
Public Class DlgCombo

    Public Sub New(title As String, prompt As String)
        InitializeComponent()
        Me.Text = title
        Label1.Text = prompt
    End Sub

    Public Function Read() As String
        Return Trim(ComboBox1.Text)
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
