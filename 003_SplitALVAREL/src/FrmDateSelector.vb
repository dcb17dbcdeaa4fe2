''' <summary>
''' Modal dialog that warns a file's sample date is invalid or missing and returns a chosen date;
''' callers set an estimate with SetDate, show the form, then read GetDateSelected after OK.
''' </summary>
Public Class FrmDateSelector

    Private DateSelected As DateTime

    Private FileName As String

    Public Sub New(filename As String)
        MyBase.New()

        InitializeComponent()

        Me.FileName = filename

        Me.Initialize()

    End Sub

    ''' <summary>
    ''' Returns the value captured by the last ValueChanged event, not a fresh read of the picker.
    ''' </summary>
    Public Function GetDateSelected() As DateTime

        Return DateSelected

    End Function

    Public Sub SetDate(selectedDate As DateTime)

        ' Dates before the 1980 MinDate set in Initialize make the picker throw
        ' ArgumentOutOfRangeException.
        DateTimeSelected.Value = selectedDate

    End Sub

    Private Sub Initialize()

        DateTimeSelected.MinDate = New DateTime(1980, 1, 1)

        InfoMessage.Text = "The file " & FileName & " has an invalid or missing sample date. An estimated date is shown below. Select a new date if this one is incorrect, and press OK to continue." & vbCrLf & vbCrLf &
            "Macros are disabled for this file, but the data can still be viewed."

    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

        ' On a form shown with ShowDialog, setting DialogResult closes it and returns this value.
        DialogResult = DialogResult.OK

    End Sub

    Private Sub DateTimeSelected_ValueChanged(sender As Object, e As EventArgs) Handles DateTimeSelected.ValueChanged

        ' This handler is the only place DateSelected is updated.
        DateSelected = DateTimeSelected.Value

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

        DialogResult = DialogResult.Cancel

    End Sub
End Class
