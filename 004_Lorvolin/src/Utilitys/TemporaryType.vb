' Distinguishes whether a temporary path is a file or a folder.
Namespace Utilitys

    Public Enum TemporaryType
        File
        Folder
    End Enum

End Namespace
