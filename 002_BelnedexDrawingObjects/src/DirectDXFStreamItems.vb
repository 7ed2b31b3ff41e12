' Holds the ordered items of one DXF stream as a list, keeps the owning DirectDXFStream as Root,
' and adds name-based insertion and lookup. Every search is a linear scan that compares Name
' exactly.
Imports System
Imports System.Collections.Generic
Public Class DirectDXFStreamItems
	Inherits List(Of DirectDXFItem)

	Protected Const InitItemAllocCount As Integer = 1024 * 64
	Protected Const InitItemAddWithAllocCount As Integer = 1024

	Protected Const InitValueAllocCount As Integer = 32
	Protected Const InitValueAddWithAllocCount As Integer = 8

	Protected _root As DirectDXFStream = Nothing
	''' <summary>
	''' 1つのDXFデータを表すルートコンテナ
	''' </summary>
	Public ReadOnly Property Root() As DirectDXFStream
		Get
			Return _root
		End Get
	End Property

	Public Sub New(ByVal root As DirectDXFStream)
		_root = root
	End Sub

	Public Sub Dispose()
		_root = Nothing
	End Sub

	''' <summary>
	''' Creates the item and returns it so callers can fill its values; an index of -1 appends, and
	''' any other value inserts at that position.
	''' </summary>
	Public Function Add(ByVal name As String, Optional ByVal index As Integer = -1) As DirectDXFItem
		Dim item As New DirectDXFItem(name)

		If index = -1 Then
			MyBase.Add(item)
		Else
			MyBase.Insert(index, item)
		End If

		Return item
	End Function

	''' <summary>
	''' Returns the first index at or after startIndex whose name matches, or -1 if none does.
	''' Calling again with the found index plus one steps through the matches.
	''' </summary>
	Public Function FindName(ByVal name As String, Optional ByVal startIndex As Integer = 0) As Integer
		Dim result As Integer = -1

		For i As Integer = startIndex To Me.Count - 1
			If Item(i).Name = name Then
				result = i
				Exit For
			End If
		Next

		Return result
	End Function

	''' <summary>
	''' Both list functions return every match in list order, and an empty list when nothing
	''' matches.
	''' </summary>
	Public Function GetIndexListOfName(ByVal name As String) As List(Of Integer)
		Dim result As New List(Of Integer)

		For i As Integer = 0 To Me.Count - 1
			If Item(i).Name = name Then
				result.Add(i)
			End If
		Next

		Return result
	End Function

	Public Function GetItemListOfName(ByVal name As String) As List(Of DirectDXFItem)
		Dim result As New List(Of DirectDXFItem)

		For Each item As DirectDXFItem In Me
			If item.Name = name Then
				result.Add(item)
			End If
		Next

		Return result
	End Function
End Class
