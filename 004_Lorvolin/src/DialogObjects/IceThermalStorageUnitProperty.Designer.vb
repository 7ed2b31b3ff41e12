Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IceThermalStorageUnitProperty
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
        Me.typeLabel = New System.Windows.Forms.Label()
        Me.modelNameLabel = New System.Windows.Forms.Label()
        Me.roomNameLabel = New System.Windows.Forms.Label()
        Me.drawingNoLabel = New System.Windows.Forms.Label()
        Me.imageLabel = New System.Windows.Forms.Label()
        Me.iceYhermalStorageUnitLabel = New System.Windows.Forms.Label()
        Me.modelNameComboBox = New System.Windows.Forms.ComboBox()
        Me.roomNameTextBox = New System.Windows.Forms.TextBox()
        Me.drawingNumberTextBox = New System.Windows.Forms.TextBox()
        Me.imagePictureBox = New System.Windows.Forms.PictureBox()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.settingGroupBox = New System.Windows.Forms.GroupBox()
        CType(Me.imagePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.settingGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'typeLabel
        '
        Me.typeLabel.AutoSize = True
        Me.typeLabel.Location = New System.Drawing.Point(11, 19)
        Me.typeLabel.Name = "typeLabel"
        Me.typeLabel.Size = New System.Drawing.Size(23, 12)
        Me.typeLabel.TabIndex = 0
        Me.typeLabel.Tag = "16660"
        Me.typeLabel.Text = "xxx"
        '
        'modelNameLabel
        '
        Me.modelNameLabel.AutoSize = True
        Me.modelNameLabel.Location = New System.Drawing.Point(11, 41)
        Me.modelNameLabel.Name = "modelNameLabel"
        Me.modelNameLabel.Size = New System.Drawing.Size(23, 12)
        Me.modelNameLabel.TabIndex = 2
        Me.modelNameLabel.Tag = "16661"
        Me.modelNameLabel.Text = "xxx"
        '
        'roomNameLabel
        '
        Me.roomNameLabel.AutoSize = True
        Me.roomNameLabel.Location = New System.Drawing.Point(11, 67)
        Me.roomNameLabel.Name = "roomNameLabel"
        Me.roomNameLabel.Size = New System.Drawing.Size(23, 12)
        Me.roomNameLabel.TabIndex = 4
        Me.roomNameLabel.Tag = "16662"
        Me.roomNameLabel.Text = "xxx"
        '
        'drawingNoLabel
        '
        Me.drawingNoLabel.AutoSize = True
        Me.drawingNoLabel.Location = New System.Drawing.Point(11, 92)
        Me.drawingNoLabel.Name = "drawingNoLabel"
        Me.drawingNoLabel.Size = New System.Drawing.Size(23, 12)
        Me.drawingNoLabel.TabIndex = 6
        Me.drawingNoLabel.Tag = "16663"
        Me.drawingNoLabel.Text = "xxx"
        '
        'imageLabel
        '
        Me.imageLabel.Location = New System.Drawing.Point(253, 74)
        Me.imageLabel.Name = "imageLabel"
        Me.imageLabel.Size = New System.Drawing.Size(71, 15)
        Me.imageLabel.TabIndex = 3
        Me.imageLabel.Tag = "16664"
        Me.imageLabel.Text = "xxx"
        Me.imageLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'iceYhermalStorageUnitLabel
        '
        Me.iceYhermalStorageUnitLabel.AutoSize = True
        Me.iceYhermalStorageUnitLabel.Location = New System.Drawing.Point(71, 19)
        Me.iceYhermalStorageUnitLabel.Name = "iceYhermalStorageUnitLabel"
        Me.iceYhermalStorageUnitLabel.Size = New System.Drawing.Size(23, 12)
        Me.iceYhermalStorageUnitLabel.TabIndex = 1
        Me.iceYhermalStorageUnitLabel.Tag = "16665"
        Me.iceYhermalStorageUnitLabel.Text = "xxx"
        '
        'modelNameComboBox
        '
        Me.modelNameComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.modelNameComboBox.FormattingEnabled = True
        Me.modelNameComboBox.Location = New System.Drawing.Point(73, 38)
        Me.modelNameComboBox.Name = "modelNameComboBox"
        Me.modelNameComboBox.Size = New System.Drawing.Size(146, 20)
        Me.modelNameComboBox.TabIndex = 3
        '
        'roomNameTextBox
        '
        Me.roomNameTextBox.Location = New System.Drawing.Point(73, 64)
        Me.roomNameTextBox.Name = "roomNameTextBox"
        Me.roomNameTextBox.Size = New System.Drawing.Size(146, 19)
        Me.roomNameTextBox.TabIndex = 5
        '
        'drawingNumberTextBox
        '
        Me.drawingNumberTextBox.Location = New System.Drawing.Point(73, 89)
        Me.drawingNumberTextBox.Name = "drawingNumberTextBox"
        Me.drawingNumberTextBox.Size = New System.Drawing.Size(146, 19)
        Me.drawingNumberTextBox.TabIndex = 7
        '
        'imagePictureBox
        '
        Me.imagePictureBox.BackColor = System.Drawing.Color.White
        Me.imagePictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.imagePictureBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.imagePictureBox.Location = New System.Drawing.Point(252, 92)
        Me.imagePictureBox.Name = "imagePictureBox"
        Me.imagePictureBox.Size = New System.Drawing.Size(71, 45)
        Me.imagePictureBox.TabIndex = 9
        Me.imagePictureBox.TabStop = False
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(252, 12)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(71, 23)
        Me.okButton.TabIndex = 1
        Me.okButton.Tag = "16520"
        Me.okButton.Text = "xxx"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(252, 38)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(71, 23)
        Me.cancel_Button.TabIndex = 2
        Me.cancel_Button.Tag = "16521"
        Me.cancel_Button.Text = "xxx"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'settingGroupBox
        '
        Me.settingGroupBox.Controls.Add(Me.roomNameTextBox)
        Me.settingGroupBox.Controls.Add(Me.typeLabel)
        Me.settingGroupBox.Controls.Add(Me.modelNameLabel)
        Me.settingGroupBox.Controls.Add(Me.roomNameLabel)
        Me.settingGroupBox.Controls.Add(Me.drawingNumberTextBox)
        Me.settingGroupBox.Controls.Add(Me.drawingNoLabel)
        Me.settingGroupBox.Controls.Add(Me.iceYhermalStorageUnitLabel)
        Me.settingGroupBox.Controls.Add(Me.modelNameComboBox)
        Me.settingGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.settingGroupBox.Name = "settingGroupBox"
        Me.settingGroupBox.Size = New System.Drawing.Size(229, 134)
        Me.settingGroupBox.TabIndex = 0
        Me.settingGroupBox.TabStop = False
        Me.settingGroupBox.Tag = ""
        '
        'IceThermalStorageUnitProperty
        '
        Me.ClientSize = New System.Drawing.Size(335, 149)
        Me.Controls.Add(Me.settingGroupBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.imagePictureBox)
        Me.Controls.Add(Me.imageLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "IceThermalStorageUnitProperty"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "16500"
        Me.Text = "xxx"
        CType(Me.imagePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.settingGroupBox.ResumeLayout(False)
        Me.settingGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents settingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents typeLabel As System.Windows.Forms.Label
    Friend WithEvents modelNameLabel As System.Windows.Forms.Label
    Friend WithEvents roomNameLabel As System.Windows.Forms.Label
    Friend WithEvents drawingNoLabel As System.Windows.Forms.Label
    Friend WithEvents imageLabel As System.Windows.Forms.Label
    Friend WithEvents iceYhermalStorageUnitLabel As System.Windows.Forms.Label
    Friend WithEvents modelNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents roomNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents drawingNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents imagePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
End Class
End Namespace
