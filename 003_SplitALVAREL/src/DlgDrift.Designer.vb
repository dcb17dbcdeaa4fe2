<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgDrift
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
        Me.RadBaseline = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbCriterion = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtValue = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbSearchType = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtPercent = New System.Windows.Forms.TextBox()
        Me.RadDestep = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtMaxStep = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        'TableLayoutPanel1
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 242)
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
        'RadBaseline
        Me.RadBaseline.AutoSize = True
        Me.RadBaseline.Checked = True
        Me.RadBaseline.Location = New System.Drawing.Point(12, 18)
        Me.RadBaseline.Name = "RadBaseline"
        Me.RadBaseline.Size = New System.Drawing.Size(344, 21)
        Me.RadBaseline.TabIndex = 2
        Me.RadBaseline.TabStop = True
        Me.RadBaseline.Text = "Baseline from criterion channel sections"
        Me.RadBaseline.UseVisualStyleBackColor = True
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 17)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Criterion channel"
        'CmbCriterion
        Me.CmbCriterion.FormattingEnabled = True
        Me.CmbCriterion.Location = New System.Drawing.Point(190, 50)
        Me.CmbCriterion.Name = "CmbCriterion"
        Me.CmbCriterion.Size = New System.Drawing.Size(170, 24)
        Me.CmbCriterion.TabIndex = 4
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 85)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(109, 17)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Criterion value"
        'TxtValue
        Me.TxtValue.Location = New System.Drawing.Point(190, 82)
        Me.TxtValue.Name = "TxtValue"
        Me.TxtValue.Size = New System.Drawing.Size(170, 22)
        Me.TxtValue.TabIndex = 6
        Me.TxtValue.Text = "1"
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 117)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Search type"
        'CmbSearchType
        Me.CmbSearchType.FormattingEnabled = True
        Me.CmbSearchType.Items.AddRange(New Object() {"all", "level", "zenith", "nadir"})
        Me.CmbSearchType.Location = New System.Drawing.Point(190, 114)
        Me.CmbSearchType.Name = "CmbSearchType"
        Me.CmbSearchType.Size = New System.Drawing.Size(170, 24)
        Me.CmbSearchType.TabIndex = 8
        Me.CmbSearchType.Text = "all"
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 149)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 17)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Search percent"
        'TxtPercent
        Me.TxtPercent.Location = New System.Drawing.Point(190, 146)
        Me.TxtPercent.Name = "TxtPercent"
        Me.TxtPercent.Size = New System.Drawing.Size(170, 22)
        Me.TxtPercent.TabIndex = 10
        Me.TxtPercent.Text = "50"
        'RadDestep
        Me.RadDestep.AutoSize = True
        Me.RadDestep.Location = New System.Drawing.Point(12, 178)
        Me.RadDestep.Name = "RadDestep"
        Me.RadDestep.Size = New System.Drawing.Size(192, 21)
        Me.RadDestep.TabIndex = 11
        Me.RadDestep.Text = "Remove steps (destep)"
        Me.RadDestep.UseVisualStyleBackColor = True
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 213)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 17)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Maximum step"
        'TxtMaxStep
        Me.TxtMaxStep.Location = New System.Drawing.Point(190, 210)
        Me.TxtMaxStep.Name = "TxtMaxStep"
        Me.TxtMaxStep.Size = New System.Drawing.Size(170, 22)
        Me.TxtMaxStep.TabIndex = 13
        Me.TxtMaxStep.Text = "10"
        'DlgDrift
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 290)
        Me.Controls.Add(Me.TxtMaxStep)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.RadDestep)
        Me.Controls.Add(Me.TxtPercent)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmbSearchType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtValue)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbCriterion)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RadBaseline)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgDrift"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drift Correction"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents RadBaseline As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents CmbCriterion As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtValue As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CmbSearchType As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtPercent As TextBox
    Friend WithEvents RadDestep As RadioButton
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtMaxStep As TextBox
End Class
