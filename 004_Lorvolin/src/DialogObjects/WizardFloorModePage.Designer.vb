Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardFloorModePage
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
        Me.Label1 = New System.Windows.Forms.Label
        Me._contentPanel = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me._floorManagerButton = New System.Windows.Forms.Button
        Me._multipleRadioButton = New System.Windows.Forms.RadioButton
        Me._simpleRadioButton = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me._contentPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "88005"
        Me.Label1.Text = "Select the floor mode."
        '
        '_contentPanel
        '
        Me._contentPanel.BackColor = System.Drawing.SystemColors.Window
        Me._contentPanel.Controls.Add(Me.GroupBox1)
        Me._contentPanel.Controls.Add(Me.Label1)
        Me._contentPanel.Location = New System.Drawing.Point(12, 12)
        Me._contentPanel.Name = "_contentPanel"
        Me._contentPanel.Size = New System.Drawing.Size(1077, 426)
        Me._contentPanel.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me._floorManagerButton)
        Me.GroupBox1.Controls.Add(Me._multipleRadioButton)
        Me.GroupBox1.Controls.Add(Me._simpleRadioButton)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 15)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(566, 98)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "88006"
        Me.GroupBox1.Text = "Floors"
        '
        '_floorManagerButton
        '
        Me._floorManagerButton.Location = New System.Drawing.Point(222, 64)
        Me._floorManagerButton.Name = "_floorManagerButton"
        Me._floorManagerButton.Size = New System.Drawing.Size(124, 23)
        Me._floorManagerButton.TabIndex = 4
        Me._floorManagerButton.Tag = "88010"
        Me._floorManagerButton.Text = "Floor manager..."
        Me._floorManagerButton.UseVisualStyleBackColor = True
        '
        '_multipleRadioButton
        '
        Me._multipleRadioButton.AutoSize = True
        Me._multipleRadioButton.Location = New System.Drawing.Point(9, 67)
        Me._multipleRadioButton.Name = "_multipleRadioButton"
        Me._multipleRadioButton.Size = New System.Drawing.Size(96, 16)
        Me._multipleRadioButton.TabIndex = 3
        Me._multipleRadioButton.Tag = "88009"
        Me._multipleRadioButton.Text = "Multiple floors"
        Me._multipleRadioButton.UseVisualStyleBackColor = True
        '
        '_simpleRadioButton
        '
        Me._simpleRadioButton.AutoSize = True
        Me._simpleRadioButton.Checked = True
        Me._simpleRadioButton.Location = New System.Drawing.Point(9, 45)
        Me._simpleRadioButton.Name = "_simpleRadioButton"
        Me._simpleRadioButton.Size = New System.Drawing.Size(126, 16)
        Me._simpleRadioButton.TabIndex = 2
        Me._simpleRadioButton.TabStop = True
        Me._simpleRadioButton.Tag = "88008"
        Me._simpleRadioButton.Text = "Simple (single floor)"
        Me._simpleRadioButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(517, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Tag = "88007"
        Me.Label2.Text = "To help build your new system effectively, please specify if you will be working " & _
            "with multiple floors."
        '
        'WizardFloorModePage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1105, 450)
        Me.Controls.Add(Me._contentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "WizardFloorModePage"
        Me.Text = "WizardFloorModePage"
        Me._contentPanel.ResumeLayout(False)
        Me._contentPanel.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _contentPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents _floorManagerButton As System.Windows.Forms.Button
    Friend WithEvents _multipleRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _simpleRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
