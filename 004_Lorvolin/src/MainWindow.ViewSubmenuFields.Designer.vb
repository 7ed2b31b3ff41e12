Partial Class MainWindow
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents rotateLeftToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents rotateRightToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents floorManagerToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents editSystemAddCaptureMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents addRiserBranchSetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupAddBendPointToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRemoveBendPointToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolGenerateSchematicMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupDebugToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolGenerateSchematicButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents viewBackgroundImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewBackgroundImageToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents wrapperNameLabel As System.Windows.Forms.Label
    Friend WithEvents popupGenerateSchematicToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents generageSchematicToolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents viewPipeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewHidePipeInformationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowPipeCodeMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowPipeSizesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewBalancePipeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewBranchMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowBalancePipeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewHideBalancePipeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewHideBranchInformationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowBranchCodeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowBranchModelsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents centralizedControlEquipmentManagerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewLengthMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewHideLengthMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowTotalLengthMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents trialVersionLabel As System.Windows.Forms.Label
    Friend WithEvents viewTerminalConnectionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewHideTerminalConnectionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewShowTerminalConnectionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents centralyzedControllermanagerToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolPrintRangeAutoSettingMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
