Imports C1.Win.C1Command

Partial Class MainWindow
    Inherits System.Windows.Forms.Form

    Friend WithEvents editUndoToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents editRedoToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolbarSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolboxClosePanel As System.Windows.Forms.Panel
    Friend WithEvents viewToolboxMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InformationC1DockingTab As C1.Win.C1Command.C1DockingTab
    Friend WithEvents resultC1TabPage As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents infoClosePanel As System.Windows.Forms.Panel
    Friend WithEvents nonDocumentImagePanel As System.Windows.Forms.Panel
    Friend WithEvents debugMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents debugShowKeysMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tubingLengthCheckPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents popupInputLengthMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupInputHeightMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents popupPropertySeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolAutoTubingMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolClearMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRotateTripleMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRotateTripleLeftMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRotateTripleTopMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRotateTripleRightMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRotateTripleBottomMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupTubeSizeUpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents branchC1TabPage As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tubeListView As System.Windows.Forms.ListView
    Friend WithEvents Mark As System.Windows.Forms.ColumnHeader
    Friend WithEvents Gas As System.Windows.Forms.ColumnHeader
    Friend WithEvents Discharge As System.Windows.Forms.ColumnHeader
    Friend WithEvents Liquid As System.Windows.Forms.ColumnHeader
    Friend WithEvents Length As System.Windows.Forms.ColumnHeader
    Friend WithEvents systemCopyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents viewScrollMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents debugSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents debugPrintTestMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents debugDialogsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents debugTestMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents editSystemAddSchematicMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents editSystemDeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents editSystemCopyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents editSystemPropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents viewRefrigerantTubingToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents viewControlWiringToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents viewPowerSupplyWiringToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolbarSeparator5 As System.Windows.Forms.ToolStripSeparator
End Class
