Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputTubeLengthDialog
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.heightGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tubeLengthTextBox = New System.Windows.Forms.TextBox()
        Me.cancelDirectInputCheckBox = New System.Windows.Forms.CheckBox()
        Me.heightGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(243, 120)
        Me.cancel_Button.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 2
        Me.cancel_Button.Tag = "84505"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(162, 120)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 1
        Me.okButton.Tag = "10520"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'heightGroupBox
        '
        Me.heightGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.heightGroupBox.Controls.Add(Me.Label3)
        Me.heightGroupBox.Controls.Add(Me.Label2)
        Me.heightGroupBox.Controls.Add(Me.Label1)
        Me.heightGroupBox.Controls.Add(Me.tubeLengthTextBox)
        Me.heightGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.heightGroupBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.heightGroupBox.Name = "heightGroupBox"
        Me.heightGroupBox.Size = New System.Drawing.Size(303, 99)
        Me.heightGroupBox.TabIndex = 0
        Me.heightGroupBox.TabStop = False
        Me.heightGroupBox.Tag = "84501"
        Me.heightGroupBox.Text = "配管長"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(15, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(273, 31)
        Me.Label3.TabIndex = 3
        Me.Label3.Tag = "84503"
        Me.Label3.Text = "※自動計算された配管長と実測値が異なる場合に実測値を入力してください。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Tag = "84502"
        Me.Label2.Text = "長さ:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(125, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "m"
        '
        'tubeLengthTextBox
        '
        Me.tubeLengthTextBox.Location = New System.Drawing.Point(63, 26)
        Me.tubeLengthTextBox.Name = "tubeLengthTextBox"
        Me.tubeLengthTextBox.Size = New System.Drawing.Size(56, 19)
        Me.tubeLengthTextBox.TabIndex = 1
        Me.tubeLengthTextBox.Text = "99.99"
        Me.tubeLengthTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cancelDirectInputCheckBox
        '
        Me.cancelDirectInputCheckBox.AutoSize = True
        Me.cancelDirectInputCheckBox.Location = New System.Drawing.Point(12, 124)
        Me.cancelDirectInputCheckBox.Name = "cancelDirectInputCheckBox"
        Me.cancelDirectInputCheckBox.Size = New System.Drawing.Size(123, 16)
        Me.cancelDirectInputCheckBox.TabIndex = 3
        Me.cancelDirectInputCheckBox.Tag = "84504"
        Me.cancelDirectInputCheckBox.Text = "直接入力を取り消す"
        Me.cancelDirectInputCheckBox.UseVisualStyleBackColor = True
        '
        'InputTubeLengthDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(327, 152)
        Me.Controls.Add(Me.cancelDirectInputCheckBox)
        Me.Controls.Add(Me.heightGroupBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InputTubeLengthDialog"
        Me.Tag = "84500"
        Me.Text = "配管の長さの入力"
        Me.heightGroupBox.ResumeLayout(False)
        Me.heightGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents heightGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tubeLengthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents cancelDirectInputCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
