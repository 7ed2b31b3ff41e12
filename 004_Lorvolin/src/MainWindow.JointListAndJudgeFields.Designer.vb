Partial Class MainWindow
	Inherits System.Windows.Forms.Form

    Friend WithEvents toolAutoTubingToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolClearToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolbarSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupGroupingMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupUnGroupingMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolActualCapacityMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolActualCapacityToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolbarSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolTableEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolTableEditToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents jointListView As System.Windows.Forms.ListView
    Friend WithEvents modelNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents countColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents toolLinkSystemListMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fileExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fileImportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popUpControllerAddressSettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fileSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents fileExportTextFileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fileExportDXFFileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fileImportTextFileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupAutoHeaderJointTubingMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nonActiveDocumentListView As System.Windows.Forms.ListView

    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents hideUnitToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents saveDXFDiagramMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents loadDXFDiagramMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewTubingLengthMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewJointInformationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupTubingDetailMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupInputDiameterMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JudgeOutPipeCountLabel As System.Windows.Forms.Label
    Friend WithEvents OutOfJudgePipeLabel As System.Windows.Forms.Label
    Friend WithEvents OutJudgePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents DiamJudgePanel As System.Windows.Forms.Panel
    Friend WithEvents DiamJudgeLabel As System.Windows.Forms.Label
    Friend WithEvents AddOilCountLabel As System.Windows.Forms.Label
    Friend WithEvents AddOliLabel As System.Windows.Forms.Label
    Friend WithEvents FreezeOliLabel As System.Windows.Forms.Label

    Friend WithEvents popupSelectBranchMenuItem As ToolStripMenuItem
    Friend WithEvents RenewalInfoMenuItem As ToolStripMenuItem
    Friend WithEvents RenewalToolSeparator As ToolStripSeparator
    Friend WithEvents RenewalListView As ListView
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents ColumnHeader6 As ColumnHeader
    Friend WithEvents totalFreezeLabel As Label
End Class
