Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommentSettingsDialog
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
        Me.setObjectGroupBox = New System.Windows.Forms.GroupBox()
        Me.indoorUnitRadioButton = New System.Windows.Forms.RadioButton()
        Me.outdoorUnitRadioButton = New System.Windows.Forms.RadioButton()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.unitPictureBox = New System.Windows.Forms.PictureBox()
        Me.alignWithGridCheckBox = New System.Windows.Forms.CheckBox()
        Me.explanationLabel = New System.Windows.Forms.Label()
        Me.setObjectGroupBox.SuspendLayout()
        CType(Me.unitPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'setObjectGroupBox
        '
        Me.setObjectGroupBox.Controls.Add(Me.indoorUnitRadioButton)
        Me.setObjectGroupBox.Controls.Add(Me.outdoorUnitRadioButton)
        Me.setObjectGroupBox.Location = New System.Drawing.Point(6, 2)
        Me.setObjectGroupBox.Name = "setObjectGroupBox"
        Me.setObjectGroupBox.Size = New System.Drawing.Size(251, 40)
        Me.setObjectGroupBox.TabIndex = 0
        Me.setObjectGroupBox.TabStop = False
        Me.setObjectGroupBox.Tag = "21560"
        Me.setObjectGroupBox.Text = "xxx"
        '
        'indoorUnitRadioButton
        '
        Me.indoorUnitRadioButton.AutoSize = True
        Me.indoorUnitRadioButton.Location = New System.Drawing.Point(114, 16)
        Me.indoorUnitRadioButton.Name = "indoorUnitRadioButton"
        Me.indoorUnitRadioButton.Size = New System.Drawing.Size(41, 16)
        Me.indoorUnitRadioButton.TabIndex = 1
        Me.indoorUnitRadioButton.TabStop = True
        Me.indoorUnitRadioButton.Tag = "21562"
        Me.indoorUnitRadioButton.Text = "xxx"
        Me.indoorUnitRadioButton.UseVisualStyleBackColor = True
        '
        'outdoorUnitRadioButton
        '
        Me.outdoorUnitRadioButton.AutoSize = True
        Me.outdoorUnitRadioButton.Location = New System.Drawing.Point(10, 16)
        Me.outdoorUnitRadioButton.Name = "outdoorUnitRadioButton"
        Me.outdoorUnitRadioButton.Size = New System.Drawing.Size(41, 16)
        Me.outdoorUnitRadioButton.TabIndex = 0
        Me.outdoorUnitRadioButton.TabStop = True
        Me.outdoorUnitRadioButton.Tag = "21561"
        Me.outdoorUnitRadioButton.Text = "xxx"
        Me.outdoorUnitRadioButton.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(266, 11)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(70, 23)
        Me.okButton.TabIndex = 1
        Me.okButton.Tag = "21520"
        Me.okButton.Text = "xxx"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.Location = New System.Drawing.Point(266, 40)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(70, 23)
        Me.cancel_Button.TabIndex = 2
        Me.cancel_Button.Tag = "21521"
        Me.cancel_Button.Text = "xxx"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'unitPictureBox
        '
        Me.unitPictureBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.unitPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.unitPictureBox.Location = New System.Drawing.Point(6, 48)
        Me.unitPictureBox.Name = "unitPictureBox"
        Me.unitPictureBox.Size = New System.Drawing.Size(251, 251)
        Me.unitPictureBox.TabIndex = 3
        Me.unitPictureBox.TabStop = False
        '
        'alignWithGridCheckBox
        '
        Me.alignWithGridCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.alignWithGridCheckBox.AutoSize = True
        Me.alignWithGridCheckBox.Location = New System.Drawing.Point(263, -8)
        Me.alignWithGridCheckBox.Name = "alignWithGridCheckBox"
        Me.alignWithGridCheckBox.Size = New System.Drawing.Size(42, 16)
        Me.alignWithGridCheckBox.TabIndex = 4
        Me.alignWithGridCheckBox.Tag = "21540"
        Me.alignWithGridCheckBox.Text = "xxx"
        Me.alignWithGridCheckBox.UseVisualStyleBackColor = True
        Me.alignWithGridCheckBox.Visible = False
        '
        'explanationLabel
        '
        Me.explanationLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.explanationLabel.Location = New System.Drawing.Point(4, 302)
        Me.explanationLabel.Name = "explanationLabel"
        Me.explanationLabel.Size = New System.Drawing.Size(339, 29)
        Me.explanationLabel.TabIndex = 5
        Me.explanationLabel.Tag = "21663"
        Me.explanationLabel.Text = "xxx"
        '
        'CommentSettingsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(345, 334)
        Me.Controls.Add(Me.explanationLabel)
        Me.Controls.Add(Me.alignWithGridCheckBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.unitPictureBox)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.setObjectGroupBox)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CommentSettingsDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "21500"
        Me.Text = "xxx"
        Me.setObjectGroupBox.ResumeLayout(False)
        Me.setObjectGroupBox.PerformLayout()
        CType(Me.unitPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents setObjectGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents indoorUnitRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents outdoorUnitRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents unitPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents alignWithGridCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents explanationLabel As System.Windows.Forms.Label
End Class
End Namespace
