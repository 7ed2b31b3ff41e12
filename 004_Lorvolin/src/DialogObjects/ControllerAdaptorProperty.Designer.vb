Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControllerAdaptorProperty
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            _root = Nothing
            _document = Nothing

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
        Me.okButton = New System.Windows.Forms.Button
        Me.racWifiCheckBox = New System.Windows.Forms.CheckBox
        Me.optionGroupBox = New System.Windows.Forms.GroupBox
        Me.modelGroupBox = New System.Windows.Forms.GroupBox
        Me.modelNumberTextBox = New System.Windows.Forms.TextBox
        Me.categoryNameTextBox = New System.Windows.Forms.TextBox
        Me.ModelNumberLabel = New System.Windows.Forms.Label
        Me.categoryNameLabel = New System.Windows.Forms.Label
        Me._cancelButton = New System.Windows.Forms.Button
        Me.optionGroupBox.SuspendLayout()
        Me.modelGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(97, 177)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 0
        Me.okButton.Tag = "86505"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'racWifiCheckBox
        '
        Me.racWifiCheckBox.AutoSize = True
        Me.racWifiCheckBox.Location = New System.Drawing.Point(31, 18)
        Me.racWifiCheckBox.Name = "racWifiCheckBox"
        Me.racWifiCheckBox.Size = New System.Drawing.Size(95, 16)
        Me.racWifiCheckBox.TabIndex = 1
        Me.racWifiCheckBox.Text = "Add RAC Wifi"
        Me.racWifiCheckBox.UseVisualStyleBackColor = True
        '
        'optionGroupBox
        '
        Me.optionGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optionGroupBox.Controls.Add(Me.racWifiCheckBox)
        Me.optionGroupBox.Location = New System.Drawing.Point(12, 119)
        Me.optionGroupBox.Name = "optionGroupBox"
        Me.optionGroupBox.Size = New System.Drawing.Size(241, 46)
        Me.optionGroupBox.TabIndex = 2
        Me.optionGroupBox.TabStop = False
        Me.optionGroupBox.Tag = "86504"
        Me.optionGroupBox.Text = "Option"
        '
        'modelGroupBox
        '
        Me.modelGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.modelGroupBox.Controls.Add(Me.modelNumberTextBox)
        Me.modelGroupBox.Controls.Add(Me.categoryNameTextBox)
        Me.modelGroupBox.Controls.Add(Me.ModelNumberLabel)
        Me.modelGroupBox.Controls.Add(Me.categoryNameLabel)
        Me.modelGroupBox.Location = New System.Drawing.Point(12, 9)
        Me.modelGroupBox.Name = "modelGroupBox"
        Me.modelGroupBox.Size = New System.Drawing.Size(241, 104)
        Me.modelGroupBox.TabIndex = 3
        Me.modelGroupBox.TabStop = False
        Me.modelGroupBox.Tag = "86501"
        Me.modelGroupBox.Text = "Model"
        '
        'modelNumberTextBox
        '
        Me.modelNumberTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.modelNumberTextBox.Location = New System.Drawing.Point(31, 74)
        Me.modelNumberTextBox.Name = "modelNumberTextBox"
        Me.modelNumberTextBox.ReadOnly = True
        Me.modelNumberTextBox.Size = New System.Drawing.Size(193, 19)
        Me.modelNumberTextBox.TabIndex = 3
        '
        'categoryNameTextBox
        '
        Me.categoryNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.categoryNameTextBox.Location = New System.Drawing.Point(31, 30)
        Me.categoryNameTextBox.Name = "categoryNameTextBox"
        Me.categoryNameTextBox.ReadOnly = True
        Me.categoryNameTextBox.Size = New System.Drawing.Size(193, 19)
        Me.categoryNameTextBox.TabIndex = 2
        '
        'ModelNumberLabel
        '
        Me.ModelNumberLabel.AutoSize = True
        Me.ModelNumberLabel.Location = New System.Drawing.Point(15, 59)
        Me.ModelNumberLabel.Name = "ModelNumberLabel"
        Me.ModelNumberLabel.Size = New System.Drawing.Size(74, 12)
        Me.ModelNumberLabel.TabIndex = 1
        Me.ModelNumberLabel.Tag = "86503"
        Me.ModelNumberLabel.Text = "ModelNumber"
        '
        'categoryNameLabel
        '
        Me.categoryNameLabel.AutoSize = True
        Me.categoryNameLabel.Location = New System.Drawing.Point(15, 15)
        Me.categoryNameLabel.Name = "categoryNameLabel"
        Me.categoryNameLabel.Size = New System.Drawing.Size(30, 12)
        Me.categoryNameLabel.TabIndex = 0
        Me.categoryNameLabel.Tag = "86502"
        Me.categoryNameLabel.Text = "Type"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(178, 177)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Tag = "86506"
        Me._cancelButton.Text = "Cancel"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        'ControllerAdaptorProperty
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(265, 209)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me.modelGroupBox)
        Me.Controls.Add(Me.optionGroupBox)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ControllerAdaptorProperty"
        Me.Tag = "86500"
        Me.Text = "ControllerAdaptorProperty"
        Me.optionGroupBox.ResumeLayout(False)
        Me.optionGroupBox.PerformLayout()
        Me.modelGroupBox.ResumeLayout(False)
        Me.modelGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents racWifiCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents optionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents modelGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ModelNumberLabel As System.Windows.Forms.Label
    Friend WithEvents categoryNameLabel As System.Windows.Forms.Label
    Friend WithEvents modelNumberTextBox As System.Windows.Forms.TextBox
    Friend WithEvents categoryNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
End Class
End Namespace
