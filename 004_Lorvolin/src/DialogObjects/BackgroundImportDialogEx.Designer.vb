Namespace DialogObjects
Partial Class BackgroundImportDialogEx
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BackgroundImportDialogEx))
        Me.miniToolStrip = New System.Windows.Forms.ToolStrip()
        Me._drawingPanel = New System.Windows.Forms.Panel()
        Me._rightCommandDock = New C1.Win.C1Command.C1CommandDock()
        Me._rightDockingTab = New C1.Win.C1Command.C1DockingTab()
        Me._backgroundAdjustTabPage = New C1.Win.C1Command.C1DockingTabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.HowToUseTextBox = New System.Windows.Forms.RichTextBox()
        Me._backgroundAdjustGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me._backgroundAdjustCancelButton = New System.Windows.Forms.Button()
        Me._backgroundAdjustOkButton = New System.Windows.Forms.Button()
        Me.adjustStartButtonPanel = New System.Windows.Forms.Panel()
        Me.backgroundAdjustStartButton = New System.Windows.Forms.Button()
        Me._adjustModePanel = New System.Windows.Forms.Panel()
        Me._adjustModeGroupBox = New System.Windows.Forms.GroupBox()
        Me._adjustVerticalRadioButton = New System.Windows.Forms.RadioButton()
        Me._adjustHorizontalRadioButton = New System.Windows.Forms.RadioButton()
        Me._adjustBothRadioButton = New System.Windows.Forms.RadioButton()
        Me._statusStrip = New System.Windows.Forms.StatusStrip()
        Me._mainStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me._drawingLocationStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me._drawingZoomStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me._toolBarPanel = New System.Windows.Forms.Panel()
        Me._mainToolPanel = New System.Windows.Forms.Panel()
        Me._mainToolStrip = New System.Windows.Forms.ToolStrip()
        Me._importantPointToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me._undoToolButton = New System.Windows.Forms.ToolStripButton()
        Me._redoToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me._rotateLeftToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me._rotateRightToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me._rotateAngleToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me._selectAllToolButton = New System.Windows.Forms.ToolStripButton()
        Me._trimmingModeToolButton = New System.Windows.Forms.ToolStripButton()
        Me._hideEntityModeToolButton = New System.Windows.Forms.ToolStripButton()
        Me._deleteToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me._zoomAllToolButton = New System.Windows.Forms.ToolStripButton()
        Me._zoomInToolButton = New System.Windows.Forms.ToolStripButton()
        Me._zoomOutToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me._zoomAreaToolButton = New System.Windows.Forms.ToolStripButton()
        Me._gripScrollToolButton = New System.Windows.Forms.ToolStripButton()
        Me._beforePaperSizeToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me._drawingPaperSizeToolButton = New System.Windows.Forms.ToolStripButton()
        Me._showGridlinesToolButton = New System.Windows.Forms.ToolStripButton()
        Me._gridPropToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me._layersPropToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me._activeLayerToolLabel = New System.Windows.Forms.ToolStripLabel()
        Me._activeLayerToolComboBox = New System.Windows.Forms.ToolStripComboBox()
        Me._shapePropToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me._saveClosePanel = New System.Windows.Forms.Panel()
        Me._saveCloseButton = New System.Windows.Forms.Button()
        Me._openCadFilePanel = New System.Windows.Forms.Panel()
        Me._opacityLabel = New System.Windows.Forms.Label()
        Me._opacityComboBox = New System.Windows.Forms.ComboBox()
        Me._textExclusionCheckBox = New System.Windows.Forms.CheckBox()
        Me._openCadFileButton = New System.Windows.Forms.Button()
        Me._explodeCheckBox = New System.Windows.Forms.CheckBox()
        Me._openBackgroundFilePanel = New System.Windows.Forms.Panel()
        Me._openBackgroundFileButton = New System.Windows.Forms.Button()
        CType(Me._rightCommandDock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._rightCommandDock.SuspendLayout()
        CType(Me._rightDockingTab, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._rightDockingTab.SuspendLayout()
        Me._backgroundAdjustTabPage.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me._backgroundAdjustGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.adjustStartButtonPanel.SuspendLayout()
        Me._adjustModePanel.SuspendLayout()
        Me._adjustModeGroupBox.SuspendLayout()
        Me._statusStrip.SuspendLayout()
        Me._toolBarPanel.SuspendLayout()
        Me._mainToolPanel.SuspendLayout()
        Me._mainToolStrip.SuspendLayout()
        Me._saveClosePanel.SuspendLayout()
        Me._openCadFilePanel.SuspendLayout()
        Me._openBackgroundFilePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'miniToolStrip
        '
        Me.miniToolStrip.AutoSize = False
        Me.miniToolStrip.CanOverflow = False
        Me.miniToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.miniToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.miniToolStrip.Location = New System.Drawing.Point(221, 8)
        Me.miniToolStrip.Name = "miniToolStrip"
        Me.miniToolStrip.Size = New System.Drawing.Size(275, 35)
        Me.miniToolStrip.TabIndex = 0
        '
        '_drawingPanel
        '
        Me._drawingPanel.BackColor = System.Drawing.SystemColors.Window
        Me._drawingPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._drawingPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._drawingPanel.Location = New System.Drawing.Point(0, 46)
        Me._drawingPanel.Name = "_drawingPanel"
        Me._drawingPanel.Size = New System.Drawing.Size(1035, 823)
        Me._drawingPanel.TabIndex = 1
        '
        '_rightCommandDock
        '
        Me._rightCommandDock.AllowFloat = False
        Me._rightCommandDock.AutoDockBottom = False
        Me._rightCommandDock.AutoDockLeft = False
        Me._rightCommandDock.AutoDockRight = False
        Me._rightCommandDock.AutoDockTop = False
        Me._rightCommandDock.Controls.Add(Me._rightDockingTab)
        Me._rightCommandDock.Dock = System.Windows.Forms.DockStyle.Right
        Me._rightCommandDock.DockingStyle = C1.Win.C1Command.DockingStyle.DockingStyleExtendedSplitting
        Me._rightCommandDock.Id = 4
        Me._rightCommandDock.Location = New System.Drawing.Point(1035, 46)
        Me._rightCommandDock.Name = "_rightCommandDock"
        Me._rightCommandDock.Size = New System.Drawing.Size(278, 823)
        '
        '_rightDockingTab
        '
        Me._rightDockingTab.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me._rightDockingTab.Animate = False
        Me._rightDockingTab.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._rightDockingTab.CanAutoHide = True
        Me._rightDockingTab.Controls.Add(Me._backgroundAdjustTabPage)
        Me._rightDockingTab.Location = New System.Drawing.Point(0, 0)
        Me._rightDockingTab.MultiLine = True
        Me._rightDockingTab.Name = "_rightDockingTab"
        Me._rightDockingTab.ShowCaption = True
        Me._rightDockingTab.ShowSingleTab = False
        Me._rightDockingTab.Size = New System.Drawing.Size(278, 823)
        Me._rightDockingTab.TabIndex = 0
        Me._rightDockingTab.TabsCanFocus = False
        Me._rightDockingTab.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.Fill
        Me._rightDockingTab.TabsSpacing = -1
        Me._rightDockingTab.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2007
        Me._rightDockingTab.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
        Me._rightDockingTab.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        '_backgroundAdjustTabPage
        '
        Me._backgroundAdjustTabPage.CaptionVisible = True
        Me._backgroundAdjustTabPage.Controls.Add(Me.Panel1)
        Me._backgroundAdjustTabPage.Controls.Add(Me._backgroundAdjustGrid)
        Me._backgroundAdjustTabPage.Controls.Add(Me._backgroundAdjustCancelButton)
        Me._backgroundAdjustTabPage.Controls.Add(Me._backgroundAdjustOkButton)
        Me._backgroundAdjustTabPage.Controls.Add(Me.adjustStartButtonPanel)
        Me._backgroundAdjustTabPage.Controls.Add(Me._adjustModePanel)
        Me._backgroundAdjustTabPage.Location = New System.Drawing.Point(3, 0)
        Me._backgroundAdjustTabPage.Name = "_backgroundAdjustTabPage"
        Me._backgroundAdjustTabPage.Size = New System.Drawing.Size(275, 822)
        Me._backgroundAdjustTabPage.TabForeColor = System.Drawing.SystemColors.ControlText
        Me._backgroundAdjustTabPage.TabIndex = 0
        Me._backgroundAdjustTabPage.Tag = "83004"
        Me._backgroundAdjustTabPage.Text = "画像のサイズ調整"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.HowToUseTextBox)
        Me.Panel1.Location = New System.Drawing.Point(0, 312)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(275, 498)
        Me.Panel1.TabIndex = 2
        '
        'HowToUseTextBox
        '
        Me.HowToUseTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.HowToUseTextBox.Location = New System.Drawing.Point(3, 3)
        Me.HowToUseTextBox.Name = "HowToUseTextBox"
        Me.HowToUseTextBox.ReadOnly = True
        Me.HowToUseTextBox.Size = New System.Drawing.Size(266, 492)
        Me.HowToUseTextBox.TabIndex = 0
        Me.HowToUseTextBox.Text = resources.GetString("HowToUseTextBox.Text")
        '
        '_backgroundAdjustGrid
        '
        Me._backgroundAdjustGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me._backgroundAdjustGrid.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me._backgroundAdjustGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me._backgroundAdjustGrid.AutoClipboard = True
        Me._backgroundAdjustGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me._backgroundAdjustGrid.ColumnInfo = resources.GetString("_backgroundAdjustGrid.ColumnInfo")
        Me._backgroundAdjustGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me._backgroundAdjustGrid.ExtendLastCol = True
        Me._backgroundAdjustGrid.Font = New System.Drawing.Font("Meiryo UI", 9.0!)
        Me._backgroundAdjustGrid.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me._backgroundAdjustGrid.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me._backgroundAdjustGrid.Location = New System.Drawing.Point(0, 112)
        Me._backgroundAdjustGrid.Name = "_backgroundAdjustGrid"
        Me._backgroundAdjustGrid.Rows.Count = 7
        Me._backgroundAdjustGrid.Rows.DefaultSize = 22
        Me._backgroundAdjustGrid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me._backgroundAdjustGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange
        Me._backgroundAdjustGrid.ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.Always
        Me._backgroundAdjustGrid.Size = New System.Drawing.Size(275, 158)
        Me._backgroundAdjustGrid.StyleInfo = resources.GetString("_backgroundAdjustGrid.StyleInfo")
        Me._backgroundAdjustGrid.TabIndex = 1
        '
        '_backgroundAdjustCancelButton
        '
        Me._backgroundAdjustCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._backgroundAdjustCancelButton.Location = New System.Drawing.Point(166, 276)
        Me._backgroundAdjustCancelButton.Margin = New System.Windows.Forms.Padding(3, 6, 0, 3)
        Me._backgroundAdjustCancelButton.Name = "_backgroundAdjustCancelButton"
        Me._backgroundAdjustCancelButton.Size = New System.Drawing.Size(98, 30)
        Me._backgroundAdjustCancelButton.TabIndex = 1
        Me._backgroundAdjustCancelButton.Tag = "83057"
        Me._backgroundAdjustCancelButton.Text = "キャンセル"
        Me._backgroundAdjustCancelButton.UseVisualStyleBackColor = True
        '
        '_backgroundAdjustOkButton
        '
        Me._backgroundAdjustOkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._backgroundAdjustOkButton.Location = New System.Drawing.Point(64, 276)
        Me._backgroundAdjustOkButton.Name = "_backgroundAdjustOkButton"
        Me._backgroundAdjustOkButton.Size = New System.Drawing.Size(98, 30)
        Me._backgroundAdjustOkButton.TabIndex = 0
        Me._backgroundAdjustOkButton.Text = "OK"
        Me._backgroundAdjustOkButton.UseVisualStyleBackColor = True
        '
        'adjustStartButtonPanel
        '
        Me.adjustStartButtonPanel.Controls.Add(Me.backgroundAdjustStartButton)
        Me.adjustStartButtonPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.adjustStartButtonPanel.Location = New System.Drawing.Point(0, 82)
        Me.adjustStartButtonPanel.Name = "adjustStartButtonPanel"
        Me.adjustStartButtonPanel.Size = New System.Drawing.Size(275, 30)
        Me.adjustStartButtonPanel.TabIndex = 0
        '
        'backgroundAdjustStartButton
        '
        Me.backgroundAdjustStartButton.Location = New System.Drawing.Point(3, 3)
        Me.backgroundAdjustStartButton.Name = "backgroundAdjustStartButton"
        Me.backgroundAdjustStartButton.Size = New System.Drawing.Size(140, 23)
        Me.backgroundAdjustStartButton.TabIndex = 0
        Me.backgroundAdjustStartButton.Tag = "83009"
        Me.backgroundAdjustStartButton.Text = "Start Adjustment"
        Me.backgroundAdjustStartButton.UseVisualStyleBackColor = True
        '
        '_adjustModePanel
        '
        Me._adjustModePanel.Controls.Add(Me._adjustModeGroupBox)
        Me._adjustModePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._adjustModePanel.Location = New System.Drawing.Point(0, 27)
        Me._adjustModePanel.Name = "_adjustModePanel"
        Me._adjustModePanel.Size = New System.Drawing.Size(275, 55)
        Me._adjustModePanel.TabIndex = 3
        '
        '_adjustModeGroupBox
        '
        Me._adjustModeGroupBox.Controls.Add(Me._adjustVerticalRadioButton)
        Me._adjustModeGroupBox.Controls.Add(Me._adjustHorizontalRadioButton)
        Me._adjustModeGroupBox.Controls.Add(Me._adjustBothRadioButton)
        Me._adjustModeGroupBox.Location = New System.Drawing.Point(6, 3)
        Me._adjustModeGroupBox.Name = "_adjustModeGroupBox"
        Me._adjustModeGroupBox.Size = New System.Drawing.Size(263, 48)
        Me._adjustModeGroupBox.TabIndex = 0
        Me._adjustModeGroupBox.TabStop = False
        Me._adjustModeGroupBox.Tag = "83005"
        Me._adjustModeGroupBox.Text = "計測モード"
        '
        '_adjustVerticalRadioButton
        '
        Me._adjustVerticalRadioButton.AutoSize = True
        Me._adjustVerticalRadioButton.Location = New System.Drawing.Point(98, 22)
        Me._adjustVerticalRadioButton.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me._adjustVerticalRadioButton.Name = "_adjustVerticalRadioButton"
        Me._adjustVerticalRadioButton.Size = New System.Drawing.Size(58, 19)
        Me._adjustVerticalRadioButton.TabIndex = 1
        Me._adjustVerticalRadioButton.Tag = "83008"
        Me._adjustVerticalRadioButton.Text = "縦のみ"
        Me._adjustVerticalRadioButton.UseVisualStyleBackColor = True
        '
        '_adjustHorizontalRadioButton
        '
        Me._adjustHorizontalRadioButton.AutoSize = True
        Me._adjustHorizontalRadioButton.Checked = True
        Me._adjustHorizontalRadioButton.Location = New System.Drawing.Point(11, 22)
        Me._adjustHorizontalRadioButton.Margin = New System.Windows.Forms.Padding(15, 3, 3, 3)
        Me._adjustHorizontalRadioButton.Name = "_adjustHorizontalRadioButton"
        Me._adjustHorizontalRadioButton.Size = New System.Drawing.Size(58, 19)
        Me._adjustHorizontalRadioButton.TabIndex = 0
        Me._adjustHorizontalRadioButton.TabStop = True
        Me._adjustHorizontalRadioButton.Tag = "83007"
        Me._adjustHorizontalRadioButton.Text = "横のみ"
        Me._adjustHorizontalRadioButton.UseVisualStyleBackColor = True
        '
        '_adjustBothRadioButton
        '
        Me._adjustBothRadioButton.AutoSize = True
        Me._adjustBothRadioButton.Location = New System.Drawing.Point(183, 22)
        Me._adjustBothRadioButton.Margin = New System.Windows.Forms.Padding(9, 3, 3, 3)
        Me._adjustBothRadioButton.Name = "_adjustBothRadioButton"
        Me._adjustBothRadioButton.Size = New System.Drawing.Size(57, 19)
        Me._adjustBothRadioButton.TabIndex = 2
        Me._adjustBothRadioButton.Tag = "83006"
        Me._adjustBothRadioButton.Text = "橫と縦"
        Me._adjustBothRadioButton.UseVisualStyleBackColor = True
        '
        '_statusStrip
        '
        Me._statusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mainStatusLabel, Me._drawingLocationStatusLabel, Me._drawingZoomStatusLabel})
        Me._statusStrip.Location = New System.Drawing.Point(0, 869)
        Me._statusStrip.Name = "_statusStrip"
        Me._statusStrip.Size = New System.Drawing.Size(1313, 27)
        Me._statusStrip.TabIndex = 0
        '
        '_mainStatusLabel
        '
        Me._mainStatusLabel.BackColor = System.Drawing.SystemColors.Control
        Me._mainStatusLabel.Name = "_mainStatusLabel"
        Me._mainStatusLabel.Size = New System.Drawing.Size(978, 22)
        Me._mainStatusLabel.Spring = True
        Me._mainStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_drawingLocationStatusLabel
        '
        Me._drawingLocationStatusLabel.AutoSize = False
        Me._drawingLocationStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me._drawingLocationStatusLabel.Name = "_drawingLocationStatusLabel"
        Me._drawingLocationStatusLabel.Size = New System.Drawing.Size(210, 22)
        '
        '_drawingZoomStatusLabel
        '
        Me._drawingZoomStatusLabel.AutoSize = False
        Me._drawingZoomStatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me._drawingZoomStatusLabel.Name = "_drawingZoomStatusLabel"
        Me._drawingZoomStatusLabel.Size = New System.Drawing.Size(110, 22)
        '
        '_toolBarPanel
        '
        Me._toolBarPanel.Controls.Add(Me._mainToolPanel)
        Me._toolBarPanel.Controls.Add(Me._saveClosePanel)
        Me._toolBarPanel.Controls.Add(Me._openCadFilePanel)
        Me._toolBarPanel.Controls.Add(Me._openBackgroundFilePanel)
        Me._toolBarPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me._toolBarPanel.Location = New System.Drawing.Point(0, 0)
        Me._toolBarPanel.Name = "_toolBarPanel"
        Me._toolBarPanel.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me._toolBarPanel.Size = New System.Drawing.Size(1313, 46)
        Me._toolBarPanel.TabIndex = 0
        '
        '_mainToolPanel
        '
        Me._mainToolPanel.Controls.Add(Me._mainToolStrip)
        Me._mainToolPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._mainToolPanel.Location = New System.Drawing.Point(585, 0)
        Me._mainToolPanel.Name = "_mainToolPanel"
        Me._mainToolPanel.Padding = New System.Windows.Forms.Padding(0, 8, 0, 5)
        Me._mainToolPanel.Size = New System.Drawing.Size(579, 46)
        Me._mainToolPanel.TabIndex = 2
        '
        '_mainToolStrip
        '
        Me._mainToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me._mainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me._mainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._importantPointToolStripButton, Me._undoToolButton, Me._redoToolButton, Me.ToolStripSeparator2, Me._rotateLeftToolStripButton, Me._rotateRightToolStripButton, Me._rotateAngleToolStripButton, Me.ToolStripSeparator3, Me._selectAllToolButton, Me._trimmingModeToolButton, Me._hideEntityModeToolButton, Me._deleteToolButton, Me.ToolStripSeparator4, Me._zoomAllToolButton, Me._zoomInToolButton, Me._zoomOutToolButton, Me.ToolStripSeparator5, Me._zoomAreaToolButton, Me._gripScrollToolButton, Me._beforePaperSizeToolStripSeparator, Me._drawingPaperSizeToolButton, Me._showGridlinesToolButton, Me._gridPropToolButton, Me.ToolStripSeparator6, Me._layersPropToolButton, Me.ToolStripSeparator8, Me._activeLayerToolLabel, Me._activeLayerToolComboBox, Me._shapePropToolButton, Me.ToolStripSeparator1})
        Me._mainToolStrip.Location = New System.Drawing.Point(0, 8)
        Me._mainToolStrip.Name = "_mainToolStrip"
        Me._mainToolStrip.Size = New System.Drawing.Size(579, 33)
        Me._mainToolStrip.TabIndex = 0
        Me._mainToolStrip.Text = "ToolStrip1"
        '
        '_importantPointToolStripButton
        '
        Me._importantPointToolStripButton.Image = CType(resources.GetObject("_importantPointToolStripButton.Image"), System.Drawing.Image)
        Me._importantPointToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._importantPointToolStripButton.Name = "_importantPointToolStripButton"
        Me._importantPointToolStripButton.Size = New System.Drawing.Size(165, 30)
        Me._importantPointToolStripButton.Text = "背景図インポート時の注意点"
        '
        '_undoToolButton
        '
        Me._undoToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._undoToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._undoToolButton.Name = "_undoToolButton"
        Me._undoToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._undoToolButton.Size = New System.Drawing.Size(23, 30)
        '
        '_redoToolButton
        '
        Me._redoToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._redoToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._redoToolButton.Name = "_redoToolButton"
        Me._redoToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._redoToolButton.Size = New System.Drawing.Size(23, 30)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Padding = New System.Windows.Forms.Padding(5)
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 33)
        Me.ToolStripSeparator2.Visible = False
        '
        '_rotateLeftToolStripButton
        '
        Me._rotateLeftToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._rotateLeftToolStripButton.Image = CType(resources.GetObject("_rotateLeftToolStripButton.Image"), System.Drawing.Image)
        Me._rotateLeftToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._rotateLeftToolStripButton.Name = "_rotateLeftToolStripButton"
        Me._rotateLeftToolStripButton.Size = New System.Drawing.Size(23, 30)
        Me._rotateLeftToolStripButton.Text = "ToolStripButton1"
        '
        '_rotateRightToolStripButton
        '
        Me._rotateRightToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._rotateRightToolStripButton.Image = CType(resources.GetObject("_rotateRightToolStripButton.Image"), System.Drawing.Image)
        Me._rotateRightToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._rotateRightToolStripButton.Name = "_rotateRightToolStripButton"
        Me._rotateRightToolStripButton.Size = New System.Drawing.Size(23, 30)
        Me._rotateRightToolStripButton.Text = "ToolStripButton2"
        '
        '_rotateAngleToolStripButton
        '
        Me._rotateAngleToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._rotateAngleToolStripButton.Image = CType(resources.GetObject("_rotateAngleToolStripButton.Image"), System.Drawing.Image)
        Me._rotateAngleToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._rotateAngleToolStripButton.Name = "_rotateAngleToolStripButton"
        Me._rotateAngleToolStripButton.Size = New System.Drawing.Size(23, 30)
        Me._rotateAngleToolStripButton.Text = "ToolStripButton2"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Padding = New System.Windows.Forms.Padding(5)
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 33)
        Me.ToolStripSeparator3.Visible = False
        '
        '_selectAllToolButton
        '
        Me._selectAllToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._selectAllToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._selectAllToolButton.Name = "_selectAllToolButton"
        Me._selectAllToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._selectAllToolButton.Size = New System.Drawing.Size(23, 30)
        Me._selectAllToolButton.Visible = False
        '
        '_trimmingModeToolButton
        '
        Me._trimmingModeToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._trimmingModeToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._trimmingModeToolButton.Name = "_trimmingModeToolButton"
        Me._trimmingModeToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._trimmingModeToolButton.Size = New System.Drawing.Size(23, 30)
        Me._trimmingModeToolButton.Visible = False
        '
        '_hideEntityModeToolButton
        '
        Me._hideEntityModeToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._hideEntityModeToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._hideEntityModeToolButton.Name = "_hideEntityModeToolButton"
        Me._hideEntityModeToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._hideEntityModeToolButton.Size = New System.Drawing.Size(23, 30)
        Me._hideEntityModeToolButton.Visible = False
        '
        '_deleteToolButton
        '
        Me._deleteToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._deleteToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._deleteToolButton.Name = "_deleteToolButton"
        Me._deleteToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._deleteToolButton.Size = New System.Drawing.Size(23, 30)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Padding = New System.Windows.Forms.Padding(5)
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 33)
        '
        '_zoomAllToolButton
        '
        Me._zoomAllToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._zoomAllToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._zoomAllToolButton.Name = "_zoomAllToolButton"
        Me._zoomAllToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._zoomAllToolButton.Size = New System.Drawing.Size(23, 30)
        '
        '_zoomInToolButton
        '
        Me._zoomInToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._zoomInToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._zoomInToolButton.Name = "_zoomInToolButton"
        Me._zoomInToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._zoomInToolButton.Size = New System.Drawing.Size(23, 30)
        '
        '_zoomOutToolButton
        '
        Me._zoomOutToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._zoomOutToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._zoomOutToolButton.Name = "_zoomOutToolButton"
        Me._zoomOutToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._zoomOutToolButton.Size = New System.Drawing.Size(23, 30)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Padding = New System.Windows.Forms.Padding(5)
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 33)
        Me.ToolStripSeparator5.Visible = False
        '
        '_zoomAreaToolButton
        '
        Me._zoomAreaToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._zoomAreaToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._zoomAreaToolButton.Name = "_zoomAreaToolButton"
        Me._zoomAreaToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._zoomAreaToolButton.Size = New System.Drawing.Size(23, 30)
        Me._zoomAreaToolButton.Visible = False
        '
        '_gripScrollToolButton
        '
        Me._gripScrollToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._gripScrollToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._gripScrollToolButton.Name = "_gripScrollToolButton"
        Me._gripScrollToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._gripScrollToolButton.Size = New System.Drawing.Size(23, 30)
        Me._gripScrollToolButton.Visible = False
        '
        '_beforePaperSizeToolStripSeparator
        '
        Me._beforePaperSizeToolStripSeparator.Name = "_beforePaperSizeToolStripSeparator"
        Me._beforePaperSizeToolStripSeparator.Padding = New System.Windows.Forms.Padding(5)
        Me._beforePaperSizeToolStripSeparator.Size = New System.Drawing.Size(6, 33)
        '
        '_drawingPaperSizeToolButton
        '
        Me._drawingPaperSizeToolButton.CheckOnClick = True
        Me._drawingPaperSizeToolButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._drawingPaperSizeToolButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me._drawingPaperSizeToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._drawingPaperSizeToolButton.Name = "_drawingPaperSizeToolButton"
        Me._drawingPaperSizeToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._drawingPaperSizeToolButton.Size = New System.Drawing.Size(26, 30)
        Me._drawingPaperSizeToolButton.Tag = ""
        Me._drawingPaperSizeToolButton.Text = "*"
        Me._drawingPaperSizeToolButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        '_showGridlinesToolButton
        '
        Me._showGridlinesToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._showGridlinesToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._showGridlinesToolButton.Name = "_showGridlinesToolButton"
        Me._showGridlinesToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._showGridlinesToolButton.Size = New System.Drawing.Size(23, 30)
        Me._showGridlinesToolButton.Visible = False
        '
        '_gridPropToolButton
        '
        Me._gridPropToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._gridPropToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._gridPropToolButton.Name = "_gridPropToolButton"
        Me._gridPropToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._gridPropToolButton.Size = New System.Drawing.Size(23, 30)
        Me._gridPropToolButton.Visible = False
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Padding = New System.Windows.Forms.Padding(5)
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 33)
        Me.ToolStripSeparator6.Visible = False
        '
        '_layersPropToolButton
        '
        Me._layersPropToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._layersPropToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._layersPropToolButton.Name = "_layersPropToolButton"
        Me._layersPropToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._layersPropToolButton.Size = New System.Drawing.Size(23, 30)
        Me._layersPropToolButton.Visible = False
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Padding = New System.Windows.Forms.Padding(5)
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 33)
        '
        '_activeLayerToolLabel
        '
        Me._activeLayerToolLabel.Name = "_activeLayerToolLabel"
        Me._activeLayerToolLabel.Size = New System.Drawing.Size(38, 30)
        Me._activeLayerToolLabel.Text = "レイヤ:"
        Me._activeLayerToolLabel.Visible = False
        '
        '_activeLayerToolComboBox
        '
        Me._activeLayerToolComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._activeLayerToolComboBox.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me._activeLayerToolComboBox.Name = "_activeLayerToolComboBox"
        Me._activeLayerToolComboBox.Size = New System.Drawing.Size(120, 33)
        Me._activeLayerToolComboBox.Visible = False
        '
        '_shapePropToolButton
        '
        Me._shapePropToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me._shapePropToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me._shapePropToolButton.Name = "_shapePropToolButton"
        Me._shapePropToolButton.Padding = New System.Windows.Forms.Padding(5)
        Me._shapePropToolButton.Size = New System.Drawing.Size(23, 30)
        Me._shapePropToolButton.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 33)
        '
        '_saveClosePanel
        '
        Me._saveClosePanel.Controls.Add(Me._saveCloseButton)
        Me._saveClosePanel.Dock = System.Windows.Forms.DockStyle.Right
        Me._saveClosePanel.Location = New System.Drawing.Point(1164, 0)
        Me._saveClosePanel.Name = "_saveClosePanel"
        Me._saveClosePanel.Padding = New System.Windows.Forms.Padding(8, 8, 0, 8)
        Me._saveClosePanel.Size = New System.Drawing.Size(141, 46)
        Me._saveClosePanel.TabIndex = 3
        '
        '_saveCloseButton
        '
        Me._saveCloseButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me._saveCloseButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._saveCloseButton.Location = New System.Drawing.Point(8, 8)
        Me._saveCloseButton.Name = "_saveCloseButton"
        Me._saveCloseButton.Size = New System.Drawing.Size(133, 30)
        Me._saveCloseButton.TabIndex = 0
        Me._saveCloseButton.Tag = "83003"
        Me._saveCloseButton.Text = " 保存して閉じる"
        Me._saveCloseButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._saveCloseButton.UseVisualStyleBackColor = True
        '
        '_openCadFilePanel
        '
        Me._openCadFilePanel.Controls.Add(Me._opacityLabel)
        Me._openCadFilePanel.Controls.Add(Me._opacityComboBox)
        Me._openCadFilePanel.Controls.Add(Me._textExclusionCheckBox)
        Me._openCadFilePanel.Controls.Add(Me._openCadFileButton)
        Me._openCadFilePanel.Controls.Add(Me._explodeCheckBox)
        Me._openCadFilePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._openCadFilePanel.Location = New System.Drawing.Point(178, 0)
        Me._openCadFilePanel.Name = "_openCadFilePanel"
        Me._openCadFilePanel.Padding = New System.Windows.Forms.Padding(0, 8, 8, 8)
        Me._openCadFilePanel.Size = New System.Drawing.Size(407, 46)
        Me._openCadFilePanel.TabIndex = 1
        '
        '_opacityLabel
        '
        Me._opacityLabel.Location = New System.Drawing.Point(282, 16)
        Me._opacityLabel.Name = "_opacityLabel"
        Me._opacityLabel.Size = New System.Drawing.Size(60, 18)
        Me._opacityLabel.TabIndex = 3
        Me._opacityLabel.Tag = "83075"
        Me._opacityLabel.Text = "不透明度:"
        Me._opacityLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_opacityComboBox
        '
        Me._opacityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._opacityComboBox.FormattingEnabled = True
        Me._opacityComboBox.Location = New System.Drawing.Point(348, 13)
        Me._opacityComboBox.Name = "_opacityComboBox"
        Me._opacityComboBox.Size = New System.Drawing.Size(53, 23)
        Me._opacityComboBox.TabIndex = 4
        '
        '_textExclusionCheckBox
        '
        Me._textExclusionCheckBox.AutoSize = True
        Me._textExclusionCheckBox.Location = New System.Drawing.Point(181, 15)
        Me._textExclusionCheckBox.Name = "_textExclusionCheckBox"
        Me._textExclusionCheckBox.Size = New System.Drawing.Size(95, 19)
        Me._textExclusionCheckBox.TabIndex = 2
        Me._textExclusionCheckBox.Tag = "83074"
        Me._textExclusionCheckBox.Text = "テキストを除外"
        Me._textExclusionCheckBox.UseVisualStyleBackColor = True
        '
        '_openCadFileButton
        '
        Me._openCadFileButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._openCadFileButton.Location = New System.Drawing.Point(0, 8)
        Me._openCadFileButton.Name = "_openCadFileButton"
        Me._openCadFileButton.Size = New System.Drawing.Size(162, 30)
        Me._openCadFileButton.TabIndex = 0
        Me._openCadFileButton.Tag = "83002"
        Me._openCadFileButton.Text = "CAD図の挿入・変更..."
        Me._openCadFileButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._openCadFileButton.UseVisualStyleBackColor = True
        '
        '_explodeCheckBox
        '
        Me._explodeCheckBox.AutoSize = True
        Me._explodeCheckBox.Checked = True
        Me._explodeCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me._explodeCheckBox.Location = New System.Drawing.Point(312, 22)
        Me._explodeCheckBox.Name = "_explodeCheckBox"
        Me._explodeCheckBox.Size = New System.Drawing.Size(92, 19)
        Me._explodeCheckBox.TabIndex = 1
        Me._explodeCheckBox.Tag = "83073"
        Me._explodeCheckBox.Text = "ブロックを分解"
        Me._explodeCheckBox.UseVisualStyleBackColor = True
        Me._explodeCheckBox.Visible = False
        '
        '_openBackgroundFilePanel
        '
        Me._openBackgroundFilePanel.Controls.Add(Me._openBackgroundFileButton)
        Me._openBackgroundFilePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me._openBackgroundFilePanel.Location = New System.Drawing.Point(8, 0)
        Me._openBackgroundFilePanel.Name = "_openBackgroundFilePanel"
        Me._openBackgroundFilePanel.Padding = New System.Windows.Forms.Padding(0, 8, 8, 8)
        Me._openBackgroundFilePanel.Size = New System.Drawing.Size(170, 46)
        Me._openBackgroundFilePanel.TabIndex = 0
        '
        '_openBackgroundFileButton
        '
        Me._openBackgroundFileButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me._openBackgroundFileButton.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._openBackgroundFileButton.Location = New System.Drawing.Point(0, 8)
        Me._openBackgroundFileButton.Name = "_openBackgroundFileButton"
        Me._openBackgroundFileButton.Size = New System.Drawing.Size(162, 30)
        Me._openBackgroundFileButton.TabIndex = 0
        Me._openBackgroundFileButton.Tag = "83001"
        Me._openBackgroundFileButton.Text = " 画像の挿入・変更..."
        Me._openBackgroundFileButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me._openBackgroundFileButton.UseVisualStyleBackColor = True
        '
        'BackgroundImportDialogEx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1313, 896)
        Me.Controls.Add(Me._drawingPanel)
        Me.Controls.Add(Me._rightCommandDock)
        Me.Controls.Add(Me._statusStrip)
        Me.Controls.Add(Me._toolBarPanel)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "BackgroundImportDialogEx"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "83000"
        Me.Text = "背景図のインポート"
        CType(Me._rightCommandDock, System.ComponentModel.ISupportInitialize).EndInit()
        Me._rightCommandDock.ResumeLayout(False)
        CType(Me._rightDockingTab, System.ComponentModel.ISupportInitialize).EndInit()
        Me._rightDockingTab.ResumeLayout(False)
        Me._backgroundAdjustTabPage.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me._backgroundAdjustGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.adjustStartButtonPanel.ResumeLayout(False)
        Me._adjustModePanel.ResumeLayout(False)
        Me._adjustModeGroupBox.ResumeLayout(False)
        Me._adjustModeGroupBox.PerformLayout()
        Me._statusStrip.ResumeLayout(False)
        Me._statusStrip.PerformLayout()
        Me._toolBarPanel.ResumeLayout(False)
        Me._mainToolPanel.ResumeLayout(False)
        Me._mainToolPanel.PerformLayout()
        Me._mainToolStrip.ResumeLayout(False)
        Me._mainToolStrip.PerformLayout()
        Me._saveClosePanel.ResumeLayout(False)
        Me._openCadFilePanel.ResumeLayout(False)
        Me._openCadFilePanel.PerformLayout()
        Me._openBackgroundFilePanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
