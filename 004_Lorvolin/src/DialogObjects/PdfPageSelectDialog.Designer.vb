Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PdfPageSelectDialog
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
        Me.components = New System.ComponentModel.Container()
        Me._pageImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._okButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._pagelistView = New System.Windows.Forms.ListView()
        Me._waitMessageLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        '_pageImageList
        '
        Me._pageImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me._pageImageList.ImageSize = New System.Drawing.Size(256, 256)
        Me._pageImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._okButton.Enabled = False
        Me._okButton.Location = New System.Drawing.Point(803, 643)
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
        Me._cancelButton.Location = New System.Drawing.Point(909, 643)
        Me._cancelButton.Margin = New System.Windows.Forms.Padding(8, 8, 0, 0)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(98, 30)
        Me._cancelButton.TabIndex = 4
        Me._cancelButton.Text = "キャンセル"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0, 6, 0, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(172, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "挿入するページを選択してください。"
        '
        '_pagelistView
        '
        Me._pagelistView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._pagelistView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._pagelistView.Font = New System.Drawing.Font("メイリオ", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._pagelistView.HideSelection = False
        Me._pagelistView.LargeImageList = Me._pageImageList
        Me._pagelistView.Location = New System.Drawing.Point(11, 41)
        Me._pagelistView.Margin = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me._pagelistView.Name = "_pagelistView"
        Me._pagelistView.Size = New System.Drawing.Size(996, 594)
        Me._pagelistView.TabIndex = 1
        Me._pagelistView.UseCompatibleStateImageBehavior = False
        Me._pagelistView.VirtualMode = True
        '
        '_waitMessageLabel
        '
        Me._waitMessageLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._waitMessageLabel.BackColor = System.Drawing.SystemColors.Window
        Me._waitMessageLabel.Location = New System.Drawing.Point(360, 305)
        Me._waitMessageLabel.Margin = New System.Windows.Forms.Padding(3)
        Me._waitMessageLabel.Name = "_waitMessageLabel"
        Me._waitMessageLabel.Size = New System.Drawing.Size(297, 73)
        Me._waitMessageLabel.TabIndex = 2
        Me._waitMessageLabel.Text = "ページ読み込み中..."
        Me._waitMessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PdfPageSelectDialog
        '
        Me.AcceptButton = Me._okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._cancelButton
        Me.ClientSize = New System.Drawing.Size(1016, 682)
        Me.Controls.Add(Me._waitMessageLabel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._pagelistView)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MinimizeBox = False
        Me.Name = "PdfPageSelectDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PDFページ選択"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents _cancelButton As System.Windows.Forms.Button
    Private WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _pagelistView As System.Windows.Forms.ListView
    Friend WithEvents _pageImageList As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _waitMessageLabel As System.Windows.Forms.Label
End Class
End Namespace
