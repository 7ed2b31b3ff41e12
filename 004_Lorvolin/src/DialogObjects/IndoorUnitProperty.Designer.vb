Namespace DialogObjects
Partial Class IndoorUnitProperty
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IndoorUnitProperty))
        Me.roomNameLabel = New System.Windows.Forms.Label
        Me.roomNumberLabel = New System.Windows.Forms.Label
        Me.orderTextBox = New System.Windows.Forms.TextBox
        Me.indoorUnitGroupBox = New System.Windows.Forms.GroupBox
        Me.indoorUnitImageLabel = New System.Windows.Forms.Label
        Me.indoorUnitPictureBox = New System.Windows.Forms.PictureBox
        Me.horsePowerValueLabel = New System.Windows.Forms.Label
        Me.capacityValueLabel = New System.Windows.Forms.Label
        Me.indoorUnitComboBox = New System.Windows.Forms.ComboBox
        Me.divisionComboBox = New System.Windows.Forms.ComboBox
        Me.horsePowerLabel = New System.Windows.Forms.Label
        Me.capacityUnitLabel = New System.Windows.Forms.Label
        Me.capacityLabel = New System.Windows.Forms.Label
        Me.modelNameLabel = New System.Windows.Forms.Label
        Me.typeLabel = New System.Windows.Forms.Label
        Me.extensionRadioButton = New System.Windows.Forms.RadioButton
        Me.installationRadioButton = New System.Windows.Forms.RadioButton
        Me.drawingNumberTextBox = New System.Windows.Forms.TextBox
        Me.drawingNoLabel = New System.Windows.Forms.Label
        Me.dbLabel = New System.Windows.Forms.Label
        Me.dbSummerTextBox = New System.Windows.Forms.TextBox
        Me.summerLabel = New System.Windows.Forms.Label
        Me.indoorConditionsGroupBox = New System.Windows.Forms.GroupBox
        Me.rhWinterTextBox = New System.Windows.Forms.TextBox
        Me.indoorConditionsWinterRhUnitLabel = New System.Windows.Forms.Label
        Me.indoorConditionsWinterWbUnitLabel = New System.Windows.Forms.Label
        Me.indoorConditionsWinterDbUnitLabel = New System.Windows.Forms.Label
        Me.wbWinterTextBox = New System.Windows.Forms.TextBox
        Me.dbWinterTextBox = New System.Windows.Forms.TextBox
        Me.rhSummerTextBox = New System.Windows.Forms.TextBox
        Me.winterLabel = New System.Windows.Forms.Label
        Me.indoorConditionsSummerRhUnitLabel = New System.Windows.Forms.Label
        Me.rhLabel = New System.Windows.Forms.Label
        Me.wbLabel = New System.Windows.Forms.Label
        Me.indoorConditionsSummerWbUnitLabel = New System.Windows.Forms.Label
        Me.indoorConditionsSummerLabel = New System.Windows.Forms.Label
        Me.wbSummerTextBox = New System.Windows.Forms.TextBox
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox = New System.Windows.Forms.GroupBox
        Me.explanationLabel = New System.Windows.Forms.Label
        Me.systemSettingValueLabel = New System.Windows.Forms.Label
        Me.systemSettingLabel = New System.Windows.Forms.Label
        Me.systemSettingUnitLabel = New System.Windows.Forms.Label
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel = New System.Windows.Forms.Label
        Me.elevationTextBox = New System.Windows.Forms.TextBox
        Me.remoteControllerGroupBox = New System.Windows.Forms.GroupBox
        Me.remoteControllerComboBox = New System.Windows.Forms.ComboBox
        Me.remoteControllerCountComboBox = New System.Windows.Forms.ComboBox
        Me.remoteControllerCountLabel = New System.Windows.Forms.Label
        Me.remoteControllerLabel = New System.Windows.Forms.Label
        Me.controllersGroupBox = New System.Windows.Forms.GroupBox
        Me._testLabel = New System.Windows.Forms.Label
        Me._subRmOptionC1Combo = New C1.Win.C1List.C1Combo
        Me._mainRmOptionC1Combo = New C1.Win.C1List.C1Combo
        Me._subRmC1Combo = New C1.Win.C1List.C1Combo
        Me._mainRmC1Combo = New C1.Win.C1List.C1Combo
        Me._zoneConBoxCheckBox = New System.Windows.Forms.CheckBox
        Me.rmMainOptionLabel = New System.Windows.Forms.Label
        Me.rmSubLabel = New System.Windows.Forms.Label
        Me.rmMainLabel = New System.Windows.Forms.Label
        Me.relayBoardCheckBox = New System.Windows.Forms.CheckBox
        Me.rmSubOptionLabel = New System.Windows.Forms.Label
        Me.timerCheckBox = New System.Windows.Forms.CheckBox
        Me.okButton = New System.Windows.Forms.Button
        Me.cancel_Button = New System.Windows.Forms.Button
        Me._econaviGroupBox = New System.Windows.Forms.GroupBox
        Me._econaviComboBox = New System.Windows.Forms.ComboBox
        Me._econaviLabel = New System.Windows.Forms.Label
        Me.angleGroupBox = New System.Windows.Forms.GroupBox
        Me.angleUpDown = New System.Windows.Forms.NumericUpDown
        Me.angleLabel = New System.Windows.Forms.Label
        Me.roomNameComboBox = New System.Windows.Forms.ComboBox
        Me.elevationGroupBox = New System.Windows.Forms.GroupBox
        Me.differenceOUTextBox = New System.Windows.Forms.TextBox
        Me.aboveFloorTextBox = New System.Windows.Forms.TextBox
        Me.aboveGroundTextBox = New System.Windows.Forms.TextBox
        Me.mLabel3 = New System.Windows.Forms.Label
        Me.mLabel2 = New System.Windows.Forms.Label
        Me.mLabel1 = New System.Windows.Forms.Label
        Me.abobeFloorLabel = New System.Windows.Forms.Label
        Me.DiffOULabel = New System.Windows.Forms.Label
        Me.aboveGroundLabel = New System.Windows.Forms.Label
        Me._panelC1Combo = New C1.Win.C1List.C1Combo
        Me.PanelLabel = New System.Windows.Forms.Label
        Me.indoorUnitGroupBox.SuspendLayout()
        CType(Me.indoorUnitPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.indoorConditionsGroupBox.SuspendLayout()
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.SuspendLayout()
        Me.remoteControllerGroupBox.SuspendLayout()
        Me.controllersGroupBox.SuspendLayout()
        CType(Me._subRmOptionC1Combo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._mainRmOptionC1Combo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._subRmC1Combo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._mainRmC1Combo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._econaviGroupBox.SuspendLayout()
        Me.angleGroupBox.SuspendLayout()
        CType(Me.angleUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.elevationGroupBox.SuspendLayout()
        CType(Me._panelC1Combo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'roomNameLabel
        '
        Me.roomNameLabel.AutoSize = True
        Me.roomNameLabel.Location = New System.Drawing.Point(8, 9)
        Me.roomNameLabel.Name = "roomNameLabel"
        Me.roomNameLabel.Size = New System.Drawing.Size(69, 12)
        Me.roomNameLabel.TabIndex = 0
        Me.roomNameLabel.Tag = "16160"
        Me.roomNameLabel.Text = "Room Name:"
        '
        'roomNumberLabel
        '
        Me.roomNumberLabel.AutoSize = True
        Me.roomNumberLabel.Location = New System.Drawing.Point(307, 9)
        Me.roomNumberLabel.Name = "roomNumberLabel"
        Me.roomNumberLabel.Size = New System.Drawing.Size(106, 12)
        Me.roomNumberLabel.TabIndex = 2
        Me.roomNumberLabel.Tag = "16161"
        Me.roomNumberLabel.Text = "Indoor &Unit Number:"
        Me.roomNumberLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'orderTextBox
        '
        Me.orderTextBox.Location = New System.Drawing.Point(419, 6)
        Me.orderTextBox.MaxLength = 2
        Me.orderTextBox.Name = "orderTextBox"
        Me.orderTextBox.Size = New System.Drawing.Size(57, 19)
        Me.orderTextBox.TabIndex = 3
        '
        'indoorUnitGroupBox
        '
        Me.indoorUnitGroupBox.Controls.Add(Me.indoorUnitImageLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.indoorUnitPictureBox)
        Me.indoorUnitGroupBox.Controls.Add(Me.horsePowerValueLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.capacityValueLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.indoorUnitComboBox)
        Me.indoorUnitGroupBox.Controls.Add(Me.divisionComboBox)
        Me.indoorUnitGroupBox.Controls.Add(Me.horsePowerLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.capacityUnitLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.capacityLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.modelNameLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.typeLabel)
        Me.indoorUnitGroupBox.Controls.Add(Me.extensionRadioButton)
        Me.indoorUnitGroupBox.Controls.Add(Me.installationRadioButton)
        Me.indoorUnitGroupBox.Controls.Add(Me.drawingNumberTextBox)
        Me.indoorUnitGroupBox.Controls.Add(Me.drawingNoLabel)
        Me.indoorUnitGroupBox.Location = New System.Drawing.Point(8, 31)
        Me.indoorUnitGroupBox.Name = "indoorUnitGroupBox"
        Me.indoorUnitGroupBox.Size = New System.Drawing.Size(469, 121)
        Me.indoorUnitGroupBox.TabIndex = 4
        Me.indoorUnitGroupBox.TabStop = False
        Me.indoorUnitGroupBox.Tag = "16120"
        Me.indoorUnitGroupBox.Text = "&Indoor Unit"
        '
        'indoorUnitImageLabel
        '
        Me.indoorUnitImageLabel.AutoSize = True
        Me.indoorUnitImageLabel.Location = New System.Drawing.Point(372, 18)
        Me.indoorUnitImageLabel.Name = "indoorUnitImageLabel"
        Me.indoorUnitImageLabel.Size = New System.Drawing.Size(35, 12)
        Me.indoorUnitImageLabel.TabIndex = 13
        Me.indoorUnitImageLabel.Tag = "16164"
        Me.indoorUnitImageLabel.Text = "Image"
        Me.indoorUnitImageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'indoorUnitPictureBox
        '
        Me.indoorUnitPictureBox.BackColor = System.Drawing.Color.White
        Me.indoorUnitPictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.indoorUnitPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.indoorUnitPictureBox.Location = New System.Drawing.Point(328, 38)
        Me.indoorUnitPictureBox.Name = "indoorUnitPictureBox"
        Me.indoorUnitPictureBox.Size = New System.Drawing.Size(130, 74)
        Me.indoorUnitPictureBox.TabIndex = 17
        Me.indoorUnitPictureBox.TabStop = False
        '
        'horsePowerValueLabel
        '
        Me.horsePowerValueLabel.AutoSize = True
        Me.horsePowerValueLabel.ForeColor = System.Drawing.Color.Blue
        Me.horsePowerValueLabel.Location = New System.Drawing.Point(173, 97)
        Me.horsePowerValueLabel.Name = "horsePowerValueLabel"
        Me.horsePowerValueLabel.Size = New System.Drawing.Size(19, 12)
        Me.horsePowerValueLabel.TabIndex = 11
        Me.horsePowerValueLabel.Text = "0.0"
        '
        'capacityValueLabel
        '
        Me.capacityValueLabel.AutoSize = True
        Me.capacityValueLabel.ForeColor = System.Drawing.Color.Blue
        Me.capacityValueLabel.Location = New System.Drawing.Point(65, 97)
        Me.capacityValueLabel.Name = "capacityValueLabel"
        Me.capacityValueLabel.Size = New System.Drawing.Size(19, 12)
        Me.capacityValueLabel.TabIndex = 9
        Me.capacityValueLabel.Text = "0.0"
        '
        'indoorUnitComboBox
        '
        Me.indoorUnitComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.indoorUnitComboBox.FormattingEnabled = True
        Me.indoorUnitComboBox.Location = New System.Drawing.Point(79, 67)
        Me.indoorUnitComboBox.MaxDropDownItems = 20
        Me.indoorUnitComboBox.Name = "indoorUnitComboBox"
        Me.indoorUnitComboBox.Size = New System.Drawing.Size(241, 20)
        Me.indoorUnitComboBox.TabIndex = 7
        '
        'divisionComboBox
        '
        Me.divisionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.divisionComboBox.FormattingEnabled = True
        Me.divisionComboBox.Location = New System.Drawing.Point(79, 41)
        Me.divisionComboBox.MaxDropDownItems = 20
        Me.divisionComboBox.Name = "divisionComboBox"
        Me.divisionComboBox.Size = New System.Drawing.Size(241, 20)
        Me.divisionComboBox.TabIndex = 5
        '
        'horsePowerLabel
        '
        Me.horsePowerLabel.AutoSize = True
        Me.horsePowerLabel.Location = New System.Drawing.Point(198, 97)
        Me.horsePowerLabel.Name = "horsePowerLabel"
        Me.horsePowerLabel.Size = New System.Drawing.Size(17, 12)
        Me.horsePowerLabel.TabIndex = 12
        Me.horsePowerLabel.Tag = "16168"
        Me.horsePowerLabel.Text = "hp"
        '
        'capacityUnitLabel
        '
        Me.capacityUnitLabel.AutoSize = True
        Me.capacityUnitLabel.Location = New System.Drawing.Point(94, 97)
        Me.capacityUnitLabel.Name = "capacityUnitLabel"
        Me.capacityUnitLabel.Size = New System.Drawing.Size(19, 12)
        Me.capacityUnitLabel.TabIndex = 10
        Me.capacityUnitLabel.Tag = "16167"
        Me.capacityUnitLabel.Text = "kw"
        '
        'capacityLabel
        '
        Me.capacityLabel.AutoSize = True
        Me.capacityLabel.Location = New System.Drawing.Point(9, 97)
        Me.capacityLabel.Name = "capacityLabel"
        Me.capacityLabel.Size = New System.Drawing.Size(50, 12)
        Me.capacityLabel.TabIndex = 8
        Me.capacityLabel.Tag = "16166"
        Me.capacityLabel.Text = "Capacity"
        '
        'modelNameLabel
        '
        Me.modelNameLabel.AutoSize = True
        Me.modelNameLabel.Location = New System.Drawing.Point(9, 71)
        Me.modelNameLabel.Name = "modelNameLabel"
        Me.modelNameLabel.Size = New System.Drawing.Size(70, 12)
        Me.modelNameLabel.TabIndex = 6
        Me.modelNameLabel.Tag = "16165"
        Me.modelNameLabel.Text = "Model Name:"
        '
        'typeLabel
        '
        Me.typeLabel.AutoSize = True
        Me.typeLabel.Location = New System.Drawing.Point(9, 45)
        Me.typeLabel.Name = "typeLabel"
        Me.typeLabel.Size = New System.Drawing.Size(32, 12)
        Me.typeLabel.TabIndex = 4
        Me.typeLabel.Tag = "16163"
        Me.typeLabel.Text = "Type:"
        '
        'extensionRadioButton
        '
        Me.extensionRadioButton.AutoSize = True
        Me.extensionRadioButton.Location = New System.Drawing.Point(267, 16)
        Me.extensionRadioButton.Name = "extensionRadioButton"
        Me.extensionRadioButton.Size = New System.Drawing.Size(73, 16)
        Me.extensionRadioButton.TabIndex = 3
        Me.extensionRadioButton.TabStop = True
        Me.extensionRadioButton.Tag = "16061"
        Me.extensionRadioButton.Text = "Extension"
        Me.extensionRadioButton.UseVisualStyleBackColor = True
        '
        'installationRadioButton
        '
        Me.installationRadioButton.AutoSize = True
        Me.installationRadioButton.Location = New System.Drawing.Point(182, 16)
        Me.installationRadioButton.Name = "installationRadioButton"
        Me.installationRadioButton.Size = New System.Drawing.Size(79, 16)
        Me.installationRadioButton.TabIndex = 2
        Me.installationRadioButton.TabStop = True
        Me.installationRadioButton.Tag = "16060"
        Me.installationRadioButton.Text = "Installation"
        Me.installationRadioButton.UseVisualStyleBackColor = True
        '
        'drawingNumberTextBox
        '
        Me.drawingNumberTextBox.Location = New System.Drawing.Point(79, 15)
        Me.drawingNumberTextBox.MaxLength = 16
        Me.drawingNumberTextBox.Name = "drawingNumberTextBox"
        Me.drawingNumberTextBox.Size = New System.Drawing.Size(88, 19)
        Me.drawingNumberTextBox.TabIndex = 1
        '
        'drawingNoLabel
        '
        Me.drawingNoLabel.AutoSize = True
        Me.drawingNoLabel.Location = New System.Drawing.Point(9, 20)
        Me.drawingNoLabel.Name = "drawingNoLabel"
        Me.drawingNoLabel.Size = New System.Drawing.Size(66, 12)
        Me.drawingNoLabel.TabIndex = 0
        Me.drawingNoLabel.Tag = "16162"
        Me.drawingNoLabel.Text = "Drawing No:"
        '
        'dbLabel
        '
        Me.dbLabel.AutoSize = True
        Me.dbLabel.Location = New System.Drawing.Point(55, 20)
        Me.dbLabel.Name = "dbLabel"
        Me.dbLabel.Size = New System.Drawing.Size(21, 12)
        Me.dbLabel.TabIndex = 14
        Me.dbLabel.Tag = "16169"
        Me.dbLabel.Text = "DB"
        '
        'dbSummerTextBox
        '
        Me.dbSummerTextBox.Location = New System.Drawing.Point(57, 35)
        Me.dbSummerTextBox.MaxLength = 5
        Me.dbSummerTextBox.Name = "dbSummerTextBox"
        Me.dbSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.dbSummerTextBox.TabIndex = 1
        Me.dbSummerTextBox.Text = "00.0"
        Me.dbSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'summerLabel
        '
        Me.summerLabel.AutoSize = True
        Me.summerLabel.Location = New System.Drawing.Point(9, 38)
        Me.summerLabel.Name = "summerLabel"
        Me.summerLabel.Size = New System.Drawing.Size(48, 12)
        Me.summerLabel.TabIndex = 0
        Me.summerLabel.Tag = "16172"
        Me.summerLabel.Text = "Summer:"
        '
        'indoorConditionsGroupBox
        '
        Me.indoorConditionsGroupBox.Controls.Add(Me.rhWinterTextBox)
        Me.indoorConditionsGroupBox.Controls.Add(Me.indoorConditionsWinterRhUnitLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.indoorConditionsWinterWbUnitLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.indoorConditionsWinterDbUnitLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.wbWinterTextBox)
        Me.indoorConditionsGroupBox.Controls.Add(Me.dbWinterTextBox)
        Me.indoorConditionsGroupBox.Controls.Add(Me.rhSummerTextBox)
        Me.indoorConditionsGroupBox.Controls.Add(Me.winterLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.indoorConditionsSummerRhUnitLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.rhLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.wbLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.indoorConditionsSummerWbUnitLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.indoorConditionsSummerLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.wbSummerTextBox)
        Me.indoorConditionsGroupBox.Controls.Add(Me.summerLabel)
        Me.indoorConditionsGroupBox.Controls.Add(Me.dbSummerTextBox)
        Me.indoorConditionsGroupBox.Controls.Add(Me.dbLabel)
        Me.indoorConditionsGroupBox.Location = New System.Drawing.Point(8, 158)
        Me.indoorConditionsGroupBox.Name = "indoorConditionsGroupBox"
        Me.indoorConditionsGroupBox.Size = New System.Drawing.Size(246, 91)
        Me.indoorConditionsGroupBox.TabIndex = 5
        Me.indoorConditionsGroupBox.TabStop = False
        Me.indoorConditionsGroupBox.Tag = "16121"
        Me.indoorConditionsGroupBox.Text = "I&ndoor Conditions"
        '
        'rhWinterTextBox
        '
        Me.rhWinterTextBox.Location = New System.Drawing.Point(175, 60)
        Me.rhWinterTextBox.MaxLength = 3
        Me.rhWinterTextBox.Name = "rhWinterTextBox"
        Me.rhWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.rhWinterTextBox.TabIndex = 12
        Me.rhWinterTextBox.Text = "00.0"
        Me.rhWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'indoorConditionsWinterRhUnitLabel
        '
        Me.indoorConditionsWinterRhUnitLabel.AutoSize = True
        Me.indoorConditionsWinterRhUnitLabel.Location = New System.Drawing.Point(212, 63)
        Me.indoorConditionsWinterRhUnitLabel.Name = "indoorConditionsWinterRhUnitLabel"
        Me.indoorConditionsWinterRhUnitLabel.Size = New System.Drawing.Size(11, 12)
        Me.indoorConditionsWinterRhUnitLabel.TabIndex = 13
        Me.indoorConditionsWinterRhUnitLabel.Tag = "16175"
        Me.indoorConditionsWinterRhUnitLabel.Text = "%"
        '
        'indoorConditionsWinterWbUnitLabel
        '
        Me.indoorConditionsWinterWbUnitLabel.AutoSize = True
        Me.indoorConditionsWinterWbUnitLabel.Location = New System.Drawing.Point(152, 63)
        Me.indoorConditionsWinterWbUnitLabel.Name = "indoorConditionsWinterWbUnitLabel"
        Me.indoorConditionsWinterWbUnitLabel.Size = New System.Drawing.Size(13, 12)
        Me.indoorConditionsWinterWbUnitLabel.TabIndex = 11
        Me.indoorConditionsWinterWbUnitLabel.Tag = "16174"
        Me.indoorConditionsWinterWbUnitLabel.Text = "C"
        '
        'indoorConditionsWinterDbUnitLabel
        '
        Me.indoorConditionsWinterDbUnitLabel.AutoSize = True
        Me.indoorConditionsWinterDbUnitLabel.Location = New System.Drawing.Point(94, 63)
        Me.indoorConditionsWinterDbUnitLabel.Name = "indoorConditionsWinterDbUnitLabel"
        Me.indoorConditionsWinterDbUnitLabel.Size = New System.Drawing.Size(13, 12)
        Me.indoorConditionsWinterDbUnitLabel.TabIndex = 9
        Me.indoorConditionsWinterDbUnitLabel.Tag = "16174"
        Me.indoorConditionsWinterDbUnitLabel.Text = "C"
        '
        'wbWinterTextBox
        '
        Me.wbWinterTextBox.Location = New System.Drawing.Point(115, 60)
        Me.wbWinterTextBox.MaxLength = 5
        Me.wbWinterTextBox.Name = "wbWinterTextBox"
        Me.wbWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.wbWinterTextBox.TabIndex = 10
        Me.wbWinterTextBox.Text = "00.0"
        Me.wbWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dbWinterTextBox
        '
        Me.dbWinterTextBox.Location = New System.Drawing.Point(57, 60)
        Me.dbWinterTextBox.MaxLength = 5
        Me.dbWinterTextBox.Name = "dbWinterTextBox"
        Me.dbWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.dbWinterTextBox.TabIndex = 8
        Me.dbWinterTextBox.Text = "00.0"
        Me.dbWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rhSummerTextBox
        '
        Me.rhSummerTextBox.Location = New System.Drawing.Point(175, 35)
        Me.rhSummerTextBox.MaxLength = 3
        Me.rhSummerTextBox.Name = "rhSummerTextBox"
        Me.rhSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.rhSummerTextBox.TabIndex = 5
        Me.rhSummerTextBox.Text = "00.0"
        Me.rhSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'winterLabel
        '
        Me.winterLabel.AutoSize = True
        Me.winterLabel.Location = New System.Drawing.Point(9, 63)
        Me.winterLabel.Name = "winterLabel"
        Me.winterLabel.Size = New System.Drawing.Size(39, 12)
        Me.winterLabel.TabIndex = 7
        Me.winterLabel.Tag = "16173"
        Me.winterLabel.Text = "Winter:"
        '
        'indoorConditionsSummerRhUnitLabel
        '
        Me.indoorConditionsSummerRhUnitLabel.AutoSize = True
        Me.indoorConditionsSummerRhUnitLabel.Location = New System.Drawing.Point(212, 38)
        Me.indoorConditionsSummerRhUnitLabel.Name = "indoorConditionsSummerRhUnitLabel"
        Me.indoorConditionsSummerRhUnitLabel.Size = New System.Drawing.Size(11, 12)
        Me.indoorConditionsSummerRhUnitLabel.TabIndex = 6
        Me.indoorConditionsSummerRhUnitLabel.Tag = "16175"
        Me.indoorConditionsSummerRhUnitLabel.Text = "%"
        '
        'rhLabel
        '
        Me.rhLabel.AutoSize = True
        Me.rhLabel.Location = New System.Drawing.Point(173, 20)
        Me.rhLabel.Name = "rhLabel"
        Me.rhLabel.Size = New System.Drawing.Size(21, 12)
        Me.rhLabel.TabIndex = 16
        Me.rhLabel.Tag = "16171"
        Me.rhLabel.Text = "RH"
        '
        'wbLabel
        '
        Me.wbLabel.AutoSize = True
        Me.wbLabel.Location = New System.Drawing.Point(113, 20)
        Me.wbLabel.Name = "wbLabel"
        Me.wbLabel.Size = New System.Drawing.Size(22, 12)
        Me.wbLabel.TabIndex = 15
        Me.wbLabel.Tag = "16170"
        Me.wbLabel.Text = "WB"
        '
        'indoorConditionsSummerWbUnitLabel
        '
        Me.indoorConditionsSummerWbUnitLabel.AutoSize = True
        Me.indoorConditionsSummerWbUnitLabel.Location = New System.Drawing.Point(152, 38)
        Me.indoorConditionsSummerWbUnitLabel.Name = "indoorConditionsSummerWbUnitLabel"
        Me.indoorConditionsSummerWbUnitLabel.Size = New System.Drawing.Size(13, 12)
        Me.indoorConditionsSummerWbUnitLabel.TabIndex = 4
        Me.indoorConditionsSummerWbUnitLabel.Tag = "16174"
        Me.indoorConditionsSummerWbUnitLabel.Text = "C"
        '
        'indoorConditionsSummerLabel
        '
        Me.indoorConditionsSummerLabel.AutoSize = True
        Me.indoorConditionsSummerLabel.Location = New System.Drawing.Point(94, 38)
        Me.indoorConditionsSummerLabel.Name = "indoorConditionsSummerLabel"
        Me.indoorConditionsSummerLabel.Size = New System.Drawing.Size(13, 12)
        Me.indoorConditionsSummerLabel.TabIndex = 2
        Me.indoorConditionsSummerLabel.Tag = "16174"
        Me.indoorConditionsSummerLabel.Text = "C"
        '
        'wbSummerTextBox
        '
        Me.wbSummerTextBox.Location = New System.Drawing.Point(115, 35)
        Me.wbSummerTextBox.MaxLength = 5
        Me.wbSummerTextBox.Name = "wbSummerTextBox"
        Me.wbSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.wbSummerTextBox.TabIndex = 3
        Me.wbSummerTextBox.Text = "00.0"
        Me.wbSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ElevDifferenceIndoorAndOutdoorUnitsGroupBox
        '
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.explanationLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.systemSettingValueLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.systemSettingLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.systemSettingUnitLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Controls.Add(Me.elevationTextBox)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Location = New System.Drawing.Point(260, 158)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Name = "ElevDifferenceIndoorAndOutdoorUnitsGroupBox"
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Size = New System.Drawing.Size(217, 91)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.TabIndex = 6
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.TabStop = False
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Tag = "16122"
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.Text = "&Elev. Difference Indoor and Outdoor Units"
        '
        'explanationLabel
        '
        Me.explanationLabel.Location = New System.Drawing.Point(6, 60)
        Me.explanationLabel.Name = "explanationLabel"
        Me.explanationLabel.Size = New System.Drawing.Size(203, 24)
        Me.explanationLabel.TabIndex = 5
        Me.explanationLabel.Tag = "16178"
        Me.explanationLabel.Text = "The system setting value is applied if no value is entered."
        '
        'systemSettingValueLabel
        '
        Me.systemSettingValueLabel.AutoSize = True
        Me.systemSettingValueLabel.ForeColor = System.Drawing.Color.Blue
        Me.systemSettingValueLabel.Location = New System.Drawing.Point(132, 42)
        Me.systemSettingValueLabel.Name = "systemSettingValueLabel"
        Me.systemSettingValueLabel.Size = New System.Drawing.Size(19, 12)
        Me.systemSettingValueLabel.TabIndex = 3
        Me.systemSettingValueLabel.Text = "0.0"
        '
        'systemSettingLabel
        '
        Me.systemSettingLabel.AutoSize = True
        Me.systemSettingLabel.Location = New System.Drawing.Point(93, 26)
        Me.systemSettingLabel.Name = "systemSettingLabel"
        Me.systemSettingLabel.Size = New System.Drawing.Size(116, 12)
        Me.systemSettingLabel.TabIndex = 2
        Me.systemSettingLabel.Tag = "16177"
        Me.systemSettingLabel.Text = "System Setting Value"
        Me.systemSettingLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'systemSettingUnitLabel
        '
        Me.systemSettingUnitLabel.AutoSize = True
        Me.systemSettingUnitLabel.Location = New System.Drawing.Point(157, 42)
        Me.systemSettingUnitLabel.Name = "systemSettingUnitLabel"
        Me.systemSettingUnitLabel.Size = New System.Drawing.Size(14, 12)
        Me.systemSettingUnitLabel.TabIndex = 4
        Me.systemSettingUnitLabel.Tag = "16176"
        Me.systemSettingUnitLabel.Text = "m"
        '
        'elevDifferenceIndoorAndOutodoorUnitsUnitLabel
        '
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.AutoSize = True
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.Location = New System.Drawing.Point(63, 29)
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.Name = "elevDifferenceIndoorAndOutodoorUnitsUnitLabel"
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.Size = New System.Drawing.Size(14, 12)
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.TabIndex = 1
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.Tag = "16176"
        Me.elevDifferenceIndoorAndOutodoorUnitsUnitLabel.Text = "m"
        '
        'elevationTextBox
        '
        Me.elevationTextBox.Location = New System.Drawing.Point(16, 26)
        Me.elevationTextBox.MaxLength = 6
        Me.elevationTextBox.Name = "elevationTextBox"
        Me.elevationTextBox.Size = New System.Drawing.Size(41, 19)
        Me.elevationTextBox.TabIndex = 0
        Me.elevationTextBox.Text = "00.0"
        Me.elevationTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'remoteControllerGroupBox
        '
        Me.remoteControllerGroupBox.Controls.Add(Me.remoteControllerComboBox)
        Me.remoteControllerGroupBox.Controls.Add(Me.remoteControllerCountComboBox)
        Me.remoteControllerGroupBox.Controls.Add(Me.remoteControllerCountLabel)
        Me.remoteControllerGroupBox.Controls.Add(Me.remoteControllerLabel)
        Me.remoteControllerGroupBox.Location = New System.Drawing.Point(12, 314)
        Me.remoteControllerGroupBox.Name = "remoteControllerGroupBox"
        Me.remoteControllerGroupBox.Size = New System.Drawing.Size(307, 72)
        Me.remoteControllerGroupBox.TabIndex = 7
        Me.remoteControllerGroupBox.TabStop = False
        Me.remoteControllerGroupBox.Tag = "16123"
        Me.remoteControllerGroupBox.Text = "&Remote Controller"
        Me.remoteControllerGroupBox.Visible = False
        '
        'remoteControllerComboBox
        '
        Me.remoteControllerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.remoteControllerComboBox.FormattingEnabled = True
        Me.remoteControllerComboBox.Location = New System.Drawing.Point(137, 19)
        Me.remoteControllerComboBox.Name = "remoteControllerComboBox"
        Me.remoteControllerComboBox.Size = New System.Drawing.Size(164, 20)
        Me.remoteControllerComboBox.TabIndex = 1
        '
        'remoteControllerCountComboBox
        '
        Me.remoteControllerCountComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.remoteControllerCountComboBox.FormattingEnabled = True
        Me.remoteControllerCountComboBox.Location = New System.Drawing.Point(137, 42)
        Me.remoteControllerCountComboBox.Name = "remoteControllerCountComboBox"
        Me.remoteControllerCountComboBox.Size = New System.Drawing.Size(61, 20)
        Me.remoteControllerCountComboBox.TabIndex = 3
        '
        'remoteControllerCountLabel
        '
        Me.remoteControllerCountLabel.AutoSize = True
        Me.remoteControllerCountLabel.Location = New System.Drawing.Point(9, 45)
        Me.remoteControllerCountLabel.Name = "remoteControllerCountLabel"
        Me.remoteControllerCountLabel.Size = New System.Drawing.Size(91, 12)
        Me.remoteControllerCountLabel.TabIndex = 2
        Me.remoteControllerCountLabel.Tag = "16180"
        Me.remoteControllerCountLabel.Text = "Number of Units:"
        '
        'remoteControllerLabel
        '
        Me.remoteControllerLabel.AutoSize = True
        Me.remoteControllerLabel.Location = New System.Drawing.Point(9, 22)
        Me.remoteControllerLabel.Name = "remoteControllerLabel"
        Me.remoteControllerLabel.Size = New System.Drawing.Size(129, 12)
        Me.remoteControllerLabel.TabIndex = 0
        Me.remoteControllerLabel.Tag = "16179"
        Me.remoteControllerLabel.Text = "Remote Controller Type:"
        '
        'controllersGroupBox
        '
        Me.controllersGroupBox.Controls.Add(Me._panelC1Combo)
        Me.controllersGroupBox.Controls.Add(Me.PanelLabel)
        Me.controllersGroupBox.Controls.Add(Me._testLabel)
        Me.controllersGroupBox.Controls.Add(Me._subRmOptionC1Combo)
        Me.controllersGroupBox.Controls.Add(Me._mainRmOptionC1Combo)
        Me.controllersGroupBox.Controls.Add(Me._subRmC1Combo)
        Me.controllersGroupBox.Controls.Add(Me._mainRmC1Combo)
        Me.controllersGroupBox.Controls.Add(Me._zoneConBoxCheckBox)
        Me.controllersGroupBox.Controls.Add(Me.rmMainOptionLabel)
        Me.controllersGroupBox.Controls.Add(Me.rmSubLabel)
        Me.controllersGroupBox.Controls.Add(Me.rmMainLabel)
        Me.controllersGroupBox.Controls.Add(Me.relayBoardCheckBox)
        Me.controllersGroupBox.Controls.Add(Me.rmSubOptionLabel)
        Me.controllersGroupBox.Location = New System.Drawing.Point(488, 31)
        Me.controllersGroupBox.Name = "controllersGroupBox"
        Me.controllersGroupBox.Size = New System.Drawing.Size(307, 242)
        Me.controllersGroupBox.TabIndex = 8
        Me.controllersGroupBox.TabStop = False
        Me.controllersGroupBox.Tag = "16124"
        Me.controllersGroupBox.Text = "&Controllers"
        '
        '_testLabel
        '
        Me._testLabel.AutoSize = True
        Me._testLabel.Location = New System.Drawing.Point(197, 45)
        Me._testLabel.Name = "_testLabel"
        Me._testLabel.Size = New System.Drawing.Size(101, 12)
        Me._testLabel.TabIndex = 36
        Me._testLabel.Text = "Main Remote Key :"
        Me._testLabel.Visible = False
        '
        '_subRmOptionC1Combo
        '
        Me._subRmOptionC1Combo.AllowColMove = False
        Me._subRmOptionC1Combo.AllowColSelect = True
        Me._subRmOptionC1Combo.AllowSort = False
        Me._subRmOptionC1Combo.AutoSize = False
        Me._subRmOptionC1Combo.Caption = ""
        Me._subRmOptionC1Combo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me._subRmOptionC1Combo.ColumnWidth = 100
        Me._subRmOptionC1Combo.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList
        Me._subRmOptionC1Combo.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me._subRmOptionC1Combo.DeadAreaBackColor = System.Drawing.Color.Empty
        Me._subRmOptionC1Combo.DropdownPosition = C1.Win.C1List.DropdownPositionEnum.LeftDown
        Me._subRmOptionC1Combo.DropDownWidth = 511
        Me._subRmOptionC1Combo.EmptyRows = True
        Me._subRmOptionC1Combo.Images.Add(CType(resources.GetObject("_subRmOptionC1Combo.Images"), System.Drawing.Image))
        Me._subRmOptionC1Combo.Location = New System.Drawing.Point(34, 209)
        Me._subRmOptionC1Combo.MatchEntryTimeout = CType(2000, Long)
        Me._subRmOptionC1Combo.MaxDropDownItems = CType(10, Short)
        Me._subRmOptionC1Combo.MaxLength = 32767
        Me._subRmOptionC1Combo.MouseCursor = System.Windows.Forms.Cursors.Default
        Me._subRmOptionC1Combo.Name = "_subRmOptionC1Combo"
        Me._subRmOptionC1Combo.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me._subRmOptionC1Combo.Size = New System.Drawing.Size(266, 20)
        Me._subRmOptionC1Combo.TabIndex = 35
        Me._subRmOptionC1Combo.VisualStyle = C1.Win.C1List.VisualStyle.System
        Me._subRmOptionC1Combo.PropBag = resources.GetString("_subRmOptionC1Combo.PropBag")
        '
        '_mainRmOptionC1Combo
        '
        Me._mainRmOptionC1Combo.AllowColMove = False
        Me._mainRmOptionC1Combo.AllowColSelect = True
        Me._mainRmOptionC1Combo.AllowSort = False
        Me._mainRmOptionC1Combo.AutoSize = False
        Me._mainRmOptionC1Combo.Caption = ""
        Me._mainRmOptionC1Combo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me._mainRmOptionC1Combo.ColumnWidth = 100
        Me._mainRmOptionC1Combo.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList
        Me._mainRmOptionC1Combo.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me._mainRmOptionC1Combo.DeadAreaBackColor = System.Drawing.Color.Empty
        Me._mainRmOptionC1Combo.DropdownPosition = C1.Win.C1List.DropdownPositionEnum.LeftDown
        Me._mainRmOptionC1Combo.DropDownWidth = 511
        Me._mainRmOptionC1Combo.EmptyRows = True
        Me._mainRmOptionC1Combo.Images.Add(CType(resources.GetObject("_mainRmOptionC1Combo.Images"), System.Drawing.Image))
        Me._mainRmOptionC1Combo.Location = New System.Drawing.Point(34, 122)
        Me._mainRmOptionC1Combo.MatchEntryTimeout = CType(2000, Long)
        Me._mainRmOptionC1Combo.MaxDropDownItems = CType(10, Short)
        Me._mainRmOptionC1Combo.MaxLength = 32767
        Me._mainRmOptionC1Combo.MouseCursor = System.Windows.Forms.Cursors.Default
        Me._mainRmOptionC1Combo.Name = "_mainRmOptionC1Combo"
        Me._mainRmOptionC1Combo.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me._mainRmOptionC1Combo.Size = New System.Drawing.Size(266, 20)
        Me._mainRmOptionC1Combo.TabIndex = 34
        Me._mainRmOptionC1Combo.VisualStyle = C1.Win.C1List.VisualStyle.System
        Me._mainRmOptionC1Combo.PropBag = resources.GetString("_mainRmOptionC1Combo.PropBag")
        '
        '_subRmC1Combo
        '
        Me._subRmC1Combo.AllowColMove = False
        Me._subRmC1Combo.AllowColSelect = True
        Me._subRmC1Combo.AllowSort = False
        Me._subRmC1Combo.AutoSize = False
        Me._subRmC1Combo.Caption = ""
        Me._subRmC1Combo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me._subRmC1Combo.ColumnWidth = 100
        Me._subRmC1Combo.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList
        Me._subRmC1Combo.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me._subRmC1Combo.DeadAreaBackColor = System.Drawing.Color.Empty
        Me._subRmC1Combo.DropdownPosition = C1.Win.C1List.DropdownPositionEnum.LeftDown
        Me._subRmC1Combo.DropDownWidth = 511
        Me._subRmC1Combo.EmptyRows = True
        Me._subRmC1Combo.Images.Add(CType(resources.GetObject("_subRmC1Combo.Images"), System.Drawing.Image))
        Me._subRmC1Combo.Location = New System.Drawing.Point(34, 170)
        Me._subRmC1Combo.MatchEntryTimeout = CType(2000, Long)
        Me._subRmC1Combo.MaxDropDownItems = CType(10, Short)
        Me._subRmC1Combo.MaxLength = 32767
        Me._subRmC1Combo.MouseCursor = System.Windows.Forms.Cursors.Default
        Me._subRmC1Combo.Name = "_subRmC1Combo"
        Me._subRmC1Combo.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me._subRmC1Combo.Size = New System.Drawing.Size(266, 20)
        Me._subRmC1Combo.TabIndex = 33
        Me._subRmC1Combo.VisualStyle = C1.Win.C1List.VisualStyle.System
        Me._subRmC1Combo.PropBag = resources.GetString("_subRmC1Combo.PropBag")
        '
        '_mainRmC1Combo
        '
        Me._mainRmC1Combo.AllowColMove = False
        Me._mainRmC1Combo.AllowColSelect = True
        Me._mainRmC1Combo.AllowSort = False
        Me._mainRmC1Combo.AutoSize = False
        Me._mainRmC1Combo.Caption = ""
        Me._mainRmC1Combo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me._mainRmC1Combo.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList
        Me._mainRmC1Combo.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me._mainRmC1Combo.DeadAreaBackColor = System.Drawing.Color.Empty
        Me._mainRmC1Combo.DropdownPosition = C1.Win.C1List.DropdownPositionEnum.LeftDown
        Me._mainRmC1Combo.DropDownWidth = 511
        Me._mainRmC1Combo.EmptyRows = True
        Me._mainRmC1Combo.Images.Add(CType(resources.GetObject("_mainRmC1Combo.Images"), System.Drawing.Image))
        Me._mainRmC1Combo.Location = New System.Drawing.Point(34, 82)
        Me._mainRmC1Combo.MatchEntryTimeout = CType(2000, Long)
        Me._mainRmC1Combo.MaxDropDownItems = CType(10, Short)
        Me._mainRmC1Combo.MaxLength = 32767
        Me._mainRmC1Combo.MouseCursor = System.Windows.Forms.Cursors.Default
        Me._mainRmC1Combo.Name = "_mainRmC1Combo"
        Me._mainRmC1Combo.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me._mainRmC1Combo.Size = New System.Drawing.Size(266, 20)
        Me._mainRmC1Combo.TabIndex = 32
        Me._mainRmC1Combo.VisualStyle = C1.Win.C1List.VisualStyle.System
        Me._mainRmC1Combo.PropBag = resources.GetString("_mainRmC1Combo.PropBag")
        '
        '_zoneConBoxCheckBox
        '
        Me._zoneConBoxCheckBox.AutoSize = True
        Me._zoneConBoxCheckBox.Location = New System.Drawing.Point(161, 34)
        Me._zoneConBoxCheckBox.Name = "_zoneConBoxCheckBox"
        Me._zoneConBoxCheckBox.Size = New System.Drawing.Size(127, 16)
        Me._zoneConBoxCheckBox.TabIndex = 20
        Me._zoneConBoxCheckBox.Tag = ""
        Me._zoneConBoxCheckBox.Text = "&Zone Controller Box"
        Me._zoneConBoxCheckBox.UseVisualStyleBackColor = True
        Me._zoneConBoxCheckBox.Visible = False
        '
        'rmMainOptionLabel
        '
        Me.rmMainOptionLabel.AutoSize = True
        Me.rmMainOptionLabel.Location = New System.Drawing.Point(9, 107)
        Me.rmMainOptionLabel.Name = "rmMainOptionLabel"
        Me.rmMainOptionLabel.Size = New System.Drawing.Size(97, 12)
        Me.rmMainOptionLabel.TabIndex = 18
        Me.rmMainOptionLabel.Tag = "16189"
        Me.rmMainOptionLabel.Text = "Wireless Remote :"
        '
        'rmSubLabel
        '
        Me.rmSubLabel.AutoSize = True
        Me.rmSubLabel.Location = New System.Drawing.Point(5, 155)
        Me.rmSubLabel.Name = "rmSubLabel"
        Me.rmSubLabel.Size = New System.Drawing.Size(73, 12)
        Me.rmSubLabel.TabIndex = 16
        Me.rmSubLabel.Tag = "16190"
        Me.rmSubLabel.Text = "Sub Remote :"
        '
        'rmMainLabel
        '
        Me.rmMainLabel.AutoSize = True
        Me.rmMainLabel.Location = New System.Drawing.Point(6, 66)
        Me.rmMainLabel.Name = "rmMainLabel"
        Me.rmMainLabel.Size = New System.Drawing.Size(78, 12)
        Me.rmMainLabel.TabIndex = 15
        Me.rmMainLabel.Tag = "16188"
        Me.rmMainLabel.Text = "Main Remote :"
        '
        'relayBoardCheckBox
        '
        Me.relayBoardCheckBox.AutoSize = True
        Me.relayBoardCheckBox.Location = New System.Drawing.Point(50, 34)
        Me.relayBoardCheckBox.Name = "relayBoardCheckBox"
        Me.relayBoardCheckBox.Size = New System.Drawing.Size(87, 16)
        Me.relayBoardCheckBox.TabIndex = 1
        Me.relayBoardCheckBox.Tag = "16041"
        Me.relayBoardCheckBox.Text = "&Relay Board"
        Me.relayBoardCheckBox.UseVisualStyleBackColor = True
        '
        'rmSubOptionLabel
        '
        Me.rmSubOptionLabel.AutoSize = True
        Me.rmSubOptionLabel.Location = New System.Drawing.Point(9, 194)
        Me.rmSubOptionLabel.Name = "rmSubOptionLabel"
        Me.rmSubOptionLabel.Size = New System.Drawing.Size(97, 12)
        Me.rmSubOptionLabel.TabIndex = 19
        Me.rmSubOptionLabel.Tag = "16191"
        Me.rmSubOptionLabel.Text = "Wireless Remote :"
        '
        'timerCheckBox
        '
        Me.timerCheckBox.AutoSize = True
        Me.timerCheckBox.Location = New System.Drawing.Point(513, 289)
        Me.timerCheckBox.Name = "timerCheckBox"
        Me.timerCheckBox.Size = New System.Drawing.Size(53, 16)
        Me.timerCheckBox.TabIndex = 0
        Me.timerCheckBox.Tag = "16040"
        Me.timerCheckBox.Text = "&Timer"
        Me.timerCheckBox.UseVisualStyleBackColor = True
        Me.timerCheckBox.Visible = False
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(649, 289)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(70, 23)
        Me.okButton.TabIndex = 9
        Me.okButton.Tag = "16020"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(725, 289)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(70, 23)
        Me.cancel_Button.TabIndex = 10
        Me.cancel_Button.Tag = "16021"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        '_econaviGroupBox
        '
        Me._econaviGroupBox.Controls.Add(Me._econaviComboBox)
        Me._econaviGroupBox.Controls.Add(Me._econaviLabel)
        Me._econaviGroupBox.Location = New System.Drawing.Point(8, 255)
        Me._econaviGroupBox.Name = "_econaviGroupBox"
        Me._econaviGroupBox.Size = New System.Drawing.Size(309, 53)
        Me._econaviGroupBox.TabIndex = 7
        Me._econaviGroupBox.TabStop = False
        Me._econaviGroupBox.Tag = ""
        Me._econaviGroupBox.Text = "エコナビセンサー"
        Me._econaviGroupBox.Visible = False
        '
        '_econaviComboBox
        '
        Me._econaviComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._econaviComboBox.FormattingEnabled = True
        Me._econaviComboBox.Location = New System.Drawing.Point(137, 19)
        Me._econaviComboBox.Name = "_econaviComboBox"
        Me._econaviComboBox.Size = New System.Drawing.Size(156, 20)
        Me._econaviComboBox.TabIndex = 1
        '
        '_econaviLabel
        '
        Me._econaviLabel.AutoSize = True
        Me._econaviLabel.Location = New System.Drawing.Point(9, 22)
        Me._econaviLabel.Name = "_econaviLabel"
        Me._econaviLabel.Size = New System.Drawing.Size(64, 12)
        Me._econaviLabel.TabIndex = 0
        Me._econaviLabel.Tag = ""
        Me._econaviLabel.Text = "エコナビ種類"
        '
        'angleGroupBox
        '
        Me.angleGroupBox.Controls.Add(Me.angleUpDown)
        Me.angleGroupBox.Controls.Add(Me.angleLabel)
        Me.angleGroupBox.Location = New System.Drawing.Point(323, 255)
        Me.angleGroupBox.Name = "angleGroupBox"
        Me.angleGroupBox.Size = New System.Drawing.Size(152, 53)
        Me.angleGroupBox.TabIndex = 11
        Me.angleGroupBox.TabStop = False
        Me.angleGroupBox.Tag = "16125"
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
        Me.angleLabel.Tag = "16126"
        Me.angleLabel.Text = "°"
        '
        'roomNameComboBox
        '
        Me.roomNameComboBox.FormattingEnabled = True
        Me.roomNameComboBox.Location = New System.Drawing.Point(87, 5)
        Me.roomNameComboBox.Name = "roomNameComboBox"
        Me.roomNameComboBox.Size = New System.Drawing.Size(210, 20)
        Me.roomNameComboBox.TabIndex = 12
        '
        'elevationGroupBox
        '
        Me.elevationGroupBox.Controls.Add(Me.differenceOUTextBox)
        Me.elevationGroupBox.Controls.Add(Me.aboveFloorTextBox)
        Me.elevationGroupBox.Controls.Add(Me.aboveGroundTextBox)
        Me.elevationGroupBox.Controls.Add(Me.mLabel3)
        Me.elevationGroupBox.Controls.Add(Me.mLabel2)
        Me.elevationGroupBox.Controls.Add(Me.mLabel1)
        Me.elevationGroupBox.Controls.Add(Me.abobeFloorLabel)
        Me.elevationGroupBox.Controls.Add(Me.DiffOULabel)
        Me.elevationGroupBox.Controls.Add(Me.aboveGroundLabel)
        Me.elevationGroupBox.Location = New System.Drawing.Point(260, 158)
        Me.elevationGroupBox.Name = "elevationGroupBox"
        Me.elevationGroupBox.Size = New System.Drawing.Size(217, 91)
        Me.elevationGroupBox.TabIndex = 13
        Me.elevationGroupBox.TabStop = False
        Me.elevationGroupBox.Tag = "16181"
        Me.elevationGroupBox.Text = "&Elevation *Drawing Capture Mode"
        '
        'differenceOUTextBox
        '
        Me.differenceOUTextBox.Location = New System.Drawing.Point(145, 61)
        Me.differenceOUTextBox.MaxLength = 6
        Me.differenceOUTextBox.Name = "differenceOUTextBox"
        Me.differenceOUTextBox.Size = New System.Drawing.Size(41, 19)
        Me.differenceOUTextBox.TabIndex = 19
        Me.differenceOUTextBox.Text = "00.0"
        Me.differenceOUTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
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
        'mLabel3
        '
        Me.mLabel3.AutoSize = True
        Me.mLabel3.Location = New System.Drawing.Point(192, 64)
        Me.mLabel3.Name = "mLabel3"
        Me.mLabel3.Size = New System.Drawing.Size(14, 12)
        Me.mLabel3.TabIndex = 16
        Me.mLabel3.Tag = "16176"
        Me.mLabel3.Text = "m"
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
        'DiffOULabel
        '
        Me.DiffOULabel.AutoSize = True
        Me.DiffOULabel.Location = New System.Drawing.Point(6, 64)
        Me.DiffOULabel.Name = "DiffOULabel"
        Me.DiffOULabel.Size = New System.Drawing.Size(82, 12)
        Me.DiffOULabel.TabIndex = 13
        Me.DiffOULabel.Tag = "16184"
        Me.DiffOULabel.Text = "Difference OU "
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
        '_panelC1Combo
        '
        Me._panelC1Combo.AllowColMove = False
        Me._panelC1Combo.AllowColSelect = True
        Me._panelC1Combo.AllowSort = False
        Me._panelC1Combo.AutoSize = False
        Me._panelC1Combo.Caption = ""
        Me._panelC1Combo.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me._panelC1Combo.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList
        Me._panelC1Combo.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me._panelC1Combo.DeadAreaBackColor = System.Drawing.Color.Empty
        Me._panelC1Combo.DropdownPosition = C1.Win.C1List.DropdownPositionEnum.LeftDown
        Me._panelC1Combo.DropDownWidth = 511
        Me._panelC1Combo.EmptyRows = True
        Me._panelC1Combo.Images.Add(CType(resources.GetObject("_panelC1Combo.Images"), System.Drawing.Image))
        Me._panelC1Combo.Location = New System.Drawing.Point(33, 39)
        Me._panelC1Combo.MatchEntryTimeout = CType(2000, Long)
        Me._panelC1Combo.MaxDropDownItems = CType(10, Short)
        Me._panelC1Combo.MaxLength = 32767
        Me._panelC1Combo.MouseCursor = System.Windows.Forms.Cursors.Default
        Me._panelC1Combo.Name = "_panelC1Combo"
        Me._panelC1Combo.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me._panelC1Combo.Size = New System.Drawing.Size(266, 20)
        Me._panelC1Combo.TabIndex = 38
        Me._panelC1Combo.VisualStyle = C1.Win.C1List.VisualStyle.System
        Me._panelC1Combo.PropBag = resources.GetString("_panelC1Combo.PropBag")
        '
        'PanelLabel
        '
        Me.PanelLabel.AutoSize = True
        Me.PanelLabel.Location = New System.Drawing.Point(5, 23)
        Me.PanelLabel.Name = "PanelLabel"
        Me.PanelLabel.Size = New System.Drawing.Size(39, 12)
        Me.PanelLabel.TabIndex = 37
        Me.PanelLabel.Tag = ""
        Me.PanelLabel.Text = "Panel :"
        '
        'IndoorUnitProperty
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(804, 321)
        Me.Controls.Add(Me.elevationGroupBox)
        Me.Controls.Add(Me.roomNameComboBox)
        Me.Controls.Add(Me.angleGroupBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.controllersGroupBox)
        Me.Controls.Add(Me._econaviGroupBox)
        Me.Controls.Add(Me.remoteControllerGroupBox)
        Me.Controls.Add(Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox)
        Me.Controls.Add(Me.indoorConditionsGroupBox)
        Me.Controls.Add(Me.timerCheckBox)
        Me.Controls.Add(Me.indoorUnitGroupBox)
        Me.Controls.Add(Me.orderTextBox)
        Me.Controls.Add(Me.roomNumberLabel)
        Me.Controls.Add(Me.roomNameLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IndoorUnitProperty"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "16000"
        Me.Text = "Indoor Unit Property"
        Me.indoorUnitGroupBox.ResumeLayout(False)
        Me.indoorUnitGroupBox.PerformLayout()
        CType(Me.indoorUnitPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.indoorConditionsGroupBox.ResumeLayout(False)
        Me.indoorConditionsGroupBox.PerformLayout()
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.ResumeLayout(False)
        Me.ElevDifferenceIndoorAndOutdoorUnitsGroupBox.PerformLayout()
        Me.remoteControllerGroupBox.ResumeLayout(False)
        Me.remoteControllerGroupBox.PerformLayout()
        Me.controllersGroupBox.ResumeLayout(False)
        Me.controllersGroupBox.PerformLayout()
        CType(Me._subRmOptionC1Combo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._mainRmOptionC1Combo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._subRmC1Combo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._mainRmC1Combo, System.ComponentModel.ISupportInitialize).EndInit()
        Me._econaviGroupBox.ResumeLayout(False)
        Me._econaviGroupBox.PerformLayout()
        Me.angleGroupBox.ResumeLayout(False)
        Me.angleGroupBox.PerformLayout()
        CType(Me.angleUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.elevationGroupBox.ResumeLayout(False)
        Me.elevationGroupBox.PerformLayout()
        CType(Me._panelC1Combo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
