Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardSelectOutdoorUnitPage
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
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._contentPanel = New System.Windows.Forms.Panel()
        Me.GroupBoxOutdoorUnitInstallationlevel = New System.Windows.Forms.GroupBox()
        Me.OutdoorUnitListComboBox = New System.Windows.Forms.ComboBox()
        Me.GroupBoxOutdoorUnitDivision = New System.Windows.Forms.GroupBox()
        Me.OutdoorUnitDivisionTreeView = New System.Windows.Forms.TreeView()
        Me.unitImageList = New System.Windows.Forms.ImageList(Me.components)
        Me._contentPanel.SuspendLayout()
        Me.GroupBoxOutdoorUnitInstallationlevel.SuspendLayout()
        Me.GroupBoxOutdoorUnitDivision.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Tag = "88011"
        Me.Label1.Text = "Select the outdoor unit range and level."
        '
        '_contentPanel
        '
        Me._contentPanel.BackColor = System.Drawing.SystemColors.Window
        Me._contentPanel.Controls.Add(Me.GroupBoxOutdoorUnitInstallationlevel)
        Me._contentPanel.Controls.Add(Me.GroupBoxOutdoorUnitDivision)
        Me._contentPanel.Controls.Add(Me.Label1)
        Me._contentPanel.Location = New System.Drawing.Point(12, 12)
        Me._contentPanel.Name = "_contentPanel"
        Me._contentPanel.Size = New System.Drawing.Size(1077, 426)
        Me._contentPanel.TabIndex = 2
        '
        'GroupBoxOutdoorUnitInstallationlevel
        '
        Me.GroupBoxOutdoorUnitInstallationlevel.Controls.Add(Me.OutdoorUnitListComboBox)
        Me.GroupBoxOutdoorUnitInstallationlevel.Location = New System.Drawing.Point(517, 15)
        Me.GroupBoxOutdoorUnitInstallationlevel.Name = "GroupBoxOutdoorUnitInstallationlevel"
        Me.GroupBoxOutdoorUnitInstallationlevel.Size = New System.Drawing.Size(289, 53)
        Me.GroupBoxOutdoorUnitInstallationlevel.TabIndex = 3
        Me.GroupBoxOutdoorUnitInstallationlevel.TabStop = False
        Me.GroupBoxOutdoorUnitInstallationlevel.Tag = "88013"
        Me.GroupBoxOutdoorUnitInstallationlevel.Text = "Outdoor Unit Installation level"
        '
        'OutdoorUnitListComboBox
        '
        Me.OutdoorUnitListComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutdoorUnitListComboBox.FormattingEnabled = True
        Me.OutdoorUnitListComboBox.Location = New System.Drawing.Point(17, 18)
        Me.OutdoorUnitListComboBox.MaxDropDownItems = 20
        Me.OutdoorUnitListComboBox.Name = "OutdoorUnitListComboBox"
        Me.OutdoorUnitListComboBox.Size = New System.Drawing.Size(248, 20)
        Me.OutdoorUnitListComboBox.TabIndex = 5
        '
        'GroupBoxOutdoorUnitDivision
        '
        Me.GroupBoxOutdoorUnitDivision.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOutdoorUnitDivision.Controls.Add(Me.OutdoorUnitDivisionTreeView)
        Me.GroupBoxOutdoorUnitDivision.Location = New System.Drawing.Point(14, 15)
        Me.GroupBoxOutdoorUnitDivision.Name = "GroupBoxOutdoorUnitDivision"
        Me.GroupBoxOutdoorUnitDivision.Size = New System.Drawing.Size(497, 392)
        Me.GroupBoxOutdoorUnitDivision.TabIndex = 2
        Me.GroupBoxOutdoorUnitDivision.TabStop = False
        Me.GroupBoxOutdoorUnitDivision.Tag = "88012"
        Me.GroupBoxOutdoorUnitDivision.Text = "Outdoor Unit Division"
        '
        'OutdoorUnitDivisionTreeView
        '
        Me.OutdoorUnitDivisionTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OutdoorUnitDivisionTreeView.HideSelection = False
        Me.OutdoorUnitDivisionTreeView.HotTracking = True
        Me.OutdoorUnitDivisionTreeView.Indent = 19
        Me.OutdoorUnitDivisionTreeView.Location = New System.Drawing.Point(15, 18)
        Me.OutdoorUnitDivisionTreeView.Name = "OutdoorUnitDivisionTreeView"
        Me.OutdoorUnitDivisionTreeView.PathSeparator = "/"
        Me.OutdoorUnitDivisionTreeView.ShowNodeToolTips = True
        Me.OutdoorUnitDivisionTreeView.Size = New System.Drawing.Size(465, 356)
        Me.OutdoorUnitDivisionTreeView.TabIndex = 3
        '
        'unitImageList
        '
        Me.unitImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.unitImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.unitImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'WizardSelectOutdoorUnitPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1104, 450)
        Me.Controls.Add(Me._contentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "WizardSelectOutdoorUnitPage"
        Me.Text = "WizardSelectOutdoorUnitPage"
        Me._contentPanel.ResumeLayout(False)
        Me._contentPanel.PerformLayout()
        Me.GroupBoxOutdoorUnitInstallationlevel.ResumeLayout(False)
        Me.GroupBoxOutdoorUnitDivision.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _contentPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupBoxOutdoorUnitInstallationlevel As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOutdoorUnitDivision As System.Windows.Forms.GroupBox
    Friend WithEvents OutdoorUnitListComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents OutdoorUnitDivisionTreeView As System.Windows.Forms.TreeView
    Friend WithEvents unitImageList As System.Windows.Forms.ImageList
End Class
End Namespace
