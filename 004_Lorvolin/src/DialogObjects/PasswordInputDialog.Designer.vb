Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PasswordInputDialog
    Inherits System.Windows.Forms.Form

    'フォームが管理者をオーバーライドしてコンポーネントの一覧をクリーンアップします
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me._okButton = New System.Windows.Forms.Button()
        Me._infoLabel = New System.Windows.Forms.Label()
        Me._passTextBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.Location = New System.Drawing.Point(207, 72)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(65, 23)
        Me._cancelButton.TabIndex = 7
        Me._cancelButton.Text = "Cancel"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Location = New System.Drawing.Point(207, 45)
        Me._okButton.Name = "_okButton"
        Me._okButton.Size = New System.Drawing.Size(65, 21)
        Me._okButton.TabIndex = 6
        Me._okButton.Text = "OK"
        Me._okButton.UseVisualStyleBackColor = True
        '
        '_infoLabel
        '
        Me._infoLabel.AutoSize = True
        Me._infoLabel.Location = New System.Drawing.Point(12, 11)
        Me._infoLabel.Name = "_infoLabel"
        Me._infoLabel.Size = New System.Drawing.Size(134, 12)
        Me._infoLabel.TabIndex = 5
        Me._infoLabel.Text = "Enter Manager Password."
        '
        '_passTextBox
        '
        Me._passTextBox.ImeMode = System.Windows.Forms.ImeMode.Off
        Me._passTextBox.Location = New System.Drawing.Point(24, 46)
        Me._passTextBox.MaxLength = 8
        Me._passTextBox.Name = "_passTextBox"
        Me._passTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me._passTextBox.Size = New System.Drawing.Size(150, 19)
        Me._passTextBox.TabIndex = 4
        '
        'PasswordInputDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 105)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._okButton)
        Me.Controls.Add(Me._infoLabel)
        Me.Controls.Add(Me._passTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PasswordInputDialog"
        Me.Text = "Enter ManagerMode"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _cancelButton As Button
    Friend WithEvents _okButton As Button
    Friend WithEvents _infoLabel As Label
    Friend WithEvents _passTextBox As TextBox
End Class
End Namespace
