<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgBooleanData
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbSource = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmbTarget = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbOperator = New System.Windows.Forms.ComboBox()
        Me.TxtValue = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtSlope = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtIntercept = New System.Windows.Forms.TextBox()
        Me.ChkSelected = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(130, 149)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 13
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
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Source"
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 0
        '
        'CmbSource
        '
        Me.CmbSource.FormattingEnabled = True
        Me.CmbSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSource.Location = New System.Drawing.Point(130, 12)
        Me.CmbSource.Name = "CmbSource"
        Me.CmbSource.Size = New System.Drawing.Size(146, 21)
        Me.CmbSource.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Target"
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 2
        '
        'CmbTarget
        '
        Me.CmbTarget.FormattingEnabled = True
        Me.CmbTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTarget.Location = New System.Drawing.Point(130, 39)
        Me.CmbTarget.Name = "CmbTarget"
        Me.CmbTarget.Size = New System.Drawing.Size(146, 21)
        Me.CmbTarget.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Text = "If source data"
        Me.Label3.Location = New System.Drawing.Point(12, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 13)
        Me.Label3.TabIndex = 4
        '
        'CmbOperator
        '
        Me.CmbOperator.FormattingEnabled = True
        Me.CmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbOperator.Items.AddRange(New Object() {">", ">=", "<", "<=", "==", "!="})
        Me.CmbOperator.Location = New System.Drawing.Point(130, 66)
        Me.CmbOperator.Name = "CmbOperator"
        Me.CmbOperator.Size = New System.Drawing.Size(50, 21)
        Me.CmbOperator.TabIndex = 5
        '
        'TxtValue
        '
        Me.TxtValue.Text = "0"
        Me.TxtValue.Location = New System.Drawing.Point(186, 66)
        Me.TxtValue.Name = "TxtValue"
        Me.TxtValue.Size = New System.Drawing.Size(90, 20)
        Me.TxtValue.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Text = "Target = source * slope"
        Me.Label4.Location = New System.Drawing.Point(12, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 13)
        Me.Label4.TabIndex = 7
        '
        'TxtSlope
        '
        Me.TxtSlope.Text = "1"
        Me.TxtSlope.Location = New System.Drawing.Point(130, 93)
        Me.TxtSlope.Name = "TxtSlope"
        Me.TxtSlope.Size = New System.Drawing.Size(60, 20)
        Me.TxtSlope.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Text = "+"
        Me.Label5.Location = New System.Drawing.Point(196, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 13)
        Me.Label5.TabIndex = 9
        '
        'TxtIntercept
        '
        Me.TxtIntercept.Text = "0"
        Me.TxtIntercept.Location = New System.Drawing.Point(216, 93)
        Me.TxtIntercept.Name = "TxtIntercept"
        Me.TxtIntercept.Size = New System.Drawing.Size(60, 20)
        Me.TxtIntercept.TabIndex = 10
        '
        'ChkSelected
        '
        Me.ChkSelected.AutoSize = True
        Me.ChkSelected.Text = "Selected samples only"
        Me.ChkSelected.Location = New System.Drawing.Point(15, 122)
        Me.ChkSelected.Name = "ChkSelected"
        Me.ChkSelected.Size = New System.Drawing.Size(147, 17)
        Me.ChkSelected.TabIndex = 11
        Me.ChkSelected.UseVisualStyleBackColor = True
        '
        'DlgBooleanData
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(288, 190)
        Me.Controls.Add(Me.ChkSelected)
        Me.Controls.Add(Me.TxtIntercept)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtSlope)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtValue)
        Me.Controls.Add(Me.CmbOperator)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmbTarget)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmbSource)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgBooleanData"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Boolean Data Filter"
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
    Friend WithEvents CmbTarget As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CmbOperator As ComboBox
    Friend WithEvents TxtValue As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtSlope As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtIntercept As TextBox
    Friend WithEvents ChkSelected As CheckBox
End Class
