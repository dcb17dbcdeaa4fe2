Imports System.Windows.Forms.DataVisualization.Charting

Partial Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As ToolStripProgressBar
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TxtInfo As TextBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TxtAnalyze As TextBox
    Friend WithEvents ToolsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AnalyzeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TransformToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveTransformedFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SplitFileInto18916ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Button5 As Button
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents DGVContext1 As ContextMenuStrip
    Friend WithEvents DeleteRowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DGV1 As DataGridView
    Friend WithEvents Button6 As Button
    Friend WithEvents SpreadsheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents SaveSpreadsheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenSpreadsheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteScreadsheetFromClipboardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopySpreadsheetToClipboardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopySpreradsheetToExcelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents DelimiterIsTabToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MacrosToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoadMacroCollectionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TxtMacro As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CmbMacroNumber As ComboBox
    Friend WithEvents LabMacroName As Label
    Friend WithEvents BtnMacroStop As Button
    Friend WithEvents BtnMacroRun As Button
End Class
