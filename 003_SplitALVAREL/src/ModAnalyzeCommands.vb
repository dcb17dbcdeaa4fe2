Imports LibExpeDataUI

''' <summary>
''' Each command function returns command text, or "" when the user cancels, the input is rejected,
''' or the function has already done its work itself.
''' </summary>
Module ModAnalyzeCommands
    ''' <summary>
    ''' Name holds a dot-separated path such as "Selection.Find.Lowest SubSelection"; the attribute
    ''' may only be placed on methods.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class AnalyzeCommandAttribute
        Inherits Attribute
        ''' <summary>
        ''' The full dot-separated path, stored exactly as passed to the constructor with no check
        ''' of its form; the field is public, so it can also be reassigned after construction.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' The single positional argument fills Name, so
        ''' &lt;AnalyzeCommandAttribute("Transform.Undo")&gt; gives a Name of "Transform.Undo".
        ''' </summary>
        Public Sub New(n As String)
            Name = n
        End Sub
    End Class

#Region "Transform"

    <AnalyzeCommandAttribute("Selection.Change Left (Start) of This Selection")>
    Public Function AnaTransformLeft(sender As Object, args As GraphEventArgs) As String

        Dim dlg As New DlgSimpleInput("Change Selection Left (Start)", "Samples")
        ' Default offset of -1 samples; the entered text is appended to the command unchecked.
        dlg.TextBox1.Text = "-1"
        ' Any result other than OK, including closing the box, falls through to the empty return,
        ' so no command is produced.
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Keyword and value are joined by one space, so the default entry gives "selection
            ' change_left -1".
            Return "selection change_left " & dlg.Read()
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Change Right (End) of This Selection")>
    Public Function AnaTransformRight(sender As Object, args As GraphEventArgs) As String

        ' Mirrors the left-edge command: the same default and flow, with only the title and the
        ' command keyword changed.
        Dim dlg As New DlgSimpleInput("Change Selection Right (End)", "Samples")
        dlg.TextBox1.Text = "-1"
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' An entry of 5, for example, produces "selection change_right 5".
            Return "selection change_right " & dlg.Read()
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Store Selection Location")>
    Public Function AnaTransformSelectionStore(sender As Object, args As GraphEventArgs) As String
        ' No dialog is shown, so this returns its fixed command text on every call.
        Return "selection store"
    End Function
    <AnalyzeCommandAttribute("Selection.Restore Previous Location")>
    Public Function AnaTransformSelectionRestore(sender As Object, args As GraphEventArgs) As String
        ' Like the store command, this takes no input and has no cancel path.
        Return "selection restore"
    End Function
    <AnalyzeCommandAttribute("Selection.Find.Most Level SubSelection")>
    Public Function AnaSelectionLevel(sender As Object, args As GraphEventArgs) As String

        ' The window must lie in 3..max, and the default is half of max. Example: a selection from
        ' sample 100 to 120 gives max 17 and default 8.
        Dim max As Integer = zCursor.ToSample - zCursor.FromSample - 3
        ' Str puts a leading space before a non-negative number, so a max of 17 shows in the title
        ' as "(3 - 17)".
        Dim dlg As New DlgSimpleInput("Most Level Consecutive Samples (3 -" & Str(max) & ")", "Samples")
        dlg.TextBox1.Text = Format(max \ 2, "")
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The parsed number is used only for the range check; the raw dialog text, not n, is
            ' what goes into the macro.
            Dim n As Integer = GetValue(dlg.Read(), 0)
            ' When max is below 3 no entry can pass: a selection from 100 to 104 gives max 1, and
            ' every value is rejected here.
            If n < 3 Or n > max Then
                ' After the message the function returns at once, so no macro runs for a rejected
                ' width.
                MsgBox("Not a valid choice: " & dlg.Read)
                Return ""
            End If

            Dim tmp As String
            ' Both lines go out as one macro run here, which is why "" is returned even after OK.
            tmp = "findwindow level selected width " & dlg.Read() & vbCrLf
            ' Each line ends in vbCrLf, so the macro text holds two newline-terminated commands
            ' run in this order.
            tmp = tmp & "select data selected" & vbCrLf
            ExecuteInteractiveMacro(tmp)
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Find.Lowest SubSelection")>
    Public Function AnaSelectionNadir(sender As Object, args As GraphEventArgs) As String

        ' Same bounds as the level search: a selection from 0 to 50 gives max 47 and a default of
        ' 23.
        Dim max As Integer = zCursor.ToSample - zCursor.FromSample - 3
        Dim dlg As New DlgSimpleInput("Lowest Consecutive Samples (3 -" & Str(max) & ")", "Samples")
        dlg.TextBox1.Text = Format(max \ 2, "")
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim n As Integer = GetValue(dlg.Read(), 0)
            ' Same rejection rule as the level search, so for that 0 to 50 selection both 2 and 48
            ' are refused.
            If n < 3 Or n > max Then
                MsgBox("Not a valid choice: " & dlg.Read)
                Return ""
            End If
            Dim tmp As String
            ' Only the mode word nadir differs from the level search; the width text and the
            ' follow-up select line are identical.
            tmp = "findwindow nadir selected width " & dlg.Read() & vbCrLf
            tmp = tmp & "select data selected" & vbCrLf
            ExecuteInteractiveMacro(tmp)
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Find.Highest SubSelection")>
    Public Function AnaSelectionZenith(sender As Object, args As GraphEventArgs) As String

        ' Same bound and default as the other two searches, taken from the current cursor span.
        Dim max As Integer = zCursor.ToSample - zCursor.FromSample - 3
        Dim dlg As New DlgSimpleInput("Highest Consecutive Samples (3 -" & Str(max) & ")", "Samples")
        dlg.TextBox1.Text = Format(max \ 2, "")
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim n As Integer = GetValue(dlg.Read(), 0)
            If n < 3 Or n > max Then
                MsgBox("Not a valid choice: " & dlg.Read)
                Return ""
            End If
            Dim tmp As String
            ' Only the mode word zenith differs; the macro is otherwise the same two lines.
            tmp = "findwindow zenith selected width " & dlg.Read() & vbCrLf
            tmp = tmp & "select data selected" & vbCrLf
            ExecuteInteractiveMacro(tmp)
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Mark.Selection Start")>
    Public Function AnaSelectionMarkStart(sender As Object, args As GraphEventArgs) As String
        Dim dlg As New DlgCombo("Selection Start", "Choose/Enter Marker")

        ' Clearing first keeps the list at exactly 36 entries, 26 letters and 10 digits, whatever
        ' the dialog held before.
        dlg.ComboBox1.Items.Clear()
        ' Offers A to Z, then 0 to 9, with A preselected; the dialog's text is passed on as it is.
        For i As Short = Asc("A") To Asc("Z")
            dlg.ComboBox1.Items.Add(Chr(i))
        Next i
        For i As Short = Asc("0") To Asc("9")
            dlg.ComboBox1.Items.Add(Chr(i))
        Next i
        dlg.ComboBox1.Text = "A"


        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Picking C, for example, gives "assign selection_start_marker C".
            Return "assign selection_start_marker " & dlg.Read()
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Mark.Selection End")>
    Public Function AnaSelectionMarkEnd(sender As Object, args As GraphEventArgs) As String
        Dim dlg As New DlgCombo("Selection End", "Choose/Enter Marker")

        dlg.ComboBox1.Items.Clear()
        ' Builds the same 36 choices as the start-marker command, in the same order.
        For i As Short = Asc("A") To Asc("Z")
            dlg.ComboBox1.Items.Add(Chr(i))
        Next i
        For i As Short = Asc("0") To Asc("9")
            dlg.ComboBox1.Items.Add(Chr(i))
        Next i
        dlg.ComboBox1.Text = "A"


        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Picking 7, for example, gives "assign selection_end_marker 7".
            Return "assign selection_end_marker " & dlg.Read()
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Mark.Selection Midpoint")>
    Public Function AnaSelectionMarkMid(sender As Object, args As GraphEventArgs) As String
        ' Third copy of the marker dialog; only the title and the command keyword differ from
        ' start and end.
        Dim dlg As New DlgCombo("Selection Midpoint", "Choose/Enter Marker")

        dlg.ComboBox1.Items.Clear()
        For i As Short = Asc("A") To Asc("Z")
            dlg.ComboBox1.Items.Add(Chr(i))
        Next i
        For i As Short = Asc("0") To Asc("9")
            dlg.ComboBox1.Items.Add(Chr(i))
        Next i
        dlg.ComboBox1.Text = "A"


        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The default choice gives "assign selection_mid_marker A".
            Return "assign selection_mid_marker " & dlg.Read()
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Selection.Delete!")>
    Public Function AnaSelectionDelete(sender As Object, args As GraphEventArgs) As String
        Dim resp As MsgBoxResult
        ' The command is returned only on an explicit Yes, because the message states that the
        ' deletion cannot be undone.
        resp = MsgBox("WARNING!" & vbCrLf & vbCrLf & _
                      "This operation DELETES ALL CHANNELS across this selection" & vbCrLf & _
                      "and is NOT REVERSIBLE! In addition, unless the selection" & vbCrLf & _
                      "is at the start or end of the file, timestamp data will be corrupted!" & vbCrLf & vbCrLf & _
                      "Proceed anyway?", MsgBoxStyle.YesNo)
        ' With the YesNo style the only other result is No, which falls through to the empty
        ' return.
        If resp = MsgBoxResult.Yes Then
            Return "delete all_data selected"
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Transform.Undo")>
    Public Function AnaTransformUndo(sender As Object, args As GraphEventArgs) As String
        Return "undo"
    End Function
    <AnalyzeCommandAttribute("Transform.Zero Channel With This Selection")>
    Public Function AnaTransformZero(sender As Object, args As GraphEventArgs) As String
        ' Acts on the current selection and needs no input, so the command is returned on every
        ' call.
        Return "correction zero_channel selected"
    End Function
    <AnalyzeCommandAttribute("Transform.Span Channel With This Selection")>
    Public Function AnaTransformSpan(sender As Object, args As GraphEventArgs) As String
        Dim dlg As New DlgSimpleInput("Enter value to span", "Span Value")

        ' Default shown in the box; whatever text is entered is passed on.
        dlg.TextBox1.Text = "0.2094"
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Read without parentheses is the same call; the default entry gives "correction
            ' span_channel selected span_value 0.2094".
            Return "correction span_channel selected span_value " & dlg.Read
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Transform.Replace Selection With Constant")>
    Public Function AnaTransformSelectionReplace(sender As Object, args As GraphEventArgs) As String

        Dim dlg As New DlgSimpleInput("Replace Selection With Constant", "Number")
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The entry follows "= " unchecked, so typing 0 yields "assign selected = 0".
            Return "assign selected = " & dlg.Read()
        End If
        Return ""
    End Function

    <AnalyzeCommandAttribute("Transform.Add or Subtract Constant to/from Selection")>
    Public Function AnaTransformSelectionAddSubtract(sender As Object, args As GraphEventArgs) As String

        Dim dlg As New DlgSimpleInput("Add/Subtract Constant", "Number")
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Slope 1 keeps each value, so only the intercept shifts it: an entry of -2 turns 5
            ' into 3.
            Return "transform linear selected slope 1 intercept " & dlg.Read()
        End If
        Return ""
    End Function
    <AnalyzeCommandAttribute("Transform.Interpolate Across This Selection")>
    Public Function AnaTransformInterpolate(sender As Object, args As GraphEventArgs) As String

        ' Fixed text with no dialog, returned on every call.
        Return "interpolate linear selected"
    End Function
#End Region
#Region "Extract"
    <AnalyzeCommandAttribute("Extract.Mean")>
    Public Function AnaExtractMean(sender As Object, args As GraphEventArgs) As String

        ' Shows the default form instance modally; its result is not examined, and "" is returned
        ' because the dialog does the work itself.
        DlgMean.ShowDialog()

        Return ""

    End Function
    <AnalyzeCommandAttribute("Extract.Regression")>
    Public Function AnaExtractRegression(sender As Object, args As GraphEventArgs) As String

        'Show options dlg
        Dim optDlg As New DlgSlopeOptions
        ' Cancelling returns before the model value is read, so no regression dialog opens.
        If optDlg.ShowDialog() <> DialogResult.OK Then Return ""

        ' Read once the options dialog has closed with OK. Model 1 opens no dialog, and values
        ' outside 0 to 2 do nothing.
        Select Case RegParams.Model
            Case 0
                ' Model 0 opens the linear regression dialog, whose result is ignored like the
                ' others.
                DlgRegLinear.ShowDialog()
            Case 1
                MsgBox("Not yet implemented")
            Case 2
                ' Model 2 opens the asymptote dialog; as with model 0, nothing is returned from
                ' it.
                DlgRegAsymptote.ShowDialog()
        End Select

        ' Every path through this function returns "", since any work happens inside the dialogs.
        Return ""

    End Function
    <AnalyzeCommandAttribute("Extract.Integral")>
    Public Function AnaExtractIntegral(sender As Object, args As GraphEventArgs) As String

        'show options dlg
        Dim OptDlg As New DlgIntegrateParams

        ' Cancelling the options skips the integration dialog.
        If OptDlg.ShowDialog() <> DialogResult.OK Then Return ""

        ' Reached only after the options dialog closed with OK; its own dialog result is not used.
        DlgIntegrate.ShowDialog()

        Return ""

    End Function

#End Region
End Module
