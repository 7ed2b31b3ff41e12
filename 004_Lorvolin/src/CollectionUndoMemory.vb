''' <summary>
''' 複数の単位のUndoMemoryをまとめて、一つの単位のUndoMemoryとして保持管理するクラス
''' </summary>
''' <remarks></remarks>
Public Class CollectionUndoMemory
		Implements IUndoMemory

	Private _items As New List(Of IUndoMemory)

#Region "Property"
	''' <summary>
	''' 保持しているIUndoMemoryの総数
	''' </summary>
	''' <value>保持しているIUndoMemoryの総数</value>
	''' <returns>保持しているIUndoMemoryの総数</returns>
	''' <remarks></remarks>
	Public ReadOnly Property Count As Integer
		Get
			Return _items.Count
		End Get
	End Property
#End Region

#Region "Method"

	''' <summary>
	''' IUndoMemoryの追加
	''' </summary>
	''' <param name="entry">追加するIUndoMemory</param>
	''' <remarks></remarks>
	Public Sub Add(ByVal entry As IUndoMemory)
		_items.Add(entry)
	End Sub

	''' <summary>
	''' Undo
	''' BPCの通りに戻す
	''' </summary>
	''' <remarks></remarks>
	Public Sub Undo() Implements IUndoMemory.Undo
		' Undo runs the newest entry first, so each entry is undone against the state that existed
		' right after it was recorded.
		For i As Integer = _items.Count - 1 To 0 Step -1
			_items(i).Undo()
		Next
	End Sub

	''' <summary>
	''' Redo
	''' BPCを操作し終わった後の状態に進める
	''' </summary>
	''' <remarks></remarks>
	Public Sub Redo() Implements IUndoMemory.Redo
		' Redo replays the entries in the order Add received them, which is the reverse of Undo.
		For i As Integer = 0 To _items.Count - 1
			_items(i).Redo()
		Next
	End Sub
#End Region

End Class
