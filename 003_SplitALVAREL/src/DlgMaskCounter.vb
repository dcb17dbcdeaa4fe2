''' <summary>
''' Builds the mask_counter command. Load fills the counter combo with all channel titles, starting
''' on the active channel, and the mask combo with criterion channel titles. Read joins the fields
''' with single spaces: counter "cnt", mask "valve", "==" and 2 give "mask_counter counter_channel
''' cnt mask_if valve == 2".
''' </summary>
Public Class DlgMaskCounter

    Private Sub DlgMaskCounter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(CmbCounter)
        CmbCounter.Text = ALVAREL.Units(ALVAREL.Active)
        StuffComboWithCriterionChannelTitles(CmbMask)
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
    ''' "mask_counter counter_channel c mask_if m op value". Equality is offered as "==", since
    ''' the parser removes a lone " = ".
    ''' </summary>
    Public Function Read() As String
        Return "mask_counter counter_channel " & CmbCounter.Text & " mask_if " & CmbMask.Text &
            " " & CmbOperator.Text & " " & TxtValue.Text
    End Function

End Class
