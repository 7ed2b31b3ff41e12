''' <summary>
''' Tags clipboard sheet data as Text (0), Row (1) or Col (2).
''' </summary>
Public Enum AppClipboardSheetDataTypes
    Text = 0
    Row = 1
    Col = 2
End Enum
