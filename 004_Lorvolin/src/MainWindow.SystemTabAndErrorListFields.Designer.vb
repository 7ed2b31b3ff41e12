Partial Class MainWindow
    Inherits System.Windows.Forms.Form

    Friend WithEvents toolBoxLabel As System.Windows.Forms.Label
    Friend WithEvents grapherrorSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents graphPainPanel As System.Windows.Forms.Panel

    Friend WithEvents systemC1DockingTab As C1.Win.C1Command.C1DockingTab
    Friend WithEvents dummyC1DockingTabPage As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents errorListView As System.Windows.Forms.ListView
    Friend WithEvents systemColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents errorColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents errorListLabel As System.Windows.Forms.Label
    Friend WithEvents nonActiveDocumentImageList As System.Windows.Forms.ImageList
    Friend WithEvents fileSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents filePropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents systemTabContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents systemAddMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nonActiveDocumentPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents errorListClosePanel As System.Windows.Forms.Panel
    Friend WithEvents systemRemoveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents systemInsertMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents systemSep1MenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents systemPropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolErrorCheckMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents viewRefrigerantTubingMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents viewControlWiringMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents viewPowerSupplyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolboxImageList As System.Windows.Forms.ImageList
    Friend WithEvents unitImageList As System.Windows.Forms.ImageList
    Friend WithEvents popupEditMenuStrip As System.Windows.Forms.ContextMenuStrip
    Private WithEvents popupCutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents popupCopyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents popupPasteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupUndoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupRedoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents popupLengthHeightSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents popupPropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents popupDeleteMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents popupInputLineMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents editInputLineMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents editSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents editRedoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents editUndoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents editPropertyMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
