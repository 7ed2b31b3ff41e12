' A collection of temporary files and folders. Each AddFile and AddFolder overload forwards to Add
' with a type, an optional parent folder and a name prefix, and Add builds the item under a new
' key and stores it. The item creates its file or folder on disk while it is being constructed,
' before it is added. The one-argument CreateItem override supplies a plain temporary file in the
' system temp folder with no prefix.
Imports Lorvolin.BaseCollections

Namespace Utilitys
    Public Class TemporaryFiles
        Inherits CountKeyCollectionBase(Of TemporaryFiles, TemporaryFile)

        Public Overloads Function AddFile() As TemporaryFile
            Return Add(TemporaryType.File, Nothing, "")
        End Function
        Public Overloads Function AddFile(ByVal namePrefix As String) As TemporaryFile
            Return Add(TemporaryType.File, Nothing, namePrefix)
        End Function
        Public Overloads Function AddFile(ByVal parentFolder As TemporaryFile, ByVal namePrefix As String) As TemporaryFile
            Return Add(TemporaryType.File, parentFolder, namePrefix)
        End Function
        Public Overloads Function AddFolder() As TemporaryFile
            Return Add(TemporaryType.Folder, Nothing, "")
        End Function
        Public Overloads Function AddFolder(ByVal namePrefix As String) As TemporaryFile
            Return Add(TemporaryType.Folder, Nothing, namePrefix)
        End Function
        Public Overloads Function Add(ByVal Type As TemporaryType, ByVal parentFolder As TemporaryFile, ByVal namePrefix As String) As TemporaryFile
            ' The TemporaryFile constructor creates the file or folder on disk, so it already
            ' exists before Add(item) stores it.
            Dim item As TemporaryFile = CreateItem(newKey, Type, parentFolder, namePrefix)
            Add(item)
            Return item
        End Function

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' Creation by key alone always makes a file with no parent and no prefix, which
            ' TemporaryFile obtains from Path.GetTempFileName.
            Return CreateItem(key, TemporaryType.File, Nothing, "")
        End Function
        Protected Overloads Function CreateItem(ByVal key As Integer, ByVal Type As TemporaryType, ByVal parentFolder As TemporaryFile, ByVal namePrefix As String) As TemporaryFile
            Return New TemporaryFile(Me, key, Type, parentFolder, namePrefix)
        End Function

    End Class
End Namespace
