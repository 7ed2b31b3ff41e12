Imports System
Imports System.Collections.Generic

''' <summary>
''' DXFデータの1項目 (グループコード0で始まる要素)。Name はグループコード0の値、Values は続く
''' グループコードと値の組を読み書きした順に保持する。
''' </summary>
Public Class DirectDXFItem

	Public Name As String

	''' <summary>
	''' Values is ReadOnly, so the list object is never replaced; its entries are added to or
	''' changed in place.
	''' </summary>
	Public ReadOnly Values As New DirectDXFItemValues

	Public Sub New(ByVal name As String)
		Me.Name = name
	End Sub
End Class

''' <summary>
''' グループコードと値の組の並び
''' </summary>
Public Class DirectDXFItemValues
	Inherits List(Of DirectDXFItemValue)

	''' <summary>
	''' The same group code may be added more than once, and entries keep the order in which they
	''' were added.
	''' </summary>
	Public Overloads Sub Add(ByVal groupCode As Integer, ByVal data As String)
		MyBase.Add(New DirectDXFItemValue(groupCode, data))
	End Sub

	''' <summary>
	''' 指定グループコードの occurrence 番目 (0から) の値を返します。無い場合は "" を返します。
	''' </summary>
	Public Function GetData(ByVal groupCode As Integer, Optional ByVal occurrence As Integer = 0) As String
		' Occurrences are counted per group code. For example, with (10,"a"), (20,"b") and
		' (10,"c"), GetData(10, 1) returns "c". A missing entry and a stored empty value both give
		' "".
		Dim index As Integer = IndexOfGroupCode(groupCode, occurrence)
		If index < 0 Then Return ""
		Return Item(index).Data
	End Function

	''' <summary>
	''' 指定グループコードの occurrence 番目 (0から) の値を置き換えます。無い場合は末尾に追加します。
	''' </summary>
	Public Sub SetData(ByVal groupCode As Integer, ByVal occurrence As Integer, ByVal data As String)
		Dim index As Integer = IndexOfGroupCode(groupCode, occurrence)
		' When the entry is missing, the new value goes to the end whatever occurrence was asked
		' for. For example, SetData(10, 2, x) with only one code-10 entry makes x occurrence 1.
		If index < 0 Then
			Add(groupCode, data)
		Else
			Item(index).Data = data
		End If
	End Sub

	''' <summary>
	''' source の値のうち、この並びに無いグループコードの値を末尾に写します。
	''' </summary>
	Public Sub AddOfNonGroupCode(ByVal source As DirectDXFItemValues)
		' The codes are collected from Me before copying and are not updated inside the loop, so
		' every source entry whose code is absent here is copied, including repeats.
		Dim codes As New HashSet(Of Integer)
		For Each v As DirectDXFItemValue In Me
			codes.Add(v.GroupCode)
		Next
		For Each v As DirectDXFItemValue In source
			If Not codes.Contains(v.GroupCode) Then Add(v.GroupCode, v.Data)
		Next
	End Sub

	''' <summary>
	''' This is a linear scan. A negative occurrence is never reached, so it returns -1.
	''' </summary>
	Private Function IndexOfGroupCode(ByVal groupCode As Integer, ByVal occurrence As Integer) As Integer
		For i As Integer = 0 To Count - 1
			If Item(i).GroupCode = groupCode Then
				If occurrence = 0 Then Return i
				occurrence -= 1
			End If
		Next
		Return -1
	End Function
End Class

''' <summary>
''' グループコードと値の組
''' </summary>
Public Class DirectDXFItemValue

	Public GroupCode As Integer

	Public Data As String

	Public Sub New(ByVal groupCode As Integer, ByVal data As String)
		Me.GroupCode = groupCode
		Me.Data = data
	End Sub
End Class
