<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgIntegrateParams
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
        Me.RadZero = New System.Windows.Forms.RadioButton()
        Me.RadFirstCursor = New System.Windows.Forms.RadioButton()
        Me.RadSecondCursor = New System.Windows.Forms.RadioButton()
        Me.RadProp = New System.Windows.Forms.RadioButton()
        Me.RadManual = New System.Windows.Forms.RadioButton()
        Me.TxtManual = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtAverageBefore = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtAverageAfter = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmbTimeBase = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(160, 249)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 14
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
        Me.GroupBox1.Text = "Baseline"
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(294, 145)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.Controls.Add(Me.RadZero)
        Me.GroupBox1.Controls.Add(Me.RadFirstCursor)
        Me.GroupBox1.Controls.Add(Me.RadSecondCursor)
        Me.GroupBox1.Controls.Add(Me.RadProp)
        Me.GroupBox1.Controls.Add(Me.RadManual)
        Me.GroupBox1.Controls.Add(Me.TxtManual)
        '
        'RadZero
        '
        Me.RadZero.AutoSize = True
        Me.RadZero.Text = "Zero"
        Me.RadZero.Checked = True
        Me.RadZero.TabStop = True
        Me.RadZero.Location = New System.Drawing.Point(12, 20)
        Me.RadZero.Name = "RadZero"
        Me.RadZero.Size = New System.Drawing.Size(47, 17)
        Me.RadZero.TabIndex = 1
        Me.RadZero.UseVisualStyleBackColor = True
        '
        'RadFirstCursor
        '
        Me.RadFirstCursor.AutoSize = True
        Me.RadFirstCursor.Text = "Mean at start of selection"
        Me.RadFirstCursor.Location = New System.Drawing.Point(12, 43)
        Me.RadFirstCursor.Name = "RadFirstCursor"
        Me.RadFirstCursor.Size = New System.Drawing.Size(160, 17)
        Me.RadFirstCursor.TabIndex = 2
        Me.RadFirstCursor.UseVisualStyleBackColor = True
        '
        'RadSecondCursor
        '
        Me.RadSecondCursor.AutoSize = True
        Me.RadSecondCursor.Text = "Mean at end of selection"
        Me.RadSecondCursor.Location = New System.Drawing.Point(12, 66)
        Me.RadSecondCursor.Name = "RadSecondCursor"
        Me.RadSecondCursor.Size = New System.Drawing.Size(157, 17)
        Me.RadSecondCursor.TabIndex = 3
        Me.RadSecondCursor.UseVisualStyleBackColor = True
        '
        'RadProp
        '
        Me.RadProp.AutoSize = True
        Me.RadProp.Text = "Line from start mean to end mean"
        Me.RadProp.Location = New System.Drawing.Point(12, 89)
        Me.RadProp.Name = "RadProp"
        Me.RadProp.Size = New System.Drawing.Size(200, 17)
        Me.RadProp.TabIndex = 4
        Me.RadProp.UseVisualStyleBackColor = True
        '
        'RadManual
        '
        Me.RadManual.AutoSize = True
        Me.RadManual.Text = "Value"
        Me.RadManual.Location = New System.Drawing.Point(12, 112)
        Me.RadManual.Name = "RadManual"
        Me.RadManual.Size = New System.Drawing.Size(52, 17)
        Me.RadManual.TabIndex = 5
        Me.RadManual.UseVisualStyleBackColor = True
        '
        'TxtManual
        '
        Me.TxtManual.Text = "0"
        Me.TxtManual.Location = New System.Drawing.Point(120, 111)
        Me.TxtManual.Name = "TxtManual"
        Me.TxtManual.Size = New System.Drawing.Size(80, 20)
        Me.TxtManual.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Samples averaged before start"
        Me.Label1.Location = New System.Drawing.Point(12, 168)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(164, 13)
        Me.Label1.TabIndex = 7
        '
        'TxtAverageBefore
        '
        Me.TxtAverageBefore.Text = "0"
        Me.TxtAverageBefore.Location = New System.Drawing.Point(226, 165)
        Me.TxtAverageBefore.Name = "TxtAverageBefore"
        Me.TxtAverageBefore.Size = New System.Drawing.Size(80, 20)
        Me.TxtAverageBefore.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Samples averaged after end"
        Me.Label2.Location = New System.Drawing.Point(12, 194)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 13)
        Me.Label2.TabIndex = 9
        '
        'TxtAverageAfter
        '
        Me.TxtAverageAfter.Text = "0"
        Me.TxtAverageAfter.Location = New System.Drawing.Point(226, 191)
        Me.TxtAverageAfter.Name = "TxtAverageAfter"
        Me.TxtAverageAfter.Size = New System.Drawing.Size(80, 20)
        Me.TxtAverageAfter.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Text = "Time base"
        Me.Label3.Location = New System.Drawing.Point(12, 220)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 11
        '
        'CmbTimeBase
        '
        Me.CmbTimeBase.FormattingEnabled = True
        Me.CmbTimeBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTimeBase.Items.AddRange(New Object() {"millisec", "seconds", "minutes", "hours"})
        Me.CmbTimeBase.Location = New System.Drawing.Point(186, 217)
        Me.CmbTimeBase.Name = "CmbTimeBase"
        Me.CmbTimeBase.Size = New System.Drawing.Size(120, 21)
        Me.CmbTimeBase.TabIndex = 12
        '
        'DlgIntegrateParams
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(318, 290)
        Me.Controls.Add(Me.CmbTimeBase)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtAverageAfter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtAverageBefore)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgIntegrateParams"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Integration Options"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RadZero As RadioButton
    Friend WithEvents RadFirstCursor As RadioButton
    Friend WithEvents RadSecondCursor As RadioButton
    Friend WithEvents RadProp As RadioButton
    Friend WithEvents RadManual As RadioButton
    Friend WithEvents TxtManual As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtAverageBefore As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtAverageAfter As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CmbTimeBase As ComboBox
End Class
