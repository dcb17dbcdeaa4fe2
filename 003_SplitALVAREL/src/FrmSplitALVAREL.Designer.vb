Partial Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunBatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReopenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StarrLifeSciencesDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeneralcsvDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnalyzeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransformToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveTransformedFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitFileInto18916ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitFileToIndividualChannelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSubsetOfChannelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutorenameChannelsPromethionStandardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VisualizerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MacrosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadMacroCollectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveMacroCollectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpreadsheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSpreadsheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenSpreadsheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteScreadsheetFromClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopySpreadsheetToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DelimiterIsTabToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopySpreradsheetToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChannelDataToSpreadsheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewSpreadsheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UserVariablesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GraphToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileRemarksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarkersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TxtAnalyze = New System.Windows.Forms.TextBox()
        Me.TxtInfo = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ChkRecMacro = New System.Windows.Forms.CheckBox()
        Me.TxtMacros = New System.Windows.Forms.TextBox()
        Me.BtnMacros = New System.Windows.Forms.Button()
        Me.BtnMacroStop = New System.Windows.Forms.Button()
        Me.BtnMacroRun = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CmbMacroNumber = New System.Windows.Forms.ComboBox()
        Me.LabMacroName = New System.Windows.Forms.Label()
        Me.TxtMacro = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.DGV1 = New System.Windows.Forms.DataGridView()
        Me.DGVContext1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DGVContext1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.MacrosToolStripMenuItem, Me.SpreadsheetToolStripMenuItem, Me.ViewToolStripMenuItem, Me.EditToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(713, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.RunBatchToolStripMenuItem, Me.ReopenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.ImportToolStripMenuItem3, Me.ToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.OpenToolStripMenuItem.Text = "Open..."
        '
        'RunBatchToolStripMenuItem
        '
        Me.RunBatchToolStripMenuItem.Name = "RunBatchToolStripMenuItem"
        Me.RunBatchToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.RunBatchToolStripMenuItem.Text = "Run Batch..."
        '
        'ReopenToolStripMenuItem
        '
        Me.ReopenToolStripMenuItem.Name = "ReopenToolStripMenuItem"
        Me.ReopenToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ReopenToolStripMenuItem.Text = "Reopen"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.SaveToolStripMenuItem.Text = "Save As..."
        '
        'ImportToolStripMenuItem3
        '
        Me.ImportToolStripMenuItem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StarrLifeSciencesDataToolStripMenuItem, Me.GeneralcsvDataToolStripMenuItem})
        Me.ImportToolStripMenuItem3.Enabled = False
        Me.ImportToolStripMenuItem3.Name = "ImportToolStripMenuItem3"
        Me.ImportToolStripMenuItem3.Size = New System.Drawing.Size(137, 22)
        Me.ImportToolStripMenuItem3.Text = "Import..."
        '
        'StarrLifeSciencesDataToolStripMenuItem
        '
        Me.StarrLifeSciencesDataToolStripMenuItem.Name = "StarrLifeSciencesDataToolStripMenuItem"
        Me.StarrLifeSciencesDataToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
        Me.StarrLifeSciencesDataToolStripMenuItem.Text = "Starr Life Sciences data..."
        Me.StarrLifeSciencesDataToolStripMenuItem.Visible = False
        '
        'GeneralcsvDataToolStripMenuItem
        '
        Me.GeneralcsvDataToolStripMenuItem.Name = "GeneralcsvDataToolStripMenuItem"
        Me.GeneralcsvDataToolStripMenuItem.Size = New System.Drawing.Size(203, 22)
        Me.GeneralcsvDataToolStripMenuItem.Text = "General .csv data..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(134, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnalyzeToolStripMenuItem, Me.TransformToolStripMenuItem, Me.SaveTransformedFileToolStripMenuItem, Me.SplitFileInto18916ToolStripMenuItem, Me.SplitFileToIndividualChannelsToolStripMenuItem, Me.SaveSubsetOfChannelsToolStripMenuItem, Me.AutorenameChannelsPromethionStandardToolStripMenuItem, Me.VisualizerToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'AnalyzeToolStripMenuItem
        '
        Me.AnalyzeToolStripMenuItem.Name = "AnalyzeToolStripMenuItem"
        Me.AnalyzeToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.AnalyzeToolStripMenuItem.Text = "Analyze File"
        Me.AnalyzeToolStripMenuItem.Visible = False
        '
        'TransformToolStripMenuItem
        '
        Me.TransformToolStripMenuItem.Name = "TransformToolStripMenuItem"
        Me.TransformToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.TransformToolStripMenuItem.Text = "Transform File"
        Me.TransformToolStripMenuItem.Visible = False
        '
        'SaveTransformedFileToolStripMenuItem
        '
        Me.SaveTransformedFileToolStripMenuItem.Name = "SaveTransformedFileToolStripMenuItem"
        Me.SaveTransformedFileToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.SaveTransformedFileToolStripMenuItem.Text = "Save Transformed File"
        Me.SaveTransformedFileToolStripMenuItem.Visible = False
        '
        'SplitFileInto18916ToolStripMenuItem
        '
        Me.SplitFileInto18916ToolStripMenuItem.Name = "SplitFileInto18916ToolStripMenuItem"
        Me.SplitFileInto18916ToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.SplitFileInto18916ToolStripMenuItem.Text = "Split File Into 1-8, 9-16, 17-24, 25-32"
        '
        'SplitFileToIndividualChannelsToolStripMenuItem
        '
        Me.SplitFileToIndividualChannelsToolStripMenuItem.Name = "SplitFileToIndividualChannelsToolStripMenuItem"
        Me.SplitFileToIndividualChannelsToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.SplitFileToIndividualChannelsToolStripMenuItem.Text = "Split File to Individual Cages"
        '
        'SaveSubsetOfChannelsToolStripMenuItem
        '
        Me.SaveSubsetOfChannelsToolStripMenuItem.Name = "SaveSubsetOfChannelsToolStripMenuItem"
        Me.SaveSubsetOfChannelsToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.SaveSubsetOfChannelsToolStripMenuItem.Text = "Save Selected Channels"
        '
        'AutorenameChannelsPromethionStandardToolStripMenuItem
        '
        Me.AutorenameChannelsPromethionStandardToolStripMenuItem.Name = "AutorenameChannelsPromethionStandardToolStripMenuItem"
        Me.AutorenameChannelsPromethionStandardToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.AutorenameChannelsPromethionStandardToolStripMenuItem.Text = "Auto-rename Channels"
        '
        'VisualizerToolStripMenuItem
        '
        Me.VisualizerToolStripMenuItem.Name = "VisualizerToolStripMenuItem"
        Me.VisualizerToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.VisualizerToolStripMenuItem.Text = "Visualizer..."
        '
        'MacrosToolStripMenuItem
        '
        Me.MacrosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadMacroCollectionToolStripMenuItem, Me.SaveMacroCollectionToolStripMenuItem})
        Me.MacrosToolStripMenuItem.Name = "MacrosToolStripMenuItem"
        Me.MacrosToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.MacrosToolStripMenuItem.Text = "Macros"
        '
        'LoadMacroCollectionToolStripMenuItem
        '
        Me.LoadMacroCollectionToolStripMenuItem.Name = "LoadMacroCollectionToolStripMenuItem"
        Me.LoadMacroCollectionToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.LoadMacroCollectionToolStripMenuItem.Text = "Load Macro Collection"
        '
        'SaveMacroCollectionToolStripMenuItem
        '
        Me.SaveMacroCollectionToolStripMenuItem.Enabled = False
        Me.SaveMacroCollectionToolStripMenuItem.Name = "SaveMacroCollectionToolStripMenuItem"
        Me.SaveMacroCollectionToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.SaveMacroCollectionToolStripMenuItem.Text = "Save Macro Collection"
        '
        'SpreadsheetToolStripMenuItem
        '
        Me.SpreadsheetToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.SaveSpreadsheetToolStripMenuItem, Me.OpenSpreadsheetToolStripMenuItem, Me.PasteScreadsheetFromClipboardToolStripMenuItem, Me.CopySpreadsheetToClipboardToolStripMenuItem, Me.DelimiterIsTabToolStripMenuItem, Me.CopySpreradsheetToExcelToolStripMenuItem, Me.ChannelDataToSpreadsheetToolStripMenuItem})
        Me.SpreadsheetToolStripMenuItem.Name = "SpreadsheetToolStripMenuItem"
        Me.SpreadsheetToolStripMenuItem.Size = New System.Drawing.Size(83, 20)
        Me.SpreadsheetToolStripMenuItem.Text = "Spreadsheet"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(253, 22)
        Me.ToolStripMenuItem2.Text = "&New Spreadsheet (!)"
        '
        'SaveSpreadsheetToolStripMenuItem
        '
        Me.SaveSpreadsheetToolStripMenuItem.Name = "SaveSpreadsheetToolStripMenuItem"
        Me.SaveSpreadsheetToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.SaveSpreadsheetToolStripMenuItem.Text = "&Save Spreadsheet..."
        '
        'OpenSpreadsheetToolStripMenuItem
        '
        Me.OpenSpreadsheetToolStripMenuItem.Name = "OpenSpreadsheetToolStripMenuItem"
        Me.OpenSpreadsheetToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.OpenSpreadsheetToolStripMenuItem.Text = "&Open Spreadsheet..."
        '
        'PasteScreadsheetFromClipboardToolStripMenuItem
        '
        Me.PasteScreadsheetFromClipboardToolStripMenuItem.Name = "PasteScreadsheetFromClipboardToolStripMenuItem"
        Me.PasteScreadsheetFromClipboardToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.PasteScreadsheetFromClipboardToolStripMenuItem.Text = "&Paste Spreadsheet from Clipboard"
        '
        'CopySpreadsheetToClipboardToolStripMenuItem
        '
        Me.CopySpreadsheetToClipboardToolStripMenuItem.Name = "CopySpreadsheetToClipboardToolStripMenuItem"
        Me.CopySpreadsheetToClipboardToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.CopySpreadsheetToClipboardToolStripMenuItem.Text = "&Copy Spreadsheet to Clipboard"
        '
        'DelimiterIsTabToolStripMenuItem
        '
        Me.DelimiterIsTabToolStripMenuItem.Name = "DelimiterIsTabToolStripMenuItem"
        Me.DelimiterIsTabToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.DelimiterIsTabToolStripMenuItem.Text = "&Delimiter is Tab"
        '
        'CopySpreradsheetToExcelToolStripMenuItem
        '
        Me.CopySpreradsheetToExcelToolStripMenuItem.Name = "CopySpreradsheetToExcelToolStripMenuItem"
        Me.CopySpreradsheetToExcelToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.CopySpreradsheetToExcelToolStripMenuItem.Text = "Copy Spreadsheet to &Excel"
        '
        'ChannelDataToSpreadsheetToolStripMenuItem
        '
        Me.ChannelDataToSpreadsheetToolStripMenuItem.Name = "ChannelDataToSpreadsheetToolStripMenuItem"
        Me.ChannelDataToSpreadsheetToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.ChannelDataToSpreadsheetToolStripMenuItem.Text = "Channel Data to Spreadsheet"
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewSpreadsheetToolStripMenuItem, Me.UserVariablesToolStripMenuItem, Me.GraphToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "View"
        '
        'ViewSpreadsheetToolStripMenuItem
        '
        Me.ViewSpreadsheetToolStripMenuItem.Name = "ViewSpreadsheetToolStripMenuItem"
        Me.ViewSpreadsheetToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.ViewSpreadsheetToolStripMenuItem.Text = "Spreadsheet"
        '
        'UserVariablesToolStripMenuItem
        '
        Me.UserVariablesToolStripMenuItem.Name = "UserVariablesToolStripMenuItem"
        Me.UserVariablesToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.UserVariablesToolStripMenuItem.Text = "User Variables"
        '
        'GraphToolStripMenuItem
        '
        Me.GraphToolStripMenuItem.Enabled = False
        Me.GraphToolStripMenuItem.Name = "GraphToolStripMenuItem"
        Me.GraphToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.GraphToolStripMenuItem.Text = "Graph && Analyze"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileRemarksToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'FileRemarksToolStripMenuItem
        '
        Me.FileRemarksToolStripMenuItem.Name = "FileRemarksToolStripMenuItem"
        Me.FileRemarksToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.FileRemarksToolStripMenuItem.Text = "File Remarks..."
        '
        'MarkersToolStripMenuItem
        '
        Me.MarkersToolStripMenuItem.Name = "MarkersToolStripMenuItem"
        Me.MarkersToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.MarkersToolStripMenuItem.Text = "Markers..."
        Me.MarkersToolStripMenuItem.Visible = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripProgressBar1, Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 365)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(713, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 16)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(48, 17)
        Me.ToolStripStatusLabel1.Text = "Status..."
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(712, 335)
        Me.TabControl1.TabIndex = 4
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button7)
        Me.TabPage1.Controls.Add(Me.Button6)
        Me.TabPage1.Controls.Add(Me.Button5)
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.Button3)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.TxtAnalyze)
        Me.TabPage1.Controls.Add(Me.TxtInfo)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(704, 309)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Information"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(616, 208)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(53, 22)
        Me.Button7.TabIndex = 11
        Me.Button7.Text = "Refresh"
        Me.Button7.UseVisualStyleBackColor = True
        Me.Button7.Visible = False
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(616, 177)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(54, 26)
        Me.Button6.TabIndex = 10
        Me.Button6.Text = "SToSp"
        Me.Button6.UseVisualStyleBackColor = True
        Me.Button6.Visible = False
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(616, 145)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(54, 27)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "Write"
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(616, 114)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(55, 26)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "XPort"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(616, 79)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(56, 25)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "TProb"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(616, 48)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(56, 25)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Intake"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(616, 17)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(56, 25)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Test"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'TxtAnalyze
        '
        Me.TxtAnalyze.Location = New System.Drawing.Point(352, 5)
        Me.TxtAnalyze.Multiline = True
        Me.TxtAnalyze.Name = "TxtAnalyze"
        Me.TxtAnalyze.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtAnalyze.Size = New System.Drawing.Size(345, 297)
        Me.TxtAnalyze.TabIndex = 4
        '
        'TxtInfo
        '
        Me.TxtInfo.Location = New System.Drawing.Point(6, 6)
        Me.TxtInfo.Multiline = True
        Me.TxtInfo.Name = "TxtInfo"
        Me.TxtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtInfo.Size = New System.Drawing.Size(340, 296)
        Me.TxtInfo.TabIndex = 3
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ChkRecMacro)
        Me.TabPage2.Controls.Add(Me.TxtMacros)
        Me.TabPage2.Controls.Add(Me.BtnMacros)
        Me.TabPage2.Controls.Add(Me.BtnMacroStop)
        Me.TabPage2.Controls.Add(Me.BtnMacroRun)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.CmbMacroNumber)
        Me.TabPage2.Controls.Add(Me.LabMacroName)
        Me.TabPage2.Controls.Add(Me.TxtMacro)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(704, 309)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Analysis"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ChkRecMacro
        '
        Me.ChkRecMacro.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkRecMacro.AutoSize = True
        Me.ChkRecMacro.Location = New System.Drawing.Point(107, 58)
        Me.ChkRecMacro.Name = "ChkRecMacro"
        Me.ChkRecMacro.Size = New System.Drawing.Size(37, 23)
        Me.ChkRecMacro.TabIndex = 9
        Me.ChkRecMacro.Text = "Rec"
        Me.ChkRecMacro.UseVisualStyleBackColor = True
        '
        'TxtMacros
        '
        Me.TxtMacros.Location = New System.Drawing.Point(6, 87)
        Me.TxtMacros.Multiline = True
        Me.TxtMacros.Name = "TxtMacros"
        Me.TxtMacros.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtMacros.Size = New System.Drawing.Size(187, 216)
        Me.TxtMacros.TabIndex = 7
        '
        'BtnMacros
        '
        Me.BtnMacros.Location = New System.Drawing.Point(150, 58)
        Me.BtnMacros.Name = "BtnMacros"
        Me.BtnMacros.Size = New System.Drawing.Size(43, 23)
        Me.BtnMacros.TabIndex = 6
        Me.BtnMacros.Text = "?"
        Me.BtnMacros.UseVisualStyleBackColor = True
        '
        'BtnMacroStop
        '
        Me.BtnMacroStop.Location = New System.Drawing.Point(54, 58)
        Me.BtnMacroStop.Name = "BtnMacroStop"
        Me.BtnMacroStop.Size = New System.Drawing.Size(47, 23)
        Me.BtnMacroStop.TabIndex = 5
        Me.BtnMacroStop.Text = "Stop"
        Me.BtnMacroStop.UseVisualStyleBackColor = True
        '
        'BtnMacroRun
        '
        Me.BtnMacroRun.Location = New System.Drawing.Point(6, 58)
        Me.BtnMacroRun.Name = "BtnMacroRun"
        Me.BtnMacroRun.Size = New System.Drawing.Size(42, 23)
        Me.BtnMacroRun.TabIndex = 4
        Me.BtnMacroRun.Text = "Run"
        Me.BtnMacroRun.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Select Macro Number:"
        '
        'CmbMacroNumber
        '
        Me.CmbMacroNumber.FormattingEnabled = True
        Me.CmbMacroNumber.Items.AddRange(New Object() {"1"})
        Me.CmbMacroNumber.Location = New System.Drawing.Point(125, 31)
        Me.CmbMacroNumber.Name = "CmbMacroNumber"
        Me.CmbMacroNumber.Size = New System.Drawing.Size(68, 21)
        Me.CmbMacroNumber.TabIndex = 2
        Me.CmbMacroNumber.Text = "1"
        '
        'LabMacroName
        '
        Me.LabMacroName.AutoSize = True
        Me.LabMacroName.Location = New System.Drawing.Point(6, 12)
        Me.LabMacroName.Name = "LabMacroName"
        Me.LabMacroName.Size = New System.Drawing.Size(86, 13)
        Me.LabMacroName.TabIndex = 1
        Me.LabMacroName.Text = "Unnamed Macro"
        '
        'TxtMacro
        '
        Me.TxtMacro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TxtMacro.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMacro.Location = New System.Drawing.Point(199, 31)
        Me.TxtMacro.MaxLength = 1000000
        Me.TxtMacro.Multiline = True
        Me.TxtMacro.Name = "TxtMacro"
        Me.TxtMacro.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtMacro.Size = New System.Drawing.Size(498, 272)
        Me.TxtMacro.TabIndex = 0
        Me.TxtMacro.Tag = "1"
        Me.TxtMacro.WordWrap = False
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.DGV1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(704, 309)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Spreadsheet"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'DGV1
        '
        Me.DGV1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DGV1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV1.Location = New System.Drawing.Point(0, 3)
        Me.DGV1.Name = "DGV1"
        Me.DGV1.Size = New System.Drawing.Size(701, 303)
        Me.DGV1.TabIndex = 12
        '
        'DGVContext1
        '
        Me.DGVContext1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.DGVContext1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteRowToolStripMenuItem})
        Me.DGVContext1.Name = "ContextMenuStrip1"
        Me.DGVContext1.Size = New System.Drawing.Size(134, 26)
        '
        'DeleteRowToolStripMenuItem
        '
        Me.DeleteRowToolStripMenuItem.Name = "DeleteRowToolStripMenuItem"
        Me.DeleteRowToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.DeleteRowToolStripMenuItem.Text = "Delete Row"
        '
        'FrmSplitALVAREL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(713, 387)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FrmSplitALVAREL"
        Me.Text = "Northwind Instruments: Promethion File Analyzer v 2.07"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DGVContext1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
