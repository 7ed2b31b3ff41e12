Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardOutdoorUnitListPage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardOutdoorUnitListPage))
        Me._contentPanel = New System.Windows.Forms.Panel()
        Me.ErrorMassegeLabel = New System.Windows.Forms.Label()
        Me.UnitInformationC1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._contentPanel.SuspendLayout()
        CType(Me.UnitInformationC1FlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_contentPanel
        '
        Me._contentPanel.BackColor = System.Drawing.SystemColors.Window
        Me._contentPanel.Controls.Add(Me.ErrorMassegeLabel)
        Me._contentPanel.Controls.Add(Me.UnitInformationC1FlexGrid)
        Me._contentPanel.Controls.Add(Me.Label1)
        Me._contentPanel.Location = New System.Drawing.Point(12, 12)
        Me._contentPanel.Name = "_contentPanel"
        Me._contentPanel.Size = New System.Drawing.Size(1077, 426)
        Me._contentPanel.TabIndex = 2
        '
        'ErrorMassegeLabel
        '
        Me.ErrorMassegeLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ErrorMassegeLabel.AutoSize = True
        Me.ErrorMassegeLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorMassegeLabel.Location = New System.Drawing.Point(23, 403)
        Me.ErrorMassegeLabel.Name = "ErrorMassegeLabel"
        Me.ErrorMassegeLabel.Size = New System.Drawing.Size(483, 12)
        Me.ErrorMassegeLabel.TabIndex = 8
        Me.ErrorMassegeLabel.Tag = "88032"
        Me.ErrorMassegeLabel.Text = "Since the total capacity of the indoorunits is {0}kW, there are no outdoorunits t" &
    "o choose from."
        '
        'UnitInformationC1FlexGrid
        '
        Me.UnitInformationC1FlexGrid.AllowEditing = False
        Me.UnitInformationC1FlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.UnitInformationC1FlexGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UnitInformationC1FlexGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
        Me.UnitInformationC1FlexGrid.ColumnInfo = resources.GetString("UnitInformationC1FlexGrid.ColumnInfo")
        Me.UnitInformationC1FlexGrid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
        Me.UnitInformationC1FlexGrid.Location = New System.Drawing.Point(18, 24)
        Me.UnitInformationC1FlexGrid.Name = "UnitInformationC1FlexGrid"
        Me.UnitInformationC1FlexGrid.Rows.Count = 6
        Me.UnitInformationC1FlexGrid.Rows.DefaultSize = 18
        Me.UnitInformationC1FlexGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.UnitInformationC1FlexGrid.Size = New System.Drawing.Size(1045, 371)
        Me.UnitInformationC1FlexGrid.StyleInfo = resources.GetString("UnitInformationC1FlexGrid.StyleInfo")
        Me.UnitInformationC1FlexGrid.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(452, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "88032"
        Me.Label1.Text = "The following configurations have been calculated to meet your specified requirem" &
    "ents."
        '
        'WizardOutdoorUnitListPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(1109, 450)
        Me.Controls.Add(Me._contentPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "WizardOutdoorUnitListPage"
        Me.Text = "WizardOutdoorUnitListPage"
        Me._contentPanel.ResumeLayout(False)
        Me._contentPanel.PerformLayout()
        CType(Me.UnitInformationC1FlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents _contentPanel As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UnitInformationC1FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ErrorMassegeLabel As Label
End Class
End Namespace
