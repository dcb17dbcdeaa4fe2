<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgEqualize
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
        Me.CmbCriterion = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmbComparator = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtValue = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CmbSelection = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtPercent = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 274)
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
        Me.Label1.Location = New System.Drawing.Point(12, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Channel 1"
        'CmbChannel1
        Me.CmbChannel1.FormattingEnabled = True
        Me.CmbChannel1.Location = New System.Drawing.Point(190, 18)
        Me.CmbChannel1.Name = "CmbChannel1"
        Me.CmbChannel1.Size = New System.Drawing.Size(170, 24)
        Me.CmbChannel1.TabIndex = 3
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Channel 2"
        'CmbChannel2
        Me.CmbChannel2.FormattingEnabled = True
        Me.CmbChannel2.Location = New System.Drawing.Point(190, 50)
        Me.CmbChannel2.Name = "CmbChannel2"
        Me.CmbChannel2.Size = New System.Drawing.Size(170, 24)
        Me.CmbChannel2.TabIndex = 5
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(123, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Criterion channel"
        'CmbCriterion
        Me.CmbCriterion.FormattingEnabled = True
        Me.CmbCriterion.Location = New System.Drawing.Point(190, 82)
        Me.CmbCriterion.Name = "CmbCriterion"
        Me.CmbCriterion.Size = New System.Drawing.Size(170, 24)
        Me.CmbCriterion.TabIndex = 7
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 117)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Comparison"
        'CmbComparator
        Me.CmbComparator.FormattingEnabled = True
        Me.CmbComparator.Items.AddRange(New Object() {"=", ">=", "<=", ">", "<", "<>"})
        Me.CmbComparator.Location = New System.Drawing.Point(190, 114)
        Me.CmbComparator.Name = "CmbComparator"
        Me.CmbComparator.Size = New System.Drawing.Size(170, 24)
        Me.CmbComparator.TabIndex = 9
        Me.CmbComparator.Text = "="
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(109, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Criterion value"
        'TxtValue
        Me.TxtValue.Location = New System.Drawing.Point(190, 146)
        Me.TxtValue.Name = "TxtValue"
        Me.TxtValue.Size = New System.Drawing.Size(170, 22)
        Me.TxtValue.TabIndex = 11
        Me.TxtValue.Text = "1"
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 181)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(144, 17)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Part of each section"
        'CmbSelection
        Me.CmbSelection.FormattingEnabled = True
        Me.CmbSelection.Items.AddRange(New Object() {"middle", "level", "zenith", "nadir"})
        Me.CmbSelection.Location = New System.Drawing.Point(190, 178)
        Me.CmbSelection.Name = "CmbSelection"
        Me.CmbSelection.Size = New System.Drawing.Size(170, 24)
        Me.CmbSelection.TabIndex = 13
        Me.CmbSelection.Text = "middle"
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 213)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(130, 17)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Percent of section"
        'TxtPercent
        Me.TxtPercent.Location = New System.Drawing.Point(190, 210)
        Me.TxtPercent.Name = "TxtPercent"
        Me.TxtPercent.Size = New System.Drawing.Size(170, 22)
        Me.TxtPercent.TabIndex = 15
        Me.TxtPercent.Text = "50"
        'Label8
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 245)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(95, 17)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Interpolation"
        'CmbInterpolation
        Me.CmbInterpolation.FormattingEnabled = True
        Me.CmbInterpolation.Items.AddRange(New Object() {"linear", "catmull_rom_spline"})
        Me.CmbInterpolation.Location = New System.Drawing.Point(190, 242)
        Me.CmbInterpolation.Name = "CmbInterpolation"
        Me.CmbInterpolation.Size = New System.Drawing.Size(170, 24)
        Me.CmbInterpolation.TabIndex = 17
        Me.CmbInterpolation.Text = "linear"
        'DlgEqualize
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 322)
        Me.Controls.Add(Me.CmbInterpolation)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxtPercent)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.CmbSelection)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtValue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmbComparator)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmbCriterion)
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
        Me.Name = "DlgEqualize"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Equalize Channels"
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
    Friend WithEvents CmbCriterion As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CmbComparator As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtValue As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents CmbSelection As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TxtPercent As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents CmbInterpolation As ComboBox
End Class
