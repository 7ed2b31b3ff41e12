Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebugInformationForm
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tagPropertyGrid = New System.Windows.Forms.PropertyGrid()
        Me.debugSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.shapePropertyGrid = New System.Windows.Forms.PropertyGrid()
        Me.Panel2 = New System.Windows.Forms.Panel()
        CType(Me.debugSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.debugSplitContainer.Panel1.SuspendLayout()
        Me.debugSplitContainer.Panel2.SuspendLayout()
        Me.debugSplitContainer.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(187, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Tagのプロパティ"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tagPropertyGrid
        '
        Me.tagPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tagPropertyGrid.HelpVisible = False
        Me.tagPropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.tagPropertyGrid.Name = "tagPropertyGrid"
        Me.tagPropertyGrid.Size = New System.Drawing.Size(265, 363)
        Me.tagPropertyGrid.TabIndex = 1
        '
        'debugSplitContainer
        '
        Me.debugSplitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.debugSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.debugSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.debugSplitContainer.Name = "debugSplitContainer"
        Me.debugSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'debugSplitContainer.Panel1
        '
        Me.debugSplitContainer.Panel1.Controls.Add(Me.Panel1)
        '
        'debugSplitContainer.Panel2
        '
        Me.debugSplitContainer.Panel2.Controls.Add(Me.Panel2)
        Me.debugSplitContainer.Size = New System.Drawing.Size(267, 721)
        Me.debugSplitContainer.SplitterDistance = 350
        Me.debugSplitContainer.SplitterWidth = 6
        Me.debugSplitContainer.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.shapePropertyGrid)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(265, 348)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(175, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Shapeのプロパティ"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'shapePropertyGrid
        '
        Me.shapePropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.shapePropertyGrid.HelpVisible = False
        Me.shapePropertyGrid.Location = New System.Drawing.Point(0, 0)
        Me.shapePropertyGrid.Name = "shapePropertyGrid"
        Me.shapePropertyGrid.Size = New System.Drawing.Size(265, 348)
        Me.shapePropertyGrid.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.tagPropertyGrid)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(265, 363)
        Me.Panel2.TabIndex = 1
        '
        'DebugInformationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(267, 721)
        Me.Controls.Add(Me.debugSplitContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimizeBox = False
        Me.Name = "DebugInformationForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Debug Information"
        Me.debugSplitContainer.Panel1.ResumeLayout(False)
        Me.debugSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.debugSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.debugSplitContainer.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tagPropertyGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents debugSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents shapePropertyGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
