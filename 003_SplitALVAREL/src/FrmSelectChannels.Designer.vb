<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectChannels
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.BtnSelectAll = New System.Windows.Forms.Button()
        Me.BtnSelectNone = New System.Windows.Forms.Button()
        Me.BtnSelectInvert = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.BtnBehavior = New System.Windows.Forms.Button()
        Me.BtnEE = New System.Windows.Forms.Button()
        Me.BtnReal = New System.Windows.Forms.Button()
        Me.BtnAnimal = New System.Windows.Forms.Button()
        Me.CmbAnimal = New System.Windows.Forms.ComboBox()
        Me.BtnStartsWith = New System.Windows.Forms.Button()
        Me.TxtStartsWith = New System.Windows.Forms.TextBox()
        Me.TxtEndsWith = New System.Windows.Forms.TextBox()
        Me.BtnEndsWith = New System.Windows.Forms.Button()
        Me.txtContains = New System.Windows.Forms.TextBox()
        Me.BtnContains = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadCSV = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.FormattingEnabled = True
        Me.CheckedListBox1.Location = New System.Drawing.Point(12, 12)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(171, 469)
        Me.CheckedListBox1.TabIndex = 0
        '
        'BtnSelectAll
        '
        Me.BtnSelectAll.Location = New System.Drawing.Point(215, 18)
        Me.BtnSelectAll.Name = "BtnSelectAll"
        Me.BtnSelectAll.Size = New System.Drawing.Size(103, 26)
        Me.BtnSelectAll.TabIndex = 1
        Me.BtnSelectAll.Text = "Select &All"
        Me.BtnSelectAll.UseVisualStyleBackColor = True
        '
        'BtnSelectNone
        '
        Me.BtnSelectNone.Location = New System.Drawing.Point(215, 50)
        Me.BtnSelectNone.Name = "BtnSelectNone"
        Me.BtnSelectNone.Size = New System.Drawing.Size(103, 26)
        Me.BtnSelectNone.TabIndex = 2
        Me.BtnSelectNone.Text = "Select &None"
        Me.BtnSelectNone.UseVisualStyleBackColor = True
        '
        'BtnSelectInvert
        '
        Me.BtnSelectInvert.Location = New System.Drawing.Point(215, 82)
        Me.BtnSelectInvert.Name = "BtnSelectInvert"
        Me.BtnSelectInvert.Size = New System.Drawing.Size(103, 26)
        Me.BtnSelectInvert.TabIndex = 3
        Me.BtnSelectInvert.Text = "&Invert Selection"
        Me.BtnSelectInvert.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(200, 455)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(79, 26)
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "CANCEL"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnExecute
        '
        Me.BtnExecute.Location = New System.Drawing.Point(285, 455)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(103, 26)
        Me.BtnExecute.TabIndex = 5
        Me.BtnExecute.Text = "EXECUTE"
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'BtnBehavior
        '
        Me.BtnBehavior.Location = New System.Drawing.Point(215, 148)
        Me.BtnBehavior.Name = "BtnBehavior"
        Me.BtnBehavior.Size = New System.Drawing.Size(103, 26)
        Me.BtnBehavior.TabIndex = 6
        Me.BtnBehavior.Text = "&Behavior"
        Me.BtnBehavior.UseVisualStyleBackColor = True
        '
        'BtnEE
        '
        Me.BtnEE.Location = New System.Drawing.Point(215, 180)
        Me.BtnEE.Name = "BtnEE"
        Me.BtnEE.Size = New System.Drawing.Size(103, 26)
        Me.BtnEE.TabIndex = 7
        Me.BtnEE.Text = "&EE && Energetics"
        Me.BtnEE.UseVisualStyleBackColor = True
        '
        'BtnReal
        '
        Me.BtnReal.Location = New System.Drawing.Point(215, 212)
        Me.BtnReal.Name = "BtnReal"
        Me.BtnReal.Size = New System.Drawing.Size(103, 26)
        Me.BtnReal.TabIndex = 8
        Me.BtnReal.Text = "&Realtime Data"
        Me.BtnReal.UseVisualStyleBackColor = True
        '
        'BtnAnimal
        '
        Me.BtnAnimal.Location = New System.Drawing.Point(215, 244)
        Me.BtnAnimal.Name = "BtnAnimal"
        Me.BtnAnimal.Size = New System.Drawing.Size(64, 26)
        Me.BtnAnimal.TabIndex = 9
        Me.BtnAnimal.Text = "&Animal"
        Me.BtnAnimal.UseVisualStyleBackColor = True
        '
        'CmbAnimal
        '
        Me.CmbAnimal.FormattingEnabled = True
        Me.CmbAnimal.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", ""})
        Me.CmbAnimal.Location = New System.Drawing.Point(288, 245)
        Me.CmbAnimal.Name = "CmbAnimal"
        Me.CmbAnimal.Size = New System.Drawing.Size(52, 21)
        Me.CmbAnimal.TabIndex = 10
        Me.CmbAnimal.Text = "1"
        '
        'BtnStartsWith
        '
        Me.BtnStartsWith.Location = New System.Drawing.Point(215, 276)
        Me.BtnStartsWith.Name = "BtnStartsWith"
        Me.BtnStartsWith.Size = New System.Drawing.Size(64, 26)
        Me.BtnStartsWith.TabIndex = 11
        Me.BtnStartsWith.Text = "&Starts with"
        Me.BtnStartsWith.UseVisualStyleBackColor = True
        '
        'TxtStartsWith
        '
        Me.TxtStartsWith.Location = New System.Drawing.Point(288, 277)
        Me.TxtStartsWith.Name = "TxtStartsWith"
        Me.TxtStartsWith.Size = New System.Drawing.Size(100, 20)
        Me.TxtStartsWith.TabIndex = 12
        '
        'TxtEndsWith
        '
        Me.TxtEndsWith.Location = New System.Drawing.Point(288, 309)
        Me.TxtEndsWith.Name = "TxtEndsWith"
        Me.TxtEndsWith.Size = New System.Drawing.Size(100, 20)
        Me.TxtEndsWith.TabIndex = 14
        '
        'BtnEndsWith
        '
        Me.BtnEndsWith.Location = New System.Drawing.Point(215, 308)
        Me.BtnEndsWith.Name = "BtnEndsWith"
        Me.BtnEndsWith.Size = New System.Drawing.Size(64, 26)
        Me.BtnEndsWith.TabIndex = 13
        Me.BtnEndsWith.Text = "&Ends with"
        Me.BtnEndsWith.UseVisualStyleBackColor = True
        '
        'txtContains
        '
        Me.txtContains.Location = New System.Drawing.Point(288, 341)
        Me.txtContains.Name = "txtContains"
        Me.txtContains.Size = New System.Drawing.Size(100, 20)
        Me.txtContains.TabIndex = 16
        '
        'BtnContains
        '
        Me.BtnContains.Location = New System.Drawing.Point(215, 340)
        Me.BtnContains.Name = "BtnContains"
        Me.BtnContains.Size = New System.Drawing.Size(64, 26)
        Me.BtnContains.TabIndex = 15
        Me.BtnContains.Text = "&Contains"
        Me.BtnContains.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(215, 396)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(156, 17)
        Me.RadioButton1.TabIndex = 17
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Save as ALVAREL (Promethion)"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadCSV
        '
        Me.RadCSV.AutoSize = True
        Me.RadCSV.Location = New System.Drawing.Point(215, 419)
        Me.RadCSV.Name = "RadCSV"
        Me.RadCSV.Size = New System.Drawing.Size(88, 17)
        Me.RadCSV.TabIndex = 18
        Me.RadCSV.Text = "Save as CSV"
        Me.RadCSV.UseVisualStyleBackColor = True
        '
        'FrmSelectChannels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(399, 499)
        Me.Controls.Add(Me.RadCSV)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.txtContains)
        Me.Controls.Add(Me.BtnContains)
        Me.Controls.Add(Me.TxtEndsWith)
        Me.Controls.Add(Me.BtnEndsWith)
        Me.Controls.Add(Me.TxtStartsWith)
        Me.Controls.Add(Me.BtnStartsWith)
        Me.Controls.Add(Me.CmbAnimal)
        Me.Controls.Add(Me.BtnAnimal)
        Me.Controls.Add(Me.BtnReal)
        Me.Controls.Add(Me.BtnEE)
        Me.Controls.Add(Me.BtnBehavior)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnSelectInvert)
        Me.Controls.Add(Me.BtnSelectNone)
        Me.Controls.Add(Me.BtnSelectAll)
        Me.Controls.Add(Me.CheckedListBox1)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSelectChannels"
        Me.Text = "Select Channels"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CheckedListBox1 As CheckedListBox
    Friend WithEvents BtnSelectAll As Button
    Friend WithEvents BtnSelectNone As Button
    Friend WithEvents BtnSelectInvert As Button
    Friend WithEvents BtnCancel As Button
    Friend WithEvents BtnExecute As Button
    Friend WithEvents BtnBehavior As Button
    Friend WithEvents BtnEE As Button
    Friend WithEvents BtnReal As Button
    Friend WithEvents BtnAnimal As Button
    Friend WithEvents CmbAnimal As ComboBox
    Friend WithEvents BtnStartsWith As Button
    Friend WithEvents TxtStartsWith As TextBox
    Friend WithEvents TxtEndsWith As TextBox
    Friend WithEvents BtnEndsWith As Button
    Friend WithEvents txtContains As TextBox
    Friend WithEvents BtnContains As Button
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadCSV As RadioButton
End Class
