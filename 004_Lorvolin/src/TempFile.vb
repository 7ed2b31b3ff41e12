''' <summary>
''' Creates a temporary file or folder when constructed and deletes it when disposed. Every
''' constructor ends in the four-argument one, which discards a parent that is not a folder and then
''' calls the shared CreateTempFile or CreateTempFolder. Those two functions can also be used alone
''' to obtain a path without an owning object. Names come from Path.GetRandomFileName or from a
''' caller prefix, with a numeric suffix added on collision for up to 1024 attempts, and an empty
''' path signals failure. Dispose removes the item (recursively for folders) and clears FullPath, so
''' later calls do nothing.
''' </summary>
Public Class TempFile
    Implements IDisposable

    ''' <summary>
    ''' 一時ファイル / フォルダーの種別
    ''' </summary>
    Public Enum TempTypes
        ''' <summary>
        ''' 一時ファイル
        ''' </summary>
        File = 0
        ''' <summary>
        ''' 一時フォルダー
        ''' </summary>
        Folder
    End Enum

    ''' <summary>
    ''' Upper bound on the counter in both create loops: the first try has no suffix, and later
    ''' tries use suffixes 2 through 1024.
    ''' </summary>
    Const _createTryCount As Integer = 1024

    Private _tempType As TempTypes = TempTypes.File
    Private _fullPath As String = Nothing
    Private _disposedValue As Boolean
    ''' <summary>
    ''' 新しい一時ファイルを作成するオブジェクトのコンストラクター
    ''' </summary>
    ''' <remarks>
    ''' 引数に何も渡されない場合、拡張子は .tmp となります。
    ''' </remarks>
    Public Sub New()
        ' With every argument Nothing, CreateTempFile takes the Path.GetTempFileName route, which
        ' creates a .tmp file in the system temp folder.
        Me.New(TempTypes.File, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' 新しい指定された種別の一時ファイルを作成するオブジェクトのコンストラクター
    ''' </summary>
    ''' <param name="tempType">一時オブジェクトの種別</param>
    Public Sub New(tempType As TempTypes)
        Me.New(tempType, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' 新しい作成するオブジェクトのコンストラクター
    ''' </summary>
    ''' <param name="tempType">一時オブジェクトの種別</param>
    ''' <param name="parentFolder">親フォルダー等の TempFile オブジェクト。指定が null または TempTypes.Folder 以外の場合は無視されます</param>
    ''' <param name="namePrefix">新しい一時ファイル、及びフォルダーに付加される文字列（省略可能）</param>
    ''' <param name="extension">一時ファイルの拡張子 例：".ZIP", ".DOC", ".HTML"。tempType が folder の場合は無視される</param>
    Public Sub New(tempType As TempTypes, parentFolder As TempFile, namePrefix As String, [extension] As String)
        Me._tempType = tempType
        ' A file cannot hold children, so a parent that is not a folder is dropped and the item is
        ' created in the system temp folder instead.
        If parentFolder IsNot Nothing AndAlso parentFolder.TempType <> TempTypes.Folder Then
            parentFolder = Nothing
        End If
        If (tempType = TempTypes.File) Then
            ' ファイル
            Me._fullPath = CreateTempFile(parentFolder, namePrefix, [extension])
        Else
            ' フォルダー
            Me._fullPath = CreateTempFolder(parentFolder, namePrefix)
        End If
    End Sub
    ''' <summary>
    ''' リソースの後処理を実行します
    ''' </summary>
    ''' <param name="disposing">マネージオブジェクトを破棄する場合 True。アンマネージオリソースのみを開放する場合は False</param>
    ''' <remarks>
    ''' 内部で作成された一時ファイル / フォルダーを削除します
    ''' </remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            Try
                ' A failed creation leaves an empty path, and such an object deletes nothing.
                ' Delete errors, such as a file still open elsewhere, are swallowed below, so the
                ' item may remain on disk.
                If Me._fullPath IsNot Nothing AndAlso Me._fullPath.Length <> 0 Then
                    ' オブジェクトの削除 を試みる
                    If Me._tempType = TempTypes.File Then
                        ' ファイル
                        IO.File.Delete(Me._fullPath)
                    Else
                        ' フォルダー
                        IO.Directory.Delete(Me._fullPath, True)
                    End If
                End If
            Catch
                ' 例外無し
            End Try
            ' After disposal, FullPath returns Nothing rather than the deleted path.
            Me._fullPath = Nothing
        End If
        Me._disposedValue = True
    End Sub
    ''' <summary>
    ''' リソースの後処理を実行します
    ''' </summary>
    ''' <remarks>
    ''' 内部で作成された一時ファイル / フォルダーを削除します
    ''' </remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' 生成された一時ファイル / フォルダーのフルパス
    ''' </summary>
    Public ReadOnly Property FullPath As String
        Get
            Return Me._fullPath
        End Get
    End Property
    ''' <summary>
    ''' 生成された一時オブジェクトの種別
    ''' </summary>
    Public ReadOnly Property TempType As TempTypes
        Get
            Return Me._tempType
        End Get
    End Property

    ''' <summary>
    ''' 新しい一時ファイル名を取得する
    ''' </summary>
    ''' <param name="parentFolder">null (指定なし)。あるいはオリジナル欄の未使用</param>
    ''' <param name="namePrefix">null、文字列の長さ 0、または付加される文字列</param>
    ''' <param name="extension">拡張子。null か文字列の長さ 0 なら".TMP" になる</param>
    ''' <returns>フルパス。新しい一時ファイルを作成する事が出来なかった場合は長さ 0 の文字列を返す</returns>
    Public Shared Function CreateTempFile([parentFolder] As TempFile, namePrefix As String, [extension] As String) As String
        Dim fullPath As String = ""
        ' Only when every argument is empty does the function defer to Path.GetTempFileName, which
        ' creates the file itself. Any failure of that call is reported as an empty string.
        If parentFolder Is Nothing AndAlso (namePrefix Is Nothing OrElse namePrefix.Length = 0) AndAlso ([extension] Is Nothing OrElse [extension].Length = 0) Then
            Try
                fullPath = IO.Path.GetTempFileName()
            Catch
                fullPath = ""
            End Try
            Return fullPath
        End If
        Dim parentPath As String = Nothing
        If parentFolder Is Nothing Then
            parentPath = IO.Path.GetTempPath()
        Else
            parentPath = parentFolder.FullPath
        End If
        ' The extension is appended verbatim, so callers must include the dot: ".zip" gives a name
        ' like rpt_abcd1234.zip, while "zip" would give rpt_abcd1234zip.
        If [extension] Is Nothing OrElse [extension].Length = 0 Then
            [extension] = ".tmp"
        End If
        Dim tempName As String = Nothing
        Dim count As Integer = 1
        Dim fs As IO.FileStream = Nothing
        ' The random base is drawn once, so retries differ only by the counter suffix. With the
        ' prefix rpt_, the attempts are rpt_abcd1234.tmp, then rpt_abcd12342.tmp, then
        ' rpt_abcd12343.tmp, and so on.
        Dim tempFileName As String = IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName())
        If namePrefix IsNot Nothing AndAlso namePrefix.Length <> 0 Then
            tempFileName = namePrefix + tempFileName
        End If
        Do
            ' ファイル名を生成
            tempName = tempFileName + If(count = 1, "", count.ToString) + [extension]
            ' パス名を生成
            fullPath = IO.Path.Combine(parentPath, tempName)
            ' FileMode.CreateNew fails if the file already exists, so a successful open proves the
            ' name was free. Any failure, including a missing parent folder or denied access,
            ' clears the path and moves on to the next suffix.
            Try
                ' ファイルを作成
                fs = IO.File.Open(fullPath, IO.FileMode.CreateNew)
            Catch
                fs = Nothing
                fullPath = ""
            End Try
            count += 1
        Loop While (fs Is Nothing) AndAlso (count <= _createTryCount)
        ' The stream is closed at once, leaving an empty file for the caller. After 1024 failed
        ' attempts the returned path is empty.
        If fs IsNot Nothing Then
            fs.Close()
        End If
        Return fullPath
    End Function
    ''' <summary>
    ''' 新しい一時フォルダー名を取得する
    ''' </summary>
    ''' <param name="parentFolder">null (指定なし)。あるいはオリジナル欄の未使用</param>
    ''' <param name="namePrefix">null、文字列の長さ 0、または明示的に指定した新しいフォルダー名</param>
    ''' <returns>フルパス。新しい一時ファイルを作成する事が出来なかった場合は長さ 0 の文字列を返す</returns>
    Public Shared Function CreateTempFolder([parentFolder] As TempFile, namePrefix As String) As String
        Dim fullPath As String = ""
        Dim parentPath As String = Nothing
        If parentFolder Is Nothing Then
            parentPath = IO.Path.GetTempPath()
        Else
            parentPath = parentFolder.FullPath
        End If
        Dim tempName As String = Nothing
        Dim count As Integer = 1
        Dim di As IO.DirectoryInfo = Nothing
        Do
            ' With a prefix, the prefix itself is the folder name, giving work, work2, work3 and
            ' so on after collisions. Without a prefix, a fresh random name is drawn on every
            ' attempt.
            If namePrefix Is Nothing OrElse namePrefix.Length = 0 Then
                ' ファイル名を生成
                tempName = IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName())
            Else
                tempName = namePrefix + If(count = 1, "", count.ToString)
            End If
            ' パス名を生成
            fullPath = IO.Path.Combine(parentPath, tempName)
            Try
                ' CreateDirectory does not fail on an existing folder, so this check is what keeps
                ' an existing folder from being adopted. In that case di stays Nothing and the
                ' loop tries the next name.
                If Not IO.Directory.Exists(fullPath) Then
                    di = IO.Directory.CreateDirectory(fullPath)
                End If
            Catch
                di = Nothing
                fullPath = ""
            End Try
            count += 1
        Loop While (di Is Nothing) AndAlso (count <= _createTryCount)
        ' Every name tried was taken, so no folder of this object's stands at the last path.
        If di Is Nothing Then
            fullPath = ""
        End If
        Return fullPath
    End Function
End Class
