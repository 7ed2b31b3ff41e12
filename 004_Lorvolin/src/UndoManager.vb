' Keeps undo and redo history as two stacks of IUndoMemory entries and raises events when data or
' availability changes. Edits are recorded between BeginRecord and EndRecord. During a recording,
' AddMemory gathers entries into one CollectionUndoMemory. The outermost EndRecord pushes that
' group as a single undo step and clears redo history. Undo and Redo each move one entry between
' the stacks.
Option Strict On
Option Explicit On

''' <summary>
''' Each entry reverses or reapplies its own change; it is called before it moves to the other
''' stack.
''' </summary>
Public Interface IUndoMemory
    Sub Undo()
    Sub Redo()
End Interface
Public NotInheritable Class UndoManager

    'イベントの定義
    Public Event DataChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event CanUndoChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event CanRedoChanged(ByVal sender As Object, ByVal e As System.EventArgs)

#Region "プロパティ"
    ''' <summary>
    ''' アンドゥが可能かを取得します。
    ''' </summary>
    Public ReadOnly Property CanUndo As Boolean
        Get
            Return _undoStack.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' リドゥが可能かを取得します。
    ''' </summary>
    Public ReadOnly Property CanRedo As Boolean
        Get
            Return _redoStack.Count > 0
        End Get
    End Property
#End Region

    Private _undoStack As New Stack(Of IUndoMemory)
    Private _redoStack As New Stack(Of IUndoMemory)

    ''' <summary>
    ''' 現在のグループデータ記憶の深さを取得します。
    ''' </summary>
    Private _memoryRecordingCounter As Integer = 0
    ''' <summary>
    ''' Group built during a recording; the first AddMemory creates it, and the outermost EndRecord
    ''' hands it to the undo stack.
    ''' </summary>
    Private _activeCollectionUndoMemory As CollectionUndoMemory = Nothing

    Public Sub Clear()
        _memoryRecordingCounter = 0
        _activeCollectionUndoMemory = Nothing
        OnDataChanged()

        '元に戻すアクションがあればクリア
        If _undoStack.Count <> 0 Then
            _undoStack.Clear()
            OnCanUndoChanged()
        End If
        'やり直しアクションがあればクリア
        If _redoStack.Count <> 0 Then
            _redoStack.Clear()
            OnCanRedoChanged()
        End If
    End Sub

    ''' <summary>
    ''' Stack.Pop throws on an empty stack, so check CanUndo before calling.
    ''' </summary>
    Public Sub Undo()
        'データを元に戻す
        Dim m As IUndoMemory = _undoStack.Pop
        m.Undo()
        _redoStack.Push(m)
        OnDataChanged()
        '移動済み通知
        If _undoStack.Count = 0 Then OnCanUndoChanged()
        ' A redo count of exactly one means redo has just become available, so the event fires
        ' only on that change.
        If _redoStack.Count = 1 Then OnCanRedoChanged()
    End Sub

    Public Sub Redo()
        'データをやり直す
        Dim m As IUndoMemory = _redoStack.Pop
        m.Redo()
        _undoStack.Push(m)
        OnDataChanged()
        '移動済み通知
        If _redoStack.Count = 0 Then OnCanRedoChanged()
        If _undoStack.Count = 1 Then OnCanUndoChanged()
    End Sub

    Friend Function IsRecording() As Boolean
        Return _memoryRecordingCounter > 0
    End Function

    ''' <summary>
    ''' グループデータの記録を開始します。ただし、複数回 Undo するデータはこの中で扱うことはできません。
    ''' </summary>
    Friend Sub BeginRecord()
        _memoryRecordingCounter += 1
    End Sub
    ''' <summary>
    ''' グループデータの記録を終了し、アンドゥスタックに蓄えて、やり直しスタックはクリアを行います。
    ''' </summary>
    Friend Sub EndRecord()
        ' An unmatched EndRecord is ignored rather than driving the depth below zero.
        If _memoryRecordingCounter <= 0 Then Return
        _memoryRecordingCounter -= 1
        ' Only the outermost call commits; at depth 2, the inner EndRecord just lowers the depth
        ' to 1.
        If _memoryRecordingCounter = 0 Then
            If _activeCollectionUndoMemory Is Nothing Then Return
            ' An empty group is dropped without touching either stack, so redo history survives a
            ' recording that made no changes.
            If _activeCollectionUndoMemory.Count <= 0 Then Return
            Dim oldRedoCount As Integer = _redoStack.Count
            _redoStack.Clear()

            _undoStack.Push(_activeCollectionUndoMemory)
            _activeCollectionUndoMemory = Nothing
            '実行通知
            If _undoStack.Count = 1 Then OnCanUndoChanged()

            If oldRedoCount >= 1 Then OnCanRedoChanged()
        End If
    End Sub

    ''' <summary>
    ''' 現在の編集状態を保存しリストに追加します。
    ''' </summary>
    Friend Sub AddMemory(ByVal memory As IUndoMemory)
        ' Memories added outside a recording are discarded.
        If _memoryRecordingCounter <= 0 Then Return

        If _activeCollectionUndoMemory Is Nothing Then
            _activeCollectionUndoMemory = New CollectionUndoMemory
        End If
        _activeCollectionUndoMemory.Add(memory)
    End Sub

    Private Sub OnDataChanged()
        RaiseEvent DataChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub OnCanUndoChanged()
        RaiseEvent CanUndoChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub OnCanRedoChanged()
        RaiseEvent CanRedoChanged(Me, EventArgs.Empty)
    End Sub

End Class
