<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgEqualizeChannels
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
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbChannel1 = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmbChannel2 = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbMarker1 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmbMarker2 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbSelection = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtPercent = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CmbInterpolation = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        'TableLayoutPanel1
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 247)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        'Cancel_Button
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(4, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        'OK_Button
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(101, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(89, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Channel 1"
        'CmbChannel1
        Me.CmbChannel1.FormattingEnabled = True
        Me.CmbChannel1.Location = New System.Drawing.Point(190, 15)
        Me.CmbChannel1.Name = "CmbChannel1"
        Me.CmbChannel1.Size = New System.Drawing.Size(170, 24)
        Me.CmbChannel1.TabIndex = 3
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Channel 2"
        'CmbChannel2
        Me.CmbChannel2.FormattingEnabled = True
        Me.CmbChannel2.Location = New System.Drawing.Point(190, 47)
        Me.CmbChannel2.Name = "CmbChannel2"
        Me.CmbChannel2.Size = New System.Drawing.Size(170, 24)
        Me.CmbChannel2.TabIndex = 5
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Section start marker"
        'CmbMarker1
        Me.CmbMarker1.FormattingEnabled = True
        Me.CmbMarker1.Location = New System.Drawing.Point(190, 79)
        Me.CmbMarker1.Name = "CmbMarker1"
        Me.CmbMarker1.Size = New System.Drawing.Size(170, 24)
        Me.CmbMarker1.TabIndex = 7
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Section end marker"
        'CmbMarker2
        Me.CmbMarker2.FormattingEnabled = True
        Me.CmbMarker2.Location = New System.Drawing.Point(190, 111)
        Me.CmbMarker2.Name = "CmbMarker2"
        Me.CmbMarker2.Size = New System.Drawing.Size(170, 24)
        Me.CmbMarker2.TabIndex = 9
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Window"
        'CmbSelection
        Me.CmbSelection.FormattingEnabled = True
        Me.CmbSelection.Items.AddRange(New Object() {"middle", "most_level", "zenith", "nadir"})
        Me.CmbSelection.Location = New System.Drawing.Point(190, 143)
        Me.CmbSelection.Name = "CmbSelection"
        Me.CmbSelection.Size = New System.Drawing.Size(170, 24)
        Me.CmbSelection.TabIndex = 11
        Me.CmbSelection.Text = "middle"
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 178)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 17)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Window % of section"
        'TxtPercent
        Me.TxtPercent.Location = New System.Drawing.Point(190, 175)
        Me.TxtPercent.Name = "TxtPercent"
        Me.TxtPercent.Size = New System.Drawing.Size(170, 24)
        Me.TxtPercent.TabIndex = 13
        Me.TxtPercent.Text = "10"
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 210)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 17)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Interpolation"
        'CmbInterpolation
        Me.CmbInterpolation.FormattingEnabled = True
        Me.CmbInterpolation.Items.AddRange(New Object() {"linear", "catmull_rom_spline"})
        Me.CmbInterpolation.Location = New System.Drawing.Point(190, 207)
        Me.CmbInterpolation.Name = "CmbInterpolation"
        Me.CmbInterpolation.Size = New System.Drawing.Size(170, 24)
        Me.CmbInterpolation.TabIndex = 15
        Me.CmbInterpolation.Text = "linear"
        'DlgEqualizeChannels
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 295)
        Me.Controls.Add(Me.CmbInterpolation)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtPercent)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CmbSelection)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmbMarker2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmbMarker1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmbChannel2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbChannel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgEqualizeChannels"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Equalize Reference Sections"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CmbChannel1 As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CmbChannel2 As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CmbMarker1 As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CmbMarker2 As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CmbSelection As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtPercent As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents CmbInterpolation As ComboBox
End Class
