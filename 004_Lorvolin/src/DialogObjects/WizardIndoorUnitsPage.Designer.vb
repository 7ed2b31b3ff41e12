Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardIndoorUnitsPage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardIndoorUnitsPage))
        Me.Label1 = New System.Windows.Forms.Label
        Me._contentPanel = New System.Windows.Forms.Panel
        Me.UnitInformationC1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.EditButton = New System.Windows.Forms.Button
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.AddButton = New System.Windows.Forms.Button
        Me._contentPanel.SuspendLayout()
        CType(Me.UnitInformationC1FlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = "88014"
        Me.Label1.Text = "Select the indoor unit."
        '
        '_contentPanel
        '
        Me._contentPanel.BackColor = System.Drawing.SystemColors.Window
        Me._contentPanel.Controls.Add(Me.UnitInformationC1FlexGrid)
        Me._contentPanel.Controls.Add(Me.EditButton)
        Me._contentPanel.Controls.Add(Me.RemoveButton)
        Me._contentPanel.Controls.Add(Me.AddButton)
        Me._contentPanel.Controls.Add(Me.Label1)
        Me._contentPanel.Location = New System.Drawing.Point(12, 12)
        Me._contentPanel.Name = "_contentPanel"
        Me._contentPanel.Size = New System.Drawing.Size(1077, 426)
        Me._contentPanel.TabIndex = 3
        '
        'UnitInformationC1FlexGrid
        '
        Me.UnitInformationC1FlexGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.UnitInformationC1FlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.UnitInformationC1FlexGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitInformationC1FlexGrid.BorderStyle = CType(3, C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum)
        Me.UnitInformationC1FlexGrid.ColumnInfo = resources.GetString("UnitInformationC1FlexGrid.ColumnInfo")
        Me.UnitInformationC1FlexGrid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
        Me.UnitInformationC1FlexGrid.Location = New System.Drawing.Point(18, 66)
        Me.UnitInformationC1FlexGrid.Name = "UnitInformationC1FlexGrid"
        Me.UnitInformationC1FlexGrid.Rows.Count = 6
        Me.UnitInformationC1FlexGrid.Rows.DefaultSize = 18
        Me.UnitInformationC1FlexGrid.Size = New System.Drawing.Size(1045, 329)
        Me.UnitInformationC1FlexGrid.StyleInfo = resources.GetString("UnitInformationC1FlexGrid.StyleInfo")
        Me.UnitInformationC1FlexGrid.TabIndex = 6
        '
        'EditButton
        '
        Me.EditButton.Location = New System.Drawing.Point(180, 24)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Size = New System.Drawing.Size(75, 23)
        Me.EditButton.TabIndex = 5
        Me.EditButton.Tag = "88017"
        Me.EditButton.Text = "Edit..."
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.Location = New System.Drawing.Point(99, 24)
        Me.RemoveButton.Name = "RemoveButton"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 4
        Me.RemoveButton.Tag = "88016"
        Me.RemoveButton.Text = "Remove..."
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(18, 24)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 3
        Me.AddButton.Tag = "88015"
        Me.AddButton.Text = "Add..."
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'WizardIndoorUnitsPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1104, 450)
        Me.Controls.Add(Me._contentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "WizardIndoorUnitsPage"
        Me.Text = "WizardIndoorUnitsPage"
        Me._contentPanel.ResumeLayout(False)
        Me._contentPanel.PerformLayout()
        CType(Me.UnitInformationC1FlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _contentPanel As System.Windows.Forms.Panel
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents UnitInformationC1FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
End Class
End Namespace
