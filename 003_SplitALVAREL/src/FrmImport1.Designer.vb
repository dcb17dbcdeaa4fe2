<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmImport1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImport1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CmbImport = New System.Windows.Forms.ComboBox()
        Me.CmbSingle = New System.Windows.Forms.ComboBox()
        Me.LabSingle = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtTitle = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(346, 110)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Import:"
        '
        'CmbImport
        '
        Me.CmbImport.FormattingEnabled = True
        Me.CmbImport.Items.AddRange(New Object() {"All non-date columns", "A specific column (selected below)"})
        Me.CmbImport.Location = New System.Drawing.Point(57, 133)
        Me.CmbImport.Name = "CmbImport"
        Me.CmbImport.Size = New System.Drawing.Size(223, 21)
        Me.CmbImport.TabIndex = 2
        Me.CmbImport.Text = "All non-date columns"
        '
        'CmbSingle
        '
        Me.CmbSingle.Enabled = False
        Me.CmbSingle.FormattingEnabled = True
        Me.CmbSingle.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16"})
        Me.CmbSingle.Location = New System.Drawing.Point(160, 183)
        Me.CmbSingle.Name = "CmbSingle"
        Me.CmbSingle.Size = New System.Drawing.Size(120, 21)
        Me.CmbSingle.TabIndex = 4
        Me.CmbSingle.Text = "3"
        '
        'LabSingle
        '
        Me.LabSingle.AutoSize = True
        Me.LabSingle.Enabled = False
        Me.LabSingle.Location = New System.Drawing.Point(35, 186)
        Me.LabSingle.Name = "LabSingle"
        Me.LabSingle.Size = New System.Drawing.Size(119, 13)
        Me.LabSingle.TabIndex = 3
        Me.LabSingle.Text = "Single column to import:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 225)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(346, 29)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "For files without names in row 1, you can specify a root name for the imported ch" &
    "annels."
        '
        'TxtTitle
        '
        Me.TxtTitle.Location = New System.Drawing.Point(57, 274)
        Me.TxtTitle.Name = "TxtTitle"
        Me.TxtTitle.Size = New System.Drawing.Size(140, 20)
        Me.TxtTitle.TabIndex = 6
        Me.TxtTitle.Text = "Import"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 277)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Import:"
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(124, 318)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(97, 26)
        Me.BtnCancel.TabIndex = 8
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(245, 318)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(97, 26)
        Me.BtnOK.TabIndex = 9
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'FrmImport1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(363, 362)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtTitle)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmbSingle)
        Me.Controls.Add(Me.LabSingle)
        Me.Controls.Add(Me.CmbImport)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmImport1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "General .CSV Data Import Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents CmbImport As ComboBox
    Friend WithEvents CmbSingle As ComboBox
    Friend WithEvents LabSingle As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtTitle As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents BtnCancel As Button
    Friend WithEvents BtnOK As Button
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
End Class
