Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegionSetting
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
        Me.settingOfUseRegion_GroupBox = New System.Windows.Forms.GroupBox()
        Me.settingRegionRadioButton4 = New System.Windows.Forms.RadioButton()
        Me.settingRegionRadioButton2 = New System.Windows.Forms.RadioButton()
        Me.settingRegionRadioButton3 = New System.Windows.Forms.RadioButton()
        Me.settingRegionRadioButton1 = New System.Windows.Forms.RadioButton()
        Me.ok_Button = New System.Windows.Forms.Button()
        Me.settingOfUseRegion_GroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'settingOfUseRegion_GroupBox
        '
        Me.settingOfUseRegion_GroupBox.Controls.Add(Me.settingRegionRadioButton4)
        Me.settingOfUseRegion_GroupBox.Controls.Add(Me.settingRegionRadioButton2)
        Me.settingOfUseRegion_GroupBox.Controls.Add(Me.settingRegionRadioButton3)
        Me.settingOfUseRegion_GroupBox.Controls.Add(Me.settingRegionRadioButton1)
        Me.settingOfUseRegion_GroupBox.Location = New System.Drawing.Point(12, 12)
        Me.settingOfUseRegion_GroupBox.Name = "settingOfUseRegion_GroupBox"
        Me.settingOfUseRegion_GroupBox.Size = New System.Drawing.Size(279, 67)
        Me.settingOfUseRegion_GroupBox.TabIndex = 6
        Me.settingOfUseRegion_GroupBox.TabStop = False
        Me.settingOfUseRegion_GroupBox.Tag = "80500"
        Me.settingOfUseRegion_GroupBox.Text = "Setting of use region"
        '
        'settingRegionRadioButton4
        '
        Me.settingRegionRadioButton4.AutoSize = True
        Me.settingRegionRadioButton4.Location = New System.Drawing.Point(139, 18)
        Me.settingRegionRadioButton4.Name = "settingRegionRadioButton4"
        Me.settingRegionRadioButton4.Size = New System.Drawing.Size(117, 16)
        Me.settingRegionRadioButton4.TabIndex = 2
        Me.settingRegionRadioButton4.Tag = "80504"
        Me.settingRegionRadioButton4.Text = "General area 60Hz"
        Me.settingRegionRadioButton4.UseVisualStyleBackColor = True
        '
        'settingRegionRadioButton2
        '
        Me.settingRegionRadioButton2.AutoSize = True
        Me.settingRegionRadioButton2.Checked = True
        Me.settingRegionRadioButton2.Location = New System.Drawing.Point(8, 18)
        Me.settingRegionRadioButton2.Name = "settingRegionRadioButton2"
        Me.settingRegionRadioButton2.Size = New System.Drawing.Size(117, 16)
        Me.settingRegionRadioButton2.TabIndex = 1
        Me.settingRegionRadioButton2.TabStop = True
        Me.settingRegionRadioButton2.Tag = "80502"
        Me.settingRegionRadioButton2.Text = "General area 50Hz"
        Me.settingRegionRadioButton2.UseVisualStyleBackColor = True
        '
        'settingRegionRadioButton3
        '
        Me.settingRegionRadioButton3.AutoSize = True
        Me.settingRegionRadioButton3.Location = New System.Drawing.Point(139, 40)
        Me.settingRegionRadioButton3.Name = "settingRegionRadioButton3"
        Me.settingRegionRadioButton3.Size = New System.Drawing.Size(64, 16)
        Me.settingRegionRadioButton3.TabIndex = 4
        Me.settingRegionRadioButton3.Tag = "80503"
        Me.settingRegionRadioButton3.Text = "Oseania"
        Me.settingRegionRadioButton3.UseVisualStyleBackColor = True
        '
        'settingRegionRadioButton1
        '
        Me.settingRegionRadioButton1.AutoSize = True
        Me.settingRegionRadioButton1.Location = New System.Drawing.Point(8, 40)
        Me.settingRegionRadioButton1.Name = "settingRegionRadioButton1"
        Me.settingRegionRadioButton1.Size = New System.Drawing.Size(52, 16)
        Me.settingRegionRadioButton1.TabIndex = 3
        Me.settingRegionRadioButton1.Tag = "80501"
        Me.settingRegionRadioButton1.Text = "Erope"
        Me.settingRegionRadioButton1.UseVisualStyleBackColor = True
        '
        'ok_Button
        '
        Me.ok_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ok_Button.Location = New System.Drawing.Point(217, 92)
        Me.ok_Button.Name = "ok_Button"
        Me.ok_Button.Size = New System.Drawing.Size(75, 23)
        Me.ok_Button.TabIndex = 8
        Me.ok_Button.Tag = "10520"
        Me.ok_Button.Text = "OK"
        Me.ok_Button.UseVisualStyleBackColor = True
        '
        'RegionSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(304, 127)
        Me.Controls.Add(Me.ok_Button)
        Me.Controls.Add(Me.settingOfUseRegion_GroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegionSetting"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RegionSetting"
        Me.settingOfUseRegion_GroupBox.ResumeLayout(False)
        Me.settingOfUseRegion_GroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents settingOfUseRegion_GroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents settingRegionRadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents settingRegionRadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents settingRegionRadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents ok_Button As System.Windows.Forms.Button
    Friend WithEvents settingRegionRadioButton4 As System.Windows.Forms.RadioButton
End Class
End Namespace
