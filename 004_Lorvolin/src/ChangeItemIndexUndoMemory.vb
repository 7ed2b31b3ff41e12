''' <summary>
''' Records a single move of one item between two indexes; Undo and Redo call the same action and
''' differ only in the index passed.
''' </summary>
Public Class ChangeItemIndexUndoMemory(Of T)
	Implements IUndoMemory

	Private _changeItemIndexAction As Action(Of T, Integer) = Nothing
	Private _item As T = Nothing
	Private _oldIndex As Integer = 0
	Private _newIndex As Integer = 0

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="changeItemIndexAction">Item操作 Action(Item, NewIndex)</param>
	''' <param name="item">変更対象のアイテム</param>
	''' <param name="oldIndex">変更前のインデックス</param>
	''' <param name="newIndex">変更後のインデックス</param>
	''' <remarks></remarks>
	Public Sub New(ByVal changeItemIndexAction As Action(Of T, Integer), ByVal item As T, ByVal oldIndex As Integer, ByVal newIndex As Integer)
		' The action receives the item and its absolute target index, not a distance to move.
		_changeItemIndexAction = changeItemIndexAction
		_item = item
		_oldIndex = oldIndex
		_newIndex = newIndex
	End Sub

	''' <summary>
	''' Undo
	''' </summary>
	''' <remarks></remarks>
	Public Sub Undo() Implements IUndoMemory.Undo
		'Change
		_changeItemIndexAction.Invoke(_item, _oldIndex)
	End Sub

	''' <summary>
	''' Redo
	''' </summary>
	''' <remarks></remarks>
	Public Sub Redo() Implements IUndoMemory.Redo
		'Change
		_changeItemIndexAction.Invoke(_item, _newIndex)
	End Sub
End Class
