<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgSlopeOptions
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadLinear = New System.Windows.Forms.RadioButton()
        Me.RadAsymptote = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadTime = New System.Windows.Forms.RadioButton()
        Me.CmbTimeBase = New System.Windows.Forms.ComboBox()
        Me.ChkStartAtZero = New System.Windows.Forms.CheckBox()
        Me.RadXChannel = New System.Windows.Forms.RadioButton()
        Me.CmbXChannel = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(130, 199)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 10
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
        'GroupBox1
        '
        Me.GroupBox1.Text = "Model"
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(264, 70)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.Controls.Add(Me.RadLinear)
        Me.GroupBox1.Controls.Add(Me.RadAsymptote)
        '
        'RadLinear
        '
        Me.RadLinear.AutoSize = True
        Me.RadLinear.Text = "Linear"
        Me.RadLinear.Checked = True
        Me.RadLinear.TabStop = True
        Me.RadLinear.Location = New System.Drawing.Point(12, 20)
        Me.RadLinear.Name = "RadLinear"
        Me.RadLinear.Size = New System.Drawing.Size(54, 17)
        Me.RadLinear.TabIndex = 1
        Me.RadLinear.UseVisualStyleBackColor = True
        '
        'RadAsymptote
        '
        Me.RadAsymptote.AutoSize = True
        Me.RadAsymptote.Text = "Asymptote"
        Me.RadAsymptote.Location = New System.Drawing.Point(12, 43)
        Me.RadAsymptote.Name = "RadAsymptote"
        Me.RadAsymptote.Size = New System.Drawing.Size(72, 17)
        Me.RadAsymptote.TabIndex = 2
        Me.RadAsymptote.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Text = "X Axis"
        Me.GroupBox2.Location = New System.Drawing.Point(12, 88)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(264, 100)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.Controls.Add(Me.RadTime)
        Me.GroupBox2.Controls.Add(Me.CmbTimeBase)
        Me.GroupBox2.Controls.Add(Me.ChkStartAtZero)
        Me.GroupBox2.Controls.Add(Me.RadXChannel)
        Me.GroupBox2.Controls.Add(Me.CmbXChannel)
        '
        'RadTime
        '
        Me.RadTime.AutoSize = True
        Me.RadTime.Text = "Time"
        Me.RadTime.Checked = True
        Me.RadTime.TabStop = True
        Me.RadTime.Location = New System.Drawing.Point(12, 20)
        Me.RadTime.Name = "RadTime"
        Me.RadTime.Size = New System.Drawing.Size(48, 17)
        Me.RadTime.TabIndex = 4
        Me.RadTime.UseVisualStyleBackColor = True
        '
        'CmbTimeBase
        '
        Me.CmbTimeBase.FormattingEnabled = True
        Me.CmbTimeBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTimeBase.Items.AddRange(New Object() {"millisec", "seconds", "minutes", "hours"})
        Me.CmbTimeBase.Location = New System.Drawing.Point(118, 19)
        Me.CmbTimeBase.Name = "CmbTimeBase"
        Me.CmbTimeBase.Size = New System.Drawing.Size(130, 21)
        Me.CmbTimeBase.TabIndex = 5
        '
        'ChkStartAtZero
        '
        Me.ChkStartAtZero.AutoSize = True
        Me.ChkStartAtZero.Text = "Start at zero"
        Me.ChkStartAtZero.Location = New System.Drawing.Point(30, 44)
        Me.ChkStartAtZero.Name = "ChkStartAtZero"
        Me.ChkStartAtZero.Size = New System.Drawing.Size(87, 17)
        Me.ChkStartAtZero.TabIndex = 6
        Me.ChkStartAtZero.UseVisualStyleBackColor = True
        '
        'RadXChannel
        '
        Me.RadXChannel.AutoSize = True
        Me.RadXChannel.Text = "Channel"
        Me.RadXChannel.Location = New System.Drawing.Point(12, 70)
        Me.RadXChannel.Name = "RadXChannel"
        Me.RadXChannel.Size = New System.Drawing.Size(64, 17)
        Me.RadXChannel.TabIndex = 7
        Me.RadXChannel.UseVisualStyleBackColor = True
        '
        'CmbXChannel
        '
        Me.CmbXChannel.FormattingEnabled = True
        Me.CmbXChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbXChannel.Location = New System.Drawing.Point(118, 69)
        Me.CmbXChannel.Name = "CmbXChannel"
        Me.CmbXChannel.Size = New System.Drawing.Size(130, 21)
        Me.CmbXChannel.TabIndex = 8
        '
        'DlgSlopeOptions
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(288, 240)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgSlopeOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Regression Options"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RadLinear As RadioButton
    Friend WithEvents RadAsymptote As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RadTime As RadioButton
    Friend WithEvents CmbTimeBase As ComboBox
    Friend WithEvents ChkStartAtZero As CheckBox
    Friend WithEvents RadXChannel As RadioButton
    Friend WithEvents CmbXChannel As ComboBox
End Class
