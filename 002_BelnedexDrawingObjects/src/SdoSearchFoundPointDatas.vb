''' <summary>
''' 検索により発見した点及び図形名、点のタイプ等の図形検索用データクラス
''' </summary>
''' <remarks></remarks>
<Serializable> Public Class SdoSearchFoundPointDatas

	''' <summary>発見した点のある図形</summary>
	Public Shape As SdoShape = Nothing

	''' <summary>検索により発見した点</summary>
	Public FoundPoint As New SdoPoint
    ''' <summary>検索により見つかった点を含む辺の下点座標</summary>
    Public FoundLinePoint1 As New SdoPoint
	''' <summary>検索により見つかった点を含む辺の上点座標</summary>
	Public FoundLinePoint2 As New SdoPoint
    ''' <summary>発見した点の種類</summary>
    Public SnapType As SdoSnapTypes = SdoSnapTypes.None

    ''' <summary>機能指定点発見フラグ</summary>
	Public FunctionPointStatus As Boolean = False

	''' <summary>発見した機能指定点のインデックス（０から始まる）</summary>
	Public FunctionPointIndex As Integer = -1

	''' <summary>直角フラグがTrueの時で近くのコネクト点を探した時の結果</summary>
	Public RightAngleNearConnectPoint As New SdoPoint

	''' <summary>直角アクションが設定されていてかつ、それに垂直方向であり、なおかつ最も近い複数のコネクト点</summary>
	Public RightAngleNearConnectPoints As List(Of SdoPoint) = Nothing
	''' <summary>
	''' Leaves every field at its initializer: no shape, SnapType None, FunctionPointIndex -1 and
	''' the list Nothing.
	''' </summary>
	Public Sub New()

	End Sub

	''' <summary>
	''' The assignments repeat the initializer values, apart from FoundPoint. FoundLinePoint1,
	''' FoundLinePoint2 and RightAngleNearConnectPoint are not assigned here and keep their
	''' initializers.
	''' </summary>
	Public Sub New(ByVal initFoundPoint As SdoPoint)
		Shape = Nothing
		FoundPoint = initFoundPoint
		SnapType = SdoSnapTypes.None
		FunctionPointStatus = False
		FunctionPointIndex = -1
		RightAngleNearConnectPoints = Nothing
	End Sub

    ''' <summary>
    ''' Copies each field from source.
    ''' </summary>
    Public Sub New(ByVal source As SdoSearchFoundPointDatas)
        Me.Shape = source.Shape
        Me.FoundPoint = source.FoundPoint
        Me.FoundLinePoint1 = source.FoundLinePoint1
        Me.FoundLinePoint2 = source.FoundLinePoint2
        Me.SnapType = source.SnapType
        Me.FunctionPointStatus = source.FunctionPointStatus
        Me.FunctionPointIndex = source.FunctionPointIndex
        Me.RightAngleNearConnectPoint = source.RightAngleNearConnectPoint
        ' The list is rebuilt as a new List, so adding or removing entries on the copy leaves the
        ' source's list untouched. A source list of Nothing stays Nothing.
        If source.RightAngleNearConnectPoints IsNot Nothing Then
            Me.RightAngleNearConnectPoints = New List(Of SdoPoint)(source.RightAngleNearConnectPoints)
        Else
            Me.RightAngleNearConnectPoints = Nothing
        End If
    End Sub

End Class
