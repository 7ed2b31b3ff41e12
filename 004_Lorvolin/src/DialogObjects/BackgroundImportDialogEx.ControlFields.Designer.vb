Imports Lorvolin.GUI.Reports
Imports C1.Win.C1Command

Namespace DialogObjects
Partial Public Class BackgroundImportDialogEx
    Inherits System.Windows.Forms.Form
    Private WithEvents _statusStrip As System.Windows.Forms.StatusStrip
    Private WithEvents _mainStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _drawingLocationStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents _drawingZoomStatusLabel As System.Windows.Forms.ToolStripStatusLabel

    Private WithEvents _rightCommandDock As C1CommandDock
    Private WithEvents _rightDockingTab As C1DockingTab

    Private WithEvents _drawingPaperSizeToolButton As System.Windows.Forms.ToolStripButton

    Private WithEvents _toolBarPanel As System.Windows.Forms.Panel

    Private WithEvents _mainToolStrip As System.Windows.Forms.ToolStrip
    Private WithEvents _undoToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents _redoToolButton As System.Windows.Forms.ToolStripButton

    Private WithEvents _saveCloseButton As System.Windows.Forms.Button

    Private WithEvents _openCadFileButton As System.Windows.Forms.Button

    Private WithEvents _openBackgroundFileButton As System.Windows.Forms.Button

    Private WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents _deleteToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents _zoomAllToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents _zoomInToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents _zoomOutToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents _zoomAreaToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents _gripScrollToolButton As System.Windows.Forms.ToolStripButton

    Private WithEvents _beforePaperSizeToolStripSeparator As System.Windows.Forms.ToolStripSeparator

    Private WithEvents _showGridlinesToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents _gridPropToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents _layersPropToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents _activeLayerToolLabel As System.Windows.Forms.ToolStripLabel
    Private WithEvents _activeLayerToolComboBox As System.Windows.Forms.ToolStripComboBox

    Private WithEvents _drawingPanel As System.Windows.Forms.Panel

    Private WithEvents _openCadFilePanel As System.Windows.Forms.Panel

    Private WithEvents _openBackgroundFilePanel As System.Windows.Forms.Panel

    Private WithEvents _saveClosePanel As System.Windows.Forms.Panel
    Private WithEvents _mainToolPanel As System.Windows.Forms.Panel
    Private WithEvents _shapePropToolButton As System.Windows.Forms.ToolStripButton
    Private WithEvents _backgroundAdjustTabPage As C1.Win.C1Command.C1DockingTabPage
    Private WithEvents _backgroundAdjustOkButton As System.Windows.Forms.Button
    Private WithEvents miniToolStrip As System.Windows.Forms.ToolStrip

    Private WithEvents _backgroundAdjustCancelButton As System.Windows.Forms.Button
    Private WithEvents _backgroundAdjustGrid As C1.Win.C1FlexGrid.C1FlexGrid

    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    Private WithEvents _selectAllToolButton As ToolStripButton

    Private WithEvents _trimmingModeToolButton As ToolStripButton

    Private WithEvents _hideEntityModeToolButton As ToolStripButton

    Friend WithEvents _adjustModePanel As Panel
    Friend WithEvents _adjustModeGroupBox As GroupBox
    Friend WithEvents _adjustVerticalRadioButton As RadioButton
    Friend WithEvents _adjustHorizontalRadioButton As RadioButton
    Friend WithEvents _adjustBothRadioButton As RadioButton
    Friend WithEvents adjustStartButtonPanel As Panel
    Friend WithEvents backgroundAdjustStartButton As Button
    Friend WithEvents HowToUseTextBox As RichTextBox
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents _importantPointToolStripButton As Windows.Forms.ToolStripButton
    Friend WithEvents _explodeCheckBox As CheckBox
    Friend WithEvents _textExclusionCheckBox As CheckBox
    Friend WithEvents _opacityLabel As Label
    Friend WithEvents _opacityComboBox As ComboBox
    Private WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents _rotateLeftToolStripButton As ToolStripButton
End Class
End Namespace
