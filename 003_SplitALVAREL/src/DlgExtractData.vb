Public Class DlgExtractData

    Private Sub DlgExtractData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        StuffComboWithChannelTitles(CmbSource)
        CmbSource.Text = ALVAREL.Units(ALVAREL.Active)
        StuffComboWithCriterionChannelTitles(CmbCriterion)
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
    ''' "extract_data source_channel s criterion_channel k from a to b extraction_proc p
    ''' percentage n destination d": one column per criterion value from a to b.
    ''' </summary>
    Public Function Read() As String
        Return "extract_data source_channel " & CmbSource.Text & " criterion_channel " & CmbCriterion.Text &
            " from " & TxtFrom.Text & " to " & TxtTo.Text & " extraction_proc " & CmbProcedure.Text &
            " percentage " & TxtPercent.Text & " destination " & CmbDestination.Text
    End Function

End Class
