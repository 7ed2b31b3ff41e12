Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
	Inherits System.Windows.Forms.Form

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' メンバーの参照を解放します。
        _root = Nothing
        _document = Nothing

		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer = Nothing

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コードエディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
        Me.okButton = New System.Windows.Forms.Button()
        Me.copyrightLabel = New System.Windows.Forms.Label()
        Me.talvatoLogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.productNameLabel = New System.Windows.Forms.Label()
        Me.versionTitleLabel = New System.Windows.Forms.Label()
        Me.dataVersionTitleLabel = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.versionLabel = New System.Windows.Forms.Label()
        Me.dataVersionLabel = New System.Windows.Forms.Label()
        CType(Me.talvatoLogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.okButton.Location = New System.Drawing.Point(221, 167)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(89, 21)
        Me.okButton.TabIndex = 1
        Me.okButton.Tag = "24520"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'copyrightLabel
        '
        Me.copyrightLabel.BackColor = System.Drawing.Color.Transparent
        Me.copyrightLabel.Location = New System.Drawing.Point(12, 130)
        Me.copyrightLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.copyrightLabel.Name = "copyrightLabel"
        Me.copyrightLabel.Size = New System.Drawing.Size(298, 18)
        Me.copyrightLabel.TabIndex = 3
        Me.copyrightLabel.Text = "copyright"
        Me.copyrightLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'talvatoLogoPictureBox
        '
        Me.talvatoLogoPictureBox.Image = CType(resources.GetObject("talvatoLogoPictureBox.Image"), System.Drawing.Image)
        Me.talvatoLogoPictureBox.Location = New System.Drawing.Point(113, 12)
        Me.talvatoLogoPictureBox.Name = "talvatoLogoPictureBox"
        Me.talvatoLogoPictureBox.Size = New System.Drawing.Size(96, 31)
        Me.talvatoLogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.talvatoLogoPictureBox.TabIndex = 4
        Me.talvatoLogoPictureBox.TabStop = False
        '
        'productNameLabel
        '
        Me.productNameLabel.Location = New System.Drawing.Point(10, 58)
        Me.productNameLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.productNameLabel.Name = "productNameLabel"
        Me.productNameLabel.Size = New System.Drawing.Size(300, 18)
        Me.productNameLabel.TabIndex = 5
        Me.productNameLabel.Text = "product name"
        Me.productNameLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'versionTitleLabel
        '
        Me.versionTitleLabel.Location = New System.Drawing.Point(10, 85)
        Me.versionTitleLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.versionTitleLabel.Name = "versionTitleLabel"
        Me.versionTitleLabel.Size = New System.Drawing.Size(115, 18)
        Me.versionTitleLabel.TabIndex = 6
        Me.versionTitleLabel.Text = "Program Version :"
        Me.versionTitleLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dataVersionTitleLabel
        '
        Me.dataVersionTitleLabel.Location = New System.Drawing.Point(10, 105)
        Me.dataVersionTitleLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.dataVersionTitleLabel.Name = "dataVersionTitleLabel"
        Me.dataVersionTitleLabel.Size = New System.Drawing.Size(115, 18)
        Me.dataVersionTitleLabel.TabIndex = 6
        Me.dataVersionTitleLabel.Text = "Data Version :"
        Me.dataVersionTitleLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(12, 154)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(298, 1)
        Me.Label1.TabIndex = 7
        '
        'versionLabel
        '
        Me.versionLabel.Location = New System.Drawing.Point(128, 85)
        Me.versionLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.versionLabel.Name = "versionLabel"
        Me.versionLabel.Size = New System.Drawing.Size(179, 18)
        Me.versionLabel.TabIndex = 6
        Me.versionLabel.Text = "version"
        '
        'dataVersionLabel
        '
        Me.dataVersionLabel.Location = New System.Drawing.Point(128, 105)
        Me.dataVersionLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.dataVersionLabel.Name = "dataVersionLabel"
        Me.dataVersionLabel.Size = New System.Drawing.Size(179, 18)
        Me.dataVersionLabel.TabIndex = 6
        Me.dataVersionLabel.Text = "data version"
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CancelButton = Me.okButton
        Me.ClientSize = New System.Drawing.Size(322, 198)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dataVersionLabel)
        Me.Controls.Add(Me.versionLabel)
        Me.Controls.Add(Me.dataVersionTitleLabel)
        Me.Controls.Add(Me.versionTitleLabel)
        Me.Controls.Add(Me.productNameLabel)
        Me.Controls.Add(Me.talvatoLogoPictureBox)
        Me.Controls.Add(Me.copyrightLabel)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "24500"
        Me.Text = "Version Information"
        CType(Me.talvatoLogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private okButton As System.Windows.Forms.Button
    Private copyrightLabel As System.Windows.Forms.Label
    Friend WithEvents talvatoLogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents productNameLabel As System.Windows.Forms.Label
    Friend WithEvents versionTitleLabel As System.Windows.Forms.Label
    Friend WithEvents dataVersionTitleLabel As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents versionLabel As System.Windows.Forms.Label
    Friend WithEvents dataVersionLabel As System.Windows.Forms.Label
End Class
End Namespace
