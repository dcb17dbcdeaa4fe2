''' <summary>
''' Sets the target channel to source * slope + intercept wherever the source passes a test
''' against a value. Read returns the "correction boolean" command that Interpret_Boolean parses.
''' </summary>
Public Class DlgBooleanData

    ''' <summary>
    ''' The caller's title becomes the window caption, so one dialog layout can serve under
    ''' different menu names.
    ''' </summary>
    Public Sub New(title As String)
        InitializeComponent()
        Me.Text = title
    End Sub

    Private Sub DlgBooleanData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(CmbSource)
        StuffComboWithChannelTitles(CmbTarget)
        ' Source and target both start on the active channel, so by default the correction
        ' rewrites the tested channel itself; ChkSelected starts from zCursor.Selected.
        CmbSource.Text = ALVAREL.Units(ALVAREL.Active)
        CmbTarget.Text = ALVAREL.Units(ALVAREL.Active)
        CmbOperator.Text = ">"
        ChkSelected.Checked = zCursor.Selected
    End Sub

    Public Function Read() As String
        Dim s As String = "correction boolean "
        If ChkSelected.Checked Then s &= "selected" Else s &= "all_samples"
        s &= " source_channel " & CmbSource.Text & " target_channel " & CmbTarget.Text
        s &= " slope " & Trim(TxtSlope.Text) & " intercept " & Trim(TxtIntercept.Text)
        ' Example: all_samples, source and target "temp", slope 2, intercept 0, ">" and 30 give
        ' "correction boolean all_samples source_channel temp target_channel temp slope 2
        ' intercept 0 if data > 30".
        s &= " if data " & CmbOperator.Text & " " & Trim(TxtValue.Text)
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
