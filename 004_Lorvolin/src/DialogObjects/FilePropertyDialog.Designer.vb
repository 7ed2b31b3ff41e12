Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class filePropertyDialog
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
        Me.projectNameGroupBox = New System.Windows.Forms.GroupBox
        Me.projectNameTextBox = New System.Windows.Forms.TextBox
        Me.frequencyGroupBox = New System.Windows.Forms.GroupBox
        Me.frequencyComboBox = New System.Windows.Forms.ComboBox
        Me.gasTypeGroupBox = New System.Windows.Forms.GroupBox
        Me.selectGasTypeCheckBox = New System.Windows.Forms.CheckBox
        Me.gasTypeComboBox = New System.Windows.Forms.ComboBox
        Me.notesGroupBox = New System.Windows.Forms.GroupBox
        Me._notesInitialValueButton = New System.Windows.Forms.Button
        Me._notesSaveButton = New System.Windows.Forms.Button
        Me.notesTextBox = New System.Windows.Forms.TextBox
        Me.okButton = New System.Windows.Forms.Button
        Me.cancel_Button = New System.Windows.Forms.Button
        Me.canvasSizeGroupBox = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.blockSizeNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.General_TabPage = New System.Windows.Forms.TabPage
        Me.designerGroupBox = New System.Windows.Forms.GroupBox
        Me.designerTextBox = New System.Windows.Forms.TextBox
        Me.drawingModeGroupBox = New System.Windows.Forms.GroupBox
        Me._floorManagerButton = New System.Windows.Forms.Button
        Me.drawingCaptureRadioButton = New System.Windows.Forms.RadioButton
        Me.schematicRadioButton = New System.Windows.Forms.RadioButton
        Me.Disclaimer_TabPage = New System.Windows.Forms.TabPage
        Me.disclaimerGroupBox = New System.Windows.Forms.GroupBox
        Me._disclaimerInitialValueButton = New System.Windows.Forms.Button
        Me._disclaimerSaveButton = New System.Windows.Forms.Button
        Me.disclaimerTextBox = New System.Windows.Forms.TextBox
        Me.Clauses_TabPage = New System.Windows.Forms.TabPage
        Me.clausesGroupBox = New System.Windows.Forms.GroupBox
        Me._clausesInitialValueButton = New System.Windows.Forms.Button
        Me._clausesSaveButton = New System.Windows.Forms.Button
        Me.clausesTextBox = New System.Windows.Forms.TextBox
        Me.projectNameGroupBox.SuspendLayout()
        Me.frequencyGroupBox.SuspendLayout()
        Me.gasTypeGroupBox.SuspendLayout()
        Me.notesGroupBox.SuspendLayout()
        Me.canvasSizeGroupBox.SuspendLayout()
        CType(Me.blockSizeNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.General_TabPage.SuspendLayout()
        Me.designerGroupBox.SuspendLayout()
        Me.drawingModeGroupBox.SuspendLayout()
        Me.Disclaimer_TabPage.SuspendLayout()
        Me.disclaimerGroupBox.SuspendLayout()
        Me.Clauses_TabPage.SuspendLayout()
        Me.clausesGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'projectNameGroupBox
        '
        Me.projectNameGroupBox.Controls.Add(Me.projectNameTextBox)
        Me.projectNameGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.projectNameGroupBox.Name = "projectNameGroupBox"
        Me.projectNameGroupBox.Size = New System.Drawing.Size(470, 49)
        Me.projectNameGroupBox.TabIndex = 0
        Me.projectNameGroupBox.TabStop = False
        Me.projectNameGroupBox.Tag = "10620"
        Me.projectNameGroupBox.Text = "&Project Name"
        '
        'projectNameTextBox
        '
        Me.projectNameTextBox.Location = New System.Drawing.Point(7, 18)
        Me.projectNameTextBox.MaxLength = 60
        Me.projectNameTextBox.Name = "projectNameTextBox"
        Me.projectNameTextBox.Size = New System.Drawing.Size(457, 19)
        Me.projectNameTextBox.TabIndex = 0
        '
        'frequencyGroupBox
        '
        Me.frequencyGroupBox.Controls.Add(Me.frequencyComboBox)
        Me.frequencyGroupBox.Location = New System.Drawing.Point(8, 167)
        Me.frequencyGroupBox.Name = "frequencyGroupBox"
        Me.frequencyGroupBox.Size = New System.Drawing.Size(89, 50)
        Me.frequencyGroupBox.TabIndex = 1
        Me.frequencyGroupBox.TabStop = False
        Me.frequencyGroupBox.Tag = "10621"
        Me.frequencyGroupBox.Text = "&Frequency"
        '
        'frequencyComboBox
        '
        Me.frequencyComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.frequencyComboBox.FormattingEnabled = True
        Me.frequencyComboBox.Location = New System.Drawing.Point(6, 18)
        Me.frequencyComboBox.Name = "frequencyComboBox"
        Me.frequencyComboBox.Size = New System.Drawing.Size(76, 20)
        Me.frequencyComboBox.TabIndex = 0
        '
        'gasTypeGroupBox
        '
        Me.gasTypeGroupBox.Controls.Add(Me.selectGasTypeCheckBox)
        Me.gasTypeGroupBox.Controls.Add(Me.gasTypeComboBox)
        Me.gasTypeGroupBox.Location = New System.Drawing.Point(103, 167)
        Me.gasTypeGroupBox.Name = "gasTypeGroupBox"
        Me.gasTypeGroupBox.Size = New System.Drawing.Size(211, 50)
        Me.gasTypeGroupBox.TabIndex = 2
        Me.gasTypeGroupBox.TabStop = False
        Me.gasTypeGroupBox.Tag = "10622"
        Me.gasTypeGroupBox.Text = "&Gas Type"
        '
        'selectGasTypeCheckBox
        '
        Me.selectGasTypeCheckBox.AutoSize = True
        Me.selectGasTypeCheckBox.Checked = True
        Me.selectGasTypeCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.selectGasTypeCheckBox.Location = New System.Drawing.Point(6, 22)
        Me.selectGasTypeCheckBox.Name = "selectGasTypeCheckBox"
        Me.selectGasTypeCheckBox.Size = New System.Drawing.Size(109, 16)
        Me.selectGasTypeCheckBox.TabIndex = 2
        Me.selectGasTypeCheckBox.Tag = "10631"
        Me.selectGasTypeCheckBox.Text = "Select Gas Type"
        Me.selectGasTypeCheckBox.UseVisualStyleBackColor = True
        Me.selectGasTypeCheckBox.Visible = False
        '
        'gasTypeComboBox
        '
        Me.gasTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.gasTypeComboBox.FormattingEnabled = True
        Me.gasTypeComboBox.Location = New System.Drawing.Point(6, 18)
        Me.gasTypeComboBox.Name = "gasTypeComboBox"
        Me.gasTypeComboBox.Size = New System.Drawing.Size(199, 20)
        Me.gasTypeComboBox.TabIndex = 0
        '
        'notesGroupBox
        '
        Me.notesGroupBox.Controls.Add(Me._notesInitialValueButton)
        Me.notesGroupBox.Controls.Add(Me._notesSaveButton)
        Me.notesGroupBox.Controls.Add(Me.notesTextBox)
        Me.notesGroupBox.Location = New System.Drawing.Point(8, 227)
        Me.notesGroupBox.Name = "notesGroupBox"
        Me.notesGroupBox.Size = New System.Drawing.Size(470, 96)
        Me.notesGroupBox.TabIndex = 4
        Me.notesGroupBox.TabStop = False
        Me.notesGroupBox.Tag = "10623"
        Me.notesGroupBox.Text = "&Notes"
        '
        '_notesInitialValueButton
        '
        Me._notesInitialValueButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._notesInitialValueButton.Location = New System.Drawing.Point(238, 67)
        Me._notesInitialValueButton.Name = "_notesInitialValueButton"
        Me._notesInitialValueButton.Size = New System.Drawing.Size(110, 23)
        Me._notesInitialValueButton.TabIndex = 1
        Me._notesInitialValueButton.Tag = "10637"
        Me._notesInitialValueButton.Text = "Load Default Value"
        Me._notesInitialValueButton.UseVisualStyleBackColor = True
        '
        '_notesSaveButton
        '
        Me._notesSaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._notesSaveButton.Location = New System.Drawing.Point(354, 67)
        Me._notesSaveButton.Name = "_notesSaveButton"
        Me._notesSaveButton.Size = New System.Drawing.Size(110, 23)
        Me._notesSaveButton.TabIndex = 2
        Me._notesSaveButton.Tag = "10636"
        Me._notesSaveButton.Text = "Set To Default..."
        Me._notesSaveButton.UseVisualStyleBackColor = True
        '
        'notesTextBox
        '
        Me.notesTextBox.Location = New System.Drawing.Point(7, 15)
        Me.notesTextBox.MaxLength = 120
        Me.notesTextBox.Multiline = True
        Me.notesTextBox.Name = "notesTextBox"
        Me.notesTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.notesTextBox.Size = New System.Drawing.Size(457, 43)
        Me.notesTextBox.TabIndex = 0
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(349, 370)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 5
        Me.okButton.Tag = "10520"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(430, 370)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 6
        Me.cancel_Button.Tag = "10521"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'canvasSizeGroupBox
        '
        Me.canvasSizeGroupBox.Controls.Add(Me.Label1)
        Me.canvasSizeGroupBox.Controls.Add(Me.blockSizeNumericUpDown)
        Me.canvasSizeGroupBox.Location = New System.Drawing.Point(320, 167)
        Me.canvasSizeGroupBox.Name = "canvasSizeGroupBox"
        Me.canvasSizeGroupBox.Size = New System.Drawing.Size(158, 50)
        Me.canvasSizeGroupBox.TabIndex = 3
        Me.canvasSizeGroupBox.TabStop = False
        Me.canvasSizeGroupBox.Tag = "10624"
        Me.canvasSizeGroupBox.Text = "&Default Canvas Size"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(74, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = "10660"
        Me.Label1.Text = "Blocks"
        '
        'blockSizeNumericUpDown
        '
        Me.blockSizeNumericUpDown.Location = New System.Drawing.Point(6, 18)
        Me.blockSizeNumericUpDown.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.blockSizeNumericUpDown.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.blockSizeNumericUpDown.Name = "blockSizeNumericUpDown"
        Me.blockSizeNumericUpDown.Size = New System.Drawing.Size(51, 19)
        Me.blockSizeNumericUpDown.TabIndex = 1
        Me.blockSizeNumericUpDown.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.General_TabPage)
        Me.TabControl1.Controls.Add(Me.Disclaimer_TabPage)
        Me.TabControl1.Controls.Add(Me.Clauses_TabPage)
        Me.TabControl1.Location = New System.Drawing.Point(9, 9)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(496, 354)
        Me.TabControl1.TabIndex = 10
        '
        'General_TabPage
        '
        Me.General_TabPage.Controls.Add(Me.designerGroupBox)
        Me.General_TabPage.Controls.Add(Me.projectNameGroupBox)
        Me.General_TabPage.Controls.Add(Me.notesGroupBox)
        Me.General_TabPage.Controls.Add(Me.frequencyGroupBox)
        Me.General_TabPage.Controls.Add(Me.canvasSizeGroupBox)
        Me.General_TabPage.Controls.Add(Me.drawingModeGroupBox)
        Me.General_TabPage.Controls.Add(Me.gasTypeGroupBox)
        Me.General_TabPage.Location = New System.Drawing.Point(4, 22)
        Me.General_TabPage.Name = "General_TabPage"
        Me.General_TabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.General_TabPage.Size = New System.Drawing.Size(488, 328)
        Me.General_TabPage.TabIndex = 0
        Me.General_TabPage.Tag = "10628"
        Me.General_TabPage.Text = "General"
        Me.General_TabPage.UseVisualStyleBackColor = True
        '
        'designerGroupBox
        '
        Me.designerGroupBox.Controls.Add(Me.designerTextBox)
        Me.designerGroupBox.Location = New System.Drawing.Point(8, 56)
        Me.designerGroupBox.Name = "designerGroupBox"
        Me.designerGroupBox.Size = New System.Drawing.Size(470, 49)
        Me.designerGroupBox.TabIndex = 1
        Me.designerGroupBox.TabStop = False
        Me.designerGroupBox.Tag = "10625"
        Me.designerGroupBox.Text = "&Designer"
        '
        'designerTextBox
        '
        Me.designerTextBox.Location = New System.Drawing.Point(7, 18)
        Me.designerTextBox.MaxLength = 60
        Me.designerTextBox.Name = "designerTextBox"
        Me.designerTextBox.Size = New System.Drawing.Size(457, 19)
        Me.designerTextBox.TabIndex = 0
        '
        'drawingModeGroupBox
        '
        Me.drawingModeGroupBox.Controls.Add(Me._floorManagerButton)
        Me.drawingModeGroupBox.Controls.Add(Me.drawingCaptureRadioButton)
        Me.drawingModeGroupBox.Controls.Add(Me.schematicRadioButton)
        Me.drawingModeGroupBox.Location = New System.Drawing.Point(8, 111)
        Me.drawingModeGroupBox.Name = "drawingModeGroupBox"
        Me.drawingModeGroupBox.Size = New System.Drawing.Size(470, 50)
        Me.drawingModeGroupBox.TabIndex = 2
        Me.drawingModeGroupBox.TabStop = False
        Me.drawingModeGroupBox.Tag = "10632"
        Me.drawingModeGroupBox.Text = "D&rawing Mode"
        '
        '_floorManagerButton
        '
        Me._floorManagerButton.Location = New System.Drawing.Point(344, 15)
        Me._floorManagerButton.Name = "_floorManagerButton"
        Me._floorManagerButton.Size = New System.Drawing.Size(100, 23)
        Me._floorManagerButton.TabIndex = 1
        Me._floorManagerButton.Tag = "10635"
        Me._floorManagerButton.Text = "Regist Floors..."
        Me._floorManagerButton.UseVisualStyleBackColor = True
        '
        'drawingCaptureRadioButton
        '
        Me.drawingCaptureRadioButton.AutoSize = True
        Me.drawingCaptureRadioButton.Location = New System.Drawing.Point(167, 18)
        Me.drawingCaptureRadioButton.Name = "drawingCaptureRadioButton"
        Me.drawingCaptureRadioButton.Size = New System.Drawing.Size(139, 16)
        Me.drawingCaptureRadioButton.TabIndex = 0
        Me.drawingCaptureRadioButton.TabStop = True
        Me.drawingCaptureRadioButton.Tag = "10634"
        Me.drawingCaptureRadioButton.Text = "Drawing Capture Mode"
        Me.drawingCaptureRadioButton.UseVisualStyleBackColor = True
        '
        'schematicRadioButton
        '
        Me.schematicRadioButton.AutoSize = True
        Me.schematicRadioButton.Location = New System.Drawing.Point(15, 18)
        Me.schematicRadioButton.Name = "schematicRadioButton"
        Me.schematicRadioButton.Size = New System.Drawing.Size(107, 16)
        Me.schematicRadioButton.TabIndex = 0
        Me.schematicRadioButton.TabStop = True
        Me.schematicRadioButton.Tag = "10633"
        Me.schematicRadioButton.Text = "Schematic Mode"
        Me.schematicRadioButton.UseVisualStyleBackColor = True
        '
        'Disclaimer_TabPage
        '
        Me.Disclaimer_TabPage.Controls.Add(Me.disclaimerGroupBox)
        Me.Disclaimer_TabPage.Location = New System.Drawing.Point(4, 22)
        Me.Disclaimer_TabPage.Name = "Disclaimer_TabPage"
        Me.Disclaimer_TabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.Disclaimer_TabPage.Size = New System.Drawing.Size(488, 328)
        Me.Disclaimer_TabPage.TabIndex = 1
        Me.Disclaimer_TabPage.Tag = "10629"
        Me.Disclaimer_TabPage.Text = "Disclaimer"
        Me.Disclaimer_TabPage.UseVisualStyleBackColor = True
        '
        'disclaimerGroupBox
        '
        Me.disclaimerGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.disclaimerGroupBox.Controls.Add(Me._disclaimerInitialValueButton)
        Me.disclaimerGroupBox.Controls.Add(Me._disclaimerSaveButton)
        Me.disclaimerGroupBox.Controls.Add(Me.disclaimerTextBox)
        Me.disclaimerGroupBox.Location = New System.Drawing.Point(6, 6)
        Me.disclaimerGroupBox.Name = "disclaimerGroupBox"
        Me.disclaimerGroupBox.Size = New System.Drawing.Size(476, 316)
        Me.disclaimerGroupBox.TabIndex = 5
        Me.disclaimerGroupBox.TabStop = False
        Me.disclaimerGroupBox.Tag = "10626"
        Me.disclaimerGroupBox.Text = "&Disclaimer"
        '
        '_disclaimerInitialValueButton
        '
        Me._disclaimerInitialValueButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._disclaimerInitialValueButton.Location = New System.Drawing.Point(244, 287)
        Me._disclaimerInitialValueButton.Name = "_disclaimerInitialValueButton"
        Me._disclaimerInitialValueButton.Size = New System.Drawing.Size(110, 23)
        Me._disclaimerInitialValueButton.TabIndex = 1
        Me._disclaimerInitialValueButton.Tag = "10637"
        Me._disclaimerInitialValueButton.Text = "Load Default Value"
        Me._disclaimerInitialValueButton.UseVisualStyleBackColor = True
        '
        '_disclaimerSaveButton
        '
        Me._disclaimerSaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._disclaimerSaveButton.Location = New System.Drawing.Point(360, 287)
        Me._disclaimerSaveButton.Name = "_disclaimerSaveButton"
        Me._disclaimerSaveButton.Size = New System.Drawing.Size(110, 23)
        Me._disclaimerSaveButton.TabIndex = 2
        Me._disclaimerSaveButton.Tag = "10636"
        Me._disclaimerSaveButton.Text = "Set To Default..."
        Me._disclaimerSaveButton.UseVisualStyleBackColor = True
        '
        'disclaimerTextBox
        '
        Me.disclaimerTextBox.AcceptsReturn = True
        Me.disclaimerTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.disclaimerTextBox.Location = New System.Drawing.Point(6, 18)
        Me.disclaimerTextBox.MaxLength = 3000
        Me.disclaimerTextBox.Multiline = True
        Me.disclaimerTextBox.Name = "disclaimerTextBox"
        Me.disclaimerTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.disclaimerTextBox.Size = New System.Drawing.Size(464, 263)
        Me.disclaimerTextBox.TabIndex = 0
        Me.disclaimerTextBox.Tag = ""
        '
        'Clauses_TabPage
        '
        Me.Clauses_TabPage.Controls.Add(Me.clausesGroupBox)
        Me.Clauses_TabPage.Location = New System.Drawing.Point(4, 22)
        Me.Clauses_TabPage.Name = "Clauses_TabPage"
        Me.Clauses_TabPage.Padding = New System.Windows.Forms.Padding(3)
        Me.Clauses_TabPage.Size = New System.Drawing.Size(488, 328)
        Me.Clauses_TabPage.TabIndex = 2
        Me.Clauses_TabPage.Tag = "10630"
        Me.Clauses_TabPage.Text = "Clauses"
        Me.Clauses_TabPage.UseVisualStyleBackColor = True
        '
        'clausesGroupBox
        '
        Me.clausesGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clausesGroupBox.Controls.Add(Me._clausesInitialValueButton)
        Me.clausesGroupBox.Controls.Add(Me._clausesSaveButton)
        Me.clausesGroupBox.Controls.Add(Me.clausesTextBox)
        Me.clausesGroupBox.Location = New System.Drawing.Point(6, 6)
        Me.clausesGroupBox.Name = "clausesGroupBox"
        Me.clausesGroupBox.Size = New System.Drawing.Size(476, 316)
        Me.clausesGroupBox.TabIndex = 6
        Me.clausesGroupBox.TabStop = False
        Me.clausesGroupBox.Tag = "10627"
        Me.clausesGroupBox.Text = "&Clauses"
        '
        '_clausesInitialValueButton
        '
        Me._clausesInitialValueButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._clausesInitialValueButton.Location = New System.Drawing.Point(244, 287)
        Me._clausesInitialValueButton.Name = "_clausesInitialValueButton"
        Me._clausesInitialValueButton.Size = New System.Drawing.Size(110, 23)
        Me._clausesInitialValueButton.TabIndex = 1
        Me._clausesInitialValueButton.Tag = "10637"
        Me._clausesInitialValueButton.Text = "Set Default Value"
        Me._clausesInitialValueButton.UseVisualStyleBackColor = True
        '
        '_clausesSaveButton
        '
        Me._clausesSaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._clausesSaveButton.Location = New System.Drawing.Point(360, 287)
        Me._clausesSaveButton.Name = "_clausesSaveButton"
        Me._clausesSaveButton.Size = New System.Drawing.Size(110, 23)
        Me._clausesSaveButton.TabIndex = 2
        Me._clausesSaveButton.Tag = "10636"
        Me._clausesSaveButton.Text = "Set To Default..."
        Me._clausesSaveButton.UseVisualStyleBackColor = True
        '
        'clausesTextBox
        '
        Me.clausesTextBox.AcceptsReturn = True
        Me.clausesTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clausesTextBox.Location = New System.Drawing.Point(6, 18)
        Me.clausesTextBox.MaxLength = 3000
        Me.clausesTextBox.Multiline = True
        Me.clausesTextBox.Name = "clausesTextBox"
        Me.clausesTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.clausesTextBox.Size = New System.Drawing.Size(464, 263)
        Me.clausesTextBox.TabIndex = 0
        Me.clausesTextBox.Tag = ""
        '
        'filePropertyDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(514, 402)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "filePropertyDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "10500"
        Me.Text = "File Property"
        Me.projectNameGroupBox.ResumeLayout(False)
        Me.projectNameGroupBox.PerformLayout()
        Me.frequencyGroupBox.ResumeLayout(False)
        Me.gasTypeGroupBox.ResumeLayout(False)
        Me.gasTypeGroupBox.PerformLayout()
        Me.notesGroupBox.ResumeLayout(False)
        Me.notesGroupBox.PerformLayout()
        Me.canvasSizeGroupBox.ResumeLayout(False)
        Me.canvasSizeGroupBox.PerformLayout()
        CType(Me.blockSizeNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.General_TabPage.ResumeLayout(False)
        Me.designerGroupBox.ResumeLayout(False)
        Me.designerGroupBox.PerformLayout()
        Me.drawingModeGroupBox.ResumeLayout(False)
        Me.drawingModeGroupBox.PerformLayout()
        Me.Disclaimer_TabPage.ResumeLayout(False)
        Me.disclaimerGroupBox.ResumeLayout(False)
        Me.disclaimerGroupBox.PerformLayout()
        Me.Clauses_TabPage.ResumeLayout(False)
        Me.clausesGroupBox.ResumeLayout(False)
        Me.clausesGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents projectNameGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents projectNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents frequencyGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents frequencyComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents gasTypeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents gasTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents notesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents notesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents canvasSizeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents blockSizeNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents General_TabPage As System.Windows.Forms.TabPage
    Friend WithEvents Disclaimer_TabPage As System.Windows.Forms.TabPage
    Friend WithEvents disclaimerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents disclaimerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Clauses_TabPage As System.Windows.Forms.TabPage
    Friend WithEvents clausesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents clausesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents designerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents designerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents drawingModeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents drawingCaptureRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents schematicRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents selectGasTypeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _floorManagerButton As System.Windows.Forms.Button
    Friend WithEvents _notesSaveButton As System.Windows.Forms.Button
    Friend WithEvents _disclaimerSaveButton As System.Windows.Forms.Button
    Friend WithEvents _clausesSaveButton As System.Windows.Forms.Button
    Friend WithEvents _notesInitialValueButton As System.Windows.Forms.Button
    Friend WithEvents _disclaimerInitialValueButton As System.Windows.Forms.Button
    Friend WithEvents _clausesInitialValueButton As System.Windows.Forms.Button
End Class
End Namespace
