Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LinkSystemListDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LinkSystemListDialog))
        Me.outdoorUnitAddressSettingsButton = New System.Windows.Forms.Button()
        Me.close_Button = New System.Windows.Forms.Button()
        Me.systemFlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.linkFlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.systemFlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.linkFlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'outdoorUnitAddressSettingsButton
        '
        Me.outdoorUnitAddressSettingsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.outdoorUnitAddressSettingsButton.Location = New System.Drawing.Point(485, 212)
        Me.outdoorUnitAddressSettingsButton.Name = "outdoorUnitAddressSettingsButton"
        Me.outdoorUnitAddressSettingsButton.Size = New System.Drawing.Size(182, 22)
        Me.outdoorUnitAddressSettingsButton.TabIndex = 0
        Me.outdoorUnitAddressSettingsButton.Tag = "18021"
        Me.outdoorUnitAddressSettingsButton.Text = "Outdoor Unit &Address Settings..."
        Me.outdoorUnitAddressSettingsButton.UseVisualStyleBackColor = True
        '
        'close_Button
        '
        Me.close_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.close_Button.Location = New System.Drawing.Point(673, 212)
        Me.close_Button.Name = "close_Button"
        Me.close_Button.Size = New System.Drawing.Size(70, 22)
        Me.close_Button.TabIndex = 8
        Me.close_Button.Tag = "18020"
        Me.close_Button.Text = "&Close"
        Me.close_Button.UseVisualStyleBackColor = True
        '
        'systemFlexGrid
        '
        Me.systemFlexGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.systemFlexGrid.AllowEditing = False
        Me.systemFlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.systemFlexGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.systemFlexGrid.AutoClipboard = True
        Me.systemFlexGrid.AutoResize = False
        Me.systemFlexGrid.BackColor = System.Drawing.SystemColors.Info
        Me.systemFlexGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.systemFlexGrid.ColumnInfo = resources.GetString("systemFlexGrid.ColumnInfo")
        Me.systemFlexGrid.Location = New System.Drawing.Point(8, 8)
        Me.systemFlexGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.systemFlexGrid.Name = "systemFlexGrid"
        Me.systemFlexGrid.Rows.Count = 14
        Me.systemFlexGrid.Rows.DefaultSize = 16
        Me.systemFlexGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.systemFlexGrid.ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll
        Me.systemFlexGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.systemFlexGrid.Size = New System.Drawing.Size(423, 194)
        Me.systemFlexGrid.StyleInfo = resources.GetString("systemFlexGrid.StyleInfo")
        Me.systemFlexGrid.TabIndex = 9
        '
        'linkFlexGrid
        '
        Me.linkFlexGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.linkFlexGrid.AllowEditing = False
        Me.linkFlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.linkFlexGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkFlexGrid.AutoClipboard = True
        Me.linkFlexGrid.AutoResize = False
        Me.linkFlexGrid.BackColor = System.Drawing.SystemColors.Info
        Me.linkFlexGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.linkFlexGrid.ColumnInfo = resources.GetString("linkFlexGrid.ColumnInfo")
        Me.linkFlexGrid.Location = New System.Drawing.Point(440, 8)
        Me.linkFlexGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.linkFlexGrid.Name = "linkFlexGrid"
        Me.linkFlexGrid.Rows.Count = 12
        Me.linkFlexGrid.Rows.DefaultSize = 16
        Me.linkFlexGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.linkFlexGrid.ScrollOptions = C1.Win.C1FlexGrid.ScrollFlags.DelayedScroll
        Me.linkFlexGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.linkFlexGrid.Size = New System.Drawing.Size(303, 194)
        Me.linkFlexGrid.StyleInfo = resources.GetString("linkFlexGrid.StyleInfo")
        Me.linkFlexGrid.TabIndex = 10
        '
        'LinkSystemListDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(752, 242)
        Me.Controls.Add(Me.linkFlexGrid)
        Me.Controls.Add(Me.systemFlexGrid)
        Me.Controls.Add(Me.close_Button)
        Me.Controls.Add(Me.outdoorUnitAddressSettingsButton)
        Me.MinimizeBox = False
        Me.Name = "LinkSystemListDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "18000"
        Me.Text = "LinkSystemList"
        CType(Me.systemFlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.linkFlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents outdoorUnitAddressSettingsButton As System.Windows.Forms.Button
    Friend WithEvents close_Button As System.Windows.Forms.Button
    Friend WithEvents systemFlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents linkFlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
End Class
End Namespace
