Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
   Partial Class TextShapeEditDialog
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
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me._bottomPanel = New System.Windows.Forms.Panel()
        Me.fontInfosLabel = New System.Windows.Forms.Label()
        Me.propButton = New System.Windows.Forms.Button()
        Me._inputTextBox = New System.Windows.Forms.TextBox()
        Me._bottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(272, 46)
        Me.okButton.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(98, 30)
        Me.okButton.TabIndex = 2
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(378, 46)
        Me.cancel_Button.Margin = New System.Windows.Forms.Padding(8, 8, 8, 0)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(98, 30)
        Me.cancel_Button.TabIndex = 3
        Me.cancel_Button.Text = "キャンセル"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        '_bottomPanel
        '
        Me._bottomPanel.BackColor = System.Drawing.Color.Transparent
        Me._bottomPanel.Controls.Add(Me.fontInfosLabel)
        Me._bottomPanel.Controls.Add(Me.okButton)
        Me._bottomPanel.Controls.Add(Me.cancel_Button)
        Me._bottomPanel.Controls.Add(Me.propButton)
        Me._bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._bottomPanel.Location = New System.Drawing.Point(0, 76)
        Me._bottomPanel.Name = "_bottomPanel"
        Me._bottomPanel.Size = New System.Drawing.Size(484, 85)
        Me._bottomPanel.TabIndex = 1
        '
        'fontInfosLabel
        '
        Me.fontInfosLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fontInfosLabel.AutoSize = True
        Me.fontInfosLabel.Location = New System.Drawing.Point(8, 8)
        Me.fontInfosLabel.Margin = New System.Windows.Forms.Padding(8, 8, 0, 0)
        Me.fontInfosLabel.Name = "fontInfosLabel"
        Me.fontInfosLabel.Size = New System.Drawing.Size(90, 30)
        Me.fontInfosLabel.TabIndex = 0
        Me.fontInfosLabel.Text = "fontInfosLabel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "*"
        '
        'propButton
        '
        Me.propButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.propButton.Location = New System.Drawing.Point(8, 46)
        Me.propButton.Margin = New System.Windows.Forms.Padding(8, 8, 0, 0)
        Me.propButton.Name = "propButton"
        Me.propButton.Size = New System.Drawing.Size(98, 30)
        Me.propButton.TabIndex = 1
        Me.propButton.Text = "詳細..."
        Me.propButton.UseVisualStyleBackColor = True
        '
        '_inputTextBox
        '
        Me._inputTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me._inputTextBox.Location = New System.Drawing.Point(0, 0)
        Me._inputTextBox.Margin = New System.Windows.Forms.Padding(0)
        Me._inputTextBox.Multiline = True
        Me._inputTextBox.Name = "_inputTextBox"
        Me._inputTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._inputTextBox.Size = New System.Drawing.Size(484, 76)
        Me._inputTextBox.TabIndex = 0
        '
        'TextShapeEditDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(484, 161)
        Me.Controls.Add(Me._inputTextBox)
        Me.Controls.Add(Me._bottomPanel)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TextShapeEditDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "テキストの編集"
        Me._bottomPanel.ResumeLayout(False)
        Me._bottomPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents cancel_Button As System.Windows.Forms.Button
    Private WithEvents okButton As System.Windows.Forms.Button
    Private WithEvents propButton As System.Windows.Forms.Button
    Private WithEvents _inputTextBox As System.Windows.Forms.TextBox
    Private WithEvents fontInfosLabel As System.Windows.Forms.Label
    Private WithEvents _bottomPanel As System.Windows.Forms.Panel
End Class
End Namespace
