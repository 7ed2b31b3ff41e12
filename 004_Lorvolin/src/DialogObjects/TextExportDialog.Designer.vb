Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextExportDialog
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.exportLocationGroupBox = New System.Windows.Forms.GroupBox()
        Me.exportLocationRefButton = New System.Windows.Forms.Button()
        Me.exportLocationTextBox = New System.Windows.Forms.TextBox()
        Me.exportObjectsGroupBox = New System.Windows.Forms.GroupBox()
        Me.totalTableFileNameLabel = New System.Windows.Forms.Label()
        Me.totalTableDetailsFileNameLabel = New System.Windows.Forms.Label()
        Me.totalTableCheckBox = New System.Windows.Forms.CheckBox()
        Me.totalTableDetailsCheckBox = New System.Windows.Forms.CheckBox()
        Me.actualCapacityFileNameLabel = New System.Windows.Forms.Label()
        Me.indoorUnitFileNameLabel = New System.Windows.Forms.Label()
        Me.outdoorUnitFileNameLabel = New System.Windows.Forms.Label()
        Me.systemFileNameLabel = New System.Windows.Forms.Label()
        Me.fileNameLabel = New System.Windows.Forms.Label()
        Me.actualCapacityCheckBox = New System.Windows.Forms.CheckBox()
        Me.indoorUnitCheckBox = New System.Windows.Forms.CheckBox()
        Me.outdoorUnitCheckBox = New System.Windows.Forms.CheckBox()
        Me.systemCheckBox = New System.Windows.Forms.CheckBox()
        Me.selectAllButton = New System.Windows.Forms.Button()
        Me.exportLocationGroupBox.SuspendLayout()
        Me.exportObjectsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(314, 224)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(89, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Tag = "29020"
        Me.OK_Button.Text = "&Export"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(409, 224)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Tag = "29022"
        Me.Cancel_Button.Text = "&Close"
        '
        'exportLocationGroupBox
        '
        Me.exportLocationGroupBox.Controls.Add(Me.exportLocationRefButton)
        Me.exportLocationGroupBox.Controls.Add(Me.exportLocationTextBox)
        Me.exportLocationGroupBox.Location = New System.Drawing.Point(8, 4)
        Me.exportLocationGroupBox.Name = "exportLocationGroupBox"
        Me.exportLocationGroupBox.Size = New System.Drawing.Size(490, 50)
        Me.exportLocationGroupBox.TabIndex = 2
        Me.exportLocationGroupBox.TabStop = False
        Me.exportLocationGroupBox.Tag = "29120"
        Me.exportLocationGroupBox.Text = "Export &Location"
        '
        'exportLocationRefButton
        '
        Me.exportLocationRefButton.Location = New System.Drawing.Point(452, 18)
        Me.exportLocationRefButton.Name = "exportLocationRefButton"
        Me.exportLocationRefButton.Size = New System.Drawing.Size(32, 21)
        Me.exportLocationRefButton.TabIndex = 1
        Me.exportLocationRefButton.Text = "..."
        Me.exportLocationRefButton.UseVisualStyleBackColor = True
        '
        'exportLocationTextBox
        '
        Me.exportLocationTextBox.Location = New System.Drawing.Point(6, 19)
        Me.exportLocationTextBox.Name = "exportLocationTextBox"
        Me.exportLocationTextBox.Size = New System.Drawing.Size(440, 19)
        Me.exportLocationTextBox.TabIndex = 0
        '
        'exportObjectsGroupBox
        '
        Me.exportObjectsGroupBox.Controls.Add(Me.totalTableFileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.totalTableDetailsFileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.totalTableCheckBox)
        Me.exportObjectsGroupBox.Controls.Add(Me.totalTableDetailsCheckBox)
        Me.exportObjectsGroupBox.Controls.Add(Me.actualCapacityFileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.indoorUnitFileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.outdoorUnitFileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.systemFileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.fileNameLabel)
        Me.exportObjectsGroupBox.Controls.Add(Me.actualCapacityCheckBox)
        Me.exportObjectsGroupBox.Controls.Add(Me.indoorUnitCheckBox)
        Me.exportObjectsGroupBox.Controls.Add(Me.outdoorUnitCheckBox)
        Me.exportObjectsGroupBox.Controls.Add(Me.systemCheckBox)
        Me.exportObjectsGroupBox.Location = New System.Drawing.Point(8, 60)
        Me.exportObjectsGroupBox.Name = "exportObjectsGroupBox"
        Me.exportObjectsGroupBox.Size = New System.Drawing.Size(490, 155)
        Me.exportObjectsGroupBox.TabIndex = 3
        Me.exportObjectsGroupBox.TabStop = False
        Me.exportObjectsGroupBox.Tag = "29121"
        Me.exportObjectsGroupBox.Text = "Export O&bject"
        '
        'totalTableFileNameLabel
        '
        Me.totalTableFileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.totalTableFileNameLabel.Location = New System.Drawing.Point(245, 85)
        Me.totalTableFileNameLabel.Name = "totalTableFileNameLabel"
        Me.totalTableFileNameLabel.Size = New System.Drawing.Size(239, 12)
        Me.totalTableFileNameLabel.TabIndex = 10
        Me.totalTableFileNameLabel.Tag = ""
        Me.totalTableFileNameLabel.Text = "*"
        '
        'totalTableDetailsFileNameLabel
        '
        Me.totalTableDetailsFileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.totalTableDetailsFileNameLabel.Location = New System.Drawing.Point(245, 107)
        Me.totalTableDetailsFileNameLabel.Name = "totalTableDetailsFileNameLabel"
        Me.totalTableDetailsFileNameLabel.Size = New System.Drawing.Size(239, 12)
        Me.totalTableDetailsFileNameLabel.TabIndex = 11
        Me.totalTableDetailsFileNameLabel.Tag = ""
        Me.totalTableDetailsFileNameLabel.Text = "*"
        '
        'totalTableCheckBox
        '
        Me.totalTableCheckBox.AutoSize = True
        Me.totalTableCheckBox.Location = New System.Drawing.Point(6, 84)
        Me.totalTableCheckBox.Name = "totalTableCheckBox"
        Me.totalTableCheckBox.Size = New System.Drawing.Size(280, 16)
        Me.totalTableCheckBox.TabIndex = 3
        Me.totalTableCheckBox.Tag = "29043"
        Me.totalTableCheckBox.Text = "Total table of &Refrigerant Tubing System Diagram"
        Me.totalTableCheckBox.UseVisualStyleBackColor = True
        '
        'totalTableDetailsCheckBox
        '
        Me.totalTableDetailsCheckBox.AutoSize = True
        Me.totalTableDetailsCheckBox.Location = New System.Drawing.Point(6, 106)
        Me.totalTableDetailsCheckBox.Name = "totalTableDetailsCheckBox"
        Me.totalTableDetailsCheckBox.Size = New System.Drawing.Size(318, 16)
        Me.totalTableDetailsCheckBox.TabIndex = 4
        Me.totalTableDetailsCheckBox.Tag = "29044"
        Me.totalTableDetailsCheckBox.Text = "Total table &details of Refrigerant Tubing System Diagram"
        Me.totalTableDetailsCheckBox.UseVisualStyleBackColor = True
        '
        'actualCapacityFileNameLabel
        '
        Me.actualCapacityFileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.actualCapacityFileNameLabel.Location = New System.Drawing.Point(245, 129)
        Me.actualCapacityFileNameLabel.Name = "actualCapacityFileNameLabel"
        Me.actualCapacityFileNameLabel.Size = New System.Drawing.Size(239, 12)
        Me.actualCapacityFileNameLabel.TabIndex = 12
        Me.actualCapacityFileNameLabel.Tag = ""
        Me.actualCapacityFileNameLabel.Text = "*"
        '
        'indoorUnitFileNameLabel
        '
        Me.indoorUnitFileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.indoorUnitFileNameLabel.Location = New System.Drawing.Point(245, 63)
        Me.indoorUnitFileNameLabel.Name = "indoorUnitFileNameLabel"
        Me.indoorUnitFileNameLabel.Size = New System.Drawing.Size(239, 12)
        Me.indoorUnitFileNameLabel.TabIndex = 9
        Me.indoorUnitFileNameLabel.Tag = ""
        Me.indoorUnitFileNameLabel.Text = "*"
        '
        'outdoorUnitFileNameLabel
        '
        Me.outdoorUnitFileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.outdoorUnitFileNameLabel.Location = New System.Drawing.Point(245, 41)
        Me.outdoorUnitFileNameLabel.Name = "outdoorUnitFileNameLabel"
        Me.outdoorUnitFileNameLabel.Size = New System.Drawing.Size(239, 12)
        Me.outdoorUnitFileNameLabel.TabIndex = 8
        Me.outdoorUnitFileNameLabel.Tag = ""
        Me.outdoorUnitFileNameLabel.Text = "*"
        '
        'systemFileNameLabel
        '
        Me.systemFileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.systemFileNameLabel.Location = New System.Drawing.Point(245, 19)
        Me.systemFileNameLabel.Name = "systemFileNameLabel"
        Me.systemFileNameLabel.Size = New System.Drawing.Size(239, 12)
        Me.systemFileNameLabel.TabIndex = 7
        Me.systemFileNameLabel.Tag = ""
        Me.systemFileNameLabel.Text = "*"
        '
        'fileNameLabel
        '
        Me.fileNameLabel.AutoSize = True
        Me.fileNameLabel.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.fileNameLabel.Location = New System.Drawing.Point(245, 0)
        Me.fileNameLabel.Name = "fileNameLabel"
        Me.fileNameLabel.Size = New System.Drawing.Size(51, 12)
        Me.fileNameLabel.TabIndex = 6
        Me.fileNameLabel.Tag = "29160"
        Me.fileNameLabel.Text = "Filename"
        '
        'actualCapacityCheckBox
        '
        Me.actualCapacityCheckBox.AutoSize = True
        Me.actualCapacityCheckBox.Location = New System.Drawing.Point(6, 128)
        Me.actualCapacityCheckBox.Name = "actualCapacityCheckBox"
        Me.actualCapacityCheckBox.Size = New System.Drawing.Size(213, 16)
        Me.actualCapacityCheckBox.TabIndex = 5
        Me.actualCapacityCheckBox.Tag = "29045"
        Me.actualCapacityCheckBox.Text = "Calculation &Table of Actual Capacity"
        Me.actualCapacityCheckBox.UseVisualStyleBackColor = True
        '
        'indoorUnitCheckBox
        '
        Me.indoorUnitCheckBox.AutoSize = True
        Me.indoorUnitCheckBox.Location = New System.Drawing.Point(6, 62)
        Me.indoorUnitCheckBox.Name = "indoorUnitCheckBox"
        Me.indoorUnitCheckBox.Size = New System.Drawing.Size(80, 16)
        Me.indoorUnitCheckBox.TabIndex = 2
        Me.indoorUnitCheckBox.Tag = "29042"
        Me.indoorUnitCheckBox.Text = "&Indoor Unit"
        Me.indoorUnitCheckBox.UseVisualStyleBackColor = True
        '
        'outdoorUnitCheckBox
        '
        Me.outdoorUnitCheckBox.AutoSize = True
        Me.outdoorUnitCheckBox.Location = New System.Drawing.Point(6, 40)
        Me.outdoorUnitCheckBox.Name = "outdoorUnitCheckBox"
        Me.outdoorUnitCheckBox.Size = New System.Drawing.Size(89, 16)
        Me.outdoorUnitCheckBox.TabIndex = 1
        Me.outdoorUnitCheckBox.Tag = "29041"
        Me.outdoorUnitCheckBox.Text = "&Outdoor Unit"
        Me.outdoorUnitCheckBox.UseVisualStyleBackColor = True
        '
        'systemCheckBox
        '
        Me.systemCheckBox.AutoSize = True
        Me.systemCheckBox.Location = New System.Drawing.Point(6, 18)
        Me.systemCheckBox.Name = "systemCheckBox"
        Me.systemCheckBox.Size = New System.Drawing.Size(62, 16)
        Me.systemCheckBox.TabIndex = 0
        Me.systemCheckBox.Tag = "29040"
        Me.systemCheckBox.Text = "&System"
        Me.systemCheckBox.UseVisualStyleBackColor = True
        '
        'selectAllButton
        '
        Me.selectAllButton.Location = New System.Drawing.Point(8, 224)
        Me.selectAllButton.Name = "selectAllButton"
        Me.selectAllButton.Size = New System.Drawing.Size(89, 21)
        Me.selectAllButton.TabIndex = 4
        Me.selectAllButton.Tag = "29021"
        Me.selectAllButton.Text = "Select &All"
        Me.selectAllButton.UseVisualStyleBackColor = True
        '
        'TextExportDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(507, 253)
        Me.Controls.Add(Me.selectAllButton)
        Me.Controls.Add(Me.exportObjectsGroupBox)
        Me.Controls.Add(Me.exportLocationGroupBox)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TextExportDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "29000"
        Me.Text = "Text Export"
        Me.exportLocationGroupBox.ResumeLayout(False)
        Me.exportLocationGroupBox.PerformLayout()
        Me.exportObjectsGroupBox.ResumeLayout(False)
        Me.exportObjectsGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents exportLocationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents exportLocationTextBox As System.Windows.Forms.TextBox
    Private WithEvents exportLocationRefButton As System.Windows.Forms.Button
    Friend WithEvents exportObjectsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents actualCapacityCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents indoorUnitCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents outdoorUnitCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents systemCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents actualCapacityFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents indoorUnitFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents outdoorUnitFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents systemFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents fileNameLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' 全選択ボタン
    ''' </summary>
    Private WithEvents selectAllButton As System.Windows.Forms.Button
    Friend WithEvents totalTableFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents totalTableDetailsFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents totalTableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents totalTableDetailsCheckBox As System.Windows.Forms.CheckBox

End Class
End Namespace
