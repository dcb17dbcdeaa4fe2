<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVisualizer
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnLocateExecutable = New System.Windows.Forms.Button()
        Me.BtnLocateScript = New System.Windows.Forms.Button()
        Me.CmbEXE = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BtnLocateData = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.BtnDestination = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtGroup = New System.Windows.Forms.TextBox()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BtnPyTest = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(230, 60)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "This dialog calls external visualizer programs in Python or R. To proceed, the lo" & _
    "cation of the executable Python.exe or R.exe program must be known"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(0, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(9, 175)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(230, 41)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "NOTE that the script should be customized for the .csv extracted data file type y" & _
    "ou will be visualizing! Specify the .csv file here"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(0, 178)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(0, 13)
        Me.Label5.TabIndex = 4
        '
        'BtnLocateExecutable
        '
        Me.BtnLocateExecutable.Location = New System.Drawing.Point(267, 9)
        Me.BtnLocateExecutable.Name = "BtnLocateExecutable"
        Me.BtnLocateExecutable.Size = New System.Drawing.Size(122, 32)
        Me.BtnLocateExecutable.TabIndex = 6
        Me.BtnLocateExecutable.Text = "Locate .exe"
        Me.BtnLocateExecutable.UseVisualStyleBackColor = True
        '
        'BtnLocateScript
        '
        Me.BtnLocateScript.Enabled = False
        Me.BtnLocateScript.Location = New System.Drawing.Point(268, 100)
        Me.BtnLocateScript.Name = "BtnLocateScript"
        Me.BtnLocateScript.Size = New System.Drawing.Size(121, 32)
        Me.BtnLocateScript.TabIndex = 7
        Me.BtnLocateScript.Text = "Locate script"
        Me.BtnLocateScript.UseVisualStyleBackColor = True
        '
        'CmbEXE
        '
        Me.CmbEXE.FormattingEnabled = True
        Me.CmbEXE.Items.AddRange(New Object() {"Python.exe", "R.exe"})
        Me.CmbEXE.Location = New System.Drawing.Point(267, 48)
        Me.CmbEXE.Name = "CmbEXE"
        Me.CmbEXE.Size = New System.Drawing.Size(121, 21)
        Me.CmbEXE.TabIndex = 8
        Me.CmbEXE.Text = "Python.exe"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(9, 100)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(230, 53)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "The visualizer script must be present in /appdata/roaming/zalroria. If it isn" & _
    "'t already there, find it and it will be copied to that location"
        '
        'BtnLocateData
        '
        Me.BtnLocateData.Enabled = False
        Me.BtnLocateData.Location = New System.Drawing.Point(268, 175)
        Me.BtnLocateData.Name = "BtnLocateData"
        Me.BtnLocateData.Size = New System.Drawing.Size(121, 32)
        Me.BtnLocateData.TabIndex = 10
        Me.BtnLocateData.Text = "Locate .csv"
        Me.BtnLocateData.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(9, 236)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(230, 30)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Specify the destination folder for the visualization"
        '
        'BtnDestination
        '
        Me.BtnDestination.Enabled = False
        Me.BtnDestination.Location = New System.Drawing.Point(267, 236)
        Me.BtnDestination.Name = "BtnDestination"
        Me.BtnDestination.Size = New System.Drawing.Size(122, 32)
        Me.BtnDestination.TabIndex = 12
        Me.BtnDestination.Text = "Specify destination"
        Me.BtnDestination.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(9, 290)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(230, 68)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Specify the experimental groups as cage numbers, comma-separated, one group per l" & _
    "ine- the groups will be numbered in the order of listing in this text box"
        '
        'TxtGroup
        '
        Me.TxtGroup.Enabled = False
        Me.TxtGroup.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtGroup.Location = New System.Drawing.Point(268, 287)
        Me.TxtGroup.Multiline = True
        Me.TxtGroup.Name = "TxtGroup"
        Me.TxtGroup.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtGroup.Size = New System.Drawing.Size(318, 53)
        Me.TxtGroup.TabIndex = 14
        Me.TxtGroup.Text = "[all]"
        '
        'BtnOK
        '
        Me.BtnOK.Enabled = False
        Me.BtnOK.Location = New System.Drawing.Point(268, 380)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(122, 34)
        Me.BtnOK.TabIndex = 15
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(431, 380)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(116, 34)
        Me.BtnCancel.TabIndex = 16
        Me.BtnCancel.Text = "CANCEL"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BtnPyTest
        '
        Me.BtnPyTest.Enabled = False
        Me.BtnPyTest.Location = New System.Drawing.Point(417, 9)
        Me.BtnPyTest.Name = "BtnPyTest"
        Me.BtnPyTest.Size = New System.Drawing.Size(168, 32)
        Me.BtnPyTest.TabIndex = 17
        Me.BtnPyTest.Text = "Test Python"
        Me.BtnPyTest.UseVisualStyleBackColor = True
        '
        'FrmVisualizer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(598, 437)
        Me.Controls.Add(Me.BtnPyTest)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.TxtGroup)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.BtnDestination)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.BtnLocateData)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.CmbEXE)
        Me.Controls.Add(Me.BtnLocateScript)
        Me.Controls.Add(Me.BtnLocateExecutable)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmVisualizer"
        Me.Text = "Visualizer Control"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents BtnLocateExecutable As Button
    Friend WithEvents BtnLocateScript As Button
    Friend WithEvents CmbEXE As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents BtnLocateData As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents BtnDestination As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents TxtGroup As TextBox
    Friend WithEvents BtnOK As Button
    Friend WithEvents BtnCancel As Button
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents BtnPyTest As Button
End Class
