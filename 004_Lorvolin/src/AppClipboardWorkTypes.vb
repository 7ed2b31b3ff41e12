''' <summary>
''' Marks a clipboard operation as either Copy (0) or Cut (1).
''' </summary>
Public Enum AppClipboardWorkTypes
    Copy = 0
    Cut = 1
End Enum
