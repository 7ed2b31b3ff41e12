Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DXFExportDialog
  Inherits System.Windows.Forms.Form

  'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Windows フォーム デザイナで必要です。
  Private components As System.ComponentModel.IContainer

  'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
  'Windows フォーム デザイナを使用して変更できます。  
  'コード エディタを使って変更しないでください。
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.exportFolderGroupBox = New System.Windows.Forms.GroupBox
    Me.exportLocationRefButton = New System.Windows.Forms.Button
    Me.exportFolderTextBox = New System.Windows.Forms.TextBox
    Me.exportButton = New System.Windows.Forms.Button
    Me.closeButton = New System.Windows.Forms.Button
    Me.exportItemGroupBox = New System.Windows.Forms.GroupBox
    Me.exportItemTreeView = New System.Windows.Forms.TreeView
    Me.scaleLabel = New System.Windows.Forms.Label
    Me.scaleUpDown = New System.Windows.Forms.NumericUpDown
    Me.exportTypeGroupBox = New System.Windows.Forms.GroupBox
    Me.CentralyzedControlModeRadioButton = New System.Windows.Forms.RadioButton
    Me.DrawingCaptureModeRadioButton = New System.Windows.Forms.RadioButton
    Me.SchematicModeRadioButton = New System.Windows.Forms.RadioButton
    Me.openFolderButton = New System.Windows.Forms.Button
    Me.exportFolderGroupBox.SuspendLayout()
    Me.exportItemGroupBox.SuspendLayout()
    CType(Me.scaleUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.exportTypeGroupBox.SuspendLayout()
    Me.SuspendLayout()
    '
    'exportFolderGroupBox
    '
    Me.exportFolderGroupBox.Controls.Add(Me.exportLocationRefButton)
    Me.exportFolderGroupBox.Controls.Add(Me.exportFolderTextBox)
    Me.exportFolderGroupBox.Location = New System.Drawing.Point(12, 12)
    Me.exportFolderGroupBox.Name = "exportFolderGroupBox"
    Me.exportFolderGroupBox.Size = New System.Drawing.Size(490, 50)
    Me.exportFolderGroupBox.TabIndex = 0
    Me.exportFolderGroupBox.TabStop = False
    Me.exportFolderGroupBox.Tag = "71620"
    Me.exportFolderGroupBox.Text = "Export &Folder"
    '
    'exportLocationRefButton
    '
    Me.exportLocationRefButton.Location = New System.Drawing.Point(449, 18)
    Me.exportLocationRefButton.Margin = New System.Windows.Forms.Padding(3, 3, 6, 3)
    Me.exportLocationRefButton.Name = "exportLocationRefButton"
    Me.exportLocationRefButton.Size = New System.Drawing.Size(32, 21)
    Me.exportLocationRefButton.TabIndex = 1
    Me.exportLocationRefButton.Tag = "71522"
    Me.exportLocationRefButton.Text = "..."
    Me.exportLocationRefButton.UseVisualStyleBackColor = True
    '
    'exportFolderTextBox
    '
    Me.exportFolderTextBox.Location = New System.Drawing.Point(9, 19)
    Me.exportFolderTextBox.Margin = New System.Windows.Forms.Padding(6, 3, 0, 3)
    Me.exportFolderTextBox.Name = "exportFolderTextBox"
    Me.exportFolderTextBox.Size = New System.Drawing.Size(437, 19)
    Me.exportFolderTextBox.TabIndex = 0
    '
    'exportButton
    '
    Me.exportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.exportButton.Location = New System.Drawing.Point(319, 438)
    Me.exportButton.Name = "exportButton"
    Me.exportButton.Size = New System.Drawing.Size(89, 21)
    Me.exportButton.TabIndex = 6
    Me.exportButton.Tag = "71520"
    Me.exportButton.Text = "&Export"
    '
    'closeButton
    '
    Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.closeButton.Location = New System.Drawing.Point(414, 438)
    Me.closeButton.Name = "closeButton"
    Me.closeButton.Size = New System.Drawing.Size(89, 21)
    Me.closeButton.TabIndex = 7
    Me.closeButton.Tag = "71521"
    Me.closeButton.Text = "&Close"
    '
    'exportItemGroupBox
    '
    Me.exportItemGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.exportItemGroupBox.Controls.Add(Me.exportItemTreeView)
    Me.exportItemGroupBox.Location = New System.Drawing.Point(12, 162)
    Me.exportItemGroupBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
    Me.exportItemGroupBox.Name = "exportItemGroupBox"
    Me.exportItemGroupBox.Size = New System.Drawing.Size(491, 263)
    Me.exportItemGroupBox.TabIndex = 2
    Me.exportItemGroupBox.TabStop = False
    Me.exportItemGroupBox.Tag = "71621"
    Me.exportItemGroupBox.Text = "Export &Item"
    '
    'exportItemTreeView
    '
    Me.exportItemTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.exportItemTreeView.CheckBoxes = True
    Me.exportItemTreeView.HideSelection = False
    Me.exportItemTreeView.ItemHeight = 16
    Me.exportItemTreeView.Location = New System.Drawing.Point(9, 18)
    Me.exportItemTreeView.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
    Me.exportItemTreeView.Name = "exportItemTreeView"
    Me.exportItemTreeView.Size = New System.Drawing.Size(473, 236)
    Me.exportItemTreeView.TabIndex = 0
    '
    'scaleLabel
    '
    Me.scaleLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.scaleLabel.AutoSize = True
    Me.scaleLabel.Location = New System.Drawing.Point(12, 442)
    Me.scaleLabel.Name = "scaleLabel"
    Me.scaleLabel.Size = New System.Drawing.Size(92, 12)
    Me.scaleLabel.TabIndex = 3
    Me.scaleLabel.Tag = "71900"
    Me.scaleLabel.Text = "Conversion &Rate:"
    '
    'scaleUpDown
    '
    Me.scaleUpDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.scaleUpDown.Location = New System.Drawing.Point(110, 440)
    Me.scaleUpDown.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
    Me.scaleUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.scaleUpDown.Name = "scaleUpDown"
    Me.scaleUpDown.Size = New System.Drawing.Size(40, 19)
    Me.scaleUpDown.TabIndex = 4
    Me.scaleUpDown.Value = New Decimal(New Integer() {10, 0, 0, 0})
    '
    'exportTypeGroupBox
    '
    Me.exportTypeGroupBox.Controls.Add(Me.CentralyzedControlModeRadioButton)
    Me.exportTypeGroupBox.Controls.Add(Me.DrawingCaptureModeRadioButton)
    Me.exportTypeGroupBox.Controls.Add(Me.SchematicModeRadioButton)
    Me.exportTypeGroupBox.Location = New System.Drawing.Point(12, 68)
    Me.exportTypeGroupBox.Name = "exportTypeGroupBox"
    Me.exportTypeGroupBox.Size = New System.Drawing.Size(491, 88)
    Me.exportTypeGroupBox.TabIndex = 1
    Me.exportTypeGroupBox.TabStop = False
    Me.exportTypeGroupBox.Tag = "71622"
    Me.exportTypeGroupBox.Text = "Export &Type"
    '
    'CentralyzedControlModeRadioButton
    '
    Me.CentralyzedControlModeRadioButton.AutoSize = True
    Me.CentralyzedControlModeRadioButton.Location = New System.Drawing.Point(9, 62)
    Me.CentralyzedControlModeRadioButton.Name = "CentralyzedControlModeRadioButton"
    Me.CentralyzedControlModeRadioButton.Size = New System.Drawing.Size(170, 16)
    Me.CentralyzedControlModeRadioButton.TabIndex = 2
    Me.CentralyzedControlModeRadioButton.TabStop = True
    Me.CentralyzedControlModeRadioButton.Tag = "71625"
    Me.CentralyzedControlModeRadioButton.Text = "Centralyzed Control Diagram"
    Me.CentralyzedControlModeRadioButton.UseVisualStyleBackColor = True
    '
    'DrawingCaptureModeRadioButton
    '
    Me.DrawingCaptureModeRadioButton.AutoSize = True
    Me.DrawingCaptureModeRadioButton.Location = New System.Drawing.Point(9, 40)
    Me.DrawingCaptureModeRadioButton.Name = "DrawingCaptureModeRadioButton"
    Me.DrawingCaptureModeRadioButton.Size = New System.Drawing.Size(227, 16)
    Me.DrawingCaptureModeRadioButton.TabIndex = 1
    Me.DrawingCaptureModeRadioButton.TabStop = True
    Me.DrawingCaptureModeRadioButton.Tag = "71624"
    Me.DrawingCaptureModeRadioButton.Text = "Drawing Capture Mode System Diagram"
    Me.DrawingCaptureModeRadioButton.UseVisualStyleBackColor = True
    '
    'SchematicModeRadioButton
    '
    Me.SchematicModeRadioButton.AutoSize = True
    Me.SchematicModeRadioButton.Location = New System.Drawing.Point(9, 18)
    Me.SchematicModeRadioButton.Name = "SchematicModeRadioButton"
    Me.SchematicModeRadioButton.Size = New System.Drawing.Size(195, 16)
    Me.SchematicModeRadioButton.TabIndex = 0
    Me.SchematicModeRadioButton.TabStop = True
    Me.SchematicModeRadioButton.Tag = "71623"
    Me.SchematicModeRadioButton.Text = "Schematic Mode System Diagram"
    Me.SchematicModeRadioButton.UseVisualStyleBackColor = True
    '
    'openFolderButton
    '
    Me.openFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.openFolderButton.Location = New System.Drawing.Point(179, 438)
    Me.openFolderButton.Name = "openFolderButton"
    Me.openFolderButton.Size = New System.Drawing.Size(118, 21)
    Me.openFolderButton.TabIndex = 5
    Me.openFolderButton.Tag = "71523"
    Me.openFolderButton.Text = "&Open Folder..."
    '
    'DXFExportDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(515, 467)
    Me.Controls.Add(Me.openFolderButton)
    Me.Controls.Add(Me.exportTypeGroupBox)
    Me.Controls.Add(Me.scaleUpDown)
    Me.Controls.Add(Me.scaleLabel)
    Me.Controls.Add(Me.exportItemGroupBox)
    Me.Controls.Add(Me.exportFolderGroupBox)
    Me.Controls.Add(Me.exportButton)
    Me.Controls.Add(Me.closeButton)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "DXFExportDialog"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Tag = "71500"
    Me.Text = "DXFExportDialog"
    Me.exportFolderGroupBox.ResumeLayout(False)
    Me.exportFolderGroupBox.PerformLayout()
    Me.exportItemGroupBox.ResumeLayout(False)
    CType(Me.scaleUpDown, System.ComponentModel.ISupportInitialize).EndInit()
    Me.exportTypeGroupBox.ResumeLayout(False)
    Me.exportTypeGroupBox.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents exportFolderGroupBox As System.Windows.Forms.GroupBox
  Private WithEvents exportLocationRefButton As System.Windows.Forms.Button
  Friend WithEvents exportFolderTextBox As System.Windows.Forms.TextBox
  Friend WithEvents exportButton As System.Windows.Forms.Button
  Friend WithEvents closeButton As System.Windows.Forms.Button
  Friend WithEvents exportItemGroupBox As System.Windows.Forms.GroupBox
  Friend WithEvents exportItemTreeView As System.Windows.Forms.TreeView
  Friend WithEvents scaleLabel As System.Windows.Forms.Label
  Friend WithEvents scaleUpDown As System.Windows.Forms.NumericUpDown
  Friend WithEvents exportTypeGroupBox As System.Windows.Forms.GroupBox
  Friend WithEvents CentralyzedControlModeRadioButton As System.Windows.Forms.RadioButton
  Friend WithEvents DrawingCaptureModeRadioButton As System.Windows.Forms.RadioButton
  Friend WithEvents SchematicModeRadioButton As System.Windows.Forms.RadioButton
  Friend WithEvents openFolderButton As System.Windows.Forms.Button
End Class
End Namespace
