<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDateSelector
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
        Me.DateTimeSelected = New System.Windows.Forms.DateTimePicker()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.InfoMessage = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DateTimeSelected
        '
        Me.DateTimeSelected.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DateTimeSelected.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimeSelected.Location = New System.Drawing.Point(116, 108)
        Me.DateTimeSelected.Name = "DateTimeSelected"
        Me.DateTimeSelected.Size = New System.Drawing.Size(150, 20)
        Me.DateTimeSelected.TabIndex = 0
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(108, 151)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 30)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'InfoMessage
        '
        Me.InfoMessage.Location = New System.Drawing.Point(22, 9)
        Me.InfoMessage.Name = "InfoMessage"
        Me.InfoMessage.Size = New System.Drawing.Size(332, 82)
        Me.InfoMessage.TabIndex = 0
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(202, 151)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 30)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FrmDateSelector
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(376, 204)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.InfoMessage)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.DateTimeSelected)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDateSelector"
        Me.ShowIcon = False
        Me.Text = "File Error"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DateTimeSelected As System.Windows.Forms.DateTimePicker
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents InfoMessage As System.Windows.Forms.Label
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
