<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgSavGol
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
        Me.TxtWindow = New System.Windows.Forms.TextBox()
        Me.RadSmooth = New System.Windows.Forms.RadioButton()
        Me.RadDiff = New System.Windows.Forms.RadioButton()
        Me.RadZ = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtZ = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        'TableLayoutPanel1
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 178)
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
        Me.Label1.Size = New System.Drawing.Size(116, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Window (samples)"
        'TxtWindow
        Me.TxtWindow.Location = New System.Drawing.Point(190, 18)
        Me.TxtWindow.Name = "TxtWindow"
        Me.TxtWindow.Size = New System.Drawing.Size(170, 22)
        Me.TxtWindow.TabIndex = 3
        Me.TxtWindow.Text = "15"
        'RadSmooth
        Me.RadSmooth.AutoSize = True
        Me.RadSmooth.Checked = True
        Me.RadSmooth.Location = New System.Drawing.Point(12, 50)
        Me.RadSmooth.Name = "RadSmooth"
        Me.RadSmooth.Size = New System.Drawing.Size(72, 21)
        Me.RadSmooth.TabIndex = 4
        Me.RadSmooth.TabStop = True
        Me.RadSmooth.Text = "Smooth"
        Me.RadSmooth.UseVisualStyleBackColor = True
        'RadDiff
        Me.RadDiff.AutoSize = True
        Me.RadDiff.Location = New System.Drawing.Point(12, 82)
        Me.RadDiff.Name = "RadDiff"
        Me.RadDiff.Size = New System.Drawing.Size(128, 21)
        Me.RadDiff.TabIndex = 5
        Me.RadDiff.Text = "Differentiate"
        Me.RadDiff.UseVisualStyleBackColor = True
        'RadZ
        Me.RadZ.AutoSize = True
        Me.RadZ.Location = New System.Drawing.Point(12, 114)
        Me.RadZ.Name = "RadZ"
        Me.RadZ.Size = New System.Drawing.Size(240, 21)
        Me.RadZ.TabIndex = 6
        Me.RadZ.Text = "Instantaneous (Z transform)"
        Me.RadZ.UseVisualStyleBackColor = True
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 149)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 17)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Z value"
        'TxtZ
        Me.TxtZ.Location = New System.Drawing.Point(190, 146)
        Me.TxtZ.Name = "TxtZ"
        Me.TxtZ.Size = New System.Drawing.Size(170, 22)
        Me.TxtZ.TabIndex = 8
        Me.TxtZ.Text = "0.25"
        'DlgSavGol
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 226)
        Me.Controls.Add(Me.TxtZ)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.RadZ)
        Me.Controls.Add(Me.RadDiff)
        Me.Controls.Add(Me.RadSmooth)
        Me.Controls.Add(Me.TxtWindow)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgSavGol"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Savitzky-Golay"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtWindow As TextBox
    Friend WithEvents RadSmooth As RadioButton
    Friend WithEvents RadDiff As RadioButton
    Friend WithEvents RadZ As RadioButton
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtZ As TextBox
End Class
