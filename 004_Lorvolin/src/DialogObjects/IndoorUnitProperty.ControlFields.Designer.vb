Namespace DialogObjects
Partial Class IndoorUnitProperty
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''roomNameLabel を取得または設定します。
    '''</summary>
    Friend WithEvents roomNameLabel As Label

    '''<summary>
    '''roomNumberLabel を取得または設定します。
    '''</summary>
    Friend WithEvents roomNumberLabel As Label

    '''<summary>
    '''orderTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents orderTextBox As TextBox

    '''<summary>
    '''indoorUnitGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents indoorUnitGroupBox As GroupBox

    '''<summary>
    '''horsePowerLabel を取得または設定します。
    '''</summary>
    Friend WithEvents horsePowerLabel As Label

    '''<summary>
    '''capacityUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents capacityUnitLabel As Label

    '''<summary>
    '''capacityLabel を取得または設定します。
    '''</summary>
    Friend WithEvents capacityLabel As Label

    '''<summary>
    '''modelNameLabel を取得または設定します。
    '''</summary>
    Friend WithEvents modelNameLabel As Label

    '''<summary>
    '''typeLabel を取得または設定します。
    '''</summary>
    Friend WithEvents typeLabel As Label

    '''<summary>
    '''extensionRadioButton を取得または設定します。
    '''</summary>
    Friend WithEvents extensionRadioButton As RadioButton

    '''<summary>
    '''installationRadioButton を取得または設定します。
    '''</summary>
    Friend WithEvents installationRadioButton As RadioButton

    '''<summary>
    '''drawingNumberTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents drawingNumberTextBox As TextBox

    '''<summary>
    '''drawingNoLabel を取得または設定します。
    '''</summary>
    Friend WithEvents drawingNoLabel As Label

    '''<summary>
    '''horsePowerValueLabel を取得または設定します。
    '''</summary>
    Friend WithEvents horsePowerValueLabel As Label

    '''<summary>
    '''capacityValueLabel を取得または設定します。
    '''</summary>
    Friend WithEvents capacityValueLabel As Label

    '''<summary>
    '''indoorUnitComboBox を取得または設定します。
    '''</summary>
    Friend WithEvents indoorUnitComboBox As ComboBox

    '''<summary>
    '''divisionComboBox を取得または設定します。
    '''</summary>
    Friend WithEvents divisionComboBox As ComboBox

    '''<summary>
    '''indoorUnitPictureBox を取得または設定します。
    '''</summary>
    Friend WithEvents indoorUnitPictureBox As PictureBox

    '''<summary>
    '''indoorUnitImageLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorUnitImageLabel As Label

    '''<summary>
    '''dbLabel を取得または設定します。
    '''</summary>
    Friend WithEvents dbLabel As Label

    '''<summary>
    '''dbSummerTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents dbSummerTextBox As TextBox

    '''<summary>
    '''summerLabel を取得または設定します。
    '''</summary>
    Friend WithEvents summerLabel As Label

    '''<summary>
    '''indoorConditionsGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsGroupBox As GroupBox

    '''<summary>
    '''wbSummerTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents wbSummerTextBox As TextBox

    '''<summary>
    '''rhSummerTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents rhSummerTextBox As TextBox

    '''<summary>
    '''winterLabel を取得または設定します。
    '''</summary>
    Friend WithEvents winterLabel As Label

    '''<summary>
    '''indoorConditionsSummerRhUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsSummerRhUnitLabel As Label

    '''<summary>
    '''rhLabel を取得または設定します。
    '''</summary>
    Friend WithEvents rhLabel As Label

    '''<summary>
    '''wbLabel を取得または設定します。
    '''</summary>
    Friend WithEvents wbLabel As Label

    '''<summary>
    '''indoorConditionsSummerWbUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsSummerWbUnitLabel As Label

    '''<summary>
    '''indoorConditionsSummerLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsSummerLabel As Label

    '''<summary>
    '''rhWinterTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents rhWinterTextBox As TextBox

    '''<summary>
    '''indoorConditionsWinterRhUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsWinterRhUnitLabel As Label

    '''<summary>
    '''indoorConditionsWinterWbUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsWinterWbUnitLabel As Label

    '''<summary>
    '''indoorConditionsWinterDbUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents indoorConditionsWinterDbUnitLabel As Label

    '''<summary>
    '''wbWinterTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents wbWinterTextBox As TextBox

    '''<summary>
    '''dbWinterTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents dbWinterTextBox As TextBox

    '''<summary>
    '''ElevDifferenceIndoorAndOutdoorUnitsGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents ElevDifferenceIndoorAndOutdoorUnitsGroupBox As GroupBox

    '''<summary>
    '''explanationLabel を取得または設定します。
    '''</summary>
    Friend WithEvents explanationLabel As Label

    '''<summary>
    '''systemSettingValueLabel を取得または設定します。
    '''</summary>
    Friend WithEvents systemSettingValueLabel As Label

    '''<summary>
    '''systemSettingLabel を取得または設定します。
    '''</summary>
    Friend WithEvents systemSettingLabel As Label

    '''<summary>
    '''systemSettingUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents systemSettingUnitLabel As Label

    '''<summary>
    '''elevDifferenceIndoorAndOutodoorUnitsUnitLabel を取得または設定します。
    '''</summary>
    Friend WithEvents elevDifferenceIndoorAndOutodoorUnitsUnitLabel As Label

    '''<summary>
    '''elevationTextBox を取得または設定します。
    '''</summary>
    Friend WithEvents elevationTextBox As TextBox

    '''<summary>
    '''remoteControllerGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents remoteControllerGroupBox As GroupBox

    '''<summary>
    '''remoteControllerComboBox を取得または設定します。
    '''</summary>
    Friend WithEvents remoteControllerComboBox As ComboBox

    '''<summary>
    '''remoteControllerCountComboBox を取得または設定します。
    '''</summary>
    Friend WithEvents remoteControllerCountComboBox As ComboBox

    '''<summary>
    '''remoteControllerCountLabel を取得または設定します。
    '''</summary>
    Friend WithEvents remoteControllerCountLabel As Label

    '''<summary>
    '''remoteControllerLabel を取得または設定します。
    '''</summary>
    Friend WithEvents remoteControllerLabel As Label

    '''<summary>
    '''controllersGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents controllersGroupBox As GroupBox

    '''<summary>
    '''timerCheckBox を取得または設定します。
    '''</summary>
    Friend WithEvents timerCheckBox As CheckBox

    '''<summary>
    '''relayBoardCheckBox を取得または設定します。
    '''</summary>
    Friend WithEvents relayBoardCheckBox As CheckBox

    '''<summary>
    '''okButton を取得または設定します。
    '''</summary>
    Friend WithEvents okButton As Button

    '''<summary>
    '''cancel_Button を取得または設定します。
    '''</summary>
    Friend WithEvents cancel_Button As Button

    '''<summary>
    '''_econaviGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents _econaviGroupBox As GroupBox

    '''<summary>
    '''_econaviComboBox を取得または設定します。
    '''</summary>
    Friend WithEvents _econaviComboBox As ComboBox

    '''<summary>
    '''_econaviLabel を取得または設定します。
    '''</summary>
    Friend WithEvents _econaviLabel As Label

    '''<summary>
    '''angleGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents angleGroupBox As GroupBox

    '''<summary>
    '''angleUpDown を取得または設定します。
    '''</summary>
    Friend WithEvents angleUpDown As NumericUpDown

    '''<summary>
    '''angleLabel を取得または設定します。
    '''</summary>
    Friend WithEvents angleLabel As Label

    '''<summary>
    '''roomNameComboBox を取得または設定します。
    '''</summary>
    Friend WithEvents roomNameComboBox As ComboBox

    '''<summary>
    '''elevationGroupBox を取得または設定します。
    '''</summary>
    Friend WithEvents elevationGroupBox As GroupBox
End Class
End Namespace
