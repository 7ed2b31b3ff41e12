''' <summary>
''' 検索中の点、非検索図形、フラグ等の図形検索用データクラス
''' </summary>
''' <remarks></remarks>
<Serializable> Public Class SdoSearchPointDatas

	''' <summary>検索の起点となる点</summary>
	''' <remarks>複数の直線のコントロールポイントを置いていく時や、長方形の角度を指定するのに必要</remarks>
	Public SearchPrevPoint As New SdoPoint
	''' <summary>検索の起点となる点を使用する場合True</summary>
	''' <remarks></remarks>
	Public SearchPrevPointFlag As Boolean = False

	''' <summary>検索中の点</summary>
	''' <remarks></remarks>
	Public SearchPoint As New SdoPoint
	''' <summary>検索対象としてはいけない「非検索」図形のリスト</summary>
	Public NonSearchShapes As New NonSearchShapeCollection

	''' <summary>直角アクションが設定されているか否かを表すフラグ</summary>
	Public RightAngleActionMode As Boolean = False
    ''' <summary>汎用点座標を検索してはいけないことを表すフラグ</summary>
    Public NormalPointSearch As Boolean = False

    ''' <summary>グリッド線座標を検索してはいけないことを表すフラグ</summary>
    Public GridLineSearch As Boolean = False

	''' <summary>機能指定点（基点、終点、コントロール点等）を検索してはいけないことを表すフラグ</summary>
	Public FunctionPointSearch As Boolean = False

	''' <summary>直角フラグがTrueの時で近くのコネクト点を探す場合True</summary>
    ''' <remarks></remarks>
    Public RightAngleNearConnectPointSearch As Boolean = False

	''' <summary>対象となる機能指定点（基点、終点、コントロール点等）の種類</summary>
	Public FunctionPointType As SdoFunctionPointTypes = SdoFunctionPointTypes.ConnectPoint

	''' <summary>検索してよいスナップの種類</summary>
	Public AllowSnaps As SdoAllowSnaps = Nothing

	''' <summary>非検索図形の集合クラス</summary>
	Public Class NonSearchShapeCollection

		''' <summary>
		''' Used as a set. Only the keys matter, and every value is stored as Nothing.
		''' </summary>
		Private _items As New Dictionary(Of SdoShape, String)

		''' <summary>
		''' Lookup uses the dictionary's key comparison for SdoShape.
		''' </summary>
		Public Function Contains(ByVal shape As SdoShape) As Boolean
			Return _items.ContainsKey(shape)
		End Function

		Public Sub Clear()
			_items.Clear()
		End Sub

		''' <summary>特定の要素を格納する</summary>
		Public Sub Add(ByVal shape As SdoShape)
			' The check makes adding a duplicate harmless, where Dictionary.Add would otherwise
			' throw.
			If _items.ContainsKey(shape) = False Then
				_items.Add(shape, Nothing)
			End If
		End Sub

		''' <summary>複数の要素を格納する</summary>
		Public Sub AddRange(ByVal shapes As IEnumerable(Of SdoShape))
			' Each shape goes through Add, so duplicates inside shapes or already present are
			' skipped.
			For Each shape As SdoShape In shapes
				Add(shape)
			Next
		End Sub
	End Class

    ''' <summary>
    ''' All flags start False, FunctionPointType starts at ConnectPoint, AllowSnaps starts at
    ''' Nothing, and the non-search collection starts empty.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies each field from source.
    ''' </summary>
    Public Sub New(ByVal source As SdoSearchPointDatas)
        Me.SearchPrevPoint = source.SearchPrevPoint
        Me.SearchPrevPointFlag = source.SearchPrevPointFlag
        Me.SearchPoint = source.SearchPoint
        ' NonSearchShapeCollection is a class, so this shares the same collection rather than
        ' copying it. Add or Clear on either object's NonSearchShapes is seen by both.
        Me.NonSearchShapes = source.NonSearchShapes
        Me.RightAngleActionMode = source.RightAngleActionMode
        Me.NormalPointSearch = source.NormalPointSearch
        Me.GridLineSearch = source.GridLineSearch
        Me.FunctionPointSearch = source.FunctionPointSearch
        Me.RightAngleNearConnectPointSearch = source.RightAngleNearConnectPointSearch
        Me.FunctionPointType = source.FunctionPointType
        Me.AllowSnaps = source.AllowSnaps
    End Sub
End Class
