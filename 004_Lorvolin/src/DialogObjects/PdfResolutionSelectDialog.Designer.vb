Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PdfResolutionSelectDialog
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
        Me._qualityGroupBox = New System.Windows.Forms.GroupBox()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._okButton = New System.Windows.Forms.Button()
        Me._noteLabel = New System.Windows.Forms.Label()
        Me._qualityComboBox = New System.Windows.Forms.ComboBox()
        Me._qualityGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        '_qualityGroupBox
        '
        Me._qualityGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._qualityGroupBox.Controls.Add(Me._qualityComboBox)
        Me._qualityGroupBox.Location = New System.Drawing.Point(12, 12)
        Me._qualityGroupBox.Name = "_qualityGroupBox"
        Me._qualityGroupBox.Size = New System.Drawing.Size(290, 52)
        Me._qualityGroupBox.TabIndex = 0
        Me._qualityGroupBox.TabStop = False
        Me._qualityGroupBox.Tag = "87001"
        Me._qualityGroupBox.Text = "PDF画像の読み込み品質"
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._cancelButton.Location = New System.Drawing.Point(227, 112)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 3
        Me._cancelButton.Tag = "87007"
        Me._cancelButton.Text = "キャンセル"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._okButton.Location = New System.Drawing.Point(146, 112)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(75, 23)
        Me._okButton.TabIndex = 2
        Me._okButton.Tag = "87006"
        Me._okButton.Text = "OK"
        Me._okButton.UseVisualStyleBackColor = True
        '
        '_noteLabel
        '
        Me._noteLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._noteLabel.Location = New System.Drawing.Point(14, 74)
        Me._noteLabel.Name = "_noteLabel"
        Me._noteLabel.Size = New System.Drawing.Size(288, 34)
        Me._noteLabel.TabIndex = 1
        Me._noteLabel.Tag = "87005"
        Me._noteLabel.Text = "※PDF図面のサイズが大きすぎてうまく読み込めない場合、品質を下げることで読み込めるよう" & _
            "になる場合があります。"
        '
        '_qualityComboBox
        '
        Me._qualityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._qualityComboBox.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._qualityComboBox.FormattingEnabled = True
        Me._qualityComboBox.Location = New System.Drawing.Point(11, 18)
        Me._qualityComboBox.Name = "_qualityComboBox"
        Me._qualityComboBox.Size = New System.Drawing.Size(267, 20)
        Me._qualityComboBox.TabIndex = 0
        '
        'PdfResolutionSelectDialog
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(314, 147)
        Me.Controls.Add(Me._noteLabel)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._qualityGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PdfResolutionSelectDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "87000"
        Me.Text = "PDF画像の品質の設定"
        Me._qualityGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _qualityGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _noteLabel As System.Windows.Forms.Label
    Friend WithEvents _qualityComboBox As System.Windows.Forms.ComboBox
End Class
End Namespace
