Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class systemPropertyDialog
    Inherits System.Windows.Forms.Form

    'Form は dispose をオーバーライドして、コンポーネントの一覧をクリーンアップします。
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
        Dim floorNameColumnHeader As System.Windows.Forms.ColumnHeader
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(systemPropertyDialog))
        Me.okButton = New System.Windows.Forms.Button
        Me.cancel_Button = New System.Windows.Forms.Button
        Me.mainTabControl = New System.Windows.Forms.TabControl
        Me.basicSettingsTabPage = New System.Windows.Forms.TabPage
        Me.minRoomDimensionsGroupBox = New System.Windows.Forms.GroupBox
        Me.bottomFloorGroupBox = New System.Windows.Forms.GroupBox
        Me.bottomRoomDimensionHeightTextBox = New System.Windows.Forms.TextBox
        Me.bottomRoomDimensionWidthTextBox = New System.Windows.Forms.TextBox
        Me.bottomRoomDimensionLengthTextBox = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.exceptBottomFloorGroupBox = New System.Windows.Forms.GroupBox
        Me.roomDimensionHeightTextBox = New System.Windows.Forms.TextBox
        Me.roomDimensionWidthTextBox = New System.Windows.Forms.TextBox
        Me.roomDimensionLengthTextBox = New System.Windows.Forms.TextBox
        Me.minimumRoomDimensionsWidthUnitLabel = New System.Windows.Forms.Label
        Me.minimumRoomDimensionsHighUnitLabel = New System.Windows.Forms.Label
        Me.minimumRoomDimensionsLengthLabel = New System.Windows.Forms.Label
        Me.minimumRoomDimensionsLengthUnitLabel = New System.Windows.Forms.Label
        Me.minimumRoomDimensionsWidthLabel = New System.Windows.Forms.Label
        Me.minimumRoomDimensionsHighLabel = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.elevationTextBox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.canvasSizeGroupBox = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.blockSizeNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.systemNameTextBox = New System.Windows.Forms.TextBox
        Me.systemNameLabel = New System.Windows.Forms.Label
        Me.antiFreezeSolution = New System.Windows.Forms.GroupBox
        Me.antiFreezeSolutionTextBox = New System.Windows.Forms.TextBox
        Me.antiFreezeSolutionUnitLabel = New System.Windows.Forms.Label
        Me.outsideAirConditionsGroupBox = New System.Windows.Forms.GroupBox
        Me.outsideAirConditioonsWinterRHLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsWinterWBLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsSummerWBLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsWinterDBLabel = New System.Windows.Forms.Label
        Me.rhWinterTextBox = New System.Windows.Forms.TextBox
        Me.rhSummerTextBox = New System.Windows.Forms.TextBox
        Me.wbWinterTextBox = New System.Windows.Forms.TextBox
        Me.wbSummerTextBox = New System.Windows.Forms.TextBox
        Me.dbWinterTextBox = New System.Windows.Forms.TextBox
        Me.dbSummerTextBox = New System.Windows.Forms.TextBox
        Me.dbLabel = New System.Windows.Forms.Label
        Me.wbLabel = New System.Windows.Forms.Label
        Me.rhLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsSummerLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsSummerDBUnitLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsSummerRHLabel = New System.Windows.Forms.Label
        Me.outsideAirConditioonsWinterLabel = New System.Windows.Forms.Label
        Me.waterAndFlowGroupBox = New System.Windows.Forms.GroupBox
        Me.waterAndFlowTextBox = New System.Windows.Forms.TextBox
        Me.waterAndFlowUnitLabel = New System.Windows.Forms.Label
        Me.inletAndWaterTemperatureGroupBox = New System.Windows.Forms.GroupBox
        Me.inletAndWaterTemperatureWinterUnitLabel = New System.Windows.Forms.Label
        Me.waterTempWinterTextBox = New System.Windows.Forms.TextBox
        Me.waterTempSummerTextBox = New System.Windows.Forms.TextBox
        Me.inletAndWaterTemperatureSummerLabel = New System.Windows.Forms.Label
        Me.inletAndWaterTemperatureSummerUnitLabel = New System.Windows.Forms.Label
        Me.inletAndWaterTemperatureWinterLabel = New System.Windows.Forms.Label
        Me.coefForEquivLengthGroupBox = New System.Windows.Forms.GroupBox
        Me.coefForEquivLengthTextBox = New System.Windows.Forms.TextBox
        Me.floorSettingsTabPage = New System.Windows.Forms.TabPage
        Me.targetFloorGroupBox = New System.Windows.Forms.GroupBox
        Me.deselectAllButton = New System.Windows.Forms.Button
        Me.selectAllFloorButton = New System.Windows.Forms.Button
        Me.floorListView = New System.Windows.Forms.ListView
        Me.floorHeightColumnHeader = New System.Windows.Forms.ColumnHeader
        floorNameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.mainTabControl.SuspendLayout()
        Me.basicSettingsTabPage.SuspendLayout()
        Me.minRoomDimensionsGroupBox.SuspendLayout()
        Me.bottomFloorGroupBox.SuspendLayout()
        Me.exceptBottomFloorGroupBox.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.canvasSizeGroupBox.SuspendLayout()
        CType(Me.blockSizeNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.antiFreezeSolution.SuspendLayout()
        Me.outsideAirConditionsGroupBox.SuspendLayout()
        Me.waterAndFlowGroupBox.SuspendLayout()
        Me.inletAndWaterTemperatureGroupBox.SuspendLayout()
        Me.coefForEquivLengthGroupBox.SuspendLayout()
        Me.floorSettingsTabPage.SuspendLayout()
        Me.targetFloorGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'floorNameColumnHeader
        '
        floorNameColumnHeader.Text = "Floor Name"
        floorNameColumnHeader.Width = 269
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(330, 403)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(71, 23)
        Me.okButton.TabIndex = 0
        Me.okButton.Tag = "11520"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(407, 403)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(71, 23)
        Me.cancel_Button.TabIndex = 1
        Me.cancel_Button.Tag = "11521"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'mainTabControl
        '
        Me.mainTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mainTabControl.Controls.Add(Me.basicSettingsTabPage)
        Me.mainTabControl.Controls.Add(Me.floorSettingsTabPage)
        Me.mainTabControl.Location = New System.Drawing.Point(7, 7)
        Me.mainTabControl.Name = "mainTabControl"
        Me.mainTabControl.SelectedIndex = 0
        Me.mainTabControl.Size = New System.Drawing.Size(471, 390)
        Me.mainTabControl.TabIndex = 0
        '
        'basicSettingsTabPage
        '
        Me.basicSettingsTabPage.Controls.Add(Me.minRoomDimensionsGroupBox)
        Me.basicSettingsTabPage.Controls.Add(Me.GroupBox2)
        Me.basicSettingsTabPage.Controls.Add(Me.canvasSizeGroupBox)
        Me.basicSettingsTabPage.Controls.Add(Me.systemNameTextBox)
        Me.basicSettingsTabPage.Controls.Add(Me.systemNameLabel)
        Me.basicSettingsTabPage.Controls.Add(Me.antiFreezeSolution)
        Me.basicSettingsTabPage.Controls.Add(Me.outsideAirConditionsGroupBox)
        Me.basicSettingsTabPage.Controls.Add(Me.waterAndFlowGroupBox)
        Me.basicSettingsTabPage.Controls.Add(Me.inletAndWaterTemperatureGroupBox)
        Me.basicSettingsTabPage.Controls.Add(Me.coefForEquivLengthGroupBox)
        Me.basicSettingsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.basicSettingsTabPage.Name = "basicSettingsTabPage"
        Me.basicSettingsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.basicSettingsTabPage.Size = New System.Drawing.Size(463, 364)
        Me.basicSettingsTabPage.TabIndex = 0
        Me.basicSettingsTabPage.Text = "Basic Settings"
        Me.basicSettingsTabPage.UseVisualStyleBackColor = True
        '
        'minRoomDimensionsGroupBox
        '
        Me.minRoomDimensionsGroupBox.Controls.Add(Me.bottomFloorGroupBox)
        Me.minRoomDimensionsGroupBox.Controls.Add(Me.exceptBottomFloorGroupBox)
        Me.minRoomDimensionsGroupBox.Location = New System.Drawing.Point(6, 230)
        Me.minRoomDimensionsGroupBox.Name = "minRoomDimensionsGroupBox"
        Me.minRoomDimensionsGroupBox.Size = New System.Drawing.Size(308, 128)
        Me.minRoomDimensionsGroupBox.TabIndex = 18
        Me.minRoomDimensionsGroupBox.TabStop = False
        Me.minRoomDimensionsGroupBox.Tag = "11625"
        Me.minRoomDimensionsGroupBox.Text = "&Minimum Room Dimensions"
        '
        'bottomFloorGroupBox
        '
        Me.bottomFloorGroupBox.Controls.Add(Me.bottomRoomDimensionHeightTextBox)
        Me.bottomFloorGroupBox.Controls.Add(Me.bottomRoomDimensionWidthTextBox)
        Me.bottomFloorGroupBox.Controls.Add(Me.bottomRoomDimensionLengthTextBox)
        Me.bottomFloorGroupBox.Controls.Add(Me.Label3)
        Me.bottomFloorGroupBox.Controls.Add(Me.Label4)
        Me.bottomFloorGroupBox.Controls.Add(Me.Label5)
        Me.bottomFloorGroupBox.Controls.Add(Me.Label6)
        Me.bottomFloorGroupBox.Controls.Add(Me.Label7)
        Me.bottomFloorGroupBox.Controls.Add(Me.Label8)
        Me.bottomFloorGroupBox.Location = New System.Drawing.Point(7, 73)
        Me.bottomFloorGroupBox.Margin = New System.Windows.Forms.Padding(4)
        Me.bottomFloorGroupBox.Name = "bottomFloorGroupBox"
        Me.bottomFloorGroupBox.Padding = New System.Windows.Forms.Padding(4)
        Me.bottomFloorGroupBox.Size = New System.Drawing.Size(292, 46)
        Me.bottomFloorGroupBox.TabIndex = 12
        Me.bottomFloorGroupBox.TabStop = False
        Me.bottomFloorGroupBox.Tag = "11630"
        Me.bottomFloorGroupBox.Text = "Bottom Floor"
        '
        'bottomRoomDimensionHeightTextBox
        '
        Me.bottomRoomDimensionHeightTextBox.Location = New System.Drawing.Point(233, 19)
        Me.bottomRoomDimensionHeightTextBox.MaxLength = 5
        Me.bottomRoomDimensionHeightTextBox.Name = "bottomRoomDimensionHeightTextBox"
        Me.bottomRoomDimensionHeightTextBox.Size = New System.Drawing.Size(35, 19)
        Me.bottomRoomDimensionHeightTextBox.TabIndex = 7
        Me.bottomRoomDimensionHeightTextBox.Text = "00.0"
        Me.bottomRoomDimensionHeightTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'bottomRoomDimensionWidthTextBox
        '
        Me.bottomRoomDimensionWidthTextBox.Location = New System.Drawing.Point(137, 19)
        Me.bottomRoomDimensionWidthTextBox.MaxLength = 5
        Me.bottomRoomDimensionWidthTextBox.Name = "bottomRoomDimensionWidthTextBox"
        Me.bottomRoomDimensionWidthTextBox.Size = New System.Drawing.Size(35, 19)
        Me.bottomRoomDimensionWidthTextBox.TabIndex = 4
        Me.bottomRoomDimensionWidthTextBox.Text = "00.0"
        Me.bottomRoomDimensionWidthTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'bottomRoomDimensionLengthTextBox
        '
        Me.bottomRoomDimensionLengthTextBox.Location = New System.Drawing.Point(48, 19)
        Me.bottomRoomDimensionLengthTextBox.MaxLength = 5
        Me.bottomRoomDimensionLengthTextBox.Name = "bottomRoomDimensionLengthTextBox"
        Me.bottomRoomDimensionLengthTextBox.Size = New System.Drawing.Size(35, 19)
        Me.bottomRoomDimensionLengthTextBox.TabIndex = 1
        Me.bottomRoomDimensionLengthTextBox.Text = "00.0"
        Me.bottomRoomDimensionLengthTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(172, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 12)
        Me.Label3.TabIndex = 5
        Me.Label3.Tag = "11668"
        Me.Label3.Text = "m"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(268, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 12)
        Me.Label4.TabIndex = 8
        Me.Label4.Tag = "11668"
        Me.Label4.Text = "m"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(41, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Tag = "11669"
        Me.Label5.Text = "Length:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(82, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(14, 12)
        Me.Label6.TabIndex = 2
        Me.Label6.Tag = "11668"
        Me.Label6.Text = "m"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(101, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 12)
        Me.Label7.TabIndex = 3
        Me.Label7.Tag = "11670"
        Me.Label7.Text = "Width:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(192, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 12)
        Me.Label8.TabIndex = 6
        Me.Label8.Tag = "11671"
        Me.Label8.Text = "Height:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'exceptBottomFloorGroupBox
        '
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.roomDimensionHeightTextBox)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.roomDimensionWidthTextBox)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.roomDimensionLengthTextBox)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.minimumRoomDimensionsWidthUnitLabel)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.minimumRoomDimensionsHighUnitLabel)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.minimumRoomDimensionsLengthLabel)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.minimumRoomDimensionsLengthUnitLabel)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.minimumRoomDimensionsWidthLabel)
        Me.exceptBottomFloorGroupBox.Controls.Add(Me.minimumRoomDimensionsHighLabel)
        Me.exceptBottomFloorGroupBox.Location = New System.Drawing.Point(9, 19)
        Me.exceptBottomFloorGroupBox.Margin = New System.Windows.Forms.Padding(4)
        Me.exceptBottomFloorGroupBox.Name = "exceptBottomFloorGroupBox"
        Me.exceptBottomFloorGroupBox.Padding = New System.Windows.Forms.Padding(4)
        Me.exceptBottomFloorGroupBox.Size = New System.Drawing.Size(292, 46)
        Me.exceptBottomFloorGroupBox.TabIndex = 8
        Me.exceptBottomFloorGroupBox.TabStop = False
        Me.exceptBottomFloorGroupBox.Tag = "11629"
        Me.exceptBottomFloorGroupBox.Text = "Except Bottom Floor"
        '
        'roomDimensionHeightTextBox
        '
        Me.roomDimensionHeightTextBox.Location = New System.Drawing.Point(231, 19)
        Me.roomDimensionHeightTextBox.MaxLength = 5
        Me.roomDimensionHeightTextBox.Name = "roomDimensionHeightTextBox"
        Me.roomDimensionHeightTextBox.Size = New System.Drawing.Size(35, 19)
        Me.roomDimensionHeightTextBox.TabIndex = 7
        Me.roomDimensionHeightTextBox.Text = "00.0"
        Me.roomDimensionHeightTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'roomDimensionWidthTextBox
        '
        Me.roomDimensionWidthTextBox.Location = New System.Drawing.Point(135, 19)
        Me.roomDimensionWidthTextBox.MaxLength = 5
        Me.roomDimensionWidthTextBox.Name = "roomDimensionWidthTextBox"
        Me.roomDimensionWidthTextBox.Size = New System.Drawing.Size(35, 19)
        Me.roomDimensionWidthTextBox.TabIndex = 4
        Me.roomDimensionWidthTextBox.Text = "00.0"
        Me.roomDimensionWidthTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'roomDimensionLengthTextBox
        '
        Me.roomDimensionLengthTextBox.Location = New System.Drawing.Point(46, 19)
        Me.roomDimensionLengthTextBox.MaxLength = 5
        Me.roomDimensionLengthTextBox.Name = "roomDimensionLengthTextBox"
        Me.roomDimensionLengthTextBox.Size = New System.Drawing.Size(35, 19)
        Me.roomDimensionLengthTextBox.TabIndex = 1
        Me.roomDimensionLengthTextBox.Text = "00.0"
        Me.roomDimensionLengthTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'minimumRoomDimensionsWidthUnitLabel
        '
        Me.minimumRoomDimensionsWidthUnitLabel.AutoSize = True
        Me.minimumRoomDimensionsWidthUnitLabel.Location = New System.Drawing.Point(170, 22)
        Me.minimumRoomDimensionsWidthUnitLabel.Name = "minimumRoomDimensionsWidthUnitLabel"
        Me.minimumRoomDimensionsWidthUnitLabel.Size = New System.Drawing.Size(14, 12)
        Me.minimumRoomDimensionsWidthUnitLabel.TabIndex = 5
        Me.minimumRoomDimensionsWidthUnitLabel.Tag = "11668"
        Me.minimumRoomDimensionsWidthUnitLabel.Text = "m"
        '
        'minimumRoomDimensionsHighUnitLabel
        '
        Me.minimumRoomDimensionsHighUnitLabel.AutoSize = True
        Me.minimumRoomDimensionsHighUnitLabel.Location = New System.Drawing.Point(266, 22)
        Me.minimumRoomDimensionsHighUnitLabel.Name = "minimumRoomDimensionsHighUnitLabel"
        Me.minimumRoomDimensionsHighUnitLabel.Size = New System.Drawing.Size(14, 12)
        Me.minimumRoomDimensionsHighUnitLabel.TabIndex = 8
        Me.minimumRoomDimensionsHighUnitLabel.Tag = "11668"
        Me.minimumRoomDimensionsHighUnitLabel.Text = "m"
        '
        'minimumRoomDimensionsLengthLabel
        '
        Me.minimumRoomDimensionsLengthLabel.Location = New System.Drawing.Point(4, 22)
        Me.minimumRoomDimensionsLengthLabel.Name = "minimumRoomDimensionsLengthLabel"
        Me.minimumRoomDimensionsLengthLabel.Size = New System.Drawing.Size(41, 12)
        Me.minimumRoomDimensionsLengthLabel.TabIndex = 0
        Me.minimumRoomDimensionsLengthLabel.Tag = "11669"
        Me.minimumRoomDimensionsLengthLabel.Text = "Length:"
        Me.minimumRoomDimensionsLengthLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'minimumRoomDimensionsLengthUnitLabel
        '
        Me.minimumRoomDimensionsLengthUnitLabel.AutoSize = True
        Me.minimumRoomDimensionsLengthUnitLabel.Location = New System.Drawing.Point(81, 22)
        Me.minimumRoomDimensionsLengthUnitLabel.Name = "minimumRoomDimensionsLengthUnitLabel"
        Me.minimumRoomDimensionsLengthUnitLabel.Size = New System.Drawing.Size(14, 12)
        Me.minimumRoomDimensionsLengthUnitLabel.TabIndex = 2
        Me.minimumRoomDimensionsLengthUnitLabel.Tag = "11668"
        Me.minimumRoomDimensionsLengthUnitLabel.Text = "m"
        '
        'minimumRoomDimensionsWidthLabel
        '
        Me.minimumRoomDimensionsWidthLabel.Location = New System.Drawing.Point(99, 22)
        Me.minimumRoomDimensionsWidthLabel.Name = "minimumRoomDimensionsWidthLabel"
        Me.minimumRoomDimensionsWidthLabel.Size = New System.Drawing.Size(35, 12)
        Me.minimumRoomDimensionsWidthLabel.TabIndex = 3
        Me.minimumRoomDimensionsWidthLabel.Tag = "11670"
        Me.minimumRoomDimensionsWidthLabel.Text = "Width:"
        Me.minimumRoomDimensionsWidthLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'minimumRoomDimensionsHighLabel
        '
        Me.minimumRoomDimensionsHighLabel.Location = New System.Drawing.Point(190, 22)
        Me.minimumRoomDimensionsHighLabel.Name = "minimumRoomDimensionsHighLabel"
        Me.minimumRoomDimensionsHighLabel.Size = New System.Drawing.Size(40, 12)
        Me.minimumRoomDimensionsHighLabel.TabIndex = 6
        Me.minimumRoomDimensionsHighLabel.Tag = "11671"
        Me.minimumRoomDimensionsHighLabel.Text = "Height:"
        Me.minimumRoomDimensionsHighLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.elevationTextBox)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(157, 124)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(287, 45)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "11622"
        Me.GroupBox2.Text = "&Elev. Difference Indoor and Outdoor Units"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Red
        Me.Label9.Location = New System.Drawing.Point(104, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(166, 12)
        Me.Label9.TabIndex = 2
        Me.Label9.Tag = ""
        Me.Label9.Text = "負の値：室外機より室内機が高い"
        '
        'elevationTextBox
        '
        Me.elevationTextBox.Location = New System.Drawing.Point(12, 15)
        Me.elevationTextBox.MaxLength = 6
        Me.elevationTextBox.Name = "elevationTextBox"
        Me.elevationTextBox.Size = New System.Drawing.Size(41, 19)
        Me.elevationTextBox.TabIndex = 0
        Me.elevationTextBox.Text = "00.0"
        Me.elevationTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(56, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Tag = "11668"
        Me.Label2.Text = "m"
        '
        'canvasSizeGroupBox
        '
        Me.canvasSizeGroupBox.Controls.Add(Me.Label1)
        Me.canvasSizeGroupBox.Controls.Add(Me.blockSizeNumericUpDown)
        Me.canvasSizeGroupBox.Location = New System.Drawing.Point(322, 230)
        Me.canvasSizeGroupBox.Margin = New System.Windows.Forms.Padding(4)
        Me.canvasSizeGroupBox.Name = "canvasSizeGroupBox"
        Me.canvasSizeGroupBox.Padding = New System.Windows.Forms.Padding(4)
        Me.canvasSizeGroupBox.Size = New System.Drawing.Size(122, 46)
        Me.canvasSizeGroupBox.TabIndex = 19
        Me.canvasSizeGroupBox.TabStop = False
        Me.canvasSizeGroupBox.Tag = "11628"
        Me.canvasSizeGroupBox.Text = "Canvas Size"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(53, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Tag = "11673"
        Me.Label1.Text = "Block"
        '
        'blockSizeNumericUpDown
        '
        Me.blockSizeNumericUpDown.Location = New System.Drawing.Point(12, 18)
        Me.blockSizeNumericUpDown.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.blockSizeNumericUpDown.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.blockSizeNumericUpDown.Name = "blockSizeNumericUpDown"
        Me.blockSizeNumericUpDown.Size = New System.Drawing.Size(35, 19)
        Me.blockSizeNumericUpDown.TabIndex = 0
        Me.blockSizeNumericUpDown.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'systemNameTextBox
        '
        Me.systemNameTextBox.Location = New System.Drawing.Point(92, 8)
        Me.systemNameTextBox.MaxLength = 20
        Me.systemNameTextBox.Name = "systemNameTextBox"
        Me.systemNameTextBox.Size = New System.Drawing.Size(237, 19)
        Me.systemNameTextBox.TabIndex = 11
        '
        'systemNameLabel
        '
        Me.systemNameLabel.Location = New System.Drawing.Point(9, 11)
        Me.systemNameLabel.Name = "systemNameLabel"
        Me.systemNameLabel.Size = New System.Drawing.Size(78, 12)
        Me.systemNameLabel.TabIndex = 10
        Me.systemNameLabel.Tag = "11660"
        Me.systemNameLabel.Text = "System Name:"
        Me.systemNameLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'antiFreezeSolution
        '
        Me.antiFreezeSolution.Controls.Add(Me.antiFreezeSolutionTextBox)
        Me.antiFreezeSolution.Controls.Add(Me.antiFreezeSolutionUnitLabel)
        Me.antiFreezeSolution.Location = New System.Drawing.Point(6, 177)
        Me.antiFreezeSolution.Margin = New System.Windows.Forms.Padding(4)
        Me.antiFreezeSolution.Name = "antiFreezeSolution"
        Me.antiFreezeSolution.Padding = New System.Windows.Forms.Padding(4)
        Me.antiFreezeSolution.Size = New System.Drawing.Size(205, 46)
        Me.antiFreezeSolution.TabIndex = 16
        Me.antiFreezeSolution.TabStop = False
        Me.antiFreezeSolution.Tag = "11624"
        Me.antiFreezeSolution.Text = "&Anti-freeze Solution"
        '
        'antiFreezeSolutionTextBox
        '
        Me.antiFreezeSolutionTextBox.Location = New System.Drawing.Point(12, 17)
        Me.antiFreezeSolutionTextBox.MaxLength = 6
        Me.antiFreezeSolutionTextBox.Name = "antiFreezeSolutionTextBox"
        Me.antiFreezeSolutionTextBox.Size = New System.Drawing.Size(41, 19)
        Me.antiFreezeSolutionTextBox.TabIndex = 0
        Me.antiFreezeSolutionTextBox.Text = "00.0"
        Me.antiFreezeSolutionTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'antiFreezeSolutionUnitLabel
        '
        Me.antiFreezeSolutionUnitLabel.AutoSize = True
        Me.antiFreezeSolutionUnitLabel.Location = New System.Drawing.Point(56, 20)
        Me.antiFreezeSolutionUnitLabel.Name = "antiFreezeSolutionUnitLabel"
        Me.antiFreezeSolutionUnitLabel.Size = New System.Drawing.Size(11, 12)
        Me.antiFreezeSolutionUnitLabel.TabIndex = 1
        Me.antiFreezeSolutionUnitLabel.Tag = "11667"
        Me.antiFreezeSolutionUnitLabel.Text = "%"
        '
        'outsideAirConditionsGroupBox
        '
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsWinterRHLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsWinterWBLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsSummerWBLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsWinterDBLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.rhWinterTextBox)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.rhSummerTextBox)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.wbWinterTextBox)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.wbSummerTextBox)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.dbWinterTextBox)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.dbSummerTextBox)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.dbLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.wbLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.rhLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsSummerLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsSummerDBUnitLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsSummerRHLabel)
        Me.outsideAirConditionsGroupBox.Controls.Add(Me.outsideAirConditioonsWinterLabel)
        Me.outsideAirConditionsGroupBox.Location = New System.Drawing.Point(6, 34)
        Me.outsideAirConditionsGroupBox.Name = "outsideAirConditionsGroupBox"
        Me.outsideAirConditionsGroupBox.Size = New System.Drawing.Size(265, 83)
        Me.outsideAirConditionsGroupBox.TabIndex = 12
        Me.outsideAirConditionsGroupBox.TabStop = False
        Me.outsideAirConditionsGroupBox.Tag = "11620"
        Me.outsideAirConditionsGroupBox.Text = "&Outside Air Conditions"
        '
        'outsideAirConditioonsWinterRHLabel
        '
        Me.outsideAirConditioonsWinterRHLabel.AutoSize = True
        Me.outsideAirConditioonsWinterRHLabel.Location = New System.Drawing.Point(211, 56)
        Me.outsideAirConditioonsWinterRHLabel.Name = "outsideAirConditioonsWinterRHLabel"
        Me.outsideAirConditioonsWinterRHLabel.Size = New System.Drawing.Size(11, 12)
        Me.outsideAirConditioonsWinterRHLabel.TabIndex = 16
        Me.outsideAirConditioonsWinterRHLabel.Tag = "11667"
        Me.outsideAirConditioonsWinterRHLabel.Text = "%"
        '
        'outsideAirConditioonsWinterWBLabel
        '
        Me.outsideAirConditioonsWinterWBLabel.AutoSize = True
        Me.outsideAirConditioonsWinterWBLabel.Location = New System.Drawing.Point(146, 57)
        Me.outsideAirConditioonsWinterWBLabel.Name = "outsideAirConditioonsWinterWBLabel"
        Me.outsideAirConditioonsWinterWBLabel.Size = New System.Drawing.Size(23, 12)
        Me.outsideAirConditioonsWinterWBLabel.TabIndex = 14
        Me.outsideAirConditioonsWinterWBLabel.Tag = "11666"
        Me.outsideAirConditioonsWinterWBLabel.Text = "xxx"
        '
        'outsideAirConditioonsSummerWBLabel
        '
        Me.outsideAirConditioonsSummerWBLabel.AutoSize = True
        Me.outsideAirConditioonsSummerWBLabel.Location = New System.Drawing.Point(146, 31)
        Me.outsideAirConditioonsSummerWBLabel.Name = "outsideAirConditioonsSummerWBLabel"
        Me.outsideAirConditioonsSummerWBLabel.Size = New System.Drawing.Size(23, 12)
        Me.outsideAirConditioonsSummerWBLabel.TabIndex = 11
        Me.outsideAirConditioonsSummerWBLabel.Tag = "11666"
        Me.outsideAirConditioonsSummerWBLabel.Text = "xxx"
        '
        'outsideAirConditioonsWinterDBLabel
        '
        Me.outsideAirConditioonsWinterDBLabel.AutoSize = True
        Me.outsideAirConditioonsWinterDBLabel.Location = New System.Drawing.Point(86, 57)
        Me.outsideAirConditioonsWinterDBLabel.Name = "outsideAirConditioonsWinterDBLabel"
        Me.outsideAirConditioonsWinterDBLabel.Size = New System.Drawing.Size(23, 12)
        Me.outsideAirConditioonsWinterDBLabel.TabIndex = 9
        Me.outsideAirConditioonsWinterDBLabel.Tag = "11666"
        Me.outsideAirConditioonsWinterDBLabel.Text = "xxx"
        '
        'rhWinterTextBox
        '
        Me.rhWinterTextBox.Location = New System.Drawing.Point(175, 54)
        Me.rhWinterTextBox.MaxLength = 4
        Me.rhWinterTextBox.Name = "rhWinterTextBox"
        Me.rhWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.rhWinterTextBox.TabIndex = 15
        Me.rhWinterTextBox.Text = "00.0"
        Me.rhWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rhSummerTextBox
        '
        Me.rhSummerTextBox.Location = New System.Drawing.Point(175, 29)
        Me.rhSummerTextBox.MaxLength = 4
        Me.rhSummerTextBox.Name = "rhSummerTextBox"
        Me.rhSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.rhSummerTextBox.TabIndex = 12
        Me.rhSummerTextBox.Text = "00.0"
        Me.rhSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'wbWinterTextBox
        '
        Me.wbWinterTextBox.Location = New System.Drawing.Point(115, 54)
        Me.wbWinterTextBox.MaxLength = 5
        Me.wbWinterTextBox.Name = "wbWinterTextBox"
        Me.wbWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.wbWinterTextBox.TabIndex = 10
        Me.wbWinterTextBox.Text = "00.0"
        Me.wbWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'wbSummerTextBox
        '
        Me.wbSummerTextBox.Location = New System.Drawing.Point(115, 29)
        Me.wbSummerTextBox.MaxLength = 5
        Me.wbSummerTextBox.Name = "wbSummerTextBox"
        Me.wbSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.wbSummerTextBox.TabIndex = 8
        Me.wbSummerTextBox.Text = "00.0"
        Me.wbSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dbWinterTextBox
        '
        Me.dbWinterTextBox.Location = New System.Drawing.Point(55, 54)
        Me.dbWinterTextBox.MaxLength = 5
        Me.dbWinterTextBox.Name = "dbWinterTextBox"
        Me.dbWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.dbWinterTextBox.TabIndex = 6
        Me.dbWinterTextBox.Text = "00.0"
        Me.dbWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dbSummerTextBox
        '
        Me.dbSummerTextBox.Location = New System.Drawing.Point(55, 29)
        Me.dbSummerTextBox.MaxLength = 5
        Me.dbSummerTextBox.Name = "dbSummerTextBox"
        Me.dbSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.dbSummerTextBox.TabIndex = 4
        Me.dbSummerTextBox.Text = "00.0"
        Me.dbSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dbLabel
        '
        Me.dbLabel.AutoSize = True
        Me.dbLabel.Location = New System.Drawing.Point(53, 15)
        Me.dbLabel.Name = "dbLabel"
        Me.dbLabel.Size = New System.Drawing.Size(21, 12)
        Me.dbLabel.TabIndex = 0
        Me.dbLabel.Tag = "11661"
        Me.dbLabel.Text = "DB"
        '
        'wbLabel
        '
        Me.wbLabel.AutoSize = True
        Me.wbLabel.Location = New System.Drawing.Point(113, 15)
        Me.wbLabel.Name = "wbLabel"
        Me.wbLabel.Size = New System.Drawing.Size(22, 12)
        Me.wbLabel.TabIndex = 1
        Me.wbLabel.Tag = "11662"
        Me.wbLabel.Text = "WB"
        '
        'rhLabel
        '
        Me.rhLabel.AutoSize = True
        Me.rhLabel.Location = New System.Drawing.Point(173, 15)
        Me.rhLabel.Name = "rhLabel"
        Me.rhLabel.Size = New System.Drawing.Size(21, 12)
        Me.rhLabel.TabIndex = 2
        Me.rhLabel.Tag = "11663"
        Me.rhLabel.Text = "RH"
        '
        'outsideAirConditioonsSummerLabel
        '
        Me.outsideAirConditioonsSummerLabel.Location = New System.Drawing.Point(5, 32)
        Me.outsideAirConditioonsSummerLabel.Name = "outsideAirConditioonsSummerLabel"
        Me.outsideAirConditioonsSummerLabel.Size = New System.Drawing.Size(50, 12)
        Me.outsideAirConditioonsSummerLabel.TabIndex = 3
        Me.outsideAirConditioonsSummerLabel.Tag = "11664"
        Me.outsideAirConditioonsSummerLabel.Text = "Summer:"
        Me.outsideAirConditioonsSummerLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'outsideAirConditioonsSummerDBUnitLabel
        '
        Me.outsideAirConditioonsSummerDBUnitLabel.AutoSize = True
        Me.outsideAirConditioonsSummerDBUnitLabel.Location = New System.Drawing.Point(86, 31)
        Me.outsideAirConditioonsSummerDBUnitLabel.Name = "outsideAirConditioonsSummerDBUnitLabel"
        Me.outsideAirConditioonsSummerDBUnitLabel.Size = New System.Drawing.Size(23, 12)
        Me.outsideAirConditioonsSummerDBUnitLabel.TabIndex = 7
        Me.outsideAirConditioonsSummerDBUnitLabel.Tag = "11666"
        Me.outsideAirConditioonsSummerDBUnitLabel.Text = "xxx"
        '
        'outsideAirConditioonsSummerRHLabel
        '
        Me.outsideAirConditioonsSummerRHLabel.AutoSize = True
        Me.outsideAirConditioonsSummerRHLabel.Location = New System.Drawing.Point(212, 32)
        Me.outsideAirConditioonsSummerRHLabel.Name = "outsideAirConditioonsSummerRHLabel"
        Me.outsideAirConditioonsSummerRHLabel.Size = New System.Drawing.Size(11, 12)
        Me.outsideAirConditioonsSummerRHLabel.TabIndex = 13
        Me.outsideAirConditioonsSummerRHLabel.Tag = "11667"
        Me.outsideAirConditioonsSummerRHLabel.Text = "%"
        '
        'outsideAirConditioonsWinterLabel
        '
        Me.outsideAirConditioonsWinterLabel.Location = New System.Drawing.Point(5, 56)
        Me.outsideAirConditioonsWinterLabel.Name = "outsideAirConditioonsWinterLabel"
        Me.outsideAirConditioonsWinterLabel.Size = New System.Drawing.Size(50, 13)
        Me.outsideAirConditioonsWinterLabel.TabIndex = 5
        Me.outsideAirConditioonsWinterLabel.Tag = "11665"
        Me.outsideAirConditioonsWinterLabel.Text = "Winter:"
        Me.outsideAirConditioonsWinterLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'waterAndFlowGroupBox
        '
        Me.waterAndFlowGroupBox.Controls.Add(Me.waterAndFlowTextBox)
        Me.waterAndFlowGroupBox.Controls.Add(Me.waterAndFlowUnitLabel)
        Me.waterAndFlowGroupBox.Location = New System.Drawing.Point(219, 177)
        Me.waterAndFlowGroupBox.Margin = New System.Windows.Forms.Padding(4)
        Me.waterAndFlowGroupBox.Name = "waterAndFlowGroupBox"
        Me.waterAndFlowGroupBox.Padding = New System.Windows.Forms.Padding(4)
        Me.waterAndFlowGroupBox.Size = New System.Drawing.Size(225, 46)
        Me.waterAndFlowGroupBox.TabIndex = 17
        Me.waterAndFlowGroupBox.TabStop = False
        Me.waterAndFlowGroupBox.Tag = "11626"
        Me.waterAndFlowGroupBox.Text = "Water &Flow"
        '
        'waterAndFlowTextBox
        '
        Me.waterAndFlowTextBox.Location = New System.Drawing.Point(12, 16)
        Me.waterAndFlowTextBox.MaxLength = 4
        Me.waterAndFlowTextBox.Name = "waterAndFlowTextBox"
        Me.waterAndFlowTextBox.Size = New System.Drawing.Size(38, 19)
        Me.waterAndFlowTextBox.TabIndex = 0
        Me.waterAndFlowTextBox.Text = "00.0"
        Me.waterAndFlowTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'waterAndFlowUnitLabel
        '
        Me.waterAndFlowUnitLabel.AutoSize = True
        Me.waterAndFlowUnitLabel.Location = New System.Drawing.Point(53, 19)
        Me.waterAndFlowUnitLabel.Name = "waterAndFlowUnitLabel"
        Me.waterAndFlowUnitLabel.Size = New System.Drawing.Size(35, 12)
        Me.waterAndFlowUnitLabel.TabIndex = 1
        Me.waterAndFlowUnitLabel.Tag = "11672"
        Me.waterAndFlowUnitLabel.Text = "L/min"
        '
        'inletAndWaterTemperatureGroupBox
        '
        Me.inletAndWaterTemperatureGroupBox.Controls.Add(Me.inletAndWaterTemperatureWinterUnitLabel)
        Me.inletAndWaterTemperatureGroupBox.Controls.Add(Me.waterTempWinterTextBox)
        Me.inletAndWaterTemperatureGroupBox.Controls.Add(Me.waterTempSummerTextBox)
        Me.inletAndWaterTemperatureGroupBox.Controls.Add(Me.inletAndWaterTemperatureSummerLabel)
        Me.inletAndWaterTemperatureGroupBox.Controls.Add(Me.inletAndWaterTemperatureSummerUnitLabel)
        Me.inletAndWaterTemperatureGroupBox.Controls.Add(Me.inletAndWaterTemperatureWinterLabel)
        Me.inletAndWaterTemperatureGroupBox.Location = New System.Drawing.Point(277, 33)
        Me.inletAndWaterTemperatureGroupBox.Name = "inletAndWaterTemperatureGroupBox"
        Me.inletAndWaterTemperatureGroupBox.Size = New System.Drawing.Size(167, 84)
        Me.inletAndWaterTemperatureGroupBox.TabIndex = 13
        Me.inletAndWaterTemperatureGroupBox.TabStop = False
        Me.inletAndWaterTemperatureGroupBox.Tag = "11621"
        Me.inletAndWaterTemperatureGroupBox.Text = "Inlet &Water Temperature"
        '
        'inletAndWaterTemperatureWinterUnitLabel
        '
        Me.inletAndWaterTemperatureWinterUnitLabel.AutoSize = True
        Me.inletAndWaterTemperatureWinterUnitLabel.Location = New System.Drawing.Point(100, 57)
        Me.inletAndWaterTemperatureWinterUnitLabel.Name = "inletAndWaterTemperatureWinterUnitLabel"
        Me.inletAndWaterTemperatureWinterUnitLabel.Size = New System.Drawing.Size(23, 12)
        Me.inletAndWaterTemperatureWinterUnitLabel.TabIndex = 5
        Me.inletAndWaterTemperatureWinterUnitLabel.Tag = "11666"
        Me.inletAndWaterTemperatureWinterUnitLabel.Text = "xxx"
        '
        'waterTempWinterTextBox
        '
        Me.waterTempWinterTextBox.Location = New System.Drawing.Point(63, 54)
        Me.waterTempWinterTextBox.MaxLength = 3
        Me.waterTempWinterTextBox.Name = "waterTempWinterTextBox"
        Me.waterTempWinterTextBox.Size = New System.Drawing.Size(31, 19)
        Me.waterTempWinterTextBox.TabIndex = 4
        Me.waterTempWinterTextBox.Text = "00.0"
        Me.waterTempWinterTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'waterTempSummerTextBox
        '
        Me.waterTempSummerTextBox.Location = New System.Drawing.Point(63, 29)
        Me.waterTempSummerTextBox.MaxLength = 3
        Me.waterTempSummerTextBox.Name = "waterTempSummerTextBox"
        Me.waterTempSummerTextBox.Size = New System.Drawing.Size(31, 19)
        Me.waterTempSummerTextBox.TabIndex = 1
        Me.waterTempSummerTextBox.Text = "00.0"
        Me.waterTempSummerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'inletAndWaterTemperatureSummerLabel
        '
        Me.inletAndWaterTemperatureSummerLabel.Location = New System.Drawing.Point(6, 32)
        Me.inletAndWaterTemperatureSummerLabel.Name = "inletAndWaterTemperatureSummerLabel"
        Me.inletAndWaterTemperatureSummerLabel.Size = New System.Drawing.Size(53, 13)
        Me.inletAndWaterTemperatureSummerLabel.TabIndex = 0
        Me.inletAndWaterTemperatureSummerLabel.Tag = "11664"
        Me.inletAndWaterTemperatureSummerLabel.Text = "Summer:"
        Me.inletAndWaterTemperatureSummerLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'inletAndWaterTemperatureSummerUnitLabel
        '
        Me.inletAndWaterTemperatureSummerUnitLabel.AutoSize = True
        Me.inletAndWaterTemperatureSummerUnitLabel.Location = New System.Drawing.Point(100, 32)
        Me.inletAndWaterTemperatureSummerUnitLabel.Name = "inletAndWaterTemperatureSummerUnitLabel"
        Me.inletAndWaterTemperatureSummerUnitLabel.Size = New System.Drawing.Size(23, 12)
        Me.inletAndWaterTemperatureSummerUnitLabel.TabIndex = 2
        Me.inletAndWaterTemperatureSummerUnitLabel.Tag = "11666"
        Me.inletAndWaterTemperatureSummerUnitLabel.Text = "xxx"
        '
        'inletAndWaterTemperatureWinterLabel
        '
        Me.inletAndWaterTemperatureWinterLabel.Location = New System.Drawing.Point(6, 57)
        Me.inletAndWaterTemperatureWinterLabel.Name = "inletAndWaterTemperatureWinterLabel"
        Me.inletAndWaterTemperatureWinterLabel.Size = New System.Drawing.Size(53, 13)
        Me.inletAndWaterTemperatureWinterLabel.TabIndex = 3
        Me.inletAndWaterTemperatureWinterLabel.Tag = "11665"
        Me.inletAndWaterTemperatureWinterLabel.Text = "Winter:"
        Me.inletAndWaterTemperatureWinterLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'coefForEquivLengthGroupBox
        '
        Me.coefForEquivLengthGroupBox.Controls.Add(Me.coefForEquivLengthTextBox)
        Me.coefForEquivLengthGroupBox.Location = New System.Drawing.Point(6, 124)
        Me.coefForEquivLengthGroupBox.Margin = New System.Windows.Forms.Padding(4)
        Me.coefForEquivLengthGroupBox.Name = "coefForEquivLengthGroupBox"
        Me.coefForEquivLengthGroupBox.Padding = New System.Windows.Forms.Padding(4)
        Me.coefForEquivLengthGroupBox.Size = New System.Drawing.Size(143, 45)
        Me.coefForEquivLengthGroupBox.TabIndex = 14
        Me.coefForEquivLengthGroupBox.TabStop = False
        Me.coefForEquivLengthGroupBox.Tag = "11623"
        Me.coefForEquivLengthGroupBox.Text = "Coef, for Equiv, Length"
        '
        'coefForEquivLengthTextBox
        '
        Me.coefForEquivLengthTextBox.Location = New System.Drawing.Point(12, 15)
        Me.coefForEquivLengthTextBox.MaxLength = 3
        Me.coefForEquivLengthTextBox.Name = "coefForEquivLengthTextBox"
        Me.coefForEquivLengthTextBox.Size = New System.Drawing.Size(31, 19)
        Me.coefForEquivLengthTextBox.TabIndex = 0
        Me.coefForEquivLengthTextBox.Text = "00.0"
        Me.coefForEquivLengthTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'floorSettingsTabPage
        '
        Me.floorSettingsTabPage.Controls.Add(Me.targetFloorGroupBox)
        Me.floorSettingsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.floorSettingsTabPage.Name = "floorSettingsTabPage"
        Me.floorSettingsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.floorSettingsTabPage.Size = New System.Drawing.Size(463, 364)
        Me.floorSettingsTabPage.TabIndex = 1
        Me.floorSettingsTabPage.Text = "Floor Settings"
        Me.floorSettingsTabPage.UseVisualStyleBackColor = True
        '
        'targetFloorGroupBox
        '
        Me.targetFloorGroupBox.Controls.Add(Me.deselectAllButton)
        Me.targetFloorGroupBox.Controls.Add(Me.selectAllFloorButton)
        Me.targetFloorGroupBox.Controls.Add(Me.floorListView)
        Me.targetFloorGroupBox.Location = New System.Drawing.Point(6, 6)
        Me.targetFloorGroupBox.Name = "targetFloorGroupBox"
        Me.targetFloorGroupBox.Size = New System.Drawing.Size(451, 352)
        Me.targetFloorGroupBox.TabIndex = 0
        Me.targetFloorGroupBox.TabStop = False
        Me.targetFloorGroupBox.Text = "Target Floor"
        '
        'deselectAllButton
        '
        Me.deselectAllButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.deselectAllButton.Location = New System.Drawing.Point(141, 321)
        Me.deselectAllButton.Name = "deselectAllButton"
        Me.deselectAllButton.Size = New System.Drawing.Size(126, 23)
        Me.deselectAllButton.TabIndex = 2
        Me.deselectAllButton.Tag = "11164"
        Me.deselectAllButton.Text = "All &Deselect"
        Me.deselectAllButton.UseVisualStyleBackColor = True
        '
        'selectAllFloorButton
        '
        Me.selectAllFloorButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.selectAllFloorButton.Location = New System.Drawing.Point(9, 321)
        Me.selectAllFloorButton.Name = "selectAllFloorButton"
        Me.selectAllFloorButton.Size = New System.Drawing.Size(126, 23)
        Me.selectAllFloorButton.TabIndex = 1
        Me.selectAllFloorButton.Tag = "11163"
        Me.selectAllFloorButton.Text = "Select &All"
        Me.selectAllFloorButton.UseVisualStyleBackColor = True
        '
        'floorListView
        '
        Me.floorListView.CheckBoxes = True
        Me.floorListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {floorNameColumnHeader, Me.floorHeightColumnHeader})
        Me.floorListView.FullRowSelect = True
        Me.floorListView.HideSelection = False
        Me.floorListView.Location = New System.Drawing.Point(9, 21)
        Me.floorListView.Margin = New System.Windows.Forms.Padding(6)
        Me.floorListView.Name = "floorListView"
        Me.floorListView.Size = New System.Drawing.Size(433, 291)
        Me.floorListView.TabIndex = 0
        Me.floorListView.UseCompatibleStateImageBehavior = False
        Me.floorListView.View = System.Windows.Forms.View.Details
        '
        'floorHeightColumnHeader
        '
        Me.floorHeightColumnHeader.Text = "Floor Height[m]"
        Me.floorHeightColumnHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.floorHeightColumnHeader.Width = 160
        '
        'systemPropertyDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(485, 433)
        Me.Controls.Add(Me.mainTabControl)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "systemPropertyDialog"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "11500"
        Me.Text = "System Property"
        Me.mainTabControl.ResumeLayout(False)
        Me.basicSettingsTabPage.ResumeLayout(False)
        Me.basicSettingsTabPage.PerformLayout()
        Me.minRoomDimensionsGroupBox.ResumeLayout(False)
        Me.bottomFloorGroupBox.ResumeLayout(False)
        Me.bottomFloorGroupBox.PerformLayout()
        Me.exceptBottomFloorGroupBox.ResumeLayout(False)
        Me.exceptBottomFloorGroupBox.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.canvasSizeGroupBox.ResumeLayout(False)
        Me.canvasSizeGroupBox.PerformLayout()
        CType(Me.blockSizeNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.antiFreezeSolution.ResumeLayout(False)
        Me.antiFreezeSolution.PerformLayout()
        Me.outsideAirConditionsGroupBox.ResumeLayout(False)
        Me.outsideAirConditionsGroupBox.PerformLayout()
        Me.waterAndFlowGroupBox.ResumeLayout(False)
        Me.waterAndFlowGroupBox.PerformLayout()
        Me.inletAndWaterTemperatureGroupBox.ResumeLayout(False)
        Me.inletAndWaterTemperatureGroupBox.PerformLayout()
        Me.coefForEquivLengthGroupBox.ResumeLayout(False)
        Me.coefForEquivLengthGroupBox.PerformLayout()
        Me.floorSettingsTabPage.ResumeLayout(False)
        Me.targetFloorGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents No As System.Windows.Forms.ColumnHeader
    Friend WithEvents 系統名称 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ページ As System.Windows.Forms.ColumnHeader
    Friend WithEvents システム As System.Windows.Forms.ColumnHeader
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents mainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents basicSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents minRoomDimensionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents bottomFloorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents bottomRoomDimensionHeightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents bottomRoomDimensionWidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents bottomRoomDimensionLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents exceptBottomFloorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents roomDimensionHeightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents roomDimensionWidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents roomDimensionLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents minimumRoomDimensionsWidthUnitLabel As System.Windows.Forms.Label
    Friend WithEvents minimumRoomDimensionsHighUnitLabel As System.Windows.Forms.Label
    Friend WithEvents minimumRoomDimensionsLengthLabel As System.Windows.Forms.Label
    Friend WithEvents minimumRoomDimensionsLengthUnitLabel As System.Windows.Forms.Label
    Friend WithEvents minimumRoomDimensionsWidthLabel As System.Windows.Forms.Label
    Friend WithEvents minimumRoomDimensionsHighLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents elevationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents canvasSizeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents blockSizeNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents systemNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents systemNameLabel As System.Windows.Forms.Label
    Friend WithEvents antiFreezeSolution As System.Windows.Forms.GroupBox
    Friend WithEvents antiFreezeSolutionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents antiFreezeSolutionUnitLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents outsideAirConditioonsWinterRHLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsWinterWBLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsSummerWBLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsWinterDBLabel As System.Windows.Forms.Label
    Friend WithEvents rhWinterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents rhSummerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents wbWinterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents wbSummerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents dbWinterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents dbSummerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents dbLabel As System.Windows.Forms.Label
    Friend WithEvents wbLabel As System.Windows.Forms.Label
    Friend WithEvents rhLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsSummerLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsSummerDBUnitLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsSummerRHLabel As System.Windows.Forms.Label
    Friend WithEvents outsideAirConditioonsWinterLabel As System.Windows.Forms.Label
    Friend WithEvents waterAndFlowGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents waterAndFlowTextBox As System.Windows.Forms.TextBox
    Friend WithEvents waterAndFlowUnitLabel As System.Windows.Forms.Label
    Friend WithEvents inletAndWaterTemperatureGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents inletAndWaterTemperatureWinterUnitLabel As System.Windows.Forms.Label
    Friend WithEvents waterTempWinterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents waterTempSummerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents inletAndWaterTemperatureSummerLabel As System.Windows.Forms.Label
    Friend WithEvents inletAndWaterTemperatureSummerUnitLabel As System.Windows.Forms.Label
    Friend WithEvents inletAndWaterTemperatureWinterLabel As System.Windows.Forms.Label
    Friend WithEvents coefForEquivLengthGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents coefForEquivLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents floorSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents targetFloorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents floorListView As System.Windows.Forms.ListView
    Friend WithEvents floorHeightColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents selectAllFloorButton As System.Windows.Forms.Button
    Friend WithEvents deselectAllButton As System.Windows.Forms.Button
End Class
End Namespace
