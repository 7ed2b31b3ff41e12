Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardMainDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._containerPanel = New System.Windows.Forms.Panel()
        Me._separatorLabel = New System.Windows.Forms.Panel()
        Me._backButton = New System.Windows.Forms.Button()
        Me._nextButton = New System.Windows.Forms.Button()
        Me._finishButton = New System.Windows.Forms.Button()
        Me._cancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        '_containerPanel
        '
        Me._containerPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._containerPanel.Location = New System.Drawing.Point(12, 12)
        Me._containerPanel.Name = "_containerPanel"
        Me._containerPanel.Size = New System.Drawing.Size(910, 386)
        Me._containerPanel.TabIndex = 0
        '
        '_separatorLabel
        '
        Me._separatorLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._separatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._separatorLabel.Location = New System.Drawing.Point(12, 404)
        Me._separatorLabel.Name = "_separatorLabel"
        Me._separatorLabel.Size = New System.Drawing.Size(910, 1)
        Me._separatorLabel.TabIndex = 1
        '
        '_backButton
        '
        Me._backButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._backButton.Location = New System.Drawing.Point(604, 415)
        Me._backButton.Name = "_backButton"
        Me._backButton.Size = New System.Drawing.Size(75, 23)
        Me._backButton.TabIndex = 2
        Me._backButton.Tag = "88001"
        Me._backButton.Text = "<< Back"
        Me._backButton.UseVisualStyleBackColor = True
        '
        '_nextButton
        '
        Me._nextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._nextButton.Location = New System.Drawing.Point(685, 415)
        Me._nextButton.Name = "_nextButton"
        Me._nextButton.Size = New System.Drawing.Size(75, 23)
        Me._nextButton.TabIndex = 3
        Me._nextButton.Tag = "88002"
        Me._nextButton.Text = "Next >>"
        Me._nextButton.UseVisualStyleBackColor = True
        '
        '_finishButton
        '
        Me._finishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._finishButton.Location = New System.Drawing.Point(766, 415)
        Me._finishButton.Name = "_finishButton"
        Me._finishButton.Size = New System.Drawing.Size(75, 23)
        Me._finishButton.TabIndex = 4
        Me._finishButton.Tag = "88003"
        Me._finishButton.Text = "Finish"
        Me._finishButton.UseVisualStyleBackColor = True
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.Location = New System.Drawing.Point(847, 415)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.Size = New System.Drawing.Size(75, 23)
        Me._cancelButton.TabIndex = 5
        Me._cancelButton.Tag = "88004"
        Me._cancelButton.Text = "Cancel"
        Me._cancelButton.UseVisualStyleBackColor = True
        '
        'WizardMainDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(934, 450)
        Me.ControlBox = False
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._nextButton)
        Me.Controls.Add(Me._finishButton)
        Me.Controls.Add(Me._backButton)
        Me.Controls.Add(Me._separatorLabel)
        Me.Controls.Add(Me._containerPanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizardMainDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "88000"
        Me.Text = "Create System Wizard"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _containerPanel As System.Windows.Forms.Panel
    Friend WithEvents _separatorLabel As System.Windows.Forms.Panel
    Friend WithEvents _backButton As System.Windows.Forms.Button
    Friend WithEvents _nextButton As System.Windows.Forms.Button
    Friend WithEvents _finishButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
End Class
End Namespace
