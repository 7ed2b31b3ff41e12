Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports BaseColl = Lorvolin.BaseCollections

Namespace DocumentObjects

    ''' <summary>
    ''' 物件のリストを管理するクラス
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class Documents
        Inherits BaseCollections.CountKeyCollectionBase(Of Documents, Document)

        '----------------------------------------------------------------------------------
        ' コンストラクタ
        '----------------------------------------------------------------------------------
        Public Sub New(ByVal root As Root)
            ' Order matters: _root must be set before LoadFileAccessHistrys, which reads the
            ' history through _root.AppConfig, and the list must exist because the load starts by
            ' clearing it.
            MyBase.New()
            Me._root = root
            Me._fileAccessHistrys = New List(Of String)()
            Me.LoadFileAccessHistrys()
        End Sub

        '----------------------------------------------------------------------------------
        ' ドキュメントアイテムの生成
        '----------------------------------------------------------------------------------
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' Each new Document gets this collection, the key and the main window's SdoWrapper, so
            ' items can be created only once Root.MainWindow is available.
            Return New Document(Me, key, Me._root.MainWindow.SdoWrapper)
        End Function

        '----------------------------------------------------------------------------------
        '
        '----------------------------------------------------------------------------------
        ''' <summary>
        ''' ルート
        ''' </summary>
        <NonSerialized()>
        Protected _root As Root = Nothing

        ''' <summary> ルート </summary>
        Public Overridable ReadOnly Property Root As Root
            Get
                Return Me._root
            End Get
        End Property

        '現在操作中の物件情報を記憶
        Protected _activeItem As Document = Nothing

        ' 現在選択されている Document
        Public Overridable Property ActiveItem() As Document
            Get
                Return Me._activeItem
            End Get
            Set(ByVal value As Document)
                ' Compared by reference, so assigning the document that is already active does
                ' nothing.
                If Me._activeItem IsNot value Then
                    ' 前の Document はすでにクローズされている場合あり
                    Me._activeItem = value
                    ' Assigning Nothing clears the active document silently: neither Active nor
                    ' ActiveItemChanged runs.
                    If Me._activeItem IsNot Nothing Then
                        Me._activeItem.Active()
                        ' The event is raised after the new document's Active call has returned.
                        RaiseEvent ActiveItemChanged(Me, New DocumentEventArgs(Me._activeItem))
                    End If
                End If
            End Set
        End Property

        '----------------------------------------------------------------------------------
        '無名の場合のナンバー用
        '----------------------------------------------------------------------------------
        Protected _nameNumber As Integer = 1

        '----------------------------------------------------------------------------------
        ' 追加.
        '----------------------------------------------------------------------------------
        Protected Overrides Sub Add(ByVal item As Document)
            ' A document without a file path gets a numbered default name: the resource text for
            ' 物件 followed by 1, then 2 for the next unnamed document, and so on.
            If item.FilePath.Length = 0 Then
                item.Text = Me._root.TextManager.GetText(TextResourceKeys.物件) & Me._nameNumber.ToString
                Me._nameNumber += 1
            End If
            MyBase.Add(item)
            ' Keeps newKey above every stored key; for example, adding key 5 while newKey is 3
            ' moves newKey to 6, so a later CreateItem(newKey) in Open cannot reuse a key.
            If item.Key >= Me.newKey Then
                Me.newKey = item.Key + 1
            End If
            ' Raised only after the item is in the collection and newKey has been updated.
            RaiseEvent ItemAdded(Me, New DocumentEventArgs(item))
        End Sub

        '----------------------------------------------------------------------------------
        ' 開く
        '----------------------------------------------------------------------------------
        Public Function Open(ByVal filePath As String) As Document
            Dim document As Document = Nothing
            ' An empty path opens a file dialog that starts in the configured current folder; a
            ' cancelled dialog leaves the path empty, and the method returns Nothing.
            If filePath.Length = 0 Then
                Dim openFileDialog As New OpenFileDialog
                openFileDialog.InitialDirectory = Me._root.AppConfig.CurrentFolderPath
                ' Extensions depend on the application mode: 国内 accepts the default extension plus
                ' the ver30 and ver20 ones, and 海外版 accepts the default plus verEG. Any other mode
                ' leaves Filter unset.
                Select Case Me._root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        openFileDialog.Filter =
                                    "すべてのファイル (*.*)|*.*|" &
                                    Application.ProductName & " ファイル (*" & Me._root.RootRunArgs.DefaultFileExtension &
                                                                        ";*" & DocumentObjects.Document.FileConstants.ver30_FileExtension &
                                                                        ";*" & DocumentObjects.Document.FileConstants.ver20_FileExtension &
                                                                        " )|*" & Me._root.RootRunArgs.DefaultFileExtension &
                                                                        ";*" & DocumentObjects.Document.FileConstants.ver30_FileExtension &
                                                                        ";*" & DocumentObjects.Document.FileConstants.ver20_FileExtension
                    Case Root.ApplicationModeKeys.海外版
                        openFileDialog.Filter =
                                    "すべてのファイル (*.*)|*.*|" &
                                    Application.ProductName & " ファイル (*" & Me._root.RootRunArgs.DefaultFileExtension &
                                                                        ";*" & DocumentObjects.Document.FileConstants.verEG_FileExtension &
                                                                        " )|*" & Me._root.RootRunArgs.DefaultFileExtension &
                                                                        ";*" & DocumentObjects.Document.FileConstants.verEG_FileExtension
                End Select

                ' FilterIndex is 1-based, so 2 preselects the product-file entry rather than all
                ' files.
                openFileDialog.FilterIndex = 2
                If openFileDialog.ShowDialog() = DialogResult.OK Then
                    filePath = openFileDialog.FileName
                End If
                ' The dialog is disposed whether the user chose OK or cancelled.
                openFileDialog.Dispose()
                openFileDialog = Nothing
            End If

            ' Length is converted to Boolean, so any non-empty path counts as True.
            If filePath.Length Then
                ' The document takes the current newKey before it is opened, and it joins the
                ' collection only when its Open succeeds; otherwise it is dropped and Nothing is
                ' returned. Neither the history nor ActiveItem is updated here.
                document = CType(Me.CreateItem(Me.newKey), Document)
                If document.Open(filePath) Then
                    Me.Add(document)
                Else
                    document = Nothing
                End If
            End If
            Return document
        End Function

        Public Function Close() As Boolean
            ' Close serves as the function's own return variable and starts True.
            Close = True
            ' Walks from the last document to the first and stops at the first one whose Close
            ' returns False; documents already closed stay in the collection, and the result is
            ' False.
            For i As Integer = Me.Count - 1 To 0 Step -1
                Dim item As Document = Me.ItemAt(i)
                If item.Close = False Then
                    Close = False
                    Exit For
                End If
            Next i
            ' The collection is cleared only when every document has closed.
            If Close Then
                Me.Clear()
            End If
        End Function

        '----------------------------------------------------------------------------------
        ' ファイルアクセス履歴
        '----------------------------------------------------------------------------------
        '履歴を保存しておく個数
        Protected ReadOnly fileAccessHistryMaxCount As Integer = 10
        ' 履歴
        Protected _fileAccessHistrys As List(Of String) = Nothing
        ' 履歴ロード
        Protected Sub LoadFileAccessHistrys()
            ' Reads slots 1 to 10 and stops at the first empty one, so with slots 1, 2 and 4
            ' filled, only two paths are loaded.
            Me._fileAccessHistrys.Clear()
            Dim index As Integer = 1
            Do While index <= Me.fileAccessHistryMaxCount
                Dim filePath As String = Me._root.AppConfig.GetFileAccessHistry(index)
                If filePath.Length Then
                    Me._fileAccessHistrys.Add(filePath)
                Else
                    Exit Do
                End If
                index += 1
            Loop
        End Sub

        ' 履歴セーブ
        Protected Sub SaveFileAccessHistrys()
            ' Clears all stored slots, then writes the list in order to slots 1, 2 and onward; the
            ' check after incrementing ends the loop once slot 10 has been written.
            Me._root.AppConfig.ClearFileAccessHistrys()
            Dim index As Integer = 1
            For Each filePath As String In Me._fileAccessHistrys
                Me._root.AppConfig.SetFileAccessHistry(index, filePath)
                index += 1
                If index > Me.fileAccessHistryMaxCount Then
                    Exit For
                End If
            Next
        End Sub

        ' 履歴プロパティ
        Public ReadOnly Property FileAccessHistrys() As String()
            Get
                ' Returns a copy, so callers cannot change the list through it.
                Return Me._fileAccessHistrys.ToArray
            End Get
        End Property

        ' 履歴追加
        Public Sub AddFileAccessHistry(ByVal addfilePath As String)

            '同じキーならば先にリストから削除
            For i As Integer = Me._fileAccessHistrys.Count - 1 To 0 Step -1
                ' Paths are compared in full-path form, so a relative spelling matches its
                ' absolute form; walking backwards keeps the indexes valid while RemoveAt shifts
                ' later entries.
                If System.IO.Path.GetFullPath(Me._fileAccessHistrys.Item(i)) = System.IO.Path.GetFullPath(addfilePath) Then
                    Me._fileAccessHistrys.RemoveAt(i)
                End If
            Next i
            ' The newest entry goes first; with ten entries and a new path, the list briefly holds
            ' eleven, and the oldest one, at the end, is dropped.
            Me._fileAccessHistrys.Insert(0, addfilePath)
            ' それでも最大数を越えていれば一番古い履歴を削除
            If Me._fileAccessHistrys.Count > Me.fileAccessHistryMaxCount Then Me._fileAccessHistrys.RemoveAt(Me._fileAccessHistrys.Count - 1)
            ' Persisted at once, and listeners are told afterwards.
            Me.SaveFileAccessHistrys()
            Me.OnFileAccessHistryChanged(New EventArgs) '変更イベント発生
        End Sub
        ' 履歴クリア
        Public Sub ClearFileAccessHistrys()
            ' Clearing also empties the stored slots through SaveFileAccessHistrys, then raises
            ' the change event.
            Me._fileAccessHistrys.Clear()
            Me.SaveFileAccessHistrys()
            Me.OnFileAccessHistryChanged(New EventArgs) '変更イベント発生
        End Sub

        ' 履歴変更
        Public Sub OnFileAccessHistryChanged(ByVal e As EventArgs)
            ' Public, so callers can raise FileAccessHistryChanged themselves; the add and clear
            ' methods use it after saving.
            RaiseEvent FileAccessHistryChanged(Me, e)
        End Sub

        '----------------------------------------------------------------------------------
        ' イベント
        '----------------------------------------------------------------------------------
        Public Event ItemAdded As DocumentsEventHandler
        ''' <summary>
        ''' Raised only from the ActiveItem setter, with a DocumentEventArgs as the event data.
        ''' </summary>
        Public Event ActiveItemChanged As EventHandler
        Public Event FileAccessHistryChanged As EventHandler

    End Class

End Namespace
