Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpDownPropertyDialog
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
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me.heightGroupBox = New System.Windows.Forms.GroupBox()
        Me.downRadioButton = New System.Windows.Forms.RadioButton()
        Me.upRadioButton = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.heightTextBox = New System.Windows.Forms.TextBox()
        Me.StartingPointGroupBox = New System.Windows.Forms.GroupBox()
        Me.DownStreamRadioButton = New System.Windows.Forms.RadioButton()
        Me.UpStreamRadioButton = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.heightGroupBox.SuspendLayout()
        Me.StartingPointGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(335, 233)
        Me.cancel_Button.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 2
        Me.cancel_Button.Tag = "82508"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(254, 233)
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
        Me.heightGroupBox.Controls.Add(Me.downRadioButton)
        Me.heightGroupBox.Controls.Add(Me.upRadioButton)
        Me.heightGroupBox.Controls.Add(Me.Label2)
        Me.heightGroupBox.Controls.Add(Me.Label1)
        Me.heightGroupBox.Controls.Add(Me.heightTextBox)
        Me.heightGroupBox.Location = New System.Drawing.Point(12, 127)
        Me.heightGroupBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.heightGroupBox.Name = "heightGroupBox"
        Me.heightGroupBox.Size = New System.Drawing.Size(395, 97)
        Me.heightGroupBox.TabIndex = 0
        Me.heightGroupBox.TabStop = False
        Me.heightGroupBox.Tag = "82501"
        Me.heightGroupBox.Text = "配管立上り・立下がりの高さ"
        '
        'downRadioButton
        '
        Me.downRadioButton.AutoSize = True
        Me.downRadioButton.Location = New System.Drawing.Point(117, 27)
        Me.downRadioButton.Name = "downRadioButton"
        Me.downRadioButton.Size = New System.Drawing.Size(65, 16)
        Me.downRadioButton.TabIndex = 1
        Me.downRadioButton.Tag = "82503"
        Me.downRadioButton.Text = "立下がり"
        Me.downRadioButton.UseVisualStyleBackColor = True
        '
        'upRadioButton
        '
        Me.upRadioButton.AutoSize = True
        Me.upRadioButton.Checked = True
        Me.upRadioButton.Location = New System.Drawing.Point(26, 27)
        Me.upRadioButton.Name = "upRadioButton"
        Me.upRadioButton.Size = New System.Drawing.Size(55, 16)
        Me.upRadioButton.TabIndex = 0
        Me.upRadioButton.TabStop = True
        Me.upRadioButton.Tag = "82502"
        Me.upRadioButton.Text = "立上り"
        Me.upRadioButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Tag = "82504"
        Me.Label2.Text = "高さ:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(131, 62)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "m"
        '
        'heightTextBox
        '
        Me.heightTextBox.Location = New System.Drawing.Point(69, 59)
        Me.heightTextBox.Name = "heightTextBox"
        Me.heightTextBox.Size = New System.Drawing.Size(56, 19)
        Me.heightTextBox.TabIndex = 3
        Me.heightTextBox.Text = "99.99"
        Me.heightTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'StartingPointGroupBox
        '
        Me.StartingPointGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartingPointGroupBox.Controls.Add(Me.Label3)
        Me.StartingPointGroupBox.Controls.Add(Me.DownStreamRadioButton)
        Me.StartingPointGroupBox.Controls.Add(Me.UpStreamRadioButton)
        Me.StartingPointGroupBox.Location = New System.Drawing.Point(15, 12)
        Me.StartingPointGroupBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.StartingPointGroupBox.Name = "StartingPointGroupBox"
        Me.StartingPointGroupBox.Size = New System.Drawing.Size(395, 106)
        Me.StartingPointGroupBox.TabIndex = 5
        Me.StartingPointGroupBox.TabStop = False
        Me.StartingPointGroupBox.Tag = "82509"
        Me.StartingPointGroupBox.Text = "配管立上り・立下りの起点"
        '
        'DownStreamRadioButton
        '
        Me.DownStreamRadioButton.AutoSize = True
        Me.DownStreamRadioButton.Location = New System.Drawing.Point(176, 27)
        Me.DownStreamRadioButton.Name = "DownStreamRadioButton"
        Me.DownStreamRadioButton.Size = New System.Drawing.Size(92, 16)
        Me.DownStreamRadioButton.TabIndex = 1
        Me.DownStreamRadioButton.Tag = "82511"
        Me.DownStreamRadioButton.Text = "下流側を起点"
        Me.DownStreamRadioButton.UseVisualStyleBackColor = True
        '
        'UpStreamRadioButton
        '
        Me.UpStreamRadioButton.AutoSize = True
        Me.UpStreamRadioButton.Checked = True
        Me.UpStreamRadioButton.Location = New System.Drawing.Point(17, 27)
        Me.UpStreamRadioButton.Name = "UpStreamRadioButton"
        Me.UpStreamRadioButton.Size = New System.Drawing.Size(92, 16)
        Me.UpStreamRadioButton.TabIndex = 0
        Me.UpStreamRadioButton.TabStop = True
        Me.UpStreamRadioButton.Tag = "82510"
        Me.UpStreamRadioButton.Text = "上流側を起点"
        Me.UpStreamRadioButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(263, 24)
        Me.Label3.TabIndex = 3
        Me.Label3.Tag = "82512"
        Me.Label3.Text = "立上り・立下りが上流側配管の高さを起点とするのか、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "下流側配管の高さを起点とするのかを選択します。"
        '
        'UpDownPropertyDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(419, 265)
        Me.Controls.Add(Me.StartingPointGroupBox)
        Me.Controls.Add(Me.heightGroupBox)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpDownPropertyDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "82500"
        Me.Text = "配管立上り・立下がりのプロパティ"
        Me.heightGroupBox.ResumeLayout(False)
        Me.heightGroupBox.PerformLayout()
        Me.StartingPointGroupBox.ResumeLayout(False)
        Me.StartingPointGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents heightGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents downRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents upRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents heightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StartingPointGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DownStreamRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents UpStreamRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
End Namespace
