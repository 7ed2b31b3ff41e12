<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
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

    'メモ: 以下のプロシージャは、Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディター上側のコード エディターでは変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.creditPictureBox = New System.Windows.Forms.PictureBox()
        Me.productVersionLabel = New System.Windows.Forms.Label()
        Me.copyrightLabel = New System.Windows.Forms.Label()
        Me.splashTimer = New System.Windows.Forms.Timer(Me.components)
        Me.versionLavel = New System.Windows.Forms.Label()
        CType(Me.creditPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'creditPictureBox
        '
        Me.creditPictureBox.Location = New System.Drawing.Point(-1, -2)
        Me.creditPictureBox.Name = "creditPictureBox"
        Me.creditPictureBox.Size = New System.Drawing.Size(495, 211)
        Me.creditPictureBox.TabIndex = 0
        Me.creditPictureBox.TabStop = False
        '
        'productVersionLabel
        '
        Me.productVersionLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.productVersionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.productVersionLabel.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.productVersionLabel.ForeColor = System.Drawing.Color.Navy
        Me.productVersionLabel.Location = New System.Drawing.Point(12, 212)
        Me.productVersionLabel.Name = "productVersionLabel"
        Me.productVersionLabel.Size = New System.Drawing.Size(468, 41)
        Me.productVersionLabel.TabIndex = 1
        Me.productVersionLabel.Text = "PAC/GHP"
        Me.productVersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.productVersionLabel.Visible = False
        '
        'copyrightLabel
        '
        Me.copyrightLabel.Location = New System.Drawing.Point(12, 254)
        Me.copyrightLabel.Name = "copyrightLabel"
        Me.copyrightLabel.Size = New System.Drawing.Size(468, 18)
        Me.copyrightLabel.TabIndex = 2
        Me.copyrightLabel.Text = "Copyright (C)2009"
        Me.copyrightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'splashTimer
        '
        Me.splashTimer.Interval = 1500
        '
        'versionLavel
        '
        Me.versionLavel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.versionLavel.BackColor = System.Drawing.SystemColors.Window
        Me.versionLavel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.versionLavel.ForeColor = System.Drawing.Color.Navy
        Me.versionLavel.Location = New System.Drawing.Point(12, 212)
        Me.versionLavel.Name = "versionLavel"
        Me.versionLavel.Size = New System.Drawing.Size(468, 41)
        Me.versionLavel.TabIndex = 3
        Me.versionLavel.Text = "Version"
        Me.versionLavel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(492, 281)
        Me.ControlBox = False
        Me.Controls.Add(Me.versionLavel)
        Me.Controls.Add(Me.copyrightLabel)
        Me.Controls.Add(Me.productVersionLabel)
        Me.Controls.Add(Me.creditPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "SplashScreen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.creditPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents creditPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents productVersionLabel As System.Windows.Forms.Label
    Friend WithEvents copyrightLabel As System.Windows.Forms.Label
    Friend WithEvents splashTimer As System.Windows.Forms.Timer
    Friend WithEvents versionLavel As System.Windows.Forms.Label

End Class
