Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class tubingDetailDialog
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
        Me.closeButton = New System.Windows.Forms.Button()
        Me.mainPanel = New System.Windows.Forms.Panel()
        Me.liquidPanePanel = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.liquidPanel = New System.Windows.Forms.Panel()
        Me.gasPanePanel = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gasPanel = New System.Windows.Forms.Panel()
        Me.noteLabel = New System.Windows.Forms.Label()
        Me.mainPanel.SuspendLayout()
        Me.liquidPanePanel.SuspendLayout()
        Me.gasPanePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'closeButton
        '
        Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.closeButton.Location = New System.Drawing.Point(379, 257)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(67, 21)
        Me.closeButton.TabIndex = 0
        Me.closeButton.Text = "閉じる"
        '
        'mainPanel
        '
        Me.mainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.mainPanel.Controls.Add(Me.liquidPanePanel)
        Me.mainPanel.Controls.Add(Me.gasPanePanel)
        Me.mainPanel.Location = New System.Drawing.Point(0, 0)
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Size = New System.Drawing.Size(452, 249)
        Me.mainPanel.TabIndex = 4
        '
        'liquidPanePanel
        '
        Me.liquidPanePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.liquidPanePanel.Controls.Add(Me.Label1)
        Me.liquidPanePanel.Controls.Add(Me.liquidPanel)
        Me.liquidPanePanel.Location = New System.Drawing.Point(3, 126)
        Me.liquidPanePanel.Name = "liquidPanePanel"
        Me.liquidPanePanel.Size = New System.Drawing.Size(446, 120)
        Me.liquidPanePanel.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "液管"
        '
        'liquidPanel
        '
        Me.liquidPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.liquidPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.liquidPanel.Location = New System.Drawing.Point(3, 17)
        Me.liquidPanel.Name = "liquidPanel"
        Me.liquidPanel.Size = New System.Drawing.Size(440, 100)
        Me.liquidPanel.TabIndex = 0
        '
        'gasPanePanel
        '
        Me.gasPanePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gasPanePanel.Controls.Add(Me.Label2)
        Me.gasPanePanel.Controls.Add(Me.gasPanel)
        Me.gasPanePanel.Location = New System.Drawing.Point(3, 3)
        Me.gasPanePanel.Name = "gasPanePanel"
        Me.gasPanePanel.Size = New System.Drawing.Size(446, 120)
        Me.gasPanePanel.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "ガス管"
        '
        'gasPanel
        '
        Me.gasPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gasPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.gasPanel.Location = New System.Drawing.Point(3, 17)
        Me.gasPanel.Name = "gasPanel"
        Me.gasPanel.Size = New System.Drawing.Size(440, 100)
        Me.gasPanel.TabIndex = 0
        '
        'noteLabel
        '
        Me.noteLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.noteLabel.AutoEllipsis = True
        Me.noteLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.noteLabel.Location = New System.Drawing.Point(1, 257)
        Me.noteLabel.Name = "noteLabel"
        Me.noteLabel.Size = New System.Drawing.Size(225, 26)
        Me.noteLabel.TabIndex = 5
        Me.noteLabel.Text = "※表示されている系統図は参考例です。          入力した系統図とは異なる場合があります。"
        '
        'tubingDetailDialog
        '
        Me.AcceptButton = Me.closeButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(452, 284)
        Me.ControlBox = False
        Me.Controls.Add(Me.noteLabel)
        Me.Controls.Add(Me.mainPanel)
        Me.Controls.Add(Me.closeButton)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "tubingDetailDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "蓄熱槽接続配管詳細"
        Me.mainPanel.ResumeLayout(False)
        Me.liquidPanePanel.ResumeLayout(False)
        Me.liquidPanePanel.PerformLayout()
        Me.gasPanePanel.ResumeLayout(False)
        Me.gasPanePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents closeButton As System.Windows.Forms.Button
    Friend WithEvents mainPanel As System.Windows.Forms.Panel
    Friend WithEvents gasPanePanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gasPanel As System.Windows.Forms.Panel
    Friend WithEvents liquidPanePanel As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents liquidPanel As System.Windows.Forms.Panel
    Friend WithEvents noteLabel As System.Windows.Forms.Label
End Class
End Namespace
