<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgExtractData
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
        Me.CmbSource = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmbCriterion = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtFrom = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtTo = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbProcedure = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtPercent = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CmbDestination = New System.Windows.Forms.ComboBox()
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
        Me.Label1.Text = "Source channel"
        'CmbSource
        Me.CmbSource.FormattingEnabled = True
        Me.CmbSource.Location = New System.Drawing.Point(190, 15)
        Me.CmbSource.Name = "CmbSource"
        Me.CmbSource.Size = New System.Drawing.Size(170, 24)
        Me.CmbSource.TabIndex = 3
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Criterion channel"
        'CmbCriterion
        Me.CmbCriterion.FormattingEnabled = True
        Me.CmbCriterion.Location = New System.Drawing.Point(190, 47)
        Me.CmbCriterion.Name = "CmbCriterion"
        Me.CmbCriterion.Size = New System.Drawing.Size(170, 24)
        Me.CmbCriterion.TabIndex = 5
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "From criterion value"
        'TxtFrom
        Me.TxtFrom.Location = New System.Drawing.Point(190, 79)
        Me.TxtFrom.Name = "TxtFrom"
        Me.TxtFrom.Size = New System.Drawing.Size(170, 24)
        Me.TxtFrom.TabIndex = 7
        Me.TxtFrom.Text = "first"
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "To criterion value"
        'TxtTo
        Me.TxtTo.Location = New System.Drawing.Point(190, 111)
        Me.TxtTo.Name = "TxtTo"
        Me.TxtTo.Size = New System.Drawing.Size(170, 24)
        Me.TxtTo.TabIndex = 9
        Me.TxtTo.Text = "last"
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Procedure"
        'CmbProcedure
        Me.CmbProcedure.FormattingEnabled = True
        Me.CmbProcedure.Items.AddRange(New Object() {"average", "most_level", "zenith", "nadir", "middle", "start", "end"})
        Me.CmbProcedure.Location = New System.Drawing.Point(190, 143)
        Me.CmbProcedure.Name = "CmbProcedure"
        Me.CmbProcedure.Size = New System.Drawing.Size(170, 24)
        Me.CmbProcedure.TabIndex = 11
        Me.CmbProcedure.Text = "average"
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 178)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 17)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Percentage"
        'TxtPercent
        Me.TxtPercent.Location = New System.Drawing.Point(190, 175)
        Me.TxtPercent.Name = "TxtPercent"
        Me.TxtPercent.Size = New System.Drawing.Size(170, 24)
        Me.TxtPercent.TabIndex = 13
        Me.TxtPercent.Text = "100"
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 210)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 17)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Destination"
        'CmbDestination
        Me.CmbDestination.FormattingEnabled = True
        Me.CmbDestination.Items.AddRange(New Object() {"spreadsheet", "clipboard"})
        Me.CmbDestination.Location = New System.Drawing.Point(190, 207)
        Me.CmbDestination.Name = "CmbDestination"
        Me.CmbDestination.Size = New System.Drawing.Size(170, 24)
        Me.CmbDestination.TabIndex = 15
        Me.CmbDestination.Text = "spreadsheet"
        'DlgExtractData
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(374, 295)
        Me.Controls.Add(Me.CmbDestination)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtPercent)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CmbProcedure)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtTo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtFrom)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmbCriterion)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbSource)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgExtractData"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Extract Data"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents CmbSource As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CmbCriterion As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtFrom As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtTo As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CmbProcedure As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtPercent As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents CmbDestination As ComboBox
End Class
