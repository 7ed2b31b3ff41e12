Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FloorManagerDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            _root = Nothing
            _document = Nothing
            For row As Integer = mainGridDataTopRow To mainGrid.Rows.Count - 1
                If Not mainGrid.Rows(row).UserData Is Nothing AndAlso _
                    TypeOf mainGrid.Rows(row).UserData Is Lorvolin.DocumentObjects.Floor Then

                    Dim flr As Lorvolin.DocumentObjects.Floor = CType(mainGrid.Rows(row).UserData, Lorvolin.DocumentObjects.Floor)

                    flr.Page.Dispose()
                    flr.Page = Nothing
                    flr.Dispose()
                    mainGrid.Rows(row).UserData = Nothing

                End If
            Next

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FloorManagerDialog))
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancelDialogButton = New System.Windows.Forms.Button()
        Me.mainGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.addFloorToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.removeFloorToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.moveUpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.moveDownToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.editBackGroundToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.autoCreateButton = New System.Windows.Forms.Button()
        CType(Me.mainGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(359, 383)
        Me.okButton.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 5
        Me.okButton.Text = "OK"
        Me.okButton.UseVisualStyleBackColor = True
        '
        'cancelDialogButton
        '
        Me.cancelDialogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelDialogButton.Location = New System.Drawing.Point(440, 383)
        Me.cancelDialogButton.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.cancelDialogButton.Name = "cancelDialogButton"
        Me.cancelDialogButton.Size = New System.Drawing.Size(75, 23)
        Me.cancelDialogButton.TabIndex = 6
        Me.cancelDialogButton.Tag = "81017"
        Me.cancelDialogButton.Text = "キャンセル"
        Me.cancelDialogButton.UseVisualStyleBackColor = True
        '
        'mainGrid
        '
        Me.mainGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mainGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.mainGrid.ColumnInfo = resources.GetString("mainGrid.ColumnInfo")
        Me.mainGrid.Location = New System.Drawing.Point(11, 45)
        Me.mainGrid.Name = "mainGrid"
        Me.mainGrid.Rows.Count = 101
        Me.mainGrid.Size = New System.Drawing.Size(501, 329)
        Me.mainGrid.TabIndex = 4
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.addFloorToolStripButton, Me.removeFloorToolStripButton, Me.ToolStripSeparator1, Me.moveUpToolStripButton, Me.moveDownToolStripButton, Me.ToolStripSeparator2, Me.editBackGroundToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(525, 38)
        Me.ToolStrip1.TabIndex = 10
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'addFloorToolStripButton
        '
        Me.addFloorToolStripButton.Image = Global.Lorvolin.Properties.Resources.NewDrawingPage
        Me.addFloorToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.addFloorToolStripButton.Name = "addFloorToolStripButton"
        Me.addFloorToolStripButton.Size = New System.Drawing.Size(63, 35)
        Me.addFloorToolStripButton.Text = "Add Floor"
        Me.addFloorToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'removeFloorToolStripButton
        '
        Me.removeFloorToolStripButton.Image = Global.Lorvolin.Properties.Resources.Delete
        Me.removeFloorToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.removeFloorToolStripButton.Name = "removeFloorToolStripButton"
        Me.removeFloorToolStripButton.Size = New System.Drawing.Size(83, 35)
        Me.removeFloorToolStripButton.Text = "Remove Floor"
        Me.removeFloorToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 38)
        '
        'moveUpToolStripButton
        '
        Me.moveUpToolStripButton.Image = Global.Lorvolin.Properties.Resources.MoveUp
        Me.moveUpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.moveUpToolStripButton.Name = "moveUpToolStripButton"
        Me.moveUpToolStripButton.Size = New System.Drawing.Size(59, 35)
        Me.moveUpToolStripButton.Text = "Move Up"
        Me.moveUpToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'moveDownToolStripButton
        '
        Me.moveDownToolStripButton.Image = Global.Lorvolin.Properties.Resources.MoveDown
        Me.moveDownToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.moveDownToolStripButton.Name = "moveDownToolStripButton"
        Me.moveDownToolStripButton.Size = New System.Drawing.Size(75, 35)
        Me.moveDownToolStripButton.Text = "Move Down"
        Me.moveDownToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 38)
        '
        'editBackGroundToolStripButton
        '
        Me.editBackGroundToolStripButton.Image = Global.Lorvolin.Properties.Resources.toolbox_picture
        Me.editBackGroundToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.editBackGroundToolStripButton.Name = "editBackGroundToolStripButton"
        Me.editBackGroundToolStripButton.Size = New System.Drawing.Size(129, 35)
        Me.editBackGroundToolStripButton.Text = "Background Settings..."
        Me.editBackGroundToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'autoCreateButton
        '
        Me.autoCreateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.autoCreateButton.Location = New System.Drawing.Point(11, 383)
        Me.autoCreateButton.Name = "autoCreateButton"
        Me.autoCreateButton.Size = New System.Drawing.Size(132, 23)
        Me.autoCreateButton.TabIndex = 11
        Me.autoCreateButton.Tag = "81013"
        Me.autoCreateButton.Text = "フロアを自動生成(&C)..."
        Me.autoCreateButton.UseVisualStyleBackColor = True
        '
        'FloorManagerDialog
        '
        Me.AcceptButton = Me.okButton
        Me.CancelButton = Me.cancelDialogButton
        Me.ClientSize = New System.Drawing.Size(525, 416)
        Me.Controls.Add(Me.autoCreateButton)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancelDialogButton)
        Me.Controls.Add(Me.mainGrid)
        Me.Name = "FloorManagerDialog"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "フロアの管理"
        CType(Me.mainGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents okButton As System.Windows.Forms.Button
    Private WithEvents cancelDialogButton As System.Windows.Forms.Button
    Friend WithEvents mainGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents addFloorToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents removeFloorToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents moveUpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents moveDownToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents editBackGroundToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents autoCreateButton As System.Windows.Forms.Button
End Class
End Namespace
