''' <summary>
''' Picks one channel of the open data, starting at the active channel. Read returns the
''' channel's title, which the caller puts into an "active channel" command.
''' </summary>
Public Class DlgChooseChannel

    Public Sub New(title As String)
        InitializeComponent()
        Me.Text = title
    End Sub

    Private Sub DlgChooseChannel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(ComboBox1)
        ComboBox1.Text = ALVAREL.Units(ALVAREL.Active)
    End Sub

    Public Function Read() As String
        Return ComboBox1.Text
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
