Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AngleInputDialog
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

    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cancel_Button = New System.Windows.Forms.Button
        Me.okButton = New System.Windows.Forms.Button
        Me.angleGroupBox = New System.Windows.Forms.GroupBox
        Me.angleTextBox = New System.Windows.Forms.TextBox
        Me.angleLabel = New System.Windows.Forms.Label
        Me.angleGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(123, 70)
        Me.cancel_Button.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 2
        Me.cancel_Button.Tag = "10521"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(42, 70)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 1
        Me.okButton.Tag = "10520"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'angleGroupBox
        '
        Me.angleGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.angleGroupBox.Controls.Add(Me.angleTextBox)
        Me.angleGroupBox.Controls.Add(Me.angleLabel)
        Me.angleGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.angleGroupBox.Name = "angleGroupBox"
        Me.angleGroupBox.Size = New System.Drawing.Size(183, 49)
        Me.angleGroupBox.TabIndex = 0
        Me.angleGroupBox.TabStop = False
        Me.angleGroupBox.Tag = "83501"
        Me.angleGroupBox.Text = "角度"
        '
        'angleTextBox
        '
        Me.angleTextBox.Location = New System.Drawing.Point(41, 18)
        Me.angleTextBox.Name = "angleTextBox"
        Me.angleTextBox.Size = New System.Drawing.Size(39, 19)
        Me.angleTextBox.TabIndex = 0
        Me.angleTextBox.Text = "0"
        Me.angleTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'angleLabel
        '
        Me.angleLabel.AutoSize = True
        Me.angleLabel.Location = New System.Drawing.Point(86, 22)
        Me.angleLabel.Name = "angleLabel"
        Me.angleLabel.Size = New System.Drawing.Size(17, 12)
        Me.angleLabel.TabIndex = 1
        Me.angleLabel.Tag = ""
        Me.angleLabel.Text = "°"
        '
        'AngleInputDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(207, 102)
        Me.Controls.Add(Me.angleGroupBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AngleInputDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "83500"
        Me.Text = "角度の入力"
        Me.angleGroupBox.ResumeLayout(False)
        Me.angleGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents angleGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents angleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents angleLabel As System.Windows.Forms.Label
End Class
End Namespace
