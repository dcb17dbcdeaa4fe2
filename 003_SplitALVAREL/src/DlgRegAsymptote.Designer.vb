<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgRegAsymptote
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgRegAsymptote))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.BtnCopyToClipboard = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbKNum = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtOutput = New System.Windows.Forms.TextBox()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnDown = New System.Windows.Forms.Button()
        Me.BtnUp = New System.Windows.Forms.Button()
        Me.CmbDestination = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.List1 = New System.Windows.Forms.CheckedListBox()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(444, 463)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(101, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(89, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(4, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'BtnReset
        '
        Me.BtnReset.Location = New System.Drawing.Point(552, 248)
        Me.BtnReset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(86, 38)
        Me.BtnReset.TabIndex = 48
        Me.BtnReset.Text = "Reset"
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'BtnCopyToClipboard
        '
        Me.BtnCopyToClipboard.Image = CType(resources.GetObject("BtnCopyToClipboard.Image"), System.Drawing.Image)
        Me.BtnCopyToClipboard.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCopyToClipboard.Location = New System.Drawing.Point(376, 466)
        Me.BtnCopyToClipboard.Margin = New System.Windows.Forms.Padding(4)
        Me.BtnCopyToClipboard.Name = "BtnCopyToClipboard"
        Me.BtnCopyToClipboard.Size = New System.Drawing.Size(52, 33)
        Me.BtnCopyToClipboard.TabIndex = 47
        Me.BtnCopyToClipboard.Text = "<-"
        Me.BtnCopyToClipboard.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCopyToClipboard.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(398, 423)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(149, 17)
        Me.Label5.TabIndex = 46
        Me.Label5.Text = "To User K# Starting at"
        '
        'CmbKNum
        '
        Me.CmbKNum.FormattingEnabled = True
        Me.CmbKNum.Location = New System.Drawing.Point(556, 419)
        Me.CmbKNum.Margin = New System.Windows.Forms.Padding(4)
        Me.CmbKNum.Name = "CmbKNum"
        Me.CmbKNum.Size = New System.Drawing.Size(84, 24)
        Me.CmbKNum.TabIndex = 45
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(110, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(337, 25)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "Regression graph && residuals go here"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(13, 13)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(627, 123)
        Me.PictureBox1.TabIndex = 43
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 144)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 17)
        Me.Label3.TabIndex = 42
        Me.Label3.Text = "Output"
        '
        'TxtOutput
        '
        Me.TxtOutput.Location = New System.Drawing.Point(13, 164)
        Me.TxtOutput.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtOutput.Multiline = True
        Me.TxtOutput.Name = "TxtOutput"
        Me.TxtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtOutput.Size = New System.Drawing.Size(355, 334)
        Me.TxtOutput.TabIndex = 41
        '
        'BtnExecute
        '
        Me.BtnExecute.Location = New System.Drawing.Point(550, 331)
        Me.BtnExecute.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(89, 42)
        Me.BtnExecute.TabIndex = 40
        Me.BtnExecute.Text = "EXECUTE"
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(388, 144)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 17)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Write These Results"
        '
        'BtnDown
        '
        Me.BtnDown.Location = New System.Drawing.Point(554, 206)
        Me.BtnDown.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnDown.Name = "BtnDown"
        Me.BtnDown.Size = New System.Drawing.Size(86, 38)
        Me.BtnDown.TabIndex = 38
        Me.BtnDown.Text = "DOWN"
        Me.BtnDown.UseVisualStyleBackColor = True
        '
        'BtnUp
        '
        Me.BtnUp.Location = New System.Drawing.Point(552, 164)
        Me.BtnUp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnUp.Name = "BtnUp"
        Me.BtnUp.Size = New System.Drawing.Size(87, 38)
        Me.BtnUp.TabIndex = 37
        Me.BtnUp.Text = "UP"
        Me.BtnUp.UseVisualStyleBackColor = True
        '
        'CmbDestination
        '
        Me.CmbDestination.FormattingEnabled = True
        Me.CmbDestination.Items.AddRange(New Object() {"Spreadsheet", "String", "Clipboard", "User_Constant", "Output_Only"})
        Me.CmbDestination.Location = New System.Drawing.Point(505, 387)
        Me.CmbDestination.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmbDestination.Name = "CmbDestination"
        Me.CmbDestination.Size = New System.Drawing.Size(133, 24)
        Me.CmbDestination.TabIndex = 36
        Me.CmbDestination.Text = "Spreadsheet"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(398, 391)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 17)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "To Destination"
        '
        'List1
        '
        Me.List1.FormattingEnabled = True
        Me.List1.Location = New System.Drawing.Point(392, 164)
        Me.List1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(152, 208)
        Me.List1.TabIndex = 34
        '
        'DlgRegAsymptote
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(655, 514)
        Me.Controls.Add(Me.BtnReset)
        Me.Controls.Add(Me.BtnCopyToClipboard)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmbKNum)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtOutput)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnDown)
        Me.Controls.Add(Me.BtnUp)
        Me.Controls.Add(Me.CmbDestination)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgRegAsymptote"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DlgRegAsymptote"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents BtnReset As Button
    Friend WithEvents BtnCopyToClipboard As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents CmbKNum As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtOutput As TextBox
    Friend WithEvents BtnExecute As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnDown As Button
    Friend WithEvents BtnUp As Button
    Friend WithEvents CmbDestination As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents List1 As CheckedListBox
End Class
