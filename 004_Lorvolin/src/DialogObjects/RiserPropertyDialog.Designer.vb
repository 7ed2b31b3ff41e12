Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RiserPropertyDialog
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.floorListView = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cancel_Button = New System.Windows.Forms.Button()
        Me.okButton = New System.Windows.Forms.Button()
        Me._heightInputGroupBox = New System.Windows.Forms.GroupBox()
        Me._heightDirectInputCheckBox = New System.Windows.Forms.CheckBox()
        Me._aboveFloorTextBox = New System.Windows.Forms.TextBox()
        Me.mLabel2 = New System.Windows.Forms.Label()
        Me.riserNameTextBox = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me._heightInputGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.floorListView)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(366, 138)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "82001"
        Me.GroupBox1.Text = "接続先のフロア"
        '
        'floorListView
        '
        Me.floorListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.floorListView.CheckBoxes = True
        Me.floorListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.floorListView.FullRowSelect = True
        Me.floorListView.HideSelection = False
        Me.floorListView.Location = New System.Drawing.Point(9, 18)
        Me.floorListView.Margin = New System.Windows.Forms.Padding(6, 3, 6, 6)
        Me.floorListView.Name = "floorListView"
        Me.floorListView.Size = New System.Drawing.Size(348, 111)
        Me.floorListView.TabIndex = 0
        Me.floorListView.UseCompatibleStateImageBehavior = False
        Me.floorListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "フロア名称"
        Me.ColumnHeader1.Width = 324
        '
        'cancel_Button
        '
        Me.cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel_Button.Location = New System.Drawing.Point(303, 182)
        Me.cancel_Button.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.cancel_Button.Name = "cancel_Button"
        Me.cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.cancel_Button.TabIndex = 3
        Me.cancel_Button.Tag = "10521"
        Me.cancel_Button.Text = "Cancel"
        Me.cancel_Button.UseVisualStyleBackColor = True
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(222, 182)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 2
        Me.okButton.Tag = "10520"
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        '_heightInputGroupBox
        '
        Me._heightInputGroupBox.Controls.Add(Me._heightDirectInputCheckBox)
        Me._heightInputGroupBox.Controls.Add(Me._aboveFloorTextBox)
        Me._heightInputGroupBox.Controls.Add(Me.mLabel2)
        Me._heightInputGroupBox.Location = New System.Drawing.Point(12, 159)
        Me._heightInputGroupBox.Name = "_heightInputGroupBox"
        Me._heightInputGroupBox.Size = New System.Drawing.Size(195, 46)
        Me._heightInputGroupBox.TabIndex = 1
        Me._heightInputGroupBox.TabStop = False
        Me._heightInputGroupBox.Tag = "82006"
        Me._heightInputGroupBox.Text = "FLからの高さ"
        '
        '_heightDirectInputCheckBox
        '
        Me._heightDirectInputCheckBox.AutoSize = True
        Me._heightDirectInputCheckBox.Location = New System.Drawing.Point(9, 20)
        Me._heightDirectInputCheckBox.Name = "_heightDirectInputCheckBox"
        Me._heightDirectInputCheckBox.Size = New System.Drawing.Size(96, 16)
        Me._heightDirectInputCheckBox.TabIndex = 0
        Me._heightDirectInputCheckBox.Tag = "82007"
        Me._heightDirectInputCheckBox.Text = "高さを入力する"
        Me._heightDirectInputCheckBox.UseVisualStyleBackColor = True
        '
        '_aboveFloorTextBox
        '
        Me._aboveFloorTextBox.Enabled = False
        Me._aboveFloorTextBox.Location = New System.Drawing.Point(125, 18)
        Me._aboveFloorTextBox.MaxLength = 6
        Me._aboveFloorTextBox.Name = "_aboveFloorTextBox"
        Me._aboveFloorTextBox.Size = New System.Drawing.Size(41, 19)
        Me._aboveFloorTextBox.TabIndex = 1
        Me._aboveFloorTextBox.Text = "0.00"
        Me._aboveFloorTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'mLabel2
        '
        Me.mLabel2.AutoSize = True
        Me.mLabel2.Location = New System.Drawing.Point(172, 21)
        Me.mLabel2.Name = "mLabel2"
        Me.mLabel2.Size = New System.Drawing.Size(14, 12)
        Me.mLabel2.TabIndex = 2
        Me.mLabel2.Tag = "16176"
        Me.mLabel2.Text = "m"
        '
        'riserNameTextBox
        '
        Me.riserNameTextBox.Location = New System.Drawing.Point(12, 219)
        Me.riserNameTextBox.Name = "riserNameTextBox"
        Me.riserNameTextBox.Size = New System.Drawing.Size(70, 19)
        Me.riserNameTextBox.TabIndex = 0
        Me.riserNameTextBox.Visible = False
        '
        'RiserPropertyDialog
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cancel_Button
        Me.ClientSize = New System.Drawing.Size(390, 214)
        Me.Controls.Add(Me.cancel_Button)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.riserNameTextBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me._heightInputGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RiserPropertyDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "82000"
        Me.Text = "ライザーのプロパティ"
        Me.GroupBox1.ResumeLayout(False)
        Me._heightInputGroupBox.ResumeLayout(False)
        Me._heightInputGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents floorListView As System.Windows.Forms.ListView
    Friend WithEvents cancel_Button As System.Windows.Forms.Button
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents _heightInputGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents riserNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents _aboveFloorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents mLabel2 As System.Windows.Forms.Label
    Friend WithEvents _heightDirectInputCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
