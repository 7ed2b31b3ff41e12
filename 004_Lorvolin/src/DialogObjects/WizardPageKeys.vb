' Wizard page keys numbered 1 to 4 in page order, with None at zero.
Namespace DialogObjects
Public Enum WizardPageKeys
    None = 0
    ''' <summary>フロアモード.</summary>
    フロアモード = 1
    ''' <summary>室外機選択.</summary>
    室外機選択 = 2
    ''' <summary>室内機一覧.</summary>
    室内機一覧 = 3
    ''' <summary>室外機一覧.</summary>
    室外機一覧 = 4
End Enum
End Namespace
