<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgIntermittentMass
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
        Me.TxtSlide = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtTriggerSD = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtMinMass = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtMaxMass = New System.Windows.Forms.TextBox()
        Me.ChkNoExtrapolation = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        'TableLayoutPanel1
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 210)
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
        Me.Label1.Size = New System.Drawing.Size(88, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Mass channel"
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
        Me.Label2.Size = New System.Drawing.Size(88, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "SD slide (s)"
        'TxtSlide
        Me.TxtSlide.Location = New System.Drawing.Point(190, 50)
        Me.TxtSlide.Name = "TxtSlide"
        Me.TxtSlide.Size = New System.Drawing.Size(170, 22)
        Me.TxtSlide.TabIndex = 5
        Me.TxtSlide.Text = "5"
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Trigger SD"
        'TxtTriggerSD
        Me.TxtTriggerSD.Location = New System.Drawing.Point(190, 82)
        Me.TxtTriggerSD.Name = "TxtTriggerSD"
        Me.TxtTriggerSD.Size = New System.Drawing.Size(170, 22)
        Me.TxtTriggerSD.TabIndex = 7
        Me.TxtTriggerSD.Text = "5"
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 117)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Minimum mass"
        'TxtMinMass
        Me.TxtMinMass.Location = New System.Drawing.Point(190, 114)
        Me.TxtMinMass.Name = "TxtMinMass"
        Me.TxtMinMass.Size = New System.Drawing.Size(170, 22)
        Me.TxtMinMass.TabIndex = 9
        Me.TxtMinMass.Text = "5"
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Maximum mass"
        'TxtMaxMass
        Me.TxtMaxMass.Location = New System.Drawing.Point(190, 146)
        Me.TxtMaxMass.Name = "TxtMaxMass"
        Me.TxtMaxMass.Size = New System.Drawing.Size(170, 22)
        Me.TxtMaxMass.TabIndex = 11
        Me.TxtMaxMass.Text = "1000"
        'ChkNoExtrapolation
        Me.ChkNoExtrapolation.AutoSize = True
        Me.ChkNoExtrapolation.Location = New System.Drawing.Point(12, 178)
        Me.ChkNoExtrapolation.Name = "ChkNoExtrapolation"
        Me.ChkNoExtrapolation.Size = New System.Drawing.Size(152, 21)
        Me.ChkNoExtrapolation.TabIndex = 12
        Me.ChkNoExtrapolation.Text = "No extrapolation"
        Me.ChkNoExtrapolation.UseVisualStyleBackColor = True
        'DlgIntermittentMass
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 258)
        Me.Controls.Add(Me.ChkNoExtrapolation)
        Me.Controls.Add(Me.TxtMaxMass)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtMinMass)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtTriggerSD)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtSlide)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbChannel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgIntermittentMass"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Intermittent Mass Processing"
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
    Friend WithEvents TxtSlide As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtTriggerSD As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtMinMass As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtMaxMass As TextBox
    Friend WithEvents ChkNoExtrapolation As CheckBox
End Class
