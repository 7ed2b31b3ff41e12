''' <summary>
''' Undo record for inserting one item into an indexed list. Undo calls the remove delegate at the
''' stored index. Redo calls the insert delegate with the same index and item.
''' </summary>
Public Class InsertItemUndoMemory(Of T)
    Implements IUndoMemory

    Private _insertItemAction As Action(Of Integer, T) = Nothing
    Private _removeItemAction As Action(Of Integer) = Nothing
    ''' <summary>
    ''' The index must still point at the inserted item when Undo runs, so records have to be undone
    ''' in reverse order.
    ''' </summary>
    Private _index As Integer = 0
    Private _item As T = Nothing

    Public Sub New(ByVal insertItemAction As Action(Of Integer, T), ByVal removeItemAction As Action(Of Integer), ByVal index As Integer, ByVal item As T)
        _insertItemAction = insertItemAction
        _removeItemAction = removeItemAction
        _index = index
        _item = item
    End Sub

    Public Sub Undo() Implements IUndoMemory.Undo
        _removeItemAction.Invoke(_index)
    End Sub

    Public Sub Redo() Implements IUndoMemory.Redo
        _insertItemAction.Invoke(_index, _item)
    End Sub

End Class
