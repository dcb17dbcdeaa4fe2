Partial Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveMacroCollectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button7 As Button
    Friend WithEvents SplitFileToIndividualChannelsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BtnMacros As System.Windows.Forms.Button
    Friend WithEvents SaveSubsetOfChannelsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UserVariablesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AutorenameChannelsPromethionStandardToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReopenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewSpreadsheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TxtMacros As TextBox
    Friend WithEvents ChannelDataToSpreadsheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GraphToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RunBatchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FileRemarksToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MarkersToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VisualizerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImportToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents StarrLifeSciencesDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GeneralcsvDataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ChkRecMacro As CheckBox
End Class
