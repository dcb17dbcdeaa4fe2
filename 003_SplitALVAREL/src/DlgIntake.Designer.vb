<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgIntake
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
        Me.CmbChannel = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtMinEvent = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtMaxPause = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtTriggerSD = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtSlide = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtMaxProb = New System.Windows.Forms.TextBox()
        Me.ChkMarkers = New System.Windows.Forms.CheckBox()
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
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Intake channel"
        'CmbChannel
        Me.CmbChannel.FormattingEnabled = True
        Me.CmbChannel.Location = New System.Drawing.Point(190, 18)
        Me.CmbChannel.Name = "CmbChannel"
        Me.CmbChannel.Size = New System.Drawing.Size(170, 24)
        Me.CmbChannel.TabIndex = 3
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Minimum event (s)"
        'TxtMinEvent
        Me.TxtMinEvent.Location = New System.Drawing.Point(190, 50)
        Me.TxtMinEvent.Name = "TxtMinEvent"
        Me.TxtMinEvent.Size = New System.Drawing.Size(170, 22)
        Me.TxtMinEvent.TabIndex = 5
        Me.TxtMinEvent.Text = "5"
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(123, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Maximum pause (s)"
        'TxtMaxPause
        Me.TxtMaxPause.Location = New System.Drawing.Point(190, 82)
        Me.TxtMaxPause.Name = "TxtMaxPause"
        Me.TxtMaxPause.Size = New System.Drawing.Size(170, 22)
        Me.TxtMaxPause.TabIndex = 7
        Me.TxtMaxPause.Text = "8"
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 117)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Trigger SD"
        'TxtTriggerSD
        Me.TxtTriggerSD.Location = New System.Drawing.Point(190, 114)
        Me.TxtTriggerSD.Name = "TxtTriggerSD"
        Me.TxtTriggerSD.Size = New System.Drawing.Size(170, 22)
        Me.TxtTriggerSD.TabIndex = 9
        Me.TxtTriggerSD.Text = "0.05"
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(130, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "SD slide (samples)"
        'TxtSlide
        Me.TxtSlide.Location = New System.Drawing.Point(190, 146)
        Me.TxtSlide.Name = "TxtSlide"
        Me.TxtSlide.Size = New System.Drawing.Size(170, 22)
        Me.TxtSlide.TabIndex = 11
        Me.TxtSlide.Text = "4"
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 181)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(137, 17)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Maximum probability"
        'TxtMaxProb
        Me.TxtMaxProb.Location = New System.Drawing.Point(190, 178)
        Me.TxtMaxProb.Name = "TxtMaxProb"
        Me.TxtMaxProb.Size = New System.Drawing.Size(170, 22)
        Me.TxtMaxProb.TabIndex = 13
        Me.TxtMaxProb.Text = "0.05"
        'ChkMarkers
        Me.ChkMarkers.AutoSize = True
        Me.ChkMarkers.Location = New System.Drawing.Point(12, 210)
        Me.ChkMarkers.Name = "ChkMarkers"
        Me.ChkMarkers.Size = New System.Drawing.Size(216, 21)
        Me.ChkMarkers.TabIndex = 14
        Me.ChkMarkers.Text = "Mark events with markers"
        Me.ChkMarkers.UseVisualStyleBackColor = True
        'DlgIntake
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 290)
        Me.Controls.Add(Me.ChkMarkers)
        Me.Controls.Add(Me.TxtMaxProb)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtSlide)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtTriggerSD)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtMaxPause)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtMinEvent)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbChannel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgIntake"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Intake Processing"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CmbChannel As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtMinEvent As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtMaxPause As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtTriggerSD As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtSlide As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtMaxProb As TextBox
    Friend WithEvents ChkMarkers As CheckBox
End Class
