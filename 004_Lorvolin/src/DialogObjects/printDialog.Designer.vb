Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class printDialog
    Inherits System.Windows.Forms.Form

    'フォームが Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(printDialog))
        Me.sendToGroupBox = New System.Windows.Forms.GroupBox()
        Me.sendToTextBox = New System.Windows.Forms.TextBox()
        Me.companyNameGroupBox = New System.Windows.Forms.GroupBox()
        Me.companyNameTextBox = New System.Windows.Forms.TextBox()
        Me.systemDateGroupBox = New System.Windows.Forms.GroupBox()
        Me.dateClassComboBox = New System.Windows.Forms.ComboBox()
        Me.dateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.printItemsGroupBox = New System.Windows.Forms.GroupBox()
        Me.selectRefSystemPrintItemButton = New System.Windows.Forms.Button()
        Me.printItemTreeView = New System.Windows.Forms.TreeView()
        Me.editOfSystemChartPrintItemButton = New System.Windows.Forms.Button()
        Me.printItemInitializeButton = New System.Windows.Forms.Button()
        Me.selectAllPrintItemButton = New System.Windows.Forms.Button()
        Me.pdfOutputButton = New System.Windows.Forms.Button()
        Me.printPreviewButton = New System.Windows.Forms.Button()
        Me.printButton = New System.Windows.Forms.Button()
        Me.printItemListView = New System.Windows.Forms.ListView()
        Me.systemChartPrintItemGroupBox = New System.Windows.Forms.GroupBox()
        Me.systemDiagramPrintItemListView = New System.Windows.Forms.ListView()
        Me.useThePrinterGroupBox = New System.Windows.Forms.GroupBox()
        Me.monochromeRadioButton = New System.Windows.Forms.RadioButton()
        Me.colorRadioButton = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.paperSizeComboBox = New System.Windows.Forms.ComboBox()
        Me.printerLabel = New System.Windows.Forms.Label()
        Me.printerComboBox = New System.Windows.Forms.ComboBox()
        Me.printerSettingsButton = New System.Windows.Forms.Button()
        Me.closeButton = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.marginBottomTextBox = New System.Windows.Forms.TextBox()
        Me.marginRightTextBox = New System.Windows.Forms.TextBox()
        Me.marginLeftTextBox = New System.Windows.Forms.TextBox()
        Me.marginTopTextBox = New System.Windows.Forms.TextBox()
        Me.printerGroupBox = New System.Windows.Forms.GroupBox()
        Me.propertyButton = New System.Windows.Forms.Button()
        Me.printerNameLabel = New System.Windows.Forms.Label()
        Me.printItemImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.qualityComboBox = New System.Windows.Forms.ComboBox()
        Me.SystemDiaglamPrintSettingGroupBox = New System.Windows.Forms.GroupBox()
        Me.PowerInformationLabel = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.PowerInformationHideRadioButton = New System.Windows.Forms.RadioButton()
        Me.PowerInformationShowRadioButton = New System.Windows.Forms.RadioButton()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.TerminalConnectionHideRadioButton = New System.Windows.Forms.RadioButton()
        Me.TerminalConnectionShowRadioButton = New System.Windows.Forms.RadioButton()
        Me.TerminalConnectionLabel = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.BranchModelRadioButton = New System.Windows.Forms.RadioButton()
        Me.BranchHideRadioButton = New System.Windows.Forms.RadioButton()
        Me.BranchCodeRadioButton = New System.Windows.Forms.RadioButton()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BalanceHideRadioButton = New System.Windows.Forms.RadioButton()
        Me.BalanceShowRadioButton = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PipeInformmationSizeRadioButton = New System.Windows.Forms.RadioButton()
        Me.PipeInformmationHideRadioButton = New System.Windows.Forms.RadioButton()
        Me.PipeInformmationCodeRadioButton = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PipeLengthHideRadioButton = New System.Windows.Forms.RadioButton()
        Me.PipeLengthShowRadioButton = New System.Windows.Forms.RadioButton()
        Me.BranchLabel = New System.Windows.Forms.Label()
        Me.BalancePipeLabel = New System.Windows.Forms.Label()
        Me.PipeInformaitonLabel = New System.Windows.Forms.Label()
        Me.PipeLengthLabel = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.backGroundImageNotPrintCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me._captureAllFloorRadioButton = New System.Windows.Forms.RadioButton()
        Me._captureSingleFloorRadioButton = New System.Windows.Forms.RadioButton()
        Me.mainTabControl = New System.Windows.Forms.TabControl()
        Me.basicSettingsTabPage = New System.Windows.Forms.TabPage()
        Me.floorSettingsTabPage = New System.Windows.Forms.TabPage()
        Me.ExcelOutputItemsGroupBox = New System.Windows.Forms.GroupBox()
        Me.OpenTheOutputFileAfterExcelOutputCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExcelOutputItemTreeView = New System.Windows.Forms.TreeView()
        Me.OutputExcelFileButton = New System.Windows.Forms.Button()
        Me.sendToGroupBox.SuspendLayout()
        Me.companyNameGroupBox.SuspendLayout()
        Me.systemDateGroupBox.SuspendLayout()
        Me.printItemsGroupBox.SuspendLayout()
        Me.systemChartPrintItemGroupBox.SuspendLayout()
        Me.useThePrinterGroupBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.printerGroupBox.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SystemDiaglamPrintSettingGroupBox.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.mainTabControl.SuspendLayout()
        Me.basicSettingsTabPage.SuspendLayout()
        Me.floorSettingsTabPage.SuspendLayout()
        Me.ExcelOutputItemsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'sendToGroupBox
        '
        Me.sendToGroupBox.Controls.Add(Me.sendToTextBox)
        Me.sendToGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.sendToGroupBox.Name = "sendToGroupBox"
        Me.sendToGroupBox.Size = New System.Drawing.Size(313, 49)
        Me.sendToGroupBox.TabIndex = 0
        Me.sendToGroupBox.TabStop = False
        Me.sendToGroupBox.Tag = "13620"
        Me.sendToGroupBox.Text = "Send &To"
        '
        'sendToTextBox
        '
        Me.sendToTextBox.Location = New System.Drawing.Point(11, 18)
        Me.sendToTextBox.MaxLength = 100
        Me.sendToTextBox.Name = "sendToTextBox"
        Me.sendToTextBox.Size = New System.Drawing.Size(292, 19)
        Me.sendToTextBox.TabIndex = 0
        '
        'companyNameGroupBox
        '
        Me.companyNameGroupBox.Controls.Add(Me.companyNameTextBox)
        Me.companyNameGroupBox.Location = New System.Drawing.Point(12, 67)
        Me.companyNameGroupBox.Name = "companyNameGroupBox"
        Me.companyNameGroupBox.Size = New System.Drawing.Size(313, 79)
        Me.companyNameGroupBox.TabIndex = 1
        Me.companyNameGroupBox.TabStop = False
        Me.companyNameGroupBox.Tag = "13623"
        Me.companyNameGroupBox.Text = "Company &Name"
        '
        'companyNameTextBox
        '
        Me.companyNameTextBox.Location = New System.Drawing.Point(11, 18)
        Me.companyNameTextBox.MaxLength = 90
        Me.companyNameTextBox.Multiline = True
        Me.companyNameTextBox.Name = "companyNameTextBox"
        Me.companyNameTextBox.Size = New System.Drawing.Size(292, 47)
        Me.companyNameTextBox.TabIndex = 0
        '
        'systemDateGroupBox
        '
        Me.systemDateGroupBox.Controls.Add(Me.dateClassComboBox)
        Me.systemDateGroupBox.Controls.Add(Me.dateTimePicker)
        Me.systemDateGroupBox.Location = New System.Drawing.Point(12, 152)
        Me.systemDateGroupBox.Name = "systemDateGroupBox"
        Me.systemDateGroupBox.Size = New System.Drawing.Size(313, 47)
        Me.systemDateGroupBox.TabIndex = 2
        Me.systemDateGroupBox.TabStop = False
        Me.systemDateGroupBox.Tag = "13621"
        Me.systemDateGroupBox.Text = "&Date"
        '
        'dateClassComboBox
        '
        Me.dateClassComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dateClassComboBox.FormattingEnabled = True
        Me.dateClassComboBox.Location = New System.Drawing.Point(11, 17)
        Me.dateClassComboBox.Name = "dateClassComboBox"
        Me.dateClassComboBox.Size = New System.Drawing.Size(147, 20)
        Me.dateClassComboBox.TabIndex = 0
        '
        'dateTimePicker
        '
        Me.dateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dateTimePicker.Location = New System.Drawing.Point(164, 17)
        Me.dateTimePicker.Name = "dateTimePicker"
        Me.dateTimePicker.Size = New System.Drawing.Size(139, 19)
        Me.dateTimePicker.TabIndex = 1
        '
        'printItemsGroupBox
        '
        Me.printItemsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.printItemsGroupBox.Controls.Add(Me.selectRefSystemPrintItemButton)
        Me.printItemsGroupBox.Controls.Add(Me.printItemTreeView)
        Me.printItemsGroupBox.Controls.Add(Me.editOfSystemChartPrintItemButton)
        Me.printItemsGroupBox.Controls.Add(Me.printItemInitializeButton)
        Me.printItemsGroupBox.Controls.Add(Me.selectAllPrintItemButton)
        Me.printItemsGroupBox.Controls.Add(Me.pdfOutputButton)
        Me.printItemsGroupBox.Controls.Add(Me.printPreviewButton)
        Me.printItemsGroupBox.Controls.Add(Me.printButton)
        Me.printItemsGroupBox.Location = New System.Drawing.Point(9, 6)
        Me.printItemsGroupBox.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.printItemsGroupBox.Name = "printItemsGroupBox"
        Me.printItemsGroupBox.Size = New System.Drawing.Size(498, 571)
        Me.printItemsGroupBox.TabIndex = 6
        Me.printItemsGroupBox.TabStop = False
        Me.printItemsGroupBox.Tag = "13624"
        Me.printItemsGroupBox.Text = "Print &Items"
        '
        'selectRefSystemPrintItemButton
        '
        Me.selectRefSystemPrintItemButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.selectRefSystemPrintItemButton.Location = New System.Drawing.Point(107, 508)
        Me.selectRefSystemPrintItemButton.Name = "selectRefSystemPrintItemButton"
        Me.selectRefSystemPrintItemButton.Size = New System.Drawing.Size(132, 23)
        Me.selectRefSystemPrintItemButton.TabIndex = 11
        Me.selectRefSystemPrintItemButton.Tag = "13555"
        Me.selectRefSystemPrintItemButton.Text = "Select Ref. system"
        Me.selectRefSystemPrintItemButton.UseVisualStyleBackColor = True
        '
        'printItemTreeView
        '
        Me.printItemTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.printItemTreeView.CheckBoxes = True
        Me.printItemTreeView.ItemHeight = 16
        Me.printItemTreeView.Location = New System.Drawing.Point(10, 18)
        Me.printItemTreeView.Name = "printItemTreeView"
        Me.printItemTreeView.Size = New System.Drawing.Size(474, 481)
        Me.printItemTreeView.TabIndex = 0
        '
        'editOfSystemChartPrintItemButton
        '
        Me.editOfSystemChartPrintItemButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.editOfSystemChartPrintItemButton.Location = New System.Drawing.Point(321, 508)
        Me.editOfSystemChartPrintItemButton.Name = "editOfSystemChartPrintItemButton"
        Me.editOfSystemChartPrintItemButton.Size = New System.Drawing.Size(163, 23)
        Me.editOfSystemChartPrintItemButton.TabIndex = 2
        Me.editOfSystemChartPrintItemButton.Tag = "13524"
        Me.editOfSystemChartPrintItemButton.Text = "&Edit Print Item"
        Me.editOfSystemChartPrintItemButton.UseVisualStyleBackColor = True
        '
        'printItemInitializeButton
        '
        Me.printItemInitializeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.printItemInitializeButton.Location = New System.Drawing.Point(9, 542)
        Me.printItemInitializeButton.Name = "printItemInitializeButton"
        Me.printItemInitializeButton.Size = New System.Drawing.Size(181, 23)
        Me.printItemInitializeButton.TabIndex = 7
        Me.printItemInitializeButton.Tag = "13528"
        Me.printItemInitializeButton.Text = "Initiali&ze Print Item"
        Me.printItemInitializeButton.UseVisualStyleBackColor = True
        '
        'selectAllPrintItemButton
        '
        Me.selectAllPrintItemButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.selectAllPrintItemButton.Location = New System.Drawing.Point(10, 508)
        Me.selectAllPrintItemButton.Name = "selectAllPrintItemButton"
        Me.selectAllPrintItemButton.Size = New System.Drawing.Size(80, 23)
        Me.selectAllPrintItemButton.TabIndex = 1
        Me.selectAllPrintItemButton.Tag = "13523"
        Me.selectAllPrintItemButton.Text = "Select &All"
        Me.selectAllPrintItemButton.UseVisualStyleBackColor = True
        '
        'pdfOutputButton
        '
        Me.pdfOutputButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pdfOutputButton.Enabled = False
        Me.pdfOutputButton.Location = New System.Drawing.Point(196, 542)
        Me.pdfOutputButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.pdfOutputButton.Name = "pdfOutputButton"
        Me.pdfOutputButton.Size = New System.Drawing.Size(101, 23)
        Me.pdfOutputButton.TabIndex = 8
        Me.pdfOutputButton.Tag = "13527"
        Me.pdfOutputButton.Text = "PD&F Output..."
        Me.pdfOutputButton.UseVisualStyleBackColor = True
        '
        'printPreviewButton
        '
        Me.printPreviewButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.printPreviewButton.Location = New System.Drawing.Point(303, 542)
        Me.printPreviewButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.printPreviewButton.Name = "printPreviewButton"
        Me.printPreviewButton.Size = New System.Drawing.Size(101, 23)
        Me.printPreviewButton.TabIndex = 9
        Me.printPreviewButton.Tag = "13526"
        Me.printPreviewButton.Text = "P&review"
        Me.printPreviewButton.UseVisualStyleBackColor = True
        '
        'printButton
        '
        Me.printButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.printButton.Location = New System.Drawing.Point(410, 542)
        Me.printButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.printButton.Name = "printButton"
        Me.printButton.Size = New System.Drawing.Size(74, 23)
        Me.printButton.TabIndex = 10
        Me.printButton.Tag = "13525"
        Me.printButton.Text = "&Print"
        Me.printButton.UseVisualStyleBackColor = True
        '
        'printItemListView
        '
        Me.printItemListView.CheckBoxes = True
        Me.printItemListView.HideSelection = False
        Me.printItemListView.Location = New System.Drawing.Point(593, 98)
        Me.printItemListView.Name = "printItemListView"
        Me.printItemListView.Size = New System.Drawing.Size(277, 208)
        Me.printItemListView.TabIndex = 11
        Me.printItemListView.UseCompatibleStateImageBehavior = False
        Me.printItemListView.View = System.Windows.Forms.View.List
        Me.printItemListView.Visible = False
        '
        'systemChartPrintItemGroupBox
        '
        Me.systemChartPrintItemGroupBox.Controls.Add(Me.systemDiagramPrintItemListView)
        Me.systemChartPrintItemGroupBox.Location = New System.Drawing.Point(618, 12)
        Me.systemChartPrintItemGroupBox.Name = "systemChartPrintItemGroupBox"
        Me.systemChartPrintItemGroupBox.Size = New System.Drawing.Size(232, 262)
        Me.systemChartPrintItemGroupBox.TabIndex = 10
        Me.systemChartPrintItemGroupBox.TabStop = False
        Me.systemChartPrintItemGroupBox.Tag = "13626"
        Me.systemChartPrintItemGroupBox.Text = "S&ystem Diagram Print Items"
        Me.systemChartPrintItemGroupBox.Visible = False
        '
        'systemDiagramPrintItemListView
        '
        Me.systemDiagramPrintItemListView.CheckBoxes = True
        Me.systemDiagramPrintItemListView.HideSelection = False
        Me.systemDiagramPrintItemListView.Location = New System.Drawing.Point(10, 18)
        Me.systemDiagramPrintItemListView.Name = "systemDiagramPrintItemListView"
        Me.systemDiagramPrintItemListView.Size = New System.Drawing.Size(213, 208)
        Me.systemDiagramPrintItemListView.TabIndex = 12
        Me.systemDiagramPrintItemListView.UseCompatibleStateImageBehavior = False
        Me.systemDiagramPrintItemListView.View = System.Windows.Forms.View.List
        '
        'useThePrinterGroupBox
        '
        Me.useThePrinterGroupBox.Controls.Add(Me.monochromeRadioButton)
        Me.useThePrinterGroupBox.Controls.Add(Me.colorRadioButton)
        Me.useThePrinterGroupBox.Controls.Add(Me.Label2)
        Me.useThePrinterGroupBox.Controls.Add(Me.Label1)
        Me.useThePrinterGroupBox.Controls.Add(Me.paperSizeComboBox)
        Me.useThePrinterGroupBox.Controls.Add(Me.printerLabel)
        Me.useThePrinterGroupBox.Controls.Add(Me.printerComboBox)
        Me.useThePrinterGroupBox.Location = New System.Drawing.Point(12, 205)
        Me.useThePrinterGroupBox.Name = "useThePrinterGroupBox"
        Me.useThePrinterGroupBox.Size = New System.Drawing.Size(313, 151)
        Me.useThePrinterGroupBox.TabIndex = 3
        Me.useThePrinterGroupBox.TabStop = False
        Me.useThePrinterGroupBox.Tag = "13625"
        Me.useThePrinterGroupBox.Text = "Printer Settings"
        '
        'monochromeRadioButton
        '
        Me.monochromeRadioButton.AutoSize = True
        Me.monochromeRadioButton.Location = New System.Drawing.Point(28, 124)
        Me.monochromeRadioButton.Name = "monochromeRadioButton"
        Me.monochromeRadioButton.Size = New System.Drawing.Size(87, 16)
        Me.monochromeRadioButton.TabIndex = 5
        Me.monochromeRadioButton.TabStop = True
        Me.monochromeRadioButton.Tag = "13940"
        Me.monochromeRadioButton.Text = "Monochrome"
        Me.monochromeRadioButton.UseVisualStyleBackColor = True
        '
        'colorRadioButton
        '
        Me.colorRadioButton.AutoSize = True
        Me.colorRadioButton.Location = New System.Drawing.Point(142, 124)
        Me.colorRadioButton.Name = "colorRadioButton"
        Me.colorRadioButton.Size = New System.Drawing.Size(50, 16)
        Me.colorRadioButton.TabIndex = 6
        Me.colorRadioButton.TabStop = True
        Me.colorRadioButton.Tag = "13941"
        Me.colorRadioButton.Text = "Color"
        Me.colorRadioButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 106)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Tag = "13667"
        Me.Label2.Text = "C&olor Setting:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 62)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = "13666"
        Me.Label1.Text = "Paper &Size:"
        '
        'paperSizeComboBox
        '
        Me.paperSizeComboBox.DisplayMember = "PaperName"
        Me.paperSizeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.paperSizeComboBox.FormattingEnabled = True
        Me.paperSizeComboBox.Location = New System.Drawing.Point(11, 80)
        Me.paperSizeComboBox.MaxDropDownItems = 20
        Me.paperSizeComboBox.Name = "paperSizeComboBox"
        Me.paperSizeComboBox.Size = New System.Drawing.Size(292, 20)
        Me.paperSizeComboBox.TabIndex = 3
        '
        'printerLabel
        '
        Me.printerLabel.AutoSize = True
        Me.printerLabel.Location = New System.Drawing.Point(9, 18)
        Me.printerLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.printerLabel.Name = "printerLabel"
        Me.printerLabel.Size = New System.Drawing.Size(88, 12)
        Me.printerLabel.TabIndex = 0
        Me.printerLabel.Tag = "13665"
        Me.printerLabel.Text = "&Use The Printer:"
        '
        'printerComboBox
        '
        Me.printerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.printerComboBox.FormattingEnabled = True
        Me.printerComboBox.Location = New System.Drawing.Point(11, 36)
        Me.printerComboBox.MaxDropDownItems = 20
        Me.printerComboBox.Name = "printerComboBox"
        Me.printerComboBox.Size = New System.Drawing.Size(292, 20)
        Me.printerComboBox.TabIndex = 1
        '
        'printerSettingsButton
        '
        Me.printerSettingsButton.Location = New System.Drawing.Point(77, 442)
        Me.printerSettingsButton.Name = "printerSettingsButton"
        Me.printerSettingsButton.Size = New System.Drawing.Size(104, 23)
        Me.printerSettingsButton.TabIndex = 11
        Me.printerSettingsButton.Tag = "13521"
        Me.printerSettingsButton.Text = "Printer &Settings..."
        Me.printerSettingsButton.UseVisualStyleBackColor = True
        Me.printerSettingsButton.Visible = False
        '
        'closeButton
        '
        Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.closeButton.Location = New System.Drawing.Point(779, 634)
        Me.closeButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(74, 23)
        Me.closeButton.TabIndex = 11
        Me.closeButton.Tag = "13522"
        Me.closeButton.Text = "&Close"
        Me.closeButton.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.marginBottomTextBox)
        Me.GroupBox1.Controls.Add(Me.marginRightTextBox)
        Me.GroupBox1.Controls.Add(Me.marginLeftTextBox)
        Me.GroupBox1.Controls.Add(Me.marginTopTextBox)
        Me.GroupBox1.Location = New System.Drawing.Point(202, 550)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(178, 103)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Margins(mm)"
        Me.GroupBox1.Visible = False
        '
        'marginBottomTextBox
        '
        Me.marginBottomTextBox.Location = New System.Drawing.Point(70, 70)
        Me.marginBottomTextBox.Name = "marginBottomTextBox"
        Me.marginBottomTextBox.Size = New System.Drawing.Size(36, 19)
        Me.marginBottomTextBox.TabIndex = 3
        Me.marginBottomTextBox.Text = "10"
        '
        'marginRightTextBox
        '
        Me.marginRightTextBox.Location = New System.Drawing.Point(105, 43)
        Me.marginRightTextBox.Name = "marginRightTextBox"
        Me.marginRightTextBox.Size = New System.Drawing.Size(36, 19)
        Me.marginRightTextBox.TabIndex = 2
        Me.marginRightTextBox.Text = "10"
        '
        'marginLeftTextBox
        '
        Me.marginLeftTextBox.Location = New System.Drawing.Point(34, 43)
        Me.marginLeftTextBox.Name = "marginLeftTextBox"
        Me.marginLeftTextBox.Size = New System.Drawing.Size(36, 19)
        Me.marginLeftTextBox.TabIndex = 1
        Me.marginLeftTextBox.Text = "10"
        '
        'marginTopTextBox
        '
        Me.marginTopTextBox.Location = New System.Drawing.Point(70, 18)
        Me.marginTopTextBox.Name = "marginTopTextBox"
        Me.marginTopTextBox.Size = New System.Drawing.Size(36, 19)
        Me.marginTopTextBox.TabIndex = 0
        Me.marginTopTextBox.Text = "10"
        '
        'printerGroupBox
        '
        Me.printerGroupBox.Controls.Add(Me.propertyButton)
        Me.printerGroupBox.Controls.Add(Me.printerNameLabel)
        Me.printerGroupBox.Location = New System.Drawing.Point(190, 442)
        Me.printerGroupBox.Name = "printerGroupBox"
        Me.printerGroupBox.Size = New System.Drawing.Size(408, 51)
        Me.printerGroupBox.TabIndex = 12
        Me.printerGroupBox.TabStop = False
        Me.printerGroupBox.Tag = "1390"
        Me.printerGroupBox.Text = "xxx"
        Me.printerGroupBox.Visible = False
        '
        'propertyButton
        '
        Me.propertyButton.Location = New System.Drawing.Point(280, 17)
        Me.propertyButton.Name = "propertyButton"
        Me.propertyButton.Size = New System.Drawing.Size(96, 23)
        Me.propertyButton.TabIndex = 11
        Me.propertyButton.Tag = "13920"
        Me.propertyButton.Text = "xxx"
        Me.propertyButton.UseVisualStyleBackColor = True
        '
        'printerNameLabel
        '
        Me.printerNameLabel.AutoSize = True
        Me.printerNameLabel.Location = New System.Drawing.Point(10, 21)
        Me.printerNameLabel.Name = "printerNameLabel"
        Me.printerNameLabel.Size = New System.Drawing.Size(23, 12)
        Me.printerNameLabel.TabIndex = 3
        Me.printerNameLabel.Tag = "13930"
        Me.printerNameLabel.Text = "xxx"
        '
        'printItemImageList
        '
        Me.printItemImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.printItemImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.printItemImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.qualityComboBox)
        Me.GroupBox2.Location = New System.Drawing.Point(264, 387)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(267, 49)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "System Diagram &Quality"
        Me.GroupBox2.Visible = False
        '
        'qualityComboBox
        '
        Me.qualityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.qualityComboBox.FormattingEnabled = True
        Me.qualityComboBox.Items.AddRange(New Object() {"Low", "Middle", "High"})
        Me.qualityComboBox.Location = New System.Drawing.Point(11, 18)
        Me.qualityComboBox.MaxDropDownItems = 20
        Me.qualityComboBox.Name = "qualityComboBox"
        Me.qualityComboBox.Size = New System.Drawing.Size(241, 20)
        Me.qualityComboBox.TabIndex = 2
        '
        'SystemDiaglamPrintSettingGroupBox
        '
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.PowerInformationLabel)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.Panel6)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.Panel5)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.TerminalConnectionLabel)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.Panel4)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.Panel3)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.Panel2)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.Panel1)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.BranchLabel)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.BalancePipeLabel)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.PipeInformaitonLabel)
        Me.SystemDiaglamPrintSettingGroupBox.Controls.Add(Me.PipeLengthLabel)
        Me.SystemDiaglamPrintSettingGroupBox.Location = New System.Drawing.Point(12, 362)
        Me.SystemDiaglamPrintSettingGroupBox.Name = "SystemDiaglamPrintSettingGroupBox"
        Me.SystemDiaglamPrintSettingGroupBox.Size = New System.Drawing.Size(313, 160)
        Me.SystemDiaglamPrintSettingGroupBox.TabIndex = 4
        Me.SystemDiaglamPrintSettingGroupBox.TabStop = False
        Me.SystemDiaglamPrintSettingGroupBox.Tag = "13627"
        Me.SystemDiaglamPrintSettingGroupBox.Text = "SystemDiaglam Print Setting"
        '
        'PowerInformationLabel
        '
        Me.PowerInformationLabel.AutoSize = True
        Me.PowerInformationLabel.Location = New System.Drawing.Point(9, 133)
        Me.PowerInformationLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PowerInformationLabel.Name = "PowerInformationLabel"
        Me.PowerInformationLabel.Size = New System.Drawing.Size(99, 12)
        Me.PowerInformationLabel.TabIndex = 19
        Me.PowerInformationLabel.Tag = "13668"
        Me.PowerInformationLabel.Text = "Power Information:"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.PowerInformationHideRadioButton)
        Me.Panel6.Controls.Add(Me.PowerInformationShowRadioButton)
        Me.Panel6.Location = New System.Drawing.Point(130, 129)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(177, 22)
        Me.Panel6.TabIndex = 18
        '
        'PowerInformationHideRadioButton
        '
        Me.PowerInformationHideRadioButton.AutoSize = True
        Me.PowerInformationHideRadioButton.Location = New System.Drawing.Point(1, 4)
        Me.PowerInformationHideRadioButton.Name = "PowerInformationHideRadioButton"
        Me.PowerInformationHideRadioButton.Size = New System.Drawing.Size(46, 16)
        Me.PowerInformationHideRadioButton.TabIndex = 0
        Me.PowerInformationHideRadioButton.TabStop = True
        Me.PowerInformationHideRadioButton.Tag = "13632"
        Me.PowerInformationHideRadioButton.Text = "Hide"
        Me.PowerInformationHideRadioButton.UseVisualStyleBackColor = True
        '
        'PowerInformationShowRadioButton
        '
        Me.PowerInformationShowRadioButton.AutoSize = True
        Me.PowerInformationShowRadioButton.Location = New System.Drawing.Point(62, 4)
        Me.PowerInformationShowRadioButton.Name = "PowerInformationShowRadioButton"
        Me.PowerInformationShowRadioButton.Size = New System.Drawing.Size(50, 16)
        Me.PowerInformationShowRadioButton.TabIndex = 1
        Me.PowerInformationShowRadioButton.TabStop = True
        Me.PowerInformationShowRadioButton.Tag = "13633"
        Me.PowerInformationShowRadioButton.Text = "Show"
        Me.PowerInformationShowRadioButton.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TerminalConnectionHideRadioButton)
        Me.Panel5.Controls.Add(Me.TerminalConnectionShowRadioButton)
        Me.Panel5.Location = New System.Drawing.Point(130, 106)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(177, 22)
        Me.Panel5.TabIndex = 17
        '
        'TerminalConnectionHideRadioButton
        '
        Me.TerminalConnectionHideRadioButton.AutoSize = True
        Me.TerminalConnectionHideRadioButton.Location = New System.Drawing.Point(1, 4)
        Me.TerminalConnectionHideRadioButton.Name = "TerminalConnectionHideRadioButton"
        Me.TerminalConnectionHideRadioButton.Size = New System.Drawing.Size(46, 16)
        Me.TerminalConnectionHideRadioButton.TabIndex = 0
        Me.TerminalConnectionHideRadioButton.TabStop = True
        Me.TerminalConnectionHideRadioButton.Tag = "13632"
        Me.TerminalConnectionHideRadioButton.Text = "Hide"
        Me.TerminalConnectionHideRadioButton.UseVisualStyleBackColor = True
        '
        'TerminalConnectionShowRadioButton
        '
        Me.TerminalConnectionShowRadioButton.AutoSize = True
        Me.TerminalConnectionShowRadioButton.Location = New System.Drawing.Point(62, 4)
        Me.TerminalConnectionShowRadioButton.Name = "TerminalConnectionShowRadioButton"
        Me.TerminalConnectionShowRadioButton.Size = New System.Drawing.Size(50, 16)
        Me.TerminalConnectionShowRadioButton.TabIndex = 1
        Me.TerminalConnectionShowRadioButton.TabStop = True
        Me.TerminalConnectionShowRadioButton.Tag = "13633"
        Me.TerminalConnectionShowRadioButton.Text = "Show"
        Me.TerminalConnectionShowRadioButton.UseVisualStyleBackColor = True
        '
        'TerminalConnectionLabel
        '
        Me.TerminalConnectionLabel.AutoSize = True
        Me.TerminalConnectionLabel.Location = New System.Drawing.Point(9, 112)
        Me.TerminalConnectionLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.TerminalConnectionLabel.Name = "TerminalConnectionLabel"
        Me.TerminalConnectionLabel.Size = New System.Drawing.Size(112, 12)
        Me.TerminalConnectionLabel.TabIndex = 4
        Me.TerminalConnectionLabel.Tag = "13637"
        Me.TerminalConnectionLabel.Text = "Terminal Connection:"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BranchModelRadioButton)
        Me.Panel4.Controls.Add(Me.BranchHideRadioButton)
        Me.Panel4.Controls.Add(Me.BranchCodeRadioButton)
        Me.Panel4.Location = New System.Drawing.Point(130, 82)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(177, 24)
        Me.Panel4.TabIndex = 14
        '
        'BranchModelRadioButton
        '
        Me.BranchModelRadioButton.AutoSize = True
        Me.BranchModelRadioButton.Location = New System.Drawing.Point(115, 4)
        Me.BranchModelRadioButton.Name = "BranchModelRadioButton"
        Me.BranchModelRadioButton.Size = New System.Drawing.Size(53, 16)
        Me.BranchModelRadioButton.TabIndex = 2
        Me.BranchModelRadioButton.TabStop = True
        Me.BranchModelRadioButton.Tag = "13636"
        Me.BranchModelRadioButton.Text = "Model"
        Me.BranchModelRadioButton.UseVisualStyleBackColor = True
        '
        'BranchHideRadioButton
        '
        Me.BranchHideRadioButton.AutoSize = True
        Me.BranchHideRadioButton.Location = New System.Drawing.Point(1, 4)
        Me.BranchHideRadioButton.Name = "BranchHideRadioButton"
        Me.BranchHideRadioButton.Size = New System.Drawing.Size(46, 16)
        Me.BranchHideRadioButton.TabIndex = 0
        Me.BranchHideRadioButton.TabStop = True
        Me.BranchHideRadioButton.Tag = "13632"
        Me.BranchHideRadioButton.Text = "Hide"
        Me.BranchHideRadioButton.UseVisualStyleBackColor = True
        '
        'BranchCodeRadioButton
        '
        Me.BranchCodeRadioButton.AutoSize = True
        Me.BranchCodeRadioButton.Location = New System.Drawing.Point(62, 4)
        Me.BranchCodeRadioButton.Name = "BranchCodeRadioButton"
        Me.BranchCodeRadioButton.Size = New System.Drawing.Size(49, 16)
        Me.BranchCodeRadioButton.TabIndex = 1
        Me.BranchCodeRadioButton.TabStop = True
        Me.BranchCodeRadioButton.Tag = "13634"
        Me.BranchCodeRadioButton.Text = "Code"
        Me.BranchCodeRadioButton.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BalanceHideRadioButton)
        Me.Panel3.Controls.Add(Me.BalanceShowRadioButton)
        Me.Panel3.Location = New System.Drawing.Point(130, 60)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(177, 22)
        Me.Panel3.TabIndex = 15
        '
        'BalanceHideRadioButton
        '
        Me.BalanceHideRadioButton.AutoSize = True
        Me.BalanceHideRadioButton.Location = New System.Drawing.Point(1, 4)
        Me.BalanceHideRadioButton.Name = "BalanceHideRadioButton"
        Me.BalanceHideRadioButton.Size = New System.Drawing.Size(46, 16)
        Me.BalanceHideRadioButton.TabIndex = 0
        Me.BalanceHideRadioButton.TabStop = True
        Me.BalanceHideRadioButton.Tag = "13632"
        Me.BalanceHideRadioButton.Text = "Hide"
        Me.BalanceHideRadioButton.UseVisualStyleBackColor = True
        '
        'BalanceShowRadioButton
        '
        Me.BalanceShowRadioButton.AutoSize = True
        Me.BalanceShowRadioButton.Location = New System.Drawing.Point(62, 4)
        Me.BalanceShowRadioButton.Name = "BalanceShowRadioButton"
        Me.BalanceShowRadioButton.Size = New System.Drawing.Size(50, 16)
        Me.BalanceShowRadioButton.TabIndex = 1
        Me.BalanceShowRadioButton.TabStop = True
        Me.BalanceShowRadioButton.Tag = "13633"
        Me.BalanceShowRadioButton.Text = "Show"
        Me.BalanceShowRadioButton.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PipeInformmationSizeRadioButton)
        Me.Panel2.Controls.Add(Me.PipeInformmationHideRadioButton)
        Me.Panel2.Controls.Add(Me.PipeInformmationCodeRadioButton)
        Me.Panel2.Location = New System.Drawing.Point(130, 37)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(177, 23)
        Me.Panel2.TabIndex = 14
        '
        'PipeInformmationSizeRadioButton
        '
        Me.PipeInformmationSizeRadioButton.AutoSize = True
        Me.PipeInformmationSizeRadioButton.Location = New System.Drawing.Point(115, 4)
        Me.PipeInformmationSizeRadioButton.Name = "PipeInformmationSizeRadioButton"
        Me.PipeInformmationSizeRadioButton.Size = New System.Drawing.Size(44, 16)
        Me.PipeInformmationSizeRadioButton.TabIndex = 2
        Me.PipeInformmationSizeRadioButton.TabStop = True
        Me.PipeInformmationSizeRadioButton.Tag = "13635"
        Me.PipeInformmationSizeRadioButton.Text = "Size"
        Me.PipeInformmationSizeRadioButton.UseVisualStyleBackColor = True
        '
        'PipeInformmationHideRadioButton
        '
        Me.PipeInformmationHideRadioButton.AutoSize = True
        Me.PipeInformmationHideRadioButton.Location = New System.Drawing.Point(1, 4)
        Me.PipeInformmationHideRadioButton.Name = "PipeInformmationHideRadioButton"
        Me.PipeInformmationHideRadioButton.Size = New System.Drawing.Size(46, 16)
        Me.PipeInformmationHideRadioButton.TabIndex = 0
        Me.PipeInformmationHideRadioButton.TabStop = True
        Me.PipeInformmationHideRadioButton.Tag = "13632"
        Me.PipeInformmationHideRadioButton.Text = "Hide"
        Me.PipeInformmationHideRadioButton.UseVisualStyleBackColor = True
        '
        'PipeInformmationCodeRadioButton
        '
        Me.PipeInformmationCodeRadioButton.AutoSize = True
        Me.PipeInformmationCodeRadioButton.Location = New System.Drawing.Point(62, 3)
        Me.PipeInformmationCodeRadioButton.Name = "PipeInformmationCodeRadioButton"
        Me.PipeInformmationCodeRadioButton.Size = New System.Drawing.Size(49, 16)
        Me.PipeInformmationCodeRadioButton.TabIndex = 1
        Me.PipeInformmationCodeRadioButton.TabStop = True
        Me.PipeInformmationCodeRadioButton.Tag = "13634"
        Me.PipeInformmationCodeRadioButton.Text = "Code"
        Me.PipeInformmationCodeRadioButton.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PipeLengthHideRadioButton)
        Me.Panel1.Controls.Add(Me.PipeLengthShowRadioButton)
        Me.Panel1.Location = New System.Drawing.Point(130, 14)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(177, 23)
        Me.Panel1.TabIndex = 13
        '
        'PipeLengthHideRadioButton
        '
        Me.PipeLengthHideRadioButton.AutoSize = True
        Me.PipeLengthHideRadioButton.Location = New System.Drawing.Point(1, 4)
        Me.PipeLengthHideRadioButton.Name = "PipeLengthHideRadioButton"
        Me.PipeLengthHideRadioButton.Size = New System.Drawing.Size(46, 16)
        Me.PipeLengthHideRadioButton.TabIndex = 0
        Me.PipeLengthHideRadioButton.TabStop = True
        Me.PipeLengthHideRadioButton.Tag = "13632"
        Me.PipeLengthHideRadioButton.Text = "Hide"
        Me.PipeLengthHideRadioButton.UseVisualStyleBackColor = True
        '
        'PipeLengthShowRadioButton
        '
        Me.PipeLengthShowRadioButton.AutoSize = True
        Me.PipeLengthShowRadioButton.Location = New System.Drawing.Point(62, 3)
        Me.PipeLengthShowRadioButton.Name = "PipeLengthShowRadioButton"
        Me.PipeLengthShowRadioButton.Size = New System.Drawing.Size(50, 16)
        Me.PipeLengthShowRadioButton.TabIndex = 1
        Me.PipeLengthShowRadioButton.TabStop = True
        Me.PipeLengthShowRadioButton.Tag = "13633"
        Me.PipeLengthShowRadioButton.Text = "Show"
        Me.PipeLengthShowRadioButton.UseVisualStyleBackColor = True
        '
        'BranchLabel
        '
        Me.BranchLabel.AutoSize = True
        Me.BranchLabel.Location = New System.Drawing.Point(9, 88)
        Me.BranchLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.BranchLabel.Name = "BranchLabel"
        Me.BranchLabel.Size = New System.Drawing.Size(43, 12)
        Me.BranchLabel.TabIndex = 3
        Me.BranchLabel.Tag = "13631"
        Me.BranchLabel.Text = "Branch:"
        '
        'BalancePipeLabel
        '
        Me.BalancePipeLabel.AutoSize = True
        Me.BalancePipeLabel.Location = New System.Drawing.Point(9, 66)
        Me.BalancePipeLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.BalancePipeLabel.Name = "BalancePipeLabel"
        Me.BalancePipeLabel.Size = New System.Drawing.Size(74, 12)
        Me.BalancePipeLabel.TabIndex = 2
        Me.BalancePipeLabel.Tag = "13630"
        Me.BalancePipeLabel.Text = "Balance Pipe:"
        '
        'PipeInformaitonLabel
        '
        Me.PipeInformaitonLabel.AutoSize = True
        Me.PipeInformaitonLabel.Location = New System.Drawing.Point(9, 43)
        Me.PipeInformaitonLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PipeInformaitonLabel.Name = "PipeInformaitonLabel"
        Me.PipeInformaitonLabel.Size = New System.Drawing.Size(86, 12)
        Me.PipeInformaitonLabel.TabIndex = 1
        Me.PipeInformaitonLabel.Tag = "13629"
        Me.PipeInformaitonLabel.Text = "Pipe Infomation:"
        '
        'PipeLengthLabel
        '
        Me.PipeLengthLabel.AutoSize = True
        Me.PipeLengthLabel.Location = New System.Drawing.Point(9, 20)
        Me.PipeLengthLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PipeLengthLabel.Name = "PipeLengthLabel"
        Me.PipeLengthLabel.Size = New System.Drawing.Size(67, 12)
        Me.PipeLengthLabel.TabIndex = 0
        Me.PipeLengthLabel.Tag = "13628"
        Me.PipeLengthLabel.Text = "Pipe Length:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.backGroundImageNotPrintCheckBox)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me._captureAllFloorRadioButton)
        Me.GroupBox3.Controls.Add(Me._captureSingleFloorRadioButton)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 528)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(313, 88)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "13638"
        Me.GroupBox3.Text = "Capture Mode System Diagram Page Setting"
        '
        'backGroundImageNotPrintCheckBox
        '
        Me.backGroundImageNotPrintCheckBox.AutoSize = True
        Me.backGroundImageNotPrintCheckBox.Location = New System.Drawing.Point(14, 61)
        Me.backGroundImageNotPrintCheckBox.Name = "backGroundImageNotPrintCheckBox"
        Me.backGroundImageNotPrintCheckBox.Size = New System.Drawing.Size(209, 16)
        Me.backGroundImageNotPrintCheckBox.TabIndex = 4
        Me.backGroundImageNotPrintCheckBox.Tag = "13641"
        Me.backGroundImageNotPrintCheckBox.Text = "Do Not Print The Background Image"
        Me.backGroundImageNotPrintCheckBox.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 18)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(149, 12)
        Me.Label3.TabIndex = 3
        Me.Label3.Tag = "13642"
        Me.Label3.Text = "Floor To Print On One Page:"
        '
        '_captureAllFloorRadioButton
        '
        Me._captureAllFloorRadioButton.AutoSize = True
        Me._captureAllFloorRadioButton.Checked = True
        Me._captureAllFloorRadioButton.Location = New System.Drawing.Point(28, 36)
        Me._captureAllFloorRadioButton.Name = "_captureAllFloorRadioButton"
        Me._captureAllFloorRadioButton.Size = New System.Drawing.Size(73, 16)
        Me._captureAllFloorRadioButton.TabIndex = 0
        Me._captureAllFloorRadioButton.TabStop = True
        Me._captureAllFloorRadioButton.Tag = "13639"
        Me._captureAllFloorRadioButton.Text = "All Floors"
        Me._captureAllFloorRadioButton.UseVisualStyleBackColor = True
        '
        '_captureSingleFloorRadioButton
        '
        Me._captureSingleFloorRadioButton.AutoSize = True
        Me._captureSingleFloorRadioButton.Location = New System.Drawing.Point(142, 34)
        Me._captureSingleFloorRadioButton.Name = "_captureSingleFloorRadioButton"
        Me._captureSingleFloorRadioButton.Size = New System.Drawing.Size(84, 16)
        Me._captureSingleFloorRadioButton.TabIndex = 1
        Me._captureSingleFloorRadioButton.Tag = "13640"
        Me._captureSingleFloorRadioButton.Text = "Single Floor"
        Me._captureSingleFloorRadioButton.UseVisualStyleBackColor = True
        '
        'mainTabControl
        '
        Me.mainTabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.mainTabControl.Controls.Add(Me.basicSettingsTabPage)
        Me.mainTabControl.Controls.Add(Me.floorSettingsTabPage)
        Me.mainTabControl.Location = New System.Drawing.Point(331, 12)
        Me.mainTabControl.Name = "mainTabControl"
        Me.mainTabControl.SelectedIndex = 0
        Me.mainTabControl.Size = New System.Drawing.Size(522, 611)
        Me.mainTabControl.TabIndex = 23
        Me.mainTabControl.Tag = "13643"
        '
        'basicSettingsTabPage
        '
        Me.basicSettingsTabPage.Controls.Add(Me.printItemsGroupBox)
        Me.basicSettingsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.basicSettingsTabPage.Name = "basicSettingsTabPage"
        Me.basicSettingsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.basicSettingsTabPage.Size = New System.Drawing.Size(514, 585)
        Me.basicSettingsTabPage.TabIndex = 0
        Me.basicSettingsTabPage.Tag = "13643"
        Me.basicSettingsTabPage.Text = "Basic Settings"
        Me.basicSettingsTabPage.UseVisualStyleBackColor = True
        '
        'floorSettingsTabPage
        '
        Me.floorSettingsTabPage.Controls.Add(Me.ExcelOutputItemsGroupBox)
        Me.floorSettingsTabPage.Location = New System.Drawing.Point(4, 22)
        Me.floorSettingsTabPage.Name = "floorSettingsTabPage"
        Me.floorSettingsTabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.floorSettingsTabPage.Size = New System.Drawing.Size(514, 585)
        Me.floorSettingsTabPage.TabIndex = 1
        Me.floorSettingsTabPage.Tag = "13644"
        Me.floorSettingsTabPage.Text = "Floor Settings"
        Me.floorSettingsTabPage.UseVisualStyleBackColor = True
        '
        'ExcelOutputItemsGroupBox
        '
        Me.ExcelOutputItemsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ExcelOutputItemsGroupBox.Controls.Add(Me.OpenTheOutputFileAfterExcelOutputCheckBox)
        Me.ExcelOutputItemsGroupBox.Controls.Add(Me.ExcelOutputItemTreeView)
        Me.ExcelOutputItemsGroupBox.Controls.Add(Me.OutputExcelFileButton)
        Me.ExcelOutputItemsGroupBox.Location = New System.Drawing.Point(9, 6)
        Me.ExcelOutputItemsGroupBox.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.ExcelOutputItemsGroupBox.Name = "ExcelOutputItemsGroupBox"
        Me.ExcelOutputItemsGroupBox.Size = New System.Drawing.Size(498, 538)
        Me.ExcelOutputItemsGroupBox.TabIndex = 7
        Me.ExcelOutputItemsGroupBox.TabStop = False
        Me.ExcelOutputItemsGroupBox.Tag = "13645"
        Me.ExcelOutputItemsGroupBox.Text = "Excel Output Items"
        '
        'OpenTheOutputFileAfterExcelOutputCheckBox
        '
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.AutoSize = True
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.Location = New System.Drawing.Point(10, 513)
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.Name = "OpenTheOutputFileAfterExcelOutputCheckBox"
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.Size = New System.Drawing.Size(234, 16)
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.TabIndex = 11
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.Tag = "13649"
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.Text = "Open The Output File After Excel Output"
        Me.OpenTheOutputFileAfterExcelOutputCheckBox.UseVisualStyleBackColor = True
        '
        'ExcelOutputItemTreeView
        '
        Me.ExcelOutputItemTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ExcelOutputItemTreeView.CheckBoxes = True
        Me.ExcelOutputItemTreeView.ItemHeight = 16
        Me.ExcelOutputItemTreeView.Location = New System.Drawing.Point(10, 18)
        Me.ExcelOutputItemTreeView.Name = "ExcelOutputItemTreeView"
        Me.ExcelOutputItemTreeView.Size = New System.Drawing.Size(474, 480)
        Me.ExcelOutputItemTreeView.TabIndex = 0
        '
        'OutputExcelFileButton
        '
        Me.OutputExcelFileButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputExcelFileButton.Location = New System.Drawing.Point(353, 509)
        Me.OutputExcelFileButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.OutputExcelFileButton.Name = "OutputExcelFileButton"
        Me.OutputExcelFileButton.Size = New System.Drawing.Size(134, 23)
        Me.OutputExcelFileButton.TabIndex = 10
        Me.OutputExcelFileButton.Tag = "13650"
        Me.OutputExcelFileButton.Text = "Output Excel File"
        Me.OutputExcelFileButton.UseVisualStyleBackColor = True
        '
        'printDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(863, 668)
        Me.Controls.Add(Me.mainTabControl)
        Me.Controls.Add(Me.SystemDiaglamPrintSettingGroupBox)
        Me.Controls.Add(Me.printerSettingsButton)
        Me.Controls.Add(Me.systemChartPrintItemGroupBox)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.printItemListView)
        Me.Controls.Add(Me.useThePrinterGroupBox)
        Me.Controls.Add(Me.sendToGroupBox)
        Me.Controls.Add(Me.companyNameGroupBox)
        Me.Controls.Add(Me.systemDateGroupBox)
        Me.Controls.Add(Me.printerGroupBox)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "printDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "13500"
        Me.Text = "Print"
        Me.sendToGroupBox.ResumeLayout(False)
        Me.sendToGroupBox.PerformLayout()
        Me.companyNameGroupBox.ResumeLayout(False)
        Me.companyNameGroupBox.PerformLayout()
        Me.systemDateGroupBox.ResumeLayout(False)
        Me.printItemsGroupBox.ResumeLayout(False)
        Me.systemChartPrintItemGroupBox.ResumeLayout(False)
        Me.useThePrinterGroupBox.ResumeLayout(False)
        Me.useThePrinterGroupBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.printerGroupBox.ResumeLayout(False)
        Me.printerGroupBox.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.SystemDiaglamPrintSettingGroupBox.ResumeLayout(False)
        Me.SystemDiaglamPrintSettingGroupBox.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.mainTabControl.ResumeLayout(False)
        Me.basicSettingsTabPage.ResumeLayout(False)
        Me.floorSettingsTabPage.ResumeLayout(False)
        Me.ExcelOutputItemsGroupBox.ResumeLayout(False)
        Me.ExcelOutputItemsGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents sendToGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents sendToTextBox As System.Windows.Forms.TextBox
    Friend WithEvents companyNameGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents systemDateGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents dateClassComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents dateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents printItemsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents selectAllPrintItemButton As System.Windows.Forms.Button
    Friend WithEvents systemChartPrintItemGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents editOfSystemChartPrintItemButton As System.Windows.Forms.Button
    Friend WithEvents useThePrinterGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents printerSettingsButton As System.Windows.Forms.Button
    Friend WithEvents printerLabel As System.Windows.Forms.Label
    Friend WithEvents printPreviewButton As System.Windows.Forms.Button
    Friend WithEvents closeButton As System.Windows.Forms.Button
    Friend WithEvents pdfOutputButton As System.Windows.Forms.Button
    Friend WithEvents printButton As System.Windows.Forms.Button
    Friend WithEvents printItemListView As System.Windows.Forms.ListView
    Friend WithEvents systemDiagramPrintItemListView As System.Windows.Forms.ListView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents marginBottomTextBox As System.Windows.Forms.TextBox
    Friend WithEvents marginRightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents marginLeftTextBox As System.Windows.Forms.TextBox
    Friend WithEvents marginTopTextBox As System.Windows.Forms.TextBox
    Friend WithEvents printerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents printerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents propertyButton As System.Windows.Forms.Button
    Friend WithEvents printerNameLabel As System.Windows.Forms.Label
    Friend WithEvents companyNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents printItemTreeView As System.Windows.Forms.TreeView
    Friend WithEvents printItemImageList As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents paperSizeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents monochromeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents colorRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents qualityComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents printItemInitializeButton As System.Windows.Forms.Button
    Friend WithEvents SystemDiaglamPrintSettingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PipeLengthHideRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PipeLengthShowRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PipeLengthLabel As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BranchLabel As System.Windows.Forms.Label
    Friend WithEvents BalancePipeLabel As System.Windows.Forms.Label
    Friend WithEvents PipeInformaitonLabel As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PipeInformmationHideRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PipeInformmationCodeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents BranchModelRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BranchHideRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BranchCodeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BalanceHideRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BalanceShowRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PipeInformmationSizeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents TerminalConnectionHideRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TerminalConnectionShowRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TerminalConnectionLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents _captureAllFloorRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _captureSingleFloorRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents backGroundImageNotPrintCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents mainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents basicSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents floorSettingsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ExcelOutputItemsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OpenTheOutputFileAfterExcelOutputCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ExcelOutputItemTreeView As System.Windows.Forms.TreeView
    Friend WithEvents OutputExcelFileButton As System.Windows.Forms.Button
    Friend WithEvents PowerInformationLabel As Label
    Friend WithEvents Panel6 As Panel
    Friend WithEvents PowerInformationHideRadioButton As RadioButton
    Friend WithEvents PowerInformationShowRadioButton As RadioButton
    Friend WithEvents selectRefSystemPrintItemButton As System.Windows.Forms.Button
End Class
End Namespace
