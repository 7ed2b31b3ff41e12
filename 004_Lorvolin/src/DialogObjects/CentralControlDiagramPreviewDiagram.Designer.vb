Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CentralControlDiagramPreviewDiagram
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
        Me._mainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me._centralControllerToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.zoomAllToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.zoomInToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.zoomOutToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.zoomSystemToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.showGridToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me._closeButton = New System.Windows.Forms.Button
        Me._containerPanel = New System.Windows.Forms.Panel
        Me._mainToolStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_mainToolStrip
        '
        Me._mainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me._centralControllerToolStripComboBox, Me.ToolStripSeparator1, Me.zoomAllToolStripButton, Me.zoomInToolStripButton, Me.zoomOutToolStripButton, Me.zoomSystemToolStripButton, Me.ToolStripSeparator2, Me.showGridToolStripButton})
        Me._mainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me._mainToolStrip.Name = "_mainToolStrip"
        Me._mainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me._mainToolStrip.Size = New System.Drawing.Size(800, 25)
        Me._mainToolStrip.TabIndex = 0
        Me._mainToolStrip.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(102, 22)
        Me.ToolStripLabel1.Text = "Central Controller:"
        '
        '_centralControllerToolStripComboBox
        '
        Me._centralControllerToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._centralControllerToolStripComboBox.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me._centralControllerToolStripComboBox.Name = "_centralControllerToolStripComboBox"
        Me._centralControllerToolStripComboBox.Size = New System.Drawing.Size(300, 25)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'zoomAllToolStripButton
        '
        Me.zoomAllToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.zoomAllToolStripButton.Image = Global.Lorvolin.Properties.Resources.toolbox_zoomall
        Me.zoomAllToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.zoomAllToolStripButton.Name = "zoomAllToolStripButton"
        Me.zoomAllToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.zoomAllToolStripButton.Tag = ""
        Me.zoomAllToolStripButton.Text = "ToolStripButton1"
        Me.zoomAllToolStripButton.ToolTipText = "27247"
        '
        'zoomInToolStripButton
        '
        Me.zoomInToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.zoomInToolStripButton.Image = Global.Lorvolin.Properties.Resources.toolbox_zoomin
        Me.zoomInToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.zoomInToolStripButton.Name = "zoomInToolStripButton"
        Me.zoomInToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.zoomInToolStripButton.Tag = ""
        Me.zoomInToolStripButton.Text = "ToolStripButton2"
        Me.zoomInToolStripButton.ToolTipText = "27248"
        '
        'zoomOutToolStripButton
        '
        Me.zoomOutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.zoomOutToolStripButton.Image = Global.Lorvolin.Properties.Resources.toolbox_zoomout
        Me.zoomOutToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.zoomOutToolStripButton.Name = "zoomOutToolStripButton"
        Me.zoomOutToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.zoomOutToolStripButton.Tag = ""
        Me.zoomOutToolStripButton.Text = "ToolStripButton1"
        Me.zoomOutToolStripButton.ToolTipText = "27249"
        '
        'zoomSystemToolStripButton
        '
        Me.zoomSystemToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.zoomSystemToolStripButton.Image = Global.Lorvolin.Properties.Resources.toolbox_zoomsystem
        Me.zoomSystemToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.zoomSystemToolStripButton.Name = "zoomSystemToolStripButton"
        Me.zoomSystemToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.zoomSystemToolStripButton.Tag = ""
        Me.zoomSystemToolStripButton.Text = "ToolStripButton1"
        Me.zoomSystemToolStripButton.ToolTipText = "27250"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'showGridToolStripButton
        '
        Me.showGridToolStripButton.Checked = True
        Me.showGridToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.showGridToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.showGridToolStripButton.Image = Global.Lorvolin.Properties.Resources.toolbar_grid
        Me.showGridToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.showGridToolStripButton.Name = "showGridToolStripButton"
        Me.showGridToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.showGridToolStripButton.Text = "ToolStripButton1"
        Me.showGridToolStripButton.ToolTipText = "85502"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._closeButton)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 412)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 38)
        Me.Panel1.TabIndex = 2
        '
        '_closeButton
        '
        Me._closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._closeButton.Location = New System.Drawing.Point(718, 8)
        Me._closeButton.Name = "_closeButton"
        Me._closeButton.Size = New System.Drawing.Size(75, 23)
        Me._closeButton.TabIndex = 4
        Me._closeButton.Tag = "85506"
        Me._closeButton.Text = "Close"
        Me._closeButton.UseVisualStyleBackColor = True
        '
        '_containerPanel
        '
        Me._containerPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._containerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._containerPanel.Location = New System.Drawing.Point(0, 25)
        Me._containerPanel.Name = "_containerPanel"
        Me._containerPanel.Size = New System.Drawing.Size(800, 387)
        Me._containerPanel.TabIndex = 3
        '
        'CentralControlDiagramPreviewDiagram
        '
        Me.AcceptButton = Me._closeButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me._containerPanel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me._mainToolStrip)
        Me.MinimizeBox = False
        Me.Name = "CentralControlDiagramPreviewDiagram"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Central Controler Diagram Preview Window"
        Me._mainToolStrip.ResumeLayout(False)
        Me._mainToolStrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _mainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents _centralControllerToolStripComboBox As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents zoomAllToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents zoomInToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents zoomOutToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents zoomSystemToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents showGridToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _containerPanel As System.Windows.Forms.Panel
End Class
End Namespace
