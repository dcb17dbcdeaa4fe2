<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgRegLinear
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgRegLinear))
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim DataPoint1 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(1.0R, 4.0R)
        Dim DataPoint2 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(2.0R, 15.0R)
        Dim DataPoint3 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(3.0R, 25.0R)
        Dim DataPoint4 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(4.0R, 35.0R)
        Dim DataPoint5 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(5.0R, 45.0R)
        Dim DataPoint6 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(6.0R, 55.0R)
        Dim DataPoint7 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(7.0R, 65.0R)
        Dim DataPoint8 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(8.0R, 75.0R)
        Dim DataPoint9 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(9.0R, 85.0R)
        Dim DataPoint10 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(10.0R, 95.0R)
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim DataPoint11 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(0.0R, 0.0R)
        Dim DataPoint12 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(10.0R, 100.0R)
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim DataPoint13 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(1.0R, 4.0R)
        Dim DataPoint14 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(2.0R, 15.0R)
        Dim DataPoint15 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(3.0R, 25.0R)
        Dim DataPoint16 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(4.0R, 35.0R)
        Dim DataPoint17 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(5.0R, 45.0R)
        Dim DataPoint18 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(6.0R, 55.0R)
        Dim DataPoint19 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(7.0R, 65.0R)
        Dim DataPoint20 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(8.0R, 75.0R)
        Dim DataPoint21 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(9.0R, 85.0R)
        Dim DataPoint22 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(10.0R, 95.0R)
        Dim Series4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim DataPoint23 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(0.0R, 0.0R)
        Dim DataPoint24 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(10.0R, 100.0R)
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.BtnReset = New System.Windows.Forms.Button()
        Me.BtnCopyToClipboard = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CmbKNum = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtOutput = New System.Windows.Forms.TextBox()
        Me.BtnExecute = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnDown = New System.Windows.Forms.Button()
        Me.BtnUp = New System.Windows.Forms.Button()
        Me.CmbDestination = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.List1 = New System.Windows.Forms.CheckedListBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.ChartRegression = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.ChartResiduals = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.ChartRegression, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChartResiduals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(336, 456)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(0, 0, 6, 0)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 29)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(409, 456)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(0)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(73, 29)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'BtnReset
        '
        Me.BtnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnReset.Location = New System.Drawing.Point(415, 274)
        Me.BtnReset.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnReset.Name = "BtnReset"
        Me.BtnReset.Size = New System.Drawing.Size(65, 29)
        Me.BtnReset.TabIndex = 33
        Me.BtnReset.Text = "Reset"
        Me.BtnReset.UseVisualStyleBackColor = True
        '
        'BtnCopyToClipboard
        '
        Me.BtnCopyToClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCopyToClipboard.Image = CType(resources.GetObject("BtnCopyToClipboard.Image"), System.Drawing.Image)
        Me.BtnCopyToClipboard.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCopyToClipboard.Location = New System.Drawing.Point(283, 456)
        Me.BtnCopyToClipboard.Name = "BtnCopyToClipboard"
        Me.BtnCopyToClipboard.Size = New System.Drawing.Size(39, 29)
        Me.BtnCopyToClipboard.TabIndex = 31
        Me.BtnCopyToClipboard.Text = "<-"
        Me.BtnCopyToClipboard.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCopyToClipboard.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(280, 410)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(113, 13)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "To User K# Starting at"
        '
        'CmbKNum
        '
        Me.CmbKNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmbKNum.FormattingEnabled = True
        Me.CmbKNum.Location = New System.Drawing.Point(416, 407)
        Me.CmbKNum.Name = "CmbKNum"
        Me.CmbKNum.Size = New System.Drawing.Size(64, 21)
        Me.CmbKNum.TabIndex = 29
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 192)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Output"
        '
        'TxtOutput
        '
        Me.TxtOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtOutput.Location = New System.Drawing.Point(12, 208)
        Me.TxtOutput.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtOutput.Multiline = True
        Me.TxtOutput.Name = "TxtOutput"
        Me.TxtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtOutput.Size = New System.Drawing.Size(266, 277)
        Me.TxtOutput.TabIndex = 25
        '
        'BtnExecute
        '
        Me.BtnExecute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnExecute.Location = New System.Drawing.Point(415, 348)
        Me.BtnExecute.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnExecute.Name = "BtnExecute"
        Me.BtnExecute.Size = New System.Drawing.Size(65, 29)
        Me.BtnExecute.TabIndex = 24
        Me.BtnExecute.Text = "EXECUTE"
        Me.BtnExecute.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(280, 192)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Write These Results"
        '
        'BtnDown
        '
        Me.BtnDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnDown.Location = New System.Drawing.Point(415, 241)
        Me.BtnDown.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnDown.Name = "BtnDown"
        Me.BtnDown.Size = New System.Drawing.Size(65, 29)
        Me.BtnDown.TabIndex = 22
        Me.BtnDown.Text = "DOWN"
        Me.BtnDown.UseVisualStyleBackColor = True
        '
        'BtnUp
        '
        Me.BtnUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnUp.Location = New System.Drawing.Point(415, 208)
        Me.BtnUp.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnUp.Name = "BtnUp"
        Me.BtnUp.Size = New System.Drawing.Size(65, 29)
        Me.BtnUp.TabIndex = 21
        Me.BtnUp.Text = "UP"
        Me.BtnUp.UseVisualStyleBackColor = True
        '
        'CmbDestination
        '
        Me.CmbDestination.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmbDestination.FormattingEnabled = True
        Me.CmbDestination.Items.AddRange(New Object() {"Spreadsheet", "String", "Clipboard", "User_Constant", "Output_Only"})
        Me.CmbDestination.Location = New System.Drawing.Point(379, 381)
        Me.CmbDestination.Margin = New System.Windows.Forms.Padding(2)
        Me.CmbDestination.Name = "CmbDestination"
        Me.CmbDestination.Size = New System.Drawing.Size(101, 21)
        Me.CmbDestination.TabIndex = 20
        Me.CmbDestination.Text = "Spreadsheet"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(280, 384)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "To Destination"
        '
        'List1
        '
        Me.List1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List1.FormattingEnabled = True
        Me.List1.Location = New System.Drawing.Point(283, 208)
        Me.List1.Margin = New System.Windows.Forms.Padding(2)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(128, 169)
        Me.List1.TabIndex = 18
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.ChartRegression)
        Me.FlowLayoutPanel1.Controls.Add(Me.ChartResiduals)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(14, 12)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(466, 168)
        Me.FlowLayoutPanel1.TabIndex = 34
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'ChartRegression
        '
        ChartArea3.AxisX.IsStartedFromZero = False
        ChartArea3.AxisX.LabelStyle.Enabled = False
        ChartArea3.AxisX.MajorGrid.Enabled = False
        ChartArea3.AxisX.MajorTickMark.Enabled = False
        ChartArea3.AxisX.ToolTip = "Axis collection tooltip"
        ChartArea3.AxisY.IsStartedFromZero = False
        ChartArea3.AxisY.LabelStyle.Enabled = False
        ChartArea3.AxisY.MajorGrid.Enabled = False
        ChartArea3.AxisY.MajorTickMark.Enabled = False
        ChartArea3.Name = "ChartArea1"
        Me.ChartRegression.ChartAreas.Add(ChartArea3)
        Me.ChartRegression.Location = New System.Drawing.Point(0, 0)
        Me.ChartRegression.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartRegression.Name = "ChartRegression"
        Series3.ChartArea = "ChartArea1"
        Series3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point
        Series3.MarkerSize = 2
        Series3.Name = "SeriesPoints"
        DataPoint2.ToolTip = "Tooltip for map area"
        Series3.Points.Add(DataPoint1)
        Series3.Points.Add(DataPoint2)
        Series3.Points.Add(DataPoint3)
        Series3.Points.Add(DataPoint4)
        Series3.Points.Add(DataPoint5)
        Series3.Points.Add(DataPoint6)
        Series3.Points.Add(DataPoint7)
        Series3.Points.Add(DataPoint8)
        Series3.Points.Add(DataPoint9)
        Series3.Points.Add(DataPoint10)
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series1.Name = "SeriesRegression"
        Series1.Points.Add(DataPoint11)
        Series1.Points.Add(DataPoint12)
        Me.ChartRegression.Series.Add(Series3)
        Me.ChartRegression.Series.Add(Series1)
        Me.ChartRegression.Size = New System.Drawing.Size(233, 168)
        Me.ChartRegression.TabIndex = 0
        Me.ChartRegression.Text = "Chart1"
        '
        'ChartResiduals
        '
        ChartArea1.AxisX.IsStartedFromZero = False
        ChartArea1.AxisX.LabelStyle.Enabled = False
        ChartArea1.AxisX.MajorGrid.Enabled = False
        ChartArea1.AxisX.MajorTickMark.Enabled = False
        ChartArea1.AxisX.ToolTip = "Axis collection tooltip"
        ChartArea1.AxisY.IsStartedFromZero = False
        ChartArea1.AxisY.LabelStyle.Enabled = False
        ChartArea1.AxisY.MajorGrid.Enabled = False
        ChartArea1.AxisY.MajorTickMark.Enabled = False
        ChartArea1.Name = "ChartArea1"
        Me.ChartResiduals.ChartAreas.Add(ChartArea1)
        Me.ChartResiduals.Location = New System.Drawing.Point(233, 0)
        Me.ChartResiduals.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartResiduals.Name = "ChartResiduals"
        Series2.ChartArea = "ChartArea1"
        Series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point
        Series2.MarkerSize = 2
        Series2.Name = "SeriesPoints"
        DataPoint14.ToolTip = "Tooltip for map area"
        Series2.Points.Add(DataPoint13)
        Series2.Points.Add(DataPoint14)
        Series2.Points.Add(DataPoint15)
        Series2.Points.Add(DataPoint16)
        Series2.Points.Add(DataPoint17)
        Series2.Points.Add(DataPoint18)
        Series2.Points.Add(DataPoint19)
        Series2.Points.Add(DataPoint20)
        Series2.Points.Add(DataPoint21)
        Series2.Points.Add(DataPoint22)
        Series4.ChartArea = "ChartArea1"
        Series4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series4.Name = "SeriesRegression"
        Series4.Points.Add(DataPoint23)
        Series4.Points.Add(DataPoint24)
        Me.ChartResiduals.Series.Add(Series2)
        Me.ChartResiduals.Series.Add(Series4)
        Me.ChartResiduals.Size = New System.Drawing.Size(233, 168)
        Me.ChartResiduals.TabIndex = 1
        Me.ChartResiduals.Text = "Chart1"
        '
        'DlgRegLinear
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(492, 497)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.BtnReset)
        Me.Controls.Add(Me.BtnCopyToClipboard)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CmbKNum)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtOutput)
        Me.Controls.Add(Me.BtnExecute)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnDown)
        Me.Controls.Add(Me.BtnUp)
        Me.Controls.Add(Me.CmbDestination)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.List1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgRegLinear"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DlgRegLinear"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.ChartRegression, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartResiduals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents BtnReset As System.Windows.Forms.Button
    Friend WithEvents BtnCopyToClipboard As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CmbKNum As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtOutput As System.Windows.Forms.TextBox
    Friend WithEvents BtnExecute As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnDown As System.Windows.Forms.Button
    Friend WithEvents BtnUp As System.Windows.Forms.Button
    Friend WithEvents CmbDestination As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents List1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ChartRegression As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents ChartResiduals As System.Windows.Forms.DataVisualization.Charting.Chart
End Class
