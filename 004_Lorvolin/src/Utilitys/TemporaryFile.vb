' An item of the TemporaryFiles collection that creates one temporary file or folder when it is
' constructed and deletes it on Dispose. The item is placed in the system temp folder or inside
' another item that is a folder. With a name prefix, the names are numbered (prefix1, prefix2, …).
' Without one, they are random, except that a file with no parent and no prefix comes from
' Path.GetTempFileName. Creation failures are not thrown: FullPath is left as "", and Dispose then
' has nothing to delete.
Imports Lorvolin.BaseCollections
Imports System.IO

Namespace Utilitys
    Public Class TemporaryFile
        Inherits CountKeyObjectItemBase(Of TemporaryFiles, TemporaryFile)

        ''' <summary>
        ''' The greatest number of names tried before creation gives up.
        ''' </summary>
        Protected Const createTryCount As Integer = 1024

        Protected _type As TemporaryType = TemporaryType.File
        Protected _fullPath As String = ""

        Public Sub New(ByVal ownerCollection As TemporaryFiles, ByVal key As Integer, ByVal type As TemporaryType, ByVal parentFolder As TemporaryFile, ByVal namePrefix As String)
            MyBase.New(ownerCollection, key)
            _type = type
            ' A parent that is a file, not a folder, is ignored, and the system temp folder is
            ' used instead.
            If parentFolder Is Nothing = False AndAlso parentFolder.Type <> TemporaryType.Folder Then
                parentFolder = Nothing
            End If
            Select Case type
                Case TemporaryType.File
                    _fullPath = CreateTempFile(parentFolder, namePrefix)
                Case Else
                    _fullPath = CreateTempFolder(parentFolder, namePrefix)
            End Select
        End Sub
        Public Overrides Sub Dispose()
            If _disposed Then
                Exit Sub
            End If
            ' An empty path means nothing was created, so there is nothing to delete. Deletion
            ' errors are swallowed, and a folder is deleted recursively, which also removes any
            ' files of other items placed inside it.
            If _fullPath.Length Then
                Try
                    Select Case _type
                        Case TemporaryType.File
                            File.Delete(_fullPath)
                        Case Else
                            Directory.Delete(_fullPath, True)
                    End Select
                Catch

                End Try
                ' Cleared so that a repeated Dispose does not try to delete the same path again.
                _fullPath = ""
            End If
            MyBase.Dispose()

        End Sub

        Protected Overridable Function CreateTempFile(ByVal parentFolder As TemporaryFile, ByVal namePrefix As String) As String
            Dim result As String = ""
            If parentFolder Is Nothing AndAlso namePrefix.Length = 0 Then
                Try
                    ' Path.GetTempFileName creates a zero-byte file in the system temp folder and
                    ' returns its path.
                    result = Path.GetTempFileName()
                Catch
                    result = ""
                End Try
            Else
                Dim tempPath As String = Nothing
                If parentFolder Is Nothing Then
                    tempPath = Path.GetTempPath
                Else
                    tempPath = parentFolder.FullPath
                End If
                Dim targetName As String = Nothing
                Dim ii As Integer = 1
                Dim targetStream As System.IO.FileStream = Nothing
                Do
                    If namePrefix.Length = 0 Then
                        targetName = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName()) & ".tmp"
                    Else
                        ' For the prefix "log" the names tried are log1.tmp, log2.tmp and so on,
                        ' up to log1024.tmp.
                        targetName = namePrefix & ii.ToString & ".tmp"
                    End If
                    result = Path.Combine(tempPath, targetName)
                    Try
                        ' FileMode.CreateNew fails when the file already exists, so an existing
                        ' file is never reused or overwritten. Any failure moves on to the next
                        ' name.
                        targetStream = File.Open(result, FileMode.CreateNew)
                    Catch
                        targetStream = Nothing
                        result = ""
                    End Try
                    ii += 1
                Loop While targetStream Is Nothing AndAlso ii <= createTryCount
                If targetStream IsNot Nothing Then
                    ' The stream is closed at once, leaving an empty file on disk that reserves
                    ' the name.
                    targetStream.Close()
                End If
            End If
            Return result
        End Function

        Protected Overridable Function CreateTempFolder(ByVal parentFolder As TemporaryFile, ByVal namePrefix As String) As String
            Dim result As String = ""
            Dim tempPath As String = Nothing
            If parentFolder Is Nothing Then
                tempPath = Path.GetTempPath
            Else
                tempPath = parentFolder.FullPath
            End If
            Dim targetName As String = Nothing
            Dim ii As Integer = 1
            Dim targetInfo As System.IO.DirectoryInfo = Nothing
            Do
                If namePrefix.Length = 0 Then
                    targetName = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName())
                Else
                    targetName = namePrefix & ii.ToString
                End If
                result = Path.Combine(tempPath, targetName)
                Try
                    ' An existing folder is skipped without being claimed: targetInfo stays
                    ' Nothing, so the loop tries the next name.
                    If Not Directory.Exists(result) Then
                        targetInfo = Directory.CreateDirectory(result)
                    End If
                Catch
                    targetInfo = Nothing
                    result = ""
                End Try
                ii += 1
            Loop While targetInfo Is Nothing AndAlso ii <= createTryCount
            ' Every name tried was taken, so no folder of this item's stands at the last path.
            If targetInfo Is Nothing Then
                result = ""
            End If
            Return result
        End Function

        Public ReadOnly Property Type() As TemporaryType
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property FullPath() As String
            Get
                Return _fullPath
            End Get
        End Property
    End Class
End Namespace
