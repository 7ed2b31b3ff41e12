Namespace DialogObjects
Partial Class OutdoorUnitProperty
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.outdoorUnitGroupBox = New System.Windows.Forms.GroupBox()
        Me.unitNumberComboBox = New System.Windows.Forms.ComboBox()
        Me.unitNumberLabel = New System.Windows.Forms.Label()
        Me.drawingNumberTextBox = New System.Windows.Forms.TextBox()
        Me.outdoorUnitPictureBox = New System.Windows.Forms.PictureBox()
        Me.horsePowerValueLabel = New System.Windows.Forms.Label()
        Me.capacityValueLabel = New System.Windows.Forms.Label()
        Me.outdoorUnitComboBox = New System.Windows.Forms.ComboBox()
        Me.divisionComboBox = New System.Windows.Forms.ComboBox()
        Me.horsePowerLabel = New System.Windows.Forms.Label()
        Me.capacityUnitLabel = New System.Windows.Forms.Label()
        Me.capacityLabel = New System.Windows.Forms.Label()
        Me.modelNameLabel = New System.Windows.Forms.Label()
        Me.drawingNumberLabel = New System.Windows.Forms.Label()
        Me.typeLabel = New System.Windows.Forms.Label()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox = New System.Windows.Forms.GroupBox()
        Me.waterFlowLabel = New System.Windows.Forms.Label()
        Me.relayBoardCheckBox = New System.Windows.Forms.CheckBox()
        Me.ballvalveCheckBox = New System.Windows.Forms.CheckBox()
        Me.waterFlowUnitLabel = New System.Windows.Forms.Label()
        Me.waterFlowTextBox = New System.Windows.Forms.TextBox()
        Me.angleGroupBox = New System.Windows.Forms.GroupBox()
        Me.angleUpDown = New System.Windows.Forms.NumericUpDown()
        Me.angleLabel = New System.Windows.Forms.Label()
        Me.elevationGroupBox = New System.Windows.Forms.GroupBox()
        Me.aboveFloorTextBox = New System.Windows.Forms.TextBox()
        Me.aboveGroundTextBox = New System.Windows.Forms.TextBox()
        Me.mLabel2 = New System.Windows.Forms.Label()
        Me.mLabel1 = New System.Windows.Forms.Label()
        Me.abobeFloorLabel = New System.Windows.Forms.Label()
        Me.aboveGroundLabel = New System.Windows.Forms.Label()
        Me.UseBranchGroupBox = New System.Windows.Forms.GroupBox()
        Me.oldBranchRadioButton = New System.Windows.Forms.RadioButton()
        Me.newBranchRadioButton = New System.Windows.Forms.RadioButton()
        Me.outdoorUnitGroupBox.SuspendLayout()
        CType(Me.outdoorUnitPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.SuspendLayout()
        Me.angleGroupBox.SuspendLayout()
        CType(Me.angleUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.elevationGroupBox.SuspendLayout()
        Me.UseBranchGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'outdoorUnitGroupBox
        '
        Me.outdoorUnitGroupBox.Controls.Add(Me.unitNumberComboBox)
        Me.outdoorUnitGroupBox.Controls.Add(Me.unitNumberLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.drawingNumberTextBox)
        Me.outdoorUnitGroupBox.Controls.Add(Me.outdoorUnitPictureBox)
        Me.outdoorUnitGroupBox.Controls.Add(Me.horsePowerValueLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.capacityValueLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.outdoorUnitComboBox)
        Me.outdoorUnitGroupBox.Controls.Add(Me.divisionComboBox)
        Me.outdoorUnitGroupBox.Controls.Add(Me.horsePowerLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.capacityUnitLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.capacityLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.modelNameLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.drawingNumberLabel)
        Me.outdoorUnitGroupBox.Controls.Add(Me.typeLabel)
        Me.outdoorUnitGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.outdoorUnitGroupBox.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.outdoorUnitGroupBox.Name = "outdoorUnitGroupBox"
        Me.outdoorUnitGroupBox.Size = New System.Drawing.Size(469, 154)
        Me.outdoorUnitGroupBox.TabIndex = 0
        Me.outdoorUnitGroupBox.TabStop = False
        Me.outdoorUnitGroupBox.Tag = "15120"
        Me.outdoorUnitGroupBox.Text = "Outdoor Unit"
        '
        'unitNumberComboBox
        '
        Me.unitNumberComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.unitNumberComboBox.FormattingEnabled = True
        Me.unitNumberComboBox.Location = New System.Drawing.Point(79, 95)
        Me.unitNumberComboBox.MaxDropDownItems = 20
        Me.unitNumberComboBox.Name = "unitNumberComboBox"
        Me.unitNumberComboBox.Size = New System.Drawing.Size(241, 20)
        Me.unitNumberComboBox.TabIndex = 7
        '
        'unitNumberLabel
        '
        Me.unitNumberLabel.AutoSize = True
        Me.unitNumberLabel.Location = New System.Drawing.Point(9, 99)
        Me.unitNumberLabel.Name = "unitNumberLabel"
        Me.unitNumberLabel.Size = New System.Drawing.Size(46, 12)
        Me.unitNumberLabel.TabIndex = 6
        Me.unitNumberLabel.Tag = "15169"
        Me.unitNumberLabel.Text = "Unit No:"
        '
        'drawingNumberTextBox
        '
        Me.drawingNumberTextBox.Location = New System.Drawing.Point(79, 18)
        Me.drawingNumberTextBox.MaxLength = 16
        Me.drawingNumberTextBox.Name = "drawingNumberTextBox"
        Me.drawingNumberTextBox.Size = New System.Drawing.Size(241, 19)
        Me.drawingNumberTextBox.TabIndex = 1
        '
        'outdoorUnitPictureBox
        '
        Me.outdoorUnitPictureBox.BackColor = System.Drawing.Color.White
        Me.outdoorUnitPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.outdoorUnitPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.outdoorUnitPictureBox.Location = New System.Drawing.Point(328, 15)
        Me.outdoorUnitPictureBox.Margin = New System.Windows.Forms.Padding(0, 0, 8, 0)
        Me.outdoorUnitPictureBox.Name = "outdoorUnitPictureBox"
        Me.outdoorUnitPictureBox.Size = New System.Drawing.Size(130, 82)
        Me.outdoorUnitPictureBox.TabIndex = 17
        Me.outdoorUnitPictureBox.TabStop = False
        '
        'horsePowerValueLabel
        '
        Me.horsePowerValueLabel.AutoSize = True
        Me.horsePowerValueLabel.ForeColor = System.Drawing.Color.Blue
        Me.horsePowerValueLabel.Location = New System.Drawing.Point(184, 128)
        Me.horsePowerValueLabel.Name = "horsePowerValueLabel"
        Me.horsePowerValueLabel.Size = New System.Drawing.Size(19, 12)
        Me.horsePowerValueLabel.TabIndex = 11
        Me.horsePowerValueLabel.Text = "0.0"
        '
        'capacityValueLabel
        '
        Me.capacityValueLabel.AutoSize = True
        Me.capacityValueLabel.ForeColor = System.Drawing.Color.Blue
        Me.capacityValueLabel.Location = New System.Drawing.Point(77, 128)
        Me.capacityValueLabel.Name = "capacityValueLabel"
        Me.capacityValueLabel.Size = New System.Drawing.Size(19, 12)
        Me.capacityValueLabel.TabIndex = 9
        Me.capacityValueLabel.Text = "0.0"
        '
        'outdoorUnitComboBox
        '
        Me.outdoorUnitComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.outdoorUnitComboBox.FormattingEnabled = True
        Me.outdoorUnitComboBox.Location = New System.Drawing.Point(79, 69)
        Me.outdoorUnitComboBox.MaxDropDownItems = 20
        Me.outdoorUnitComboBox.Name = "outdoorUnitComboBox"
        Me.outdoorUnitComboBox.Size = New System.Drawing.Size(241, 20)
        Me.outdoorUnitComboBox.TabIndex = 5
        '
        'divisionComboBox
        '
        Me.divisionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.divisionComboBox.FormattingEnabled = True
        Me.divisionComboBox.Location = New System.Drawing.Point(79, 43)
        Me.divisionComboBox.MaxDropDownItems = 20
        Me.divisionComboBox.Name = "divisionComboBox"
        Me.divisionComboBox.Size = New System.Drawing.Size(241, 20)
        Me.divisionComboBox.TabIndex = 3
        '
        'horsePowerLabel
        '
        Me.horsePowerLabel.AutoSize = True
        Me.horsePowerLabel.Location = New System.Drawing.Point(209, 128)
        Me.horsePowerLabel.Name = "horsePowerLabel"
        Me.horsePowerLabel.Size = New System.Drawing.Size(17, 12)
        Me.horsePowerLabel.TabIndex = 12
        Me.horsePowerLabel.Tag = "15166"
        Me.horsePowerLabel.Text = "hp"
        '
        'capacityUnitLabel
        '
        Me.capacityUnitLabel.AutoSize = True
        Me.capacityUnitLabel.Location = New System.Drawing.Point(102, 128)
        Me.capacityUnitLabel.Name = "capacityUnitLabel"
        Me.capacityUnitLabel.Size = New System.Drawing.Size(19, 12)
        Me.capacityUnitLabel.TabIndex = 10
        Me.capacityUnitLabel.Tag = "15165"
        Me.capacityUnitLabel.Text = "kw"
        '
        'capacityLabel
        '
        Me.capacityLabel.AutoSize = True
        Me.capacityLabel.Location = New System.Drawing.Point(9, 128)
        Me.capacityLabel.Name = "capacityLabel"
        Me.capacityLabel.Size = New System.Drawing.Size(52, 12)
        Me.capacityLabel.TabIndex = 8
        Me.capacityLabel.Tag = "15164"
        Me.capacityLabel.Text = "Capacity:"
        '
        'modelNameLabel
        '
        Me.modelNameLabel.AutoSize = True
        Me.modelNameLabel.Location = New System.Drawing.Point(9, 73)
        Me.modelNameLabel.Name = "modelNameLabel"
        Me.modelNameLabel.Size = New System.Drawing.Size(70, 12)
        Me.modelNameLabel.TabIndex = 4
        Me.modelNameLabel.Tag = "15163"
        Me.modelNameLabel.Text = "Model Name:"
        '
        'drawingNumberLabel
        '
        Me.drawingNumberLabel.AutoSize = True
        Me.drawingNumberLabel.Location = New System.Drawing.Point(9, 21)
        Me.drawingNumberLabel.Name = "drawingNumberLabel"
        Me.drawingNumberLabel.Size = New System.Drawing.Size(66, 12)
        Me.drawingNumberLabel.TabIndex = 0
        Me.drawingNumberLabel.Tag = "15160"
        Me.drawingNumberLabel.Text = "Drawing No:"
        '
        'typeLabel
        '
        Me.typeLabel.AutoSize = True
        Me.typeLabel.Location = New System.Drawing.Point(9, 47)
        Me.typeLabel.Name = "typeLabel"
        Me.typeLabel.Size = New System.Drawing.Size(32, 12)
        Me.typeLabel.TabIndex = 2
        Me.typeLabel.Tag = "15161"
        Me.typeLabel.Text = "Type:"
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(408, 261)
        Me.cancel_Button.Margin = New System.Windows.Forms.Padding(0)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(70, 23)
        Me.cancel_Button.TabIndex = 17
        Me.cancel_Button.Tag = "15021"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(334, 261)
        Me.okButton.Margin = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(70, 23)
        Me.okButton.TabIndex = 16
        Me.okButton.Tag = "15020"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'ElevDifferenceIndoorAndOutdoorUnitsGroupBox
        '
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.waterFlowLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.relayBoardCheckBox)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.ballvalveCheckBox)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.waterFlowUnitLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.waterFlowTextBox)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location = New System.Drawing.Point(8, 166)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Name = "ElevDifferenceIndoorAndOutdoorUnitsGroupBox"
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Size = New System.Drawing.Size(469, 47)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.TabIndex = 1
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.TabStop = False
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Tag = "15122"
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Text = "Settings"
        '
        'waterFlowLabel
        '
        Me.waterFlowLabel.AutoSize = True
        Me.waterFlowLabel.Location = New System.Drawing.Point(9, 19)
        Me.waterFlowLabel.Name = "waterFlowLabel"
        Me.waterFlowLabel.Size = New System.Drawing.Size(64, 12)
        Me.waterFlowLabel.TabIndex = 0
        Me.waterFlowLabel.Tag = "15167"
        Me.waterFlowLabel.Text = "Water Flow:"
        '
        'relayBoardCheckBox
        '
        Me.relayBoardCheckBox.AutoSize = True
        Me.relayBoardCheckBox.Location = New System.Drawing.Point(309, 18)
        Me.relayBoardCheckBox.Name = "relayBoardCheckBox"
        Me.relayBoardCheckBox.Size = New System.Drawing.Size(87, 16)
        Me.relayBoardCheckBox.TabIndex = 3
        Me.relayBoardCheckBox.Tag = "15041"
        Me.relayBoardCheckBox.Text = "Relay Board"
        Me.relayBoardCheckBox.UseVisualStyleBackColor = True
        '
        'ballvalveCheckBox
        '
        Me.ballvalveCheckBox.AutoSize = True
        Me.ballvalveCheckBox.Location = New System.Drawing.Point(186, 18)
        Me.ballvalveCheckBox.Name = "ballvalveCheckBox"
        Me.ballvalveCheckBox.Size = New System.Drawing.Size(71, 16)
        Me.ballvalveCheckBox.TabIndex = 2
        Me.ballvalveCheckBox.Tag = "15040"
        Me.ballvalveCheckBox.Text = "Ballvalve"
        Me.ballvalveCheckBox.UseVisualStyleBackColor = True
        '
        'waterFlowUnitLabel
        '
        Me.waterFlowUnitLabel.AutoSize = True
        Me.waterFlowUnitLabel.Location = New System.Drawing.Point(116, 19)
        Me.waterFlowUnitLabel.Name = "waterFlowUnitLabel"
        Me.waterFlowUnitLabel.Size = New System.Drawing.Size(23, 12)
        Me.waterFlowUnitLabel.TabIndex = 21
        Me.waterFlowUnitLabel.Tag = "15168"
        Me.waterFlowUnitLabel.Text = "xxx"
        '
        'waterFlowTextBox
        '
        Me.waterFlowTextBox.Location = New System.Drawing.Point(79, 16)
        Me.waterFlowTextBox.MaxLength = 4
        Me.waterFlowTextBox.Name = "waterFlowTextBox"
        Me.waterFlowTextBox.Size = New System.Drawing.Size(31, 19)
        Me.waterFlowTextBox.TabIndex = 1
        Me.waterFlowTextBox.Text = "00.0"
        Me.waterFlowTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'angleGroupBox
        '
        Me.angleGroupBox.Controls.Add(Me.angleUpDown)
        Me.angleGroupBox.Controls.Add(Me.angleLabel)
        Me.angleGroupBox.Location = New System.Drawing.Point(8, 226)
        Me.angleGroupBox.Name = "angleGroupBox"
        Me.angleGroupBox.Size = New System.Drawing.Size(96, 53)
        Me.angleGroupBox.TabIndex = 12
        Me.angleGroupBox.TabStop = False
        Me.angleGroupBox.Tag = "15123"
        Me.angleGroupBox.Text = "Angle"
        '
        'angleUpDown
        '
        Me.angleUpDown.Location = New System.Drawing.Point(11, 20)
        Me.angleUpDown.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.angleUpDown.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.angleUpDown.Name = "angleUpDown"
        Me.angleUpDown.Size = New System.Drawing.Size(56, 19)
        Me.angleUpDown.TabIndex = 1
        Me.angleUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.angleUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'angleLabel
        '
        Me.angleLabel.AutoSize = True
        Me.angleLabel.Location = New System.Drawing.Point(73, 22)
        Me.angleLabel.Name = "angleLabel"
        Me.angleLabel.Size = New System.Drawing.Size(17, 12)
        Me.angleLabel.TabIndex = 0
        Me.angleLabel.Tag = "15124"
        Me.angleLabel.Text = "°"
        '
        'elevationGroupBox
        '
        Me.elevationGroupBox.Controls.Add(Me.aboveFloorTextBox)
        Me.elevationGroupBox.Controls.Add(Me.aboveGroundTextBox)
        Me.elevationGroupBox.Controls.Add(Me.mLabel2)
        Me.elevationGroupBox.Controls.Add(Me.mLabel1)
        Me.elevationGroupBox.Controls.Add(Me.abobeFloorLabel)
        Me.elevationGroupBox.Controls.Add(Me.aboveGroundLabel)
        Me.elevationGroupBox.Location = New System.Drawing.Point(112, 221)
        Me.elevationGroupBox.Name = "elevationGroupBox"
        Me.elevationGroupBox.Size = New System.Drawing.Size(210, 63)
        Me.elevationGroupBox.TabIndex = 14
        Me.elevationGroupBox.TabStop = False
        Me.elevationGroupBox.Tag = "16181"
        Me.elevationGroupBox.Text = "&Elevation *Drawing Capture Mode"
        '
        'aboveFloorTextBox
        '
        Me.aboveFloorTextBox.Location = New System.Drawing.Point(145, 39)
        Me.aboveFloorTextBox.MaxLength = 6
        Me.aboveFloorTextBox.Name = "aboveFloorTextBox"
        Me.aboveFloorTextBox.Size = New System.Drawing.Size(41, 19)
        Me.aboveFloorTextBox.TabIndex = 18
        Me.aboveFloorTextBox.Text = "00.0"
        Me.aboveFloorTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'aboveGroundTextBox
        '
        Me.aboveGroundTextBox.Location = New System.Drawing.Point(145, 16)
        Me.aboveGroundTextBox.MaxLength = 6
        Me.aboveGroundTextBox.Name = "aboveGroundTextBox"
        Me.aboveGroundTextBox.Size = New System.Drawing.Size(41, 19)
        Me.aboveGroundTextBox.TabIndex = 17
        Me.aboveGroundTextBox.Text = "00.0"
        Me.aboveGroundTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'mLabel2
        '
        Me.mLabel2.AutoSize = True
        Me.mLabel2.Location = New System.Drawing.Point(192, 42)
        Me.mLabel2.Name = "mLabel2"
        Me.mLabel2.Size = New System.Drawing.Size(14, 12)
        Me.mLabel2.TabIndex = 15
        Me.mLabel2.Tag = "16176"
        Me.mLabel2.Text = "m"
        '
        'mLabel1
        '
        Me.mLabel1.AutoSize = True
        Me.mLabel1.Location = New System.Drawing.Point(192, 19)
        Me.mLabel1.Name = "mLabel1"
        Me.mLabel1.Size = New System.Drawing.Size(14, 12)
        Me.mLabel1.TabIndex = 14
        Me.mLabel1.Tag = "16176"
        Me.mLabel1.Text = "m"
        '
        'abobeFloorLabel
        '
        Me.abobeFloorLabel.AutoSize = True
        Me.abobeFloorLabel.Location = New System.Drawing.Point(6, 42)
        Me.abobeFloorLabel.Name = "abobeFloorLabel"
        Me.abobeFloorLabel.Size = New System.Drawing.Size(67, 12)
        Me.abobeFloorLabel.TabIndex = 1
        Me.abobeFloorLabel.Tag = "16183"
        Me.abobeFloorLabel.Text = "Above Floor"
        '
        'aboveGroundLabel
        '
        Me.aboveGroundLabel.AutoSize = True
        Me.aboveGroundLabel.Location = New System.Drawing.Point(6, 19)
        Me.aboveGroundLabel.Name = "aboveGroundLabel"
        Me.aboveGroundLabel.Size = New System.Drawing.Size(77, 12)
        Me.aboveGroundLabel.TabIndex = 0
        Me.aboveGroundLabel.Tag = "16182"
        Me.aboveGroundLabel.Text = "Above Ground"
        '
        'UseBranchGroupBox
        '
        Me.UseBranchGroupBox.Controls.Add(Me.oldBranchRadioButton)
        Me.UseBranchGroupBox.Controls.Add(Me.newBranchRadioButton)
        Me.UseBranchGroupBox.Location = New System.Drawing.Point(8, 221)
        Me.UseBranchGroupBox.Name = "UseBranchGroupBox"
        Me.UseBranchGroupBox.Size = New System.Drawing.Size(254, 63)
        Me.UseBranchGroupBox.TabIndex = 15
        Me.UseBranchGroupBox.TabStop = False
        Me.UseBranchGroupBox.Tag = "15125"
        Me.UseBranchGroupBox.Text = "UseBranch"
        '
        'oldBranchRadioButton
        '
        Me.oldBranchRadioButton.AutoSize = True
        Me.oldBranchRadioButton.Location = New System.Drawing.Point(151, 29)
        Me.oldBranchRadioButton.Name = "oldBranchRadioButton"
        Me.oldBranchRadioButton.Size = New System.Drawing.Size(80, 16)
        Me.oldBranchRadioButton.TabIndex = 5
        Me.oldBranchRadioButton.TabStop = True
        Me.oldBranchRadioButton.Tag = "15043"
        Me.oldBranchRadioButton.Text = "Old Branch"
        Me.oldBranchRadioButton.UseVisualStyleBackColor = True
        '
        'newBranchRadioButton
        '
        Me.newBranchRadioButton.AutoSize = True
        Me.newBranchRadioButton.Location = New System.Drawing.Point(16, 28)
        Me.newBranchRadioButton.Name = "newBranchRadioButton"
        Me.newBranchRadioButton.Size = New System.Drawing.Size(85, 16)
        Me.newBranchRadioButton.TabIndex = 4
        Me.newBranchRadioButton.TabStop = True
        Me.newBranchRadioButton.Tag = "15042"
        Me.newBranchRadioButton.Text = "New Branch"
        Me.newBranchRadioButton.UseVisualStyleBackColor = True
        '
        'OutdoorUnitProperty
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(485, 291)
        Me.Controls.Add(Me.elevationGroupBox)
        Me.Controls.Add(Me.angleGroupBox)
        Me.Controls.Add(Me.UseBranchGroupBox)
        Me.Controls.Add(Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.outdoorUnitGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OutdoorUnitProperty"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "15000"
        Me.Text = "OutdoorUnitProperty"
        Me.outdoorUnitGroupBox.ResumeLayout(False)
        Me.outdoorUnitGroupBox.PerformLayout()
        CType(Me.outdoorUnitPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.ResumeLayout(False)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.PerformLayout()
        Me.angleGroupBox.ResumeLayout(False)
        Me.angleGroupBox.PerformLayout()
        CType(Me.angleUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.elevationGroupBox.ResumeLayout(False)
        Me.elevationGroupBox.PerformLayout()
        Me.UseBranchGroupBox.ResumeLayout(False)
        Me.UseBranchGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents outdoorUnitGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents outdoorUnitPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents horsePowerValueLabel As System.Windows.Forms.Label
    Friend WithEvents capacityValueLabel As System.Windows.Forms.Label
    Friend WithEvents outdoorUnitComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents divisionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents horsePowerLabel As System.Windows.Forms.Label
    Friend WithEvents capacityUnitLabel As System.Windows.Forms.Label
    Friend WithEvents capacityLabel As System.Windows.Forms.Label
    Friend WithEvents modelNameLabel As System.Windows.Forms.Label
    Friend WithEvents typeLabel As System.Windows.Forms.Label
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents ElevDifferenceIndoorAndOutdoorUnitsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents waterFlowUnitLabel As System.Windows.Forms.Label
    Friend WithEvents waterFlowTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ballvalveCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents drawingNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents relayBoardCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents waterFlowLabel As System.Windows.Forms.Label
    Friend WithEvents drawingNumberLabel As System.Windows.Forms.Label
    Friend WithEvents unitNumberComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents unitNumberLabel As System.Windows.Forms.Label
    Friend WithEvents angleGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents angleUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents angleLabel As System.Windows.Forms.Label
    Friend WithEvents elevationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents aboveFloorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents aboveGroundTextBox As System.Windows.Forms.TextBox
    Friend WithEvents mLabel2 As System.Windows.Forms.Label
    Friend WithEvents mLabel1 As System.Windows.Forms.Label
    Friend WithEvents abobeFloorLabel As System.Windows.Forms.Label
    Friend WithEvents aboveGroundLabel As System.Windows.Forms.Label
    Friend WithEvents UseBranchGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents oldBranchRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents newBranchRadioButton As System.Windows.Forms.RadioButton
End Class
End Namespace
