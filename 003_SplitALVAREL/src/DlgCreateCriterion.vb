''' <summary>
''' Builds the "create_criterion" command: a new channel that holds the criterion value where the
''' source channel meets the condition and 0 elsewhere.
''' </summary>
Public Class DlgCreateCriterion

    Public Sub New()
        InitializeComponent()
        StuffComboWithChannelTitles(CmbSource)
        CmbOperator.Text = ">"
    End Sub

    ''' <summary>The macro command that Interpret_Create_Criterion runs.</summary>
    Public Function Read() As String
        Return "create_criterion channel " & Replace(Trim(TxtName.Text), " ", "_") &
            " source_channel " & CmbSource.Text & " " & CmbOperator.Text & " " & Trim(TxtLimit.Text) &
            " criterion_value " & Trim(TxtValue.Text)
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
