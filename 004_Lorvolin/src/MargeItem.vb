''' <summary>
''' まとめ対象の機器情報を保持するためのクラス
''' </summary>
''' <remarks></remarks>
Public Class MargeItem
	''' <summary>システム</summary>
	Private _System As String = ""
	''' <summary>型式</summary>
	Private _Model As String = ""
	''' <summary>種別</summary>
	Private _Type As String = ""
	''' <summary>計算対象フラグ</summary>
	Private _CalcFlg As Boolean = True
	''' <summary>数量</summary>
	Private _Qty As Double = 0

	''' <summary>
	''' システム
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property System() As String
		Get
			' String fields start as empty strings, not Nothing, so a new item can be read without
			' a null check.
			Return _System
		End Get
		Set(ByVal value As String)
			_System = value
		End Set
	End Property

	''' <summary>
	''' 型式
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Model() As String
		Get
			Return _Model
		End Get
		Set(ByVal value As String)
			_Model = value
		End Set
	End Property

	''' <summary>
	''' 種別
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property [Type]() As String
		Get
			Return _Type
		End Get
		Set(ByVal value As String)
			_Type = value
		End Set
	End Property

	''' <summary>
	''' 計算対象フラグ
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property CalcFlg() As Boolean
		Get
			' A new item counts as a calculation target until CalcFlg is set to False.
			Return _CalcFlg
		End Get
		Set(ByVal value As Boolean)
			_CalcFlg = value
		End Set
	End Property

	''' <summary>
	''' 数量
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Qty() As Double
		Get
			' Qty is a Double here, unlike the Integer count in OuCombinationItem, so fractional
			' quantities are kept.
			Return _Qty
		End Get
		Set(ByVal value As Double)
			_Qty = value
		End Set
	End Property
End Class
