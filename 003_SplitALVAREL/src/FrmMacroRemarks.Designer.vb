<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMacroRemarks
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
        Me.Txt1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Txt1
        '
        Me.Txt1.BackColor = System.Drawing.Color.AntiqueWhite
        Me.Txt1.Location = New System.Drawing.Point(2, 1)
        Me.Txt1.MaxLength = 0
        Me.Txt1.Multiline = True
        Me.Txt1.Name = "Txt1"
        Me.Txt1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Txt1.Size = New System.Drawing.Size(354, 396)
        Me.Txt1.TabIndex = 0
        '
        'FrmMacroRemarks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 396)
        Me.Controls.Add(Me.Txt1)
        Me.MaximizeBox = False
        Me.Name = "FrmMacroRemarks"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Macro Remarks"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Txt1 As System.Windows.Forms.TextBox
End Class
