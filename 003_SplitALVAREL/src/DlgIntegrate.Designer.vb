<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgIntegrate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtOutput = New System.Windows.Forms.TextBox()
        Me.BtnCopyToClipboard = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.List1 = New System.Windows.Forms.CheckedListBox()
        Me.BtnUp = New System.Windows.Forms.Button()
        Me.BtnDown = New System.Windows.Forms.Button()
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbDestination = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbKNum = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(379, 329)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 14
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Text = "Output"
        Me.Label3.Location = New System.Drawing.Point(12, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 0
        '
        'TxtOutput
        '
        Me.TxtOutput.Multiline = True
        Me.TxtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtOutput.Location = New System.Drawing.Point(12, 28)
        Me.TxtOutput.Name = "TxtOutput"
        Me.TxtOutput.Size = New System.Drawing.Size(260, 300)
        Me.TxtOutput.TabIndex = 1
        '
        'BtnCopyToClipboard
        '
        Me.BtnCopyToClipboard.Text = "Copy to Clipboard"
        Me.BtnCopyToClipboard.Location = New System.Drawing.Point(12, 334)
        Me.BtnCopyToClipboard.Name = "BtnCopyToClipboard"
        Me.BtnCopyToClipboard.Size = New System.Drawing.Size(120, 23)
        Me.BtnCopyToClipboard.TabIndex = 2
        Me.BtnCopyToClipboard.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Write These Results"
        Me.Label2.Location = New System.Drawing.Point(290, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 13)
        Me.Label2.TabIndex = 3
        '
        'List1
        '
        Me.List1.FormattingEnabled = True
        Me.List1.Location = New System.Drawing.Point(290, 28)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(152, 199)
        Me.List1.TabIndex = 4
        '
        'BtnUp
        '
        Me.BtnUp.Text = "UP"
        Me.BtnUp.Location = New System.Drawing.Point(450, 28)
        Me.BtnUp.Name = "BtnUp"
        Me.BtnUp.Size = New System.Drawing.Size(75, 23)
        Me.BtnUp.TabIndex = 5
        Me.BtnUp.UseVisualStyleBackColor = True
        '
        'BtnDown
        '
        Me.BtnDown.Text = "DOWN"
        Me.BtnDown.Location = New System.Drawing.Point(450, 57)
        Me.BtnDown.Name = "BtnDown"
        Me.BtnDown.Size = New System.Drawing.Size(75, 23)
        Me.BtnDown.TabIndex = 6
        Me.BtnDown.UseVisualStyleBackColor = True
        '
        'BtnReset
        '
        Me.BtnReset.Text = "Reset"
        Me.BtnReset.Location = New System.Drawing.Point(450, 86)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(75, 23)
        Me.BtnReset.TabIndex = 7
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'BtnExecute
        '
        Me.BtnExecute.Text = "EXECUTE"
        Me.BtnExecute.Location = New System.Drawing.Point(450, 204)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(75, 23)
        Me.BtnExecute.TabIndex = 8
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Text = "To Destination"
        Me.Label1.Location = New System.Drawing.Point(290, 239)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 9
        '
        'CmbDestination
        '
        Me.CmbDestination.FormattingEnabled = True
        Me.CmbDestination.Items.AddRange(New Object() {"Spreadsheet", "String", "Clipboard", "User_Constant", "Output_Only"})
        Me.CmbDestination.Text = "Spreadsheet"
        Me.CmbDestination.Location = New System.Drawing.Point(415, 236)
        Me.CmbDestination.Name = "CmbDestination"
        Me.CmbDestination.Size = New System.Drawing.Size(110, 21)
        Me.CmbDestination.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Text = "To User K# Starting at"
        Me.Label5.Location = New System.Drawing.Point(290, 266)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 13)
        Me.Label5.TabIndex = 11
        '
        'CmbKNum
        '
        Me.CmbKNum.FormattingEnabled = True
        Me.CmbKNum.Location = New System.Drawing.Point(415, 263)
        Me.CmbKNum.Name = "CmbKNum"
        Me.CmbKNum.Size = New System.Drawing.Size(110, 21)
        Me.CmbKNum.TabIndex = 12
        '
        'DlgIntegrate
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(537, 370)
        Me.Controls.Add(Me.CmbKNum)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmbDestination)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.BtnReset)
        Me.Controls.Add(Me.BtnDown)
        Me.Controls.Add(Me.BtnUp)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnCopyToClipboard)
        Me.Controls.Add(Me.TxtOutput)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgIntegrate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Integral"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtOutput As TextBox
    Friend WithEvents BtnCopyToClipboard As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents List1 As CheckedListBox
    Friend WithEvents BtnUp As Button
    Friend WithEvents BtnDown As Button
    Friend WithEvents BtnReset As Button
    Friend WithEvents BtnExecute As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CmbDestination As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CmbKNum As ComboBox
End Class
