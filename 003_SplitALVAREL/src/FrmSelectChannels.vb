''' <summary>
''' Lets the user choose which channels of the loaded ALVAREL data to process, and in which output
''' form. Load fills a sorted checked list with the ALVAREL.Units names. The selection buttons check
''' or uncheck items by fixed name prefixes, by a typed start, end or substring, or by an animal
''' number, acting on whatever is listed at that moment. Execute copies the checked names into the
''' shared SelectedChannelNames array, clears Scratch.Cancel and sets Scratch.JustAString to
''' "alvarel" or "csv"; Cancel, or closing the form any other way after Load, leaves Scratch.Cancel
''' true.
''' </summary>
Public Class FrmSelectChannels

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        ' Resizing to ALVAREL.Channels + 1 empty slots drops any names kept from an earlier
        ' Execute, so callers see no selection.
        ReDim SelectedChannelNames(ALVAREL.Channels)
        Scratch.Cancel = True
        Me.Close()
    End Sub

    Private Sub FrmSelectChannels_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        ' With zero channels the list is left as it is and the array is not resized.
        If ALVAREL.Channels > 0 Then
            CheckedListBox1.Items.Clear()
            For i = 0 To ALVAREL.Channels - 1
                CheckedListBox1.Items.Add(ALVAREL.Units(i))
            Next
            ReDim SelectedChannelNames(ALVAREL.Channels)
            ' Sorting after the fill reorders the list alphabetically, so list positions differ
            ' from ALVAREL.Units indices. Execute therefore passes names, not indices.
            CheckedListBox1.Sorted = True
        End If
        ' Cancel is set here on every load, so only Execute can clear it; closing the window from
        ' its title bar counts as a cancel.
        Scratch.Cancel = True
    End Sub

    Private Sub BtnSelectAll_Click(sender As Object, e As EventArgs) Handles BtnSelectAll.Click
        Dim bl As Boolean = True
        For i = 0 To CheckedListBox1.Items.Count - 1
            CheckedListBox1.SetItemChecked(i, bl)
        Next
    End Sub

    Private Sub BtnSelectNone_Click(sender As Object, e As EventArgs) Handles BtnSelectNone.Click
        Dim bl As Boolean = False
        For i = 0 To CheckedListBox1.Items.Count - 1
            CheckedListBox1.SetItemChecked(i, bl)
        Next
    End Sub

    Private Sub BtnSelectInvert_Click(sender As Object, e As EventArgs) Handles BtnSelectInvert.Click
        Dim bl As Boolean
        For i = 0 To CheckedListBox1.Items.Count - 1
            ' Only the Checked state counts as selected, so an Indeterminate item becomes Checked.
            If (CheckedListBox1.GetItemCheckState(i) = CheckState.Checked) Then
                bl = False
            Else
                bl = True
            End If
            CheckedListBox1.SetItemChecked(i, bl)
        Next
    End Sub

    Private Sub BtnBehavior_Click(sender As Object, e As EventArgs) Handles BtnBehavior.Click
        Dim bl As Boolean
        Dim unit As String
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            ' Resetting bl for each item means unmatched channels get unchecked, so this button
            ' replaces the selection rather than adding to it.
            bl = False
            'Behavior
            If InStr(unit, "wheel") = 1 Then bl = True
            If InStr(unit, "food") = 1 Then bl = True
            If InStr(unit, "xpo") = 1 Then bl = True
            If InStr(unit, "ypo") = 1 Then bl = True
            If InStr(unit, "zpo") = 1 Then bl = True
            If InStr(unit, "bodym") = 1 Then bl = True
            If InStr(unit, "water") = 1 Then bl = True
            If InStr(unit, "envirolight") = 1 Then bl = True
            If InStr(unit, "envirotemp") = 1 Then bl = True
            CheckedListBox1.SetItemChecked(i, bl)
        Next
    End Sub

    Private Sub BtnExecute_Click(sender As Object, e As EventArgs) Handles BtnExecute.Click
        Dim len As Integer = 0
        ' Every pass starts from an array of ALVAREL.Channels + 1 empty slots, so a name from a
        ' previous pass never survives.
        ReDim SelectedChannelNames(ALVAREL.Channels)
        For i = 0 To CheckedListBox1.Items.Count - 1
            If CheckedListBox1.GetItemCheckState(i) = CheckState.Checked Then
                SelectedChannelNames(len) = CheckedListBox1.Items(i).ToString
                len += 1
            End If
        Next
        If len > 0 Then
            ' Trims the upper bound to len, leaving len + 1 slots with the last one empty; with
            ' three checked names, slots 0 to 2 hold them and slot 3 is Nothing. With none
            ' checked, the array keeps its Channels + 1 empty slots.
            ReDim Preserve SelectedChannelNames(len)
        End If
        Scratch.Cancel = False
        'CONTINUE WITH PROGRAM
        Scratch.JustAString = "alvarel"
        ' The output form stays alvarel unless the CSV option is chosen.
        If RadCSV.Checked = True Then
            Scratch.JustAString = "csv"
        End If
        Me.Close()
    End Sub

    Private Sub BtnEE_Click(sender As Object, e As EventArgs) Handles BtnEE.Click
        Dim bl As Boolean
        Dim unit As String
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            bl = False
            'energetic variables
            If InStr(unit, "wheel") = 1 Then bl = True
            If InStr(unit, "ped") = 1 Then bl = True
            If InStr(unit, "food") = 1 Then bl = True
            If InStr(unit, "bodym") = 1 Then bl = True
            If InStr(unit, "water") = 1 Then bl = True
            If InStr(unit, "envirolight") = 1 Then bl = True
            If InStr(unit, "envirotemp") = 1 Then bl = True
            If InStr(unit, "quiet") = 1 Then bl = True
            ' The nested chain tests for kcal, then ee, then watt, then any name beginning with j;
            ' one match is enough.
            If InStr(unit, "kcal") = 1 Then
                bl = True
            Else
                If InStr(unit, "ee") = 1 Then
                    bl = True
                Else
                    If InStr(unit, "watt") = 1 Then
                        bl = True
                    Else
                        If InStr(unit, "j") = 1 Then
                            bl = True
                        End If
                    End If
                End If
            End If
            If InStr(unit, "all") = 1 Then bl = True
            ' An rq channel is taken only when "_a" and "_b" appear nowhere in its name, so "rq"
            ' is taken but "rq_a" is not.
            If (InStr(unit, "rq") = 1) And (InStr(unit, "_a") < 1) And (InStr(unit, "_b") < 1) Then bl = True
            ' Unlike the Behavior button, this only ever checks items, adding to the current
            ' selection; the filter buttons below work the same way.
            If bl = True Then CheckedListBox1.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub BtnReal_Click(sender As Object, e As EventArgs) Handles BtnReal.Click
        Dim unit As String
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            If InStr(unit, "rt_") = 1 Then CheckedListBox1.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub BtnAnimal_Click(sender As Object, e As EventArgs) Handles BtnAnimal.Click
        Dim unit As String
        Dim pivot As Integer
        ' Val reads the leading number of the combo text; text without one gives 0, which no
        ' channel can match because of the range test below.
        Dim num As Integer = CInt(Val(CmbAnimal.Text))
        Dim animal As String
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            ' The animal number is read from after the last underscore, which must not be the
            ' final character.
            pivot = InStrRev(unit, "_")
            If (pivot > 0) And (pivot < Len(unit)) Then
                animal = Mid(unit, pivot + 1, 4)
                ' Val reads the leading digits of up to four characters, so "wheel_12" yields 12
                ' and "food_7b" yields 7; only values from 1 to 1024 are accepted.
                If (Val(animal) > 0) And (Val(animal) < 1025) Then
                    pivot = CInt(Val(animal))
                    If pivot = num Then CheckedListBox1.SetItemChecked(i, True)
                End If
            End If
        Next
    End Sub

    Private Sub BtnStartsWith_Click(sender As Object, e As EventArgs) Handles BtnStartsWith.Click
        Dim unit As String
        Dim pivot As Integer
        Dim searchstring As String = Trim(LCase(TxtStartsWith.Text))
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            ' An empty search box makes InStr return 1, so every item is checked.
            pivot = InStr(unit, searchstring)
            If pivot = 1 Then CheckedListBox1.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub BtnEndsWith_Click(sender As Object, e As EventArgs) Handles BtnEndsWith.Click
        Dim unit As String
        Dim pivot As Integer
        Dim searchstring As String = Trim(LCase(TxtEndsWith.Text))
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            pivot = InStrRev(unit, searchstring)
            ' The last match must start at Len(unit) - Len(searchstring) + 1; for "wheel_a" and
            ' "_a" that is 7 - 2 + 1 = 6, which is where InStrRev finds it.
            If (pivot > 0) AndAlso (pivot = (Len(unit) - Len(searchstring) + 1)) Then CheckedListBox1.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub BtnContains_Click(sender As Object, e As EventArgs) Handles BtnContains.Click
        Dim unit As String
        Dim pivot As Integer
        Dim searchstring As String = Trim(LCase(txtContains.Text))
        For i = 0 To CheckedListBox1.Items.Count - 1
            unit = LCase(CheckedListBox1.Items.Item(i).ToString())
            ' As with the starts-with search, an empty box matches at position 1 and checks every
            ' item.
            pivot = InStr(unit, searchstring)
            If pivot > 0 Then CheckedListBox1.SetItemChecked(i, True)
        Next
    End Sub

End Class
