<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgCircadian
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
        Me.TxtStart = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHours = New System.Windows.Forms.TextBox()
        Me.RadMarkers = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbDayMarker = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CmbNightMarker = New System.Windows.Forms.ComboBox()
        Me.RadValues = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDayValue = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtNightValue = New System.Windows.Forms.TextBox()
        Me.ChkPulsed = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        'TableLayoutPanel1
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(167, 311)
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
        Me.Label1.Text = "Light starts (HH:mm:ss)"
        'TxtStart
        Me.TxtStart.Location = New System.Drawing.Point(190, 15)
        Me.TxtStart.Name = "TxtStart"
        Me.TxtStart.Size = New System.Drawing.Size(170, 24)
        Me.TxtStart.TabIndex = 3
        Me.TxtStart.Text = "06:00:00"
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Light hours"
        'TxtHours
        Me.TxtHours.Location = New System.Drawing.Point(190, 47)
        Me.TxtHours.Name = "TxtHours"
        Me.TxtHours.Size = New System.Drawing.Size(170, 24)
        Me.TxtHours.TabIndex = 5
        Me.TxtHours.Text = "12"
        'RadMarkers
        Me.RadMarkers.AutoSize = True
        Me.RadMarkers.Checked = True
        Me.RadMarkers.Location = New System.Drawing.Point(12, 79)
        Me.RadMarkers.Name = "RadMarkers"
        Me.RadMarkers.Size = New System.Drawing.Size(348, 24)
        Me.RadMarkers.TabIndex = 6
        Me.RadMarkers.Text = "Place markers"
        Me.RadMarkers.UseVisualStyleBackColor = True
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Light marker"
        'CmbDayMarker
        Me.CmbDayMarker.FormattingEnabled = True
        Me.CmbDayMarker.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.CmbDayMarker.Location = New System.Drawing.Point(190, 111)
        Me.CmbDayMarker.Name = "CmbDayMarker"
        Me.CmbDayMarker.Size = New System.Drawing.Size(170, 24)
        Me.CmbDayMarker.TabIndex = 8
        Me.CmbDayMarker.Text = "X"
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 146)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 17)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Dark marker"
        'CmbNightMarker
        Me.CmbNightMarker.FormattingEnabled = True
        Me.CmbNightMarker.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.CmbNightMarker.Location = New System.Drawing.Point(190, 143)
        Me.CmbNightMarker.Name = "CmbNightMarker"
        Me.CmbNightMarker.Size = New System.Drawing.Size(170, 24)
        Me.CmbNightMarker.TabIndex = 10
        Me.CmbNightMarker.Text = "Y"
        'RadValues
        Me.RadValues.AutoSize = True
        Me.RadValues.Location = New System.Drawing.Point(12, 175)
        Me.RadValues.Name = "RadValues"
        Me.RadValues.Size = New System.Drawing.Size(348, 24)
        Me.RadValues.TabIndex = 11
        Me.RadValues.Text = "Write values to the active channel"
        Me.RadValues.UseVisualStyleBackColor = True
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 210)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 17)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Light value"
        'TxtDayValue
        Me.TxtDayValue.Location = New System.Drawing.Point(190, 207)
        Me.TxtDayValue.Name = "TxtDayValue"
        Me.TxtDayValue.Size = New System.Drawing.Size(170, 24)
        Me.TxtDayValue.TabIndex = 13
        Me.TxtDayValue.Text = "1"
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 242)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 17)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Dark value"
        'TxtNightValue
        Me.TxtNightValue.Location = New System.Drawing.Point(190, 239)
        Me.TxtNightValue.Name = "TxtNightValue"
        Me.TxtNightValue.Size = New System.Drawing.Size(170, 24)
        Me.TxtNightValue.TabIndex = 15
        Me.TxtNightValue.Text = "0"
        'ChkPulsed
        Me.ChkPulsed.AutoSize = True
        Me.ChkPulsed.Location = New System.Drawing.Point(12, 271)
        Me.ChkPulsed.Name = "ChkPulsed"
        Me.ChkPulsed.Size = New System.Drawing.Size(348, 24)
        Me.ChkPulsed.TabIndex = 16
        Me.ChkPulsed.Text = "Pulsed (values only where the phase changes)"
        Me.ChkPulsed.UseVisualStyleBackColor = True
        'DlgCircadian
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 359)
        Me.Controls.Add(Me.ChkPulsed)
        Me.Controls.Add(Me.TxtNightValue)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtDayValue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.RadValues)
        Me.Controls.Add(Me.CmbNightMarker)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmbDayMarker)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.RadMarkers)
        Me.Controls.Add(Me.TxtHours)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtStart)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgCircadian"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Mark Circadian Phases"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtStart As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtHours As TextBox
    Friend WithEvents RadMarkers As RadioButton
    Friend WithEvents Label3 As Label
    Friend WithEvents CmbDayMarker As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CmbNightMarker As ComboBox
    Friend WithEvents RadValues As RadioButton
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtDayValue As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtNightValue As TextBox
    Friend WithEvents ChkPulsed As CheckBox
End Class
