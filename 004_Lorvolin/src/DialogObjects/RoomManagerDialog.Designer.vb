Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RoomManagerDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            _root = Nothing
            _document = Nothing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RoomManagerDialog))
        Me.okButton = New System.Windows.Forms.Button
        Me.cancelDialogButton = New System.Windows.Forms.Button
        Me.mainGrid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.addRoomToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.removeRoomToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.moveUpToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.moveDownToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        CType(Me.mainGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(303, 327)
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
        Me.cancelDialogButton.Location = New System.Drawing.Point(384, 327)
        Me.cancelDialogButton.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.cancelDialogButton.Name = "cancelDialogButton"
        Me.cancelDialogButton.Size = New System.Drawing.Size(75, 23)
        Me.cancelDialogButton.TabIndex = 6
        Me.cancelDialogButton.Tag = "81509"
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
        Me.mainGrid.Size = New System.Drawing.Size(445, 273)
        Me.mainGrid.TabIndex = 4
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.addRoomToolStripButton, Me.removeRoomToolStripButton, Me.ToolStripSeparator1, Me.moveUpToolStripButton, Me.moveDownToolStripButton, Me.ToolStripSeparator2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(469, 38)
        Me.ToolStrip1.TabIndex = 10
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'addRoomToolStripButton
        '
        Me.addRoomToolStripButton.Image = Global.Lorvolin.Properties.Resources.NewDocument
        Me.addRoomToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.addRoomToolStripButton.Name = "addRoomToolStripButton"
        Me.addRoomToolStripButton.Size = New System.Drawing.Size(67, 35)
        Me.addRoomToolStripButton.Text = "Add Room"
        Me.addRoomToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'removeRoomToolStripButton
        '
        Me.removeRoomToolStripButton.Image = Global.Lorvolin.Properties.Resources.Delete
        Me.removeRoomToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.removeRoomToolStripButton.Name = "removeRoomToolStripButton"
        Me.removeRoomToolStripButton.Size = New System.Drawing.Size(87, 35)
        Me.removeRoomToolStripButton.Text = "Remove Room"
        Me.removeRoomToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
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
        'RoomManagerDialog
        '
        Me.AcceptButton = Me.okButton
        Me.CancelButton = Me.cancelDialogButton
        Me.ClientSize = New System.Drawing.Size(469, 360)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.cancelDialogButton)
        Me.Controls.Add(Me.mainGrid)
        Me.Name = "RoomManagerDialog"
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
    Friend WithEvents addRoomToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents removeRoomToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents moveUpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents moveDownToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
