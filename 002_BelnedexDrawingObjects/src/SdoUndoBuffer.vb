' Keeps the undo history of a page. SdoUndoBufferCollection is a list of SdoUndoBuffer entries
' with a cursor, _activeIndex: entries before it can be undone and entries from it onward can be
' redone. Each SdoUndoBuffer groups SdoUndoBufferItem records, which hold a shape's or a layer's
' serialized state, key and position, plus key sets for fast membership tests. Adding a buffer
' drops every redo entry, trims the oldest ones to stay under MaxUndoCount, appends, moves the
' cursor to the end and notifies the page. Every mutator does nothing while the collection's
' Enabled is False.
Imports System.Drawing
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime

''' <summary>
''' SdoPageクラスに引き渡す取り消しデータクラス
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class SdoUndoBuffer
    Implements IDisposable
    Implements IEnumerable(Of SdoUndoBufferItem)

    '× IObjectToXMLable

    '● メンバーフィルタ
    Protected _ownerCollection As SdoUndoBufferCollection
    ''' <summary>
    ''' Records in the order they were added; AddShape with children puts each child's record before
    ''' its parent's.
    ''' </summary>
    Protected _items As List(Of SdoUndoBufferItem)
    ''' <summary>
    ''' Used as a set of shape keys (the values stay Nothing) so ContainsShapeKey needs no scan of
    ''' _items.
    ''' </summary>
    Protected _shapeKeys As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Same set role for layer keys, filled from layer records.
    ''' </summary>
    Protected _layerKeys As Dictionary(Of Integer, String)


    '● コンストラクタ・デストラクタ・Dispose
#Region "コンストラクタ・デストラクタ・Dispose"

    ''' <summary>
    ''' 作成者によって呼び出されるコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal ownerCollection As SdoUndoBufferCollection)
        _ownerCollection = ownerCollection
        _items = New List(Of SdoUndoBufferItem)
        _shapeKeys = New Dictionary(Of Integer, String)()  '値はnullでよい
        _layerKeys = New Dictionary(Of Integer, String)()  '値はnullでよい
    End Sub

    ''' <summary>
    ''' IDisposableインターフェイスの実装
    ''' </summary>
    ''' <remarks></remarks>
    Private _isDisposed As Boolean = False

    ''' <summary>
    ''' リソースを破棄します
    ''' </summary>
    ''' <param name="disposing">
    ''' disposingの値 | 状況
    ''' --------------+--------------------------------------------------------------------
    '''   True        | Disposeメソッド(2個あるうちでパブリックでない方Dispose（引数あり）)
    '''               | から呼ばれた。マネージ、非マネージの両リソースを解放する。
    ''' --------------+--------------------------------------------------------------------
    '''   False       | デストラクタから呼ばれた。非マネージリソースのみ解放する。
    '''               | ※マネージリソースは既に解放ずみだから。
    ''' --------------+--------------------------------------------------------------------
    ''' </param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' The flag makes repeated Dispose calls do nothing; after the first one the owner and item
        ' list are dropped.
        If Not _isDisposed Then
            If disposing Then
                '★マネージリソースの解放
                '(Disposeインターフェイス対応オブジェクトのDispose処理、等)
            End If
            '★非マネージリソースの解放
            '(Win32Apiのリソース解放、等)
            _ownerCollection = Nothing
            _items = Nothing
            _isDisposed = True
        End If

    End Sub

    ''' <summary>
    ''' すべてのリソースを解放します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() _
        Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' デストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Finalize()
        'リソース　クリーンナップコード（非マネージリソースの解放）
        Dispose(False)
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' IEnumerable(Of SdoUndoBufferItem)インターフェイス実装
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Shadows Function GetEnumerator() As IEnumerator(Of SdoUndoBufferItem) _
        Implements IEnumerable(Of SdoUndoBufferItem).GetEnumerator
        ' Enumerates the records in recording order.
        Return _items.GetEnumerator
    End Function

    ''' <summary>
    ''' IEnumerableインターフェイス実装
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator
    End Function

#End Region

    '● プロパティ
    Public ReadOnly Property Count() As Integer
        Get
            Return _items.Count
        End Get
    End Property

    Public Function ContainsShapeKey(ByVal shapeKey As Integer) As Boolean
        Return _shapeKeys.ContainsKey(shapeKey)
    End Function

    Public Function ContainsLayerKey(ByVal layerKey As Integer) As Boolean
        Return _layerKeys.ContainsKey(layerKey)
    End Function

    Public ReadOnly Property Item(ByVal index As Integer) As SdoUndoBufferItem
        Get
            Return _items.Item(index)
        End Get
    End Property

    '● データ操作
    Public Sub AddRange(ByVal itemRange As SdoUndoBuffer)
        ' Records of the other buffer are appended as they are, and their keys are registered
        ' here: shape records by ShapeKey, all other records by LayerKey.
        If _ownerCollection.Enabled Then
            _items.AddRange(itemRange)
            For Each item As SdoUndoBufferItem In itemRange
                If item.ObjectType = SdoUndoObjectTypes.Shape Then
                    If Not _shapeKeys.ContainsKey(item.ShapeKey) Then
                        _shapeKeys.Add(item.ShapeKey, Nothing)
                    End If
                Else
                    If Not _layerKeys.ContainsKey(item.LayerKey) Then
                        _layerKeys.Add(item.LayerKey, Nothing)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Records one shape's current state; shapeKey -1 produces a record with only ObjectType,
    ''' Action and key, and no snapshot.
    ''' </summary>
    Public Sub AddShape(ByVal undoAction As SdoUndoActionTypes, ByVal shapeKey As Integer, Optional ByVal childAdd As Boolean = False, Optional ByVal isClipboardCopy As Boolean = False)
        If _ownerCollection.Enabled Then
            Dim bufferItem As New SdoUndoBufferItem
            Dim shapes = _ownerCollection.Page.Shapes
            With bufferItem
                'ObjectTypeとActionは確定
                .ObjectType = SdoUndoObjectTypes.Shape
                .Action = undoAction
                .ShapeKey = shapeKey
                ' The snapshot holds the previous key for restoring order, the serialized data,
                ' whether the shape was selected, and its Tag.
                If shapeKey <> -1 Then
                    .ShapePrevKey = shapes.PreviousKey(shapeKey)
                    .ShapeSerializeDatas = shapes.Item(shapeKey).Serialize(isClipboardCopy)
                    .ShapeSelect = _ownerCollection.Page.Selection.Contains(shapes.Item(shapeKey))
                    .ShapeTag = shapes.Item(shapeKey).Tag
                End If
            End With
            ' Children are recorded recursively from last to first before the parent's own record,
            ' e.g. a parent P with children A and B (none nested) yields B, A, then P.
            If childAdd Then
                If shapeKey <> -1 Then
                    For i As Integer = shapes.Item(shapeKey).ChildShapeKeys.Count - 1 To 0 Step -1
                        AddShape(undoAction, shapes.Item(shapeKey).ChildShapeKeys.Item(i), childAdd, isClipboardCopy)
                    Next
                End If
            End If
            _items.Add(bufferItem)
            ' The key set is updated even for -1, so ContainsShapeKey(-1) is then true.
            If Not _shapeKeys.ContainsKey(bufferItem.ShapeKey) Then
                _shapeKeys.Add(bufferItem.ShapeKey, Nothing)
            End If
        End If
    End Sub

    Public Sub AddSelectionAll(ByVal undoAction As SdoUndoActionTypes)
        If _ownerCollection.Enabled Then
            For Each shape In _ownerCollection.Page.Selection
                ' Only shapes that IsIndependentSelect accepts are recorded, each together with
                ' its children.
                If _ownerCollection.Page.Selection.IsIndependentSelect(shape) Then
                    AddShape(undoAction, shape.Key, True)
                End If
            Next
        End If
    End Sub

    Public Sub AddLayer(ByVal undoAction As SdoUndoActionTypes, ByVal layer As SdoLayer)
        If _ownerCollection.Enabled Then
            Dim bufferItem As New SdoUndoBufferItem
            With bufferItem
                'ObjectTypeとActionは確定
                .ObjectType = SdoUndoObjectTypes.Layer
                .Action = undoAction
                .LayerKey = layer.Key
                ' The layer's position is kept with its serialized data and Tag.
                .LayerIndex = layer.IndexOf
                .LayerSerializeDatas = layer.Serialize
                .LayerTag = layer.Tag
            End With
            _items.Add(bufferItem)
            If Not _layerKeys.ContainsKey(bufferItem.LayerKey) Then
                _layerKeys.Add(bufferItem.LayerKey, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key sets are left unchanged, so a removed record's key still counts for ContainsShapeKey
    ''' and ContainsLayerKey.
    ''' </summary>
    Public Sub Remove(ByVal item As SdoUndoBufferItem)
        If _ownerCollection.Enabled Then
            _items.Remove(item)
        End If
    End Sub

    ''' <summary>
    ''' One line per record, prefixed with its index.
    ''' </summary>
    Public Function ToStringOfDebug(ByVal page As SdoPage) As String
        Dim res As String = ""
        Dim i As Integer = 0
        For Each item As SdoUndoBufferItem In _items
            res += i.ToString + ", " + item.ToStringOfDebug(page) + vbCrLf
            i += 1
        Next
        Return res
    End Function

End Class
''' <summary>
''' SdoUndoBufferを複数保持するコレクションクラス
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class SdoUndoBufferCollection
    Implements IEnumerable(Of SdoUndoBuffer)
    Implements IDisposable

    '× IObjectToXMLable

    '● メンバーフィルタ
    <NonSerialized()> Private _page As SdoPage = Nothing
    ''' <summary>
    ''' Upper bound on stored buffers; 50 unless MaxUndoCount changes it.
    ''' </summary>
    Private _maxUndoCount As Integer = 50
    Private _items As List(Of SdoUndoBuffer) = Nothing
    ''' <summary>
    ''' Count of undoable buffers, kept between 0 and _items.Count; ActiveItem is the buffer just
    ''' before it.
    ''' </summary>
    Private _activeIndex As Integer = 0
    Private _enabled As Boolean = True
    ''' <summary>
    ''' Any change to the history sets this to False; only the Saved setter turns it back to True.
    ''' </summary>
    Private _saved As Boolean = True

    '● コンストラクタ・デストラクタ・Dispose
#Region "コンストラクタ・デストラクタ・Dispose"

    ''' <summary>
    ''' 作成者によって呼び出されるコンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByRef page As SdoPage)
        MyBase.New()
        _page = page
        _items = New List(Of SdoUndoBuffer)
    End Sub

    Private _isDisposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(ByVal Disposing As Boolean)
        If Not Me._isDisposed Then
            If Disposing Then
            End If
            'マネージ解放処理
            '（通常非マネージ解消処理は実行しない　VBではアンマネージは意識しない）
            _items = Nothing
            _page = Nothing
            Me._isDisposed = True
        End If
    End Sub

    Public Overloads Sub Dispose() _
            Implements System.IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
#End Region

    '● IEnumerable(Of SdoUndoBuffer)実装
    Public Overridable Shadows Function GetEnumerator() As IEnumerator(Of SdoUndoBuffer) _
        Implements IEnumerable(Of SdoUndoBuffer).GetEnumerator
        Return _items.GetEnumerator
    End Function

    '● IEnumerable実装
    Public Overridable Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator
    End Function

    '● プロパティ
    Public ReadOnly Property Page() As SdoPage
        Get
            Return _page
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _items.Count
        End Get
    End Property

    ''' <summary>
    ''' Every mutating member below checks this flag and does nothing while it is False.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    Public Property MaxUndoCount() As Integer
        Get
            Return _maxUndoCount
        End Get
        Set(ByVal value As Integer)
            If value <> _maxUndoCount Then
                _maxUndoCount = value
                'コレクション内のバッファ数を調整
                While (_items.Count > _maxUndoCount) AndAlso (_items.Count > 0)
                    ' Oldest buffers go first, and the cursor moves down with them so it keeps
                    ' pointing after the same buffers; e.g. 50 buffers with cursor 50 cut to 30
                    ' leaves cursor 30, while a cursor of 10 stops at 0.
                    _items.RemoveAt(0)
                    If _activeIndex > 0 Then _activeIndex -= 1
                End While
            End If
        End Set
    End Property

    '戻すことができるか？
    Public Function CanUndo() As Boolean
        ' At least one buffer lies before the cursor.
        Return _activeIndex > 0
    End Function

    '進めることができるか？
    Public Function CanRado() As Boolean
        ' At least one buffer lies at or after the cursor.
        Return _activeIndex < _items.Count
    End Function

    Public Property Saved() As Boolean
        Get
            Return _saved
        End Get
        Set(ByVal value As Boolean)
            _saved = value
        End Set
    End Property

    Public Function ContainsShapeKey(ByVal shapeKey As Integer) As Boolean
        Dim res As Boolean = False
        ' Only buffers before the cursor are searched, so keys that appear only in redo entries
        ' are not found.
        For i As Integer = 0 To _activeIndex - 1
            If _items.Item(i).ContainsShapeKey(shapeKey) Then
                res = True
                Exit For
            End If
        Next
        Return res
    End Function

    Public Function ContainsLayerKey(ByVal layerKey As Integer) As Boolean
        Dim res As Boolean = False
        For i As Integer = 0 To _activeIndex - 1
            If _items.Item(i).ContainsLayerKey(layerKey) Then
                res = True
                Exit For
            End If
        Next
        Return res
    End Function

    Public Sub Clear()
        ' Does nothing while disabled; otherwise empties the history, marks it unsaved and resets
        ' the cursor.
        If _enabled Then
            If _items IsNot Nothing Then
                _items.Clear()
                _saved = False
            End If
            _activeIndex = 0
        End If
    End Sub

    Public Function Create() As SdoUndoBuffer
        ' The new buffer is bound to this collection but not yet stored in it; Add(item) stores
        ' it.
        Return New SdoUndoBuffer(Me)
    End Function

    Public Function Add() As SdoUndoBuffer
        Dim res As SdoUndoBuffer = Nothing
        If _enabled Then
            ' Returns Nothing while disabled, so callers get no buffer to fill.
            res = Create()
            Add(res)
        End If
        Return res
    End Function

    Public Sub Add(ByVal item As SdoUndoBuffer)
        If _enabled Then
            'activeIndex以降の要素を削除
            Do While _activeIndex < _items.Count
                ' Buffers at or after the cursor are discarded newest first, so recording after an
                ' undo drops every redo step; e.g. 5 buffers with cursor 3 leaves 3.
                _items.RemoveAt(_items.Count - 1)
            Loop
            '_maxUndoCountを超えていない事を保証。
            Do While _items.Count >= _maxUndoCount
                ' Trimming from the front, with the cursor moved down, leaves room for the new
                ' buffer; e.g. 50 stored with a limit of 50 drops one and the cursor goes to 49.
                _items.RemoveAt(0)
                _activeIndex -= 1
            Loop
            _items.Add(item)
            ' The new buffer is undoable at once, and the cursor is set before the page is
            ' notified.
            _activeIndex = _items.Count
            _page.OnUndoBufferAdded(EventArgs.Empty)
            _saved = False
        End If
    End Sub

    Public Sub RemoveLast()
        If _enabled Then
            If _items.Count > 0 Then
                _items.RemoveAt(_items.Count - 1)
                ' The newest buffer is removed whatever the cursor's position; the cursor is
                ' clamped only when it would point past the end.
                If _activeIndex > _items.Count Then _activeIndex = _items.Count
            End If
        End If
    End Sub

    '● データ操作
    Public ReadOnly Property ActiveItem() As SdoUndoBuffer
        Get
            ' Nothing when the cursor is at 0, otherwise the buffer just before the cursor.
            Dim res As SdoUndoBuffer = Nothing
            If _activeIndex > 0 Then
                res = _items.Item(_activeIndex - 1)
            End If
            Return res
        End Get
    End Property

    Public ReadOnly Property Item(ByVal index As Integer) As SdoUndoBuffer
        Get
            Return _items.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Only the cursor advances here; these methods apply no buffer contents themselves.
    ''' </summary>
    Public Sub MoveNext()
        If _enabled Then
            If _activeIndex < _items.Count Then
                _activeIndex += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the cursor moves back, and never below 0.
    ''' </summary>
    Public Sub MoveBack()
        If _enabled Then
            If _activeIndex > 0 Then
                _activeIndex -= 1
            End If
        End If
    End Sub

End Class

''' <summary>
''' SdoUndoBufferクラス内で使用されるクラス。
''' 内部変数をすべてパブリックとしている。
''' （そうしないと、コレクションでListは使用できない。）
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class SdoUndoBufferItem
    Implements IDisposable

    Public ObjectType As SdoUndoObjectTypes = SdoUndoObjectTypes.None
    Public Action As SdoUndoActionTypes = SdoUndoActionTypes.None
    ''' <summary>
    ''' -1 marks a key or index not recorded; shape records fill the Shape fields and layer records
    ''' the Layer fields.
    ''' </summary>
    Public ShapeKey As Integer = -1
    ''' <summary>
    ''' Key returned by the shape collection's PreviousKey when the record was made.
    ''' </summary>
    Public ShapePrevKey As Integer = -1
    Public ShapeSerializeDatas As SdoSerializeData = Nothing
    Public ShapeSelect As Boolean = False
    Public ShapeTag As Object = Nothing
    Public LayerKey As Integer = -1
    Public LayerIndex As Integer = -1
    Public LayerSerializeDatas As Byte()
    Public LayerTag As Object = Nothing

    '● コンストラクタ・デストラクタ（必要な場合のみ記述する）
    Public Sub New()
        MyBase.New()
    End Sub

    '● コンストラクタ・デストラクタ
    Private _isDisposed As Boolean = False

    Protected Overridable Overloads Sub Dispose(ByVal Disposing As Boolean)
        If Not Me._isDisposed Then
            If Disposing Then
                'マネージドリソースの解放
            End If
            'アンマネージドリソースの解放
            ShapeSerializeDatas = Nothing
            ' Releasing the serialized snapshots is all Dispose does.
            LayerSerializeDatas = Nothing
            Me._isDisposed = True
        End If
    End Sub

    Public Overloads Sub Dispose() _
        Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function ToStringOfDebug(ByVal page As SdoPage) As String
        Dim res As String = ""
        res += "ObjectType=" + ObjectType.ToString
        res += ", Action=" + Action.ToString
        res += ", ShapeKey=" + ShapeKey.ToString
        ' The shape type is looked up in the page as it stands now, and "nothing" is shown when
        ' the key is absent.
        res += ", ShapeType=" + If(page.Shapes.Contains(ShapeKey), page.Shapes.Item(ShapeKey).ShapeType.ToString, "nothing")
        res += ", ShapePrevKey=" + ShapePrevKey.ToString
        res += ", LayerKey=" + LayerKey.ToString
        Return res
    End Function

End Class
