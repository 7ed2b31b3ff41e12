Namespace DialogObjects
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateIndoorUnitDialog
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
        Me.UnitNameTextBox = New System.Windows.Forms.TextBox()
        Me.FloorComboBox = New System.Windows.Forms.ComboBox()
        Me.RoomNameComboBox = New System.Windows.Forms.ComboBox()
        Me.IndoorUnitGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ModelComboBox = New System.Windows.Forms.ComboBox()
        Me.IndoorUnitTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.ManualSelectionCheckBox = New System.Windows.Forms.CheckBox()
        Me.CoolingDBTextBox = New System.Windows.Forms.TextBox()
        Me.UnitTemperatureGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.WBTextBox = New System.Windows.Forms.TextBox()
        Me.HeatingDBTextBox = New System.Windows.Forms.TextBox()
        Me.RequirementsOfCapacityGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.HeatingCapacityTextBox = New System.Windows.Forms.TextBox()
        Me.SensibleCapacityTextBox = New System.Windows.Forms.TextBox()
        Me.RatedCapacityTextBox = New System.Windows.Forms.TextBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.IndoorUnitGroupBox.SuspendLayout()
        Me.UnitTemperatureGroupBox.SuspendLayout()
        Me.RequirementsOfCapacityGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'UnitNameTextBox
        '
        Me.UnitNameTextBox.Location = New System.Drawing.Point(127, 6)
        Me.UnitNameTextBox.Name = "UnitNameTextBox"
        Me.UnitNameTextBox.Size = New System.Drawing.Size(215, 19)
        Me.UnitNameTextBox.TabIndex = 0
        '
        'FloorComboBox
        '
        Me.FloorComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FloorComboBox.FormattingEnabled = True
        Me.FloorComboBox.Location = New System.Drawing.Point(127, 31)
        Me.FloorComboBox.MaxDropDownItems = 20
        Me.FloorComboBox.Name = "FloorComboBox"
        Me.FloorComboBox.Size = New System.Drawing.Size(215, 20)
        Me.FloorComboBox.TabIndex = 1
        '
        'RoomNameComboBox
        '
        Me.RoomNameComboBox.FormattingEnabled = True
        Me.RoomNameComboBox.Location = New System.Drawing.Point(127, 57)
        Me.RoomNameComboBox.MaxDropDownItems = 20
        Me.RoomNameComboBox.Name = "RoomNameComboBox"
        Me.RoomNameComboBox.Size = New System.Drawing.Size(215, 20)
        Me.RoomNameComboBox.TabIndex = 2
        '
        'IndoorUnitGroupBox
        '
        Me.IndoorUnitGroupBox.Controls.Add(Me.Label5)
        Me.IndoorUnitGroupBox.Controls.Add(Me.Label4)
        Me.IndoorUnitGroupBox.Controls.Add(Me.ModelComboBox)
        Me.IndoorUnitGroupBox.Controls.Add(Me.IndoorUnitTypeComboBox)
        Me.IndoorUnitGroupBox.Controls.Add(Me.ManualSelectionCheckBox)
        Me.IndoorUnitGroupBox.Location = New System.Drawing.Point(12, 83)
        Me.IndoorUnitGroupBox.Name = "IndoorUnitGroupBox"
        Me.IndoorUnitGroupBox.Size = New System.Drawing.Size(355, 100)
        Me.IndoorUnitGroupBox.TabIndex = 3
        Me.IndoorUnitGroupBox.TabStop = False
        Me.IndoorUnitGroupBox.Tag = "88506"
        Me.IndoorUnitGroupBox.Text = "Indoor Unit"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 12)
        Me.Label5.TabIndex = 21
        Me.Label5.Tag = "88509"
        Me.Label5.Text = "Model"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 12)
        Me.Label4.TabIndex = 20
        Me.Label4.Tag = "88508"
        Me.Label4.Text = "Indoor Unit Type"
        '
        'ModelComboBox
        '
        Me.ModelComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModelComboBox.FormattingEnabled = True
        Me.ModelComboBox.Location = New System.Drawing.Point(113, 66)
        Me.ModelComboBox.MaxDropDownItems = 20
        Me.ModelComboBox.Name = "ModelComboBox"
        Me.ModelComboBox.Size = New System.Drawing.Size(215, 20)
        Me.ModelComboBox.TabIndex = 6
        '
        'IndoorUnitTypeComboBox
        '
        Me.IndoorUnitTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.IndoorUnitTypeComboBox.FormattingEnabled = True
        Me.IndoorUnitTypeComboBox.Location = New System.Drawing.Point(113, 40)
        Me.IndoorUnitTypeComboBox.MaxDropDownItems = 20
        Me.IndoorUnitTypeComboBox.Name = "IndoorUnitTypeComboBox"
        Me.IndoorUnitTypeComboBox.Size = New System.Drawing.Size(215, 20)
        Me.IndoorUnitTypeComboBox.TabIndex = 5
        '
        'ManualSelectionCheckBox
        '
        Me.ManualSelectionCheckBox.AutoSize = True
        Me.ManualSelectionCheckBox.Location = New System.Drawing.Point(15, 18)
        Me.ManualSelectionCheckBox.Name = "ManualSelectionCheckBox"
        Me.ManualSelectionCheckBox.Size = New System.Drawing.Size(111, 16)
        Me.ManualSelectionCheckBox.TabIndex = 4
        Me.ManualSelectionCheckBox.Tag = "88507"
        Me.ManualSelectionCheckBox.Text = "Manual Selection"
        Me.ManualSelectionCheckBox.UseVisualStyleBackColor = True
        '
        'CoolingDBTextBox
        '
        Me.CoolingDBTextBox.Location = New System.Drawing.Point(116, 18)
        Me.CoolingDBTextBox.Name = "CoolingDBTextBox"
        Me.CoolingDBTextBox.Size = New System.Drawing.Size(39, 19)
        Me.CoolingDBTextBox.TabIndex = 8
        Me.CoolingDBTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'UnitTemperatureGroupBox
        '
        Me.UnitTemperatureGroupBox.Controls.Add(Me.Label11)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.Label10)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.Label9)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.Label8)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.Label7)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.Label6)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.WBTextBox)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.HeatingDBTextBox)
        Me.UnitTemperatureGroupBox.Controls.Add(Me.CoolingDBTextBox)
        Me.UnitTemperatureGroupBox.Location = New System.Drawing.Point(12, 189)
        Me.UnitTemperatureGroupBox.Name = "UnitTemperatureGroupBox"
        Me.UnitTemperatureGroupBox.Size = New System.Drawing.Size(355, 72)
        Me.UnitTemperatureGroupBox.TabIndex = 7
        Me.UnitTemperatureGroupBox.TabStop = False
        Me.UnitTemperatureGroupBox.Tag = "88510"
        Me.UnitTemperatureGroupBox.Text = "Unit Temperature"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(293, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(17, 12)
        Me.Label11.TabIndex = 27
        Me.Label11.Tag = "88514"
        Me.Label11.Text = "℃"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(161, 46)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(17, 12)
        Me.Label10.TabIndex = 26
        Me.Label10.Tag = "88514"
        Me.Label10.Text = "℃"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(161, 21)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(17, 12)
        Me.Label9.TabIndex = 25
        Me.Label9.Tag = "88514"
        Me.Label9.Text = "℃"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(220, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(22, 12)
        Me.Label8.TabIndex = 24
        Me.Label8.Tag = "88513"
        Me.Label8.Text = "WB"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 12)
        Me.Label7.TabIndex = 23
        Me.Label7.Tag = "88512"
        Me.Label7.Text = "Heating DB"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 12)
        Me.Label6.TabIndex = 22
        Me.Label6.Tag = "88511"
        Me.Label6.Text = "Cooling DB"
        '
        'WBTextBox
        '
        Me.WBTextBox.Location = New System.Drawing.Point(248, 18)
        Me.WBTextBox.Name = "WBTextBox"
        Me.WBTextBox.Size = New System.Drawing.Size(39, 19)
        Me.WBTextBox.TabIndex = 10
        Me.WBTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'HeatingDBTextBox
        '
        Me.HeatingDBTextBox.Location = New System.Drawing.Point(116, 43)
        Me.HeatingDBTextBox.Name = "HeatingDBTextBox"
        Me.HeatingDBTextBox.Size = New System.Drawing.Size(39, 19)
        Me.HeatingDBTextBox.TabIndex = 9
        Me.HeatingDBTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RequirementsOfCapacityGroupBox
        '
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.Label17)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.Label16)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.Label15)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.Label14)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.Label13)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.Label12)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.HeatingCapacityTextBox)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.SensibleCapacityTextBox)
        Me.RequirementsOfCapacityGroupBox.Controls.Add(Me.RatedCapacityTextBox)
        Me.RequirementsOfCapacityGroupBox.Location = New System.Drawing.Point(12, 267)
        Me.RequirementsOfCapacityGroupBox.Name = "RequirementsOfCapacityGroupBox"
        Me.RequirementsOfCapacityGroupBox.Size = New System.Drawing.Size(355, 92)
        Me.RequirementsOfCapacityGroupBox.TabIndex = 11
        Me.RequirementsOfCapacityGroupBox.TabStop = False
        Me.RequirementsOfCapacityGroupBox.Tag = "88515"
        Me.RequirementsOfCapacityGroupBox.Text = "Requirements of capacity"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(161, 67)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(20, 12)
        Me.Label17.TabIndex = 33
        Me.Label17.Tag = "88519"
        Me.Label17.Text = "kW"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(161, 42)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(20, 12)
        Me.Label16.TabIndex = 32
        Me.Label16.Tag = "88519"
        Me.Label16.Text = "kW"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(161, 17)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(20, 12)
        Me.Label15.TabIndex = 31
        Me.Label15.Tag = "88519"
        Me.Label15.Text = "kW"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(14, 67)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(93, 12)
        Me.Label14.TabIndex = 30
        Me.Label14.Tag = "88518"
        Me.Label14.Text = "Heating Capacity"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(13, 42)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(97, 12)
        Me.Label13.TabIndex = 29
        Me.Label13.Tag = "88517"
        Me.Label13.Text = "Sensible Capacity"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(14, 17)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(84, 12)
        Me.Label12.TabIndex = 28
        Me.Label12.Tag = "88516"
        Me.Label12.Text = "Rated Capacity"
        '
        'HeatingCapacityTextBox
        '
        Me.HeatingCapacityTextBox.Location = New System.Drawing.Point(116, 64)
        Me.HeatingCapacityTextBox.Name = "HeatingCapacityTextBox"
        Me.HeatingCapacityTextBox.Size = New System.Drawing.Size(39, 19)
        Me.HeatingCapacityTextBox.TabIndex = 14
        Me.HeatingCapacityTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SensibleCapacityTextBox
        '
        Me.SensibleCapacityTextBox.Location = New System.Drawing.Point(116, 39)
        Me.SensibleCapacityTextBox.Name = "SensibleCapacityTextBox"
        Me.SensibleCapacityTextBox.Size = New System.Drawing.Size(39, 19)
        Me.SensibleCapacityTextBox.TabIndex = 13
        Me.SensibleCapacityTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RatedCapacityTextBox
        '
        Me.RatedCapacityTextBox.Location = New System.Drawing.Point(116, 14)
        Me.RatedCapacityTextBox.Name = "RatedCapacityTextBox"
        Me.RatedCapacityTextBox.Size = New System.Drawing.Size(39, 19)
        Me.RatedCapacityTextBox.TabIndex = 12
        Me.RatedCapacityTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(295, 373)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 16
        Me.CloseButton.Tag = "88521"
        Me.CloseButton.Text = "Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(214, 373)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 15
        Me.OKButton.Tag = ""
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 12)
        Me.Label2.TabIndex = 17
        Me.Label2.Tag = "88503"
        Me.Label2.Text = "Unit Name"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 12)
        Me.Label1.TabIndex = 18
        Me.Label1.Tag = "88504"
        Me.Label1.Text = "Floor"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 12)
        Me.Label3.TabIndex = 19
        Me.Label3.Tag = "88505"
        Me.Label3.Text = "Room Name"
        '
        'CreateIndoorUnitDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(379, 405)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.RequirementsOfCapacityGroupBox)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.UnitTemperatureGroupBox)
        Me.Controls.Add(Me.IndoorUnitGroupBox)
        Me.Controls.Add(Me.RoomNameComboBox)
        Me.Controls.Add(Me.FloorComboBox)
        Me.Controls.Add(Me.UnitNameTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CreateIndoorUnitDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CreateIndoorUnitDialog"
        Me.IndoorUnitGroupBox.ResumeLayout(False)
        Me.IndoorUnitGroupBox.PerformLayout()
        Me.UnitTemperatureGroupBox.ResumeLayout(False)
        Me.UnitTemperatureGroupBox.PerformLayout()
        Me.RequirementsOfCapacityGroupBox.ResumeLayout(False)
        Me.RequirementsOfCapacityGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UnitNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FloorComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RoomNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents IndoorUnitGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents IndoorUnitTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ManualSelectionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ModelComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CoolingDBTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UnitTemperatureGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents WBTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HeatingDBTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RequirementsOfCapacityGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents HeatingCapacityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SensibleCapacityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RatedCapacityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label

End Class
End Namespace
