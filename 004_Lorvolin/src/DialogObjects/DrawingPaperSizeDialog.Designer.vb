Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrawingPaperSizeDialog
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
        Me._okButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me.paperGroupBox = New System.Windows.Forms.GroupBox()
        Me._paperOrientationPortraitRadioButton = New System.Windows.Forms.RadioButton()
        Me._paperOrientationLandscapeRadioButton = New System.Windows.Forms.RadioButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me._paperHeightTextBox = New System.Windows.Forms.TextBox()
        Me._paperWidthTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._paperComboBox = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._fixedButton = New System.Windows.Forms.Button()
        Me.scaleGroupBox = New System.Windows.Forms.GroupBox()
        Me._scaleComboBox = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.paperGroupBox.SuspendLayout()
        Me.scaleGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(159, 192)
        Me._okButton.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(98, 30)
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "OK"
        Me._okButton.UseVisualStyleBackColor = True
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(265, 192)
        Me._cancelButton.Margin = New System.Windows.Forms.Padding(8, 8, 0, 0)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(98, 30)
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Tag = "85011"
        Me._cancelButton.Text = "キャンセル"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        'paperGroupBox
        '
        Me.paperGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.paperGroupBox.Controls.Add(Me._paperOrientationPortraitRadioButton)
        Me.paperGroupBox.Controls.Add(Me._paperOrientationLandscapeRadioButton)
        Me.paperGroupBox.Controls.Add(Me.Label9)
        Me.paperGroupBox.Controls.Add(Me.Label5)
        Me.paperGroupBox.Controls.Add(Me.Label4)
        Me.paperGroupBox.Controls.Add(Me._paperHeightTextBox)
        Me.paperGroupBox.Controls.Add(Me._paperWidthTextBox)
        Me.paperGroupBox.Controls.Add(Me.Label8)
        Me.paperGroupBox.Controls.Add(Me.Label7)
        Me.paperGroupBox.Controls.Add(Me.Label3)
        Me.paperGroupBox.Controls.Add(Me.Label2)
        Me.paperGroupBox.Controls.Add(Me._paperComboBox)
        Me.paperGroupBox.Controls.Add(Me.Label1)
        Me.paperGroupBox.Location = New System.Drawing.Point(8, 8)
        Me.paperGroupBox.Name = "paperGroupBox"
        Me.paperGroupBox.Size = New System.Drawing.Size(355, 116)
        Me.paperGroupBox.TabIndex = 0
        Me.paperGroupBox.TabStop = False
        Me.paperGroupBox.Tag = "85001"
        Me.paperGroupBox.Text = "用紙"
        '
        '_paperOrientationPortraitRadioButton
        '
        Me._paperOrientationPortraitRadioButton.AutoSize = True
        Me._paperOrientationPortraitRadioButton.Location = New System.Drawing.Point(191, 52)
        Me._paperOrientationPortraitRadioButton.Name = "_paperOrientationPortraitRadioButton"
        Me._paperOrientationPortraitRadioButton.Size = New System.Drawing.Size(58, 19)
        Me._paperOrientationPortraitRadioButton.TabIndex = 4
        Me._paperOrientationPortraitRadioButton.TabStop = True
        Me._paperOrientationPortraitRadioButton.Tag = "85005"
        Me._paperOrientationPortraitRadioButton.Text = "縦置き"
        Me._paperOrientationPortraitRadioButton.UseVisualStyleBackColor = True
        '
        '_paperOrientationLandscapeRadioButton
        '
        Me._paperOrientationLandscapeRadioButton.AutoSize = True
        Me._paperOrientationLandscapeRadioButton.Location = New System.Drawing.Point(93, 52)
        Me._paperOrientationLandscapeRadioButton.Name = "_paperOrientationLandscapeRadioButton"
        Me._paperOrientationLandscapeRadioButton.Size = New System.Drawing.Size(58, 19)
        Me._paperOrientationLandscapeRadioButton.TabIndex = 3
        Me._paperOrientationLandscapeRadioButton.TabStop = True
        Me._paperOrientationLandscapeRadioButton.Tag = "85004"
        Me._paperOrientationLandscapeRadioButton.Text = "横置き"
        Me._paperOrientationLandscapeRadioButton.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(160, 86)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(31, 15)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "mm"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(315, 86)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 15)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "mm"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(189, 86)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 15)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "×"
        '
        '_paperHeightTextBox
        '
        Me._paperHeightTextBox.Location = New System.Drawing.Point(259, 83)
        Me._paperHeightTextBox.Name = "_paperHeightTextBox"
        Me._paperHeightTextBox.Size = New System.Drawing.Size(50, 23)
        Me._paperHeightTextBox.TabIndex = 11
        '
        '_paperWidthTextBox
        '
        Me._paperWidthTextBox.Location = New System.Drawing.Point(104, 83)
        Me._paperWidthTextBox.Name = "_paperWidthTextBox"
        Me._paperWidthTextBox.Size = New System.Drawing.Size(50, 23)
        Me._paperWidthTextBox.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(212, 86)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(43, 15)
        Me.Label8.TabIndex = 10
        Me.Label8.Tag = "85008"
        Me.Label8.Text = "縦方向"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(57, 86)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 15)
        Me.Label7.TabIndex = 6
        Me.Label7.Tag = "85007"
        Me.Label7.Text = "横方向"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 86)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Tag = "85006"
        Me.Label3.Text = "サイズ:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Tag = "85003"
        Me.Label2.Text = "向き:"
        '
        '_paperComboBox
        '
        Me._paperComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._paperComboBox.FormattingEnabled = True
        Me._paperComboBox.Location = New System.Drawing.Point(55, 19)
        Me._paperComboBox.Name = "_paperComboBox"
        Me._paperComboBox.Size = New System.Drawing.Size(157, 23)
        Me._paperComboBox.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "85002"
        Me.Label1.Text = "種類:"
        '
        '_fixedButton
        '
        Me._fixedButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._fixedButton.Location = New System.Drawing.Point(8, 192)
        Me._fixedButton.Name = "_fixedButton"
        Me._fixedButton.Size = New System.Drawing.Size(115, 30)
        Me._fixedButton.TabIndex = 2
        Me._fixedButton.Tag = "85010"
        Me._fixedButton.Text = "既定値に設定..."
        Me._fixedButton.UseVisualStyleBackColor = True
        Me._fixedButton.Visible = False
        '
        'scaleGroupBox
        '
        Me.scaleGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scaleGroupBox.Controls.Add(Me._scaleComboBox)
        Me.scaleGroupBox.Controls.Add(Me.Label6)
        Me.scaleGroupBox.Location = New System.Drawing.Point(8, 130)
        Me.scaleGroupBox.Name = "scaleGroupBox"
        Me.scaleGroupBox.Size = New System.Drawing.Size(355, 50)
        Me.scaleGroupBox.TabIndex = 1
        Me.scaleGroupBox.TabStop = False
        Me.scaleGroupBox.Tag = "85009"
        Me.scaleGroupBox.Text = "図面スケール"
        '
        '_scaleComboBox
        '
        Me._scaleComboBox.FormattingEnabled = True
        Me._scaleComboBox.Location = New System.Drawing.Point(57, 19)
        Me._scaleComboBox.Name = "_scaleComboBox"
        Me._scaleComboBox.Size = New System.Drawing.Size(65, 23)
        Me._scaleComboBox.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(34, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "1  ／"
        '
        'DrawingPaperSizeDialog
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(371, 230)
        Me.Controls.Add(Me.paperGroupBox)
        Me.Controls.Add(Me._fixedButton)
        Me.Controls.Add(Me.scaleGroupBox)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DrawingPaperSizeDialog"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "85000"
        Me.Text = "図面用紙設定"
        Me.paperGroupBox.ResumeLayout(False)
        Me.paperGroupBox.PerformLayout()
        Me.scaleGroupBox.ResumeLayout(False)
        Me.scaleGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents scaleGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents _scaleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents paperGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _paperComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents _paperHeightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _paperWidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents _paperOrientationPortraitRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _paperOrientationLandscapeRadioButton As System.Windows.Forms.RadioButton
    Private WithEvents _fixedButton As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
End Namespace
