Namespace DialogObjects
Partial Class CentralizedControlEquipmentDialog
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CentralizedControlEquipmentDialog))
        Dim C1TreeColumn1 As C1.Win.TreeView.C1TreeColumn = New C1.Win.TreeView.C1TreeColumn()
        Dim C1TreeColumn2 As C1.Win.TreeView.C1TreeColumn = New C1.Win.TreeView.C1TreeColumn()
        Dim C1TreeColumn3 As C1.Win.TreeView.C1TreeColumn = New C1.Win.TreeView.C1TreeColumn()
        Me._okButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me._previewButton = New System.Windows.Forms.Button()
        Me.howToUseTextBox = New System.Windows.Forms.TextBox()
        Me.mainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.deleteToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.addLineToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.moveUpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.moveDownToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.expandSystemNodeToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.expandSystemNodeToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me._annotationToolStripLabel = New System.Windows.Forms.ToolStripLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.classC1TreeView = New C1.Win.TreeView.C1TreeView()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.instanceC1TreeView = New C1.Win.TreeView.C1TreeView()
        Me.C1SuperTooltip1 = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.WarningMessageLabel = New System.Windows.Forms.Label()
        Me.systemC1TreeView = New C1.Win.TreeView.C1TreeView()
        Me.popupContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.deleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.addNewLineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.moveUpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.moveDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1.SuspendLayout()
        Me.mainToolStrip.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.classC1TreeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.instanceC1TreeView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.systemC1TreeView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.popupContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(660, 43)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 1
        Me._okButton.Tag = "86013"
        Me._okButton.Text = "OK"
        Me._okButton.UseVisualStyleBackColor = True
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(741, 43)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Tag = "86014"
        Me._cancelButton.Text = "Cancel"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._previewButton)
        Me.Panel1.Controls.Add(Me.howToUseTextBox)
        Me.Panel1.Controls.Add(Me._okButton)
        Me.Panel1.Controls.Add(Me._cancelButton)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 417)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(824, 74)
        Me.Panel1.TabIndex = 1
        '
        '_previewButton
        '
        Me._previewButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._previewButton.Location = New System.Drawing.Point(561, 43)
        Me._previewButton.Name = "_previewButton"
        Me._previewButton.Size = New System.Drawing.Size(75, 23)
        Me._previewButton.TabIndex = 3
        Me._previewButton.Tag = "86012"
        Me._previewButton.Text = "Preview..."
        Me._previewButton.UseVisualStyleBackColor = True
        '
        'howToUseTextBox
        '
        Me.howToUseTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.howToUseTextBox.Location = New System.Drawing.Point(6, 6)
        Me.howToUseTextBox.Multiline = True
        Me.howToUseTextBox.Name = "howToUseTextBox"
        Me.howToUseTextBox.ReadOnly = True
        Me.howToUseTextBox.Size = New System.Drawing.Size(550, 59)
        Me.howToUseTextBox.TabIndex = 0
        Me.howToUseTextBox.TabStop = False
        Me.howToUseTextBox.Text = resources.GetString("howToUseTextBox.Text")
        '
        'mainToolStrip
        '
        Me.mainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.mainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.deleteToolStripButton, Me.addLineToolStripButton, Me.ToolStripSeparator2, Me.moveUpToolStripButton, Me.moveDownToolStripButton, Me.ToolStripSeparator1, Me.expandSystemNodeToolStripButton, Me.expandSystemNodeToolStripSeparator, Me._annotationToolStripLabel})
        Me.mainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.mainToolStrip.Name = "mainToolStrip"
        Me.mainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mainToolStrip.Size = New System.Drawing.Size(824, 25)
        Me.mainToolStrip.TabIndex = 0
        Me.mainToolStrip.Text = "ToolStrip1"
        '
        'deleteToolStripButton
        '
        Me.deleteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.deleteToolStripButton.Image = Global.Lorvolin.Properties.Resources.DeleteRed
        Me.deleteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.deleteToolStripButton.Margin = New System.Windows.Forms.Padding(8, 1, 0, 2)
        Me.deleteToolStripButton.Name = "deleteToolStripButton"
        Me.deleteToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.deleteToolStripButton.Tag = ""
        Me.deleteToolStripButton.Text = "ToolStripButton1"
        Me.deleteToolStripButton.ToolTipText = "86015"
        '
        'addLineToolStripButton
        '
        Me.addLineToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.addLineToolStripButton.Image = Global.Lorvolin.Properties.Resources.NewDocument
        Me.addLineToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.addLineToolStripButton.Name = "addLineToolStripButton"
        Me.addLineToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.addLineToolStripButton.Tag = "86006"
        Me.addLineToolStripButton.Text = "ToolStripButton1"
        Me.addLineToolStripButton.ToolTipText = "86006"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'moveUpToolStripButton
        '
        Me.moveUpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.moveUpToolStripButton.Image = Global.Lorvolin.Properties.Resources.MoveUp
        Me.moveUpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.moveUpToolStripButton.Name = "moveUpToolStripButton"
        Me.moveUpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.moveUpToolStripButton.Tag = ""
        Me.moveUpToolStripButton.Text = "ToolStripButton1"
        Me.moveUpToolStripButton.ToolTipText = "86018"
        '
        'moveDownToolStripButton
        '
        Me.moveDownToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.moveDownToolStripButton.Image = Global.Lorvolin.Properties.Resources.MoveDown
        Me.moveDownToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.moveDownToolStripButton.Name = "moveDownToolStripButton"
        Me.moveDownToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.moveDownToolStripButton.Tag = ""
        Me.moveDownToolStripButton.Text = "ToolStripButton2"
        Me.moveDownToolStripButton.ToolTipText = "86019"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'expandSystemNodeToolStripButton
        '
        Me.expandSystemNodeToolStripButton.CheckOnClick = True
        Me.expandSystemNodeToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.expandSystemNodeToolStripButton.Image = Global.Lorvolin.Properties.Resources.ExpandSystemTree
        Me.expandSystemNodeToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.expandSystemNodeToolStripButton.Name = "expandSystemNodeToolStripButton"
        Me.expandSystemNodeToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.expandSystemNodeToolStripButton.Tag = "86005"
        Me.expandSystemNodeToolStripButton.Text = "ToolStripButton1"
        Me.expandSystemNodeToolStripButton.ToolTipText = "86005"
        '
        'expandSystemNodeToolStripSeparator
        '
        Me.expandSystemNodeToolStripSeparator.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.expandSystemNodeToolStripSeparator.Name = "expandSystemNodeToolStripSeparator"
        Me.expandSystemNodeToolStripSeparator.Size = New System.Drawing.Size(6, 25)
        '
        '_annotationToolStripLabel
        '
        Me._annotationToolStripLabel.ForeColor = System.Drawing.Color.Red
        Me._annotationToolStripLabel.Name = "_annotationToolStripLabel"
        Me._annotationToolStripLabel.Size = New System.Drawing.Size(19, 22)
        Me._annotationToolStripLabel.Text = "※"
        Me._annotationToolStripLabel.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.classC1TreeView)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(824, 392)
        Me.SplitContainer1.SplitterDistance = 311
        Me.SplitContainer1.TabIndex = 3
        '
        'classC1TreeView
        '
        Me.classC1TreeView.AllowDrop = True
        Me.classC1TreeView.BackColor = System.Drawing.Color.Ivory
        Me.classC1TreeView.ButtonImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.classC1TreeView.ButtonImageList.ImageSize = New System.Drawing.Size(9, 9)
        Me.classC1TreeView.ButtonImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.classC1TreeView.CheckImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.classC1TreeView.CheckImageList.ImageSize = New System.Drawing.Size(13, 13)
        Me.classC1TreeView.CheckImageList.TransparentColor = System.Drawing.Color.Transparent
        C1TreeColumn1.DisplayFieldName = Nothing
        C1TreeColumn1.HeaderText = "Centralized Control Equipment"
        C1TreeColumn1.Name = "Column1"
        C1TreeColumn1.Styles.Default.BackColor = System.Drawing.Color.Ivory
        C1TreeColumn1.Styles.Hot.BackColor = System.Drawing.Color.Bisque
        C1TreeColumn1.Styles.UnfocusedSelected.BackColor = System.Drawing.Color.Ivory
        C1TreeColumn1.Styles.UnfocusedSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.classC1TreeView.Columns.Add(C1TreeColumn1)
        Me.classC1TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.classC1TreeView.Location = New System.Drawing.Point(0, 0)
        Me.classC1TreeView.Name = "classC1TreeView"
        Me.classC1TreeView.Size = New System.Drawing.Size(311, 392)
        Me.classC1TreeView.Styles.Default.BackColor = System.Drawing.Color.Ivory
        Me.classC1TreeView.Styles.Hot.BackColor = System.Drawing.Color.Bisque
        Me.classC1TreeView.Styles.UnfocusedSelected.BackColor = System.Drawing.Color.Ivory
        Me.classC1TreeView.Styles.UnfocusedSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.classC1TreeView.TabIndex = 0
        Me.classC1TreeView.Tag = ""
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer3)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.systemC1TreeView)
        Me.SplitContainer2.Size = New System.Drawing.Size(509, 392)
        Me.SplitContainer2.SplitterDistance = 270
        Me.SplitContainer2.TabIndex = 0
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.instanceC1TreeView)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.BackColor = System.Drawing.Color.Azure
        Me.SplitContainer3.Panel2.Controls.Add(Me.WarningMessageLabel)
        Me.SplitContainer3.Size = New System.Drawing.Size(270, 392)
        Me.SplitContainer3.SplitterDistance = 350
        Me.SplitContainer3.TabIndex = 1
        '
        'instanceC1TreeView
        '
        Me.instanceC1TreeView.AllowDrop = True
        Me.instanceC1TreeView.BackColor = System.Drawing.Color.Azure
        Me.instanceC1TreeView.ButtonImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.instanceC1TreeView.ButtonImageList.ImageSize = New System.Drawing.Size(9, 9)
        Me.instanceC1TreeView.ButtonImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.instanceC1TreeView.CheckImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.instanceC1TreeView.CheckImageList.ImageSize = New System.Drawing.Size(13, 13)
        Me.instanceC1TreeView.CheckImageList.TransparentColor = System.Drawing.Color.Transparent
        C1TreeColumn2.DisplayFieldName = Nothing
        C1TreeColumn2.HeaderText = "System Configuration Tree"
        C1TreeColumn2.Name = "Column1"
        C1TreeColumn2.Styles.Default.BackColor = System.Drawing.Color.Azure
        C1TreeColumn2.Styles.Hot.BackColor = System.Drawing.Color.PaleTurquoise
        C1TreeColumn2.Styles.UnfocusedSelected.BackColor = System.Drawing.Color.Azure
        C1TreeColumn2.Styles.UnfocusedSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.instanceC1TreeView.Columns.Add(C1TreeColumn2)
        Me.instanceC1TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.instanceC1TreeView.Location = New System.Drawing.Point(0, 0)
        Me.instanceC1TreeView.Name = "instanceC1TreeView"
        Me.instanceC1TreeView.Size = New System.Drawing.Size(270, 350)
        Me.instanceC1TreeView.Styles.Default.BackColor = System.Drawing.Color.Azure
        Me.instanceC1TreeView.Styles.Hot.BackColor = System.Drawing.Color.PaleTurquoise
        Me.instanceC1TreeView.Styles.UnfocusedSelected.BackColor = System.Drawing.Color.Azure
        Me.instanceC1TreeView.Styles.UnfocusedSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.instanceC1TreeView.SuperTooltip = Me.C1SuperTooltip1
        Me.instanceC1TreeView.TabIndex = 0
        Me.instanceC1TreeView.Tag = ""
        '
        'C1SuperTooltip1
        '
        Me.C1SuperTooltip1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1SuperTooltip1.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.C1SuperTooltip1.RoundedCorners = True
        Me.C1SuperTooltip1.ShowAlways = True
        '
        'WarningMessageLabel
        '
        Me.WarningMessageLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WarningMessageLabel.ForeColor = System.Drawing.Color.Red
        Me.WarningMessageLabel.Location = New System.Drawing.Point(3, 3)
        Me.WarningMessageLabel.Name = "WarningMessageLabel"
        Me.WarningMessageLabel.Size = New System.Drawing.Size(265, 100)
        Me.WarningMessageLabel.TabIndex = 0
        Me.WarningMessageLabel.Text = "Notice:The system controller does not lind 2 sets into 1 system." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "In case of grouping more than 2 central controllers pl" &
    "ease consult with Lorvolin Sales Engineer."
        '
        'systemC1TreeView
        '
        Me.systemC1TreeView.AllowDrop = True
        Me.systemC1TreeView.BackColor = System.Drawing.Color.Honeydew
        Me.systemC1TreeView.ButtonImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.systemC1TreeView.ButtonImageList.ImageSize = New System.Drawing.Size(9, 9)
        Me.systemC1TreeView.ButtonImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.systemC1TreeView.CheckImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.systemC1TreeView.CheckImageList.ImageSize = New System.Drawing.Size(13, 13)
        Me.systemC1TreeView.CheckImageList.TransparentColor = System.Drawing.Color.Transparent
        C1TreeColumn3.DisplayFieldName = Nothing
        C1TreeColumn3.HeaderText = "Unassigned Piping System"
        C1TreeColumn3.Name = "Column1"
        C1TreeColumn3.Styles.Default.BackColor = System.Drawing.Color.Honeydew
        C1TreeColumn3.Styles.Hot.BackColor = System.Drawing.Color.PaleGreen
        C1TreeColumn3.Styles.UnfocusedSelected.BackColor = System.Drawing.Color.Honeydew
        C1TreeColumn3.Styles.UnfocusedSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.systemC1TreeView.Columns.Add(C1TreeColumn3)
        Me.systemC1TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.systemC1TreeView.Location = New System.Drawing.Point(0, 0)
        Me.systemC1TreeView.Name = "systemC1TreeView"
        Me.systemC1TreeView.Size = New System.Drawing.Size(235, 392)
        Me.systemC1TreeView.Styles.Default.BackColor = System.Drawing.Color.Honeydew
        Me.systemC1TreeView.Styles.Hot.BackColor = System.Drawing.Color.PaleGreen
        Me.systemC1TreeView.Styles.UnfocusedSelected.BackColor = System.Drawing.Color.Honeydew
        Me.systemC1TreeView.Styles.UnfocusedSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.systemC1TreeView.TabIndex = 0
        Me.systemC1TreeView.Tag = ""
        '
        'popupContextMenuStrip
        '
        Me.popupContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.deleteToolStripMenuItem, Me.addNewLineToolStripMenuItem, Me.ToolStripSeparator3, Me.moveUpToolStripMenuItem, Me.moveDownToolStripMenuItem})
        Me.popupContextMenuStrip.Name = "popupContextMenuStrip"
        Me.popupContextMenuStrip.Size = New System.Drawing.Size(235, 98)
        '
        'deleteToolStripMenuItem
        '
        Me.deleteToolStripMenuItem.Image = Global.Lorvolin.Properties.Resources.Delete
        Me.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem"
        Me.deleteToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.deleteToolStripMenuItem.Text = "Delete"
        '
        'addNewLineToolStripMenuItem
        '
        Me.addNewLineToolStripMenuItem.Image = Global.Lorvolin.Properties.Resources.toolbox_drawline
        Me.addNewLineToolStripMenuItem.Name = "addNewLineToolStripMenuItem"
        Me.addNewLineToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.addNewLineToolStripMenuItem.Text = "Add New Line"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(231, 6)
        '
        'moveUpToolStripMenuItem
        '
        Me.moveUpToolStripMenuItem.Image = Global.Lorvolin.Properties.Resources.MoveUp
        Me.moveUpToolStripMenuItem.Name = "moveUpToolStripMenuItem"
        Me.moveUpToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.moveUpToolStripMenuItem.Text = "moveUpToolStripMenuItem"
        '
        'moveDownToolStripMenuItem
        '
        Me.moveDownToolStripMenuItem.Image = Global.Lorvolin.Properties.Resources.MoveDown
        Me.moveDownToolStripMenuItem.Name = "moveDownToolStripMenuItem"
        Me.moveDownToolStripMenuItem.Size = New System.Drawing.Size(234, 22)
        Me.moveDownToolStripMenuItem.Text = "moveDownToolStripMenuItem"
        '
        'CentralizedControlEquipmentDialog
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(824, 491)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.mainToolStrip)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(840, 530)
        Me.Name = "CentralizedControlEquipmentDialog"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Centralized Control Equipment Manager"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.mainToolStrip.ResumeLayout(False)
        Me.mainToolStrip.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.classC1TreeView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        CType(Me.instanceC1TreeView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.systemC1TreeView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.popupContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents _okButton As Button
    Friend WithEvents _cancelButton As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents mainToolStrip As ToolStrip
    Friend WithEvents deleteToolStripButton As ToolStripButton
End Class
End Namespace
