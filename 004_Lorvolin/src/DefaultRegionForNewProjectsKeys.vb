''' <summary>
''' Region choices for new projects, with None at zero and regions 1 to 4.
''' </summary>
Public Enum DefaultRegionForNewProjectsKeys
    None = 0
    Europe = 1
    GeneralArea50Hz = 2
    Oceania = 3
    GeneralArea60Hz = 4
End Enum
