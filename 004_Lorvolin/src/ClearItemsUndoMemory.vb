''' <summary>
''' List系を
''' </summary>
Public Class ClearItemsUndoMemory(Of T)
		Implements IUndoMemory

	Private _clearItemsAction As Action = Nothing
	Private _insertItemAction As Action(Of Integer, T) = Nothing

	Private _items As New List(Of T)

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="clearItemsAction">クリアするための処理</param>
	''' <param name="insertItemAction">詰め戻すための処理</param>
	''' <param name="items">処理対象のアイテムたち</param>
	''' <remarks></remarks>
	Public Sub New(ByVal clearItemsAction As Action, ByVal insertItemAction As Action(Of Integer, T), ByVal items As ICollection(Of T))
		_clearItemsAction = clearItemsAction
		_insertItemAction = insertItemAction
		' The items are copied into a list of their own now, so later changes to the passed
		' collection do not change what Undo puts back.
		_items.AddRange(items)
	End Sub

	''' <summary>
	''' Undo
	''' </summary>
	''' <remarks></remarks>
	Public Sub Undo() Implements IUndoMemory.Undo
		' Inserting at ascending indexes rebuilds the original order only if the target list is
		' empty when Undo runs, as Redo leaves it.
		For index As Integer = 0 To _items.Count - 1
			_insertItemAction.Invoke(index, _items(index))
		Next
	End Sub

	''' <summary>
	''' Redo
	''' </summary>
	''' <remarks></remarks>
	Public Sub Redo() Implements IUndoMemory.Redo
		_clearItemsAction.Invoke()
	End Sub
End Class
