''' <summary>
''' OU組み合わせを保持するためのクラス
''' </summary>
''' <remarks></remarks>
Public Class OuCombinationItem
	''' <summary>HP数</summary>
	Private _hp As Double = 0
	''' <summary>台数</summary>
	Private _qty As Integer = 0
	''' <summary>型式</summary>
	Private _models As New List(Of String)

	''' <summary>
	''' HP数
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property HP() As Double
		Get
			Return _hp
		End Get
		Set(ByVal value As Double)
			_hp = value
		End Set
	End Property

	''' <summary>
	''' 台数
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Qty() As Integer
		Get
			Return _qty
		End Get
		Set(ByVal value As Integer)
			_qty = value
		End Set
	End Property

	''' <summary>
	''' 型式リスト
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Models() As List(Of String)
		Get
			' The getter hands out the stored list and the setter keeps the caller's list, so both
			' sides share one list and edits through either change this item.
			Return Me._models
		End Get
		Set(ByVal value As List(Of String))
			Me._models = value
		End Set
	End Property
End Class
