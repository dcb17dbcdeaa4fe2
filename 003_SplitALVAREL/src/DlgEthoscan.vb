''' <summary>
''' EthoScan report of one animal of a Promethion file, sent to the spreadsheet, the clipboard,
''' the macro string or a file beside the data file.
''' </summary>
Public Class DlgEthoscan

    Public Sub New()
        InitializeComponent()
        ' The animals are the channel suffixes _1 to _64 present in the file, as "animals all"
        ' takes them.
        For i As Integer = 1 To 64
            If ExistsSuffix(i) Then CmbAnimal.Items.Add(Format(i))
        Next
        If CmbAnimal.Items.Count > 0 Then CmbAnimal.Text = CmbAnimal.Items(0).ToString
    End Sub

    ''' <summary>"make_ethoscan animal n destination d", with no_wheel when ticked.</summary>
    Public Function Read() As String
        Dim s As String = String.Format("make_ethoscan animal {0} destination {1}", Trim(CmbAnimal.Text), Trim(CmbDestination.Text))
        If ChkNoWheel.Checked Then s &= " no_wheel"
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
