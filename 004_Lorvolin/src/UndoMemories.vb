''' <summary>
''' Memory Undo/Redo動作実装サンプル
''' この中に 演算 及び Undo/Redoへ渡す OR（オブジェクトリレーションズ）をラムダ式で直接記載するのは推奨しない
''' 演算と、ORは分けて記載することを推奨する
''' （今後のユニットテスト時、動作確認時の記載量を抑えるため）
''' </summary>
Public Class RemoveItemUndoMemory(Of T)
    Implements IUndoMemory

    ''' <summary>
    ''' Undo reinserts the saved item at the saved index and Redo removes at that index again; both
    ''' depend on the list having the same positions it had when the removal was recorded, so
    ''' memories must be replayed in reverse order of recording.
    ''' </summary>
    Private _removeItemAction As Action(Of Integer) = Nothing
    Private _insertItemAction As Action(Of Integer, T) = Nothing

    Private _index As Integer = Nothing
    Private _item As T = Nothing

    ''' <summary>
    ''' Only stores the delegates and values and removes nothing itself; for [A, B, C] with B
    ''' removed at 1, Undo calls insertItemAction(1, B) giving [A, B, C] and Redo calls
    ''' removeItemAction(1) giving [A, C].
    ''' </summary>
    Public Sub New(removeItemAction As Action(Of Integer), insertItemAction As Action(Of Integer, T), index As Integer, ByVal item As T)
        _removeItemAction = removeItemAction
        _insertItemAction = insertItemAction

        _index = index
        _item = item
    End Sub
    ''' <summary>
    ''' UNDO実行
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Undo() Implements IUndoMemory.Undo
        _insertItemAction.Invoke(_index, _item)
    End Sub

    ''' <summary>
    ''' REDO実行
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Redo() Implements IUndoMemory.Redo
        _removeItemAction.Invoke(_index)
    End Sub
End Class
''' <summary>
''' 戻す為の操作対象、プロパティと、古い値、新しい値を記憶する為のクラス
''' </summary>
''' <remarks></remarks>
Public Class SetDependencyPropertyUndoMemory
    Implements IUndoMemory
    ''' <summary>
    ''' Undo and Redo both go through this one setter, passing the stored property with either the
    ''' old or the new value.
    ''' </summary>
    Private _setValueAction As Action(Of ModelProperty, Object) = Nothing

    ''' <summary>
    ''' 設定を要求するプロパティ
    ''' </summary>
    ''' <remarks></remarks>
    Private _dp As ModelProperty
    ''' <summary>
    ''' 設定を要求する前に設定されていた値
    ''' </summary>
    ''' <remarks></remarks>
    Private _oldValue As Object = Nothing

    ''' <summary>
    ''' 設定を要求する後に設定されていた値
    ''' </summary>
    ''' <remarks></remarks>
    Private _newValue As Object = Nothing
    ''' <summary>
    ''' 設定用デリゲート
    ''' </summary>
    ''' <param name="setValueAction"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal setValueAction As Action(Of ModelProperty, Object), e As ModelPropertyChangedEventArgs)
        _setValueAction = setValueAction

        ' The three values are read from the change event once, here, so this memory describes a
        ' change that has already happened and Redo reapplies NewValue.
        Me._dp = e.Property
        Me._oldValue = e.OldValue
        Me._newValue = e.NewValue
    End Sub
    Public Sub Undo() Implements IUndoMemory.Undo
        _setValueAction.Invoke(_dp, _oldValue)
    End Sub
    Public Sub Redo() Implements IUndoMemory.Redo
        _setValueAction.Invoke(_dp, _newValue)
    End Sub

End Class
''' <summary>
''' 戻す為の操作対象と、古い値、新しい値を記憶する為のクラス
''' </summary>
''' <remarks></remarks>
Public Class SetValueUndoMemory(Of T)
    Implements IUndoMemory
    Private _setValueAction As Action(Of T) = Nothing

    ''' <summary>
    ''' 設定を要求する前に設定されていた値
    ''' </summary>
    ''' <remarks></remarks>
    Private _oldValue As T = Nothing

    ''' <summary>
    ''' 設定を要求する後に設定されていた値
    ''' </summary>
    ''' <remarks></remarks>
    Private _newValue As T = Nothing
    ''' <summary>
    ''' 設定用デリゲート
    ''' </summary>
    ''' <param name="setValueAction"></param>
    ''' <param name="oldValue"></param>
    ''' <param name="newValue"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal setValueAction As Action(Of T), ByVal oldValue As T, ByVal newValue As T)
        ' For a setter whose old value was 10 and new value 20, Undo invokes it with 10 and Redo
        ' with 20; no check is made that the target still holds the other value.
        _setValueAction = setValueAction
        _oldValue = oldValue
        _newValue = newValue
    End Sub
    Public Sub Undo() Implements IUndoMemory.Undo
        _setValueAction.Invoke(_oldValue)
    End Sub
    Public Sub Redo() Implements IUndoMemory.Redo
        _setValueAction.Invoke(_newValue)
    End Sub
End Class

''' <summary>
''' Records an in-place replacement at one index: changing item 2 from x to y makes Undo call
''' setItemAction(2, x) and Redo call setItemAction(2, y); the list length does not change, so only
''' the index has to stay valid.
''' </summary>
Public Class SetItemUndoMemory(Of T)
    Implements IUndoMemory

    Private _setItemAction As Action(Of Integer, T) = Nothing

    Private _index As Integer = Nothing
    Private _oldItem As T = Nothing
    Private _newItem As T = Nothing
    Public Sub New(ByVal setItemAction As Action(Of Integer, T), index As Integer, oldItem As T, newItem As T)
        _setItemAction = setItemAction

        _index = index
        _oldItem = oldItem
        _newItem = newItem
    End Sub
    Public Sub Undo() Implements IUndoMemory.Undo
        _setItemAction.Invoke(_index, _oldItem)
    End Sub
    Public Sub Redo() Implements IUndoMemory.Redo
        _setItemAction.Invoke(_index, _newItem)
    End Sub

End Class
